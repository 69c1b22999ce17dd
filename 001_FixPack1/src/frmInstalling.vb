''' <summary>
''' Runs the installer's main step as a wizard page: a timer tick starts InstallProcessing, which
''' stops IIS, reads the config file into memory, copies the source and FixPack files, writes a new
''' config with the Version line replaced, swaps it over the old file and starts IIS again. Each
''' step is synchronous on the UI thread, so the progress bar is advanced and the form repainted by
''' hand between steps. The outcome is handed back through Common.SubMain.mstrFlagFrm together with
''' the window position, and the form then closes. The config must be read before copying, since the
''' rewrite is built from the lines read then.
''' </summary>
Public Class frmInstalling


    ''' <summary>
    ''' Shared by StopIIS, the two copy calls and StartIIS, so all install steps go through one
    ''' FixProcess instance.
    ''' </summary>
    Private objFix As New Common.FixProcess()

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get

            Dim cp As CreateParams = MyBase.CreateParams
            ' Assigns the whole ClassStyle, so any class style bits set by the base class are
            ' replaced rather than combined.
            cp.ClassStyle = 520

            Return cp

        End Get
    End Property

    Private Sub tmrStartIns_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrStartIns.Tick
        ' Repaints before the install starts, because InstallProcessing blocks the message loop
        ' until it returns.
        Me.Refresh()
        Call InstallProcessing()
    End Sub

    Public Sub InstallProcessing()

        Dim ssw As System.IO.StreamWriter
        Dim ssr As System.IO.StreamReader

        Dim intLine As Integer

        Dim arrConfigLines() As String = Nothing
        Dim strConfigText As String = ""

        Dim objTrace As ISecTrace.TraceOperator
        objTrace = New ISecTrace.TraceOperator
        objTrace.AddMethodName("frmInstalling - InstallProcessing()")
        objTrace.InException = False
        objTrace.AddVariable("strPath", Common.SubMain.strPath)
        objTrace.ExportMethodInfo()

        ' The start timer is turned off before any work so that the message loop run by
        ' MessageBox.Show below cannot fire another Tick and start the install a second time.
        Dim objInstaller As Common.Installer

        '//Disable timer.
        tmrStartIns.Enabled = False

        '//Init installer object.
        objInstaller = New Common.Installer(Common.SubMain.mstrSource, Common.SubMain.strPath)

        '//Set the process bar value to 3.
        prgInstalling.Value = 3
        Me.Refresh()
        Me.Cursor = Cursors.WaitCursor

        Try '//Trap all exceptions during the install process.

            '//Stop IIS before installing.
            If objFix.StopIIS() Then
                prgInstalling.Value = 7
                Me.Refresh()
                Me.Cursor = Cursors.WaitCursor

                '//Read old value from config file.
                Try
                    ' The old lines are kept in arrConfigLines because the new file is rebuilt from
                    ' them further down.
                    ssr = System.IO.File.OpenText(Common.SubMain.strPath + "\" + Common.SubMain.mstrConfigFileName)
                    strConfigText = ssr.ReadToEnd()
                    ssr.Close()
                    ' Only CRLF splits lines; a file with bare LF endings stays one element. A
                    ' trailing CRLF leaves an empty last element, e.g. "A=1" CRLF "B=2" CRLF gives
                    ' {"A=1","B=2",""}, and that empty element is written back as a line.
                    arrConfigLines = Split(strConfigText, vbCrLf)
                Catch errOldValue As Exception
                    ' The refresh timer is paused while the dialog is up so its Activate calls do
                    ' not run during it, and restarted afterwards.
                    tmrRefreshForm.Enabled = False
                    MessageBox.Show(Common.Messages.STR_ERROR_READ_CFG, Common.Messages.STR_ERROR_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    tmrRefreshForm.Enabled = True
                    ' The saved position lets the next wizard form open where this one stood, as
                    ' frmInstalling_Load does with the same values.
                    Common.SubMain.mintXLocation = Me.Location.X
                    Common.SubMain.mintYLocation = Me.Location.Y
                    Common.SubMain.mstrFlagFrm = "InstallFail"
                    Me.Close()
                    Exit Sub
                End Try
                Me.prgInstalling.Value = 15
                Me.lblM2.Text = "インストール中です..."
                Me.Refresh()
                Me.Cursor = Cursors.WaitCursor

                Try
                    '//Call install file.
                    objFix.CopySourceFiles(objInstaller, Common.SubMain.strEx)
                    '//Copy FixPack folder (the one holding the isec folder) to ISec server path.
                    objFix.CopyFixPackFiles(objInstaller, System.IO.Path.GetDirectoryName(objInstaller.SourcePath), objInstaller.DestinationPath)
                    Me.prgInstalling.Value = 25
                    Me.Refresh()
                    Me.Cursor = Cursors.WaitCursor

                Catch ex As Exception
                    ' An exception from either copy is folded into the SuccessInstall flag, so the
                    ' check below reports it the same way as a flagged failure.
                    objInstaller.SuccessInstall = False
                End Try

                '//Check if install file is success or not.
                If Not objInstaller.SuccessInstall Or Not objInstaller.SuccessCopyAndRename Then
                    tmrRefreshForm.Enabled = False
                    MessageBox.Show(Common.Messages.STR_COPY_ERROR, Common.Messages.STR_ERROR_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    tmrRefreshForm.Enabled = True
                    Common.SubMain.mstrFlagFrm = "InstallFail"
                    Me.Close()
                    Exit Sub
                End If

                Me.prgInstalling.Value = 40
                Me.Refresh()
                Me.Cursor = Cursors.WaitCursor

                '//Delete a new config file left by an earlier run; the old one is replaced once the new one is written.
                If System.IO.File.Exists(Common.SubMain.strPath + "\" + Common.SubMain.mstrConfigFileName + ".new") Then
                    ' The writer below opens in append mode, so the new file must be gone first or
                    ' the lines would be added after its old content.
                    System.IO.File.Delete(Common.SubMain.strPath + "\" + Common.SubMain.mstrConfigFileName + ".new")
                End If
                Me.prgInstalling.Value = 50
                Me.Refresh()
                Me.Cursor = Cursors.WaitCursor

                '//Update config file.
                Try
                    ' The second argument True opens the file for appending.
                    ssw = New System.IO.StreamWriter(Common.SubMain.strPath + "\" + Common.SubMain.mstrConfigFileName + ".new", True, System.Text.Encoding.UTF8)
                    Me.prgInstalling.Value = 55
                    Me.Refresh()
                    Me.Cursor = Cursors.WaitCursor
                    '//Write the old data back, replacing the Version value.
                    For intLine = 0 To (arrConfigLines.Length - 1)
                        ' Any line holding both "Version" and "=" anywhere is replaced as a whole,
                        ' e.g. "ProductVersion = 2" also becomes "Version=" plus UpdateVerValue,
                        ' and every matching line is replaced, not only the first; indentation and
                        ' trailing text on such lines are lost.
                        If InStr(arrConfigLines(intLine).Trim, "Version") > 0 And InStr(arrConfigLines(intLine).Trim, "=") > 0 Then
                            arrConfigLines(intLine) = "Version=" + Common.SubMain.UpdateVerValue
                        End If
                        ssw.WriteLine(arrConfigLines(intLine))
                    Next
                    ssw.Close()
                    ' Moves the new file over the original; passing Nothing as the backup name
                    ' means no backup copy of the old config is kept.
                    System.IO.File.Replace(Common.SubMain.strPath + "\" + Common.SubMain.mstrConfigFileName + ".new", Common.SubMain.strPath + "\" + Common.SubMain.mstrConfigFileName, Nothing)
                    Me.prgInstalling.Value = 70
                    Me.Refresh()
                    Me.Cursor = Cursors.WaitCursor
                Catch errWriteConfig As Exception
                    tmrRefreshForm.Enabled = False
                    MessageBox.Show(Common.Messages.STR_FAIL_TO_UPDATE, Common.Messages.STR_ERROR_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    tmrRefreshForm.Enabled = True
                    Common.SubMain.mintXLocation = Me.Location.X
                    Common.SubMain.mintYLocation = Me.Location.Y
                    Common.SubMain.mstrFlagFrm = "InstallFail"
                    Me.Close()
                    Exit Sub
                End Try
                Me.prgInstalling.Value = 85
                Me.Refresh()
                Me.Cursor = Cursors.WaitCursor

                '//Start IIS after installing.
                If objFix.StartIIS() Then
                    Me.prgInstalling.Value = 100
                    Me.Refresh()
                    Me.Cursor = Cursors.WaitCursor

                    '//Go on to frmFinish.
                    Common.SubMain.mintXLocation = Me.Location.X
                    Common.SubMain.mintYLocation = Me.Location.Y
                    Common.SubMain.mstrFlagFrm = "Finish"
                    Me.Close()
                Else
                    Common.SubMain.mintXLocation = Me.Location.X
                    Common.SubMain.mintYLocation = Me.Location.Y
                    Common.SubMain.mstrFlagFrm = "InstallFail"
                    Me.Close()
                End If
            Else
                Common.SubMain.mintXLocation = Me.Location.X
                Common.SubMain.mintYLocation = Me.Location.Y
                Common.SubMain.mstrFlagFrm = "InstallFail"
                Me.Close()
            End If
            ' Second trace export for the normal paths; the first was made on entry.
            objTrace.ExportMethodInfo()
        Catch ex As Exception
            Common.SubMain.mintXLocation = Me.Location.X
            Common.SubMain.mintYLocation = Me.Location.Y
            ' Any exception not caught by an inner block sets "Installed". No screen has that name,
            ' so InstallProcess shows the failure screen through its Case Else.
            Common.SubMain.mstrFlagFrm = "Installed"
            ' Close does not end the method, so the trace and event log writes below still run.
            Me.Close()

            '//Write trace.
            objTrace.InException = True
            objTrace.AddVariable("Error Message", ex.Message)
            objTrace.ExportMethodInfo()

            ' CStr of the enum gives its number as text, so Code holds "1" for Error rather than
            ' the name.
            ISecEvent.EventLogInfo.Code = CStr(EventLogEntryType.Error)
            ISecEvent.EventLogInfo.FunctionName = "InstallProcessing()"
            ISecEvent.EventLogInfo.ID = 6001
            ISecEvent.EventLogInfo.Info = "Something is wrong" + ex.Message
            ISecEvent.EventLogInfo.Message = ISecEvent.EventLogMessage.Msg6001
            Dim objEvent As New ISecEvent.EventLogOperator
            objEvent.WriteInformation()
        End Try

    End Sub

    Private Sub tmrRefreshForm_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrRefreshForm.Tick
        ' Keeps the form active and repainted while the long install runs, since the blocked UI
        ' thread does not repaint it on its own.
        Me.Activate()
        Me.Refresh()
        Me.Cursor = Cursors.WaitCursor
    End Sub

    Private Sub frmInstalling_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Refresh()
    End Sub

    Private Sub frmInstalling_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The title and label both include strName, which must be set before this form loads.
        Me.lblM1.Text = "ISec サーバー " & Common.SubMain.strName & " をインストールしています。"
        '//Set the form title.
        Me.Text = "ISec サーバー " & Common.SubMain.strName & " セットアップ・ウィザード"
        '//Set the form position to the saved location.
        Me.Location = New Point(Common.SubMain.mintXLocation, Common.SubMain.mintYLocation)

    End Sub
End Class
