Imports System.Text
Imports System.Math
Imports System.Security.Cryptography
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
''' <summary>
''' Static string-encoding helpers in four independent pairs: a key-shifted hex text scheme
''' (MaHoa/GiaiMa), machine-scoped data protection (Encrypt/Decrypt), TripleDES keyed by a
''' passphrase hash, and RSA through an X.509 certificate; output of one pair is only readable by
''' its partner.
''' </summary>
Public Class clsMaHoa

    'Thuat toan mã hoá chuỗi theo khóa FStr truyền vào
    Public Shared Function MaHoa(ByVal src As String, ByVal FStr As String) As String
        Try
            Dim sTgTuHex As String = ""
            Dim sHex As String = ""
            Dim scurseekKey As Integer = 1
            ' Each character's Asc code becomes two hex digits, so "A" (65) becomes "41"; GiaiMa
            ' splits the text back into pairs, so the round trip holds only for codes from 0 to
            ' 255.
            For i As Integer = 1 To Len(src)
                sTgTuHex = Hex(Asc(Mid(src, i, 1)))
                If Len(sTgTuHex) = 1 Then
                    sTgTuHex = "0" & sTgTuHex
                End If
                sHex = sHex + sTgTuHex
            Next
            Dim sRet As String = ""
            For i As Integer = 1 To Len(sHex)
                ' Each hex digit is shifted by the code of the next key character, with the key
                ' index wrapping to 1 after its last character; with key "ab", "41" becomes
                ' Chr(52+97) & Chr(49+98), that is Chr(149) & Chr(147).
                sRet = sRet + Chr(Asc(Mid(sHex, i, 1)) + Asc(Mid(FStr, scurseekKey, 1)))
                scurseekKey = IIf(scurseekKey = Len(FStr), 1, scurseekKey + 1)
            Next
            Return sRet
        Catch ex As Exception
            ' Any failure returns the input unchanged, so callers cannot tell a failure from an
            ' actual encoding.
            Return src
        End Try
    End Function

    'Thuat toan giai mã chuỗi theo khóa FStr truyền vào
    Public Shared Function GiaiMa(ByVal src As String, ByVal FStr As String) As String
        Try
            Dim scurseekKey As Integer = 1
            Dim sHex As String = ""
            Dim sRet As String = ""
            For i As Integer = 1 To Len(src)
                ' Undoes the shift by subtracting key codes in the same cycle, so the key must
                ' match MaHoa's exactly: Chr(149) - 97 gives "4" and Chr(147) - 98 gives "1".
                sHex = sHex + Chr(Asc(Mid(src, i, 1)) - Asc(Mid(FStr, scurseekKey, 1)))
                scurseekKey = IIf(scurseekKey = Len(FStr), 1, scurseekKey + 1)
            Next
            For i As Integer = 1 To Len(sHex) Step 2
                ' Each two-digit hex pair is parsed back into its character code, so "41" becomes
                ' "A".
                sRet = sRet & Chr(CLng("&H" & Mid(sHex, i, 2)))
            Next
            Return sRet
        Catch ex As Exception
            Return src
        End Try
    End Function

    ''' <summary>
    ''' Passed as entropy to both Protect and Unprotect, so changing it makes every previously
    ''' protected value unreadable.
    ''' </summary>
    Public Shared keyPass() As Byte = {0, 0, 0, 0}

    Public Shared Function Encrypt(ByVal strPassword As String) As String
        Try
            Dim encPV As Byte() = System.Text.Encoding.Unicode.GetBytes(strPassword)

            ' LocalMachine scope ties the result to this computer rather than the current user;
            ' the protected bytes are Base64-encoded so they can be stored as text.
            Return Convert.ToBase64String(ProtectedData.Protect(encPV, keyPass, DataProtectionScope.LocalMachine))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Shared Function Decrypt(ByVal strPassword As String) As String
        ' Empty input returns empty without calling Unprotect; bad Base64 or protected data from
        ' another machine also returns empty.
        If strPassword.Length = 0 Then
            Return ""
        End If
        Try
            Return System.Text.Encoding.Unicode.GetString(ProtectedData.Unprotect(Convert.FromBase64String(strPassword), keyPass, DataProtectionScope.LocalMachine))
        Catch ex As Exception
            Return ""
        End Try
    End Function

