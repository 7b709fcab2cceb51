' Reads and writes the side records tied to one daily transaction: NRD, pension payment, pay
' order, cross-currency, TrnSpl rate text, advance details, CPCS clearing and customer PIS. It
' also creates SBCA TOD limits and checks IB entry, passbook printing and cheque numbers. Most
' private helpers key their record on the current transaction's branch, date and auto number, so
' those fields must be set before the helpers run. Update helpers act only for certain voucher
' types and process modes, and return False for any other case. Exceptions are wrapped by
' LANVOVEXError with the method name and g_modName and then rethrown, while business failures add
' text to ErrorStr.
#Region " Imports declaration "

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData.dDailytransactions
Imports Solroza.Banking.CBS.CBSData.dBranchBalance

#End Region

Partial Public Class bDailyTransactions : Inherits BusinessCommon : Implements IDisposable

#Region " General declarations ( Contants, Delegates, Properties etc...)"

#End Region

#Region " Private Data and Variable  "


#Region "General Fields"
    'Unique seq No for  every transaction for entire bank
    ' Credit = 1 or Debit = 2
#End Region

    '***********************************************************************



#End Region


#Region "Property Get / Set Procedures  "

    ''' <summary>
    ''' Passes all filters unchanged to the data layer and returns its table of candidate
    ''' transactions to mark as suspicious; no filtering happens here.
    ''' </summary>
    Public Function GetListToMarkSuspiciousTrans(ByVal pBrCode As Integer, ByVal pTrnType As Short, ByVal pCrDr As Byte, ByVal pFromAmount As Decimal, ByVal pToAmount As Decimal, ByVal pWorkingDate As Date, ByVal pTrnDate As Date, ByVal pAcBaseTypes As String, ByVal pCustID As Long, ByVal pAcno As Double) As DataTable
        Dim objTransaction As dDailytransactions
        Try
            objTransaction = New dDailytransactions
            Return objTransaction.GetListToMarkSuspiciousTrans(pBrCode, pTrnType, pCrDr, pFromAmount, pToAmount, pWorkingDate, pTrnDate, pAcBaseTypes, pCustID, pAcno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkSuspiciousTrans", g_modName)
        Finally
            objTransaction = Nothing
        End Try
    End Function

    Private Function getNRDTransaction() As Boolean
        Try
            ' Looks up the NRD record by this transaction's auto number and date, passing Nothing
            ' for the third key, and returns whether one was found.
            Return NRDTransactions.GetRecordByDailyAuto(TrnAuto, TrnDate, Nothing)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getNRDTransaction", g_modName)
        End Try

    End Function
    Private Function GetPensionPayment() As Boolean
        Try
            ' Unlike the NRD lookup, the pension record is keyed by branch as well as by auto
            ' number and date.
            Return PensionPayment.GetRecordByDailyAuto(TrnAuto, TrnDate, BranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPensionPayment", g_modName)
        End Try
    End Function
    'Find out NRD Transactions

    Private Function UpdateNRDtransactions(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Try
            ' Runs only for NRI vouchers that are credit or contra and only in the back-dated
            ' entry, authorisation or deletion modes; in every other case the function returns its
            ' default False without touching NRDTransactions.
            If mvarVoucherType = VoucherTypesEnum.NRI _
                    And (mvarCrDr = TransactionNatureEnum.Credit Or mvarCrDr = TransactionNatureEnum.Contra) _
                    And (TrnProcessType = TransProcessEnum.BackDatedAuthorisation _
                                        Or TrnProcessType = TransProcessEnum.BackDatedEntry _
                                        Or TrnProcessType = TransProcessEnum.BackDatedDeleted) Then
                With NRDTransactions
                    .TrnDate = mvarTrnDate
                    .DailyAuto = mvarAuto
                    ' Only the process type with value 3 sets Status to "9"; the other back-dated
                    ' modes keep whatever Status NRDTransactions already holds.
                    If TrnProcessType = 3 Then
                        .Status = "9"
                    End If
                    UpdateNRDtransactions = .InsertUpdateRecord(UpdateMode)
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateNRDtransactions", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Both parameters are ByRef but are only read. Acts only when pPayOrder is 3 and the process
    ''' is a clearing batch deletion.
    ''' </summary>
    Private Sub UpdatePayOrder(ByRef pPayOrder As Integer, ByRef UpdateMode As DataUpdateEnum)
        Dim bOk As Boolean
        Dim dtPayOrder As New DataTable
        Dim dtPayOrderDTL As New DataTable
        Dim objDBTrn As New dDailytransactions
        Dim lngAuto As Integer
        Dim objPayOrderDBC As New dPayOrderTransactions
        Try
            If pPayOrder = 3 Then
                If TrnProcessType = TransProcessEnum.ClearingBatchDeletion Then
                    ' The pay order BC row is found by ScrollID, and its first row supplies the
                    ' Auto and TrnDate used as the key for the detail lookup.
                    dtPayOrder = objDBTrn.GetPayOrderBC(ScrollID)
                    If dtPayOrder.Rows.Count > 0 Then
                        lngAuto = dtPayOrder.Rows(0)("Auto")

                    Else
                        Exit Sub
                    End If
                    dtPayOrderDTL = objPayOrderDBC.GetPayOrderDBC(lngAuto, dtPayOrder.Rows(0)("TrnDate"))
                    ' A detail row is inserted only when none exists, so calling this again for
                    ' the same batch adds no duplicate.
                    If dtPayOrderDTL.Rows.Count = 0 Then
                        With PayOrderDetails
                            ' DebitAcno takes AcNo before GetRecord runs and Acno takes it
                            ' afterwards; if GetRecord loads transaction lngAuto into this object,
                            ' the two account numbers and the later fields can come from different
                            ' transactions.
                            .DebitAcno = AcNo
                            If GetRecord(BranchCode, TrnDate, lngAuto, Nothing, Nothing) Then

                                .Acno = AcNo
                            End If
                            .BranchCode = BranchCode
                            .Auto_Renamed = lngAuto
                            .TrnDate = TrnDate
                            .Amount = Amount
                            .Operator_Renamed = OperatorID
                            .Supervisor = Supervisor
                            .Favouring = RemitDetails.Favouring
                            .AuthoSign1 = RemitDetails.AuthoriseSign1
                            .AuthoSign2 = RemitDetails.AuthoriseSign2
                            .CrossingMarking = RemitDetails.CrossMarking
                            .Commission = RemitDetails.Commission
                            .RemmitterName = RemitDetails.RemmiterName
                            .AccountParticular = RemitDetails.BCRemarks
                            .InstrumentNumber = RemitDetails.InstrumentNumber
                            .alphaseries = RemitDetails.InstrumentNumber
                            .CurrencyCode = CurrencyCode
                            .CurrencyRate = CurrencyRate
                            .CurrencyAmount = CurrencyAmount
                            ' A new row always starts as drawn by customer and not printed.
                            .Status = PayOrderStatusEnum.DrawnByCustomer
                            .PrintedStatus = PayOrderPrintStatusEnum.NotPrinted
                            bOk = .InsertUpdateRecord(DataUpdateEnum.Insert)
                            ' A failed insert appends message Trn0161 to ErrorStr and returns
                            ' quietly instead of throwing, so callers must check ErrorStr.
                            If Not bOk Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0161") & "|"
                                Exit Sub
                            End If
                        End With
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePayOrder", g_modName)
        End Try
    End Sub

#End Region

#Region "Financial Function"

#Region "Older Applicaiton Codes "

    ''' <summary>
    ''' Stores the two cross-currency rates as "buy|sell" text in TrnSpl Particulars with Status 0;
    ''' for example, rates 82.5 and 83.1 are saved as "82.5|83.1". GetCrossCCyBuyAndSellRate reads
    ''' this format back.
    ''' </summary>
    Function UpdateCrossCCyEntryInTrnSpl(ByVal pDailyAuto As Long, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal pTrnBuyRate As Decimal, ByVal pTrnSellRate As Decimal, ByVal pCCyCode As String) As Boolean
        Dim objTrnSpl As bTrnSpl        ''  Object of Business Layer for Original TrnSpl
        Dim blnisUpdate As Boolean
        Try
            objTrnSpl = New bTrnSpl
            With objTrnSpl

                .TrnNo = pDailyAuto
                .TrnDate = pTrnDate
                .BranchCode = pBranchCode
                .Status = 0
                ' The rates are joined with implicit string conversion and parsed back with CDec,
                ' so both depend on the same culture settings to round-trip.
                .Particulars = pTrnBuyRate & "|" & pTrnSellRate
                blnisUpdate = .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
            Return blnisUpdate
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCrossCCyEntryInTrnSpl", g_modName)
        Finally
            objTrnSpl = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True whether or not a TrnSpl record exists; when none is found, the ByRef rates keep
    ''' the values the caller passed in.
    ''' </summary>
    Function GetCrossCCyBuyAndSellRate(ByVal pDailyAuto As Long, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByRef poutTrnBuyRate As Decimal, ByRef poutTrnSellRate As Decimal) As Boolean
        Dim objTrnSpl As New bTrnSpl       ''  Object of Business Layer for Original TrnSpl
        Dim pcl As String                              ''  BuyRate|SellRate
        Dim lines() As String
        Try
            With objTrnSpl
                If .GetRecord(pDailyAuto, pTrnDate, pBranchCode, Nothing) Then
                    pcl = .Particulars

                    ' Needs at least two parts. Text without "|" throws on lines(1), and the error
                    ' is wrapped by LANVOVEXError.
                    lines = pcl.Split(CChar("|"))
                    ' For "82.5|83.1", lines(0) gives a buy rate of 82.5 and lines(1) gives a sell
                    ' rate of 83.1.
                    poutTrnBuyRate = CDec(lines(0))
                    poutTrnSellRate = CDec(lines(1))

                End If
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCrossCCyBuyAndSellRate", g_modName)
        Finally
            objTrnSpl = Nothing
        End Try
    End Function

    Private Function UpdateAdvanceTransactions() As Boolean
        Dim objTrnAdvanceDetails As New bTrnAdvanceDetails
        Try
            UpdateAdvanceTransactions = False
            UpdateAdvanceTransactions = True
            ' Advance detail rows are written only when the voucher did not come from the Advances
            ' or ODBC modules; for those modules the function returns True without inserting
            ' anything.
            If Not (VoucherTakenFrom = ModuleTypesEnum.Advances _
            Or VoucherTakenFrom = ModuleTypesEnum.ODBC) Then
                objTrnAdvanceDetails = New bTrnAdvanceDetails
                With objTrnAdvanceDetails
                    ' The row records the late interest due and received and the recovered
                    ' interest, charges and penal amounts for this transaction's account, branch,
                    ' auto number and date.
                    .AcNo = AcNo
                    .BranchCode = BranchCode
                    .DailyAuto = TrnAuto
                    .TrnDate = TrnDate
                    .LateIntDue = mvarLateIntDue
                    .LateIntRec = mvarLateIntRec
                    .SilentIntRec = mvarLoanRecInterest
                    .Silentcharges = mvarLoanRecCharges
                    .SilentPenal = mvarLoanRecPenal

                    UpdateAdvanceTransactions = .InsertUpdateRecord(DataUpdateEnum.Insert)
                    Return UpdateAdvanceTransactions
                End With
            End If
            objTrnAdvanceDetails = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAdvanceTransactions", g_modName)
        End Try
    End Function

    Private Function IBEntryAllowedForUser() As Boolean
        Dim clsPassLvl As bPassingLevel
        Try
            ' Vouchers from TBA, HO data entry or GSS skip the passing-level check and are always
            ' allowed.
            If mvarVoucherTakenFrom = ModuleTypesEnum.TBA _
            Or mvarVoucherTakenFrom = ModuleTypesEnum.HO_DataEntry _
            Or mvarVoucherTakenFrom = ModuleTypesEnum.GSS Then
                Return True
            End If
            Dim objUser As New bUsers
            objUser.GetRecord(mvarOperator)
            clsPassLvl = New bPassingLevel
            ' The passing level is found from the operator's level, the branch grade and the
            ' currency; when no matching record exists, the function falls through and returns its
            ' default False.
            If clsPassLvl.GetRecord(objUser.PassingLevel, New dBranchMaster().GetBranchGrade(mvarBranchCode), mvarCurrencyCode) Then
                If clsPassLvl.IBEntryAllowed = False Then
                    Return False
                Else
                    Return True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IBEntryAllowedForUser", g_modName)
        Finally
            clsPassLvl = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the account type's branch setting PassbookPrintingAllow is positive;
    ''' zero, a negative value or a missing record all give False.
    ''' </summary>
    Private Function IsPassbookPrintingAllow(ByVal pBranchCode As Integer, ByVal pAcType As Integer, ByVal pCurrencyCode As String) As Boolean
        Dim objAcTypeBr As bAccountTypeBr

        IsPassbookPrintingAllow = False
        Try
            objAcTypeBr = New bAccountTypeBr
            If objAcTypeBr.GetRecord(pAcType, pBranchCode, pCurrencyCode, True) Then
                IsPassbookPrintingAllow = IIf(objAcTypeBr.PassbookPrintingAllow <= 0, False, True)
            End If
            objAcTypeBr = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsPassbookPrintingAllow", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Thin pass-through: the data layer picks the daily auto number for the TD batch, voucher type
    ''' and authorisation state, optionally limited to deleted rows.
    ''' </summary>
    Public Function GetDailyAutoByTDBatchAndVoucherType(ByVal intTDBatchNumber As Integer, ByVal vouchertype As VoucherTypesEnum, ByVal tAuthoStat As TransactionAuthoriseEnum, ByVal OnlyDeletedRecords As Boolean) As Integer
        Dim objTransaction As dDailytransactions
        Dim dtDailyAutos As New DataTable
        Try

            objTransaction = New dDailytransactions
            GetDailyAutoByTDBatchAndVoucherType = objTransaction.GetDailyAutoByTDBatchAndVoucherType(intTDBatchNumber, vouchertype, tAuthoStat, OnlyDeletedRecords)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDailyAutoByTDBatchAndVoucherType", g_modName)
        Finally
            objTransaction = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Builds a TrnCrossCurrency row from this transaction's fields and writes it in the given
    ''' mode; returns False when a record to delete is absent, validation fails or the write fails.
    ''' </summary>
    Private Function GenerateTrnCrossCurrencyEntries(ByVal UpdateMode As DataUpdateEnum, ByVal AcCurrency As String) As Boolean
        Dim objTrnCrossCCy As bTrnCrossCurrency

        GenerateTrnCrossCurrencyEntries = False
        Try
            objTrnCrossCCy = New bTrnCrossCurrency

            ' For a delete, the existing row must be loaded first so that its key is set; if it is
            ' missing, nothing is written.
            If UpdateMode = DataUpdateEnum.Delete Then


                If objTrnCrossCCy.GetRecord(mvarBranchCode, mvarTrnDate, mvarAuto) Then
                Else
                    Return False
                End If
            Else
                objTrnCrossCCy.DailyAuto = mvarAuto
                objTrnCrossCCy.TrnDate = mvarTrnDate
                objTrnCrossCCy.BranchCode = mvarBranchCode
            End If

            objTrnCrossCCy.TransactionCode = mvarTransactionCode
            objTrnCrossCCy.TDBatchNumber = mvarTDBatchNumber
            objTrnCrossCCy.ScrollID = mvarScrollID
            objTrnCrossCCy.CrDr = CShort(mvarCrDr)
            objTrnCrossCCy.Amount = mvarAmount
            objTrnCrossCCy.BuyingRate = mvarCurrencyBuyingRate
            objTrnCrossCCy.SellingRate = mvarCurrencySellingRate
            objTrnCrossCCy.CurrencyAmount = mvarCurrencyAmount
            objTrnCrossCCy.CurrencyCode = mvarCurrencyCode
            objTrnCrossCCy.AcNo = mvarAcNo
            ' When the caller supplies no account currency, it is derived from the account number
            ' with gAcCurrency.
            If String.IsNullOrEmpty(AcCurrency) OrElse AcCurrency.Trim.Length = 0 Then
                AcCurrency = gAcCurrency(mvarAcNo)
            End If
            objTrnCrossCCy.AcNoCurrencyCode = AcCurrency
            objTrnCrossCCy.Particulars = mvarParticulars
            objTrnCrossCCy.OrigBuyingRate = mvarOrigCurrencyBuyingRate
            objTrnCrossCCy.OrigSellingRate = mvarOrigCurrencySellingRate
            ' to get the transaction amount to get  with the original currency rate
            Dim dact_curr_rate As Decimal = 0
            Dim dbuyexch_rate As Decimal = 0
            Dim dsaleexch_rate As Decimal = 0
            Dim nCrdr As Short = CShort(mvarCrDr)

            dbuyexch_rate = mvarOrigCurrencyBuyingRate
            dsaleexch_rate = mvarOrigCurrencySellingRate

            ' The original-rate amount is computed only when at least one original rate is
            ' positive; otherwise OrigAmount on both objects keeps its earlier value. The result
            ' is copied to this class's OrigAmount so later steps can use it.
            If dbuyexch_rate > 0 OrElse dsaleexch_rate > 0 Then
                objTrnCrossCCy.OrigAmount = GetTransAmtConverToAcCurrency(mvarCurrencyAmount, sBrBaseCurrency, mvarCurrencyCode, AcCurrency, dact_curr_rate, nCrdr, dbuyexch_rate, dsaleexch_rate)
                OrigAmount = objTrnCrossCCy.OrigAmount
            End If

            ' Validation messages from the cross-currency object are appended to ErrorStr in
            ' quotes, and nothing is written.
            If Not objTrnCrossCCy.IsValid Then
                ErrorStr = ErrorStr & " Error while generating TrnCrossCurrency entries : "" " & objTrnCrossCCy.ErrorStr & """"
                Return False
            End If

            GenerateTrnCrossCurrencyEntries = objTrnCrossCCy.InsertUpdateRecord(UpdateMode)
            If Not GenerateTrnCrossCurrencyEntries Then
                ErrorStr = ErrorStr & " Error while generating TrnCrossCurrency entries "
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateTrnCrossCurrencyEntries", g_modName)
        Finally
            objTrnCrossCCy = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets both rates to zero first so that a missing record yields 0 and 0, and always returns
    ''' True.
    ''' </summary>
    Private Function GetTrnCrossCurrencyDetails(ByVal pDailyAuto As Integer, ByVal pBranchCode As Integer, ByVal pTrnDate As Object, ByRef BuyingRate As Decimal, ByRef SellingRate As Decimal) As Boolean
        Dim bOK As Boolean = False
        Dim objTrnCCy As bTrnCrossCurrency
        Try
            BuyingRate = 0
            SellingRate = 0
            objTrnCCy = New bTrnCrossCurrency

            If objTrnCCy.GetRecord(pBranchCode, pTrnDate, pDailyAuto) Then
                BuyingRate = objTrnCCy.BuyingRate
                SellingRate = objTrnCCy.SellingRate
                ' As a side effect, this object's original rates and OrigAmount are overwritten
                ' from the stored record when one is found.
                OrigCurrencyBuyingRate = objTrnCCy.OrigBuyingRate
                OrigCurrencySellingRate = objTrnCCy.OrigSellingRate
                OrigAmount = objTrnCCy.OrigAmount
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTrnCrossCurrencyDetails", g_modName)
        Finally
            objTrnCCy = Nothing
        End Try
    End Function
    Private Function GetCustPISTrans() As Boolean
        Dim bOK As Boolean = False
        Try
            ' CustPISTrans is created on first use and then reused, so a record loaded earlier
            ' stays in the object until GetRecord replaces it.
            If IsNothing(CustPISTrans) Then
                CustPISTrans = New bCustPISTransaction
            End If
            Return CustPISTrans.GetRecord(BranchCode, TrnDate, TrnAuto)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustPISTrans", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the pointer commission P&amp;L account for the currency; if the currency is not
    ''' found, the Double default of 0 is returned.
    ''' </summary>
    Private Function GetPtrCommissionPLAcno(ByVal pCurrencyCode As String) As Double
        Dim objCCY As New bCurrency
        Try
            If objCCY.GetRecord(pCurrencyCode) Then
                GetPtrCommissionPLAcno = objCCY.PointerCommPLAcno
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPtrCommissionPLAcno", g_modName)
        Finally
            objCCY = Nothing
        End Try
    End Function

    Function ValidateChequeNumber() As Boolean
        Try
            ValidateChequeNumber = False
            ' myAccount is replaced with a fresh instance and loaded for this transaction's
            ' account before the cheque checks run.
            myAccount = New bAccounts
            myAccount.GetRecord(AcNo, DepositNumber, AdviceFlag, 0, True, True)
            ' The cheque date is checked only after the cheque number passes, so a bad number
            ' returns False without the date check.
            ValidateChequeNumber = IsValidChequeNumber()
            If ValidateChequeNumber Then
                ValidateChequeNumber = IsValidChequeDate(0)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidateChequeNumber", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Creates a temporary overdraft for an SBCA account: a credit line, then a limit account, then
    ''' a TOD entry through the data layer. It returns False when TOD is not allowed or has no
    ''' period, and when blnGenTODEntry is False it only runs those checks.
    ''' </summary>
    Private Function CheckAndGenerateTODEntryAtInterestApply(ByVal blnGenTODEntry As Boolean, ByVal pAutoNo As Long, ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pAcno As Double, ByVal pCrDr As TransactionNatureEnum, ByVal pTransAmt As Decimal, ByVal pOpr As Integer, ByVal pEntryNode As Integer, ByRef poutErrMsg As String) As Boolean
        Dim dbl_TODAmt As Decimal = 0
        Dim dblTOD_Roundoff As Decimal = 0
        Dim decLimit As Decimal = 0
        Dim dbl_LimitRoundoff As Decimal = 0
        Dim dblAmountForaccount As Decimal = 0
        Dim pBaseType As BaseTypeEnum
        Dim TODLimitPeriodDays As Short = 0
        Dim dblExistingLimit As Decimal = 0
        Try
            'We are giving TOD facilities for SBCA loan only not for loan accounts
            pBaseType = gBaseType(pAcno)
            ' Accounts of any other base type fall through and return the default False.
            If pBaseType = BaseTypeEnum.SBCA Then
                Dim objAccount As New bAccounts
                If objAccount.GetRecord(pAcno,, 0, , , True) Then
                    'first rounding off  debit amount of account to next 10 Rs to get TOD Amt
                    dbl_TODAmt = Math.Abs(pTransAmt)
                    ' Whatever the sign of the amount, the TOD amount becomes at least its
                    ' absolute value in steps of 10: if RoundOff gives 1230 for 1234, the check
                    ' raises it to 1240; a result of 1240 is kept.
                    dblTOD_Roundoff = Math.Abs(RoundOff(dbl_TODAmt, 10))
                    If dblTOD_Roundoff < Math.Abs(pTransAmt) Then
                        dblTOD_Roundoff = dblTOD_Roundoff + 10
                    End If
                    'Check Is TOD Allowed to customer or not
                    If objAccount.AccountTypeBranch.TODAllowed = 0 Then
                        poutErrMsg = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0157") & "|"
                        Return False
                    End If

                    'Find out the max limit period days allowed
                    TODLimitPeriodDays = objAccount.AccountTypeBranch.MaxLimitPeriodDays
                    If TODLimitPeriodDays = 0 Then
                        poutErrMsg = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0158") & "|"
                        Return False
                    End If

                    If blnGenTODEntry Then
                        'Let create a new customer credit line number

                        Dim objCustCreditline As New bCustomerCreditLine
                        With objCustCreditline
                            .CustNo = objAccount.CustomerNumber
                            .BranchCode = objAccount.BranchCode

                            ' The credit line is saved unauthorised, with the operator acting as
                            ' supervisor, and its amount is the rounded TOD.
                            .BankCrLineNo = 1
                            .Amount = dblTOD_Roundoff
                            .CreateDate = pTrnDate
                            .Startdate = pTrnDate
                            ' The end date counts the transaction date as day one: with 30 days,
                            ' it falls 29 days after pTrnDate. The limit's renewal dates use the
                            ' same rule.
                            .EndDate = DateAdd(DateInterval.Day, TODLimitPeriodDays - 1, pTrnDate)
                            .Authorised = 0
                            .OperatorID = pOpr
                            .Supervisor = pOpr
                            If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                Return False
                            End If
                        End With

                        Dim objLimitAcNo As New bLimitAccount
                        With objLimitAcNo
                            .Acno = pAcno
                            .BranchCode = objAccount.BranchCode
                            ' The limit is linked to the credit line number assigned by the insert
                            ' above, and amount, drawing power and stock value are all set to the
                            ' rounded TOD.
                            .CustCreditLineNo = objCustCreditline.CrLineNo
                            .SecurityBaseCode = 0
                            .EffectiveDate = pTrnDate
                            .LimitNature = LimitNatureEnum.SecurityBase
                            .SecurityCode = 1
                            .Amount = dblTOD_Roundoff
                            .DrawingPower = dblTOD_Roundoff
                            .StockValue = dblTOD_Roundoff
                            .SanctionDate = pTrnDate
                            .DocEffectiveDate = pTrnDate
                            .DPEffectiveDate = pTrnDate
                            .DocumentDate = pTrnDate
                            .EffectiveDate = pTrnDate
                            .StockEffectiveDate = pTrnDate
                            .RenewalDate = DateAdd(DateInterval.Day, TODLimitPeriodDays - 1, pTrnDate)
                            .DocRenewalDate = .RenewalDate
                            .StockRenewalDate = .RenewalDate
                            .Status = 1
                            .Authorised = 0

                            .MarginPercentage = 0    '  Margin Percentage is for DP base code only not for security base code
                            .Operator_Renamed = pOpr
                            .Supervisor = pOpr
                            .EntryNode = pEntryNode
                            .AuthorisationNode = pEntryNode
                            .CreatedOn = pTrnDate
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                ' The shared objTrans data object is created only if it does not
                                ' exist yet, so an existing instance is reused.
                                If objTrans Is Nothing Then
                                    objTrans = New dDailytransactions
                                End If
                                ' The TOD entry joins the transaction's auto number to the new
                                ' limit number and credit line; its result is not checked before
                                ' True is returned.
                                objTrans.InsertSBCATODEntry(pAutoNo, pBranchCode, pTrnDate, pAcno, .LimitNumber, CType(.CustCreditLineNo, Short), pOpr, pEntryNode, 1, 1)
                                Return True
                            End If
                        End With

                    End If

                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAndGenerateTODEntryAtInterestApply", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' CPCSTrn is created on first use and reused afterwards.
    ''' </summary>
    Private Function GetCPCSTrans() As Boolean
        Dim bOK As Boolean = False
        Try
            If IsNothing(CPCSTrn) Then
                CPCSTrn = New bTrnCPCS
            End If
            bOK = CPCSTrn.GetRecord(TrnAuto, BranchCode, GetDateForDB(TrnDate))

            ' The bills are loaded with CPCSAuto even when the transaction lookup failed; only the
            ' first lookup decides the return value.
            CPCSTrn.CPCSBills.GetRecord(CPCSTrn.CPCSAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCPCSTrans", g_modName)
        End Try
        Return bOK
    End Function
    Private Function UpdateCPCSTrans(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Try
            ' Runs only for CPCS cheque or transfer vouchers in back-dated entry, back-dated
            ' authorisation or clearing batch deletion; otherwise the function returns its default
            ' False.
            If (mvarVoucherType = VoucherTypesEnum.CPCSCheque Or mvarVoucherType = VoucherTypesEnum.CPCSTransfer) _
                    And (TrnProcessType = TransProcessEnum.BackDatedAuthorisation _
                                        Or TrnProcessType = TransProcessEnum.BackDatedEntry _
                                        Or TrnProcessType = TransProcessEnum.ClearingBatchDeletion) Then
                ' Sets the row's key from the current transaction before the write, so a row
                ' loaded earlier by GetCPCSTrans is saved under this transaction's auto number,
                ' date and branch.
                With CPCSTrn
                    .TrnDate = mvarTrnDate
                    .DailyAuto = mvarAuto
                    .BranchCode = mvarBranchCode
                End With
                Return CPCSTrn.InsertUpdateRecord(UpdateMode)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCPCSTrans", g_modName)
        End Try
    End Function
#End Region

#End Region

End Class ' bDailyTransactions
