' Keeps the schedule that decides when printing limits are reset, using the LimitationReset values
' of the current system settings. CheckResetTime reports whether the stored reset date-time has
' arrived, and LimitationResetSysSetting works out the next one with GetNewDateTime and stores it
' through SysSettingOperator. LimitationResetUsers hands the per-user reset to UserOperator, and
' GetResetTimeInterval and GetLimitationPeriod report the time left and the current period. Apart
' from LimitationResetUsers, each method fetches settings afresh, logs its name, times and key
' variables through its own TraceOperator, and exports that trace in its Catch as well.
Imports System.Data.SqlClient
Imports TORDALOR.Web.Components.BU.Common
Imports TORDALOR.Web.Components.BU.TraceManagement
Imports TORDALOR.Web.Components.BU.SysSetting

Namespace BU.LimitationOfPrintingManagement

    Public Class LimitationOfPrintingOperator

        ''' <summary>
        ''' Returns True only when the stored reset date-time is set and, read by CDate in the
        ''' current culture, is at or before now; missing settings or an empty value give False.
        ''' Text CDate cannot read throws after the trace was already exported, so the Catch exports
        ''' a second trace for the same call before returning False.
        ''' </summary>
        Public Shared Function CheckResetTime(ByVal strCurSessionID As String) As Boolean
            Dim objSysSettingInfo As New SysSettingInfo()
            Dim objTraceOperator As New TraceOperator
            Try
                objTraceOperator.AddStartDateTime(Now)
                objTraceOperator.AddMethodName("LimitationOfPrintingOperator - CheckResetTime()")
                objTraceOperator.InException = False

                objSysSettingInfo = TORDALOR.Web.Components.BU.SysSetting.SysSettingOperator.GetCurrentSysSetting(strCurSessionID)
                objTraceOperator.AddVariable("strCurSessionID", "(hidden)")
                If Not objSysSettingInfo Is Nothing Then
                    Dim strDateTime As String = objSysSettingInfo.LimitationResetDateTime

                    objTraceOperator.AddVariable("strDateTime", strDateTime)
                    objTraceOperator.AddEndDateTime(Now)
                    objTraceOperator.ExportMethodInfo()

                    ' Or evaluates both sides, which does no harm because VB treats Nothing = ""
                    ' as True without throwing.
                    If strDateTime Is Nothing Or strDateTime = "" Then
                        Return False
                    End If
                    If CDate(strDateTime) <= Now() Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Catch ex As Exception
                objTraceOperator.InException = False
                objTraceOperator.AddVariable("Error Message", ex.Message)
                objTraceOperator.AddEndDateTime(Now)
                objTraceOperator.ExportMethodInfo()
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Computes the next reset from the stored type, reset date-time, reset date and interval.
        ''' It then passes the new value and the reformatted old value to SetResetDateTimeSysSetting
        ''' and returns that call's result. Missing settings skip the If, so the function ends with
        ''' its default False; a failed computation passes Nothing on as the new value.
        ''' </summary>
        Public Shared Function LimitationResetSysSetting(ByVal strCurSessionID As String) As Boolean
            Dim objSysSettingInfo As New SysSettingInfo()
            Dim objTraceOperator As New TraceOperator
            Dim objFormatDateTime As New FormatDateTime
            Try
                objTraceOperator.AddStartDateTime(Now)
                objTraceOperator.AddMethodName("LimitationOfPrintingOperator - LimitationResetSysSetting()")
                objTraceOperator.InException = False

                objSysSettingInfo = TORDALOR.Web.Components.BU.SysSetting.SysSettingOperator.GetCurrentSysSetting(strCurSessionID)
                If Not objSysSettingInfo Is Nothing Then
                    Dim intLimitationResetType As Integer = objSysSettingInfo.LimitationResetType
                    Dim strOldDateTime As String = objSysSettingInfo.LimitationResetDateTime
                    Dim strResetDate1 As String = objSysSettingInfo.LimitationResetDate1
                    Dim intResetInterval As Integer = objSysSettingInfo.LimitationResetInterval

                    objTraceOperator.AddVariable("intLimitationResetType", intLimitationResetType)
                    objTraceOperator.AddVariable("strOldDateTime", strOldDateTime)
                    objTraceOperator.AddVariable("strResetDate1", strResetDate1)
                    objTraceOperator.AddVariable("intResetInterval", intResetInterval)

                    ' GetNewDateTime parses the stored text as it is; the ConvertStr call below
                    ' changes only the copy sent to the setter.
                    Dim strNewDateTime As String = GetNewDateTime(strResetDate1, strOldDateTime, intLimitationResetType, intResetInterval)

                    objTraceOperator.AddEndDateTime(Now)
                    objTraceOperator.ExportMethodInfo()

                    strOldDateTime = objFormatDateTime.ConvertStr(strOldDateTime)
                    If BU.SysSetting.SysSettingOperator.SetResetDateTimeSysSetting(strNewDateTime, strOldDateTime, strCurSessionID) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Catch ex As Exception
                objTraceOperator.InException = False
                objTraceOperator.AddVariable("Error Message", ex.Message)
                objTraceOperator.AddEndDateTime(Now)
                objTraceOperator.ExportMethodInfo()
                Return False
            End Try
        End Function

        Public Shared Function LimitationResetUsers(ByVal strCurSessionID As String) As Boolean
            Try
                If BU.UserManagement.UserOperator.ResetUsers(strCurSessionID) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
            End Try
            ' Any exception from ResetUsers is swallowed above and also ends here as False, with
            ' no trace recorded.
            Return False
        End Function

        ''' <summary>
        ''' Steps forward from the old reset time by the interval until the result lies strictly
        ''' after now, so missed resets are skipped over rather than returned one by one. Type 1
        ''' with interval 3 and an old time 10 days ago passes 7, 4 and 1 days ago and returns the
        ''' point 2 days ahead. Each loop steps at least once, so an old time already in the future
        ''' still moves one interval later. With an interval below 1 the date does not move forward,
        ''' and a type outside 1 to 5 returns the old time reformatted.
        ''' </summary>
        Private Shared Function GetNewDateTime(ByVal strResetDate1 As String, ByVal strOldDateTime As String, ByVal intLimitationResetType As Integer, ByVal intResetInterval As Integer) As String
            Dim strNewDateTime As String = ""
            Dim dtmDateTimeTmp As Date
            Dim objFormatDateTime As New FormatDateTime
            Dim objTraceOperator As New TraceOperator
            Try
                objTraceOperator.AddStartDateTime(Now)
                objTraceOperator.AddMethodName("LimitationOfPrintingOperator - GetNewDateTime()")
                objTraceOperator.InException = False

                Dim strDayOfNewDate As String
                If Len(strResetDate1) <= 1 Then
                    strDayOfNewDate = strResetDate1
                Else
                    strDayOfNewDate = strResetDate1.Substring(strResetDate1.Length - 2, 2)
                End If

                ' Parsed in the current culture; text it cannot read ends in the Catch with a
                ' Nothing result.
                dtmDateTimeTmp = Date.Parse(strOldDateTime)

                'LimitationResetType
                '0= Not reset
                '1= Every N days
                '2= Every N weeks
                '3= Every date of every N months
                '4= Last days of every N months
                '5= Specific daty of every N years
                Select Case intLimitationResetType
                    'Every N days
                    Case 1
                        Do
                            dtmDateTimeTmp = dtmDateTimeTmp.AddDays(intResetInterval)
                        Loop Until dtmDateTimeTmp > Now()
                        'Every N Weeks
                    Case 2
                        Do
                            dtmDateTimeTmp = dtmDateTimeTmp.AddDays(7 * intResetInterval)
                        Loop Until dtmDateTimeTmp > Now()
                        'Every N months
                    Case 3
                        Do
                            ' AddMonths already clamps to the target month's length; the round
                            ' trip through ToString and back to Date drops any fraction of a
                            ' second.
                            dtmDateTimeTmp = CType(dtmDateTimeTmp.AddMonths(intResetInterval).ToString, Date)
                            ' Here strResetDate1 must be a whole day number. The date moves to
                            ' that day when the month has it and to the month's last day
                            ' otherwise, so a reset day of 31 gives the 30th in a 30-day month and
                            ' the 31st again in the next 31-day month.
                            If CInt(strResetDate1) <= System.DateTime.DaysInMonth(dtmDateTimeTmp.Year, dtmDateTimeTmp.Month) Then
                                dtmDateTimeTmp = dtmDateTimeTmp.AddDays(CDbl(strResetDate1) - dtmDateTimeTmp.Day)
                            Else
                                dtmDateTimeTmp = dtmDateTimeTmp.AddDays(System.DateTime.DaysInMonth(dtmDateTimeTmp.Year, dtmDateTimeTmp.Month) - dtmDateTimeTmp.Day)
                            End If
                        Loop Until dtmDateTimeTmp > Now()
                        'Last days of N months
                    Case 4
                        Dim intDaysOfMonth As Integer
                        Do
                            ' Always moves to the month's last day after stepping: from the last
                            ' day of a 30-day month, one month on lands on the 30th of a 31-day
                            ' month and is pushed to the 31st.
                            dtmDateTimeTmp = CType(dtmDateTimeTmp.AddMonths(intResetInterval).ToString, Date)
                            intDaysOfMonth = System.DateTime.DaysInMonth(dtmDateTimeTmp.Year, dtmDateTimeTmp.Month)
                            dtmDateTimeTmp = dtmDateTimeTmp.AddDays(intDaysOfMonth - dtmDateTimeTmp.Day)
                        Loop Until dtmDateTimeTmp > Now()
                        'Specific date of every N years
                    Case 5
                        ' Only the last two characters of strResetDate1 are read as the day, so
                        ' the value needs at least two characters or Substring throws; the month
                        ' comes from the old reset time, advanced by whole years.
                        Dim intDateOfNewDate As Integer = strResetDate1.Substring(strResetDate1.Length - 2, 2)
                        Do
                            dtmDateTimeTmp = CType(dtmDateTimeTmp.AddYears(intResetInterval).ToString, Date)
                            ' The day is changed only when it differs and fits the month, so a
                            ' day-29 target in a 28-day month keeps the day AddYears produced.
                            If intDateOfNewDate <> dtmDateTimeTmp.Day And intDateOfNewDate <= System.DateTime.DaysInMonth(dtmDateTimeTmp.Year, dtmDateTimeTmp.Month) Then
                                dtmDateTimeTmp = dtmDateTimeTmp.AddDays(intDateOfNewDate - dtmDateTimeTmp.Day)
                            End If
                        Loop Until dtmDateTimeTmp > Now()
                End Select
                strNewDateTime = objFormatDateTime.ConvertStr(dtmDateTimeTmp.ToString)

                objTraceOperator.AddVariable("strResult", strNewDateTime)
                objTraceOperator.AddEndDateTime(Now)
                objTraceOperator.ExportMethodInfo()

                Return strNewDateTime
            Catch ex As Exception
                objTraceOperator.InException = False
                objTraceOperator.AddVariable("Error Message", ex.Message)
                objTraceOperator.AddEndDateTime(Now)
                objTraceOperator.ExportMethodInfo()
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Milliseconds until the next reset, capped at Integer.MaxValue, which is 2,147,483,647 ms
        ''' or about 24.8 days, and at Integer.MinValue. The result is negative once the reset time
        ''' has passed. Missing
        ''' settings or any exception give the default 0.
        ''' </summary>
        Public Shared Function GetResetTimeInterval(ByVal strCurSessionID As String) As Integer
            Dim objSysSettingInfo As SysSettingInfo
            Dim objTraceOperator As New TraceOperator
            Try
                objTraceOperator.AddStartDateTime(Now)
                objTraceOperator.AddMethodName("LimitationOfPrintingOperator - GetResetTimeInterval()")
                objTraceOperator.InException = False

                objSysSettingInfo = TORDALOR.Web.Components.BU.SysSetting.SysSettingOperator.GetCurrentSysSetting(strCurSessionID)

                objTraceOperator.AddEndDateTime(Now)
                objTraceOperator.ExportMethodInfo()
                If Not objSysSettingInfo Is Nothing Then
                    Dim strNewDateTime As String = objSysSettingInfo.LimitationResetDateTime
                    Dim objTimeInterval As TimeSpan = Date.Parse(strNewDateTime).Subtract(Now)
                    If objTimeInterval.TotalMilliseconds > Integer.MaxValue Then
                        Return Integer.MaxValue
                    ElseIf objTimeInterval.TotalMilliseconds < Integer.MinValue Then
                        Return Integer.MinValue
                    Else
                        ' The Double is converted implicitly to Integer, rounding to the nearest
                        ' millisecond; a reset 90 minutes ahead gives 5,400,000.
                        Return objTimeInterval.TotalMilliseconds
                    End If
                End If
            Catch ex As Exception
                objTraceOperator.InException = False
                objTraceOperator.AddVariable("Error Message", ex.Message)
                objTraceOperator.AddEndDateTime(Now)
                objTraceOperator.ExportMethodInfo()
            End Try
        End Function

        ''' <summary>
        ''' Builds "last date-new date" from LimitationResetLastDate and LimitationResetDateTime,
        ''' each passed through FormatDateStr2. An empty new date gives an empty string, and missing
        ''' settings throw inside the Try, so the result is Nothing.
        ''' </summary>
        Public Shared Function GetLimitationPeriod(ByVal strCurSessionID As String) As String
            Dim objFormatDateTime As New FormatDateTime
            Dim objSysSettingInfo As SysSettingInfo
            Dim objTraceOperator As New TraceOperator
            Dim strResult As String = ""
            Dim strTime As String = ""
            Try
                objTraceOperator.AddStartDateTime(Now)
                objTraceOperator.AddMethodName("LimitationOfPrintingOperator - GetLimitationPeriod()")
                objTraceOperator.InException = False

                objSysSettingInfo = TORDALOR.Web.Components.BU.SysSetting.SysSettingOperator.GetCurrentSysSetting(strCurSessionID)
                Dim strNewDateTime As String = objSysSettingInfo.LimitationResetDateTime
                Dim strResetDate1 As String = objSysSettingInfo.LimitationResetDate1
                Dim intResetInterval As Integer = objSysSettingInfo.LimitationResetInterval
                strTime = objSysSettingInfo.LimitationResetTime
                Dim strLastDate As String = objSysSettingInfo.LimitationResetLastDate
                If Not strNewDateTime Is Nothing AndAlso strNewDateTime.Length <> 0 Then
                    strResult = strResult & objFormatDateTime.FormatDateStr2(strLastDate) & "-" & objFormatDateTime.FormatDateStr2(strNewDateTime)
                End If
                objTraceOperator.AddVariable("strResult", strResult)
                objTraceOperator.AddEndDateTime(Now)
                objTraceOperator.ExportMethodInfo()
                Return strResult
            Catch ex As Exception
                objTraceOperator.InException = False
                objTraceOperator.AddVariable("Error Message", ex.Message)
                objTraceOperator.AddEndDateTime(Now)
                objTraceOperator.ExportMethodInfo()
                Return Nothing
            End Try
        End Function

    End Class

End Namespace
