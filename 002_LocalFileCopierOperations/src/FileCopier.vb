Imports System.ComponentModel
Imports System.IO

''' <summary>
''' Copies each source to its target on a BackgroundWorker and reports progress through two
''' Windows.Forms timers. Counters and results are kept in Shared fields.
''' </summary>
Public Class FileCopier

#Region "Class Variables"

    Private WithEvents bgw As BackgroundWorker

    Private WithEvents tmr As Windows.Forms.Timer
    Private WithEvents bufferedTimer As Windows.Forms.Timer

    Private Const _defaultBufferSize As Integer = 1048576
    Private _remainingSecondsThreshold As Decimal
    ''' <summary>
    ''' Seconds of transfer before a completion estimate is computed. Must be positive.
    ''' </summary>
    Private _completionEstimateDelaySeconds As Integer = 120
    ''' <summary>
    ''' Share of a drive's free space that may be used. Must stay between 0 and 1, both
    ''' excluded.
    ''' </summary>
    Private _maxDrivePctToConsiderUsable As Double = 0.85
    Private _ignoreZeroByteFiles As Boolean = True
    Private _emptyDirectories As IEnumerable(Of DirectoryInfo)

    Private _residualBytes As Long = 0
    Private _remainingSecondsEventRaised As Boolean = False

    ''' <summary>
    ''' These Shared fields belong to the type, so every FileCopier instance uses the same set.
    ''' Several other types read or write them directly: both event-argument classes,
    ''' FileCopyInstructions.Add, and the CollectionItems constructor.
    ''' </summary>
    Private Shared _operationException As Exception
    Private Shared _userCancel As Boolean
    Private Shared _totalCount As Integer
    Private Shared _fileCopiedCount As Integer
    Private Shared _totalBytes As Long
    Private Shared _totalCumulativeBytes As Long

    Private Shared _currentSource As FileInfo
    Private Shared _currentTarget As FileInfo
    Private Shared _currentFileTotalBytes As Long
    Private Shared _currentFileCumulativeBytes As Long

    Private Shared _fileTransferElapsedTimer As Stopwatch
    Private Shared _secondsRemaining As Decimal?

    Private Shared _cncList As List(Of CouldNotCopy)
    Private Shared _stpList As List(Of SourceTargetPaths)
    Private Shared _brd As BackupReportData

    Private Shared _emptyDirectoriesCreated As IEnumerable(Of DirectoryInfo)

#End Region

#Region "Events & Event-Related Code"

    Public Event ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
    Public Event OperationComplete(sender As Object, e As OperationCompleteEventArgs)

    Protected Overridable Sub OnProgressChanged()
        RaiseEvent ProgressChanged(Me, New ProgressChangedEventArgs(_currentFileCumulativeBytes, _currentFileTotalBytes,
                                                                    _totalCumulativeBytes, _totalBytes, _fileCopiedCount, _totalCount))
    End Sub

    Protected Overridable Sub OnOperationComplete()

        RaiseEvent OperationComplete(Me, New OperationCompleteEventArgs())

    End Sub

#End Region

#Region "Public Methods"

    Public Property CompletionEstimateDelaySeconds() As Integer
        Get
            Return _completionEstimateDelaySeconds
        End Get
        Set(value As Integer)
            If value <= 0 Then Throw New ArgumentOutOfRangeException("Completion Estimate Delay (Seconds)", "Must be a postive value." & vbCrLf)
            _completionEstimateDelaySeconds = value
        End Set
    End Property

    Public Property EmptyDirectories() As IEnumerable(Of DirectoryInfo)
        Get
            Return _emptyDirectories
        End Get
        Set(value As IEnumerable(Of DirectoryInfo))
            _emptyDirectories = value
        End Set
    End Property

    Public Property MaxDrivePctToConsiderUsable As Double
        Get
            Return _maxDrivePctToConsiderUsable
        End Get
        Set(value As Double)
            If value <= 0.0 Then Throw New ArgumentOutOfRangeException("Maximum Drive Percent", "Must be a positive value.")
            If value >= 1.0 Then Throw New ArgumentOutOfRangeException("Maximum Drive Percent", "Must be less than 100%.")
            _maxDrivePctToConsiderUsable = value
        End Set
    End Property

    Public ReadOnly Property OperationCurrentlyBusy() As Boolean
        Get
            If bgw Is Nothing Then Return False
            Return bgw.IsBusy
        End Get
    End Property

    ''' <summary>
    ''' Validates the input, resets the Shared state, then starts the worker and both timers.
    ''' The busy check means only one run can be active through this instance at a time.
    ''' </summary>
    Public Sub StartOperation(ilfc As IEnumerable(Of ILocalFileCopy), Optional fileCopyOrder As FileCopyOrder = FileCopyOrder.SourceFilePath)

        Try

            If Me.OperationCurrentlyBusy = True Then Throw New ArgumentException("The operation is currently busy.")
            If ilfc Is Nothing Then Throw New ArgumentNullException("IEnumerable(Of ILocalFileCopy)", "Cannot be null." & vbCrLf)
            ' Count enumerates the whole input sequence once before the worker enumerates it
            ' again.
            If ilfc.Count = 0 Then Throw New ArgumentOutOfRangeException("IEnumerable(Of ILocalFileCopy)", "Cannot be empty." & vbCrLf)

            '...Reset everything before the start of a new operation. 

            Me.Dispose()

            _operationException = Nothing
            _userCancel = False

            _totalCount = 0
            _fileCopiedCount = 0
            _totalBytes = 0
            _totalCumulativeBytes = 0

            _currentSource = Nothing
            _currentTarget = Nothing
            _currentFileTotalBytes = 0
            _currentFileCumulativeBytes = 0

            _cncList = New List(Of CouldNotCopy)
            _stpList = New List(Of SourceTargetPaths)
            _brd = Nothing

            _residualBytes = 0
            _remainingSecondsEventRaised = False
            _fileTransferElapsedTimer = Nothing
            _secondsRemaining = Nothing

            _emptyDirectoriesCreated = Nothing

            Dim bgwParams As New BGW_Params With {.ILFC = ilfc, .RestoreOrder = fileCopyOrder, .EmptyDirectories = _emptyDirectories}

            ' WorkerSupportsCancellation lets CancelAsync be called without throwing. The
            ' actual stopping is driven by _userCancel.
            bgw = New BackgroundWorker With {.WorkerSupportsCancellation = True}
            ' Raises ProgressChanged about ten times per second while the operation runs.
            tmr = New Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
            ' Windows.Forms timers tick on the thread that created them, so they need that
            ' thread's message loop running.
            bufferedTimer = New Windows.Forms.Timer With {.Interval = 6000, .Enabled = True}

            bgw.RunWorkerAsync(bgwParams)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub CancelOperation()
        ' Only sets a flag. The worker checks it between files and before each buffer read,
        ' and CopyFile deletes a partial target when it sees it.
        _userCancel = True
        Me.OnProgressChanged()
    End Sub

