' Checks a user's credentials against an LDAP server by building an LdapConnection for the chosen
' authentication type and trying to bind. LDAPAuthentication reports "True" as a string on success
' and the LdapException message otherwise, and GetBaseDN supplies the domain part for the Basic
' and Digest credentials.
Imports System
Imports System.DirectoryServices.Protocols
Imports System.Net

Namespace BU.LDAPManagement

    Public Class LDAPOperator

        ''' <summary>
        ''' flag 0 binds with the given user, password and domain, and any other flag binds with an
        ''' empty NetworkCredential. An intType other than 1 to 4 leaves ldapConnection Nothing, so
        ''' setting ProtocolVersion throws a NullReferenceException. Only LdapException is caught,
        ''' so that exception and any other exception type reach the caller instead of coming back
        ''' as text.
        ''' </summary>
        Public Shared Function LDAPAuthentication(ByVal flag As Integer, ByVal strHostname As String, ByVal intPort As Integer, ByVal strUserName As String, ByVal strPassword As String, ByVal strBaseDN As String, ByVal intType As Integer, ByVal intProtocolVersion As Integer) As String
            Dim ldapConnection As LdapConnection = Nothing
            Try
                Dim networkCredential As NetworkCredential
                Dim ldapDirectoryIdentifier As New LdapDirectoryIdentifier(strHostname & ":" & intPort)

                Select Case intType
                    'Auth.Type: Basic
                    Case 1
                        If flag = 0 Then
                            ' Basic and Digest get only the first dot-separated label of strBaseDN
                            ' as the domain, so " sales.example.com " becomes "sales", while types
                            ' 2 and 3 pass strBaseDN whole.
                            networkCredential = New NetworkCredential(strUserName, strPassword, GetBaseDN(strBaseDN))
                        Else
                            networkCredential = New NetworkCredential()
                        End If
                        ldapConnection = New LdapConnection(ldapDirectoryIdentifier, networkCredential, AuthType.Basic)
                        ldapConnection.SessionOptions.SecureSocketLayer = True
                        'Auth.Type: Negotiate
                    Case 2
                        If flag = 0 Then
                            networkCredential = New NetworkCredential(strUserName, strPassword, strBaseDN)
                        Else
                            networkCredential = New NetworkCredential()
                        End If
                        ' This constructor uses the library's default Negotiate authentication.
                        ' SSL is switched on for types 1, 2 and 3.
                        ldapConnection = New LdapConnection(ldapDirectoryIdentifier, networkCredential)
                        ldapConnection.SessionOptions.SecureSocketLayer = True
                        'Auth.Type: Ntlm
                    Case 3
                        If flag = 0 Then
                            networkCredential = New NetworkCredential(strUserName, strPassword, strBaseDN)
                        Else
                            networkCredential = New NetworkCredential()
                        End If
                        ' Same two-argument constructor as type 2, so type 3 binds with that same
                        ' default authentication.
                        ldapConnection = New LdapConnection(ldapDirectoryIdentifier, networkCredential)
                        ldapConnection.SessionOptions.SecureSocketLayer = True
                        'Auth.Type: Digest
                    Case 4
                        If flag = 0 Then
                            networkCredential = New NetworkCredential(strUserName, strPassword, GetBaseDN(strBaseDN))
                        Else
                            networkCredential = New NetworkCredential()
                        End If
                        ldapConnection = New LdapConnection(ldapDirectoryIdentifier, networkCredential, AuthType.Digest)
                End Select

                ldapConnection.SessionOptions.ProtocolVersion = intProtocolVersion
                ' Bind performs the actual credential check; the connection is disposed and "True"
                ' returned only when it succeeds.
                ldapConnection.Bind()
                ldapConnection.Dispose()
                ldapConnection = Nothing
                Return "True"
            Catch ex As LdapException
                Return ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Trims, splits on "." and returns the first piece; a value with no dot comes back trimmed
        ''' but whole, and Nothing throws.
        ''' </summary>
        Private Shared Function GetBaseDN(ByVal strBaseDN As String) As String
            Dim strBaseDNs() As String
            Dim strTrimmedBaseDN As String = strBaseDN.Trim
            strBaseDNs = strTrimmedBaseDN.Split(".")
            Return strBaseDNs(0)
        End Function

    End Class

End Namespace
