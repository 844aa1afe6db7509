' Keeps the auto-processing rules, which pair a leading part of a file name with a key, as two
' parallel comma-separated strings (strAutoCryptFileData and strAutoCryptKeyData) and shows the
' same pairs as rows in lstAutoCrypt. It also locks and unlocks the settings tabs behind a
' password check, and decides whether encryption or decryption may skip authentication from the
' watching state and the last authentication time. A timer tick writes a heartbeat time under
' c_NaviTimeSubKey, which IsFileWatching reads back, and the tick drives folder, drive and
' decrypt-folder watching. Exit paths clear the instance markers, and the sweep methods prune
' stale entries from the "AutoCrypto" registry sections.
Option Strict On
Option Explicit On
Imports System.IO
Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

#Region "自動処理メソッド"
    '指定されたファイルに対応する鍵ファイルを得る
    Private Function GetAutoCryptKeyFile(ByVal strFileName As String) As String
        ' Returns strDefaultKey when either rule list is empty, but returns "" when rules exist
        ' and none matches, so callers can tell "no rules at all" from "no rule for this file".
        Try
            '自動処理が指定されていなければ自動処理用鍵なし
            If strAutoCryptFileData = "" Then Return strDefaultKey
            '自動処理用鍵がなければ自動処理用鍵なし
            If strAutoCryptKeyData = "" Then Return strDefaultKey

            ' Both lists are split the same way, and index i of the file list pairs with index i
            ' of the key list; AutoCryptRegistration and the delete handler keep the two lists the
            ' same length.
            Dim strFiles() As String = strAutoCryptFileData.Split(","c)
            Dim strKeys() As String = strAutoCryptKeyData.Split(","c)
            Dim intCountList As Integer
            Dim intLenList As Integer
            Dim strFile As String
            intCountList = strFiles.Length
            For intIdx As Integer = 0 To intCountList - 1
                strFile = strFiles(intIdx)
                intLenList = Len(strFile)
                ' Prefix match with the first hit winning, e.g. rules "report,data" with keys
                ' "k1,k2" and file "data_x.csv": Mid(...,1,6) gives "data_x", which is not
                ' "report"; Mid(...,1,4) gives "data", which matches, so "k2" is returned. A name
                ' shorter than the rule cannot match, because Mid just returns the whole shorter
                ' string.
                If Mid(strFileName, 1, intLenList) = strFile Then
                    Return CStr(strKeys.GetValue(intIdx))
                End If
            Next
            '指定されたファイルに対応する鍵ファイルはなかった
            Return ""
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ファイル別自動処理鍵検出エラー")
            '指定されたファイルに対応する鍵ファイルはなかった
            Return ""
        End Try
    End Function

    '指定されたファイルは登録済かチェックする
    Private Function IsDupeAutoCryptFile(ByVal strFileName As String) As Boolean
        ' Used before a rule is registered, so that a new name cannot overlap a name already in
        ' the list; an empty list means nothing can clash.
        Try
            '自動処理が指定されていなければ登録されていない
            If strAutoCryptFileData = "" Then Return False

            Dim strFiles() As String = strAutoCryptFileData.Split(","c)
            '処理対象のデータ数を得る
            Dim intCountList As Integer = strFiles.Length
            Dim strFile As String
            '指定された自動処理ファイルと登録されたファイルを左から比較する
            For intIdx As Integer = 0 To intCountList - 1
                strFile = strFiles(intIdx)
                ' Each registered entry is tested with IsDupeStringFromLeft, and the loop stops at
                ' the first True.
                If IsDupeStringFromLeft(strFileName, strFile) Then Return True
            Next
            '指定されたファイル名は一致していない
            Return False
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "自動処理ファイル名重複検査エラー")
        End Try
    End Function

    '設定画面で暗号・復号を行うファイルを参照選択して設定する
    Private Sub btnFileRefer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFileRefer.Click
        Dim intFrom As Integer
        Dim intLen As Integer
        Dim dlgResult As System.Windows.Forms.DialogResult
        Dim strShortFileName As String
        Dim strFullPath As String
        ' Only ArgumentException is caught here, so other exceptions from the dialog go up to the
        ' caller.
        Try
            With odlgAutoCryptFile  'ODialog
                .FilterIndex = 1
                dlgResult = .ShowDialog
                If .FileName <> "" Then
                    If dlgResult = System.Windows.Forms.DialogResult.OK Then
                        ' The file name is cut from after the last separator, e.g. "C:\w\a.txt":
                        ' InStrRev gives 5, intFrom is 6, intLen is 10-5=5, and Mid returns
                        ' "a.txt"; with no separator InStrRev gives 0 and the whole string is
                        ' kept.
                        strFullPath = .FileName
                        '右端からフォルダセパレータの位置を得て+1する
                        intFrom = InStrRev(strFullPath, Path.DirectorySeparatorChar) + 1
                        '全体の文字長から開始位置を引いて+1する
                        intLen = Len(strFullPath) - (intFrom - 1)
                        'ファイル名部分を取り出す
                        strShortFileName = Mid(strFullPath, intFrom, intLen)
                        ' Only the short file name is checked and put in the text box, so rules
                        ' match file names without their folders.
                        If IsDupeAutoCryptFile(strShortFileName) = True Then
                            MsgBox(strShortFileName & "は登録済の自動処理と重複します。")
                            Return
                        End If
                        tbxAutoCryptFile.Text = strShortFileName
                    End If
                End If
            End With
        Catch ex As ArgumentException
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ファイル参照エラー")
        End Try
    End Sub

    '自動処理を登録する
    Private Sub btnRegAutoCrypt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRegAutoCrypt.Click
        Dim strAutoFile As String
        Try
            strAutoFile = tbxAutoCryptFile.Text
            ' Validation runs in a fixed order: non-empty name, no comma, a confirmation for short
            ' names, a key chosen, then no clash with an existing rule. Each failure returns
            ' before anything is stored.
            If Len(strAutoFile) < 1 Then
                MsgBox("ファイル名を入力して下さい")
                tbxAutoCryptFile.Focus()
                Return
            End If
            ' The rules are stored as comma-separated lists, so a comma would split the name.
            If InStr(strAutoFile, ",") > 0 Then
                MsgBox("ファイル名に「,」は使用できません")
                tbxAutoCryptFile.Focus()
                Return
            End If
            ' Names of up to six characters prefix-match many more files, so the user must confirm
            ' them; seven or more characters pass without a prompt.
            If Len(strAutoFile) < 7 Then
                If MsgBox("ファイル名が短かいと誤動作の可能性が高くなります。よろしいですか？", _
                                MsgBoxStyle.OkCancel, "自動処理登録") = MsgBoxResult.Cancel Then
                    Return
                End If
            End If
            Dim strAutoKeyFile As String
            strAutoKeyFile = cbxAutoCryptKey.Text
            If strAutoKeyFile = "" Then
                MsgBox("使用する鍵を選択して下さい", MsgBoxStyle.Critical, Me.Text)
                Return
            End If
            ' This repeats the check made in btnFileRefer_Click, because the text box can also be
            ' typed into directly.
            If IsDupeAutoCryptFile(strAutoFile) = True Then
                MsgBox(strAutoFile & "は登録済の自動処理と重複します。")
                Return
            End If
            If MsgBox("処理ファイル名:" & strAutoFile & _
                    vbCrLf & "使用する鍵:" & strAutoKeyFile & vbCrLf & "を自動処理登録しますか？", _
                    MsgBoxStyle.OkCancel, Me.Text) = MsgBoxResult.Ok Then
                ' The inputs are cleared and SaveConfigALL is called only after the rule is in
                ' both strings and the list view.
                If AutoCryptRegistration(strAutoFile, strAutoKeyFile) = True Then
                    tbxAutoCryptFile.Text = ""
                    cbxAutoCryptKey.Text = ""
                    SaveConfigALL()
                    Return
                Else
                    MsgBox("自動処理登録に失敗しました")
                    Return
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "自動設定登録エラー")
            '自動処理登録は行われなかった
            Return
        End Try
    End Sub

    '指定のファイルの自動処理を登録する
    Private Function AutoCryptRegistration(ByVal strFileName As String, ByVal strKeyFile As String) As Boolean
        Dim lstAddItem As ListViewItem
        Try
            ' An empty list gets the bare name, and otherwise ",name" is appended, so the string
            ' never starts or ends with a comma.
            If strAutoCryptFileData = "" Then
                strAutoCryptFileData = strFileName
            Else
                strAutoCryptFileData = strAutoCryptFileData & "," & strFileName
            End If
            If strAutoCryptKeyData = "" Then
                strAutoCryptKeyData = strKeyFile
            Else
                strAutoCryptKeyData = strAutoCryptKeyData & "," & strKeyFile
            End If
            ' The list view row mirrors the same pair, with the file in the first column and the
            ' key in a sub item, and the delete handler rebuilds the strings from these rows.
            lstAddItem = lstAutoCrypt.Items.Add(strFileName)
            lstAddItem.SubItems.Add(strKeyFile)
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "自動処理登録エラー")
            '自動処理登録は行われなかった
            Return False
        End Try
    End Function

    '選択された自動処理を削除する
    Private Sub btnAutoCryptDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAutoCryptDelete.Click
        Dim strAutoCryptFile As String
        Dim strAutoCryptKey As String
        Dim itmAutoCrypt As ListViewItem
        Dim lstCryptItems As ListView.ListViewItemCollection
        Try
            ' With nothing selected the rule strings are left untouched.
            If lstAutoCrypt.SelectedItems.Count = 0 Then
                MsgBox("削除する自動処理ファイルが選択されていません")
                Return
            End If

            If MsgBox("選択した自動処理をリストから削除しますか", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                strAutoCryptFile = ""
                strAutoCryptKey = ""
                lstCryptItems = lstAutoCrypt.Items
                ' Every selected row is removed from the shared Items collection before the
                ' strings are rebuilt.
                For Each itmAutoCrypt In lstAutoCrypt.SelectedItems
                    lstCryptItems.Remove(itmAutoCrypt)
                Next

                If lstCryptItems.Count = 0 Then
                    strAutoCryptFile = ""
                    strAutoCryptKey = ""
                Else
                    ' Both strings are rebuilt from the remaining rows, each followed by a comma;
                    ' the key for each row comes from GetProperKeyFile and not from the row's own
                    ' sub item.
                    For Each itmAutoCrypt In lstAutoCrypt.Items
                        strAutoCryptFile = strAutoCryptFile & itmAutoCrypt.Text & ","
                        strAutoCryptKey = strAutoCryptKey & GetProperKeyFile(itmAutoCrypt.Text) & ","
                    Next
                    ' Drops the trailing comma, e.g. "a,b," becomes "a,b"; this branch only runs
                    ' with at least one row, so the string is never empty here.
                    strAutoCryptFile = Mid(strAutoCryptFile, 1, Len(strAutoCryptFile) - 1)
                    strAutoCryptKey = Mid(strAutoCryptKey, 1, Len(strAutoCryptKey) - 1)
                End If
                lstCryptItems = Nothing
                ' The rebuilt strings replace the rule fields only after both are complete;
                ' SaveConfigALL is not called in this handler.
                strAutoCryptFileData = strAutoCryptFile
                strAutoCryptKeyData = strAutoCryptKey
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "自動処理登録削除エラー")
            '削除できなかった
            Return
        End Try
    End Sub
