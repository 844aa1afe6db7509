' Declares the settings form of the AutoCrypto program: designer control fields, a block of
' constants, a large set of state fields with defaults, a constructor, and a Dispose override. The
' constants are fixed strings: file extensions, registry entry names under c_SubKey, command-line
' switches, and default configuration values. The fields give the working state: watch folder and
' drive, key and IV buffers, password and authorization counters, and flags for holding source
' files. The constructor must run InitializeComponent before any control field is used. Dispose
' then releases the tray icon, the designer container and the base form, in that order.
Option Strict On

Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports Microsoft.Win32

''' <summary>
''' Config画面フォーム
''' </summary>
''' <remarks></remarks>
Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

    ' 注意: 以下のプロシージャは Windows フォーム デザイナで必要です。
    ' Windows フォーム デザイナを使用して変更できます。  
    ' コード エディタを使って変更しないでください。
#Region "デザイン部"
    ''' <summary>
    ''' Holds the components that the designer created, so Dispose can release them in one call.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handler methods bind to this watcher's events with Handles clauses; the
    ''' field stays Nothing until InitializeComponent assigns it.
    ''' </summary>
    Friend WithEvents fswWatcher As System.IO.FileSystemWatcher
    Friend WithEvents tbcConfig As System.Windows.Forms.TabControl
    Friend WithEvents tbpCryptoRule As System.Windows.Forms.TabPage
    Friend WithEvents tbpKey As System.Windows.Forms.TabPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnCreateKey As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents fdlgWatchFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents CryptKey As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblKeyFileName As System.Windows.Forms.Label
    Friend WithEvents lblDefaultKeyFile As System.Windows.Forms.Label

#End Region


#End Region

#Region " [定数宣言部] "
    ' 定数定義
    Public Const c_AppName As String = "AutoCrypto"

#Region "Form Name"
    ''' <summary>
    ''' The two watching strings below each start with an underscore and are kept apart from this
    ''' base title.
    ''' </summary>
    Private Const c_FormTitle As String = "AutoCrypto"
    Private Const c_WatchingTitle As String = "_監視中"
    Private Const c_AddWatchingTitle As String = "_一時監視中"
#End Region

#Region "File Extension"
    'ファイルの拡張子
    ''' <summary>
    ''' Also written literally inside UnReEncryptFileList, so the two must be changed together.
    ''' </summary>
    Private Const c_DefaultExtension As String = ".cry"
    ''' <summary>
    ''' Every extension constant keeps its leading dot, in the same form as the entries in
    ''' TerminateExceptionList and UnReEncryptFileList.
    ''' </summary>
    Private Const c_KeyFileExtension As String = ".dat"
    Private Const c_PubKeyFileExtension As String = ".txt"
#End Region

#Region "File Name"
    ''' <summary>
    ''' Ends in the same ".dat" as c_KeyFileExtension, so a search by that extension also matches
    ''' this file name.
    ''' </summary>
    Private Const c_ConfigKey As String = "ConfigKey.dat"
    Private Const c_ConfigPswd As String = "su4quine"
#End Region

#Region "Config Param"
    ''' <summary>
    ''' Also sets the upper bound of strConfigParam.
    ''' </summary>
    Private Const c_ConfigCountItems As Integer = 32
    Private Const c_DefaultConfigPswd As String = "password"
    Private Const c_DefaultWatchFolder As String = "暗号化"
#End Region

#Region "Fixed String"
    Private Const c_MakersModulus As String = "5YuQNV4YsZa4As0V7NwGN3Yg4qJ8d25/sK/mj3tcBa8NWarW6Sty1FvJmgsufN9crYEhMaq7zQLVdBaW5I+usY1qlWA3Phio402tzdicNK14YJejhF3vI2NxJpYCJnY0ymvI4iLGMrKoZQyGO8M4JPxhs2pEojgLL9OVNLZvgyE="
    Private Const c_MakersExponent As String = "AQAB"
    Private Const c_FixedLicenseKey As String = "321ooRDlbW4qsCRI"
#End Region
#Region "Command Line Params"
    Private Const c_CommandLineArgsDecrypt As String = "/D"
    Private Const c_CommandLineArgsEncrypt As String = "/E"
    Private Const c_CommandLineArgsOpen As String = "/O"
#End Region

