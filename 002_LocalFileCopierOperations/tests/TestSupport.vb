' The copier and the path builder keep their run state in Shared fields, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The test's own source and target pair, as a caller of FileCopier implements it.
''' </summary>
Friend Class CopyPair
    Implements ILocalFileCopy

    Public Sub New(ByVal source As String, ByVal target As String, ByVal action As ILocalFileCopy.ActionIfTargetExists)
        SourceFilePath = source
        TargetFilePath = target
        CopyAction = action
    End Sub

    Public ReadOnly Property SourceFilePath As String Implements ILocalFileCopy.SourceFilePath
    Public ReadOnly Property TargetFilePath As String Implements ILocalFileCopy.TargetFilePath
    Public ReadOnly Property CopyAction As ILocalFileCopy.ActionIfTargetExists Implements ILocalFileCopy.CopyAction
End Class

Friend Module Copying

    ''' <summary>
    ''' Runs a copy to its end, with the completion marshalled back to this thread as it is to a
    ''' form's; returns the completion and the last progress report before it.
    ''' </summary>
    Public Function RunCopier(ByVal copier As FileCopier, ByVal pairs As IEnumerable(Of ILocalFileCopy),
                              Optional ByVal order As FileCopier.FileCopyOrder = FileCopier.FileCopyOrder.SourceFilePath,
                              Optional ByVal cancelAtOnce As Boolean = False) As Tuple(Of FileCopier.OperationCompleteEventArgs, FileCopier.ProgressChangedEventArgs)
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim result As FileCopier.OperationCompleteEventArgs = Nothing
        Dim lastProgress As FileCopier.ProgressChangedEventArgs = Nothing
        Dim onProgress As FileCopier.ProgressChangedEventHandler = Sub(s, e) If result Is Nothing Then lastProgress = e
        Dim onComplete As FileCopier.OperationCompleteEventHandler = Sub(s, e) result = e
        AddHandler copier.ProgressChanged, onProgress
        AddHandler copier.OperationComplete, onComplete
        Try
            copier.StartOperation(pairs, order)
            If cancelAtOnce Then copier.CancelOperation()
            PumpUntil(Function() result IsNot Nothing)
        Finally
            RemoveHandler copier.ProgressChanged, onProgress
            RemoveHandler copier.OperationComplete, onComplete
        End Try
        Return Tuple.Create(result, lastProgress)
    End Function

End Module
