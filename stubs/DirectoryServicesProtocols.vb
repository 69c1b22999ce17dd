' Stand-in for System.DirectoryServices.Protocols (Mono's Bind throws NotImplementedException), with
' only what BU.LDAPManagement.LDAPOperator calls. The directory is the accounts file named by the
' LDAP_STUB_ACCOUNTS setting: one "host:port user password" a line, "#" starts a comment.
' Compiled into the web components only off Windows; a Windows build binds with the real library.
Namespace Global.System.DirectoryServices.Protocols

    Public Enum AuthType
        Basic = 1
        Digest = 4
    End Enum

    Public Class LdapException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class LdapDirectoryIdentifier
        Friend ReadOnly Server As String

        Public Sub New(ByVal server As String)
            Me.Server = server
        End Sub
    End Class

    Public Class LdapSessionOptions
        Public Property ProtocolVersion As Integer
        Public Property SecureSocketLayer As Boolean
    End Class

    Public Class LdapConnection
        Implements IDisposable

        Private ReadOnly _identifier As LdapDirectoryIdentifier
        Private ReadOnly _credential As Net.NetworkCredential
        Public ReadOnly Property SessionOptions As New LdapSessionOptions

        Public Sub New(ByVal identifier As LdapDirectoryIdentifier)
            Me.New(identifier, Nothing)
        End Sub

        Public Sub New(ByVal identifier As LdapDirectoryIdentifier, ByVal credential As Net.NetworkCredential)
            _identifier = identifier
            _credential = credential
        End Sub

        Public Sub New(ByVal identifier As LdapDirectoryIdentifier, ByVal credential As Net.NetworkCredential, ByVal authType As AuthType)
            Me.New(identifier, credential)
        End Sub

        ''' <summary>
        ''' Succeeds when the server is listed and the credential is anonymous (no user name) or
        ''' matches a listed user name (any case) and password on that server.
        ''' </summary>
        Public Sub Bind()
            Dim strFile As String = Environment.GetEnvironmentVariable("LDAP_STUB_ACCOUNTS")
            Dim blnServerListed As Boolean = False
            Dim strUserName As String = If(_credential Is Nothing, "", _credential.UserName)
            If Not String.IsNullOrEmpty(strFile) AndAlso IO.File.Exists(strFile) Then
                For Each strLine As String In IO.File.ReadAllLines(strFile)
                    Dim strFields() As String = strLine.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                    If strFields.Length < 3 OrElse strFields(0).StartsWith("#") OrElse
                        Not String.Equals(strFields(0), _identifier.Server, StringComparison.OrdinalIgnoreCase) Then Continue For
                    blnServerListed = True
                    If strUserName = "" OrElse (String.Equals(strFields(1), strUserName, StringComparison.OrdinalIgnoreCase) AndAlso
                        strFields(2) = _credential.Password) Then Return
                Next
            End If
            If blnServerListed Then Throw New LdapException("The supplied credential is invalid.")
            Throw New LdapException("The LDAP server is unavailable.")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The stand-in holds no connection to release.
        End Sub
    End Class

End Namespace
