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

    ''' <summary>Grouping and parts of AmountToWords: Indian (lakh/crore) unless International
    ''' (million/billion); IntegerOnly drops the fraction; DispCurrCode shows the currency code.</summary>
    <Flags()> Public Enum AmountToWordFormatTypeEnum
        Indian = 0
        International = 1
        IntegerOnly = 2
        DispCurrCode = 4
    End Enum

    Public Enum CurrCodePosEnum
        Before = 1
        After = 2
    End Enum

    Private Shared ReadOnly sOnes() As String = {"", "One", "Two", "Three", "Four", "Five", "Six", "Seven", "Eight", "Nine", "Ten",
        "Eleven", "Twelve", "Thirteen", "Fourteen", "Fifteen", "Sixteen", "Seventeen", "Eighteen", "Nineteen"}
    Private Shared ReadOnly sTens() As String = {"", "", "Twenty", "Thirty", "Forty", "Fifty", "Sixty", "Seventy", "Eighty", "Ninety"}

    ''' <summary>
    ''' The amount in English words, e.g. 1234567.5 Indian: "Twelve Lakh Thirty Four Thousand Five Hundred
    ''' Sixty Seven and Fifty", with pSubCurrName "Paise" appended to the fraction and "Only" at the end when
    ''' pAddOnly. pDecimals is the number of fraction digits (0 takes 2); pLineWidth &gt; 0 wraps the words into
    ''' lines of at most that many characters. A negative amount starts with "Minus".
    ''' </summary>
    Public Shared Function AmountToWords(ByVal pAmount As Decimal, ByVal pDecimals As Integer, ByVal pLineWidth As Integer,
                                         ByVal pFormat As AmountToWordFormatTypeEnum, ByVal pCurrCode As String, ByVal pSubCurrName As String,
                                         ByVal pCurrCodePos As CurrCodePosEnum, ByVal pAddOnly As Boolean, ByVal pLanguage As String) As String
        If Not String.Equals(pLanguage, "en", StringComparison.OrdinalIgnoreCase) Then
            Throw New NotSupportedException("Amount in words is available in English (en) only.")
        End If
        If pDecimals <= 0 Then pDecimals = 2
        Dim blnIndian As Boolean = (pFormat And AmountToWordFormatTypeEnum.International) = 0
        Dim decAbs As Decimal = Math.Abs(pAmount)
        Dim decWhole As Decimal = Decimal.Truncate(decAbs)
        Dim decFrac As Decimal = Math.Round((decAbs - decWhole) * CDec(10 ^ pDecimals), 0)
        Dim sWords As String = If(decWhole = 0, "Zero", WholeToWords(decWhole, blnIndian))
        If decFrac > 0 AndAlso (pFormat And AmountToWordFormatTypeEnum.IntegerOnly) = 0 Then
            sWords &= " and " & WholeToWords(decFrac, blnIndian)
            If Trim(pSubCurrName) <> "" Then sWords &= " " & Trim(pSubCurrName)
        End If
        If pAmount < 0 Then sWords = "Minus " & sWords
        If (pFormat And AmountToWordFormatTypeEnum.DispCurrCode) <> 0 AndAlso Trim(pCurrCode) <> "" Then
            sWords = If(pCurrCodePos = CurrCodePosEnum.After, sWords & " " & Trim(pCurrCode), Trim(pCurrCode) & " " & sWords)
        End If
        If pAddOnly Then sWords &= " Only"
        If pLineWidth <= 0 Then Return sWords

        Dim sbLines As New System.Text.StringBuilder
        Dim sLine As String = ""
        For Each sWord As String In sWords.Split(" "c)
            If sLine <> "" AndAlso sLine.Length + 1 + sWord.Length > pLineWidth Then
                sbLines.Append(sLine).Append(vbCrLf)
                sLine = sWord
            Else
                sLine = If(sLine = "", sWord, sLine & " " & sWord)
            End If
        Next
        Return sbLines.Append(sLine).ToString
    End Function

    ''' <summary>Words of a whole number above 0, in lakh/crore or million/billion groups.</summary>
    Private Shared Function WholeToWords(ByVal pValue As Decimal, ByVal pIndian As Boolean) As String
        Dim sParts As New List(Of String)
        If pIndian Then
            ' Crore above 99 crore is itself spelt in words: 1000 crore is "One Thousand Crore".
            Dim decCrore As Decimal = Decimal.Truncate(pValue / 10000000D)
            If decCrore > 0 Then sParts.Add(WholeToWords(decCrore, True) & " Crore")
            pValue -= decCrore * 10000000D
            Dim intLakh As Integer = CInt(Decimal.Truncate(pValue / 100000D))
            If intLakh > 0 Then sParts.Add(HundredsToWords(intLakh) & " Lakh")
            pValue -= intLakh * 100000D
            Dim intThousand As Integer = CInt(Decimal.Truncate(pValue / 1000D))
            If intThousand > 0 Then sParts.Add(HundredsToWords(intThousand) & " Thousand")
            pValue -= intThousand * 1000D
        Else
            Dim sScales() As String = {"Trillion", "Billion", "Million", "Thousand"}
            Dim decScale As Decimal = 1000000000000D
            For Each sScale As String In sScales
                Dim decGroup As Decimal = Decimal.Truncate(pValue / decScale)
                If decGroup > 0 Then sParts.Add(WholeToWords(decGroup, False) & " " & sScale)
                pValue -= decGroup * decScale
                decScale /= 1000D
            Next
        End If
        If pValue > 0 Then sParts.Add(HundredsToWords(CInt(pValue)))
        Return String.Join(" ", sParts)
    End Function

    ''' <summary>Words of 1 to 999.</summary>
    Private Shared Function HundredsToWords(ByVal pValue As Integer) As String
        Dim sParts As New List(Of String)
        If pValue >= 100 Then sParts.Add(sOnes(pValue \ 100) & " Hundred")
        pValue = pValue Mod 100
        If pValue >= 20 Then
            sParts.Add(sTens(pValue \ 10))
            pValue = pValue Mod 10
        End If
        If pValue > 0 Then sParts.Add(sOnes(pValue))
        Return String.Join(" ", sParts)
    End Function

End Class
