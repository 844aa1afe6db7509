' Keeps the program's file bookkeeping in the current user's registry and drives the
' authentication options on the settings form. The locked-file list, encrypt queue and open queue
' are each a settings section under the application name "AutoCrypto", read and written with the
' VB Get/Save/DeleteSetting functions. In each section the value name is a file path and the value
' is a timestamp or a flag. The Sweep functions drop stale entries by age, and the Count and
' queue-position functions read what is left. The lower helpers open, create and delete keys under
' Registry.CurrentUser and close each handle they open. Queue routines turn any exception into
' False or 0, while key helpers show a message box instead.
Imports System.IO
Imports Microsoft.Win32

Partial Public Class frmConfig
	Inherits System.Windows.Forms.Form

#Region " RegistrySetting "
	Private Function SweepLockedFiles() As Boolean
		' ロック中ファイルリストに存在しないファイルを削除する
		Dim i As Integer
		Dim AllSettings(,) As String
		Dim strFilePath As String
		Try
			' GetAllSettings returns an n-by-2 array of name and value pairs, or Nothing when the
			' section holds no entries, so a missing section skips the loop.
			AllSettings = GetAllSettings("AutoCrypto", c_LockedFilesSubKey)
			If Not AllSettings Is Nothing Then
				For i = 0 To UBound(AllSettings, 1)
					strFilePath = AllSettings(i, 0)
					' An entry is dropped only when its value is non-empty and the file it names
					' is gone. An entry with an empty value is kept even when its file no longer
					' exists.
					If GetSetting("AutoCrypto", c_LockedFilesSubKey, strFilePath, "") <> "" Then
						If Not File.Exists(strFilePath) Then
							DeleteSetting("AutoCrypto", c_LockedFilesSubKey, strFilePath)
						End If
					End If
				Next
			End If
			Return True
		Catch ex As System.Exception
			Return False
		End Try
	End Function

	Private Function SweepEncryptQueue() As Boolean
		Dim i As Integer
		Dim dteEncryptTime As DateTime
		Dim AllSettings(,) As String
		Dim strFilePath As String
		Dim strEncryptTime As String
		Try
			AllSettings = GetAllSettings("AutoCrypto", c_EncryptQueueSubKey)
			If Not AllSettings Is Nothing Then
				For i = 0 To UBound(AllSettings, 1)
					strFilePath = AllSettings(i, 0)
					' A value that does not parse as a date, including the empty default for a
					' vanished name, removes the entry in the Else branch below.
					strEncryptTime = GetSetting("AutoCrypto", c_EncryptQueueSubKey, strFilePath, "")
					If IsDate(strEncryptTime) Then
						dteEncryptTime = CDate(strEncryptTime)
						' DateDiff by Day counts calendar-day boundaries crossed, not whole
						' 24-hour spans, so an entry qualifies once 11 or more midnights have
						' passed since its timestamp.
						If DateDiff(DateInterval.Day, dteEncryptTime, Now) > 10 Then
							' DropBoxの同期タイムラグを考慮して、書き込み時間が10日以上のリストを削除する
							If File.Exists(strFilePath) Then
								' The whole attribute value is compared, so only a file whose
								' attributes are exactly Hidden is deleted. A file that is Hidden
								' plus Archive, for example, is kept on disk, but its entry is
								' still removed.
								If GetAttr(strFilePath) = FileAttribute.Hidden Then
									File.Delete(strFilePath)
								End If
							End If
							DeleteSetting("AutoCrypto", c_EncryptQueueSubKey, strFilePath)
						End If
					Else
						DeleteSetting("AutoCrypto", c_EncryptQueueSubKey, strFilePath)
					End If
				Next
			End If
			Return True
		Catch ex As System.Exception
			Return False
		End Try
	End Function

	Private Function SweepOpenQueue() As Boolean
		Dim i As Integer
		Dim dteOpenTime As DateTime
		Dim AllSettings(,) As String
		Dim strFilePath As String
		Dim strOpenTime As String
		Try
			AllSettings = GetAllSettings("AutoCrypto", c_OpenQueueSubKey)
			If Not AllSettings Is Nothing Then
				For i = 0 To UBound(AllSettings, 1)
					strFilePath = AllSettings(i, 0)
					strOpenTime = GetSetting("AutoCrypto", c_OpenQueueSubKey, strFilePath, "")
					If IsDate(strOpenTime) Then
						dteOpenTime = CDate(strOpenTime)
						' Open-queue entries live for about 10 seconds. An entry written at
						' 12:00:00 is removed by a sweep at 12:00:11, since the difference of 11
						' is over 10, but not by one at 12:00:10.
						If DateDiff(DateInterval.Second, dteOpenTime, Now) > 10 Then
							' 時間が経過しているリストを削除する
							DeleteSetting("AutoCrypto", c_OpenQueueSubKey, strFilePath)
						End If
					Else
						DeleteSetting("AutoCrypto", c_OpenQueueSubKey, strFilePath)
					End If
				Next
			End If
			Return True
		Catch ex As System.Exception
			Return False
		End Try
	End Function

	''' <summary>
	''' Returns the 1-based position of strFilePath in the open queue after stale entries are swept,
	''' or 0 when it is absent or on any error. With entries A, B and C, asking for B gives 2.
	''' Position follows the order GetAllSettings reports.
	''' </summary>
	Public Function GetOpenQueueOrder(ByVal strFilePath As String) As Integer
		' オープンキューの存在する順番を返す
		Dim i, Index As Integer
		Dim AllSettings(,) As String
		Dim OrderFilePath As String
		Index = 0
		Try
			SweepOpenQueue()
			AllSettings = GetAllSettings("AutoCrypto", c_OpenQueueSubKey)
			If Not AllSettings Is Nothing Then
				For i = 0 To UBound(AllSettings, 1)
					OrderFilePath = AllSettings(i, 0)
					If OrderFilePath = strFilePath Then
						Index = i + 1
						Exit For
					End If
				Next
			End If
			GetOpenQueueOrder = Index
		Catch ex As System.Exception
			GetOpenQueueOrder = 0
		End Try
	End Function
	''' <summary>
	''' Unlike GetOpenQueueOrder, this does not sweep first, so an expired entry can still be at the
	''' top. With no entries, or on an error, the result is never assigned and stays at the default
	''' False.
	''' </summary>
	Public Function IsTopOfOpenQueue(ByVal strFilePath As String) As Boolean
		Try
			Dim AllSettings(,) As String
			Dim TopFilePath As String
			AllSettings = GetAllSettings("AutoCrypto", c_OpenQueueSubKey)
			If Not AllSettings Is Nothing Then
				TopFilePath = AllSettings(0, 0)
				If TopFilePath = strFilePath Then
					IsTopOfOpenQueue = True
				Else
					IsTopOfOpenQueue = False
				End If
			End If
		Catch ex As System.Exception
		End Try
	End Function

	Public Function SaveOpenQueue(ByVal strFilePath As String) As Boolean
		' オープンキューに保存する
		Try
			' Now is stored as the value, and SweepOpenQueue and the order checks read it back as
			' a date. Saving the same path again overwrites its timestamp rather than adding a
			' second entry.
			SaveSetting("AutoCrypto", c_OpenQueueSubKey, strFilePath, Now)
			Return True
		Catch ex As System.Exception
			Return False
		End Try
	End Function

	Public Function DeleteOpenQueue(ByVal strFilePath As String) As Boolean
		' オープンキューから削除する
		Try
			DeleteSetting("AutoCrypto", c_OpenQueueSubKey, strFilePath)
			Return True
		Catch ex As System.Exception
			Return False
		End Try
	End Function

	Public Function CountOpenQueue() As Integer
		' オープンキューの総数をカウントする
		Try
			Dim AllSettings(,) As String
			AllSettings = GetAllSettings("AutoCrypto", c_OpenQueueSubKey)
			If Not AllSettings Is Nothing Then
				' UBound of the first dimension is the last row index, so three entries give 2 + 1
				' = 3. If an exception occurs, the result stays at the default 0.
				CountOpenQueue = UBound(AllSettings, 1) + 1
			Else
				CountOpenQueue = 0
			End If
		Catch ex As System.Exception
		End Try
	End Function

	''' <summary>
	''' All seven sections are deleted inside one Try, so an exception from any call stops the calls
	''' after it.
	''' </summary>
	Private Sub DeleteAllSettingSubKeys()
		' 汚れたサブキーを一掃
		Try
			DeleteSetting("AutoCrypto", c_DecryptFilesSubKey)
			DeleteSetting("AutoCrypto", c_EncryptFilesSubKey)
			DeleteSetting("AutoCrypto", c_EncryptQueueSubKey)
			DeleteSetting("AutoCrypto", c_LockedFilesSubKey)
			DeleteSetting("AutoCrypto", c_OpenQueueSubKey)
			DeleteSetting("AutoCrypto", c_ProcessFilesSubKey)
			DeleteSetting("AutoCrypto", c_TransposeQueueSubKey)
		Catch ex As System.Exception
		End Try
	End Sub

	Public Function CountEncryptQueue() As Integer
		' 暗号化キューの件数を種類に関係なくカウントする
		Dim i, Count As Integer
		Dim dteEncryptTime As DateTime
		Count = 0
		Try
			Dim AllSettings(,) As String
			Dim strFilePath As String
			Dim strEncryptTime As String
			AllSettings = GetAllSettings("AutoCrypto", c_EncryptQueueSubKey)
			If Not AllSettings Is Nothing Then
				For i = 0 To UBound(AllSettings, 1)
					strFilePath = AllSettings(i, 0)
					strEncryptTime = GetSetting("AutoCrypto", c_EncryptQueueSubKey, strFilePath, "")
					If IsDate(strEncryptTime) Then
						dteEncryptTime = CDate(strEncryptTime)
						' Counts only entries older than 2 seconds, meaning a difference of 3 or
						' more. Entries with unparseable timestamps are neither counted nor
						' removed here.
						If DateDiff(DateInterval.Second, dteEncryptTime, Now) > 2 Then
							Count += 1
						End If
					End If
				Next
			End If
			Return Count
		Catch ex As System.Exception
		End Try
	End Function

	Public Function CountSimulEncryptQueue(ByVal strExtension As String) As Integer
		' 暗号化キューに変換元と同じ拡張子を持つものがどれだけあるか数える
		Dim i, Count As Integer
		Dim dteEncryptTime As DateTime
		Count = 0
		Try
			Dim AllSettings(,) As String
			Dim strFilePath As String
			Dim strFileExt As String
			Dim strEncryptTime As String
			AllSettings = GetAllSettings("AutoCrypto", c_EncryptQueueSubKey)
			If Not AllSettings Is Nothing Then
				For i = 0 To UBound(AllSettings, 1)
					strFilePath = AllSettings(i, 0)
					strFileExt = Path.GetExtension(strFilePath)
					If strFileExt = strExtension Then
						strEncryptTime = GetSetting("AutoCrypto", c_EncryptQueueSubKey, strFilePath, "")
						If IsDate(strEncryptTime) Then
							dteEncryptTime = CDate(strEncryptTime)
							' Counts only entries younger than 2 seconds, the opposite window to
							' CountEncryptQueue. An entry exactly 2 seconds old is counted by
							' neither function.
							If DateDiff(DateInterval.Second, dteEncryptTime, Now) < 2 Then
								Count += 1
							End If
						End If
					End If
				Next
			End If
			Return Count
		Catch ex As System.Exception
		End Try
	End Function

	''' <summary>
	''' Same test as CountSimulEncryptQueue, but it stops at the first recent entry with the same
	''' extension and reports only whether one exists. It returns False when there is none or on an
	''' error.
	''' </summary>
	Private Function SimulEncryptQueue(ByVal strExtension As String) As Boolean
		' 暗号化キューに変換元と同じ拡張子を持つものがあるか調べる
		Dim blnFileExist As Boolean = False
		Dim i As Integer
		Dim dteEncryptTime As DateTime
		Try
			Dim AllSettings(,) As String
			Dim strFilePath As String
			Dim strFileExt As String
			Dim strEncryptTime As String
			AllSettings = GetAllSettings("AutoCrypto", c_EncryptQueueSubKey)
			If Not AllSettings Is Nothing Then
				For i = 0 To UBound(AllSettings, 1)
					strFilePath = AllSettings(i, 0)
					strFileExt = Path.GetExtension(strFilePath)
					If strFileExt = strExtension Then
						strEncryptTime = GetSetting("AutoCrypto", c_EncryptQueueSubKey, strFilePath, "")
						If IsDate(strEncryptTime) Then
							dteEncryptTime = CDate(strEncryptTime)
							If DateDiff(DateInterval.Second, dteEncryptTime, Now) < 2 Then
								blnFileExist = True
								Exit For
							End If
						End If
					End If
				Next
			End If
			Return blnFileExist
		Catch ex As System.Exception
		End Try
	End Function

	Private Sub CreateSubKey()
		' サブキー作成
		Try
			If CheckSubKey(c_SubKey) = False Then
				' The key is created under HKEY_CURRENT_USER only when CheckSubKey reports it
				' missing.
				Registry.CurrentUser.CreateSubKey(c_SubKey)
			End If
		Catch ex As System.Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "サブキー作成エラー")
		End Try
	End Sub

	Private Sub CreateFilesSubKey(ByVal strFilesSubKey As String)
		' ファイルサブキー作成
		Try
			If CheckSubKey(strFilesSubKey) = False Then
				Registry.CurrentUser.CreateSubKey(strFilesSubKey)
			End If
		Catch ex As System.Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "ファイルサブキー作成エラー")
		End Try
	End Sub

	Private Sub DeleteSubKey()
		' サブキー削除
		Try
			If CheckSubKey(c_SubKey) Then
				Registry.CurrentUser.DeleteSubKey(c_SubKey)
			End If
		Catch ex As System.Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "サブキー削除エラー")
		End Try
	End Sub

	Private Sub DeleteFilesSubKey(ByVal strFilesSubKey As String)
		' ファイルサブキー削除
		Try
			If CheckSubKey(strFilesSubKey) Then
				Registry.CurrentUser.DeleteSubKey(strFilesSubKey)
			End If
		Catch ex As System.Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "ファイルサブキー削除エラー")
		End Try
	End Sub

	Private Sub DeleteFilesSubKeyValue(ByVal strFilesSubKey As String, ByVal strValueName As String)
		' ファイルサブキー値削除
		Dim SubKey As RegistryKey
		Try
			' The key is opened writable because DeleteValue needs write access. A missing files
			' subkey is skipped without any message.
			SubKey = OpenSubKey(strFilesSubKey, True)
			If Not SubKey Is Nothing Then
				With SubKey
					.DeleteValue(strValueName)
					.Close()
				End With
			End If
		Catch ex As System.Exception
			If Not SubKey Is Nothing Then SubKey.Close()
			MsgBox(ex.Message, MsgBoxStyle.Critical, "ファイルサブキー値削除エラー")
		End Try
	End Sub

	Private Sub ResetSubKeyValue()
		' サブキー値リセット
		Dim SubKey As RegistryKey
		Try
			' Only an existing main key is reset. Path, drive and time entries become empty
			' strings, and the two watch-instance counters become "0".
			SubKey = OpenSubKey(c_SubKey, True)
			If Not SubKey Is Nothing Then
				With SubKey
					.SetValue(c_UserFolderSubKey, "")
					.SetValue(c_ConfigFolderSubKey, "")
					.SetValue(c_KeyRingSubKey, "")
					.SetValue(c_NaviTimeSubKey, "")
					.SetValue(c_MainWatchInstanceSubKey, "0")
					.SetValue(c_TempWatchInstanceSubKey, "0")
					.SetValue(c_MainWatchFolderSubKey, "")
					.SetValue(c_MainWatchDriveSubKey, "")
					.SetValue(c_TempWatchFolderSubKey, "")
					.SetValue(c_TempWatchDriveSubKey, "")
					.Close()
				End With
			End If
		Catch ex As System.Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "サブキーリセットエラー")
		End Try
	End Sub

	Private Function GetSubKeyValue(ByVal strValueName As String) As String
		' サブキー値取得
		Dim SubKey As RegistryKey
		Dim SubKeyValue As String
		Try
			SubKey = OpenSubKey(c_SubKey, False)
			If Not SubKey Is Nothing Then
				With SubKey
					' GetValue returns Nothing for a value name that is not present, so callers
					' can receive Nothing here rather than an empty string.
					SubKeyValue = .GetValue(strValueName)
					.Close()
				End With
			Else
				' A missing main key is created and filled with the reset defaults, so the next
				' read finds every value present. This call itself returns an empty string.
				CreateSubKey()
				ResetSubKeyValue()
				SubKeyValue = ""
			End If
			Return SubKeyValue
		Catch ex As System.Exception
			Return ""
		End Try
	End Function
	Private Function ExistFilesSubKeyName(ByVal strFilesSubKey As String) As Boolean
		' ファイルサブキー検索
		Dim blnExist As Boolean = False
		Dim SubKey As RegistryKey
		Dim strSubKey As String
		Dim strSubKeyNames() As String
		Try
			' The files subkey is looked for by its last name among the child keys of its parent.
			SubKey = OpenSubKey(Mid(strFilesSubKey, 1, InStrRev(strFilesSubKey, "\") - 1), False)
			If Not SubKey Is Nothing Then
				With SubKey
					strSubKeyNames = .GetSubKeyNames
					For Each strSubKey In strSubKeyNames
						If strSubKey = Mid(strFilesSubKey, InStrRev(strFilesSubKey, "\") + 1) Then
							blnExist = True
							Exit For
						End If
					Next
					.Close()
				End With
				Return blnExist
			Else
				Return False
			End If
		Catch ex As System.Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "ファイルサブキー名検索エラー")
		End Try
	End Function
	Private Function GetFilesSubKeyValue(ByVal strFilesSubKey As String, ByVal strValueName As String) As String
		' ファイルサブキー値取得
		Dim SubKey As RegistryKey
		Dim SubKeyValue As String
		Try
			SubKey = OpenSubKey(strFilesSubKey, False)
			If Not SubKey Is Nothing Then
				With SubKey
					SubKeyValue = .GetValue(strValueName)
					.Close()
				End With
			Else
				' A missing files subkey is created, so reading from it also ensures it exists.
				' The caller still gets an empty string this time.
				CreateFilesSubKey(strFilesSubKey)
				SubKeyValue = ""
			End If
			Return SubKeyValue
		Catch ex As System.Exception
			Return ""
		End Try
	End Function

	Private Sub SetSubKeyValue(ByVal strValueName As String, ByVal SubKeyValue As String)
		' サブキー値設定
		Dim SubKey As RegistryKey
		Try
			SubKey = OpenSubKey(c_SubKey, True)
			If Not SubKey Is Nothing Then
				With SubKey
					.SetValue(strValueName, SubKeyValue)
					.Close()
				End With
			End If
		Catch ex As System.Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "サブキー値設定エラー")
		End Try
	End Sub

	Private Sub SetFilesSubKeyValue(ByVal strFilesSubKey As String, ByVal strValueName As String, ByVal SubKeyValue As String)
		' ファイルサブキー値設定
		Dim SubKey As RegistryKey
		Try
			SubKey = OpenSubKey(strFilesSubKey, True)
			' The key is created and then reopened writable, because CreateFilesSubKey does not
			' return a handle.
			If SubKey Is Nothing Then
				CreateFilesSubKey(strFilesSubKey)
				SubKey = OpenSubKey(strFilesSubKey, True)
			End If
			With SubKey
				.SetValue(strValueName, SubKeyValue)
				.Close()
			End With
		Catch ex As System.Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "ファイルサブキー値設定エラー")
		End Try
	End Sub

	Private Function CheckSubKey(ByVal SubKey As String) As Boolean
		' サブキー存在確認
		Dim CheckKey As RegistryKey
		Dim Exist As Boolean
		Try
			' The key is opened read-only only to test that it exists, and it is closed at once so
			' no handle stays open.
			CheckKey = Registry.CurrentUser.OpenSubKey(SubKey, False)
			Exist = (Not CheckKey Is Nothing)
			If Exist Then
				CheckKey.Close()
			End If
			Return Exist
		Catch ex As System.Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "サブキーチェックエラー")
		End Try
	End Function

	''' <summary>
	''' Returns an open RegistryKey that the caller must close, or Nothing when the key is missing.
	''' After the error message box, it also returns Nothing when opening throws.
	''' </summary>
	Private Function OpenSubKey(ByVal SubKey As String, ByVal Writable As Boolean) As RegistryKey
		' サブキーオープン
		Try
			OpenSubKey = Registry.CurrentUser.OpenSubKey(SubKey, Writable)
		Catch ex As System.Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "サブキーオープンエラー")
		End Try
	End Function
#End Region

#Region " 認証コントロール "
	' 復号時認証要求と復号以外の待機認証、監視中の認証省略
	Private Sub SetWatchingOptionUse()
		' 監視中認証省略間隔の使用設定
		Try
			' The options for skipping authentication while watching only matter when encryption
			' or decryption asks for authentication, so they are greyed out when both are off.
			If chkEncryptAutho.Checked = False And chkDecryptAutho.Checked = False Then
				chkRequestNoPassword.Enabled = False
				cbxAuthoTimeSpan.Enabled = False
				lblAuthoTimeSpan.Enabled = False
			Else
				chkRequestNoPassword.Enabled = True
				cbxAuthoTimeSpan.Enabled = True
				lblAuthoTimeSpan.Enabled = True
			End If
		Catch ex As System.Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "監視中オプション使用設定エラー")
		End Try
	End Sub

	Private Sub chkEncryptAutho_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEncryptAutho.CheckedChanged
		Try
			' 暗号化に認証要求
			blnEncryptAutho = chkEncryptAutho.Checked
			' Each option handler sets blnConfigChanged, which marks the settings as modified.
			blnConfigChanged = True
			SetWatchingOptionUse()
		Catch ex As System.Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "暗号化に認証要求チェック変更エラー")
		End Try
	End Sub
	Private Sub chkDecryptAutho_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDecryptAutho.CheckedChanged
		Try
			' 復号に認証要求
			blnDecryptAutho = chkDecryptAutho.Checked
			blnConfigChanged = True
			' Turning decryption authentication off first asks the user to restore it. Setting
			' Checked back to True runs this handler again with the flag True, so that pass skips
			' the prompts and only refreshes the dependent controls.
			If blnDecryptAutho = False Then
				If MsgBox("安全のために「復号化する時は認証する」設定を" & _
				 "強くおすすめします。" & vbCrLf & _
				 "「監視中は認証を省略する」設定を併用すれば認証の手間を軽減しながら安全性を確保できます。" & vbCrLf & vbCrLf & _
				 "「復号化する時は認証する」に戻しますか？", MsgBoxStyle.YesNo, Text) = MsgBoxResult.Yes Then
					chkDecryptAutho.Checked = True
					blnDecryptAutho = True
				Else
					' If retry with another key is on, the user must also agree to turn it off.
					' Declining puts decryption authentication back on, so the two options never
					' end with decryption authentication off while retry stays on.
					If blnRetry Then
						If MsgBox("この設定をオフにすると「復号化できないときは別の鍵で再試行する」もオフになります。" & vbCrLf & vbCrLf & _
						 "この設定をオフにしますか？", MsgBoxStyle.YesNo, Text) = MsgBoxResult.Yes Then
							chkRetry.Checked = False
							blnRetry = chkRetry.Checked
							blnConfigChanged = True
						Else
							chkDecryptAutho.Checked = True
							blnDecryptAutho = True
						End If
					End If
				End If
			End If
			SetWatchingOptionUse()
		Catch ex As System.Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "復号化に認証要求チェック変更エラー")
		End Try
	End Sub
	Private Sub chkRequestNoPassword_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRequestNoPassword.CheckedChanged
		Try
			' 監視中自動暗号化時に認証を省略する
			blnRequestNoPassword = chkRequestNoPassword.Checked
			blnConfigChanged = True
		Catch ex As System.Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "監視中は認証省略チェック変更エラー")
		End Try
	End Sub
	Private Sub cbxAuthoTimeSpan_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxAuthoTimeSpan.SelectedIndexChanged
		Try
			' 監視中の認証省略間隔
			intAuthoTimeSpan = CInt(cbxAuthoTimeSpan.Text)
			blnConfigChanged = True
		Catch ex As System.Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "認証間隔変更エラー")
		End Try
	End Sub
#End Region

	Private Sub SetHoldSourceDecOption()
		' 元ファイル保存オプション
		Try
			' While keeping the source file on decryption is on, the two narrower keep-source
			' options for temporary keys and passwords are disabled.
			If blnHoldSourceDec Then
				chkHoldSourceTempKeyDec.Enabled = False
				chkHoldSourcePswdDec.Enabled = False
			Else
				chkHoldSourceTempKeyDec.Enabled = True
				chkHoldSourcePswdDec.Enabled = True
			End If
		Catch ex As System.Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "復号化する時は元をファイル残すオプション設定エラー")
		End Try
	End Sub
End Class
