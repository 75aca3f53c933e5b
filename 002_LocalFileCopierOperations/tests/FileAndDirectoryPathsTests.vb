''' <summary>
''' Checks the library's path setup on a host whose paths have no drive letter. It covers the
''' setup's refusals of such paths, its file and folder exclusion lists, its find-and-replace
''' argument checks, and a round trip through SaveToBinary and LoadFromBinary. Each test builds its
''' own instance, and the tests that need files keep them in a TempFolder removed at the end.
''' </summary>
Public Class FileAndDirectoryPathsTests

    ' The setup requires a drive letter, so on this machine it refuses every path with its own
    ' errors; its happy path needs Windows.
    <Fact>
    Public Sub Setup_RefusesPathsWithoutADriveLetter_AndCreatePathsWithNothingAdded()
        Using temp As New TempFolder
            Dim paths As New FileAndDirectoryPaths
            Dim source As String = temp.WriteFile("a.txt", "a")

            ' For the same kind of rooted path without a drive letter, AddDirectoryPath throws
            ' IOException while AddFilePath throws ArgumentException. The test pins both exception
            ' types and their messages.
            Dim directoryError = Assert.Throws(Of IOException)(Sub() paths.AddDirectoryPath(temp.Path, SearchOption.AllDirectories, temp.Path))
            Assert.Contains("The source directory drive specified is malformed.", directoryError.Message)
            Dim fileError = Assert.Throws(Of ArgumentException)(Sub() paths.AddFilePath(source, temp.Path))
            Assert.StartsWith("The source file path must be an absolute path.", fileError.Message)
            ' The same source failed the absolute-path check on the line above, yet NotSet gives
            ' the method message. So the method check runs before the path check.
            Assert.Equal("You must set the method.", Assert.Throws(Of ArgumentException)(Sub() paths.AddFilePath(source, temp.Path, TargetPathMethod.NotSet)).Message)
            ' Every Add above threw, so nothing was added and CreatePaths refuses the empty setup.
            Assert.Equal("There are no file or directory paths to create.", Assert.Throws(Of ArgumentException)(Sub() paths.CreatePaths()).Message)
        End Using
    End Sub

    <Fact>
    Public Sub FilenamesToExclude_MatchesIgnoringCaseAndSpaces_AndRefusesADuplicate()
        Dim exclusions As FileAndDirectoryPaths.FileNameExclusions = New FileAndDirectoryPaths().FilenamesToExclude
        exclusions.Add("thumbs.db")

        ' The lookup ignores case and spaces, so "Thumbs .DB" finds the entry stored as
        ' "thumbs.db", and the entry keeps its stored text.
        Assert.Equal("thumbs.db", exclusions("Thumbs .DB", False).FileName)
        Assert.Null(exclusions("desktop.ini", False))
        ' "THUMBS.db" counts as the same name. Adding it throws rather than being ignored, and
        ' Count stays 1.
        Assert.Throws(Of ArgumentException)(Sub() exclusions.Add("THUMBS.db"))
        Assert.Equal(1, exclusions.Count)
    End Sub

    <Fact>
    Public Sub FolderExclusions_SkipAMissingFolder_AndIgnoreADuplicateUnlessAsked()
        Using temp As New TempFolder
            Dim exclusions As FileAndDirectoryPaths.DirectoryExclusions = New FileAndDirectoryPaths().FolderExclusions

            ' A folder that does not exist is dropped silently rather than throwing.
            exclusions.Add(Path.Combine(temp.Path, "not-there"))
            Assert.Equal(0, exclusions.Count)
            ' The second Add of the same folder is ignored and the first entry's TopDirectoryOnly
            ' is kept. A duplicate throws only with throwIfDuplicate:=True.
            exclusions.Add(temp.Path, SearchOption.TopDirectoryOnly)
            exclusions.Add(temp.Path)
            Assert.Equal(1, exclusions.Count)
            Assert.Equal(SearchOption.TopDirectoryOnly, exclusions(0).ExcludeType)
            Assert.Throws(Of ArgumentException)(Sub() exclusions.Add(temp.Path, throwIfDuplicate:=True))
        End Using
    End Sub

    <Fact>
    Public Sub PathFindAndReplace_ChecksItsTexts()
        Assert.Throws(Of ArgumentException)(Function() New FileAndDirectoryPaths.PathFindAndReplace(" ", "D:\"))
        Assert.Throws(Of ArgumentNullException)(Function() New FileAndDirectoryPaths.PathFindAndReplace("C:\", Nothing))
        ' A blank find text throws ArgumentException and a Nothing replacement throws
        ' ArgumentNullException. A find text without a drive letter throws IOException, and its
        ' exact message is checked.
        Assert.Equal("The drive specified for the text to find is not in legal form.",
                     Assert.Throws(Of IOException)(Function() New FileAndDirectoryPaths.PathFindAndReplace("/tmp/Backup", "/tmp/New")).Message)
    End Sub

    <Fact>
    Public Sub SaveToBinary_AndLoadFromBinary_RestoreTheSetup()
        Using temp As New TempFolder
            Dim saved As New FileAndDirectoryPaths With {
                .AlwaysOverwriteTarget = True,
                .PerformDuplicateCheck = True,
                .FileFilterType = FileAndDirectoryPaths.FileFilterMeaning.Inclusions}
            ' The filters go in as "txt" and "*.DOC" and come back from Result normalised to
            ' "*.txt" and "*.doc".
            saved.FileFilter.Filters.AddRange({"txt", "*.DOC"})
            saved.FilenamesToExclude.Add("thumbs.db")
            saved.FilenamesToExclude.Add("desktop.ini")
            saved.FolderExclusions.Add(temp.Path, SearchOption.TopDirectoryOnly)
            Dim setupFile As String = Path.Combine(temp.Path, "setup.bin")
            ' A file of the user's named Test.tmp, in the same folder as setup.bin, must keep its
            ' text after the save.
            Dim usersFile As String = temp.WriteFile("Test.tmp", "the user's own")

            saved.SaveToBinary(setupFile)
            Assert.Equal("the user's own", File.ReadAllText(usersFile))
            Dim loaded As New FileAndDirectoryPaths
            loaded.LoadFromBinary(setupFile)

            Assert.True(loaded.AlwaysOverwriteTarget)
            Assert.True(loaded.PerformDuplicateCheck)
            Assert.Equal(FileAndDirectoryPaths.FileFilterMeaning.Inclusions, loaded.FileFilterType)
            Assert.Equal({"*.txt", "*.doc"}, loaded.FileFilter.Result)
            Assert.Equal({"thumbs.db", "desktop.ini"}, loaded.FilenamesToExclude.GetEnumerable().Select(Function(x) x.FileName))
            Dim folder = Assert.Single(loaded.FolderExclusions.GetEnumerable())
            Assert.Equal(temp.Path, folder.DirectoryPath)
            Assert.Equal(SearchOption.TopDirectoryOnly, folder.ExcludeType)

            ' A blank path throws ArgumentException, and a path to a file that does not exist
            ' throws FileNotFoundException.
            Assert.Throws(Of ArgumentException)(Sub() loaded.LoadFromBinary(" "))
            Assert.Throws(Of FileNotFoundException)(Sub() loaded.LoadFromBinary(Path.Combine(temp.Path, "missing.bin")))
        End Using
    End Sub

End Class
