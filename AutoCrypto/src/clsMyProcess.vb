''' <summary>
''' Launches external programs through Process.Start. OpenApplication starts whatever path it is
''' given and shows any exception in a critical message box instead of throwing. The other methods
''' start Internet Explorer with fixed targets, either as plain arguments or through one
''' ProcessStartInfo that is started minimized, then given an argument and started a second time.
''' The methods keep no state between calls.
''' </summary>
Public Class clsMyProcess

    Public Sub BindToRunningProcesses(ByVal strProcessName As String)

        Process.GetProcessesByName(strProcessName)
    End Sub

    Public Sub OpenApplication(ByVal strFilePath As String)
        '実行
        Try
            Process.Start(strFilePath)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)

        End Try

    End Sub

    ''コマンドライン引数を指定して実行する
    Public Sub OpenWithArguments()
        'ファイルの表示（英語版）
        Process.Start("IExplore.exe", "www.northwindtraders.com")
        'C:\testフォルダ内にあるtest.htmを表示する
        Process.Start("IExplore.exe", "C:\test\test.htm")
        'C:\testフォルダ内にあるtest.aspを表示する
        Process.Start("IExplore.exe", "C:\test\test.asp")
    End Sub

    '実行ファイルやその他の情報を指定して実行する
    Public Sub OpenWithStartInfo()
        '最小化されたInternet Explorerを起動する
        Dim ps As New ProcessStartInfo("IExplore.exe")
        ps.WindowStyle = ProcessWindowStyle.Minimized
        Process.Start(ps)

        '引数を指定して最小化されたInternet Explorerを起動する
        ps.Arguments = "www.northwindtraders.com"
        Process.Start(ps)
    End Sub

End Class
