' Creates, imports, registers and unregisters the common key files kept in the key folder, and
' rebuilds the RSA key pair held in the named key container. A key is made with a typed or
' generated password, or imported from a .dat file. An imported file is either plain, with its
' password typed in, or encrypted under the user's public key, with its password read back through
' the container. Every registered key has its name and password appended to the comma-joined
' strKeyFileData and strPasswordData. The same key is added to the key list view and the three key
' combo boxes. Creation leaves its password in the form-level strPasswordCheck, which registration
' then reads, so registration must follow creation.
Imports System.IO
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.RSACryptoServiceProvider
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    '公開鍵を再作成するか否か 2014年7月31日
    Private Sub chkRemakePubkey_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRemakePubkey.CheckedChanged
        Try
            '公開鍵を再作成するならば'通常使用する鍵作成ボタン'を有効にする
            If chkRemakePubkey.Checked Then
                ' Recreating the public key and the advanced key creation share btnCreateKey, so
                ' checking this box turns the advanced box off and its click handler takes the
                ' public key branch.
                btnCreateKey.Enabled = True
                chkAdvanced.Checked = False
            ElseIf Not chkRemakePubkey.Checked Then
                ' The create button stays enabled while the advanced box is still checked, because
                ' the click handler also serves that mode.
                If Not chkAdvanced.Checked Then
                    btnCreateKey.Enabled = False
                End If
            Else
                chkRemakePubkey.Checked = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    '通常使用しない鍵作成 2014年6月28日 ←'RSA公開鍵方式'導入以前のメソッド
    'Usage:パスワードを入力させる->鍵(.dat形式)を作る
    Private Function CreateKey(ByVal strKeyFile As String, ByVal strPublicKeyContainer As String) As Boolean
        Dim frmPswd As New frmPassword
        Try
            frmPswd.Text = "AutoCrypto_鍵作成"
            frmPswd.ShowDialog()
            ' The password is read before Dispose releases the dialog. It is kept in the
            ' form-level strPasswordCheck because btnCreateKey_Click passes that field to
            ' KeyRegistration after this function returns.
            strPasswordCheck = frmPswd.tbxPasswordCheck.Text
            frmPswd.Dispose()
            ' An empty password stops creation, and no key file is written.
            If strPasswordCheck <> "" Then
                'ソルト,IV入りの鍵作成
                strCurrentKeyPath = strKeyRing & System.IO.Path.DirectorySeparatorChar & strKeyFile
                If crpCrypto.CreateSaltIVFile(strCurrentKeyPath) Then
                    MsgBox("鍵を作成しました。", MsgBoxStyle.Information, "AutoCrypto")
                    Return True
                Else
                    MsgBox("鍵を作成できませんでした。", MsgBoxStyle.Information, "AutoCrypto")
                    Return False
                End If
            Else
                MsgBox("鍵パスワードが正しくセットできなかったため、鍵を作成できませんでした。", MsgBoxStyle.Information, "AutoCrypto")
                Return False
            End If
        Catch ex As Exception
            ' After an exception the function ends without a Return, so it yields the Boolean
            ' default False and callers treat it as a failed creation.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "鍵作成エラー")
        End Try
    End Function

    Private Function AutoCreateKey(ByVal strKeyFile As String, ByVal blnShowMsg As Boolean) As Boolean
        Try
            ' Generates an 8-character password in place of the dialog, the same length that
            ' ImportKey later requires for plain keys. The result goes into strPasswordCheck for
            ' registration.
            strPasswordCheck = GeneratePassword(8)
            If strPasswordCheck <> "" Then
                strCurrentKeyPath = strKeyRing & System.IO.Path.DirectorySeparatorChar & strKeyFile
                If crpCrypto.CreateSaltIVFile(strCurrentKeyPath) Then
                    ' blnShowMsg hides only the success message; failure messages are always
                    ' shown.
                    If blnShowMsg Then MsgBox("鍵を作成しました。", MsgBoxStyle.Information, "AutoCrypto")
                    Return True
                Else
                    MsgBox("鍵を作成できませんでした。", MsgBoxStyle.Information, "AutoCrypto")
                    Return False
                End If
            Else
                MsgBox("鍵パスワードが正しくセットできなかったため、鍵を作成できませんでした。", MsgBoxStyle.Information, "AutoCrypto")
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "鍵自動作成エラー")
        End Try
    End Function

    '通常処理に使用する鍵作成 2014年6月29日
    Private Sub btnCreateKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateKey.Click
        Try
            '鍵作成
            If chkAdvanced.Checked Then
                Dim strKeyFile As String
                If tbxKeyFileName.Text <> "" Then
                    strKeyFile = tbxKeyFileName.Text
                    ' The extension is appended when the name's last four characters are not the
                    ' key extension, so "work" becomes "work.dat" while "work.dat" is left as is.
                    If Strings.Right(strKeyFile, 4) <> c_KeyFileExtension Then strKeyFile = strKeyFile & c_KeyFileExtension 'データ形式.datをつける
                    ' The settings key file shares the key folder, so its name is reserved.
                    If strKeyFile = c_ConfigKey Then MsgBox("その名前は登録できません。") : Exit Sub
                    ' A non-empty password from GetProperPassword means the name is already
                    ' registered, and a second entry with that name is refused.
                    If GetProperPassword(strKeyFile) <> "" Then MsgBox(strKeyFile & "は登録されています。") : Exit Sub
                Else
                    MsgBox("鍵の名前を入力して下さい", MsgBoxStyle.Critical, Me.Text) : Exit Sub
                End If
                '┌─────────────────────────────────┐
                '│　作成する鍵毎のパスワード　　　                    │
                '└─────────────────────────────────┘
                If MsgBox("鍵パスワードを自動生成しますか？" & vbNewLine & vbNewLine &
                            "鍵パスワードを自動生成すると暗号化の強度が増します。", vbYesNo, "鍵パスワード自動生成") = vbYes Then
                    If Not AutoCreateKey(strKeyFile, True) Then Exit Sub
                Else
                    If Not CreateKey(strKeyFile, strContainerName) Then Exit Sub
                End If
                ' Both creation paths leave the new key's password in strPasswordCheck, which is
                ' registered here together with the file name.
                If KeyRegistration(strKeyFile, strPasswordCheck) Then
                    tbxKeyFileName.Text = ""
                    chkAdvanced.Checked = False
                Else
                    MsgBox("作成した鍵を登録できませんでした。")
                End If
            ElseIf chkRemakePubkey.Checked Then
                ' Replacing the key pair means that common keys encrypted with the old public key
                ' can no longer be decrypted during import.
                If MsgBox("公開鍵を再作成すると現在の公開鍵は削除され" & vbNewLine &
                            "現在の公開鍵で暗号化した共通鍵をインポートすることが出来なくなります。" & vbNewLine &
                            "よろしいですか？", vbOKCancel, "ご注意下さい") = MsgBoxResult.Ok Then
                    '公開鍵を再作成
                    clsRSAKey.DeleteKeyFromContainer(strContainerName)
                    ' The old key is deleted, a new one is generated in the same container, and
                    ' its public part is then read back. An empty XML string after these steps is
                    ' reported as failure.
                    clsRSAKey.GenKey_SaveInContainer(strContainerName)
                    strXMLPubKey = clsRSAKey.GetRSAPublicKeyFromContainer(strContainerName)
                    If strXMLPubKey <> "" Then
                        MsgBox("公開鍵を再作成しました。" & vbNewLine & strXMLPubKey)
                    Else
                        MsgBox("公開鍵を再作成できませんでした。")
                    End If
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a key to the comma-joined name and password strings, keeping both at the same
    ''' positions, and shows it in the list view and combo boxes. It does not save the
    ''' configuration. The two strings only stay aligned while no name or password contains a comma.
    ''' </summary>
    Private Function KeyRegistration(ByVal strKeyFile As String, ByVal strPassword As String) As Boolean
        Try
            'キーリング更新
            If strKeyFileData = "" Then
                ' The first entry is stored without a leading comma: "" then "a.dat" gives
                ' "a.dat", and adding "b.dat" gives "a.dat,b.dat".
                strKeyFileData = strKeyFile
            Else
                strKeyFileData = strKeyFileData & "," & strKeyFile
            End If
            If strPasswordData = "" Then
                strPasswordData = strPassword
            Else
                strPasswordData = strPasswordData & "," & strPassword
            End If
            'キーリスト更新
            Dim objItem As ListViewItem = lstKeyList.Items.Add(strKeyFile)
            ' The password is shown as the item's second column.
            objItem.SubItems.Add(strPassword)
            '鍵選択コンボックス更新
            cbxDefaultKey.Items.Add(strKeyFile)
            ' The same name goes into all three key choosers, so each of them can select the new
            ' key.
            cbxTempUseKey.Items.Add(strKeyFile)
            cbxAutoCryptKey.Items.Add(strKeyFile)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Works like KeyRegistration for public keys, keeping three parallel comma-joined strings for
    ''' name, detail and XML. Unlike KeyRegistration, it saves the whole configuration before
    ''' returning True.
    ''' </summary>
    Private Function PubKeyRegistration(ByVal strPubKeyName As String, ByVal strPubKeyDetail As String, ByVal strPubKeyXML As String) As Boolean
        Try
            'キーリング更新
            If strPubKeyNameData = "" Then
                strPubKeyNameData = strPubKeyName
            Else
                strPubKeyNameData = strPubKeyNameData & "," & strPubKeyName
            End If
            If strPubKeyDetailData = "" Then
                strPubKeyDetailData = strPubKeyDetail
            Else
                strPubKeyDetailData = strPubKeyDetailData & "," & strPubKeyDetail
            End If
            If strPubKeyXMLData = "" Then
                strPubKeyXMLData = strPubKeyXML
            Else
                strPubKeyXMLData = strPubKeyXMLData & "," & strPubKeyXML
            End If
            Dim objItem As ListViewItem
            'キーリスト更新
            objItem = lstPubKeyList.Items.Add(strPubKeyName)
            objItem.SubItems.Add(strPubKeyDetail)
            ' If saving throws, the in-memory strings and the list view have already been updated,
            ' yet the function still returns False.
            SaveConfigALL()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '自動処理登録されている鍵か否か
    Private Function IsAutoCryptKeyFile(ByVal strKeyFile As String) As Boolean
        Try
            ' Names are compared exactly, including case. When strAutoCryptKeyData is empty, Split
            ' yields one empty element, so no non-empty name matches.
            Dim arrKey() As String = strAutoCryptKeyData.Split(","c)
            For intPointer As Integer = 0 To arrKey.Length - 1
                If strKeyFile = arrKey(intPointer) Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            ' After the message the function ends without a Return and yields False.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "自動処理登録鍵認識エラー")
        End Try
    End Function

    '選択された鍵の文字色を青にセットする
    Private Sub lstKeyList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKeyList.SelectedIndexChanged
        Try
            ' Each item is recoloured on every selection change, so items that were deselected go
            ' back to black.
            For Each item As ListViewItem In lstKeyList.Items
                If item.Selected Then
                    item.ForeColor = Color.Blue
                Else
                    item.ForeColor = Color.Black
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try
    End Sub

    Private Sub lstPubKeyList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPubKeyList.SelectedIndexChanged
        Try
            For Each item As ListViewItem In lstPubKeyList.Items
                If item.Selected Then
                    item.ForeColor = Color.Blue
                Else
                    item.ForeColor = Color.Black
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try
    End Sub

    Private Sub btnImportKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportKey.Click
        Try
            Dim blnExit As Boolean = False
            Dim strMessage As String = "あなたの公開鍵で暗号化された鍵をインポートする場合は、鍵の場所を指定して下さい。"
            If MsgBox(strMessage & vbNewLine & vbNewLine & "鍵をインポートしますか?", vbYesNo, Me.Text) = MsgBoxResult.Yes Then
                ' The loop runs until the user answers No. The prompt only changes wording
                ' depending on whether the last import succeeded.
                While blnExit = False
                    If ImportKey() Then
                        strMessage = "鍵のインポートを続けますか?"
                    Else
                        strMessage = "続行しますか?"
                    End If
                    If MsgBox(strMessage, vbYesNo, Me.Text) = MsgBoxResult.No Then blnExit = True
                End While
            End If
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, "鍵ファイルインポートエラー")
        End Try
    End Sub

    Private Function GetPasswordFromDialog() As String
        Dim frmPswd As New frmPassword
        Try
            frmPswd.Text = "AutoCrypto_鍵インポート"
            frmPswd.ShowDialog()
            ' The text is read before Dispose. The dialog's result is ignored, so a closed dialog
            ' returns whatever text was in the field.
            Dim strPassword As String = frmPswd.tbxPasswordCheck.Text
            frmPswd.Dispose()
            Return strPassword
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Function ImportKey() As Boolean
        Dim strPassword As String = ""
        Dim intResult As Integer
        Try
            Dim result As DialogResult  '　OpenFileDialogの結果(OKかキャンセル)
            Dim strImportKeyPath, strFileName As String 'インポートする鍵ファイルのパス、ファイル名
            ' The target starts as the key folder itself and is set to a file inside it once a
            ' file is chosen.
            Dim strTargetKeyPath As String = strKeyRing
            With odlgKeyFiles
                .Filter = "Data Format (*.dat)|*.dat"
                .FilterIndex = 1
                'OpenFileDialog表示
                result = .ShowDialog()
                '選択されたファイルの取得
                If .FileName <> "" Then
                    ' FileName can be non-empty even when the dialog was cancelled, so the OK
                    ' result is checked as well.
                    If result = DialogResult.OK Then
                        strImportKeyPath = .FileName
                        strFileName = System.IO.Path.GetFileName(strImportKeyPath)
                        strTargetKeyPath = strKeyRing & System.IO.Path.DirectorySeparatorChar & strFileName
                        ' Refused because the target keeps the source file name and the settings
                        ' key lives in the same folder.
                        If strFileName = c_ConfigKey Then MsgBox("設定キーと同じ名前の鍵はインポートできません。") : Return False
                        'インポートする鍵と同じ名前の鍵が登録されているときはインポート中止
                        If GetProperPassword(strFileName) <> "" Then MsgBox(strFileName & "は登録済みです。" & vbNewLine & "インポートする鍵の名前を変えれば登録できます。") : Return False
                        ' The status code is treated as -1 for a file that is not a key file, 0
                        ' for a plain key and 1 for a key encrypted with the user's public key.
                        intResult = crpCrypto.EncryptStatusOfSaltIVFile(strImportKeyPath)
                        If intResult = -1 Then MsgBox("使用可能な鍵ファイルではありません") : Return False
                        If intResult = 0 Then
                            MsgBox("この鍵は暗号化されていません。鍵パスワードを入力してインポートします。", , "鍵インポート")
                            strPassword = GetPasswordFromDialog()
                            ' A plain key is accepted only with exactly 8 characters. A source
                            ' that is already the target is not copied, which lets a key placed in
                            ' the folder by hand be registered.
                            If Strings.Len(strPassword) = 8 Then
                                If strImportKeyPath <> strTargetKeyPath Then FileCopy(strImportKeyPath, strTargetKeyPath)
                            Else
                                ' Clearing the password makes the check before registration fail,
                                ' so a wrong-length entry never gets registered.
                                strPassword = ""
                            End If
                        ElseIf intResult = 1 Then
                            'インポートする鍵が鍵ホルダ内にある場合はインポート中止
                            If strImportKeyPath = strTargetKeyPath Then MsgBox("インポートする鍵は鍵ホルダ内にあり、暗号化されています。" & vbNewLine &
                                                                              "暗号化されている鍵をインポートするときは、" & vbNewLine &
                                                                              "鍵ホルダの外に移してから実行して下さい。") : Return False
                            'パスワード抽出
                            strPassword = crpCrypto.ImportPasswordFromEncSaltIVFile(strImportKeyPath, strContainerName, 128)
                            strPassword = Trim(strPassword)
                            If Strings.Len(strPassword) < 8 Then
                                MsgBox("パスワードを取得できません。手入力してください")
                                strPassword = GetPasswordFromDialog()
                                If Strings.Len(strPassword) <> 8 Then
                                    ' Nothing has been written to the target path yet, so a file
                                    ' already there is left as it is.
                                    Return False
                                End If
                            End If
                            'ソルト,IV入りの鍵を復号化しつつインポート
                            If crpCrypto.ImportEncSaltIVFile(strImportKeyPath, strTargetKeyPath, strContainerName) Then
                                If Not File.Exists(strTargetKeyPath) Then
                                    MsgBox("鍵のインポートに失敗しました。" & vbNewLine &
                                            "失敗が続く場合は、鍵がこわれている可能性があります。",
                                         vbOKOnly, "鍵インポート失敗")
                                    Return False
                                End If
                            Else
                                MsgBox("鍵のインポートに失敗しました。" & vbNewLine &
                                            "鍵がこわれているか、現在のあなたの公開鍵で暗号化されていません。",
                                         vbOKOnly, "鍵インポート失敗")
                                Return False
                            End If
                        End If
                        ' Both the plain and encrypted branches meet here, and registration only
                        ' happens if the file ended up in the key folder with its password. A key
                        ' already in the folder whose password entry was cancelled or mistyped is
                        ' not registered.
                        If Not File.Exists(strTargetKeyPath) OrElse strPassword = "" Then
                            MsgBox("鍵のインポートに失敗しました。" & vbNewLine &
                            "失敗が続く場合は、鍵がこわれている可能性があります。",
                         vbOKOnly, "鍵インポート失敗")
                            Return False
                        End If
                        '鍵が正常にインポートされれば登録、通常使用する鍵無しならば通常使用する鍵に登録
                        If KeyRegistration(strFileName, strPassword) Then
                            ' The user is only offered the default key choice when no default key
                            ' is set yet. Choosing it sets both the default and the temporary-use
                            ' combo box.
                            If strDefaultKey = "" Then
                                If MsgBox("この鍵を通常使用する鍵としますか？", vbYesNo, "鍵の設定") = MsgBoxResult.Yes Then
                                    'コンボ掻き選択の設定
                                    strDefaultKey = strFileName
                                    cbxDefaultKey.Text = strDefaultKey
                                    cbxTempUseKey.Text = strDefaultKey
                                End If
                            End If
                            Return True
                        Else
                            ' The file is already in the key folder at this point, so a retry
                            ' using the folder as the source takes the plain-key path with no
                            ' copy.
                            MsgBox("鍵の登録に失敗しました。" & vbNewLine &
                                   "鍵はすでに鍵ホルダに保存されているので、インポート元を鍵ホルダとして再試行して下さい。",
                                   vbOKOnly, "鍵登録失敗")
                            Return False
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, "鍵インポートエラー")
        End Try
    End Function

    ''' <summary>
    ''' Copies, or moves when blnKeepSource is False, the settings key and the registered key files
    ''' from one folder to another. Unregistered .dat files and other extensions are skipped. Only
    ''' ArgumentException is caught, and it leads to a False result; any other exception goes back
    ''' to the caller.
    ''' </summary>
    Private Function CopyKeyRing(ByVal strSourcePath As String, _
                                     ByVal strTargetPath As String, _
                                     ByVal blnKeepSource As Boolean) As Boolean
        Dim blnCancelCopy As Boolean = False  ' コピー先が既にある場合にコピーを続けるか否か
        Dim blnImportable As Boolean  ' ファイルがコピー対象ならtrue
        Try
            Dim strFileFullName, strFileName, strCopyTarget As String
            For Each strFileFullName In Directory.GetFiles(strSourcePath)
                strFileName = System.IO.Path.GetFileName(strFileFullName)
                strCopyTarget = strTargetPath & System.IO.Path.DirectorySeparatorChar & strFileName
                If System.IO.Path.GetExtension(strFileName) = c_KeyFileExtension Then
                    If strFileName = c_ConfigKey Then
                        blnImportable = True
                    ElseIf GetProperPassword(strFileName) <> "" Then
                        blnImportable = True
                    Else
                        blnImportable = False
                    End If
                    If blnImportable Then
                        If File.Exists(strCopyTarget) Then
                            If MsgBox(strFileName & "はコピー先にあります。上書きしますか？", vbOKCancel, "鍵コピー") = MsgBoxResult.Cancel Then blnCancelCopy = True
                        End If
                        If Not blnCancelCopy Then
                            FileCopy(strFileFullName, strCopyTarget)
                            If File.Exists(strCopyTarget) Then
                                ' The source is deleted only after the copy is found at the
                                ' target, so a failed copy never loses the original.
                                If blnKeepSource = False Then
                                    File.Delete(strFileFullName)
                                    MsgBox(strFileName & "を移動しました")
                                Else
                                    MsgBox(strFileName & "をコピーしました")
                                End If
                            Else
                                MsgBox(strFileName & "をコピーできませんでした。")
                            End If
                        End If
                    End If
                End If
            Next
            Return True
        Catch ex As ArgumentException
            MsgBox(ex.Message, vbCritical, "鍵ホルダコピーエラー")
        End Try
    End Function

