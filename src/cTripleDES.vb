Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Wraps Triple DES encryption and decryption under a key and IV fixed at construction, for both
''' raw byte arrays and text. Every public method builds a fresh encryptor or decryptor and hands it
''' to Transform, which pushes the input through a CryptoStream into memory and copies the result
''' out. The text overloads encode with UTF-8 and carry ciphertext as Base64. The text Decrypt
''' returns the string "Invalid" when anything fails.
''' </summary>
Class cTripleDES
    Private m_des As TripleDESCryptoServiceProvider = New TripleDESCryptoServiceProvider
    Private m_utf8 As UTF8Encoding = New UTF8Encoding
    Private m_key As Byte()
    Private m_iv As Byte()

    Public Sub New(ByVal key() As Byte, ByVal iv() As Byte)
        m_key = key
        m_iv = iv
    End Sub

    Public Function Encrypt(ByVal input() As Byte) As Byte()
        Encrypt = Transform(input, m_des.CreateEncryptor(m_key, m_iv))
    End Function

    Public Function Decrypt(ByVal input() As Byte) As Byte()
        Decrypt = Transform(input, m_des.CreateDecryptor(m_key, m_iv))
    End Function

    Public Function Encrypt(ByVal text As String) As String
        Dim input As Byte() = m_utf8.GetBytes(text)
        Dim output As Byte() = Transform(input, m_des.CreateEncryptor(m_key, m_iv))
        Encrypt = Convert.ToBase64String(output)
    End Function

    Public Function Decrypt(ByVal text As String) As String
        Try
            Dim input As Byte() = Convert.FromBase64String(text)
            Dim output As Byte() = Transform(input, m_des.CreateDecryptor(m_key, m_iv))
            Decrypt = m_utf8.GetString(output)
        Catch ex As Exception
            ' Transform returns Nothing on a bad key or padding, and GetString then throws, so
            ' either failure lands here along with bad Base64.
            Return "Invalid"
        End Try
    End Function

    Private Function Transform(ByVal input() As Byte, ByVal CryptoTransform As ICryptoTransform) As Byte()
        ' create the necessary streams
        Try
            Dim memStream As MemoryStream = New MemoryStream
            Dim cryptStream As CryptoStream = New CryptoStream(memStream, CryptoTransform, CryptoStreamMode.Write)

            ' transform the bytes as requested
            cryptStream.Write(input, 0, input.Length)
            ' FlushFinalBlock writes the padded last block; without it the output would lack its
            ' final bytes.
            cryptStream.FlushFinalBlock()

            ' Read the memory stream and convert it back into byte array
            memStream.Position = 0
            ' VB array bounds are upper indexes, so Length - 1 gives exactly Length bytes.
            Dim result(memStream.Length - 1) As Byte
            memStream.Read(result, 0, result.Length)

            ' close and release the streams
            memStream.Close()
            cryptStream.Close()

            ' hand back the encrypted buffer
            Transform = result
        Catch ex As Exception
            ' decryption error, leave Transform function unassigned, returns Nothing
        End Try
    End Function
End Class
