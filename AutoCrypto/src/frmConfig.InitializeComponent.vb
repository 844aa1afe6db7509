Option Strict Off
Option Explicit On
Imports System.IO
Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    '*****************************************************************************************
    '*  機能　：　フォームの初期化
    '*  内容　：　フォームコンポーネント生成
    '*****************************************************************************************
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfig))
        Me.fswWatcher = New System.IO.FileSystemWatcher
        Me.tbcConfig = New System.Windows.Forms.TabControl
        Me.tbpCryptAction = New System.Windows.Forms.TabPage
        Me.chkTimerWatch = New System.Windows.Forms.CheckBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.tbxDecryptFolder = New System.Windows.Forms.TextBox
        Me.btnDecryptFolderClear = New System.Windows.Forms.Button
        Me.btnDecryptFolder = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblFolderWatchStop = New System.Windows.Forms.Label
        Me.lblDriveWatchStop = New System.Windows.Forms.Label
        Me.btnDriveWatchStop = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me.chkPwdKey = New System.Windows.Forms.CheckBox
        Me.btnFolderClear = New System.Windows.Forms.Button
        Me.Label14 = New System.Windows.Forms.Label
        Me.btnDriveClear = New System.Windows.Forms.Button
        Me.btnWatchDrive = New System.Windows.Forms.Button
        Me.tbxWatchDrive = New System.Windows.Forms.TextBox
        Me.btnWatchFolder = New System.Windows.Forms.Button
        Me.tbxWatchFolder = New System.Windows.Forms.TextBox
        Me.btnWatchStart = New System.Windows.Forms.Button
        Me.btnWatchEnd = New System.Windows.Forms.Button
        Me.cbxTempUseKey = New System.Windows.Forms.ComboBox
        Me.lblUseKey = New System.Windows.Forms.Label
        Me.tbpBasicConfig = New System.Windows.Forms.TabPage
        Me.chkShowUncryptMsg = New System.Windows.Forms.CheckBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.chkHoldSourceDec = New System.Windows.Forms.CheckBox
        Me.chkHoldSourcePswdDec = New System.Windows.Forms.CheckBox
        Me.chkRetry = New System.Windows.Forms.CheckBox
        Me.chkHoldSourceTempKeyDec = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.chkWaitForExitProcess = New System.Windows.Forms.CheckBox
        Me.chkHoldSourceTempKeyEnc = New System.Windows.Forms.CheckBox
        Me.chkHoldSourcePswdEnc = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblCountAuthoErr = New System.Windows.Forms.Label
        Me.chkAuthoErrAllowance = New System.Windows.Forms.CheckBox
        Me.cbxAuthoTimeSpan = New System.Windows.Forms.ComboBox
        Me.lblAuthoTimeSpan = New System.Windows.Forms.Label
        Me.chkDecryptAutho = New System.Windows.Forms.CheckBox
        Me.chkEncryptAutho = New System.Windows.Forms.CheckBox
        Me.chkRequestNoPassword = New System.Windows.Forms.CheckBox
        Me.lblLastAuthoTime = New System.Windows.Forms.Label
        Me.tbpCryptoRule = New System.Windows.Forms.TabPage
        Me.Label11 = New System.Windows.Forms.Label
        Me.btnFileRefer = New System.Windows.Forms.Button
        Me.btnAutoCryptDelete = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.cbxDefaultKey = New System.Windows.Forms.ComboBox
        Me.lblDefaultKeyFile = New System.Windows.Forms.Label
        Me.cbxAutoCryptKey = New System.Windows.Forms.ComboBox
        Me.btnRegAutoCrypt = New System.Windows.Forms.Button
        Me.lstAutoCrypt = New System.Windows.Forms.ListView
        Me.CryptFile = New System.Windows.Forms.ColumnHeader
        Me.CryptKey = New System.Windows.Forms.ColumnHeader
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.tbxAutoCryptFile = New System.Windows.Forms.TextBox
        Me.tbpKey = New System.Windows.Forms.TabPage
        Me.btnEditPubKey = New System.Windows.Forms.Button
        Me.btnDeletePubKey = New System.Windows.Forms.Button
        Me.chkPubKeyFile = New System.Windows.Forms.CheckBox
        Me.chkRemakePubkey = New System.Windows.Forms.CheckBox
        Me.lstPubKeyList = New System.Windows.Forms.ListView
        Me.PubKey = New System.Windows.Forms.ColumnHeader
        Me.DetailInfo = New System.Windows.Forms.ColumnHeader
        Me.btnImportPubKey = New System.Windows.Forms.Button
        Me.btnExportPubKey = New System.Windows.Forms.Button
        Me.Label8 = New System.Windows.Forms.Label
        Me.btnShowPassword = New System.Windows.Forms.Button
        Me.btnDeleteKey = New System.Windows.Forms.Button
        Me.lstKeyList = New System.Windows.Forms.ListView
        Me.KeyFile = New System.Windows.Forms.ColumnHeader
        Me.CryptPassword = New System.Windows.Forms.ColumnHeader
        Me.btnImportKey = New System.Windows.Forms.Button
        Me.btnExportKey = New System.Windows.Forms.Button
        Me.Label9 = New System.Windows.Forms.Label
        Me.tbxKeyFileName = New System.Windows.Forms.TextBox
        Me.lblKeyFileName = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.chkAdvanced = New System.Windows.Forms.CheckBox
        Me.btnCreateKey = New System.Windows.Forms.Button
        Me.tbpUser = New System.Windows.Forms.TabPage
        Me.btnUserPassword = New System.Windows.Forms.Button
        Me.chkEscapeUserCheck = New System.Windows.Forms.CheckBox
        Me.lblUser = New System.Windows.Forms.Label
        Me.btnConfigBakUp = New System.Windows.Forms.Button
        Me.btnKeyBackUp = New System.Windows.Forms.Button
        Me.lblKeyRing = New System.Windows.Forms.Label
        Me.btnKeyRing = New System.Windows.Forms.Button
        Me.tbxKeyRing = New System.Windows.Forms.TextBox
        Me.tbxDecAppUser = New System.Windows.Forms.TextBox
        Me.tbxEncAppUser = New System.Windows.Forms.TextBox
        Me.lblConfigFolder = New System.Windows.Forms.Label
        Me.btnConfigFolder = New System.Windows.Forms.Button
        Me.tbxConfigFolder = New System.Windows.Forms.TextBox
        Me.btnConfigPassword = New System.Windows.Forms.Button
        Me.tbxAppUser = New System.Windows.Forms.TextBox
        Me.lblAppUser = New System.Windows.Forms.Label
        Me.lblUserFoler = New System.Windows.Forms.Label
        Me.tbxUserNameData = New System.Windows.Forms.TextBox
        Me.btnUserFolder = New System.Windows.Forms.Button
        Me.tbxUserFolder = New System.Windows.Forms.TextBox
        Me.odlgKeyFiles = New System.Windows.Forms.OpenFileDialog
        Me.fdlgWatchFolder = New System.Windows.Forms.FolderBrowserDialog
        Me.sdlgExportKey = New System.Windows.Forms.SaveFileDialog
        Me.odlgAutoCryptFile = New System.Windows.Forms.OpenFileDialog
        Me.mnuMain = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuHide = New System.Windows.Forms.MenuItem
        Me.mnuQuit = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.mnuLicense = New System.Windows.Forms.MenuItem
        Me.fswWatcherA = New System.IO.FileSystemWatcher
        Me.prsProcess = New System.Diagnostics.Process
        Me.tmrDriveWatch = New System.Windows.Forms.Timer(Me.components)
        Me.nicConfig = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ctmConfig = New System.Windows.Forms.ContextMenu
        Me.ctmShow = New System.Windows.Forms.MenuItem
        Me.ctmQuit = New System.Windows.Forms.MenuItem
        Me.btnUnlock = New System.Windows.Forms.Button
        Me.fswWatcherD = New System.IO.FileSystemWatcher
        CType(Me.fswWatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbcConfig.SuspendLayout()
        Me.tbpCryptAction.SuspendLayout()
        Me.tbpBasicConfig.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tbpCryptoRule.SuspendLayout()
        Me.tbpKey.SuspendLayout()
        Me.tbpUser.SuspendLayout()
        CType(Me.fswWatcherA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fswWatcherD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'fswWatcher
        '
        Me.fswWatcher.EnableRaisingEvents = True
        Me.fswWatcher.NotifyFilter = System.IO.NotifyFilters.LastWrite
        Me.fswWatcher.SynchronizingObject = Me
        '
        'tbcConfig
        '
        Me.tbcConfig.Controls.Add(Me.tbpCryptAction)
        Me.tbcConfig.Controls.Add(Me.tbpBasicConfig)
        Me.tbcConfig.Controls.Add(Me.tbpCryptoRule)
        Me.tbcConfig.Controls.Add(Me.tbpKey)
        Me.tbcConfig.Controls.Add(Me.tbpUser)
        Me.tbcConfig.Location = New System.Drawing.Point(8, 32)
        Me.tbcConfig.Name = "tbcConfig"
        Me.tbcConfig.SelectedIndex = 0
        Me.tbcConfig.Size = New System.Drawing.Size(336, 392)
        Me.tbcConfig.TabIndex = 22
        '
        'tbpCryptAction
        '
        Me.tbpCryptAction.Controls.Add(Me.chkTimerWatch)
        Me.tbpCryptAction.Controls.Add(Me.Label10)
        Me.tbpCryptAction.Controls.Add(Me.tbxDecryptFolder)
        Me.tbpCryptAction.Controls.Add(Me.btnDecryptFolderClear)
        Me.tbpCryptAction.Controls.Add(Me.btnDecryptFolder)
        Me.tbpCryptAction.Controls.Add(Me.Label5)
        Me.tbpCryptAction.Controls.Add(Me.lblFolderWatchStop)
        Me.tbpCryptAction.Controls.Add(Me.lblDriveWatchStop)
        Me.tbpCryptAction.Controls.Add(Me.btnDriveWatchStop)
        Me.tbpCryptAction.Controls.Add(Me.Label6)
        Me.tbpCryptAction.Controls.Add(Me.chkPwdKey)
        Me.tbpCryptAction.Controls.Add(Me.btnFolderClear)
        Me.tbpCryptAction.Controls.Add(Me.Label14)
        Me.tbpCryptAction.Controls.Add(Me.btnDriveClear)
        Me.tbpCryptAction.Controls.Add(Me.btnWatchDrive)
        Me.tbpCryptAction.Controls.Add(Me.tbxWatchDrive)
        Me.tbpCryptAction.Controls.Add(Me.btnWatchFolder)
        Me.tbpCryptAction.Controls.Add(Me.tbxWatchFolder)
        Me.tbpCryptAction.Controls.Add(Me.btnWatchStart)
        Me.tbpCryptAction.Controls.Add(Me.btnWatchEnd)
        Me.tbpCryptAction.Controls.Add(Me.cbxTempUseKey)
        Me.tbpCryptAction.Controls.Add(Me.lblUseKey)
        Me.tbpCryptAction.Location = New System.Drawing.Point(4, 21)
        Me.tbpCryptAction.Name = "tbpCryptAction"
        Me.tbpCryptAction.Size = New System.Drawing.Size(328, 367)
        Me.tbpCryptAction.TabIndex = 3
        Me.tbpCryptAction.Text = "特定処理"
        Me.tbpCryptAction.ToolTipText = "監視と鍵指定"
        '
        'chkTimerWatch
        '
        Me.chkTimerWatch.AccessibleDescription = ""
        Me.chkTimerWatch.AccessibleName = ""
        Me.chkTimerWatch.ForeColor = System.Drawing.Color.Black
        Me.chkTimerWatch.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkTimerWatch.Location = New System.Drawing.Point(144, 304)
        Me.chkTimerWatch.Name = "chkTimerWatch"
        Me.chkTimerWatch.Size = New System.Drawing.Size(104, 24)
        Me.chkTimerWatch.TabIndex = 81
        Me.chkTimerWatch.Text = "タイマーで監視"
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.White
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.Black
        Me.Label10.Location = New System.Drawing.Point(16, 112)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(296, 16)
        Me.Label10.TabIndex = 80
        Me.Label10.Text = "暗号化"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tbxDecryptFolder
        '
        Me.tbxDecryptFolder.BackColor = System.Drawing.SystemColors.Control
        Me.tbxDecryptFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbxDecryptFolder.Location = New System.Drawing.Point(16, 328)
        Me.tbxDecryptFolder.Multiline = True
        Me.tbxDecryptFolder.Name = "tbxDecryptFolder"
        Me.tbxDecryptFolder.ReadOnly = True
        Me.tbxDecryptFolder.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbxDecryptFolder.Size = New System.Drawing.Size(296, 30)
        Me.tbxDecryptFolder.TabIndex = 79
        Me.tbxDecryptFolder.TabStop = False
        '
        'btnDecryptFolderClear
        '
        Me.btnDecryptFolderClear.Location = New System.Drawing.Point(248, 304)
        Me.btnDecryptFolderClear.Name = "btnDecryptFolderClear"
        Me.btnDecryptFolderClear.Size = New System.Drawing.Size(64, 22)
        Me.btnDecryptFolderClear.TabIndex = 78
        Me.btnDecryptFolderClear.Text = "取消(&F)"
        '
        'btnDecryptFolder
        '
        Me.btnDecryptFolder.Location = New System.Drawing.Point(16, 304)
        Me.btnDecryptFolder.Name = "btnDecryptFolder"
        Me.btnDecryptFolder.Size = New System.Drawing.Size(112, 22)
        Me.btnDecryptFolder.TabIndex = 77
        Me.btnDecryptFolder.Text = "復号化フォルダ(&D)"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Black
        Me.Label5.Location = New System.Drawing.Point(16, 288)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(296, 16)
        Me.Label5.TabIndex = 76
        Me.Label5.Text = "復号化"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFolderWatchStop
        '
        Me.lblFolderWatchStop.ForeColor = System.Drawing.Color.Red
        Me.lblFolderWatchStop.Location = New System.Drawing.Point(24, 184)
        Me.lblFolderWatchStop.Name = "lblFolderWatchStop"
        Me.lblFolderWatchStop.Size = New System.Drawing.Size(288, 14)
        Me.lblFolderWatchStop.TabIndex = 75
        Me.lblFolderWatchStop.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDriveWatchStop
        '
        Me.lblDriveWatchStop.ForeColor = System.Drawing.Color.Red
        Me.lblDriveWatchStop.Location = New System.Drawing.Point(24, 264)
        Me.lblDriveWatchStop.Name = "lblDriveWatchStop"
        Me.lblDriveWatchStop.Size = New System.Drawing.Size(288, 14)
        Me.lblDriveWatchStop.TabIndex = 74
        Me.lblDriveWatchStop.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnDriveWatchStop
        '
        Me.btnDriveWatchStop.Enabled = False
        Me.btnDriveWatchStop.Location = New System.Drawing.Point(128, 208)
        Me.btnDriveWatchStop.Name = "btnDriveWatchStop"
        Me.btnDriveWatchStop.Size = New System.Drawing.Size(120, 22)
        Me.btnDriveWatchStop.TabIndex = 11
        Me.btnDriveWatchStop.Text = "ドライブ監視中断(&S)"
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Black
        Me.Label6.Location = New System.Drawing.Point(8, 8)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(312, 16)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "鍵指定（ファイルをこの画面にドロップした時に使用する鍵です)"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkPwdKey
        '
        Me.chkPwdKey.AccessibleDescription = ""
        Me.chkPwdKey.AccessibleName = ""
        Me.chkPwdKey.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkPwdKey.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkPwdKey.Location = New System.Drawing.Point(216, 24)
        Me.chkPwdKey.Name = "chkPwdKey"
        Me.chkPwdKey.Size = New System.Drawing.Size(104, 32)
        Me.chkPwdKey.TabIndex = 2
        Me.chkPwdKey.Text = "パスワードだけで暗号化/復号化"
        '
        'btnFolderClear
        '
        Me.btnFolderClear.Location = New System.Drawing.Point(248, 128)
        Me.btnFolderClear.Name = "btnFolderClear"
        Me.btnFolderClear.Size = New System.Drawing.Size(64, 22)
        Me.btnFolderClear.TabIndex = 8
        Me.btnFolderClear.Text = "取消(&C)"
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label14.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label14.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label14.ForeColor = System.Drawing.Color.Black
        Me.Label14.Location = New System.Drawing.Point(8, 64)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(312, 16)
        Me.Label14.TabIndex = 4
        Me.Label14.Text = "フォルダ監視"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnDriveClear
        '
        Me.btnDriveClear.Location = New System.Drawing.Point(248, 208)
        Me.btnDriveClear.Name = "btnDriveClear"
        Me.btnDriveClear.Size = New System.Drawing.Size(64, 22)
        Me.btnDriveClear.TabIndex = 12
        Me.btnDriveClear.Text = "取消(&B)"
        '
        'btnWatchDrive
        '
        Me.btnWatchDrive.Location = New System.Drawing.Point(16, 208)
        Me.btnWatchDrive.Name = "btnWatchDrive"
        Me.btnWatchDrive.Size = New System.Drawing.Size(112, 22)
        Me.btnWatchDrive.TabIndex = 10
        Me.btnWatchDrive.Text = "暗号化ドライブ(&A)"
        '
        'tbxWatchDrive
        '
        Me.tbxWatchDrive.BackColor = System.Drawing.SystemColors.Control
        Me.tbxWatchDrive.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbxWatchDrive.Location = New System.Drawing.Point(16, 232)
        Me.tbxWatchDrive.Multiline = True
        Me.tbxWatchDrive.Name = "tbxWatchDrive"
        Me.tbxWatchDrive.ReadOnly = True
        Me.tbxWatchDrive.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbxWatchDrive.Size = New System.Drawing.Size(296, 30)
        Me.tbxWatchDrive.TabIndex = 13
        Me.tbxWatchDrive.TabStop = False
        '
        'btnWatchFolder
        '
        Me.btnWatchFolder.Location = New System.Drawing.Point(16, 128)
        Me.btnWatchFolder.Name = "btnWatchFolder"
        Me.btnWatchFolder.Size = New System.Drawing.Size(112, 22)
        Me.btnWatchFolder.TabIndex = 7
        Me.btnWatchFolder.Text = "暗号化フォルダ(&E)"
        '
        'tbxWatchFolder
        '
        Me.tbxWatchFolder.BackColor = System.Drawing.SystemColors.Control
        Me.tbxWatchFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbxWatchFolder.Location = New System.Drawing.Point(16, 152)
        Me.tbxWatchFolder.Multiline = True
        Me.tbxWatchFolder.Name = "tbxWatchFolder"
        Me.tbxWatchFolder.ReadOnly = True
        Me.tbxWatchFolder.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbxWatchFolder.Size = New System.Drawing.Size(296, 30)
        Me.tbxWatchFolder.TabIndex = 9
        Me.tbxWatchFolder.TabStop = False
        '
        'btnWatchStart
        '
        Me.btnWatchStart.Location = New System.Drawing.Point(8, 80)
        Me.btnWatchStart.Name = "btnWatchStart"
        Me.btnWatchStart.Size = New System.Drawing.Size(152, 22)
        Me.btnWatchStart.TabIndex = 5
        Me.btnWatchStart.Text = "監視開始(&W)"
        '
        'btnWatchEnd
        '
        Me.btnWatchEnd.Enabled = False
        Me.btnWatchEnd.Location = New System.Drawing.Point(168, 80)
        Me.btnWatchEnd.Name = "btnWatchEnd"
        Me.btnWatchEnd.Size = New System.Drawing.Size(152, 22)
        Me.btnWatchEnd.TabIndex = 6
        Me.btnWatchEnd.Text = "監視解除(&N)"
        '
        'cbxTempUseKey
        '
        Me.cbxTempUseKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTempUseKey.Location = New System.Drawing.Point(72, 32)
        Me.cbxTempUseKey.Name = "cbxTempUseKey"
        Me.cbxTempUseKey.Size = New System.Drawing.Size(120, 20)
        Me.cbxTempUseKey.TabIndex = 1
        '
        'lblUseKey
        '
        Me.lblUseKey.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblUseKey.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblUseKey.Location = New System.Drawing.Point(8, 32)
        Me.lblUseKey.Name = "lblUseKey"
        Me.lblUseKey.Size = New System.Drawing.Size(64, 16)
        Me.lblUseKey.TabIndex = 0
        Me.lblUseKey.Text = "指定する鍵"
        Me.lblUseKey.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tbpBasicConfig
        '
        Me.tbpBasicConfig.Controls.Add(Me.chkShowUncryptMsg)
        Me.tbpBasicConfig.Controls.Add(Me.GroupBox3)
        Me.tbpBasicConfig.Controls.Add(Me.GroupBox2)
        Me.tbpBasicConfig.Controls.Add(Me.GroupBox1)
        Me.tbpBasicConfig.Controls.Add(Me.lblLastAuthoTime)
        Me.tbpBasicConfig.Location = New System.Drawing.Point(4, 21)
        Me.tbpBasicConfig.Name = "tbpBasicConfig"
        Me.tbpBasicConfig.Size = New System.Drawing.Size(328, 367)
        Me.tbpBasicConfig.TabIndex = 2
        Me.tbpBasicConfig.Text = "基本設定"
        Me.tbpBasicConfig.ToolTipText = "基本動作の設定"
        Me.tbpBasicConfig.Visible = False
        '
        'chkShowUncryptMsg
        '
        Me.chkShowUncryptMsg.AccessibleDescription = ""
        Me.chkShowUncryptMsg.AccessibleName = ""
        Me.chkShowUncryptMsg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkShowUncryptMsg.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkShowUncryptMsg.Location = New System.Drawing.Point(16, 328)
        Me.chkShowUncryptMsg.Name = "chkShowUncryptMsg"
        Me.chkShowUncryptMsg.Size = New System.Drawing.Size(296, 16)
        Me.chkShowUncryptMsg.TabIndex = 50
        Me.chkShowUncryptMsg.Text = "処理できない時はメッセージを表示する"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chkHoldSourceDec)
        Me.GroupBox3.Controls.Add(Me.chkHoldSourcePswdDec)
        Me.GroupBox3.Controls.Add(Me.chkRetry)
        Me.GroupBox3.Controls.Add(Me.chkHoldSourceTempKeyDec)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 208)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(312, 112)
        Me.GroupBox3.TabIndex = 33
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "復号化動作"
        '
        'chkHoldSourceDec
        '
        Me.chkHoldSourceDec.AccessibleDescription = ""
        Me.chkHoldSourceDec.AccessibleName = ""
        Me.chkHoldSourceDec.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkHoldSourceDec.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkHoldSourceDec.Location = New System.Drawing.Point(8, 16)
        Me.chkHoldSourceDec.Name = "chkHoldSourceDec"
        Me.chkHoldSourceDec.Size = New System.Drawing.Size(296, 16)
        Me.chkHoldSourceDec.TabIndex = 34
        Me.chkHoldSourceDec.Text = "復号化する時は元のファイルを残す"
        '
        'chkHoldSourcePswdDec
        '
        Me.chkHoldSourcePswdDec.AccessibleDescription = ""
        Me.chkHoldSourcePswdDec.AccessibleName = ""
        Me.chkHoldSourcePswdDec.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkHoldSourcePswdDec.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkHoldSourcePswdDec.Location = New System.Drawing.Point(32, 64)
        Me.chkHoldSourcePswdDec.Name = "chkHoldSourcePswdDec"
        Me.chkHoldSourcePswdDec.Size = New System.Drawing.Size(272, 16)
        Me.chkHoldSourcePswdDec.TabIndex = 36
        Me.chkHoldSourcePswdDec.Text = "パスワードだけで復号化する時は元のファイルを残す"
        '
        'chkRetry
        '
        Me.chkRetry.AccessibleDescription = ""
        Me.chkRetry.AccessibleName = ""
        Me.chkRetry.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkRetry.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkRetry.Location = New System.Drawing.Point(8, 88)
        Me.chkRetry.Name = "chkRetry"
        Me.chkRetry.Size = New System.Drawing.Size(296, 16)
        Me.chkRetry.TabIndex = 37
        Me.chkRetry.Text = "復号化できない時は別の鍵で再試行する"
        '
        'chkHoldSourceTempKeyDec
        '
        Me.chkHoldSourceTempKeyDec.AccessibleDescription = ""
        Me.chkHoldSourceTempKeyDec.AccessibleName = ""
        Me.chkHoldSourceTempKeyDec.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkHoldSourceTempKeyDec.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkHoldSourceTempKeyDec.Location = New System.Drawing.Point(32, 40)
        Me.chkHoldSourceTempKeyDec.Name = "chkHoldSourceTempKeyDec"
        Me.chkHoldSourceTempKeyDec.Size = New System.Drawing.Size(272, 16)
        Me.chkHoldSourceTempKeyDec.TabIndex = 35
        Me.chkHoldSourceTempKeyDec.Text = "鍵を指定して復号化する時は元のファイルを残す"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkWaitForExitProcess)
        Me.GroupBox2.Controls.Add(Me.chkHoldSourceTempKeyEnc)
        Me.GroupBox2.Controls.Add(Me.chkHoldSourcePswdEnc)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 120)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(312, 72)
        Me.GroupBox2.TabIndex = 20
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "暗号化動作"
        '
        'chkWaitForExitProcess
        '
        Me.chkWaitForExitProcess.AccessibleDescription = ""
        Me.chkWaitForExitProcess.AccessibleName = ""
        Me.chkWaitForExitProcess.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkWaitForExitProcess.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkWaitForExitProcess.Location = New System.Drawing.Point(8, 56)
        Me.chkWaitForExitProcess.Name = "chkWaitForExitProcess"
        Me.chkWaitForExitProcess.Size = New System.Drawing.Size(184, 16)
        Me.chkWaitForExitProcess.TabIndex = 21
        Me.chkWaitForExitProcess.Text = "ファイルを閉じる時に暗号化する"
        Me.chkWaitForExitProcess.Visible = False
        '
        'chkHoldSourceTempKeyEnc
        '
        Me.chkHoldSourceTempKeyEnc.AccessibleDescription = ""
        Me.chkHoldSourceTempKeyEnc.AccessibleName = ""
        Me.chkHoldSourceTempKeyEnc.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkHoldSourceTempKeyEnc.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkHoldSourceTempKeyEnc.Location = New System.Drawing.Point(8, 16)
        Me.chkHoldSourceTempKeyEnc.Name = "chkHoldSourceTempKeyEnc"
        Me.chkHoldSourceTempKeyEnc.Size = New System.Drawing.Size(296, 16)
        Me.chkHoldSourceTempKeyEnc.TabIndex = 22
        Me.chkHoldSourceTempKeyEnc.Text = "鍵を指定して暗号化する時は元のファイルを残す"
        '
        'chkHoldSourcePswdEnc
        '
        Me.chkHoldSourcePswdEnc.AccessibleDescription = ""
        Me.chkHoldSourcePswdEnc.AccessibleName = ""
        Me.chkHoldSourcePswdEnc.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkHoldSourcePswdEnc.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkHoldSourcePswdEnc.Location = New System.Drawing.Point(8, 40)
        Me.chkHoldSourcePswdEnc.Name = "chkHoldSourcePswdEnc"
        Me.chkHoldSourcePswdEnc.Size = New System.Drawing.Size(296, 16)
        Me.chkHoldSourcePswdEnc.TabIndex = 23
        Me.chkHoldSourcePswdEnc.Text = "パスワードだけで暗号化する時は元のファイルを残す"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblCountAuthoErr)
        Me.GroupBox1.Controls.Add(Me.chkAuthoErrAllowance)
        Me.GroupBox1.Controls.Add(Me.cbxAuthoTimeSpan)
        Me.GroupBox1.Controls.Add(Me.lblAuthoTimeSpan)
        Me.GroupBox1.Controls.Add(Me.chkDecryptAutho)
        Me.GroupBox1.Controls.Add(Me.chkEncryptAutho)
        Me.GroupBox1.Controls.Add(Me.chkRequestNoPassword)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(312, 96)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "認証"
        '
        'lblCountAuthoErr
        '
        Me.lblCountAuthoErr.ForeColor = System.Drawing.Color.Red
        Me.lblCountAuthoErr.Location = New System.Drawing.Point(272, 40)
        Me.lblCountAuthoErr.Name = "lblCountAuthoErr"
        Me.lblCountAuthoErr.Size = New System.Drawing.Size(32, 16)
        Me.lblCountAuthoErr.TabIndex = 9
        Me.lblCountAuthoErr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCountAuthoErr.Visible = False
        '
        'chkAuthoErrAllowance
        '
        Me.chkAuthoErrAllowance.AccessibleDescription = ""
        Me.chkAuthoErrAllowance.AccessibleName = ""
        Me.chkAuthoErrAllowance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkAuthoErrAllowance.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkAuthoErrAllowance.Location = New System.Drawing.Point(184, 40)
        Me.chkAuthoErrAllowance.Name = "chkAuthoErrAllowance"
        Me.chkAuthoErrAllowance.Size = New System.Drawing.Size(80, 16)
        Me.chkAuthoErrAllowance.TabIndex = 8
        Me.chkAuthoErrAllowance.Text = "ユーザー認証を連続10回失敗したら設定をリセットする"
        Me.chkAuthoErrAllowance.Visible = False
        '
        'cbxAuthoTimeSpan
        '
        Me.cbxAuthoTimeSpan.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxAuthoTimeSpan.ItemHeight = 12
        Me.cbxAuthoTimeSpan.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9"})
        Me.cbxAuthoTimeSpan.Location = New System.Drawing.Point(171, 64)
        Me.cbxAuthoTimeSpan.MaxDropDownItems = 10
        Me.cbxAuthoTimeSpan.MaxLength = 1
        Me.cbxAuthoTimeSpan.Name = "cbxAuthoTimeSpan"
        Me.cbxAuthoTimeSpan.Size = New System.Drawing.Size(40, 20)
        Me.cbxAuthoTimeSpan.TabIndex = 7
        '
        'lblAuthoTimeSpan
        '
        Me.lblAuthoTimeSpan.AccessibleDescription = ""
        Me.lblAuthoTimeSpan.AccessibleName = ""
        Me.lblAuthoTimeSpan.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblAuthoTimeSpan.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblAuthoTimeSpan.Location = New System.Drawing.Point(140, 64)
        Me.lblAuthoTimeSpan.Name = "lblAuthoTimeSpan"
        Me.lblAuthoTimeSpan.Size = New System.Drawing.Size(166, 16)
        Me.lblAuthoTimeSpan.TabIndex = 69
        Me.lblAuthoTimeSpan.Text = "ただし　　　　　時間毎に認証する"
        Me.lblAuthoTimeSpan.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkDecryptAutho
        '
        Me.chkDecryptAutho.AccessibleDescription = ""
        Me.chkDecryptAutho.AccessibleName = ""
        Me.chkDecryptAutho.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkDecryptAutho.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkDecryptAutho.Location = New System.Drawing.Point(8, 40)
        Me.chkDecryptAutho.Name = "chkDecryptAutho"
        Me.chkDecryptAutho.Size = New System.Drawing.Size(168, 16)
        Me.chkDecryptAutho.TabIndex = 5
        Me.chkDecryptAutho.Text = "復号化する時は認証する"
        '
        'chkEncryptAutho
        '
        Me.chkEncryptAutho.AccessibleDescription = ""
        Me.chkEncryptAutho.AccessibleName = ""
        Me.chkEncryptAutho.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkEncryptAutho.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkEncryptAutho.Location = New System.Drawing.Point(8, 16)
        Me.chkEncryptAutho.Name = "chkEncryptAutho"
        Me.chkEncryptAutho.Size = New System.Drawing.Size(296, 16)
        Me.chkEncryptAutho.TabIndex = 4
        Me.chkEncryptAutho.Text = "暗号化する時は認証する (監視中のフォルダでは不要）"
        '
        'chkRequestNoPassword
        '
        Me.chkRequestNoPassword.AccessibleDescription = ""
        Me.chkRequestNoPassword.AccessibleName = ""
        Me.chkRequestNoPassword.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkRequestNoPassword.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkRequestNoPassword.Location = New System.Drawing.Point(8, 64)
        Me.chkRequestNoPassword.Name = "chkRequestNoPassword"
        Me.chkRequestNoPassword.Size = New System.Drawing.Size(136, 16)
        Me.chkRequestNoPassword.TabIndex = 6
        Me.chkRequestNoPassword.Text = "監視中は認証を省略"
        '
        'lblLastAuthoTime
        '
        Me.lblLastAuthoTime.ForeColor = System.Drawing.Color.Blue
        Me.lblLastAuthoTime.Location = New System.Drawing.Point(288, 8)
        Me.lblLastAuthoTime.Name = "lblLastAuthoTime"
        Me.lblLastAuthoTime.Size = New System.Drawing.Size(24, 23)
        Me.lblLastAuthoTime.TabIndex = 68
        Me.lblLastAuthoTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblLastAuthoTime.Visible = False
        '
        'tbpCryptoRule
        '
        Me.tbpCryptoRule.Controls.Add(Me.Label11)
        Me.tbpCryptoRule.Controls.Add(Me.btnFileRefer)
        Me.tbpCryptoRule.Controls.Add(Me.btnAutoCryptDelete)
        Me.tbpCryptoRule.Controls.Add(Me.Label1)
        Me.tbpCryptoRule.Controls.Add(Me.Label4)
        Me.tbpCryptoRule.Controls.Add(Me.cbxDefaultKey)
        Me.tbpCryptoRule.Controls.Add(Me.lblDefaultKeyFile)
        Me.tbpCryptoRule.Controls.Add(Me.cbxAutoCryptKey)
        Me.tbpCryptoRule.Controls.Add(Me.btnRegAutoCrypt)
        Me.tbpCryptoRule.Controls.Add(Me.lstAutoCrypt)
        Me.tbpCryptoRule.Controls.Add(Me.Label3)
        Me.tbpCryptoRule.Controls.Add(Me.Label2)
        Me.tbpCryptoRule.Controls.Add(Me.tbxAutoCryptFile)
        Me.tbpCryptoRule.Location = New System.Drawing.Point(4, 21)
        Me.tbpCryptoRule.Name = "tbpCryptoRule"
        Me.tbpCryptoRule.Size = New System.Drawing.Size(328, 367)
        Me.tbpCryptoRule.TabIndex = 0
        Me.tbpCryptoRule.Text = "自動処理"
        Me.tbpCryptoRule.ToolTipText = "鍵自動選択の設定"
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label11.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.Black
        Me.Label11.Location = New System.Drawing.Point(8, 8)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(312, 16)
        Me.Label11.TabIndex = 12
        Me.Label11.Text = "通常使用する鍵"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnFileRefer
        '
        Me.btnFileRefer.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnFileRefer.Location = New System.Drawing.Point(224, 112)
        Me.btnFileRefer.Name = "btnFileRefer"
        Me.btnFileRefer.Size = New System.Drawing.Size(96, 24)
        Me.btnFileRefer.TabIndex = 18
        Me.btnFileRefer.Text = "ファイル参照(&S)"
        '
        'btnAutoCryptDelete
        '
        Me.btnAutoCryptDelete.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnAutoCryptDelete.Location = New System.Drawing.Point(8, 328)
        Me.btnAutoCryptDelete.Name = "btnAutoCryptDelete"
        Me.btnAutoCryptDelete.Size = New System.Drawing.Size(88, 22)
        Me.btnAutoCryptDelete.TabIndex = 23
        Me.btnAutoCryptDelete.Text = "登録削除(&D)"
        '
        'Label1
        '
        Me.Label1.AccessibleDescription = "Label with text ""Password"""
        Me.Label1.AccessibleName = "Password label"
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(8, 88)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(312, 16)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "ファイル別自動処理登録"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(8, 168)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(312, 16)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "自動処理リスト"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cbxDefaultKey
        '
        Me.cbxDefaultKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxDefaultKey.Location = New System.Drawing.Point(104, 32)
        Me.cbxDefaultKey.Name = "cbxDefaultKey"
        Me.cbxDefaultKey.Size = New System.Drawing.Size(120, 20)
        Me.cbxDefaultKey.TabIndex = 14
        '
        'lblDefaultKeyFile
        '
        Me.lblDefaultKeyFile.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblDefaultKeyFile.Location = New System.Drawing.Point(16, 32)
        Me.lblDefaultKeyFile.Name = "lblDefaultKeyFile"
        Me.lblDefaultKeyFile.Size = New System.Drawing.Size(88, 16)
        Me.lblDefaultKeyFile.TabIndex = 13
        Me.lblDefaultKeyFile.Text = "通常使用する鍵"
        Me.lblDefaultKeyFile.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cbxAutoCryptKey
        '
        Me.cbxAutoCryptKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxAutoCryptKey.Location = New System.Drawing.Point(104, 136)
        Me.cbxAutoCryptKey.Name = "cbxAutoCryptKey"
        Me.cbxAutoCryptKey.Size = New System.Drawing.Size(120, 20)
        Me.cbxAutoCryptKey.TabIndex = 20
        '
        'btnRegAutoCrypt
        '
        Me.btnRegAutoCrypt.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnRegAutoCrypt.Location = New System.Drawing.Point(224, 136)
        Me.btnRegAutoCrypt.Name = "btnRegAutoCrypt"
        Me.btnRegAutoCrypt.Size = New System.Drawing.Size(96, 24)
        Me.btnRegAutoCrypt.TabIndex = 21
        Me.btnRegAutoCrypt.Text = "登録(&R)"
        '
        'lstAutoCrypt
        '
        Me.lstAutoCrypt.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CryptFile, Me.CryptKey})
        Me.lstAutoCrypt.Location = New System.Drawing.Point(104, 192)
        Me.lstAutoCrypt.Name = "lstAutoCrypt"
        Me.lstAutoCrypt.Size = New System.Drawing.Size(216, 160)
        Me.lstAutoCrypt.TabIndex = 24
        Me.lstAutoCrypt.UseCompatibleStateImageBehavior = False
        Me.lstAutoCrypt.View = System.Windows.Forms.View.Details
        '
        'CryptFile
        '
        Me.CryptFile.Text = "ファイル名"
        Me.CryptFile.Width = 110
        '
        'CryptKey
        '
        Me.CryptKey.Text = "鍵"
        Me.CryptKey.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.CryptKey.Width = 88
        '
        'Label3
        '
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(24, 136)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 16)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "使用する鍵"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(24, 112)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 16)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "処理ファイル名"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbxAutoCryptFile
        '
        Me.tbxAutoCryptFile.Location = New System.Drawing.Point(104, 112)
        Me.tbxAutoCryptFile.Multiline = True
        Me.tbxAutoCryptFile.Name = "tbxAutoCryptFile"
        Me.tbxAutoCryptFile.Size = New System.Drawing.Size(120, 20)
        Me.tbxAutoCryptFile.TabIndex = 17
        '
        'tbpKey
        '
        Me.tbpKey.Controls.Add(Me.btnEditPubKey)
        Me.tbpKey.Controls.Add(Me.btnDeletePubKey)
        Me.tbpKey.Controls.Add(Me.chkPubKeyFile)
        Me.tbpKey.Controls.Add(Me.chkRemakePubkey)
        Me.tbpKey.Controls.Add(Me.lstPubKeyList)
        Me.tbpKey.Controls.Add(Me.btnImportPubKey)
        Me.tbpKey.Controls.Add(Me.btnExportPubKey)
        Me.tbpKey.Controls.Add(Me.Label8)
        Me.tbpKey.Controls.Add(Me.btnShowPassword)
        Me.tbpKey.Controls.Add(Me.btnDeleteKey)
        Me.tbpKey.Controls.Add(Me.lstKeyList)
        Me.tbpKey.Controls.Add(Me.btnImportKey)
        Me.tbpKey.Controls.Add(Me.btnExportKey)
        Me.tbpKey.Controls.Add(Me.Label9)
        Me.tbpKey.Controls.Add(Me.tbxKeyFileName)
        Me.tbpKey.Controls.Add(Me.lblKeyFileName)
        Me.tbpKey.Controls.Add(Me.Label7)
        Me.tbpKey.Controls.Add(Me.chkAdvanced)
        Me.tbpKey.Controls.Add(Me.btnCreateKey)
        Me.tbpKey.Location = New System.Drawing.Point(4, 21)
        Me.tbpKey.Name = "tbpKey"
        Me.tbpKey.Size = New System.Drawing.Size(328, 367)
        Me.tbpKey.TabIndex = 1
        Me.tbpKey.Text = "鍵の管理"
        Me.tbpKey.ToolTipText = "鍵作成と交換"
        Me.tbpKey.Visible = False
        '
        'btnEditPubKey
        '
        Me.btnEditPubKey.AccessibleDescription = ""
        Me.btnEditPubKey.AccessibleName = ""
        Me.btnEditPubKey.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnEditPubKey.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnEditPubKey.Location = New System.Drawing.Point(8, 304)
        Me.btnEditPubKey.Name = "btnEditPubKey"
        Me.btnEditPubKey.Size = New System.Drawing.Size(112, 22)
        Me.btnEditPubKey.TabIndex = 46
        Me.btnEditPubKey.Text = "変更(&H)"
        '
        'btnDeletePubKey
        '
        Me.btnDeletePubKey.AccessibleDescription = ""
        Me.btnDeletePubKey.AccessibleName = ""
        Me.btnDeletePubKey.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnDeletePubKey.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnDeletePubKey.Location = New System.Drawing.Point(8, 328)
        Me.btnDeletePubKey.Name = "btnDeletePubKey"
        Me.btnDeletePubKey.Size = New System.Drawing.Size(112, 22)
        Me.btnDeletePubKey.TabIndex = 47
        Me.btnDeletePubKey.Text = "削除(&D)"
        '
        'chkPubKeyFile
        '
        Me.chkPubKeyFile.AccessibleDescription = "CheckBox with text ""Advanced"""
        Me.chkPubKeyFile.AccessibleName = "Advanced"
        Me.chkPubKeyFile.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkPubKeyFile.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkPubKeyFile.Location = New System.Drawing.Point(8, 236)
        Me.chkPubKeyFile.Name = "chkPubKeyFile"
        Me.chkPubKeyFile.Size = New System.Drawing.Size(120, 16)
        Me.chkPubKeyFile.TabIndex = 44
        Me.chkPubKeyFile.Text = "ファイルで実行する"
        '
        'chkRemakePubkey
        '
        Me.chkRemakePubkey.AccessibleDescription = "CheckBox with text ""Advanced"""
        Me.chkRemakePubkey.AccessibleName = "Advanced"
        Me.chkRemakePubkey.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkRemakePubkey.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkRemakePubkey.Location = New System.Drawing.Point(8, 48)
        Me.chkRemakePubkey.Name = "chkRemakePubkey"
        Me.chkRemakePubkey.Size = New System.Drawing.Size(112, 32)
        Me.chkRemakePubkey.TabIndex = 70
        Me.chkRemakePubkey.Text = "公開鍵を再作成"
        '
        'lstPubKeyList
        '
        Me.lstPubKeyList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.PubKey, Me.DetailInfo})
        Me.lstPubKeyList.Location = New System.Drawing.Point(128, 240)
        Me.lstPubKeyList.MultiSelect = False
        Me.lstPubKeyList.Name = "lstPubKeyList"
        Me.lstPubKeyList.Size = New System.Drawing.Size(192, 112)
        Me.lstPubKeyList.TabIndex = 48
        Me.lstPubKeyList.UseCompatibleStateImageBehavior = False
        Me.lstPubKeyList.View = System.Windows.Forms.View.Details
        '
        'PubKey
        '
        Me.PubKey.Text = "鍵"
        Me.PubKey.Width = 92
        '
        'DetailInfo
        '
        Me.DetailInfo.Text = "詳細"
        Me.DetailInfo.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.DetailInfo.Width = 92
        '
        'btnImportPubKey
        '
        Me.btnImportPubKey.AccessibleDescription = ""
        Me.btnImportPubKey.AccessibleName = ""
        Me.btnImportPubKey.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnImportPubKey.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnImportPubKey.Location = New System.Drawing.Point(8, 256)
        Me.btnImportPubKey.Name = "btnImportPubKey"
        Me.btnImportPubKey.Size = New System.Drawing.Size(112, 22)
        Me.btnImportPubKey.TabIndex = 45
        Me.btnImportPubKey.Text = "インポート(&J)"
        '
        'btnExportPubKey
        '
        Me.btnExportPubKey.AccessibleDescription = ""
        Me.btnExportPubKey.AccessibleName = ""
        Me.btnExportPubKey.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnExportPubKey.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnExportPubKey.Location = New System.Drawing.Point(8, 280)
        Me.btnExportPubKey.Name = "btnExportPubKey"
        Me.btnExportPubKey.Size = New System.Drawing.Size(112, 22)
        Me.btnExportPubKey.TabIndex = 46
        Me.btnExportPubKey.Text = "エクスポート(&F)"
        '
        'Label8
        '
        Me.Label8.AccessibleDescription = "Label with text ""Password"""
        Me.Label8.AccessibleName = "Password label"
        Me.Label8.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.Black
        Me.Label8.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label8.Location = New System.Drawing.Point(8, 216)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(312, 16)
        Me.Label8.TabIndex = 43
        Me.Label8.Text = "公開鍵"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnShowPassword
        '
        Me.btnShowPassword.AccessibleDescription = ""
        Me.btnShowPassword.AccessibleName = ""
        Me.btnShowPassword.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnShowPassword.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnShowPassword.Location = New System.Drawing.Point(8, 160)
        Me.btnShowPassword.Name = "btnShowPassword"
        Me.btnShowPassword.Size = New System.Drawing.Size(112, 22)
        Me.btnShowPassword.TabIndex = 40
        Me.btnShowPassword.Text = "パスワード表示(&P)"
        '
        'btnDeleteKey
        '
        Me.btnDeleteKey.AccessibleDescription = ""
        Me.btnDeleteKey.AccessibleName = ""
        Me.btnDeleteKey.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnDeleteKey.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnDeleteKey.Location = New System.Drawing.Point(8, 184)
        Me.btnDeleteKey.Name = "btnDeleteKey"
        Me.btnDeleteKey.Size = New System.Drawing.Size(112, 22)
        Me.btnDeleteKey.TabIndex = 41
        Me.btnDeleteKey.Text = "登録解除(&R)"
        '
        'lstKeyList
        '
        Me.lstKeyList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.KeyFile, Me.CryptPassword})
        Me.lstKeyList.FullRowSelect = True
        Me.lstKeyList.Location = New System.Drawing.Point(128, 112)
        Me.lstKeyList.MultiSelect = False
        Me.lstKeyList.Name = "lstKeyList"
        Me.lstKeyList.Size = New System.Drawing.Size(192, 96)
        Me.lstKeyList.TabIndex = 42
        Me.lstKeyList.UseCompatibleStateImageBehavior = False
        Me.lstKeyList.View = System.Windows.Forms.View.Details
        '
        'KeyFile
        '
        Me.KeyFile.Text = "鍵"
        Me.KeyFile.Width = 120
        '
        'CryptPassword
        '
        Me.CryptPassword.Text = "パスワード"
        Me.CryptPassword.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.CryptPassword.Width = 0
        '
        'btnImportKey
        '
        Me.btnImportKey.AccessibleDescription = ""
        Me.btnImportKey.AccessibleName = ""
        Me.btnImportKey.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnImportKey.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnImportKey.Location = New System.Drawing.Point(8, 112)
        Me.btnImportKey.Name = "btnImportKey"
        Me.btnImportKey.Size = New System.Drawing.Size(112, 22)
        Me.btnImportKey.TabIndex = 38
        Me.btnImportKey.Text = "インポート(&I)"
        '
        'btnExportKey
        '
        Me.btnExportKey.AccessibleDescription = ""
        Me.btnExportKey.AccessibleName = ""
        Me.btnExportKey.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnExportKey.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnExportKey.Location = New System.Drawing.Point(8, 136)
        Me.btnExportKey.Name = "btnExportKey"
        Me.btnExportKey.Size = New System.Drawing.Size(112, 22)
        Me.btnExportKey.TabIndex = 39
        Me.btnExportKey.Text = "エクスポート(&E)"
        '
        'Label9
        '
        Me.Label9.AccessibleDescription = "Label with text ""Password"""
        Me.Label9.AccessibleName = "Password label"
        Me.Label9.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label9.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.Black
        Me.Label9.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label9.Location = New System.Drawing.Point(8, 88)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(312, 16)
        Me.Label9.TabIndex = 37
        Me.Label9.Text = "共通鍵"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tbxKeyFileName
        '
        Me.tbxKeyFileName.AccessibleDescription = ""
        Me.tbxKeyFileName.AccessibleName = ""
        Me.tbxKeyFileName.Enabled = False
        Me.tbxKeyFileName.Location = New System.Drawing.Point(184, 32)
        Me.tbxKeyFileName.Name = "tbxKeyFileName"
        Me.tbxKeyFileName.Size = New System.Drawing.Size(136, 19)
        Me.tbxKeyFileName.TabIndex = 33
        '
        'lblKeyFileName
        '
        Me.lblKeyFileName.AccessibleDescription = "Label with text ""Password"""
        Me.lblKeyFileName.AccessibleName = "Password label"
        Me.lblKeyFileName.Enabled = False
        Me.lblKeyFileName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblKeyFileName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblKeyFileName.Location = New System.Drawing.Point(128, 32)
        Me.lblKeyFileName.Name = "lblKeyFileName"
        Me.lblKeyFileName.Size = New System.Drawing.Size(56, 16)
        Me.lblKeyFileName.TabIndex = 32
        Me.lblKeyFileName.Text = "鍵の名前:"
        Me.lblKeyFileName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.AccessibleDescription = "Label with text ""Password"""
        Me.Label7.AccessibleName = "Password label"
        Me.Label7.BackColor = System.Drawing.Color.White
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Black
        Me.Label7.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label7.Location = New System.Drawing.Point(8, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(312, 16)
        Me.Label7.TabIndex = 30
        Me.Label7.Text = "鍵作成"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkAdvanced
        '
        Me.chkAdvanced.AccessibleDescription = "CheckBox with text ""Advanced"""
        Me.chkAdvanced.AccessibleName = "Advanced"
        Me.chkAdvanced.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkAdvanced.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkAdvanced.Location = New System.Drawing.Point(8, 24)
        Me.chkAdvanced.Name = "chkAdvanced"
        Me.chkAdvanced.Size = New System.Drawing.Size(112, 32)
        Me.chkAdvanced.TabIndex = 31
        Me.chkAdvanced.Text = "共通鍵を作成"
        '
        'btnCreateKey
        '
        Me.btnCreateKey.AccessibleDescription = "Button with text ""鍵を作成する"""
        Me.btnCreateKey.AccessibleName = "Create Salt / IV File"
        Me.btnCreateKey.Enabled = False
        Me.btnCreateKey.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnCreateKey.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCreateKey.Location = New System.Drawing.Point(184, 56)
        Me.btnCreateKey.Name = "btnCreateKey"
        Me.btnCreateKey.Size = New System.Drawing.Size(136, 24)
        Me.btnCreateKey.TabIndex = 36
        Me.btnCreateKey.Text = "鍵を作成する(&C)"
        '
        'tbpUser
        '
        Me.tbpUser.Controls.Add(Me.btnUserPassword)
        Me.tbpUser.Controls.Add(Me.chkEscapeUserCheck)
        Me.tbpUser.Controls.Add(Me.lblUser)
        Me.tbpUser.Controls.Add(Me.btnConfigBakUp)
        Me.tbpUser.Controls.Add(Me.btnKeyBackUp)
        Me.tbpUser.Controls.Add(Me.lblKeyRing)
        Me.tbpUser.Controls.Add(Me.btnKeyRing)
        Me.tbpUser.Controls.Add(Me.tbxKeyRing)
        Me.tbpUser.Controls.Add(Me.tbxDecAppUser)
        Me.tbpUser.Controls.Add(Me.tbxEncAppUser)
        Me.tbpUser.Controls.Add(Me.lblConfigFolder)
        Me.tbpUser.Controls.Add(Me.btnConfigFolder)
        Me.tbpUser.Controls.Add(Me.tbxConfigFolder)
        Me.tbpUser.Controls.Add(Me.btnConfigPassword)
        Me.tbpUser.Controls.Add(Me.tbxAppUser)
        Me.tbpUser.Controls.Add(Me.lblAppUser)
        Me.tbpUser.Controls.Add(Me.lblUserFoler)
        Me.tbpUser.Controls.Add(Me.tbxUserNameData)
        Me.tbpUser.Controls.Add(Me.btnUserFolder)
        Me.tbpUser.Controls.Add(Me.tbxUserFolder)
        Me.tbpUser.Location = New System.Drawing.Point(4, 21)
        Me.tbpUser.Name = "tbpUser"
        Me.tbpUser.Size = New System.Drawing.Size(328, 367)
        Me.tbpUser.TabIndex = 4
        Me.tbpUser.Text = "ユーザー"
        Me.tbpUser.ToolTipText = "ユーザー設定"
        '
        'btnUserPassword
        '
        Me.btnUserPassword.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnUserPassword.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnUserPassword.Location = New System.Drawing.Point(8, 56)
        Me.btnUserPassword.Name = "btnUserPassword"
        Me.btnUserPassword.Size = New System.Drawing.Size(168, 24)
        Me.btnUserPassword.TabIndex = 54
        Me.btnUserPassword.Text = "ユーザーパスワード変更(&P)"
        '
        'chkEscapeUserCheck
        '
        Me.chkEscapeUserCheck.AccessibleDescription = ""
        Me.chkEscapeUserCheck.AccessibleName = ""
        Me.chkEscapeUserCheck.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkEscapeUserCheck.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkEscapeUserCheck.Location = New System.Drawing.Point(8, 168)
        Me.chkEscapeUserCheck.Name = "chkEscapeUserCheck"
        Me.chkEscapeUserCheck.Size = New System.Drawing.Size(296, 16)
        Me.chkEscapeUserCheck.TabIndex = 55
        Me.chkEscapeUserCheck.Text = "配布用設定ファイルとする"
        '
        'lblUser
        '
        Me.lblUser.AccessibleDescription = "Label with text ""Password"""
        Me.lblUser.AccessibleName = "Password label"
        Me.lblUser.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblUser.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblUser.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblUser.ForeColor = System.Drawing.Color.Black
        Me.lblUser.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblUser.Location = New System.Drawing.Point(8, 8)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(312, 16)
        Me.lblUser.TabIndex = 50
        Me.lblUser.Text = "パスワード"
        Me.lblUser.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnConfigBakUp
        '
        Me.btnConfigBakUp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnConfigBakUp.Location = New System.Drawing.Point(8, 136)
        Me.btnConfigBakUp.Name = "btnConfigBakUp"
        Me.btnConfigBakUp.Size = New System.Drawing.Size(112, 22)
        Me.btnConfigBakUp.TabIndex = 53
        Me.btnConfigBakUp.Text = "設定バックアップ(&D)"
        '
        'btnKeyBackUp
        '
        Me.btnKeyBackUp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnKeyBackUp.Location = New System.Drawing.Point(8, 240)
        Me.btnKeyBackUp.Name = "btnKeyBackUp"
        Me.btnKeyBackUp.Size = New System.Drawing.Size(112, 22)
        Me.btnKeyBackUp.TabIndex = 58
        Me.btnKeyBackUp.Text = "鍵バックアップ(&L)"
        '
        'lblKeyRing
        '
        Me.lblKeyRing.AccessibleDescription = "Label with text ""Password"""
        Me.lblKeyRing.AccessibleName = "Password label"
        Me.lblKeyRing.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblKeyRing.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblKeyRing.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblKeyRing.ForeColor = System.Drawing.Color.Black
        Me.lblKeyRing.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblKeyRing.Location = New System.Drawing.Point(8, 192)
        Me.lblKeyRing.Name = "lblKeyRing"
        Me.lblKeyRing.Size = New System.Drawing.Size(312, 16)
        Me.lblKeyRing.TabIndex = 56
        Me.lblKeyRing.Text = "鍵ホルダ"
        Me.lblKeyRing.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnKeyRing
        '
        Me.btnKeyRing.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnKeyRing.Location = New System.Drawing.Point(8, 216)
        Me.btnKeyRing.Name = "btnKeyRing"
        Me.btnKeyRing.Size = New System.Drawing.Size(112, 22)
        Me.btnKeyRing.TabIndex = 57
        Me.btnKeyRing.Text = "変更(&K)"
        '
        'tbxKeyRing
        '
        Me.tbxKeyRing.BackColor = System.Drawing.SystemColors.Control
        Me.tbxKeyRing.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbxKeyRing.Location = New System.Drawing.Point(128, 216)
        Me.tbxKeyRing.Multiline = True
        Me.tbxKeyRing.Name = "tbxKeyRing"
        Me.tbxKeyRing.ReadOnly = True
        Me.tbxKeyRing.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbxKeyRing.Size = New System.Drawing.Size(192, 48)
        Me.tbxKeyRing.TabIndex = 59
        Me.tbxKeyRing.TabStop = False
        '
        'tbxDecAppUser
        '
        Me.tbxDecAppUser.AccessibleDescription = ""
        Me.tbxDecAppUser.AccessibleName = ""
        Me.tbxDecAppUser.BackColor = System.Drawing.SystemColors.Control
        Me.tbxDecAppUser.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxDecAppUser.Enabled = False
        Me.tbxDecAppUser.Location = New System.Drawing.Point(288, 16)
        Me.tbxDecAppUser.MaxLength = 8
        Me.tbxDecAppUser.Name = "tbxDecAppUser"
        Me.tbxDecAppUser.Size = New System.Drawing.Size(32, 12)
        Me.tbxDecAppUser.TabIndex = 53
        Me.tbxDecAppUser.TabStop = False
        '
        'tbxEncAppUser
        '
        Me.tbxEncAppUser.AccessibleDescription = ""
        Me.tbxEncAppUser.AccessibleName = ""
        Me.tbxEncAppUser.BackColor = System.Drawing.SystemColors.Control
        Me.tbxEncAppUser.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxEncAppUser.Enabled = False
        Me.tbxEncAppUser.Location = New System.Drawing.Point(256, 16)
        Me.tbxEncAppUser.MaxLength = 8
        Me.tbxEncAppUser.Name = "tbxEncAppUser"
        Me.tbxEncAppUser.Size = New System.Drawing.Size(32, 12)
        Me.tbxEncAppUser.TabIndex = 52
        Me.tbxEncAppUser.TabStop = False
        '
        'lblConfigFolder
        '
        Me.lblConfigFolder.AccessibleDescription = "Label with text ""Password"""
        Me.lblConfigFolder.AccessibleName = "Password label"
        Me.lblConfigFolder.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblConfigFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblConfigFolder.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblConfigFolder.ForeColor = System.Drawing.Color.Black
        Me.lblConfigFolder.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblConfigFolder.Location = New System.Drawing.Point(8, 88)
        Me.lblConfigFolder.Name = "lblConfigFolder"
        Me.lblConfigFolder.Size = New System.Drawing.Size(312, 16)
        Me.lblConfigFolder.TabIndex = 51
        Me.lblConfigFolder.Text = "設定ファイル保存先"
        Me.lblConfigFolder.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnConfigFolder
        '
        Me.btnConfigFolder.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnConfigFolder.Location = New System.Drawing.Point(8, 112)
        Me.btnConfigFolder.Name = "btnConfigFolder"
        Me.btnConfigFolder.Size = New System.Drawing.Size(112, 22)
        Me.btnConfigFolder.TabIndex = 52
        Me.btnConfigFolder.Text = "変更(&C)"
        '
        'tbxConfigFolder
        '
        Me.tbxConfigFolder.BackColor = System.Drawing.SystemColors.Control
        Me.tbxConfigFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbxConfigFolder.Location = New System.Drawing.Point(128, 112)
        Me.tbxConfigFolder.Multiline = True
        Me.tbxConfigFolder.Name = "tbxConfigFolder"
        Me.tbxConfigFolder.ReadOnly = True
        Me.tbxConfigFolder.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbxConfigFolder.Size = New System.Drawing.Size(192, 48)
        Me.tbxConfigFolder.TabIndex = 54
        Me.tbxConfigFolder.TabStop = False
        '
        'btnConfigPassword
        '
        Me.btnConfigPassword.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnConfigPassword.Location = New System.Drawing.Point(184, 56)
        Me.btnConfigPassword.Name = "btnConfigPassword"
        Me.btnConfigPassword.Size = New System.Drawing.Size(136, 24)
        Me.btnConfigPassword.TabIndex = 53
        Me.btnConfigPassword.Text = "設定パスワード変更(&Q)"
        '
        'tbxAppUser
        '
        Me.tbxAppUser.AccessibleDescription = ""
        Me.tbxAppUser.AccessibleName = ""
        Me.tbxAppUser.BackColor = System.Drawing.SystemColors.Control
        Me.tbxAppUser.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxAppUser.Enabled = False
        Me.tbxAppUser.Location = New System.Drawing.Point(120, 32)
        Me.tbxAppUser.MaxLength = 8
        Me.tbxAppUser.Name = "tbxAppUser"
        Me.tbxAppUser.Size = New System.Drawing.Size(192, 12)
        Me.tbxAppUser.TabIndex = 52
        Me.tbxAppUser.TabStop = False
        '
        'lblAppUser
        '
        Me.lblAppUser.AccessibleDescription = "Label with text ""Password"""
        Me.lblAppUser.AccessibleName = "Password label"
        Me.lblAppUser.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblAppUser.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblAppUser.Location = New System.Drawing.Point(8, 32)
        Me.lblAppUser.Name = "lblAppUser"
        Me.lblAppUser.Size = New System.Drawing.Size(104, 12)
        Me.lblAppUser.TabIndex = 51
        Me.lblAppUser.Text = "ユーザー名:"
        Me.lblAppUser.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblUserFoler
        '
        Me.lblUserFoler.AccessibleDescription = "Label with text ""Password"""
        Me.lblUserFoler.AccessibleName = "Password label"
        Me.lblUserFoler.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblUserFoler.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblUserFoler.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblUserFoler.ForeColor = System.Drawing.Color.Black
        Me.lblUserFoler.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblUserFoler.Location = New System.Drawing.Point(8, 280)
        Me.lblUserFoler.Name = "lblUserFoler"
        Me.lblUserFoler.Size = New System.Drawing.Size(312, 16)
        Me.lblUserFoler.TabIndex = 70
        Me.lblUserFoler.Text = "作業フォルダ"
        Me.lblUserFoler.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tbxUserNameData
        '
        Me.tbxUserNameData.BackColor = System.Drawing.SystemColors.Control
        Me.tbxUserNameData.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxUserNameData.Enabled = False
        Me.tbxUserNameData.Location = New System.Drawing.Point(304, 144)
        Me.tbxUserNameData.Multiline = True
        Me.tbxUserNameData.Name = "tbxUserNameData"
        Me.tbxUserNameData.Size = New System.Drawing.Size(16, 24)
        Me.tbxUserNameData.TabIndex = 41
        Me.tbxUserNameData.TabStop = False
        Me.tbxUserNameData.Visible = False
        '
        'btnUserFolder
        '
        Me.btnUserFolder.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnUserFolder.Location = New System.Drawing.Point(8, 304)
        Me.btnUserFolder.Name = "btnUserFolder"
        Me.btnUserFolder.Size = New System.Drawing.Size(112, 22)
        Me.btnUserFolder.TabIndex = 71
        Me.btnUserFolder.Text = "変更(&U)"
        '
        'tbxUserFolder
        '
        Me.tbxUserFolder.BackColor = System.Drawing.SystemColors.Control
        Me.tbxUserFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbxUserFolder.Location = New System.Drawing.Point(128, 304)
        Me.tbxUserFolder.Multiline = True
        Me.tbxUserFolder.Name = "tbxUserFolder"
        Me.tbxUserFolder.ReadOnly = True
        Me.tbxUserFolder.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbxUserFolder.Size = New System.Drawing.Size(192, 48)
        Me.tbxUserFolder.TabIndex = 72
        Me.tbxUserFolder.TabStop = False
        '
        'odlgKeyFiles
        '
        Me.odlgKeyFiles.DefaultExt = "dat"
        Me.odlgKeyFiles.RestoreDirectory = True
        '
        'sdlgExportKey
        '
        Me.sdlgExportKey.RestoreDirectory = True
        '
        'odlgAutoCryptFile
        '
        Me.odlgAutoCryptFile.RestoreDirectory = True
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.MenuItem1})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHide, Me.mnuQuit})
        Me.mnuFile.Text = "ファイルく(&F)"
        '
        'mnuHide
        '
        Me.mnuHide.Index = 0
        Me.mnuHide.Text = "設定を閉じる(&H)"
        '
        'mnuQuit
        '
        Me.mnuQuit.Index = 1
        Me.mnuQuit.Text = "終了(&Q)"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 1
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelp, Me.mnuAbout, Me.mnuLicense})
        Me.MenuItem1.Text = "ヘルプ(&H)"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 0
        Me.mnuHelp.Text = "AytoCryptoヘルプ(&H)"
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 1
        Me.mnuAbout.Text = "バージョン：AutoCrypto version5.0.1"
        '
        'mnuLicense
        '
        Me.mnuLicense.Index = 2
        Me.mnuLicense.Text = "ライセンス認証(&L)"
        '
        'fswWatcherA
        '
        Me.fswWatcherA.EnableRaisingEvents = True
        Me.fswWatcherA.NotifyFilter = System.IO.NotifyFilters.LastWrite
        Me.fswWatcherA.SynchronizingObject = Me
        '
        'prsProcess
        '
        Me.prsProcess.EnableRaisingEvents = True
        Me.prsProcess.StartInfo.Domain = ""
        Me.prsProcess.StartInfo.LoadUserProfile = False
        Me.prsProcess.StartInfo.Password = Nothing
        Me.prsProcess.StartInfo.StandardErrorEncoding = Nothing
        Me.prsProcess.StartInfo.StandardOutputEncoding = Nothing
        Me.prsProcess.StartInfo.UserName = ""
        Me.prsProcess.SynchronizingObject = Me
        '
        'tmrDriveWatch
        '
        Me.tmrDriveWatch.Interval = 1000
        '
        'nicConfig
        '
        Me.nicConfig.ContextMenu = Me.ctmConfig
        Me.nicConfig.Icon = CType(resources.GetObject("nicConfig.Icon"), System.Drawing.Icon)
        '
        'ctmConfig
        '
        Me.ctmConfig.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ctmShow, Me.ctmQuit})
        '
        'ctmShow
        '
        Me.ctmShow.Index = 0
        Me.ctmShow.Text = "設定(&S)"
        '
        'ctmQuit
        '
        Me.ctmQuit.Index = 1
        Me.ctmQuit.Text = "終了(&Q)"
        '
        'btnUnlock
        '
        Me.btnUnlock.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnUnlock.Location = New System.Drawing.Point(88, 4)
        Me.btnUnlock.Name = "btnUnlock"
        Me.btnUnlock.Size = New System.Drawing.Size(168, 24)
        Me.btnUnlock.TabIndex = 23
        Me.btnUnlock.Text = "設定ロック解除(&U)"
        '
        'fswWatcherD
        '
        Me.fswWatcherD.EnableRaisingEvents = True
        Me.fswWatcherD.Filter = "*.cry"
        Me.fswWatcherD.NotifyFilter = System.IO.NotifyFilters.LastWrite
        Me.fswWatcherD.SynchronizingObject = Me
        '
        'frmConfig
        '
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(352, 427)
        Me.Controls.Add(Me.btnUnlock)
        Me.Controls.Add(Me.tbcConfig)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.Name = "frmConfig"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.fswWatcher, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbcConfig.ResumeLayout(False)
        Me.tbpCryptAction.ResumeLayout(False)
        Me.tbpCryptAction.PerformLayout()
        Me.tbpBasicConfig.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.tbpCryptoRule.ResumeLayout(False)
        Me.tbpCryptoRule.PerformLayout()
        Me.tbpKey.ResumeLayout(False)
        Me.tbpKey.PerformLayout()
        Me.tbpUser.ResumeLayout(False)
        Me.tbpUser.PerformLayout()
        CType(Me.fswWatcherA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fswWatcherD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub


End Class
