' Reads and writes the SysSetting and EventMessage tables over OleDb for SPSDB2Provider. Each
' method builds its SQL text by concatenation and gets a connection for the caller's session from
' GetConnection. It then takes the shared objSynchDB2 lock with Monitor.TryEnter, waiting at most
' TimeOutSyn, runs Fill or ExecuteNonQuery, and releases the lock in Finally. Each method stores
' the TryEnter result in the shared field blnEnteredOK rather than in a local, and all but
' GetEventMessages trace the call through a TraceOperator. On any exception each method writes
' event 5002 to the event log with the connection details and SQL, then returns False or Nothing
' instead of throwing.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Threading
Imports TORDALOR.Web.Components.BU.Common
Imports TORDALOR.Web.Components.BU.TraceManagement
Imports TORDALOR.Web.Components.BU.EventLogManagement
Imports TORDALOR.Web.Components.BU.ConfigFileManagement

Namespace DataAccess
    Partial Public Class SPSDB2Provider
        Inherits TORDALORDataProvider

        ''' <summary>
        ''' Loads every column of SysSetting into a DataSet table named "SysSetting". Returns
        ''' Nothing when GetConnection yields Nothing or when anything in the block throws.
        ''' </summary>
        Public Overrides Function GetCurrentSetting(ByVal strCurSessionID As String) As DataSet
            Dim strSQL As String = ""
            Dim dstCurSetting As DataSet
            Dim DB2DataAdapter As OleDbDataAdapter
            Dim Conn As OleDbConnection

            Dim objTrace As New TraceOperator

            Try
                strSQL = "SELECT * FROM SysSetting"
                ' Initialize dataset
                dstCurSetting = New DataSet()
                ' Set up a DataAdapter object
                Conn = GetConnection(strCurSessionID)
                objTrace.AddStartDateTime(Now)
                objTrace.InException = False
                objTrace.AddMethodName("SPSDB2Provider_GetCurrentSetting()")
                objTrace.AddVariable("SQL", strSQL)

                ' When GetConnection returns Nothing, the method returns Nothing at once: the
                ' trace started above is never exported and nothing is written to the event log.
                If Not (Conn Is Nothing) Then
                    DB2DataAdapter = New OleDbDataAdapter(strSQL, Conn)
                    ' Take the shared lock
                    blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                    ' TryEnter waits at most TimeOutSyn for objSynchDB2. On a timeout, Fill is
                    ' skipped entirely and no error is raised, so the caller only sees a DataSet
                    ' with no tables.
                    If blnEnteredOK Then
                        Try
                            DB2DataAdapter.Fill(dstCurSetting, "SysSetting")
                        Catch ex As Exception
                            Throw
                        Finally
                            ' Finally releases the lock whether Fill succeeds or the rethrow above
                            ' propagates, so a failed query never leaves objSynchDB2 held. Exit is
                            ' reached only on the path where TryEnter succeeded.
                            Monitor.Exit(objSynchDB2)
                        End Try
                    Else
                        'The procedure is timeout
                    End If

                    objTrace.AddEndDateTime(Now)
                    objTrace.ExportMethodInfo()
                    ' A failure inside Fill is rethrown, so only a lock timeout gives a DataSet
                    ' without a SysSetting table. Callers must check for the table as well as for
                    ' Nothing.
                    Return dstCurSetting
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                objTrace.InException = True
                strErrMsg = ex.ToString()
                objTrace.AddVariable("Error Message", ex.ToString)
                objTrace.AddEndDateTime(Now)
                objTrace.ExportMethodInfo()
                ' strSQL is always set by this point, so the log entry carries the query with the
                ' configured host, port and user name, and the password masked. strErrMsg keeps
                ' the full exception text for callers that read it.
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " + ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ******" & ". SQL: " & strSQL, "GetCurrentSetting()", EventLogEntryType.Error, 5002)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The UPDATE has no WHERE clause, so it writes every row of SysSetting. Example:
        ''' intWebTimeout 30 and strWebContact O'Neil give UPDATE SysSetting SET WebTimeout = 30,
        ''' WebContact = 'O''Neil'. Doubling the single quote keeps the value inside its string
        ''' literal.
        ''' </summary>
        Public Overrides Function UpdateSysSetting(ByVal intWebTimeout As Integer, ByVal strWebContact As String, ByVal strCurSessionID As String) As Boolean
            Dim DB2Command As OleDbCommand
            Dim objTrace As New TraceOperator
            Dim strSQL As String = ""

            Try
                objTrace.InException = False
                objTrace.AddStartDateTime(Now)
                objTrace.AddMethodName("SPSDB2Provider_UpdateCurrentSetting")
                objTrace.AddVariable("intWebTimeout", intWebTimeout)
                objTrace.AddVariable("strWebContact", strWebContact)
                objTrace.AddEndDateTime(Now)

                strSQL = "UPDATE SysSetting SET"
                strSQL = strSQL & " WebTimeout = " & intWebTimeout & ","
                strSQL = strSQL & " WebContact = '" & Replace(strWebContact, "'", "''") & "'"
                objTrace.AddVariable("strSQL", strSQL)
                ' Get command
                DB2Command = New OleDbCommand(strSQL, GetConnection(strCurSessionID))
                ' Execute command
                blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        DB2Command.ExecuteNonQuery()
                    Catch ex As Exception
                        Throw
                    Finally
                        Monitor.Exit(objSynchDB2)
                    End Try
                Else
                    'The procedure is timeout
                End If

                objTrace.AddEndDateTime(Now)
                objTrace.ExportMethodInfo()

                ' True is returned even when the lock timed out. An error in ExecuteNonQuery is
                ' rethrown, and the Catch returns False, as for errors in building the command or
                ' getting the connection.
                Return True
            Catch ex As Exception
                objTrace.InException = True
                strErrMsg = ex.ToString()
                objTrace.AddVariable("Error Message", ex.ToString)
                objTrace.AddEndDateTime(Now)
                objTrace.ExportMethodInfo()
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " + ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ******" & ". SQL: " & strSQL, "UpdateSysSetting()", EventLogEntryType.Error, 5002)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Writes the new reset time to LimitationResetDateTime and the previous one to
        ''' LimitationResetLastDate on every SysSetting row. Both strings first pass through
        ''' ConvertToTimeStampFormat. If that throws, strSQL is still empty when the error is
        ''' logged, and the method returns False. Only the converted new value is traced.
        ''' </summary>
        Public Overrides Function SetResetDateTimeSysSetting(ByVal strNewDateTime As String, ByVal strOldDateTime As String, ByVal strCurSessionID As String) As Boolean
            Dim DB2Command As OleDbCommand
            Dim objTrace As New TraceOperator
            Dim strSQL As String = ""

            Dim objConvert As New FormatDateTime

            Try
                strNewDateTime = objConvert.ConvertToTimeStampFormat(strNewDateTime)
                strOldDateTime = objConvert.ConvertToTimeStampFormat(strOldDateTime)

                objTrace.InException = False
                objTrace.AddStartDateTime(Now)
                objTrace.AddMethodName("SPSDB2Provider_SetResetDateTimeSysSetting")
                objTrace.AddVariable("strNewDate", strNewDateTime)
                objTrace.AddEndDateTime(Now)

                strSQL = "UPDATE SysSetting SET LimitationResetDateTime = '" & Replace(strNewDateTime, "'", "''") & "', "
                strSQL = strSQL & "LimitationResetLastDate = '" & Replace(strOldDateTime, "'", "''") & "'"
                objTrace.AddVariable("strSQL", strSQL)
                ' Get command
                DB2Command = New OleDbCommand(strSQL, GetConnection(strCurSessionID))
                ' Execute command
                blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        DB2Command.ExecuteNonQuery()
                    Catch ex As Exception
                        Throw
                    Finally
                        Monitor.Exit(objSynchDB2)
                    End Try
                Else
                    'The procedure is timeout
                End If

                objTrace.AddEndDateTime(Now)
                objTrace.ExportMethodInfo()

                Return True
            Catch ex As Exception
                objTrace.InException = True
                strErrMsg = ex.ToString()
                objTrace.AddVariable("Error Message", ex.ToString)
                objTrace.AddEndDateTime(Now)
                objTrace.ExportMethodInfo()
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " + ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ******" & ". SQL: " & strSQL, "SetResetDateTimeSysSetting()", EventLogEntryType.Error, 5002)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Sets the five LDAP columns on every SysSetting row in one UPDATE. Integers are
        ''' concatenated bare; strings are quoted with inner quotes doubled. Example: ldap1, 389, 3,
        ''' dc=ex, 0 give LDAPServerHostname = 'ldap1', LDAPServerPortNumber =389,
        ''' LDAPServerProtocolVersion =3, LDAPServerBaseDN ='dc=ex', LDAPServerAuthMethod =0. Only
        ''' the SQL is traced, not the arguments.
        ''' </summary>
        Public Overrides Function UpdateLDAPSetting(ByVal strLDAPServerHostname As String, ByVal intLDAPServerPortNumber As Integer, ByVal intLDAPServerProtocolVersion As Integer, ByVal strLDAPServerBaseDN As String, ByVal intLDAPServerAuthMethod As Integer, ByVal strCurSessionID As String) As Boolean
            Dim DB2Command As OleDbCommand
            Dim objTrace As New TraceOperator
            Dim strSQL As String = ""

            Try
                objTrace.InException = False
                objTrace.AddStartDateTime(Now)
                objTrace.AddMethodName("SPSDB2Provider_UpdateLDAPSetting()")
                objTrace.AddEndDateTime(Now)

                strSQL = "UPDATE SysSetting SET "
                strSQL = strSQL & "LDAPServerHostname = '" & Replace(strLDAPServerHostname, "'", "''") & "', "
                strSQL = strSQL & "LDAPServerPortNumber =" & intLDAPServerPortNumber & ", "
                strSQL = strSQL & "LDAPServerProtocolVersion =" & intLDAPServerProtocolVersion & ", "
                strSQL = strSQL & "LDAPServerBaseDN ='" & Replace(strLDAPServerBaseDN, "'", "''") & "', "
                strSQL = strSQL & "LDAPServerAuthMethod =" & intLDAPServerAuthMethod
                objTrace.AddVariable("strSQL", strSQL)
                DB2Command = New OleDbCommand(strSQL, GetConnection(strCurSessionID))
                ' Execute command
                blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        DB2Command.ExecuteNonQuery()
                    Catch ex As Exception
                        Throw
                    Finally
                        Monitor.Exit(objSynchDB2)
                    End Try
                Else
                    'The procedure is timeout
                End If

                objTrace.AddEndDateTime(Now)
                objTrace.ExportMethodInfo()

                Return True
            Catch ex As Exception
                objTrace.InException = True
                strErrMsg = ex.ToString()
                objTrace.AddVariable("Error Message", ex.ToString)
                objTrace.AddEndDateTime(Now)
                objTrace.ExportMethodInfo()
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " + ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ******" & ". SQL: " & strSQL, "UpdateLDAPSetting()", EventLogEntryType.Error, 5002)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Builds an UPDATE of the Limitation columns whose column list depends on intEnabled and
        ''' blnChange, then runs it under the shared lock like the other update methods. It returns
        ''' True after the attempt, or False when anything before or during execution throws.
        ''' </summary>
        Public Overrides Function UpdateLOPSetting(ByVal intEnabled As Integer, _
        ByVal intType As Integer, ByVal strTime As String, ByVal strDateTime As String, _
        ByVal intDate1 As Integer, ByVal intInterval As Integer, _
        ByVal strCurSessionID As String, ByVal blnChange As Boolean) As Boolean

            Dim DB2Command As OleDbCommand
            Dim objTrace As New TraceOperator
            Dim strSQL As String = ""

            Dim objConvert As New FormatDateTime
            Dim strNowDateTime As String

            Try
                ' Both timestamps are converted before the trace starts, whatever intEnabled or
                ' blnChange hold. A failure in either conversion reaches the Catch with strSQL
                ' still empty.
                strNowDateTime = objConvert.ConvertStr(Now)
                strNowDateTime = objConvert.ConvertToTimeStampFormat(strNowDateTime)
                strDateTime = objConvert.ConvertToTimeStampFormat(strDateTime)

                objTrace.InException = False
                objTrace.AddStartDateTime(Now)
                objTrace.AddMethodName("SPSDB2Provider_UpdateLOPSetting()")
                objTrace.AddEndDateTime(Now)

                strSQL = "UPDATE SysSetting SET "
                strSQL = strSQL & "LimitationEnabled=" & intEnabled
                ' Only intEnabled = 1 adds the schedule columns. Any other value, such as 0,
                ' yields just UPDATE SysSetting SET LimitationEnabled=0, leaving the stored reset
                ' type, times, Date1 and interval unchanged.
                If intEnabled = 1 Then
                    strSQL = strSQL & ", "
                    strSQL = strSQL & "LimitationResetType=" & intType & ", "
                    strSQL = strSQL & "LimitationResetTime='" & Replace(strTime, "'", "''") & "', "
                    strSQL = strSQL & "LimitationResetDateTime='" & Replace(strDateTime, "'", "''") & "', "
                    ' When blnChange is True, LimitationResetLastDate is stamped with the current
                    ' time converted above. Its trailing comma-space is required because
                    ' LimitationResetDate1 always follows.
                    If blnChange = True Then
                        strSQL = strSQL & "LimitationResetLastDate='" & strNowDateTime & "', "
                    End If
                    strSQL = strSQL & "LimitationResetDate1=" & intDate1 & ", "
                    strSQL = strSQL & "LimitationResetInterval=" & intInterval
                End If
                objTrace.AddVariable("strSQL", strSQL)
                ' Get command
                DB2Command = New OleDbCommand(strSQL, GetConnection(strCurSessionID))
                ' Execute command
                blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        DB2Command.ExecuteNonQuery()
                    Catch ex As Exception
                        Throw
                    Finally
                        Monitor.Exit(objSynchDB2)
                    End Try
                Else
                    'The procedure is timeout
                End If

                objTrace.AddEndDateTime(Now)
                objTrace.ExportMethodInfo()

                Return True
            Catch ex As Exception
                objTrace.InException = True
                strErrMsg = ex.ToString()
                objTrace.AddVariable("Error Message", ex.ToString)
                objTrace.AddEndDateTime(Now)
                objTrace.ExportMethodInfo()
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " + ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ******" & ". SQL: " & strSQL, "UpdateLOPSetting()", EventLogEntryType.Error, 5002)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns the MessageWeb text for one event ID, or Nothing when no row is found, anything
        ''' fails, or the lock times out. Example: intEventID 12 gives SELECT MessageWeb FROM
        ''' EventMessage WHERE EventID = 12. Being an Integer, the ID needs no quoting.
        ''' </summary>
        Public Overrides Function GetEventMessageByEventID(ByVal intEventID As Integer, ByVal strCurSessionID As String) As String
            Dim strSQL As String = ""
            Dim dstEventMessage As New DataSet
            Dim strMsg As String = ""
            Dim objTrace As New TraceOperator
            Try
                objTrace.InException = False
                objTrace.AddStartDateTime(Now)
                objTrace.AddMethodName("GetEventMessageByEventID()")
                objTrace.AddVariable("intEventID", intEventID)
                strSQL = "SELECT MessageWeb FROM EventMessage WHERE EventID = " & intEventID
                objTrace.AddVariable("strSQL", strSQL)
                ' Set up a DataAdapter object

                Dim DB2DataAdapter As OleDbDataAdapter
                DB2DataAdapter = New OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))
                ' Take the shared lock
                blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        ' Unlike the update methods, a Fill failure here is swallowed rather than
                        ' rethrown. It surfaces below only as a missing table or an empty result.
                        DB2DataAdapter.Fill(dstEventMessage, "EventMessage")
                    Catch ex As Exception
                        'Temporary foolproof
                    Finally
                        Monitor.Exit(objSynchDB2)
                    End Try
                Else
                    'The procedure is timeout
                End If

                ' Every empty case turns into an exception handled by the outer Catch. After a
                ' lock timeout, Tables returns Nothing and the member access throws. With zero
                ' rows, Rows(0) throws. Both paths end in the event-log entry and a Nothing
                ' return. When several rows match, only the first is used.
                strMsg = dstEventMessage.Tables("EventMessage").Rows(0).Item("MessageWeb").ToString()
                objTrace.AddVariable("strMessage", strMsg)
                objTrace.AddEndDateTime(Now)
                objTrace.ExportMethodInfo()
                Return strMsg
            Catch ex As Exception
                ' Unlike the update methods, this Catch does not set strErrMsg.
                objTrace.InException = True
                objTrace.AddVariable("Error Message", ex.ToString)
                objTrace.AddEndDateTime(Now)
                objTrace.ExportMethodInfo()
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " + ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ******" & ". SQL: " & strSQL, "GetEventMessageByEventID()", EventLogEntryType.Error, 5002)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Reads EventID and MessageWeb for all rows of EventMessage, unfiltered, into a table
        ''' named EventMessage. Its Catch does not set strErrMsg, so that field still holds whatever
        ''' text an earlier failure stored there.
        ''' </summary>
        Public Overrides Function GetEventMessages(ByVal strCurrentSessionID As String) As DataSet
            Dim strSQL As String = ""
            Dim dsEvent As New DataSet
            Dim DB2DataAdapter As OleDbDataAdapter

            Try
                strSQL = "SELECT EventID, MessageWeb FROM EventMessage"

                DB2DataAdapter = New OleDbDataAdapter(strSQL, GetConnection(strCurrentSessionID))
                ' Take the shared lock
                blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        DB2DataAdapter.Fill(dsEvent, "EventMessage")
                    Catch ex As Exception
                        Throw
                    Finally
                        Monitor.Exit(objSynchDB2)
                    End Try
                Else
                    'The procedure is timeout
                End If

                ' This method keeps no trace. A failure inside Fill is rethrown, so the Catch
                ' logs it and returns Nothing; after a lock timeout the DataSet lacks the table.
                Return dsEvent
            Catch ex As Exception
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " + ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ******" & ". SQL: " & strSQL, "GetEventMessages()", EventLogEntryType.Error, 5002)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns the EventIDs of messages whose MessageWeb contains strSearchWords anywhere, or
        ''' Nothing when none match or anything fails. Example: disk gives SELECT * FROM
        ''' EventMessage WHERE MessageWeb like '%disk%'. Only quotes are escaped, so % and _ in the
        ''' search words keep their LIKE wildcard meaning.
        ''' </summary>
        Public Overrides Function GetEventIDContainSearchWord(ByVal strSearchWords As String, ByVal strCurSessionID As String) As Integer()
            Dim strSQL As String = ""
            Dim dstEventMessage As New DataSet

            Dim objTrace As New TraceOperator
            Try
                objTrace.InException = False
                objTrace.AddStartDateTime(Now)
                objTrace.AddMethodName("GetEventIDContainSearchWord()")
                objTrace.AddVariable("strSearchWords", strSearchWords)
                strSQL = "SELECT * FROM EventMessage WHERE MessageWeb like '%" & Replace(strSearchWords, "'", "''") & "%'"
                objTrace.AddVariable("strSQL", strSQL)
                ' Set up a DataAdapter object
                Dim DB2DataAdapter As OleDbDataAdapter
                DB2DataAdapter = New OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))
                ' Take the shared lock
                blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        ' As in GetEventMessageByEventID, a Fill error is ignored here. If the
                        ' lock timed out, the table is absent, so the Rows.Count test below throws
                        ' and the outer Catch returns Nothing.
                        DB2DataAdapter.Fill(dstEventMessage, "EventMessage")
                    Catch ex As Exception
                        'Temporary foolproof
                    Finally
                        Monitor.Exit(objSynchDB2)
                    End Try
                Else
                    'The procedure is timeout
                End If

                ' Zero matches return Nothing rather than an empty array, so callers must test for
                ' Nothing before reading Length.
                If dstEventMessage.Tables("EventMessage").Rows.Count > 0 Then
                    Dim i As Integer
                    ' A Visual Basic array bound is the highest index, not the length, so the bound
                    ' is Rows.Count - 1: with 3 rows the array holds indices 0 to 2.
                    Dim arrEventID(dstEventMessage.Tables("EventMessage").Rows.Count - 1) As Integer

                    For i = 0 To dstEventMessage.Tables("EventMessage").Rows.Count - 1
                        ' CType converts each EventID to Integer. A DBNull EventID cannot be
                        ' converted and throws, sending the whole call to the Catch, so the IDs
                        ' already copied are lost and Nothing is returned.
                        arrEventID(i) = CType(dstEventMessage.Tables("EventMessage").Rows(i).Item("EventID"), Integer)
                    Next
                    objTrace.AddVariable("intEventID", arrEventID)
                    objTrace.AddEndDateTime(Now)
                    objTrace.ExportMethodInfo()
                    Return arrEventID
                Else
                    objTrace.AddEndDateTime(Now)
                    objTrace.ExportMethodInfo()
                    Return Nothing
                End If

            Catch ex As Exception
                objTrace.AddVariable("Error Message", ex.ToString)
                objTrace.InException = True
                objTrace.AddEndDateTime(Now)
                objTrace.ExportMethodInfo()
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " + ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ******" & ". SQL: " & strSQL, "GetEventIDContainSearchWord()", EventLogEntryType.Error, 5002)
                Return Nothing
            End Try
        End Function

    End Class
End Namespace
