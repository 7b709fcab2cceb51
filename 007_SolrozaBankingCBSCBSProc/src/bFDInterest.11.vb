' Estimates deposit interest toward a customer's tax limit, and reverses a fixed batch of RD
' interest postings. IsValidTDScalcForProjection decides whether tax deduction applies to one
' deposit. It first looks for deposits that already carry yearly tax, then at the summed stored
' fiscal amounts. Last it calls FindFiscal, which walks the other deposits of the customer or tax
' group and adds an estimated provision for each until a running total passes the limit.
' RevertWrongRDIntPostingVouchers posts reversing vouchers through bDailyTransactions, adjusts
' balances through bDepositMaster and logs each handled transaction so a rerun skips it. Both use
' class-level state such as WorkingDate, IntcalcEndDate, the operator, the node id and the running
' scroll and batch numbers.
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.CBSProc.bBankParameters
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient
Imports Functions.UserRights
Imports Solroza.Banking.CBS.CBSProc.bAccountMaster
Imports iCBSBusiness.bCommon
Imports Solroza.Banking.CBS.CBSProc.bDailyTransactions
Imports iCBSBusiness.bCustomerMaster
Imports iCBSBusiness.bLoanMaster
Partial Public Class bFDInterest
    Inherits BusinessCommon

#Region "Constants and Variables"

#End Region

