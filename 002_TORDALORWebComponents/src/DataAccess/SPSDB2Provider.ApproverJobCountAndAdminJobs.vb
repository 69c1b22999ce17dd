' Counts and lists print-job rows by building a parameterized SELECT over JobInfo joined to
' EventMessage and Users, then running it through OLE DB. Each method narrows the rows in the same
' order: an optional StartTime date range, the first three event IDs, and an optional search
' phrase matched with LIKE across most JobInfo columns and against event IDs from
' GetEventIDContainSearchWord. Every ? marker gets a value in lstParams, and the order of that
' list must follow the order of the markers in the text. The two listing methods also filter by
' group, add ORDER BY, and run the fill under the shared objSynchDB2 lock. Failures are written to
' the event log and the trace, and the caller gets 0 or Nothing instead of an exception.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports TORDALOR.Web.Components.BU.MessageLogManagement
Imports TORDALOR.Web.Components.BU.TraceManagement
Imports TORDALOR.Web.Components.DataAccess.Information
Imports TORDALOR.Web.Components.BU.EventLogManagement
Imports TORDALOR.Web.Components.BU.ConfigFileManagement
Imports TORDALOR.Web.Components.BU.Common
Imports System.DirectoryServices.Protocols
Imports System.Collections.Generic

Namespace DataAccess
    Partial Public Class SPSDB2Provider
        Inherits TORDALORDataProvider


