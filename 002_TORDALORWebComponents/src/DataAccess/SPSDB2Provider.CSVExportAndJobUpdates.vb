' Streams a job report from DB2 to the browser as a Shift-JIS CSV download, inserts job records,
' updates per-user page counters, and deletes job records by date range. Every method runs its SQL
' on the connection that GetConnection returns for the caller's session ID. The write methods
' share one pattern: they build a command, bind values positionally to "?" placeholders, and run
' it only while holding the shared objSynchDB2 lock, which Monitor.TryEnter obtains with the
' TimeOutSyn limit. Each write method records a trace through TraceOperator. On failure it stores
' the exception text in strErrMsg, writes an event log entry with code 5002 and returns False. The
' CSV export writes rows straight into the current HTTP response and closes that response when it
' finishes.
Imports System.Web
Imports System.Data.OleDb
Imports System.Text
Imports System.Threading

Imports TORDALOR.Web.Components.BU.TraceManagement
Imports TORDALOR.Web.Components.BU.Common
Imports TORDALOR.Web.Components.BU.JobManagement
Imports TORDALOR.Web.Components.BU.ConfigFileManagement
Imports TORDALOR.Web.Components.BU.EventLogManagement

Namespace DataAccess
    Partial Public Class SPSDB2Provider
        Inherits TORDALORDataProvider

