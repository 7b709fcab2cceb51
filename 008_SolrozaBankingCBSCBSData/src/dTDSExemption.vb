' Reads and writes TDSExemption rows through the inherited DataCommon helpers, building each SQL
' statement as text from the arguments. Lookups return DataTables, and InsertUpdateRecord numbers
' newly added rows before saving the table back. GetUnAuthorisedList reads the branch record first
' to decide whether to narrow results to the caller's department. GetListForFormPrinting may build
' a temporary per-deposit interest table, join it, and drop it in Finally. Every method wraps any
' exception with LANVOVEXError and rethrows it.
Imports Solroza.Banking.CBS.Enums


Public Class dTDSExemption
	Inherits DataCommon

#Region " CLASS GLOBALS "

	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTDSExemption"

	Protected Const TableName As String = "TDSExemption"
	Const VcFieldDelimiter As String = "^"
	Const VcRecordDelimiter As String = "|"


#End Region


	''' <summary>
	''' Returns the rows for one customer. When sQuery is supplied, its text replaces the built
	''' statement entirely, so pCustomerNumber is then ignored.
	''' </summary>
	Public Function GetRecord( _
		ByVal pCustomerNumber As Double, _
		Optional ByRef sQuery As Object = Nothing) As DataTable
		Try
			Dim sSql As String

			If IsNothing(sQuery) Then
				sSql = "Select " & dbHelper.GetFieldNames(TableName) & " from TDSExemption where CustomerNumber = " & pCustomerNumber
			Else
				sSql = CStr(sQuery)
			End If

			Return OpenDataTable(sSql, TableName, True)

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Same pattern as GetRecord, keyed on the auto column instead of the customer number; a
	''' supplied sQuery overrides the key.
	''' </summary>
	Public Function GetRecordByAuto( _
		ByVal pAuto As Double, _
		Optional ByRef sQuery As Object = Nothing) As DataTable
		Try
			Dim sSql As String

			If IsNothing(sQuery) Then
				sSql = "Select " & dbHelper.GetFieldNames(TableName) & " from TDSExemption where auto = " & pAuto
			Else
				sSql = CStr(sQuery)
			End If

			Return OpenDataTable(sSql, TableName, True)

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Saves every pending change in rs through UpdateDataTable, after stamping added rows with
	''' auto numbers.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
		Try
			Dim lngMaxAuto As Object, rw As DataRow
			' The next number is fetched once per call, so all rows added in one table are
			' numbered from a single starting value.
			lngMaxAuto = GetNextAutoNo(TableName)
			' Every new row gets a fresh number counting up from GetNextAutoNo, so three new rows starting
			' at 101 get 101, 102 and 103. Modified and deleted rows keep their auto.
			For Each rw In rs.Rows
				If rw.RowState = DataRowState.Added Then
					rw("auto") = lngMaxAuto
					lngMaxAuto += 1
				End If
			Next
			Return UpdateDataTable(rs, True)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
		End Try
	End Function

	Public Function GetList() As DataTable
		Try
			Dim sSql As String
			sSql = " Select " & dbHelper.GetFieldNames(TableName) & " from TDSExemption "

			Dim rsTDSExemption As DataTable = OpenDataTable(sSql, TableName, True)
			Return rsTDSExemption

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetList", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Lists exemption rows of customers with an account in the branch that are neither authorised
	''' nor in status 9, with the operator's alpha code.
	''' </summary>
	Public Function GetUnAuthorisedList(ByVal pBranchId As Integer, _
	 Optional ByVal pSpr As Integer = 0) As DataTable
		Dim rs As New DataTable

		Dim rsTDSExemption As DataTable
		Dim bObj As New dBranchMaster
		Dim strUserQry As String = ""

		Try
			rs = bObj.GetRecord(pBranchId, Nothing)
			' Department filtering applies only when the branch's UserDeptWiseAutho is exactly 1;
			' a null or other value lists every operator's rows.
			If Not IsDBNull(rs.Rows(0)("UserDeptWiseAutho")) Then
				If rs.Rows(0)("UserDeptWiseAutho") = 1 Then
					' The department of user pSpr is read, with a null department treated as 0;
					' pSpr defaults to 0 when omitted.
					Dim deptId As Integer = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
					If deptId > 0 Then
						strUserQry = " and u.userdeptcode=" & deptId & " "
					Else
						' A user with no department gets an empty table rather than the unfiltered
						' list.
						Return New DataTable
					End If
				End If
			End If
			Dim sSql As String
			' DISTINCT is needed because joining accounts yields one row per matching account, so
			' a customer with two accounts in the branch would otherwise appear twice.
			sSql = " Select distinct a.Auto, a.customernumber , " & _
			 " FifteenHRecDate, " & _
			 " a.IsFifteenHrec," & _
			 " U.alphacode " & _
			 " from TDSExemption a" & _
			 " left outer join Users U on " & _
			 " a.operator = u.code,accounts d " & _
			 " where (" & GetIsNullForSQL() & "(a.status,0) <> 9 or a.status is null) " & _
			 " and (a.IsAuthorised  is null or a.IsAuthorised  = 0) " & _
			 " and a.customernumber = d.customernumber " & _
			 " and d.BranchCode = " & pBranchId
			' The appended condition tests u.userdeptcode, so rows whose operator has no Users
			' match drop out once the filter is applied.
			sSql = sSql & strUserQry

			rsTDSExemption = OpenDataTable(sSql, TableName, True)
			Return rsTDSExemption

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Returns authorised exemption rows with status 1 for the customer and date ranges, joined to
	''' customer, branch and deposit details. Optionally each row also carries the interest total
	''' for its deposit.
	''' </summary>
	Public Function GetListForFormPrinting( _
	  ByVal pFromCustNo As Long, ByVal pToCustNo As Long, _
	  ByVal pFromReceiveDate As Date, ByVal pToReceiveDate As Date, _
	  ByVal blnGetInterestAmount As Boolean) As DataTable
		Dim lstrculture As String = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName
		Dim tblNameForInterestCalc As String = ""
		Try
			Dim sSql As String
			If blnGetInterestAmount Then
				If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
					' The name is unique per call, built from the time and a random number: at
					' 10:15:30 with Rnd giving 0.4567 it becomes TmpFifteen101530456. On Oracle
					' this is a real table, so any leftover of that name is dropped first.
					tblNameForInterestCalc = "TmpFifteen" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
					DropTableExist(tblNameForInterestCalc, True)
				Else
					' The # prefix makes this a session-local temporary table on SQL Server.
					tblNameForInterestCalc = "#TmpFifteen" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
				End If

				If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
					' SELECT INTO creates the temporary table holding one amount total per account
					' and deposit. Only transactions with status 0, authorised, in the date range
					' and matching the CrDr and type filters are summed.
					sSql = " select m.acno,m.depositnumber,IsNull(sum(m.amount),0) as intamount into " & _
					  tblNameForInterestCalc & _
					  " from monthlytransactions m, depositmaster d, accounts a, customer c  " & _
					  "where m.acno=d.acno and m.depositnumber=d.depositnumber and d.acno=a.acno and " & _
					  "a.customernumber=c.code  and IsNull(m.status,0)=0 and m.authorised=1 " & _
					  " and m.trndate between '" & GetDateStringForSQL(pFromReceiveDate, False) & "' and '" & _
					  GetDateStringForSQL(pToReceiveDate, False) & "' " & _
					  " and c.Code between " & pFromCustNo & " and " & pToCustNo & _
					  " and m.CrDr<4 and (m.type=21 or m.type=26) group by m.acno,m.depositnumber "
					ExecuteQuery(sSql, False, 180)
				ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
					' Oracle has no SELECT INTO, so CREATE TABLE AS builds the same per-deposit
					' totals.
					sSql = "Create Table " + tblNameForInterestCalc + " as " + _
					"select m.acno,m.depositnumber,nvl(sum(m.amount),0) as intamount " & _
					  " from monthlytransactions m, customer c, accounts a, depositmaster d  " & _
					  "where m.acno=a.acno and a.customernumber=c.code and a.acno=d.acno and m.depositnumber=d.depositnumber and nvl(m.status,0)=0 and m.authorised=1 " & _
					  " and m.trndate between '" & GetDateStringForSQL(pFromReceiveDate, False) & "' and '" & _
					  GetDateStringForSQL(pToReceiveDate, False) & "' " & _
					  " and c.Code between " & pFromCustNo & " and " & pToCustNo & _
					  " and m.CrDr<4 and (m.type=21 or m.type=26) group by m.acno,m.depositnumber "
					ExecuteQuery(sSql, True, 180)
				End If
			End If

			' When interest is requested, the temporary table is joined through the WHERE clause
			' as an inner join. Deposits with no qualifying transactions in the range are then
			' left out of the result. The order groups rows by customer, then account, then
			' deposit.
			sSql = " Select t.CustomerNumber,t.FifteenHRecDate,t.IsExmpted,t.ExemptionReason,t.Remarks, " & _
	  "c.Name, c.FatherName, c.ResAddress1, c.ResAddress2, c.ResAddress3, c.ResCity, c.ResPin, " & _
	  " Occupation.Descr as OccupationDescr, IncomeTax.Descr as ITDesc, b.Name as BranchName, b.Address1 as BrAddress1,b.Address2 as BrAddress2,b.Address3  as BrAddress3,b.City as BrCity,b.State as BrState,b.Pin as BrPin," & _
	  " d.AcNo, d.DepositNumber, d.DepositAmount, d.Depositdate, d.DateOfDeposit, d.PeriodMonth, d.PeriodDays," & _
	  " d.ITCode, d.InterestRate, " & _
	  " d.Maturitydate,d.receiptnumber,d.interestAmount,d.interestfrequency,d.interestpaid,a.CurrencyCode,d.ClosingDate as DepClosingDate  " & _
	  IIf(blnGetInterestAmount, " ,i.intamount ", "") & _
	  " from Accounts A, DepositMaster d, BranchMaster B, " & _
	  IIf(blnGetInterestAmount, (tblNameForInterestCalc & " i,"), "") & _
	  " Customer c  " & _
	  " left outer join " & _
	  GetSubQueryForLang("Occupation", lstrculture) & _
	  " on c.Occupation = Occupation.Code " & _
	  " Inner Join TDSExemption t on t.CustomerNumber=c.code " & _
	  " left outer join " & _
	  GetSubQueryForLang("IncomeTax", lstrculture) & _
	  " on t.IsFifteenHRec = IncomeTax.Code " & _
	  " where " & IIf(blnGetInterestAmount, " i.AcNo = d.AcNo and i.depositnumber=d.DepositNumber and ", "") & _
	  " A.AcNo=d.acno and d.BranchCode=b.code and a.CustomerNumber=t.CustomerNumber " & _
	  " and t.CustomerNumber Between " & pFromCustNo & " and " & pToCustNo & _
	  " and t.FifteenHRecDate Between '" & GetDateStringForSQL(pFromReceiveDate, False) & "' and '" & _
	  GetDateStringForSQL(pToReceiveDate, False) & "' " & _
	  " and " & GetIsNullForSQL() & "(t.IsAuthorised,0)=1 and " & _
	  GetIsNullForSQL() & "(t.Status,0)=1" & _
	  " order by t.CustomerNumber,d.AcNo,d.DepositNumber "

			Return OpenDataTable(sSql, TableName, True)

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetListForFormPrinting", gModuleName, True)
		Finally
			' Runs on success and on failure, so the temporary table is removed once the result
			' table has been loaded.
			If tblNameForInterestCalc <> "" Then
				DropTableExist(tblNameForInterestCalc, True)
			End If
		End Try
	End Function

	''' <summary>
	''' Returns True when at least one exemption row exists for the customer; a null or missing
	''' count gives False.
	''' </summary>
	Public Function IsTDSExemption(ByVal lngCustomerNumber As Long) As Boolean
		Try
			Dim objCount As Object
			objCount = ExecuteScalar("Select count(*) from TDSExemption where CustomerNumber = " & lngCustomerNumber, True)

			If Not IsDBNull(objCount) AndAlso Not IsNothing(objCount) Then
				If CInt(objCount) > 0 Then
					Return True
				Else
					Return False
				End If
			Else
				Return False
			End If

		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsTDSExemption", gModuleName, True)
		End Try
	End Function

	Public Function InitializeTDSExemption() As Boolean
		Try
			Dim sSql As String
			' Rows are copied to TDSExemptionHistory before the delete below; reversing the two
			' steps would lose the rows.
			sSql = " insert into TDSExemptionHistory " & _
			 " select * from TDSExemption " & _
			 " "
			ExecuteQuery(sSql, True, 180)

			sSql = " Delete From TDSExemption " & _
			 " "
			ExecuteQuery(sSql, True, 180)
			Return True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InitializeTDSExemption", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Changes the customer's ITCode, not any TDSExemption row. True is returned even if no
	''' customer has that code, since the statement's result is not checked.
	''' </summary>
	Public Function UpdateCustomerITCode( _
	  ByVal lngCustNo As Long, ByVal intITCode As Long) As Boolean

		Try
			Dim sSql As String
			sSql = " Update customer Set ITCode=" & intITCode & _
			 " where code=" & lngCustNo
			ExecuteQuery(sSql, True, 180)
			Return True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateCustomerITCode", gModuleName, True)
		End Try
	End Function

End Class
