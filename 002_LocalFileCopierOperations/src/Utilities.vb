''' <summary>
''' Shared helpers that are never instantiated, because the constructor is private. They test
''' whether a directory can be written to by creating and deleting a temporary file. They also
''' format byte counts for display, shorten long strings in the middle and query drives through
''' DriveInfo. None of the methods calls another.
''' </summary>
Friend NotInheritable Class Utilities
  Private Sub New()
  End Sub

  Public Shared PlaceholderFileName As String = "f29db9bb-de36-4aab-8587-d59d7b5d1398"

  ''' <summary>
  ''' Returns False instead of throwing on any failure, including a blank name, a missing directory,
  ''' denied write access or a failed delete.
  ''' </summary>
  Public Shared Function FileDirectoryCanBeWrittenTo(ByVal directoryToTest As String) As Boolean
    Dim retval As Boolean = True
    Try
      If String.IsNullOrWhiteSpace(directoryToTest) Then
        Throw New ArgumentException("The directory name cannot be null or empty.")
      End If
      Dim di As New IO.DirectoryInfo(directoryToTest)
      If Not (di.Exists) Then Throw New IO.DirectoryNotFoundException("The directory could not be located.")
      ' A new unique name, so that no file already in the folder is touched by this check.
      Dim fi As New IO.FileInfo(IO.Path.Combine(di.FullName, Guid.NewGuid.ToString & ".tmp"))
      If fi.Exists Then
        fi.Delete()
      End If
      IO.File.WriteAllText(fi.FullName, String.Empty)
      fi.Refresh()
      ' The result is whether the refreshed file exists; the file is then removed so that the test
      ' leaves nothing behind.
      retval = fi.Exists
      If fi.Exists Then
        fi.Delete()
      End If
    Catch ex As Exception
      retval = False
    End Try
    Return retval
  End Function

  Public Shared Function GetFileSizeString(ByVal bytes As Long) As String
    Dim retval As String = ""
    ' Bands change at powers of 1024; for example, 3072 gives "3 kB" and 1572864 gives "1.5 Megs".
    ' Negative values fall in the bytes band. The 1024L factors keep the terabyte limit in Long,
    ' because 1024 to the fourth power would overflow Integer.
    If bytes < 1024 Then
      '' bytes
      retval = bytes.ToString("n0") & " bytes"
    ElseIf bytes < 1024 * 1024 Then
      '' kilobytes
      retval = (bytes / 1024).ToString("n0") & " kB"
    ElseIf bytes >= 1024 * 1024 AndAlso bytes < (1024 * 1024 * 1024) Then
      '' megabytes
      retval = (bytes / (1024 * 1024)).ToString("n1") & " Megs"
    ElseIf bytes >= (1024 * 1024 * 1024) AndAlso bytes < (1024L * 1024 * 1024 * 1024) Then
      '' gigabytes
      retval = (bytes / (1024 * 1024 * 1024)).ToString("n2") & " Gigs"
    Else
      '' TeraBytes!!!
      retval = (bytes / (1024L * 1024 * 1024 * 1024)).ToString("n1") & " TeraBytes"
    End If
    Return retval
  End Function

  Public Shared Function GetShortString(ByVal str As String, ByVal maxLength As Integer) As String
    If str Is Nothing Then Return ""
    If str.Length <= maxLength Then Return str
    ' When maxLength is below 7, len1 is 0 and only " ... " remains.
    Dim len1 As Integer = Math.Max(0, (maxLength - 5) \ 2)
    ' With maxLength 21, each side keeps 8 characters, and with " ... " the result is 21
    ' characters; with 20, each side keeps 7.
    Dim len2 As Integer = str.Length - len1
    Dim sb As New Text.StringBuilder
    sb.AppendFormat("{0} ... {1}", str.Substring(0, len1), str.Substring(len2))
    Return sb.ToString
  End Function

  Public Shared Function GetAllDriveDesignations() As String()
    Dim retval As String() = Nothing
    Try
      Dim query = From drv As IO.DriveInfo In IO.DriveInfo.GetDrives
                  Where drv.IsReady
                  Select drv.Name
      ' Returns Nothing, not an empty array, when no drive is ready or when enumeration throws.
      If query.Count > 0 Then
        retval = query.ToArray
      End If
    Catch ex As Exception
      '' for now - ignore everything
    End Try
    Return retval
  End Function

  Public Shared Function GetDriveFreespace(ByVal driveDesignation As String) As Long?
    Dim retval As Long? = Nothing
    Try
      If String.IsNullOrWhiteSpace(driveDesignation) Then
        Throw New ArgumentException("The drive designation cannot be null or empty.")
      End If
      ' Matching ignores case and spaces, so "c:\" matches "C:\". Any count other than exactly one
      ' match returns Nothing, while errors are rethrown to the caller.
      Dim query = From drv As IO.DriveInfo In IO.DriveInfo.GetDrives
                  Where drv.Name.ToLower.Replace(" ", "") = driveDesignation.ToLower.Replace(" ", "")
                  Select drv.AvailableFreeSpace
      If query.Count = 1 Then
        retval = query.First
      End If
    Catch ex As Exception
      Throw
    End Try
    Return retval
  End Function

  Public Shared Function GetDriveLetters() As String()
    Dim retval As New List(Of String)
    ' Builds 52 entries, each letter as "X:\" in upper case and then in lower case, without
    ' checking which drives exist.
    For i As Integer = Asc("A"c) To Asc("Z"c)
      retval.Add(Chr(i) & ":\")
    Next
    For k As Integer = Asc("a"c) To Asc("z"c)
      retval.Add(Chr(k) & ":\")
    Next
    Return retval.ToArray
  End Function

End Class
