Imports PrimoBackup

''' <summary>
''' The settings dialog (Parametri > Impostazioni), run in the test process: its handlers are
''' called as its events would call them, over the configuration files of a PrimoRoot.
''' </summary>
<Collection("PrimoBackup")>
Public Class SettingsTests

    <Fact>
    Public Sub Settings_dialog_saves_the_ftp_site_modes_and_extension_and_reads_them_back()
        Using p As New PrimoRoot()
            p.Configure()
            Dim gen = Path.Combine(p.Root, "ParGen.cnf")
            ' Adds a comment line, an [OPZIONI] section and MOD_DEMO=F to ParGen.cnf after
            ' Configure has written it, so the later asserts can check that saving keeps lines the
            ' dialog does not edit.
            File.AppendAllText(gen, "; opzioni del programma" & vbCrLf & "[OPZIONI]" & vbCrLf & "MOD_DEMO=F" & vbCrLf)
            Dim f As New FrmParametri("Primo.mdb")
            ' PrimoRoot.Run calls the named handler as its event would; Load fills the boxes from
            ' the configuration files, and the password box reads back as plain text.
            PrimoRoot.Run(f, "FrmParametri_Load", f, EventArgs.Empty)
            Assert.Equal("primo", f.TxtFtpPsw.Text)
            f.TxtFTPHost.Text = "127.0.0.1:2121"
            f.TxtFtpUser.Text = "studio"
            f.TxtFtpPsw.Text = "segreta"
            ' The extension is typed with its dot, and EXT is expected as "zip", without the dot.
            f.TxtExt.Text = ".zip"
            f.OptSyncro.Checked = True
            f.ChkVerfDB.Checked = True
            f.ChkMobileApp.Checked = True
            f.TxtSettingCurrencyDays.Text = "10"
            PrimoRoot.Run(f, "BtnExecute_Click", f.BtnExecute, EventArgs.Empty)

            Assert.Equal("ftp://127.0.0.1:2121/", p.ParGenValue("SYNCROFTP"))
            ' Each checked option is saved in ParGen.cnf as "1", under SYNCRO, UNLKDB and APPDB.
            Assert.Equal({"1", "1", "1", "zip"}, {p.ParGenValue("SYNCRO"), p.ParGenValue("UNLKDB"), p.ParGenValue("APPDB"), p.ParGenValue("EXT")})
            ' The user, the password and the currency days go to the local file, not to
            ' ParGen.cnf.
            Assert.Equal("studio", p.ParLocValue("SETTINGFTPUSER"))
            ' The password is stored encrypted: it differs from the typed text, but
            ' ClassCrypto.Decrypt gives it back.
            Assert.NotEqual("segreta", p.ParLocValue("SETTINGFTPPSW"))
            Assert.Equal("segreta", ClassCrypto.Decrypt(p.ParLocValue("SETTINGFTPPSW")))
            Assert.Equal("10", p.ParLocValue("SETTINGCURRENCYDAYS"))
            ' the comment line and the settings after it are written back as they were
            Assert.Contains("; opzioni del programma", File.ReadAllLines(gen))
            Assert.Equal("F", p.ParGenValue("MOD_DEMO"))

            ' A new dialog has only the saved files to load from, so this checks that each value
            ' survives a save and a load.
            Dim g As New FrmParametri("Primo.mdb")
            PrimoRoot.Run(g, "FrmParametri_Load", g, EventArgs.Empty)
            Assert.Equal({"ftp://127.0.0.1:2121/", "studio", "segreta", "zip", "10"}, {g.TxtFTPHost.Text, g.TxtFtpUser.Text, g.TxtFtpPsw.Text, g.TxtExt.Text, g.TxtSettingCurrencyDays.Text})
            Assert.True(g.OptSyncro.Checked AndAlso g.ChkVerfDB.Checked AndAlso g.ChkMobileApp.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub Host_check_accepts_the_ftp_site_only_with_its_login()
        Using p As New PrimoRoot()
            ' a folder of the site: mono refuses the date request on an address ending in "/"
            Dim site = p.StartFtp() & "Backup"
            ' The folder must exist under the server's directory for the check to reach the site
            ' address.
            Directory.CreateDirectory(Path.Combine(p.FtpDir, "Backup"))
            Assert.True(ClassCrypto.CheckFTPConnection(site, "primo", "primo"))
            ' The same site with a wrong password must give False, so a True result needs the
            ' right login.
            Assert.False(ClassCrypto.CheckFTPConnection(site, "primo", "sbagliata"))
        End Using
    End Sub

    ''' <summary>
    ''' A digit is allowed, a letter is refused, a first comma is allowed, and a second comma is
    ''' refused when the text "1,5" already has one.
    ''' </summary>
    <Theory>
    <InlineData("7", "1", False)>
    <InlineData("a", "1", True)>
    <InlineData(",", "1", False)>
    <InlineData(",", "1,5", True)>
    Public Sub Numeric_box_refuses_keys_other_than_digits_and_one_comma(key As String, text As String, refused As Boolean)
        Dim f As New FrmParametri()
        f.TxtSettingCurrencyDays.Text = text
        ' Only the first character of key is used; the handler refuses a key by setting Handled to
        ' True.
        Dim e As New KeyPressEventArgs(key(0))
        PrimoRoot.Run(f, "NumericTextBox_KeyPress", f.TxtSettingCurrencyDays, e)
        Assert.Equal(refused, e.Handled)
    End Sub

End Class
