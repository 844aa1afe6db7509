Imports System.Diagnostics
Imports ShortcutMaker

''' <summary>
''' ShortcutMaker's three buttons. The tests run from the build folder, where AutoCrypto.exe and its
''' start script stand beside the programs, as the README starts ShortcutMaker.
''' </summary>
Public Class ShortcutMakerTests

    Private Shared ReadOnly strBinFolder As String = Path.GetDirectoryName(GetType(Form1).Assembly.Location)

    <Fact>
    Public Sub MakeWritesTheDesktopShortcutToAutoCrypto()
        ' The shortcut goes to the desktop folder. CreateDirectory does nothing when that folder
        ' already exists. Any link left from an earlier run is deleted, so the read after the
        ' Using block shows what this click wrote.
        Dim strLink As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), "AutoCrypto.lnk")
        Directory.CreateDirectory(Path.GetDirectoryName(strLink))
        If File.Exists(strLink) Then File.Delete(strLink)
        Using d As New Dialogs(), frm As New Form1()
            ' Three message boxes are expected, each closed with OK: the prompt before making a
            ' shortcut, the report that it was made, and the prompt to tick a box.
            d.Answer("にショートカットを作成します。", "OK").Answer("にショートカットを作成しました。", "OK").Answer("チェックして下さい", "OK")
            frm.Show()
            ' With the startup and SendTo boxes cleared, only the desktop box stays ticked, so the
            ' first click makes exactly one shortcut, which the count of 1 below confirms.
            frm.chkStartup.Checked = False
            frm.chkSendTo.Checked = False
            frm.btnMakeDefault.PerformClick()
            ' With the desktop box also cleared no box is ticked, so the second click only asks
            ' the user to tick one and makes nothing.
            frm.chkDesktop.Checked = False
            frm.btnMakeDefault.PerformClick()
            Assert.Equal(1, d.Texts("「デスクトップ」にショートカットを作成しました。"))
            Assert.Equal(1, d.Texts("作成する推奨ショートカットにチェックして下さい。"))
            Assert.Empty(d.Unexpected)
        End Using
        ' The .lnk file is read as text because it is a freedesktop desktop entry. Its Exec line
        ' runs AutoCrypto.exe from the build folder under mono with MONO_IOMAP=all, and %F hands
        ' the chosen files on.
        Dim strEntry As String = File.ReadAllText(strLink)
        Assert.Contains("Exec=env MONO_IOMAP=all mono """ & Path.Combine(strBinFolder, "AutoCrypto.exe") & """ %F", strEntry)
        Assert.Contains("Comment=自動暗号化ツール", strEntry)
    End Sub

    <Fact>
    Public Sub OtherPlaceWritesTheShortcutIntoThePickedFolder()
        Dim strFolder As String = NewWorkFolder()
        Using d As New Dialogs(), frm As New Form1()
            ' The folder dialog is set to return the new work folder, so Other Place writes its
            ' link there.
            d.Folder(frm.fdlgWatchFolder, strFolder).Answer("ショートカットを作成しました", "OK")
            frm.Show()
            frm.btnMakeShortcut.PerformClick()
            Assert.Empty(d.Unexpected)
        End Using
        ' The entry's Path= key must name the picked folder.
        Assert.Contains("Path=" & strFolder, File.ReadAllText(Path.Combine(strFolder, "AutoCrypto.lnk")))
    End Sub

    <Fact>
    Public Sub CloseWithoutAutoCryptoBesideItSaysSoAndCloses()
        ' The current directory becomes an empty work folder, so no AutoCrypto.exe stands beside
        ' it and the start fails.
        ChDir(NewWorkFolder())
        Using d As New Dialogs(), frm As New Form1()
            d.Answer("AutoCryptoを起動します。", "OK").Answer("起動できませんでした", "OK")
            frm.Show()
            frm.btnClose.PerformClick()
            ' The form still closes after the failed start.
            Assert.False(frm.Visible)
            Assert.Equal(1, d.Texts("AutoCryptoを起動できませんでした。"))
            Assert.Empty(d.Unexpected)
        End Using
        ' The build folder is made current again for the tests that follow.
        ChDir(strBinFolder)
    End Sub

    <Fact>
    Public Sub CloseStartsAutoCryptoWhenItIsNotRunning()
        ' The build folder holds AutoCrypto.exe, so here the start succeeds.
        ChDir(strBinFolder)
        Using d As New Dialogs(), frm As New Form1()
            d.Answer("AutoCryptoを起動します。", "OK")
            frm.Show()
            frm.btnClose.PerformClick()
            Assert.False(frm.Visible)
            Assert.Empty(d.Unexpected)
        End Using
        ' Mono names another program's process after its host (mono-sgen), so the start is found
        ' by its command line.
        Dim prsStarted As Process = Nothing
        ' The process list is searched up to 50 times with 200 ms pauses, which waits about 10
        ' seconds for the start.
        For i As Integer = 1 To 50
            For Each prs As Process In Process.GetProcesses()
                Dim strCmdLine As String = ""
                Try
                    ' /proc/<id>/cmdline holds the NUL-separated arguments, and Contains still
                    ' finds the path in it. Processes that end or deny the read leave the line
                    ' empty.
                    strCmdLine = File.ReadAllText("/proc/" & prs.Id & "/cmdline")
                Catch ex As Exception
                End Try
                If strCmdLine.Contains(Path.Combine(strBinFolder, "AutoCrypto.exe")) Then prsStarted = prs
            Next
            If prsStarted IsNot Nothing Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Assert.NotNull(prsStarted)
        ' The started program is killed and waited for, so it does not outlive the test.
        prsStarted.Kill()
        prsStarted.WaitForExit()
    End Sub

End Class
