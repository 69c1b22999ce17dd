' Runs the welcome step of a setup wizard. Next, by button or the N key, calls NextProcess, which
' checks for IIS and DB2 through objFix. It then reads the install path, user name, port and
' password length from the registry, checks that the path exists and compares version values. Each
' outcome is written to SubMain.mstrFlagFrm before the form closes. FormClosing reads that flag
' together with SubMain.mblnClosing to decide whether to ask for cancel confirmation through
' frmCancel. The window position is shared with other forms through SubMain.mintXLocation and
' mintYLocation.
Imports FixPack1.Common

Public Class frmWelcome

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        SubMain.mblnClosing = True
        Me.Close()
    End Sub

    Private Sub BtnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
        NextProcess()
    End Sub

    Public Sub NextProcess()
        ' This first key object points at the install path value; objUserReg is replaced later for
        ' the user name, port and password values.
        Dim objUserReg As New Common.UserRegistryKey(SubMain.mstrInstallKey, SubMain.STR_REGISTRY_PATH)
        ' The position is saved so that frmWelcome_Load and any later form can open at the same
        ' screen location.
        SubMain.mintXLocation = Me.Location.X
        SubMain.mintYLocation = Me.Location.Y

        ' Any exception in the prerequisite checks sets ErrorFixPack1_3 and closes the form,
        ' logging the error without showing a message box.
        Try
            '--- Check IIS is existed
            If objFix.CheckIISExist Then
                '--- Check DB2 is existed

                If objFix.CheckDB2Exist Then

                    ' The path is read only when both IIS and DB2 are found.
                    SubMain.strPath = objFix.GetRegValue(objUserReg)

                Else
                    '--- DB2 has not existed, exit
                    ISecEvent.EventLogInfo.Code = 1
                    ' The fields are assigned before WriteInformation is called, because that
                    ' method takes no arguments.
                    ISecEvent.EventLogInfo.FunctionName = "NextProcess()"
                    ISecEvent.EventLogInfo.ID = 6001
                    ISecEvent.EventLogInfo.Info = "IBM DB2 is not installed."
                    ISecEvent.EventLogInfo.Message = ISecEvent.EventLogMessage.Msg6001
                    Dim objEvent As New ISecEvent.EventLogOperator
                    objEvent.WriteInformation()
                    MessageBox.Show(Messages.STR_DB2_DOES_NOT_SETUP, Messages.STR_ERROR_TITLE, _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' Setting a non-empty flag before Close makes FormClosing let the form close
                    ' without the cancel dialog.
                    SubMain.mstrFlagFrm = "InstallFail"
                    Me.Close()
                    Exit Sub
                End If
            Else

                '--- IIS has not existed, exit
                ISecEvent.EventLogInfo.Code = 1
                ISecEvent.EventLogInfo.FunctionName = "NextProcess()"
                ISecEvent.EventLogInfo.ID = 6001
                ISecEvent.EventLogInfo.Info = "IIS is not installed."
                ISecEvent.EventLogInfo.Message = ISecEvent.EventLogMessage.Msg6001
                Dim objEvent As New ISecEvent.EventLogOperator
                objEvent.WriteInformation()
                MessageBox.Show(Messages.STR_IIS_DOES_NOT_INSTALL, Messages.STR_ERROR_TITLE, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
                SubMain.mstrFlagFrm = "InstallFail"
                Me.Close()
                Exit Sub
            End If

        Catch ex As Exception
            ' The flag is set before Close so that FormClosing skips the cancel confirmation.
            SubMain.mstrFlagFrm = "ErrorFixPack1_3"
            ISecEvent.EventLogInfo.Code = 1
            ISecEvent.EventLogInfo.FunctionName = "NextProcess()"
            ISecEvent.EventLogInfo.ID = 6001
            ISecEvent.EventLogInfo.Info = "Something is wrong" & ex.Message
            ISecEvent.EventLogInfo.Message = ISecEvent.EventLogMessage.Msg6001
            Dim objEvent As New ISecEvent.EventLogOperator
            objEvent.WriteInformation()
            Me.Close()
            Exit Sub
        End Try
        Try
            ' With an empty path, the message shows the key name followed by "\Path".
            If SubMain.strPath = "" Then
                MessageBox.Show(Messages.STR_CANNOT_FIND_KEY & SubMain.mstrInstallKey & "\Path", Messages.STR_ERROR_TITLE, _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                SubMain.mstrFlagFrm = "InstallFail"
                Me.Close()
                Exit Sub
            End If

            '--- Read UserName, Port and Password
            objUserReg = New Common.UserRegistryKey(SubMain.mstrInstallKey, SubMain.STR_REGISTRY_USERNAME)
            SubMain.strUserName = objFix.GetRegValue(objUserReg)
            objUserReg = New Common.UserRegistryKey(SubMain.mstrInstallKey, SubMain.STR_REGISTRY_PORT)
            ' CInt throws on a non-numeric or empty value. The Catch below then logs it, sets
            ' the ErrorFixPack1_3 flag and closes the form.
            SubMain.intPort = CInt(objFix.GetRegValue(objUserReg))
            objUserReg = New Common.UserRegistryKey(SubMain.mstrInstallKey, SubMain.STR_REGISTRY_PASSWORD)
            SubMain.strPassword = ""
            ' The stored password value is used as a length to build a mask. For example, 5 gives
            ' five STR_PASSWORD_CHARACTER characters, and 0 or a negative number gives an empty
            ' string. A non-numeric value goes to the Catch.
            For i As Integer = 0 To CInt(objFix.GetRegValue(objUserReg)) - 1
                SubMain.strPassword = SubMain.strPassword & SubMain.STR_PASSWORD_CHARACTER
            Next

            ' A missing directory is reported with the same configuration-read message used when
            ' ReadKeyValue fails.
            If Not IO.Directory.Exists(SubMain.strPath) Then
                MessageBox.Show(Messages.STR_ERROR_READ_CFG, Messages.STR_ERROR_TITLE, _
                                   MessageBoxButtons.OK, MessageBoxIcon.Error)
                SubMain.mstrFlagFrm = "InstallFail"
                Me.Close()
                Exit Sub
            End If

            '--- Check version to determine update
            If objFix.ReadKeyValue(SubMain.strPath) Then
                ' If IsStringSmaller says VerKeyValue is not smaller than UpdateVerValue, the flag
                ' becomes ErrorFixPack1_4; otherwise it becomes Review.
                If Not objFix.IsStringSmaller(SubMain.VerKeyValue, SubMain.UpdateVerValue) Then
                    SubMain.mstrFlagFrm = "ErrorFixPack1_4"
                    Me.Close()
                Else
                    SubMain.mstrFlagFrm = "Review"
                    Me.Close()
                End If
            Else
                MessageBox.Show(Messages.STR_ERROR_READ_CFG, Messages.STR_ERROR_TITLE, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
                SubMain.mstrFlagFrm = "InstallFail"
                Me.Close()
            End If

            ' Close does not stop this method, so the trace is still written after any of the
            ' three Close calls above. Initial runs before the operator is created.
            ISecTrace.TraceLog.Initial()
            Dim objTrace As New ISecTrace.TraceOperator
            With objTrace
                .AddMethodName("frmWelcome - NextProcess()")
                .InException = False
                .AddVariable("strPath", SubMain.strPath)
                .ExportMethodInfo()
            End With         '--- For Trace

        Catch ex As Exception
            ' The exception trace sets InException and records only the error message; it does not
            ' call Initial or AddMethodName.
            Dim objTrace As New ISecTrace.TraceOperator
            objTrace.InException = True
            objTrace.AddVariable("Error Message", ex.Message)
            objTrace.ExportMethodInfo()

            ISecEvent.EventLogInfo.Code = 1
            ISecEvent.EventLogInfo.FunctionName = "NextProcess()"
            ISecEvent.EventLogInfo.ID = 6001
            ISecEvent.EventLogInfo.Info = "Something is wrong" & ex.Message
            ISecEvent.EventLogInfo.Message = ISecEvent.EventLogMessage.Msg6001
            Dim objEvent As New ISecEvent.EventLogOperator
            objEvent.WriteInformation()
            ' The flag is set after logging and before Close, so FormClosing closes without
            ' asking.
            SubMain.mstrFlagFrm = "ErrorFixPack1_3"
            Me.Close()
        End Try
    End Sub

    Private Sub frmWelcome_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The labels and title are built around SubMain.strName.
        lblM2.Text = "ISec サーバー " & SubMain.strName & " をインストールするには、次のソフトウェアをあらかじめインストールしておく必要があります。" & vbCrLf & _
    "  - インターネット インフォメーション サービス (IIS)" & vbCrLf & _
    "  - Microsoft .NET Framework 2.0" & vbCrLf & _
    "  - IBM DB2 Universal Database Version 8 以上" & vbCrLf & _
    "  - ISec サーバー 基本機能"

        lblM1.Text = "このプログラムは、ISec サーバー " & SubMain.strName & " をコンピューターにインストールします。"
        lblHeader.Text = "  ISec サーバー " & SubMain.strName & " セットアップ・ウィザードへようこそ"
        Me.Text = "ISec サーバー " & SubMain.strName & " セットアップ・ウィザード"

        ' Only the first-load flag is cleared here; nothing else depends on it in this form.
        If SubMain.mblnFirstLoadWelcom Then
            SubMain.mblnFirstLoadWelcom = False
        End If

        ' The position restored here is the one saved by this or an earlier form.
        Me.Location = New Point(SubMain.mintXLocation, SubMain.mintYLocation)
    End Sub

    ''' <summary>
    ''' An explicit cancel, where mblnClosing is True, shows frmCancel. If blnInform comes back
    ''' False, the flag is reset and the close is cancelled. A close with no flag set, such as from
    ''' the title bar, is treated as a cancel request too. A non-empty flag lets the form close
    ''' silently.
    ''' </summary>
    Private Sub frmWelcome_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If SubMain.mblnClosing Then
            Dim objForm As New frmCancel
            objForm.ShowDialog()
            If Not objForm.blnInform Then
                SubMain.mblnClosing = False
                e.Cancel = True
            End If
        Else
            If SubMain.mstrFlagFrm = "" Then
                SubMain.mblnClosing = True
                Dim objForm As New frmCancel
                objForm.ShowDialog()
                If Not objForm.blnInform Then
                    SubMain.mblnClosing = False
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    Private Sub frmWelcome_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The window is repainted each time the form becomes active.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Created with the form, this shared helper is used for every check and registry read in
    ''' NextProcess.
    ''' </summary>
    Dim objFix As New Common.FixProcess

    Private Sub btnCancel_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles btnCancel.KeyPress
        ShortcutKey(e)
    End Sub

    Private Sub btnNext_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles btnNext.KeyPress
        ShortcutKey(e)
    End Sub

    Public Sub ShortcutKey(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' The key is upper-cased, so "n" and "N" both match Keys.N, and "c" and "C" both match
        ' Keys.C. Escape matches through its character code. These keys are seen only while one of
        ' the two buttons has focus.
        Dim key As Char = UCase(e.KeyChar)
        Select Case key
            Case ChrW(Keys.N)
                Me.NextProcess()
            Case ChrW(Keys.C)
                ' Setting mblnClosing makes FormClosing show the cancel confirmation.
                SubMain.mblnClosing = True
                Me.Close()

            Case ChrW(Keys.Escape)
                SubMain.mblnClosing = True
                Me.Close()

        End Select

    End Sub


End Class
