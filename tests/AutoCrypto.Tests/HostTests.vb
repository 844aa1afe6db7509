Imports System.Text
Imports AutoCrypto

''' <summary>Where Mono stands in for Windows: the OS check and the associated-program lookup.</summary>
<Collection("program")>
Public Class HostTests

    ''' <summary>
    ''' Taking the fixture ties this class to the one-time Installed setup of the "program"
    ''' collection.
    ''' </summary>
    Public Sub New(ByVal fixture As Installed)
    End Sub

    <Fact>
    Public Sub MonoCountsAsASupportedOS()
        Using frm As New frmConfig()
            Assert.True(frm.IsSupportOS())
        End Using
    End Sub

    <Fact>
    Public Sub FindExecutableGivesTheAssociatedProgramOrAnErrorCode()
        Dim strFolder As String = NewWorkFolder()
        Dim strProgram As String = CommandLineTests.Associate(strFolder, "text/plain", "true")
        Dim strText As String = Path.Combine(strFolder, "a.txt")
        File.WriteAllText(strText, "hello")
        Dim strBinary As String = Path.Combine(strFolder, "a.bin")
        ' The zero bytes make this file binary, so the text/plain association is not expected to
        ' apply to it.
        File.WriteAllBytes(strBinary, {0, 1, 2, 3, 250, 251, 252, 0, 7})

        Dim stbResult As New StringBuilder(1024)
        ' Following the Win32 FindExecutable convention, a result above 32 is success with the
        ' program path in the buffer. 32 or below is an error code.
        Assert.True(Shell32.FindExecutable(strText, Nothing, stbResult) > 32)
        Assert.Equal(strProgram, stbResult.ToString())
        Assert.True(Shell32.FindExecutable(strBinary, Nothing, New StringBuilder(1024)) <= 32)
        ' A file that does not exist also gives an error code.
        Assert.True(Shell32.FindExecutable(Path.Combine(strFolder, "none.txt"), Nothing, New StringBuilder(1024)) <= 32)
    End Sub

End Class
