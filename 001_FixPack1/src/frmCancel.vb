' Asks whether to resume or exit. Both choices close the form, and blnInform records which one was
' made (True for exit) for the caller to read after the dialog closes. The R, E and Esc keys,
' typed while either button has focus, run the same two actions as the buttons.
Option Strict On
Option Explicit On

Public Class frmCancel

    ''' <summary>
    ''' Stays False unless Exit is chosen, so closing the form any other way counts as resume.
    ''' </summary>
    Public blnInform As Boolean = False

#Region " event for Resume Button "
    Private Sub cmdResume_GotFocus(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles cmdResume.GotFocus
        ' Making the focused button the AcceptButton lets Enter trigger whichever button has
        ' focus.
        Me.AcceptButton = cmdResume
    End Sub

    Private Sub cmdExit_GotFocus(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles cmdExit.GotFocus

        Me.AcceptButton = cmdExit
    End Sub

    Private Sub cmdResume_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResume.Click
        Call ResumeProcess()
    End Sub

    Private Sub cmdExit_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Call ExitProcess()
    End Sub


    Public Sub ShortcutKey(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' UCase makes "r" and "e" work as well. Escape resumes, the same as R.
        Select Case UCase(e.KeyChar)
            Case "R"c
                Call ResumeProcess()
            Case "E"c
                Call ExitProcess()
            Case Chr(Keys.Escape)
                Call ResumeProcess()
        End Select
    End Sub

    Public Sub ResumeProcess()
        blnInform = False
        Me.Close()
    End Sub

    Public Sub ExitProcess()
        blnInform = True
        Me.Close()
    End Sub

    Private Sub cmdResume_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmdResume.KeyPress
        Call ShortcutKey(e)
    End Sub


    Private Sub cmdExit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmdExit.KeyPress
        Call ShortcutKey(e)
    End Sub
#End Region

    ''' <summary>
    ''' Repaints the form each time it is activated.
    ''' </summary>
    Private Sub frmCancel_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        Me.Refresh()

    End Sub
End Class
