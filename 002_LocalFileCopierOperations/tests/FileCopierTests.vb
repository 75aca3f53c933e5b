''' <summary>
''' Runs FileCopier on real files in a TempFolder through RunCopier, which starts the copy, pumps
''' messages until OperationComplete arrives, and returns that event with the last progress report
''' before it. The tests cover a mixed run with a missing source and an empty directory, skipping or
''' overwriting existing targets, cancelling, a target drive judged too small, and argument checks.
''' BackedUpSources sorts the reported source paths, so the assertions do not depend on the order
''' the copier used.
''' </summary>
Public Class FileCopierTests

    Private Shared Function BackedUpSources(ByVal e As FileCopier.OperationCompleteEventArgs) As String()
        Return e.BackupReportData.SourceTargetPathsBackedUp.Select(Function(p) p.SourceFilePath).OrderBy(Function(p) p).ToArray()
    End Function

    <Fact>
    Public Sub StartOperation_CopiesFilesZeroByteFilesAndEmptyDirectories_AndReportsTheOutcome()
        Using temp As New TempFolder
            Dim small As String = temp.WriteFile(Path.Combine("src", "small.txt"), "alpha")
            ' large.txt is 1,500,000 bytes and sits in a subfolder whose target folder does not
            ' exist yet. Its copied content is compared in full.
            Dim large As String = temp.WriteFile(Path.Combine("src", "sub", "large.txt"), New String("x"c, 1500000))
            Dim empty As String = temp.WriteFile(Path.Combine("src", "empty.txt"), "")
            ' This file is never written, so the test expects the copier to list it under
            ' CouldNotCopy rather than fail the whole run.
            Dim missing As String = Path.Combine(temp.Path, "src", "missing.txt")
            Dim dst As String = Path.Combine(temp.Path, "dst")
            Dim pairs As ILocalFileCopy() = {small, large, empty, missing}.Select(
                Function(s) New CopyPair(s, s.Replace(Path.Combine(temp.Path, "src"), dst), ILocalFileCopy.ActionIfTargetExists.CopyIfSourceIsNewer)).ToArray()
            Dim emptyDirectory As New DirectoryInfo(Path.Combine(dst, "nothing-in-it"))
            Dim copier As New FileCopier With {.EmptyDirectories = {emptyDirectory}}

            Dim run As Tuple(Of FileCopier.OperationCompleteEventArgs, FileCopier.ProgressChangedEventArgs)
            ' A source that is held open elsewhere for reading is still backed up.
            Using otherReader As New FileStream(small, FileMode.Open, FileAccess.Read, FileShare.Read)
                ' The test expects small.txt to be copied even while another stream holds it open
                ' for reading with FileShare.Read.
                run = RunCopier(copier, pairs, FileCopier.FileCopyOrder.DescendingBySize)
            End Using
            Dim e As FileCopier.OperationCompleteEventArgs = run.Item1

            Assert.Null(e.OperationException)
            Assert.False(e.UserCancel)
            Assert.NotNull(run.Item2)
            Assert.Equal("alpha", File.ReadAllText(Path.Combine(dst, "small.txt")))
            Assert.Equal(File.ReadAllText(large), File.ReadAllText(Path.Combine(dst, "sub", "large.txt")))
            Assert.Equal(0L, New FileInfo(Path.Combine(dst, "empty.txt")).Length)
            Assert.True(Directory.Exists(emptyDirectory.FullName))
            Assert.Equal({emptyDirectory.FullName}, e.EmptyDirectoriesCreated.Select(Function(d) d.FullName))
            ' Three of the four sources are reported as backed up. The missing one appears only in
            ' CouldNotCopy, with its exact reason text.
            Assert.Equal({empty, large, small}.OrderBy(Function(p) p), BackedUpSources(e))
            Dim failure As FileCopier.CouldNotCopy = Assert.Single(e.BackupReportData.CouldNotCopy)
            Assert.Equal(missing, failure.SourceFilePath)
            Assert.Equal("The source file does not exist.", failure.ReasonForFailure)
            Assert.False(File.Exists(Path.Combine(dst, "missing.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub CopyIfSourceIsNewer_SkipsAnUpToDateTarget_AndOverwriteTargetCopiesAgain()
        Using temp As New TempFolder
            Dim unchanged As String = temp.WriteFile("same.txt", "same")
            Dim changed As String = temp.WriteFile("changed.txt", "before")
            For Each source As String In {unchanged, changed}
                ' Both sources are given one fixed write time before the first run copies them.
                File.SetLastWriteTime(source, New DateTime(2024, 1, 2, 3, 4, 5))
            Next
            Dim pairsFor = Function(action As ILocalFileCopy.ActionIfTargetExists) {unchanged, changed}.Select(
                Function(s) CType(New CopyPair(s, Path.Combine(temp.Path, "dst", Path.GetFileName(s)), action), ILocalFileCopy)).ToArray()
            Dim copier As New FileCopier

            RunCopier(copier, pairsFor(ILocalFileCopy.ActionIfTargetExists.CopyIfSourceIsNewer))
            File.WriteAllText(changed, "after, and longer")
            ' Only changed.txt gets new content and a later write time. The second run therefore
            ' reports only it, and same.txt is skipped.
            File.SetLastWriteTime(changed, New DateTime(2024, 2, 2, 3, 4, 5))

            Dim newer = RunCopier(copier, pairsFor(ILocalFileCopy.ActionIfTargetExists.CopyIfSourceIsNewer)).Item1
            Assert.Equal({changed}, BackedUpSources(newer))
            Assert.Equal("after, and longer", File.ReadAllText(Path.Combine(temp.Path, "dst", "changed.txt")))

            Dim overwrite = RunCopier(copier, pairsFor(ILocalFileCopy.ActionIfTargetExists.OverwriteTarget))
            ' The total checked below is 4 bytes of "same" plus 17 of "after, and longer", which
            ' is 21. Any bytes kept from the two earlier runs on this copier would push it higher.
            Assert.Equal({changed, unchanged}, BackedUpSources(overwrite.Item1))
            ' The bytes copied are this run's alone: "same" and "after, and longer".
            Assert.Equal(21L, overwrite.Item2.TotalCumulativeBytes)
        End Using
    End Sub

    <Fact>
    Public Sub CancelOperation_EndsTheRunWithUserCancel()
        Using temp As New TempFolder
            Dim source As String = temp.WriteFile("a.txt", "a")
            Dim target As String = Path.Combine(temp.Path, "dst", "a.txt")

            ' cancelAtOnce calls CancelOperation as soon as StartOperation returns, before any
            ' message is pumped. The test expects UserCancel, no exception and no target file.
            Dim e = RunCopier(New FileCopier, {New CopyPair(source, target, ILocalFileCopy.ActionIfTargetExists.OverwriteTarget)}, cancelAtOnce:=True).Item1

            Assert.True(e.UserCancel)
            Assert.Null(e.OperationException)
            Assert.False(File.Exists(target))
        End Using
    End Sub

    <Fact>
    Public Sub StartOperation_EndsWithAnException_WhenTheTargetDriveIsTooSmall()
        Using temp As New TempFolder
            Dim source As String = temp.WriteFile("a.txt", "some bytes")
            Dim copier As New FileCopier
            ' This normal run comes first, so the copier holds a finished run's state before the
            ' failing run below.
            RunCopier(copier, {New CopyPair(source, Path.Combine(temp.Path, "first", "a.txt"), ILocalFileCopy.ActionIfTargetExists.OverwriteTarget)})
            ' With only 1e-15 of the target drive counted as usable, even the 10-byte a.txt does
            ' not fit. The run ends with an IOException, and dst/a.txt is never created.
            copier.MaxDrivePctToConsiderUsable = 0.000000000000001

            Dim e = RunCopier(copier, {New CopyPair(source, Path.Combine(temp.Path, "dst", "a.txt"), ILocalFileCopy.ActionIfTargetExists.OverwriteTarget)}).Item1

            Assert.IsType(Of IOException)(e.OperationException)
            ' Nothing of the earlier run is reported as this one's.
            Assert.Null(e.BackupReportData)
            Assert.Equal(TimeSpan.Zero, e.Elapsed)
            Assert.EndsWith("is not large enough.", e.OperationException.Message)
            Assert.False(File.Exists(Path.Combine(temp.Path, "dst", "a.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub Settings_AndStartOperation_RefuseValuesOutOfRange()
        Dim copier As New FileCopier
        Assert.Throws(Of ArgumentNullException)(Sub() copier.StartOperation(Nothing))
        ' An empty array throws ArgumentOutOfRangeException rather than ArgumentNullException. The
        ' usable share must lie strictly between 0 and 1, because both ends throw.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() copier.StartOperation(New ILocalFileCopy() {}))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() copier.MaxDrivePctToConsiderUsable = 0)
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() copier.MaxDrivePctToConsiderUsable = 1)
        ' CompletionEstimateDelaySeconds refuses 0, and after all these refusals the copier still
        ' reports that it is not busy.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() copier.CompletionEstimateDelaySeconds = 0)
        Assert.False(copier.OperationCurrentlyBusy)
    End Sub

End Class
