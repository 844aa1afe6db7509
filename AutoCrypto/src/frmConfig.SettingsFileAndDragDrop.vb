' Saves and loads the form's settings as one encrypted text record, and handles files and folders
' dropped on the form. On save, DefineSaveConfigParam copies the fields into numbered
' strConfigParam slots. GetConfigUnion then joins the slots with carriage returns, and
' SaveConfigALL encrypts that text into a hidden settings file. LoadConfig reverses this through
' DevideConfigData and DefineLoadConfigParam and then fills the controls. The slot index is the
' only link between the two directions. Dropped folders go through the recursive
' EncryptFilesInFolder or DecryptFilesInFolder, and single files through the selected key, with
' the folder watchers paused around the work.
Option Strict On
Option Explicit On
Imports System.IO
Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

#Region "設定の保存と読み込み"
    '保存する設定 DefineLoadConfigParamと同じ順番にすること
    Private Sub DefineSaveConfigParam()
        ' Each slot index is the stored format, because DefineLoadConfigParam reads the same index
        ' back, so a new setting should take the next free index rather than shift existing ones.
        ' Booleans are written by CStr as "True" or "False". The date is written in the current
        ' culture's format, which IsDate and CDate read back on load.
        Try
            strConfigParam(0) = strWatchFolder
            strConfigParam(1) = strDefaultKey
            strConfigParam(2) = strAutoCryptFileData
            strConfigParam(3) = strAutoCryptKeyData
            strConfigParam(4) = strConfigPassword
            strConfigParam(5) = strAppUser
            strConfigParam(6) = strKeyFileData
            strConfigParam(7) = strPasswordData
            strConfigParam(8) = CStr(blnEncryptAutho)
            strConfigParam(9) = strWatchDrive
            strConfigParam(10) = CStr(blnRetry)
            strConfigParam(11) = CStr(blnAuthoErrAllowance)
            strConfigParam(12) = CStr(intAuthoTimeSpan)
            strConfigParam(13) = CStr(blnRequestNoPassword)
            strConfigParam(14) = CStr(blnDecryptAutho)
            strConfigParam(15) = CStr(intCountAuthoErr)
            strConfigParam(16) = CStr(dteLastAuthoTime)
            strConfigParam(17) = strPubKeyNameData
            strConfigParam(18) = strPubKeyDetailData
            strConfigParam(19) = strPubKeyXMLData
            strConfigParam(20) = CStr(blnHoldSourceTempEnc)
            strConfigParam(21) = CStr(blnHoldSourceTempDec)
            strConfigParam(22) = CStr(blnHoldSourcePswdEnc)
            strConfigParam(23) = CStr(blnHoldSourcePswdDec)
            strConfigParam(24) = strTempUseKey
            strConfigParam(25) = CStr(blnShowUncryptMsg)
            strConfigParam(26) = CStr(blnHoldSourceDec)
            strConfigParam(27) = strUserPassword
            strConfigParam(28) = CStr(blnEscapeUserCheck)
            strConfigParam(29) = CStr(blnWaitForExitProcess)
            strConfigParam(30) = strDecryptFolder
            strConfigParam(31) = CStr(blnTimerWatch)
        Catch ex As Exception

        End Try
    End Sub

    '設定を読み込む
    Private Sub DefineLoadConfigParam()
        ' An empty slot means the setting was never stored. CBool throws on text it cannot read,
        ' and the empty Catch then leaves every field after that slot with its current value.
        Try
            strWatchFolder = strConfigParam(0)
            strDefaultKey = strConfigParam(1)
            strAutoCryptFileData = strConfigParam(2)
            strAutoCryptKeyData = strConfigParam(3)
            strConfigPassword = strConfigParam(4)
            strConfigUser = strConfigParam(5)
            strKeyFileData = strConfigParam(6)
            strPasswordData = strConfigParam(7)
            ' Slots 8, 10, 13 and 14 fall back to False when empty. The other flag slots (11, 20
            ' to 23, 25, 26, 28, 29 and 31) keep the field's current value instead.
            If strConfigParam(8) <> "" Then
                blnEncryptAutho = CBool(strConfigParam(8))
            Else
                blnEncryptAutho = False
            End If
            strWatchDrive = strConfigParam(9)
            If strConfigParam(10) <> "" Then
                blnRetry = CBool(strConfigParam(10))
            Else
                blnRetry = False
            End If
            ' Saved with CStr(Boolean) as "True" or "False", like the flags around it.
            If strConfigParam(11) <> "" Then
                blnAuthoErrAllowance = CBool(strConfigParam(11))
            End If
            ' IsNumeric guards CInt, so a blank or damaged slot keeps the current time span
            ' instead of throwing; the error count in slot 15 is read the same way.
            If IsNumeric(strConfigParam(12)) Then
                intAuthoTimeSpan = CInt(strConfigParam(12))
            End If
            If strConfigParam(13) <> "" Then
                blnRequestNoPassword = CBool(strConfigParam(13))
            Else
                blnRequestNoPassword = False
            End If
            If strConfigParam(14) <> "" Then
                blnDecryptAutho = CBool(strConfigParam(14))
            Else
                blnDecryptAutho = False
            End If
            If IsNumeric(strConfigParam(15)) Then
                intCountAuthoErr = CInt(strConfigParam(15))
            End If
            ' Without a readable date, the last authorisation time is set to 30 days before the
            ' current moment rather than kept at its old value.
            If IsDate(strConfigParam(16)) Then
                dteLastAuthoTime = CDate(strConfigParam(16))
            Else
                dteLastAuthoTime = Now.AddDays(-30)
            End If
            strPubKeyNameData = strConfigParam(17)
            strPubKeyDetailData = strConfigParam(18)
            strPubKeyXMLData = strConfigParam(19)
            If strConfigParam(20) <> "" Then
                blnHoldSourceTempEnc = CBool(strConfigParam(20))
            End If
            If strConfigParam(21) <> "" Then
                blnHoldSourceTempDec = CBool(strConfigParam(21))
            End If
            If strConfigParam(22) <> "" Then
                blnHoldSourcePswdEnc = CBool(strConfigParam(22))
            End If
            If strConfigParam(23) <> "" Then
                blnHoldSourcePswdDec = CBool(strConfigParam(23))
            End If
            strTempUseKey = strConfigParam(24)
            If strConfigParam(25) <> "" Then
                blnShowUncryptMsg = CBool(strConfigParam(25))
            End If
            If strConfigParam(26) <> "" Then
                blnHoldSourceDec = CBool(strConfigParam(26))
            End If
            ' An empty stored user password falls back to c_DefaultConfigPswd instead of being
            ' loaded as empty text.
            If strConfigParam(27) <> "" Then
                strUserPassword = strConfigParam(27)
            Else
                strUserPassword = c_DefaultConfigPswd
            End If
            If strConfigParam(28) <> "" Then
                blnEscapeUserCheck = CBool(strConfigParam(28))
            End If
            If strConfigParam(29) <> "" Then
                blnWaitForExitProcess = CBool(strConfigParam(29))
            End If
            strDecryptFolder = strConfigParam(30)
            If strConfigParam(31) <> "" Then
                blnTimerWatch = CBool(strConfigParam(31))
            End If
        Catch ex As Exception

        End Try
    End Sub
    
    ''' <summary>
    ''' Calls DefineSaveConfigParam first so the slots hold the current fields, then appends each of
    ''' the first c_ConfigCountItems slots followed by a Cr. With two slots "A" and "B" the result
    ''' is "A", Cr, "B", Cr. Any exception yields an empty string.
    ''' </summary>
    Private Function GetConfigUnion() As String
        Dim intLoop As Integer, strConfigUnion As String = ""
        Try
            Call DefineSaveConfigParam()
            For intLoop = 0 To c_ConfigCountItems - 1
                strConfigUnion &= strConfigParam(intLoop) & ControlChars.Cr
            Next
            Return strConfigUnion
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Splits the decrypted text on Cr back into strConfigParam. Because GetConfigUnion ends with a
    ''' Cr, n stored items split into n+1 elements, the last one empty, so the loop can read index
    ''' c_ConfigCountItems. Text with fewer items makes GetValue throw at the first missing index.
    ''' The Catch then shows a notice and returns False, with the slots before that index already
    ''' overwritten.
    ''' </summary>
    Private Function DevideConfigData(ByVal strConfigData As String) As Boolean
        Try
            ' Empty input returns False without touching the slots.
            If strConfigData = "" Then
                Return False
            End If
            Dim strTempArray() As String = strConfigData.Split(ControlChars.Cr)
            Dim intLoop As Integer = 0
            For intLoop = 0 To c_ConfigCountItems
                strConfigParam(intLoop) = CStr(strTempArray.GetValue(intLoop))
            Next
            Return True
        Catch ex As Exception
            MsgBox("設定の形式を変更しました", MsgBoxStyle.Information, "設定形式変更")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Saving needs strConfigFolder to be set, to equal what GetConfigFolder returns now, and to
    ''' exist on disk; each failure shows its own message. The Catch has no Return, so an exception
    ''' makes the function return False, the Boolean default.
    ''' </summary>
    Private Function AllowSaveConfig() As Boolean
        Try
            If strConfigFolder <> "" Then
                If strConfigFolder = GetConfigFolder() Then
                    If System.IO.Directory.Exists(strConfigFolder) Then
                        Return True
                    Else
                        MsgBox("設定保存フォルダが見つかりません。")
                        Return False
                    End If
                Else
                    MsgBox("設定保存フォルダが改ざんされているので保存できません。")
                    Return False
                End If
            Else
                MsgBox("設定が完了していないので保存できません。")
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "設定保存判定エラー")
        End Try
    End Function

    '設定の保存
    Private Sub SaveConfigALL()
        Try
            If AllowSaveConfig() = False Then
                ' A refused save closes the form without writing anything.
                Me.Close()
                Exit Sub
            End If
            Dim strConfigUnion As String = GetConfigUnion
            ' LoadConfig sets the same key file path and password before it decrypts this file.
            crpCrypto.SaltIVFile = strKeyRing & System.IO.Path.DirectorySeparatorChar & c_ConfigKey
            crpCrypto.Password = c_ConfigPswd
            ' The file is marked Hidden only after EncryptConfigData reports success and the file
            ' exists. SetAttr sets the attributes to Hidden alone, replacing any others.
            If crpCrypto.EncryptConfigData(strConfigUnion, strConfigFile) Then
                If System.IO.File.Exists(strConfigFile) Then
                    SetAttr(strConfigFile, FileAttribute.Hidden)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "設定保存エラー")
        End Try
    End Sub

    '設定の読み込み
    Private Function LoadConfig() As Boolean
        Try
            ' The file name is the user name plus c_DefaultExtension, so strConfigFolder and
            ' strAppUser must be set before this runs. The path stays in strConfigFile, which
            ' SaveConfigALL writes to.
            strConfigFile = strConfigFolder & System.IO.Path.DirectorySeparatorChar & strAppUser & c_DefaultExtension
            If System.IO.File.Exists(strConfigFile) Then
                ' The settings key file must also exist; without it, no decryption is attempted
                ' and the missing key is reported.
                If System.IO.File.Exists(strKeyRing & System.IO.Path.DirectorySeparatorChar & c_ConfigKey) Then
                    Dim strConfigUnion As String
                    crpCrypto.SaltIVFile = strKeyRing & System.IO.Path.DirectorySeparatorChar & c_ConfigKey
                    crpCrypto.Password = c_ConfigPswd
                    strConfigUnion = crpCrypto.DecryptConfigData(strConfigFile)
                    ' DefineLoadConfigParam runs whatever DevideConfigData returns, reading the
                    ' slots as they stand.
                    Call DevideConfigData(strConfigUnion)
                    Call DefineLoadConfigParam()
                    tbxWatchFolder.Text = strWatchFolder
                    tbxWatchDrive.Text = strWatchDrive
                    tbxDecryptFolder.Text = strDecryptFolder
                    chkTimerWatch.Checked = blnTimerWatch
                    chkEncryptAutho.Checked = blnEncryptAutho
                    chkDecryptAutho.Checked = blnDecryptAutho
                    chkRequestNoPassword.Checked = blnRequestNoPassword
                    chkAuthoErrAllowance.Checked = blnAuthoErrAllowance
                    cbxAuthoTimeSpan.Text = CStr(intAuthoTimeSpan)
                    ' The counter label is blank when there are no authorisation errors. For
                    ' example, 0 shows nothing and 3 shows the count of 3.
                    If intCountAuthoErr > 0 Then
                        lblCountAuthoErr.Text = "現在: " & intCountAuthoErr & " 回"
                    Else
                        lblCountAuthoErr.Text = ""
                    End If
                    chkHoldSourceTempKeyEnc.Checked = blnHoldSourceTempEnc
                    chkHoldSourceTempKeyDec.Checked = blnHoldSourceTempDec
                    chkHoldSourcePswdEnc.Checked = blnHoldSourcePswdEnc
                    chkHoldSourcePswdDec.Checked = blnHoldSourcePswdDec
                    chkRetry.Checked = blnRetry
                    chkShowUncryptMsg.Checked = blnShowUncryptMsg
                    chkHoldSourceDec.Checked = blnHoldSourceDec
                    chkWaitForExitProcess.Checked = blnWaitForExitProcess
                    chkEscapeUserCheck.Checked = blnEscapeUserCheck
                    tbxAppUser.Text = strAppUser
                    lblLastAuthoTime.Text = CStr(dteLastAuthoTime)
                    ' The list views and key combo boxes are filled from the loaded data. The
                    ' combo box texts are set after LoadComboBox has filled their lists.
                    Call LoadTwoColumnListView(lstAutoCrypt, strAutoCryptFileData, strAutoCryptKeyData)
                    Call LoadTwoColumnListView(lstKeyList, strKeyFileData, strPasswordData)
                    Call LoadTwoColumnListView(lstPubKeyList, strPubKeyNameData, strPubKeyDetailData)
                    Call LoadComboBox(cbxDefaultKey, strKeyFileData)
                    Call LoadComboBox(cbxTempUseKey, strKeyFileData)
                    Call LoadComboBox(cbxAutoCryptKey, strKeyFileData)
                    cbxDefaultKey.Text = strDefaultKey
                    cbxTempUseKey.Text = strTempUseKey
                    Return True
                Else
                    MsgBox("設定キーが見つかりません。", MsgBoxStyle.Critical, "AutoCrypto設定ファイル読み込みエラー")
                    Return False
                End If
            Else
                MsgBox("設定ファイルが見つかりません。")
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "設定読み込みエラー")
            Return False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Offers Move for dropped files when the source allows it. It switches to Copy when Copy is
    ''' allowed and bit 8 of KeyState, the Ctrl key, is set. Data without a file list leaves Effect
    ''' as it was.
    ''' </summary>
    Private Sub frmConfig_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragOver
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            If CBool(e.AllowedEffect And DragDropEffects.Move) Then
                e.Effect = DragDropEffects.Move
            End If

            If CBool(e.AllowedEffect And DragDropEffects.Copy) Then
                If CBool(e.KeyState And 8) Then
                    e.Effect = DragDropEffects.Copy
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Accepts a drop of only folders or only files. It picks an action code, and when intStartMode
    ''' is 0 it pauses the folder watchers. It then processes each path and resumes the watchers
    ''' only if this handler paused them. Any exception shows a single error message.
    ''' </summary>
    Private Sub frmConfig_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Dim blnFile As Boolean = False
        Dim blnFolder As Boolean = False
        Try
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                Dim intAction As Integer
                Dim strDroppedPath As String
                Dim strFilePath() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())
                Dim intCount As Integer = 0
                For intCount = 0 To strFilePath.GetUpperBound(0)
                    ' GetAttr's Directory bit classifies each path. As soon as both kinds have
                    ' been seen, the whole drop stops before anything is processed.
                    If (GetAttr(strFilePath(intCount)) And FileAttribute.Directory) = FileAttribute.Directory Then
                        blnFolder = True
                    Else
                        blnFile = True
                    End If
                    If blnFolder And blnFile Then
                        MsgBox("ファイルとフォルダが混在しています。どちらかにしてください。")
                        Exit Sub
                    End If
                Next
                If blnFolder Then
                    ' OkCancel (1) Or AbortRetryIgnore (2) gives 3, the value of YesNoCancel. The
                    ' box therefore shows Yes, No and Cancel, which the Yes and No checks below
                    ' rely on.
                    intAction = MsgBox("フォルダ内のファイルを一括処理します。" & vbCrLf & vbCrLf & "処理を選択してください。" & vbCrLf & vbCrLf & "　　暗号化するとき　「は　い」" & vbCrLf & "　　復号化するとき　「いいえ」" & vbCrLf & "　　中止するとき「キャンセル」", MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.MsgBoxSetForeground, "フォルダ処理")
                    If intAction = MsgBoxResult.Yes Then
                        If MsgBox("フォルダ内のファイルをすべて暗号化しますか？" & vbCrLf & vbCrLf & "処理方法の確認:" & vbCrLf & "　　鍵は自動選択されます。" & vbCrLf & "　　元のファイルは削除されます。" & vbCrLf & "　　暗号化したときに同じ名前のファイルがあったら別ファイルとします。" & vbCrLf & "　　暗号化されているファイルは処理しません。" & vbCrLf & vbCrLf & "フォルダ内のファイルが使用中でないことを確認して下さい。" & vbCrLf & "処理するファイルが多いと時間がかかることがあります。", MsgBoxStyle.OkCancel Or MsgBoxStyle.MsgBoxSetForeground, "一括暗号化確認") = MsgBoxResult.Ok Then
                            intAction = 0
                        Else
                            Exit Sub
                        End If
                    ElseIf intAction = MsgBoxResult.No Then
                        '復号化
                        If DecryptUserAutho() = False Then
                            Exit Sub
                        End If
                        intAction = MsgBox("重要事項：" & vbCrLf & vbCrLf & "処理を実行する前に、このフォルダのバックアップを作成しておく事を強く推奨します。" & vbCrLf & vbCrLf & "処理を実行してよろしいですか？", MsgBoxStyle.OkCancel Or MsgBoxStyle.MsgBoxSetForeground, "バックアップの推奨")
                        If intAction = MsgBoxResult.Ok Then
                            If MsgBox("フォルダ内のファイルをすべて復号化しますか？" & vbCrLf & vbCrLf & "処理方法の確認:" & vbCrLf & "　　鍵は自動選択されます。" & vbCrLf & "　　元の暗号化ファイルは削除されます。" & vbCrLf & "　　復号化したときに同じ名前のファイルがあったら別ファイルとします。" & vbCrLf & "　　暗号化されていないファイルは処理しません。" & vbCrLf & vbCrLf & "フォルダ内のファイルが使用中でないことを確認して下さい。" & vbCrLf & "処理するファイルが多いと時間がかかることがあります。", MsgBoxStyle.OkCancel Or MsgBoxStyle.MsgBoxSetForeground, "一括復号化確認") = MsgBoxResult.Ok Then
                                intAction = 1
                            Else
                                Exit Sub
                            End If
                        Else
                            Exit Sub
                        End If
                    Else
                        Exit Sub
                    End If
                ElseIf blnFile Then
                    ' Files need no action choice, because each one is encrypted or decrypted on
                    ' its own below. With a key file, confirmation is asked only when the
                    ' temporary key differs from the default. Without one, the password-only mode
                    ' is always confirmed.
                    If blnUseKeyFile Then
                        If strDefaultKey <> strTempUseKey Then
                            '鍵を調べる
                            If MsgBox(strTempUseKey & "を使用します。よろしいですか？", MsgBoxStyle.OkCancel Or MsgBoxStyle.MsgBoxSetForeground, "鍵指定確認") = MsgBoxResult.Cancel Then
                                Exit Sub
                            End If
                        End If
                    Else
                        If MsgBox("パスワードだけで暗号化/復号化します。よろしいですか？", MsgBoxStyle.OkCancel Or MsgBoxStyle.MsgBoxSetForeground, "パスワード処理確認") = MsgBoxResult.Cancel Then
                            Exit Sub
                        End If
                    End If
                    intAction = 2
                End If
                '監視フォルダを一時停止
                If intStartMode = 0 Then
                    If IsFileWatching() Then
                        blnPause = True
                        If System.IO.Directory.Exists(strWatchFolder) Then
                            fswWatcher.EnableRaisingEvents = False
                        End If
                        If System.IO.Directory.Exists(strWatchDrive) Then
                            fswWatcherA.EnableRaisingEvents = False
                        End If
                    End If
                End If
                ' intAction 0 is batch encryption, 1 is batch decryption and 2 is single files;
                ' every other path has already left the Sub.
                If intAction = 0 Then
                    For intCount = 0 To strFilePath.GetUpperBound(0)
                        strDroppedPath = strFilePath(intCount)
                        '一括暗号化
                        If WatchFolderCheck(strDroppedPath, False) Then
                            If EncryptFilesInFolder(strDroppedPath) Then
                            Else
                                If MsgBox(strDroppedPath & "フォルダで暗号化に失敗しました。処理を続行しますか？", MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground, Me.Text) = MsgBoxResult.No Then
                                    Exit For
                                End If
                            End If
                        Else
                            MsgBox("このフォルダのファイルは暗号化できません。" & vbCrLf & strDroppedPath, MsgBoxStyle.MsgBoxSetForeground, "暗号化対象外フォルダ")
                        End If
                    Next
                ElseIf intAction = 1 Then
                    '一括復号化
                    blnAutoDecReName = True
                    For intCount = 0 To strFilePath.GetUpperBound(0)
                        strDroppedPath = strFilePath(intCount)
                        If DecryptFilesInFolder(strDroppedPath, True) Then
                        Else
                            If MsgBox(strDroppedPath & "フォルダで復号化に失敗しました。処理を続行しますか？", MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground, Me.Text) = MsgBoxResult.No Then
                                Exit For
                            End If
                        End If
                    Next
                    blnAutoDecReName = False
                Else
                    '選択されている鍵で処理する
                    For intCount = 0 To strFilePath.GetUpperBound(0)
                        strDroppedPath = strFilePath(intCount)
                        ' AllowCrypt filters each file, then IsEncrypted picks the direction.
                        ' MustHoldSource is called with True for encryption and False for
                        ' decryption to decide whether the source is kept. A DecryptByUseKey
                        ' result of 1 leads to RetryDecrypt only when retry is enabled.
                        If AllowCrypt(strDroppedPath) Then
                            If IsEncrypted(strDroppedPath) = False Then
                                blnHoldSourceFile = MustHoldSource(True, False)
                                If EncryptByUseKey(strDroppedPath, blnHoldSourceFile) Then
                                End If
                            Else
                                blnHoldSourceFile = MustHoldSource(False, False)
                                If DecryptByUseKey(strDroppedPath, blnHoldSourceFile) = 1 Then
                                    If blnRetry Then
                                        RetryDecrypt(strDroppedPath, blnHoldSourceFile)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
                '監視フォルダを再起動
                If intStartMode = 0 Then
                    ' The restart mirrors the pause: it happens only if blnPause was set above,
                    ' again only for folders that exist, and blnPause is cleared afterwards.
                    If IsFileWatching() Then
                        If blnPause Then
                            If System.IO.Directory.Exists(strWatchFolder) Then
                                fswWatcher.EnableRaisingEvents = True
                            End If
                            If System.IO.Directory.Exists(strWatchDrive) Then
                                fswWatcherA.EnableRaisingEvents = True
                            End If
                            blnPause = False
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ドラッグ＆ドロップ処理エラー")
        End Try
    End Sub

    ''' <summary>
    ''' Encrypts every file in the folder that is not yet encrypted using EncryptProc, then recurses
    ''' into each subfolder, so a tree is done depth first, files before subfolders. After a
    ''' failure, answering No returns False, which ends every calling level too. Exceptions show a
    ''' message and return False.
    ''' </summary>
    Private Function EncryptFilesInFolder(ByVal strFolderPath As String) As Boolean
        Try
            Dim strCurrentPath As String
            For Each strCurrentPath In System.IO.Directory.GetFiles(strFolderPath)
                If IsEncrypted(strCurrentPath) = False Then
                    'フォルダ内にあるファイルを暗号化する
                    If System.IO.File.Exists(strCurrentPath) Then
                        If EncryptProc(strCurrentPath, False, False) Then
                        Else
                            If MsgBox(strCurrentPath & "の暗号化に失敗しました。処理を続行しますか？", MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground, Me.Text) = MsgBoxResult.No Then
                                Return False
                            End If
                        End If
                    End If
                End If
            Next
            For Each strCurrentPath In System.IO.Directory.GetDirectories(strFolderPath)
                'フォルダ内のフォルダ
                ' A stop asked for inside a subfolder ends the whole folder too.
                If EncryptFilesInFolder(strCurrentPath) = False Then Return False
            Next
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "フォルダ内ファイル一括暗号化処理エラー")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' With blnShowMsg, files go through DecryptProc, where result 1 means failure and 2 means
    ''' cancellation, and each case asks whether to continue. Without it, only files that
    ''' IsAutoDecryptableFile accepts are decrypted by DecryptProcNoMsg, with no prompts and the
    ''' result ignored. Exceptions return False without a message.
    ''' </summary>
    Private Function DecryptFilesInFolder(ByVal strFolderPath As String, ByVal blnShowMsg As Boolean) As Boolean
        Try
            Dim intResult As Integer
            Dim strCurrentFolder As String
            Dim strCurrentFile As String
            For Each strCurrentFile In System.IO.Directory.GetFiles(strFolderPath)
                'フォルダ内の暗号化ファイルの処理
                If IsEncrypted(strCurrentFile) Then
                    If blnShowMsg Then
                        intResult = DecryptProc(strCurrentFile, False, False)
                        If intResult = 1 Then
                            '失敗
                            If blnRetry Then
                                'Retryが有効だったら
                                If RetryDecrypt(strCurrentFile, blnHoldSourceFile) Then

                                Else
                                    If MsgBox(strCurrentFile & "の復号化に失敗しました。処理を続行しますか？", MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground, Me.Text) = MsgBoxResult.No Then
                                        Return False
                                    End If
                                End If
                            Else
                                If MsgBox(strCurrentFile & "の復号化に失敗しました。処理を続行しますか？", MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground, Me.Text) = MsgBoxResult.No Then
                                    Return False
                                End If
                            End If
                        ElseIf intResult = 2 Then
                            '中止・キャンセル
                            If MsgBox(strCurrentFile & "の復号化を中止しました。処理を続行しますか？", MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground, Me.Text) = MsgBoxResult.No Then
                                Return False
                            End If
                        End If
                    Else
                        If IsAutoDecryptableFile(strCurrentFile) Then
                            DecryptProcNoMsg(strCurrentFile, False, False)
                        End If
                    End If
                End If
            Next
            For Each strCurrentFolder In System.IO.Directory.GetDirectories(strFolderPath)
                'フォルダ内のフォルダ
                ' A stop asked for inside a subfolder ends the whole folder too; the silent pass
                ' goes on with the other subfolders.
                If DecryptFilesInFolder(strCurrentFolder, blnShowMsg) = False AndAlso blnShowMsg Then Return False
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
