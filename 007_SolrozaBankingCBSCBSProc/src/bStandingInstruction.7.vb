' Builds standing-instruction data for callers by passing priority, unauthorised-priority, date
' and authorisation list requests, and the next auto number, straight to dStandingInstruction, and
' rethrows any failure through LANVOVEXError tagged with a method name. It also splits a repayment
' amount over a loan account's dues into charges, penal, interest, NPA interest and principal.
' FillLoanInfoCommon is the entry point for that split: it zeroes the shared fields vsCharges3,
' vsPenal3, vsInterest3, vsPrincipal3 and vsReceivableNPAInt, then runs either ShowExtraLoanDtl,
' which delegates to FillLoanRepaymentForBRISAREL, or FillLoanInfo. Callers read the split back
' from those fields after the call.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions
Imports System.Configuration

Partial Public Class bStandingInstruction
    Inherits BusinessCommon


#Region "Fill"
    ''' <summary>
    ''' Returns the data layer's table unchanged for this maturity date, debit account and working
    ''' date; any error is rethrown tagged with this method's name.
    ''' </summary>
    Public Function GetPriorityList(ByVal NextMaturityDate As Date, ByVal DebitAcno As Double, _
            ByVal mWorkDate As Date) As DataTable
        Try
            Dim dl As New dStandingInstruction
            Dim mDataTable As DataTable

            mDataTable = dl.GetPriorityList(NextMaturityDate, DebitAcno, mWorkDate)
            Return mDataTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPriorityList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same pass-through shape as GetPriorityList, but reads the unauthorised priority list.
    ''' </summary>
    Public Function GetUnAuthoPriorityList(ByVal NextMaturityDate As Date, ByVal DebitAcno As Double, _
            ByVal mWorkDate As Date) As DataTable
        Try
            Dim dl As New dStandingInstruction
            Dim mDataTable As DataTable

            mDataTable = dl.GetUnAuthoPriorityList(NextMaturityDate, DebitAcno, mWorkDate)
            Return mDataTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoPriorityList", gModuleName)
        End Try
    End Function

    Public Function GetDateList(ByVal DebitAcno As Double, ByVal mWorkDate As Date) As DataTable
        Try
            Dim dl As New dStandingInstruction
            Dim mDataTable As DataTable

            mDataTable = dl.GetDateList(DebitAcno, mWorkDate)
            Return mDataTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDateList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' pSpr defaults to 0 and is forwarded unchanged with the branch.
    ''' </summary>
    Public Function GetAuthoList(ByVal BranchID As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Try
            Dim dl As New dStandingInstruction
            Dim mDataTable As DataTable

            mDataTable = dl.GetAuthoList(BranchID, pSpr)
            Return mDataTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuthoList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Errors raised here are reported under the label "GetNextCode" rather than this method's
    ''' name, which matters when searching logs.
    ''' </summary>
    Public Function GetNextAuto() As Long
        Dim lngCode As Long = 0

        Try
            Dim objData As New dStandingInstruction

            lngCode = objData.GetNextAuto

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextCode", gModuleName)
        End Try

        Return lngCode
    End Function

    Public Function IsRemitBrExists(ByVal lgRemitBr As Integer) As Boolean
        Dim objBank As New bBranchMaster
        Try
            ' The result starts as False, so it is True only when GetRecord returns True for the
            ' given branch code.
            IsRemitBrExists = False
            objBank = New bBranchMaster
            With objBank
                If .GetRecord(lgRemitBr) = True Then
                    IsRemitBrExists = True
                End If
            End With
            objBank = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsRemitBrExists", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' The breakup path runs only when bytGenerateRecPayvch is 1 and either mLoanRepayWithBreakup
    ''' is 1 or the bank nature is 17, 11 or 15. Every other case, such as nature 17 with the flag
    ''' at 0, uses FillLoanInfo.
    ''' </summary>
    Private Sub FillLoanInfoCommon(ByVal bytGenerateRecPayvch As Byte, ByRef pobjAccounts As bAccounts, ByVal pAmount As Decimal, ByVal pWorkingDate As Date, Optional ByVal mLoanRepayWithBreakup As Short = 0)
        Try
            ' Zeroing first keeps values from an earlier account out of this result, including
            ' when FillLoanInfo leaves early because the loan record is missing.
            ClearViewStateForLoan()

            'Get report of Loan Account
            If (mLoanRepayWithBreakup = 1 Or getBankNature = 17 Or getBankNature = 11 Or getBankNature = 15) And bytGenerateRecPayvch = 1 Then
                ShowExtraLoanDtl(pobjAccounts, pAmount, pWorkingDate)                      ' To show the standard repayment format
            Else                                 ' For Core Banking
                FillLoanInfo(pobjAccounts, pAmount)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLoanInfoCommon", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Splits pAmount over net dues from bLoanDetails in the order charges, penal, interest, then
    ''' principal. Each net due is the due amount minus the received amount.
    ''' </summary>
    Private Sub FillLoanInfo(ByRef pobjAccounts As bAccounts, ByVal pAmount As Decimal)
        Try
            Dim lngAcNo As Double
            Dim decAmount As Decimal, mAmount As Decimal
            Dim objLoanDetails As bLoanDetails
            Dim strLoanRepPattern As String = String.Empty

            Dim decDueInstAmt As Decimal
            Dim decDueSilentChg As Decimal
            Dim decDueSilentPen As Decimal
            Dim decDueSilentInt As Decimal
            Dim intDueInst As Integer
            Dim decDueChg As Decimal
            Dim decRecChg As Decimal
            Dim decDueNetChg As Decimal
            Dim decDuePen As Decimal
            Dim decRecPen As Decimal
            Dim decDueNetPen As Decimal
            Dim decDueInt As Decimal
            Dim decRecInt As Decimal
            Dim decDueNetInt As Decimal
            Dim decDuePrcp As Decimal
            Dim decRecPrcp As Decimal
            Dim decDueNetPrcp As Decimal
            Dim decDueTotal As Decimal
            Dim decRecTotal As Decimal
            Dim decDueNetTotal As Decimal

            lngAcNo = pobjAccounts.AcNo
            mAmount = pAmount

            ' Repayment pattern falls back from the loan's own value to the account type's value,
            ' then to "2341" when both are empty.
            strLoanRepPattern = pobjAccounts.LoanDetails.LoanRepPattern
            If strLoanRepPattern = "" Then strLoanRepPattern = pobjAccounts.AccountType.LoanRepPattern
            If strLoanRepPattern = "" Then strLoanRepPattern = "2341"
            objLoanDetails = New bLoanDetails
            With objLoanDetails
                ' When no loan record is found, the message and account number are appended to
                ' ErrorStr and the shared fields are left untouched, which means zero when called
                ' through FillLoanInfoCommon.
                If .GetRecord(lngAcNo) = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.AccountResource, "Msg0001") & "|  " & lngAcNo
                    objLoanDetails = Nothing
                    Exit Sub
                End If
                decDueInstAmt = .InstalmentAmount
                decDueSilentChg = .DueSilentCharges
                decDueSilentPen = .DueSilentPenal
                decDueSilentInt = .DueSilentInterest
                ' Outstanding instalments are the due count minus the paid count.
                intDueInst = .DueInstalment - .PaidInstalment

                decDueChg = .DueCharges
                decRecChg = .RecCharges
                decDueNetChg = .DueCharges - .RecCharges
                ' Negative nets mean more was received than was due; flooring them at zero keeps
                ' an overpaid head from adding to the amount left for later heads.
                If decDueNetChg < 0 Then decDueNetChg = 0

                decDuePen = .DuePenal
                decRecPen = .RecPenal
                decDueNetPen = .DuePenal - .RecPenal
                If decDueNetPen < 0 Then decDueNetPen = 0

                decDueInt = .DueInterest
                decRecInt = .RecInterest
                decDueNetInt = .DueInterest - .RecInterest
                If decDueNetInt < 0 Then decDueNetInt = 0

                decDuePrcp = .DuePrinciple
                decRecPrcp = .RecPrinciple
                ' Unlike the other heads, net principal is not floored here; both branches below
                ' replace it anyway.
                decDueNetPrcp = .DuePrinciple - .RecPrinciple

                'For Loan A/C has IntInd as 1 Or 2, Array E(3) will be populated with Principal only and
                'DueVal(3) txt box of respective rows as entire Cash Voucher Amount
                If (pobjAccounts.AccountMaster.InterestIndDr = 1 Or pobjAccounts.AccountMaster.InterestIndDr = 2) AndAlso GetBankNature() <> 9 Then
                    decDueNetChg = 0
                    decDueNetInt = 0
                    decDueNetPen = 0
                    decDueNetPrcp = mAmount
                Else
                    'If amount is less than net charges, then net principal becomes null
                    If decDueNetChg > mAmount Then decDueNetChg = mAmount
                    decDueTotal = decDueChg - decRecChg - decDueNetChg
                    'If amount is less than net penal, then net principal becomes null
                    If decDueNetPen > mAmount - decDueNetChg Then
                        decDueNetPen = mAmount - decDueNetChg
                        If decDueNetPen < 0 Then decDueNetPen = 0
                    End If
                    decDueTotal = decDuePen - decRecPen - decDueNetPen

                    'If amount is less than net interest, then net principal becomes null
                    If decDueNetInt > mAmount - (decDueNetChg + decDueNetPen) Then
                        decDueNetInt = mAmount - (decDueNetChg + decDueNetPen)
                        If decDueNetInt < 0 Then decDueNetInt = 0
                    End If
                    decDueTotal = decDueInt - decRecInt - decDueNetInt

                    ' Principal takes the remainder, so the four heads always add up to mAmount.
                    decDueNetPrcp = mAmount - (decDueNetChg + decDueNetPen + decDueNetInt)
                    decDueTotal = decDuePrcp - decRecPrcp - decDueNetPrcp

                End If

                ' Results go only to the shared fields, which is how FillLoanInfoCommon's caller
                ' receives them.
                vsCharges3 = decDueNetChg
                vsPenal3 = decDueNetPen
                vsInterest3 = decDueNetInt
                vsPrincipal3 = decDueNetPrcp
            End With
            objLoanDetails = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLoanInfo", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Penal is built from the extra interest plus the extra current interest, and interest from
    ''' past plus current interest, as returned by FillLoanRepaymentForBRISAREL.
    ''' </summary>
    Private Sub ShowExtraLoanDtl(ByRef pObjAccount As bAccounts, ByVal pAmount As Decimal, ByVal pWorkingDate As Date)
        Try
            Dim decDueExtraCurInt As Decimal, decDueCurInt As Decimal, _
                   decRecInsuChg As Decimal, decRecOthCgs As Decimal, decRecExtraInt As Decimal, _
                   decRecInt As Decimal, decRecExtraCurInt As Decimal, decRecCurInt As Decimal, decRecNPAInt As Decimal, decRecPrincipal As Decimal

            Dim mAmount As Decimal

            mAmount = pAmount

            If pObjAccount.BaseType = BaseTypeEnum.CashCredit Then
                ' For cash credit this presets principal to due minus received, but the assignment
                ' after the split replaces it with the recovered principal.
                vsPrincipal3 = pObjAccount.LoanDetails.DuePrinciple - pObjAccount.LoanDetails.RecPrinciple
            ElseIf pObjAccount.BaseType = BaseTypeEnum.LoanAccounts Then
            End If
            ' The split comes back through the ByRef arguments; the Boolean result is not read
            ' here.
            Call FillLoanRepaymentForBRISAREL(pObjAccount.AcNo, mAmount, pObjAccount, decDueExtraCurInt, decDueCurInt, decRecInsuChg, decRecOthCgs, decRecExtraInt, decRecInt, decRecExtraCurInt, decRecCurInt, decRecNPAInt, decRecPrincipal, "", pWorkingDate)
            vsPenal3 = decRecExtraCurInt + decRecExtraInt
            vsInterest3 = decRecCurInt + decRecInt
            vsReceivableNPAInt = decRecNPAInt
            vsPrincipal3 = decRecPrincipal

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowExtraLoanDtl", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Splits the voucher amount over the heads in a fixed order: rebate, other charges, insurance,
    ''' appraisal, penal, interest, loan other charges for MIDETIA, current penal, current
    ''' interest, NPA interest. Whatever remains is principal. Each head takes at most the balance
    ''' left, so once the balance hits zero every later head gets zero. Example: voucher 1000,
    ''' rebate 100, other 50, penal 200, interest 300 and no other dues leaves 350 as principal.
    ''' </summary>
    Private Function FillLoanRepaymentForBRISAREL(ByVal dblAcno As Double, ByVal decVoucherAmount As Decimal, ByVal pObjAccount As bAccounts, ByRef decDueExtraCurrInt As Decimal, ByRef decDueCurrInt As Decimal, ByRef decRecInsuChg As Decimal, ByRef decRecOthChg As Decimal, ByRef decRecExtraInt As Decimal, ByRef decRecInt As Decimal, ByRef decRecExtraCurInt As Decimal, ByRef decRecCurInt As Decimal, ByRef decRecNPAInt As Decimal, ByRef decRecPrincipal As Decimal, ByRef strError As String, ByRef pWorkingDate As Date, Optional ByRef decRecRevInt As Decimal = 0, Optional ByRef decRecAprisalchg As Decimal = 0, Optional ByRef decReceivedLoanRebat As Decimal = 0) As Boolean
        'To Recover Loan
        Dim decTempBal As Decimal = 0
        Try
            Dim decDueCurInt As Decimal, decDueExtraCurInt As Decimal, decNPAInt As Decimal
            Dim decDueChg As Decimal
            Dim decOthChg As Decimal
            Dim decLoanOthChg As Decimal
            Dim decDueInt As Decimal
            Dim decDuePen As Decimal
            Dim decDuePrcp As Decimal
            Dim decApprisalCharges As Decimal

            ' Dues are read from AccountMaster; the incoming value of decRecRevInt is replaced
            ' with the account's rebate before the split starts.
            decDueChg = pObjAccount.AccountMaster.InsuranceChg
            decNPAInt = pObjAccount.AccountMaster.NPAInterest
            decOthChg = pObjAccount.AccountMaster.UnrecoverCharg 'SMS Charges
            decDuePen = pObjAccount.AccountMaster.PenalInterestInd7

            decDueInt = pObjAccount.AccountMaster.InterestInd7
            decRecRevInt = pObjAccount.AccountMaster.RevInterestInd7
            ' Appraisal charges apply only at bank nature 17; appending "" before Val turns a
            ' missing value into 0.
            If GetBankNature() = 17 Then decApprisalCharges = Val(pObjAccount.AccountMaster.BCIssueCharges & "")
            '------------------------Fill Loan Details
            If pObjAccount.BaseType = BaseTypeEnum.CashCredit Then
                ' Principal due comes from LoanDetails for cash credit and from ClearBalance for
                ' loan accounts, and stays 0 for any other base type.
                decDuePrcp = pObjAccount.LoanDetails.DuePrinciple - pObjAccount.LoanDetails.RecPrinciple
                ' For Loan EMI other charges reporting
                If UCase(ConfigurationManager.AppSettings("BankShortName") & "") = "MIDETIA" And pObjAccount.LoanDetails.DueCharges - (pObjAccount.LoanDetails.RecCharges + pObjAccount.AccountMaster.InsuranceChg) > 0 Then
                    decLoanOthChg = pObjAccount.LoanDetails.DueCharges - (pObjAccount.LoanDetails.RecCharges + pObjAccount.AccountMaster.InsuranceChg)
                End If
            ElseIf pObjAccount.BaseType = BaseTypeEnum.LoanAccounts Then
                decDuePrcp = pObjAccount.AccountMaster.ClearBalance
            End If

            ' decTempBal is the running balance that every head below draws from.
            decTempBal = decVoucherAmount

            ' Rebate  Received

            If decRecRevInt > decTempBal Then
                decRecRevInt = decTempBal
                decTempBal = 0
            Else
                decTempBal = decTempBal - decRecRevInt
            End If

            'Charges Received
            If decOthChg > decTempBal Then
                decOthChg = decTempBal
                decTempBal = 0
            Else
                decTempBal = decTempBal - decOthChg
            End If
            decRecOthChg = decOthChg
            'Insurance Charge Received
            If decDueChg > decTempBal Then
                decDueChg = decTempBal
                decTempBal = 0
            Else
                decTempBal = decTempBal - decDueChg
            End If
            decRecInsuChg = decDueChg
            'Appraisal Charge Received
            If decApprisalCharges > decTempBal Then
                decApprisalCharges = decTempBal
                decTempBal = 0
            Else
                decTempBal = decTempBal - decApprisalCharges
            End If
            decRecAprisalchg = decApprisalCharges
            'Penal Interest Receipt
            If decDuePen > decTempBal Then
                decDuePen = decTempBal
                decTempBal = 0
            Else
                decTempBal = decTempBal - decDuePen
            End If
            decRecExtraInt = decDuePen
            'Interest Received
            If decDueInt > decTempBal Then
                decDueInt = decTempBal
                decTempBal = 0
            Else
                decTempBal = decTempBal - decDueInt
            End If
            decRecInt = decDueInt


            ' For MIDETIA the loan's other charges are also written straight to vsCharges3, after
            ' interest and before current interest.
            If UCase(ConfigurationManager.AppSettings("BankShortName") & "") = "MIDETIA" Then
                If decLoanOthChg > decTempBal Then
                    decLoanOthChg = decTempBal
                    vsCharges3 = decTempBal
                    decTempBal = 0
                Else
                    decTempBal = decTempBal - decLoanOthChg
                    vsCharges3 = decLoanOthChg
                End If
            End If

            ' Interest is applied up to pWorkingDate only if ApplyIntAtTran is 1 and some balance
            ' remains. Cash credit types also need IntOnEMIBasis 0, or IntOnEMIBasis 1 with
            ' InstallmentType 1, since And binds tighter than Or.
            If pObjAccount.AccountType.BaseType = BaseTypeEnum.CashCredit Then
                If pObjAccount.AccountType.ApplyIntAtTran = 1 And decTempBal > 0 And (pObjAccount.AccountType.IntOnEMIBasis = 0 Or pObjAccount.AccountType.IntOnEMIBasis = 1 And pObjAccount.LoanDetails.InstallmentType = 1) Then
                    pObjAccount.ApplyDebitInterestTillDate(pObjAccount.AcNo, pObjAccount.BaseType, pWorkingDate, decDueCurInt, decDueExtraCurInt, 0, 0, False, 0, 0, 0, False, False) 'Applying interest
                    ' The locals are copied to the ByRef outputs so the caller sees the current
                    ' interest due.
                    decDueExtraCurrInt = decDueExtraCurInt
                    decDueCurrInt = decDueCurInt
                End If
            ElseIf pObjAccount.AccountType.ApplyIntAtTran = 1 And decTempBal > 0 Then
                pObjAccount.ApplyDebitInterestTillDate(pObjAccount.AcNo, pObjAccount.BaseType, pWorkingDate, decDueCurInt, decDueExtraCurInt, 0, 0, False, 0, 0, 0, False, False) 'Applying interest
                decDueExtraCurrInt = decDueExtraCurInt
                decDueCurrInt = decDueCurInt
            End If

            ' At bank nature 15 the locals take the outputs' current values. Those are the
            ' caller's incoming values when no interest was applied, so those values are used as
            ' the current dues instead of zero.
            If GetBankNature() = 15 Then
                decDueExtraCurInt = decDueExtraCurrInt
                decDueCurInt = decDueCurrInt
            End If

            ' For other natures the outputs are overwritten with the locals, which stay 0 when
            ' interest was not applied.
            decDueExtraCurrInt = decDueExtraCurInt
            decDueCurrInt = decDueCurInt
            If decDueExtraCurInt > decTempBal Then
                decDueExtraCurInt = decTempBal
                decTempBal = 0
            Else
                decTempBal = decTempBal - decDueExtraCurInt
            End If
            ' Extra current interest is recovered before current interest, and NPA interest after
            ' both.
            decRecExtraCurInt = decDueExtraCurInt

            If decDueCurInt > decTempBal Then
                decDueCurInt = decTempBal
                decTempBal = 0
            Else
                decTempBal = decTempBal - decDueCurInt
            End If
            decRecCurInt = decDueCurInt

            If decNPAInt > decTempBal Then
                decNPAInt = decTempBal
                decTempBal = 0
            Else
                decTempBal = decTempBal - decNPAInt
            End If
            decRecNPAInt = decNPAInt
            ' Principal is whatever balance remains, with no cap at the principal due computed
            ' above.
            decRecPrincipal = decTempBal

            ' The Boolean result is never assigned, so the function returns False.
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLoanRepaymentForBRISAREL", gModuleName)
        Finally
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Resets all five shared outputs of the loan split. It must run before either fill path,
    ''' because FillLoanInfo can return without writing them and ShowExtraLoanDtl does not write
    ''' vsCharges3.
    ''' </summary>
    Private Sub ClearViewStateForLoan()
        vsCharges3 = 0
        vsPenal3 = 0
        vsInterest3 = 0
        vsPrincipal3 = 0
        vsReceivableNPAInt = 0
    End Sub

End Class
