Imports Ivy = IvyEN.IvyEncrypt.IvyEn
Imports XMLCfgFile

Public Class CfgReaderTests
    ''' <summary>
    ''' Each test gets its own folder, as xUnit makes a new instance of the class for each test.
    ''' </summary>
    Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "cfg" & Guid.NewGuid().ToString("N"))).FullName

    Private Function NewFile(ByVal xml As String) As String
        ' Every call writes the same file name, so a later call replaces the earlier file.
        Dim p As String = Path.Combine(dir, "settings.xml")
        File.WriteAllText(p, xml)
        Return p
    End Function

    <Fact>
    Public Sub ReadsValueOrDefaultAndNothingFromAFileThatDidNotLoad()
        Dim cfg As New CfgReader(NewFile("<configuration><odessa><tblscript>A~B</tblscript><empty /></odessa></configuration>"))
        ' A value comes back as written, tilde included; a missing key gives the default, an empty
        ' element gives an empty string rather than the default, and a file that does not exist
        ' gives an empty string even with a default.
        Assert.Equal("A~B", cfg.GetConfigInfo("odessa", "tblscript", "x"))
        Assert.Equal("x", cfg.GetConfigInfo("odessa", "missing", "x"))
        Assert.Equal("", cfg.GetConfigInfo("odessa", "empty", "x"))
        Assert.Equal("", New CfgReader(Path.Combine(dir, "none.xml")).GetConfigInfo("odessa", "tblscript", "x"))
    End Sub

    <Fact>
    Public Sub WritesConnectionSettingsAndAnEmptyValueRemovesItsKey()
        Dim p As String = NewFile("<configuration />")
        Dim cfg As New CfgReader(p)
        ' ConfigFileName names the section the settings go under; the properties are stored under
        ' the keys svr, db, uid, pwd, nt and temp, and a new reader of the same file must read
        ' them back as written.
        cfg.ConfigFileName = "conn"
        cfg.SQLServer = "srv1"
        cfg.Database = "db1"
        cfg.Login = "sa"
        cfg.Password = "secret"
        cfg.UseWinAuth = False
        cfg.PathToTempFolder = "/tmp"
        cfg.WriteConfigFile()
        Dim back As New CfgReader(p)
        Assert.Equal("srv1", back.GetConfigInfo("conn", "svr", ""))
        Assert.Equal("db1", back.GetConfigInfo("conn", "db", ""))
        Assert.Equal("sa", back.GetConfigInfo("conn", "uid", ""))
        Assert.Equal("secret", back.GetConfigInfo("conn", "pwd", ""))
        Assert.Equal("False", back.GetConfigInfo("conn", "nt", ""))
        Assert.Equal("/tmp", back.GetConfigInfo("conn", "temp", ""))

        ' Writing again with an empty password removes its key, so the default comes back, while
        ' the other keys stay.
        cfg.Password = ""
        cfg.WriteConfigFile()
        Assert.Equal("gone", New CfgReader(p).GetConfigInfo("conn", "pwd", "gone"))
        Assert.Equal("srv1", New CfgReader(p).GetConfigInfo("conn", "svr", ""))
    End Sub
End Class

Public Class IvyEnTests

    <Fact>
    Public Sub EncryptsAndDecryptsWithAPassKey()
        ' Encrypting sets ErrorCode to 0; the text decrypts only with the same key, and a wrong
        ' key gives Nothing with a nonzero ErrorCode.
        Dim en As New Ivy
        en.PasswordKey = "pass key"
        Dim secret As String = en.Text2Encrypt("Hello, world")
        Assert.Equal("0", en.ErrorCode)
        Assert.NotEqual("Hello, world", secret)
        Dim de As New Ivy
        de.PasswordKey = "pass key"
        Assert.Equal("Hello, world", de.Text2Decrypt(secret))
        Dim wrong As New Ivy
        wrong.PasswordKey = "other key"
        Assert.Null(wrong.Text2Decrypt(secret))
        Assert.NotEqual("0", wrong.ErrorCode)
        de.PasswordKey = "pass key"
        ' The first 24 characters of the ciphertext are not enough to decrypt, giving Nothing and
        ' a nonzero ErrorCode.
        Assert.Null(de.Text2Decrypt(secret.Substring(0, 24)))
        Assert.NotEqual("0", de.ErrorCode)
        de.PasswordKey = "pass key"
        ' Non-ASCII text and a 200-character key also round-trip.
        Assert.Equal("Grüße, café", de.Text2Decrypt(en.Text2Encrypt("Grüße, café")))
        Dim longKey As String = New String("k"c, 200)
        en.PasswordKey = longKey
        de.PasswordKey = longKey
        Assert.Equal("Hello, world", de.Text2Decrypt(en.Text2Encrypt("Hello, world")))
        Assert.Equal("0", de.ErrorCode)
    End Sub

    <Fact>
    Public Sub RefusesEmptyTextAndAMissingKey()
        Dim en As New Ivy
        ' Without a key both methods give Nothing and the same error text; with a key, empty text
        ' to encrypt and Nothing to decrypt give two different error texts, only the second ending
        ' in a period.
        Assert.Null(en.Text2Encrypt("text"))
        Assert.Equal("Null value for property PasswordKey. You must provide a password", en.ErrorCode)
        Assert.Null(en.Text2Decrypt("text"))
        Assert.Equal("Null value for property PasswordKey. You must provide a password", en.ErrorCode)
        en.PasswordKey = "k"
        Assert.Null(en.Text2Encrypt(""))
        Assert.Equal("Null value for Ivy.Text2Encrypt:sText", en.ErrorCode)
        Assert.Null(en.Text2Decrypt(Nothing))
        Assert.Equal("Null value for Ivy.Text2Decrypt:sText.", en.ErrorCode)
    End Sub

    <Fact>
    Public Sub EncryptsAndDecryptsWithAKeyFile()
        Dim keyFile As String = Path.GetTempFileName()
        File.WriteAllText(keyFile, "the contents of a key file")
        Dim bigKeyFile As String = Path.GetTempFileName()
        File.WriteAllText(bigKeyFile, New String("x"c, 5000))
        Dim en As New Ivy
        en.PathToKeyFile = keyFile
        Dim secret As String = en.Text2Encrypt("sa password")
        Assert.Equal("0", en.ErrorCode)
        Dim byKey As New Ivy
        byKey.PasswordKey = "the contents of a key file"
        ' A key file gives the same ciphertext as the file's text used as PasswordKey, so the same
        ' key and text must encrypt to the same output each time.
        Assert.Equal(byKey.Text2Encrypt("sa password"), secret)
        Dim de As New Ivy
        de.PathToKeyFile = keyFile
        Assert.Equal("sa password", de.Text2Decrypt(secret))
        ' A 5000-character key file also round-trips.
        en.PathToKeyFile = bigKeyFile
        de.PathToKeyFile = bigKeyFile
        Assert.Equal("sa password", de.Text2Decrypt(en.Text2Encrypt("sa password")))
        Assert.Equal("0", de.ErrorCode)
    End Sub

    <Fact>
    Public Sub MakesPasswordsGuidsAndReversedText()
        Dim en As New Ivy
        ' The first argument sets the password length; with a second argument of 1 the result is
        ' Base64 of 32 bytes, whatever length is asked and with or without a key.
        Assert.Equal(12, en.GenerateRandomPassword(12).Length)
        Assert.Equal(32, Convert.FromBase64String(en.GenerateRandomPassword(20, 1)).Length)
        Assert.Equal(32, Convert.FromBase64String(en.GenerateRandomPassword(20, 1, "key")).Length)
        ' Two passwords made in a row must differ.
        Assert.NotEqual(Of String)(en.GenerateRandomPassword(16), en.GenerateRandomPassword(16))
        ' A length of 0 gives Nothing and an error text.
        Assert.Null(en.GenerateRandomPassword(0))
        Assert.Equal("GenerateRandomPassword:Value can not be <=0", en.ErrorCode)
        ' The GUID is lowercase hex in braces; reversing an empty string gives Nothing and an
        ' error text.
        Assert.Matches("^\{[0-9a-f]{8}-([0-9a-f]{4}-){3}[0-9a-f]{12}\}$", en.MakeGUID())
        Assert.Equal("cba", en.ReverseText("abc"))
        Assert.Null(en.ReverseText(""))
        Assert.Equal("Null value for Ivy.ReverseText:stringtext", en.ErrorCode)
    End Sub
End Class
