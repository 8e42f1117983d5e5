' Shared helpers, not meant to be instantiated, for passphrase-based Rijndael encryption, SHA-512
' hashing, SecureString conversion, and XML signing and verification. Encrypt and Decrypt share
' one byte layout: a 4-byte IV length, the IV, a 4-byte salt length, the salt, then the
' ciphertext. They also share the same cipher settings and key derivation, so a change to a
' constant or to the layout must be made on both sides. The file variants only add File reads and
' writes. Every hash overload goes through _Hash and returns Base64. SignXmlDocument and
' VerifyXmlDocument work as a pair around an enveloped signature.
Imports System.IO
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Xml



Namespace Security

Public Class CryptoTools

    ''' <summary>
    ''' The IV that Decrypt reads back must match this block size, which is 16 bytes.
    ''' </summary>
    Private Const SymmetricBlockBitLength As Integer = 128
    ''' <summary>
    ''' The 32 bytes taken from Rfc2898DeriveBytes in Encrypt and Decrypt equal 256 / 8, so they
    ''' must change together with this value.
    ''' </summary>
    Private Const SymmetricKeyBitLength As Integer = 256
    ''' <summary>
    ''' Passed as the PBKDF2 iteration count; Encrypt and Decrypt must use the same count or
    ''' decryption derives a different key.
    ''' </summary>
    Private Const SymmetricSaltIterations As Integer = 256

    Private Sub New()
        ' Helpers cannot be instantiated
    End Sub

    '*
    '* Sign an XML file to provide integrity.
    '* You have the private key and everyone else has only the public key.
    '* If someone changes the XML file, the signature can be verified.

    Public Shared Sub SignXmlDocument(document As XmlDocument, privateKey As RSA)
        Dim signedXml = New SignedXml(document)
        signedXml.SigningKey = privateKey
        ' NOTE ABOUT SIGNATURE TRANSFORMS
        ' The RSA Authentication Header will NOT allow extraneous whitespace
        ' between the signature. If any whitespace exists then the signature
        ' will be non-compliant & will not validate.
        '
        ' Use the more generic XML style with no extraneous space:
        '
        signedXml.SignedInfo.CanonicalizationMethod = SignedXml.XmlDsigC14NTransformUrl
        ' An empty URI references the whole document. The enveloped-signature transform leaves the
        ' Signature element out of the digest, so appending that element afterwards does not break
        ' the signature.
        Dim reference = New Reference("")
        reference.AddTransform(New XmlDsigEnvelopedSignatureTransform(False))
        signedXml.AddReference(reference)
        signedXml.ComputeSignature()
        Dim xmlDigitalSignature = signedXml.GetXml()
        ' The signature is appended as the last child of the root element, where VerifyXmlDocument
        ' later finds it by tag name.
        document.DocumentElement.AppendChild(xmlDigitalSignature)
    End Sub

    '*
    '* UNSAFE METHOD
    '* Do not call except for converting SecureString to String when interacting with
    '* third-party APIs when SecureString is not an option.

    Public Shared Function ConvertToUnsecureString(item As SecureString) As String
        If item Is Nothing Then
            Throw New ArgumentNullException("Item cannot be null.")
        End If
        Dim result As String
        Dim bstr As IntPtr = IntPtr.Zero
        Try
            ' The secret is copied into unmanaged memory and read into a managed String; the
            ' unmanaged copy is zeroed and freed in Finally.
            bstr = Marshal.SecureStringToGlobalAllocUnicode(item)
            result = Marshal.PtrToStringUni(bstr)
        Finally
            Marshal.ZeroFreeGlobalAllocUnicode(bstr)
        End Try
        Return result
    End Function


    '*
    '* Decrypt ciphertext.

    Public Shared Function Decrypt(passphrase As String, ciphertext() As Byte) As Byte()
        Using rijndael = New RijndaelManaged()
            rijndael.Padding = PaddingMode.PKCS7
            rijndael.Mode = CipherMode.CFB
            rijndael.BlockSize = SymmetricBlockBitLength
            rijndael.KeySize = SymmetricKeyBitLength
            Using reader = New BinaryReader(New MemoryStream(ciphertext))
                ' Reads the header in the order Encrypt writes it, which leaves the stream
                ' positioned at the first ciphertext byte.
                Dim ivLength As Integer = CInt(reader.ReadUInt32())
                Dim iv As Byte() = reader.ReadBytes(ivLength)
                Dim plaintext As Byte()
                Dim saltLength As Integer = CInt(reader.ReadUInt32())
                Dim salt As Byte() = reader.ReadBytes(saltLength)
                ' The key is derived again from the passphrase and the stored salt, but the IV is
                ' taken from the header rather than derived.
                Using deriveBytes = New Rfc2898DeriveBytes(passphrase, salt, SymmetricSaltIterations)
                    rijndael.Key = deriveBytes.GetBytes(32)
                    rijndael.IV = iv
                End Using
                ' A VB array bound gives one byte more than the remaining ciphertext, and that is
                ' enough because a PKCS7 plaintext is never longer than its ciphertext. For
                ' example, 32 remaining bytes give a 33-byte buffer, which is then trimmed to the
                ' count Read returns.
                plaintext = New Byte(CInt(reader.BaseStream.Length - reader.BaseStream.Position)) {}
                Using cryptoStream = New CryptoStream(reader.BaseStream, rijndael.CreateDecryptor(), CryptoStreamMode.Read)
                    Dim bytesRead As Integer = cryptoStream.Read(plaintext, 0, plaintext.Length)
                    ReDim Preserve plaintext(bytesRead - 1)
                End Using
                Return plaintext
            End Using
        End Using
    End Function

    '*
    '* Decrypt the contents of a file.

    Public Shared Function DecryptFromFile(passphrase As String, filename As String) As Byte()
        Dim ciphertext As Byte() = File.ReadAllBytes(filename)
        Return Decrypt(passphrase, ciphertext)
    End Function

    '*
    '* Encrypt plaintext.

    Public Shared Function Encrypt(passphrase As String, plaintext() As Byte) As Byte()
        ' A fresh 64-byte random salt on each call means that encrypting the same plaintext twice
        ' gives different output.
        Dim salt(63) As Byte
        Using rng = New RNGCryptoServiceProvider()
            rng.GetBytes(salt)
        End Using
        Using rijndael = New RijndaelManaged()
            rijndael.Padding = PaddingMode.PKCS7
            rijndael.Mode = CipherMode.CFB
            rijndael.BlockSize = SymmetricBlockBitLength
            rijndael.KeySize = SymmetricKeyBitLength
            Using deriveBytes = New Rfc2898DeriveBytes(passphrase, salt, SymmetricSaltIterations)
                ' The key and IV come from consecutive output of one derivation: the first 32
                ' bytes are the key and the next 16 are the IV.
                rijndael.Key = deriveBytes.GetBytes(32)
                rijndael.IV = deriveBytes.GetBytes(16)
            End Using
            Using output = New MemoryStream()
                ' With a 16-byte IV and a 64-byte salt, 4 + 16 + 4 + 64 = 88 header bytes come
                ' before the ciphertext.
                output.Write(BitConverter.GetBytes(rijndael.IV.Length), 0, 4)
                output.Write(rijndael.IV, 0, rijndael.IV.Length)
                output.Write(BitConverter.GetBytes(salt.Length), 0, 4)
                output.Write(salt, 0, salt.Length)
                Using cryptoStream = New CryptoStream(output, rijndael.CreateEncryptor(), CryptoStreamMode.Write)
                    cryptoStream.Write(plaintext, 0, plaintext.Length)
                    ' Writes the last padded block into output, so that ToArray sees the complete
                    ' ciphertext.
                    cryptoStream.FlushFinalBlock()
                End Using
                Return output.ToArray()
            End Using
        End Using
    End Function

    '*
    '* Encrypt plaintext into a file.

    Public Shared Sub EncryptToFile(passphrase As String, plaintext() As Byte, filename As String)
        Dim ciphertext As Byte() = Encrypt(passphrase, plaintext)
        File.WriteAllBytes(filename, ciphertext)
    End Sub

    Public Shared Function HashFile(filename As String) As String
        ' Reads the whole file into memory; the 64-byte SHA-512 digest becomes 88 Base64
        ' characters.
        Dim data As Byte() = File.ReadAllBytes(filename)
        Return Convert.ToBase64String(_Hash(data, 0, data.Length))
    End Function

    Public Shared Function HashInput(input As String) As String
        ' Text is hashed as UTF-8, so for the same non-empty text this gives a different result
        ' from the SecureString overload.
        Dim data As Byte() = Encoding.UTF8.GetBytes(input)
        Return Convert.ToBase64String(_Hash(data, 0, data.Length))
    End Function

    Public Shared Function HashInput(input() As Byte) As String
        Return Convert.ToBase64String(_Hash(input, 0, input.Length))
    End Function

    Public Shared Function HashInput(input As SecureString) As String
        Dim result As String
        Dim data As Byte()
        Dim bstr As IntPtr = IntPtr.Zero
        Try
            bstr = Marshal.SecureStringToBSTR(input)
            ' Copies the UTF-16 characters from the BSTR at two bytes each, so ab gives 4 bytes;
            ' the BSTR is zeroed and freed in Finally.
            data = New Byte(input.Length * 2 - 1) {}
            Marshal.Copy(bstr, data, 0, data.Length)
            result = Convert.ToBase64String(_Hash(data, 0, data.Length))
        Finally
            If bstr <> IntPtr.Zero Then
                Marshal.ZeroFreeBSTR(bstr)
            End If
        End Try
        Return result
    End Function

    Private Shared Function _Hash(data() As Byte, offset As Integer, count As Integer) As Byte()
        ' Each call creates its own SHA512 instance, so calls never share a hasher.
        Using sha = SHA512.Create()
            Return sha.ComputeHash(data, offset, count)
        End Using
    End Function

    '*
    '* Verify the signature of a signed XML file with the public key.

    Public Shared Function VerifyXmlDocument(document As XmlDocument, publicKey As RSA) As Boolean
        Dim signatureNode As XmlNode
        Dim signedXml = New SignedXml(document)
        ' Takes the first Signature element in the XML-DSig namespace; a document without one is
        ' not verified.
        signatureNode = document.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl)(0)
        If signatureNode Is Nothing Then Return False
        signedXml.LoadXml(DirectCast(signatureNode, XmlElement))
        ' Recomputes the digest of the document without the enveloped signature and checks it with
        ' the public key, so any change to the signed content gives False.
        Return signedXml.CheckSignature(publicKey)
    End Function

End Class

End Namespace
