Imports AutoCrypto

''' <summary>
''' Tests in one xUnit collection run one after another and share the Installed fixture that the
''' constructor receives.
''' </summary>
<Collection("program")>
Public Class StartUpTests

    Private ReadOnly installed As Installed

    Public Sub New(ByVal fixture As Installed)
        installed = fixture
    End Sub

    <Fact>
    Public Sub FormsConstructWithTheirIcons()
        Using frm As New frmConfig()
            Assert.NotNull(frm.Icon)
        End Using
        Using frm As New frmPassword()
            Assert.NotNull(frm.Icon)
        End Using
        Using frm As New frmSplash()
            Assert.NotNull(frm.Icon)
        End Using
    End Sub

    <Fact>
    Public Sub FirstRunSetupMakesKeysFoldersAndSettingsThenWatches()
        ' installed.Setup holds the dialogs of the first-run session. That session must have shown
        ' its completion message once and nothing unexpected.
        Assert.Empty(installed.Setup.Unexpected)
        Assert.Equal(1, installed.Setup.Texts("設定が完了しました"))
        Assert.True(File.Exists(Path.Combine(KeyRing, "ConfigKey.dat")))
        Assert.True(File.Exists(Path.Combine(KeyRing, Environment.UserName & ".dat")))
        Assert.True(File.Exists(Path.Combine(UserFolder, Environment.UserName & ".cry")))
        Assert.True(Directory.Exists(WatchFolder))
        ' The key made and unregistered in that first session keeps its file, with no error box.
        Assert.Equal(1, installed.Setup.Texts("選択した鍵の登録を解除しますか"))
        Assert.True(File.Exists(Path.Combine(KeyRing, "firstkey.dat")))

        ' The next start reads the settings back and starts watching by itself.
        Using d As Dialogs = StartDialogs()
            ' A second session starts from the saved settings. No answers are added here, so any
            ' prompt it raised would land in Unexpected.
            Dim sec As frmConfig = Start(0)
            ' The title shows that watching began without a click.
            Assert.Equal("AutoCrypto_監視中", sec.Text)
            Assert.Equal(WatchFolder, sec.tbxWatchFolder.Text)
            ' The default key chosen at setup is read back as the user's own key file.
            Assert.Equal(Environment.UserName & ".dat", sec.cbxDefaultKey.Text)
            Quit(sec, d)
            Assert.Empty(d.Unexpected)
        End Using
    End Sub

End Class
