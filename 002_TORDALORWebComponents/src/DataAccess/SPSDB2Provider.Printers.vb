' Reads and changes rows of the Printers table through OLE DB for the DB2 provider class, with one
' operation per method. Each method follows the same path: start a trace record, build the SQL
' text, bind any values as positional parameters, then run the fill or command only while holding
' objSynchDB2, which is taken with Monitor.TryEnter and TimeOutSyn. Except in
' CheckPrintersTableExist, errors raised inside the locked section are rethrown to the outer
' handler. That handler marks the trace as an exception, exports it, and writes an event log entry
' with connection details and the SQL, with the password masked. The DataSet methods then return
' Nothing and the Boolean ones return False, so callers can tell a failure from an empty result.
Imports System.Data.SqlTypes
Imports System.Data.OleDb
Imports TORDALOR.Web.Components.BU.TraceManagement.TraceOperator
Imports TORDALOR.Web.Components.BU.EventLogManagement.EventLogOperator
Imports TORDALOR.Web.Components.BU.ConfigFileManagement
Imports TORDALOR.Web.Components.BU.EncryptDecrypt.EncryptDecryptData


Namespace DataAccess

Partial Public Class SPSDB2Provider
    Inherits TORDALORDataProvider
#Region " Private Member Variables "
#End Region

