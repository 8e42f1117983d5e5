Imports System.Security
Imports System.Security.Cryptography
Imports System.Xml
Imports Zalrilia.Security

Public Class CryptoToolsTests

    ''' <summary>
    ''' Shared plaintext for the encryption round trips: the UTF-8 bytes of a short ASCII sentence.
    ''' </summary>
    Private Shared ReadOnly _plain As Byte() = Text.Encoding.UTF8.GetBytes("Meet at noon.")

    ''' <summary>
    ''' Builds a SecureString one character at a time, because SecureString has no constructor that
    ''' takes a String. It feeds the SecureString overloads of HashInput and
    ''' ConvertToUnsecureString.
    ''' </summary>
    Private Shared Function _Secure(value As String) As SecureString
        Dim result As New SecureString()
        For Each c As Char In value
            result.AppendChar(c)
        Next
        Return result
    End Function

    <Fact>
    Public Sub DecryptWithSamePassphraseOnlyGivesPlaintextBack()
        Dim secret As Byte() = CryptoTools.Encrypt("passphrase", _plain)
        Assert.Equal(_plain, CryptoTools.Decrypt("passphrase", secret))

        ' A wrong passphrase may either throw CryptographicException, for example on bad padding,
        ' or return other bytes. The test accepts both outcomes and fails only if the wrong
        ' passphrase yields the original plaintext.
        Dim wrong As Byte() = Nothing
        Try
            wrong = CryptoTools.Decrypt("wrong", secret)
        Catch ex As CryptographicException
        End Try
        Assert.False(wrong IsNot Nothing AndAlso wrong.SequenceEqual(_plain))
    End Sub

    <Fact>
    Public Sub EncryptsToFileAndDecryptsFromFile()
        ' GetTempFileName creates an empty file on disk. The Finally block deletes it even when an
        ' assertion fails.
        Dim fileName As String = IO.Path.GetTempFileName()
        Try
            CryptoTools.EncryptToFile("passphrase", _plain, fileName)
            Assert.Equal(_plain, CryptoTools.DecryptFromFile("passphrase", fileName))
        Finally
            IO.File.Delete(fileName)
        End Try
    End Sub

    <Fact>
    Public Sub HashesAreEqualForEqualInputOnly()
        Dim fileName As String = IO.Path.GetTempFileName()
        Try
            IO.File.WriteAllText(fileName, "abc")
            ' File.WriteAllText writes UTF-8 without a byte order mark. HashFile over "abc" must
            ' therefore match HashInput("abc"), which ties the String overload to the UTF-8 bytes
            ' of the text.
            Assert.Equal(CryptoTools.HashInput("abc"), CryptoTools.HashFile(fileName))
            Assert.Equal(CryptoTools.HashInput("abc"), CryptoTools.HashInput(Text.Encoding.UTF8.GetBytes("abc")))
            Assert.NotEqual(CryptoTools.HashInput("abc"), CryptoTools.HashInput("abd"))
            ' HashInput returns the Base64 text of a SHA-512 digest. Decoding it must give the
            ' same 64 bytes that SHA512 computes over the UTF-8 input.
            Assert.Equal(SHA512.Create().ComputeHash(Text.Encoding.UTF8.GetBytes("abc")), Convert.FromBase64String(CryptoTools.HashInput("abc")))
            Assert.Equal(CryptoTools.HashInput(_Secure("abc")), CryptoTools.HashInput(_Secure("abc")))
            Assert.NotEqual(CryptoTools.HashInput(_Secure("abc")), CryptoTools.HashInput(_Secure("abd")))
            ' The SecureString overload hashes the UTF-16 little-endian bytes (Encoding.Unicode)
            ' of the text, not UTF-8. The same characters therefore hash differently through the
            ' String and SecureString overloads.
            Assert.Equal(CryptoTools.HashInput(Text.Encoding.Unicode.GetBytes("abc")), CryptoTools.HashInput(_Secure("abc")))
        Finally
            IO.File.Delete(fileName)
        End Try
    End Sub

    <Fact>
    Public Sub SignedDocumentVerifiesUntilChanged()
        Dim document As New XmlDocument()
        document.LoadXml("<order><amount>10</amount></order>")
        ' The verifying key receives only the public parameters (ExportParameters(False)). This
        ' shows that VerifyXmlDocument needs no private key.
        Using keyPair As RSA = RSA.Create(), publicKey As RSA = RSA.Create()
            publicKey.ImportParameters(keyPair.ExportParameters(False))
            CryptoTools.SignXmlDocument(document, keyPair)
            Assert.True(CryptoTools.VerifyXmlDocument(document, publicKey))

            ' Editing the signed element's text after signing must make verification fail.
            document.SelectSingleNode("/order/amount").InnerText = "1000"
            Assert.False(CryptoTools.VerifyXmlDocument(document, publicKey))
        End Using
    End Sub

    <Fact>
    Public Sub ConvertsSecureStringToItsText()
        Assert.Equal("secret text", CryptoTools.ConvertToUnsecureString(_Secure("secret text")))
    End Sub

End Class
