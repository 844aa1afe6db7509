Imports AutoCrypto
Imports System.Security.Cryptography

''' <summary>
''' The licence prompts (start-up and Help > ライセンス認証) and the public keys on the keys tab.
''' No licence key is ever entered: only a wrong one.
''' </summary>
<Collection("program")>
Public Class LicenceAndPublicKeyTests

    Public Sub New(ByVal fixture As Installed)
    End Sub

    Private Shared Function Licence(ByVal strName As String) As String
        Return GetSetting("AutoCrypto", "License", strName, "")
    End Function

    <Fact>
    Public Sub AWrongLicenceKeyIsRefusedAndCancellingStoresNothing()
        ' The trial record must already exist before the licence dialog is used, so that it can be
        ' compared afterwards and shown to be unchanged.
        Dim strTrial As String = Licence("TrialValidity")
        Assert.NotEqual("", strTrial)
        Dim sec As frmConfig
        ' The start-up prompts get their own dialog set, which is disposed before the licence
        ' answers are registered. Only the licence flow below is counted by d.
        Using d As Dialogs = StartDialogs()
            sec = Start(0)
        End Using
        ' Counts how many times the licence dialog opens. The first time it gets a wrong key. Any
        ' later time it is cancelled, which ends the flow.
        Dim intShown As Integer = 0
        ' The trial-period question is answered Yes. The wrong-key message and the save-failure
        ' message are each answered OK.
        Using d As Dialogs = New Dialogs().Answer("試用期間（30日）", "Yes").Answer("ライセンスキーが正しくありません", "OK") _
                .Answer("ライセンスキー保存に失敗しました", "OK") _
                .Handle(Of frmPassword)("ライセンス認証",
                    Sub(f)
                        intShown += 1
                        If intShown = 1 Then
                            ' OK is pressed after this handler returns, so that the refusal it
                            ' shows over the dialog is answered on a later tick.
                            f.tbxPasswordCheck.Text = "0000000000000000"
                            f.BeginInvoke(New MethodInvoker(AddressOf f.btnOK.PerformClick))
                        Else
                            ' After the refusal the licence dialog comes back. Pressing Cancel
                            ' here is the only way the test leaves it.
                            f.btnCancel.PerformClick()
                        End If
                    End Sub)
            sec.mnuLicense.PerformClick()
            ' One wrong attempt must give exactly one refusal and exactly one save-failure
            ' message. A count of 2 would mean the dialog took the wrong key twice.
            Assert.Equal(1, d.Texts("ライセンスキーが正しくありません"))
            Assert.Equal(1, d.Texts("ライセンスキー保存に失敗しました"))
            Quit(sec, d)
            ' An empty Unexpected list means every dialog the program showed was one of the
            ' answered or handled ones.
            Assert.Empty(d.Unexpected)
        End Using
        ' GetSetting returns its "" default when the value is absent, so this checks that
        ' cancelling stored no key at all. The trial record must also survive untouched.
        Assert.Equal("", Licence("LicenceKey"))
        Assert.Equal(strTrial, Licence("TrialValidity"))
    End Sub

    <Fact>
    Public Sub HidingTheLicencePromptHidesItOnTheNextStartDuringTheTrial()
        ' The prompt is declined, the offer to hide it is accepted, and the closing note is
        ' acknowledged.
        Using d As Dialogs = New Dialogs().Answer("ライセンスキーを入力しますか", "No").Answer("表示しないように", "Yes").Answer("いつでもお好きな時に", "OK")
            Using sec As New frmConfig()
                Assert.True(sec.AllowStartWatch())
            End Using
            ' A second start in the same trial should skip the prompt, so the count below stays at
            ' 1 and not 2.
            Using sec As New frmConfig()
                Assert.True(sec.AllowStartWatch())
            End Using
            Assert.Equal(1, d.Texts("ライセンスキーを入力しますか"))
            Assert.Empty(d.Unexpected)
        End Using
        ' The hide flag is removed so that later tests see the licence prompt again at start-up.
        DeleteSetting("AutoCrypto", "License", "HideLiceseMessage")
    End Sub

    ' ---- Public keys (keys tab) ----

    Private ReadOnly strImportFile As String = Path.Combine(NewWorkFolder(), "partner.txt")
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own import and export files.
    ''' </summary>
    Private ReadOnly strExportFile As String = Path.Combine(NewWorkFolder(), "export.txt")
    ''' <summary>
    ''' Both fields are read by the dialog handlers only when a dialog opens. They must be set
    ''' before the button that opens it is pressed.
    ''' </summary>
    Private strName As String
    Private strDetail As String

    ''' <summary>
    ''' Start-up and unlock answers; the import and edit dialogs get strName and strDetail; a partner's
    ''' key (not ours) is exported to strExportFile; deleting and editing are confirmed.
    ''' </summary>
    Private Function KeyDialogs() As Dialogs
        ' The same password form serves for name and detail: the first box takes the key name and
        ' the second takes its detail.
        Dim fill As Action(Of frmPassword) =
            Sub(f)
                f.tbxPassword.Text = strName
                f.tbxPasswordCheck.Text = strDetail
                f.btnOK.PerformClick()
            End Sub
        ' The own-key export question is answered No and any partner-key export question Yes. Edit
        ' and delete confirmations are both accepted.
        Return StartDialogs().Password("ユーザー認証", "password").Answer("インポートしますか", "Yes") _
            .Handle("公開鍵インポート", fill).Handle("公開鍵登録変更", fill).File("Open", strImportFile) _
            .Answer("あなたの公開鍵をエクスポートしますか", "No").Answer("をエクスポートしますか", "Yes") _
            .File("Save As", strExportFile).Answer("ファイルに出力しました", "OK").Answer("クリップボードに格納しました", "OK") _
            .Answer("名前と詳細を変更しますか", "Yes").Answer("選択した公開鍵を削除しますか", "Yes")
    End Function

    ''' <summary>Starts the settings window, unlocks the settings and shows the keys tab.</summary>
    Private Shared Function OpenKeys() As frmConfig
        ' The caller's dialogs must answer the user-authentication prompt, or the unlock below
        ' does nothing.
        Dim sec As frmConfig = Start(0)
        sec.btnUnlock.PerformClick()
        sec.tbcConfig.SelectedTab = sec.tbpKey
        ' Ticked means import and export go through a file. The clipboard tests untick it.
        sec.chkPubKeyFile.Checked = True
        Return sec
    End Function

    ''' <summary>Locks the settings (which saves them) and quits.</summary>
    Private Shared Sub LockAndQuit(ByVal sec As frmConfig, ByVal d As Dialogs)
        sec.btnUnlock.PerformClick()
        Quit(sec, d)
        ' Every Dialogs-based test ends here, so a stray dialog in any key test fails it.
        Assert.Empty(d.Unexpected)
    End Sub

    Private Sub ImportFromFile(ByVal sec As frmConfig, ByVal strXml As String, ByVal strNewName As String, ByVal strNewDetail As String)
        ' The trailing line feed is written on purpose; Exported trims it again, so the comparison
        ' is of the bare XML.
        File.WriteAllText(strImportFile, strXml & vbLf)
        strName = strNewName
        ' Set before the click because the import dialog's handler reads strName and strDetail
        ' when the dialog opens.
        strDetail = strNewDetail
        sec.btnImportPubKey.PerformClick()
    End Sub

    ''' <summary>The exported public key of a partner's key, read back from strExportFile.</summary>
    Private Function Exported(ByVal sec As frmConfig, ByVal strKey As String) As String
        ' The old file is removed first. If the export wrote nothing, ReadAllText then throws
        ' instead of returning an earlier result.
        If File.Exists(strExportFile) Then File.Delete(strExportFile)
        SelectItem(sec.lstPubKeyList, strKey)
        sec.btnExportPubKey.PerformClick()
        Return File.ReadAllText(strExportFile).TrimEnd()
    End Function

    Private Shared Function Listed(ByVal sec As frmConfig) As String
        Dim strList As String = ""
        For Each item As ListViewItem In sec.lstPubKeyList.Items
            ' Each row becomes "name=detail;", so keys a/A and c/C list as "a=A;c=C;" and an empty
            ' list gives "".
            strList &= item.Text & "=" & item.SubItems(1).Text & ";"
        Next
        Return strList
    End Function

    ''' <summary>Deletes every partner's key through the delete button, as the tests found the list.</summary>
    Private Shared Sub DeleteAll(ByVal sec As frmConfig)
        Do While sec.lstPubKeyList.Items.Count > 0
            ' The first row is always taken. The loop ends only once each confirmed delete has
            ' removed that row.
            sec.lstPubKeyList.Items(0).Selected = True
            sec.btnDeletePubKey.PerformClick()
        Loop
    End Sub

    Private Shared Function PartnerKey() As String
        Using rsa As New RSACryptoServiceProvider(1024)
            ' ToXmlString(False) writes only the public parameters as <RSAKeyValue> XML. A new
            ' provider each call gives a different key every time, so tests can tell keys apart.
            Return rsa.ToXmlString(False)
        End Using
    End Function

    <Fact>
    Public Sub RemakingOurKeyPairReplacesOurPublicKey()
        ' The container's key before the remake, for comparison once the pair is replaced.
        Dim strOld As String = clsRSAKey.GetRSAPublicKeyFromContainer("AutoCrypto")
        Dim strNew As String
        ' These answers cover the warning, the deletion of the old pair, the new container and the
        ' closing notice.
        Using d As Dialogs = KeyDialogs().Answer("ご注意下さい", "OK").Answer("を削除しました", "OK") _
                .Answer("コンテナを作成", "OK").Answer("公開鍵を再作成しました", "OK")
            Dim sec As frmConfig = OpenKeys()
            ' With this box ticked, the create button replaces our pair rather than keeping it.
            sec.chkRemakePubkey.Checked = True
            sec.btnCreateKey.PerformClick()
            strNew = clsRSAKey.GetRSAPublicKeyFromContainer("AutoCrypto")
            ' The new key shown is the one kept in the container.
            Assert.Equal(1, d.Texts("公開鍵を再作成しました。" & vbNewLine & strNew))
            LockAndQuit(sec, d)
        End Using
        Assert.StartsWith("<RSAKeyValue>", strNew)
        ' A remake that kept the old pair would fail here, even though the notice above was shown.
        Assert.NotEqual(strOld, strNew)
    End Sub

    <Fact>
    Public Sub OurOwnPublicKeyIsExportedToAFile()
        Dim strOwn As String = Path.Combine(NewWorkFolder(), "own.txt")
        ' No partner row is selected, so the export asks about our own key, and the answer is Yes.
        Using d As Dialogs = StartDialogs().Password("ユーザー認証", "password").Answer("あなたの公開鍵をエクスポートしますか", "Yes") _
                .File("Save As", strOwn).Answer("ファイルに出力しました", "OK")
            Dim sec As frmConfig = OpenKeys()
            sec.btnExportPubKey.PerformClick()
            LockAndQuit(sec, d)
        End Using
        ' The file must hold exactly the container's public key, apart from the trailing newline.
        Assert.Equal(clsRSAKey.GetRSAPublicKeyFromContainer("AutoCrypto"), File.ReadAllText(strOwn).TrimEnd())
    End Sub

    <Fact>
    Public Sub APublicKeyImportedFromAFileIsKeptAfterANewStart()
        Dim strXml As String = PartnerKey()
        Using d As Dialogs = KeyDialogs()
            Dim sec As frmConfig = OpenKeys()
            ImportFromFile(sec, strXml, "hanako", "取引先 花子")
            Assert.Equal("hanako=取引先 花子;", Listed(sec))
            ' Locking saves the settings, so the second start below reads the key back from
            ' storage.
            LockAndQuit(sec, d)
        End Using
        Using d As Dialogs = KeyDialogs()
            Dim sec As frmConfig = OpenKeys()
            Assert.Equal("hanako=取引先 花子;", Listed(sec))
            ' The exported key must equal the imported XML, proving the key itself was kept and
            ' not only its name and detail.
            Assert.Equal(strXml, Exported(sec, "hanako"))
            ' The list is emptied so that the next test starts with no partner keys.
            DeleteAll(sec)
            LockAndQuit(sec, d)
        End Using
    End Sub

    <Fact>
    Public Sub APublicKeyGoesInAndOutThroughTheClipboard()
        Dim strXml As String = PartnerKey()
        Clipboard.SetDataObject(strXml)
        Using d As Dialogs = KeyDialogs()
            ' The names are set before the import because the handler reads them when the dialog
            ' opens.
            strName = "taro"
            strDetail = "clip"
            Dim sec As frmConfig = OpenKeys()
            sec.chkPubKeyFile.Checked = False
            sec.btnImportPubKey.PerformClick()
            Assert.Equal("taro=clip;", Listed(sec))
            ' The clipboard is overwritten first, so the assertion proves the export put the key
            ' there.
            Clipboard.SetDataObject("-")
            SelectItem(sec.lstPubKeyList, "taro")
            sec.btnExportPubKey.PerformClick()
            Assert.Equal(strXml, Clipboard.GetText())
            DeleteAll(sec)
            LockAndQuit(sec, d)
        End Using
    End Sub

    <Fact>
    Public Sub AnEditedKeyKeepsItsPublicKeyUnderTheNewName()
        Dim strXml As String = PartnerKey()
        Using d As Dialogs = KeyDialogs()
            Dim sec As frmConfig = OpenKeys()
            ImportFromFile(sec, strXml, "alice", "A")
            SelectItem(sec.lstPubKeyList, "alice")
            strName = "alice2"
            strDetail = "A2"
            ' The edit dialog gets the new name and detail and is confirmed through KeyDialogs.
            sec.btnEditPubKey.PerformClick()
            LockAndQuit(sec, d)
        End Using
        Using d As Dialogs = KeyDialogs()
            Dim sec As frmConfig = OpenKeys()
            Assert.Equal("alice2=A2;", Listed(sec))
            ' After a restart, the public key must be found under the new name.
            Assert.Equal(strXml, Exported(sec, "alice2"))
            DeleteAll(sec)
            LockAndQuit(sec, d)
        End Using
    End Sub

    <Fact>
    Public Sub DeletingAKeyLeavesTheOthersWithTheirOwnDetailAndKey()
        Dim strXmlA As String = PartnerKey()
        Dim strXmlC As String = PartnerKey()
        Using d As Dialogs = KeyDialogs()
            Dim sec As frmConfig = OpenKeys()
            ImportFromFile(sec, strXmlA, "a", "A")
            ' The middle key's XML is never checked, so it is not kept.
            ImportFromFile(sec, PartnerKey(), "b", "B")
            ImportFromFile(sec, strXmlC, "c", "C")
            SelectItem(sec.lstPubKeyList, "b")
            sec.btnDeletePubKey.PerformClick()
            LockAndQuit(sec, d)
        End Using
        Using d As Dialogs = KeyDialogs()
            Dim sec As frmConfig = OpenKeys()
            ' The order of a and c is kept, and b is gone after the restart.
            Assert.Equal("a=A;c=C;", Listed(sec))
            Assert.Equal(strXmlA, Exported(sec, "a"))
            ' Each survivor must export its own key, so deleting b must not shift the other
            ' details or keys.
            Assert.Equal(strXmlC, Exported(sec, "c"))
            DeleteAll(sec)
            LockAndQuit(sec, d)
        End Using
    End Sub

    ''' <summary>
    ''' Closing the import dialog cancels the import, although its name box still offers the name
    ''' used last.
    ''' </summary>
    <Fact>
    Public Sub AClosedImportDialogRegistersNothing()
        Dim intShown As Integer = 0
        Using d As Dialogs = StartDialogs().Password("ユーザー認証", "password").Answer("インポートしますか", "Yes") _
                .Answer("選択した公開鍵を削除しますか", "Yes") _
                .Handle(Of frmPassword)("公開鍵インポート",
                    Sub(f)
                        intShown += 1
                        ' The first import is completed so that the dialog has a last-used name to
                        ' offer the second time.
                        If intShown = 1 Then
                            f.tbxPassword.Text = "jiro"
                            f.tbxPasswordCheck.Text = "first"
                            f.btnOK.PerformClick()
                        Else
                            ' Closing the form, rather than pressing Cancel, is the case under
                            ' test.
                            f.Close()
                        End If
                    End Sub)
            Dim sec As frmConfig = OpenKeys()
            sec.chkPubKeyFile.Checked = False
            Clipboard.SetDataObject(PartnerKey())
            sec.btnImportPubKey.PerformClick()
            ' The first key is removed so that an empty list afterwards can only mean the second
            ' import registered nothing.
            DeleteAll(sec)
            Clipboard.SetDataObject(PartnerKey())
            sec.btnImportPubKey.PerformClick()
            ' Two openings prove the second dialog really appeared before it was closed.
            Assert.Equal(2, intShown)
            Assert.Equal("", Listed(sec))
            LockAndQuit(sec, d)
        End Using
    End Sub

    <Fact>
    Public Sub APartnersKeyIsNotTakenUnderOurOwnKeyName()
        Clipboard.SetDataObject(PartnerKey())
        Using d As Dialogs = KeyDialogs().Answer("同じ名前ではインポートできません", "OK")
            ' The name is set to our own container name, so the import must be refused.
            strName = "AutoCrypto"
            strDetail = "other"
            Dim sec As frmConfig = OpenKeys()
            sec.chkPubKeyFile.Checked = False
            sec.btnImportPubKey.PerformClick()
            Assert.Equal(1, d.Texts("あなたの公開鍵と同じ名前ではインポートできません"))
            ' The refusal leaves the list empty, with no key registered under that name.
            Assert.Equal("", Listed(sec))
            LockAndQuit(sec, d)
        End Using
    End Sub

End Class
