' Estimates the interest a customer's term deposits will earn, to decide whether TDS applies, and
' reverses a selected set of interest posting vouchers. FindFiscal reads the TDS-liable deposits
' of a customer or TDS group and projects each one's interest. It adds that interest to a running
' total until the total passes the tax limit. IsValidTDScalcForProjection first checks the stored
' yearly tax and fiscal amounts and falls back to FindFiscal. RevertWrongRDIntPostingVouchers
' posts contra vouchers through bDailyTransactions, groups them under one scroll through the
' vlngDailyScrollId field, and logs each voucher so a rerun skips it. The ECS and currency helpers
' each build or fetch a single record.
Imports System.Math
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Exceptions
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient

Partial Public Class bFDInterest_Old
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns iFiscal plus the projected interest of the other matching deposits, but only once
    ''' that total exceeds iTaxLimit. If the loop ends without passing the limit, the result is
    ''' never assigned and the function returns 0, so callers compare the result with the limit
    ''' rather than using it as a sum. pFiscalDate decides which closed deposits are skipped
    ''' outright.
    ''' </summary>
    Public Function FindFiscal(ByVal iFiscal As Decimal, ByVal iTaxLimit As Decimal, _
            ByVal iTDSGroup As Short, ByVal iCustNo As Integer, ByVal pAcno As Double, _
            ByVal pDepositNumber As Short, ByVal pFiscalDate As Date, Optional ByVal pBranchCode As Integer = 0) As Decimal
        Dim rsDeposit As DataTable

        Dim rsData As DataRow
        Dim vintNoOfDays As Integer
        Dim vdatAccountOpeningDate As Date
        Dim vintFrequency As Integer
        Dim vintperiod As Integer
        Dim vintnoofperiods As Integer
        Dim vdecprincipleAmount As Decimal
        Dim vdecfdinterest As Decimal
        Dim dcommon As New DataCommon
        Dim vstrsql As String
        Dim vdatTDSDate As Date
        Dim vdblInterestRate As Decimal
        Dim vstrcustnum As String
        Dim vdatWorkingDt As Date

        Try
            If iTDSGroup <> 0 Then
                ' With a TDS group, every customer in that group with a non-zero itcode is
                ' covered, so the customer filter becomes a subquery; otherwise it is the single
                ' customer number.
                vstrcustnum = "select code from customer where tdsgroup=" & iTDSGroup & " and itcode <> 0 "
                If pBranchCode <> 0 Then
                    vstrcustnum = vstrcustnum & " and Branchcode = " & pBranchCode
                End If
            Else
                vstrcustnum = iCustNo
            End If
            If pBranchCode <> 0 Then
                ' Only deposits are read whose scheme has calculatetds=1 and whose deposit date
                ' (dateofdeposit when present, else depositdate) is on or after the fixed cutoff.
                ' IntRef turns a null interestreference into 0, so the later comparisons never
                ' meet DBNull. Ordering by account and deposit number fixes which deposit triggers
                ' the early exit.
                vstrsql = "select d.*," & dcommon.GetIsNullForSQL & "(d.interestreference,0) as IntRef,a.schemenature from depositmaster d , accounttype a,accounts s" _
                    & " where  a.code=scheme  and  s.acno=d.acno and d.branchcode = " & pBranchCode _
                    & " and d.branchcode = s.branchcode and ((dateofdeposit is not null and dateofdeposit>='01-jul-1995')  " _
                    & " or (dateofdeposit is null and depositdate>='01-jul-1995')) and a.calculatetds=1  " _
                    & " and s.customernumber in(" & vstrcustnum & ") order by d.acno,depositnumber "
            Else
                vstrsql = "select d.*," & dcommon.GetIsNullForSQL & "(d.interestreference,0) as IntRef,a.schemenature from depositmaster d , accounttype a,accounts s" _
                    & " where  a.code=scheme  and  s.acno=d.acno and ((dateofdeposit is not null and dateofdeposit>='01-jul-1995')  " _
                    & " or (dateofdeposit is null and depositdate>='01-jul-1995')) and a.calculatetds=1  " _
                    & " and s.customernumber in(" & vstrcustnum & ") order by d.acno,depositnumber "
            End If

            dcommon.OpenDataTable(vstrsql, rsDeposit, "", True)
            With rsDeposit
                For Each rsData In rsDeposit.Rows
                    ' Closed deposits (status 9) with no closing date, or closed on or before
                    ' pFiscalDate, jump straight to Next and add nothing. A closed deposit with a
                    ' later closing date falls through, but the status test below keeps its
                    ' interest at 0.
                    If rsData("Status") = 9 Then
                        If IsDBNull(rsData("ClosingDate")) Then
                            GoTo FD
                        Else
                            If rsData("ClosingDate") <= pFiscalDate Then
                                GoTo FD
                            End If
                        End If
                    End If
                    ' Reset for each row so that a deposit not projected below adds 0 instead of
                    ' the previous row's interest.
                    vintnoofperiods = 0
                    vdecfdinterest = 0
                    vintNoOfDays = 0
                    ' The deposit identified by pAcno and pDepositNumber is left out, because
                    ' callers have already put its amount into iFiscal.
                    If rsData("Status") <> 9 And (rsData("Acno") <> pAcno Or _
                        rsData("depositnumber") <> pDepositNumber) Then
                        ' InterestFrequency maps to months per period: 1 gives 1, 2 gives 3, 3
                        ' gives 6 and 4 gives 12; any other value falls back to monthly.
                        vintperiod = CInt(rsData("InterestFrequency"))
                        vintFrequency = 1
                        If vintperiod = 2 Then vintFrequency = 3
                        If vintperiod = 3 Then vintFrequency = 6
                        If vintperiod = 4 Then vintFrequency = 12
                        ' Missing provision dates are filled into the in-memory row only: the
                        ' provision date defaults to the deposit date, and the due date to one
                        ' period after it.
                        If IsDBNull(rsData("ProvisionDate")) Then
                            rsData("ProvisionDate") = CDate(rsData("DepositDate"))
                        End If
                        If IsDBNull(rsData("ProvisionDueDate")) Then
                            rsData("ProvisionDueDate") = DateAdd(DateInterval.Month, vintFrequency, CDate(rsData("ProvisionDate")))
                        End If
                        vdblInterestRate = CDec(rsData("InterestRate"))
                        vdatWorkingDt = CDate(rsData("ProvisionDate"))
                        vdatAccountOpeningDate = CDate(rsData("ProvisionDate"))
                        If IsDBNull(rsData("ProvisionDate")) Then
                            rsData("ProvisionDate") = rsData("DepositDate")
                        End If

                        ' Only schemes with SchemeNature F whose maturity still lies after the
                        ' last provision are projected; all others add 0.
                        If CDate(rsData("MaturityDate")) > CDate(rsData("ProvisionDate")) AndAlso rsData("SchemeNature") = "F" Then
                            ' Principal is the deposit less any part withdrawal. For
                            ' InterestIndicator 1, interest credited but not yet paid is added, so
                            ' compounding runs on the grown balance.
                            vdecprincipleAmount = rsData("DepositAmount") - IIf(IsDBNull(rsData("PartWithdrawal")), 0, rsData("PartWithdrawal"))

                            If rsData("InterestIndicator") = 1 Then
                                vdecprincipleAmount = vdecprincipleAmount + IIf(IsDBNull(rsData("InterestAmount")), 0, rsData("InterestAmount")) - IIf(IsDBNull(rsData("InterestPaid")), 0, rsData("InterestPaid"))
                            End If

                            ' A deposit that has matured by the working date contributes its known
                            ' remaining interest: maturity amount, less net principal, less
                            ' interest already recorded, less maturity TDS rounded by RoundOff.
                            If CDate(rsData("MaturityDate")) <= WorkingDate Then
                                vintNoOfDays = DateDiff(DateInterval.Day, CDate(vdatAccountOpeningDate), CDate(rsData("MaturityDate")))
                                If Not IsDBNull(rsData("TDSMaturity")) Then
                                    rsData("TDSMaturity") = RoundOff(rsData("TDSMaturity"), 1)
                                End If
                                vdecfdinterest = rsData("MaturityAmount") - (rsData("DepositAmount") - IIf(IsDBNull(rsData("PartWithdrawal")), 0, rsData("PartWithdrawal"))) - _
                                                IIf(IsDBNull(rsData("InterestAmount")), 0, rsData("InterestAmount")) - IIf(IsDBNull(rsData("TDSMaturity")), 0, rsData("TDSMaturity"))
                            Else
                                ' Whole periods are counted up to IntcalcEndDate when it holds a
                                ' date, otherwise up to the working date.
                                vdatTDSDate = CDate(IIf(IsDate(IntcalcEndDate), IntcalcEndDate, WorkingDate))
                                ' Counts the whole periods after the provision date that end on or
                                ' before that date. Example: quarterly, with the end date 7.5
                                ' months after the provision date: the 3-month and 6-month points
                                ' fit and the 9-month point does not, so vintnoofperiods is 2.
                                Do Until DateAdd(DateInterval.Month, vintnoofperiods * vintFrequency + vintFrequency, vdatAccountOpeningDate) > vdatTDSDate
                                    vintnoofperiods = vintnoofperiods + 1
                                Loop
                                ' When the provision date still equals the deposit date and at
                                ' least one period has passed, the start is moved back one day
                                ' before the periods are added, which makes the broken period one
                                ' day longer.
                                If rsData("DepositDate") = vdatAccountOpeningDate And vintnoofperiods <> 0 Then
                                    vdatAccountOpeningDate = DateAdd(DateInterval.Day, -1, vdatAccountOpeningDate)
                                End If
                                ' The broken period runs from the end of the last whole period to
                                ' the working date, even when IntcalcEndDate set the period count.
                                ' In the example, the start plus 6 months, measured to a working
                                ' date 45 days later, gives 45 days.
                                vdatAccountOpeningDate = DateAdd(DateInterval.Month, vintnoofperiods * vintFrequency, _
                                                vdatAccountOpeningDate)
                                vintNoOfDays = DateDiff(DateInterval.Day, vdatAccountOpeningDate, WorkingDate)
                                'To handle -ive vintNoOfDays
                                If vintNoOfDays < 0 Then vintNoOfDays = 0

                                ' Compound branch: the principal grows at rate*frequency/1200 per
                                ' whole period, then earns simple interest at rate/36500 per day
                                ' on the grown balance. Example: 10000 at 12%, quarterly, 2
                                ' periods and 45 days: 10000*1.03^2-10000 = 609, plus
                                ' 10609*12*45/36500 ≈ 156.96, about 765.96 in all.
                                If rsData("InterestIndicator") = 1 Then
                                    vdecfdinterest = vdecprincipleAmount * (1 + (vintFrequency / 1200) * vdblInterestRate) ^ (vintnoofperiods) - vdecprincipleAmount
                                    vdecfdinterest = vdecfdinterest + (vdecprincipleAmount + vdecfdinterest) * vdblInterestRate * (vintNoOfDays / 36500)
                                ElseIf vintperiod = 1 And rsData("IntRef") = 1 Then
                                    ' Monthly payout with IntRef 1: an amount is built from
                                    ' principal and rate and compounded quarterly for four
                                    ' quarters, keeping only the growth. PPmt for period 1 of 12
                                    ' at rate/1200 with zero present value gives the monthly
                                    ' payment that builds up to that growth, truncated down to six
                                    ' decimals. That monthly figure is multiplied by the months
                                    ' elapsed, plus days*12/365 of a month.
                                    vdecfdinterest = vdecprincipleAmount + (vdblInterestRate * ((vdblInterestRate * 1.036) - (vdblInterestRate / 10.0)) / 3000 * (vdecprincipleAmount / 100.0))
                                    vdecfdinterest = vdecfdinterest * (1 + (vdblInterestRate / 400)) ^ (4) - vdecfdinterest
                                    vdecfdinterest = Int(PPmt(vdblInterestRate / 1200, 1, 12, 0, -vdecfdinterest) * 1000000) / 1000000
                                    vdecfdinterest = (vdecfdinterest * vintnoofperiods * vintFrequency) + ((vdecfdinterest * vintNoOfDays * 12) / 365)
                                ElseIf rsData("IntRef") = 1 Then
                                    ' Simple interest: P*rate*months/1200 for the whole periods
                                    ' plus P*rate*days/36500 for the broken period. Example: 10000
                                    ' at 12%, 2 quarterly periods and 45 days gives 600 + 147.95 =
                                    ' 747.95.
                                    vdecfdinterest = ((vdecprincipleAmount * vdblInterestRate * vintnoofperiods * vintFrequency) / 1200) + ((vdecprincipleAmount * vdblInterestRate * vintNoOfDays) / 36500)


                                Else
                                    ' Deposits with IntRef 0 get the same simple-interest
                                    ' projection as above.
                                    vdecfdinterest = ((vdecprincipleAmount * vdblInterestRate * vintnoofperiods * vintFrequency) / 1200) + ((vdecprincipleAmount * vdblInterestRate * vintNoOfDays) / 36500)
                                End If
                            End If
                        End If
                    End If

                    ' Rows that pass the status check but are not projected add 0 here.
                    iFiscal = iFiscal + vdecfdinterest

                    ' Stops at the first deposit that pushes the total past the limit; the
                    ' remaining rows are not examined.
                    If iFiscal > iTaxLimit Then
                        FindFiscal = iFiscal
                        Exit For
                    End If
FD:
                Next
            End With
            Exit Function
        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError, tagged with the procedure name and
            ' g_modName, as in every method here.
            Throw LANVOVEXError(ex, "FindFiscal", g_modName)
        End Try
    End Function

#Region "validate DEPOSIT before calculation Deposit Interest"

    ''' <summary>
    ''' Reverses the vouchers chosen by the query below. Each row on the fixed account number
    ''' becomes a contra debit. Each row on account type 81 becomes a contra credit plus a cut to
    ''' that deposit's interest figures. Returns True when all rows are done; a failure is rethrown,
    ''' and rows already processed stay logged.
    ''' </summary>
    Public Function RevertWrongRDIntPostingVouchers() As Boolean
        Dim dcommon As New DataCommon
        Dim rsRD As DataTable

        Const THIS_PROC_NAME As String = "RevertWrongRDIntPostingVouchers"
        Dim vstrSql As String
        Dim rsrow As DataRow
        Try
            Dim vobjDepmst As New bDepositMaster
            Dim VDataMst As New dDepositmaster
            ' The tracking table holds each processed voucher's auto number and account, so a
            ' rerun skips what was already reversed.
            If Not dcommon.CheckTableExists("tmpRDWrongPostVCH") Then
                VDataMst.ExecuteStringQuery("Create table tmpRDWrongPostVCH (Auto int ,Acno numeric(15))")
            End If
            ' Selects type 21 rows on account type 81 or on the single fixed account, on the one
            ' fixed date, that are not yet logged. Ordering by auto keeps the postings in their
            ' original sequence.
            vstrSql = " select * from TrnJul2007" & _
                        " where type = 21 and (actype=81 or acno = 9999002001012) and trndate  = '04-Jul-2007'" & _
                        " and auto not in(select auto from tmpRDWrongPostVCH)" & _
                        " order by auto "
            dcommon.OpenDataTable(vstrSql, rsRD, "", True)
            Dim vobjdaily As New bDailyTransactions
            For Each rsrow In rsRD.Rows
                With vobjdaily
                    RaiseEvent InfoMsg("Processing A/c " & rsrow("AcNo") & _
                    " For Amount " & rsrow("Amount"))

                    ' The fixed account's row posts a debit that joins the scroll opened by the
                    ' preceding credits when one is open. It then clears vlngDailyScrollId, so the
                    ' next group of credits starts a new scroll.
                    If rsrow("AcNo") = 9999002001012 Then
                        .TrnType = TransactionTypeEnum.Contra
                        .AcNo = CDbl(rsrow("AcNo"))
                        .DepositNumber = 0
                        .Particulars = " Interest Paid Reversal "
                        .CrDr = TransactionNatureEnum.Debit
                        .DepositNumber = 0
                        .TrnDate = WorkingDate
                        .Amount = CDec(rsrow("Amount"))
                        .VoucherType = VoucherTypesEnum.PaymentVoucher
                        .VoucherTakenFrom = ModuleTypesEnum.TRANSACTIONMODULE
                        .OperatorID = Operator_Renamed
                        .Supervisor = Operator_Renamed
                        .Authorised = 1
                        .BranchCode = CInt(rsrow("BranchCode"))
                        .SystemGenerated = 1
                        .DenominationFlag = DenominationStatusEnum.None
                        .ChequeDate = .TrnDate
                        .TrnProcessType = TransProcessEnum.SystemProcess
                        If vlngDailyScrollId <> 0 Then .ScrollID = vlngDailyScrollId
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                        vlngDailyScrollId = 0
                    Else
                        ' Account type 81 rows post a credit into the current scroll. The first
                        ' successful insert supplies the scroll id and TD batch number that later
                        ' inserts reuse.
                        If rsrow("AcType") = 81 Then

                            .CrDr = TransactionNatureEnum.Credit
                            .DepositNumber = rsrow("DepositNumber")
                            .TrnType = TransactionTypeEnum.Contra
                            .AcNo = CDbl(rsrow("AcNo"))
                            .TrnDate = WorkingDate
                            .Amount = CDec(rsrow("Amount"))
                            .VoucherType = VoucherTypesEnum.PaymentVoucher
                            .VoucherTakenFrom = ModuleTypesEnum.TRANSACTIONMODULE
                            .OperatorID = Operator_Renamed
                            .Supervisor = Operator_Renamed
                            .Authorised = 1
                            .BranchCode = CInt(rsrow("BranchCode"))
                            .Particulars = " Interest Receive Reversal To Int.Paid A/c "
                            .SystemGenerated = 1
                            .DenominationFlag = DenominationStatusEnum.None
                            .Authorised = 1
                            .TrnProcessType = TransProcessEnum.SystemProcess
                            .ScrollID = vlngDailyScrollId
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                If vlngDailyScrollId = 0 Then vlngDailyScrollId = .ScrollID
                                If vlngTDBatchNumber = 0 Then vlngTDBatchNumber = .TDBatchNumber
                                ' Interest amount, accumulated interest and fiscal amount are each
                                ' reduced by the voucher amount but never below 0. Both provision
                                ' dates move to the maturity date, so FindFiscal's
                                ' maturity-after-provision test no longer projects interest for
                                ' this deposit.
                                With vobjDepmst
                                    .GetRecord(CDbl(rsrow("AcNo")), rsrow("DepositNumber"), 0, Nothing, 0, 0)
                                    If (.InterestAmount - rsrow("Amount")) >= 0 Then
                                        .InterestAmount = (.InterestAmount - rsrow("Amount"))
                                    Else : .InterestAmount = 0
                                    End If
                                    .ProvisionDate = .MaturityDate
                                    If (.AccumulateInterest - rsrow("Amount")) >= 0 Then
                                        .AccumulateInterest = (.AccumulateInterest - rsrow("Amount"))
                                    Else : .AccumulateInterest = 0
                                    End If
                                    If (.FiscalAmount - rsrow("Amount")) >= 0 Then
                                        .FiscalAmount = (.FiscalAmount - rsrow("Amount"))
                                    Else : .FiscalAmount = 0
                                    End If
                                    .ProvisionDueDate = .MaturityDate
                                    .InsertUpdateRecord(DataUpdateEnum.Update)
                                End With
                            End If
                        End If
                    End If
                End With
                ' Logged for every row, whichever branch ran or none, and only after the postings,
                ' so a row that fails midway stays unlogged and is picked up again on the next
                ' run.
                VDataMst.ExecuteStringQuery("Insert into tmpRDWrongPostVCH  values(" & rsrow("Auto") & "," & rsrow("AcNo") & ")")
            Next
            VDataMst = Nothing
            RevertWrongRDIntPostingVouchers = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, THIS_PROC_NAME, g_modName)
        End Try
    End Function


#Region "For Checking TaxLimit Exceeding or not while Calculating TDSCalcForProjection"

    ''' <summary>
    ''' Returns True when the customer's deposit interest, including pTDSOnAmount, is found to
    ''' exceed pTaxLimitAmount; any path that sets no result returns False.
    ''' </summary>
    Private Function IsValidTDScalcForProjection(ByVal pAcno As Double, ByVal pDepositNumber As Short, _
                       ByVal pCustomerNo As Integer, ByVal pTDSOnAmount As Decimal, _
                       ByVal pTaxLimitAmount As Decimal, ByVal pTDSGroup As Short, _
                       ByVal pIsCurrentYaer As Boolean) As Boolean
        Dim dcommon As New DataCommon
        Dim vrsAccounts As DataTable
        Dim vdecFiscalAmount As Decimal
        Dim vdatprevioustdscalcperiod As Date
        Dim vobjBankParam As New bBankParameters
        Dim vstrSql As String
        Try
            If pIsCurrentYaer Then
                ' In the current year, any deposit of the customer with non-zero yearlytax settles
                ' the answer as True at once.
                dcommon.OpenDataTable("select Count(*) as total from depositmaster d,accounts a where a.acno=d.acno and a.customernumber = " & pCustomerNo & " and yearlytax<>0", vrsAccounts, "", True)

                If vrsAccounts.Rows.Count <> 0 AndAlso Val(vrsAccounts.Rows(0).Item("total").ToString) <> 0 Then
                    IsValidTDScalcForProjection = True
                Else
                    dcommon = Nothing
                    dcommon = New DataCommon

                    ' Without bank parameters the year end is unknown, so the answer is False.
                    If Not vobjBankParam.GetRecord Then
                        IsValidTDScalcForProjection = False
                    Else
                        ' The previous calculation period is one year before the bank's year-end
                        ' date; it is passed to FindFiscal as the closing-date cut-off.
                        vdatprevioustdscalcperiod = DateAdd(DateInterval.Year, -1, CDate(vobjBankParam.YearEndDate))
                        ' Sums fiscalamount over the customer's deposits past the cutoff that are
                        ' open or were closed on or before the year end (!> means not greater
                        ' than). The isnull wrapper makes an empty set return 0.
                        vstrSql = "select " & dcommon.GetIsNullForSQL & "(sum(fiscalamount),0) FiscalAmount" & _
                          " from depositmaster d,accounts a" & _
                          "  where D.ACNO=A.ACNO AND  A.customernumber= " & pCustomerNo & " and ((dateofdeposit is not null and  dateofdeposit>='01-jul-1995')" & _
                          " or (dateofdeposit is null and depositdate>='01-jul-1995')) " & _
                          " and ((d.status=9 and d.closingdate!>'" & dcommon.GetDateStringForSQL(CDate(vobjBankParam.YearEndDate), False) & "') or d.status<>9)"

                        dcommon.OpenDataTable(vstrSql, vrsAccounts, "", True)

                        If vrsAccounts.Rows.Count <> 0 Then
                            If Val(vrsAccounts.Rows(0).Item("FiscalAmount").ToString) <> 0 Then

                                dcommon = Nothing
                                dcommon = New DataCommon

                                vdecFiscalAmount = Val(vrsAccounts.Rows(0).Item("FiscalAmount").ToString)

                                ' If the stored fiscal total plus this amount already passes the
                                ' limit, no projection is needed. Otherwise FindFiscal projects
                                ' the other deposits, starting from pTDSOnAmount alone.
                                If (vdecFiscalAmount + pTDSOnAmount) > pTaxLimitAmount Then
                                    IsValidTDScalcForProjection = True
                                Else
                                    vdecFiscalAmount = pTDSOnAmount
                                    vdecFiscalAmount = FindFiscal(vdecFiscalAmount, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, vdatprevioustdscalcperiod)
                                    If vdecFiscalAmount > pTaxLimitAmount Then
                                        IsValidTDScalcForProjection = True
                                    End If
                                End If
                            Else
                                vdecFiscalAmount = pTDSOnAmount
                                vdecFiscalAmount = FindFiscal(vdecFiscalAmount, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, vdatprevioustdscalcperiod)
                                If vdecFiscalAmount > pTaxLimitAmount Then
                                    IsValidTDScalcForProjection = True
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' Outside the current year no stored figures are checked, and FindFiscal's
                ' projection decides the answer.
                dcommon = Nothing
                dcommon = New DataCommon
                vdecFiscalAmount = pTDSOnAmount
                vdecFiscalAmount = FindFiscal(vdecFiscalAmount, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, vdatprevioustdscalcperiod)
                If vdecFiscalAmount > pTaxLimitAmount Then
                    IsValidTDScalcForProjection = True
                Else
                    vdecFiscalAmount = pTDSOnAmount
                    vdecFiscalAmount = FindFiscal(vdecFiscalAmount, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, vdatprevioustdscalcperiod)
                    If vdecFiscalAmount > pTaxLimitAmount Then
                        IsValidTDScalcForProjection = True
                    End If
                End If
            End If

            vobjBankParam = Nothing
            dcommon = Nothing
            vrsAccounts = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidTDScalcForProjection", g_modName)
        End Try
    End Function
#End Region
#End Region

#Region "Generate FD Int through ECS"
#Region "GenerateFDIntthroughECS"
    ''' <summary>
    ''' Queues one ECS credit of mIntAmount for the account on the working date. It uses serial
    ''' number 1 and created status, leaves credit and file pending, and sets the same operator as
    ''' maker and supervisor with authorisation already given. Returns the insert result; iDepNo is
    ''' 0 when no deposit number is passed.
    ''' </summary>
    Private Function GenerateFDIntthroughECS _
        (ByVal mECSclientRefNo As Integer, ByVal mAcno As Double, ByVal mBranchCode As Integer, ByVal mIntAmount As Decimal, Optional ByVal iDepNo As Integer = 0) As Boolean
        Const THIS_PROC_NAME As String = "GenerateFDIntthroughECS"
        Dim vobjECSTrn As bECSTransactions
        Try
            vobjECSTrn = New bECSTransactions
            With vobjECSTrn
                .BranchCode = mBranchCode
                .AcNo = mAcno
                .ECSClientAuto = mECSclientRefNo
                .SrNo = 1
                .ECSTrnDate = WorkingDate
                .ECSTransAmount = mIntAmount
                .Status = SSStatusEnum.Created
                .IsCreditGiven = CreditStatusEnum.Pending
                .FileCreated = FileStatusEnum.pending
                .Opr = mvarOperator
                .Spr = mvarOperator
                .Authorised = AuthorisedEnum.Authorised
                .DepNo = iDepNo
                GenerateFDIntthroughECS = .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, THIS_PROC_NAME, g_modName)
        Finally
            vobjECSTrn = Nothing
        End Try
    End Function
#End Region
#End Region

#Region "GetAccountCurrency"

    ''' <summary>
    ''' Fetches the account's currency through dAccounts; errors are rethrown as in the other
    ''' methods.
    ''' </summary>
    Private Function GetAccountCurrency(ByVal pAcno As Double) As String
        Const THIS_PROC_NAME As String = "GetAccountCurrency"
        Dim vClsAccounts As New dAccounts
        Try
            GetAccountCurrency = vClsAccounts.GetAcCurrency(pAcno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, THIS_PROC_NAME, g_modName)
        Finally
            vClsAccounts = Nothing
        End Try
    End Function

#End Region

#Region "Term Deposit Interest Working Events"

#End Region

End Class
