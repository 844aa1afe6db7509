' Manages public keys and shared-key export for the configuration form: it exports a shared key
' encrypted under a chosen public key, imports outside public keys from a text file or the
' clipboard, exports your own or an imported public key, removes or renames imported keys, changes
' the default shared key, and builds random alphanumeric passwords. Imported keys live in three
' comma-separated strings (strPubKeyNameData, strPubKeyDetailData, strPubKeyXMLData) that are
' matched by position. The two GetProper lookups read entries from them by name, and the delete
' and edit handlers rebuild all three. Key text moves between methods through form fields such as
' strXMLPubKey and strExContainerName, so GetExPubKey must run before RegistExPubKey, and
' strXMLPubKey must be filled before ExportPubKeyFile writes it.
Option Strict Off
Option Explicit On

Imports System.Security.Cryptography
Imports System.IO

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

#Region "共通鍵エクスポート"
    ''' <summary>
    ''' Needs one item selected in each list. It asks for confirmation and a save path, then points
    ''' crpCrypto at the shared key file in the key ring with that key's password. It then hands the
    ''' output path and the public key XML, looked up by name, to ExportEncSaltIVFileWithPswd.
    ''' </summary>
    Private Sub btnExportKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExportKey.Click
        Try
            Dim itmTmp As ListViewItem  '暗号化対象の共通鍵、公開鍵をピックアップする際のバッファー
            Dim strKey As String    '共通鍵名
            Dim strPubKey As String '公開鍵名
            Dim strPassword As String   '共通鍵パスワード
            Dim strFileName As String   '出力する鍵のパス
            Dim dlgFileRst As DialogResult  '保存先を選ぶダイアログの結果

            If lstKeyList.SelectedItems.Count = 0 Then
                MsgBox("エクスポートする共通鍵を選択して下さい")
                Exit Sub
            End If
            If lstPubKeyList.SelectedItems.Count = 0 Then
                MsgBox("エクスポートする相手の公開鍵を選択して下さい")
                Exit Sub
            End If

            ' If several items are selected, each loop keeps the text of the last one, so only one
            ' shared key and one public key are used.
            For Each itmTmp In lstKeyList.SelectedItems
                strKey = itmTmp.Text
            Next
            For Each itmTmp In lstPubKeyList.SelectedItems
                strPubKey = itmTmp.Text
            Next

            ' Only OK continues.
            If MsgBox("共通鍵：" & strKey & "を" & vbCrLf & _
                "公開鍵：" & strPubKey & "で暗号化して" & vbCrLf & _
                "エクスポートします。よろしいですか？", MsgBoxStyle.OkCancel, Me.Text) = MsgBoxResult.Ok Then

                With sdlgExportKey
                    .FileName = strKey
                    .DefaultExt = "dat"
                    dlgFileRst = .ShowDialog()

                    ' An empty file name or a cancelled dialog ends the export without a message.
                    If Not .FileName = "" Then
                        If dlgFileRst = DialogResult.OK Then
                            ' Overwrites the form-level strCurrentKeyPath. For example, a key ring
                            ' "ring" and key "work" give "ring\work" on Windows.
                            strCurrentKeyPath = strKeyRing & Path.DirectorySeparatorChar & strKey
                            If File.Exists(strCurrentKeyPath) Then  '共通鍵の存在確認
                                ' Trim drops leading and trailing spaces from the stored password
                                ' before it is handed to crpCrypto.
                                strPassword = Trim(GetProperPassword(strKey))    '共通鍵のパスワード取得
                                With crpCrypto
                                    .SaltIVFile = strCurrentKeyPath
                                    .Password = strPassword
                                End With

                                ' The inner With crpCrypto has ended, so .FileName here is the
                                ' save dialog's chosen path again.
                                strFileName = .FileName
                                ' When no imported key has this name, the lookup returns an empty
                                ' string, and that empty string is what gets passed to the export
                                ' call.
                                strXMLPubKey = GetProperPubKeyXML(strPubKey)
                                crpCrypto.ExportEncSaltIVFileWithPswd(strFileName, strXMLPubKey)    '公開鍵で共通鍵を暗号化してエクスポート
                                MsgBox("エクスポート成功!" & vbCrLf & "公開鍵:" & strKey & vbCrLf & "出力先:" & strFileName)
                            Else
                                MsgBox("使用する鍵'" & strKey & "'が鍵ホルダにありません。処理を中止します。")
                            End If
                        End If
                    End If
                End With
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "共通鍵エクスポートエラー")
        End Try
    End Sub
#End Region

#Region "公開鍵インポート"
    ''' <summary>
    ''' Reads a public key text file into strXMLPubKey and returns it. It also sets
    ''' strExContainerName to the file name without its extension. If an error occurs, the function
    ''' ends without a Return and gives Nothing, which callers comparing with "" treat as empty.
    ''' </summary>
    Private Function GetPubKeyFromFile(ByVal strPubKeyPath As String) As String
        ' Holds indexes 0 to 20, so a file can have at most 21 lines; a longer file throws and the
        ' catch closes the file and shows the message.
        Dim strPubKeyPartTmp(20) As String  '暗号化されたバイト配列の文字列変換時の改行単位分割数(1500文字×n)
        Dim FileNo As Integer
        Dim i As Integer

        Try
            ' A path with no file-name part yields "", which is reported as a missing key.
            strExContainerName = Path.GetFileNameWithoutExtension(strPubKeyPath)

            If Not strExContainerName = "" Then
                strXMLPubKey = ""
                FileNo = FreeFile()
                FileOpen(FileNo, strPubKeyPath, OpenMode.Input)
                'ファイルから公開鍵XMLを取得
                i = 0

                ' Lines are joined with no separator. A file holding "<RSAKeyValue>" on one line
                ' and "</RSAKeyValue>" on the next yields "<RSAKeyValue></RSAKeyValue>".
                Do Until EOF(FileNo)
                    strPubKeyPartTmp(i) = LineInput(FileNo)
                    strXMLPubKey = strXMLPubKey & strPubKeyPartTmp(i)
                    i = i + 1
                Loop

                FileClose(FileNo)

                Return strXMLPubKey
            Else
                MsgBox("公開鍵が見つかりません")
                Return ""
            End If
        Catch ex As Exception
            ' FileNo stays 0 until FreeFile runs, so an error raised before that point skips the
            ' close.
            If FileNo > 0 Then FileClose(FileNo)
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ファイル公開鍵取得エラー")
        End Try
    End Function

    ''' <summary>
    ''' Fills strXMLPubKey from a chosen .txt file when blnFromFile is True, or from clipboard text
    ''' otherwise. It returns True only when key text was obtained. The clipboard path leaves
    ''' strExContainerName at its previous value, and RegistExPubKey then offers that value as the
    ''' default name. If an exception occurs, the function returns the Boolean default, False.
    ''' </summary>
    Private Function GetExPubKey(ByVal blnFromFile As Boolean) As Boolean
        Dim dlgFileRst As DialogResult
        Dim strPubKeyPath As String
        Dim dtaObj As IDataObject

        Try
            '公開鍵の取得
            If blnFromFile Then
                With odlgKeyFiles
                    .Filter = "Data Format (*.txt)|*.txt"
                    .FilterIndex = 1
                    dlgFileRst = .ShowDialog()

                    If Not .FileName = "" Then
                        If dlgFileRst = DialogResult.OK Then
                            strPubKeyPath = .FileName
                            'ファイルから公開鍵の取得
                            If Not GetPubKeyFromFile(strPubKeyPath) = "" Then
                                strExContainerName = Path.GetFileNameWithoutExtension(strPubKeyPath)
                                Return True
                            Else
                                Return False
                            End If
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End With
            Else
                'クリップボードからの取得
                dtaObj = Clipboard.GetDataObject
                ' Any text on the clipboard is accepted; its content is not checked for key XML
                ' here.
                If dtaObj.GetDataPresent(DataFormats.Text) Then
                    ' With Option Strict Off, the Object returned by GetData is converted to
                    ' String implicitly.
                    strXMLPubKey = dtaObj.GetData(DataFormats.Text)
                    Return True
                Else
                    strXMLPubKey = ""
                    Return False
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "外部公開鍵取得エラー")
        End Try
    End Function

    ''' <summary>
    ''' Reuses the password dialog as a name-and-detail form: tbxPassword carries the container name
    ''' and tbxPasswordCheck carries the description. It rejects a name equal to your own container
    ''' name, strContainerName. Otherwise it passes the name, detail and strXMLPubKey to
    ''' PubKeyRegistration and returns that call's result.
    ''' </summary>
    Private Function RegistExPubKey() As Boolean
        Dim pdlgPassword As New frmPassword
        Try
            With pdlgPassword
                .Text = "AutoCrypto_公開鍵インポート"
                .tbxPassword.Text = strExContainerName  '既定のコンテナ名として表示(後でインポート解除する場合の参照用）
                .ShowDialog()
                ' The edited values are copied into form fields before the dialog is disposed.
                strExContainerName = .tbxPassword.Text
                strExPubKeyDetail = .tbxPasswordCheck.Text
                .Dispose()

                '公開鍵登録
                ' Only an accepted dialog registers; closing it keeps the default name in the box.
                If .intClosingMode = 1 And Not strExContainerName = "" Then
                    If strExContainerName = strContainerName Then
                        MsgBox("あなたの公開鍵と同じ名前ではインポートできません。")
                        Return False
                    Else
                        If PubKeyRegistration(strExContainerName, strExPubKeyDetail, strXMLPubKey) Then
                            Return True
                        Else
                            MsgBox("公開鍵の登録に失敗しました")
                            Return False
                        End If
                    End If
                Else
                    ' An empty name or a cancelled dialog ends the import without a message.
                    Return False
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "外部公開鍵登録エラー")
        End Try
    End Function

    ''' <summary>
    ''' chkPubKeyFile picks the source. Only ArgumentException is caught here; any other exception
    ''' leaves this handler, although the helpers it calls catch their own errors.
    ''' </summary>
    Private Sub btnImportPubKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImportPubKey.Click
        Try
            Dim blnDone As Boolean
            Dim strEntry As String  '条件提示メッセージ

            blnDone = False

            If chkPubKeyFile.Checked Then
                strEntry = "外部の公開鍵をインポートする場合は、ファイルを指定して下さい。"
                If MsgBox(strEntry & vbCrLf & vbCrLf & "公開鍵をインポートしますか?", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                    ' In file mode, the loop repeats until registration succeeds or the user
                    ' answers No to the retry prompt. A failed or cancelled registration reopens
                    ' the file dialog, and cancelling that dialog leads to the retry prompt.
                    Do Until blnDone
                        If GetExPubKey(True) Then
                            If RegistExPubKey() Then
                                blnDone = True
                            Else
                                blnDone = False
                            End If
                        Else
                            strEntry = "再試行しますか?"
                            If MsgBox(strEntry, MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                                blnDone = False
                            Else
                                blnDone = True
                            End If
                        End If
                    Loop
                End If
            Else
                strEntry = "クリップボードに公開鍵がコピーされていればインポートすることができます。"
                If MsgBox(strEntry & vbCrLf & vbCrLf & "公開鍵をクリップボードからインポートしますか?", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                    ' The clipboard path makes a single attempt. The blnDone values set below are
                    ' not read again, so answering Yes to the retry prompt does not start another
                    ' import.
                    If GetExPubKey(False) Then
                        If RegistExPubKey() Then
                            blnDone = True
                        Else
                            blnDone = False
                        End If
                    Else
                        strEntry = "再試行しますか?"
                        If MsgBox(strEntry, MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                            blnDone = False
                        Else
                            blnDone = True
                        End If
                    End If
                End If
            End If
        Catch ex As ArgumentException
            MsgBox(ex.Message, MsgBoxStyle.Critical, "公開鍵インポートエラー")
        End Try
    End Sub
#End Region

#Region "公開鍵エクスポート"
    ''' <summary>
    ''' Proposes the key name plus c_PubKeyFileExtension as the file name, using the same save
    ''' dialog as the shared-key export. It writes strXMLPubKey as one line and returns True only
    ''' after the file is written and closed.
    ''' </summary>
    Private Function ExportPubKeyFile(ByVal strFileName As String) As Boolean
        Dim FileNo As Integer
        Dim dlgFileRst As DialogResult
        Dim strPubKeyPath As String

        Try
            With sdlgExportKey
                .FileName = strFileName & c_PubKeyFileExtension
                dlgFileRst = .ShowDialog()

                If Not .FileName = "" Then
                    If dlgFileRst = DialogResult.OK Then
                        If Not strXMLPubKey = "" Then
                            strPubKeyPath = .FileName
                            FileNo = FreeFile()
                            FileOpen(FileNo, strPubKeyPath, OpenMode.Output)
                            ' PrintLine adds a line break after the XML. GetPubKeyFromFile drops
                            ' line breaks when reading, so a single-line key reads back unchanged.
                            PrintLine(FileNo, strXMLPubKey)
                            FileClose(FileNo)
                            Return True
                        Else
                            MsgBox("公開鍵をファイルに出力できませんでした")
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "公開鍵ファイルエクスポートエラー")
        End Try
    End Function

    ''' <summary>
    ''' Answering Yes exports your own public key, read from container strContainerName. Answering
    ''' No switches to exporting the selected imported key, after a second confirmation. The result
    ''' goes to a file or to the clipboard according to chkPubKeyFile, the same check box the import
    ''' uses.
    ''' </summary>
    Private Sub btnExportPubKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExportPubKey.Click
        Try
            Dim itmTmp As ListViewItem

            If MsgBox("あなたの公開鍵をエクスポートしますか？", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                ' strExContainerName must be set here because it becomes the proposed file name
                ' and appears in the clipboard message.
                strExContainerName = strContainerName
                strXMLPubKey = clsRSAKey.GetRSAPublicKeyFromContainer(strExContainerName)
                If strXMLPubKey = "" Then
                    MsgBox("公開鍵を取得できません")
                    Exit Sub
                End If
            Else
                If lstPubKeyList.SelectedItems.Count = 0 Then
                    MsgBox("インポートした公開鍵をエクスポートする場合はその公開鍵名をリストから選択して下さい")
                    Exit Sub
                Else
                    For Each itmTmp In lstPubKeyList.SelectedItems
                        strExContainerName = itmTmp.Text
                    Next
                    If MsgBox("公開鍵'" & strExContainerName & "'をエクスポートしますか", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        strXMLPubKey = GetProperPubKeyXML(strExContainerName)
                        If strXMLPubKey = "" Then
                            MsgBox("公開鍵を取得できません")
                            Exit Sub
                        End If
                    Else
                        Exit Sub
                    End If
                End If
            End If

            If chkPubKeyFile.Checked Then
                'ファイルへ出力
                If ExportPubKeyFile(strExContainerName) Then
                    MsgBox("公開鍵をファイルに出力しました")
                End If
            Else
                'クリップボードへ格納
                Clipboard.SetDataObject(strXMLPubKey)
                MsgBox("公開鍵'" & strExContainerName & "'をクリップボードに格納しました")
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "公開鍵エクスポートエラー")
        End Try
    End Sub
#End Region

#Region "公開鍵削除"
    ''' <summary>
    ''' Splits the name and detail strings on commas and returns the detail at the position of the
    ''' first name equal to strKey. For example, names "k1,k2" with details "d1,d2" give "d2" for
    ''' "k2". It returns "" when no name matches or on any error, such as a detail list shorter than
    ''' the name list. Entries must contain no commas, because an extra comma shifts every later
    ''' pair.
    ''' </summary>
    Private Function GetProperPubKeyDetail(ByVal strKey As String) As String
        Dim intCnt As Integer
        Dim intMaxIndex As Integer
        Dim strPubKeyName() As String
        Dim strPubKeyDetail() As String

        Try
            strPubKeyName = Split(strPubKeyNameData, ",")
            strPubKeyDetail = Split(strPubKeyDetailData, ",")
            intMaxIndex = strPubKeyName.Length

            For intCnt = 0 To intMaxIndex - 1
                If strKey = CStr(strPubKeyName.GetValue(intCnt)) Then
                    Return CStr(strPubKeyDetail.GetValue(intCnt))
                End If
            Next

            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as GetProperPubKeyDetail but returns the XML string at the matching
    ''' position. On error it shows a message and returns Nothing rather than "". With duplicate
    ''' names, the first match wins.
    ''' </summary>
    Private Function GetProperPubKeyXML(ByVal strKey As String) As String
        Dim intCnt As Integer
        Dim intMaxIndex As Integer
        Dim strPubKeyName() As String
        Dim strPubKeyXML() As String

        Try
            strPubKeyName = Split(strPubKeyNameData, ",")
            strPubKeyXML = Split(strPubKeyXMLData, ",")
            intMaxIndex = strPubKeyName.Length

            For intCnt = 0 To intMaxIndex - 1
                If strKey = CStr(strPubKeyName.GetValue(intCnt)) Then
                    Return CStr(strPubKeyXML.GetValue(intCnt))
                End If
            Next

            Return ""
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "XML公開鍵データ検出エラー")
        End Try
    End Function

    ''' <summary>
    ''' Removes the selected items from the list, then rebuilds the three data strings from the
    ''' items that remain. Each remaining item's detail and XML is looked up in the old strings,
    ''' which is why the new values are built in locals and the form fields are assigned only after
    ''' the loop.
    ''' </summary>
    Private Sub btnDeletePubKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeletePubKey.Click
        Try
            Dim itmTmp As ListViewItem
            Dim strPubKeyName As String
            Dim strPubKeyDetail As String
            Dim strPubKeyXML As String

            If lstPubKeyList.SelectedItems.Count = 0 Then
                MsgBox("削除する公開鍵を選択して下さい")
                Exit Sub
            End If

            If MsgBox("選択した公開鍵を削除しますか?", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                strPubKeyName = ""
                strPubKeyDetail = ""
                strPubKeyXML = ""

                With lstPubKeyList.Items
                    For Each itmTmp In lstPubKeyList.SelectedItems
                        .Remove(itmTmp)
                    Next
                End With

                With lstPubKeyList.Items
                    ' An empty list leaves all three strings empty rather than holding a lone
                    ' separator.
                    If .Count = 0 Then
                        strPubKeyName = ""
                        strPubKeyDetail = ""
                        strPubKeyXML = ""
                    Else
                        For Each itmTmp In lstPubKeyList.Items
                            strPubKeyName = strPubKeyName & itmTmp.Text & ","
                            strPubKeyDetail = strPubKeyDetail & GetProperPubKeyDetail(itmTmp.Text) & ","
                            strPubKeyXML = strPubKeyXML & GetProperPubKeyXML(itmTmp.Text) & ","
                        Next
                        ' Drops the trailing comma added by the loop. For example, items k1 and k2
                        ' build "k1,k2,", which becomes "k1,k2".
                        strPubKeyName = Mid(strPubKeyName, 1, Len(strPubKeyName) - 1)
                        strPubKeyDetail = Mid(strPubKeyDetail, 1, Len(strPubKeyDetail) - 1)
                        strPubKeyXML = Mid(strPubKeyXML, 1, Len(strPubKeyXML) - 1)
                    End If
                End With

                strPubKeyNameData = strPubKeyName
                strPubKeyDetailData = strPubKeyDetail
                strPubKeyXMLData = strPubKeyXML

            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "公開鍵登録解除エラー")
        End Try
    End Sub
#End Region

#Region "公開鍵登録名、詳細変更"
    ''' <summary>
    ''' Renames or re-describes one imported key by deleting its entry and registering the edited
    ''' name and detail again with the original XML. If PubKeyRegistration fails, the old entry is
    ''' already gone, which is why the message asks the user to register the key again.
    ''' </summary>
    Private Sub btnEditPubKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditPubKey.Click
        Try
            Dim pdlgPassword As frmPassword
            Dim itmTmp As ListViewItem
            Dim strPubKeyName As String = ""
            Dim strPubKeyDetail As String
            Dim strPubKeyXML As String = ""
            Dim strName As String
            Dim strDetail As String
            Dim strXML As String
            Dim intClosingMode As Integer

            If lstPubKeyList.SelectedItems.Count = 0 Then
                MsgBox("公開鍵を選択して下さい")
                Exit Sub
            End If

            If MsgBox("選択した公開鍵の名前と詳細を変更しますか?", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                pdlgPassword = New frmPassword()
                pdlgPassword.Text = "AutoCrypto_公開鍵登録変更"
                ' With several items selected, the last one supplies the name, detail and XML
                ' shown in the dialog.
                For Each itmTmp In lstPubKeyList.SelectedItems
                    strPubKeyName = itmTmp.Text
                    strPubKeyDetail = GetProperPubKeyDetail(itmTmp.Text)
                    strPubKeyXML = GetProperPubKeyXML(itmTmp.Text)
                Next

                pdlgPassword.tbxPassword.Text = strPubKeyName
                pdlgPassword.tbxPasswordCheck.Text = strPubKeyDetail
                ' The XML is captured before the entry is removed, because the rebuild below no
                ' longer includes it.
                strXML = strPubKeyXML
                pdlgPassword.ShowDialog()
                strName = pdlgPassword.tbxPassword.Text
                strDetail = pdlgPassword.tbxPasswordCheck.Text
                intClosingMode = pdlgPassword.intClosingMode
                pdlgPassword.Dispose()

                'リスト書き換え
                If intClosingMode = 1 Then
                    strPubKeyName = ""
                    strPubKeyDetail = ""
                    strPubKeyXML = ""

                    With lstPubKeyList.Items
                        For Each itmTmp In lstPubKeyList.SelectedItems
                            .Remove(itmTmp)
                        Next
                    End With

                    With lstPubKeyList.Items
                        If .Count = 0 Then
                            strPubKeyName = ""
                            strPubKeyDetail = ""
                            strPubKeyXML = ""
                        Else
                            For Each itmTmp In lstPubKeyList.Items
                                strPubKeyName = strPubKeyName & itmTmp.Text & ","
                                strPubKeyDetail = strPubKeyDetail & GetProperPubKeyDetail(itmTmp.Text) & ","
                                strPubKeyXML = strPubKeyXML & GetProperPubKeyXML(itmTmp.Text) & ","
                            Next
                            strPubKeyName = Mid(strPubKeyName, 1, Len(strPubKeyName) - 1)
                            strPubKeyDetail = Mid(strPubKeyDetail, 1, Len(strPubKeyDetail) - 1)
                            strPubKeyXML = Mid(strPubKeyXML, 1, Len(strPubKeyXML) - 1)
                        End If
                    End With

                    strPubKeyNameData = strPubKeyName
                    strPubKeyDetailData = strPubKeyDetail
                    strPubKeyXMLData = strPubKeyXML

                    '登録
                    If Not PubKeyRegistration(strName, strDetail, strXML) Then
                        MsgBox("変更に失敗しました。登録しなおして下さい。")
                    End If

                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "公開鍵登録変更エラー")
        End Try
    End Sub
#End Region

#Region "デフォルト共通鍵変更"
    ''' <summary>
    ''' Returns at once when the text already matches strDefaultKey. If restoring the text on
    ''' refusal raises this event again, this check stops a second prompt.
    ''' </summary>
    Private Sub cbxDefaultKey_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxDefaultKey.SelectedIndexChanged
        If strDefaultKey = cbxDefaultKey.Text Then Exit Sub

        If MsgBox("通常使用する鍵を変更しますか？", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
            strDefaultKey = cbxDefaultKey.Text
            ' Marks the configuration as changed.
            blnConfigChanged = True
        Else
            cbxDefaultKey.Text = strDefaultKey
        End If
    End Sub
#End Region

#Region "完全にランダムなパスワード生成"
    ''' <summary>
    ''' Appends batches from GenerateRandomChar until the length reaches intPwdLength, then cuts the
    ''' result to exactly that length. For example, asking for 8 with batches of 5 and 6 characters
    ''' gives 11 characters, trimmed to 8. A length of 0 returns "". A negative length makes Mid
    ''' throw, and the empty Catch then returns Nothing.
    ''' </summary>
    Private Function GeneratePassword(ByVal intPwdLength As Integer) As String
        Try
            Dim intCntTmp As Integer = 0
            Dim strPwdTmp As String = ""

            Do Until intCntTmp >= intPwdLength
                strPwdTmp = strPwdTmp & GenerateRandomChar()
                intCntTmp = Len(strPwdTmp)
            Loop

            Return Mid(strPwdTmp, 1, intPwdLength)
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Fills 17 bytes (indexes 0 to 16) from the cryptographic generator and keeps only bytes whose
    ''' codes are ASCII digits or letters. That is 62 of 256 values, so a batch averages about 4
    ''' characters and can be empty. Rejecting bytes instead of mapping them keeps every kept
    ''' character equally likely.
    ''' </summary>
    Private Function GenerateRandomChar() As String
        Dim bytRndTmp(16) As Byte
        Dim bytTmp As Byte
        Dim intCharCodeTmp As Integer
        Dim csrRndData As RandomNumberGenerator
        Dim strPwdTmp As String

        Try
            strPwdTmp = ""
            csrRndData = RandomNumberGenerator.Create()
            csrRndData.GetBytes(bytRndTmp)

            For Each bytTmp In bytRndTmp
                If Not bytTmp = 0 Then
                    intCharCodeTmp = bytTmp
                    If IsValidCharCode(intCharCodeTmp) Then
                        ' Codes that reach this line lie between 48 and 122, so Chr yields the
                        ' matching ASCII digit or letter.
                        strPwdTmp = strPwdTmp & Chr(intCharCodeTmp)
                    End If
                End If
            Next

            Return strPwdTmp
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Tests the ranges in ascending order, with each ElseIf assuming the earlier tests failed. For
    ''' example, 64 ("@") is above "9" (57) but below "A" (65), so it returns False, while 97 ("a")
    ''' returns True. Any code above "z" (122) reaches the final False.
    ''' </summary>
    Private Function IsValidCharCode(ByVal intCode As Integer) As Boolean
        Try
            If intCode < Asc("0") Then
                Return False
            ElseIf intCode <= Asc("9") Then
                Return True
            ElseIf intCode < Asc("A") Then
                Return False
            ElseIf intCode <= Asc("Z") Then
                Return True
            ElseIf intCode < Asc("a") Then
                Return False
            ElseIf intCode <= Asc("z") Then
                Return True
            End If

            Return False
        Catch ex As Exception

        End Try
    End Function
#End Region
End Class
