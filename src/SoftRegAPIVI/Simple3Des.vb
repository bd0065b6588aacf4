Imports System.Security.Cryptography
Imports System.Text

Namespace SoftRegAPIVI
''' <summary>
''' TripleDES加解密类，密钥和向量都由给定的密码串经哈希得出
''' </summary>
Public Class Simple3Des
    ''' <summary>
    ''' One provider per instance holds the key and IV set in the constructor, and every encryptor
    ''' and decryptor is made from it.
    ''' </summary>
    Private ReadOnly tripleDes As New TripleDESCryptoServiceProvider

    ''' <summary>
    ''' 用密码串初始化密钥和向量
    ''' </summary>
    Public Sub New(ByVal key As String)
        ' TripleDES defaults to a 192-bit key, so the key is the first 24 bytes of the hash. The
        ' 64-bit block gives an 8-byte IV, which is the first 8 bytes of that same hash.
        tripleDes.Key = TruncateHash(key, tripleDes.KeySize \ 8)
        tripleDes.IV = TruncateHash(key, tripleDes.BlockSize \ 8)
    End Sub

    Private Shared Function TruncateHash(ByVal key As String, ByVal length As Integer) As Byte()
        ' SHA-256 always yields 32 bytes, enough for both lengths. The string is hashed as UTF-16
        ' bytes.
        Dim hash As Byte() = New SHA256Managed().ComputeHash(Encoding.Unicode.GetBytes(key))
        ' ReDim Preserve cuts the hash down to length bytes and keeps the leading ones.
        ReDim Preserve hash(length - 1)
        Return hash
    End Function

    ''' <summary>
    ''' 加密字符串，返回Base64密文
    ''' </summary>
    Public Function EncryptData(ByVal plaintext As String) As String
        ' Encoding.Unicode must match DecryptData, or the text will not round-trip.
        Dim plaintextBytes As Byte() = Encoding.Unicode.GetBytes(plaintext)
        ' TransformFinalBlock pads to the 8-byte block size, so the output is a multiple of 8
        ' bytes.
        Dim encrypted As Byte() = tripleDes.CreateEncryptor().TransformFinalBlock(plaintextBytes, 0, plaintextBytes.Length)
        Return Convert.ToBase64String(encrypted)
    End Function

    ''' <summary>
    ''' 解密Base64密文
    ''' </summary>
    Public Function DecryptData(ByVal encryptedtext As String) As String
        ' Text that is not Base64 throws a FormatException here, before any decryption.
        Dim encryptedBytes As Byte() = Convert.FromBase64String(encryptedtext)
        Dim plaintextBytes As Byte() = tripleDes.CreateDecryptor().TransformFinalBlock(encryptedBytes, 0, encryptedBytes.Length)
        Return Encoding.Unicode.GetString(plaintextBytes)
    End Function
End Class
End Namespace
