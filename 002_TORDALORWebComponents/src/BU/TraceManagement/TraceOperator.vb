' Collects trace data for one method call and appends it as a text record to the shared trace file
' set up by TraceLog. Callers fill a per-instance TraceInfo through AddMethodName,
' AddStartDateTime, AddVariable and AddEndDateTime, then call ExportMethodInfo. ExportMethodInfo
' copies those values and hands them to WriteTextFile. Each of these steps takes the Shared lock
' objSynch, so instances on different threads do not interleave their updates or file writes.
' VariableInfo is the entry stored for each traced name and value, stamped with the time it was
' recorded.
Imports System.IO
Imports System.Text
Imports TORDALOR.Web.Components.BU.EventLogManagement
Imports TORDALOR.Web.Components.BU.ConfigFileManagement
Imports TORDALOR.Web.Components.BU.Common

Namespace BU.TraceManagement
    Public Class TraceOperator
        ''' <summary>
        ''' Shared across all instances, so one lock guards every write to the single trace file,
        ''' not just one instance's TraceInfo.
        ''' </summary>
        Public Shared objSynch As New Object
        ''' <summary>
        ''' Column width for variable names in the Variables section; LSet pads shorter names with
        ''' spaces and cuts longer ones to this many characters.
        ''' </summary>
        Public MLENVAR As Integer = 30
        ''' <summary>
        ''' Holds the result of the latest TryEnter; with an infinite timeout, TryEnter returns only
        ''' after the lock is taken, so the checks on it see True.
        ''' </summary>
        Dim blnEnteredOK As Boolean
        ''' <summary>
        ''' With Timeout.Infinite, TryEnter waits until the lock is free rather than giving up after
        ''' a timeout.
        ''' </summary>
        Private TimeOutSync As Integer = System.Threading.Timeout.Infinite
        ''' <summary>
        ''' Per-instance buffer of method name, start and end times and variables; it is only read
        ''' and written while objSynch is held.
        ''' </summary>
        Private objTraceInfo As New TraceInfo()

        ''' <summary>
        ''' Printed as the In Exception line of each record; it is not reset after export, so an
        ''' instance keeps reporting the last value set.
        ''' </summary>
        Private blnInException As Boolean = False
        Public Property InException() As Boolean
            Get
                Return blnInException
            End Get
            Set(ByVal Value As Boolean)
                blnInException = Value
            End Set
        End Property

        Public Sub ExportMethodInfo()
            ' Only levels 1 to 3 export; level 1 writes the name and times only, while levels 2
            ' and 3 also list variables in WriteTextFile.
            If (TraceLog.blnIsEnable = True) AndAlso (TraceLog.intLevel > 0 And TraceLog.intLevel < 4) Then

                blnEnteredOK = System.Threading.Monitor.TryEnter(objSynch, TimeOutSync)
                If blnEnteredOK = True Then
                    Try
                        Dim dtmStartDateTime, dtmEndDateTime As DateTime
                        Dim objVariable() As VariableInfo
                        Dim strMethodName As String

                        ' Values are copied out while the lock is held, so the record reflects one
                        ' consistent state of objTraceInfo.
                        dtmStartDateTime = objTraceInfo.StartDateTime
                        dtmEndDateTime = objTraceInfo.EndDateTime
                        objVariable = objTraceInfo.GetArrayOfVariable
                        strMethodName = objTraceInfo.MethodName

                        ' Exceptions raised while gathering or writing are swallowed, so a tracing
                        ' failure does not reach the traced method.
                        WriteTextFile(TraceLog.strFileName, TraceLog.intLevel, dtmStartDateTime, strMethodName, objVariable, dtmEndDateTime)
                    Catch ex As Exception
                    Finally
                        System.Threading.Monitor.Exit(objSynch)
                    End Try
                End If
            End If
        End Sub
        ''' <summary>
        ''' Appends one Begin Method to End Method record; a missing file is created and gets the
        ''' TraceLog header first, and a failure to open the stream is reported to the event log and
        ''' the record is dropped.
        ''' </summary>
        Private Sub WriteTextFile(ByVal strFileName As String, ByVal intLevel As Integer, ByVal dtmStartDateTime As DateTime, ByVal strMethodName As String, ByVal objVariable() As VariableInfo, ByVal dtmEndDateTime As DateTime)
            Dim objEncoding As Encoding
            Dim objFileStream As FileStream
            objEncoding = Encoding.GetEncoding("UTF-8")
            Dim i As Integer = 0
            Dim strTemplate As String = ""
            Dim objStreamWriter As StreamWriter

            'If File Not Exist, Create File Then Add Header
            If Not System.IO.File.Exists(strFileName) Then
                Try
                    ' OpenOrCreate opens at position 0, so the later Seek to the end is what turns
                    ' the write into an append instead of overwriting existing text.
                    objFileStream = New FileStream(strFileName, FileMode.OpenOrCreate)
                    strTemplate = TraceLog.addHeader(strTemplate)
                Catch ex As Exception
                    EventLogOperator.WriteEntry(My.Resources.EventLogMessage5003, 3, "File Name: " & strFileName, "WriteTextFile()", EventLogEntryType.Error, 5003)
                    Exit Sub
                End Try
            Else
                'if file exist
                Try
                    objFileStream = New FileStream(strFileName, FileMode.OpenOrCreate)
                Catch ex As Exception
                    EventLogOperator.WriteEntry(My.Resources.EventLogMessage5003, 2, "File Name: " & strFileName, "WriteTextFile()", EventLogEntryType.Error, 5003)
                    Exit Sub
                End Try
            End If
            Try
                Dim objFormatDateTime As New FormatDateTime
                ' A stream without read or write access is only logged here; the combined check
                ' below then skips the record.
                If Not objFileStream.CanRead Then
                    EventLogOperator.WriteEntry(My.Resources.EventLogMessage5003, 2, "File Name: " & strFileName, "WriteTextFile()", EventLogEntryType.Error, 5003)
                End If
                If Not objFileStream.CanWrite Then
                    EventLogOperator.WriteEntry(My.Resources.EventLogMessage5003, 3, "File Name: " & strFileName, "WriteTextFile()", EventLogEntryType.Error, 5003)
                End If
                If (objFileStream.CanRead And objFileStream.CanWrite) Then
                    'Going to the end of record before the writer is made, so it adds no byte order
                    'mark to a file that already has text.
                    objFileStream.Seek(0, SeekOrigin.End)
                    objStreamWriter = New StreamWriter(objFileStream, objEncoding)

                    strTemplate = strTemplate & "Begin Method " & vbCrLf
                    strTemplate = strTemplate & "Date Time" & ": " & objFormatDateTime.ConvertStr(dtmStartDateTime.ToString) & vbCrLf
                    strTemplate = strTemplate & "Method Name" & ": " & strMethodName & vbCrLf
                    ' At level 1 the Variables block is left out entirely.
                    If intLevel = 2 Or intLevel = 3 Then
                        strTemplate = strTemplate & "Variables" & ": " & vbCrLf
                        ' The array is read again from objTraceInfo, so the objVariable argument
                        ' is replaced by the current contents.
                        objVariable = objTraceInfo.GetArrayOfVariable
                        If Not (objVariable Is Nothing) Then
                            ' Rows start at index 1, so element 0 of the array is not printed, and
                            ' an array of length 1 prints no rows.
                            For i = 1 To objVariable.Length - 1
                                Dim strTempTime As String
                                strTempTime = objFormatDateTime.FormatTime(objVariable(i).TimeOfVariable)
                                ' Each row is a 4-wide index, a 10-wide time and a MLENVAR-wide
                                ' name, then the value; for example, i = 7 gives "7" plus three
                                ' spaces. A Nothing value prints as empty text, while a value CStr
                                ' cannot convert throws, and the Catch below drops the whole
                                ' record.
                                strTemplate = strTemplate & LSet(i.ToString, 4) & LSet(strTempTime, 10) & LSet(objVariable(i).NameOfVariable, MLENVAR) & CStr(objVariable(i).ValueOfVariable) & vbCrLf
                            Next i
                        End If
                    End If
                    strTemplate = strTemplate & "In Exception" & ": " & blnInException.ToString & vbCrLf
                    strTemplate = strTemplate & "Date Time" & ": " & objFormatDateTime.ConvertStr(dtmEndDateTime.ToString) & vbCrLf
                    strTemplate = strTemplate & "End Method" & vbCrLf
                    strTemplate = strTemplate & "------------------------------------------------------------------------" & vbCrLf

                    ' The record is built in memory and written in one call, so a failure while
                    ' building it leaves the file unchanged.
                    objStreamWriter.Write(strTemplate)
                    objStreamWriter.Flush()
                    objFileStream.Close()
                End If
            Catch ex As Exception
            Finally
                objFileStream.Close()
            End Try
        End Sub
        ''' <summary>
        ''' Records a name and value stamped with the current time. It checks only the enable flag,
        ''' not the level, so variables are still collected at level 1, where they are not printed.
        ''' </summary>
        Public Sub AddVariable(ByVal objName As String, ByVal objValue As Object)
            If TraceLog.blnIsEnable = True Then
                blnEnteredOK = System.Threading.Monitor.TryEnter(objSynch, TimeOutSync)
                If blnEnteredOK = True Then
                    Try
                        Dim objVariable As New VariableInfo(Now, objName, objValue)
                        objTraceInfo.SetVariable = objVariable
                    Catch ex As Exception
                    Finally
                        System.Threading.Monitor.Exit(objSynch)
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' The start, end and method-name setters take the lock but ignore TraceLog.blnIsEnable, so
        ''' they update objTraceInfo even when tracing is off.
        ''' </summary>
        Public Sub AddStartDateTime(ByVal dtmDateTime As DateTime)
            blnEnteredOK = System.Threading.Monitor.TryEnter(objSynch, TimeOutSync)
            If blnEnteredOK = True Then
                Try
                    objTraceInfo.StartDateTime = dtmDateTime
                Catch ex As Exception
                Finally
                    System.Threading.Monitor.Exit(objSynch)
                End Try
            End If
        End Sub

        Public Sub AddEndDateTime(ByVal dtmDateTime As DateTime)
            blnEnteredOK = System.Threading.Monitor.TryEnter(objSynch, TimeOutSync)
            If blnEnteredOK = True Then
                Try
                    objTraceInfo.EndDateTime = dtmDateTime
                Catch ex As Exception
                Finally
                    System.Threading.Monitor.Exit(objSynch)
                End Try
            End If
        End Sub

        Public Sub AddMethodName(ByVal strMethodName As String)
            blnEnteredOK = System.Threading.Monitor.TryEnter(objSynch, TimeOutSync)
            If blnEnteredOK = True Then
                Try
                    objTraceInfo.MethodName = strMethodName
                Catch ex As Exception
                Finally
                    System.Threading.Monitor.Exit(objSynch)
                End Try
            End If
        End Sub
    End Class

    ''' <summary>
    ''' One traced value: its name, the value as an Object and the time it was recorded. The
    ''' parameterless constructor keeps the construction time, an empty name and a Nothing value.
    ''' </summary>
    Public Class VariableInfo

        Private strNameOfVariable As String = ""
        Private objValueOfVariable As Object = Nothing
        Private dtmTimeOfVariable As DateTime = Now

        Sub New()
        End Sub
        ''' <summary>
        ''' The value is stored as given and converted to text only at export, so a mutable object
        ''' shows its state at export time rather than when it was added.
        ''' </summary>
        Sub New(ByVal dtmTime As DateTime, ByVal strName As String, ByVal objValue As Object)
            dtmTimeOfVariable = dtmTime
            objValueOfVariable = objValue
            strNameOfVariable = strName
        End Sub

        Public Property NameOfVariable() As String
            Get
                Return strNameOfVariable
            End Get
            Set(ByVal Value As String)
                strNameOfVariable = Value
            End Set
        End Property

        Public Property TimeOfVariable() As DateTime
            Get
                Return dtmTimeOfVariable
            End Get
            Set(ByVal Value As DateTime)
                dtmTimeOfVariable = Value
            End Set
        End Property

        Public Property ValueOfVariable() As Object
            Get
                Return objValueOfVariable
            End Get
            Set(ByVal Value As Object)
                objValueOfVariable = Value
            End Set
        End Property
    End Class
End Namespace