#End Region

#Region "設定関連メソッド"
    '設定を可変にする／不可にする
    Private Sub btnUnlock_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnUnlock.Click
        ' The same button either unlocks or locks; which one happens depends on the current state
        ' of tab 3.
        Try
            If intStartMode <> 0 Then    '本体での起動でなければ設定を表示するだけ
                MsgBox("現在のモードでは設定を変更できません。")
                Return
            End If

            ' A disabled tab 3 is read as "locked". Unlocking needs ConfigAutho when the
            ' configuration and user passwords differ, and UserAutho when they are the same.
            If tbcConfig.TabPages(3).Enabled = False Then
                If strConfigPassword <> strUserPassword Then
                    If ConfigAutho() = True Then
                        ConfigUnlock()  '設定できるように選択肢使用可に
                        SetWatchingOptionUse()
                        blnConfigChanged = True
                    End If
                Else
                    If UserAutho() = True Then
                        ConfigUnlock()  '設定できるように選択肢使用可に
                        SetWatchingOptionUse()
                        blnConfigChanged = True
                    End If
                End If
            Else
                ' Before locking, the password column of the key list is collapsed to zero width
                ' and the button caption reset, so passwords are not left on view, and then the
                ' settings are saved.
                If lstKeyList.Columns(1).Width > 0 Then
                    lstKeyList.Columns(1).Width = 0
                    btnShowPassword.Text = "パスワード表示(&P)"
                End If
                SaveConfigALL()
                ConfigLock()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "設定ロックエラー")
        End Try
    End Sub

    '設定を変更できないようにする設定操作可の場合にのみフォアカラー赤字
    Private Sub ConfigLock()
        ' Tabs 1 to 3 are always disabled. Tab 4 stays usable only when a separate configuration
        ' password exists, and then only its user-password button is enabled.
        tbcConfig.TabPages(1).Enabled = False

        tbcConfig.TabPages(2).Enabled = False

        tbcConfig.TabPages(3).Enabled = False
        If strConfigPassword <> strUserPassword Then
            tbcConfig.TabPages(4).Enabled = True
            btnUserPassword.Enabled = True
            btnConfigPassword.Enabled = False
            btnConfigFolder.Enabled = False
            btnConfigBakUp.Enabled = False
            chkEscapeUserCheck.Enabled = False
            btnKeyRing.Enabled = False
            btnKeyBackUp.Enabled = False
            btnUserFolder.Enabled = False
        Else
            tbcConfig.TabPages(4).Enabled = False
        End If
        btnUnlock.ForeColor = Drawing.Color.Navy
        btnUnlock.Text = "設定ロック解除(&U)"
        lblCountAuthoErr.Visible = True
    End Sub

    '設定変更できるようにする
    Private Sub ConfigUnlock()
        ' Undoes everything ConfigLock turns off and marks the lock button red, so enabled tab 3
        ' again signals the unlocked state.
        tbcConfig.TabPages(1).Enabled = True
        tbcConfig.TabPages(2).Enabled = True
        tbcConfig.TabPages(3).Enabled = True
        tbcConfig.TabPages(4).Enabled = True
        btnUserPassword.Enabled = True
        btnConfigPassword.Enabled = True
        btnConfigFolder.Enabled = True
        btnConfigBakUp.Enabled = True
        chkEscapeUserCheck.Enabled = True
        btnKeyRing.Enabled = True
        btnKeyBackUp.Enabled = True
        btnUserFolder.Enabled = True
        btnUnlock.ForeColor = Drawing.Color.Red
        btnUnlock.Text = "設定をロックして下さい(&L)"
        lblCountAuthoErr.Visible = False
    End Sub

    'フルパスからファイル名のみを取り出す
    Private Function GetFileNameByFullPath(ByVal strFullPath As String) As String
        ' Returns "" when the path does not name an existing file, and likewise for directories.
        If File.Exists(strFullPath) Then
            Return Path.GetFileName(strFullPath)
        End If
        Return ""
    End Function

    'フルパスからフォルダだけを取り出す
    Private Function GetFolderNameByFullPath(ByVal strFullPath As String) As String
        If File.Exists(strFullPath) Then
            ' Cuts just before the last separator, e.g. "C:\a\b.txt": InStrRev gives 5, intSepPos
            ' is 4, and the result is "C:\a"; a file in a root such as "C:\b.txt" gives "C:".
            Dim intSepPos As Integer = InStrRev(strFullPath, Path.DirectorySeparatorChar) - 1
            Return Mid(strFullPath, 1, intSepPos)
        End If
        Return ""
    End Function

    '最後の認証日時が有効であればTrueを返す
    Public Function ValidLastAotho() As Boolean
        ' True only while watching is running, the no-password option is on, and either no time
        ' span is set or the last authentication is within intAuthoTimeSpan hours.
        Try
            '既に監視していれば自動処理中
            If IsFileWatching() = True Then
                If blnRequestNoPassword = True Then
                    ' 有効期間が指定されていれば最後の認証からの経過時間で判定
                    If intAuthoTimeSpan > 0 Then
                        If GetConfigFolder() <> "" Then
                            ' LoadConfig is called before the comparison, and a False result
                            ' refuses the skip.
                            If LoadConfig() = False Then Return False
                            ' DateDiff with Hour counts hour boundaries crossed, not full hours
                            ' elapsed: last authentication at 9:59 and now 10:01 gives 1, so with
                            ' a span of 1 that is still valid, while 9:59 to 11:01 gives 2 and
                            ' fails.
                            If DateDiff(DateInterval.Hour, dteLastAuthoTime, Now) <= intAuthoTimeSpan Then
                                Return True
                            Else
                                Return False
                            End If

                        Else
                            Return False
                        End If

                    Else
                        ' A span of zero or less means the last authentication never expires while
                        ' watching continues.
                        Return True
                    End If


                Else
                    'その他の場合、毎回パスワード要求のため最終認証とは無関係
                    Return False
                End If
            Else
                'まだ監視していない場合
                Return False
            End If
        Catch ex As Exception
            ' Any exception counts as "not validly authenticated".
            Return False
        End Try
    End Function

    '認証なしで処理するならTrue
    Private Function SkipEncryptAutho(ByVal strFullPath As String) As Boolean
        '暗号認証をすることになっていて
        If blnEncryptAutho = True Then
            ' 既に監視していれば自動処理中
            If IsFileWatching() = True Then
                '暗号ファイルの処理なのかをチェック
                If FileInRegFSW(strFullPath) = True Then
                    ' A file matched by FileInRegFSW skips authentication without regard to the
                    ' no-password setting or the time span.
                    Return True
                End If

                'あらかじめパスワードを要求しない、に設定されていれば
                If blnRequestNoPassword = True Then
                    '最後の認証の日時が規定時間を超えていなければOK
                    If ValidLastAotho() = True Then
                        ' ValidLastAotho checks watching and the no-password flag again, so its
                        ' result alone decides here.
                        Return True
                    Else
                        Return False
                    End If

                Else
                    '毎回パスワード認証なのでOKではない
                    Return False
                End If

            Else
                'まだ監視していない場合
                Return False
            End If

        Else
            '認証なしで実行しても良い
            Return True
        End If
    End Function

    '認証なしで処理するならTrue
    Private Function SkipDecryptAutho() As Boolean
        '復号認証をすることになっていて
        If blnDecryptAutho = True Then
            'あらかじめパスワードを要求しない、に設定されていれば
            If blnRequestNoPassword = True Then
                ' 既に監視していれば自動処理中なのでOK
                If IsFileWatching() = True Then
                    '最後の認証の日時が規定時間を超えていなければOK
                    If ValidLastAotho() = True Then
                        ' Unlike encryption, decryption has no per-file exemption; with decrypt
                        ' authentication on, only a valid last authentication lets it skip.
                        Return True
                    Else
                        Return False
                    End If
                Else
                    'まだ監視していない場合
                    Return False
                End If
            Else
                '毎回パスワード認証なのでOKではない
                Return False
            End If
        Else
            '何も考えずに処理して良い
            Return True
        End If
    End Function

    'メイン起動で既に監視中である、又は同一インスタンスがタイマー監視中、であればTrue
    Private Function IsFileWatching() As Boolean
        ' In the main instance (intStartMode 0) blnWatching alone answers the question; any other
        ' instance relies on the heartbeat that the main instance's timer tick writes.
        Dim strNaviDateTime As String
        Dim dteNaviDateTime As Date
        If intStartMode = 0 And blnWatching = True Then
            Return True
        End If
        strNaviDateTime = GetSubKeyValue(c_NaviTimeSubKey)
        ' A missing or unparsable value falls through to False.
        If IsDate(strNaviDateTime) Then
            dteNaviDateTime = CDate(strNaviDateTime)
            ' With intWaitTimeAfterDecryptFile at 4, a heartbeat 4 seconds old counts as
            ' watching and one 5 seconds old does not.
            If DateDiff(DateInterval.Second, dteNaviDateTime, Now) <= intWaitTimeAfterDecryptFile Then
                Return True
            Else
                '設定された時間を超えた場合は作動していない
                Return False
            End If
        End If
        '記録されていない場合も作動していない
        Return False
    End Function

    '認証情報をリセットする
    Private Sub ResetAuthoStatus()
        ' Restores the strictest settings (both kinds of authentication required, password every
        ' time) and saves them before updating the check boxes to match.
        Try
            blnEncryptAutho = True
            blnDecryptAutho = True
            blnRequestNoPassword = False
            SaveConfigALL()
            chkEncryptAutho.Checked = blnEncryptAutho
            chkDecryptAutho.Checked = blnDecryptAutho
            chkRequestNoPassword.Checked = blnRequestNoPassword
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "認証リセットエラー")
        End Try
    End Sub

    'タイマー監視を行っている場合の定期処理
    Private Sub tmrDriveWatch_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrDriveWatch.Tick
        ' Each tick writes the heartbeat, restores folder watching when the folder returns,
        ' manages drive watching, and runs the encrypt and decrypt watchers. Some steps run only
        ' once the counter reaches intCountDriveWatchSleep.
        Try
            ' Only the main instance runs this timer work.
            If intStartMode <> 0 Then Return
            intCountSleep += 1
            Dim dteInstanceLastUsed As Date
            Dim dteNow As Date = Now '現在時刻
            ' The previous heartbeat is read before it is overwritten, so it can be compared with
            ' the current time.
            Dim strInstanceLastUsed As String = GetSubKeyValue(c_NaviTimeSubKey)
            '記録時刻を読み取る
            If IsDate(strInstanceLastUsed) Then
                dteInstanceLastUsed = CDate(strInstanceLastUsed)
            Else
                ' An unreadable value is treated as the current time, so it can never trigger the
                ' clock-rollback branch.
                dteInstanceLastUsed = dteNow
            End If
            '現在時刻を記録する
            SetSubKeyValue(c_NaviTimeSubKey, CStr(dteNow))
            '記録時刻が現在時刻より先に進んでいたならば
            If dteInstanceLastUsed > dteNow Then
                '認証情報を初期化して監視を終了する
                ResetAuthoStatus()
                ' A stored time later than now means the clock went backwards, so the
                ' authentication settings are reset and watching ends, and a stale authentication
                ' time cannot stay valid.
                EndFileWatch()
            End If
            ' The label text doubles as a flag: a non-empty label means watching was stopped, so
            ' events are re-enabled only once, when the folder comes back.
            If Directory.Exists(strWatchFolder) Then
                If lblFolderWatchStop.Text <> "" Then
                    fswWatcher.EnableRaisingEvents = True
                    lblFolderWatchStop.Text = ""
                End If
            Else
                lblFolderWatchStop.Text = "監視フォルダは現在使用できません。"
            End If

            If strWatchDrive <> "" Then
                ' A non-MinValue stop time means drive watching is paused. Until
                ' intDriveWatchSleepTime seconds have passed the tick returns here, which also
                ' skips the encrypt and decrypt watchers and the counter reset.
                If dteDriveWatchStopTime <> Date.MinValue Then
                    If DateDiff(DateInterval.Second, dteDriveWatchStopTime, Now) >= intDriveWatchSleepTime Then
                        dteDriveWatchStopTime = Date.MinValue
                        lblDriveWatchStop.Text = ""
                    Else
                        '監視が中止している間は何のチェックもしない
                        Return
                    End If
                End If
                ' The drive is only checked on ticks where the counter has reached
                ' intCountDriveWatchSleep; with 10, that is every tenth tick.
                If intCountSleep >= intCountDriveWatchSleep Then
                    ' A drive that is present starts watching if it is not already running, and a
                    ' drive that is missing ends watching and shows the notice.
                    If Directory.Exists(strWatchDrive) Then
                        If IsDriveWatching() = False Then StartDriveWatch()
                    Else
                        EndDriveWatch()
                        lblDriveWatchStop.Text = "監視ドライブは現在使用できません。"
                    End If
                End If
            End If

            WatchEncryptFiles()

            ' Folder-wide decryption runs only with timer watching and on counted ticks, while
            ' WatchDecryptFiles runs on every tick once the folder exists.
            If strDecryptFolder <> "" Then  '一時保存での復号
                If Directory.Exists(strDecryptFolder) Then
                    If blnTimerWatch = True Then
                        If intCountSleep >= intCountDriveWatchSleep Then
                            DecryptFilesInFolder(strDecryptFolder, False)
                        End If
                    End If
                    WatchDecryptFiles()
                End If
            End If
            ' The counter goes back to zero only after every step that tests it has run in this
            ' tick.
            If intCountSleep >= intCountDriveWatchSleep Then intCountSleep = 0

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "タイマー処理エラー")
        End Try
    End Sub

    '「終了」メニューがクリックされた場合
    Private Sub mnuQuit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuQuit.Click
        Try
            ' Settings are saved only when unlocked and changed. Setting blnWatching to False
            ' before Close makes frmConfig_Closing take its non-watching branch and close instead
            ' of hiding.
            If MsgBox("終了しますか？", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                If tbcConfig.TabPages(3).Enabled = True Then
                    If blnConfigChanged = True Then SaveConfigALL()
                End If
                If blnWatching = True Then
                    EndFileWatch()
                    blnWatching = False
                End If
                ' Only modes 0 and 5 have an instance marker to clear; other modes leave the sub
                ' keys as they are.
                If intStartMode = 0 Then
                    SetSubKeyValue(c_MainWatchInstanceSubKey, "0")
                ElseIf intStartMode = 5 Then
                    SetSubKeyValue(c_TempWatchInstanceSubKey, "0")
                End If
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "終了メニューエラー")
        End Try
    End Sub

    '「非表示」メニューがクリックされた場合
    Private Sub mnuHide_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuHide.Click
        Me.Visible = False
    End Sub

    'クイックメニューで「終了」が選択された時
    Private Sub ctmQuit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ctmQuit.Click
        Try
            ' Same exit sequence as mnuQuit_Click, except that blnConfigChanged is also cleared
            ' after saving.
            If MsgBox("終了しますか？", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                If tbcConfig.TabPages(3).Enabled = True Then
                    If blnConfigChanged = True Then
                        SaveConfigALL()
                        blnConfigChanged = False
                    End If
                End If
                If blnWatching = True Then
                    EndFileWatch()
                    blnWatching = False
                End If
                If intStartMode = 0 Then
                    SetSubKeyValue(c_MainWatchInstanceSubKey, "0")
                ElseIf intStartMode = 5 Then
                    SetSubKeyValue(c_TempWatchInstanceSubKey, "0")
                End If
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "終了エラー")
        End Try
    End Sub

    'クイックメニューで「設定」が選択された時
    Private Sub ctmShow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ctmShow.Click
        Me.Visible = True
        Me.WindowState = FormWindowState.Normal
        Me.Activate()
    End Sub

    'タスクトレイアイコンがダブルクリックされた時
    Private Sub nicConfig_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles nicConfig.DoubleClick
        Me.Visible = True
        Me.WindowState = FormWindowState.Normal
        Me.Activate()
    End Sub

    'マウスカーソルがアイコン上を移動している時
    Private Sub nicConfig_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles nicConfig.MouseMove
        nicConfig.Text = Me.Text
    End Sub

    '終了の間に監視を行っている場合は終了を伸ばす
    Private Sub frmConfig_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' While watching, the first close of a visible window only hides it and cancels the close.
        ' A close while hidden ends file watching and lets the form close.
        If blnWatching = True Then
            If Me.Visible = True Then
                Me.Visible = False
                'クローズイベントをキャンセル
                eventArgs.Cancel = True
            Else
                EndFileWatch()
            End If
        Else
            ' Instance markers are cleared here only when not watching; the menu exit paths clear
            ' them before calling Close.
            If intStartMode = 0 Then
                SetSubKeyValue(c_MainWatchInstanceSubKey, "0")
            ElseIf intStartMode = 5 Then
                SetSubKeyValue(c_TempWatchInstanceSubKey, "0")
            End If
        End If
    End Sub


    Private Sub cbxTempUseKey_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbxTempUseKey.SelectedIndexChanged
        ' The chosen key is saved at once, without waiting for the settings lock.
        strTempUseKey = cbxTempUseKey.Text
        SaveConfigALL()
    End Sub

    '一時保存復号の方法を鍵ファイルにする場合パスワード図表はグレーアウトする
    Private Sub chkPwdKey_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkPwdKey.CheckedChanged
        ' The check box means "use password", so checking it turns blnUseKeyFile off and greys out
        ' the key choice; nothing is saved here.
        If chkPwdKey.Checked = True Then
            blnUseKeyFile = False
            cbxTempUseKey.Enabled = False
        Else
            blnUseKeyFile = True
            cbxTempUseKey.Enabled = True
        End If
    End Sub
