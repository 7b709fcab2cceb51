' Runs the database work of opening a new banking day. It moves branches to the new working date,
' archives or clears daily, clearing and deposit transaction tables, resets counters and tokens,
' and recomputes account opening balances. It saves dated snapshot tables and marks account and
' customer status changes. It also builds the per-month transaction and access-log tables and the
' views over them. Each public method builds its own SQL and returns True or throws, so the caller
' sets the order. TransferFromDailyToMonthlyTable, UpdateLastOperationDate and the status methods
' read dailytransactions or lastoperationdate. They must therefore run before
' CleaningOfDailyTransactions empties that table, and ConvertJPSToPEL needs the minor flag that
' UpdatingCustomersToMajorFromMinor clears.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Configuration
Imports System.Data
Imports System.Data.Common
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Data layer for the day begin steps. Each method builds SQL for the current DBType
''' (SQLServer or Oracle) and runs it through the inherited query helpers. Errors
''' are rethrown through LANVOVEXError with the method name and gModuleName.
''' </summary>
Public Class dDayBegin
	Inherits DataCommon

	'Common Declaration '
	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDayBegin"
	''' <summary>
	''' Used only as the name of the DataTable that GetDatesForDayBeginFromCalender returns.
	''' </summary>
	Protected Const TableName As String = "DayBegin"

