' Decrypts encrypted files into the user folder and reacts to folder-watcher events by encrypting
' or decrypting the files involved. The decrypt procedures put a key file and password into
' crpCrypto through the shared fields strCurrentKeyFile, strCurrentKeyPath and strPassword. Around
' each run they write a registry stamp under c_DecryptFilesSubKey, first an expiry 30 days ahead
' and then the current time. PauseWatch reads that stamp, so OnChanged ignores files this code has
' just written. Failed silent decryptions are recorded under c_DecryptQueueSubKey, which
' IsAutoDecryptableFile reads, and WatchEncryptFiles works through the encryption queue with
' tmrDriveWatch stopped.
Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

#Region "復号化実行処理(スプラッシュなし)"
    'スプラッシュを表示せずに復号化を実行する。
    Private Function DecryptExecutionNoSplash(ByVal strFullPath As String, ByVal blnHoldSource As Boolean) As Boolean
        ' Stays False unless both decryption and the file swap succeed; the caller only sees this
        ' flag, because every failure path, including exceptions, ends as False.
        Dim blnResult As Boolean

        Try
            Dim strOutputPath As String
            Dim strTargetFileName As String
            Dim strFileName As String = GetFileNameByFullPath(strFullPath)
            ' Drops the last four characters of the encrypted name to get the plain name; for
            ' example, a 14-character name keeps its first 10. A name shorter than four characters
            ' gives Mid a negative length, which raises an error that the Catch turns into False.
            strTargetFileName = Mid(strFileName, 1, Len(strFileName) - 4)
            strOutputPath = strUserFolder & IO.Path.DirectorySeparatorChar & strTargetFileName

            '同名ファイルが存在する場合は乱数を付加する
            If IO.File.Exists(strOutputPath) Then
                Randomize()
                ' Builds a three-digit prefix whose first digit is 1 to 9 and whose other two are
                ' 0 to 8, for example "512", giving "512" & strTargetFileName. Existence is
                ' checked only once, so a prefixed name can still collide.
                Dim strRandom As String = CStr(Int(9 * Rnd() + 1)) & CStr(Int(9 * Rnd())) & CStr(Int(9 * Rnd()))
                strOutputPath = strUserFolder & IO.Path.DirectorySeparatorChar & strRandom & strTargetFileName
            End If

            ' The third argument is True here, the same flag RetryDecrypt passes as blnUseKey when
            ' a key file rather than a bare password is chosen.
            If crpCrypto.DecryptData(strFullPath, strOutputPath, True) Then
                If SwapFiles(strFullPath, strOutputPath, blnHoldSource, True) Then
                    blnResult = True
                Else
                    ' A decrypted file that could not be swapped into place is deleted so no stray
                    ' plain copy stays in the user folder.
                    blnResult = False
                    If IO.File.Exists(strOutputPath) Then
                        IO.File.Delete(strOutputPath)
                    End If
                End If
            Else
                ' A failed decryption may still have created a partial output file, so it is
                ' removed here as well.
                blnResult = False
                If IO.File.Exists(strOutputPath) Then
                    IO.File.Delete(strOutputPath)
                End If
            End If

            '失敗した場合は復号化キューに登録する
            If blnResult = False AndAlso GetSetting("AutoCrypto", c_DecryptQueueSubKey, strFullPath, "") = "" Then
                ' The value is written only when no entry exists, so it keeps the time of the
                ' first failure; IsAutoDecryptableFile measures its 300-second window from that
                ' time.
                SaveSetting("AutoCrypto", c_DecryptQueueSubKey, strFullPath, CStr(Now))
            End If

            Return blnResult

        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "復号化処理"
    ''' <summary>
    ''' Returns 0 on success, 1 on failure and 2 when a check declines the file. It shows message
    ''' boxes for a missing or unregistered key and for exceptions, and uses the splash-showing
    ''' DecryptExecution.
    ''' </summary>
    Private Function DecryptProc(ByVal strFullPath As String, ByVal blnHoldSource As Boolean, ByVal blnSingleAutho As Boolean) As Integer

        '返り値
        '0=正常終了
        '1=異常終了
        '2=処理を行わない

        Dim intResult As Integer = 1
        Dim strTargetFileName As String
        Dim strFileName As String
        Dim dtmExpireFile As Date

        Try
            ' The three checks run in this order, and the first one to fail returns 2 before any
            ' shared key field changes.
            If Not FileAccessCheck(strFullPath) Then Return 2

            If Not DecryptPreCheck(strFullPath, blnSingleAutho) Then Return 2

            If Not DecryptedFileCheck(strFullPath) Then Return 2

            ' Only a file that IsEncrypted accepts goes on; its plain name drives the key lookup
            ' below.
            If IsEncrypted(strFullPath) Then
                strFileName = GetFileNameByFullPath(strFullPath)
                strTargetFileName = Mid(strFileName, 1, Len(strFileName) - 4)
            Else
                Return 2
            End If

            '対象ファイルに対応する鍵ファイルを取得する
            strCurrentKeyFile = GetProperKeyFile(strTargetFileName)
            ' An empty result from GetProperKeyFile falls back to strDefaultKey, so every file
            ' that reaches this point has a key name.
            If strCurrentKeyFile = "" Then strCurrentKeyFile = strDefaultKey

            ' The key name is stored in a shared field, so RetryDecrypt can later preselect it in
            ' its combo box.
            strCurrentKeyPath = strKeyRing & IO.Path.DirectorySeparatorChar & strCurrentKeyFile

            If IO.File.Exists(strCurrentKeyPath) = False Then
                MsgBox("使用する鍵'" & strCurrentKeyFile &
                "'が鍵ホルダにありません。処理を中止します。")
                Return 2
            End If

            ' An empty password means the key is not registered for this account, and the method
            ' stops with 2 before crpCrypto is changed.
            strPassword = GetProperPassword(strCurrentKeyFile)

            If strPassword <> "" Then
                With crpCrypto
                    .SaltIVFile = strCurrentKeyPath
                    .Password = strPassword
                End With
            Else
                MsgBox("鍵'" & strCurrentKeyFile & "'は登録されていません。処理を中止します。")
                Return 2
            End If

            ' The future expiry makes PauseWatch treat the file as recently decrypted, because
            ' DateDiff from a future time is negative, so the watcher ignores writes while
            ' decryption runs. Nothing is stamped while blnPause is True.
            If blnPause = False Then
                dtmExpireFile = Now.AddDays(30)
                SaveSetting("AutoCrypto", c_DecryptFilesSubKey, strPlaneFilePath, CStr(dtmExpireFile))
            End If

            ' Passes True as the key-file flag, since a key and its password were just set on
            ' crpCrypto.
            If DecryptExecution(strFullPath, blnHoldSource, True) Then
                intResult = 0
            Else
                intResult = 1
            End If

            If intResult = 0 Then
                ' When intStartMode is 1 and decryption succeeds, the 30-day stamp is left in
                ' place, so PauseWatch keeps skipping the file until then. In every other unpaused
                ' case the stamp is reset to now, which starts the shorter
                ' intWaitTimeAfterDecryptFile wait.
                If intStartMode <> 1 Then
                    If blnPause = False Then
                        SaveSetting("AutoCrypto", c_DecryptFilesSubKey, strPlaneFilePath, CStr(Now))
                    End If
                End If
            ElseIf blnPause = False Then
                SaveSetting("AutoCrypto", c_DecryptFilesSubKey, strPlaneFilePath, CStr(Now))
            End If

            Return intResult

        Catch ex As Exception
            ' Any exception is shown to the user and reported as 1 (failure), not 2.
            MsgBox(ex.Message, vbCritical, "復号化処理エラー")
            Return 1
        End Try
    End Function
#End Region

#Region "復号化処理(メッセージなし)"
    ''' <summary>
    ''' Silent version of DecryptProc for watcher events: it shows no messages, uses only
    ''' DecryptedFileAutoCheck as its pre-check, and runs DecryptExecutionNoSplash, which queues
    ''' failures for retry.
    ''' </summary>
    Private Function DecryptProcNoMsg(ByVal strFullPath As String, ByVal blnHoldSource As Boolean, ByVal blnSingleAutho As Boolean) As Integer

        '返り値
        '0=正常終了
        '1=異常終了
        '2=処理を行わない

        Dim intResult As Integer = 1
        Dim strTargetFileName As String
        Dim strFileName As String
        Dim dtmExpireFile As Date

        Try
            ' This single check replaces the three interactive checks of DecryptProc, so no prompt
            ' can appear from a watcher thread.
            If Not DecryptedFileAutoCheck(strFullPath) Then Return 2

            If IsEncrypted(strFullPath) Then
                strFileName = GetFileNameByFullPath(strFullPath)
                strTargetFileName = Mid(strFileName, 1, Len(strFileName) - 4)
            Else
                Return 2
            End If

            strCurrentKeyFile = GetProperKeyFile(strTargetFileName)
            If strCurrentKeyFile = "" Then strCurrentKeyFile = strDefaultKey

            strCurrentKeyPath = strKeyRing & IO.Path.DirectorySeparatorChar & strCurrentKeyFile

            ' A missing key file returns 2 quietly; no message is shown because this runs from
            ' file events.
            If IO.File.Exists(strCurrentKeyPath) = False Then
                Return 2
            End If

            strPassword = GetProperPassword(strCurrentKeyFile)

            If strPassword <> "" Then
                With crpCrypto
                    .SaltIVFile = strCurrentKeyPath
                    .Password = strPassword
                End With
            Else
                Return 2
            End If

            ' Same stamp protocol as DecryptProc: a future expiry while working, then the current
            ' time afterwards unless intStartMode is 1 and the run succeeded.
            If blnPause = False Then
                dtmExpireFile = Now.AddDays(30)
                SaveSetting("AutoCrypto", c_DecryptFilesSubKey, strPlaneFilePath, CStr(dtmExpireFile))
            End If

            If DecryptExecutionNoSplash(strFullPath, blnHoldSource) Then
                intResult = 0
            Else
                intResult = 1
            End If

            If intResult = 0 Then
                If intStartMode <> 1 Then
                    If blnPause = False Then
                        SaveSetting("AutoCrypto", c_DecryptFilesSubKey, strPlaneFilePath, CStr(Now))
                    End If
                End If
            ElseIf blnPause = False Then
                SaveSetting("AutoCrypto", c_DecryptFilesSubKey, strPlaneFilePath, CStr(Now))
            End If

            Return intResult

        Catch ex As Exception
            ' Exceptions are reported only as 1; the watcher callers treat any nonzero result the
            ' same way.
            Return 1
        End Try
    End Function
