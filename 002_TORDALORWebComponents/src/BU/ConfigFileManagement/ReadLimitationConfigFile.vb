' Handles an optional limitation file holding two true/false settings, parsed the same way as the
' main config file. CheckLimitationFileExist sets both flags from the file's presence alone.
' ReadLimitationKeyValues then overwrites them from the file's lines, so calling the check first
' and the read second leaves the file contents in charge. Both flags and the parsing characters
' are Shared state visible to every caller.
Imports System.IO

Namespace BU.ConfigFileManagement
Public Class ReadLimitationConfigFile
    Public Shared LOPKeyName As String
    ''' <summary>
    ''' Off by default; CheckLimitationFileExist turns it on simply because the file exists.
    ''' </summary>
    Public Shared LOPKeyValue As Boolean = False

    Public Shared LUPKeyName As String
    ''' <summary>
    ''' Off by default, and it stays off unless the file sets it to true.
    ''' </summary>
    Public Shared LUPKeyValue As Boolean = False

    Public Shared chrComment As Char
    Public Shared chrEqualSign As Char = My.Resources.EqualSign
    ''' <summary>
    ''' Two status flags, cleared at each read and set when LOPKeyName (index 0) or LUPKeyName
    ''' (index 1) appears in the file.
    ''' </summary>
    Public Shared blnKeyStatus(1) As Boolean
    Public Shared strKeyName(1) As String

    '--------------------------------------------------------------------
    ' Name: CheckLimitationFileExist
    ' Inputs:
    '  Name                  Type        Accessibility     Format
    ' strServerPath         String      Public            "C:\Windows"
    ' Outputs:
    '  Name                  Type        Accessibility     Format
    ' None
    ' Function: Check file exist
    '--------------------------------------------------------------------
    Public Shared Function CheckLimitationFileExist(ByVal strServerPath As String) As Boolean

        ' Starts as False, which is also what the Catch returns.
        Dim blnFlg As Boolean

        Try

            Dim strFileName As String = strServerPath & My.Resources.LimitationConfigFileName

            ' Existence alone decides the result: a present file gives LOP True, LUP False and a
            ' True return value, before any line is read.
            If Not File.Exists(strFileName) Then
                LOPKeyValue = False
                LUPKeyValue = False
                blnFlg = False
            Else
                LOPKeyValue = True
                LUPKeyValue = False
                blnFlg = True
            End If

        Catch ex As Exception
            ' On an exception the result is False, but the flags keep whatever was set before the
            ' throw.
            blnFlg = False
        End Try

        Return blnFlg

    End Function

    '--------------------------------------------------------------------
    ' Name: ReadLimitationKeyValues
    ' Inputs:
    '  Name                  Type        Accessibility     Format
    ' strServerPath         String      Public            "C:\Windows"
    ' Outputs:
    '  Name                  Type        Accessibility     Format
    ' None
    ' Function: Read Config Keys and Store to their corresponding Key values
    '--------------------------------------------------------------------
    Public Shared Sub ReadLimitationKeyValues(ByVal strServerPath As String)

        Dim objTrace As New TORDALOR.Web.Components.BU.TraceManagement.TraceOperator
        Dim strArrayLines() As String = New String() {}
        Dim chrQuoteSign As Char = My.Resources.QuoteSign
        Dim intCount As Integer = 0
        Dim objCommon As New TORDALOR.Web.Components.BU.Common.Common

        ' Initial KeyStatus & KeyValue
        For intIdx As Integer = 0 To blnKeyStatus.Length - 1
            blnKeyStatus(intIdx) = False
        Next

        Try

            objTrace.InException = False
            objTrace.AddMethodName("ReadLimitationConfigFile()")
            objTrace.AddStartDateTime(Now)

            ' Loads the comment character, the separator and both key names that the loop below
            ' uses.
            ReadKeyNamesFromResource()  'Initial strings from resource

            Dim strFileName As String = strServerPath & My.Resources.LimitationConfigFileName

            ' There is no existence check here, so a missing file surfaces as a ReadAllLines
            ' exception, logged with event ID 5003 and code 2. The method then returns with both
            ' flags unchanged.
            Try
                strArrayLines = File.ReadAllLines(strFileName)
            Catch ex As Exception
                TORDALOR.Web.Components.BU.EventLogManagement.EventLogOperator.WriteEntry(My.Resources.EventLogMessage5003, 2, "File Name: " & strFileName, "ReadKeyValues()", EventLogEntryType.Error, 5003)
                Exit Sub
            End Try

            If Not (strArrayLines Is Nothing) Then
                For intCount = 0 To strArrayLines.Length - 1

                    ' Only the first character is checked, so indented comment lines are not
                    ' skipped.
                    If Not (strArrayLines(intCount).StartsWith(chrComment)) Then
                        ' This line is Not a comment line, Then we should read it

                        Dim strArrayString() As String = Split(strArrayLines(intCount), chrEqualSign, 2, CompareMethod.Text)
                        ' The line is cut at its first separator; a line with none is ignored.
                        If Not (strArrayString.Length <> 2) Then
                            Dim strKeyName As String = strArrayString(0).TrimStart.TrimEnd
                            Dim strKeyValue As String = strArrayString(1).TrimStart.TrimEnd

                            'Remove quotes(") sign, if it has
                            If strKeyValue.StartsWith(chrQuoteSign) And strKeyValue.EndsWith(chrQuoteSign) Then
                                ' One enclosing pair of quotes is removed; for example, a quoted
                                ' true becomes true.
                                strKeyValue = strKeyValue.Substring(1, strKeyValue.Length - 2)
                            End If

                            ' Keyname Switch
                            Select Case strKeyName
                                ' Get file server key
                                Case LOPKeyName
                                    ' Only false turns this flag off, so an unknown value such as
                                    ' yes sets it True.
                                    If (strKeyValue.Trim.ToLower = "true") Then
                                        LOPKeyValue = True
                                    ElseIf (strKeyValue.Trim.ToLower = "false") Then
                                        LOPKeyValue = False
                                    Else
                                        LOPKeyValue = True
                                    End If
                                    blnKeyStatus(0) = True
                                    ' Limination-User-Printing
                                Case LUPKeyName
                                    ' This is the reverse of the key above: only true turns it on,
                                    ' and any other text, such as yes, leaves it False.
                                    If (strKeyValue.Trim.ToLower = "true") Then
                                        LUPKeyValue = True
                                    ElseIf (strKeyValue.Trim.ToLower = "false") Then
                                        LUPKeyValue = False
                                    Else
                                        LUPKeyValue = False
                                    End If
                                    blnKeyStatus(1) = True

                            End Select
                        End If
                    End If
                Next

            End If

            ' Traces the final flags after all lines are read, with later duplicate lines having
            ' overwritten earlier ones.
            objTrace.AddVariable("LOPKeyValue", LOPKeyValue)
            objTrace.AddVariable("LUPKeyValue", LUPKeyValue)

            objTrace.AddEndDateTime(Now)
            objTrace.ExportMethodInfo()

        Catch ex As Exception
            ' Exceptions are swallowed after the trace is flagged, so the caller gets no signal
            ' that parsing stopped early.
            objTrace.InException = True
            objTrace.AddEndDateTime(Now)
            objTrace.ExportMethodInfo()
        End Try

    End Sub

    '--------------------------------------------------------------------
    ' Name: ReadKeyNamesFromResource
    ' Inputs:
    '  Name                  Type        Accessibility     Format
    ' Outputs:
    '  Name                  Type        Accessibility     Format
    ' None
    ' Function: Read Config Key names from resource
    '--------------------------------------------------------------------
    Public Shared Sub ReadKeyNamesFromResource()

        Try
            ' The Catch is empty, so if a lookup throws, the later names keep Nothing or their
            ' previous values and the loop's Case labels may match nothing.
            chrComment = My.Resources.BeginCommentLine
            chrEqualSign = My.Resources.EqualSign
            LOPKeyName = My.Resources.LOPKey
            LUPKeyName = My.Resources.LUPKey

        Catch ex As Exception

        End Try

    End Sub

End Class
End Namespace