#End Region

#Region "Private Methods"

    Private Sub bgw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgw.DoWork

        Try

            If e.Argument Is Nothing Then Exit Try
            Dim bgwParams As BGW_Params = DirectCast(e.Argument, BGW_Params)

            If bgwParams.ILFC IsNot Nothing AndAlso bgwParams.ILFC.Count > 0 Then

                Dim fci As New FileCopyInstructions

                '...Create the instructions for the copy process and keep track of unique target 
                '   drives so I can calculate whether the target is big enough to handle all the
                '   files that will be copied.

                Dim driveList As New List(Of String)

                ' Every input pair goes into _stpList for the report, including pairs whose
                ' source is missing and which FileCopyInstructions rejects.
                For Each ilfc As ILocalFileCopy In bgwParams.ILFC

                    If _userCancel = True Then
                        ' Cancellation depends on polling _userCancel at each loop. Exit Try
                        ' leaves DoWork before BackupReportData is built and before empty
                        ' directories are created.
                        bgw.CancelAsync()
                        Exit Try
                    End If

                    _stpList.Add(New SourceTargetPaths(ilfc.SourceFilePath, ilfc.TargetFilePath))
                    fci.Add(ilfc.SourceFilePath, ilfc.TargetFilePath, ilfc.CopyAction, _ignoreZeroByteFiles)

                    ' Roots are uppercased so that "c:\" and "C:\" are checked as one drive.
                    Dim drive As String = Path.GetPathRoot(ilfc.TargetFilePath).ToUpper
                    If Not driveList.Contains(drive) Then driveList.Add(drive)

                Next

                ' FileCopyInstructions.GetEnumerable returns Nothing, not an empty sequence,
                ' when it holds no items. The queries below depend on this guard.
                If fci.Count > 0 Then

                    '...Does the target have sufficient space to copy the files?

                    '   For example, If I am copying a 100 GB file to a drive with 20 GB of available
                    '   free space, I will receive a warning. However if the same drive and file is
                    '   ALREADY on the target drive (or a file with the same path, name and size), it will
                    '   not flag it since only the cumulative difference will be copied. Partially transferred
                    '   files are not considered for free space purposes.

                    For Each driveLetter As String In driveList

                        If _userCancel = True Then
                            bgw.CancelAsync()
                            Exit Try
                        End If

                        ' Sums only files whose CopyThisFile is True, so targets that are
                        ' already up to date add nothing. Placeholder entries are excluded.
                        Dim cumulativeBytesForDrive As Long = (From ci In fci.GetEnumerable _
                                           Where ci.SourceFileInfo.Name <> Utilities.PlaceholderFileName AndAlso _
                                                 Path.GetPathRoot(ci.TargetFileInfo.FullName).ToUpper = driveLetter AndAlso _
                                                 ci.CopyThisFile = True _
                                           Select ci.SourceFileInfo.Length).Sum

                        Dim driveInfo As New DriveInfo(driveLetter)

                        ' Only this fraction of the free space counts as usable. With 100 GB
                        ' free and the default 0.85, up to 85 GB can be copied to the drive.
                        ' 86 GB of pending files throws and ends the whole operation through
                        ' the outer Catch.
                        If (driveInfo.AvailableFreeSpace * _maxDrivePctToConsiderUsable) < cumulativeBytesForDrive Then
                            Throw New IOException(String.Format("The target drive ({0}) is not large enough.", driveLetter))
                        End If

                    Next

                    '...Handle zero-byte files (they're special...)...Remove them from
                    '   the main list, then create them...

                    Dim zeroByteList = From ci In fci.GetEnumerable _
                                       Where ci.SourceFileInfo.Name <> Utilities.PlaceholderFileName AndAlso _
                                             ci.SourceFileInfo.Length = 0

                    Dim zeroByteListSourcePaths As New List(Of String)
                    Dim zeroByteListTargetPaths As New List(Of String)

                    ' zeroByteList is a deferred query, so Count and For Each each enumerate
                    ' fci again.
                    If zeroByteList.Count > 0 Then
                        For Each zb In zeroByteList

                            If _userCancel = True Then
                                bgw.CancelAsync()
                                Exit Try
                            End If

                            If Not zeroByteListSourcePaths.Contains(zb.SourceFileInfo.FullName) Then
                                zeroByteListSourcePaths.Add(zb.SourceFileInfo.FullName)
                            End If

                            zb.TargetFileInfo.Refresh()
                            If Not zb.TargetFileInfo.Directory.Exists Then zb.TargetFileInfo.Directory.Create()

                            ' Zero-byte targets are created here whether or not CopyThisFile
                            ' is set. They are counted in _fileCopiedCount only when they did
                            ' not already exist.
                            If Not zb.TargetFileInfo.Exists Then
                                zb.TargetFileInfo.Create().Dispose()
                                _fileCopiedCount += 1
                            Else
                                ' This list stores source paths, not target paths. A zero-byte
                                ' source whose target already existed is recorded here, so the
                                ' report loop does not mark it WasBackedUp.
                                If Not zeroByteListTargetPaths.Contains(zb.SourceFileInfo.FullName) Then
                                    zeroByteListTargetPaths.Add(zb.SourceFileInfo.FullName)
                                End If
                            End If

                        Next
                    End If

                    '...The total counts the files that will be copied, as _fileCopiedCount does.
                    '   Placeholders for empty directories, missing sources and targets that are
                    '   already up to date are left out...

                    _totalCount = (From ci In fci.GetEnumerable
                                   Where ci.CopyThisFile = True AndAlso Not ci.SourceFileInfo.Name.Contains(Utilities.PlaceholderFileName)).Count

                    '...If the copy order is set, reorder the IEnumerable...

                    Dim fciIEnum As IEnumerable(Of FileCopyInstructions.CollectionItems) = fci.GetEnumerable

                    Select Case bgwParams.RestoreOrder
                        Case FileCopyOrder.NaturalOrder
                            fciIEnum = (From ci In fciIEnum Where ci.CopyThisFile = True)

                        Case FileCopyOrder.AscendingBySize
                            fciIEnum = (From ci In fciIEnum Where ci.CopyThisFile = True Order By ci.SourceFileInfo.Length)

                        Case FileCopyOrder.DescendingBySize
                            fciIEnum = (From ci In fciIEnum Where ci.CopyThisFile = True Order By ci.SourceFileInfo.Length Descending)

                        Case FileCopyOrder.SourceFilePath
                            fciIEnum = (From ci In fciIEnum Where ci.CopyThisFile = True Order By ci.SourceFileInfo.FullName)
                    End Select

                    '...Set the file timer property for progress statistics...

                    _fileTransferElapsedTimer = New Stopwatch
                    _fileTransferElapsedTimer.Start()

                    '...Perform the copy work. Zero-byte files were already created during the
                    '   zero-byte-file handling, so they are only marked in the back-up report here
                    '   without proceeding with a copy attempt. 

                    For Each ci As FileCopyInstructions.CollectionItems In fciIEnum

                        If _userCancel = True Then
                            bgw.CancelAsync()
                            Exit Try
                        End If

                        ' Zero-byte files were already created above. Here they are only
                        ' marked in the report and are not counted a second time.
                        If zeroByteListSourcePaths.Contains(ci.SourceFileInfo.FullName) Then

                            '..."Copy" empty zero-byte file to the back-up report...

                            If _stpList IsNot Nothing Then
                                Dim stp = (From stp1 In _stpList
                                            Where stp1.SourceFilePath = ci.SourceFileInfo.FullName _
                                              AndAlso stp1.TargetFilePath = ci.TargetFileInfo.FullName)

                                ' WasBackedUp is set only when exactly one report entry has
                                ' this source and target. Duplicate entries for the same pair
                                ' stay unmarked.
                                If stp.Count = 1 Then
                                    If Not zeroByteListTargetPaths.Contains(ci.SourceFileInfo.FullName) Then
                                        stp.First.WasBackedUp = True
                                    End If
                                End If
                            End If

                        Else
                            ' Placeholder entries are neither copied nor counted.
                            If Not ci.SourceFileInfo.Name.Contains(Utilities.PlaceholderFileName) Then

                                If _userCancel = True Then
                                    bgw.CancelAsync()
                                    Exit Try
                                End If

                                _currentSource = ci.SourceFileInfo
                                _currentTarget = ci.TargetFileInfo

                                ' Set before the copy so the 100 ms progress ticks report this
                                ' file.
                                _currentFileCumulativeBytes = 0
                                _currentFileTotalBytes = ci.SourceFileInfo.Length

                                ' A failure on one file is recorded in _cncList and the loop
                                ' continues. Exceptions outside this block end the whole
                                ' operation instead.
                                Try
                                    CopyFile(ci.SourceFileInfo, ci.TargetFileInfo)

                                    '...Modify the back-up report...

                                    If _stpList IsNot Nothing Then
                                        Dim stpResults = From stp1 In _stpList
                                                         Where stp1.SourceFilePath = ci.SourceFileInfo.FullName _
                                                           AndAlso stp1.TargetFilePath = ci.TargetFileInfo.FullName

                                        If stpResults.Count = 1 Then
                                            ci.TargetFileInfo.Refresh()
                                            If ci.TargetFileInfo.Exists = True Then
                                                stpResults.First.WasBackedUp = True
                                            End If
                                        End If
                                    End If

                                Catch ex As Exception

                                    '...If the source is a zero-byte file, I will have already created a place 
                                    '   holder file. I should not flag this as not-copied...

                                    If Not zeroByteListSourcePaths.Contains(ci.SourceFileInfo.FullName) Then
                                        _cncList.Add(New CouldNotCopy(ci.SourceFileInfo.FullName, ci.TargetFileInfo.FullName, ex.Message))
                                    End If

                                End Try

                                '...At this point, I have either copied the file or not. If so, I *might* 
                                '   need to modify the copied file's properties. However, since I am using 
                                '   symbolic links in the backup, if the file did not copy I must not do
                                '   anything to the (NON-existing) target as this would assign file 
                                '   properties to the target directory, NOT the target file (which doesn't 
                                '   exist at this time). 

                                ci.TargetFileInfo.Refresh()
                                ' Attributes and timestamps are applied only after the stream
                                ' is closed, because the write itself updates the last-write
                                ' time. Zero-length targets are skipped here.
                                If ci.TargetFileInfo.Exists AndAlso ci.TargetFileInfo.Length > 0 Then
                                    File.SetAttributes(ci.TargetFileInfo.FullName, File.GetAttributes(ci.SourceFileInfo.FullName))
                                    File.SetCreationTime(ci.TargetFileInfo.FullName, ci.SourceFileInfo.CreationTime)
                                    File.SetLastWriteTime(ci.TargetFileInfo.FullName, ci.SourceFileInfo.LastWriteTime)

                                    ' _residualBytes holds the total length of completed
                                    ' files, and CopyFile adds the current file's stream
                                    ' position to it. For example, after files of 10 MB and 5
                                    ' MB, the residual is 15 MB, and 3 MB into a third file
                                    ' _totalCumulativeBytes is 18 MB.
                                    _residualBytes += ci.TargetFileInfo.Length
                                    _totalCumulativeBytes = _residualBytes
                                End If

                                ' Incremented for every processed non-placeholder file,
                                ' including those that failed in the block above.
                                _fileCopiedCount += 1

                            End If
                        End If

                    Next

                    '...Once the fciIEnum variable is out of scope, dump the FileCopyInstructions object.

                    If Not fci Is Nothing Then fci.ClearInternalList()

                    '...Finally, create the final report data...

                    _brd = New BackupReportData(_cncList, _stpList)

                End If

            End If

            '...If I need to create empty directories (this is also reached when there
            '   are no files to copy)...

            If Not bgwParams.EmptyDirectories Is Nothing AndAlso bgwParams.EmptyDirectories.Count > 0 Then
                ' This step also runs when there were no files to copy, but a cancel or
                ' exception earlier skips it.
                Dim edCreated As New List(Of DirectoryInfo)
                For Each ed In bgwParams.EmptyDirectories

                    If _userCancel = True Then
                        bgw.CancelAsync()
                        Exit Try
                    End If

                    ed.Refresh()
                    If Not ed.Exists Then
                        ed.Create()
                        edCreated.Add(ed)
                    End If
                Next
                ' ToArray makes the result a fixed copy that later changes to edCreated cannot
                ' affect. Only directories that did not already exist are listed.
                _emptyDirectoriesCreated = edCreated.ToArray
            End If

        Catch ex As Exception
            ' The exception is kept for OperationCompleteEventArgs.OperationException rather
            ' than rethrown. RunWorkerCompleted still runs and raises OperationComplete.
            _operationException = ex
            bgw.CancelAsync()
        End Try

    End Sub

    Private Sub bgw_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgw.RunWorkerCompleted
        Try

            ' Raised before the timers stop so that listeners receive the final counts.
            OnProgressChanged()

            If _fileTransferElapsedTimer IsNot Nothing Then _fileTransferElapsedTimer.Stop()
            If tmr IsNot Nothing Then tmr.Enabled = False
            If bufferedTimer IsNot Nothing Then bufferedTimer.Enabled = False

            ' Dispose sets bgw to Nothing before OperationComplete is raised.
            ' OperationCurrentlyBusy is therefore False inside the handler, so
            ' StartOperation's busy check passes there.
            Me.Dispose()

            OnOperationComplete()

        Catch ex As Exception
            _operationException = ex
        End Try
    End Sub

