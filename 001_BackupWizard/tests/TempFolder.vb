''' <summary>
''' A folder under the system's temp folder, removed with everything in it on Dispose.
''' </summary>
Friend NotInheritable Class TempFolder
    Implements IDisposable

    Public ReadOnly Path As String = IO.Path.Combine(IO.Path.GetTempPath(), "wizard-tests-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Path)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(Path) Then Directory.Delete(Path, True)
    End Sub
End Class
