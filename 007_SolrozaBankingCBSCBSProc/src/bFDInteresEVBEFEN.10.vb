' Decides whether deposit interest for a customer crosses a tax limit, reverses a fixed set of
' wrongly posted deposit interest vouchers, queues deposit interest for ECS credit, and looks up
' an account's currency. IsValidTDScalcForProjection first checks deposits already flagged with
' yearly tax or the stored fiscal amounts. Otherwise it calls FindFiscal, which walks the
' customer's or TDS group's deposits and adds projected interest to a running total until the
' total passes the limit. The reversal routine reads one month's transaction table and posts
' offsetting vouchers through bDailyTransactions. It then adjusts bDepositMaster interest fields
' and logs each processed row in a work table, so a rerun skips rows already handled. Failures are
' rethrown through LANVOVEXError with a method label and g_modName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bFDInteresEVBEFEN
    Inherits BusinessCommon


    ''' <summary>
    ''' Starts from iFiscal and adds the projected interest of each qualifying deposit in account
    ''' and deposit-number order. It returns the running total as soon as it exceeds iTaxLimit. If
    ''' the rows run out first, vFinalFiscal is never assigned and the result is zero, which is why
    ''' callers only test the result with "greater than the limit".
    ''' </summary>
    Public Function FindFiscal(ByVal iFiscal As Decimal, ByVal iTaxLimit As Decimal, ByVal iTDSGroup As Short, ByVal iCustNo As Integer, ByVal pAcno As Double, ByVal pDepositNumber As Short, ByVal pFiscalDate As Date) As Decimal
        Dim vFinalFiscal As Decimal
        Dim mdtDetails As DataTable
        Dim enuDetails As System.Collections.IEnumerator
        Dim mdrDetails As DataRow
        Dim mPeriodDays As Integer
        Dim mFrequency As Integer
        Dim mIntAmt As Decimal
        Dim mPeriod As Integer

        Dim mCommon As New DataCommon

        Try
            'To find fiscal year amount
            Dim mStartDate As Date
            Dim mCount As Integer
            Dim mMaturityAmount As Decimal
            Dim mMaturityDate As Date
            Dim mSql As String
            Dim tempCustomer As String
            Dim mIntRate As Decimal

            ' With a TDS group, the IN list becomes a subquery over every customer in that group
            ' with a nonzero itcode; otherwise it is just the single customer number.
            If iTDSGroup <> 0 Then
                tempCustomer = "select code from customer where tdsgroup=" & _
                    iTDSGroup & " and itcode <> 0 "
            Else
                tempCustomer = iCustNo
            End If
            ' IntRef is interestreference with nulls turned into 0, using the null-replacing
            ' function named by GetIsNullForSQL. Rows are limited to schemes with calculatetds=1
            ' and deposits dated on or after 1-Jul-1995, taken from dateofdeposit when present and
            ' from depositdate otherwise.
            mSql = "select d.*," & mCommon.GetIsNullForSQL() & "(d.interestreference,0) as IntRef," & _
             "a.schemenature" & _
             " from depositmaster d , accounttype a,accounts s" & _
             " where  a.code=scheme " & _
             " and  s.acno=d.acno" & _
            " and ((dateofdeposit is not null and dateofdeposit>='01-jul-1995')" & _
            "   or (dateofdeposit is null and depositdate>='01-jul-1995'))" & _
            " and a.calculatetds=1  " & _
            " and s.customernumber in(" & tempCustomer & ") order by d.acno,depositnumber "

            mCommon.OpenDataTable(mSql, mdtDetails, "", True)

            enuDetails = mdtDetails.Rows.GetEnumerator()
            While enuDetails.MoveNext()
                mdrDetails = CType(enuDetails.Current, DataRow)

                ' Closed deposits with no closing date, or closed on or before pFiscalDate, are
                ' skipped without touching the total. Closed deposits that close later fall
                ' through but add zero, because the check below requires an open status.
                If mdrDetails("Status") = 9 Then
                    If IsDBNull(mdrDetails("ClosingDate")) Then    'for A/c has to be Close
                        Continue While
                    ElseIf mdrDetails("ClosingDate") <= pFiscalDate Then
                        Continue While
                    End If
                End If


                ' Reset per row, so any deposit that fails the conditions below adds exactly zero
                ' at the accumulation step.
                mCount = 0
                mIntAmt = 0
                mPeriodDays = 0
                ' The deposit being assessed (pAcno with pDepositNumber) is left out, so its own
                ' interest is not counted twice against the caller's starting amount.
                If mdrDetails("Status") <> 9 And (mdrDetails("Acno") <> pAcno Or mdrDetails("depositnumber") <> pDepositNumber) Then
                    mFrequency = mdrDetails("InterestFrequency") 'interest period in one - three - six - twelve
                    ' Maps the frequency code to months per interest period: 2 gives 3, 3 gives 6,
                    ' 4 gives 12, and any other code gives 1.
                    Select Case mFrequency
                        Case 2
                            mPeriod = 3
                        Case 3
                            mPeriod = 6
                        Case 4
                            mPeriod = 12
                        Case Else
                            mPeriod = 1
                    End Select

                    ' Missing provision dates default to the deposit date, and a missing due date
                    ' to one period later, so the date arithmetic below always has values to work
                    ' with.
                    If IsDBNull(mdrDetails("ProvisionDate")) Then
                        mdrDetails("ProvisionDate") = CDate(mdrDetails("DepositDate"))
                    End If

                    If IsDBNull(mdrDetails("ProvisionDueDate")) Then
                        mdrDetails("ProvisionDueDate") = DateAdd(DateInterval.Month, mPeriod, CDate(mdrDetails("ProvisionDate")))
                    End If
                    mIntRate = CDec(mdrDetails("InterestRate"))
                    mStartDate = CDate(mdrDetails("ProvisionDate"))
                    mMaturityDate = CDate(mdrDetails("ProvisionDate"))

                    If IsDBNull(mdrDetails("ProvisionDate")) Then
                        mdrDetails("ProvisionDate") = mdrDetails("DepositDate")
                    End If
                    ' Only deposits whose maturity lies beyond the last provision date, and only
                    ' schemes of nature "F", get projected interest.
                    If CDate(mdrDetails("MaturityDate")) > CDate(mdrDetails("ProvisionDate")) Then
                        If mdrDetails("SchemeNature") = "F" Then
                            ' Base is deposit amount less part withdrawals. When InterestIndicator
                            ' is 1, the interest amount not yet paid is added, so later
                            ' compounding runs on principal plus unpaid interest.
                            mMaturityAmount = mdrDetails("DepositAmount") - IIf(IsDBNull(mdrDetails("PartWithdrawal")), 0, mdrDetails("PartWithdrawal"))
                            If mdrDetails("InterestIndicator") = 1 Then
                                mMaturityAmount = mMaturityAmount + IIf(IsDBNull(mdrDetails("InterestAmount")), 0, mdrDetails("InterestAmount")) - _
                                    IIf(IsDBNull(mdrDetails("InterestPaid")), 0, mdrDetails("InterestPaid"))
                            End If

                            ' A deposit already matured by WorkingDate takes its interest as the
                            ' stored maturity amount less net principal, interest already recorded
                            ' and rounded TDSMaturity, and skips the projection formulas.
                            If CDate(mdrDetails("MaturityDate")) <= WorkingDate Then
                                mPeriodDays = DateDiff(DateInterval.Day, mMaturityDate, CDate(mdrDetails("MaturityDate")))
                                If Not IsDBNull(mdrDetails("TDSMaturity")) Then
                                    mdrDetails("TDSMaturity") = RoundOff(mdrDetails("TDSMaturity"), 1)
                                End If

                                mIntAmt = mdrDetails("MaturityAmount") - (mdrDetails("DepositAmount") - IIf(IsDBNull(mdrDetails("PartWithdrawal")), 0, mdrDetails("PartWithdrawal"))) - IIf(IsDBNull(mdrDetails("InterestAmount")), 0, mdrDetails("InterestAmount")) - IIf(IsDBNull(mdrDetails("TDSMaturity")), 0, mdrDetails("TDSMaturity"))
                                GoTo SkipTesting
                            End If
                            ' Counts whole periods ending on or before WorkingDate. Example:
                            ' provision 1-Jan, 3-month period, WorkingDate 20-Jul: 1-Apr and 1-Jul
                            ' qualify and 1-Oct does not, so mCount is 2.
                            Do While DateAdd(DateInterval.Month, mCount * mPeriod + mPeriod, mMaturityDate) <= WorkingDate
                                mCount = mCount + 1
                            Loop

                            ' When the provision date is still the deposit date and at least one
                            ' period has passed, the start moves back one day. This makes each
                            ' period end a day earlier and adds one day to the odd-day count.
                            If mdrDetails("DepositDate") = mMaturityDate And Not mCount = 0 Then
                                mMaturityDate = DateAdd(DateInterval.Day, -1, mMaturityDate)
                            End If

                            ' Period end is the start plus all whole periods, and mPeriodDays
                            ' holds the leftover days to WorkingDate. In the example above that is
                            ' 1-Jul, giving 19 days. Negative values are cut to zero.
                            mMaturityDate = DateAdd(DateInterval.Month, mCount * mPeriod, mMaturityDate)
                            mPeriodDays = DateDiff(DateInterval.Day, mMaturityDate, WorkingDate)

                            If mPeriodDays < 0 Then
                                mPeriodDays = 0
                            End If

                            If mdrDetails("InterestIndicator") = 1 Then
                                ' Compounds once per period at rate*months/1200, then adds simple
                                ' interest on principal plus that interest for the odd days on a
                                ' 365-day basis. Example: 10000 at 12% quarterly, mCount 2:
                                ' 10000*1.03^2-10000 = 609, plus 10609*12*19/36500 = about 66.27.
                                mIntAmt = (mMaturityAmount * (1 + (mPeriod / 1200) * mIntRate) ^ (mCount) - mMaturityAmount)
                                mIntAmt = mIntAmt + (mMaturityAmount + mIntAmt) * mIntRate * (mPeriodDays / 36500) ' period days are taken as exact days
                            ElseIf mFrequency = 1 And mdrDetails("IntRef") = 0 Then
                                'The following compounding i (a/m1/m2*m3) i (simple effective rate) m1= no of days
                                mIntAmt = (mMaturityAmount + mIntRate * (mIntRate * 1.036 - mIntRate / 10.0) / 3000 * (mMaturityAmount / 100.0))
                                mIntAmt = (mIntAmt * ((1 + mIntRate / 400) ^ 4) - mIntAmt)
                                ' PPmt at the monthly rate over 12 periods turns that yearly
                                ' amount into a per-month figure. Scaling by 1,000,000, taking Int
                                ' and dividing back cuts it to six decimal places.
                                mIntAmt = Int(PPmt((mIntRate / 1200), 1, 12, 0, -mIntAmt) * 1000000) / 1000000
                                ' The monthly figure is multiplied by the whole months elapsed,
                                ' plus a day share counted as mPeriodDays*12/365 months.
                                mIntAmt = mIntAmt * mCount * mPeriod + (mIntAmt * mPeriodDays * 12 / 365)

                            ElseIf mdrDetails("IntRef") = 1 Then
                                ' With interest reference 1, the span from the provision date to
                                ' the period end uses a 360-day basis and the odd days a 365-day
                                ' basis.
                                mIntAmt = (mMaturityAmount * mIntRate * DateDiff(DateInterval.Day, mStartDate, mMaturityDate) / 36000) + (mMaturityAmount * mIntRate * mPeriodDays / 36500)
                            Else
                                ' Plain simple interest for whole months plus odd days. Example:
                                ' 10000 at 12% over 6 months and 19 days is 600 plus about 62.47.
                                mIntAmt = (mMaturityAmount * mIntRate * mCount * mPeriod / 1200) + (mMaturityAmount * mIntRate * mPeriodDays / 36500)
                            End If
                        End If
