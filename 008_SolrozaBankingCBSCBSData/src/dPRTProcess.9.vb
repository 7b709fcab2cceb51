' Builds and runs reporting queries over loan accounts: accounts that became NPA, accounts with
' unpaid instalments, instalments falling due, and limits sanctioned. Each method builds one SQL
' text joining account, customer, account-type and loan or limit tables. It then adds filters for
' an account-number or customer-code range, a date or amount range, and a branch. The text goes to
' OpenDataTable under TableName, and the resulting DataTable is returned. When the second-date
' option is on, RegionDate columns come from RegionDateMst lookups; otherwise they are empty
' strings, so callers see the same column names either way. Every failure is rethrown through
' LANVOVEXError with the method name and gModuleName.
Option Strict Off
Option Explicit On

Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Common.MastEnums
Partial Public Class dPRTProcess
    Inherits clsCommon
    '
    '
    '
    Public Function AcBecomeNpa(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, _
        ByVal EndAcno As Double, ByVal StDate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, _
        Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        ' Returns base-type 4 and 5 loan accounts whose NPA date falls between StDate and EndDate
        ' inclusive. Only accounts in the latest npaacmaster calculation are included. Loan
        ' figures come from loandetails.
        Try
            Dim pCmd As String

            pCmd = "select am.acno as macno, c.Code as mcode, s.BranchCode as mbrcode, c.CustomerType as mctype, c.Title as mtitl, " & _
                "c.Name as mname, c.ShortName as mshortname, c.Sex as msex, c.ResAddress1 as madd1, c.ResAddress2 as madd2, " & _
                "c.ResAddress3 as madd3, s.CurrencyCode, c.ResCity as mcity, c.ResPin mpin,c.ResPhone1 as mphone ,c.ResPhone2 as mphone2, c.ResFax as mFax, " & _
                "c.Office as moffice, c.Designation as mdesc, c.OfficeAddress1 as moadd1, c.OfficeAddress2 as moadd2, " & _
                "c.OfficeAddress3 as moadd3, c.OffCity as mocity,c.OffPin as mopin, c.OffPhone1 as mophone1, c.OffPhone2 as mopone2, " & _
                "c.OffFax as mofax,s.openingdate as opdate, t.AlphaCode as alpha, t.AccountName as actyp, CLearBalance as bal, am.npacode as ncode, " & _
                "am.npadate as ndate,npareasion1 as nr1 ,npareasion2 as nr2,npareasion3 as nr3 ,npareasion4 as nr4, " & _
                "l.dueprinciple as princidue,l.dueinterest as intdue,l.duecharges as duechrg, l.recprinciple as princirec,l.recinterest as recint,l.reccharges as recchrg, " & _
                "l.nextinstdate as DueDate, l.instalmentamount as instAmt "
            ' Each subquery maps one English date to its RegionDate. A date with no RegionDateMst
            ' row gives null rather than an error.
            If mShowSecondDate = True Then
                pCmd = pCmd & " , (Select RegionDate From RegionDateMst where EnglishDate = s.openingdate) as oopdate  , " & _
                    "(Select RegionDate From RegionDateMst where EnglishDate = am.npadate) as ondate  , " & _
                    "(Select RegionDate From RegionDateMst where EnglishDate = l.nextinstdate) as oDueDate "
            Else
                ' Empty-string placeholders keep oopdate, ondate and oDueDate in the result, so
                ' code reading those columns works whether or not second dates are requested.
                pCmd = pCmd & " , '' as oopdate , '' as ondate, '' as oDueDate "
            End If
            ' dateofcal = max(dateofcal) limits npaacmaster to its most recent run, so older NPA
            ' snapshots do not add rows. Currency codes are compared upper-cased, making the match
            ' case-insensitive. CustInd "A" (any case, via UCase) ranges on account number; any
            ' other value ranges on customer code. For example, CustInd "a" with 100 and 200
            ' appends "am.acno Between 100 and 200".
            pCmd = pCmd & " from accountmaster am,accounts s, customer c ,accounttype t,npaacmaster i, loandetails l " & _
                "Where i.Acno = am.Acno And am.Acno = s.Acno And s.CustomerNumber = c.Code " & _
                "and s.acno = l.acno and s.branchcode = l.branchcode  and UPPER(s.currencycode) = UPPER(t.currencycode) " & _
                "and s.actype = t.code and s.basetype in(4,5) and dateofcal = (select max(dateofcal) from npaacmaster ) " & _
                "and am.npadate between '" & GetDateStringForSQL(StDate, False) & "' and '" & _
                GetDateStringForSQL(EndDate, False) & "' and " & IIf(UCase(CustInd) = "A", "am.acno", "c.code") & " Between " & _
                StAcno & " and " & EndAcno
            '
            If BrCode <> HOBRANCHCODE Then
                ' At the head-office branch code no branch filter is added, so the report covers
                ' every branch.
                pCmd = pCmd & " and s.branchcode = " & BrCode
            End If
            '

            AcBecomeNpa = OpenDataTable(pCmd, TableName, True)

        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError with the method and module names attached.
            Throw LANVOVEXError(ex, "AcBecomeNpa", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists loan accounts by overdue instalment count or by instalment amount. Guarantor details
    ''' are joined in through the surety tables, and results are ordered by account number.
    ''' </summary>
    Public Function InstallmentNotPaid(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, _
        ByVal EndAcno As Double, ByVal StDate As Date, ByVal EndDate As Date, ByVal OdPeriod As Short, _
        Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mForInstallmentAmount As Boolean = False, _
        Optional ByVal mFromAmt As Double = 0, Optional ByVal mToAmt As Double = 0, Optional ByVal CloseAc As Boolean = False, Optional ByVal pAllSurety As Boolean = False, Optional ByVal ToodPeriod As Short = 0) As DataTable
        ' The builder is emptied and released in the Finally block, whether or not the query
        ' succeeds.
        Dim pCmd As New StringBuilder

        Try

            With pCmd
                ' intratedr takes Rate1 from the IntRateMaster row of rate type 2 with the latest
                ' endingdate. It is null when the account has no such row. limitamount comes from
                ' the outer-joined limitaccount and may also be null.
                .Append("select am.acno as acno, c.Code as mcode, s.BranchCode as mbrcode, c.CustomerType as mctype, c.Title as mtitl, c.Name as mname, c.ShortName as mshortname, c.Sex as msex, c.ResAddress1 as madd1, c.ResAddress2 as madd2, c.ResAddress3 as madd3, s.CurrencyCode, c.ResCity as mcity, c.ResPin mpin,c.ResPhone1 as mphone ,c.ResPhone2 as mphone2, am.interestind7, am.penalInterestind7,c.ResFax as mFax, c.Office as moffice, c.Designation as mdesc, c.OfficeAddress1 as moadd1, c.OfficeAddress2 as moadd2, c.OfficeAddress3 as moadd3, c.OffCity as mocity,c.OffPin as mopin, c.OffPhone1 as mophone1, c.OffPhone2 as mopone2, c.OffFax as mofax,s.openingdate as opdate, t.AlphaCode as alpha, t.AccountName as actyp, CLearBalance as bal, am.npacode as ncode, nextinstdate as instdate,instalmentamount as instamt,instfrequency as instfreq, dueinstalment as  dueinst ,paidinstalment as paidinst,dueprinciple as princidue, dueinterest As intdue, recprinciple As princirec, recinterest As recint, am.drinterest, am.penalinterest, i.DueSilentCharges, i.recCharges RecChrg,i.dueCharges DueChrg, i.NumberofInst,i.Principle ,i.LoanMaturityDate , am.DrInterestApplDate , (Select top 1 Rate1 From IntRateMaster where Acno = am.acno and ratetype = 2 order by endingdate desc) as  intratedr, lm.amount as limitamount")
                If mShowSecondDate = True Then
                    .Append(" , (Select RegionDate From RegionDateMst where EnglishDate = s.openingdate) as oopdate  , (Select RegionDate From RegionDateMst where EnglishDate = nextinstdate) as oinstdate ")
                Else
                    ' Placeholders keep oopdate and oinstdate present when region dates are not
                    ' wanted.
                    .Append(" , '' as oopdate, '' as oinstdate ")
                End If
                '
                'Guarantor
                .Append(" ,c1.code as guar1no, c1.name as guar1name,c1.ResAddress1 as guar1add1, c1.ResAddress2 as guar1add2, c1.ResAddress3 as guar1add3, c1.ResCity as guar1city, c1.ResPin as guar1Pincode ")

                ' Guarantor membership number, pin and phone come from c1 and are null for
                ' accounts without a surety.
                .Append(" ,lm.sanctiondate,lm.renewaldate,c.memberno Membershipno,c1.memberno GuarMembershipno, c1.ResPin guarpin,c1.ResPhone1 as guarphone ")
                .Append(" ,c.EmailID ,c.CellPhone as mmobile ")
                ' The outer joins attach to loandetails i, the last table in the comma list. Every
                ' join condition uses only i's columns. An account with no limit or surety still
                ' appears, with null columns from those tables.
                .Append(" from accountmaster am,accounts s, customer c ,accounttype t,loandetails i ")
                .Append(" left outer join limitaccount lm on i.BranchCode = lm.branchcode and i.acno = lm.acno  ")
                .Append(" left outer join SuretyAccount sa on sa.Acno = i.Acno and sa.BranchCode = i.branchcode ")
                .Append(" left outer join SuretyMaster sm on sm.auto = sa.SuretyCode ")
                .Append(" left outer join customer c1 on c1.code = sm.CustNo ")
                .Append("Where i.Acno = am.Acno And am.Acno = s.Acno And s.CustomerNumber = c.Code ")
                ' basetype between 4 and 5 keeps the same integer base types as the NPA report's
                ' in(4,5).
                .Append("and s.actype = t.code  and UPPER(s.currencycode) = UPPER(t.currencycode) and s.basetype between 4 and 5 and ")
                .Append(IIf(UCase(CustInd) = "A", "am.acno", "c.code") & " Between " & _
                    StAcno & " and " & EndAcno)
                ' Except for credit societies, when pAllSurety is False only the row with the
                ' smallest SuretyCode per account is kept, or the row with no surety. This stops
                ' one account repeating once per guarantor. With pAllSurety True, an account with
                ' three guarantors yields three rows.
                If getBankNature() <> BankNatureEnum.CreditSociety Then   'Taking Surety in Query
                    If pAllSurety = False Then
                        .Append("  and (sa.SuretyCode is null or sa.SuretyCode = (select Min(SuretyCode) from SuretyAccount where acno = am.acno)) ")  'to avoid multiple entry of same account in case of multiple guarantors
                    End If
                End If
                ' When filtering by instalment amount, the overdue-count test is skipped entirely
                ' and OdPeriod is ignored. BETWEEN includes both mFromAmt and mToAmt.
                If mForInstallmentAmount = True Then
                    .Append(" and instalmentamount between " & mFromAmt & " and " & mToAmt)
                Else
                    ' Overdue count is dueinstalment minus paidinstalment, with nulls read as 0.
                    ' For example, due 7 and paid 3 gives 4. With OdPeriod 3 and ToodPeriod 5 the
                    ' account is included, because both ends are inclusive.
                    If ToodPeriod > 0 Then
                        .Append(" and " & GetIsNullForSQL() & "(dueinstalment,0)-" & GetIsNullForSQL() & "(paidinstalment,0) between " & OdPeriod & " and " & ToodPeriod)
                    Else
                        ' Without an upper bound the test is strict. With OdPeriod 3, an account 4
                        ' behind is included but one exactly 3 behind is not.
                        .Append(" and " & GetIsNullForSQL() & "(dueinstalment,0)-" & GetIsNullForSQL() & "(paidinstalment,0) > " & OdPeriod)
                    End If
                End If
                If BrCode <> HOBRANCHCODE Then
                    .Append(" and s.branchcode = " & BrCode)
                End If
                ' Accounts with status 9 are left out unless CloseAc is True. A null status is
                ' read as 0, so such accounts stay in.
                If CloseAc = False Then
                    .Append(" and " & GetIsNullForSQL() & "(s.status,0) <> 9 ")
                End If

                .Append(" order by s.Acno ")
                '
                InstallmentNotPaid = OpenDataTable(pCmd.ToString, TableName, True)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InstallmentNotPaid", gModuleName, True)
        Finally
            ' Clears the buffer and drops the reference after the query runs or fails.
            If pCmd IsNot Nothing Then
                pCmd.Length = 0
                pCmd = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns base-type 5 accounts with an unpaid scheduled instalment between StDate and EndDate.
    ''' Only the earliest such instalment per account is kept. Accounts must have a limitaccount row
    ''' that is not status 9.
    ''' </summary>
    Public Function InstallmentDueIntimation(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, _
        ByVal EndAcno As Double, ByVal StDate As Date, ByVal EndDate As Date, ByVal mShowSecondDate As Boolean, ByVal mFromAmt As Double, _
        ByVal mToAmt As Double) As DataTable
        Dim pCmd As New StringBuilder
        ' The null-replacement function name is fetched once and reused, so the three charge
        ' columns show 0 instead of null.
        Dim mCmd As String = GetIsNullForSQL()
        Try
            With pCmd
                .Append("select am.acno as acno, c.Code as mcode, s.BranchCode as mbrcode, c.CustomerType as mctype, c.Title as mtitl, c.Name as mname, c.ShortName as mshortname, c.Sex as msex, c.ResAddress1 as madd1, c.ResAddress2 as madd2, c.ResAddress3 as madd3, s.CurrencyCode, c.ResCity as mcity, c.ResPin mpin,c.ResPhone1 as mphone ,c.ResPhone2 as mphone2, am.interestind7, am.penalInterestind7,c.ResFax as mFax, c.Office as moffice, c.Designation as mdesc, c.OfficeAddress1 as moadd1, c.OfficeAddress2 as moadd2, c.OfficeAddress3 as moadd3, c.OffCity as mocity,c.OffPin as mopin, c.OffPhone1 as mophone1, c.OffPhone2 as mopone2, c.OffFax as mofax,s.openingdate as opdate, t.AlphaCode as alpha, t.AccountName as actyp, CLearBalance as bal, am.npacode as ncode, nextinstdate as instdate,instalmentamount as instamt,instfrequency as instfreq, dueinstalment as  dueinst ,paidinstalment as paidinst,dueprinciple as princidue, dueinterest As intdue, recprinciple As princirec, recinterest As recint, i.recCharges RecChrg,i.dueCharges DueChrg, i.NumberofInst,i.Principle ,i.LoanMaturityDate,")
                .Append(mCmd & "(am.UnrecoverCharg,0) UnrecoverCharg,")
                .Append(mCmd & "(am.InsuranceChg,0) InsuranceChg,")
                .Append(mCmd & "(am.BCIssueCharges,0) BCIssueCharges ")

                If mShowSecondDate = True Then
                    .Append(" , (Select RegionDate From RegionDateMst where EnglishDate = s.openingdate) as oopdate  , (Select RegionDate From RegionDateMst where EnglishDate = nextinstdate) as oinstdate ")
                Else
                    .Append(" , '' as oopdate, '' as oinstdate ")
                End If
                ' Inner joins to LoanRepaymentsSchedule and limitaccount drop accounts lacking
                ' either. s.status<>9 is written without null replacement, so an account with a
                ' null status does not match. s.authorised=0 is also required.
                .Append(" ,ls.InstalmentDate,ls.SerialNo,la.sanctiondate " & _
                        " from accountmaster am,accounts s, customer c ,accounttype t,LoanRepaymentsSchedule ls, loandetails i ,limitaccount la " & _
                        "Where i.Acno = am.Acno And am.Acno = s.Acno and s.acno=ls.acno And s.CustomerNumber = c.Code " & _
                        " and am.acno = la.acno and la.status <> 9 and " & _
                        "s.actype = t.code  and UPPER(s.currencycode) = UPPER(t.currencycode) and s.status<>9 and s.authorised=0 and s.basetype=5 and ")
                .Append(IIf(UCase(CustInd) = "A", "am.acno", "c.code") & " Between " & _
                    StAcno & " and " & EndAcno & " ")

                ' The amount range applies only when mToAmt is above 0. A lone mFromAmt with
                ' mToAmt 0 adds no amount filter.
                If mToAmt > 0 Then
                    .Append(" and i.instalmentamount between " & mFromAmt & " and " & mToAmt)
                End If

                ' An instalment counts as unpaid when PaymentDate is null. The SerialNo subquery
                ' picks the lowest unpaid serial in the range for the same account. If serials 4,
                ' 5 and 6 are unpaid in range, only serial 4 is returned, giving one row per
                ' account.
                .Append(" and ls.InstalmentDate between '" & _
                    GetDateStringForSQL(StDate, False) & "' and '" & _
                    GetDateStringForSQL(EndDate, False) & "' and PaymentDate is null " & _
                    " and ls.SerialNo = (select min(SerialNo) from LoanRepaymentsSchedule " & _
                    "where InstalmentDate between '" & _
                    GetDateStringForSQL(StDate, False) & "' and '" & _
                    GetDateStringForSQL(EndDate, False) & "' and PaymentDate is null and acno=s.acno) ")
                '
                If BrCode <> HOBRANCHCODE Then
                    .Append(" and s.branchcode = " & BrCode)
                End If
                '
                .Append(" order by s.Acno ")

                ' Results are ordered by account number before being loaded into the DataTable.
                InstallmentDueIntimation = OpenDataTable(.ToString, TableName, True)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InstallmentDueIntimation", gModuleName, True)
        Finally
            If pCmd IsNot Nothing Then
                pCmd.Length = 0
                pCmd = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns limits whose SanctionDate falls between StDate and EndDate inclusive. Rows join full
    ''' account, customer, limit and loan details, plus security value and disbursement amount.
    ''' </summary>
    Public Function GetLimitSanction(ByVal BrCode As Short, ByVal CustInd As String, _
        ByVal StAcno As Double, ByVal EndAcno As Double, ByVal StDate As Date, _
        ByVal EndDate As Date, ByVal StAmt As Decimal, ByVal EndAmt As Decimal, _
        ByVal WorkingDate As Date, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            Dim pStr As String

            ' Every column is aliased with an m-prefixed name; callers read the result by these
            ' aliases rather than the table column names.
            pStr = "select am.BranchCode as mbrcode, am.Acno aS acno, am.InterestIndCr as mindcr, am.InterestIndDr as minddr, " & _
                "am.InterestIndPenal as mindpinal, am.CrInterest as mcrint, am.CrInterestApplDate as mcrintapldt, " & _
                "am.DrInterest as mdrint, am.DrInterestApplDate as mdrintapldt, am.PenalInterest as mpinalint, " & _
                "am.AgClgInterest as magclgint, am.AccumulatedInt as maccoumint, am.InterestInd7 as mint7, " & _
                "am.NPAInterest as mnpaint, am.PendingClg as mpendclg, am.DraftClg as mddclg, am.ClearBalance as mbal, " & _
                "am.LastOperationDate as mlastopdt, am.MonthMinBal as mminbal, am.FreezingAmount as mfrezamt, " & _
                "am.FiscalAmount as mfisamt, am.ClosingCharges as mcloschrg, am.ChequeBookIssueCharges as mchissuecharg, " & _
                "am.StopPaymentCharges as mstopcharg, am.StatementCharges as mstatcharg, am.ClgReturnCharges as mclgretCharg, " & _
                "am.DDIssueCharges as mddisscharg, am.BCIssueCharges as mbcisscharg, am.OCCCharges as mocccharg, " & _
                "am.OBCCharges as mobccharg, am.FolioCharges as mfoliocharg, am.Average as mavgbal, am.WithBalLimit as mballmt, " & _
                "am.PLR as mplr, am.NPA as mnap, am.NPACode as mnpacode, am.NPADate as mnpadate, am.IntroducerAcno as mintroac, " & _
                "am.IntroducerName as mintroAcName, "

            '
            pStr = pStr & "s.Actype as maccode, s.OpeningDate as mopdate, s.Ledger as mledger , s.Status as mstatus, " & _
                "s.OperationMode as moprmode, s.OpeningBalance as mopbal, s.StatementFrequency as mstatfrq, " & _
                "s.StatementDate as mstatdt, s.ClosingDate as mclosdt, "
            '
            pStr = pStr & "c.Code as mcust, c.CustomerType as mcuttyp, c.Title as mcusttitl, " & _
                "c.Name as mname, c.ShortName as mshtname, c.BirthDate as mbrthdt, c.AnniversaryDate as manniverdt, " & _
                "c.Sex as msex, c.ResAddress1 as mradd1, c.ResAddress2 as mradd2, c.ResAddress3 as mradd3, c.ResCity as mrcity, " & _
                "c.ResPin as mrpin, c.ResPhone1 as mrphon1, c.ResPhone2 as mrphon2, c.ResFax as mrfax, c.Office as moffic, " & _
                "c.Designation as mdesign, c.OfficeAddress1 as moadd1, c.OfficeAddress2 as moadd2, c.OfficeAddress3 as modd3, " & _
                "c.OffCity as mocity, c.OffPin as mopin, c.OffPhone1 as mophon1, c.OffPhone2 as mophon2, c.OffFax as mofax, " & _
                "c.EmailID as memil, c.Web as mweb, c.CellPhone as mmobile, c.Membertype as mmemtyp, c.GroupNo as mfrpno, " & _
                "c.PAN as mpan, c.BSRCode as mbsr, c.Limit as mlmt , c.Category as mcat, c.Country  as mcontry, " & _
                "c.Constitution as mconsti, c.NRI as mnri, c.Classification as mclass, c.Occupation as mocc, c.Location as mloca, " & _
                "c.Minor as mminor, c.Staff as mstaff, c.ITCode as mitcode, c.Joint as mjonit, c.PassportNumber as mpassport, " & _
                "c.PassportExpiryDate as mpassexpdt, c.MemberNo as mmemno, c.NoofShares as msharenos, "
            'Limit details 
            pStr = pStr & "l.LimitNumber as mlmtno, l.FileCode as mfile, l.LimitNature as mlmtnat, " & _
                "l.SecurityCode as mseccode, l.Amount as mlmt, l.SanctionDate as msancdt, l.EffectiveDate as mlmteffdt, " & _
                "l.RenewalDate as mlmtren, l.Margin as mmargin, l.StockValue as mstock, l.DrawingPower as mdp, " & _
                "l.DPEffectiveDate as mdpeffdt, l.DocumentType as mdoctyp, l.DocumentValue as mdocval, l.StampAmount as mstampamt, " & _
                "l.DocumentDate as mdocdt, l.DocEffectiveDate as mdoceffdt, l.DocRenewalDate as mdocrendt, l.DocDetails as mdocdetail, " & _
                "l.StockFreq as mstkfrq, l.StockEffectiveDate as mstkeffdt, l.StockRenewalDate as mstkrendt, l.InspFreq as minspfrq, " & _
                "l.InspBy as minspby, l.InspDate as minstdt, s.CurrencyCode, l.InspRenewalDate as minsprendt  "

            ' Twenty RegionDate lookups cover the account, customer and limit dates. The
            ' placeholder branch below gives the same twenty column names as empty strings.
            If mShowSecondDate = True Then
                pStr = pStr & " , (Select RegionDate From RegionDateMst where EnglishDate = am.CrInterestApplDate) as omcrintapldt  , (Select RegionDate From RegionDateMst where EnglishDate = am.DrInterestApplDate) as omdrintapldt  , (Select RegionDate From RegionDateMst where EnglishDate = am.LastOperationDate) as omlastopdt  , (Select RegionDate From RegionDateMst where EnglishDate = am.NPADate) as oNPADate  , (Select RegionDate From RegionDateMst where EnglishDate = s.OpeningDate) as omopdate  , (Select RegionDate From RegionDateMst where EnglishDate = s.StatementDate) as omstatdt  , (Select RegionDate From RegionDateMst where EnglishDate = s.ClosingDate) as omclosdt  , (Select RegionDate From RegionDateMst where EnglishDate = c.BirthDate) as ombrthdt  , (Select RegionDate From RegionDateMst where EnglishDate = c.AnniversaryDate) as omanniverdt  , (Select RegionDate From RegionDateMst where EnglishDate = c.PassportExpiryDate) as ompassexpdt  , (Select RegionDate From RegionDateMst where EnglishDate = l.SanctionDate) as omsancdt  , (Select RegionDate From RegionDateMst where EnglishDate = l.EffectiveDate) as omlmteffdt  , (Select RegionDate From RegionDateMst where EnglishDate = l.RenewalDate) as omlmtren  , (Select RegionDate From RegionDateMst where EnglishDate = l.DPEffectiveDate) as omdpeffdt  , (Select RegionDate From RegionDateMst where EnglishDate = l.DocumentDate) as omdocdt  , (Select RegionDate From RegionDateMst where EnglishDate = l.DocEffectiveDate) as omdoceffdt  , (Select RegionDate From RegionDateMst where EnglishDate = l.DocRenewalDate) as omdocrendt  , (Select RegionDate From RegionDateMst where EnglishDate = l.StockEffectiveDate) as omstkeffdt  , (Select RegionDate From RegionDateMst where EnglishDate = l.StockRenewalDate) as omstkrendt  , (Select RegionDate From RegionDateMst where EnglishDate = l.InspRenewalDate) as ominsprendt "
            Else
                pStr = pStr & " , '' as omcrintapldt, '' as omdrintapldt, '' as omlastopdt, '' as oNPADate  , '' as omopdate , '' as omstatdt , '' as omclosdt , '' as ombrthdt  , '' as omanniverdt , '' as ompassexpdt , '' as omsancdt , '' as omlmteffdt  , '' as omlmtren , '' as omdpeffdt , '' as omdocdt , '' as omdoceffdt  , '' as omdocrendt , '' as omstkeffdt , '' as omstkrendt , '' as ominsprendt "
            End If
            '
            pStr = pStr & ", " & GetIsNullForSQL() & "(sd.valuen,0) as security , ld.principle as LOANAMOUNT, ld.instalmentAmount as INSTALLMENTAMT, ld.NumberofInst,ds.disbamount as DISBURSEMENT"
            '
            pStr = pStr & " from accountmaster am " & _
            " left outer join securitydata sd on sd.acno = am.acno and sd.fieldnumber = 99 " & _
            " left outer join disbursementschedule ds on ds.acno = am.acno "

            ' Security value comes from securitydata field 99 and reads 0 when absent. Because
            ' disbursementschedule and securitydata are outer-joined per account, an account with
            ' several matching rows appears once per row. The limit and account status filters
            ' read null as 0, so only status 9 is excluded.
            pStr = pStr & " , accounts s ,customer c,limitaccount l, loandetails ld " & _
               "Where am.Acno = l.Acno And am.Acno = s.Acno And s.CustomerNumber = c.Code and ld.acno = am.acno " & _
               "and " & GetIsNullForSQL() & "(l.status,0) <> 9 and " & GetIsNullForSQL() & "(s.status,0) <> 9 " & _
               " and " & IIf(UCase(CustInd) = "A", "am.acno", "c.code") & " Between " & StAcno & " and " & EndAcno & _
               " and SanctionDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
            ' The limit amount range applies only when EndAmt is above 0, and both ends are
            ' inclusive.
            If EndAmt > 0 Then
                pStr = pStr & " and l.Amount between " & StAmt & " and " & EndAmt
            End If

            '
            If BrCode <> HOBRANCHCODE Then
                ' Any branch other than the head-office code restricts the result to that branch's
                ' accounts.
                pStr = pStr & " and s.branchcode = " & BrCode
            End If
            '
            GetLimitSanction = OpenDataTable(pStr, TableName, True)

        Catch ex As Exception
            ' The original exception goes to LANVOVEXError with this method's name, and the error
            ' it returns is thrown to the caller.
            Throw LANVOVEXError(ex, "GetLimitSanction", gModuleName, True)
        End Try
    End Function

End Class
