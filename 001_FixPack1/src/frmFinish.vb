' Final wizard page shown after a successful install. It shows the shared product name in its
' title and message and takes its position from shared coordinates. Clicking Finish writes an
' information event before closing, and closing sets the shared closing flag.
Imports System.Environment
Public Class frmFinish
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Const CS_NOCLOSE As Integer = &H200
            Dim cp As CreateParams = MyBase.CreateParams
            ' The base class style is replaced, not combined. CS_NOCLOSE removes the close command
            ' from the window menu.
            cp.ClassStyle = CS_NOCLOSE Or &H8
            Return cp
        End Get
    End Property
    ''' <summary>
    ''' Each tick re-activates and repaints the form, so it keeps being brought to the front.
    ''' </summary>
    Private Sub tmrActivateForm_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrActivateForm.Tick
        'フォームをアクティブにする
        Me.Activate()
        Me.Refresh()
    End Sub
    Private Sub btnFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFinish.Click
        ' The shared EventLogInfo fields are filled before WriteInformation runs. Only a click
        ' logs the event; closing with F or Escape logs nothing.
        ISecEvent.EventLogInfo.Code = "1"
        ISecEvent.EventLogInfo.FunctionName = "btnFinish_Click()"
        ISecEvent.EventLogInfo.ID = 6201
        ISecEvent.EventLogInfo.Info = "ISec Server is installed."
        ISecEvent.EventLogInfo.Message = ISecEvent.EventLogMessage.Msg6201
        Dim objEventLog As ISecEvent.EventLogOperator
        objEventLog = New ISecEvent.EventLogOperator
        objEventLog.WriteInformation()
        Me.Close()
    End Sub
    Private Sub btnFinish_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles btnFinish.KeyPress
        Dim chrKey As Char
        ' UCase makes 'f' match the same as 'F'.
        chrKey = UCase(e.KeyChar)
        If chrKey = "F" Then '完了
            Me.Close()
        ElseIf chrKey = ChrW(Keys.Escape) Then '中止
            Me.Close()
        End If
    End Sub
    Private Sub frmFinish_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Both paths leave the flag True, and the close is never cancelled.
        If Common.SubMain.mblnClosing = True Then Exit Sub
        Common.SubMain.mblnClosing = True
    End Sub
    Private Sub frmFinish_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.lblM1.Text = "ISec サーバー " & Common.SubMain.strName & " は正しくインストールされました。"
        Me.Text = "ISec サーバー " & Common.SubMain.strName & " セットアップ・ウィザード"
        Me.Location = New System.Drawing.Point(Common.SubMain.mintXLocation, Common.SubMain.mintYLocation)
    End Sub
End Class