#End Region

#Region "複合化再実行処理"
#Region "鍵指定復号化処理"
    '指定された鍵ファイルで復号化を行う。
    Private Function DecryptByUseKey(ByVal strFullPath As String, ByVal blnHoldSource As Boolean) As Integer

        '返り値
        '0=正常終了
        '1=異常終了
        '2=処理を行わない

        '初期化
        Dim intResult As Integer = 1

        '復号化ファイルの有効期限
        ' The expiry is computed before any check so the same 30-day stamp can be written below.
        ' For example, a run started now suppresses the watcher until 30 days later unless it is
        ' reset.
        Dim dtmExpireFile As Date = Now.AddDays(30)

#Region "キーオブジェクト"
        Try
#Region "復号化処理前処理"
            'ファイルのアクセスチェック
            If Not FileAccessCheck(strFullPath) Then Return 2

            '復号化前チェック
            If Not DecryptPreCheck(strFullPath, True) Then Return 2

            '復号化されているファイルかチェックする(復号化チェックを行う)
            If Not DecryptedFileCheck(strFullPath) Then Return 2
#End Region

#Region "復号化処理"
            ' blnUseKeyFile chooses between the preselected key name in strTempUseKey and a
            ' password typed by the user; an empty strTempUseKey falls back to strDefaultKey.
            If blnUseKeyFile = True Then
                strCurrentKeyFile = strTempUseKey
                If strCurrentKeyFile = "" Then strCurrentKeyFile = strDefaultKey

                '鍵ファイル名を元にフルパス化する
                strCurrentKeyPath = strKeyRing & System.IO.Path.DirectorySeparatorChar & strCurrentKeyFile

                '鍵ファイルの存在チェック
                If IO.File.Exists(strCurrentKeyPath) = False Then
                    MsgBox("使用する鍵'" & strCurrentKeyFile &
                    "'が鍵ホルダにありません。処理を中止します。")
                    Return 2
                End If

                '鍵ファイル別アカウントパスワードを取得
                strPassword = GetProperPassword(strCurrentKeyFile)

                ' The key file must also have a registered password; an empty result stops with 2
                ' and leaves crpCrypto unchanged.
                If strPassword <> "" Then
                    '暗号化クラスの鍵ファイル情報更新
                    With crpCrypto
                        .SaltIVFile = strCurrentKeyPath
                        .Password = strPassword
                    End With
                Else
                    MsgBox("鍵'" & strCurrentKeyFile & "'は登録されていません。処理を中止します。")
                    Return 2
                End If

            Else
                'パスワードを入力する
                strPassword = SetDecryptKeyPassword()

                ' In password mode only Password is set, and SaltIVFile keeps whatever an earlier
                ' key run left there; a cancelled or empty entry returns 2.
                If strPassword <> "" Then
                    'パスワードを設定する
                    With crpCrypto
                        .Password = strPassword
                    End With
                Else
                    Return 2
                End If
            End If
