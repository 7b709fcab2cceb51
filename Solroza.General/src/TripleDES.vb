Imports System.Security.Cryptography
Imports System.IO
Imports System.Text

Public Class TripleDES
    Private m_des As New TripleDESCryptoServiceProvider
    'Crytographic service provider, individual keys.
    Private m_utf8 As New UTF8Encoding
    'Convert string to byte array.
    Private m_key() As Byte
    Private m_iv() As Byte = {1, 7, 4, 5, 6, 3, 2, 8}
    'Initialization vector, 8 bytes. Fixed length for 3DES
    '(for simplicity, 1 to 8)

    Function Encrypt(ByVal [text] As String, ByVal pKey As String) As String
        ' Translate the text to a Byte array.
        Dim input() As Byte = m_utf8.GetBytes([text])

        ' Pad the key to 24 characters and set up the TripleDES key.
        pKey = (pKey & "KEY_PADDING_PLACEHOLDER_").Substring(0, 24)

        m_key = System.Text.Encoding.ASCII.GetBytes(pKey)

        ' Create the encryption object and encrypt.
        Dim output() As Byte = Transform(input, m_des.CreateEncryptor(m_key, m_iv))

        ' Convert the encrypted Byte array to a string and return.
        Return System.Convert.ToBase64String(output)
    End Function

    Function Decrypt(ByVal [text] As String, ByVal pKey As String) As String
        ' Translate the encrypted text to a Byte array.
        Dim input() As Byte = System.Convert.FromBase64String([text])

        ' Pad the key to 24 characters and set up the TripleDES key.
        pKey = (pKey & "KEY_PADDING_PLACEHOLDER_").Substring(0, 24)
        m_key = System.Text.Encoding.ASCII.GetBytes(pKey)

        ' Create the decryption object and decrypt.
        Dim output() As Byte = Transform(input, m_des.CreateDecryptor(m_key, m_iv))

        ' Convert the decrypted Byte array to a string and return.
        Return m_utf8.GetString(output)
    End Function

    Function EncryptWithSWKey(ByVal [text] As String, ByVal pSoftware As clsFunctions.eSoftware) As String

        ' Translate the text to a Byte array.
        Dim input() As Byte = m_utf8.GetBytes([text])
        Dim oFunc As New clsFunctions
        Dim sKey As String
        Dim output() As Byte


        Try
            sKey = oFunc.GetEncryptionKey(pSoftware)

            ' Pad the key to 24 characters and set up the TripleDES key.
            sKey = (sKey & "KEY_PADDING_PLACEHOLDER_").Substring(0, 24)
            m_key = System.Text.Encoding.ASCII.GetBytes(sKey)

            output = Transform(input, m_des.CreateEncryptor(m_key, m_iv))
            EncryptWithSWKey = System.Convert.ToBase64String(output)
        Catch ex As Exception
            Throw
        End Try

    End Function

    Function DecryptWithSWKey(ByVal [text] As String, ByVal pSoftware As clsFunctions.eSoftware) As String

        Dim input() As Byte
        Dim sKey As String
        Dim output() As Byte
        ' Translate the encrypted text to a Byte array.
        input = System.Convert.FromBase64String([text])
        Dim oFunc As New clsFunctions

        Try
            ' Pad the key to 24 characters and set up the TripleDES key.
            sKey = oFunc.GetEncryptionKey(pSoftware)
            sKey = (sKey & "KEY_PADDING_PLACEHOLDER_").Substring(0, 24)
            m_key = System.Text.Encoding.ASCII.GetBytes(sKey)

            ' Create the decryption object and decrypt.
            output = Transform(input, m_des.CreateDecryptor(m_key, m_iv))

            ' Convert the decrypted Byte array to a string and return.
            DecryptWithSWKey = m_utf8.GetString(output)
        Catch ex As Exception
            Throw
        End Try

    End Function

    Private Function Transform(ByVal input() As Byte, _
        ByVal CryptoTransform As ICryptoTransform) As Byte()
        Try
            ' Create the necessary streams.
            Dim memStream As MemoryStream = New MemoryStream()
            Dim cryptStream As CryptoStream = New CryptoStream(memStream, _
                CryptoTransform, CryptoStreamMode.Write)
            ' Transform the bytes as requested.
            cryptStream.Write(input, 0, input.Length)
            cryptStream.FlushFinalBlock()
            ' Read the memory stream and  
            ' convert it back to the Byte array. 
            memStream.Position = 0
            Dim result(CInt(memStream.Length - 1)) As Byte
            memStream.Read(result, 0, CInt(result.Length))
            ' Close both streams. 
            memStream.Close()
            cryptStream.Close()
            ' Return the transformed Byte array.
            Return result
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
