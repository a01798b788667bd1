Imports System.Security.Cryptography.X509Certificates

Public Class CodingTests
    <Fact>
    Public Sub MaHoaRoundTripsOnBothBranches()
        Dim app As New clsMyApp
        Dim coded As String = app.MaHoa("Mat-khau 1!", app.Key_MaHoa)
        Assert.NotEqual("Mat-khau 1!", coded)
        Assert.Equal(coded, clsMaHoa.MaHoa("Mat-khau 1!", app.Key_MaHoa))
        Assert.Equal("Mat-khau 1!", app.GiaiMa(coded, app.Key_MaHoa))
        ' Company codes starting 0100000001 use plain Base64 of UTF-16 text.
        app.Key_MADNCurr = "0100000001-001"
        Assert.Equal("QQA=", app.MaHoa("A", app.Key_MaHoa))
        Assert.Equal("Mật khẩu", app.GiaiMa(app.MaHoa("Mật khẩu", app.Key_MaHoa), app.Key_MaHoa))
        Assert.Equal("QQ==", app.Base64_StrToBase64_UTF8("A"))
        Assert.Equal("Hải quan", app.DeEncodeHQ(app.EncodeHQ("Hải quan")))
    End Sub

    <Fact>
    Public Sub TripleDESMatchesIndependentVector()
        Assert.Equal("hWFDw2WP/B6Bd0r/eToSUw==", clsMaHoa.Encrypt_TripleDES("hello world", "k1"))
        Assert.Equal("hello world", clsMaHoa.Decrypt_TripleDES("hWFDw2WP/B6Bd0r/eToSUw==", "k1"))
        Assert.ThrowsAny(Of Exception)(Function() clsMaHoa.Decrypt_TripleDES("hWFDw2WP/B6Bd0r/eToSUw==", "k2"))
    End Sub

    <Fact>
    Public Sub ProtectedDataRoundTrips()
        Dim secret As String = clsMaHoa.Encrypt("Mật khẩu")
        Assert.NotEqual("", secret)
        Assert.Equal("Mật khẩu", clsMaHoa.Decrypt(secret))
        Assert.Equal("", clsMaHoa.Decrypt(""))
        Assert.Equal("", clsMaHoa.Decrypt("không phải base64"))
    End Sub

    <Fact>
    Public Sub CertificateEncryptsForItsPrivateKey()
        ' A fresh folder name per run keeps the generated key, certificate and PFX files apart
        ' from those of any other run.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "evt-cert-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' Makes a self-signed RSA 2048 certificate with an unencrypted private key, so the PFX
        ' export below needs no key passphrase.
        Openssl(dir, "req -x509 -newkey rsa:2048 -nodes -keyout k.pem -out c.pem -subj /CN=thu -days 2")
        ' Bundles certificate and key into a PFX with password p, using SHA1 and 3DES
        ' password-based encryption for both bags and a SHA1 MAC.
        Openssl(dir, "pkcs12 -export -passout pass:p -in c.pem -inkey k.pem -out c.pfx -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1")
        Dim withKey As New X509Certificate2(Path.Combine(dir, "c.pfx"), "p", X509KeyStorageFlags.Exportable)
        ' Only the public certificate is passed on as Base64, so encryption has to work without
        ' the private key.
        Dim publicOnly As String = Convert.ToBase64String(withKey.Export(X509ContentType.Cert))

        Dim secret As String = clsMaHoa.Encrypt_CertString("Tờ khai 1", publicOnly)
        Assert.Equal("Tờ khai 1", clsMaHoa.Decrypt_Cert(secret, withKey))
        ' A certificate rebuilt from the public bytes alone must fail to decrypt, with that exact
        ' message.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() clsMaHoa.Decrypt_Cert(secret, New X509Certificate2(Convert.FromBase64String(publicOnly))))
        Assert.Equal("No private key was found", ex.Message)
    End Sub

    ''' <summary>
    ''' Runs openssl from PATH in the given folder and fails the test on a nonzero exit code.
    ''' </summary>
    Private Shared Sub Openssl(ByVal dir As String, ByVal args As String)
        Dim p As Process = Process.Start(New ProcessStartInfo("openssl", args) With {.WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardError = True})
        ' Standard error is drained before waiting, so a full pipe buffer cannot keep the child
        ' process from exiting.
        p.StandardError.ReadToEnd()
        p.WaitForExit()
        Assert.Equal(0, p.ExitCode)
    End Sub

    <Fact>
    Public Sub CompressRoundTrips()
        Dim app As New clsMyApp
        ' The 500 repeated characters make the text compressible, so the length check on the
        ' packed form holds.
        Dim text As String = "<Root>Tờ khai hải quan " & New String("x"c, 500) & "</Root>"
        Dim packed As String = app.Compress(text)
        Assert.True(packed.Length < text.Length)
        Assert.Equal(text, app.DeCompress(packed))
        ' For the three-character input, the first four bytes of the packed data are 3, 0, 0, 0.
        Assert.Equal(New Byte() {3, 0, 0, 0}, Convert.FromBase64String(app.LHCCompress("abc")).Take(4).ToArray())
        ' An empty string must come back empty after compressing and decompressing.
        Assert.Equal("", app.LHCDecompress(app.LHCCompress("")))
    End Sub
End Class