#End Region

#Region "処理済ファイル書込"
            ' The expiry computed at the start is written here, after all checks have passed, so a
            ' declined file is never stamped.
            If blnPause = False Then
                SaveSetting("AutoCrypto", c_DecryptFilesSubKey, strPlaneFilePath, CStr(dtmExpireFile))
            End If
#End Region

            '復号化を実行する
            If DecryptExecution(
                strFullPath, blnHoldSource, blnUseKeyFile) Then
                ' blnUseKeyFile is passed through so the execution step knows whether a key file
                ' or a bare password is in use.
                intResult = 0
            Else
                intResult = 1
            End If

#Region "復号化後処理"
            If intResult = 0 Then
                If intStartMode <> 1 Then
                    'スタートアップ起動以外の場合
                    If blnPause = False Then
                        SaveSetting("AutoCrypto", c_DecryptFilesSubKey, strPlaneFilePath, CStr(Now))
                    End If
                End If
            ElseIf blnPause = False Then
                SaveSetting("AutoCrypto", c_DecryptFilesSubKey, strPlaneFilePath, CStr(Now))
            End If
#End Region

            Return intResult

        Catch ex As Exception
            ' The error title names this key-specified path, so the message box shows which
            ' decrypt routine failed.
            MsgBox(ex.Message, vbCritical, "鍵指定復号化処理エラー")
            Return 1
        End Try
