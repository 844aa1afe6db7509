Imports AutoCrypto
Imports System.Reflection

''' <summary>
''' Drops on the settings window, folder and drive watching and the decrypt folder, driven through
''' the window's buttons. Watcher events and the timer run on the form's thread while the test
''' pumps messages.
''' </summary>
<Collection("program")>
Public Class WatchAndDropTests

    ''' <summary>
    ''' The fixture is asked for but not kept. These tests reach the install through the shared
    ''' KeyRing, UserFolder and WatchFolder paths.
    ''' </summary>
    Public Sub New(ByVal fixture As Installed)
    End Sub

    ''' <summary>Raises the window's drop as when files from a file manager are let go over it.</summary>
    Private Shared Sub Drop(ByVal sec As frmConfig, ByVal ParamArray strPaths() As String)
        ' The data object carries the paths under the FileDrop format, the same format a file
        ' manager hands over.
        Dim e As New DragEventArgs(New DataObject(DataFormats.FileDrop, strPaths), 0, 0, 0, DragDropEffects.All, DragDropEffects.Move)
        ' OnDragDrop is protected on Control. Invoking it through reflection runs the form's
        ' DragDrop handling without a real drag.
        GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(sec, New Object() {e})
    End Sub

    ''' <summary>How many handlers the watcher's event (Created, Changed, Renamed) hands on to.</summary>
    Private Shared Function Handlers(ByVal fsw As FileSystemWatcher, ByVal strEvent As String) As Integer
        ' The first private delegate field whose name contains the event name, in any case, is
        ' taken as that event's store. If no field matches, a MissingFieldException is thrown.
        For Each fld As FieldInfo In GetType(FileSystemWatcher).GetFields(BindingFlags.NonPublic Or BindingFlags.Instance)
            If GetType([Delegate]).IsAssignableFrom(fld.FieldType) AndAlso fld.Name.IndexOf(strEvent, StringComparison.OrdinalIgnoreCase) >= 0 Then
                Dim dlg As [Delegate] = CType(fld.GetValue(fsw), [Delegate])
                ' An empty field means no handler is attached, which counts as 0.
                Return If(dlg Is Nothing, 0, dlg.GetInvocationList().Length)
            End If
        Next
        Throw New MissingFieldException("FileSystemWatcher", strEvent)
    End Function

    ''' <summary>Lets the form's events and timer run until the condition holds or the time is up.</summary>
    Private Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal intSeconds As Integer = 20) As Boolean
        Dim dteEnd As Date = Now.AddSeconds(intSeconds)
        ' The condition is checked before each pump of 100 ms. With the default of 20 seconds that
        ' allows about 200 pumps before giving up with False.
        Do Until condition()
            If Now > dteEnd Then Return False
            Pump(100)
        Loop
        Return True
    End Function

    <Fact>
    Public Sub ADroppedFileIsEncryptedWithTheKeyAndDecryptedWhenDroppedAgain()
        Dim strPlain As String = Path.Combine(NewWorkFolder(), "drop.txt")
        File.WriteAllText(strPlain, "dropped")

        Using d As Dialogs = StartDialogs().Password("ユーザー認証", "password")
            Dim sec As frmConfig = Start(0)
            Drop(sec, strPlain)
            ' The drop encrypts at once, so the .cry file is there as soon as Drop returns.
            Assert.True(File.Exists(strPlain & ".cry"))
            ' The plain file is removed, so the text checked at the end can only come from
            ' decrypting the .cry.
            File.Delete(strPlain)
            Drop(sec, strPlain & ".cry")
            Quit(sec, d)
            ' Across both drops the authentication window came up exactly once.
            Assert.Equal(1, d.Texts("AutoCrypto_ユーザー認証"))
            Assert.Empty(d.Unexpected)
        End Using
        Assert.Equal("dropped", File.ReadAllText(strPlain))
    End Sub

    <Fact>
    Public Sub PasswordOnlyDropsAskForThePasswordBothWays()
        Dim strPlain As String = Path.Combine(NewWorkFolder(), "secret.txt")
        File.WriteAllText(strPlain, "password only")

        Using d As Dialogs = StartDialogs().Answer("パスワードだけで暗号化/復号化します", "OK").Password("ユーザー認証", "password") _
                .Password("パスワードで暗号化", "abcd1234").Password("パスワードで復号化", "abcd1234")
            Dim sec As frmConfig = Start(0)
            ' With this box ticked, drops use a typed password instead of a key. One password
            ' window for encrypting and one for decrypting are then expected, each once.
            sec.chkPwdKey.Checked = True
            Drop(sec, strPlain)
            Assert.True(File.Exists(strPlain & ".cry"))
            File.Delete(strPlain)
            Drop(sec, strPlain & ".cry")
            sec.chkPwdKey.Checked = False
            Quit(sec, d)
            Assert.Equal(1, d.Texts("AutoCrypto_パスワードで暗号化"))
            Assert.Equal(1, d.Texts("AutoCrypto_パスワードで復号化"))
            Assert.Empty(d.Unexpected)
        End Using
        Assert.Equal("password only", File.ReadAllText(strPlain))
    End Sub

    <Fact>
    Public Sub ADroppedFolderIsEncryptedThenDecryptedWithItsSubfolders()
        Dim strFolder As String = NewWorkFolder()
        Dim strSub As String = Path.Combine(strFolder, "sub")
        Directory.CreateDirectory(strSub)
        File.WriteAllText(Path.Combine(strFolder, "a.txt"), "top")
        File.WriteAllText(Path.Combine(strSub, "b.txt"), "inner")

        Dim sec As frmConfig
        ' Yes to the batch question leads into the encryption confirmation.
        Using d As Dialogs = StartDialogs().Answer("フォルダ内のファイルを一括処理します", "Yes").Answer("一括暗号化確認", "OK")
            sec = Start(0)
            Drop(sec, strFolder)
            Assert.Empty(d.Unexpected)
        End Using
        ' Only the .cry files remain, at the top and in the subfolder, so the plain files were
        ' replaced.
        Assert.Equal({Path.Combine(strFolder, "a.txt.cry")}, Directory.GetFiles(strFolder))
        Assert.Equal({Path.Combine(strSub, "b.txt.cry")}, Directory.GetFiles(strSub))

        ' No to the same question brings authentication, a backup notice and the decryption
        ' confirmation instead.
        Using d As Dialogs = New Dialogs().Answer("フォルダ内のファイルを一括処理します", "No").Password("ユーザー認証", "password") _
                .Answer("バックアップの推奨", "OK").Answer("一括復号化確認", "OK")
            ' The same window is reused from the first session with a fresh set of answers.
            Drop(sec, strFolder)
            Quit(sec, d)
            Assert.Empty(d.Unexpected)
        End Using
        Assert.Equal({Path.Combine(strFolder, "a.txt")}, Directory.GetFiles(strFolder))
        Assert.Equal("inner", File.ReadAllText(Path.Combine(strSub, "b.txt")))
    End Sub

    ''' <summary>
    ''' Answering No to 「処理を続行しますか」 for a file in a subfolder stops the dropped folder
    ''' too, which then reports its failure.
    ''' </summary>
    <Fact>
    Public Sub AStopInASubfolderStopsTheDroppedFolder()
        Dim strFolder As String = NewWorkFolder()
        Dim strSub As String = Path.Combine(strFolder, "sub")
        Directory.CreateDirectory(strSub)
        ' A hidden file is not encrypted; a file made with another key password is not decrypted.
        File.WriteAllText(Path.Combine(strSub, ".hidden"), "hidden")
        ' other.txt.cry is encrypted with the user's key file but a different password, so the
        ' session's decryption of it cannot succeed.
        Dim crp As New clsCrypto("Rijndael")
        crp.SaltIVFile = Path.Combine(KeyRing, Environment.UserName & ".dat")
        crp.Password = "abcd1234"
        File.WriteAllText(Path.Combine(strFolder, "other.txt"), "other")
        Assert.True(crp.EncryptData(Path.Combine(strFolder, "other.txt"), Path.Combine(strSub, "other.txt.cry"), True))
        ' The source is deleted so only the subfolder's files take part.
        File.Delete(Path.Combine(strFolder, "other.txt"))

        Dim sec As frmConfig
        Using d As Dialogs = StartDialogs().Answer("フォルダ内のファイルを一括処理します", "Yes").Answer("一括暗号化確認", "OK") _
                .Answer("の暗号化に失敗しました。処理を続行しますか", "No").Answer("フォルダで暗号化に失敗しました", "No")
            sec = Start(0)
            Drop(sec, strFolder)
            Assert.Equal(1, d.Texts("フォルダで暗号化に失敗しました"))
            Assert.Empty(d.Unexpected)
        End Using

        Using d As Dialogs = New Dialogs().Answer("フォルダ内のファイルを一括処理します", "No").Password("ユーザー認証", "password") _
                .Answer("バックアップの推奨", "OK").Answer("一括復号化確認", "OK") _
                .Handle(Of frmPassword)("復号化再試行", Sub(f) f.btnCancel.PerformClick()) _
                .Answer("の復号化に失敗しました。処理を続行しますか", "No").Answer("フォルダで復号化に失敗しました", "No")
            Drop(sec, strFolder)
            Quit(sec, d)
            Assert.Equal(1, d.Texts("フォルダで復号化に失敗しました"))
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    ''' <summary>
    ''' The folder confirmation promises keys chosen automatically, so ticking 「パスワードだけで
    ''' 暗号化/復号化」 for file drops must not turn folder decryption into password decryption.
    ''' </summary>
    <Fact>
    Public Sub FolderDecryptionKeepsToTheKeysWhenDropsArePasswordOnly()
        Dim strFolder As String = NewWorkFolder()
        Dim strPlain As String = Path.Combine(strFolder, "keyed.txt")
        File.WriteAllText(strPlain, "keyed")

        Using d As Dialogs = StartDialogs().Password("ユーザー認証", "password").Answer("フォルダ内のファイルを一括処理します", "No") _
                .Answer("バックアップの推奨", "OK").Answer("一括復号化確認", "OK")
            Dim sec As frmConfig = Start(0)
            ' Dropping the single file encrypts it with the keys, which brings the authentication
            ' answered above.
            Drop(sec, strPlain)
            File.Delete(strPlain)
            ' With the password box ticked, a folder drop must still decrypt with keys. No
            ' password window is answered here, so one would show up in Unexpected.
            sec.chkPwdKey.Checked = True
            Drop(sec, strFolder)
            sec.chkPwdKey.Checked = False
            Quit(sec, d)
            Assert.Empty(d.Unexpected)
        End Using
        ' The text came back with the key.
        Assert.Equal("keyed", File.ReadAllText(strPlain))
    End Sub

    <Fact>
    Public Sub AFileSavedIntoAPickedWatchFolderIsEncrypted()
        Dim strFolder As String = NewWorkFolder()
        Dim strPlain As String = Path.Combine(strFolder, "saved.txt")

        Dim sec As frmConfig
        Using d As Dialogs = StartDialogs().Password("ユーザー認証", "password").Answer("フォルダ監視を解除しますか", "Yes") _
                .Answer("監視フォルダをリセットしますか", "Yes").Answer("監視フォルダを変更しました", "OK").Answer("フォルダ監視を開始しますか", "Yes") _
                .Answer("監視ドライブを変更しました", "OK").Answer("監視ドライブをリセットしますか", "Yes") _
                .Answer("復号化フォルダを変更しました", "OK").Answer("復号化フォルダをリセットしますか", "Yes")
            sec = Start(0)
            ' Every folder pick in this session returns the work folder. The same dialog serves
            ' the watch folder, watch drive and decrypt folder buttons, as the asserts that follow
            ' show.
            d.Folder(sec.fdlgWatchFolder, strFolder)
            ' The settings are unlocked before watching is ended and the folder is cleared.
            sec.btnUnlock.PerformClick()
            sec.btnWatchEnd.PerformClick()
            sec.btnFolderClear.PerformClick()
            Assert.Equal("", sec.tbxWatchFolder.Text)
            ' With no watch folder, a watch drive or a decrypt folder conflicts with none.
            sec.btnWatchDrive.PerformClick()
            Assert.Equal(strFolder, sec.tbxWatchDrive.Text)
            sec.btnDriveClear.PerformClick()
            sec.btnDecryptFolder.PerformClick()
            Assert.Equal(strFolder, sec.tbxDecryptFolder.Text)
            sec.btnDecryptFolderClear.PerformClick()
            Assert.Equal("", sec.tbxDecryptFolder.Text)
            sec.btnWatchFolder.PerformClick()
            ' Watching starts on the picked folder.
            sec.btnWatchStart.PerformClick()
            Assert.Equal("AutoCrypto_監視中", sec.Text)
            File.WriteAllText(strPlain, "watched")
            ' WaitFor pumps messages, so the watcher's handler runs. It encrypts the saved file
            ' and removes the plain one.
            Assert.True(WaitFor(Function() File.Exists(strPlain & ".cry") AndAlso Not File.Exists(strPlain)))
            sec.btnWatchEnd.PerformClick()
            Assert.Empty(d.Unexpected)
        End Using
        ' The installed watch folder is picked again, and locking saves it.
        Using d As Dialogs = New Dialogs().Answer("監視フォルダを変更しました", "OK").Answer("フォルダ監視を開始しますか", "Yes")
            ' The installed watch folder is picked again, so later tests find watching where setup
            ' put it.
            d.Folder(sec.fdlgWatchFolder, WatchFolder)
            sec.btnWatchFolder.PerformClick()
            sec.btnWatchStart.PerformClick()
            sec.btnUnlock.PerformClick()
            Quit(sec, d)
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    <Fact>
    Public Sub AWatchedDriveEncryptsSavedFilesAndPausesOnRequest()
        Dim strDrive As String = NewWorkFolder()
        Dim strFirst As String = Path.Combine(strDrive, "first.txt")
        Dim strSecond As String = Path.Combine(strDrive, "second.txt")

        Using d As Dialogs = StartDialogs().Password("ユーザー認証", "password").Answer("フォルダ監視を解除しますか", "Yes") _
                .Answer("監視ドライブを変更しました", "OK").Answer("フォルダ監視を開始しますか", "Yes") _
                .Answer("秒の間中断します", "OK").Answer("監視ドライブをリセットしますか", "Yes")
            Dim sec As frmConfig = Start(0)
            ' The drive pick returns the new work folder.
            d.Folder(sec.fdlgWatchFolder, strDrive)
            sec.btnUnlock.PerformClick()
            sec.btnWatchEnd.PerformClick()
            sec.btnWatchDrive.PerformClick()
            Assert.Equal(strDrive, sec.tbxWatchDrive.Text)
            sec.btnWatchStart.PerformClick()
            ' The timer starts the drive watch on its tenth tick.
            Assert.True(WaitFor(Function() sec.btnDriveWatchStop.Enabled))
            File.WriteAllText(strFirst, "drive")
            Assert.True(WaitFor(Function() File.Exists(strFirst & ".cry") AndAlso Not File.Exists(strFirst)))

            ' The pause is confirmed by a 「秒の間中断します」 box and by the label text.
            sec.btnDriveWatchStop.PerformClick()
            Assert.Equal("ドライブの監視を中断しました", sec.lblDriveWatchStop.Text)
            File.WriteAllText(strSecond, "paused")
            ' Three seconds of pumping give the watcher time. The paused watch must leave the
            ' second file plain.
            Pump(3000)
            Assert.True(File.Exists(strSecond))

            sec.btnWatchEnd.PerformClick()
            ' The drive is cleared before watching restarts and the settings are locked again.
            sec.btnDriveClear.PerformClick()
            Assert.Equal("", sec.tbxWatchDrive.Text)
            sec.btnWatchStart.PerformClick()
            sec.btnUnlock.PerformClick()
            Quit(sec, d)
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    ''' <summary>
    ''' A file still held open when it lands in the watch folder cannot be encrypted then; it is
    ''' queued, and the timer encrypts it once it is closed. A timer pass that cannot encrypt it,
    ''' here for want of its key, keeps it for a later pass.
    ''' </summary>
    <Fact>
    Public Sub TheTimerEncryptsAWatchedFileOnceItIsClosed()
        ' A unique name keeps this file apart from others in the shared watch folder.
        Dim strPlain As String = Path.Combine(WatchFolder, "held-" & Guid.NewGuid().ToString("N") & ".txt")
        Dim strKey As String = Path.Combine(KeyRing, Environment.UserName & ".dat")

        Using d As Dialogs = StartDialogs().Answer("が鍵ホルダにありません", "OK")
            Dim sec As frmConfig = Start(0)
            Try
                ' FileShare.None keeps every other open out, so the watcher cannot encrypt the
                ' file while it is held.
                Using fs As New FileStream(strPlain, FileMode.Create, FileAccess.Write, FileShare.None)
                    fs.Write(New Byte() {65, 66, 67}, 0, 3)
                    fs.Flush()
                    Pump(3000)
                    Assert.False(File.Exists(strPlain & ".cry"))
                    ' The key file is moved away before the stream closes, so the timer's first
                    ' pass after closing finds no key.
                    File.Move(strKey, strKey & ".away")
                End Using
                ' The missing-key message shows that the timer tried, and the file is still kept
                ' afterwards.
                Assert.True(WaitFor(Function() d.Texts("が鍵ホルダにありません") > 0, 30))
                Pump(3000)
                Assert.True(File.Exists(strPlain))
            Finally
                ' The key is put back even if an assertion failed, so later tests still have it.
                File.Move(strKey & ".away", strKey)
            End Try
            ' A later timer pass, now with the key, encrypts the file and removes the plain one.
            Assert.True(WaitFor(Function() File.Exists(strPlain & ".cry") AndAlso Not File.Exists(strPlain), 30))
            Quit(sec, d)
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

    <Fact>
    Public Sub CryFilesSavedRenamedOrTimedIntoTheDecryptFolderAreDecrypted()
        Dim strWork As String = NewWorkFolder()
        Dim strDecrypt As String = NewWorkFolder()
        Using d As Dialogs = StartDialogs()
            ' The first session only makes four .cry files with EncryptFile. It is disposed before
            ' the second session starts.
            Dim sec3 As frmConfig = Start(3)
            For Each strName As String In {"saved", "renamed", "timed", "raised"}
                File.WriteAllText(Path.Combine(strWork, strName & ".txt"), strName)
                Assert.True(sec3.EncryptFile(Path.Combine(strWork, strName & ".txt"), False, True))
            Next
            sec3.Dispose()
        End Using

        Using d As Dialogs = StartDialogs().Password("ユーザー認証", "password").Answer("フォルダ監視を解除しますか", "Yes") _
                .Answer("復号化フォルダを変更しました", "OK").Answer("フォルダ監視を開始しますか", "Yes") _
                .Answer("復号化フォルダをリセットしますか", "Yes")
            Dim sec As frmConfig = Start(0)
            d.Folder(sec.fdlgWatchFolder, strDecrypt)
            sec.btnUnlock.PerformClick()
            sec.btnWatchEnd.PerformClick()
            sec.btnDecryptFolder.PerformClick()
            Assert.Equal(strDecrypt, sec.tbxDecryptFolder.Text)
            ' renamed.cry arrives before watching starts. Its later rename to .txt.cry is what has
            ' to be noticed.
            File.Move(Path.Combine(strWork, "renamed.txt.cry"), Path.Combine(strDecrypt, "renamed.cry"))
            ' Password-only drops leave the decrypt folder to the keys.
            sec.chkPwdKey.Checked = True
            sec.btnWatchStart.PerformClick()
            ' A copy creates the file, so the decrypt folder's watcher sees it arrive.
            File.Copy(Path.Combine(strWork, "saved.txt.cry"), Path.Combine(strDecrypt, "saved.txt.cry"))
            Assert.True(WaitFor(Function() File.Exists(Path.Combine(strDecrypt, "saved.txt"))))
            File.Move(Path.Combine(strDecrypt, "renamed.cry"), Path.Combine(strDecrypt, "renamed.txt.cry"))
            Assert.True(WaitFor(Function() File.Exists(Path.Combine(strDecrypt, "renamed.txt"))))

            ' 「タイマーで監視」: change events are left alone and the timer decrypts, also while
            ' the watch folder is away.
            sec.btnWatchEnd.PerformClick()
            ' Watching restarts with the timer box ticked, so from here the timer does the
            ' decrypting.
            sec.chkTimerWatch.Checked = True
            sec.btnWatchStart.PerformClick()
            ' The watch folder is moved away while the timer works, and it is moved back before
            ' the assert so a failure does not leave it missing.
            Directory.Move(WatchFolder, WatchFolder & "-away")
            File.Copy(Path.Combine(strWork, "timed.txt.cry"), Path.Combine(strDecrypt, "timed.txt.cry"))
            Dim blnTimed As Boolean = WaitFor(Function() File.Exists(Path.Combine(strDecrypt, "timed.txt")))
            Directory.Move(WatchFolder & "-away", WatchFolder)
            Assert.True(blnTimed)

            ' With watching ended, the copy below raises nothing that gets handled. The Renamed
            ' event is raised by hand instead.
            sec.btnWatchEnd.PerformClick()
            ' Mono reports a rename as Created; the Renamed event that Windows raises has its own
            ' handler on the decrypt folder's watcher.
            File.Copy(Path.Combine(strWork, "raised.txt.cry"), Path.Combine(strDecrypt, "raised.txt.cry"))
            ' OnRenamed is protected on FileSystemWatcher. Invoking it hands the event to the
            ' decrypt folder watcher's handlers, with raised.tmp as the old name.
            GetType(FileSystemWatcher).GetMethod("OnRenamed", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                .Invoke(sec.fswWatcherD, {New RenamedEventArgs(WatcherChangeTypes.Renamed, strDecrypt, "raised.txt.cry", "raised.tmp")})
            Assert.True(WaitFor(Function() File.Exists(Path.Combine(strDecrypt, "raised.txt"))))
            ' Watching was started three times, and each event still reaches its handler once.
            Assert.Equal(1, Handlers(sec.fswWatcher, "Created"))
            Assert.Equal(1, Handlers(sec.fswWatcherD, "Created"))
            Assert.Equal(1, Handlers(sec.fswWatcherD, "Renamed"))
            sec.chkTimerWatch.Checked = False
            sec.chkPwdKey.Checked = False
            ' The decrypt folder is cleared, watching restarts and the settings are locked,
            ' leaving things as setup made them.
            sec.btnDecryptFolderClear.PerformClick()
            Assert.Equal("", sec.tbxDecryptFolder.Text)
            sec.btnWatchStart.PerformClick()
            sec.btnUnlock.PerformClick()
            Quit(sec, d)
            Assert.Empty(d.Unexpected)
        End Using
        ' Each decrypted file holds its own name as text, and no .cry copy is left beside it.
        For Each strName As String In {"saved", "renamed", "timed", "raised"}
            Assert.Equal(strName, File.ReadAllText(Path.Combine(strDecrypt, strName & ".txt")))
            Assert.False(File.Exists(Path.Combine(strDecrypt, strName & ".txt.cry")))
        Next
    End Sub

    <Fact>
    Public Sub TheConfigFolderIsRefusedAsWatchFolderWithItsMessage()
        Using d As Dialogs = StartDialogs().Answer("フォルダ監視を解除しますか", "Yes") _
                .Answer("設定を保存するフォルダを監視することはできません", "OK").Answer("フォルダ監視を開始しますか", "Yes")
            Dim sec As frmConfig = Start(0)
            ' The folder dialog offers the settings folder as the watch folder.
            d.Folder(sec.fdlgWatchFolder, UserFolder)
            sec.btnWatchEnd.PerformClick()
            sec.btnWatchFolder.PerformClick()
            ' The refusal keeps the previous watch folder.
            Assert.Equal(WatchFolder, sec.tbxWatchFolder.Text)
            ' Watching restarts on the installed folder.
            sec.btnWatchStart.PerformClick()
            Quit(sec, d)
            Assert.Equal(1, d.Texts("設定を保存するフォルダを監視することはできません"))
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

End Class
