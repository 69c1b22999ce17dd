Imports TORDALOR.Web.Components.BU.ConfigFileManagement

Public Class ConfigFileTests
    Implements IDisposable

    ''' <summary>
    ''' Each call makes a fresh folder under the temp path and returns the folder, not the file.
    ''' Passing Nothing as the name leaves the folder empty, which is how the tests give a missing
    ''' file.
    ''' </summary>
    Friend Shared Function WriteFile(ByVal strFileName As String, ByVal ParamArray lines() As String) As String
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "cfg" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strFolder)
        If strFileName IsNot Nothing Then File.WriteAllLines(Path.Combine(strFolder, strFileName), lines)
        Return strFolder
    End Function

    ''' <summary>
    ''' xUnit disposes the instance after each test, so the shared ReadConfigFile fields the tests
    ''' change go back to these values.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ReadConfigFile.UCKeyValue = True
        ReadConfigFile.TraceLevelKeyValue = 1
        ReadConfigFile.EventLogLevelKeyValue = 1
        ReadConfigFile.LDAPAuthKeyValue = False
        ReadConfigFile.DBPKeyValue = "password"
    End Sub

    <Fact>
    Public Sub ReadKeyValues_ReadsTheConfigFileRules()
        ' Each line probes one rule. A # line is ignored, so DBUserID keeps its default, and
        ' quotes around a value are dropped. A non-numeric port keeps 50000 though the key still
        ' counts as found. Only the first = splits, so the password keeps its own =, and trace
        ' level 7 falls back to 1.
        Dim strFolder As String = WriteFile("IBMISSVR.CFG",
            "# DBUserID=commented",
            "DBName = ""ISECDB""",
            "DBLocation=localhost",
            "DBPort=abc",
            "DBPassword=pass=word",
            "Version=1.1.2.0",
            "ISecServerTraceLevel=7",
            "ISecServerEventLogLevel=2",
            "LDAPAuthentication=yes")
        ReadConfigFile.ReadKeyValues(strFolder)

        Assert.Equal("ISECDB", ReadConfigFile.DBNKeyValue)
        Assert.Equal("localhost", ReadConfigFile.DBLKeyValue)
        Assert.Equal(50000, ReadConfigFile.DBPortKeyValue)
        Assert.True(ReadConfigFile.blnKeyStatus(3))
        Assert.Equal("isec", ReadConfigFile.DBUIDKeyValue)
        Assert.False(ReadConfigFile.blnKeyStatus(4))
        Assert.Equal("pass=word", ReadConfigFile.DBPKeyValue)
        Assert.True(ReadConfigFile.blnKeyStatus(5))
        Assert.Equal("1.1.2.0", ReadConfigFile.VerKeyValue)
        Assert.Equal(1, ReadConfigFile.TraceLevelKeyValue)
        Assert.Equal(2, ReadConfigFile.EventLogLevelKeyValue)
        Assert.True(ReadConfigFile.LDAPAuthKeyValue)
    End Sub

    <Theory>
    <InlineData("UserCase=YES", True)>
    <InlineData("UserCase=no", False)>
    <InlineData("UserCase=", False)>
    Public Sub ReadKeyValues_UserCaseIsTrueOnlyForYes(ByVal strLine As String, ByVal blnExpected As Boolean)
        ' Starting from the opposite value proves that the file set it. YES in capitals still
        ' counts, and an empty value gives False.
        ReadConfigFile.UCKeyValue = Not blnExpected
        ReadConfigFile.ReadKeyValues(WriteFile("IBMISSVR.CFG", strLine))
        Assert.Equal(blnExpected, ReadConfigFile.UCKeyValue)
    End Sub

    <Fact>
    Public Sub ReadKeyValues_MissingFileKeepsTheValues()
        ReadConfigFile.ReadKeyValues(WriteFile("IBMISSVR.CFG", "Version=9.9"))
        ' The second read has no file; the value from the first read survives, while the flag at
        ' index 9 reads False.
        ReadConfigFile.ReadKeyValues(WriteFile(Nothing))
        Assert.Equal("9.9", ReadConfigFile.VerKeyValue)
        Assert.False(ReadConfigFile.blnKeyStatus(9))
    End Sub

    <Fact>
    Public Sub LimitationFile_PresenceSetsTheFlags()
        Assert.False(ReadLimitationConfigFile.CheckLimitationFileExist(WriteFile(Nothing)))
        Assert.False(ReadLimitationConfigFile.LOPKeyValue)

        ' A file holding only a comment is enough for LimitationOfPrinting to be True, so presence
        ' alone sets it while LimitationUserPrinting stays False.
        Dim strFolder As String = WriteFile("LIMITATION.CFG", "# LimitationOfPrinting=false")
        Assert.True(ReadLimitationConfigFile.CheckLimitationFileExist(strFolder))
        Assert.True(ReadLimitationConfigFile.LOPKeyValue)
        Assert.False(ReadLimitationConfigFile.LUPKeyValue)
    End Sub

    <Theory>
    <InlineData("false", "true", False, True)>
    <InlineData("maybe", "maybe", True, False)>
    Public Sub LimitationFile_ValuesAreRead(ByVal strLOP As String, ByVal strLUP As String, ByVal blnLOP As Boolean, ByVal blnLUP As Boolean)
        ' Spaces around the = and quotes around the value are both accepted. An unreadable value
        ' such as maybe leaves LOP True and LUP False.
        ReadLimitationConfigFile.ReadLimitationKeyValues(WriteFile("LIMITATION.CFG",
            "LimitationOfPrinting = " & strLOP, "LimitationUserPrinting=""" & strLUP & """"))
        Assert.Equal(blnLOP, ReadLimitationConfigFile.LOPKeyValue)
        Assert.Equal(blnLUP, ReadLimitationConfigFile.LUPKeyValue)
    End Sub

End Class
