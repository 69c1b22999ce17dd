Namespace BU.EventLogManagement
Public Class EventLogOperator
    ''' <summary>
    ''' Shared across the application. Initial must run after ReadConfigFile.ReadKeyValues, since it
    ''' copies the enabled flag and level from there.
    ''' </summary>
    Public Shared objEventLog As New System.Diagnostics.EventLog
    ''' <summary>
    ''' Starts True, so WriteEntry may try to write before Initial has set Source. Any failure there
    ''' is swallowed.
    ''' </summary>
    Public Shared blnIsEnabled As Boolean = True
    Public Shared intLevel As Integer = 1

    '--------------------------------------------------------------------
    ' Name: EventLogOperator.Initial
    ' Inputs:
    '  Name                  Type        Accessibility     Format
    ' None
    ' Outputs:
    '  Name                  Type        Accessibility     Format
    ' blnIsEnabled          Boolean     Public            True / False
    ' intLevel              Integer     Public            From 1 and up
    ' objEventLog           Class       Public            An instance of Event Viewer
    ' Function: Set EventLog's EventLog Source, MachineName and Log
    '--------------------------------------------------------------------
    Public Shared Sub Initial()
        Try
            blnIsEnabled = ConfigFileManagement.ReadConfigFile.EventLogEnabledKeyValue

            If (blnIsEnabled) Then
                intLevel = ConfigFileManagement.ReadConfigFile.EventLogLevelKeyValue

                If (intLevel < 1) Or (intLevel > 5) Then
                    intLevel = 1
                End If

                ' Log, source and machine are set only when logging is enabled. CreateSource
                ' registers the source in the local Application log if it is not registered yet.
                objEventLog.Log = "Application"
                objEventLog.Source = "ISec Server"
                objEventLog.MachineName = "."

                CreateSource()
            End If

        Catch ex As Exception
        End Try

    End Sub

    '--------------------------------------------------------------------
    ' Name: EventLogOperator.CreateSource
    ' Inputs:
    '  Name                  Type        Accessibility     Format
    ' None
    ' Outputs:
    '  Name                  Type        Accessibility     Format
    ' None
    ' Function: Create Windows EventLog Source
    ' Note: Once a CreateSource is called, WebAp will be restarted automatically, make sure
    ' the source is created in Installer
    '--------------------------------------------------------------------
    Public Shared Sub CreateSource()
        Try
            If (blnIsEnabled) Then
                ' Registering a source needs rights to the event log registry keys. Any failure is
                ' swallowed, and Initial still completes.
                If (Not System.Diagnostics.EventLog.SourceExists(objEventLog.Source, objEventLog.MachineName)) Then
                    Dim myEventSource As New System.Diagnostics.EventSourceCreationData(objEventLog.Source, objEventLog.Log)
                    System.Diagnostics.EventLog.CreateEventSource(myEventSource)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    '--------------------------------------------------------------------
    ' Name: EventLogOperator.WriteEntry
    ' Inputs:
    '  Name                  Type        Accessibility     Format
    ' strMsg                String      Public            Whatever you input
    ' intEventID            Integer     Public            5000 is Info, 5001 is warning, 5002 is error
    ' Outputs:
    '  Name                  Type        Accessibility     Format
    ' None
    ' Function: Write Windows Event Log
    '
    ' POSSIBLE ERRORS:
    ' ----------------
    'How to solve: (SOURCE:HELP)
    'System.Security.SecurityException: The source was not found, but some or all of the event logs could not be searched.  Inaccessible logs: Security.
    'Change permissions in the regedt32 folder:
    '1. Right click on the 'ISec Server'
    '"HKEY_LOCAL_MACHINE\System\CurrentControlSet\Services\EventLog\Application\ISec Server" to open 'Change Key Permission' windows
    '2. Change the Permission Name 'ASPNET' (domain\ASPNET) permission to Full Control
    '3. Check the 'Replace Permission on All Subkeys'
    '4. Press 'OK', then the permission change is taken effective on ISec Server and its subkeys.
    '5. Restart WebEnterprise service to take the change activated. Otherwise, the changes will not be taken accurately until rebooting
    '--------------------------------------------------------------------
    Public Shared Sub WriteEntry(ByVal strMsg As String, ByVal strCode As String, ByVal strInfo As String, ByVal strFunction As String, ByVal evtType As EventLogEntryType, ByVal intEventID As Integer)
        Try
            Dim intEventLogLevel As Integer = 1
            ' The message gains three lines. For example, a failed config read becomes the
            ' resource text, then "Code = 2", "Info = File Name: ..." and "Function =
            ' ReadKeyValues()".
            strMsg = strMsg + ControlChars.Lf + "Code = " + strCode
            strMsg = strMsg + ControlChars.Lf + "Info = " + strInfo
            strMsg = strMsg + ControlChars.Lf + "Function = " + strFunction

            If (blnIsEnabled) Then
                ' The level is read from ReadConfigFile on every call, so a later re-read of the
                ' config changes filtering without calling Initial again.
                intEventLogLevel = ConfigFileManagement.ReadConfigFile.EventLogLevelKeyValue
                ' Level 1 writes IDs 5001 to 5009, level 2 writes 5001 to 5199, and level 3 writes
                ' every ID. Any other level, including 0, filters like level 1. ID 5000 itself
                ' passes only at level 3.
                If (intEventLogLevel = 1) Then
                    If (intEventID > 5000 And intEventID < 5010) Then
                        System.Diagnostics.EventLog.WriteEntry(objEventLog.Source, strMsg, evtType, intEventID)
                    End If
                ElseIf (intEventLogLevel = 2) Then
                    If (intEventID > 5000 And intEventID < 5200) Then
                        System.Diagnostics.EventLog.WriteEntry(objEventLog.Source, strMsg, evtType, intEventID)
                    End If
                ElseIf (intEventLogLevel = 3) Then
                    System.Diagnostics.EventLog.WriteEntry(objEventLog.Source, strMsg, evtType, intEventID)
                Else
                    If (intEventID > 5000 And intEventID < 5010) Then
                        System.Diagnostics.EventLog.WriteEntry(objEventLog.Source, strMsg, evtType, intEventID)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
