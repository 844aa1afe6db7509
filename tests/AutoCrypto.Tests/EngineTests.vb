Imports System.Text
Imports AutoCrypto

''' <summary>The rules of clsCrypto that the decrypt queue, the retry dialog and key import rest on.</summary>
Public Class EngineTests

    ''' <summary>
    ''' xUnit makes a new instance for every test, so each test gets its own fresh folder.
    ''' </summary>
    Private ReadOnly strFolder As String = NewWorkFolder()

    ''' <summary>
    ''' Creates a new key (salt/IV) file in the test folder, points the engine at it and sets the
    ''' password. The creation is asserted, so a failure stops the test there.
    ''' </summary>
    Private Function NewEngine(ByVal strKeyName As String, ByVal strPassword As String) As clsCrypto
        Dim crp As New clsCrypto("Rijndael")
        Assert.True(crp.CreateSaltIVFile(Path.Combine(strFolder, strKeyName)))
        crp.SaltIVFile = Path.Combine(strFolder, strKeyName)
        crp.Password = strPassword
        Return crp
    End Function

    <Fact>
    Public Sub WrongPasswordKeyOrModeDecryptsNothing()
        Dim strPlain As String = Path.Combine(strFolder, "p.txt")
        Dim strOut As String = Path.Combine(strFolder, "out.txt")
        File.WriteAllText(strPlain, "top secret")
        Dim crp As clsCrypto = NewEngine("k1.dat", "abcd1234")
        ' Same plaintext in both modes: third argument True uses the key file, False uses password
        ' mode.
        Assert.True(crp.EncryptData(strPlain, strPlain & ".key", True))
        Assert.True(crp.EncryptData(strPlain, strPlain & ".pwd", False))

        crp.Password = "zzzz9999"
        ' A wrong password fails in both modes.
        Assert.False(crp.DecryptData(strPlain & ".key", strOut, True))
        Assert.False(crp.DecryptData(strPlain & ".pwd", strOut, False))
        crp.Password = "abcd1234"
        ' With the right password, each mode still refuses the other mode's file, and a plain file
        ' is refused too.
        Assert.False(crp.DecryptData(strPlain & ".pwd", strOut, True))
        Assert.False(crp.DecryptData(strPlain & ".key", strOut, False))
        Assert.False(crp.DecryptData(strPlain, strOut, True))
        Dim other As clsCrypto = NewEngine("k2.dat", "abcd1234")
        ' Another key file fails even with the same password.
        Assert.False(other.DecryptData(strPlain & ".key", strOut, True))
        ' None of the failed decrypts left an output file.
        Assert.False(File.Exists(strOut))

        ' Password mode carries its own salt and IV, whatever SaltIVFile names; passwords are trimmed.
        other.Password = " abcd1234 "
        Assert.True(other.DecryptData(strPlain & ".pwd", strOut, False))
        Assert.Equal("top secret", File.ReadAllText(strOut))
    End Sub

    <Fact>
    Public Sub SettingsTextRoundTripsAndAWrongKeyGivesEmpty()
        Dim crp As clsCrypto = NewEngine("ConfigKey.dat", "su4quine")
        Dim strFile As String = Path.Combine(strFolder, "user.cry")
        ' The settings text holds a comma, a CRLF and Japanese characters, and must come back
        ' exactly.
        Assert.True(crp.EncryptConfigData("鍵,root.dat" & vbCrLf & "x", strFile))
        Assert.Equal("鍵,root.dat" & vbCrLf & "x", crp.DecryptConfigData(strFile))
        crp.Password = "other"
        ' A wrong password gives an empty string rather than an exception.
        Assert.Equal("", crp.DecryptConfigData(strFile))
    End Sub

    <Fact>
    Public Sub KeyFileStatusAndExportForAPublicKey()
        Dim crp As clsCrypto = NewEngine("mine.dat", "abcd1234")
        Dim strNoKey As String = Path.Combine(strFolder, "nokey.dat")
        File.WriteAllText(strNoKey, "not a key")
        ' The status values: -1 for a file that is not a key, 0 for a plain key file, and 1
        ' (checked below) for a key exported for a public key.
        Assert.Equal(-1, crp.EncryptStatusOfSaltIVFile(strNoKey))
        Assert.Equal(0, crp.EncryptStatusOfSaltIVFile(crp.SaltIVFile))

        ' A new GUID per run means no container from an earlier run is picked up.
        Dim strContainer As String = "AutoCryptoTest" & Guid.NewGuid().ToString("N")
        Dim strPublic As String = clsRSAKey.GetRSAPublicKeyFromContainer(strContainer)
        Dim strExported As String = Path.Combine(strFolder, "mine.exported.dat")
        ' The key file and its password are exported encrypted for that container's public key.
        crp.ExportEncSaltIVFileWithPswd(strExported, strPublic)
        Assert.Equal(1, crp.EncryptStatusOfSaltIVFile(strExported))
        ' The container's private key recovers the password from the export.
        Assert.Equal("abcd1234", crp.ImportPasswordFromEncSaltIVFile(strExported, strContainer, 128))
        Dim strImported As String = Path.Combine(strFolder, "imported.dat")
        Assert.True(crp.ImportEncSaltIVFile(strExported, strImported, strContainer))
        ' Import writes back the original key file byte for byte.
        Assert.Equal(File.ReadAllBytes(crp.SaltIVFile), File.ReadAllBytes(strImported))

        ' Another container's private key recovers nothing, and a broken public key throws.
        Assert.Equal("", crp.ImportPasswordFromEncSaltIVFile(strExported, strContainer & "x", 128))
        Assert.ThrowsAny(Of Exception)(Sub() crp.ExportEncSaltIVFileWithPswd(strExported, "<RSAKeyValue/>"))
    End Sub

End Class