#Region "Property - Internal Storage"
#End Region

        ''' <summary>
        ''' Returns how many JobInfo rows belong to the approver whose serial is strAppSerialNo.
        ''' chrSortBy and chrSortAD are only traced, because a count has no order. The query uses
        ''' its own OleDbConnection built from ConnString rather than GetConnection, and it does not
        ''' take the objSynchDB2 lock. If intEventIDs has fewer than three elements or is Nothing,
        ''' the outer Catch returns 0.
        ''' </summary>
        Public Overrides Function CountJobInfoByAppSerialNo(ByVal strFromDate As String, ByVal strToDate As String, ByVal strAppSerialNo As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As Long

            Dim objTraceOperator As New TraceOperator
            Dim x As Integer
            Dim arrEventID As Integer()
            ' Stays 0 when the reader has no row or the inner query fails, so 0 is also what a
            ' failed count looks like.
            Dim lngResult As Long = 0
            Dim intEventCount As Integer = 0
            Dim strSQL As String = ""

            Dim objFormatDateTime As New FormatDateTime

            Try
                ' The converted values are what IsDate tests below. An empty or unparseable date
                ' therefore adds no bound instead of raising an error.
                strFromDate = objFormatDateTime.ConvertToTimeStampFormat(strFromDate)
                strToDate = objFormatDateTime.ConvertToTimeStampFormat(strToDate)

                objTraceOperator.AddStartDateTime(Now)
                objTraceOperator.InException = False
                objTraceOperator.AddMethodName("SPSDB2Provider_GetJobInfoByAdmin")

                'Collect all query string
                objTraceOperator.AddVariable("strFromDate", strFromDate)
                objTraceOperator.AddVariable("strToDate", strToDate)
                objTraceOperator.AddVariable("strAppSerialNo", strAppSerialNo)
                objTraceOperator.AddVariable("intEventIDs", intEventIDs)
                objTraceOperator.AddVariable("chrSortBy", chrSortBy)
                objTraceOperator.AddVariable("chrSortAD", chrSortAD)

                ' Positional values for the ? markers, in the order they appear in strSQL. OLE DB
                ' binds by position, so the @p names added later do not matter.
                Dim lstParams As New List(Of String)
                ' Users is joined twice under the aliases Users1 and Users2 so that one query can
                ' match both the approver's own jobs and jobs of users who name this approver.
                strSQL = "SELECT COUNT(*) AS CountJobInfo" & _
                                " FROM JobInfo, EventMessage, Users Users1, Users Users2" & _
                                " WHERE JobInfo.EventID = EventMessage.EventID"
                'Check application serial number
                strSQL &= " AND ((JobInfo.UserSerialNo = ? AND JobInfo.UserSerialNo = Users1.SerialNo AND Users1.SerialNo = Users2.SerialNo)"
                ' First branch: the job's owner is the approver. Tying Users1 and Users2 to that
                ' same row keeps the two Users aliases from multiplying the count.
                lstParams.Add(strAppSerialNo)
                ' Second branch: the job's owner (Users2) has ApproverSerialNo equal to the
                ' approver (Users1), and the job's ApproverName equals that approver's UserName.
                ' Both ? markers take strAppSerialNo, so lstParams holds two entries here.
                strSQL &= " OR (JobInfo.UserSerialNo = Users2.SerialNo AND JobInfo.ApproverName = Users1.UserName AND Users1.SerialNo = ? AND Users2.ApproverSerialNo = Users1.SerialNo))"
                lstParams.Add(strAppSerialNo)

                ' Filter date from - to
                If IsDate(strFromDate) Then
                    ' Dates are written into the SQL as quoted literals rather than as ? markers,
                    ' so they add nothing to lstParams.
                    strSQL &= " AND JobInfo.StartTime >= '" & strFromDate & "'"
                End If
                If IsDate(strToDate) Then
                    strSQL &= " AND JobInfo.StartTime <= '" & strToDate & "'"
                End If

                ' eventID  not null.
                For x = 0 To 2
                    ' Only indexes 0 to 2 are read, and a value of 0 or less means that slot is
                    ' unused. The count decides how many OR joiners the next loop writes.
                    If intEventIDs(x) > 0 Then
                        intEventCount = intEventCount + 1
                    End If
                Next

                ' eventID.
                If intEventCount > 0 Then
                    ' intEventCount counts down, so OR follows every chosen ID except the last.
                    ' For example, {5, 0, 7} gives " AND (  JobInfo.EventID = 5 OR
                    ' JobInfo.EventID = 7 )".
                    strSQL = strSQL & " AND ( "
                    For x = 0 To 2
                        If intEventIDs(x) > 0 Then
                            strSQL = strSQL & " JobInfo.EventID = " & intEventIDs(x)
                            If intEventCount > 1 Then
                                strSQL = strSQL & " OR "
                            End If
                            intEventCount = intEventCount - 1
                        End If
                    Next
                    strSQL = strSQL & " )"
                End If

                'generate including search words
                If Not strSearchWords = "" Then

                    ' get all Event_IDs whose messages contain the search words
                    arrEventID = GetEventIDContainSearchWord(strSearchWords, strCurSessionID)
                    ' Wrapping the phrase in % makes each LIKE below a contains-match. For
                    ' example, "memo" becomes "%memo%".
                    Dim strSearchPattern As String = "%" & strSearchWords & "%"

                    strSQL &= " AND ("
                    ' Numeric columns are cast to CHAR(11) so LIKE can compare them as text.
                    strSQL = strSQL & " CAST(JobInfo.JobID AS CHAR(11)) like ?"
                    ' Matching event IDs are written as integer literals joined by OR inside the
                    ' same group, so they add no ? markers.
                    If Not arrEventID Is Nothing AndAlso arrEventID.Length > 0 Then
                        For x = 0 To arrEventID.Length - 1
                            strSQL = strSQL & " OR JobInfo.EventID = " & arrEventID(x)
                        Next
                    End If
                    strSQL = strSQL & " OR JobInfo.UserSerialNo like ?"
                    strSQL = strSQL & " OR JobInfo.UserName like ?"
                    strSQL = strSQL & " OR JobInfo.ComputerName like ?"
                    strSQL = strSQL & " OR JobInfo.IPAddress like ?"
                    strSQL = strSQL & " OR JobInfo.Hostname like ?"
                    strSQL = strSQL & " OR JobInfo.MACAddress like ?"
                    strSQL = strSQL & " OR JobInfo.StartTime like ?"
                    strSQL = strSQL & " OR JobInfo.EventTime like ?"
                    strSQL = strSQL & " OR JobInfo.EndTime like ?"
                    strSQL = strSQL & " OR JobInfo.DocumentName like ?"
                    strSQL = strSQL & " OR CAST(JobInfo.Pages AS CHAR(11)) like ?"
                    strSQL = strSQL & " OR JobInfo.PaperName like ?"
                    strSQL = strSQL & " OR JobInfo.PaperSize like ?"
                    strSQL = strSQL & " OR JobInfo.PrinterName like ?"
                    strSQL = strSQL & " OR JobInfo.PortName like ?"
                    strSQL = strSQL & " OR JobInfo.Application like ?"
                    strSQL = strSQL & " OR JobInfo.OS like ?"
                    strSQL = strSQL & " OR CAST(JobInfo.PagesCurrent AS CHAR(11)) like ?"
                    strSQL = strSQL & " OR JobInfo.ApproverName like ?"
                    strSQL = strSQL & " OR JobInfo.SoftwareVersion like ?"
                    strSQL = strSQL & " OR JobInfo.SettingVersion like ?"
                    strSQL = strSQL & " OR JobInfo.Description like ?"
                    strSQL = strSQL & " )"
                    ' Pads lstParams with the search pattern until it has one value for each ? in
                    ' strSQL. Here the 2 serial-number values plus 23 LIKE markers give 25
                    ' entries. This works because the date and event-ID pieces written earlier
                    ' contain no ? characters.
                    While lstParams.Count < strSQL.Split("?"c).Length - 1
                        lstParams.Add(strSearchPattern)
                    End While
                End If

                objTraceOperator.AddVariable("strSQL", strSQL)

                ' The connection is opened only after all parameters are bound. The inner Finally
                ' closes it whether the read succeeds or fails.
                Dim objConnection As New OleDbConnection(Me.ConnString)
                Dim objCommand As New OleDbCommand(strSQL, objConnection)
                ' Values are added in list order, so the first ? gets lstParams(0), the next gets
                ' lstParams(1), and so on.
                For x = 0 To lstParams.Count - 1
                    objCommand.Parameters.AddWithValue("@p" & x, lstParams(x))
                Next
                ' Assign value to CommandTimeout.
                objCommand.CommandTimeout = Me.intCommandTimeout
                objConnection.Open()
                Dim objDataReader As OleDbDataReader = Nothing
                Try
                    objDataReader = objCommand.ExecuteReader()

                    ' COUNT(*) always returns one row. Its value is read through the CountJobInfo
                    ' alias and converted to Long.
                    If objDataReader.Read() Then lngResult = CType(objDataReader("CountJobInfo"), Long)

                Catch ex As Exception

                    ' LogError
                    EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, "1", ex.Message, "GetJobInfoByAppSerialNo()", EventLogEntryType.Error, 5002)

                Finally
                    ' The reader stays Nothing if ExecuteReader threw, so the check avoids calling
                    ' Close on a reader that was never created.
                    If Not objDataReader Is Nothing Then objDataReader.Close()
                    objConnection.Close()
                End Try

                ' Reached on both a successful and a failed inner query, because the inner Catch
                ' logs the error and does not rethrow.
                objTraceOperator.AddEndDateTime(Now)
                objTraceOperator.ExportMethodInfo()

                Return lngResult

            Catch ex As Exception
                objTraceOperator.InException = True
                ' strErrMsg is a member outside this method, and the full exception text is kept
                ' there for later reading.
                strErrMsg = ex.ToString
                objTraceOperator.AddVariable("Error Message", ex.ToString)
                objTraceOperator.AddEndDateTime(Now)
                objTraceOperator.ExportMethodInfo()

                ' LogError
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, "1", "DB's IP address: " + ReadConfigFile.DBLKeyValue + ". DB's port: " + CStr(ReadConfigFile.DBPortKeyValue) + ". Username: " + ReadConfigFile.DBUIDKeyValue + ". SQL: " + strSQL, "GetJobInfoByAppSerialNo()", EventLogEntryType.Error, 5002)

                ' An exception anywhere in building or binding the query ends here and gives the
                ' same 0 as an empty result.
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Returns the matching JobInfo rows, with each event's MessageWeb text added as an
        ''' EventState column, sorted by chrSortBy and chrSortAD. It returns Nothing on any
        ''' exception, and an empty DataSet if the objSynchDB2 lock is not acquired within
        ''' TimeOutSyn. strGroupCode must not be Nothing, because its Length is read before any
        ''' other check.
        ''' </summary>
        Public Overrides Function GetJobInfoByAdmin(ByVal strFromDate As String, ByVal strToDate As String, ByVal strGroupCode As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As DataSet

            Dim objTraceOperator As New TraceOperator
            Dim x As Integer
            Dim arrEventID As Integer()
            Dim intEventCount As Integer = 0
            Dim strSQL As String = ""

            Dim objFormatDateTime As New FormatDateTime

            Try
                strFromDate = objFormatDateTime.ConvertToTimeStampFormat(strFromDate)
                strToDate = objFormatDateTime.ConvertToTimeStampFormat(strToDate)

                objTraceOperator.AddStartDateTime(Now)
                objTraceOperator.InException = False
                objTraceOperator.AddMethodName("SPSDB2Provider_GetJobInfoByAdmin")

                'Collect all query string
                objTraceOperator.AddVariable("strFromDate", strFromDate)
                objTraceOperator.AddVariable("strToDate", strToDate)
                objTraceOperator.AddVariable("strGroupCode", strGroupCode)
                objTraceOperator.AddVariable("strEventIDs", intEventIDs)
                objTraceOperator.AddVariable("chrSortBy", chrSortBy)
                objTraceOperator.AddVariable("chrSortAD", chrSortAD)

                'Generate the Columns' Name and Data getting from DB.
                'For Admin , generate the list of JobInfo
                Dim lstParams As New List(Of String)
                ' DISTINCT removes repeated rows that the three-table join might produce for the
                ' same job and event message.
                strSQL = "SELECT DISTINCT JobInfo.*, EventMessage.MessageWeb as EventState" & _
                " FROM JobInfo, EventMessage, Users" & _
                " WHERE "
                strSQL &= "JobInfo.EventID = EventMessage.EventID AND JobInfo.UserSerialNo = Users.SerialNo"

                ' Filter date from - to
                If IsDate(strFromDate) Then
                    strSQL &= " AND JobInfo.StartTime >= '" & strFromDate & "'"
                End If
                If IsDate(strToDate) Then
                    strSQL &= " AND JobInfo.StartTime <= '" & strToDate & "'"
                End If
                ' Group.
                If (strGroupCode.Length > 0) And (strGroupCode <> "") Then
                    ' Splits the comma-separated group codes one at a time. x has not been used
                    ' yet in this method, so it starts at 0 and the first code is written without
                    ' OR.
                    Dim strTemp, strGroup As String
                    strTemp = strGroupCode
                    strGroup = ""
                    ' A list that begins with "ALL" adds no group filter, so jobs from every group
                    ' are returned.
                    If Left(strGroupCode, 3) <> "ALL" Then
                        strSQL &= " AND ("
                        While strTemp.Length > 0
                            If InStr(strTemp, ",") > 0 Then
                                ' Takes the text before the first comma. For "A,B,C", InStr gives
                                ' 2, so strGroup becomes "A" and Right keeps the last 5 - 2 = 3
                                ' characters, "B,C".
                                strGroup = Left(strTemp, InStr(strTemp, ",") - 1)
                                strTemp = Right(strTemp, strTemp.Length - InStr(strTemp, ","))
                            Else
                                strGroup = strTemp
                                strTemp = ""
                            End If
                            ' x counts the group codes written so far. "A,B,C" gives " AND (
                            ' Users.GroupCode = ? OR Users.GroupCode = ? OR Users.GroupCode = ?) "
                            ' and three values in lstParams.
                            If (x > 0) Then
                                strSQL = strSQL & " OR " & "Users.GroupCode = ?"
                            Else
                                strSQL = strSQL & " " & "Users.GroupCode = ?"
                            End If
                            lstParams.Add(strGroup)
                            x = x + 1
                        End While
                        ' The group values are already in lstParams ahead of any search values,
                        ' which matches where their ? markers sit in the text.
                        strSQL = strSQL & ") "
                    End If

                End If

                ' eventID  not null.
                For x = 0 To 2
                    ' The For loop resets x, so the group counter above does not affect this loop.
                    If intEventIDs(x) > 0 Then
                        intEventCount = intEventCount + 1
                    End If
                Next

                ' eventID.
                If intEventCount > 0 Then
                    ' Writes one " JobInfo.EventID = n" for each positive ID among the first
                    ' three, with OR between them, using the same count-down as the count query.
                    strSQL = strSQL & " AND ( "
                    For x = 0 To 2
                        If intEventIDs(x) > 0 Then
                            strSQL = strSQL & " JobInfo.EventID = " & intEventIDs(x)
                            If intEventCount > 1 Then
                                strSQL = strSQL & " OR "
                            End If
                            intEventCount = intEventCount - 1
                        End If
                    Next
                    strSQL = strSQL & " )"
                End If

                'generate including search words
                If Not strSearchWords = "" Then

                    ' get all Event_IDs whose messages contain the search words
                    arrEventID = GetEventIDContainSearchWord(strSearchWords, strCurSessionID)
                    Dim strSearchPattern As String = "%" & strSearchWords & "%"

                    ' The search group is one parenthesized OR chain, so a row passes if any
                    ' single column or any matched event ID fits.
                    strSQL &= " AND ("
                    strSQL = strSQL & " CAST(JobInfo.JobID AS CHAR(11)) like ?"
                    If Not arrEventID Is Nothing AndAlso arrEventID.Length > 0 Then
                        For x = 0 To arrEventID.Length - 1
                            strSQL = strSQL & " OR JobInfo.EventID = " & arrEventID(x)
                        Next
                    End If
                    strSQL = strSQL & " OR JobInfo.UserSerialNo like ?"
                    strSQL = strSQL & " OR JobInfo.UserName like ?"
                    strSQL = strSQL & " OR JobInfo.ComputerName like ?"
                    strSQL = strSQL & " OR JobInfo.IPAddress like ?"
                    strSQL = strSQL & " OR JobInfo.Hostname like ?"
                    strSQL = strSQL & " OR JobInfo.MACAddress like ?"
                    strSQL = strSQL & " OR JobInfo.StartTime like ?"
                    strSQL = strSQL & " OR JobInfo.EventTime like ?"
                    strSQL = strSQL & " OR JobInfo.EndTime like ?"
                    strSQL = strSQL & " OR JobInfo.DocumentName like ?"
                    strSQL = strSQL & " OR CAST(JobInfo.Pages AS CHAR(11)) like ?"
                    strSQL = strSQL & " OR JobInfo.PaperName like ?"
                    strSQL = strSQL & " OR JobInfo.PaperSize like ?"
                    strSQL = strSQL & " OR JobInfo.PrinterName like ?"
                    strSQL = strSQL & " OR JobInfo.PortName like ?"
                    strSQL = strSQL & " OR JobInfo.Application like ?"
                    strSQL = strSQL & " OR JobInfo.OS like ?"
                    strSQL = strSQL & " OR CAST(JobInfo.PagesCurrent AS CHAR(11)) like ?"
                    strSQL = strSQL & " OR JobInfo.ApproverName like ?"
                    strSQL = strSQL & " OR JobInfo.SoftwareVersion like ?"
                    strSQL = strSQL & " OR JobInfo.SettingVersion like ?"
                    strSQL = strSQL & " OR JobInfo.Description like ?"
                    strSQL = strSQL & " )"
                    ' The target is the total number of ? markers, so the number of search values
                    ' added depends on how many group values came first. For example, 3 groups
                    ' plus 23 LIKE markers gives 26 entries, and the last 23 are the pattern.
                    While lstParams.Count < strSQL.Split("?"c).Length - 1
                        lstParams.Add(strSearchPattern)
                    End While
                End If


                ' Order by.
                Select Case chrSortBy
                    ' The Case values are compared as one-character strings. Any other value,
                    ' including an empty character, sorts by EventTime.
                    Case "1" ' Job Id.
                        strSQL = strSQL & " ORDER BY JobInfo.JobID "
                    Case "2" ' Event Type + Event State.
                        strSQL = strSQL & " ORDER BY JobInfo.EventID "
                    Case "3" ' Time Stamp.
                        strSQL = strSQL & " ORDER BY JobInfo.EventTime "
                    Case "4" ' User Name.
                        strSQL = strSQL & " ORDER BY JobInfo.UserName "
                    Case "5" ' Document Name.
                        strSQL = strSQL & " ORDER BY JobInfo.DocumentName "
                    Case "6" ' Pages.
                        strSQL = strSQL & " ORDER BY JobInfo.Pages "
                    Case "7" ' Pages Current.
                        strSQL = strSQL & " ORDER BY JobInfo.PagesCurrent "
                    Case Else
                        strSQL = strSQL & " ORDER BY JobInfo.EventTime "
                End Select

                ' Sort direction.
                If UCase(chrSortAD) = "A" Then
                    ' Only "a" or "A" gives ascending order. Every other value gives descending.
                    strSQL = strSQL & " ASC"
                Else
                    strSQL = strSQL & " DESC"
                End If

                objTraceOperator.AddVariable("strSQL", strSQL)

                ' Created before the lock is taken, so if the lock is not acquired this empty
                ' DataSet is what gets returned.
                Dim objData As New DataSet
                ' The adapter builds its SelectCommand from strSQL and the connection from
                ' GetConnection. Parameters are then added to that command in lstParams order. No
                ' CommandTimeout is set here.
                Dim da As New OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))
                For x = 0 To lstParams.Count - 1
                    da.SelectCommand.Parameters.AddWithValue("@p" & x, lstParams(x))
                Next

                ' Waits at most TimeOutSyn for objSynchDB2, the lock shared with the other fills.
                ' The result goes into blnEnteredOK, which is a member outside this method, not a
                ' local variable.
                blnEnteredOK = System.Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)

                If blnEnteredOK = True Then

                    Try
                        ' A failed Fill is logged here and rethrown, so the method returns
                        ' Nothing.
                        da.Fill(objData)
                    Catch ex As Exception
                        ' LogError
                        EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, "1", ex.Message, "GetJobInfoByAdmin()", EventLogEntryType.Error, 5002)
                        Throw

                    Finally
                        ' Runs after both a successful Fill and a rethrown error, so the lock is
                        ' released exactly once for each successful TryEnter.
                        System.Threading.Monitor.Exit(objSynchDB2)
                    End Try
                End If
                objTraceOperator.AddEndDateTime(Now)
                objTraceOperator.ExportMethodInfo()

                ' Holds the filled rows, or stays empty when nothing matched or the lock was not
                ' acquired.
                Return objData

            Catch ex As Exception
                objTraceOperator.InException = True
                strErrMsg = ex.ToString
                objTraceOperator.AddVariable("Error Message", ex.ToString)
                objTraceOperator.AddEndDateTime(Now)
                objTraceOperator.ExportMethodInfo()

                ' LogError
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, "1", "DB's IP address: " + ReadConfigFile.DBLKeyValue + ". DB's port: " + CStr(ReadConfigFile.DBPortKeyValue) + ". Username: " + ReadConfigFile.DBUIDKeyValue + ". SQL: " + strSQL, "GetJobInfoByAdmin()", EventLogEntryType.Error, 5002)

                ' Any exception, including the rethrown Fill error or a Nothing strGroupCode or
                ' intEventIDs, returns Nothing after the connection details and SQL are written to
                ' the event log.
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Works like GetJobInfoByAdmin, with four differences: there is no DISTINCT, StartTime is
        ''' used for the default and "3" sorts, the command gets intCommandTimeout, and only the
        ''' first lngTop rows of the sorted result are returned. For example, lngTop = 500 appends "
        ''' FETCH FIRST 500 ROWS ONLY ". It returns Nothing on error, and an empty DataSet if the
        ''' lock is not acquired.
        ''' </summary>
        Public Overrides Function GetJobInfoByAdmin_New(ByVal strFromDate As String, ByVal strToDate As String, ByVal strGroupCode As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String, ByVal lngTop As Long) As DataSet

            Dim objTraceOperator As New TraceOperator
            Dim x As Integer
            Dim arrEventID As Integer()
            Dim intEventCount As Integer = 0
            Dim strSQL As String = ""

            Dim objFormatDateTime As New FormatDateTime

            Try
                strFromDate = objFormatDateTime.ConvertToTimeStampFormat(strFromDate)
                strToDate = objFormatDateTime.ConvertToTimeStampFormat(strToDate)

                objTraceOperator.AddStartDateTime(Now)
                objTraceOperator.InException = False
                objTraceOperator.AddMethodName("SPSDB2Provider - GetJobInfoByAdmin_New")

                'Collect all query string
                objTraceOperator.AddVariable("strFromDate", strFromDate)
                objTraceOperator.AddVariable("strToDate", strToDate)
                objTraceOperator.AddVariable("strGroupCode", strGroupCode)
                objTraceOperator.AddVariable("strEventIDs", intEventIDs)
                objTraceOperator.AddVariable("chrSortBy", chrSortBy)
                objTraceOperator.AddVariable("chrSortAD", chrSortAD)

                'Generate the Columns' Name and Data getting from DB.
                'For Admin , generate the list of JobInfo
                Dim lstParams As New List(Of String)
                ' Without DISTINCT, any row the join repeats shows up repeatedly and counts toward
                ' the lngTop limit.
                strSQL = "SELECT JobInfo.*, EventMessage.MessageWeb as EventState" & _
                " FROM JobInfo, EventMessage, Users" & _
                " WHERE "
                strSQL &= "JobInfo.EventID = EventMessage.EventID AND JobInfo.UserSerialNo = Users.SerialNo"

                ' Filter date from - to
                If IsDate(strFromDate) Then
                    strSQL &= " AND JobInfo.StartTime >= '" & strFromDate & "'"
                End If
                If IsDate(strToDate) Then
                    strSQL &= " AND JobInfo.StartTime <= '" & strToDate & "'"
                End If
                ' Group.
                If (strGroupCode.Length > 0) And (strGroupCode <> "") Then
                    Dim strTemp, strGroup As String
                    strTemp = strGroupCode
                    strGroup = ""
                    ' The same "ALL" rule and comma split as GetJobInfoByAdmin. x is still 0 here,
                    ' so the first group code is written without OR.
                    If Left(strGroupCode, 3) <> "ALL" Then
                        strSQL &= " AND ("
                        While strTemp.Length > 0
                            If InStr(strTemp, ",") > 0 Then
                                strGroup = Left(strTemp, InStr(strTemp, ",") - 1)
                                strTemp = Right(strTemp, strTemp.Length - InStr(strTemp, ","))
                            Else
                                strGroup = strTemp
                                strTemp = ""
                            End If
                            If (x > 0) Then
                                strSQL = strSQL & " OR " & "Users.GroupCode = ?"
                            Else
                                strSQL = strSQL & " " & "Users.GroupCode = ?"
                            End If
                            lstParams.Add(strGroup)
                            x = x + 1
                        End While
                        strSQL = strSQL & ") "
                    End If

                End If

                ' eventID  not null.
                For x = 0 To 2
                    If intEventIDs(x) > 0 Then
                        intEventCount = intEventCount + 1
                    End If
                Next

                ' eventID.
                If intEventCount > 0 Then
                    ' Only positive values at indexes 0 to 2 are used. OR goes between them and
                    ' not after the last one.
                    strSQL = strSQL & " AND ( "
                    For x = 0 To 2
                        If intEventIDs(x) > 0 Then
                            strSQL = strSQL & " JobInfo.EventID = " & intEventIDs(x)
                            If intEventCount > 1 Then
                                strSQL = strSQL & " OR "
                            End If
                            intEventCount = intEventCount - 1
                        End If
                    Next
                    strSQL = strSQL & " )"
                End If

                'generate including search words
                If Not strSearchWords = "" Then

                    ' get all Event_IDs whose messages contain the search words
                    arrEventID = GetEventIDContainSearchWord(strSearchWords, strCurSessionID)
                    Dim strSearchPattern As String = "%" & strSearchWords & "%"

                    strSQL &= " AND ("
                    strSQL = strSQL & " CAST(JobInfo.JobID AS CHAR(11)) like ?"
                    If Not arrEventID Is Nothing AndAlso arrEventID.Length > 0 Then
                        For x = 0 To arrEventID.Length - 1
                            strSQL = strSQL & " OR JobInfo.EventID = " & arrEventID(x)
                        Next
                    End If
                    strSQL = strSQL & " OR JobInfo.UserSerialNo like ?"
                    strSQL = strSQL & " OR JobInfo.UserName like ?"
                    strSQL = strSQL & " OR JobInfo.ComputerName like ?"
                    strSQL = strSQL & " OR JobInfo.IPAddress like ?"
                    strSQL = strSQL & " OR JobInfo.Hostname like ?"
                    strSQL = strSQL & " OR JobInfo.MACAddress like ?"
                    strSQL = strSQL & " OR JobInfo.StartTime like ?"
                    strSQL = strSQL & " OR JobInfo.EventTime like ?"
                    strSQL = strSQL & " OR JobInfo.EndTime like ?"
                    strSQL = strSQL & " OR JobInfo.DocumentName like ?"
                    strSQL = strSQL & " OR CAST(JobInfo.Pages AS CHAR(11)) like ?"
                    strSQL = strSQL & " OR JobInfo.PaperName like ?"
                    strSQL = strSQL & " OR JobInfo.PaperSize like ?"
                    strSQL = strSQL & " OR JobInfo.PrinterName like ?"
                    strSQL = strSQL & " OR JobInfo.PortName like ?"
                    strSQL = strSQL & " OR JobInfo.Application like ?"
                    strSQL = strSQL & " OR JobInfo.OS like ?"
                    strSQL = strSQL & " OR CAST(JobInfo.PagesCurrent AS CHAR(11)) like ?"
                    strSQL = strSQL & " OR JobInfo.ApproverName like ?"
                    strSQL = strSQL & " OR JobInfo.SoftwareVersion like ?"
                    strSQL = strSQL & " OR JobInfo.SettingVersion like ?"
                    strSQL = strSQL & " OR JobInfo.Description like ?"
                    strSQL = strSQL & " )"
                    ' Pads lstParams with the search pattern until there is one value per ?
                    ' marker, after any group values already in the list.
                    While lstParams.Count < strSQL.Split("?"c).Length - 1
                        lstParams.Add(strSearchPattern)
                    End While
                End If


                ' Order by.
                Select Case chrSortBy
                    ' The sort column and direction are written before FETCH FIRST, so the row
                    ' limit keeps the first lngTop rows of the sorted result.
                    Case "1" ' Job Id.
                        strSQL = strSQL & " ORDER BY JobInfo.JobID "
                    Case "2" ' Event Type + Event State.
                        strSQL = strSQL & " ORDER BY JobInfo.EventID "
                    Case "3" ' Time Stamp.
                        ' Unlike GetJobInfoByAdmin, the "3" sort and the default sort both use
                        ' StartTime, the same column the date range filters on.
                        strSQL = strSQL & " ORDER BY JobInfo.StartTime "
                    Case "4" ' User Name.
                        strSQL = strSQL & " ORDER BY JobInfo.UserName "
                    Case "5" ' Document Name.
                        strSQL = strSQL & " ORDER BY JobInfo.DocumentName "
                    Case "6" ' Pages.
                        strSQL = strSQL & " ORDER BY JobInfo.Pages "
                    Case "7" ' Pages Current.
                        strSQL = strSQL & " ORDER BY JobInfo.PagesCurrent "
                    Case Else
                        strSQL = strSQL & " ORDER BY JobInfo.StartTime "
                End Select

                ' Sort direction.
                If UCase(chrSortAD) = "A" Then
                    strSQL = strSQL & " ASC"
                Else
                    strSQL = strSQL & " DESC"
                End If
                ' lngTop is written into the text as a number, so it adds no ? marker and no value
                ' to lstParams.
                strSQL = strSQL & " FETCH FIRST " & lngTop & " ROWS ONLY "

                objTraceOperator.AddVariable("strSQL", strSQL)


                Dim objData As New DataSet
                Dim da As New OleDbDataAdapter
                ' An explicit command is built here so that intCommandTimeout can be set before it
                ' becomes the adapter's SelectCommand.
                Dim comm As New OleDbCommand(strSQL, GetConnection(strCurSessionID))
                ' Assign value to CommandTimeout.
                comm.CommandTimeout = Me.intCommandTimeout
                For x = 0 To lstParams.Count - 1
                    comm.Parameters.AddWithValue("@p" & x, lstParams(x))
                Next
                ' The adapter runs this command, with its timeout and positional parameters, when
                ' Fill is called.
                da.SelectCommand = comm

                ' Takes the same objSynchDB2 lock as GetJobInfoByAdmin, so fills from either
                ' method do not run at the same time.
                blnEnteredOK = System.Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)

                ' If the wait times out, Fill is skipped and the empty objData is returned with no
                ' error logged.
                If blnEnteredOK = True Then

                    Try
                        da.Fill(objData)
                    Catch ex As Exception
                        ' LogError
                        EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, "1", ex.Message, "GetJobInfoByAdmin_New()", EventLogEntryType.Error, 5002)
                        Throw
                    Finally
                        ' Releases the lock after both a successful Fill and the logged, rethrown
                        ' error.
                        System.Threading.Monitor.Exit(objSynchDB2)
                    End Try
                End If

                objTraceOperator.AddEndDateTime(Now)
                objTraceOperator.ExportMethodInfo()

                ' Holds at most lngTop rows, and is empty if nothing matched or the lock was not
                ' acquired.
                Return objData

            Catch ex As Exception
                objTraceOperator.InException = True
                strErrMsg = ex.ToString
                objTraceOperator.AddVariable("Error Message", ex.ToString)
                objTraceOperator.AddEndDateTime(Now)
                objTraceOperator.ExportMethodInfo()

                ' LogError
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, "1", "DB's IP address: " + ReadConfigFile.DBLKeyValue _
                           + ". DB's port: " + CStr(ReadConfigFile.DBPortKeyValue) + ". Username: " + ReadConfigFile.DBUIDKeyValue + ". SQL: " + strSQL, "GetJobInfoByAdmin_New()", EventLogEntryType.Error, 5002)

                ' Reached for any exception during building, binding or filling. It is logged with
                ' the connection settings and the SQL text built so far.
                Return Nothing
            End Try
        End Function



    End Class

End Namespace