#End Region

    End Function

#End Region

#Region "復号化再試行"
    '鍵またはパスワードを選択させて復号化を再試行する。
    Private Function RetryDecrypt(ByVal strFullPath As String, ByVal blnHoldSource As Boolean) As Boolean
        ' The loop below repeats until this becomes True, so only cancellation, a missing key, an
        ' empty password or an exception ends it early.
        Dim blnResult As Boolean = False
        Dim blnUseKey As Boolean = True
        Dim strOutputPath As String
        Dim strTargetFileName As String
        Dim strFileName As String
        Dim frmPswd As frmPassword
        Dim frmSpl As frmSplash
        Dim intClosingMode As Integer
        Dim strRandom As String

        Try
            ' Non-encrypted files return False at once, before any dialog is shown.
            If IsEncrypted(strFullPath) Then
                strFileName = GetFileNameByFullPath(strFullPath)
                strTargetFileName = Mid(strFileName, 1, Len(strFileName) - 4)
            Else
                Return False
            End If

            Do Until blnResult
                ' A new dialog is created each pass because the previous one is disposed after its
                ' values are read.
                frmPswd = New frmPassword
                intClosingMode = 0
                frmPswd.Text = "AutoCrypto_復号化再試行"
                frmPswd.btnInputPswd.Visible = True
                frmPswd.tbxPasswordCheck.Enabled = False
                ' The combo box lists the key names from strKeyFileData plus the dialog's
                ' strPasswordKey entry, which stands for password-only mode, and the last key used
                ' is preselected.
                LoadComboBox(frmPswd.cbxDecryptKey, strKeyFileData)
                frmPswd.cbxDecryptKey.Visible = True
                frmPswd.cbxDecryptKey.Text = strCurrentKeyFile
                frmPswd.cbxDecryptKey.Items.Add(frmPswd.strPasswordKey)
                frmPswd.ShowDialog()

                strCurrentKeyFile = frmPswd.cbxDecryptKey.Text
                ' Choosing the strPasswordKey entry switches to password mode; any other text is
                ' treated as a key file name.
                If strCurrentKeyFile = frmPswd.strPasswordKey Then
                    blnUseKey = False
                Else
                    blnUseKey = True
                End If

                intClosingMode = frmPswd.intClosingMode

                ' If the dialog enabled the password box, the typed text is used; otherwise the
                ' password registered for the chosen key is looked up.
                If frmPswd.tbxPasswordCheck.Enabled Then
                    strPassword = frmPswd.tbxPasswordCheck.Text
                Else
                    strPassword = GetProperPassword(strCurrentKeyFile)
                End If

                ' All needed values are copied from the dialog before Dispose, because its
                ' controls are not read afterwards.
                frmPswd.Dispose()

                'キャンセルされた場合は終了
                If intClosingMode = 0 Then
                    ' A closing mode of 0 means the dialog was cancelled, which ends the retry
                    ' loop with False.
                    Return False
                End If

                If blnUseKey Then
                    strCurrentKeyPath = strKeyRing & IO.Path.DirectorySeparatorChar & strCurrentKeyFile

                    If IO.File.Exists(strCurrentKeyPath) = False Then
                        MsgBox("使用する鍵'" & strCurrentKeyFile &
                        "'が鍵ホルダにありません。処理を中止します。")
                        ' Exit Function returns the Boolean default, False, without another
                        ' prompt.
                        Exit Function
                    End If

                    With crpCrypto
                        .SaltIVFile = strCurrentKeyPath
                        .Password = strPassword
                    End With
                ElseIf strPassword <> "" Then
                    With crpCrypto
                        .Password = strPassword
                    End With
                Else
                    Exit Function
                End If

                ' The splash is shown and refreshed before the synchronous decryption so its title
                ' is painted while the work blocks the UI thread.
                frmSpl = New frmSplash
                With frmSpl
                    .lblSplashTitle.Text = "復号化しています" & vbCrLf & strFileName
                    .Show()
                    .Refresh()

                    ' Output naming matches DecryptExecutionNoSplash: the plain name in
                    ' strUserFolder, with a random three-digit prefix if that name is taken.
                    strOutputPath = strUserFolder & IO.Path.DirectorySeparatorChar & strTargetFileName

                    '同名ファイルが存在する場合は乱数を付加する
                    If IO.File.Exists(strOutputPath) Then
                        Randomize()
                        strRandom = CStr(Int(9 * Rnd() + 1)) & CStr(Int(9 * Rnd())) & CStr(Int(9 * Rnd()))
                        strOutputPath = strUserFolder & IO.Path.DirectorySeparatorChar & strRandom & strTargetFileName
                    End If

                    ' blnUseKey tells DecryptData whether SaltIVFile was set for this attempt or
                    ' only a password.
                    If crpCrypto.DecryptData(strFullPath, strOutputPath, blnUseKey) Then
                        If SwapFiles(strFullPath, strOutputPath, blnHoldSource, True) Then
                            blnResult = True
                        Else
                            ' On failure the partial output is deleted and the loop shows the
                            ' dialog again so another key or password can be tried.
                            blnResult = False
                            If IO.File.Exists(strOutputPath) Then
                                IO.File.Delete(strOutputPath)
                            End If
                        End If
                    Else
                        blnResult = False
                        If IO.File.Exists(strOutputPath) Then
                            IO.File.Delete(strOutputPath)
                        End If
                    End If

                    ' The splash is closed on every attempt, whether or not it succeeded, before
                    ' the loop condition is tested.
                    .Close()
                    .Dispose()
                End With
            Loop

            Return blnResult

        Catch ex As Exception
            ' The splash may still be open when an exception occurs, so it is disposed here; the
            ' function then returns False by default.
            If Not frmSpl Is Nothing Then frmSpl.Dispose()
            MsgBox(ex.Message, vbCritical, "復号化再試行エラー")
        End Try
    End Function
