' Reads and writes the program's folder settings, checks that keys and file watching are ready,
' and handles administrator and user password checks for the configuration form. The Get*
' functions read a stored path through GetSubKeyValue and, only when that directory exists, copy
' it into the form field and its textbox. The SetDefault* and Regist* functions go the other way:
' they pick a path from a default or a folder dialog, create the directory where needed, and store
' it with SetSubKeyValue. ConfigAutho counts failed administrator logins through CountAuthoErr,
' which reloads the settings before counting, and can delete the settings and close the form once
' the allowed number is reached. All the Regist* functions share the single fdlgWatchFolder
' dialog.
Imports System.IO

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Splits two comma-separated strings in step, so the nth entry of strListItems becomes a row
    ''' and the nth entry of strSubitems becomes its subitem; for example, "a,b" with "1,2" gives
    ''' rows a/1 and b/2. Blank or whitespace-only strListItems leaves the list cleared and empty.
    ''' Any exception is swallowed, which leaves whatever rows were already added.
    ''' </summary>
    Private Sub LoadTwoColumnListView(ByVal objListView As ListView, ByVal strListItems As String, ByVal strSubitems As String)

        Try
            objListView.Items.Clear()

            If Trim(strListItems) = "" Then
                Exit Sub
            End If

            ' InStr is 1-based and returns 0 when there is no comma, so a list with no comma skips
            ' the loop and gives exactly one row.
            Dim intCommaPos As Integer = InStr(strListItems, ",")
            Dim intSubCommaPos As Integer = InStr(strSubitems, ",")
            Dim objitm As ListViewItem
            Dim strTemp As String

            ' Only commas in strListItems control the loop; the subitem string is cut at its own
            ' comma position each pass.
            Do While intCommaPos > 0
                strTemp = Mid(strListItems, 1, intCommaPos - 1)
                objitm = objListView.Items.Add(strTemp)
                ' Keeps the text after the comma: for "a,b,c" with the comma at 2, Mid(s, 3, 3)
                ' gives "b,c".
                strListItems = Mid(strListItems, intCommaPos + 1, Len(strListItems) - intCommaPos)
                intCommaPos = InStr(strListItems, ",")
                strTemp = Mid(strSubitems, 1, intSubCommaPos - 1)
                objitm.SubItems.Add(strTemp)
                strSubitems = Mid(strSubitems, intSubCommaPos + 1, Len(strSubitems) - intSubCommaPos)
                intSubCommaPos = InStr(strSubitems, ",")
            Loop

            ' Whatever follows the last comma becomes the final row, so n commas give n+1 rows,
            ' and a trailing comma gives an empty last row.
            objitm = objListView.Items.Add(strListItems)
            objitm.SubItems.Add(strSubitems)

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Fills the combo box with the comma-separated entries of strItems, in the same way as the
    ''' list view loader: "x,y,z" gives three items. Blank input leaves the box cleared, and
    ''' exceptions are swallowed silently.
    ''' </summary>
    Private Sub LoadComboBox(ByVal objComboBox As ComboBox, ByVal strItems As String)

        Try
            objComboBox.Items.Clear()

            If Trim(strItems) = "" Then
                Exit Sub
            End If

            Dim intCommaPos As Integer = InStr(strItems, ",")

            Do While intCommaPos > 0
                objComboBox.Items.Add(Mid(strItems, 1, intCommaPos - 1))
                strItems = Mid(strItems, intCommaPos + 1, Len(strItems) - intCommaPos)
                intCommaPos = InStr(strItems, ",")
            Loop

            ' The text after the last comma, or the whole string when there is no comma, is added
            ' as the final item.
            objComboBox.Items.Add(strItems)

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Checks the key file data, the key password and the default key in that order, and stops at
    ''' the first empty one with a prompt. On an exception the message is shown, and the function
    ''' ends without a Return, so it yields the Boolean default False.
    ''' </summary>
    Private Function KeyReady() As Boolean

        Try
            If strKeyFileData = "" Then
                MsgBox("鍵を作成して下さい")
                Return False
            End If

            If strPasswordData = "" Then
                MsgBox("鍵のパスワードを登録して下さい")
                Return False
            End If

            If strDefaultKey = "" Then
                MsgBox("通常使用する鍵を選択して下さい")
                Return False
            End If

            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "鍵準備確認エラー")
        End Try

    End Function

    ''' <summary>
    ''' Any NT-based Windows reports a string containing this text; Mono on Unix has the same
    ''' watching and process functions. Other platforms return False.
    ''' </summary>
    Public Function IsSupportOS() As Boolean

        If InStr(Environment.OSVersion.ToString, "Microsoft Windows NT") > 0 OrElse Environment.OSVersion.Platform = PlatformID.Unix Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' On an unsupported OS this returns False without any message. In start mode 5, the watch
    ''' folder, and the watch drive when one is set, are compared through IsDupeString against the
    ''' folder and drive stored under the main watch subkeys, and any conflict gives a message and
    ''' False. In every other mode the result is blnAllowAllFunction. When that flag is False,
    ''' DeleteAllSettingSubKeys runs before False is returned, so callers will find the stored
    ''' settings gone.
    ''' </summary>
    Private Function FileWatchReady() As Boolean

        Try
            If Not blnSupportOS Then
                Return False
            End If
            If strWatchFolder = "" Then
                MsgBox("監視フォルダを指定して下さい")
                Return False
            Else
                If intStartMode = 5 Then
                    If IsDupeString(strWatchFolder, GetSubKeyValue(c_MainWatchFolderSubKey)) Then
                        MsgBox("監視フォルダは、すでに監視中のフォルダと競合しています")
                        Return False
                    End If
                    If IsDupeString(strWatchFolder, GetSubKeyValue(c_MainWatchDriveSubKey)) Then
                        MsgBox("監視フォルダは、すでに監視中のドライブと競合しています")
                        Return False
                    End If

                    If strWatchDrive <> "" Then
                        If IsDupeString(strWatchDrive, GetSubKeyValue(c_MainWatchFolderSubKey)) Then
                            MsgBox("監視ドライブは、すでに監視中のフォルダと競合しています")
                            Return False
                        End If
                        If IsDupeString(strWatchDrive, GetSubKeyValue(c_MainWatchDriveSubKey)) Then
                            MsgBox("監視ドライブは、すでに監視中のドライブと競合しています")
                            Return False
                        End If
                        Return True
                    Else
                        Return True
                    End If
                Else
                    If blnAllowAllFunction Then
                        Return True
                    Else
                        DeleteAllSettingSubKeys()
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ファイル監視準備完了判定エラー")
        End Try

    End Function

    ''' <summary>
    ''' Returns True when the name equals strConfigUser, or for any name when blnEscapeUserCheck is
    ''' set. An exception gives False.
    ''' </summary>
    Private Function IsConfigUser(ByVal strUserName As String) As Boolean

        Try
            If strUserName = strConfigUser Then
                Return True
            Else
                If Not blnEscapeUserCheck Then
                    Return False
                Else
                    Return True
                End If
            End If
        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns "" both when no path is stored and when the stored directory no longer exists, and
    ''' in those cases strUserFolder and the textbox keep their old values. Only an existing
    ''' directory updates them.
    ''' </summary>
    Public Function GetUserFolder() As String

        Try
            Dim strFolder As String
            strFolder = GetSubKeyValue(c_UserFolderSubKey)
            If strFolder <> "" Then
                If Directory.Exists(strFolder) = True Then
                    strUserFolder = strFolder
                    tbxUserFolder.Text = strFolder
                    Return strFolder
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "作業フォルダ取得エラー")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Works like GetUserFolder but reads the configuration folder subkey. RegistConfigFolder
    ''' relies on its "" result to tell whether a chosen folder was stored and still exists.
    ''' </summary>
    Public Function GetConfigFolder() As String

        Try
            Dim strFolder As String
            strFolder = GetSubKeyValue(c_ConfigFolderSubKey)
            If strFolder <> "" Then
                If Directory.Exists(strFolder) = True Then
                    strConfigFolder = strFolder
                    tbxConfigFolder.Text = strFolder
                    Return strFolder
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "設定保存フォルダ取得エラー")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Works like GetUserFolder for the key ring subkey, filling strKeyRing and tbxKeyRing only
    ''' when the directory exists.
    ''' </summary>
    Public Function GetKeyRing() As String

        Try
            Dim strFolder As String
            strFolder = GetSubKeyValue(c_KeyRingSubKey)
            If strFolder <> "" Then
                If Directory.Exists(strFolder) = True Then
                    strKeyRing = strFolder
                    tbxKeyRing.Text = strFolder
                    Return strFolder
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "鍵ホルダ取得エラー")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Builds the path "AutoCrypto" under the user's Documents folder. An exception from the
    ''' framework call yields "".
    ''' </summary>
    Private Function GetDefaultUserFolder() As String

        Try
            Dim strMyDocuments As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

            Return strMyDocuments & System.IO.Path.DirectorySeparatorChar & "AutoCrypto"
        Catch
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Puts a folder named after c_KeyRingSubKey inside the default AutoCrypto folder, so that
    ''' constant serves both as the settings subkey and as the folder name, as it does in
    ''' RegistKeyRing.
    ''' </summary>
    Private Function GetDefaultKeyRing() As String

        Try
            Dim strMyDocuments As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

            Return strMyDocuments & System.IO.Path.DirectorySeparatorChar & "AutoCrypto" & System.IO.Path.DirectorySeparatorChar & c_KeyRingSubKey
        Catch
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Builds the default watch folder as c_DefaultWatchFolder on the desktop; an exception yields
    ''' "".
    ''' </summary>
    Private Function GetDefaultWatchFolder() As String

        Try
            Dim strDesktop As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            Return strDesktop & System.IO.Path.DirectorySeparatorChar & c_DefaultWatchFolder
        Catch
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' With blnShowMsg set, the user is asked before anything changes, and answering No returns
    ''' False with the field, textbox and stored value untouched. Without the prompt, the default is
    ''' applied directly. On an exception the message is shown and the result is the default False.
    ''' </summary>
    Private Function SetDefaultUserFolder(ByVal blnShowMsg As Boolean) As Boolean

        Try
            Dim strDefaultFolder As String = GetDefaultUserFolder()
            If strDefaultFolder <> "" Then
                If blnShowMsg Then
                    If MsgBox("あなたが自由に読み書きできる場所に作業フォルダを用意する必要があります。" + vbCrLf _
                            + "既定の場所は'" + strDefaultFolder + "'です。" + vbCrLf + vbCrLf + "作業フォルダを既定の場所としますか？", MsgBoxStyle.YesNo, "AutoCrypto初期設定") = MsgBoxResult.Yes Then
                        Me.strUserFolder = strDefaultFolder
                        tbxUserFolder.Text = strDefaultFolder
                        ' The directory is created before the path is stored, so a failed creation
                        ' jumps to Catch before SetSubKeyValue runs. By then the field and textbox
                        ' have already been set.
                        If Directory.Exists(strDefaultFolder) = False Then
                            Directory.CreateDirectory(strDefaultFolder)
                        End If
                        SetSubKeyValue(c_UserFolderSubKey, strDefaultFolder)
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Me.strUserFolder = strDefaultFolder
                    tbxUserFolder.Text = strDefaultFolder
                    If Directory.Exists(strDefaultFolder) = False Then
                        Directory.CreateDirectory(strDefaultFolder)
                    End If
                    SetSubKeyValue(c_UserFolderSubKey, strDefaultFolder)
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "既定のユーザー作業フォルダ設定エラー")
        End Try

    End Function

    ''' <summary>
    ''' Uses GetDefaultUserFolder, so the default configuration folder is the same directory as the
    ''' default work folder.
    ''' </summary>
    Private Function SetDefaultConfigFolder(ByVal blnShowMsg As Boolean) As Boolean

        Try
            Dim strDefaultFolder As String = GetDefaultUserFolder()
            If strDefaultFolder <> "" Then
                If blnShowMsg Then
                    If MsgBox("設定ファイルの保存先を決めて下さい。" + vbCrLf _
                            + "既定の保存先は'" + strDefaultFolder + "'というフォルダです。" + vbCrLf + vbCrLf + "設定ファイルの保存先を既定の保存先としますか？", MsgBoxStyle.YesNo, "AutoCrypto初期設定") = MsgBoxResult.Yes Then
                        strConfigFolder = strDefaultFolder
                        tbxConfigFolder.Text = strDefaultFolder
                        If Directory.Exists(strDefaultFolder) = False Then
                            Directory.CreateDirectory(strDefaultFolder)
                        End If
                        SetSubKeyValue(c_ConfigFolderSubKey, strDefaultFolder)
                        Return True
                    Else
                        Return False
                    End If
                Else
                    strConfigFolder = strDefaultFolder
                    tbxConfigFolder.Text = strDefaultFolder
                    If Directory.Exists(strDefaultFolder) = False Then
                        Directory.CreateDirectory(strDefaultFolder)
                    End If
                    SetSubKeyValue(c_ConfigFolderSubKey, strDefaultFolder)
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "既定の設定ファイル保存先設定エラー")
        End Try

    End Function

    ''' <summary>
    ''' Unlike the two functions above, this does not check the default path for "". When
    ''' GetDefaultKeyRing fails and returns "", Directory.CreateDirectory("") throws, and the
    ''' message box in Catch is shown.
    ''' </summary>
    Private Function SetDefaultKeyRing(ByVal blnShowMsg As Boolean) As Boolean

        Try
            Dim strDefaultKeyRing As String = GetDefaultKeyRing()
            If blnShowMsg Then
                If MsgBox("鍵ホルダの保存先を決めて下さい。" + vbCrLf _
                        + "既定の保存先は'" + strDefaultKeyRing + "'というフォルダです。" + vbCrLf + vbCrLf + "鍵ホルダの保存先を既定の保存先としますか？", MsgBoxStyle.YesNo, "AutoCrypto初期設定") = MsgBoxResult.Yes Then
                    Me.strKeyRing = strDefaultKeyRing
                    tbxKeyRing.Text = strDefaultKeyRing
                    If Directory.Exists(strDefaultKeyRing) = False Then
                        Directory.CreateDirectory(strDefaultKeyRing)
                    End If
                    SetSubKeyValue(c_KeyRingSubKey, strDefaultKeyRing)
                    Return True
                Else
                    Return False
                End If
            Else
                Me.strKeyRing = strDefaultKeyRing
                tbxKeyRing.Text = strDefaultKeyRing
                If Directory.Exists(strDefaultKeyRing) = False Then
                    Directory.CreateDirectory(strDefaultKeyRing)
                End If
                SetSubKeyValue(c_KeyRingSubKey, strDefaultKeyRing)
                Return True
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "既定の鍵ホルダ設定エラー")
        End Try

    End Function

    ''' <summary>
    ''' Opens the shared folder dialog at the current textbox path and stores the chosen folder
    ''' without checking it any further. This function sets no Description, so the dialog shows
    ''' whatever text another Regist function last assigned.
    ''' </summary>
    Private Function RegistUserFolder() As Boolean

        Try
            With fdlgWatchFolder
                If tbxUserFolder.Text <> "" Then
                    .SelectedPath = tbxUserFolder.Text
                End If
                If .ShowDialog() = DialogResult.OK Then
                    strUserFolder = .SelectedPath
                    SetSubKeyValue(c_UserFolderSubKey, strUserFolder)
                    tbxUserFolder.Text = strUserFolder
                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "作業フォルダ登録エラー")
        End Try

    End Function

    ''' <summary>
    ''' After the chosen path is stored, GetConfigFolder reads it back. That call sets
    ''' strConfigFolder and the textbox again and returns True only if the directory exists. A
    ''' cancelled dialog or an exception gives False.
    ''' </summary>
    Private Function RegistConfigFolder() As Boolean

        Try
            With fdlgWatchFolder
                If tbxConfigFolder.Text <> "" Then
                    .SelectedPath = tbxConfigFolder.Text
                End If
                .Description = "AutoCryptoの設定を保存するフォルダを選択して下さい。" + vbCrLf + "あなたが自由に読み書きできるフォルダを選択する必要があります。"
                If .ShowDialog() = DialogResult.OK Then
                    strConfigFolder = .SelectedPath
                    SetSubKeyValue(c_ConfigFolderSubKey, strConfigFolder)
                    If GetConfigFolder() <> "" Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "設定保存フォルダ登録エラー")
        End Try

    End Function

    ''' <summary>
    ''' Shows an explanation of the key ring first, then lets the user pick a location under which a
    ''' key ring folder is created and stored.
    ''' </summary>
    Private Function RegistKeyRing() As Boolean

        Try
            Dim strTemp As String

            strTemp = "■鍵ホルダについて" + vbCrLf _
                    + "　鍵ホルダにはデータを暗号化する鍵と、" + vbCrLf _
                    + "　設定ファイルを暗号化する設定キーが保存されます。" + vbCrLf + vbCrLf _
                    + "■AutoCryptoの安全性を向上させるため" + vbCrLf _
                    + "　鍵ホルダは設定ファイルとは別の場所に指定して下さい。" + vbCrLf _
                    + "　使用しない時にはパソコンから取りはずす事のできる媒体を" + vbCrLf _
                    + "　鍵ホルダに指定すればより強固な安全性を確保できます。"

            MsgBox(strTemp, MsgBoxStyle.OkOnly, "AutoCrypto")

            With fdlgWatchFolder
                If tbxKeyRing.Text <> "" Then
                    .SelectedPath = tbxKeyRing.Text
                End If
                .Description = "AutoCryptoの鍵ホルダの保存先を選択して下さい。" + vbCrLf + "選択した場所にACKeyRingという名前の鍵ホルダが作成されます。" + vbCrLf + "あなたが自由に読み書きできる場所を選択する必要があります。"
                If .ShowDialog() = DialogResult.OK Then
                    strKeyRing = .SelectedPath
                    ' A path ending in a separator, such as a drive root "E:\", gets the ring
                    ' folder name appended directly. Other paths get a separator plus the name,
                    ' unless their last segment already is that name, so choosing "D:\Keys\"
                    ' followed by the ring name keeps that path and does not nest the name a
                    ' second time.
                    If Strings.Right(strKeyRing, 1) = System.IO.Path.DirectorySeparatorChar Then
                        strKeyRing = strKeyRing + c_KeyRingSubKey
                    Else
                        If System.IO.Path.GetFileName(strKeyRing) <> c_KeyRingSubKey Then
                            strKeyRing = strKeyRing & System.IO.Path.DirectorySeparatorChar & c_KeyRingSubKey
                        End If
                    End If
                    If Directory.Exists(strKeyRing) = False Then
                        Directory.CreateDirectory(strKeyRing)
                    End If
                    SetSubKeyValue(c_KeyRingSubKey, strKeyRing)
                    tbxKeyRing.Text = strKeyRing
                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "鍵ホルダ設定エラー")
        End Try

    End Function

    ''' <summary>
    ''' Shows the password form modally, with the stored administrator password preloaded, and
    ''' compares the text entered in tbxPasswordCheck against strConfigPassword. An empty entry
    ''' means the dialog was abandoned: it returns False and is not counted as a failure. On an
    ''' exception the message is shown and the result is the default False.
    ''' </summary>
    Private Function ConfigAutho() As Boolean

        Dim frmPswd As New frmPassword
        Dim blnAutho As Boolean = False
        Dim blnReWrite As Boolean = False
        Try

            With frmPswd
                .Text = "AutoCrypto_管理者認証"
                .tbxPassword.Text = strConfigPassword
                .ShowDialog()
                ' The entered text is read before the dialog is disposed, and all comparisons use
                ' this copy.
                Dim strPassword As String = .tbxPasswordCheck.Text
                .Dispose()
                If strPassword <> "" Then
                    If strPassword <> strConfigPassword Then
                        MsgBox("パスワードが違います。")
                        ' Failures are counted only when blnAuthoErrAllowance is set.
                        ' CountAuthoErr may save the settings itself, or delete them and close
                        ' this form.
                        If blnAuthoErrAllowance Then
                            CountAuthoErr()
                            blnReWrite = True
                        End If
                    Else
                        If blnAuthoErrAllowance Then
                            ' CountAuthoErrReset already saves when the count is above 0, so
                            ' setting blnReWrite here makes SaveConfigALL run a second time.
                            If intCountAuthoErr > 0 Then
                                CountAuthoErrReset()
                                blnReWrite = True
                            End If
                        End If
                        blnAutho = True
                    End If
                Else
                    blnAutho = False
                End If
                ' A reset by CountAuthoErr has deleted the settings and closed the form, and nothing
                ' is saved over it.
                If blnReWrite And Not IsDisposed Then
                    SaveConfigALL()
                End If
                Return blnAutho
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "管理者認証エラー")
        End Try

    End Function

    ''' <summary>
    ''' Checks the entry against strUserPassword and never counts failures. On success, when
    ''' blnRequestNoPassword is set and a watch is running, the time of this login is stored in
    ''' dteLastAuthoTime and the settings are saved. On an exception the result is the default
    ''' False.
    ''' </summary>
    Private Function UserAutho() As Boolean

        Dim frmPswd As New frmPassword
        Dim blnAutho As Boolean = False
        Dim blnReWrite As Boolean = False
        Try

            With frmPswd
                .Text = "AutoCrypto_ユーザー認証"
                .tbxPassword.Text = strConfigPassword
                .ShowDialog()
                Dim strPassword As String = .tbxPasswordCheck.Text
                .Dispose()
                If strPassword <> "" Then
                    If strPassword <> strUserPassword Then
                        MsgBox("パスワードが違います。")
                    Else
                        If blnRequestNoPassword Then
                            If IsFileWatching() Then
                                dteLastAuthoTime = Now
                                blnReWrite = True
                            End If
                        End If
                        blnAutho = True
                    End If
                Else
                    blnAutho = False
                End If
                If blnReWrite Then
                    SaveConfigALL()
                End If
                Return blnAutho
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ユーザー認証エラー")
        End Try

    End Function

    ''' <summary>
    ''' Skips the password dialog entirely when SkipDecryptAutho returns True; otherwise the result
    ''' is that of UserAutho. An exception gives False.
    ''' </summary>
    Private Function DecryptUserAutho() As Boolean

        Try
            If SkipDecryptAutho() Then
                Return True
            Else
                If UserAutho() Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reloads the configuration first, so the failure count compared here is the stored one, not
    ''' the in-memory value. If the configuration folder or the settings cannot be read, it shows a
    ''' message and closes the form.
    ''' </summary>
    Private Sub CountAuthoErr()

        Try
            If GetConfigFolder() <> "" Then
                If LoadConfig() Then
                    ' Example with intAuthoErrAllowance = 5: stored counts 0 to 2 are silently
                    ' raised to 1 to 3. A count of 3 gets a warning and becomes 4. The next
                    ' failure, at 4, triggers the reset.
                    If intCountAuthoErr < intAuthoErrAllowance - 2 Then
                        intCountAuthoErr = intCountAuthoErr + 1
                        lblCountAuthoErr.Text = "現在の認証失敗: " & intCountAuthoErr & " 回"
                        SaveConfigALL()
                    ElseIf intCountAuthoErr < intAuthoErrAllowance - 1 Then
                        Dim strMsg As String = "もう一度認証に失敗すると設定がリセットされるのでご注意下さい。"
                        MsgBox(strMsg, MsgBoxStyle.Information, Me.Text)
                        intCountAuthoErr = intCountAuthoErr + 1
                        lblCountAuthoErr.Text = "現在の認証失敗: " & intCountAuthoErr & " 回"
                        SaveConfigALL()
                    Else
                        Dim strMsg As String = "認証に失敗した回数が許容限度に達しました。" + _
                            "設定をリセットしてプログラムを終了します。"
                        MsgBox(strMsg, MsgBoxStyle.Critical, Me.Text)
                        ' The reset deletes the configuration key file inside the key ring and the
                        ' configuration file. It then stops any running watch and closes the form;
                        ' ConfigAutho checks IsDisposed afterwards.
                        If File.Exists(strKeyRing & System.IO.Path.DirectorySeparatorChar & c_ConfigKey) Then
                            File.Delete(strKeyRing & System.IO.Path.DirectorySeparatorChar & c_ConfigKey)
                        End If
                        If File.Exists(strConfigFile) Then
                            File.Delete(strConfigFile)
                        End If
                        If blnWatching Then
                            EndFileWatch()
                        End If
                        Me.Close()
                    End If
                Else
                    Dim strMsg As String = "設定を取得できません。プログラムを終了します。"
                    MsgBox(strMsg, MsgBoxStyle.Critical, Me.Text)
                    Me.Close()
                End If
            Else
                Dim strMsg As String = "設定保存フォルダを取得できません。プログラムを終了します。"
                MsgBox(strMsg, MsgBoxStyle.Critical, Me.Text)
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ユーザー認証失敗回数加算エラー")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the count and label and saves only when the count is above 0, so a count of 0 causes
    ''' no write.
    ''' </summary>
    Private Sub CountAuthoErrReset()

        Try
            If intCountAuthoErr > 0 Then
                intCountAuthoErr = 0
                lblCountAuthoErr.Text = ""
                SaveConfigALL()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ユーザー認証失敗回数リセットエラー")
        End Try

    End Sub

End Class
