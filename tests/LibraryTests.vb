Imports System.IO
Imports XMLCfgFile

Public Class CfgReaderTests

    ''' <summary>
    ''' Gives each test its own file: GetTempFileName creates a new empty file under a unique name,
    ''' which is then overwritten with a configuration root holding one Prod section whose svr is
    ''' old.
    ''' </summary>
    Private Shared Function NewSettingsFile() As String
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, "<configuration><Prod><svr>old</svr></Prod></configuration>")
        Return file
    End Function

    <Fact>
    Public Sub WrittenSettingsReadBack()
        Dim file As String = NewSettingsFile()
        Dim cfg As New CfgReader(file)
        ' ConfigFileName picks the section the write fills, and every read below names that same
        ' Prod section.
        cfg.ConfigFileName = "Prod"
        cfg.SQLServer = "db1"
        cfg.Login = "admin"
        cfg.Password = "secret"
        cfg.UseWinAuth = False
        cfg.GraphLineColor = "Lime"
        cfg.WriteConfigFile()
        ' A second CfgReader on the same path reads the file back, so the assertions check what
        ' WriteConfigFile put on disk and not state held in the first instance.
        Dim reread As New CfgReader(file)
        Assert.Equal("db1", reread.GetConfigInfo("Prod", "svr", "none"))
        ' The password must come back as given, and UseWinAuth False as the text False under nt.
        Assert.Equal("secret", reread.GetConfigInfo("Prod", "pwd", "none"))
        Assert.Equal("False", reread.GetConfigInfo("Prod", "nt", "none"))
        ' Threshold was never set in this test, yet the write is expected to store 90 for it.
        Assert.Equal("90", reread.GetConfigInfo("Prod", "threshold", "none"))
        Assert.Equal("Lime", reread.GetConfigInfo("Prod", "line", "none"))
        IO.File.Delete(file)
    End Sub

    ''' <summary>
    ''' From a missing file, which the first write creates.
    ''' </summary>
    <Fact>
    Public Sub EmptyValueRemovesItsKey()
        ' The unique temp name is taken and its file deleted, so the reader starts from a path
        ' with no file behind it.
        Dim file As String = NewSettingsFile()
        IO.File.Delete(file)
        Dim cfg As New CfgReader(file)
        cfg.ConfigFileName = "Prod"
        cfg.SQLServer = "db1"
        cfg.WriteConfigFile()
        Assert.Contains("<svr>db1</svr>", IO.File.ReadAllText(file))
        ' Writing an empty value must drop the svr element altogether rather than leave an empty
        ' one, so a later read answers its default.
        cfg.SQLServer = ""
        cfg.WriteConfigFile()
        Assert.DoesNotContain("<svr>", IO.File.ReadAllText(file))
        Assert.Equal("gone", New CfgReader(file).GetConfigInfo("Prod", "svr", "gone"))
        IO.File.Delete(file)
    End Sub

    ''' <summary>
    ''' The default answers a missing key, a section name that is no valid XPath, and a file that
    ''' is missing or malformed.
    ''' </summary>
    <Fact>
    Public Sub GetConfigInfoFallsBackToTheDefault()
        Dim file As String = NewSettingsFile()
        Assert.Equal("old", New CfgReader(file).GetConfigInfo("Prod", "svr", "none"))
        Assert.Equal("none", New CfgReader(file).GetConfigInfo("Prod", "uid", "none"))
        ' Prod[ cannot be parsed as a path expression; the read must answer the default instead of
        ' throwing.
        Assert.Equal("none", New CfgReader(file).GetConfigInfo("Prod[", "svr", "none"))
        Assert.Equal("none", New CfgReader(file & ".missing").GetConfigInfo("Prod", "svr", "none"))
        ' An unclosed root leaves the file as malformed XML, which must also fall back to the
        ' default.
        IO.File.WriteAllText(file, "<configuration><Prod>")
        Assert.Equal("none", New CfgReader(file).GetConfigInfo("Prod", "svr", "none"))
        IO.File.Delete(file)
    End Sub

End Class

