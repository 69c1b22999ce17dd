' Maps numeric page identifiers to help page names through a fixed table filled in the
' constructor. takeIDHelpFile scans that table and returns the matching name, or Nothing when the
' identifier is absent.
Imports Microsoft.VisualBasic
Namespace BU.Common
Public Class Help
    ''' <summary>
    ''' Each table row pairs a page identifier with a help page name.
    ''' </summary>
    Protected Class tagHelpID
        Public PageID As Integer
        Public PageName As String
        Public Sub New(ByVal pid As Integer, ByVal pName As String)
            PageID = pid
            PageName = pName
        End Sub
    End Class
    ''' <summary>
    ''' The table of 29 rows is built per instance and only read after construction.
    ''' </summary>
    Dim arrHelp() As tagHelpID
    Sub New()
        ' An upper bound of 28 gives 29 slots, and every one must be filled below, because the
        ' lookup reads PageID from each slot and an empty slot would throw; new entries need a
        ' larger bound.
        arrHelp = New tagHelpID(28) {}

        arrHelp(0) = New tagHelpID(1, "010a")
        arrHelp(1) = New tagHelpID(2, "200a")

        arrHelp(2) = New tagHelpID(4, "300a")
        arrHelp(3) = New tagHelpID(41, "310a")
        arrHelp(4) = New tagHelpID(411, "310b")
        arrHelp(5) = New tagHelpID(412, "310c")
        arrHelp(6) = New tagHelpID(42, "320a")
        arrHelp(7) = New tagHelpID(421, "320b")

        arrHelp(8) = New tagHelpID(5, "400a")
        arrHelp(9) = New tagHelpID(51, "410a")
        arrHelp(10) = New tagHelpID(511, "410b")
        arrHelp(11) = New tagHelpID(512, "410c")
        arrHelp(12) = New tagHelpID(52, "420a")
        arrHelp(13) = New tagHelpID(521, "420b")
        arrHelp(14) = New tagHelpID(522, "420c")

        ' Identifier 6 and all of its longer identifiers below share one help page name.
        arrHelp(15) = New tagHelpID(6, "500a")
        arrHelp(16) = New tagHelpID(61, "500a")
        arrHelp(17) = New tagHelpID(611, "500a")
        arrHelp(18) = New tagHelpID(612, "500a")
        arrHelp(19) = New tagHelpID(62, "500a")
        arrHelp(20) = New tagHelpID(621, "500a")
        arrHelp(21) = New tagHelpID(622, "500a")
        arrHelp(22) = New tagHelpID(63, "500a")
        arrHelp(23) = New tagHelpID(631, "500a")
        arrHelp(24) = New tagHelpID(632, "500a")
        arrHelp(25) = New tagHelpID(64, "500a")
        arrHelp(26) = New tagHelpID(641, "500a")
        arrHelp(27) = New tagHelpID(642, "500a")
        arrHelp(28) = New tagHelpID(6421, "500a")
    End Sub

    ''' <summary>
    ''' Linear scan returning the first row whose PageID equals intPid, so 412 returns "310c".
    ''' </summary>
    Public Function takeIDHelpFile(ByVal intPid As Integer) As String
        Dim i As Integer

        For i = 0 To arrHelp.Length - 1
            If arrHelp(i).PageID = intPid Then
                Return arrHelp(i).PageName
            End If
        Next

        ' Unknown identifiers, including 0, return Nothing, so callers must check the result
        ' before using the name.
        Return Nothing

    End Function


End Class

End Namespace