#End Region

#End Region

#Region "パスワード入力"
    '暗号化用パスワードを入力させる。
    Private Function SetEncryptKeyPassword() As String
        ' blnExit is set only just before a Return, so the dialog's result is decided after the
        ' first time it closes.
        Dim blnExit As Boolean = False
        Dim frmPswd As New frmPassword
        Dim intClosingMode As Integer = 0

        Try
            Do Until blnExit
                frmPswd.Text = "AutoCrypto_パスワードで暗号化"
                frmPswd.ShowDialog()
                Dim strInput As String = frmPswd.tbxPasswordCheck.Text
                intClosingMode = frmPswd.intClosingMode
                ' The typed text and closing mode are read before Dispose; a closing mode of 1
                ' means the user confirmed.
                frmPswd.Dispose()

                If intClosingMode = 1 Then
                    blnExit = True
                    Return strInput
                Else
                    ' Any closing mode other than 1 is treated as a cancel and returns an empty
                    ' string, which callers take as "no password".
                    Return ""
                End If
            Loop
        Catch ex As Exception
            Return ""
        End Try
    End Function

    '復号化用パスワードを入力させる。
    Private Function SetDecryptKeyPassword() As String
        Dim blnExit As Boolean = False
        Dim frmPswd As New frmPassword
        Dim intClosingMode As Integer = 0

        Try
            Do Until blnExit
                frmPswd.Text = "AutoCrypto_パスワードで復号化"
                frmPswd.ShowDialog()
                Dim strInput As String = frmPswd.tbxPasswordCheck.Text
                intClosingMode = frmPswd.intClosingMode
                frmPswd.Dispose()

                If intClosingMode = 1 Then
                    ' Unlike the encryption prompt, an empty confirmed entry is also returned as
                    ' "", so DecryptByUseKey returns 2 for it.
                    If strInput <> "" Then
                        blnExit = True
                        Return strInput
                    Else
                        Return ""
                    End If
                Else
                    Return ""
                End If
            Loop
        Catch ex As Exception
            Return ""
        End Try
    End Function
