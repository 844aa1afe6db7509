<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPassword
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tbxPassword As System.Windows.Forms.TextBox
    Friend WithEvents tbxPasswordCheck As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblPasswordCheck As System.Windows.Forms.Label
    Friend WithEvents cbxDecryptKey As System.Windows.Forms.ComboBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents btnInputPswd As System.Windows.Forms.Button

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmPassword))
        Me.tbxPasswordCheck = New System.Windows.Forms.TextBox
        Me.lblPassword = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblPasswordCheck = New System.Windows.Forms.Label
        Me.tbxPassword = New System.Windows.Forms.TextBox
        Me.cbxDecryptKey = New System.Windows.Forms.ComboBox
        Me.lblMessage = New System.Windows.Forms.Label
        Me.btnInputPswd = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'tbxPasswordCheck
        '
        Me.tbxPasswordCheck.AccessibleDescription = "TextBox for entering password"
        Me.tbxPasswordCheck.AccessibleName = "Password textbox"
        Me.tbxPasswordCheck.Location = New System.Drawing.Point(112, 32)
        Me.tbxPasswordCheck.MaxLength = 50
        Me.tbxPasswordCheck.Name = "tbxPasswordCheck"
        Me.tbxPasswordCheck.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbxPasswordCheck.Size = New System.Drawing.Size(128, 19)
        Me.tbxPasswordCheck.TabIndex = 5
        Me.tbxPasswordCheck.Text = ""
        '
        'lblPassword
        '
        Me.lblPassword.AccessibleDescription = "Label with text ""パスワード入力確認"""
        Me.lblPassword.AccessibleName = "Password label"
        Me.lblPassword.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblPassword.ForeColor = System.Drawing.Color.Blue
        Me.lblPassword.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblPassword.Location = New System.Drawing.Point(8, 8)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(96, 22)
        Me.lblPassword.TabIndex = 1
        Me.lblPassword.Text = "パスワード:"
        Me.lblPassword.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnOK
        '
        Me.btnOK.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOK.Location = New System.Drawing.Point(248, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(48, 48)
        Me.btnOK.TabIndex = 6
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(304, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(48, 48)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "取消"
        '
        'lblPasswordCheck
        '
        Me.lblPasswordCheck.AccessibleDescription = "Label with text ""パスワード入力確認"""
        Me.lblPasswordCheck.AccessibleName = "Password label"
        Me.lblPasswordCheck.ForeColor = System.Drawing.Color.Blue
        Me.lblPasswordCheck.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblPasswordCheck.Location = New System.Drawing.Point(8, 32)
        Me.lblPasswordCheck.Name = "lblPasswordCheck"
        Me.lblPasswordCheck.Size = New System.Drawing.Size(96, 22)
        Me.lblPasswordCheck.TabIndex = 4
        Me.lblPasswordCheck.Text = "入力確認:"
        Me.lblPasswordCheck.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbxPassword
        '
        Me.tbxPassword.AccessibleDescription = "TextBox for entering password"
        Me.tbxPassword.AccessibleName = "Password textbox"
        Me.tbxPassword.Location = New System.Drawing.Point(112, 8)
        Me.tbxPassword.MaxLength = 50
        Me.tbxPassword.Name = "tbxPassword"
        Me.tbxPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbxPassword.Size = New System.Drawing.Size(128, 19)
        Me.tbxPassword.TabIndex = 3
        Me.tbxPassword.Text = ""
        '
        'cbxDecryptKey
        '
        Me.cbxDecryptKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxDecryptKey.Location = New System.Drawing.Point(112, 8)
        Me.cbxDecryptKey.Name = "cbxDecryptKey"
        Me.cbxDecryptKey.Size = New System.Drawing.Size(128, 20)
        Me.cbxDecryptKey.TabIndex = 2
        Me.cbxDecryptKey.Visible = False
        '
        'lblMessage
        '
        Me.lblMessage.AccessibleDescription = "Label with text ""パスワード入力確認"""
        Me.lblMessage.AccessibleName = "Password label"
        Me.lblMessage.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblMessage.ForeColor = System.Drawing.Color.Blue
        Me.lblMessage.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblMessage.Location = New System.Drawing.Point(8, 56)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(352, 16)
        Me.lblMessage.TabIndex = 8
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnInputPswd
        '
        Me.btnInputPswd.Location = New System.Drawing.Point(8, 32)
        Me.btnInputPswd.Name = "btnInputPswd"
        Me.btnInputPswd.Size = New System.Drawing.Size(102, 24)
        Me.btnInputPswd.TabIndex = 9
        Me.btnInputPswd.Text = "ﾊﾟｽﾜｰﾄﾞ入力"
        Me.btnInputPswd.Visible = False
        '
        'frmPassword
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(362, 72)
        Me.Controls.Add(Me.btnInputPswd)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.cbxDecryptKey)
        Me.Controls.Add(Me.tbxPassword)
        Me.Controls.Add(Me.tbxPasswordCheck)
        Me.Controls.Add(Me.lblPasswordCheck)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblPassword)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPassword"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "パスワード"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
