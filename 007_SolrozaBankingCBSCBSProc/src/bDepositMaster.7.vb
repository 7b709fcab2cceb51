' Builds a text list of the ledger postings for a deposit-account transaction, one item per
' nonzero amount. VoucherList first looks up the account type's GL account numbers for the
' account's currency. It then runs CalculateValuesForTransaction, which fills the instance's mvar
' amount fields. Finally it walks those fields in a set order and appends one formatted message
' per nonzero amount. Which account each item names depends on two things: whether the deposit is
' overdue, and whether the interest payable account equals the main GL account. The amounts are
' read from instance state, so the calculation has to run before the narration is built, which
' this method does itself.
#Region "Imports"

Imports System.Data.SqlClient
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums

#End Region

Partial Public Class bDepositMaster
    Inherits BusinessCommon
    Implements IDisposable

#Region "Public Functions"

    ''' <summary>
    ''' Returns the narration as items that each end in "|", or an empty string when every listed
    ''' amount is zero. TrnAmount and pExInt go straight to CalculateValuesForTransaction. pExInt is
    ''' 0 when omitted, because Nothing for a Decimal is zero. The amounts read afterwards are the
    ''' instance fields as that call leaves them.
    ''' </summary>
    Public Function VoucherList(ByVal VoucherType As EnumClass.VoucherTypesEnum, ByVal TrnAmount As Decimal, Optional ByVal pExInt As Decimal = Nothing) As String

        Dim Flag As Boolean
        ' GL account numbers are held as Double, and an unset one is 0. The Nothing tests below
        ' are tests for 0, since Nothing for a Double equals 0.
        Dim IntAcNo, IntPayableAcNo, IntPaidAcNo, ChargesReceivableAcno As Double
        Dim ObjAccountType As New bAccountType
        Dim TDSAcNo As Double
        Dim OverDueAcno As Double

        Dim OverdueIntAcno As Double
        Dim currncy As String = ""
        Try
            ObjAccountType = New bAccountType
            ' The same currency picks the account-type record and is passed to the calculation, so
            ' both work in one currency.
            currncy = gAcCurrency(Me.mvarAcno)
            ' When GetRecord returns False, none of the account numbers below are assigned and all
            ' stay 0. The calculation and narration still run, so any item printed then shows 0 as
            ' its account.
            Flag = ObjAccountType.GetRecord(Me(Me.mvarAcno), currncy)

            Dim VoucherNarration As String
            With ObjAccountType
                If Flag Then
                    ' For an overdue deposit, OverdueIntAcno is OverdueIntGLAccount when that is
                    ' set, otherwise OverdueGLAccount.
                    If Me.IsOverdue = True Then
                        IntPayableAcNo = .InterestPayableAccount
                        IntAcNo = .GLAccountNumber
                        OverDueAcno = .OverdueGLAccount
                        ' Both arms apply the same fallback, so this comparison does not change
                        ' OverdueIntAcno. For example, OverdueIntGLAccount 0 and OverdueGLAccount
                        ' 5001 gives 5001 on either path.
                        If ((IntPayableAcNo <> Nothing And IntPayableAcNo = IntAcNo) Or IntPayableAcNo = Nothing) Then
                            If (.OverdueIntGLAccount = Nothing) Then
                                OverdueIntAcno = .OverdueGLAccount
                            Else
                                OverdueIntAcno = .OverdueIntGLAccount
                            End If

                        Else
                            If (.OverdueIntGLAccount = Nothing) Then
                                OverdueIntAcno = .OverdueGLAccount
                            Else
                                OverdueIntAcno = .OverdueIntGLAccount
                            End If
                        End If
                        TDSAcNo = .TDSPayableGLAccount
                        IntPaidAcNo = .InterestPaidAccount
                    Else
                        ' For a deposit that is not overdue, OverdueIntGLAccount is taken as it
                        ' stands, with no fallback, so OverdueIntAcno can be 0 here.
                        IntPayableAcNo = .InterestPayableAccount
                        IntAcNo = .GLAccountNumber
                        OverDueAcno = .OverdueGLAccount
                        OverdueIntAcno = .OverdueIntGLAccount
                        TDSAcNo = .TDSPayableGLAccount
                        IntPaidAcNo = .InterestPaidAccount
                    End If
                    ' Read on both paths. It is used only by the pending-TDS items.
                    ChargesReceivableAcno = .ChargesReceivableAcno
                End If
            End With

            ' Only the copied account numbers are used from here on, so the lookup object is
            ' released before the calculation.
            ObjAccountType = Nothing

            ' Fills the mvar amount fields read below; the third, sixth and seventh arguments are
            ' passed as 0. If this call throws, the Catch rethrows it and no narration is
            ' returned.
            Me.CalculateValuesForTransaction(VoucherType, TrnAmount, 0, currncy, pExInt, 0, 0)

            ' Each appended item is one message followed by "|", so a caller can split on that
            ' character. The last item also ends with "|", which leaves an empty final piece after
            ' a split.
            VoucherNarration = ""


            If Me.IsOverdue Then
                ' When the payable GL equals the main GL, interest credited to or debited from the
                ' account is shown against OverdueIntAcno, not the deposit account. When the two
                ' differ, these two amounts are not shown on this path, and the payable items
                ' further down are used instead.
                If IntPayableAcNo = IntAcNo Then

                    If Me.mvarIntAmtCreditToAc <> 0 Then
                        ' Amounts use the format "#########0.00": no group separators, at least
                        ' one whole digit and two decimals. So 1234.5 prints as 1234.50 and 0.5 as
                        ' 0.50.
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0532"), OverdueIntAcno, VB6.Format(Me.mvarIntAmtCreditToAc, "#########0.00")) & "|"
                    End If

                    If Me.mvarInterestDebitToAccount <> 0 Then
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0533"), OverdueIntAcno, VB6.Format(Me.mvarInterestDebitToAccount, "#########0.00")) & "|"
                    End If

                End If

                ' PL interest items name the interest-paid account. The one exception is the
                ' premature-termination case on the non-overdue path.
                If Me.mvarInterestCreditToPL <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0532"), IntPaidAcNo, VB6.Format(Me.mvarInterestCreditToPL, "#########0.00")) & "|"
                End If

                If Me.mvarInterestDebitToPL <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0533"), IntPaidAcNo, VB6.Format(Me.mvarInterestDebitToPL, "#########0.00")) & "|"
                End If

                ' This item uses fixed English text rather than a resource message.
                ' ChargesReceivableAcno is joined into the text by the default Double-to-string
                ' conversion.
                If mvarTDSCalcRecoverable <> 0 Then
                    VoucherNarration = VoucherNarration & "Pending TDS Amount will be CREDITED in " & ChargesReceivableAcno & " by " & VB6.Format(mvarTDSCalcRecoverable, "#########0.00") & "|"
                End If

                ' On the overdue path, payable credits and debits are shown against OverdueIntAcno
                ' rather than IntPayableAcNo as on the other path. They appear only when the
                ' payable GL differs from the main GL.
                If IntPayableAcNo <> IntAcNo Then
                    ' Providing Payable
                    If Me.mvarInterestCreditToPayable <> 0 Then
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0532"), OverdueIntAcno, VB6.Format(Me.mvarInterestCreditToPayable, "#########0.00")) & "|"
                    End If

                    If Me.mvarInterestDebitToPayable <> 0 Then
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0533"), OverdueIntAcno, VB6.Format(Me.mvarInterestDebitToPayable, "#########0.00")) & "|"
                    End If

                End If

                ' Provision items always name IntPayableAcNo, even when it equals IntAcNo or is 0.
                ' The plain payable items above depend on that comparison; these do not.
                If Me.mvarInterestProvisionCreditToPayable <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0534"), IntPayableAcNo, VB6.Format(Me.mvarInterestProvisionCreditToPayable, "#########0.00")) & "|"
                End If

                If Me.mvarInterestProvisionDebitToPayable <> 0 Then
                    ' Provision credit to payable goes to IntPayableAcNo, and so does the
                    ' matching debit.
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0535"), IntPayableAcNo, VB6.Format(Me.mvarInterestProvisionDebitToPayable, "#########0.00")) & "|"
                End If

                If Me.mvarInterestProvisionCreditToPL <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0534"), IntPaidAcNo, VB6.Format(Me.mvarInterestProvisionCreditToPL, "#########0.00")) & "|"
                End If

                If Me.mvarInterestProvisionDebitToPL <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0535"), IntPaidAcNo, VB6.Format(Me.mvarInterestProvisionDebitToPL, "#########0.00")) & "|"
                End If

                ' The sign chooses the message. A positive excess credit uses Msg0536. A negative
                ' one uses Msg0537 with its absolute value, so -150.25 prints as 150.25 under
                ' Msg0537.
                If Me.mvarExcessInterestCreditToAccount <> 0 Then
                    If Me.mvarExcessInterestCreditToAccount > 0 Then
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0536"), OverdueIntAcno, VB6.Format(Me.mvarExcessInterestCreditToAccount, "#########0.00")) & "|"
                    Else
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0537"), OverdueIntAcno, VB6.Format(Math.Abs(Me.mvarExcessInterestCreditToAccount), "#########0.00")) & "|"
                    End If
                End If

                ' For the PL field the mapping is reversed: positive uses Msg0537 and negative
                ' uses Msg0536. A PL debit of 80 and an account credit of -80 therefore both print
                ' 80 under Msg0537.
                If Me.mvarExcessInterestDebitToPL <> 0 Then
                    If Me.mvarExcessInterestDebitToPL > 0 Then
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0537"), IntPaidAcNo, VB6.Format(Me.mvarExcessInterestDebitToPL, "#########0.00")) & "|"
                    Else
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0536"), IntPaidAcNo, VB6.Format(Math.Abs(Me.mvarExcessInterestDebitToPL), "#########0.00")) & "|"
                    End If
                End If

                ' Same sign rule as the account field. On this path the account is always
                ' OverdueIntAcno, whatever the payable comparison gives.
                If Me.mvarExcessInterestCreditToPayable <> 0 Then
                    If Me.mvarExcessInterestCreditToPayable > 0 Then
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0536"), OverdueIntAcno, VB6.Format(Me.mvarExcessInterestCreditToPayable, "#########0.00")) & "|"
                    Else
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0537"), OverdueIntAcno, VB6.Format(Math.Abs(Me.mvarExcessInterestCreditToPayable), "#########0.00")) & "|"
                    End If

                End If

                ' Till-due interest is shown against OverdueIntAcno. The overdue path prints no
                ' item for mvarInterestDebitToOverdueAccount; only the non-overdue path shows that
                ' field.
                If Me.mvarInterestCreditToOverdueAccount <> 0 Then ' Till due Interest for Overdue
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0532"), OverdueIntAcno, VB6.Format(Me.mvarInterestCreditToOverdueAccount, "#########0.00")) & "|"
                End If

                ' Movements on the overdue GL use Msg0538 for credits and Msg0539 for debits. The
                ' deposit-account items below use the same pair.
                If Me.mvarAmountCreditToOverdueAccount <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0538"), OverDueAcno, VB6.Format(Me.mvarAmountCreditToOverdueAccount, "#########0.00")) & "|"
                End If

                If Me.mvarAmountDebitToOverDueAccount <> 0 Then
                    ' The test is on mvarAmountDebitToOverDueAccount, but the printed amount
                    ' is that value plus NewInterest for BralerixCity and
                    ' mvarAmountDebitCredit for other banks. A nonzero test value can
                    ' therefore print as 0.00.
                    If GetBankNature() = BankNatureEnum.BralerixCity Then
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0539"), OverDueAcno, VB6.Format(Me.mvarAmountDebitToOverDueAccount + Me.NewInterest, "#########0.00")) & "|"
                    Else
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0539"), OverDueAcno, VB6.Format(Me.mvarAmountDebitCredit, "#########0.00")) & "|"
                    End If
                End If

                If Me.mvarAmountCreditToAccount <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0538"), Me.mvarAcno, VB6.Format(Me.mvarAmountCreditToAccount, "#########0.00")) & "|"
                End If

                If Me.mvarAmountDebitToAccount <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0539"), Me.mvarAcno, VB6.Format(Me.mvarAmountDebitToAccount, "#########0.00")) & "|"
                End If

                ' TDS items: Msg0540 for the credit to the TDS payable GL, and Msg0541 for each
                ' debit.
                If Me.mvarTDSCreditToTDSGL <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0540"), TDSAcNo, VB6.Format(Me.mvarTDSCreditToTDSGL, "#########0.00")) & "|"
                End If

                If Me.mvarTDSDebitToAccount <> 0 Then   ' Debit to Account of TDS
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0541"), Me.mvarAcno, VB6.Format(Me.mvarTDSDebitToAccount, "#########0.00")) & "|"
                End If

                ' On this path the TDS debit on the payable side is shown against OverdueIntAcno.
                ' The non-overdue path uses IntPayableAcNo.
                If Me.mvarTDSDebitToPayable <> 0 Then   ' Debit to OverDueA/c of TDS
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0541"), OverdueIntAcno, VB6.Format(Me.mvarTDSDebitToPayable, "#########0.00")) & "|"
                End If

            Else
                ' For NonOverDue

                If IntPayableAcNo = IntAcNo Then

                    ' Unlike the overdue path, interest credited to or debited from the account is
                    ' shown against the deposit account itself.
                    If Me.mvarIntAmtCreditToAc <> 0 Then
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0532"), Me.mvarAcno, VB6.Format(Me.mvarIntAmtCreditToAc, "#########0.00")) & "|"
                    End If

                    If Me.mvarInterestDebitToAccount <> 0 Then
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0533"), Me.mvarAcno, VB6.Format(Me.mvarInterestDebitToAccount, "#########0.00")) & "|"
                    End If

                End If

                '--Caption Changed during Premature Period Terminate----
                If (GetBankNature() = BankNatureEnum.ChalDeposit Or GetBankNature() = BankNatureEnum.Bralerix) And Me.mvarSchemeNature = "D" And NewInterest < 0 And mvarInterestCreditToPL <> 0 Then
                    ' Reached only for ChalDeposit or Bralerix banks, scheme nature "D",
                    ' negative NewInterest and a nonzero PL credit. The PL credit then goes to
                    ' PLACForPenalPremComm instead of the interest-paid account.
                    If Me.mvarInterestCreditToPL <> 0 Then
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0532"), PLACForPenalPremComm, VB6.Format(Me.mvarInterestCreditToPL, "#########0.00")) & "|"
                    End If
                Else
                    ' The usual case: the PL interest credit goes against the interest-paid
                    ' account.
                    If Me.mvarInterestCreditToPL <> 0 Then
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0532"), IntPaidAcNo, VB6.Format(Me.mvarInterestCreditToPL, "#########0.00")) & "|"
                    End If
                End If


                ' A PL debit always names the interest-paid account, even in the
                ' premature-termination case above.
                If Me.mvarInterestDebitToPL <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0533"), IntPaidAcNo, VB6.Format(Me.mvarInterestDebitToPL, "#########0.00")) & "|"
                End If

                If mvarTDSCalcRecoverable <> 0 Then
                    VoucherNarration = VoucherNarration & "Pending TDS Amount will be CREDITED in " & ChargesReceivableAcno & " by " & VB6.Format(mvarTDSCalcRecoverable, "#########0.00") & "|"
                End If


                ' With a separate payable GL, payable credits and debits are shown against
                ' IntPayableAcNo. When the two GLs match, or both are 0 because no record was
                ' loaded, these amounts are not shown at all.
                If IntPayableAcNo <> IntAcNo Then
                    ' Providing Payable

                    If Me.mvarInterestCreditToPayable <> 0 Then
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0532"), IntPayableAcNo, VB6.Format(Me.mvarInterestCreditToPayable, "#########0.00")) & "|"
                    End If

                    If Me.mvarInterestDebitToPayable <> 0 Then
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0533"), IntPayableAcNo, VB6.Format(Me.mvarInterestDebitToPayable, "#########0.00")) & "|"
                    End If

                End If


                If Me.mvarInterestProvisionCreditToPayable <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0534"), IntPayableAcNo, VB6.Format(Me.mvarInterestProvisionCreditToPayable, "#########0.00")) & "|"
                End If

                If Me.mvarInterestProvisionDebitToPayable <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0535"), IntPayableAcNo, VB6.Format(Me.mvarInterestProvisionDebitToPayable, "#########0.00")) & "|"
                End If
                If Me.mvarInterestProvisionCreditToPL <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0534"), IntPaidAcNo, VB6.Format(Me.mvarInterestProvisionCreditToPL, "#########0.00")) & "|"
                End If
                If Me.mvarInterestProvisionDebitToPL <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0535"), IntPaidAcNo, VB6.Format(Me.mvarInterestProvisionDebitToPL, "#########0.00")) & "|"
                End If
                ' Only the excess-interest fields turn their sign into a choice of message. Every
                ' other amount is printed as stored, so a negative value keeps its minus sign.
                If Me.mvarExcessInterestCreditToAccount <> 0 Then
                    If Me.mvarExcessInterestCreditToAccount > 0 Then
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0536"), Me.mvarAcno, VB6.Format(Me.mvarExcessInterestCreditToAccount, "#########0.00")) & "|"
                    Else
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0537"), Me.mvarAcno, VB6.Format(Math.Abs(Me.mvarExcessInterestCreditToAccount), "#########0.00")) & "|"
                    End If
                End If
                If Me.mvarExcessInterestDebitToPL <> 0 Then
                    If Me.mvarExcessInterestDebitToPL > 0 Then
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0537"), IntPaidAcNo, VB6.Format(Me.mvarExcessInterestDebitToPL, "#########0.00")) & "|"
                    Else
                        VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0536"), IntPaidAcNo, VB6.Format(Math.Abs(Me.mvarExcessInterestDebitToPL), "#########0.00")) & "|"
                    End If
                End If
                ' Unlike the account and PL excess fields, the account named here depends on the
                ' payable comparison. It is IntPayableAcNo when that differs from IntAcNo,
                ' otherwise the deposit account. The sign still picks Msg0536 or Msg0537 as above.
                If Me.mvarExcessInterestCreditToPayable <> 0 Then
                    If Me.mvarExcessInterestCreditToPayable > 0 Then
                        If IntPayableAcNo <> IntAcNo Then
                            VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0536"), IntPayableAcNo, VB6.Format(Me.mvarExcessInterestCreditToPayable, "#########0.00")) & "|"
                        Else
                            VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0536"), Me.mvarAcno, VB6.Format(Me.mvarExcessInterestCreditToPayable, "#########0.00")) & "|"
                        End If
                    Else
                        If IntPayableAcNo <> IntAcNo Then
                            VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0537"), IntPayableAcNo, VB6.Format(Math.Abs(Me.mvarExcessInterestCreditToPayable), "#########0.00")) & "|"
                        Else
                            VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0537"), Me.mvarAcno, VB6.Format(Math.Abs(Me.mvarExcessInterestCreditToPayable), "#########0.00")) & "|"
                        End If
                    End If
                End If
                ' Both credit and debit of till-due overdue interest are shown against
                ' OverdueIntAcno. On this path that may be 0 when OverdueIntGLAccount is unset.
                If Me.mvarInterestCreditToOverdueAccount <> 0 Then
                    'Till Due interst on Overdue
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0532"), OverdueIntAcno, VB6.Format(Me.mvarInterestCreditToOverdueAccount, "#########0.00")) & "|"
                End If
                If Me.mvarInterestDebitToOverdueAccount <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0533"), OverdueIntAcno, VB6.Format(Me.mvarInterestDebitToOverdueAccount, "#########0.00")) & "|"
                End If


                If Me.mvarAmountCreditToOverdueAccount <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0538"), OverDueAcno, VB6.Format(Me.mvarAmountCreditToOverdueAccount, "#########0.00")) & "|"
                End If
                ' Unlike the overdue path, the printed amount is the tested field itself, with no
                ' bank-nature adjustment.
                If Me.mvarAmountDebitToOverDueAccount <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0539"), OverDueAcno, VB6.Format(Me.mvarAmountDebitToOverDueAccount, "#########0.00")) & "|"
                End If
                If Me.mvarAmountCreditToAccount <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0538"), Me.mvarAcno, VB6.Format(Me.mvarAmountCreditToAccount, "#########0.00")) & "|"
                End If
                If Me.mvarAmountDebitToAccount <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0539"), Me.mvarAcno, VB6.Format(Me.mvarAmountDebitToAccount, "#########0.00")) & "|"
                End If

                ' Same TDS GL credit as on the overdue path.
                If Me.mvarTDSCreditToTDSGL <> 0 Then
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0540"), TDSAcNo, VB6.Format(Me.mvarTDSCreditToTDSGL, "#########0.00")) & "|"
                End If

                If Me.mvarTDSDebitToAccount <> 0 Then   ' Debit to Account of TDS
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0541"), Me.mvarAcno, VB6.Format(Me.mvarTDSDebitToAccount, "#########0.00")) & "|"
                End If

                ' Uses IntPayableAcNo even when it equals IntAcNo, where the payable credit and
                ' debit items above would have been left out.
                If Me.mvarTDSDebitToPayable <> 0 Then   ' Debit to Payable of TDS
                    VoucherNarration = VoucherNarration & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0541"), IntPayableAcNo, VB6.Format(Me.mvarTDSDebitToPayable, "#########0.00")) & "|"
                End If
            End If

            ' An empty result means every amount this method checks was 0 after the calculation.
            VoucherList = VoucherNarration

            ObjAccountType = Nothing

        Catch Ex As Exception
            ' Every failure, including in the lookup or the calculation, is rethrown through
            ' LANVOVEXError tagged with the method name and g_modName.
            Throw LANVOVEXError(Ex, "VoucherList", g_modName)
        End Try
    End Function

#End Region

End Class
