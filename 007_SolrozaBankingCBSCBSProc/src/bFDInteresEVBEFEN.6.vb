' Posts a deposit's interest to the party account and the GL interest accounts, spreads
' non-cumulative interest over a list of member accounts by percentage, and prints the heading and
' totals lines of the interest report. PostForCummPartyApply and PostAggAcForApply read GL account
' numbers from objAcType and the deposit from objDeposit, and write each entry through a
' bDailyTransactions object and its InsertUpdateRecord. PostForCummPartyApply copies the scroll id
' and batch number from its first successful insert into vlngDailyScrollId and vlngTDBatchNumber
' when they are unset, and stamps them on later postings, so entries in one run share them.
' vnTotDistAmt carries out the amount actually distributed. PrintHeading and PrintTotals send
' fixed-width text through the PrintData event, using the counter mvarRecordCntr and the running
' sums vCurDepProduct, vCurIntDue, vCurIntProv and vCurIntOpen.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bFDInteresEVBEFEN
    Inherits BusinessCommon


    ' Local VB Error Handler


    Private Function PostForCummPartyApply(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, ByVal pIsTDSEntry As Short, Optional ByVal pIsForNonCum As Boolean = False, Optional ByVal pIsForLastInt As Boolean = False, Optional ByVal pCurAmtOverInt As Decimal = 0, Optional ByVal pCurTaxAmt As Decimal = 0, Optional ByVal pIsPayThroughECS As Boolean = False, Optional ByVal bECSClientRefno As Integer = 0) As Boolean
        ' Posts pCurAmt to the party account pAcNo, can mirror it on the interest payable GL
        ' account, and for a non-cumulative entry splits the amount over the member accounts from
        ' fGetMultipleIntAplAc, then debits the total actually credited. pIsTDSEntry = 1 makes the
        ' posting a tax debit, 0 allows the distribution, and -1 assigns no TrnType. Every posting
        ' reuses the same objTrans, so any field not reassigned before an insert keeps its value
        ' from the previous one.
        Dim objTrans As bDailyTransactions = New bDailyTransactions
        Dim pAcqName As String = ""

        Dim lTDSPayableAcc As Double
        Dim lIntPaidAcc, lIntPayableAcc, lAcNo As Double
        Dim lCurAmount As Decimal
        Dim lCurTotAmount As Decimal
        Dim aSplitAcNo() As Double
        Dim aSplitPCT() As Decimal
        Dim aSplitNarration() As String
        Dim aAcNoPCT As Object
        Dim vstrMultipleAcNo As String
        Dim aCount As Object
        Dim i As Object

        Try
            ' With the party effect off nothing is posted and the function returns its default
            ' False.
            If Not PartyEffect Then Exit Function

            objTrans = New bDailyTransactions

            ' The payable postings below are made only when lIntPayableAcc differs from lAcNo, the
            ' account type's own GL account.
            lTDSPayableAcc = objAcType.TDSPayableGLAccount
            lIntPaidAcc = objAcType.InterestPaidAccount
            lIntPayableAcc = objAcType.InterestPayableAccount
            lAcNo = objAcType.GLAccountNumber

            'Not Reversing /Posting in the aggr/member account
            If pCurAmt = 0 Then GoTo ExitForProc

            ' Reached only with a nonzero amount; a zero amount jumps out of the Try to
            ' ExitForProc, so objTrans is not cleared and vnTotDistAmt keeps its earlier value.
            With objTrans
                .CrDr = TransactionNatureEnum.Credit
                .DepositNumber = objDeposit.DepositNumber

                ' With pIsTDSEntry = -1 no TrnType is assigned here, so the new object keeps its
                ' default.
                If pIsTDSEntry <> -1 Then
                    If lIntPayableAcc <> lAcNo Then
                        .TrnType = TransactionEnum.InterestPayCreditedForMember
                    Else
                        .TrnType = TransactionEnum.InterestCreditedForMember
                    End If
                End If

                .AcNo = pAcNo
                .TrnDate = WorkingDate
                .Amount = pCurAmt
                .VoucherType = VoucherTypesEnum.InterestPayCreDisperseVoucher
                .VoucherTakenFrom = ModuleTypesEnum.ScrollModules
                .OperatorID = Operator_Renamed
                .Supervisor = Operator_Renamed
                .Authorised = 1
                .BranchCode = pBrCode
                ' A tax entry debits the party with pCurAmt as given; only the interest branch
                ' below changes the sign of a negative amount.
                If pIsTDSEntry = 1 Then
                    .Particulars = " Tax Payable - by party " & objDeposit.Acno & "/" & CStr(objDeposit.DepositNumber)
                    .CrDr = TransactionNatureEnum.Debit

                Else
                    .Particulars = " Interest Receive " & " Int.Rate = " & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & " from Int.Paid A/c " & lIntPaidAcc

                    ' A negative interest amount is a reversal, posted as a debit of its absolute
                    ' value: -250 becomes a debit of 250.
                    If pCurAmt < 0 Then
                        .CrDr = TransactionNatureEnum.Debit
                        .Amount = System.Math.Abs(pCurAmt)
                        .Particulars = "Reversal of Excess Interest = " & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & " from Int.Paid A/c " & lIntPaidAcc
                    End If
                End If


                .SystemGenerated = 1
                .DenominationFlag = 1
                .Authorised = 1
                .TrnProcessType = TransProcessEnum.InterestProcessing
                .ScrollID = vlngDailyScrollId
                ' Compared with Nothing, a numeric field tests for zero, so an unset batch number
                ' is not copied and the value produced by the insert is read back afterwards.
                If vlngTDBatchNumber <> Nothing Then
                    .TDBatchNumber = vlngTDBatchNumber
                End If

                ' pAcqName keeps the account name held after the first insert; the distribution
                ' loop uses it as fallback narration for adjustment rows.
                If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                    pAcqName = .Accounts.Name
                    ' The first successful posting fixes the scroll id and batch number for the
                    ' rest of the run.
                    If vlngDailyScrollId = 0 Then
                        vlngDailyScrollId = .ScrollID
                    End If

                    If vlngTDBatchNumber = Nothing Then
                        vlngTDBatchNumber = .TDBatchNumber
                    End If

                    ' During day-begin processing a non-tax entry is mirrored on the interest
                    ' payable account, reusing the amount and the Credit or Debit side set above;
                    ' no mirror is posted when the payable account is the GL account itself.
                    If pIsTDSEntry <> 1 Then
                        If vblnIsCalledFromDayBegin = True Then
                            If lIntPayableAcc <> lAcNo Then
                                .TrnType = TransactionEnum.InterestCreditedForMember
                                .AcNo = lIntPayableAcc
                                .ScrollID = vlngDailyScrollId
                                If vlngTDBatchNumber <> Nothing Then
                                    .TDBatchNumber = vlngTDBatchNumber
                                End If
                                ' DepositNumber stays 0 for later postings on this object until it
                                ' is set again.
                                .DepositNumber = 0
                                .TrnProcessType = TransProcessEnum.InterestProcessing
                            End If

                            If lIntPayableAcc <> lAcNo Then
                                If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                    PostForCummPartyApply = False
                                End If
                            End If
                        End If
                    End If
                Else
                    PostForCummPartyApply = False
                End If

