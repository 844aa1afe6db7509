' Creates Windows shortcuts to AutoCrypto.exe through the late-bound WScript.Shell COM object, and
' can start AutoCrypto when the form closes. One button lets the user pick any folder in a folder
' dialog. Another writes shortcuts into the Startup, Desktop and SendTo folders chosen by check
' boxes. Both paths aim the shortcut at AutoCrypto.exe in this program's own folder, held in the
' shared strAppDirectory field, which each path sets before it builds a shortcut. Closing the form
' offers to launch AutoCrypto only when no process with that name is running.
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Drawing.Drawing2D
Imports System.net

Public Class Form1

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化処理を追加してください。

    End Sub

    ''' <summary>
    ''' The same name serves as the process name searched for, the message box title and the command
    ''' passed to Shell.
    ''' </summary>
    Const c_AppName As String = "AutoCrypto"
    ''' <summary>
    ''' Set by btnMakeDefault_Click before MakeDefault runs, and by MakeShortcut itself, because
    ''' MakeDefault reads it without setting it.
    ''' </summary>
    Dim strAppDirectory As String

    ''' <summary>
    ''' Exceptions are swallowed here; MakeShortcut already reports its own failures.
    ''' </summary>
    Private Sub btnMakeShortcut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMakeShortcut.Click
        Try
            If MakeShortcut() = True Then
                MsgBox("AutoCryptoのショートカットを作成しました。")
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Returns False when the dialog is cancelled. A caught exception shows that the shortcut was
    ''' not made and also ends with the default False.
    ''' </summary>
    Private Function MakeShortcut() As Boolean
        ' Late binding: the members used on myWSH and myShortcut are resolved only at run time.
        Dim myWSH = CreateObject("WScript.Shell")

        Try
            Dim strShortcutFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            strAppDirectory = Application.ExecutablePath
            ' Cuts the path at its last separator to leave only the folder, e.g.
            ' "C:\Tools\ShortcutMaker.exe" has its last separator at position 9, so Mid keeps the
            ' first 8 characters, "C:\Tools".
            strAppDirectory = Mid(strAppDirectory, 1, InStrRev(strAppDirectory, System.IO.Path.DirectorySeparatorChar) - 1)
            With fdlgWatchFolder
                ' The dialog opens on the desktop, and that path is replaced only when the user
                ' confirms with OK.
                .SelectedPath = strShortcutFolder
                .Description = "AutoCryptoのショートカットを作成する場所を選択して下さい。" & vbCrLf & "作成したショートカットにファイルをドラッグアンドドロップすると暗号化/復号化します。"
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    strShortcutFolder = .SelectedPath
                    Dim myShortcut
                    myShortcut = myWSH.CreateShortcut(strShortcutFolder & System.IO.Path.DirectorySeparatorChar & "AutoCrypto.lnk")
                    With myShortcut
                        .TargetPath = strAppDirectory & System.IO.Path.DirectorySeparatorChar & "AutoCrypto.exe"
                        ' In WSH shortcuts, window style 1 opens the program in a normal window.
                        .WindowStyle = 1
                        ' ", 0" takes the first icon stored in AutoCrypto.exe.
                        .IconLocation = strAppDirectory & System.IO.Path.DirectorySeparatorChar & "AutoCrypto.exe, 0"
                        .Description = "自動暗号化ツール"
                        ' The working directory is the folder that holds the shortcut, not the
                        ' folder of the executable.
                        .WorkingDirectory = strShortcutFolder
                        .Save()
                    End With
                    Return True
                Else
                    Return False
                End If
            End With


        Catch ex As Exception
            MsgBox("ショートカットを作成できませんでした。")
        End Try

    End Function

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' If CountProcessModule fails, it shows the error and returns the default 0, so the launch
        ' is still offered.
        If CountProcessModule(c_AppName) = 0 Then
            If MsgBox("AutoCryptoを起動します。", MsgBoxStyle.OKCancel, c_AppName) = MsgBoxResult.Ok Then
                ' Shell throws when AutoCrypto is not beside this program; the form still closes.
                Try
                    Shell(c_AppName, AppWinStyle.NormalNoFocus)
                Catch ex As Exception
                    MsgBox("AutoCryptoを起動できませんでした。" & vbCrLf & ex.Message, MsgBoxStyle.Critical, c_AppName)
                End Try
            End If
        End If
        ' The form closes whether or not AutoCrypto was started.
        Me.Close()

    End Sub

    Private Sub btnMakeDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMakeDefault.Click
        Dim strFolderNames As String = ""

        Try
            strAppDirectory = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
            If System.IO.File.Exists(strAppDirectory & System.IO.Path.DirectorySeparatorChar & "AutoCrypto.exe") = False Then
                MsgBox("AutoCryptoとこのプログラム(ShortcutMaker.exe)は同じフォルダに配置する必要があります。作成できません。")
                Exit Sub
            End If
            ' The first check starts the text, and the others append to it, e.g. Startup and
            ' SendTo checked give 「スタートアップ」「送るメニュー」. An empty result means no box is checked.
            If chkStartup.Checked Then strFolderNames = "「スタートアップ」"
            If chkDesktop.Checked Then strFolderNames &= "「デスクトップ」"
            If chkSendTo.Checked Then strFolderNames &= "「送るメニュー」"
            If strFolderNames <> "" Then
                If MsgBox(strFolderNames & "にショートカットを作成します。", MsgBoxStyle.OKCancel, c_AppName) = MsgBoxResult.Ok Then
                    ' A False result can follow partial success: shortcuts saved before the
                    ' failing folder stay in place.
                    If MakeDefault() = True Then
                        MsgBox(strFolderNames & "にショートカットを作成しました。")
                        Exit Sub
                    Else
                        MsgBox("ショートカットを作成できませんでした。")
                        Exit Sub
                    End If
                End If
            Else
                MsgBox("作成する推奨ショートカットにチェックして下さい。")
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Writes one AutoCrypto.lnk with identical settings into each checked folder, in the order
    ''' Startup, Desktop, SendTo. The first exception stops the remaining folders and yields False.
    ''' </summary>
    Private Function MakeDefault() As Boolean
        Dim myWSH = CreateObject("WScript.Shell")

        Try
            Dim strShortcutFolder As String
            If chkStartup.Checked = True Then
                strShortcutFolder = Environment.GetFolderPath(Environment.SpecialFolder.Startup)
                Dim myShortcut
                myShortcut = myWSH.CreateShortcut(strShortcutFolder & System.IO.Path.DirectorySeparatorChar & "AutoCrypto.lnk")
                With myShortcut
                    .TargetPath = strAppDirectory & System.IO.Path.DirectorySeparatorChar & "AutoCrypto.exe"
                    .WindowStyle = 1
                    .IconLocation = strAppDirectory & System.IO.Path.DirectorySeparatorChar & "AutoCrypto.exe, 0"
                    .Description = "自動暗号化ツール"
                    .WorkingDirectory = strShortcutFolder
                    .Save()
                End With
            End If
            If chkDesktop.Checked = True Then
                strShortcutFolder = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                Dim myShortcut
                myShortcut = myWSH.CreateShortcut(strShortcutFolder & System.IO.Path.DirectorySeparatorChar & "AutoCrypto.lnk")
                With myShortcut
                    .TargetPath = strAppDirectory & System.IO.Path.DirectorySeparatorChar & "AutoCrypto.exe"
                    .WindowStyle = 1
                    .IconLocation = strAppDirectory & System.IO.Path.DirectorySeparatorChar & "AutoCrypto.exe, 0"
                    .Description = "自動暗号化ツール"
                    .WorkingDirectory = strShortcutFolder
                    .Save()
                End With
            End If
            If chkSendTo.Checked = True Then
                strShortcutFolder = Environment.GetFolderPath(Environment.SpecialFolder.SendTo)
                Dim myShortcut
                myShortcut = myWSH.CreateShortcut(strShortcutFolder & System.IO.Path.DirectorySeparatorChar & "AutoCrypto.lnk")
                With myShortcut
                    .TargetPath = strAppDirectory & System.IO.Path.DirectorySeparatorChar & "AutoCrypto.exe"
                    .WindowStyle = 1
                    .IconLocation = strAppDirectory & System.IO.Path.DirectorySeparatorChar & "AutoCrypto.exe, 0"
                    .Description = "自動暗号化ツール"
                    .WorkingDirectory = strShortcutFolder
                    .Save()
                End With
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the number of running processes with the given name. If the lookup throws, the
    ''' message is shown and the function returns the default 0.
    ''' </summary>
    Private Function CountProcessModule(ByVal strProcessModule As String) As Integer
        Try
            ' When no process has this name, GetProcessesByName returns an empty array. UBound of
            ' an empty array is -1, so the count comes out as 0.
            'プロセス数
            Return UBound(System.Diagnostics.Process.GetProcessesByName(strProcessModule)) + 1
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "起動プロセスモジュール数取得エラー")
        End Try
    End Function

End Class
