<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReview
    Inherits System.Windows.Forms.Form

    'Form は dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReview))
        Me.btnBack = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnInstall = New System.Windows.Forms.Button
        Me.grpMain = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblPassword = New System.Windows.Forms.Label
        Me.lblUserName = New System.Windows.Forms.Label
        Me.lblPort = New System.Windows.Forms.Label
        Me.lblPath = New System.Windows.Forms.Label
        Me.lbl5 = New System.Windows.Forms.Label
        Me.lbl4 = New System.Windows.Forms.Label
        Me.lbl3 = New System.Windows.Forms.Label
        Me.lbl1 = New System.Windows.Forms.Label
        Me.lblPreText2 = New System.Windows.Forms.Label
        Me.lblPreText1 = New System.Windows.Forms.Label
        Me.lblPreText3 = New System.Windows.Forms.Label
        Me.lblH2 = New System.Windows.Forms.Label
        Me.lblH1 = New System.Windows.Forms.Label
        Me.lblHeader = New System.Windows.Forms.Label
        Me.grpMain.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnBack
        '
        Me.btnBack.Location = New System.Drawing.Point(187, 352)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(95, 25)
        Me.btnBack.TabIndex = 5
        Me.btnBack.Text = "戻る(&B)"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(392, 352)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(95, 25)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "キャンセル(&C)"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnInstall
        '
        Me.btnInstall.Location = New System.Drawing.Point(288, 352)
        Me.btnInstall.Name = "btnInstall"
        Me.btnInstall.Size = New System.Drawing.Size(95, 25)
        Me.btnInstall.TabIndex = 3
        Me.btnInstall.Text = "インストール(&I)"
        Me.btnInstall.UseVisualStyleBackColor = True
        '
        'grpMain
        '
        Me.grpMain.Controls.Add(Me.Label1)
        Me.grpMain.Controls.Add(Me.Panel1)
        Me.grpMain.Controls.Add(Me.lblPreText2)
        Me.grpMain.Controls.Add(Me.lblPreText1)
        Me.grpMain.Controls.Add(Me.lblPreText3)
        Me.grpMain.Location = New System.Drawing.Point(-3, 65)
        Me.grpMain.Name = "grpMain"
        Me.grpMain.Size = New System.Drawing.Size(509, 269)
        Me.grpMain.TabIndex = 67
        Me.grpMain.TabStop = False
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label1.Location = New System.Drawing.Point(32, 91)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 21)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "現在の設定: "
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lblPassword)
        Me.Panel1.Controls.Add(Me.lblUserName)
        Me.Panel1.Controls.Add(Me.lblPort)
        Me.Panel1.Controls.Add(Me.lblPath)
        Me.Panel1.Controls.Add(Me.lbl5)
        Me.Panel1.Controls.Add(Me.lbl4)
        Me.Panel1.Controls.Add(Me.lbl3)
        Me.Panel1.Controls.Add(Me.lbl1)
        Me.Panel1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Panel1.Location = New System.Drawing.Point(28, 104)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(449, 139)
        Me.Panel1.TabIndex = 66
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(178, 106)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(38, 12)
        Me.lblPassword.TabIndex = 57
        Me.lblPassword.Text = "Label6"
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.Location = New System.Drawing.Point(178, 75)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(38, 12)
        Me.lblUserName.TabIndex = 56
        Me.lblUserName.Text = "Label5"
        '
        'lblPort
        '
        Me.lblPort.AutoSize = True
        Me.lblPort.Location = New System.Drawing.Point(178, 45)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(38, 12)
        Me.lblPort.TabIndex = 55
        Me.lblPort.Text = "Label4"
        '
        'lblPath
        '
        Me.lblPath.AutoSize = True
        Me.lblPath.Location = New System.Drawing.Point(178, 15)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(38, 12)
        Me.lblPath.TabIndex = 53
        Me.lblPath.Text = "Label2"
        '
        'lbl5
        '
        Me.lbl5.Location = New System.Drawing.Point(6, 106)
        Me.lbl5.Name = "lbl5"
        Me.lbl5.Size = New System.Drawing.Size(166, 18)
        Me.lbl5.TabIndex = 52
        Me.lbl5.Text = "データベースのパスワード:"
        '
        'lbl4
        '
        Me.lbl4.Location = New System.Drawing.Point(6, 75)
        Me.lbl4.Name = "lbl4"
        Me.lbl4.Size = New System.Drawing.Size(162, 19)
        Me.lbl4.TabIndex = 51
        Me.lbl4.Text = "データベースのユーザー名:"
        '
        'lbl3
        '
        Me.lbl3.Location = New System.Drawing.Point(6, 45)
        Me.lbl3.Name = "lbl3"
        Me.lbl3.Size = New System.Drawing.Size(164, 18)
        Me.lbl3.TabIndex = 50
        Me.lbl3.Text = "データベースのポート番号:"
        '
        'lbl1
        '
        Me.lbl1.Location = New System.Drawing.Point(6, 15)
        Me.lbl1.Name = "lbl1"
        Me.lbl1.Size = New System.Drawing.Size(166, 22)
        Me.lbl1.TabIndex = 47
        Me.lbl1.Text = "インストール先のフォルダー: "
        '
        'lblPreText2
        '
        Me.lblPreText2.Location = New System.Drawing.Point(30, 35)
        Me.lblPreText2.Name = "lblPreText2"
        Me.lblPreText2.Size = New System.Drawing.Size(440, 17)
        Me.lblPreText2.TabIndex = 63
        Me.lblPreText2.Text = "設定を確認して、変更が必要なときは「戻る」ボタンをクリックします。"
        '
        'lblPreText1
        '
        Me.lblPreText1.Location = New System.Drawing.Point(30, 11)
        Me.lblPreText1.Name = "lblPreText1"
        Me.lblPreText1.Size = New System.Drawing.Size(440, 17)
        Me.lblPreText1.TabIndex = 62
        Me.lblPreText1.Text = "次の設定に従ってインストールを行います。"
        '
        'lblPreText3
        '
        Me.lblPreText3.Location = New System.Drawing.Point(30, 60)
        Me.lblPreText3.Name = "lblPreText3"
        Me.lblPreText3.Size = New System.Drawing.Size(464, 30)
        Me.lblPreText3.TabIndex = 64
        Me.lblPreText3.Text = "現在の設定でよいときは、「インストール」ボタンをクリックするとインストールを開始します。"
        '
        'lblH2
        '
        Me.lblH2.BackColor = System.Drawing.Color.Transparent
        Me.lblH2.Location = New System.Drawing.Point(15, 41)
        Me.lblH2.Name = "lblH2"
        Me.lblH2.Size = New System.Drawing.Size(440, 19)
        Me.lblH2.TabIndex = 70
        Me.lblH2.Text = "インストールを開始する前に、設定内容を確認してください。"
        '
        'lblH1
        '
        Me.lblH1.AutoSize = True
        Me.lblH1.BackColor = System.Drawing.Color.Transparent
        Me.lblH1.Font = New System.Drawing.Font("MS PGothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblH1.Location = New System.Drawing.Point(15, 19)
        Me.lblH1.Name = "lblH1"
        Me.lblH1.Size = New System.Drawing.Size(139, 15)
        Me.lblH1.TabIndex = 69
        Me.lblH1.Text = "インストールの開始"
        '
        'lblHeader
        '
        Me.lblHeader.Font = New System.Drawing.Font("MS PGothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblHeader.Image = CType(resources.GetObject("lblHeader.Image"), System.Drawing.Image)
        Me.lblHeader.Location = New System.Drawing.Point(0, 0)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(497, 69)
        Me.lblHeader.TabIndex = 68
        Me.lblHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmReview
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(497, 388)
        Me.Controls.Add(Me.lblH2)
        Me.Controls.Add(Me.lblH1)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.grpMain)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnInstall)
        Me.Font = New System.Drawing.Font("MS PGothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmReview"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.grpMain.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnInstall As System.Windows.Forms.Button
    Friend WithEvents grpMain As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents lbl5 As System.Windows.Forms.Label
    Friend WithEvents lbl4 As System.Windows.Forms.Label
    Friend WithEvents lbl3 As System.Windows.Forms.Label
    Friend WithEvents lbl1 As System.Windows.Forms.Label
    Friend WithEvents lblPreText2 As System.Windows.Forms.Label
    Friend WithEvents lblPreText1 As System.Windows.Forms.Label
    Friend WithEvents lblPreText3 As System.Windows.Forms.Label
    Friend WithEvents lblH2 As System.Windows.Forms.Label
    Friend WithEvents lblH1 As System.Windows.Forms.Label
    Friend WithEvents lblHeader As System.Windows.Forms.Label
End Class