ExitForPaying:

                ' The result is never set to True in this method, so this test passes on every
                ' path that reaches it, and the tax mirror depends only on pIsTDSEntry and the
                ' accounts.
                If Not PostForCummPartyApply Then
                    ' For a tax entry the payable GL account is debited with the same amount as
                    ' the party, typed as a TDS payable credit; a failed insert is ignored.
                    If pIsTDSEntry = 1 Then
                        If lIntPayableAcc <> lAcNo Then
                            .CrDr = TransactionNatureEnum.Debit
                            .DepositNumber = 0
                            .Particulars = " Tax Payable - by party " & objDeposit.Acno & "/" & CStr(objDeposit.DepositNumber)
                            .TrnType = TransactionEnum.TDSPayableCreditedEnum
                            .AcNo = lIntPayableAcc
                            .ScrollID = vlngDailyScrollId
                            If vlngTDBatchNumber <> Nothing Then
                                .TDBatchNumber = vlngTDBatchNumber
                            End If
                            .TrnProcessType = TransProcessEnum.InterestProcessing
                            If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            End If
                        End If
                    End If
                End If

                ' Distribution runs only for a positive, non-tax, non-cumulative amount; every
                ' other case falls through and sets vnTotDistAmt to the still-zero total.
                If pCurAmt > 0 Then

                    If pIsTDSEntry = 0 Then

                        If pIsForNonCum = True Then

                            ' A nonzero tax below the amount is netted off first, so 1000 with tax
                            ' 100 leaves 900; a tax equal to or above the amount is not deducted.
                            If pCurTaxAmt <> Nothing And pCurTaxAmt < pCurAmt Then

                                pCurAmt = pCurAmt - pCurTaxAmt
                            End If

                            ' ECS payment skips distribution; with lCurTotAmount still zero no
                            ' debit is posted and vnTotDistAmt ends as 0.
                            If pIsPayThroughECS = True Then

                                GoTo ExitForNonCumm
                            End If

                            vstrMultipleAcNo = fGetMultipleIntAplAc(pAcNo)
                            ' With no member list the jump passes the final assignment, so
                            ' vnTotDistAmt keeps the value it had before this call.
                            If vstrMultipleAcNo = "" Then
                                GoTo ExitForMember
                            End If

                            ' This early value is replaced after the loop by the total actually
                            ' posted.
                            vnTotDistAmt = pCurAmt

                            ' Records are separated by "|" and fields by "^"; field 0 is the
                            ' account number, field 1 the percentage and field 9 the narration.
                            ' The trailing "|" leaves one empty element after Split, so the loop
                            ' stops at UBound - 1. For example, "101^50^...|102^50^..." becomes
                            ' three elements, of which two are used. A record with fewer than ten
                            ' fields throws, and the error is rethrown through LANVOVEXError.
                            vstrMultipleAcNo = vstrMultipleAcNo & "|"
                            aAcNoPCT = Split(vstrMultipleAcNo, "|")

                            ReDim aSplitAcNo(UBound(aAcNoPCT) - 1)
                            ReDim aSplitPCT(UBound(aAcNoPCT) - 1)
                            ReDim aSplitNarration(UBound(aAcNoPCT) - 1)
                            Dim aTemp
                            For aCount = 0 To UBound(aAcNoPCT) - 1
                                aTemp = Split(aAcNoPCT(aCount), "^")

                                aSplitAcNo(aCount) = aTemp(0)
                                aSplitPCT(aCount) = aTemp(1)
                                aSplitNarration(aCount) = aTemp(9)
                            Next aCount

                            ' From here aAcNoPCT is reused as the text buffer that lists each
                            ' credited account and its percentage.
                            aAcNoPCT = ""
                            ' The over-interest amount is added after any tax deduction, so the
                            ' percentages apply to net interest plus pCurAmtOverInt.
                            pCurAmt = pCurAmt + pCurAmtOverInt

                            ' Closed or missing accounts and the deposit's own account are skipped
                            ' without passing on their share, so the total credited can fall below
                            ' pCurAmt, as it also does when the percentages add up to less than
                            ' 100.
                            For i = 0 To UBound(aSplitAcNo)
                                If .Accounts.GetRecord(aSplitAcNo(i), Nothing, 0, 0, True, True) Then
                                    If .Accounts.Status = AccountStatusEnum.AccountClosed Then
                                        GoTo NextAccount
                                    End If
                                Else
                                    GoTo NextAccount
                                End If

                                If aSplitAcNo(i) = objDeposit.Acno Then
                                    GoTo NextAccount
                                End If

                                ' Each share is a plain percentage with no rounding: 1000 at 50
                                ' gives 500, and 1000 at 33.33 gives 333.3.
                                lCurAmount = (pCurAmt * aSplitPCT(i)) / 100

                                ' DepositNumber is not set in this loop, so each credit carries
                                ' the value left by the earlier postings: 0 after a day-begin
                                ' mirror, the deposit number otherwise or after an adjustment row.
                                .CrDr = TransactionNatureEnum.Credit
                                .AcNo = aSplitAcNo(i)
                                .TrnType = TransactionEnum.InterestCreditedForMember
                                .TrnDate = WorkingDate
                                .Amount = lCurAmount

                                .VoucherType = VoucherTypesEnum.InterestPayCreDisperseVoucher
                                .VoucherTakenFrom = ModuleTypesEnum.ScrollModules
                                .OperatorID = Operator_Renamed
                                .Supervisor = Operator_Renamed
                                .Authorised = 1
                                .BranchCode = pBrCode
                                .Particulars = "Interest from " & objDeposit.Acno & "/" & CStr(objDeposit.DepositNumber) & " FD Rt." & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & "  PCT :" & aSplitPCT(i) & " %  :" & objDeposit.ReceiptNumber

                                .SystemGenerated = 1
                                .DenominationFlag = 1
                                .Authorised = 1

                                .TrnProcessType = TransProcessEnum.InterestProcessing
                                .ScrollID = vlngDailyScrollId
                                If vlngTDBatchNumber <> Nothing Then
                                    .TDBatchNumber = vlngTDBatchNumber
                                End If

                                'This is a fix to closing adjustment of subsidiary
                                If .Accounts.BaseType = 1 AndAlso .Accounts.GLPL.AccountNature = 8 Then
                                    ' For a BaseType 1 account under a GL whose AccountNature is
                                    ' 8, the credit goes to the party account pAcNo as an interest
                                    ' payable adjustment, narrated with record field 9, or with
                                    ' pAcqName when that field is blank; the share still counts
                                    ' toward the total.
                                    .AcNo = pAcNo
                                    .DepositNumber = objDeposit.DepositNumber
                                    .TrnType = TransactionEnum.InterestPayable_Interest_Adjustment

                                    If Trim(aSplitNarration(i)) = "" Then
                                        .Particulars = pAcqName
                                    Else
                                        .Particulars = Trim(aSplitNarration(i))
                                    End If
                                End If

                                ' BaseType 5 switches only this credit to the contra voucher type;
                                ' the next iteration and the closing debit set the disperse
                                ' voucher type again.
                                If .Accounts.BaseType = 5 Then
                                    .VoucherType = VoucherTypesEnum.InterestPayableContraVoucher

                                End If

                                ' Only shares whose insert succeeds are added to the total and to
                                ' the narration list, giving text like "101=50 / 102=50 / ".
                                If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                    lCurTotAmount = lCurTotAmount + lCurAmount
                                    aAcNoPCT = aAcNoPCT & aSplitAcNo(i) & "=" & aSplitPCT(i) & " / "
                                End If

                                .TrnType = TransactionEnum.InterestCreditedForMember

