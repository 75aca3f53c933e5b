''' <summary>
''' Finds a known folder's path through the Windows known-folder API. Where that API cannot be
''' reached, GetPath throws and the caller carries on without the folder.
''' </summary>
Public NotInheritable Class KnownFolders

    Public Enum KnownFolder
        Downloads
    End Enum

    Private Shared ReadOnly FolderIds As New Dictionary(Of KnownFolder, Guid) From {
        {KnownFolder.Downloads, New Guid("374DE290-123F-4565-9164-39C4925E467B")}
    }

    <DllImport("shell32.dll", CharSet:=CharSet.Unicode, ExactSpelling:=True, PreserveSig:=False)>
    Private Shared Function SHGetKnownFolderPath(<MarshalAs(UnmanagedType.LPStruct)> ByVal rfid As Guid, ByVal dwFlags As UInteger, ByVal hToken As IntPtr) As String
    End Function

    Private Sub New()
    End Sub

    Public Shared Function GetPath(ByVal folder As KnownFolder) As String
        Return SHGetKnownFolderPath(FolderIds(folder), 0, IntPtr.Zero)
    End Function

End Class
