Imports AutoCrypto

''' <summary>
''' Starts frmConfig as clsStartUp.Main does (licence/trial, key ring, config folder, mode), with
''' the start-up prompts answered: no licence key, prompt kept, trial message closed.
''' </summary>
Public Module App

    Public ReadOnly Home As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    Public ReadOnly KeyRing As String = Path.Combine(Home, "AutoCrypto", "ACKeyRing")
    Public ReadOnly UserFolder As String = Path.Combine(Home, "AutoCrypto")
    Public ReadOnly WatchFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), "暗号化")

    Public Function StartDialogs() As Dialogs
        Return New Dialogs().Answer("ライセンスキーを入力しますか", "No").Answer("ライセンス認証の画面を表示しないように", "No").Answer("試用期間は", "OK")
    End Function

    Public Function Start(ByVal mode As Integer) As frmConfig
        Dim sec As New frmConfig()
        sec.strCurrentDirectory = Path.GetDirectoryName(GetType(frmConfig).Assembly.Location)
        ChDir(sec.strCurrentDirectory)
        If sec.AllowStartWatch() = False Then sec.blnAllowAllFunction = False
        sec.strAppUser = Environment.UserName
        sec.strKeyRing = sec.GetKeyRing()
        sec.strConfigFolder = sec.GetConfigFolder()
        sec.intStartMode = mode
        If mode = 0 Then
            sec.Show()
        Else
            Assert.Equal(2, sec.GetPreparationStatus())
        End If
        Return sec
    End Function

    ''' <summary>Quits the settings window through File > 終了.</summary>
    Public Sub Quit(ByVal sec As frmConfig, ByVal d As Dialogs)
        d.Answer("終了しますか", "Yes")
        sec.mnuQuit.PerformClick()
        sec.Dispose()
    End Sub

    Public Function NewWorkFolder() As String
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "actest-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strFolder)
        Return strFolder
    End Function

    ''' <summary>Selects the list's items whose text is strText and no others.</summary>
    Public Sub SelectItem(ByVal lst As ListView, ByVal strText As String)
        For Each item As ListViewItem In lst.Items
            item.Selected = (item.Text = strText)
        Next
    End Sub

    ''' <summary>Lets the form's events and timers run for the given time.</summary>
    Public Sub Pump(ByVal intMilliseconds As Integer)
        Dim dteEnd As Date = Now.AddMilliseconds(intMilliseconds)
        Do While Now < dteEnd
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

End Module

''' <summary>
''' The first-run setup, done once for the whole run by the program itself. That first session,
''' which has read no settings file, also creates a key and unregisters it.
''' </summary>
Public Class Installed
    Public ReadOnly Setup As Dialogs

    Public Sub New()
        Setup = StartDialogs().Answer("公開鍵が見つかりません", "Yes").Answer("コンテナを作成", "OK").Answer("設定が完了しました", "OK") _
            .Password("ユーザー認証", "password").Answer("鍵パスワードを自動生成しますか", "Yes").Answer("鍵を作成しました", "OK") _
            .Answer("選択した鍵の登録を解除しますか", "Yes")
        Using Setup
            Dim sec As frmConfig = Start(0)
            sec.btnUnlock.PerformClick()
            sec.tbcConfig.SelectedTab = sec.tbpKey
            sec.chkAdvanced.Checked = True
            sec.tbxKeyFileName.Text = "firstkey"
            sec.btnCreateKey.PerformClick()
            SelectItem(sec.lstKeyList, "firstkey.dat")
            sec.btnDeleteKey.PerformClick()
            sec.btnUnlock.PerformClick()
            Quit(sec, Setup)
        End Using
    End Sub
End Class

<CollectionDefinition("program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of Installed)
End Class
