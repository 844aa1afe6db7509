' Stand-in for shell32.dll's FindExecutable (Windows), which this machine does not have.
' It finds the program associated with a document through Debian's xdg-utils: the document's
' type (xdg-mime query filetype), that type's default desktop entry (xdg-mime query default),
' and the program named on the entry's Exec line, resolved on PATH.
Option Explicit On

Imports System.IO
Imports System.Text

Public Module Shell32

    Private Const SE_ERR_FNF As Integer = 2
    Private Const SE_ERR_NOASSOC As Integer = 31
    Private Const c_Found As Integer = 42

    ''' <summary>
    ''' Above 32 with the program's full path in lpResult when one is associated; 32 or less when
    ''' none is (2 for a missing document, 31 for no association).
    ''' </summary>
    Public Function FindExecutable(ByVal lpFile As String, ByVal lpDirectory As String, ByVal lpResult As StringBuilder) As Integer
        Try
            Dim strDocument As String = lpFile
            If lpDirectory <> "" AndAlso Not Path.IsPathRooted(strDocument) Then strDocument = Path.Combine(lpDirectory, strDocument)
            If Not File.Exists(strDocument) Then Return SE_ERR_FNF

            Dim strMimeType As String = RunXdgMime("query", "filetype", strDocument)
            If strMimeType = "" Then Return SE_ERR_NOASSOC
            Dim strDesktopFile As String = FindDesktopFile(RunXdgMime("query", "default", strMimeType))
            If strDesktopFile = "" Then Return SE_ERR_NOASSOC
            Dim strProgram As String = ResolveOnPath(GetExecProgram(strDesktopFile))
            If strProgram = "" Then Return SE_ERR_NOASSOC

            lpResult.Length = 0
            lpResult.Append(strProgram)
            Return c_Found
        Catch ex As Exception
            Return SE_ERR_NOASSOC
        End Try
    End Function

    Private Function RunXdgMime(ByVal ParamArray strArgs() As String) As String
        Dim psi As New ProcessStartInfo("xdg-mime")
        For Each strArg As String In strArgs
            psi.Arguments &= " """ & strArg.Replace("""", "\""") & """"
        Next
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Using prs As Process = Process.Start(psi)
            Dim strOut As String = prs.StandardOutput.ReadToEnd()
            prs.WaitForExit()
            Return strOut.Trim()
        End Using
    End Function

    ''' <summary>The desktop entry's path in the XDG data folders, or "".</summary>
    Private Function FindDesktopFile(ByVal strEntry As String) As String
        If strEntry = "" Then Return ""
        Dim strHome As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
        If strHome = "" Then strHome = Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".local/share")
        Dim strDirs As String = Environment.GetEnvironmentVariable("XDG_DATA_DIRS")
        If strDirs = "" Then strDirs = "/usr/local/share:/usr/share"
        For Each strDir As String In (strHome & ":" & strDirs).Split(":"c)
            Dim strCandidate As String = Path.Combine(Path.Combine(strDir, "applications"), strEntry)
            If strDir <> "" AndAlso File.Exists(strCandidate) Then Return strCandidate
        Next
        Return ""
    End Function

    ''' <summary>The program of the entry's first Exec line: its first word, or its quoted first part.</summary>
    Private Function GetExecProgram(ByVal strDesktopFile As String) As String
        For Each strLine As String In File.ReadAllLines(strDesktopFile)
            If strLine.StartsWith("Exec=") Then
                Dim strExec As String = strLine.Substring(5).Trim()
                If strExec.StartsWith("""") Then Return strExec.Substring(1).Split(""""c)(0)
                Return strExec.Split(" "c)(0)
            End If
        Next
        Return ""
    End Function

    Private Function ResolveOnPath(ByVal strProgram As String) As String
        If strProgram = "" Then Return ""
        If Path.IsPathRooted(strProgram) Then
            If File.Exists(strProgram) Then Return strProgram
            Return ""
        End If
        For Each strDir As String In Environment.GetEnvironmentVariable("PATH").Split(":"c)
            If strDir <> "" AndAlso File.Exists(Path.Combine(strDir, strProgram)) Then Return Path.Combine(strDir, strProgram)
        Next
        Return ""
    End Function

End Module
