Imports System.Security
Imports System.Security.Cryptography
Imports System.Convert
Imports System.Text
Imports System.IO

Public Class clsCryptography
    ''' <summary>
    ''' Filled from the first eight characters of stringKey on each Encrypt or Decrypt call. DES
    ''' needs an eight-byte key, so if those characters encode to more UTF-8 bytes, key creation
    ''' fails and the call returns an empty string.
    ''' </summary>
    Private Shared key As Byte() = {}
    ''' <summary>
    ''' Encrypt and Decrypt share this fixed IV, so Decrypt recovers only text that Encrypt produced
    ''' with this same IV and key.
    ''' </summary>
    Private Shared IV() As Byte = {1, 2, 3, 4, 5, 6, 7, 8}
    Private Shared stringKey As String = "KEY_PLACEHOLDER"

    'Crypt Function
    Public Shared Function Encrypt(ByVal text As String) As String
        Try
            ' Substring throws when stringKey is shorter than eight characters; the Catch turns
            ' that into an empty result.
            key = System.Text.Encoding.UTF8.GetBytes(stringKey.Substring(0, 8))

            Dim des As New DESCryptoServiceProvider()
            Dim inputByteArray() As Byte
            inputByteArray = System.Text.Encoding.UTF8.GetBytes(text)
            Dim ms As New System.IO.MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateEncryptor(key, IV), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            ' FlushFinalBlock writes the padded last block. Without it, ms would be missing that
            ' block and the output could not be decrypted.
            cs.FlushFinalBlock()

            ' Base64 lets the binary ciphertext travel as a string. For example, five ASCII
            ' characters pad to one eight-byte block, which gives twelve Base64 characters.
            Return Convert.ToBase64String(ms.ToArray())

        Catch e As Exception
            ' Even empty input encrypts to one padding block, so an empty return here always
            ' signals a failure.
            Return String.Empty
        End Try
    End Function

    'Decrypt Function
    Public Shared Function Decrypt(ByVal text As String) As String

        Try
            ' "0" is treated as a no-value marker and returns empty without any decryption.
            If text <> "0" Then
                key = System.Text.Encoding.UTF8.GetBytes(stringKey.Substring(0, 8))
                Dim des As New DESCryptoServiceProvider()
                Dim inputByteArray() As Byte
                ' Invalid Base64, or a wrong key or padding at FlushFinalBlock, throws; the empty
                ' Catch falls through to the final Return String.Empty.
                inputByteArray = Convert.FromBase64String(text)
                Dim ms As New System.IO.MemoryStream()
                Dim cs As New CryptoStream(ms, des.CreateDecryptor(key, IV), CryptoStreamMode.Write)
                cs.Write(inputByteArray, 0, inputByteArray.Length)
                cs.FlushFinalBlock()
                Dim encoding As System.Text.Encoding = System.Text.Encoding.UTF8
                Return encoding.GetString(ms.ToArray())
            End If
        Catch e As Exception
        End Try
        Return String.Empty
    End Function
End Class