#Region " Printer Management API "

    ''' <summary>
    ''' Returns all Printers rows sorted by PrinterName in a new DataSet. When anything in the Try
    ''' block throws, the handler below logs it and the method returns Nothing.
    ''' </summary>
    Public Overrides Function GetPrinters(ByVal strCurSessionID As String) As DataSet
        Dim strSQL As String = ""
        Dim ds As New DataSet()
        Dim myTraceLog As New TORDALOR.Web.Components.BU.TraceManagement.TraceOperator
        Try
            myTraceLog.InException = False
            myTraceLog.AddStartDateTime(Now())
            myTraceLog.AddMethodName("SPSDB2Provider - GetPrinters()")

            ' Fixed text with no caller input, so no parameters are bound.
            strSQL = "SELECT * FROM Printers ORDER BY PrinterName"
            myTraceLog.AddVariable("strSQL", strSQL)


            ' The adapter is built before the lock is taken, so only the Fill itself runs under
            ' objSynchDB2.
            Dim myDataAdapter As New OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))

            ' TryEnter waits at most TimeOutSyn, and its result in blnEnteredOK decides whether
            ' the query runs. If it returns False, the Fill is skipped and the DataSet goes back
            ' without tables.
            blnEnteredOK = System.Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)

            If (blnEnteredOK = True) Then
                Try
                    myDataAdapter.Fill(ds)
                Catch ex As Exception
                    ' Rethrows to the outer Catch so the failure is traced and logged there. The
                    ' Finally below still runs first and releases the lock.
                    Throw
                Finally
                    ' Exit is reached only after a successful TryEnter, so the lock is released
                    ' only by the thread that took it.
                    System.Threading.Monitor.Exit(objSynchDB2)
                End Try
            End If
            ' The trace is closed and exported here only on the success path. The Catch block
            ' repeats these steps with InException set to True.
            myTraceLog.AddEndDateTime(Now())
            myTraceLog.ExportMethodInfo()

            Return ds
        Catch ex As Exception
            myTraceLog.AddVariable("Error Message", ex.ToString)
            myTraceLog.InException = True
            myTraceLog.AddEndDateTime(Now())
            myTraceLog.ExportMethodInfo()

            ' The event text carries the server address, port and user from ReadConfigFile, writes
            ' the password as asterisks, and appends the SQL that was being run.
            WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ********" & ". SQL: " & strSQL, "GetPrinters()", System.Diagnostics.EventLogEntryType.Error, 5002)
        End Try

        ' Reached only after the handler above has run.
        Return Nothing
    End Function

    ''' <summary>
    ''' Does the same read as GetPrinters but with a caller-chosen order: intSortBy picks the column
    ''' (1 PrinterName, 2 Printable, 3 Limitation) and chrAD picks the direction.
    ''' </summary>
    Public Overrides Function GetPrintersWithOrder(ByVal intSortBy As Integer, ByVal chrAD As Char, ByVal strCurSessionID As String) As DataSet
        Dim strSQL As String = ""
        Dim ds As New DataSet
        Dim myTraceLog As New TORDALOR.Web.Components.BU.TraceManagement.TraceOperator
        Try
            myTraceLog.InException = False
            myTraceLog.AddStartDateTime(Now())
            myTraceLog.AddMethodName("SPSDB2Provider - GetPrinters()")

            strSQL = "SELECT * FROM Printers ORDER BY "

            ' The column name comes from this fixed list, never from caller text.
            Select Case intSortBy
                Case 1
                    strSQL = strSQL + "PrinterName"
                Case 2
                    strSQL = strSQL + "Printable"
                Case 3
                    strSQL = strSQL + "Limitation"
            End Select
            ' Only "A" selects ASC, and every other character selects DESC. For example, intSortBy
            ' 3 with "D" gives "SELECT * FROM Printers ORDER BY Limitation DESC".
            If chrAD = "A" Then
                strSQL = strSQL + " ASC"
            Else
                strSQL = strSQL + " DESC"
            End If

            ' Records the finished statement, including the chosen column and direction, in the
            ' trace.
            myTraceLog.AddVariable("strSQL", strSQL)

            Dim myDataAdapter As New OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))

            blnEnteredOK = System.Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)

            If (blnEnteredOK = True) Then
                Try
                    myDataAdapter.Fill(ds)
                Catch ex As Exception
                    Throw
                Finally
                    System.Threading.Monitor.Exit(objSynchDB2)
                End Try
            End If
            myTraceLog.AddEndDateTime(Now())
            myTraceLog.ExportMethodInfo()

            Return ds
        Catch ex As Exception
            myTraceLog.AddVariable("Error Message", ex.ToString)
            myTraceLog.InException = True
            myTraceLog.AddEndDateTime(Now())
            myTraceLog.ExportMethodInfo()

            WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ********" & ". SQL: " & strSQL, "GetPrintersWithOrder()", System.Diagnostics.EventLogEntryType.Error, 5002)
        End Try

        Return Nothing
    End Function


    ''' <summary>
    ''' Returns the Printers rows whose PrinterName equals the given name, using a bound parameter
    ''' instead of text concatenation.
    ''' </summary>
    Public Overrides Function GetPrinterSettings(ByVal strPrinterName As String, ByVal strCurSessionID As String) As DataSet
        Dim strSQL As String = ""
        Dim ds As New DataSet
        Dim myTraceLog As New TORDALOR.Web.Components.BU.TraceManagement.TraceOperator
        Try
            myTraceLog.InException = False
            myTraceLog.AddStartDateTime(Now())
            myTraceLog.AddMethodName("SPSDB2Provider - GetPrinterSettings()")

            ' OLE DB binds '?' markers by position, not by name, so the "?" passed to AddWithValue
            ' is only a label.
            strSQL = "SELECT * FROM Printers WHERE PrinterName = ?"
            myTraceLog.AddVariable("strSQL", strSQL)
            Dim myDataAdapter As New OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))
            ' A Nothing name is sent as an empty string so the parameter always has a value. It
            ' then matches only rows whose name is empty.
            myDataAdapter.SelectCommand.Parameters.AddWithValue("?", If(strPrinterName, ""))

            blnEnteredOK = System.Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)

            If (blnEnteredOK = True) Then
                Try
                    myDataAdapter.Fill(ds)
                Catch ex As Exception
                    Throw
                Finally
                    System.Threading.Monitor.Exit(objSynchDB2)
                End Try
            End If
            myTraceLog.AddEndDateTime(Now())
            myTraceLog.ExportMethodInfo()

            Return ds
        Catch ex As Exception
            myTraceLog.AddVariable("Error Message", ex.ToString)
            myTraceLog.InException = True
            myTraceLog.AddEndDateTime(Now())
            myTraceLog.ExportMethodInfo()

            WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ********" & ". SQL: " & strSQL, "GetPrinterSettings()", System.Diagnostics.EventLogEntryType.Error, 5002)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Tests whether the Printers table can be queried by selecting from it and checking whether
    ''' Fill produced any table.
    ''' </summary>
    Public Overrides Function CheckPrintersTableExist(ByVal strCurSessionID As String) As Boolean
        Dim strSQL As String = ""
        Dim ds As New DataSet
        Dim myTraceLog As New TORDALOR.Web.Components.BU.TraceManagement.TraceOperator
        Try
            myTraceLog.InException = False
            myTraceLog.AddStartDateTime(Now())
            myTraceLog.AddMethodName("SPSDB2Provider - CheckPrintersTableExist()")

            ' The rows themselves are never used; only whether Fill created a table matters.
            strSQL = "SELECT * FROM Printers"
            myTraceLog.AddVariable("strSQL", strSQL)
            Dim myDataAdapter As New OleDbDataAdapter(strSQL, GetConnection(strCurSessionID))

            blnEnteredOK = System.Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)

            If (blnEnteredOK = True) Then
                Try
                    ' Any Fill error, such as the table not existing, is swallowed by the empty
                    ' Catch below. That leaves ds with no tables instead of reaching the outer
                    ' handler.
                    myDataAdapter.Fill(ds)
                Catch ex As Exception
                Finally
                    System.Threading.Monitor.Exit(objSynchDB2)
                End Try
            End If
            myTraceLog.AddEndDateTime(Now())
            myTraceLog.ExportMethodInfo()

            ' Zero tables, from a swallowed Fill error or a lock that was not obtained, gives
            ' False. A filled table gives True even with no rows, since Fill still adds the table
            ' schema.
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            myTraceLog.AddVariable("Error Message", ex.ToString)
            myTraceLog.InException = True
            myTraceLog.AddEndDateTime(Now())
            myTraceLog.ExportMethodInfo()

            WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ********" & ". SQL: " & strSQL, "CheckPrintersTableExist()", System.Diagnostics.EventLogEntryType.Error, 5002)
        End Try

        ' Reached only when the outer handler ran, for example when GetConnection or the adapter
        ' constructor threw.
        Return False
    End Function

    ''' <summary>
    ''' Rewrites the printer row found by its old name, which can rename it, and stores the two
    ''' flags as "1" or "0" text.
    ''' </summary>
    Public Overrides Function UpdatePrinter(ByVal strOldPrinter As String, ByVal strNewPrinter As String, ByVal blnPrint As Boolean, ByVal blnLimitation As Boolean, ByVal strCurSessionID As String) As Boolean
        Dim myOleDbCommand As OleDbCommand
        Dim strSQL As String = ""
        Dim myTraceLog As New TORDALOR.Web.Components.BU.TraceManagement.TraceOperator
        Try
            myTraceLog.InException = False
            myTraceLog.AddStartDateTime(Now())
            myTraceLog.AddMethodName("SPSDB2Provider - UpdatePrinterSettings()")

            ' The SET list and the WHERE clause need four markers in total, and the parameters
            ' below are added in exactly this order.
            strSQL = "UPDATE Printers SET PrinterName=?, Printable=?, Limitation=? "
            strSQL = strSQL + "WHERE PrinterName=?"
            myOleDbCommand = New OleDbCommand(strSQL, GetConnection(strCurSessionID))
            myOleDbCommand.Parameters.AddWithValue("?", If(strNewPrinter, ""))
            ' Convert.ToInt32(True) is 1, so True becomes "1" and False becomes "0"; the same
            ' applies to blnLimitation.
            myOleDbCommand.Parameters.AddWithValue("?", Convert.ToInt32(blnPrint).ToString())
            myOleDbCommand.Parameters.AddWithValue("?", Convert.ToInt32(blnLimitation).ToString())
            ' The old name goes last because it binds to the WHERE marker. Passing the same name
            ' for old and new changes only the flags.
            myOleDbCommand.Parameters.AddWithValue("?", If(strOldPrinter, ""))

            blnEnteredOK = System.Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)

            If (blnEnteredOK = True) Then
                Try
                    myOleDbCommand.ExecuteNonQuery()
                Catch ex As Exception
                    Throw
                Finally
                    System.Threading.Monitor.Exit(objSynchDB2)
                End Try
            End If
            myTraceLog.AddEndDateTime(Now())
            myTraceLog.ExportMethodInfo()

            Return True
        Catch ex As Exception
            myTraceLog.AddVariable("Error Message", ex.ToString)
            myTraceLog.InException = True
            myTraceLog.AddEndDateTime(Now())
            myTraceLog.ExportMethodInfo()

            WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ********" & ". SQL: " & strSQL, "UpdatePrinter()", System.Diagnostics.EventLogEntryType.Error, 5002)
        End Try
        ' Reached only after the handler has logged the error.
        Return False
    End Function

    ''' <summary>
    ''' Inserts one printer row from a name and two single-character flag values.
    ''' </summary>
    Public Overrides Function AddPrinter(ByVal strPrinterName As String, ByVal chrPrint As Char, ByVal chrLimitation As Char, ByVal strCurSessionID As String) As Boolean
        Dim myOleDbCommand As OleDbCommand
        Dim strSQL As String = ""
        Dim myTraceLog As New TORDALOR.Web.Components.BU.TraceManagement.TraceOperator
        Try
            myTraceLog.InException = False
            myTraceLog.AddStartDateTime(Now())
            myTraceLog.AddMethodName("SPSDB2Provider - AddPrinter()")

            ' With no column list, the three values fill the table's columns in their declared
            ' order. Any change to that order or to the column count in Printers requires changing
            ' this statement.
            strSQL = "INSERT INTO Printers Values(?,?,?)"
            myTraceLog.AddVariable("strSQL", strSQL)
            myOleDbCommand = New OleDbCommand(strSQL, GetConnection(strCurSessionID))
            myOleDbCommand.Parameters.AddWithValue("?", If(strPrinterName, ""))
            ' CStr turns each Char into a one-character string. The flags are stored as given,
            ' without the Boolean-to-"1"/"0" mapping that UpdatePrinter applies.
            myOleDbCommand.Parameters.AddWithValue("?", CStr(chrPrint))
            myOleDbCommand.Parameters.AddWithValue("?", CStr(chrLimitation))

            blnEnteredOK = System.Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)

            If (blnEnteredOK = True) Then
                Try
                    myOleDbCommand.ExecuteNonQuery()
                Catch ex As Exception
                    Throw
                Finally
                    System.Threading.Monitor.Exit(objSynchDB2)
                End Try
            End If
            myTraceLog.AddEndDateTime(Now())
            myTraceLog.ExportMethodInfo()

            Return True
        Catch ex As Exception
            myTraceLog.AddVariable("Error Message", ex.ToString)
            myTraceLog.InException = True
            myTraceLog.AddEndDateTime(Now())
            myTraceLog.ExportMethodInfo()

            WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ********" & ". SQL: " & strSQL, "AddPrinter()", System.Diagnostics.EventLogEntryType.Error, 5002)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Deletes the Printers rows whose PrinterName equals the given name, and a Nothing name is
    ''' sent as an empty string.
    ''' </summary>
    Public Overrides Function DeletePrinter(ByVal strPrinterName As String, ByVal strCurSessionID As String) As Boolean
        Dim myOleDbCommand As OleDbCommand
        Dim strSQL As String = ""
        Dim myTraceLog As New TORDALOR.Web.Components.BU.TraceManagement.TraceOperator
        Try
            myTraceLog.InException = False
            myTraceLog.AddStartDateTime(Now())
            myTraceLog.AddMethodName("SPSDB2Provider - AddPrinter()")

            ' The WHERE clause matches by name only, so every row with that name is removed.
            strSQL = "DELETE FROM Printers WHERE PrinterName=?"
            myTraceLog.AddVariable("strSQL", strSQL)
            myOleDbCommand = New OleDbCommand(strSQL, GetConnection(strCurSessionID))
            myOleDbCommand.Parameters.AddWithValue("?", If(strPrinterName, ""))

            blnEnteredOK = System.Threading.Monitor.TryEnter(objSynchDB2, TimeOutSyn)

            If (blnEnteredOK = True) Then
                Try
                    myOleDbCommand.ExecuteNonQuery()
                Catch ex As Exception
                    Throw
                Finally
                    System.Threading.Monitor.Exit(objSynchDB2)
                End Try
            End If
            myTraceLog.AddEndDateTime(Now())
            myTraceLog.ExportMethodInfo()

            Return True
        Catch ex As Exception
            myTraceLog.AddVariable("Error Message", ex.ToString)
            myTraceLog.InException = True
            myTraceLog.AddEndDateTime(Now())
            myTraceLog.ExportMethodInfo()

            WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ********" & ". SQL: " & strSQL, "DeletePrinter()", System.Diagnostics.EventLogEntryType.Error, 5002)
        End Try
        Return False
    End Function
#End Region

End Class
End Namespace