#End Region

#Region "ファイル監視イベント"
    '監視フォルダのファイル変更時に暗号化を行う。
    Private Sub OnChanged(ByVal source As Object, ByVal e As IO.FileSystemEventArgs)
        Dim strFullPath As String = ""

        Try
            ' The event path is kept so later checks and CorrectCharactors all work on the same
            ' file.
            strFullPath = e.FullPath

            '暗号化ファイルは対象外
            If IsEncrypted(strFullPath) Then Exit Sub

            '復号化直後のファイルは対象外
            If PauseWatch(strFullPath) Then Exit Sub

            If EscapeCrypt(strFullPath) Then Exit Sub

            ' Replaces the event path with the casing found on disk; "" means the file is gone,
            ' and the event is dropped.
            strFullPath = CorrectCharactors(strFullPath)
            If strFullPath = "" Then Exit Sub

            If IO.File.Exists(strFullPath) Then
                ' Passes False for both flags, so watcher-driven encryption neither keeps the
                ' source nor runs the encrypted-file check.
                EncryptProc(strFullPath, False, False)
            End If

        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, "ファイル監視エラー")
        End Try
    End Sub

    '復号化フォルダのファイル変更時に復号化を行う。
    Private Sub OnDecryptFolderChanged(ByVal source As Object, ByVal e As IO.FileSystemEventArgs)
        Try
            ' While blnTimerWatch is True, change events are ignored.
            If blnTimerWatch = False Then
                Dim strFullPath As String = e.FullPath

                If IsEncrypted(strFullPath) Then
                    strFullPath = CorrectCharactors(strFullPath)
                    If strFullPath = "" Then Exit Sub

                    If IO.File.Exists(strFullPath) Then
                        ' Any nonzero result ends the handler; the silent path has already queued
                        ' failures through DecryptExecutionNoSplash.
                        If DecryptProcNoMsg(strFullPath, False, False) <> 0 Then
                            Exit Sub
                        End If
                    End If
                Else
                    Exit Sub
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    '復号化フォルダのファイル名変更時に復号化を行う。
    Private Sub OnRenamedDecryptFolder(ByVal source As Object, ByVal e As IO.RenamedEventArgs)
        Try
            ' A rename to an encrypted name is handled like a change, so moving or renaming a file
            ' into the folder also triggers silent decryption.
            Dim strFullPath As String = e.FullPath

            If IsEncrypted(strFullPath) Then
                strFullPath = CorrectCharactors(strFullPath)
                If strFullPath = "" Then Exit Sub

                If IO.File.Exists(strFullPath) Then
                    If DecryptProcNoMsg(strFullPath, False, False) <> 0 Then
                        Exit Sub
                    End If
                    Exit Sub
                End If
            Else
                Exit Sub
            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "ファイル名補正"
    '実在するファイル名の大文字・小文字に合わせたフルパスを返す。
    Private Function CorrectCharactors(ByVal strOriginalFile As String) As String
        Dim strFolder As String
        Dim strFile As String
        Dim strTarget As String

        Try
            strFolder = GetFolderNameByFullPath(strOriginalFile)
            strTarget = GetFileNameByFullPath(strOriginalFile)

            ' The folder is listed and names are compared in lower case; for example, an event for
            ' "A.TXT" when the folder holds "a.txt" returns the folder plus "a.txt". The first
            ' match in listing order wins.
            For Each strFile In IO.Directory.GetFiles(strFolder)
                strFile = IO.Path.GetFileName(strFile)
                If strFile.ToLower() = strTarget.ToLower() Then
                    Return strFolder & IO.Path.DirectorySeparatorChar & strFile
                End If
            Next

            ' No match, or a failure reading the folder, returns "", which callers treat as "skip
            ' this file".
            Return ""

        Catch ex As Exception
            Return ""
        End Try
    End Function
