' Reads and writes account limits in the LimitAccount table, together with the related
' SecurityData, InsuranceDetails, InsuranceSlabDetails and repayment schedule rows. A limit is
' identified by the pair of account number and limit number. Methods build SQL text by
' concatenation and run it through OpenDataTable, ExecuteScalar or ExecuteQuery. DBType chooses
' between the Oracle dialect (nvl, date + days, rownum) and the other dialect (IsNull, DATEADD,
' top 1). Many queries share one filter pattern: status 9 rows are excluded and authorised 0 rows
' are used. When bank parameters switch on DP or stock checking, a limit counts only while its
' renewal dates, moved forward by a grace period, reach the working date. Each Catch block passes
' the exception, the method name and gModuleName to LANVOVEXError and throws what comes back.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dLimitAccount
    Inherits DataCommon

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every Catch block, so each raised error
    ''' carries this class path.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLimitAccount"

	''' <summary>
	''' Gives dbHelper.GetFieldNames its table for the column lists in GetRecord and
	''' GetListToUpdateSecChgReg, and names most of the returned DataTables; a few methods pass
	''' other names such as "DPWR", "LimitInfo" or an empty string.
	''' </summary>
	Protected Const TableName As String = "LimitAccount"

	''' <summary>
	''' Returns the single limit keyed by account and limit number. A supplied sQuery replaces the
	''' built statement entirely, and pAcno and pLimitNumber are then ignored.
	''' </summary>
	Public Function GetRecord(ByVal pAcno As Double, ByVal pLimitNumber As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
		'********************************************************************************************
		' Purpose       :   This Function will return DataTable which will be populated with datas
		'                   from database.
		' Output        :   Function return DataTable with data.
		'********************************************************************************************
		Dim strSQL As String
		Try
			If IsNothing(sQuery) Then
				' No status or authorised filter is applied here, so a row marked status 9 is
				' still returned, unlike most reads in this class.
				strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " From LimitAccount Where Acno=" & pAcno & " And LimitNumber=" & pLimitNumber
			Else
				strSQL = sQuery
			End If
			GetRecord = OpenDataTable(strSQL, TableName, True)
		Catch oExcept As Exception
			Throw LANVOVEXError(oExcept, "GetRecord", gModuleName, True)
		End Try

	End Function

	''' <summary>
	''' Assigns limit numbers to newly added rows and then writes every pending change in rs in one
	''' UpdateDataTable call. Rows that are already saved keep their LimitNumber, because only rows
	''' in the DataRowState.Added state are numbered.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
		' ***********************************************************************************************
		' Purpose       :   Insert or Update limit account records into the database.
		' Parameters    :   rs - DataTable of limit account rows to update database.
		' Output        :   Boolean.
		' Date Created  :   11/07/07
		' ***********************************************************************************************
		Try
			' Keyed by account number, so a table that holds new limits for several accounts keeps
			' a separate sequence for each account. For example, two new rows for the same account
			' must not both receive the stored maximum plus one.
			Dim lastNo As New Dictionary(Of Double, Integer)

			' Each number is read from saved rows and from rows numbered earlier in this call.
			For Each objRow As DataRow In rs.Rows
				If objRow.RowState = DataRowState.Added Then
					' GetNextLimitNo is wrapped in a lambda, so it runs only when NextNumberInSave
					' invokes it and not once for every row up front. AcNo is converted with CDbl
					' to match the Double dictionary key.
					objRow.Item("LimitNumber") = NextNumberInSave(lastNo, CDbl(objRow.Item("AcNo")), Function() GetNextLimitNo(objRow.Item("AcNo")))
				End If
			Next
			' Numbering has to finish before this call, because each row is written with whatever
			' LimitNumber it holds at this point.
			Return UpdateDataTable(rs, True)
		Catch excep As Exception
			Throw LANVOVEXError(excep, "InsertUpdateRecord", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Returns the next limit number as the highest stored LimitNumber plus one, counted over rows
	''' of every status, so a number held by a status 9 row is not handed out again. Example: stored
	''' limits 1, 2 and 5 give 6. An account with no limits makes max() return NULL, which is mapped
	''' to 1.
	''' </summary>
	Public Function GetNextLimitNo(ByRef pAcno As Double) As Short
		Try
			' An aggregate without GROUP BY returns one row, so the Rows.Count test only guards
			' the empty case. If no row came back, nothing would be assigned and the Short default
			' 0 would be returned.
			Dim objM As DataTable = OpenDataTable("select max(LimitNumber)+ 1 as NewValue from LimitAccount where acno=" & pAcno, "", True)
			If objM.Rows.Count > 0 Then
				' IIf evaluates both arms before choosing, which does no harm here because reading
				' the cell has no side effect. A non-null value is narrowed to Short on
				' assignment.
				GetNextLimitNo = IIf(IsDBNull(objM.Rows(0)(0)), 1, objM.Rows(0)(0))
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetNextLimitNo", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Lists each security code used by the account's limits that are not yet charge-registered
	''' (ischargesreg 0 or NULL), one row per code with its description. Status is not filtered.
	''' </summary>
	Public Function GetDistSecurityLstForChgReg(ByVal pAcno As Double) As DataTable
		'********************************************************************************************
		' Purpose       : This Function will return DataTable which will be populated with datas
		'         from database.
		' Output        : Function return DataTable with data.
		'********************************************************************************************
		Dim strSQL As String
		Try
			Dim strUICultureName As String = ""
			Dim objCI As System.Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
			' The current thread's UI culture name chooses the language of the security nature
			' description on the Oracle path; the other path reads securitynature directly and
			' does not use it.
			strUICultureName = objCI.TextInfo.CultureName
			objCI = Nothing
			If DBType = DataBaseTypeEnum.Oracle Then
				' GetSubQueryForLang supplies a row source whose columns are referenced as
				' securitynature.*, which is why the select list and the join condition use that
				' name and not a short alias.
				strSQL = "select distinct(c.securitycode),securitynature.descr from LimitAccount c, " & _
						GetSubQueryForLang("securitynature", strUICultureName) & " where c.acno = " & pAcno & _
						" And (c.ischargesreg = 0 Or c.ischargesreg Is Null) and securitynature.code=c.securitycode"
			Else
				' DISTINCT applies to the whole selected row, so a code that appears on several
				' limits with the same description is listed once.
				strSQL = "select distinct(c.securitycode),sn.descr from LimitAccount c,securitynature sn " & _
					"Where c.acno = " & pAcno & " And (c.ischargesreg = 0 Or c.ischargesreg Is Null) and sn.code=c.securitycode"
			End If
			GetDistSecurityLstForChgReg = OpenDataTable(strSQL, TableName, True)
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetDistSecurityLstForChgReg", gModuleName, True)
		End Try
	End Function


	''' <summary>
	''' Tells whether the account already has a limit, of any status other than 9, with the given
	''' limit nature and security code. It returns True when the count is above zero. A missing
	''' table or an empty result jumps to EmptyDT and leaves the Boolean default False.
	''' </summary>
	Public Function checkLimitSec_Nature(ByVal pAcno As Double, ByVal pLimitNature As Short, ByVal pSecNature As Short) As Boolean
		Try
			Dim objDT As DataTable
			Dim strSQL As String

			strSQL = "select count(*) from LimitAccount where acno=" & pAcno & " and " & _
			GetIsNullForSQL() & "(status,0)<>9 and limitnature=" & pLimitNature & " and securitycode=" & pSecNature
			objDT = OpenDataTable(strSQL, TableName, True)
			If Not objDT Is Nothing Then
				If objDT.Rows.Count > 0 Then
					' Concatenating with an empty string before Val turns a DBNull count into 0
					' instead of failing the numeric conversion.
					If Val(objDT.Rows(0)(0) & "") > 0 Then
						checkLimitSec_Nature = True
					Else
						checkLimitSec_Nature = False
					End If
					Exit Function
				Else
					GoTo EmptyDT
				End If
			Else
				GoTo EmptyDT
			End If

EmptyDT:        objDT = Nothing
		Catch ex As Exception
			Throw LANVOVEXError(ex, "checkLimitSec_Nature", gModuleName, True)
		End Try

	End Function

	''' <summary>
	''' Totals the limit amounts of the account's rows that have a status other than 9 and
	''' authorised 0 or NULL, and hands the total back through crtnLimit, matching the header's
	''' Nothing return. pBranchCode and pWorkingDate do not enter the query, so no renewal date or
	''' grace period test is applied.
	''' </summary>
	Public Function GetOnlyLimitForRateChgGBL( _
		 ByVal pBranchCode As Integer, _
		 ByVal pWorkingDate As Object, _
		 ByVal pAcno As Double, _
		 ByRef crtnLimit As Decimal, _
		 ByRef crtnDPower As Decimal, Optional ByVal pIncludeTODLimit As Boolean = False) As Object
		' *****************************************************************************************************************************************************************************
		' Purpose       :   Returns the total limit amount of an account in crtnLimit.
		' Parameters    :   pAcno    - Account Number
		' Return        :   Nothing
		' Date Created  :	01/02/2010
		' *****************************************************************************************************************************************************************************
		Try

			Dim objDT As DataTable, sQuery As String
			' Both outputs are set to zero first, so a caller sees 0 when no limit matches or the
			' sum is NULL. crtnDPower stays 0 on every path shown.
			crtnLimit = 0
			crtnDPower = 0
			sQuery = "select sum(l.amount) as lmtamt " & _
					 "from LimitAccount l " & _
					 "where l.acno=" & pAcno & " and " & _
					 GetIsNullForSQL() & "(l.status,0)<>9 and (l.authorised=0 or l.authorised is null)"
			' By default only rows whose todatint is 0 or NULL are summed. Passing True also adds
			' the TOD rows. Example: limits of 100000 (todatint 0) and 20000 (todatint 2) give
			' 100000 by default and 120000 with the flag.
			If pIncludeTODLimit = False Then
				sQuery = sQuery & " and " & GetIsNullForSQL() & "(l.todatint,0)  =  0 "
			End If
			objDT = OpenDataTable(sQuery, TableName, True)
			If objDT.Rows.Count > 0 Then
				If Not IsDBNull(objDT.Rows(0).Item("lmtamt")) Then
					crtnLimit = objDT.Rows(0).Item("lmtamt")
				End If
			End If
			objDT = Nothing
		Catch oExcept As Exception
			' The outputs are reset again before the rethrow, so a caller that catches the error
			' does not keep a partly filled value.
			crtnLimit = 0
			crtnDPower = 0
			Throw LANVOVEXError(oExcept, "GetOnlyLimitForRateChgGBL", gModuleName, True)
		End Try

	End Function

	''' <summary>
	''' Builds a caret-separated summary of the account's current limits as of a working date. The
	''' fields are: total limit, drawing power net of frozen amounts, total stock, valid insurance
	''' amount, five limit dates, and finally the earliest insurance renewal date. Example:
	''' 500000^420000^600000^250000^ followed by the dates. An empty string is returned when no
	''' working date can be found.
	''' </summary>
	Public Function GetLimitDetailsList( _
		ByVal pAcno As Double, _
		ByVal pBranchId As Integer, _
		Optional ByRef ForDate As Object = Nothing, _
		Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mBankNature As Boolean = False, Optional ByVal pDoNotCheckRenewCond As Boolean = False) As String
		'***************************************************************************************************************
		'' Purpose   :   This Function will return Date and Limit of An Account No.
		'' Parameters    :   AcNo - Account Number, ForDate - working Date/ Optional if you want and any other date
		'' Return        :   Date and Limit.
		'' Date Created  :	26/09/2005
		''***************************************************************************************************************
		Dim objDT As DataTable
		Dim sRtn As String = ""
		Dim sFields As String
		Dim dWorkingDate As Date = Nothing, strQuery As String
		Try
			Dim objBranch As New dBranchMaster

			' With no ForDate, the branch's own working date is read from branchmaster through
			' dBranchMaster.GetRecord. A ready-made query is passed so that only that column is
			' fetched.
			If IsNothing(ForDate) Then
				strQuery = "select workingdate from branchmaster where code=" & pBranchId
				objDT = objBranch.GetRecord(pBranchId, strQuery)
				If objDT.Rows.Count > 0 AndAlso Not IsDBNull(objDT.Rows(0).Item("WorkingDate")) Then
					dWorkingDate = objDT.Rows(0).Item("WorkingDate")
				End If
				objDT = Nothing
				objBranch = Nothing
			Else
				dWorkingDate = CDate(ForDate)
			End If
			' A Date set to Nothing equals DateTime.MinValue, so this test catches both a missing
			' branch row and a NULL WorkingDate.
			If dWorkingDate = Nothing Then
				GetLimitDetailsList = ""
				Exit Function
			End If
			' Only when both flags are set are the five dates translated through RegionDateMst,
			' taking the earliest RegionDate whose Englishdate matches. Otherwise the raw earliest
			' dates are used. The translated form is paired with a GROUP BY on those dates further
			' down.
			If mShowSecondDate Then
				If mBankNature = True Then
					sFields = " (Select min(RegionDate) from RegionDateMst where Englishdate = renewaldate ) as lmtrendt , (Select min(RegionDate) from RegionDateMst where Englishdate = docrenewaldate) as docrendt, " & _
							  "  (Select min(RegionDate) from RegionDateMst where Englishdate = sanctiondate) as lmtsancdt, " & _
							  "  (Select min(RegionDate) from RegionDateMst where Englishdate = stockrenewaldate) as stkrendt, " & _
							  " (Select min(RegionDate) from RegionDateMst where Englishdate = DocumentDate) as DocDate "
				Else
					sFields = " min(renewaldate) as lmtrendt, min(docrenewaldate) as docrendt, min(sanctiondate) as lmtsancdt," & _
								 "min(stockrenewaldate) as stkrendt,min(DocumentDate) as DocDate "
				End If
			Else
				sFields = " min(renewaldate) as lmtrendt, min(docrenewaldate) as docrendt, min(sanctiondate) as lmtsancdt," & _
							 "min(stockrenewaldate) as stkrendt,min(DocumentDate) as DocDate "
			End If
			Dim strCondition As String = ""
			Dim strCondition1 As String = ""
			Dim strFinalStr As String = ""
			Dim objDP As New dBankParameters
			Dim objA As New dAccountType
			Dim mDPChk As Boolean
			Dim mStkChk As Boolean
			Dim mGraceDays As Integer
			objDP.GetDPChekingDetails(mDPChk, mStkChk, mGraceDays)
			' The grace days read from bank parameters are overwritten here. The date conditions
			' use the account type's limit grace period, while the flags mDPChk and mStkChk still
			' come from bank parameters.
			mGraceDays = 0
			mGraceDays = objA.GetLimitGracePeriodFromAcType(pAcno)
			' With DP checking on, a limit is counted only while both its renewal date and its
			' document renewal date, each moved forward by the grace days, reach the working date.
			' Example: grace 15, RenewalDate 1 March and working date 10 March gives 16 March >=
			' 10 March, so the limit counts. On 17 March it would drop out.
			If mDPChk = True Then
				If DBType = DataBaseTypeEnum.Oracle Then
					strCondition1 = " and renewaldate is not null  and (RenewalDate + " & mGraceDays & ") > ='" & GetDateStringForSQL(dWorkingDate, False) & "'" & _
					 " and docrenewaldate is not null and (DocRenewaldate + " & mGraceDays & ") >='" & GetDateStringForSQL(dWorkingDate, False) & "' "
				Else
					' For this bank nature, rows with TodAtInt 2 get no grace on RenewalDate and
					' must have a renewal date on or after the working date itself. Every other
					' row keeps the grace period.
					If getBankNature() = BankNatureEnum.MICRO_FINANCE_PLUS Then
						strCondition1 = " and ((renewaldate is not null  and DATEADD(day," & mGraceDays & ",RenewalDate)>='" & GetDateStringForSQL(dWorkingDate, False) & "' and isnull(TodAtInt,0) <> 2) " & _
										"or (renewaldate is not null  and RenewalDate>='" & GetDateStringForSQL(dWorkingDate, False) & "' and isnull(TodAtInt,0) = 2)) " & _
										"  and docrenewaldate is not null and DATEADD(day," & mGraceDays & ",docrenewaldate)>='" & GetDateStringForSQL(dWorkingDate, False) & "'"
					Else
						strCondition1 = " and renewaldate is not null  and DATEADD(day," & mGraceDays & ",RenewalDate)>='" & GetDateStringForSQL(dWorkingDate, False) & "'" & _
					" and docrenewaldate is not null and DATEADD(day," & mGraceDays & ",docrenewaldate)>='" & GetDateStringForSQL(dWorkingDate, False) & "' "
					End If
				End If
			End If
			' Stock checking keeps a row that has no stock renewal date. A row that has one must
			' still be within the grace period and have todatint 0, so a TOD row with a stock
			' renewal date is left out.
			If mStkChk = True Then
				If DBType = DataBaseTypeEnum.Oracle Then
					strCondition1 = strCondition1 & " AND (stockrenewaldate IS NULL or ((stockrenewaldate + " & mGraceDays & ") >='" & GetDateStringForSQL(dWorkingDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
				Else
					strCondition1 = strCondition1 & " AND (stockrenewaldate IS NULL or (DATEADD(DAY," & mGraceDays & ",stockrenewaldate)>='" & GetDateStringForSQL(dWorkingDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
				End If
			End If
			' The insurance amount counts only policies whose own renewal date is on or after the
			' working date, with no grace period.
			strCondition = " and i.renewaldate is not null and i.renewaldate>='" & GetDateStringForSQL(dWorkingDate, False) & "'"
			If DBType = DataBaseTypeEnum.Oracle Then
				' Drawing power is the sum over the account's limits minus the frozen amounts
				' whose frozenfrom..frozenupto range covers the working date. In this Oracle text
				' the uncorrelated subqueries are wrapped in max(), giving one value beside the
				' aggregates. Example: drawing power 500000 with 80000 frozen gives totdp 420000.
				strQuery = "select sum(amount) as totlmt,nvl(sum(drawingpower),0)" & _
				"-nvl(max((select nvl(sum(frozenamount),0) from frozenlimit f where f.acno=" & pAcno & " and '" & GetDateStringForSQL(dWorkingDate, False) & "'" & _
				" between f.frozenfrom and f.frozenupto and f.authorised=1 and nvl(f.status,0)<>9)),0)" & _
				" as totdp, sum(stockvalue) as totstock, max((select nvl(sum(insuranceamount),0) from insurancemaster i where acno=" & pAcno & " and nvl(i.status,0)<>9 " & strCondition & ")) insamt, " & sFields & _
				"   from LimitAccount l where acno=" & pAcno & " and nvl(status,0)<>9 and l.authorised=0  " & strCondition1 & " "
			Else
				strQuery = "select sum(amount) as totlmt,"
				' When pDoNotCheckRenewCond is set, drawing power comes from a separate subquery
				' that still applies the DP and stock conditions, while the outer query below
				' skips strCondition1. The totals then include limits that fail the date checks,
				' but the drawing power does not. The Oracle path does not look at this flag.
				If pDoNotCheckRenewCond Then
					strQuery = strQuery & " isnull((select sum(drawingpower) from limitaccount where acno=" & pAcno & " and IsNull(status,0)<>9 and authorised=0  " & _
									 " " & strCondition1 & " ) ,0) "
				Else
					strQuery = strQuery & " isnull(sum(drawingpower),0) "
				End If
				strQuery = strQuery & " -isnull((select isnull(sum(frozenamount),0) from frozenlimit f where f.acno=" & pAcno & " and '" & GetDateStringForSQL(dWorkingDate, False) & "'" & _
				" between f.frozenfrom and f.frozenupto and f.authorised=1 and IsNull(f.status,0)<>9),0)" & _
				" as totdp, sum(stockvalue) as totstock, insamt=(select isnull(sum(insuranceamount),0) from insurancemaster i where acno=" & pAcno & " and IsNull(i.status,0)<>9 " & strCondition & "), " & sFields & _
				"   from LimitAccount l where acno=" & pAcno & " and IsNull(status,0)<>9 and l.authorised=0 "
				If pDoNotCheckRenewCond = False Then
					strQuery = strQuery & " " & strCondition1 & " "
				End If
			End If
			' With grouped dates the query can return one row per distinct date combination; only
			' the first row is read below.
			If mShowSecondDate Then
				If mBankNature = True Then
					strQuery = strQuery & " group by renewaldate,docrenewaldate,sanctiondate,stockrenewaldate,DocumentDate "
				End If
			End If
			objDT = OpenDataTable(strQuery, TableName, True)
			' An aggregate without GROUP BY still returns one row of NULLs when nothing matches,
			' so this early exit is mainly reached on the grouped path.
			If objDT.Rows.Count = 0 Then
				sRtn = ""
				GetLimitDetailsList = ""
				Exit Function
			End If
			If objDT.Rows.Count > 0 Then
				' Every column of the first row is joined with ^ in select order, and a NULL
				' becomes an empty field. Callers split the string by position, so the column
				' order above is part of the result's meaning.
				For row As Integer = 0 To objDT.Columns.Count - 1
					If row = 0 Then
						sRtn = IIf(IsDBNull(objDT.Rows(0)(row)), "", objDT.Rows(0)(row))
					Else
						sRtn = sRtn & "^" & IIf(IsDBNull(objDT.Rows(0)(row)), "", objDT.Rows(0)(row))
					End If
				Next row
			End If
			' The insurance renewal field is appended even when it is empty, so the string always
			' ends with this extra field after the limit columns.
			If DBType = DataBaseTypeEnum.Oracle Then
				strQuery = "select min(renewaldate) as insrendt from insurancedetails where acno=" & pAcno & " and renewaldate is not null and nvl(status,0)<>9"
			Else
				strQuery = "select min(renewaldate) as insrendt from insurancedetails where acno=" & pAcno & " and renewaldate is not null and IsNull(status,0)<>9"
			End If
			objDT = OpenDataTable(strQuery, TableName, True)
			If objDT.Rows.Count > 0 Then
				If Not IsDBNull(objDT.Rows(0)(0)) Then
					sRtn = sRtn & "^" & objDT.Rows(0)(0)
				Else
					sRtn = sRtn & "^"
				End If
			Else
				sRtn = sRtn & "^"
			End If
			GetLimitDetailsList = sRtn

		Catch oExcept As Exception
			Throw LANVOVEXError(oExcept, "GetLimitDetailsList", gModuleName, True)
		End Try
	End Function


	''' <summary>
	''' Returns one row per limit of the account with its security and limit nature descriptions.
	''' WithDocDate_ChgReg selects the document date columns; any other pFieldName selects the
	''' amount column. No status or authorised filter is applied, and a supplied sQuery replaces the
	''' whole statement.
	''' </summary>
	Public Function GetList(ByRef AcNo As Double, _
					   Optional ByRef pFieldName As LimitListForEnum = LimitListForEnum.Amount_Insert_DrawingPwr_Modify, _
					   Optional ByRef sQuery As Object = Nothing) As DataTable
		'********************************************************************************************
		' Purpose       :   This Function will return DataTable which will be populated with datas
		'                   from database.
		' Output        :   Function return DataTable with data.
		' Date Created  :   25/05/05
		'********************************************************************************************
		Dim strSQL As String
		Try
			' Declare CultureInfo to Determine wheather this User has Odiya Locale or not
			Dim strUICultureName As String = ""
			Dim objCI As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
			strUICultureName = objCI.TextInfo.CultureName
			objCI = Nothing

			If IsNothing(sQuery) Then
				If DBType = DataBaseTypeEnum.Oracle Then
					' On Oracle the descriptions come from language-aware row sources chosen by
					' the UI culture name. The left outer joins keep limits whose codes have no
					' description.
					If pFieldName = LimitListForEnum.WithDocDate_ChgReg Then
						strSQL = "select l.limitnumber,l.DocEffectiveDate,l.DocRenewalDate, " & _
							" l.drawingpower,l.stockvalue,securitynature.descr as secnature,limitnature.descr as limnature" & _
							" from LimitAccount l Left Outer Join " & GetSubQueryForLang("securitynature", strUICultureName) & _
								 " on securitynature.code = l.securitycode Left Outer Join " & GetSubQueryForLang("LimitNature", strUICultureName) & _
								 " on limitnature.code = l.limitnature where l.acno=" & AcNo
					Else
						strSQL = "select l.limitnumber,l.amount,l.drawingpower,l.stockvalue,securitynature.descr as secnature,limitnature.descr as limnature from LimitAccount l Left Outer Join " & _
							GetSubQueryForLang("SecurityNature", strUICultureName) & " on securitynature.code = l.SecurityCode Left Outer Join " & _
							GetSubQueryForLang("LimitNature", strUICultureName) & " on limitnature.code = l.limitnature where l.acno=" & AcNo
					End If
				Else
					If pFieldName = LimitListForEnum.WithDocDate_ChgReg Then
						' securitynature right outer join LimitAccount keeps every limit row even
						' when no security nature matches, the same effect as the left joins in
						' the Oracle text.
						strSQL = "select l.limitnumber,l.DocEffectiveDate,l.DocRenewalDate,l.drawingpower,l.stockvalue,s.descr as secnature,ln.descr as limnature" & _
								 " from securitynature s right outer join LimitAccount l on l.securitycode=s.code "
						strSQL = strSQL & " left outer join limitnature ln on l.limitnature=ln.code " & _
							" where l.acno=" & AcNo
					Else
						strSQL = "select l.limitnumber,l.amount,l.drawingpower,l.stockvalue,s.descr as secnature,ln.descr as limnature from " & _
									" securitynature s right outer join " & _
									" LimitAccount l on l.securitycode=s.code " & _
									"left outer join limitnature ln on l.limitnature=ln.code " & _
									"where  l.acno=" & AcNo
					End If
				End If
			Else
				strSQL = sQuery
			End If
			GetList = OpenDataTable(strSQL, TableName, True)
		Catch oExcept As Exception
			Throw LANVOVEXError(oExcept, "GetList", gModuleName, True)
		End Try
	End Function


	''' <summary>
	''' Returns all columns of the account's limits that have a status other than 9 and authorised
	''' 0, ordered by limit number. With DP checking on, the only added filter is that both renewal
	''' dates are present; they are not compared to any date.
	''' </summary>
	Public Function GetRsForAcClosing(ByRef pdblAcNo As Double) As DataTable
		Dim bIsDPUpdation As Boolean, bIsStockUpdation As Boolean, iGracePeriod As Integer
		Dim sFields As String
		Dim sCondition As String
		Dim obj As String
		Dim sSQL As String
		Try
			sFields = "" : sCondition = "" : obj = ""
			Dim dpDet As New dBankParameters, objA As New dAccountType
			dpDet.GetDPChekingDetails(bIsDPUpdation, bIsStockUpdation, iGracePeriod)
			iGracePeriod = 0
			iGracePeriod = objA.GetLimitGracePeriodFromAcType(pdblAcNo)
			If bIsDPUpdation = True Then
				sCondition = " and l.renewaldate is not null and l.docrenewaldate is not null "
			End If
			sSQL = "select " & dbHelper.GetFieldNames(TableName, "l") & " from LimitAccount l where l.acno=" & _
						pdblAcNo & " and l.authorised=0 " & sCondition & " and " & GetIsNullForSQL() & "(l.status,0)<>9 and l.authorised=0 order by l.limitnumber"
			GetRsForAcClosing = OpenDataTable(sSQL, TableName, True)
		Catch oExcept As Exception
			Throw LANVOVEXError(oExcept, "GetRsForAcClosing", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Counts a branch's limit rows in authorised state 1 (for AuthoIDEnum.LimitAccount) or 2 (for
	''' LimitAccountDeletion), excluding status 9.
	''' </summary>
	Public Function GetUnAuthorisedListForDayEnd(ByVal lgBranchId As Integer, ByVal iAuthoLmt As AuthoIDEnum) As Integer
		Dim sQuery As String
		Try
			sQuery = ""
			If iAuthoLmt = AuthoIDEnum.LimitAccount Then
				' The joins require the row's operator to exist in users and its account to have
				' processover 1 and account authorised 0 or NULL. Limits whose account does not
				' meet this are not counted.
				sQuery = "select count(*) from LimitAccount l,users u,accounts a where l.authorised=1 and l.branchcode=" & _
							lgBranchId & " and " & GetIsNullForSQL() & "(l.status,0)<>9 and l.operator=u.code and a.acno=l.acno and a.processover=1 and (a.authorised is null or " & _
							" a.authorised=0)"
			ElseIf iAuthoLmt = AuthoIDEnum.LimitAccountDeletion Then
				sQuery = "select count(*) from LimitAccount l,users u,accounts a where l.authorised=2 and l.branchcode=" & _
							lgBranchId & " and " & GetIsNullForSQL() & "(l.status,0)<>9 and l.operator=u.code and a.acno=l.acno and a.processover=1 and (a.authorised is null or " & _
							" a.authorised=0)"
			End If
			Dim objT As DataTable = OpenDataTable(sQuery, TableName, True)
			If objT.Rows.Count > 0 Then
				If Not IsDBNull(objT.Rows(0)(0)) Then
					' Only a positive count is returned; zero, NULL or no row leaves the Integer
					' default 0.
					If objT.Rows(0)(0) > 0 Then
						GetUnAuthorisedListForDayEnd = objT.Rows(0)(0)
						Exit Function
					End If
				End If
			End If
			objT = Nothing
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetUnAuthorisedListForDayEnd", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Lists the account's limits with their descriptions, amounts and key dates, ordered by limit
	''' number. limitQuery 0 (the default) applies the DP and stock date checks. A value of 1 skips
	''' them and also includes status 9 rows. Any other value skips the checks but still excludes
	''' status 9.
	''' </summary>
	Public Function GetListForQuery(ByVal dAcno As Double, ByVal vWorkingdate As Object, Optional ByVal limitQuery As Short = 0) As DataTable
		'********************************************************************************************
		' Purpose       :   This Function will return DataTable which will be populated with datas
		' Output        :   Function return DataTable with data.
		' Date Created  :   25/05/05
		'********************************************************************************************
		Dim objDT As DataTable
		Dim strAddCondition As String = ""

		Dim sFields As String
		Dim sConditionforDP As String
		Dim obj As String
		Dim strFromClause As String
		Dim mDPChk As Boolean
		Dim mStkChk As Boolean
		Dim mGraceDays As Integer
		Dim mTodlimStatus As Boolean
		Try
			sFields = "" : sConditionforDP = "" : obj = ""
			Dim objDP As New dBankParameters
			Dim objA As New dAccountType
			objDP.GetDPChekingDetails(mDPChk, mStkChk, mGraceDays)
			mGraceDays = 0

			' As in GetLimitDetailsList, the account type's grace period replaces the value from
			' bank parameters, while the check flags still come from bank parameters.
			mGraceDays = objA.GetLimitGracePeriodFromAcType(dAcno)

			If mDPChk = True And limitQuery = 0 Then
				If DBType = DataBaseTypeEnum.Oracle Then
					sConditionforDP = " and (l.renewaldate + " & mGraceDays & ") >='" & _
						GetDateStringForSQL(vWorkingdate, False) & "'  and (l.docrenewaldate + " & mGraceDays & ") >='" & _
						GetDateStringForSQL(vWorkingdate, False) & "'  and l.renewaldate is not null and l.docrenewaldate is not null "
				Else
					sConditionforDP = " and DATEADD(day," & mGraceDays & ",l.renewaldate) >='" & _
						GetDateStringForSQL(vWorkingdate, False) & "'  and DATEADD(day," & mGraceDays & ",l.docrenewaldate) >='" & _
						GetDateStringForSQL(vWorkingdate, False) & "'  and l.renewaldate is not null and l.docrenewaldate is not null "
				End If
			End If
			If mStkChk = True And limitQuery = 0 Then
				If DBType = DataBaseTypeEnum.Oracle Then
					sConditionforDP = sConditionforDP & " AND (l.stockrenewaldate IS NULL or ((l.stockrenewaldate + " & mGraceDays & ") >='" & GetDateStringForSQL(vWorkingdate, False) & "' and " & GetIsNullForSQL() & "(l.todatint,0)=0)) "
				Else
					sConditionforDP = sConditionforDP & " AND (l.stockrenewaldate IS NULL or (DATEADD(DAY," & mGraceDays & ",l.stockrenewaldate)>='" & GetDateStringForSQL(vWorkingdate, False) & "' and " & GetIsNullForSQL() & "(l.todatint,0)=0)) "
				End If
			End If
			If DBType = DataBaseTypeEnum.Oracle Then
				' Both description columns are returned under the same name Description, so
				' callers have to read them by position: the second column is the limit nature and
				' the third is the security nature.
				strFromClause = "select l.limitnumber,lnOrcl.Description,sn.Description,l.sanctiondate,l.amount,l.stockvalue,l.margin,l.drawingpower,l.status,l.renewaldate,l.docrenewaldate,l.stockrenewaldate "
				strFromClause = strFromClause & " from LimitAccount l left outer join "
				strFromClause = strFromClause & " (" & GetSubQueryForLangDesc("securitynature", "Descr", "Description", "Code") & ") sn on l.securitycode= sn.code "
				strFromClause = strFromClause & " left outer join "
				strFromClause = strFromClause & " (" & GetSubQueryForLangDesc("limitnature", "Descr", "Description", "Code") & ") lnOrcl  on l.limitnature= lnOrcl.code "
				strFromClause = strFromClause + " where  l.acno=" & dAcno & "  and l.authorised=0" & sConditionforDP
				If limitQuery <> 1 Then
					strFromClause = strFromClause & " and NVL(l.status,0)<>9 "
				End If
				strFromClause = strFromClause & " and NVL(l.authorised,0)=0 order by l.limitnumber"
			Else
				strFromClause = "select l.limitnumber,ln.Description,sn.Description,l.sanctiondate,l.amount,l.stockvalue,l.margin,l.drawingpower,l.status,l.renewaldate,l.docrenewaldate,l.stockrenewaldate "
				strFromClause = strFromClause & " from LimitAccount l left outer join "
				strFromClause = strFromClause & " (" & GetSubQueryForLangDesc("securitynature", "Descr", "Description", "Code") & ") AS sn on l.securitycode= sn.code "
				strFromClause = strFromClause & " left outer join "
				strFromClause = strFromClause & " (" & GetSubQueryForLangDesc("limitnature", "Descr", "Description", "Code") & ") ln  on l.limitnature= ln.code "
				strFromClause = strFromClause + " where  l.acno=" & dAcno & "  and l.authorised=0" & sConditionforDP
				If limitQuery <> 1 Then
					strFromClause = strFromClause & " and IsNull(l.status,0)<>9 "
				End If
				strFromClause = strFromClause & " and IsNull(l.authorised,0)=0 order by l.limitnumber"
			End If
			GetListForQuery = OpenDataTable(strFromClause, TableName, True)
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetListForQuery", gModuleName, True)
		End Try
	End Function


	''' <summary>
	''' Returns the account's limits with the account name, security details, inspection frequency
	''' and inspection dates. Both the limit and the account must be authorised 0 and not status 9.
	''' The other dialect joins SecurityNature as an inner join, which drops limits whose security
	''' code has no match. The Oracle text keeps those limits with a NULL description.
	''' </summary>
	Public Function GetListForInspectionTrn(ByVal dblAcNo As Double) As DataTable
		'********************************************************************************************
		' Purpose       :   This Function will return DataTable which will be populated with
		'                   data from database.
		' Output        :   Function return DataTable with data.
		'********************************************************************************************
		Dim strSQL As String
		Try
			' Declare CultureInfo to Determine wheather this User has Odiya Locale or not
			Dim strUICultureName As String = ""
			Dim objCI As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
			strUICultureName = objCI.TextInfo.CultureName
			objCI = Nothing

			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = "Select L.Acno,A.Name,L.LimitNumber,L.SecurityCode,Securitynature.Descr,L.StockValue,L.InspFreq,L.InspDate,L.InspRenewalDate From Accounts A,LimitAccount L " & _
					 "Left Outer Join " & GetSubQueryForLang("Securitynature", strUICultureName) & " on SecurityNature.code = l.securitycode " & _
					 "Where A.acno = L.acno And A.Acno = " & dblAcNo & _
					 " And L.Authorised=0 And " & GetIsNullForSQL() & "(L.Status,0)<>9 And " & GetIsNullForSQL() & "(A.Status,0)<>9 And A.Authorised=0 Order By L.LimitNumber"
			Else
				strSQL = "Select L.Acno,A.Name,L.LimitNumber,L.SecurityCode,Sn.Descr,L.StockValue,L.InspFreq,L.InspDate,L.InspRenewalDate From Accounts A,LimitAccount L,SecurityNature Sn " & _
						"Where A.acno = L.acno And A.Acno = " & dblAcNo & " And L.SecurityCode = Sn.Code And L.Authorised=0 And " & GetIsNullForSQL() & "(L.Status,0)<>9 And " & GetIsNullForSQL() & "(A.Status,0)<>9 And A.Authorised=0 Order By L.LimitNumber"
			End If
			GetListForInspectionTrn = OpenDataTable(strSQL, TableName, True)
		Catch oExcept As Exception
			Throw LANVOVEXError(oExcept, "GetListForInspectionTrn", gModuleName, True)
		End Try

	End Function

	''' <summary>
	''' Sets Status on every SecurityData row of one limit. With pCheckDeleteStatus, rows already at
	''' 9 are not overwritten. The &lt;&gt; test also skips rows whose Status is NULL, since NULL
	''' compares as unknown. True is returned once the statement runs without throwing, whatever the
	''' number of rows changed.
	''' </summary>
	Public Function UpdateSecurityDataStatus(ByVal pAcno As Double, ByVal pLimitNumber As Short, ByVal pStatus As Short, Optional ByVal pCheckDeleteStatus As Boolean = False) As Boolean
		'********************************************************************************************
		' Purpose       :   To update the status for the deleted row for securityData table.
		' Output        :   Boolean
		'********************************************************************************************
		Dim strQuery As String
		Dim Returncount As Integer
		Try
			If pCheckDeleteStatus Then
				strQuery = "Update SecurityData Set Status=" & _
					  pStatus & " Where Acno=" & pAcno & " And LimitNumber=" & pLimitNumber & " and Status <> 9 "
			Else
				strQuery = "Update SecurityData Set Status=" & _
					   pStatus & " Where Acno=" & pAcno & " And LimitNumber=" & pLimitNumber
			End If
			Returncount = ExecuteQuery(strQuery, True, 180)
			UpdateSecurityDataStatus = True
		Catch excep As Exception
			Throw LANVOVEXError(excep, "UpdateSecurityDataStatus", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Applies one status to both the insurance details and the insurance slab rows of a single
	''' security, identified by account, limit number and security serial, so the two tables move
	''' together. The two updates run as separate ExecuteQuery calls, and True only means that
	''' neither call threw.
	''' </summary>
	Public Function UpdateInsurance_SlabStatus(ByVal pAcno As Double, ByVal pLimitNumber As Short, ByVal pSecuritySrNo As Short, ByVal pStatus As Short) As Boolean
		Dim strQuery As String
		Dim Returncount As Integer
		Try
			strQuery = "Update InsuranceDetails Set Status=" & _
					   pStatus & " Where Acno=" & pAcno & " And LimitNumber=" & pLimitNumber & " And SecuritySrNo=" & pSecuritySrNo
			Returncount = ExecuteQuery(strQuery, True, 180)

			strQuery = "Update InsuranceSlabDetails Set Status=" & _
					   pStatus & " Where Acno=" & pAcno & " And LimitNumber=" & pLimitNumber & " And SecuritySrNo=" & pSecuritySrNo
			Returncount = ExecuteQuery(strQuery, True, 180)

			UpdateInsurance_SlabStatus = True
		Catch excep As Exception
			Throw LANVOVEXError(excep, "UpdateInsurance_SlabStatus", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Produces one summary row per account in the range pFromAc..pToAc, with both ends included by
	''' BETWEEN. Each row holds the total limit, the earliest limit renewal date, drawing power less
	''' frozen amounts, the earliest document renewal date, the insurance amount and the earliest
	''' valid insurance renewal date. pBranchId, pFromDate and pToDate do not enter the query.
	''' </summary>
	Public Function GetListForPartyStatement(ByVal pBranchId As Integer, _
		ByVal pFromAc As Double, _
		ByVal pToAc As Double, _
			   ByVal pWorkingDate As Object, _
			   ByVal pFromDate As Object, _
			   ByVal pToDate As Object, Optional ByVal mIsByFreq As Boolean = False) As DataTable
		'********************************************************************************************
		' Purpose       :   This Function will return DataTable which will be populated with datas
		'                   from database.
		' Output        :   Function return DataTable with data.
		' Date Created  :   25/05/05
		'********************************************************************************************
		Dim strSubQuery As String
		Dim strGroubBy As String
		Dim sConditonforDP As String
		Dim mDPChk As Boolean
		Dim mStkChk As Boolean
		Dim mGraceDays As Integer
		Dim objDP As New dBankParameters
		sConditonforDP = ""
		Try
			objDP.GetDPChekingDetails(mDPChk, mStkChk, mGraceDays)
			' The grace period here is each account's own t.limitgraceperiod from accounttype,
			' with NULL read as 0. Accounts of different types in one run can therefore get
			' different grace days, and mGraceDays from bank parameters is not used.
			If mDPChk = True Then
				If DBType = DataBaseTypeEnum.Oracle Then
					sConditonforDP = " and renewaldate is not null  and (renewaldate + nvl(t.limitgraceperiod,0)) >='" & GetDateStringForSQL(pWorkingDate, False) & "' and docrenewaldate is not null and (docrenewaldate + nvl(t.limitgraceperiod,0)) >='" & GetDateStringForSQL(pWorkingDate, False) & "' "
				Else
					sConditonforDP = " and renewaldate is not null  and DATEADD(day,isnull(t.limitgraceperiod,0),renewaldate) >='" & GetDateStringForSQL(pWorkingDate, False) & "' and docrenewaldate is not null and DATEADD(day,isnull(t.limitgraceperiod,0),docrenewaldate) >='" & GetDateStringForSQL(pWorkingDate, False) & "' "
				End If
			End If
			If mStkChk = True Then
				If DBType = DataBaseTypeEnum.Oracle Then
					sConditonforDP = sConditonforDP & " AND (stockrenewaldate IS NULL or ((stockrenewaldate + nvl(t.limitgraceperiod,0)) >='" & GetDateStringForSQL(pWorkingDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
				Else
					sConditonforDP = sConditonforDP & " AND (stockrenewaldate IS NULL or (DATEADD(DAY,isnull(t.limitgraceperiod,0),stockrenewaldate)>='" & GetDateStringForSQL(pWorkingDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
				End If
			End If
			' mIsByFreq limits the run to accounts queued in TodayStmtPrnAcs with status 0. It
			' also skips any account that has an IOReturn row with a status other than 9.
			If mIsByFreq = True Then
				sConditonforDP = sConditonforDP & " and l.acno in (select acno from TodayStmtPrnAcs where status = 0)  and a.acno not in(select Acno from IOReturn where status <> 9) "
			End If
			If DBType = DataBaseTypeEnum.Oracle Then
				' The frozen-amount and insurance subqueries filter on acno between pFromAc and
				' pToAc, not on l.acno, so every grouped row gets the figures for the whole range.
				' The account type is matched on both code and currency.
				strSubQuery = " select l.acno,sum(amount) as limit, min(renewaldate) as lmtrenewaldate ,nvl(sum(drawingpower),0)-nvl(max((select NVL(sum(frozenamount),0)  " & _
								 " from frozenlimit f where f.acno between " & pFromAc & " and " & pToAc & " " & _
								 " and '" & GetDateStringForSQL(pWorkingDate, False) & "' between f.frozenfrom and f.frozenupto and " & _
								 "  f.authorised=1 and nvl(f.status,0)<>9)),0) as drawingpower, " & _
								 "min(docrenewaldate) as docrenewaldate,  " & _
								 "max((select nvl(sum(insuranceamount),0) from insurancemaster i where acno between " & pFromAc & " and " & pToAc & " and  " & _
								 " nvl(i.status,0)<>9  and i.renewaldate is not null and i.renewaldate>='" & GetDateStringForSQL(pWorkingDate, False) & "')) insurance , " & _
								 " (select min(i.renewaldate)  from insurancemaster i where acno between " & pFromAc & " and " & pToAc & " and  " & _
								 " nvl(i.status,0)<>9  and i.renewaldate is not null and i.renewaldate>='" & GetDateStringForSQL(pWorkingDate, False) & "') insrenewaldate " & _
								 " from LimitAccount l,Accounts a,accounttype t   " & _
								 "where l.acno between " & pFromAc & " and " & pToAc & " and " & _
								 "l.acno = a.acno  and t.code = a.actype  and t.currencycode= a.currencycode and  " & _
								 "nvl(l.status,0)<>9 and l.authorised=0   " & sConditonforDP & " group by l.acno "
			Else
				strSubQuery = " select l.acno,sum(amount) as limit, min(renewaldate) as lmtrenewaldate ,isnull(sum(drawingpower),0)-isnull((select isnull(sum(frozenamount),0)  " & _
								 " from frozenlimit f where f.acno between " & pFromAc & " and " & pToAc & " " & _
								 " and '" & GetDateStringForSQL(pWorkingDate, False) & "' between f.frozenfrom and f.frozenupto and " & _
								 "  f.authorised=1 and IsNull(f.status,0)<>9),0) as drawingpower, " & _
								 "min(docrenewaldate) as docrenewaldate,  " & _
								 "insurance=(select isnull(sum(insuranceamount),0) from insurancemaster i where acno between " & pFromAc & " and " & pToAc & " and  " & _
								 " IsNull(i.status,0)<>9  and i.renewaldate is not null and i.renewaldate>='" & GetDateStringForSQL(pWorkingDate, False) & "'), " & _
								 " insrenewaldate=(select min(i.renewaldate)  from insurancemaster i where acno between " & pFromAc & " and " & pToAc & " and  " & _
								 " IsNull(i.status,0)<>9  and i.renewaldate is not null and i.renewaldate>='" & GetDateStringForSQL(pWorkingDate, False) & "') " & _
								 " from LimitAccount l,Accounts a,accounttype t  " & _
								 "where l.acno between " & pFromAc & " and " & pToAc & " and  " & _
								 "l.acno = a.acno  and t.code = a.actype  and t.currencycode= a.currencycode and IsNull(l.status,0)<>9 and l.authorised=0   " & sConditonforDP & " group by l.acno "
			End If
			GetListForPartyStatement = OpenDataTable(strSubQuery, TableName, True)
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetListForPartyStatement", gModuleName, True)
		End Try
	End Function

	Public Function GetListToUpdateSecChgReg(ByVal dblAcNo As Double, ByVal intSecCode As Short, ByVal intChgReg As Short) As DataTable
		Dim sSQL As String
		Try
			sSQL = "select " & dbHelper.GetFieldNames(TableName) & " from LimitAccount where acno=" & dblAcNo & " and securitycode=" & intSecCode
			If intChgReg = 0 Then
				sSQL = sSQL & " and (ischargesreg=0 or ischargesreg is null)"
			ElseIf intChgReg = 1 Then
				sSQL = sSQL & " and ischargesreg=1"
			End If
			GetListToUpdateSecChgReg = OpenDataTable(sSQL, TableName, True)
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetListToUpdateSecChgReg", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Returns the drawing power of the first row the database returns among the account's limits
	''' that have a status other than 9, with NULL read as 0. No order is imposed, so with several
	''' limits which row supplies the value is not fixed. When there is no row, 0 is returned.
	''' </summary>
	Public Function GetDrawingPowerForNewAc(ByVal pAcno As Double) As Decimal
		Try
			Dim objL As DataTable
			Dim sQuery As String
			If DBType = DataBaseTypeEnum.Oracle Then
				sQuery = "select nvl(drawingpower,0) as dp from limitaccount where acno=" & pAcno & " and nvl(status,0)<>9"
			Else
				sQuery = "select isnull(drawingpower,0) as dp from limitaccount where acno=" & pAcno & " and isnull(status,0)<>9"
			End If
			objL = OpenDataTable(sQuery, "DPWR", True)
			If objL Is Nothing Then
				Return 0
			ElseIf objL.Rows.Count = 0 Then
				Return 0
			Else
				Return objL.Rows(0)("dp")
			End If
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetListToUpdateSecChgReg", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Returns the limit number, amount, drawing power, stock value and the effective and renewal
	''' dates of every limit of the account with a status other than 9, ordered by limit number. The
	''' authorised state is not filtered.
	''' </summary>
	Public Function GetLimit_DPInfoForIntCal(ByVal pAcno As Double) As DataTable
		Try
			Dim sQuery As String
			sQuery = "select l.limitnumber,l.amount,l.drawingpower,l.stockvalue,l.dpeffectivedate,l.renewaldate,l.docrenewaldate,l.EffectiveDate from limitaccount l" & _
					" where l.acno=" & pAcno & " and " & GetIsNullForSQL() & "(l.status,0)<>9  order by l.limitnumber"
			GetLimit_DPInfoForIntCal = OpenDataTable(sQuery, "LimitInfo", True)
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetLimit_DPInfoForIntCal", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Gives the same per-account summary as GetListForPartyStatement, with the earliest
	''' SanctionDate added as a last column and no statement frequency filter. The Oracle text
	''' compares currency codes through UPPER; the other text compares them directly.
	''' </summary>
	Public Function GetListForPartyStatementWithSac(ByVal pBranchId As Integer, _
		ByVal pFromAc As Double, _
		ByVal pToAc As Double, _
	   ByVal pWorkingDate As Object, _
	   ByVal pFromDate As Object, _
	   ByVal pToDate As Object) As DataTable
		'********************************************************************************************
		' Purpose       :   This Function will return DataTable which will be populated with datas
		'                   from database.
		' Output        :   Function return DataTable with data.
		' Date Created  :   25/05/05
		'********************************************************************************************
		Dim strSubQuery As String
		Dim strGroubBy As String
		Dim sConditonforDP As String
		Dim mDPChk As Boolean
		Dim mStkChk As Boolean
		Dim mGraceDays As Integer
		Dim objDP As New dBankParameters
		sConditonforDP = ""
		Try
			objDP.GetDPChekingDetails(mDPChk, mStkChk, mGraceDays)
			If mDPChk = True Then
				If DBType = DataBaseTypeEnum.Oracle Then
					sConditonforDP = " and renewaldate is not null  and (renewaldate + nvl(t.limitgraceperiod,0)) >='" & GetDateStringForSQL(pWorkingDate, False) & "' and docrenewaldate is not null and (docrenewaldate + nvl(t.limitgraceperiod,0)) >='" & GetDateStringForSQL(pWorkingDate, False) & "' "
				Else
					sConditonforDP = " and renewaldate is not null  and DATEADD(day,isnull(t.limitgraceperiod,0),renewaldate) >='" & GetDateStringForSQL(pWorkingDate, False) & "' and docrenewaldate is not null and DATEADD(day,isnull(t.limitgraceperiod,0),docrenewaldate) >='" & GetDateStringForSQL(pWorkingDate, False) & "' "
				End If
			End If
			If mStkChk = True Then
				If DBType = DataBaseTypeEnum.Oracle Then
					sConditonforDP = sConditonforDP & " AND (stockrenewaldate IS NULL or ((stockrenewaldate + nvl(t.limitgraceperiod,0)) >='" & GetDateStringForSQL(pWorkingDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
				Else
					sConditonforDP = sConditonforDP & " AND (stockrenewaldate IS NULL or (DATEADD(DAY,isnull(t.limitgraceperiod,0),stockrenewaldate)>='" & GetDateStringForSQL(pWorkingDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
				End If
			End If
			If DBType = DataBaseTypeEnum.Oracle Then
				strSubQuery = " select l.acno,sum(amount) as limit, min(renewaldate) as lmtrenewaldate ,nvl(sum(drawingpower),0)-nvl(max((select NVL(sum(frozenamount),0)  " & _
					" from frozenlimit f where f.acno between " & pFromAc & " and " & pToAc & " " & _
					" and '" & GetDateStringForSQL(pWorkingDate, False) & "' between f.frozenfrom and f.frozenupto and " & _
					"  f.authorised=1 and nvl(f.status,0)<>9)),0) as drawingpower, " & _
					"min(docrenewaldate) as docrenewaldate,  " & _
					"max((select nvl(sum(insuranceamount),0) from insurancemaster i where acno between " & pFromAc & " and " & pToAc & " and  " & _
					" nvl(i.status,0)<>9  and i.renewaldate is not null and i.renewaldate>='" & GetDateStringForSQL(pWorkingDate, False) & "')) insurance , " & _
					" (select min(i.renewaldate)  from insurancemaster i where acno between " & pFromAc & " and " & pToAc & " and  " & _
					" nvl(i.status,0)<>9  and i.renewaldate is not null and i.renewaldate>='" & GetDateStringForSQL(pWorkingDate, False) & "') insrenewaldate ," & _
					"MIN(L.SanctionDate) AS SanctionDate " & _
				   " from LimitAccount l,Accounttype t,accounts a  " & _
				   "where l.acno between " & pFromAc & " and " & pToAc & " and " & _
				   "l.acno = a.acno  and t.code = a.actype  and UPPER(t.currencycode)= UPPER(a.currencycode) and  " & _
				   "nvl(l.status,0)<>9 and l.authorised=0   " & sConditonforDP & " group by l.acno "
			Else
				strSubQuery = " select l.acno,sum(amount) as limit, min(renewaldate) as lmtrenewaldate ,isnull(sum(drawingpower),0)-isnull((select isnull(sum(frozenamount),0)  " & _
					" from frozenlimit f where f.acno between " & pFromAc & " and " & pToAc & " " & _
					" and '" & GetDateStringForSQL(pWorkingDate, False) & "' between f.frozenfrom and f.frozenupto and " & _
					"  f.authorised=1 and IsNull(f.status,0)<>9),0) as drawingpower, " & _
					"min(docrenewaldate) as docrenewaldate,  " & _
					"insurance=(select isnull(sum(insuranceamount),0) from insurancemaster i where acno between " & pFromAc & " and " & pToAc & " and  " & _
					" IsNull(i.status,0)<>9  and i.renewaldate is not null and i.renewaldate>='" & GetDateStringForSQL(pWorkingDate, False) & "'), " & _
					" insrenewaldate=(select min(i.renewaldate)  from insurancemaster i where acno between " & pFromAc & " and " & pToAc & " and  " & _
					" IsNull(i.status,0)<>9  and i.renewaldate is not null and i.renewaldate>='" & GetDateStringForSQL(pWorkingDate, False) & "') ," & _
					 "MIN(L.SanctionDate) AS SanctionDate " & _
					 " from LimitAccount l ,Accounttype t,accounts a where l.acno between " & pFromAc & " and " & pToAc & " and " & _
					"l.acno = a.acno  and t.code = a.actype  and t.currencycode= a.currencycode and IsNull(l.status,0)<>9 and l.authorised=0   " & sConditonforDP & " group by l.acno "
			End If
			GetListForPartyStatementWithSac = OpenDataTable(strSubQuery, TableName, True)
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetListForPartyStatementWithSac", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Sums the amounts of one account's current limits (status other than 9, authorised 0) that
	''' pass the DP and stock checks for the working date, using the bank parameter grace days.
	''' blnTODLimit selects only todatint 2 rows; otherwise only rows with todatint 0 or NULL are
	''' summed. Example: limits of 200000 (todatint 0) and 50000 (todatint 2) give 200000 by default
	''' and 50000 with the flag.
	''' </summary>
	Public Function getAcTotalLimit(ByVal dblAcno As Double, ByVal dtWorlingDate As Date, Optional ByVal blnTODLimit As Boolean = False) As Decimal
		Dim strFinalStr As String
		Dim mDPChk As Boolean
		Dim mStkChk As Boolean
		Dim mGraceDays As Integer
		Dim objDP As New dBankParameters
		Dim oResult As Object
		Dim sblStr As Text.StringBuilder

		Try
			objDP.GetDPChekingDetails(mDPChk, mStkChk, mGraceDays)
			If mDPChk = True Then
				If DBType = DataBaseTypeEnum.Oracle Then
					strFinalStr = " and renewaldate is not null  and (RenewalDate + " & mGraceDays & ") > ='" & _
					GetDateStringForSQL(dtWorlingDate, False) & "' and docrenewaldate is not null and " & _
					"(DocRenewaldate + " & mGraceDays & ") >='" & _
					GetDateStringForSQL(dtWorlingDate, False) & "' "
				Else
					strFinalStr = " and renewaldate is not null  and DATEADD(day," & mGraceDays & ",RenewalDate)>='" & _
					GetDateStringForSQL(dtWorlingDate, False) & "' and docrenewaldate is not null and " & _
					"DATEADD(day," & mGraceDays & ",docrenewaldate)>='" & _
					GetDateStringForSQL(dtWorlingDate, False) & "' "
				End If
			End If
			If mStkChk = True Then
				If DBType = DataBaseTypeEnum.Oracle Then
					strFinalStr = strFinalStr & " AND (stockrenewaldate IS NULL or ((stockrenewaldate + " & mGraceDays & ") >='" & _
					GetDateStringForSQL(dtWorlingDate, False) & "' and " & _
					GetIsNullForSQL() & "(todatint,0)=0)) "
				Else
					strFinalStr = strFinalStr & " AND (stockrenewaldate IS NULL or (DATEADD(DAY," & mGraceDays & ",stockrenewaldate)>='" & _
					GetDateStringForSQL(dtWorlingDate, False) & "' and " & _
					GetIsNullForSQL() & "(todatint,0)=0)) "
				End If
			End If
			If blnTODLimit = True Then
				strFinalStr = strFinalStr & " And " & GetIsNullForSQL() & "(todatint,0) = 2 "
			Else
				strFinalStr = strFinalStr & " And " & GetIsNullForSQL() & "(todatint,0) = 0 "
			End If
			sblStr = New Text.StringBuilder()
			sblStr.Append(" select sum(amount) as limit from limitAccount l,Accounts a,accounttype t where  ")
			sblStr.Append(" l.acno =" & CStr(dblAcno) & " and  l.acno = a.acno  and t.code = a.actype  and UPPER(t.currencycode)=UPPER(a.currencycode) and")
			' GROUP BY l.acno yields no row when nothing matches. The check below maps both a
			' Nothing result and a DBNull result to 0.
			sblStr.Append(" " & GetIsNullForSQL() & "(l.status,0)<>9  and l.authorised=0 " & strFinalStr & " group by l.acno ")
			oResult = ExecuteScalar(sblStr.ToString, True)
			If IsNothing(oResult) OrElse IsDBNull(oResult) Then
				getAcTotalLimit = 0
			Else
				getAcTotalLimit = oResult
			End If
		Catch excep As Exception
			Throw LANVOVEXError(excep, "getAcTotalLimit", gModuleName, True)
		Finally
			objDP = Nothing
			oResult = Nothing
			sblStr = Nothing
		End Try
	End Function

	''' <summary>
	''' Finds the most recently sanctioned limit of the account that has todatint 2, a status other
	''' than 9 and authorised 0 or NULL, and returns its sanction date. Oracle uses an ordered
	''' inline view with rownum &lt; 2; the other dialect uses top 1. With no such row, or a NULL
	''' sanction date, the result is Nothing, which for a Date is DateTime.MinValue.
	''' </summary>
	Private Function GetLastTODdate(ByVal dblacno As Double, ByVal intNodays As Integer) As Date

		Dim objTOD As DataTable
		Dim strFinalStr As String
		Dim sTODLimitDate As Date
		Try

			If DBType = DataBaseTypeEnum.Oracle Then
				strFinalStr = " select * from (select " & _
				dbHelper.GetFieldNames("limitaccount") & _
				" from limitaccount where acno =" & dblacno & " and NVL(todatint,0)=2 and status <> 9   and NVL(authorised,0)=0 order by sanctiondate desc) where rownum < 2 "

			Else
				strFinalStr = "select  top 1 " & dbHelper.GetFieldNames("limitaccount") & _
			   " from limitaccount where acno =" & dblacno & " and isnull(todatint,0)=2 and status <> 9   and isnull(authorised,0)=0 order by sanctiondate desc"
			End If
			objTOD = OpenDataTable(strFinalStr, "", True)

			If objTOD.Rows.Count > 0 AndAlso Not IsDBNull(objTOD.Rows(0).Item("sanctiondate")) Then
				sTODLimitDate = objTOD.Rows(0).Item("sanctiondate")
				' The day gap is measured against the working date of the limit's own branch, read
				' through GetWorkingDate with the row's BranchCode. Math.Abs keeps it positive
				' whichever date is later.
				intNodays = Math.Abs(DateDiff(Microsoft.VisualBasic.DateInterval.Day, sTODLimitDate, CDate(GetWorkingDate(objTOD.Rows(0).Item("BranchCode"))), FirstDayOfWeek.Sunday))
				GetLastTODdate = sTODLimitDate
			Else
				intNodays = 0
				GetLastTODdate = Nothing
			End If
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetLastTODdate", gModuleName, True)
		Finally

			objTOD = Nothing
		End Try

	End Function

	''' <summary>
	''' Returns at most one row: the account's todatint 2 limit with the latest renewal date, with
	''' ties going to the higher limit number. An empty table means there is no such limit. status
	''' &lt;&gt; 9 is written without the null function, so a row with NULL status is excluded too.
	''' </summary>
	Public Function GetLastTODRecord(ByVal dblacno As Double) As DataTable

		Dim strFinalStr As String
		Dim objTOD As DataTable

		Try
			If DBType = DataBaseTypeEnum.Oracle Then
				strFinalStr = "select * from (select " & _
				dbHelper.GetFieldNames("limitaccount") & _
				" from limitaccount where acno =" & dblacno & " and " & GetIsNullForSQL() & _
				"(todatint,0)=2 and status <> 9   and " & GetIsNullForSQL() & "(authorised,0)=0 order by renewaldate desc,limitnumber desc) where rownum < 2 "
			Else
				strFinalStr = "select  top 1 " & _
				dbHelper.GetFieldNames("limitaccount") & _
				" from limitaccount where acno =" & dblacno & " and " & GetIsNullForSQL() & _
				"(todatint,0)=2 and status <> 9   and " & GetIsNullForSQL() & "(authorised,0)=0 order by renewaldate desc,limitnumber desc "
			End If

			objTOD = OpenDataTable(strFinalStr, "", True)
			GetLastTODRecord = objTOD

		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetLastTODRecord", gModuleName, True)
		Finally

		End Try
	End Function

	''' <summary>
	''' Returns the amount of one specific limit when it has a status other than 9 and authorised 0;
	''' any other case, including an unknown limit number, gives 0. Example: if limit 2 of the
	''' account is 75000, intLimitNo 2 returns 75000 and an unknown number returns 0.
	''' </summary>
	Public Function GetLimitAmount(ByVal dblacno As Double, ByVal intLimitNo As Integer) As Decimal
		Dim oResult As Object
		Try
			Dim strFinalStr As String
			If DBType = DataBaseTypeEnum.Oracle Then
				strFinalStr = "select amount as limit from limitAccount  where   acno = " & dblacno & " And nvl(status, 0) <> 9 And authorised = 0 And limitnumber = " & intLimitNo
			Else
				strFinalStr = "select amount as limit from limitAccount  where   acno = " & dblacno & " And IsNull(status, 0) <> 9 And authorised = 0 And limitnumber = " & intLimitNo
			End If
			oResult = ExecuteScalar(strFinalStr, True)
			If IsNothing(oResult) OrElse IsDBNull(oResult) Then
				GetLimitAmount = 0
			Else
				GetLimitAmount = oResult
			End If

		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetLimitAmount", gModuleName, True)
		Finally
			oResult = Nothing
		End Try
	End Function

	''' <summary>
	''' Returns the security code of a current non-TOD limit (todatint 0 or NULL) of the account, or
	''' 0 when there is none. The query filters by account only, so with several such limits the
	''' scalar comes from whichever row the database returns first.
	''' </summary>
	Public Function GetSecuritycodefromLimit(ByVal dblacno As Double, ByVal intLimitNo As Integer) As Integer
		Dim oResult As Object
		Try
			Dim strFinalStr As String
			If DBType = DataBaseTypeEnum.Oracle Then
				strFinalStr = "select SecurityCode from limitAccount  where   acno = " & dblacno & " And nvl(status, 0) <> 9 And authorised = 0 And nvl(TodAtInt,0) = 0"
			Else
				strFinalStr = "select SecurityCode from limitAccount  where   acno = " & dblacno & " And IsNull(status, 0) <> 9 And authorised = 0 And isnull(TodAtInt,0) = 0 "
			End If
			oResult = ExecuteScalar(strFinalStr, True)
			If IsNothing(oResult) OrElse IsDBNull(oResult) Then
				GetSecuritycodefromLimit = 0
			Else
				GetSecuritycodefromLimit = oResult
			End If

		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetSecuritycodefromLimit", gModuleName, True)
		Finally
			oResult = Nothing
		End Try
	End Function

	''' <summary>
	''' Returns each distinct, non-blank resolution number across all limits with a status other
	''' than 9, sorted ascending.
	''' </summary>
	Public Function GetResoutionNoList() As DataTable
		Try
			Return OpenDataTable("select distinct resolutionno from limitaccount where " & GetIsNullForSQL() & "(resolutionno,'') <> '' and " & GetIsNullForSQL() & "(Status,0) <> 9 order by resolutionno", "", True)
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetResoutionNoList", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Lists account and limit rows for one account type and branch within an account range, with
	''' the current stock value, the last depreciation date and two constant 0 columns named
	''' depriciation and newsecvalue. status &lt;&gt; 9 on both tables also drops rows whose status
	''' is NULL.
	''' </summary>
	Public Function GetLimitListforDepreciation(ByVal intActype As Integer, ByVal intBranchcode As Integer, ByVal dblFromacno As Double, ByVal dblToAcno As Double) As DataTable
		Try
			Return OpenDataTable("select a.acno ,a.name,l.limitnumber,l.stockvalue,0 as depriciation,0 as newsecvalue,l.LastDepriciationDate  from accounts a inner join  limitaccount l on a.acno =l.acno where a.actype=" & intActype & " and  a.status <> 9 and l.status <> 9  and a.branchcode =" & intBranchcode & " and a.acno between " & dblFromacno & " and " & dblToAcno & "  order by a.acno ,limitnumber", "", True)
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetResoutionNoList", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Returns True when LimitReviewTrn already holds any row for this account and limit number,
	''' whatever the row's status.
	''' </summary>
	Public Function CheckAlreadyExitRecord(ByVal AcNo As Int64, ByVal LimitNo As Int64) As Boolean
		Dim objT As New DataTable
		Try
			objT = OpenDataTable("Select Auto from LimitReviewTrn where AcNo = " & AcNo & " and LimitNo = " & LimitNo & "  ", "", True)
			If objT.Rows.Count <> 0 Then
				Return True
			Else
				Return False
			End If
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetRecord", gModuleName, True)
		Finally
			objT = Nothing
		End Try
	End Function

	''' <summary>
	''' Decides whether a new amount iAmount for the account fits within the customer's share value,
	''' returning False and a message in iReturnMsg when it does not. It checks whether the account
	''' type is open-ended (IsOpenEndedFD). It then adds the percentage of iAmount allowed for that
	''' type to the customer's existing open-ended limits and compares the total with
	''' TotalValueOfShares.
	''' </summary>
	Public Function CheckSecureUnSecureAndCustomerShareLimit(ByVal iAcNo As Int64, ByVal iAmount As Decimal, ByVal iWorkingDate As Date, ByRef iReturnMsg As String) As Boolean
		Dim mDPChk As Boolean, mStkChk As Boolean, mGraceDays As Integer
		Dim strFinalStr As String
		Dim objDT As DataTable, strSQL As String, strCustNo As String
		Dim dcSecureAmt As Decimal, dcSecurePer As Decimal, dcUnSecurePer As Decimal, dcTotalLimitAlowed As Decimal
		Dim dcOpenEndedDepoAmt As Decimal, dcOpenEndedClosedAmt As Decimal, dcUnSecureAmt As Decimal, dcCustShareVal As Decimal = 0
		Dim shORCL As Short = 0
		Dim objDP As New dBankParameters
		Dim sblStr As System.Text.StringBuilder

		Try
			objDP.GetDPChekingDetails(mDPChk, mStkChk, mGraceDays)
			' These DP and stock conditions filter the existing limits summed below, so limits
			' past their renewal dates plus grace do not count against the customer.
			If mDPChk = True Then
				If DBType = DataBaseTypeEnum.Oracle Then
					strFinalStr = " and renewaldate is not null  and (RenewalDate + " & mGraceDays & ") > ='" & _
					GetDateStringForSQL(iWorkingDate, False) & "' and docrenewaldate is not null and " & _
					"(DocRenewaldate + " & mGraceDays & ") >='" & _
					GetDateStringForSQL(iWorkingDate, False) & "' "
				Else
					strFinalStr = " and renewaldate is not null  and DATEADD(day," & mGraceDays & ",RenewalDate)>='" & _
					GetDateStringForSQL(iWorkingDate, False) & "' and docrenewaldate is not null and " & _
					"DATEADD(day," & mGraceDays & ",docrenewaldate)>='" & _
					GetDateStringForSQL(iWorkingDate, False) & "' "
				End If
			End If
			If mStkChk = True Then
				If DBType = DataBaseTypeEnum.Oracle Then
					strFinalStr = strFinalStr & " AND (stockrenewaldate IS NULL or ((stockrenewaldate + " & mGraceDays & ") >='" & _
					GetDateStringForSQL(iWorkingDate, False) & "' and " & _
					GetIsNullForSQL() & "(todatint,0)=0)) "
				Else
					strFinalStr = strFinalStr & " AND (stockrenewaldate IS NULL or (DATEADD(DAY," & mGraceDays & ",stockrenewaldate)>='" & _
					GetDateStringForSQL(iWorkingDate, False) & "' and " & _
					GetIsNullForSQL() & "(todatint,0)=0)) "
				End If
			End If

			sblStr = New System.Text.StringBuilder()

			If DBType = DataBaseTypeEnum.Oracle Then
				' The database joins the account type and the customer number into one
				' "type/customer" string, which is split on "/" below. Cast to char(3) pads the
				' type, so "12 /4501" splits into "12" and "4501" after Trim.
				strCustNo = CStr(ExecuteScalar(" Select Cast(AcType As Char(3)) || '/' || Cast(CustomerNumber As varchar(10)) From Accounts Where AcNo = " & iAcNo, True))
			Else
				strCustNo = CStr(ExecuteScalar(" Select Cast(AcType As Char(3))  + '/' + Cast(CustomerNumber As varchar(10)) From Accounts Where AcNo = " & iAcNo, True))
			End If

			' shORCL is the account type's IsOpenEndedFD value, with NULL read as 0; it chooses
			' the branch taken below.
			shORCL = CShort(ExecuteScalar(" Select " & GetIsNullForSQL() & "(IsOpenEndedFD,0) From AccountType Where Code = " & strCustNo.Split("/")(0).Trim, True))

			objDT = OpenDataTable(" Select " & GetIsNullForSQL() & "(SecurePer,0) As SecurePer, " & GetIsNullForSQL() & "(UnSecurePer,0) As UnSecurePer, " & GetIsNullForSQL() & "(CustLimit,0) As CustLimit From BankParameters", "", True)

			' Two sums of the existing limit amounts across all of this customer's accounts whose
			' type has IsOpenEndedFD 1 and 2 respectively. The inner query excludes accounts with
			' Status 9, and the outer one excludes limits with status 9.
			dcOpenEndedDepoAmt = CDec(ExecuteScalar(" Select " & GetIsNullForSQL() & "(Sum(Amount),0) As Secure From LimitAccount Where AcNo In (Select AcNo From Accounts A,AccountType B Where A.AcType = B.Code And A.CurrencyCode= B.Currencycode And IsOpenEndedFD = 1 and CustomerNumber = " & strCustNo.Split("/")(1).Trim & " And Status <> 9 ) And " & GetIsNullForSQL() & "(Status,0) <> 9 " & strFinalStr, True))
			dcOpenEndedClosedAmt = CDec(ExecuteScalar(" Select " & GetIsNullForSQL() & "(Sum(Amount),0) As Secure From LimitAccount Where AcNo In (Select AcNo From Accounts A,AccountType B Where A.AcType = B.Code And A.CurrencyCode= B.Currencycode And IsOpenEndedFD = 2 and CustomerNumber = " & strCustNo.Split("/")(1).Trim & " And Status <> 9 ) And " & GetIsNullForSQL() & "(Status,0) <> 9 " & strFinalStr, True))
			dcCustShareVal = CDec(ExecuteScalar(" Select " & GetIsNullForSQL() & "(TotalValueOfShares,0) As TotalValueOfShares From Customer Where Code = " & strCustNo.Split("/")(1), True))

			' Types with IsOpenEndedFD 0 skip the check and pass. For 1 the secure percentage
			' applies, and for 2 the unsecure one. Example: existing 40000 + 10000, iAmount 100000
			' and SecurePer 50 give an allowed total of 50000 + 50000 = 100000.
			If shORCL = 0 Then
				Return True
			ElseIf shORCL = 1 Then
				dcTotalLimitAlowed = (dcOpenEndedDepoAmt + dcOpenEndedClosedAmt) + ((iAmount * objDT.Rows(0)("SecurePer")) / 100)
			ElseIf shORCL = 2 Then
				dcTotalLimitAlowed = (dcOpenEndedDepoAmt + dcOpenEndedClosedAmt) + ((iAmount * objDT.Rows(0)("UnSecurePer")) / 100)
			End If

			' For this bank nature two tests apply. The computed total must not exceed the share
			' value, and the existing open-ended limits plus the full iAmount must not exceed
			' 500000. Example: existing 50000 plus iAmount 460000 gives 510000, so the request is
			' refused even when shares cover it.
			If getBankNature() = BankNatureEnum.NomineesBank Then

				If dcTotalLimitAlowed > dcCustShareVal Or ((dcOpenEndedDepoAmt + dcOpenEndedClosedAmt) + iAmount) > 500000 Then
					iReturnMsg = "Not Allowed : Nominal Members Loan Limit exceeds."
					Return False
				Else
					Return True
				End If

			Else

				' For other bank natures only the share value test applies. Example: a share value
				' of 90000 against the computed 100000 fails.
				If dcTotalLimitAlowed > dcCustShareVal Then
					' For one configured BankShortName, or the micro finance plus bank nature, the
					' message also reports the available amount: the share value grossed up by the
					' percentage, minus the existing limits. Example: share value 60000 and
					' SecurePer 50 give 60000 * 100 / 50 = 120000, which less 50000 existing
					' leaves 70000.
					If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "MIDETIA" OrElse getBankNature() = BankNatureEnum.MICRO_FINANCE_PLUS Then
						If shORCL = 1 Then
							dcUnSecureAmt = ((dcCustShareVal * 100) / objDT.Rows(0)("SecurePer")) - (dcOpenEndedDepoAmt + dcOpenEndedClosedAmt)
						Else
							dcUnSecureAmt = ((dcCustShareVal * 100) / objDT.Rows(0)("UnSecurePer")) - (dcOpenEndedDepoAmt + dcOpenEndedClosedAmt)
						End If

						iReturnMsg = "Secure, Unsecure amount And Customer Limit Not Enough. Share Value : " & dcCustShareVal.ToString("0.00") & ". Available Limit : " & dcUnSecureAmt.ToString("0.00")
					Else
						iReturnMsg = "Secure, Unsecure amount And Customer Limit Not Enough."
					End If

					Return False
				Else
					Return True
				End If

			End If

		Catch excep As Exception
			Throw LANVOVEXError(excep, "CheckSecureUnSecureAndCustomerShareLimit", gModuleName, True)
		End Try

	End Function

	''' <summary>
	''' Sums the limit amounts across all accounts of one customer that have a status other than 9
	''' and authorised 0. blnTODLimit selects todatint 2; otherwise todatint 0 or NULL is used. The
	''' sum is wrapped in the null function and there is no GROUP BY, so a single row with 0 comes
	''' back when nothing matches.
	''' </summary>
	Public Function getCustomerTotalLimit(ByVal iCustomerNo As Double, ByVal iWorkingDate As Date, Optional ByVal blnTODLimit As Boolean = False) As Decimal
		Dim strFinalStr As String
		Dim mDPChk As Boolean
		Dim mStkChk As Boolean
		Dim mGraceDays As Integer
		Dim objDP As New dBankParameters
		Dim oResult As Object
		Dim sblStr As Text.StringBuilder

		Try
			objDP.GetDPChekingDetails(mDPChk, mStkChk, mGraceDays)
			If mDPChk = True Then
				If DBType = DataBaseTypeEnum.Oracle Then
					strFinalStr = " and renewaldate is not null  and (RenewalDate + " & mGraceDays & ") > ='" & _
					GetDateStringForSQL(iWorkingDate, False) & "' and docrenewaldate is not null and " & _
					"(DocRenewaldate + " & mGraceDays & ") >='" & _
					GetDateStringForSQL(iWorkingDate, False) & "' "
				Else
					strFinalStr = " and renewaldate is not null  and DATEADD(day," & mGraceDays & ",RenewalDate)>='" & _
					GetDateStringForSQL(iWorkingDate, False) & "' and docrenewaldate is not null and " & _
					"DATEADD(day," & mGraceDays & ",docrenewaldate)>='" & _
					GetDateStringForSQL(iWorkingDate, False) & "' "
				End If
			End If
			If mStkChk = True Then
				If DBType = DataBaseTypeEnum.Oracle Then
					strFinalStr = strFinalStr & " AND (stockrenewaldate IS NULL or ((stockrenewaldate + " & mGraceDays & ") >='" & _
					GetDateStringForSQL(iWorkingDate, False) & "' and " & _
					GetIsNullForSQL() & "(todatint,0)=0)) "
				Else
					strFinalStr = strFinalStr & " AND (stockrenewaldate IS NULL or (DATEADD(DAY," & mGraceDays & ",stockrenewaldate)>='" & _
					GetDateStringForSQL(iWorkingDate, False) & "' and " & _
					GetIsNullForSQL() & "(todatint,0)=0)) "
				End If
			End If
			If blnTODLimit = True Then
				strFinalStr = " And " & GetIsNullForSQL() & "(todatint,0) = 2 "
			Else
				strFinalStr = " And " & GetIsNullForSQL() & "(todatint,0) = 0 "
			End If
			sblStr = New Text.StringBuilder()
			sblStr.Append(" select  " & GetIsNullForSQL() & "(sum(amount),0) as limit from limitAccount l,Accounts a,accounttype t where ")
			sblStr.Append(" a.CustomerNumber =" & CStr(iCustomerNo) & " and  l.acno = a.acno  and t.code = a.actype  and UPPER(t.currencycode)= UPPER(a.currencycode) and")
			sblStr.Append(" " & GetIsNullForSQL() & "(l.status,0)<>9  and l.authorised=0 " & strFinalStr)
			oResult = ExecuteScalar(sblStr.ToString, True)
			If IsNothing(oResult) OrElse IsDBNull(oResult) Then
				getCustomerTotalLimit = 0
			Else
				getCustomerTotalLimit = oResult
			End If
		Catch excep As Exception
			Throw LANVOVEXError(excep, "getCustomerTotalLimit", gModuleName, True)
		Finally
			objDP = Nothing
			oResult = Nothing
			sblStr = Nothing
		End Try
	End Function

	''' <summary>
	''' Returns the earliest valueD among the account's SecurityData items with securitybasecode 6
	''' and field number 6, whose status is other than 9 or NULL. The raw scalar is returned
	''' unchanged, so a caller may receive DBNull when no item matches.
	''' </summary>
	Public Function GetMinMaturityDate(ByVal acNo As Int64) As Object
		Try
			Return ExecuteScalar("select min(valueD) from SecurityData where Acno=" & acNo & " and securitybasecode=6 and fieldnumber=6 and (status<>9 or status is null)", True)
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GetMinMaturityDate", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Returns the highest valueN of field 8 for the account's base code 6 items, or 0 when there
	''' is none. IsTermDepositBaseCode below reads field 8 of the same base code as the per-item
	''' rate it weights.
	''' </summary>
	Public Function GETMaxDepRate(ByVal acNo As Int64) As Decimal
		Try
			Dim obj As Object
			obj = ExecuteScalar("select Max(valueN) from SecurityData where Acno=" & acNo & " and securitybasecode=6 and fieldnumber=8 and (status<>9 or status is null)", True)
			If IsNothing(obj) OrElse IsDBNull(obj) Then
				GETMaxDepRate = 0
			Else
				GETMaxDepRate = obj
			End If
		Catch excep As Exception
			Throw LANVOVEXError(excep, "GETMaxDepRate", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Writes the new stock value and the depreciation date onto one limit, whatever its status or
	''' authorised state.
	''' </summary>
	Public Function updateDepriciationAmtinStockValue(ByVal dblacno As Double, ByVal intLimitNumber As Integer, ByVal dtDepriciationDate As Date, ByVal decNEwStockValue As Decimal) As Object
		Dim strsql As String
		Try
			strsql = "update limitaccount set LastDepriciationDate ='" & GetDateStringForSQL(dtDepriciationDate, False) & "',stockvalue =" & decNEwStockValue & "  where acno =" & dblacno & " and LimitNumber =" & intLimitNumber
			ExecuteQuery(strsql, True, 180)

		Catch excep As Exception
			Throw LANVOVEXError(excep, "updateDepriciationAmtinStockValue", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Returns True when the limit's securitybasecode is 6 and rate rows are found. In that case
	''' decIntRate receives the amount-weighted average rate of the pledged items plus the security
	''' nature's rate variance.
	''' </summary>
	Public Function IsTermDepositBaseCode(ByVal dblAcno As Double, ByVal intLimitNumber As Integer, ByRef decIntRate As Decimal) As Boolean
		'*****************************************************************************************************************************************
		'Purpose    :   This Function will return if the Securitybase code is Term deposit
		'Parameters :dblAcno-accountNumber, intLimitNumber - LimitNumber
		'Date Created  :  04/07/2013
		'*****************************************************************************************************************************************
		Dim strsql As String, bTermdeposit As Byte, dblSecurityValue As Double, objRS As DataTable
		Dim intCount As Byte, objSD As Object, decsum As Decimal, objSV As Object, dblLienAmount As Decimal
		Dim objA As dAccountType, strNature As String
		Try
			strsql = "select " & GetIsNullForSQL() & "(securitybasecode,0) as  securitybasecode from limitaccount where acno =" & _
					dblAcno & " and limitnumber =" & intLimitNumber & " and status <> 9"
			objSV = ExecuteScalar(strsql, True)
			' A Nothing result means no matching limit row. The column is wrapped in the null
			' function, so a row that exists does not yield DBNull.
			If objSV Is Nothing Then
				bTermdeposit = 0
			Else
				bTermdeposit = objSV
			End If
			If bTermdeposit = 6 Then
				' For this bank nature, field 1 of the security is inspected. Substring(4, 3)
				' takes the fifth to seventh characters of its text as the code passed to
				' GetSchemeNature, and a nature of D makes the function return False. Example:
				' 1234567890 gives "567".
				If getBankNature() = BankNatureEnum.MICRO_FINANCE_PLUS Then
					strsql = "select " & GetIsNullForSQL() & "(Valuen,0) as Valuen  from SecurityData sd, SecurityNature sn where sd.SecurityCode=sn.Code and sd.SecurityBaseCode=sn.BaseCode " & _
									" and sd.acno =" & dblAcno & " and sd.limitnumber = " & intLimitNumber & _
									" and sd.fieldnumber =1 and sd.status =1"
					objSV = ExecuteScalar(strsql, True)
					If objSV Is Nothing Then
						dblSecurityValue = 0
					Else
						dblSecurityValue = objSV
					End If
					If dblSecurityValue > 0 Then
						objA = New dAccountType
						If objA.GetSchemeNature(CShort(dblSecurityValue.ToString.Substring(4, 3)), strNature) = True AndAlso strNature.ToUpper = "D" Then
							Return False
						End If
					End If
				End If
				' Field 8 rows give each item's rate (Valuen) and serial number, with the security
				' nature's variance columns. Status must be exactly 1 here, unlike the <> 9 tests
				' elsewhere.
				strsql = "select " & GetIsNullForSQL() & "(Valuen,0) as Valuen ," & GetIsNullForSQL() & "(serialnumber,0) as serialnumber  ," & GetIsNullForSQL() & "(sn.SecurityRateVariance,0) as SecurityRateVariance," & GetIsNullForSQL() & "(sn.SecVarianceApplyToStaff,0) as SecVarianceApplyToStaff  from SecurityData sd, SecurityNature sn where sd.SecurityCode=sn.Code and sd.SecurityBaseCode=sn.BaseCode " & _
								" and sd.acno =" & dblAcno & " and sd.limitnumber = " & intLimitNumber & _
								" and sd.fieldnumber =8 and sd.status =1"
				objRS = OpenDataTable(strsql, "", True)
				If objRS.Rows.Count = 0 Then
					Return False
				End If
				' For each rate row, the field 4 row with the same serial number gives the amount,
				' which weights that rate. Example: items of 100000 at 7 and 50000 at 8 give
				' (700000 + 400000) / 150000 = 7.33.
				For intCount = 0 To objRS.Rows.Count - 1
					strsql = "select " & GetIsNullForSQL() & "(sd.valuen,0) " & _
					" from SecurityData sd, SecurityNature sn where sd.SecurityCode=sn.Code and sd.SecurityBaseCode=sn.BaseCode " & _
					" and sd.acno =" & dblAcno & " and sd.limitnumber = " & intLimitNumber & _
					" and sd.fieldnumber =4 and sd.status =1 and serialnumber =" & objRS.Rows(intCount)("serialnumber")
					objSD = ExecuteScalar(strsql, True)
					If Not objSD Is Nothing Then
						dblLienAmount = dblLienAmount + objSD
					Else
						' A missing amount counts as 0, so that item adds nothing to either
						' running total.
						objSD = 0
					End If
					decsum = decsum + (objSD * CDec(objRS.Rows(intCount)("Valuen")))
				Next
				decIntRate = decsum / dblLienAmount
				Dim obj As New dAccounts
				' The variance from the last field 8 row is always added for non-staff accounts,
				' and for staff accounts only when SecVarianceApplyToStaff is 1. Example: an
				' average of 7.33 with a variance of 1 gives 8.33.
				If obj.IsAccountStaff(dblAcno) = True Then
					If objRS.Rows(objRS.Rows.Count - 1).Item("SecVarianceApplyToStaff") = 1 Then
						decIntRate = decIntRate + objRS.Rows(objRS.Rows.Count - 1).Item("SecurityRateVariance")
					End If
				Else
					decIntRate = decIntRate + objRS.Rows(objRS.Rows.Count - 1).Item("SecurityRateVariance")
				End If
				Return True
			Else
				Return False
			End If
		Catch excep As Exception
			Throw LANVOVEXError(excep, "IsTermDepositBaseCode", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Acts only when the account has change history rows with tablecode 235 and fieldcode 13 on
	''' TrnDate that are authorised 0 or NULL. It then copies the repayment schedule into
	''' LoanRepaySchHistory and moves every instalment date to renewaldate. With no such row nothing
	''' changes and True is still returned.
	''' </summary>
	Public Function UpdateLoanDetandScheduleForGoldPlus(ByVal pAcno As Double, ByVal TrnDate As Object, ByVal renewaldate As Object) As Boolean
		Dim bRenewCnt As Short, oResult As Object, sSQL As String
		Try

			' The vbTab inside the SQL text only separates "235" from "and" and acts as
			' whitespace.
			oResult = ExecuteScalar("select count(*) from changehistory where tablecode = 235" & vbTab & _
	"and fieldcode = 13 and acno = " & pAcno & " and " & GetIsNullForSQL() & "(authorised,0) = 0 and corrdate ='" & GetDateStringForSQL(TrnDate, False) & "'", True)
			If IsNothing(oResult) OrElse IsDBNull(oResult) Then
				bRenewCnt = 0
			Else
				bRenewCnt = oResult
			End If

			If bRenewCnt <> 0 Then

				' The order matters. The old history is cleared first so that each account holds
				' one copy, and the copy is taken before the update so that the history keeps the
				' previous instalment dates.
				sSQL = "delete from LoanRepaySchHistory where acno = " & pAcno
				ExecuteQuery(sSQL, True, 180)

				' The insert names no target columns, so the selected columns must match
				' LoanRepaySchHistory's column order by position.
				sSQL = "insert into LoanRepaySchHistory select BranchCode,Acno,SerialNo,InstalmentDate,Amount,BalancePrincipal,OverdueOnDueDate," & _
				"PaymentDate,InstalmentType,ActiveIndicator,Operator,Status,Interest,CreditAmount,RepaySchdNo,PrincipleBreakUp," & _
				"Principlerecv,InterestRecv from loanrepaymentsschedule where acno = " & pAcno
				ExecuteQuery(sSQL, True, 180)

				' Every instalment of the account receives the same date, the renewal date.
				sSQL = "update LoanRepaymentsschedule set InstalmentDate = '" & GetDateStringForSQL(CDate(renewaldate), False) & "' where acno = " & _
				pAcno
				ExecuteQuery(sSQL, True, 180)

			End If

			UpdateLoanDetandScheduleForGoldPlus = True

		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateLoanDetandScheduleForGoldPlus", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Stamps the supervisor code pspr on the InsuranceDetails and InsuranceSlabDetails rows of the
	''' limit that have a status other than 9. The filter uses account and limit number only, so all
	''' securities under the limit are stamped.
	''' </summary>
	Public Function UpdateInsuranceAuthorised(ByVal pAcno As Double, ByVal pLimitNumber As Short, ByVal pSecuritySrNo As Short, ByVal pspr As Int32) As Boolean
		Dim strQuery As String
		Dim Returncount As Integer
		Try
			strQuery = "Update InsuranceDetails Set Supervisor = " & pspr & " Where Acno=" & pAcno & _
					   " and status <> 9 And LimitNumber=" & pLimitNumber
			Returncount = ExecuteQuery(strQuery, True, 180)
			strQuery = "Update InsuranceSlabDetails Set Supervisor = " & pspr & " Where Acno=" & pAcno & _
					   " and status <> 9  And LimitNumber=" & pLimitNumber
			Returncount = ExecuteQuery(strQuery, True, 180)
			UpdateInsuranceAuthorised = True
		Catch excep As Exception
			Throw LANVOVEXError(excep, "UpdateInsuranceAuthorised", gModuleName, True)
		End Try
	End Function
End Class
