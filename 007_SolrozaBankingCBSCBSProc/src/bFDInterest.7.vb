' Posts a term deposit's interest or tax as a chain of transfer vouchers, all built on one reused
' daily-transaction object. The first leg goes on the deposit account, optional legs go on the
' interest-payable GL, and non-cumulative payouts are either split among the party accounts from
' fGetMultipleIntAplAc or credited once to an ECS GL. The scroll ID and TD batch number come from
' the first successful posting and are held in variables outside the method, so later legs and
' later calls join the same scroll and batch. objDailyTrn keeps every property between
' InsertUpdateRecord calls, so each leg overwrites only what changes, and voucher type and
' remittance details are reset before the final aggregate debit. objDeposit and objAcType are read
' throughout and must already be loaded; errors are wrapped by LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Microsoft.VisualBasic.Compatibility


Partial Public Class bFDInterest
	Inherits BusinessCommon

#Region " Post for cumm interest "


''' <summary>
''' pCurAmt is the interest, negative for a reversal of excess interest, or the tax when pIsTDSEntry
''' is 1. pCurTaxAmt and pCurAmtOverInt are used only in the non-cumulative payout, and
''' mRecoverableint is set ByRef when tax leaves nothing to distribute. Nothing is posted when
''' PartyEffect is not True or pCurAmt is zero.
''' </summary>
Private Function PostForCummPartyApply(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, ByVal pIsTDSEntry As Short, Optional ByVal pIsForNonCum As Boolean = False, Optional ByVal pIsForLastInt As Boolean = False, Optional ByVal pCurAmtOverInt As Decimal = Nothing, Optional ByVal pCurTaxAmt As Decimal = Nothing, Optional ByVal pIsPayThroughECS As Boolean = False, Optional ByVal bECSClientRefno As Integer = Nothing, Optional ByRef mRecoverableint As Double = Nothing, Optional ByVal mIsLienAc As Boolean = False) As Boolean
    Dim objAc As dAccounts
	Dim lTDSAc As Double
	Dim lIntPaidAcNo As Double
	Dim lIntPayableAcno As Double
	Dim lHOIntPayAccount As Double
	Dim lChargesRecAc As Double
	Dim lBaseType As Byte
	Dim lProductCode As Byte
	Dim lGLHead As String
	Dim lNature As Byte '-- TYPE OF AC
    Dim objDailyTrn As bDailyTransactions
	Dim vntRst As Object
	Dim vntArrTemp As Object
	' Object-typed loop index for the party arrays. It is never assigned in the ECS branch, where
	' the OrElse test on arrFavouring being Nothing keeps it from being used as an index.
	Dim mCount As Object
    Dim objUTrans As uDailyTransactions
    Dim vsName As String = ""
    Dim vsnNature As String = ""
    Dim IsSuccess As Boolean
    ' Sum of the shares whose insert succeeded, so the aggregate debit matches the credits
    ' actually posted rather than the requested amount; rounding and skipped parties can make the
    ' two differ.
    Dim TotalAmount As Decimal
    ' Parallel arrays with one slot per party record (account, share percent, field 5 of the
    ' record, favouring name); they are filled only in the party-split branch.
    Dim arrAcno() As Double, dblIntApplyPct() As Single, arrRvdAC() As String, arrFavouring() As String
    Dim arrParty As String
    Dim vsSplit As Object
    
    Try
        ' When party posting is off, the method leaves before any voucher is built.
        If Not PartyEffect = True Then
            Exit Try
        End If
        objDailyTrn = New bDailyTransactions
        '-- GET GL A/C
        lTDSAc = objAcType.TDSPayableGLAccount
        lIntPaidAcNo = objAcType.InterestPaidAccount
        lIntPayableAcno = objAcType.InterestPayableAccount
        lHOIntPayAccount = objAcType.GLAccountNumber
        lChargesRecAc = objAcType.ChargesReceivableAcno


        '** FOR CUMMULATIVE INVESTEMENT **'
        If pCurAmt <> 0 Then

            '-- CREDIT A/C
            With objDailyTrn
                ' The first leg defaults to a credit on pAcNo; the TDS and negative-amount cases
                ' below turn it into a debit.
                .CrDr = TransactionNatureEnum.Credit
                .DepositNumber = objDeposit.DepositNumber

                '--Txn for Non.Cumm.Investment only
                If pIsTDSEntry = 1 And gBaseType(pAcNo) <> 6 Then
                    .DepositNumber = 0
                    .TrnType = 21
                ElseIf lIntPayableAcno <> lHOIntPayAccount Then
                    .TrnType = 26
                Else
                    .TrnType = 21
                End If

                .AcNo = pAcNo
                .TrnDate = WorkingDate

                .Amount = pCurAmt
                .VoucherType = VoucherTypesEnum.TransferVoucher
                .VoucherTakenFrom = ModuleTypesEnum.DepositModule
                .OperatorID = Operator_Renamed
                .Supervisor = Operator_Renamed
                .Authorised = 1
                .BranchCode = pBrCode
                ' The tax is debited to the account. Negative interest is debited at its absolute
                ' value, e.g. -120.50 posts a debit of 120.50 headed as a reversal.
                If pIsTDSEntry = 1 Then
                    .Particulars = " Tax Payable - by party " & objDeposit.Acno & "/" & objDeposit.DepositNumber
                    .CrDr = TransactionNatureEnum.Debit
                Else
                    .Particulars = " Interest Receive  Int.Rate = " & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & " from Int.Paid A/c " & lIntPaidAcNo
                    If pCurAmt < 0 Then
                        .CrDr = TransactionNatureEnum.Debit
                        .Amount = System.Math.Abs(pCurAmt)
                        .Particulars = "Reversal of Excess Interest = " & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & " from Int.Paid A/c " & lIntPaidAcNo
                    End If
                End If
                .SystemGenerated = 1
                .DenominationFlag = 1
                .Authorised = 1
                .TrnProcessType = TransProcessEnum.WaitingForCashAuthorisation
                .ScrollID = vlngDailyScrollId
                .EntryNode = mvarNodeid
                .AuthorisationNode = mvarNodeid
                ' The account name from the first successful leg is kept as remitter name and
                ' default favouring name for later remittance legs.
                If .InsertUpdateRecord = True Then
                    vsName = .Accounts.Name

                    '-- IF IT'S RUNNING AT END OF DAY UPDATE SCROLL ID .. IF NEWLY TRANSACTION STARTED AT DAY BEGIN
                    '-- THEN INSERT ONLY FIRST TRANSACTION IE. CLOSING OF PERTICULAR A/C

                    If vlngDailyScrollId = 0 Then
                        vlngDailyScrollId = .ScrollID
                    End If

                    If vlngTDBatchNumber = 0 Then
                        vlngTDBatchNumber = .TDBatchNumber
                    End If
                    ' In a day-begin run a non-TDS leg is mirrored on the separate payable GL.
                    ' Amount, direction and particulars stay as set for the first leg; only
                    ' account, type, scroll and deposit number change. On success control jumps to
                    ' CreditParty and skips the TDS block.
                    If pIsTDSEntry <> 1 Then
                        If vblnIsCalledFromDayBegin = True Then
                            '-- FOR DEBIT IN PARTY A/C
                            If lIntPayableAcno <> lHOIntPayAccount Then
                                .TrnType = 21
                                .AcNo = lIntPayableAcno
                                .ScrollID = vlngDailyScrollId
                                .DepositNumber = 0
                                .TrnProcessType = TransProcessEnum.WaitingForCashAuthorisation
                                If lIntPayableAcno <> lHOIntPayAccount Then
                                    .EntryNode = mvarNodeid
                                    .AuthorisationNode = mvarNodeid
                                    If .InsertUpdateRecord = True Then
                                        GoTo CreditParty
                                    Else
                                        IsSuccess = False
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' A failed first leg still falls through to the TDS and CreditParty steps
                    ' below.
                    IsSuccess = False
                End If

            End With

            If IsSuccess Then
                GoTo CreditParty
            End If

            ' For a TDS entry the payable GL takes a type-3 debit of the same tax, except when
            ' bank nature is 11 and the account's base type is not 6, where the empty branch posts
            ' nothing more.
            If pIsTDSEntry = 1 Then '--tds entry
                If GetBankNature = 11 And gBaseType(pAcNo) <> 6 Then
                Else
                    If lIntPayableAcno <> lHOIntPayAccount Then
                        With objDailyTrn
                            .CrDr = TransactionNatureEnum.Debit
                            .DepositNumber = 0
                            .Particulars = " Tax Payable - by party " & objDeposit.Acno & "/" & objDeposit.DepositNumber
                            .TrnType = 3
                            .AcNo = lIntPayableAcno
                            .ScrollID = vlngDailyScrollId
                            .TrnProcessType = TransProcessEnum.WaitingForCashAuthorisation
                            .EntryNode = mvarNodeid
                            .AuthorisationNode = mvarNodeid
                            If .InsertUpdateRecord = True Then
                            Else
                                '-- ERROR
                            End If
                        End With
                    End If
                End If
            End If

