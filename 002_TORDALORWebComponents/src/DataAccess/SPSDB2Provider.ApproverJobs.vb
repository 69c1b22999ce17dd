Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO
Imports System.Math
Imports TORDALOR.Web.Components.BU.ConfigFileManagement
Imports TORDALOR.Web.Components.BU.ErrorHandlingManagement
Imports TORDALOR.Web.Components.BU.Common
Imports TORDALOR.Web.Components.BU.EventLogManagement
Imports TORDALOR.Web.Components.BU.TraceManagement

Namespace DataAccess
    Partial Public Class SPSDB2Provider
        Inherits TORDALORDataProvider


#Region "Jobs by approver serial number"

        '20091010
        Public Overrides Function GetJobInfoByAppSerialNoForCSV_New(ByVal exportcolumnheadings As Boolean, ByVal strFileName As String, ByVal strFromDate As String, ByVal strToDate As String, ByVal strApproverSerialNo As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As Boolean
            ' Builds DB2 queries for print jobs linked to one serial number, either as the job's
            ' own user or as its approver. It then either writes the rows to a CSV file or returns
            ' them in a DataSet. All three methods follow the same path: normalise the date
            ' bounds, record inputs on a TraceOperator, double the quotes in the serial number,
            ' then append clauses for the date range, up to three event IDs and an optional
            ' free-text search, and end with an ORDER BY picked by a one-character code. The
            ' DataSet methods hold the class-level lock objSynchDB2 while filling. On failure each
            ' method sets strErrMsg, writes an event-log entry and returns False or Nothing.
            Dim objTraceOperator As New TORDALOR.Web.Components.BU.TraceManagement.TraceOperator

            Dim strSQL As String = ""
            Dim intCounterOfEventIDSelected As Integer = 0

            Dim intEventIDSearched() As Integer

            Dim objFormatDateTime As TORDALOR.Web.Components.BU.Common.FormatDateTime = New TORDALOR.Web.Components.BU.Common.FormatDateTime

            Try
                '***
                'Check the strFromDate, strToDate to get the right format which can be used in building SQL string
                '***
                strFromDate = objFormatDateTime.ConvertToTimeStampFormat(strFromDate)
                strToDate = objFormatDateTime.ConvertToTimeStampFormat(strToDate)

                ' Tracing starts after the date conversion, so the logged dates are the converted
                ' strings, while the serial number is logged before its quotes are doubled; the
                ' event-ID array is recorded under the label strEventState.
                With objTraceOperator
                    .AddStartDateTime(Now())
                    .InException = False
                    .AddMethodName("SPSDB2Provider - GetJobInfoByAppSerialNoForCSV_New")

                    .AddVariable("strFromDate", strFromDate)
                    .AddVariable("strToDate", strToDate)
                    .AddVariable("strEventState", intEventIDs)
                    .AddVariable("strApproverSerialNo", strApproverSerialNo)
                    .AddVariable("chrSortBy", chrSortBy)
                    .AddVariable("chrSortAD", chrSortAD)

                End With

                ' Doubling each single quote keeps the value inside its SQL literal, so a serial
                ' such as AB'1 becomes AB''1; this has to run after the trace calls above and
                ' before the value is concatenated below.
                strApproverSerialNo = Replace(strApproverSerialNo, "'", "''")

                strSQL = "SELECT DISTINCT "

                ' The column list is explicit here, unlike the DataSet methods, so the CSV gets a
                ' fixed column order; EvtDay and EvtTime both come from the same JobInfo.EventTime
                ' value.
                strSQL &= "JobInfo.JobID, JobInfo.EventID, JobInfo.EventTime AS EvtDay, JobInfo.EventTime AS EvtTime, "
                strSQL &= "JobInfo.UserName, JobInfo.ComputerName, JobInfo.IPAddress, JobInfo.HostName, "
                strSQL &= "JobInfo.MACAddress, JobInfo.StartTime, JobInfo.EndTime, JobInfo.DocumentName, "
                strSQL &= "JobInfo.Pages, JobInfo.PaperName, JobInfo.PaperSize, JobInfo.Color, "
                strSQL &= "JobInfo.Duplex, JobInfo.Copies, JobInfo.PrinterName, JobInfo.PortName, "
                strSQL &= "JobInfo.Application, JobInfo.OS, JobInfo.Header, JobInfo.Footer, "
                strSQL &= "JobInfo.WaterMark, JobInfo.PagesCurrent, JobInfo.ApproverName, JobInfo.Description, "
                strSQL &= "JobInfo.SoftwareVersion, JobInfo.SettingVersion, JobInfo.LocalLog "
                ' Users is listed with no join condition, so a job matched by UserSerialNo pairs
                ' with every Users row, and SELECT DISTINCT is what collapses those repeats into
                ' one row per job.
                strSQL &= " FROM JobInfo, Users WHERE"

                ' The second branch matches jobs whose ApproverName equals the UserName of the
                ' Users row that holds the given serial number.
                strSQL &= " (JobInfo.UserSerialNo = '" & strApproverSerialNo & "' OR (JobInfo.ApproverName = Users.UserName AND Users.SerialNo = '" & strApproverSerialNo & "'))"

                ' IsDate decides whether a bound is applied: if the converted string is empty or
                ' not a recognisable date, that side of the range stays open. Both bounds are
                ' inclusive and compare StartTime.
                If IsDate(strFromDate) Then
                    strSQL &= " AND JobInfo.StartTime >= '" & strFromDate & "'"
                End If

                If IsDate(strToDate) Then
                    strSQL &= " AND JobInfo.StartTime <= '" & strToDate & "'"
                End If

                '**
                'Check how many items have been selected
                For intCounter As Integer = 0 To 2 '20080401
                    ' intEventIDs must hold at least three entries, because indexes 0 to 2 are
                    ' read; a shorter array or Nothing throws, and the Catch below turns that into
                    ' a False result. Only values above zero count as selected.
                    If intEventIDs(intCounter) > 0 Then intCounterOfEventIDSelected = intCounterOfEventIDSelected + 1
                Next

                'Check event IDs
                If intCounterOfEventIDSelected > 0 Then
                    ' The counter decides where OR goes. For intEventIDs = {5, 0, 7} the count is
                    ' 2: index 0 appends EventID = 5 followed by OR and drops the count to 1, and
                    ' index 2 appends EventID = 7 with no OR, giving AND ( EventID = 5 OR EventID
                    ' = 7 ).
                    strSQL &= " AND ( "
                    For intCounter As Integer = 0 To 2 '20080401
                        If intEventIDs(intCounter) > 0 Then
                            strSQL &= " JobInfo.EventID = " & intEventIDs(intCounter)
                            If intCounterOfEventIDSelected > 1 Then
                                strSQL &= " OR "
                            End If
                            intCounterOfEventIDSelected = intCounterOfEventIDSelected - 1
                        End If
                    Next
                    strSQL &= " )"
                End If

                ' An empty search string skips this block. Otherwise every term below sits in one
                ' parenthesised OR group, so the search combines with the earlier filters by AND.
                If strSearchWords <> "" Then
                    '20080629
                    'Get all eventIDs that their messages contain this search words
                    intEventIDSearched = GetEventIDContainSearchWord(strSearchWords, strCurSessionID)
                    ' GetEventIDContainSearchWord receives the words as typed; the quote doubling
                    ' here only affects the copy embedded in this SQL.
                    strSearchWords = Replace(strSearchWords, "'", "''")
                    strSQL &= " AND ("
                    ' Numeric columns are cast to CHAR(11) so that LIKE can do a substring match
                    ' on their text form.
                    strSQL &= " CAST(JobInfo.JobID AS CHAR(11)) like '%" & strSearchWords & "%'"

                    ' Event IDs whose messages contain the words become EventID equality terms, so
                    ' a word that appears only in an event's message text still finds the job.
                    ' Nothing is added when the lookup returns Nothing or an empty array.
                    If Not intEventIDSearched Is Nothing Then
                        If intEventIDSearched.Length > 0 Then
                            For intCounter As Integer = 0 To intEventIDSearched.Length - 1
                                strSQL &= " OR JobInfo.EventID = " & intEventIDSearched(intCounter)
                            Next
                        End If
                    End If

                    strSQL &= " OR JobInfo.UserSerialNo like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.UserName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.ComputerName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.IPAddress like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.Hostname like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.MACAddress like '%" & strSearchWords & "%'"
                    ' Timestamp columns are also tested with LIKE against their text form, which
                    ' lets a partial date or time string match.
                    strSQL &= " OR JobInfo.StartTime like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.EventTime like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.EndTime like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.DocumentName like '%" & strSearchWords & "%'"
                    strSQL &= " OR CAST(JobInfo.Pages AS CHAR(11)) like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.PaperName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.PaperSize like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.PrinterName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.PortName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.Application like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.OS like '%" & strSearchWords & "%'"
                    strSQL &= " OR CAST(JobInfo.PagesCurrent AS CHAR(11)) like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.ApproverName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.SoftwareVersion like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.SettingVersion like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.Description like '%" & strSearchWords & "%'"
                    strSQL &= " )"
                End If

                ' Codes 1 to 7 pick the sort column; any other character falls back to EventTime.
                Select Case chrSortBy

                    Case "1"
                        strSQL &= " ORDER BY JobInfo.JobID "
                    Case "2"
                        strSQL &= " ORDER BY JobInfo.EventID "
                    Case "3"
                        strSQL &= " ORDER BY JobInfo.EventTime "
                    Case "4"
                        strSQL &= " ORDER BY JobInfo.UserName "
                    Case "5"
                        strSQL &= " ORDER BY JobInfo.DocumentName "
                    Case "6"
                        strSQL &= " ORDER BY JobInfo.Pages "
                    Case "7"
                        strSQL &= " ORDER BY JobInfo.PagesCurrent "
                    Case Else
                        strSQL &= " ORDER BY JobInfo.EventTime "
                End Select

                ' Only A, in either case, sorts ascending; every other value, including D, sorts
                ' descending.
                If UCase(chrSortAD) = "A" Then
                    strSQL &= " ASC"
                Else
                    strSQL &= " DESC"
                End If

                ' The finished SQL is traced before it runs, so a failing query can be read back
                ' from the trace as well as from the event log.
                objTraceOperator.AddVariable("strSQL", strSQL)

                ' ExportToCSV_New receives the SQL text, the file name, the heading flag and the
                ' session ID. Its Boolean result is returned unchanged, and a False result is also
                ' noted in the trace.
                Dim blnExported As Boolean = ExportToCSV_New(exportcolumnheadings, strFileName, strSQL, strCurSessionID)
                If Not blnExported Then
                    objTraceOperator.AddVariable("Error: ", "Error when export data to .CSV file.")
                End If

                ' End time and export are written on the success path here and again in the Catch,
                ' so each call produces one complete trace record.
                objTraceOperator.AddEndDateTime(Now())
                objTraceOperator.ExportMethodInfo()

                Return blnExported
            Catch ex As Exception
                ' Any exception from the date conversion onward lands here. The full text goes to
                ' strErrMsg, a field shared by the class, and the event-log entry carries the
                ' database address, port and user ID from the config file plus the SQL built so
                ' far, which may be partial.
                objTraceOperator.InException = True
                strErrMsg = ex.ToString

                With objTraceOperator
                    .AddVariable("Error Message", ex.ToString)
                    .AddEndDateTime(Now())
                    .ExportMethodInfo()
                End With
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & TORDALOR.Web.Components.BU.ConfigFileManagement.ReadConfigFile.DBLKeyValue & ". DB's port: " & TORDALOR.Web.Components.BU.ConfigFileManagement.ReadConfigFile.DBPortKeyValue & ". Username: " & TORDALOR.Web.Components.BU.ConfigFileManagement.ReadConfigFile.DBUIDKeyValue & ". SQL: " & strSQL, "GetJobInfoByAppSerialNoForCSV_New()", EventLogEntryType.Error, 5002)

                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns the same owner-or-approver job set as a DataSet with every JobInfo column plus
        ''' EventMessage.MessageWeb as EventState. Because EventMessage is joined on EventID, a job
        ''' whose EventID has no EventMessage row is left out.
        ''' </summary>
        Public Overrides Function GetJobInfoByAppSerialNo(ByVal strFromDate As String, ByVal strToDate As String, ByVal strAppSerialNo As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As DataSet
            Dim objTraceOperator As New TraceOperator()
            Dim intCounterOfEventIDSelected As Integer = 0
            Dim strSQL As String = ""
            Dim intEventIDSearched() As Integer
            Dim objFormatDateTime As New TORDALOR.Web.Components.BU.Common.FormatDateTime

            Try
                '***
                'Check the strFromDate, strToDate to get the right format which can be used in building SQL string
                '***
                strFromDate = objFormatDateTime.ConvertToTimeStampFormat(strFromDate)
                strToDate = objFormatDateTime.ConvertToTimeStampFormat(strToDate)

                With objTraceOperator
                    .AddStartDateTime(Now())
                    .InException = False
                    .AddMethodName("SPSDB2Provider_GetJobInfoByAdmin")

                    .AddVariable("strFromDate", strFromDate)
                    .AddVariable("strToDate", strToDate)
                    .AddVariable("strAppSerialNo", strAppSerialNo)
                    .AddVariable("intEventIDs", intEventIDs)
                    .AddVariable("chrSortBy", chrSortBy)
                    .AddVariable("chrSortAD", chrSortAD)

                End With

                ' Quotes are doubled for the same reason as in the CSV method, after the trace and
                ' before concatenation.
                strAppSerialNo = Replace(strAppSerialNo, "'", "''")

                ' In the UserSerialNo branch, Users again has no join condition, so DISTINCT over
                ' all selected columns is what removes the repeated rows.
                strSQL = "SELECT DISTINCT JobInfo.*, EventMessage.MessageWeb as EventState FROM JobInfo, EventMessage, Users WHERE JobInfo.EventID = EventMessage.EventID"

                strSQL &= " AND (JobInfo.UserSerialNo = '" & strAppSerialNo & "' OR (JobInfo.ApproverName = Users.UserName AND Users.SerialNo = '" & strAppSerialNo & "'))" '20080401

                If IsDate(strFromDate) Then
                    strSQL &= " AND JobInfo.StartTime >= '" & strFromDate & "'"
                End If

                If IsDate(strToDate) Then
                    strSQL &= " AND JobInfo.StartTime <= '" & strToDate & "'"
                End If

                '**
                'Check how many items have been selected
                For intCounter As Integer = 0 To 2 '20080401
                    ' Same precondition as the CSV method: at least three entries, and only values
                    ' above zero count.
                    If intEventIDs(intCounter) > 0 Then intCounterOfEventIDSelected += 1
                Next

                'Check event IDs
                If intCounterOfEventIDSelected > 0 Then
                    ' With intEventIDs = {0, 3, 0} the count is 1, so the single term EventID = 3
                    ' is appended without an OR, giving AND ( EventID = 3 ).
                    strSQL &= " AND ( "

                    For intCounter As Integer = 0 To 2 '20080401
                        If intEventIDs(intCounter) > 0 Then
                            strSQL &= " JobInfo.EventID = " & intEventIDs(intCounter)

                            If intCounterOfEventIDSelected > 1 Then
                                strSQL &= " OR "
                            End If

                            intCounterOfEventIDSelected -= 1
                        End If
                    Next

                    strSQL &= " )"
                End If

                ' The search group matches the CSV method term for term, including the event IDs
                ' found by message text.
                If strSearchWords <> "" Then
                    '20080629
                    'Get all eventIDs that their messages contain this search words
                    intEventIDSearched = GetEventIDContainSearchWord(strSearchWords, strCurSessionID)
                    strSearchWords = Replace(strSearchWords, "'", "''")
                    strSQL &= " AND ("
                    strSQL &= " CAST(JobInfo.JobID AS CHAR(11)) like '%" & strSearchWords & "%'"

                    If Not intEventIDSearched Is Nothing Then
                        If intEventIDSearched.Length > 0 Then
                            For intCounter As Integer = 0 To intEventIDSearched.Length - 1
                                strSQL &= " OR JobInfo.EventID = " & intEventIDSearched(intCounter)
                            Next
                        End If
                    End If

                    strSQL &= " OR JobInfo.UserSerialNo like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.UserName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.ComputerName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.IPAddress like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.Hostname like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.MACAddress like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.StartTime like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.EventTime like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.EndTime like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.DocumentName like '%" & strSearchWords & "%'"
                    strSQL &= " OR CAST(JobInfo.Pages AS CHAR(11)) like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.PaperName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.PaperSize like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.PrinterName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.PortName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.Application like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.OS like '%" & strSearchWords & "%'"
                    strSQL &= " OR CAST(JobInfo.PagesCurrent AS CHAR(11)) like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.ApproverName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.SoftwareVersion like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.SettingVersion like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.Description like '%" & strSearchWords & "%'"
                    strSQL &= " )"

                End If

                ' Sort codes are the same as in the CSV export, with EventTime as the fallback.
                Select Case chrSortBy

                    Case "1"
                        strSQL &= " ORDER BY JobInfo.JobID "
                    Case "2"
                        strSQL &= " ORDER BY JobInfo.EventID "
                    Case "3"
                        strSQL &= " ORDER BY JobInfo.EventTime "
                    Case "4"
                        strSQL &= " ORDER BY JobInfo.UserName "
                    Case "5"
                        strSQL &= " ORDER BY JobInfo.DocumentName "
                    Case "6"
                        strSQL &= " ORDER BY JobInfo.Pages "
                    Case "7"
                        strSQL &= " ORDER BY JobInfo.PagesCurrent "
                    Case Else
                        strSQL &= " ORDER BY JobInfo.EventTime "
                End Select

                If UCase(chrSortAD) = "A" Then
                    strSQL &= " ASC"
                Else
                    strSQL &= " DESC"
                End If

                objTraceOperator.AddVariable("strSQL", strSQL)

                Dim myData As New DataSet
                ' The adapter uses the connection that GetConnection returns for the session and
                ' keeps the default command timeout. The _New variant sets intCommandTimeout
                ' instead.
                Dim myDataAdapter As New OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))

                ' Try to acquire the object
                blnEnteredOK = Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                ' The fill runs under objSynchDB2, a lock shared with GetJobInfoByAppSerialNo_New,
                ' so their fills through this lock run one at a time; the Finally releases it
                ' whether or not Fill throws.
                Try
                    myDataAdapter.Fill(myData)
                Catch ex As Exception
                    ' The inner handler logs only the message and rethrows, so the outer Catch
                    ' still logs the SQL and returns Nothing; a failed fill therefore writes two
                    ' event-log entries.
                    EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, ex.Message, "GetJobInfoByAppSerialNo()", EventLogEntryType.Error, 5002)
                    Throw
                Finally
                    Threading.Monitor.Exit(objSynchDB2)
                End Try

                objTraceOperator.AddEndDateTime(Now())
                objTraceOperator.ExportMethodInfo()

                ' The DataSet holds one table with the filled rows; an empty table means the query
                ' matched nothing.
                Return myData
            Catch ex As Exception
                objTraceOperator.InException = True
                strErrMsg = ex.ToString

                With objTraceOperator
                    .AddVariable("Error Message", ex.ToString)
                    .AddEndDateTime(Now())
                    .ExportMethodInfo()
                End With
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & TORDALOR.Web.Components.BU.ConfigFileManagement.ReadConfigFile.DBLKeyValue & ". DB's port: " & TORDALOR.Web.Components.BU.ConfigFileManagement.ReadConfigFile.DBPortKeyValue & ". Username: " & TORDALOR.Web.Components.BU.ConfigFileManagement.ReadConfigFile.DBUIDKeyValue & ". SQL: " & strSQL, "GetJobInfoByAppSerialNo()", EventLogEntryType.Error, 5002)
                ' Nothing, rather than an empty DataSet, tells the caller the query failed, and
                ' strErrMsg holds the details.
                Return Nothing
            End Try
        End Function


        '20100915
        Public Overrides Function GetJobInfoByAppSerialNo_New(ByVal strFromDate As String, ByVal strToDate As String, ByVal strAppSerialNo As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String, ByVal lngTop As Long) As DataSet
            ' Works like GetJobInfoByAppSerialNo, with these differences: approver matches are
            ' limited to users assigned to this approver, sorting falls back to StartTime, at most
            ' lngTop rows are returned, and intCommandTimeout is applied.
            Dim objTraceOperator As New TraceOperator()
            Dim intCounterOfEventIDSelected As Integer = 0
            Dim strSQL As String = ""
            Dim intEventIDSearched() As Integer
            Dim objFormatDateTime As New TORDALOR.Web.Components.BU.Common.FormatDateTime

            Try
                '***
                'Check the strFromDate, strToDate to get the right format which can be used in building SQL string
                '***
                strFromDate = objFormatDateTime.ConvertToTimeStampFormat(strFromDate)
                strToDate = objFormatDateTime.ConvertToTimeStampFormat(strToDate)

                With objTraceOperator
                    .AddStartDateTime(Now())
                    .InException = False
                    .AddMethodName("SPSDB2Provider - GetJobInfoByAppSerialNo_New")

                    .AddVariable("strFromDate", strFromDate)
                    .AddVariable("strToDate", strToDate)
                    .AddVariable("strAppSerialNo", strAppSerialNo)
                    .AddVariable("intEventIDs", intEventIDs)
                    .AddVariable("chrSortBy", chrSortBy)
                    .AddVariable("chrSortAD", chrSortAD)

                End With

                ' Quotes are doubled after tracing and before the value is embedded twice below.
                strAppSerialNo = Replace(strAppSerialNo, "'", "''")

                strSQL = "SELECT DISTINCT JobInfo.*, EventMessage.MessageWeb as EventState FROM JobInfo, EventMessage, Users Users1, Users Users2 WHERE JobInfo.EventID = EventMessage.EventID"

                ' Two copies of Users separate the cases. In the first branch the job's
                ' UserSerialNo is the given serial and both copies are pinned to that user's row,
                ' which prevents cross-join repeats; a job whose owner has no Users row is not
                ' returned.
                strSQL &= " AND ((JobInfo.UserSerialNo = '" & strAppSerialNo & "' AND JobInfo.UserSerialNo = Users1.SerialNo AND Users1.SerialNo = Users2.SerialNo)"
                ' In the second branch Users1 is the approver (its SerialNo is the given serial
                ' and its UserName equals ApproverName) and Users2 is the job's owner, whose
                ' ApproverSerialNo must point at Users1. A job that names this approver but whose
                ' owner is assigned to someone else is excluded.
                strSQL &= " OR (JobInfo.UserSerialNo = Users2.SerialNo AND JobInfo.ApproverName = Users1.UserName AND Users1.SerialNo = '"
                ' The literal continues across the previous line; the closing double parenthesis
                ' ends both the branch and the whole owner-or-approver group.
                strSQL = strSQL & strAppSerialNo & "' AND Users2.ApproverSerialNo = Users1.SerialNo))"

                If IsDate(strFromDate) Then
                    strSQL &= " AND JobInfo.StartTime >= '" & strFromDate & "'"
                End If

                If IsDate(strToDate) Then
                    strSQL &= " AND JobInfo.StartTime <= '" & strToDate & "'"
                End If

                '**
                'Check how many items have been selected
                For intCounter As Integer = 0 To 2 '20080401
                    ' At least three entries are required here too; a shorter array throws and the
                    ' method returns Nothing.
                    If intEventIDs(intCounter) > 0 Then intCounterOfEventIDSelected += 1
                Next

                'Check event IDs
                If intCounterOfEventIDSelected > 0 Then
                    ' The OR placement works as in the other methods: {5, 0, 7} yields EventID = 5
                    ' OR EventID = 7.
                    strSQL &= " AND ( "

                    For intCounter As Integer = 0 To 2 '20080401
                        If intEventIDs(intCounter) > 0 Then
                            strSQL &= " JobInfo.EventID = " & intEventIDs(intCounter)

                            If intCounterOfEventIDSelected > 1 Then
                                strSQL &= " OR "
                            End If

                            intCounterOfEventIDSelected -= 1
                        End If
                    Next

                    strSQL &= " )"
                End If

                If strSearchWords <> "" Then
                    '20080629
                    'Get all eventIDs that their messages contain this search words
                    intEventIDSearched = GetEventIDContainSearchWord(strSearchWords, strCurSessionID)
                    ' The lookup gets the raw words; only the SQL copy is escaped.
                    strSearchWords = Replace(strSearchWords, "'", "''")
                    strSQL &= " AND ("
                    strSQL &= " CAST(JobInfo.JobID AS CHAR(11)) like '%" & strSearchWords & "%'"

                    If Not intEventIDSearched Is Nothing Then
                        If intEventIDSearched.Length > 0 Then
                            For intCounter As Integer = 0 To intEventIDSearched.Length - 1
                                strSQL &= " OR JobInfo.EventID = " & intEventIDSearched(intCounter)
                            Next
                        End If
                    End If

                    strSQL &= " OR JobInfo.UserSerialNo like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.UserName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.ComputerName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.IPAddress like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.Hostname like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.MACAddress like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.StartTime like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.EventTime like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.EndTime like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.DocumentName like '%" & strSearchWords & "%'"
                    strSQL &= " OR CAST(JobInfo.Pages AS CHAR(11)) like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.PaperName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.PaperSize like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.PrinterName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.PortName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.Application like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.OS like '%" & strSearchWords & "%'"
                    strSQL &= " OR CAST(JobInfo.PagesCurrent AS CHAR(11)) like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.ApproverName like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.SoftwareVersion like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.SettingVersion like '%" & strSearchWords & "%'"
                    strSQL &= " OR JobInfo.Description like '%" & strSearchWords & "%'"
                    strSQL &= " )"

                End If

                ' Code 3 and the fallback sort by StartTime here rather than EventTime, which
                ' matches the column the date bounds filter on.
                Select Case chrSortBy

                    Case "1"
                        strSQL &= " ORDER BY JobInfo.JobID "
                    Case "2"
                        strSQL &= " ORDER BY JobInfo.EventID "
                    Case "3"
                        strSQL &= " ORDER BY JobInfo.StartTime "
                    Case "4"
                        strSQL &= " ORDER BY JobInfo.UserName "
                    Case "5"
                        strSQL &= " ORDER BY JobInfo.DocumentName "
                    Case "6"
                        strSQL &= " ORDER BY JobInfo.Pages "
                    Case "7"
                        strSQL &= " ORDER BY JobInfo.PagesCurrent "
                    Case Else
                        strSQL &= " ORDER BY JobInfo.StartTime "
                End Select

                If UCase(chrSortAD) = "A" Then
                    strSQL &= " ASC"
                Else
                    strSQL &= " DESC"
                End If

                ' FETCH FIRST keeps only the first lngTop rows of the sorted, distinct result, so
                ' it must come after ORDER BY. With an unknown sort code and any direction other
                ' than A, this returns the lngTop jobs with the latest StartTime.
                strSQL &= " FETCH FIRST " & lngTop & " ROWS ONLY "

                objTraceOperator.AddVariable("strSQL", strSQL)

                Dim myData As New DataSet
                Dim myDataAdapter As New OleDbDataAdapter
                ' An explicit OleDbCommand is built so that intCommandTimeout can be set before
                ' the adapter uses it as its SelectCommand.
                Dim myOleCom As OleDbCommand = New OleDbCommand(strSQL, GetConnection(strCurSessionID))
                '****Set the Command Time Out
                myOleCom.CommandTimeout = intCommandTimeout
                myDataAdapter.SelectCommand = myOleCom

                ' Try to acquire the object
                blnEnteredOK = Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                ' If the lock is not obtained within TimeOutSyn, the fill is skipped and the
                ' DataSet created above is returned with no table at all, whereas a query with no
                ' matching rows yields an empty table; no error is logged in that case.
                If blnEnteredOK Then
                    Try
                        myDataAdapter.Fill(myData)
                    Catch ex As Exception
                        ' The message is logged and the exception rethrown, so the outer Catch
                        ' also logs the full SQL and returns Nothing.
                        EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, ex.Message, "GetJobInfoByAppSerialNo()", EventLogEntryType.Error, 5002)
                        Throw
                    Finally
                        ' The lock is released only inside the If, so Exit runs only after
                        ' TryEnter has succeeded.
                        Threading.Monitor.Exit(objSynchDB2)
                    End Try
                End If

                objTraceOperator.AddEndDateTime(Now())
                objTraceOperator.ExportMethodInfo()

                Return myData
            Catch ex As Exception
                objTraceOperator.InException = True
                ' strErrMsg receives the full exception text for the caller to read after a
                ' Nothing result.
                strErrMsg = ex.ToString

                With objTraceOperator
                    .AddVariable("Error Message", ex.ToString)
                    .AddEndDateTime(Now())
                    .ExportMethodInfo()
                End With
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & TORDALOR.Web.Components.BU.ConfigFileManagement.ReadConfigFile.DBLKeyValue & ". DB's port: " & TORDALOR.Web.Components.BU.ConfigFileManagement.ReadConfigFile.DBPortKeyValue & ". Username: " & TORDALOR.Web.Components.BU.ConfigFileManagement.ReadConfigFile.DBUIDKeyValue & ". SQL: " & strSQL, "GetJobInfoByAppSerialNo_New()", EventLogEntryType.Error, 5002)
                ' Nothing marks failure; an empty DataSet instead means either no matching rows or
                ' that the lock was not obtained.
                Return Nothing
            End Try
        End Function

#End Region

    End Class
End Namespace
