' Writes installer events to the Windows Application event log. EventLogInfo holds the source and
' log names per instance, and shared Enable, Level and message fields. EventLogOperator registers
' its source when constructed, Init reads Enable and Level from the config file in
' SubMain.mstrSource, and WriteInformation writes the shared message fields as one entry,
' depending on Level and ID. Init needs mstrSource to be set before it is called, as CheckSource
' does.
Namespace ISecEvent

Public Class EventLogInfo

    Private strLogName As String
    Private strSource As String
    Private strLogNameSrv As String
    Private strSourceSrv As String

    ''' <summary>
    ''' These defaults apply until Init reads the config, and again when the config cannot be read.
    ''' </summary>
    Public Shared Enable As Boolean = True
    Public Shared Level As Integer = 1

    ''' <summary>
    ''' Shared by every caller, so each entry is composed by setting these fields before calling
    ''' WriteInformation.
    ''' </summary>
    Public Shared Message As String
    Public Shared ID As Integer
    Public Shared Code As String
    Public Shared FunctionName As String
    Public Shared Info As String

    ''' <summary>
    ''' Sets up the installer's own source and the server's source, both writing to the Application
    ''' log. Within this file, EventLogOperator uses only Source and LogName.
    ''' </summary>
    Public Sub New()
        strSourceSrv = "ISec Server"
        strLogNameSrv = "Application"
        strSource = "ISec Server Installer"
        strLogName = "Application"
    End Sub

    Public Property LogName() As String
        Get
            Return strLogName
        End Get
        Set(ByVal Value As String)
            strLogName = Value
        End Set
    End Property

    Public Property Source() As String
        Get
            Return strSource
        End Get
        Set(ByVal Value As String)
            strSource = Value
        End Set
    End Property

    Public Property LogNameSrv() As String
        Get
            Return strLogNameSrv
        End Get
        Set(ByVal Value As String)
            strLogNameSrv = Value
        End Set
    End Property

    Public Property SourceSrv() As String
        Get
            Return strSourceSrv
        End Get
        Set(ByVal Value As String)
            strSourceSrv = Value
        End Set
    End Property
End Class

''' <summary>
''' The ID ranges in the comments match the test in WriteInformation, where IDs below 6100 are
''' treated as errors.
''' </summary>
Public Class EventLogMessage

    'Error: 6000 ~ 6099
    Public Const Msg6001 As String = "ISec サーバーのインストールに失敗しました。"

    'Information: 6200 ~ 6299
    Public Const Msg6201 As String = "ISec サーバーのインストールが完了しました。"
    Public Const Msg6202 As String = "ISec サーバーの削除が完了しました。"

    '==================================================================================================================
    '以下、未使用.
    '==================================================================================================================
    'Error: 6000 ~ 6099
    Public Const INF6001_1 As String = "IIS is not installed."
    Public Const INF6001_2 As String = "Microsoft .NET2.0 is not installed."
    Public Const INF6001_3 As String = "IBM DB2 is not installed."
    Public Const INF6001_4 As String = "Something is wrong"

    'Information: 6200 ~ 6299
    Public Const INF6201 As String = "ISec Server is installed."
    Public Const INF6202 As String = "ISec Server is deleted."

End Class

Public Class EventLogOperator

    Inherits Diagnostics.EventLog

    Private objEvent As EventLogInfo

    ''' <summary>
    ''' Registers the source when it is missing. Creating a source can fail without administrator
    ''' rights, and that error is dropped. MyBase.Source is set only when the source already
    ''' existed, but WriteSimpleEntry passes the source name explicitly, so it does not depend on
    ''' it.
    ''' </summary>
    Public Sub New()
        objEvent = New EventLogInfo

        If Not Diagnostics.EventLog.SourceExists(objEvent.Source) Then
            Try
                Diagnostics.EventLog.CreateEventSource(objEvent.Source, objEvent.LogName)
            Catch ex As Exception

            End Try
        Else
            MyBase.Source = objEvent.Source
        End If

    End Sub

    ''' <summary>
    ''' Reads the whole config file, splits it on CRLF and scans every line, so a later matching
    ''' line overrides an earlier one. For a line "ISecInstallerEventLogEnabled = False", InStr
    ''' returns the 1-based position of "=", which as a 0-based Substring start skips the "="
    ''' itself; the trimmed result "False" turns logging off. Any other value turns it on.
    ''' </summary>
    Private Sub GetCfgInfo(ByRef blnEnable As Boolean, ByRef iLevel As Integer)

        Dim stdReader As IO.StreamReader = Nothing
        Dim strText As String = ""
        Dim I As Integer = 0

        Dim arrStr() As String
        Dim blnClose As Boolean = False

        Try

            stdReader = IO.File.OpenText(Common.SubMain.mstrSource + "\" + Common.SubMain.mstrConfigFileName)

            strText = stdReader.ReadToEnd()

            stdReader.Close()

            arrStr = Split(strText, vbCrLf)

            For I = 0 To arrStr.Length - 1

                Dim strRecord As String

                strRecord = arrStr(I).Trim

                If InStr(strRecord, Common.SubMain.strEventLogEnabledKey) > 0 Then

                    Dim strTemp As String = strRecord.Substring(InStr(strRecord, "=")).Trim

                    If strTemp.ToLower = "false" Then

                        blnEnable = False

                    Else

                        blnEnable = True

                    End If


                End If

                If InStr(strRecord, Common.SubMain.strEventLogLevelKey) > 0 Then

                    ' A line without "=" gives InStr 0, so the whole line is tested; it is not
                    ' numeric, and the level stays unchanged.
                    Dim strTemp As String = strRecord.Substring(InStr(strRecord, "=")).Trim

                    If IsNumeric(strTemp) Then

                        iLevel = CInt(strTemp)

                    End If
                End If

            Next

            ' Only levels 1 and 3 are kept. For example, 2, 0 and 5 all become 1.
            If (iLevel > 3 Or iLevel = 2 Or iLevel < 1) Then

                iLevel = 1
            End If

        Catch ex As Exception

            ' If the file is missing or unreadable, logging falls back to enabled at level 1.
            blnClose = True
            iLevel = 1
            blnEnable = True

        Finally

            ' The close is skipped only when opening the file failed, which leaves blnClose True
            ' and stdReader Nothing. On the normal path the reader is closed a second time, which
            ' StreamReader allows.
            If Not blnClose Or Not stdReader Is Nothing Then

                stdReader.Close()

            End If

        End Try

    End Sub

    Public Sub Init()

        ' Shared fields are passed ByRef, so GetCfgInfo writes straight into EventLogInfo.Enable
        ' and Level.
        GetCfgInfo(EventLogInfo.Enable, EventLogInfo.Level)

    End Sub

    ''' <summary>
    ''' Joins Message, Code, Info and FunctionName with line feeds into one entry of the given type,
    ''' with EventLogInfo.ID as its event ID. It writes nothing when Enable is False, and write
    ''' errors are dropped.
    ''' </summary>
    Private Sub WriteSimpleEntry(ByVal evt As Diagnostics.EventLogEntryType)

        Try

            If EventLogInfo.Enable Then

                Diagnostics.EventLog.WriteEntry(objEvent.Source, _
                                        EventLogInfo.Message & _
                                        vbLf & _
                                        "Code: " & _
                                        EventLogInfo.Code & _
                                        vbLf & _
                                        "Info: " & _
                                        EventLogInfo.Info & _
                                        vbLf & _
                                        "Function: " & _
                                        EventLogInfo.FunctionName, _
                                        evt, EventLogInfo.ID)

            End If

        Catch objException As Exception

        Finally
        End Try

    End Sub

    ''' <summary>
    ''' At level 1 only IDs below 6100 are written, as Error entries. At level 3 every ID is written
    ''' as Information. For example, ID 6001 at level 1 becomes an Error entry, 6201 at level 1
    ''' writes nothing, and 6001 at level 3 becomes an Information entry.
    ''' </summary>
    Public Sub WriteInformation()

        If EventLogInfo.Level = 1 And EventLogInfo.ID < 6100 Then

            Me.WriteSimpleEntry(Diagnostics.EventLogEntryType.[Error])

        End If

        If EventLogInfo.Level = 3 Then

            Me.WriteSimpleEntry(Diagnostics.EventLogEntryType.Information)

        End If

    End Sub

End Class

End Namespace
