''' <summary>Rules of the shared library that the pages rest on and that need no database.</summary>
Public Class LibraryRuleTests

    <Fact>
    Public Sub CodeItemStringShowsCodeShowOrCodeBeforeTextOnlyWhenAsked()
        ' The code and the text are joined with the separator only when the flag is True; the
        ' two-argument form gives the text alone.
        Dim item As New CodeItemString("North", "01", "", True, " ")
        Assert.Equal("01 North", item.ToString)
        ' Once set, CodeShow takes the code's place in the output, and Clone keeps it.
        item.CodeShow = "A"
        Assert.Equal("A North", item.ToString)
        Assert.Equal("A North", item.Clone().ToString)
        Assert.Equal("North", New CodeItemString("North", "01").ToString)
    End Sub

    <Fact>
    Public Sub CodeItemIntegerPadsCodeToPlace()
        ' Code 7 is padded to three digits, giving "007".
        Assert.Equal("007 A", New CodeItemInteger("A", 7, True, " ", 3).ToString)
        Assert.Equal("A", New CodeItemInteger("A", 7).ToString)
    End Sub

    <Fact>
    Public Sub FormatValueSplitsEightDigitDatesAndFormatsWesternDates()
        Dim fmt As New FormatValue
        Assert.Equal("2019/05/01", fmt.IntDateSprit(20190501))
        Assert.Equal("1868/09/08", fmt.IntDateSprit("18680908"))
        ' A negative number gives an empty string rather than a date.
        Assert.Equal(String.Empty, fmt.IntDateSprit(-1))
        Assert.Equal("20190501", fmt.ToGG(New Date(2019, 5, 1), FormatValue.GGDATE_NUMBER))
        Assert.Equal("2019/05/01", fmt.ToGG("2019/5/1"))
        Assert.False(fmt.TryParseDate("abc", New Date))
    End Sub

    <Fact>
    Public Sub ElectionsOfOneDaySortByIDEvenWhenOneIsUnset()
        ' The second election has no ID set and holds Integer.MinValue, so it sorts first.
        Dim elections As ElectionData() = {New ElectionData With {.ExecuteDay = #10/27/2024#, .ID = 2}, New ElectionData With {.ExecuteDay = #10/27/2024#}}
        Array.Sort(elections)
        Assert.Equal({Integer.MinValue, 2}, elections.Select(Function(e) e.ID).ToArray())
    End Sub

    <Fact>
    Public Sub FormatValueParsesNumbersStrictly()
        Dim fmt As New FormatValue
        Dim value As Integer = 5
        ' "1,000" is rejected and value stays 5; surrounding spaces and a sign are accepted.
        Assert.False(fmt.TryParseInteger("1,000", value))
        Assert.Equal(5, value)
        Assert.True(fmt.TryParseInteger(" -12 ", value))
        Assert.Equal(-12, value)
        Assert.Throws(Of ExceptionCommon)(Function() fmt.ParseInteger("x"))
    End Sub

End Class
