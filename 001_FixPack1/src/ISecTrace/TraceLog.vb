' Writes session markers to a trace file and keeps the shared tracing settings that other trace
' code reads. Initial reads the config file into those settings through GetCfgInfo, then writes a
' "Begin Log" entry. After that, ExportLogInfo appends a stamped entry for the begin or end
' marker. Every write checks blnIsEnable and blnFileName, so Initial must run before any trace
' output appears.
Imports System.IO
Imports System.Text
Imports FixPack1.Common
Namespace ISecTrace
Public Class TraceLog
    ''' <summary>
    ''' Master switch for all trace output. Initial sets it true only when the config value reads
    ''' "true" in any letter case.
    ''' </summary>
    Public Shared blnIsEnable As Boolean = False
    ''' <summary>
    ''' Detail level, kept between 1 and 3 by GetCfgInfo. Level 2 or 3 adds variable listings to
    ''' method blocks.
    ''' </summary>
    Public Shared intLevel As Integer = 1
    Public Shared Type As String = ""
    Public Shared strFileName As String
    Public Shared dtmStartLog As Date
    Public Shared dtmEndLog As Date
    Public Const BeginLog As String = "Begin Log"
    Public Const EndLog As String = "End Log"

    ''' <summary>
    ''' Reads the config file line by line and returns the trace file path, the enable text and the
    ''' level through ByRef. A key matches if it appears anywhere in a trimmed line. A later
    ''' matching line overwrites an earlier one.
    ''' </summary>
    Private Shared Sub GetCfgInfo(ByRef strFName As String, ByRef strEnable As String, ByRef iLevel As Integer)
        Dim objFile As StreamReader = Nothing
        Dim strTemplate As String = ""
        Dim strVar() As String    'variables
        Dim y As Integer = 0
        Dim blnFlag As Boolean = False
        Dim strTraceFileName As String = ""
        Dim objFixProcess As New FixPack1.Common.FixProcess
        Try
            objFile = File.OpenText(FixPack1.Common.SubMain.mstrSource & "\" & FixPack1.Common.SubMain.mstrConfigFileName)
            strTemplate = objFile.ReadToEnd
            strVar = Split(strTemplate, vbCrLf)
            For y = 0 To strVar.Length - 1
                Dim strTempString As String = strVar(y).Trim
                If InStr(strTempString, FixPack1.Common.SubMain.strTraceEnabledKey) > 0 Then
                    ' InStr is 1-based, so its result used as a 0-based index skips past the "=".
                    ' For "X=True", InStr gives 2 and Substring(2) gives "True". A line without
                    ' "=" makes InStr 0, so the whole line is taken.
                    strEnable = strTempString.Substring(InStr(strTempString, "=")).Trim
                End If
                ' A non-numeric level value is ignored and the current iLevel is kept.
                If InStr(strTempString, FixPack1.Common.SubMain.strTraceLevelKey) > 0 AndAlso IsNumeric(strTempString.Substring(InStr(strTempString, "=")).Trim) Then
                    iLevel = CInt(strTempString.Substring(InStr(strTempString, "=")).Trim)
                End If
                If InStr(strTempString, FixPack1.Common.SubMain.strTraceFilePathNameKey) > 0 Then
                    strTraceFileName = strTempString.Substring(InStr(strTempString, "=")).Trim
                    ' When CheckString rejects the configured name, the default
                    ' SubMain.strTraceFileName is used.
                    If Not objFixProcess.CheckString(strTraceFileName) Then
                        strTraceFileName = FixPack1.Common.SubMain.strTraceFileName
                    End If
                End If

            Next
            If strTraceFileName = "" Then strTraceFileName = FixPack1.Common.SubMain.strTraceFileName
            ' A name that contains a separator is used as given, and its directory is created
            ' first. A bare name such as "trace.log" becomes SubMain.strPath & "\trace.log".
            If InStr(strTraceFileName, "\") Or InStr(strTraceFileName, "/") Then
                Dim strDirName As String = System.IO.Path.GetDirectoryName(strTraceFileName)
                Directory.CreateDirectory(strDirName)
                strFName = strTraceFileName
            Else
                strFName = FixPack1.Common.SubMain.strPath & "\" & strTraceFileName
            End If

            ' Out-of-range levels fall back to 1. For example, 0 or 5 both become 1.
            If iLevel < 1 Or iLevel > 3 Then
                iLevel = 1
            End If
        Catch ex As Exception
            strEnable = "False"
            iLevel = 1
            blnFlag = True
        Finally
            If blnFlag = False Or objFile IsNot Nothing Then
                objFile.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Exceptions are swallowed, so a bad config never stops the caller. Tracing simply stays off.
    ''' </summary>
    Public Shared Sub Initial()
        Try
            Dim strEnable As String = ""
            GetCfgInfo(strFileName, strEnable, intLevel)
            If strEnable.ToLower = "true" Then
                blnIsEnable = True
            Else
                blnIsEnable = False
            End If
            ExportLogInfo(BeginLog)

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Only the BeginLog and EndLog constants produce output. Any other status is ignored. Each
    ''' marker's time is also kept in dtmStartLog or dtmEndLog.
    ''' </summary>
    Public Shared Sub ExportLogInfo(ByVal strStatus As String)

        '-----------------------------------------------------------
        '  Description: - Write log information to trace file
        '-------------------------------------------------------

        If blnIsEnable Then
            If strStatus = BeginLog Then
                dtmStartLog = Now
                WriteTimeToLog(strFileName, strStatus, dtmStartLog)

            Else
                If strStatus = EndLog Then
                    dtmEndLog = Now
                    WriteTimeToLog(strFileName, strStatus, dtmEndLog)
                End If

            End If

        End If

    End Sub
    '-----------------------------------------------------------------------------
    ' Function Name : addHeader
    ' Description   : add header information
    '----------------------------------------------------------------------------
    Public Shared Function addHeader(ByVal strTemplate As String) As String
        strTemplate += "ISec Server Installer " & vbCrLf
        strTemplate += "Logging information" & vbCrLf
        strTemplate += "========================================================================" & vbCrLf
        Return strTemplate
    End Function

    Private Shared Sub WriteTimeToLog(ByVal strFileName As String, ByVal strStatus As String, ByVal dtmTime As Date)
        Dim objStream As FileStream = Nothing
        Dim objEncoding As Encoding = Encoding.GetEncoding("UTF-8")
        Dim strTemplate As String = ""
        Try
            ' A new file gets the header. An existing file is opened instead, and the writer seeks
            ' to its end before writing.
            If Not File.Exists(strFileName) Then
                objStream = New FileStream(strFileName, FileMode.Create, FileAccess.ReadWrite)
                strTemplate = addHeader(strTemplate)
            Else
                objStream = New FileStream(strFileName, FileMode.Open, FileAccess.ReadWrite)
            End If
            Dim objMyStream As New StreamWriter(objStream, objEncoding)

            ' FileMode.Open starts at position 0, so without this seek the entry would overwrite
            ' the start of the file instead of appending.
            objMyStream.BaseStream.Seek(0, SeekOrigin.End)

            strTemplate += strStatus & vbCrLf
            strTemplate += "Date Time : " & dtmTime.ToString & vbCrLf
            strTemplate += "Trace Level : " & intLevel.ToString & vbCrLf
            strTemplate += "========================================================================" & vbCrLf
            objMyStream.Write(strTemplate)
            ' The flush is required because only the underlying FileStream is closed in Finally.
            ' Unflushed writer text would otherwise be lost.
            objMyStream.Flush()
        Catch ex As Exception

        Finally
            If objStream IsNot Nothing Then
                objStream.Close()
            End If
        End Try

    End Sub

End Class
End Namespace
