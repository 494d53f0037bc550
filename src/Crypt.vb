' Provides reversible Triple DES string encryption, a random hex key generator and three one-way
' digests. The Triple DES pair derives its key by hashing the key string with MD5 and uses ECB
' mode. Text travels as ASCII bytes and the ciphertext as Base64, so DecryptTripleDES recovers
' only text produced by EncryptTripleDES with the same key string. The hash functions encode text
' as UTF-8 and return Base64 digests.
Imports System.Text
Imports System.Security.Cryptography
Public Class Crypt
    Public Shared Function EncryptTripleDES(ByVal sKey As String, ByVal sIn As String) As String
        '鍵の作成
        Dim csKey As MD5CryptoServiceProvider = New MD5CryptoServiceProvider

        Dim tDES As New TripleDESCryptoServiceProvider()
        ' MD5 always yields 16 bytes, a length Triple DES accepts as a key, so a key string of any
        ' length gives a usable key.
        tDES.Key = csKey.ComputeHash(Encoding.ASCII.GetBytes(sKey))
        tDES.Mode = CipherMode.ECB
        Dim ict As ICryptoTransform = tDES.CreateEncryptor()

        ' ASCII encoding turns every character above 127 into '?', so such text does not come back
        ' unchanged after decryption.
        Dim sinBT() As Byte = Encoding.ASCII.GetBytes(sIn)
        ' TransformFinalBlock pads to whole 8-byte blocks; for example 5 input bytes become 8
        ' cipher bytes, which Base64 writes as 12 characters.
        Dim EncryptByte() As Byte = ict.TransformFinalBlock(sinBT, 0, sinBT.Length)
        Return Convert.ToBase64String(EncryptByte)
    End Function

    Public Shared Function DecryptTripleDES(ByVal sKey As String, ByVal sOut As String) As String
        '鍵作成
        Dim csKey As MD5CryptoServiceProvider = New MD5CryptoServiceProvider

        Dim tDES As New TripleDESCryptoServiceProvider()
        tDES.Key = csKey.ComputeHash(Encoding.ASCII.GetBytes(sKey))
        tDES.Mode = CipherMode.ECB
        Dim ict As ICryptoTransform = tDES.CreateDecryptor()

        ' Input that is not valid Base64 throws a FormatException here.
        Dim soutBT() As Byte = Convert.FromBase64String(sOut)
        Dim DecryptByte() As Byte = ict.TransformFinalBlock(soutBT, 0, soutBT.Length)
        Return Encoding.ASCII.GetString(DecryptByte)
    End Function

    Public Shared Function CreateKey(ByVal bytes As Integer) As String
        Dim rnd As RNGCryptoServiceProvider = New RNGCryptoServiceProvider()
        ' VB array bounds are inclusive, so bytes - 1 gives exactly bytes elements; 16 bytes give
        ' a 32-character hex string.
        Dim key(bytes - 1) As Byte

        rnd.GetBytes(key)

        Return BytesToHexString(key)
    End Function

    Private Shared Function BytesToHexString(ByVal bytes As Byte()) As String
        Dim buffer As StringBuilder = New StringBuilder(64)

        For counter As Integer = 0 To bytes.Length - 1
            ' X2 writes each byte as two uppercase hex digits, so 10 becomes 0A.
            buffer.Append(String.Format("{0:X2}", bytes(counter)))
        Next

        Return buffer.ToString()
    End Function

    Public Shared Function EncryptMD5(ByVal PlainText As String) As String
        ' Passing Nothing makes GetBytes throw ArgumentNullException; the same holds for the other
        ' two digests.
        Dim byteword As Byte() = System.Text.Encoding.UTF8.GetBytes(PlainText)

        Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()

        Dim resultbyte As Byte() = md5.ComputeHash(byteword)

        ' An MD5 digest is 16 bytes, which Base64 renders as 24 characters.
        Return Convert.ToBase64String(resultbyte)
    End Function

    Public Shared Function EncryptSHA1(ByVal PlainText As String) As String
        Dim byteword As Byte() = System.Text.Encoding.UTF8.GetBytes(PlainText)

        Dim SHA1 As New System.Security.Cryptography.SHA1CryptoServiceProvider()

        Dim resultbyte As Byte() = SHA1.ComputeHash(byteword)

        ' A SHA-1 digest is 20 bytes, giving 28 Base64 characters.
        Return Convert.ToBase64String(resultbyte)
    End Function

    Public Shared Function EncryptSHA256(ByVal PlainText As String) As String
        Dim byteword As Byte() = System.Text.Encoding.UTF8.GetBytes(PlainText)

        Dim SHA256 As New System.Security.Cryptography.SHA256CryptoServiceProvider()

        Dim resultbyte As Byte() = SHA256.ComputeHash(byteword)

        ' A SHA-256 digest is 32 bytes, giving 44 Base64 characters.
        Return Convert.ToBase64String(resultbyte)
    End Function
End Class
