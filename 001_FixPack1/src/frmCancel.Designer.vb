<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCancel
    Inherits System.Windows.Forms.Form

    'フォームが dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCancel))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblText1 = New System.Windows.Forms.Label
        Me.cmdExit = New System.Windows.Forms.Button
        Me.lblText2 = New System.Windows.Forms.Label
        Me.cmdResume = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblText1)
        Me.GroupBox1.Controls.Add(Me.cmdExit)
        Me.GroupBox1.Controls.Add(Me.lblText2)
        Me.GroupBox1.Controls.Add(Me.cmdResume)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(327, 138)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        '
        'lblText1
        '
        Me.lblText1.Font = New System.Drawing.Font("MS PGothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblText1.Location = New System.Drawing.Point(14, 19)
        Me.lblText1.Name = "lblText1"
        Me.lblText1.Size = New System.Drawing.Size(307, 23)
        Me.lblText1.TabIndex = 0
        Me.lblText1.Text = "インストールを中断してよろしいですか?"
        '
        'cmdExit
        '
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdExit.Location = New System.Drawing.Point(188, 99)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(87, 23)
        Me.cmdExit.TabIndex = 2
        Me.cmdExit.Text = "中断 (&E)"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'lblText2
        '
        Me.lblText2.Location = New System.Drawing.Point(14, 46)
        Me.lblText2.Name = "lblText2"
        Me.lblText2.Size = New System.Drawing.Size(307, 35)
        Me.lblText2.TabIndex = 3
        Me.lblText2.Text = "インストールを続行するには、「続行」をクリックしてください。中断するには「中断」をクリックしてくださ" & _
            "い。"
        '
        'cmdResume
        '
        Me.cmdResume.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdResume.Location = New System.Drawing.Point(52, 99)
        Me.cmdResume.Name = "cmdResume"
        Me.cmdResume.Size = New System.Drawing.Size(87, 23)
        Me.cmdResume.TabIndex = 1
        Me.cmdResume.Text = "続行 (&R)"
        Me.cmdResume.UseVisualStyleBackColor = True
        '
        'frmCancel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(337, 145)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("MS PGothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCancel"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ISec サーバー セットアップ・ウィザード"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblText1 As System.Windows.Forms.Label
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents lblText2 As System.Windows.Forms.Label
    Friend WithEvents cmdResume As System.Windows.Forms.Button
End Class
