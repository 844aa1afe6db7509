Imports AutoCrypto
Imports Microsoft.Win32

''' <summary>
''' The settings window's own jobs: lock and unlock, the basic and user tabs, help and the menus.
''' Each test gets back the settings file, the config key and the three folder settings as they
''' were, so that the next test finds the first-run setup.
''' </summary>
<Collection("program")>
Public Class SettingsWindowTests
    Implements IDisposable

    Private ReadOnly strConfigFile As String = Path.Combine(UserFolder, Environment.UserName & ".cry")
    Private ReadOnly strConfigKey As String = Path.Combine(KeyRing, "ConfigKey.dat")
    ''' <summary>
    ''' A new folder for each test instance holds the copies that Dispose restores.
    ''' </summary>
    Private ReadOnly strKept As String = NewWorkFolder()

    Public Sub New(ByVal fixture As Installed)
        ' File.Copy throws if either file is missing, so each test needs the settings file and
        ' config key to exist first.
        File.Copy(strConfigFile, Path.Combine(strKept, "config"))
        File.Copy(strConfigKey, Path.Combine(strKept, "key"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Overwriting puts back the original files, even where a test deleted or replaced them.
        File.Copy(Path.Combine(strKept, "config"), strConfigFile, True)
        File.Copy(Path.Combine(strKept, "key"), strConfigKey, True)
        ' The folder settings are written back because a folder test points all three elsewhere.
        ' Without this, later tests would start in that folder.
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\AutoCrypto", True)
            key.SetValue("UserFolder", UserFolder)
            key.SetValue("ConfigFolder", UserFolder)
            key.SetValue("ACKeyRing", KeyRing)
        End Using
    End Sub

    ''' <summary>Each password dialog whose title holds match gets the next entry in both boxes and OK; then Cancel.</summary>
    Private Shared Function Passwords(ByVal d As Dialogs, ByVal match As String, ByVal ParamArray entries() As String) As Dialogs
        ' The handler peeks at an entry and then dequeues it, so one entry fills both boxes. With
        ' "wrong123","password", the first dialog gets wrong123, the second gets password, and a
        ' third is cancelled.
        Dim q As New Queue(Of String)(entries)
        Return d.Handle(Of frmPassword)(match,
            Sub(f)
                If q.Count = 0 Then
                    f.btnCancel.PerformClick()
                Else
                    f.tbxPassword.Text = q.Peek()
                    f.tbxPasswordCheck.Text = q.Dequeue()
                    f.btnOK.PerformClick()
                End If
            End Sub)
    End Function

    Private Shared Function Locked(ByVal sec As frmConfig) As Boolean
        ' The lock is judged by whether tab 3 is disabled.
        Return Not sec.tbcConfig.TabPages(3).Enabled
    End Function

    ''' <summary>Presses a button of the user tab, which shows that tab first as a user would.</summary>
    Private Shared Sub UserTab(ByVal sec As frmConfig, ByVal btn As Button)
        ' Index 4 is the user tab.
        sec.tbcConfig.SelectedIndex = 4
        btn.PerformClick()
    End Sub

    <Fact>
    Public Sub UnlockTakesTheUserPasswordAndLockSavesTheSettings()
        Using d As Dialogs = Passwords(StartDialogs().Answer("パスワードが違います", "OK"), "ユーザー認証", "wrong123", "password")
            Dim sec As frmConfig = Start(0)
            ' A new start is locked.
            Assert.True(Locked(sec))
            sec.btnUnlock.PerformClick()
            ' The first entry is wrong, so the settings stay locked and one error message is
            ' shown.
            Assert.True(Locked(sec))
            Assert.Equal(1, d.Texts("パスワードが違います"))
            sec.btnUnlock.PerformClick()
            Assert.False(Locked(sec))
            Assert.True(sec.tbcConfig.TabPages(4).Enabled)
            ' The file is deleted so that its return proves the lock wrote it.
            File.Delete(strConfigFile)
            sec.btnUnlock.PerformClick()
            Assert.True(Locked(sec))
            Assert.False(sec.tbcConfig.TabPages(4).Enabled)
            Assert.True(File.Exists(strConfigFile))
            Quit(sec, d)
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    <Fact>
    Public Sub BasicAndUserOptionsOutliveLockAndANewStart()
        ' Ticking the reset-after-10-failures box asks whether backups exist; so does a start that loads it ticked.
        Using d As Dialogs = Passwords(StartDialogs().Answer("設定ファイルバックアップ確認", "Yes"), "ユーザー認証", "password")
            Dim sec As frmConfig = Start(0)
            ' These are the first-run values, which the restored settings file gives to every
            ' test.
            Assert.True(sec.chkRetry.Checked)
            Assert.False(sec.chkEncryptAutho.Checked)
            sec.btnUnlock.PerformClick()
            sec.chkRetry.Checked = False
            sec.chkEncryptAutho.Checked = True
            sec.chkAuthoErrAllowance.Checked = True
            sec.chkEscapeUserCheck.Checked = True
            ' This locks and saves, so the new start below must load all four changes.
            sec.btnUnlock.PerformClick()
            Quit(sec, d)

            sec = Start(0)
            Assert.False(sec.chkRetry.Checked)
            Assert.True(sec.chkEncryptAutho.Checked)
            Assert.True(sec.chkAuthoErrAllowance.Checked)
            Assert.True(sec.chkEscapeUserCheck.Checked)
            Quit(sec, d)
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    <Fact>
    Public Sub PasswordsChangeOnTheUserTabAndTheSettingsPasswordThenUnlocks()
        Using d As Dialogs = StartDialogs().Answer("パスワード分割", "Yes").Answer("パスワードを変更しました", "OK").Answer("パスワードが違います", "OK")
            ' All four handlers are added to the same dialog set, each with its own queue.
            Passwords(d, "ユーザー認証", "password")
            Passwords(d, "ユーザーパスワード変更", "newpass1")
            Passwords(d, "設定パスワード変更", "admin123")
            ' The first settings unlock on the second start gets the user password and is refused.
            ' The second gets the settings password.
            Passwords(d, "管理者認証", "newpass1", "admin123")
            Dim sec As frmConfig = Start(0)
            sec.btnUnlock.PerformClick()
            ' This changes the user password to newpass1. The button below sets the settings
            ' password to admin123.
            UserTab(sec, sec.btnUserPassword)
            UserTab(sec, sec.btnConfigPassword)
            sec.btnUnlock.PerformClick()
            ' Locked with its own settings password, the user tab keeps only the user password.
            Assert.True(sec.tbcConfig.TabPages(4).Enabled)
            Assert.True(sec.btnUserPassword.Enabled)
            Assert.False(sec.btnConfigFolder.Enabled)
            Quit(sec, d)

            sec = Start(0)
            sec.btnUnlock.PerformClick()
            Assert.True(Locked(sec))
            ' Exactly one refusal shows that the user password no longer unlocks the settings.
            Assert.Equal(1, d.Texts("パスワードが違います"))
            sec.btnUnlock.PerformClick()
            Assert.False(Locked(sec))
            sec.btnUnlock.PerformClick()
            Quit(sec, d)
            ' The user-authentication title appears only once: at the first unlock, before a
            ' settings password existed.
            Assert.Equal(1, d.Texts("AutoCrypto_ユーザー認証"))
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    <Fact>
    Public Sub AUserPasswordChangedWhileLockedOutlivesANewStart()
        Using d As Dialogs = StartDialogs().Answer("パスワード分割", "Yes").Answer("パスワードを変更しました", "OK")
            ' The queue holds one entry per expected user-authentication prompt. The last entry,
            ' newpass2, is the password set while locked.
            Passwords(d, "ユーザー認証", "password", "password", "newpass2")
            Passwords(d, "設定パスワード変更", "admin123")
            Passwords(d, "ユーザーパスワード変更", "newpass2")
            Dim sec As frmConfig = Start(0)
            sec.btnUnlock.PerformClick()
            UserTab(sec, sec.btnConfigPassword)
            sec.btnUnlock.PerformClick()
            UserTab(sec, sec.btnUserPassword)
            ' The change made while locked must report success once.
            Assert.Equal(1, d.Texts("ユーザーパスワードを変更しました"))
            Quit(sec, d)

            ' The next change asks for the user password first: the one set while locked.
            sec = Start(0)
            UserTab(sec, sec.btnUserPassword)
            ' Two change dialogs in all: one before the restart and one after.
            Assert.Equal(2, d.Texts("AutoCrypto_ユーザーパスワード変更"))
            Quit(sec, d)
            ' No refusal means newpass2 was accepted after the restart.
            Assert.Equal(0, d.Texts("パスワードが違います"))
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    <Fact>
    Public Sub WrongSettingsPasswordsAreCountedAndTheLimitResetsTheSettings()
        Using d As Dialogs = StartDialogs().Answer("パスワード分割", "Yes").Answer("パスワードを変更しました", "OK").Answer("設定ファイルバックアップ確認", "Yes")
            Passwords(d, "ユーザー認証", "password")
            Passwords(d, "設定パスワード変更", "admin123")
            ' After one wrong entry and the right one, ten wrong entries remain for the ten tries
            ' below.
            Passwords(d, "管理者認証", "wrong001", "admin123", "wrong002", "wrong003", "wrong004", "wrong005", "wrong006", "wrong007", "wrong008", "wrong009", "wrong010", "wrong011")
            d.Answer("パスワードが違います", "OK").Answer("もう一度認証に失敗すると", "OK").Answer("許容限度に達しました", "OK")
            Dim sec As frmConfig = Start(0)
            sec.btnUnlock.PerformClick()
            ' With this box ticked, failures are counted on lblCountAuthoErr.
            sec.chkAuthoErrAllowance.Checked = True
            UserTab(sec, sec.btnConfigPassword)
            sec.btnUnlock.PerformClick()

            sec.btnUnlock.PerformClick()
            Assert.True(Locked(sec))
            Assert.Contains("1 回", sec.lblCountAuthoErr.Text)
            sec.btnUnlock.PerformClick()
            Assert.False(Locked(sec))
            ' A successful unlock clears the count.
            Assert.Equal("", sec.lblCountAuthoErr.Text)
            sec.btnUnlock.PerformClick()

            For intTry As Integer = 1 To 10
                ' Ten wrong entries in a row give the warning once and then reach the limit.
                sec.btnUnlock.PerformClick()
            Next
            Assert.Equal(1, d.Texts("もう一度認証に失敗すると"))
            Assert.Equal(1, d.Texts("許容限度に達しました"))
            ' Reaching the limit closes the window and deletes both the config key and the
            ' settings file. Dispose puts them back.
            Assert.True(sec.IsDisposed)
            Assert.False(File.Exists(strConfigKey))
            Assert.False(File.Exists(strConfigFile))
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    <Fact>
    Public Sub FoldersMoveThroughTheFolderDialogAndTheNextStartUsesThem()
        Dim strFolder As String = NewWorkFolder()
        Dim strNewRing As String = Path.Combine(strFolder, "ACKeyRing")
        Using d As Dialogs = Passwords(StartDialogs(), "ユーザー認証", "password")
            d.Answer("作業フォルダを変更しますか", "OK").Answer("設定保存フォルダを変更しますか", "OK").Answer("設定ファイルを削除しますか", "No")
            ' The key ring is copied and the old one kept, so both rings hold the user's key file.
            d.Answer("鍵ホルダを変更しますか", "OK").Answer("鍵ホルダについて", "OK").Answer("コピーしますか", "Yes").Answer("元の鍵は削除しますか", "No").Answer("をコピーしました", "OK")
            Dim sec As frmConfig = Start(0)
            ' All three folder buttons share this folder dialog, so each gets strFolder.
            d.Folder(sec.fdlgWatchFolder, strFolder)
            sec.btnUnlock.PerformClick()
            UserTab(sec, sec.btnUserFolder)
            UserTab(sec, sec.btnConfigFolder)
            UserTab(sec, sec.btnKeyRing)
            sec.btnUnlock.PerformClick()
            Assert.True(File.Exists(Path.Combine(strFolder, Environment.UserName & ".cry")))
            ' The ring is placed in an ACKeyRing subfolder of the chosen folder, not in the folder
            ' itself.
            Assert.True(File.Exists(Path.Combine(strNewRing, "ConfigKey.dat")))
            Assert.True(File.Exists(Path.Combine(strNewRing, Environment.UserName & ".dat")))
            ' The original key stays because the delete question was answered No.
            Assert.True(File.Exists(Path.Combine(KeyRing, Environment.UserName & ".dat")))
            Quit(sec, d)

            sec = Start(0)
            ' The next start reads the three folders back. Dispose resets the registry values
            ' afterwards.
            Assert.Equal(strFolder, sec.tbxUserFolder.Text)
            Assert.Equal(strFolder, sec.tbxConfigFolder.Text)
            Assert.Equal(strNewRing, sec.tbxKeyRing.Text)
            Assert.Equal("AutoCrypto_監視中", sec.Text)
            Quit(sec, d)
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    <Fact>
    Public Sub BackupsCopyTheSettingsFileAndTheKeyRing()
        Dim strFolder As String = NewWorkFolder()
        Dim strBackup As String = Path.Combine(strFolder, "settings.cry")
        Using d As Dialogs = Passwords(StartDialogs(), "ユーザー認証", "password")
            ' Each backup has its own answers: a file for the settings, and a copy of the key ring
            ' into the chosen folder.
            d.Answer("バックアップをとりますか", "OK").File("Save As", strBackup).Answer("バックアップを以下の場所に保存しました", "OK").Answer("をコピーしました", "OK")
            Dim sec As frmConfig = Start(0)
            d.Folder(sec.fdlgWatchFolder, strFolder)
            sec.btnUnlock.PerformClick()
            UserTab(sec, sec.btnConfigBakUp)
            UserTab(sec, sec.btnKeyBackUp)
            sec.btnUnlock.PerformClick()
            Quit(sec, d)
            Assert.Empty(d.Unexpected)
        End Using
        Assert.True(File.Exists(strBackup))
        ' Both ring files must be byte-for-byte copies of the originals.
        Assert.Equal(File.ReadAllBytes(strConfigKey), File.ReadAllBytes(Path.Combine(strFolder, "ACKeyRing", "ConfigKey.dat")))
        Assert.Equal(File.ReadAllBytes(Path.Combine(KeyRing, Environment.UserName & ".dat")), File.ReadAllBytes(Path.Combine(strFolder, "ACKeyRing", Environment.UserName & ".dat")))
    End Sub

    <Fact>
    Public Sub HelpOpensTheHelpPageBesideTheProgram()
        Dim strFolder As String = NewWorkFolder()
        Dim strRecord As String = Path.Combine(strFolder, "opened")
        ' This registers a text/html handler whose command writes the full path of the opened file
        ' to strRecord.
        CommandLineTests.Associate(strFolder, "text/html", "readlink -f ""$1"" > """ & strRecord & """")
        Using d As Dialogs = StartDialogs()
            Dim sec As frmConfig = Start(0)
            sec.mnuHelp.PerformClick()
            Dim dteEnd As Date = Now.AddSeconds(10)
            ' The page is opened by another process, so the loop waits up to ten seconds while
            ' pumping for the record to appear.
            Do Until File.Exists(strRecord) OrElse Now > dteEnd
                Pump(100)
            Loop
            Quit(sec, d)
            Assert.Empty(d.Unexpected)
        End Using
        ' The help page must be AutoCryptoHELP.htm, taken from the folder of the program's own
        ' assembly.
        Assert.Equal(Path.Combine(Path.GetDirectoryName(GetType(frmConfig).Assembly.Location), "AutoCryptoHELP.htm"), File.ReadAllText(strRecord).Trim())
    End Sub

    <Fact>
    Public Sub HideShowAndQuitFromTheMenusKeepTheWindowPosition()
        Using d As Dialogs = StartDialogs().Answer("終了しますか", "Yes")
            Dim sec As frmConfig = Start(0)
            sec.mnuHide.PerformClick()
            Assert.False(sec.Visible)
            sec.ctmShow.PerformClick()
            Assert.True(sec.Visible)
            ' The window is moved so that the next start can show whether quitting saved the
            ' position.
            sec.Location = New Drawing.Point(123, 77)
            ' Quitting from the context menu asks for confirmation. The Yes answer disposes the
            ' window.
            sec.ctmQuit.PerformClick()
            Assert.True(sec.IsDisposed)

            sec = Start(0)
            ' The new window must open at the position it had when quit.
            Assert.Equal(New Drawing.Point(123, 77), sec.Location)
            Quit(sec, d)
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

End Class
