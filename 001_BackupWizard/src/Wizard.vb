Option Explicit On
Option Infer Off

Imports Backup_Wizard.KnownFolders
Imports LocalFileCopier.Operations
Imports System.Runtime.CompilerServices
Imports DevExpress.LookAndFeel
Imports DevExpress.Skins
Imports DevExpress.UserSkins
Imports System.Text
Imports DevExpress.XtraEditors
Imports DevExpress.XtraWizard

''' <summary>
''' The main win form for the Backup Wizard app.  Provides a wizard UI for
''' choosing which items to back up, selecting the destination drive, and
''' running the backup with progress feedback and a backup log.
''' </summary>
''' <remarks></remarks>
Public Class Wizard
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' A shared constructor runs once before the first Wizard is built, so the skins are registered
    ''' and form skinning is on before InitializeComponent applies the designer look-and-feel.
    ''' </summary>
    Shared Sub New()
        DevExpress.UserSkins.BonusSkins.Register()
        SkinManager.EnableFormSkins()
    End Sub

    Public Sub New()
        InitializeComponent()
        'Scale the wizard image to the screen DPI
        Using g As System.Drawing.Graphics = Me.CreateGraphics()
            ' The designer width assumes 96 DPI; at 144 DPI the factor is 1.5, so a width of 100
            ' becomes 150. Truncate drops any fraction before the Integer conversion.
            WizardControl1.ImageWidth = CInt(Math.Truncate(WizardControl1.ImageWidth * (g.DpiX / 96.0F)))
        End Using
    End Sub

    'The desktop path
    Private Desktop As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop)
    'List of folder paths which need to be included in the backup
    Private SourceFolderPaths As New List(Of String)
    'List of individual files to be added to the backup (i.e. for bookmarks)
    Private SourceFilePaths As New List(Of String)
    'The destination path to which files will be copied
    Private DestinationPath As String
    'Exclusions
    Private FolderExclusions As List(Of String) = New List(Of String)
    Private FileExclusions As List(Of String) = New List(Of String)
    Private FileTypeFilter As List(Of String) = New List(Of String)
    'Common Paths
    Private ProfilePath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.UserProfile)
    Private MyDocuments As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments
    Private MyPictures As String = My.Computer.FileSystem.SpecialDirectories.MyPictures
    Private MyMusic As String = My.Computer.FileSystem.SpecialDirectories.MyMusic
    Private MyVideos As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyVideos)
    Private Favorites As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Favorites)
    ''' <summary>
    ''' Set in Wizard_Load, and stays Nothing if the location cannot be resolved.
    ''' </summary>
    Private Downloads As String = Nothing
    Private AppDataPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
    Private AppDataRoamingPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    Private DocumentPath As String = MyDocuments
    ''' <summary>
    ''' Set in Wizard_Load when a .pst file is found. They decide which folders the Outlook box
    ''' adds.
    ''' </summary>
    Private OutlookFilesInAppdata As Boolean = False
    Private OutlookFilesInDocuments As Boolean = False
    'Add Custom buttons onto Backup Wizard
    Private customButton_Support As WizardButton
    Private customButton_Update As WizardButton
    'Declare boolean variable
    Dim ShowMoreDetails As Boolean = False
    'Declare log
    Dim logSB As New StringBuilder


    ''' <summary>
    ''' The directory path creator utility object.
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents pathCreator As FileAndDirectoryPaths

    ''' <summary>
    ''' The file copier utility object.
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents fileCopier As FileCopier

    ''' <summary>
    ''' Holds the current mode -- idle, creating paths, or copying files.  This
    ''' currently provides little functionality -- but it may become more
    ''' important if additional tasks need to be performed during operations.
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum CurrentMode
        Idle
        CreatingPaths
        CopyingFiles
    End Enum

    ''' <summary>
    ''' Defaults to Idle, the enum's zero value.
    ''' </summary>
    Private mode As CurrentMode

    Private paths As GetPaths.Paths

    Private Sub Wizard_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        'Get all paths
        paths = GetPaths.GetAllPaths()

        'Work out which programs are open
        Try
            ' GetProcessesByName takes names without ".exe". Or evaluates every lookup, and any
            ' match switches the welcome text to the close-programs warning. If a lookup throws,
            ' the Catch keeps the designer's welcome text.
            If System.Diagnostics.Process.GetProcessesByName("iexplore").Length >= 1 Or System.Diagnostics.Process.GetProcessesByName("winword").Length >= 1 Or System.Diagnostics.Process.GetProcessesByName("excel").Length >= 1 Or System.Diagnostics.Process.GetProcessesByName("wlmail").Length >= 1 Or System.Diagnostics.Process.GetProcessesByName("chrome").Length >= 1 Or System.Diagnostics.Process.GetProcessesByName("mailclient").Length >= 1 Or System.Diagnostics.Process.GetProcessesByName("outlook").Length >= 1 Or System.Diagnostics.Process.GetProcessesByName("msedge").Length >= 1 Then
                Dim introText As New StringBuilder
                introText.AppendLine("This wizard simplifies the process of backing up your documents, photos, music, videos, emails and favorites to an external hard disk")
                introText.AppendLine()
                introText.AppendLine()
                introText.AppendLine("Make sure all other programs are closed before starting backup")
                introText.AppendLine()
                introText.AppendLine("i.e. Internet Explorer, Google Chrome, Windows Live Mail, Microsoft Edge, eM Client, Microsoft Word, Microsoft Excel, Microsoft Outlook etc")
                introText.AppendLine()
                introText.AppendLine()
                introText.AppendLine()
                introText.AppendLine("© 2023 TormeBex")
                WelcomeWizardPage1.IntroductionText = introText.ToString
                WelcomeWizardPage1.ProceedText = "Close all programs and then click Next to continue"
            Else
                Dim introText As New StringBuilder
                introText.AppendLine("This wizard simplifies the process of backing up your documents, photos, music, videos, emails and favorites to an external hard disk")
                introText.AppendLine()
                introText.AppendLine()
                introText.AppendLine()
                introText.AppendLine()
                introText.AppendLine()
                introText.AppendLine()
                introText.AppendLine()
                introText.AppendLine("© 2023 TormeBex")
                WelcomeWizardPage1.IntroductionText = introText.ToString
                WelcomeWizardPage1.ProceedText = "To continue, click Next"
            End If
        Catch ex As Exception
        End Try

        'Build the cbDestination combo box and add drives
        For Each d As System.IO.DriveInfo In System.IO.DriveInfo.GetDrives
            ' Drives that are not ready, the drive named "C:\" and CD-ROM drives are left out of
            ' the list.
            If d.IsReady = True And d.Name <> "C:\" And d.DriveType <> System.IO.DriveType.CDRom Then
                ' The item text must begin with the three-character root, which the page-change
                ' handler cuts out with Substring(0, 3). VolumeLabel is only read for drives that
                ' passed the IsReady test.
                cbDestination.Properties.Items.Add(d.Name & " - " & d.VolumeLabel)
            End If
        Next

        If My.Computer.FileSystem.DirectoryExists(AppDataPath & "\Microsoft\Windows Live Mail") = True Then
            chkWindowsLiveMail.Enabled = True
        Else
            chkWindowsLiveMail.Enabled = False
        End If

        If My.Computer.FileSystem.DirectoryExists(AppDataPath & "\Google\Chrome") = True Then
            chkChromeBookmarks.Enabled = True
        Else
            chkChromeBookmarks.Enabled = False
        End If

        If My.Computer.FileSystem.DirectoryExists(AppDataRoamingPath & "\eM Client") = True Then
            chkEmClient.Enabled = True
        Else
            chkEmClient.Enabled = False
        End If

        ' When this program file is absent, chkEdgeFavorites keeps its designer Enabled state.
        If My.Computer.FileSystem.FileExists("C:\Program Files (x86)\Microsoft\Edge\Application\msedge.exe") = True Then
            If My.Computer.FileSystem.FileExists(AppDataPath & "\Microsoft\Edge\User Data\Default\Bookmarks") = True Then
                chkEdgeFavorites.Enabled = True
            Else
                chkEdgeFavorites.Enabled = False
            End If
        End If

        ' Starts disabled and is enabled only when a .pst file turns up in at least one of the two
        ' locations below.
        chkOutlook.Enabled = False
        'Check for appdata Outlook file
        If My.Computer.FileSystem.DirectoryExists(AppDataPath & "\Microsoft\Outlook") = True Then
            Dim folder As String = AppDataPath & "\Microsoft\Outlook"
            Dim filenames() As String = Nothing
            Dim filterString As String = ".pst"
            'Get all the files
            filenames = IO.Directory.GetFiles(folder)
            'Loop through the files
            For Each filename As String In filenames
                ' Contains matches ".pst" anywhere in the full path, not only at the end. GetFiles
                ' lists only the top level of the folder.
                If filename.Contains(filterString) Then
                    OutlookFilesInAppdata = True
                    chkOutlook.Enabled = True
                End If
            Next
        End If
        'Check for MyDocuments Outlook File
        If My.Computer.FileSystem.DirectoryExists(DocumentPath & "\Outlook Files") = True Then
            Dim folder As String = DocumentPath & "\Outlook Files"
            Dim filenames() As String = Nothing
            Dim filterString As String = ".pst"
            'Get all the files
            filenames = IO.Directory.GetFiles(folder)
            'Loop through the files
            For Each filename As String In filenames
                If filename.Contains(filterString) Then
                    OutlookFilesInDocuments = True
                    chkOutlook.Enabled = True
                End If
            Next
        End If

        Try
            ' If the Downloads location cannot be resolved, Downloads stays Nothing and its box is
            ' disabled; Select All skips disabled boxes, so Nothing never reaches
            ' SourceFolderPaths.
            Downloads = KnownFolders.GetPath(KnownFolder.Downloads)
        Catch ex As Exception
            chkDownloads.Enabled = False
        End Try

        'Configure the overall progress bar % control
        OverallByCount_ProgressBar.Properties.PercentView = False
        OverallByCount_ProgressBar.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        ' With PercentView off, the bar shows its EditValue through this format, so 42.5 appears
        ' as "42.5%".
        OverallByCount_ProgressBar.Properties.DisplayFormat.FormatString = "{0:n1}%"

        'Clear Controls that will later hold dynamic information (for start start)
        lblTimeElapsed.Text = ""
        lblCurrentActivity.Text = ""
        lblTotalFilesToCopy.Text = ""
        lblCouldNotCopyCount.Text = ""
        lblCurrentFileCopyProgress.Text = ""
        lblProgressBySize.Text = ""
        lblProgressByCount.Text = ""
        lblFileCopyRate.Text = ""
        lblEstimatedCompletion.Text = ""
        lblOneDriveMessage.Text = ""

        'Disable Stop Backup button and hide log button initially
        btn_Cancel.Enabled = False
        ' The log button stays hidden until a finished backup has written the log. The start page
        ' also blocks Next, so the completion page is reached only by code that sets SelectedPage.
        btnShowLog.Visible = False

        'Disable Step 3 for backup - show summary is displayed
        WizardPage4.AllowNext = False
        'Hide the extra progress details
        lblCouldNotCopyCount.Visible = False
        lblCurrentFileCopyProgress.Visible = False
        lblProgressBySize.Visible = False
        lblProgressByCount.Visible = False
        lblEstimatedCompletion.Visible = False
        lblFileCopyRate.Visible = False

        'Create custom buttons for Backup Wizard
        customButton_Support = New WizardButton(WizardControl1)
        ' The custom buttons are created once here and positioned in CustomizeCommandButtons on
        ' each page change. TabStop off keeps them out of keyboard navigation.
        customButton_Support.Visible = False
        customButton_Support.SetText("Support")
        customButton_Support.TabStop = False
        AddHandler customButton_Support.Click, AddressOf customButton_Support_Click

        'Create custom button for Backup Wizard
        customButton_Update = New WizardButton(WizardControl1)
        customButton_Update.Visible = False
        customButton_Update.SetText("Update")
        customButton_Update.TabStop = False
        AddHandler customButton_Update.Click, AddressOf customButton_Update_Click

        ' The updater is looked for in the program's startup folder.
        updaterModulePath = IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "updater.exe")
    End Sub

    Private Sub WizardControl1_CustomizeCommandButtons(sender As Object, e As CustomizeCommandButtonsEventArgs) Handles WizardControl1.CustomizeCommandButtons
        'Hide cancel button
        e.CancelButton.Visible = False

        'Show custom button and set name for every page
        customButton_Support.Location = New System.Drawing.Point(10, e.PrevButton.Location.Y)
        ' Support sits 10 pixels from the left edge, level with the Previous button, on every
        ' page.
        customButton_Support.Visible = True

        'Show custom button and set name for the first page
        If e.Page Is WelcomeWizardPage1 Then
            ' Previous is hidden on the welcome page. Update is shown only here and is hidden
            ' again when SelectedPageChanging leaves this page.
            e.PrevButton.Visible = False
            customButton_Update.Location = New System.Drawing.Point(130, e.PrevButton.Location.Y)
            customButton_Update.Visible = True
        End If
    End Sub

    Private Sub Wizard_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        'Only want to intercept if the operation is busy and the user clicks on the close form button
        If e.CloseReason = CloseReason.UserClosing Then
            ' Reached only for user closes such as the title-bar button. Closes from Me.Close,
            ' such as after Finish, are not blocked.
            Try
                'Is the program currently busy?
                If pathCreator.OperationCurrentlyBusy OrElse
                   fileCopier.OperationCurrentlyBusy Then
                    Dim sb As New System.Text.StringBuilder
                    sb.AppendLine("The program is currently busy copying one or")
                    sb.AppendLine("more files.")
                    sb.AppendLine()
                    sb.AppendLine("You cannot terminate this program while this")
                    sb.AppendLine("process is going. Instead click the <Stop Backup>")
                    sb.AppendLine("button to cancel the current file transfer.")
                    sb.AppendLine()
                    sb.AppendLine("You can then close the program normally.")

                    'Show message to user
                    DevExpress.XtraEditors.XtraMessageBox.Show(sb.ToString(),
                                                          "Cannot Close Program",
                                                          MessageBoxButtons.OK,
                                                          MessageBoxIcon.Warning)

                    'Cancel the user's closing of the form.
                    e.Cancel = True
                End If
            Catch ex As Exception
                ' do nothing
            End Try
        End If
    End Sub

    Private Sub WizardControl1_SelectedPageChanging(sender As Object, e As WizardPageChangingEventArgs) Handles WizardControl1.SelectedPageChanging
        If e.PrevPage Is WelcomeWizardPage1 Then
            customButton_Update.Visible = False

            ' A path containing "OneDrive" marks a redirected folder. The message label was
            ' cleared at load, so it appears only when at least one folder matches.
            If MyDocuments.Contains("OneDrive") Then
                chkDocuments.Text = "Documents (*)"
                lblOneDriveMessage.Text = "(*) Indicates these folders are being backed up to OneDrive"
            End If
            If Desktop.Contains("OneDrive") Then
                chkDesktop.Text = "Desktop (*)"
                lblOneDriveMessage.Text = "(*) Indicates these folders are being backed up to OneDrive"
            End If
            If MyPictures.Contains("OneDrive") Then
                chkPictures.Text = "Pictures (*)"
                lblOneDriveMessage.Text = "(*) Indicates these folders are being backed up to OneDrive"
            End If
            If MyMusic.Contains("OneDrive") Then
                chkMusic.Text = "Music (*)"
                lblOneDriveMessage.Text = "(*) Indicates these folders are being backed up to OneDrive"
            End If
            If MyVideos.Contains("OneDrive") Then
                chkVideos.Text = "Videos (*)"
                lblOneDriveMessage.Text = "(*) Indicates these folders are being backed up to OneDrive"
            End If
        End If

        'If next button was pressed from page 1 (which choosing what to backup)
        If e.Page Is WizardPage2 Then 'If e.page is equal to WizardPage2 then do the following:

            ' Next is refused unless at least one item is checked.
            If Not chkDocuments.Checked And Not chkMusic.Checked And Not chkPictures.Checked And Not chkFavorites.Checked And Not chkVideos.Checked And Not chkDesktop.Checked And Not chkDownloads.Checked And Not chkWindowsLiveMail.Checked And Not chkChromeBookmarks.Checked And Not chkEmClient.Checked And Not chkOutlook.Checked And Not chkEdgeFavorites.Checked Then
                XtraMessageBox.Show("You need to choose which items to backup", "Backup", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                e.Cancel = True
            Else
                ' The lists are rebuilt from scratch because this also runs when coming Back from
                ' the summary page; without the clears, repeat visits would add duplicate sources.
                FolderExclusions.Clear()
                FileExclusions.Clear()
                FileTypeFilter.Clear()
                SourceFilePaths.Clear()
                SourceFolderPaths.Clear()

                If chkDocuments.Checked = True Then
                    SourceFolderPaths.Add(MyDocuments)
                End If
                If chkPictures.Checked = True Then
                    SourceFolderPaths.Add(MyPictures)
                End If
                If chkMusic.Checked = True Then
                    SourceFolderPaths.Add(MyMusic)
                End If
                If chkVideos.Checked = True Then
                    SourceFolderPaths.Add(MyVideos)
                End If
                If chkFavorites.Checked = True Then
                    SourceFolderPaths.Add(Favorites)
                End If
                If chkDesktop.Checked = True Then
                    SourceFolderPaths.Add(Desktop)
                End If
                If chkDownloads.Checked = True Then
                    SourceFolderPaths.Add(Downloads)
                End If
                If chkWindowsLiveMail.Checked = True Then
                    SourceFolderPaths.Add(AppDataPath & "\Microsoft\Windows Live Mail")
                End If
                If chkChromeBookmarks.Checked = True Then
                    ' Bookmarks are single files, so they go into SourceFilePaths rather than the
                    ' folder list.
                    SourceFilePaths.Add(AppDataPath & "\Google\Chrome\User Data\Default\Bookmarks")
                End If
                If chkEdgeFavorites.Checked = True Then
                    SourceFilePaths.Add(AppDataPath & "\Microsoft\Edge\User Data\Default\Bookmarks")
                End If
                If chkEmClient.Checked = True Then
                    SourceFolderPaths.Add(AppDataRoamingPath & "\eM Client")
                End If
                If chkOutlook.Checked = True And OutlookFilesInAppdata = True Then
                    SourceFolderPaths.Add(AppDataPath & "\Microsoft\Outlook")
                End If
                ' The "Outlook Files" folder sits under DocumentPath, which equals MyDocuments, so
                ' it is added only when Documents is not already selected; otherwise it would be
                ' copied twice.
                If chkOutlook.Checked = True And OutlookFilesInDocuments = True And chkDocuments.Checked = False Then
                    SourceFolderPaths.Add(DocumentPath & "\Outlook Files")
                End If
            End If

        End If

        'If next button was pressed from page 2 (which selects the external disk)
        If e.Page Is WizardPage3 Then 'If e.page is equal to WizardPage3 then do the following:

            ' The combo's text editor is disabled, so picking an item is the only way to choose a
            ' destination.
            If cbDestination.SelectedItem Is Nothing Then
                XtraMessageBox.Show("You need to select a destination drive", "Backup", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                e.Cancel = True
            Else
                tb_DestinationPath.Text = ""

                Try
                    ' Each combo item starts with DriveInfo.Name, so its first three characters
                    ' are the drive root; an item "E:\ - Data" gives "E:\Backup". Changing the
                    ' item text format in Wizard_Load or btnRefresh_Click would break this.
                    DestinationPath = (cbDestination.SelectedItem.ToString.Substring(0, 3)) & "Backup"
                    If My.Computer.FileSystem.DirectoryExists(DestinationPath) = False Then
                        My.Computer.FileSystem.CreateDirectory(DestinationPath)
                    End If
                Catch ex As Exception
                    ' Matching is on the exact exception message, so any other failure shows no
                    ' message box but still cancels the page change.
                    If ex.Message = "Access to the path '" & DestinationPath & "' is denied." Then
                        XtraMessageBox.Show("Access to the path '" & DestinationPath & "' is denied." & vbCrLf & vbCrLf & "Try using a different external drive.", "Program Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ElseIf ex.Message.Contains("The media is write protected.") Then
                        XtraMessageBox.Show("The drive you are trying to use (" & System.IO.Path.GetPathRoot(DestinationPath) & ") is write protected, meaning it cannot be written to." & vbCrLf & vbCrLf & "Some USB memory sticks have a switch on the side to turn on/off write protection, if so ensure it is set correctly." & vbCrLf & vbCrLf & "If not try using a different external drive.", "Program Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Else
                    End If
                    e.Cancel = True
                End Try

                ' Creating and deleting a probe file checks that the folder can be written to,
                ' since an existing Backup folder skips the create above. A failure cancels the
                ' move to the summary page. The probe's name is new, so no file of the user's is
                ' touched.
                Dim TestFilePath As String = DestinationPath & "\" & Guid.NewGuid.ToString & ".txt"
                Try
                    Dim TestFile As IO.FileStream = IO.File.Create(TestFilePath)
                    TestFile.Close()
                    IO.File.Delete(TestFilePath)
                Catch ex As Exception
                    If ex.Message = "Access to the path '" & TestFilePath & "' is denied." Then
                        XtraMessageBox.Show("Access to the path '" & DestinationPath & "' is denied." & vbCrLf & vbCrLf & "Try using a different external drive.", "Program Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ElseIf ex.Message.Contains("The media is write protected.") Then
                        XtraMessageBox.Show("The drive you are trying to use (" & System.IO.Path.GetPathRoot(DestinationPath) & ") is write protected, meaning it cannot be written to." & vbCrLf & vbCrLf & "Some USB memory sticks have a switch on the side to turn on/off write protection, if so ensure it is set correctly." & vbCrLf & vbCrLf & "If not try using a different external drive.", "Program Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Else
                    End If
                    e.Cancel = True
                End Try

                tb_DestinationPath.Text = DestinationPath

                'Clear item listbox
                ListBoxControl1.Items.Clear()

                'Add source folder selected to listbox
                For i As Integer = 0 To SourceFolderPaths.Count - 1 Step 1
                    ' Long paths are shortened to 75 characters for the summary list.
                    ListBoxControl1.Items.Add(ReturnShortString(SourceFolderPaths(i), 75))
                Next

                'Add individual files selected to listbox
                For i As Integer = 0 To SourceFilePaths.Count - 1 Step 1
                    ListBoxControl1.Items.Add(ReturnShortString(SourceFilePaths(i), 75))
                Next
                Exit Sub

            End If
        End If
    End Sub

    Private Sub WizardControl1_FinishClick(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles WizardControl1.FinishClick
        'Close Program
        Me.Close()
    End Sub

    Private Sub btnStartBackup_Click(sender As Object, e As EventArgs) Handles btn_Start.Click
        'Disable start backup and enable cancel and only close buttons
        btn_Start.Enabled = False
        btn_Cancel.Enabled = True
        WizardPage4.AllowBack = False

        ' mode starts as Idle, the enum's zero value, and paths are built only from that state.
        If mode = CurrentMode.Idle Then
            mode = CurrentMode.CreatingPaths
            CreatePaths()
        End If
    End Sub

    Private Sub btnShowLog_Click(sender As Object, e As EventArgs) Handles btnShowLog.Click
        'Show the log
        Using BackupReport As New BackupReport
            BackupReport.stringToShow = logSB.ToString
            BackupReport.ShowDialog()
        End Using
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        'Clear combobox
        cbDestination.Properties.Items.Clear()

        'Refresh the combo box to show any additional drives plugged in
        For Each d As System.IO.DriveInfo In System.IO.DriveInfo.GetDrives
            If d.IsReady = True And d.Name <> "C:\" And d.DriveType <> System.IO.DriveType.CDRom Then
                cbDestination.Properties.Items.Add(d.Name & " - " & d.VolumeLabel)
            End If
        Next
    End Sub

    Private Sub btnCancelBackup_Click(sender As Object, e As EventArgs) Handles btn_Cancel.Click

        With btn_Cancel
            ' Disabled and repainted at once, so the button greys out before the cancel call
            ' returns and cannot be clicked a second time.
            .Enabled = False
            .Refresh()
        End With

        ' The cancel request goes to whichever object is working. In Idle only the page switch
        ' below happens.
        Select Case mode
            Case CurrentMode.CreatingPaths
                If pathCreator IsNot Nothing Then
                    pathCreator.CancelOperation()
                End If

            Case CurrentMode.CopyingFiles
                If fileCopier IsNot Nothing Then
                    fileCopier.CancelOperation()
                End If
        End Select

        'Switch to completion wizard page
        WizardControl1.SelectedPage = CompletionWizardPage1
        'Disable going back
        CompletionWizardPage1.AllowBack = False
        'Change finish text
        CompletionWizardPage1.FinishText = ""
        'Hide log button
        btnShowLog.Visible = False


    End Sub

    Private Sub btnShowHideDetails_Click(sender As Object, e As EventArgs) Handles btnShowHideDetails.Click
        If ShowMoreDetails = False Then
            'Show extra details
            lblCouldNotCopyCount.Visible = True
            lblCurrentFileCopyProgress.Visible = True
            lblProgressBySize.Visible = True
            lblProgressByCount.Visible = True
            lblEstimatedCompletion.Visible = True
            lblFileCopyRate.Visible = True
            'Change button from "Show Details" to "Hide Details"
            btnShowHideDetails.Text = "Hide Details"
            'Set to true
            ShowMoreDetails = True
        ElseIf ShowMoreDetails = True Then
            'Hide extra details
            lblCouldNotCopyCount.Visible = False
            lblCurrentFileCopyProgress.Visible = False
            lblProgressBySize.Visible = False
            lblProgressByCount.Visible = False
            lblEstimatedCompletion.Visible = False
            lblFileCopyRate.Visible = False
            'Change button from "Hide Details" to "Show Details"
            btnShowHideDetails.Text = "Show Details"
            'Set to false
            ShowMoreDetails = False
        End If
    End Sub

    Private Sub customButton_Support_Click(sender As Object, e As EventArgs)
        System.Diagnostics.Process.Start("https://www.tormebex.co.uk/contact.html")
    End Sub

    Dim updaterModulePath As String
    Private Sub customButton_Update_Click(sender As Object, e As EventArgs)
        ' Close frees this Process object without waiting for the updater or ending it.
        Dim updateAppProcess As System.Diagnostics.Process = System.Diagnostics.Process.Start(updaterModulePath, "/checknow")
        updateAppProcess.Close()
    End Sub

    Private Sub btnSelectAll_Click(sender As Object, e As EventArgs) Handles btnSelectAll.Click
        ' The button's own caption holds the toggle state, so these strings must match the
        ' designer text "Select All" exactly.
        If btnSelectAll.Text = "Select All" Then
            chkDocuments.Checked = True
            chkPictures.Checked = True
            chkMusic.Checked = True
            chkVideos.Checked = True
            chkFavorites.Checked = True
            chkDesktop.Checked = True
            ' Optional boxes are changed only when enabled, so items whose data was not found stay
            ' unchecked.
            If chkDownloads.Enabled = True Then
                chkDownloads.Checked = True
            End If
            If chkWindowsLiveMail.Enabled = True Then
                chkWindowsLiveMail.Checked = True
            End If
            If chkChromeBookmarks.Enabled = True Then
                chkChromeBookmarks.Checked = True
            End If

            If chkEdgeFavorites.Enabled = True Then
                chkEdgeFavorites.Checked = True
            End If

            If chkEmClient.Enabled = True Then
                chkEmClient.Checked = True
            End If

            If chkOutlook.Enabled = True Then
                chkOutlook.Checked = True
            End If
            btnSelectAll.Text = "Unselect All"
        ElseIf btnSelectAll.Text = "Unselect All" Then
            chkDocuments.Checked = False
            chkPictures.Checked = False
            chkMusic.Checked = False
            chkVideos.Checked = False
            chkFavorites.Checked = False
            chkDesktop.Checked = False
            If chkDownloads.Enabled = True Then
                chkDownloads.Checked = False
            End If
            If chkWindowsLiveMail.Enabled = True Then
                chkWindowsLiveMail.Checked = False
            End If
            If chkChromeBookmarks.Enabled = True Then
                chkChromeBookmarks.Checked = False
            End If

            If chkEdgeFavorites.Enabled = True Then
                chkEdgeFavorites.Checked = False
            End If

            If chkEmClient.Enabled = True Then
                chkEmClient.Checked = False
            End If

            If chkOutlook.Enabled = True Then
                chkOutlook.Checked = False
            End If
            btnSelectAll.Text = "Select All"
        Else
        End If
    End Sub

#Region "Create Paths Methods"

    ''' <summary>
    ''' Starts the source and target path builds using the import settings gathered from the
    ''' import and backup configuration UI's
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreatePaths()

        Try

            ' initialize the paths creation
            '****************************************************************
            pathCreator = New FileAndDirectoryPaths

            ' add the root directories to the paths creator
            '****************************************************************
            With pathCreator
                ' a directory selected?  add it
                For I As Integer = 0 To SourceFolderPaths.Count - 1
                    .AddDirectoryPath(SourceFolderPaths(I), IO.SearchOption.AllDirectories, DestinationPath, TargetPathMethod.RecurseOriginatingPath)
                Next

                ' add any additional files (for bookmarks etc)
                For I As Integer = 0 To SourceFilePaths.Count - 1
                    .AddFilePath(SourceFilePaths(I), DestinationPath, TargetPathMethod.RecurseOriginatingPath)
                Next

                'do not perform the duplicate check
                .PerformDuplicateCheck = False

                'do not always overwrite the target file (backup)
                .AlwaysOverwriteTarget = False

                'add a file names exlusion.
                With .FilenamesToExclude
                    ' Windows generates these files per folder, so they are left out of the
                    ' backup.
                    .Add("thumbs.db")
                    .Add("desktop.ini")
                End With

                'add a file types exclusion.
                With .FileFilter.Filters
                    ' Files of the "tmp" type are skipped, because FileFilterType below makes the
                    ' filter an exclusion.
                    .Add("tmp")
                End With

                ' treat the file filter as an exclusion
                .FileFilterType = FileAndDirectoryPaths.FileFilterMeaning.Exclusions

                ' now build the paths
                .CreatePaths()
            End With

        Catch ex As Exception
            ' Errors raised while setting up path creation are shown here. Errors during the
            ' operation arrive in OperationComplete instead.
            DevExpress.XtraEditors.XtraMessageBox.Show(String.Format("Sorry an error has occurred:" & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & "Details will be submitted to developer so it can be fixed."), "Exception Thrown", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' The goal here is give the user feedback as to the process of copying all of the 
    ''' source paths to the target paths.  If they are not duplicates, then they must obviously
    ''' be copied to the backup path from the original path.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub pathCreator_ProgressChanged(sender As Object, e As FileAndDirectoryPaths.ProgressChangedEventArgs) Handles pathCreator.ProgressChanged

        btn_Cancel.Enabled = True

        'Show Time Elapsed
        lblTimeElapsed.Text = e.Elapsed_String

        'Has the user attempted to copy root directories
        'or filenames with invalid characters
        If e.PathExceptionsCount > 0 Then
            ' Paths that could not be built are counted in the activity text.
            lblCurrentActivity.Text = String.Format("Creating File Paths ({0} Exceptions)", e.PathExceptionsCount_String)
        Else
            lblCurrentActivity.Text = "Creating File Paths"
        End If

    End Sub

    ''' <summary>
    ''' Built after the paths are built and contains the information about the source and target paths
    ''' which will be copied.  Sends this information to a file copy function after the user 
    ''' has verified the backup settings so the user gets feedback as this process occurs.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub pathCreator_OperationComplete(sender As Object, e As FileAndDirectoryPaths.OperationCompleteEventArgs) Handles pathCreator.OperationComplete

        lblCurrentActivity.Text = ""
        lblTimeElapsed.Text = ""

        If e.OperationException IsNot Nothing Then
            If Debugger.IsAttached Then Debugger.Break()
            XtraMessageBox.Show(e.OperationException.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Any path-building error closes the form after the message, and nothing is copied.
            Me.Close()
        Else

            ' the paths are now defined -- if any were specified
            ' configure the copier
            '****************************************************************

            ' are there  paths which need copied?
            If e.SourceAndTargetEnumerable IsNot Nothing AndAlso
               e.SourceAndTargetEnumerable.Count > 0 Then

                ' With no paths to copy no copier is created; the Else below shows the
                ' completion page instead.
                fileCopier = New FileCopier
                fileCopier.EmptyDirectories = e.EmptyDirectories
                fileCopier.CompletionEstimateDelaySeconds = 30

                ' now start copying the files
                '****************************************************************

                ' set the mode
                mode = CurrentMode.CopyingFiles

                ' Cancel stays disabled from here until the copier's first progress report enables
                ' it again.
                btn_Cancel.Enabled = False

                ' The largest files are copied first.
                fileCopier.StartOperation(e.SourceAndTargetEnumerable, FileCopier.FileCopyOrder.DescendingBySize)

            Else
                ' there are no paths to copy -- the run ends on the completion page
                CompletionWizardPage1.Text = "The Operation Completed - No Files To Copy"
                WizardControl1.SelectedPage = CompletionWizardPage1
                CompletionWizardPage1.AllowBack = False
                CompletionWizardPage1.FinishText = ""
                btnShowLog.Visible = False
            End If

        End If

    End Sub

#End Region

#Region "Copy File Methods"

    Private Sub fileCopier_ProgressChanged(sender As Object, e As FileCopier.ProgressChangedEventArgs) Handles fileCopier.ProgressChanged

        btn_Cancel.Enabled = True

        'Show Elapsed Time String
        lblTimeElapsed.Text = e.Elapsed_String

        ' update the progress data
        OverallByCount_ProgressBar.Visible = True

        ' show the cancelling prompt?
        If e.UserCancel Then
            lblCurrentActivity.Text = "Cancelling Operation"
        Else
            lblCurrentActivity.Text = "Copying Files: " & ReturnShortString(e.CurrentSourceDirectoryPath(50), 38) & "\" & ReturnShortString(e.CurrentSourceFileName(50), 30) & " (" & GetFileSizeString(e.CurrentFileTotalBytes) & ")"
            ' VB applies + before &, and + with a String operand adds numerically, so a
            ' TotalCount_String of "120" with a CouldNotCopyCount of 3 shows as 123, not "1203".
            lblTotalFilesToCopy.Text = "Total Files To Copy: " & e.TotalCount_String + e.CouldNotCopyCount & " (" & GetFileSizeString(e.TotalBytes) & ")"
            lblCurrentFileCopyProgress.Text = "Current File Copy Progress: " & (e.CurrentFileProgressByBytes.Progress_String(1)) & " Complete"
            ' With no failures the label is left as it was.
            If e.CouldNotCopyCount = 1 Then
                lblCouldNotCopyCount.Text = "1 File Could Not Be Added"
            Else
                If e.CouldNotCopyCount > 1 Then
                    lblCouldNotCopyCount.Text = "" & e.CouldNotCopyCount_String & " Files Could Not Be Added"
                End If
            End If
            ' Same numeric addition as above: the "of" figure is the copier's total plus the files
            ' that could not be added.
            lblProgressByCount.Text = e.FileCopiedCount_String & " of " & e.TotalCount_String + e.CouldNotCopyCount & " files" & " (" & (e.OverallProgressByCount.Progress_String(1)) & " Complete)"
            lblProgressBySize.Text = GetFileSizeString(e.TotalCumulativeBytes) & " of " & GetFileSizeString(e.TotalBytes) & " (" & (e.OverallProgressByBytes.Progress_String(1)) & " Complete)"
            lblFileCopyRate.Text = "File Copy Rate: " & GetFileSizeString(e.FileTransferRate)
            lblEstimatedCompletion.Text = "Estimated Completion: " & (e.EstimatedCompletionDateTime_String(True))

            'Change by count progress bar
            If e.OverallProgressByCount.Progress_ForProgressBar > 0 Then
                With OverallByCount_ProgressBar
                    .EditValue = e.OverallProgressByCount.Progress_ForProgressBar
                End With
            Else
                With OverallByCount_ProgressBar
                    .EditValue = 0
                End With
            End If
            OverallByCount_ProgressBar.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Tallies the paths copied and those which can't be copied and responds according
    ''' to the settings selected in the configuration UI
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>This class can always throw exceptions from different events, so this
    ''' post operation event should always be overriden -- this is the function only where any
    ''' exceptions thrown during the operation can be caught.</remarks>
    Private Sub fileCopier_OperationComplete(sender As Object, e As FileCopier.OperationCompleteEventArgs) Handles fileCopier.OperationComplete

        ' reset the buttons and progress labels
        btn_Cancel.Enabled = False
        btn_Start.Enabled = False

        lblTimeElapsed.Text = ""
        lblCurrentActivity.Text = ""
        lblTotalFilesToCopy.Text = ""
        lblCouldNotCopyCount.Text = ""
        lblCurrentFileCopyProgress.Text = ""
        lblProgressBySize.Text = ""
        lblProgressByCount.Text = ""
        lblFileCopyRate.Text = ""
        lblEstimatedCompletion.Text = ""

        'Set log path 
        Dim logName As String = "Log" & "_" & Date.Now.ToString("ddMMyy_HHmm") & ".txt"
        Dim ReportPath As String = IO.Path.Combine(DestinationPath, logName)

        'Did the user cancel the operation
        If Not e.UserCancel Then
            If e.OperationException IsNot Nothing Then
                ' A destination that is too small ends the run here. The message text comes from
                ' the copier, no log is written, and the completion page shows the failure.
                If e.OperationException.Message.Contains("is not large enough.") Then
                    XtraMessageBox.Show(e.OperationException.Message, "Backup", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    CompletionWizardPage1.Text = "The Operation Failed - Destination Drive Not Large Enough For Selected Files"
                    'Switch to completion wizard page
                    WizardControl1.SelectedPage = CompletionWizardPage1
                    'Disable going back
                    CompletionWizardPage1.AllowBack = False
                    'Hide log button
                    btnShowLog.Visible = False
                    'Change finish text
                    CompletionWizardPage1.FinishText = ""
                    Exit Sub
                End If
            End If

            'Back up completed
            lblCurrentActivity.Text = "Finished"
            btn_Cancel.Enabled = False
            btn_Start.Enabled = True
            OverallByCount_ProgressBar.EditValue = 100


            'If there are no files to copy show a warning message to the user
            If e.BackupReportData.SourceTargetPathsBackedUpCount = 0 Then
                CompletionWizardPage1.Text = "The Operation Completed - No Files To Copy"
            Else
                CompletionWizardPage1.Text = "The Operation Completed Successfully"
            End If

            'Delete the log if it already exists
            If My.Computer.FileSystem.FileExists(ReportPath) = True Then
                My.Computer.FileSystem.DeleteFile(ReportPath)
            End If

            'Log Details
            logSB.AppendLine("BACKUP REPORT - " & Date.Now.ToString("dd/MM/yy HH:mm"))
            logSB.AppendLine("------------------------------------")
            logSB.AppendLine()
            logSB.AppendLine("Total Files Selected: " & e.BackupReportData.SourceAndTargetPathsCount)
            logSB.AppendLine("Files Not Backed Up: " & e.BackupReportData.CouldNotCopyCount)
            logSB.AppendLine("Files Backed Up: " & e.BackupReportData.SourceTargetPathsBackedUpCount)
            ' Subtraction binds tighter than &, so the difference is taken first; 50 paths not
            ' backed up with 4 failures reports 46 already present on the drive.
            logSB.AppendLine("Files Already Backed Up: " & e.BackupReportData.SourceTargetPathsNotBackedUpCount - e.BackupReportData.CouldNotCopyCount)
            logSB.AppendLine()

            'If there are no files to copy show a warning message to the user
            If e.BackupReportData.SourceTargetPathsBackedUpCount = 0 Then
                logSB.AppendLine("The Operation Completed - No Files To Copy")
                logSB.AppendLine()
            Else
                logSB.AppendLine("The Operation Completed Successfully")
                logSB.AppendLine()
            End If

            'List all files which could not be copied
            If e.BackupReportData.CouldNotCopyCount > 0 Then
                logSB.AppendLine("Files which were not backed up (" & e.BackupReportData.CouldNotCopyCount & " Files):")
                logSB.AppendLine()
                logSB.AppendLine("    The log shows which files was not backed up and why, the most common reasons are explained below:-")
                logSB.AppendLine()
                logSB.AppendLine("    File In Use = The file is currently in use, make sure you have closed all applications before backing up")
                logSB.AppendLine()
                logSB.AppendLine("    The source file does not exist = The file selected for backup no longer exists, check it has not been moved, renamed or deleted")
                logSB.AppendLine()
                'List all files which could not be copied (and the reason)
                Dim CouldNotCopyReason As String = ""
                For i As Integer = 0 To e.BackupReportData.CouldNotCopyCount - 1 Step 1
                    ' The reason is classified by matching text in the failure message; any reason
                    ' that matches neither phrase is written as given.
                    If e.BackupReportData.CouldNotCopy(i).ReasonForFailure.Contains("being used by another process") Then
                        CouldNotCopyReason = "File In Use"
                        logSB.AppendLine(CouldNotCopyReason & " - " & e.BackupReportData.CouldNotCopy(i).SourceFilePath)
                    ElseIf e.BackupReportData.CouldNotCopy(i).ReasonForFailure.Contains("zero bytes") Then
                        CouldNotCopyReason = "The source file is zero bytes"
                        logSB.AppendLine(CouldNotCopyReason & " - " & e.BackupReportData.CouldNotCopy(i).SourceFilePath)
                    Else
                        logSB.AppendLine(e.BackupReportData.CouldNotCopy(i).ReasonForFailure & " - " & e.BackupReportData.CouldNotCopy(i).SourceFilePath)
                    End If
                Next
                logSB.AppendLine()
            End If

            'List all files which were backed up
            If e.BackupReportData.SourceTargetPathsBackedUpCount > 0 Then
                logSB.AppendLine("Files which were backed up (" & e.BackupReportData.SourceTargetPathsBackedUpCount_String & " Files):")
                logSB.AppendLine()
                For i As Integer = 0 To e.BackupReportData.SourceTargetPathsBackedUpCount - 1 Step 1
                    logSB.AppendLine(e.BackupReportData.SourceTargetPathsBackedUp(i).SourceFilePath)
                Next
                logSB.AppendLine()
            End If

            ' Appending right after the delete above means the file holds only the current text of
            ' logSB.
            My.Computer.FileSystem.WriteAllText(ReportPath, logSB.ToString, True)

            Dim ProfilePathSB As StringBuilder = New StringBuilder
            ProfilePathSB.AppendLine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile))

            ' backup.ini is overwritten on each completed run with the profile path and a trailing
            ' line break.
            My.Computer.FileSystem.WriteAllText(DestinationPath & "\" & "backup.ini", ProfilePathSB.ToString, False)

            'Switch to completion wizard page
            WizardControl1.SelectedPage = CompletionWizardPage1
            'Disable going back
            CompletionWizardPage1.AllowBack = False
            'Change finish text
            If e.BackupReportData.CouldNotCopyCount > 0 Then
                CompletionWizardPage1.FinishText = ("Some files could not be backed up" & vbCrLf & vbCrLf & "Click the Show Log button below for further details")
            Else
                CompletionWizardPage1.FinishText = "To view the backup log click the Show Log button below"
            End If
            'Show log button
            btnShowLog.Visible = True

            'If there are no files to copy show a warning message to the user
            If e.BackupReportData.SourceTargetPathsBackedUpCount = 0 Then
                ' With no files backed up, the finish text and log button are cleared even though
                ' the log file was still written to the drive.
                CompletionWizardPage1.FinishText = ""
                btnShowLog.Visible = False
            End If

        Else
            'Back up cancelled
            CompletionWizardPage1.Text = "User Cancelled The Backup"
            ' The completion page was already selected by btnCancelBackup_Click, so only its title
            ' and the labels change here.
            lblCurrentActivity.Text = "Cancelled"
            btn_Cancel.Enabled = False
            btn_Start.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' A tool to convert a file size to a string, for both displaying and configuration
    ''' </summary>
    ''' <param name="bytes"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFileSizeString(bytes As Long) As String

        Dim convertedSize As String = ""

        ' Every unit steps by 1024: 2,048 bytes is "2 Kb" and 1,572,864 bytes is "1.5 Mb". Counts
        ' below 1024 still get one decimal, as in "512.0 bytes".
        If bytes < 1024 Then
            convertedSize = bytes.ToString("n1") & " bytes"
        ElseIf (bytes < (1024 ^ 2)) Then
            convertedSize = (bytes / 1024).ToString("n0") & " Kb"
        ElseIf (bytes >= (1024 ^ 2)) AndAlso (bytes < (1024 ^ 3)) Then
            convertedSize = (bytes / (1024 ^ 2)).ToString("n1") & " Mb"
        ElseIf (bytes >= (1024 ^ 3)) AndAlso (bytes < (1024 ^ 4)) Then
            convertedSize = (bytes / (1024 ^ 3)).ToString("n2") & " Gb"
        Else
            convertedSize = (bytes / (1024 ^ 4)).ToString("n1") & " Tb"
        End If

        Return convertedSize

    End Function

    Public Shared Function ReturnShortString(ByVal str As String, ByVal maxLength As Integer) As String

        If str Is Nothing Then Return ""

        ' sb for efficiency
        Dim sb As New Text.StringBuilder

        ' For maxLength 75 each end keeps 35 characters: 35 + 5 for " ... " + 35 = 75. CInt rounds
        ' halves to even, so 38 keeps 16 per side (37 in all) and 30 keeps 12 (29 in all).
        If str.Length <= maxLength Then
            ' just return the file name
            sb.Append(str)

        Else
            ' show beginning and end of the string
            ' begin with beginning
            Dim posBegin As Integer = CInt((maxLength / 2) - 2.5)
            Dim posEnd As Integer = str.Length - CInt((maxLength / 2) - 2.5)

            sb.Append(str.Substring(0, posBegin))
            sb.Append(" ... ")
            sb.Append(str.Substring(posEnd))

        End If

        Return sb.ToString

    End Function

#End Region

End Class
