' Reads the command line, picks a start mode, prepares the shared configuration form, and then
' either shows that form or runs a file action without showing it. Mode 0 (no file) opens the
' form. Modes 1, 2 and 3 come from the /O, /D and /E flags followed by a file. Mode 4 covers bare
' files, which are encrypted or decrypted one by one. The folder, keyring and config-folder checks
' must come before the mode dispatch, because a missing keyring or config folder aborts every mode
' except 0.
Option Explicit On 

Public Class clsStartUp

    ''' <summary>
    ''' These flags are matched only against the first real argument, CmdLineArgs(1), and the file
    ''' is then expected in CmdLineArgs(2).
    ''' </summary>
    Private Const c_CommandLineArgsDecrypt As String = "/D"
    Private Const c_CommandLineArgsEncrypt As String = "/E"
    Private Const c_CommandLineArgsOpen As String = "/O"
    ''' <summary>
    ''' Used only in the limit messages. The queue checks below compare against the literal 6, which
    ''' lets queue positions below 6 (up to five files) proceed.
    ''' </summary>
    Private Const c_SimulOpenLimit As Integer = 5

    Public Shared Sub Main(ByVal CmdArgs() As String)

        ' This single form instance holds every setting the later calls read, and it is also the
        ' window shown in mode 0.
        Dim sec As frmConfig = New frmConfig

        Dim strArg As String
        Dim intPreparationStatus As Integer
        Dim arg As Integer
        Dim Mode As Integer = 0
        Dim NumberOfArguments As Integer
        Dim CmdLineArgs() As String
        Dim FilePath As String = ""

        NumberOfArguments = 0

        Dim blnIsHoldSourceDec As Boolean
        Try
            ' Element 0 is the executable path, so the count includes it. For example, "app.exe /O
            ' a.pdf" gives 3.
            CmdLineArgs = Environment.GetCommandLineArgs()

            For Each strArg In CmdLineArgs
                NumberOfArguments = NumberOfArguments + 1

            Next
            '2007.07.11 複数のファイルのドラッグ＆ドロップに備えて
            '本処理は基本的に関係なし。
            If Not Environment.CommandLine.Length < 3 Then

                ' With three or more entries, a flag may be present. Only CmdLineArgs(2) is used
                ' as the file in the flag modes.
                If NumberOfArguments >= 3 Then


                    If CmdLineArgs(1) = c_CommandLineArgsOpen Then
                        ' A missing file gives mode 9, which processes nothing.
                        If Not System.IO.File.Exists(CmdLineArgs(2)) Then
                            Mode = 9
                        Else
                            'Commandlineからアプリが起動 /O file.pdf
                            Mode = 1
                        End If
                        FilePath = CmdLineArgs(2)

                    ElseIf CmdLineArgs(1) = c_CommandLineArgsDecrypt Then
                        If Not System.IO.File.Exists(CmdLineArgs(2)) Then
                            Mode = 9
                        Else
                            'Commandlineからアプリが起動 /D file.pdf
                            Mode = 2
                        End If
                        FilePath = CmdLineArgs(2)

                    ElseIf CmdLineArgs(1) = c_CommandLineArgsEncrypt Then
                        If Not System.IO.File.Exists(CmdLineArgs(2)) Then
                            Mode = 9
                        Else
                            'Commandlineからアプリが起動 /E file.pdf
                            Mode = 3
                        End If
                        FilePath = CmdLineArgs(2)
                    Else
                        If Not System.IO.File.Exists(CmdLineArgs(1)) Then
                            Mode = 9
                        End If
                        'Commandlineからアプリが起動 file.pdf
                        Mode = 4
                    End If
                ElseIf NumberOfArguments = 2 Then

                    ' Exactly two entries means one file with no flag. On an OS that IsSupportOS
                    ' rejects, the user must confirm or startup ends.
                    If sec.IsSupportOS() = False Then
                        If MsgBox("お使いのパソコンでは、この動作でファイル名が変わる可能性があります。" & vbCrLf & _
                                  "その場合は、" & frmConfig.c_AppName & "を起動して画面にドラッグ＆ドロップして下さい。" & vbCrLf & vbCrLf & _
                                  "続行しますか？", MsgBoxStyle.OkCancel, frmConfig.c_AppName) <> MsgBoxResult.Ok Then
                            Exit Sub
                        End If
                    End If

                    Mode = 4
                ElseIf NumberOfArguments = 1 Then
                    ' Nothing to do
                    Mode = 0
                End If

            End If

            sec.strCurrentDirectory = System.Windows.Forms.Application.ExecutablePath       'カレントディレクトリの取得
            ' Cuts at the last directory separator to keep the folder. For example, "C:\App\x.exe"
            ' has its last separator at position 7, so Mid keeps 6 characters: "C:\App".
            sec.strCurrentDirectory = Mid(sec.strCurrentDirectory, 1, InStrRev(sec.strCurrentDirectory, System.IO.Path.DirectorySeparatorChar) - 1)
            ' From here relative paths resolve against the executable's folder, while the
            ' File.Exists checks above used the caller's folder, so the file paths are made full
            ' against the caller's folder first.
            If FilePath <> "" Then FilePath = System.IO.Path.GetFullPath(FilePath)
            ' Mode 4 may carry several files, so every argument from index 1 is made absolute, not
            ' just FilePath.
            If Mode = 4 Then
                For arg = 1 To CmdLineArgs.GetUpperBound(0)
                    CmdLineArgs(arg) = System.IO.Path.GetFullPath(CmdLineArgs(arg))
                Next
            End If
            ' This must come after the GetFullPath calls. Otherwise the relative paths would be
            ' resolved against the executable's folder.
            ChDir(sec.strCurrentDirectory)   'カレントディレクトリの変更

            ' When this returns False, the form's blnAllowAllFunction flag is cleared before any
            ' mode runs.
            If sec.AllowStartWatch() = False Then
                sec.blnAllowAllFunction = False
            End If

            sec.strAppUser = Environment.UserName
            sec.strKeyRing = sec.GetKeyRing() 'Keyring顧客名

            ' An empty keyring stops only file actions. Mode 0 still reaches the form.
            If sec.strKeyRing = "" Then
                If Mode <> 0 Then
                    MsgBox("鍵ホルダは現在使用できません。起動を中止します")
                    Exit Sub
                End If
            End If
            'もし十分な情報がなくても、ほんの少しのReadの動作なら許可しましょうよ 2009.02.05
            sec.strConfigFolder = sec.GetConfigFolder() 'Config Folder str
            ' The same rule applies to the config folder: only a nonzero mode aborts on an empty
            ' value.
            If sec.strConfigFolder = "" Then
                If Mode <> 0 Then
                    MsgBox("設定ファイルを保存したフォルダは現在使用できません。起動を中止します")
                    Exit Sub
                End If
            End If

            ' The mode is stored on the form before Application.Run, so the form can read it at
            ' startup.
            sec.intStartMode = Mode
            If Mode = 0 Then

                ' This blocks until the form closes, and Main then returns without processing any
                ' file.
                System.Windows.Forms.Application.Run(sec)

                Exit Sub
            End If


            ' Status 1 ends startup. Only status 2 reaches the mode dispatch, and any other value
            ' falls through and does nothing.
            intPreparationStatus = sec.GetPreparationStatus() '設定や鍵の準備ができていない場合は終了
            If intPreparationStatus = 1 Then
                Exit Sub
            ElseIf intPreparationStatus = 2 Then
                ' 設定と鍵の準備ができていたら
                blnIsHoldSourceDec = sec.blnHoldSourceDec

                Dim intOpenStatus As Integer
                Select Case Mode
                    Case 1 'Open
                        'Open

                        If sec.SaveOpenQueue(FilePath) = True Then
                            ' The file is queued first, and its queue position then decides
                            ' whether it may proceed.
                            intOpenStatus = sec.GetOpenQueueOrder(FilePath)
                            ' When ValidLastAotho is False, only queue position 1 proceeds, and
                            ' position 2 gets the single-file message.
                            If sec.ValidLastAotho() = False Then
                                If intOpenStatus = 1 Then
                                    sec.strFilePathForDecryptOpen = FilePath
                                    ' A False result leaves the Select, which here also ends Main.
                                    If sec.DecryptOpen(FilePath) = False Then
                                        Exit Select
                                    End If
                                ElseIf intOpenStatus = 2 Then
                                    MsgBox("ユーザー認証が必要な時は複数のファイルを同時に開くことができません" & vbCrLf & _
                                            "制限を超えるファイルの起動を中止しました。", MsgBoxStyle.SystemModal, frmConfig.c_AppName)
                                    Exit Sub
                                Else
                                    Exit Sub
                                End If

                            Else
                                ' When ValidLastAotho is True, positions 1 to 5 open. Position 6
                                ' gets the limit message.
                                If intOpenStatus < 6 Then
                                    sec.strFilePathForDecryptOpen = FilePath
                                    sec.DecryptOpen(FilePath)
                                ElseIf intOpenStatus = 6 Then
                                    MsgBox("複数選択して同時に開くファイルは「" & c_SimulOpenLimit & "」つに制限されています。" & vbCrLf & _
                                            "制限を超えるファイルの起動を中止しました。", MsgBoxStyle.SystemModal, frmConfig.c_AppName)
                                    Exit Sub
                                Else
                                    ' Positions above 6 remove their own queue entry and stop
                                    ' silently.
                                    sec.DeleteOpenQueue(FilePath)
                                    Exit Sub
                                End If
                            End If

                        End If
                    Case 2 'Decrypt

                        ' Same queue rules as mode 1, except that the file is decrypted instead of
                        ' opened, with the hold-source setting read from the form.
                        If sec.SaveOpenQueue(FilePath) = True Then
                            intOpenStatus = sec.GetOpenQueueOrder(FilePath)
                            If sec.ValidLastAotho() = False Then
                                If intOpenStatus = 1 Then
                                    sec.DecryptFile(FilePath, blnIsHoldSourceDec)
                                ElseIf intOpenStatus = 2 Then
                                    MsgBox("ユーザー認証が必要な時はこのアクションで複数のファイルを同時に復号化できません" & vbCrLf & _
                                            "制限を超えるファイルの復号化を中止しました。", MsgBoxStyle.SystemModal, frmConfig.c_AppName)
                                    Exit Sub
                                Else
                                    Exit Sub
                                End If

                            Else
                                If intOpenStatus < 6 Then
                                    sec.DecryptFile(FilePath, blnIsHoldSourceDec)
                                ElseIf intOpenStatus = 6 Then
                                    MsgBox("複数選択して同時に復号化できるファイルは「" & c_SimulOpenLimit & "」つに制限されています。" & vbCrLf & _
                                            "制限を超えるファイルの復号化を中止しました。", MsgBoxStyle.SystemModal, frmConfig.c_AppName)
                                    Exit Sub
                                Else
                                    sec.DeleteOpenQueue(FilePath)
                                    Exit Sub

                                End If
                            End If

                        End If

                    Case 3 'Encrypt

                        ' The /E mode encrypts only the one file in CmdLineArgs(2), without the
                        ' queue checks.
                        sec.EncryptFile(FilePath, False, True) 'Only One File.

                    Case 4 'Encrypt/Decrypt

                        ' Each file's direction is chosen separately. A file IsEncrypted reports
                        ' as encrypted is decrypted, and any other file is encrypted.
                        For arg = 1 To CmdLineArgs.GetUpperBound(0)

                            FilePath = CmdLineArgs(arg)
                            If sec.IsEncrypted(FilePath) = False Then
                                sec.EncryptFile(FilePath, False, True)
                            Else
                                sec.DecryptFile(FilePath, blnIsHoldSourceDec)
                            End If
                        Next
                End Select


            End If
        Catch ex As Exception
            ' Any exception in the startup sequence is shown with this title, and Main returns.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "起動エラー")
            Exit Sub
        End Try


    End Sub
End Class
