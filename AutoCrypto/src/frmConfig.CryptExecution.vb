' Runs the per-file encryption and decryption steps of the configuration form: eligibility checks
' on attributes, extension and watch state, handling of duplicate names, choice of key and
' password, and the crypto call that writes into a temporary file before SwapFiles puts the result
' in place. On the encrypt side, EncryptProc or EncryptByUseKey call FileAccessCheck,
' EncryptPreCheck and EncryptedFileCheck, load crpCrypto's Password (and SaltIVFile when a key
' file is used), and then call EncryptExecution. On the decrypt side, DecryptPreCheck runs, then
' DecryptedFileCheck or its silent twin DecryptedFileAutoCheck, then DecryptExecution, which needs
' crpCrypto to be set up the same way first. State is shared through form fields
' (strCurrentKeyFile, strCurrentKeyPath, strPassword, strPlaneFilePath, blnAutoEncReName,
' blnAutoDecReName) and through VB registry settings under "AutoCrypto" keyed by full path,
' chiefly the encrypt-queue section that marks a file as in use.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.security.cryptography
Imports System.text.RegularExpressions

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

#Region "private関数群"
    '一般
    '*********************************************************
    '処理可能なファイルか判定する
    'In  :戻り値  [OUT] 可能な場合：True
    'In  :strFilePath [IN] ファイルパス
    '*********************************************************
    Private Function IsCryptableFile(ByVal strFilePath As String) As Boolean
        ' Decides from the attribute bits alone. A missing or unreadable path makes GetAttributes
        ' throw, and the Catch turns that into False with no message.
        Try
            Dim blnResult As Boolean
            Dim strMsg As String = ""
            Dim intAttribute As Integer

            intAttribute = File.GetAttributes(strFilePath)

            ' Tested against the full attribute value before any reduction. A refusal here returns
            ' at once, so strMsg is set but no message box is shown.
            If intAttribute Mod 8192 >= 4086 Then
                strMsg = "オフラインファイルは処理できません"
                blnResult = False
                Return blnResult     '関数終了
            End If
            ' Reducing modulo 32 drops Archive (32) and all higher flags, leaving only ReadOnly 1,
            ' Hidden 2, System 4 and Directory 16. For example, an archived read-only file is 33,
            ' which becomes 1 and is refused as read-only.
            intAttribute = intAttribute Mod 32

            ' The branches run in order, so 16 to 31 is reported as a folder and 4 to 15 as a
            ' system file. A plain file reduces to 0 (Archive only, 32 mod 32, for example) and is
            ' accepted. Hidden-only (2) is refused silently because strMsg stays empty.
            If intAttribute = 0 Then
                blnResult = True
            ElseIf intAttribute >= 16 Then
                strMsg = "フォルダごと処理する場合は、フォルダをAutoCrypto画面にドロップします。"
                blnResult = False
            ElseIf intAttribute >= 4 Then
                strMsg = "システムファイルは処理できません"
                blnResult = False
            ElseIf intAttribute = 3 Then
                strMsg = "読み取り専用隠しファイルは処理できません"
                blnResult = False
            ElseIf intAttribute = 2 Then
                blnResult = False
            ElseIf intAttribute = 1 Then
                strMsg = "読み取り専用ファイルは処理できません"
                blnResult = False
            Else
                If MsgBox("特殊なファイルですが続行しますか？", MsgBoxStyle.SystemModal Or MsgBoxStyle.OkCancel, "処理可能ファイル判定") = MsgBoxResult.Ok Then
                    blnResult = True
                Else
                    blnResult = False
                End If
            End If

            ' Only refusals that carry a message are shown to the user; the caller gets False
            ' either way.
            If blnResult = False AndAlso strMsg <> "" Then
                ShowUncryptMsgBox(strMsg)
            End If

            Return blnResult

        Catch ex As Exception
            Return False
        End Try
    End Function
    '*********************************************************
    '暗号化可能なファイルか
    'フォルダを除外。監視中フォルダ・ドライブを除外
    'In  :戻り値    [OUT]   True :暗号化可能
    'In  :strFilePath[IN]   チェックするファイルのフルパス
    '*********************************************************
    Private Function AllowCrypt(ByVal strFilePath As String) As Boolean
        ' GetAttr is compared for equality, so this early exit applies only when the attributes
        ' are exactly Directory.
        If GetAttr(strFilePath) = FileAttribute.Directory Then Return False

        ' The watched folder is refused only while the watch-start button is disabled. Both this
        ' and the drive test are exact string comparisons on the whole path.
        If strFilePath = strWatchFolder Then
            If btnWatchStart.Enabled = False Then
                MsgBox("監視中のフォルダは処理できません。")
                Return False
            End If
        End If

        ' The watched drive is refused only while blnWatching is True. Every other path reaching
        ' here is allowed, including when no watch drive is set.
        If strWatchDrive <> "" Then
            If strFilePath = strWatchDrive AndAlso blnWatching = True Then
                MsgBox("監視中のドライブは処理できません。")
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function
    '*********************************************************
    'Rijndael暗号化されていればTrueを返します
    'In  :戻り値    [OUT] Rijndael暗号化されていればTrue→else
    'In  :strFilePath[IN] チェックするファイルのフルパス
    '*********************************************************
    Public Function IsEncrypted(ByVal strFilePath As String) As Boolean
        ' Judged only by whether the extension equals c_DefaultExtension. Content and existence
        ' are not examined, so a plain file renamed with that extension counts as encrypted.
        If System.IO.Path.GetExtension(strFilePath) = c_DefaultExtension Then
            Return True
        Else
            Return False
        End If
    End Function
    '*********************************************************
    'ファイル移動キューから移動先を取得
    'In  :戻り値    [OUT] 移動先パス
    '       strFullPath[IN] 移動元パス
    '*********************************************************
    Private Function GetFilePathTranspose(ByVal strFullPath As String) As String
        Try
            Dim strResult As String

            ' Reads the VB-settings value for the AutoCrypto application in the transpose-queue
            ' section, keyed by the source full path. A missing entry and any error both give "",
            ' so callers treat "" as no queued destination.
            strResult = GetSetting("AutoCrypto", c_TransposeQueueSubKey, strFullPath)

            If strResult <> "" Then
                Return strResult
            Else
                Return ""
            End If

        Catch ex As Exception
            Return ""
        End Try
    End Function
    '*********************************************************
    '指定のファイル末尾に接尾辞を付加する。
    '(をつける
    '○をつける
    'In  :戻り値       [OUT] 接尾辞を付加したパス
    '        strFullPath   [IN]  元のファイルパス
    '*********************************************************
    Private Function GetFilePathSuffix(ByVal strFullPath As String) As String
        Dim strParenOpen As String = "("
        Dim strParenClose As String = ")"
        Dim strFolder As String
        Dim strFileName As String
        Dim strFileExtension As String
        Dim strSearchFileName As String
        Dim blnSimilarName As Boolean
        Dim blnSearchEncryptedFile As Boolean
        Dim intNameLen As Integer
        Dim intIndexNumber As Integer
        Dim intFoundNumber As Integer

        blnSimilarName = False
        intIndexNumber = 0

        Try
            '環境の設定
            '接尾辞によるファイル存在チェック用に暗号化ファイルであることを保存
            '後方互換のため保存する
            If IsEncrypted(strFullPath) Then
                ' For an encrypted target the encrypted extension is stripped first, and
                ' blnSearchEncryptedFile remembers to put it back on the result.
                strFileName = System.IO.Path.GetFileNameWithoutExtension(strFullPath)
                blnSearchEncryptedFile = True
            Else
                strFileName = System.IO.Path.GetFileName(strFullPath)
                blnSearchEncryptedFile = False
            End If

            strFileExtension = System.IO.Path.GetExtension(strFileName)    '.cry.txt の場合に ".txt"を取得する。
            strFileName = System.IO.Path.GetFileNameWithoutExtension(strFileName)
            ' intNameLen is the stem length ("report" gives 6), used to slice every candidate name
            ' below.
            intNameLen = Len(strFileName)
            strFolder = GetFolderNameByFullPath(strFullPath)

            '**********以下接尾辞を検索***********
            '-----ファイル名を検索し添字を取得し、最大のものに+1する----
            ' Only files directly in the target's folder are compared; subfolders are not
            ' searched.
            For Each item As String In Directory.GetFiles(strFolder)
                ' A candidate matches when its first intNameLen characters equal the stem. So
                ' reporter.txt matches "report" too, but is dropped later because its remainder
                ' "er" is not in parentheses.
                strSearchFileName = Path.GetFileName(item)
                '最後が暗号化ファイルであれば暗号化前のファイル名で検索する
                If Mid(strSearchFileName, 1, intNameLen) = strFileName Then
                    blnSimilarName = True

                    ' An encrypted candidate loses its encrypted extension here and its own
                    ' extension at the next step. So report(4).txt with or without the encrypted
                    ' extension both reduce to "(4)".
                    If IsEncrypted(strSearchFileName) Then
                        '.cry.txtなら".cry"を類似ファイル最後とする
                        strSearchFileName = System.IO.Path.GetFileNameWithoutExtension(strSearchFileName)
                    End If
                Else
                    blnSimilarName = False
                End If

                If blnSimilarName Then
                    strSearchFileName = System.IO.Path.GetFileNameWithoutExtension(strSearchFileName)

                    '類似ファイル図分省略
                    strSearchFileName = Mid(strSearchFileName, intNameLen + 1, Len(strSearchFileName) - intNameLen)

                    '先頭文字が（なら文字列を切り取る
                    If Mid(strSearchFileName, 1, 1) = strParenOpen Then
                        strSearchFileName = Mid(strSearchFileName, 2, Len(strSearchFileName) - 1)
                        '最終文字が)なら文字列を切り取る
                        If Microsoft.VisualBasic.Right(strSearchFileName, 1) = strParenClose Then
                            strSearchFileName = Mid(strSearchFileName, 1, Len(strSearchFileName) - 1)

                            ' IsNumeric also accepts forms such as "-3" or "1.5". CInt makes -3
                            ' (never above the running maximum, which starts at 0) and rounds 1.5
                            ' to 2. A number beyond Integer range makes CInt throw, sending
                            ' control to the Catch.
                            If Microsoft.VisualBasic.IsNumeric(strSearchFileName) Then
                                intFoundNumber = CInt(strSearchFileName)

                                If intIndexNumber < intFoundNumber Then
                                    intIndexNumber = intFoundNumber
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' The maximum found plus one goes inside the parentheses, followed by the inner
            ' extension. The encrypted extension is appended only when the input had it.
            strFullPath = strFolder & System.IO.Path.DirectorySeparatorChar _
                            & strFileName & strParenOpen & (intIndexNumber + 1) & strParenClose & strFileExtension

            If blnSearchEncryptedFile Then strFullPath = strFullPath & c_DefaultExtension

            Return strFullPath

        Catch ex As Exception
            ' Any exception, including the CInt overflow above or an unreadable folder, is
            ' reported as the suffix-length error and returns "". Callers must treat "" as
            ' failure.
            MsgBox("これ以上長い接尾辞を作成できません。ファイル名を変更してください", MsgBoxStyle.Critical, "ファイル名接尾辞付加エラー")
            Return ""
        End Try
    End Function
    '*********************************************************
    'In  :戻り値    [OUT] 暗号化可能ならTrue 
    'In  :前処理のためのパスチェック。ファイル存在、暗号化済み等を確認。
    'In  :strFullPath[IN] ファイルフルパス 
    '*********************************************************
    Private Function EncryptPreCheck(ByVal strFullPath As String) As Boolean
        ' Each check returns False at its first refusal. A path rejected by EncryptFilePathCheck
        ' therefore never reaches the attribute check, the already-encrypted test or the
        ' authorization step.
        Try
            '許可されていないファイルパスをチェック
            If Not EncryptFilePathCheck(strFullPath) Then Return False

            '処理可能なファイルかチェック
            If Not IsCryptableFile(strFullPath) Then Return False

            If Not System.IO.File.Exists(strFullPath) Then Return False

            '暗号化済みファイルをチェック
            If IsEncrypted(strFullPath) Then Return False

            '暗号化処理の使用権限チェック（シングルユーザの場合は即True)
            If SkipEncryptAutho(strFullPath) Then
            Else
                If UserAutho() = False Then Return False
            End If

            Return True

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "暗号化事前検査エラー")
            Return False
        End Try
    End Function
    '*********************************************************
    '名前の重複する暗号化ファイルがある場合に警告する
    'In  :戻り値          [OUT]False・・・対処方法が指定されなかった
    'In  :blnEncryptedFileCheck[IN]TRUEの場合はチェックする
    '*********************************************************
    Private Function EncryptedFileCheck(ByVal strFullPath As String, _
                                        ByVal blnEncryptedFileCheck As Boolean) As Boolean
        ' Returns True when encryption may proceed, and stores the choice in the form field
        ' blnAutoEncReName: False means overwrite the existing encrypted file, True means encrypt
        ' under another name. When no encrypted duplicate exists, the field keeps its previous
        ' value. With the check disabled, a duplicate silently selects the new-name route.
        Try
            Dim intResult As Integer
            Dim strName As String

            strName = System.IO.Path.GetFileName(strFullPath)

            If ExistEncryptedFile(strFullPath) Then
                If blnEncryptedFileCheck Then
                    ' A non-empty encrypt-queue entry for this path is the record EncryptExecution
                    ' writes after a failed encryption. It blocks encryption outright, with no
                    ' choice offered.
                    If GetSetting("AutoCrypto", c_EncryptQueueSubKey, strFullPath, "") <> "" Then
                        MsgBox(strFullPath & "は使用中です。暗号化できません。", MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.ApplicationModal)
                        Return False
                    Else
                        intResult = MsgBox("同じ名前の暗号化ファイル '" & strName & ".cry' が存在するので" & vbCrLf & _
                               "使用中の可能性があります。使用中でないことを確認してから実行して下さい。" & vbCrLf & vbCrLf & _
                               "既存のファイルを上書きしますか？" & vbCrLf & vbCrLf & _
                               "　「はい(Y)」で暗号化ファイルを上書きします。" & vbCrLf & _
                               "　「いいえ(N)」で別ファイルとして暗号化します。" & vbCrLf & _
                               "　「キャンセル」で暗号化を中止します。", _
                               MsgBoxStyle.ApplicationModal Or _
                               MsgBoxStyle.OkCancel Or _
                               MsgBoxStyle.AbortRetryIgnore Or _
                               MsgBoxStyle.MsgBoxSetForeground, _
                               "暗号化ファイル重複")

                        ' OkCancel (1) Or AbortRetryIgnore (2) gives 3, the Yes/No/Cancel button
                        ' set, which is why the result is compared with vbYes and vbNo. Cancel or
                        ' closing the box falls to the last branch and aborts.
                        If intResult = vbYes Then
                            blnAutoEncReName = False
                        ElseIf intResult = vbNo Then
                            blnAutoEncReName = True
                        Else
                            Return False
                        End If
                    End If
                Else
                    blnAutoEncReName = True
                End If
            End If

            Return True

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "同名暗号化ファイル確認エラー")
            Return False
        End Try
    End Function
    '*********************************************************
    '暗号化実行
    'In  :戻り値      [OUT] 成否
    'In  :blnHoldSource [IN] True→元ファイルを残す False→消去
    'In  :blnUseKey     [IN] True→Key使用 False→パスワード
    '*********************************************************
    Private Function EncryptExecution(ByVal strFullPath As String, _
                                      ByVal blnHoldSource As Boolean, _
                                      ByVal blnUseKey As Boolean) As Boolean
        ' Encrypts into a temporary file in strUserFolder and then passes the source and temp
        ' paths to SwapFiles with its last flag False. crpCrypto's Password, and SaltIVFile when a
        ' key is used, must already be set by the caller. The outcome is carried in the
        ' function-name variable and returned at the end.
        Dim frmSpl As New frmSplash
        Try
            Dim strPlaneFileName As String
            Dim strTempFilePath As String
            Dim strRandomHead As String

            strPlaneFileName = System.IO.Path.GetFileName(strFullPath)
            frmSpl.lblSplashTitle.Text = "暗号化しています" & vbCrLf & strPlaneFileName
            frmSpl.Show()
            frmSpl.Refresh()

            strTempFilePath = strUserFolder _
                  & Path.DirectorySeparatorChar _
                  & strPlaneFileName

            'in Ver3.6 ユーザフォルダに同一の名前がある場合
            If File.Exists(strTempFilePath) Then
                ' Used only when the plain name is already taken in the user folder. The first
                ' digit is 1 to 9 and the next two are 0 to 8, because Int(9 * Rnd()) never
                ' reaches 9; for example, report.txt may become 517report.txt.
                Randomize()

                strRandomHead = CStr(Int((9 * Rnd()) + 1)) & CStr(Int(9 * Rnd())) & CStr(Int(9 * Rnd()))
                strTempFilePath = strUserFolder & Path.DirectorySeparatorChar & strRandomHead & strPlaneFileName
            End If

            ' When EncryptData succeeds but SwapFiles fails, the temporary file is removed so the
            ' user folder is left as it was.
            If crpCrypto.EncryptData(strFullPath, strTempFilePath, blnUseKey) Then
                If SwapFiles(strFullPath, strTempFilePath, blnHoldSource, False) = False Then
                    EncryptExecution = False
                    '一時ファイル削除
                    If File.Exists(strTempFilePath) Then File.Delete(strTempFilePath)
                Else
                    EncryptExecution = True
                End If
            Else
                ' On a failed encryption, the source's last-write time is saved under both the
                ' encrypt-queue and locked-files sections, keyed by the full path.
                ' EncryptedFileCheck later finds that encrypt-queue entry and refuses this path as
                ' in use.
                If System.IO.File.Exists(strFullPath) Then
                    Dim dtmLastWriteTime As DateTime

                    'フォルダ処理で回数が増えてしまうためインクリメントを廃止しました。
                    dtmLastWriteTime = System.IO.File.GetLastWriteTime(strFullPath)

                    'レジストリのロックを操作
                    SaveSetting("AutoCrypto", c_EncryptQueueSubKey, strFullPath, CStr(dtmLastWriteTime))
                    SaveSetting("AutoCrypto", c_LockedFilesSubKey, strFullPath, CStr(dtmLastWriteTime))
                End If

                EncryptExecution = False
                '一時ファイル削除
                If File.Exists(strTempFilePath) Then File.Delete(strTempFilePath)
            End If

            ' The splash is closed only on the normal path; the Catch disposes it instead.
            frmSpl.Close()
            frmSpl.Dispose()
            frmSpl = Nothing

            '一連の処理が正常終了した時点でTrueを返す
            Return EncryptExecution

        Catch ex As Exception
            ' An exception returns False without showing a message.
            frmSpl.Dispose()
            Return False
        End Try
    End Function
    '*********************************************************
    '暗号化処理の流れ
    '1.このファイルを暗号化するかどうかの確認
    '  →既に暗号化されていればこの処理は行わない
    '    自動暗号化→設定により自動実行
    '    単一暗号化（右クリックメニューからの処理）→ユーザ権限を確認
    '2.同一名のファイル存在があればチェック
    'In  :戻り値     [OUT] 暗号成否
    'In  :blnHoldSource[IN]暗号元ファイルを残す場合：True
    'In  :blnEncryptedFileCheck[IN]暗号化ファイル名がかぶる場合の処理確認：True
    '*********************************************************
    Private Function EncryptProc(ByVal strFullPath As String, _
                                 ByVal blnHoldSource As Boolean, _
                                 ByVal blnEncryptedFileCheck As Boolean) As Boolean
        ' The key comes from GetAutoCryptKeyFile for the file name, with strDefaultKey as the
        ' fallback when that returns "". The key file must exist in the strKeyRing folder, and
        ' GetProperPassword must give a non-empty password. Both are loaded into crpCrypto before
        ' EncryptExecution runs with the key flag always True. strCurrentKeyFile,
        ' strCurrentKeyPath and strPassword are form fields and keep these values after return.
        Try
            Dim strPlaneFileName As String

            ' FileAccessCheck sets the attributes to Normal before EncryptPreCheck runs, so when
            ' IsCryptableFile reads them the read-only, hidden and system bits have already been
            ' cleared.
            If FileAccessCheck(strFullPath) = False Then Return False
            If EncryptPreCheck(strFullPath) = False Then Return False
            If EncryptedFileCheck(strFullPath, blnEncryptedFileCheck) = False Then Return False

            strPlaneFileName = System.IO.Path.GetFileName(strFullPath)

            strCurrentKeyFile = GetAutoCryptKeyFile(strPlaneFileName)

            If strCurrentKeyFile = "" Then
                strCurrentKeyFile = strDefaultKey
            End If

            ' The key path is always the key-ring folder joined with the bare key file name.
            strCurrentKeyPath = strKeyRing & Path.DirectorySeparatorChar & strCurrentKeyFile

            If System.IO.File.Exists(strCurrentKeyPath) = False Then
                MsgBox("使用する鍵'" & strCurrentKeyFile & "'が鍵ホルダにありません。処理を中止します。")
                Return False
            End If

            strPassword = GetProperPassword(strCurrentKeyFile)

            If strPassword <> "" Then
                With crpCrypto
                    .SaltIVFile = strCurrentKeyPath
                    .Password = strPassword
                End With
            Else
                MsgBox("鍵'" & strCurrentKeyFile & "'は正しく登録されていません。処理を中止します。")
                Return False
            End If

            If EncryptExecution(strFullPath, blnHoldSource, True) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "暗号化処理エラー")
            Return False
        End Try
    End Function
    'Rijndaelの鍵を使用し暗号化
    'In  :戻り値     [OUT] 暗号成否
    'In  :blnHoldSource[IN]暗号元ファイルを残す場合：True
    Private Function EncryptByUseKey(ByVal strFullPath As String, ByVal blnHoldSource As Boolean) As Boolean
        ' Runs the same checks as EncryptProc, but always asks about a duplicate encrypted name.
        ' With blnUseKeyFile, the key named in strTempUseKey (or the default) is loaded exactly as
        ' in EncryptProc. Otherwise only a password from SetEncryptKeyPassword is set, and
        ' SaltIVFile keeps whatever value crpCrypto already had. Each Exit Function returns the
        ' default False.
        Try
            Dim strPlaneFileName As String

            '筐体の整合性をチェック
            If FileAccessCheck(strFullPath) = False Then Return False
            If EncryptPreCheck(strFullPath) = False Then Return False
            If EncryptedFileCheck(strFullPath, True) = False Then Return False

            strPlaneFileName = System.IO.Path.GetFileName(strFullPath)

            If blnUseKeyFile Then
                strCurrentKeyFile = strTempUseKey

                If strCurrentKeyFile = "" Then strCurrentKeyFile = strDefaultKey

                strCurrentKeyPath = strKeyRing & Path.DirectorySeparatorChar & strCurrentKeyFile

                If System.IO.File.Exists(strCurrentKeyPath) = False Then
                    MsgBox("使用する鍵'" & strCurrentKeyFile & "'が鍵ホルダにありません。処理を中止します。")
                    Exit Function
                End If

                strPassword = GetProperPassword(strCurrentKeyFile)

                If strPassword <> "" Then
                    With crpCrypto
                        .SaltIVFile = strCurrentKeyPath
                        .Password = strPassword
                    End With
                Else
                    MsgBox("鍵'" & strCurrentKeyFile & "'は正しく登録されていません。処理を中止します。")
                    Exit Function
                End If
            Else
                ' An empty return stops the operation with False and no further message.
                strPassword = SetEncryptKeyPassword()

                If strPassword <> "" Then
                    With crpCrypto
                        .Password = strPassword
                    End With
                Else
                    Exit Function
                End If
            End If

            ' blnUseKeyFile is passed through as the key flag, so the crypto call knows whether a
            ' key file or a bare password is in use.
            If EncryptExecution(strFullPath, blnHoldSource, blnUseKeyFile) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "鍵指定暗号化処理エラー")
            Return False
        End Try
    End Function
    '復号化処理の流れ
    '1.このファイルをそもそも暗号化したファイルであるかどうかの確認
    '    既に復号化されていればこの処理は行わない
    '    自動復号化→設定により自動実行
    '    単一復号化→ユーザ権限を確認
    '2.名前の重複する復号化ファイルがある場合に警告する
    '
    'In  :blnResult  [OUT] 成否
    'In  :strFullPath[IN] ファイルフルパス
    'In  :blnSingleAutho [IN] 単一処理の場合は真を渡す。復号化時は権限を確認
    Private Function DecryptPreCheck(ByVal strFullPath As String, ByVal blnSingleAutho As Boolean) As Boolean
        ' No FileAccessCheck runs before this, so IsCryptableFile sees the file's real attributes
        ' and refuses read-only, hidden or system encrypted files. Authorization is requested only
        ' when blnSingleAutho is True; any exception yields False.
        Try
            If IsCryptableFile(strFullPath) = False Then Return False
            If IsEncrypted(strFullPath) = False Then Return False

            If blnSingleAutho Then
                If DecryptUserAutho() Then
                Else
                    Return False
                End If
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    'Nameプロパティにアクセスできて且つファイル属性が標準であればTrueを返す
    'In  :戻り値     [OUT] True;標準　False:標準属性でない
    'In  :strFilePath[IN] シークするファイルフルパス
    'ファイル存在チェック・セキュリティチェックはNameプロパティに含まれる
    '上記以外をチェックする場合は戻り値ではなく例外箇所で
    Private Function FileAccessCheck(ByVal strFullPath As String) As Boolean
        ' Resets the attributes to Normal as a side effect that callers rely on. A missing file,
        ' denied access or any other exception from SetAttr gives False.
        Try
            'Security check（例外もここで検出）
            SetAttr(strFullPath, FileAttribute.Normal)

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Derives the plain path by dropping the last four characters (C:\d\a.txt.cry becomes
    ''' C:\d\a.txt) and leaves it in the form field strPlaneFilePath. Returns True to continue, and
    ''' records in blnAutoDecReName whether to overwrite (False) or decrypt under a new name (True).
    ''' Nothing is asked when the plain file is absent or blnAutoDecReName is already True.
    ''' </summary>
    Private Function DecryptedFileCheck(ByVal strFullPath As String) As Boolean
        Try
            Dim strName As String
            Dim intResult As Integer

            strPlaneFilePath = Mid(strFullPath, 1, Len(strFullPath) - 4)
            strName = System.IO.Path.GetFileName(strPlaneFilePath)

            If System.IO.File.Exists(strPlaneFilePath) Then
                ' An encrypt-queue entry for the plain path marks it as possibly open.
                ' IsTerminatedModule decides whether it is still in use, and while it is,
                ' decryption is refused.
                If GetSetting("AutoCrypto", c_EncryptQueueSubKey, strPlaneFilePath, "") <> "" Then
                    If IsTerminatedModule(strPlaneFilePath, False) = False Then
                        MsgBox(System.IO.Path.GetFileName(strFullPath) & "は使用中です。復号化できません。", MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.ApplicationModal)

                        Return False
                    Else
                        If blnAutoDecReName = True Then
                            ' NOP
                        Else
                            ' Start mode 1 combines OkCancel (1) Or YesNo (4) into 5, the
                            ' Retry/Cancel button set, hence the vbRetry test. Retry clears the
                            ' plain file's attributes and chooses overwrite, leaving the queue
                            ' entry in place.
                            If intStartMode = 1 Then
                                intResult = MsgBox("同じ名前の復号化ファイルが残っています。" & vbCrLf & _
                                       "ファイル名：" & strName & ".cry" & vbCrLf & vbCrLf & _
                                       "以下の可能性があります。" & vbCrLf & _
                                       "・異常終了が発生した。" & vbCrLf & _
                                       "・このファイルの拡張子に関連付けられたファイルの種類が適切でない。" & vbCrLf & vbCrLf & _
                                       "このファイルを開くことができない状態が続く場合は" & vbCrLf & _
                                       "・復号化してから開くか" & vbCrLf & _
                                       "・拡張子に関連付けられたアプリケーションを変更してみてください。" & vbCrLf & _
                                       "　　変更方法は、Windowsのヘルプで「拡張子をファイルの種類に関連付ける」" & vbCrLf & _
                                       "　　又は、AutoCryptoヘルプの「Q&A」をご参照下さい。" & vbCrLf & vbCrLf & _
                                       "再試行しますか？", _
                                       MsgBoxStyle.OkCancel Or _
                                       MsgBoxStyle.YesNo Or _
                                       MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.ApplicationModal, _
                                       "ファイルを開く_再試行")
                                If intResult = vbRetry Then
                                    SetAttr(strPlaneFilePath, FileAttribute.Normal)

                                    blnAutoDecReName = False
                                Else
                                    Return False
                                End If
                            Else
                                intResult = MsgBox("同じ名前の復号化ファイルが残っています。" & vbCrLf & _
                                       "ファイル名：" & strName & ".cry" & vbCrLf & vbCrLf & _
                                       "既存のファイルを上書きしますか？" & vbCrLf & vbCrLf & _
                                       "　「はい(Y)」で復号化ファイルを上書きします。（開くことができない場合こちらを選択して下さい。)" & vbCrLf & _
                                       "　「いいえ(N)」で別ファイルとして復号化します。" & vbCrLf & _
                                       "　「キャンセル」で中止します。",
                                       MsgBoxStyle.OkCancel Or _
                                       MsgBoxStyle.AbortRetryIgnore Or _
                                       MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.ApplicationModal, _
                                       "復号化ファイル重複")

                                ' Other start modes get value 3, Yes/No/Cancel. Both Yes and No
                                ' drop the encrypt-queue entry; the GetSetting guard means
                                ' DeleteSetting runs only when the entry exists.
                                If intResult = vbYes Then
                                    SetAttr(strPlaneFilePath, FileAttribute.Normal)
                                    If GetSetting("AutoCrypto", c_EncryptQueueSubKey, strPlaneFilePath, "") <> "" Then
                                        DeleteSetting("AutoCrypto", c_EncryptQueueSubKey, strPlaneFilePath)
                                    End If

                                    blnAutoDecReName = False
                                ElseIf intResult = vbNo Then
                                    If GetSetting("AutoCrypto", c_EncryptQueueSubKey, strPlaneFilePath, "") <> "" Then
                                        DeleteSetting("AutoCrypto", c_EncryptQueueSubKey, strPlaneFilePath)
                                    End If

                                    blnAutoDecReName = True
                                Else
                                    Return False
                                End If
                            End If
                        End If
                    End If
                Else
                    ' With no queue entry, the same three-way prompt appears, but no registry
                    ' entry is touched.
                    If blnAutoDecReName = True Then
                        ' NOP
                    Else
                        intResult = MsgBox("同じ名前の復号化ファイルが存在します。" & vbCrLf & _
                               "ファイル名：" & strName & ".cry" & vbCrLf & vbCrLf & _
                               "既存のファイルを上書きしますか？" & vbCrLf & vbCrLf & _
                               "　「はい(Y)」で復号化ファイルを上書きします。" & vbCrLf & _
                               "　「いいえ(N)」で別ファイルとして復号化します。" & vbCrLf & _
                               "　「キャンセル」で復号化を中止します。", _
                               MsgBoxStyle.OkCancel Or _
                               MsgBoxStyle.AbortRetryIgnore Or _
                               MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.ApplicationModal, _
                               "復号化ファイル重複")

                        If intResult = vbYes Then
                            SetAttr(strPlaneFilePath, FileAttribute.Normal)

                            blnAutoDecReName = False
                        ElseIf intResult = vbNo Then
                            blnAutoDecReName = True
                        Else
                            Return False
                        End If
                    End If
                End If
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same path derivation and checks as DecryptedFileCheck, but with no dialogs. An in-use plain
    ''' file returns False silently. Otherwise, unless blnAutoDecReName is already True, the
    ''' existing plain file is set to Normal and chosen for overwrite, and any encrypt-queue entry
    ''' for it is removed.
    ''' </summary>
    Private Function DecryptedFileAutoCheck(ByVal strFullPath As String) As Boolean
        Try
            Dim strName As String

            strPlaneFilePath = Mid(strFullPath, 1, Len(strFullPath) - 4)
            strName = System.IO.Path.GetFileName(strPlaneFilePath)

            If System.IO.File.Exists(strPlaneFilePath) Then
                If GetSetting("AutoCrypto", c_EncryptQueueSubKey, strPlaneFilePath, "") <> "" Then
                    If IsTerminatedModule(strPlaneFilePath, False) = False Then
                        Return False
                    Else
                        If blnAutoDecReName = True Then
                            'NOP
                        Else
                            SetAttr(strPlaneFilePath, FileAttribute.Normal)

                            If GetSetting("AutoCrypto", c_EncryptQueueSubKey, strPlaneFilePath, "") <> "" Then
                                DeleteSetting("AutoCrypto", c_EncryptQueueSubKey, strPlaneFilePath)
                            End If

                            blnAutoDecReName = False
                        End If
                    End If
                Else
                    If blnAutoDecReName = True Then
                        'NOP
                    Else
                        SetAttr(strPlaneFilePath, FileAttribute.Normal)
                        blnAutoDecReName = False
                    End If
                End If
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
    '復号化の実行
    'In  :assing  [OUT] 成否
    'In  :blnHoldSource[OUT] 復号元ファイル消去
    'In  :blnUseKey     [IN] True→Key使用 False→パスワード
    Private Function DecryptExecution(ByVal strFullPath As String, _
                                      ByVal blnHoldSource As Boolean, _
                                      ByVal blnUseKey As Boolean) As Boolean
        ' Mirrors EncryptExecution: decrypts into strUserFolder, then calls SwapFiles with its
        ' last flag True. Unlike encryption, a failed decrypt writes no registry entry, and
        ' exceptions are shown in a message box. The splash is created inside Try, hence the
        ' Nothing check in the Catch.
        Dim frmSpl As frmSplash = Nothing
        Try
            Dim strFileName As String
            Dim strPlaneFileName As String
            Dim strTempFilePath As String
            Dim strRandomHead As String

            strFileName = GetFileNameByFullPath(strFullPath)
            ' Drops the last four characters of the encrypted name, so a.txt.cry gives a.txt for
            ' the temporary file.
            strPlaneFileName = Mid(strFileName, 1, Len(strFileName) - 4)

            frmSpl = New frmSplash
            frmSpl.lblSplashTitle.Text = "復号化しています" & vbCrLf & strFileName
            frmSpl.Show()
            frmSpl.Refresh()

            strTempFilePath = strUserFolder _
                  & Path.DirectorySeparatorChar _
                  & strPlaneFileName

            'in Ver3.6 ユーザフォルダに同一の名前がある場合
            If System.IO.File.Exists(strTempFilePath) Then
                ' Same three-digit random prefix as in EncryptExecution, applied only when the
                ' plain name is already present in the user folder.
                Randomize()

                strRandomHead = CStr(Int((9 * Rnd()) + 1)) & CStr(Int(9 * Rnd())) & CStr(Int(9 * Rnd()))
                strTempFilePath = strUserFolder & Path.DirectorySeparatorChar & strRandomHead & strPlaneFileName
            End If

            ' Whether SwapFiles fails or DecryptData fails, the temporary file is removed and
            ' False is returned.
            If crpCrypto.DecryptData(strFullPath, strTempFilePath, blnUseKey) Then
                If SwapFiles(strFullPath, strTempFilePath, blnHoldSource, True) = False Then
                    DecryptExecution = False
                    '一時ファイル削除
                    If File.Exists(strTempFilePath) Then File.Delete(strTempFilePath)
                Else
                    DecryptExecution = True
                End If
            Else
                DecryptExecution = False
                '一時ファイル削除
                If File.Exists(strTempFilePath) Then File.Delete(strTempFilePath)
            End If

            frmSpl.Close()
            frmSpl.Dispose()
            frmSpl = Nothing

        Catch ex As Exception
            If Not frmSpl Is Nothing Then frmSpl.Dispose()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "復号化実行エラー")
            Return False
        End Try
    End Function

#End Region


End Class
