' Keeps a fixed-size pool of IBM DB2 OLE DB connections, keyed by session ID and shared by every
' instance, and runs user and group-code queries against a Users table for the data-provider base
' class. Pool slots live in two parallel Shared arrays. CreateConnection or GetConnection claims
' the first empty slot under the shared lock objSynchDB2 and pairs it with a session ID.
' GetConnection reuses a session's slot and reopens it if closed, and ClearConnection closes and
' frees the slot. Query methods build SQL with positional ? parameters, fetch their session's
' connection through GetConnection, and run each Fill or ExecuteNonQuery while holding the same
' lock. Failures are traced through TraceOperator and written to the event log with the password
' masked, and most query methods then return Nothing.
Imports System.Configuration.ConfigurationSettings
Imports System.Web.HttpServerUtility
Imports System.Web.HttpContext
Imports System.Threading

Imports System.Web.Mail
Imports TORDALOR.Web.Components.BU.TraceManagement
Imports TORDALOR.Web.Components.BU.XmlDOMManagement
Imports TORDALOR.Web.Components.BU.EventLogManagement
Imports TORDALOR.Web.Components.BU.FileManagement
Imports TORDALOR.Web.Components.BU.ConfigFileManagement

Namespace DataAccess
Partial Public Class SPSDB2Provider
    Inherits TORDALORDataProvider

    ''' <summary>
    ''' Shared by all instances; it guards slot claims in the pool and serializes every Fill and
    ''' ExecuteNonQuery below, so database calls from different sessions never overlap.
    ''' </summary>
    Public Shared objSynchDB2 As New Object
    ''' <summary>
    ''' Holds the result of the latest Monitor.TryEnter; a query runs only when it is True.
    ''' </summary>
    Private blnEnteredOK As Boolean
    ''' <summary>
    ''' With Timeout.Infinite, Monitor.TryEnter waits until the lock is free instead of giving up.
    ''' </summary>
    Private TimeOutSyn As Integer = Timeout.Infinite
    Private intCommandTimeout As Integer = 300

    ''' <summary>
    ''' VB array bounds are inclusive, so the arrays below have MAX_CONNECTION + 1 slots: with 1000
    ''' that is 1001, indexes 0 to 1000.
    ''' </summary>
    Public Shared MAX_CONNECTION As Integer = 1000
    ''' <summary>
    ''' Slot i pairs with strSessionID(i). A Nothing entry marks a free slot, and both arrays are
    ''' Shared, so every provider instance sees one pool.
    ''' </summary>
    Public Shared oledbConn(MAX_CONNECTION) As OleDb.OleDbConnection
    ''' <summary>
    ''' Session ID owning the connection at the same index; Nothing when the slot is free.
    ''' </summary>
    Public Shared strSessionID(MAX_CONNECTION) As String
    ''' <summary>
    ''' GetGroupCodes writes ToString of the exception here, including its stack trace.
    ''' </summary>
    Private strErrMsg As String = ""

    ''' <summary>
    ''' Holds the full exception text of the last failure a provider method recorded.
    ''' </summary>
    Public Property GetErrMsg() As String
        Get
            Return strErrMsg
        End Get
        Set(ByVal Value As String)
            strErrMsg = Value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilt from the configuration on every read, so a configuration change takes effect on the
    ''' next connection. With location L and port P the result starts
    ''' "Location=L:P;Provider=IBMDADB2; Mode=ReadWrite;" and then adds Data Source, User ID and
    ''' Password.
    ''' </summary>
    Public ReadOnly Property ConnString() As String
        Get
            Dim intPort As Integer
            Dim strConnSQL As String = ""
            Dim strLocation As String = ReadConfigFile.DBLKeyValue
            intPort = ReadConfigFile.DBPortKeyValue
            Dim strUID As String = ReadConfigFile.DBUIDKeyValue
            Dim strPassword As String = ReadConfigFile.DBPKeyValue
            strConnSQL = "Location=" & strLocation & ":" & intPort
            strConnSQL = strConnSQL & ";Provider=IBMDADB2; Mode=ReadWrite; Persist Security Info=True; Data Source=" & ReadConfigFile.DBNKeyValue & "; "
            strConnSQL = strConnSQL & "User ID=" & strUID & "; Password=" & strPassword
            ' The trace copy swaps "; Password=" plus the real password for "; Password=*****", so
            ' the secret never reaches the trace; the returned string still carries it.
            If TraceLog.intLevel = 3 Then
                Dim obTraceDBProvider As New TraceOperator
                obTraceDBProvider.InException = False
                obTraceDBProvider.AddMethodName("SPSDB2Provider - ConnString()")
                obTraceDBProvider.AddStartDateTime(Now)
                obTraceDBProvider.AddVariable("strConnSQL", Replace(strConnSQL, "; Password=" & strPassword, "; Password=*****"))
                obTraceDBProvider.AddEndDateTime(Now)
                obTraceDBProvider.ExportMethodInfo()
            End If
            Return strConnSQL
        End Get
    End Property

    ''' <summary>
    ''' Drops both Shared arrays outright and leaves them Nothing instead of closing each
    ''' connection. The slot loops in the other methods then fail on .Length and land in their Catch
    ''' blocks.
    ''' </summary>
    Public Sub ClearConnection()
        Try
            oledbConn = Nothing
            strSessionID = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Claims a slot without first checking whether the session already owns one. A repeated call
    ''' takes a second slot; GetConnection returns the lowest-index match and ClearConnection frees
    ''' only that one.
    ''' </summary>
    Public Sub CreateConnection(ByVal strCurrentSessionID As String)
        Dim obTraceDBProvider As New TraceOperator
        Dim intOLength As Integer
        Dim i As Integer
        Try
            obTraceDBProvider.AddStartDateTime(Now)
            obTraceDBProvider.InException = False
            obTraceDBProvider.AddMethodName("SPSDB2Provider-CreateConnection()")
            SyncLock objSynchDB2
                ' Length - 1 is the last index, 1000 for the default size, so the whole array is
                ' scanned.
                intOLength = oledbConn.Length - 1
                For i = 0 To intOLength
                    If oledbConn(i) Is Nothing Then
                        ' The slot is filled before Open, so a failed Open leaves the session
                        ' paired with a closed connection. GetConnection later finds that slot and
                        ' retries Open on it.
                        oledbConn(i) = New OleDb.OleDbConnection(ConnString)
                        strSessionID(i) = strCurrentSessionID
                        obTraceDBProvider.AddVariable("Connection String", Replace(ConnString, "; Password=" & ReadConfigFile.DBPKeyValue, "; Password=*****"))
                        obTraceDBProvider.AddVariable("Session ID", strCurrentSessionID)
                        ' Exit For stops after the first free slot; when every slot is taken the
                        ' loop ends and nothing happens.
                        oledbConn(i).Open()
                        Exit For
                    End If
                Next
            End SyncLock
            If TraceLog.intLevel = 3 Then
                obTraceDBProvider.AddEndDateTime(Now)
                obTraceDBProvider.ExportMethodInfo()
            End If
        Catch exp As Exception
            ' Open failures land here, so the session ID is logged to the trace but not to the
            ' event log. The event log entry lists location, port and user with the password
            ' masked.
            obTraceDBProvider.InException = False
            obTraceDBProvider.AddVariable("Error Message", exp.Message)
            EventLogOperator.WriteEntry(My.Resources.EventLogMessage5001, "1", "DB's IP address: " & ReadConfigFile.DBLKeyValue + ". DB's port: " + CStr(ReadConfigFile.DBPortKeyValue) + ". Username: " + ReadConfigFile.DBUIDKeyValue + ". Password: *****", "CreateConnection()", EventLogEntryType.Error, 5001)
            If TraceLog.intLevel = 3 Then
                obTraceDBProvider.InException = True
                obTraceDBProvider.AddEndDateTime(Now)
                obTraceDBProvider.ExportMethodInfo()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns the session's pooled connection and opens it if closed. If the session has none, it
    ''' claims a free slot, or it returns Nothing when the pool is full or any step throws.
    ''' </summary>
    Public Function GetConnection(ByVal strCurrentSessionID As String) As System.Data.OleDb.OleDbConnection
        Dim obTraceDBProvider As New TraceOperator
        Dim intOLength As Integer
        Dim i As Integer
        Try
            ' This first scan is made without the lock. It only reads the arrays to find a slot
            ' the session already owns.
            intOLength = oledbConn.Length - 1
            For i = 0 To intOLength
                ' VB's = treats Nothing and "" as equal, so an empty session ID matches the first
                ' free slot. Its connection is Nothing, the State access throws, and the Catch
                ' returns Nothing.
                If strSessionID(i) = strCurrentSessionID Then
                    If oledbConn(i).State = ConnectionState.Closed Then
                        oledbConn(i).Open()
                        If TraceLog.intLevel = 3 Then
                            obTraceDBProvider.AddStartDateTime(Now)
                            obTraceDBProvider.InException = False
                            obTraceDBProvider.AddMethodName("SPSDB2Provider-GetConnection()")
                            obTraceDBProvider.AddVariable("ID", i)
                            obTraceDBProvider.AddEndDateTime(Now)
                            obTraceDBProvider.ExportMethodInfo()
                        End If
                    End If
                    ' An already open connection is returned as is; it stays in the pool until
                    ' ClearConnection.
                    Return oledbConn(i)
                End If
            Next

            ' The free slot is claimed under the shared lock, so two sessions never take the same
            ' one.
            SyncLock objSynchDB2
                ' The scan is repeated under the lock, so a slot freed or claimed since the first
                ' pass is seen correctly.
                intOLength = oledbConn.Length - 1
                For i = 0 To intOLength
                    If oledbConn(i) Is Nothing Then

                        oledbConn(i) = New OleDb.OleDbConnection(ConnString)
                        strSessionID(i) = strCurrentSessionID
                        If TraceLog.intLevel = 3 Then
                            obTraceDBProvider.AddStartDateTime(Now)
                            obTraceDBProvider.InException = False
                            obTraceDBProvider.AddMethodName("SPSDB2Provider-GetConnection()")
                            obTraceDBProvider.AddVariable("Connection String", Replace(ConnString, "; Password=" & ReadConfigFile.DBPKeyValue, "; Password=*****"))
                            obTraceDBProvider.AddVariable("Session ID", strCurrentSessionID)
                            obTraceDBProvider.AddEndDateTime(Now)
                            obTraceDBProvider.ExportMethodInfo()
                        End If
                        ' If Open throws, the slot stays claimed with a closed connection, and the
                        ' next call for this session retries Open through the first loop.
                        oledbConn(i).Open()
                        Return oledbConn(i)
                    End If
                Next
            End SyncLock
        Catch exp As Exception
            ' Claim or Open failures are logged here; the method then falls through to Return
            ' Nothing.
            EventLogOperator.WriteEntry(My.Resources.EventLogMessage5001, "1", "DB's IP address: " & ReadConfigFile.DBLKeyValue + ". DB's port: " + CStr(ReadConfigFile.DBPortKeyValue) + ". Username: " + ReadConfigFile.DBUIDKeyValue + ". Password: *****", "GetConnection()", EventLogEntryType.Error, 5001)
            If TraceLog.intLevel = 3 Then
                obTraceDBProvider.AddVariable("Error Message", exp.Message)
                obTraceDBProvider.InException = True
                obTraceDBProvider.AddEndDateTime(Now)
                obTraceDBProvider.ExportMethodInfo()
            End If
        End Try
        ' Reached when every slot is taken or after a logged exception; callers passing this to an
        ' adapter get a failing Fill.
        Return Nothing
    End Function

    ''' <summary>
    ''' Frees the first slot owned by the session so the slot can be claimed again. All exceptions
    ''' are swallowed, including Close on a slot that was never opened.
    ''' </summary>
    Public Sub ClearConnection(ByVal strCurrentSessionID As String)
        Try
            Dim obTraceDBProvider As New TraceOperator
            Dim i As Integer
            SyncLock objSynchDB2
                For i = 0 To strSessionID.Length - 1
                    ' An empty session ID also matches a free slot here; Close on its Nothing
                    ' connection throws, and the outer Catch hides it.
                    If strSessionID(i) = strCurrentSessionID Then
                        oledbConn(i).Close()
                        oledbConn(i) = Nothing
                        strSessionID(i) = Nothing
                        If TraceLog.intLevel = 3 Then
                            obTraceDBProvider.AddStartDateTime(Now)
                            obTraceDBProvider.AddMethodName("CloseConnection()")
                            obTraceDBProvider.AddVariable("Session ID", strCurrentSessionID)
                            obTraceDBProvider.AddEndDateTime(Now)
                            obTraceDBProvider.ExportMethodInfo()
                        End If
                        ' Return inside SyncLock still releases the lock; the trace export below
                        ' runs only when no slot matched.
                        Return
                    End If
                Next
            End SyncLock
            obTraceDBProvider.AddEndDateTime(Now)
            obTraceDBProvider.ExportMethodInfo()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Uses a private connection built from ConnString, not the session pool, and closes it before
    ''' returning. The session ID is not used.
    ''' </summary>
    Public Overrides Function GetGroupCodes(ByVal strCurSessionID As String) As DataSet
        Dim strSQL As String = ""
        Dim strUnknownUserName As String = ""

        Try
            strUnknownUserName = My.Resources.UnknownUserName
            ' DISTINCT plus ORDER BY yields each group code once in ascending order. Rows whose
            ' GroupCode equals the UnknownUserName resource are left out.
            strSQL = "SELECT DISTINCT GroupCode FROM Users WHERE GroupCode <> ? ORDER BY GroupCode ASC"
            Dim objUsersDS As New DataSet
            Dim objOleDBConn As New OleDb.OleDbConnection(ConnString)
            objOleDBConn.Open()
            Dim objOleDBDa As New OleDb.OleDbDataAdapter(strSQL, objOleDBConn)
            ' If maps a Nothing resource value to "", so the parameter is never null.
            objOleDBDa.SelectCommand.Parameters.AddWithValue("GroupCode", If(strUnknownUserName, ""))

            ' Fill errors are swallowed, so a failed query returns an empty DataSet rather than
            ' Nothing.
            Try
                objOleDBDa.Fill(objUsersDS, "Users")
            Catch Exp As Exception
            Finally

            End Try
            ' Not reached if Open or adapter setup throws; those cases go to the Catch, which
            ' records strErrMsg and returns Nothing.
            objOleDBConn.Close()

            Return objUsersDS
        Catch exc As Exception
            strErrMsg = exc.ToString
            EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, "1", "DB's IP address: " + ReadConfigFile.DBLKeyValue + ". DB's port: " + CStr(ReadConfigFile.DBPortKeyValue) + ". Username: " + ReadConfigFile.DBUIDKeyValue + ". Password: *****" + ". SQL: " + strSQL, "GetGroupCodes()", EventLogEntryType.Error, 5002)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts one fixed row with twelve positional values, so it depends on the Users column
    ''' order. A failed insert is caught by the inner Catch, and the result is still True; False
    ''' comes only from errors outside it, such as building the command.
    ''' </summary>
    Public Overrides Function CreateUnknownUser(ByVal strCurSessionID As String) As Boolean

        Dim objTraceUM As New TraceOperator
        Dim strSQL As String = ""

        Try
            objTraceUM.AddStartDateTime(Now)
            objTraceUM.InException = False
            objTraceUM.AddMethodName("CreateUnknownUser()")
            strSQL = "INSERT INTO Users VALUES('ISec_unknown','','ISec_unknown','password','',0,100,0,0,'0','0','0')"

            objTraceUM.AddVariable("strSQL", strSQL)
            ' GetConnection runs before the lock is taken, and it takes the same lock itself for
            ' slot claims.
            Dim objOleDBComm As New OleDb.OleDbCommand(strSQL, GetConnection(strCurSessionID))
            ' With an infinite timeout TryEnter blocks until the lock is free and returns True, so
            ' the insert runs whenever this line is reached.
            blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
            If blnEnteredOK Then
                Try
                    objOleDBComm.ExecuteNonQuery()
                Catch ex As Exception
                Finally
                    ' Finally releases the lock even when ExecuteNonQuery throws, so later queries
                    ' are not blocked.
                    Monitor.Exit(objSynchDB2)
                End Try
            End If
            objTraceUM.AddEndDateTime(Now)
            objTraceUM.ExportMethodInfo()
            Return True
        Catch exp As Exception
            objTraceUM.AddVariable("Error Message", exp.Message)
            objTraceUM.InException = True
            objTraceUM.AddEndDateTime(Now)
            objTraceUM.ExportMethodInfo()

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the Users rows whose SerialNo equals the parameter, in a table named "Users". Any
    ''' error is traced, logged to the event log with the SQL text, and turned into Nothing.
    ''' </summary>
    Public Overrides Function GetUserInfoBySerialNo(ByVal strSerialNo As String, ByVal strCurSessionID As String) As DataSet
        Dim objTraceUM As New TraceOperator
        Dim strSQL As String = ""
        Try
            objTraceUM.AddStartDateTime(Now)
            objTraceUM.InException = False
            objTraceUM.AddMethodName("SPSDB2Provider-GetUserInfoDS()")
            objTraceUM.AddVariable("strSerialNo", strSerialNo)

            strSQL = "SELECT * FROM Users WHERE SerialNo = ?"
            objTraceUM.AddVariable("strSQL", strSQL)
            Dim objUsersDS As New DataSet
            ' If GetConnection returns Nothing, the adapter has no connection. Fill then throws,
            ' and the Catch below logs it and returns Nothing.
            Dim objUsersDA As New OleDb.OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))
            ' A Nothing serial number is sent as "", so it matches rows with an empty SerialNo
            ' rather than raising an error.
            objUsersDA.SelectCommand.Parameters.AddWithValue("SerialNo", If(strSerialNo, ""))

            blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
            If blnEnteredOK Then
                Try
                    objUsersDA.Fill(objUsersDS, "Users")
                Catch Exp As Exception
                    ' Rethrow after Finally releases the lock, so the outer Catch reports the
                    ' error and returns Nothing.
                    Throw
                Finally
                    Monitor.Exit(objSynchDB2)
                End Try
            End If
            objTraceUM.AddEndDateTime(Now)
            objTraceUM.ExportMethodInfo()

            ' An unmatched serial number returns a DataSet whose "Users" table has no rows, not
            ' Nothing.
            Return objUsersDS
        Catch exp As Exception
            objTraceUM.InException = True
            objTraceUM.AddVariable("Error Message", exp.Message)
            objTraceUM.AddEndDateTime(Now)
            objTraceUM.ExportMethodInfo()
            EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, "1", "DB's IP address: " + ReadConfigFile.DBLKeyValue + ". DB's port: " + CStr(ReadConfigFile.DBPortKeyValue) + ". Username: " + ReadConfigFile.DBUIDKeyValue + ". Password: *****" + ". SQL: " + strSQL, "GetUserInfoBySerialNo()", EventLogEntryType.Error, 5002)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Finds users by name, matching case exactly or ignoring case, as the configuration flag
    ''' decides. Errors are traced with the full exception text and logged before returning Nothing.
    ''' </summary>
    Public Overrides Function GetUserInfoByUserName(ByVal strUserName As String, ByVal strCurSessionID As String) As DataSet

        Dim objTraceUM As New TraceOperator
        Dim strSQL As String = ""
        Try
            objTraceUM.AddStartDateTime(Now)
            objTraceUM.InException = False
            objTraceUM.AddMethodName("SPSDB2Provider-GetUserInfoByUserName()")
            objTraceUM.AddVariable("strUserName", strUserName)
            Dim objUsersDS As New DataSet
            Dim objUsersDA As OleDb.OleDbDataAdapter
            Dim strParam As String
            strSQL = "SELECT * FROM Users WHERE "
            ' When the flag is True the match is exact. Otherwise both sides are lowercased, so
            ' "AbC" is sent as "abc" and compared with Lower(UserName).
            If ReadConfigFile.UCKeyValue Then
                strSQL = strSQL + "UserName = ?"
                strParam = If(strUserName, "")
            Else
                strSQL = strSQL + "Lower(UserName) = ?"
                strParam = LCase(If(strUserName, ""))
            End If
            objTraceUM.AddVariable("strSQL", strSQL)
            objUsersDA = New OleDb.OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))
            objUsersDA.SelectCommand.Parameters.AddWithValue("UserName", strParam)

            ' The Fill is serialized on the shared lock. A failure is rethrown after the lock is
            ' released and is handled by the outer Catch.
            blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
            If blnEnteredOK Then
                Try
                    objUsersDA.Fill(objUsersDS, "Users")
                Catch Exp As Exception
                    Throw
                Finally
                    Monitor.Exit(objSynchDB2)
                End Try
            End If
            objTraceUM.AddEndDateTime(Now)
            objTraceUM.ExportMethodInfo()

            Return objUsersDS
        Catch exp As Exception
            objTraceUM.InException = True
            objTraceUM.AddVariable("Error Message", exp.ToString)
            objTraceUM.AddEndDateTime(Now)
            objTraceUM.ExportMethodInfo()

            EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, "1", "DB's IP address: " + ReadConfigFile.DBLKeyValue + ". DB's port: " + CStr(ReadConfigFile.DBPortKeyValue) + ". Username: " + ReadConfigFile.DBUIDKeyValue + ". Password: *****" + ". SQL: " + strSQL, "GetUserInfoByUserName()", EventLogEntryType.Error, 5002)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists users joined to their approver for an admin view. The list is filtered by a
    ''' comma-separated group list and sorted by one of three key orders, with each key ascending or
    ''' descending.
    ''' </summary>
    Public Overrides Function AdminGetUserInfoSort(ByVal strGroupCode As String, ByVal chrSortBy As Char, ByVal chrSortAD1 As Char, ByVal chrSortAD2 As Char, ByVal chrSortAD3 As Char, ByVal strCurSessionID As String) As DataSet
        Dim objTraceUM As New TraceOperator
        Dim strSQL As String = ""
        Dim strUnknownUserName As String = ""

        strUnknownUserName = My.Resources.UnknownUserName

        Try
            objTraceUM.InException = False
            objTraceUM.AddStartDateTime(Now)
            objTraceUM.AddMethodName("SPSDB2Provider-AdminGetUserInfoSort()")
            objTraceUM.AddVariable("strGroupCode", strGroupCode)
            objTraceUM.AddVariable("chrSortBy", chrSortBy)
            objTraceUM.AddVariable("chrSortAD1", chrSortAD1)
            objTraceUM.AddVariable("chrSortAD2", chrSortAD2)
            objTraceUM.AddVariable("chrSortAD3", chrSortAD3)

            Dim lstParams As New List(Of String)
            ' The comma join plus the WHERE condition acts as an inner join, so users whose
            ' ApproverSerialNo matches no SerialNo are left out. AppLogin carries the approver's
            ' UserName.
            strSQL = "SELECT Users.*, Approvers.UserName as AppLogin FROM Users, Users Approvers  "
            strSQL = strSQL & " WHERE Approvers.SerialNo = Users.ApproverSerialNo AND Users.UserName <> ?"
            ' Parameters are positional, so lstParams must be filled in the same order as the ?
            ' marks appear in strSQL; the names p0, p1 added later do not affect binding.
            lstParams.Add(If(strUnknownUserName, ""))
            ' A Nothing group code throws here, and the Catch returns Nothing; an empty string
            ' skips the group filter.
            If strGroupCode.Length > 0 Then
                Dim strTmp As String = strGroupCode
                Dim strS As String = ""
                ' The comparison is case-sensitive under the default Option Compare Binary, so any
                ' value starting with "ALL" drops the filter and "all" does not.
                If Left(strGroupCode, 3) <> "ALL" Then
                    strSQL += " AND ("
                    Dim iOR As Integer = 0
                    ' Splits at each comma. "A1,B2" yields "A1", then Right keeps 5 - 3 = 2
                    ' characters, "B2", giving "( Users.GroupCode = ? OR Users.GroupCode = ?)". A
                    ' trailing comma adds nothing; ",B2" adds an empty-string group first.
                    Do Until strTmp.Length <= 0
                        If InStr(strTmp, ",") > 0 Then
                            strS = Left(strTmp, InStr(strTmp, ",") - 1)
                            strTmp = Right(strTmp, strTmp.Length - InStr(strTmp, ","))
                        Else
                            strS = strTmp
                            strTmp = ""
                        End If
                        If iOR > 0 Then
                            strSQL = strSQL & " OR Users.GroupCode = ?"
                        Else
                            strSQL = strSQL & " Users.GroupCode = ?"
                        End If
                        lstParams.Add(strS)
                        iOR += 1
                    Loop
                    strSQL = strSQL & ") "
                End If
            End If
            ' A sort flag equal to "A" or "a" gives ASC, and any other character gives DESC.
            ' Option "1" and the Else branch build the same clause.
            Select Case chrSortBy
                Case "1"c '" Order by GroupCode"
                    strSQL += " ORDER BY Users.GroupCode "
                    If UCase(chrSortAD1) = "A" Then
                        strSQL = strSQL & " ASC"
                    Else
                        strSQL = strSQL & " DESC"
                    End If
                    strSQL = strSQL & ", Users.UserName "
                    If UCase(chrSortAD2) = "A" Then
                        strSQL = strSQL & " ASC"
                    Else
                        strSQL = strSQL & " DESC"
                    End If
                Case "2"c '" Order By UserName"
                    strSQL += " ORDER BY Users.UserName "
                    If UCase(chrSortAD2) = "A" Then
                        strSQL = strSQL & " ASC"
                    Else
                        strSQL = strSQL & " DESC"
                    End If
                    strSQL = strSQL & ", Users.GroupCode "
                    If UCase(chrSortAD1) = "A" Then
                        strSQL = strSQL & " ASC"
                    Else
                        strSQL = strSQL & " DESC"
                    End If
                ' Sorts by approver, then group, then user name. For example, AD1 'a', AD2 'd' and
                ' AD3 'x' give "ORDER BY Approvers.UserName DESC, Users.GroupCode ASC,
                ' Users.UserName DESC".
                Case "3"c '"Order By Approver UserName"
                    strSQL += " ORDER BY Approvers.UserName "
                    If UCase(chrSortAD3) = "A" Then
                        strSQL = strSQL & " ASC"
                    Else
                        strSQL = strSQL & " DESC"
                    End If
                    strSQL = strSQL & ", Users.GroupCode "
                    If UCase(chrSortAD1) = "A" Then
                        strSQL = strSQL & " ASC"
                    Else
                        strSQL = strSQL & " DESC"
                    End If
                    strSQL = strSQL & ", Users.UserName "
                    If UCase(chrSortAD2) = "A" Then
                        strSQL = strSQL & " ASC"
                    Else
                        strSQL = strSQL & " DESC"
                    End If
                Case Else '" Order by GroupCode"
                    strSQL += " ORDER BY Users.GroupCode "
                    If UCase(chrSortAD1) = "A" Then
                        strSQL = strSQL & " ASC"
                    Else
                        strSQL = strSQL & " DESC"
                    End If
                    strSQL = strSQL & ", Users.UserName "
                    If UCase(chrSortAD2) = "A" Then
                        strSQL = strSQL & " ASC"
                    Else
                        strSQL = strSQL & " DESC"
                    End If
            End Select
            objTraceUM.AddVariable("strSQL", strSQL)
            Dim objUsersDS As New DataSet
            ' If GetConnection returns Nothing, the adapter has no connection, and the Fill below
            ' throws into the Catch.
            Dim objUsersDA As New OleDb.OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))
            For iParam As Integer = 0 To lstParams.Count - 1
                objUsersDA.SelectCommand.Parameters.AddWithValue("p" & iParam, lstParams(iParam))
            Next

            blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
            If blnEnteredOK Then
                Try
                    ' A failed Fill is rethrown to the Catch below.
                    objUsersDA.Fill(objUsersDS, "Users")
                Catch Exp As Exception
                    Throw
                Finally
                    Monitor.Exit(objSynchDB2)
                End Try
            End If
            objTraceUM.AddEndDateTime(Now)
            objTraceUM.ExportMethodInfo()
            ' The DataSet is returned even with no matching rows; Nothing only signals an
            ' exception.
            Return objUsersDS
        Catch exp As Exception
            objTraceUM.InException = True
            objTraceUM.AddVariable("Error Message", exp.ToString)
            objTraceUM.AddEndDateTime(Now)
            objTraceUM.ExportMethodInfo()

            EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, "1", "DB's IP address: " + ReadConfigFile.DBLKeyValue + ". DB's port: " + CStr(ReadConfigFile.DBPortKeyValue) + ". Username: " + ReadConfigFile.DBUIDKeyValue + ". Password: *****" + ". SQL: " + strSQL, "AdminGetUserInfoSort()", EventLogEntryType.Error, 5002)
            Return Nothing
        End Try
    End Function

End Class
End Namespace
