Imports TORDALOR.Web.Components.BU.LDAPManagement

''' <summary>
''' xUnit builds a new instance for each test, so every test gets its own stub account file and has
''' it removed afterwards.
''' </summary>
Public Class LdapTests
    Implements IDisposable

    ''' <summary>
    ''' Field initializers run before the constructor body, so this holds the variable's value from
    ''' before the test replaced it, and Dispose puts it back.
    ''' </summary>
    Private ReadOnly _strSaved As String = Environment.GetEnvironmentVariable("LDAP_STUB_ACCOUNTS")

    Public Sub New()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "ldap" & Guid.NewGuid().ToString("N") & ".txt")
        ' The single listed account is user jdoe with password S3cret on localhost port 389.
        File.WriteAllLines(strFile, {"localhost:389 jdoe S3cret"})
        Environment.SetEnvironmentVariable("LDAP_STUB_ACCOUNTS", strFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The file is deleted while the variable still names it, and only then is the saved value
        ' restored.
        File.Delete(Environment.GetEnvironmentVariable("LDAP_STUB_ACCOUNTS"))
        Environment.SetEnvironmentVariable("LDAP_STUB_ACCOUNTS", _strSaved)
    End Sub

    <Theory>
    <InlineData(1)>
    <InlineData(2)>
    <InlineData(3)>
    <InlineData(4)>
    Public Sub LDAPAuthentication_ListedAccount_True(ByVal intType As Integer)
        ' The result is the string "True" for all four type values.
        Assert.Equal("True", LDAPOperator.LDAPAuthentication(0, "localhost", 389, "jdoe", "S3cret", "corp.example.com", intType, 3))
    End Sub

    <Theory>
    <InlineData(389, "wrong", "The supplied credential is invalid.")>
    <InlineData(636, "S3cret", "The LDAP server is unavailable.")>
    Public Sub LDAPAuthentication_Rejected_ReturnsMessage(ByVal intPort As Integer, ByVal strPassword As String, ByVal strExpected As String)
        ' A wrong password on the listed port gives the credential message, while the right
        ' password on port 636, which the file does not list, gives the unavailable message.
        Assert.Equal(strExpected, LDAPOperator.LDAPAuthentication(0, "localhost", intPort, "jdoe", strPassword, "corp.example.com", 1, 3))
    End Sub

    <Theory>
    <InlineData(1)>
    <InlineData(2)>
    <InlineData(3)>
    <InlineData(4)>
    Public Sub LDAPAuthentication_AnonymousFlag_IgnoresUser(ByVal intType As Integer)
        ' With 1 as the first argument, an unlisted user and a wrong password still give "True".
        Assert.Equal("True", LDAPOperator.LDAPAuthentication(1, "localhost", 389, "nobody", "wrong", "corp.example.com", intType, 3))
    End Sub

End Class
