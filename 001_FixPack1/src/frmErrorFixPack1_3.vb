' Displays a setup-wizard error form that ends the wizard by setting the shared
' Common.SubMain.mblnClosing flag. Closing by the Finish button, its F or Escape keys, or any
' other route sets that flag. On load, the window title and position come from shared values in
' Common.SubMain.
Option Strict Off
Option Explicit On
Public Class frmErrorFixPack1_3

    Private Sub btnFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFinish.Click
        Common.SubMain.mblnClosing = True
        Close()
    End Sub

    Private Sub btnFinish_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles btnFinish.KeyPress

        Common.SubMain.mblnClosing = True
        ' UCase lets a lowercase f match Keys.F, whose code is the character F, while Escape
        ' matches its control character.
        Select Case UCase(e.KeyChar)

            Case Chr(Keys.F)
                Close()

            Case Chr(Keys.Escape)
                Close()

        End Select
    End Sub

    Private Sub frmErrorFixPack1_3_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Refresh()
    End Sub

    Private Sub frmErrorFixPack1_3_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Common.SubMain.mblnClosing = True
    End Sub

    Private Sub frmErrorFixPack1_3_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Text = "ISec サーバー " & Common.SubMain.strName & " セットアップ・ウィザード"
        Location = New Point(Common.SubMain.mintXLocation, Common.SubMain.mintYLocation)

    End Sub

End Class
