' Helpers for an automatic encryption tool: they decide which changed files to skip, refuse watch
' targets and files in protected system folders, and move the output of an encryption or
' decryption run from a temporary file into place. SwapFiles and CryptDeleteProc use the same
' naming rule: an encrypted file is the plain path plus c_DefaultExtension unless
' GetFilePathTranspose returns another path, and SwapFiles records new renamed paths under
' c_TransposeQueueSubKey. Settings stored with SaveSetting under the "AutoCrypto" application name
' act as shared queues: a failed encryption is recorded under c_EncryptQueueSubKey, and
' EscapeCrypt then skips that file. SwapFiles needs the temporary file to exist and, when
' decrypting, strPlaneFilePath to already hold the plain target.
Imports System.IO
Imports System.Threading
Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs TerminateProcess only while blnWaitForExitProcess is True; any exception is swallowed
    ''' so the Exited event never throws out of this handler.
    ''' </summary>
    Private Sub prsProcess_Exited(ByVal sender As Object, ByVal e As System.EventArgs) Handles prsProcess.Exited
        Try
            If blnWaitForExitProcess = True Then
                TerminateProcess()
            End If
        Catch exc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Finds the main window title of a process whose title contains the bare file name, taking the
    ''' process name from GetFileRelatedExeName. The first matching title is returned; no match, or
    ''' any exception, gives "". When CountProcessModule reports zero, neither Return runs and the
    ''' result is Nothing, which equals "" in a VB string comparison.
    ''' </summary>
    Private Function GetWindowTitle(ByVal strFilePath As String) As String
        Try
            Dim strFileName As String
            Dim strRelatedExeName As String
            Dim intFileRelaProcessCount As Integer
            Dim prsRelated() As System.Diagnostics.Process
            Dim intNo As Integer = 0
            Dim strWindowTitle As String

            strRelatedExeName = GetFileRelatedExeName(strFilePath)
            intFileRelaProcessCount = CountProcessModule(strRelatedExeName)
            strFileName = GetFileNameByFullPath(strFilePath)

            If intFileRelaProcessCount > 0 Then
                prsRelated = System.Diagnostics.Process.GetProcessesByName(strRelatedExeName)

                ' The loop runs to the count from CountProcessModule rather than
                ' prsRelated.Length; if fewer processes are found than counted, the index throws
                ' and the catch returns "".
                For intNo = 0 To intFileRelaProcessCount - 1

                    strWindowTitle = prsRelated(intNo).MainWindowTitle
                    ' Binary compare is case-sensitive and matches anywhere in the title: a title
                    ' "report.txt - Editor" matches file name "report.txt", and so would
                    ' "old_report.txt - Editor".
                    If InStr(strWindowTitle, strFileName, CompareMethod.Binary) > 0 Then
                        Return strWindowTitle
                    End If
                Next
                Return ""
            End If

        Catch exc As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' True when the path contains one of four watch settings, tried in order: main folder, main
    ''' drive, temp folder, temp drive. The match is a case-sensitive substring test, not a
    ''' folder-prefix test. Each later check sits in the Else of the previous one, so an empty
    ''' setting ends the chain: with no main folder set, the drive and temp settings are never read.
    ''' Exceptions leave the default False.
    ''' </summary>
    Private Function FileInRegFSW(ByVal strFilePath As String) As Boolean

        FileInRegFSW = False

        Try
            Dim strWatchPath As String

            strWatchPath = GetSubKeyValue(c_MainWatchFolderSubKey)
            If Not strWatchPath = "" Then   'メインフォルダ設定済み
                If InStr(strFilePath, strWatchPath, CompareMethod.Binary) > 0 Then
                    FileInRegFSW = True
                    Exit Function
                Else
                    strWatchPath = GetSubKeyValue(c_MainWatchDriveSubKey)
                    If Not strWatchPath = "" Then   'メインドライブ設定済み
                        If InStr(strFilePath, strWatchPath, CompareMethod.Binary) > 0 Then
                            FileInRegFSW = True
                            Exit Function
                        Else
                            strWatchPath = GetSubKeyValue(c_TempWatchFolderSubKey)
                            If Not strWatchPath = "" Then   '一時フォルダ設定済み
                                If InStr(strFilePath, strWatchPath, CompareMethod.Binary) > 0 Then
                                    FileInRegFSW = True
                                    Exit Function
                                Else
                                    strWatchPath = GetSubKeyValue(c_TempWatchDriveSubKey)
                                    If Not strWatchPath = "" Then   '一時ドライブ設定済み

                                        If InStr(strFilePath, strWatchPath, CompareMethod.Binary) > 0 Then
                                            FileInRegFSW = True
                                            Exit Function
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch exc As Exception
        End Try

    End Function

    ''' <summary>
    ''' Prefers the key file that GetAutoCryptKeyFile returns for this file and falls back to
    ''' strDefaultKey when that is "". An exception shows the message and returns "".
    ''' </summary>
    Private Function GetProperKeyFile(ByVal strFileName As String) As String
        Try
            Dim strKeyFileSearchResult As String
            strKeyFileSearchResult = GetAutoCryptKeyFile(strFileName)
            If Not strKeyFileSearchResult = "" Then
                Return strKeyFileSearchResult
            Else
                Return strDefaultKey
            End If
        Catch exc As Exception
            MsgBox(exc.Message, MsgBoxStyle.Critical, "適切な鍵取得エラー")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Keys and passwords are parallel comma-separated lists. The password at the index of the
    ''' first equal key is returned. A password list shorter than the key list makes indexing throw,
    ''' which shows the message and returns "".
    ''' </summary>
    Private Function GetProperPassword(ByVal strKey As String) As String

        Try
            Dim strKeyDatas() As String
            Dim strPswdDatas() As String
            Dim intKeyCount As Integer
            Dim intNo As Integer

            ' Split of an empty string gives one empty element, so with no key data an empty
            ' strKey still matches index 0 and returns strPswdDatas(0).
            strKeyDatas = Split(strKeyFileData, ",")

            strPswdDatas = Split(strPasswordData, ",")

            intKeyCount = strKeyDatas.Length()

            For intNo = 0 To intKeyCount - 1
                If strKey = strKeyDatas(intNo) Then
                    Return strPswdDatas(intNo)
                End If
            Next

            Return ""

        Catch exc As Exception
            MsgBox(exc.Message, MsgBoxStyle.Critical, "鍵パスワード検出エラー")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' The return value is set to True before the copy, so only an exception from File.Copy
    ''' (missing source, locked or read-only target, bad path) turns it into False. Overwrite is
    ''' allowed, so an existing target is replaced.
    ''' </summary>
    Private Function FileOverwright(ByVal strSourceFilePath As String, ByVal strTargetFilePath As String) As Boolean
        Try
            FileOverwright = True
            System.IO.File.Copy(strSourceFilePath, strTargetFilePath, True)
        Catch exc As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Moves the temporary output of a run into place. The direction comes from strSourcePath's
    ''' extension: without c_DefaultExtension the source is plain and is being encrypted; with it,
    ''' the source is being decrypted. Returns False when strTempPath is missing, GetFilePathSuffix
    ''' returns "", a copy fails, or anything throws; the temp file is deleted only on paths that
    ''' reach the end.
    ''' </summary>
    Private Function SwapFiles(ByVal strSourcePath As String, ByVal strTempPath As String, ByVal blnHoldSource As Boolean, UseFileAccessWait As Boolean) As Boolean
        Dim blnSuccess As Boolean = True
        Try
            Dim strTargetPath As String
            Dim strTransposedFilePath As String

            If Not System.IO.File.Exists(strTempPath) Then
                Return False
            End If

            ' Blocks until no other handle is open on the source, so the source is not overwritten
            ' or deleted while another program still holds it.
            If UseFileAccessWait Then
                WaitForExclusiveAccess(strSourcePath)
            End If

            If Not System.IO.Path.GetExtension(strSourcePath) = c_DefaultExtension Then    '暗号化する時
                ' Default encrypted name: for "C:\d\a.txt" the target is "C:\d\a.txt" followed by
                ' c_DefaultExtension.
                strTargetPath = strSourcePath + c_DefaultExtension
                strTransposedFilePath = GetFilePathTranspose(strSourcePath)

                ' An existing encrypted file is kept only when blnAutoEncReName is set; otherwise
                ' it is overwritten. A non-empty transposed path for this source is reused, so
                ' each later run writes to that same renamed target instead of making a new
                ' suffixed name.
                If System.IO.File.Exists(strTargetPath) = True AndAlso blnAutoEncReName = True Then
                    If Not strTransposedFilePath = "" Then
                        strTargetPath = strTransposedFilePath
                    Else
                        strTargetPath = GetFilePathSuffix(strTargetPath)
                        If strTargetPath = "" Then
                            Return False
                        End If
                        ' Records the new name keyed by the source path; CryptDeleteProc deletes
                        ' this entry once it removes the plain file.
                        SaveSetting("AutoCrypto", c_TransposeQueueSubKey, strSourcePath, strTargetPath)
                    End If
                End If

                If FileOverwright(strTempPath, strTargetPath) Then
                    If blnHoldSource Then
                    Else
                        ' Before deletion the plain source is overwritten with the encrypted temp
                        ' content, so the plain file's content is replaced with ciphertext before
                        ' it is removed.
                        If FileOverwright(strTempPath, strSourcePath) Then
                            If System.IO.File.Exists(strSourcePath) Then
                                System.IO.File.Delete(strSourcePath)
                            End If
                        Else
                            ' A failed overwrite queues the source under c_EncryptQueueSubKey with
                            ' its last write time as text; EscapeCrypt skips any file in that
                            ' queue.
                            SaveSetting("AutoCrypto", c_EncryptQueueSubKey, strSourcePath, CStr(System.IO.File.GetLastWriteTime(strSourcePath)))
                            blnSuccess = False
                        End If
                    End If
                Else
                    SaveSetting("AutoCrypto", c_EncryptQueueSubKey, strSourcePath, CStr(System.IO.File.GetLastWriteTime(strSourcePath)))
                    blnSuccess = False
                End If
            Else    '復号化する時
                ' The plain target is the form field strPlaneFilePath, not derived from
                ' strSourcePath, so it must be set for this file before the call.
                strTargetPath = strPlaneFilePath
                If System.IO.File.Exists(strTargetPath) = True AndAlso blnAutoDecReName = True Then
                    strTargetPath = GetFilePathSuffix(strTargetPath)
                    If strTargetPath = "" Then
                        Return False
                    End If

                    ' While blnPause is True the suffixed path is still used as the target, but
                    ' the decrypted-file record and strPlaneFilePath keep the old name.
                    If blnPause Then
                    Else
                        ' Moves the record from the old plain name to the new one: the old entry
                        ' is deleted, strPlaneFilePath becomes the suffixed path, and the new
                        ' entry stores as text a time 30 days after now, e.g. a run at noon stores
                        ' noon thirty days later.
                        If Not (GetSetting("AutoCrypto", c_DecryptFilesSubKey, strPlaneFilePath, "") = "") Then
                            DeleteSetting("AutoCrypto", c_DecryptFilesSubKey, strPlaneFilePath)
                        End If
                        strPlaneFilePath = strTargetPath
                        Dim dtmExpiry As Date = Now.AddDays(30)
                        SaveSetting("AutoCrypto", c_DecryptFilesSubKey, strPlaneFilePath, CStr(dtmExpiry))
                    End If
                End If

                If FileOverwright(strTempPath, strTargetPath) Then
                    ' After the plain file is written, the encrypted source is copied over the
                    ' temp file, so the final delete removes a copy of ciphertext rather than the
                    ' decrypted content.
                    System.IO.File.Copy(strSourcePath, strTempPath, True)
                    If blnHoldSource Then
                    Else
                        If System.IO.File.Exists(strSourcePath) Then
                            System.IO.File.Delete(strSourcePath)
                        End If
                    End If
                Else
                    blnSuccess = False
                End If
            End If

            ' Reached on every path that does not return early, including failed copies; the early
            ' returns leave the temp file in place.
            If System.IO.File.Exists(strTempPath) = True Then
                System.IO.File.Delete(strTempPath)
            End If

            Return blnSuccess

        Catch exc As Exception
            ' An exception skips the temp cleanup above, so strTempPath can remain on disk.
            MsgBox(exc.Message, MsgBoxStyle.Critical, "暗号化/復号化_最終処理エラー")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the plaintext file was deleted. Returns False when the plaintext was
    ''' already gone, when the overwrite failed, or on any exception.
    ''' </summary>
    Private Function CryptDeleteProc(ByVal strFilePath As String, UseFileAccessWait As Boolean) As Boolean

        Try
            Dim strTransposedFilePath As String
            Dim strCryptedFilePath As String

            ' Same naming rule as SwapFiles: a non-empty transposed path wins over path +
            ' c_DefaultExtension.
            strTransposedFilePath = GetFilePathTranspose(strFilePath)
            If Not strTransposedFilePath = "" Then
                strCryptedFilePath = strTransposedFilePath
            Else
                strCryptedFilePath = strFilePath + c_DefaultExtension
            End If

            If System.IO.File.Exists(strCryptedFilePath) = True Then    '暗号化ファイル存在時
                If UseFileAccessWait Then
                    WaitForExclusiveAccess(strFilePath)
                End If
                ' The plain file is overwritten with the encrypted file's content before it is
                ' deleted; if that copy fails the plain file is left as it was and False is
                ' returned at once.
                If FileOverwright(strCryptedFilePath, strFilePath) Then
                    If System.IO.Path.GetExtension(strFilePath) = strIchitaroExtension Then
                        DeleteIchitaroBackUpFile(strFilePath, strCryptedFilePath)
                    End If
                    CryptDeleteProc = True
                Else
                    CryptDeleteProc = False
                    Exit Function
                End If
            End If

            ' Also reached when no encrypted file exists; the plain file is then deleted without
            ' an overwrite and True is returned.
            If System.IO.File.Exists(strFilePath) = True Then
                System.IO.File.Delete(strFilePath)
                ' The transposed-name entry is removed only together with the plain file, ending
                ' the mapping that SwapFiles recorded.
                If Not strTransposedFilePath = "" Then
                    DeleteSetting("AutoCrypto", c_TransposeQueueSubKey, strFilePath)
                End If
                Return True   '平文・暗号化両ファイル削除
            Else
                Return False  '平文ファイルなし(復号化後に発生)
            End If

        Catch exc As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Loops until the file opens for writing with FileShare.None, which succeeds only when no
    ''' other handle is open on it. A file held open elsewhere retries every 300 ms with no timeout,
    ''' blocking the calling thread; a failure that waiting cannot end, such as a denied access or a
    ''' missing folder, is thrown to the caller. FileMode.Append creates the file when it is absent.
    ''' </summary>
    Private Sub WaitForExclusiveAccess(fullPath As String)
        While True
            Try
                ' Closing at once releases the lock before the caller proceeds, so another process
                ' can still open the file between this check and the caller's next step.
                Dim stream As New FileStream(fullPath, FileMode.Append, FileAccess.Write, FileShare.None)
                stream.Close()
            Catch exc As IOException When Not TypeOf exc Is DirectoryNotFoundException
                Thread.Sleep(300)
                Continue While
            End Try
            Exit While
        End While       '処理中フォルダに到達するファイル（書込み中ファイル）を除外

    End Sub

    ''' <summary>
    ''' Returns True when the file must be skipped and False when it should be encrypted. Skipped:
    ''' an empty or missing path, names beginning "~$", names with no extension, .ldb, .tmp, .db and
    ''' ".$" extensions, files IsCryptableFile rejects, and files already queued under
    ''' c_EncryptQueueSubKey. An exception leaves the default False, so the file is not skipped.
    ''' </summary>
    Private Function EscapeCrypt(ByVal strOriginalFile As String) As Boolean

        Try
            Dim strFileName As String
            Dim strExtension As String

            If Not strOriginalFile = "" Then
                If System.IO.File.Exists(strOriginalFile) = False Then  '相手を失ったファイルは排除
                    Return True
                End If
            Else
                Return True
            End If

            ' Paths on drive A: call WaitSeconds(5) before the remaining checks run.
            If Mid(strOriginalFile, 1, 3) = "A:\" Then
                WaitSeconds(5)
            End If

            strFileName = GetFileNameByFullPath(strOriginalFile)
            strExtension = System.IO.Path.GetExtension(strOriginalFile)

            If Mid(strFileName, 1, 2) = "~$" Then     'Officeキャンセル用フォルダ除外
                Return True
            End If

            ' Path.GetExtension returns "" for a name with no dot or one ending in a dot, so such
            ' files and extensionless folders are skipped.
            If strExtension = "" Then   '拡張子のないフォルダを除外
                Return True
            End If
            If strExtension = ".ldb" Then       'ロックファイル除去
                Return True
            End If
            If strExtension = ".tmp" Then       'テンポラリ除去
                Return True
            End If
            If strExtension = ".db" Then       'Thumbs.db除去
                Return True
            End If
            ' Catches any extension whose first two characters are ".$", e.g. "report.$ab" gives
            ' ".$ab".
            If Mid(strExtension, 1, 2) = ".$" Then  'MS関連除去
                Return True
            End If

            If Not IsCryptableFile(strOriginalFile) Then '暗号化対象外ファイル除外
                Return True
            End If

            ' A file whose earlier encryption failed stays skipped for as long as its queue entry
            ' exists.
            If Not GetSetting("AutoCrypto", c_EncryptQueueSubKey, strOriginalFile, "") = "" Then    '処理中ファイルは暗号化対象外
                Return True
            End If

            Return False

        Catch exc As Exception
        End Try

    End Function

    Private Function ExistEncryptedFile(ByVal strOriginalFile As String) As Boolean
        ' Checks only the default encrypted name; a path from GetFilePathTranspose is not looked
        ' at here.
        If System.IO.File.Exists(strOriginalFile + c_DefaultExtension) Then
            Return True
        End If
        Return False
    End Function

    Private Function ExistDecryptedFile(ByVal strOriginalFile As String) As Boolean
        ' Drops the last four characters, e.g. "a.txt.abc" gives "a.txt", so it fits an extension
        ' of a dot plus three characters. A path shorter than four characters gives Mid a negative
        ' length, which throws, and nothing here catches it.
        If System.IO.File.Exists(Mid(strOriginalFile, 1, Len(strOriginalFile) - 4)) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Decides whether the source stays after a run. Encrypting: automatic key selection never
    ''' holds; otherwise the key-file or password setting for encryption decides. Decrypting:
    ''' blnHoldSourceDec holds in every case, even with automatic key selection; otherwise the same
    ''' key-file or password split applies with the decryption settings.
    ''' </summary>
    Private Function MustHoldSource(ByVal blnEncrypting As Boolean, ByVal blnAutoKeySelect As Boolean) As Boolean
        If blnEncrypting Then
            If blnAutoKeySelect Then
                Return False
            End If
            If blnUseKeyFile Then
                Return blnHoldSourceTempEnc
            Else
                Return blnHoldSourcePswdEnc
            End If
        Else
            If blnHoldSourceDec Then
                Return True
            End If
            If blnAutoKeySelect Then
                Return False
            End If
            If blnUseKeyFile Then
                Return blnHoldSourceTempDec
            Else
                Return blnHoldSourcePswdDec
            End If
        End If
    End Function

    Private Sub btnWatchFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWatchFolder.Click
        ' Changing is blocked only when started in mode 0 while the temporary watch instance flag
        ' is "1". And does not short-circuit, so the registry value is read in every mode.
        If intStartMode = 0 And GetSubKeyValue(c_TempWatchInstanceSubKey) = "1" Then
            MsgBox("別途監視中なので変更出来ません")
        Else
            With fdlgWatchFolder
                ' fdlgWatchFolder is shared with the drive button, so when no folder is set the
                ' dialog opens at whatever path was chosen last.
                If Not strWatchFolder = "" Then .SelectedPath = strWatchFolder
                .Description = "監視フォルダを指定してください。" + vbCrLf + "監視フォルダ内で変更・保存されたファイルは自動的に暗号化されます。"
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ' Passing True makes WatchFolderCheck word its refusal as "cannot be watched";
                    ' a refused path leaves every setting unchanged.
                    If Not WatchFolderCheck(.SelectedPath, True) Then
                        Exit Sub
                    End If

                    ' IsDupeString flags either path containing the other: folder "D:\data\docs"
                    ' against drive "D:\" conflicts because "D:\" occurs in it. An empty drive or
                    ' decrypt folder never conflicts.
                    If IsDupeString(.SelectedPath, strWatchDrive) Then
                        MsgBox("選択した'" + .SelectedPath + "'は" + vbCrLf + "監視ドライブ'" + strWatchDrive + "'と競合しています")
                    Else
                        If IsDupeString(.SelectedPath, strDecryptFolder) Then
                            MsgBox("選択した'" + .SelectedPath + "'は" + vbCrLf + "復号化フォルダ'" + strDecryptFolder + "'と競合しています")
                        Else
                            ' Only the field, the text box and blnConfigChanged change here; this
                            ' handler saves nothing.
                            strWatchFolder = .SelectedPath
                            tbxWatchFolder.Text = strWatchFolder
                            blnConfigChanged = True
                            MsgBox("監視フォルダを変更しました。" + vbNewLine + vbNewLine + "ご注意：他のパソコンがAutoCryptoで監視しているフォルダを競合監視しないで下さい。")
                        End If
                    End If
                End If
            End With
        End If
    End Sub

    Private Sub btnWatchDrive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWatchDrive.Click
        If intStartMode = 0 And GetSubKeyValue(c_TempWatchInstanceSubKey) = "1" Then
            MsgBox("別途監視中なので変更出来ません")
        Else
            ' Mirrors btnWatchFolder_Click with the roles swapped: the new drive is checked
            ' against the watch folder and the decrypt folder.
            With fdlgWatchFolder
                If Not strWatchDrive = "" Then .SelectedPath = strWatchDrive
                .Description = "監視ドライブを指定してください。" + vbCrLf + "監視ドライブ内で変更・保存されたファイルは自動的に暗号化されます。"
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    If Not WatchFolderCheck(.SelectedPath, True) Then
                        Exit Sub
                    End If
                    If IsDupeString(.SelectedPath, strWatchFolder) Then
                        MsgBox("選択した'" + .SelectedPath + "'は" + vbCrLf + "監視フォルダ'" + strWatchFolder + "'と競合しています")
                    Else
                        If IsDupeString(.SelectedPath, strDecryptFolder) Then
                            MsgBox("選択した'" + .SelectedPath + "'は" + vbCrLf + "復号化フォルダ'" + strDecryptFolder + "'と競合しています")
                        Else
                            strWatchDrive = .SelectedPath
                            tbxWatchDrive.Text = strWatchDrive
                            blnConfigChanged = True
                            MsgBox("監視ドライブを変更しました。" + vbNewLine + vbNewLine + "ご注意：他のパソコンがAutoCryptoで監視しているフォルダを競合監視しないで下さい。")
                        End If
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' True when the shorter string occurs anywhere in the longer, case-sensitively; on equal
    ''' lengths that means the two are equal. An empty strStringCompare gives False, but an empty
    ''' strString with a non-empty compare gives True, since InStr finds an empty string at position
    ''' 1. Exceptions leave False.
    ''' </summary>
    Private Function IsDupeString(ByVal strString As String, ByVal strStringCompare As String) As Boolean
        Try
            If strStringCompare = "" Then
                Return False
            End If
            Dim strLonger As String
            Dim strShorter As String

            If Len(strString) < Len(strStringCompare) Then
                strShorter = strString
                strLonger = strStringCompare
            Else
                strShorter = strStringCompare
                strLonger = strString
            End If

            If InStr(strLonger, strShorter, CompareMethod.Binary) > 0 Then
                Return True
            Else
                Return False
            End If

        Catch exc As Exception
        End Try

    End Function

    ''' <summary>
    ''' Like IsDupeString but anchored at the start: the shorter string must be a prefix of the
    ''' longer. "C:\data" against "C:\data\sub" gives True; the test is on characters, so "C:\data"
    ''' is also a prefix of "C:\database".
    ''' </summary>
    Private Function IsDupeStringFromLeft(ByVal strString As String, ByVal strStringCompare As String) As Boolean
        Try
            If strStringCompare = "" Then
                Return False
            End If
            Dim strLonger As String
            Dim strShorter As String
            Dim intShorterLen As Integer

            If Len(strString) < Len(strStringCompare) Then
                strShorter = strString
                intShorterLen = Len(strString)
                strLonger = strStringCompare
            Else
                strShorter = strStringCompare
                intShorterLen = Len(strStringCompare)
                strLonger = strString
            End If

            ' Mid with a length of zero returns "", so an empty strString is a prefix of anything
            ' and gives True.
            If Mid(strLonger, 1, intShorterLen) = strShorter Then
                Return True
            Else
                Return False
            End If

        Catch exc As Exception
        End Try

    End Function

    ''' <summary>
    ''' Returns True when the path may be watched. False shows the reason. blnWatchMsg only chooses
    ''' the message wording. An exception returns False with no message.
    ''' </summary>
    Private Function WatchFolderCheck(ByVal strPath As String, ByVal blnWatchMsg As Boolean) As Boolean
        Try
            Dim strMesBefore As String
            Dim blnWatchAllow As Boolean

            Dim strProgFiles As String
            Dim strSystem As String
            Dim strWindows As String
            Dim strPrivateDocuments As String

            Dim strDiskRoot As String

            strProgFiles = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)

            strSystem = System.Environment.GetFolderPath(Environment.SpecialFolder.System)
            ' Drops the last segment of the system folder, e.g. "C:\Windows\System32" gives
            ' "C:\Windows". A special folder this OS does not have ("") is not checked.
            If strSystem <> "" Then strWindows = Mid(strSystem, 1, InStrRev(strSystem, System.IO.Path.DirectorySeparatorChar) - 1)

            ' Only the exact string "C:\" is refused as a whole drive; other drive roots, and "C:"
            ' without a backslash, pass this test.
            strDiskRoot = "C:\"

            If strPath = strDiskRoot Then
                strMesBefore = "Cドライブ全体"
                blnWatchAllow = False
            ElseIf strProgFiles <> "" AndAlso IsDupeString(strProgFiles, strPath) Then
                strMesBefore = strProgFiles
                blnWatchAllow = False
            ElseIf Mid(strPath, 1, 2) = System.IO.Path.DirectorySeparatorChar & System.IO.Path.DirectorySeparatorChar Then
                strMesBefore = "ネットワークコンピュータ"
                blnWatchAllow = False
            ElseIf strWindows <> "" AndAlso IsDupeString(strWindows, strPath) Then

                Dim strDesktop As String

                strPrivateDocuments = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                strDesktop = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)

                strDesktop = Mid(strDesktop, 1, InStrRev(strDesktop, System.IO.Path.DirectorySeparatorChar) - 1)
                strDesktop = Mid(strDesktop, 1, InStrRev(strDesktop, System.IO.Path.DirectorySeparatorChar) - 1)

                If InStr(strPath, strPrivateDocuments, CompareMethod.Binary) > 0 Then
                    blnWatchAllow = True
                ElseIf InStr(strPath, strDesktop, CompareMethod.Binary) > 0 Then
                    blnWatchAllow = True
                Else
                    strMesBefore = strWindows
                    blnWatchAllow = False
                End If

            ElseIf InStr(strConfigFolder, strPath, CompareMethod.Binary) > 0 Then
                strMesBefore = "設定を保存するフォルダ"
                blnWatchAllow = False
            ElseIf InStr(strUserFolder, strPath, CompareMethod.Binary) > 0 Then
                strMesBefore = "作業フォルダ"
                blnWatchAllow = False
            Else
                blnWatchAllow = True
            End If

            ' Every refusing branch sets strMesBefore, so the message names the folder or reason
            ' followed by the wording blnWatchMsg selects.
            If blnWatchAllow = False Then
                If blnWatchMsg Then
                    strMesBefore = strMesBefore & "を監視することはできません"
                Else
                    strMesBefore = strMesBefore & "内のファイルを処理することはできません"
                End If
                MsgBox(strMesBefore, MsgBoxStyle.OkOnly, Me.Text)
            End If
            Return blnWatchAllow

        Catch exc As Exception
        End Try

    End Function

    ''' <summary>
    ''' Returns True when a file may be encrypted; False shows the reason through ShowUncryptMsgBox,
    ''' and an exception returns False with no message. Unlike WatchFolderCheck the tests are
    ''' one-directional, since the file's path must contain the protected folder, and no UNC or
    ''' settings-folder test is made.
    ''' </summary>
    Private Function EncryptFilePathCheck(ByVal strFullPath As String) As Boolean

        Try
            Dim strMesReason As String = ""
            Dim blnEncAllow As Boolean

            Dim strProgFiles As String
            Dim strSystem As String
            Dim strWindows As String
            Dim strPrivateDocuments As String

            Dim strDiskRoot As String

            strProgFiles = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)

            strSystem = System.Environment.GetFolderPath(Environment.SpecialFolder.System)
            If strSystem <> "" Then strWindows = Mid(strSystem, 1, InStrRev(strSystem, System.IO.Path.DirectorySeparatorChar) - 1)

            strDiskRoot = "C:\"

            If strProgFiles <> "" AndAlso InStr(strFullPath, strProgFiles, CompareMethod.Binary) > 0 Then
                strMesReason = "「プログラムファイル」フォルダにあるファイルは暗号化できません"
                blnEncAllow = False
            ElseIf strFullPath = strSystem Then
                strMesReason = "「システム」フォルダにあるファイルは暗号化できません"
                blnEncAllow = False
            ElseIf strWindows <> "" AndAlso InStr(strFullPath, strWindows, CompareMethod.Binary) > 0 Then
                Dim strDesktop As String

                strPrivateDocuments = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                strDesktop = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)

                ' Same two-level trim of the Desktop path as in WatchFolderCheck.
                strDesktop = Mid(strDesktop, 1, InStrRev(strDesktop, System.IO.Path.DirectorySeparatorChar) - 1)
                strDesktop = Mid(strDesktop, 1, InStrRev(strDesktop, System.IO.Path.DirectorySeparatorChar) - 1)

                If InStr(strFullPath, strPrivateDocuments, CompareMethod.Binary) > 0 Then
                    blnEncAllow = True
                ElseIf InStr(strFullPath, strDesktop, CompareMethod.Binary) > 0 Then
                    blnEncAllow = True
                Else
                    strMesReason = "「Windows」フォルダにあるファイルは暗号化できません"
                    blnEncAllow = False
                End If
            ElseIf System.IO.Path.GetDirectoryName(strFullPath) = strDiskRoot Then
                strMesReason = "ルートディレクトリにあるファイルは暗号化できません"
                blnEncAllow = False
            Else
                blnEncAllow = True
            End If

            If Not blnEncAllow Then
                If Not strMesReason = "" Then
                    ShowUncryptMsgBox(strMesReason)
                End If
            End If
            Return blnEncAllow

        Catch exc As Exception
        End Try

    End Function

End Class
