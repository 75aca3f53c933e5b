''' <summary>
''' Checks small library helpers: FileTypeFilter's normalised extension list, Progress clamping a
''' ratio to the range 0 to 1, and Utilities' size and shortened strings. The size strings are read
''' under the invariant culture.
''' </summary>
Public Class HelperTests

    <Fact>
    Public Sub FileTypeFilterResult_NormalisesExtensions_AndMatchesAllWhenEmpty()
        Dim filter As New FileTypeFilter
        Assert.Equal({"*"}, filter.Result(True))
        Assert.Empty(filter.Result(False))

        ' "*.TXT" and ".txt" reduce to one txt entry, kept in first-seen order. Result(True) gives
        ' the "*." form, and Result(False) gives the "." form.
        filter.Filters.AddRange({"*.TXT", ".txt", "doc"})
        Assert.Equal({"*.txt", "*.doc"}, filter.Result(True))
        Assert.Equal({".txt", ".doc"}, filter.Result(False))
    End Sub

    <Fact>
    Public Sub Progress_IsClampedToAFraction()
        ' A ratio above 1 clamps to 1, a negative one to 0, and a zero total gives 0 instead of
        ' dividing by zero. 1 of 4 gives 25 for a progress bar.
        Assert.Equal(1D, New Progress(5, 2).Progress_Value)
        Assert.Equal(0D, New Progress(-1, 2).Progress_Value)
        Assert.Equal(0D, New Progress(1, 0).Progress_Value)
        Assert.Equal(1D, New Progress(1.5D).Progress_Value)
        Assert.Equal(25, New Progress(1, 4).Progress_ForProgressBar)
    End Sub

    <Fact>
    Public Sub Utilities_FormatSizesAndShortenStrings()
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' The invariant culture fixes the decimal point, so "1.5 Megs" compares as written;
        ' 1572864 is 1.5 × 1024 × 1024.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Try
            Assert.Equal("512 bytes", Utilities.GetFileSizeString(512))
            Assert.Equal("2 kB", Utilities.GetFileSizeString(2048))
            Assert.Equal("1.5 Megs", Utilities.GetFileSizeString(1572864))
            Assert.Equal("3.00 Gigs", Utilities.GetFileSizeString(3L * 1024 * 1024 * 1024))
            Assert.Equal("2.0 TeraBytes", Utilities.GetFileSizeString(2L * 1024 * 1024 * 1024 * 1024))
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
        Assert.Equal("short", Utilities.GetShortString("short", 21))
        ' The 26 letters are shortened to 21 characters: 8 from the start, " ... " (5), and 8 from
        ' the end.
        Assert.Equal("abcdefgh ... stuvwxyz", Utilities.GetShortString("abcdefghijklmnopqrstuvwxyz", 21))
        Assert.Equal("", Utilities.GetShortString(Nothing, 21))
    End Sub

End Class
