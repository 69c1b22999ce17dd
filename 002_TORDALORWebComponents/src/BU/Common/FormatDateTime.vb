' Turns date strings into fixed layouts using the Visual Basic date functions: zero-padded slash
' dates with or without time, Japanese 年月日 text, time only, a day offset, and a dash-separated
' variant. Each IsDate-based formatter calls itself once with the current time text when the input
' does not parse, so the caller gets the present moment instead of an error. Exceptions are caught
' and turned into a fixed fallback string or Nothing rather than propagating. DateUpDown reuses
' ConvertStr for its output, and no method keeps state between calls.
Imports System.Web
Imports Microsoft.VisualBasic

Namespace BU.Common
Public Class FormatDateTime
    ''' <summary>
    ''' Builds yyyy/MM/dd HH:mm:ss by reading each part with Year, Month, Day, Hour, Minute and
    ''' Second and left-padding single digits, so a month of 3 becomes "03" and an hour of 7 becomes
    ''' "07".
    ''' </summary>
    Function ConvertStr(ByVal strDate As String) As String
        Try
            Dim strYY As String
            Dim strMM As String
            Dim strDD As String
            Dim strHH As String
            Dim strM As String
            Dim strSS As String

            If IsDate(strDate) Then
                ' A year value below 2005 whose text has two digits gets "20" prefixed; a
                ' four-digit year such as 2010 fails the length check and is used as is.
                If Year(strDate) < 2005 And Year(strDate).ToString.Length = 2 Then
                    strYY = "20" & CStr(Year(strDate))
                Else
                    strYY = CStr(Year(strDate))
                End If
                If Month(strDate) < 10 Then
                    strMM = "0" & CStr(Month(strDate))
                Else
                    strMM = CStr(Month(strDate))
                End If
                If Day(strDate) < 10 Then
                    strDD = "0" & CStr(Day(strDate))
                Else
                    strDD = CStr(Day(strDate))
                End If
                If Hour(strDate) < 10 Then
                    strHH = "0" & CStr(Hour(strDate))
                Else
                    strHH = CStr(Hour(strDate))
                End If
                If Minute(strDate) < 10 Then
                    strM = "0" & CStr(Minute(strDate))
                Else
                    strM = CStr(Minute(strDate))
                End If
                If Second(strDate) < 10 Then
                    strSS = "0" & CStr(Second(strDate))
                Else
                    strSS = CStr(Second(strDate))
                End If
                ConvertStr = strYY & "/" & strMM & "/" & strDD & " " & strHH & ":" & strM & ":" & strSS
            Else
                ' Input that does not parse, such as empty text, falls back to the current time;
                ' the recursion stops after one level because CStr(Now()) parses under the same
                ' culture.
                ConvertStr = ConvertStr(CStr(Now()))
            End If
        Catch objExp As System.Exception
            ' Any exception during parsing or formatting yields a fixed timestamp string instead
            ' of propagating.
            ConvertStr = "2007/01/01 00:00:00"
        End Try

    End Function

    ''' <summary>
    ''' Uses the same padding scheme as ConvertStr but returns only yyyy/MM/dd; only the IsDate
    ''' check sees trimmed input, while the part extractors get the original text.
    ''' </summary>
    Function FormatDate(ByVal strDate As String) As String
        Try
            Dim strYY As String
            Dim strMM As String
            Dim strDD As String

            If IsDate(Trim(strDate)) Then
                If Year(strDate) < 2005 And Year(strDate).ToString.Length = 2 Then
                    strYY = "20" & CStr(Year(strDate))
                Else
                    strYY = CStr(Year(strDate))
                End If
                If Month(strDate) < 10 Then
                    strMM = "0" & CStr(Month(strDate))
                Else
                    strMM = CStr(Month(strDate))
                End If
                If Day(strDate) < 10 Then
                    strDD = "0" & CStr(Day(strDate))
                Else
                    strDD = CStr(Day(strDate))
                End If
                FormatDate = strYY & "/" & strMM & "/" & strDD
            Else
                FormatDate = FormatDate(CStr(Now()))
            End If
        Catch exp As System.Exception
            FormatDate = "2007/01/01"
        End Try

    End Function

    ''' <summary>
    ''' Produces Japanese-style date text with padded month and day, so month 3 and day 5 give
    ''' 03月05日.
    ''' </summary>
    Function FormatDateStr(ByVal strDate As String) As String
        Try
            Dim strYY As String
            Dim strMM As String
            Dim strDD As String

            If IsDate(Trim(strDate)) Then
                If Year(strDate) < 2005 And Year(strDate).ToString.Length = 2 Then
                    strYY = "20" & CStr(Year(strDate))
                Else
                    strYY = CStr(Year(strDate))
                End If
                If Month(strDate) < 10 Then
                    strMM = "0" & CStr(Month(strDate))
                Else
                    strMM = CStr(Month(strDate))
                End If
                If Day(strDate) < 10 Then
                    strDD = "0" & CStr(Day(strDate))
                Else
                    strDD = CStr(Day(strDate))
                End If
                FormatDateStr = strYY & "年" & strMM & "月" & strDD & "日"
            Else
                ' Input that is not a date returns today, and a failure a fixed date, both in the
                ' 年月日 form.
                FormatDateStr = FormatDateStr(CStr(Now()))
            End If
        Catch exp As System.Exception
            FormatDateStr = "2007年01月01日"
        End Try

    End Function


    ''' <summary>
    ''' Unlike the other formatters, this parses with DateTime.Parse and leaves month and day
    ''' unpadded, so month 3 prints as 3月; hour and minute are padded to two digits and seconds are
    ''' dropped.
    ''' </summary>
    Function FormatDateStr2(ByVal strDate As String) As String
        Try
            Dim dtValue As DateTime = DateTime.Parse(strDate)
            Dim strFormat As String = dtValue.Year.ToString & "年" & dtValue.Month.ToString & "月" & dtValue.Day.ToString & "日" & " "

            If dtValue.Hour >= 10 Then
                strFormat &= dtValue.Hour.ToString & ":"
            Else
                strFormat &= "0" & dtValue.Hour.ToString & ":"
            End If
            If dtValue.Minute >= 10 Then
                strFormat &= dtValue.Minute.ToString
            Else
                strFormat &= "0" & dtValue.Minute.ToString
            End If
            Return strFormat
        Catch objExp As System.Exception
            ' Input that cannot be parsed, or Nothing, returns Nothing here rather than falling
            ' back to the current time.
            Return Nothing
        End Try
    End Function

    Function FormatTime(ByVal strDate As String) As String
        Try
            Dim strHH As String
            Dim strM As String
            Dim strSS As String

            If IsDate(strDate) Then
                If Hour(strDate) < 10 Then
                    strHH = "0" & CStr(Hour(strDate))
                Else
                    strHH = CStr(Hour(strDate))
                End If
                If Minute(strDate) < 10 Then
                    strM = "0" & CStr(Minute(strDate))
                Else
                    strM = CStr(Minute(strDate))
                End If
                If Second(strDate) < 10 Then
                    strSS = "0" & CStr(Second(strDate))
                Else
                    strSS = CStr(Second(strDate))
                End If
                FormatTime = strHH & ":" & strM & ":" & strSS
            Else
                FormatTime = FormatTime(CStr(Now()))
            End If
        Catch exp As System.Exception
            FormatTime = "00:00:00"
        End Try

    End Function

    ''' <summary>
    ''' Shifts the date by intUD days, with negative values moving backward, and returns it in the
    ''' ConvertStr layout; the Date result is converted to a string when passed to ConvertStr.
    ''' </summary>
    Function DateUpDown(ByVal strDate As String, ByVal intUD As Integer) As String
        Try

            If IsDate(strDate) Then
                DateUpDown = ConvertStr(CDate(strDate).AddDays(intUD))
            Else
                ' Invalid input applies the offset to the current time; the outer ConvertStr
                ' reformats an already formatted string, which leaves it unchanged.
                DateUpDown = ConvertStr(DateUpDown(CStr(Now()), intUD))
            End If


        Catch objExp As System.Exception
            ' On failure, such as an offset that leaves the DateTime range, the unshifted current
            ' time is returned.
            DateUpDown = ConvertStr(CStr(Now()))
        End Try
    End Function

    ''' <summary>
    ''' Turns slash separators into dashes, so ConvertStr output becomes yyyy-MM-dd HH:mm:ss; a
    ''' Nothing argument throws inside Replace and is caught, returning Nothing.
    ''' </summary>
    Function ConvertToTimeStampFormat(ByVal strDT As String) As String
        Try
            Return strDT.Replace("/", "-")
        Catch objExp As System.Exception
            Return Nothing
        End Try

    End Function

End Class
End Namespace