#Region "ExportToCSV"
        ''' <summary>
        ''' this function shall be used to export the job report to csv file.
        ''' </summary>
        ''' <param name="exportcolumnheadings">A Boolean value specifies whether column headers are exported in the file.</param>
        ''' <param name="strFileName">strFileName is the file name of the export file</param>
        ''' <param name="strSQL">Complete sql statement that is used to get data from table</param>
        ''' <param name="strCurSessionID">The SessionID</param>
        ''' <returns>True if export successfully, False if an error occurs</returns>
        Public Overrides Function ExportToCSV_New(ByVal exportcolumnheadings As Boolean, _
                                   ByVal strFileName As String, _
                                   ByVal strSQL As String, _
                                   ByVal strCurSessionID As String) As Boolean
            ' Taken from the current HTTP context, so this method can only run inside a web
            ' request; every byte it produces goes to this response and nothing is returned but a
            ' success flag.
            Dim response As HttpResponse = System.Web.HttpContext.Current.Response
            ' Declared outside the Try so the Finally block can reach it and close it even when
            ' the query or a row conversion throws.
            Dim objOleDBDataReader As OleDbDataReader = Nothing
            Try
                Dim strHead As String
                Dim objEncoding As Encoding
                Dim strOneLine As String
                Dim intColumn As Integer
                Dim objOleDBCommand As OleDbCommand
                Dim fdt As FormatDateTime
                Dim ds As DataSet

                strHead = ""
                strOneLine = ""
                ' One formatter instance is reused for the date and time columns of every row.
                fdt = New FormatDateTime()

                ' The SQL text runs exactly as the caller gives it, with no parameters, so the
                ' column order of its result decides which mapping below applies to which value.
                objOleDBCommand = New OleDbCommand(strSQL, GetConnection(strCurSessionID))
                ' The event message table is loaded once, before the reader opens. It is passed to
                ' every column-1 lookup, so each row needs no further query to resolve its event
                ' text.
                ds = GetEventMessages(strCurSessionID)
                objOleDBCommand.CommandTimeout = intCommandTimeout
                ' The reader is forward-only, so rows are converted and written one at a time as
                ' they arrive, and the whole result is never held in memory.
                objOleDBDataReader = objOleDBCommand.ExecuteReader()

                'This part to write the data in 
                objEncoding = System.Text.Encoding.GetEncoding("Shift-JIS")
                ' Clear discards anything already buffered for this response, so the downloaded
                ' file holds only the header and data lines written below.
                response.Clear()

                ' The attachment disposition makes the browser save the output under strFileName
                ' instead of showing it.
                response.AddHeader("Content-Disposition", "attachment;filename=" & strFileName)
                response.ContentType = "application/Excel"

                ''Add Columns heading
                'It is assumed that the strSQL has the format  like this: Select field1 as head1, field2 as head2, ..., fieldn as headn from table...
                If exportcolumnheadings = True Then
                    ' The heading line is built from 31 resource strings, a comma after each of
                    ' the first 30 and a newline after the last. The count is fixed and does not
                    ' depend on FieldCount, and it matches result columns 0 to 30, which the
                    ' mappings below handle.
                    strHead = strHead & My.Resources.CSV1 & ","
                    strHead = strHead & My.Resources.CSV2 & ","
                    strHead = strHead & My.Resources.CSV3 & ","
                    strHead = strHead & My.Resources.CSV4 & ","
                    strHead = strHead & My.Resources.CSV5 & ","
                    strHead = strHead & My.Resources.CSV6 & ","
                    strHead = strHead & My.Resources.CSV7 & ","
                    strHead = strHead & My.Resources.CSV8 & ","
                    strHead = strHead & My.Resources.CSV9 & ","
                    strHead = strHead & My.Resources.CSV10 & ","
                    strHead = strHead & My.Resources.CSV11 & ","
                    strHead = strHead & My.Resources.CSV12 & ","
                    strHead = strHead & My.Resources.CSV13 & ","
                    strHead = strHead & My.Resources.CSV14 & ","
                    strHead = strHead & My.Resources.CSV15 & ","
                    strHead = strHead & My.Resources.CSV16 & ","
                    strHead = strHead & My.Resources.CSV17 & ","
                    strHead = strHead & My.Resources.CSV18 & ","
                    strHead = strHead & My.Resources.CSV19 & ","
                    strHead = strHead & My.Resources.CSV20 & ","
                    strHead = strHead & My.Resources.CSV21 & ","
                    strHead = strHead & My.Resources.CSV22 & ","
                    strHead = strHead & My.Resources.CSV23 & ","
                    strHead = strHead & My.Resources.CSV24 & ","
                    strHead = strHead & My.Resources.CSV25 & ","
                    strHead = strHead & My.Resources.CSV26 & ","
                    strHead = strHead & My.Resources.CSV27 & ","
                    strHead = strHead & My.Resources.CSV28 & ","
                    strHead = strHead & My.Resources.CSV29 & ","
                    strHead = strHead & My.Resources.CSV30 & ","
                    strHead = strHead & My.Resources.CSV31 & vbNewLine
                    ' The heading is encoded with the same Shift-JIS encoding as the data lines,
                    ' so the whole file uses one encoding.
                    response.BinaryWrite(objEncoding.GetBytes(strHead))

                End If

                intColumn = 0
                ' Each result row becomes one CSV line. strOneLine collects the fields of the
                ' current row, each followed by a comma.
                While objOleDBDataReader.Read()
                    ''Add Data
                    For intColumn = 0 To objOleDBDataReader.FieldCount - 1
                        ' Values for which IndexOf(",") >= 0 are wrapped in double quotes. Columns
                        ' 1, 2, 3, 9, 10, 15 and 16 get the same mapping in both branches. Columns
                        ' 12, 17, 22 to 24 and 30 are mapped only in the unquoted branch; in the
                        ' quoted branch they are written as read.
                        If objOleDBDataReader(intColumn).ToString.IndexOf(",") >= 0 Then
                            ' Quoted branch: every value is wrapped in double quotes so its
                            ' embedded commas do not split the field. The test looks at the raw
                            ' value, before any mapping.
                            Select Case intColumn
                                Case 1 'Replace Event message with EventMessageID
                                    ' The raw event ID is trimmed and converted with CInt. Text
                                    ' that is not numeric throws here, and the method returns
                                    ' False through the Catch, after earlier rows have already
                                    ' been written to the response.
                                    strOneLine = strOneLine & ControlChars.Quote & JobOperator.GetEventMessageByEventID_New(CInt(objOleDBDataReader(intColumn).ToString.Trim), ds) & ControlChars.Quote & ","
                                Case 2 'Do not display hour and minus when export
                                    strOneLine = strOneLine & ControlChars.Quote & fdt.FormatDate(objOleDBDataReader(intColumn).ToString) & ControlChars.Quote & ","
                                Case 3 'Do not display hour and minus when export
                                    strOneLine = strOneLine & ControlChars.Quote & fdt.FormatTime(objOleDBDataReader(intColumn).ToString) & ControlChars.Quote & ","
                                Case 9 'Start Time
                                    ' The all-zero timestamp marks a time that is not set. It is
                                    ' exported as a single space, so the field is present but
                                    ' empty-looking.
                                    If objOleDBDataReader(intColumn).ToString.Trim = "0000/00/00 00:00:00" Then
                                        strOneLine = strOneLine & ControlChars.Quote & " " & ControlChars.Quote & ","
                                    Else
                                        strOneLine = strOneLine & ControlChars.Quote & objOleDBDataReader(intColumn).ToString & ControlChars.Quote & ","
                                    End If
                                Case 10 'End Time
                                    If objOleDBDataReader(intColumn).ToString.Trim = "0000/00/00 00:00:00" Then
                                        strOneLine = strOneLine & ControlChars.Quote & " " & ControlChars.Quote & ","
                                    Else
                                        strOneLine = strOneLine & ControlChars.Quote & objOleDBDataReader(intColumn).ToString & ControlChars.Quote & ","
                                    End If

                                ' A value of 1 becomes the monochrome label and 2 the color label.
                                ' Anything else, including an empty value, becomes a single space.
                                Case 15 'カラー
                                    If objOleDBDataReader(intColumn).ToString.Trim = "1" Then 'モノクロ
                                        strOneLine = strOneLine & ControlChars.Quote & "モノクロ" & ControlChars.Quote & ","
                                    ElseIf objOleDBDataReader(intColumn).ToString.Trim = "2" Then 'カラー
                                        strOneLine = strOneLine & ControlChars.Quote & "カラー" & ControlChars.Quote & ","
                                    Else
                                        strOneLine = strOneLine & ControlChars.Quote & " " & ControlChars.Quote & ","
                                    End If

                                ' Values 1, 2 and 3 map to the single-sided, short-edge duplex and
                                ' long-edge duplex labels. Any other value becomes a single space.
                                Case 16
                                    If objOleDBDataReader(intColumn).ToString.Trim = "1" Then 'Single-sided printing
                                        strOneLine = strOneLine & ControlChars.Quote & "片面印刷" & ControlChars.Quote & ","
                                    ElseIf objOleDBDataReader(intColumn).ToString.Trim = "2" Then 'Short-edge duplex printing
                                        strOneLine = strOneLine & ControlChars.Quote & "短辺とじ両面印刷" & ControlChars.Quote & ","
                                    ElseIf objOleDBDataReader(intColumn).ToString.Trim = "3" Then 'Long-edge duplex printing
                                        strOneLine = strOneLine & ControlChars.Quote & "長辺とじ両面印刷" & ControlChars.Quote & ","
                                    Else
                                        strOneLine = strOneLine & ControlChars.Quote & " " & ControlChars.Quote & ","
                                    End If
                                Case Else
                                    ' Columns without a special mapping are quoted and written
                                    ' exactly as read, untrimmed.
                                    strOneLine = strOneLine & ControlChars.Quote & objOleDBDataReader(intColumn).ToString & ControlChars.Quote & ","

                            End Select
                        Else
                            ' Unquoted branch: the same mappings as above plus the extra ones,
                            ' each appended with a trailing comma.
                            Select Case intColumn
                                Case 1 'Replace Event message with EventMessageID
                                    strOneLine = strOneLine & JobOperator.GetEventMessageByEventID_New(CInt(objOleDBDataReader(intColumn).ToString.Trim), ds) & ","
                                Case 2 'Do not display hour and minus when export
                                    strOneLine = strOneLine & fdt.FormatDate(objOleDBDataReader(intColumn).ToString) & ","
                                Case 3 'Do not display hour and minus when export
                                    strOneLine = strOneLine & fdt.FormatTime(objOleDBDataReader(intColumn).ToString) & ","

                                Case 9 'Start Time
                                    If objOleDBDataReader(intColumn).ToString.Trim = "0000/00/00 00:00:00" Then
                                        strOneLine = strOneLine & " ,"
                                    Else
                                        strOneLine = strOneLine & objOleDBDataReader(intColumn).ToString & ","
                                    End If
                                Case 10 'End Time
                                    If objOleDBDataReader(intColumn).ToString.Trim = "0000/00/00 00:00:00" Then
                                        strOneLine = strOneLine & " ,"
                                    Else
                                        strOneLine = strOneLine & objOleDBDataReader(intColumn).ToString & ","
                                    End If
                                    'If the unprinted file is deleted, replace deleted time with empty string; otherwise, show deleted time still.
                                Case 12, 17 'Deleted Time, Printing Start Time
                                    ' Column 1 is read raw here, not as the mapped event text. For
                                    ' example, a row whose event ID is "1" keeps its deleted and
                                    ' printing start times, while a row whose event ID is "3"
                                    ' exports both as a single space.
                                    If objOleDBDataReader(1).ToString.Trim <> "1" Then 'Only keeps deleted time if eventlogid = 1 (with eventlogid =1, file still exists on the server)
                                        strOneLine = strOneLine & " ,"
                                    Else
                                        strOneLine = strOneLine & objOleDBDataReader(intColumn).ToString & ","
                                    End If
                                Case 15 'カラー
                                    If objOleDBDataReader(intColumn).ToString.Trim = "1" Then 'モノクロ
                                        strOneLine = strOneLine & "モノクロ" & ","
                                    ElseIf objOleDBDataReader(intColumn).ToString.Trim = "2" Then 'カラー
                                        strOneLine = strOneLine & "カラー" & ","
                                    Else
                                        strOneLine = strOneLine & " ,"
                                    End If
                                Case 16
                                    If objOleDBDataReader(intColumn).ToString.Trim = "1" Then 'Single-sided printing
                                        strOneLine = strOneLine & "片面印刷" & ","
                                    ElseIf objOleDBDataReader(intColumn).ToString.Trim = "2" Then 'Short-edge duplex printing
                                        strOneLine = strOneLine & "短辺とじ両面印刷" & ","
                                    ElseIf objOleDBDataReader(intColumn).ToString.Trim = "3" Then 'Long-edge duplex printing
                                        strOneLine = strOneLine & "長辺とじ両面印刷" & ","
                                    Else
                                        strOneLine = strOneLine & " ,"
                                    End If
                                ' Blank unless column 1, the event ID, is "1"; then 1 and 0 map to the
                                ' two labels and other values export as a single space.
                                Case 22, 23, 24 'Header, Footer, WaterMark
                                    ' The same event-ID test as for columns 12 and 17 decides
                                    ' first whether these flags are shown at all.
                                    If objOleDBDataReader(1).ToString.Trim <> "1" Then
                                        strOneLine = strOneLine & " ,"
                                    Else
                                        If objOleDBDataReader(intColumn).ToString.Trim = "1" Then
                                            strOneLine = strOneLine & "はい" & ","
                                        ElseIf objOleDBDataReader(intColumn).ToString.Trim = "0" Then
                                            strOneLine = strOneLine & "いいえ" & ","
                                        Else
                                            strOneLine = strOneLine & " ,"
                                        End If
                                    End If
                                ' A value of 1 maps to the print-after-hold label and 0 to the
                                ' print-without-hold label. Anything else becomes a single space.
                                ' Unlike the header, footer and watermark flags, this column does
                                ' not depend on the event ID.
                                Case 30 'For Temporary Stop or Print
                                    If objOleDBDataReader(intColumn).ToString.Trim = "1" Then
                                        strOneLine = strOneLine & "一時保留後に印刷" & ","
                                    ElseIf objOleDBDataReader(intColumn).ToString.Trim = "0" Then
                                        strOneLine = strOneLine & "一時保留しないで印刷" & ","
                                    Else
                                        strOneLine = strOneLine & " ,"
                                    End If
                                Case Else
                                    ' All other columns are written as read. For example, a plain
                                    ' value abc becomes "abc," before the trailing comma is
                                    ' trimmed.
                                    strOneLine = strOneLine & objOleDBDataReader(intColumn).ToString & ","
                            End Select
                        End If

                    Next intColumn
                    ''Remove the last comma before comma line end
                    strOneLine = strOneLine.Substring(0, strOneLine.Length - 1) & vbNewLine

                    ' Each finished line is encoded and written at once. For example, fields a and
                    ' b build "a,b,", which is trimmed to "a,b" plus a newline before encoding. If
                    ' FieldCount were 0, the Substring call would receive a length of -1 and
                    ' throw, which ends the export with False.
                    response.BinaryWrite(objEncoding.GetBytes(strOneLine))
                    ' The buffer is reset so the next row does not repeat this row's fields.
                    strOneLine = ""
                End While

                ' Reached after the reader runs out of rows. An empty result still returns True
                ' and produces a file with only the heading, or an empty file when headings are
                ' off.
                Return True

            Catch ex As Exception
                ' The exception is not logged or rethrown. The caller sees only False, and
                ' whatever was already written is still sent by the Finally block.
                Return False
            Finally
                ' The reader is closed on every path, so the session's connection stays usable.
                If Not objOleDBDataReader Is Nothing Then objOleDBDataReader.Close()
                ' Flush sends the buffered bytes, and Close then ends the connection to the
                ' client. After this call, neither this method nor its caller can write anything
                ' more to this response.
                response.Flush()
                response.Close()
            End Try
        End Function
