Imports System.Data.SqlClient
Imports System.Web
Imports System.Threading
Imports System.Diagnostics
Imports SD = System.Data.OleDb

Imports TORDALOR.Web.Components.DataAccess
Imports TORDALOR.Web.Components.BU.EventLogManagement

Imports TORDALOR.Web.Components.BU
Imports TORDALOR.Web.Components.BU.ConfigFileManagement
Imports TORDALOR.Web.Components.BU.DbAccessLayer
Imports TORDALOR.Web.Components.BU.TraceManagement

Imports TORDALOR.Web.Components.BU.Common
Imports TORDALOR.Web.Components.BU.AuditLogManagement
Imports TORDALOR.Web.Components.BU.Objects
Imports System.Data.OleDb

Namespace DataAccess

    Partial Public Class SPSDB2Provider
        Inherits TORDALORDataProvider

#Region "GetJobInfoBySerialNo"
        ''' <summary>
        ''' Builds and runs DB2 queries over OleDb that list JobInfo rows for one user serial
        ''' number. Optional filters narrow the list: a start-time range, up to three event IDs, and
        ''' a free-text search across many columns; one of seven sort keys orders it. All three
        ''' methods assemble the same WHERE, search and ORDER BY text by string concatenation.
        ''' GetJobInfoBySerialNoForCSV and GetJobInfoBySerialNo fill a DataSet through an
        ''' OleDbDataAdapter while holding the shared objSynchDB2 lock;
        ''' GetJobInfoBySerialNoForCSV_New passes its SQL to ExportToCSV_New to write a CSV file.
        ''' Each method traces its inputs, SQL and timing through a TraceOperator. On any exception
        ''' each writes an event-log entry with the configured connection settings and the SQL, then
        ''' returns Nothing or False.
        ''' </summary>
        Public Overrides Function GetJobInfoBySerialNoForCSV(ByVal strFromDate As String, _
                        ByVal strToDate As String, ByVal strSerialNo As String, _
                        ByVal intEventIDs() As Integer, _
                        ByVal chrSortBy As Char, ByVal chrSortAD As Char, _
                        ByVal strSearchWords As String, ByVal strCurSessionID As String) As DataSet
            ' iCount is the shared loop index for the two event-ID passes and the search-word
            ' event loop.
            Dim iCount As Integer
            ' EventCounter first counts the positive entries in intEventIDs(0..2), then counts
            ' down while the OR list is written, so the last ID written gets no trailing OR.
            Dim EventCounter As Integer = 0
            ' ds starts empty and is returned empty when the query finds no rows or the lock is
            ' not obtained; Nothing is returned only from the Catch block.
            Dim ds As New DataSet
            Dim TraceOpr As New TraceOperator

            ' Starts as "" so the Catch block can log whatever part of the SQL was built before
            ' the failure.
            Dim strSQL As String = ""
            Dim objFormatDateTime As New FormatDateTime

            Try
                'object format datatime store in table for checking.
                strFromDate = objFormatDateTime.ConvertToTimeStampFormat(strFromDate)
                ' Both bounds are converted before the IsDate checks below, so those checks test
                ' the converted text rather than the caller's input.
                strToDate = objFormatDateTime.ConvertToTimeStampFormat(strToDate)

                TraceOpr.InException = False

                '+++ Trace data
                TraceOpr.AddStartDateTime(Now)
                TraceOpr.AddMethodName("SPSDB2Provider-GetJobInfoByUserIDAndEventType()")
                TraceOpr.AddVariable("strSerialNo", strSerialNo)
                TraceOpr.AddVariable("intEventIDs", intEventIDs)
                TraceOpr.AddVariable("chrSortBy", chrSortBy)
                TraceOpr.AddVariable("chrSortAD", chrSortAD)
                '--- Trace data

                strSerialNo = Replace(strSerialNo, "'", "''")

                '+++ Create SQL query
                strSQL = "SELECT DISTINCT "
                ' EventTime is selected twice, under the aliases EvtDay and EvtTime, giving two
                ' result columns from one value; DISTINCT applies across the whole column list.
                strSQL &= "JobInfo.JobID, JobInfo.EventID, JobInfo.EventTime AS EvtDay, JobInfo.EventTime AS EvtTime, "
                strSQL &= "JobInfo.UserName, JobInfo.ComputerName, JobInfo.IPAddress, JobInfo.HostName, "
                strSQL &= "JobInfo.MACAddress, JobInfo.StartTime, JobInfo.EndTime, JobInfo.DocumentName, "
                strSQL &= "JobInfo.Pages, JobInfo.PaperName, JobInfo.PaperSize, JobInfo.Color, "
                strSQL &= "JobInfo.Duplex, JobInfo.Copies, JobInfo.PrinterName, JobInfo.PortName, "
                strSQL &= "JobInfo.Application, JobInfo.OS, JobInfo.Header, JobInfo.Footer, "
                strSQL &= "JobInfo.WaterMark, JobInfo.PagesCurrent, JobInfo.ApproverName, JobInfo.Description, "
                strSQL &= "JobInfo.SoftwareVersion, JobInfo.SettingVersion, JobInfo.LocalLog "

                ' strSerialNo had each single quote doubled just above, so the value stays inside
                ' this quoted literal. The serial number is matched exactly here, unlike the
                ' substring search further down.
                strSQL &= " FROM JobInfo, Users WHERE JobInfo.UserSerialNo = '" & strSerialNo & "'"


                '--- Create SQL query

                '+++ Create Date range
                If IsDate(strFromDate) Then
                    ' Added only when the converted value passes IsDate, so an empty or
                    ' unparseable bound leaves that side of the range open.
                    strSQL &= " AND JobInfo.StartTime >= '" & strFromDate & "'"
                End If

                If IsDate(strToDate) Then
                    ' Inclusive upper bound; with both dates valid the filter is From <= StartTime
                    ' <= To.
                    strSQL &= " AND JobInfo.StartTime <= '" & strToDate & "'"
                End If
                '--- Create Date range

                '+++ Build Event (Additional query here)
                For iCount = 0 To 2
                    ' Reads exactly indices 0 to 2, so intEventIDs must hold at least three
                    ' entries. A shorter array or Nothing throws, and the outer Catch then returns
                    ' Nothing. Zero or negative entries are skipped.
                    If intEventIDs(iCount) > 0 Then
                        EventCounter += 1
                    End If
                Next

                ' Example: for {0, 5, 7}, EventCounter is 2. Index 1 writes "JobInfo.EventID = 5
                ' OR " and the counter drops to 1; index 2 writes "JobInfo.EventID = 7" with no
                ' OR. The result is AND ( JobInfo.EventID = 5 OR JobInfo.EventID = 7 ).
                If EventCounter > 0 Then
                    strSQL &= " AND ( "
                    For iCount = 0 To 2
                        If intEventIDs(iCount) > 0 Then
                            strSQL &= " JobInfo.EventID = " & intEventIDs(iCount)
                            ' An OR is written only while more positive IDs remain after this one.
                            If EventCounter > 1 Then
                                strSQL &= " OR "

                            End If
                            EventCounter -= 1
                        End If
                    Next
                    ' With no positive IDs the block is skipped entirely, so no empty "AND ( )" is
                    ' produced.
                    strSQL &= " )"
                End If
                '--- Build Events (Additional query here)

                '+++ Begin build SQL Search
                If strSearchWords <> "" Then
                    ' GetEventIDContainSearchWord receives the search text before quote-doubling.
                    ' Each event ID it returns becomes an extra EventID match inside the search
                    ' group below.
                    Dim arrEventID As Integer() = GetEventIDContainSearchWord(strSearchWords, strCurSessionID)
                    ' Doubling quotes keeps the search text inside each '%...%' literal; this runs
                    ' after the event lookup, so that lookup sees the original text.
                    strSearchWords = Replace(strSearchWords, "'", "''")

                    ' The whole search is one parenthesized OR group ANDed to the serial, date and
                    ' event filters, so a row passes when any one listed column contains the text.
                    strSQL &= " AND ("

                    ' CAST to CHAR(11) lets numeric columns be compared with LIKE. For example, a
                    ' search of 42 matches JobID 1427 because '1427' contains '42'.
                    strSQL &= " CAST(JobInfo.JobID AS CHAR(11)) like '%" & strSearchWords & "%'"

                    ' A Nothing or empty array adds no EventID terms, leaving only the LIKE
                    ' comparisons.
                    If Not (arrEventID Is Nothing) Then
                        If arrEventID.Length > 0 Then
                            For iCount = 0 To (arrEventID.Length - 1)
                                strSQL &= " OR JobInfo.EventID = " & arrEventID(iCount)
                            Next
                        End If
                    End If
                    ' The % on both sides makes each term a substring match; any % or _ the user
                    ' typed is passed through and acts as a LIKE wildcard.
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
                    ' Pages and PagesCurrent get the same CHAR(11) cast as JobID so they can be
                    ' matched as text.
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

                    ' Closes the search group opened above; each OR term sits inside it, so none
                    ' of them can bypass the serial-number condition.
                    strSQL &= " )"

                End If
                '--- End build SQL Search

                '+++ Build SORT
                Select Case chrSortBy
                    ' chrSortBy picks the ORDER BY column by code: "1" JobID, "2" EventID, "3"
                    ' EventTime, "4" UserName, "5" DocumentName, "6" Pages, "7" PagesCurrent.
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
                    ' Any other code, including a blank char, falls back to EventTime, the same
                    ' ordering as "3".
                    Case Else
                        strSQL &= " ORDER BY JobInfo.EventTime "
                End Select

                ' Only "A" or "a" gives ascending order; every other value, blank included, gives
                ' DESC.
                If UCase(chrSortAD) = "A" Then
                    strSQL &= " ASC"
                Else
                    strSQL &= " DESC"
                End If
                '--- Build SORT

                '++++ Trace SQL String
                TraceOpr.AddVariable("strSQL", strSQL)

                '--- Trace SQL String
                Dim adpJobInfo As New OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))

                ' TryEnter waits up to TimeOutSyn for objSynchDB2, so this fill runs one at a time
                ' with other code that locks the same object. On timeout the fill is skipped and
                ' the empty ds is returned without any error.
                blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        'Get Job Information by Event Type 
                        adpJobInfo.Fill(ds)
                    Catch excp As Exception
                        ' The rethrow passes the original exception to the outer Catch for
                        ' logging; the Finally releases the lock first.
                        Throw
                    Finally
                        'Must always release the lock.
                        Monitor.Exit(objSynchDB2)
                    End Try
                End If

                ' Timing and trace export happen on the success path here and on the failure path
                ' in the Catch block.
                TraceOpr.AddEndDateTime(Now)
                TraceOpr.ExportMethodInfo()
                Return ds
            Catch ex As Exception
                TraceOpr.InException = True
                ' strErrMsg keeps the full exception text in the instance.
                strErrMsg = ex.ToString
                TraceOpr.AddVariable("Error Message", ex.ToString)

                TraceOpr.AddEndDateTime(Now)
                ' The event-log entry that follows records the configured DB address, port and
                ' user name along with the SQL built so far; the method then returns Nothing.
                TraceOpr.ExportMethodInfo()

                '+++ Write into Event Log
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, "1", _
                              "DB's IP address: " & ReadConfigFile.DBLKeyValue & _
                              ". DB's port: " & ReadConfigFile.DBPortKeyValue & _
                              ". Username: " & ReadConfigFile.DBUIDKeyValue & _
                              ". SQL: " & strSQL, _
                              "GetJobInfoBySerialNoForCSV()", EventLogEntryType.Error, 5002)
                '--- Write into Event Log

                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Export data to a CSV file
        ''' </summary>
        Public Overrides Function GetJobInfoBySerialNoForCSV_New(ByVal exportcolumnheadings As Boolean, ByVal strFileName As String, _
                        ByVal strFromDate As String, ByVal strToDate As String, ByVal strSerialNo As String, _
                        ByVal intEventIDs() As Integer, _
                        ByVal chrSortBy As Char, ByVal chrSortAD As Char, _
                        ByVal strSearchWords As String, ByVal strCurSessionID As String) As Boolean
            ' Same locals as GetJobInfoBySerialNoForCSV; here the finished SQL goes to
            ' ExportToCSV_New rather than to an OleDbDataAdapter.
            Dim iCount As Integer
            Dim EventCounter As Integer = 0
            Dim ds As New DataSet
            Dim TraceOpr As New TraceOperator

            Dim strSQL As String = ""
            Dim objFormatDateTime As New FormatDateTime

            Try
                'object format datatime store in table for checking.
                strFromDate = objFormatDateTime.ConvertToTimeStampFormat(strFromDate)
                ' Conversion precedes the IsDate checks, exactly as in the DataSet variant, so
                ' both produce the same date range.
                strToDate = objFormatDateTime.ConvertToTimeStampFormat(strToDate)

                TraceOpr.InException = False

                '+++ Trace data
                TraceOpr.AddStartDateTime(Now)
                TraceOpr.AddMethodName("SPSDB2Provider-GetJobInfoByUserIDAndEventType()")
                TraceOpr.AddVariable("strSerialNo", strSerialNo)
                TraceOpr.AddVariable("intEventIDs", intEventIDs)
                TraceOpr.AddVariable("chrSortBy", chrSortBy)
                TraceOpr.AddVariable("chrSortAD", chrSortAD)
                '--- Trace data

                strSerialNo = Replace(strSerialNo, "'", "''")

                '+++ Create SQL query
                strSQL = "SELECT DISTINCT "
                strSQL &= "JobInfo.JobID, JobInfo.EventID, JobInfo.EventTime AS EvtDay, JobInfo.EventTime AS EvtTime, "
                strSQL &= "JobInfo.UserName, JobInfo.ComputerName, JobInfo.IPAddress, JobInfo.HostName, "
                strSQL &= "JobInfo.MACAddress, JobInfo.StartTime, JobInfo.EndTime, JobInfo.DocumentName, "
                strSQL &= "JobInfo.Pages, JobInfo.PaperName, JobInfo.PaperSize, JobInfo.Color, "
                strSQL &= "JobInfo.Duplex, JobInfo.Copies, JobInfo.PrinterName, JobInfo.PortName, "
                strSQL &= "JobInfo.Application, JobInfo.OS, JobInfo.Header, JobInfo.Footer, "
                strSQL &= "JobInfo.WaterMark, JobInfo.PagesCurrent, JobInfo.ApproverName, JobInfo.Description, "
                strSQL &= "JobInfo.SoftwareVersion, JobInfo.SettingVersion, JobInfo.LocalLog "

                ' Same serial, date, event, search and sort clauses as GetJobInfoBySerialNoForCSV,
                ' so the CSV holds the same rows in the same order as that DataSet.
                strSQL &= " FROM JobInfo, Users WHERE JobInfo.UserSerialNo = '" & strSerialNo & "'"


                '--- Create SQL query

                '+++ Create Date range
                If IsDate(strFromDate) Then
                    strSQL &= " AND JobInfo.StartTime >= '" & strFromDate & "'"
                End If

                If IsDate(strToDate) Then
                    strSQL &= " AND JobInfo.StartTime <= '" & strToDate & "'"
                End If
                '--- Create Date range

                '+++ Build Event (Additional query here)
                For iCount = 0 To 2
                    ' As above, intEventIDs needs at least three entries; a short array or Nothing
                    ' ends in the Catch block and a False result.
                    If intEventIDs(iCount) > 0 Then
                        EventCounter += 1
                    End If
                Next

                ' The count-down pattern leaves OR only between IDs; with one positive ID the
                ' group is just "( JobInfo.EventID = n )".
                If EventCounter > 0 Then
                    strSQL &= " AND ( "
                    For iCount = 0 To 2
                        If intEventIDs(iCount) > 0 Then
                            strSQL &= " JobInfo.EventID = " & intEventIDs(iCount)
                            If EventCounter > 1 Then
                                strSQL &= " OR "

                            End If
                            EventCounter -= 1
                        End If
                    Next
                    strSQL &= " )"
                End If
                '--- Build Events (Additional query here)

                '+++ Begin build SQL Search
                If strSearchWords <> "" Then
                    ' Event IDs are looked up from the raw search text before its quotes are
                    ' doubled on the next line.
                    Dim arrEventID As Integer() = GetEventIDContainSearchWord(strSearchWords, strCurSessionID)
                    strSearchWords = Replace(strSearchWords, "'", "''")

                    strSQL &= " AND ("

                    ' The numeric CAST lets JobID, Pages and PagesCurrent be substring-matched
                    ' like the text columns.
                    strSQL &= " CAST(JobInfo.JobID AS CHAR(11)) like '%" & strSearchWords & "%'"

                    If Not (arrEventID Is Nothing) Then
                        If arrEventID.Length > 0 Then
                            For iCount = 0 To (arrEventID.Length - 1)
                                strSQL &= " OR JobInfo.EventID = " & arrEventID(iCount)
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
                '--- End build SQL Search

                '+++ Build SORT
                Select Case chrSortBy
                    ' Same sort codes as the DataSet variant; unknown codes sort by EventTime.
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

                ' Only "A" or "a" sorts ascending; anything else is DESC.
                If UCase(chrSortAD) = "A" Then
                    strSQL &= " ASC"
                Else
                    strSQL &= " DESC"
                End If
                '--- Build SORT

                '++++ Trace SQL String
                TraceOpr.AddVariable("strSQL", strSQL)

                ' ExportToCSV_New receives the finished SQL, the file name and the headings flag,
                ' and its Boolean becomes this method's result. This method takes no objSynchDB2
                ' lock itself.
                Dim blnExported As Boolean = ExportToCSV_New(exportcolumnheadings, strFileName, strSQL, strCurSessionID)
                ' A False export is only traced, not thrown, so the Catch below handles exceptions
                ' alone.
                If Not blnExported Then
                    TraceOpr.AddVariable("Error: ", "Error when export data to .CSV file.")
                End If

                TraceOpr.AddEndDateTime(Now)
                TraceOpr.ExportMethodInfo()
                Return blnExported
            Catch ex As Exception
                TraceOpr.InException = True
                strErrMsg = ex.ToString
                TraceOpr.AddVariable("Error Message", ex.ToString)

                TraceOpr.AddEndDateTime(Now)
                ' On an exception the event log gets the same connection settings and SQL as the
                ' DataSet variant. The caller receives False, the same value as a failed export.
                TraceOpr.ExportMethodInfo()

                '+++ Write into Event Log
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, "1", _
                              "DB's IP address: " & ReadConfigFile.DBLKeyValue & _
                              ". DB's port: " & ReadConfigFile.DBPortKeyValue & _
                              ". Username: " & ReadConfigFile.DBUIDKeyValue & _
                              ". SQL: " & strSQL, _
                              "GetJobInfoBySerialNoForCSV()", EventLogEntryType.Error, 5002)
                '--- Write into Event Log

                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns a DataSet of every JobInfo column plus the event's MessageWeb text as
        ''' EventState, using the same filters and sort as the CSV variants, or Nothing on any
        ''' exception.
        ''' </summary>
        Public Overrides Function GetJobInfoBySerialNo(ByVal strFromDate As String, _
                        ByVal strToDate As String, ByVal strSerialNo As String, _
                        ByVal intEventIDs() As Integer, _
                        ByVal chrSortBy As Char, ByVal chrSortAD As Char, _
                        ByVal strSearchWords As String, ByVal strCurSessionID As String) As DataSet
            Dim iCount As Integer
            Dim TraceOpr As New TraceOperator
            Dim strSQL As String = ""
            Dim ds As New DataSet
            ' EventCounter drives the same count-then-count-down OR list as in the methods above.
            Dim EventCounter As Integer = 0

            Dim objFormatDateTime As New FormatDateTime

            Try
                'object format datatime store in table for checking.
                strFromDate = objFormatDateTime.ConvertToTimeStampFormat(strFromDate)
                ' The dates are converted before tracing, so the trace below records the converted
                ' values rather than the caller's input.
                strToDate = objFormatDateTime.ConvertToTimeStampFormat(strToDate)

                '+++ Trace data
                TraceOpr.AddStartDateTime(Now)
                TraceOpr.InException = False
                TraceOpr.AddMethodName("SPSDB2Provider_GetJobInfoByApproverID_DS")
                TraceOpr.AddVariable("strFromDate", strFromDate)
                TraceOpr.AddVariable("strToDate", strToDate)
                TraceOpr.AddVariable("intEventIDs", intEventIDs)
                TraceOpr.AddVariable("strSerialNo", strSerialNo)
                TraceOpr.AddVariable("chrSortBy", chrSortBy)
                TraceOpr.AddVariable("chrSortAD", chrSortAD)

                '--- Trace data

                strSerialNo = Replace(strSerialNo, "'", "''")

                '+++ Create SQL query
                strSQL = "SELECT DISTINCT JobInfo.*, EventMessage.MessageWeb as EventState FROM JobInfo, EventMessage, Users WHERE" & _
                         " JobInfo.EventID = EventMessage.EventID AND JobInfo.UserSerialNo = '" & strSerialNo & "'"
                '--- Create SQL query

                '+++ Create Date range
                If IsDate(strFromDate) Then
                    ' The SQL already joins EventMessage on EventID, so a job whose EventID has no
                    ' EventMessage row is not returned. The date bound is added only when the
                    ' converted text passes IsDate.
                    strSQL &= " AND StartTime >= '" & strFromDate & "'"
                End If

                If IsDate(strToDate) Then
                    strSQL &= " AND StartTime <= '" & strToDate & "'"
                End If
                '--- Create Date range

                '+++ Build Events
                For iCount = 0 To 2
                    ' Indices 0 to 2 are read unconditionally; positive entries are counted to
                    ' size the OR list.
                    If intEventIDs(iCount) > 0 Then
                        EventCounter += 1
                    End If
                Next
                ' Example: {3, 0, 0} gives EventCounter 1 and writes AND ( JobInfo.EventID = 3 )
                ' with no OR.
                If EventCounter > 0 Then
                    strSQL &= " AND ( "
                    For iCount = 0 To 2
                        If intEventIDs(iCount) > 0 Then
                            strSQL &= " JobInfo.EventID = " & intEventIDs(iCount)
                            If EventCounter > 1 Then
                                strSQL &= " OR "

                            End If
                            EventCounter -= 1
                        End If
                    Next
                    strSQL &= " )"
                End If
                '--- Build Events


                '+++ Begin Build SQL Search+++
                If strSearchWords <> "" Then
                    ' Each event ID returned for the raw search text is ORed into the search
                    ' group; a Nothing or empty array adds none.
                    Dim arrEventID As Integer() = GetEventIDContainSearchWord(strSearchWords, strCurSessionID)
                    strSearchWords = Replace(strSearchWords, "'", "''")

                    strSQL &= " AND ("

                    ' The JobID cast allows substring matching, so a search of 7 matches job 170.
                    strSQL &= " CAST(JobInfo.JobID AS CHAR(11)) like '%" & strSearchWords & "%'"

                    If Not (arrEventID Is Nothing) Then
                        If arrEventID.Length > 0 Then
                            For iCount = 0 To (arrEventID.Length - 1)
                                strSQL &= " OR JobInfo.EventID = " & arrEventID(iCount)
                            Next
                        End If
                    End If
                    ' Each of these terms is a two-sided LIKE on the doubled-quote text inside the
                    ' single OR group, so one column containing the text is enough for a row to
                    ' pass.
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
                '--- End Build Search Words---

                '+++ Build Sort
                Select Case chrSortBy
                    ' Sort codes 1 to 7 map to the same columns as in the CSV variants.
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
                    ' Unlisted codes fall back to EventTime.
                    Case Else
                        strSQL &= " ORDER BY JobInfo.EventTime "
                End Select

                ' Only "A" or "a" gives ascending; anything else gives descending.
                If UCase(chrSortAD) = "A" Then
                    strSQL &= " ASC"
                Else
                    strSQL &= " DESC"
                End If
                '--- Build Sort

                '++++ Trace SQL String
                TraceOpr.AddVariable("strSQL", strSQL)

                ' The adapter opens through GetConnection for this session ID; the SQL is final at
                ' this point.
                Dim adpJobInfo As New OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))

                ' A TryEnter timeout skips the fill, and the empty ds is returned as if no rows
                ' matched.
                blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        'Get Job Information by Event Type 
                        adpJobInfo.Fill(ds)
                    Catch excp As Exception
                        ' Unlike the other two methods, a fill failure is logged here with the
                        ' exception message, and then again with the SQL by the outer Catch after
                        ' the rethrow.
                        EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, excp.Message, "GetJobInfoBySerialNo()", EventLogEntryType.Error, 5002)
                        ' The Finally below releases objSynchDB2 before control reaches the outer
                        ' Catch.
                        Throw
                    Finally
                        'Must always release the lock.
                        Monitor.Exit(objSynchDB2)
                    End Try
                End If

                TraceOpr.AddEndDateTime(Now)
                TraceOpr.ExportMethodInfo()

                ' ds holds one table with the JobInfo columns plus EventState.
                Return ds
            Catch ex As Exception
                TraceOpr.InException = True
                strErrMsg = ex.ToString
                TraceOpr.AddVariable("Error Message", ex.ToString)

                TraceOpr.AddEndDateTime(Now)
                ' The trace is exported with InException set; the event-log entry that follows
                ' records the connection settings and SQL, and the method returns Nothing.
                TraceOpr.ExportMethodInfo()

                '+++ Write into Event Log
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, "1", _
                              "DB's IP address: " & ReadConfigFile.DBLKeyValue & _
                              ". DB's port: " & ReadConfigFile.DBPortKeyValue & _
                              ". Username: " & ReadConfigFile.DBUIDKeyValue & _
                              ". SQL: " & strSQL, _
                              "GetJobInfoBySerialNo()", EventLogEntryType.Error, 5002)
                '--- Write into Event Log

                Return Nothing
            End Try
        End Function
#End Region

    End Class

End Namespace