NextAccount:
                            Next

ExitForNonCumm:
                            ' The closing debit matches the credits actually posted: lCurTotAmount
                            ' is debited to the interest payable account, or to pAcNo when the
                            ' payable account is the GL account itself.
                            .VoucherType = VoucherTypesEnum.InterestPayCreDisperseVoucher
                            If lCurTotAmount > 0 Then
                                If lIntPayableAcc <> lAcNo Then
                                    .AcNo = lIntPayableAcc
                                Else
                                    .AcNo = pAcNo
                                End If
                                .Amount = lCurTotAmount
                                .CrDr = TransactionNatureEnum.Debit
                                .Particulars = objDeposit.Acno & "- Interest distributed on " & objDeposit.DepositAmount & " from Int.Paid A/c " & lIntPaidAcc
                                .TrnProcessType = TransProcessEnum.InterestProcessing

                                If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                End If

                                ' When a separate payable account exists, pAcNo is also debited
                                ' with the same total and narrated with the account list. Account,
                                ' deposit and type are set again because the loop may have changed
                                ' them, and failed inserts on both debits are ignored.
                                If lIntPayableAcc <> 0 And lIntPayableAcc <> lAcNo Then
                                    .AcNo = pAcNo
                                    .DepositNumber = objDeposit.DepositNumber
                                    .TrnDate = WorkingDate
                                    .VoucherTakenFrom = ModuleTypesEnum.ScrollModules
                                    .OperatorID = Operator_Renamed
                                    .Supervisor = Operator_Renamed
                                    .BranchCode = pBrCode
                                    .SystemGenerated = 1
                                    .DenominationFlag = 1
                                    .Authorised = 1
                                    .TrnProcessType = TransProcessEnum.InterestProcessing
                                    .ScrollID = vlngDailyScrollId
                                    If vlngTDBatchNumber <> Nothing Then
                                        .TDBatchNumber = vlngTDBatchNumber
                                    End If
                                    .Amount = lCurTotAmount
                                    .CrDr = TransactionNatureEnum.Debit
                                    .Particulars = objDeposit.Acno & "- Interest distributed into" & aAcNoPCT
                                    .TrnType = TransactionEnum.InterestPayCreditedForMember
                                    .TrnProcessType = TransProcessEnum.InterestProcessing
                                    If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                    End If

                                End If

                            End If

                        End If
                    End If
                End If
                ' Every path inside the With reaches this line except the empty-list jump, so
                ' vnTotDistAmt holds the total credited to members, or 0 when nothing was
                ' distributed.
                vnTotDistAmt = lCurTotAmount
            End With
