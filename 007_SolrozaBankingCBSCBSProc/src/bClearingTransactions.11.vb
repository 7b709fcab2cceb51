' Holds the clearing-transaction business logic: choosing a booking option from the voucher type,
' marking an unposted clearing record as deleted after a passing-level check, copying fields from
' another instance, listing batches for unlocking, and posting credit clearing records into daily
' transactions. PostClearing drives the main flow: it fetches a list of record numbers, loads each
' with GetRecord, and reads that record's values from this instance's own properties to build a
' daily entry. It then marks the clearing record posted and adds to per-clearing-type totals in
' vrTotClgTpAmt and vrTotClgTpChq, which feed Generate_GL_Voucher at the end. The counters
' fintCurrVch, lngTotVch and flgCtrVchPost and the text in strEventMsg live on the instance
' between rows and between calls, so PostCreditEvent progress messages are raised in batches.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSProc.bSBAccounts
Imports Solroza.Banking.CBS.CBSProc.bRDAccounts
Imports Solroza.Banking.CBS.CBSProc.bTDAccounts
Imports Solroza.Banking.CBS.CBSProc.dorroVanAccounts
Imports Solroza.Banking.CBS.CBSProc.bAcTypes
Imports Solroza.Banking.CBS.CBSProc.bBankBranches
Imports Solroza.Banking.CBS.CBSProc.bDailyTransactions
Imports Solroza.Banking.CBS.CBSProc.bNonFinancialTrn
Imports Solroza.Banking.CBS.CBSProc.bMisc
Imports Solroza.Banking.CBS.CBSProc.bCustomerMasters
Imports Solroza.Banking.CBS.CBSProc.dorroVanBal
Imports Solroza.Banking.CBS.CBSProc.bLesserLoan
Imports Solroza.Banking.CBS.CBSProc.bOverdraftLoan
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions

Imports VB = Microsoft.VisualBasic

