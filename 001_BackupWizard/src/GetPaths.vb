''' <summary>
''' Gathers the program's paths when the wizard loads. Nothing reads a member of the result yet.
''' </summary>
Public NotInheritable Class GetPaths

    Public Class Paths
    End Class

    Private Sub New()
    End Sub

    Public Shared Function GetAllPaths() As Paths
        Return New Paths
    End Function

End Class