ExitForMember:

            objTrans = Nothing
        Catch ex As Exception
            ' Any failure, including a member record with too few fields, is wrapped with the
            ' method and module names and rethrown.
            Throw LANVOVEXError(ex, "PostForCummPartyApply", g_modName)
        End Try
ExitForProc:
    End Function

    Private Function PostAggAcForApply(ByVal pCurAmt As Decimal, ByVal pBrCode As Integer) As Boolean
        ' Debits the interest paid GL account with pCurAmt when the party effect is on and the
        ' amount is nonzero. A negative amount is passed on unchanged, not turned into its
        ' absolute value. The shared scroll id is stamped but the batch number is not, the insert
        ' result is ignored, and the function returns its default False.
        Dim objTrans As bDailyTransactions

        Try
            objTrans = New bDailyTransactions
            If PartyEffect Then
                objTrans = New bDailyTransactions
                Dim lTDSPayableAcc, lIntPaidAcc, lIntPayableAcc, lAcNo As Double
                lTDSPayableAcc = objAcType.TDSPayableGLAccount
                lIntPaidAcc = objAcType.InterestPaidAccount
                lIntPayableAcc = objAcType.InterestPayableAccount
                lAcNo = objAcType.GLAccountNumber

                'Not Reversing /Posting in the aggr/member account
                If pCurAmt <> 0 Then


                    With objTrans
                        .CrDr = TransactionNatureEnum.Debit
                        .TrnType = TransactionEnum.InterestCreditedForMember
                        .AcNo = lIntPaidAcc
                        .DepositNumber = objDeposit.DepositNumber
                        .TrnDate = WorkingDate
                        .Amount = pCurAmt
                        .VoucherType = VoucherTypesEnum.InterestPayCreDisperseVoucher
                        .VoucherTakenFrom = ModuleTypesEnum.ScrollModules
                        .OperatorID = Operator_Renamed
                        .Supervisor = Operator_Renamed
                        .Authorised = 1
                        .BranchCode = pBrCode
                        .Particulars = " Interest Receive "

                        .SystemGenerated = 1
                        .DenominationFlag = 1
                        .ScrollID = vlngDailyScrollId
                        .TrnProcessType = TransProcessEnum.InterestProcessing
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                    End With
                End If
            End If

            objTrans = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostAggAcForApply", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Writes the report heading through PrintData: the working date from FetchWorkingDate(9999)
    ''' and the current time, then two rows of column captions between dashed rules.
    ''' </summary>
    Private Function PrintHeading() As Boolean

        Try
            ' The leading spaces push the date and time toward the right end of the dashed rule.
            RaiseEvent PrintData("                                                                                Date :" & FetchWorkingDate(9999) & " Time : " & VB6.Format(Now(), "HH:MM:SS"))

            RaiseEvent PrintData("------------------------------------------------------------------------------------------------------------------------------------------")

            RaiseEvent PrintData("          Name                Rec.No.   DNo I-Ind Dep.Date         Dep.Amt.    Due Interest  Int. Provison    Open Interest   Maturity Amt")

            RaiseEvent PrintData("                                        Frq  Days Prod Date        Prod.Amt                                   TDS Amt.           Mat. Date")

            RaiseEvent PrintData("------------------------------------------------------------------------------------------------------------------------------------------")

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PrintHeading", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Builds one fixed-width totals line and raises it through PrintData. The record count is
    ''' right-aligned in six characters, blank padding fills the text columns, and the product, due,
    ''' provision and open interest totals follow. Each total field is overwritten with its
    ''' formatted text as a side effect.
    ''' </summary>
    Private Function PrintTotals()

        Dim S1
        S1 = ""
        'Printing of Totals

        Try

            ' A null or zero counter is reset to 0 and printed as three blanks in place of a
            ' number.
            If IsDBNull(mvarRecordCntr) Or mvarRecordCntr = Nothing Then
                mvarRecordCntr = 0
                S1 = Space(3)
            Else
                mvarRecordCntr = mvarRecordCntr
                ' A count of 42 formats to "42" and gets four leading spaces to fill six
                ' characters, then a separator space.
                mvarRecordCntr = VB6.Format(mvarRecordCntr, "######")
                S1 = S1 & Space(6 - Len(CStr(mvarRecordCntr))) & mvarRecordCntr & " "
            End If
            S1 = S1 & Space(26) & " "
            S1 = S1 & Space(10) & " "
            S1 = S1 & "  "
            S1 = S1 & "    "
            S1 = S1 & "          "
            ' The field now holds its formatted text, so 1234.5 becomes "1234.50", seven
            ' characters, and the next line pads it with ten spaces to fill 17.
            vCurDepProduct = VB6.Format(vCurDepProduct, "##############.00")
            ' Each amount is right-aligned in a fixed column: 17 wide for the product, 15 for the
            ' others. Text longer than the column gives Space a negative count, which raises an
            ' error that is rethrown through LANVOVEXError.
            S1 = S1 & Space(17 - Len(VB6.Format(vCurDepProduct, "##############.00"))) & VB6.Format(vCurDepProduct, "##############.00") & " "

            ' Due interest is also stored back as text, so 250 becomes "250.00" and gets nine
            ' leading spaces in its 15-character column.
            vCurIntDue = VB6.Format(vCurIntDue, "##############.00")
            S1 = S1 & Space(15 - Len(VB6.Format(vCurIntDue, "##############.00"))) & VB6.Format(vCurIntDue, "##############.00") & " "

            vCurIntProv = VB6.Format(vCurIntProv, "##############.00")
            S1 = S1 & Space(15 - Len(VB6.Format(vCurIntProv, "##############.00"))) & VB6.Format(vCurIntProv, "##############.00") & " "

            vCurIntOpen = VB6.Format(vCurIntOpen, "##############.00")
            S1 = S1 & Space(15 - Len(VB6.Format(vCurIntOpen, "##############.00"))) & VB6.Format(vCurIntOpen, "##############.00") & " "
            ' The line ends with the open interest column; no TDS or maturity total is added.
            RaiseEvent PrintData(S1)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PrintTotals", g_modName)
        End Try

    End Function

End Class
