' Decrypts an encrypted file into a plain working copy, opens that copy with its associated
' program, and re-encrypts and removes the copy once the program has exited. DecryptOpen is the
' entry point: it sets the form fields strPlaneFilePath and strEncryptedSourcePath and then calls
' StartProcess, which may block in WaitForExit; TerminateProcess then uses the same fields to
' encrypt a changed copy and delete it. State is kept in VB registry settings under several
' subkeys. EncryptFiles holds the encrypted source's write time, EncryptQueue and ProcessFiles
' hold the plain copy's write time, TransposeQueue maps the plain path to
' strFilePathForDecryptOpen, and DecryptFiles holds the time the close handling ran.
' WatchDecryptFiles separately works through the pending decrypt queue.
Imports System.Diagnostics
Imports System.Threading
Imports System.Security.Permissions
Imports System.IO
Imports System.Text
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works through the decrypt queue with the drive-watch timer switched off, so a timer tick
    ''' cannot start a second pass over the same entries. The timer is switched back on in both the
    ''' normal and the exception path. An entry that is not auto-decryptable but whose file still
    ''' exists stays queued.
    ''' </summary>
    Private Sub WatchDecryptFiles()
        Try
            tmrDriveWatch.Enabled = False
            ' GetAllSettings returns a two-column array of name and value, or Nothing when the
            ' subkey has no entries; column 0 is the full path used as the key.
            Dim aryDecryptQueue(,) As String = GetAllSettings("AutoCrypto", c_DecryptQueueSubKey)
            If Not aryDecryptQueue Is Nothing Then
                For intCnt As Integer = 0 To UBound(aryDecryptQueue, 1)
                    Dim strTmpFullPath As String = aryDecryptQueue(intCnt, 0)
                    If IsAutoDecryptableFile(strTmpFullPath) Then
                        If File.Exists(strTmpFullPath) Then
                            ' A result of 0 means success, the same code DecryptFile treats as
                            ' success; on any other code the entry stays and is tried again on the
                            ' next pass.
                            If DecryptProcNoMsg(strTmpFullPath, False, False) = 0 Then
                                DeleteSetting("AutoCrypto", c_DecryptQueueSubKey, strTmpFullPath)
                            End If
                        Else
                            DeleteSetting("AutoCrypto", c_DecryptQueueSubKey, strTmpFullPath)
                        End If
                    Else
                        If Not File.Exists(strTmpFullPath) Then
                            DeleteSetting("AutoCrypto", c_DecryptQueueSubKey, strTmpFullPath)
                        End If
                    End If
                Next
            End If
            tmrDriveWatch.Enabled = True
        Catch ex As Exception
            tmrDriveWatch.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Turns DecryptProc's integer status into a Boolean in which only 0 counts as success. A
    ''' status of 1 gets one further attempt through RetryDecrypt when blnRetry is set. Exceptions
    ''' are shown in a message box and give False.
    ''' </summary>
    Public Function DecryptFile(ByVal strFilePath As String, ByVal blnHoldSource As Boolean) As Boolean
        Dim intResult As Integer = 1
        Try
            intResult = DecryptProc(strFilePath, blnHoldSource, True)

            If intResult = 1 AndAlso blnRetry AndAlso RetryDecrypt(strFilePath, blnHoldSource) Then
                intResult = 0
            End If

            If intResult = 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ファイル復号化エラー")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Has two paths. When a TransposeQueue entry with this encrypted path as its value points to a
    ''' plain copy that still exists, that copy is reused without decrypting again. Otherwise the
    ''' file is decrypted with the source kept. In the trial-expired case the result is True even
    ''' though nothing is launched.
    ''' </summary>
    Public Function DecryptOpen(ByVal strFilePath As String) As Boolean
        Dim blnResult As Boolean = False
        Try
            If strFilePath <> "" Then
                ' Refuses to reopen while the previous close of the same file is still inside the
                ' short window checked by IsTerminatedDecryptFile.
                If IsTerminatedDecryptFile(strFilePath) = False Then Return False

                Dim strTranspositFilePath As String = GetTransposeQueueNameByValue(strFilePath)
                If strTranspositFilePath <> "" AndAlso File.Exists(strTranspositFilePath) Then

                    ' Both fields must be set before StartProcess, because StartProcess,
                    ' TerminateProcess and ReNameByEncryptedSource read them rather than taking
                    ' parameters.
                    strPlaneFilePath = strTranspositFilePath
                    strEncryptedSourcePath = strFilePath

                    Dim dateLastUpdated As Date = File.GetLastWriteTime(strEncryptedSourcePath)
                    ' The source's write time is stored as text so that ReNameByEncryptedSource
                    ' can later compare it with the current write time and detect that the
                    ' encrypted source changed while the copy was open.
                    SaveSetting("AutoCrypto", c_EncryptFilesSubKey, strEncryptedSourcePath, CStr(dateLastUpdated))

                    StartProcess()
                    Return True
                Else
                    If DecryptFile(strFilePath, True) = True Then
                        '=== 試用期間後の処理 ===
                        If blnAllowAllFunction = False Then
                            ' With blnAllowAllFunction False the decrypted copy is left in place,
                            ' visible and untracked: it is not hidden, no setting is written and
                            ' no program is started.
                            MsgBox("試用期間が過ぎたので復号化のみ実行します")
                            Return True
                        End If

                        ' Relies on strPlaneFilePath already holding the decrypted copy's path
                        ' when DecryptFile returns, since it is not assigned in this method.
                        Dim strExtension As String = Path.GetExtension(strPlaneFilePath)
                        If ShouldBeNormalFile(strExtension) = False Then
                            ' SetAttr replaces the whole attribute set, so the copy becomes hidden
                            ' only. Copies whose extension equals strIchitaroExtension are left as
                            ' they are.
                            SetAttr(strPlaneFilePath, FileAttribute.Hidden)
                        End If

                        strEncryptedSourcePath = strFilePath

                        Dim dateLastUpdated As Date = File.GetLastWriteTime(strEncryptedSourcePath)
                        SaveSetting("AutoCrypto", c_EncryptFilesSubKey, strEncryptedSourcePath, CStr(dateLastUpdated))

                        StartProcess()
                        blnResult = True
                    Else
                        blnResult = False
                    End If
                End If
            Else
                MsgBox("開くファイルを取得できません。処理を中止します。")
                blnResult = False
            End If
            Return blnResult
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ファイル起動エラー")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses an exact, case-sensitive comparison, so an extension that differs from
    ''' strIchitaroExtension only in letter case returns False.
    ''' </summary>
    Private Function ShouldBeNormalFile(ByVal strExtension As String) As Boolean
        Try
            If strExtension = strIchitaroExtension Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gives the associated executable's bare name, which is the form Process.GetProcessesByName
    ''' expects; for example a found path ending in "\editor.exe" gives "editor". Returns "" when no
    ''' association is found.
    ''' </summary>
    Private Function GetFileRelatedExeName(ByVal strFileName As String) As String
        Dim stbExecutableName As New StringBuilder(1024)
        Try
            ' FindExecutable returns a value above 32 on success and 32 or less as an error code.
            If FindExecutable(strFileName, Nothing, stbExecutableName) > 32 Then
                Return Path.GetFileNameWithoutExtension(stbExecutableName.ToString)
            End If
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Chooses between two launch paths based on blnSupportOS. When it is False, the prepared
    ''' prsProcess component starts the plain file by name from its folder. When it is True,
    ''' FindExecutable locates the program, which is started with the quoted path. A watched launch
    ''' blocks this thread until the program exits. Every path that does not launch restores the
    ''' Normal attribute and removes the EncryptFiles and DecryptFiles records.
    ''' </summary>
    Private Sub StartProcess()
        Try
            Dim strExtension As String = Path.GetExtension(strPlaneFilePath)
            Dim strPlaneFileDirectry As String
            Dim blnEnableWatchProcess As Boolean
            Dim blnExecuteProcess As Boolean
            Dim dateLastUpdated As Date

            ' In this path a launch only happens when watching is allowed. Otherwise the copy is
            ' left decrypted and the user is told that the same application is already running.
            If blnSupportOS = False Then
                strPlaneFileDirectry = GetFolderNameByFullPath(strPlaneFilePath)
                If IsUnReEncryptFile(strExtension) Then
                    blnEnableWatchProcess = False
                Else
                    If AllowProcessWatch(strExtension) Then
                        blnEnableWatchProcess = True
                    Else
                        blnEnableWatchProcess = False
                    End If
                End If


                If blnEnableWatchProcess Then
                    prsProcess.StartInfo.WorkingDirectory = strPlaneFileDirectry
                    prsProcess.StartInfo.FileName = GetFileNameByFullPath(strPlaneFilePath)
                    prsProcess.Start()

                    dateLastUpdated = File.GetLastWriteTime(strPlaneFilePath)
                    ' Three records are written after the start. ProcessFiles marks a watched
                    ' launch, EncryptQueue keeps the baseline write time that IsUpdatedPlaneFile
                    ' compares against, and TransposeQueue lets DecryptOpen find this copy again
                    ' from its encrypted path.
                    SaveSetting("AutoCrypto", c_ProcessFilesSubKey, strPlaneFilePath, CStr(dateLastUpdated))
                    SaveSetting("AutoCrypto", c_EncryptQueueSubKey, strPlaneFilePath, CStr(dateLastUpdated))
                    SaveSetting("AutoCrypto", c_TransposeQueueSubKey, strPlaneFilePath, strFilePathForDecryptOpen)

                    prsProcess.EnableRaisingEvents = True
                    ' WaitForExit blocks the calling thread until the launched program ends.
                    prsProcess.WaitForExit()
                Else
                    ' Undoes the open without launching anything: the copy is made visible, and
                    ' the records that would mark it as open are removed.
                    SetAttr(strPlaneFilePath, FileAttribute.Normal)

                    DeleteSetting("AutoCrypto", c_EncryptFilesSubKey, strEncryptedSourcePath)
                    DeleteSetting("AutoCrypto", c_DecryptFilesSubKey, strPlaneFilePath)
                    MsgBox("復号化しましたが、同じアプリケーションが起動済なので起動は中止します。", MsgBoxStyle.Information, "監視機能未対応OS")
                End If
                Exit Sub
            End If

            Dim stbExecutableName As New StringBuilder(1024)
            If FindExecutable(strPlaneFilePath, Nothing, stbExecutableName) > 32 Then
                Dim proInfo As New ProcessStartInfo
                '起動プログラム
                Dim strExeNameFull As String = stbExecutableName.ToString
                ' When the associated program's path contains "shimgvw", the file is only
                ' decrypted and left visible and untracked.
                If InStr(strExeNameFull, "shimgvw") > 0 Then

                    SetAttr(strPlaneFilePath, FileAttribute.Normal)

                    DeleteSetting("AutoCrypto", c_EncryptFilesSubKey, strEncryptedSourcePath)
                    DeleteSetting("AutoCrypto", c_DecryptFilesSubKey, strPlaneFilePath)
                    MsgBox("この形式のファイルは復号化のみ実行します")
                    Exit Sub
                End If
                'プロセスを開始できる引数
                proInfo.FileName = strExeNameFull
                ' The path is wrapped in double quotes so that a path with spaces, such as C:\My
                ' Docs\a.txt, reaches the program as one argument.
                proInfo.Arguments = """" & strPlaneFilePath & """"
                proInfo.UseShellExecute = True
                'プロセス起動
                If IsUnReEncryptFile(strExtension) = False Then
                    ' Extensions in UnReEncryptFileList are not launched at all. All other
                    ' extensions are launched and are also watched when AllowProcessWatch agrees.
                    blnExecuteProcess = True
                    If AllowProcessWatch(strExtension) Then
                        blnEnableWatchProcess = True
                    Else
                        blnEnableWatchProcess = False
                    End If
                Else
                    blnExecuteProcess = False
                    blnEnableWatchProcess = False
                End If

                If blnExecuteProcess Then
                    dateLastUpdated = File.GetLastWriteTime(strPlaneFilePath)
                    ' The baseline write time is saved before the program starts, so any save the
                    ' program makes afterwards shows up as a change in IsUpdatedPlaneFile.
                    SaveSetting("AutoCrypto", c_EncryptQueueSubKey, strPlaneFilePath, CStr(dateLastUpdated))
                    SaveSetting("AutoCrypto", c_TransposeQueueSubKey, strPlaneFilePath, strFilePathForDecryptOpen)

                    If blnEnableWatchProcess Then
                        ' ProcessFiles is written only for watched launches; TerminateProcess
                        ' removes it again.
                        SaveSetting("AutoCrypto", c_ProcessFilesSubKey, strPlaneFilePath, CStr(dateLastUpdated))

                        prsProcess = Process.Start(proInfo)
                        prsProcess.EnableRaisingEvents = True
                        prsProcess.WaitForExit()
                    Else
                        ' An unwatched launch is not waited for. The warning about delayed
                        ' encryption appears only when IsFileWatching reports that monitoring is
                        ' off.
                        prsProcess = Process.Start(proInfo)
                        If IsFileWatching() = False Then
                            ShowUncryptMsgBox("このファイルは閉じたときに暗号化されません。" & vbCrLf & _
                                "監視を開始したのちに暗号化の条件がそろった時点で実行します。" & vbCrLf & _
                                "ご注意下さい")
                        End If
                    End If
                Else
                    ' Files on the no-re-encrypt list are left decrypted and visible, with no
                    ' message shown.
                    SetAttr(strPlaneFilePath, FileAttribute.Normal)

                    DeleteSetting("AutoCrypto", c_EncryptFilesSubKey, strEncryptedSourcePath)
                    DeleteSetting("AutoCrypto", c_DecryptFilesSubKey, strPlaneFilePath)
                End If
            Else
                ' FindExecutable reported an error code of 32 or less, so the same cleanup runs
                ' and a launch failure is reported.
                SetAttr(strPlaneFilePath, FileAttribute.Normal)

                DeleteSetting("AutoCrypto", c_EncryptFilesSubKey, strEncryptedSourcePath)
                DeleteSetting("AutoCrypto", c_DecryptFilesSubKey, strPlaneFilePath)
                MsgBox("ファイルの起動に失敗しました。")
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ファイル起動エラー")
        End Try
    End Sub

    ''' <summary>
    ''' ".pdf" is never watched (exact lower-case match). An extension in TerminateExceptionList is
    ''' watched only while no process of its associated program is running yet. As a side effect,
    ''' the looked-up name is stored in the strProcessModule field. Errors give False.
    ''' </summary>
    Private Function AllowProcessWatch(ByVal strExtension As String) As Boolean
        Try
            If strExtension = ".pdf" Then
                Return False
            Else
                If IsTerminateException(strExtension) Then
                    strProcessModule = GetSpecialProcessModule(strExtension)
                    If CountProcessModule(strProcessModule) > 0 Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Matches by substring with InStr, so any extension that appears inside the list text counts.
    ''' An empty extension matches a non-empty list, because InStr returns the start position for an
    ''' empty search string.
    ''' </summary>
    Private Function IsUnReEncryptFile(ByVal strExtension As String) As Boolean
        Try
            If InStr(UnReEncryptFileList, strExtension) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses the same substring match as IsUnReEncryptFile, against TerminateExceptionList.
    ''' </summary>
    Private Function IsTerminateException(ByVal strExtension As String) As Boolean
        Try
            If InStr(TerminateExceptionList, strExtension) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lower-cases first, so ".DOC" gives the same name as ".doc" and ".rtf"; any extension not
    ''' listed gives "". The lower-casing runs outside the Try, so a Nothing argument raises to the
    ''' caller.
    ''' </summary>
    Private Function GetOfficeProcessModule(ByVal strExtension As String) As String
        strExtension = strExtension.ToLower
        Try
            If strExtension = ".ppt" Then
                Return "POWERPNT"
            ElseIf strExtension = ".rtf" Then
                Return "WINWORD"
            ElseIf strExtension = ".doc" Then
                Return "WINWORD"
            ElseIf strExtension = ".xls" Then
                Return "EXCEL"
            ElseIf strExtension = ".mdb" Then
                Return "MSACCESS"
            ElseIf strExtension = ".adp" Then
                Return "MSACCESS"
            Else
                Return ""
            End If
        Catch ex As Exception
            MsgBox(ex.ToString & ex.Message, MsgBoxStyle.Critical, "プロセスモジュール取得エラー")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Looks up the program associated with strPlaneFilePath and returns its name without folder or
    ''' extension, or "" when FindExecutable reports a code of 32 or less.
    ''' </summary>
    Private Function GetSpecialProcessModule(ByVal strExtension As String) As String
        Try
            Dim stbExecutableName As New StringBuilder(1024)
            If FindExecutable(strPlaneFilePath, Nothing, stbExecutableName) > 32 Then
                Return Path.GetFileNameWithoutExtension(stbExecutableName.ToString)
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' UBound + 1 is the array length, and an empty result has UBound -1, so no running process
    ''' gives 0. After an exception the function returns its default of 0.
    ''' </summary>
    Private Function CountProcessModule(ByVal strProcessModule As String) As Integer
        Try
            Dim prsModule As Process() = Process.GetProcessesByName(strProcessModule)
            CountProcessModule = UBound(prsModule) + 1
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "起動プロセスモジュール数取得エラー")
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the encrypted source exists and either has no stored date or its current
    ''' write time differs from the one stored by DecryptOpen. Returns False when no source path is
    ''' set or the source is gone. Returns True on error.
    ''' </summary>
    Private Function ReNameByEncryptedSource() As Boolean
        Try
            Dim strProccesingStatus As String

            If strEncryptedSourcePath <> "" Then
                strProccesingStatus = GetSetting("AutoCrypto", c_EncryptFilesSubKey, strEncryptedSourcePath, "")
                If IsDate(strProccesingStatus) Then
                    If File.Exists(strEncryptedSourcePath) Then
                        ' The Date is converted to text the same way CStr did when it was saved,
                        ' so an untouched source gives an identical string and any later write
                        ' gives a different one.
                        Dim strSourceWriteTime As String = File.GetLastWriteTime(strEncryptedSourcePath)
                        If strProccesingStatus <> strSourceWriteTime Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    If File.Exists(strEncryptedSourcePath) Then
                        Return True
                    Else
                        Return False
                    End If
                End If

            Else
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "最終更新日時によるファイル名変更判定エラー")
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Busy-waits about intFileSize / 10,000,000 seconds; for example, 25,000,000 gives about 2.5
    ''' seconds. CInt rounds the start time to a whole second, so the actual wait can be up to half
    ''' a second longer or shorter.
    ''' </summary>
    Private Sub HoldTimeByFileSize(ByVal intFileSize As Integer)
        Try
            Dim intHoldTime As Integer = 0
            Dim dblStartTime As Double = CInt(DateAndTime.Timer)
            While DateAndTime.Timer - dblStartTime <= intFileSize / 10000000
                ' Timer starts again from 0 at midnight, so the start moves back by a day.
                If DateAndTime.Timer < dblStartTime - 1 Then dblStartTime -= 86400
                intHoldTime += intHoldTime
            End While
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reports no change only when the current write time lies in the range [stored, stored + 2 s).
    ''' The tolerance covers the fraction of a second lost when the time was stored as text. For
    ''' example, stored 10:00:00 and actual 10:00:00.6 counts as unchanged, while 10:00:05 counts as
    ''' updated. No stored value gives True, and an error gives False.
    ''' </summary>
    Private Function IsUpdatedPlaneFile(ByVal strFilePath As String, ByVal intCallCate As Integer) As Boolean
        Try
            Dim strProccesingStatus As String
            Dim dateLastUpdate As Date

            strProccesingStatus = GetSetting("AutoCrypto", c_EncryptQueueSubKey, strFilePath, "")
            If IsDate(strProccesingStatus) Then
                Dim dtmLastWrite As Date = File.GetLastWriteTime(strFilePath)
                dateLastUpdate = strProccesingStatus
                If dateLastUpdate <= dtmLastWrite And dateLastUpdate > dtmLastWrite.AddSeconds(-2) Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return True
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets blnAutoEncReName from ReNameByEncryptedSource before encrypting. The copy is made
    ''' Normal for EncryptProc and hidden again afterwards whether or not encryption succeeded. On
    ''' success the EncryptQueue baseline is refreshed, so the next IsUpdatedPlaneFile sees no
    ''' change. An exception returns the default False.
    ''' </summary>
    Private Function EncryptPlaneFile(ByVal strFullPath As String) As Boolean
        Try
            Dim blnResult As Boolean
            Dim dateLastUpdated As Date
            blnAutoEncReName = ReNameByEncryptedSource()
            SetAttr(strFullPath, FileAttribute.Normal)
            If EncryptProc(strFullPath, True, False) Then
                dateLastUpdated = File.GetLastWriteTime(strFullPath)
                SaveSetting("AutoCrypto", c_EncryptQueueSubKey, strFullPath, CStr(dateLastUpdated))
                blnResult = True
            Else
                blnResult = False
            End If

            SetAttr(strFullPath, FileAttribute.Hidden)
            Return blnResult
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' GetAttr equals Normal only when no other attribute bit is set. Such a file is deleted only
    ''' when blnNormalDelete is True; any other attribute set is reset to Normal and deletion goes
    ''' ahead. On success the EncryptQueue and TransposeQueue entries are removed. An exception
    ''' returns the default False.
    ''' </summary>
    Private Function DeletePlaneFile(ByVal strFilePath As String, ByVal blnNormalDelete As Boolean) As Boolean
        Try
            If GetAttr(strFilePath) = FileAttribute.Normal Then
                If blnNormalDelete = False Then Return False
            Else
                SetAttr(strFilePath, FileAttribute.Normal)
            End If

            ' An empty result means there is no recorded original, so the check for a missing
            ' original is skipped.
            Dim strEncryptedFilePath As String = GetFilePathTranspose(strFilePath)
            If strEncryptedFilePath <> "" Then
                ' If the encrypted original is gone, the plain file is encrypted again under its
                ' own name plus .cry before being removed; when that fails, it is kept.
                If File.Exists(strEncryptedFilePath) = False Then
                    MsgBox("元のファイル " & Path.GetFileName(strEncryptedFilePath) & " が削除されています。" & vbCrLf & _
                           Path.GetFileName(strFilePath) & ".cry という名前で暗号化します。")
                    If EncryptPlaneFile(strFilePath) = False Then Return False
                End If
            End If

            If CryptDeleteProc(strFilePath, False) Then
                ' Each key is checked before it is removed, because DeleteSetting raises an error
                ' for a key that does not exist.
                If GetSetting("AutoCrypto", c_EncryptQueueSubKey, strFilePath, "") <> "" Then
                    DeleteSetting("AutoCrypto", c_EncryptQueueSubKey, strFilePath)
                End If
                If GetSetting("AutoCrypto", c_TransposeQueueSubKey, strFilePath, "") <> "" Then
                    DeleteSetting("AutoCrypto", c_TransposeQueueSubKey, strFilePath)
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Builds the sibling path with the same base name and strIchitaroBackUpExtension; for example,
    ''' C:\d\a.x becomes C:\d\a plus that extension. If that file exists, it is passed to
    ''' FileOverwright together with the encrypted path and then deleted. Errors are ignored.
    ''' </summary>
    Private Sub DeleteIchitaroBackUpFile(ByVal strFilePath As String, ByVal strEnctyptedFilePath As String)
        Try
            Dim strBackUpFilePath As String = Path.GetDirectoryName(strFilePath) & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(strFilePath) & strIchitaroBackUpExtension
            If File.Exists(strBackUpFilePath) Then
                FileOverwright(strEnctyptedFilePath, strBackUpFilePath)
                File.Delete(strBackUpFilePath)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when there is no EncryptQueue date, or when no process of the associated
    ''' program is found in two checks taken one second apart. With blnContinueWatching set, a
    ''' stored time less than 2 seconds old returns False. Errors give True.
    ''' </summary>
    Private Function IsTerminatedModule(ByVal strFilePath As String, ByVal blnContinueWatching As Boolean) As Boolean
        Dim dateLastUpdated As Date
        Dim strProccesingStatus As String
        Dim intModuleCount As Int32
        Dim strProcessModuleName As String

        Try
            strProccesingStatus = GetSetting("AutoCrypto", c_EncryptQueueSubKey, strFilePath, "")
            If IsDate(strProccesingStatus) Then
                dateLastUpdated = strProccesingStatus
            Else
                Return True
            End If

            If blnContinueWatching Then
                If IsDate(dateLastUpdated) And dateLastUpdated > Now.AddSeconds(-2) Then Return False
            End If

            strProcessModuleName = GetFileRelatedExeName(strFilePath)
            intModuleCount = CountProcessModule(strProcessModuleName)

            If intModuleCount > 0 Then Return False

            'ロックされている場合を避けるために1秒待つ
            WaitSeconds(1)

            intModuleCount = CountProcessModule(strProcessModuleName)
            If intModuleCount > 0 Then Return False

            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Finds the plain copy through the TransposeQueue and reads the DecryptFiles time that
    ''' TerminateProcess writes. Opening is refused while that time lies between 2 seconds ago and
    ''' 10 seconds ahead: closed 1 second ago is refused, closed 3 seconds ago is allowed. Errors
    ''' allow the open.
    ''' </summary>
    Private Function IsTerminatedDecryptFile(ByVal strFilePath As String) As Boolean
        Dim dateLastUpdated As Date
        Dim strProccesingStatus As String
        Dim strDecryptedFilePath As String

        Try
            strDecryptedFilePath = GetTransposeQueueNameByValue(strFilePath)

            strProccesingStatus = GetSetting("AutoCrypto", c_DecryptFilesSubKey, strDecryptedFilePath, "")
            If IsDate(strProccesingStatus) Then
                dateLastUpdated = strProccesingStatus
            Else
                Return True
            End If

            If dateLastUpdated > Now.AddSeconds(-2) And dateLastUpdated < Now.AddSeconds(+10) Then
                MsgBox("このファイルは終了処理中です。" & vbCrLf & "少し待ってから再試行して下さい。")
                Return False
            End If
            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Like IsTerminatedModule, but the stored EncryptQueue time must be at least 3 seconds old,
    ''' the two process checks are 2 seconds apart, and errors give False. Because EncryptPlaneFile
    ''' stores the file's own write time there, a copy saved less than 3 seconds earlier is kept.
    ''' </summary>
    Private Function IsExceptionModuleTerminated(ByVal strFilePath As String, ByVal blnContinueWatching As Boolean) As Boolean
        Dim dateLastUpdated As Date
        Dim strProccesingStatus As String
        Dim intModuleCount As Int32
        Dim strProcessModuleName As String
        Try
            strProccesingStatus = GetSetting("AutoCrypto", c_EncryptQueueSubKey, strFilePath, "")
            If IsDate(strProccesingStatus) Then
                dateLastUpdated = strProccesingStatus

                ' The empty Then branch lets a time that is old enough fall through to the process
                ' checks.
                If dateLastUpdated <= Now.AddSeconds(-3) Then
                Else
                    Return False
                End If
            Else
                Return True
            End If

            strProcessModuleName = GetFileRelatedExeName(strFilePath)
            intModuleCount = CountProcessModule(strProcessModuleName)

            If intModuleCount > 0 Then Return False

            'ロックされている場合を避けるために2秒待つ
            WaitSeconds(2)

            intModuleCount = CountProcessModule(strProcessModuleName)
            If intModuleCount > 0 Then Return False

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The order of steps matters. A changed copy is encrypted first, and a failed encryption
    ''' blocks deletion so no edits are lost. Extensions on the exception list also need their
    ''' program gone. After that, the copy is either deleted or the user is warned.
    ''' </summary>
    Private Sub TerminateProcess()
        Dim blnCanDelete As Boolean = True
        Try
            'ファイルが更新されていれば暗号化する
            If IsUpdatedPlaneFile(strPlaneFilePath, 0) Then
                If EncryptPlaneFile(strPlaneFilePath) Then
                Else
                    blnCanDelete = False
                End If
            End If

            If IsTerminateException(Path.GetExtension(strPlaneFilePath)) Then
                'AccessとExcelだけは例外処理。各プロセスごとに判断する。
                If IsExceptionModuleTerminated(strPlaneFilePath, False) = False Then
                    blnCanDelete = False
                End If

            End If

            If blnCanDelete Then

                DeletePlaneFile(strPlaneFilePath, True)
            Else
                If IsFileWatching() = False Then
                    MsgBox("このファイルは監視を開始し条件が整うまで暗号化されません。" & vbCrLf & _
                            "ご注意下さい", MsgBoxStyle.Information, "AutoCrypto")
                End If
            End If

            ' This timestamp is what IsTerminatedDecryptFile checks to refuse a reopen during the
            ' next few seconds.
            SaveSetting("AutoCrypto", c_DecryptFilesSubKey, strPlaneFilePath, CStr(Now))

            If GetSetting("AutoCrypto", c_ProcessFilesSubKey, strPlaneFilePath, "") <> "" Then
                DeleteSetting("AutoCrypto", c_ProcessFilesSubKey, strPlaneFilePath)
            End If
            Me.WindowState = FormWindowState.Normal
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "プロセス終了エラー")
        End Try
    End Sub

End Class
