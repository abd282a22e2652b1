Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

' VB6 Format styles and z0string rules, through the library's own callers.
Public Class FoundationTests

    <Fact>
    Public Sub DatesFormatThroughZ0date()
        Dim lcls_date As New z0date
        ' The third argument adds months and the fourth days: two days after 20240228 pass 29
        ' February to reach 20240301, and one month after 20241231 crosses into 2025.
        Assert.Equal("20240301", lcls_date.addDate("20240228", 0, 0, 2))
        Assert.Equal("20250131", lcls_date.addDate("20241231", 0, 1, 0))
        ' Both eight digits and a slashed date are accepted; 20190430 is still H31 and 20190501 is
        ' R01.
        Assert.Equal("R01.05.01", lcls_date.Seireki8toWareki("20190501"))
        Assert.Equal("H07.03.15", lcls_date.Seireki8toWareki("1995/03/15"))
        Assert.Equal("H31.04.30", lcls_date.Seireki8toWareki("20190430"))
    End Sub

    <Fact>
    Public Sub DateArithmeticAndEras()
        Dim lcls_date As New z0date
        ' diffDate counts days, 366 across leap year 2024; diffTime gives signed seconds, 3661 for
        ' 10:00:00 to 11:01:01; 23:59 to the second midnight after is 1 + 1440 = 1441 minutes.
        Assert.Equal(366, lcls_date.diffDate("20240101", "20250101"))
        Assert.Equal(3661, lcls_date.diffTime("100000", "110101"))
        Assert.Equal(-3661, lcls_date.diffTime("110101", "100000"))
        Assert.Equal(1441, lcls_date.diffDatetimeMinute("202401012359", "202401030000"))
        Assert.Equal("19950315", lcls_date.WarekitoSeireki8("H07.03.15"))
        Assert.Equal("20240501", lcls_date.WarekitoSeireki8("R06.05.01"))
        Assert.True(lcls_date.isSeiDate("2024", "2", "29"))
        Assert.False(lcls_date.isSeiDate("2023", "2", "29"))
        Assert.False(lcls_date.isTime("24", "00"))
    End Sub

    <Fact>
    Public Sub ProcParamsRoundTrip()
        Dim lcls_proc As New z0procUtils
        Dim lstr_params() As String = Nothing
        lcls_proc.getParams(lcls_proc.addParam(lcls_proc.addParam("", "a"), ""), lstr_params)
        Assert.Equal({"a", ""}, lstr_params)
    End Sub

    <Fact>
    Public Sub FormTitleShowsTimeOnTwentyFourHourClock()
        Using lobj_form As New Form
            Dim lcls_form As New z0form
            lobj_form.Text = "Title"
            lcls_form.thisObject = lobj_form
            lcls_form.setChanged(True)
            ' The stamp is 14 digits, yyyyMMddHHmmss; matching its hour against Now.Hour proves a
            ' 24-hour clock, and the caption repeats the same moment with slashes and colons.
            Dim lstr_time As String = lcls_form.getLastUpdateTime()
            Assert.Matches("^\d{14}$", lstr_time)
            Assert.Equal(Now.Hour, CInt(lstr_time.Substring(8, 2)))
            Assert.Equal("Title  - " & Format(DateTime.ParseExact(lstr_time, "yyyyMMddHHmmss", Nothing), "yyyy/MM/dd HH:mm:ss") & " (*)", lobj_form.Text)
        End Using
    End Sub

    <Fact>
    Public Sub FormatStylesTheRuleFilesGive()
        Assert.Equal("2024/05/01", VB6.Format("20240501", "@@@@/@@/@@"))
        Assert.Equal("1,234,567.50", VB6.Format("1234567.5", "#,###,##0.00"))
        Assert.Equal("0024", VB6.Format("24", "0000"))
        Assert.Equal("abc", VB6.Format("abc", "00"))
        Assert.Equal("", VB6.Format("", "00"))
        ' hh gives the 24-hour hour and nn the minutes, so 1:05:09 PM prints as 13:05:09.
        Assert.Equal("2024/05/01 13:05:09", VB6.Format(#5/1/2024 1:05:09 PM#, "yyyy/mm/dd hh:nn:ss"))
    End Sub

    <Fact>
    Public Sub StringBytesFollowShiftJis()
        Dim lcls_str As New z0string
        ' length counts Shift-JIS bytes, two per kana and one per ASCII letter, so あいAb is 2+2+1+1
        ' = 6.
        Assert.Equal(6, lcls_str.length("あいA" & "b"))
        ' Cutting at 3 bytes keeps only whole characters: あい needs 4, so only あ fits.
        Assert.Equal("あ", lcls_str.leftValue("あい", 3))
        Assert.Equal("いA", lcls_str.midValue("あいAb", 3, 3))
        Dim llng_count As Integer
        Dim lstr_lines() As String
        ' Each line wraps at 4 bytes: あいう splits into あい and う, and abcde into abcd and e, four
        ' lines in all.
        lcls_str.getMultiline("あいう" & vbCrLf & "abcde", 4, llng_count, lstr_lines)
        Assert.Equal(New String() {"あい", "う", "abcd", "e"}, lstr_lines)
        Assert.Equal(4, llng_count)
    End Sub

    <Fact>
    Public Sub ParamsJoinAndSplitAsTheDatabaseReadsThem()
        Dim lcls_str As New z0string
        Dim lstr_param As String = lcls_str.addParam("a")
        lstr_param = lcls_str.addParam(lstr_param, "")
        lstr_param = lcls_str.addParam(lstr_param, "c'd")
        Dim lstr_values() As String
        ' The last character of the joined string is dropped before splitting on Chr(8); the empty
        ' middle value and the quote in c'd come back unchanged.
        lcls_str.split_Renamed(Left(lstr_param, Len(lstr_param) - 1), Chr(8), lstr_values)
        Assert.Equal(New String() {"a", "", "c'd"}, lstr_values)
        Dim lstr_text As String = "1,234"
        ' replace_Renamed returns the new text and leaves the variable it was given as it was.
        Assert.Equal("1234", lcls_str.replace_Renamed(lstr_text, ",", ""))
        Assert.Equal("1234", lstr_text)
        ' The value is wrapped in double quotes, its quote is doubled and its line break is
        ' dropped.
        Assert.Equal("""a""""b""", lcls_str.getCsvString("a""" & vbCrLf & "b", ""))
    End Sub

    <Fact>
    Public Sub RoundingModes()
        Dim lcls_str As New z0string
        ' round lifts 1.005 to 1.01, truncate cuts 1.009 to 1.00, and roundup moves -1.001 away
        ' from zero to -1.01.
        Assert.Equal(1.01, lcls_str.roundValue(1.005, 2, "round"))
        Assert.Equal(1.0, lcls_str.roundValue(1.009, 2, "truncate"))
        Assert.Equal(-1.01, lcls_str.roundValue(-1.001, 2, "roundup"))
    End Sub

End Class
