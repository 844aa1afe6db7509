' Provides one reusable input dialog whose mode is picked entirely by the caller-set form title:
' each title gets its own labels and visibility in the Load handler and its own validation in the
' OK handler. Two text boxes carry the input: tbxPassword is the first field, and tbxPasswordCheck
' is either a confirmation copy or the only field when the first is hidden. intClosingMode records
' how the dialog ended: 1 only after OK validation passes, otherwise 0. The Closing handler uses
' it to wipe the second box on any non-OK exit.
Imports System.Text.RegularExpressions

Public Class frmPassword

	' 定数
	Private Const c_FormTitle As String = "AutoCrypto"
	''' <summary>
	''' Combo entry that means decrypting with a password alone, without a key; the retry mode
	''' compares cbxDecryptKey.Text against it.
	''' </summary>
	Private Const c_PasswordKey As String = "なし"
	''' <summary>
	''' Toggle caption shown while the password box is disabled, offering to enable it;
	''' c_AutoPwdText is shown while it is enabled.
	''' </summary>
	Private Const c_InputPwdText As String = "パスワード入力"
	Private Const c_AutoPwdText As String = "自動入力に戻す"

	' 公開変数
	Public strPasswordKey As String = c_PasswordKey
	''' <summary>
	''' 1 means OK passed validation; 0 is set by Load and Cancel, so closing through the title bar
	''' also counts as a cancel.
	''' </summary>
	Public intClosingMode As Integer

	' 非公開変数
	Private strImportant As String = vbCrLf & _
									"* * * * * * * * * * * *  重     要  * * * * * * * * * * * *" & vbCrLf & vbCrLf & _
									"[鍵パスワードとは]" & vbCrLf & _
									"当ソフトでは鍵と鍵パスワードを使用して暗号化します。" & vbCrLf & _
									"正しい鍵と鍵パスワードを使用しないと復号化できません。" & vbCrLf & vbCrLf & _
									"[鍵を作成するとき]" & vbCrLf & _
									"鍵を作成するときは8桁の英数文字を鍵パスワードに入力して下さい。" & vbCrLf & vbCrLf & _
									"[鍵をインポートするとき]" & vbCrLf & _
									"鍵をインポートするときは鍵作成時の鍵パスワードを入力して下さい。" & vbCrLf & vbCrLf & _
									"[鍵パスワードを忘れたとき]" & vbCrLf & _
									"入力した鍵パスワードは暗号化して保存されています。" & vbCrLf & _
									"鍵パスワードを忘れた時は設定ロックを解除してから「鍵の管理」タブ" & vbCrLf & _
									"「パスワード表示(P)」ボタンをクリックして確認することができます。"

	''' <summary>
	''' Dispatches on the form title with no Case Else, so an unrecognised title makes OK do nothing
	''' and the dialog stays open. Every failing check shows a message, focuses the offending
	''' control and leaves the form open.
	''' </summary>
	Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
											Handles btnOK.Click

		Dim strPassword As String = tbxPassword.Text
		Dim strPasswordCheck As String = tbxPasswordCheck.Text

		' フォームのタイトルから動作指定
		Select Case Me.Text

			' Authentication modes only require the box to be non-empty; nothing here compares the
			' entry against a stored value.
			Case "AutoCrypto_ユーザー認証"

				If Not PasswordInputCheck(strPasswordCheck) Then
					MsgBox("ユーザー認証パスワードを入力して下さい。")
					tbxPasswordCheck.Focus()
					Exit Sub
				Else
					intClosingMode = 1
					Me.Close()
				End If

			Case "AutoCrypto_管理者認証"

				If Not PasswordInputCheck(strPasswordCheck) Then
					MsgBox("設定パスワードを入力して下さい。")
					tbxPasswordCheck.Focus()
					Exit Sub
				Else
					intClosingMode = 1
					Me.Close()
				End If

			Case "AutoCrypto_ライセンス認証"

				If Not PasswordInputCheck(strPasswordCheck) Then
					MsgBox("ライセンスキーを入力して下さい。")
					tbxPasswordCheck.Focus()
					Exit Sub
				End If

				' The expected key is the text of tbxPassword, which Load hides for this mode, so
				' a match is only possible if that box already holds the same text.
				If strPasswordCheck = strPassword Then
					intClosingMode = 1
					Me.Close()
				Else
					MsgBox("ライセンスキーが正しくありません")
				End If

			Case "AutoCrypto_鍵インポート"

				If Not PasswordInputCheck(strPassword) Then
					MsgBox("鍵パスワードを入力して下さい。" & strImportant)
					tbxPassword.Focus()
					Exit Sub
				End If

				If Not PasswordInputCheck(strPasswordCheck) Then
					MsgBox("確認入力して下さい。")
					tbxPasswordCheck.Focus()
					Exit Sub
				End If

				' The format rule is checked before equality. Example: "abcd1234" then "abcd12"
				' reports the format error, while "abcd1234" then "abcd5678" reports a
				' confirmation mismatch. Because equality is required, passing the rule on the
				' confirmation also makes the first entry valid.
				If PasswordIsValid(strPasswordCheck) Then
					If PasswordCheck(strPassword, strPasswordCheck) Then
						intClosingMode = 1
						tbxPassword.Focus()
						Me.Close()
					Else
						MsgBox("確認入力が正しくありません")
						tbxPasswordCheck.Focus()
						Exit Sub
					End If
				Else
					MsgBox("鍵パスワードには8桁の英数文字を入力してください。")
					tbxPasswordCheck.Focus()
					Exit Sub
				End If

			' Same sequence as key import: non-empty first box, non-empty confirmation,
			' 8-character rule, then equality.
			Case "AutoCrypto_鍵作成"

				If Not PasswordInputCheck(strPassword) Then
					MsgBox("鍵パスワードを入力して下さい。" & strImportant)
					tbxPassword.Focus()
					Exit Sub
				End If

				If Not PasswordInputCheck(strPasswordCheck) Then
					MsgBox("確認入力して下さい。")
					tbxPasswordCheck.Focus()
					Exit Sub
				End If

				If PasswordIsValid(strPasswordCheck) Then
					If PasswordCheck(strPassword, strPasswordCheck) Then
						intClosingMode = 1
						Me.Close()
					Else
						MsgBox("確認入力が正しくありません")
						tbxPasswordCheck.Focus()
						Exit Sub
					End If
				Else
					MsgBox("鍵パスワードには8桁の英数文字を入力してください。")
					tbxPasswordCheck.Focus()
					Exit Sub
				End If

			Case "AutoCrypto_パスワードで暗号化"

				If Not PasswordInputCheck(strPassword) Then
					MsgBox("暗号化に使用するパスワードを入力して下さい。" & strImportant)
					tbxPassword.Focus()
					Exit Sub
				End If

				If Not PasswordInputCheck(strPasswordCheck) Then
					MsgBox("確認入力して下さい。")
					tbxPasswordCheck.Focus()
					Exit Sub
				End If

				If PasswordIsValid(strPasswordCheck) Then
					If PasswordCheck(strPassword, strPasswordCheck) Then
						intClosingMode = 1
						tbxPassword.Focus()
						Me.Close()
					Else
						MsgBox("確認入力が正しくありません")
						tbxPasswordCheck.Focus()
						Exit Sub
					End If
				Else
					MsgBox("暗号化に使用するパスワードは8桁の英数文字を入力してください。")
					tbxPasswordCheck.Focus()
					Exit Sub
				End If

			' Only the second box is used here, with no confirmation, but the 8-character rule
			' still applies.
			Case "AutoCrypto_パスワードで復号化"

				If Not PasswordInputCheck(strPasswordCheck) Then
					MsgBox("復号化に使用するパスワードを入力して下さい。")
					tbxPasswordCheck.Focus()
					Exit Sub
				End If

				If PasswordIsValid(strPasswordCheck) Then
					intClosingMode = 1
					Me.Close()
				Else
					MsgBox("パスワードの入力規則に従っていません")
					tbxPasswordCheck.Focus()
					Exit Sub
				End If

			' The name and description are only checked for presence, with no format rule; the
			' public-key edit mode below repeats this.
			Case "AutoCrypto_公開鍵インポート"

				If Not PasswordInputCheck(strPassword) Then
					MsgBox("公開鍵名を入力して下さい。")
					tbxPassword.Focus()
					Exit Sub
				End If

				If Not PasswordInputCheck(strPasswordCheck) Then
					MsgBox("詳細情報を入力して下さい。")
					tbxPasswordCheck.Focus()
					Exit Sub
				End If

				intClosingMode = 1
				Me.Close()

			Case "AutoCrypto_公開鍵登録変更"

				If Not PasswordInputCheck(strPassword) Then
					MsgBox("公開鍵名を入力して下さい。")
					tbxPassword.Focus()
					Exit Sub
				End If

				If Not PasswordInputCheck(strPasswordCheck) Then
					MsgBox("詳細情報を入力して下さい。")
					tbxPasswordCheck.Focus()
					Exit Sub
				End If

				intClosingMode = 1
				Me.Close()

			' Password changes require presence and equality but skip PasswordIsValid, so any
			' length is accepted.
			Case "AutoCrypto_ユーザーパスワード変更"

				If Not PasswordInputCheck(strPassword) Then
					MsgBox("新しいユーザー認証パスワードを入力して下さい。")
					tbxPassword.Focus()
					Exit Sub
				End If

				If Not PasswordInputCheck(strPasswordCheck) Then
					MsgBox("確認入力して下さい。")
					tbxPasswordCheck.Focus()
					Exit Sub
				End If

				If PasswordCheck(strPassword, strPasswordCheck) Then
					intClosingMode = 1
					Me.Close()
				Else
					MsgBox("確認入力が正しくありません")
					tbxPasswordCheck.Focus()
					Exit Sub
				End If

			Case "AutoCrypto_設定パスワード変更"

				If Not PasswordInputCheck(strPassword) Then
					MsgBox("新しい設定パスワードを入力して下さい。")
					tbxPassword.Focus()
					Exit Sub
				End If

				If Not PasswordInputCheck(strPasswordCheck) Then
					MsgBox("確認入力して下さい。")
					tbxPasswordCheck.Focus()
					Exit Sub
				End If

				If PasswordCheck(strPassword, strPasswordCheck) Then
					intClosingMode = 1
					Me.Close()
				Else
					MsgBox("確認入力が正しくありません")
					tbxPasswordCheck.Focus()
					Exit Sub
				End If

			' A key must be chosen first. The password box is validated only while it is enabled;
			' a disabled box lets OK proceed without any password.
			Case "AutoCrypto_復号化再試行"

				If cbxDecryptKey.Text = "" Then
					MsgBox("鍵を選択して下さい。")
					cbxDecryptKey.Focus()
					Exit Sub
				End If

				If tbxPasswordCheck.Enabled = True Then
					' 鍵パスワードを入力する時
					If Not PasswordInputCheck(strPasswordCheck) Then
						' An enabled toggle means a real key is selected and password entry was
						' switched on; a disabled toggle means c_PasswordKey is selected.
						If btnInputPswd.Enabled Then
							MsgBox("鍵パスワードを入力して下さい。")
						Else
							MsgBox("復号化に使用するパスワードを入力して下さい。")
						End If
						tbxPasswordCheck.Focus()
						Exit Sub
					End If

					If PasswordIsValid(strPasswordCheck) Then
						intClosingMode = 1
						Me.Close()
					Else
						MsgBox("パスワードの入力規則に従っていません")
						tbxPasswordCheck.Focus()
						Exit Sub
					End If
				Else
					' パスワードを使用しない復号化を試みる時
					intClosingMode = 1
					Me.Close()
				End If

		End Select


	End Sub

	''' <summary>
	''' Closes with mode 0. The Closing handler then clears the second box, and the public-key
	''' import mode also clears the name field here.
	''' </summary>
	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
											Handles btnCancel.Click

		If Me.Text = "AutoCrypto_公開鍵インポート" Then
			' 公開鍵インポートでは公開鍵名と詳細説明を一旦クリア
			tbxPassword.Text = ""
			tbxPasswordCheck.Text = ""
		End If

		intClosingMode = 0
		Me.Close()

	End Sub

	''' <summary>
	''' False for "" and, under VB string comparison, for Nothing as well.
	''' </summary>
	Private Function PasswordInputCheck(ByVal strInput As String) As Boolean

		If strInput <> "" Then Return True
		Return False

	End Function

	''' <summary>
	''' True only when the confirmation is non-empty and equal to the first entry with a
	''' case-sensitive comparison; "" against "" returns False.
	''' </summary>
	Private Function PasswordCheck(ByVal strPassword As String, ByVal strPasswordCheck As String) As Boolean

		If strPasswordCheck <> "" Then
			If strPassword = strPasswordCheck Then
				Return True
			Else
				Return False
			End If
		End If

		Return False

	End Function

	''' <summary>
	''' The pattern requires exactly 8 word characters (letters, digits or underscore, Unicode
	''' included) and tolerates surrounding whitespace. " ab12cd34 " passes, while "ab12cd3" (7),
	''' "ab12cd345" (9) and "ab-2cd34" fail.
	''' </summary>
	Private Function PasswordIsValid(ByVal strPassword As String) As Boolean

		'パスワード規則は8桁の英数文字必須
		If Regex.IsMatch(strPassword, "^\s*(\w){8}\s*$") Then
			Return True
		End If

		Return False

	End Function

	Private Sub frmPassword_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
											Handles MyBase.Load

		' Resetting here makes any exit other than a validated OK read as cancelled.
		intClosingMode = 0

		Me.Activate()

		Select Case Me.Text

			' The wider, centred lblPassword serves as an instruction line, and hiding tbxPassword
			' leaves only the second box, which matches OK reading only strPasswordCheck here.
			Case "AutoCrypto_ユーザー認証"

				lblPassword.Width = 240
				lblPassword.ForeColor = Color.Green
				lblPassword.TextAlign = ContentAlignment.MiddleCenter
				lblPassword.Text = "ユーザーパスワードを入力して下さい。"
				lblPassword.Visible = True
				tbxPassword.Visible = False

				lblPassword.ForeColor = Color.Green
				lblPasswordCheck.ForeColor = Color.Green
				lblPasswordCheck.Text = "ユーザーパスワード"
				tbxPasswordCheck.Focus()

			Case "AutoCrypto_管理者認証"

				lblPassword.Width = 240
				lblPassword.ForeColor = Color.Green
				lblPassword.TextAlign = ContentAlignment.MiddleCenter
				lblPassword.Text = "設定パスワードを入力して下さい。"
				lblPassword.Visible = True
				tbxPassword.Visible = False

				lblPassword.ForeColor = Color.Green
				lblPasswordCheck.ForeColor = Color.Green
				lblPasswordCheck.Text = "設定パスワード"
				tbxPasswordCheck.Focus()

			Case "AutoCrypto_ライセンス認証"

				lblPassword.Width = 240
				lblPassword.ForeColor = Color.Green
				lblPassword.TextAlign = ContentAlignment.MiddleCenter
				lblPassword.Text = "ライセンスキーを入力して下さい。"
				lblPassword.Visible = True
				tbxPassword.Visible = False

				lblPassword.ForeColor = Color.Green
				lblPasswordCheck.ForeColor = Color.Green
				lblPasswordCheck.Text = "ライセンスキー"
				' Assigning "" converts to a null Char, which turns off masking so the license key
				' is visible while typed.
				tbxPasswordCheck.PasswordChar = ""
				tbxPasswordCheck.Focus()

			Case "AutoCrypto_鍵作成"

				lblPassword.Text = "鍵パスワード"
				tbxPassword.Focus()

			Case "AutoCrypto_鍵インポート"

				lblPassword.Text = "鍵パスワード"
				tbxPassword.Focus()

			Case "AutoCrypto_パスワードで暗号化"

				tbxPassword.Focus()

			' The first box is hidden, so only tbxPasswordCheck is used, matching the OK branch
			' for this mode.
			Case "AutoCrypto_パスワードで復号化"

				tbxPassword.Visible = False

				lblPassword.Width = 240
				lblPassword.Text = "復号化に使用するパスワードを入力して下さい"
				lblPasswordCheck.Text = "復号化パスワード"
				cbxDecryptKey.Focus()

			Case "AutoCrypto_公開鍵インポート"

				lblPassword.Text = "公開鍵名"
				tbxPassword.PasswordChar = ""
				lblPasswordCheck.Text = "詳細説明"
				tbxPasswordCheck.PasswordChar = ""
				tbxPassword.Focus()

			Case "AutoCrypto_公開鍵登録変更"

				lblPassword.Text = "公開鍵名"
				tbxPassword.PasswordChar = ""
				lblPasswordCheck.Text = "詳細説明"
				tbxPasswordCheck.PasswordChar = ""
				tbxPassword.Focus()

			Case "AutoCrypto_ユーザーパスワード変更"

				lblPassword.Text = "新しいパスワード"
				lblPasswordCheck.Text = "確認入力"
				tbxPassword.Focus()

			Case "AutoCrypto_設定パスワード変更"

				lblPassword.Text = "新しいパスワード"
				lblPasswordCheck.Text = "確認入力"
				tbxPassword.Focus()

			Case "AutoCrypto_復号化再試行"

				' The extra 40 pixels make room for the three-line instruction text.
				Me.Height += 40
				lblMessage.Height += 40
				lblMessage.Text = "別の鍵で復号化を試みる場合は使用する鍵を変更して下さい。" & vbCrLf & _
								"別の鍵パスワードを試みる時は[パスワード入力をクリックします。" & vbCrLf & _
								"使用する鍵で'なし'を選択するとパスワードだけで復号化を試みます。"
				tbxPassword.Visible = False
				lblPassword.Text = "使用する鍵"
				lblPasswordCheck.Text = "鍵パスワード"
				' Mirrors the selection handler's c_PasswordKey state when the combo already shows
				' that entry at load time.
				If cbxDecryptKey.Text = c_PasswordKey Then
					tbxPasswordCheck.Enabled = True
					tbxPasswordCheck.Focus()
					btnInputPswd.Enabled = False
				End If

				cbxDecryptKey.Focus()
		End Select

	End Sub


	''' <summary>
	''' A non-OK exit wipes the second box, so no password entry survives a cancelled dialog;
	''' tbxPassword is left untouched except in the clearing done by Cancel.
	''' </summary>
	Private Sub frmPassword_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
											Handles MyBase.Closing

		If intClosingMode = 0 Then
			tbxPasswordCheck.Text = ""
		End If

	End Sub


	' 鍵作成時のラベルクリックで重要メッセージを表示
	Private Sub lblPassword_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
											Handles lblPassword.Click

		' Key creation and import show the same explanatory text that OK appends to its
		' empty-password messages.
		If Me.Text = "AutoCrypto_鍵作成" Or Me.Text = "AutoCrypto_鍵インポート" Then
			MsgBox(strImportant)
		ElseIf Me.Text = "AutoCrypto_復号化再試行" Then
			MsgBox("使用する鍵を変更して復号化を試みることができます。")
		End If

	End Sub


	''' <summary>
	''' The box's text is kept when it is disabled, but OK ignores a disabled box. The caption
	''' always names the action the next click performs.
	''' </summary>
	Private Sub btnInputPswd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
										Handles btnInputPswd.Click

		If tbxPasswordCheck.Enabled Then
			tbxPasswordCheck.Enabled = False
			cbxDecryptKey.Focus()
			btnInputPswd.Text = c_InputPwdText
		Else
			tbxPasswordCheck.Enabled = True
			tbxPasswordCheck.Focus()
			btnInputPswd.Text = c_AutoPwdText
		End If

	End Sub


	Private Sub cbxDecryptKey_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
								Handles cbxDecryptKey.SelectedValueChanged

		' Choosing c_PasswordKey means decrypting with a password alone. The password box becomes
		' mandatory, and the toggle is disabled and reset to its initial caption. Choosing a key
		' disables the box again, so the toggle's caption goes back to offering password entry.
		If cbxDecryptKey.Text = c_PasswordKey Then
			tbxPasswordCheck.Enabled = True
			tbxPasswordCheck.Focus()
			btnInputPswd.Enabled = False
			btnInputPswd.Text = c_InputPwdText
		Else
			tbxPasswordCheck.Enabled = False
			btnInputPswd.Enabled = True
			btnInputPswd.Text = c_InputPwdText
		End If

	End Sub

	''' <summary>
	''' Linear search that compares items as strings, so non-string items fail the loop's
	''' conversion. Returns the first matching index, for example 1 for "B" in {"A","B"}, or -1 when
	''' nothing matches, including an empty list.
	''' </summary>
	Private Function GetSelectedIndexInComboBox(ByVal objComboBox As ComboBox, ByVal strValue As String) As Integer

		Dim strItem As String
		For Each strItem In objComboBox.Items
			If strItem = strValue Then
				Return objComboBox.Items.IndexOf(strItem)
			End If
		Next

		Return -1

	End Function

End Class
