' Builds a list of source-to-target file copy pairs from configured file and directory entries,
' applying file name exclusions, folder exclusions, an extension filter and an optional target
' path find-and-replace. Callers fill the setup through the Add methods, then call CreatePaths,
' which resets the Shared run state, starts a 150 ms Windows Forms timer that raises
' ProgressChanged, and runs bgw_DoWork. Each candidate file passes through AddToSourceAndTarget
' into a SourceAndTarget collection, whose items compute target paths and report duplicate targets
' as PathExceptions. On completion the pairs are copied out, the worker and timer disposed, and
' OperationComplete raised; both argument classes read the Shared fields directly.
Imports CompressAndEncrypt

Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Linq

Public Class FileAndDirectoryPaths

    ''' <summary>
    ''' Input collections for a run. The path Add and Remove methods of this class refuse changes
    ''' while a run is busy, but the exclusion collections exposed by FilenamesToExclude and
    ''' FolderExclusions are handed out directly and have no such check, even though
    ''' AddToSourceAndTarget reads them during the run.
    ''' </summary>
    Private _fcs As New FileCopySetup
    Private _dcs As New DirectoryCopySetup
    Private _directoryExclusions As New DirectoryExclusions
    Private _fne As New FileNameExclusions

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on bgw_DoWork, bgw_RunWorkerCompleted and
    ''' tmr_Tick attach automatically whenever CreatePaths assigns a new instance; Dispose sets both
    ''' back to Nothing, which is the state OperationCurrentlyBusy reports as not busy.
    ''' </summary>
    Private WithEvents bgw As BackgroundWorker
    Private WithEvents tmr As Timer

    ''' <summary>
    ''' Run state is Shared, so every FileAndDirectoryPaths instance and both event argument classes
    ''' see one set of values, and a CreatePaths call on any instance resets them for all. This
    ''' field holds an exception caught by the worker and decides, in the completion handler,
    ''' whether results are kept or cleared.
    ''' </summary>
    Private Shared _operationException As Exception
    ''' <summary>
    ''' Set by CancelOperation and polled by the worker loops and by GenerateSafeFolderList; only
    ''' CreatePaths sets it back to False.
    ''' </summary>
    Private Shared _userCancel As Boolean
    ''' <summary>
    ''' Started at the top of bgw_DoWork and stopped in the completion handler; its Elapsed value
    ''' feeds both event argument classes and the rate calculation.
    ''' </summary>
    Private Shared _operationElapsedTimer As Stopwatch

    ''' <summary>
    ''' Receives each accepted pair; constructing it also clears the Shared list of committed target
    ''' paths. _pathsCount mirrors its Count after each add and after each placeholder removal, so
    ''' progress events can read a plain integer.
    ''' </summary>
    Private Shared _sourceAndTarget As SourceAndTarget
    Private Shared _pathsCount As Integer

    ''' <summary>
    ''' Per-path failures that do not stop the run. _peCount is kept in step with the list and is
    ''' also compared by SourceAndTarget.Add, before and after appending an item, to detect that the
    ''' item constructor rejected a duplicate target.
    ''' </summary>
    Private Shared _peList As List(Of PathExceptions)
    Private Shared _peCount As Integer

    ''' <summary>
    ''' Pairs per second, set only after a run that had no operation exception and at least one
    ''' pair; otherwise it keeps the zero that CreatePaths assigns.
    ''' </summary>
    Private Shared _pathRatePerSecond As Decimal

    ''' <summary>
    ''' Snapshot of the pairs copied out when a run finishes without an exception; CreatePaths sets
    ''' it to an empty list, so a run with no pairs leaves it empty rather than Nothing.
    ''' </summary>
    Private Shared _sourceTargetList As List(Of SourceAndTarget.CollectionItems)

    ''' <summary>
    ''' Two result documents built at the end of bgw_DoWork: one holding only the input section and
    ''' one that also lists every pair. Both stay Nothing when there are no pairs, when the run
    ''' returned early on cancel, or when an exception occurred.
    ''' </summary>
    Private Shared _xML_ResultsSetupOnly As XElement
    Private Shared _xML_ResultsWithOutput As XElement

    ''' <summary>
    ''' Target directories for source directories that had no files, gathered through the
    ''' placeholder path in bgw_DoWork; it stays Nothing when no directory entry was processed.
    ''' </summary>
    Private Shared _emptyDirectories As IEnumerable(Of DirectoryInfo)

    '

    Private _alwaysOverwriteTarget As Boolean = False
    ''' <summary>
    ''' Passed to the copy setups at add time, so changing it later affects only entries added
    ''' afterwards; it is also written and restored with the saved settings.
    ''' </summary>
    Private _performDuplicateCheck As Boolean = False

    ''' <summary>
    ''' Selects how _fileFilter is applied in AddToSourceAndTarget; NotSet, the default zero value,
    ''' accepts every extension.
    ''' </summary>
    Private _fileFilterType As FileFilterMeaning
    Private _fileFilter As New FileTypeFilter

    ''' <summary>
    ''' Optional text replacement applied to every computed target path; Nothing means targets are
    ''' used as computed. It is not among the values SaveToBinary writes, so loading a file leaves
    ''' it unchanged.
    ''' </summary>
    Private _targetPathFindAndReplace As PathFindAndReplace

    ''' <summary>
    ''' ProgressChanged is raised on each timer tick, by CancelOperation and once at completion;
    ''' OperationComplete is raised once at the very end, after the worker and timer are disposed.
    ''' Neither argument class carries a snapshot: each property reads the Shared fields when it is
    ''' called.
    ''' </summary>
    Public Event ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
    Public Event OperationComplete(ByVal sender As Object, ByVal e As OperationCompleteEventArgs)

    ''' <summary>
    ''' Overridable hooks that create fresh argument objects; because those objects read Shared
    ''' fields, a derived class overriding these sees the same live values as any listener.
    ''' </summary>
    Protected Overridable Sub OnProgressChanged()
        RaiseEvent ProgressChanged(Me, New ProgressChangedEventArgs())
    End Sub

    Protected Overridable Sub OnComplete()
        RaiseEvent OperationComplete(Me, New OperationCompleteEventArgs())
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Each entry is validated by FileCopySetup.CollectionItems when added, so a relative source, a
    ''' UNC target or an unknown drive throws here rather than during the run. With
    ''' PerformDuplicateCheck on, an entry matching an existing source and target, ignoring case and
    ''' spaces, is skipped without an error.
    ''' </summary>
    Public Sub AddFilePath(ByVal sourceFilePath As String, _
                           ByVal targetDirectoryPath As String, _
                           Optional ByVal targetPathMethod As TargetPathMethod = TargetPathMethod.RecurseOriginatingPath)
        Try

            ' The same busy guard appears in every method that edits the path setup, because
            ' bgw_DoWork enumerates these collections while it runs.
            If Me.OperationCurrentlyBusy Then
                Throw New ArgumentException("The operation is currently busy.")
            End If

            With Me._fcs
                .Add(sourceFilePath, _
                     targetDirectoryPath, _
                     targetPathMethod, _
                     Me._performDuplicateCheck)
            End With

        Catch ex As Exception
            Throw
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The lookup ignores case and spaces; it throws ArgumentException when a non-empty collection
    ''' has no such pair, and does nothing when the collection is empty.
    ''' </summary>
    Public Sub RemoveFilePath(ByVal sourceFilePath As String, _
                              ByVal targetDirectoryPath As String)
        Try
            If Me.OperationCurrentlyBusy Then
                Throw New ArgumentException("The operation is currently busy.")
            End If

            With Me._fcs
                .Remove(sourceFilePath, _
                        targetDirectoryPath)
            End With

        Catch ex As Exception
            Throw
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The search option decides in bgw_DoWork whether only the directory itself or it plus its
    ''' readable descendants are scanned. Validation happens in DirectoryCopySetup.CollectionItems,
    ''' which also uppercases the drive of both paths, e.g. c:\Data is stored as C:\Data.
    ''' </summary>
    Public Sub AddDirectoryPath(ByVal sourceDirectoryPath As String, _
                                ByVal sourceDirectorySearchOption As System.IO.SearchOption, _
                                ByVal targetDirectoryPath As String, _
                                Optional ByVal targetDirectoryPathMethod As TargetPathMethod = TargetPathMethod.RecurseOriginatingPath)
        Try

            If Me.OperationCurrentlyBusy Then
                Throw New ArgumentException("The operation is currently busy.")
            End If

            With Me._dcs
                .Add(sourceDirectoryPath, _
                     sourceDirectorySearchOption, _
                     targetDirectoryPath, _
                     targetDirectoryPathMethod, _
                     Me._performDuplicateCheck)
            End With

        Catch ex As Exception
            Throw
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup rules as RemoveFilePath: a missing pair throws when the collection has items,
    ''' and an empty collection makes this a no-op.
    ''' </summary>
    Public Sub RemoveDirectoryPath(ByVal sourceDirectoryPath As String, _
                                   ByVal targetDirectoryPath As String)
        Try
            If Me.OperationCurrentlyBusy Then
                Throw New ArgumentException("The operation is currently busy.")
            End If

            With Me._dcs
                .Remove(sourceDirectoryPath, _
                        targetDirectoryPath)
            End With

        Catch ex As Exception
            Throw
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Starts an asynchronous run and returns at once; results arrive through OperationComplete.
    ''' The order matters: the empty and busy checks come first, then the previous worker and timer
    ''' are disposed, then every Shared field is reset, and only then are the timer and worker
    ''' created, so no tick of this run reads the previous run's counts.
    ''' </summary>
    Public Sub CreatePaths()
        Try

            ' Throws only when both collections are empty, e.g. when only exclusions are
            ' configured; file entries or directory entries alone are enough.
            If Me._fcs.Count = 0 AndAlso Me._dcs.Count = 0 Then
                Throw New ArgumentException("There are no file or directory paths to create.")
            End If

            If Me.OperationCurrentlyBusy Then
                Throw New ArgumentException("The operation is currently busy.")
            End If

            'initialize operation objects and object references
            Me.Dispose()
            ' Cleared first so a failure from an earlier run does not make this run's results look
            ' failed; the cancel flag is reset for the same reason.
            _operationException = Nothing

            _userCancel = False
            _operationElapsedTimer = New Stopwatch

            'create the source and target object
            _sourceAndTarget = New SourceAndTarget
            _pathsCount = 0

            'create the path exceptions list and counter
            _peList = New List(Of PathExceptions)
            _peCount = 0

            ' Assigning Nothing to a Decimal gives 0, the value PathsCreatedRate reports until a
            ' successful run sets it.
            _pathRatePerSecond = Nothing

            ' Starts as an empty list, not Nothing, so SourceAndTargetEnumerable returns an empty
            ' array for a run that produces no pairs or fails.
            _sourceTargetList = New List(Of SourceAndTarget.CollectionItems)

            _xML_ResultsSetupOnly = Nothing
            _xML_ResultsWithOutput = Nothing

            ' Reset to Nothing, so EmptyDirectories reports Nothing rather than an empty sequence
            ' when the run has only file entries.
            _emptyDirectories = Nothing
            'return to user so that events can be handled

            'create timer object reference
            Me.tmr = New Timer With {
                .Interval = 150,
                .Enabled = True
            }

            'create the background worker
            Me.bgw = New BackgroundWorker With {
                .WorkerSupportsCancellation = True
            }

            'start the background worker
            Me.bgw.RunWorkerAsync()

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Only sets the flag; the worker notices it at its next check, which comes before each file
    ''' entry, each directory entry, each directory, each file, and each folder popped in
    ''' GenerateSafeFolderList. The extra progress event lets a listener see UserCancel as True at
    ''' once. Calling it while idle leaves the flag set until the next CreatePaths clears it.
    ''' </summary>
    Public Sub CancelOperation()
        _userCancel = True 'perform operation cancel in background worker wind down
        Me.OnProgressChanged()
    End Sub

    ''' <summary>
    ''' Writes the current setup, not the results: both copy setups, the four settings and both
    ''' exclusion collections, as an eight-entry list whose positions LoadFromBinary reads back by
    ''' index, so the order here and there must stay the same.
    ''' </summary>
    Public Sub SaveToBinary(ByVal filePath As String)
        Try

            If Me.OperationCurrentlyBusy Then
                Throw New ArgumentException("The operation is currently busy.")
            End If

            If String.IsNullOrWhiteSpace(filePath) Then
                Throw New ArgumentException("The file path cannot be null or empty.")
            End If

            ' Only the directory is checked for write access; the file itself need not exist yet.
            Dim fi As New FileInfo(filePath)

            'make sure you can write to this directory
            If Not Utilities.FileDirectoryCanBeWrittenTo(fi.Directory.FullName) Then
                Throw New UnauthorizedAccessException("You do not have permission to write to this directory.")
            End If

            'we are getting IEnumerables (if they have any items to get) so as to not serialize the entire List(Of T) from the CollectionBase
            'which may not work when deserialized
            'restoration of the collection will be done from the generated array lists, not IEnumerable

            Dim fcsIE As IEnumerable(Of FileCopySetup.CollectionItems) = Me._fcs.GetEnumerable
            Dim dcsIE As IEnumerable(Of DirectoryCopySetup.CollectionItems) = Me._dcs.GetEnumerable

            Dim directoryExclusionsIE As IEnumerable(Of DirectoryExclusions.CollectionItems) = Me._directoryExclusions.GetEnumerable
            Dim fileNameExclusionsIE As IEnumerable(Of FileNameExclusions.CollectionItems) = Me._fne.GetEnumerable

            Dim fcsArrayList As New ArrayList
            Dim dcsArrayList As New ArrayList

            Dim directoryExclusionsArrayList As New ArrayList
            Dim fileNameExclusionsArrayList As New ArrayList

            If Not fcsIE Is Nothing Then
                Dim tempAL As New ArrayList
                ' The enumerable is a deferred query over the collection's inner list; copying it
                ' into an ArrayList materializes the items so the saved list holds the items
                ' themselves.
                For Each FileCopySetupCollectionItem In fcsIE
                    tempAL.Add(FileCopySetupCollectionItem)
                Next
                fcsArrayList = tempAL 'if fcsIE has no items, then al will have no items
            End If

            If Not dcsIE Is Nothing Then
                Dim tempAL As New ArrayList
                For Each directoryCopySetupCollectionItem In dcsIE
                    tempAL.Add(directoryCopySetupCollectionItem)
                Next
                dcsArrayList = tempAL 'if dcsIE has no items, then al will have no items
            End If

            If Not directoryExclusionsIE Is Nothing Then
                Dim tempAL As New ArrayList
                For Each directoryExclusionCollectionItem In directoryExclusionsIE
                    tempAL.Add(directoryExclusionCollectionItem)
                Next
                directoryExclusionsArrayList = tempAL 'if directoryExclusionsIE has no items, then al will have no items
            End If

            If Not fileNameExclusionsIE Is Nothing Then
                Dim tempAL As New ArrayList
                For Each fileNameExclusionCollectionItem In fileNameExclusionsIE
                    tempAL.Add(fileNameExclusionCollectionItem)
                Next
                fileNameExclusionsArrayList = tempAL 'if fileNameExclusionsIE has no items, then al will have no items
            End If

            Dim ofaObjectList As New List(Of Object)
            With ofaObjectList
                .Add(fcsArrayList) 'index=0
                .Add(dcsArrayList) 'index=1

                .Add(Me._alwaysOverwriteTarget) 'index=2
                .Add(Me._performDuplicateCheck) 'index=3
                .Add(Me._fileFilterType) 'index=4
                .Add(Me._fileFilter) 'index=5

                .Add(directoryExclusionsArrayList) 'index=6
                .Add(fileNameExclusionsArrayList) 'index=7
            End With

            ' Any failure inside SerializeAndSave propagates unchanged to the caller through the
            ' rethrowing catch.
            CompressAndEncrypt.CAE.Operations.SerializeAndSave(fi.FullName, ofaObjectList, False)

        Catch ex As Exception
            Throw
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Restores the eight values SaveToBinary wrote, by position. A list that is Nothing or not
    ''' exactly eight entries long is ignored without error, leaving the current setup untouched.
    ''' Settings at positions 2 to 5 are always replaced, while each collection is replaced only
    ''' when its saved list is non-empty, so an empty saved collection keeps whatever the current
    ''' one holds.
    ''' </summary>
    Public Sub LoadFromBinary(ByVal filePath As String)
        Try
            'input values
            'operation setting object
            'file path

            If Me.OperationCurrentlyBusy Then
                Throw New ArgumentException("The operation is currently busy.")
            End If

            If String.IsNullOrWhiteSpace(filePath) Then
                Throw New ArgumentException("The file path cannot be null or empty.")
            End If

            Dim fi As New FileInfo(filePath)

            If Not fi.Exists Then
                Throw New FileNotFoundException("The file could not be located.")
            End If

            If Not fi.Attributes > -1 Then
                Throw New ArgumentException("The file is corrupt and cannot be read.")
            End If

            ' A failure in LoadAndDeserialize propagates through the catch; a successful call must
            ' return a List(Of Object) or the assignment fails.
            Dim ofaObjectList As List(Of Object) = CompressAndEncrypt.CAE.Operations.LoadAndDeserialize(fi.FullName)

            If Not ofaObjectList Is Nothing AndAlso ofaObjectList.Count = 8 Then

                Dim FilePathsArrayList As ArrayList = ofaObjectList(0)
                Dim directoryPathsArrayList As ArrayList = ofaObjectList(1)

                ' The entries come back as Object and are converted implicitly to the field types;
                ' an entry of an incompatible type throws InvalidCastException here, before any
                ' collection has been restored.
                Me._alwaysOverwriteTarget = ofaObjectList(2)
                Me._performDuplicateCheck = ofaObjectList(3)

                Me._fileFilterType = ofaObjectList(4)
                Me._fileFilter = ofaObjectList(5)

                Dim directoryExclusionsArrayList As ArrayList = ofaObjectList(6)
                Dim fileNameExclusionsArrayList As ArrayList = ofaObjectList(7)

                If Not FilePathsArrayList Is Nothing AndAlso FilePathsArrayList.Count > 0 Then
                    ' Restore clears the collection before adding and casts each entry to that
                    ' collection's item type.
                    Me._fcs.Restore(FilePathsArrayList)
                End If

                If Not directoryPathsArrayList Is Nothing AndAlso directoryPathsArrayList.Count > 0 Then
                    Me._dcs.Restore(directoryPathsArrayList)
                End If

                If Not directoryExclusionsArrayList Is Nothing AndAlso directoryExclusionsArrayList.Count > 0 Then
                    Me._directoryExclusions.Restore(directoryExclusionsArrayList)
                End If

                If Not fileNameExclusionsArrayList Is Nothing AndAlso fileNameExclusionsArrayList.Count > 0 Then
                    Me._fne.Restore(fileNameExclusionsArrayList)
                End If

            End If

        Catch ex As Exception
            Throw
        Finally
        End Try
    End Sub

