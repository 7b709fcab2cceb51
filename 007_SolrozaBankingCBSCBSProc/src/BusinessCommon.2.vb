' Gathers general helpers for the business layer. They round amounts to a step, look up user and
' account details through dUsers and dAccounts, check cheque book start numbers, turn date values
' into DBNull or Date for database use, fetch messages from the BusinessResource assembly and
' insert income leakage rows. Each method works on its own and keeps no shared state. The date
' helpers build on the IsDateNull overloads. Most methods pass any exception back out through
' LANVOVEXError, tagged with the method and class name.
#Region "Namespaces"
Imports Solroza.Banking.CBS.CBSData
#End Region

Partial Public Class BusinessCommon

#Region "Properties"

    ''' <summary>
    ''' Rounds Amountin to the nearest multiple of Round, with halves going away from zero. The
    ''' absolute value is rounded and the sign is put back at the end. Because Amountin is ByRef, a
    ''' negative caller variable is left holding its absolute value.
    ''' </summary>
    Public Function RoundOff(ByRef Amountin As Decimal, ByVal Round As Decimal) As Decimal
        Try
            Dim AccuracyThreshold As Decimal
            Dim IntegralPart As Decimal
            Dim tempAmountin As Decimal

            tempAmountin = Amountin

            If Round = 0 Then
                Return Amountin
            End If  'if round of value is zero 

            If Amountin < 0 Then
                Amountin = -(Amountin)
            End If 'if enterd value is in negative convert in absolute value,and later convert into negative

            ' Works out half of Round, truncated to three decimals, and adds it before truncating
            ' so the result rounds half-up. For example, 0.05 gives Fix(25)*0.001 = 0.025 and 10
            ' gives 5.
            AccuracyThreshold = Fix(Round * 500) * 0.001

            Dim PaiseConversionFactor As Decimal

            PaiseConversionFactor = 1 / Round

            ' Steps of 1 or less round only the fractional part, then add back the whole part. For
            ' 12.37 with step 0.05: 0.37+0.025=0.395, times 20 gives Int 7, 7/20*100 gives 35, so
            ' the result is 12+0.35=12.35. With 12.38, 0.405*20 gives 8, so the result is 12.40.
            If Round <= 1 Then
                IntegralPart = (Amountin - Fix(Amountin)) + AccuracyThreshold
                IntegralPart = Int(IntegralPart * PaiseConversionFactor)
                IntegralPart = Int((IntegralPart / PaiseConversionFactor) * 100)
                RoundOff = Fix(Amountin) + (IntegralPart / 100.0)
            Else
                ' Steps above 1 round the whole amount. The +0.1 guards the Int against a product
                ' that lands just below a whole number. For 1235 with step 10: 1240*0.1 gives 124,
                ' 124/0.1*100 gives 124000, so the result is 1240. For 1234: 1239*0.1 gives Int
                ' 123, so the result is 1230.
                IntegralPart = Amountin + AccuracyThreshold
                IntegralPart = Int(IntegralPart * PaiseConversionFactor)
                IntegralPart = Int(((IntegralPart / PaiseConversionFactor) * 100) + 0.1)
                RoundOff = IntegralPart / 100.0
            End If 'if round of value is less than 1 

            If tempAmountin < 0 Then
                RoundOff = -(RoundOff)
            End If 'if value is -ve convert into -ve

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RoundOff", "BusinessCommon")
        End Try
    End Function

    ''' <summary>
    ''' Returns the user's alpha code when the flag is set, and the name otherwise, taken from the
    ''' first row returned by dUsers. Returns Nothing when no row is found.
    ''' </summary>
    Public ReadOnly Property gUserName(ByVal pUserId As Integer, Optional ByVal blnFetchUserAlphaCode As Boolean = False) As String
        Get
            Dim dsUsers As New dUsers
            Dim RstUsers As DataTable = New DataTable
            Try
                dsUsers = New dUsers
                If blnFetchUserAlphaCode Then
                    RstUsers = dsUsers.GetUserName_AlphaCode(pUserId, dUsers.UserFetchOpt.pFetchAlphaCode)
                Else
                    RstUsers = dsUsers.GetUserName_AlphaCode(pUserId, dUsers.UserFetchOpt.pFetchName)
                End If
                If RstUsers.Rows.Count = 0 Then
                    Return Nothing
                Else
                    If blnFetchUserAlphaCode Then
                        Return RstUsers.Rows(0).Item("alphacode")
                    Else
                        Return RstUsers.Rows(0).Item("name")
                    End If
                End If
            Catch ex As Exception
                Throw LANVOVEXError(ex, "gUserName", "BusinessCommon")
            End Try
        End Get
    End Property 'get user name

    ''' <summary>
    ''' Returns True when the bank nature is 9, in which case no checks run and strErrMsg is left
    ''' untouched. Otherwise the bank parameter record must load. If it does not, the method returns
    ''' False with a "not set" message.
    ''' </summary>
    Public Function ValidStartCheqBookNo(ByVal StartNumber As Integer, _
                                         ByVal Pages As Short, ByRef strErrMsg As String) As Boolean
        Dim RstParam As New bBankParameters
        Try
            ValidStartCheqBookNo = True
            If GetBankNature() <> 9 Then

                RstParam = New bBankParameters
                If (RstParam.GetRecord = True) Then
                    ' The last two digits of the start number must begin a block of Pages leaves
                    ' inside each hundred. With 25 pages, 126 is accepted because it ends in "26",
                    ' and 130 is rejected. A start number of 1 always passes. Page counts not
                    ' listed here pass without a check.
                    Select Case Pages

                        Case 10

                            If StartNumber <> 1 Then
                                If (Not (Right(Trim(StartNumber), 2) = "01" Or Right(Trim(StartNumber), 2) = "11" Or Right(Trim(StartNumber), 2) = "21" Or Right(Trim(StartNumber), 2) = "31" Or Right(Trim(StartNumber), 2) = "41" Or Right(Trim(StartNumber), 2) = "51" Or Right(Trim(StartNumber), 2) = "61" Or Right(Trim(StartNumber), 2) = "71" Or Right(Trim(StartNumber), 2) = "81" Or Right(Trim(StartNumber), 2) = "91")) Then
                                    ValidStartCheqBookNo = False
                                End If
                            End If

                        Case 20

                            If StartNumber <> 1 Then
                                If (Not (Right(Trim(StartNumber), 2) = "01" Or Right(Trim(StartNumber), 2) = "21" Or Right(Trim(StartNumber), 2) = "41" Or Right(Trim(StartNumber), 2) = "61" Or Right(Trim(StartNumber), 2) = "81")) Then
                                    ValidStartCheqBookNo = False
                                End If
                            End If

                        Case 25

                            If StartNumber <> 1 Then
                                If (Not (Right(Trim(StartNumber), 2) = "01" Or Right(Trim(StartNumber), 2) = "26" Or Right(Trim(StartNumber), 2) = "51" Or Right(Trim(StartNumber), 2) = "76")) Then
                                    ValidStartCheqBookNo = False
                                End If
                            End If

                        Case 50

                            If StartNumber <> 1 Then
                                If (Not (Right(Trim(StartNumber), 2) = "01" Or Right(Trim(StartNumber), 2) = "51")) Then
                                    ValidStartCheqBookNo = False
                                End If
                            End If

                        Case 100

                            If StartNumber <> 1 Then If (Not (Right(Trim(StartNumber), 2) = "01")) Then ValidStartCheqBookNo = False

                    End Select

                    If Not ValidStartCheqBookNo Then strErrMsg = "Starting page number is not valid"
                Else
                    ValidStartCheqBookNo = False
                    strErrMsg = "Bank Parameter Not Set."
                End If
            End If
            RstParam = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidStartCheqBookNo", "BusinessCommon")
        End Try
    End Function

    ''' <summary>
    ''' Takes a 13-digit account ID and strips off the branch part scaled by 1e9 and the type part
    ''' scaled by 1e6. For example, if gBranchCode gives 1234 and gAccountType gives 101, the ID
    ''' 1234101000045 leaves 45.
    ''' </summary>
    Public ReadOnly Property gAccountNumber(ByVal AcnoID As Double) As Integer
        Get
            Dim lngBranchCode As Double
            Dim Accounts As Double
            Dim ACno As Double

            Try
                If AcnoID = 0 Then Return 0
                ' Str puts a leading space before positive numbers, so Trim is needed before the
                ' digits are counted. Any ID that is not 13 digits long gives 0.
                If Len(Trim(Str(AcnoID))) <> 13 Then Return 0

                lngBranchCode = Me.gBranchCode(AcnoID)
                lngBranchCode = lngBranchCode * 1000000000

                Accounts = Me.gAccountType(AcnoID)
                Accounts = Accounts * 1000000

                ACno = AcnoID - lngBranchCode - Accounts
                Return ACno
            Catch ex As Exception
                Throw LANVOVEXError(ex, "gAccountNumber", "BusinessCommon")
            End Try

        End Get
    End Property 'get account number

    Public Function CopyUIRsToDBRs(ByVal pRsSrc As DataTable, ByVal pRsTrg As DataTable)

        Try
            Dim rowIndexCol As Integer
            Dim irow As DataRow

            If pRsSrc Is Nothing Then
                Exit Function
            End If
            pRsTrg = pRsSrc.Clone

            For Each irow In pRsTrg.Rows
                For rowIndexCol = 0 To pRsTrg.Columns.Count - 1
                    If pRsTrg.Columns(rowIndexCol).AutoIncrement = True Then

                    ElseIf IsDBNull(irow.Item(rowIndexCol)) Then

                    End If
                Next
            Next
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CopyUIRsToDBRs", "BusinessCommon")
        End Try
    End Function

    ''' <summary>
    ''' Gives back a Date, or DBNull when the input is Nothing, DBNull, blank, the default Date, or
    ''' text that CDate cannot parse. A failed parse ends in the Catch, which also yields DBNull.
    ''' </summary>
    Public Function FormatDateForDB(ByVal obj As Object) As Object
        Dim lConeverted As Object = System.DBNull.Value
        Try
            If obj Is Nothing OrElse IsDBNull(obj) Then
                ' no dates
            ElseIf obj.GetType.ToString = "System.DateTime" Then
                ' A Date compared with Nothing is compared with the default Date value, so an
                ' unset date is stored as DBNull.
                If CDate(obj) = Nothing Then
                    lConeverted = System.DBNull.Value
                Else
                    lConeverted = obj
                End If
            ElseIf obj.ToString.Trim = "" Then
                'return dbnull
            Else
                lConeverted = CDate(obj)
                If CDate(lConeverted) = Nothing Then
                    lConeverted = System.DBNull.Value
                End If
            End If
        Catch ex As Exception
            lConeverted = System.DBNull.Value
        End Try
        Return lConeverted
    End Function

    ''' <summary>
    ''' Builds a report string instead of a Boolean. If the base account is missing, the method
    ''' returns only that message. Otherwise, for each nonzero account in the list, it appends "not
    ''' a valid Account", or appends the customer number and name when they differ from the base
    ''' customer's or are zero. It then always appends the currency, with segments separated by "|".
    ''' </summary>
    Public Function IsAcNosOfSameCustomer(ByVal pBaseAcNo As Double, ByVal ParamArray AcNoToCompare() As Object) As String
        Dim RstAcDetail As DataTable
        Dim iCount As Integer
        Dim strError As String
        Dim lCurrencyCode As String
        Dim strDebitName As String
        Dim lDrCustNo As Long
        Dim dsAcds As New dAccounts
        strError = ""
        Try
            Dim lMaxIndexOfAcNoToCompare As Integer
            lMaxIndexOfAcNoToCompare = UBound(AcNoToCompare)
            dsAcds = New dAccounts
            RstAcDetail = dsAcds.GetRecord(pBaseAcNo)
            If RstAcDetail Is Nothing OrElse RstAcDetail.Rows.Count = 0 Then
                strError = strError & pBaseAcNo & " is not a valid Account "
                Return strError
            End If
            lDrCustNo = RstAcDetail.Rows(0).Item("CustomerNumber")

            strError = ""
            For iCount = 0 To lMaxIndexOfAcNoToCompare
                ' A zero entry is skipped and adds nothing to the result.
                If AcNoToCompare(iCount) = 0 Then Continue For
                RstAcDetail = dsAcds.GetRecord(AcNoToCompare(iCount))
                If RstAcDetail Is Nothing OrElse RstAcDetail.Rows.Count = 0 Then
                    strError = strError & AcNoToCompare(iCount) & " is not a valid Account "
                    Continue For
                End If
                lCurrencyCode = IIf(IsDBNull(RstAcDetail.Rows(0).Item("CurrencyCode")) = True, "", RstAcDetail.Rows(0).Item("CurrencyCode"))
                strDebitName = IIf(IsDBNull(RstAcDetail.Rows(0).Item("Name")) = True, "", RstAcDetail.Rows(0).Item("Name"))
                ' A customer number of DBNull counts as 0, and 0 is always reported, even if the
                ' base customer number also matches it.
                If (IIf(IsDBNull(RstAcDetail.Rows(0).Item("CustomerNumber")) = True, 0, RstAcDetail.Rows(0).Item("CustomerNumber")) <> lDrCustNo) Or (IIf(IsDBNull(RstAcDetail.Rows(0).Item("CustomerNumber")) = True, 0, RstAcDetail.Rows(0).Item("CustomerNumber")) = 0) Then
                    strError = strError & " Customer# of " & AcNoToCompare(iCount) & " is  " & IIf(IsDBNull(RstAcDetail.Rows(0).Item("CustomerNumber")) = True, 0, RstAcDetail.Rows(0).Item("CustomerNumber")) & "|"
                    strError = strError & " Customer Name is " & Trim(RstAcDetail.Rows(0).Item("Name")) & "|"
                End If
                strError = strError & " Transfer A/c Currency is " & lCurrencyCode & "|"
            Next
            Return strError
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsAcNosOfSameCustomer", "BusinessCommon")
        Finally
            RstAcDetail = Nothing
            dsAcds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the account name, or "" when the record is missing or its name is DBNull.
    ''' </summary>
    Public Function GetAcNameForAcNo(ByVal pAcNo As Double) As String
        Dim ds As New dAccounts
        Dim rs As DataTable
        Try
            ds = New dAccounts
            rs = ds.GetRecord(pAcNo)
            If rs Is Nothing Then
                Return ""
            End If
            If rs.Rows.Count <= 0 Then
                Return ""
            End If

            Return IIf(IsDBNull(rs.Rows(0).Item("Name")) = True, _
            "", rs.Rows(0).Item("Name"))
        Catch ex As Exception
            rs = Nothing
            ds = Nothing
            Throw LANVOVEXError(ex, "GetAcNameForACNo", "BusinessCommon")
        End Try
    End Function

    ''' <summary>
    ''' Date is a value type, so IsNothing is always false here. The real test is whether the value
    ''' equals the default Date. Callers passing a typed Date reach this overload, and callers
    ''' passing an Object reach the one below.
    ''' </summary>
    Public Function IsDateNull(ByVal dt As Date) As Boolean
        If IsNothing(dt) OrElse dt = Nothing Then Return True
        Return False
    End Function

    ''' <summary>
    ''' True for anything IsDate rejects, such as Nothing, DBNull, blank or unparseable text, and
    ''' true for the default Date. A conversion error is also treated as null.
    ''' </summary>
    Public Function IsDateNull(ByVal dt As Object) As Boolean
        Try
            If Not IsDate(dt) Then
                Return True
            ElseIf CDate(dt) = Nothing Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function 'is date null

    ''' <summary>
    ''' Hands back the original object when it holds a usable date, so a date string stays a string.
    ''' Any value that IsDateNull treats as empty becomes DBNull.
    ''' </summary>
    Public Function GetDateForDB(ByVal dt As Object) As Object
        If IsDateNull(dt) Then
            Return System.DBNull.Value
        Else
            Return dt
        End If
    End Function 'get date for db

    ''' <summary>
    ''' DBNull is returned as the default Date. This matches IsDateNull, which treats the default
    ''' Date as null.
    ''' </summary>
    Public Function GetDateFromDB(ByVal dt As Object) As Date
        If IsDBNull(dt) Then
            Return Nothing
        Else
            GetDateFromDB = CDate(dt)
        End If
    End Function

    ''' <summary>
    ''' Passes the SQL text straight to basGen.ExecuteQuery and returns its integer result.
    ''' </summary>
    Public Function ExecuteStringQuery(ByVal strQuery) As Integer

        Return basGen.ExecuteQuery(strQuery)

    End Function

    ''' <summary>
    ''' Gets the SQL date format string from DataCommon, with or without quotes depending on
    ''' WithQuote.
    ''' </summary>
    Protected Function SQLDATEFORMAT(Optional ByVal WithQuote As Boolean = False) As String
        Dim dsc As New DataCommon
        Return dsc.GetSQLDateFormatString(WithQuote)
    End Function

    ''' <summary>
    ''' Both values start at the default Date, so Nothing, DBNull, or a failed conversion all
    ''' compare as that default. Two empty inputs therefore count as equal.
    ''' </summary>
    Public Function CompareDate(ByVal objDate1 As Object, ByVal objDate2 As Object) As Boolean
        Dim Date1 As Date = Nothing
        Dim Date2 As Date = Nothing

        Try
            If (objDate1 IsNot Nothing AndAlso (Not IsDBNull(objDate1))) Then
                If (objDate1.GetType.ToString() = "System.DateTime") Then
                    Date1 = CType(objDate1, Date)
                Else
                    Date1 = CDate(objDate1)
                End If
            End If

            If (objDate2 IsNot Nothing AndAlso (Not IsDBNull(objDate2))) Then
                If (objDate2.GetType.ToString() = "System.DateTime") Then
                    Date2 = CType(objDate2, Date)
                Else
                    Date2 = CDate(objDate2)
                End If
            End If
        Catch ex As Exception

        End Try

        If Date1 = Date2 Then
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Picks the resource base name from the enum, falling back to CommonResource for any other
    ''' value, and loads it from the BusinessResource assembly. A key that is missing or has no text
    ''' returns the key itself, trimmed.
    ''' </summary>
    Public Function GetBusinessMessage(ByVal pBusinessResource As BusinessResource, ByVal Key As String) As String
        Dim resourceManager As System.Resources.ResourceManager
        Try
            ' A blank or whitespace key is rejected before any lookup and leaves wrapped by
            ' LANVOVEXError.
            If String.IsNullOrEmpty(Key) OrElse Key.Trim.Length = 0 Then
                Throw New ArgumentNullException("Key", "Key can not be blank.")
            End If

            Dim returnValue As String = String.Empty
            Dim resourcename As String = "BusinessResource.CommonResource"
            Select Case pBusinessResource
                Case BusinessResource.AccountResource
                    resourcename = "BusinessResource.AccountResource"
                Case BusinessResource.TransResource
                    resourcename = "BusinessResource.TransResource"
                Case BusinessResource.CustomerResource
                    resourcename = "BusinessResource.CustomerResource"
                Case BusinessResource.CommonResource2
                    resourcename = "BusinessResource.CommonResource2"
            End Select

            resourceManager = New System.Resources.ResourceManager(resourcename, System.Reflection.Assembly.Load("BusinessResource"))

            ' A failed lookup falls back to the key rather than leaving the outer Catch to raise
            ' an error.
            Try
                returnValue = resourceManager.GetString(Key)
            Catch ex As Exception
                returnValue = Key
            End Try

            If String.IsNullOrEmpty(returnValue) Then
                returnValue = Key
            End If

            Return returnValue.Trim
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBusinessMessage", "BusinessCommon")
        Finally
            ' Runs on every exit, including the rejection of a blank key, so the resource sets are
            ' released whether or not the lookup succeeded.
            If Not IsNothing(resourceManager) Then
                resourceManager.ReleaseAllResources()
            End If
            resourceManager = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Delegates to DataCommon so that callers can get a random string without an instance.
    ''' </summary>
    Public Shared Function GetRandomString() As String
        Return DataCommon.GetRandomString()
    End Function

    ''' <summary>
    ''' Inserts one income leakage row and returns False only when InsertUpdateRecord reports a
    ''' failure. Exceptions are wrapped and thrown.
    ''' </summary>
    Public Function AddRecToIncomeLekage(ByVal ChargesType As Short, _
                                        ByVal pBranchCode As Integer, _
                                         ByVal pTrnDate As Object, _
                                         ByVal pTrnAuto As Integer, _
                                         ByVal DebitAcNo As Long, _
                                         ByVal pPLAcno As Long, _
                                         ByVal pCrDr As Enums.EnumClass.TransactionNatureEnum, _
                                         ByVal pParticulars As String, _
                                         ByVal pChargesNo As Integer, _
                                         ByVal PatternNo As String, _
                                         ByVal SubPaternNo As String, _
                                         ByVal OriginalCharges As Decimal, _
                                         ByVal ModifiedCharges As Decimal, Optional ByVal pTrnAmount As Decimal = 0, Optional ByVal pIsLeakage As Short = 0) As Boolean
        Try
            AddRecToIncomeLekage = True
            Dim clsDBIncomeLekage As New bTrnIncomeLekage
            ' Both charges are rounded to 2 places before comparing, so 10.004 and 10.001 both
            ' become 10.00 and count as unchanged.
            OriginalCharges = Math.Round(OriginalCharges, 2)
            ModifiedCharges = Math.Round(ModifiedCharges, 2)
            With clsDBIncomeLekage
                ' Sets the flag to 0 when the charges are equal and 1 when they differ. Any
                ' nonzero pIsLeakage forces 2, whatever the charges are.
                If pIsLeakage = 0 Then
                    If OriginalCharges = ModifiedCharges Then
                        .isIncomeLekage = 0
                    Else
                        .isIncomeLekage = 1
                    End If
                Else
                    .isIncomeLekage = 2
                End If

                .BranchCode = pBranchCode
                .TrnDate = pTrnDate
                .DailyAuto = pTrnAuto
                .PLAcNo = pPLAcno
                .CrDr = pCrDr
                .DrAcNo = DebitAcNo
                .Particulars = pParticulars
                .TrnAmount = pTrnAmount
                .CommChargesNo = pChargesNo
                .CommPatternNo = PatternNo
                .CommSubPatternNo = SubPaternNo
                .ModifiedCommCharges = ModifiedCharges
                .OrgCommCharges = OriginalCharges
                If Not .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert) Then
                    AddRecToIncomeLekage = False
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddRecToIncomeLekage", "BusinessCommon")
        End Try
    End Function

    ''' <summary>
    ''' Reports whether a date changed and fills the ByRef strings with dd/MM/yyyy text, using ""
    ''' for the side that is empty. When both dates are equal, or both are empty, it returns False
    ''' and leaves the strings untouched.
    ''' </summary>
    Protected Function AreOldDateNewDateDiffer(ByVal OldDate As Object, ByVal NewDate As Object, ByRef sOldValue As String, ByRef sNewValue As String) As Boolean
        Try
            If Not IsDateNull(NewDate) AndAlso Not IsDateNull(OldDate) Then
                If CDate(NewDate) = CDate(OldDate) Then
                    ' Exit Function returns the default False, because the dates match.
                    Exit Function
                Else
                    sOldValue = CDate(OldDate).ToString("dd/MM/yyyy", (New System.Globalization.CultureInfo("en-US")))
                    sNewValue = CDate(NewDate).ToString("dd/MM/yyyy", (New System.Globalization.CultureInfo("en-US")))
                    Return True
                End If
            End If
            ' Reached only when at least one date is empty, so a non-empty new date means a date
            ' was added.
            If Not IsDateNull(NewDate) Then
                sOldValue = ""
                sNewValue = CDate(NewDate).ToString("dd/MM/yyyy", (New System.Globalization.CultureInfo("en-US")))
                Return True
            End If
            ' Here only the old date is present, so a date was cleared.
            If Not IsDateNull(OldDate) Then
                sOldValue = CDate(OldDate).ToString("dd/MM/yyyy", (New System.Globalization.CultureInfo("en-US")))
                sNewValue = ""
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AreOldDateNewDateDiffer", "BusinessCommon")
        End Try
    End Function

#End Region

End Class
