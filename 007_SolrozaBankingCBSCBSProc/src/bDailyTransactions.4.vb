' Loads, fills and saves daily transaction vouchers. GetRecord and GetRecordFromMonthly read one
' voucher row into rsMain, copy it into the class's properties, and pull in whatever details that
' kind of voucher carries. InsertUpdateRecord saves the voucher and then posts its details and
' account balances. On an insert, AssignScrollID first numbers the new row. FillRs copies the
' properties back into row 0 of rsMain, saving zero or blank values as NULL. rsMain and the mvar
' fields are shared by all of these, so an Update save only rewrites a row that an earlier load
' put into rsMain.
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient
Imports iCBSBusiness.Common
Imports iCBSCommon.Functions
Imports Functions.Rounding
Imports System.Math
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bDailyTransactions
    Inherits BusinessCommon
    Implements IDisposable


#Region "Methods "

#Region "Private Methods "
    ''' <summary>
    ''' Writes the voucher's properties into the first row of rsMain, so rsMain must already hold a
    ''' row. With none, Rows(0) throws and the error is rethrown through LANVOVEXError. Most numeric
    ''' columns get DBNull when their property is 0, and text columns get DBNull when blank, so an
    ''' unset value is saved as NULL rather than as zero or an empty string.
    ''' </summary>
    Private Sub FillRs()
 
        Try
            With rsMain
                .Rows(0)("TrnDate") = TrnDate
                .Rows(0)("BranchCode") = BranchCode
                .Rows(0)("Acno") = AcNo
                .Rows(0)("DepositNumber") = DepositNumber
                ' A missing or blank Status is saved as 0, not NULL, unlike most other columns.
                .Rows(0)("Status") = IIf(IsNothing(Status) OrElse IsDBNull(Status) OrElse Status.ToString.Trim = "", 0, Status)
                .Rows(0)("Type") = IIf(mvarTrnType = 0, DBNull.Value, mvarTrnType)
                .Rows(0)("CrDr") = CrDr
                .Rows(0)("Amount") = Amount
                .Rows(0)("WorkingBalance") = WorkingBalance
                ' Concatenating with "" turns Nothing into an empty string, so Trim cannot fail on
                ' a missing value. For example, Particulars of "   " is saved as NULL.
                .Rows(0)("Particulars") = IIf(String.Concat(Particulars, "").Trim = "", DBNull.Value, Particulars)
                .Rows(0)("AcType") = IIf(AcType = 0, DBNull.Value, AcType)
                .Rows(0)("LedgerNumber") = IIf(LedgerNumber = 0, DBNull.Value, LedgerNumber)
                .Rows(0)("ChequeNumber") = IIf(ChequeNumber = 0, DBNull.Value, ChequeNumber)
                .Rows(0)("ChequeAlpha") = IIf(String.Concat(ChequeAlpha, "").ToString.Trim = "", DBNull.Value, ChequeAlpha)
                .Rows(0)("ChequeDate") = IIf(Not IsDateNull(ChequeDate), ChequeDate, DBNull.Value)
                .Rows(0)("PassingIndicator") = IIf(PassingIndicator = 0, DBNull.Value, PassingIndicator)
                .Rows(0)("LoanAdjIndicator") = IIf(LoanAdjIndicator = 0, DBNull.Value, LoanAdjIndicator)
                ' FriTransIndicator, VoucherNumber, CashierOption, DenominationFlag and
                ' CashierAuto are copied as they are, so 0 stays 0 in these columns.
                .Rows(0)("FriTransIndicator") = FriTransIndicator
                .Rows(0)("VoucherNumber") = VoucherNumber
                .Rows(0)("VoucherTakenFrom") = IIf(VoucherTakenFrom = 0, DBNull.Value, VoucherTakenFrom)
                .Rows(0)("VoucherType") = IIf(VoucherType = 0, DBNull.Value, VoucherType)
                .Rows(0)("ScrollID") = IIf(ScrollID = 0, DBNull.Value, ScrollID)
                .Rows(0)("TokenID") = IIf(String.Concat(TokenID, "").ToString.Trim = "", DBNull.Value, TokenID)
                .Rows(0)("CashierOption") = CashierOption
                .Rows(0)("DenominationFlag") = DenominationFlag
                .Rows(0)("TDBatchNumber") = IIf(TDBatchNumber = 0, DBNull.Value, TDBatchNumber)
                .Rows(0)("CashierAuto") = CashierAuto
                .Rows(0)("AdviceFlag") = IIf(AdviceFlag = 0, DBNull.Value, AdviceFlag)
                .Rows(0)("SystemGenerated") = IIf(SystemGenerated = 0, DBNull.Value, SystemGenerated)
                .Rows(0)("CorrectionInd") = IIf(CorrectionInd = 0, DBNull.Value, CorrectionInd)
                .Rows(0)("CorrectionTime") = IIf(Not IsNothing(Me.CorrectionTime) AndAlso Not IsDBNull(Me.CorrectionTime) AndAlso IsDate(Me.CorrectionTime), Me.CorrectionTime, DBNull.Value)
                .Rows(0)("CorrectionOperator") = IIf(CorrectionOperator = 0, DBNull.Value, CorrectionOperator)
                .Rows(0)("CorrectionAuthoriser") = IIf(CorrectionAuthoriser = 0, DBNull.Value, CorrectionAuthoriser)
                .Rows(0)("CorrectionNode") = IIf(CorrectionNode = 0, DBNull.Value, CorrectionNode)
                ' A missing value date falls back to the transaction date, while the other date
                ' columns become NULL when missing.
                .Rows(0)("ValueDate") = IIf(Not IsNothing(Me.ValueDate) AndAlso Not IsDBNull(Me.ValueDate) AndAlso IsDate(Me.ValueDate), Me.ValueDate, TrnDate)
                .Rows(0)("PrintedInPassBook") = IIf(PrintedInPassBook = 0, DBNull.Value, PrintedInPassBook)
                .Rows(0)("EntryTime") = IIf(Not IsNothing(Me.EntryTime) AndAlso Not IsDBNull(Me.EntryTime) AndAlso IsDate(Me.EntryTime), Me.EntryTime, DBNull.Value)
                .Rows(0)("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Rows(0)("AuthorisationTime") = IIf(Not IsNothing(Me.AuthorisationTime) AndAlso Not IsDBNull(Me.AuthorisationTime) AndAlso IsDate(Me.AuthorisationTime), Me.AuthorisationTime, DBNull.Value)
                .Rows(0)("AuthorisationNode") = IIf(AuthorisationNode = 0, DBNull.Value, AuthorisationNode)
                .Rows(0)("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
                .Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)

                ' A value of -1 is stored as 1, and the property itself is changed, so code
                ' running after the fill sees 1 as well.
                If Authorised = -1 Then Authorised = 1
                .Rows(0)("Authorised") = IIf(Not IsNothing(Authorised) AndAlso Not IsDBNull(Authorised), Authorised, 0)
                .Rows(0)("ChannelID") = IIf(Not IsNothing(Me.mvarChannelID) AndAlso Not IsDBNull(Me.mvarChannelID), Me.mvarChannelID, 0)
                .Rows(0)("ChannelSubID") = IIf(Not IsNothing(Me.mvarChannelSubID) AndAlso Not IsDBNull(Me.mvarChannelSubID), Me.mvarChannelSubID, 0)
                
                ' When the stopalert setting is 1 and no print-advice value was chosen (0),
                ' PrintAdvice is saved as 2. A missing setting gives Val("") = 0, which keeps the
                ' normal path.
                If Val(System.Configuration.ConfigurationManager.AppSettings("stopalert") & "") = 1 AndAlso mvarPrintAdvice = 0 Then
                    .Rows(0)("PrintAdvice") = 2
                Else
                    .Rows(0)("PrintAdvice") = IIf(Not IsNothing(Me.mvarPrintAdvice) AndAlso Not IsDBNull(Me.mvarPrintAdvice), Me.mvarPrintAdvice, 0)
                End If
                .Rows(0)("PrintVoucher") = IIf(Not IsNothing(Me.mvarPrintVoucher) AndAlso Not IsDBNull(Me.mvarPrintVoucher), Me.mvarPrintVoucher, 0)
                .Rows(0)("PrintReceipt") = IIf(Not IsNothing(Me.mvarPrintReceipt) AndAlso Not IsDBNull(Me.mvarPrintReceipt), Me.mvarPrintReceipt, 0)
                .Rows(0)("PrintImmediate") = IIf(Not IsNothing(Me.mvarPrintImmediate) AndAlso Not IsDBNull(Me.mvarPrintImmediate), Me.mvarPrintImmediate, 0)
                .Rows(0)("TransactionCode") = IIf(Not IsNothing(Me.mvarTransactionCode) AndAlso Not IsDBNull(Me.mvarTransactionCode), Me.mvarTransactionCode, 0)
                .Rows(0)("RejectCode") = IIf(RejectCode = 0, DBNull.Value, RejectCode)
                .Rows(0)("ActualCharge") = ActualCharge
                .Rows(0)("OffLineInd") = mvarOffLineInd
                .Rows(0)("FundsTrf") = mvarFundsTrf
                .Rows(0)("DeleteFlag") = mvarDeleteFlag
                ' A blank currency code is saved as NULL, but the rate and amount are always
                ' copied.
                .Rows(0)("CurrencyCode") = IIf(String.Concat(mvarCurrencyCode, "").ToString.Trim = "", DBNull.Value, mvarCurrencyCode)
                .Rows(0)("CurrencyRate") = mvarCurrencyRate
                .Rows(0)("CurrencyAmount") = mvarCurrencyAmount
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FilleRS", g_modName)

        End Try
    End Sub

#End Region

#Region "Public Methods "

    ''' <summary>
    ''' Reads voucher pAuto of branch pBranchId on pTrnDate through the data layer's monthly lookup
    ''' and fills the properties and remittance details from it. When no row is found, the function
    ''' ends without a Return and gives False, and rsMain is left holding the empty result.
    ''' </summary>
    Public Function GetRecordFromMonthly( _
                        ByVal pBranchId As Integer, _
                        ByVal pTrnDate As Object, _
                        ByVal pAuto As Integer, _
                        Optional ByRef sQuery As String = "", _
                        Optional ByVal dt As DataTable = Nothing, _
                        Optional ByVal blnByTransactioncode As Boolean = False) As Boolean
       
        Dim rs As Solroza.Banking.CBS.CBSData.dDailytransactions = New Solroza.Banking.CBS.CBSData.dDailytransactions

        Try
            rs = New Solroza.Banking.CBS.CBSData.dDailytransactions
            ' CDate throws if pTrnDate cannot be converted, and the error is rethrown through
            ' LANVOVEXError.
            rsMain = rs.GetRecordFromMonthly(pBranchId, CDate(pTrnDate), pAuto, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRemitDetails(dt)
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordFromMonthly", g_modName)
 
        Finally
            rs = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Saves this voucher. Update rewrites the row loaded by GetRecord; every other mode (Insert,
    ''' AuthoriseRecord for the legs GenerateInterBranchTrans posts, or no argument) adds a new row on
    ''' the branch working date with its scroll and batch numbers. The row is saved through
    ''' UpdateDailyTransaction, then the clearing, cheque, remittance, government, utility, HO, MTTT,
    ''' IBIT, locker, other-payment, passing and loan-interest details follow, each acting only for
    ''' its own kind of voucher, and last the account balances (UpdateAccounts), whose result is
    ''' returned.
    ''' </summary>
    Public Function InsertUpdateRecord(Optional ByRef UpdateMode As DataUpdateEnum = DataUpdateEnum.Insert) As Boolean
        ' SaveMode is the mode actually used. Update is only honoured when rsMain holds a loaded
        ' row; otherwise the save falls back to Insert, while the caller's UpdateMode stays as
        ' passed.
        Dim SaveMode As DataUpdateEnum
        Dim blnReturn As Boolean
        Try
            ' objTrans is created on first use and kept for later saves by this instance.
            If objTrans Is Nothing Then objTrans = New dDailytransactions
            If UpdateMode = DataUpdateEnum.Update AndAlso rsMain IsNot Nothing AndAlso rsMain.Rows.Count > 0 Then
                SaveMode = DataUpdateEnum.Update
                ' The row's amount before this save is kept in OldTrnAmount, with NULL read as 0,
                ' because the save will overwrite the row. A new row uses 0 instead.
                OldTrnAmount = IIf(IsDBNull(rsMain.Rows(0)("Amount")), 0, rsMain.Rows(0)("Amount"))
            Else
                SaveMode = DataUpdateEnum.Insert
                ' A missing or invalid date falls back to the branch working date, and a missing
                ' value date to the transaction date.
                If IsDateNull(mvarTrnDate) OrElse Not IsDate(mvarTrnDate) Then mvarTrnDate = FetchWorkingDate(mvarBranchCode)
                If IsDateNull(mvarValueDate) Then mvarValueDate = mvarTrnDate
                ' Every insert is stamped with the current time as its entry time.
                mvarEntryTime = Now
                ' A voucher inserted already authorised gets the current time as its authorisation
                ' time, unless one was set.
                If mvarAuthorised <> 0 AndAlso IsDateNull(mvarAuthorisationTime) Then mvarAuthorisationTime = Now
                OldTrnAmount = 0
                ' This runs before the row is filled, so the scroll, batch and transaction-code
                ' numbers it sets are the ones saved.
                AssignScrollID()
                ' The table is fetched for auto 0 on the transaction date, and a new row is
                ' appended to it for the save to fill.
                rsMain = objTrans.GetRecord(mvarBranchCode, CDate(mvarTrnDate), 0, "", Nothing)
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            ' The detail steps run only after the row is saved. Their results are not checked, and
            ' only UpdateAccounts, which runs last, decides the return value.
            blnReturn = UpdateDailyTransaction()
            If blnReturn Then
                UpdateCreditClearing(SaveMode)
                UpdateDebitCash(SaveMode)
                UpdateDebitClearing(SaveMode)
                UpdateDebitTransfer(SaveMode)
                UpdateRemitDetails(SaveMode)
                UpdateGovtDetails(SaveMode)
                UpdateUtilityDetails(SaveMode)
                UpdateHOTransactions(SaveMode)
                UpdateMTTT_Transactions(SaveMode)
                UpdateIBITDetails(SaveMode)
                UpdateLockerDetails(SaveMode)
                UpdateOthPayDetails(SaveMode)
                UpdatePassingTrnIndicators(SaveMode)
                UpdateLoanIntDetails(SaveMode)
                blnReturn = UpdateAccounts(SaveMode)
                ' An entered voucher of a non-asset account, once passed, gets its passbook line where the
                ' branch prints passbooks for the type, as uDailyTransactions writes it on its pass (the
                ' insert procedure writes it for an entry inserted already passed).
                If blnReturn AndAlso SaveMode = DataUpdateEnum.Update AndAlso TrnProcessType = TransProcessEnum.Authorisation AndAlso myAccount.BaseType <> BaseTypeEnum.Assets _
                    AndAlso mvarTrnType < TransactionTypeEnum.FDIXO AndAlso IsPassbookPrintingAllow(mvarBranchCode, myAccount.AcType, mvarCurrencyCode) Then
                    MakeEntryInTrnPassBook()
                End If
            End If
            Return blnReturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads voucher AutoID of a branch on TDate into rsMain and its properties. Returns True
    ''' whenever the row exists, even when the account lookup fails, in which case every detail load
    ''' is skipped. It also decides whether the voucher may take a cashier correction.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, _
                              ByVal TDate As Object, _
                              ByVal AutoID As Integer, _
                              Optional ByVal dt As DataTable = Nothing, _
                              Optional ByVal pWorkingDate As Object = Nothing) As Boolean

        Dim moreThanOneRec  As Boolean = False

        Dim rs As Solroza.Banking.CBS.CBSData.dDailytransactions = Nothing
        Try
            ' The description is cleared first, so a failed lookup leaves no stale text from an
            ' earlier voucher.
            mvarTrnTypeDesc = ""
            rs = New Solroza.Banking.CBS.CBSData.dDailytransactions
            ' With no working date given, an empty string is passed to the data layer in its
            ' place.
            If IsDateNull(pWorkingDate) Then
                rsMain = rs.GetRecord(BranchID, TDate, AutoID, "")
            Else
                rsMain = rs.GetRecord(BranchID, TDate, AutoID, pWorkingDate)
            End If
            If rsMain.Rows.Count <> 0 Then
                mvarValidForCashierCorrTrn = True
                FillProperties()
                mvarTrnTypeDesc = gTrnTypeDesc(mvarTrnType)
                If Accounts Is Nothing Then Accounts = New bAccounts
                With Accounts
                    ' The account is told the voucher amount as its instalment only for deposit
                    ' vouchers (DepositNumber not 0), and 0 otherwise, before the account is read.
                    If DepositNumber <> 0 Then
                        .InstAmt = Amount
                    Else
                        .InstAmt = 0
                    End If

                    ' Each detail below is loaded only when the voucher's account is found.
                    If .GetRecord(AcNo, DepositNumber, , , True, True) Then
                        
                        GetClgDetails(dt)
                        GetRemitDetails(dt)
                        GetIBITDetails(dt)
                        GetLockerTrnDetails(dt)
                        ' Cross-currency rates are fetched only when the two amounts differ. For
                        ' example, Amount 5000 with CurrencyAmount 5000 skips the fetch, while
                        ' 5000 against 62.5 fetches the buying and selling rates.
                        If Amount <> CurrencyAmount Then
                            GetTrnCrossCurrencyDetails(TrnAuto, BranchCode, TrnDate, mvarCurrencyBuyingRate, mvarCurrencySellingRate)
                        End If
                        If mvarVoucherType = Enums.EnumClass.VoucherTypesEnum.GovtPNCollnCash Or mvarVoucherType = Enums.EnumClass.VoucherTypesEnum.GovtPNCollnTransfer Then
                            GetGovtDetails(dt)
                        End If
                        If mvarVoucherType = Enums.EnumClass.VoucherTypesEnum.EBTTrn Then
                            GetUtilityDetails(dt)
                        End If
                        If mvarVoucherType = Enums.EnumClass.VoucherTypesEnum.ThirdPartyProdTrn Then
                            GetThirdPartyProdTrn(dt)
                        End If

                        ' Other-payment vouchers load their payment record by the same auto
                        ' number, date and branch.
                        If mvarVoucherTakenFrom = CBS.Enums.EnumClass.ModuleTypesEnum.OtherPayment Then
                            OtherPayment.GetRecord(AutoID, TrnDate, BranchCode)
                        End If

                        If mvarVoucherType = VoucherTypesEnum.Pointer Or mvarVoucherType = VoucherTypesEnum.Checkpoint Then
                            GetPointerTrn()
                        End If
                        SetInterBrOrgAcDetails()
                        If mvarVoucherType = VoucherTypesEnum.NRETransaction Then
                            getNRDTransaction()
                        End If
                        If mvarVoucherType = VoucherTypesEnum.CashPensionPayment Or mvarVoucherType = VoucherTypesEnum.PensionXferPayment Then
                            GetPensionPayment()
                        End If
                        If mvarVoucherType = VoucherTypesEnum.PIS Then
                            GetCustPISTrans()
                        End If
                        If mvarVoucherType = VoucherTypesEnum.CPCSTransaction Or mvarVoucherType = VoucherTypesEnum.cpcsCashPayment Then
                            GetCPCSTrans()
                        End If
                       
                        ' A special-transaction record is loaded in three cases: Treasury MOF
                        ' remittance cash vouchers, nostro charges for NDCC banks or the
                        ' BankShortName setting tested here, and non-premature TD deposits of
                        ' scheme nature F at development banks. The first two cases always create
                        ' a new object; the third reuses an existing one.
                        If (_BankNature = Enums.EnumClass.BankNatureEnum.Treasury AndAlso Accounts.IsMOF = 1) And (Accounts.BaseType = Enums.EnumClass.BaseTypeEnum.RemittancePayable Or _
                            Accounts.BaseType = Enums.EnumClass.BaseTypeEnum.MiscellaneousRemittanceAdj) And VoucherType = VoucherTypesEnum.CashTransaction Then
                            MySplTrnObj = New bTrnSpl
                            MySplTrnObj.GetRecord(mvarAuto, mvarTrnDate, mvarBranchCode)
                        End If

                        If (_BankNature = Enums.EnumClass.BankNatureEnum.NDCC OrElse (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "YLNS") AndAlso Accounts.BaseType = BaseTypeEnum.NostroBase And VoucherType = VoucherTypesEnum.NostroCharges Then
                            MySplTrnObj = New bTrnSpl
                            MySplTrnObj.GetRecord(mvarAuto, mvarTrnDate, mvarBranchCode)
                        End If

                        If _BankNature = Enums.EnumClass.BankNatureEnum.DevelopmentBank AndAlso Accounts.BaseType = Enums.EnumClass.BaseTypeEnum.MiscellaneousDepositTD AndAlso _
                        Accounts.DepositMaster.IsPreMature = False AndAlso Accounts.DepositMaster.SchemeNature = "F" Then
                            If MySplTrnObj Is Nothing Then
                                MySplTrnObj = New bTrnSpl
                            End If
                            MySplTrnObj.GetRecord(mvarAuto, mvarTrnDate, mvarBranchCode)

                        End If
                    End If
                End With

                ' Despite its name, this flag only records that the voucher row was found, and it
                ' becomes the return value.
                moreThanOneRec = True
                ' Vouchers with denominations recorded, or with any status other than Normal, are
                ' not valid for a cashier correction.
                If mvarDenominationFlag = 1 Then
                    mvarValidForCashierCorrTrn = False
                End If
                If mvarStatus <> Enums.EnumClass.StatusTypeEnum.Normal Then
                    mvarValidForCashierCorrTrn = False
                End If
                If moreThanOneRec Then
                    ' For a cheque voucher, the cheque number is kept as OldChequeNumber, along
                    ' with how many times that cheque on this account has been returned.
                    If ChequeNumber > 0 Then
                        OldChequeNumber = ChequeNumber
                        NoofTimesChequeReturned = getHowManyTimesChequeReturn(AcNo, ChequeNumber)

                    End If
                    ' A non-empty token is kept as OldTokenNumber.
                    If TokenID <> "" Then
                        OldTokenNumber = TokenID
                    End If
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            rs = Nothing
 
        End Try
        Return moreThanOneRec
    End Function

    ''' <summary>
    ''' Loads a voucher for a given working date without a detail table, passing Nothing for dt to
    ''' the full GetRecord.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, _
                                                 ByVal TDate As Object, _
                                                 ByVal AutoID As Integer, _
                                                 ByVal pWorkingDate As Object) As Boolean


        Try
            Return GetRecord(BranchID, TDate, AutoID, Nothing, pWorkingDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Picks the scroll series from CrDr as the posting procedure does: 1 cash credit, 2 clearing
    ''' credit, 4 cash debit, 5 clearing debit, 3 or 6 transfer. Any other value, including
    ''' non-numeric text (Val gives 0), leaves ScrollID unchanged. A non-zero ScrollID is never
    ''' replaced.
    ''' </summary>
    Private Sub AssignScrollID()
        Dim rs As Solroza.Banking.CBS.CBSData.dRunningNumbers = New Solroza.Banking.CBS.CBSData.dRunningNumbers
        Try
            rs = New Solroza.Banking.CBS.CBSData.dRunningNumbers
            Select Case Val(mvarCrDr)
                Case 1
                    If mvarScrollID = 0 Then mvarScrollID = rs.NextNumber(Enums.EnumClass.RunningNumbersEnum.CRCashScroll)
                Case 2
                    If mvarScrollID = 0 Then mvarScrollID = rs.NextNumber(Enums.EnumClass.RunningNumbersEnum.CRClgScroll)
                Case 4
                    If mvarScrollID = 0 Then mvarScrollID = rs.NextNumber(Enums.EnumClass.RunningNumbersEnum.DRCashScroll)
                Case 5
                    If mvarScrollID = 0 Then mvarScrollID = rs.NextNumber(Enums.EnumClass.RunningNumbersEnum.DRClgScroll)
                Case 3, 6
                    If mvarScrollID = 0 Then mvarScrollID = rs.NextNumber(Enums.EnumClass.RunningNumbersEnum.TrfBatchNo)
            End Select
            ' A TD batch number is drawn only when none is set, for every voucher outside the
            ' Pigmy module and for Pigmy vouchers of type PigmyTrans. Other Pigmy vouchers keep 0.
            If ((mvarVoucherTakenFrom <> Enums.EnumClass.ModuleTypesEnum.Pigmy) Or (mvarVoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.Pigmy And mvarVoucherType = Enums.EnumClass.VoucherTypesEnum.PigmyTrans)) AndAlso mvarTDBatchNumber = 0 Then
                mvarTDBatchNumber = rs.NextNumber(Enums.EnumClass.RunningNumbersEnum.TDBatchNumber)
            End If
            ' A zero transaction code defaults to the branch code.
            If mvarTransactionCode = 0 Then mvarTransactionCode = mvarBranchCode
        
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AssignScrollID", g_modName)

        Finally
            rs = Nothing

        End Try
    End Sub

#End Region

End Class
