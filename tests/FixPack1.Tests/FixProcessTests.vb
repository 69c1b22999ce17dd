Imports FixPack1.Common

''' <summary>
''' Joining the Wizard collection gives this class the one Sandbox that WizardCollection shares.
''' xUnit runs the tests of one collection one after another, so these tests never race WizardTests
''' over the registry, PATH or folders.
''' </summary>
<Collection("Wizard")>
Public Class FixProcessTests
    Private ReadOnly objBox As Sandbox
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own
    ''' FixProcess while the Sandbox stays shared.
    ''' </summary>
    Private ReadOnly objFix As New FixProcess

    Public Sub New(ByVal box As Sandbox)
        objBox = box
    End Sub

    <Theory>
    <InlineData("1.1.0.0", "1.1.2.0", True)>
    <InlineData("1.1.10.0", "1.1.2.0", False)>
    <InlineData("1.1.2.0", "1.1.2.0", False)>
    <InlineData("1.1.2", "1.1.2.0", False)>
    <InlineData("1.2", "1.1.2.0", False)>
    Public Sub IsStringSmallerComparesPartsAsNumbers(ByVal strValue As String, ByVal strCompare As String, ByVal blnSmaller As Boolean)
        Assert.Equal(blnSmaller, objFix.IsStringSmaller(strValue, strCompare))
    End Sub

    <Theory>
    <InlineData("DALNORA.LOG", True)>
    <InlineData("trace|.log", False)>
    Public Sub CheckStringRefusesSpecialCharacters(ByVal strValue As String, ByVal blnOk As Boolean)
        Assert.Equal(blnOk, objFix.CheckString(strValue))
    End Sub

    ''' <summary>
    ''' The installed file comes with CRLF lines; after an install under Mono it has LF lines and a
    ''' byte order mark, and the second run must still read it.
    ''' </summary>
    <Theory>
    <InlineData("[ISecServer]" & vbCrLf & "  Version = 1.1.0.0 " & vbCrLf & "Port=1", "1.1.0.0")>
    <InlineData(ChrW(&HFEFF) & "[ISecServer]" & vbLf & "Version=1.1.2.0" & vbLf, "1.1.2.0")>
    Public Sub ReadKeyValueTakesTheVersionLine(ByVal strText As String, ByVal strVersion As String)
        Dim strDir As String = Path.Combine(objBox.Root, "read")
        Directory.CreateDirectory(strDir)
        File.WriteAllText(Path.Combine(strDir, SubMain.mstrConfigFileName), strText)
        Assert.True(objFix.ReadKeyValue(strDir))
        ' The version is not returned but left in the shared SubMain.VerKeyValue. The first case
        ' also shows that spaces around the key and the value are dropped.
        Assert.Equal(strVersion, SubMain.VerKeyValue)
    End Sub

    <Theory>
    <InlineData("Port=1" & vbCrLf)>
    <InlineData(Nothing)>
    Public Sub ReadKeyValueFailsWithoutAVersionLine(ByVal strText As String)
        Dim strDir As String = Path.Combine(objBox.Root, "noversion")
        Directory.CreateDirectory(strDir)
        ' The folder outlives a case in the shared sandbox, so the file from the Port-only case is
        ' deleted first. File.Delete does nothing when no file is there.
        File.Delete(Path.Combine(strDir, SubMain.mstrConfigFileName))
        If strText IsNot Nothing Then File.WriteAllText(Path.Combine(strDir, SubMain.mstrConfigFileName), strText)
        Assert.False(objFix.ReadKeyValue(strDir))
    End Sub

    <Fact>
    Public Sub GetRegValueIsEmptyForAMissingValue()
        ' The install key exists from Sandbox.Seed, so only the value is absent. That gives an
        ' empty string, where a missing key throws instead.
        Assert.Equal("", objFix.GetRegValue(New UserRegistryKey(SubMain.mstrInstallKey, "NoSuchValue")))
    End Sub

    <Fact>
    Public Sub GetRegValueThrowsForAMissingKey()
        Assert.ThrowsAny(Of Exception)(Function() objFix.GetRegValue(New UserRegistryKey("SOFTWARE\IBM\NoSuchProduct", "Path")))
    End Sub

    <Fact>
    Public Sub CopySourceFilesCopiesSubfoldersOverTheServerFolder()
        Dim strDest As String = Path.Combine(objBox.Root, "copy")
        Directory.CreateDirectory(Path.Combine(strDest, "bin"))
        ' The server folder starts with an older copy, so reading "payload" back shows that the
        ' package's isec bin file was copied over it.
        File.WriteAllText(Path.Combine(strDest, "bin", "ISecServer.dll"), "old")
        Dim objInstaller As New Installer(SubMain.mstrSource, strDest)
        Dim strEx As String = ""
        objFix.CopySourceFiles(objInstaller, strEx)
        Assert.True(objInstaller.SuccessInstall)
        Assert.Equal("payload", File.ReadAllText(Path.Combine(strDest, "bin", "ISecServer.dll")))
    End Sub

    <Fact>
    Public Sub CopySourceFilesReportsAMissingSource()
        ' Neither folder exists. The failure shows as SuccessInstall False and a message left in
        ' strEx.
        Dim objInstaller As New Installer(Path.Combine(objBox.Root, "nosuchisec"), Path.Combine(objBox.Root, "copyfail"))
        Dim strEx As String = ""
        objFix.CopySourceFiles(objInstaller, strEx)
        Assert.False(objInstaller.SuccessInstall)
        Assert.NotEqual("", strEx)
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub CopyFixPackFilesCopiesTheThreeDocuments(ByVal blnComplete As Boolean)
        Dim strSource As String = Path.Combine(objBox.Root, "docs" & blnComplete.ToString)
        Dim strDest As String = Path.Combine(objBox.Root, "docsout" & blnComplete.ToString)
        Directory.CreateDirectory(strSource)
        Directory.CreateDirectory(strDest)
        Dim arrDocs() As String = {SubMain.strReadmeFileName, SubMain.strAdminFileName, SubMain.strLicenseFileName}
        ' The incomplete case writes only the first two documents, leaving out the license file,
        ' and so expects SuccessCopyAndRename False.
        For Each strDoc As String In arrDocs.Take(If(blnComplete, 3, 2))
            File.WriteAllText(Path.Combine(strSource, strDoc), strDoc)
        Next
        Dim objInstaller As New Installer(strDest)
        objFix.CopyFixPackFiles(objInstaller, strSource, strDest)
        Assert.Equal(blnComplete, objInstaller.SuccessCopyAndRename)
        If blnComplete Then Assert.All(arrDocs, Sub(d) Assert.True(File.Exists(Path.Combine(strDest, d))))
    End Sub

    <Fact>
    Public Sub StopIISRunsIisreset()
        ' The state file is removed first, so the single line read back can only come from this
        ' StopIIS call through the iisreset script on PATH.
        File.Delete(objBox.IisState)
        Assert.True(objFix.StopIIS())
        Assert.Equal({"stopped"}, File.ReadAllLines(objBox.IisState))
    End Sub
End Class
