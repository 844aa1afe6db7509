Imports AutoCrypto
Imports System.Diagnostics

''' <summary>The command-line forms, each started as clsStartUp.Main starts its mode.</summary>
<Collection("program")>
Public Class CommandLineTests

    ''' <summary>
    ''' Asking for the Installed fixture makes xUnit build it once, and so run the first-run setup,
    ''' before any test in the "program" collection. The body needs nothing from it.
    ''' </summary>
    Public Sub New(ByVal fixture As Installed)
    End Sub

    ''' <summary>
    ''' Starts a session in mode 3 with only the start-up prompts answered and encrypts strPath
    ''' through the window's own EncryptFile. Any other modal dialog raised meanwhile lands in
    ''' d.Unexpected and fails the test. The window is disposed before that check, and the result is
    ''' returned for the caller to assert.
    ''' </summary>
    Private Shared Function Encrypt(ByVal strPath As String) As Boolean
        Using d As Dialogs = StartDialogs()
            Dim sec As frmConfig = Start(3)
            Dim blnResult As Boolean = sec.EncryptFile(strPath, False, True)
            sec.Dispose()
            Assert.Empty(d.Unexpected)
            Return blnResult
        End Using
    End Function

    <Fact>
    Public Sub EncryptThenDecryptGivesBackTheSameBytes()
        Dim strFolder As String = NewWorkFolder()
        Dim strPlain As String = Path.Combine(strFolder, "data.bin")
        ' VB array bounds are inclusive, so this holds 70001 bytes. Seed 7 makes the bytes the
        ' same on every run.
        Dim bytData(70000) As Byte
        Call New Random(7).NextBytes(bytData)
        File.WriteAllBytes(strPlain, bytData)

        Assert.True(Encrypt(strPlain))
        ' A successful encryption leaves only strPlain & ".cry"; the plain file is gone.
        Assert.False(File.Exists(strPlain))
        Assert.NotEqual(bytData, File.ReadAllBytes(strPlain & ".cry"))

        ' The later decrypt asks for the user password, which the Installed setup set to
        ' "password".
        Using d As Dialogs = StartDialogs().Password("ユーザー認証", "password")
            Dim sec As frmConfig = Start(2)
            ' blnHoldSourceDec is passed as this session read it from the settings, so the test
            ' follows whatever the settings say about the .cry.
            Assert.True(sec.DecryptFile(strPlain & ".cry", sec.blnHoldSourceDec))
            sec.Dispose()
            Assert.Empty(d.Unexpected)
        End Using
        Assert.Equal(bytData, File.ReadAllBytes(strPlain))
    End Sub

    <Fact>
    Public Sub WrongKeyShowsTheRetryDialogWhichTakesAPasswordThenTheRightKey()
        Dim strPlain As String = Path.Combine(NewWorkFolder(), "other.txt")
        File.WriteAllText(strPlain, "made with another key password")
        ' The file is made outside the program in key mode (third argument True) with the default
        ' key file and the password abcd1234. The program can only decrypt it once that password
        ' reaches it through the retry dialog.
        Dim crp As New clsCrypto("Rijndael")
        crp.SaltIVFile = Path.Combine(KeyRing, Environment.UserName & ".dat")
        crp.Password = "abcd1234"
        Assert.True(crp.EncryptData(strPlain, strPlain & ".cry", True))
        File.Delete(strPlain)

        ' First try: the password entry (なし) with a password. Second: the key with its password
        ' typed. A third try is cancelled.
        Dim intTries As Integer = 0
        ' Set during the second try: the failed first try must have left neither the plain file
        ' nor any *other.txt in the user folder.
        Dim blnWroteNothing As Boolean = False
        ' Each time the retry dialog shows, intTries picks what to enter, so the order of the
        ' tries is fixed.
        Using d As Dialogs = StartDialogs().Password("ユーザー認証", "password") _
                .Handle(Of frmPassword)("復号化再試行",
                    Sub(f)
                        intTries += 1
                        If intTries = 1 Then
                            ' First try: pick the dialog's password-only entry. Like a
                            ' password-mode decrypt of a key-mode file in EngineTests, this fails
                            ' and the dialog returns.
                            f.cbxDecryptKey.Text = f.strPasswordKey
                        ElseIf intTries = 2 Then
                            blnWroteNothing = Not File.Exists(strPlain) AndAlso Directory.GetFiles(UserFolder, "*other.txt").Length = 0
                            ' Second try: the default key file by name, with the password box
                            ' opened through btnInputPswd before the password is typed.
                            f.cbxDecryptKey.Text = Environment.UserName & ".dat"
                            f.btnInputPswd.PerformClick()
                        Else
                            ' A third showing means the second try failed too. Cancelling ends the
                            ' loop, and intTries = 3 then fails the count check below.
                            f.btnCancel.PerformClick()
                            Return
                        End If
                        ' Both tries type abcd1234 into the check box before pressing OK.
                        f.tbxPasswordCheck.Text = "abcd1234"
                        f.btnOK.PerformClick()
                    End Sub)
            Dim sec As frmConfig = Start(2)
            Assert.True(sec.DecryptFile(strPlain & ".cry", sec.blnHoldSourceDec))
            sec.Dispose()
            Assert.Empty(d.Unexpected)
        End Using
        ' Exactly two showings: one failure, then success.
        Assert.Equal(2, intTries)
        Assert.True(blnWroteNothing)
        Assert.Equal("made with another key password", File.ReadAllText(strPlain))
    End Sub

    <Fact>
    Public Sub AFileListIsEncryptedOrDecryptedByState()
        Dim strFolder As String = NewWorkFolder()
        Dim strA As String = Path.Combine(strFolder, "a.txt")
        Dim strB As String = Path.Combine(strFolder, "b.txt")
        File.WriteAllText(strA, "first")
        File.WriteAllText(strB, "second")
        ' Only b.txt is encrypted beforehand, so the list below holds one plain file and one
        ' encrypted file.
        Assert.True(Encrypt(strB))

        Using d As Dialogs = StartDialogs().Password("ユーザー認証", "password")
            Dim sec As frmConfig = Start(4)
            ' IsEncrypted decides each file's job. a.txt is plain and gets encrypted; b.txt.cry is
            ' encrypted and gets decrypted.
            For Each strFile As String In {strA, strB & ".cry"}
                If sec.IsEncrypted(strFile) = False Then
                    sec.EncryptFile(strFile, False, True)
                Else
                    sec.DecryptFile(strFile, sec.blnHoldSourceDec)
                End If
            Next
            sec.Dispose()
            Assert.Empty(d.Unexpected)
        End Using
        Assert.True(File.Exists(strA & ".cry"))
        Assert.False(File.Exists(strA))
        ' b.txt comes back with its text; a.txt exists only as a.txt.cry.
        Assert.Equal("second", File.ReadAllText(strB))
    End Sub

    <Fact>
    Public Sub OpenRunsTheAssociatedProgramAndReencryptsTheChange()
        Dim strFolder As String = NewWorkFolder()
        Dim strPlain As String = Path.Combine(strFolder, "note.txt")
        File.WriteAllText(strPlain, "plain note" & vbLf)
        Assert.True(Encrypt(strPlain))
        ' The program associated with text/plain waits 3 s, then appends "edited" to the file it
        ' was given.
        Associate(strFolder, "text/plain", "sleep 3; echo edited >> ""$1""")

        Using d As Dialogs = StartDialogs().Password("ユーザー認証", "password")
            Dim sec As frmConfig = Start(1)
            ' The .cry is named both in this field and as the argument to DecryptOpen.
            sec.strFilePathForDecryptOpen = strPlain & ".cry"
            Assert.True(sec.DecryptOpen(strPlain & ".cry"))
            ' Pump lets the window's events and timers run for 2 s so the open and re-encrypt
            ' steps can proceed before the window is disposed.
            Pump(2000)
            sec.Dispose()
            Assert.Empty(d.Unexpected)
        End Using
        ' Afterwards no plain copy is left next to the .cry.
        Assert.False(File.Exists(strPlain))

        Using d As Dialogs = StartDialogs().Password("ユーザー認証", "password")
            Dim sec As frmConfig = Start(2)
            Assert.True(sec.DecryptFile(strPlain & ".cry", True))
            sec.Dispose()
        End Using
        ' The expected text is the original line followed by the script's echoed line, so the .cry
        ' was re-encrypted after the edit.
        Assert.Equal("plain note" & vbLf & "edited" & vbLf, File.ReadAllText(strPlain))
    End Sub

    ''' <summary>
    ''' When the opened copy's encrypted original is gone and the copy cannot be encrypted again,
    ''' here for want of its key, the copy is kept.
    ''' </summary>
    <Fact>
    Public Sub OpenKeepsThePlainCopyWhoseOriginalIsGoneAndCannotBeEncryptedAgain()
        Dim strFolder As String = NewWorkFolder()
        Dim strPlain As String = Path.Combine(strFolder, "kept.txt")
        Dim strKey As String = Path.Combine(KeyRing, Environment.UserName & ".dat")
        File.WriteAllText(strPlain, "kept note")
        Assert.True(Encrypt(strPlain))
        ' Once the copy is open, the script deletes the .cry and moves the default key to
        ' <key>.away. The copy then has no original, and re-encryption finds no key.
        Associate(strFolder, "text/plain", "sleep 1; rm -f ""$1.cry""; mv """ & strKey & """ """ & strKey & ".away""")

        Try
            ' Two messages are expected, both dismissed with OK: the original is deleted, and the
            ' key is not in the key ring.
            Using d As Dialogs = StartDialogs().Password("ユーザー認証", "password").Answer("が削除されています", "OK").Answer("が鍵ホルダにありません", "OK")
                Dim sec As frmConfig = Start(1)
                sec.strFilePathForDecryptOpen = strPlain & ".cry"
                sec.DecryptOpen(strPlain & ".cry")
                Pump(2000)
                sec.Dispose()
                ' Seen gains an entry on every tick that finds the box open. A count of 1 means
                ' the box was shown once and answered on the first tick.
                Assert.Equal(1, d.Texts("が削除されています"))
                Assert.Empty(d.Unexpected)
            End Using
        Finally
            ' Finally puts the default key back even if an assertion fails, since the later tests
            ' in the collection encrypt with it.
            File.Move(strKey & ".away", strKey)
        End Try
        ' The plain copy survives with its text and is removed here by the test.
        Assert.Equal("kept note", File.ReadAllText(strPlain))
        File.Delete(strPlain)
    End Sub

    ''' <summary>Makes a small program of the test's the one xdg-mime associates with the type.</summary>
    Public Shared Function Associate(ByVal strFolder As String, ByVal strMime As String, ByVal strScript As String) As String
        ' Writes a shell script holding strScript and makes it executable. It then writes a
        ' .desktop entry in ~/.local/share/applications whose Exec runs the script with the file
        ' (%f), and makes xdg-mime use that entry for strMime.
        Dim strProgram As String = Path.Combine(strFolder, "actest-open")
        File.WriteAllText(strProgram, "#!/bin/sh" & vbLf & strScript & vbLf)
        ' WaitForExit makes sure chmod has finished before anything can launch the script.
        Process.Start("chmod", "+x """ & strProgram & """").WaitForExit()
        Dim strApps As String = Path.Combine(Home, ".local", "share", "applications")
        Directory.CreateDirectory(strApps)
        File.WriteAllText(Path.Combine(strApps, "actest-open.desktop"), "[Desktop Entry]" & vbLf & "Type=Application" & vbLf & "Name=actest" & vbLf & "Exec=" & strProgram & " %f" & vbLf & "MimeType=" & strMime & ";" & vbLf)
        Process.Start("xdg-mime", "default actest-open.desktop " & strMime).WaitForExit()
        ' The script path is returned so HostTests can compare it with what FindExecutable
        ' reports.
        Return strProgram
    End Function

End Class