#Region "Timer Event Handlers"

    Private Sub tmr_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmr.Tick

        If _secondsRemaining.HasValue Then
            Dim secRemaining = GetSecondsRemaing()
            If secRemaining <= _remainingSecondsThreshold Then
                If _remainingSecondsEventRaised = False Then _remainingSecondsEventRaised = True
            End If
        End If

        OnProgressChanged()

    End Sub

    ''' <summary>
    ''' _secondsRemaining stays Nothing until the stopwatch passes
    ''' CompletionEstimateDelaySeconds, so no completion time is shown before then. With the
    ''' default of 120 s and this 6 s interval, the first estimate comes at the first tick after
    ''' 120 s and is refreshed every 6 s after that.
    ''' </summary>
    Private Sub bufferedTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bufferedTimer.Tick
        ' Check to see if time has elapsed or not. If so, start calculating reports...
        If _fileTransferElapsedTimer IsNot Nothing AndAlso _fileTransferElapsedTimer.Elapsed.TotalSeconds > _completionEstimateDelaySeconds Then _secondsRemaining = GetSecondsRemaing()
    End Sub

#End Region

#Region "File Copy Details"

    ''' <summary>
    ''' Replaces target with a copy of source, creating the target directory if needed. Throws
    ''' FileNotFoundException when source is missing, and the caller records that in _cncList.
    ''' </summary>
    Private Sub CopyFile(ByVal source As FileInfo, ByVal target As FileInfo)
        Try

            If source Is Nothing Then Throw New ArgumentNullException("Source FileInfo", "Cannot be null." & vbCrLf)
            If target Is Nothing Then Throw New ArgumentNullException("Target FileInfo", "Cannot be null." & vbCrLf)

            '...Define the default buffer size...

            Dim bufferSizeBytes As Integer = _defaultBufferSize

            '...Refresh the FileInfo objects to ensure I have the latest properties from the file system...

            source.Refresh()

            '...This should only happen once, but in the event the source file was removed during the
            '   process of the copy, bail if it does not exist...

            If source.Exists Then

                '...If the sourceFileInfo.Length is < the default buffer size, use a 128-byte buffer...

                If source.Length < _defaultBufferSize Then bufferSizeBytes = 128

                '...Target directory? Create it if necessary...

                target.Refresh()
                If Not target.Directory.Exists Then target.Directory.Create()
                ' Any existing target is removed before writing starts. A copy that is
                ' cancelled or that throws after this point leaves no target at that path.
                If target.Exists Then target.Delete()

                '...If the source is zero bytes, just create an empty file and exit the Sub...

                If source.Length = 0 Then
                    target.Create().Dispose()
                    Exit Sub
                End If

                '...Open my streams and do the work...

                Using fsSource As New FileStream(source.FullName, FileMode.Open, FileAccess.Read)
                    Using fsTarget As New FileStream(target.FullName, FileMode.Create)

                        Dim flp As Long = fsSource.Length
                        ' In VB the array bound is the upper index, so this allocates
                        ' bufferSizeBytes + 1 bytes. Each Read asks for at most
                        ' bufferSizeBytes.
                        Dim buffer As Byte() = New Byte(bufferSizeBytes) {}

                        While fsSource.Position < flp

                            ' Leaving here leaves a short target, which is removed in the
                            ' cancel block below.
                            If _userCancel = True Then Exit While
                            Dim bytesRead As Integer = fsSource.Read(buffer, 0, bufferSizeBytes)
                            fsTarget.Write(buffer, 0, bytesRead)

                            '...Time to update the user-defined code here...

                            _totalCumulativeBytes = fsSource.Position + _residualBytes
                            _currentFileCumulativeBytes = fsSource.Position

                        End While

                        fsTarget.Flush()

                    End Using
                End Using

                '...If I am using the small file source *.Length copy method, verify the target
                '   and source are equal and if not, attempt to copy again. I have seen odd cases
                '   where the copy routine above doesn't copy the entire file properly (silently...).

                If bufferSizeBytes = 128 Then
                    ' The length check and CopyTo retry apply only to the 128-byte path, which
                    ' is used for sources under 1 MiB.
                    target.Refresh()

                    If target.Length <> source.Length Then
                        source.CopyTo(target.FullName, True)

                    End If
                End If

                ' Cancellation can stop the read loop partway through a file. A target shorter
                ' than its source is deleted, and one of equal length is kept.
                If _userCancel = True Then

                    '...If the operation was cancelled in the middle of a copy, determine if the target
                    '   file is complete (target file and source are identically sized) and delete it if not.
                    '   User cancel is always "In process of copy" so if the target file is not equal
                    '   to the source, then delete it...

                    target.Refresh()

                    If target.Exists Then
                        If target.Length = source.Length Then
                            'Nothing to do here...
                        Else
                            target.Delete()
                        End If
                    End If
                End If

            Else
                Throw New FileNotFoundException(String.Format("The source file could not be located.{0}{0}{1}", vbCrLf, source.FullName) & vbCrLf)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Delegate Sub CopyFileDelegate(ByVal source As FileInfo, ByVal target As FileInfo)