Public Class IvyEnTests

    <Fact>
    Public Sub PasswordRoundTrip()
        ' The key is given again before each encrypt or decrypt call in this round trip.
        Dim ivy As New IvyEN.IvyEncrypt.IvyEn()
        ivy.PasswordKey = "pass phrase"
        Dim secret As String = ivy.Text2Encrypt("DB1~Unchecked~admin~x~")
        Assert.NotEqual("DB1~Unchecked~admin~x~", secret)
        ivy.PasswordKey = "pass phrase"
        Assert.Equal("DB1~Unchecked~admin~x~", ivy.Text2Decrypt(secret))
        ' ErrorCode is text, and 0 marks the call that just succeeded.
        Assert.Equal("0", ivy.ErrorCode)
        ivy.PasswordKey = "pass phrase"
        ' The ciphertext is decoded and re-encoded from its first 16 bytes only, which is valid
        ' Base64 but a cut-short message; decryption must answer Nothing and leave a non-zero
        ' ErrorCode rather than throw.
        Assert.Null(ivy.Text2Decrypt(Convert.ToBase64String(Convert.FromBase64String(secret), 0, 16)))
        Assert.NotEqual("0", ivy.ErrorCode)
        ivy.PasswordKey = "pass phrase"
        ' Non-ASCII letters must survive the round trip unchanged.
        secret = ivy.Text2Encrypt("Zürich~Unchecked~José~x~")
        ivy.PasswordKey = "pass phrase"
        Assert.Equal("Zürich~Unchecked~José~x~", ivy.Text2Decrypt(secret))
    End Sub

    <Fact>
    Public Sub KeyFileRoundTripNeedsNoPassword()
        Dim keyFile As String = Path.GetTempFileName()
        File.WriteAllText(keyFile, "a key that lives in a file")
        Dim ivy As New IvyEN.IvyEncrypt.IvyEn()
        ' With a key file set no PasswordKey is given, and the same instance both encrypts and
        ' decrypts.
        ivy.PathToKeyFile = keyFile
        Dim secret As String = ivy.Text2Encrypt("hello")
        Assert.NotNull(secret)
        Assert.Equal("hello", ivy.Text2Decrypt(secret))
        ' A key file of 4000 characters must still round-trip.
        File.WriteAllText(keyFile, New String("k"c, 4000))
        secret = ivy.Text2Encrypt("hello")
        Assert.Equal("hello", ivy.Text2Decrypt(secret))
        ' Clearing the path leaves no key at all, so encryption is refused with Nothing.
        ivy.PathToKeyFile = ""
        Assert.Null(ivy.Text2Encrypt("hello"))
        File.Delete(keyFile)
    End Sub

    <Fact>
    Public Sub RefusalsAnswerNothingWithTheirErrorCode()
        ' A fresh instance has no key; each refusal below answers Nothing and leaves its own
        ' message in ErrorCode, compared exactly as written.
        Dim ivy As New IvyEN.IvyEncrypt.IvyEn()
        Assert.Null(ivy.Text2Encrypt("hello"))
        Assert.Equal("Null value for property PasswordKey. You must provide a password", ivy.ErrorCode)
        Assert.Null(ivy.Text2Decrypt("aGVsbG8="))
        Assert.Equal("Null value for property PasswordKey. You must provide a password", ivy.ErrorCode)
        ivy.PasswordKey = "pass phrase"
        ' Empty input counts as missing for Text2Encrypt, as Nothing does for Text2Decrypt and the
        ' empty string for ReverseText.
        Assert.Null(ivy.Text2Encrypt(""))
        Assert.Equal("Null value for Ivy.Text2Encrypt:sText", ivy.ErrorCode)
        Assert.Null(ivy.Text2Decrypt(Nothing))
        Assert.Equal("Null value for Ivy.Text2Decrypt:sText.", ivy.ErrorCode)
        Assert.Null(ivy.ReverseText(""))
        Assert.Equal("Null value for Ivy.ReverseText:stringtext", ivy.ErrorCode)
        ' Assert.Throws(Of Exception) passes only when exactly System.Exception is thrown, not a
        ' subclass of it.
        Assert.Throws(Of Exception)(Sub() ivy.GenerateRandomPassword(0))
    End Sub

    <Fact>
    Public Sub ReverseTextMakeGUIDAndRandomPasswords()
        Dim ivy As New IvyEN.IvyEncrypt.IvyEn()
        Assert.Equal("cba", ivy.ReverseText("abc"))
        ' A braced, lower-case, hyphenated GUID.
        Assert.Matches("^\{[0-9a-f]{8}(-[0-9a-f]{4}){3}-[0-9a-f]{12}\}$", ivy.MakeGUID())
        Dim plain As String = ivy.GenerateRandomPassword(12)
        ' Twelve characters, all from the Base64 alphabet, and a second call must give a different
        ' password.
        Assert.Matches("^[A-Za-z0-9+/=]{12}$", plain)
        Assert.NotEqual(plain, ivy.GenerateRandomPassword(12))
        ' With a second argument of 1 the length is still the twelve asked for.
        Assert.Equal(12, ivy.GenerateRandomPassword(12, 1).Length)
    End Sub

End Class
