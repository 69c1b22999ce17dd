Imports TORDALOR.Web.Components.BU.Common

Public Class CommonTests

    Private ReadOnly objCommon As New Common

    <Fact>
    Public Sub CutStr_KeepsAtMostTheLength()
        ' CutStr keeps the first characters up to the length and leaves shorter text unchanged.
        Assert.Equal("abc", objCommon.CutStr("abcdef", 3))
        Assert.Equal("ab", objCommon.CutStr("ab", 3))
    End Sub

    ''' <summary>
    ''' Breaks come only after a period or a tilde. In the second case the first nine characters end
    ''' with the period, one break follows after ten b's, and the last thirteen stay on one line.
    ''' Text without these delimiters, spaces included, stays whole at any length.
    ''' </summary>
    <Theory>
    <InlineData("abcdefghijklmno", 5, "abcdefghijklmno")>
    <InlineData("aaaaaaaa.bbbbbbbbbbbbbbbbbbbbbbb", 10, "aaaaaaaa." & vbCrLf & "bbbbbbbbbb" & vbCrLf & "bbbbbbbbbbbbb")>
    <InlineData("aaaaaaaa~bbbbbbbbbbbbbbbbbbbbbbb", 10, "aaaaaaaa~" & vbCrLf & "bbbbbbbbbb" & vbCrLf & "bbbbbbbbbbbbb")>
    <InlineData("aaaaaaa aaaaaaaaaaaaaaaaaaa", 10, "aaaaaaa aaaaaaaaaaaaaaaaaaa")>
    <InlineData("あああああああああああああああああああああああああ", 10, "あああああああああああああああああああああああああ")>
    Public Sub BreakStr_BreaksAfterADelimiterOrAtTheLength(ByVal strInput As String, ByVal intLen As Integer, ByVal strExpected As String)
        Assert.Equal(strExpected, objCommon.BreakStr(strInput, intLen))
    End Sub

    <Theory>
    <InlineData("12345", True)>
    <InlineData("", True)>
    <InlineData("-1", False)>
    <InlineData("1.5", False)>
    Public Sub CheckIsNumber_AcceptsDigitsOnly(ByVal strInput As String, ByVal blnExpected As Boolean)
        ' An empty string counts as a number, while a sign or a decimal point is refused.
        Assert.Equal(blnExpected, objCommon.CheckIsNumber(strInput))
    End Sub

    <Theory>
    <InlineData("あいう", 7, "あい")>
    <InlineData("abc", 3, "abc")>
    <InlineData("aあ", 3, "a")>
    Public Sub CutStringLimitBytes_CutsOnUtf8Bytes(ByVal strInput As String, ByVal intBytes As Integer, ByVal strExpected As String)
        ' Each あ takes three UTF-8 bytes, so seven bytes keep two of them (six bytes). For aあ,
        ' three bytes keep only a, so no character is ever split.
        Assert.Equal(strExpected, objCommon.CutStringLimitBytes(strInput, intBytes))
    End Sub

    <Fact>
    Public Sub FormatDateTime_FormatsTheParts()
        Dim objFormat As New FormatDateTime
        ' The input is built with the current culture's ToString, so the methods must parse
        ' whatever form that culture gives.
        Dim strDate As String = New DateTime(2007, 3, 4, 5, 6, 7).ToString()
        Assert.Equal("2007/03/04 05:06:07", objFormat.ConvertStr(strDate))
        Assert.Equal("2007/03/04", objFormat.FormatDate(strDate))
        Assert.Equal("2007年03月04日", objFormat.FormatDateStr(strDate))
        ' FormatDateStr2 drops the leading zeros of month and day but keeps those of the hour and
        ' minute.
        Assert.Equal("2007年3月4日 05:06", objFormat.FormatDateStr2(strDate))
        Assert.Equal("05:06:07", objFormat.FormatTime(strDate))
        Assert.Equal("2007/03/02 05:06:07", objFormat.DateUpDown(strDate, -2))
        Assert.Equal("2007-03-04 05:06:07", objFormat.ConvertToTimeStampFormat("2007/03/04 05:06:07"))
    End Sub

    <Fact>
    Public Sub FormatDateTime_BadInputFallsBack()
        Dim objFormat As New FormatDateTime
        ' Unparsable input gives a date-shaped string from ConvertStr, FormatDateStr and
        ' DateUpDown (which cannot add Integer.MaxValue days). FormatDateStr2 and
        ' ConvertToTimeStampFormat give Nothing instead.
        Assert.Matches("^\d{4}/\d\d/\d\d \d\d:\d\d:\d\d$", objFormat.ConvertStr("not a date"))
        Assert.Null(objFormat.FormatDateStr2("not a date"))
        Assert.Matches("^\d{4}年\d\d月\d\d日$", objFormat.FormatDateStr("not a date"))
        Assert.Matches("^\d{4}/\d\d/\d\d \d\d:\d\d:\d\d$", objFormat.DateUpDown("2007/03/04", Integer.MaxValue))
        Assert.Null(objFormat.ConvertToTimeStampFormat(Nothing))
    End Sub

    <Theory>
    <InlineData(1, "010a")>
    <InlineData(412, "310c")>
    <InlineData(6421, "500a")>
    <InlineData(3, Nothing)>
    Public Sub Help_TakesThePageOfAnId(ByVal intPid As Integer, ByVal strExpected As String)
        ' An ID with no help page gives Nothing.
        Assert.Equal(strExpected, New Help().takeIDHelpFile(intPid))
    End Sub

End Class