#End Region

#Region "Helper Methods"

    ''' <summary>
    ''' Bytes copied so far divided by the seconds since the stopwatch started. For example, 300
    ''' MB in 60 s gives about 5 MB per second. Returns 0 before the stopwatch exists or while
    ''' no time has elapsed.
    ''' </summary>
    Private Shared Function GetTransferRate() As Decimal

        GetTransferRate = Nothing
        If Not _fileTransferElapsedTimer Is Nothing Then
            If _fileTransferElapsedTimer.Elapsed.TotalSeconds > 0 Then GetTransferRate = _totalCumulativeBytes / _fileTransferElapsedTimer.Elapsed.TotalSeconds
        End If

    End Function

    ''' <summary>
    ''' Bytes still to copy divided by the rate. With 1000 MB total, 300 MB done and 5 MB/s,
    ''' that is 140 s. Returns 0 when the rate is 0 or nothing remains.
    ''' </summary>
    Private Shared Function GetSecondsRemaing() As Decimal

        GetSecondsRemaing = Nothing
        Dim transferRate As Decimal = GetTransferRate()

        If transferRate > 0 Then

            '...Calculate the remaining seconds...

            Dim remaingBytes As Long = _totalBytes - _totalCumulativeBytes
            If remaingBytes > 0 Then GetSecondsRemaing = remaingBytes / transferRate

        End If

    End Function

    ''' <summary>
    ''' Returns Nothing until bufferedTimer has set a positive _secondsRemaining.
    ''' </summary>
    Private Shared Function GetEstimatedCompletionDT() As DateTime?

        GetEstimatedCompletionDT = Nothing
        If _secondsRemaining.HasValue AndAlso _secondsRemaining.Value > 0 Then
            GetEstimatedCompletionDT = Now.AddSeconds(CDbl(_secondsRemaining.Value))
        End If

    End Function

    ''' <summary>
    ''' Setting the fields to Nothing is what makes OperationCurrentlyBusy return False.
    ''' </summary>
    Private Sub Dispose()
        If Me.bgw IsNot Nothing Then
            bgw.Dispose()
            bgw = Nothing
        End If
        If Me.tmr IsNot Nothing Then
            tmr.Dispose()
            tmr = Nothing
        End If
        If Me.bufferedTimer IsNot Nothing Then
            bufferedTimer.Dispose()
            bufferedTimer = Nothing
        End If
    End Sub

#End Region

#End Region

#Region "Private Shared Class"

    ''' <summary>
    ''' Builds a CollectionItems entry per input. Each entry decides whether its file is copied
    ''' and adds to the Shared totals.
    ''' </summary>
    Private Class FileCopyInstructions
        Inherits System.Collections.CollectionBase

        ''' <summary>
        ''' A Shared initializer runs once, when the class is first used. Drives that appear
        ''' after that are not in this list.
        ''' </summary>
        Private Shared driveDesignations() As String = Utilities.GetAllDriveDesignations

        Public Sub Add(ByVal sourceFilePath As String, ByVal targetFilePath As String, _
                       ByVal copyDecision As ILocalFileCopy.ActionIfTargetExists, ByVal ignoreZeroByteFiles As Boolean)
            Try
                Dim sfi As New FileInfo(sourceFilePath)

                ' A source that is missing and is not a placeholder gets no item. It goes
                ' straight to _cncList, so it adds nothing to the totals.
                If sfi.Exists = True Then
                    MyBase.List.Add(New FileCopyInstructions.CollectionItems(sourceFilePath, targetFilePath, copyDecision))
                Else
                    If sfi.Name.Contains(Utilities.PlaceholderFileName) = True Then
                        MyBase.List.Add(New FileCopyInstructions.CollectionItems(sourceFilePath, targetFilePath, copyDecision))
                    Else
                        _cncList.Add(New CouldNotCopy(sourceFilePath, targetFilePath, "The source file does not exist."))
                    End If

                End If

            Catch ex As Exception
                Throw
            End Try
        End Sub

        Public Sub Remove(ByVal sourceFilePath As String, ByVal targetDirectoryPath As String)
            Try
                ' Matches on the target's directory, not its full path, and returns Nothing
                ' instead of throwing when there is no match.
                Dim item As FileCopyInstructions.CollectionItems = Me(sourceFilePath, targetDirectoryPath, False)
                If Not item Is Nothing Then MyBase.List.Remove(item) '...Remove the item from the collection...

            Catch ex As Exception
                Throw
            End Try
        End Sub

        Public Sub ClearInternalList()
            MyBase.List.Clear()
        End Sub

        Public Function GetEnumerable() As IEnumerable(Of FileCopyInstructions.CollectionItems)

            Dim ienum As IEnumerable(Of FileCopyInstructions.CollectionItems) = Nothing

            Try

                If MyBase.List.Count > 0 Then
                    Dim ie = (From ci As FileCopyInstructions.CollectionItems In MyBase.List.Cast(Of CollectionItems) _
                                 Select ci)

                    If ie.Count > 0 Then ienum = ie

                End If

            Catch ex As Exception
                Throw
            End Try

            Return ienum

        End Function

        Public Function GetTargetFilePathDuplication(ByVal targetPath As String) As Boolean

            Dim found As Boolean = False

            Try

                If MyBase.List.Count > 0 Then
                    Dim ie = (From ci As FileCopyInstructions.CollectionItems In MyBase.List.Cast(Of CollectionItems) _
                                 Where ci.TargetFileInfo.FullName.ToLower.Replace(" ", "") = targetPath.ToLower.Replace(" ", ""))
                    found = ie.Count <> 0
                End If

            Catch ex As Exception
                Throw
            End Try

            Return found

        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As FileCopyInstructions.CollectionItems
            Get
                Try
                    If index > MyBase.Count - 1 OrElse index < 0 Then Throw New ArgumentOutOfRangeException("Index", "The collection does not contain this index." & vbCrLf)
                    Return DirectCast(MyBase.List(index), CollectionItems)

                Catch ex As Exception
                    Throw
                End Try
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal sourceFilePath As String, ByVal targetDirectoryPath As String, _
                                              Optional ByVal throwIfNotFound As Boolean = True) As FileCopyInstructions.CollectionItems
            Get
                Try
                    If MyBase.List.Count > 0 Then
                        Dim itemsFound = (From ci As FileCopyInstructions.CollectionItems In MyBase.List.Cast(Of FileCopyInstructions.CollectionItems)
                                          Where ci.SourceFileInfo.FullName.ToLower.Replace(" ", "") = sourceFilePath.ToLower.Replace(" ", "") AndAlso _
                                          ci.TargetFileInfo.Directory.FullName.ToLower.Replace(" ", "") = targetDirectoryPath.ToLower.Replace(" ", ""))

                        ' No match and several matches are both treated as not found.
                        If itemsFound.Count <> 1 Then
                            If throwIfNotFound = True Then Throw New ArgumentException("The instance as specified is not in the collection.")
                            Return Nothing
                        Else
                            Return itemsFound.First
                        End If
                    End If
                    ' An empty collection returns Nothing even when throwIfNotFound is True.
                    Return Nothing

                Catch ex As Exception
                    Throw
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Its constructor sets CopyThisFile and adds to _totalBytes and _totalCount as a side
        ''' effect.
        ''' </summary>
        Public Class CollectionItems

            Private _sourceFileInfo As FileInfo
            Private _targetFileInfo As FileInfo
            Private _copyThisFile As Boolean = False

            Friend Sub New(ByVal sourceFilePath As String, targetFilePath As String, copyDecision As ILocalFileCopy.ActionIfTargetExists)

                Try

                    If String.IsNullOrWhiteSpace(sourceFilePath) = True Then Throw New ArgumentException("The source file path cannot be null or empty.")
                    If String.IsNullOrWhiteSpace(targetFilePath) = True Then Throw New ArgumentException("The target file path cannot be null or empty.")

                    _sourceFileInfo = New FileInfo(sourceFilePath)
                    _targetFileInfo = New FileInfo(targetFilePath)

                    If _sourceFileInfo.Exists Then

                        '...Only process work for a target whose drive letter uses any available
                        '   drive letter from A through Z. Please note I do not account for network
                        '   drive letters...

                        Dim tRoot As String = Path.GetPathRoot(_targetFileInfo.FullName).ToUpper
                        ' A target whose root is not in the drive designations keeps
                        ' CopyThisFile False. It is then never copied and not counted in the
                        ' totals.
                        If driveDesignations.Contains(tRoot) Then

                            Select Case copyDecision

                                Case ILocalFileCopy.ActionIfTargetExists.CopyIfSourceIsNewer
                                    If _targetFileInfo.Exists Then
                                        ' With CopyIfSourceIsNewer, an existing target is
                                        ' replaced if the sizes differ or the source was
                                        ' written later. A target of the same size that is as
                                        ' new or newer is left alone.
                                        If _sourceFileInfo.Length <> _targetFileInfo.Length OrElse _sourceFileInfo.LastWriteTime > _targetFileInfo.LastWriteTime Then _copyThisFile = True
                                    Else
                                        _copyThisFile = True
                                    End If

                                Case ILocalFileCopy.ActionIfTargetExists.OverwriteTarget
                                    _copyThisFile = True

                            End Select

                            '...Since I am actually using symlinks for the file and the original path
                            '   for the file, I need to ignore empty directories for bytes calculation
                            '   and file count.

                            If _copyThisFile = True Then
                                ' Totals include only files that will be copied. A zero-byte
                                ' file adds to the count but adds nothing to the bytes.
                                _totalBytes += _sourceFileInfo.Length
                                _totalCount += 1
                            End If

                        End If
                    Else

                        '...If the source file information is a placeholder file there is no 
                        '   source. Therefore I must reference the fact that it IS my place holder
                        '   file and not trigger a missing source file exception (since the placeholder
                        '   file IS the source file).

                        If _sourceFileInfo.Name.Contains(Utilities.PlaceholderFileName) Then _copyThisFile = True

                    End If

                Catch ex As Exception
                    Throw
                End Try
            End Sub

            Public ReadOnly Property CopyThisFile() As Boolean
                Get
                    Return _copyThisFile
                End Get
            End Property

            Public ReadOnly Property SourceFileInfo() As FileInfo
                Get
                    Return _sourceFileInfo
                End Get
            End Property

            Public ReadOnly Property TargetFileInfo() As FileInfo
                Get
                    Return _targetFileInfo
                End Get
            End Property

        End Class

    End Class

#End Region

#Region "BGW Paramenters Class"

    Private Class BGW_Params

        Public Property ILFC As IEnumerable(Of ILocalFileCopy)
        Public Property RestoreOrder As FileCopyOrder
        Public Property EmptyDirectories As IEnumerable(Of DirectoryInfo)

    End Class

#End Region

#Region "Event Argument Classes"

    ''' <summary>
    ''' Only the three Progress objects are fixed when this instance is created. Every other
    ''' property reads the Shared fields when it is accessed, so its value can change between
    ''' two reads of the same instance.
    ''' </summary>
    Public Class ProgressChangedEventArgs
        Inherits EventArgs

        Private _currentFileProgressByBytes As Progress
        Private _overallProgressByBytes As Progress
        Private _overallProgressByCount As Progress

        Private Const _noValueString As String = "--"

        Friend Sub New(ByVal currentFileCumulativeBytes As Long, ByVal currentFileTotalBytes As Long, _
                       ByVal overallCumulativeBytes As Long, ByVal overallTotalBytes As Long, _
                       ByVal overallCurrentCount As Integer, ByVal overallTotalCount As Integer)
            _currentFileProgressByBytes = New Progress(currentFileCumulativeBytes, currentFileTotalBytes)
            _overallProgressByBytes = New Progress(overallCumulativeBytes, overallTotalBytes)
            _overallProgressByCount = New Progress(overallCurrentCount, overallTotalCount)
        End Sub

        Public ReadOnly Property CouldNotCopyCount As Integer
            Get
                If _cncList IsNot Nothing Then Return _cncList.Count
                ' Return Nothing in an Integer property yields 0.
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property CouldNotCopyCount_String As String
            Get
                Return CouldNotCopyCount.ToString("n0")
            End Get
        End Property

        Public ReadOnly Property CurrentFileCumulativeBytes As Long
            Get
                Return _currentFileCumulativeBytes
            End Get
        End Property

        Public ReadOnly Property CurrentFileCumulativeBytes_String As String
            Get
                Return Utilities.GetFileSizeString(_currentFileCumulativeBytes)
            End Get
        End Property

        Public ReadOnly Property CurrentFileProgressByBytes As Progress
            Get
                Return _currentFileProgressByBytes
            End Get
        End Property

        Public ReadOnly Property CurrentFileTotalBytes As Long
            Get
                Return _currentFileTotalBytes
            End Get
        End Property

        Public ReadOnly Property CurrentFileTotalBytes_String As String
            Get
                Return Utilities.GetFileSizeString(_currentFileTotalBytes)
            End Get
        End Property

        Public ReadOnly Property CurrentSource As FileInfo
            Get
                Return _currentSource
            End Get
        End Property

        Public ReadOnly Property CurrentSourceFileName(Optional ByVal maxNumberOfChars As Integer = 50) As String
            Get
                If _currentSource IsNot Nothing Then
                    ' A value of zero or less falls back to 50 characters.
                    If maxNumberOfChars <= 0 Then maxNumberOfChars = 50
                    Return Utilities.GetShortString(_currentSource.Name, maxNumberOfChars)
                End If

                Return _noValueString

            End Get
        End Property

        Public ReadOnly Property CurrentSourceDirectoryPath(Optional ByVal maxNumberOfChars As Integer = 50) As String
            Get
                If _currentSource IsNot Nothing Then
                    If maxNumberOfChars <= 0 Then maxNumberOfChars = 50
                    Return Utilities.GetShortString(_currentSource.Directory.FullName, maxNumberOfChars)
                End If

                Return _noValueString

            End Get
        End Property

        Public ReadOnly Property CurrentTarget As FileInfo
            Get
                Return _currentTarget
            End Get
        End Property

        Public ReadOnly Property CurrentTargetFileName(Optional ByVal maxNumberOfChars As Integer = 50) As String
            Get
                If _currentTarget IsNot Nothing Then
                    If maxNumberOfChars <= 0 Then maxNumberOfChars = 50
                    Return Utilities.GetShortString(_currentTarget.Name, maxNumberOfChars)
                End If

                Return _noValueString

            End Get
        End Property

        Public ReadOnly Property CurrentTargetDirectoryPath(Optional ByVal maxNumberOfChars As Integer = 50) As String
            Get
                If _currentTarget IsNot Nothing Then
                    If maxNumberOfChars <= 0 Then maxNumberOfChars = 50
                    Return Utilities.GetShortString(_currentTarget.Directory.FullName, maxNumberOfChars)
                End If

                Return _noValueString

            End Get
        End Property

        Public ReadOnly Property Elapsed As TimeSpan
            Get
                If Not _fileTransferElapsedTimer Is Nothing Then
                    Return _fileTransferElapsedTimer.Elapsed
                End If

                Return Nothing

            End Get
        End Property

        Public ReadOnly Property Elapsed_String() As String
            Get
                If Not _fileTransferElapsedTimer Is Nothing Then
                    ' Uses the Hours component, not TotalHours, so 25 hours shows as 01:00:00.
                    Return String.Format("{0:00}:{1:00}:{2:00}", _fileTransferElapsedTimer.Elapsed.Hours, _fileTransferElapsedTimer.Elapsed.Minutes, _fileTransferElapsedTimer.Elapsed.Seconds)
                End If

                Return _noValueString

            End Get
        End Property

        Public ReadOnly Property EstimatedCompletionDateTime() As DateTime?
            Get
                Return GetEstimatedCompletionDT()
            End Get
        End Property

        Public ReadOnly Property EstimatedCompletionDateTime_String(Optional ByVal showMinutesLeft As Boolean = False) As String
            Get
                Dim ecd = EstimatedCompletionDateTime
                If ecd.HasValue = True Then

                    ' Within 75 seconds of completion, the time is shown with seconds.
                    ' ecd.HasValue already ensures _secondsRemaining has a value.
                    If _secondsRemaining < 75 Then
                        Return String.Format("{0} {1}", ecd.Value.ToShortDateString, ecd.Value.ToLongTimeString)
                    End If

                    If showMinutesLeft = True Then
                        Dim rTime As TimeSpan = ecd.Value - Now
                        ' Converting Double to Integer rounds, so 1.4 minutes becomes 1 and
                        ' the "Minutes Left" text is omitted. At least 2 rounded minutes are
                        ' needed to show it.
                        Dim minutesLeft As Integer = rTime.TotalMinutes
                        If minutesLeft > 1 Then
                            Return String.Format("{0} {1} (Approx. {2:f0} Minutes Left)", ecd.Value.ToShortDateString, ecd.Value.ToShortTimeString, minutesLeft)
                        Else
                            Return String.Format("{0} {1}", ecd.Value.ToShortDateString, ecd.Value.ToShortTimeString)
                        End If
                    Else
                        Return String.Format("{0} {1}", ecd.Value.ToShortDateString, ecd.Value.ToShortTimeString)
                    End If
                End If

                Return _noValueString

            End Get
        End Property

        Public ReadOnly Property FileCopiedCount As Integer
            Get
                Return _fileCopiedCount
            End Get
        End Property

        Public ReadOnly Property FileCopiedCount_String As String
            Get
                Return _fileCopiedCount.ToString("n0")
            End Get
        End Property

        Public ReadOnly Property FileTransferRate() As Decimal
            Get
                Return GetTransferRate()
            End Get
        End Property

        Public ReadOnly Property FileTransferRate_String() As String
            Get
                ' Convert.ToInt64 rounds the rate to whole bytes per second.
                Return Utilities.GetFileSizeString(Convert.ToInt64(GetTransferRate())) & " per second"
            End Get
        End Property

        Public ReadOnly Property OverallProgressByBytes As Progress
            Get
                Return _overallProgressByBytes
            End Get
        End Property

        Public ReadOnly Property OverallProgressByCount As Progress
            Get
                Return _overallProgressByCount
            End Get
        End Property

        Public ReadOnly Property SecondsRemaining As Decimal
            Get
                Return GetSecondsRemaing()
            End Get
        End Property

        Public ReadOnly Property SecondsRemaining_String(Optional ByVal numberOfDecimalPlaces As Integer = 1) As String
            Get
                ' A negative number of decimal places falls back to 1.
                If numberOfDecimalPlaces < 0 Then numberOfDecimalPlaces = 1
                Dim strFormat As String = "f" & numberOfDecimalPlaces.ToString
                Return SecondsRemaining.ToString(strFormat)
            End Get
        End Property

        Public ReadOnly Property TotalBytes As Long
            Get
                Return _totalBytes
            End Get
        End Property

        Public ReadOnly Property TotalBytes_String As String
            Get
                Return Utilities.GetFileSizeString(_totalBytes)
            End Get
        End Property

        Public ReadOnly Property TotalCount As Integer
            Get
                Return _totalCount
            End Get
        End Property

        Public ReadOnly Property TotalCount_String As String
            Get
                Return _totalCount.ToString("n0")
            End Get
        End Property

        Public ReadOnly Property TotalCumulativeBytes As Long
            Get
                Return _totalCumulativeBytes
            End Get
        End Property

        Public ReadOnly Property TotalCumulativeBytes_String As String
            Get
                Return Utilities.GetFileSizeString(_totalCumulativeBytes)
            End Get
        End Property

        Public ReadOnly Property UserCancel As Boolean
            Get
                Return _userCancel
            End Get
        End Property

    End Class

    Public Class OperationCompleteEventArgs
        Inherits EventArgs

        Public ReadOnly Property BackupReportData As BackupReportData
            Get
                Return _brd
            End Get
        End Property

        Public ReadOnly Property Elapsed As TimeSpan
            Get
                ' When the stopwatch is Nothing, the Get ends without Return and yields
                ' TimeSpan.Zero.
                If Not _fileTransferElapsedTimer Is Nothing Then
                    Return _fileTransferElapsedTimer.Elapsed
                End If
            End Get
        End Property

        Public ReadOnly Property Elapsed_String() As String
            Get
                If Not _fileTransferElapsedTimer Is Nothing Then
                    Return String.Format("{0:00}:{1:00}:{2:00}", _fileTransferElapsedTimer.Elapsed.Hours, _fileTransferElapsedTimer.Elapsed.Minutes, _fileTransferElapsedTimer.Elapsed.Seconds)
                Else
                    Return "--"
                End If
            End Get
        End Property


        Public ReadOnly Property EmptyDirectoriesCreated As IEnumerable(Of DirectoryInfo)
            Get
                Return _emptyDirectoriesCreated
            End Get
        End Property

        Public ReadOnly Property FileTransferRate() As Decimal
            Get
                Return GetTransferRate()
            End Get
        End Property

        Public ReadOnly Property FileTransferRate_String() As String
            Get
                Return Utilities.GetFileSizeString(Convert.ToInt64(GetTransferRate())) & " per second"
            End Get
        End Property

        Public ReadOnly Property OperationException() As Exception
            Get
                Return _operationException
            End Get
        End Property

        Public ReadOnly Property UserCancel As Boolean
            Get
                Return _userCancel
            End Get
        End Property

    End Class

    Public Enum FileCopyOrder
        NaturalOrder
        SourceFilePath
        AscendingBySize
        DescendingBySize
    End Enum

