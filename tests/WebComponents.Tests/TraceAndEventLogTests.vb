Imports TORDALOR.Web.Components
Imports TORDALOR.Web.Components.BU.ConfigFileManagement
Imports TORDALOR.Web.Components.BU.EventLogManagement
Imports TORDALOR.Web.Components.BU.TraceManagement

''' <summary>
''' These tests change shared settings on TraceLog and ReadConfigFile, so Dispose sets tracing off
''' and both levels back to 1 for the tests that follow.
''' </summary>
Public Class TraceAndEventLogTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        TraceLog.blnIsEnable = False
        TraceLog.blnCreated = False
        ReadConfigFile.AppTraceEnabledKeyValue = False
        ReadConfigFile.TraceLevelKeyValue = 1
        ReadConfigFile.EventLogLevelKeyValue = 1
    End Sub

    ''' <summary>
    ''' Turns tracing on at the given level with WEB.LOG in a fresh config folder, traces one method
    ''' holding one variable, and returns the whole log file's text.
    ''' </summary>
    Private Shared Function TraceOneMethod(ByVal intLevel As Integer) As String
        Dim strFolder As String = ConfigFileTests.WriteFile(Nothing)
        ReadConfigFile.AppTraceEnabledKeyValue = True
        ReadConfigFile.TraceLevelKeyValue = intLevel
        ReadConfigFile.AppLogFilePathNameKeyVaue = "WEB.LOG"
        TraceLog.blnCreated = False
        TraceLog.Initial(strFolder)

        Dim objTrace As New TraceOperator
        objTrace.AddMethodName("UnitTest()")
        objTrace.AddVariable("strUser", "alice")
        ' Writes the gathered method name and variable to the log, so the asserts read what this
        ' one call produced.
        objTrace.ExportMethodInfo()
        Return File.ReadAllText(Path.Combine(strFolder, "WEB.LOG"))
    End Function

    <Fact>
    Public Sub Trace_Level2ListsTheVariables()
        Dim strLog As String = TraceOneMethod(2)
        Assert.StartsWith("ISec Server Version", strLog)
        Assert.Contains("Begin Log", strLog)
        Assert.Contains("Method Name: UnitTest()", strLog)
        ' At level 2 each variable gets a line giving its index, the time as hh:mm:ss, its name
        ' and its value.
        Assert.Matches("1   \d\d:\d\d:\d\d  strUser +alice", strLog)
        Assert.Contains("In Exception: False", strLog)
        Assert.Contains("End Method", strLog)
        ' The log text must not carry a byte order mark.
        Assert.False(strLog.Contains(ChrW(&HFEFF)))
    End Sub

    <Fact>
    Public Sub Trace_Level1LeavesTheVariablesOut()
        Dim strLog As String = TraceOneMethod(1)
        Assert.Contains("Method Name: UnitTest()", strLog)
        ' Level 1 still writes the method but leaves out its variables.
        Assert.DoesNotContain("strUser", strLog)
    End Sub

    <Fact>
    Public Sub EventLog_WriteEntryFiltersByLevel()
        Dim strFolder As String = ConfigFileTests.WriteFile(Nothing)
        ' Mono's local event log store keeps entries as files under this folder, which the test
        ' reads back below.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & strFolder)
        ReadConfigFile.EventLogEnabledKeyValue = True
        ReadConfigFile.EventLogLevelKeyValue = 1
        EventLogOperator.Initial()

        ' At level 1, 5002 is written and 5100 is held back; after the level is raised to 2, 5101
        ' is written and 5300 still is not.
        EventLogOperator.WriteEntry("level one", "1", "info", "Test()", EventLogEntryType.Error, 5002)
        EventLogOperator.WriteEntry("level two", "1", "info", "Test()", EventLogEntryType.Error, 5100)
        ReadConfigFile.EventLogLevelKeyValue = 2
        EventLogOperator.WriteEntry("level two", "1", "info", "Test()", EventLogEntryType.Error, 5101)
        EventLogOperator.WriteEntry("level three", "1", "info", "Test()", EventLogEntryType.Error, 5300)

        Dim strAll As String = ""
        ' Every file under the folder is read, whatever layout the store uses.
        For Each strFile As String In Directory.GetFiles(strFolder, "*", SearchOption.AllDirectories)
            strAll &= File.ReadAllText(strFile)
        Next
        ' An entry's text is the message followed by Code, Info and Function lines joined with LF.
        Assert.Contains("level one" & vbLf & "Code = 1" & vbLf & "Info = info" & vbLf & "Function = Test()", strAll)
        Assert.Contains("5101", strAll)
        Assert.DoesNotContain("5100", strAll)
        Assert.DoesNotContain("level three", strAll)
    End Sub

End Class
