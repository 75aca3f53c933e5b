<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Wizard
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Wizard))
        Me.WizardControl1 = New DevExpress.XtraWizard.WizardControl()
        Me.WelcomeWizardPage1 = New DevExpress.XtraWizard.WelcomeWizardPage()
        Me.WizardPage1 = New DevExpress.XtraWizard.WizardPage()
        Me.lblOneDriveMessage = New DevExpress.XtraEditors.LabelControl()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.chkOutlook = New DevExpress.XtraEditors.CheckEdit()
        Me.chkWindowsLiveMail = New DevExpress.XtraEditors.CheckEdit()
        Me.chkEmClient = New DevExpress.XtraEditors.CheckEdit()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkEdgeFavorites = New DevExpress.XtraEditors.CheckEdit()
        Me.chkFavorites = New DevExpress.XtraEditors.CheckEdit()
        Me.chkChromeBookmarks = New DevExpress.XtraEditors.CheckEdit()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkDownloads = New DevExpress.XtraEditors.CheckEdit()
        Me.chkPictures = New DevExpress.XtraEditors.CheckEdit()
        Me.chkDocuments = New DevExpress.XtraEditors.CheckEdit()
        Me.chkMusic = New DevExpress.XtraEditors.CheckEdit()
        Me.chkVideos = New DevExpress.XtraEditors.CheckEdit()
        Me.chkDesktop = New DevExpress.XtraEditors.CheckEdit()
        Me.btnSelectAll = New DevExpress.XtraEditors.SimpleButton()
        Me.CompletionWizardPage1 = New DevExpress.XtraWizard.CompletionWizardPage()
        Me.btnShowLog = New DevExpress.XtraEditors.SimpleButton()
        Me.WizardPage2 = New DevExpress.XtraWizard.WizardPage()
        Me.btnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.cbDestination = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.WizardPage3 = New DevExpress.XtraWizard.WizardPage()
        Me.ListBoxControl1 = New DevExpress.XtraEditors.ListBoxControl()
        Me.tb_DestinationPath = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.WizardPage4 = New DevExpress.XtraWizard.WizardPage()
        Me.lblFileCopyRate = New DevExpress.XtraEditors.LabelControl()
        Me.btnShowHideDetails = New DevExpress.XtraEditors.SimpleButton()
        Me.lblCouldNotCopyCount = New DevExpress.XtraEditors.LabelControl()
        Me.lblTotalFilesToCopy = New DevExpress.XtraEditors.LabelControl()
        Me.lblProgressByCount = New DevExpress.XtraEditors.LabelControl()
        Me.lblEstimatedCompletion = New DevExpress.XtraEditors.LabelControl()
        Me.lblCurrentFileCopyProgress = New DevExpress.XtraEditors.LabelControl()
        Me.lblCurrentActivity = New DevExpress.XtraEditors.LabelControl()
        Me.lblProgressBySize = New DevExpress.XtraEditors.LabelControl()
        Me.btn_Start = New DevExpress.XtraEditors.SimpleButton()
        Me.OverallByCount_ProgressBar = New DevExpress.XtraEditors.ProgressBarControl()
        Me.btn_Cancel = New DevExpress.XtraEditors.SimpleButton()
        Me.lblTimeElapsed = New DevExpress.XtraEditors.LabelControl()
        Me.DefaultLookAndFeel1 = New DevExpress.LookAndFeel.DefaultLookAndFeel(Me.components)
        CType(Me.WizardControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WizardControl1.SuspendLayout()
        Me.WizardPage1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.chkOutlook.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkWindowsLiveMail.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkEmClient.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.chkEdgeFavorites.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkFavorites.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkChromeBookmarks.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.chkDownloads.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkPictures.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDocuments.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkMusic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkVideos.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDesktop.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CompletionWizardPage1.SuspendLayout()
        Me.WizardPage2.SuspendLayout()
        CType(Me.cbDestination.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WizardPage3.SuspendLayout()
        CType(Me.ListBoxControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tb_DestinationPath.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WizardPage4.SuspendLayout()
        CType(Me.OverallByCount_ProgressBar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WizardControl1
        '
        Me.WizardControl1.Controls.Add(Me.WelcomeWizardPage1)
        Me.WizardControl1.Controls.Add(Me.WizardPage1)
        Me.WizardControl1.Controls.Add(Me.CompletionWizardPage1)
        Me.WizardControl1.Controls.Add(Me.WizardPage2)
        Me.WizardControl1.Controls.Add(Me.WizardPage3)
        Me.WizardControl1.Controls.Add(Me.WizardPage4)
        Me.WizardControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WizardControl1.HeaderImageOptions.Image = CType(resources.GetObject("WizardControl1.HeaderImageOptions.Image"), System.Drawing.Image)
        Me.WizardControl1.ImageOptions.Image = CType(resources.GetObject("WizardControl1.ImageOptions.Image"), System.Drawing.Image)
        Me.WizardControl1.Name = "WizardControl1"
        Me.WizardControl1.Pages.AddRange(New DevExpress.XtraWizard.BaseWizardPage() {Me.WelcomeWizardPage1, Me.WizardPage1, Me.WizardPage2, Me.WizardPage3, Me.WizardPage4, Me.CompletionWizardPage1})
        Me.WizardControl1.Size = New System.Drawing.Size(540, 427)
        '
        'WelcomeWizardPage1
        '
        Me.WelcomeWizardPage1.IntroductionText = "This wizard simplifies the process of backing up your documents, photos, music, vi" &
    "deos and favorites to an external hard disk" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.WelcomeWizardPage1.Name = "WelcomeWizardPage1"
        Me.WelcomeWizardPage1.Size = New System.Drawing.Size(323, 295)
        Me.WelcomeWizardPage1.Text = "Backup Wizard"
        '
        'WizardPage1
        '
        Me.WizardPage1.Controls.Add(Me.lblOneDriveMessage)
        Me.WizardPage1.Controls.Add(Me.GroupBox3)
        Me.WizardPage1.Controls.Add(Me.GroupBox2)
        Me.WizardPage1.Controls.Add(Me.GroupBox1)
        Me.WizardPage1.Controls.Add(Me.btnSelectAll)
        Me.WizardPage1.DescriptionText = "Check the boxes below to choose which items you wish to backup"
        Me.WizardPage1.Name = "WizardPage1"
        Me.WizardPage1.Size = New System.Drawing.Size(508, 284)
        Me.WizardPage1.Text = "Step 1 - Choose which files you wish to backup"
        '
        'lblOneDriveMessage
        '
        Me.lblOneDriveMessage.Location = New System.Drawing.Point(110, 255)
        Me.lblOneDriveMessage.Name = "lblOneDriveMessage"
        Me.lblOneDriveMessage.Size = New System.Drawing.Size(288, 13)
        Me.lblOneDriveMessage.TabIndex = 24
        Me.lblOneDriveMessage.Text = "(*) Indicates these folders are being backed up to OneDrive"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chkOutlook)
        Me.GroupBox3.Controls.Add(Me.chkWindowsLiveMail)
        Me.GroupBox3.Controls.Add(Me.chkEmClient)
        Me.GroupBox3.Location = New System.Drawing.Point(354, 59)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(137, 106)
        Me.GroupBox3.TabIndex = 23
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Email"
        '
        'chkOutlook
        '
        Me.chkOutlook.Location = New System.Drawing.Point(6, 20)
        Me.chkOutlook.Name = "chkOutlook"
        Me.chkOutlook.Properties.Caption = "Microsoft Outlook"
        Me.chkOutlook.Size = New System.Drawing.Size(133, 19)
        Me.chkOutlook.TabIndex = 20
        Me.chkOutlook.TabStop = False
        '
        'chkWindowsLiveMail
        '
        Me.chkWindowsLiveMail.Location = New System.Drawing.Point(6, 45)
        Me.chkWindowsLiveMail.Name = "chkWindowsLiveMail"
        Me.chkWindowsLiveMail.Properties.Caption = "Windows Live Mail"
        Me.chkWindowsLiveMail.Size = New System.Drawing.Size(122, 19)
        Me.chkWindowsLiveMail.TabIndex = 14
        Me.chkWindowsLiveMail.TabStop = False
        '
        'chkEmClient
        '
        Me.chkEmClient.Location = New System.Drawing.Point(6, 70)
        Me.chkEmClient.Name = "chkEmClient"
        Me.chkEmClient.Properties.Caption = "eM Client"
        Me.chkEmClient.Size = New System.Drawing.Size(122, 19)
        Me.chkEmClient.TabIndex = 19
        Me.chkEmClient.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkEdgeFavorites)
        Me.GroupBox2.Controls.Add(Me.chkFavorites)
        Me.GroupBox2.Controls.Add(Me.chkChromeBookmarks)
        Me.GroupBox2.Location = New System.Drawing.Point(158, 59)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(191, 106)
        Me.GroupBox2.TabIndex = 22
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Internet"
        '
        'chkEdgeFavorites
        '
        Me.chkEdgeFavorites.Location = New System.Drawing.Point(6, 74)
        Me.chkEdgeFavorites.Name = "chkEdgeFavorites"
        Me.chkEdgeFavorites.Properties.Caption = "Microsoft Edge Favorites"
        Me.chkEdgeFavorites.Size = New System.Drawing.Size(158, 19)
        Me.chkEdgeFavorites.TabIndex = 18
        Me.chkEdgeFavorites.TabStop = False
        '
        'chkFavorites
        '
        Me.chkFavorites.Location = New System.Drawing.Point(6, 24)
        Me.chkFavorites.Name = "chkFavorites"
        Me.chkFavorites.Properties.Caption = "Internet Explorer Favorites"
        Me.chkFavorites.Size = New System.Drawing.Size(158, 19)
        Me.chkFavorites.TabIndex = 13
        Me.chkFavorites.TabStop = False
        '
        'chkChromeBookmarks
        '
        Me.chkChromeBookmarks.Location = New System.Drawing.Point(6, 49)
        Me.chkChromeBookmarks.Name = "chkChromeBookmarks"
        Me.chkChromeBookmarks.Properties.Caption = "Google Chrome Bookmarks"
        Me.chkChromeBookmarks.Size = New System.Drawing.Size(158, 19)
        Me.chkChromeBookmarks.TabIndex = 17
        Me.chkChromeBookmarks.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkDownloads)
        Me.GroupBox1.Controls.Add(Me.chkPictures)
        Me.GroupBox1.Controls.Add(Me.chkDocuments)
        Me.GroupBox1.Controls.Add(Me.chkMusic)
        Me.GroupBox1.Controls.Add(Me.chkVideos)
        Me.GroupBox1.Controls.Add(Me.chkDesktop)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 59)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(137, 179)
        Me.GroupBox1.TabIndex = 21
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "User Profile"
        '
        'chkDownloads
        '
        Me.chkDownloads.Location = New System.Drawing.Point(6, 149)
        Me.chkDownloads.Name = "chkDownloads"
        Me.chkDownloads.Properties.Caption = "Downloads"
        Me.chkDownloads.Size = New System.Drawing.Size(93, 19)
        Me.chkDownloads.TabIndex = 17
        Me.chkDownloads.TabStop = False
        '
        'chkPictures
        '
        Me.chkPictures.Location = New System.Drawing.Point(6, 49)
        Me.chkPictures.Name = "chkPictures"
        Me.chkPictures.Properties.Caption = "Pictures"
        Me.chkPictures.Size = New System.Drawing.Size(93, 19)
        Me.chkPictures.TabIndex = 11
        Me.chkPictures.TabStop = False
        '
        'chkDocuments
        '
        Me.chkDocuments.Location = New System.Drawing.Point(6, 24)
        Me.chkDocuments.Name = "chkDocuments"
        Me.chkDocuments.Properties.Caption = "Documents"
        Me.chkDocuments.Size = New System.Drawing.Size(101, 19)
        Me.chkDocuments.TabIndex = 10
        Me.chkDocuments.TabStop = False
        '
        'chkMusic
        '
        Me.chkMusic.Location = New System.Drawing.Point(6, 74)
        Me.chkMusic.Name = "chkMusic"
        Me.chkMusic.Properties.Caption = "Music"
        Me.chkMusic.Size = New System.Drawing.Size(75, 19)
        Me.chkMusic.TabIndex = 12
        Me.chkMusic.TabStop = False
        '
        'chkVideos
        '
        Me.chkVideos.Location = New System.Drawing.Point(6, 99)
        Me.chkVideos.Name = "chkVideos"
        Me.chkVideos.Properties.Caption = "Videos"
        Me.chkVideos.Size = New System.Drawing.Size(75, 19)
        Me.chkVideos.TabIndex = 15
        Me.chkVideos.TabStop = False
        '
        'chkDesktop
        '
        Me.chkDesktop.Location = New System.Drawing.Point(6, 124)
        Me.chkDesktop.Name = "chkDesktop"
        Me.chkDesktop.Properties.Caption = "Desktop"
        Me.chkDesktop.Size = New System.Drawing.Size(93, 19)
        Me.chkDesktop.TabIndex = 16
        Me.chkDesktop.TabStop = False
        '
        'btnSelectAll
        '
        Me.btnSelectAll.Location = New System.Drawing.Point(206, 20)
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.Size = New System.Drawing.Size(75, 23)
        Me.btnSelectAll.TabIndex = 18
        Me.btnSelectAll.Text = "Select All"
        '
        'CompletionWizardPage1
        '
        Me.CompletionWizardPage1.Controls.Add(Me.btnShowLog)
        Me.CompletionWizardPage1.FinishText = "To view the backup log click the Show Log button below"
        Me.CompletionWizardPage1.Name = "CompletionWizardPage1"
        Me.CompletionWizardPage1.Size = New System.Drawing.Size(323, 295)
        Me.CompletionWizardPage1.Text = "Backup Complete"
        '
        'btnShowLog
        '
        Me.btnShowLog.Location = New System.Drawing.Point(119, 63)
        Me.btnShowLog.Name = "btnShowLog"
        Me.btnShowLog.Size = New System.Drawing.Size(75, 23)
        Me.btnShowLog.TabIndex = 24
        Me.btnShowLog.Text = "Show Log"
        '
        'WizardPage2
        '
        Me.WizardPage2.Controls.Add(Me.btnRefresh)
        Me.WizardPage2.Controls.Add(Me.cbDestination)
        Me.WizardPage2.DescriptionText = "Select external hard disk you wish to backup to - click Refresh if you have just" &
    " plugged in hard drive"
        Me.WizardPage2.Name = "WizardPage2"
        Me.WizardPage2.Size = New System.Drawing.Size(508, 284)
        Me.WizardPage2.Text = "Step 2 - Choose destination for backup"
        '
        'btnRefresh
        '
        Me.btnRefresh.Location = New System.Drawing.Point(332, 99)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(50, 23)
        Me.btnRefresh.TabIndex = 2
        Me.btnRefresh.Text = "Refresh"
        '
        'cbDestination
        '
        Me.cbDestination.Location = New System.Drawing.Point(128, 101)
        Me.cbDestination.Name = "cbDestination"
        Me.cbDestination.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbDestination.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cbDestination.Size = New System.Drawing.Size(198, 20)
        Me.cbDestination.TabIndex = 1
        Me.cbDestination.TabStop = False
        '
        'WizardPage3
        '
        Me.WizardPage3.Controls.Add(Me.ListBoxControl1)
        Me.WizardPage3.Controls.Add(Me.tb_DestinationPath)
        Me.WizardPage3.Controls.Add(Me.LabelControl3)
        Me.WizardPage3.Controls.Add(Me.LabelControl4)
        Me.WizardPage3.DescriptionText = "Below is a summary of all locations that will be backed up and the destination"
        Me.WizardPage3.Name = "WizardPage3"
        Me.WizardPage3.Size = New System.Drawing.Size(508, 284)
        Me.WizardPage3.Text = "Summary"
        '
        'ListBoxControl1
        '
        Me.ListBoxControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.ListBoxControl1.Appearance.Options.UseBackColor = True
        Me.ListBoxControl1.Cursor = System.Windows.Forms.Cursors.Default
        Me.ListBoxControl1.Location = New System.Drawing.Point(79, 23)
        Me.ListBoxControl1.Name = "ListBoxControl1"
        Me.ListBoxControl1.Size = New System.Drawing.Size(421, 133)
        Me.ListBoxControl1.TabIndex = 25
        '
        'tb_DestinationPath
        '
        Me.tb_DestinationPath.Location = New System.Drawing.Point(79, 170)
        Me.tb_DestinationPath.Name = "tb_DestinationPath"
        Me.tb_DestinationPath.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.tb_DestinationPath.Properties.Appearance.Options.UseBackColor = True
        Me.tb_DestinationPath.Properties.ReadOnly = True
        Me.tb_DestinationPath.Size = New System.Drawing.Size(421, 20)
        Me.tb_DestinationPath.TabIndex = 24
        Me.tb_DestinationPath.TabStop = False
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(6, 173)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(58, 13)
        Me.LabelControl3.TabIndex = 22
        Me.LabelControl3.Text = "Destination:"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(6, 25)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(50, 13)
        Me.LabelControl4.TabIndex = 21
        Me.LabelControl4.Text = "Source(s):"
        '
        'WizardPage4
        '
        Me.WizardPage4.Controls.Add(Me.lblFileCopyRate)
        Me.WizardPage4.Controls.Add(Me.btnShowHideDetails)
        Me.WizardPage4.Controls.Add(Me.lblCouldNotCopyCount)
        Me.WizardPage4.Controls.Add(Me.lblTotalFilesToCopy)
        Me.WizardPage4.Controls.Add(Me.lblProgressByCount)
        Me.WizardPage4.Controls.Add(Me.lblEstimatedCompletion)
        Me.WizardPage4.Controls.Add(Me.lblCurrentFileCopyProgress)
        Me.WizardPage4.Controls.Add(Me.lblCurrentActivity)
        Me.WizardPage4.Controls.Add(Me.lblProgressBySize)
        Me.WizardPage4.Controls.Add(Me.btn_Start)
        Me.WizardPage4.Controls.Add(Me.OverallByCount_ProgressBar)
        Me.WizardPage4.Controls.Add(Me.btn_Cancel)
        Me.WizardPage4.Controls.Add(Me.lblTimeElapsed)
        Me.WizardPage4.DescriptionText = "When you are ready click Start Backup to begin"
        Me.WizardPage4.Name = "WizardPage4"
        Me.WizardPage4.Size = New System.Drawing.Size(508, 284)
        Me.WizardPage4.Text = "Step 3 - Start backup"
        '
        'lblFileCopyRate
        '
        Me.lblFileCopyRate.Location = New System.Drawing.Point(15, 205)
        Me.lblFileCopyRate.Name = "lblFileCopyRate"
        Me.lblFileCopyRate.Size = New System.Drawing.Size(74, 13)
        Me.lblFileCopyRate.TabIndex = 36
        Me.lblFileCopyRate.Text = "lblFileCopyRate"
        '
        'btnShowHideDetails
        '
        Me.btnShowHideDetails.Location = New System.Drawing.Point(420, 219)
        Me.btnShowHideDetails.Name = "btnShowHideDetails"
        Me.btnShowHideDetails.Size = New System.Drawing.Size(80, 23)
        Me.btnShowHideDetails.TabIndex = 33
        Me.btnShowHideDetails.TabStop = False
        Me.btnShowHideDetails.Text = "Show Details"
        '
        'lblCouldNotCopyCount
        '
        Me.lblCouldNotCopyCount.Location = New System.Drawing.Point(15, 129)
        Me.lblCouldNotCopyCount.Name = "lblCouldNotCopyCount"
        Me.lblCouldNotCopyCount.Size = New System.Drawing.Size(108, 13)
        Me.lblCouldNotCopyCount.TabIndex = 32
        Me.lblCouldNotCopyCount.Text = "lblCouldNotCopyCount"
        '
        'lblTotalFilesToCopy
        '
        Me.lblTotalFilesToCopy.Location = New System.Drawing.Point(15, 89)
        Me.lblTotalFilesToCopy.Name = "lblTotalFilesToCopy"
        Me.lblTotalFilesToCopy.Size = New System.Drawing.Size(92, 13)
        Me.lblTotalFilesToCopy.TabIndex = 31
        Me.lblTotalFilesToCopy.Text = "lblTotalFilesToCopy"
        '
        'lblProgressByCount
        '
        Me.lblProgressByCount.Location = New System.Drawing.Point(15, 186)
        Me.lblProgressByCount.Name = "lblProgressByCount"
        Me.lblProgressByCount.Size = New System.Drawing.Size(93, 13)
        Me.lblProgressByCount.TabIndex = 29
        Me.lblProgressByCount.Text = "lblProgressByCount"
        '
        'lblEstimatedCompletion
        '
        Me.lblEstimatedCompletion.Location = New System.Drawing.Point(15, 224)
        Me.lblEstimatedCompletion.Name = "lblEstimatedCompletion"
        Me.lblEstimatedCompletion.Size = New System.Drawing.Size(110, 13)
        Me.lblEstimatedCompletion.TabIndex = 28
        Me.lblEstimatedCompletion.Text = "lblEstimatedCompletion"
        '
        'lblCurrentFileCopyProgress
        '
        Me.lblCurrentFileCopyProgress.Location = New System.Drawing.Point(15, 148)
        Me.lblCurrentFileCopyProgress.Name = "lblCurrentFileCopyProgress"
        Me.lblCurrentFileCopyProgress.Size = New System.Drawing.Size(130, 13)
        Me.lblCurrentFileCopyProgress.TabIndex = 27
        Me.lblCurrentFileCopyProgress.Text = "lblCurrentFileCopyProgress"
        '
        'lblCurrentActivity
        '
        Me.lblCurrentActivity.Location = New System.Drawing.Point(15, 70)
        Me.lblCurrentActivity.Name = "lblCurrentActivity"
        Me.lblCurrentActivity.Size = New System.Drawing.Size(83, 13)
        Me.lblCurrentActivity.TabIndex = 25
        Me.lblCurrentActivity.Text = "lblCurrentActivity"
        '
        'lblProgressBySize
        '
        Me.lblProgressBySize.Location = New System.Drawing.Point(15, 167)
        Me.lblProgressBySize.Name = "lblProgressBySize"
        Me.lblProgressBySize.Size = New System.Drawing.Size(83, 13)
        Me.lblProgressBySize.TabIndex = 26
        Me.lblProgressBySize.Text = "lblProgressBySize"
        '
        'btn_Start
        '
        Me.btn_Start.Location = New System.Drawing.Point(96, 9)
        Me.btn_Start.Name = "btn_Start"
        Me.btn_Start.Size = New System.Drawing.Size(80, 23)
        Me.btn_Start.TabIndex = 21
        Me.btn_Start.TabStop = False
        Me.btn_Start.Text = "Start Backup"
        '
        'OverallByCount_ProgressBar
        '
        Me.OverallByCount_ProgressBar.Location = New System.Drawing.Point(96, 41)
        Me.OverallByCount_ProgressBar.Name = "OverallByCount_ProgressBar"
        Me.OverallByCount_ProgressBar.Properties.PercentView = False
        Me.OverallByCount_ProgressBar.Properties.ShowTitle = True
        Me.OverallByCount_ProgressBar.Properties.Step = 1
        Me.OverallByCount_ProgressBar.Size = New System.Drawing.Size(310, 18)
        Me.OverallByCount_ProgressBar.TabIndex = 23
        '
        'btn_Cancel
        '
        Me.btn_Cancel.Location = New System.Drawing.Point(326, 9)
        Me.btn_Cancel.Name = "btn_Cancel"
        Me.btn_Cancel.Size = New System.Drawing.Size(80, 23)
        Me.btn_Cancel.TabIndex = 22
        Me.btn_Cancel.TabStop = False
        Me.btn_Cancel.Text = "Stop Backup"
        '
        'lblTimeElapsed
        '
        Me.lblTimeElapsed.Location = New System.Drawing.Point(222, 14)
        Me.lblTimeElapsed.Name = "lblTimeElapsed"
        Me.lblTimeElapsed.Size = New System.Drawing.Size(69, 13)
        Me.lblTimeElapsed.TabIndex = 24
        Me.lblTimeElapsed.Text = "lblTimeElapsed"
        '
        'DefaultLookAndFeel1
        '
        Me.DefaultLookAndFeel1.LookAndFeel.SkinName = "Office 2013"
        '
        'Wizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(540, 427)
        Me.Controls.Add(Me.WizardControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.IconOptions.Icon = CType(resources.GetObject("Wizard.IconOptions.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Wizard"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TormeBex - Backup Wizard v2.8"
        CType(Me.WizardControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WizardControl1.ResumeLayout(False)
        Me.WizardPage1.ResumeLayout(False)
        Me.WizardPage1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.chkOutlook.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkWindowsLiveMail.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkEmClient.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.chkEdgeFavorites.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkFavorites.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkChromeBookmarks.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.chkDownloads.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkPictures.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDocuments.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkMusic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkVideos.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDesktop.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CompletionWizardPage1.ResumeLayout(False)
        Me.WizardPage2.ResumeLayout(False)
        CType(Me.cbDestination.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WizardPage3.ResumeLayout(False)
        Me.WizardPage3.PerformLayout()
        CType(Me.ListBoxControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tb_DestinationPath.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WizardPage4.ResumeLayout(False)
        Me.WizardPage4.PerformLayout()
        CType(Me.OverallByCount_ProgressBar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents WizardControl1 As DevExpress.XtraWizard.WizardControl
    Friend WithEvents WelcomeWizardPage1 As DevExpress.XtraWizard.WelcomeWizardPage
    Friend WithEvents WizardPage1 As DevExpress.XtraWizard.WizardPage
    Friend WithEvents CompletionWizardPage1 As DevExpress.XtraWizard.CompletionWizardPage
    Friend WithEvents WizardPage2 As DevExpress.XtraWizard.WizardPage
    Friend WithEvents WizardPage3 As DevExpress.XtraWizard.WizardPage
    Friend WithEvents WizardPage4 As DevExpress.XtraWizard.WizardPage
    Friend WithEvents chkChromeBookmarks As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkDesktop As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkVideos As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkWindowsLiveMail As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkFavorites As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkMusic As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkPictures As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkDocuments As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents cbDestination As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents tb_DestinationPath As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblCouldNotCopyCount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblTotalFilesToCopy As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblProgressByCount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblEstimatedCompletion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblCurrentFileCopyProgress As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblCurrentActivity As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblProgressBySize As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btn_Start As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OverallByCount_ProgressBar As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents btn_Cancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblTimeElapsed As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DefaultLookAndFeel1 As DevExpress.LookAndFeel.DefaultLookAndFeel
    Friend WithEvents btnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnShowLog As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnSelectAll As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents chkEmClient As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkOutlook As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents chkEdgeFavorites As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents btnShowHideDetails As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblFileCopyRate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ListBoxControl1 As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents lblOneDriveMessage As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkDownloads As DevExpress.XtraEditors.CheckEdit
End Class
