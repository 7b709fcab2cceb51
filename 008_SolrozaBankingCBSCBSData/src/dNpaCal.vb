' Reads account, loan, limit and transaction data for NPA classification, and writes NPA codes,
' provisions and voucher flags back to the account, customer and NPA master tables. Each method
' builds its SQL by concatenating parameter values into text and runs it through the inherited
' OpenDataTable, ExecuteQuery or ExecuteScalar, using DBType and GetIsNullForSQL where the
' dialects differ. Customer-level codes pass through the tables in a fixed order:
' UpdateMaxCustNPACode writes the customer code that UpdateNPACodeWithNew later copies onto
' accounts and provisions. Voucher generation uses a flag hand-off. GetDetailsToGenProvVouchers
' picks rows whose togeneratevoucher is 1, and UpdateStatusWhileProvVchGen moves each handled row
' to 2.
Imports System.Text
Imports Solroza.Banking.CBS.Enums
''' <summary>
''' Builds NPA queries as SQL text for SQL Server or Oracle according to DBType. Every failure
''' is rethrown through LANVOVEXError with the method name and gModuleName.
''' </summary>
Public Class dNpaCal
	Inherits DataCommon
	''' <summary>
	''' Passed as the module argument to LANVOVEXError in each catch block, so a wrapped error names
	''' this module.
	''' </summary>
	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.ddNpaCal"
	Private Const DDMONYYYY As String = "dd-MMM-yyyy"
	''' <summary>
	''' Passed as the name argument to OpenDataTable by GetLDRecordSet, CheckNpaAcRecovery,
	''' IntReceiveCheck and GetCustomerOtherNpaAcCount.
	''' </summary>
	Protected Const TableName As String = "NpaCal"
	''' <summary>
	''' Returns loan detail rows for accounts whose number lies in the inclusive range StAcno to
	''' EndAcno and whose status is not 9. The ByRef parameters are only read, never assigned, and
	''' the rows come back in no stated order.
	''' </summary>
	Public Function GetLDRecordSet(ByRef StAcno As Double, ByRef EndAcno As Double) As DataTable
		'REM***********************************************************************************
		'REM FUNCTION        : GetLDRecordSet
		'REM PURPOSE         : It returns the record set according to a given criteria
		'REM PARAMETERS      : ByRef StAcno As Double, ByRef EndAcno As Double
		'REM RETURNS         : DataTable
		'REM***********************************************************************************
		Dim strSQl As String
		Try
			' A status that is null counts as 0 through IsNull, so accounts with no status are
			' included. The range is concatenated directly, so StAcno 100 and EndAcno 200 give
			' "between 100 and 200".
			strSQl = "select acno ,InstalmentAmount, Principle ,DuePrinciple, DueInterest, DueCharges, " & _
			"RecPrinciple, RecInterest, RecCharges, FirstInstDate, NextInstDate, " & _
			"LastDisbDate,NumberOfInst, DueInstalment ,paidInstalment, InstFrequency, InstallmentType,DueSilentInterest, " & _
			"DueSilentPenal, LoanMaturityDate,DuePenal , RecPenal, DueSilentCharges " & _
			"From loandetails where acno in(select acno from accounts where IsNull(status,0) <> 9 and acno between " & StAcno & " and " & EndAcno & ")"

			GetLDRecordSet = OpenDataTable(strSQl, TableName, True)

		Catch excp As Exception

			Throw LANVOVEXError(excp, "GetLDRecordSet", gModuleName, True)
		End Try
	End Function
	Public Function GetNpaReasionList(ByRef intBaseType As EnumClass.myListOptions) As DataTable
		'*****************************************************************************************************************
		'FUNCTION        : GetNpaReasionList
		'PURPOSE         : it returns the list of NPA reasons
		'PARAMETERS      : intbaseType as data type iCBSEnums.myListOPtions
		'RETURNS         : GetNpaReasionList as data type DataTable
		'*****************************************************************************************************************
		Dim strSQL As String
		Try
			' The query has no filter or order, so every reason row comes back in whatever order
			' the database returns; intBaseType plays no part in the text.
			strSQL = "select code ,description from npareasion "
			Dim rsTmp As DataTable = OpenDataTable(strSQL, "", True)
			Return rsTmp
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetNpaReasionList", gModuleName, True)
		End Try
	End Function
	Public Function GetNpaCodeList(ByRef intBaseType As EnumClass.myListOptions) As DataTable
		'*****************************************************************************************************************
		'FUNCTION        : GetNpaCodeList
		'PURPOSE         : it returns the list of active NPA codes
		'PARAMETERS      : intbaseType as data type iCBSEnums.myListOPtions
		'RETURNS         : GetNpaCodeList as data type DataTable
		'*****************************************************************************************************************
		Dim strSQL As String
		Try
			' Only parameter rows with status 1 are listed, sorted by code so a caller can fill a
			' list in code order.
			strSQL = "select code, classification from npaparameter where status =1 order by code"
			Dim rsTmp As DataTable = OpenDataTable(strSQL, "", True)
			Return rsTmp
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetNpaCodeList", gModuleName, True)
		End Try
	End Function
	''' <summary>
	''' Returns one row per qualifying account with its balances, loan schedule figures, limit
	''' summary, account-type data and the customer's NPA code. Both dialect branches keep the same
	''' base filter: a negative clear balance or an NPA code above 1, base type 3, 4 or 5, and a
	''' status other than 9.
	''' </summary>
	Public Function GetAccountDetail(AcType As Short, ByVal StAcno As Double, ByVal EndAcno As Double) As DataTable
		'*****************************************************************************************************************
		'FUNCTION            : GetAccountDetail
		'PURPOSE             : This function will return daitatble of Acccount Of Given BaseType
		'									This query will return specific Account if Acno is passed
		'RETURNS             : DataTable 
		'*****************************************************************************************************************
		Dim strSQL As String
		Try
			strSQL = ""
			If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
				' The limitaccount subquery is grouped by acno, taking the earliest renewal dates
				' and summing drawing power and amounts. This gives at most one limit row per
				' account, so the outer join cannot multiply account rows. LoanDetails and the
				' limit summary are outer joins, so accounts without them still appear with nulls
				' in those columns.
				strSQL = " select s.branchcode,s.basetype, s.actype, am.acno , s.name, " & _
				" am.clearbalance, am.npacode, am.npadate,s.customernumber, InterestInd7, npainterest , s.openingbalance, s.openingdate, " & _
				"lastoperationdate, LimitRenDate, DocRenDate, ld.InstalmentAmount, " & _
				" ld.Principle, ld.DuePrinciple, ld.DueInterest, ld.DueCharges, ld.RecPrinciple, ld.RecInterest,ld.RecCharges, " & _
				" ld.Overdue1, t.alphacode, t.accountname, ld.FirstInstDate, " & _
				" ld.NextInstDate, ld.LastDisbDate, NumberOfInst, ld.DueInstalment, " & _
				" ld.PaidInstalment, ld.InstFrequency, ld.InstallmentType, ld.DueSilentInterest, " & _
				" ld.DueSilentPenal, ld.LoanMaturityDate, ld.DuePenal, ld.RecPenal, " & _
				" ld.DueSilentCharges, dpower, l.stockrendate, " & _
				" am.NPA ,am.lastnpacaldate,am.toddate,c.npacode as custnpacode,am.interestinddr,t.LoanPurpose,t.NPAExumptedPeriod ,isnull(npasubcode,0) as npasubcode,LastReceivableRecDate,l.limitamount,ld.overdue5" & _
				" from Accountmaster am LEFT OUTER JOIN LoanDetails ld On am.acno=ld.acno" & _
				" LEFT OUTER JOIN " & _
				" (select acno,min(renewalDate) as limitrenDate, min(docrenewaldate) as docrendate," & _
				" sum(drawingpower) as dpower,min(stockrenewaldate) as stockrendate,sum(isnull(amount,0)) as LimitAmount from limitaccount where " & GetIsNullForSQL() & "(status,0) <> 9 group by acno) as l " & _
				" ON am.acno=l.acno " & _
				" INNER JOIN Accounts s on am.acno=s.acno INNER JOIN AccountType t on s.actype=t.code and t.currencycode=s.currencycode " & _
				" INNER JOIN Customer c on s.customernumber=c.code" & _
				" where(am.clearbalance < 0 Or am.npacode > 1) and s.basetype in(3,4, 5) and " & GetIsNullForSQL() & "(s.status,0) <> 9 "

			ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
				' The Oracle text uses comma joins in the WHERE clause instead of INNER JOIN and
				' nvl instead of isnull. Its select list differs from the SQL Server one: it has
				' no ld.overdue5, and its nvl(npasubcode,0) column carries no npasubcode alias.
				strSQL = "select s.branchcode,s.basetype, s.actype, am.acno , s.name," & _
						" am.clearbalance, am.npacode, am.npadate,s.customernumber, InterestInd7, npainterest , s.openingbalance, s.openingdate," & _
						"lastoperationdate, LimitRenDate ,DocRenDate ,ld.InstalmentAmount," & _
						" ld.Principle, ld.DuePrinciple, ld.DueInterest, ld.DueCharges ,ld.RecPrinciple, ld.RecInterest, ld.RecCharges," & _
						" ld.Overdue1, t.alphacode,t.accountname, ld.FirstInstDate, " & _
						" ld.NextInstDate, ld.LastDisbDate, NumberOfInst, ld.DueInstalment," & _
						" ld.PaidInstalment, ld.InstFrequency, ld.InstallmentType, ld.DueSilentInterest,ld.DueSilentPenal," & _
						" ld.LoanMaturityDate , ld.DuePenal, ld.RecPenal, ld.DueSilentCharges, dpower , l.stockrendate ," & _
						" am.NPA ,am.lastnpacaldate,am.toddate,c.npacode as custnpacode,am.interestinddr,t.LoanPurpose,t.NPAExumptedPeriod ,nvl(npasubcode,0),LastReceivableRecDate,l.limitamount" & _
						" from accountmaster am LEFT OUTER JOIN loandetails ld ON ld.acno = am.acno " & _
						" left Outer Join " & _
						" (select acno,min(renewalDate) as limitrenDate, min(docrenewaldate) as docrendate," & _
						"sum(drawingpower) as dpower ,min(stockrenewaldate) as stockrendate,sum(nvl(amount,0)) as LimitAmount from limitaccount where " & GetIsNullForSQL() & "(status,0) <> 9 group by acno) " & _
						" l on (am.acno =l.acno) ,accounts s,accounttype t ,Customer c " & _
						" where s.customernumber=c.code and am.acno = s.acno and s.actype = t.code and t.currencycode = s.currencycode " & _
						" and (am.clearbalance < 0 or am.npacode >1) and s.basetype in(3, 4, 5) and " & GetIsNullForSQL() & "(s.status,0) <> 9 "
			End If

			' An AcType of 0 or below adds no account-type filter, so all account types pass.
			If AcType > 0 Then
				strSQL = strSQL & " and s.actype =" & AcType
			End If
			' Example: 100 and 200 give a between filter, 150 and 150 give an equality, and an
			' EndAcno of 0 or a StAcno above EndAcno adds no account filter at all.
			If StAcno < EndAcno And EndAcno > 0 Then
				strSQL = strSQL & " and am.acno between " & StAcno & " and " & EndAcno
			ElseIf StAcno = EndAcno And EndAcno > 0 Then
				strSQL = strSQL & " and am.acno = " & StAcno
			End If
			' The ordering is appended after every optional filter, so all filters must be added
			' before this line.
			strSQL = strSQL & " order by am.acno"
			Return OpenDataTable(strSQL, "AccountMaster", True)
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetAccountDetail", gModuleName, True)
		End Try
	End Function
	'Optimized for the closing procedure of Npa and Classification
	Public Function GetAccountDetailProjection(AcType As Short, ByVal StAcno As Double, ByVal EndAcno As Double) As DataTable
		'*****************************************************************************************************************
		'FUNCTION            : GetAccountDetailProjection
		'PURPOSE             : This function will return daitatble of Acccount Of Given BaseType
		'									This query will return specific Account if Acno is passed
		'RETURNS             : DataTable 
		'*****************************************************************************************************************
		Dim strSQL As String
		Try
			strSQL = ""
			' The query matches GetAccountDetail's with two changes. It keeps only base types 4
			' and 5, and it also admits accounts with a zero or positive clear balance when
			' InterestInd7 is non-zero.
			If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
				strSQL = " select s.branchcode,s.basetype, s.actype, am.acno , s.name, " & _
				" am.clearbalance, am.npacode, am.npadate,s.customernumber, InterestInd7, npainterest , s.openingbalance, s.openingdate, " & _
				"lastoperationdate, LimitRenDate, DocRenDate, ld.InstalmentAmount, " & _
				" ld.Principle, ld.DuePrinciple, ld.DueInterest, ld.DueCharges, ld.RecPrinciple, ld.RecInterest,ld.RecCharges, " & _
				" ld.Overdue1, t.alphacode, t.accountname, ld.FirstInstDate, " & _
				" ld.NextInstDate, ld.LastDisbDate, NumberOfInst, ld.DueInstalment, " & _
				" ld.PaidInstalment, ld.InstFrequency, ld.InstallmentType, ld.DueSilentInterest, " & _
				" ld.DueSilentPenal, ld.LoanMaturityDate, ld.DuePenal, ld.RecPenal, " & _
				" ld.DueSilentCharges, dpower, l.stockrendate, " & _
				" am.NPA ,am.lastnpacaldate,am.toddate,c.npacode as custnpacode,am.interestinddr,t.LoanPurpose,t.NPAExumptedPeriod ,isnull(npasubcode,0) as npasubcode,LastReceivableRecDate,l.limitamount,ld.overdue5" & _
				" from Accountmaster am LEFT OUTER JOIN LoanDetails ld On am.acno=ld.acno" & _
				" LEFT OUTER JOIN " & _
				" (select acno,min(renewalDate) as limitrenDate, min(docrenewaldate) as docrendate," & _
				" sum(drawingpower) as dpower,min(stockrenewaldate) as stockrendate,sum(isnull(amount,0)) as LimitAmount from limitaccount where " & GetIsNullForSQL() & "(status,0) <> 9 group by acno) as l " & _
				" ON am.acno=l.acno " & _
				" INNER JOIN Accounts s on am.acno=s.acno INNER JOIN AccountType t on s.actype=t.code and t.currencycode=s.currencycode " & _
				" INNER JOIN Customer c on s.customernumber=c.code" & _
				" where (am.clearbalance < 0 Or am.npacode > 1 or (am.clearbalance >=0 and isnull(am.Interestind7,0) <> 0) ) " & _
				" and s.basetype in(4, 5) and " & GetIsNullForSQL() & "(s.status,0) <> 9 "

			ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
				strSQL = "select s.branchcode,s.basetype, s.actype, am.acno , s.name," & _
						" am.clearbalance, am.npacode, am.npadate,s.customernumber, InterestInd7, npainterest , s.openingbalance, s.openingdate," & _
						"lastoperationdate, LimitRenDate ,DocRenDate ,ld.InstalmentAmount," & _
						" ld.Principle, ld.DuePrinciple, ld.DueInterest, ld.DueCharges ,ld.RecPrinciple, ld.RecInterest, ld.RecCharges," & _
						" ld.Overdue1, t.alphacode,t.accountname, ld.FirstInstDate, " & _
						" ld.NextInstDate, ld.LastDisbDate, NumberOfInst, ld.DueInstalment," & _
						" ld.PaidInstalment, ld.InstFrequency, ld.InstallmentType, ld.DueSilentInterest,ld.DueSilentPenal," & _
						" ld.LoanMaturityDate , ld.DuePenal, ld.RecPenal, ld.DueSilentCharges, dpower , l.stockrendate ," & _
						" am.NPA ,am.lastnpacaldate,am.toddate,c.npacode as custnpacode,am.interestinddr,t.LoanPurpose,t.NPAExumptedPeriod ,nvl(npasubcode,0),LastReceivableRecDate,l.limitamount" & _
						" from accountmaster am LEFT OUTER JOIN loandetails ld ON ld.acno = am.acno " & _
						" left Outer Join " & _
						" (select acno,min(renewalDate) as limitrenDate, min(docrenewaldate) as docrendate," & _
						"sum(drawingpower) as dpower ,min(stockrenewaldate) as stockrendate,sum(nvl(amount,0)) as LimitAmount from limitaccount where " & GetIsNullForSQL() & "(status,0) <> 9 group by acno) " & _
						" l on (am.acno =l.acno) ,accounts s,accounttype t ,Customer c " & _
						" where s.customernumber=c.code and am.acno = s.acno and s.actype = t.code and t.currencycode = s.currencycode " & _
						" and (am.clearbalance < 0 or am.npacode >1 or (am.clearbalance >=0 and " & GetIsNullForSQL() & "(am.Interestind7,0) <> 0)) and s.basetype in(4, 5) and " & GetIsNullForSQL() & "(s.status,0) <> 9 "
			End If

			If AcType > 0 Then
				strSQL = strSQL & " and s.actype =" & AcType
			End If
			' Applies the same account-number rules as GetAccountDetail: a range when StAcno is
			' below EndAcno, one account when they are equal, and no filter otherwise or when
			' EndAcno is 0.
			If StAcno < EndAcno And EndAcno > 0 Then
				strSQL = strSQL & " and am.acno between " & StAcno & " and " & EndAcno
			ElseIf StAcno = EndAcno And EndAcno > 0 Then
				strSQL = strSQL & " and am.acno = " & StAcno
			End If
			strSQL = strSQL & " order by am.acno"
			Return OpenDataTable(strSQL, "AccountMaster", True)
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetAccountDetailProjection", gModuleName, True)
		End Try
	End Function
	Public Function CheckNpaAcRecovery() As DataTable
		Dim strSQL As String
		Try
			' Returns each account once, because of distinct, when it has an authorised
			' transaction with status 0 or null today. The transaction must also have crdr below 4
			' and type below 26, and its account type must have base type 4 or 5.
			strSQL = "select distinct d.acno from dailytransactions d,accounttype t,accounts a where d.acno=a.acno and d.actype=a.actype and a.actype=t.code and a.currencycode=t.currencycode and d.actype = t.code " & _
			"and crdr < 4 and type < 26 and basetype in(4,5) and IsNull(status,0) =0 and authorised =1 "
			Return OpenDataTable(strSQL, TableName, True)
		Catch excp As Exception
			Throw LANVOVEXError(excp, "CheckNpaAcRecovery", gModuleName, True)
		End Try
	End Function
	Public Function GetNpaAlertRs(ByRef StAcno As Double, ByRef EndAcno As Double) As DataTable
		Dim strSQL As String
		Try
			' The limit summary is joined with a plain comma join, not an outer join. So only
			' accounts with at least one limitaccount row whose status is not 9 are returned, and
			' only within the inclusive account range.
			strSQL = "select s.basetype, s.actype, am.acno , s.name, " & _
			"am.clearbalance, npacode, npadate, InterestInd7,npainterest , s.openingbalance, s.openingdate,lastoperationdate, LimitRenDate ,DocRenDate , " & _
			"ld.InstalmentAmount, ld.Principle, ld.DuePrinciple, ld.DueInterest, ld.DueCharges ,ld.RecPrinciple, ld.RecInterest, ld.RecCharges," & _
			" ld.Overdue1, s.basetype, t.alphacode,t.accountname, ld.FirstInstDate, " & _
			"ld.NextInstDate, ld.LastDisbDate, ld.NumberOfInst, ld.DueInstalment, ld.PaidInstalment," & _
			"ld.InstFrequency, ld.InstallmentType, ld.DueSilentInterest,ld.DueSilentPenal," & _
			"ld.LoanMaturityDate, ld.DuePenal , ld.RecPenal, ld.DueSilentCharges, dpower " & _
			" from accountmaster am LEFT OUTER JOIN loandetails ld ON ld.acno=am.acno ,accounttype t ,accounts s," & _
			"(select acno,min(renewalDate) as limitrenDate, min(docrenewaldate) as docrendate," & _
			"sum(drawingpower) as dpower from limitaccount where IsNull(status,0) <> 9 group by acno)" & _
			" as l  where s.actype = t.code and s.currencycode=t.currencycode and am.acno =l.acno and am.acno =s.acno and s.basetype in(4, 5) and IsNull(status,0) <> 9 and am.acno between " & StAcno & " and " & EndAcno


			Return OpenDataTable(strSQL & " order by am.acno ", "", True)
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetNpaAlertRs", gModuleName, True)
		End Try
	End Function

	Public Function GetNpaAlertRecord(ByRef StAcno As Double, ByRef EndAcno As Double) As DataTable
		Dim strSQL As String
		Try
			' The filter a.Acno = 0 restricts the result to NPA rows for account 0. Several
			' columns are aliases of provision or EffDate, so the table carries the names
			' TurnIntProvision, lastopdate, dpower and so on with those copied values.
			strSQL = "select a.Acno, am.name,t.alphacode,accountname, DateofCal, EffDate, a.NpaCode, NpaReasion1, NpaReasion2,NpaReasion3, NpaReasion4, " & _
			"NpaReasion5, a.status, BaseAmount, ProvisionRate, provision as TurnIntProvision, provision as IntProvision, " & _
			"provision as AmtProvision, EffDate As lastopdate, EffDate As lmtrendate, EffDate As docrendate, provision As dpower" & _
			" from npaacmaster a,npaprovisionmaster p,accounts am,accounttype t Where a.Acno = p.Acno And " & _
			"a.Acno = am.Acno And am.currencycode=t.currencycode and am.AcType = t.Code" & _
			" And a.Acno = 0 "
			Return OpenDataTable(strSQL & " order by am.acno ", "", True)
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetNpaAlertRecord", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Returns received amounts per account. blnRev chooses between today's receipts and receipts
	''' tied to type-23 transactions; the WorkingDate argument is not placed in either query.
	''' </summary>
	Public Function IntReceiveCheck(ByRef WorkingDate As Object, Optional ByRef blnRev As Boolean = False) As DataTable
		Dim strsql As String
		Try
			If Not blnRev Then
				' Each sum is wrapped in isnull on its own, so one all-null column does not turn
				' the whole total into null. Because of union all, an account can appear once from
				' trnloandetails and again from dailytransactions, so callers must add the rows
				' per acno.
				strsql = "select acno,isnull(sum(recinterest),0)+ isnull(sum(recpenal),0) + isnull(sum(reccharges),0) as recamt from trnloandetails where trndate = (select workingdate from BankParameters) group by acno " & _
				" union all select acno,sum(amount) as recamt from dailytransactions where crdr <4  and type <25 and actype in(select code  from accounttype where basetype =4) group by acno "
			Else
				' Loan rows are matched to their daily transaction through Dailyauto and the
				' shared trndate, and only transactions of type 23 count.
				strsql = " select tl.acno,isnull(sum(recinterest),0)+ isnull(sum(recpenal),0) + isnull(sum(reccharges),0) as recamt from trnloandetails tl ,dailytransactions d where tl.Dailyauto = d.auto and tl.trndate =d.trndate and type =23 group by tl.acno"
			End If
			Return OpenDataTable(strsql, TableName, True)
		Catch excp As Exception
			Throw LANVOVEXError(excp, "IntReceiveCheck", gModuleName, True)
		End Try
	End Function
	Public Function GetCustomerOtherNpaAcCount(ByRef AcNo As Double) As Short
		Dim strSql As String
		Dim rsTmp As DataTable
		Try
			' Counts the customer's other accounts of any status, excluding AcNo itself. Example:
			' a customer with accounts 11, 12 and 13 gives 2 for AcNo 12.
			strSql = "select count(*) as acCount from accounts where customernumber = (select customernumber from accounts where acno =" & AcNo & ") and acno <> " & AcNo
			rsTmp = OpenDataTable(strSql, TableName, True)
			' The count is converted to Short on return, so a count above 32767 would overflow.
			Return rsTmp.Rows(0).Item("acCount")
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetCustomerOtherNpaAcCount", gModuleName, True)
		End Try
	End Function

	'Changes dated 04/02/2010
	'Purpose- To update npacode to new npaacmaster as well as inpaprovisionmaster with
	'the current npacode if its changed during the npaclassify Process
	'So that the provision raised by system should not be disturbed.
	Public Function UpdateNPACodeWithNew(ByVal pWorkingDate As Date, ByVal pIndicator As Integer, ByVal pAdvBaseType As Boolean, ByVal pLoanBaseType As Boolean, Optional ByVal blnNPAProjected As Boolean = False) As Boolean
		Dim lngCount As Long
		Dim strCondBaseType As String
		Dim strSQL As String
		Try
			'Updating Inpaacmaster
			If pAdvBaseType Then
				' Builds the base-type filter from the two flags. Both flags give "in (4,5)", only
				' the advance flag gives "in (4)", only the loan flag gives "in (5)", and neither
				' gives no filter. strCondBaseType starts as Nothing, which VB compares as equal
				' to "".
				strCondBaseType = " and a.basetype in (4"
			End If
			If pLoanBaseType Then
				If strCondBaseType <> "" Then
					strCondBaseType = strCondBaseType & ",5)"
				Else
					strCondBaseType = " and a.basetype in (5)"
				End If

			Else
				If strCondBaseType <> "" Then
					strCondBaseType = strCondBaseType & ")"
				End If
			End If

			' The npadate condition is always appended, so only accounts whose NPA date equals
			' pWorkingDate are realigned.
			strCondBaseType = strCondBaseType & " and am.npadate='" & pWorkingDate.ToString(SQLDATEFORMAT(False)) & "' "
			If blnNPAProjected Then
				' Only this first statement switches to the projected table; the three statements
				' after it always update inpaprovisionmaster and accountmaster.
				strSQL = "update inpaprojectedacmaster set npacode=ab.custnpacode from inpaprojectedacmaster i,"
			Else
				strSQL = "update inpaacmaster set npacode=ab.custnpacode from inpaacmaster i,"
			End If

			' The subquery ab selects accounts whose customer NPA code is positive and differs
			' from a positive account code. Only NPA rows with status 1 that are not reversed take
			' the customer code.
			strSQL = strSQL & "( select a.acno,c.npacode as custnpacode,am.npacode from accounts a,accountmaster am,customer c " & _
							 "where a.acno=am.acno and a.customernumber=c.code  and isnull(a.Status,0) <> 9 " & _
							 " and c.npacode>0 and ((c.npacode<>am.npacode and am.npacode>0))" & strCondBaseType & " )ab " & _
							 "where i.acno=ab.acno and IsNull(i.status,0)=1 and (i.isreversed = 0 or i.isreversed is null) "

			ExecuteQuery(strSQL, True, 180)
			lngCount = 0

			'Updating Inpaprovisionmaster for Interest	
			strSQL = "update inpaprovisionmaster set npacode=ab.custnpacode,provisionrate=np.intprorate," & _
					 "provision=(abs(baseamount) * np.intprorate)/100 " & _
					 "from inpaprovisionmaster i,inpaparameter np, " & _
					 "( select a.acno,c.npacode as custnpacode,am.npacode from accounts a,accountmaster am,customer c " & _
					 "where a.acno=am.acno and a.customernumber=c.code and isnull(a.Status,0) <> 9 " & _
					 " and  c.npacode>0 and ((c.npacode<>am.npacode and am.npacode>0))" & strCondBaseType & " )ab " & _
					 "where i.acno=ab.acno and np.code=ab.custnpacode and i.npanature=1 and (IsNull(i.status,0)=1) " & _
					 "and (i.isreversed=0 or i.isreversed is null)"

			ExecuteQuery(strSQL, True, 180)
			lngCount = 0

			'Updating Inpaprovisionmaster for AMount

			strSQL = "update inpaprovisionmaster set npacode=ab.custnpacode,provisionrate=np.amtprorate," & _
					 "provision=(abs(baseamount) * np.amtprorate)/100 " & _
					 "from inpaprovisionmaster i,inpaparameter np, " & _
					 "( select a.acno,c.npacode as custnpacode,am.npacode from accounts a,accountmaster am,customer c " & _
					 "where a.acno=am.acno and a.customernumber=c.code and isnull(a.Status,0) <> 9" & _
					 " and c.npacode>0 and ((c.npacode<>am.npacode and am.npacode>0))" & strCondBaseType & " )ab " & _
					 "where i.acno=ab.acno and np.code=ab.custnpacode and i.npanature=2 and (IsNull(i.status,0)=1) " & _
					 "and (i.isreversed=0 or i.isreversed is null)"

			ExecuteQuery(strSQL, True, 180)
			lngCount = 0
			' This must run last. The ab subquery in every statement depends on
			' accountmaster.npacode still differing from the customer code, so updating
			' accountmaster earlier would leave the master and provision updates matching nothing.
			strSQL = "update accountmaster set npacode=ab.custnpacode " & _
					 "from accountmaster ac,( select a.acno,c.npacode as custnpacode,am.npacode from accounts a,accountmaster am,customer c " & _
					 "where a.acno=am.acno and a.customernumber=c.code and isnull(a.Status,0) <> 9 " & _
					 "and c.npacode>0 and ((c.npacode<>am.npacode and am.npacode>0))" & strCondBaseType & " )ab " & _
					 "where ab.acno=ac.acno"

			ExecuteQuery(strSQL, True, 180)
			Return True
		Catch excp As Exception
			Throw LANVOVEXError(excp, "UpdateNPACodeWithNew", gModuleName, True)
		End Try
	End Function
	'Changes dated 04/02/2010
	'Purpose- calculation of customer NPA Code is returning the customer record with accounts in customer npa code
	'			and dpd is less than current npacode . so instead of premature npacode application application
	'			it is leading to the reversal and reraise of provsion.

	Public Function GetCustAcForNPAProvsion(ByVal pWorkingDate As Date, ByVal pIndicator As Integer, Optional ByVal blnNPAProjected As Boolean = False) As DataTable
		Dim strSQL As String

		Try
			' The subquery keeps customers with a positive NPA code, or a positive projected code
			' when blnNPAProjected is set, who have more than one account with a status other than
			' 9. The outer query then lists all of those customers' base type 4 and 5 accounts.
			strSQL = "select ab.custno,ab.custnpacode,a.basetype,a.acno," & _
					 "am.npacode,am.clearbalance,am.pendingclg,ab.custnpaProectedcode,am.npaprojectedcode " & _
					 "from accounts a,accountmaster am,( select c.code as custno,c.npacode as custnpacode,c.npaprojectedcode as custnpaProectedcode " & _
					 " from accounts a,accountmaster am,customer c " & _
					 " where a.acno=am.acno and c.code=a.customernumber"

			If blnNPAProjected Then
				strSQL = strSQL & " and c.npaprojectedcode>0 " & _
								  " and isnull(a.status,0)<> 9 group by c.code,c.npacode,c.npaprojectedcode"
			Else
				strSQL = strSQL & " and c.npacode>0 " & _
								  " and isnull(a.status,0)<> 9 group by c.code,c.npacode,c.npaprojectedcode"
			End If

			' Account types that appear as some type's npaactype are excluded, so accounts of
			' those types never enter the list.
			strSQL = strSQL & " having Count(c.Code) > 1 " & _
							  ")ab where ab.custno=a.customernumber and a.acno=am.acno and a.basetype in (4,5) and a.actype not in (select npaactype from accounttype where npaactype is not null)"    ''Advance or Loan

			If blnNPAProjected Then
				' Sorting by customer and then account code descending puts each customer's
				' highest-coded account first.
				strSQL = strSQL & " order by ab.custno,am.npaprojectedcode desc"
			Else
				strSQL = strSQL & " order by ab.custno,am.npacode desc"
			End If

			Return OpenDataTable(strSQL, "GetCustAcForNPAProvsion", True)

		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetCustAcForNPAProvision", gModuleName, True)
		End Try
	End Function
	Public Function ReverseStatusInNPA_Mst_Prov(ByVal pAcno As Double, ByVal pAcNPACode As Integer, ByVal pWorkingDate As Date, ByVal pIndicator As Integer, ByVal pblnFromCustOthAc As Boolean) As Boolean
		Dim strSQL As String

		' Nothing happens unless pblnFromCustOthAc is True. In that case, NPA master and provision
		' rows for the account with status 2 move to status 9; the other parameters are not used.
		' No Try block wraps these calls, so a failing ExecuteQuery surfaces its own exception.
		If pblnFromCustOthAc = True Then
			strSQL = "update inpaacmaster set status=9 where acno=" & pAcno & " and status=2"
			ExecuteQuery(strSQL, True, 180)
			strSQL = "update inpaprovisionmaster set status=9 where acno=" & pAcno & " and status=2"
			ExecuteQuery(strSQL, True, 180)
		End If
		Return True
	End Function
	'Change: 11/02/2010
	Public Function GetDetailsToGenProvVouchers(ByVal pWorkingDate As Date, ByVal pIndicator As Integer) As DataTable
		Dim strSQL As String
		Try
			' Lists provision rows waiting for vouchers (togeneratevoucher 1, status other than 9)
			' with the account type's provision ledger codes. The rows are ordered by account,
			' then ascending isreversed, then npanature, so each account's rows arrive together.
			strSQL = "select ab.npainterestprovisioncr,ab.npainterestprovisiondr,ab.npaprincipalprovisioncr," & _
					 "ab.npaprincipalprovisiondr,i.*,a.customernumber as custno,a.name as acname from inpaprovisionmaster i,accounts a,accounttype ab " & _
					 "where i.acno=a.acno and a.actype=ab.code and a.currencycode=ab.currencycode " & _
					 "and IsNull(i.status,0)<>9 and i.togeneratevoucher=1 order by i.acno,i.isreversed,i.npanature"

			Return OpenDataTable(strSQL, "NPAProvDetails", True)
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetDetailsToGenProvVouchers", gModuleName, True)
		End Try
	End Function
	'Changes dated 01/02/2010, purpose to edit the voucher by Backdate.
	Public Function UpdateStatusWhileProvVchGen(ByVal pAuto As Long, ByVal pWorkingDate As Date, ByVal pIsRev As Integer, ByVal pProvNature As Integer) As Boolean

		Dim strSQL As String
		Try
			' Setting togeneratevoucher to 2 removes the row from GetDetailsToGenProvVouchers,
			' which selects only 1. For a reversal, the row also gets status 9, records its whole
			' provision as the reversed amount and stamps the working date; pProvNature is not
			' used.
			If pIsRev = 1 Then
				strSQL = "update inpaprovisionmaster set status=9," & _
						 "reversamount=provision,lastdateofrevers='" & pWorkingDate.ToString(SQLDATEFORMAT(False)) & "'," & _
						 "togeneratevoucher=2 " & _
				"where auto=" & pAuto
			Else
				strSQL = "update inpaprovisionmaster set togeneratevoucher=2 " & _
						 "where auto=" & pAuto
			End If

			ExecuteQuery(strSQL, True, 180)
			Return True

		Catch excp As Exception
			Throw LANVOVEXError(excp, "UpdateStatusWhileProvVchGen", gModuleName, True)
		End Try
	End Function
	'Changes dated 18/02/2010
	'Purpose- calculation of customer NPA Code is returning the customer record with accounts in customer npa code
	'			and dpd is less than current npacode . so instead of premature npacode application application
	'			it is leading to the reversal and reraise of provsion.

	Public Function UpdateMaxCustNPACode(ByVal pWorkingDate As Date, ByVal pAdvBaseType As Boolean, ByVal pLoanBaseType As Boolean, Optional ByVal blnNPAProjected As Boolean = False) As Boolean

		Dim strSQL As String = String.Empty
		Dim strBaseType As String = String.Empty
		Try

			' Builds the same base-type filter as UpdateNPACodeWithNew. Both flags give "in
			' (4,5)", one flag gives its single type, and neither leaves the filter empty.
			If pAdvBaseType Then
				strBaseType = " and a.basetype in (4"
			End If
			If pLoanBaseType Then
				If strBaseType <> "" Then
					strBaseType = strBaseType & ",5)"
				Else
					strBaseType = " and a.basetype in (5)"
				End If

			Else
				If strBaseType <> "" Then
					strBaseType = strBaseType & ")"
				End If
			End If

			If blnNPAProjected Then
				strSQL = "update customer set npaprojectedcode=a1.maxnpacode"
			Else
				strSQL = "update customer set npacode=a1.maxnpacode"
			End If

			' Sets each customer's code, or projected code when blnNPAProjected is set, to the
			' highest positive account NPA code. This applies only when the customer has more than
			' one qualifying account. Example: account codes 2 and 4 give the customer 4, while a
			' customer with one such account is left unchanged. The source is am.npacode in both
			' modes.
			strSQL = strSQL & " from customer c , (select a.customernumber, max(am.npacode) as maxnpacode" & _
				" from accounts a,accountmaster am where a.acno=am.acno" & _
				" " & strBaseType & " and isnull(am.npacode,0)>0 and IsNull(a.status,0)<>9 " & _
				" and a.actype not in (select npaactype from accounttype where npaactype is not null) group by a.customernumber" & _
				" having count(*)>1 ) a1 Where a1.CustomerNumber = c.Code"

			ExecuteQuery(strSQL, True, 180)
			Return True
		Catch excp As Exception

			Throw LANVOVEXError(excp, "UpdateMaxCustNPACode", gModuleName, True)
		End Try
	End Function

	'Changes dated 13/02/2010
	Public Function GetTotalSecurityAmount(ByVal pAcno As Double, ByVal pWorkingdate As Object) As Double
		Dim tblLimitAccInfo As DataTable
		Dim dblSecurityAmt As Double
		Dim strSQL As String
		Try
			' Adds the valueN of security field 99 over the account's limits with status not 9 and
			' authorised 0. Only limits whose renewal date is on or after the working date count,
			' and a null sum becomes 0.
			strSQL = "select l.acno," & GetIsNullForSQL() & "(sum(s.valueN),0) as TotalLimit from limitaccount l, securitydata s " & _
					 " where(l.status <> 9 And l.acno = s.acno And l.limitnumber = s.limitnumber And s.fieldNumber = 99) " & _
					 " and renewaldate >='" & CDate(pWorkingdate).ToString(SQLDATEFORMAT(False)) & "' and s.status <> 9 and l.authorised = 0 " & _
					 " and l.acno =" & pAcno & " group by l.acno "
			tblLimitAccInfo = OpenDataTable(strSQL, tblLimitAccInfo, "", True)
			' No matching limit means no row, and the amount returned is then 0.
			If tblLimitAccInfo.Rows.Count > 0 Then
				dblSecurityAmt = tblLimitAccInfo.Rows(0).Item("TotalLimit")
			Else
				dblSecurityAmt = 0
			End If

		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetTotalSecurityAmount", gModuleName, True)
		End Try
		Return dblSecurityAmt
	End Function

	''' <summary>
	''' Looks up the provision account type for an account type, NPA code and currency. Single
	''' quotes in the currency code are doubled so the value stays one SQL string literal. A null
	''' column becomes 0 in the SQL itself.
	''' </summary>
	Public Function GetNPAProvisionAcType(ByVal intActype As Integer, ByVal bytNPAcode As Byte, _
												ByVal strCurrencyCode As String) As Integer
		Dim strSQL As String
		Dim objScalar As Object
		Try
			If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
				strSQL = "select  nvl(provisionAcType,0) from NPAPROVISIONACCTL where actype=" & intActype & " and Npacode=" & bytNPAcode & " and currencycode='" & Replace(strCurrencyCode, "'", "''") & "'"
			Else
				strSQL = "select  isnull(provisionAcType,0) from NPAPROVISIONACCTL where actype=" & intActype & " and Npacode=" & bytNPAcode & " and currencycode='" & Replace(strCurrencyCode, "'", "''") & "'"
			End If
			objScalar = ExecuteScalar(strSQL, True)
			' When ExecuteScalar yields Nothing the method returns 0; otherwise the object is
			' converted to Integer on return.
			If IsNothing(objScalar) Then
				Return 0
			Else
				Return objScalar
			End If
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetNPAProvisionAcType", gModuleName, True)
		End Try
	End Function
	'Change Date: 11/02/2010 Purpose:Updation of Npaacno in provision table
	Public Sub UpdateNPAAcno(ByVal dblAcno As Double, ByVal dblNPAAcno As Double)
		Dim strSQL As String
		Try
			' Rows whose status is null are not updated, because in SQL null <> 9 is not true.
			strSQL = "Update iNPAAcMaster set  NPAAccount =" & dblNPAAcno & " where acno =" & dblAcno & " and status <> 9"
			ExecuteQuery(strSQL, True, 180)
		Catch excp As Exception
			Throw LANVOVEXError(excp, "UpdateNPAAcno", gModuleName, True)
		End Try
	End Sub

	''' <summary>
	''' Returns the NPAAccount stored for the account, with null turned into 0 by the SQL and a
	''' Nothing result returned as 0.
	''' </summary>
	Public Function GetNPAAcno(ByVal dblAcno As Double) As Double
		Dim strSQL As String
		Dim objScalar As Object
		Try
			If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
				strSQL = "select  nvl(NPAAccount,0) from iNPAAcMaster where acno=" & dblAcno
			Else
				strSQL = "select  Isnull(NPAAccount,0) from iNPAAcMaster where acno=" & dblAcno
			End If
			objScalar = ExecuteScalar(strSQL, True)
			If IsNothing(objScalar) Then
				Return 0
			Else
				Return objScalar
			End If
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetNPAAcno", gModuleName, True)
		End Try
	End Function
	'Change Date: 11/02/2010 Purpose: Updation of provision in Accountmaster Table
	Public Sub UpdateProvisionAmt(ByVal dblAcno As Double, ByVal decAmt As Decimal, ByVal isblnRev As Boolean)
		Dim strSQL As String = String.Empty
		Try
			' A normal call overwrites accumulatedint with decAmt. A reversal subtracts decAmt
			' from the stored value instead, so 1200 reversed by 200 leaves 1000.
			If isblnRev = False Then
				strSQL = "Update accountmaster  set  accumulatedint =" & decAmt & " where acno =" & dblAcno
			Else
				strSQL = "Update accountmaster  set  accumulatedint = accumulatedint -" & decAmt & " where acno =" & dblAcno
			End If
			ExecuteQuery(strSQL, True, 180)
		Catch excp As Exception
			Throw LANVOVEXError(excp, "UpdateProvisionAmt", gModuleName, True)
		End Try
	End Sub
	''' <summary>
	''' Counts the account's authorised transactions with status 0 or null. A result of 0 means no
	''' such transaction exists today.
	''' </summary>
	Public Function IsAcCrDrTrn(ByVal dblacno As Double) As Long
		Dim strSQL As String
		Dim objScalar As Object
		Try
			strSQL = "select  count(*) from dailytransactions where acno=" & dblacno & " and authorised=1 and " & GetIsNullForSQL() & "(status,0)=0"
			objScalar = ExecuteScalar(strSQL, True)
			If IsNothing(objScalar) Then
				Return 0
			Else
				Return objScalar
			End If
		Catch excp As Exception
			Throw LANVOVEXError(excp, "UpdateProvisionAmt", gModuleName, True)
		End Try
	End Function

	'Change Date 01.03.2010 Purpose-Though the NPA Classification is correct but while gernalting voucher the 
	' account posting is incorrect
	Public Function GetNPAProvisionExpense(ByVal intActype As Integer, ByVal bytNPAcode As Byte, _
												ByVal strCurrencyCode As String, ByRef dblNPAProvisionAcNo As Double, ByRef dblNPAExpenseAcno As Double) As Boolean

		Dim rsTemp As DataTable
		Dim strSQL As String
		Try
			' The account numbers come back through the ByRef parameters. The Boolean only reports
			' whether a control row exists for the account type, NPA code and currency.
			If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
				strSQL = "select  nvl(NPAProvisionAcNo,0) as  NPAProvisionAcNo,nvl(NPAExpenseAcno,0) as  NPAExpenseAcno from NPAPROVISIONACCTL where actype=" & intActype & " and Npacode=" & bytNPAcode & " and currencycode='" & Replace(strCurrencyCode, "'", "''") & "'"
			Else
				strSQL = "select  isnull(NPAProvisionAcNo,0) as  NPAProvisionAcNo,isnull(NPAExpenseAcno,0) as  NPAExpenseAcno from NPAPROVISIONACCTL where actype=" & intActype & " and Npacode=" & bytNPAcode & " and currencycode='" & Replace(strCurrencyCode, "'", "''") & "'"
			End If
			'Purpose- the record will be return even though that exist but acno no not updated
			rsTemp = OpenDataTable(strSQL, "", True)

			' When no row is found, False is returned and both ByRef values keep whatever the
			' caller passed in.
			If rsTemp.Rows.Count > 0 Then
				dblNPAProvisionAcNo = IIf(IsDBNull(rsTemp.Rows(0)("NPAProvisionAcNo")), 0, rsTemp.Rows(0)("NPAProvisionAcNo"))
				dblNPAExpenseAcno = IIf(IsDBNull(rsTemp.Rows(0)("NPAExpenseAcno")), 0, rsTemp.Rows(0)("NPAExpenseAcno"))
				Return True
			Else
				Return False
			End If
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetNPAProvisionAcType", gModuleName, True)
		End Try
	End Function
	'Change: 06/04/2010 Purpose: to get the access principle
	Public Function GetAccessPrinciple(ByVal dblAcno As Double) As Decimal
		Dim strSQL As String
		Dim objScalar As Object
		Try
			' Gives recovered principal minus due principal, with nulls counted as 0.
			strSQL = "select (" & GetIsNullForSQL() & "(recprinciple,0) - " & GetIsNullForSQL() & "(DuePrinciple,0)) as AccessPrinciple from LoanDetails where acno=" & dblAcno

			objScalar = ExecuteScalar(strSQL, True)
			If IsNothing(objScalar) OrElse IsDBNull(objScalar) Then objScalar = 0
			' A negative difference is clamped to 0. Example: 5000 recovered against 3000 due
			' gives 2000, while 1000 recovered against 3000 due gives 0.
			If CDec(objScalar) < 0 Then
				objScalar = 0
			End If
			Return objScalar
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetAccessPrinciple", gModuleName, True)
		Finally
			objScalar = Nothing
		End Try
	End Function
	''' <summary>
	''' Returns the due date of the highest schedule serial number at or below intPaidInst. Example:
	''' with serials 1 to 12 and 3 paid, it returns serial 3's date; with only serials 1 and 2
	''' present and 5 paid, it returns serial 2's date.
	''' </summary>
	Public Function getLastInstPaidDate(ByVal dblacno As Double, ByVal intPaidInst As Integer) As Date
		Dim strSQL As StringBuilder
		Dim rsTemp As DataTable

		Try

			strSQL = New StringBuilder
			strSQL.Append("select top 1 SerialNo, InstalmentDate from LoanRepaymentsSchedule where acno = " & dblacno & " and SerialNo <= " & intPaidInst & " order by SerialNo desc ")
			rsTemp = OpenDataTable(strSQL.ToString, "", True)
			If rsTemp.Rows.Count > 0 Then
				Return rsTemp.Rows(0)("InstalmentDate")
			Else
				' Returning Nothing from a Date function yields Date.MinValue, so callers see that
				' value when the account has no matching schedule row.
				Return Nothing
			End If
		Catch excp As Exception
			Throw LANVOVEXError(excp, "getLastInstPaidDate", gModuleName, True)
		Finally
			strSQL = Nothing
		End Try
	End Function

	Public Function GetDetailsToGenClaimVouchers(ByVal pWorkingDate As Date, ByVal pIndicator As Integer) As DataTable
		Dim strSQL As String
		Try
			' PendingGuarantee is the guarantee amount minus the amount already claimed, with
			' nulls as 0; for example, 100000 guaranteed and 40000 claimed gives 60000. Only
			' interest-nature rows calculated on the working date and still awaiting vouchers are
			' listed. An account with several guarantee rows returns each provision row once per
			' guarantee.
			strSQL = "select " & GetIsNullForSQL() & "(l.Guaranteeamount,0)-" & GetIsNullForSQL() & "(claimamount,0) as " & _
					 "PendingGuarantee,lm.GLAccountNo,ab.npainterestprovisioncr,ab.npainterestprovisiondr,ab.npaprincipalprovisioncr," & _
					 "ab.npaprincipalprovisiondr,i.*,a.customernumber as custno,a.name as acname from inpaprovisionmaster i,accounts a,accounttype ab,loanguarantee l,LoanGuaranteeMast lm " & _
					 " where i.acno=a.acno and a.actype=ab.code and a.currencycode=ab.currencycode and a.acno =l.acno " & _
					 " and l.guaranteedby = lm.code  and dateofcalculation = '" & GetDateStringForSQL(pWorkingDate, False) & "'  " & _
					 " and i.npanature = 1 and " & GetIsNullForSQL() & "(i.status,0)<>9 and i.togeneratevoucher=1 order by i.acno,i.isreversed,i.npanature "
			Return OpenDataTable(strSQL, "NPAClaimDetails", True)
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetDetailsToGenClaimVouchers", gModuleName, True)
		End Try
	End Function
	Public Function GetMaxNPACode(ByVal lngCustno As Long) As Integer
		Dim strSQL As String
		Dim objScalar As Object

		Try
			' Takes the highest NPA code over the customer's base type 4 and 5 accounts whose
			' status is not 9 and whose processover is 1. isnull turns the null max of an empty
			' set into 0.
			strSQL = "select " & GetIsNullForSQL() & "(max(NPACode),0) as NPAcode " & _
				" from Accounts A,AccountMaster AM where A.Acno = AM.ACno and A.Customernumber=" & lngCustno & _
				" and A.Basetype between 4 and 5 and  " & GetIsNullForSQL() & "(status ,0) <>  9" & _
				" and " & GetIsNullForSQL() & "(processover,0)=  1"


			objScalar = ExecuteScalar(strSQL, True)
			' Both a Nothing and a DBNull result give 0, so the caller always receives an integer.
			If IsNothing(objScalar) OrElse IsDBNull(objScalar) Then
				Return 0
			Else
				Return CType(objScalar, Integer)
			End If
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetMaxNPACode", gModuleName, True)
		End Try
	End Function
	Public Function getListForNPAMovement(ByVal dtCalcDate As Date) As DataTable
		Dim strSQL As String
		Try
			' Selects NPA master rows dated on the calculation date that came from movement
			' (IsFromMovement 1), have status 2 and have an NPA code of 2 or less.
			strSQL = "select a.CustomerNumber,ip.branchcode,ip.acno,ip.npacode,a.currencycode from inpaacmaster ip inner join accounts a on ip.Acno =a.acno  where dateofcal ='" & GetDateStringForSQL(dtCalcDate, False) & "' and isnull(IsFromMovement,0) =1 and ip.status =2 and ip.npacode <=2"
			Return OpenDataTable(strSQL, "", True)
		Catch excp As Exception
			Throw LANVOVEXError(excp, "getListForNPAMovement", gModuleName, True)
		End Try
	End Function


	Public Function getListForNPANewAccount(ByVal dtCalcDate As Date) As DataTable
		Dim strSQL As String
		Try
			' Takes rows dated on the calculation date with IsFromMovement 0 or null and status 1,
			' the opposite movement flag of getListForNPAMovement.
			strSQL = "select a.CustomerNumber,ip.branchcode,ip.acno,ip.npacode,a.currencycode from inpaacmaster ip inner join accounts a on ip.Acno =a.acno  where dateofcal ='" & GetDateStringForSQL(dtCalcDate, False) & "' and isnull(IsFromMovement,0) =0 and ip.status =1 "
			Return OpenDataTable(strSQL, "", True)
		Catch excp As Exception
			Throw LANVOVEXError(excp, "getListForNPAMovement", gModuleName, True)
		End Try
	End Function


	'Refix previous npacode for customer base account
	Public Sub UpdateMaxNPACodeForCustAccounts(ByVal lngCustno As Long, ByVal bytNPACode As Byte, ByVal dtworkingdate As Date)
		Try
			' Every account of the customer with status not 9, processover 1 and a last NPA
			' calculation on the working date gets bytNPACode. Accounts last calculated on another
			' date keep their code.
			ExecuteQuery("update accountmaster set npacode = " & bytNPACode & " where acno in(Select acno from accounts where customernumber =" & lngCustno & ") and " & GetIsNullForSQL() & "(status,0) <> 9 and processover =1  and lastnpacaldate = '" & GetDateStringForSQL(dtworkingdate, False) & "'", True, 180)
		Catch excp As Exception
			Throw LANVOVEXError(excp, "UpdateMaxNPACodeForCustAccounts", gModuleName, True)
		End Try
	End Sub

	'REFIX THE NPACODE TO ACCOUNTS BASED ON PREVIOUS NPACODE
	Public Sub UpdateNPACode(ByVal dblAcno As Double, ByVal bytNPACode As Byte)
		Try
			' Overwrites the account's NPA code without checking status or date, so the caller
			' decides when this applies.
			ExecuteQuery("update accountmaster set npacode = " & bytNPACode & " where acno =" & dblAcno, True, 180)
		Catch excp As Exception
			Throw LANVOVEXError(excp, "UpdateMaxNPACodeForCustAccounts", gModuleName, True)
		End Try
	End Sub

End Class
