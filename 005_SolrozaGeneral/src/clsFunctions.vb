Imports System.IO

Partial Public Class clsFunctions

    ''' <summary>
    ''' Encrypts a whole file in place with the default key, the same 3DES settings as
    ''' Encrypt3Des (MD5 hash of the key, block mode 4).
    ''' </summary>
    Public Sub EncryptFile(ByVal pFileName As String)
        File.WriteAllBytes(pFileName, TransformFile(File.ReadAllBytes(pFileName), True))
    End Sub

    ''' <summary>Writes the decrypted content of pFileName to pOutFileName.</summary>
    Public Sub DecryptFile(ByVal pFileName As String, ByVal pOutFileName As String)
        File.WriteAllBytes(pOutFileName, TransformFile(File.ReadAllBytes(pFileName), False))
    End Sub

    ''' <summary>The decrypted content of a file written as Unicode text, such as cbsdbconn.txt.</summary>
    Public Function GetStringFromEncryptedFile(ByVal pFileName As String) As String
        Return System.Text.Encoding.Unicode.GetString(TransformFile(File.ReadAllBytes(pFileName), False))
    End Function

    Private Function TransformFile(ByVal pData() As Byte, ByVal pEncrypt As Boolean) As Byte()
        Using objCrypt As New clsCryptoAPI
            objCrypt.Password = objCrypt.StringToByteArray(GetEncryptionKey(CType(0, eSoftware)))
            objCrypt.InputData = pData
            g_intHashType = 1
            If Not If(pEncrypt, objCrypt.Encrypt(g_intHashType, 4), objCrypt.Decrypt(g_intHashType, 4)) Then
                Throw New IOException("The file could not be " & If(pEncrypt, "encrypted.", "decrypted."))
            End If
            Return objCrypt.OutputData
        End Using
    End Function

End Class
