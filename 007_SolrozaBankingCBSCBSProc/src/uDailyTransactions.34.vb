' Turns a locker rent payment into the accounting vouchers that record it.
' GeneratePLLockerRentVoucherTem fills one uDailyTransactions object from the current transaction
' and reads the bank, locker and locker-branch parameters. It also loads the customer account to
' get the locker's due date, period, rent and reference account. From these it works out the new
' due date, the part of one year's rent that falls before the March year end, and the rent
' expected for overdue years. It then clears and refills the same object for each voucher,
' switching AcNo between the PL, GL and reference accounts and calling InsertUpdateRecord, with
' tax from GetServicetaxNew, an appropriation record through dDailytransactions and, on one path,
' a service tax log. The dates, share and paid amount are all worked out before the first clearing
' block, which wipes the source transaction number and replaces the customer account in AcNo.
Imports Solroza.Banking.CBS.DAL
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Configuration
Imports System.Transactions
Partial Public Class uDailyTransactions
    Inherits BusinessCommon
    ''' <summary>
    ''' Posts locker rent vouchers from the current locker transaction. Without appropriation it
    ''' posts one PL voucher. With appropriation it compares the amount paid with the expected rent
    ''' and the financial year end, then posts GL and PL vouchers with service tax as each case
    ''' below describes.
    ''' </summary>
    Private Function GeneratePLLockerRentVoucherTem() As Boolean
        ' These three numbers are what AcNo is switched to before each posting. The PL and GL
        ' numbers come from the locker parameter record. lRefAcNo comes from the locker account's
        ' reference account and receives the separate service tax voucher. Under the ELockerRent
        ' bank nature lRefAcNo stays 0, but blnRefAcCommExempted then stays False, so no voucher
        ' is ever addressed to it.
        Dim lPLAccountNumber, lGLAccountNumber, lRefAcNo As Double
        ' blnReturn is the Boolean result and starts False, so a path that only reports a
        ' validation failure through DisplayEventMsg returns False without assigning it.
        ' blnRefAcCommExempted makes the PL vouchers include the tax and enables the tax voucher
        ' to lRefAcNo.
        Dim blnReturn, blnRefAcCommExempted As Boolean
        ' lServiceCharge holds the tax from the most recent GetServicetaxNew call. It is assigned
        ' only inside blocks that need the branch parameter and the tax pattern to load. When
        ' either lookup fails, it keeps what it had: 0 before any tax step has run, and 0 again
        ' after each share branch resets it.
        Dim lServiceCharge As Decimal
        ' dueNewDate is the end of the period the payment covers. It appears in every narration.
        ' It also decides whether an exact payment of the expected rent takes the GL-then-share
        ' route or is posted straight to PL.
        Dim dueNewDate As DateTime
        ' dueDate is copied from the locker account and keeps the Date default if the account does
        ' not load. lYearEndDate is built from the working date and is separate from the stored
        ' year end held in objHolder. lYearEndDate bounds the day count and the branch choices,
        ' while objHolder only decides whether days are counted at all.
        Dim dueDate, lYearEndDate As Date
        Dim blnSuccess As Boolean
        ' lLockerTrnDays is the number of days from the due date to lYearEndDate and drives the
        ' current-year share. numberOfYears counts whole overdue years for the expected rent.
        Dim lLockerTrnDays, intLockerPeriod, intAllowedProposAmtCloAc, numberOfYears As Integer
        ' lLockerProposAmt is the amount paid, lLockerTrnCharge is the part of one year's rent
        ' falling before year end, and lLockerApprop is the remainder stored as appropriation.
        Dim lLockerProposAmt, lLockerApprop, lLockerTrnCharge As Decimal
        Dim lServiceTaxTransNo As Integer
        Dim isServiceTxAcReq As Boolean
        Dim strtaxvoucher As String
        Dim lPLAcBranchCode As Integer
        ' objHolder receives the stored YearEndDate as an Object. When the bank parameters do not
        ' load, it stays Nothing and CDate turns that into the earliest Date. No due date is
        ' earlier than that, so no days and no current-year share are worked out.
        Dim objHolder As Object
        Dim intyDiff As Integer
        Dim objBankAccount, objRefBankAcount As bAccounts
        Dim objLockerParam As New bLockerParameter
        Dim objBankParam As New bBankParameters
        ' rent starts at 0 and is given a value only on the appropriation path, after the GL-only
        ' early return has been passed.
        Dim rent As Decimal = 0
        Dim objFriTrans As New bFriTrans
        Dim objLockerBranchparam As New bLockerBranchParameter
        ' A new uDailyTransactions instance, not Me, carries the transaction being processed and
        ' every voucher built from it, so the postings change this object's fields rather than
        ' Me's.
        Dim objTransDetails As New uDailyTransactions
        ' _asOnDate is the base from which dueNewDate is counted forward, and it is always the
        ' locker's due date.
        Dim _asOnDate As Date
        ' These objects are recreated before each tax computation. The branch parameter object is
        ' reloaded each time with the current branch code and locker type.
        Dim objLockServiceCharge As bChargeCalc
        Dim objTaxPattern As STaxPatterns
        Dim oDailyTran As dDailytransactions

        Try
            ' Every voucher below reuses this one objTransDetails instance. Its fields are reset
            ' and overwritten, and InsertUpdateRecord is called again.
            Call SetCurrentvaluestoDailyForLocker(objTransDetails)
            ' If the bank parameters do not load, lYearEndDate keeps the Date default. On the
            ' appropriation path, any loaded due date then compares as later than it, which sends
            ' the whole payment to the GL-only branch.
            If objBankParam.GetRecord Then
                objHolder = objBankParam.YearEndDate
                ' The financial year ends on 31 March. Working dates from January to March close
                ' in the same calendar year, and April to December in the next. The string becomes
                ' a Date through the current culture, so that culture must parse day, month name
                ' and year.
                Select Case Month(objBankParam.WorkingDate)
                    Case 1, 2, 3
                        lYearEndDate = "31-Mar-" & Year(objBankParam.WorkingDate) & ""
                    Case Else
                        lYearEndDate = "31-Mar-" & Year(DateAdd(DateInterval.Year, 1, objBankParam.WorkingDate)) & ""
                End Select
            End If
            ' A missing key reads as "" and counts as no match, and the comparison ignores case.
            ' When it matches, ServiceTaxVoucherInfo carries the tax amount as text instead of the
            ' tax voucher string.
            If (ConfigurationManager.AppSettings.Item("BankShortName") & "").ToUpper = "SSBL" Then
                isServiceTxAcReq = True
            Else
                isServiceTxAcReq = False
            End If
            objLockerParam = New bLockerParameter
            ' If no locker parameter record loads, the PL and GL account numbers and
            ' intAllowedProposAmtCloAc stay 0.
            If objLockerParam.GetRecord Then
                lPLAccountNumber = objLockerParam.PLAccountNumber
                lGLAccountNumber = objLockerParam.GLAccountNumber
                intAllowedProposAmtCloAc = objLockerParam.AllowedProposAmtCloAc
            End If
            ' Through its LockerAccount, the account record supplies the due date, period, rent,
            ' locker type and number, and reference account used in every later step. It is
            ' written back at the end of the overpayment branch.
            objBankAccount = New bAccounts
            ' This is captured before Auto_Renamed is cleared for the first voucher, so every
            ' narration can quote the originating transaction number.
            lServiceTaxTransNo = objTransDetails.Auto_Renamed
            lPLAcBranchCode = objTransDetails.CrDr
            ' This starts as the transaction amount and is replaced only under the ELockerRent
            ' bank nature. It is the figure compared with the expected rent and split into
            ' current-year share and appropriation. The vouchers themselves use
            ' objTransDetails.Amount, which keeps the transaction amount until a share voucher
            ' overwrites it.
            lLockerProposAmt = objTransDetails.Amount
            ' If the account record does not load, dueDate, dueNewDate, lLockerTrnCharge and
            ' blnRefAcCommExempted keep their defaults.
            If objBankAccount.GetRecord(objTransDetails.AcNo) Then
                With objBankAccount.LockerAccount
                    blnRefAcCommExempted = False
                    ' For this bank nature the paid amount comes from the locker details. Tax is
                    ' worked out once here on the amount plus the penal amount, using the
                    ' ServiceTaxAmount entered there, and the later tax steps keep this value.
                    If objBankParam.BankNature = BankNatureEnum.ELockerRent Then
                        lLockerProposAmt = objTransDetails.LockerDetails.Amount
                        ' The lookup is keyed by branch code and locker type. At this point
                        ' BranchCode is still the value loaded with the transaction, because it is
                        ' reassigned from gBranchCode only after this block. The later tax steps
                        ' reload the record with the reassigned code.
                        If objLockerBranchparam.GetRecord(objTransDetails.BranchCode, objBankAccount.LockerAccount.LockerType) Then
                            objLockServiceCharge = New bChargeCalc
                            objTaxPattern = New STaxPatterns
                            If objTaxPattern.GetRecord(objLockerBranchparam.ServicePatternNo) Then
                                ' The locker detail row is found by branch, transaction date and
                                ' transaction number. This lookup therefore depends on
                                ' Auto_Renamed still holding the source transaction number, which
                                ' it does until the first clearing block.
                                If objTransDetails.LockerDetails.GetRecord(objTransDetails.BranchCode, objTransDetails.TrnDate, objTransDetails.Auto_Renamed) Then
                                    lServiceCharge = objLockServiceCharge.GetServicetaxNew(Val(objLockerBranchparam.ServiceCode), _
                                                                                         Val(objLockerBranchparam.ServicePatternNo), _
                                                                                         lPLAccountNumber, objTransDetails.TrnDate, _
                                                                                         objTransDetails.LockerDetails.Amount _
                                                                                          + objTransDetails.LockerDetails.PenalAmount, _
                                                                                          strtaxvoucher, False, 1, False, objTransDetails.LockerDetails.ServiceTaxAmount)

                                End If
                            End If
                        End If
                    Else
                        ' In the other bank natures, blnRefAcCommExempted becomes True only when
                        ' the reference account loads and IsValidAccount holds. Under ELockerRent
                        ' it stays False.
                        lRefAcNo = .RefAcNo
                        objRefBankAcount = New bAccounts
                        If objRefBankAcount.GetRecord(lRefAcNo) Then
                            If objRefBankAcount.IsValidAccount Then
                                blnRefAcCommExempted = True
                            End If
                        End If
                    End If
                    ' The due date and period are copied here for use after the With block ends,
                    ' but the day count below reads DueDate from the account again.
                    dueDate = .DueDate
                    intLockerPeriod = .Period
                    ' This counts whole 365-day blocks between the due date and the working date.
                    ' Example: 800 days gives Fix(2.19) = 2. Fewer than 365 days gives 0, and so
                    ' does a due date after the working date, which makes the difference negative.
                    intyDiff = DateDiff(DateInterval.Day, FormatDateForDB(dueDate), FormatDateForDB(objBankParam.WorkingDate))
                    If intyDiff >= 365 Then
                        intyDiff = Fix(intyDiff / 365)
                    Else
                        intyDiff = 0
                    End If
                    _asOnDate = dueDate
                    ' The integer part of paid divided by rent is the number of whole years paid
                    ' for, and dueNewDate moves 12 months per year. Example: 2500 paid against
                    ' rent 1000 gives 2.50, so "2" and 24 months after the due date. The Split on
                    ' "." relies on ToString using "." as the decimal separator in the current
                    ' culture.
                    Dim number As Decimal = Math.Round(lLockerProposAmt / Math.Round(.LockerRent, 2), 2)
                    Dim strAmt() As String = number.ToString().Split(".")
                    If strAmt.Length > 0 Then
                        ' The integer part is parsed from text and multiplied by 12 months.
                        ' Example: 3.00 gives 36 months. A negative paid amount gives a negative
                        ' integer part and moves the date backwards. A value between 0 and -1
                        ' shows as -0, which parses as 0 and takes the period fallback below.
                        dueNewDate = DateAdd(DateInterval.Month, CDbl(strAmt(0)) * 12, _asOnDate)
                        ' A payment below one full rent falls back to the locker's period in
                        ' months, so the narration still shows a forward period. Example: 600
                        ' against 1000 gives 0.60.
                        If CDbl(strAmt(0)) = 0 Then
                            dueNewDate = DateAdd(DateInterval.Month, intLockerPeriod, _asOnDate)
                        End If
                    Else
                        dueNewDate = DateAdd(DateInterval.Month, intLockerPeriod, _asOnDate)
                    End If

                    ' Days to the financial year end are counted only when the due date is before
                    ' the bank's stored year end date in objHolder. Otherwise lLockerTrnDays stays
                    ' 0 and no current-year share is split out.
                    If CDate(.DueDate) < CDate(objHolder) Then
                        lLockerTrnDays = DateDiff(DateInterval.Day, .DueDate, lYearEndDate)
                    End If

                    ' The current-year share is the rent pro rata over 365 days, rounded to whole
                    ' units. Example: rent 1200 with 73 days to year end gives 1200 * 73 / 365 =
                    ' 240. Math.Round on a Decimal rounds midpoints to even, so 240.5 becomes 240.
                    If lLockerTrnDays > 0 Then
                        lLockerTrnCharge = Val(Val(.LockerRent) * lLockerTrnDays / 365)
                        lLockerTrnCharge = Math.Round(lLockerTrnCharge, 0)
                    Else
                        lLockerTrnCharge = 0
                    End If
                End With
            End If
            ' This must run while AcNo still holds the customer account, because AcNo is
            ' overwritten with the PL or GL number before each posting.
            objTransDetails.BranchCode = gBranchCode(objTransDetails.AcNo)
            ' The rest of the payment belongs to later years. Example: 3000 paid with a 240 share
            ' leaves 2760. It goes negative when the share exceeds the amount paid, and the
            ' positive check below then skips the update.
            lLockerApprop = lLockerProposAmt - lLockerTrnCharge
            ' With appropriation switched off (0), the whole payment is posted as one PL voucher
            ' with service tax and the method returns. None of the GL, split or appropriation
            ' steps below run.
            If objLockerParam.AllowAppropriation = 0 Then
                ' Tax is worked out only when both the branch parameter and its tax pattern load.
                ' When either is missing, lServiceCharge keeps its earlier value (0 outside
                ' ELockerRent), strtaxvoucher stays unset, and the voucher is still posted.
                If objLockerBranchparam.GetRecord(objTransDetails.BranchCode, objBankAccount.LockerAccount.LockerType) Then
                    objLockServiceCharge = New bChargeCalc
                    objTaxPattern = New STaxPatterns
                    If objTaxPattern.GetRecord(objLockerBranchparam.ServicePatternNo) Then
                        If objBankParam.BankNature = BankNatureEnum.ELockerRent Then
                            lServiceCharge = lServiceCharge
                        ElseIf objBankParam.BankNature = BankNatureEnum.EBank OrElse objLockerParam.AllowServiceTaxInput = 1 Then
                            If objTransDetails.LockerDetails.GetRecord(objTransDetails.BranchCode, objTransDetails.TrnDate, objTransDetails.Auto_Renamed) Then
                                lServiceCharge = objLockServiceCharge.GetServicetaxNew(Val(objLockerBranchparam.ServiceCode), _
                                                                                     Val(objLockerBranchparam.ServicePatternNo), _
                                                                                     lPLAccountNumber, objTransDetails.TrnDate, _
                                                                                     objTransDetails.LockerDetails.Amount _
                                                                                      + objTransDetails.LockerDetails.PenalAmount, _
                                                                                      strtaxvoucher, False, 1, False, objTransDetails.LockerDetails.ServiceTaxAmount)

                                If Not (IsDateNull(objTransDetails.LockerDetails.PeriodTo)) Then
                                    dueNewDate = LockerDetails.PeriodTo
                                End If
                            Else
                                lServiceCharge = objLockServiceCharge.GetServicetaxNew(Val(objLockerBranchparam.ServiceCode), _
                                                                                   Val(objLockerBranchparam.ServicePatternNo), _
                                                                                   lPLAccountNumber, objTransDetails.TrnDate, _
                                                                                   objTransDetails.Amount, strtaxvoucher, False, 1, False)

                            End If
                        Else
                            ' Every other case bases tax on the transaction amount and passes 0
                            ' where the branch above passes 1.
                            lServiceCharge = objLockServiceCharge.GetServicetaxNew(Val(objLockerBranchparam.ServiceCode), Val(objLockerBranchparam.ServicePatternNo), lPLAccountNumber, objTransDetails.TrnDate, _
                                                                                   objTransDetails.Amount, strtaxvoucher, False, 0, False)
                        End If
                    End If
                End If
                ' Fields from the source transaction or the previous voucher are cleared before
                ' each posting. This block is repeated before every voucher, so a field added to
                ' one copy must be added to all of them.
                objTransDetails.Auto_Renamed = Nothing
                objTransDetails.AdviceFlag = Nothing
                objTransDetails.CashierAuto = Nothing
                objTransDetails.CashierOption = Nothing
                objTransDetails.DepositNumber = Nothing
                objTransDetails.ChequeAlpha = ""
                objTransDetails.ChequeDate = DBNull.Value
                objTransDetails.ChequeNumber = Nothing
                objTransDetails.CorrectionAuthoriser = Nothing
                objTransDetails.CorrectionInd = Nothing
                objTransDetails.CorrectionNode = Nothing
                objTransDetails.CorrectionOperator = Nothing
                objTransDetails.LedgerNumber = Nothing
                objTransDetails.LoanAdjIndicator = Nothing
                objTransDetails.PrintedInPassBook = Nothing
                objTransDetails.TokenID = 0
                objTransDetails.ValueDate = DBNull.Value
                objTransDetails.AcNo = lPLAccountNumber
                ' A CrDr other than these two leaves TrnType as it was.
                If objTransDetails.CrDr = TransactionNatureEnum.CashCredit Then
                    objTransDetails.TrnType = TransactionTypeEnum.CASH
                ElseIf objTransDetails.CrDr = TransactionNatureEnum.TransferCredit Then
                    objTransDetails.TrnType = TransactionTypeEnum.Transfer
                End If
                With objTransDetails
                    ' Each narration joins the source transaction number, the old and new due
                    ' dates, and the locker type and number. The dates become text through the
                    ' current culture's date format, so the wording follows the machine's regional
                    ' settings.
                    objTransDetails.Particulars = "Locker Rent PL Voucher Against Trans# " & lServiceTaxTransNo & "  " & _
                                   dueDate & " TO " & dueNewDate & "  " & objBankAccount.LockerAccount.LockerType & " - " & _
                                   objBankAccount.LockerAccount.LockerNumber
                End With
                objTransDetails.VoucherType = VoucherTypesEnum.DebitVoucher
                objTransDetails.TrnProcessType = TransProcessEnum.LockerSystemEntry
                objTransDetails.Authorised = AuthorisedEnum.Authorised
                objTransDetails.SystemGenerated = SystemGeneratedEnum.SystemGenerated
                ' Operator and entry node are copied from the supervisor and authorisation node,
                ' so each system voucher is recorded under whoever authorised the source
                ' transaction. These two fields are set this way before every posting in the
                ' method.
                objTransDetails.Operator_Renamed = objTransDetails.Supervisor
                objTransDetails.EntryNode = objTransDetails.AuthorisationNode
                ' strtaxvoucher is only ever assigned through GetServicetaxNew. If no call ran, it
                ' is Nothing.
                If isServiceTxAcReq Then
                    objTransDetails.ServiceTaxVoucherInfo = CStr(lServiceCharge)
                Else
                    objTransDetails.ServiceTaxVoucherInfo = strtaxvoucher
                End If
                ' Cash vouchers get ScrollID 0, and any other type keeps the ScrollID already on
                ' the object. The same rule is applied before every insert.
                If objTransDetails.TrnType = TransactionTypeEnum.CASH Then
                    objTransDetails.ScrollID = 0
                End If
                ' On this path no IsValid check comes before the insert and DisplayEventMsg is not
                ' set, so a failure shows only through the False result.
                blnSuccess = objTransDetails.InsertUpdateRecord
                blnReturn = blnSuccess
                objFriTrans = New bFriTrans
                ' The log is written after the insert, and it is written even when
                ' InsertUpdateRecord returned False.
                objFriTrans.ApplyServiceTaxLog(objTransDetails.BranchCode, FormatDateForDB(objTransDetails.TrnDate), objTransDetails.Auto_Renamed, objTransDetails.Amount, objTransDetails.AcNo, _
                                               objTransDetails.EntryNode, Now, objTransDetails.Operator_Renamed, strtaxvoucher)
                Return blnReturn
            Else
                ' Appropriation details are written before any voucher, whether or not the later
                ' inserts succeed.
                If lLockerApprop > 0 Then
                    oDailyTran = New dDailytransactions
                    ' The stored appropriation is keyed by the locker account's branch, account
                    ' number, locker type and locker number, and is dated with the transaction
                    ' date. Example: 5000 paid with no current-year share stores all 5000.
                    oDailyTran.UpdateLockerApproDetails(objBankAccount.LockerAccount.BranchCode, objBankAccount.LockerAccount.Acno, objBankAccount.LockerAccount.LockerType, _
                                   objBankAccount.LockerAccount.LockerNumber, lLockerApprop, objTransDetails.TrnDate)
                    oDailyTran = Nothing
                End If
                ' A due date after this year's end means none of the payment is current-year
                ' income. The full amount goes to the GL account alone, with no service tax, and
                ' the method returns.
                If dueDate > lYearEndDate Then
                    objTransDetails.Auto_Renamed = Nothing
                    objTransDetails.AdviceFlag = Nothing
                    objTransDetails.CashierAuto = Nothing
                    objTransDetails.CashierOption = Nothing
                    objTransDetails.DepositNumber = Nothing
                    objTransDetails.ChequeAlpha = ""
                    objTransDetails.ChequeDate = DBNull.Value
                    objTransDetails.ChequeNumber = Nothing
                    objTransDetails.CorrectionAuthoriser = Nothing
                    objTransDetails.CorrectionInd = Nothing
                    objTransDetails.CorrectionNode = Nothing
                    objTransDetails.CorrectionOperator = Nothing
                    objTransDetails.LedgerNumber = Nothing
                    objTransDetails.LoanAdjIndicator = Nothing
                    objTransDetails.PrintedInPassBook = Nothing
                    objTransDetails.TokenID = 0
                    objTransDetails.ValueDate = DBNull.Value
                    objTransDetails.AcNo = lGLAccountNumber
                    If objTransDetails.CrDr = TransactionNatureEnum.CashCredit Then
                        objTransDetails.TrnType = TransactionTypeEnum.CASH
                    ElseIf objTransDetails.CrDr = TransactionNatureEnum.TransferCredit Then
                        objTransDetails.TrnType = TransactionTypeEnum.Transfer
                    End If
                    With objTransDetails
                        objTransDetails.Particulars = "Locker Rent GL Voucher Against Trans# " & lServiceTaxTransNo & "  " & _
                                        dueDate & " TO " & dueNewDate & "  " & objBankAccount.LockerAccount.LockerType & " - " & _
                                        objBankAccount.LockerAccount.LockerNumber
                    End With

                    ' Unlike the other postings, this GL-only voucher does not set VoucherType, so
                    ' it keeps the voucher type loaded with the source transaction. Its CrDr and
                    ' Amount are also those of the source.
                    objTransDetails.TrnProcessType = TransProcessEnum.LockerSystemEntry
                    objTransDetails.Authorised = AuthorisedEnum.Authorised
                    objTransDetails.SystemGenerated = SystemGeneratedEnum.SystemGenerated
                    objTransDetails.Operator_Renamed = objTransDetails.Supervisor
                    objTransDetails.EntryNode = objTransDetails.AuthorisationNode
                    ' An empty ServiceTaxVoucherInfo marks this voucher as carrying no tax, so no
                    ' tax text reaches it.
                    objTransDetails.ServiceTaxVoucherInfo = ""

                    If objTransDetails.TrnType = TransactionTypeEnum.CASH Then
                        objTransDetails.ScrollID = 0
                    End If
                    ' Trn0529 reports success with the transaction number and amount. Trn0530
                    ' reports a failed insert and Trn0531 a failed validation, and both append
                    ' ErrorStr.
                    If objTransDetails.IsValid Then
                        blnSuccess = objTransDetails.InsertUpdateRecord
                        If blnSuccess Then
                            DisplayEventMsg = String.Format(objTransDetails.GetBusinessMessage(BusinessResource.TransResource, "Trn0529"), objTransDetails.Auto_Renamed, objTransDetails.Amount)
                        Else
                            DisplayEventMsg = objTransDetails.GetBusinessMessage(BusinessResource.TransResource, "Trn0530") & objTransDetails.ErrorStr
                        End If
                        blnReturn = blnSuccess
                    Else
                        DisplayEventMsg = objTransDetails.GetBusinessMessage(BusinessResource.TransResource, "Trn0531") & objTransDetails.ErrorStr
                    End If
                    Return blnReturn
                End If

                ' Whole years past the due date, counted in 365-day blocks, the same way as
                ' intyDiff. Example: 400 days overdue gives 1, and 200 gives 0.
                numberOfYears = DateDiff(DateInterval.Day, FormatDateForDB(dueDate), FormatDateForDB(objBankParam.WorkingDate))
                If numberOfYears >= 365 Then
                    numberOfYears = Fix(numberOfYears / 365)
                Else
                    numberOfYears = 0
                End If
                ' The expected rent covers each overdue year plus the year now falling due.
                ' Example: one overdue year at rent 1000 gives 2000.
                If numberOfYears > 0 Then
                    rent = (numberOfYears + 1) * objBankAccount.LockerAccount.LockerRent
                Else
                    rent = objBankAccount.LockerAccount.LockerRent
                End If

                ' This case is an exact payment of the expected rent whose new due date runs past
                ' year end. The full amount goes to GL first, and then the current-year share is
                ' split between GL and PL.
                If rent = lLockerProposAmt AndAlso dueNewDate > lYearEndDate Then
                    objTransDetails.Auto_Renamed = Nothing
                    objTransDetails.AdviceFlag = Nothing
                    objTransDetails.CashierAuto = Nothing
                    objTransDetails.CashierOption = Nothing
                    objTransDetails.DepositNumber = Nothing
                    objTransDetails.ChequeAlpha = ""
                    objTransDetails.ChequeDate = DBNull.Value
                    objTransDetails.ChequeNumber = Nothing
                    objTransDetails.CorrectionAuthoriser = Nothing
                    objTransDetails.CorrectionInd = Nothing
                    objTransDetails.CorrectionNode = Nothing
                    objTransDetails.CorrectionOperator = Nothing
                    objTransDetails.LedgerNumber = Nothing
                    objTransDetails.LoanAdjIndicator = Nothing
                    objTransDetails.PrintedInPassBook = Nothing
                    objTransDetails.TokenID = 0
                    objTransDetails.ValueDate = DBNull.Value
                    ' This first GL voucher keeps the source CrDr and Amount. Only the share
                    ' vouchers below set their own side and amount.
                    objTransDetails.AcNo = lGLAccountNumber
                    If objTransDetails.CrDr = TransactionNatureEnum.CashCredit Then
                        objTransDetails.TrnType = TransactionTypeEnum.CASH
                    ElseIf objTransDetails.CrDr = TransactionNatureEnum.TransferCredit Then
                        objTransDetails.TrnType = TransactionTypeEnum.Transfer
                    End If
                    With objTransDetails
                        objTransDetails.Particulars = "Locker Rent GL Voucher Against Trans# " & lServiceTaxTransNo & "  " & _
                                      dueDate & " TO " & dueNewDate & "  " & objBankAccount.LockerAccount.LockerType & " - " & _
                                      objBankAccount.LockerAccount.LockerNumber

                    End With

                    objTransDetails.VoucherType = VoucherTypesEnum.DebitVoucher
                    objTransDetails.TrnProcessType = TransProcessEnum.LockerSystemEntry
                    objTransDetails.Authorised = AuthorisedEnum.Authorised
                    objTransDetails.SystemGenerated = SystemGeneratedEnum.SystemGenerated
                    objTransDetails.Operator_Renamed = objTransDetails.Supervisor
                    objTransDetails.EntryNode = objTransDetails.AuthorisationNode
                    objTransDetails.ServiceTaxVoucherInfo = ""

                    If objTransDetails.TrnType = TransactionTypeEnum.CASH Then
                        objTransDetails.ScrollID = 0
                    End If
                    ' This result gates the share vouchers. When no current-year share exists, it
                    ' becomes the method result unchanged.
                    blnSuccess = objTransDetails.InsertUpdateRecord
                    ' The share vouchers are posted only when a current-year share exists. When
                    ' lLockerTrnCharge is 0, the full amount stays in GL.
                    If blnSuccess AndAlso lLockerTrnCharge > 0 Then
                        objTransDetails.Auto_Renamed = Nothing
                        objTransDetails.AdviceFlag = Nothing
                        objTransDetails.CashierAuto = Nothing
                        objTransDetails.CashierOption = Nothing
                        objTransDetails.DepositNumber = Nothing
                        objTransDetails.ChequeAlpha = ""
                        objTransDetails.ChequeDate = DBNull.Value
                        objTransDetails.ChequeNumber = Nothing
                        objTransDetails.CorrectionAuthoriser = Nothing
                        objTransDetails.CorrectionInd = Nothing
                        objTransDetails.CorrectionNode = Nothing
                        objTransDetails.CorrectionOperator = Nothing
                        objTransDetails.LedgerNumber = Nothing
                        objTransDetails.LoanAdjIndicator = Nothing
                        objTransDetails.PrintedInPassBook = Nothing
                        objTransDetails.TokenID = 0
                        objTransDetails.ValueDate = DBNull.Value
                        objTransDetails.AcNo = lGLAccountNumber
                        ' The share was already rounded to whole units, so rounding again to 2
                        ' places leaves it unchanged. The PL voucher and the no-exemption amount
                        ' below repeat the same rounding.
                        objTransDetails.Amount = Math.Round(lLockerTrnCharge, 2)

                        ' Both share vouchers are transfers whatever the source was: the GL one
                        ' uses CrDr Credit and the PL one uses TransferCredit. As a result, the
                        ' ScrollID reset further down never fires for them.
                        objTransDetails.CrDr = TransactionNatureEnum.Credit
                        objTransDetails.TrnType = TransactionTypeEnum.Transfer
                        With objTransDetails
                            objTransDetails.Particulars = "Locker Rent GL Voucher Against Trans# " & lServiceTaxTransNo & "  " & _
                                                        dueDate & " TO " & dueNewDate & "  " & objBankAccount.LockerAccount.LockerType & " - " & _
                                                        objBankAccount.LockerAccount.LockerNumber
                        End With

                        objTransDetails.VoucherType = VoucherTypesEnum.DebitVoucher
                        objTransDetails.TrnProcessType = TransProcessEnum.LockerSystemEntry
                        objTransDetails.Authorised = AuthorisedEnum.Authorised
                        objTransDetails.SystemGenerated = SystemGeneratedEnum.SystemGenerated
                        objTransDetails.Operator_Renamed = objTransDetails.Supervisor
                        objTransDetails.EntryNode = objTransDetails.AuthorisationNode
                        objTransDetails.ServiceTaxVoucherInfo = ""
                        If objTransDetails.TrnType = TransactionTypeEnum.CASH Then
                            objTransDetails.ScrollID = 0
                        End If
                        ' The GL share result is kept in blnSuccess. It is checked only at the PL
                        ' insert below, after the PL voucher's fields and tax have been prepared.
                        blnSuccess = objTransDetails.InsertUpdateRecord

                        objTransDetails.Auto_Renamed = Nothing
                        objTransDetails.AdviceFlag = Nothing
                        objTransDetails.CashierAuto = Nothing
                        objTransDetails.CashierOption = Nothing
                        objTransDetails.DepositNumber = Nothing
                        objTransDetails.ChequeAlpha = ""
                        objTransDetails.ChequeDate = DBNull.Value
                        objTransDetails.ChequeNumber = Nothing
                        objTransDetails.CorrectionAuthoriser = Nothing
                        objTransDetails.CorrectionInd = Nothing
                        objTransDetails.CorrectionNode = Nothing
                        objTransDetails.CorrectionOperator = Nothing
                        objTransDetails.LedgerNumber = Nothing
                        objTransDetails.LoanAdjIndicator = Nothing
                        objTransDetails.PrintedInPassBook = Nothing
                        objTransDetails.TokenID = 0
                        objTransDetails.ValueDate = DBNull.Value
                        objTransDetails.Amount = Math.Round(lLockerTrnCharge, 2)
                        objTransDetails.AcNo = lPLAccountNumber
                        objTransDetails.CrDr = TransactionNatureEnum.TransferCredit
                        objTransDetails.TrnType = TransactionTypeEnum.Transfer
                        With objTransDetails
                            objTransDetails.Particulars = "Locker Rent PL Voucher Against Trans# " & lServiceTaxTransNo & "  " & _
                                         dueDate & " TO " & dueNewDate & "  " & objBankAccount.LockerAccount.LockerType & " - " & _
                                         objBankAccount.LockerAccount.LockerNumber

                        End With

                        objTransDetails.VoucherType = VoucherTypesEnum.DebitVoucher
                        objTransDetails.TrnProcessType = TransProcessEnum.LockerSystemEntry
                        objTransDetails.Authorised = AuthorisedEnum.Authorised
                        objTransDetails.SystemGenerated = SystemGeneratedEnum.SystemGenerated
                        objTransDetails.Operator_Renamed = objTransDetails.Supervisor
                        objTransDetails.EntryNode = objTransDetails.AuthorisationNode
                        If objTransDetails.TrnType = TransactionTypeEnum.CASH Then
                            objTransDetails.ScrollID = 0
                        End If

                        ' The branch parameter is reloaded here with the branch code assigned from
                        ' gBranchCode. Under ELockerRent the earlier charge is kept. Otherwise a
                        ' new tax is computed only if the pattern loads; if it does not,
                        ' lServiceCharge and strtaxvoucher keep their previous values.
                        If objLockerBranchparam.GetRecord(objTransDetails.BranchCode, objBankAccount.LockerAccount.LockerType) Then
                            objLockServiceCharge = New bChargeCalc
                            objTaxPattern = New STaxPatterns
                            If objBankParam.BankNature = BankNatureEnum.ELockerRent Then
                                lServiceCharge = lServiceCharge
                            ElseIf objTaxPattern.GetRecord(objLockerBranchparam.ServicePatternNo) Then
                                ' Tax here is based on objTransDetails.Amount, which now holds
                                ' only the rounded current-year share, not the whole payment.
                                lServiceCharge = objLockServiceCharge.GetServicetaxNew(Val(objLockerBranchparam.ServiceCode), Val(objLockerBranchparam.ServicePatternNo), lPLAccountNumber, _
                                                                                       objTransDetails.TrnDate, objTransDetails.Amount, strtaxvoucher, False, 0, False)
                            End If
                        End If

                        ' When blnRefAcCommExempted is set, the PL voucher carries the share plus
                        ' the tax, and a separate tax voucher to lRefAcNo follows. Example: a
                        ' share of 240 and tax of 43.20 give a PL voucher of 283.20 and a tax
                        ' voucher of 43.20.
                        If blnRefAcCommExempted Then
                            objTransDetails.Amount = Math.Round(lLockerTrnCharge, 2) + Math.Round(lServiceCharge, 2)
                        Else
                            objTransDetails.Amount = Math.Round(lLockerTrnCharge, 2)
                        End If
                        If isServiceTxAcReq Then
                            objTransDetails.ServiceTaxVoucherInfo = CStr(lServiceCharge)
                        Else
                            objTransDetails.ServiceTaxVoucherInfo = strtaxvoucher
                        End If
                        ' The PL insert runs only when the first GL voucher and the GL share
                        ' voucher both succeeded. Otherwise blnSuccess stays False and no tax
                        ' voucher follows.
                        If blnSuccess Then blnSuccess = objTransDetails.InsertUpdateRecord
                        ' In this branch the tax voucher is posted only when the PL insert
                        ' succeeds.
                        If blnSuccess AndAlso lServiceCharge <> 0 And blnRefAcCommExempted Then
                            ' No clearing block runs before the tax voucher, so it starts from the
                            ' PL voucher's field values and changes only those set below.
                            objTransDetails.Amount = Math.Round(lServiceCharge, 2)
                            objTransDetails.AcNo = lRefAcNo
                            objTransDetails.CrDr = TransactionNatureEnum.Credit
                            objTransDetails.TrnType = TransactionTypeEnum.Transfer
                            With objTransDetails
                                .Particulars = "Locker Rent S.tax Voucher Against Trans# " & lServiceTaxTransNo & "  " & _
                                                dueDate & " TO " & dueNewDate & "  " & objBankAccount.LockerAccount.LockerType & " - " & _
                                                objBankAccount.LockerAccount.LockerNumber
                            End With

                            objTransDetails.VoucherType = VoucherTypesEnum.DebitVoucher
                            objTransDetails.TrnProcessType = TransProcessEnum.LockerSystemEntry
                            objTransDetails.Authorised = AuthorisedEnum.Authorised
                            objTransDetails.SystemGenerated = SystemGeneratedEnum.SystemGenerated
                            objTransDetails.Operator_Renamed = objTransDetails.Supervisor
                            objTransDetails.EntryNode = objTransDetails.AuthorisationNode
                            objTransDetails.ServiceTaxVoucherInfo = ""
                            If objTransDetails.TrnType = TransactionTypeEnum.CASH Then
                                objTransDetails.ScrollID = 0
                            End If
                            ' The tax voucher's result replaces blnSuccess, so its failure makes
                            ' the method return False although the GL and PL vouchers were posted.
                            blnSuccess = objTransDetails.InsertUpdateRecord
                        End If
                        ' These are cleared so the tax amount and text are not carried onto a
                        ' later voucher built from this object.
                        objTransDetails.ServiceTaxVoucherInfo = ""
                        lServiceCharge = 0
                    End If
                    ' blnReturn takes the outcome of the last insert attempted in this branch.
                    blnReturn = blnSuccess
                ElseIf rent > lLockerProposAmt OrElse rent = lLockerProposAmt Then
                    objTransDetails.Auto_Renamed = Nothing
                    objTransDetails.AdviceFlag = Nothing
                    objTransDetails.CashierAuto = Nothing
                    objTransDetails.CashierOption = Nothing
                    objTransDetails.DepositNumber = Nothing
                    objTransDetails.ChequeAlpha = ""
                    objTransDetails.ChequeDate = DBNull.Value
                    objTransDetails.ChequeNumber = Nothing
                    objTransDetails.CorrectionAuthoriser = Nothing
                    objTransDetails.CorrectionInd = Nothing
                    objTransDetails.CorrectionNode = Nothing
                    objTransDetails.CorrectionOperator = Nothing
                    objTransDetails.LedgerNumber = Nothing
                    objTransDetails.LoanAdjIndicator = Nothing
                    objTransDetails.PrintedInPassBook = Nothing
                    objTransDetails.TokenID = 0
                    objTransDetails.ValueDate = DBNull.Value
                    objTransDetails.AcNo = lPLAccountNumber
                    If objTransDetails.CrDr = TransactionNatureEnum.CashCredit Then
                        objTransDetails.TrnType = TransactionTypeEnum.CASH
                    ElseIf objTransDetails.CrDr = TransactionNatureEnum.TransferCredit Then
                        objTransDetails.TrnType = TransactionTypeEnum.Transfer
                    End If
                    With objTransDetails
                        .Particulars = "Locker Rent PL Voucher Against Trans# " & lServiceTaxTransNo & "  " & _
                                     dueDate & " TO " & dueNewDate & "  " & objBankAccount.LockerAccount.LockerType & " - " & _
                                     objBankAccount.LockerAccount.LockerNumber

                    End With

                    objTransDetails.VoucherType = VoucherTypesEnum.DebitVoucher
                    objTransDetails.TrnProcessType = TransProcessEnum.LockerSystemEntry
                    objTransDetails.Authorised = AuthorisedEnum.Authorised
                    objTransDetails.SystemGenerated = SystemGeneratedEnum.SystemGenerated
                    objTransDetails.Operator_Renamed = objTransDetails.Supervisor
                    objTransDetails.EntryNode = objTransDetails.AuthorisationNode
                    If objTransDetails.TrnType = TransactionTypeEnum.CASH Then
                        objTransDetails.ScrollID = 0
                    End If

                    ' Tax is recomputed with the branch code now on the object. Under ELockerRent
                    ' the earlier charge stands. If the tax pattern does not load, the previous
                    ' charge and voucher text carry over.
                    If objLockerBranchparam.GetRecord(objTransDetails.BranchCode, objBankAccount.LockerAccount.LockerType) Then
                        objLockServiceCharge = New bChargeCalc
                        objTaxPattern = New STaxPatterns
                        If objBankParam.BankNature = BankNatureEnum.ELockerRent Then
                            lServiceCharge = lServiceCharge
                        ElseIf objTaxPattern.GetRecord(objLockerBranchparam.ServicePatternNo) Then
                            ' Tax here is based on objTransDetails.Amount, which is still the full
                            ' paid amount because this branch never overwrites it.
                            lServiceCharge = objLockServiceCharge.GetServicetaxNew(Val(objLockerBranchparam.ServiceCode), Val(objLockerBranchparam.ServicePatternNo), _
                                                                                    lPLAccountNumber, objTransDetails.TrnDate, objTransDetails.Amount, _
                                                                                     strtaxvoucher, False, 0, False)
                        End If
                    End If
                    ' Example: a transaction amount of 1000 with tax 180 gives a PL voucher of
                    ' 1180, and the tax voucher below then carries 180. Here the tax is added to
                    ' the unrounded transaction amount, while the share branches add it to the
                    ' rounded share.
                    If blnRefAcCommExempted Then
                        objTransDetails.Amount = objTransDetails.Amount + Math.Round(lServiceCharge, 2)
                    End If
                    If isServiceTxAcReq Then
                        objTransDetails.ServiceTaxVoucherInfo = CStr(lServiceCharge)
                    Else
                        objTransDetails.ServiceTaxVoucherInfo = strtaxvoucher
                    End If
                    If objTransDetails.IsValid Then
                        blnSuccess = objTransDetails.InsertUpdateRecord
                        If blnSuccess Then
                            ' Here the tax voucher to the reference account is posted only after
                            ' the PL voucher insert succeeds.
                            If lServiceCharge <> 0 And blnRefAcCommExempted Then
                                objTransDetails.Amount = Math.Round(lServiceCharge, 2)
                                objTransDetails.AcNo = lRefAcNo
                                objTransDetails.CrDr = TransactionNatureEnum.Credit
                                objTransDetails.TrnType = TransactionTypeEnum.Transfer
                                With objTransDetails
                                    .Particulars = "Locker Rent S.tax Voucher Against Trans# " & lServiceTaxTransNo & "  " & _
                                                    dueDate & " TO " & dueNewDate & "  " & objBankAccount.LockerAccount.LockerType & " - " & _
                                                    objBankAccount.LockerAccount.LockerNumber

                                End With

                                objTransDetails.VoucherType = VoucherTypesEnum.DebitVoucher
                                objTransDetails.TrnProcessType = TransProcessEnum.LockerSystemEntry
                                objTransDetails.Authorised = AuthorisedEnum.Authorised
                                objTransDetails.SystemGenerated = SystemGeneratedEnum.SystemGenerated
                                objTransDetails.Operator_Renamed = objTransDetails.Supervisor
                                objTransDetails.EntryNode = objTransDetails.AuthorisationNode
                                objTransDetails.ServiceTaxVoucherInfo = ""
                                If objTransDetails.TrnType = TransactionTypeEnum.CASH Then
                                    objTransDetails.ScrollID = 0
                                End If
                                ' As in the exact-payment branch, a failed tax voucher insert
                                ' makes the result False after the PL voucher was posted. The
                                ' success message below is still shown, because that branch was
                                ' chosen on the PL insert's result.
                                blnSuccess = objTransDetails.InsertUpdateRecord
                            End If

                            objFriTrans = New bFriTrans
                            objTransDetails.ServiceTaxVoucherInfo = ""
                            lServiceCharge = 0
                            ' The Auto_Renamed and Amount shown belong to the last voucher posted,
                            ' which is the tax voucher when one was posted.
                            DisplayEventMsg = String.Format(objTransDetails.GetBusinessMessage(BusinessResource.TransResource, "Trn0529"), objTransDetails.Auto_Renamed, objTransDetails.Amount)
                        Else
                            DisplayEventMsg = objTransDetails.GetBusinessMessage(BusinessResource.TransResource, "Trn0530") & objTransDetails.ErrorStr
                        End If
                        blnReturn = blnSuccess
                    Else
                        DisplayEventMsg = objTransDetails.GetBusinessMessage(BusinessResource.TransResource, "Trn0531") & objTransDetails.ErrorStr
                    End If
                ElseIf rent < lLockerProposAmt Then
                    objTransDetails.Auto_Renamed = Nothing
                    objTransDetails.AdviceFlag = Nothing
                    objTransDetails.CashierAuto = Nothing
                    objTransDetails.CashierOption = Nothing
                    objTransDetails.DepositNumber = Nothing
                    objTransDetails.ChequeAlpha = ""
                    objTransDetails.ChequeDate = DBNull.Value
                    objTransDetails.ChequeNumber = Nothing
                    objTransDetails.CorrectionAuthoriser = Nothing
                    objTransDetails.CorrectionInd = Nothing
                    objTransDetails.CorrectionNode = Nothing
                    objTransDetails.CorrectionOperator = Nothing
                    objTransDetails.LedgerNumber = Nothing
                    objTransDetails.LoanAdjIndicator = Nothing
                    objTransDetails.PrintedInPassBook = Nothing
                    objTransDetails.TokenID = 0
                    objTransDetails.ValueDate = DBNull.Value
                    objTransDetails.AcNo = lGLAccountNumber
                    If objTransDetails.CrDr = TransactionNatureEnum.CashCredit Then
                        objTransDetails.TrnType = TransactionTypeEnum.CASH
                    ElseIf objTransDetails.CrDr = TransactionNatureEnum.TransferCredit Then
                        objTransDetails.TrnType = TransactionTypeEnum.Transfer
                    End If

                    With objTransDetails
                        .Particulars = "Locker Rent GL Voucher Against Trans# " & lServiceTaxTransNo & "  " & _
                                       dueDate & " TO " & dueNewDate & "  " & objBankAccount.LockerAccount.LockerType & " - " & _
                                       objBankAccount.LockerAccount.LockerNumber

                    End With

                    objTransDetails.VoucherType = VoucherTypesEnum.DebitVoucher
                    objTransDetails.TrnProcessType = TransProcessEnum.LockerSystemEntry
                    objTransDetails.Authorised = AuthorisedEnum.Authorised
                    objTransDetails.SystemGenerated = SystemGeneratedEnum.SystemGenerated
                    objTransDetails.Operator_Renamed = objTransDetails.Supervisor
                    objTransDetails.EntryNode = objTransDetails.AuthorisationNode
                    objTransDetails.ServiceTaxVoucherInfo = ""
                    If objTransDetails.TrnType = TransactionTypeEnum.CASH Then
                        objTransDetails.ScrollID = 0
                    End If
                    ' This result gates the share vouchers, the tax voucher and the appropriation
                    ' save. When no current-year share exists, it is the method result.
                    blnSuccess = objTransDetails.InsertUpdateRecord
                    If blnSuccess AndAlso lLockerTrnCharge > 0 Then
                        objTransDetails.Auto_Renamed = Nothing
                        objTransDetails.AdviceFlag = Nothing
                        objTransDetails.CashierAuto = Nothing
                        objTransDetails.CashierOption = Nothing
                        objTransDetails.DepositNumber = Nothing
                        objTransDetails.ChequeAlpha = ""
                        objTransDetails.ChequeDate = DBNull.Value
                        objTransDetails.ChequeNumber = Nothing
                        objTransDetails.CorrectionAuthoriser = Nothing
                        objTransDetails.CorrectionInd = Nothing
                        objTransDetails.CorrectionNode = Nothing
                        objTransDetails.CorrectionOperator = Nothing
                        objTransDetails.LedgerNumber = Nothing
                        objTransDetails.LoanAdjIndicator = Nothing
                        objTransDetails.PrintedInPassBook = Nothing
                        objTransDetails.TokenID = 0
                        objTransDetails.ValueDate = DBNull.Value
                        objTransDetails.AcNo = lGLAccountNumber
                        objTransDetails.Amount = Math.Round(lLockerTrnCharge, 2)

                        objTransDetails.CrDr = TransactionNatureEnum.Credit
                        objTransDetails.TrnType = TransactionTypeEnum.Transfer
                        With objTransDetails
                            .Particulars = "Locker Rent GL Voucher Against Trans# " & lServiceTaxTransNo & "  " & _
                                           dueDate & " TO " & dueNewDate & "  " & objBankAccount.LockerAccount.LockerType & " - " & _
                                           objBankAccount.LockerAccount.LockerNumber

                        End With

                        objTransDetails.VoucherType = VoucherTypesEnum.DebitVoucher
                        objTransDetails.TrnProcessType = TransProcessEnum.LockerSystemEntry
                        objTransDetails.Authorised = AuthorisedEnum.Authorised
                        objTransDetails.SystemGenerated = SystemGeneratedEnum.SystemGenerated
                        objTransDetails.Operator_Renamed = objTransDetails.Supervisor
                        objTransDetails.EntryNode = objTransDetails.AuthorisationNode
                        objTransDetails.ServiceTaxVoucherInfo = ""
                        If objTransDetails.TrnType = TransactionTypeEnum.CASH Then
                            objTransDetails.ScrollID = 0
                        End If
                        ' As in the exact-payment branch, this GL share result is checked only at
                        ' the PL insert further down.
                        blnSuccess = objTransDetails.InsertUpdateRecord

                        objTransDetails.Auto_Renamed = Nothing
                        objTransDetails.AdviceFlag = Nothing
                        objTransDetails.CashierAuto = Nothing
                        objTransDetails.CashierOption = Nothing
                        objTransDetails.DepositNumber = Nothing
                        objTransDetails.ChequeAlpha = ""
                        objTransDetails.ChequeDate = DBNull.Value
                        objTransDetails.ChequeNumber = Nothing
                        objTransDetails.CorrectionAuthoriser = Nothing
                        objTransDetails.CorrectionInd = Nothing
                        objTransDetails.CorrectionNode = Nothing
                        objTransDetails.CorrectionOperator = Nothing
                        objTransDetails.LedgerNumber = Nothing
                        objTransDetails.LoanAdjIndicator = Nothing
                        objTransDetails.PrintedInPassBook = Nothing
                        objTransDetails.TokenID = 0
                        objTransDetails.ValueDate = DBNull.Value
                        objTransDetails.Amount = Math.Round(lLockerTrnCharge, 2)
                        objTransDetails.AcNo = lPLAccountNumber
                        objTransDetails.CrDr = TransactionNatureEnum.TransferCredit
                        objTransDetails.TrnType = TransactionTypeEnum.Transfer
                        With objTransDetails
                            .Particulars = "Locker Rent PL Voucher Against Trans# " & lServiceTaxTransNo & "  " & _
                                            dueDate & " TO " & dueNewDate & "  " & objBankAccount.LockerAccount.LockerType & " - " & _
                                            objBankAccount.LockerAccount.LockerNumber
                        End With
                        objTransDetails.VoucherType = VoucherTypesEnum.DebitVoucher
                        objTransDetails.TrnProcessType = TransProcessEnum.LockerSystemEntry
                        objTransDetails.Authorised = AuthorisedEnum.Authorised
                        objTransDetails.SystemGenerated = SystemGeneratedEnum.SystemGenerated
                        objTransDetails.Operator_Renamed = objTransDetails.Supervisor
                        objTransDetails.EntryNode = objTransDetails.AuthorisationNode
                        If objTransDetails.TrnType = TransactionTypeEnum.CASH Then
                            objTransDetails.ScrollID = 0
                        End If
                        ' Tax for the PL share voucher follows the same rule as the exact-payment
                        ' branch. It uses the reloaded branch parameter, keeps the earlier charge
                        ' under ELockerRent, and otherwise computes a new charge on the rounded
                        ' share held in Amount.
                        If objLockerBranchparam.GetRecord(objTransDetails.BranchCode, objBankAccount.LockerAccount.LockerType) Then
                            objLockServiceCharge = New bChargeCalc
                            objTaxPattern = New STaxPatterns
                            If objBankParam.BankNature = BankNatureEnum.ELockerRent Then
                                lServiceCharge = lServiceCharge
                            ElseIf objTaxPattern.GetRecord(objLockerBranchparam.ServicePatternNo) Then
                                lServiceCharge = objLockServiceCharge.GetServicetaxNew(Val(objLockerBranchparam.ServiceCode), Val(objLockerBranchparam.ServicePatternNo), _
                                                                                    lPLAccountNumber, objTransDetails.TrnDate, objTransDetails.Amount, _
                                                                                     strtaxvoucher, False, 0, False)
                            End If
                        End If

                        If blnRefAcCommExempted Then
                            objTransDetails.Amount = Math.Round(lLockerTrnCharge, 2) + Math.Round(lServiceCharge, 2)
                        Else
                            objTransDetails.Amount = Math.Round(lLockerTrnCharge, 2)
                        End If
                        If isServiceTxAcReq Then
                            objTransDetails.ServiceTaxVoucherInfo = CStr(lServiceCharge)
                        Else
                            objTransDetails.ServiceTaxVoucherInfo = strtaxvoucher
                        End If
                        ' The PL insert runs only if both GL vouchers before it succeeded.
                        If blnSuccess Then blnSuccess = objTransDetails.InsertUpdateRecord
                        If blnSuccess AndAlso lServiceCharge <> 0 And blnRefAcCommExempted Then
                            objTransDetails.Amount = Math.Round(lServiceCharge, 2)
                            objTransDetails.AcNo = lRefAcNo
                            objTransDetails.CrDr = TransactionNatureEnum.Credit
                            objTransDetails.TrnType = TransactionTypeEnum.Transfer
                            With objTransDetails
                                .Particulars = "Locker Rent S.tax Voucher Against Trans# " & lServiceTaxTransNo & "  " & _
                                                dueDate & " TO " & dueNewDate & "  " & objBankAccount.LockerAccount.LockerType & " - " & _
                                                objBankAccount.LockerAccount.LockerNumber
                            End With

                            objTransDetails.VoucherType = VoucherTypesEnum.DebitVoucher
                            objTransDetails.TrnProcessType = TransProcessEnum.LockerSystemEntry
                            objTransDetails.Authorised = AuthorisedEnum.Authorised
                            objTransDetails.SystemGenerated = SystemGeneratedEnum.SystemGenerated
                            objTransDetails.Operator_Renamed = objTransDetails.Supervisor
                            objTransDetails.EntryNode = objTransDetails.AuthorisationNode
                            objTransDetails.ServiceTaxVoucherInfo = ""
                            If objTransDetails.TrnType = TransactionTypeEnum.CASH Then
                                objTransDetails.ScrollID = 0
                            End If
                            ' A failed tax insert here makes the result False, yet the
                            ' appropriation save below still runs because it is not gated on
                            ' blnSuccess.
                            blnSuccess = objTransDetails.InsertUpdateRecord
                        End If
                        objTransDetails.ServiceTaxVoucherInfo = ""
                        lServiceCharge = 0
                        ' The appropriation is saved on the locker account only inside the share
                        ' branch, so when lLockerTrnCharge is 0 the account is not updated here.
                        ' Example: 3000 paid with a share of 240 stores 2760, dated the working
                        ' date. The account record is saved even when the amount condition fails.
                        ' Any error while saving is caught and does not change the result.
                        Try
                            If lLockerProposAmt <> 0 And (lLockerProposAmt - lLockerTrnCharge >= 0) Then
                                objBankAccount.LockerAccount.AppropriationAmount = Math.Round(lLockerProposAmt - lLockerTrnCharge, 2)
                                objBankAccount.LockerAccount.AppropriationDate = objBankParam.WorkingDate
                            End If
                            objBankAccount.LockerAccount.InsertUpdateRecord(DataUpdateEnum.Update)
                        Catch ex As Exception
                        End Try
                    End If
                    ' The appropriation save never affects the result, which is the outcome of the
                    ' last voucher insert attempted.
                    blnReturn = blnSuccess
                End If
            End If
            ' These references are released only on paths that reach this point. The early Return
            ' statements for the no-appropriation and GL-only cases leave them as they are.
            objLockerParam = Nothing
            objFriTrans = Nothing
            objLockServiceCharge = Nothing
            objTaxPattern = Nothing
            objLockerBranchparam = Nothing
            objTransDetails = Nothing
        Catch ex As Exception
            ' Any voucher inserted before the exception stays as InsertUpdateRecord left it,
            ' because nothing in this method reverses earlier postings.
            DisplayEventMsg = ex.Message
            blnReturn = False
        End Try
        ' Exceptions above are caught by the outer Catch, which sets the message and makes the
        ' method return False.
        Return blnReturn
    End Function

End Class
