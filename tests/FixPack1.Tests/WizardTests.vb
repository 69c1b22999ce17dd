Imports Microsoft.Win32
Imports FixPack1.Common

''' <summary>
''' The wizard's steps as SubMain joins them, each run on the sandbox. The forms are made but not
''' shown, except where CheckSource starts the wizard loop.
''' </summary>
<Collection("Wizard")>
Public Class WizardTests
    Private ReadOnly objBox As Sandbox

    Public Sub New(ByVal box As Sandbox)
        objBox = box
        box.Seed("1.1.0.0")
        SubMain.mstrSource = Path.Combine(box.PackagePath, "isec")
        SubMain.mstrFlagFrm = ""
        SubMain.mblnClosing = False
    End Sub

    ''' <summary>
    ''' CheckSource looks beside the program, which here is the test's output folder. The wizard
    ''' loop it starts is ended by a timer that moves Welcome on to the "already installed" step
    ''' and closes that one too.
    ''' </summary>
    <Fact>
    Public Sub CheckSourceFindsTheIsecFolderAndStartsTheWizard()
        ' GetCurrentDirectory gives the test output folder here, so an ISec folder is made there
        ' for CheckSource to find. It is removed in the Finally block, where Directory.Delete
        ' without recursion needs it empty.
        Dim strIsec As String = Path.Combine(New FixProcess().GetCurrentDirectory(), "ISec")
        Directory.CreateDirectory(strIsec)
        Dim lstShown As New List(Of String)
        ' A Windows Forms timer ticks through the message loop that the wizard runs, so the
        ' handler fires while CheckSource is still blocking this thread.
        Dim objTimer As New Timer With {.Interval = 200}
        AddHandler objTimer.Tick, Sub()
                                      For Each objForm As Form In Application.OpenForms.Cast(Of Form).ToList
                                          lstShown.Add(objForm.Name)
                                          ' The flag is set before each Close so that the form
                                          ' following Welcome is the ErrorFixPack1_4 one. The
                                          ' expected list of exactly two names shows that the loop
                                          ' then ends.
                                          SubMain.mstrFlagFrm = "ErrorFixPack1_4"
                                          objForm.Close()
                                      Next
                                  End Sub
        objTimer.Start()
        Try
            SubMain.CheckSource()
        Finally
            objTimer.Dispose()
            Directory.Delete(strIsec)
        End Try
        ' Comparing with FullName expects mstrSource to hold the full path of the ISec folder.
        Assert.Equal(New DirectoryInfo(strIsec).FullName, SubMain.mstrSource)
        Assert.Equal({"frmWelcome", "frmErrorFixPack1_4"}, lstShown)
    End Sub

    <Fact>
    Public Sub NextProcessShowsTheSeededSettingsForReview()
        Dim objForm As New frmWelcome
        ' NextProcess fills the shared SubMain fields from the seeded registry values and leaves
        ' Review in mstrFlagFrm.
        objForm.NextProcess()
        Assert.Equal("Review", SubMain.mstrFlagFrm)
        Assert.Equal(objBox.ServerPath, SubMain.strPath)
        Assert.Equal(50000, SubMain.intPort)
        Assert.Equal("db2admin", SubMain.strUserName)
        Assert.Equal("********", SubMain.strPassword)
    End Sub

    <Theory>
    <InlineData("1.1.2.0", "ErrorFixPack1_4")>
    <InlineData(Nothing, "ErrorFixPack1_3")>
    <InlineData("1.1.0.0", "ErrorFixPack1_3", "Port")>
    Public Sub NextProcessStopsWhenFixPackOrBaseProductIsAbsent(ByVal strVersion As String, ByVal strFlag As String, Optional ByVal strEmpty As String = Nothing)
        If strVersion Is Nothing Then
            Registry.LocalMachine.DeleteSubKeyTree(SubMain.mstrInstallKey)
        Else
            objBox.Seed(strVersion)
        End If
        ' Registry.SetValue takes the full hive path and overwrites the named seeded value with an
        ' empty string.
        If strEmpty IsNot Nothing Then Registry.SetValue("HKEY_LOCAL_MACHINE\" & SubMain.mstrInstallKey, strEmpty, "")
        Dim objForm As New frmWelcome
        objForm.NextProcess()
        Assert.Equal(strFlag, SubMain.mstrFlagFrm)
    End Sub

    <Theory>
    <InlineData("")>
    <InlineData("  ")>
    Public Sub NextProcessWritesTheTraceFileTheConfigNames(ByVal strIndent As String)
        Dim strTrace As String = Path.Combine(objBox.ServerPath, "DALNORA.LOG")
        File.Delete(strTrace)
        Dim strConfig As String = Path.Combine(SubMain.mstrSource, SubMain.mstrConfigFileName)
        Dim strSaved As String = File.ReadAllText(strConfig)
        ' Every line of the package's configuration starts with ISec, so this Replace indents each
        ' key. The two-space case expects indented keys to be read the same way.
        File.WriteAllText(strConfig, strSaved.Replace("ISec", strIndent & "ISec"))
        Dim objForm As New frmWelcome
        objForm.NextProcess()
        ' The file is restored before the asserts, so a failed assert still leaves the package's
        ' configuration as Sandbox wrote it.
        File.WriteAllText(strConfig, strSaved)
        ' The trace file name comes from the package's ISecInstallerLogFilePathName key and lands
        ' in the seeded server folder. The trace level line follows ISecServerTraceLevel=2.
        Dim strText As String = File.ReadAllText(strTrace)
        Assert.Contains("Begin Log", strText)
        Assert.Contains("Trace Level : 2", strText)
        Assert.Contains("Method Name: frmWelcome - NextProcess()", strText)
        Assert.Contains(objBox.ServerPath, strText)
    End Sub

    <Fact>
    Public Sub InstallProcessingCopiesRewritesVersionAndRestartsIIS()
        ' InstallProcessing takes its target folder from the shared strPath, which NextProcess
        ' would otherwise have set.
        SubMain.strPath = objBox.ServerPath
        Dim objForm As New frmInstalling
        objForm.InstallProcessing()
        Assert.Equal("Finish", SubMain.mstrFlagFrm)
        Assert.Equal("payload", File.ReadAllText(Path.Combine(objBox.ServerPath, "bin", "ISecServer.dll")))
        Assert.True(File.Exists(Path.Combine(objBox.ServerPath, SubMain.strLicenseFileName)))
        ' Only the Version line changes; the indented DatabaseName line keeps its spacing.
        Assert.Equal({"[ISecServer]", "Version=1.1.2.0", "  DatabaseName = ISECDB"}, File.ReadAllLines(Path.Combine(objBox.ServerPath, SubMain.mstrConfigFileName)))
        ' The iisreset script records each call, so the two lines show a stop followed by a start.
        Assert.Equal({"stopped", "running"}, File.ReadAllLines(objBox.IisState))
    End Sub

    ''' <summary>
    ''' An iisreset that fails for one argument comes first on PATH, or a document is missing from
    ''' the package. A timer closes the error box shown, and the step ends on the InstallFail screen.
    ''' </summary>
    <Theory>
    <InlineData("/stop")>
    <InlineData("/start")>
    <InlineData("LICENSE.TXT")>
    Public Sub InstallProcessingEndsOnInstallFailWhenAStepFails(ByVal strFailing As String)
        SubMain.strPath = objBox.ServerPath
        ' For /stop and /start the trimmed name is not a package file, so nothing moves. For
        ' LICENSE.TXT the document is renamed with a trailing ~, so the package lacks it.
        Dim strDoc As String = Path.Combine(objBox.PackagePath, strFailing.TrimStart("/"c))
        If File.Exists(strDoc) Then File.Move(strDoc, strDoc & "~")
        Dim strBin As String = Path.Combine(objBox.Root, "failing")
        Directory.CreateDirectory(strBin)
        ' The script exits 1 only when its first argument equals the failing value and 0
        ' otherwise, so in the document case every iisreset call succeeds.
        File.WriteAllText(Path.Combine(strBin, "iisreset"), "#!/bin/sh" & vbLf & "[ ""$1"" = """ & strFailing & """ ] && exit 1" & vbLf & "exit 0" & vbLf)
        ' WriteAllText sets no execute bit, so chmod is run and awaited before the script can be
        ' started through PATH.
        Process.Start("chmod", "+x """ & Path.Combine(strBin, "iisreset") & """").WaitForExit()
        Dim strPath As String = Environment.GetEnvironmentVariable("PATH")
        ' Putting this folder first makes its iisreset win over the one in the stubs folder that
        ' Sandbox put on PATH.
        Environment.SetEnvironmentVariable("PATH", strBin & Path.PathSeparator & strPath)
        Dim lstShown As New List(Of String)
        Dim objTimer As New Timer With {.Interval = 200}
        AddHandler objTimer.Tick, Sub()
                                      ' Only modal forms are closed, which leaves the non-modal
                                      ' wizard forms alone. Their titles are collected to check
                                      ' that exactly one error box appeared.
                                      For Each objForm As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList
                                          lstShown.Add(objForm.Text)
                                          objForm.Close()
                                      Next
                                  End Sub
        objTimer.Start()
        Try
            Dim objForm As New frmInstalling
            objForm.InstallProcessing()
        Finally
            objTimer.Dispose()
            ' PATH and the moved document are put back in Finally because the sandbox and the
            ' process environment are shared by the tests that follow.
            Environment.SetEnvironmentVariable("PATH", strPath)
            If File.Exists(strDoc & "~") Then File.Move(strDoc & "~", strDoc)
        End Try
        Assert.Equal({Messages.STR_ERROR_TITLE}, lstShown)
        Assert.Equal("InstallFail", SubMain.mstrFlagFrm)
    End Sub

    ''' <summary>
    ''' SubMain's Init reads the package's key; the writers that follow each make a new operator.
    ''' </summary>
    <Theory>
    <InlineData("false", 0)>
    <InlineData("true", 1)>
    <InlineData("false", 0, "  ")>
    <InlineData("true", 1, "  ")>
    Public Sub EventLogEntriesFollowThePackageKey(ByVal strEnabled As String, ByVal intEntries As Integer, Optional ByVal strIndent As String = "")
        ' The folder name carries the flag and the indent length, so the four cases never count
        ' each other's entries.
        Dim strLog As String = Path.Combine(objBox.Root, "eventlog-" & strEnabled & strIndent.Length)
        Dim strConfig As String = Path.Combine(SubMain.mstrSource, SubMain.mstrConfigFileName)
        Dim strSaved As String = File.ReadAllText(strConfig)
        ' With a local: event log type, the runtime's EventLog writes entries as files under the
        ' folder given, so counting files counts entries.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & strLog)
        Try
            File.WriteAllText(strConfig, strIndent & "ISecInstallerEventLogEnabled=" & strEnabled & vbCrLf & strIndent & "ISecServerEventLogLevel=3" & vbCrLf)
            Dim objEvent As New ISecEvent.EventLogOperator
            objEvent.Init()
            ISecEvent.EventLogInfo.ID = 6201
            ' Because the writer is a separate instance, the switch that Init read has to live in
            ' shared state, which is why EventLogInfo.Enable is reset in Finally.
            Dim objWriter As New ISecEvent.EventLogOperator
            objWriter.WriteInformation()
            Assert.Equal(intEntries, Directory.GetFiles(strLog, "*", SearchOption.AllDirectories).Length)
        Finally
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", Nothing)
            File.WriteAllText(strConfig, strSaved)
            ISecEvent.EventLogInfo.Enable = True
        End Try
    End Sub
End Class
