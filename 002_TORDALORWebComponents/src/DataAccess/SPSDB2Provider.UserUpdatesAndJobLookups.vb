Imports System.Data.OleDb
Imports TORDALOR.Web.Components.BU.EventLogManagement
Imports TORDALOR.Web.Components.BU.Common
Imports TORDALOR.Web.Components.BU.TraceManagement
Imports TORDALOR.Web.Components.BU.ConfigFileManagement

Namespace DataAccess
    Partial Public Class SPSDB2Provider
        Inherits TORDALORDataProvider

#Region "Read records from DB2 database."

        ''' <summary>
        ''' Returns the users whose approver is strApproverSerialNo, each row carrying every Users
        ''' column plus the approver's own name as ApproverName, sorted by the columns that
        ''' chrSortBy selects. The three direction flags map to fixed columns: AD1 to GroupCode, AD2
        ''' to UserName, AD3 to the approver name. On any exception it logs and returns Nothing;
        ''' when the lock is not obtained it returns a DataSet with no "Users" table.
        ''' </summary>
        Public Overrides Function AppGetUserInfoSort(ByVal strApproverSerialNo As String, ByVal chrSortBy _
                    As Char, ByVal chrSortAD1 As Char, ByVal chrSortAD2 As Char,
                    ByVal chrSortAD3 As Char, ByVal strCurSessionID As String) As DataSet


            ' DEBUG FILE
            Dim objTraceOperator As New TraceOperator
            ' Declared outside the Try so the catch block can put whatever SQL was built so far
            ' into the event log; a failure before the query is built logs an empty SQL string.
            Dim strSQL As String = ""

            ' Rows whose UserName equals this resource text are filtered out of the result through
            ' the first placeholder.
            Dim strUnknownUserName As String = ""

            Try
                ' Workaround for the display of coming down list.
                strUnknownUserName = My.Resources.UnknownUserName

                'DEBUG 
                objTraceOperator.InException = False
                ' Trace entries are collected in this order and only written out by
                ' ExportMethodInfo, which runs on both the normal path and the exception path.
                objTraceOperator.AddStartDateTime(Now())
                objTraceOperator.AddMethodName("SPSDB2Provider-AppGetUserInfoSort()")
                objTraceOperator.AddVariable("strApproverSerialNo", strApproverSerialNo)
                objTraceOperator.AddVariable("chrSortBy", chrSortBy)
                objTraceOperator.AddVariable("chrSortAD1", chrSortAD1)
                objTraceOperator.AddVariable("chrSortAD2", chrSortAD2)
                objTraceOperator.AddVariable("chrSortAD3", chrSortAD3)
                'EndDEBUG   

                strSQL = "SELECT Users.*, Approvers.UserName as ApproverName FROM Users, Users Approvers  "

                ' Users is joined to itself: the alias Approvers is the row whose SerialNo equals
                ' Users.ApproverSerialNo, so a user whose approver serial has no matching Users
                ' row is left out. OleDb binds the two ? marks by position, not by name, so the
                ' AddWithValue calls below must stay in this order.
                strSQL &= " WHERE Approvers.SerialNo = Users.ApproverSerialNo AND Users.UserName <> ?" & _
                                    " AND Users.ApproverSerialNo = ?"
                ' Any flag other than "A" or "a" gives DESC, since UCase folds case, and that
                ' includes a blank char. Example: chrSortBy "3", AD1 "a", AD2 "D", AD3 "x" builds
                ' ORDER BY Approvers.UserName DESC, Users.GroupCode ASC, Users.UserName DESC.
                Select Case (chrSortBy)
                    Case "1"
                        strSQL &= " ORDER BY Users.GroupCode "
                        If UCase(chrSortAD1) = "A" Then
                            strSQL &= " ASC"
                        Else
                            strSQL &= " DESC"
                        End If
                        strSQL &= ", Users.UserName "
                        If UCase(chrSortAD2) = "A" Then
                            strSQL &= " ASC"
                        Else
                            strSQL &= " DESC"
                        End If
                    ' Swaps the two keys of case "1", but each column keeps its own direction
                    ' flag: UserName still follows AD2 and GroupCode follows AD1.
                    Case "2"
                        strSQL &= " ORDER BY Users.UserName "
                        If UCase(chrSortAD2) = "A" Then
                            strSQL &= " ASC"
                        Else
                            strSQL &= " DESC"
                        End If
                        strSQL &= ", Users.GroupCode "
                        If UCase(chrSortAD1) = "A" Then
                            strSQL &= " ASC"
                        Else
                            strSQL &= " DESC"
                        End If
                    ' Only this case sorts by the approver's name first and uses AD3; the other
                    ' cases ignore AD3.
                    Case "3"
                        strSQL &= " ORDER BY Approvers.UserName "
                        If UCase(chrSortAD3) = "A" Then
                            strSQL &= " ASC"
                        Else
                            strSQL &= " DESC"
                        End If
                        strSQL &= ", Users.GroupCode "
                        If UCase(chrSortAD1) = "A" Then
                            strSQL &= " ASC"
                        Else
                            strSQL &= " DESC"
                        End If
                        strSQL &= ", Users.UserName "
                        If UCase(chrSortAD2) = "A" Then
                            strSQL &= " ASC"
                        Else
                            strSQL &= " DESC"
                        End If
                    ' An unrecognised chrSortBy falls back to the same order as "1": GroupCode,
                    ' then UserName.
                    Case Else
                        strSQL &= " ORDER BY Users.GroupCode "
                        If UCase(chrSortAD1) = "A" Then
                            strSQL &= " ASC"
                        Else
                            strSQL &= " DESC"
                        End If
                        strSQL &= ", Users.UserName "
                        If UCase(chrSortAD2) = "A" Then
                            strSQL &= " ASC"
                        Else
                            strSQL &= " DESC"
                        End If
                End Select

                'DEBUG 
                objTraceOperator.AddVariable("strSQL", strSQL)
                'EndDEBUG                      

                Dim myDataSet As New DataSet
                ' GetConnection supplies the connection for this session; Fill opens a closed
                ' connection itself and closes it again afterwards.
                Dim myOleDbDataAdapter As New OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))
                ' Bound to the first ?, the UserName exclusion. If(x, "") turns Nothing into an
                ' empty string before binding; the @ names are labels only.
                myOleDbDataAdapter.SelectCommand.Parameters.AddWithValue("@UserName", If(strUnknownUserName, ""))
                myOleDbDataAdapter.SelectCommand.Parameters.AddWithValue("@ApproverSerialNo", If(strApproverSerialNo, ""))

                ' Database access is serialised through objSynchDB2, and TryEnter waits at most
                ' TimeOutSyn. If the wait times out, Fill is skipped and no exception is raised,
                ' so the method returns the DataSet with no tables.
                blnEnteredOK = System.Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        ' The table is named "Users" inside the DataSet, which is the name callers
                        ' use to reach the rows.
                        myOleDbDataAdapter.Fill(myDataSet, "Users")

                    Catch ex1 As Exception
                        ' The inner catch only rethrows. Its Finally releases the lock before the
                        ' outer catch runs, so the lock is not held while the trace and the event
                        ' log are written.
                        Throw
                    Finally
                        System.Threading.Monitor.Exit(objSynchDB2)
                    End Try
                End If

                'DEBUG
                objTraceOperator.AddEndDateTime(Now())
                objTraceOperator.ExportMethodInfo()
                'EndDEBUG 

                Return myDataSet

            Catch e As Exception
                'DEBUG 
                objTraceOperator.InException = True
                ' e.ToString carries the exception type and stack trace as well as the message.
                objTraceOperator.AddVariable("Error Message", e.ToString)
                objTraceOperator.AddEndDateTime(Now())
                objTraceOperator.ExportMethodInfo()
                'EndDEBUG 

                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " &
                    ReadConfigFile.DBLKeyValue & ". DB's port: " &
                    ReadConfigFile.DBPortKeyValue & ". Username: " &
                    ReadConfigFile.DBUIDKeyValue & ". Password: ********. SQL: " & strSQL, "AppGetUserInfoSort()", EventLogEntryType.Error, 5002)
                ' The event entry above holds the server address, port and user name from
                ' ReadConfigFile, with the password masked, plus the SQL text; bound parameter
                ' values appear there only as ? marks.
                Return Nothing
            End Try
        End Function

#End Region

#Region "Modify records in DB2 database."

        ''' <summary>
        ''' Sets a user's Role to the single character chrRole and reassigns its approver in one
        ''' UPDATE. The affected row count is not read, so a SerialNo that matches no row also
        ''' returns True, as does a lock timeout that skips the statement. False comes only from a
        ''' caught exception, whose text is kept in strErrMsg.
        ''' </summary>
        Public Overrides Function UpdateUserRoleApprover(ByVal strSerialNo As String, ByVal chrRole As Char, ByVal strApproverSerialNo As String, ByVal strCurSessionID As String) As Boolean

            ' DEBUG FILE
            Dim objTraceOperator As New TraceOperator
            Dim strSQL As String = ""


            Try

                'DEBUG 
                objTraceOperator.InException = False
                objTraceOperator.AddStartDateTime(Now())
                objTraceOperator.AddMethodName("SPSDB2Provider-UpdateUserRoleApprover()")
                objTraceOperator.AddVariable("strSerialNo", strSerialNo)
                objTraceOperator.AddVariable("chrRole", chrRole)
                objTraceOperator.AddVariable("strApproverSerialNo", strApproverSerialNo)
                'EndDEBUG 

                strSQL = "UPDATE Users SET Role = ?, ApproverSerialNo = ?"
                ' There are three ? marks, bound in the order Role, ApproverSerialNo, SerialNo by
                ' the AddWithValue calls below.
                strSQL &= " WHERE SerialNo = ?"

                'DEBUG 
                objTraceOperator.AddVariable("strSQL", strSQL)
                'EndDEBUG        

                Dim myOleDbCommand As New OleDbCommand(strSQL, GetConnection(strCurSessionID))
                ' CStr turns the Char into a one-character string, e.g. "A", for the Role column.
                myOleDbCommand.Parameters.AddWithValue("@Role", CStr(chrRole))
                myOleDbCommand.Parameters.AddWithValue("@ApproverSerialNo", If(strApproverSerialNo, ""))
                myOleDbCommand.Parameters.AddWithValue("@SerialNo", If(strSerialNo, ""))

                ' This is the same lock as in the read methods; on timeout ExecuteNonQuery never
                ' runs.
                blnEnteredOK = System.Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        myOleDbCommand.ExecuteNonQuery()

                    Catch ex1 As Exception
                        Throw
                    Finally
                        System.Threading.Monitor.Exit(objSynchDB2)
                    End Try
                End If

                'DEBUG
                objTraceOperator.AddEndDateTime(Now())
                objTraceOperator.ExportMethodInfo()
                'EndDEBUG 

                Return True
            Catch e As Exception
                'DEBUG 
                objTraceOperator.InException = True
                ' strErrMsg keeps the full exception text for callers after False is returned.
                strErrMsg = e.ToString()
                objTraceOperator.AddVariable("Error Message", e.ToString)
                objTraceOperator.AddEndDateTime(Now())
                objTraceOperator.ExportMethodInfo()
                'EndDEBUG 

                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " &
                    ReadConfigFile.DBLKeyValue & ". DB's port: " &
                    ReadConfigFile.DBPortKeyValue & ". Username: " &
                    ReadConfigFile.DBUIDKeyValue & ". Password: ********. SQL: " & strSQL, "UpdateUserRoleApprover()", EventLogEntryType.Error, 5002)
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Changes a password only when strOldPassword matches the stored value. Because the old
        ''' password is part of the WHERE clause, a wrong old password or an unknown SerialNo
        ''' updates zero rows, and the method returns False.
        ''' </summary>
        Public Overrides Function UpdateUserPassword(ByVal strSerialNo As String, ByVal strOldPassword As String, ByVal strNewPassword As String, ByVal strCurSessionID As String) As Boolean

            ' DEBUG FILE
            Dim objTraceOperator As New TraceOperator
            Dim strSQL As String = ""
            ' Stays 0 when the lock times out, so a skipped update also returns False.
            Dim intRows As Integer = 0

            Try

                'DEBUG 
                objTraceOperator.InException = False
                objTraceOperator.AddStartDateTime(Now())
                ' The trace labels this method UserChangePassword and records the serial number
                ' under intUserID, so search the trace output by those labels.
                objTraceOperator.AddMethodName("SPSDB2Provider-UserChangePassword()")
                objTraceOperator.AddVariable("intUserID", strSerialNo)
                ' Both passwords are masked in the trace, and strSQL holds only ? placeholders, so
                ' neither password value reaches the trace or the event log.
                objTraceOperator.AddVariable("strOldPassword", "********")
                objTraceOperator.AddVariable("strNewPassword", "********")
                'EndDEBUG 

                strSQL = "UPDATE Users SET  Password = ?"
                ' The ? marks run in the order new password, SerialNo, old password; the three
                ' parameters below follow that order because OleDb binds by position.
                strSQL &= " WHERE SerialNo = ? AND Password = ?"

                'DEBUG 
                objTraceOperator.AddVariable("strSQL", strSQL)
                'EndDEBUG        

                Dim myOleDbCommand As New OleDbCommand(strSQL, GetConnection(strCurSessionID))
                myOleDbCommand.Parameters.AddWithValue("@NewPassword", If(strNewPassword, ""))
                myOleDbCommand.Parameters.AddWithValue("@SerialNo", If(strSerialNo, ""))
                myOleDbCommand.Parameters.AddWithValue("@OldPassword", If(strOldPassword, ""))

                blnEnteredOK = System.Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        ' ExecuteNonQuery returns the number of rows the UPDATE changed; that
                        ' count is the success test below.
                        intRows = myOleDbCommand.ExecuteNonQuery()

                    Catch ex1 As Exception
                        Throw
                    Finally
                        System.Threading.Monitor.Exit(objSynchDB2)
                    End Try
                End If

                'DEBUG
                objTraceOperator.AddEndDateTime(Now())
                objTraceOperator.ExportMethodInfo()
                'EndDEBUG 

                ' No row changes when the old password does not match.
                Return intRows > 0
            Catch e As Exception
                'DEBUG 
                objTraceOperator.InException = True
                strErrMsg = e.ToString()
                objTraceOperator.AddVariable("Error Message", e.ToString)
                objTraceOperator.AddEndDateTime(Now())
                objTraceOperator.ExportMethodInfo()
                'EndDEBUG 

                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " &
                    ReadConfigFile.DBLKeyValue & ". DB's port: " &
                    ReadConfigFile.DBPortKeyValue & ". Username: " &
                    ReadConfigFile.DBUIDKeyValue & ". Password: ********. SQL: " & strSQL, "UpdateUserPassword()", EventLogEntryType.Error, 5002)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Sets PagesLimitPrinted and PagesLimitAdded to 0 on every row of Users, since the
        ''' statement has no WHERE clause; PagesLimitDefault is left as it is. Returns True unless
        ''' an exception is caught, including when the lock times out and nothing is updated.
        ''' </summary>
        Public Overrides Function ResetUsers(ByVal strCurSessionID As String) As Boolean

            ' DEBUG FILE
            Dim objTraceOperator As New TraceOperator
            Dim strSQL As String = ""

            Try
                objTraceOperator.InException = False
                objTraceOperator.AddStartDateTime(Now())
                objTraceOperator.AddMethodName("SPSDB2Provider-ResetUsers()")
                objTraceOperator.AddVariable("strCurSessionID", strCurSessionID)
                'EndDEBUG   

                strSQL = "UPDATE Users SET PagesLimitPrinted = 0, "
                strSQL &= "PagesLimitAdded = 0"

                objTraceOperator.AddVariable("strSQL", strSQL)

                ' No parameters are bound because the statement has no placeholders.
                Dim myOleDbCommand As New OleDbCommand(strSQL, GetConnection(strCurSessionID))

                blnEnteredOK = System.Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        myOleDbCommand.ExecuteNonQuery()

                    Catch ex1 As Exception
                        Throw
                    Finally
                        System.Threading.Monitor.Exit(objSynchDB2)
                    End Try
                End If

                'DEBUG 
                objTraceOperator.AddEndDateTime(Now())
                objTraceOperator.ExportMethodInfo()
                'EndDEBUG 

                Return True
            Catch e As Exception
                'DEBUG 
                objTraceOperator.InException = True
                strErrMsg = e.ToString()
                objTraceOperator.AddVariable("Error Message", e.ToString)
                objTraceOperator.AddEndDateTime(Now())
                objTraceOperator.ExportMethodInfo()
                'EndDEBUG 

                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " &
                    ReadConfigFile.DBLKeyValue & ". DB's port: " &
                    ReadConfigFile.DBPortKeyValue & ". Username: " &
                    ReadConfigFile.DBUIDKeyValue & ". Password: ********. SQL: " & strSQL, "ResetUsers()", EventLogEntryType.Error, 5002)
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Writes three page counters for one user: intPLD to PagesLimitDefault, intPLA to
        ''' PagesLimitAdded and intPLP to PagesLimitPrinted. The integers go into the SQL text, and
        ''' the serial number is bound as the only parameter. Returns True whether or not a row
        ''' matched.
        ''' </summary>
        Public Overrides Function SetLimitationSettingsPerUser(ByVal intPLD As Integer, ByVal intPLA As Integer, ByVal intPLP As Integer, ByVal strUserSerialNo As String, ByVal strCurSessionID As String) As Boolean

            ' DEBUG FILE
            Dim objTraceOperator As New TraceOperator
            Dim strSQL As String = ""

            Try

                'DEBUG 
                objTraceOperator.InException = False
                objTraceOperator.AddStartDateTime(Now())
                objTraceOperator.AddMethodName("SPSDB2Provider-SetLimitationSettingsPerUser()")
                objTraceOperator.AddVariable("intPLD", intPLD)
                objTraceOperator.AddVariable("intPLA", intPLA)
                objTraceOperator.AddVariable("intPLP", intPLP)
                objTraceOperator.AddVariable("strUserSerialNo", strUserSerialNo)
                objTraceOperator.AddVariable("strCurSessionID", strCurSessionID)
                'EndDEBUG   

                strSQL = "UPDATE Users SET PagesLimitDefault=" & CStr(intPLD) & ", PagesLimitAdded=" & CStr(intPLA) & ", PagesLimitPrinted=" & CStr(intPLP)
                ' Example: intPLD 100, intPLA 20, intPLP 0 gives "UPDATE Users SET
                ' PagesLimitDefault=100, PagesLimitAdded=20, PagesLimitPrinted=0 WHERE
                ' SerialNo=?". The values are Integer, so the text is only digits with an optional
                ' minus sign, and it appears in full in the logged SQL.
                strSQL &= " WHERE SerialNo=?"

                'DEBUG 
                objTraceOperator.AddVariable("strSQL", strSQL)
                'EndDEBUG        

                Dim myOleDbCommand As New OleDbCommand(strSQL, GetConnection(strCurSessionID))
                ' SerialNo is the statement's only ? mark, so this is the only parameter.
                myOleDbCommand.Parameters.AddWithValue("@SerialNo", If(strUserSerialNo, ""))

                blnEnteredOK = System.Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        myOleDbCommand.ExecuteNonQuery()

                    Catch ex1 As Exception
                        Throw
                    Finally
                        System.Threading.Monitor.Exit(objSynchDB2)
                    End Try
                End If

                'DEBUG 
                objTraceOperator.AddEndDateTime(Now())
                objTraceOperator.ExportMethodInfo()
                'EndDEBUG 

                Return True
            Catch e As Exception
                'DEBUG 
                objTraceOperator.InException = True
                strErrMsg = e.ToString()
                objTraceOperator.AddVariable("Error Message", e.ToString)
                objTraceOperator.AddEndDateTime(Now())
                objTraceOperator.ExportMethodInfo()
                'EndDEBUG 

                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " &
                    ReadConfigFile.DBLKeyValue & ". DB's port: " &
                    ReadConfigFile.DBPortKeyValue & ". Username: " &
                    ReadConfigFile.DBUIDKeyValue & ". Password: ********. SQL: " & strSQL, "SetLimitationSettingsPerUser()", EventLogEntryType.Error, 5002)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads the JobInfo rows for one JobID into a "JobInfo" table. The ID is concatenated into
        ''' the SQL text; for example, 42 gives "SELECT * FROM JobInfo WHERE JobID = 42", and as an
        ''' Integer it can carry only digits and a sign. Failures are logged with entry type Warning
        ''' rather than Error, and the method returns Nothing.
        ''' </summary>
        Public Overrides Function GetJobInfoByJobID(ByVal intJobID As Integer, ByVal strCurSessionID As String) As DataSet

            ' DEBUG FILE
            Dim objTraceOperator As New TraceOperator
            Dim strSQL As String = ""

            Try

                'DEBUG 
                objTraceOperator.InException = False
                objTraceOperator.AddStartDateTime(Now())
                objTraceOperator.AddMethodName("SPSDB2Provider-GetJobInfoByJobID()")
                objTraceOperator.AddVariable("intJobID", intJobID)
                'EndDEBUG   

                strSQL = "SELECT * FROM JobInfo WHERE JobID = " & intJobID

                'DEBUG 
                objTraceOperator.AddVariable("strSQL", strSQL)
                'EndDEBUG        

                Dim myDataSet As New DataSet
                ' No parameters are bound; the adapter runs the finished SQL text as it is.
                Dim myOleDbDataAdapter As New OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))

                blnEnteredOK = System.Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        ' If TryEnter timed out, this Fill is skipped and the DataSet comes back
                        ' without a "JobInfo" table.
                        myOleDbDataAdapter.Fill(myDataSet, "JobInfo")

                    Catch ex1 As Exception
                        Throw
                    Finally
                        System.Threading.Monitor.Exit(objSynchDB2)
                    End Try
                End If

                'DEBUG
                objTraceOperator.AddEndDateTime(Now())
                objTraceOperator.ExportMethodInfo()
                'EndDEBUG 

                Return myDataSet

            Catch e As Exception
                'DEBUG 
                objTraceOperator.InException = True
                strErrMsg = e.ToString()
                objTraceOperator.AddVariable("Error Message", e.ToString)
                objTraceOperator.AddEndDateTime(Now())
                objTraceOperator.ExportMethodInfo()
                'EndDEBUG 

                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " &
                    ReadConfigFile.DBLKeyValue & ". DB's port: " &
                    ReadConfigFile.DBPortKeyValue & ". Username: " &
                    ReadConfigFile.DBUIDKeyValue & ". Password: ********. SQL: " & strSQL, "GetJobInfoByJobID()", EventLogEntryType.Warning, 5002)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Finds the newest job, by highest JobID, whose user serial number, IP address and start
        ''' time all match exactly, and returns its JobInfo row. strStartTime is first converted by
        ''' ConvertToTimeStampFormat, and the converted value is the one that gets bound and traced.
        ''' </summary>
        Public Overrides Function GetJobInfoByUserSerialNoAndStartTime(ByVal strUserSerialNo As String, ByVal strIPAddress As String, ByVal strStartTime As String, ByVal strCurSessionID As String) As DataSet

            ' DEBUG FILE
            Dim objTraceOperator As New TraceOperator
            Dim strSQL As String = ""

            Dim objFormatDateTime As New FormatDateTime

            Try

                ' The conversion runs inside the Try, so any exception it raises is logged and the
                ' method returns Nothing.
                strStartTime = objFormatDateTime.ConvertToTimeStampFormat(strStartTime)

                'DEBUG 
                objTraceOperator.InException = False
                objTraceOperator.AddStartDateTime(Now())
                objTraceOperator.AddMethodName("SPSDB2Provider-GetJobInfoByUserSerialNoAndStartTime()")
                ' strIPAddress is not traced; only the serial number, under the label intUserID,
                ' and the converted start time are.
                objTraceOperator.AddVariable("intUserID", strUserSerialNo)
                objTraceOperator.AddVariable("strStartTime", strStartTime)
                'EndDEBUG   

                strSQL = "SELECT * FROM JobInfo, "
                ' The derived table v holds one row with MAX(JobID) over the matching jobs, and
                ' joining on it keeps only that job. When nothing matches, MAX yields NULL, no
                ' JobInfo row joins, and the table comes back empty. SELECT * also returns v's
                ' idmax column next to the JobInfo columns.
                strSQL &= "(SELECT MAX(JobID) AS idmax FROM JobInfo "
                strSQL &= "WHERE UserSerialNo = ?"
                ' The ? marks run in the order UserSerialNo, IPAddress, StartTime, and the three
                ' AddWithValue calls below must keep that order.
                strSQL &= " AND IPAddress = ? AND StartTime = ?) v "
                strSQL &= "WHERE JobInfo.jobid=v.idmax"

                'DEBUG 
                objTraceOperator.AddVariable("strSQL", strSQL)
                'EndDEBUG        

                Dim myDataSet As New DataSet
                Dim myOleDbDataAdapter As New OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))
                myOleDbDataAdapter.SelectCommand.Parameters.AddWithValue("@UserSerialNo", If(strUserSerialNo, ""))
                myOleDbDataAdapter.SelectCommand.Parameters.AddWithValue("@IPAddress", If(strIPAddress, ""))
                myOleDbDataAdapter.SelectCommand.Parameters.AddWithValue("@StartTime", If(strStartTime, ""))

                ' On timeout no query runs, and the caller receives a DataSet without a "JobInfo"
                ' table instead of an empty one.
                blnEnteredOK = System.Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        myOleDbDataAdapter.Fill(myDataSet, "JobInfo")

                    Catch ex1 As Exception
                        Throw
                    Finally
                        System.Threading.Monitor.Exit(objSynchDB2)
                    End Try
                End If

                'DEBUG
                objTraceOperator.AddEndDateTime(Now())
                objTraceOperator.ExportMethodInfo()
                'EndDEBUG 

                Return myDataSet

            Catch e As Exception
                'DEBUG 
                objTraceOperator.InException = True
                strErrMsg = e.ToString()
                objTraceOperator.AddVariable("Error Message", e.ToString)
                objTraceOperator.AddEndDateTime(Now())
                objTraceOperator.ExportMethodInfo()
                'EndDEBUG 

                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " &
                    ReadConfigFile.DBLKeyValue & ". DB's port: " &
                    ReadConfigFile.DBPortKeyValue & ". Username: " &
                    ReadConfigFile.DBUIDKeyValue & ". Password: ********. SQL: " & strSQL, "GetJobInfoByUserSerialNoAndStartTime()", EventLogEntryType.Error, 5002)
                ' Nothing means an exception was caught and logged, while an empty "JobInfo" table
                ' means the query ran and found no matching job.
                Return Nothing
            End Try
        End Function

#End Region

    End Class
End Namespace
