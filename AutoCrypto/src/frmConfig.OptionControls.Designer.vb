Partial Class frmConfig
	Inherits System.Windows.Forms.Form

    Friend WithEvents btnDeletePubKey As System.Windows.Forms.Button
    Friend WithEvents chkPwdKey As System.Windows.Forms.CheckBox
    Friend WithEvents cbxAuthoTimeSpan As System.Windows.Forms.ComboBox
    Friend WithEvents lblAuthoTimeSpan As System.Windows.Forms.Label
    Friend WithEvents lblCountAuthoErr As System.Windows.Forms.Label
    Friend WithEvents chkAuthoErrAllowance As System.Windows.Forms.CheckBox
    Friend WithEvents tbpCryptAction As System.Windows.Forms.TabPage
    Friend WithEvents tbpBasicConfig As System.Windows.Forms.TabPage
    Friend WithEvents btnUnlock As System.Windows.Forms.Button
    Friend WithEvents btnKeyBackUp As System.Windows.Forms.Button
    Friend WithEvents btnConfigBakUp As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chkRetry As System.Windows.Forms.CheckBox
    Friend WithEvents chkHoldSourcePswdEnc As System.Windows.Forms.CheckBox
    Friend WithEvents chkHoldSourcePswdDec As System.Windows.Forms.CheckBox
    Friend WithEvents cbxTempUseKey As System.Windows.Forms.ComboBox
    Friend WithEvents chkHoldSourceTempKeyDec As System.Windows.Forms.CheckBox
    Friend WithEvents chkHoldSourceTempKeyEnc As System.Windows.Forms.CheckBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents btnEditPubKey As System.Windows.Forms.Button
    Friend WithEvents lblAppUser As System.Windows.Forms.Label
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents btnDriveWatchStop As System.Windows.Forms.Button
    Friend WithEvents lblDriveWatchStop As System.Windows.Forms.Label
    Friend WithEvents chkShowUncryptMsg As System.Windows.Forms.CheckBox
    Friend WithEvents chkHoldSourceDec As System.Windows.Forms.CheckBox
    Friend WithEvents chkEscapeUserCheck As System.Windows.Forms.CheckBox
    Friend WithEvents btnUserPassword As System.Windows.Forms.Button
    Friend WithEvents lblFolderWatchStop As System.Windows.Forms.Label
    Friend WithEvents chkWaitForExitProcess As System.Windows.Forms.CheckBox
    Friend WithEvents chkPubKeyFile As System.Windows.Forms.CheckBox
    Friend WithEvents mnuLicense As System.Windows.Forms.MenuItem
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnDecryptFolderClear As System.Windows.Forms.Button
    Friend WithEvents btnDecryptFolder As System.Windows.Forms.Button
    Friend WithEvents tbxDecryptFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents fswWatcherD As System.IO.FileSystemWatcher
    Friend WithEvents chkTimerWatch As System.Windows.Forms.CheckBox
End Class