#Region " 鍵操作共通部品 "

    ''' <summary>
    ''' The pattern needs exactly eight word characters, with optional surrounding whitespace.
    ''' "ab12cd34" and " ab12cd34 " pass, while "ab12cd3" fails. In .NET, \w also matches letters
    ''' outside ASCII and the underscore.
    ''' </summary>
    Private Function PasswordIsValid(ByVal strPassword As String) As Boolean
        ' パスワードが8文字かどうかをチェック
        If Not Regex.IsMatch(strPassword, "^\s*(\w){8}\s*$") Then
            MsgBox("8つの半角文字または数字をパスワードとして入力してください。")
            Return False
        Else
            Return True
        End If
    End Function

#End Region

    Private Sub btnDeleteKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteKey.Click
        Try
            ' Only the list view entries are removed. The key files stay in the key folder.
            If lstKeyList.SelectedItems.Count = 0 Then
                MsgBox("登録解除する共通鍵を選択して下さい")
            Else
                If MsgBox("選択した鍵の登録を解除しますか?" & vbNewLine & vbNewLine &
                            "登録解除しても鍵は鍵ホルダに残ります。", vbYesNo, Me.Text) = MsgBoxResult.Yes Then
                    Dim strRemainingKeyNames, strRemainingPasswords As String
                    strRemainingKeyNames = ""
                    strRemainingPasswords = ""
                    With lstKeyList.Items
                        For Each item As ListViewItem In lstKeyList.SelectedItems
                            ' The default key and keys registered for automatic processing cannot
                            ' be removed. Exit Sub leaves before the comma strings are rebuilt.
                            If item.Text = strDefaultKey Then
                                MsgBox(item.Text & "は通常使用する鍵です。登録解除できません")
                                Exit Sub
                            ElseIf IsAutoCryptKeyFile(item.Text) Then
                                MsgBox(item.Text & "は自動処理登録されています。登録解除できません")
                                Exit Sub
                            Else
                                .Remove(item)
                            End If
                        Next
                    End With
                    With lstKeyList.Items
                        If .Count = 0 Then
                            strRemainingKeyNames = ""
                            strRemainingPasswords = ""
                        Else
                            For Each item As ListViewItem In lstKeyList.Items
                                strRemainingKeyNames = strRemainingKeyNames & item.Text & ","
                                strRemainingPasswords = strRemainingPasswords & GetProperPassword(item.Text) & ","
                            Next
                            ' The trailing comma is removed: items a and b give "a,b," and then
                            ' "a,b".
                            strRemainingKeyNames = Mid(strRemainingKeyNames, 1, Len(strRemainingKeyNames) - 1)
                            strRemainingPasswords = Mid(strRemainingPasswords, 1, Len(strRemainingPasswords) - 1)
                        End If
                    End With
                    '登録解除後のキーファイル記録
                    strKeyFileData = strRemainingKeyNames
                    strPasswordData = strRemainingPasswords
                    ' The combo boxes are cleared and reloaded from the rebuilt name string, so
                    ' removed keys are no longer offered. When no keys remain, they stay empty.
                    cbxDefaultKey.Items.Clear()
                    cbxTempUseKey.Items.Clear()
                    cbxAutoCryptKey.Items.Clear()

                    If strKeyFileData <> "" Then
                        LoadComboBox(cbxDefaultKey, strKeyFileData)
                        LoadComboBox(cbxTempUseKey, strKeyFileData)
                        LoadComboBox(cbxAutoCryptKey, strKeyFileData)

                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "共通鍵登録解除エラー")
        End Try
    End Sub

End Class
