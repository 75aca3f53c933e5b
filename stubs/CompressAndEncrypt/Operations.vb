' Stand-in for the CompressAndEncrypt library that FileAndDirectoryPaths saves and loads its setup
' through. It holds only the two calls the library makes: an object graph serialized and written
' GZip-compressed to a file, and read back. No key is given anywhere, so encryption is refused.

Namespace CAE

    Public NotInheritable Class Operations

        Private Sub New()
        End Sub

        Public Shared Sub SerializeAndSave(ByVal filePath As String, ByVal graph As Object, ByVal encrypt As Boolean)
            If encrypt Then Throw New NotSupportedException("Encryption is not supported: no key is given.")
            Using fs As New FileStream(filePath, FileMode.Create), gz As New GZipStream(fs, CompressionMode.Compress)
                Call New BinaryFormatter().Serialize(gz, graph)
            End Using
        End Sub

        Public Shared Function LoadAndDeserialize(ByVal filePath As String) As Object
            Using fs As New FileStream(filePath, FileMode.Open, FileAccess.Read), gz As New GZipStream(fs, CompressionMode.Decompress)
                Return New BinaryFormatter().Deserialize(gz)
            End Using
        End Function

    End Class

End Namespace
