' Splits an amount received on an account (pobjDaily.Amount) across the account's outstanding
' buckets in a fixed order: unrecovered charges, insurance charges, PenalInterestInd7,
' InterestInd7, due penal, due interest, then NPA interest. Each share is posted through
' subGenVoucher or subGenVoucherFORAB using GL numbers read from bAccountType. After posting, the
' account record in bAccountMaster is read again, each bucket is reduced by its share, and the
' record is saved. For base type 5 the bLoanDetails dues are moved from silent to due, and the
' loan recovery split carried on pobjDaily is rebalanced. GetBankNature results 16 and 11 choose
' different branches throughout.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Drawing.Printing 'this is used to access the PaperSize class.
Imports Solroza.Banking.CBS.Enums
Imports System.Math
Imports System.Transactions

Partial Public Class BusinessCommon

#Region "Calculate & Voucher "
    ''' <summary>
    ''' Returns True only when the method reaches the end of the account-found path. Every early
    ''' Exit Function leaves the Boolean at its default False. pobjDaily is declared As Object, so
    ''' its members are resolved at run time, and its Loan* fields are changed in place. intOprId
    ''' and dtWorkingDate are only passed on to the voucher and interest calls.
    ''' </summary>
    Public Function GenerateInterestRecPayVoucher(ByRef pobjDaily As Object, ByVal dtWorkingDate As Date, ByVal intOprId As Integer) As Boolean
        ' Share of the remaining amount given to due interest. It is also subtracted later from
        ' InterestInd7, NPAInterest and DueSilentInterest, depending on bank nature.
        Dim decNPAInterestRec1 As Decimal
        Dim decInsuranceChg As Decimal
        ' Share of the remaining amount given to due penal (decDuePenal).
        Dim decCalcPenalInterest As Decimal
        ' decDueInterest and decDuePenal start at zero. They are passed to
        ' ApplyDebitInterestTillDate and read afterwards, and for bank nature 16 with a loan
        ' record they are recomputed from the loan details.
        Dim decDueInterest As Decimal
        Dim decDuePenal As Decimal
        Dim objCVout As bAccountMaster
        Dim objActype As bAccountType
        Dim objLoanDetails As bLoanDetails
        Dim objloanap As dLoanAccountTypePara
        ' Set only when base type 5 finds a loan record. It guards the read of objLoanDetails in
        ' the bank nature 16 branch, because objLoanDetails is otherwise never created.
        Dim blnLoanPresent As Boolean = False
        ' Combined charges, insurance, due interest and due penal that is taken out of the
        ' pobjDaily loan recovery fields in a fixed order.
        Dim mDecAmount As Decimal
        Dim mDblInterestRecACNo As Double
        Dim mDblInterestPayACNo As Double
        Dim mDblChargesRecACNo As Double
        Dim mDblChargesPayACNo As Double
        Dim mDblInsuranceRecACNo As Double
        Dim mDblInsurancePayACNo As Double
        Dim mDblPenalIntPayACNo As Double
        Dim mDblPenalIntReceivableACNo As Double
        Dim mDblPenalInterestACNo As Double
        Dim mDblNPAReceivableACNo As Double
        Dim mDblNPAPayACNo As Double
        Dim mDblCSInterestRecACNo As Double
        Dim mDblCSInterestPayACNo As Double
        ' True when the account type treats the receivable party as the debit side. It selects
        ' subGenVoucherFORAB instead of subGenVoucher for every voucher below.
        Dim blReceivablePartyDebit As Boolean
        ' Keeps the original amount before decInsuranceChg is drawn down. The earlier zero check
        ' exits first, so it is never zero when tested.
        Dim mDecCurClosingBal As Decimal
        ' Each mdec* variable holds the share given to one bucket. It stays zero when that bucket
        ' is empty or the pool runs out first.
        Dim mdecPaperUnrecoverChg As Decimal
        Dim mdecPapInsuranceChg As Decimal
        Dim mdecPI7Chg As Decimal
        Dim mdecInt7Chg As Decimal
        Dim mdecNPAInt7Chg As Decimal

        Try
            'Insurance Charges
            decInsuranceChg = pobjDaily.Amount
            ' Despite its name, decInsuranceChg holds the whole received amount. It acts as the
            ' remaining pool that each bucket draws from in turn.
            If decInsuranceChg = 0 Then Exit Function
            objCVout = New bAccountMaster
            objActype = New bAccountType
            ' Loads the account type for the account's type and currency. Every GL account number
            ' used for the vouchers below comes from this record.
            If objActype.GetRecord(pobjDaily.AcType, pobjDaily.CurrencyCode) Then

                mDblInterestPayACNo = objActype.InterestPayableAccount
                mDblInterestRecACNo = objActype.InterestReceivableGLAcno

                mDblPenalIntPayACNo = objActype.PenalIntPayableAccount
                mDblPenalIntReceivableACNo = objActype.PenalIntReceivableGLAcno
                mDblPenalInterestACNo = objActype.PenalInterestAccount
                mDblCSInterestRecACNo = objActype.InterestReceivedAccount
                mDblChargesRecACNo = objActype.ChargesReceivableAcno
                mDblChargesPayACNo = objActype.ChargesPayableAcno
                mDblCSInterestPayACNo = objActype.ChargeReceivedAccount
                mDblNPAReceivableACNo = objActype.NPAReceivable
                mDblNPAPayACNo = objActype.NPAPayable
                mDblInsuranceRecACNo = objActype.InsuranceChgReceivableAcno
                mDblInsurancePayACNo = objActype.InsuranceChgPaybleAcno
            Else
                GenerateInterestRecPayVoucher = False
                Exit Function
            End If

            ' Account types with GenerateInt7RecPayVch = 0 produce no vouchers and no balance
            ' changes, and the method returns False.
            If objActype.GenerateInt7RecPayVch = 0 Then
                Exit Function
            End If
            ' The flag is set before GetRecord on the account master, both here and again before
            ' the second read further down.
            objCVout.blnNotReqLimitAndFlexi = True
            If Not objCVout.GetRecord(pobjDaily.AcNo, False) Then
                GenerateInterestRecPayVoucher = False
                Exit Function
            Else
                ' Only accounts with InterestIndDr equal to 2 go on. Any other value exits with
                ' False and nothing changes.
                If objCVout.InterestIndDr <> 2 Then
                    Exit Function
                Else
                    ' to stop doing penalization to NPA accounts
                    If GetBankNature() = 16 And objCVout.NPACode > 4 Then
                        Exit Function
                    End If
                    'if account is receivable party then voucher need to do 
                    'reverse dr cr so thats why below code has to be added
                    objloanap = New dLoanAccountTypePara
                    blReceivablePartyDebit = objloanap.IsReceivablePartyDebit(pobjDaily.actype, pobjDaily.CurrencyCode)
                    ' Snapshot of the full amount, taken before any bucket reduces the pool.
                    mDecCurClosingBal = decInsuranceChg
                    'for making the voucher of charges
                    If decInsuranceChg <> 0 And objCVout.UnrecoverCharg <> 0 Then
                        If decInsuranceChg > Abs(objCVout.UnrecoverCharg) Then
                            mdecPaperUnrecoverChg = Abs(objCVout.UnrecoverCharg)
                            decInsuranceChg -= objCVout.UnrecoverCharg
                        Else
                            mdecPaperUnrecoverChg = decInsuranceChg
                            decInsuranceChg = 0
                        End If
                        ' A charges voucher is posted only when all three account numbers it
                        ' checks are above zero and the share is positive. The 3 passed here
                        ' differs from the codes used by the other buckets.
                        If mDblCSInterestPayACNo > 0 And mDblChargesRecACNo > 0 And mdecPaperUnrecoverChg > 0 Then
                            If blReceivablePartyDebit Then
                                subGenVoucherFORAB(pobjDaily, mDblChargesPayACNo, mDblChargesRecACNo, mDblCSInterestPayACNo, mdecPaperUnrecoverChg, 3, intOprId, objActype.BaseType, False, "", False, blReceivablePartyDebit)
                            Else
                                subGenVoucher(pobjDaily, mDblChargesPayACNo, mDblChargesRecACNo, mDblCSInterestPayACNo, mdecPaperUnrecoverChg, 3, intOprId, objActype.BaseType, 0)
                            End If
                        End If
                    End If
                    'for making the voucher of insurance charges
                    If decInsuranceChg <> 0 And objCVout.InsuranceChg <> 0 Then
                        If decInsuranceChg > Abs(objCVout.InsuranceChg) Then
                            mdecPapInsuranceChg = Abs(objCVout.InsuranceChg)
                            decInsuranceChg -= objCVout.InsuranceChg
                        Else
                            mdecPapInsuranceChg = decInsuranceChg
                            decInsuranceChg = 0
                        End If
                        ' The check tests the charge-received account number alongside the
                        ' insurance receivable. The payable passed is the insurance payable, with
                        ' code 5.
                        If mDblCSInterestPayACNo > 0 And mDblInsuranceRecACNo > 0 And mdecPapInsuranceChg > 0 Then
                            If blReceivablePartyDebit Then
                                subGenVoucherFORAB(pobjDaily, mDblInsurancePayACNo, mDblInsuranceRecACNo, mDblCSInterestPayACNo, mdecPapInsuranceChg, 5, intOprId, objActype.BaseType, False, "", False, blReceivablePartyDebit)
                            Else
                                subGenVoucher(pobjDaily, mDblInsurancePayACNo, mDblInsuranceRecACNo, mDblCSInterestPayACNo, mdecPapInsuranceChg, 5, intOprId, objActype.BaseType, 0)
                            End If
                        End If
                    End If
                    ' Continuing the example, with PenalInterestInd7 600 and 500 left, the share
                    ' is the whole 500. The pool becomes zero, so every later bucket is skipped.
                    If decInsuranceChg <> 0 And objCVout.PenalInterestInd7 <> 0 Then
                        If decInsuranceChg > Abs(objCVout.PenalInterestInd7) Then
                            mdecPI7Chg = Abs(objCVout.PenalInterestInd7)
                            decInsuranceChg -= objCVout.PenalInterestInd7
                        Else
                            mdecPI7Chg = decInsuranceChg
                            decInsuranceChg = 0
                        End If
                        ' Posting needs both the interest account numbers and the penal account
                        ' numbers to be set, but only the penal accounts are used, with code 2.
                        If (mDblInterestPayACNo > 0 And mDblInterestRecACNo > 0 And mDblCSInterestRecACNo > 0 And mdecPI7Chg > 0) Then
                            If (mDblPenalIntPayACNo > 0 And mDblPenalIntReceivableACNo > 0 And mDblPenalInterestACNo > 0 And mdecPI7Chg > 0) Then
                                If blReceivablePartyDebit Then
                                    subGenVoucherFORAB(pobjDaily, mDblPenalIntPayACNo, mDblPenalIntReceivableACNo, mDblPenalInterestACNo, mdecPI7Chg, 2, intOprId, objActype.BaseType, False, "", False, blReceivablePartyDebit)
                                Else
                                    subGenVoucher(pobjDaily, mDblPenalIntPayACNo, mDblPenalIntReceivableACNo, mDblPenalInterestACNo, mdecPI7Chg, 2, intOprId, objActype.BaseType, 0)
                                End If
                            End If
                        End If
                    End If
                    'to make the voucher of Int7 of a/c                                
                    If decInsuranceChg <> 0 And objCVout.InterestInd7 <> 0 Then
                        If decInsuranceChg > Abs(objCVout.InterestInd7) Then
                            mdecInt7Chg = Abs(objCVout.InterestInd7)
                            decInsuranceChg -= objCVout.InterestInd7
                        Else
                            mdecInt7Chg = decInsuranceChg
                            decInsuranceChg = 0
                        End If
                        ' InterestInd7 is posted to the interest payable, receivable and received
                        ' accounts with code 1.
                        If (mDblInterestPayACNo > 0 And mDblInterestRecACNo > 0 And mDblCSInterestRecACNo > 0 And mdecInt7Chg > 0) Then

                            If blReceivablePartyDebit Then
                                subGenVoucherFORAB(pobjDaily, mDblInterestPayACNo, mDblInterestRecACNo, mDblCSInterestRecACNo, mdecInt7Chg, 1, intOprId, objActype.BaseType, False, "", False, blReceivablePartyDebit)
                            Else
                                subGenVoucher(pobjDaily, mDblInterestPayACNo, mDblInterestRecACNo, mDblCSInterestRecACNo, mdecInt7Chg, 1, intOprId, objActype.BaseType, 0)
                            End If
                        End If
                    End If

                    ' Base type 5, marked Loan further down, loads the loan record first. Interest
                    ' is applied at transaction only when ApplyIntAtTran = 1 and either
                    ' IntOnEMIBasis = 0 or installment type 1 is on EMI basis.
                    If objActype.BaseType = 5 Then
                        objLoanDetails = New bLoanDetails
                        If objLoanDetails.GetRecord(objCVout.Acno) = True Then
                            blnLoanPresent = True
                        End If
                        If objActype.ApplyIntAtTran = 1 And ((objActype.IntOnEMIBasis = 0) Or (objActype.IntOnEMIBasis = 1 And GetLoanInstallmentType(objCVout.Acno) = 1)) Then
                            ApplyDebitInterestTillDate(objCVout.Acno, objActype.BaseType, dtWorkingDate, decDueInterest, decDuePenal, intOprId, pobjDaily.EntryNode, True, pobjDaily.TDBatchNumber, pobjDaily.scrollid, 0, False, False)
                        End If
                    Else
                        ' Other base types apply interest at transaction whenever ApplyIntAtTran =
                        ' 1, without the EMI checks.
                        If objActype.ApplyIntAtTran = 1 Then
                            ApplyDebitInterestTillDate(objCVout.Acno, objActype.BaseType, dtWorkingDate, decDueInterest, decDuePenal, intOprId, pobjDaily.EntryNode, True, pobjDaily.TDBatchNumber, pobjDaily.scrollid, 0, False, False)
                        End If
                    End If
                    ' For bank nature 16 the due amounts are outstanding due minus recovered, read
                    ' from the loan record loaded above. Example: DueInterest 400 and RecInterest
                    ' 150 give 250.
                    If GetBankNature() = 16 And blnLoanPresent Then
                        decDueInterest = objLoanDetails.DueInterest - objLoanDetails.RecInterest
                        decDuePenal = objLoanDetails.DuePenal - objLoanDetails.RecPenal
                    End If

                    'to make the voucher of Pnl7 of a/c                                
                    If decInsuranceChg <> 0 And decDuePenal <> 0 Then
                        If decInsuranceChg > Abs(decDuePenal) Then
                            decCalcPenalInterest = Abs(decDuePenal)
                            decInsuranceChg -= decDuePenal
                        Else
                            decCalcPenalInterest = decInsuranceChg
                            decInsuranceChg = 0
                        End If
                        If GetBankNature() <> 16 And mDblPenalIntPayACNo > 0 And mDblPenalIntReceivableACNo > 0 And mDblPenalInterestACNo > 0 And decCalcPenalInterest > 0 Then
                            If blReceivablePartyDebit Then
                                subGenVoucherFORAB(pobjDaily, mDblPenalIntPayACNo, mDblPenalIntReceivableACNo, mDblPenalInterestACNo, decCalcPenalInterest, 7, intOprId, objActype.BaseType, False, "", False, blReceivablePartyDebit)
                            Else
                                subGenVoucher(pobjDaily, mDblPenalIntPayACNo, mDblPenalIntReceivableACNo, mDblPenalInterestACNo, decCalcPenalInterest, 7, intOprId, objActype.BaseType, 0)
                            End If
                        End If

                    End If
                    'to make the voucher of due interest of a/c                                
                    If decInsuranceChg <> 0 And decDueInterest <> 0 Then
                        If decInsuranceChg > Abs(decDueInterest) Then
                            decNPAInterestRec1 = Abs(decDueInterest)
                            decInsuranceChg -= decDueInterest
                        Else
                            decNPAInterestRec1 = decInsuranceChg
                            decInsuranceChg = 0
                        End If
                        If GetBankNature() = 11 AndAlso objCVout.NPACode > 1 Then
                            If (mDblCSInterestRecACNo > 0 And mDblNPAReceivableACNo > 0 And mDblNPAPayACNo > 0 And decNPAInterestRec1 > 0) Then
                                If blReceivablePartyDebit Then
                                    subGenVoucherFORAB(pobjDaily, mDblNPAPayACNo, mDblNPAReceivableACNo, mDblCSInterestRecACNo, decNPAInterestRec1, 4, intOprId, objActype.BaseType, False, "", False, blReceivablePartyDebit)
                                Else
                                    subGenVoucher(pobjDaily, mDblNPAPayACNo, mDblNPAReceivableACNo, mDblCSInterestRecACNo, decNPAInterestRec1, 4, intOprId, objActype.BaseType, 0)
                                End If
                            End If
                        ElseIf GetBankNature() <> 16 And mDblInterestPayACNo > 0 And mDblInterestRecACNo > 0 And mDblCSInterestRecACNo > 0 And decNPAInterestRec1 > 0 Then
                            If blReceivablePartyDebit Then
                                subGenVoucherFORAB(pobjDaily, mDblInterestPayACNo, mDblInterestRecACNo, mDblCSInterestRecACNo, decNPAInterestRec1, 6, intOprId, objActype.BaseType, False, "", False, blReceivablePartyDebit)
                            Else
                                subGenVoucher(pobjDaily, mDblInterestPayACNo, mDblInterestRecACNo, mDblCSInterestRecACNo, decNPAInterestRec1, 6, intOprId, objActype.BaseType, 0)
                            End If
                        End If

                    End If
                    'for non performing accounts
                    If decInsuranceChg <> 0 And objCVout.NPAInterest <> 0 Then
                        If decInsuranceChg > Abs(objCVout.NPAInterest) Then
                            mdecNPAInt7Chg = Abs(objCVout.NPAInterest)
                            decInsuranceChg -= objCVout.NPAInterest
                        Else
                            mdecNPAInt7Chg = decInsuranceChg
                            decInsuranceChg = 0
                        End If
                        If (mDblCSInterestRecACNo > 0 And mDblNPAReceivableACNo > 0 And mDblNPAPayACNo > 0 And mdecNPAInt7Chg > 0) Then
                            If blReceivablePartyDebit Then
                                subGenVoucherFORAB(pobjDaily, mDblNPAPayACNo, mDblNPAReceivableACNo, mDblCSInterestRecACNo, mdecNPAInt7Chg, 4, intOprId, objActype.BaseType, False, "", False, blReceivablePartyDebit)

                            Else

                                subGenVoucher(pobjDaily, mDblNPAPayACNo, mDblNPAReceivableACNo, mDblCSInterestRecACNo, mdecNPAInt7Chg, 4, intOprId, objActype.BaseType, 0)
                            End If
                        End If
                    End If
                    'for updating interest/penal int/charges on npa account
                    objCVout.blnNotReqLimitAndFlexi = True
                    ' The account is read again, and the subtractions are applied to that fresh
                    ' copy, not to the one read at the start. Only buckets that are non-zero on
                    ' this read are changed.
                    If objCVout.GetRecord(pobjDaily.AcNo, False) Then
                        ' For bank nature 16 only the Ind7 shares are removed. Other natures also
                        ' remove the due penal and due interest shares from the same fields.
                        If GetBankNature() = 16 Then
                            If mDecCurClosingBal <> 0 And objCVout.PenalInterestInd7 <> 0 Then
                                objCVout.PenalInterestInd7 = objCVout.PenalInterestInd7 - mdecPI7Chg
                            End If
                            If mDecCurClosingBal <> 0 And objCVout.InterestInd7 <> 0 Then
                                objCVout.InterestInd7 = objCVout.InterestInd7 - mdecInt7Chg
                            End If
                        Else
                            If mDecCurClosingBal <> 0 And objCVout.PenalInterestInd7 <> 0 Then
                                objCVout.PenalInterestInd7 = objCVout.PenalInterestInd7 - mdecPI7Chg - decCalcPenalInterest
                            End If
                            If mDecCurClosingBal <> 0 And objCVout.InterestInd7 <> 0 Then
                                objCVout.InterestInd7 = objCVout.InterestInd7 - mdecInt7Chg - decNPAInterestRec1
                            End If
                        End If
                        If mDecCurClosingBal <> 0 And objCVout.UnrecoverCharg <> 0 Then
                            objCVout.UnrecoverCharg = objCVout.UnrecoverCharg - mdecPaperUnrecoverChg
                        End If
                        If mDecCurClosingBal <> 0 And objCVout.InsuranceChg <> 0 Then
                            objCVout.InsuranceChg = objCVout.InsuranceChg - mdecPapInsuranceChg
                        End If
                        If mDecCurClosingBal <> 0 And objCVout.NPAInterest <> 0 Then
                            ' For bank nature 11 with NPACode above 1, the due-interest share was
                            ' posted as NPA, so it is also removed from NPAInterest.
                            If objCVout.NPACode > 1 AndAlso GetBankNature() = 11 Then
                                objCVout.NPAInterest = objCVout.NPAInterest - mdecNPAInt7Chg - decNPAInterestRec1
                            Else
                                objCVout.NPAInterest = objCVout.NPAInterest - mdecNPAInt7Chg

                            End If
                        End If
                        ' Persists the reduced buckets. It runs only when the second read
                        ' succeeds.
                        objCVout.InsertUpdateRecord(DataUpdateEnum.update)
                    End If

                    ' Loan records are read again so that the silent-to-due transfer applies to
                    ' current figures. Silent charges, interest and penal go down, and due
                    ' charges, interest and penal go up by the same shares.
                    If objActype.BaseType = 5 Then  ' Loan
                        objLoanDetails = New bLoanDetails
                        If objLoanDetails.GetRecord(objCVout.Acno) = True Then
                            'for deleting due charges, interest and penal
                            objLoanDetails.DueSilentCharges -= mdecPaperUnrecoverChg
                            ' Bank nature 16 moves only the Ind7 and charge shares. It also lowers
                            ' DuePrinciple by the InterestInd7 share when DuePrinciple is
                            ' non-zero.
                            If GetBankNature() = 16 Then
                                objLoanDetails.DueSilentInterest -= mdecInt7Chg
                                objLoanDetails.DueSilentPenal -= mdecPI7Chg
                                objLoanDetails.DueCharges = objLoanDetails.DueCharges + mdecPaperUnrecoverChg
                                objLoanDetails.DueInterest = objLoanDetails.DueInterest + mdecInt7Chg
                                objLoanDetails.DuePenal = objLoanDetails.DuePenal + mdecPI7Chg
                                If objLoanDetails.DuePrinciple <> 0 Then
                                    objLoanDetails.DuePrinciple -= mdecInt7Chg
                                End If
                            Else
                                objLoanDetails.DueSilentInterest = objLoanDetails.DueSilentInterest - mdecInt7Chg - decNPAInterestRec1
                                objLoanDetails.DueSilentPenal = objLoanDetails.DueSilentPenal - mdecPI7Chg - decCalcPenalInterest
                                If GetBankNature() = 11 Then
                                    ' Only bank nature 11 adds the insurance share to DueCharges.
                                    ' The NPA interest share is added to DueInterest and also
                                    ' counted as recovered interest.
                                    objLoanDetails.DueCharges = objLoanDetails.DueCharges + mdecPaperUnrecoverChg + mdecPapInsuranceChg
                                Else
                                    objLoanDetails.DueCharges = objLoanDetails.DueCharges + mdecPaperUnrecoverChg
                                End If
                                objLoanDetails.DueInterest = objLoanDetails.DueInterest + mdecInt7Chg + decNPAInterestRec1 + mdecNPAInt7Chg
                                objLoanDetails.DuePenal = objLoanDetails.DuePenal + mdecPI7Chg + decCalcPenalInterest
                                If mdecNPAInt7Chg <> 0 Then
                                    objLoanDetails.RecInterest = objLoanDetails.RecInterest + mdecNPAInt7Chg
                                End If
                            End If
                            ' mDecAmount is drawn from the recovery fields in a fixed order:
                            ' charges, penal, interest, then principal. A field is emptied when it
                            ' is smaller than or equal to what remains; otherwise it is reduced
                            ' and the draw stops. Example: 500 against charges 100, penal 150 and
                            ' interest 400 leaves charges 0, penal 0 and interest 150.
                            mDecAmount = mdecPaperUnrecoverChg + mdecPapInsuranceChg + decDueInterest + decDuePenal
                            If mDecAmount > 0 Then
                                If (pobjDaily.LoanRecCharges > 0 And pobjDaily.LoanRecCharges <= mDecAmount) Then
                                    mDecAmount -= pobjDaily.LoanRecCharges
                                    pobjDaily.LoanRecCharges = 0
                                ElseIf (pobjDaily.LoanRecCharges > 0 And pobjDaily.LoanRecCharges > mDecAmount) Then
                                    pobjDaily.LoanRecCharges -= mDecAmount
                                    mDecAmount = 0
                                End If
                            End If
                            If mDecAmount > 0 Then
                                If (pobjDaily.LoanRecPenal > 0 And pobjDaily.LoanRecPenal <= mDecAmount) Then
                                    mDecAmount -= pobjDaily.LoanRecPenal
                                    pobjDaily.LoanRecPenal = 0
                                ElseIf (pobjDaily.LoanRecPenal > 0 And pobjDaily.LoanRecPenal > mDecAmount) Then
                                    pobjDaily.LoanRecPenal -= mDecAmount
                                    mDecAmount = 0
                                End If
                            End If
                            If mDecAmount > 0 Then
                                If (pobjDaily.LoanRecInterest > 0 And pobjDaily.LoanRecInterest <= mDecAmount) Then
                                    mDecAmount -= pobjDaily.LoanRecInterest
                                    pobjDaily.LoanRecInterest = 0
                                ElseIf (pobjDaily.LoanRecInterest > 0 And pobjDaily.LoanRecInterest > mDecAmount) Then
                                    pobjDaily.LoanRecInterest -= mDecAmount
                                    mDecAmount = 0
                                End If
                            End If
                            If mDecAmount > 0 Then
                                If (pobjDaily.LoanRecPrinciple > 0 And pobjDaily.LoanRecPrinciple <= mDecAmount) Then
                                    mDecAmount -= pobjDaily.LoanRecPrinciple
                                    pobjDaily.LoanRecPrinciple = 0
                                ElseIf (pobjDaily.LoanRecPrinciple > 0 And pobjDaily.LoanRecPrinciple > mDecAmount) Then
                                    pobjDaily.LoanRecPrinciple -= mDecAmount
                                    mDecAmount = 0
                                End If
                            End If

                            ' The shares are then added back into their matching recovery fields,
                            ' so the recovery split shows what the vouchers actually covered.
                            pobjDaily.LoanRecPenal = pobjDaily.LoanRecPenal + mdecPI7Chg + decCalcPenalInterest
                            pobjDaily.LoanRecInterest = pobjDaily.LoanRecInterest + mdecInt7Chg + decNPAInterestRec1
                            If GetBankNature() = 11 Then
                                pobjDaily.LoanRecCharges = pobjDaily.LoanRecCharges + mdecPaperUnrecoverChg + mdecPapInsuranceChg
                            Else
                                pobjDaily.LoanRecCharges = pobjDaily.LoanRecCharges + mdecPaperUnrecoverChg
                            End If

                            pobjDaily.LoanDueSilentInterest = pobjDaily.LoanDueSilentInterest + mdecInt7Chg
                            pobjDaily.LoanDueSilentPenal = pobjDaily.LoanDueSilentPenal + mdecPI7Chg
                            pobjDaily.InsuranceChg = pobjDaily.InsuranceChg + mdecPapInsuranceChg
                            'to delete principal
                            If GetBankNature() = 16 Or IsRuleEnable(RuleNo.UpdatePrinciple_56) Then
                                If (pobjDaily.LoanRecPrinciple > 0 And pobjDaily.LoanRecPrinciple <= mdecPI7Chg) Then
                                    pobjDaily.LoanRecPrinciple = 0
                                Else
                                    pobjDaily.LoanRecPrinciple = pobjDaily.LoanRecPrinciple - mdecPI7Chg
                                End If
                                If (pobjDaily.LoanRecPrinciple > 0 And pobjDaily.LoanRecPrinciple <= mdecInt7Chg) Then
                                    pobjDaily.LoanRecPrinciple = 0
                                Else
                                    pobjDaily.LoanRecPrinciple = pobjDaily.LoanRecPrinciple - mdecInt7Chg
                                End If
                                If (pobjDaily.LoanRecPrinciple > 0 And pobjDaily.LoanRecPrinciple <= decDuePenal) Then
                                    pobjDaily.LoanRecPrinciple = 0
                                Else
                                    pobjDaily.LoanRecPrinciple = pobjDaily.LoanRecPrinciple - decDuePenal
                                End If
                            End If
                            ' When principal is still non-zero, the insurance and charge shares
                            ' are added to it. Natures other than 11 also add decDuePenal.
                            If pobjDaily.LoanRecPrinciple <> 0 Then
                                If GetBankNature() = 11 Then
                                    pobjDaily.LoanRecPrinciple = pobjDaily.LoanRecPrinciple + mdecPapInsuranceChg + mdecPaperUnrecoverChg
                                Else
                                    pobjDaily.LoanRecPrinciple = pobjDaily.LoanRecPrinciple + mdecPapInsuranceChg + decDuePenal + mdecPaperUnrecoverChg
                                End If
                            End If
                            ' Saved only when the loan record was found on the second read.
                            objLoanDetails.InsertUpdateRecord(DataUpdateEnum.update)
                        End If
                    End If
                    GenerateInterestRecPayVoucher = True
                End If
            End If
        Catch ex As Exception
            ' Any failure is rethrown as the exception built by LANVOVEXError with the method and
            ' class names. Vouchers posted before the failure are not undone by this method.
            Throw LANVOVEXError(ex, "GenerateInterestRecPayVoucher", "BusinesCommon")
        Finally
            ' Releases the object references whatever the outcome, including on an early Exit
            ' Function.
            objCVout = Nothing
            objActype = Nothing
            objLoanDetails = Nothing
            objloanap = Nothing

        End Try
    End Function
#End Region
End Class