#End Region

#Region "Back-up Data Results"

    Public Class BackupReportData

        Private _couldNotCopy As IEnumerable(Of CouldNotCopy)
        Private _sourceAndTargetPaths As IEnumerable(Of SourceTargetPaths)

        ''' <summary>
        ''' Stores the lists passed in, not copies, so later changes to _cncList or _stpList
        ''' show through these properties.
        ''' </summary>
        Friend Sub New(ByVal cncEnumerable As IEnumerable(Of CouldNotCopy), ByVal stpEnumerable As IEnumerable(Of SourceTargetPaths))
            Try
                If cncEnumerable Is Nothing Then Throw New ArgumentNullException("IEnumerable(Of CouldNotCopy)", "Cannot be null." & vbCrLf)
                If stpEnumerable Is Nothing Then Throw New ArgumentNullException("IEnumerable(Of SourceTargetPaths)", "Cannot be null." & vbCrLf)

                _couldNotCopy = cncEnumerable
                _sourceAndTargetPaths = stpEnumerable

            Catch ex As Exception
                Throw
            End Try
        End Sub


        Public ReadOnly Property CouldNotCopy As IEnumerable(Of CouldNotCopy)
            Get
                Return _couldNotCopy
            End Get
        End Property

        Public ReadOnly Property CouldNotCopyCount As Integer
            Get
                If Not _couldNotCopy Is Nothing Then Return _couldNotCopy.Count
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property CouldNotCopyCount_String As String
            Get
                Return CouldNotCopyCount.ToString("n0")
            End Get
        End Property

        Public ReadOnly Property SourceAndTargetPaths As IEnumerable(Of SourceTargetPaths)
            Get
                Return _sourceAndTargetPaths
            End Get
        End Property

        Public ReadOnly Property SourceAndTargetPathsCount As Integer
            Get
                If Not _sourceAndTargetPaths Is Nothing Then Return _sourceAndTargetPaths.Count
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property SourceAndTargetPathsCount_String As String
            Get
                Return SourceAndTargetPathsCount.ToString("n0")
            End Get
        End Property

        Public ReadOnly Property SourceTargetPathsBackedUp As IEnumerable(Of SourceTargetPaths)
            Get
                If Not _sourceAndTargetPaths Is Nothing AndAlso _sourceAndTargetPaths.Count > 0 Then
                    ' Deferred query, evaluated again on each access. Placeholder entries are
                    ' left out of both the backed-up and not-backed-up views.
                    Dim stp = (From tmpStp As SourceTargetPaths In _sourceAndTargetPaths
                              Where tmpStp.WasBackedUp = True AndAlso Not tmpStp.SourceFilePath.Contains(Utilities.PlaceholderFileName))
                    Return stp
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property SourceTargetPathsBackedUpCount As Integer
            Get
                If Not SourceTargetPathsBackedUp Is Nothing Then Return SourceTargetPathsBackedUp.Count
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property SourceTargetPathsBackedUpCount_String As String
            Get
                Return SourceTargetPathsBackedUpCount.ToString("n0")
            End Get
        End Property

        Public ReadOnly Property SourceTargetPathsNotBackedUp As IEnumerable(Of SourceTargetPaths)
            Get
                If Not _sourceAndTargetPaths Is Nothing AndAlso _sourceAndTargetPaths.Count > 0 Then
                    Dim stp = (From tmpStp As SourceTargetPaths In _sourceAndTargetPaths
                               Where tmpStp.WasBackedUp = False AndAlso Not tmpStp.SourceFilePath.Contains(Utilities.PlaceholderFileName))
                    Return stp
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property SourceTargetPathsNotBackedUpCount As Integer
            Get
                If Not SourceTargetPathsNotBackedUp Is Nothing Then Return SourceTargetPathsNotBackedUp.Count
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property SourceTargetPathsNotBackedUpCount_String As String
            Get
                Return SourceTargetPathsNotBackedUpCount.ToString("n0")
            End Get
        End Property

    End Class

    Public Class SourceTargetPaths

        Private _sourceFilePath As String
        Private _targetFilePath As String
        Private _wasBackedUp As Boolean = False

        Friend Sub New(ByVal source As String, ByVal target As String)
            ' If either path is blank, both paths stay Nothing. Non-blank paths are trimmed,
            ' and the report loops compare these trimmed values with FileInfo.FullName.
            If Not String.IsNullOrWhiteSpace(source) AndAlso Not String.IsNullOrWhiteSpace(target) Then
                _sourceFilePath = source.Trim
                _targetFilePath = target.Trim
            End If
        End Sub

        Public ReadOnly Property SourceFilePath() As String
            Get
                Return _sourceFilePath
            End Get
        End Property

        Public ReadOnly Property TargetFilePath() As String
            Get
                Return _targetFilePath
            End Get
        End Property

        ''' <summary>
        ''' Only code in this assembly can set this.
        ''' </summary>
        Public Property WasBackedUp() As Boolean
            Get
                Return _wasBackedUp
            End Get
            Friend Set(value As Boolean)
                _wasBackedUp = value
            End Set
        End Property

    End Class

    Public Class CouldNotCopy

        Private _sourceFilePath As String
        Private _targetFilePath As String
        Private _reasonForFailure As String = "Unknown"

        Friend Sub New(ByVal sourceFilePath As String, ByVal targetFilePath As String)
            If Not String.IsNullOrWhiteSpace(sourceFilePath) AndAlso Not String.IsNullOrWhiteSpace(targetFilePath) Then
                _sourceFilePath = sourceFilePath.Trim
                _targetFilePath = targetFilePath.Trim
            End If
        End Sub

        Friend Sub New(ByVal sourceFilePath As String, ByVal targetFilePath As String, ByVal reason As String)
            If Not String.IsNullOrWhiteSpace(sourceFilePath) AndAlso Not String.IsNullOrWhiteSpace(targetFilePath) Then
                _sourceFilePath = sourceFilePath.Trim
                _targetFilePath = targetFilePath.Trim
                ' The reason is kept only when both paths are valid. Otherwise it stays
                ' "Unknown".
                If Not String.IsNullOrWhiteSpace(reason) Then _reasonForFailure = reason.Trim
            End If
        End Sub

        Public ReadOnly Property ReasonForFailure() As String
            Get
                Return _reasonForFailure
            End Get
        End Property

        Public ReadOnly Property SourceFilePath() As String
            Get
                Return _sourceFilePath
            End Get
        End Property

        Public ReadOnly Property TargetFilePath() As String
            Get
                Return _targetFilePath
            End Get
        End Property

    End Class

#End Region

End Class