#End Region

#Region "内部データからの探索"
    'ファイル名から復号キューの探索キーとなっている一時保管ファイル名を得る
    Private Function GetTransposeQueueNameByValue(ByVal strFilePath As String) As String
        Dim strTransposeQueues(,) As String
        Dim strTransposeQueue As String
        Dim strTemp As String
        Dim intCount As Integer
        Try
            ' A reverse lookup: GetAllSettings returns name/value pairs, or Nothing when the
            ' section does not exist, and the name whose stored value equals strFilePath is
            ' returned.
            strTransposeQueues = GetAllSettings("AutoCrypto", c_TransposeQueueSubKey)
            If Not strTransposeQueues Is Nothing Then
                For intCount = 0 To UBound(strTransposeQueues)
                    strTransposeQueue = strTransposeQueues(intCount, 0)
                    strTemp = GetSetting("AutoCrypto", c_TransposeQueueSubKey, strTransposeQueue, _
                            "")
                    ' The first name whose value matches wins; no match or any exception gives "".
                    If strTemp = strFilePath Then
                        Return strTransposeQueue
                    End If
                Next
            End If
            Return ""

        Catch ex As Exception
            Return ""
        End Try
    End Function
#End Region

#Region "エントリーのスイープメソッド"
    'レジストリの復号ファイルキューにある項目が存在するか
    Private Function SweepDecryptFiles() As Boolean
        Dim strQueueFiles(,) As String
        Dim strQueueFile As String
        Dim intCount As Integer
        Try
            ' Queue entries are keyed by file path. Missing files are dropped from the queue, and
            ' files still present are passed to PauseWatch.
            strQueueFiles = GetAllSettings("AutoCrypto", c_DecryptFilesSubKey)
            If Not strQueueFiles Is Nothing Then
                For intCount = 0 To UBound(strQueueFiles)
                    strQueueFile = strQueueFiles(intCount, 0)
                    If Not File.Exists(strQueueFile) Then
                        DeleteSetting("AutoCrypto", c_DecryptFilesSubKey, strQueueFile)
                    Else
                        PauseWatch(strQueueFile)
                    End If
                Next
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    'レジストリの暗号ファイルキューにある項目が存在するか／削除されていないか／キューにあるのは正しいか
    Private Function SweepEncryptFiles() As Boolean
        Dim strQueueFiles(,) As String
        Dim strQueueFile As String
        Dim strQueuedName As String
        Dim intCount As Integer
        Try
            ' An entry is removed when its file is gone, when ExistDecryptedFile reports no
            ' decrypted copy, or when it is also recorded under c_EncryptQueueSubKey.
            strQueueFiles = GetAllSettings("AutoCrypto", c_EncryptFilesSubKey)
            If Not strQueueFiles Is Nothing Then
                For intCount = 0 To UBound(strQueueFiles)
                    strQueueFile = strQueueFiles(intCount, 0)
                    If Not File.Exists(strQueueFile) Then '暗号ファイルが存在すること
                        DeleteSetting("AutoCrypto", c_EncryptFilesSubKey, strQueueFile)
                    ElseIf ExistDecryptedFile(strQueueFile) = False Then '復号ファイルが存在すること
                        '(存在しないならキャンセルされたものとみなしキューから削除)
                        DeleteSetting("AutoCrypto", c_EncryptFilesSubKey, strQueueFile)
                    Else
                        ' A non-empty value under c_EncryptQueueSubKey means the file is tracked
                        ' there, so its entry in this section is removed.
                        strQueuedName = GetSetting("AutoCrypto", c_EncryptQueueSubKey, strQueueFile, "")
                        If strQueuedName <> "" Then 'キューファイルに記録されているか
                            DeleteSetting("AutoCrypto", c_EncryptFilesSubKey, strQueueFile)
                        End If
                    End If
                Next
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    'レジストリの復号用に一時保存中のファイルキューにある項目が存在するか
    Private Function SweepTransposeQueue() As Boolean
        Dim strTransposeQueues(,) As String
        Dim strTransposeQueue As String
        Dim intCount As Integer
        Try
            ' Only entries whose file path no longer exists are removed; values are not examined.
            strTransposeQueues = GetAllSettings("AutoCrypto", c_TransposeQueueSubKey)
            If Not strTransposeQueues Is Nothing Then
                For intCount = 0 To UBound(strTransposeQueues)
                    strTransposeQueue = strTransposeQueues(intCount, 0)
                    If Not File.Exists(strTransposeQueue) Then
                        DeleteSetting("AutoCrypto", c_TransposeQueueSubKey, strTransposeQueue)
                    End If
                Next
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


#End Region

End Class