#End Region

#Region "監視一時停止判定"
    '復号化直後で監視を停止すべきファイルか判定する。
    Private Function PauseWatch(ByVal strFilePath As String) As Boolean
        Dim blnResult As Boolean = False
        Dim dtmDecrypt As Date

        Try
            ' The value under c_DecryptFilesSubKey is either a 30-day expiry written before a run
            ' or the time written after it.
            Dim strSetting As String = GetSetting("AutoCrypto", c_DecryptFilesSubKey, strFilePath, "")

            If strSetting <> "" Then
                If IsDate(strSetting) Then
                    dtmDecrypt = CDate(strSetting)
                    ' For example, with a wait of 60 seconds a stamp 10 seconds old gives 10 < 60
                    ' and pauses; a future expiry gives a negative difference and also pauses.
                    If DateDiff(DateInterval.Second, dtmDecrypt, Now) < intWaitTimeAfterDecryptFile Then
                        blnResult = True
                    Else
                        ' Once the wait has passed, the entry is deleted, so the next change to
                        ' the file is encrypted normally.
                        DeleteSetting("AutoCrypto", c_DecryptFilesSubKey, strFilePath)
                        blnResult = False
                    End If
                Else
                    ' A value that is not a date does not pause watching and is left in the
                    ' registry.
                    blnResult = False
                End If
            End If

            Return blnResult

        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "ファイル暗号化"
    'ファイルを暗号化する。
    Public Function EncryptFile(ByVal strFilePath As String, ByVal blnHoldSource As Boolean, ByVal blnEncryptedFileCheck As Boolean) As Boolean
        Dim blnResult As Boolean = False
        Dim dtmExpireFile As Date = Now.AddDays(30)

        Try
            ' Files rejected by IsCryptableFile return False through Exit Function without
            ' touching the registry.
            If Not IsCryptableFile(strFilePath) Then Exit Function

            ' The result goes into the shared blnFileInFSW, and only files inside a registered
            ' watch folder get the stamps below.
            blnFileInFSW = FileInRegFSW(strFilePath)

            If blnFileInFSW AndAlso blnPause = False Then
                ' The future expiry stops OnChanged from reacting to the file while it is being
                ' encrypted; afterwards the stamp becomes the current time, which starts the
                ' normal wait.
                SaveSetting("AutoCrypto", c_DecryptFilesSubKey, strFilePath, CStr(dtmExpireFile))
            End If

            If EncryptProc(strFilePath, blnHoldSource, blnEncryptedFileCheck) Then
                blnResult = True
            Else
                blnResult = False
            End If

            If blnFileInFSW AndAlso blnPause = False Then
                SaveSetting("AutoCrypto", c_DecryptFilesSubKey, strFilePath, CStr(Now))
            End If

            Return blnResult

        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, "ファイル暗号化エラー")
            Return False
        End Try
    End Function
