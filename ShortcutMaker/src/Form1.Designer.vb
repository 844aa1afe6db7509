Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがオーバーライドしてコンポーネント一覧をクリーンアップします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更してください。
    'コード エディタを使って変更しないでください。
    Friend WithEvents fdlgWatchFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnMakeShortcut As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnMakeDefault As System.Windows.Forms.Button
    Friend WithEvents chkDesktop As System.Windows.Forms.CheckBox
    Friend WithEvents chkSendTo As System.Windows.Forms.CheckBox
    Friend WithEvents chkStartup As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.fdlgWatchFolder = New System.Windows.Forms.FolderBrowserDialog
        Me.btnMakeShortcut = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnMakeDefault = New System.Windows.Forms.Button
        Me.chkDesktop = New System.Windows.Forms.CheckBox
        Me.chkStartup = New System.Windows.Forms.CheckBox
        Me.chkSendTo = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnMakeShortcut
        '
        Me.btnMakeShortcut.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnMakeShortcut.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnMakeShortcut.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnMakeShortcut.Location = New System.Drawing.Point(16, 136)
        Me.btnMakeShortcut.Name = "btnMakeShortcut"
        Me.btnMakeShortcut.Size = New System.Drawing.Size(192, 40)
        Me.btnMakeShortcut.TabIndex = 5
        Me.btnMakeShortcut.Text = "その他の作成先(&N)"
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnClose.Location = New System.Drawing.Point(224, 136)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(136, 40)
        Me.btnClose.TabIndex = 6
        Me.btnClose.Text = "終了(&X)"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnMakeDefault)
        Me.GroupBox1.Controls.Add(Me.chkDesktop)
        Me.GroupBox1.Controls.Add(Me.chkStartup)
        Me.GroupBox1.Controls.Add(Me.chkSendTo)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 32)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(352, 96)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "推奨ショートカット"
        '
        'btnMakeDefault
        '
        Me.btnMakeDefault.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnMakeDefault.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnMakeDefault.ForeColor = System.Drawing.SystemColors.Highlight
        Me.btnMakeDefault.Location = New System.Drawing.Point(208, 16)
        Me.btnMakeDefault.Name = "btnMakeDefault"
        Me.btnMakeDefault.Size = New System.Drawing.Size(136, 48)
        Me.btnMakeDefault.TabIndex = 4
        Me.btnMakeDefault.Text = "作成(&M)"
        '
        'chkDesktop
        '
        Me.chkDesktop.AccessibleDescription = ""
        Me.chkDesktop.AccessibleName = ""
        Me.chkDesktop.Checked = True
        Me.chkDesktop.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDesktop.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkDesktop.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkDesktop.Location = New System.Drawing.Point(8, 48)
        Me.chkDesktop.Name = "chkDesktop"
        Me.chkDesktop.Size = New System.Drawing.Size(192, 16)
        Me.chkDesktop.TabIndex = 2
        Me.chkDesktop.Text = "デスクトップ"
        '
        'chkStartup
        '
        Me.chkStartup.AccessibleDescription = ""
        Me.chkStartup.AccessibleName = ""
        Me.chkStartup.Checked = True
        Me.chkStartup.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStartup.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkStartup.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkStartup.Location = New System.Drawing.Point(8, 24)
        Me.chkStartup.Name = "chkStartup"
        Me.chkStartup.Size = New System.Drawing.Size(192, 16)
        Me.chkStartup.TabIndex = 1
        Me.chkStartup.Text = "スタートアップ　（自動監視します）"
        '
        'chkSendTo
        '
        Me.chkSendTo.AccessibleDescription = ""
        Me.chkSendTo.AccessibleName = ""
        Me.chkSendTo.Checked = True
        Me.chkSendTo.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSendTo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkSendTo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkSendTo.Location = New System.Drawing.Point(8, 72)
        Me.chkSendTo.Name = "chkSendTo"
        Me.chkSendTo.Size = New System.Drawing.Size(328, 16)
        Me.chkSendTo.TabIndex = 3
        Me.chkSendTo.Text = "送るメニュー　 （ファイルを右クリックして暗号化できます）　"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(344, 16)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "AutoCryptoのショートカットを作成しますか？"
        '
        'Form1
        '
        Me.AcceptButton = Me.btnMakeDefault
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(376, 182)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnMakeShortcut)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ショートカット作成"
        Me.TopMost = True
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