#End Region

#Region "Job Information"

#Region "InsertJobInfo"
        ''' <summary>
        ''' Adds one JobInfo row built from 33 values. The three time strings are first converted to
        ''' timestamp form, and every value is bound positionally in the same order as the column
        ''' list.
        ''' </summary>
        Public Overrides Function InsertJobInfo(ByVal intLCJobID As Integer, _
                                                ByVal intPbPJobID As Integer, _
                                                ByVal strUserSerialNo As String, _
                                                ByVal strUserName As String, _
                                                ByVal strComputerName As String, _
                                                ByVal strIPAddress As String, _
                                                ByVal strHostname As String, _
                                                ByVal strMACAddress As String, _
                                                ByVal strStartTime As String, _
                                                ByVal strEventTime As String, _
                                                ByVal strEndTime As String, _
                                                ByVal strDocumentName As String, _
                                                ByVal intPages As Integer, _
                                                ByVal strPaperName As String, _
                                                ByVal strPaperSize As String, _
                                                ByVal chrColor As Char, _
                                                ByVal chrDuplex As Char, _
                                                ByVal intCopies As Integer, _
                                                ByVal strPrinterName As String, _
                                                ByVal strPortName As String, _
                                                ByVal strApplication As String, _
                                                ByVal strOS As String, _
                                                ByVal chrHeader As Char, _
                                                ByVal chrFooter As Char, _
                                                ByVal chrWaterMark As Char, _
                                                ByVal chrDHI As Char, _
                                                ByVal intEventID As Integer, _
                                                ByVal intPagesCurrent As Integer, _
                                                ByVal strApproverName As String, _
                                                ByVal strSoftwareVersion As String, _
                                                ByVal strSettingVersion As String, _
                                                ByVal chrLocalLog As Char, _
                                                ByVal strDescription As String, _
                                                ByVal strCurSessionID As String) As Boolean
            ' The trace collects the SQL, the connection state and the session ID, and is exported
            ' on both the success path and the failure path.
            Dim objTraceManagement As New TraceOperator
            Dim strSQL As String = ""
            Dim objOleDBCommand As OleDbCommand
            Dim fdt As FormatDateTime

            fdt = New FormatDateTime()
            Try
                ' The start, event and end times are converted by the shared formatter before
                ' binding, so callers pass them in the formatter's input form, not as DB2
                ' timestamps.
                strStartTime = fdt.ConvertToTimeStampFormat(strStartTime)
                strEventTime = fdt.ConvertToTimeStampFormat(strEventTime)
                strEndTime = fdt.ConvertToTimeStampFormat(strEndTime)

                ' The column list and the value array further down must stay in the same order and
                ' both hold 33 entries, because OleDb binds "?" placeholders by position, not by
                ' name.
                strSQL = "INSERT INTO JobInfo(LCJobID, PbPJobID, UserSerialNo, UserName, ComputerName, IPAddress, Hostname, MACAddress, StartTime,"
                strSQL = strSQL & " EventTime, EndTime, DocumentName, Pages, PaperName, PaperSize, Color, Duplex, Copies, PrinterName, PortName, Application, "
                strSQL = strSQL & " OS, Header, Footer, WaterMark, DHI, EventID, PagesCurrent, ApproverName, SoftwareVersion, SettingVersion, LocalLog, Description)"
                ' Three groups of ten placeholders plus three, giving 33 in total, one for each
                ' listed column.
                strSQL = strSQL & " VALUES(?,?,?,?,?,?,?,?,?,?," & "?,?,?,?,?,?,?,?,?,?," & "?,?,?,?,?,?,?,?,?,?," & "?,?,?)"
                ' The SQL is stored before it runs, so strErrMsg holds the statement text until a
                ' failure replaces it with the exception text.
                strErrMsg = "strSQL=" & strSQL

                objTraceManagement.InException = False
                objTraceManagement.AddStartDateTime(Now())
                objTraceManagement.AddMethodName("SPSDB2Provider_InsertJobInfor()")
                objTraceManagement.AddVariable("strSQL", strSQL)
                objOleDBCommand = New OleDbCommand(strSQL, GetConnection(strCurSessionID))
                ' The Char flags are turned into one-character strings with CStr. The integers are
                ' bound as boxed numbers.
                For Each objValue As Object In New Object() {intLCJobID, intPbPJobID, strUserSerialNo, strUserName, strComputerName, strIPAddress, strHostname, strMACAddress, strStartTime, _
                                                             strEventTime, strEndTime, strDocumentName, intPages, strPaperName, strPaperSize, CStr(chrColor), CStr(chrDuplex), intCopies, strPrinterName, strPortName, strApplication, _
                                                             strOS, CStr(chrHeader), CStr(chrFooter), CStr(chrWaterMark), CStr(chrDHI), intEventID, intPagesCurrent, strApproverName, strSoftwareVersion, strSettingVersion, CStr(chrLocalLog), strDescription}
                    ' A Nothing string is bound as an empty string instead. Boxed integers and
                    ' converted chars are never Nothing, so for them the value passes through
                    ' unchanged.
                    objOleDBCommand.Parameters.AddWithValue("?", If(objValue, ""))
                Next
                ' The shared lock serializes database statements across all instances and
                ' threads. The statement runs only if the lock is obtained within TimeOutSyn
                ' milliseconds; otherwise it is not executed.
                blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        ' The insert runs only inside the lock, so it cannot overlap any other
                        ' statement that is guarded by objSynchDB2.
                        objOleDBCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        ' The rethrow passes the error to the outer Catch for logging. The Finally
                        ' block releases the lock first, so a failing statement never leaves the
                        ' lock held.
                        Throw
                    Finally
                        ' The exit sits inside the If, so it runs only when TryEnter succeeded.
                        ' Exiting a monitor that was never entered would throw.
                        Monitor.Exit(objSynchDB2)
                    End Try
                End If

                ' The session's connection is looked up again only to record its state in the
                ' trace.
                objTraceManagement.AddVariable("State", GetConnection(strCurSessionID).State.ToString)
                objTraceManagement.AddVariable("Time", Now.ToString)
                objTraceManagement.AddVariable("ID", strCurSessionID)
                objTraceManagement.AddEndDateTime(Now())
                objTraceManagement.ExportMethodInfo()
                Return True
            Catch ex As Exception
                ' The exception text replaces the SQL in strErrMsg, so callers that read it after
                ' a False result see the cause.
                strErrMsg = ex.ToString
                objTraceManagement.AddVariable("Error Message", ex.ToString)
                objTraceManagement.InException = True
                objTraceManagement.AddEndDateTime(Now())
                objTraceManagement.ExportMethodInfo()
                ' The event log entry records the database address, port, user name and SQL from
                ' the configuration, with the password written as asterisks.
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ********" & ". SQL: " & strSQL, "InsertJobInfo()", EventLogEntryType.Error, 5002)

                Return False
            End Try
        End Function
#End Region

#Region "Update PagesCurrent and PagesLimitPrinted"


        ''' <summary>
        ''' Sets the Users.PagesCurrent value of the user whose SerialNo matches, under the shared
        ''' lock. The result is True when no exception occurs.
        ''' </summary>
        Public Overrides Function UpdatePagesCurrent(ByVal strUserSerialNo As String, _
                                                    ByVal intNewPagesCurrent As Integer, _
                                                    ByVal strCurSessionID As String) As Boolean

            Dim objTraceManagement As New TraceOperator
            Dim strSQL As String = ""
            Dim objOleDBCommand As OleDbCommand

            Try
                objTraceManagement.AddStartDateTime(Now())
                objTraceManagement.InException = False
                objTraceManagement.AddMethodName("SPSDB2Provider_UpdatePagesCurrent")
                objTraceManagement.AddVariable("strUserSerialNo", strUserSerialNo)
                objTraceManagement.AddVariable("intPagesCurrent", intNewPagesCurrent)

                ' The new count is placed into the SQL text and only the serial number is bound.
                ' Because the value is an Integer, the text is always a plain number; for example,
                ' 150 gives "SET PagesCurrent =  150".
                strSQL = "UPDATE Users SET PagesCurrent =  " & intNewPagesCurrent & " WHERE SerialNo = ?"
                objTraceManagement.AddVariable("strSQL", strSQL)

                objOleDBCommand = New OleDbCommand(strSQL, GetConnection(strCurSessionID))
                ' A Nothing serial is bound as an empty string and matches only a user whose
                ' SerialNo is empty. If no row matches, the update changes nothing and raises no
                ' error.
                objOleDBCommand.Parameters.AddWithValue("?", If(strUserSerialNo, ""))
                ' The lock handling is the same as in InsertJobInfo: the update runs only if
                ' objSynchDB2 is obtained within TimeOutSyn, and the lock is released in the inner
                ' Finally.
                blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        objOleDBCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        Throw
                    Finally
                        Monitor.Exit(objSynchDB2)
                    End Try
                End If

                ' The trace is exported on success as well as in the Catch block, so each call
                ' leaves exactly one trace record.
                objTraceManagement.AddEndDateTime(Now())
                objTraceManagement.ExportMethodInfo()
                Return True
            Catch ex As Exception
                objTraceManagement.InException = True
                strErrMsg = ex.ToString
                objTraceManagement.AddVariable("Error Message", ex.ToString)
                objTraceManagement.AddEndDateTime(Now())
                objTraceManagement.ExportMethodInfo()
                ' The log entry has the same shape as InsertJobInfo's, differing only in the
                ' method name passed to WriteEntry.
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ********" & ". SQL: " & strSQL, "UpdatePagesCurrent()", EventLogEntryType.Error, 5002)

                Return False
            End Try
        End Function

        ''' <summary>
        ''' Sets Users.PagesLimitPrinted for one serial number. It mirrors UpdatePagesCurrent in SQL
        ''' shape, binding, locking and error handling.
        ''' </summary>
        Public Overrides Function UpdatePagesPrinted(ByVal strUserSerialNo As String, _
                                                     ByVal intNewPagesPrinted As Integer, _
                                                     ByVal strCurSessionID As String) As Boolean
            Dim objTraceManagement As New TraceOperator
            Dim strSQL As String = ""
            Dim objOleDBCommand As OleDbCommand

            Try
                objTraceManagement.AddStartDateTime(Now())
                objTraceManagement.InException = False
                objTraceManagement.AddMethodName("SPSDB2Provider_UpdatePagesPrinted()")
                objTraceManagement.AddVariable("strUserSerialNo", strUserSerialNo)
                objTraceManagement.AddVariable("intPagesCurrent", intNewPagesPrinted)

                ' As in UpdatePagesCurrent, the integer count goes into the SQL text and the
                ' serial number is the only bound parameter.
                strSQL = "UPDATE Users SET PagesLimitPrinted =  " & intNewPagesPrinted & " WHERE SerialNo = ?"
                objTraceManagement.AddVariable("strSQL", strSQL)

                objOleDBCommand = New OleDbCommand(strSQL, GetConnection(strCurSessionID))
                ' Null handling is the same as in the other updates: Nothing becomes an empty
                ' string before binding.
                objOleDBCommand.Parameters.AddWithValue("?", If(strUserSerialNo, ""))
                blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        objOleDBCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        Throw
                    Finally
                        Monitor.Exit(objSynchDB2)
                    End Try
                End If

                objTraceManagement.AddEndDateTime(Now())
                objTraceManagement.ExportMethodInfo()
                Return True
            Catch ex As Exception
                objTraceManagement.InException = True
                strErrMsg = ex.ToString
                objTraceManagement.AddVariable("Error Message", ex.ToString)
                objTraceManagement.AddEndDateTime(Now())
                objTraceManagement.ExportMethodInfo()
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ********" & ". SQL: " & strSQL, "UpdatePagesPrinted()", EventLogEntryType.Error, 5002)
                Return False
            End Try
        End Function
#End Region

#Region "Delete JobInfo"
        ''' <summary>
        ''' Deletes every JobInfo row whose StartTime lies between the two dates, inclusive, in
        ''' committed batches of intBatchSize rows. The shared lock is held for the whole loop.
        ''' </summary>
        Public Overrides Function DeleteJobInfoByDate(ByVal strFromDate As String, _
                                                      ByVal strToDate As String, _
                                                      ByVal strCurSessionID As String) As Boolean
            ' Assigned anew on every pass of the batch loop. The Catch block rolls back whichever
            ' transaction is current.
            Dim objTransaction As OleDbTransaction
            Dim objTraceManagement As New TraceOperator
            Dim strSQL As String = ""
            Dim fdt As FormatDateTime

            Dim objOleDBCommand As OleDbCommand
            Dim objOleDBConnection As OleDbConnection
            Dim intBatchSize As Integer
            Dim intReturnValue As Integer

            ' The maximum number of rows removed per statement and per commit.
            intBatchSize = 10000
            ' One command object serves every batch. Its parameters are added once, and only the
            ' transaction changes between passes.
            objOleDBCommand = New OleDbCommand()
            fdt = New FormatDateTime()

            Try
                ' The range bounds go through the same timestamp conversion as the times stored by
                ' InsertJobInfo, so both sides of the comparison share one format.
                strFromDate = fdt.ConvertToTimeStampFormat(strFromDate)
                strToDate = fdt.ConvertToTimeStampFormat(strToDate)

                objTraceManagement.AddStartDateTime(Now())
                objTraceManagement.InException = False
                objTraceManagement.AddMethodName("SPSDB2Provider_DeleteJobInfoByDate()")
                objTraceManagement.AddVariable("strFromDate", strFromDate)
                objTraceManagement.AddVariable("strToDate", strToDate)

                ' Each execution deletes at most intBatchSize rows from the inclusive StartTime
                ' range, using a DB2 delete from a fullselect limited by FETCH FIRST. With 25,000
                ' matching rows and intBatchSize = 10000, the loop runs four times, removing 10000,
                ' 10000, 5000 and then 0 rows, which ends it.
                strSQL = "DELETE FROM (SELECT * FROM JobInfo WHERE "
                strSQL = strSQL & " JobInfo.StartTime >= ?"
                strSQL = strSQL & " AND JobInfo.StartTime <= ?"
                strSQL = strSQL & " FETCH FIRST " & intBatchSize & " ROWS ONLY)"
                objTraceManagement.AddVariable("strSQL", strSQL)

                ' The connection is kept in a local variable because each batch opens its
                ' transaction on it directly.
                objOleDBConnection = GetConnection(strCurSessionID)
                objOleDBCommand.Connection = objOleDBConnection
                ' The order matters: the first parameter fills the lower bound (>=) and the second
                ' the upper bound (<=).
                objOleDBCommand.Parameters.AddWithValue("?", If(strFromDate, ""))
                objOleDBCommand.Parameters.AddWithValue("?", If(strToDate, ""))

                blnEnteredOK = Monitor.TryEnter(objSynchDB2, TimeOutSyn)
                If blnEnteredOK Then
                    Try
                        Do
                            ' Each batch runs in its own transaction and is committed before the
                            ' next one starts. If a later batch fails, only the rows of that batch
                            ' are rolled back, and earlier batches stay deleted.
                            objTransaction = objOleDBConnection.BeginTransaction()
                            objOleDBCommand.Transaction = objTransaction
                            objOleDBCommand.CommandText = strSQL
                            ' ExecuteNonQuery returns the number of rows this batch deleted. A
                            ' value of 0 means no rows in the range remain, which ends the loop.
                            intReturnValue = objOleDBCommand.ExecuteNonQuery()
                            ' The commit inside the loop keeps each transaction to at most
                            ' intBatchSize rows.
                            objTransaction.Commit()
                        Loop While (intReturnValue <> 0)

                    Catch ex As Exception
                        Try
                            ' Rolls back only the batch that failed. Any error from the rollback
                            ' itself is swallowed, so the original exception is the one rethrown.
                            objTransaction.Rollback()
                        Catch ex2 As Exception

                        End Try
                        ' The rethrow lets the outer Catch log the failure, after the Finally
                        ' block has released the lock.
                        Throw
                    Finally
                        ' The lock is held across all batches and released once, so no other
                        ' guarded statement can run until the whole range is deleted or the loop
                        ' fails.
                        Monitor.Exit(objSynchDB2)
                    End Try
                End If

                objTraceManagement.AddEndDateTime(Now())
                objTraceManagement.ExportMethodInfo()
                ' An empty range still returns True: the first batch deletes 0 rows and the loop
                ' ends after one commit.
                Return True

            Catch ex As Exception
                objTraceManagement.InException = True
                strErrMsg = ex.ToString
                objTraceManagement.AddVariable("Error Message", ex.ToString)
                objTraceManagement.AddEndDateTime(Now())
                objTraceManagement.ExportMethodInfo()
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5002, 1, "DB's IP address: " & ReadConfigFile.DBLKeyValue & ". DB's port: " & ReadConfigFile.DBPortKeyValue & ". Username: " & ReadConfigFile.DBUIDKeyValue & ". Password: ********" & ". SQL: " & strSQL, "DeleteJobInfoByDate()", EventLogEntryType.Error, 5002)
                ' Batches committed before the failure stay deleted even though the method returns
                ' False.
                Return False

            End Try

        End Function
#End Region

#End Region


    End Class

End Namespace