#Region "Private Functions"


    ''' <summary>
    ''' Adds an estimated interest provision for each qualifying deposit to iFiscal and stops as
    ''' soon as the total exceeds iTaxLimit, returning that total. If the limit is never passed the
    ''' function returns zero, because the result is assigned only on that early exit. Deposits
    ''' belong to the single customer iCustNo, or to every customer in group iTDSGroup with a
    ''' nonzero itcode, optionally limited to pBranchCode. The deposit named by pAcno and
    ''' pDepositNumber adds nothing, so the caller supplies its own amount in iFiscal.
    ''' </summary>
    Public Function FindFiscal(ByVal iFiscal As Decimal, ByVal iTaxLimit As Decimal, ByVal iTDSGroup As Short, ByVal iCustNo As Integer, ByVal pAcno As Double, ByVal pDepositNumber As Short, ByVal pFiscalDate As Date, Optional ByVal pBranchCode As Integer = 0) As Decimal
        '*******************************************************************************
        'Created on                                :  07-March-2003
        '
        '*******************************************************************************
        '   Purpose:    This function will calculate the total amount of Interest provisioned
        '                   from 01-July-1995 to 31-March of the Current Financial Year
        '                   for the given set of Customers or Customer
        '****************************************************************************************
        Dim aRS1 As DataTable
        Dim vProvInt As Decimal
        Dim vDays As Integer
        Dim vLoanAvailed As Decimal
        Dim vInterestRate As Decimal
        Dim provsiondefferedtill As DateTime
        Dim provsiondefferedFrom As DateTime
        Dim vFreq As Integer
        Dim vFreq1 As Integer

        Dim dbComm As New CBSData.DataCommon
        Dim strSQL As String
        Dim strCustomerlist As String
        Dim Counter As Integer

        Try

            ' A nonzero group turns the IN list into a subquery over that group's customers;
            ' otherwise the list is just the one customer number.
            If iTDSGroup <> 0 Then
                strCustomerlist = "select code from customer where tdsgroup=" & CInt(iTDSGroup) & " and itcode <> 0 "
                If pBranchCode <> 0 Then strCustomerlist &= " and Branchcode = " & pBranchCode

            Else
                strCustomerlist = CStr(iCustNo)
            End If

            ' With a branch, deposits are limited to that branch; without one, only deposits whose
            ' provision date is before IntDate are read. Both paths keep deposits dated on or
            ' after a fixed cutoff, in schemes with calculatetds set, and status 9 deposits only
            ' when their ClosingDate is on or after pFiscalDate. Both order by account and deposit
            ' number.
            If pBranchCode <> 0 Then
                strSQL = "select d.*," & dbComm.GetIsNullForSQL & "(d.interestreference,0) as IntRef,a.schemenature from depositmaster d , accounttype a,accounts s where  a.code=scheme  and " _
                        & " s.acno=d.acno and d.branchcode = " & pBranchCode & " and d.branchcode = s.branchcode and (d.Status <>9 " _
                        & " or (d.Status=9 and d.ClosingDate is not null and d.ClosingDate >='" & dbComm.GetDateStringForSQL(pFiscalDate) & "'))" _
                        & " and ((dateofdeposit is not null and dateofdeposit>='01-jul-1995') " _
                        & "  or (dateofdeposit is null and depositdate>='01-jul-1995')) and a.calculatetds=1  " _
                        & " and s.customernumber in(" & strCustomerlist & ") order by d.acno,depositnumber "
            Else
                strSQL = "select d.*," & dbComm.GetIsNullForSQL & "(d.interestreference,0) as IntRef,a.schemenature from depositmaster d , accounttype a,accounts s where  a.code=scheme  and " _
                        & " s.acno=d.acno and " _
                        & " d.provisiondate <'" & dbComm.GetDateStringForSQL(IntDate) & "' " _
                        & " and ((dateofdeposit is not null and dateofdeposit>='01-jul-1995') " _
                        & "  or (dateofdeposit is null and depositdate>='01-jul-1995')) and a.calculatetds=1 " _
                        & " and (d.Status <>9 " _
                        & " or (d.Status=9 and d.ClosingDate is not null and d.ClosingDate >='" & dbComm.GetDateStringForSQL(pFiscalDate) & "'))" _
                        & " and s.customernumber in(" & strCustomerlist & ") order by d.acno,depositnumber "
            End If

            dbComm.OpenDataTable(strSQL, aRS1)

            ' Status 9 rows are rechecked here: those with no ClosingDate, or one not after
            ' pFiscalDate, are skipped, so a ClosingDate equal to pFiscalDate is dropped even
            ' though the query let it through.
            For Each row As DataRow In aRS1.Rows
                'Code Added regarding Account With Status=9 and without ClosingDate
                If row("Status") = 9 Then
                    If IsDBNull(row("ClosingDate")) Then Continue For
                    If (row("ClosingDate") <= pFiscalDate) Then Continue For
                End If
                ' Counter, vProvInt and vDays are reset for every row, so a deposit that gets no
                ' provision below adds zero to the total.
                Counter = 0
                vProvInt = 0
                vDays = 0
                ' Only deposits not in status 9, and other than the caller's own deposit, get a
                ' provision; status 9 rows that survived the check above contribute zero.
                If row("Status") <> 9 And (row("Acno") <> pAcno Or row("depositnumber") <> pDepositNumber) Then
                    ' Maps the frequency code to months per period: code 2 gives 3, code 3 gives
                    ' 6, code 4 gives 12, and any other code gives 1.
                    vFreq = row("InterestFrequency")
                    vFreq1 = 1
                    If vFreq = 2 Then
                        vFreq1 = 3
                    End If
                    If vFreq = 3 Then
                        vFreq1 = 6
                    End If
                    If vFreq = 4 Then
                        vFreq1 = 12
                    End If
                    ' Missing dates get defaults on the row: the provision date becomes the
                    ' deposit date, and the due date is one period later, e.g. provision date plus
                    ' 3 months for code 2.
                    If IsDBNull(row("ProvisionDate")) Then
                        row("ProvisionDate") = CDate(row("DepositDate"))
                    End If
                    If IsDBNull(row("ProvisionDueDate")) Then
                        row("ProvisionDueDate") = DateAdd(DateInterval.Month, vFreq1, CDate(row("ProvisionDate")))
                    End If
                    vInterestRate = row("InterestRate")
                    ' Both variables start at the last provision date; provsiondefferedFrom is
                    ' then moved forward by whole periods below.
                    provsiondefferedtill = row("ProvisionDate")
                    provsiondefferedFrom = row("ProvisionDate")
                    If IsDBNull(row("ProvisionDate")) Then
                        row("ProvisionDate") = row("DepositDate")
                    End If

                    'If Loan is availed and we dont have to provision then the
                    'interest amount is not accumlated unless maturity
                    If CDate(row("MaturityDate")) > CDate(row("ProvisionDate")) AndAlso row("SchemeNature") = "F" Then
                        ' For fixed schemes (SchemeNature F) not yet matured at the provision
                        ' date, the base is the deposit less part withdrawals. When
                        ' InterestIndicator is 1, the base also includes interest booked but not
                        ' yet paid.
                        vLoanAvailed = row("DepositAmount") - IIf(IsDBNull(row("PartWithdrawal")), 0, row("PartWithdrawal"))
                        If row("InterestIndicator") = 1 Then
                            vLoanAvailed = vLoanAvailed + IIf(IsDBNull(row("InterestAmount")), 0, row("InterestAmount")) - IIf(IsDBNull(row("InterestPaid")), 0, row("InterestPaid"))
                        End If
                        'Workingdate should be the filter of Computing the Interest
                        Dim ComuputeDate As Date = IIf(IsDate(IntcalcEndDate), IntcalcEndDate, WorkingDate)
                        ' When the maturity date is on or before the compute date (IntcalcEndDate
                        ' when set, else WorkingDate), the provision is what remains of the
                        ' maturity amount. That is the maturity amount less net principal,
                        ' interest already booked and TDS at maturity, e.g. 11000 less 10000, 600
                        ' and 40 gives 360.
                        If CDate(row("MaturityDate")) <= ComuputeDate Then
                            vDays = DateDiff(DateInterval.Day, provsiondefferedFrom, CDate(row("MaturityDate")))
                            If Not IsDBNull(row("TDSMaturity")) Then
                                row("TDSMaturity") = RoundOff(row("TDSMaturity"), 1)
                            End If
                            vProvInt = row("MaturityAmount") - (row("DepositAmount") - IIf(IsDBNull(row("PartWithdrawal")), 0, row("PartWithdrawal"))) - IIf(IsDBNull(row("InterestAmount")), 0, row("InterestAmount")) - IIf(IsDBNull(row("TDSMaturity")), 0, row("TDSMaturity"))
                        Else
                            ComuputeDate = IIf(IsDate(IntcalcEndDate), IntcalcEndDate, WorkingDate)
                            ' Counts whole periods from the provision date that end on or before
                            ' the compute date. For quarterly periods, if plus 3 and plus 6 months
                            ' fall within it but plus 9 does not, Counter is 2.
                            Do While DateAdd(DateInterval.Month, (Counter * vFreq1 + vFreq1), provsiondefferedFrom) <= ComuputeDate
                                Counter = Counter + 1
                            Loop
                            'Take a day off the provision date if the RD A/c is opened on the
                            'provision date
                            If row("DepositDate") = provsiondefferedFrom _
                                And Counter <> 0 Then provsiondefferedFrom = DateAdd(DateInterval.Day, -1, provsiondefferedFrom)


                            ' Moves the start to the end of the last whole period, after the
                            ' one-day step back when it applies. vDays then covers only the broken
                            ' part of a period up to WorkingDate, and is floored at zero.
                            provsiondefferedFrom = DateAdd(DateInterval.Month, (Counter * vFreq1), provsiondefferedFrom)

                            vDays = DateDiff(DateInterval.Day, provsiondefferedFrom, WorkingDate)
                            If vDays < 0 Then vDays = 0

                            ' InterestIndicator 1 compounds per period: base times (1 +
                            ' months/1200 x rate) to the power Counter, less the base, plus simple
                            ' interest on the grown amount for the leftover days over 36500.
                            ' Example: 10000 at 8 percent quarterly, Counter 2, 10 days gives
                            ' 10000 x 1.02^2 - 10000 = 404, plus 10404 x 8 x 10 / 36500 = 22.80,
                            ' so 426.80.
                            If row("InterestIndicator") = 1 Then
                                'Compund Premature and Maturity(Compund Quaterly Income Interest Paid)
                                vProvInt = (vLoanAvailed) * ((1 + (vFreq1 / 1200) * vInterestRate) ^ Counter) - vLoanAvailed
                                vProvInt = vProvInt + ((vLoanAvailed + vProvInt) * vInterestRate) * (vDays / 36500)
                            ElseIf vFreq = 1 And row("IntRef") = 1 Then
                                'the Interest Balance should be virtual - that is no provision is made.
                                'but for Tax purpose the Provision Amount is loan availed amount
                                'If the Interest is DEFFERED then count the Interest Diffrence as PROVISION
                                '   Diffrence is Compound on Montly Rest and Simple Intreast on Monthly Diffrence (3*4=12)
                                vProvInt = CDec(vLoanAvailed + vInterestRate * (vInterestRate * 1.036 - vInterestRate / 10.0) / 3000 * (vLoanAvailed / 100.0))
                                ' The adjusted base is compounded quarterly over four quarters,
                                ' and only the yearly gain is kept.
                                vProvInt = CDec(vProvInt * ((1 + (vInterestRate / 400)) ^ 4) - vProvInt)
                                ' PPmt gives the principal part of the first of 12 monthly
                                ' payments at rate/1200 on that gain; the result is truncated to
                                ' six decimals as a monthly figure.
                                vProvInt = Int(PPmt(vInterestRate / 1200, 1, 12, 0, -vProvInt) * 1000000) / 1000000
                                ' The monthly figure is multiplied by the elapsed whole months,
                                ' plus vDays x 12 / 365 of a month for the broken period.
                                vProvInt = (vProvInt * Counter * vFreq1) + ((vProvInt * vDays * 12) / 365)
                            Else
                                'FOR Simple Premature and Maturity(Simple Quaterly Calculation)
                                If row("IntRef") = 1 Then
                                    ' Simple interest for whole periods plus leftover days.
                                    ' Example: 10000 at 8 percent quarterly, Counter 2, 10 days
                                    ' gives 10000 x 8 x 6 / 1200 = 400, plus 10000 x 8 x 10 /
                                    ' 36500 = 21.92, so 421.92.
                                    vProvInt = CDec(vLoanAvailed * vInterestRate * Counter * vFreq1 / 1200) + (CDec(vLoanAvailed * vInterestRate * vDays / 36500))
                                Else
                                    vProvInt = CDec(vLoanAvailed * vInterestRate * Counter * vFreq1 / 1200) + (CDec(vLoanAvailed * vInterestRate * vDays / 36500))
                                End If

                            End If
                        End If
                    End If
                End If
                ' The total starts from the caller's amount, so the limit can be passed on the
                ' very first deposit; the loop stops at the first deposit that pushes it over.
                iFiscal = iFiscal + vProvInt
                If iFiscal > iTaxLimit Then
                    FindFiscal = iFiscal
                    Exit For
                End If
            Next
            Exit Function
        Catch ex As Exception
            ' Any error is wrapped with the method and module name by LANVOVEXError and rethrown.
            Throw LANVOVEXError(ex, "FindFiscal", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Reverses selected interest postings from a fixed transaction table, one voucher per row, and
    ''' adjusts the matching deposit balances. Returns True when every selected row is processed;
    ''' otherwise the wrapped exception is rethrown.
    ''' </summary>
    Public Function RevertWrongRDIntPostingVouchers() As Boolean

        Dim aRS As DataTable

        Dim dbComm As New CBSData.DataCommon
        Dim D As dDepositmaster
        Dim DM As bDepositMaster
        Dim DT As bDailyTransactions
        Dim strSql As String

        Try

            DM = New bDepositMaster
            D = New CBSData.dDepositmaster


            ' The tracking table holds the Auto of every transaction already handled; the NOT IN
            ' filter below uses it so a rerun skips those rows.
            If dbComm.CheckTableExists("tmpRDWrongPostVCH") = False Then
                D.ExecuteStringQuery("Create table tmpRDWrongPostVCH (Auto int ,Acno numeric(15))")
            End If

            ' Picks type 21 entries on a fixed date for account type 81 or the fixed account
            ' number, in Auto order, leaving out those already logged.
            strSql = " select * from TrnJul2007 where type = 21 and (actype=81 or acno = 9999002001012) and trndate  = '04-Jul-2007' and auto not in(select auto from tmpRDWrongPostVCH) order by auto "

            dbComm.OpenDataTable(strSql, aRS)
            DT = New bDailyTransactions

            For Each row As DataRow In aRS.Rows
                With DT
                    RaiseEvent InfoMsg("Processing A/c " & row("AcNo") & " For Amount " & row("Amount"))
                    ' For the fixed account, a debit is posted on WorkingDate. It reuses
                    ' vlngDailyScrollId only when that is nonzero, then clears it, so the next
                    ' type 81 row passes zero and takes the scroll number InsertUpdateRecord
                    ' returns.
                    If row("AcNo") = 9999002001012 Then
                        .TrnType = 3
                        .AcNo = row("AcNo")
                        .DepositNumber = 0
                        .Particulars = " Interest Paid Reversal "
                        .CrDr = TransactionNatureEnum.Debit
                        .DepositNumber = 0
                        .TrnDate = WorkingDate
                        .Amount = row("Amount")
                        .VoucherType = VoucherTypesEnum.CreditVoucher
                        .VoucherTakenFrom = ModuleTypesEnum.Accounts
                        .OperatorID = Operator_Renamed
                        .Supervisor = Operator_Renamed
                        .Authorised = 1
                        .BranchCode = row("BranchCode")
                        .SystemGenerated = 1
                        .DenominationFlag = 1
                        .ChequeDate = .TrnDate
                        .TrnProcessType = TransProcessEnum.ProcessEOFY
                        If vlngDailyScrollId <> 0 Then .ScrollID = vlngDailyScrollId
                        .EntryNode = mvarNodeid
                        .AuthorisationNode = mvarNodeid

                        .InsertUpdateRecord(DataUpdateEnum.Insert)

                        vlngDailyScrollId = 0

                    ElseIf row("AcType") = 81 Then
                        ' Type 81 rows post a credit against the deposit itself, carrying the
                        ' current vlngDailyScrollId.
                        .CrDr = TransactionNatureEnum.Credit
                        .DepositNumber = row("DepositNumber")
                        .TrnType = 3
                        .AcNo = row("AcNo")

                        .TrnDate = WorkingDate
                        .Amount = row("Amount")

                        .VoucherType = VoucherTypesEnum.CreditVoucher
                        .VoucherTakenFrom = ModuleTypesEnum.Accounts
                        .OperatorID = Operator_Renamed
                        .Supervisor = Operator_Renamed
                        .Authorised = 1
                        .BranchCode = row("BranchCode")
                        .Particulars = " Interest Receive Reversal To Int.Paid A/c "
                        .SystemGenerated = 1
                        .DenominationFlag = 1
                        .Authorised = 1
                        .TrnProcessType = TransProcessEnum.ProcessEOFY
                        .ScrollID = vlngDailyScrollId
                        .EntryNode = mvarNodeid
                        .AuthorisationNode = mvarNodeid

                        ' Only after the voucher is inserted are the scroll and batch numbers
                        ' captured and the deposit master adjusted. The first nonzero value of
                        ' each is kept for later rows.
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then

                            If vlngDailyScrollId = 0 Then
                                vlngDailyScrollId = .ScrollID
                            End If
                            If vlngTDBatchNumber = 0 Then
                                vlngTDBatchNumber = .TDBatchNumber
                            End If

                            ' Loads the deposit and lowers InterestAmount, AccumulateInterest and
                            ' FiscalAmount by the reversed amount without going below zero, e.g.
                            ' 300 less 500 becomes 0. It sets ProvisionDate and ProvisionDueDate
                            ' to MaturityDate and saves the record.
                            With DM
                                .GetRecord(row("AcNo"), row("DepositNumber"), 0, Nothing, 0, 0)
                                If .InterestAmount - row("Amount") >= 0 Then
                                    .InterestAmount = .InterestAmount - row("Amount")
                                Else
                                    .InterestAmount = 0
                                End If
                                .ProvisionDate = .MaturityDate
                                If .AccumulateInterest - row("Amount") >= 0 Then
                                    .AccumulateInterest = .AccumulateInterest - row("Amount")
                                Else
                                    .AccumulateInterest = 0
                                End If
                                If .FiscalAmount - row("Amount") >= 0 Then
                                    .FiscalAmount = .FiscalAmount - row("Amount")
                                Else
                                    .FiscalAmount = 0
                                End If
                                .ProvisionDueDate = .MaturityDate
                                .InsertUpdateRecord(DataUpdateEnum.Update)
                            End With

                        End If

                    End If
                End With

                ' Every row read is logged, whichever branch ran, so later runs never select it
                ' again.
                D.ExecuteStringQuery("Insert into tmpRDWrongPostVCH  values(" & row("Auto") & "," & row("AcNo") & ")")
            Next

            D = Nothing
            ' Rows logged before an exception stay logged, so a failed run resumes after them.
            RevertWrongRDIntPostingVouchers = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RevertWrongRDIntPostingVouchers", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Returns True when tax deduction should be projected for this deposit, and False otherwise.
    ''' It is True when the customer already has a deposit with nonzero yearlytax, or when stored
    ''' fiscal amounts plus pTDSOnAmount exceed pTaxLimitAmount, or when FindFiscal's running total
    ''' does. pIsCurrentYaer selects whether stored figures are checked first.
    ''' </summary>
    Private Function IsValidTDScalcForProjection(ByVal pAcno As Double, ByVal pDepositNumber As Short, ByVal pCustomerNo As Integer,
                                                 ByVal pTDSOnAmount As Decimal, ByVal pTaxLimitAmount As Decimal, ByVal pTDSGroup As Short,
                                                 ByVal pIsCurrentYaer As Boolean) As Boolean
        '*******************************************************************************
        '   Purpose:    Checking Total Over Due
        '   Version:   1.01
        '   Created on                 :  17-April-04
        '*******************************************************************************

        Dim aRSOverDue As DataTable
        Dim vFiscalAmount As Decimal
        Dim vLastYearEnd As DateTime
        Dim oDBComm As New CBSData.DataCommon
        Dim strSQL As String
        Dim obParam As New bBankParameters

        Try

            If pIsCurrentYaer Then

                'IF Already Added customer in Tax Group then there will be yearlytax on accounts
                oDBComm.OpenDataTable("select Count(*) as total from depositmaster d,accounts a where a.acno=d.acno and a.customernumber = " & pCustomerNo & " and yearlytax<>0", aRSOverDue)
                ' Any deposit of this customer with nonzero yearlytax settles the answer as True
                ' at once.
                If aRSOverDue.Rows.Count <> 0 Then
                    If Val(aRSOverDue.Rows(0)("total").ToString) <> 0 Then
                        IsValidTDScalcForProjection = True
                        Exit Function
                    End If
                End If
                oDBComm = Nothing
                oDBComm = New CBSData.DataCommon

                ' Without bank parameters there is no year end to work from, so the result is
                ' False.
                If obParam.GetRecord() = False Then IsValidTDScalcForProjection = False : Exit Function


                'Changed to calculate Fiscal from the Last Financial year end (CurrentYearStart - 1 =
                'LastYearEnd)
                vLastYearEnd = DateAdd(DateInterval.Year, -1, CDate(obParam.YearEndDate))

                ' vLastYearEnd is one year before the bank's YearEndDate and is the fiscal date
                ' given to FindFiscal. The query sums stored FiscalAmount over the customer's
                ' deposits from the fixed cutoff onward. Status 9 deposits count only if closed on
                ' or before YearEndDate, and the null guard turns an empty sum into 0.
                strSQL = "select " & oDBComm.GetIsNullForSQL & "(sum(fiscalamount),0) FiscalAmount from depositmaster d,accounts a " _
                    & " where D.ACNO=A.ACNO AND " _
                    & " A.customernumber= " & pCustomerNo & " and ((dateofdeposit is not null and  dateofdeposit>='01-jul-1995') or" _
                    & " (dateofdeposit is null and depositdate>='01-jul-1995')) " _
                    & " and ((d.status=9 and d.closingdate!>'" & oDBComm.GetDateStringForSQL(CDate(obParam.YearEndDate)) & "') or d.status<>9)"
                oDBComm.OpenDataTable(strSQL, aRSOverDue)

                If aRSOverDue.Rows.Count <> 0 Then


                    If Val(aRSOverDue.Rows(0)("FiscalAmount").ToString) <> 0 Then

                        oDBComm = Nothing
                        oDBComm = New CBSData.DataCommon

                        vFiscalAmount = Val(aRSOverDue.Rows(0)("FiscalAmount").ToString)

                        ' If the stored total plus the new amount already passes the limit, no
                        ' estimate is needed: 8000 stored plus 3000 against a limit of 10000 gives
                        ' True.
                        If vFiscalAmount + pTDSOnAmount > pTaxLimitAmount Then IsValidTDScalcForProjection = True : Exit Function

                        ' Otherwise FindFiscal starts from pTDSOnAmount alone and adds estimated
                        ' provisions of the other deposits; its result exceeds the limit only when
                        ' it stopped early.
                        vFiscalAmount = pTDSOnAmount
                        vFiscalAmount = FindFiscal(vFiscalAmount, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, vLastYearEnd)

                        If vFiscalAmount > pTaxLimitAmount Then IsValidTDScalcForProjection = True : Exit Function

                    Else

                        'Calculate tax for Fiscal Amounts if the account is made before the
                        'Current YEAREND (such accounts are not in the DB so they are calcualted now)
                        vFiscalAmount = pTDSOnAmount
                        ' With no stored fiscal amount, only FindFiscal's estimate from
                        ' pTDSOnAmount decides.
                        vFiscalAmount = FindFiscal(vFiscalAmount, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, vLastYearEnd)

                        If vFiscalAmount > pTaxLimitAmount Then IsValidTDScalcForProjection = True : Exit Function

                    End If

                End If

            Else

                oDBComm = Nothing
                oDBComm = New CBSData.DataCommon

                ' Outside the current year, yearlytax and stored fiscal amounts are not consulted;
                ' the answer rests on FindFiscal alone.
                vFiscalAmount = pTDSOnAmount
                vFiscalAmount = FindFiscal(vFiscalAmount, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, vLastYearEnd)

                If vFiscalAmount > pTaxLimitAmount Then IsValidTDScalcForProjection = True : Exit Function

                vFiscalAmount = pTDSOnAmount
                vFiscalAmount = FindFiscal(vFiscalAmount, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, vLastYearEnd)

                If vFiscalAmount > pTaxLimitAmount Then IsValidTDScalcForProjection = True : Exit Function

            End If

            obParam = Nothing
            oDBComm = Nothing
            aRSOverDue = Nothing

        Catch ex As Exception
            ' Errors are wrapped with the method and module name and rethrown.
            Throw LANVOVEXError(ex, "IsValidTDScalcForProjection", g_modName)
        End Try

    End Function


#End Region

End Class
