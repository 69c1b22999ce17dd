' This is the review step of a setup wizard. It shows the collected path, port, user name and
' password, then closes after setting the shared mstrFlagFrm: "Installing" for Install, "Welcome"
' for Back. Both buttons first save the window position in shared fields, and load restores the
' form to that point. A close with no flag set goes through a cancel-confirmation dialog, and
' mblnClosing marks that confirmation as started.
Imports FixPack1.Common

Public Class frmReview

    Private Sub btnInstall_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInstall.GotFocus
        ' Once the install button has focus, Enter triggers Cancel instead, so pressing Enter
        ' there does not start installation.
        Me.AcceptButton = btnCancel
    End Sub

    Private Sub btnInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstall.Click
        Call InstallingProcess()
    End Sub

    Sub InstallingProcess()
        ' The position is saved so the next form can open at the same point.
        mintXLocation = Me.Location.X
        mintYLocation = Me.Location.Y
        ' A non-empty flag lets FormClosing skip the cancel confirmation.
        mstrFlagFrm = "Installing"
        Me.Close()
    End Sub

    Private Sub BtnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Call BackProcess()
    End Sub

    Sub BackProcess()
        mintXLocation = Me.Location.X
        mintYLocation = Me.Location.Y
        mstrFlagFrm = "Welcome"
        Me.Close()
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' No flag is set here, so FormClosing asks for confirmation.
        Me.Close()
    End Sub

    Private Sub frmReview_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "ISec サーバー " & strName & " セットアップ・ウィザード"

        Try
            Dim objTrace As New ISecTrace.TraceOperator()
            objTrace.AddMethodName("frmReview - frmReview_Load()")
            objTrace.InException = False
            objTrace.AddVariable("strPath", strPath)
            objTrace.AddVariable("intPort", intPort)
            objTrace.AddVariable("strUserName", strUserName)
            ' The trace records asterisks instead of the password value.
            objTrace.AddVariable("strPassword", "********")
            objTrace.ExportMethodInfo()
            Me.lblH1.Parent = Me.lblHeader
            Me.lblH2.Parent = Me.lblHeader
            Me.lblPath.Text = strPath
            Me.lblPort.Text = intPort
            Me.lblUserName.Text = strUserName
            Me.lblPassword.Text = strPassword

            Me.Location = New Point(mintXLocation, mintYLocation)

        Catch ex As Exception
            ' Any failure while loading is logged as information event 6001, and the form still
            ' opens.
            ISecEvent.EventLogInfo.Code = 1
            ISecEvent.EventLogInfo.FunctionName = "frmReview_Load()"
            ISecEvent.EventLogInfo.ID = 6001
            ISecEvent.EventLogInfo.Info = "Something is wrong" & ex.Message
            ISecEvent.EventLogInfo.Message = ISecEvent.EventLogMessage.Msg6001
            Dim objEventLog As New ISecEvent.EventLogOperator()
            objEventLog.WriteInformation()
        End Try
    End Sub
    Private Sub frmReview_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' If a confirmation has already started, it is asked again whatever the flag holds.
        ' Declining clears mblnClosing and keeps the form open.
        If mblnClosing Then
            Dim objfrmCancel As New frmCancel
            objfrmCancel.ShowDialog()
            If objfrmCancel.blnInform = False Then
                mblnClosing = False
                e.Cancel = True
                Exit Sub

            End If
        Else
            ' An empty flag means neither Install nor Back was chosen. If the user confirms,
            ' mblnClosing stays true.
            If mstrFlagFrm = "" Then
                mblnClosing = True
                Dim objfrmCancel As New frmCancel
                objfrmCancel.ShowDialog()
                If objfrmCancel.blnInform = False Then
                    mblnClosing = False
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        End If
    End Sub

    Private Sub frmReview_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Refresh()
    End Sub
End Class
