Imports Microsoft.Win32
Imports FixPack1.Common

''' <summary>
''' The Windows machine the wizard runs on, laid out once for all tests in a temporary folder: a
''' Mono registry (MONO_REGISTRY_PATH, set before anything in the process reads the registry), the
''' installed ISec Server folder, the fix pack package with its isec folder, and stubs/ on PATH for
''' the iisreset stand-in.
''' </summary>
Public Class Sandbox
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "fixpack1-tests-" & Guid.NewGuid.ToString("N"))
    Public ReadOnly ServerPath As String = Path.Combine(Root, "ISec Server")
    Public ReadOnly PackagePath As String = Path.Combine(Root, "FixPack1")
    Public ReadOnly IisState As String = Path.Combine(Root, "iis.state")
    Public ReadOnly SeedLines() As String = {"[ISecServer]", "Version=1.1.0.0", "  DatabaseName = ISECDB"}

    Public Sub New()
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Root, "registry"))
        Environment.SetEnvironmentVariable("IISRESET_STATE", IisState)
        Dim strStubs As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(strStubs, "stubs", "iisreset"))
            strStubs = Path.GetDirectoryName(strStubs.TrimEnd("/"c))
        Loop
        Environment.SetEnvironmentVariable("PATH", Path.Combine(strStubs, "stubs") & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))

        Registry.LocalMachine.CreateSubKey(SubMain.mstrIISKey).Close()
        Registry.LocalMachine.CreateSubKey(SubMain.mstrDB2Key).Close()
        If Not Directory.Exists(Path.Combine(Root, "registry")) Then Throw New InvalidOperationException("the registry was read before MONO_REGISTRY_PATH was set")

        Directory.CreateDirectory(Path.Combine(PackagePath, "isec", "bin"))
        File.WriteAllText(Path.Combine(PackagePath, "isec", "bin", "ISecServer.dll"), "payload")
        File.WriteAllText(Path.Combine(PackagePath, "isec", SubMain.mstrConfigFileName), _
            "ISecInstallerLogFilePathName=DALNORA.LOG" & vbCrLf & "ISecInstallerTraceEnabled=True" & vbCrLf & "ISecServerTraceLevel=2" & vbCrLf)
        For Each strDoc As String In {SubMain.strReadmeFileName, SubMain.strAdminFileName, SubMain.strLicenseFileName}
            File.WriteAllText(Path.Combine(PackagePath, strDoc), strDoc)
        Next
        SubMain.mstrSource = Path.Combine(PackagePath, "isec")
        Seed("1.1.0.0")
    End Sub

    ''' <summary>
    ''' Puts the base product back: its registry values and an installed IBMISSVR.CFG holding the
    ''' version given.
    ''' </summary>
    Public Sub Seed(ByVal strVersion As String)
        Dim objKey As RegistryKey = Registry.LocalMachine.CreateSubKey(SubMain.mstrInstallKey)
        objKey.SetValue("Path", ServerPath)
        objKey.SetValue("UserName", "db2admin")
        objKey.SetValue("Port", 50000)
        objKey.SetValue("Password", 8)
        objKey.Close()
        Directory.CreateDirectory(ServerPath)
        SeedLines(1) = "Version=" & strVersion
        File.WriteAllText(Path.Combine(ServerPath, SubMain.mstrConfigFileName), String.Join(vbCrLf, SeedLines))
        File.Delete(IisState)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Root, True)
    End Sub
End Class

<CollectionDefinition("Wizard")>
Public Class WizardCollection
    Implements ICollectionFixture(Of Sandbox)
End Class
