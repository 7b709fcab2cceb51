' Posts and reverses loan interest for accounts whose debit interest indicator is 2 and whose
' account type has GenerateInt7RecPayVch switched on. GenerateInterestRecPayVoucherFORAB takes one
' repayment transaction and spreads its amount over reversed, debit, silent (interest 7) and penal
' interest, in that fixed order. It posts each share and then writes the reduced balances back to
' the account and loan records. GenLoanRepayForReverseReceivableInterest is a batch pass that
' moves silent interest out of the receivable GL for loans more than 90 days past due. It also
' sets IntRevers = 1 on base-type-5 loans, and the first method passes that flag to every voucher
' it generates.
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class BusinessCommon

    ''' <summary>
    ''' pobjDaily is late bound, so its members are resolved at run time. The function returns True
    ''' only when it reaches the end; every earlier GoTo ExitHandler, including a zero amount,
    ''' leaves the default False.
    ''' </summary>
    Public Function GenerateInterestRecPayVoucherFORAB(ByRef pobjDaily As Object, ByVal dtWorkingDate As Date, ByVal intOprId As Integer) As Boolean
        Dim objInt As New bIntApply
        Dim objAcType As bAccountType
        Dim objAc As bAccountMaster
        Dim objLnDetails As bLoanDetails
        Dim decTrnAmount As Decimal
        ' Account numbers are held as Double here and are taken from the account type's GL
        ' settings.
        Dim PayDRAC As Double, ReceiveIntAC As Double, ReceiveDray As Double
        Dim DRInt As Decimal, DRInt7 As Decimal, DRPenal As Decimal, DRRevInt As Decimal
        Dim drTDS As Decimal
        Dim mfblnCBuy As Boolean
        Dim decLoanVchAmt As Decimal
        Try
            ' VchAmount is the part of the transaction not yet allocated, and each interest bucket
            ' below takes its share from it.
            Dim VchAmount As Decimal = pobjDaily.Amount
            Dim strCurrency As String
            If VchAmount = 0 Then GoTo ExitHandler
            objAc = New bAccountMaster
            objAcType = New bAccountType
            strCurrency = gAcCurrency(pobjDaily.AcNo)
            If objAcType.GetRecord(pobjDaily.AcType, strCurrency) Then
                PayDRAC = objAcType.InterestReceivableGLAcno
                ReceiveIntAC = objAcType.InterestReceivedAccount
                ReceiveDray = objAcType.PenalInterestAccount
            Else
                GenerateInterestRecPayVoucherFORAB = False
                GoTo ExitHandler
            End If
            ' mfblnCBuy is set for a credit whose currency amount differs from its amount, or when
            ' the branch taken from the first four characters of the account number differs from
            ' the transaction branch. For example, an account starting "0012" posted at branch 15
            ' gives Val = 12, which is not 15, so the flag is True. It is passed to each voucher
            ' and forces bytCRDR to 3.
            If (pobjDaily.crdr = 1 And pobjDaily.CurrencyAmount <> pobjDaily.Amount) OrElse Val(Left(pobjDaily.acno, 4)) <> pobjDaily.BranchCode Then
                mfblnCBuy = True
            Else
                mfblnCBuy = False
            End If
            objAc.blnNotReqLimitAndFlexi = True
            If objAc.GetRecord(pobjDaily.AcNo, False) = False Then
                GenerateInterestRecPayVoucherFORAB = False
                GoTo ExitHandler
            End If
            objLnDetails = New bLoanDetails
            ' The loan record is loaded here only so that IntRevers can be read for the vouchers,
            ' and the result of GetRecord is not checked.
            objLnDetails.GetRecord(pobjDaily.AcNo)
            If objAc.InterestIndDr = 2 Then
                If objAcType.GenerateInt7RecPayVch <> 0 Then
                    Dim objLoanInt As New bLoanIntCal
                    ' Bank nature 14 uses the BMA variant, which also needs the type code and
                    ' currency.
                    If GetBankNature() = 14 Then
                        objLoanInt.CalculatePenalInterestForBMA(objAc.Acno, True, dtWorkingDate, 0, objAcType.Code, strCurrency)
                    Else
                        objLoanInt.CalculatePenalInterestForAB(objAc.Acno, True, dtWorkingDate, 0)
                    End If
                    decTrnAmount = VchAmount
                    'Make Essentail check
                    If VchAmount <> 0 And pobjDaily.LoanRecRevInt <> 0 Then
                        If VchAmount > Math.Abs(pobjDaily.LoanRecRevInt) Then
                            DRRevInt = Math.Abs(pobjDaily.LoanRecRevInt)
                            VchAmount = VchAmount - DRRevInt
                        Else
                            DRRevInt = VchAmount
                            VchAmount = 0
                        End If
                        '.................Save Voucher for Reverse
                        subGenVoucherFORAB(pobjDaily, 0, 0, objAcType.InterestReceivedAccount, DRRevInt, 6, intOprId, objAcType.BaseType, IIf(objLnDetails.IntRevers = 1, True, False), strCurrency, mfblnCBuy, False)
                    End If
                    ' For any base type other than 4, the debit, silent and penal balances come
                    ' from the transaction and overwrite the values loaded for the account. For
                    ' base type 4 the stored account balances are used.
                    If objAcType.BaseType <> 4 Then
                        objAc.DrInterest = pobjDaily.LoanRecInterest
                    End If
                    If VchAmount <> 0 And objAc.DrInterest <> 0 Then
                        If VchAmount > Math.Abs(objAc.DrInterest) Then
                            DRInt = Math.Abs(objAc.DrInterest)
                            VchAmount = VchAmount - DRInt
                        Else
                            DRInt = VchAmount
                            VchAmount = 0
                        End If
                        ' The stored debit interest is updated with the transaction's
                        ' LoanRecInterest, not with the allocated DRInt.
                        objAc.UpdateDRInterest(objAc.Acno, pobjDaily.LoanRecInterest)
                    End If
                    ' Debit interest gets no subGenVoucherFORAB voucher. It is applied through
                    ' bIntApply, limited to this one account by giving the same branch and account
                    ' as both range ends, and it uses the full objAc.DrInterest amount.
                    With objInt
                        .txtFromBr = gBranchCode(objAc.Acno)
                        .txtToBr = gBranchCode(objAc.Acno)
                        .txtFromAcNo = objAc.Acno
                        .txtToAcNo = objAc.Acno
                        .ApplyDate = dtWorkingDate
                        .OperatorID = intOprId
                        .ConsiderRange = True
                        .ChkApplyDrInt = 1
                        .blnApplyAtTimeTrn = True
                        .decDrIntAmount = objAc.DrInterest
                        .dblTDBatchNumber = pobjDaily.TDBatchNumber
                        .dblscrollId = pobjDaily.ScrollID
                        If mfblnCBuy Then
                            .bytCRDR = 3
                        Else
                            .bytCRDR = pobjDaily.CrDr
                        End If
                        .EntryNode = pobjDaily.EntryNode
                        .mvarBasetype = gBaseType(objAc.Acno)
                        .mVarWorkingDate = dtWorkingDate
                        .blnIntAppyFromTrans = True
                        .mTransCode = pobjDaily.branchcode
                        .fBrAcTypeWise(Me(objAc.Acno), Me(objAc.Acno), "", False, Date.MinValue, Date.MinValue)
                    End With
                    ' Must run after the interest application above, because this overwrites
                    ' InterestInd7 before the silent-interest share is taken.
                    If objAcType.BaseType <> 4 Then
                        objAc.InterestInd7 = pobjDaily.LoanDueSilentInterest
                    End If
                    If VchAmount <> 0 And objAc.InterestInd7 <> 0 Then
                        If VchAmount > Math.Abs(objAc.InterestInd7) Then
                            DRInt7 = Math.Abs(objAc.InterestInd7)
                            VchAmount = VchAmount - DRInt7
                        Else
                            DRInt7 = VchAmount
                            VchAmount = 0
                        End If
                        'pobjDaily Changes for Receive Silent Interset For Interest IND 7
                        '.................Save Voucher for Interest Recive
                        subGenVoucherFORAB(pobjDaily, 0, objAcType.InterestReceivableGLAcno, 0, DRInt7, 1, intOprId, objAcType.BaseType, IIf(objLnDetails.IntRevers = 1, True, False), strCurrency, mfblnCBuy, False)
                    End If
                    If objAcType.BaseType <> 4 Then
                        objAc.PenalInterest = pobjDaily.LoanRecPenal
                    End If
                    If VchAmount <> 0 And objAc.PenalInterest <> 0 Then
                        If VchAmount > Math.Abs(objAc.PenalInterest) Then
                            DRPenal = Math.Abs(objAc.PenalInterest)
                            VchAmount = VchAmount - DRPenal
                        Else
                            DRPenal = VchAmount
                            VchAmount = 0
                        End If
                        subGenVoucherFORAB(pobjDaily, 0, 0, objAcType.PenalInterestAccount, DRPenal, 2, intOprId, objAcType.BaseType, IIf(objLnDetails.IntRevers = 1, True, False), strCurrency, mfblnCBuy, False)
                    End If
                    ' The in-memory balances are reduced only after all shares are known.
                    ' UpdateAcInterest then receives all four shares in a single call, and any
                    ' share that found no balance or amount stays 0.
                    objAc.PenalInterest = objAc.PenalInterest - DRPenal
                    objAc.InterestInd7 = objAc.InterestInd7 - DRInt7
                    objAc.UpdateAcInterest(objAc.Acno, DRPenal, DRInt7, DRInt, DRRevInt)
                    ' For base type 5 the loan record is read again so that the counters below
                    ' start from the stored values.
                    If objAcType.BaseType = 5 Then
                        objLnDetails = New bLoanDetails
                        If objLnDetails.GetRecord(objAc.Acno) Then
                            ' DueSilentInterest is reduced by the transaction's silent amount and
                            ' never goes below zero. For example, a stored 100 less 150 becomes 0.
                            If (objLnDetails.DueSilentInterest - pobjDaily.LoanDueSilentInterest) >= 0 Then
                                objLnDetails.DueSilentInterest = objLnDetails.DueSilentInterest - pobjDaily.LoanDueSilentInterest
                            Else
                                objLnDetails.DueSilentInterest = 0
                            End If
                            ' DueInterest grows by both the debit and silent shares, while
                            ' RecInterest grows by the silent share only.
                            objLnDetails.DueInterest = objLnDetails.DueInterest + DRInt7 + DRInt
                            objLnDetails.RecInterest = objLnDetails.RecInterest + DRInt7
                            objLnDetails.DuePenal = objLnDetails.DuePenal + pobjDaily.LoanRecPenal
                            If (objLnDetails.DueSilentPenal - decLoanVchAmt) >= 0 Then
                                objLnDetails.DueSilentPenal = objLnDetails.DueSilentPenal - decLoanVchAmt
                            Else
                                objLnDetails.DueSilentPenal = 0
                            End If
                            objLnDetails.DueCharges = objLnDetails.DueCharges + drTDS
                            objLnDetails.InsertUpdateRecord(2)
                        End If
                    End If
                End If
            End If
            GenerateInterestRecPayVoucherFORAB = True
ExitHandler:
            Exit Function
        Catch ex As Exception
            ' Any error is wrapped and rethrown, and the Finally block still releases the objects.
            Throw LANVOVEXError(ex, "GenerateInterestRecPayVoucherFORAB", "BusinesCommon")
        Finally
            objAc = Nothing
            objAcType = Nothing
            objLnDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs once over all loans listed for interest reversal. It uses the working date to decide
    ''' which loans are more than 90 days past the date returned for them.
    ''' </summary>
    Public Function GenLoanRepayForReverseReceivableInterest(ByVal dtWorkingdate As Date) As Boolean
        Dim objDLnDetails As dLoanDetails
        Dim intNoOfDays As Integer
        Dim PayDRAC As Double, ReceiveIntAC As Double
        Dim dtDueDate As Date
        Dim dtBtList As DataTable
        Dim i As Integer
        Dim objAc As bAccounts
        Dim objAcType As bAccountType
        Dim objLoanInt As bLoanIntCal
        Dim objDaily As bDailyTransactions
        Dim objLnDetails As bLoanDetails

        Try
            objDLnDetails = New Solroza.Banking.CBS.CBSData.dLoanDetails
            ' The list must contain an "Acno" column, because each row is read by that name.
            dtBtList = objDLnDetails.GetListForIntReversal
            For i = 0 To dtBtList.Rows.Count - 1
                dtDueDate = objDLnDetails.GetLoanRepayForReverseReceivableInterest(dtBtList.Rows(i).Item("Acno"))
                ' This exit ends the whole batch, not just the current row.
                If IsDBNull(dtDueDate) Then GoTo ExitHandler
                intNoOfDays = DateDiff(DateInterval.Day, dtDueDate, dtWorkingdate)
                ' Only a gap of more than 90 days qualifies. For example, a due date 91 days
                ' before the working date is processed, but one 90 days before is skipped.
                If intNoOfDays > 90 Then
                    objAc = New bAccounts
                    objAcType = New bAccountType
                    ' A failed account or account-type lookup stops the whole batch with False
                    ' instead of skipping the row.
                    If objAc.GetRecord(dtBtList.Rows(i).Item("Acno"), Nothing, 0, 0, True, True) = False Then
                        GenLoanRepayForReverseReceivableInterest = False
                        GoTo ExitHandler
                    End If
                    If objAcType.GetRecord(objAc.AcType, objAc.CurrencyCode) Then
                        PayDRAC = objAcType.InterestReceivableGLAcno
                        ReceiveIntAC = objAcType.InterestReceivedAccount
                    Else
                        GenLoanRepayForReverseReceivableInterest = False
                        GoTo ExitHandler
                    End If
                    ' These are the same two conditions that GenerateInterestRecPayVoucherFORAB
                    ' checks before it does any work.
                    If objAc.AccountMaster.InterestIndDr <> 2 Then Continue For
                    If objAcType.GenerateInt7RecPayVch = 0 Then Continue For
                    objLoanInt = New bLoanIntCal
                    ' The silent balance is reversed with three entries of equal amount. For
                    ' example, InterestInd7 = 250 credits the loan account 250, debits the
                    ' interest received account 250 and credits the receivable GL 250.
                    If objAc.AccountMaster.InterestInd7 <> 0 Then
                        objDaily = New bDailyTransactions
                        With objDaily
                            .AcNo = dtBtList.Rows(i).Item("acno")
                            .CrDr = TransactionNatureEnum.Credit
                            .TrnType = 26
                            .Amount = objAc.AccountMaster.InterestInd7
                            .Particulars = ""
                            .VoucherType = VoucherTypesEnum.SystemVoucher
                            .BranchCode = objAc.BranchCode
                            .VoucherTakenFrom = ModuleTypesEnum.TransferVoucherForLoanDueSilentInt
                            .SystemGenerated = 1
                        End With
                        ' Each entry is saved on its own, and a new bDailyTransactions is created
                        ' for the next one so that the saved object is not changed.
                        sSaveDailyTrn(objDaily)
                        objDaily = New bDailyTransactions
                        With objDaily
                            .AcNo = ReceiveIntAC
                            .CrDr = TransactionNatureEnum.Debit
                            ' Transaction type 21 is used for both GL legs, while the loan-account
                            ' leg uses 26.
                            .TrnType = 21
                            .Amount = objAc.AccountMaster.InterestInd7
                            .Particulars = ""
                            .VoucherType = VoucherTypesEnum.SystemVoucher
                            .BranchCode = objAc.BranchCode
                            .VoucherTakenFrom = ModuleTypesEnum.TransferVoucherForLoanDueSilentInt
                            .SystemGenerated = 1
                        End With
                        sSaveDailyTrn(objDaily)
                        objDaily = New bDailyTransactions
                        With objDaily
                            .AcNo = PayDRAC
                            .CrDr = TransactionNatureEnum.Credit
                            .TrnType = 21
                            .Amount = objAc.AccountMaster.InterestInd7
                            .Particulars = ""
                            .VoucherType = VoucherTypesEnum.SystemVoucher
                            .BranchCode = objAc.BranchCode
                            .VoucherTakenFrom = ModuleTypesEnum.TransferVoucherForLoanDueSilentInt
                            .SystemGenerated = 1
                        End With
                        sSaveDailyTrn(objDaily)
                    End If
                    ' IntRevers = 1 is written only for base-type-5 loans.
                    ' GenerateInterestRecPayVoucherFORAB later reads it as the reversal flag for
                    ' its vouchers.
                    If objAcType.BaseType = 5 Then
                        objLnDetails = New bLoanDetails
                        If objLnDetails.GetRecord(objAc.AcNo) Then
                            objLnDetails.IntRevers = 1
                            objLnDetails.InsertUpdateRecord(2)
                        End If
                    End If
                End If
            Next
ExitHandler:
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanRepayForReverseReceivableInterest", "")
        Finally
            objDLnDetails = Nothing
        End Try

    End Function

End Class
