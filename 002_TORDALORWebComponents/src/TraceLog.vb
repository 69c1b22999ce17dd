' Keeps process-wide trace settings in Shared fields and writes session markers to the trace file.
' Initial reads the level and the enable flag from configuration on each call. On its first call
' it also resolves the file path, creates the folder and writes Begin Log. ExportLogInfo writes
' Begin Log or End Log records through WriteTimeToLog. TraceOperator reads blnIsEnable, intLevel
' and strFileName and reuses addHeader, so Initial must run before tracing writes anything.
Imports System.IO
Imports System.Text
Imports TORDALOR.Web.Components.BU.EventLogManagement
Imports TORDALOR.Web.Components.BU.ConfigFileManagement
Imports TORDALOR.Web.Components.BU.Common

Public Class TraceLog
    ''' <summary>
    ''' Set on the first call to Initial whether or not tracing is enabled; if tracing is disabled
    ''' on that call, later calls never set strFileName.
    ''' </summary>
    Public Shared blnCreated As Boolean = False
    Public Shared blnIsEnable As Boolean = False
    Public Shared intLevel As Integer = 1   'default
    Public Shared strFileName As String
    Public Shared dtmStartLog As DateTime
    Public Shared dtmEndLog As DateTime
    Public Shared strVersion As String = ""

    Public Const BeginLog As String = "Begin Log"
    Public Const EndLog As String = "End Log"

    Public Shared Sub Initial(ByVal strAppPath As String)
        Try
            'Get Trace Level
            intLevel = ReadConfigFile.TraceLevelKeyValue

            ' Out-of-range levels fall back to 1; for example, a configured 0 or 5 becomes 1,
            ' which keeps intLevel within the range ExportMethodInfo accepts.
            If intLevel < 1 Or intLevel > 3 Then
                'default intLevel = 1
                intLevel = 1
            End If

            'Get AppTraceEnable 
            If ReadConfigFile.AppTraceEnabledKeyValue Then
                blnIsEnable = True
            Else
                blnIsEnable = False
            End If

            If Not blnCreated Then
                blnCreated = True
                If blnIsEnable = True Then
                    strFileName = ReadConfigFile.AppLogFilePathNameKeyVaue
                    strVersion = ReadConfigFile.VerKeyValue

                    ' InStr returns a position, and Or of two positions is nonzero when either
                    ' separator is present; for example, "logs\trace.txt" gives 5 and is treated
                    ' as a path.
                    If InStr(strFileName, "\") Or InStr(strFileName, "/") Then
                        Dim strPath As String
                        strPath = Path.GetDirectoryName(strFileName)

                        ' CreateDirectory does nothing when the folder already exists, so repeated
                        ' start-ups do not fail here.
                        Directory.CreateDirectory(strPath)
                    Else
                        ' A bare file name is placed in the application folder; for example,
                        ' "trace.log" with "C:\App" becomes "C:\App\trace.log".
                        strFileName = strAppPath & "\" & strFileName
                    End If

                    ExportLogInfo(BeginLog)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Any status other than BeginLog or EndLog is ignored; the matching timestamp is kept in
    ''' dtmStartLog or dtmEndLog as well as written.
    ''' </summary>
    Public Shared Sub ExportLogInfo(ByVal strStatus As String)
        If strStatus = BeginLog Then
            dtmStartLog = Now
            WriteTimeToLog(TraceLog.strFileName, strStatus, dtmStartLog)
        ElseIf strStatus = EndLog Then
            dtmEndLog = Now
            WriteTimeToLog(TraceLog.strFileName, strStatus, dtmEndLog)
        End If
    End Sub
    ''' <summary>
    ''' Appends a three-line record (status, time and trace level) with no separator line; unlike
    ''' WriteTextFile, it reports exceptions to the event log.
    ''' </summary>
    Public Shared Sub WriteTimeToLog(ByVal strFileName As String, ByVal strStatus As String, ByVal dtmTime As DateTime)
        Dim objEncoding As Encoding
        Dim objFileStream As FileStream
        objEncoding = Encoding.GetEncoding("UTF-8")
        Dim strTemplate As String = ""
        Dim objStreamWriter As StreamWriter

        Try
            'If File Not Exist, Create File Then Add Header
            If Not System.IO.File.Exists(strFileName) Then
                objFileStream = New FileStream(strFileName, FileMode.OpenOrCreate)
                strTemplate = addHeader(strTemplate)
            Else
                objFileStream = New FileStream(strFileName, FileMode.OpenOrCreate)
            End If
            Dim objFormatDateTime As New FormatDateTime
            If Not objFileStream.CanRead Then
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5003, 2, "File Name: " & strFileName, "WriteTextFile()", EventLogEntryType.Error, 5003)
                Exit Sub
            End If

            If Not objFileStream.CanWrite Then
                EventLogOperator.WriteEntry(My.Resources.EventLogMessage5003, 3, "File Name: " & strFileName, "WriteTextFile()", EventLogEntryType.Error, 5003)
                Exit Sub
            End If
            If (objFileStream.CanRead And objFileStream.CanWrite) Then
                'Going to the end of record
                objStreamWriter = New System.IO.StreamWriter(objFileStream, objEncoding)
                objStreamWriter.BaseStream.Seek(0, System.IO.SeekOrigin.End)

                strTemplate &= strStatus & vbCrLf
                strTemplate &= "Date Time" & " : " & objFormatDateTime.ConvertStr(dtmTime.ToString) & vbCrLf
                strTemplate &= "Trace Level" & " : " & intLevel.ToString & vbCrLf

                objStreamWriter.Write(strTemplate)
                objStreamWriter.Flush()
                objFileStream.Close()
            End If
        Catch ex As Exception
            EventLogOperator.WriteEntry(My.Resources.EventLogMessage5003, 3, "File Name: " & strFileName, "WriteTextFile()", EventLogEntryType.Error, 5003)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the input with a version line, a title line and a dashed rule appended; both writers
    ''' call it only when the file does not exist yet, so the header appears once at the top.
    ''' </summary>
    Public Shared Function addHeader(ByVal strTemplate As String) As String
        strTemplate &= "ISec Server Version " & strVersion & vbCrLf
        strTemplate &= "Logging information" & vbCrLf
        strTemplate &= "--------------------------------------------------------------------" & vbCrLf
        Return strTemplate
    End Function
End Class
