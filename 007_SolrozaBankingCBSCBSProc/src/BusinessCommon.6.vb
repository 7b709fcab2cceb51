' Splits an amount received on an account, taken from the late-bound pobjDaily transaction, across
' the account's outstanding components in a fixed order: unrecovered charges, insurance, DBMS, BC
' issue and BC link charges, penal on charges, penal interest, accrued interest, due interest, due
' penal and finally NPA interest. Each component takes what it can from a running remainder, and
' most of them post a voucher through subGenVoucher against general-ledger numbers read from the
' account type. When a bTrnSpl record exists for the transaction, its pipe-delimited
' MOFParticulars supply the split amounts in place of the account-master balances. The account
' master is then reloaded, its balances are reduced and it is saved. For loan accounts, the loan
' details and the LoanRec fields on pobjDaily are also adjusted, and a rebate pair of rows may be
' posted.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Partial Public Class BusinessCommon

    ''' <summary>
    ''' pobjDaily is typed Object, so every member access on it is resolved at run time and a
    ''' missing member raises an error there. dtWorkingDate is used only by
    ''' ApplyDebitInterestTillDate, and intOprId is stamped on every posting. The result is False
    ''' when the account type or the account cannot be loaded, and the early exits leave the Boolean
    ''' at its default False.
    ''' </summary>
    Public Function GenerateInterestRecPayVoucherQUANOVAN(ByRef pobjDaily As Object, ByVal dtWorkingDate As Date, ByVal intOprId As Integer) As Boolean
        ' These three objects are released in the Finally block whatever path the method takes.
        Dim objAccMaster As bAccountMaster
        Dim objAcType As bAccountType
        Dim objLoanDets As bLoanDetails
        Try
            ' Running remainder of the received amount. Each component below subtracts its share,
            ' and every block tests it for non-zero, so once it reaches 0 the later components are
            ' skipped.
            Dim lngInterestReceivable As Decimal

            '21-12-2012 - do not apply transaction if amount is zero.
            lngInterestReceivable = CDec(pobjDaily.Amount)
            ' A zero amount has nothing to distribute, so no voucher is posted and no balance is
            ' touched.
            If lngInterestReceivable = 0 Then Exit Function

            'We do not apply interest for next day if the flow is received because of interest receivable for next day rather thenn for that day.
            '28-02-2011 - Interest receivable in case balance is zero or maturity voucher
            If pobjDaily.vouchertype = EnumClass.VoucherTypesEnum.IntRecFromSBMstVch Then
                ' Appending "" turns a missing BankShortName key into an empty string, so ToUpper
                ' cannot fail on Nothing. The exit happens only when the voucher type matches and
                ' the configured name equals this literal.
                If (System.Configuration.ConfigurationManager.AppSettings.Item("BankShortName") & "").ToUpper() = "MIDETIA" Then
                    Exit Function
                End If
            End If

            ' General-ledger numbers are held as Double. A value of 0 counts as not configured,
            ' and every voucher call below first checks that the accounts it uses are greater than
            ' 0.
            Dim InterestReceivableAcno As Double
            Dim ChargesReceivableAcno As Double
            Dim ChargeReceivedAccount As Double
            Dim ChargesPayableAcno As Double
            Dim InsChgReceivableAcno As Double
            Dim InsChgPaybleAcno As Double
            Dim InterestReceivedAccount As Double
            Dim InterestPayableAcno As Double
            ' Passed as the last argument of subGenVoucher only for the penal, accrued-interest,
            ' due-interest and due-penal postings. Every other posting passes 0.
            Dim IsODIntChargedOnDeposit As Byte
            Dim NPAAccount As Double
            Dim NPAPayableAccount As Double
            Dim PenalInterestPayableAcno As Double
            Dim PenalInterestReceivableAcno As Double
            Dim PenalInterestAccount As Double
            Dim objSPLDets As bTrnSpl
            ' True when a bTrnSpl split record was found for this transaction. In that case most
            ' components take their amount from the matching Master variable instead of the
            ' account-master balance.
            Dim blnAYFLoadFromMaster As Boolean
            Dim lngInsuranceCharges As Decimal
            Dim lngInterestPayable As Decimal
            Dim lngCharges As Decimal
            Dim lngPenalInterestReceivable As Decimal
            Dim lngPenalInterest As Decimal
            Dim lngBCLinkCharges As Decimal
            Dim lngNPAInterest As Decimal
            Dim lngNPAPayable As Decimal
            Dim lngBCIssueCharges As Decimal
            Dim lngDBMSCharges As Decimal
            ' The Master values stay 0 unless the split record sets them, so with no record the
            ' tests on them below are false.
            Dim lngInsuranceChargesMaster As Decimal
            Dim lngInterestPayableMaster As Decimal
            Dim lngChargesMaster As Decimal
            Dim lngPenalInterestPayableMaster As Decimal
            Dim lngPenalInterestReceivableMaster As Decimal
            Dim lngPenalInterestMaster As Decimal
            Dim lngNPAInterestMaster As Decimal
            Dim lngNPAPayableMaster As Decimal
            Dim lngBCIssueChargesMaster As Decimal
            Dim lngBCLinkChargesMaster As Decimal
            ' Holds the amount to distribute before any deduction. It is later used only as a
            ' non-zero test that gates the balance reductions on the account master.
            Dim lngTotBal As Decimal
            ' These are handed to ApplyDebitInterestTillDate and read afterwards. If that call is
            ' not made they stay 0, and the due-interest and due-penal blocks are skipped.
            Dim lngDueInterest As Decimal
            Dim lngDuePenal As Decimal
            ' Read from field 11 of the split record and added to the amount before distribution.
            ' It is later reused as the rebate amount for the rebate postings.
            Dim lngLoanRebateBal As Decimal
            Dim lngCurrentRebate As Decimal
            ' Read from field 12 of the split record and passed on to ApplyDebitInterestTillDate.
            Dim intODIntOnDeposit As Short
            ' Key used to look up the split record outside bank nature 17. Bank nature 11 may
            ' redirect it to the originating transaction.
            Dim intTrnAutoNo As Integer
            Dim intTrnBranchCode As Integer

            objAccMaster = New bAccountMaster
            objAcType = New bAccountType

            ' The account type is looked up by type code and currency, and every general-ledger
            ' number used for posting comes from this record.
            If objAcType.GetRecord(CShort(pobjDaily.AcType), CStr(pobjDaily.CurrencyCode)) = True Then
                InterestPayableAcno = objAcType.InterestPayableAccount
                InterestReceivableAcno = objAcType.InterestReceivableGLAcno
                PenalInterestPayableAcno = objAcType.PenalIntPayableAccount
                PenalInterestReceivableAcno = objAcType.PenalIntReceivableGLAcno
                PenalInterestAccount = objAcType.PenalInterestAccount
                InterestReceivedAccount = objAcType.InterestReceivedAccount

                ChargesReceivableAcno = objAcType.ChargesReceivableAcno
                ChargesPayableAcno = objAcType.ChargesPayableAcno
                ChargeReceivedAccount = objAcType.ChargeReceivedAccount
                NPAAccount = objAcType.NPAReceivable
                NPAPayableAccount = objAcType.NPAPayable

                InsChgReceivableAcno = objAcType.InsuranceChgReceivableAcno
                InsChgPaybleAcno = objAcType.InsuranceChgPaybleAcno

                ' When the configured BankShortName equals this literal, the flag is forced to 0
                ' whatever the account type holds.
                If (System.Configuration.ConfigurationManager.AppSettings.Item("BankShortName") & "").ToUpper() = "NORDANIX" Then
                    IsODIntChargedOnDeposit = 0
                Else
                    IsODIntChargedOnDeposit = CType(objAcType.ODIntOnDeposit, Byte)
                End If

            Else
                ' Without the account type no ledger numbers are known, so the method returns
                ' False before posting anything.
                GenerateInterestRecPayVoucherQUANOVAN = False
                Exit Function
            End If

            ' This flag is set before each load of the account master, here and again before the
            ' reload further down.
            objAccMaster.blnNotReqLimitAndFlexi = True
            If objAccMaster.GetRecord(pobjDaily.AcNo) = False Then
                GenerateInterestRecPayVoucherQUANOVAN = False
                Exit Function
            End If


            'If he does not want to generate interest for DR a/cs.
            If objAcType.GenerateInt7RecPayVch = 0 Then Exit Function
            ' Only accounts whose InterestIndDr is exactly 2 go further. Any other value ends the
            ' call with no posting.
            If objAccMaster.InterestIndDr <> 2 Then Exit Function

            ' For bank nature 16, accounts with an NPACode above 4 are left untouched.
            If GetBankNature() = 16 And objAccMaster.NPACode > 4 Then Exit Function

            'If interest recovery daily exists for the same date and same node number, then create interest recovery payble entries.
            If GetBankNature() = 17 Then
                ' For bank nature 17 the split record is always keyed by the transaction's own
                ' auto_renamed, TrnDate and BranchCode.
                objSPLDets = New bTrnSpl

                If objSPLDets.GetRecord(pobjDaily.auto_renamed, pobjDaily.TrnDate, pobjDaily.BranchCode) Then
                    If Not objSPLDets Is Nothing Then
                        Dim strSplDets() As String
                        ' Fields 0 to 8 follow a fixed order: charges, insurance, penal
                        ' receivable, interest payable, NPA interest, penal payable, penal
                        ' interest, NPA payable and BC issue. CDec throws on an empty or
                        ' non-numeric field, and the Catch block wraps and rethrows that error.
                        strSplDets = objSPLDets.MOFParticulars.Split(CChar("|"))

                        lngChargesMaster = CDec(strSplDets(0))
                        lngInsuranceChargesMaster = CDec(strSplDets(1))
                        lngPenalInterestReceivableMaster = CDec(strSplDets(2))
                        lngInterestPayableMaster = CDec(strSplDets(3))
                        lngNPAInterestMaster = CDec(strSplDets(4))
                        lngPenalInterestPayableMaster = CDec(strSplDets(5))
                        lngPenalInterestMaster = CDec(strSplDets(6))
                        lngNPAPayableMaster = CDec(strSplDets(7))
                        lngBCIssueChargesMaster = CDec(strSplDets(8))
                        ' UBound above 9 means at least 11 fields. Field 9 is not read, and field
                        ' 10 is the BC link charge. The optional fields use Val, so a non-numeric
                        ' value becomes 0 instead of throwing. For example, a 13-field record
                        ' (UBound 12) sets the link charge, the rebate and the OD flag.
                        If UBound(strSplDets) > 9 Then
                            lngBCLinkChargesMaster = Val(strSplDets(10))
                        End If
                        If UBound(strSplDets) > 10 Then
                            lngLoanRebateBal = Val(strSplDets(11))
                        End If
                        If UBound(strSplDets) > 11 Then
                            intODIntOnDeposit = CShort(Val(strSplDets(12)))
                        End If
                        blnAYFLoadFromMaster = True
                    Else
                        blnAYFLoadFromMaster = False
                    End If
                Else
                    blnAYFLoadFromMaster = False
                End If
            Else
                objSPLDets = New bTrnSpl

                If GetBankNature() = 11 Then
                    ' For bank nature 11, a transaction whose transactioncode differs from its
                    ' BranchCode is looked up by OrgAutoNo and transactioncode. Zero values fall
                    ' back to the transaction's own values. For example, transactioncode 5,
                    ' BranchCode 3 and OrgAutoNo 0 give key auto_renamed with branch 5.
                    If pobjDaily.transactioncode <> pobjDaily.BranchCode Then
                        intTrnAutoNo = pobjDaily.OrgAutoNo
                        intTrnBranchCode = pobjDaily.transactioncode
                    Else
                        intTrnAutoNo = pobjDaily.auto_renamed
                        intTrnBranchCode = pobjDaily.BranchCode
                    End If
                    If intTrnAutoNo = 0 Then
                        intTrnAutoNo = pobjDaily.auto_renamed
                    End If
                    If intTrnBranchCode = 0 Then
                        intTrnBranchCode = pobjDaily.BranchCode
                    End If
                Else
                    intTrnAutoNo = pobjDaily.auto_renamed
                    intTrnBranchCode = pobjDaily.BranchCode
                End If
                If objSPLDets.GetRecord(intTrnAutoNo, pobjDaily.TrnDate, intTrnBranchCode) Then
                    If Not objSPLDets Is Nothing Then
                        Dim strSplDets() As String
                        ' Only fields 0 to 8 are read in this branch, so the BC link charge,
                        ' rebate and OD flag stay 0 outside bank nature 17.
                        strSplDets = objSPLDets.MOFParticulars.Split(CChar("|"))

                        lngChargesMaster = CDec(strSplDets(0))
                        lngInsuranceChargesMaster = CDec(strSplDets(1))
                        lngPenalInterestReceivableMaster = CDec(strSplDets(2))
                        lngInterestPayableMaster = CDec(strSplDets(3))
                        lngNPAInterestMaster = CDec(strSplDets(4))
                        lngPenalInterestPayableMaster = CDec(strSplDets(5))
                        lngPenalInterestMaster = CDec(strSplDets(6))
                        lngNPAPayableMaster = CDec(strSplDets(7))
                        lngBCIssueChargesMaster = CDec(strSplDets(8))
                        blnAYFLoadFromMaster = True
                    Else
                        blnAYFLoadFromMaster = False
                    End If
                Else
                    blnAYFLoadFromMaster = False
                End If
            End If

            ' The rebate from the split record is added before splitting. For example, Amount 500
            ' with rebate 20 leaves 520 to distribute.
            If blnAYFLoadFromMaster Then lngInterestReceivable = lngInterestReceivable + lngLoanRebateBal

            lngTotBal = lngInterestReceivable
            ' The same three-way pattern recurs for most components below. If the remainder
            ' exceeds the account balance, the full amount is taken: the Master value when a split
            ' exists, otherwise the balance. Otherwise a non-zero Master value is taken if it
            ' fits, or else it absorbs the whole remainder. For example, remainder 100 with
            ' UnrecoverCharg 30 and no split gives charges 30 and remainder 70. Remainder 20 with
            ' no split takes nothing, because the Master value is 0.
            If lngInterestReceivable <> 0 And objAccMaster.UnrecoverCharg <> 0 Then
                If lngInterestReceivable > Math.Abs(objAccMaster.UnrecoverCharg) Then
                    If blnAYFLoadFromMaster Then
                        lngCharges = Math.Abs(lngChargesMaster)
                        lngInterestReceivable = lngInterestReceivable - lngChargesMaster
                    Else
                        lngCharges = Math.Abs(objAccMaster.UnrecoverCharg)
                        lngInterestReceivable = lngInterestReceivable - objAccMaster.UnrecoverCharg
                    End If
                ElseIf lngChargesMaster <> 0 And blnAYFLoadFromMaster And lngInterestReceivable > lngChargesMaster Then
                    lngCharges = Math.Abs(lngChargesMaster)
                    lngInterestReceivable = lngInterestReceivable - lngChargesMaster
                ElseIf lngChargesMaster <> 0 Then
                    lngCharges = lngInterestReceivable
                    lngInterestReceivable = 0
                End If
                ' A voucher needs the received account, the receivable account and a positive
                ' amount. The payable account passed first is not checked.
                If ChargeReceivedAccount > 0 And ChargesReceivableAcno > 0 And lngCharges > 0 Then
                    subGenVoucher(pobjDaily, ChargesPayableAcno, ChargesReceivableAcno, ChargeReceivedAccount, lngCharges, EnumClass.AccountHeadTypesEnum.LoanCharges, intOprId, objAcType.BaseType, 0)
                End If
            End If

            'Insurance Charges
            If lngInterestReceivable <> 0 And (objAccMaster.InsuranceChg <> 0 Or blnAYFLoadFromMaster) Then
                ' For bank nature 17 with a split, a Master insurance amount above the account's
                ' insurance balance is divided. The balance goes to insurance and the excess
                ' becomes DBMS charges. For example, Master 50 and balance 30 give insurance 30
                ' and DBMS 20.
                If GetBankNature() = 17 Then
                    If blnAYFLoadFromMaster Then
                        If Math.Abs(lngInsuranceChargesMaster) > Math.Abs(objAccMaster.InsuranceChg) Then
                            lngInsuranceCharges = Math.Abs(objAccMaster.InsuranceChg)
                            lngDBMSCharges = Math.Abs(lngInsuranceChargesMaster) - Math.Abs(objAccMaster.InsuranceChg)
                        Else
                            lngInsuranceCharges = Math.Abs(lngInsuranceChargesMaster)
                            lngDBMSCharges = 0
                        End If
                    Else
                        lngInsuranceCharges = Math.Abs(objAccMaster.InsuranceChg)
                    End If
                    ' The insurance amount is capped by the remainder. For example, remainder 25
                    ' against insurance 30 gives insurance 25 and remainder 0.
                    If lngInterestReceivable > lngInsuranceCharges Then
                        lngInterestReceivable = lngInterestReceivable - lngInsuranceCharges
                    Else
                        lngInsuranceCharges = lngInterestReceivable
                        lngInterestReceivable = 0
                    End If
                ElseIf lngInterestReceivable > Math.Abs(objAccMaster.InsuranceChg) Then
                    If blnAYFLoadFromMaster Then
                        lngInsuranceCharges = Math.Abs(lngInsuranceChargesMaster)
                        lngInterestReceivable = lngInterestReceivable - lngInsuranceChargesMaster
                    Else
                        lngInsuranceCharges = Math.Abs(objAccMaster.InsuranceChg)
                        lngInterestReceivable = lngInterestReceivable - objAccMaster.InsuranceChg
                    End If
                ElseIf lngInsuranceChargesMaster <> 0 And blnAYFLoadFromMaster And lngInterestReceivable > lngInsuranceChargesMaster Then
                    lngInsuranceCharges = Math.Abs(lngInsuranceChargesMaster)
                    lngInterestReceivable = lngInterestReceivable - lngInsuranceChargesMaster
                ElseIf lngInsuranceChargesMaster <> 0 Then
                    lngInsuranceCharges = lngInterestReceivable
                    lngInterestReceivable = 0
                End If
                ' Insurance is credited to the same ChargeReceivedAccount as the ordinary charges,
                ' under the InsuranceCharges head.
                If ChargeReceivedAccount > 0 And InsChgReceivableAcno > 0 And lngInsuranceCharges > 0 Then
                    subGenVoucher(pobjDaily, InsChgPaybleAcno, InsChgReceivableAcno, ChargeReceivedAccount, lngInsuranceCharges, EnumClass.AccountHeadTypesEnum.InsuranceCharges, intOprId, objAcType.BaseType, 0)
                End If
            End If

            'DBMS Charges
            If lngInterestReceivable <> 0 And lngDBMSCharges <> 0 Then
                ' DBMS charges can be non-zero only from the bank nature 17 insurance split above.
                ' They are capped by the remainder in the same way.
                If lngInterestReceivable > lngDBMSCharges Then
                    lngInterestReceivable = lngInterestReceivable - lngDBMSCharges
                Else
                    lngDBMSCharges = lngInterestReceivable
                    lngInterestReceivable = 0
                End If
                'Adjust entries in DBMS Charges Paid.
                If ChargeReceivedAccount > 0 And ChargesReceivableAcno > 0 And lngDBMSCharges > 0 Then
                    ' DBMS charges use the charges payable and receivable ledgers, under their own
                    ' DBMSCharges head.
                    subGenVoucher(pobjDaily, ChargesPayableAcno, ChargesReceivableAcno, ChargeReceivedAccount, lngDBMSCharges, EnumClass.AccountHeadTypesEnum.DBMSCharges, intOprId, objAcType.BaseType, 0)
                End If

            End If

            ' BCIssueCharges is a string, and Val reads its leading number, giving 0 when it has
            ' none. The amount taken here is not posted as a voucher in this method. It reduces
            ' BCIssueCharges on the account and adds to RecCharges on the loan details.
            If lngInterestReceivable <> 0 And (Val(objAccMaster.BCIssueCharges) <> 0 Or blnAYFLoadFromMaster) Then
                If GetBankNature() = 17 Then
                    If blnAYFLoadFromMaster Then
                        ' For bank nature 17 the Master amount compared here is the link charge
                        ' from field 10, not field 8. It is split into an issue part up to the
                        ' account balance and a link part for the excess. For example, link Master
                        ' 15 and BCIssueCharges "10" give issue 10 and link 5.
                        If Math.Abs(lngBCLinkChargesMaster) > Math.Abs(Val(objAccMaster.BCIssueCharges)) Then
                            lngBCIssueCharges = Math.Abs(Val(objAccMaster.BCIssueCharges))
                            lngBCLinkCharges = Math.Abs(lngBCLinkChargesMaster) - Math.Abs(Val(objAccMaster.BCIssueCharges))
                        Else
                            lngBCIssueCharges = Math.Abs(lngBCLinkChargesMaster)
                            lngBCLinkCharges = 0
                        End If
                    Else
                        lngBCIssueCharges = Math.Abs(Val(objAccMaster.BCIssueCharges))
                    End If
                    If lngInterestReceivable > lngBCIssueCharges Then
                        lngInterestReceivable = lngInterestReceivable - lngBCIssueCharges
                    Else
                        lngBCIssueCharges = lngInterestReceivable
                        lngInterestReceivable = 0
                    End If
                Else
                    If lngInterestReceivable > Math.Abs(Val(objAccMaster.BCIssueCharges)) Then
                        If blnAYFLoadFromMaster Then
                            lngBCIssueCharges = Math.Abs(lngBCIssueChargesMaster)
                            lngInterestReceivable = lngInterestReceivable - lngBCIssueChargesMaster
                        Else
                            lngBCIssueCharges = Math.Abs(Val(objAccMaster.BCIssueCharges))
                            lngInterestReceivable = lngInterestReceivable - Val(objAccMaster.BCIssueCharges)
                        End If

                    ElseIf lngBCIssueChargesMaster <> 0 And blnAYFLoadFromMaster And lngInterestReceivable > lngBCIssueChargesMaster Then
                        lngBCIssueCharges = Math.Abs(lngBCIssueChargesMaster)
                        lngInterestReceivable = lngInterestReceivable - lngBCIssueChargesMaster
                    ElseIf lngBCIssueChargesMaster <> 0 Then
                        lngBCIssueCharges = lngInterestReceivable
                        lngInterestReceivable = 0
                    End If
                End If
            End If
            Dim intBranchGrade As Short
            Dim lngPlAcno As Double

            ' The BC link charge arises only from the bank nature 17 split above. It is capped by
            ' the remainder and then posted to a profit-and-loss account instead of
            ' ChargeReceivedAccount.
            If lngInterestReceivable <> 0 And lngBCLinkCharges <> 0 Then
                If lngInterestReceivable > lngBCLinkCharges Then
                    lngInterestReceivable = lngInterestReceivable - lngBCLinkCharges
                Else
                    lngBCLinkCharges = lngInterestReceivable
                    lngInterestReceivable = 0
                End If
                'Adjust entries in BC Charges Paid.
                'Get Branch Grade
                intBranchGrade = CShort(New dBranchMaster().GetBranchGrade(objAccMaster.BranchCode))
                'Get the pl a/c no depending on Branch Grade.
                lngPlAcno = New Solroza.Banking.CBS.CBSData.dChargeCalc().GetPlAcNoForChg(EnumCharges.ChargesEnum.IssueofBCShare, objAcType.Code, intBranchGrade, objAcType.CurrencyCode)

                ' A missing profit-and-loss account (0) skips the voucher, but the amount has
                ' already been taken from the remainder.
                If lngPlAcno > 0 And ChargesReceivableAcno > 0 And lngBCLinkCharges > 0 Then
                    subGenVoucher(pobjDaily, ChargesPayableAcno, ChargesReceivableAcno, lngPlAcno, lngBCLinkCharges, EnumClass.AccountHeadTypesEnum.BCShareCharges, intOprId, objAcType.BaseType, 0)
                End If

            End If

            ' Penal on charges comes only from field 5 of the split record. Capping overwrites the
            ' Master variable itself, so the LoanRecCharges update further down sees the capped
            ' value.
            If lngInterestReceivable <> 0 And lngPenalInterestPayableMaster <> 0 Then
                If lngInterestReceivable > lngPenalInterestPayableMaster Then
                    lngInterestReceivable = lngInterestReceivable - lngPenalInterestPayableMaster
                Else
                    lngPenalInterestPayableMaster = lngInterestReceivable
                    lngInterestReceivable = 0
                End If

                ' Only bank nature 17 posts this amount. In other natures it is still deducted
                ' from the remainder and later added to LoanRecCharges.
                If GetBankNature() = 17 Then
                    If ChargeReceivedAccount > 0 And ChargesReceivableAcno > 0 And lngPenalInterestPayableMaster > 0 Then
                        subGenVoucher(pobjDaily, ChargesPayableAcno, ChargesReceivableAcno, ChargeReceivedAccount, lngPenalInterestPayableMaster, EnumClass.AccountHeadTypesEnum.PenalOnChgReceivable, intOprId, objAcType.BaseType, 0)
                    End If
                End If
            End If

            ' Penal interest is measured against the account's PenalInterestInd7 balance, using
            ' field 2 of the split record when one exists.
            If lngInterestReceivable <> 0 And objAccMaster.PenalInterestInd7 <> 0 Then
                If lngInterestReceivable > Math.Abs(objAccMaster.PenalInterestInd7) Then
                    If blnAYFLoadFromMaster Then
                        lngPenalInterestReceivable = Math.Abs(lngPenalInterestReceivableMaster)
                        lngInterestReceivable = lngInterestReceivable - lngPenalInterestReceivableMaster
                    Else
                        lngPenalInterestReceivable = Math.Abs(objAccMaster.PenalInterestInd7)
                        lngInterestReceivable = lngInterestReceivable - objAccMaster.PenalInterestInd7
                    End If
                ElseIf lngPenalInterestReceivableMaster <> 0 And blnAYFLoadFromMaster And lngInterestReceivable > lngPenalInterestReceivableMaster Then
                    lngPenalInterestReceivable = Math.Abs(lngPenalInterestReceivableMaster)
                    lngInterestReceivable = lngInterestReceivable - lngPenalInterestReceivableMaster
                ElseIf lngPenalInterestReceivableMaster <> 0 Then
                    lngPenalInterestReceivable = lngInterestReceivable
                    lngInterestReceivable = 0
                End If
                ' Both the interest ledgers and the penal ledgers must be configured, although the
                ' voucher posts only to the penal ledgers.
                If InterestPayableAcno > 0 And InterestReceivableAcno > 0 And InterestReceivedAccount > 0 And lngPenalInterestReceivable > 0 Then
                    If PenalInterestPayableAcno > 0 And PenalInterestReceivableAcno > 0 And PenalInterestAccount > 0 And lngPenalInterestReceivable > 0 Then
                        subGenVoucher(pobjDaily, PenalInterestPayableAcno, PenalInterestReceivableAcno, PenalInterestAccount, lngPenalInterestReceivable, EnumClass.AccountHeadTypesEnum.LoanPenalInterest, intOprId, objAcType.BaseType, IsODIntChargedOnDeposit)
                    End If

                End If
            End If

            ' Accrued interest is measured against InterestInd7, using field 3 of the split record
            ' when one exists, and is posted to the interest ledgers under the LoanInterest head.
            If lngInterestReceivable <> 0 And objAccMaster.InterestInd7 <> 0 Then
                If lngInterestReceivable > Math.Abs(objAccMaster.InterestInd7) Then
                    If blnAYFLoadFromMaster Then
                        lngInterestPayable = Math.Abs(lngInterestPayableMaster)
                        lngInterestReceivable = lngInterestReceivable - lngInterestPayableMaster
                    Else
                        lngInterestPayable = Math.Abs(objAccMaster.InterestInd7)
                        lngInterestReceivable = lngInterestReceivable - objAccMaster.InterestInd7
                    End If
                ElseIf lngInterestPayableMaster <> 0 And blnAYFLoadFromMaster And lngInterestReceivable > lngInterestPayableMaster Then
                    lngInterestPayable = Math.Abs(lngInterestPayableMaster)
                    lngInterestReceivable = lngInterestReceivable - lngInterestPayableMaster
                ElseIf lngInterestPayableMaster <> 0 Then
                    lngInterestPayable = lngInterestReceivable
                    lngInterestReceivable = 0
                End If

                If InterestPayableAcno > 0 And InterestReceivableAcno > 0 And InterestReceivedAccount > 0 And lngInterestPayable > 0 Then
                    subGenVoucher(pobjDaily, InterestPayableAcno, InterestReceivableAcno, InterestReceivedAccount, lngInterestPayable, EnumClass.AccountHeadTypesEnum.LoanInterest, intOprId, objAcType.BaseType, IsODIntChargedOnDeposit)
                End If
            End If

            'Apply any debit interest due on this loan account.
            If objAcType.ApplyIntAtTran = 1 Then
                ' This runs only when the account type asks for interest to be applied at
                ' transaction time, and only after the earlier components have been taken.
                ' lngDuePenal and lngDueInterest are read after this call.
                ApplyDebitInterestTillDate(objAccMaster.Acno, objAcType.BaseType, dtWorkingDate, lngDuePenal, lngDueInterest, intOprId, pobjDaily.EntryNode, True, pobjDaily.TDBatchNumber, pobjDaily.scrollid, intODIntOnDeposit, False, False)
            End If

            'Now adjust the interest received by the actual interest due amount.
            If lngInterestReceivable <> 0 And lngDueInterest <> 0 Then
                ' Due interest is compared with lngDueInterest, but with a split record the amount
                ' comes from field 6. It is stored in lngPenalInterest and posted to the penal
                ' ledgers under the LoanDueInterest head.
                If lngInterestReceivable > Math.Abs(lngDueInterest) Then
                    If blnAYFLoadFromMaster Then
                        lngPenalInterest = Math.Abs(lngPenalInterestMaster)
                        lngInterestReceivable = lngInterestReceivable - lngPenalInterestMaster
                    Else
                        lngPenalInterest = Math.Abs(lngDueInterest)
                        lngInterestReceivable = lngInterestReceivable - lngDueInterest
                    End If
                ElseIf lngPenalInterestMaster <> 0 And blnAYFLoadFromMaster And lngInterestReceivable > lngPenalInterestMaster Then
                    lngPenalInterest = Math.Abs(lngPenalInterestMaster)
                    lngInterestReceivable = lngInterestReceivable - lngPenalInterestMaster
                ElseIf lngPenalInterestMaster <> 0 Then
                    lngPenalInterest = lngInterestReceivable
                    lngInterestReceivable = 0
                End If


                If PenalInterestPayableAcno > 0 And PenalInterestReceivableAcno > 0 And PenalInterestAccount > 0 And lngPenalInterest > 0 Then
                    subGenVoucher(pobjDaily, PenalInterestPayableAcno, PenalInterestReceivableAcno, PenalInterestAccount, lngPenalInterest, EnumClass.AccountHeadTypesEnum.LoanDueInterest, intOprId, objAcType.BaseType, IsODIntChargedOnDeposit)
                End If
            End If

            ' Due penal is compared with lngDuePenal, but with a split record the amount comes
            ' from field 7. It is stored in lngNPAPayable, which later counts toward interest, not
            ' penal.
            If lngInterestReceivable <> 0 And lngDuePenal <> 0 Then
                If lngInterestReceivable > Math.Abs(lngDuePenal) Then
                    If blnAYFLoadFromMaster Then
                        lngNPAPayable = Math.Abs(lngNPAPayableMaster)
                        lngInterestReceivable = lngInterestReceivable - lngNPAPayableMaster
                    Else
                        lngNPAPayable = Math.Abs(lngDuePenal)
                        lngInterestReceivable = lngInterestReceivable - lngDuePenal
                    End If
                ElseIf lngNPAPayableMaster <> 0 And blnAYFLoadFromMaster And lngInterestReceivable > lngNPAPayableMaster Then
                    lngNPAPayable = Math.Abs(lngNPAPayableMaster)
                    lngInterestReceivable = lngInterestReceivable - lngNPAPayableMaster
                ElseIf lngNPAPayableMaster <> 0 Then
                    lngNPAPayable = lngInterestReceivable
                    lngInterestReceivable = 0
                End If

                ' For bank nature 11 with NPA above 0, the due penal goes to the NPA ledgers under
                ' the NPAInterest head with a flag of 0. Otherwise it goes to the interest ledgers
                ' under the LoanDuePenal head.
                If GetBankNature() = 11 AndAlso objAccMaster.NPA > 0 Then
                    If InterestReceivedAccount > 0 And NPAAccount > 0 And NPAPayableAccount > 0 And lngNPAPayable > 0 Then
                        subGenVoucher(pobjDaily, NPAPayableAccount, NPAAccount, InterestReceivedAccount, lngNPAPayable, EnumClass.AccountHeadTypesEnum.NPAInterest, intOprId, objAcType.BaseType, 0)
                    End If
                ElseIf InterestPayableAcno > 0 And InterestReceivableAcno > 0 And InterestReceivedAccount > 0 And lngNPAPayable > 0 Then
                    subGenVoucher(pobjDaily, InterestPayableAcno, InterestReceivableAcno, InterestReceivedAccount, lngNPAPayable, EnumClass.AccountHeadTypesEnum.LoanDuePenal, intOprId, objAcType.BaseType, IsODIntChargedOnDeposit)
                End If
            End If

            'Set the remaining interest received just deficit amount of NPA accrued Int  'NPA Interest adjustment(first row in NPA Acc).
            If lngInterestReceivable <> 0 And objAccMaster.NPAInterest <> 0 Then

                If GetBankNature() = 11 Then   'MFI-Start
                    ' With a split record, a Master NPA amount that fails both size tests is still
                    ' taken in full, without the remainder cap used elsewhere. Without a split,
                    ' the amount is capped by the remainder.
                    If lngInterestReceivable > Math.Abs(objAccMaster.NPAInterest) Then
                        If blnAYFLoadFromMaster Then
                            lngNPAInterest = Math.Abs(lngNPAInterestMaster)
                            lngInterestReceivable = lngInterestReceivable - lngNPAInterestMaster
                        Else
                            lngNPAInterest = Math.Abs(objAccMaster.NPAInterest)
                            lngInterestReceivable = lngInterestReceivable - objAccMaster.NPAInterest
                        End If
                    ElseIf lngNPAInterestMaster <> 0 And blnAYFLoadFromMaster And lngInterestReceivable > lngNPAInterestMaster Then
                        lngNPAInterest = Math.Abs(lngNPAInterestMaster)
                        lngInterestReceivable = lngInterestReceivable - lngNPAInterestMaster
                    ElseIf blnAYFLoadFromMaster Then
                        lngNPAInterest = lngNPAInterestMaster
                        lngInterestReceivable = lngInterestReceivable - lngNPAInterestMaster
                    ElseIf lngInterestReceivable > Math.Abs(objAccMaster.NPAInterest) Then
                        lngNPAInterest = Math.Abs(objAccMaster.NPAInterest)
                        lngInterestReceivable = lngInterestReceivable - objAccMaster.NPAInterest
                    Else
                        lngNPAInterest = lngInterestReceivable
                        lngInterestReceivable = 0
                    End If
                ElseIf lngInterestReceivable > Math.Abs(objAccMaster.NPAInterest) Then
                    lngNPAInterest = Math.Abs(objAccMaster.NPAInterest)
                    lngInterestReceivable = lngInterestReceivable - objAccMaster.NPAInterest
                Else
                    lngNPAInterest = lngInterestReceivable
                    lngInterestReceivable = 0
                End If
                'Now adjust the Accrued interest with "Interest Income on NPA" and "Interest Recoverable on NPA a/c".
                If InterestReceivedAccount > 0 And NPAAccount > 0 And NPAPayableAccount > 0 And lngNPAInterest > 0 Then
                    subGenVoucher(pobjDaily, NPAPayableAccount, NPAAccount, InterestReceivedAccount, lngNPAInterest, EnumClass.AccountHeadTypesEnum.NPAInterest, intOprId, objAcType.BaseType, 0)
                End If
            End If

            objAccMaster.blnNotReqLimitAndFlexi = True
            ' The account master is loaded again before its balances are reduced and saved. If
            ' this load fails, the vouchers above stay posted but no balance is reduced.
            If objAccMaster.GetRecord(pobjDaily.AcNo) = True Then
                ' PenalOnNPA decides which balance absorbs the due-interest amount. When it is 0,
                ' InterestInd7 is reduced by interest, due penal and due interest; for example,
                ' 100 minus 40, 10 and 5 leaves 45. Otherwise the due interest comes off
                ' PenalInterestInd7.
                If objAccMaster.PenalOnNPA = 0 Then
                    If lngTotBal <> 0 And objAccMaster.PenalInterestInd7 <> 0 Then
                        objAccMaster.PenalInterestInd7 = objAccMaster.PenalInterestInd7 - lngPenalInterestReceivable
                    End If
                    If lngTotBal <> 0 And objAccMaster.InterestInd7 <> 0 Then
                        objAccMaster.InterestInd7 = objAccMaster.InterestInd7 - lngInterestPayable - lngNPAPayable - lngPenalInterest
                    End If
                Else 'Penal Interest Adjusted
                    If lngTotBal <> 0 And objAccMaster.PenalInterestInd7 <> 0 Then
                        objAccMaster.PenalInterestInd7 = objAccMaster.PenalInterestInd7 - lngPenalInterestReceivable - lngPenalInterest
                    End If
                    If lngTotBal <> 0 And objAccMaster.InterestInd7 <> 0 Then
                        objAccMaster.InterestInd7 = objAccMaster.InterestInd7 - lngInterestPayable - lngNPAPayable
                    End If
                End If

                ' Each balance is reduced only when it is non-zero, so a balance of 0 stays 0 even
                ' if an amount came from the split record.
                If lngTotBal <> 0 And objAccMaster.UnrecoverCharg <> 0 Then
                    objAccMaster.UnrecoverCharg = objAccMaster.UnrecoverCharg - lngCharges
                End If

                If lngTotBal <> 0 And objAccMaster.InsuranceChg <> 0 Then
                    objAccMaster.InsuranceChg = objAccMaster.InsuranceChg - lngInsuranceCharges
                End If

                If lngTotBal <> 0 And objAccMaster.NPAInterest <> 0 Then
                    ' For bank nature 11 with NPACode above 1, the due-penal amount is also taken
                    ' off NPAInterest.
                    If objAccMaster.NPACode > 1 AndAlso GetBankNature() = 11 Then
                        objAccMaster.NPAInterest = objAccMaster.NPAInterest - lngNPAInterest - lngNPAPayable
                    Else
                        objAccMaster.NPAInterest = objAccMaster.NPAInterest - lngNPAInterest
                    End If
                End If

                If lngTotBal <> 0 And Val(objAccMaster.BCIssueCharges) <> 0 Then
                    ' BCIssueCharges stays a string, so it is converted with Val, reduced and
                    ' stored back with CStr.
                    objAccMaster.BCIssueCharges = CStr(Val(objAccMaster.BCIssueCharges) - lngBCIssueCharges)
                End If
                objAccMaster.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            End If

            'Apply interest for suspence account as loan a/c and save details in loandetails table

            If objAcType.BaseType = EnumClass.BaseTypeEnum.LoanAccounts Then
                ' Loan details are updated only for loan base types, and only when a row exists
                ' for the account.
                objLoanDets = New bLoanDetails
                Dim lnginterestReceivablerow As Decimal
                If objLoanDets.GetRecord(objAccMaster.Acno) Then
                    objLoanDets.DueSilentCharges = objLoanDets.DueSilentCharges - lngCharges
                    If GetBankNature() = 17 And objAccMaster.PenalOnNPA = 0 Then
                        objLoanDets.DueSilentInterest = objLoanDets.DueSilentInterest - lngInterestPayable - lngNPAPayable - lngPenalInterest
                        objLoanDets.DueSilentPenal = objLoanDets.DueSilentPenal - lngPenalInterestReceivable
                    Else
                        objLoanDets.DueSilentInterest = objLoanDets.DueSilentInterest - lngInterestPayable - lngNPAPayable
                        objLoanDets.DueSilentPenal = objLoanDets.DueSilentPenal - lngPenalInterestReceivable - lngPenalInterest
                    End If

                    objLoanDets.DueCharges = objLoanDets.DueCharges + lngCharges

                    '---Start
                    If GetBankNature() = 17 Then
                        ' Bank nature 17 adds BC issue, charges and insurance to RecCharges. Other
                        ' natures add charges and insurance there only when lngCharges is not
                        ' positive, and always add insurance to DueCharges.
                        objLoanDets.RecCharges = objLoanDets.RecCharges + lngBCIssueCharges + lngCharges + lngInsuranceCharges
                    Else
                        If lngCharges > 0 Then
                            objLoanDets.RecCharges = objLoanDets.RecCharges + lngBCIssueCharges
                        Else
                            objLoanDets.RecCharges = objLoanDets.RecCharges + lngBCIssueCharges + lngCharges + lngInsuranceCharges
                        End If
                        objLoanDets.DueCharges = objLoanDets.DueCharges + lngInsuranceCharges
                    End If
                    objLoanDets.DueInterest = objLoanDets.DueInterest + lngInterestPayable + lngNPAPayable
                    objLoanDets.DuePenal = objLoanDets.DuePenal + lngPenalInterestReceivable + lngPenalInterest
                    '---End

                    lnginterestReceivablerow = lngCharges + lngInsuranceCharges + lngDuePenal + lngDueInterest
                    ' The sum of charges, insurance, due penal and due interest is consumed
                    ' against pobjDaily's LoanRecCharges, then LoanRecPenal, LoanRecInterest and
                    ' LoanRecPrinciple, in that order. A field is zeroed when fully absorbed, or
                    ' reduced otherwise. For example, a sum of 50 with 20, 10 and 40 leaves
                    ' interest 20 and principal untouched.
                    If lnginterestReceivablerow > 0 Then
                        If pobjDaily.LoanRecCharges > 0 And pobjDaily.LoanRecCharges <= lnginterestReceivablerow Then
                            lnginterestReceivablerow = lnginterestReceivablerow - pobjDaily.LoanRecCharges
                            pobjDaily.LoanRecCharges = 0
                        ElseIf pobjDaily.LoanRecCharges > 0 And pobjDaily.LoanRecCharges > lnginterestReceivablerow Then
                            pobjDaily.LoanRecCharges = pobjDaily.LoanRecCharges - lnginterestReceivablerow
                            lnginterestReceivablerow = 0
                        End If
                    End If
                    If lnginterestReceivablerow > 0 Then
                        If pobjDaily.LoanRecPenal > 0 And pobjDaily.LoanRecPenal <= lnginterestReceivablerow Then
                            lnginterestReceivablerow = lnginterestReceivablerow - pobjDaily.LoanRecPenal
                            pobjDaily.LoanRecPenal = 0
                        ElseIf pobjDaily.LoanRecPenal > 0 And pobjDaily.LoanRecPenal > lnginterestReceivablerow Then
                            pobjDaily.LoanRecPenal = pobjDaily.LoanRecPenal - lnginterestReceivablerow
                            lnginterestReceivablerow = 0
                        End If
                    End If
                    If lnginterestReceivablerow > 0 Then
                        If pobjDaily.LoanRecInterest > 0 And pobjDaily.LoanRecInterest <= lnginterestReceivablerow Then
                            lnginterestReceivablerow = lnginterestReceivablerow - pobjDaily.LoanRecInterest
                            pobjDaily.LoanRecInterest = 0
                        ElseIf pobjDaily.LoanRecInterest > 0 And pobjDaily.LoanRecInterest > lnginterestReceivablerow Then
                            pobjDaily.LoanRecInterest = pobjDaily.LoanRecInterest - lnginterestReceivablerow
                            lnginterestReceivablerow = 0
                        End If
                    End If
                    If lnginterestReceivablerow > 0 Then
                        If pobjDaily.LoanRecPrinciple > 0 And pobjDaily.LoanRecPrinciple <= lnginterestReceivablerow Then
                            lnginterestReceivablerow = lnginterestReceivablerow - pobjDaily.LoanRecPrinciple
                            pobjDaily.LoanRecPrinciple = 0
                        ElseIf pobjDaily.LoanRecPrinciple > 0 And pobjDaily.LoanRecPrinciple > lnginterestReceivablerow Then
                            pobjDaily.LoanRecPrinciple = pobjDaily.LoanRecPrinciple - lnginterestReceivablerow
                            lnginterestReceivablerow = 0
                        End If
                    End If
                    ' After that consumption, the amounts taken by this method are added back into
                    ' the LoanRec fields by category. The due-interest amount counts as penal
                    ' here, whatever PenalOnNPA holds.
                    pobjDaily.LoanRecPenal = pobjDaily.LoanRecPenal + lngPenalInterestReceivable + lngPenalInterest
                    pobjDaily.LoanRecInterest = pobjDaily.LoanRecInterest + lngInterestPayable + lngNPAPayable
                    ' Both branches add the same charges amount.
                    If GetBankNature() = 11 Then
                        pobjDaily.LoanRecCharges = pobjDaily.LoanRecCharges + lngCharges
                    Else
                        pobjDaily.LoanRecCharges = pobjDaily.LoanRecCharges + lngCharges
                    End If
                    ' Bank nature 17 leaves LoanDueSilentInterest unchanged. Other natures add the
                    ' accrued-interest amount.
                    If GetBankNature() <> 17 Then
                        pobjDaily.LoanDueSilentInterest = pobjDaily.LoanDueSilentInterest + lngInterestPayable
                    End If
                    pobjDaily.LoanDueSilentPenal = pobjDaily.LoanDueSilentPenal + lngPenalInterestReceivable
                    pobjDaily.InsuranceChg = pobjDaily.InsuranceChg + lngInsuranceCharges
                    If GetBankNature() <> 17 Then
                        ' Outside bank nature 17, insurance and the capped penal-on-charges amount
                        ' are also counted in LoanRecCharges. LoanRecPrinciple grows only if it is
                        ' already non-zero.
                        pobjDaily.LoanDueCharges = pobjDaily.LoanDueCharges + lngInsuranceCharges + lngCharges
                        pobjDaily.LoanRecCharges = pobjDaily.LoanRecCharges + lngInsuranceCharges + lngPenalInterestPayableMaster

                        If pobjDaily.LoanRecPrinciple <> 0 Then
                            pobjDaily.LoanRecPrinciple = pobjDaily.LoanRecPrinciple + lngInsuranceCharges + lngCharges
                        End If

                    End If

                    'New rebate logic - start
                    If GetBankNature() = 17 AndAlso objAcType.BaseType = EnumClass.BaseTypeEnum.LoanAccounts Then
                        ' With a split record, the rebate is field 11, the same value already
                        ' added to the amount. Otherwise CalculateCurrentRebat computes it from
                        ' the loan details and this transaction's figures.
                        If blnAYFLoadFromMaster Then
                            lngCurrentRebate = lngLoanRebateBal
                        Else
                            lngLoanRebateBal = CalculateCurrentRebat(objLoanDets, pobjDaily.Amount, lngInterestPayable, lngNPAPayable, lngDuePenal, objAccMaster.InterestInd7, pobjDaily.LoanRecPrinciple, CDate(pobjDaily.TrnDate))
                            lngCurrentRebate = lngLoanRebateBal
                        End If
                        ' Two rows are written through one bDailyTransactions object: a credit to
                        ' the loan account, then a debit to InterestReceivedAccount. Amount,
                        ' BranchCode, ScrollID, TDBatchNumber, OperatorID, nodes, Supervisor and
                        ' VoucherTakenFrom are not set again before the second insert. That row
                        ' relies on the values left on the object.
                        If lngCurrentRebate > 0 Then
                            Dim objDaily As New bDailyTransactions
                            With objDaily
                                .CurrencyCode = pobjDaily.CurrencyCode
                                .AcNo = pobjDaily.AcNo
                                .CrDr = EnumClass.TransactionNatureEnum.Credit
                                .TrnType = EnumClass.TransactionTypeEnum.Contra
                                .Amount = lngCurrentRebate
                                .Particulars = "Loan Rebate Cr Party"
                                .VoucherType = EnumClass.VoucherTypesEnum.VchLoanRebateAdjust
                                ' The credit row's branch comes from gBranchCode for the loan
                                ' account, not from the transaction's BranchCode.
                                .BranchCode = gBranchCode(pobjDaily.acno)
                                .VoucherTakenFrom = pobjDaily.VoucherTakenFrom
                                .ScrollID = pobjDaily.ScrollID
                                .TDBatchNumber = pobjDaily.TDBatchNumber
                                .OperatorID = intOprId
                                .AuthorisationNode = pobjDaily.EntryNode
                                .EntryNode = pobjDaily.EntryNode
                                .Supervisor = intOprId
                                .SystemGenerated = EnumClass.SystemGeneratedEnum.SystemGenerated
                                .Authorised = EnumClass.AuthorisedEnum.Authorised
                                .TrnProcessType = EnumClass.TransProcessEnum.SystemGenEOD
                                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                .CurrencyCode = pobjDaily.CurrencyCode
                                .AcNo = InterestReceivedAccount
                                .CrDr = EnumClass.TransactionNatureEnum.Debit
                                .TrnType = EnumClass.TransactionTypeEnum.Contra
                                .Particulars = "Loan Rebate to AcNo " & pobjDaily.AcNo
                                .VoucherType = EnumClass.VoucherTypesEnum.VchTransferDeduction
                                .SystemGenerated = EnumClass.SystemGeneratedEnum.SystemGenerated
                                .Authorised = EnumClass.AuthorisedEnum.Authorised
                                .TrnProcessType = EnumClass.TransProcessEnum.SystemGenEOD
                                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                            End With
                            ' The posting object is disposed once both rows are inserted.
                            objDaily.Dispose()
                            objDaily = Nothing
                        End If
                    End If
                    'end of new rebate logic
                    If blnAYFLoadFromMaster = False Then
                        ' Without a split record, the rebate is added to LoanRecPrinciple. Outside
                        ' bank nature 17 the rebate stays 0, so nothing is added.
                        pobjDaily.LoanRecPrinciple = pobjDaily.LoanRecPrinciple + lngCurrentRebate
                    End If

                    ' The loan details row is saved once, after every adjustment above.
                    objLoanDets.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                End If
            End If

        Catch ex As Exception
            ' Any error is wrapped with this method and class name and rethrown. Vouchers and
            ' updates saved before the failure are not undone here.
            Throw LANVOVEXError(ex, "GenerateInterestRecPayVoucher", "BusinesCommon")
        Finally
            ' Releasing the references here runs on success, on early exit and on error alike.
            objAccMaster = Nothing
            objAcType = Nothing
            objLoanDets = Nothing
        End Try

    End Function

End Class
