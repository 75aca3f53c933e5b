''' <summary>
''' Drives the wizard form through its pages as a user would, using WizardDriver's Click and
''' MessagesShownBy, and checks the page shown, the button captions, the message box texts and the
''' files left on disk after each step. GoToStep2 and ChooseDestinationIn bring a fresh wizard to
''' step 2 and then step 3, so later tests start from there. Each test opens its own wizard in a
''' Using block so that it is disposed, and keeps any files it makes in a TempFolder. Within a test
''' the order of clicks matters, because Click only finds a button that is visible and enabled on
''' the current page.
''' </summary>
Public Class WizardTests

    ''' <summary>
    ''' These are the expected sources for the Documents and Music boxes that GoToStep2 checks. The
    ''' step 3 summary is compared against their shortened forms.
    ''' </summary>
    Private Shared ReadOnly MyDocuments As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    Private Shared ReadOnly MyMusic As String = Environment.GetFolderPath(Environment.SpecialFolder.MyMusic)

    <Fact>
    Public Sub Start_OpensOnTheWelcomePage_AndWarnsToCloseAListedProgramOnlyWhileOneRuns()
        ' This wizard opens before the copied process starts, so the test expects the plain
        ' proceed text. FindButton skips hidden buttons, so Null here means no visible "< Back" on
        ' the welcome page.
        Using w As Wizard = OpenWizard()
            Assert.Same(w.WelcomeWizardPage1, w.WizardControl1.SelectedPage)
            Assert.Equal("To continue, click Next", w.WelcomeWizardPage1.ProceedText)
            Assert.NotNull(FindButton(w, "Update"))
            Assert.NotNull(FindButton(w, "Support"))
            Assert.Null(FindButton(w, "< Back"))
        End Using

        Using temp As New TempFolder
            Dim chrome As String = Path.Combine(temp.Path, "chrome")
            ' /bin/sleep is copied under the file name the test expects the wizard to look for,
            ' then run with 60, so a process of that name stays alive while the second wizard
            ' checks. This needs a Unix-like host that has /bin/sleep.
            File.Copy("/bin/sleep", chrome)
            Using running As Process = Process.Start(New ProcessStartInfo(chrome, "60") With {.UseShellExecute = False})
                Try
                    Using w As Wizard = OpenWizard()
                        Assert.Equal("Close all programs and then click Next to continue", w.WelcomeWizardPage1.ProceedText)
                        Assert.Contains("Make sure all other programs are closed before starting backup", w.WelcomeWizardPage1.IntroductionText)
                    End Using
                Finally
                    ' Kill runs in Finally so that the process stops even when an assertion fails.
                    ' Otherwise it would keep running for up to 60 seconds into later tests.
                    running.Kill()
                End Try
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Update_StartsTheUpdaterWithCheckNow()
        Using temp As New TempFolder, w As Wizard = OpenWizard()
            ' The program looks for the updater in its own folder; under the test host that is the
            ' host's, so the wizard is pointed at a copy of the built updater in the temp folder.
            Dim updater As String = Path.Combine(temp.Path, "updater.exe")
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "updater.exe"), updater)
            ' The field is set by reflection after the wizard is open and before the click, so the
            ' Update button starts the copy rather than a path under the test host.
            GetType(Wizard).GetField("updaterModulePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(w, updater)

            Click(w, "Update")

            Dim log As String = Path.Combine(temp.Path, "updater.log")
            ' The updater runs as its own process, so the test pumps messages until the log that
            ' process writes mentions /checknow, and fails after PumpUntil's default 30 seconds.
            ' The Visible check then shows that the click left the wizard open.
            PumpUntil(Function() File.Exists(log) AndAlso File.ReadAllText(log).Contains("/checknow: an update check was asked for"))
            Assert.True(w.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub Step1_RefusesNextWithNothingChecked_AndSelectAllTogglesTheEnabledBoxes()
        Using w As Wizard = OpenWizard()
            Click(w, "Next >")
            Assert.Same(w.WizardPage1, w.WizardControl1.SelectedPage)
            Assert.False(w.chkDownloads.Enabled, "Downloads is found through the Windows known-folder API only.")

            ' A 50 ms timer closes the modal box, so the click returns. The expected list holds
            ' exactly one message, captioned Backup, and step 1 stays selected.
            Assert.Equal({"Backup: You need to choose which items to backup"}, MessagesShownBy(Sub() Click(w, "Next >")))
            Assert.Same(w.WizardPage1, w.WizardControl1.SelectedPage)

            Dim boxes As DevExpress.XtraEditors.CheckEdit() = {w.chkDocuments, w.chkPictures, w.chkMusic, w.chkVideos, w.chkFavorites, w.chkDesktop,
                w.chkDownloads, w.chkWindowsLiveMail, w.chkChromeBookmarks, w.chkEdgeFavorites, w.chkEmClient, w.chkOutlook}
            Click(w, "Select All")
            ' Select All checks only the enabled boxes, so each box's Checked equals its Enabled,
            ' and Downloads stays unchecked while it is disabled.
            Assert.All(boxes, Sub(box) Assert.Equal(box.Enabled, box.Checked))
            Click(w, "Unselect All")
            Assert.All(boxes, Sub(box) Assert.False(box.Checked))
            Assert.NotNull(FindButton(w, "Select All"))
        End Using
    End Sub

    ''' <summary>
    ''' From the welcome page, checks Documents and Music and moves on to step 2.
    ''' </summary>
    Private Shared Sub GoToStep2(ByVal w As Wizard)
        ' Setting Checked directly stands in for clicking the boxes. The second Next then passes
        ' step 1's check that something is chosen.
        Click(w, "Next >")
        w.chkDocuments.Checked = True
        w.chkMusic.Checked = True
        Click(w, "Next >")
        Assert.Same(w.WizardPage2, w.WizardControl1.SelectedPage)
    End Sub

    ''' <summary>
    ''' Picks a destination whose Backup folder lands in the given folder, and moves on. The
    ''' wizard makes that folder from the item's first three characters; a relative one lands in
    ''' the current folder, which the test points at its own temp folder meanwhile.
    ''' </summary>
    Private Shared Sub ChooseDestinationIn(ByVal w As Wizard, ByVal folder As String)
        Dim startFolder As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = folder
        Try
            ' The item goes straight into the list rather than through Refresh, so the test
            ' controls its text. Its first three characters, "T1_", give the folder T1_Backup
            ' relative to the current folder.
            w.cbDestination.Properties.Items.Add("T1_ - test")
            w.cbDestination.SelectedItem = "T1_ - test"
            ' Next must be clicked while the current folder is the test's, because that click is
            ' when the wizard makes the relative folder. Finally restores the old folder even if
            ' Click's assertion fails.
            Click(w, "Next >")
        Finally
            Environment.CurrentDirectory = startFolder
        End Try
    End Sub

    <Fact>
    Public Sub Step2_RefusesNextWithNoDrive_ThenMakesTheBackupFolder_AndTheSummaryShowsTheChoices()
        Using temp As New TempFolder, w As Wizard = OpenWizard()
            GoToStep2(w)
            ' With no destination picked, Next shows exactly one message and stays on step 2.
            Assert.Equal({"Backup: You need to select a destination drive"}, MessagesShownBy(Sub() Click(w, "Next >")))
            Assert.Same(w.WizardPage2, w.WizardControl1.SelectedPage)

            Click(w, "Refresh")
            Dim ready As String() = DriveInfo.GetDrives().Where(Function(d) d.IsReady).Select(Function(d) d.Name).ToArray()
            Assert.NotEmpty(w.cbDestination.Properties.Items)
            ' Every item that Refresh lists must begin with a ready drive's name followed by " -
            ' ". For example, a ready drive named "/" matches an item such as "/ - ...".
            Assert.All(w.cbDestination.Properties.Items.Cast(Of String)(), Sub(item) Assert.Contains(ready, Function(name) item.StartsWith(name & " - ")))

            ' A file of the user's in the Backup folder outlasts the folder's write check.
            Dim usersFile As String = temp.WriteFile(Path.Combine("T1_Backup", "test.txt"), "the user's own")
            ChooseDestinationIn(w, temp.Path)

            Assert.Same(w.WizardPage3, w.WizardControl1.SelectedPage)
            Assert.Equal("the user's own", File.ReadAllText(usersFile))
            Assert.Equal("T1_Backup", w.tb_DestinationPath.Text)
            ' The summary lists Documents and then Music, each passed through ReturnShortString
            ' with a limit of 75.
            Assert.Equal({Wizard.ReturnShortString(MyDocuments, 75), Wizard.ReturnShortString(MyMusic, 75)}, w.ListBoxControl1.Items.Cast(Of String)())
        End Using
    End Sub

    <Fact>
    Public Sub Step3_TogglesDetails_StartBackupShowsTheLibrarysRefusalOfAPathWithoutADriveLetter_AndStopBackupEnds()
        Using temp As New TempFolder, w As Wizard = OpenWizard()
            GoToStep2(w)
            ChooseDestinationIn(w, temp.Path)
            Click(w, "Next >")
            ' The third Next leaves the summary for the backup page, where Next stays disabled.
            Assert.Same(w.WizardPage4, w.WizardControl1.SelectedPage)
            Assert.False(FindButton(w, "Next >").Enabled)

            Click(w, "Show Details")
            Assert.True(w.lblFileCopyRate.Visible AndAlso w.lblEstimatedCompletion.Visible AndAlso w.lblProgressByCount.Visible)
            Click(w, "Hide Details")
            Assert.False(w.lblFileCopyRate.Visible OrElse w.lblEstimatedCompletion.Visible OrElse w.lblProgressByCount.Visible)

            ' Start Backup is expected to show exactly one box, captioned Exception Thrown,
            ' quoting the library's refusal of the relative T1_Backup path, and to leave Start
            ' disabled afterwards.
            Dim shown As List(Of String) = MessagesShownBy(Sub() Click(w, "Start Backup"))
            Dim message As String = Assert.Single(shown)
            Assert.StartsWith("Exception Thrown: Sorry an error has occurred:", message)
            Assert.Contains("The source directory drive specified is malformed.", message)
            Assert.False(w.btn_Start.Enabled)

            Click(w, "Stop Backup")
            ' Stop Backup goes to the completion page with Back disabled, and Finish then hides
            ' the wizard.
            Assert.Same(w.CompletionWizardPage1, w.WizardControl1.SelectedPage)
            Assert.False(FindButton(w, "< Back").Enabled)
            Click(w, "Finish")
            Assert.False(w.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub BackupReport_ShowsItsTextReadOnly_AndClosesItselfOnABlankOne()
        ' The initializer sets stringToShow before Show, so the text is already there when the
        ' form loads.
        Using report As New BackupReport With {.stringToShow = "BACKUP REPORT"}
            report.Show()
            Application.DoEvents()
            Assert.True(report.Visible)
            Assert.Equal("BACKUP REPORT", report.MemoEdit1.Text)
            Assert.True(report.MemoEdit1.ReadOnly)
        End Using

        Using report As New BackupReport With {.stringToShow = "  "}
            ' ShowDialog would block here if the form did not close itself, so the call returning
            ' at all is part of the check.
            report.ShowDialog()
            Assert.False(report.Visible)
        End Using
    End Sub

End Class