#Region " Encrypt/Decript using TrippleDES "


    Public Shared Function Encrypt_TripleDES(ByVal value As String, ByVal key As String) As String

        Dim des As TripleDESCryptoServiceProvider = New TripleDESCryptoServiceProvider

        Try
            ' TripleDES uses an 8-byte block, so the IV is 8 bytes, and Decrypt_TripleDES must set
            ' the same IV.
            des.IV = New Byte(7) {}
            ' The key CryptDeriveKey("RC2", "MD5", 128) derives: the MD5 hash of the key's UTF-8 bytes.
            des.Key = MD5.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(key))
            Dim ms As New MemoryStream(value.Length * 2)
            Dim encStream As CryptoStream = New CryptoStream(ms, des.CreateEncryptor(), CryptoStreamMode.Write)
            Dim plainBytes As [Byte]() = System.Text.Encoding.UTF8.GetBytes(value)
            encStream.Write(plainBytes, 0, plainBytes.Length)
            ' Writes the final padded block, so the output length is the UTF-8 byte count rounded
            ' up to the next multiple of 8: 5 bytes give 8, and 8 bytes give 16.
            encStream.FlushFinalBlock()
            Dim encryptBytes((CType(ms.Length, Integer)) - 1) As Byte

            ' Rewinds the stream so the read starts at the first encrypted byte instead of the
            ' end.
            ms.Position = 0
            ms.Read(encryptBytes, 0, CType(ms.Length, Integer))
            ' Closing the CryptoStream also closes the MemoryStream, so the bytes are read out
            ' before this call.
            encStream.Close()

            Return Convert.ToBase64String(encryptBytes)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Public Shared Function Decrypt_TripleDES(ByVal value As String, ByVal key As String) As String
        Dim des As TripleDESCryptoServiceProvider = New TripleDESCryptoServiceProvider
        Try

            des.IV = New Byte(7) {}

            des.Key = MD5.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(key))

            Dim encStream As CryptoStream
            Dim plainBytes As [Byte]() = Convert.FromBase64String(value)
            Dim ms As New MemoryStream(value.Length)

            encStream = New CryptoStream(ms, des.CreateDecryptor(), CryptoStreamMode.Write)

            encStream.Write(plainBytes, 0, plainBytes.Length)
            ' Removes the padding; a wrong key or altered input usually makes this call throw, and
            ' the exception is rethrown to the caller.
            encStream.FlushFinalBlock()

            Dim DecryptedBytes((CType(ms.Length, Integer)) - 1) As Byte
            ms.Position = 0
            ms.Read(DecryptedBytes, 0, CType(ms.Length, Integer))
            encStream.Close()
            Return System.Text.Encoding.UTF8.GetString(DecryptedBytes)
        Catch ex As Exception
            Throw ex
        End Try


    End Function
#End Region


#Region " Encrypt/Decript using Cert "
    Public Shared Function Encrypt_CertString(ByVal StringEncrypt As String, ByVal sCert As String) As String
        Dim cert As X509Certificate2
        Try
            ' Loaded through the constructor: Import throws where certificates are immutable (Mono).
            cert = New X509Certificate2(Convert.FromBase64String(sCert))
            Return Encrypt_Cert(StringEncrypt, cert)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Shared Function Encrypt_Cert(ByVal StringEncrypt As String, ByVal cert As System.Security.Cryptography.X509Certificates.X509Certificate2) As String
        Try
            Dim ByToEncrypt As Byte()
            Dim myUnicodeEncoder As New System.Text.UnicodeEncoding

            ByToEncrypt = myUnicodeEncoder.GetBytes(StringEncrypt)
            ' The cast requires an RSA public key held by RSACryptoServiceProvider; other key
            ' types throw an InvalidCastException here.
            Dim RSA1 As System.Security.Cryptography.RSACryptoServiceProvider = CType(cert.PublicKey.Key, System.Security.Cryptography.RSACryptoServiceProvider)

            ' False selects PKCS#1 v1.5 padding, which Decrypt_Cert must match; the input is
            ' limited to the key size in bytes minus 11, for example 245 bytes (122 UTF-16
            ' characters) for a 2048-bit key.
            Return Convert.ToBase64String(RSA1.Encrypt(ByToEncrypt, False))
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Public Shared Function Decrypt_Cert(ByVal StringDencrypt As String, ByVal cert As System.Security.Cryptography.X509Certificates.X509Certificate2) As String
        Try
            Dim myUnicodeEncoder As New System.Text.UnicodeEncoding
            Dim ByToDecrypt As Byte() = Convert.FromBase64String(StringDencrypt)

            Dim RSA As System.Security.Cryptography.RSACryptoServiceProvider = Nothing
            ' Checked first because only a certificate that carries its private key can decrypt.
            If Not cert.HasPrivateKey Then Throw New Exception("No private key was found")
            RSA = CType(cert.PrivateKey, System.Security.Cryptography.RSACryptoServiceProvider)
            If RSA Is Nothing Then Throw New Exception("No valid cert was found")
            ' Decodes as UTF-16, matching the encoder in Encrypt_Cert.
            Return myUnicodeEncoder.GetString(RSA.Decrypt(ByToDecrypt, False))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Shared Function ProcesChain(ByVal cert As System.Security.Cryptography.X509Certificates.X509Certificate2, ByVal isOnline As Boolean) As Boolean
        Try
            Dim ch As New X509Chain()
            ' Revocation is checked only for the leaf certificate, either online or from cached
            ' lists depending on isOnline.
            ch.ChainPolicy.RevocationFlag = X509RevocationFlag.EndCertificateOnly
            If isOnline Then
                ch.ChainPolicy.RevocationMode = X509RevocationMode.Online
            Else
                ch.ChainPolicy.RevocationMode = X509RevocationMode.Offline
            End If
            ch.ChainPolicy.UrlRetrievalTimeout = New TimeSpan(0, 0, 30)
            ' A chain ending at an untrusted root still counts as valid, so Build fails mainly on
            ' revocation, expiry or signature errors.
            ch.ChainPolicy.VerificationFlags = X509VerificationFlags.AllowUnknownCertificateAuthority
            Dim valid As Boolean = ch.Build(cert)
            Return valid
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region


End Class
