' Builds report tables for a banking back office by composing SQL text from the caller's account,
' customer and date ranges and loading it through OpenDataTable into TableName. Each query method
' follows the same path: choose filters and transaction sources, concatenate the SQL, run it, and
' on any exception rethrow it wrapped by LANVOVEXError with gModuleName. LoanInterestCertRs first
' picks a transaction source from how the date range relates to the working date, then one of five
' query shapes by end date, database type and getBankNature. The constructor stores the current
' culture name, single-quoted, in strLang.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic

Imports System.Data
Imports Solroza.Banking.CBS.Enums

Partial Public Class dPRTProcess
	Inherits clsCommon

    ''' <summary>
    ''' Captured from the thread that creates the instance. VB runs field initializers after
    ''' MyBase.New, so the constructor can already read cu.
    ''' </summary>
    Private cu As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
	
    ''' <summary>
    ''' Returns one row per account in [pStAcNo, pEnAcno] that has loandetails, with customer
    ''' address, account type, principle and totals of transactions between pStDate and pEnDate that
    ''' have status null or 0 and authorised = 1, ordered by acno.
    ''' </summary>
    Public Function LoanInterestCertRs(ByVal pStAcNo As Double, ByVal pEnAcno As Double, ByVal pStDate As Object, ByVal pEnDate As Object, ByVal pCloseInd As Short, Optional ByVal pWorkingdate As Object = Nothing) As DataTable
		Dim sel As String
		Dim TrnJoinTableName As String
		Try
			' Stays empty when pStDate equals pWorkingdate but pEnDate does not, because every
			' branch after the first requires pStDate to differ from the working date.
			TrnJoinTableName = ""
			' Example: range 5 Mar to 5 Mar with working date 5 Mar reads only DailyTransactions.
			If (CDate(pStDate) = CDate(pEnDate)) AndAlso (CDate(pStDate) = CDate(pWorkingdate)) Then
				' Every source variant selects the same nine columns, so the outer queries can
				' refer to m.auto, m.crdr, m.vouchertype and so on, whichever source was chosen.
				TrnJoinTableName = "(select auto,amount,acno,trndate,status,authorised,crdr,type,vouchertype from DailyTransactions)  "
			ElseIf (CDate(pStDate) <> CDate(pWorkingdate)) AndAlso (CDate(pEnDate) <> CDate(pWorkingdate)) AndAlso (CDate(pStDate).Month = CDate(pEnDate).Month) AndAlso (CDate(pStDate).Year = CDate(pEnDate).Year) Then 
				' Example: 2 Mar to 20 Mar with working date 25 Mar stays within one month and off
				' the working date, so only March's table from GetTrnMonthTableName is read.
				TrnJoinTableName = "(select auto,amount,acno,trndate,status,authorised,crdr,type,vouchertype from " & GetTrnMonthTableName(CDate(pStDate), True) & ")  "
			ElseIf (CDate(pStDate) <> CDate(pWorkingdate)) AndAlso (CDate(pEnDate) = CDate(pWorkingdate)) AndAlso (CDate(pStDate).Month = CDate(pEnDate).Month) AndAlso (CDate(pStDate).Year = CDate(pEnDate).Year) Then 
				' Example: 2 Mar to 25 Mar with working date 25 Mar unions DailyTransactions with
				' March's month table, because the working day's rows are only in the daily table.
				TrnJoinTableName = "(select auto,amount,acno,trndate,status,authorised,crdr,type,vouchertype from DailyTransactions union all " & "select auto,amount,acno,trndate,status,authorised,crdr,type,vouchertype from " & GetTrnMonthTableName(CDate(pStDate), True) & ")  "
			ElseIf (CDate(pStDate) <> CDate(pWorkingdate)) AndAlso (CDate(pEnDate) <> CDate(pWorkingdate)) Then 
				' Ranges that cross a month or year boundary and do not touch the working date
				' read MonthlyTransactions.
				TrnJoinTableName = "(select auto,amount,acno,trndate,status,authorised,crdr,type,vouchertype from MonthlyTransactions)  "
			ElseIf (CDate(pStDate) <> CDate(pWorkingdate)) AndAlso (CDate(pEnDate) = CDate(pWorkingdate)) Then 
				' Crossing months and ending on the working date unions the daily and monthly
				' tables.
				TrnJoinTableName = "(select auto,amount,acno,trndate,status,authorised,crdr,type,vouchertype from DailyTransactions union all " & "select auto,amount,acno,trndate,status,authorised,crdr,type,vouchertype from MonthlyTransactions)  "
			End If
			
			' Objects are compared late-bound here. When the range ends on the working date,
			' ClearBalance comes straight from AccountMaster. Otherwise it is taken from Balances
			' as of pEnDate: that day's ClosingBalance, else the OpeningBalance of the earliest
			' later row, else the account's OpeningBalance.
			If pEnDate = pWorkingdate Then 
				If getBankNature = 11 Then
					' l1 sums the split fields of trnloandetails rows matched to transactions on
					' trndate and dailyauto = auto. It groups by acno, crdr, type and vouchertype,
					' then regroups by acno so there is one row per account. intTable sums type 21
					' rows with crdr > 3, and crtable sums crdr < 4 rows except type 26. Both are
					' inner joins, so an account missing from either is dropped.
					sel = "select c.title,c.code as custno,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin,c.resphone1," & "c.resphone2, at.alphacode,at.accountname,a.acno,a.name,a.openingdate,ln.principle,l1.intamount, " & "a.CurrencyCode,am.ClearBalance,OdInterest,OtherChg,l1.InsuranceChg,l1.recPrincipleAmt,intTable.totIntAmount,crtable.totCrAmount  " & "from accounts a,accounttype at,loandetails ln,customer c,AccountMaster am, " & " (select acno,sum(recPrincipleAmt) recPrincipleAmt,sum(intamount) as intamount,sum(OdInterest) as OdInterest,sum(OtherChg) as OtherChg," & "sum(InsuranceChg) as InsuranceChg  from( " & "select m.acno,  sum(l.recprinciple) as recPrincipleAmt,  sum(l.RecInterest) as intAmount, " & " sum(l.RecPenal) as OdInterest,  sum(l.RecCharges) as OtherChg,  sum(l.insuranceChg) as InsuranceChg " & " from " & TrnJoinTableName & " m,trnloandetails l  " & " where l.acno between " & pStAcNo & " and " & pEnAcno & " and m.acno=l.acno and l.trndate = m.trndate and l.dailyauto = m.auto " & " and isnull(m.status,0)=0 and m.authorised=1 and m.trndate between '" & GetDateStringForSQL(pStDate, False) & "' and '" & GetDateStringForSQL(pEnDate, False) & "' group by m.acno,m.crdr,m.type,m.vouchertype) a " & "group by acno) l1, " & " (select sum(amount) totIntAmount,acno from " & TrnJoinTableName & " a where acno between " & pStAcNo & " and " & pEnAcno & " and trndate between '" & GetDateStringForSQL(pStDate, False) & "' and '" & GetDateStringForSQL(pEnDate, False) & "' and type =21 and isnull(status,0)=0 and authorised=1 and crdr > 3 group by acno) intTable , " & "  (select sum(amount) totCrAmount,acno from " & TrnJoinTableName & " a where acno between " & pStAcNo & " and " & pEnAcno & " and trndate between '" & GetDateStringForSQL(pStDate, False) & "' and '" & GetDateStringForSQL(pEnDate, False) & "' and type <> 26 and isnull(status,0)=0 and authorised=1 and crdr < 4 group by acno) crtable   " & "where a.acno = ln.acno and a.acno = l1.acno and a.actype=at.code " & " and UPPER(a.currencycode) = UPPER(at.currencycode)  and a.acno = am.acno and l1.acno = am.acno " & " and a.customernumber=c.code and intTable.acno = a.acno and crtable.acno = a.acno "
                Else
                    ' intamount sums only type 21 rows among crdr > 3 rows, while TotalRecAmt sums
                    ' all crdr > 3 rows, and prinamount is a constant 0. Example: rows of 100
                    ' (type 21) and 400 (another type), both with crdr 4, give intamount 100 and
                    ' TotalRecAmt 500.
                    sel = "select c.title,c.code as custno,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin,c.resphone1,c.resphone2," & " at.alphacode,a.acno,a.name,a.openingdate,ln.principle,l1.intamount,0 as prinamount, a.CurrencyCode,am.ClearBalance,TotalRecAmt " & " from accounts a,accounttype at,loandetails ln,customer c,AccountMaster am, " & " (select m.acno," & GetIsNullForSQL() & "(sum(case when m.type = 21 then m.amount else 0 end),0) as intamount,SUM(m.amount) as TotalRecAmt" & " from " & TrnJoinTableName & " m,loandetails l   " & " where l.acno between " & pStAcNo & " and " & pEnAcno & " and m.acno=l.acno  and m.crdr>3 and " & GetIsNullForSQL() & "(m.status,0)=0 and m.authorised=1" & " and m.trndate between '" & CDate(pStDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(pEnDate).ToString(SQLDATEFORMAT(False)) & "'" & " group by m.acno) l1" & " where a.acno = ln.acno and a.acno = l1.acno and a.actype=at.code " & " and UPPER(a.currencycode) = UPPER(at.currencycode)  and a.acno = am.acno and l1.acno = am.acno " & " and a.customernumber=c.code"
                End If
            ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then 
                ' Used only when the end date is not the working date. NVL replaces IsNull, and
                ' the inner select ordered by TrnDate with rownum < 2 keeps the earliest later
                ' balance row. Here intamount sums crdr < 4 amounts that have a matching
                ' trnloandetails row on branchcode, trndate and dailyauto.
                sel = "select c.title,c.code as custno,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin,c.resphone1,c.resphone2," & " at.alphacode,a.acno,a.name,a.openingdate,ln.principle,l1.intamount,l1.prinamount, a.CurrencyCode, " & " NVL((select ClosingBalance from Balances where trndate = '" & CDate(pEnDate).ToString(SQLDATEFORMAT(False)) & "' and a.acno = acno) , " & " NVL((select * from (select OpeningBalance from Balances   " & " where trnDate > '" & CDate(pEnDate).ToString(SQLDATEFORMAT(False)) & "'  " & " and a.acno = acno  order by TrnDate) where rownum < 2),a.OpeningBalance)) as ClearBalance  " & " from accounts a,accounttype at,loandetails ln,customer c,AccountMaster am, " & " (select m.acno," & GetIsNullForSQL() & "(sum(m.amount),0) as intamount" & " from " & TrnJoinTableName & " m,loandetails l,trnloandetails t    " & " where l.acno between " & pStAcNo & " and " & pEnAcno & " and t.acno=l.acno and t.branchcode=m.branchcode and t.trndate=m.trndate and t.dailyauto=m.auto and m.acno=l.acno and m.crdr<4 and " & GetIsNullForSQL() & "(m.status,0)=0 and m.authorised=1" & " and m.trndate between '" & CDate(pStDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(pEnDate).ToString(SQLDATEFORMAT(False)) & "'" & " group by m.acno) l1" & " where a.acno = ln.acno and a.acno = l1.acno and a.actype=at.code " & " and UPPER(a.currencycode) = UPPER(at.currencycode)  and a.acno = am.acno and l1.acno = am.acno " & " and a.customernumber=c.code"
            ElseIf getBankNature = 11 Then
                ' Same shape as the working-date query for getBankNature 11, but ClearBalance
                ' comes from Balances as of pEnDate, and the inner grouping omits vouchertype.
                sel = "select c.title,c.code as custno,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin,c.resphone1," & "c.resphone2, at.alphacode,at.accountname,a.acno,a.name,a.openingdate,ln.principle,l1.intamount,l1.recPrincipleAmt , a.CurrencyCode," & "intTable.totIntAmount,crtable.totCrAmount,  " & "Isnull((select ClosingBalance from Balances where trndate = '" & GetDateStringForSQL(pEnDate, False) & "' and a.acno = acno) , " & " IsNull((select Top 1 OpeningBalance from Balances   " & " where trnDate > '" & GetDateStringForSQL(pEnDate, False) & "'  " & " and a.acno = acno  order by TrnDate),a.OpeningBalance) ) as ClearBalance   ,OdInterest,OtherChg,l1.InsuranceChg" & " from accounts a,accounttype at,loandetails ln,customer c,AccountMaster am, " & " (select acno,sum(recPrincipleAmt) recPrincipleAmt,sum(intamount) as intamount,sum(OdInterest) as OdInterest,sum(OtherChg) as OtherChg," & "sum(InsuranceChg) as InsuranceChg  from( " & "select m.acno,  sum(l.recprinciple) as recPrincipleAmt,  sum(l.RecInterest) as intAmount, " & " sum(l.RecPenal) as OdInterest,  sum(l.RecCharges) as OtherChg,  sum(l.insuranceChg) as InsuranceChg " & " from " & TrnJoinTableName & " m,trnloandetails l " & " where l.acno between " & pStAcNo & " and " & pEnAcno & " and m.acno=l.acno and l.trndate = m.trndate and l.dailyauto = m.auto " & " and isnull(m.status,0)=0 and m.authorised=1 and m.trndate between '" & GetDateStringForSQL(pStDate, False) & "' and '" & GetDateStringForSQL(pEnDate, False) & "' group by m.acno,m.crdr,m.type) a " & "group by acno) l1, " & " (select sum(amount) totIntAmount,acno from " & TrnJoinTableName & " a where acno between " & pStAcNo & " and " & pEnAcno & " and trndate between '" & GetDateStringForSQL(pStDate, False) & "' and '" & GetDateStringForSQL(pEnDate, False) & "' and type =21 and isnull(status,0)=0 and authorised=1 and crdr > 3 group by acno) intTable , " & "  (select sum(amount) totCrAmount,acno from " & TrnJoinTableName & " a where acno between " & pStAcNo & " and " & pEnAcno & " and trndate between '" & GetDateStringForSQL(pStDate, False) & "' and '" & GetDateStringForSQL(pEnDate, False) & "' and type <> 26 and isnull(status,0)=0 and authorised=1 and crdr < 4 group by acno) crtable   " & "where a.acno = ln.acno and a.acno = l1.acno and a.actype=at.code " & " and UPPER(a.currencycode) = UPPER(at.currencycode)  and a.acno = am.acno and l1.acno = am.acno " & " and a.customernumber=c.code and intTable.acno = a.acno and crtable.acno = a.acno "
            Else
                ' Same totals as the working-date default query, with ClearBalance from Balances.
                ' Top 1 with order by TrnDate picks the nearest later balance date.
                sel = "select c.title,c.code as custno,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin,c.resphone1,c.resphone2," & " at.alphacode,a.acno,a.name,a.openingdate,ln.principle,l1.intamount,0 as prinamount, a.CurrencyCode, " & " Isnull((select ClosingBalance from Balances where trndate = '" & CDate(pEnDate).ToString(SQLDATEFORMAT(False)) & "' and a.acno = acno) , " & " IsNull((select Top 1 OpeningBalance from Balances   " & " where trnDate > '" & CDate(pEnDate).ToString(SQLDATEFORMAT(False)) & "'  " & " and a.acno = acno  order by TrnDate),a.OpeningBalance) ) as ClearBalance,TotalRecAmt  " & " from accounts a,accounttype at,loandetails ln,customer c,AccountMaster am, " & " (select m.acno," & GetIsNullForSQL() & "(sum(case when m.type = 21 then m.amount else 0 end),0) as intamount,SUM(m.amount) as TotalRecAmt" & " from " & TrnJoinTableName & " m,loandetails l   " & " where l.acno between " & pStAcNo & " and " & pEnAcno & " and m.acno=l.acno  and m.crdr>3 and " & GetIsNullForSQL() & "(m.status,0)=0 and m.authorised=1" & " and m.trndate between '" & CDate(pStDate).ToString(SQLDATEFORMAT(False)) & "' and '" & CDate(pEnDate).ToString(SQLDATEFORMAT(False)) & "'" & " group by m.acno) l1" & " where a.acno = ln.acno and a.acno = l1.acno and a.actype=at.code " & " and UPPER(a.currencycode) = UPPER(at.currencycode)  and a.acno = am.acno and l1.acno = am.acno " & " and a.customernumber=c.code"
            End If
			' Appended after the query's last WHERE condition, so every variant must end inside
			' its WHERE clause. Accounts with a null status count as 0 and are kept. Any pCloseInd
			' other than 0 includes status 9 accounts.
			If pCloseInd = 0 Then sel = sel & " and " & GetIsNullForSQL() & "(a.status,0)<>9"
			' The sort goes last so that the optional status filter still lands inside the WHERE
			' clause.
			sel = sel & " order by a.acno"
			LoanInterestCertRs = OpenDataTable(sel, TableName, True)
		Catch excep As Exception
            ' Errors from any query variant are rethrown wrapped, tagged with this method's name
            ' and gModuleName.
            Throw LANVOVEXError(excep, "LoanInterestCertRs", gModuleName, True)
		End Try
	End Function
	
    ''' <summary>
    ''' Reads and writes mvarblnIncludeCloseAc directly, with no validation.
    ''' </summary>
    Public Property InclClosedAccounts() As Boolean
		Get
			InclClosedAccounts = mvarblnIncludeCloseAc
		End Get
		Set(ByVal Value As Boolean)
			mvarblnIncludeCloseAc = Value
		End Set
	End Property
	
	''' <summary>
	''' Passes False to the base constructor, then quotes the culture name for use inside SQL text.
	''' For example, fr-FR becomes 'fr-FR', and any spacing or casing of en-US becomes exactly
	''' 'en-US'.
	''' </summary>
	Public Sub New()
        MyBase.New(False)
		Dim lstrLang As String
		lstrLang = cu.TextInfo.CultureName
		If lstrLang.Trim.ToUpper = "EN-US" Then
			strLang = "'en-US'"
		Else
			strLang = "'" & lstrLang & "'"
		End If
	End Sub
	
    ''' <summary>
    ''' Selects customers in branch BrCode whose code is between pFCustNo and pTCustNo inclusive,
    ''' together with their visa and passport expiry dates, in whatever order the database returns
    ''' them.
    ''' </summary>
    Public Function VisaPassport(ByVal BrCode As Short, ByVal pFCustNo As Integer, ByVal pTCustNo As Integer, ByVal Stdate As Date) As DataTable

        Dim sel As String
        Try
            ' The numeric range bounds are inserted through string conversion. With Double or
            ' Integer values, such as 100 and 200, this gives "between 100 and 200".
            sel = " select  code,Name,ResAddress1,ResAddress2,ResAddress3,ResCity,ResPin,VisaExpiryDate, " _
                & "PassportExpiryDate ,BranchCode " _
                & "  from customer where code between " _
                & " " & pFCustNo & " and " _
                & " " & pTCustNo & " and BranchCode = " & BrCode & " "
            VisaPassport = OpenDataTable(sel, TableName, True)
        Catch excep As Exception
            Throw LANVOVEXError(excep, "LockerApplication", gModuleName, True)
        End Try
    End Function
	
    ''' <summary>
    ''' Lists accounts in branch BrCode that appear as DrAcNo in TrnIncomeLekage rows for charge
    ''' pCharges with isInComeLekage = 0, together with customer address and ClearBalance.
    ''' </summary>
    Public Function GetAllCharges(ByVal BrCode As Short, ByVal pFCustNo As Double, ByVal pTCustNo As Double, ByVal pCharges As Integer, ByVal pCusAc As String) As DataTable

        Dim sel As String
        Dim Wh As String
		
        Try

            ' "C" filters the range on customer code. Any other value, including an empty string,
            ' filters on account number.
            If pCusAc = "C" Then
                Wh = "And c.code  between " & pFCustNo & " and " & pTCustNo & " "
            Else
                Wh = "And A.acno between " & pFCustNo & " and " & pTCustNo & " "
            End If

            ' Distinct collapses the duplicates that arise when one account has several
            ' TrnIncomeLekage rows for the same charge.
            sel = " select distinct a.BranchCode, c.code, ch.chargesNo,c.Name,c.ResAddress1,c.ResAddress2," _
                & "c.ResAddress3,c.resPin,c.ResCity, a.acno ,am.ClearBalance " _
                & " from chargesmaster ch,TrnIncomeLekage t,Customer c, Accounts a,AccountMaster am " _
                & " where a.BranchCode = " & BrCode & "  and ch.ChargesNo = t.CommChargesNo and " _
                & "c.code = a.CustomerNumber and a.acno = am.acno  and t.DrAcNo = a.acno  and t.dracno = am.acno" _
                & " and ch.ChargesNo = " & pCharges & "  and isInComeLekage = 0  " & Wh & " "

            GetAllCharges = OpenDataTable(sel, TableName, True)

        Catch excep As Exception
            Throw LANVOVEXError(excep, "LockerApplication", gModuleName, True)
        End Try

    End Function
	
	
    ''' <summary>
    ''' Lists accounts in branch BrCode whose AccountMaster ClearBalance is below zero, leaving out
    ''' status 9 accounts (a null status counts as 0).
    ''' </summary>
    Public Function GetDebitBalance(ByVal BrCode As Short, ByVal pFCustNo As Double, ByVal pTCustNo As Double, ByVal pCusAc As String) As DataTable

        Dim sel As String
        Dim Wh As String
        Try

            ' Example: pCusAc "C" with 100 and 200 keeps accounts owned by customers 100 to 200,
            ' while "A" with the same numbers keeps account numbers 100 to 200.
            If pCusAc = "C" Then
                Wh = "And c.code  between " & pFCustNo & " and " & pTCustNo & " "
            Else
                Wh = "And A.acno between " & pFCustNo & " and " & pTCustNo & " "
            End If

            sel = " select  a.BranchCode, a.acno ,c.code,c.Name, a.OpeningDate," _
                & "c.ResAddress1,  c.ResAddress2,c.ResAddress3,c.respin,c.rescity,am.ClearBalance  " _
                & "from Accounts a, Customer c,Accountmaster am " _
                & " where c.code = a.CustomerNumber and a.acno = am.acno and am.clearBalance < 0 and a.BranchCode = " & BrCode _
                & " and " & GetIsNullForSQL() & "(a.status,0) <> 9  " & Wh & " "

            GetDebitBalance = OpenDataTable(sel, TableName, True)
        Catch excep As Exception
            Throw LANVOVEXError(excep, "LockerApplication", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Builds one advice list for a single date from two sources joined by union all. The first
    ''' part holds charge rows from TrnIncomeLekage for debited accounts in [pAcno, pToAcno]. The
    ''' second part holds authorised transactions of type below 26 that are either voucher type 38
    ''' or type 15 on accounts with basetype 2, 3 or 4.
    ''' </summary>
    Public Function GetChargesAdvice(ByVal BrCode As Short, ByVal pAcno As Double, ByVal pToAcno As Double, ByVal pTrnDate As Object, ByVal pCharges As Integer, Optional ByVal pWorkingDate As Object = Nothing) As DataTable
        Dim cwhere As String
        Dim sel As String
        Dim CTrans As String
        Try
            ' Under Option Strict Off, a nonzero pCharges counts as True. For 0, cwhere stays
            ' Nothing, which concatenates as empty text, so there is no charge filter. The filter
            ' applies only to the first half of the union.
            If pCharges Then
                cwhere = " and c.chargesNo = " & pCharges & " "
            End If
            ' A single day needs a single source: the daily table on the working date, otherwise
            ' the month table for pTrnDate's month.
            If pTrnDate = pWorkingDate Then
                CTrans = "DailyTransactions"
            Else
                CTrans = GetTrnMonthTableName(CDate(pTrnDate), True)
            End If

            sel = " select distinct t.DailyAuto,t.PartiCulars,t.TrnDate, a.acno,a.Name, t.TrnAmount,t.ModifiedCommCharges as CharegsAMount ,t.CommChargesNo , "
            ' On Oracle, Description is converted with to_char; on other databases it is selected
            ' as it is.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sel = sel & " (select to_char(Description) from chargesmaster where ChargesNo =  t.CommChargesNo) ChargesType, "
            Else
                sel = sel & " (select Description from chargesmaster where ChargesNo =  t.CommChargesNo) ChargesType, "
            End If

            ' Union all matches columns by position and names them from the first select. The
            ' second half therefore fills CommChargesNo with 0 and ChargesType with the literal
            ' 'Loan Type', whatever its own aliases say.
            sel = sel & " cu.code,cu.ResAddress1,cu.ResAddress2,cu.ResAddress3,cu.ResCity " _
                & " from Accounts a,TrnIncomeLekage t,chargesmaster c,Customer cu  " _
                & " where t.dracno >= " & pAcno & " and t.dracno <= " & pToAcno & " and t.trnDate = '" & GetDateStringForSQL(pTrnDate, False) & "' " _
                & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.acno = t.DrAcNo " _
                & " and c.ChargesNo = t.CommChargesNo and a.CustomerNumber = cu.code " _
                & " " & cwhere & "  " _
                & " Union all  " _
                & " select t.Auto as DailyAuto,t.Particulars,t.trnDate,t.acno, a.Name ,t.Amount as TrnAmount, " _
                & "  t.Amount as CharegsAmount ,0 as CommChargedNo ,'Loan Type' as ChargesType ,  " _
                & " cu.code,cu.ResAddress1,cu.ResAddress2,cu.ResAddress3,cu.ResCity   " _
                & "  from " & CTrans & " t ,Accounts a ,Customer cu  " _
                & " where t.acno = a.acno and " & GetIsNullForSQL() & "(a.status,0) <> 9 " _
                & " and t.acno >= " & pAcno & " and t.acno <= " & pToAcno & "  " _
                & " and " & GetIsNullForSQL() & "(t.status,0) =0 and t.Authorised = 1 and t.type < 26 " _
                & "  and ((t.VoucherType= 38 ) or (a.basetype in (2,3,4) and t.type=15)) " _
                & "  and t.TrnDate = '" & CDate(pTrnDate).ToString(SQLDATEFORMAT(False)) & "'  " _
                & " and a.CustomerNumber = cu.Code "
            ' There is no ORDER BY, so the two halves and their rows come back in whatever order
            ' the database produces.
            GetChargesAdvice = OpenDataTable(sel, TableName, True)
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetChargesAdvice", gModuleName, True)
        End Try
    End Function
End Class
