Imports TORDALOR.Web.Components.BU.ConfigFileManagement

Public Class ConfigFileTests

    Private Shared Function WriteConfig(ByVal strFileName As String, ByVal ParamArray lines() As String) As String
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "cfg" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strFolder)
        File.WriteAllLines(Path.Combine(strFolder, strFileName), lines)
        Return strFolder
    End Function

    <Fact>
    Public Sub ReadKeyValues_PicksUpValues()
        Dim strFolder As String = WriteConfig("IBMISSVR.CFG",
            "DBName = ""TESTDB""",
            "DBLocation=dbhost",
            "Version=1.1.2.0")
        ReadConfigFile.ReadKeyValues(strFolder)
        Assert.Equal("TESTDB", ReadConfigFile.DBNKeyValue)
        Assert.Equal("dbhost", ReadConfigFile.DBLKeyValue)
        Assert.Equal("1.1.2.0", ReadConfigFile.VerKeyValue)
    End Sub

End Class
