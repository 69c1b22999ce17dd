' Wraps a data-access provider for user records so pages can list group codes, load one user,
' adjust page counters, change a password, and reset or create users. Each Shared method makes its
' own provider instance, calls one or two provider methods, and turns the result into HTML, an
' array, a UserInfo or a Boolean. Exceptions are caught rather than rethrown. Most catch blocks
' put the provider's message into the thread-static error field, which callers read through
' GetError after getting Nothing, False or an empty string. The two page-counter updates first
' load the user through GetUserInfoBySerialNo, add the increment, and then write the new total
' back.
Namespace BU.UserManagement


    ''' <summary>
    ''' The class holds no instance state and its only field is Shared, so an instance is needed
    ''' only to reach the GetError property.
    ''' </summary>
    Public Class UserOperator

        ''' <summary>
        ''' This field is Shared and kept per thread, so one message serves every caller and every
        ''' instance on a request's thread, and GetError reads and writes it. Apart from that setter, only GetGroupCodes clears it, so
        ''' an older message can remain after later successful calls.
        ''' </summary>
        <ThreadStatic()> Private Shared m_strErr As String

        Public Property GetError() As String
            Get
                Return m_strErr
            End Get
            Set(ByVal Value As String)
                m_strErr = Value
            End Set
        End Property

        '┌──────────────────────────────────┐
        '│Common: Get All Group Name          │
        '│Create Date:  2005/09/21            │
        '└──────────────────────────────────┘
        Public Shared Function GetGroupCodes(ByVal strCurrSessionID As String) As String
            ' Builds the markup for a multi-select list box named lbGroupCode, four rows tall. Its
            ' first option, value ALL, is preselected, and one option follows for each non-empty
            ' group code.
            Dim objDS As DataSet
            Dim intCnt As Integer
            Dim strGroupCodes As String = ""
            Dim strCurGroupCode As String = ""

            Dim SPSDB As New TORDALOR.Web.Components.DataAccess.SPSDB2Provider
            intCnt = 0
            Try
                objDS = SPSDB.GetGroupCodes(strCurrSessionID)
                ' The error text is cleared only once the provider has returned a DataSet. If that
                ' call throws, the catch sets the message and the function returns an empty
                ' string.
                m_strErr = ""

                strGroupCodes = "<SELECT  multiple size='4' name='lbGroupCode'>"
                strGroupCodes = strGroupCodes & "<OPTION selected value='ALL'>すべて</OPTION>"

                ' Example: rows with GroupCode A, an empty string and B give the ALL option
                ' followed by options for A and B, in row order. With no rows, only the ALL option
                ' is emitted. Each code is used unchanged as both the value and the visible text.
                If objDS.Tables("Users").Rows.Count > 0 Then
                    For intCnt = 0 To objDS.Tables("Users").Rows.Count - 1
                        strCurGroupCode = objDS.Tables("Users").Rows(intCnt)("GroupCode")
                        If strCurGroupCode <> "" Then
                            strGroupCodes += "<OPTION value='" & strCurGroupCode & "'>" & strCurGroupCode & "</OPTION>"
                        End If
                    Next
                End If

                strGroupCodes += "</SELECT>"

            Catch ex As Exception
                ' An exception raised after the opening tag was added returns the markup built so
                ' far, which has no closing tag.
                m_strErr = "Error!!!! from Operator... " & SPSDB.GetErrMsg
            End Try
            Return strGroupCodes
        End Function

        ''' <summary>
        ''' Returns the raw group codes, one per row in row order. There is no ALL entry and empty
        ''' codes are not skipped, and ToString turns a DBNull code into an empty string. Nothing
        ''' comes back both for zero rows and for any exception. No error message is recorded here,
        ''' so callers cannot tell those two cases apart through GetError.
        ''' </summary>
        Public Shared Function GetAllGroupCodes(ByVal strCurrSessionID As String) As String()
            Dim objDS As DataSet
            Dim strGroupCodes As String()
            Dim intCount As Integer
            Dim intCnt As Integer

            Dim SPSDB As New TORDALOR.Web.Components.DataAccess.SPSDB2Provider
            intCnt = 0
            Try
                objDS = SPSDB.GetGroupCodes(strCurrSessionID)

                intCount = objDS.Tables("Users").Rows.Count
                If intCount > 0 Then
                    ' The array is sized from the row count so each row index maps to the same
                    ' array index; for 3 rows the bounds are 0 to 2.
                    ReDim strGroupCodes(intCount - 1)

                    For intCnt = 0 To objDS.Tables("Users").Rows.Count - 1
                        strGroupCodes(intCnt) = objDS.Tables("Users").Rows(intCnt)("GroupCode").ToString
                    Next

                    Return strGroupCodes
                End If
            Catch ex As Exception

            End Try

            Return Nothing
        End Function

        '┌──────────────────────────────────┐
        '│Common: Get User Info               │
        '│Create Date:  2005/05/18            │
        '└──────────────────────────────────┘
        Public Shared Function GetUserInfoBySerialNo(ByVal strSerialNo As String, ByVal strCurSessionID As String) As UserInfo
            ' With no matching row, the UserInfo keeps its defaults. With no DataSet or after an
            ' exception this returns Nothing, so UpdateUserPagesCurrent and UpdateUserPagesPrinted
            ' fail instead of writing a count built on the defaults.
            Dim objDS As DataSet
            Dim objUserInfo As New UserInfo
            Dim objUserRow As DataRow
            Dim SPSDB As New TORDALOR.Web.Components.DataAccess.SPSDB2Provider
            Try
                objDS = SPSDB.GetUserInfoBySerialNo(strSerialNo, strCurSessionID)
                If Not objDS Is Nothing Then
                    If objDS.Tables("Users").Rows.Count > 0 Then
                        ' Only the first row is read; further rows for the same serial number are
                        ' ignored.
                        objUserRow = objDS.Tables("Users").Rows(0)
                        objUserInfo.SerialNo = objUserRow("SerialNo")
                        objUserInfo.UserName = objUserRow("UserName")
                        objUserInfo.Password = objUserRow("Password")
                        objUserInfo.PagesLimitAdded = objUserRow("PagesLimitAdded")
                        objUserInfo.PagesLimitDefault = objUserRow("PagesLimitDefault")
                        objUserInfo.PagesLimitPrinted = objUserRow("PagesLimitPrinted")
                        objUserInfo.NoLimitation = objUserRow("NoLimitation")
                        ' PagesCurrent is copied only when it is zero or more. A negative stored
                        ' value leaves the UserInfo default, which UpdateUserPagesCurrent then
                        ' uses as its base. CInt on a DBNull value throws, which sends the call to
                        ' the catch and returns Nothing.
                        If CInt(objUserRow("PagesCurrent")) >= 0 Then
                            objUserInfo.PagesCurrent = objUserRow("PagesCurrent")
                        End If
                        objUserInfo.ApproverSerialNo = objUserRow("ApproverSerialNo")
                        objUserInfo.Role = objUserRow("Role")
                        ' Only GroupCode and Email are checked for DBNull here, and each becomes
                        ' an empty string in that case.
                        If objUserRow("GroupCode") Is DBNull.Value Then
                            objUserInfo.GroupCode = ""
                        Else
                            objUserInfo.GroupCode = objUserRow("GroupCode")
                        End If
                        If objUserRow("Email") Is DBNull.Value Then
                            objUserInfo.Email = ""
                        Else
                            objUserInfo.Email = objUserRow("Email")
                        End If
                    End If
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                m_strErr = "Error!!!! from Operator... " & SPSDB.GetErrMsg
                Return Nothing
            End Try
            Return objUserInfo
        End Function

        '┌──────────────────────────────────┐
        '│Common: Get User Info               │
        '│Create Date:  2005/05/18            │
        '└──────────────────────────────────┘
        Public Shared Function GetUserInfoByUserName(ByVal strUserName As String, ByVal strCurSessionID As String) As UserInfo
            ' Uses the same column mapping as GetUserInfoBySerialNo, except that PagesCurrent is
            ' copied without the non-negative check. The UserInfo is created only after a DataSet
            ' arrives. No rows gives a UserInfo with its defaults, no DataSet gives Nothing, and
            ' an exception gives Nothing with the error text set.
            Dim objDS As DataSet
            Dim objUserInfo As UserInfo
            Dim objUserRow As DataRow
            Dim SPSDB As New TORDALOR.Web.Components.DataAccess.SPSDB2Provider
            Try
                objDS = SPSDB.GetUserInfoByUserName(strUserName, strCurSessionID)
                If Not objDS Is Nothing Then
                    objUserInfo = New UserInfo
                    If objDS.Tables("Users").Rows.Count > 0 Then
                        ' Only the first matching row is used.
                        objUserRow = objDS.Tables("Users").Rows(0)
                        objUserInfo.SerialNo = objUserRow("SerialNo")
                        objUserInfo.UserName = objUserRow("UserName")
                        objUserInfo.Password = objUserRow("Password")
                        objUserInfo.PagesCurrent = objUserRow("PagesCurrent")
                        objUserInfo.ApproverSerialNo = objUserRow("ApproverSerialNo")
                        objUserInfo.Role = objUserRow("Role")
                        objUserInfo.PagesLimitAdded = objUserRow("PagesLimitAdded")
                        objUserInfo.PagesLimitDefault = objUserRow("PagesLimitDefault")
                        objUserInfo.PagesLimitPrinted = objUserRow("PagesLimitPrinted")
                        objUserInfo.NoLimitation = objUserRow("NoLimitation")
                        If objUserRow("GroupCode") Is DBNull.Value Then
                            objUserInfo.GroupCode = ""
                        Else
                            objUserInfo.GroupCode = objUserRow("GroupCode")
                        End If
                        If objUserRow("Email") Is DBNull.Value Then
                            objUserInfo.Email = ""
                        Else
                            objUserInfo.Email = objUserRow("Email")
                        End If
                    End If
                    Return objUserInfo
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                m_strErr = "Error!!!! from Operator... " & SPSDB.GetErrMsg
                Return Nothing
            End Try
        End Function

        '============================================================
        '[Function] : UpdateUserPagesCurrent
        '[Create ] : 2005/05/19
        '============================================================
        Public Shared Function UpdateUserPagesCurrent(ByVal strSerialNo As String, ByVal intPages As Integer, ByVal strCurSessionID As String) As Boolean
            ' Reads the stored count, adds intPages and writes the sum back as an absolute value.
            ' Example: a stored count of 40 and intPages 5 writes 45, while a negative intPages
            ' lowers the count. If the lookup returns Nothing, reading PagesCurrent throws. The
            ' catch then records the message from this method's own provider instance, not the one
            ' used for the lookup, and returns False.
            Dim intCurrentPages, intNewPagesCurrent As Integer
            Dim SPSDB As New TORDALOR.Web.Components.DataAccess.SPSDB2Provider
            Try
                intCurrentPages = GetUserInfoBySerialNo(strSerialNo, strCurSessionID).PagesCurrent
                intNewPagesCurrent = intCurrentPages + intPages
                If SPSDB.UpdatePagesCurrent(strSerialNo, intNewPagesCurrent, strCurSessionID) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                m_strErr = "Error!!!! from Operator... " & SPSDB.GetErrMsg
                Return False
            End Try
        End Function

        '============================================================
        '[Function] : UpdateUserPagesPrinted
        '[Create ] : 2005/07/25
        '============================================================
        Public Shared Function UpdateUserPagesPrinted(ByVal strSerialNo As String, ByVal intPages As Integer, ByVal strCurSessionID As String) As Boolean
            ' Follows the same read-add-write steps as UpdateUserPagesCurrent, but the base is
            ' PagesLimitPrinted and the sum goes to UpdatePagesPrinted. Example: 100 already
            ' recorded and intPages 20 writes 120.
            Dim intCurrentPages, intNewPagesPrinted As Integer
            Dim SPSDB As New TORDALOR.Web.Components.DataAccess.SPSDB2Provider
            Try
                intCurrentPages = GetUserInfoBySerialNo(strSerialNo, strCurSessionID).PagesLimitPrinted
                intNewPagesPrinted = intCurrentPages + intPages
                If SPSDB.UpdatePagesPrinted(strSerialNo, intNewPagesPrinted, strCurSessionID) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                m_strErr = "Error!!!! from Operator... " & SPSDB.GetErrMsg
                Return False
            End Try
        End Function

        '┌──────────────────────────────────┐
        '│Common: Update User Password      ●│
        '│Create Date:  2005/05/30            │
        '└──────────────────────────────────┘
        Public Shared Function UpdateUserPassword(ByVal strSerialNo As String, ByVal strOldPassword As String, _
        ByVal strNewPassword As String, ByVal strCurSessionID As String) As Boolean
            ' Only the new password is shortened, by CutStringLimitBytes with a limit of 256; the
            ' old one is passed unchanged. When the catch runs, the function ends without a Return
            ' and yields False, the Boolean default.
            Dim SPSDB As New TORDALOR.Web.Components.DataAccess.SPSDB2Provider
            Dim objCommon As New TORDALOR.Web.Components.BU.Common.Common
            Try
                ' The provider binds the password as a parameter, so quotes are stored as typed.
                strNewPassword = objCommon.CutStringLimitBytes(strNewPassword, 256)
                If SPSDB.UpdateUserPassword(strSerialNo, strOldPassword, strNewPassword, strCurSessionID) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                m_strErr = "Error!!!! from Operator... " & SPSDB.GetErrMsg
            End Try
        End Function

        '┌──────────────────────────────────┐
        '│Common: Insert User Info            │
        '│Create Date:  2005/03/31            │
        '└──────────────────────────────────┘
        Public Shared Function CreateUnknownUser(ByVal strCurSessionID As String) As Boolean
            ' Passes the provider's result straight through. On an exception the message is
            ' recorded and the function falls off its end, returning False.
            Dim SPSDB As New TORDALOR.Web.Components.DataAccess.SPSDB2Provider
            Try
                If SPSDB.CreateUnknownUser(strCurSessionID) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                m_strErr = "Error!!!! from Operator... " & SPSDB.GetErrMsg
            End Try
        End Function

        '============================================================
        '[Function] : ResetUser
        '[Create ] : 2005/03/31
        '============================================================
        Public Shared Function ResetUsers(ByVal strCurSessionID As String) As Boolean
            ' Works like CreateUnknownUser, but the stored error text is the provider message
            ' alone. It lacks the prefix the other methods add, so callers matching on that prefix
            ' will not see it here.
            Dim SPSDB As New TORDALOR.Web.Components.DataAccess.SPSDB2Provider
            Try
                If SPSDB.ResetUsers(strCurSessionID) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                m_strErr = SPSDB.GetErrMsg
            End Try
        End Function

        ''' <summary>
        ''' Forwards the three integers to the provider unchanged and in the same order, with no
        ''' checks here. Unlike the methods above it, it returns False explicitly from the catch.
        ''' </summary>
        Public Shared Function SetLimitationSettingsPerUser(ByVal intPLD As Integer, ByVal intPLA As Integer, ByVal intPLP As Integer, ByVal strUserSerialNo As String, ByVal strCurSessionID As String) As Boolean
            Dim SPSDB As New TORDALOR.Web.Components.DataAccess.SPSDB2Provider
            Try
                If SPSDB.SetLimitationSettingsPerUser(intPLD, intPLA, intPLP, strUserSerialNo, strCurSessionID) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                m_strErr = SPSDB.GetErrMsg
                Return False
            End Try
        End Function

    End Class
End Namespace
