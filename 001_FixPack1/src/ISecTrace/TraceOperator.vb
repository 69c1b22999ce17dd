' Records a method name and timestamped variables for one traced call, then appends them as a
' block to the shared trace file named in TraceLog. Callers add the name and variables, set
' InException if needed, then call ExportMethodInfo. Levels 2 and 3 add a table of variables to
' the block. The class can also move a temporary file into a destination folder when tracing is
' enabled. TraceLog.Initial must have set the file name and switches first.
Imports System.IO
Imports System.Text
Namespace ISecTrace
Public Class TraceOperator
    Private objTraceInfo As New TraceInfo
    ''' <summary>
    ''' Column width for variable names in the variable table.
    ''' </summary>
    Private MLENVAR As Integer = 30
    Private blnInException As Boolean = False

    ''' <summary>
    ''' Written into each method block as "In Exception: True/False".
    ''' </summary>
    Public Property InException() As Boolean
        Get
            Return blnInException
        End Get
        Set(ByVal Value As Boolean)
            blnInException = Value
        End Set
    End Property
    Public Sub ExportMethodInfo()
        Dim dtmStartDateTime, dtmEndDateTime As Date
        If TraceLog.blnIsEnable AndAlso (TraceLog.intLevel > 0 And TraceLog.intLevel <= 3) Then
            Dim objVariable() As VariableInfo = objTraceInfo.GetArrayOfVariable
            Dim strMethodName As String = objTraceInfo.MethodName
            ' The two dates are passed uninitialised and are not written by WriteTextFile.
            WriteTextFile(TraceLog.strFileName, TraceLog.intLevel, dtmStartDateTime, strMethodName, objVariable, dtmEndDateTime)
        End If
    End Sub

    ''' <summary>
    ''' Creates the file with a header, or appends to the existing file by seeking to its end, using
    ''' the same pattern as TraceLog.WriteTimeToLog.
    ''' </summary>
    Private Sub WriteTextFile(ByVal strFileName As String, ByVal intLevel As Integer, ByVal dtmStartDateTime As Date, ByVal strMethodName As String, ByVal objVariable() As VariableInfo, ByVal dtmEndDateTime As Date)
        Dim objStream As FileStream = Nothing
        Dim objEncoding As Encoding = Encoding.GetEncoding("UTF-8")
        Dim strTemplate As String = ""
        Dim y As Integer = 0
        Try
            If Not File.Exists(strFileName) Then
                objStream = New FileStream(strFileName, FileMode.Create, FileAccess.ReadWrite)
                strTemplate = TraceLog.addHeader(strTemplate)
            Else
                objStream = New FileStream(strFileName, FileMode.Open, FileAccess.ReadWrite)
            End If
            Dim objMyStream As New StreamWriter(objStream, objEncoding)

            objMyStream.BaseStream.Seek(0, SeekOrigin.End)

            strTemplate += "Begin Method " & vbCrLf
            strTemplate += "Method Name: " & strMethodName & vbCrLf
            If intLevel = 2 Or intLevel = 3 Then
                strTemplate += "Variables: " & vbCrLf
                ' Re-reads the variables from objTraceInfo, which replaces the array passed in.
                objVariable = objTraceInfo.GetArrayOfVariable
                If objVariable IsNot Nothing Then
                    ' Rows are numbered by array index, starting at 1.
                    For y = 1 To objVariable.Length - 1
                        Dim dtmTime As Date = objVariable(y).TimeOfVariable
                        Dim strTime As String = dtmTime.ToString
                        ' LSet pads or cuts each column to a fixed width. Index 3 becomes "3   ",
                        ' so the time, name and value columns line up.
                        strTemplate += LSet(y.ToString, 4) & LSet(strTime, 30) & LSet(objVariable(y).NameOfVariable, MLENVAR) & CStr(objVariable(y).ValueOfVariable) & vbCrLf
                    Next
                End If
            End If
            strTemplate += "In Exception: " & blnInException.ToString & vbCrLf
            strTemplate += "End Method" & vbCrLf
            strTemplate += "------------------------------------------------------------------------" & vbCrLf
            objMyStream.Write(strTemplate)
            objMyStream.Flush()
        Catch ex As Exception

        Finally
            If objStream IsNot Nothing Then
                objStream.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The file name is the text after the last backslash. For example, "C:\tmp\a.log" is copied to
    ''' strDestination\a.log and then deleted. An existing target is removed first. Nothing happens
    ''' when tracing is off, and errors are swallowed.
    ''' </summary>
    Public Sub CopyAndDeleteTempFile(ByVal strTempFile As String, ByVal strDestination As String)
        Dim objTempFileinfo As New IO.FileInfo(strTempFile)
        Dim objFolderinfo As New IO.DirectoryInfo(strDestination)
        Dim strTempFileArray() As String = strTempFile.Split("\"c)
        Try
            If TraceLog.blnIsEnable Then
                If File.Exists(strDestination & "\" & strTempFileArray(strTempFileArray.Length - 1)) Then
                    File.Delete(strDestination & "\" & strTempFileArray(strTempFileArray.Length - 1))
                End If
                If (objTempFileinfo.Attributes And IO.FileAttributes.ReadOnly) <> 0 Then
                    objTempFileinfo.Attributes = objTempFileinfo.Attributes And Not System.IO.FileAttributes.ReadOnly
                End If
                objTempFileinfo.CopyTo(objFolderinfo.FullName & "\" & strTempFileArray(strTempFileArray.Length - 1), True)
                DeleteTempFile(strTempFile)
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub DeleteTempFile(ByVal strFileName As String)
        Dim objTempFile As New IO.FileInfo(strFileName)
        Try
            ' FileInfo.Delete fails on a read-only file, so the flag is cleared first.
            If (objTempFile.Attributes And IO.FileAttributes.ReadOnly) <> 0 Then
                objTempFile.Attributes = objTempFile.Attributes And Not System.IO.FileAttributes.ReadOnly
            End If
            objTempFile.Delete()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Variables are recorded only while tracing is enabled, each stamped with the current time.
    ''' </summary>
    Public Sub AddVariable(ByVal objName As String, ByVal objValue As Object)
        If TraceLog.blnIsEnable Then
            Dim objVariable As New VariableInfo(Now, objName, objValue)
            objTraceInfo.SetVariable = objVariable
        End If
    End Sub

    Public Sub AddMethodName(ByVal strMethodName As String)
        objTraceInfo.MethodName = strMethodName
    End Sub

End Class
End Namespace
