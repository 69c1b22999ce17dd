' Error page shown when installation fails. It puts the shared product name in its title and
' messages and takes its position from shared coordinates. It sets the shared closing flag on
' click, on key press and when the form closes.
Imports System.Environment

Public Class frmInstallFail
    Private Sub btnFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFinish.Click
        Common.SubMain.mblnClosing = True
        Me.Close()
    End Sub

    Private Sub btnFinish_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles btnFinish.KeyPress
        Dim chrKey As Char
        ' The flag is set on every key press before the key is checked, so keys other than F or
        ' Escape set it without closing the form.
        Common.SubMain.mblnClosing = True
        chrKey = UCase(e.KeyChar)
        If chrKey = "F" Then '完了
            Me.Close()
        ElseIf chrKey = ChrW(Keys.Escape) Then '中止
            Me.Close()
        End If
    End Sub

    Private Sub frmInstallFail_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Me.Refresh()
    End Sub

    Private Sub frmInstallFail_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Common.SubMain.mblnClosing = True
    End Sub

    Private Sub frmInstallFail_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Me.lblM2.Text = "「完了」ボタンを押して、ISec サーバー " & Common.SubMain.strName & " セットアップ・ウィザードを終了してください。"
        Me.lblM1.Text = "ISec サーバー " & Common.SubMain.strName & " のインストール中にエラーが起きました。"
        Me.Text = "ISec サーバー " & Common.SubMain.strName & " セットアップ・ウィザード"
        ' Position comes from the same shared coordinates frmFinish uses.
        Me.Location = New System.Drawing.Point(Common.SubMain.mintXLocation, Common.SubMain.mintYLocation)

    End Sub
End Class