' Reached by falling through or from the day-begin mirror leg.
CreditParty:
            ' A reversal ends here: only the debit of the excess was posted, with no distribution.
            If pCurAmt < 0 Then
                Exit Try
            End If

            ' Distribution runs only for interest entries and, inside, only when pIsForNonCum is
            ' True; otherwise TotalAmount stays 0 and vnTotDistAmt is set to 0 below.
            If pIsTDSEntry <> 1 Then
                Dim pPostCurAmt As Decimal


                If pIsForNonCum = True Then
                    '-- FOR NON-CUMMULATIVE
                    If pCurTaxAmt <> 0 Then
                        ' Tax comes off before any split, e.g. interest 1,000.00 less tax 100.00
                        ' leaves 900.00 to distribute.
                        pCurAmt = pCurAmt - pCurTaxAmt
                    End If

                    ' In the ECS case the whole net amount goes to the ECS deposit GL taken from
                    ' the INR currency record, and no split is made. Nothing is posted if that
                    ' record or account cannot be read, if the account is closed, or if the tax
                    ' leaves no net amount.
                    If pIsPayThroughECS = True Then
                        Dim objCurrency As bCurrency
                        Dim dblECSDepoGLAc As Double
                        Dim RstBalance As Object
                        objCurrency = New bCurrency
                        ' The INR currency record supplies the ECS deposit GL, which must also
                        ' load through the shared object's Accounts.
                        If objCurrency.GetRecord("INR") = True Then
                            dblECSDepoGLAc = objCurrency.ECSDepositGLAc
                            If objDailyTrn.Accounts.GetRecord(dblECSDepoGLAc, RstBalance) = True Then
                                ' The over-interest is added only when the account is open and the
                                ' total is positive, e.g. net 900.00 plus 50.00 gives one credit
                                ' of 950.00; otherwise nothing is posted and TotalAmount stays 0.
                                If objDailyTrn.Accounts.Status <> AccountStatusEnum.AccountClosed AndAlso pCurAmt + pCurAmtOverInt > 0 Then
                                    pCurAmt = pCurAmt + pCurAmtOverInt
                                    pPostCurAmt = CDec(pCurAmt)
                                    With objDailyTrn
                                        .CrDr = TransactionNatureEnum.Credit
                                        .AcNo = dblECSDepoGLAc
                                        .TrnType = 21
                                        .TrnDate = WorkingDate
                                        .Amount = CDec(pPostCurAmt)
                                        .VoucherType = VoucherTypesEnum.TransferVoucher
                                        .VoucherTakenFrom = ModuleTypesEnum.DepositModule
                                        .OperatorID = Operator_Renamed
                                        .Supervisor = Operator_Renamed
                                        .Authorised = 1
                                        .BranchCode = pBrCode
                                        .Particulars = objDeposit.Acno & "/" & objDeposit.DepositNumber & " - Interest from " & objDeposit.Acno & "/" & objDeposit.DepositNumber & " FD Rt." & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & " through ECS "
                                        .SystemGenerated = 1
                                        .DenominationFlag = 1
                                        .Authorised = 1
                                        .TrnProcessType = TransProcessEnum.WaitingForCashAuthorisation
                                        .ScrollID = vlngDailyScrollId
                                        ' A controlling GL of Liability or MiscLiability nature is
                                        ' issued as an instrument: Liability gives a bankers
                                        ' cheque (BC), MiscLiability a demand draft (DD) with the
                                        ' constituent bank code. RemitDetails is created only when
                                        ' missing and then stays on objDailyTrn.
                                        If .Accounts.BaseType = GLTypesEnum.Controlling AndAlso (.Accounts.GLPL.AccountNature = AccountNatureEnum.Liability Or .Accounts.GLPL.AccountNature = AccountNatureEnum.MiscLiability) Then
                                            If .RemitDetails Is Nothing Then
                                                .RemitDetails = New bTrnRemitDetails
                                            End If
                                            If .Accounts.GLPL.AccountNature = AccountNatureEnum.Liability Then
                                                .VoucherType = VoucherTypesEnum.BankersCheque
                                                .RemitDetails.SUBTRCODE = "BC"
                                            Else
                                                .VoucherType = VoucherTypesEnum.DemandDraft
                                                .RemitDetails.SUBTRCODE = "DD"
                                                .RemitDetails.RemConstituentBankCode = GetConstBankCode(.AcNo)
                                            End If
                                            .RemitDetails.RemmiterName = vsName
                                            ' arrFavouring is never filled in this branch, so the
                                            ' favouring name falls back to the name taken from the
                                            ' first leg.
                                            If arrFavouring Is Nothing OrElse Trim(arrFavouring(mCount)) = "" Then
                                                .RemitDetails.Favouring = vsName
                                            Else
                                                .RemitDetails.Favouring = Trim(arrFavouring(mCount))
                                            End If
                                            .RemitDetails.BCRemarks = objDeposit.Acno & "/" & objDeposit.DepositNumber
                                            ' Remarks hold the deposit reference and, when
                                            ' ProvisionDueDate is a date, the applied-up-to date
                                            ' in dd-MM-yyyy.
                                            If IsDate(objDeposit.ProvisionDueDate) Then .RemitDetails.BCRemarks = .RemitDetails.BCRemarks & ".Interest Applied Upto " & VB6.Format(objDeposit.ProvisionDueDate, "dd-MM-yyyy")
                                            .RemitDetails.AuthoriseSign1 = Operator_Renamed
                                            .RemitDetails.AuthoriseSign2 = Operator_Renamed
                                            .RemitDetails.Commission = 0
                                        End If
                                        If .Accounts.BaseType = GLTypesEnum.Recovery Then
                                            .VoucherType = VoucherTypesEnum.BalanceSheet
                                        End If
                                        .EntryNode = mvarNodeid
                                        .AuthorisationNode = mvarNodeid
                                        If .InsertUpdateRecord = True Then
                                            ' ECS is recorded as a single 100 percent share in the
                                            ' distribution note used by the later type-26 leg.
                                            TotalAmount = TotalAmount + pPostCurAmt
                                            vntRst = vntRst & dblECSDepoGLAc & "=" & 100 & " / "
                                            ' The result of GenerateFDIntthroughECS is not
                                            ' checked; the credit already inserted stands either
                                            ' way.
                                            If GenerateFDIntthroughECS(bECSClientRefno, objDeposit.Acno, pBrCode, .Amount, objDeposit.DepositNumber) Then
                                            End If
                                        End If
                                    End With
                                End If
                            End If
                        End If
                    Else
                        ' Lien accounts whose account type has IsNPAExempted 1 get no
                        ' distribution. Exit Try also skips the vnTotDistAmt update and the
                        ' release of objDailyTrn at the end.
                        If mIsLienAc AndAlso objAcType.IsNPAExempted = 1 Then
                            Exit Try
                        End If
                        ' The party list is a "|"-separated string of "^"-separated records; an
                        ' empty string means no parties and nothing is posted.
                        arrParty = fGetMultipleIntAplAc(pAcNo)
                        If arrParty = "" Then
                            Exit Try
                        End If
                        ' vnTotDistAmt holds the net amount before over-interest until the split
                        ' finishes, when it is overwritten with TotalAmount.
                        vnTotDistAmt = pCurAmt
                        ' The extra "|" makes Split return one trailing empty element, which the
                        ' UBound - 1 sizes leave out: "A^..|B^.." becomes three elements, UBound
                        ' 2, so the arrays run 0 to 1.
                        arrParty = arrParty & "|"
                        vntArrTemp = Split(arrParty, "|")
                        ReDim arrAcno(UBound(vntArrTemp) - 1)
                        ReDim dblIntApplyPct(UBound(vntArrTemp) - 1)
                        ReDim arrFavouring(UBound(vntArrTemp) - 1)
                        ReDim arrRvdAC(UBound(vntArrTemp) - 1)

                        For mCount = 0 To UBound(vntArrTemp) - 1
                            ' Each record needs at least ten "^" fields (0 account, 1 percent, 5
                            ' into arrRvdAC, 9 favouring name). A shorter record raises an index
                            ' error, which the Catch wraps.
                            vsSplit = Split(vntArrTemp(mCount), "^")
                            arrAcno(mCount) = vsSplit(0)
                            dblIntApplyPct(mCount) = vsSplit(1)
                            arrFavouring(mCount) = vsSplit(9)
                            arrRvdAC(mCount) = vsSplit(5)
                        Next

                        ' The over-interest is added once, before any share is worked out.
                        pCurAmt = pCurAmt + pCurAmtOverInt

                        ' The distribution note starts empty for this call.
                        vntRst = ""
                        For mCount = 0 To UBound(arrAcno)
                            ' The deposit's own account is never credited a share; its percent is
                            ' simply not posted.
                            If arrAcno(mCount) = objDeposit.Acno Then
                            Else
                                objAc = New dAccounts
                                ' A party is skipped with no posting if its details cannot be
                                ' read, its product code is 9, or its base type is 6 with GL head
                                ' 9; its share is then missing from TotalAmount.
                                If Not objAc.GetAcDetailsForFDInt(arrAcno(mCount), lBaseType, lProductCode, lGLHead, lNature, vsnNature) Then GoTo NextItm
                                '-- Here contra posting ,irrespective of whether gl head is customer raised or sys generated
                                If lProductCode = 9 Then GoTo NextItm

                                If lBaseType = 6 Then
                                    ' lGLHead is a String, compared to 9 by implicit conversion
                                    ' under Option Strict Off.
                                    If lGLHead = 9 Then
                                        GoTo NextItm
                                    End If
                                End If

                                ' When tax exceeds interest plus over-interest, the shortfall is
                                ' debited once to the charges-receivable GL and the loop stops:
                                ' interest 100.00 with tax 150.00 gives -50.00, a debit of 50.00
                                ' and mRecoverableint 50. At exactly zero the debit is 0. This
                                ' check is reached only at the first party that passes the skips.
                                If pCurAmt <= 0 Then
                                    With objDailyTrn
                                        .CrDr = TransactionNatureEnum.Debit
                                        .AcNo = lChargesRecAc
                                        .TrnType = 21
                                        .TrnDate = WorkingDate
                                        .Amount = System.Math.Abs(pCurAmt)
                                        .VoucherType = VoucherTypesEnum.TransferVoucher
                                        .VoucherTakenFrom = ModuleTypesEnum.DepositModule
                                        .OperatorID = Operator_Renamed
                                        .Supervisor = Operator_Renamed
                                        .Authorised = 1
                                        .BranchCode = pBrCode
                                        .Particulars = "TDS Amount to be recover from " & objDeposit.Acno & "/" & objDeposit.DepositNumber & " FD Rt." & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & " %  :" & objDeposit.ReceiptNumber
                                        .SystemGenerated = 1
                                        .DenominationFlag = 1
                                        .Authorised = 1
                                        .TrnProcessType = TransProcessEnum.WaitingForCashAuthorisation
                                        .ScrollID = vlngDailyScrollId
                                        .EntryNode = mvarNodeid
                                        .AuthorisationNode = mvarNodeid
                                        If .InsertUpdateRecord = True Then
                                            ' mRecoverableint is returned to the caller only if
                                            ' this insert succeeds.
                                            mRecoverableint = Math.Abs(pCurAmt)
                                        Else
                                            '-- ERROR
                                        End If
                                    End With
                                    Exit For
                                Else
                                    ' Each share is rounded to two decimals from the same total,
                                    ' e.g. 1,000.00 at 33.33, 33.33 and 33.34 gives 333.30, 333.30
                                    ' and 333.40. Percentages are not checked to sum to 100.
                                    pPostCurAmt = Math.Round(pCurAmt * CDec(dblIntApplyPct(mCount)) / 100, 2)

                                    '-- pass credit
                                    With objDailyTrn
                                        .CrDr = TransactionNatureEnum.Credit
                                        .AcNo = arrAcno(mCount)
                                        .TrnType = 21
                                        .TrnDate = WorkingDate
                                        .Amount = CDec(pPostCurAmt)
                                        .VoucherType = VoucherTypesEnum.TransferVoucher
                                        .VoucherTakenFrom = ModuleTypesEnum.DepositModule
                                        .OperatorID = Operator_Renamed
                                        .Supervisor = Operator_Renamed
                                        .Authorised = 1
                                        .BranchCode = pBrCode
                                        ' Bank nature 20 puts the deposit's name at the end of the
                                        ' particulars; other natures put the receipt number.
                                        If GetBankNature = 20 Then
                                            .Particulars = "Interest from " & objDeposit.Acno & "/" & objDeposit.DepositNumber & " FD Rt." & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & "  PCT :" & dblIntApplyPct(mCount) & " %  :" & objDeposit.AcName
                                        Else
                                            .Particulars = "Interest from " & objDeposit.Acno & "/" & objDeposit.DepositNumber & " FD Rt." & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & "  PCT :" & dblIntApplyPct(mCount) & " %  :" & objDeposit.ReceiptNumber
                                        End If

                                        ' Appending "" turns a missing BankShortName key (Nothing)
                                        ' into an empty string before ToUpper. For this configured
                                        ' bank the particulars become alpha code, the last six
                                        ' characters of the deposit account read as a number, and
                                        ' the deposit number.
                                        If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "JAIHIND" Then
                                            .Particulars = objAcType.AlphaCode & "-" & Val(Microsoft.VisualBasic.Right(objDeposit.Acno, 6)) & "/" & objDeposit.DepositNumber & " Int."
                                        End If
                                        .SystemGenerated = 1
                                        .DenominationFlag = 1
                                        .Authorised = 1
                                        .TrnProcessType = TransProcessEnum.WaitingForCashAuthorisation
                                        .ScrollID = vlngDailyScrollId
                                        .EntryNode = mvarNodeid
                                        .AuthorisationNode = mvarNodeid
                                        ' Same instrument rule as the ECS leg, but decided from
                                        ' the base type and nature returned by
                                        ' GetAcDetailsForFDInt rather than the loaded account.
                                        If lBaseType = GLTypesEnum.Controlling AndAlso (lNature = AccountNatureEnum.Liability Or lNature = AccountNatureEnum.MiscLiability) Then
                                            If .RemitDetails Is Nothing Then
                                                .RemitDetails = New bTrnRemitDetails
                                            End If
                                            If lNature = AccountNatureEnum.Liability Then
                                                .VoucherType = VoucherTypesEnum.BankersCheque
                                                .RemitDetails.SUBTRCODE = "BC"
                                            Else
                                                .VoucherType = VoucherTypesEnum.DemandDraft
                                                .RemitDetails.SUBTRCODE = "DD"
                                                .RemitDetails.RemConstituentBankCode = GetConstBankCode(.AcNo)
                                            End If
                                            .RemitDetails.RemmiterName = vsName
                                            ' The party's own favouring name wins; a blank one
                                            ' falls back to the name from the first leg.
                                            If Trim(arrFavouring(mCount)) = "" Then
                                                .RemitDetails.Favouring = vsName
                                            Else
                                                .RemitDetails.Favouring = Trim(arrFavouring(mCount))
                                            End If
                                            .RemitDetails.BCRemarks = objDeposit.Acno & "/" & objDeposit.DepositNumber
                                            If IsDate(objDeposit.ProvisionDueDate) Then .RemitDetails.BCRemarks = .RemitDetails.BCRemarks & ".Interest Applied Upto " & VB6.Format(objDeposit.ProvisionDueDate, "dd-MM-yyyy")
                                            .RemitDetails.AuthoriseSign1 = Operator_Renamed
                                            .RemitDetails.AuthoriseSign2 = Operator_Renamed
                                            .RemitDetails.Commission = 0
                                        End If
                                        ' Credits to recovery-type accounts go as BalanceSheet
                                        ' vouchers.
                                        If lBaseType = GLTypesEnum.Recovery Then
                                            .VoucherType = VoucherTypesEnum.BalanceSheet
                                            ' For this configured bank the recovery credit is
                                            ' inserted unauthorised, waiting for back-office
                                            ' authorisation, and then passed at once through
                                            ' uDailyTransactions so the loan repayment is split;
                                            ' FillLoanInfoCommon runs first with the account-type
                                            ' settings.
                                            If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "RCBL" Then
                                                .Accounts.GetRecordAll(.AcNo)
                                                FillLoanInfoCommon(.Accounts.AccountType.GenerateInt7RecPayVch, objDailyTrn.Accounts, .Amount, WorkingDate, .Accounts.AccountType.ODIntOnDeposit)

                                                .Authorised = 0
                                                .TrnProcessType = TransProcessEnum.WaitingForBackOfficeAuthorisation
                                                .EntryNode = mvarNodeid
                                                .AuthorisationNode = mvarNodeid
                                                If .InsertUpdateRecord = True Then
                                                    '-- For General interest scheme
                                                    TotalAmount = TotalAmount + pPostCurAmt
                                                    vntRst = vntRst & arrAcno(mCount) & "=" & dblIntApplyPct(mCount) & " / "
                                                    '** FOR RECOVERY , WE MUST GENERATE FIRSTLY PAYMENT VOUCHER FROM THE ACCT
                                                    If objUTrans Is Nothing Then objUTrans = New uDailyTransactions
                                                    With objUTrans
                                                        .Supervisor = objDailyTrn.Supervisor
                                                        .AuthorisationNode = objDailyTrn.AuthorisationNode
                                                        .AuthorisationTime = Now
                                                        .ModuleCode = objDailyTrn.ModuleCode
                                                        .PassTrnMessages = ""
                                                        ' The loan breakup fields come from vsCharges3,
                                                        ' vsInterest3, vsPenal3 and vsPrincipal3 as they
                                                        ' stand after FillLoanInfoCommon.
                                                        .LoanRecCharges = vsCharges3
                                                        .LoanRecInterest = vsInterest3
                                                        .LoanRecPenal = vsPenal3
                                                        .LoanRecPrinciple = vsPrincipal3
                                                    End With
                                                    ' The repayment is split into its components only
                                                    ' when the account type's ODIntOnDeposit is 1.
                                                    If objDailyTrn.Accounts.AccountType.ODIntOnDeposit = 1 Then
                                                        objUTrans.LoanRepayWithBreakup = True
                                                    Else
                                                        objUTrans.LoanRepayWithBreakup = False
                                                    End If
                                                    ' Passes the just-inserted transaction, identified
                                                    ' by branch and TrnAuto, under back-office
                                                    ' authorisation; its result is not checked.
                                                    objUTrans.PassTrn(objDailyTrn.BranchCode, objDailyTrn.TrnAuto, AuthoIDEnum.BackOffice)
                                                End If
                                            Else
                                                ' For other banks the recovery credit is posted
                                                ' authorised, like any other party.
                                                If .InsertUpdateRecord = True Then
                                                    '-- For General interest scheme
                                                    TotalAmount = TotalAmount + pPostCurAmt
                                                    vntRst = vntRst & arrAcno(mCount) & "=" & dblIntApplyPct(mCount) & " / "
                                                End If
                                            End If
                                        Else
                                            ' For base type 6 with nature "R" the voucher becomes
                                            ' Interest with DepositNumber 1; that DepositNumber
                                            ' stays on the shared object for later legs unless
                                            ' reset.
                                            If lBaseType = 6 AndAlso vsnNature.ToUpper = "R" Then '-- for customer increase 1 record in fd table
                                                .VoucherType = VoucherTypesEnum.Interest
                                                .DepositNumber = 1
                                            End If
                                            .EntryNode = mvarNodeid
                                            .AuthorisationNode = mvarNodeid
                                            If .InsertUpdateRecord = True Then
                                                '-- For General interest scheme
                                                TotalAmount = TotalAmount + pPostCurAmt
                                                vntRst = vntRst & arrAcno(mCount) & "=" & dblIntApplyPct(mCount) & " / "
                                            End If
                                        End If
                                    End With
                                End If
                            End If
