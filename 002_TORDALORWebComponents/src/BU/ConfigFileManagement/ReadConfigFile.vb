' Loads server settings from a text config file into public Shared fields that the rest of the
' component reads directly; for example, EventLogOperator takes its enabled flag and its level
' from here. ReadKeyValues first calls ReadKeyNamesFromResource to load the key names, the comment
' character and the separator from resources. It then reads the file line by line, matches each
' key name and overwrites the matching field. Each field keeps its initializer default unless a
' recognized line sets it. Because the fields are Shared, values persist across calls and are seen
' by every user of the class.
Imports System.IO
Namespace BU.ConfigFileManagement
Public Class ReadConfigFile
    ''' <summary>
    ''' Version text has no default, so it stays Nothing until the file supplies the version key.
    ''' </summary>
    Public Shared VerKeyValue As String
    Public Shared UCKeyName As String
    Public Shared UCKeyValue As Boolean = True
    Public Shared DBNKeyName As String
    Public Shared DBNKeyValue As String = "ISECDB"
    Public Shared DBLKeyName As String
    Public Shared DBLKeyValue As String = "localhost"
    Public Shared DBPortKeyName As String
    ''' <summary>
    ''' Port default; ReadKeyValues replaces it only with a value that objCommon.CheckIsNumber
    ''' accepts.
    ''' </summary>
    Public Shared DBPortKeyValue As Integer = 50000
    Public Shared DBUIDKeyName As String
    Public Shared DBUIDKeyValue As String = "isec"
    Public Shared DBPKeyName As String
    Public Shared DBPKeyValue As String = "password"
    Public Shared WebEditPwdKeyName As String
    Public Shared WebEditPwdKeyValue As Boolean = True
    Public Shared AppLogFilePathNameKeyName As String
    Public Shared AppLogFilePathNameKeyVaue As String = "IBMISWEB.LOG"
    Public Shared AppTraceEnabledKeyName As String
    Public Shared AppTraceEnabledKeyValue As Boolean = False
    
    Public Shared VerKeyName As String
    Public Shared TraceLevelKeyName As String
    ''' <summary>
    ''' Trace level default; ReadKeyValues keeps a file value only in the range 0 to 3 and resets
    ''' anything outside that range to 1.
    ''' </summary>
    Public Shared TraceLevelKeyValue As Integer = 1
    ''' <summary>
    ''' The comment marker has no initializer, so it holds the null character until
    ''' ReadKeyNamesFromResource assigns it from resources.
    ''' </summary>
    Public Shared chrComment As Char
    Public Shared EventLogEnabledKeyName As String
    ''' <summary>
    ''' EventLogOperator.Initial copies this into its own enabled flag, and when that flag is False
    ''' its WriteEntry writes nothing.
    ''' </summary>
    Public Shared EventLogEnabledKeyValue As Boolean = True
    Public Shared InstallerEventLogEnabledKeyName As String
    Public Shared InstallerEventLogEnabledKeyValue As Boolean = True
    Public Shared EventLogLevelKeyName As String
    ''' <summary>
    ''' EventLogOperator.WriteEntry reads this field directly: 1 admits event IDs 5001 to 5009, 2
    ''' admits 5001 to 5199, and 3 admits all. A value of 0 falls to its Else branch, which filters
    ''' like 1.
    ''' </summary>
    Public Shared EventLogLevelKeyValue As Integer = 1
    Public Shared LDAPAuthKeyName As String
    Public Shared LDAPAuthKeyValue As Boolean = False
    ''' <summary>
    ''' The separator is initialized from resources here and reassigned on every
    ''' ReadKeyNamesFromResource call.
    ''' </summary>
    Public Shared chrEqualSign As Char = My.Resources.EqualSign
    ''' <summary>
    ''' Fifteen flags, one per recognized key and index-aligned with strKeyName. ReadKeyValues
    ''' clears them all, then sets a key's flag when that key appears in the file, even if its value
    ''' was rejected.
    ''' </summary>
    Public Shared blnKeyStatus(14) As Boolean
    ''' <summary>
    ''' Key names stored at the same index as blnKeyStatus and filled by ReadKeyNamesFromResource;
    ''' for example, index 3 holds the port key name and blnKeyStatus(3) tells whether that key was
    ''' seen.
    ''' </summary>
    Public Shared strKeyName(14) As String

    '--------------------------------------------------------------------
    ' Name: ReadKeyValues
    ' Inputs:
    '  Name                  Type        Accessibility     Format
    ' strServerPath         String      Public            "C:\Windows"
    ' Outputs:
    '  Name                  Type        Accessibility     Format
    ' None
    ' Function: Read ISec Config Keys and Store to their corresponding Key values
    '--------------------------------------------------------------------
    Public Shared Sub ReadKeyValues(ByVal strServerPath As String)

        ' Trace record for this call; it is exported at the end of the Try block or in the Catch,
        ' but not on the early Exit Sub paths.
        Dim objTrace As New TORDALOR.Web.Components.BU.TraceManagement.TraceOperator
        Dim strArrayLines() As String = New String() {}
        Dim chrQuoteSign As Char = My.Resources.QuoteSign
        Dim intCount As Integer = 0
        Dim objCommon As New TORDALOR.Web.Components.BU.Common.Common

        ' Initial KeyStatus & KeyValue
        For intIdx As Integer = 0 To blnKeyStatus.Length - 1
            ' Only the status flags are cleared here. The value fields keep what an earlier call
            ' or initializer gave them, so a key missing from the file on a second read keeps its
            ' old value.
            blnKeyStatus(intIdx) = False
        Next

        Try

            objTrace.InException = False
            objTrace.AddMethodName("ReadKeyValues()")
            objTrace.AddStartDateTime(Now)

            ' This must run before the loop, because the Case labels below compare against key
            ' name fields that are Nothing until loaded, and the comment and separator characters
            ' come from the same call.
            ReadKeyNamesFromResource()  'Initial strings from resource

            ' The path and the resource file name are joined by plain concatenation, with no
            ' separator inserted between them.
            Dim strFileName As String = strServerPath & My.Resources.ConfigFileName

            If Not File.Exists(strFileName) Then
                ' A missing file is logged with event ID 5003, which every level in
                ' EventLogOperator.WriteEntry admits, and the method returns with all values left
                ' as they are. The code text 5 differs from the 2 used for the read failure below.
                TORDALOR.Web.Components.BU.EventLogManagement.EventLogOperator.WriteEntry(My.Resources.EventLogMessage5003, 5, "File Name: " & strFileName, "ReadKeyValues()", EventLogEntryType.Error, 5003)
                Exit Sub
            End If


            Try
                strArrayLines = File.ReadAllLines(strFileName)
            Catch ex As Exception
                ' A read failure, such as a locked or inaccessible file, is logged with the same
                ' event ID but code 2, and the method returns without changing any value.
                TORDALOR.Web.Components.BU.EventLogManagement.EventLogOperator.WriteEntry(My.Resources.EventLogMessage5003, 2, "File Name: " & strFileName, "ReadKeyValues()", EventLogEntryType.Error, 5003)
                Exit Sub
            End Try

            If Not (strArrayLines Is Nothing) Then
                For intCount = 0 To strArrayLines.Length - 1

                    ' Only a line whose very first character is the comment character is skipped.
                    ' Leading spaces are not trimmed first, so an indented comment line is parsed
                    ' like a setting line.
                    If Not (strArrayLines(intCount).StartsWith(chrComment)) Then
                        ' This line is Not a comment line, Then we should read it

                        Dim strArrayString() As String = Split(strArrayLines(intCount), chrEqualSign, 2, CompareMethod.Text)
                        ' Split with limit 2 cuts at the first separator only, so a value that
                        ' itself contains the separator, such as a password, is kept whole. A line
                        ' with no separator is ignored and that key keeps its previous value.
                        If Not (strArrayString.Length <> 2) Then
                            ' Key and value are trimmed on both sides, so "Key = value" and
                            ' "Key=value" give the same key and value.
                            Dim strKeyName As String = strArrayString(0).TrimStart.TrimEnd
                            Dim strKeyValue As String = strArrayString(1).TrimStart.TrimEnd

                            'Remove quotes(") sign, if it has
                            If strKeyValue.StartsWith(chrQuoteSign) And strKeyValue.EndsWith(chrQuoteSign) Then
                                ' Strips one pair of enclosing quotes: a 5-character value made of
                                ' abc inside quotes gives Substring(1, 3), which is abc. Spaces
                                ' inside the quotes are kept.
                                strKeyValue = strKeyValue.Substring(1, strKeyValue.Length - 2)
                            End If

                            ' Keyname Switch
                            Select Case strKeyName
                                ' Get file server key
                                Case UCKeyName	'UserCase = True/False
                                    ' Only yes, in any case and with any spaces that were kept
                                    ' inside quotes, gives True. Every other value, including no,
                                    ' true or an empty value, gives False.
                                    If (strKeyValue.Trim.ToLower = "yes") Then
                                        UCKeyValue = True
                                    Else
                                        UCKeyValue = False
                                    End If
                                    blnKeyStatus(0) = True
                                    ''' DataBase Name
                                Case DBNKeyName 'DBName
                                    ' The name is stored as given with no check, so an empty value
                                    ' after the separator gives an empty name.
                                    DBNKeyValue = strKeyValue
                                    blnKeyStatus(1) = True
                                    ''' DataBase Location
                                Case DBLKeyName 'DBLocation
                                    DBLKeyValue = strKeyValue
                                    blnKeyStatus(2) = True
                                Case DBPortKeyName
                                    ' A value that CheckIsNumber rejects leaves the port at its
                                    ' previous value, but the key is still marked as seen below.
                                    If (objCommon.CheckIsNumber(strKeyValue)) Then
                                        DBPortKeyValue = strKeyValue
                                    End If
                                    blnKeyStatus(3) = True
                                Case DBUIDKeyName
                                    DBUIDKeyValue = strKeyValue
                                    blnKeyStatus(4) = True
                                Case DBPKeyName
                                    DBPKeyValue = strKeyValue
                                    blnKeyStatus(5) = True
                                Case WebEditPwdKeyName
                                    ' Unlike the user case key, only yes or no change this flag,
                                    ' and any other value leaves it unchanged. The value is not
                                    ' trimmed again, so spaces kept inside quotes make it
                                    ' unrecognized.
                                    If (strKeyValue.ToLower = "no") Then
                                        WebEditPwdKeyValue = False
                                    ElseIf (strKeyValue.ToLower = "yes") Then
                                        WebEditPwdKeyValue = True
                                    End If
                                    blnKeyStatus(6) = True
                                Case AppLogFilePathNameKeyName
                                    AppLogFilePathNameKeyVaue = strKeyValue
                                    blnKeyStatus(7) = True
                                Case AppTraceEnabledKeyName
                                    ' This key and the two event log keys below accept true or
                                    ' false rather than yes or no; any other text leaves the
                                    ' current value.
                                    If (strKeyValue.ToLower = "true") Then
                                        AppTraceEnabledKeyValue = True
                                    ElseIf (strKeyValue.ToLower = "false") Then
                                        AppTraceEnabledKeyValue = False
                                    End If
                                    blnKeyStatus(8) = True
                                Case VerKeyName
                                    VerKeyValue = strKeyValue
                                    blnKeyStatus(9) = True
                                Case TraceLevelKeyName
                                    If (objCommon.CheckIsNumber(strKeyValue)) Then
                                        TraceLevelKeyValue = strKeyValue
                                        ' Out-of-range levels fall back to 1: 7 or -2 become 1,
                                        ' while 0 and 3 are kept.
                                        If (TraceLevelKeyValue > 3 Or TraceLevelKeyValue < 0) Then
                                            TraceLevelKeyValue = 1
                                        End If
                                    End If
                                    blnKeyStatus(10) = True
                                Case EventLogEnabledKeyName
                                    If (strKeyValue.ToLower = "true") Then
                                        EventLogEnabledKeyValue = True
                                    ElseIf (strKeyValue.ToLower = "false") Then
                                        EventLogEnabledKeyValue = False
                                    End If
                                    blnKeyStatus(11) = True
                                Case InstallerEventLogEnabledKeyName
                                    If (strKeyValue.ToLower = "true") Then
                                        InstallerEventLogEnabledKeyValue = True
                                    ElseIf (strKeyValue.ToLower = "false") Then
                                        InstallerEventLogEnabledKeyValue = False
                                    End If
                                    blnKeyStatus(12) = True
                                Case EventLogLevelKeyName
                                    If (objCommon.CheckIsNumber(strKeyValue)) Then
                                        EventLogLevelKeyValue = strKeyValue
                                        ' Uses the same 0 to 3 window as the trace level.
                                        ' EventLogOperator.Initial separately clamps its own copy
                                        ' to 1 to 5, but WriteEntry reads this field, not that
                                        ' copy.
                                        If (EventLogLevelKeyValue > 3 Or EventLogLevelKeyValue < 0) Then
                                            EventLogLevelKeyValue = 1
                                        End If
                                    End If
                                    blnKeyStatus(13) = True

                                Case LDAPAuthKeyName
                                    ' Only yes or no change this flag; any other text keeps the
                                    ' previous setting, which is False by default.
                                    If (strKeyValue.ToLower = "yes") Then
                                        LDAPAuthKeyValue = True
                                    ElseIf (strKeyValue.ToLower = "no") Then
                                        LDAPAuthKeyValue = False
                                    End If
                                    blnKeyStatus(14) = True


                            End Select
                        End If
                    End If
                Next
            End If

            ' The traced values are the state after parsing, including defaults for keys the file
            ' did not contain.
            objTrace.AddVariable("UCKeyValue", UCKeyValue)
            objTrace.AddVariable("DBNKeyName", DBNKeyName)
            objTrace.AddVariable("DBLKeyValue", DBLKeyValue)
            objTrace.AddVariable("DBPortKeyValue", DBPortKeyValue)
            objTrace.AddVariable("DBUIDKeyValue", DBUIDKeyValue)
            ' The password is traced as a fixed mask rather than its value.
            objTrace.AddVariable("DBPKeyValue", "********")
            objTrace.AddVariable("WebEditPwdKeyName", WebEditPwdKeyName)
            objTrace.AddVariable("AppLogFilePathNameKeyVaue", AppLogFilePathNameKeyVaue)
            objTrace.AddVariable("AppTraceEnabledKeyValue", AppTraceEnabledKeyValue)

            objTrace.AddVariable("VerKeyValue", VerKeyValue)
            objTrace.AddVariable("TraceLevelKeyValue", TraceLevelKeyValue)
            objTrace.AddVariable("EventLogEnabledKeyValue", EventLogEnabledKeyValue)
            objTrace.AddVariable("InstallerEventLogEnabledKeyValue", InstallerEventLogEnabledKeyValue)
            objTrace.AddVariable("EventLogLevelKeyValue", EventLogLevelKeyValue)
            objTrace.AddVariable("LDAPAuthKeyValue", LDAPAuthKeyValue)

            objTrace.AddEndDateTime(Now)
            objTrace.ExportMethodInfo()

        Catch ex As Exception
            ' Any exception during parsing ends the loop here without being rethrown. Fields set
            ' before the failure keep their new values, later lines are not read, and the trace is
            ' flagged as in exception.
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
    ' Function: Read ISec Config Key names from resource
    '--------------------------------------------------------------------
    Public Shared Sub ReadKeyNamesFromResource()

        Try
            ' The whole block sits in a Try with an empty Catch, so if a resource lookup throws,
            ' the remaining names keep their earlier values and no error reaches the caller.
            chrComment = My.Resources.BeginCommentLine
            chrEqualSign = My.Resources.EqualSign
            UCKeyName = My.Resources.UserCaseKey
            DBNKeyName = My.Resources.DBNameKey
            DBLKeyName = My.Resources.DBLocationKey
            DBPortKeyName = My.Resources.DBPortKey
            DBUIDKeyName = My.Resources.DBUserIDKey
            DBPKeyName = My.Resources.DBPasswordKey
            WebEditPwdKeyName = My.Resources.WebEditPasswordKey
            AppLogFilePathNameKeyName = My.Resources.IBMSPWebAppLogFilePathNameKey
            AppTraceEnabledKeyName = My.Resources.SPWebAppTraceEnabledKey
            VerKeyName = My.Resources.VersionKey
            TraceLevelKeyName = My.Resources.TORDALORServerTraceLevelKey
            EventLogEnabledKeyName = My.Resources.SPServerEventLogEnabledKey
            InstallerEventLogEnabledKeyName = My.Resources.SPInstallerEventLogEnabledKey
            EventLogLevelKeyName = My.Resources.ServerEventLogLevelKey
            LDAPAuthKeyName = My.Resources.LDAPAuthKey

            ' Key Name
            strKeyName(0) = UCKeyName
            ' The index order here must match the blnKeyStatus index that each Case sets in
            ' ReadKeyValues; reordering one without the other pairs a name with the wrong status.
            strKeyName(1) = DBNKeyName
            strKeyName(2) = DBLKeyName
            strKeyName(3) = DBPortKeyName
            strKeyName(4) = DBUIDKeyName
            strKeyName(5) = DBPKeyName
            strKeyName(6) = WebEditPwdKeyName
            strKeyName(7) = AppLogFilePathNameKeyName
            strKeyName(8) = AppTraceEnabledKeyName
            strKeyName(9) = VerKeyName
            strKeyName(10) = TraceLevelKeyName
            strKeyName(11) = EventLogEnabledKeyName
            strKeyName(12) = InstallerEventLogEnabledKeyName
            strKeyName(13) = EventLogLevelKeyName
            strKeyName(14) = LDAPAuthKeyName

        Catch ex As Exception

        End Try

    End Sub

End Class
End Namespace
