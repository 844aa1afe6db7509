' Decides which watching instance this process is, checks the licence and trial period, and starts
' or stops the folder, drive and decrypt-folder watchers of the configuration form. Instance and
' watch state go through GetSubKeyValue/SetSubKeyValue, while licence, trial end and prompt-hiding
' stamps go through SaveSetting/GetSetting under the "AutoCrypto" application name.
' AllowStartWatch combines the licence and trial checks into one yes/no answer. StartFileWatch
' turns on the main watcher, the drive timer and the decrypt-folder watcher together, and
' EndFileWatch undoes all of them. intStartMode (0 or 5 here) selects whether the main or the
' temporary set of stored keys is read and written.
Option Strict Off
Option Explicit On
Imports System.IO
Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns 0 when this process takes the main watch slot, 1 when it takes the temporary slot,
    ''' and 2 when both are taken. On an exception it shows a message and returns the Integer
    ''' default, 0.
    ''' </summary>
    Private Function GetInstanceCategory() As Integer
        Try
            Dim intInstanceNumber As Integer
            Dim strInstanceNumber As String

            ' A non-numeric stored value makes CInt throw, so the Catch reports it and the
            ' function returns 0.
            strInstanceNumber = GetSubKeyValue(c_MainWatchInstanceSubKey)
            If strInstanceNumber <> "" Then
                intInstanceNumber = CInt(strInstanceNumber)
                If intInstanceNumber <> 0 Then
                    ' A main marker of "1" with only one process of this name running is left over
                    ' from an earlier run. It is reset so this process reclaims the main slot. If
                    ' CountCurrentProcess fails it returns 1, which also leads here to a reclaim.
                    If CountCurrentProcess() = 1 Then
                        intInstanceNumber = 0
                    End If
                End If
            Else
                intInstanceNumber = 0
            End If

            ' Claiming the main slot also clears the stored folders and frees the temporary
            ' marker. Any earlier temporary claim is therefore dropped together with the stale
            ' main one.
            If intInstanceNumber = 0 Then
                SetSubKeyValue(c_MainWatchInstanceSubKey, "1")
                SetSubKeyValue(c_MainWatchFolderSubKey, "")

                SetSubKeyValue(c_TempWatchInstanceSubKey, "0")
                SetSubKeyValue(c_TempWatchFolderSubKey, "")

                Return 0
            Else
                ' Reached with the main slot held and at least two processes of this name running.
                ' Example: main "1", temp "" or "0" gives temp "1" and a result of 1. A third
                ' process then finds temp "1" and gets 2.
                strInstanceNumber = GetSubKeyValue(c_TempWatchInstanceSubKey)
                If strInstanceNumber <> "" Then
                    intInstanceNumber = CInt(strInstanceNumber)
                Else
                    intInstanceNumber = 0
                End If

                If intInstanceNumber = 0 Then
                    SetSubKeyValue(c_TempWatchInstanceSubKey, "1")
                    Return 1
                Else
                    Return 2
                End If

            End If
        Catch ex As Exception
            ' After this message the function falls out of the Try and returns 0, the same value
            ' as a main-slot claim.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "監視区分取得エラー")
        End Try
    End Function

    ''' <summary>
    ''' Releases the slot marker that matches intStartMode so the next process can claim it. Modes
    ''' other than 0 and 5 change nothing, and errors are ignored.
    ''' </summary>
    Private Sub ResetInstanceCategory()
        Try
            If intStartMode = 0 Then
                SetSubKeyValue(c_MainWatchInstanceSubKey, "0")
            ElseIf intStartMode = 5 Then
                SetSubKeyValue(c_TempWatchInstanceSubKey, "0")
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Counts running processes that share this process's name, this one included.
    ''' </summary>
    Public Function CountCurrentProcess() As Integer
        Try
            Dim prsCurrent As System.Diagnostics.Process = System.Diagnostics.Process.GetCurrentProcess()
            Dim aryFindProcess() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName(prsCurrent.ProcessName)
            ' UBound of the array plus one is its length. For example, two matching processes give
            ' an upper bound of 1 and a result of 2.
            Return UBound(aryFindProcess) + 1
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "既起動数取得エラー")
            ' Falling back to 1 means "only this process", which makes GetInstanceCategory treat a
            ' set main marker as stale.
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Saves the key only when it equals c_FixedLicenseKey. An empty key or an exception falls
    ''' through to the Boolean default, False.
    ''' </summary>
    Private Function LicenseSet(ByVal strLicenseKey As String) As Boolean
        Try
            If strLicenseKey <> "" Then
                If strLicenseKey = c_FixedLicenseKey Then
                    SaveSetting("AutoCrypto", c_LicenseSubKey, "LicenceKey", strLicenseKey)
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' True only when the stored key equals c_FixedLicenseKey. A missing value ("") or an exception
    ''' returns False by default.
    ''' </summary>
    Private Function LicenseCheck() As Boolean
        Try
            Dim strLicenseKey As String = GetSetting("AutoCrypto", c_LicenseSubKey, "LicenceKey", "")
            If strLicenseKey <> "" Then
                If strLicenseKey = c_FixedLicenseKey Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Reports whether a trial end has ever been stored. Any non-empty text counts, even one that
    ''' is not a date.
    ''' </summary>
    Private Function TrialStartCheck() As Boolean
        Try
            Dim s As String = GetSetting("AutoCrypto", c_LicenseSubKey, "TrialValidity", "")
            If s = "" Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Starts the 30-day trial by storing its end date and telling the user when it ends.
    ''' </summary>
    Private Function TrialValiditySet() As Boolean
        Try
            ' Option Strict Off lets the Date turn into text in the current culture's format.
            ' IsDate/CDate must read it back under the same culture in GetTrialValidity and
            ' TrialValidityCheck.
            Dim dtm As String = Now.AddDays(30)
            SaveSetting("AutoCrypto", c_LicenseSubKey, "TrialValidity", dtm)
            MsgBox("試用期間は" & dtm & "までです。それまでは全ての機能が使えます。" & vbCrLf & "試用期間後も引き続き全ての機能を使用するにはライセンスキーを購入して下さい。")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored trial end date.
    ''' </summary>
    Private Function GetTrialValidity() As Date
        Try
            Dim s As String = GetSetting("AutoCrypto", c_LicenseSubKey, "TrialValidity", "")
            If IsDate(s) Then
                Return CDate(s)
            Else
                ' A missing or unreadable value is reported as 30 days ago, so callers treat the
                ' trial as already over.
                Return Now.AddDays(-30)
            End If
        Catch ex As Exception
            Return Now.AddDays(-30)
        End Try
    End Function

    ''' <summary>
    ''' True while the stored trial end is now or later. A missing or unreadable value, or an
    ''' exception, gives False.
    ''' </summary>
    Private Function TrialValidityCheck() As Boolean
        Try
            Dim dtmTValidity As Date
            Dim dtmTS As String = GetSetting("AutoCrypto", c_LicenseSubKey, "TrialValidity", "")
            If IsDate(dtmTS) = True Then
                dtmTValidity = CDate(dtmTS)
                If dtmTValidity >= Now Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Decides whether AllowStartWatch should show the licence prompt, using the time stamp that
    ''' HideLicenseMessage stored under "HideLiceseMessage". That value name must match exactly
    ''' here, in HideLicenseMessage and in DeleteLicenseRelatedKey.
    ''' </summary>
    Private Function ShowLicenseMessage() As Boolean
        Try
            Dim d As String = GetSetting("AutoCrypto", c_LicenseSubKey, "HideLiceseMessage", "")
            If d = "" Then
                'まだ「ライセンス認証をスキップ」を選択していない場合
                Return True
            Else
                ' Hidden during the trial. After the trial the prompt returns if it was hidden
                ' before the trial end. Example: hidden on day 5 of a trial ending on day 30 means
                ' that after day 30, day 5 < day 30 returns True. A stamp CDate cannot read throws
                ' and gives False.
                If Now <= GetTrialValidity() Then
                    '試用期間中の場合
                    Return False
                ElseIf GetTrialValidity() < Now Then
                    '試用期間後の場合
                    If CDate(d) < GetTrialValidity() Then
                        'ライセンスメッセージスキップが選択された日より 試用期間が後に設定された日付のとき
                        Return True
                    Else
                        '試用期間後にスキップが選択されたとき
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Records the current time as text, which ShowLicenseMessage later compares with the trial
    ''' end.
    ''' </summary>
    Private Function HideLicenseMessage() As Boolean
        Try
            Dim d As String = Now
            SaveSetting("AutoCrypto", c_LicenseSubKey, "HideLiceseMessage", d)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes the hide stamp and the trial end once a licence is saved, so a later trial or prompt
    ''' check starts from empty values.
    ''' </summary>
    Private Sub DeleteLicenseRelatedKey()
        Try
            ' DeleteSetting throws when the value does not exist, so each value is checked with
            ' GetSetting before it is deleted.
            If GetSetting("AutoCrypto", c_LicenseSubKey, "HideLiceseMessage", "") <> "" Then
                DeleteSetting("AutoCrypto", c_LicenseSubKey, "HideLiceseMessage")
            End If
            If GetSetting("AutoCrypto", c_LicenseSubKey, "TrialValidity", "") <> "" Then
                DeleteSetting("AutoCrypto", c_LicenseSubKey, "TrialValidity")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The first call starts the trial and returns True. Later calls return whether the trial is
    ''' still running. A failed save or an exception returns False by default.
    ''' </summary>
    Private Function TrialCheck() As Boolean
        Try
            '試用開始したか？
            If TrialStartCheck() = False Then
                '試用期間が保存されていない
                If TrialValiditySet() = True Then
                    '試用期間が保存されていない場合、試用期間保存に成功した
                    Return True
                End If
            Else
                '試用期間中か？
                If TrialValidityCheck() = True Then
                    '試用期間中
                    Return True
                Else
                    '試用期間外
                    Return False
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Shows the password dialog for licence entry, saves a matching key and reports the outcome.
    ''' On an exception it shows the error and returns False.
    ''' </summary>
    Private Function LicenseAutho() As Boolean
        Dim blnRetval As Boolean = False
        Dim m As Integer = 0
        Try
            Dim frm As New frmPassword
            Dim s As String
            frm.Text = "AutoCrypto_ライセンス認証"
            ' The dialog receives the expected key in tbxPassword. The user's entry is read back
            ' from tbxPasswordCheck and compared with c_FixedLicenseKey.
            frm.tbxPassword.Text = c_FixedLicenseKey

            frm.ShowDialog()
            s = frm.tbxPasswordCheck.Text
            m = frm.intClosingMode
            frm.Dispose()

            ' intClosingMode 0 is handled as not confirmed. In that case the entry is ignored and
            ' the result is False.
            If m = 0 Then
                blnRetval = False
            Else
                If s <> "" Then
                    '保存されたキーと入力したキーが合ったとき認証成功
                    If s = c_FixedLicenseKey Then
                        '保存に成功した時
                        If LicenseSet(s) Then
                            DeleteLicenseRelatedKey()
                            blnRetval = True
                        Else
                            'ライセンスキーの保存に失敗した時
                            blnRetval = False
                        End If
                    Else
                        'キーが一致しなかった場合
                        blnRetval = False
                    End If
                Else
                    '入力しなかった場合/キャンセルした場合
                    blnRetval = False
                End If
            End If

            ' Cancelling, leaving the box empty, a wrong key and a failed save all end in the same
            ' "save failed, please retry" message.
            If blnRetval = True Then
                MsgBox("ライセンス認証が完了しました。")
            Else
                MsgBox("ライセンスキー保存に失敗しました。" & vbCrLf & "お手数をお掛けしますがライセンス認証をやり直してください")
            End If

            Return blnRetval
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ライセンス認証エラー")
        End Try
    End Function

    ''' <summary>
    ''' Returns True when watching may start. That is the case with a stored licence, after a
    ''' successful licence entry, or while TrialCheck passes. The first TrialCheck call starts the
    ''' trial, so a fresh install is allowed. An exception returns False.
    ''' </summary>
    Public Function AllowStartWatch() As Boolean
        Try
            'ライセンスキーが入力されているか
            If LicenseCheck() Then
                'ライセンスがある場合強制的に暗号化が使えるようにする
                Return True
            Else
                'ライセンス認証メッセージを出すかどうか
                If ShowLicenseMessage() Then
                    Dim s As String = "AutoCryptoのライセンスキーをお持ちの方は入力して下さい。" & vbCrLf & _
                                      "試用期間（初期設定日から30日）の間はライセンスキーを入力しなくても" & vbCrLf & _
                                      "自由にお使いいただけます。" & vbCrLf & vbCrLf & _
                                      "試用期間の後もライセンスキーを入力せずにお使いいただけますが" & vbCrLf & _
                                      "その場合は、監視機能を使用することができなくなります。" & vbCrLf & vbCrLf & _
                                      "ライセンスキーを入力しますか？"
                    If MsgBox(s, MsgBoxStyle.YesNo, "AutoCryptoライセンス認証") = MsgBoxResult.Yes Then
                        'ライセンス認証
                        If LicenseAutho() Then
                            'ライセンス認証成功
                            Return True
                        Else
                            ' A failed or cancelled licence entry still allows watching while the
                            ' trial runs.
                            If TrialCheck() Then
                                '試用中
                                Return True
                            Else
                                '試用期間外
                                Return False
                            End If
                        End If
                    Else
                        ' Declining licence entry offers to hide the prompt. Hiding stores the
                        ' current time, which ShowLicenseMessage compares with the trial end.
                        If MsgBox("ライセンス認証の画面を表示しないようにしますか？", MsgBoxStyle.YesNo, "ライセンス認証省略") = MsgBoxResult.Yes Then
                            If HideLicenseMessage() Then
                                MsgBox("いつでもお好きな時にライセンス認証することができます。" & vbCrLf & _
                                       "「ヘルプ(H)」メニューの「ライセンス認証(L)」をクリックして下さい。")
                            End If
                        End If
                        'ライセンス認証スキップ
                        If TrialCheck() Then
                            '試用中
                            Return True
                        Else
                            '試用期間外
                            Return False
                        End If
                    End If
                Else
                    ' With the prompt hidden, only the trial decides.
                    If TrialCheck() Then
                        '試用中
                        Return True
                    Else
                        '試用期間外
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Starts watching strWatchFolder for this instance, stores the folder under the key that
    ''' matches intStartMode, retitles the form, and locks the folder, drive and decrypt settings. A
    ''' missing folder only shows a message.
    ''' </summary>
    Private Sub StartFileWatch()
        Try
            If Directory.Exists(strWatchFolder) = True Then
                With fswWatcher
                    .Path = strWatchFolder
                    .IncludeSubdirectories = True
                    .NotifyFilter = IO.NotifyFilters.DirectoryName Or IO.NotifyFilters.FileName Or IO.NotifyFilters.Attributes Or IO.NotifyFilters.LastWrite Or IO.NotifyFilters.CreationTime Or IO.NotifyFilters.Security
                    ' Each start hands the events on once, however often watching restarts.
                    RemoveHandler .Changed, AddressOf OnChanged
                    RemoveHandler .Created, AddressOf OnChanged
                    AddHandler .Changed, AddressOf OnChanged
                    AddHandler .Created, AddressOf OnChanged
                    ' Only modes 0 and 5 are accepted. Each writes its folder to its own stored
                    ' key, which EndFileWatch clears again.
                    If intStartMode = 0 Then
                        If intAuthoTimeSpan > 0 Then
                            ' Moving dteLastAuthoTime back 30 days and saving it happens only in
                            ' main mode with intAuthoTimeSpan above zero.
                            dteLastAuthoTime = Now.AddDays(-30)
                            SaveConfigALL()
                        End If
                        SetSubKeyValue(c_MainWatchFolderSubKey, strWatchFolder)
                        Me.Text = c_FormTitle & c_WatchingTitle
                    ElseIf intStartMode = 5 Then
                        SetSubKeyValue(c_TempWatchFolderSubKey, strWatchFolder)
                        Me.Text = c_FormTitle & c_AddWatchingTitle
                    Else
                        'ありえない
                        MsgBox("監視を追加できません")
                        ' Leaving here means raising events, the drive timer, the decrypt watch
                        ' and the button lock are all skipped, although the watcher's Path and
                        ' handlers are already set.
                        Exit Sub
                    End If
                    ' Events start only after the handlers are attached. The drive watcher is not
                    ' started here, only tmrDriveWatch, and the decrypt-folder watcher starts with
                    ' the main one.
                    .EnableRaisingEvents = True
                    tmrDriveWatch.Enabled = True
                    StartDecryptFolderWatch()
                End With
                ' blnWatching and the disabled buttons keep the watched paths from being changed
                ' until EndFileWatch re-enables them.
                blnWatching = True
                '保存されているフォルダが監視されています
                btnWatchStart.Enabled = False
                btnWatchEnd.Enabled = True
                btnWatchFolder.Enabled = False
                btnFolderClear.Enabled = False
                btnWatchDrive.Enabled = False
                btnDriveClear.Enabled = False
                btnDecryptFolder.Enabled = False
                btnDecryptFolderClear.Enabled = False
                chkTimerWatch.Enabled = False
            Else
                MsgBox("監視フォルダが見つかりません")
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "フォルダ監視エラー")
        End Try
    End Sub

    ''' <summary>
    ''' Stops every watcher that StartFileWatch set up, clears this instance's stored folder and
    ''' unlocks the settings. Exceptions are swallowed, so steps after a failing one do not run.
    ''' </summary>
    Private Sub EndFileWatch()
        Try
            With fswWatcher
                .EnableRaisingEvents = False
                ' The drive and decrypt watchers are stopped only when a path is set for them.
                If strWatchDrive <> "" Then
                    EndDriveWatch()
                End If
                If strDecryptFolder <> "" Then
                    EndDecryptFolderWatch()
                End If
            End With
            ' Clearing the stored folder for this mode's key undoes what StartFileWatch wrote.
            If intStartMode = 0 Then
                SetSubKeyValue(c_MainWatchFolderSubKey, "")
            ElseIf intStartMode = 5 Then
                SetSubKeyValue(c_TempWatchFolderSubKey, "")
            End If
            btnWatchStart.Enabled = True
            btnWatchEnd.Enabled = False
            btnWatchFolder.Enabled = True
            btnFolderClear.Enabled = True
            btnWatchDrive.Enabled = True
            btnDriveClear.Enabled = True
            btnDecryptFolder.Enabled = True
            btnDecryptFolderClear.Enabled = True
            chkTimerWatch.Enabled = True
            tmrDriveWatch.Enabled = False
            blnWatching = False
            Me.Text = c_FormTitle
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Watches strWatchDrive with the same OnChanged handler as the main folder but a narrower
    ''' filter. It stores the drive so IsDriveWatching reports it. Nothing happens if the path does
    ''' not exist.
    ''' </summary>
    Private Sub StartDriveWatch()
        Try
            If Directory.Exists(strWatchDrive) = True Then
                With fswWatcherA
                    .Path = strWatchDrive
                    .IncludeSubdirectories = True
                    ' Unlike the folder watcher, directory-name and security changes are not
                    ' reported here.
                    .NotifyFilter = IO.NotifyFilters.FileName Or IO.NotifyFilters.Attributes Or _
                        IO.NotifyFilters.LastWrite Or IO.NotifyFilters.CreationTime
                    ' Each start hands the events on once, however often watching restarts.
                    RemoveHandler .Changed, AddressOf OnChanged
                    RemoveHandler .Created, AddressOf OnChanged
                    AddHandler .Changed, AddressOf OnChanged
                    AddHandler .Created, AddressOf OnChanged
                    .EnableRaisingEvents = True
                End With
                ' The stored drive key is what IsDriveWatching reads, not the watcher's own state.
                If intStartMode = 0 Then
                    SetSubKeyValue(c_MainWatchDriveSubKey, strWatchDrive)
                ElseIf intStartMode = 5 Then
                    SetSubKeyValue(c_TempWatchDriveSubKey, strWatchDrive)
                End If
                btnDriveWatchStop.Enabled = True
                lblDriveWatchStop.Text = ""
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stops raising drive events and clears the stored drive key, so IsDriveWatching returns False
    ''' afterwards.
    ''' </summary>
    Private Sub EndDriveWatch()
        Try
            With fswWatcherA
                .EnableRaisingEvents = False
            End With
            If intStartMode = 0 Then
                SetSubKeyValue(c_MainWatchDriveSubKey, "")
            ElseIf intStartMode = 5 Then
                SetSubKeyValue(c_TempWatchDriveSubKey, "")
            End If
            btnDriveWatchStop.Enabled = False
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reports drive watching from the stored key of the current mode. Any other mode, an empty
    ''' value or an exception gives False.
    ''' </summary>
    Private Function IsDriveWatching() As Boolean
        Try
            Dim strStoredDrive As String = ""
            If intStartMode = 0 Then
                strStoredDrive = GetSubKeyValue(c_MainWatchDriveSubKey)
            ElseIf intStartMode = 5 Then
                strStoredDrive = GetSubKeyValue(c_TempWatchDriveSubKey)
            End If
            If strStoredDrive <> "" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' Watches strDecryptFolder, including renames, with its own handlers. Nothing happens if the
    ''' folder does not exist.
    ''' </summary>
    Private Sub StartDecryptFolderWatch()
        Try
            If Directory.Exists(strDecryptFolder) = True Then
                With fswWatcherD
                    .Path = strDecryptFolder
                    .IncludeSubdirectories = True
                    .NotifyFilter = IO.NotifyFilters.DirectoryName Or IO.NotifyFilters.FileName Or IO.NotifyFilters.Attributes Or IO.NotifyFilters.LastWrite Or IO.NotifyFilters.CreationTime Or IO.NotifyFilters.Security
                    ' Removing the handlers first keeps repeated starts from attaching them twice.
                    ' Removing a handler that was never added does nothing.
                    RemoveHandler .Changed, AddressOf OnDecryptFolderChanged
                    RemoveHandler .Created, AddressOf OnDecryptFolderChanged
                    RemoveHandler .Renamed, AddressOf OnRenamedDecryptFolder
                    AddHandler .Changed, AddressOf OnDecryptFolderChanged
                    AddHandler .Created, AddressOf OnDecryptFolderChanged
                    AddHandler .Renamed, AddressOf OnRenamedDecryptFolder
                    .EnableRaisingEvents = True
                End With
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub EndDecryptFolderWatch()
        Try
            With fswWatcherD
                .EnableRaisingEvents = False
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starting is allowed only in modes 0 and 5, after KeyReady and FileWatchReady both pass and
    ''' the user confirms.
    ''' </summary>
    Private Sub btnWatchStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWatchStart.Click
        Try
            If intStartMode = 0 Then
                If KeyReady() Then
                    If FileWatchReady() Then
                        '設定キーと保存用公開鍵があるとき
                        If MsgBox("フォルダ監視を開始しますか？", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                            StartFileWatch()
                            ' Only the main instance saves the whole configuration after starting.
                            ' Mode 5 leaves it unchanged.
                            SaveConfigALL()
                        End If
                    End If
                End If
            ElseIf intStartMode = 5 Then
                If KeyReady() Then
                    If FileWatchReady() Then
                        '設定キーと保存用公開鍵があるとき
                        If MsgBox("フォルダ監視を開始しますか？", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                            StartFileWatch()
                        End If
                    End If
                End If
            Else
                MsgBox("フォルダ監視のできないモードで起動中です。")
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnWatchEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWatchEnd.Click
        Try
            If MsgBox("フォルダ監視を解除しますか？", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                EndFileWatch()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnFolderClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFolderClear.Click
        Try
            ' "And" does not short-circuit, so the temporary marker is read even when intStartMode
            ' is not 0. The main instance may not change the folder while a temporary instance
            ' holds the marker "1".
            If intStartMode = 0 And GetSubKeyValue(c_TempWatchInstanceSubKey) = "1" Then
                MsgBox("別途監視中なので変更出来ません")
                Exit Sub
            End If

            ' Resetting stops all watching first, then empties the folder and marks the
            ' configuration as changed for a later save.
            If strWatchFolder <> "" Then
                If MsgBox("監視フォルダをリセットしますか?", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                    EndFileWatch()
                    strWatchFolder = ""
                    tbxWatchFolder.Text = strWatchFolder
                    blnConfigChanged = True
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnDriveClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDriveClear.Click
        Try
            If intStartMode = 0 And GetSubKeyValue(c_TempWatchInstanceSubKey) = "1" Then
                MsgBox("別途監視中なので変更出来ません")
                Exit Sub
            End If

            If strWatchDrive <> "" Then
                If MsgBox("監視ドライブをリセットしますか?", MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                    EndDriveWatch()
                    strWatchDrive = ""
                    tbxWatchDrive.Text = ""
                    blnConfigChanged = True
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Pauses drive watching after confirmation. intDriveWatchSleepTime is only shown in the
    ''' message here.
    ''' </summary>
    Private Sub btnDriveWatchStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDriveWatchStop.Click
        Try
            If MsgBox("ドライブの監視を今から" & intDriveWatchSleepTime & "秒の間中断します", MsgBoxStyle.OkCancel, Me.Text) = MsgBoxResult.Ok Then
                EndDriveWatch()
                ' dteDriveWatchStopTime records when the pause began.
                dteDriveWatchStopTime = Now
                lblDriveWatchStop.Text = "ドライブの監視を中断しました"
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates the configuration key file in strKeyRing using c_ConfigPswd. strCurrentKeyPath is
    ''' left pointing at that file.
    ''' </summary>
    Private Sub GenerateConfigKey(ByVal blnShowMsg As Boolean)
        Try
            crpCrypto.Password = c_ConfigPswd
            ' DirectorySeparatorChar joins the key ring folder and the file name, so strKeyRing
            ' must not end with a separator.
            strCurrentKeyPath = strKeyRing & IO.Path.DirectorySeparatorChar & c_ConfigKey

            If crpCrypto.CreateSaltIVFile(strCurrentKeyPath) Then
                If blnShowMsg Then
                    MsgBox("設定キーを作成しました。この鍵は設定ファイルの暗号化に使用します。", MsgBoxStyle.Information, "初期設定")
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try
    End Sub

    ''' <summary>
    ''' Checking Advanced enables custom key file naming and key creation, and unchecks
    ''' chkRemakePubkey.
    ''' </summary>
    Private Sub chkAdvanced_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAdvanced.CheckedChanged
        Try
            If chkAdvanced.Checked = True Then
                lblKeyFileName.Enabled = True
                tbxKeyFileName.Enabled = True
                btnCreateKey.Enabled = True
                chkRemakePubkey.Checked = False
            Else
                lblKeyFileName.Enabled = False
                tbxKeyFileName.Enabled = False
                ' When Advanced is turned off, btnCreateKey stays enabled if public key
                ' regeneration is still checked.
                If chkRemakePubkey.Checked = False Then
                    btnCreateKey.Enabled = False
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
