' Event handlers for the settings form's options, buttons and menus, all sharing module-level
' fields such as the option flags, folder paths, passwords and blnConfigChanged. Most check box
' handlers copy the box's state into a matching flag and set blnConfigChanged. A few ask for
' confirmation only when intStartMode is 0, and uncheck or recheck the box when the user declines.
' The folder, key ring and password buttons first pass guards (another running instance, a
' separate watch instance, or authentication), then show a dialog, and only then update the shared
' fields. Some of these mark the settings as changed, while others call SaveConfigALL at once; the
' backup buttons save the current settings before copying files out.
Option Strict Off
Option Explicit On

Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form
    
    ''' <summary>
    ''' The prompt and the flag update run only when intStartMode is 0, so in any other mode the box
    ''' changes without touching blnAuthoErrAllowance. If the user answers No, unchecking the box
    ''' raises this event again with Checked False. That nested call takes the Else branch and sets
    ''' blnAuthoErrAllowance to False and blnConfigChanged to True.
    ''' </summary>
    Private Sub chkAuthoErrAllowance_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAuthoErrAllowance.CheckedChanged
        Try
            If intStartMode = 0 Then
                If chkAuthoErrAllowance.Checked = True Then
                    If MsgBox("設定ファイルと鍵ホルダのバックアップが必須となります。" & vbCrLf & "設定ファイルと鍵ホルダの両方ともバックアップ済ですか？", MsgBoxStyle.YesNo, "設定ファイルバックアップ確認") = MsgBoxResult.Yes Then
                        blnAuthoErrAllowance = True
                        blnConfigChanged = True
                    Else
                        MsgBox("変更を中止します")
                        chkAuthoErrAllowance.Checked = False
                    End If
                Else
                    blnAuthoErrAllowance = False
                    blnConfigChanged = True
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "認証失敗許容チェック変更エラー")
        End Try
    End Sub

    ''' <summary>
    ''' Handles Click rather than CheckedChanged, so setting Checked from code in the revert
    ''' branches does not re-enter this handler. The flag is copied before the mode test, so it
    ''' follows the box in every start mode. Only mode 0 asks for confirmation, and a No puts both
    ''' the box and the flag back to their previous state.
    ''' </summary>
    Private Sub chkWaitForExitProcess_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkWaitForExitProcess.Click
        Try
            blnWaitForExitProcess = chkWaitForExitProcess.Checked
            If intStartMode = 0 Then
                If blnWaitForExitProcess = True Then
                    If MsgBox("ご注意：" & vbCrLf & "　すでに開いているファイルには変更が適用されません。" & vbCrLf & "　同種のアプリケーションが全て終了するまで暗号化されない事があります。" & vbCrLf & vbCrLf & "変更しますか？", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.No Then
                        chkWaitForExitProcess.Checked = False
                        blnWaitForExitProcess = chkWaitForExitProcess.Checked
                    End If
                Else
                    If MsgBox("変更しますか？", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.No Then
                        chkWaitForExitProcess.Checked = True
                        blnWaitForExitProcess = chkWaitForExitProcess.Checked
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "プロセス監視フラグ変更エラー")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the box into the flag and marks the settings changed, in every start mode; the
    ''' hold-source and retry handlers below follow the same pattern.
    ''' </summary>
    Private Sub chkHoldSourceTempKeyEnc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHoldSourceTempKeyEnc.CheckedChanged
        Try
            blnHoldSourceTempEnc = chkHoldSourceTempKeyEnc.Checked
            blnConfigChanged = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "鍵指定暗号化時元ファイル保持チェック変更エラー")
        End Try
    End Sub

    Private Sub chkHoldSourcePswdEnc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHoldSourcePswdEnc.CheckedChanged
        Try
            blnHoldSourcePswdEnc = chkHoldSourcePswdEnc.Checked
            blnConfigChanged = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "パスワード暗号化時元ファイル保持チェック変更エラー")
        End Try
    End Sub

    ''' <summary>
    ''' Active only when intStartMode is 0. Turning the option off prompts the user to turn it back
    ''' on. Answering Yes sets Checked to True, which raises this event again: the nested call sees
    ''' True, skips the prompt and calls SetHoldSourceDecOption. That option is then applied a
    ''' second time here once the outer call resumes.
    ''' </summary>
    Private Sub chkHoldSourceDec_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHoldSourceDec.CheckedChanged
        Try
            If intStartMode = 0 Then
                blnHoldSourceDec = chkHoldSourceDec.Checked
                If blnHoldSourceDec = False Then
                    If MsgBox("「復号化する時は元のファイルを残す」設定を強くおすすめします。" & vbCrLf & "元の暗号化ファイルを残すと様々な利点があります。" & vbCrLf & vbCrLf & "「復号化する時は元のファイルを残す」に戻しますか？", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                        chkHoldSourceDec.Checked = True
                        blnHoldSourceDec = True
                    End If
                End If
                SetHoldSourceDecOption()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "復号化時元ファイル保持チェック変更エラー")
        End Try
    End Sub

    Private Sub chkHoldSourceTempKeyDec_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHoldSourceTempKeyDec.CheckedChanged
        Try
            blnHoldSourceTempDec = chkHoldSourceTempKeyDec.Checked
            blnConfigChanged = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "鍵指定復号化時元ファイル保持チェック変更エラー")
        End Try
    End Sub

    Private Sub chkHoldSourcePswdDec_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHoldSourcePswdDec.CheckedChanged
        Try
            blnHoldSourcePswdDec = chkHoldSourcePswdDec.Checked
            blnConfigChanged = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "パスワード復号化時元ファイル保持チェック変更エラー")
        End Try
    End Sub

    ''' <summary>
    ''' Stores whether decryption is retried when it fails, per the check box, and marks the
    ''' settings changed.
    ''' </summary>
    Private Sub chkRetry_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRetry.CheckedChanged
        Try
            blnRetry = chkRetry.Checked
            blnConfigChanged = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "復号化できない時は再試行チェック変更エラー")
        End Try
    End Sub

    ''' <summary>
    ''' This flag is what ShowUncryptMsgBox tests before it shows anything.
    ''' </summary>
    Private Sub chkShowUncryptMsg_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowUncryptMsg.CheckedChanged
        Try
            blnShowUncryptMsg = chkShowUncryptMsg.Checked
            blnConfigChanged = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "処理中止メッセージ表示チェック変更エラー")
        End Try
    End Sub

    ''' <summary>
    ''' A confirmed LicenseCheck only reports that the license is registered. Otherwise LicenseAutho
    ''' is offered only when IsSupportOS returns True, and unsupported systems get a notice instead.
    ''' Exceptions are caught and dropped without a message.
    ''' </summary>
    Private Sub mnuLicense_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLicense.Click
        Try
            If LicenseCheck() = True Then
                MsgBox("ライセンス認証済みです")
            Else
                If IsSupportOS() Then
                    Dim strMsg As String
                    strMsg = "AutoCryptoのライセンスキーをお持ちの方は入力して下さい。" & vbCrLf & "試用期間（30日）の間はライセンスキーを入力しなくても" & vbCrLf & "自由にお使いいただけます。" & vbCrLf & vbCrLf & "試用期間の後もライセンスキーを入力せずにお使いいただけますが" & vbCrLf & "その場合は、監視機能を使用することができなくなります。" & vbCrLf & vbCrLf & "ライセンスキーを入力しますか？"
                    If MsgBox(strMsg, MsgBoxStyle.YesNo, "AutoCryptoライセンス認証") = MsgBoxResult.Yes Then
                        LicenseAutho()
                    End If
                Else
                    MsgBox("お使いのパソコンのOSは監視機能が動作しないバージョンなので" & vbCrLf & "ライセンス認証は不要です。")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnDecryptFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDecryptFolder.Click
        ' Because And is not short-circuiting, GetSubKeyValue is read even when intStartMode is
        ' not 0. The refusal applies only in mode 0 when that value is "1".
        If intStartMode = 0 And GetSubKeyValue(c_TempWatchInstanceSubKey) = "1" Then
            MsgBox("別途監視中なので変更出来ません")
            Exit Sub
        End If

        ' When the two passwords differ (split), the settings password is checked through
        ' ConfigAutho; when they are equal, UserAutho is used. Either failure ends the handler
        ' before any dialog opens.
        If strConfigPassword <> strUserPassword Then
            If ConfigAutho() = False Then
                Exit Sub
            End If
        Else
            If UserAutho() = False Then
                Exit Sub
            End If
        End If

        With fdlgWatchFolder
            '登録済なら初期表示はそこ
            If strDecryptFolder <> "" Then
                .SelectedPath = strDecryptFolder
            End If

            .Description = "復号化フォルダを指定してください。" & vbCrLf & "復号化フォルダに保存された暗号化ファイルは自動的に復号化されます。"
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then

                ' The chosen path must pass WatchFolderCheck and must not clash with the watch
                ' folder or the watch drive as judged by IsDupeString. Any failure exits before
                ' strDecryptFolder changes, so a rejected choice leaves the old folder, the text
                ' box and blnConfigChanged as they were.
                If WatchFolderCheck(.SelectedPath, True) = False Then Exit Sub

                'このフォルダが監視フォルダだと困る
                If IsDupeString(.SelectedPath, strWatchFolder) = True Then
                    MsgBox("選択した'" & .SelectedPath & "'は" & vbCrLf & "監視フォルダ'" & strWatchFolder & "'と競合しています")
                    Exit Sub
                End If

                'このフォルダが監視ドライブだと困る
                If IsDupeString(.SelectedPath, strWatchDrive) = True Then
                    MsgBox("選択した'" & .SelectedPath & "'は" & vbCrLf & "監視ドライブ'" & strWatchDrive & "'と競合しています")
                    Exit Sub
                End If

                strDecryptFolder = .SelectedPath

                tbxDecryptFolder.Text = strDecryptFolder
                blnConfigChanged = True
                MsgBox("復号化フォルダを変更しました。" & vbCrLf & vbCrLf & "ご注意：他のパソコンがAutoCryptoで監視しているフォルダを競合監視しないで下さい。")

            End If

        End With
    End Sub

    ''' <summary>
    ''' Uses the same separate-watch guard as btnDecryptFolder_Click. Nothing happens when no folder
    ''' is set or the user declines, and exceptions are dropped silently.
    ''' </summary>
    Private Sub btnDecryptFolderClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDecryptFolderClear.Click
        Try
            If intStartMode = 0 And GetSubKeyValue(c_TempWatchInstanceSubKey) = "1" Then
                MsgBox("別途監視中なので変更出来ません")
                Exit Sub
            End If
            If strDecryptFolder <> "" Then
                If MsgBox("復号化フォルダをリセットしますか?", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then

                    ' Runs while strDecryptFolder still holds the old path; the field, the text
                    ' box and the change flag are cleared only afterwards.
                    EndDecryptFolderWatch()

                    strDecryptFolder = ""
                    tbxDecryptFolder.Text = ""
                    blnConfigChanged = True
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Records the timer watch choice and marks the settings changed.
    ''' </summary>
    Private Sub chkTimerWatch_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTimerWatch.CheckedChanged
        Try
            blnTimerWatch = chkTimerWatch.Checked
            blnConfigChanged = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "タイマー監視チェック変更エラー")
        End Try
    End Sub

    ''' <summary>
    ''' Busy-waits on DateAndTime.Timer, the seconds since midnight, until more than intWaitSecond
    ''' seconds have passed. The start is rounded by CInt, so the wait may run up to half a second
    ''' shorter or longer than requested. For example, with the start at 100.6 rounded to 101 and
    ''' intWaitSecond 2, the loop ends once Timer exceeds 103. The method returns True both when the
    ''' loop finishes and when an exception is caught.
    ''' </summary>
    Private Function WaitSeconds(ByVal intWaitSecond As Integer) As Boolean
        Try
            Dim intDummy As Integer = 0
            Dim dblStartTime As Double = CInt(DateAndTime.Timer)
            Do Until DateAndTime.Timer - dblStartTime > intWaitSecond
                ' Timer starts again from 0 at midnight, so the start moves back by a day.
                If DateAndTime.Timer < dblStartTime - 1 Then dblStartTime -= 86400
                intDummy = intDummy + intDummy
            Loop
            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' A width of 0 on column 1 of lstKeyList is treated as hidden. Showing the passwords sets the
    ''' width to 72 and needs a Yes, while hiding them needs no confirmation. The button caption is
    ''' switched to match, keeping its &amp;P access key.
    ''' </summary>
    Private Sub btnShowPassword_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowPassword.Click
        Try
            If lstKeyList.Columns(1).Width = 0 Then
                If MsgBox("パスワードを表示しますか？", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                    lstKeyList.Columns(1).Width = 72
                    btnShowPassword.Text = "パスワード非表示(&P)"
                End If
            Else
                lstKeyList.Columns(1).Width = 0
                btnShowPassword.Text = "パスワード表示(&P)"
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows the message only while blnShowUncryptMsg is set, which the chkShowUncryptMsg box
    ''' controls. MsgBoxSetForeground brings the box to the front, and the added text tells the user
    ''' which setting turns these messages off.
    ''' </summary>
    Sub ShowUncryptMsgBox(ByVal strMessage As String)
        Try
            If blnShowUncryptMsg Then
                MsgBox(strMessage & vbCrLf & vbCrLf & "このメッセージを表示しないようにするには" & vbCrLf & "基本設定の「処理できない時はメッセージを表示する」をオフにします。", MsgBoxStyle.OkOnly + MsgBoxStyle.MsgBoxSetForeground, "AutoCrypto")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Splitting is confirmed only while the two passwords are still equal; once split, the dialog
    ''' opens directly.
    ''' </summary>
    Private Sub btnConfigPassword_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConfigPassword.Click
        Dim pdlgPassword As New frmPassword

        If strConfigPassword = strUserPassword Then
            '現在の設定パスワードとユーザーパスワードが同じなら警告を表示
            If MsgBox("設定パスワードをユーザーパスワードから分割しようとしています。" & vbCrLf & "この機能は設定ファイルを配布するときだけ使用して下さい。" & vbCrLf & vbCrLf & "パスワード分割を続行しますか？", MsgBoxStyle.YesNo, "パスワード分割") = MsgBoxResult.No Then
                Exit Sub
            End If
        End If

        pdlgPassword.Text = "AutoCrypto_設定パスワード変更"
        pdlgPassword.ShowDialog()

        ' The text is read before Dispose because the dialog's controls are no longer usable
        ' afterwards. An empty string, such as from a cancelled dialog, leaves strConfigPassword
        ' unchanged.
        Dim strPassword As String = pdlgPassword.tbxPasswordCheck.Text()

        pdlgPassword.Dispose()

        If strPassword <> "" Then
            strConfigPassword = strPassword
            MsgBox("設定パスワードを変更しました。")
        End If
    End Sub

    Private Sub btnUserPassword_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUserPassword.Click
        Dim pdlgPassword As New frmPassword
        Try
            ' Authentication is required only while the passwords are split; when they are shared,
            ' the user password can be changed straight away.
            If strConfigPassword <> strUserPassword Then
                If UserAutho() = False Then
                    Exit Sub
                End If
            End If

            pdlgPassword.Text = "AutoCrypto_ユーザーパスワード変更"
            pdlgPassword.ShowDialog()

            ' As in btnConfigPassword_Click, the text is read before the dialog is disposed, and
            ' an empty result changes nothing.
            Dim strPassword As String = pdlgPassword.tbxPasswordCheck.Text()

            pdlgPassword.Dispose()

            If strPassword <> "" Then
                ' A shared password is changed in both fields so the two stay equal. A split one
                ' changes only the user password, and is saved at once, since the button is also
                ' usable while the settings are locked and neither lock nor quit saves then.
                If strConfigPassword = strUserPassword Then
                    strUserPassword = strPassword
                    strConfigPassword = strPassword
                    MsgBox("パスワードを変更しました。")
                Else
                    strUserPassword = strPassword
                    SaveConfigALL()
                    MsgBox("ユーザーパスワードを変更しました。")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnUserFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUserFolder.Click
        Try
            ' Refuses while CountCurrentProcess reports more than one, so the work folder is not
            ' changed under another running instance. The warning asks for free space of at least
            ' three times the size of the files processed at once. Registration itself is left to
            ' RegistUserFolder, and runs only on OK.
            If CountCurrentProcess() > 1 Then
                MsgBox("設定保存フォルダの変更は、別に起動している'AutoCrypto'を終了してから実行してください。")
            Else
                Dim strMessage As String
                If tbxUserFolder.Text <> "" Then
                    strMessage = "作業フォルダを変更しますか？"
                Else
                    strMessage = "作業フォルダを登録しますか？"
                End If

                If MsgBox("重 要：作業フォルダの容量が不足すると暗号化/復号化ができません。" & vbCrLf & vbCrLf & "同時に処理するファイルサイズの３倍以上の空きのあるドライブを指定してください。" & vbCrLf & strMessage, MsgBoxStyle.OkCancel, Me.Text) = MsgBoxResult.Ok Then
                    RegistUserFolder()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "作業フォルダ登録エラー")
        End Try
    End Sub

    Private Sub btnConfigFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConfigFolder.Click
        Dim strMessage As String

        ' Captured before RegistConfigFolder can change strConfigFolder, so the old settings file
        ' can still be located afterwards.
        Dim strOldConfigFolder = strConfigFolder

        Try
            If CountCurrentProcess() > 1 Then
                MsgBox("設定保存フォルダの変更は、別に起動している'AutoCrypto'を終了してから実行してください。")
            Else
                If strOldConfigFolder <> "" Then
                    strMessage = "設定保存フォルダを変更しますか？"
                Else
                    strMessage = "設定保存フォルダを登録しますか？"
                End If

                If MsgBox(strMessage, MsgBoxStyle.OkCancel, Me.Text) = MsgBoxResult.Ok Then
                    If RegistConfigFolder() Then
                        '新しい設定ファイルを保存
                        strConfigFile = strConfigFolder & Path.DirectorySeparatorChar & strAppUser & c_DefaultExtension
                        SaveConfigALL()

                        '古いファイルを消すことをお勧めする
                        strOldConfigFolder = strOldConfigFolder & Path.DirectorySeparatorChar & strAppUser & c_DefaultExtension
                        If strOldConfigFolder <> strConfigFile Then
                            If MsgBox("変更前の設定保存フォルダにある設定ファイルを削除しますか？" & vbCrLf & vbCrLf & "バックアップとして残すこともできます。" & vbCrLf & "別にバックアップ済みなら削除を推奨します。", MsgBoxStyle.YesNo, "設定ファイル移動") = MsgBoxResult.Yes Then
                                If File.Exists(strOldConfigFolder) Then
                                    File.Delete(strOldConfigFolder)
                                End If
                            End If
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "設定保存フォルダ登録エラー")
        End Try
    End Sub

    Private Sub btnKeyRing_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnKeyRing.Click
        Dim strMessage As String

        ' Kept before RegistKeyRing runs so the old key ring is still known when copying keys from
        ' it.
        Dim strOldKeyRing = strKeyRing

        Try
            If CountCurrentProcess() > 1 Then
                MsgBox("鍵ホルダの変更は、別に起動している'AutoCrypto'を終了してから実行してください。")
            Else
                If strOldKeyRing <> "" Then
                    strMessage = "鍵ホルダを変更しますか？"
                Else
                    strMessage = "鍵ホルダを登録しますか？"
                End If

                If MsgBox(strMessage, MsgBoxStyle.OkCancel, Me.Text) = MsgBoxResult.Ok Then

                    'まず鍵ホルダを登録する
                    If RegistKeyRing() Then

                        If strOldKeyRing <> "" Then
                            'すでに登録済の鍵があると聞いてみる
                            If MsgBox("現在の鍵ホルダ'" & strOldKeyRing & "'に登録されている鍵と設定キーを" & vbCrLf & "新しい鍵ホルダ'" & strKeyRing & "'にコピーしますか？", MsgBoxStyle.YesNo, "AutoCrypto") = MsgBoxResult.Yes Then
                                '古い鍵をコピーして
                                If MsgBox("コピーしたら、元の鍵は削除しますか？", MsgBoxStyle.YesNo, "AutoCrypto") = MsgBoxResult.Yes Then
                                    ' The third argument is False when the user chose to delete
                                    ' the originals and True when they are kept; the backup
                                    ' handler also passes True.
                                    CopyKeyRing(strOldKeyRing, strKeyRing, False)
                                Else
                                    CopyKeyRing(strOldKeyRing, strKeyRing, True)
                                End If
                            End If
                        End If

                        '鍵用暗号キーはないとだめなので
                        If File.Exists(strKeyRing & Path.DirectorySeparatorChar & c_ConfigKey) = False Then
                            ' Runs whenever the c_ConfigKey file is missing from the new key ring,
                            ' whether or not keys were copied. Settings are saved only after
                            ' copying and key generation, so the saved configuration matches the
                            ' key ring's final contents.
                            GenerateConfigKey(True)
                        End If
                        '鍵の移動の後で設定を保存
                        SaveConfigALL()

                    End If

                End If

            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "鍵ホルダ登録エラー")
        End Try
    End Sub

    ''' <summary>
    ''' Saves the current settings first, so the exported copy includes unsaved changes, and offers
    ''' the settings file's own name as the default. File.Copy overwrites an existing target, and
    ''' the copy happens only when the dialog returns OK with a file name.
    ''' </summary>
    Private Sub btnConfigBakUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConfigBakUp.Click
        Dim dlgResult As DialogResult
        Dim strSaveTo As String

        Try
            If MsgBox("設定ファイルのバックアップをとりますか？", MsgBoxStyle.OkCancel, Me.Text) = MsgBoxResult.Ok Then

                With sdlgExportKey
                    '最新の設定を保存
                    SaveConfigALL()
                    'エクスポート時のデフォルトファイル名
                    .FileName = Path.GetFileName(strConfigFile)
                    dlgResult = .ShowDialog()
                    '保存先を記録
                    If .FileName <> "" Then
                        If dlgResult = Windows.Forms.DialogResult.OK Then
                            strSaveTo = .FileName
                            File.Copy(strConfigFile, strSaveTo, True)
                            'コピー後読み取り専用を解除（同じ場所に２回出力だと２回目がエラーになる）
                            SetAttr(strSaveTo, vbNormal)
                            MsgBox("設定ファイルのバックアップを以下の場所に保存しました。" & vbCrLf & "保存先:" & strSaveTo)
                        End If
                    End If
                End With

            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "設定バックアップエラー")
        End Try
    End Sub

    Private Sub btnKeyBackUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnKeyBackUp.Click
        Dim strBackupFolder As String

        Try
            If MsgBox("鍵ホルダのバックアップをとりますか？", MsgBoxStyle.OkCancel, Me.Text) = MsgBoxResult.Ok Then

                With fdlgWatchFolder
                    'すでに登録済の鍵があるならそこを起動フォルダに指定しておく
                    If tbxKeyRing.Text <> "" Then
                        .SelectedPath = tbxKeyRing.Text
                    End If

                    .Description = "AutoCryptoの鍵ホルダのバックアップを保存する場所を選択して下さい。選択した場所にACKeyRingという名前のフォルダが作成されます。"
                    If .ShowDialog() = Windows.Forms.DialogResult.OK Then

                        'バックアップ先フォルダを求める
                        strBackupFolder = .SelectedPath
                        ' A drive root such as D:\ already ends in the separator, so
                        ' c_KeyRingSubKey is appended directly, giving D:\ followed by that name.
                        ' A folder such as D:\Backup first gets a separator and then the name. The
                        ' equality test inside the Else branch rejects picking the live key ring
                        ' itself.
                        If Strings.Right(strBackupFolder, 1) = Path.DirectorySeparatorChar Then
                            strBackupFolder = strBackupFolder & c_KeyRingSubKey
                        Else
                            '使用中の鍵ホルダをバックアップの保存先にしないチェック
                            If strBackupFolder = strKeyRing Then
                                MsgBox("使用中の鍵ホルダをバックアップの保存先にすることはできません。")
                                Exit Sub
                            End If
                            strBackupFolder = strBackupFolder & Path.DirectorySeparatorChar & c_KeyRingSubKey
                        End If
                        ' A drive root or the key ring's parent gives the key ring itself here.
                        If strBackupFolder = strKeyRing Then
                            MsgBox("使用中の鍵ホルダをバックアップの保存先にすることはできません。")
                            Exit Sub
                        End If


                        ' The target subfolder is created if needed, and keys are copied into it
                        ' with the same True argument used when originals are kept.
                        If Not Directory.Exists(strBackupFolder) Then
                            Directory.CreateDirectory(strBackupFolder)
                        End If
                        '指定されたフォルダにコピー
                        CopyKeyRing(strKeyRing, strBackupFolder, True)

                    End If

                End With
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "鍵ホルダバックアップエラー")
        End Try
    End Sub

    ''' <summary>
    ''' Records the user check escape choice and marks the settings changed.
    ''' </summary>
    Private Sub chkEscapeUserCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEscapeUserCheck.CheckedChanged
        Try
            blnEscapeUserCheck = chkEscapeUserCheck.Checked
            blnConfigChanged = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ユーザーチェック回避フラグ変更エラー")
        End Try
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        Try
            ' A relative path is resolved against the current working directory. Process.Start
            ' opens it with the associated program; Mono's shell execute does not reach xdg-open
            ' for a document, so on Unix the page is handed to xdg-open itself.
            If File.Exists("AutoCryptoHELP.htm") Then
                If Environment.OSVersion.Platform = PlatformID.Unix Then
                    Process.Start("xdg-open", "AutoCryptoHELP.htm")
                Else
                    Process.Start("AutoCryptoHELP.htm")
                End If
            Else
                ' Reached when the help page is missing from the current working directory; any
                ' failure to launch a viewer is caught and dropped.
                MsgBox("ヘルプファイルが見つかりません")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Saves the window position on every close, however the form was closed.
    ''' </summary>
    Private Sub frmConfig_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        SaveWindowPosition()
    End Sub

End Class
