Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Security
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.IO
Imports System.Security.Cryptography

Imports TORDALOR.Web.Components.BU.TraceManagement
Imports TORDALOR.Web.Components.BU.EventLogManagement
Imports TORDALOR.Web.Components.BU.UserObject
Imports TORDALOR.Web.Components.BU.ConfigFileManagement
Imports TORDALOR.Web.Components.BU.Common
Imports TORDALOR.Web.Components.BU.PubDBManagement.UserDB
Imports TORDALOR.Web.Components.BU.PubDBManagement.ConfigDB
Imports TORDALOR.Web.Components.BU.PubDBManagement.JobInfoDB
Imports TORDALOR.Web.Components.BU.PubDBManagement.EventDB
Imports TORDALOR.Web.Components.BU.PubDBManagement.ReportDB
Imports TORDALOR.Web.Components.BU.PubDBManagement.SearchDB
Imports TORDALOR.Web.Components.BU.StoredProcedureManagement.StoredProcedure
Imports TORDALOR.Web.Components.BU.StoredProcedureManagement.SPManagement

Namespace DataAccess
    Partial Public Class SPSDB2Provider
        Inherits TORDALORDataProvider


        '==============================================================================================================================================
        ' This method gets the number of job info records on JobInfo table
        ' using parameters
        ' - strFromDate: from date
        ' - strToDate: to date
        ' - strGroupCode: group code
        ' - intEventIDs: list of EventID
        ' - strSearchWords: search words
        ' return the number of matching JobInfo records
        '==============================================================================================================================================
        Public Overrides Function CountJobInfoByAdmin( _
                                ByVal strFromDate As String, _
                                ByVal strToDate As String, _
                                ByVal strGroupCode As String, _
                                ByVal intEventIDs() As Integer, _
                                ByVal chrSortBy As Char, _
                                ByVal chrSortAD As Char, _
                                ByVal strSearchWords As String, _
                                ByVal strCurSessionID As String) As Long

            ' Collects the start time, method name, variables and end time for this call;
            ' ExportMethodInfo is reached on both the success path and the failure path below,
            ' each after the end time is added.
            Dim objTraceManager As New TraceOperator
            Dim lngResult As Long
            ' Stays 0 unless the reader returns a row. It is also what the method returns when the
            ' query itself fails inside the inner Try.
            lngResult = 0
            Dim strSQL As String = ""
            Dim objOleDbConnection As OleDbConnection
            Dim objOleDbCmd As OleDbCommand
            Dim objOleDbDataReader As OleDbDataReader

            Dim objFormatDateTime As New FormatDateTime

            ' Never assigned before the group loop, so it holds the Integer default 0 there; that
            ' loop relies on this to write its first term without a leading OR. The event and
            ' search loops later reassign it with For.
            Dim i As Integer
            Dim strTmp, strGroup As String

            Dim arrEventID As Integer()
            Try
                ' Both bounds are converted before tracing, so the trace records the converted
                ' form. IsDate on the converted text decides below whether each bound is used at
                ' all.
                strFromDate = objFormatDateTime.ConvertToTimeStampFormat(strFromDate)
                strToDate = objFormatDateTime.ConvertToTimeStampFormat(strToDate)

                objTraceManager.AddStartDateTime(Now)
                objTraceManager.InException = False
                objTraceManager.AddMethodName("SPSDB2Provider_GetJobInfoByAdmin")
                objTraceManager.AddVariable("strFromDate", strFromDate)
                objTraceManager.AddVariable("strToDate", strToDate)
                objTraceManager.AddVariable("strGroupCode", strGroupCode)
                objTraceManager.AddVariable("strEventIDs", intEventIDs)
                objTraceManager.AddVariable("chrSortBy", chrSortBy)
                objTraceManager.AddVariable("chrSortAD", chrSortAD)

                ' command SQL get list of JobInfo
                strSQL = "SELECT COUNT(*) AS CountJobInfo FROM JobInfo, EventMessage, Users WHERE "
                ' The count also joins EventMessage, so only jobs whose EventID has an
                ' EventMessage row and whose UserSerialNo has a Users row are counted.
                strSQL = strSQL & "JobInfo.EventID = EventMessage.EventID AND JobInfo.UserSerialNo = Users.SerialNo"


                ' Each bound is optional and inclusive, and both filter on StartTime. A value that
                ' IsDate rejects simply drops that bound rather than failing the call.
                If IsDate(strFromDate) Then
                    strSQL = strSQL & " AND JobInfo.StartTime >= '" & strFromDate & "'"
                End If

                If IsDate(strToDate) Then
                    strSQL = strSQL & " AND JobInfo.StartTime <= '" & strToDate & "'"
                End If

                ' A Nothing group code throws on Length, because And evaluates both sides, and the
                ' outer handler then returns 0. An empty string adds no group filter.
                If strGroupCode.Length > 0 And strGroupCode <> "" Then
                    strTmp = strGroupCode
                    strGroup = ""
                    ' The prefix test is case-sensitive and needs only the first three characters,
                    ' so "ALL" or any value starting with "ALL" skips the group filter entirely.
                    If Left(strGroupCode, 3) <> "ALL" Then
                        strSQL = strSQL & " AND ("
                        ' Splits the comma list one piece per pass. For "G1,G2,G3": InStr gives 3,
                        ' the group is "G1" and Right keeps 8 - 3 = 5 characters, "G2,G3"; the
                        ' next pass gives "G2" and "G3", and the last pass has no comma. Result: "
                        ' AND ( Users.GroupCode = 'G1' OR Users.GroupCode = 'G2' OR
                        ' Users.GroupCode = 'G3') ". Spaces are not trimmed, and an empty piece,
                        ' as in "G1,,G2", becomes GroupCode = ''.
                        Do While strTmp.Length > 0
                            If InStr(strTmp, ",") > 0 Then
                                strGroup = Left(strTmp, InStr(strTmp, ",") - 1)
                                strTmp = Right(strTmp, strTmp.Length - InStr(strTmp, ","))
                            Else
                                strGroup = strTmp
                                strTmp = ""
                            End If
                            ' Each quote is doubled so that a quote inside a group code stays part
                            ' of the quoted literal.
                            strGroup = Replace(strGroup, "'", "''")
                            ' Here i counts the group terms already written, so only the first one
                            ' is written without OR.
                            If i > 0 Then
                                strSQL = strSQL & " OR Users.GroupCode = '" & strGroup & "'"
                            Else
                                strSQL = strSQL & " Users.GroupCode = '" & strGroup & "'"
                            End If
                            i = i + 1
                        Loop
                        strSQL = strSQL & ") "
                    End If
                End If

                ' Find the number of EventID
                Dim intEventIDLen As Integer = 0
                ' Reads exactly slots 0 to 2, and any value of 0 or less marks an unused slot. An
                ' array shorter than three throws IndexOutOfRangeException, which the outer
                ' handler turns into a 0 result.
                For i = 0 To 2
                    If intEventIDs(i) > 0 Then
                        intEventIDLen = intEventIDLen + 1
                    End If
                Next
                ' The counter is reused as the number of positive IDs still to write, so " OR "
                ' goes only between terms. For {5, 0, 7}: the count is 2, slot 0 writes
                ' "JobInfo.EventID = 5 OR " and drops the count to 1, and slot 2 writes
                ' "JobInfo.EventID = 7" with no OR.
                If intEventIDLen > 0 Then
                    strSQL = strSQL & " AND ( "

                    For i = 0 To 2
                        If intEventIDs(i) > 0 Then
                            strSQL = strSQL & " JobInfo.EventID = " & (intEventIDs(i))
                            If intEventIDLen > 1 Then
                                strSQL = strSQL & " OR "
                            End If
                            intEventIDLen = intEventIDLen - 1
                        End If
                    Next

                    strSQL = strSQL & " )"
                End If

                ' In VB a Nothing string compares equal to "", so both Nothing and an empty string
                ' skip the search clause.
                If (strSearchWords <> "") Then
                    ' Get EventID array contains search words in EventMessage table
                    arrEventID = GetEventIDContainSearchWord(strSearchWords, strCurSessionID)
                    ' GetEventIDContainSearchWord above receives the words before quotes are
                    ' doubled. The doubling applies only to the literals built here.
                    strSearchWords = Replace(strSearchWords, "'", "''")
                    strSQL = strSQL & " AND ("

                    ' data for JobInfo table
                    strSQL = strSQL & " CAST(JobInfo.JobID AS CHAR(11)) like '%" & strSearchWords & "%'"

                    ' Adds one OR term for each EventID whose event message holds the words, so a
                    ' search can match a job by its message text even though JobInfo has no
                    ' message column. Nothing or an empty array adds no terms.
                    If Not (arrEventID Is Nothing) Then
                        If (arrEventID.Length > 0) Then
                            For i = 0 To arrEventID.Length - 1
                                strSQL = strSQL & " OR JobInfo.EventID = " & arrEventID(i)
                            Next
                        End If
                    End If
                    ' The whole search string is matched as one substring in each column. It is
                    ' not split into separate words.
                    strSQL = strSQL & " OR JobInfo.UserSerialNo like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.UserName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.ComputerName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.IPAddress like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.Hostname like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.MACAddress like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.StartTime like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.EventTime like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.EndTime like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.DocumentName like '%" & strSearchWords & "%'"
                    ' Numeric columns are cast to CHAR(11) so that LIKE can apply to them; for
                    ' example, Pages 1234 matches the search "23".
                    strSQL = strSQL & " OR CAST(JobInfo.Pages AS CHAR(11)) like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.PaperName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.PaperSize like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.PrinterName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.PortName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.Application like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.OS like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR CAST(JobInfo.PagesCurrent AS CHAR(11)) like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.ApproverName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.SoftwareVersion like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.SettingVersion like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.Description like '%" & strSearchWords & "%'"

                    strSQL = strSQL & " )"
                End If

                ' The full SQL is traced before it runs, so the trace shows the query even when
                ' execution fails.
                objTraceManager.AddVariable("strSQL", strSQL)
                'Query the job info
                objOleDbConnection = New OleDbConnection(ConnString)
                objOleDbCmd = New OleDbCommand(strSQL, objOleDbConnection)

                ' Open sits outside the inner Try. If it fails, control goes to the outer handler,
                ' which logs the SQL and returns 0.
                objOleDbConnection.Open()
                objOleDbCmd.CommandTimeout = intCommandTimeout

                Try
                    ' A failure here is written to the event log with only the exception message
                    ' and is not rethrown. The method then continues as if it had succeeded: it
                    ' traces a normal end with InException False and returns 0.
                    objOleDbDataReader = objOleDbCmd.ExecuteReader
                    If objOleDbDataReader.Read Then
                        ' COUNT(*) yields one row even when nothing matches, so the value comes
                        ' from the CountJobInfo alias and is converted to Long on assignment.
                        lngResult = objOleDbDataReader("CountJobInfo")
                    End If
                Catch ex As Exception
                    EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, ex.Message, "GetJobInfoByAdmin()", EventLogEntryType.Error, 5002)
                Finally
                    ' The reader is still Nothing when ExecuteReader threw, hence the check before
                    ' Close.
                    If Not objOleDbDataReader Is Nothing Then objOleDbDataReader.Close()
                    objOleDbConnection.Close()
                End Try


                ' Also reached after the inner Catch has swallowed a query error, so the trace
                ' then looks like a normal run.
                objTraceManager.AddEndDateTime(Now)
                objTraceManager.ExportMethodInfo()

                Return lngResult
            Catch ex As Exception
                ' Marks the trace as failed and keeps the full exception text in the provider's
                ' strErrMsg member, where later code on this provider can read it.
                objTraceManager.InException = True
                strErrMsg = ex.ToString
                objTraceManager.AddVariable("Error Message", ex.ToString)
                objTraceManager.AddEndDateTime(Now)
                objTraceManager.ExportMethodInfo()

                ' Logs the database address, port and user name taken from ReadConfigFile,
                ' together with the SQL. If the failure came before the SQL was built, strSQL is
                ' "" or only partly built.
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". SQL: " & strSQL, "GetJobInfoByAdmin()", EventLogEntryType.Error, 5002)
                ' A failure and a search that matches nothing both give 0, so callers cannot tell
                ' them apart by the result.
                Return 0
            End Try

        End Function


        ''' <summary>
        ''' Applies the same date, group, event and search filters as CountJobInfoByAdmin, then
        ''' sorts and fills a DataSet. Returns Nothing on an exception.
        ''' </summary>
        Public Overrides Function GetJobInfoByAdminForCSV( _
                                ByVal strFromDate As String, _
                                ByVal strToDate As String, _
                                ByVal strGroupCode As String, _
                                ByVal intEventIDs() As Integer, _
                                ByVal chrSortBy As Char, _
                                ByVal chrSortAD As Char, _
                                ByVal strSearchWords As String, _
                                ByVal strCurSessionID As String) As DataSet

            ' Follows the same trace sequence as the count method: start time, name, variables,
            ' end time, then ExportMethodInfo on either path.
            Dim objTraceManager As New TraceOperator
            Dim strSQL As String = ""
            Dim objOleDbDtAdapter As OleDbDataAdapter
            Dim objDataSet As DataSet

            Dim objFormatDateTime As New FormatDateTime

            Dim i As Integer
            Dim strTmp, strGroup As String

            Dim arrEventID As Integer()
            Try
                ' The converted values feed both the trace and the IsDate tests below.
                strFromDate = objFormatDateTime.ConvertToTimeStampFormat(strFromDate)
                strToDate = objFormatDateTime.ConvertToTimeStampFormat(strToDate)

                objTraceManager.AddStartDateTime(Now)
                objTraceManager.InException = False
                objTraceManager.AddMethodName("SPSDB2Provider_GetJobInfoByAdminForCSV")
                objTraceManager.AddVariable("strFromDate", strFromDate)
                objTraceManager.AddVariable("strToDate", strToDate)
                objTraceManager.AddVariable("strGroupCode", strGroupCode)
                objTraceManager.AddVariable("chrSortBy", chrSortBy)
                objTraceManager.AddVariable("chrSortAD", chrSortAD)

                ' command SQL get list of JobInfo
                strSQL = "SELECT DISTINCT "
                ' EventTime is selected twice, under the aliases EvtDay and EvtTime, so the result
                ' holds the same value in two columns.
                strSQL = strSQL + "JobInfo.JobID, JobInfo.EventID, JobInfo.EventTime AS EvtDay, JobInfo.EventTime AS EvtTime, "
                strSQL = strSQL + "JobInfo.UserName, JobInfo.ComputerName, JobInfo.IPAddress, JobInfo.HostName, "
                strSQL = strSQL + "JobInfo.MACAddress, JobInfo.StartTime, JobInfo.EndTime, JobInfo.DocumentName, "
                strSQL = strSQL + "JobInfo.Pages, JobInfo.PaperName, JobInfo.PaperSize, JobInfo.Color, "
                strSQL = strSQL + "JobInfo.Duplex, JobInfo.Copies, JobInfo.PrinterName, JobInfo.PortName, "
                strSQL = strSQL + "JobInfo.Application, JobInfo.OS, JobInfo.Header, JobInfo.Footer, "
                strSQL = strSQL + "JobInfo.WaterMark, JobInfo.PagesCurrent, JobInfo.ApproverName, JobInfo.Description, "
                strSQL = strSQL + "JobInfo.SoftwareVersion, JobInfo.SettingVersion, JobInfo.LocalLog "
                ' Only Users is joined here. A job with no EventMessage row is therefore listed
                ' here but left out by CountJobInfoByAdmin.
                strSQL = strSQL + " FROM JobInfo, Users WHERE JobInfo.UserSerialNo = Users.SerialNo"


                If IsDate(strFromDate) Then
                    strSQL = strSQL & " AND JobInfo.StartTime >= '" & strFromDate & "'"
                End If

                If IsDate(strToDate) Then
                    strSQL = strSQL & " AND JobInfo.StartTime <= '" & strToDate & "'"
                End If

                ' Unlike the count method, only Length is tested here. A Nothing value still
                ' throws, and the outer handler then returns Nothing.
                If strGroupCode.Length > 0 Then
                    strTmp = strGroupCode
                    strGroup = ""
                    If Left(strGroupCode, 3) <> "ALL" Then
                        strSQL = strSQL & " AND ("
                        Do While strTmp.Length > 0
                            If InStr(strTmp, ",") > 0 Then
                                strGroup = Left(strTmp, InStr(strTmp, ",") - 1)
                                ' Same split as in the count method. With a trailing comma, as in
                                ' "G1,", Right keeps 0 characters and the loop ends after G1. With
                                ' a leading comma, as in ",G1", an empty first piece is written as
                                ' GroupCode = ''.
                                strTmp = Right(strTmp, strTmp.Length - InStr(strTmp, ","))
                            Else
                                strGroup = strTmp
                                strTmp = ""
                            End If
                            ' Quotes are doubled before the code is placed inside the literal.
                            strGroup = Replace(strGroup, "'", "''")
                            If i > 0 Then
                                strSQL = strSQL & " OR Users.GroupCode = '" & strGroup & "'"
                            Else
                                strSQL = strSQL & " Users.GroupCode = '" & strGroup & "'"
                            End If
                            i = i + 1
                        Loop
                        strSQL = strSQL & ") "
                    End If
                End If

                ' Find the number of EventID
                Dim intEventIDLen As Integer = 0
                ' Again needs at least three slots, and values of 0 or less are ignored.
                For i = 0 To 2
                    If intEventIDs(i) > 0 Then
                        intEventIDLen = intEventIDLen + 1
                    End If
                Next
                If intEventIDLen > 0 Then
                    strSQL = strSQL & " AND ( "

                    ' For {0, 3, 0}: the count is 1, and only slot 1 writes a term, without OR,
                    ' giving " AND (  JobInfo.EventID = 3 )".
                    For i = 0 To 2
                        If intEventIDs(i) > 0 Then
                            strSQL = strSQL & " JobInfo.EventID = " & (intEventIDs(i))
                            If intEventIDLen > 1 Then
                                strSQL = strSQL & " OR "
                            End If
                            intEventIDLen = intEventIDLen - 1
                        End If
                    Next

                    strSQL = strSQL & " )"
                End If

                If (strSearchWords <> "") Then
                    ' Get EventID array contains search words in EventMessage table
                    arrEventID = GetEventIDContainSearchWord(strSearchWords, strCurSessionID)
                    ' As in the count method, the event lookup above receives the words before
                    ' their quotes are doubled.
                    strSearchWords = Replace(strSearchWords, "'", "''")
                    strSQL = strSQL & " AND ("

                    ' data for JobInfo table
                    strSQL = strSQL & " CAST(JobInfo.JobID AS CHAR(11)) like '%" & strSearchWords & "%'"

                    ' Each matching EventID widens the OR list. Nothing or an empty array leaves
                    ' only the column matches.
                    If Not (arrEventID Is Nothing) Then
                        If (arrEventID.Length > 0) Then
                            For i = 0 To arrEventID.Length - 1
                                strSQL = strSQL & " OR JobInfo.EventID = " & arrEventID(i)
                            Next
                        End If
                    End If
                    ' These column matches are the same as in the count, so the listed rows and
                    ' the count agree on the search condition.
                    strSQL = strSQL & " OR JobInfo.UserSerialNo like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.UserName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.ComputerName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.IPAddress like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.Hostname like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.MACAddress like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.StartTime like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.EventTime like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.EndTime like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.DocumentName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR CAST(JobInfo.Pages AS CHAR(11)) like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.PaperName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.PaperSize like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.PrinterName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.PortName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.Application like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.OS like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR CAST(JobInfo.PagesCurrent AS CHAR(11)) like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.ApproverName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.SoftwareVersion like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.SettingVersion like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.Description like '%" & strSearchWords & "%'"

                    strSQL = strSQL & " )"
                End If


                ' Build the sort command for SQL string
                Select Case chrSortBy
                    ' "3" and any unlisted character both sort by EventTime. Only one sort column
                    ' is used, so rows with equal values keep whatever order the database returns.
                    Case "1"
                        strSQL = strSQL & " ORDER BY JobInfo.JobID "
                    Case "2"
                        strSQL = strSQL & " ORDER BY JobInfo.EventID "
                    Case "3"
                        strSQL = strSQL & " ORDER BY JobInfo.EventTime "
                    Case "4"
                        strSQL = strSQL & " ORDER BY JobInfo.UserName "
                    Case "5"
                        strSQL = strSQL & " ORDER BY JobInfo.DocumentName "
                    Case "6"
                        strSQL = strSQL & " ORDER BY JobInfo.Pages "
                    Case "7"
                        strSQL = strSQL & " ORDER BY JobInfo.PagesCurrent "
                    Case Else
                        strSQL = strSQL & " ORDER BY JobInfo.EventTime "
                End Select

                ' sort ASC or DESC
                If (UCase(chrSortAD) = "A") Then
                    ' Only "A" or "a" sorts ascending; every other value sorts descending. For
                    ' example, sort by "4" with "a" gives " ORDER BY JobInfo.UserName  ASC", and
                    ' "4" with "x" gives "... DESC".
                    strSQL = strSQL & " ASC"
                Else
                    strSQL = strSQL & " DESC"
                End If

                ' The traced SQL now includes the ORDER BY clause.
                objTraceManager.AddVariable("strSQL", strSQL)
                'Query the job info
                objDataSet = New DataSet
                ' The adapter uses the session's connection from GetConnection. DataAdapter.Fill
                ' opens a closed connection itself and closes it again afterwards.
                objOleDbDtAdapter = New OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))
                ' Waits up to TimeOutSyn for the shared objSynchDB2 lock and stores the result in
                ' the provider's blnEnteredOK member. If the wait times out, Fill is skipped and
                ' an empty DataSet with no tables is returned, not Nothing.
                blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        objOleDbDtAdapter.Fill(objDataSet)
                    Catch ex As Exception
                        ' Rethrows to the outer handler, which logs the failure and returns
                        ' Nothing. The Finally below runs first.
                        Throw
                    Finally
                        ' Exit runs only inside the If, so the lock is released only when TryEnter
                        ' actually took it, whether Fill succeeded or threw.
                        Monitor.Exit(objSynchDB2)
                    End Try
                End If
                ' Reached also after a lock timeout, so that case is traced as a normal run.
                objTraceManager.AddEndDateTime(Now)
                objTraceManager.ExportMethodInfo()

                Return objDataSet
            Catch ex As Exception
                objTraceManager.InException = True
                strErrMsg = ex.ToString
                objTraceManager.AddVariable("Error Message", ex.ToString)
                objTraceManager.AddEndDateTime(Now)
                objTraceManager.ExportMethodInfo()

                ' Same log entry as the count method, under this method's name, including the SQL
                ' built before the failure.
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". SQL: " & strSQL, "GetJobInfoByAdminForCSV()", EventLogEntryType.Error, 5002)
                ' Callers must check for Nothing here, and separately for a DataSet with no tables
                ' after a lock timeout.
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Builds the same filtered and sorted query as GetJobInfoByAdminForCSV, but does not fill
        ''' a DataSet. It passes the SQL, the target file name and the header flag to
        ''' ExportToCSV_New and returns that method's Boolean. Unlike the DataSet version, it takes
        ''' no lock itself.
        ''' </summary>
        Public Overrides Function GetJobInfoByAdminForCSV_New( _
                                ByVal exportcolumnheadings As Boolean, _
                                ByVal strFileName As String, _
                                ByVal strFromDate As String, _
                                ByVal strToDate As String, _
                                ByVal strGroupCode As String, _
                                ByVal intEventIDs() As Integer, _
                                ByVal chrSortBy As Char, _
                                ByVal chrSortAD As Char, _
                                ByVal strSearchWords As String, _
                                ByVal strCurSessionID As String) As Boolean

            ' Traces the same way as the other two methods, under the name "SPSDB2Provider -
            ' GetJobInfoByAdminForCSV_New".
            Dim objTraceManager As New TraceOperator
            Dim strSQL As String = ""

            Dim objFormatDateTime As New FormatDateTime

            Dim i As Integer
            Dim strTmp, strGroup As String

            Dim arrEventID As Integer()
            Try
                ' Conversion happens before IsDate decides whether each bound is applied.
                strFromDate = objFormatDateTime.ConvertToTimeStampFormat(strFromDate)
                strToDate = objFormatDateTime.ConvertToTimeStampFormat(strToDate)

                objTraceManager.AddStartDateTime(Now)
                objTraceManager.InException = False
                objTraceManager.AddMethodName("SPSDB2Provider - GetJobInfoByAdminForCSV_New")
                objTraceManager.AddVariable("strFromDate", strFromDate)
                objTraceManager.AddVariable("strToDate", strToDate)
                objTraceManager.AddVariable("strGroupCode", strGroupCode)
                objTraceManager.AddVariable("chrSortBy", chrSortBy)
                objTraceManager.AddVariable("chrSortAD", chrSortAD)

                ' command SQL get list of JobInfo
                strSQL = "SELECT DISTINCT "
                ' The column list matches GetJobInfoByAdminForCSV column for column, including
                ' both EventTime aliases.
                strSQL = strSQL + "JobInfo.JobID, JobInfo.EventID, JobInfo.EventTime AS EvtDay, JobInfo.EventTime AS EvtTime, "
                strSQL = strSQL + "JobInfo.UserName, JobInfo.ComputerName, JobInfo.IPAddress, JobInfo.HostName, "
                strSQL = strSQL + "JobInfo.MACAddress, JobInfo.StartTime, JobInfo.EndTime, JobInfo.DocumentName, "
                strSQL = strSQL + "JobInfo.Pages, JobInfo.PaperName, JobInfo.PaperSize, JobInfo.Color, "
                strSQL = strSQL + "JobInfo.Duplex, JobInfo.Copies, JobInfo.PrinterName, JobInfo.PortName, "
                strSQL = strSQL + "JobInfo.Application, JobInfo.OS, JobInfo.Header, JobInfo.Footer, "
                strSQL = strSQL + "JobInfo.WaterMark, JobInfo.PagesCurrent, JobInfo.ApproverName, JobInfo.Description, "
                strSQL = strSQL + "JobInfo.SoftwareVersion, JobInfo.SettingVersion, JobInfo.LocalLog "
                ' Joins Users only, like the DataSet version.
                strSQL = strSQL + " FROM JobInfo, Users WHERE JobInfo.UserSerialNo = Users.SerialNo"


                If IsDate(strFromDate) Then
                    strSQL = strSQL & " AND JobInfo.StartTime >= '" & strFromDate & "'"
                End If

                If IsDate(strToDate) Then
                    strSQL = strSQL & " AND JobInfo.StartTime <= '" & strToDate & "'"
                End If

                ' Throws on a Nothing group code, and the outer handler then returns False.
                If strGroupCode.Length > 0 Then
                    strTmp = strGroupCode
                    strGroup = ""
                    ' Same case-sensitive "ALL" prefix rule as in the other methods.
                    If Left(strGroupCode, 3) <> "ALL" Then
                        strSQL = strSQL & " AND ("
                        Do While strTmp.Length > 0
                            If InStr(strTmp, ",") > 0 Then
                                strGroup = Left(strTmp, InStr(strTmp, ",") - 1)
                                ' Same split: the text after the first comma is kept for the next
                                ' pass.
                                strTmp = Right(strTmp, strTmp.Length - InStr(strTmp, ","))
                            Else
                                strGroup = strTmp
                                strTmp = ""
                            End If
                            ' Quotes are doubled before the code goes inside the literal.
                            strGroup = Replace(strGroup, "'", "''")
                            If i > 0 Then
                                strSQL = strSQL & " OR Users.GroupCode = '" & strGroup & "'"
                            Else
                                strSQL = strSQL & " Users.GroupCode = '" & strGroup & "'"
                            End If
                            i = i + 1
                        Loop
                        strSQL = strSQL & ") "
                    End If
                End If

                ' Find the number of EventID
                Dim intEventIDLen As Integer = 0
                ' Needs at least three slots, and only positive IDs count.
                For i = 0 To 2
                    If intEventIDs(i) > 0 Then
                        intEventIDLen = intEventIDLen + 1
                    End If
                Next
                If intEventIDLen > 0 Then
                    strSQL = strSQL & " AND ( "

                    For i = 0 To 2
                        ' The remaining-count test leaves no trailing OR after the last ID.
                        If intEventIDs(i) > 0 Then
                            strSQL = strSQL & " JobInfo.EventID = " & (intEventIDs(i))
                            If intEventIDLen > 1 Then
                                strSQL = strSQL & " OR "
                            End If
                            intEventIDLen = intEventIDLen - 1
                        End If
                    Next

                    strSQL = strSQL & " )"
                End If

                ' Nothing or "" skips the search clause.
                If (strSearchWords <> "") Then
                    ' Get EventID array contains search words in EventMessage table
                    arrEventID = GetEventIDContainSearchWord(strSearchWords, strCurSessionID)
                    ' The raw words have already gone to GetEventIDContainSearchWord, and only the
                    ' literals use the doubled form.
                    strSearchWords = Replace(strSearchWords, "'", "''")
                    strSQL = strSQL & " AND ("

                    ' data for JobInfo table
                    strSQL = strSQL & " CAST(JobInfo.JobID AS CHAR(11)) like '%" & strSearchWords & "%'"

                    If Not (arrEventID Is Nothing) Then
                        If (arrEventID.Length > 0) Then
                            For i = 0 To arrEventID.Length - 1
                                strSQL = strSQL & " OR JobInfo.EventID = " & arrEventID(i)
                            Next
                        End If
                    End If
                    ' Same column list as the other two methods.
                    strSQL = strSQL & " OR JobInfo.UserSerialNo like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.UserName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.ComputerName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.IPAddress like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.Hostname like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.MACAddress like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.StartTime like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.EventTime like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.EndTime like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.DocumentName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR CAST(JobInfo.Pages AS CHAR(11)) like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.PaperName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.PaperSize like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.PrinterName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.PortName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.Application like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.OS like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR CAST(JobInfo.PagesCurrent AS CHAR(11)) like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.ApproverName like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.SoftwareVersion like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.SettingVersion like '%" & strSearchWords & "%'"
                    strSQL = strSQL & " OR JobInfo.Description like '%" & strSearchWords & "%'"

                    strSQL = strSQL & " )"
                End If


                ' Build the sort command for SQL string
                Select Case chrSortBy
                    ' Same sort mapping, with EventTime as the default.
                    Case "1"
                        strSQL = strSQL & " ORDER BY JobInfo.JobID "
                    Case "2"
                        strSQL = strSQL & " ORDER BY JobInfo.EventID "
                    Case "3"
                        strSQL = strSQL & " ORDER BY JobInfo.EventTime "
                    Case "4"
                        strSQL = strSQL & " ORDER BY JobInfo.UserName "
                    Case "5"
                        strSQL = strSQL & " ORDER BY JobInfo.DocumentName "
                    Case "6"
                        strSQL = strSQL & " ORDER BY JobInfo.Pages "
                    Case "7"
                        strSQL = strSQL & " ORDER BY JobInfo.PagesCurrent "
                    Case Else
                        strSQL = strSQL & " ORDER BY JobInfo.EventTime "
                End Select

                ' sort ASC or DESC
                If (UCase(chrSortAD) = "A") Then
                    ' Only "A" or "a" gives ASC.
                    strSQL = strSQL & " ASC"
                Else
                    strSQL = strSQL & " DESC"
                End If

                ' The query is traced before the export, so a failed export still leaves its SQL
                ' in the trace.
                objTraceManager.AddVariable("strSQL", strSQL)

                'Export the job info
                Dim blnExported As Boolean = ExportToCSV_New(exportcolumnheadings, strFileName, strSQL, strCurSessionID)
                ' A False from the export is only noted as a trace variable. It is not written to
                ' the event log, the trace is not marked as an exception, and the method returns
                ' False normally.
                If Not blnExported Then
                    objTraceManager.AddVariable("Error: ", "Error when export data to .CSV file.")
                End If

                ' Runs on both outcomes of the export.
                objTraceManager.AddEndDateTime(Now)
                objTraceManager.ExportMethodInfo()

                ' True only when ExportToCSV_New reports success.
                Return blnExported
            Catch ex As Exception
                ' Reached only when an exception escapes, from the query building or from
                ' ExportToCSV_New.
                objTraceManager.InException = True
                strErrMsg = ex.ToString
                objTraceManager.AddVariable("Error Message", ex.ToString)
                objTraceManager.AddEndDateTime(Now)
                objTraceManager.ExportMethodInfo()

                ' The log entry carries the SQL as built so far.
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". SQL: " & strSQL, "GetJobInfoByAdminForCSV_New()", EventLogEntryType.Error, 5002)
                ' An exception and a failed export both give False.
                Return False
            End Try

        End Function

    End Class

End Namespace
