Imports System.Security.Cryptography

''' <summary>
''' Settings the 3DES routines of clsFunctions set before each call: the enhanced provider and
''' the hash type (1 = MD5, any other = SHA1) that turns the password into the key.
''' </summary>
Public Module modCryptoAPI
    Public g_blnEnhancedProvider As Boolean
    Public g_intHashType As Integer
End Module

''' <summary>
''' Triple DES over byte arrays: the key is the hash of Password, the data goes in through
''' InputData and comes out through OutputData. Strings travel one byte a character.
''' </summary>
Public Class clsCryptoAPI
    Implements IDisposable

    Public Password() As Byte
    Public InputData() As Byte
    Public OutputData() As Byte
    Public EnhancedProvider As Boolean

    Public Function Encrypt(ByVal pHashType As Integer, ByVal pMode As Integer) As Boolean
        Return Transform(pHashType, pMode, True)
    End Function

    Public Function Decrypt(ByVal pHashType As Integer, ByVal pMode As Integer) As Boolean
        Return Transform(pHashType, pMode, False)
    End Function

    Private Function Transform(ByVal pHashType As Integer, ByVal pMode As Integer, ByVal pEncrypt As Boolean) As Boolean
        Dim oHash As HashAlgorithm
        Dim bytKey() As Byte
        Try
            If pHashType = 1 Then oHash = MD5.Create() Else oHash = SHA1.Create()
            bytKey = oHash.ComputeHash(If(Password, New Byte() {}))
            ReDim Preserve bytKey(15)
            Using oDes As New TripleDESCryptoServiceProvider
                oDes.Mode = CType(pMode, CipherMode)
                oDes.Padding = PaddingMode.PKCS7
                oDes.FeedbackSize = 8
                oDes.Key = bytKey
                oDes.IV = New Byte(7) {}
                Dim oTrans As ICryptoTransform = If(pEncrypt, oDes.CreateEncryptor(), oDes.CreateDecryptor())
                OutputData = oTrans.TransformFinalBlock(InputData, 0, InputData.Length)
            End Using
            Return True
        Catch ex As CryptographicException
            OutputData = New Byte() {}
            Return False
        End Try
    End Function

    Public Function StringToByteArray(ByVal pString As String) As Byte()
        Dim bytOut(pString.Length - 1) As Byte
        For i As Integer = 0 To pString.Length - 1
            bytOut(i) = CByte(AscW(pString(i)) And &HFF)
        Next
        Return bytOut
    End Function

    Public Function ByteArrayToString(ByVal pBytes() As Byte) As String
        Dim sbOut As New System.Text.StringBuilder(pBytes.Length)
        For Each b As Byte In pBytes
            sbOut.Append(ChrW(b))
        Next
        Return sbOut.ToString()
    End Function

    ''' <summary>Two hex digits a character; pUpperCase picks the case of the digits.</summary>
    Public Function ConvertStringToHex(ByVal pString As String, ByVal pUpperCase As Boolean) As String
        Dim sbOut As New System.Text.StringBuilder(pString.Length * 2)
        For Each c As Char In pString
            sbOut.Append((AscW(c) And &HFF).ToString(If(pUpperCase, "X2", "x2")))
        Next
        Return sbOut.ToString()
    End Function

    Public Function ConvertStringFromHex(ByVal pHex As String) As String
        Dim sbOut As New System.Text.StringBuilder(pHex.Length \ 2)
        For i As Integer = 0 To pHex.Length - 2 Step 2
            sbOut.Append(ChrW(Convert.ToInt32(pHex.Substring(i, 2), 16)))
        Next
        Return sbOut.ToString()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Password = Nothing
        InputData = Nothing
        OutputData = Nothing
    End Sub
End Class
