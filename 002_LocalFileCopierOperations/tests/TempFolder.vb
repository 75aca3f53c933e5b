' Shared by the library's and the wizard's tests.

''' <summary>
''' A folder under the system's temp folder, removed with everything in it on Dispose.
''' </summary>
Friend NotInheritable Class TempFolder
    Implements IDisposable

    Public ReadOnly Path As String = IO.Path.Combine(IO.Path.GetTempPath(), "backup-wizard-tests-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Path)
    End Sub

    ''' <summary>
    ''' Writes a file under the folder, making its folders, and returns its full path.
    ''' </summary>
    Public Function WriteFile(ByVal relativePath As String, ByVal content As String) As String
        Dim full As String = IO.Path.Combine(Path, relativePath)
        Directory.CreateDirectory(IO.Path.GetDirectoryName(full))
        File.WriteAllText(full, content)
        Return full
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(Path) Then Directory.Delete(Path, True)
    End Sub
End Class

Friend Module Pump

    ''' <summary>
    ''' Pumps this thread's messages, as the program's message loop does, until the condition
    ''' holds; fails after the given time.
    ''' </summary>
    Public Sub PumpUntil(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 30)
        Dim clock As Stopwatch = Stopwatch.StartNew()
        While Not condition() AndAlso clock.Elapsed.TotalSeconds < seconds
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Assert.True(condition(), "Timed out.")
    End Sub

End Module