#Region "Regstry Data"
    'レジストリサブキー名
    Private Const c_SubKey As String = "Software\AutoCrypto"
    ''' <summary>
    ''' The Main and Temp names form parallel Drive, Folder and Instance sets that differ only in
    ''' their prefix.
    ''' </summary>
    Private Const c_KeyRingSubKey As String = "ACKeyRing"
    Private Const c_ConfigFolderSubKey As String = "ConfigFolder"
    Private Const c_MainWatchDriveSubKey As String = "MainWatchDrive"
    Private Const c_MainWatchFolderSubKey As String = "MainWatchFolder"
    Private Const c_MainWatchInstanceSubKey As String = "MainWatchInstance"
    Private Const c_NaviTimeSubKey As String = "NaviTime"
    Private Const c_TempWatchDriveSubKey As String = "TempWatchDrive"
    Private Const c_TempWatchFolderSubKey As String = "TempWatchFolder"
    Private Const c_TempWatchInstanceSubKey As String = "TempWatchInstance"
    Private Const c_UserFolderSubKey As String = "UserFolder"

    'レジストリキー定数定義
    ''' <summary>
    ''' These names are separate entries used under c_SubKey. Renaming one means data already stored
    ''' under the old name is no longer found.
    ''' </summary>
    Private Const c_EncryptFilesSubKey As String = "EncryptFiles"
    '暗号キュー
    Private Const c_EncryptQueueSubKey As String = "EncryptQueue"
    '復号化キュー
    Private Const c_DecryptQueueSubKey As String = "DecryptQueue"
    Private Const c_LicenseSubKey As String = "License"
    '使用中ファイル
    Private Const c_LockedFilesSubKey As String = "LockedFiles"
    Private Const c_OpenQueueSubKey As String = "OpenQueue"
    Private Const c_TransposeQueueSubKey As String = "TransposeQueue"
    '復号化した暗号化ファイル
    Private Const c_DecryptFilesSubKey As String = "DecryptFiles"
    '処理中ファイル
    Private Const c_ProcessFilesSubKey As String = "ProcessFiles"
#End Region


#End Region

#Region " [外部DLL宣言部] "

#End Region

#Region " [コントロール宣言部] "

#End Region

#Region " [クラス定数定義部] "

#End Region