SkipTesting:
                    End If
                End If
                iFiscal = iFiscal + mIntAmt

                ' Stops scanning at the first row that pushes the total over the limit; the
                ' remaining deposits are never evaluated.
                If iFiscal > iTaxLimit Then
                    vFinalFiscal = iFiscal
                    GoTo ResumeHere
                End If
            End While
ResumeHere:
            Return vFinalFiscal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForTDSCalculation", g_modName)
        End Try
        'instead of length for 20000 the limit amount is getting compared to find out what is to b taking
    End Function

    ''' <summary>
    ''' Reverses voucher rows of type 21 on one fixed date in TrnJul2007, posted either to a fixed
    ''' account number or to deposit accounts of type 81. The tmpRDWrongPostVCH table records every
    ''' row handled, so an interrupted run can be restarted without posting any reversal twice.
    ''' </summary>
    Public Function RevertWrongRDIntPostingVouchers() As Boolean
        Dim ds As DataTable
        Dim dDepositmaster As dDepositmaster
        Dim iDepositMaster As bDepositMaster
        Dim mCommon As New DataCommon
        Dim iDailyTransactions As bDailyTransactions
        Dim mSql As String

        Try
            iDepositMaster = New bDepositMaster
            dDepositmaster = New dDepositmaster
            'Create the table that records the processed vouchers
            If mCommon.CheckTableExists("tmpRDWrongPostVCH") = False Then
                dDepositmaster.ExecuteStringQuery("Create table tmpRDWrongPostVCH (Auto int ,Acno numeric(15))")
            End If
            'First find out the vouchers that have been posted wrongly to RD Account no

            'Set this MinTrndate before running this program.
            mSql = " select * from TrnJul2007 where type = 21 and (actype=81 or acno = 9999002001012) and trndate  = '04-Jul-2007' and auto not in(select auto from tmpRDWrongPostVCH) order by auto "

            ' Ordering by auto fixes the order in which credit and debit reversals share a scroll
            ' ID through vlngDailyScrollId.
            mCommon.OpenDataTable(mSql, ds, "", True)

            ' One bDailyTransactions instance serves every row, with its properties reassigned
            ' before each insert.
            iDailyTransactions = New bDailyTransactions
            Dim mIntRow As DataRow
            For Each mIntRow In ds.Rows
                RaiseEvent InfoMsg("Processing A/c " & mIntRow.Item("AcNo") & " For Amount " & mIntRow.Item("Amount"))

                'First change the acno to interest paid RDA/c in daily transaction table
                'Set Cr As Dr And Also Enter The Dep No

                If mIntRow.Item("AcNo") = 9999002001012 Then
                    With iDailyTransactions
                        .TrnType = TransactionTypeEnum.Transfer
                        .AcNo = mIntRow.Item("AcNo")
                        .DepositNumber = 0
                        .Particulars = " Interest Paid Reversal "
                        .CrDr = TransactionNatureEnum.Debit
                        .DepositNumber = 0
                        .TrnDate = WorkingDate
                        .Amount = mIntRow.Item("Amount")
                        .VoucherType = VoucherTypesEnum.TransferVoucher
                        .VoucherTakenFrom = ModuleTypesEnum.Daily
                        .OperatorID = Operator_Renamed
                        .Supervisor = Operator_Renamed
                        .Authorised = 1
                        .BranchCode = mIntRow.Item("BranchCode")
                        .SystemGenerated = 1
                        .DenominationFlag = DenominationFlagEnum.AllNotNeeded
                        .ChequeDate = .TrnDate
                        .TrnProcessType = TransProcessEnum.BatchProcessing
                        ' A debit on the fixed account joins the scroll opened by earlier credit
                        ' reversals, then clears vlngDailyScrollId so the next credit starts a new
                        ' scroll.
                        If vlngDailyScrollId <> 0 Then
                            .ScrollID = vlngDailyScrollId
                        End If
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                        vlngDailyScrollId = 0
                    End With
                ElseIf mIntRow.Item("AcType") = 81 Then
                    'convert back to original and delete intpaid entry
                    With iDailyTransactions
                        ' Rows of account type 80 other than the fixed account are reversed as a
                        ' credit to the same deposit number, on WorkingDate rather than the
                        ' original date.
                        .CrDr = TransactionNatureEnum.Credit
                        .DepositNumber = mIntRow.Item("DepositNumber")
                        .TrnType = TransactionTypeEnum.Transfer
                        .AcNo = mIntRow.Item("AcNo")
                        .TrnDate = WorkingDate
                        .Amount = mIntRow.Item("Amount")
                        .VoucherType = VoucherTypesEnum.TransferVoucher
                        .VoucherTakenFrom = ModuleTypesEnum.Daily
                        .OperatorID = Operator_Renamed
                        .Supervisor = Operator_Renamed
                        .Authorised = 1
                        .BranchCode = mIntRow.Item("BranchCode")
                        .Particulars = " Interest Receive Reversal To Int.Paid A/c "
                        .SystemGenerated = 1
                        .DenominationFlag = DenominationFlagEnum.AllNotNeeded
                        .Authorised = 1
                        .TrnProcessType = TransProcessEnum.BatchProcessing
                        ' The first credit runs with scroll ID zero. After a successful insert,
                        ' its assigned scroll ID and TDBatchNumber are kept for the following
                        ' rows.
                        .ScrollID = vlngDailyScrollId
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                            If vlngDailyScrollId = 0 Then
                                vlngDailyScrollId = .ScrollID
                            End If
                            If vlngTDBatchNumber = 0 Then
                                vlngTDBatchNumber = .TDBatchNumber
                            End If
                            'Update the interest Paid In Tabla Also
                            With iDepositMaster
                                .GetRecord(mIntRow.Item("AcNo"), mIntRow.Item("DepositNumber"), TrnFDOptionEnum.NoOption, Nothing, 0, 0)
                                ' Each of InterestAmount, AccumulateInterest and FiscalAmount is
                                ' reduced by the voucher amount but floored at zero. Example: 500
                                ' reduced by 700 becomes 0.
                                If (iDepositMaster.InterestAmount - mIntRow.Item("Amount") >= 0) Then
                                    iDepositMaster.InterestAmount = iDepositMaster.InterestAmount - mIntRow.Item("Amount")
                                Else
                                    iDepositMaster.InterestAmount = 0
                                End If
                                ' Provision date and provision due date are both moved to the
                                ' maturity date before the deposit record is updated.
                                iDepositMaster.ProvisionDate = iDepositMaster.MaturityDate
                                If (iDepositMaster.AccumulateInterest - mIntRow.Item("Amount") >= 0) Then
                                    iDepositMaster.AccumulateInterest = iDepositMaster.AccumulateInterest - mIntRow.Item("Amount")
                                Else
                                    iDepositMaster.AccumulateInterest = 0
                                End If

                                If (iDepositMaster.FiscalAmount - mIntRow.Item("Amount") >= 0) Then
                                    iDepositMaster.FiscalAmount = iDepositMaster.FiscalAmount - mIntRow.Item("Amount")
                                Else
                                    iDepositMaster.FiscalAmount = 0
                                End If
                                iDepositMaster.ProvisionDueDate = iDepositMaster.MaturityDate
                                .InsertUpdateRecord(DataUpdateEnum.Update)
                            End With
                        End If
                    End With
                End If
                ' The row is logged whichever branch ran, including a credit whose insert returned
                ' False, so later runs never pick it up again.
                dDepositmaster.ExecuteStringQuery("Insert into tmpRDWrongPostVCH  values(" & mIntRow.Item("Auto") & "," & mIntRow.Item("AcNo") & ")")

            Next

            dDepositmaster = Nothing
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RevertWrongRDIntPostingVouchers", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Returns True when tax deduction should apply to pTDSOnAmount for this deposit, projecting
    ''' the customer's other deposits through FindFiscal when stored figures do not settle it.
    ''' </summary>
    Private Function IsValidTDScalcForProjection(pAcno As Double, pDepositNumber As Short, _
                                                 pCustomerNo As Integer, pTDSOnAmount As Decimal, _
                                                 pTaxLimitAmount As Decimal, _
                                                 pTDSGroup As Short, _
                                                 pIsCurrentYaer As Boolean) As Boolean
        Dim iCommon As New DataCommon
        Dim mTable As DataTable
        Dim mFiscalAmount As Decimal
        Dim mFiscalDate As Date
        Dim mStrSQL As String
        Dim bPassParam As New bBankParameters

        Try
            If pIsCurrentYaer = True Then
                ' Any deposit of the customer with a nonzero yearlytax decides the current-year
                ' case immediately. COUNT always returns one row, so only the total matters.
                iCommon.OpenDataTable("select Count(*) as total from depositmaster d,accounts a where a.acno=d.acno and a.customernumber = " & pCustomerNo & " and yearlytax<>0", mTable, "", True)
                If mTable.Rows.Count AndAlso Val(mTable.Rows(0).Item("total").ToString) <> 0 Then
                    Return True
                Else

                    iCommon = Nothing
                    iCommon = New DataCommon
                    ' Without bank parameters the current-year check cannot proceed and answers
                    ' False.
                    If bPassParam.GetRecord = False Then
                        Return False
                    Else
                        ' mFiscalDate is one year before the parameter year-end and becomes
                        ' FindFiscal's cutoff for closed deposits.
                        mFiscalDate = DateAdd(DateInterval.Year, -1, bPassParam.YearEndDate)
                        ' Sums stored fiscal amounts of deposits that are open or were closed no
                        ' later than the year-end. The !> operator means "not greater than".
                        mStrSQL = "select " & iCommon.GetIsNullForSQL() & "(sum(fiscalamount),0) FiscalAmount from depositmaster d,accounts a " & _
" where D.ACNO=A.ACNO AND  A.customernumber= " & pCustomerNo & _
" and ((dateofdeposit is not null and  dateofdeposit>='01-jul-1995')" & _
" or (dateofdeposit is null and depositdate>='01-jul-1995')) " & _
" and ((d.status=9 and d.closingdate!>'" & iCommon.GetDateStringForSQL(bPassParam.YearEndDate, False) & "') or d.status<>9)"

                        iCommon.OpenDataTable(mStrSQL, mTable, "", True)

                        If mTable.Rows.Count Then
                            If Val(mTable.Rows(0).Item("FiscalAmount").ToString) <> 0 Then
                                iCommon = Nothing
                                iCommon = New DataCommon
                                mFiscalAmount = CDec(Val(mTable.Rows(0).Item("FiscalAmount").ToString))
                                ' Stored fiscal total plus the new amount over the limit settles
                                ' it. Otherwise the projection starts again from pTDSOnAmount
                                ' alone, without the stored total.
                                If mFiscalAmount + pTDSOnAmount > pTaxLimitAmount Then
                                    Return True
                                Else
                                    mFiscalAmount = pTDSOnAmount
                                    mFiscalAmount = FindFiscal(mFiscalAmount, pTaxLimitAmount, _
                                        pTDSGroup, pCustomerNo, pAcno, pDepositNumber, mFiscalDate)
                                    If mFiscalAmount > pTaxLimitAmount Then
                                        Return True
                                    End If
                                End If
                            Else
                                mFiscalAmount = pTDSOnAmount
                                mFiscalAmount = FindFiscal(mFiscalAmount, pTaxLimitAmount, _
                                    pTDSGroup, pCustomerNo, pAcno, pDepositNumber, mFiscalDate)
                                If mFiscalAmount > pTaxLimitAmount Then
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' In the non-current-year branch mFiscalDate is never set, so FindFiscal receives
                ' the default Date as its closing-date cutoff.
                iCommon = Nothing
                iCommon = New DataCommon
                mFiscalAmount = pTDSOnAmount
                mFiscalAmount = FindFiscal(mFiscalAmount, pTaxLimitAmount, _
                    pTDSGroup, pCustomerNo, pAcno, pDepositNumber, mFiscalDate)
                If mFiscalAmount > pTaxLimitAmount Then
                    Return True
                Else
                    mFiscalAmount = pTDSOnAmount
                    mFiscalAmount = FindFiscal(mFiscalAmount, pTaxLimitAmount, _
                        pTDSGroup, pCustomerNo, pAcno, pDepositNumber, mFiscalDate)
                    If mFiscalAmount > pTaxLimitAmount Then
                        Return True
                    End If
                End If
            End If

            bPassParam = Nothing
            iCommon = Nothing
            mTable = Nothing

            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidTDScalcForProjection", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Inserts one authorised ECS transaction so the interest amount is credited through ECS.
    ''' Serial number is 1, the date is WorkingDate and the operator acts as both maker and
    ''' supervisor. The result of the insert is returned.
    ''' </summary>
    Private Function GenerateFDIntthroughECS(mECSclientRefNo As Integer, mAcno As Double, mBranchCode As Integer, _
                                  mIntAmount As Decimal, Optional ByVal iDepNo As Integer = 0) As Boolean
        Dim mBusLogic As bECSTransactions

        Try
            mBusLogic = New bECSTransactions
            With mBusLogic
                .BranchCode = mBranchCode
                .AcNo = mAcno
                .ECSClientAuto = mECSclientRefNo  'ECSClientAuto
                .SrNo = 1
                .ECSTrnDate = WorkingDate
                .ECSTransAmount = mIntAmount
                ' New entries start with status 1, no credit given and no file created.
                .Status = 1
                .IsCreditGiven = 0
                .FileCreated = 0
                .Opr = mvarOperator
                .Spr = mvarOperator
                .Authorised = 1
                .DepNo = iDepNo
                Return .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateFDIntthroughECS", g_modName)
        Finally
            mBusLogic = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Delegates the currency lookup for the account to dAccounts and wraps any failure with this
    ''' method's label.
    ''' </summary>
    Private Function GetAccountCurrency(pAcno As Double) As String
        Dim mdAccounts As New dAccounts
        Try
            Return mdAccounts.GetAcCurrency(pAcno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountCurrency", g_modName)
        Finally
            mdAccounts = Nothing
        End Try
    End Function
End Class
