Imports AutoCrypto
Imports System.Security.Cryptography
Imports System.Diagnostics

''' <summary>
''' The key jobs of the settings window (鍵の管理 and 自動処理 tabs), each done through its buttons
''' with the settings unlocked, and locked again before the window is closed. Each test takes back
''' the keys, rules and default key it set.
''' </summary>
<Collection("program")>
Public Class KeysTests

    ''' <summary>
    ''' The default key is the user name plus .dat, the file the first-run setup leaves in the key
    ''' ring. The program refuses to unregister it.
    ''' </summary>
    Private Shared ReadOnly strDefaultKey As String = Environment.UserName & ".dat"

    Public Sub New(ByVal fixture As Installed)
    End Sub

#Region "鍵の管理"
    <Fact>
    Public Sub CreatedKeysAreRegisteredWithAnAutomaticOrTypedPassword()
        Dim sec As frmConfig = StartUnlocked()
        ' CreateKey answers Yes to automatic password generation and returns the password read
        ' from the key list.
        Dim strAuto As String = CreateKey(sec, "autokey")
        ' Answering No to automatic generation makes the program ask for the key password in the
        ' 鍵作成 password dialog instead.
        Using d As Dialogs = New Dialogs().Answer("鍵パスワードを自動生成しますか", "No").Password("鍵作成", "abcd1234").Answer("鍵を作成しました", "OK")
            sec.chkAdvanced.Checked = True
            sec.tbxKeyFileName.Text = "typedkey"
            sec.btnCreateKey.PerformClick()
            Assert.Empty(d.Unexpected)
        End Using
        ' An automatic password is eight word characters.
        Assert.Matches("^\w{8}$", strAuto)
        Assert.Equal("abcd1234", PasswordOf(sec, "typedkey.dat"))
        Assert.True(File.Exists(Path.Combine(KeyRing, "autokey.dat")))
        Assert.True(File.Exists(Path.Combine(KeyRing, "typedkey.dat")))
        ' A created key also becomes one of the choices for rules on the 自動処理 tab.
        Assert.Contains("typedkey.dat", sec.cbxAutoCryptKey.Items.Cast(Of String)())
        ' After the key is created, the program clears chkAdvanced again.
        Assert.False(sec.chkAdvanced.Checked)
        ' Keys are unregistered before locking, because locking saves the settings.
        Unregister(sec, "autokey.dat")
        Unregister(sec, "typedkey.dat")
        LockAndQuit(sec)
    End Sub

    <Fact>
    Public Sub UnregisteringAKeyKeepsItsFileButNotTheDefaultKey()
        Dim sec As frmConfig = StartUnlocked()
        CreateKey(sec, "spare")
        Unregister(sec, "spare.dat")
        Assert.Null(PasswordOf(sec, "spare.dat"))
        Assert.DoesNotContain("spare.dat", sec.cbxAutoCryptKey.Items.Cast(Of String)())
        ' Trying to unregister the default key gets a refusal message instead of removal.
        Using d As Dialogs = New Dialogs().Answer("選択した鍵の登録を解除しますか", "Yes").Answer("通常使用する鍵です", "OK")
            SelectItem(sec.lstKeyList, strDefaultKey)
            sec.btnDeleteKey.PerformClick()
            ' Texts counts the ticks that saw the message, so 1 means it was shown once and
            ' answered at once.
            Assert.Equal(1, d.Texts("通常使用する鍵です。登録解除できません"))
            Assert.Empty(d.Unexpected)
        End Using
        LockAndQuit(sec)

        ' A fresh session shows what locking saved: spare.dat stays unregistered, and the default
        ' key is still registered and selected.
        sec = StartUnlocked()
        Assert.Null(PasswordOf(sec, "spare.dat"))
        Assert.NotNull(PasswordOf(sec, strDefaultKey))
        Assert.Equal(strDefaultKey, sec.cbxDefaultKey.Text)
        LockAndQuit(sec)
        ' Unregistering leaves the key file itself in the key ring.
        Assert.True(File.Exists(Path.Combine(KeyRing, "spare.dat")))
    End Sub

    <Fact>
    Public Sub ShowPasswordOpensThePasswordColumnAndLockingClosesIt()
        Dim sec As frmConfig = StartUnlocked()
        Using d As Dialogs = New Dialogs().Answer("パスワードを表示しますか", "Yes")
            sec.btnShowPassword.PerformClick()
            ' The password column opens to 72 pixels wide when shown. Locking through btnUnlock
            ' closes it to 0.
            Assert.Equal(72, sec.lstKeyList.Columns(1).Width)
            sec.btnUnlock.PerformClick()
            Assert.Equal(0, sec.lstKeyList.Columns(1).Width)
            ' Quit adds its exit confirmation to the same Dialogs, so that one is answered too.
            Quit(sec, d)
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    <Fact>
    Public Sub PlainKeyFileIsImportedWithTheTypedPassword()
        Dim strKey As String = Path.Combine(NewWorkFolder(), "plainkey.dat")
        ' The key file is made outside the key ring and is not encrypted, so the import asks for a
        ' password.
        Assert.True(New clsCrypto("Rijndael").CreateSaltIVFile(strKey))
        Dim sec As frmConfig = StartUnlocked()
        Using d As Dialogs = ImportDialogs(strKey).Answer("この鍵は暗号化されていません", "OK").Password("鍵インポート", "abcd1234")
            sec.btnImportKey.PerformClick()
            Assert.Empty(d.Unexpected)
        End Using
        Assert.Equal("abcd1234", PasswordOf(sec, "plainkey.dat"))
        ' Importing copies the key file into the key ring unchanged.
        Assert.Equal(File.ReadAllBytes(strKey), File.ReadAllBytes(Path.Combine(KeyRing, "plainkey.dat")))
        Unregister(sec, "plainkey.dat")
        LockAndQuit(sec)
    End Sub

    <Fact>
    Public Sub KeyExportedForOurOwnPublicKeyImportsBackWithItsPassword()
        Dim strFolder As String = NewWorkFolder()
        Dim strShared As String = Path.Combine(strFolder, "sharedkey.dat")
        Dim sec As frmConfig = StartUnlocked()
        ' The automatic password is kept so the re-imported key can be checked against it.
        Dim strPassword As String = CreateKey(sec, "exportkey")
        ' The partner key "me" is our own public key, so our private key can read what is exported
        ' for it.
        ImportOwnPublicKey(sec, strFolder)
        ' The export confirmation, the Save As file dialog, then the success message.
        Using d As Dialogs = New Dialogs().Answer("エクスポートします。よろしいですか", "OK").File("Save As", strShared).Answer("エクスポート成功", "OK")
            SelectItem(sec.lstKeyList, "exportkey.dat")
            SelectItem(sec.lstPubKeyList, "me")
            sec.btnExportKey.PerformClick()
            Assert.Empty(d.Unexpected)
        End Using

        ' The import needs no password dialog here; the password travels in the file and is read
        ' with our private key.
        Using d As Dialogs = ImportDialogs(strShared)
            sec.btnImportKey.PerformClick()
            Assert.Empty(d.Unexpected)
        End Using
        Assert.Equal(strPassword, PasswordOf(sec, "sharedkey.dat"))
        Assert.Equal(File.ReadAllBytes(Path.Combine(KeyRing, "exportkey.dat")), File.ReadAllBytes(Path.Combine(KeyRing, "sharedkey.dat")))

        ' The test takes back both keys and the partner key so later tests start from the same key
        ' ring.
        Unregister(sec, "sharedkey.dat")
        Unregister(sec, "exportkey.dat")
        DeletePublicKey(sec, "me")
        LockAndQuit(sec)
    End Sub

    <Fact>
    Public Sub ExportStopsAndNamesTheKeyWhenItsFileIsGone()
        Dim strFolder As String = NewWorkFolder()
        Dim sec As frmConfig = StartUnlocked()
        CreateKey(sec, "lostkey")
        ' The key stays registered, but its file is deleted from the key ring.
        File.Delete(Path.Combine(KeyRing, "lostkey.dat"))
        ImportOwnPublicKey(sec, strFolder)
        ' The export gets as far as the file dialog and then stops, naming the key whose file is
        ' missing.
        Using d As Dialogs = New Dialogs().Answer("エクスポートします。よろしいですか", "OK").File("Save As", Path.Combine(strFolder, "lost.dat")).Answer("が鍵ホルダにありません", "OK")
            SelectItem(sec.lstKeyList, "lostkey.dat")
            SelectItem(sec.lstPubKeyList, "me")
            sec.btnExportKey.PerformClick()
            Assert.Equal(1, d.Texts("使用する鍵'lostkey.dat'が鍵ホルダにありません"))
            Assert.Empty(d.Unexpected)
        End Using
        ' No export file is written.
        Assert.False(File.Exists(Path.Combine(strFolder, "lost.dat")))
        Unregister(sec, "lostkey.dat")
        DeletePublicKey(sec, "me")
        LockAndQuit(sec)
    End Sub

    <Fact>
    Public Sub AFileThatIsNoKeyIsRefused()
        Dim strNoKey As String = Path.Combine(NewWorkFolder(), "nokey.dat")
        File.WriteAllText(strNoKey, "not a key")
        Dim sec As frmConfig = StartUnlocked()
        ' A file that is no key is refused with a message instead of being imported.
        Using d As Dialogs = ImportDialogs(strNoKey).Answer("使用可能な鍵ファイルではありません", "OK")
            sec.btnImportKey.PerformClick()
            Assert.Equal(1, d.Texts("使用可能な鍵ファイルではありません"))
            Assert.Empty(d.Unexpected)
        End Using
        ' Nothing is registered and nothing is copied into the key ring.
        Assert.Null(PasswordOf(sec, "nokey.dat"))
        Assert.False(File.Exists(Path.Combine(KeyRing, "nokey.dat")))
        LockAndQuit(sec)
    End Sub

    <Fact>
    Public Sub KeyExportedForSomeoneElsesPublicKeyIsNotImported()
        ' The key is exported for a freshly made RSA key whose private half the program does not
        ' hold.
        Dim strExported As String = ExportedForSomeoneElse(NewWorkFolder(), "theirs.dat")
        Dim sec As frmConfig = StartUnlocked()
        ' The program cannot recover the password, asks for it, and the import still fails after
        ' abcd1234 is typed.
        Using d As Dialogs = ImportDialogs(strExported).Answer("パスワードを取得できません", "OK") _
                .Password("AutoCrypto_鍵インポート", "abcd1234").Answer("鍵のインポートに失敗しました", "OK")
            sec.btnImportKey.PerformClick()
            Assert.Equal(1, d.Texts("鍵のインポートに失敗しました"))
            Assert.Empty(d.Unexpected)
        End Using
        ' The failed import registers nothing and copies nothing.
        Assert.Null(PasswordOf(sec, "theirs.dat"))
        Assert.False(File.Exists(Path.Combine(KeyRing, "theirs.dat")))
        LockAndQuit(sec)
    End Sub

    ''' <summary>
    ''' A cancelled password entry registers nothing and leaves the key ring's files alone, and a
    ''' copy into the key ring that fails is reported, not thrown.
    ''' </summary>
    <Fact>
    Public Sub ACancelledOrFailedImportRegistersNothingAndKeepsTheKeyRingsFiles()
        Dim strFolder As String = NewWorkFolder()
        Dim crp As New clsCrypto("Rijndael")
        Dim strInRing As String = Path.Combine(KeyRing, "inring.dat")
        ' Both files are made directly in the key ring without being registered.
        Dim strUnregistered As String = Path.Combine(KeyRing, "strayed.dat")
        Assert.True(crp.CreateSaltIVFile(strInRing))
        Assert.True(crp.CreateSaltIVFile(strUnregistered))
        Dim bytUnregistered() As Byte = File.ReadAllBytes(strUnregistered)
        ' An export named strayed.dat is written in the work folder, so importing it targets the
        ' same name as the key ring's unregistered file.
        ExportedForSomeoneElse(strFolder, "strayed.dat")
        ' The copy into the key ring fails: its target is a link to a folder that does not exist.
        Assert.True(crp.CreateSaltIVFile(Path.Combine(strFolder, "clash.dat")))
        ' clash.dat in the key ring becomes a symbolic link into a folder that does not exist, so
        ' copying a key of that name into the ring fails.
        Process.Start("ln", "-s /nonexistent/clash.dat """ & Path.Combine(KeyRing, "clash.dat") & """").WaitForExit()
        Dim sec As frmConfig = StartUnlocked()
        Try
            ' First import: a file already in the key ring, with the password dialog cancelled.
            ' Nothing is registered and the file stays.
            Using d As Dialogs = ImportDialogs(strInRing).Answer("この鍵は暗号化されていません", "OK") _
                    .Handle(Of frmPassword)("鍵インポート", Sub(f) f.btnCancel.PerformClick()).Answer("鍵のインポートに失敗しました", "OK")
                sec.btnImportKey.PerformClick()
                Assert.Empty(d.Unexpected)
            End Using
            Assert.Null(PasswordOf(sec, "inring.dat"))
            Assert.True(File.Exists(strInRing))

            ' Second import: the password cannot be recovered, and the dialog asking for it is
            ' cancelled.
            Using d As Dialogs = ImportDialogs(Path.Combine(strFolder, "strayed.dat")).Answer("パスワードを取得できません", "OK") _
                    .Handle(Of frmPassword)("鍵インポート", Sub(f) f.btnCancel.PerformClick())
                sec.btnImportKey.PerformClick()
                Assert.Empty(d.Unexpected)
            End Using
            Assert.Null(PasswordOf(sec, "strayed.dat"))
            ' The key ring's unregistered file of the same name keeps its bytes.
            Assert.Equal(bytUnregistered, File.ReadAllBytes(strUnregistered))

            ' Third import: the password is given, but the copy into the key ring fails. That is
            ' reported as 鍵インポートエラー rather than thrown.
            Using d As Dialogs = ImportDialogs(Path.Combine(strFolder, "clash.dat")).Answer("この鍵は暗号化されていません", "OK") _
                    .Password("鍵インポート", "abcd1234").Answer("鍵インポートエラー", "OK")
                sec.btnImportKey.PerformClick()
                Assert.Equal(1, d.Texts("鍵インポートエラー"))
                Assert.Empty(d.Unexpected)
            End Using
            Assert.Null(PasswordOf(sec, "clash.dat"))
        Finally
            File.Delete(strInRing)
            File.Delete(strUnregistered)
            File.Delete(Path.Combine(KeyRing, "clash.dat"))
        End Try
        LockAndQuit(sec)
    End Sub
#End Region

#Region "自動処理"
    <Fact>
    Public Sub DefaultKeyChosenInTheRulesTabEncryptsFiles()
        Dim strPlain As String = Path.Combine(NewWorkFolder(), "memo.txt")
        File.WriteAllText(strPlain, "default key")
        Dim sec As frmConfig = StartUnlocked()
        Dim strPassword As String = CreateKey(sec, "daily")
        ' SetDefaultKey changes the selection and answers the confirmation, so EncryptFile uses
        ' daily.dat from then on.
        SetDefaultKey(sec, "daily.dat")
        Assert.True(Encrypt(sec, strPlain))
        ' OpensWith proves the file was encrypted with daily.dat and its password, not with the
        ' usual default key.
        Assert.True(OpensWith(strPlain & ".cry", "daily.dat", strPassword))
        ' The default key is set back first, because the program will not unregister the default
        ' key.
        SetDefaultKey(sec, strDefaultKey)
        Unregister(sec, "daily.dat")
        LockAndQuit(sec)
    End Sub

    <Fact>
    Public Sub FileMatchingARuleIsEncryptedAndDecryptedWithTheRulesKey()
        Dim strPlain As String = Path.Combine(NewWorkFolder(), "report-2024.txt")
        File.WriteAllText(strPlain, "rule key")
        Dim sec As frmConfig = StartUnlocked()
        Dim strPassword As String = CreateKey(sec, "rulekey")
        Using d As Dialogs = New Dialogs().File("Open", strPlain)
            sec.tbcConfig.SelectedTab = sec.tbpCryptoRule
            ' The reference button's Open dialog picks the file, and the file name alone lands in
            ' tbxAutoCryptFile.
            sec.btnFileRefer.PerformClick()
            Assert.Empty(d.Unexpected)
        End Using
        ' Only the name, not the folder, is kept, so the rule matches the file by name.
        Assert.Equal("report-2024.txt", sec.tbxAutoCryptFile.Text)
        AddRule(sec, sec.tbxAutoCryptFile.Text, "rulekey.dat")

        ' The file name matches the rule, so EncryptFile takes rulekey.dat.
        Assert.True(Encrypt(sec, strPlain))
        Assert.True(OpensWith(strPlain & ".cry", "rulekey.dat", strPassword))
        ' Decryption asks for the user password and then uses the rule's key.
        Using d As Dialogs = New Dialogs().Password("ユーザー認証", "password")
            Assert.True(sec.DecryptFile(strPlain & ".cry", True))
            Assert.Empty(d.Unexpected)
        End Using
        Assert.Equal("rule key", File.ReadAllText(strPlain))

        DeleteRule(sec, "report-2024.txt")
        Unregister(sec, "rulekey.dat")
        LockAndQuit(sec)
    End Sub

    <Fact>
    Public Sub DeletingARuleKeepsTheOtherRulesWithTheirKeys()
        Dim sec As frmConfig = StartUnlocked()
        ' Two keys and two rules, one per key, so deleting one rule can be checked against the
        ' other.
        CreateKey(sec, "alphakey")
        CreateKey(sec, "bravokey")
        AddRule(sec, "alpha-file", "alphakey.dat")
        AddRule(sec, "bravo-file", "bravokey.dat")
        DeleteRule(sec, "alpha-file")
        ' The rules are kept as comma-separated lists, so a name with a comma is refused.
        Using d As Dialogs = New Dialogs().Answer("は使用できません", "OK")
            ' The comma is refused with a message before anything is registered.
            sec.tbxAutoCryptFile.Text = "charlie,file"
            sec.cbxAutoCryptKey.SelectedItem = "alphakey.dat"
            sec.btnRegAutoCrypt.PerformClick()
            Assert.Equal(1, d.Texts("ファイル名に「,」は使用できません"))
            Assert.Empty(d.Unexpected)
        End Using
        ' Locking saves the rules, and the new session reads them back.
        LockAndQuit(sec)

        sec = StartUnlocked()
        ' Exactly one rule is left, bravo-file, and it still carries its own key.
        Dim itmRule As ListViewItem = Assert.Single(sec.lstAutoCrypt.Items.Cast(Of ListViewItem)())
        Assert.Equal("bravo-file", itmRule.Text)
        Assert.Equal("bravokey.dat", itmRule.SubItems(1).Text)
        ' Rule first, then keys, so the key list and rule list are both back as before.
        DeleteRule(sec, "bravo-file")
        Unregister(sec, "alphakey.dat")
        Unregister(sec, "bravokey.dat")
        LockAndQuit(sec)
    End Sub
#End Region

#Region "部品"
    ''' <summary>Starts the settings window and unlocks the settings with the user password.</summary>
    Private Shared Function StartUnlocked() As frmConfig
        ' Starts a mode 0 session with the start-up prompts answered and unlocks it; btnUnlock
        ' asks for the user password.
        Dim sec As frmConfig
        Using d As Dialogs = StartDialogs().Password("ユーザー認証", "password")
            sec = Start(0)
            sec.btnUnlock.PerformClick()
            Assert.Empty(d.Unexpected)
        End Using
        ' tbpKey becomes enabled only once unlocking succeeds, so this checks the password was
        ' taken.
        Assert.True(sec.tbpKey.Enabled)
        sec.tbcConfig.SelectedTab = sec.tbpKey
        Return sec
    End Function

    ''' <summary>Locks the settings, which saves them, and quits.</summary>
    Private Shared Sub LockAndQuit(ByVal sec As frmConfig)
        ' Pressing btnUnlock again locks the settings, which saves them. A disabled tbpKey
        ' confirms the lock before the window is quit.
        Using d As New Dialogs()
            sec.btnUnlock.PerformClick()
            Assert.False(sec.tbpKey.Enabled)
            Quit(sec, d)
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    ''' <summary>Creates a key through 共通鍵を作成 with an automatic password and returns it.</summary>
    Private Shared Function CreateKey(ByVal sec As frmConfig, ByVal strName As String) As String
        ' The tab is selected first so the create controls are the ones in use. Checking
        ' chkAdvanced is done before the name is typed.
        Using d As Dialogs = New Dialogs().Answer("鍵パスワードを自動生成しますか", "Yes").Answer("鍵を作成しました", "OK")
            sec.tbcConfig.SelectedTab = sec.tbpKey
            sec.chkAdvanced.Checked = True
            sec.tbxKeyFileName.Text = strName
            sec.btnCreateKey.PerformClick()
            Assert.Empty(d.Unexpected)
        End Using
        ' The password is read back from the key list under the name the program gives the file,
        ' name plus .dat.
        Return PasswordOf(sec, strName & ".dat")
    End Function

    ''' <summary>
    ''' Gives the second column's text for the first item named strKey, or Nothing when no such key
    ''' is registered. The text is there even while the column is 0 wide.
    ''' </summary>
    Private Shared Function PasswordOf(ByVal sec As frmConfig, ByVal strKey As String) As String
        For Each item As ListViewItem In sec.lstKeyList.Items
            If item.Text = strKey Then Return item.SubItems(1).Text
        Next
        Return Nothing
    End Function

    Private Shared Sub Unregister(ByVal sec As frmConfig, ByVal strKey As String)
        ' Selects only strKey, presses the unregister button and answers its confirmation with
        ' Yes. Nothing else is answered, so the default key's refusal would count as unexpected.
        Using d As Dialogs = New Dialogs().Answer("選択した鍵の登録を解除しますか", "Yes")
            sec.tbcConfig.SelectedTab = sec.tbpKey
            SelectItem(sec.lstKeyList, strKey)
            sec.btnDeleteKey.PerformClick()
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    ''' <summary>Exports our public key to a file and imports that file as the partner key "me".</summary>
    Private Shared Sub ImportOwnPublicKey(ByVal sec As frmConfig, ByVal strFolder As String)
        Dim strPubKey As String = Path.Combine(strFolder, "me.txt")
        ' chkPubKeyFile makes the public key export go to a file, so a Save As dialog follows.
        sec.chkPubKeyFile.Checked = True
        Using d As Dialogs = New Dialogs().Answer("あなたの公開鍵をエクスポートしますか", "Yes").File("Save As", strPubKey).Answer("公開鍵をファイルに出力しました", "OK")
            sec.btnExportPubKey.PerformClick()
            Assert.Empty(d.Unexpected)
        End Using
        ' The import dialog's first box gets "me", the name listed in lstPubKeyList, and its
        ' second box gets "my own key".
        Using d As Dialogs = New Dialogs().Answer("公開鍵をインポートしますか", "Yes").File("Open", strPubKey).Password("公開鍵インポート", "me", "my own key")
            sec.btnImportPubKey.PerformClick()
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    Private Shared Sub DeletePublicKey(ByVal sec As frmConfig, ByVal strName As String)
        ' Selects the partner key by its list name and answers the delete confirmation.
        Using d As Dialogs = New Dialogs().Answer("選択した公開鍵を削除しますか", "Yes")
            SelectItem(sec.lstPubKeyList, strName)
            sec.btnDeletePubKey.PerformClick()
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    ''' <summary>A new key with the password abcd1234, exported into strFolder for someone else's public key.</summary>
    Private Shared Function ExportedForSomeoneElse(ByVal strFolder As String, ByVal strName As String) As String
        Dim crp As New clsCrypto("Rijndael")
        Assert.True(crp.CreateSaltIVFile(Path.Combine(strFolder, "plain.dat")))
        crp.SaltIVFile = Path.Combine(strFolder, "plain.dat")
        crp.Password = "abcd1234"
        ' Only the public half of the new RSA key is exported with; its private half goes away
        ' with rsa.
        Using rsa As New RSACryptoServiceProvider()
            crp.ExportEncSaltIVFileWithPswd(Path.Combine(strFolder, strName), rsa.ToXmlString(False))
        End Using
        Return Path.Combine(strFolder, strName)
    End Function

    ''' <summary>Answers 鍵をインポートしますか with Yes, picks the file and stops after one import.</summary>
    Private Shared Function ImportDialogs(ByVal strPath As String) As Dialogs
        ' Answers both the 続けますか and the 続行しますか prompts with No, so the import stops after one
        ' file.
        Return New Dialogs().Answer("鍵をインポートしますか", "Yes").File("Open", strPath).Answer("続けますか", "No").Answer("続行しますか", "No")
    End Function

    Private Shared Sub SetDefaultKey(ByVal sec As frmConfig, ByVal strKey As String)
        Using d As Dialogs = New Dialogs().Answer("通常使用する鍵を変更しますか", "Yes")
            sec.tbcConfig.SelectedTab = sec.tbpCryptoRule
            ' Setting SelectedItem alone raises the change confirmation, which is answered Yes; no
            ' button press is needed.
            sec.cbxDefaultKey.SelectedItem = strKey
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    Private Shared Sub AddRule(ByVal sec As frmConfig, ByVal strFile As String, ByVal strKey As String)
        ' Fills the name and key and presses the register button; its confirmation is answered
        ' with OK.
        Using d As Dialogs = New Dialogs().Answer("を自動処理登録しますか", "OK")
            sec.tbcConfig.SelectedTab = sec.tbpCryptoRule
            sec.tbxAutoCryptFile.Text = strFile
            sec.cbxAutoCryptKey.SelectedItem = strKey
            sec.btnRegAutoCrypt.PerformClick()
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    Private Shared Sub DeleteRule(ByVal sec As frmConfig, ByVal strFile As String)
        ' Selects the rule by its file name, presses delete and answers Yes.
        Using d As Dialogs = New Dialogs().Answer("選択した自動処理をリストから削除しますか", "Yes")
            sec.tbcConfig.SelectedTab = sec.tbpCryptoRule
            SelectItem(sec.lstAutoCrypt, strFile)
            sec.btnAutoCryptDelete.PerformClick()
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    ''' <summary>Encrypts with the running window's settings, as a file put in the watch folder is.</summary>
    Private Shared Function Encrypt(ByVal sec As frmConfig, ByVal strPath As String) As Boolean
        ' The password dialog is answered if it appears but is not required to appear, since the
        ' session is already unlocked.
        Using d As Dialogs = New Dialogs().Password("ユーザー認証", "password")
            Dim blnResult As Boolean = sec.EncryptFile(strPath, False, True)
            Assert.Empty(d.Unexpected)
            Return blnResult
        End Using
    End Function

    ''' <summary>True when the key and password named decrypt the file.</summary>
    Private Shared Function OpensWith(ByVal strCry As String, ByVal strKey As String, ByVal strPassword As String) As Boolean
        Dim crp As New clsCrypto("Rijndael")
        crp.SaltIVFile = Path.Combine(KeyRing, strKey)
        crp.Password = strPassword
        ' Decrypts in key mode into a fresh folder; only the returned result matters, not the
        ' output.
        Return crp.DecryptData(strCry, Path.Combine(NewWorkFolder(), "out"), True)
    End Function
#End Region

End Class
