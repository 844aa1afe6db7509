' Runs the startup path of the configuration form and decides whether the form keeps running with
' its notify icon, starts file watching, or closes. frmConfig_Load restores the saved window
' position, checks the instance count, and then acts on the numeric status from
' GetPreparationStatus. GetPreparationStatus prepares the RSA key, the key holder and the settings
' folder in that order. It then hands off to GetLoadConfigStatus for an existing settings file, or
' to GetInitialConfigStatus and ConfigWizard for first-time setup. The status codes run from 0
' (stop) to 3 (wizard finished). Each step reads and writes the shared form-level fields such as
' intStartMode, strKeyRing, strConfigFolder, strConfigFile, strDefaultKey and strWatchFolder.
Imports System.IO
Imports System.Security.Cryptography
Imports Microsoft.Win32

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' intStartMode 0 is a normal launch, and only that mode is checked against running instances.
    ''' Mode 5 is a launch from the settings menu, and 9 marks a launch that has been refused. Any
    ''' exception is shown in a message box and the form stays open in whatever state it reached.
    ''' </summary>
    Private Sub frmConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            '位置復元
            SetWindowPosition()
            ''既起動ならメッセージを出して終了
            If intStartMode = 0 Then

                ' GetInstanceCategory 0 lets startup continue. 1 means an instance is already
                ' running. Any other value means no further watch can be added, and that case
                ' closes without clearing the instance flag.
                Select Case GetInstanceCategory()
                    Case 0
                        intStartMode = 0
                    Case 1
                        MsgBox("AutoCryptoは起動済です")
                        ' Before closing, intStartMode is set to 9 and the instance subkey is
                        ' written back to "0".
                        intStartMode = 9
                        '起動中フラグクリア
                        SetSubKeyValue(c_TempWatchInstanceSubKey, "0")
                        Me.Close()
                        Exit Sub
                    Case Else
                        MsgBox("これ以上、監視を追加できません。")
                        intStartMode = 9
                        Me.Close()
                        Exit Sub
                End Select
            End If
            ' The status decides the rest of startup. 0 closes the form, and 1 shows the locked
            ' settings form without watching. 2 means a loaded, usable configuration. 3 means the
            ' initial setup wizard has just completed.
            intPreparationStatus = GetPreparationStatus()
            If intPreparationStatus = 0 Then
                '準備できず　終了
                Me.Close()
                Exit Sub
            ElseIf intPreparationStatus = 1 Then
                ' Status 1 covers a loaded config with no usable key and an unfinished wizard, so
                ' the form stays locked and no watcher starts.
                Me.Text = "AutoCrypto_設定"
                ConfigLock()
                Me.nicConfig.Visible = True
                Exit Sub
            ElseIf intPreparationStatus = 2 Then
                ' Any start mode other than 0 or 5 matches no Case, so the form stays as it is
                ' after Load.
                Select Case intStartMode
                    Case 0
                        Me.Text = "AutoCrypto"
                        '準備完了で設定済み　監視起動
                        If FileWatchReady() Then
                            StartFileWatch()
                        End If
                        ConfigLock()
                        Me.nicConfig.Visible = True
                    Case 5
                        Me.Text = "AutoCrypto"
                        '準備完了で設定済み　設定メニューからの起動
                        strWatchFolder = ""
                        strWatchDrive = ""
                        tbxWatchFolder.Text = strWatchFolder
                        tbxWatchDrive.Text = strWatchDrive
                        ConfigLock()
                        Me.nicConfig.Visible = True
                End Select
            ElseIf intPreparationStatus = 3 Then
                'Set時にCheck OK Save済

                If intStartMode = 0 Then
                    '新規
                    If FileWatchReady() Then
                        ' The configuration is saved only when the watcher is ready. The values
                        ' the wizard placed in the fields are written after the watch has started.
                        StartFileWatch()
                        SaveConfigALL()
                    End If
                    ConfigLock()
                    Me.nicConfig.Visible = True
                Else
                    ' Any launch other than a normal one saves the wizard's result and closes at
                    ' once, without showing the form.
                    SaveConfigALL()
                    Me.Close()
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly + vbCritical, "監視モード起動エラー")
        End Try

    End Sub
    ''' <summary>フォームの位置を復元</summary>
    Private Sub SetWindowPosition()
        ' Any failure, such as a non-numeric stored value, is swallowed, and the form keeps its
        ' designer position.
        Try
            Dim rctWorkingArea As Rectangle
            Dim intScreenLeft, intScreenTop, intScreenRight, intScreenBottom As Integer
            Dim intWindowLeft, intWindowTop As Integer

            rctWorkingArea = SystemInformation.WorkingArea
            intScreenLeft = rctWorkingArea.Left
            intScreenTop = rctWorkingArea.Top
            ' The right and bottom limits are pulled in by 50 pixels so that part of the window
            ' stays visible. For example, a working area at 0,0 with size 1920x1040 gives limits
            ' of 1870 and 990.
            intScreenRight = intScreenLeft + rctWorkingArea.Width - 50
            intScreenBottom = intScreenTop + rctWorkingArea.Height - 50

            ' GetSetting reads the value from the per-user Visual Basic program-settings registry
            ' area under AutoCrypto\WindowPosition.
            intWindowLeft = CInt(GetSetting("AutoCrypto", "WindowPosition", "Left", "0"))
            ' A missing value gives 0, which the clamp moves to the working area's corner.
            ' A non-numeric value makes CInt throw, and the empty Catch leaves the designer
            ' position.
            intWindowTop = CInt(GetSetting("AutoCrypto", "WindowPosition", "Top", "0"))

            ' The position is clamped into the working area. With the limits above, a saved Left
            ' of 2500 becomes 1870 and a saved Left of -300 becomes 0. Top is treated the same
            ' way.
            If intWindowLeft < intScreenLeft Then
                intWindowLeft = intScreenLeft
            ElseIf intWindowLeft > intScreenRight Then
                intWindowLeft = intScreenRight
            End If
            If intWindowTop < intScreenTop Then
                intWindowTop = intScreenTop
            ElseIf intWindowTop > intScreenBottom Then
                intWindowTop = intScreenBottom
            End If
            ' Mono centres a CenterScreen form after Load, over the restored position.
            Me.StartPosition = FormStartPosition.Manual
            ' StartPosition was set to Manual just above, so these coordinates take effect.
            Me.Left = intWindowLeft
            Me.Top = intWindowTop
        Catch Ex As Exception

        End Try
    End Sub
    ''' <summary>フォームの位置を保存</summary>
    Private Sub SaveWindowPosition()
        ' SaveSetting converts the integer position to a string. These values are the ones
        ' SetWindowPosition reads back.
        Try
            SaveSetting("AutoCrypto", "WindowPosition", "Left", Me.Left)
            SaveSetting("AutoCrypto", "WindowPosition", "Top", Me.Top)
        Catch e As Exception
            ' If the first write fails, zeros are written instead. On the next load,
            ' SetWindowPosition clamps zeros to the top-left corner of the working area.
            SaveSetting("AutoCrypto", "WindowPosition", "Left", 0)
            SaveSetting("AutoCrypto", "WindowPosition", "Top", 0)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 to stop, 1 for a configuration without a usable key, 2 for ready, or 3 after a
    ''' completed wizard. The order is RSA key, Rijndael helper, OS support, key holder, and then
    ''' settings folder. A missing or unusable settings folder returns straight from SetConfigFolder
    ''' and never reaches the load at the end. An exception shows its message and returns the
    ''' Integer default of 0.
    ''' </summary>
    Public Function GetPreparationStatus() As Integer
        Dim rij As New RijndaelManaged()

        Try
            '新規なら公開鍵を作る
            If intStartMode = 0 Then
                'Container内の公開鍵を取得
                objRSA = New clsRSAKey()
                ' Only a normal launch touches the RSA container. An empty result counts as no
                ' key, and if the user answers No the key data stays empty and startup continues.
                strMyRSAKeyData = clsRSAKey.GetKeyFromContainer(strContainerName)
                If strMyRSAKeyData = "" Then
                    If MsgBox("あなたの公開鍵が見つかりません。作成しますか？", vbYesNo, "AutoCrypto") = vbYes Then
                        '新しい公開鍵とコンテナを作成する
                        strMyRSAKeyData = clsRSAKey.GenKey_SaveInContainer(strContainerName)
                    End If
                End If
            End If

            '暗号化準備　Rijndael
            crpCrypto = New clsCrypto("Rijndael")

            'OS確認
            If IsSupportOS() Then
                ' blnSupportOS is read later by SetMinimumConfig and ConfigWizard to disable the
                ' no-password option and the folder watch.
                blnSupportOS = True
            Else
                blnSupportOS = False
            End If
            Dim strCheck As String
            Dim intReturn As Integer

            '鍵ホルダーを準備
            strCheck = GetSubKeyValue(c_KeyRingSubKey)
            ' An empty registry entry means no key holder has been registered, so SetKeyRing sets
            ' one up without messages. A registered entry with an empty strKeyRing is treated as a
            ' holder that cannot be used right now.
            If strCheck = "" Then
                'ない
                intReturn = SetKeyRing(False)
                If intReturn <= 0 Then
                    'できない
                    Return 0
                End If
            Else
                '登録はある
                If strKeyRing = "" Then
                    'でも使えない
                    If MsgBox("鍵ホルダは現在使用できません。終了しますか？", vbYesNo, "終了確認") = vbYes Then
                        '終了
                        Return 0
                    Else
                        '再設定確認
                        If MsgBox("鍵ホルダを再設定しますか？", vbYesNo, "鍵ホルダ再設定") = vbYes Then
                            ' Re-registration passes True so that SetKeyRing shows its messages.
                            ' Any result that is not positive stops startup.
                            intReturn = SetKeyRing(True)
                            If Not intReturn > 0 Then
                                'できないから終了
                                Return 0
                            End If
                        Else
                            'いいえなら終了
                            MsgBox("起動中止します。")
                            Return 0
                        End If
                    End If
                Else
                    'OK
                    If Not File.Exists(strKeyRing _
                                        & System.IO.Path.DirectorySeparatorChar _
                                        & c_ConfigKey) Then
                        '設定暗号化のための鍵を生成
                        GenerateConfigKey(True)
                    End If
                End If
            End If

            '読込ファイル名を定義
            strConfigFile = strConfigFolder _
                         & System.IO.Path.DirectorySeparatorChar _
                         & strAppUser _
                         & c_DefaultExtension

            '設定ファイルの保存先を準備
            strCheck = GetSubKeyValue(c_ConfigFolderSubKey)
            ' strConfigFile was built just above from strConfigFolder, strAppUser and
            ' c_DefaultExtension. For a folder F, user U and extension E it is F, a separator,
            ' then U followed by E. SetConfigFolder rebuilds it after choosing a folder.
            If strCheck = "" Then
                'ない
                intReturn = SetConfigFolder(False)
                If intReturn > 0 Then
                    ' A positive status from SetConfigFolder is returned as-is, either from
                    ' loading a found file or from the initial wizard.
                    Return intReturn
                Else
                    'できない
                    Return 0
                End If

            Else
                '登録はある
                If strConfigFolder = "" Then
                    'でも使えない
                    If MsgBox("設定ファイルの保存先は現在使用できません。終了しますか？", vbYesNo, "終了確認") = vbYes Then
                        '終了
                        Return 0
                    Else
                        '再設定確認
                        If MsgBox("設定ファイルの保存先を再設定しますか？", vbYesNo, "設定保存フォルダ再設定") = vbYes Then
                            ' This is the same handling as an unregistered folder, except that
                            ' messages are shown.
                            intReturn = SetConfigFolder(True)
                            If intReturn > 0 Then
                                Return intReturn
                            Else
                                'できないから終了
                                Return 0
                            End If
                        Else
                            'いいえなら終了
                            MsgBox("起動中止します。")
                            Return 0
                        End If
                    End If
                Else
                    'OK
                End If
            End If

            'Configファイルチェック
            intReturn = GetLoadConfigStatus()
            ' Only when the load succeeds is the work folder checked. A missing work folder that
            ' cannot be defaulted only prompts the user, and the load status is still returned.
            If intReturn > 0 Then
                strUserFolder = GetUserFolder()
                If strUserFolder = "" Then
                    If Not SetDefaultUserFolder(False) Then
                        MsgBox("作業フォルダを登録して下さい。")
                    End If
                End If
                Return intReturn
            Else
                Return 0
            End If

        Catch ex As Exception
            ' Falling out of the Catch returns the default 0, which makes frmConfig_Load close the
            ' form.
            MsgBox(ex.Message, vbOKOnly + vbCritical, "準備状態取得エラー")
        End Try

    End Function
    ''' <summary>
    ''' Returns 1 once a key holder is set, either the default or one the user registers, creating
    ''' the settings encryption key file if it is missing. Otherwise it returns 0, and an exception
    ''' shows its message and also returns the default 0.
    ''' </summary>
    Private Function SetKeyRing(ByVal blnShowMsg As Boolean) As Integer
        ' The key-file check is repeated on both branches so that a newly chosen or default holder
        ' always gets the settings encryption key before use.
        Try
            '鍵ホルダーを準備
            If SetDefaultKeyRing(blnShowMsg) Then
                '既定のフォルダをセット
                If Not File.Exists(strKeyRing _
                                    & System.IO.Path.DirectorySeparatorChar _
                                    & c_ConfigKey) Then
                    '設定暗号化のための鍵を生成
                    GenerateConfigKey(blnShowMsg)
                End If
                Return 1
            Else
                ' Registration is the fallback when the default holder cannot be set.
                If RegistKeyRing() Then
                    '設定暗号化のための鍵を生成
                    If Not File.Exists(strKeyRing _
                                        & System.IO.Path.DirectorySeparatorChar _
                                        & c_ConfigKey) Then
                        GenerateConfigKey(blnShowMsg)
                    End If
                    Return 1
                Else
                    'できない
                    Return 0
                End If

            End If
        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly + vbCritical, "鍵ホルダ設定エラー")
        End Try
    End Function
    ''' <summary>
    ''' Returns the load status when an existing settings file is accepted, or the wizard's status
    ''' when none exists. It returns 0 when the user declines to load the file or no folder is set,
    ''' and an exception shows its message and returns the default 0.
    ''' </summary>
    Private Function SetConfigFolder(ByVal blnShowMsg As Boolean) As Integer
        ' blnOK records whether a settings folder is now set, either the default or one the user
        ' registered.
        Try
            Dim blnOK As Boolean
            '設定保存用フォルダを準備
            If SetDefaultConfigFolder(blnShowMsg) Then
                '既定のフォルダをセット
                blnOK = True
            Else
                If RegistConfigFolder() Then
                    '登録
                    blnOK = True
                Else
                    'できない
                    blnOK = False
                End If
            End If

            ' The settings file path is rebuilt here because strConfigFolder may have just
            ' changed.
            If blnOK Then
                strConfigFile = strConfigFolder _
                             & System.IO.Path.DirectorySeparatorChar _
                             & strAppUser _
                             & c_DefaultExtension

                ' With a file present, the user chooses whether to load it. Without one, the
                ' initial setup wizard runs and its 0, 1 or 3 status is returned.
                If File.Exists(strConfigFile) Then
                    '設定ファイルがある
                    If MsgBox("設定ファイルを見つけました。読み込みますか?", vbYesNo, "設定読込") = vbYes Then
                        '読込
                        Dim intConfigStatus As Integer
                        intConfigStatus = GetLoadConfigStatus()
                        If intConfigStatus > 0 Then
                            Return intConfigStatus
                        Else
                            '読込できない
                            Return 0
                        End If
                    Else
                        '読込しないなら終了
                        Return 0
                    End If
                Else
                    'Configファイルがない
                    Return GetInitialConfigStatus(blnShowMsg)
                End If

            Else
                'フォルダが既定もないし選択してもいない（通常あり得ない）
                Return 0
            End If

        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly + vbCritical, "設定保存フォルダ設定エラー")
        End Try
    End Function

    ''' <summary>
    ''' Returns 2 when a loaded config belongs to strAppUser and KeyReady is true, and 1 when the
    ''' user matches but no key is ready. LoadConfig is called up to three times while the loaded
    ''' user does not match. A failed first load in a normal launch offers to rerun the initial
    ''' setup. Other failures return 0, and an exception returns the default 0.
    ''' </summary>
    Private Function GetLoadConfigStatus() As Integer
        Try
            If LoadConfig() Then
                If IsConfigUser(strAppUser) Then
                    '読込OK
                    If KeyReady() Then
                        '暗号化起動OK
                        Return 2
                    Else
                        '鍵ホルダ退避　鍵が一つもない場合
                        Return 1
                    End If
                Else
                    '登録を読み込んだがユーザーが一致しない
                    'パスを別の場所に保存しているので一致するはず
                    '次のファイルを確認
                    If LoadConfig() Then
                        ' This is the second attempt. Its result is handled the same way as the
                        ' first.
                        If IsConfigUser(strAppUser) Then
                            If KeyReady() Then
                                '暗号化起動OK
                                Return 2
                            Else
                                '鍵ホルダ退避　鍵が一つもない場合
                                Return 1
                            End If
                        Else
                            ' This is the third and last attempt. A further user mismatch warns
                            ' only in a normal launch and names strConfigFile as the file to
                            ' delete.
                            If LoadConfig() Then
                                If IsConfigUser(strAppUser) Then
                                    If KeyReady() Then
                                        '暗号化起動OK
                                        Return 2
                                    Else
                                        '鍵ホルダ退避　鍵が一つもない場合
                                        Return 1
                                    End If
                                Else
                                    '一致しないので既定値の再設定が妥当かも
                                    If intStartMode = 0 Then
                                        '新規起動
                                        MsgBox("ユーザーが一致しないか読み込みにエラーが発生しているため" _
                                                & vbNewLine _
                                                & "この設定ファイルでシステムを起動することはできません。" _
                                                & vbNewLine _
                                                & vbNewLine _
                                                & "設定ファイル'" & strConfigFile & "'を削除してから起動してみて下さい。" _
                                                , MsgBoxStyle.Exclamation, "AutoCrypto")
                                    Else
                                        '設定メニューからの起動
                                        'Do nothing
                                    End If
                                End If
                            Else
                                '読込失敗してる
                                'Do nothing
                            End If
                        End If
                    Else
                        '読込失敗してる
                        'Do nothing
                    End If
                    ' Every path that loaded a file whose user did not match, or whose later
                    ' reload failed, ends here with 0.
                    Return 0
                End If
            Else
                '読込失敗　ファイル無い　or　不正

                If intStartMode = 0 Then
                    ' Choosing to reset runs the wizard with messages, so its 0, 1 or 3 becomes
                    ' this status.
                    If MsgBox("再設定しますか?", vbYesNo, "再設定") = vbYes Then
                        Return GetInitialConfigStatus(True)
                    Else
                        MsgBox("起動中止します。")
                        Return 0
                    End If
                Else
                    '設定メニューからの起動ならCryptoMeは始めに戻らない。
                    MsgBox("設定を取得できません。再設定できないモードにつき起動を中止します。" _
                            , MsgBoxStyle.Exclamation, "AutoCrypto")
                    ' A settings-menu launch cannot fall back to initial setup, so it stops with
                    ' 0.
                    Return 0
                End If

            End If
        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly + vbCritical, "設定読込結果取得エラー")
        End Try

    End Function
    ''' <summary>
    ''' Returns 0 if the user declines to start, 3 if the wizard completes, and 1 if it does not. An
    ''' exception returns the default 0.
    ''' </summary>
    Private Function GetInitialConfigStatus(ByVal blnShowMsg As Boolean) As Integer
        Try
            Dim strMsg As String = "AutoCryptoを使用するには以下の項目を設定する必要があります。" _
                             & vbNewLine _
                             & vbNewLine _
                             & "１．基本設定（既定値をセットします。設定完了後、必要に応じて変更して下さい。）" _
                             & vbNewLine _
                             & vbNewLine _
                             & "２．使用するフォルダの設定（既定値をセットします。設定完了後、必要に応じて変更して下さい。）" _
                             & vbNewLine _
                             & vbNewLine _
                             & "３．鍵の作成またはインポート" _
                             & vbNewLine _
                             & vbNewLine _
                             & "　・AutoCryptoを動作させるには[通常使用する鍵]が一つ必要です。" _
                             & vbNewLine _
                             & "　・複数の鍵を持つことができますが、その場合はどれかひとつを[通常使用する鍵]とします。" _
                             & vbNewLine _
                             & "　・鍵は作成するかインポートします。" _
                             & vbNewLine _
                             & "　・[通常使用する鍵]を作成したときはその鍵の名前はユーザー名となります。" _
                             & vbNewLine _
                             & "　・すでにお持ちの鍵をインポートすることもできます。" _
                             & vbNewLine _
                             & "　・鍵を登録するときに自動または手入力で鍵パスワードをセットする必要があります。" _
                             & vbNewLine _
                             & "　・鍵パスワードは8桁の半角英数文字で鍵の一部として使用されます。" _
                             & vbNewLine _
                             & vbNewLine _
                             & "４．監視フォルダ設定" _
                             & vbNewLine _
                             & vbNewLine _
                             & "これらは、案内にそって簡単に設定することができます。" _
                             & vbNewLine _
                             & "設定を開始しますか？"

            ' This notice is attached to both the success and the incomplete message, so the user
            ' sees it whichever way the wizard ends.
            Dim strPasswordNotice As String = "************** 重    要 **************" _
                                & vbNewLine _
                                & "　初期パスワードは[ password ]です" _
                                & vbNewLine _
                                & "************************************" _
                                & vbNewLine _
                                & vbNewLine _
                                & "パスワードはAutoCryptoを使用するユーザーであることを認証します。" _
                                & vbNewLine _
                                & "ユーザーパスワードは安全のため、定期的に変更することをお勧めします。" _
                                & vbNewLine _
                                 & "「ユーザーパスワードの変更方法」" _
                                 & vbNewLine _
                                 & "　1.AutoCrypto画面上部にある「設定ロック解除(U)」ボタンをクリックします。" _
                                 & vbNewLine _
                                 & "　2.現在のユーザーパスワードを入力して設定ロックを解除します。" _
                                 & vbNewLine _
                                 & "　3.「ユーザー」タブにある「ユーザーパスワード変更(P)」ボタンをクリックして新しいパスワードを入力します。" _
                                 & vbNewLine _
                                 & "　4.変更したら「設定ロック(L)」ボタンをクリックして設定をロックして下さい。"

            ' The defaults are applied before the confirmation prompt, so they are already in the
            ' fields even if the user declines.
            SetMinimumConfig()

            ' Without messages there is no confirmation, and the wizard always runs.
            If blnShowMsg Then
                If Not MsgBox("初期設定を開始します" _
                              & vbNewLine _
                              & vbNewLine _
                              & strMsg _
                              , MsgBoxStyle.YesNo + vbMsgBoxSetForeground, "AutoCrypto初期設定") = vbYes Then
                    strMsg = "初期設定を中止します。"
                    MsgBox(strMsg, vbOKOnly, "AutoCrypto")
                    Return 0
                End If
            End If

            ' The wizard's False covers any unmet step: no key, unsupported OS, or a declined
            ' watch folder. Each of these gives status 1 rather than 0.
            If ConfigWizard(blnShowMsg) Then
                strMsg = "設定が完了しました。AutoCryptoは使用可能です。" _
                         & vbNewLine _
                         & "安全のため、初期ユーザーパスワードは必ず変更して下さい。" _
                         & vbNewLine _
                         & vbNewLine _
                         & strPasswordNotice
                MsgBox(strMsg, vbOKOnly + MsgBoxStyle.Information, "AutoCrypto初期設定")
                ' Status 3 makes frmConfig_Load save all settings, and in a normal launch it also
                ' starts the watcher.
                Return 3
            Else
                strMsg = "設定は完了していません。" _
                         & vbNewLine _
                         & "「設定」タブの[" & btnUnlock.Text & "]ボタンをクリックして設定して下さい。" _
                         & vbNewLine _
                         & strPasswordNotice
                MsgBox(strMsg, vbOKOnly + MsgBoxStyle.Information, "AutoCrypto初期設定")
                ' The incomplete message names the current unlock button caption, so the
                ' instruction follows the button text.
                Return 1
            End If

        Catch ex As Exception
            ' An exception skips both messages and returns the default 0.
            MsgBox(ex.Message, vbOKOnly + vbCritical, "初期設定結果取得エラー")
        End Try

    End Function
    ''' <summary>
    ''' Copies the current global option values into the settings controls and resets both
    ''' passwords, so the form shows a complete baseline before the wizard runs. Errors are only
    ''' reported.
    ''' </summary>
    Private Sub SetMinimumConfig()
        Try

            tbxAppUser.Text = strAppUser
            ' The config password and the user password both start from the same default constant.
            ' The notice shown after setup asks the user to change the user password.
            strConfigPassword = c_DefaultConfigPswd
            strUserPassword = c_DefaultConfigPswd

            chkEncryptAutho.Checked = blnEncryptAutho
            chkDecryptAutho.Checked = blnDecryptAutho
            chkAuthoErrAllowance.Checked = blnAuthoErrAllowance
            chkWaitForExitProcess.Checked = blnWaitForExitProcess
            chkHoldSourceTempKeyEnc.Checked = blnHoldSourceTempEnc
            chkHoldSourcePswdEnc.Checked = blnHoldSourcePswdEnc
            chkHoldSourceDec.Checked = blnHoldSourceDec
            chkHoldSourceTempKeyDec.Checked = blnHoldSourceTempDec
            chkHoldSourcePswdDec.Checked = blnHoldSourcePswdDec
            chkRetry.Checked = blnRetry
            chkShowUncryptMsg.Checked = blnShowUncryptMsg
            ' The no-password option is forced off on an unsupported OS, whatever the stored value
            ' is.
            If blnSupportOS = True Then
                chkRequestNoPassword.Checked = blnRequestNoPassword
            Else
                chkRequestNoPassword.Checked = False
            End If
            ' The integer time span is converted implicitly to the combo box text.
            cbxAuthoTimeSpan.Text = intAuthoTimeSpan

        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly + vbCritical, "必須情報設定エラー")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a work folder is set, a key is ready, the OS is supported and a watch
    ''' folder is set. A failed step sets blnReturn to False but later steps still run, except that
    ''' a missing work folder returns False at once. Key discovery, import and prompts happen only
    ''' when blnShowMsg is True; otherwise a default key and the default watch folder are created
    ''' silently. An exception disposes the password form and returns False.
    ''' </summary>
    Private Function ConfigWizard(ByVal blnShowMsg As Boolean) As Boolean
        ' The result starts as True and is only ever lowered, so any failed step keeps the final
        ' result False.
        Dim blnReturn As Boolean = True
        Dim strMsg As String
        Dim strFile As String
        Dim strKeyFile As String
        Dim blnEndImport As Boolean
        Dim frmPswd As frmPassword

        Try
            'フォルダを設定
            strUserFolder = GetUserFolder()
            ' This is the only early exit. Without a work folder, nothing about keys or watching
            ' is attempted.
            If strUserFolder = "" Then
                If Not SetDefaultUserFolder(blnShowMsg) Then
                    '既定でもできない場合
                    If Not RegistUserFolder() Then
                        Return False
                    End If
                End If
            End If


            '鍵がホルダーにあればインポートするか確認
            strMsg = "AutoCryptoでは、鍵と鍵パスワードのペアで暗号化/復号化を行います" _
                & vbNewLine _
                & "そして複数のペアを使い分けることができます。" _
                & vbNewLine _
                & "自動処理のルールをきめたり、鍵を指定して暗号化することもできますが" _
                & vbNewLine _
                & "通常は[通常使用する鍵]とその鍵パスワードのペアが暗号化/復号化に使用されます。" _
                & vbNewLine _
                & vbNewLine _
                & "■[通常使用する鍵]を作成する場合" _
                & vbNewLine _
                & "　　鍵パスワードは自分で決めることもできます。鍵パスワードを自動生成することもできます。" _
                & vbNewLine _
                & "　　自分で決める場合は、8桁の半角英数字だけを使って他の人にわかりにくいパスワードとして下さい。" _
                & vbNewLine _
                & "　　暗号化/復号化する時に鍵パスワードを入力する必要はありません。" _
                & vbNewLine _
                & "　　鍵パスワードは設定ファイルに保存され自動で使用されるので忘れても大丈夫です。" _
                & vbNewLine _
                & vbNewLine _
                & "■[通常使用する鍵]をインポートする場合" _
                & vbNewLine _
                & "　　すでに、AutoCrypto用に作成された鍵をお持ちなら、インポートすることができます。" _
                & vbNewLine _
                & "　　その鍵を[通常使用する鍵]とするなら、初期設定でインポートすることをお勧めしますが" _
                & vbNewLine _
                & "　　あとでインポートして[通常使用する鍵]とすることもできます。" _
                & vbNewLine _
                & "　　鍵をインポートする場合は、鍵パスワードを正確に入力して下さい。" _
                & vbNewLine _
                & "　　鍵パスワードがわからない時は、鍵を作成した人に確認して下さい。"
            ' Only the interactive run scans the key holder and offers imports. A silent run goes
            ' straight to creating a default key.
            If blnShowMsg Then
                MsgBox(strMsg, vbOKOnly, "[通常使用する鍵]と[鍵パスワード]についてご理解いただくために")
                ' One password dialog is reused for every key found and is disposed after the
                ' loop.
                frmPswd = New frmPassword()
                '既存の鍵を探す
                For Each strFile In IO.Directory.GetFiles(strKeyRing)
                    ' Only the file name is kept, because KeyRegistration and the default-key
                    ' fields take names, not paths.
                    strFile = System.IO.Path.GetFileName(strFile)
                    ' The match takes the last four characters, so c_KeyFileExtension is compared
                    ' as a four-character suffix. The settings encryption key shares that
                    ' extension and is excluded on the next line.
                    If Microsoft.VisualBasic.Right(strFile, 4) = c_KeyFileExtension Then
                        If Not strFile = c_ConfigKey Then
                            '鍵発見
                            strMsg = "鍵ホルダに鍵を見つけました、この鍵を使用しますか?" _
                                        & vbNewLine _
                                        & "鍵の名前:'" & strFile
                            If MsgBox(strMsg, vbYesNo, "鍵の設定") = vbYes Then
                                frmPswd.Text = "AutoCrypto_鍵インポート"

                                frmPswd.ShowDialog()

                                ' An empty confirmation field means the dialog was cancelled or
                                ' left blank, and the key is skipped.
                                strPasswordCheck = frmPswd.tbxPasswordCheck.Text
                                If Not strPasswordCheck = "" Then
                                    If KeyRegistration(strFile, strPasswordCheck) Then
                                        ' Only the first registered key can become the default.
                                        ' Once strDefaultKey is set, later keys are registered but
                                        ' not offered.
                                        If strDefaultKey = "" Then
                                            'まだない時
                                            If MsgBox("この鍵を[通常使用する鍵]としますか？", vbYesNo, "鍵の設定") = vbYes Then
                                                strDefaultKey = strFile
                                                cbxDefaultKey.Text = strDefaultKey
                                                cbxTempUseKey.Text = strDefaultKey
                                            Else
                                                '登録はする
                                                strDefaultKey = ""
                                            End If
                                        End If
                                    End If
                                End If
                                ' Both password boxes are cleared so that the next key found does
                                ' not reuse this password.
                                frmPswd.tbxPassword.Text = ""
                                frmPswd.tbxPasswordCheck.Text = ""
                            End If
                        End If
                    End If
                Next
                frmPswd.Dispose()

                'インポート確認
                blnEndImport = False
                strMsg = "AutoCrypto用に作成された鍵をお持ちならインポートすることができます。" _
                            & vbNewLine _
                            & "その鍵を[通常使用する鍵]とするなら、ここでインポートして下さい" _
                            & vbNewLine _
                            & vbNewLine _
                            & "鍵をインポートしますか?"
                ' ImportKey is repeated until the user stops. After a success the prompt asks
                ' whether to continue, and after a failure it asks whether to quit, so either
                ' answer can end the loop.
                If MsgBox(strMsg, vbYesNo, "鍵のインポート") = vbYes Then
                    Do Until blnEndImport
                        If ImportKey() Then
                            strMsg = "インポートを続行しますか?"
                            If MsgBox(strMsg, vbYesNo, "鍵のインポート") = vbNo Then
                                blnEndImport = True
                            End If
                        Else
                            strMsg = "インポートを終了しますか?"
                            If MsgBox(strMsg, vbYesNo, "鍵のインポート") = vbYes Then
                                blnEndImport = True
                            End If
                        End If
                    Loop
                End If
            End If

            'デフォルトの鍵がない場合は作成
            If strDefaultKey = "" Then
                ' The default key is named after the current account. For a user U and extension E
                ' the key file name is U followed by E, and strAppUser is overwritten with the
                ' account name.
                strAppUser = Environment.UserName

                strKeyFile = strAppUser & c_KeyFileExtension
                If blnShowMsg Then
                    strMsg = "通常使用する鍵を作成しますか？"
                    If MsgBox(strMsg, vbYesNo, "鍵の設定") = vbYes Then
                        strMsg = "鍵パスワードを自動生成しますか？" & vbNewLine _
                                    & vbNewLine _
                                    & "鍵パスワードを自動生成すると暗号化の強度が増します。"
                        If MsgBox(strMsg, vbYesNo, "鍵パスワード自動生成") = vbYes Then

                            ' True asks AutoCreateKey to show its messages. The silent branch
                            ' below passes False.
                            If AutoCreateKey(strKeyFile, True) Then
                                blnReturn = True
                            Else
                                blnReturn = False
                            End If

                        Else
                            ' CreateKey receives the user name along with the key file name.
                            If CreateKey(strKeyFile, strAppUser) Then
                                blnReturn = True
                            Else
                                blnReturn = False
                            End If
                        End If
                    Else
                        blnReturn = False
                    End If
                Else
                    If AutoCreateKey(strKeyFile, False) Then
                        blnReturn = True
                    Else
                        blnReturn = False
                    End If
                End If
                ' The registration uses strPasswordCheck as it stands after the create call. A
                ' registered key becomes the default and fills both key combo boxes.
                If blnReturn Then
                    'strPasswordCheck登録
                    If KeyRegistration(strKeyFile, strPasswordCheck) Then
                        strDefaultKey = strKeyFile
                        cbxDefaultKey.Text = strDefaultKey
                        cbxTempUseKey.Text = strDefaultKey
                    Else
                        MsgBox("作成した鍵を登録できませんでした。")
                        blnReturn = False
                    End If
                End If
            End If

            ' KeyReady is checked after all key steps, so an imported key can satisfy it even when
            ' no default key was created.
            If Not KeyReady() Then
                blnReturn = False
            End If

            ' On an unsupported OS the watch setup is skipped and the result is False, which makes
            ' GetInitialConfigStatus return 1.
            If Not blnSupportOS Then
                MsgBox("お使いのパソコンは以下の機能に対応していません。" _
                        & vbNewLine _
                        & "ご使用にあたっては機能が制限されるのでご注意下さい。" _
                        & vbNewLine _
                        & "******ご使用いただけない機能*****" _
                        & vbNewLine _
                        & "1. フォルダ監視による自動暗号化" _
                        & vbNewLine _
                        & "2. 復号化して開く時にアプリケーションの動作を調整する機能")
                blnReturn = False
            Else
                ' A watch folder is added only when none is set yet. An existing folder is kept
                ' and leaves the result unchanged.
                If strWatchFolder = "" Then

                    '監視1セットを追加
                    If blnShowMsg Then
                        strMsg = "監視フォルダにファイルを保存すると自動的に暗号化します。" _
                                    & vbNewLine _
                                    & "既定の設定は｢デスクトップ」の「暗号化」フォルダです。" _
                                    & vbNewLine _
                                    & vbNewLine _
                                    & "監視フォルダを既定の設定としますか？"
                        If MsgBox(strMsg, vbYesNo, "監視フォルダの設定") = vbYes Then
                            strWatchFolder = GetDefaultWatchFolder()
                            tbxWatchFolder.Text = strWatchFolder

                            ' The default watch folder is created if it does not exist yet, so the
                            ' watcher has a folder to start on.
                            If Not IO.Directory.Exists(strWatchFolder) Then
                                IO.Directory.CreateDirectory(strWatchFolder)
                            End If
                        Else
                            blnReturn = False
                        End If
                    Else
                        strWatchFolder = GetDefaultWatchFolder()
                        tbxWatchFolder.Text = strWatchFolder

                        If Not IO.Directory.Exists(strWatchFolder) Then
                            IO.Directory.CreateDirectory(strWatchFolder)
                        End If
                    End If

                End If
            End If

            ' blnReturn collects every step above, so True here means each check passed.
            Return blnReturn

        Catch ex As Exception
            ' The password form may be unset when the exception comes before the interactive
            ' block, so it is disposed only when it exists. Falling out returns False.
            If Not frmPswd Is Nothing Then frmPswd.Dispose()
            MsgBox(ex.Message, vbOKOnly + vbCritical, "設定ウィザードエラー")
        End Try
    End Function

End Class