#End Region

#Region "暗号化キュー監視"
    '暗号化キューに登録されたファイルを処理する。
    Private Sub WatchEncryptFiles()
        Dim intCount As Integer
        Dim strSettings(,) As String
        Dim strFilePath As String

        Try
            ' The drive timer is stopped for the whole pass so its handler cannot start while the
            ' queue is being processed; it is turned back on in both the normal and the exception
            ' path.
            tmrDriveWatch.Enabled = False

            ' GetAllSettings returns a two-column array of key and value, or Nothing when the
            ' subkey has no entries; column 0 holds the file path.
            strSettings = GetAllSettings("AutoCrypto", c_EncryptQueueSubKey)

            If strSettings IsNot Nothing Then
                For intCount = 0 To UBound(strSettings, 1)
                    strFilePath = strSettings(intCount, 0)

                    '処理中のファイルは対象外
                    If GetSetting("AutoCrypto", c_ProcessFilesSubKey, strFilePath, "") = "" Then
                        If IO.File.Exists(strFilePath) Then
                            ' Encryption runs only once IsExceptionModuleTerminated reports True
                            ' for the file; otherwise the entry waits for a later pass.
                            If IsExceptionModuleTerminated(strFilePath, True) Then
                                ' A file recorded as locked is encrypted without the update check.
                                ' Its locked entry is cleared only when encryption succeeds, so
                                ' failures are retried on the next pass, and the plain file is
                                ' removed only when no encryption it needed failed.
                                Dim blnEncrypted As Boolean = True
                                If GetSetting("AutoCrypto", c_LockedFilesSubKey, strFilePath, "") <> "" Then
                                    blnEncrypted = EncryptPlaneFile(strFilePath)
                                    If blnEncrypted Then
                                        DeleteSetting("AutoCrypto", c_LockedFilesSubKey, strFilePath)
                                    End If
                                ElseIf IsUpdatedPlaneFile(strFilePath, 1) Then
                                    blnEncrypted = EncryptPlaneFile(strFilePath)
                                End If

                                If blnEncrypted Then DeletePlaneFile(strFilePath, True)
                            End If
                        Else
                            ' A queued path whose file no longer exists is removed from the queue.
                            DeleteSetting("AutoCrypto", c_EncryptQueueSubKey, strFilePath)
                        End If
                    End If
                Next
            End If

            ' The sweeps run after the queue loop on every pass, even when the queue was empty.
            SweepDecryptFiles()
            SweepEncryptFiles()
            SweepTransposeQueue()
            SweepLockedFiles()
            SweepEncryptQueue()

            tmrDriveWatch.Enabled = True

        Catch ex As Exception
            tmrDriveWatch.Enabled = True
        End Try
    End Sub
#End Region

#Region "自動復号化可否判定"
    '自動復号化してよいファイルか判定する。
    Private Function IsAutoDecryptableFile(ByVal strFullPath As String) As Boolean
        Dim dtmQueue As Date

        Try
            ' An empty path skips the lookup and falls through to False.
            If strFullPath <> "" Then
                Dim strSetting As String = GetSetting("AutoCrypto", c_DecryptQueueSubKey, strFullPath, "")

                If strSetting <> "" Then
                    If IsDate(strSetting) Then
                        dtmQueue = CDate(strSetting)
                        ' A queued failure may be retried automatically for 300 seconds after it
                        ' was first recorded; for example, an entry 200 seconds old returns True
                        ' and one 400 seconds old returns False.
                        If DateDiff(DateInterval.Second, dtmQueue, Now) <= 300 Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    ' A file with no queue entry has not failed before and may be decrypted
                    ' automatically.
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

End Class