#Region " BGW Events "

    Private Delegate Function GenerateSafeFolderListDelegate(ByVal folder As String) As List(Of String)
    Private Delegate Function GetXMLResultsDelegate() As XElement
    Private Delegate Sub AddToSourceAndTargetDelegate(ByVal sourceFilePath As String, ByVal targetDirectoryPath As String, ByVal method As TargetPathMethod)

    ''' <summary>
    ''' Runs on the worker thread. File entries are processed first, then directory entries, each
    ''' file becoming a candidate for AddToSourceAndTarget. A SourceTargetException, and for
    ''' directory files a PathTooLongException, is recorded and the run continues; any other
    ''' exception reaches the outer handler and ends the run. subDirs is declared outside the loops
    ''' so empty target directories accumulate across all directory entries.
    ''' </summary>
    Private Sub bgw_DoWork(ByVal sender As Object, _
                           ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgw.DoWork

        'create the subdirectory list
        Dim subDirs As New List(Of DirectoryInfo)

        ' Everything from the stopwatch start to result generation sits in one try, so any
        ' escaping exception lands in _operationException instead of surfacing as the worker's
        ' e.Error.
        Try

            'start the operation timer
            _operationElapsedTimer.Start()

            'COPY FILES BEGINS--------------------------------------------------------------------------------------------------------------------------------------------------------

            'verify there are files to copy paths for
            If Not Me._fcs Is Nothing AndAlso Me._fcs.Count > 0 Then

                'file copy setup has items to process
                For Each fileCopySetupCollectionItem In Me._fcs.GetEnumerable

                    ' CancelAsync only sets CancellationPending and e.Cancel is never set, so the
                    ' completion handler treats a canceled run like a finished one and keeps the
                    ' pairs gathered so far; returning here also skips building the XML results.
                    If _userCancel Then 'user canceled the operation
                        Me.bgw.CancelAsync()
                        Exit Sub
                    End If

                    Try

                        ' The entry's own method decides the target layout; filters and exclusions
                        ' may still drop the file without raising anything.
                        Me.AddToSourceAndTarget(fileCopySetupCollectionItem.SourceFilePath, _
                                                fileCopySetupCollectionItem.TargetDirectoryPath, _
                                                fileCopySetupCollectionItem.TargetPathMethod)

                    Catch SourceTargetEx As SourceTargetException
                        'catch the exception and add to exception collection
                        _peList.Add(New PathExceptions(fileCopySetupCollectionItem.SourceFilePath, _
                                                       fileCopySetupCollectionItem.TargetDirectoryPath, _
                                                       SourceTargetEx))
                        _peCount += 1

                    Catch otherEx As Exception
                        'uncaught exception
                        Throw

                    Finally
                    End Try

                Next
            End If

            'COPY FILES END-----------------------------------------------------------------------------------------------------------------------------------------------------

            'COPY DIRECTORIES BEGINS--------------------------------------------------------------------------------------------------------------------------------------------
            'verify there are directories to copy paths for
            If Not Me._dcs Is Nothing AndAlso Me._dcs.Count > 0 Then

                'directory copy setup has items to process
                For Each directoryCopySetupCollectionItem In Me._dcs.GetEnumerable

                    If _userCancel Then 'user canceled the operation
                        Me.bgw.CancelAsync()
                        Exit Sub
                    End If

                    'currently searchOption is AllDirectories (default) or TopDirectoryOnly

                    Dim directories As New List(Of String) 'will hold a list of directories to loop through
                    Dim subdirectories As List(Of String)

                    Dim fileList() As String 'will hold a list of files

                    ' AllDirectories gathers the source folder and every descendant listed by
                    ' GenerateSafeFolderList; any other option scans only the source folder
                    ' itself.
                    If directoryCopySetupCollectionItem.SourceDirectorySearchOption = System.IO.SearchOption.AllDirectories Then
                        'we need a list of all directories

                        subdirectories = Me.GenerateSafeFolderList(directoryCopySetupCollectionItem.SourceDirectoryPath)

                        ' GenerateSafeFolderList lists only descendants, so the starting folder is
                        ' added here; sorting with the default string comparison places a parent
                        ' before its children, e.g. C:\Data, C:\Data\A, C:\Data\A\X.
                        If Not subdirectories Is Nothing Then
                            subdirectories.Add(directoryCopySetupCollectionItem.SourceDirectoryPath)
                            subdirectories.Sort()

                            directories.AddRange(subdirectories)
                        End If
                    Else
                        'we only want the source directory
                        directories.Add(directoryCopySetupCollectionItem.SourceDirectoryPath)
                    End If

                    'loop through the directories and add the files
                    For Each directoryName In directories

                        If _userCancel Then 'user canceled the operation
                            Me.bgw.CancelAsync()
                            Exit Sub
                        End If

                        ' Files are listed one folder at a time; an error listing a folder, such
                        ' as access denied, is outside the inner try, so it ends the whole run
                        ' through the outer catch.
                        fileList = Directory.GetFiles(directoryName, "*", SearchOption.TopDirectoryOnly)

                        ' A folder with no files of its own goes to the placeholder branch, even
                        ' when it has subfolders.
                        If fileList.Count > 0 Then
                            For Each fileName In fileList

                                If _userCancel Then 'user canceled the operation
                                    Me.bgw.CancelAsync()
                                    Exit Sub
                                End If

                                Try

                                    ' Every file from this entry is placed relative to the same
                                    ' target directory; with RecurseOriginatingPath the file's
                                    ' source folder path, minus its drive root, is appended under
                                    ' it.
                                    Me.AddToSourceAndTarget(fileName, _
                                                            directoryCopySetupCollectionItem.TargetDirectoryPath, _
                                                            directoryCopySetupCollectionItem.TargetPathMethod)

                                Catch SourceTargetEx As SourceTargetException
                                    'catch the exceptio and add to the exception collection
                                    _peList.Add(New PathExceptions(fileName, directoryName, SourceTargetEx))
                                    _peCount += 1

                                Catch pathTooLongEx As PathTooLongException
                                    'catch the exception and add to the exception collection
                                    _peList.Add(New PathExceptions(fileName, directoryName, pathTooLongEx))
                                    _peCount += 1

                                Catch otherEx As Exception
                                    'uncaught exception
                                    Throw

                                Finally
                                End Try
                            Next
                        Else
                            'directory is empty
                            'use trick to create a yet unused target path
                            Dim tempFileName As String = Path.Combine(directoryName, Utilities.PlaceholderFileName)
                            ' The count before the call tells whether the placeholder pair was
                            ' kept: file name and folder exclusions still apply, since
                            ' skipFiltering bypasses only the extension filter, and a duplicate
                            ' target is appended and removed again inside SourceAndTarget.Add.
                            Dim pairsBeforePlaceholder As Integer = _sourceAndTarget.Count
                            ' This call has no inner try, so any exception from it, including a
                            ' SourceTargetException, ends the run through the outer catch.
                            Me.AddToSourceAndTarget(tempFileName, _
                                                    directoryCopySetupCollectionItem.TargetDirectoryPath, _
                                                    directoryCopySetupCollectionItem.TargetPathMethod, _
                                                    True) 'true to skip filter settings 

                            ' When the placeholder was added, it is the last item. Its target
                            ' directory is kept as an empty directory and the entry itself is
                            ' removed, so the placeholder path is not left in the results. A
                            ' placeholder that was filtered out adds nothing.
                            If _sourceAndTarget.Count > pairsBeforePlaceholder Then

                                'retrieve the unused target directory path
                                Dim SAT As SourceAndTarget.CollectionItems = _sourceAndTarget(_sourceAndTarget.Count - 1)

                                'get the target file path
                                Dim targetFile As New FileInfo(SAT.TargetFilePath)

                                'add the target file directory to list of empty directories
                                subDirs.Add(targetFile.Directory)

                                'remove the unused target file
                                _sourceAndTarget.Remove(_sourceAndTarget.Count - 1)
                                ' Recomputed from the collection so the progress count excludes
                                ' the removed placeholder. The placeholder's normalized target
                                ' stays in the Shared list of committed targets, because Remove
                                ' does not touch that list.
                                _pathsCount = _sourceAndTarget.Count

                            End If
                        End If
                    Next

                    ' Reassigned after each directory entry from the cumulative subDirs, so after
                    ' the loop it holds the empty target folders of all entries; it stays Nothing
                    ' if the run leaves before the first entry completes.
                    _emptyDirectories = subDirs.ToArray
                Next
            End If

            'COPY DIRECTORIES END-----------------------------------------------------------------------------------------------------------------------------------------------

            'generate results
            If Not _sourceAndTarget Is Nothing AndAlso _sourceAndTarget.Count > 0 Then
                _xML_ResultsSetupOnly = GetXMLResults(False)
                _xML_ResultsWithOutput = GetXMLResults(True)
            End If

        Catch ex As Exception
            ' Storing the exception is what makes the completion handler discard the pairs and
            ' XML; that handler does not check cancellation, so the stored exception alone
            ' decides.
            _operationException = ex
            bgw.CancelAsync()

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the context that started the worker, normally the UI thread, after DoWork returns.
    ''' It sends a final progress event, stops the timer and stopwatch, then either discards results
    ''' when an exception was stored or copies the pairs and computes the rate, disposes the worker
    ''' and timer, and finally raises OperationComplete.
    ''' </summary>
    Private Sub bgw_RunWorkerCompleted(ByVal sender As Object, _
                                       ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgw.RunWorkerCompleted

        'fire operation complete event
        OnProgressChanged()

        'stop and destory the timer
        If Not tmr Is Nothing Then
            ' Disabling stops further ticks before Dispose releases the timer; the last progress
            ' values were already sent just above.
            tmr.Enabled = False
        End If

        If Not _operationElapsedTimer Is Nothing Then
            _operationElapsedTimer.Stop()
        End If

        ' On failure the pair collection and both documents are cleared, while _sourceTargetList
        ' keeps the empty list CreatePaths gave it, _peList keeps whatever was recorded and the
        ' counts keep their last values.
        If Not _operationException Is Nothing Then
            'an unexpected error occured

            _sourceAndTarget = Nothing

            _xML_ResultsSetupOnly = Nothing
            _xML_ResultsWithOutput = Nothing

        Else
            'no unexpected error occurred

            'copy the source and target object list into a permanent existance
            'because the operations object will cleanse itself on the next operation
            'and we want the results available for the end user
            If Not _sourceAndTarget Is Nothing Then
                ' GetEnumerable is Nothing when the collection is empty, leaving _sourceTargetList
                ' as the empty list from CreatePaths; ToList materializes the deferred query into
                ' an independent list.
                Dim ie As IEnumerable(Of SourceAndTarget.CollectionItems) = _sourceAndTarget.GetEnumerable

                If Not ie Is Nothing AndAlso ie.Count > 0 Then
                    _sourceTargetList = ie.ToList
                End If
            End If

            'set rate at which paths were generated for user
            If Not _operationElapsedTimer Is Nothing AndAlso Not _sourceAndTarget Is Nothing AndAlso _sourceAndTarget.Count > 0 Then
                ' Example: 1,200 pairs in 2.4 seconds gives 500; the Double result is converted to
                ' Decimal on assignment. Placeholder pairs were already removed, so only real
                ' pairs count.
                _pathRatePerSecond = _sourceAndTarget.Count / _operationElapsedTimer.Elapsed.TotalSeconds
            End If

        End If

        'dispose of the operation objects and refferences
        'but keep certain object references
        Me.Dispose()

        'fire operation complete event
        OnComplete()
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through the Windows Forms timer every 150 ms while a run is active,
    ''' giving listeners a polling point without the worker reporting progress itself.
    ''' </summary>
    Private Sub tmr_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmr.Tick
        OnProgressChanged()
    End Sub

#End Region

#Region " BGW Suporting Functions "

    ''' <summary>
    ''' Builds an LFC element whose Input holds the settings, the filter list and four Items
    ''' elements in fixed order: file entries, directory entries, folder exclusions, file name
    ''' exclusions. Output holds the pair list when includeOutput is True and is empty otherwise.
    ''' Returns Nothing when there is no pair collection. It is called on the worker thread after
    ''' all pairs are added.
    ''' </summary>
    Private Function GetXMLResults(Optional ByVal includeOutput As Boolean = False) As XElement

        Dim xResults As XElement = Nothing

        Try
            If Not _sourceAndTarget Is Nothing Then
                Dim XResultLFC As XElement = Nothing

                If includeOutput Then

                    Dim XLFC As XElement = New XElement("LFC")
                    With XLFC

                        Dim XInput As XElement
                        Dim XSettings, XSubElement As XElement

                        XInput = New XElement("Input")
                        With XInput

                            XSettings = New XElement("Settings")
                            With XSettings
                                XSubElement = New XElement("AlwaysOverwriteTarget")
                                XSubElement.Add(Me._alwaysOverwriteTarget.ToString)
                                .Add(XSubElement)

                                XSubElement = New XElement("PerformDuplicateCheck")
                                XSubElement.Add(Me._performDuplicateCheck.ToString)
                                .Add(XSubElement)

                                XSubElement = New XElement("FileFilterType")
                                XSubElement.Add(Me._fileFilterType.ToString)
                                .Add(XSubElement)

                                XSubElement = New XElement("FileFilters")
                                With XSubElement
                                    ' Result(True) is the counterpart of the prefix-free
                                    ' Result(False) used for matching; each string becomes one
                                    ' Filter element.
                                    .Add(From filter In Me._fileFilter.Result(True) Select New XElement("Filter", filter))
                                End With
                                .Add(XSubElement)
                            End With
                            XInput.Add(XSettings)

                            ' The four Items siblings share one element name, so a reader of the
                            ' document can tell them apart only by position.
                            .Add(Me._fcs.GetXML) 'return xml element as represented by the object
                            .Add(Me._dcs.GetXML)

                            .Add(Me._directoryExclusions.GetXML) 'return xml element as represented by the object
                            .Add(Me._fne.GetXML)
                        End With
                        .Add(XInput)

                        XInput = New XElement("Output")
                        With XInput
                            .Add(_sourceAndTarget.GetXML) 'return xml element as represented by the object
                        End With
                        .Add(XInput)
                    End With

                    If Not XLFC Is Nothing Then
                        XResultLFC = XLFC
                    End If

                Else

                    ' Same Input structure as the branch above, so both documents describe the
                    ' setup identically and differ only in Output.
                    Dim XLFC As XElement = New XElement("LFC")
                    With XLFC

                        Dim XInput As XElement
                        Dim XSettings, XSubElement As XElement

                        XInput = New XElement("Input")
                        With XInput

                            XSettings = New XElement("Settings")
                            With XSettings
                                XSubElement = New XElement("AlwaysOverwriteTarget")
                                XSubElement.Add(Me._alwaysOverwriteTarget.ToString)
                                .Add(XSubElement)

                                XSubElement = New XElement("PerformDuplicateCheck")
                                XSubElement.Add(Me._performDuplicateCheck.ToString)
                                .Add(XSubElement)

                                XSubElement = New XElement("FileFilterType")
                                XSubElement.Add(Me._fileFilterType.ToString)
                                .Add(XSubElement)

                                XSubElement = New XElement("FileFilters")
                                With XSubElement
                                    .Add(From filter In Me._fileFilter.Result(True) Select New XElement("Filter", filter))
                                End With
                                .Add(XSubElement)
                            End With
                            XInput.Add(XSettings)

                            .Add(Me._fcs.GetXML) 'return xml element as represented by the object
                            .Add(Me._dcs.GetXML)

                            .Add(Me._directoryExclusions.GetXML) 'return xml element as represented by the object
                            .Add(Me._fne.GetXML)
                        End With
                        .Add(XInput)

                        XInput = New XElement("Output")
                        With XInput
                            ' Adding an empty string gives an Output element with empty text
                            ' rather than an Items child.
                            .Add("") 'return xml element as represented by the object
                        End With
                        .Add(XInput)
                    End With

                    If Not XLFC Is Nothing Then
                        XResultLFC = XLFC
                    End If

                End If

                If Not XResultLFC Is Nothing Then
                    xResults = XResultLFC
                Else
                    'just return null
                End If
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw
        Finally
        End Try

        Return xResults
    End Function

    ''' <summary>
    ''' Walks the folder tree depth-first with an explicit stack rather than recursion. The starting
    ''' folder itself is never added. Hidden or system folders are left out of the list but are
    ''' still pushed and walked, so their ordinary descendants do appear. A folder whose subfolders
    ''' cannot be listed is removed from the result. Canceling stops the walk and returns what was
    ''' found so far.
    ''' </summary>
    Private Function GenerateSafeFolderList(ByVal folder As String) As List(Of String)
        Dim dirs As New List(Of String)
        Dim stack As New Stack(Of String)

        stack.Push(folder)
        While stack.Count > 0

            If _userCancel Then
                Exit While
            End If

            Dim dir = stack.Pop
            Try
                ' GetDirectories throws for a folder that cannot be read, e.g. access denied,
                ' which jumps to the catch with none of that folder's children pushed.
                For Each subDirectory In Directory.GetDirectories(dir)

                    Dim directoryObject As New DirectoryInfo(subDirectory)

                    ' Both attribute bits must be clear; e.g. a folder marked Hidden is left out
                    ' here while its subfolders are still visited.
                    If (directoryObject.Attributes And IO.FileAttributes.Hidden) = 0 AndAlso (directoryObject.Attributes And IO.FileAttributes.System) = 0 Then
                        ' List Contains uses ordinal, case-sensitive equality over the whole list.
                        If dirs.Contains(subDirectory) = False Then
                            dirs.Add(subDirectory)
                        End If
                    End If

                    ' Pushed whatever its attributes, so the walk continues below hidden and
                    ' system folders.
                    stack.Push(subDirectory)
                Next
            Catch ex As Exception
                ' Drops the failing folder from the result so bgw_DoWork never tries to list its
                ' files; the starting folder is not in the list, so a failure there removes
                ' nothing and the caller still adds it. The loop stops at the first match, the
                ' only one because additions are deduplicated.
                If dirs.Contains(dir) = True Then
                    Dim idx As Integer = 0
                    For i As Integer = 0 To dirs.Count - 1
                        If dirs.Item(i) = dir Then
                            idx = i
                            Exit For
                        End If
                    Next
                    dirs.RemoveAt(idx)
                End If
            Finally
            End Try
        End While

        Return dirs
    End Function

    ''' <summary>
    ''' Decides whether one source file becomes a pair and adds it. Checks run in order: exact file
    ''' name exclusion, folder exclusion, extension filter unless skipFiltering is True, then the
    ''' add with the copy action chosen by AlwaysOverwriteTarget. A rejected file returns silently;
    ''' exceptions from the pair constructor propagate to bgw_DoWork, which decides whether they are
    ''' recorded or end the run.
    ''' </summary>
    Private Sub AddToSourceAndTarget(ByVal sourceFilePath As String, _
                                     ByVal targetDirectoryPath As String, _
                                     ByVal method As TargetPathMethod, _
                                     Optional ByVal skipFiltering As Boolean = False)
        Try

            'placer method currently only has the method to take all files from first level of source
            'and place them in the target directory

            'check to see if the filename is to be excluded and if so, don't process any further
            Dim fneExcluded As FileNameExclusions.CollectionItems = _fne(Path.GetFileName(sourceFilePath), False)

            If Not fneExcluded Is Nothing Then
                'file named is excluded
                Exit Sub
            End If

            'check to see if the directory or sub directory is to be excluded and if so, don't process any furhter
            Dim directoryExclusionItems As IEnumerable(Of DirectoryExclusions.CollectionItems) = _directoryExclusions.GetEnumerable

            If Not directoryExclusionItems Is Nothing AndAlso directoryExclusionItems.Count > 0 Then
                ' Lowercased with spaces removed, the same normalization applied to each exclusion
                ' path, e.g. C:\My Files becomes c:\myfiles.
                Dim currentDirectoryName As String = Path.GetDirectoryName(sourceFilePath).ToLower.Replace(" ", "")

                For Each exclusion In directoryExclusionItems
                    Select Case exclusion.ExcludeType
                        ' Example: an exclusion C:\Temp becomes c:\temp\, which matches c:\temp\
                        ' and c:\temp\sub\ but not c:\temp2\.
                        Case System.IO.SearchOption.AllDirectories
                            ' A prefix match on the normalized text, ending at a separator,
                            ' covers the folder and all its subfolders but not a sibling
                            ' folder whose name starts with the same text.
                            If (currentDirectoryName & Path.DirectorySeparatorChar).StartsWith(exclusion.DirectoryPath.ToLower.Replace(" ", "").TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar) Then
                                'do nothing, directory is contained in excluded directory
                                Exit Sub
                            End If
                        ' Only the exact folder is excluded, so files in its subfolders pass; e.g.
                        ' an exclusion C:\Temp drops c:\temp\a.txt but keeps c:\temp\sub\a.txt.
                        Case System.IO.SearchOption.TopDirectoryOnly
                            'we are looking for an identity match
                            If currentDirectoryName = exclusion.DirectoryPath.ToLower.Replace(" ", "") Then
                                'do nothing, directory is contained in excluded directory
                                Exit Sub
                            End If
                    End Select
                Next
            End If

            'next we need to check if the file type filter is set
            '1. if not set, then go ahead and add
            '2. if set, check to see if we have a file filter pattern
            '   2a. if we do not have a file filter pattern, then go ahead and add

            '   2b. if we have a file filter pattern and if its type is exclusions, then see if we should exclude the file
            '       determine extension of current file and see if it is part of the file filter pattern
            '       if it is, then we need to exclude, if not, then we can add

            '   2c. if we have a file filter pattern and if its type is inclusions, then see if we should include the file
            '       determine extension of current file and see if it is part of the file filter pattern
            '       if it is, then we need to add it, if not, then we can exclude

            'add if set to true
            Dim AddIt As Boolean = False

            'switch to skip processing here
            If skipFiltering Then

                'we are to skip processing, so route to add = true
                AddIt = True

            Else

                'we are not to skip, so determine if we add or not

                Select Case Me._fileFilterType
                    Case Is = FileFilterMeaning.NotSet

                        'Add = True, there is no filter type meaning set

                        AddIt = True

                    ' Inclusions and Exclusions both need a pattern; a missing or empty pattern
                    ' accepts every file.
                    Case Else

                        'filter type is known
                        'get file filter pattern
                        Dim fileFilterPattern As String() = Me._fileFilter.Result(False) 'get pattern that contains no "*." prefix

                        If Not fileFilterPattern Is Nothing AndAlso fileFilterPattern.Length > 0 Then
                            'there is a filter pattern established

                            'get the extension of the current file
                            Dim sourceFile As New FileInfo(sourceFilePath)
                            ' FileInfo.Extension includes the leading dot, e.g. .txt, and is empty
                            ' for a name without one; the array Contains comparison is exact and
                            ' case-sensitive, which is why the extension is lowercased first.
                            Dim currentExtension As String = sourceFile.Extension.ToLower

                            Select Case Me._fileFilterType
                                ' Example: with a pattern entry equal to the extension of a.tmp,
                                ' that file leaves AddIt False under Exclusions while a.txt sets
                                ' it True; under Inclusions the outcomes swap.
                                Case Is = FileFilterMeaning.Exclusions

                                    'if curret file extension in the pattern, then do not Add
                                    'else, we are free to Add
                                    If fileFilterPattern.Contains(currentExtension) = False Then
                                        AddIt = True
                                    End If

                                Case Is = FileFilterMeaning.Inclusions

                                    'if curret file extension in the pattern, then free to Add
                                    'else, we are not to Add
                                    If fileFilterPattern.Contains(currentExtension) = True Then
                                        AddIt = True
                                    End If

                            End Select
                        Else
                            'there is no filter pattern define, just add it
                            AddIt = True
                        End If

                End Select

            End If

            If AddIt Then

                Try
                    ' OverwriteTarget when AlwaysOverwriteTarget is set, otherwise
                    ' CopyIfSourceIsNewer; the choice is stored on the pair as its CopyAction.
                    If Me._alwaysOverwriteTarget Then
                        _sourceAndTarget.Add(sourceFilePath, _
                                             targetDirectoryPath, _
                                             method, _
                                             ILocalFileCopy.ActionIfTargetExists.OverwriteTarget, _
                                             Me._targetPathFindAndReplace)
                    Else
                        _sourceAndTarget.Add(sourceFilePath, _
                                             targetDirectoryPath, _
                                             method, _
                                             ILocalFileCopy.ActionIfTargetExists.CopyIfSourceIsNewer, _
                                             Me._targetPathFindAndReplace)
                    End If

                    ' Counts the pairs kept; a duplicate target is removed again by Add.
                    _pathsCount = _sourceAndTarget.Count

                Catch ex As Exception
                    Throw 'throw the uncaught exception
                Finally
                End Try

            End If

        Catch ex As Exception
            Throw
        Finally
        End Try
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Read as each pair is created, so a change during a run affects only later pairs.
    ''' </summary>
    Public Property AlwaysOverwriteTarget() As Boolean
        Get
            Return Me._alwaysOverwriteTarget
        End Get
        Set(ByVal Value As Boolean)
            Me._alwaysOverwriteTarget = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live collection, so callers add and remove exclusions on it directly, without
    ''' the busy check the path methods apply.
    ''' </summary>
    Public ReadOnly Property FilenamesToExclude() As FileNameExclusions
        Get
            Return Me._fne
        End Get
    End Property

    Public ReadOnly Property FolderExclusions() As DirectoryExclusions
        Get
            Return Me._directoryExclusions
        End Get
    End Property

    ''' <summary>
    ''' Returns the live collection; its Add and Remove are Friend, so outside code edits it through
    ''' AddDirectoryPath and RemoveDirectoryPath.
    ''' </summary>
    Public ReadOnly Property DirectoryPaths() As DirectoryCopySetup
        Get
            Return Me._dcs
        End Get
    End Property

    ''' <summary>
    ''' Returns the live filter object; LoadFromBinary replaces the field with the loaded one, so a
    ''' reference taken earlier no longer affects matching after a load.
    ''' </summary>
    Public ReadOnly Property FileFilter() As FileTypeFilter
        Get
            Return Me._fileFilter
        End Get
    End Property

    ''' <summary>
    ''' Takes effect only when the filter also yields a non-empty pattern.
    ''' </summary>
    Public Property FileFilterType() As FileFilterMeaning
        Get
            Return Me._fileFilterType
        End Get
        Set(ByVal Value As FileFilterMeaning)
            Me._fileFilterType = Value
        End Set
    End Property

    Public ReadOnly Property FilePaths() As FileCopySetup
        Get
            Return Me._fcs
        End Get
    End Property

    ''' <summary>
    ''' False when no worker exists, which is the state before the first run and after Dispose at
    ''' the end of each run.
    ''' </summary>
    Public ReadOnly Property OperationCurrentlyBusy() As Boolean
        Get
            If Not Me.bgw Is Nothing Then
                Return Me.bgw.IsBusy
            Else
                Return False
            End If
        End Get
    End Property

    Public Property PerformDuplicateCheck() As Boolean
        Get
            Return Me._performDuplicateCheck
        End Get
        Set(ByVal Value As Boolean)
            Me._performDuplicateCheck = Value
        End Set
    End Property

    ''' <summary>
    ''' Set before CreatePaths; each pair's constructor throws ArgumentException when its computed
    ''' target lacks the Find text, and bgw_DoWork does not record that exception type, so it ends
    ''' the run.
    ''' </summary>
    Public Property TargetPathFindAndReplace() As PathFindAndReplace
        Get
            Return Me._targetPathFindAndReplace
        End Get
        Set(ByVal value As PathFindAndReplace)
            Me._targetPathFindAndReplace = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Private and not an IDisposable implementation; it releases the worker and timer and sets
    ''' both to Nothing, leaving every Shared result field intact for the completion event.
    ''' </summary>
    Private Sub Dispose()
        'dispose of background worker
        If Not Me.bgw Is Nothing Then
            Me.bgw.Dispose()
            Me.bgw = Nothing
        End If

        'dispose of the timer
        If Not Me.tmr Is Nothing Then
            Me.tmr.Dispose()
            Me.tmr = Nothing
        End If
    End Sub

    ''' <summary>
    ''' NotSet is 0, so an unassigned field means no extension filtering.
    ''' </summary>
    Public Enum FileFilterMeaning As Integer
        NotSet = 0
        Inclusions = 1
        Exclusions = 2
    End Enum

    ''' <summary>
    ''' Holds the individual file entries as a CollectionBase of validated items. Lookups compare
    ''' source and target ignoring case and spaces. GetEnumerable returns Nothing, not an empty
    ''' sequence, when the collection is empty, which callers test before use.
    ''' </summary>
    Public Class FileCopySetup
        Inherits CollectionBase

        Public Sub New()
        End Sub

        ''' <summary>
        ''' With checkForDuplicates False every call appends, so the same pair can be present twice;
        ''' a string lookup then finds two matches and treats the pair as absent.
        ''' </summary>
        Friend Sub Add(ByVal sourceFilePath As String, _
                       ByVal targetDirectoryPath As String, _
                       ByVal targetPathMethod As TargetPathMethod, _
                       ByVal checkForDuplicates As Boolean, _
                       Optional ByVal throwIfDuplicate As Boolean = False)
            Try
                If checkForDuplicates = True Then
                    If List.Count > 0 Then
                        ' The False argument makes a missing entry return Nothing rather than
                        ' throw.
                        Dim cItem As CollectionItems = Me(sourceFilePath, targetDirectoryPath, False)
                        If cItem Is Nothing Then
                            List.Add(New CollectionItems(sourceFilePath, targetDirectoryPath, targetPathMethod))
                        Else
                            If throwIfDuplicate = True Then
                                Throw New ArgumentException("This entry is already in the collection.")
                            End If
                        End If
                    Else
                        List.Add(New CollectionItems(sourceFilePath, targetDirectoryPath, targetPathMethod))
                    End If
                Else
                    List.Add(New CollectionItems(sourceFilePath, targetDirectoryPath, targetPathMethod))
                End If

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' Throws ArgumentOutOfRangeException for an index outside 0 to Count - 1; e.g. with three
        ''' items, both 3 and -1 throw.
        ''' </summary>
        Friend Sub Remove(ByVal index As Integer)
            Try
                If index > Count - 1 OrElse index < 0 Then
                    Throw New ArgumentOutOfRangeException _
                        ("Index", "The collection does not contain this index." & vbCrLf)
                Else
                    List.RemoveAt(index)
                End If

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' The indexer is called with throwIfNotFound left True, so a missing pair throws
        ''' ArgumentException unless the collection is empty, in which case nothing happens.
        ''' </summary>
        Friend Sub Remove(ByVal sourceFilePath As String, _
                          ByVal targetDirectoryPath As String)
            Try
                Dim cItem As CollectionItems = Me(sourceFilePath, targetDirectoryPath)
                If Not cItem Is Nothing Then
                    List.Remove(cItem)
                End If

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' Replaces the contents only when the list has items; an empty or Nothing list leaves the
        ''' collection unchanged. An entry that is not a FileCopySetup.CollectionItems makes CType
        ''' throw after Clear has run, leaving only the entries added before it.
        ''' </summary>
        Friend Sub Restore(ByVal arrayList As ArrayList)
            Try
                If Not arrayList Is Nothing AndAlso arrayList.Count > 0 Then

                    Me.List.Clear() 'remove all items from the collection

                    For Each fcsColItem In arrayList
                        Me.List.Add(CType(fcsColItem, CollectionItems))
                    Next

                End If
            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' The query is deferred, so it reflects later changes to the inner list; Count forces one
        ''' pass just to test for emptiness.
        ''' </summary>
        Public Function GetEnumerable() As IEnumerable(Of CollectionItems)
            Dim cItems As IEnumerable(Of CollectionItems) = Nothing

            Try
                If List.Count > 0 Then
                    Dim ie As IEnumerable(Of CollectionItems) = (From ci As CollectionItems In List Select ci)

                    If Not ie Is Nothing AndAlso ie.Count > 0 Then
                        cItems = ie
                    End If
                End If
            Catch ex As Exception
                Throw
            Finally
            End Try

            Return cItems
        End Function

        ''' <summary>
        ''' An empty collection still yields an Items element with empty text, so GetXMLResults
        ''' always gets its four Items siblings.
        ''' </summary>
        Public Function GetXML() As XElement
            Dim XFCS As XElement = Nothing

            Try
                If List.Count > 0 Then
                    Dim XItems As XElement = New XElement("Items")
                    With XItems
                        .Add(From ci In MyClass.GetEnumerable Select
                                New XElement("Item",
                                             New XElement("SourceFilePath", ci.SourceFilePath),
                                             New XElement("TargetDirectoryPath", ci.TargetDirectoryPath),
                                             New XElement("TargetDirectoryPathMethod", ci.TargetPathMethod.ToString)))
                    End With

                    XFCS = XItems
                Else
                    Dim XItems As XElement = New XElement("Items", "")
                    XFCS = XItems
                End If
            Catch ex As Exception
                Throw
            Finally
            End Try

            Return XFCS
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As CollectionItems
            Get
                Try
                    If index > Count - 1 OrElse index < 0 Then
                        Throw New ArgumentOutOfRangeException _
                            ("Index", "The collection does not contain this index." & vbCrLf)
                    Else
                        Return CType(List(index), CollectionItems)
                    End If

                Catch ex As Exception
                    Throw
                Finally
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Exactly one match is required: zero matches and two or more both count as not found,
        ''' throwing or returning Nothing according to throwIfNotFound. Example: a stored C:\My
        ''' Docs\a.txt matches a query of c:\mydocs\A.TXT.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal sourceFilePath As String, _
                                              ByVal targetDirectoryPath As String, _
                                              Optional ByVal throwIfNotFound As Boolean = True) As CollectionItems
            Get
                Try
                    If String.IsNullOrWhiteSpace(sourceFilePath) Then
                        Throw New ArgumentException("The source file path cannot be null or empty.")
                    ElseIf String.IsNullOrWhiteSpace(targetDirectoryPath) Then
                        Throw New ArgumentException("The target directory path cannot be null or empty.")
                    Else
                        If List.Count > 0 Then
                            Dim ie As IEnumerable(Of CollectionItems) = _
                                (From ci As CollectionItems In List Where _
                                             ci.SourceFilePath.ToLower.Replace(" ", "") = sourceFilePath.ToLower.Replace(" ", "") AndAlso _
                                             ci.TargetDirectoryPath.ToLower.Replace(" ", "") = targetDirectoryPath.ToLower.Replace(" ", "") Select ci)

                            If ie.Count = 1 Then
                                Return ie.First
                            Else
                                If throwIfNotFound Then
                                    Throw New ArgumentException("This entry is not in the collection.")
                                Else
                                    Return Nothing
                                End If
                            End If
                        Else
                            Return Nothing
                        End If
                    End If

                Catch ex As Exception
                    Throw
                Finally
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Serializable so SaveToBinary can persist these items. The constructor validates both
        ''' paths against the drives returned by Utilities.GetDriveLetters and stores them trimmed.
        ''' </summary>
        <Serializable()> _
        Public Class CollectionItems

            Private _sourceFilePath As String
            Private _targetDirectoryPath As String
            Private _targetPathMethod As TargetPathMethod

            ''' <summary>
            ''' Checks in order: both paths present, a method other than NotSet, a source root of at
            ''' least three characters, a target containing :\ and no \\, then both drive roots
            ''' present in the drive list ignoring case and spaces. Example: C:\a\b.txt has root C:\
            ''' of length 3 and passes, while \a\b.txt with root \ and a.txt with an empty root both
            ''' throw.
            ''' </summary>
            Friend Sub New(ByVal sourceFilePath As String, _
                           ByVal targetDirectoryPath As String, _
                           ByVal targetPathMethod As TargetPathMethod)
                Try
                    If String.IsNullOrWhiteSpace(sourceFilePath) Then
                        Throw New ArgumentException("The source file path cannot be null or empty.")
                    ElseIf String.IsNullOrWhiteSpace(targetDirectoryPath) Then
                        Throw New ArgumentException("The target directory path cannot be null or empty.")
                    ElseIf targetPathMethod = TargetPathMethod.NotSet Then
                        Throw New ArgumentException("You must set the method.")
                    ElseIf String.IsNullOrWhiteSpace(Path.GetPathRoot(sourceFilePath)) OrElse Path.GetPathRoot(sourceFilePath).Length < 3 Then
                        'if using shared directory, will return a root of "\" with a length of one
                        Throw New ArgumentException("The source file path must be an absolute path." _
                                                    & vbCrLf _
                                                    & vbCrLf _
                                                    & ControlChars.Quote & sourceFilePath & ControlChars.Quote)
                    ElseIf targetDirectoryPath.Contains(":\") = False Then
                        Throw New ArgumentException("The target directory path must be an absolute path." _
                                                    & vbCrLf _
                                                    & vbCrLf _
                                                    & ControlChars.Quote & targetDirectoryPath & ControlChars.Quote)
                    ElseIf targetDirectoryPath.Contains("\\") Then
                        Throw New ArgumentException("The target directory path must a local directory specification.")
                    Else

                        ' The drive list is fetched only after the plain text checks have passed.
                        Dim cDriveLetters As String() = Utilities.GetDriveLetters

                        Dim sDriveLetter As String
                        Dim fi As FileInfo

                        'get file's root information to validate it as absolute
                        fi = New FileInfo(sourceFilePath)

                        'get drive letter of file path
                        If String.IsNullOrWhiteSpace(Path.GetPathRoot(fi.FullName)) Then
                            Throw New IO.IOException("The source file drive is malformed." _
                                                    & vbCrLf _
                                                    & vbCrLf _
                                                    & ControlChars.Quote & sourceFilePath & ControlChars.Quote)
                        End If

                        sDriveLetter = Path.GetPathRoot(fi.FullName)

                        Dim ie As IEnumerable(Of String) = cDriveLetters.Where(Function(designation As String) designation.ToLower.Replace(" ", "") = sDriveLetter.ToLower.Replace(" ", ""))

                        If ie.Count = 0 Then
                            Throw New IO.IOException("The drive in the source file path specification cannot exist.")
                        End If

                        'get directory root information to validate it as absolute
                        Dim di As New DirectoryInfo(targetDirectoryPath)

                        ' Combining with a file name and reading FileInfo.FullName yields the
                        ' absolute form of the target folder, whose root is then checked; no file
                        ' is created.
                        fi = New FileInfo(Path.Combine(di.FullName, "testme.txt"))

                        'get drive letter of file path
                        If String.IsNullOrWhiteSpace(Path.GetPathRoot(fi.FullName)) Then
                            Throw New IO.IOException("The target directory path must be an absolute path." _
                                                    & vbCrLf _
                                                    & vbCrLf _
                                                    & ControlChars.Quote & sourceFilePath & ControlChars.Quote)
                        End If

                        sDriveLetter = Path.GetPathRoot(fi.FullName)

                        ie = cDriveLetters.Where(Function(designation As String) designation.ToLower.Replace(" ", "") = sDriveLetter.ToLower.Replace(" ", ""))

                        If ie.Count = 0 Then
                            Throw New IO.IOException("The drive in the target directory specification cannot exist.")
                        End If

                        'validated, now set values
                        Me._sourceFilePath = sourceFilePath.Trim
                        Me._targetDirectoryPath = targetDirectoryPath.Trim
                        Me._targetPathMethod = targetPathMethod

                    End If
                Catch ex As Exception
                    Throw
                Finally
                End Try
            End Sub

            Public ReadOnly Property SourceFilePath() As String
                Get
                    Return Me._sourceFilePath
                End Get
            End Property

            Public ReadOnly Property TargetDirectoryPath() As String
                Get
                    Return Me._targetDirectoryPath
                End Get
            End Property

            Public ReadOnly Property TargetPathMethod() As TargetPathMethod
                Get
                    Return Me._targetPathMethod
                End Get
            End Property

            Public Overrides Function ToString() As String
                Return String.Format("Source File Path: {0}{1}Target Directory Path: {2}{1}Target Path Method: {3}",
                                     Me._sourceFilePath,
                                     vbCrLf,
                                     Me._targetDirectoryPath,
                                     Me._targetPathMethod)
            End Function

        End Class
    End Class

    ''' <summary>
    ''' Holds directory entries, each with a search option and a target folder, and mirrors
    ''' FileCopySetup: lookups ignore case and spaces on both paths, duplicates are skipped only
    ''' when checked, and GetEnumerable returns Nothing when empty.
    ''' </summary>
    Public Class DirectoryCopySetup
        Inherits CollectionBase

        Public Sub New()
        End Sub

        ''' <summary>
        ''' A skipped duplicate keeps the first entry's search option and method even when this call
        ''' passes different ones.
        ''' </summary>
        Friend Sub Add(ByVal sourceDirectoryPath As String, _
                       ByVal sourceDirectorySearchOption As System.IO.SearchOption, _
                       ByVal targetDirectoryPath As String, _
                       ByVal targetDirectoryPathMethod As TargetPathMethod, _
                       ByVal checkForDuplicates As Boolean, _
                       Optional ByVal throwIfDuplicate As Boolean = False)
            Try
                If checkForDuplicates = True Then
                    If List.Count > 0 Then
                        Dim cItem As CollectionItems = Me(sourceDirectoryPath, targetDirectoryPath, False)
                        If cItem Is Nothing Then
                            List.Add(New CollectionItems(sourceDirectoryPath, sourceDirectorySearchOption, targetDirectoryPath, targetDirectoryPathMethod))
                        Else
                            If throwIfDuplicate Then
                                Throw New ArgumentException("This entry is already in the collection.")
                            End If
                        End If
                    Else
                        List.Add(New CollectionItems(sourceDirectoryPath, sourceDirectorySearchOption, targetDirectoryPath, targetDirectoryPathMethod))
                    End If
                Else
                    List.Add(New CollectionItems(sourceDirectoryPath, sourceDirectorySearchOption, targetDirectoryPath, targetDirectoryPathMethod))
                End If

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        Friend Sub Remove(ByVal index As Integer)
            Try
                If index > Count - 1 OrElse index < 0 Then
                    Throw New ArgumentOutOfRangeException _
                        ("Index", "The collection does not contain this index." & vbCrLf)
                Else
                    List.RemoveAt(index)
                End If

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        Friend Sub Remove(ByVal sourceDirectoryPath As String, _
                          ByVal targetDirectoryPath As String)
            Try
                Dim cItem As CollectionItems = Me(sourceDirectoryPath, targetDirectoryPath)
                If Not cItem Is Nothing Then
                    List.Remove(cItem)
                End If

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        Friend Sub Restore(ByVal arrayList As ArrayList)
            Try
                If Not arrayList Is Nothing AndAlso arrayList.Count > 0 Then

                    Me.List.Clear() 'remove all items from the collection

                    For Each dcsColItem In arrayList
                        Me.List.Add(CType(dcsColItem, CollectionItems))
                    Next

                End If
            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        Public Function GetEnumerable() As IEnumerable(Of CollectionItems)
            Dim cItems As IEnumerable(Of CollectionItems) = Nothing

            Try
                If List.Count > 0 Then
                    Dim ie As IEnumerable(Of CollectionItems) = (From ci As CollectionItems In List Select ci)

                    If Not ie Is Nothing AndAlso ie.Count > 0 Then
                        cItems = ie
                    End If
                End If
            Catch ex As Exception
                Throw
            Finally
            End Try

            Return cItems
        End Function

        ''' <summary>
        ''' Unlike the file entry XML, each Item also records the search option.
        ''' </summary>
        Public Function GetXML() As XElement
            Dim XDCS As XElement = Nothing

            Try
                If List.Count > 0 Then
                    Dim XItems As XElement = New XElement("Items")
                    With XItems
                        .Add(From ci In MyClass.GetEnumerable Select
                                New XElement("Item",
                                             New XElement("SourceDirectoryPath", ci.SourceDirectoryPath),
                                             New XElement("SourceDirectorySearchOption", ci.SourceDirectorySearchOption.ToString),
                                             New XElement("TargetDirectoryPath", ci.TargetDirectoryPath),
                                             New XElement("TargetDirectoryPathMethod", ci.TargetPathMethod.ToString)))
                    End With

                    XDCS = XItems
                Else
                    Dim XItems As XElement = New XElement("Items", "")
                    XDCS = XItems
                End If
            Catch ex As Exception
                Throw
            Finally
            End Try

            Return XDCS
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As CollectionItems
            Get
                Try
                    If index > Count - 1 OrElse index < 0 Then
                        Throw New ArgumentOutOfRangeException _
                            ("Index", "The collection does not contain this index." & vbCrLf)
                    Else
                        Return CType(List(index), CollectionItems)
                    End If

                Catch ex As Exception
                    Throw
                Finally
                End Try
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal sourceDirectoryPath As String, _
                                              ByVal targetDirectoryPath As String, _
                                              Optional ByVal throwIfNotFound As Boolean = True) As CollectionItems
            Get
                Try
                    If String.IsNullOrWhiteSpace(sourceDirectoryPath) Then
                        Throw New ArgumentException("The source directory path cannot be null or empty.")
                    ElseIf String.IsNullOrWhiteSpace(targetDirectoryPath) Then
                        Throw New ArgumentException("The target directory path cannot be null or empty.")
                    Else
                        If List.Count > 0 Then
                            Dim ie As IEnumerable(Of CollectionItems) = _
                                (From ci As CollectionItems In List Where _
                                             ci.SourceDirectoryPath.ToLower.Replace(" ", "") = sourceDirectoryPath.ToLower.Replace(" ", "") AndAlso _
                                             ci.TargetDirectoryPath.ToLower.Replace(" ", "") = targetDirectoryPath.ToLower.Replace(" ", "") Select ci)

                            If ie.Count = 1 Then
                                Return ie.First
                            Else
                                If throwIfNotFound Then
                                    Throw New ArgumentException("This entry is not in the collection.")
                                Else
                                    Return Nothing
                                End If
                            End If
                        Else
                            Return Nothing
                        End If
                    End If

                Catch ex As Exception
                    Throw
                Finally
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Serializable for SaveToBinary. The constructor rejects \\ anywhere in either path,
        ''' requires both roots to appear exactly in the drive list, then rechecks the absolute
        ''' roots ignoring case and spaces, and stores each path with its drive uppercased.
        ''' </summary>
        <Serializable()> _
        Public Class CollectionItems

            Private _sourceDirectoryPath As String
            Private _sourceDirectorySearchOption As System.IO.SearchOption
            Private _targetDirectoryPath As String
            Private _targetDirectoryPathMethod As TargetPathMethod

            Friend Sub New(ByVal sourceDirectoryPath As String, _
                           ByVal sourceDirectorySearchOption As System.IO.SearchOption, _
                           ByVal targetDirectoryPath As String, _
                           ByVal targetDirectoryPathMethod As TargetPathMethod)
                Try
                    'get all drive designations
                    Dim cDriveLetters As String() = Utilities.GetDriveLetters

                    If String.IsNullOrWhiteSpace(sourceDirectoryPath) Then
                        'source directory path must not be null or empty
                        Throw New ArgumentException("The source directory path cannot be null or empty.")
                    ElseIf String.IsNullOrWhiteSpace(targetDirectoryPath) Then
                        'target directory path must not be null or empty
                        Throw New ArgumentException("The target directory path cannot be null or empty.")
                    ElseIf sourceDirectoryPath.Contains("\\") Then
                        'if using shared directory, will return a root of "\" with a length of one
                        Throw New IO.IOException("The source directory path must a local directory specification.")
                    ElseIf targetDirectoryPath.Contains("\\") Then
                        Throw New IO.IOException("The target directory path must a local directory specification.")
                    End If

                    Dim fi As FileInfo
                    Dim di As DirectoryInfo

                    ' These roots are checked with Contains, an exact case-sensitive match, before
                    ' the normalized check further down; e.g. a root of c:\ must appear in that
                    ' exact form in the drive list to pass here.
                    Dim sDrive1 As String = Path.GetPathRoot(sourceDirectoryPath)
                    Dim sDrive2 As String = Path.GetPathRoot(targetDirectoryPath)

                    If cDriveLetters.Contains(sDrive1) = False Then
                        'since the source directory path is not a shared directory
                        'and since it is not drive / root specification, then it is malformed
                        Throw New IO.IOException("DirectoryCopySetup Exception: " _
                                                 & vbCrLf _
                                                 & vbCrLf _
                                                 & "The source directory drive specified is malformed." _
                                                 & vbCrLf _
                                                 & vbCrLf _
                                                 & sourceDirectoryPath)
                    ElseIf cDriveLetters.Contains(sDrive2) = False Then
                        'since the target directory path is not a shared directory
                        'and since it is not drive / root specification, then it is malformed
                        Throw New IO.IOException("DirectoryCopySetup Exception: " _
                                                 & vbCrLf _
                                                 & vbCrLf _
                                                 & "The target directory drive specified is malformed." _
                                                 & vbCrLf _
                                                 & vbCrLf _
                                                 & targetDirectoryPath)
                    End If

                    'get drive letter of file path
                    'get directory root information to validate it as absolute
                    di = New DirectoryInfo(sourceDirectoryPath)

                    fi = New FileInfo(Path.Combine(di.FullName, "testme.txt"))

                    'get drive letter of file path
                    If String.IsNullOrWhiteSpace(Path.GetPathRoot(fi.FullName)) Then
                        Throw New IO.IOException("The source directory path must be an absolute path." _
                                                & vbCrLf _
                                                & vbCrLf _
                                                & ControlChars.Quote & sourceDirectoryPath & ControlChars.Quote)
                    End If

                    Dim sDriveLetter As String = Path.GetPathRoot(fi.FullName)

                    Dim ie As IEnumerable(Of String) = cDriveLetters.Where(Function(designation As String) designation.ToLower.Replace(" ", "") = sDriveLetter.ToLower.Replace(" ", ""))

                    If ie.Count = 0 Then
                        Throw New IO.IOException("The drive in the source directory specification does not exist.")
                    End If

                    'get drive letter of file path
                    'get directory root information to validate it as absolute
                    di = New DirectoryInfo(targetDirectoryPath)

                    fi = New FileInfo(Path.Combine(di.FullName, "testme.txt"))

                    'get drive letter of file path
                    If String.IsNullOrWhiteSpace(Path.GetPathRoot(fi.FullName)) Then
                        Throw New IO.IOException("The target directory path must be an absolute path." _
                                                & vbCrLf _
                                                & vbCrLf _
                                                & ControlChars.Quote & targetDirectoryPath & ControlChars.Quote)
                    End If

                    sDriveLetter = Path.GetPathRoot(fi.FullName)

                    ie = cDriveLetters.Where(Function(designation As String) designation.ToLower.Replace(" ", "") = sDriveLetter.ToLower.Replace(" ", ""))

                    If ie.Count = 0 Then
                        Throw New IO.IOException("The drive in the target directory specification does not exist.")
                    End If

                    'validation tests passed, now set the read only values

                    Dim explicitSourceDrive As String = sDrive1.ToUpper
                    ' Example: c:\Data\Sub gives root c:\, relative part Data\Sub and stored path
                    ' C:\Data\Sub; Replace removes every occurrence of the root text, not only the
                    ' leading one.
                    Dim relativeSource As String = sourceDirectoryPath.Replace(sDrive1, "")
                    Me._sourceDirectoryPath = Path.Combine(explicitSourceDrive, relativeSource)

                    Dim explicitTargetDrive As String = sDrive2.ToUpper
                    Dim relativeTarget As String = targetDirectoryPath.Replace(sDrive2, "")
                    Me._targetDirectoryPath = Path.Combine(explicitTargetDrive, relativeTarget)

                    Me._sourceDirectorySearchOption = sourceDirectorySearchOption
                    Me._targetDirectoryPathMethod = targetDirectoryPathMethod

                Catch ex As Exception
                    Throw
                Finally
                End Try
            End Sub

            Public ReadOnly Property SourceDirectoryPath() As String
                Get
                    Return Me._sourceDirectoryPath
                End Get
            End Property

            Public ReadOnly Property SourceDirectorySearchOption() As System.IO.SearchOption
                Get
                    Return Me._sourceDirectorySearchOption
                End Get
            End Property

            Public ReadOnly Property TargetDirectoryPath() As String
                Get
                    Return Me._targetDirectoryPath
                End Get
            End Property

            Public ReadOnly Property TargetPathMethod() As TargetPathMethod
                Get
                    Return Me._targetDirectoryPathMethod
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' Holds one find text and one replacement applied to every computed target path in
    ''' SourceAndTarget.CollectionItems. Both texts are normalized by uppercasing their drive root,
    ''' and the find text's root must appear in the drive list.
    ''' </summary>
    Public Class PathFindAndReplace

        Private _find As String
        Private _replace As String

        Public Sub New(ByVal textToFind As String, _
                       ByVal textToReplaceWith As String)
            ' find and replace text must include drive letter and colon
            ' i.e. C:\...    or   Z:\...

            Try
                'validation checks
                If String.IsNullOrWhiteSpace(textToFind) Then
                    Throw New ArgumentException("The text to find cannot be null or empty.")
                ElseIf textToReplaceWith Is Nothing Then
                    Throw New ArgumentNullException("Text To Replace With", "Cannot be null." & vbCrLf)
                End If

                'normalize both the to find and to replace strings

                Dim drive1 As String = Path.GetPathRoot(textToFind)
                ' Example: e:\backup becomes E:\backup; the replacement is normalized the same
                ' way, e.g. f:\mirror\ becomes F:\mirror\ with its trailing separator kept.
                Dim remainder1 As String = textToFind.Replace(drive1, "")
                textToFind = Path.Combine(drive1.ToUpper, remainder1)

                Dim drive2 As String = Path.GetPathRoot(textToReplaceWith)
                Dim remainder2 As String = textToReplaceWith.Replace(drive2, "")
                textToReplaceWith = Path.Combine(drive2.ToUpper, remainder2)

                'verify that the drive root is present
                If String.IsNullOrWhiteSpace(drive1) Then
                    Throw New ArgumentException("The root of the text to find is not in legal form.")
                End If

                Dim cDriveLetters As String() = Utilities.GetDriveLetters
                If cDriveLetters.Contains(drive1) = False Then
                    Throw New IO.IOException("The drive specified for the text to find is not in legal form.")
                End If

                'set read only values
                Me._find = textToFind.Trim
                Me._replace = textToReplaceWith.Trim

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        Public ReadOnly Property Find() As String
            Get
                Return Me._find
            End Get
        End Property

        Public ReadOnly Property Replace() As String
            Get
                Return Me._replace
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Folders whose files AddToSourceAndTarget skips. Each item stores the absolute path of a
    ''' folder that existed when added; AllDirectories excludes the folder and its descendants,
    ''' TopDirectoryOnly only the folder itself.
    ''' </summary>
    Public Class DirectoryExclusions
        Inherits CollectionBase

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Public, unlike the copy setup Add methods, and with no busy check. A path already
        ''' present, compared ignoring case and spaces, is ignored unless throwIfDuplicate is True,
        ''' and a folder that does not exist is ignored silently because the
        ''' DirectoryNotFoundException from the item constructor is caught.
        ''' </summary>
        Public Sub Add(ByVal directoryPath As String, _
                       Optional ByVal excludeType As IO.SearchOption = SearchOption.AllDirectories, _
                       Optional ByVal throwIfDuplicate As Boolean = False)
            Try
                If List.Count > 0 Then

                    Dim cItem As CollectionItems = Me(directoryPath, False)

                    If cItem Is Nothing Then

                        Try
                            List.Add(New DirectoryExclusions.CollectionItems(directoryPath, excludeType))
                        Catch ex As DirectoryNotFoundException
                            Exit Sub
                        Catch ex As Exception
                            Throw
                        End Try

                    Else
                        'the item is already present, do...
                        If throwIfDuplicate Then
                            'throw an exception
                            Throw New ArgumentException("The directory path specified is already in the collection.")
                        Else
                            'exit to return to user code
                            Exit Sub
                        End If
                    End If

                Else

                    Try
                        List.Add(New DirectoryExclusions.CollectionItems(directoryPath, excludeType))
                    Catch ex As DirectoryNotFoundException
                        Exit Sub
                    Catch ex As Exception
                        Throw
                    End Try

                End If

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        Public Sub Remove(ByVal index As Integer)
            Try
                If index > Count - 1 OrElse index < 0 Then
                    Throw New ArgumentOutOfRangeException _
                        ("Index", "The collection does not contain this index." & vbCrLf)
                Else
                    List.RemoveAt(index)
                End If

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' Throws ArgumentException when a non-empty collection lacks the path; the lookup compares
        ''' against the stored absolute path, so a relative argument does not match.
        ''' </summary>
        Public Sub Remove(ByVal directoryPath As String)
            Try
                Dim cItem As CollectionItems = Me(directoryPath)
                If Not cItem Is Nothing Then
                    List.Remove(cItem)
                End If

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        Friend Sub Restore(ByVal arrayList As ArrayList)
            Try
                If Not arrayList Is Nothing AndAlso arrayList.Count > 0 Then

                    Me.List.Clear() 'remove all items from the collection

                    For Each dcsColItem In arrayList
                        Me.List.Add(CType(dcsColItem, CollectionItems))
                    Next

                End If
            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        Public Function GetEnumerable() As IEnumerable(Of CollectionItems)
            Dim cItems As IEnumerable(Of CollectionItems) = Nothing

            Try
                If List.Count > 0 Then
                    Dim ie As IEnumerable(Of CollectionItems) = (From ci As CollectionItems In List Select ci)

                    If Not ie Is Nothing AndAlso ie.Count > 0 Then
                        cItems = ie
                    End If
                End If
            Catch ex As Exception
                Throw
            Finally
            End Try

            Return cItems
        End Function

        Public Function GetXML() As XElement
            Dim XFES As XElement = Nothing

            Try
                If List.Count > 0 Then
                    Dim XItems As XElement = New XElement("Items")
                    With XItems
                        .Add(From ci In MyClass.GetEnumerable Select
                                New XElement("Item",
                                             New XElement("DirectoryPath", ci.DirectoryPath),
                                             New XElement("ExcludeType", ci.ExcludeType.ToString)))
                    End With

                    XFES = XItems
                Else
                    Dim XItems As XElement = New XElement("Items", "")
                    XFES = XItems
                End If
            Catch ex As Exception
                Throw
            Finally
            End Try

            Return XFES
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As CollectionItems
            Get
                Try
                    If index > Count - 1 OrElse index < 0 Then
                        Throw New ArgumentOutOfRangeException _
                            ("Index", "The collection does not contain this index." & vbCrLf)
                    Else
                        Return CType(List(index), CollectionItems)
                    End If

                Catch ex As Exception
                    Throw
                Finally
                End Try
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal directoryPath As String, _
                                              Optional ByVal throwIfNotFound As Boolean = True) As CollectionItems
            Get
                Try
                    If String.IsNullOrWhiteSpace(directoryPath) Then
                        Throw New ArgumentException("The directory path cannot be null or empty.")
                    Else
                        If List.Count > 0 Then
                            Dim ie As IEnumerable(Of CollectionItems) = _
                                (From ci As CollectionItems In List Where _
                                             ci.DirectoryPath.ToLower.Replace(" ", "") = directoryPath.ToLower.Replace(" ", "") Select ci)

                            If ie.Count = 1 Then
                                Return ie.First
                            Else
                                If throwIfNotFound Then
                                    Throw New ArgumentException("The directory path specified is not in the collection.")
                                Else
                                    Return Nothing
                                End If
                            End If
                        Else
                            Return Nothing
                        End If
                    End If

                Catch ex As Exception
                    Throw
                Finally
                End Try
            End Get
        End Property

        <Serializable()> _
        Public Class CollectionItems

            Private _directoryPath As String
            Private _excludeType As SearchOption

            ''' <summary>
            ''' DirectoryInfo.FullName resolves a relative path against the current directory, so
            ''' the stored path is absolute; existence is checked only here, not when the run
            ''' applies the exclusion.
            ''' </summary>
            Friend Sub New(ByVal directoryPath As String, _
                           ByVal excludeType As SearchOption)
                Try
                    If String.IsNullOrWhiteSpace(directoryPath) Then
                        Throw New ArgumentException("The directory path cannot be null or empty.")
                    Else

                        Dim di As New DirectoryInfo(directoryPath)

                        If Not di.Exists Then
                            Throw New System.IO.DirectoryNotFoundException("The directory path could not be located.")
                        Else
                            Me._directoryPath = di.FullName
                            Me._excludeType = excludeType
                        End If
                    End If
                Catch ex As Exception
                    Throw
                Finally
                End Try
            End Sub

            Public ReadOnly Property DirectoryPath() As String
                Get
                    Return Me._directoryPath
                End Get
            End Property

            Public ReadOnly Property ExcludeType() As SearchOption
                Get
                    Return Me._excludeType
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' Bare file names, without folders, that AddToSourceAndTarget drops wherever they occur;
    ''' stored trimmed and compared ignoring case and spaces.
    ''' </summary>
    Public Class FileNameExclusions
        Inherits CollectionBase

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Unlike the other Add methods, a duplicate always throws ArgumentException; e.g. adding a
        ''' b.txt after AB.txt throws because both normalize to ab.txt.
        ''' </summary>
        Public Sub Add(ByVal fileName As String)
            Try
                If List.Count > 0 Then
                    Dim cItem As CollectionItems = Me(fileName, False)
                    If Not cItem Is Nothing Then
                        Throw New ArgumentException("The file name specified is already in the collection.")
                    Else
                        List.Add(New CollectionItems(fileName))
                    End If
                Else
                    List.Add(New CollectionItems(fileName))
                End If

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        Public Sub Remove(ByVal index As Integer)
            Try
                If index > Count - 1 OrElse index < 0 Then
                    Throw New ArgumentOutOfRangeException _
                        ("Index", "The collection does not contain this index." & vbCrLf)
                Else
                    List.RemoveAt(index)
                End If

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        Public Sub Remove(ByVal fileName As String)
            Try
                Dim cItem As CollectionItems = Me(fileName)
                If Not cItem Is Nothing Then
                    List.Remove(cItem)
                End If

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        Friend Sub Restore(ByVal arrayList As ArrayList)
            Try
                If Not arrayList Is Nothing AndAlso arrayList.Count > 0 Then

                    Me.List.Clear() 'remove all items from the collection

                    For Each dcsColItem In arrayList
                        Me.List.Add(CType(dcsColItem, CollectionItems))
                    Next

                End If
            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        Public Function GetEnumerable() As IEnumerable(Of CollectionItems)
            Dim cItems As IEnumerable(Of CollectionItems) = Nothing

            Try
                If List.Count > 0 Then
                    Dim ie As IEnumerable(Of CollectionItems) = (From ci As CollectionItems In List Select ci)

                    If Not ie Is Nothing AndAlso ie.Count > 0 Then
                        cItems = ie
                    End If
                End If
            Catch ex As Exception
                Throw
            Finally
            End Try

            Return cItems
        End Function

        Public Function GetXML() As XElement
            Dim XFNEs As XElement = Nothing

            Try
                If List.Count > 0 Then
                    Dim XItems As XElement = New XElement("Items")
                    With XItems
                        .Add(From ci In MyClass.GetEnumerable Select
                                New XElement("Item",
                                             New XElement("FileName", ci.FileName)))
                    End With

                    XFNEs = XItems
                Else
                    Dim XItems As XElement = New XElement("Items", "")
                    XFNEs = XItems
                End If
            Catch ex As Exception
                Throw
            Finally
            End Try

            Return XFNEs
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As CollectionItems
            Get
                Try
                    If index > Count - 1 OrElse index < 0 Then
                        Throw New ArgumentOutOfRangeException _
                            ("Index", "The collection does not contain this index." & vbCrLf)
                    Else
                        Return CType(List(index), CollectionItems)
                    End If

                Catch ex As Exception
                    Throw
                Finally
                End Try
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal fileName As String, _
                                              Optional ByVal throwIfNotFound As Boolean = True) As CollectionItems
            Get
                Try
                    If String.IsNullOrWhiteSpace(fileName) Then
                        Throw New ArgumentException("The file name cannot be null or empty.")
                    Else
                        If List.Count > 0 Then
                            Dim ie As IEnumerable(Of CollectionItems) = _
                                (From ci As CollectionItems In List Where _
                                             ci.FileName.ToLower.Replace(" ", "") = fileName.ToLower.Replace(" ", "") Select ci)

                            If ie.Count = 1 Then
                                Return ie.First
                            Else
                                If throwIfNotFound Then
                                    Throw New ArgumentException("The file name specified is not in the collection.")
                                Else
                                    Return Nothing
                                End If
                            End If
                        Else
                            Return Nothing
                        End If
                    End If

                Catch ex As Exception
                    Throw
                Finally
                End Try
            End Get
        End Property

        <Serializable()> _
        Public Class CollectionItems

            Private _fileName As String

            Friend Sub New(ByVal fileName As String)
                Try
                    If String.IsNullOrWhiteSpace(fileName) Then
                        Throw New ArgumentException("The file name cannot be null or empty.")
                    Else
                        Me._fileName = fileName.Trim
                    End If
                Catch ex As Exception
                    Throw
                Finally
                End Try
            End Sub

            Public ReadOnly Property FileName() As String
                Get
                    Return Me._fileName
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' Receives the computed pairs during a run. Its Shared _targetFilePaths list holds every
    ''' committed target, lowercased with spaces removed, and is reset by the constructor, which
    ''' CreatePaths calls once per run; a target equal to an earlier one after that normalization is
    ''' recorded as a path exception instead of being kept.
    ''' </summary>
    Public Class SourceAndTarget
        Inherits CollectionBase

        ''' <summary>
        ''' Shared rather than per instance, so the item constructor can reach it; creating any
        ''' SourceAndTarget clears it.
        ''' </summary>
        Private Shared _targetFilePaths As List(Of String)

        Public Sub New()
            _targetFilePaths = New List(Of String)
        End Sub

        ''' <summary>
        ''' The item constructor reports a duplicate target by adding to _peList and _peCount
        ''' instead of throwing, so the item is appended anyway and removed again when the counter
        ''' moved. Example: with _peCount at 2, a duplicate raises it to 3 and the just-added item
        ''' is removed; other constructor exceptions propagate before anything is appended.
        ''' </summary>
        Friend Sub Add(ByVal sourceFilePath As String, _
                       ByVal targetDirectoryPath As String, _
                       ByVal method As TargetPathMethod, _
                       ByVal updateAction As ILocalFileCopy.ActionIfTargetExists, _
                       Optional ByVal pathReplace As PathFindAndReplace = Nothing)
            Try
                'creates a new instance of a collection item giving the parents data
                Dim exceptionsCount As Integer = _peCount
                List.Add(New CollectionItems(sourceFilePath, targetDirectoryPath, method, updateAction, pathReplace))
                If exceptionsCount <> _peCount Then
                    'remove it only if we couldn't add
                    Me.Remove(Me.List.Count - 1)
                End If

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        Friend Sub Remove(ByVal index As Integer)
            Try
                If index > Count - 1 OrElse index < 0 Then
                    Throw New ArgumentOutOfRangeException _
                        ("Index", "The collection does not contain this index." & vbCrLf)
                Else
                    List.RemoveAt(index)
                End If

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        Friend Sub Remove(ByVal sourceFilePath As String, _
                          ByVal targetFilePath As String)
            Try
                Dim cItem As CollectionItems = Me(sourceFilePath, targetFilePath)
                If Not cItem Is Nothing Then
                    List.Remove(cItem)
                End If

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        Public Function GetEnumerable() As IEnumerable(Of CollectionItems)
            Dim cItems As IEnumerable(Of CollectionItems) = Nothing

            Try
                If List.Count > 0 Then
                    Dim ie As IEnumerable(Of CollectionItems) = (From ci As CollectionItems In List Select ci)

                    If Not ie Is Nothing AndAlso ie.Count > 0 Then
                        cItems = ie
                    End If
                End If
            Catch ex As Exception
                Throw
            Finally
            End Try

            Return cItems
        End Function

        ''' <summary>
        ''' Each Item lists the source path, the computed target path and the name of the copy
        ''' action.
        ''' </summary>
        Public Function GetXML() As XElement
            Dim XS_T As XElement = Nothing

            Try
                If List.Count > 0 Then
                    Dim XItems As XElement = New XElement("Items")
                    With XItems
                        .Add(From ci In MyClass.GetEnumerable Select
                                New XElement("Item",
                                             New XElement("SourceFilePath", ci.SourceFilePath),
                                             New XElement("TargetFilePath", ci.TargetFilePath),
                                             New XElement("CopyAction", ci.CopyAction.ToString)))
                    End With

                    XS_T = XItems
                Else
                    Dim XItems As XElement = New XElement("Items", "")
                    XS_T = XItems
                End If
            Catch ex As Exception
                Throw
            Finally
            End Try

            Return XS_T
        End Function

        ''' <summary>
        ''' Sums FileInfo.Length over all sources; a source that no longer exists makes Length throw
        ''' FileNotFoundException, which propagates to the caller.
        ''' </summary>
        Public Function GetTotalSourceBytes() As Long
            Dim tsb As Long = 0

            Try
                If List.Count > 0 Then
                    For Each ci As CollectionItems In (From mbr As CollectionItems In List)
                        Dim fi As FileInfo = New FileInfo(ci.SourceFilePath)
                        tsb += fi.Length
                    Next
                End If
            Catch ex As Exception
                Throw
            Finally
            End Try

            Return tsb
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As CollectionItems
            Get
                Try
                    If index > Count - 1 OrElse index < 0 Then
                        Throw New ArgumentOutOfRangeException _
                            ("Index", "The collection does not contain this index." & vbCrLf)
                    Else
                        Return CType(List(index), CollectionItems)
                    End If

                Catch ex As Exception
                    Throw
                Finally
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Matches both paths ignoring case and spaces and requires exactly one match, like the
        ''' setup indexers.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal sourceFilePath As String, _
                                              ByVal targetFilePath As String, _
                                              Optional ByVal throwIfNotFound As Boolean = True) As CollectionItems
            Get
                Try
                    If List.Count > 0 Then
                        Dim ie As IEnumerable(Of CollectionItems) = _
                            (From ci As CollectionItems In List Where _
                                ci.SourceFilePath.ToLower.Replace(" ", "") = sourceFilePath.ToLower.Replace(" ", "") AndAlso
                                ci.TargetFilePath.ToLower.Replace(" ", "") = targetFilePath.ToLower.Replace(" ", "") Select ci)

                        If ie.Count = 1 Then
                            Return ie.First
                        Else
                            If throwIfNotFound Then
                                Throw New ArgumentException("The instance as specified is not in the collection.")
                            Else
                                Return Nothing
                            End If
                        End If
                    Else
                        Return Nothing
                    End If

                Catch ex As Exception
                    Throw
                Finally
                End Try
            End Get
        End Property

        ''' <summary>
        ''' One pair, exposed through ILocalFileCopy. The constructor derives the target file path
        ''' from the source, the target folder and the method, applies any find-and-replace, rejects
        ''' a target equal to the source, and commits the normalized target to the Shared list.
        ''' </summary>
        Public Class CollectionItems
            Implements ILocalFileCopy

            Private _sourceFilePath As String
            Private _targetFilePath As String
            Private _updateAction As ILocalFileCopy.ActionIfTargetExists

            Friend Sub New(ByVal sourceFilePath As String, _
                           ByVal targetDirectoryPath As String, _
                           ByVal method As TargetPathMethod, _
                           ByVal updateAction As ILocalFileCopy.ActionIfTargetExists, _
                           Optional ByVal pathReplace As PathFindAndReplace = Nothing)
                ' input the source file path
                ' input the target folder path

                ' output the set source file path
                ' output the calculated target file path

                ' source file path is file path only and is blunt
                ' that is, source file path can be relatively or fully qualified, but the file may or may not be a child of the target directory path
                ' that is, the file could be in another branch of the directory structure and not contained in the target directory path

                Try
                    If String.IsNullOrWhiteSpace(sourceFilePath) Then
                        Throw New ArgumentException("The source file path cannot be null or empty.")
                    ElseIf String.IsNullOrWhiteSpace(targetDirectoryPath) Then
                        Throw New ArgumentException("The target file path cannot be null or empty.")
                    End If

                    ''''''''''''''''''
                    'create the target file path

                    ''''''''''''''''''
                    'clense the input data
                    'break source file path into root and relative path
                    Dim fileRoot As String = Path.GetPathRoot(sourceFilePath)
                    ' Rebuilds the source with an uppercased root, e.g. c:\docs\a\x.txt becomes
                    ' C:\docs\a\x.txt; that form is what the same-path check and the stored source
                    ' use.
                    Dim fileRelative As String = Path.Combine(Path.GetDirectoryName(sourceFilePath).Replace(fileRoot, ""), Path.GetFileName(sourceFilePath))
                    Dim fi As New FileInfo(Path.Combine(fileRoot.ToUpper, fileRelative))

                    'break target diretory path into root and relative path
                    Dim targetRoot As String = Path.GetPathRoot(targetDirectoryPath)
                    Dim targetRelative As String
                    Dim di As New DirectoryInfo(targetDirectoryPath)

                    targetRelative = di.FullName.Replace(targetRoot, "")
                    ' This uppercased folder is used only by the non-recursive method;
                    ' RecurseOriginatingPath rebuilds the folder from the target text as given.
                    di = New DirectoryInfo(Path.Combine(targetRoot.ToUpper, targetRelative))

                    ' Example: source C:\docs\a\x.txt with target folder E:\backup gives
                    ' E:\backup\docs\a\x.txt under RecurseOriginatingPath, since the source folder
                    ' minus its root, docs\a, is appended; any other method gives E:\backup\x.txt.
                    If method = TargetPathMethod.RecurseOriginatingPath Then
                        'reset target directory object to the modified path
                        di = New DirectoryInfo(Path.Combine(targetDirectoryPath, fi.DirectoryName.Replace(Path.GetPathRoot(fi.FullName), "")))
                    Else
                        'method is the PlaceFromTopLevelOrigin
                        'leave target directory object pointing to the given target directory path
                    End If

                    ''''''''''''''''''
                    'create file info object from original source file path
                    'used to extract file name and extension in later operations
                    Me._targetFilePath = New FileInfo(Path.Combine(di.FullName, fi.Name)).FullName

                    ''''''''''''''''''
                    'path find and replace, if any
                    If Not pathReplace Is Nothing Then
                        'we have a path replace object
                        If Me._targetFilePath.Contains(pathReplace.Find) Then
                            ' Contains and Replace are case-sensitive and Replace changes every
                            ' occurrence; a target without the find text throws ArgumentException,
                            ' which bgw_DoWork does not record as a path exception.
                            Me._targetFilePath = Me._targetFilePath.Replace(pathReplace.Find, pathReplace.Replace)
                        Else
                            Throw New ArgumentException($"The path replacement failed: The ""find"" is not in the target file path.")
                        End If

                        'are there any double backslashes in the targetFilePath?
                        'this can happen when the pathFindNreplace sets the replacement path to have a
                        'terminating backslash i.e. C:\target\
                        While Me._targetFilePath.Contains("\\")
                            ' Example: find E:\backup with replacement F:\mirror\ turns
                            ' E:\backup\docs\x.txt into F:\mirror\\docs\x.txt, which this loop
                            ' collapses to F:\mirror\docs\x.txt.
                            Me._targetFilePath = Me._targetFilePath.Replace("\\", "\")
                        End While
                    End If
                    ''''''''''''''''''
                    'check to make sure the target file path is not the source file path

                    If Me._targetFilePath = fi.FullName Then
                        Throw New ArgumentException("The source and target paths cannot be the same.")
                    End If

                    ''''''''''''''''''
                    'check to see if the target file path exists in another instance
                    If _targetFilePaths.Contains(Me._targetFilePath.ToLower.Replace(" ", "")) Then
                        ' Example: targets E:\My Docs\x.txt and e:\mydocs\X.TXT both normalize to
                        ' e:\mydocs\x.txt, so the second is recorded as a SourceTargetException
                        ' and left without a source path or action; SourceAndTarget.Add then
                        ' removes it.
                        _peList.Add(New PathExceptions(sourceFilePath, Me._targetFilePath, New SourceTargetException("The target path has already been committed in another instance.")))
                        _peCount += 1
                    Else
                        ' Committing the normalized target here is what lets later pairs detect
                        ' the clash; the source path and action are set only on this branch.
                        _targetFilePaths.Add(Me._targetFilePath.ToLower.Replace(" ", ""))

                        'we are free of any input data problems
                        'set locally scoped variables
                        Me._sourceFilePath = fi.FullName
                        Me._updateAction = updateAction
                    End If

                Catch ex As Exception
                    Throw
                Finally
                End Try
            End Sub

            Public ReadOnly Property CopyAction() As ILocalFileCopy.ActionIfTargetExists _
                    Implements ILocalFileCopy.CopyAction
                Get
                    Return Me._updateAction
                End Get
            End Property

            Public ReadOnly Property SourceFilePath() As String _
                    Implements ILocalFileCopy.SourceFilePath
                Get
                    Return Me._sourceFilePath
                End Get
            End Property

            Public ReadOnly Property TargetFilePath() As String _
                    Implements ILocalFileCopy.TargetFilePath
                Get
                    Return Me._targetFilePath
                End Get
            End Property

            Public Overrides Function ToString() As String
                Return String.Format("Source Path: {0}{1}Target Path: {2}{1}Update Action: {3}",
                                     Me._sourceFilePath,
                                     vbCrLf,
                                     Me._targetFilePath,
                                     Me._updateAction.ToString)
            End Function
        End Class
    End Class

    ''' <summary>
    ''' The exception type bgw_DoWork records per path instead of ending the run; here it is created
    ''' only to wrap the duplicate-target message.
    ''' </summary>
    Public Class SourceTargetException
        Inherits Exception

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String,
                       ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    ''' <summary>
    ''' One recorded failure: the source and target text plus the exception, its message and its
    ''' full type name, read by the completion arguments and by GetXML_Results.
    ''' </summary>
    Public Class PathExceptions

        Private _sourcePath As String
        Private _targetPath As String
        Private _exceptionThrown As Exception
        Private _exceptionTypeName As String
        Private _exceptionMessage As String

        ''' <summary>
        ''' Fields are set only when both paths are non-blank and the exception is present;
        ''' otherwise every property returns Nothing, e.g. a blank target leaves even the message
        ''' unset.
        ''' </summary>
        Friend Sub New(ByVal source As String, _
                       ByVal target As String, _
                       ByVal exceptionThrown As Exception)
            Try
                If Not String.IsNullOrWhiteSpace(source) AndAlso _
                    Not String.IsNullOrWhiteSpace(target) AndAlso _
                    Not exceptionThrown Is Nothing Then

                    Me._sourcePath = source.Trim
                    Me._targetPath = target.Trim
                    Me._exceptionThrown = exceptionThrown
                    Me._exceptionMessage = exceptionThrown.Message
                    Me._exceptionTypeName = exceptionThrown.GetType.FullName

                End If
            Catch ex As Exception
                Throw
            Finally
            End Try
        End Sub

        Public ReadOnly Property ExceptionMessage() As String
            Get
                Return Me._exceptionMessage
            End Get
        End Property
        Public ReadOnly Property ExceptionThrown() As Exception
            Get
                Return Me._exceptionThrown
            End Get
        End Property
        Public ReadOnly Property ExceptionTypeName() As String
            Get
                Return Me._exceptionTypeName
            End Get
        End Property
        Public ReadOnly Property SourcePath() As String
            Get
                Return Me._sourcePath
            End Get
        End Property
        Public ReadOnly Property TargetPath() As String
            Get
                Return Me._targetPath
            End Get
        End Property

        ''' <summary>
        ''' Throws for Nothing or an empty sequence, so callers check PathExceptionsCount first. The
        ''' result holds a Count element, then one Exception element per entry with source, target
        ''' and message; the type name is not included.
        ''' </summary>
        Public Shared Function GetXML_Results(ByVal enumerable As IEnumerable(Of PathExceptions)) As XElement
            Dim xquery As XElement = Nothing

            Try
                ' use start and end node, then add directory and
                ' file id elements to the start node.
                If enumerable Is Nothing Then
                    Throw New ArgumentNullException("IEnumerable(Of PathExceptions)", "Cannot be null." & vbCrLf)
                ElseIf enumerable.Count = 0 Then
                    Throw New ArgumentOutOfRangeException("IEnumerable(Of PathExceptions)", "Cannot be empty." & vbCrLf)
                Else

                    Dim xELEMENT As XElement = New XElement("PathExceptions")

                    'xELEMENT => xSubElement
                    With xELEMENT
                        .Add(New XElement("Count", enumerable.Count.ToString))

                        .Add(From pe As PathExceptions In enumerable Select _
                                 New XElement("Exception",
                                     New XElement("SourceFilePath", pe.SourcePath),
                                     New XElement("TargetFilePath", pe.TargetPath),
                                     New XElement("ExceptionMessage", pe.ExceptionMessage)))
                    End With

                    'assign element to the return element
                    xquery = xELEMENT
                End If

            Catch ex As Exception
                Throw
            Finally
            End Try

            Return xquery
        End Function
    End Class

    ''' <summary>
    ''' Arguments for ProgressChanged. Every property reads the Shared run fields at the moment it
    ''' is called, so values read later in a handler may already have moved on.
    ''' </summary>
    Public Class ProgressChangedEventArgs
        Inherits EventArgs

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Zero before any run has created the stopwatch; during a run it keeps growing, and after
        ''' completion it stays at the stopped value.
        ''' </summary>
        Public ReadOnly Property Elapsed() As TimeSpan
            Get
                If Not FileAndDirectoryPaths._operationElapsedTimer Is Nothing Then
                    Return FileAndDirectoryPaths._operationElapsedTimer.Elapsed
                Else
                    Return New TimeSpan(0)
                End If
            End Get
        End Property

        ''' <summary>
        ''' TimeSpan.Hours drops whole days, e.g. 1 hour 5 minutes 9 seconds gives 01:05:09 and 26
        ''' hours gives 02:00:00; -- appears before the first run creates the stopwatch.
        ''' </summary>
        Public ReadOnly Property Elapsed_String() As String
            Get
                If Not FileAndDirectoryPaths._operationElapsedTimer Is Nothing Then
                    Return String.Format("{0:00}:{1:00}:{2:00}",
                                         FileAndDirectoryPaths._operationElapsedTimer.Elapsed.Hours,
                                         FileAndDirectoryPaths._operationElapsedTimer.Elapsed.Minutes,
                                         FileAndDirectoryPaths._operationElapsedTimer.Elapsed.Seconds)
                Else
                    Return "--"
                End If
            End Get
        End Property

        Public ReadOnly Property PathExceptionsCount() As Integer
            Get
                Return FileAndDirectoryPaths._peCount
            End Get
        End Property

        ''' <summary>
        ''' The n0 format adds the current culture's group separators, e.g. 12345 becomes 12,345 in
        ''' an English culture.
        ''' </summary>
        Public ReadOnly Property PathExceptionsCount_String() As String
            Get
                Return FileAndDirectoryPaths._peCount.ToString("n0")
            End Get
        End Property

        ''' <summary>
        ''' Counts pairs kept, with duplicates and placeholders already removed.
        ''' </summary>
        Public ReadOnly Property QualifiedPathsCount() As Integer
            Get
                Return FileAndDirectoryPaths._pathsCount
            End Get
        End Property

        Public ReadOnly Property QualifiedPathsCount_String() As String
            Get
                Return FileAndDirectoryPaths._pathsCount.ToString("n0")
            End Get
        End Property

        ''' <summary>
        ''' True from the moment CancelOperation runs, which is why CancelOperation also raises a
        ''' progress event.
        ''' </summary>
        Public ReadOnly Property UserCancel() As Boolean
            Get
                Return FileAndDirectoryPaths._userCancel
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Arguments for OperationComplete, reading the same Shared fields as the progress arguments;
    ''' the next CreatePaths on any instance resets them, so a handler that needs the results copies
    ''' them before another run starts.
    ''' </summary>
    Public Class OperationCompleteEventArgs
        Inherits EventArgs

        Public Sub New()
        End Sub

        Public ReadOnly Property Elapsed() As TimeSpan
            Get
                If Not FileAndDirectoryPaths._operationElapsedTimer Is Nothing Then
                    Return FileAndDirectoryPaths._operationElapsedTimer.Elapsed
                Else
                    Return New TimeSpan(0)
                End If
            End Get
        End Property

        Public ReadOnly Property Elapsed_String() As String
            Get
                If Not FileAndDirectoryPaths._operationElapsedTimer Is Nothing Then
                    Return String.Format("{0:00}:{1:00}:{2:00}",
                                         FileAndDirectoryPaths._operationElapsedTimer.Elapsed.Hours,
                                         FileAndDirectoryPaths._operationElapsedTimer.Elapsed.Minutes,
                                         FileAndDirectoryPaths._operationElapsedTimer.Elapsed.Seconds)
                Else
                    Return "--"
                End If
            End Get
        End Property

        ''' <summary>
        ''' Nothing when no directory entry was processed; otherwise an array of target folders,
        ''' possibly empty.
        ''' </summary>
        Public ReadOnly Property EmptyDirectories() As IEnumerable(Of DirectoryInfo)
            Get
                Return FileAndDirectoryPaths._emptyDirectories
            End Get
        End Property

        ''' <summary>
        ''' A value other than Nothing means the run ended on an unexpected exception and the pairs
        ''' and XML results were cleared.
        ''' </summary>
        Public ReadOnly Property OperationException() As Exception
            Get
                Return FileAndDirectoryPaths._operationException
            End Get
        End Property

        ''' <summary>
        ''' After a failed run this still holds the count reached before the exception.
        ''' </summary>
        Public ReadOnly Property PathsCreatedCount() As Integer
            Get
                Return FileAndDirectoryPaths._pathsCount
            End Get
        End Property

        Public ReadOnly Property PathsCreatedCount_String() As String
            Get
                Return FileAndDirectoryPaths._pathsCount.ToString("n0")
            End Get
        End Property

        Public ReadOnly Property PathsCreatedRate() As Decimal
            Get
                Return FileAndDirectoryPaths._pathRatePerSecond
            End Get
        End Property

        ''' <summary>
        ''' Negative decimal places are treated as zero. Example: a rate of 512.3456 with 2 places
        ''' gives 512.35 File Paths Per Second.
        ''' </summary>
        Public ReadOnly Property PathsCreatedRate_String(Optional ByVal numberOfDecimalPlaces As Integer = 0) As String
            Get
                If numberOfDecimalPlaces < 0 Then
                    numberOfDecimalPlaces = 0
                End If

                Dim formatString As String = $"n{numberOfDecimalPlaces.ToString}"

                Return $"{FileAndDirectoryPaths._pathRatePerSecond.ToString(formatString)} File Paths Per Second."
            End Get
        End Property

        ''' <summary>
        ''' ToArray returns a copy, so the returned sequence does not change if the list is added to
        ''' later.
        ''' </summary>
        Public ReadOnly Property PathExceptions() As IEnumerable(Of PathExceptions)
            Get
                If Not FileAndDirectoryPaths._peList Is Nothing Then
                    Return FileAndDirectoryPaths._peList.ToArray
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property PathExceptionsCount() As Integer
            Get
                Return FileAndDirectoryPaths._peCount
            End Get
        End Property

        Public ReadOnly Property PathExceptionsCount_String() As String
            Get
                Return FileAndDirectoryPaths._peCount.ToString("n0")
            End Get
        End Property

        ''' <summary>
        ''' An empty array after a run with no pairs or a failed run, since CreatePaths leaves an
        ''' empty list in place.
        ''' </summary>
        Public ReadOnly Property SourceAndTargetEnumerable() As IEnumerable(Of SourceAndTarget.CollectionItems)
            Get
                If Not FileAndDirectoryPaths._sourceTargetList Is Nothing Then
                    Return FileAndDirectoryPaths._sourceTargetList.ToArray
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property UserCancel() As Boolean
            Get
                Return FileAndDirectoryPaths._userCancel
            End Get
        End Property

        ''' <summary>
        ''' Picks one of the two documents built at the end of the worker; both are Nothing after a
        ''' failure, an early cancel or a run with no pairs.
        ''' </summary>
        Public ReadOnly Property XML_Results(Optional ByVal includeOutput As Boolean = False) As XElement
            Get
                If includeOutput Then
                    Return FileAndDirectoryPaths._xML_ResultsWithOutput
                Else
                    Return FileAndDirectoryPaths._xML_ResultsSetupOnly
                End If
            End Get
        End Property
    End Class
End Class