#Region "General Functions..."
	'**************************************************************************************
	Public Function OpenDateForBranches() As Boolean
		' Branches get their new working date in two statements whose WHERE clauses are
		' complements built from the same calender subquery. The first covers branches with no
		' holiday row on the bank working date: it clears systemlock, copies the old workingdate
		' into lasttrndate and sets workingdate. The second covers holiday branches: it moves the
		' dates but leaves systemlock unchanged. SET expressions read the row as it was before the
		' update, so lasttrndate gets the old workingdate, not the new one.
		Dim strQRY As String = ""
		Try

			' The dialects differ only in how they take one row from bankparameters: TOP 1 on SQL
			' Server and RowNum<2 on Oracle. For example, if branch 12 has a calender row on the
			' new working date, only the second statement touches it, so it advances its dates
			' while keeping whatever systemlock it had.
			If DBType = DataBaseTypeEnum.SQLServer Then
				strQRY = "update branchmaster set systemlock = 0,lasttrndate=workingdate, workingdate = (select top 1 workingdate from bankparameters) " & _
							"where code not in (select branchcode from calender where holidaydate = (select top 1 workingdate from bankparameters))"
			ElseIf DBType = DataBaseTypeEnum.Oracle Then
				strQRY = "update branchmaster set systemlock = 0,lasttrndate=workingdate,workingdate = (select workingdate from bankparameters where RowNum<2) " & _
						"where code not in (select branchcode from calender where holidaydate = (select workingdate from bankparameters where RowNum<2))"
			ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
				strQRY = "update branchmaster set systemlock = 0,lasttrndate=workingdate, workingdate = (select top 1 workingdate from bankparameters) " & _
							"where code not in (select branchcode from calender where holidaydate = (select top 1 workingdate from bankparameters))"
			End If
			ExecuteQuery(strQRY, True, 180)

			' Holiday branches get the same date roll without the unlock, so any lock they hold
			' stays in place through the holiday.
			If DBType = DataBaseTypeEnum.SQLServer Then
				strQRY = "update branchmaster set lasttrndate=workingdate, workingdate = (select top 1 workingdate from bankparameters) " & _
							"where code in (select branchcode from calender where holidaydate = (select top 1 workingdate from bankparameters))"
			ElseIf DBType = DataBaseTypeEnum.Oracle Then
				strQRY = "update branchmaster set lasttrndate=workingdate,workingdate = (select workingdate from bankparameters where RowNum<2) " & _
						"where code in (select branchcode from calender where holidaydate = (select workingdate from bankparameters where RowNum<2))"
			ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
				strQRY = "update branchmaster set lasttrndate=workingdate, workingdate = (select top 1 workingdate from bankparameters) " & _
							"where code in (select branchcode from calender where holidaydate = (select top 1 workingdate from bankparameters))"
			End If
			ExecuteQuery(strQRY, True, 180)
			' The method returns True only after both statements succeed; any failure leaves
			' through the Catch as a thrown error, never as False.
			OpenDateForBranches = True

		Catch ex As Exception
			Throw LANVOVEXError(ex, "OpenDateForBranches", gModuleName, True)
		End Try

	End Function
	'**************************************************************************************
	Public Function GetBranchesNotHavingSameDayClearing() As DataTable
		Const FunctionName As String = gModuleName & "." & "GetBranchesNotHavingSameDayClearing"
		Try
			' A NULL samedayclgposting counts the same as 0, so a branch with no setting is
			' listed. The columns match the select text that UpdateClgPresentationDate passes to
			' UpdateDataTable, so this table can be edited and saved back through that method.
			Dim strQRY As String = "select code,workingdate,clgpresentationdate,systemlock from branchmaster Where (samedayclgposting = 0 Or samedayclgposting Is Null) order by code"
			Return OpenDataTable(strQRY, "branchmaster", True)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetBranchesNotHavingSameDayClearing", gModuleName, True)
		End Try

	End Function
	Public Function UpdateBranchesHavingSameDayClearing() As Boolean
		Try
			' Only an exact value of 1 qualifies here, while GetBranchesNotHavingSameDayClearing
			' takes 0 or NULL. A branch holding any other value falls into neither set and gets no
			' clearing date from either path.
			ExecuteQuery("Update branchmaster Set clgpresentationdate=workingdate where samedayclgposting=1", True, 180)
			UpdateBranchesHavingSameDayClearing = True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateBranchesHavingSameDayClearing", gModuleName, True)
		End Try

	End Function
	Public Function CanBranchWork(ByVal BranchCode As Integer, ByVal tDate As Date) As Boolean

		Dim strQRY As String
		Dim dt As New DataTable

		Try
			' The holiday check is for one branch on one date, compared against the date text from
			' GetDateStringForSQL. If any calender row matches, the branch cannot work and the
			' result is False; no row gives True. For example, branch 5 with a holiday row on
			' tDate returns one row and so False.
			strQRY = "select branchcode from calender " & _
				   "where branchcode = " & BranchCode & " and holidaydate = '" & GetDateStringForSQL(tDate, False) & "'"
			dt = OpenDataTable(strQRY, dt, "calender", True)
			If dt.Rows.Count = 0 Then
				CanBranchWork = True
				Exit Function
			End If
			CanBranchWork = False
		Catch ex As Exception
			Throw LANVOVEXError(ex, "CanBranchWork", gModuleName, True)
		End Try

	End Function
	Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

		Try
			' Saves whatever row changes dt holds through the single-argument UpdateDataTable
			' overload and returns its result.
			InsertUpdateRecord = UpdateDataTable(dt)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "CanBranchWork", gModuleName, True)
		End Try

	End Function
	Public Function UpdateClgPresentationDate(ByRef dt As DataTable) As Boolean
		Try
			Dim strQRY As String = ""
			' The select text is handed to UpdateDataTable with dt and False. dt is therefore
			' expected to carry the same four branchmaster columns, as returned by
			' GetBranchesNotHavingSameDayClearing.
			strQRY = "select code,workingdate,clgpresentationdate,systemlock from branchmaster"
			UpdateClgPresentationDate = UpdateDataTable(dt, strQRY, False)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateClgPresentationDate", gModuleName, True)
		End Try
	End Function
	Public Function CleaningOfClearingTransactions() As Boolean
		Try
			Dim strQRY As String
			Try
				' Rows with status 1 or 3 are copied to ClearingTrnHistory before they are
				' deleted; GetIsNullForSQL turns a NULL status into 0, so those rows are never
				' moved. Select * with no column list needs both tables to have the same columns
				' in the same order.
				strQRY = "Insert into ClearingTrnHistory Select *  from clearingtransactions where " & GetIsNullForSQL() & "(status,0) = 1 or " & GetIsNullForSQL() & "(status,0) = 3"
				ExecuteQuery(strQRY, True, 180)
			Catch ex As Exception
				' Rethrowing here stops the method before the delete below, so a failed copy never
				' removes clearing rows that did not reach history.
				Throw
			End Try

			' The delete repeats the insert's predicate exactly, so it removes the rows just
			' copied, as long as no status changed in between.
			strQRY = "delete from clearingtransactions where " & GetIsNullForSQL() & "(status,0) = 1 or " & GetIsNullForSQL() & "(status,0) = 3"
			ExecuteQuery(strQRY, True, 180)
			Return True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "CleaningOfClearingTransactions", gModuleName, True)
		End Try
	End Function


	Public Function CleaningOfDepositTransactions() As Boolean

		Try
			Dim strQRY As String
			' Every deposittransactions row is removed, with no history copy and no filter.
			strQRY = "delete from deposittransactions"
			ExecuteQuery(strQRY, True, 180)
			Return True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "CleaningOfDepositTransactions", gModuleName, True)
		End Try

	End Function

	''' <summary>
	''' SQLServer hands off to the bulk copy version, while Oracle uses the
	''' statements below. The target month table must already exist, as built by
	''' CreateMonthTrnTable.
	''' </summary>
	Public Function TransferFromDailyToMonthlyTable(ByRef pDate As Date) As Boolean
		Try

			Dim strSQL As String
			Dim pMonth As Integer
			Dim pYear As Integer
			Dim tblName As String
			TransferFromDailyToMonthlyTable = False
			' SQL Server hands the work to the bulk copy version and returns its result; only
			' Oracle runs the statements below.
			If DBType = DataBaseTypeEnum.SQLServer Then
				TransferFromDailyToMonthlyTable = TransferFromDailyToMonthlyTableBULKCOPY(pDate)
				Exit Function
			End If
			If IsDate(pDate) Then
				pMonth = Month(pDate)
				pYear = Year(pDate)
				' The name is "TRN", the month name from GetMonthName and the year. It must match
				' the name that CreateMonthTrnTable gives the table it creates for the same month.
				tblName = "TRN" & GetMonthName(pMonth, True) & pYear

				' Deleting that day's rows first lets the step run again for the same date.
				' Without it the re-insert would collide with the (Auto, TrnDate, BranchCode)
				' primary key on the month table.
				strSQL = "delete from " & tblName & " where trndate = '" & GetDateStringForSQL(pDate, False) & "'"
				ExecuteQuery(strSQL, False, 360)
				' The insert has no column list, so the dailytransactions select text from
				' dbHelper.GetSelectQuery must produce columns in the month table's order.
				strSQL = "insert into " & tblName & "  " & dbHelper.GetSelectQuery("dailytransactions") & " where trndate='" & GetDateStringForSQL(pDate, False) & "'"
				ExecuteQuery(strSQL, False, 360)
				' PreviousDayTransactions is emptied and refilled, so afterwards it holds only the
				' rows for pDate.
				strSQL = "TRUNCATE TABLE PreviousDayTransactions"
				ExecuteQuery(strSQL, False, 360)
				strSQL = "INSERT INTO PreviousDayTransactions " & dbHelper.GetSelectQuery("dailytransactions") & " where trndate='" & GetDateStringForSQL(pDate, False) & "'"
				ExecuteQuery(strSQL, True, 360)

				TransferFromDailyToMonthlyTable = True
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "TransferFromDailyToMonthlyTable", gModuleName, True)
		End Try

	End Function


	Public Function CleaningOfDailyTransactions() As Boolean

		Dim strQRY As String
		Try
			' Must run after the transfer to the month table and after UpdateLastOperationDate and
			' the status updates, which all read dailytransactions.
			strQRY = "TRUNCATE TABLE dailytransactions"
			ExecuteQuery(strQRY, True, 360)
			Try
				' dailyauto is truncated only when CheckTableExists finds it, so databases without
				' that table skip the step.
				If CheckTableExists("DailyAuto") Then
					strQRY = ("truncate table dailyauto")
					ExecuteQuery(strQRY, True, 180)
				End If
			Catch ex As Exception
				' The dailyauto error goes to LANVOVEXError without Throw, so the method still
				' returns True.
				LANVOVEXError(ex, "CleaningDailyAuto", gModuleName, True)
			End Try

			Return True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "CleaningOfDailyTransactions", gModuleName, True)
		End Try

	End Function


	Public Function InitialiseShadowBalances() As Boolean

		Try
			Return True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "CleaningOfDailyTransactions", gModuleName, True)
		End Try

	End Function

	Public Function InitialiseRunningNumbers() As Boolean
		Dim strQRY As String
		Dim objBankParameters As dBankParameters
		Try
			' UPPER makes the 'D' test case-insensitive; rows with a NULL initialisewhen are left
			' alone.
			strQRY = "update runningnumbers set value = 0 where UPPER(initialisewhen) = 'D'"
			ExecuteQuery(strQRY, True, 180)

			' Every dayendprocessmst row has its indicator cleared, with no filter.
			strQRY = "update dayendprocessmst set indicator = 0"
			ExecuteQuery(strQRY, True, 180)
			objBankParameters = New dBankParameters()
			' The cashier table is emptied only when dBankParameters.GetEmptyCashier returns True.
			If objBankParameters.GetEmptyCashier() Then
				ExecuteQuery("Delete from cashier", True, 180)
			End If
			Return True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "CleaningOfDailyTransactions", gModuleName, True)
		Finally
			objBankParameters = Nothing
		End Try
	End Function

	Public Function GetListForInitialiseRunningNumbersFromTables(ByVal pEnumIntialiseWhen As Enums.EnumClass.RunningNumberIntialiseWhen) As DataTable
		Try
			Dim strQRY As String
			' Both forms drop rows whose tablename is NULL, empty or blank. SQL Server ignores
			' trailing spaces when comparing with '', and in Oracle trim of an all-space or empty
			' string is NULL.
			If DBType = DataBaseTypeEnum.SQLServer Then
				strQRY = "select * from runningnumbers where UPPER(isnull(tablename,''))  <> '' "
			Else
				strQRY = "select * from runningnumbers where trim(tablename) is not null "
			End If
			' Daily, Yearly and Never add a filter on one InitialiseWhen letter; any other enum
			' value adds no filter, so every row with a table name is returned.
			If pEnumIntialiseWhen = Enums.EnumClass.RunningNumberIntialiseWhen.Daily Then
				strQRY = strQRY & " and  InitialiseWhen='D'"
			ElseIf pEnumIntialiseWhen = Enums.EnumClass.RunningNumberIntialiseWhen.Yearly Then
				strQRY = strQRY & " and  InitialiseWhen='Y'"
			ElseIf pEnumIntialiseWhen = Enums.EnumClass.RunningNumberIntialiseWhen.Never Then
				strQRY = strQRY & " and  InitialiseWhen='N'"
			End If
			Return OpenDataTable(strQRY, "", True)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetListForInitialiseRunningNumbersFromTables", gModuleName, True)
		End Try
	End Function
	Public Function InitialiseRunningNumbersFromTables(ByVal strTableName As String) As DataTable
		Try
			' The name goes into the statement as given, so it must be a bare table name; the
			' tablename column of rows from GetListForInitialiseRunningNumbersFromTables has that
			' shape. TRUNCATE removes every row of that table.
			Dim strQRY As String = "Truncate table " & strTableName
			ExecuteQuery(strQRY, True, 180)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InitialiseRunningNumbersFromTables", gModuleName, True)
		End Try
	End Function


	Public Function InitialiseTokens() As Boolean

		Dim strQRY As String = ""

		Try
			' Only tokens with status 1 return to 0; tokens with any other status keep it.
			strQRY = "update tokenmaster set status = 0 where status = 1"
			ExecuteQuery(strQRY, True, 180)

			Return True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InitialiseTokens", gModuleName, True)
		End Try

	End Function

	Public Function TransferClosingBalanceToOpeningBalance(ByVal WorkingDate As Date, ByVal PreviousDate As Date) As Boolean
		Dim strCurrentDate As String
		Dim strPreviousDate As String
		Dim strDayBeginDate As String
		Dim strQRY As String
		Try
			' The yyyyMMdd strings become suffixes of the snapshot table names, one for today's
			' tables and one for the previous date's tables that are dropped. strDayBeginDate is
			' the SQL literal written into each snapshot's currenttrndate column.
			strCurrentDate = WorkingDate.ToString("yyyyMMdd")
			strPreviousDate = PreviousDate.ToString("yyyyMMdd")
			strDayBeginDate = GetDateStringForSQL(WorkingDate, False)
			strQRY = ""
			If DBType = DataBaseTypeEnum.SQLServer Then
				' First pass: each account with a glpl row gets clearbalance + pendingclg, with
				' NULLs read as 0. Only rows whose value differs are written. For example,
				' clearbalance 1500 and pendingclg NULL give 1500.
				strQRY = " update accounts set openingbalance = isnull(g.clearbalance, 0) + isnull(g.pendingclg, 0) from glpl g " & _
							  "where accounts.acno = g.acno and (accounts.openingbalance)<>(isnull(g.clearbalance, 0) + isnull(g.pendingclg, 0))"
			ElseIf DBType = DataBaseTypeEnum.Oracle Then
				' Oracle's UPDATE has no FROM join, so the value comes from a correlated subquery
				' and the IN list limits the update to accounts whose balance differs.
				strQRY = " UPDATE accounts a SET openingbalance = (SELECT NVL (g.clearbalance, 0) + NVL (g.pendingclg, 0) FROM glpl g WHERE a.acno = g.acno) " & _
						   "WHERE a.acno IN (SELECT a.acno FROM accounts a, glpl g WHERE a.acno = g.acno AND (a.openingbalance) <> (NVL (g.clearbalance, 0) + NVL (g.pendingclg, 0)))"
			ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
				strQRY = " update accounts set openingbalance = isnull(g.clearbalance, 0) + isnull(g.pendingclg, 0)  " & _
						  "from glpl g where accounts.acno = g.acno  and (accounts.openingbalance)<>(isnull(g.clearbalance, 0) + isnull(g.pendingclg, 0))"

			End If
			ExecuteQuery(strQRY, False, 360)
			' On SQL Server the ACCUMSTAFFIINT setting decides whether accumulatedint is
			' added. A missing key reads as an empty string and so counts as not "1". Oracle
			' always adds it. With clearbalance 5000, pendingclg 200,
			' penalaccumulatedint 30 and accumulatedint 70, the result is 5230 when the
			' setting is "1" and 5300 otherwise.
			If DBType = DataBaseTypeEnum.SQLServer Then
				If (ConfigurationManager.AppSettings("ACCUMSTAFFIINT") & "").ToUpper() = "1" Then
					strQRY = " update accounts set openingbalance = isnull(g.clearbalance, 0) + isnull(g.pendingclg, 0)  + isnull(g.penalaccumulatedint, 0) " & _
							   " from accountmaster g " & _
							   "where accounts.acno = g.acno  and (accounts.openingbalance) <> (isnull(g.clearbalance, 0) + isnull(g.pendingclg, 0)  + isnull(g.penalaccumulatedint, 0) ) "
				Else
					strQRY = " update accounts set openingbalance = isnull(g.clearbalance, 0) + isnull(g.pendingclg, 0)  + isnull(g.penalaccumulatedint, 0) + isnull(g.accumulatedint, 0) " & _
												 " from accountmaster g " & _
												 "where accounts.acno = g.acno  and (accounts.openingbalance) <> (isnull(g.clearbalance, 0) + isnull(g.pendingclg, 0)  + isnull(g.penalaccumulatedint, 0) + isnull(g.accumulatedint, 0)) "
				End If
			ElseIf DBType = DataBaseTypeEnum.Oracle Then
				strQRY = "UPDATE accounts a " & _
						   "SET openingbalance = (SELECT   NVL (g.clearbalance, 0) + NVL (g.pendingclg, 0) + NVL (g.penalaccumulatedint, 0) " & _
													 "+ NVL (g.accumulatedint, 0) FROM accountmaster g WHERE a.acno = g.acno)"
				strQRY = strQRY & _
							" WHERE a.acno IN ( SELECT a.AcNo FROM accounts a, accountmaster g " & _
										 "WHERE a.acno = g.acno AND (a.openingbalance) <> (  " & _
											   "NVL (g.clearbalance, 0) + NVL (g.pendingclg, 0) + NVL (g.penalaccumulatedint, 0) " & _
											   "+ NVL (g.accumulatedint, 0)" & _
										 ")" & _
								  ")"
			ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
				strQRY = " update accounts set openingbalance = isnull(g.clearbalance, 0) + isnull(g.pendingclg, 0)  + isnull(g.penalaccumulatedint, 0) + isnull(g.accumulatedint, 0) " &
						 " from accountmaster g where accounts.acno = g.acno  and (accounts.openingbalance) <> (isnull(g.clearbalance, 0) + isnull(g.pendingclg, 0)  + isnull(g.penalaccumulatedint, 0) + isnull(g.accumulatedint, 0)) "
			End If

			' The passes run in sequence, so for an acno in both glpl and accountmaster the
			' accountmaster pass writes last and its value stands.
			ExecuteQuery(strQRY, False, 360)

			' This pass runs only when getBankNature returns 15, and only for basetype 5 accounts
			' with InterestIndDr 2 and NPACode above 0. On SQL Server it drops both interest
			' parts: clearbalance 5000, pendingclg 200, penal 30 and accumulated 70 give 5200. The
			' Oracle statement here still adds the two interest columns and gives 5300.
			If getBankNature() = 15 Then
				If DBType = DataBaseTypeEnum.SQLServer Then
					strQRY = " update accounts set openingbalance = isnull(g.clearbalance, 0) + isnull(g.pendingclg, 0) " &
					   " from accountmaster g where accounts.acno = g.acno  and (accounts.openingbalance) <> (isnull(g.clearbalance, 0) + isnull(g.pendingclg, 0))" &
					   " and accounts.basetype=5 and  isnull(g.InterestIndDr,0)=2 and isnull(g.NPACode,0) > 0"
				ElseIf DBType = DataBaseTypeEnum.Oracle Then
					strQRY = "UPDATE accounts a " &
							   "SET openingbalance = (SELECT   NVL (g.clearbalance, 0) + NVL (g.pendingclg, 0) + NVL (g.penalaccumulatedint, 0) " &
														 "+ NVL (g.accumulatedint, 0) FROM accountmaster g WHERE a.acno = g.acno)"
					strQRY = strQRY & _
								" WHERE a.acno IN ( SELECT a.AcNo FROM accounts a, accountmaster g " &
											 "WHERE a.acno = g.acno " &
											 " and a.basetype=5 and  nvl(g.InterestIndDr,0)=2 and nvl(g.NPACode,0) > 0" &
											 " AND (a.openingbalance) <> (" &
												   "NVL (g.clearbalance, 0) + NVL (g.pendingclg, 0) + NVL (g.penalaccumulatedint, 0) " &
												   "+ NVL (g.accumulatedint, 0)" &
											 ")" &
									  ")"
				ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
					strQRY = " update accounts set openingbalance = isnull(g.clearbalance, 0) + isnull(g.pendingclg, 0)  + isnull(g.penalaccumulatedint, 0) + isnull(g.accumulatedint, 0) " &
							 " from accountmaster g where accounts.acno = g.acno  and (accounts.openingbalance) <> (isnull(g.clearbalance, 0) + isnull(g.pendingclg, 0)  + isnull(g.penalaccumulatedint, 0) + isnull(g.accumulatedint, 0))" & _
							 " and accounts.basetype=5 and  isnull(g.InterestIndDr,0)=2 and isnull(g.NPACode,0) > 0 "
				End If
				ExecuteQuery(strQRY, False, 360)
			End If

			' Deposit accounts are then overwritten with the sum of their deposit balances. Each
			' deposit counts as 0 when its status is 9, otherwise depositamount - partwithdrawal +
			' interestamount - interestpaid - cummulativetax. For example, 10000 - 0 + 500 - 200 -
			' 50 = 10250, plus a status 9 deposit at 0, gives 10250.
			If DBType = DataBaseTypeEnum.Oracle Then
				DropTableExist("tmpdeposit", True)
				' Oracle builds a real tmpdeposit table, dropped before it is created and again
				' after use, so a leftover from an earlier run does not block CREATE TABLE.
				strQRY = "create table tmpdeposit as select acno, depositnumber, case when status = 9 then 0 else nvl(depositamount,0) - nvl(partwithdrawal,0) + nvl(interestamount,0) - nvl(interestpaid,0) - nvl(cummulativetax,0) end as Balance from depositmaster"
				ExecuteQuery(strQRY, False, 360)
				strQRY = "update accounts a set openingbalance= (select sum(balance) from tmpdeposit  where a.acno=tmpdeposit.acno group by tmpdeposit.acno)  " & _
						 "where a.acno in " & _
						 " (select a.acno from accounts a ,(select t2.acno, sum(balance)  as balance from " & _
						 "  tmpdeposit t2" & _
						 " group by t2.acno) t1 " & _
						 " where(a.acno = t1.acno) and a.openingbalance <> " & _
						 " t1.balance) "
				ExecuteQuery(strQRY, False, 360)
				DropTableExist("tmpdeposit", True)
			Else
				' SELECT INTO #tmpdeposit makes a SQL Server temp table, which only the session
				' that created it can see. The update that follows reads it.
				strQRY = "select acno, depositnumber, case when status = 9 then 0 else isnull(depositamount,0) - isnull(partwithdrawal,0) + isnull(interestamount,0) - isnull(interestpaid,0) - isnull(cummulativetax,0) end as Balance into #tmpdeposit from depositmaster"
				ExecuteQuery(strQRY, False, 360)
				' The temp table sums per acno, so an account with several deposits gets their
				' total. Accounts without deposits are not in the join and keep their value from
				' the earlier passes.
				strQRY = "update accounts set openingbalance = t.balance from accounts a, (select acno, isnull(sum(balance),0) as balance from #tmpdeposit group by acno) t where a.acno = t.acno and isnull(a.openingbalance,0)<>t.balance"
				ExecuteQuery(strQRY, False, 360)

			End If

			' Only snapshots named with the previous date are dropped; snapshots with any other
			' date suffix stay in place.
			DropTableExist("glpl" & strPreviousDate, True)
			DropTableExist("accounts" & strPreviousDate, True)
			DropTableExist("master" & strPreviousDate, True)
			DropTableExist("deposit" & strPreviousDate, True)

			' The snapshots are taken after the opening balance passes, so the accounts copy holds
			' the new opening balances. No drop precedes them for strCurrentDate, so tables with
			' today's suffix must not exist yet, or CREATE TABLE AS and SELECT INTO fail.
			If DBType = DataBaseTypeEnum.Oracle Then
				strQRY = " create table glpl" & strCurrentDate & " AS select acno,branchcode,clearbalance,pendingclg,'" & strDayBeginDate & "' currenttrndate from glpl "
			Else
				strQRY = " select acno,branchcode,clearbalance,pendingclg,'" & strDayBeginDate & "' currenttrndate into dbo.glpl" & strCurrentDate & " from glpl "
			End If
			ExecuteQuery(strQRY, False, 360)
			If DBType = DataBaseTypeEnum.Oracle Then
				strQRY = " Create Table accounts" & strCurrentDate & " AS select acno,branchcode,openingbalance,basetype,status, '" & strDayBeginDate & "' currenttrndate from accounts "
			Else
				strQRY = " select acno,branchcode,openingbalance,basetype,status, '" & strDayBeginDate & "' currenttrndate into dbo.accounts" & strCurrentDate & " from accounts "
			End If
			ExecuteQuery(strQRY, False, 360)
			If DBType = DataBaseTypeEnum.Oracle Then
				strQRY = " create table master" & strCurrentDate & " AS select acno,branchcode,clearbalance,pendingclg,penalaccumulatedint,accumulatedint,CrTurnOver,DrTurnOver,CrCashTurnOver,DrCashTurnOver, '" & strDayBeginDate & "' currenttrndate,DDIssueCharges,CurrentBD from accountmaster "
			Else
				strQRY = " select acno,branchcode,clearbalance,pendingclg,penalaccumulatedint,accumulatedint,CrTurnOver,DrTurnOver,CrCashTurnOver,DrCashTurnOver, '" & strDayBeginDate & "' currenttrndate,DDIssueCharges,CurrentBD into dbo.master" & strCurrentDate & " from accountmaster "
			End If
			ExecuteQuery(strQRY, False, 360)
			If DBType = DataBaseTypeEnum.Oracle Then
				' The deposit snapshot leaves out status 9 deposits, the same status the balance
				' calculation above counts as 0.
				strQRY = " create table deposit" & strCurrentDate & " AS select acno,branchcode,depositnumber,status,DepositAmount,PartWithdrawal,InterestAmount,PartwithdrawalDue,InterestPaid , PartwithdrawalPaid, CummulativeTax, PartwithdrawalTax, ExcessInterest, '" & strDayBeginDate & "' currenttrndate from depositmaster where status <> 9 "
			Else
				strQRY = " select acno,branchcode,depositnumber,status,DepositAmount,PartWithdrawal,InterestAmount,PartwithdrawalDue,InterestPaid , PartwithdrawalPaid, CummulativeTax, PartwithdrawalTax, ExcessInterest, '" & strDayBeginDate & "' currenttrndate into dbo.deposit" & strCurrentDate & " from depositmaster where status <> 9 "
			End If
			ExecuteQuery(strQRY, False, 360)
			'*&*
			'*&* Deletion Of Deposittrn Transactions withcriteria deletion of All Accounts transactions
			'*&*
			strQRY = " delete from deposittrn where acno <> 0 "
			' Only deposittrn rows with acno 0 survive this delete.
			ExecuteQuery(strQRY, False, 360)
			'*&*
			'*&* Updating The Opening Balances Of The BranchGLPL To ClosingBalances
			'*&*
			strQRY = "update branchglpl set openingbalance = closingbalance"
			' Copies the closing balance to the opening balance for every branchglpl row.
			ExecuteQuery(strQRY, True, 360)

			' Keys are added after the data is loaded. A duplicate (BRANCHCODE, ACNO) in glpl, or
			' a duplicate ACNO or (ACNO, DEPOSITNUMBER) in the other sources, makes the matching
			' ALTER throw while the snapshot tables stay in place.
			strQRY = "ALTER TABLE GLPL" & strCurrentDate & " ADD CONSTRAINT PK_GLPL" & strCurrentDate & " PRIMARY KEY (BRANCHCODE, ACNO)"
			ExecuteQuery(strQRY, True, 180)
			strQRY = "ALTER TABLE Accounts" & strCurrentDate & " ADD CONSTRAINT PK_Accounts" & strCurrentDate & " PRIMARY KEY (ACNO)"
			ExecuteQuery(strQRY, True, 180)
			strQRY = "ALTER TABLE Master" & strCurrentDate & " ADD CONSTRAINT PK_Master" & strCurrentDate & " PRIMARY KEY (ACNO)"
			ExecuteQuery(strQRY, True, 180)
			strQRY = "ALTER TABLE Deposit" & strCurrentDate & " ADD CONSTRAINT PK_Deposit" & strCurrentDate & " PRIMARY KEY (ACNO,DEPOSITNUMBER)"
			ExecuteQuery(strQRY, True, 180)

			TransferClosingBalanceToOpeningBalance = True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "TransferClosingBalanceToOpeningBalance", gModuleName, True)
		End Try

	End Function
#End Region

	Public Function GetDatesForDayBeginFromCalender(ByVal pFromDate As Date) As DataTable

		Dim strQRY As String

		Try

			' Returns calender dates for branchcode 9999 from pFromDate onward, oldest first, with
			' the start date included.
			strQRY = "select holidaydate from calender " & _
					 "where holidaydate>='" & GetDateStringForSQL(pFromDate, False) & "' and " & _
					 "branchcode=9999 order by holidaydate"
			Return OpenDataTable(strQRY, TableName, True)

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetDatesForDayBeginFromCalender", gModuleName, True)
		End Try

	End Function
	'======================================================
	Public Function UpdateLastOperationDate(ByVal pLastOperationDate As Object) As Boolean
		Dim strSQL As String = ""
		Dim tdate As Date
		Try

			' CDate accepts a Date or a convertible string; anything it cannot convert throws and
			' is wrapped by the Catch.
			tdate = CDate(pLastOperationDate)
			If DBType = DataBaseTypeEnum.Oracle Then
				' An account gets the new date when at least one daily transaction for it is
				' authorised = 1, has a type other than 15 and 21 and a NULL or 0 status, and the
				' account's basetype is 2 to 5. It must run before CleaningOfDailyTransactions.
				' UpdateAcnoStatusToOprFrmInOpr later matches accounts whose lastoperationdate
				' equals its pDate.
				strSQL = "update accountmaster set lastoperationdate='" & GetDateStringForSQL(tdate, False) & "' where acno in" & _
				 " (select distinct d.acno from dailytransactions d,accounts a where a.acno=d.acno and d.authorised=1 and d.type not in (15,21)" & _
				 " and nvl(d.status,0)=0 and a.basetype in (2,3,4,5))"
			Else
				' The SQL Server literal comes from tdate.ToString with SQLDATEFORMAT rather than
				' GetDateStringForSQL.
				strSQL = "update accountmaster set lastoperationdate='" & tdate.ToString(SQLDATEFORMAT(False)) & "' from accountmaster where acno in" & _
				 " (select distinct d.acno from dailytransactions d,accounts a where a.acno=d.acno and d.authorised=1 and d.type not in (15,21)" & _
				 " and IsNull(d.status,0)=0 and a.basetype in (2,3,4,5))"
			End If
			ExecuteQuery(strSQL, True, 180)

			UpdateLastOperationDate = True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateLastOperationDate", gModuleName, True)
		End Try

	End Function

	Public Function UpdateAcnoStatusToInOprFrmOpr(ByVal pDate As Date, ByVal blnDormant As Boolean, ByVal pWorkingDate As Date, ByVal pOpr As Integer, ByVal blnDayBegin As Boolean) As Boolean

		Dim strSQL As String

		Try
			' Each dialect first records the accounts in InOperativeAcHistory and then changes
			' their status, and that order matters. The selection tests the current status, so
			' after the update the same query would no longer find the status 1 accounts that were
			' just changed. With blnDormant False, status 1 moves to 2 after inoperativeperiod
			' days; with True, status 1 or 2 moves to 3 after DormentPeriod days.
			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = "Insert Into InOperativeAcHistory (Auto,AcNo, BranchCode,InOperativeSince,InOperativeMarkedOn,IsDormant,InOperativeMarkedBy,FromDayBegin) "
				strSQL = strSQL & " select SEQ_InOperativeAcHistory.NextVal,a.acno,a.branchcode,NVL(am.lastoperationdate,a.openingdate)," & _
							"'" & GetDateStringForSQL(pWorkingDate, False) & "'," & IIf(blnDormant, "1", "0") & " ," & pOpr & "," & IIf(blnDayBegin, "1", "0") & " from accounts a,accountmaster am,accounttype ac where "
				' Oracle date subtraction gives days. The age counts from lastoperationdate, or
				' from openingdate when no operation is recorded. For example, no operation and an
				' account opened 400 days before pDate against an inoperativeperiod of 365 gives
				' 400 >= 365, so the account is selected. A period of 0 or less turns the test off
				' for that account type.
				strSQL = strSQL & " to_date('" & GetDateStringForSQL(pDate, False) & "')-NVL(am.lastoperationdate,a.openingdate) >= " & IIf(blnDormant = False, "ac.inoperativeperiod", "ac.DormentPeriod")
				If blnDormant = False Then
					strSQL = strSQL & " and ac.inoperativeperiod>0 "
				Else
					strSQL = strSQL & " and ac.DormentPeriod>0 "
				End If
				strSQL = strSQL & " and ac.npaactype is null and a.AcNo = am.AcNo "
				strSQL = strSQL & " And a.AcType = ac.Code and a.currencycode=ac.currencycode and (a.authorised=0 or a.authorised is null) "
				strSQL = strSQL & " and a.processover=1 and a.basetype not in (1,6) "
				If blnDormant = False Then
					strSQL = strSQL & " and nvl(a.status,0)=1 "
				Else
					strSQL = strSQL & " and nvl(a.status,0) in (1,2) "
				End If

				' Oracle's history insert runs here; the status update it builds next runs at the
				' shared ExecuteQuery after the If.
				ExecuteQuery(strSQL, True, 180)

				If blnDormant = False Then
					strSQL = "update accounts a1 set a1.status=2 where a1.acno in "
				Else
					strSQL = "update accounts a1 set a1.status=3 where a1.acno in "
				End If
				strSQL = strSQL & "("
				strSQL = strSQL & " select a.acno from accounts a,accountmaster am,accounttype ac where "
				strSQL = strSQL & " to_date('" & GetDateStringForSQL(pDate, False) & "')-NVL(am.lastoperationdate,a.openingdate) >= " & IIf(blnDormant = False, "ac.inoperativeperiod", "ac.DormentPeriod")
				If blnDormant = False Then
					strSQL = strSQL & " and ac.inoperativeperiod>0 "
				Else
					strSQL = strSQL & " and ac.DormentPeriod>0 "
				End If
				strSQL = strSQL & " and ac.npaactype is null and a.AcNo = am.AcNo "
				strSQL = strSQL & " And a.AcType = ac.Code and a.currencycode=ac.currencycode and (a.authorised=0 or a.authorised is null) "
				strSQL = strSQL & " and a.processover=1 and a.basetype not in (1,6) "
				If blnDormant = False Then
					strSQL = strSQL & " and nvl(a.status,0)=1 "
				Else
					strSQL = strSQL & " and nvl(a.status,0) in (1,2) "
				End If
				strSQL = strSQL & " )"

			Else
				' SQL Server inserts the rows without Auto. The Oracle form fills Auto from
				' SEQ_InOperativeAcHistory.
				strSQL = "Insert Into InOperativeAcHistory (AcNo, BranchCode,InOperativeSince,InOperativeMarkedOn,IsDormant,InOperativeMarkedBy,FromDayBegin) "
				strSQL = strSQL & " select a.acno,a.branchcode,isnull(am.lastoperationdate,a.openingdate)," & _
							"'" & GetDateStringForSQL(pWorkingDate, False) & "'," & IIf(blnDormant, "1", "0") & " ," & pOpr & "," & IIf(blnDayBegin, "1", "0") & " from accounts a,accountmaster am,accounttype ac where a.AcNo = am.AcNo  and a.BranchCode = am.BranchCode "

				strSQL = strSQL & " and datediff(d,isnull(am.lastoperationdate,a.openingdate),'" & GetDateStringForSQL(pDate, False) & "') >= " & IIf(blnDormant = False, "ac.inoperativeperiod", "ac.DormentPeriod")
				If blnDormant = False Then
					strSQL = strSQL & " and ac.inoperativeperiod>0 "
				Else
					strSQL = strSQL & " and ac.DormentPeriod>0 "
				End If
				strSQL = strSQL & " and ac.npaactype is null "
				strSQL = strSQL & " And a.AcType = ac.Code and a.currencycode=ac.currencycode and (a.authorised=0 or a.authorised is null) "
				strSQL = strSQL & " and a.processover=1 and a.basetype between 2 and 5   "
				If blnDormant = False Then
					strSQL = strSQL & " and IsNull(a.status,0)=1 "
				Else
					strSQL = strSQL & " and IsNull(a.status,0) in (1,2) "
				End If
				ExecuteQuery(strSQL, True, 180)

				' The update joins accounts to the derived list ab by AcNo and sets status 2, or 3
				' when dormant.
				If blnDormant = False Then
					strSQL = "update accounts set status=2 from accounts a1, "
				Else
					strSQL = "update accounts set status=3 from accounts a1, "
				End If
				strSQL = strSQL & "("
				strSQL = strSQL & " select a.acno from accounts a,accountmaster am,accounttype ac where "
				strSQL = strSQL & " datediff(d,isnull(am.lastoperationdate,a.openingdate),'" & GetDateStringForSQL(pDate, False) & "') >= " & IIf(blnDormant = False, "ac.inoperativeperiod", "ac.DormentPeriod")
				If blnDormant = False Then
					strSQL = strSQL & " and ac.inoperativeperiod>0 "
				Else
					strSQL = strSQL & " and ac.DormentPeriod>0 "
				End If
				strSQL = strSQL & " and ac.npaactype is null and a.AcNo = am.AcNo "
				strSQL = strSQL & " And a.AcType = ac.Code and a.currencycode=ac.currencycode and (a.authorised=0 or a.authorised is null) "
				strSQL = strSQL & " and a.processover=1 and a.basetype not in (1,6) "
				If blnDormant = False Then
					strSQL = strSQL & " and IsNull(a.status,0)=1 "
				Else
					strSQL = strSQL & " and IsNull(a.status,0) in (1,2) "
				End If
				strSQL = strSQL & " )ab where a1.AcNo = ab.AcNo"
			End If
			' Runs the status update built in whichever branch was taken; each history insert has
			' already run inside its branch.
			ExecuteQuery(strSQL, True, 180)

			'*&* 
			'*&* Inserting The Records In AccountStatusChangeHistory table
			'*&* This Table is used for Reports that are generating only with this
			'*&*
			If DBType = DataBaseTypeEnum.Oracle Then
				' The status history rows are selected from InOperativeAcHistory by
				' InOperativeMarkedOn equal to pWorkingDate, with old/new status 1,2 or 2,3
				' following blnDormant. EntryNode is 0, pOpr is both operator and supervisor, and
				' ChangeType is dAccountFreez.AcStatusChangeType.DayBegin.
				strSQL = "Insert into AccountStatusChangeHistory (AutoNo,AcNo,OldStatus,NewStatus,EntryDate,EntryTime,EntryOpr,EntryNode,ChangeType,Supervisor) " & _
						" Select SEQ_AccountStatusChangeHistory.NextVal,AcNo,"
			Else
				strSQL = "Insert into AccountStatusChangeHistory (AcNo,OldStatus,NewStatus,EntryDate,EntryTime,EntryOpr,EntryNode,ChangeType,Supervisor) " & _
					   " Select AcNo,"
			End If

			If blnDormant = False Then
				strSQL = strSQL & "1,2,"
			Else
				strSQL = strSQL & "2,3,"
			End If
			' EntryTime comes from the database clock, sysdate on Oracle and getdate() on SQL
			' Server.
			strSQL = strSQL & "'" & GetDateStringForSQL(pWorkingDate, False) & "'," & IIf(DBType = DataBaseTypeEnum.Oracle, "sysdate", "getdate()") & "," & pOpr & ",0," & dAccountFreez.AcStatusChangeType.DayBegin & "," & pOpr & " from InOperativeAcHistory " &
						"where InOperativeMarkedOn='" & GetDateStringForSQL(pWorkingDate, False) & "'"
			ExecuteQuery(strSQL, True, 180)
			UpdateAcnoStatusToInOprFrmOpr = True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateAcnoStatusToInOprFrmOpr", gModuleName, True)
		End Try
	End Function

	'--------------------------------------------------------------------------
	Public Function UpdateAcnoStatusToOprFrmInOpr(ByVal pDate As Date, ByVal blnDormant As Boolean, ByVal pWorkingDate As Date, ByVal pOpr As Integer, ByVal blnDayBegin As Boolean, Optional ByVal pAcNo As Long = 0) As Boolean

		Dim objSB As System.Text.StringBuilder
		Dim sbUpt As System.Text.StringBuilder

		Try
			'*&* 
			'*&* It is improper, but it is basic because it is not going to give us any problem
			'*&* So There is no need for COntinueOnError
			'*&* So Updating to the InOp table
			'*&* for Oracle - InOperativeUpto is date and OperativeMarkdOn is chard
			'*&* for SQLServer - InOperativeUpto is chard and OperativeMarkedOn is date
			'*&*
			objSB = New System.Text.StringBuilder()
			' Only history rows still open, with InOperativeUpto NULL, are closed. Each is stamped
			' with pDate as InOperativeUpto and pWorkingDate as OperativeMarkdOn.
			objSB.Append("update InOperativeAcHistory set InOperativeUpto='" & GetDateStringForSQL(pDate, False) & "'" & _
					" ,OperativeMarkdOn='" & GetDateStringForSQL(pWorkingDate, False) & "',OperativeMarkedBy=" & pOpr & _
					" ,FromDayBegin=" & IIf(blnDayBegin, "1", "0") & _
					" where InOperativeUpto is null ")

			' With pAcNo 0 every account whose lastoperationdate equals pDate is affected, so
			' UpdateLastOperationDate must have set that date first. A nonzero pAcNo closes the
			' open history of that one account.
			If pAcNo = 0 Then
				'*&*
				'*&* When DayBegin is Run's , Here Acno Is 0 and so we have to take All the Accounts
				'*&*
				objSB.Append(" and acno in (select a.acno from accounts a,accountmaster am  where a.acno=am.acno " & _
							 " and am.lastoperationdate='" & GetDateStringForSQL(pDate, False) & "')")
			Else
				'*&* When only one Account is Selected to Convert Acno's have to be passed
				objSB.Append(" and acno = " & pAcNo)
			End If
			ExecuteQuery(objSB.ToString, True, 180)
			'*&* Updating the status of The Accounts based on lastOperationDate
			objSB.Length = 0
			' Status goes back to 1 only on the pAcNo 0 path: from 2 when not dormant, or from 2
			' or 3 when dormant. A single account passed by number keeps its status here. For
			' example, an account at status 2 whose lastoperationdate equals pDate has its open
			' history closed, moves to 1 and gets a 2 to 1 history row below.
			If pAcNo = 0 Then
				sbUpt = New System.Text.StringBuilder()
				If blnDormant = False Then
					sbUpt.Append("and a.status=" & 2)
				Else
					sbUpt.Append("and a.status in (" & 2 & "," & 3 & ")")
				End If
				If DBType = DataBaseTypeEnum.Oracle Then
					objSB.Append("update accounts set status=" & 1 & " where acno in(select a.acno from accounts a,accountmaster am where a.acno=am.acno " & sbUpt.ToString & " and am.lastoperationdate='" & GetDateStringForSQL(pDate, False) & "')")
				Else
					objSB.Append("update a set a.status=" & 1 & " from accounts a,accountmaster am where a.acno=am.acno " & sbUpt.ToString & " and am.lastoperationdate='" & GetDateStringForSQL(pDate, False) & "'")
				End If
				ExecuteQuery(objSB.ToString, True, 180)
			End If
			objSB.Length = 0
			' The change history takes every InOperativeAcHistory row whose OperativeMarkdOn
			' equals pWorkingDate and records old status 2, or 3 when dormant, and new status 1.
			If DBType = DataBaseTypeEnum.Oracle Then
				objSB.Append("Insert into AccountStatusChangeHistory (AutoNo,AcNo,OldStatus,NewStatus,EntryDate,EntryTime,EntryOpr,EntryNode,ChangeType,Supervisor) " & _
								" Select SEQ_AccountStatusChangeHistory.NextVal,AcNo,")
			Else
				objSB.Append("Insert into AccountStatusChangeHistory (AcNo,OldStatus,NewStatus,EntryDate,EntryTime,EntryOpr,EntryNode,ChangeType,Supervisor) " & _
						  " Select AcNo,")
			End If

			If blnDormant = False Then
				objSB.Append("2,1,")
			Else
				objSB.Append("3,1,")
			End If
			objSB.Append("'" & GetDateStringForSQL(pWorkingDate, False) & "'," & IIf(DBType = DataBaseTypeEnum.Oracle, "sysdate", "getdate()") & "," & pOpr & ",0," & dAccountFreez.AcStatusChangeType.DayBegin & "," & pOpr & " from InOperativeAcHistory " & _
								"where OperativeMarkdOn='" & GetDateStringForSQL(pWorkingDate, False) & "'")
			ExecuteQuery(objSB.ToString, True, 180)
			UpdateAcnoStatusToOprFrmInOpr = True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateAcnoStatusToOprFrmInOpr", gModuleName, True)
		Finally
			If objSB IsNot Nothing Then
				objSB.Length = 0
				objSB = Nothing
			End If
			' sbUpt is created only on the pAcNo 0 path, so it can still be Nothing here.
			If sbUpt IsNot Nothing Then
				sbUpt.Length = 0
				sbUpt = Nothing
			End If

		End Try

	End Function
	'======================================================
	Public Function UpdatingCustomersToMajorFromMinor(ByVal pDate As Object) As Boolean
		Dim strSQL As String = ""
		Dim tdate As Date
		Try
			tdate = CDate(pDate)
			If DBType = DataBaseTypeEnum.Oracle Then
				' Oracle tests birthdate for NULL and subtracts dates to get days. A customer
				' counts only when more than 6574 days have passed: 6575 qualifies and exactly
				' 6574 does not. Only minor = 1 customers with basetype 1 change.
				strSQL = "update customer set minor=0 where minor=1 and (birthdate is not null and (to_date('" & GetDateStringForSQL(tdate, False) & "')-birthdate) > 6574) and basetype=" & 1
			Else
				' datediff on a NULL birthdate gives NULL, so such customers fail the test here as
				' they do in the Oracle form.
				strSQL = "update customer set minor=0 where minor=1 and datediff(d,birthdate,'" & tdate.ToString(SQLDATEFORMAT(False)) & "')>6574 and basetype=" & 1
			End If
			ExecuteQuery(strSQL, True, 180)

			UpdatingCustomersToMajorFromMinor = True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdatingCustomersToMajorFromMinor", gModuleName, True)
		End Try

	End Function

	Public Function UpdateCustomerSeniorCitizenFlag(ByVal pDate As Object) As Boolean
		Dim strSQL As String = ""
		Dim tdate As Date
		Try
			tdate = CDate(pDate)
			If DBType = DataBaseTypeEnum.Oracle Then
				' Marks customers whose birthdate plus SeniorCitizenAge years, read from
				' bankparameters, falls strictly before pDate, and stamps pDate as
				' SeniorCitizenMarkDate. A customer reaching the age exactly on pDate is marked on
				' a later run. The scalar subquery raises an error if bankparameters holds more
				' than one row. Oracle adds the years as 12 * age months.
				strSQL = "update customer set IsSeniorCitizen=1,SeniorCitizenMarkDate='" & GetDateStringForSQL(CDate(pDate), False) & "' where  nvl(IsSeniorCitizen,0)=0  and (add_months(birthdate,12*(select SeniorCitizenAge from bankparameters))) < '" & GetDateStringForSQL(CDate(pDate), False) & "' and basetype=" & 1
			Else
				strSQL = "update customer set  IsSeniorCitizen=1,SeniorCitizenMarkDate='" & GetDateStringForSQL(CDate(pDate), False) & "' where  isnull(IsSeniorCitizen,0)=0 and dateadd(year,(select SeniorCitizenAge  from bankparameters),birthdate) < '" & GetDateStringForSQL(CDate(pDate), False) & "' and basetype=" & 1
			End If
			ExecuteQuery(strSQL, True, 180)

			UpdateCustomerSeniorCitizenFlag = True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateCustomerSeniorCitizenFlag", gModuleName, True)
		End Try

	End Function
	Public Function UpdatingTODDate(ByVal pInd As Integer, ByVal pDate As Object) As Boolean
		Dim tdate As Date
		Dim strSQL As String = ""
		Try
			tdate = CDate(pDate)
			' pInd 1 stamps toddate for accounts whose negative opening balance is larger in size
			' than the total drawing power of their limits and that have no toddate yet. For
			' example, openingbalance -12000 against drawing powers summing to 10000 gives 12000 >
			' 10000, so the account is marked. The SQL Server form also takes only limits whose
			' todatint is NULL or 0.
			If pInd = 1 Then
				If DBType = DataBaseTypeEnum.Oracle Then
					strSQL = "update accountmaster a set a.toddate='" & GetDateStringForSQL(tdate, False) & "'" & _
					" where a.acno in (select a1.acno from accountmaster a1,( select a.acno,sum(l.drawingpower) as dp,max(a.openingbalance) as" & _
					" opbal,max(am.clearbalance) as clearbal from limitaccount l,accounts a,accountmaster am where a.acno=am.acno" & _
					" and l.acno=a.acno and a.basetype in (3,4,5) and nvl(a.status,0)<>9 and a.authorised=0 and nvl(l.status,0)<>9 group by a.acno)a2 Where a1.Acno =" & _
					" a2.Acno and abs(opbal)>dp and a1.toddate is null and a2.opbal<0 )"
				Else
					strSQL = "update accountmaster set toddate='" & tdate.ToString(SQLDATEFORMAT(False)) & "' from accountmaster ab," & _
					" (select a1.acno,a1.toddate,a2.dp,a2.clearbal,a2.opbal from accountmaster a1,( select a.acno,sum(l.drawingpower) as dp,max(a.openingbalance) as" & _
					" opbal,max(am.clearbalance) as clearbal from limitaccount l,accounts a,accountmaster am where a.acno=am.acno" & _
					" and l.acno=a.acno and a.basetype in (3,4,5) and IsNull(a.status,0)<>9 and a.authorised=0 and IsNull(l.status,0)<>9 " & _
					" and isnull(l.todatint,0)=0 group by a.acno)a2 Where a1.Acno =" & _
					" a2.Acno and abs(opbal)>dp and a1.toddate is null and a2.opbal<0 )ac where ab.acno=ac.acno"
				End If
			End If
			' pInd 2 clears toddate once the size of the opening balance is at most the total
			' drawing power, with no sign check. Opening balance -8000 against 10000 clears it,
			' and so would +500. +5000 against 1000 would not.
			If pInd = 2 Then
				If DBType = DataBaseTypeEnum.Oracle Then
					strSQL = "update accountmaster a set a.toddate=NULL where a.acno in( select a1.acno from accountmaster a1,( select a.acno,sum(l.drawingpower) as dp,max(a.openingbalance) as" & _
					" opbal,max(am.clearbalance) as clearbal from limitaccount l,accounts a,accountmaster am where a.acno=am.acno" & _
					" and l.acno=a.acno and a.basetype in (3,4,5) and nvl(a.status,0)<>9 and a.authorised=0 and nvl(l.status,0)<>9 group by a.acno)a2 Where a1.Acno =" & _
					" a2.Acno and abs(opbal)<=dp and a1.toddate is not null ) "
				Else
					strSQL = "update accountmaster set toddate=NULL from accountmaster ab,( select a1.acno,a1.toddate,a2.dp,a2.clearbal,a2.opbal from accountmaster a1,( select a.acno,sum(l.drawingpower) as dp,max(a.openingbalance) as" & _
					" opbal,max(am.clearbalance) as clearbal from limitaccount l,accounts a,accountmaster am where a.acno=am.acno" & _
					" and l.acno=a.acno and a.basetype in (3,4,5) and IsNull(a.status,0)<>9 and a.authorised=0 and isNull(l.status,0)<>9 and isnull(l.todatint,0)=0 group by a.acno)a2 Where a1.Acno =" & _
					" a2.Acno and abs(opbal)<=dp and a1.toddate is not null ) ac where ab.acno=ac.acno"
				End If
			End If

			' Any pInd other than 1 or 2 leaves strSQL empty, so nothing runs and the function
			' returns its default False.
			If strSQL <> "" Then
				ExecuteQuery(strSQL, True, 180)
				UpdatingTODDate = True
				Exit Function
			End If

		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdatingTODDate", gModuleName, True)
		End Try

	End Function

	Public Function CreateMonthTrnTable(ByVal pMonth As Short, ByVal pYear As Short) As Boolean

		Dim strSQL As String
		Dim strTableName As String
		Dim dEndDate As Date
		Dim dStartDate As Date
		Dim objBankParameters As dBankParameters
		Dim dtFinalData As DataTable
		Try


			' pMonth and pYear must form a valid date, since New Date below throws otherwise and
			' the Catch wraps it.
			dEndDate = GetMonthEndDate(pMonth, pYear)
			'*&* Return if Not a Valid Month End Date

			If Not IsDate(dEndDate) Then Exit Function

			dStartDate = New Date(pYear, pMonth, 1)
			'*&* Checking if the Table Exists, this is re-run situation
			strTableName = "Trn" & GetMonthName(pMonth, True) & pYear
			' If the month table already exists the method returns its default False and does not
			' rebuild the views.
			If CheckTableExists(strTableName) Then Exit Function

			'*&* Table Creation Is done.
			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = "Create table " & strTableName & " ( " & _
							"Auto" & vbTab & " NUMBER (10)  NOT NULL ," & _
							"TrnDate" & vbTab & " DATE  NOT NULL ," & _
							"BranchCode" & vbTab & " NUMBER (10)  NOT NULL , " & _
							"Acno" & vbTab & " NUMBER (15,0) NOT NULL ," & _
							"DepositNumber" & vbTab & " NUMBER (5) ," & _
							"Status" & vbTab & " NUMBER (3) ," & _
							"Type NUMBER (5) ," & vbTab & _
							"CrDr" & vbTab & " NUMBER (3) ,  " & _
							"Amount" & vbTab & " NUMBER (17,2) ," & _
							"WorkingBalance" & vbTab & " NUMBER (17,2),Particulars" & vbTab & " nvarchar2(2000)," & _
							"AcType" & vbTab & " NUMBER (5) ," & _
							"LedgerNumber NUMBER (5) ,  " & _
							"ChequeNumber" & vbTab & " NUMBER (10) ," & _
							"ChequeAlpha" & vbTab & " VARCHAR2 (6),ChequeDate" & vbTab & " DATE ," & _
							"PassingIndicator" & vbTab & " NUMBER (3) ," & _
							"LoanAdjIndicator" & vbTab & " NUMBER (5) ,  " & _
							"FriTransIndicator" & vbTab & " NUMBER (3) ," & _
							"VoucherNumber" & vbTab & " NUMBER (10) ," & _
							"VoucherTakenFrom" & vbTab & " NUMBER (5) ," & _
							"VoucherType" & vbTab & " NUMBER (5) ,  " & _
							"ScrollID" & vbTab & " NUMBER (10) ,TokenID" & vbTab & " VARCHAR2 (10)," & _
							"TDBatchNumber" & vbTab & " NUMBER (10) ,CashierAuto" & vbTab & " NUMBER (10) ,  " & _
							"CashierOption" & vbTab & " NUMBER (3) ,AdviceFlag" & vbTab & " NUMBER (3) ," & _
							"DenominationFlag" & vbTab & " NUMBER (3) ,SystemGenerated" & vbTab & " NUMBER (3) ," & _
							"CorrectionInd" & vbTab & " NUMBER (5) ,  " & _
							"CorrectionTime" & vbTab & " DATE ,CorrectionOperator" & vbTab & " NUMBER (10) ," & _
							"CorrectionAuthoriser" & vbTab & " NUMBER (10) ,CorrectionNode" & vbTab & " NUMBER (5) ,  " & _
							"ValueDate" & vbTab & " DATE ," & vbTab & "PrintedInPassBook" & vbTab & " NUMBER (3) ,EntryTime" & vbTab & " DATE ," & _
							"EntryNode" & vbTab & " NUMBER (5) ,AuthorisationTime" & vbTab & " DATE , " & _
							"AuthorisationNode" & vbTab & " NUMBER (5) ,Operator" & vbTab & " NUMBER (10) ,Supervisor" & vbTab & " NUMBER (10) ," & _
							"Authorised" & vbTab & " NUMBER (3) ,ChannelID" & vbTab & " NUMBER (5) , " & _
							"ChannelSubID" & vbTab & " NUMBER (5) ,PrintAdvice" & vbTab & " NUMBER (3) ,PrintVoucher" & vbTab & " NUMBER (3) ," & _
							"PrintReceipt" & vbTab & " NUMBER (3) ,PrintImmediate" & vbTab & " NUMBER (3) , " & _
							"TransactionCode" & vbTab & " NUMBER (10) ,RejectCode" & vbTab & " NUMBER (5) ,ActualCharge" & vbTab & " NUMBER (17,2) ," & _
							"OffLineInd" & vbTab & " NUMBER (3) , " & _
							"FundsTrf" & vbTab & " NUMBER (3) ,DeleteFlag" & vbTab & " NUMBER (3) ,CurrencyCode" & vbTab & " VARCHAR2 (6),CurrencyRate" & vbTab & " NUMBER (7,2) ,CurrencyAmount" & vbTab & " NUMBER (17,2) )"

			Else
				' The SQL Server table, its key and its indexes are placed on the History
				' filegroup, which must exist in the database.
				strSQL = "CREATE TABLE [dbo].[" & strTableName & "] (" & _
								"[Auto] [int] NOT NULL ," & _
								"[TrnDate] [datetime] NOT NULL ," & _
								"[BranchCode] [int] NOT NULL ," & _
								"[Acno] [numeric](15, 0) NOT NULL ," & _
								"[DepositNumber] [smallint] NULL ," & _
								"[Status] [tinyint] NULL ," & _
								"[Type] [smallint] NULL ," & _
								"[CrDr] [tinyint] NULL ," & _
								"[Amount] [money] NULL ," & _
								"[WorkingBalance] [money] NULL ," & _
								"[Particulars] [nvarchar] (2000)  NULL ," & _
								"[AcType] [smallint] NULL ," & _
								"[LedgerNumber] [smallint] NULL ," & _
								"[ChequeNumber] [int] NULL ," & _
								"[ChequeAlpha] [varchar] (6)  NULL ," & _
								"[ChequeDate] [datetime] NULL ," & _
								"[PassingIndicator] [tinyint] NULL ," & _
								"[LoanAdjIndicator] [smallint] NULL ," & _
								"[FriTransIndicator] [tinyint] NULL ," & _
								"[VoucherNumber] [int] NULL ," & _
								"[VoucherTakenFrom] [smallint] NULL ," & _
								"[VoucherType] [smallint] NULL ," & _
								"[ScrollID] [int] NULL ,"

				strSQL = strSQL & "[TokenID] [varchar] (10)  NULL ," & _
								"[TDBatchNumber] [int] NULL ," & _
								"[CashierAuto] [int] NULL ," & _
								"[CashierOption] [tinyint] NULL ," & _
								"[AdviceFlag] [tinyint] NULL ," & _
								"[DenominationFlag] [tinyint] NULL ," & _
								"[SystemGenerated] [tinyint] NULL ," & _
								"[CorrectionInd] [smallint] NULL ," & _
								"[CorrectionTime] [datetime] NULL ," & _
								"[CorrectionOperator] [int] NULL ," & _
								"[CorrectionAuthoriser] [int] NULL ," & _
								"[CorrectionNode] [smallint] NULL ," & _
								"[ValueDate] [datetime] NULL ," & _
								"[PrintedInPassBook] [tinyint] NULL ," & _
								"[EntryTime] [datetime] NULL ," & _
								"[EntryNode] [smallint] NULL ," & _
								"[AuthorisationTime] [datetime] NULL ," & _
								"[AuthorisationNode] [smallint] NULL ," & _
								"[Operator] [int] NULL ," & _
								"[Supervisor] [int] NULL ," & _
								"[Authorised] [tinyint] NULL ," & _
								"[ChannelID] [smallint] NULL ," & _
								"[ChannelSubID] [smallint] NULL ,"
				strSQL = strSQL & "[PrintAdvice] [tinyint] NULL ," & _
								"[PrintVoucher] [tinyint] NULL ," & _
								"[PrintReceipt] [tinyint] NULL ," & _
								"[PrintImmediate] [tinyint] NULL ," & _
								"[TransactionCode] [int] NULL ," & _
								"[RejectCode] [smallint] NULL ," & _
								"[ActualCharge] [money] NULL ," & _
								"[OffLineInd] [tinyint] NULL ," & _
								"[FundsTrf] [tinyint] NULL ," & _
								"[DeleteFlag] [tinyint] NULL," & _
								"[CurrencyCode] [varchar] (6) NULL," & _
								"[CurrencyRate] [smallmoney] NULL," & _
								"[CurrencyAmount] [money] NULL ) " & _
								"ON [History]"
			End If
			' Create, key, check, indexes and foreign key run as separate statements. A failure
			' partway leaves the table existing, and a rerun then stops at the CheckTableExists
			' test above.
			ExecuteQuery(strSQL, True, 180)

			'*&*
			'*&* Creating The Primary Key
			'*&*
			strSQL = ""
			If DBType = DataBaseTypeEnum.Oracle Then
				' The key (Auto, TrnDate, BranchCode) is what rejects a second copy of the same
				' day's rows, and the transfer methods avoid that by deleting the date first.
				strSQL = "ALTER TABLE " & strTableName & " ADD CONSTRAINT PK_" & strTableName & " " & _
					   "PRIMARY KEY (Auto,TrnDate,BranchCode) "
			Else
				strSQL = "ALTER TABLE [dbo].[" & strTableName & "] WITH NOCHECK ADD " & _
							"CONSTRAINT [PK_" & strTableName & "] PRIMARY KEY CLUSTERED " & _
							" ([Auto],[TrnDate],[BranchCode])  ON [History]"
			End If
			ExecuteQuery(strSQL, True, 180)
			'*&*
			'*&* Applying Constraint of TrnDate
			'*&*
			strSQL = ""
			If DBType = DataBaseTypeEnum.Oracle Then
				' The check keeps TrnDate between the first of the month and dEndDate. Dates are
				' formatted with the en-US culture, so month abbreviations are English whatever
				' the thread culture. On SQL Server WITH NOCHECK skips validating existing rows,
				' and the table is empty at this point anyway.
				strSQL = "ALTER TABLE " & strTableName & " ADD CONSTRAINT CK_" & strTableName & " " & _
						"CHECK (TrnDate>='" & dStartDate.ToString(SQLDATEFORMAT(False), New System.Globalization.CultureInfo("en-US")) & "' AND " & _
						"TrnDate<='" & dEndDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US")) & "')"
			Else
				strSQL = "ALTER TABLE [dbo].[" & strTableName & "] WITH NOCHECK ADD " & _
						"CONSTRAINT [CK_" & strTableName & "] "
				strSQL = strSQL & "CHECK ([TrnDate] >= '" & dStartDate.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("en-US")) & "' and [TrnDate] <= '" & dEndDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US")) & "') "
			End If
			ExecuteQuery(strSQL, True, 180)
			'*&*
			'*&* Creating The Index for The Mentioned Columns
			'*&*
			strSQL = ""
			If DBType = DataBaseTypeEnum.Oracle Then
				' Each index name carries the table name, so the indexes stay distinct from month
				' to month.
				strSQL = "CREATE  INDEX IDX_Acno_" & strTableName & " ON " & strTableName & "(Acno) "
			Else
				strSQL = "CREATE  INDEX [IDX_Acno_" & strTableName & "] ON [dbo].[" & strTableName & "]([Acno]) ON [History]"
			End If
			ExecuteQuery(strSQL, True, 180)
			'*&*
			'*&* Scrollid Index
			'*&*
			strSQL = ""
			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = "CREATE  INDEX IDX_Scrollid_" & strTableName & " ON " & strTableName & "(Scrollid)"
			Else
				strSQL = "CREATE  INDEX [IDX_Scrollid_" & strTableName & "] ON [dbo].[" & strTableName & "]([Scrollid]) ON [History]"
			End If
			ExecuteQuery(strSQL, True, 180)
			'*&*
			'*&* TDBatchNumber Index
			'*&*
			strSQL = ""
			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = "CREATE  INDEX IDX_TDBatchNumber_" & strTableName & " ON " & strTableName & "(TDBatchNumber) "
			Else
				strSQL = "CREATE  INDEX [IDX_TDBatchNumber_" & strTableName & "] ON [dbo].[" & strTableName & "]([TDBatchNumber]) ON [History]"
			End If
			ExecuteQuery(strSQL, True, 180)
			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = "CREATE  INDEX IDX_AUTO_" & strTableName & " ON " & strTableName & "(AUTO) "
			Else
				strSQL = "CREATE  INDEX [IDX_AUTO_" & strTableName & "] ON [dbo].[" & strTableName & "]([AUTO]) ON [History]"
			End If
			ExecuteQuery(strSQL, True, 180)
			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = "CREATE  INDEX IDX_ACTYPE_" & strTableName & " ON " & strTableName & "(ACTYPE) "
			Else
				strSQL = "CREATE  INDEX [IDX_ACTYPE_" & strTableName & "] ON [dbo].[" & strTableName & "]([ACTYPE]) ON [History]"
			End If
			ExecuteQuery(strSQL, True, 180)
			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = "CREATE  INDEX IDX_TYPE_" & strTableName & " ON " & strTableName & "(TYPE) "
			Else
				strSQL = "CREATE  INDEX [IDX_TYPE_" & strTableName & "] ON [dbo].[" & strTableName & "]([TYPE]) ON [History]"
			End If
			ExecuteQuery(strSQL, True, 180)
			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = "CREATE  INDEX IDX_VOUCHERTYPE_" & strTableName & " ON " & strTableName & "(VOUCHERTYPE) "
			Else
				strSQL = "CREATE  INDEX [IDX_VOUCHERTYPE_" & strTableName & "] ON [dbo].[" & strTableName & "]([VOUCHERTYPE]) ON [History]"
			End If
			ExecuteQuery(strSQL, True, 180)
			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = "CREATE  INDEX IDX_CRDR_" & strTableName & " ON " & strTableName & "(CRDR) "
			Else
				strSQL = "CREATE  INDEX [IDX_CRDR_" & strTableName & "] ON [dbo].[" & strTableName & "]([CRDR]) ON [History]"
			End If
			ExecuteQuery(strSQL, True, 180)
			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = "CREATE  INDEX IDX_STATUS_" & strTableName & " ON " & strTableName & "(STATUS) "
			Else
				strSQL = "CREATE  INDEX [IDX_STATUS_" & strTableName & "] ON [dbo].[" & strTableName & "]([STATUS]) ON [History]"
			End If
			ExecuteQuery(strSQL, True, 180)

			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = "CREATE  INDEX IDX_AUTHORISED_" & strTableName & " ON " & strTableName & "(AUTHORISED) "
			Else
				strSQL = "CREATE  INDEX [IDX_AUTHORISED_" & strTableName & "] ON [dbo].[" & strTableName & "]([AUTHORISED]) ON [History]"
			End If
			ExecuteQuery(strSQL, True, 180)

			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = "CREATE  INDEX IDX_Transactioncode_" & strTableName & " ON " & strTableName & "(Transactioncode) "
			Else
				strSQL = "CREATE  INDEX [IDX_Transactioncode_" & strTableName & "] ON [dbo].[" & strTableName & "]([Transactioncode]) ON [History]"
			End If
			ExecuteQuery(strSQL, True, 180)
			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = "CREATE  INDEX IDX_BranchCode_" & strTableName & " ON " & strTableName & "(BranchCode) "
			Else
				strSQL = "CREATE  INDEX [IDX_BRANCHCODE_" & strTableName & "] ON [dbo].[" & strTableName & "]([BRANCHCODE]) ON [History]"
			End If
			ExecuteQuery(strSQL, True, 180)
			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = "CREATE  INDEX IDX_TrnDate_" & strTableName & " ON " & strTableName & "(TRNdate) "
			Else
				strSQL = "CREATE  INDEX [IDX_TrnDate_" & strTableName & "] ON [dbo].[" & strTableName & "]([TrnDate]) ON [History]"
			End If
			ExecuteQuery(strSQL, True, 180)
			strSQL = ""
			If DBType = DataBaseTypeEnum.Oracle Then
				' Every Type value stored in the month table must exist as a TransactionType code.
				' On SQL Server, NOT FOR REPLICATION skips that check for rows inserted by
				' replication agents.
				strSQL = "ALTER TABLE " & strTableName & " ADD CONSTRAINT " & _
					   "FK_" & strTableName & "_Type FOREIGN KEY (Type)  REFERENCES TransactionType (Code) "
			Else
				strSQL = "ALTER TABLE [dbo].[" & strTableName & "] ADD CONSTRAINT " & _
							"[FK_" & strTableName & "_Type] FOREIGN KEY ([Type]) " & _
							"REFERENCES [dbo].[TransactionType] ([Code]) NOT FOR REPLICATION"
			End If
			ExecuteQuery(strSQL, True, 180)
			'*&*
			'*&* Creating The View In MonthlyTransactions View Here..
			'*&*
			objBankParameters = New dBankParameters
			' The views are rebuilt from the first row of bank parameters. If GetRecord returns
			' Nothing or no rows, the table stays created but no view changes and the method
			' returns False.
			dtFinalData = objBankParameters.GetRecord(Nothing)
			Dim strFirstMonthTable As String = ""
			Dim strFirstMonthDate As Date = Date.MinValue
			Dim strViewString As String = ""
			Dim strCommonString As String = ""
			Dim strFromString As String
			Dim strWhereString As String
			Dim dTmpDate As Date
			If Not IsNothing(dtFinalData) Then
				If dtFinalData.Rows.Count > 0 Then
					' A NULL firstmthtrnlasttrndate becomes Date.MinValue and a NULL
					' firstmthtrntablename becomes an empty string. An empty name leaves the view
					' text with nothing after "from".
					strFirstMonthDate = IIf(IsDBNull(dtFinalData.Rows(0).Item("firstmthtrnlasttrndate")) = True, Date.MinValue, dtFinalData.Rows(0).Item("firstmthtrnlasttrndate"))
					strFirstMonthTable = IIf(IsDBNull(dtFinalData.Rows(0).Item("firstmthtrntablename")) = True, "", dtFinalData.Rows(0).Item("firstmthtrntablename"))


					If DBType = DataBaseTypeEnum.Oracle Then

						strViewString = "CREATE OR REPLACE VIEW MonthlyTransactions as " & vbCrLf
						strCommonString = "SELECT t.Auto, t.TrnDate, t.BranchCode, t.Acno, t.DepositNumber, t.Status, " & _
											 "t.Type, t.CrDr, t.Amount, t.WorkingBalance, t.Particulars, t.AcType, " & _
											 "t.LedgerNumber, t.ChequeNumber, t.ChequeAlpha, t.ChequeDate, t.PassingIndicator, " & _
											 "t.LoanAdjIndicator, t.FriTransIndicator, t.VoucherNumber, t.VoucherTakenFrom, " & _
											 " t.VoucherType, t.ScrollID, t.TokenID, t.TDBatchNumber, t.CashierAuto, t.CashierOption, " & _
											 "t.AdviceFlag, t.DenominationFlag, t.SystemGenerated, " & _
											 " t.CorrectionInd, t.CorrectionTime, t.CorrectionOperator, t.CorrectionAuthoriser, " & _
											 "t.CorrectionNode, t.ValueDate, t.PrintedInPassBook, t.EntryTime, " & _
											 " t.EntryNode, t.AuthorisationTime, t.AuthorisationNode, t.Operator, " & _
											 "t.Supervisor, t.Authorised, t.ChannelSubID, t.ChannelID, " & _
											 "t.PrintAdvice, t.PrintVoucher, " & _
											 " t.PrintReceipt, t.PrintImmediate, t.CurrencyCode, t.CurrencyRate, t.CurrencyAmount, t.TransactionCode, " & _
											 "t.RejectCode, t.ActualCharge, t.OffLineInd, " & _
											 " t.FundsTrf, t.DeleteFlag, b.OpeningBalance, b.ClosingBalance " & vbCrLf
						strFromString = " from " & strFirstMonthTable & vbCrLf
						strWhereString = " t INNER JOIN Balances b ON t.Acno = b.Acno AND t.TrnDate = b.TrnDate AND (t.Acno > 9999000000000 AND t.BranchCode = b.Branchcode OR t.Acno < 9999000000000) " & vbCrLf

						strViewString = strViewString & strCommonString & strFromString & strWhereString

						' The view starts with the named first table and then adds one UNION ALL
						' branch per month, stepping from the day after firstmthtrnlasttrndate a
						' month at a time while the date is before dEndDate. For example, if that
						' date is the last day of month M and the new table is for month M+2, the
						' loop visits the first days of M+1 and M+2. Both fall before the end of
						' M+2, so the view unions three tables.
						dTmpDate = strFirstMonthDate.AddDays(1)
						Do While dTmpDate < dEndDate
							strFromString = " from trn" & GetMonthName(dTmpDate.Month, True) & dTmpDate.Year & vbCrLf
							strViewString = strViewString & " union all " & vbCrLf & strCommonString & strFromString & strWhereString
							dTmpDate = dTmpDate.AddMonths(1)
						Loop
					Else
						' SQL Server uses ALTER VIEW, so MonthlyTransactions must already exist
						' there; Oracle's CREATE OR REPLACE works either way.
						strViewString = "ALTER VIEW [dbo].[MonthlyTransactions] as " & vbCrLf
						strCommonString = "SELECT t.Auto, t.TrnDate, t.BranchCode, t.Acno, t.DepositNumber, t.Status, " & _
											  "t.[Type], t.CrDr, t.Amount, t.WorkingBalance, t.Particulars, t.AcType, " & _
											  "t.LedgerNumber, t.ChequeNumber, t.ChequeAlpha, t.ChequeDate, t.PassingIndicator, " & _
											  "t.LoanAdjIndicator, t.FriTransIndicator, t.VoucherNumber, t.VoucherTakenFrom, " & _
											 " t.VoucherType, t.ScrollID, t.TokenID, t.TDBatchNumber, t.CashierAuto, t.CashierOption, " & _
											 "t.AdviceFlag, t.DenominationFlag, t.SystemGenerated, " & _
											 " t.CorrectionInd, t.CorrectionTime, t.CorrectionOperator, t.CorrectionAuthoriser, " & _
											 "t.CorrectionNode, t.ValueDate, t.PrintedInPassBook, t.EntryTime, " & _
											 " t.EntryNode, t.AuthorisationTime, t.AuthorisationNode, t.Operator, " & _
											 "t.Supervisor, t.Authorised, t.ChannelSubID, t.ChannelID, " & _
											 "t.PrintAdvice, t.PrintVoucher, " & _
											 " t.PrintReceipt, t.PrintImmediate, t.CurrencyCode, t.CurrencyRate, t.CurrencyAmount, t.TransactionCode, " & _
											 "t.RejectCode, t.ActualCharge, t.OffLineInd, " & _
											 " t.FundsTrf, t.DeleteFlag, b.OpeningBalance, b.ClosingBalance " & vbCrLf
						strFromString = " from " & strFirstMonthTable & vbCrLf
						strWhereString = " AS t INNER JOIN dbo.Balances AS b ON t.Acno = b.Acno AND t.TrnDate = b.TrnDate AND (t.Acno > 9999000000000 AND t.BranchCode = b.Branchcode OR t.Acno < 9999000000000) " & vbCrLf
						strViewString = strViewString & strCommonString & strFromString & strWhereString

						dTmpDate = strFirstMonthDate.AddDays(1)
						Do While dTmpDate < dEndDate
							strFromString = " from trn" & GetMonthName(dTmpDate.Month, True) & dTmpDate.Year & vbCrLf
							strViewString = strViewString & " union all " & vbCrLf & strCommonString & strFromString & strWhereString
							dTmpDate = dTmpDate.AddMonths(1)
						Loop

					End If
					ExecuteQuery(strViewString, True, 180)

					' Any failure while rebuilding MonthlyTrnView is dropped by the empty Catch,
					' and the method still returns True.
					Try
						strWhereString = ""
						If DBType = DataBaseTypeEnum.Oracle Then

							strViewString = "CREATE OR REPLACE VIEW MonthlyTrnView as " & vbCrLf
							strCommonString = "SELECT Auto, TrnDate, BranchCode, Acno, DepositNumber, Status, " & _
												 "Type, CrDr, Amount, WorkingBalance, Particulars, AcType, " & _
												 "LedgerNumber, " & _
												 " ChequeNumber, ChequeAlpha, ChequeDate, PassingIndicator, " & _
												 "LoanAdjIndicator, FriTransIndicator, VoucherNumber, VoucherTakenFrom, " & _
												 " VoucherType,  " & _
												 " ScrollID, TokenID, TDBatchNumber, CashierAuto, CashierOption, " & _
												 "AdviceFlag, DenominationFlag, SystemGenerated, " & _
												 " CorrectionInd, CorrectionTime, CorrectionOperator, CorrectionAuthoriser, " & _
												 "CorrectionNode,  " & _
												 "ValueDate, PrintedInPassBook, EntryTime, " & _
												 " EntryNode, AuthorisationTime, AuthorisationNode, Operator, " & _
												 "Supervisor, Authorised, ChannelSubID, ChannelID, " & _
												 "PrintAdvice, PrintVoucher, " & _
												 " PrintReceipt, PrintImmediate, " & _
												 " CurrencyCode, CurrencyRate, CurrencyAmount, TransactionCode, " & _
												 "RejectCode, ActualCharge, OffLineInd, " & _
												 " FundsTrf, DeleteFlag " & vbCrLf
							strFromString = " from " & strFirstMonthTable & vbCrLf
							strViewString = strViewString & strCommonString & strFromString

							dTmpDate = strFirstMonthDate.AddDays(1)
							Do While dTmpDate < dEndDate
								strFromString = " from trn" & GetMonthName(dTmpDate.Month, True) & dTmpDate.Year & vbCrLf
								strViewString = strViewString & " union all " & vbCrLf & strCommonString & strFromString
								dTmpDate = dTmpDate.AddMonths(1)
							Loop
						Else
							' MonthlyTrnView is dropped and created rather than altered, so on SQL
							' Server it need not exist beforehand.
							DropView("MonthlyTrnView", True)

							strViewString = "CREATE VIEW [dbo].[MonthlyTrnView] as " & vbCrLf
							strCommonString = "SELECT Auto, TrnDate, BranchCode, Acno, DepositNumber, Status, " & _
												 "Type, CrDr, Amount, WorkingBalance, Particulars, AcType, " & _
												 "LedgerNumber, " & _
												 " ChequeNumber, ChequeAlpha, ChequeDate, PassingIndicator, " & _
												 "LoanAdjIndicator, FriTransIndicator, VoucherNumber, VoucherTakenFrom, " & _
												 " VoucherType,  " & _
												 " ScrollID, TokenID, TDBatchNumber, CashierAuto, CashierOption, " & _
												 "AdviceFlag, DenominationFlag, SystemGenerated, " & _
												 " CorrectionInd, CorrectionTime, CorrectionOperator, CorrectionAuthoriser, " & _
												 "CorrectionNode,  " & _
												 "ValueDate, PrintedInPassBook, EntryTime, " & _
												 " EntryNode, AuthorisationTime, AuthorisationNode, Operator, " & _
												 "Supervisor, Authorised, ChannelSubID, ChannelID, " & _
												 "PrintAdvice, PrintVoucher, " & _
												 " PrintReceipt, PrintImmediate, " & _
												 " CurrencyCode, CurrencyRate, CurrencyAmount, TransactionCode, " & _
												 "RejectCode, ActualCharge, OffLineInd, " & _
												 " FundsTrf, DeleteFlag " & vbCrLf
							strFromString = " from " & strFirstMonthTable & vbCrLf
							strViewString = strViewString & strCommonString & strFromString

							dTmpDate = strFirstMonthDate.AddDays(1)
							Do While dTmpDate < dEndDate
								strFromString = " from trn" & GetMonthName(dTmpDate.Month, True) & dTmpDate.Year & vbCrLf
								strViewString = strViewString & " union all " & vbCrLf & strCommonString & strFromString
								dTmpDate = dTmpDate.AddMonths(1)
							Loop

						End If
						ExecuteQuery(strViewString, True, 180)

					Catch ex As Exception

					End Try
					CreateMonthTrnTable = True
				End If
			End If

		Catch ex As Exception
			Throw LANVOVEXError(ex, "CreateMonthTrnTable", gModuleName, True)
		Finally
			objBankParameters = Nothing
			dtFinalData = Nothing
		End Try

	End Function
	Public Function CreateAccessLogTable(ByVal pMonth As Short, ByVal pYear As Short) As Boolean

		Dim strSQL As String
		Dim strTableName As String
		Dim dEndDate As Date
		Dim dStartDate As Date
		Try
			dEndDate = GetMonthEndDate(pMonth, pYear)
			'*&* Return if Not a Valid Month End Date
			If Not IsDate(dEndDate) Then
				Exit Function
			End If

			dStartDate = New Date(pYear, pMonth, 1)
			'*&* Checking if the Table Exists, this is re-run situation
			strTableName = "ACCESSLOG" & GetMonthName(pMonth, True) & pYear

			' The Oracle sequence is checked and created before the table-exists test, so it is
			' made even in months whose log table already exists.
			If DBType = DataBaseTypeEnum.Oracle Then
				If Not CheckSequenceExists("SEQ_" & strTableName) Then
					ExecuteQuery("CREATE SEQUENCE SEQ_" & strTableName & " START WITH 1 MAXVALUE 999999999999999999999999999" & _
					   "   MINVALUE 0" & _
					   "   NOCYCLE" & _
					   "   NOCACHE" & _
					   "   NOORDER", True, 180)
				End If
			End If
			' An existing table ends the method with its default False.
			If CheckTableExists(strTableName) Then
				Exit Function
			End If

			'*&* Table Creation Is done.
			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = "Create table " & strTableName & "( " & _
						 " BranchCode" & vbTab & " NUMBER (10) , " & _
						 " Auto" & vbTab & " NUMBER (10)  NOT NULL , " & _
						 " FunctionID" & vbTab & " NUMBER (10) , " & _
						 " StartTime" & vbTab & " DATE , " & _
						 " EndTime" & vbTab & " DATE , " & _
						 " UserID" & vbTab & " NUMBER (10) , " & _
						 " TerminalID" & vbTab & " NUMBER (10) , " & _
						 " Status" & vbTab & " NUMBER (3) , " & _
						 " ClientIP VARCHAR2(40), " & _
						 "MacAuto NUMBER(18) ," & _
						 "appservername VARCHAR2(100), Primary key(Auto))"
			Else
				' On SQL Server Auto is an IDENTITY column that starts at 1. The Oracle table has
				' a plain NOT NULL Auto, with SEQ_ plus the table name created beside it.
				strSQL = "CREATE TABLE [dbo].[" & strTableName & "](" & _
				   "[BranchCode] [int] NULL, " & _
				   "[Auto] [int] IDENTITY(1,1) NOT NULL," & _
				   vbTab & "[FunctionID] [int] NULL," & _
				   "[StartTime] [datetime] NULL," & _
				   "  [EndTime] [datetime] NULL," & _
				   vbTab & "[UserID] [int] NULL," & _
				   "[TerminalID] [int] NULL," & _
				   "  [Status] [tinyint] NULL,[ClientIP] [varchar](40) NULL,MacAuto [int],appservername [varchar] (100) " & _
						" CONSTRAINT [Pk_" & strTableName & "] PRIMARY KEY CLUSTERED " & _
				   "([Auto] Asc)  WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, " & _
				   " ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]" & _
				   ") ON [PRIMARY]"
			End If
			ExecuteQuery(strSQL, True, 180)

			CreateAccessLogTable = True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "CreateAccessLogTable", gModuleName, True)
		Finally

		End Try
	End Function
	Public Function CreateMonthEndTables(ByVal pMonthEndDate As Date) As Boolean

		Dim strSQL As String
		Dim strTableName As String
		Dim strMonthName As String


		Try
			strMonthName = GetMonthName(pMonthEndDate.Month, True)
			Dim strYear As Integer = pMonthEndDate.Year
			strTableName = strMonthName & strYear.ToString()
			' The month's tables are dropped first, so a second run for the same month replaces
			' them instead of failing on SELECT INTO.
			DropTableExist("GLPL" & strTableName, True)
			DropTableExist("Master" & strTableName, True)
			DropTableExist("Deposit" & strTableName, True)
			Dim strCurrentDate = GetDateStringForSQL(pMonthEndDate, False)
			If DBType = DataBaseTypeEnum.Oracle Then
				' The GLPL snapshot adds branchglpl rows, with closingbalance in the clearbalance
				' column and pendingclg as 0. UNION removes exact duplicate rows, but two rows
				' with the same branchcode and acno and different values both stay, and the key
				' added below then fails.
				strSQL = " create table GLPL" & strTableName & " AS select acno,branchcode,clearbalance,pendingclg,'" & strCurrentDate & "' currenttrndate from glpl " & _
						" union  select acno,branchcode,closingbalance,0,'" & strCurrentDate & "' from branchglpl"
			Else
				strSQL = " select acno,branchcode,clearbalance,pendingclg,'" & strCurrentDate & "' currenttrndate into dbo.GLPL" & strTableName & " from glpl " & _
						 " union  select acno,branchcode,closingbalance,0,'" & strCurrentDate & "' from branchglpl"
			End If
			ExecuteQuery(strSQL, False, 180)
			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = " create table Master" & strTableName & " AS select acno,branchcode,clearbalance,pendingclg,penalaccumulatedint,accumulatedint,Interestind7,UnRecoverCharg,PenalInterestind7,InsuranceChg,RevInterestind7,Pendingcharges,CurrentBD,NPAInterest,DrInterest,PenalInterest,DrInterestApplDate,CrInterestApplDate,'" & strCurrentDate & "' currenttrndate from accountmaster "
			Else
				strSQL = " select acno,branchcode,clearbalance,pendingclg,penalaccumulatedint,accumulatedint,Interestind7,UnRecoverCharg,PenalInterestind7,InsuranceChg,RevInterestind7,Pendingcharges,CurrentBD,NPAInterest,DrInterest,PenalInterest,DrInterestApplDate,CrInterestApplDate,'" & strCurrentDate & "' currenttrndate into dbo.Master" & strTableName & " from accountmaster "
			End If
			ExecuteQuery(strSQL, False, 180)
			If DBType = DataBaseTypeEnum.Oracle Then
				strSQL = " create table Deposit" & strTableName & " AS select acno,branchcode,depositnumber,status,DepositAmount,PartWithdrawal,InterestAmount,PartwithdrawalDue,InterestPaid , PartwithdrawalPaid, CummulativeTax, PartwithdrawalTax, ExcessInterest,Provisiondate,Provisionduedate,MaturityAmount,MaturityDate,DueInstallament,PaidInstallment,TDS,YearlyTax,FiscalAmount,AccumulateInterest,TDSMaturity,PenalAmount,TDSRecoverable, '" & strCurrentDate & "' currenttrndate from depositmaster where status <> 9 "
			Else
				strSQL = " select acno,branchcode,depositnumber,status,DepositAmount,PartWithdrawal,InterestAmount,PartwithdrawalDue,InterestPaid , PartwithdrawalPaid, CummulativeTax, PartwithdrawalTax, ExcessInterest,Provisiondate,Provisionduedate,MaturityAmount,MaturityDate,DueInstallament,PaidInstallment,TDS,YearlyTax,FiscalAmount,AccumulateInterest,TDSMaturity,PenalAmount,TDSRecoverable, '" & strCurrentDate & "' currenttrndate into dbo.Deposit" & strTableName & " from depositmaster where status <> 9 "
			End If
			ExecuteQuery(strSQL, False, 180)
			' Keys are added after loading, as in TransferClosingBalanceToOpeningBalance.
			strSQL = "ALTER TABLE GLPL" & strTableName & " ADD CONSTRAINT PK_GLPL" & strTableName & " PRIMARY KEY (BRANCHCODE, ACNO)"
			ExecuteQuery(strSQL, True, 180)
			strSQL = "ALTER TABLE Master" & strTableName & " ADD CONSTRAINT PK_Master" & strTableName & " PRIMARY KEY (ACNO)"
			ExecuteQuery(strSQL, True, 180)
			strSQL = "ALTER TABLE Deposit" & strTableName & " ADD CONSTRAINT PK_Deposit" & strTableName & " PRIMARY KEY (ACNO,DEPOSITNUMBER)"
			ExecuteQuery(strSQL, True, 180)

			CreateMonthEndTables = True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "CreateMonthEndTables", gModuleName, True)
		Finally
			' cnClose runs on success and on failure.
			cnClose()
		End Try

	End Function


	Public Function MarkCustomersInOperative(ByVal pWorkingDate As Date) As Boolean
		Dim strQRY As String
		Dim dTable As DataTable
		Try
			' Selects customers not yet inoperative whose last account closing date plus their
			' type's InoperativePeriod days is on or before pWorkingDate. Customer types with a
			' period of 0 or none are excluded. For example, a period of 180 with the closing 180
			' days before pWorkingDate gives equality, so the customer is marked.
			If DBType = DataBaseTypeEnum.Oracle Then
				strQRY = dbHelper.GetSelectQuery("Customer", "c") & _
					", CustomerTypeControl ct where c.customertype=ct.CustomerType " & _
					" and nvl(c.IsInoperative,0)=0 and c.LastAcCloseDate is not null and nvl(ct.InoperativePeriod,0) > 0" & _
					" and (c.LastAcCloseDate + ct.InoperativePeriod) <= '" & GetDateStringForSQL(pWorkingDate, False) & "' "
			Else
				strQRY = dbHelper.GetSelectQuery("Customer", "c") & _
					", CustomerTypeControl ct where c.customertype=ct.CustomerType " & _
					" and isnull(c.IsInoperative,0)=0 and c.LastAcCloseDate is not null and isnull(ct.InoperativePeriod,0) > 0" & _
					" and DATEADD(day,ct.InoperativePeriod,c.LastAcCloseDate) <= '" & GetDateStringForSQL(pWorkingDate, False) & "'"
			End If
			dTable = OpenDataTable(strQRY, "Customer", True)
			If dTable.Rows.Count > 0 Then
				' The flags are set in the DataTable and written back through UpdateDataTable. An
				' empty result skips the save and returns True.
				For Each dr As DataRow In dTable.Rows
					dr("IsInoperative") = 1
					dr("InOperativeDate") = pWorkingDate
				Next
				Return UpdateDataTable(dTable, True)
			End If
			Return True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "MarkCustomersInOperative", gModuleName, True)
		End Try
	End Function

	Public Sub MakeReceivableProduct(ByVal dtTrndate As Date, ByVal dtPrevDate As Date)
		Dim strSQL As String
		Dim byQuarter As Byte
		Dim intYear As Integer
		Dim dtStartDate As Date
		Dim dtEndDate As Date
		Dim strDelSql As String
		Try
			' When more than one day passed and the two dates fall in different financial-year
			' quarters, dtTrndate moves to the first of its month. A gap that skips over a
			' quarter's first day can then still pass the test below.
			If DateDiff(DateInterval.Day, dtPrevDate, dtTrndate) > 1 AndAlso GetFinYearQuarterNumber(dtTrndate) <> GetFinYearQuarterNumber(dtPrevDate) Then
				dtTrndate = DateSerial(dtTrndate.Year, dtTrndate.Month, 1)
			End If

			' Product rows are built only on a quarter start date or on day 2 of month 4; on any
			' other date nothing runs.
			If IsQuarterStartDate(dtTrndate) Or (dtTrndate.Day = 2 And dtTrndate.Month = 4) Then
				intYear = dtTrndate.Year
				' GetQuarterStEnDate fills the two dates by reference. The one passed second is
				' written as QuarterStDate and the third as QuarterEndDate, and the last inserted
				' column is one day before the second.
				GetQuarterStEnDate(dtTrndate, dtEndDate, dtStartDate)
				byQuarter = GetFinYearQuarterNumber(dtTrndate)
				' Deleting the rows with the same year, quarter and dates first lets the step run
				' again without duplicating them.
				strDelSql = "delete from ReceivableProduct where IntYear=" & intYear & " and QuarterNumber=" & byQuarter & " and QuarterStDate='" & GetDateStringForSQL(dtEndDate, False) & "' and " & _
							" QuarterEndDate='" & GetDateStringForSQL(dtStartDate, False) & "'"
				ExecuteQuery(strDelSql, True, 180)
				' Rows come from loan accounts of basetype 4 or 5 that are not status 9, with
				' processover 1 and authorised other than 1. Their type must have
				' GenerateInt7RecPayVch and Allowflexi set to 1. The insert has no column list, so
				' the values follow ReceivableProduct's column order.
				strSQL = "insert into  ReceivableProduct " & _
						 "select am.acno," & byQuarter & ",'" & GetDateStringForSQL(dtEndDate, False) & "','" & GetDateStringForSQL(dtStartDate, False) & "'," & _
						 intYear & ",isnull(am.interestind7,0),isnull(am.penalinterestind7,0) ," & _
						 "isnull(UnrecoverCharg,0),isnull(Insurancechg,0),isnull(NPAInterest,0),null,null,'" & GetDateStringForSQL(dtEndDate.AddDays(-1), False) & "' " & _
						 "from accounts a,accountmaster am ,accounttype t " & _
						 " where(a.acno = am.acno " & _
						 "And a.basetype in(4,5) " & _
						 "And a.status <> 9 " & _
						 "And a.processover = 1) " & _
						 " and isnull(a.authorised,0) <> 1 and t.code = a.actype and t.currencycode =  a.currencycode " & _
						 "and isnull(GenerateInt7RecPayVch,0) = 1 and isnull(Allowflexi,0) = 1 order by a.acno "
				ExecuteQuery(strSQL, True, 180)
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "CreateTableReceivableProduct", gModuleName, True)
		End Try
	End Sub

	Public Function UpdateDrInterestIndAfterDrIntApplyPeriod(ByVal dtTrndate As Date) As Boolean
		Dim intForRetVal As Integer
		Dim sbDrIntIndSql As System.Text.StringBuilder
		sbDrIntIndSql = New System.Text.StringBuilder()
		Try
			' Sets InterestIndDr to 2 for accounts that are not closed, have a limit not at status
			' 9, and belong to a loan type with DrIntApplyPeriod above 0. Accounts already at 2
			' are skipped. Grouping per account lets the test use the latest renewal date over all
			' its limits.
			sbDrIntIndSql.Append("Update AccountMaster set InterestIndDr=2 where acno in " & _
					" (select a.acno from accountmaster am, accounts a, AccountTypeLoan at,limitaccount l " & _
					" where am.acno = a.acno And am.branchcode = a.branchcode " & _
					" and a.actype=at.actype and a.currencycode=at.currencycode " & _
					" and am.acno=l.acno " & _
					" and (a.status is null or a.status<>9) and (l.status is null or l.status<>9) " & _
					" and at.DrIntApplyPeriod > 0 " & _
					" and (am.InterestIndDr is null or am.InterestIndDr <> 2) " & _
					" group by a.acno,at.DrIntApplyPeriod ")
			If DBType = DataBaseTypeEnum.Oracle Then
				' An account qualifies when the months from its latest renewaldate to dtTrndate
				' reach DrIntApplyPeriod. SQL Server's datediff(m) counts month boundaries
				' crossed: 7 boundaries against a period of 6 qualifies. Oracle calls
				' Lanvovex_MonthsBetween, which must exist in the database.
				sbDrIntIndSql.Append(" having max(l.renewaldate) is not null and Lanvovex_MonthsBetween(max(l.renewaldate),'" & GetDateStringForSQL(dtTrndate, False) & "') >= at.DrIntApplyPeriod)")
			Else
				sbDrIntIndSql.Append(" having max(l.renewaldate) is not null and datediff(m,max(l.renewaldate),'" & GetDateStringForSQL(dtTrndate, False) & "') >= at.DrIntApplyPeriod)")
			End If

			intForRetVal = ExecuteQuery(sbDrIntIndSql.ToString, True, 180)
			Return True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateDrInterestIndAfterDrIntApplyPeriod", gModuleName, True)
		Finally
			If sbDrIntIndSql IsNot Nothing Then
				sbDrIntIndSql.Length = 0
				sbDrIntIndSql = Nothing
			End If
		End Try
	End Function

	Public Function GetRecordOfflineTrn(ByVal pNewdate As Date, Optional ByRef sQuery As Object = Nothing) As DataTable
		Dim sql As String
		Try
			' Without sQuery the default reads that day's offline rows with status 0 that are not
			' yet posted, with UpdateStatus NULL or 0, in auto order. A caller's sQuery runs as
			' given, and Option Strict Off lets the Object pass as the query text.
			If IsNothing(sQuery) Then
				sql = "select * from offlinetrn where trndate = '" & GetDateStringForSQL(pNewdate, False) & "' and status = 0 and " & GetIsNullForSQL() & "(UpdateStatus,0)=0 order by auto"
			Else
				sql = sQuery
			End If

			Return OpenDataTable(sql, "OffLineTrn", True)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecordOfflineTrn", gModuleName, True)
		End Try
	End Function

	Public Function InsertUpdateOfflineTrn(ByRef rs As DataTable) As Boolean

		Try
			' Saves rs through UpdateDataTable with False and returns its result.
			Return UpdateDataTable(rs, False)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateOfflineTrn", gModuleName, True)
		End Try

	End Function

	Public Function MarkUpdateOfflineTrn(ByVal pobjDB As dTransactions, ByVal pConnObj As DbConnection, ByVal pTransObj As DbTransaction) As Boolean
		Dim strSQL As String
		Try

			' Both statements run on the caller's connection and transaction, so they commit or
			' roll back with the caller's posting. The offline row, found by its auto, branch and
			' offline date, is marked posted and linked to the daily auto and posting date.
			If DBType = DataBaseTypeEnum.SQLServer Then
				strSQL = "Update OfflineTrn set UpdateStatus = 1,UpdateDate =getdate(),UpdateUserID = " & pobjDB.dlySupervisor & _
						", DlyAuto= " & pobjDB.dlyAuto & ",DlyTrnDate='" & GetDateStringForSQL(pobjDB.TrnDate, False) & "' " & _
						"where auto=" & pobjDB.dlyOfflineAuto & " and branchcode = " & pobjDB.dlyOfflineBrCode & " and trndate ='" & GetDateStringForSQL(pobjDB.dlyOfflineTrnDate, False) & "'"
			ElseIf DBType = DataBaseTypeEnum.Oracle Then
				strSQL = "Update OfflineTrn set UpdateStatus = 1,UpdateDate =sysdate,UpdateUserID = " & pobjDB.dlySupervisor & _
						", DlyAuto= " & pobjDB.dlyAuto & ",DlyTrnDate='" & GetDateStringForSQL(pobjDB.TrnDate, False) & "' " & _
						"where auto=" & pobjDB.dlyOfflineAuto & " and branchcode = " & pobjDB.dlyOfflineBrCode & " and trndate ='" & GetDateStringForSQL(pobjDB.dlyOfflineTrnDate, False) & "'"
			End If
			ExecuteQuery(strSQL, pConnObj, pTransObj)

			' trnaudit rows in mode 1 for the same daily auto and account have their business date
			' moved from the offline date to the posting date.
			strSQL = "update trnaudit set BusinessDate ='" & GetDateStringForSQL(pobjDB.TrnDate, False) & "' where trnmode = 1 and businessdate ='" & GetDateStringForSQL(pobjDB.dlyOfflineTrnDate, False) & "' and dailyauto = " & pobjDB.dlyOfflineAuto & " and acno = " & pobjDB.Acno
			ExecuteQuery(strSQL, pConnObj, pTransObj)
			MarkUpdateOfflineTrn = True

		Catch ex As Exception
			Throw LANVOVEXError(ex, "MarkUpdateOfflineTrn", gModuleName, True)
		End Try
	End Function

	'*&* This method is used to insert dailyproduct  for each account
	Public Sub GenerateDailyProductForAccounts(ByVal dtDate As Date)
		Dim strSQL As String
		Try
			' That date's products are deleted first, so a rerun for the same date replaces them.
			strSQL = "delete from AccountDailyProduct where productdate ='" & GetDateStringForSQL(dtDate, False) & "'"
			ExecuteQuery(strSQL, True, 180)
			' Each open account whose type has calculatedailyproduct 1 gets one row. A negative
			' clearbalance becomes DebitProduct and a positive one CreditProduct; for example
			' -2500 gives debit 2500 and credit 0, and a NULL balance gives 0 for both. Rates and
			' interest start at 0 and the later updates fill them. The insert has no column list,
			' so the order must match AccountDailyProduct.
			strSQL = "insert into  AccountDailyProduct select a.Acno,'" & GetDateStringForSQL(dtDate, False) & "' as produtdate,ClearBalance,PendingClg, "
			strSQL = strSQL & " case when   isnull(Clearbalance,0) < 0 then abs(Clearbalance) else 0 end as DebitProduct,"
			strSQL = strSQL & " case when  isnull(Clearbalance,0) > 0 then abs(Clearbalance) else 0 end as CreditProduct,"
			strSQL = strSQL & " cast(0  as smallmoney) as AgClgProduct,0 as PenalProduct,"
			strSQL = strSQL & " cast(0 as smallmoney) as DrIntRate ,cast(0 as smallmoney) as   CrIntRate,"
			strSQL = strSQL & " cast(0 as smallmoney) as AgClgIntRate,"
			strSQL = strSQL & " cast(0 as smallmoney)  as PenalIntRate,cast(0 as money) as DebitInterest,"
			strSQL = strSQL & " cast(0 as money) as CreditInterest,cast(0 as money)  as AgClgInterest,"
			strSQL = strSQL & " cast(0 as money)  as PenalInterest,cast(0 as money)  as  PenalOnPrn,"
			strSQL = strSQL & " cast(0 as money)  as PenalOnInt,isnull(am.InterestInd7,0) as InterestInd7,"
			strSQL = strSQL & " isnull(am.PenalInterestInd7,0) as PenalInterestInd7,"
			strSQL = strSQL & " isnull(am.AccumulatedInt,0) as AccumulatedInt,"
			strSQL = strSQL & " isnull(am.PenalAccumulatedInt,0) as PenalAccumulatedInt"
			strSQL = strSQL & " from accountmaster am inner join accounts a  on a.acno=am.acno "
			strSQL = strSQL & " inner join accounttype at on a.actype =at.code and a.currencycode =at.currencycode and isnull(at.calculatedailyproduct,0) =1 where a.status <> 9  "
			strSQL = strSQL & " order by a.acno "
			ExecuteQuery(strSQL, True, 180)

			' The debit rate is rate1 from the latest intratemaster row (highest auto) per account
			' with ratetype 2 that covers dtDate. Each BETWEEN with equal bounds is a plain
			' equality test. Only rows with a nonzero debit product are updated.
			strSQL = "update AccountDailyProduct  set drintrate = il.rate1 from AccountDailyProduct  i,"
			strSQL = strSQL & " (select * from intratemaster i1 where i1.auto in (select max(i2.auto) "
			strSQL = strSQL & " from intratemaster i2 where i2.acno=i1.acno and i2.ratetype=2 and  "
			strSQL = strSQL & " i1.ratetype=i2.ratetype and (i2.StartingDate Between  '" & GetDateStringForSQL(dtDate, False) & "' and  '" & GetDateStringForSQL(dtDate, False) & "' "
			strSQL = strSQL & " or  i2.endingdate Between  '" & GetDateStringForSQL(dtDate, False) & "'  and  '" & GetDateStringForSQL(dtDate, False) & "' or '" & GetDateStringForSQL(dtDate, False) & "' Between   "
			strSQL = strSQL & " i2.StartingDate  and  i2.EndingDate))) il where i.acno=il.acno  "
			strSQL = strSQL & " and il.ratetype = 2" & vbTab & "  and i.debitproduct <> 0 "
			ExecuteQuery(strSQL, True, 180)

			' The credit rate is the first slab whose amount the credit product does not exceed.
			' For example, amount1 10000 and amount2 50000 with a credit product of 20000 give
			' rate2. A product above amount10 matches no slab and gets NULL. Only patterns in
			' force on dtDate and accounts with a pattern above 0 count.
			strSQL = "update AccountDailyProduct   set crintrate = case   when Creditproduct <= cr.amount1 then rate1   "
			strSQL = strSQL & " when Creditproduct <= cr.amount2 then rate2   when Creditproduct <= cr.amount3 then rate3   when "
			strSQL = strSQL & " Creditproduct <= cr.amount4 then rate4   when Creditproduct <= cr.amount5 then rate5   "
			strSQL = strSQL & " when Creditproduct <= cr.amount6 then rate6   when Creditproduct <= cr.amount7 then rate7   "
			strSQL = strSQL & " when Creditproduct <= cr.amount8 then rate8   when Creditproduct <= cr.amount9 then rate9   "
			strSQL = strSQL & " when Creditproduct <= cr.amount10 then rate10 end  "
			strSQL = strSQL & " from creditratepattern cr inner join accountmaster am on  cr.code = am.crpattern and cr.startingdate <= '" & GetDateStringForSQL(dtDate, False) & "' and cr.endingdate >='" & GetDateStringForSQL(dtDate, False) & "'"
			strSQL = strSQL & " inner join AccountDailyProduct ap on ap.acno =am.acno  and ap.creditproduct > 0 and am.crpattern > 0"
			ExecuteQuery(strSQL, True, 180)


			' Interest for the day is rate × product / 36500; a rate of 7.3 on a product of 10000
			' gives 2. Rows with no positive rate keep the 0 set at insert.
			strSQL = "update  AccountDailyProduct   set creditinterest =crintrate * creditproduct * 1 /36500  from AccountDailyProduct   where  crintrate > 0 and creditproduct >0"
			ExecuteQuery(strSQL, True, 180)
			strSQL = "update  AccountDailyProduct   set debitinterest =drintrate * debitproduct * 1 /36500 from AccountDailyProduct   where drintrate > 0 and debitproduct <>0"
			ExecuteQuery(strSQL, True, 180)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GenerateDailyProductForAccounts", gModuleName, True)
		End Try

	End Sub

	Public Function ConvertJPSToPEL(ByVal mDate As Date, ByVal mOpr As Integer, ByVal pReason As Short, Optional ByVal pAcNo As Double = 0) As Boolean
		Dim strSql As String
		Try

			' Rows take the deposit amount less part withdrawals from open deposits in types with
			' loansector 2, with the date, reason and operator passed in.
			strSql = "insert into MHCJPSTOPEL " & _
				   "select '" & GetDateStringForSQL(mDate, False) & "',a.acno,0,d.Depositamount -isnull(d.partwithdrawal,0)," & pReason & "," & mOpr & ",0,0,1  " & _
				   "from depositmaster d,accounts a,accounttype t where d.acno=a.acno " & _
				   "and d.scheme = t.code and a.actype =t.code and d.status <> 9 and a.status <> 9 " & _
				   "and t.loansector = 2 "
			' With pAcNo 0 only accounts of minor customers older than 6574 days at mDate are
			' taken, the same test UpdatingCustomersToMajorFromMinor uses. This must therefore run
			' before that method clears their minor flag.
			If pAcNo = 0 Then
				strSql = strSql & " and a.customernumber in(select code from customer where minor=1 and datediff(d,birthdate,'" & GetDateStringForSQL(mDate, False) & "')>6574 and basetype=1 ) " & _
					 "and a.acno not in(select jpsacno from MHCJPSTOPEL) "

			Else
				' A given account number skips the age test. Both paths skip accounts already
				' listed as jpsacno, so no account is inserted twice.
				strSql = strSql & " and a.acno = " & pAcNo & " and a.acno not in(select jpsacno from MHCJPSTOPEL) "
			End If
			ExecuteQuery(strSql, True, 180)
			ConvertJPSToPEL = True

		Catch ex As Exception
			Throw LANVOVEXError(ex, "ConvertJPSToPEL", gModuleName, True)
		End Try
	End Function
	Public Function TransferFromDailyToMonthlyTableBULKCOPY(ByVal dtTrnDate As Date) As Boolean
		Dim strSQL As String
		Dim pMonth As Integer
		Dim pYear As Integer
		Dim tblName As String
		Dim coCmd As SqlClient.SqlCommand
		Dim TargetCon As String = String.Empty
		Dim reader As SqlClient.SqlDataReader
		coCmd = Nothing
		Dim coDb As New SqlClient.SqlConnection
		Dim coDb1 As New SqlClient.SqlConnection
		Dim bulkCopy As SqlClient.SqlBulkCopy
		Try

			If IsDate(dtTrnDate) Then
				pMonth = Month(dtTrnDate)
				pYear = Year(dtTrnDate)
				tblName = "TRN" & GetMonthName(pMonth, True) & pYear

				' That day's rows are removed from the month table first, as in the Oracle path.
				strSQL = "delete from " & tblName & " where trndate = '" & GetDateStringForSQL(dtTrnDate, False) & "'"
				ExecuteQuery(strSQL, False, 360)
				' The reader has no trndate filter, so every row in Dailytransactions is copied.
				' Only the delete above and the PreviousDayTransactions refill use dtTrnDate.
				coDb = cnOpenSP()
				coCmd = New SqlClient.SqlCommand("SELECT * FROM Dailytransactions", coDb)
				With coCmd
					reader = .ExecuteReader()
				End With
				' A second connection is opened for the bulk copy, since the open reader keeps the
				' first one busy until it is closed.
				coDb1 = cnOpenSP()
				bulkCopy = New SqlClient.SqlBulkCopy(coDb1)

				bulkCopy.DestinationTableName = tblName
				' Rows go in batches of 50000 with a 480 second timeout. With no column mappings,
				' source and target columns pair by position.
				bulkCopy.BatchSize = 50000
				bulkCopy.BulkCopyTimeout = 480


				bulkCopy.WriteToServer(reader)

				' PreviousDayTransactions is emptied and refilled with only dtTrnDate's rows, as
				' in the Oracle path.
				strSQL = "TRUNCATE TABLE PreviousDayTransactions"
				ExecuteQuery(strSQL, False, 360)
				strSQL = "INSERT INTO PreviousDayTransactions " & dbHelper.GetSelectQuery("dailytransactions") & " where trndate='" & GetDateStringForSQL(dtTrnDate, False) & "'"
				ExecuteQuery(strSQL, True, 360)


				TransferFromDailyToMonthlyTableBULKCOPY = True
				Exit Function
			End If
			TransferFromDailyToMonthlyTableBULKCOPY = False
		Catch ex As Exception
			Throw LANVOVEXError(ex, "TransferFromDailyToMonthlyTableBULKCOPY", gModuleName, True)
		Finally
			' Both connections are created at declaration, and Close on one that never opened does
			' nothing, so this runs on every path, including when no copy took place.
			coDb.Close()
			coDb1.Close()


			coCmd = Nothing
			If reader IsNot Nothing Then reader.Dispose()
			coCmd = Nothing
		End Try

	End Function

End Class
