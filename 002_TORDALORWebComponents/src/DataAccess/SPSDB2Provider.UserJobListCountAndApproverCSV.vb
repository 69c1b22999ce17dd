' Runs three DB2 queries over the JobInfo table through OLE DB: a top-N job list and its matching
' row count for one user serial number, and an unlimited export of jobs for an approver. Each
' method converts the date range with FormatDateTime and then appends filters in the same order:
' date bounds, up to three event IDs, and an optional free-text search. As it goes, each method
' collects a value for every "?" placeholder in lstParams. Because OLE DB binds parameters by
' position, that list's order must match the order the placeholders appear in the SQL. The list
' and export methods fill a DataSet only while holding the shared objSynchDB2 lock, while the
' count method opens its own connection and reads one value. Failures are traced, written to the
' event log with the SQL text, and returned as Nothing or 0.
Imports TORDALOR.Web.Components.BU.ConfigFileManagement
Imports TORDALOR.Web.Components.BU.EventLogManagement
Imports TORDALOR.Web.Components.BU.TraceManagement
Imports System.Data.OleDb
Imports System.Threading

Namespace DataAccess
    Partial Public Class SPSDB2Provider
        Inherits TORDALORDataProvider

#Region "Jobs by serial number: limited list and count"
        ''' <summary>
        ''' Returns JobInfo rows plus EventMessage.MessageWeb as EventState for jobs whose
        ''' UserSerialNo equals strSerialNo, capped at lngTop rows after sorting. intEventIDs must
        ''' hold at least three elements, because indexes 0 to 2 are read unconditionally; a shorter
        ''' array throws inside the outer Try and the method returns Nothing. A failed Fill or an
        ''' untaken lock instead yields the DataSet created here.
        ''' </summary>
        Public Overrides Function GetJobInfoBySerialNo_New(ByVal strFromDate As String, ByVal strToDate As String, ByVal strSerialNo As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String, ByVal lngTop As Long) As DataSet
            Dim objTraceManager As New TraceOperator
            Dim strSQL As String = ""
            Dim dsJobInfo As DataSet = New DataSet
            Dim intIndex As Integer
            Dim intEventIDsContainSearchWord() As Integer
            Dim intCounterOfEventIDSelected As Integer = 0
            Dim objFormatDateTime As New BU.Common.FormatDateTime
            Dim lstParams As New List(Of String)
            Try
                ' Only a converted value that IsDate accepts becomes a bound below; any other
                ' result, such as an empty string, simply drops that side of the range.
                strFromDate = objFormatDateTime.ConvertToTimeStampFormat(strFromDate)
                strToDate = objFormatDateTime.ConvertToTimeStampFormat(strToDate)
                ' The trace is exported on both the success path and the Catch path, so every call
                ' that reaches the Try leaves a trace record.
                objTraceManager.AddStartDateTime(Now())
                objTraceManager.InException = False
                objTraceManager.AddMethodName("SPSDB2Provider_GetJobInfoByApproverID_DS")
                objTraceManager.AddVariable("strFromDate", strFromDate)
                objTraceManager.AddVariable("strToDate", strToDate)
                objTraceManager.AddVariable("intEventIDs", intEventIDs)
                objTraceManager.AddVariable("strSerialNo", strSerialNo)
                objTraceManager.AddVariable("chrSortBy", chrSortBy)
                objTraceManager.AddVariable("chrSortAD", chrSortAD)

                ' DISTINCT removes repeats the three-table join could produce, and the inner joins
                ' mean a job appears only if its EventID has an EventMessage row and its serial
                ' number has a Users row.
                strSQL = "SELECT DISTINCT JobInfo.*, EventMessage.MessageWeb as EventState FROM JobInfo, EventMessage, Users WHERE"
                strSQL &= " JobInfo.EventID = EventMessage.EventID AND JobInfo.UserSerialNo = ?"
                ' This is the first bound value, matching the first "?"; every later Add must
                ' follow the position at which its placeholder is appended.
                lstParams.Add(strSerialNo)
                strSQL &= " AND JobInfo.UserSerialNo = Users.SerialNo "

                If IsDate(strFromDate) Then
                    ' The dates are written into the SQL as quoted literals rather than
                    ' placeholders, so they add nothing to lstParams and do not shift parameter
                    ' positions.
                    strSQL &= " AND StartTime >= '" & strFromDate & "'"
                End If
                If IsDate(strToDate) Then
                    strSQL &= " AND StartTime <= '" & strToDate & "'"
                End If

                ' A slot holding zero or a negative number counts as unselected; when all three
                ' are unselected, no event filter is added and every event passes.
                For intIndex = 0 To 2
                    If intEventIDs(intIndex) > 0 Then
                        intCounterOfEventIDSelected = intCounterOfEventIDSelected + 1
                    End If
                Next

                If intCounterOfEventIDSelected > 0 Then
                    strSQL &= " AND ( "
                    For intIndex = 0 To 2
                        If intEventIDs(intIndex) > 0 Then
                            strSQL &= " JobInfo.EventID = " & intEventIDs(intIndex)
                            ' intCounterOfEventIDSelected counts down as terms are written, so OR goes
                            ' between terms and never after the last one. For intEventIDs = {0, 4, 9}
                            ' the clause is " AND (  JobInfo.EventID = 4 OR  JobInfo.EventID = 9 )".
                            If intCounterOfEventIDSelected > 1 Then
                                strSQL &= " OR "
                            End If
                            intCounterOfEventIDSelected = intCounterOfEventIDSelected - 1
                        End If
                    Next
                    strSQL &= " )"
                End If
                ' One pattern is bound to every LIKE placeholder, so a search for abc becomes
                ' %abc% and matches that text anywhere in any of the listed columns. An empty
                ' search string skips the whole group.
                If Not (strSearchWords = "") Then
                    Dim strLikeValue As String = "%" & strSearchWords & "%"
                    ' Event IDs returned here are ORed in as literal numbers with no placeholder.
                    ' A Nothing or empty result adds no event terms but keeps the column tests.
                    intEventIDsContainSearchWord = GetEventIDContainSearchWord(strSearchWords, strCurSessionID)
                    strSQL &= " AND ("
                    ' Numeric columns are cast to CHAR(11) so LIKE can compare them as text. The
                    ' group opens with this test so every later term can begin with OR.
                    strSQL &= " CAST(JobInfo.JobID AS CHAR(11)) like ?"
                    lstParams.Add(strLikeValue)
                    If Not (intEventIDsContainSearchWord Is Nothing) Then
                        If intEventIDsContainSearchWord.Length > 0 Then
                            For intIndex = 0 To intEventIDsContainSearchWord.Length - 1
                                strSQL &= " OR JobInfo.EventID = " & intEventIDsContainSearchWord(intIndex)
                            Next
                        End If
                    End If
                    ' With a search, this group adds 23 placeholders, so lstParams ends with 24
                    ' entries counting the serial number.
                    strSQL &= " OR JobInfo.UserSerialNo like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.UserName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.ComputerName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.IPAddress like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.Hostname like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.MACAddress like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.StartTime like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.EventTime like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.EndTime like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.DocumentName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR CAST(JobInfo.Pages AS CHAR(11)) like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.PaperName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.PaperSize like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.PrinterName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.PortName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.Application like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.OS like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR CAST(JobInfo.PagesCurrent AS CHAR(11)) like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.ApproverName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.SoftwareVersion like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.SettingVersion like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.Description like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " )"
                End If

                ' Values 1 to 7 pick a sort column; any other character falls back to StartTime,
                ' the same as 3.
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
                ' UCase lets a lowercase a count as ascending; every other value, including blank,
                ' sorts descending. For example, chrSortBy 5 with chrSortAD a gives ORDER BY
                ' JobInfo.DocumentName ASC.
                If UCase(chrSortAD) = "A" Then
                    strSQL &= " ASC"
                Else
                    strSQL &= " DESC"
                End If

                ' FETCH FIRST applies after ORDER BY, so lngTop 50 returns the first 50 rows of
                ' the sorted result.
                strSQL = strSQL & " FETCH FIRST " & lngTop & " ROWS ONLY "
                ' The complete statement is traced before it runs, so the trace shows the exact
                ' SQL even when execution fails.
                objTraceManager.AddVariable("strSQL", strSQL)

                Dim cnn As New OleDbConnection(ConnString)
                cnn.Open()
                Dim objDataAdapter As New OleDb.OleDbDataAdapter
                ' The command runs on the connection GetConnection returns for strCurSessionID,
                ' with the class-wide intCommandTimeout.
                Dim cmd As OleDbCommand = New OleDbCommand(strSQL, GetConnection(strCurSessionID))
                cmd.CommandTimeout = intCommandTimeout
                ' If(strParam, "") binds an empty string when a value is Nothing, such as a
                ' Nothing strSerialNo. Each parameter is named "?" because OLE DB places them by
                ' position, not by name.
                For Each strParam As String In lstParams
                    cmd.Parameters.AddWithValue("?", If(strParam, ""))
                Next
                objDataAdapter.SelectCommand = cmd
                ' TryEnter waits up to TimeOutSyn for objSynchDB2. If it times out, Fill is
                ' skipped and the method returns the empty DataSet without writing to the event
                ' log.
                blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        ' A Fill error is logged with its message only and then absorbed, so the
                        ' caller still receives the DataSet rather than Nothing.
                        objDataAdapter.Fill(dsJobInfo)
                    Catch ex As Exception
                        EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, ex.Message, "GetJobInfoBySerialNo()", EventLogEntryType.Error, 5002)
                    Finally
                        ' This Finally is reached only after TryEnter succeeded, so the lock is
                        ' always held here; calling Exit without holding it would throw
                        ' SynchronizationLockException.
                        Monitor.Exit(objSynchDB2)
                    End Try
                End If
                cnn.Close()
                objTraceManager.AddEndDateTime(Now())
                objTraceManager.ExportMethodInfo()
                Return dsJobInfo
            Catch ex As Exception
                objTraceManager.InException = True
                ' strErrMsg is not local; it keeps the full exception text for code that reads it
                ' after this method returns Nothing.
                strErrMsg = ex.ToString
                objTraceManager.AddVariable("Error Message", ex.ToString)
                objTraceManager.AddEndDateTime(Now())
                objTraceManager.ExportMethodInfo()
                ' The event-log entry carries the database address, port and user name from
                ' ReadConfigFile plus the SQL built so far, while the exception text goes to the
                ' trace.
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". SQL: " & strSQL, "GetJobInfoBySerialNo()", EventLogEntryType.Error, 5002)
                ' Nothing is what tells callers the query failed, as distinct from an empty
                ' DataSet.
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Counts the jobs that GetJobInfoBySerialNo_New filters for, using the same WHERE steps
        ''' but no DISTINCT, ORDER BY or row limit; chrSortBy and chrSortAD are only traced. Keep
        ''' its filter steps in line with that method so the count describes the same filters as the
        ''' list. Returns 0 both when nothing matches and on failure.
        ''' </summary>
        Public Overrides Function CountJobInfoBySerialNo(ByVal strFromDate As String, ByVal strToDate As String, ByVal strSerialNo As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As Long
            Dim objTraceManager As New TraceOperator
            Dim strSQL As String = ""
            Dim intIndex As Integer
            Dim intEventIDsContainSearchWord() As Integer
            Dim intCounterOfEventIDSelected As Integer = 0
            Dim lngCountJobInfo As Long = 0
            Dim objFormatDateTime As New BU.Common.FormatDateTime
            Dim lstParams As New List(Of String)
            Try
                strFromDate = objFormatDateTime.ConvertToTimeStampFormat(strFromDate)
                strToDate = objFormatDateTime.ConvertToTimeStampFormat(strToDate)

                objTraceManager.AddStartDateTime(Now())
                objTraceManager.InException = False
                objTraceManager.AddMethodName("SPSDB2Provider_GetJobInfoByApproverID_DS")
                objTraceManager.AddVariable("strFromDate", strFromDate)
                objTraceManager.AddVariable("strToDate", strToDate)
                objTraceManager.AddVariable("intEventIDs", intEventIDs)
                objTraceManager.AddVariable("strSerialNo", strSerialNo)
                objTraceManager.AddVariable("chrSortBy", chrSortBy)
                objTraceManager.AddVariable("chrSortAD", chrSortAD)

                ' The alias CountJobInfo is the name the reader looks up below.
                strSQL = "SELECT COUNT(*) AS CountJobInfo FROM JobInfo, EventMessage, Users WHERE"
                strSQL &= " JobInfo.EventID = EventMessage.EventID AND JobInfo.UserSerialNo = ?"
                lstParams.Add(strSerialNo)
                strSQL &= " AND JobInfo.UserSerialNo = Users.SerialNo "

                If IsDate(strFromDate) Then
                    strSQL &= " AND StartTime >= '" & strFromDate & "'"
                End If
                If IsDate(strToDate) Then
                    strSQL &= " AND StartTime <= '" & strToDate & "'"
                End If

                ' The same rule applies as in the list method: slots 0 to 2 must exist, and only
                ' positive values add an EventID test.
                For intIndex = 0 To 2
                    If intEventIDs(intIndex) > 0 Then
                        intCounterOfEventIDSelected = intCounterOfEventIDSelected + 1
                    End If
                Next

                If intCounterOfEventIDSelected > 0 Then
                    strSQL &= " AND ( "
                    For intIndex = 0 To 2
                        If intEventIDs(intIndex) > 0 Then
                            strSQL &= " JobInfo.EventID = " & intEventIDs(intIndex)
                            If intCounterOfEventIDSelected > 1 Then
                                strSQL &= " OR "
                            End If
                            intCounterOfEventIDSelected = intCounterOfEventIDSelected - 1
                        End If
                    Next
                    strSQL &= " )"
                End If
                ' The search group is identical to the list method's, with 23 placeholders, giving
                ' 24 bound values when a search is present.
                If Not (strSearchWords = "") Then
                    Dim strLikeValue As String = "%" & strSearchWords & "%"
                    intEventIDsContainSearchWord = GetEventIDContainSearchWord(strSearchWords, strCurSessionID)
                    strSQL &= " AND ("
                    strSQL &= " CAST(JobInfo.JobID AS CHAR(11)) like ?"
                    lstParams.Add(strLikeValue)
                    If Not (intEventIDsContainSearchWord Is Nothing) Then
                        If intEventIDsContainSearchWord.Length > 0 Then
                            For intIndex = 0 To intEventIDsContainSearchWord.Length - 1
                                strSQL &= " OR JobInfo.EventID = " & intEventIDsContainSearchWord(intIndex)
                            Next
                        End If
                    End If
                    strSQL &= " OR JobInfo.UserSerialNo like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.UserName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.ComputerName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.IPAddress like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.Hostname like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.MACAddress like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.StartTime like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.EventTime like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.EndTime like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.DocumentName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR CAST(JobInfo.Pages AS CHAR(11)) like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.PaperName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.PaperSize like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.PrinterName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.PortName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.Application like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.OS like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR CAST(JobInfo.PagesCurrent AS CHAR(11)) like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.ApproverName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.SoftwareVersion like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.SettingVersion like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.Description like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " )"
                End If
                objTraceManager.AddVariable("strSQL", strSQL)

                ' Unlike the list and export methods, this one uses its own connection from
                ' ConnString and does not take objSynchDB2.
                Dim cnn As New OleDbConnection(ConnString)
                Dim cmd As OleDbCommand = New OleDbCommand(strSQL, cnn)
                cmd.CommandTimeout = intCommandTimeout
                For Each strParam As String In lstParams
                    cmd.Parameters.AddWithValue("?", If(strParam, ""))
                Next
                ' Open is outside the inner Try, so a connection failure reaches the outer Catch
                ' and is logged with the database settings and SQL.
                cnn.Open()
                Dim objReader As OleDbDataReader
                Try
                    objReader = cmd.ExecuteReader
                    ' An empty result leaves the count at 0; a query or read error is logged and
                    ' also yields 0.
                    If objReader.Read Then
                        ' CLng converts the COUNT value to Long, whatever numeric type the
                        ' provider returns for it.
                        lngCountJobInfo = CLng(objReader("CountJobInfo"))
                    End If
                Catch ex As Exception
                    ' Only the exception message is logged here, without the SQL; the count keeps
                    ' its starting value.
                    EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, ex.Message, "GetJobInfoBySerialNo()", EventLogEntryType.Error, 5002)
                Finally
                    ' The connection is closed whether or not the read succeeded.
                    cnn.Close()
                End Try

                objTraceManager.AddEndDateTime(Now())
                objTraceManager.ExportMethodInfo()
                Return lngCountJobInfo
            Catch ex As Exception
                objTraceManager.InException = True
                strErrMsg = ex.ToString
                objTraceManager.AddVariable("Error Message", ex.ToString)
                objTraceManager.AddEndDateTime(Now())
                objTraceManager.ExportMethodInfo()
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". SQL: " & strSQL, "GetJobInfoBySerialNo()", EventLogEntryType.Error, 5002)
                ' strErrMsg holds the error text, because the return value alone cannot separate a
                ' failure from a true count of zero.
                Return 0
            End Try
        End Function
#End Region

#Region "Export approver's information to CSV"
        ''' <summary>
        ''' Returns an export of job columns for rows where strApproverSerialNo is either the job's
        ''' own user serial number or the serial number of the user named as approver. It has no row
        ''' limit. Unlike the list method, a Fill error is rethrown and leads to Nothing, while a
        ''' lock timeout yields an empty DataSet.
        ''' </summary>
        Public Overrides Function GetJobInfoByAppSerialNoForCSV(ByVal strFromDate As String, ByVal strToDate As String, ByVal strApproverSerialNo As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As DataSet
            Dim objTraceManager As New TraceOperator
            Dim strSQL As String = ""
            Dim dsJobInfo As DataSet
            Dim intIndex As Integer
            Dim intEventIDsContainSearchWord() As Integer
            Dim intCounterOfEventIDSelected As Integer = 0
            Dim objFormatDateTime As New BU.Common.FormatDateTime
            Dim lstParams As New List(Of String)
            Try
                strFromDate = objFormatDateTime.ConvertToTimeStampFormat(strFromDate)
                strToDate = objFormatDateTime.ConvertToTimeStampFormat(strToDate)

                objTraceManager.AddStartDateTime(Now())
                objTraceManager.InException = False
                objTraceManager.AddMethodName("SPSDB2Provider_GetJobInfoByApproverIDForCSV")
                objTraceManager.AddVariable("strFromDate", strFromDate)
                objTraceManager.AddVariable("strToDate", strToDate)
                objTraceManager.AddVariable("strEventState", intEventIDs)
                objTraceManager.AddVariable("strApproverSerialNo", strApproverSerialNo)
                objTraceManager.AddVariable("chrSortBy", chrSortBy)
                objTraceManager.AddVariable("chrSortAD", chrSortAD)

                strSQL = "SELECT DISTINCT "
                ' EventTime is selected twice, under EvtDay and EvtTime, so each row carries two
                ' identical copies of that value.
                strSQL &= "JobInfo.JobID, JobInfo.EventID, JobInfo.EventTime AS EvtDay, JobInfo.EventTime AS EvtTime, "
                strSQL &= "JobInfo.UserName, JobInfo.ComputerName, JobInfo.IPAddress, JobInfo.HostName, "
                strSQL &= "JobInfo.MACAddress, JobInfo.StartTime, JobInfo.EndTime, JobInfo.DocumentName, "
                strSQL &= "JobInfo.Pages, JobInfo.PaperName, JobInfo.PaperSize, JobInfo.Color, "
                strSQL &= "JobInfo.Duplex, JobInfo.Copies, JobInfo.PrinterName, JobInfo.PortName, "
                strSQL &= "JobInfo.Application, JobInfo.OS, JobInfo.Header, JobInfo.Footer, "
                strSQL &= "JobInfo.WaterMark, JobInfo.PagesCurrent, JobInfo.ApproverName, JobInfo.Description, "
                strSQL &= "JobInfo.SoftwareVersion, JobInfo.SettingVersion, JobInfo.LocalLog "
                ' EventMessage is not joined, so the rows have no EventState column and jobs need
                ' no matching EventMessage row.
                strSQL &= " FROM JobInfo, Users WHERE"
                ' When the first condition holds, every Users row satisfies the WHERE, so one job
                ' repeats once per user; DISTINCT collapses these repeats. If Users is empty, no
                ' rows come back at all.
                strSQL &= " (JobInfo.UserSerialNo = ? OR (JobInfo.ApproverName = Users.UserName AND Users.SerialNo = ?))"
                ' The same serial number fills both placeholders, in the order they appear in the
                ' condition above.
                lstParams.Add(strApproverSerialNo)
                lstParams.Add(strApproverSerialNo)


                If IsDate(strFromDate) Then
                    ' StartTime is qualified with JobInfo here because Users is also in the FROM
                    ' list.
                    strSQL &= " AND JobInfo.StartTime >= '" & strFromDate & "'"
                End If
                If IsDate(strToDate) Then
                    strSQL &= " AND JobInfo.StartTime <= '" & strToDate & "'"
                End If

                ' This uses the same three-slot event filter as the other methods: indexes 0 to 2
                ' must exist, and only positive IDs are used.
                For intIndex = 0 To 2
                    If intEventIDs(intIndex) > 0 Then
                        intCounterOfEventIDSelected = intCounterOfEventIDSelected + 1
                    End If
                Next

                If intCounterOfEventIDSelected > 0 Then
                    strSQL &= " AND ( "
                    For intIndex = 0 To 2
                        If intEventIDs(intIndex) > 0 Then
                            strSQL &= " JobInfo.EventID = " & intEventIDs(intIndex)
                            If intCounterOfEventIDSelected > 1 Then
                                strSQL &= " OR "
                            End If
                            intCounterOfEventIDSelected = intCounterOfEventIDSelected - 1
                        End If
                    Next
                    strSQL &= " )"
                End If
                ' The search adds 23 placeholders after the two approver ones, so lstParams ends
                ' with 25 values.
                If Not (strSearchWords = "") Then
                    Dim strLikeValue As String = "%" & strSearchWords & "%"
                    intEventIDsContainSearchWord = GetEventIDContainSearchWord(strSearchWords, strCurSessionID)
                    strSQL &= " AND ("
                    strSQL &= " CAST(JobInfo.JobID AS CHAR(11)) like ?"
                    lstParams.Add(strLikeValue)
                    If Not (intEventIDsContainSearchWord Is Nothing) Then
                        If intEventIDsContainSearchWord.Length > 0 Then
                            For intIndex = 0 To intEventIDsContainSearchWord.Length - 1
                                strSQL &= " OR JobInfo.EventID = " & intEventIDsContainSearchWord(intIndex)
                            Next
                        End If
                    End If
                    strSQL &= " OR JobInfo.UserSerialNo like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.UserName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.ComputerName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.IPAddress like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.Hostname like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.MACAddress like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.StartTime like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.EventTime like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.EndTime like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.DocumentName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR CAST(JobInfo.Pages AS CHAR(11)) like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.PaperName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.PaperSize like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.PrinterName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.PortName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.Application like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.OS like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR CAST(JobInfo.PagesCurrent AS CHAR(11)) like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.ApproverName like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.SoftwareVersion like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.SettingVersion like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " OR JobInfo.Description like ?"
                    lstParams.Add(strLikeValue)
                    strSQL &= " )"
                End If

                ' Choice 3 and the fallback both sort by EventTime here, whereas the list method
                ' uses StartTime.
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

                ' No FETCH FIRST is added, so every matching row is returned.
                objTraceManager.AddVariable("strSQL", strSQL)

                dsJobInfo = New DataSet
                ' The adapter builds its SelectCommand on the session connection, and the
                ' parameters are attached to that command. CommandTimeout is not set, so the
                ' command keeps its default.
                Dim objDataAdapter As New OleDb.OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))
                For Each strParam As String In lstParams
                    objDataAdapter.SelectCommand.Parameters.AddWithValue("?", If(strParam, ""))
                Next
                blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        ' Errors during this Fill are rethrown to the Catch below, which logs them
                        ' and returns Nothing.
                        objDataAdapter.Fill(dsJobInfo)
                    Catch ex As Exception
                        Throw
                    Finally
                        ' The lock is released before the rethrown exception leaves this block.
                        Monitor.Exit(objSynchDB2)
                    End Try
                End If

                objTraceManager.AddEndDateTime(Now())
                objTraceManager.ExportMethodInfo()
                ' If TryEnter timed out, this is the empty DataSet created above.
                Return dsJobInfo
            Catch ex As Exception
                objTraceManager.InException = True
                strErrMsg = ex.ToString
                objTraceManager.AddVariable("Error Message", ex.ToString)
                objTraceManager.AddEndDateTime(Now())
                objTraceManager.ExportMethodInfo()
                ' The log names this method GetJobInfoByApproverIDForCSV() and records the
                ' configured database settings with the SQL.
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". SQL: " & strSQL, "GetJobInfoByApproverIDForCSV()", EventLogEntryType.Error, 5002)
                Return Nothing
            End Try
        End Function
#End Region

    End Class
End Namespace
