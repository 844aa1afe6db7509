' Stand-in for the Windows Script Host shell (COM ProgId "WScript.Shell"), which this machine does
' not have: CreateObject("WScript.Shell") makes this class. Only the members ShortcutMaker calls are
' here. Save writes the shortcut as a freedesktop desktop entry, this machine's kind of shortcut,
' at the path given, holding what was set; a .exe target is started through Mono.
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

<ProgId("WScript.Shell")> _
Public Class WshShell

    Public Function CreateShortcut(ByVal PathLink As String) As WshShortcut
        Return New WshShortcut(PathLink)
    End Function

End Class

Public Class WshShortcut

    Private ReadOnly strFullName As String

    Public TargetPath As String = ""
    Public WindowStyle As Integer = 1
    Public IconLocation As String = ""
    Public Description As String = ""
    Public WorkingDirectory As String = ""

    Public Sub New(ByVal PathLink As String)
        strFullName = PathLink
    End Sub

    Public Sub Save()
        Dim stbEntry As New StringBuilder()
        stbEntry.AppendLine("[Desktop Entry]")
        stbEntry.AppendLine("Type=Application")
        stbEntry.AppendLine("Name=" & Path.GetFileNameWithoutExtension(strFullName))
        stbEntry.AppendLine("Comment=" & Description)
        Dim strExec As String = """" & TargetPath & """"
        ' A .exe runs here through Mono, with Windows paths allowed, as bin/AutoCrypto starts it.
        If TargetPath.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) Then
            strExec = "env MONO_IOMAP=all mono " & strExec
        End If
        stbEntry.AppendLine("Exec=" & strExec & " %F")
        stbEntry.AppendLine("Path=" & WorkingDirectory)
        stbEntry.AppendLine("Icon=" & IconLocation)
        stbEntry.AppendLine("X-WindowStyle=" & WindowStyle)
        File.WriteAllText(strFullName, stbEntry.ToString(), New UTF8Encoding(False))
    End Sub

End Class
