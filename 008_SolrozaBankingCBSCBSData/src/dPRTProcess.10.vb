' Builds report queries over term deposits and liens by assembling SQL text from its parameters,
' runs each through OpenDataTable and returns the resulting DataTable. Both functions follow the
' same sequence: a column list, then regional-date columns looked up in RegionDateMst or empty
' placeholders with the same aliases, then a FROM/WHERE clause chosen by flags, a range on account
' or customer number, a date window and a branch filter that is skipped for the head-office branch
' code. Database-specific text comes from GetIsNullForSQL and GetDateStringForSQL, and any
' exception is rethrown through LANVOVEXError tagged with the procedure name.
Imports System.Data
Imports System.Data.OracleClient
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums

Partial Public Class dPRTProcess
    Inherits clsCommon

    ''' <summary>
    ''' Returns one row per lien, joined with its account, customer, optional deposit record and
    ''' optional limit on the account the lien is for. ind picks the date window: 1 filters on
    ''' cancel date, 0 on noting date, and any other value applies no date filter, so Stdate and
    ''' EndDate are then ignored. CustInd "A" (any case) makes StAcno..EndAcno an account range,
    ''' otherwise a customer-code range.
    ''' </summary>
    Public Function GetLienCancel(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, _
                                   ByVal EndAcno As Double, ByVal WorkingDate As Date, _
                                   ByVal ind As Integer, _
                                   Optional ByVal Stdate As Date = #12:00:00 AM#, Optional ByVal EndDate As Date = #12:00:00 AM#, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal pOdAcAddress As Boolean = False) As DataTable

        ' Passed to LANVOVEXError so a failure names the procedure it came from.
        Const ProcName As String = "GetLienCancel"
        Try
            Dim SqlStr As String = ""
            ' LienForAccount and the limit amount go through the null-replacement function, so a
            ' lien with no secured account or no limit row reports 0 rather than null.
            SqlStr = "select s.acno as macno, c.Code as mcode, s.BranchCode as mbrcode, c.CustomerType as mctype, " & _
                 "c.Title as mtitl, s.Name as mname, c.ShortName as mshortname, c.Sex as msex, c.ResAddress1 as madd1, " & _
                 "c.ResAddress2 as madd2, c.ResAddress3 as madd3, c.ResCity as mcity, c.ResPin mpin," & _
                 "c.ResPhone1 as mphone ,c.ResPhone2 as mphone2, c.ResFax as mFax, " & _
                 "c.Office as moffice, c.Designation as mdesc, c.OfficeAddress1 as moadd1, c.OfficeAddress2 as moadd2, " & _
                 "c.OfficeAddress3 as moadd3, c.OffCity as mocity,c.OffPin as mopin, " & _
                 "c.OffPhone1 as mophone1, c.OffPhone2 as mopone2, c.OffFax as mofax,s.openingdate as opdate, " & _
                 "l.depositnumber as mdepno,notingdate aS mnotingDt, l.effectivedate as mLEffDt,referancenumber as mRefNo, " & _
                 "l.amount as mlien,remark as mLRem,canceldate mLCancDate,cancelremark as mLCancRemark, " & _
                 "am.ReceiptNumber as mrecptno,am.DepositAmount as mdepamt,am.DepositDate as mdepdate, " & _
                 "am.PeriodMonth as mPerMonth,am.PeriodDays as mPerDay, am.InterestRate as mIntRate,am.InterestAmount as mIntAmt, " & _
                 "am.MaturityAmount as mMatAmt, am.MaturityDate as mMatDt, am.InstallmentFrequency as mInstFrq, " & _
                 "am.InstallmentAmount as mInstAmt, am.DueInstallament as mDueInst, am.PaidInstallment as mPaidInst, " & _
                 "s.CurrencyCode, " & _
                 "am.InstallmentPaidDate as mInstPdDt, am.InstallmentDueDate as mInstDuDt," & _
                  GetIsNullForSQL() & "(l.LienForAccount,0)  as LienForAccount," & _
                GetIsNullForSQL() & "(la.Amount,0) as limitamount "
            ' Each regional date is a scalar subquery matched on the exact date; a date with no
            ' RegionDateMst row yields null, and a date with two rows makes the subquery fail.
            If mShowSecondDate Then
                SqlStr = SqlStr & " , (Select RegionDate From RegionDateMst where EnglishDate = s.openingdate) as oopdate " & _
                 " , (Select RegionDate From RegionDateMst where EnglishDate = notingdate) aS omnotingDt " & _
                 " , (Select RegionDate From RegionDateMst where EnglishDate = effectivedate) as omLEffDt " & _
                 " , (Select RegionDate From RegionDateMst where EnglishDate = canceldate) as omLCancDate " & _
                 " , (Select RegionDate From RegionDateMst where EnglishDate = am.DepositDate) as omdepdate " & _
                 " , (Select RegionDate From RegionDateMst where EnglishDate = am.MaturityDate) as omMatDt " & _
                 " , (Select RegionDate From RegionDateMst where EnglishDate = am.InstallmentPaidDate) as omInstPdDt " & _
                 " , (Select RegionDate From RegionDateMst where EnglishDate = am.InstallmentDueDate) as omInstDuDt "
            Else
                ' Placeholder columns keep the same aliases, so callers see one column set
                ' whichever branch runs.
                SqlStr = SqlStr & " , '' as oopdate , '' aS omnotingDt , '' as omLEffDt , '' as omLCancDate , '' as omdepdate  , '' as omMatDt , '' as omInstPdDt , '' as omInstDuDt "
            End If

            ' By default the customer is the holder of the account under lien (s). With
            ' pOdAcAddress set, accounts is joined again as m on LienForAccount and the customer
            ' comes from m, so liens with no matching LienForAccount drop out through that inner
            ' comma join.
            If pOdAcAddress = False Then
                ' Deposit and limit rows are outer-joined and may be missing; customer and account
                ' are inner joins through WHERE. Example: CustInd "a", StAcno 100, EndAcno 200
                ' appends "l.acno Between 100 and 200", with both ends included.
                SqlStr = SqlStr & " from Lien l left outer join depositmaster am on l.acno = am.acno  and l.depositnumber =am.depositnumber left outer join limitaccount la on la.AcNo = l.LienForAccount ,customer c ,accounts s Where l.Acno = s.Acno " & _
                        "And s.CustomerNumber = c.Code " & _
                        " and " & IIf(UCase(CustInd) = "A", "l.acno", "c.code") & " Between " & StAcno & " and " & EndAcno
            Else
                SqlStr = SqlStr & " from Lien l left outer join depositmaster am on l.acno = am.acno  and l.depositnumber =am.depositnumber left outer join limitaccount la on la.AcNo = l.LienForAccount ,customer c ,accounts s,accounts m Where s.acno = l.acno and  l.lienforaccount = m.Acno " & _
                        "And m.CustomerNumber = c.Code  " & _
                        " and " & IIf(UCase(CustInd) = "A", "l.acno", "c.code") & " Between " & StAcno & " and " & EndAcno
            End If

            ' Dates are embedded as quoted strings from GetDateStringForSQL with inclusive bounds.
            ' The optional dates default to the default Date value, so with ind 0 or 1 and no
            ' dates passed only rows on that single date can match.
            If ind = 1 Then
                SqlStr = SqlStr & " and canceldate  between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
            ElseIf ind = 0 Then
                SqlStr = SqlStr & " and notingdate  between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
            End If
            ' Head office sees every branch; any other branch code restricts rows to accounts of
            ' that branch.
            If BrCode <> HOBRANCHCODE Then
                SqlStr = SqlStr & " and s.branchcode = " & BrCode
            End If

            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName & "", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns deposit rows with their account, scheme (accounttype) and customer details, filtered
    ''' by a date window. Ind picks the date column: 1 overdue, 2 maturity, 3 renewal, 4 deposit
    ''' date, anything else installment due date. mAdvance switches to a short column list driven by
    ''' termdepositsecurity, and SelVal 31 adds a join to unauthorised liens with the secured
    ''' account as a leading column.
    ''' </summary>
    Public Function DepMatOdNew(ByVal BrCode As Short, ByVal Ind As Short, ByVal CustInd As String, ByVal StAcno As Double, _
                                        ByVal EndAcno As Double, ByVal StDate As Date, ByVal EndDate As Date, _
                                        ByVal WorkingDate As Date, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal SelVal As Integer = 0, Optional ByVal mAdvance As Boolean = False, Optional ByVal FDODACtivation As Integer = 0, Optional ByVal pStDepAmt As Decimal = 0, Optional ByVal pEnDepAmt As Decimal = 0) As DataTable

        Const ProcName As String = "DepMatOdNew"
        Try
            Dim SqlStr As String = ""
            ' Concatenating Nothing gives an empty string in VB, so the select list gains no
            ' column unless SelVal is 31.
            Dim lienfor As String = Nothing

            If SelVal = 31 Then
                lienfor = " li.LienForAccount,"
            End If

            ' DISTINCT drops rows identical across every selected column, such as repeat join
            ' matches. Both lists end with a comma because the shared columns below continue the
            ' same select list.
            If mAdvance = False Then
                SqlStr = "select distinct " & lienfor & " am.BranchCode as mbrcode,am.DepositNumber as mdepno, am.Scheme as maccode," & _
                         "am.ReceiptNumber as mrecptno, " & _
                            "am.DepositAmount as mdepamt,am.DepositDate as mdepdate, am.PeriodMonth ,am.PeriodDays , am.Dicgcfees as mDicGc,am.ITCode as mItCode, am.PartWithdrawalTotal as mPtWithTot, am.PartWithdrawal as mPtWith, am.PartWithdrawalDue as mPtWithDue, am.PartWithdrawalPaid as mPtWithPaid, am.PartWithdrawalDate as mPtWithdt, am.PartWithrawalMaturity as mPtMat, am.InterestIndicator as mintind, am.InterestRate as mIntRate, am.InterestFrequency as mIntFrq, am.InterestAmount as mIntAmt, am.InterestProvision as mIntPro, am.InterestPaid as mIntPaind, am.ProvisionDate as mProvDate, am.ProvisionDueDate as mProvDuDt, am.InterestPaidDate as mIntPaidDt, am.InterestReference as mIntRef, am.MaturityAmount as mMatAmt, am.MaturityDate as mMatDt, am.InstallmentFrequency as mInstFrq, am.InstallmentAmount as mInstAmt, am.DueInstallament as mDueInst, am.PaidInstallment as mPaidInst, am.InstallmentPaidDate as mInstPdDt, am.InstallmentDueDate as mInstDuDt, am.PenalAmount as mPenalAmt, am.OverDueDate as moddate, am.ClosingAmount as mClosAmt, am.ClosingDate as mClosDt, am.ClosingSource as mclossrc, am.PaymentMode as mPayMod, am.Agent as mAgent, am.TDS as mTds, am.CummulativeTax as mComuTax, am.YearlyTax as mYrTax, am.FiscalAmount as mFisAmt, am.MaturityProvision as mMatProv, am.Product as mProd, am.AccumulateInterest as mAccoumAmt, am.RenewalDate as mRenDate, am.NoOfRenewal as mnoifRen, am.TotalRenewal as mtotRen, "
            Else
                ' Columns taken from t rely on termdepositsecurity being joined, which happens in
                ' the final Else branch below when SelVal is not 31.
                SqlStr = "select am.BranchCode as mbrcode,c.Code as mcust, " & _
                        "s.Acno as ACCOUNTNO ,t.ReceiptNumber as mrecptno,am.DepositAmount as mdepamt, " & _
                        "am.DepositDate as MDEPDATE , am.MaturityDate as mMatDt,am.MaturityAmount as mMatAmt,am.DepositNumber as mdepno,t.securityType, "
            End If
            ' These account and scheme columns are added in both modes, after either opening list.
            SqlStr = SqlStr & "am.SBLinkAccount as msblnkAc, am.IntFrequency as mintFrq, am.LienReference as mlienRef, am.InterestPayment as mIntPay, am.ReceiptPrintCnt as mRecPrncnt, am.LastPrintDate as mlstPrnDt, am.MaturityCrAcNo as mMatCrAcno," & _
                                            "am.Acno, s.Actype as maccode, " & _
                                             "s.OpeningDate as mopdate, s.Ledger as mledger, s.Status as mstatus, s.OperationMode as moprmode, " & _
                                             "s.OpeningBalance as mopbal, s.StatementFrequency as mstatfrq, " & _
                                             "s.StatementDate as mstatdt, s.ClosingDate as mclosdt," & _
                                             "d.accountname as mschname, d.alphacode as mschalpha, "
            ' minttype maps cummulativenoncummulative 1 and 2 to labels and leaves other values
            ' null. mperiod prefers months: periodmonth 12 gives 12 and 'Month'; periodmonth 0
            ' with perioddays 45 gives 45 and 'Days'; both zero gives 0 with a null unit.
            SqlStr = SqlStr & "c.Code as mcust, c.CustomerType as mcuttyp, c.Title as mcusttitl, c.Name as mname, " & _
                    "c.ShortName as mshtname, c.BirthDate as mbrthdt, c.AnniversaryDate as manniverdt, c.Sex as msex, c.ResAddress1 as mradd1, c.ResAddress2 as mradd2, c.ResAddress3 as mradd3, " & _
                    "c.ResCity as mrcity, c.ResPin as mrpin, c.ResPhone1 as mrphon1, " & _
                    "c.ResPhone2 as mrphon2, c.ResFax as mrfax, " & _
                    "c.Office as moffic, c.Designation as mdesign, c.OfficeAddress1 as moadd1, c.OfficeAddress2 as moadd2, " & _
                    "c.OfficeAddress3 as modd3, c.OffCity as mocity, c.OffPin as mopin, c.OffPhone1 as mophon1, " & _
                    "c.OffPhone2 as mophon2, c.OffFax as mofax, c.EmailID as memil, c.Web as mweb, " & _
                    "c.CellPhone as mmobile, c.Membertype as mmemtyp, c.GroupNo as mfrpno, c.PAN as mpan, c.BSRCode as mbsr, c.Limit as mlmt , " & _
                    "c.Category as mcat, c.Country  as mcontry, c.Constitution as mconsti, c.NRI as mnri, " & _
                    "c.Classification as mclass, c.Occupation as mocc, c.Location as mloca, c.Minor as mminor, " & _
                    "c.Staff as mstaff, s.CurrencyCode,  c.ITCode as mitcode, c.Joint as mjonit, " & _
                    "c.PassportNumber as mpassport, c.PassportExpiryDate as mpassexpdt, c.MemberNo as mmemno, " & _
                    "c.NoofShares as msharenos, " & _
                    "case when d.cummulativenoncummulative =1 then 'Cummulative' when d.cummulativenoncummulative =2 then 'Non Cummulative' end as minttype, " & _
                    "case when am.periodmonth >0 then am.periodmonth else (case when am.perioddays>0 then am.perioddays else 0 end) end as mperiod, " & _
                    "case when am.periodmonth >0 then 'Month' else (case when am.perioddays >0 then 'Days' end) end as mprdunit "

            ' Same single-date lookup as in GetLienCancel, covering deposit, account and customer
            ' dates; the placeholder branch keeps the aliases identical.
            If mShowSecondDate Then
                SqlStr = SqlStr & " , (Select RegionDate From RegionDateMst where EnglishDate = am.DepositDate) as omdepdate " & _
                        " , (Select RegionDate From RegionDateMst where EnglishDate = am.PartWithdrawalDate) as omptwithdt " & _
                        " , (Select RegionDate From RegionDateMst where EnglishDate = am.ProvisionDate) as omProvDate " & _
                        " , (Select RegionDate From RegionDateMst where EnglishDate = am.ProvisionDueDate) as omProvDuDt " & _
                        " , (Select RegionDate From RegionDateMst where EnglishDate = am.InterestPaidDate) as omIntPaidDt " & _
                        " , (Select RegionDate From RegionDateMst where EnglishDate = am.MaturityDate) as omMatDt " & _
                        " , (Select RegionDate From RegionDateMst where EnglishDate = am.InstallmentPaidDate) as omInstPdDt " & _
                        " , (Select RegionDate From RegionDateMst where EnglishDate = am.InstallmentDueDate) as omInstDuDt " & _
                        " , (Select RegionDate From RegionDateMst where EnglishDate = am.OverDueDate) as omoddate " & _
                        " , (Select RegionDate From RegionDateMst where EnglishDate = am.ClosingDate) as omClosDt " & _
                        " , (Select RegionDate From RegionDateMst where EnglishDate = am.RenewalDate) as omRenDate " & _
                        " , (Select RegionDate From RegionDateMst where EnglishDate = am.LastPrintDate) as omlstPrnDt " & _
                        " , (Select RegionDate From RegionDateMst where EnglishDate = s.OpeningDate) as omopdate " & _
                        " , (Select RegionDate From RegionDateMst where EnglishDate = s.StatementDate) as omstatdt " & _
                        " , (Select RegionDate From RegionDateMst where EnglishDate = s.ClosingDate) as omclosdt " & _
                        " , (Select RegionDate From RegionDateMst where EnglishDate = c.BirthDate) as ombrthdt " & _
                        " , (Select RegionDate From RegionDateMst where EnglishDate = c.AnniversaryDate) as omanniverdt " & _
                        " , (Select RegionDate From RegionDateMst where EnglishDate = c.PassportExpiryDate) as ompassexpdt "
            Else
                SqlStr = SqlStr & " , '' as omdepdate , '' as omptwithdt , '' as omProvDate , '' as omProvDuDt , '' as omIntPaidDt  , '' as omMatDt , '' as omInstPdDt , '' as omInstDuDt , '' as omoddate , '' as omClosDt  , '' as omRenDate , '' as omlstPrnDt , '' as omopdate , '' as omstatdt , '' as omclosdt  , '' as ombrthdt , '' as omanniverdt , '' as ompassexpdt"
            End If
            ' On SQL Server, FOR XML PATH('') joins the account's joint names as ",A,B", and STUFF
            ' removes the first character to leave "A,B", cast to nvarchar(1000). Other database
            ' types get an empty jointname so the column still exists.
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.SQLServer
                    SqlStr = SqlStr & " ,(select stuff(cast((select ',' + name from jointnames where acno =am.acno for xml path('')) as nvarchar(1000)),1,1,'')) jointname "
                Case Else
                    SqlStr = SqlStr & " ,'' jointname "
            End Select
            ' Tables f and l join only under this exact condition; the predicates linking them are
            ' added further down under the same test, so the two checks must change together.
            If FDODACtivation = 1 And getBankNature() = 10 Then
                SqlStr = SqlStr & " from depositmaster am, accounts s ,customer c, accounttype d ,fdodactivation f,limitaccount l "
            Else
                SqlStr = SqlStr & " from depositmaster am, accounts s ,customer c, accounttype d "
            End If
            ' SelVal 31 is tested before mAdvance, so it wins when both are set. Liens must match
            ' on account and deposit number, be unauthorised (null counts as 0) and have indicator
            ' other than 9. Every branch excludes deposit and account status 9 and requires scheme
            ' currency to equal account currency.
            If SelVal = 31 Then
                SqlStr = SqlStr & ", Lien Li Where am.Acno = s.Acno " & _
                            "And s.CustomerNumber = c.Code and am.scheme = d.code " & _
                            " and " & "Li.DepositNumber = am.DepositNumber and Li.Acno=am.Acno and " & GetIsNullForSQL() & "(li.Authorised,0)= 0 " & _
                            " and " & GetIsNullForSQL() & "(am.status,0) <> 9 and " & GetIsNullForSQL() & "(s.status,0) <> 9  and s.currencycode = d.currencycode " & _
                            " and " & IIf(UCase(CustInd) = "A", "am.acno", "c.code") & " Between " & StAcno & " and " & EndAcno & " and " & GetIsNullForSQL() & "(li.Indicator , 0 ) <> 9 "
            ElseIf mAdvance = False Then
                SqlStr = SqlStr & " Where am.Acno = s.Acno " & _
                            "And s.CustomerNumber = c.Code and am.scheme = d.code " & _
                            " and " & GetIsNullForSQL() & "(am.status,0) <> 9 and " & GetIsNullForSQL() & "(s.status,0) <> 9  and s.currencycode = d.currencycode " & _
                            " and " & IIf(UCase(CustInd) = "A", "am.acno", "c.code") & " Between " & StAcno & " and " & EndAcno
            Else
                ' Rows come from security records whose status is not 9; t.accountno and
                ' t.depositnumber tie each to its deposit, t.acno to its account, and the number
                ' range applies to t.acno when CustInd is "A".
                SqlStr = SqlStr & " ,termdepositsecurity t Where s.CustomerNumber = c.Code and am.scheme = d.code " & _
                            " and am.acno = t.accountno " & _
                            " and am.depositnumber = t.depositnumber " & _
                            " and " & GetIsNullForSQL() & "(t.status,0) <> 9 and t.acno = s.acno and " & GetIsNullForSQL() & "(s.status,0) <> 9  and s.currencycode = d.currencycode " & _
                            " and " & IIf(UCase(CustInd) = "A", "t.acno", "c.code") & " Between " & StAcno & " and " & EndAcno
            End If

            ' Same head-office rule as in GetLienCancel.
            If BrCode <> HOBRANCHCODE Then
                SqlStr = SqlStr & " and s.branchcode = " & BrCode
            End If

            ' When the FD-OD tables are joined, the date window is always on maturity date and Ind
            ' is ignored; otherwise Ind picks the column as described above.
            If FDODACtivation = 1 And getBankNature() = 10 Then
                SqlStr = SqlStr & "  and f.acno=l.acno and f.limitno = l.limitnumber and am.acno= f.depacno and am.depositnumber = f.depositno "
                SqlStr = SqlStr & " and am.MaturityDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
            ElseIf Ind = 1 Then
                SqlStr = SqlStr & " and am.OverDueDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
            ElseIf Ind = 2 Then
                SqlStr = SqlStr & " and am.MaturityDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
            ElseIf Ind = 3 Then
                SqlStr = SqlStr & " and am.RenewalDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
            ElseIf Ind = 4 Then
                SqlStr = SqlStr & " and am.DepositDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
            Else
                SqlStr = SqlStr & " and am.InstallmentDueDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
            End If

            ' Both bounds must be non-zero for the amount filter to apply, so the defaults of 0
            ' leave it off and a range starting at 0 cannot be asked for. Example: 10000 and 50000
            ' keep deposits from 10000 to 50000 inclusive.
            If pStDepAmt <> 0 And pEnDepAmt <> 0 Then
                SqlStr = SqlStr & " and am.DepositAmount between " & pStDepAmt & " and " & pEnDepAmt & " "
            End If

            ' This flag check depends only on FDODACtivation, not on bank nature, so for other
            ' bank natures the deposit must still carry both flags while the date window follows
            ' Ind.
            If FDODACtivation = 1 Then
                SqlStr = SqlStr & " and   " & GetIsNullForSQL() & "(am.lien,0) =1 and " & GetIsNullForSQL() & "(am.fdodactivated,0) = 1 "
            End If

            ' Rows are sorted only by account number, so deposits under one account come in no
            ' fixed order.
            SqlStr = SqlStr & " order by am.Acno"

            Return OpenDataTable(SqlStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName & "", gModuleName, True)
        End Try
    End Function

End Class