Partial Public Class bClearingTransactions
       Inherits BusinessCommon

       ''' <summary>
       ''' Maps VoucherType onto MyTrnOption, with any voucher type not listed falling back to
       ''' Clearing, and then may override that choice for multiple-credit general ledger accounts.
       ''' The function has no declared type and sets no return value, so callers use only its
       ''' effect on MyTrnOption.
       ''' </summary>
       Private Function setMyTrnOption()

           Dim objBankParam As bBankParameters
           Try
               objBankParam = New bBankParameters

               Select Case VoucherType

                   Case Enums.EnumClass.VoucherTypesEnum.InwardReturnClearingVoucher
                       MyTrnOption = BookingClgTrnOption.Return
                   Case Enums.EnumClass.VoucherTypesEnum.OutwardClearingVoucher
                       MyTrnOption = BookingClgTrnOption.OutwardClearing
                   Case Enums.EnumClass.VoucherTypesEnum.BillPayable
                       MyTrnOption = BookingClgTrnOption.BillPayableWithCheque
                   Case Enums.EnumClass.VoucherTypesEnum.CustomerCreditVoucher
                       MyTrnOption = BookingClgTrnOption.CustomerCredit
                   Case Enums.EnumClass.VoucherTypesEnum.BankCreditVoucher
                       MyTrnOption = BookingClgTrnOption.BankCredit
                   Case Enums.EnumClass.VoucherTypesEnum.InwardReturnClearingVoucherKsCoop
                       MyTrnOption = BookingClgTrnOption.KscoopReturn
                   Case Enums.EnumClass.VoucherTypesEnum.NonCBSCustomerAdvises_Cr
                       MyTrnOption = BookingClgTrnOption.NonCBSOutClgAdvises
                   Case Enums.EnumClass.VoucherTypesEnum.VoucherForCancelledCheques
                       MyTrnOption = BookingClgTrnOption.CancelledCheques
                   Case Enums.EnumClass.VoucherTypesEnum.SeniorCitizenWomenScheme_Cr
                       MyTrnOption = BookingClgTrnOption.SCWSCredit
                   Case Enums.EnumClass.VoucherTypesEnum.SeniorCitizenWomenScheme_Dr
                       MyTrnOption = BookingClgTrnOption.SCWSDebit

                   Case Else
                       MyTrnOption = BookingClgTrnOption.Clearing 'Clearing
               End Select
               ' The override applies only when the account is a general ledger account,
               ' CreditMultiIndicator is 1, the bank parameter record loads, and its configured
               ' multiple-credit GL account equals Acno. Because VB's And evaluates both sides,
               ' gBaseType(Acno) is called even when CreditMultiIndicator is not 1.
               If gBaseType(Acno) = BaseTypeEnum.GeneralLedgerAccount And CreditMultiIndicator = 1 Then
                   If objBankParam.GetRecord Then
                       If objBankParam.MutipleCreditGLAcForClg = Acno Then 'Handling CBS-ERROR-CL03-31
                           MyTrnOption = BookingClgTrnOption.MulipleCreditAcBookingClearing
                       End If
                   End If
               End If
           Catch ex As Exception
               ' Errors are rethrown through LANVOVEXError, tagged with the method and module
               ' name, as in every method here.
               Throw LANVOVEXError(ex, "setMyTrnOption", gModuleName)
           Finally
               objBankParam = Nothing
           End Try

       End Function

       'Function for marking deleted unposted clearing transaction
       Public Function MarkForDeletion(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pRecordNo As Integer, ByVal pDelSpr As Integer, ByVal pDelNode As Integer) As Boolean
           Dim objClgTran As dClearingTransactions

           Try
               objClgTran = New dClearingTransactions
               ' Loads the clearing record by record number, date and branch into rsMain. If no
               ' row comes back, nothing is changed and the function returns its default False.
               rsMain = objClgTran.GetRecord(pRecordNo, pTrnDate, pBranchId, Nothing)

               If rsMain.Rows.Count > 0 Then 'if record exists the fill the properties
                   FillProperties()

                   'assigning values to the properties for the fields that will be updated for Marking for deletion
                   CorrectionTime = Now()
                   ' The correction fields are set before the validity check because
                   ' isValidForDeleteMarking reads CorrectionAuthoriser to find the deleting
                   ' supervisor's passing level.
                   CorrectionAuthoriser = pDelSpr
                   CorrectionNode = pDelNode

                   'calling function to check whether marking for deletion is valid for the transaction
                   If isValidForDeleteMarking() = False Then
                       ' On rejection the properties already changed above are not saved, and
                       ' ErrorStr holds the reason.
                       Return False
                   End If
                   DeleteFlag = 1

                   ' DeleteFlag and the correction fields must be set before FillRs, since rsMain
                   ' is what InsertUpdateRecord saves, and its result becomes the return value.
                   FillRs()
                   MarkForDeletion = objClgTran.InsertUpdateRecord(rsMain)
               End If
           Catch ex As Exception
               Throw LANVOVEXError(ex, "MarkForDeletion", gModuleName)
           Finally
               objClgTran = Nothing
           End Try
       End Function

       ''' <summary>
       ''' Compares the passing level of the record's Supervisor with that of CorrectionAuthoriser.
       ''' Example: Supervisor at level 2 and CorrectionAuthoriser at level 3 gives 3 &gt; 2, so
       ''' marking is refused. A user whose lookup fails keeps level 0, so a missing
       ''' CorrectionAuthoriser never causes a refusal.
       ''' </summary>
       Private Function isValidForDeleteMarking() As Boolean
           Dim pAutSprPassingLevel, pDelSprPassingLevel As Short
           Const constValid As Boolean = True
           Dim objUser As bUsers

           ' The result starts as valid and is changed only by the single comparison below.
           isValidForDeleteMarking = constValid
           Try
               objUser = New bUsers
               'checking if Deleting Supervisor is having less PassingLevel than the Authorising Supervisor
               If objUser.GetRecord(Supervisor) Then
                   pDelSprPassingLevel = objUser.PassingLevel
               End If
               ' The same bUsers object is reused, so this lookup replaces the Supervisor's data,
               ' which has already been read into a local variable.
               If objUser.GetRecord(CorrectionAuthoriser) Then
                   pAutSprPassingLevel = objUser.PassingLevel
               End If
               If pAutSprPassingLevel > pDelSprPassingLevel Then 'if true, Deleting is not valid
                   isValidForDeleteMarking = Not constValid
                   ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0378") '"Current Record has higher Passing Level"
               End If

           Catch ex As Exception
               Throw LANVOVEXError(ex, "isValidForDeleteMarking", gModuleName)
           Finally
               objUser = Nothing
           End Try

       End Function

       'Function to fill the Properties of the Own Class through Corresponding Property of the mirror Object
       Private Function setValuesToOwnObject(ByVal myMirrorObj As bClearingTransactions)
           ' Copies each listed property from myMirrorObj onto this instance one by one. Members
           ' not named here, such as TrnAuto and UtilBillNo, keep their current values. Passing
           ' Nothing fails on the first member read and is rethrown through LANVOVEXError.
           Try
               With myMirrorObj
                   TrnDate = .TrnDate
                   BranchCode = .BranchCode
                   Acno = .Acno
                   DepositNumber = .DepositNumber
                   Status = .Status
                   TrnType = .TrnType
                   ClgType = .ClgType
                   CrDr = .CrDr
                   Amount = .Amount
                   BankCode = .BankCode
                   ClgBranch = .ClgBranch
                   CreditMultiIndicator = .CreditMultiIndicator
                   Marking = .Marking
                   ReasonCode = .ReasonCode
                   ReturnIndicator = .ReturnIndicator
                   ReturnCharges = .ReturnCharges
                   Particulars = .Particulars
                   drawername = .drawername
                   LocalHome = .LocalHome
                   AcType = .AcType
                   LedgerNumber = .LedgerNumber
                   ChequeNumber = .ChequeNumber
                   ChequeAlpha = .ChequeAlpha
                   ChequeDate = .ChequeDate
                   GovtHead = .GovtHead
                   GovtSubHead = .GovtSubHead
                   RefNo = .RefNo
                   RefDesc = .RefDesc
                   PartyName = .PartyName
                   PassingIndicator = .PassingIndicator
                   LoanAdjIndicator = .LoanAdjIndicator
                   FriTransIndicator = .FriTransIndicator
                   VoucherNumber = .VoucherNumber
                   VoucherTakenFrom = .VoucherTakenFrom
                   VoucherType = .VoucherType
                   ScrollID = .ScrollID
                   TDBatchNumber = .TDBatchNumber
                   AdviceFlag = .AdviceFlag
                   SystemGenerated = .SystemGenerated
                   CorrectionInd = .CorrectionInd
                   CorrectionTime = .CorrectionTime
                   CorrectionOperator = .CorrectionOperator
                   CorrectionAuthoriser = .CorrectionAuthoriser
                   CorrectionNode = .CorrectionNode
                   ValueDate = .ValueDate
                   ValueAuto = .ValueAuto
                   PrintedInPassBook = .PrintedInPassBook
                   LockTrn = .LockTrn
                   EntryTime = .EntryTime
                   EntryNode = .EntryNode
                   AuthorisationTime = .AuthorisationTime
                   AuthorisationNode = .AuthorisationNode
                   OperatorID = .OperatorID
                   Supervisor = .Supervisor
                   Authorised = .Authorised
                   ChannelID = .ChannelID
                   ChannelSubID = .ChannelSubID
                   LotNo = .LotNo
                   LotDate = .LotDate
                   LotMerged = .LotMerged
                   RejectCode = .RejectCode
                   LoanRecPrinciple = .LoanRecPrinciple
                   LoanRecCharges = .LoanRecCharges
                   LoanRecPenal = .LoanRecPenal
                   LoanRecInterest = .LoanRecInterest
                   UtilServiceType = .UtilServiceType
                   UtilBillDate = .UtilBillDate
                   UtilRefDate = .UtilRefDate
                   GovtFromDate = .GovtFromDate
                   GovtToDate = .GovtToDate
                   FundsTrf = .FundsTrf
                   ReturnPattern = .ReturnPattern
                   ReturnSubPattern = .ReturnSubPattern
                   DeleteFlag = .DeleteFlag
                   TrnProcessType = .TrnProcessType
               End With
           Catch ex As Exception
               Throw LANVOVEXError(ex, "setValuesToOwnObject", gModuleName)
           End Try

       End Function
       'This function is called from unlocking batches
       Public Function GetListForUnlockBankBranch(ByVal lngBranchcode As Integer, ByVal intForPostingCredit As ClearingPostCreditEnum) As DataTable
           Dim objClg As dClearingTransactions
           Try
               objClg = New dClearingTransactions
               ' Simply hands the branch and posting-credit filter to the data layer and returns
               ' its table unchanged.
               Return objClg.GetListForUnlockBankBranch(lngBranchcode, intForPostingCredit)
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetListForUnlockBankBranch", gModuleName)
           Finally
               objClg = Nothing
           End Try
       End Function

       '***************************************Finished Methods for Clearing Posting******************************************************' 

       Public Function PostClearing(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrlgRecNo As Object = Nothing) As Boolean

           ' Posts every listed credit clearing record for the branch and date, optionally
           ' filtered by clearing type and by a single record number. It returns True only if the
           ' last step reached succeeded.
           Dim dtClg As New DataTable
           Dim lngRecNo As Integer
           Dim fCount, lInOperatorID As Short
           Dim lInEntryNode As Short
           Dim dblAcno As Double
           Dim InsertUpdate As Boolean

           Try
               'initialising the array for total cheques and Amount for Multiple Credit in W/p
               If VB.IsNothing(vrlgRecNo) Then
                   For fCount = 0 To 6
                       vrTotClgTpAmt(fCount) = 0
                       vrTotClgTpChq(fCount) = 0
                   Next
               End If
               ' flgCtrVchPost is the number of vouchers per progress event, and it defaults to 10
               ' when unset.
               If flgCtrVchPost = 0 Then 'check for  the flag which will tells as to post those much Vouchers. If no value is passed due to any reason then set it to some defualt value
                   flgCtrVchPost = 10
               End If

               ' GetRecord replaces this instance's properties for each row, so the caller's
               ' OperatorID and EntryNode are saved here and restored before the GL voucher is
               ' generated.
               lInOperatorID = OperatorID
               lInEntryNode = EntryNode

               'gets list of cheques for which vouchers are to be posted

               PostClearing = False

               ' The four branches cover each combination of the two optional filters, passing
               ' only the filters that were supplied.
               If VB.IsNothing(iClgType) Then
                   If VB.IsNothing(vrlgRecNo) Then
                       dtClg = GetListForPosting_Cr(ClearingPostCreditEnum.Posting_Cr, _
                                       BranchID, vrClgDate)
                   Else
                       dtClg = GetListForPosting_Cr(ClearingPostCreditEnum.Posting_Cr, _
                                       BranchID, vrClgDate, lgAutoNo:=vrlgRecNo) 'Do Not Remove This Flag
                   End If
               ElseIf Not VB.IsNothing(iClgType) Then
                   If VB.IsNothing(vrlgRecNo) Then
                       dtClg = GetListForPosting_Cr(ClearingPostCreditEnum.Posting_Cr, _
                                       BranchID, vrClgDate, iClgType:=iClgType)
                   Else
                       dtClg = GetListForPosting_Cr(ClearingPostCreditEnum.Posting_Cr, _
                                       BranchID, vrClgDate, iClgType, vrlgRecNo)
                   End If
               End If

               ' With no rows, InsertUpdate stays False, so the Finally block returns False along
               ' with the Msg0379 error text.
               If dtClg.Rows.Count = 0 Then 'No Record found to post

                   ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0379") & "|"

               Else ' Records found to Post

                   ' lngTotVch is filled only when it is zero, so a total set by the caller
                   ' survives across calls.
                   If lngTotVch = 0 Then
                       lngTotVch = dtClg.Rows.Count 'Assign the total vouchers to post if not assigned
                   End If
                   ' Lowers the batch size to the number of vouchers remaining. Example: 4
                   ' vouchers with a batch size of 10 gives a batch size of 4, so the event fires
                   ' after the fourth voucher.
                   If lngTotVch < flgCtrVchPost Then flgCtrVchPost = lngTotVch 'check whether total vouchers to post are less than value given or not. If less then use the total vouchers

                   objDlyPost = New bDailyTransactions
                   ' The daily entry's TrnDate comes from FetchWorkingDate for the branch, while
                   ' its ValueDate uses the WorkingDate property.
                   Dim myWorkingDate As Object = FetchWorkingDate(BranchID)
                   For Each dtClg_Row As DataRow In dtClg.Rows

                       Post_Credit = ClearingPostCreditEnum.CreditAutoPosting_OtherThanPendingForfiltration

                       ' The first column of each listed row holds the clearing record number.
                       lngRecNo = CInt(dtClg_Row.Item(0))

                       ' A record that fails to load is skipped without error, and InsertUpdate
                       ' keeps the value from the previous row.
                       If GetRecord(lngRecNo, vrClgDate, BranchID) Then  'Getting the record for Posting

                           ' The counter is incremented for multiple-credit rows too, but only
                           ' single-credit rows check it against the batch size.
                           fintCurrVch = fintCurrVch + 1 'Incrementing with Each Voucher 

                           dblAcno = Acno

                           ' objDlyPost is reused for every row, so InitTrn clears the previous
                           ' row's values first.
                           objDlyPost.InitTrn()

                           With objDlyPost

                               ' Multiple-credit records are posted through their child credit
                               ' rows via InsertMultiple_Cr_In_Daily, which also receives the
                               ' totals arrays. A failure ends the loop at ErrExit, leaving
                               ' earlier rows already posted. With no child rows, nothing is
                               ' posted, but the record is still marked as posted below.
                               If CreditMultiIndicator = 1 Then
                                   ObjTrnClgMultipleCrColl = New bTrnClgMultipleCreditColl
                                   ObjTrnClgMultipleCrColl.GetRecords(BranchCode, lngRecNo, vrClgDate)
                                   If ObjTrnClgMultipleCrColl.Count > 0 Then
                                       If Not InsertMultiple_Cr_In_Daily(vrTotClgTpChq, vrTotClgTpAmt) Then
                                           InsertUpdate = False
                                           GoTo ErrExit
                                       End If
                                   End If


                               Else


                                   .BranchCode = BranchCode
                                   .AcNo = Acno
                                   .DepositNumber = DepositNumber
                                   .AcType = AcType
                                   .Amount = Amount
                                   .TrnDate = myWorkingDate
                                   .ValueDate = WorkingDate
                                   .CrDr = CrDr
                                   .TrnType = TrnType
                                   'Chq No was not being populated in Daily Balances
                                   .ChequeAlpha = ChequeAlpha
                                   .ChequeNumber = ChequeNumber
                                   .ChequeDate = ChequeDate
                                   ' When GetBankNature returns 10, only Particulars is kept.
                                   ' Otherwise drawer, bank and clearing branch are appended, for
                                   ' example "Chq dep, Drawee:X, Bank:12,Clg Br:3", and the text
                                   ' is cut to 100 characters either way.
                                   If GetBankNature() = 10 Then
                                       .Particulars = Left(Particulars, 100)
                                   Else

                                       .Particulars = Left(Particulars & ", Drawee:" & Trim(drawername) & ", Bank:" & CStr(BankCode) & ",Clg Br:" & CStr(ClgBranch), 100)
                                   End If
                                   .VoucherType = VoucherType
                                   .VoucherTakenFrom = VoucherTakenFrom
                                   .SystemGenerated = 0
                                   .ScrollID = ScrollID
                                   .EntryNode = EntryNode
                                   .Status = 0
                                   .OperatorID = OperatorID
                                   .Supervisor = Supervisor
                                   .ClearingDetails.ClearingType = ClgType
                                   .ClearingDetails.CreditMultiIndicator = CreditMultiIndicator
                                   .ClearingDetails.BankCode = BankCode
                                   .ClearingDetails.BranchCode = BranchCode
                                   .ClearingDetails.Branch = ClgBranch
                                   .ClearingDetails.TrnDate = TrnDate
                                   .ClearingDetails.BookingDate = TrnDate
                                   ' The loan recovery amounts are zeroed so that only
                                   ' RecoveryPayment vouchers carry them into the daily entry.
                                   .LoanRecPrinciple = 0
                                   .LoanRecPenal = 0
                                   .LoanRecCharges = 0
                                   .LoanRecInterest = 0
                                   If VoucherType = Enums.EnumClass.VoucherTypesEnum.RecoveryPayment Then
                                       .LoanRecPrinciple = LoanRecPrinciple
                                       .LoanRecCharges = LoanRecCharges
                                       .LoanRecPenal = LoanRecPenal
                                       .LoanRecInterest = LoanRecInterest
                                   End If
                                   If VoucherType = Enums.EnumClass.VoucherTypesEnum.Electricity Then
                                       With .UtilityDetailsObj
                                           .RefNo = RefNo
                                           .RefDate = UtilRefDate
                                           .BillDate = UtilBillDate
                                           .BillNo = UtilBillNo
                                           .PartyName = PartyName
                                           .ServiceType = UtilServiceType
                                       End With
                                   End If
                                   If VoucherType = Enums.EnumClass.VoucherTypesEnum.BillPayable Then
                                       With .GovtDetailsObj
                                           .Head = GovtHead
                                           .SubHead = GovtSubHead
                                           .TaxPeriodFrom = GovtFromDate
                                           .TaxPeriodTo = GovtToDate
                                           .RefNo = RefNo
                                           .RefDescr = RefDesc
                                           .PartyName = PartyName
                                       End With
                                   End If
                                   .TrnProcessType = TransProcessEnum.ClearingTransaction
                                   ' If the daily voucher entry fails, both error messages are
                                   ' added and posting stops at ErrExit. On success, the daily
                                   ' entry's TrnAuto, TrnDate and VoucherNumber are copied back,
                                   ' so the clearing record saved below points to it.
                                   InsertUpdate = .InsertUpdateRecord(DataUpdateEnum.VoucherEntry)
                                   If Not InsertUpdate Then
                                       ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0380") & "|" & GetBusinessMessage(BusinessResource.CommonResource, "Msg0381") & "|"
                                       InsertUpdate = False
                                       GoTo ErrExit
                                   Else
                                       ValueAuto = objDlyPost.TrnAuto
                                       ValueDate = objDlyPost.TrnDate
                                       VoucherNumber = objDlyPost.VoucherNumber
                                   End If

                                   'Posting of Loan Recovery To be Done After Daily Updation
                                   If VoucherType = Enums.EnumClass.VoucherTypesEnum.RecoveryPayment Then 'Loan Recovery Voucher
                                       ' Loan recovery details are updated only after the daily
                                       ' entry exists, because they depend on it.
                                       InsertUpdate = UpdateTrnLoanDetails(1)
                                   End If
                                   If VoucherType = Enums.EnumClass.VoucherTypesEnum.BankCreditVoucher Then
                                       'insert record in deposit for this for interest table 4 days
                                       .GetRecord(.BranchCode, .TrnDate, .TrnAuto, Nothing, Nothing)
                                       .SaveDepositTransaction(0, False, 0)
                                       'this is added in case of bankcredit allowing interest for deposit
                                       'allowing interest for depsit for 4 days
                                   End If
                                   ' The totals are indexed by ClgType and later feed
                                   ' Generate_GL_Voucher for the balancing GL entries.
                                   vrTotClgTpAmt(ClgType) = vrTotClgTpAmt(ClgType) + Amount
                                   vrTotClgTpChq(ClgType) = vrTotClgTpChq(ClgType) + 1
                               End If

                               ' Status 2 marks the clearing record as posted. The slip-booking
                               ' link is updated only if that save succeeds, and a failed save
                               ' here does not stop the loop.
                               Status = 2
                               InsertUpdate = InsertUpdateRecord(DataUpdateEnum.Update)
                               If InsertUpdate Then
                                   UpdateDailyAutoForSlipBooking(TrnAuto, TrnDate, objDlyPost.TrnAuto, objDlyPost.TrnDate, objDlyPost.BranchCode)
                               End If
                               ' Progress text is built only for single-credit records. Example
                               ' with 25 vouchers and a batch size of 10: events fire after
                               ' vouchers 10 and 20, then the remaining 5 falls below 10, so the
                               ' batch size becomes 5 and the last event fires at voucher 25.
                               If CreditMultiIndicator = 0 Then
                                   strEventMsg = strEventMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0382"), TrnAuto, Acno, ChequeNumber, Amount)
                                   If VB.IsNothing(iClgType) Then
                                       ' The clearing type is added to the message only when no
                                       ' type filter was given, since otherwise all rows share the
                                       ' same type.
                                       strEventMsg = strEventMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0383"), ClgType)
                                   End If
                                   strEventMsg = strEventMsg & "|"
                                   If fintCurrVch >= flgCtrVchPost Then
                                       RaiseEvent PostCreditEvent(strEventMsg)
                                       lngTotVch = lngTotVch - fintCurrVch
                                       strEventMsg = ""
                                       fintCurrVch = 0
                                       If lngTotVch < flgCtrVchPost Then flgCtrVchPost = lngTotVch
                                   End If
                               End If
                               ' Any narration remarks are attached to the daily entry just
                               ' created, using its TrnAuto, branch, date and operator.
                               If NarrationRemarks <> "" Then 'Insert Remarks If Added
                                   MarkNarrationRemarks(objDlyPost.TrnAuto, objDlyPost.BranchCode, objDlyPost.TrnDate, objDlyPost.OperatorID, NarrationRemarks)
                               End If
                           End With

                       End If

                   Next

                   ' The GL voucher is generated only when the last step succeeded and a whole
                   ' list was posted. objDlyPost.TrnAuto is cleared first and the caller's
                   ' operator and node are restored.
                   If InsertUpdate Then
                       objDlyPost.TrnAuto = 0
                       OperatorID = lInOperatorID
                       EntryNode = lInEntryNode
                       If VB.IsNothing(vrlgRecNo) Then 'Do Not Remove This Flag
                           If Not Generate_GL_Voucher(vrTotClgTpChq, vrTotClgTpAmt) Then
                               InsertUpdate = False
                               GoTo ErrExit
                           End If
                       End If
                   End If

               End If
' ErrExit is reached both after normal completion and through GoTo on failure. In both cases the
' Finally block returns InsertUpdate.
ErrExit:

           Catch ex As Exception
               Throw LANVOVEXError(ex, "PostClearing", gModuleName)
           Finally
               ' objDlyPost is a shared field, so it is released here and a new one is created on
               ' the next call that finds records.
               objDlyPost = Nothing
               PostClearing = InsertUpdate
           End Try
       End Function

       '*****************************************Finished changes for Interbank Funds Transfer Functionality****************

   End Class
