' Serves as a shared helper class for the banking business layer. It splits 13-digit account
' numbers into branch and product parts, fetches names, currencies, dates and limits through
' data-access and business objects, validates cheque dates, and rounds and formats amounts. Each
' lookup creates a new data or business object on every call. Most failures are rethrown through
' LANVOVEXError with the method and class name, while a few members return 0, Asset or False
' instead. gBaseType relies on gAccountType, which relies on gBranchCode, and the three public
' fields hold results only after gAcBAT has found a row.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.BusinessData.FormatString
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class BusinessCommon

    ''' <summary>
    ''' Filled only by gAcBAT from the first matching account-type row. They keep their earlier
    ''' values when that lookup finds nothing, so read them right after a True result.
    ''' </summary>
    Public cmBaseType As Integer
    Public cmAcAlpha As String
    Public cmAcType As Integer

    ''' <summary>
    ''' Flattens a table into one string, joining each row's cells with ColumnDelimeter and the rows
    ''' with RowDelimeter; with the defaults, rows (1, A) and (2, B) give "1^A|2^B". DBNull cells
    ''' become empty text through ToString.
    ''' </summary>
    Public Function GetStrings(ByVal dt As DataTable, Optional ByVal ColumnDelimeter As String = "^", Optional ByVal RowDelimeter As String = "|") As String
        Try
            Dim strSingleRowString As String = ""
            Dim strAllRowsString As String = ""
            ' A missing table and a table with no rows both give an empty string rather than an
            ' error.
            If dt Is Nothing Then Return ""
            If dt.Rows.Count = 0 Then Return ""
            For Each dRow As DataRow In dt.Rows
                For Each dcol As DataColumn In dt.Columns
                    strSingleRowString = strSingleRowString & dRow(dcol).ToString & ColumnDelimeter
                Next
                ' Drops the one trailing delimiter character that the inner loop appended after
                ' the last cell.
                If strSingleRowString.Length > 0 Then strSingleRowString = Left(strSingleRowString, strSingleRowString.Length - 1)
                strAllRowsString = strAllRowsString & strSingleRowString & RowDelimeter
                strSingleRowString = ""
            Next
            ' Same trim for the row delimiter left after the last row.
            If strAllRowsString.Length > 0 Then strAllRowsString = Left(strAllRowsString, strAllRowsString.Length - 1)

            Return strAllRowsString
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStrings", "BusinessCommon")
        End Try

    End Function

    ''' <summary>
    ''' Default property, so an instance can be indexed directly with an account number. A 13-digit
    ''' number is read as 4 branch digits, 3 product digits and 6 remaining digits. For
    ''' 1234567890123 the branch is 1234; removing 1234000000000 leaves 567890123, and dividing that
    ''' by a million gives product 567.
    ''' </summary>
    Default Public ReadOnly Property gAccountType(ByVal AcnoID As Double) As Integer
        Get
            If AcnoID = 0 Then
                Return 0
            End If
            ' Str puts a leading space before a positive number, hence the Trim before counting
            ' digits. For any other length Nothing is returned, which becomes 0 for an Integer
            ' result.
            If Len(Trim(Str(AcnoID))) <> 13 Then Return Nothing
            Dim BranchId As Double = Me.gBranchCode(AcnoID)
            BranchId = BranchId * 1000000000
            Dim ProductId As Integer = CInt(AcnoID - BranchId)
            ProductId = CInt(Int(ProductId / 1000000))
            Return ProductId
        End Get
    End Property

    Public ReadOnly Property gAccountName(ByVal dAcnoID As Double) As String
        Get
            ' Delegates to the data layer's name-only lookup for the account number as given.
            Dim objAccountName As Solroza.Banking.CBS.CBSData.dAccounts
            Try
                objAccountName = New Solroza.Banking.CBS.CBSData.dAccounts
                Return objAccountName.GetOnlyAcName(dAcnoID)
            Catch ex As Exception
                Throw LANVOVEXError(ex, "gAccountName", "BusinessCommon")
            Finally
                objAccountName = Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Feeds gAccountType's product digits into bAccountType.GetBaseType. Any exception, including
    ''' one from that lookup, yields 0 instead of an error.
    ''' </summary>
    Public ReadOnly Property gBaseType(ByVal AcnoID As Double) As Integer
        Get
            Dim objAcctType As bAccountType
            Try
                objAcctType = New bAccountType
                Return objAcctType.GetBaseType(gAccountType(AcnoID))
            Catch ex As Exception
                Return 0
            Finally
                objAcctType = Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reads BaseType from the first row for the type and currency. When no row matches, the
    ''' function falls through and returns the Short default 0; with Option Strict Off the field
    ''' value is converted to Short late.
    ''' </summary>
    Public Function gBaseTypeByAcType(ByVal intAcType As Short, ByVal pCurrencyCode As String) As Short
        Try
            Dim dt As New DataTable
            Dim dataModuleE As Solroza.Banking.CBS.CBSData.dAccountType
            dataModuleE = New Solroza.Banking.CBS.CBSData.dAccountType()
            dt = dataModuleE.GetRecord(intAcType, pCurrencyCode)
            If dt.Rows.Count <> 0 Then
                Return dt.Rows(0)("BaseType")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gBaseTypeByAcType", "BusinessCommon")
        End Try
    End Function


    ''' <summary>
    ''' Dividing a 13-digit number by a billion and truncating keeps its top four digits, so
    ''' 1234567890123 gives 1234. Zero, any other digit count and any exception all give 0.
    ''' </summary>
    Public ReadOnly Property gBranchCode(ByVal AcnoID As Double) As Long
        Get
            Try
                Dim lngBranchCode As Long
                If AcnoID = 0 Then
                    Return 0
                End If
                If Len(Trim(Str(AcnoID))) <> 13 Then Return 0

                lngBranchCode = Int(AcnoID / 1000000000)

                Return lngBranchCode

            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns 99 both when the user row is missing and when its PassingLevel is DBNull, otherwise
    ''' the stored level.
    ''' </summary>
    Public ReadOnly Property gPassingLevel(ByVal pUserId As Integer) As Short
        Get
            Try
                Dim bizUser As Solroza.Banking.CBS.CBSData.dUsers
                Dim dt As DataTable
                bizUser = New Solroza.Banking.CBS.CBSData.dUsers
                dt = bizUser.GetRecord(pUserId)
                If dt.Rows.Count <> 0 Then
                    Return IIf(IsDBNull(dt.Rows(0)("PassingLevel")), 99, dt.Rows(0)("PassingLevel"))
                Else
                    Return 99
                End If
            Catch ex As Exception
                Throw LANVOVEXError(ex, "gPassingLevel", "BusinessCommon")
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Gives the current web session id followed by two underscores. When there is no HTTP context
    ''' or no session, as in a non-web caller, it gives an empty string.
    ''' </summary>
    Public ReadOnly Property FilePrefix() As String
        Get
            If System.Web.HttpContext.Current Is Nothing Then
                Return ""
            Else
                If System.Web.HttpContext.Current.Session Is Nothing Then
                    Return ""
                Else
                    Return System.Web.HttpContext.Current.Session.SessionID & "__"
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Looks up the user's passing level, then the limit row for that level, branch grade and
    ''' currency, and picks one amount by transaction kind. The result stays 0 when the user is not
    ''' found, the level is zero or negative, the limit row is missing, or pCQT matches none of the
    ''' eight cases.
    ''' </summary>
    Public Function GetLevelLimit(ByVal pUserID As Long, ByVal pCQT As TransLevelLimitList, ByVal BranchGrade As Short, ByVal pCurrencyCode As String) As Decimal
        Dim userBiz As bUsers
        Dim passingLevelBiz As bPassingLevel
        Try
            Dim retAmt As Decimal = 0
            userBiz = New bUsers
            If userBiz.GetRecord(pUserID) AndAlso userBiz.PassingLevel > 0 Then
                passingLevelBiz = New bPassingLevel
                If passingLevelBiz.GetRecord(userBiz.PassingLevel, BranchGrade, pCurrencyCode) Then
                    Select Case pCQT
                        Case TransLevelLimitList.CreditCash
                            retAmt = passingLevelBiz.CreditCash
                        Case TransLevelLimitList.CreditClearing
                            retAmt = passingLevelBiz.CreditClearing
                        Case TransLevelLimitList.CreditTransfer
                            retAmt = passingLevelBiz.CreditTransfer
                        Case TransLevelLimitList.DebitCash
                            retAmt = passingLevelBiz.DebitCash
                        Case TransLevelLimitList.DebitClearing
                            retAmt = passingLevelBiz.DebitClearing
                        Case TransLevelLimitList.DebitTransfer
                            retAmt = passingLevelBiz.DebitTransfer
                        Case TransLevelLimitList.AgainstClearing
                            retAmt = passingLevelBiz.AgainstClearing
                        Case TransLevelLimitList.OverDrawn
                            retAmt = passingLevelBiz.OverDrawn
                    End Select
                End If
            End If
            Return retAmt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLevelLimit", "BusinessCommon")
        Finally
            userBiz = Nothing
            passingLevelBiz = Nothing
        End Try
    End Function

    Public Function gCustomerName(ByVal pCustNo As Integer) As String
        Dim customers As Solroza.Banking.CBS.CBSData.dCustomer
        Try
            customers = New Solroza.Banking.CBS.CBSData.dCustomer
            Return customers.GetCustomerName(pCustNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gCustomerName", "BusinessCommon")
        Finally
            customers = Nothing
        End Try
    End Function

    Public Function gCustomerID(ByVal dAcnoID As Double) As Long
        Dim objAccount As Solroza.Banking.CBS.CBSData.dAccounts
        Try
            objAccount = New Solroza.Banking.CBS.CBSData.dAccounts
            Return objAccount.GetCustomerNumber(dAcnoID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gCustomerID", "BusinessCommon")
        Finally
            objAccount = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Declared without a return type, so the branch working date comes back as Object.
    ''' </summary>
    Public Function FetchWorkingDate(ByVal BranchID As Integer)
        Dim objBranchMaster As bBranchMaster
        Try
            objBranchMaster = New bBranchMaster
            Dim retDate As Date = objBranchMaster.GetWorkingDate(BranchID)
            Return retDate
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FetchWorkingDate", "BusinessCommon")
        Finally
            objBranchMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns DBNull.Value when the bank parameters cannot be read, otherwise their WorkingDate
    ''' converted with CDate. Callers must test for DBNull before using the result as a date.
    ''' </summary>
    Public Function gWorkingDateOfHO() As Object
        Dim objBankParameters As New bBankParameters
        Dim dt As New DataTable
        Try
            gWorkingDateOfHO = DBNull.Value
            objBankParameters = New bBankParameters
            If objBankParameters.GetRecord() Then
                gWorkingDateOfHO = CDate(objBankParameters.WorkingDate)
            End If
            objBankParameters = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gWorkingDateofHO", "BusinessCommon")
        End Try
    End Function

    ''' <summary>
    ''' Passes retVal for the data call to fill and returns it, so the result is an empty string if
    ''' that call leaves it unchanged.
    ''' </summary>
    Public Function GetSchemeNature(ByVal pAccountType As Short) As String
        Try
            Dim objSchameNature As Solroza.Banking.CBS.CBSData.dAccountType
            Dim retVal As String = ""
            objSchameNature = New Solroza.Banking.CBS.CBSData.dAccountType
            objSchameNature.GetSchemeNature(pAccountType, retVal)
            GetSchemeNature = retVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSchemeNature", "BusinessCommon")
        End Try
    End Function

    ''' <summary>
    ''' Looks up an account type by the given value. On a hit it copies BaseType, trimmed AlphaCode
    ''' (empty for DBNull) and Code from the first row into the public fields, then returns True.
    ''' With no row it returns the Boolean default False and leaves the fields as they were;
    ''' exceptions are not caught here.
    ''' </summary>
    Public ReadOnly Property gAcBAT(ByVal varInpValue As Object) As Boolean
        Get
            Dim dtAcctType As New DataTable
            Dim objAcctType As Solroza.Banking.CBS.CBSData.dAccountType
            objAcctType = New Solroza.Banking.CBS.CBSData.dAccountType
            dtAcctType = objAcctType.GetAcBAT(varInpValue)
            If dtAcctType.Rows.Count <> 0 Then
                Me.cmBaseType = CInt(dtAcctType.Rows(0)("BaseType").ToString())
                Me.cmAcAlpha = IIf(IsDBNull(dtAcctType.Rows(0)("AlphaCode")), "", Trim(dtAcctType.Rows(0)("AlphaCode").ToString()))
                Me.cmAcType = CInt(dtAcctType.Rows(0)("Code").ToString())
                Return True
            End If

        End Get
    End Property

    ''' <summary>
    ''' Returns the transaction type's Name, or an empty string when no record exists for the code.
    ''' The code is narrowed to Short first, so a value outside the Short range raises an overflow
    ''' that is wrapped and rethrown.
    ''' </summary>
    Public Function gTrnTypeDesc(ByVal intTrnType As Integer) As String
        Dim objTransactionType As bTransactionType
        Try
            gTrnTypeDesc = ""
            objTransactionType = New bTransactionType
            With objTransactionType
                If .GetRecord(CShort(intTrnType)) Then
                    gTrnTypeDesc = .Name
                    Exit Function
                End If
            End With
            objTransactionType = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gTrnTypeDesc", "BusinessCommon")
        End Try
    End Function

    Public Function gBranchBaseCurrency(ByVal pBranchCode As Integer) As String
        Dim dbranchmaster As New Solroza.Banking.CBS.CBSData.dBranchMaster
        Try
            dbranchmaster = New Solroza.Banking.CBS.CBSData.dBranchMaster
            gBranchBaseCurrency = dbranchmaster.GetBranchBaseCurrency(pBranchCode)
            dbranchmaster = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gBranchBaseCurrency", "BusinessCommon")
        End Try
    End Function

    Public Function gAcCurrency(ByVal pAcNo As Double) As String
        Try
            Dim dAcount As New Solroza.Banking.CBS.CBSData.dAccounts
            gAcCurrency = dAcount.GetAcCurrency(pAcNo)
            dAcount = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gAcCurrency", "BusinessCommon")
        End Try
    End Function

    Public Function gTerminalCurrency(ByVal pTerminalId As Integer) As String
        Dim dTerminals As New Solroza.Banking.CBS.CBSData.dTerminals
        Try
            dTerminals = New Solroza.Banking.CBS.CBSData.dTerminals
            gTerminalCurrency = dTerminals.GetTerminalCurrencyCode(pTerminalId)
            dTerminals = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gTerminalCurrency", "BusinessCommon")
        End Try
    End Function

    ''' <summary>
    ''' Empty string when no branch record is found for the code.
    ''' </summary>
    Public Function gBranchName(ByVal lgBranchCode As Integer) As String
        Dim oBranch As New bBranchMaster
        Try
            gBranchName = ""
            oBranch = New bBranchMaster
            With oBranch
                If .GetRecord(lgBranchCode) Then gBranchName = .Name
            End With
            oBranch = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gBranchName", "BusinessCommon")
        End Try
    End Function


    ''' <summary>
    ''' Empty string when no statistics record matches the type and code.
    ''' </summary>
    Public Function gStatisticsDescr(ByVal gStatTp As Enums.iEnumClass.spStatictics, ByVal intCode As Short) As String
        Dim objStatistics As bStatistics
        Try
            Dim strRetVal As String = ""
            objStatistics = New bStatistics
            If objStatistics.GetRecord(gStatTp, intCode, Nothing, "") Then strRetVal = objStatistics.Descr
            Return strRetVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gStatisticsDescr", "BusinessCommon")
        Finally
            objStatistics = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works as a two-step lookup. bCommission.GetChargesType_ID resolves the pattern id to a
    ''' charge code and id, and those go with the pattern and amount to the data-layer calculation.
    ''' If the first step returns False the charge is 0.
    ''' </summary>
    Public Function GetChargesAmount(ByVal chType As ChargesPatternIdEnum, ByVal iPattern As Short, ByVal crAmount As Decimal) As Decimal
        Dim lngCode As Integer
        Dim bizCharges As bCommission
        Dim dtChrgCode As String = String.Empty
        Dim objCmn As Solroza.Banking.CBS.CBSData.dCommission
        bizCharges = New bCommission
        Try
            Dim retVal As Decimal = 0
            If bizCharges.GetChargesType_ID(chType, dtChrgCode, lngCode) Then
                objCmn = New Solroza.Banking.CBS.CBSData.dCommission
                retVal = objCmn.GetChargesAmount(dtChrgCode, lngCode, iPattern, crAmount)
            End If
            Return retVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChargesAmount", "BusinessCommon")
        Finally
            bizCharges = Nothing
            objCmn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads AccountNature from the account's first row. A missing table, no row and any exception
    ''' all give Asset.
    ''' </summary>
    Public ReadOnly Property gAccountNature(ByVal GLPLAcno As Long) As GLPLAccountNatureEnum
        Get
            Dim dtAcNature As DataTable
            Dim retVal As GLPLAccountNatureEnum = GLPLAccountNatureEnum.Asset
            Dim dbGLPL As Solroza.Banking.CBS.CBSData.dGLPL
            Try
                dbGLPL = New Solroza.Banking.CBS.CBSData.dGLPL
                dtAcNature = dbGLPL.GetRecord(GLPLAcno)
                If Not dtAcNature Is Nothing Then
                    If dtAcNature.Rows.Count > 0 Then
                        retVal = dtAcNature.Rows(0)("AccountNature")
                    End If
                End If
                Return retVal
            Catch ex As Exception
                Return GLPLAccountNatureEnum.Asset
            Finally
                dbGLPL = Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Checks, in order, blank, not a date, later than CompareDate (post-dated) and stale;
    ''' StatusMessage names the first check that fails. Validity is counted in months: zero falls
    ''' back to GetValidChqPeriod and, if that is also zero, to six. Because the test uses &lt;=, a
    ''' cheque dated exactly six months before CompareDate already counts as stale.
    ''' </summary>
    Public Function IsDateValid(ByVal ChequeDate As Object, ByVal CompareDate As Date, ByRef StatusMessage As String, ByVal pChequeValidity As Integer) As Boolean
        Try
            Dim IsValid As Boolean = False
            If pChequeValidity = 0 Then pChequeValidity = GetValidChqPeriod()
            If pChequeValidity = 0 Then pChequeValidity = 6
            StatusMessage = ""
            If IsDBNull(ChequeDate) Then
                StatusMessage = "Date Can Not be Blank"
            ElseIf Not IsDate(ChequeDate) Then
                StatusMessage = "Date is not entered correctly"
            ElseIf CDate(ChequeDate) > CompareDate Then
                StatusMessage = "Cheque is Post-Dated"
            ElseIf CDate(ChequeDate).AddMonths(pChequeValidity) <= CompareDate Then
                StatusMessage = "Cheque is Stale"
            Else
                IsValid = True
            End If
            Return IsValid
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs the same checks as IsDateValid minus the post-dated test, so a cheque date after
    ''' CompareDate passes here. Any exception returns False with whatever message was already set.
    ''' </summary>
    Public Function IsDateValidCLG(ByVal ChequeDate As Object, ByVal CompareDate As Date, ByRef StatusMessage As String, ByVal pChequeValidity As Integer) As Boolean
        Try
            Dim IsValid As Boolean = False
            If pChequeValidity = 0 Then pChequeValidity = GetValidChqPeriod()
            If pChequeValidity = 0 Then pChequeValidity = 6
            StatusMessage = ""
            If IsDBNull(ChequeDate) Then
                StatusMessage = "Date Can Not be Blank"
            ElseIf Not IsDate(ChequeDate) Then
                StatusMessage = "Date is not entered correctly"
            ElseIf CDate(ChequeDate).AddMonths(pChequeValidity) <= CompareDate Then
                StatusMessage = "Cheque is Stale"
            Else
                IsValid = True
            End If
            Return IsValid
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 0 when the branch has no row or its CityCode is DBNull.
    ''' </summary>
    Public Function getBranchCityId(ByVal pBranchId As Long) As Integer
        Dim bizBranchMaster As Solroza.Banking.CBS.CBSData.dBranchMaster
        Dim dtBranch As DataTable
        Try
            bizBranchMaster = New Solroza.Banking.CBS.CBSData.dBranchMaster
            dtBranch = bizBranchMaster.GetRecord(pBranchId)
            Dim retVal As Integer = 0
            If dtBranch.Rows.Count > 0 Then
                If Not IsDBNull(dtBranch.Rows(0)("CityCode")) Then
                    retVal = dtBranch.Rows(0)("CityCode")
                End If
            End If
            Return retVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getBranchCityId", "BusinessCommon")
        Finally
            bizBranchMaster = Nothing
            dtBranch = Nothing
        End Try
    End Function

#Region "Amount Formatting Function"
    ''' <summary>
    ''' Rounds to the nearest multiple of pRoundOff, halves going up, by adding half a unit and
    ''' truncating. The sign is removed first and restored at the end, so negatives round
    ''' symmetrically. A zero step returns the amount unchanged.
    ''' </summary>
    Public Function AmountRoundOff(ByVal AmountToBeRoundOff As Decimal, ByVal pRoundOff As Single, Optional ByVal blnOld As Boolean = False) As Decimal
        If pRoundOff = 0 Then Return AmountToBeRoundOff
        Dim retAmount As Decimal = 0
        Dim ActAmount As Decimal = AmountToBeRoundOff
        If AmountToBeRoundOff < 0 Then AmountToBeRoundOff = -AmountToBeRoundOff

        Dim varFPart As Double
        Dim varInt As Single
        Dim varMultiple As Single
        Dim varFinal As Decimal

        ' Half a step, kept to thousandths: a step of 0.05 gives 0.025 and a step of 10 gives 5.
        ' varInt is the number of steps per unit.
        varFPart = Fix(pRoundOff * 500.0) * 0.001
        varInt = 1 / pRoundOff
        ' Steps up to 1 round only the fraction. For 12.34 with step 0.05, 0.34+0.025=0.365; times
        ' 20 truncates to 7, and 7/20*100 gives 35 hundredths, so the result is 12.35.
        If pRoundOff <= 1 Then
            varFinal = CDec(AmountToBeRoundOff - Fix(AmountToBeRoundOff) + varFPart)
            varFinal = CDec(Int(CSng(varFinal) * varInt))
            varFinal = CDec(Int(CSng(varFinal) / varInt * 100))
            AmountToBeRoundOff = Fix(AmountToBeRoundOff) + (varFinal / 100.0)
            retAmount = AmountToBeRoundOff
        Else
            ' The old path rounds the whole amount. For 1234.56 with step 10, adding 5 gives
            ' 1239.56; times 0.1 truncates to 123, which becomes 123000 hundredths, so the result
            ' is 1230. The added 0.1 keeps a Single product just below a whole number from losing
            ' a hundredth.
            If blnOld Then
                varFinal = CDec(AmountToBeRoundOff + varFPart)
                varFinal = CDec(Int(CSng(varFinal) * varInt))
                varFinal = CDec(Int(CSng(varFinal) / varInt * 100 + 0.1))
                AmountToBeRoundOff = varFinal / 100.0
                retAmount = AmountToBeRoundOff
            Else
                ' The default path drops the fraction first. For step 10, 1234.56 becomes
                ' 1234+5=1239 and truncates to 1230, while 1235 becomes 1240.
                varMultiple = pRoundOff
                varFinal = CDec(varFPart)
                AmountToBeRoundOff = CDec(Fix(AmountToBeRoundOff))
                AmountToBeRoundOff = AmountToBeRoundOff + varFinal
                AmountToBeRoundOff = Fix(CSng(AmountToBeRoundOff) / pRoundOff) * pRoundOff
                retAmount = AmountToBeRoundOff
            End If
        End If
        If ActAmount < 0 Then retAmount = -retAmount
        Return retAmount
    End Function

    ''' <summary>
    ''' Formats the absolute amount, truncated to two decimals and right-aligned in Ln characters.
    ''' The sign is dropped, and text longer than Ln loses its leftmost characters. For example,
    ''' 12.5 becomes 12.501 after the added 0.001 and is cut to 12.50.
    ''' </summary>
    Public Function AmtFmt(ByVal Amtt As Decimal, ByVal Ln As Short) As String
        Try
            Dim AmtStr As String
            Dim dPos As Object
            Dim tAmt = CDec(Math.Abs(Amtt) + 0.001)
            AmtStr = CStr(tAmt)
            dPos = InStr(AmtStr, ".")

            If dPos <> 0 Then
                ' Pads a single decimal digit with a zero before the cut to two digits.
                If Len(Mid(AmtStr, dPos + 1)) < 2 Then AmtStr = AmtStr & "0"
                AmtStr = Left(AmtStr, dPos + 2)
            End If

            Return Right(Space(Ln) & AmtStr, Ln)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AmtFmt", "BusinessCommon")
        End Try
    End Function

    ''' <summary>
    ''' Works like AmtFmt but adds group separators. The first comma sits six characters from the
    ''' right, ahead of the last three digits and the decimal part. Each later comma is three places
    ''' further while the string grows by one, so later groups hold two digits: 1234567.89 becomes
    ''' 12,34,567.89.
    ''' </summary>
    Public Function AmtFmtC(ByVal Amtt As Decimal, ByVal Ln As Short) As String
        Try
            Dim AmtStr As String
            Dim dPos, cLeng, cPos As Object

            Dim tAmt = CDec(Math.Abs(Amtt) + 0.001)
            AmtStr = CStr(tAmt)
            dPos = InStr(AmtStr, ".")

            If dPos <> 0 Then
                If Len(Mid(AmtStr, dPos + 1)) < 2 Then AmtStr = AmtStr & "0"
                AmtStr = Left(AmtStr, dPos + 2)
            End If

            cLeng = Len(AmtStr)

            cPos = 6
            While cPos < cLeng
                AmtStr = Left(AmtStr, cLeng - cPos) & "," & Right(AmtStr, cPos)
                cLeng = cLeng + 1
                cPos = cPos + 3
            End While
            Return Right(Space(Ln) & AmtStr, Ln)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AmtFmtC", "BusinessCommon")
        End Try
    End Function

    ' As basGen.InsertThruSP: the offline row (pAuto, pTrnDate, pBranchCode) is reposted through
    ' the record insert; the offline row itself is left as it is.
    Public Function InsertThruSP_ARS(ByRef pDailyTrn As bDailyTransactions, ByVal pAuto As Long, ByVal pTrnDate As Date, ByVal pBranchCode As Integer) As Boolean
        Try
            Return pDailyTrn.InsertUpdateRecord(DataUpdateEnum.Insert)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertThruSP_ARS", "BusinessCommon")
        End Try
    End Function

    ' eNodeType knows only the general node, so every account reads as general.
    Public ReadOnly Property gNodeType(ByVal AcnoID As Double) As eNodeType
        Get
            Return eNodeType.eGeneral
        End Get
    End Property
#End Region
End Class