#Region " [クラス変数定義部] "
    'アプリケーション情報格納変数定義
    '自動起動を行うか
    'スタートアップ起動の場合1,自動起動の場合2が入る。

    Public strCurrentDirectory As String
    Public strAppUser As String
    Public strUserFolder As String = ""    'ユーザフォルダパス
    Public strConfigFolder As String = ""
    Public strKeyRing As String = ""    'パスワード鍵リング(鍵フォルダパス)
    Public intPreparationStatus As Integer
    'ランチから指定されるモード
    '0:AutoCryptoを開く
    '1:レジストリへの書き込み終了
    Public intStartMode As Integer = 0
    Public strFilePathForDecryptOpen As String
    ''' <summary>
    ''' Declared without bounds, so both arrays are Nothing until one is assigned; code that reads
    ''' Length must handle Nothing first.
    ''' </summary>
    Private bytKey() As Byte
    Private bytIV() As Byte
    'パスワード
    Private strPassword As String
    Private strPasswordCheck As String
    'class_cryptoクラス参照
    Private crpCrypto As clsCrypto
    '鍵・IVファイル名
    Private strCurrentKeyFile As String
    '鍵・IVファイルのパス
    Private strCurrentKeyPath As String
    Private strRijndaelSaltIVFile As String
    Private strConfigFile As String
    ''' <summary>
    ''' Declared with upper bound c_ConfigCountItems (32), so the array has 33 slots, indexes 0 to
    ''' 32. It is one more than a count of c_ConfigCountItems would need.
    ''' </summary>
    Private strConfigParam(c_ConfigCountItems) As String
    Private strProcessFilePath As String
    Private strProcessModule As String
    Private intCountProcessModule As Integer = 0
    ''' <summary>
    ''' The shown code gives no unit for this value; it is separate from intDriveWatchSleepTime,
    ''' which has the same default of 60.
    ''' </summary>
    Private intWatchSleepTime As Integer = 60
    '復号化したファイルをすぐに暗号化しないように待つ秒数
    Private intWaitTimeAfterDecryptFile As Integer = 4
    Private strWatchFilePath As String = ""
    Private strPlaneFilePath As String
    '復号化した暗号化ファイルのパス
    Private strEncryptedSourcePath As String
    Private blnConfigChanged As Boolean = False
    ''' <summary>
    ''' The drive-watch count starts at 10 and intCountSleep starts at 0.
    ''' </summary>
    Private intCountDriveWatchSleep As Integer = 10
    Private intCountSleep As Integer = 0
    '監視中のファイルがFSW中にあるか
    Private blnFileInFSW As Boolean = False
    ''' <summary>
    ''' The allowance starts at 10 and the error count at 0; blnAuthoErrAllowance is a separate flag
    ''' that defaults to False.
    ''' </summary>
    Private intAuthoErrAllowance As Integer = 10
    Private intCountAuthoErr As Integer = 0
    Private blnWatching As Boolean = False
    ''' <summary>
    ''' Holds Date's default minimum value until first assigned, so an elapsed time measured from it
    ''' before then comes out very large.
    ''' </summary>
    Private dteLastAuthoTime As Date
    Private blnSupportOS As Boolean
    Private objRSA As clsRSAKey
    ''' <summary>
    ''' Same text as c_AppName and c_FormTitle, but a separate variable, so changing one of them
    ''' leaves the others unchanged.
    ''' </summary>
    Private strContainerName As String = "AutoCrypto"
    Private strExContainerName As String
    Private strMyRSAKeyData As String
    Private strXMLPubKey As String
    Private strExPubKeyDetail As String
    ''' <summary>
    ''' Like dteLastAuthoTime, this holds Date's minimum value until assigned.
    ''' </summary>
    Private dteDriveWatchStopTime As Date
    Private intDriveWatchSleepTime As Integer = 60

    Private blnAutoEncReName As Boolean = False
    Private blnAutoDecReName As Boolean = False
    ''' <summary>
    ''' Each entry is written twice, all lower case and all upper case; a case-sensitive substring
    ''' search finds ".xls" and ".XLS" but not ".Xls".
    ''' </summary>
    Private TerminateExceptionList As String = ".123.doc.jtd.pdf.ppt.rtf.xls.DOC.JTD.PDF.PPT.RTF.XLS"
    ''' <summary>
    ''' Built the same way as TerminateExceptionList, with lower and upper case entries only.
    ''' </summary>
    Private UnReEncryptFileList As String = ".cry.lzh.zip.CRY.LZH.ZIP"

    ''' <summary>
    ''' The same ".jtd" text also appears literally in TerminateExceptionList, so changing one
    ''' leaves the other unchanged.
    ''' </summary>
    Private strIchitaroExtension As String = ".jtd"
    Private strIchitaroBackUpExtension As String = ".$td"
    '全てのファイルに対して使用する鍵ファイルを設定するか
    Private blnUseKeyFile As Boolean = True
    Private blnHoldSourceFile As Boolean = False
    '一時停止するか
    Private blnPause As Boolean = False
    Private strConfigUser As String
    Private strWatchFolder As String = ""
    Private strWatchDrive As String = ""
    Private strDecryptFolder As String = ""
    'タイマードライブウォッチをバイパスするか
    Private blnTimerWatch As Boolean = False


#Region "Config Params"
    ''' <summary>
    ''' Starts as an empty string, not Nothing, so string comparisons against it work before any
    ''' configuration is loaded.
    ''' </summary>
    Private strDefaultKey As String = ""    'デフォルトの鍵ファイル名
    Private strAutoCryptFileData As String
    Private strAutoCryptKeyData As String = ""
    Private strConfigPassword As String
    '鍵ファイル一覧データ
    Private strKeyFileData As String
    Private strPasswordData As String
    Private strPubKeyNameData As String
    Private strPubKeyDetailData As String
    Private strPubKeyXMLData As String
    ''' <summary>
    ''' The encryption and decryption authorization flags have opposite defaults: encryption False,
    ''' decryption True.
    ''' </summary>
    Private blnEncryptAutho As Boolean = False
    Private blnDecryptAutho As Boolean = True
    Private blnRequestNoPassword As Boolean = True
    ''' <summary>
    ''' Default of 9; the shown code gives no unit.
    ''' </summary>
    Private intAuthoTimeSpan As Integer = 9
    Private blnWaitForExitProcess As Boolean = True
    ''' <summary>
    ''' All four hold-source flags for temporary and password encryption and decryption default to
    ''' True, while blnHoldSourceFile defaults to False.
    ''' </summary>
    Private blnHoldSourceTempEnc As Boolean = True
    Private blnHoldSourceTempDec As Boolean = True
    Private blnHoldSourcePswdEnc As Boolean = True
    Private blnHoldSourcePswdDec As Boolean = True
    Private blnRetry As Boolean = True
    Private blnAuthoErrAllowance As Boolean = False
    '一時的に使用する鍵ファイル名
    Private strTempUseKey As String = ""
    Private strUserPassword As String
    Private blnEscapeUserCheck As Boolean = False
#End Region

#End Region

#Region " [フォーム定義部] "
    ''' <summary>
    ''' These flags are Public, so code outside the form can read and set them; all three default to
    ''' True.
    ''' </summary>
    Public blnShowUncryptMsg As Boolean = True
    Public blnHoldSourceDec As Boolean = True
    Public blnAllowAllFunction As Boolean = True


#Region "construructor"
    ''' <summary>
    ''' Field initializers, such as the defaults above, run before this constructor body, so they
    ''' are already set when InitializeComponent runs.
    ''' </summary>
    Public Sub New()
        ' Builds the base Form before any designer code touches controls or the window handle.
        MyBase.New()


        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Managed components are released only when disposing is True, that is, through Dispose rather
    ''' than finalization. components stays Nothing when the designer added no component, and the
    ''' check covers that case. MyBase.Dispose always runs so the form's own handle is released.
    ''' The tray icon is disposed by name too: Mono's NotifyIcon does not join components.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            nicConfig.Dispose()
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#End Region

End Class
