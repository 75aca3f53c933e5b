''' <summary>
''' Keeps an editable list of extension filters and, on each read of Result, rebuilds a normalized,
''' duplicate-free pattern array from that list in first-seen order.
''' </summary>
<Serializable()> Public Class FileTypeFilter

    Private _filters As New List(Of String)
    Private _result() As String

    Public ReadOnly Property Filters() As List(Of String)
        Get
            Return _filters
        End Get
    End Property

    Public ReadOnly Property Result(Optional ByVal prefaceWithAsterisk As Boolean = True) As String()
        Get
            If _filters.Count = 0 Then
                ' With no filters, the asterisk form returns the single match-all pattern "*",
                ' while the dot form returns an empty array.
                If prefaceWithAsterisk Then
                    _result = {"*"}
                Else
                    _result = {}
                End If
            Else
                Dim filteredExtensions As New List(Of String)
                For Each Filter As String In _filters
                    ' Strips the leading asterisks and dots, then lowercases, so "*.TXT", ".txt"
                    ' and "txt" all become "*.txt" and are kept once; "tar.gz" becomes "*.tar.gz".
                    If Not filteredExtensions.Contains(If(prefaceWithAsterisk, "*.", ".") & Filter.TrimStart("*"c, "."c).ToLower) Then
                        If prefaceWithAsterisk Then
                            filteredExtensions.Add("*." & Filter.TrimStart("*"c, "."c).ToLower)
                        Else
                            ' Without the asterisk, "*.TXT" becomes ".txt".
                            filteredExtensions.Add("." & Filter.TrimStart("*"c, "."c).ToLower)
                        End If
                    End If
                Next
                ' _result is overwritten on every read, so it holds only the most recently
                ' computed array.
                _result = filteredExtensions.ToArray
            End If
            Return _result
        End Get
    End Property

End Class