NextItm:
                        Next
                    End If
                    '--- CREDIT IN PARTY A/C
                    objDailyTrn.VoucherType = VoucherTypesEnum.TransferVoucher

                    ' The aggregate debit is made only when something was credited. A separate
                    ' payable GL takes it; when payable and HO GL match, the deposit account is
                    ' debited with its deposit number.
                    If TotalAmount > 0 Then
                        If lIntPayableAcno <> lHOIntPayAccount Then
                            objDailyTrn.AcNo = lIntPayableAcno
                        Else
                            objDailyTrn.AcNo = pAcNo
                            objDailyTrn.DepositNumber = objDeposit.DepositNumber
                        End If
                        objDailyTrn.Amount = TotalAmount
                        objDailyTrn.CrDr = TransactionNatureEnum.Debit
                        objDailyTrn.TrnType = 21
                        objDailyTrn.Authorised = 1
                        ' Clears instrument details so the aggregate debit is not issued as a
                        ' remittance.
                        objDailyTrn.RemitDetails = Nothing
                        objDailyTrn.Particulars = objDeposit.Acno & "- Interest distributed on " & objDeposit.DepositAmount & " from Int.Paid A/c " & lIntPaidAcNo

                        objDailyTrn.TrnProcessType = TransProcessEnum.WaitingForCashAuthorisation
                        objDailyTrn.EntryNode = mvarNodeid
                        objDailyTrn.AuthorisationNode = mvarNodeid

                        If objDailyTrn.InsertUpdateRecord = True Then

                        Else
                            '-- ERROR
                        End If

                        '*** SUPERVISION ENTRY IS NEEDED BCOZ FD POSTINING WILL BE PASSED ON DAY END ***
                        '***OTHERWISE WE WILL POST FROM 'FD' RATHER THAN CONTRA VOUCHER ****
                        ' are creating supervision voucher for party a/c , contra voucher if no interest paid to credit
                        ' if not then both supervision vchs must create
                        If lIntPayableAcno <> 0 And lIntPayableAcno <> lHOIntPayAccount Then
                            objDailyTrn.AcNo = pAcNo
                            objDailyTrn.DepositNumber = objDeposit.DepositNumber
                            objDailyTrn.TrnDate = WorkingDate
                            objDailyTrn.VoucherTakenFrom = ModuleTypesEnum.DepositModule
                            objDailyTrn.OperatorID = Operator_Renamed
                            objDailyTrn.Supervisor = Operator_Renamed
                            objDailyTrn.BranchCode = pBrCode
                            objDailyTrn.SystemGenerated = 1
                            objDailyTrn.DenominationFlag = 1
                            objDailyTrn.Authorised = 1
                            objDailyTrn.TrnProcessType = TransProcessEnum.WaitingForCashAuthorisation
                            objDailyTrn.ScrollID = vlngDailyScrollId
                            objDailyTrn.Amount = TotalAmount
                            objDailyTrn.CrDr = TransactionNatureEnum.Debit
                            objDailyTrn.Particulars = objDeposit.Acno & "- Interest distributed into" & vntRst
                            objDailyTrn.TrnType = 26
                            objDailyTrn.TrnProcessType = TransProcessEnum.WaitingForCashAuthorisation
                            objDailyTrn.EntryNode = mvarNodeid
                            objDailyTrn.AuthorisationNode = mvarNodeid

                            If objDailyTrn.InsertUpdateRecord = True Then
                                '-- POSTED.
                            Else
                                '-- ERROR
                            End If
                        End If
                    End If
                End If
                ' Replaces vnTotDistAmt with what was actually credited: 0 when only a recovery
                ' debit was made or nothing was posted.
                vnTotDistAmt = TotalAmount
            End If

            ' Releases the shared posting object; the early Exit Try paths skip this line.
            objDailyTrn = Nothing

        End If

    Catch ex As Exception
        ' Any error, including a malformed party record, is rethrown wrapped with the method name
        ' and g_modName; postings inserted before the error are not undone here.
        Throw LANVOVEXError(ex, "PostForCummPartyApply", g_modName)
    Finally
        objAc = Nothing
    End Try
    PostForCummPartyApply = IsSuccess
End Function


#End Region


End Class
