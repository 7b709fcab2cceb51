' Builds a plain-text report into the caller's DataTable, one fixed-width line per row, with
' columns padded by setStrVal and setStrLen. Each report routine builds one SQL string from the
' report date and an optional branch code, logs it with AddToLog, loads it through OpenDataTable
' and turns the result rows into lines. Every line is appended through StringToRs, which puts the
' first 99 characters in Descr and the rest in Descr1, so the caller's table must have both
' columns. Failures are wrapped by basGen.LANVOVEXError and rethrown rather than reported through
' the Boolean result.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.DBLayer
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class clsReport3
	Inherits clsCommon
	
	''' <summary>
	''' Writes two lines, counts then amounts, one 15-wide column per query part. CDate on stDate
	''' throws if it is not a date, and the error is rethrown through LANVOVEXError.
	''' </summary>
	Private Function BCIssueSumm(ByVal rs As DataTable, ByVal stDate As Object, ByVal Enddate As Object, Optional ByVal BrCode As Integer = 0) As Boolean
		Dim BranchQry As String
		Dim Strsql As String
		Dim Rst As DataTable
		Dim PrintStr As String
		
		Dim FC As Integer
		
		
		Try
			BCIssueSumm = False
			
			'UPGRADE_WARNING: Use of Null/IsNull() detected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
			If BrCode <> 0 Then
				' A BrCode of 0 means all branches. Otherwise the same filter text goes into all
				' four parts of the union, so both payordertransactions and RemitTransaction must
				' have a branchcode column.
				BranchQry = " and branchcode =" & BrCode
			Else
				BranchQry = ""
			End If
			
			' All four parts match the single day in stDate. Pay orders are split by status (1 for
			' 'i', null for 'p'), and remittances by trntype (2 for 'c', 5 for 'r'), with ddbc
			' compared in upper case so 'bc' also matches. Each part always yields exactly one
			' row, because count and sum with no grouping return a row even when nothing matches.
			Strsql = " select 'i' as ind,count(*) as cnt,sum(amount) as amt from payordertransactions where paymentdate = '" & GetDateStringForSQL(CDate(stDate), False) & "' " & BranchQry & " and status  =1  " & _
					 " Union All " & _
					 " select 'p' as ind,count(*) as cnt,sum(amount) as amt from payordertransactions where paymentdate = '" & GetDateStringForSQL(CDate(stDate), False) & "' " & BranchQry & " and status is null " & _
					 " Union All " & _
					 " select 'c' as ind,count(*) as cnt,sum(amount) as amt from RemitTransaction where  trndate = '" & GetDateStringForSQL(CDate(stDate), False) & "' " & BranchQry & " and trntype =2 and UPPER(ddbc) ='BC' " & _
					 " Union All " & _
					 " select 'r' as ind,count(*) as cnt,sum(amount) as amt from RemitTransaction where  trndate = '" & GetDateStringForSQL(CDate(stDate), False) & "' " & BranchQry & " and trntype =5 and UPPER(ddbc) ='BC' "

			' The SQL is logged before it runs, so the text is recorded even when the query then
			' fails.
			AddToLog("BCIssueSumm", Strsql)
			
			Rst = OpenDataTable(Strsql, "", True)
			PrintStr = ""
			' Both row labels are nine characters between five-space margins, so the count and
			' amount columns line up under each other. Each prefix is 19 characters, and four
			' 15-wide columns bring a line to 79, under the 99 limit in StringToRs.
			PrintStr = Space(5) & " No A/c  " & Space(5)
			For FC = 0 To Rst.Rows.Count - 1
				' Columns follow the rows in the order the union returns them. Counts are
				' formatted with 0 decimals, and amounts on the second line with 2.
				PrintStr = PrintStr & setStrVal(Rst.Rows(FC).Item("cnt"), 15, 0)
			Next 
			If Not StringToRs(rs, PrintStr) Then
				Exit Function
			End If
			PrintStr = Space(5) & "Amount   " & Space(5)
			For FC = 0 To Rst.Rows.Count - 1
				PrintStr = PrintStr & setStrVal(Rst.Rows(FC).Item("amt"), 15, 2)
			Next 
			If Not StringToRs(rs, PrintStr) Then
				Exit Function
			End If
			
			
			
			BCIssueSumm = True
			
		Catch ex As Exception
			
			Throw basGen.LANVOVEXError(ex, "BCIssueSumm", "clsreport3", True)
			
		End Try
		
	End Function
	
	''' <summary>
	''' Splits a line at 99 characters. A 130-character line puts characters 1 to 99 in Descr and
	''' characters 100 to 130 (31 of them) in Descr1 of the same new row. A line of 99 or fewer
	''' characters sets only Descr.
	''' </summary>
	Private Function StringToRs(ByRef rs As DataTable, ByVal PrintStr As String) As Boolean
		
		Dim newrow As DataRow
		
		Try
			StringToRs = False
			newrow = rs.NewRow
			If Len(PrintStr) > 99 Then
				newrow.Item("Descr") = Left(PrintStr, 99)
				' Mid is 1-based, so starting at 100 takes exactly what Left(…, 99) left out.
				newrow.Item("Descr1") = Mid(PrintStr, 100)
			Else
				newrow.Item("Descr") = PrintStr
			End If
			' The row is added to the caller's table at once, so lines appear in the order this
			' method is called.
			rs.Rows.Add(newrow)
			
			StringToRs = True
		Catch ex As Exception
			
			Throw basGen.LANVOVEXError(ex, "StringToRs", "ClsReport3", True)
			
		End Try
		
	End Function
	
	''' <summary>
	''' Writes one line per account type with opening, new, closed and closing account counts plus
	''' opening and current balances, followed by a dashed total block. BrCode 0 and pCustNo 0 each
	''' mean no filter.
	''' </summary>
	Private Function PrintAcSummaryList(ByVal rs As DataTable, ByVal stDate As Date, Optional ByVal BrCode As Integer = 0, Optional ByVal pCustNo As Long = 0) As Boolean
		Dim Rst As DataTable
		Dim BranchQry As String
		Dim Strsql As String
		Dim PrintStr As String = ""
		Dim TotOpAc As Long
		Dim TotNewAc As Long
		Dim TotCloseAc As Long
		Dim TotBalance As Long
		Dim TotOpBal As Double
		Dim TotBal As Double
		Dim srno As Integer
		Dim SQLParser As New clsSqlParser
		
		
		
		Try
			
			PrintAcSummaryList = False
			
			If BrCode <> 0 Then
				' The filter is written against alias a. In the deposit parts of the query, a is
				' depositmaster, not accounts, so that table is the one filtered there.
				BranchQry = " and a.branchcode =" & BrCode
			Else
				BranchQry = ""
			End If
			
			If pCustNo <> 0 Then
				' The customer filter is appended unqualified, so it binds to whichever table in
				' each subquery has a customernumber column.
				BranchQry = BranchQry & " and customernumber = " & pCustNo
			End If
			If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
				
				' Oracle form, using NVL and GetDateStringForSQL. The first union part covers base
				' types 2 to 5 and counts accounts rows; the second covers base type 6 and counts
				' depositmaster rows joined to accounts. newac counts accounts opened on the date,
				' totac those opened before it (both with status not 9), and closeac those with
				' status 9 closed on the date.
				Strsql = " select alphacode ," & _
						 "(select count(*) from accounts a " & _
						 " where a.openingDate='" & GetDateStringForSQL(stDate, False) & "' AND NVL(STATUS,0)<>9 " & BranchQry & _
						 " and actype =code) as newac " & _
						 " ,(select count(*) from accounts a " & _
						 " where a.openingDate<'" & GetDateStringForSQL(stDate, False) & "' AND NVL(STATUS,0)<>9 " & BranchQry & _
						 " and actype =code) as totac " & _
						 " ,(select count(*) from accounts a " & _
						 " where a.closingDate='" & GetDateStringForSQL(stDate, False) & "' AND NVL(STATUS,0)=9 " & BranchQry & _
						 " and actype =code) as closeac, " & _
						 " (select sum(nvl(openingbalance,0)) from accounts a " & _
						 " where actype =code " & BranchQry & _
						 " and (NVL(a.status,0) <>9 or (a.status =9 and a.closingdate ='" & GetDateStringForSQL(stDate, False) & "'))) as opbal, " & _
						 " (select sum(nvl(clearbalance,0)+nvl(pendingclg,0)) from accountmaster b,accounts a " & _
						 " where b.acno = a.acno " & BranchQry & "" & _
						 " and a.actype =code and NVL(a.status,0) <>9) as balance " & _
						 " from accounttype " & _
						 " where basetype in(2,3,4,5) " & _
						 " union all " & _
						 " select alphacode ," & _
						 "(select count(*) from depositmaster a,accounts ac  " & _
						 " where a.depositdate='" & GetDateStringForSQL(stDate, False) & "' AND NVL(a.STATUS,0)<>9 " & BranchQry & _
						 " And a.Acno=ac.AcNo and a.scheme=AccountType.code and ac.CurrencyCode=AccountType.CurrencyCode ) as newac " & _
						 " ,(select count(*) from depositmaster a ,accounts ac  " & _
						 " where a.depositdate<'" & GetDateStringForSQL(stDate, False) & "' AND NVL(a.STATUS,0)<>9 " & BranchQry & _
						 " and  a.Acno=ac.AcNo and a.scheme=AccountType.code and ac.CurrencyCode=AccountType.CurrencyCode ) as totac " & _
						 " ,(select count(*) from depositmaster a ,accounts ac  " & _
						 "  where a.closingdate='" & GetDateStringForSQL(stDate, False) & "' AND NVL(a.STATUS,0)=9 " & BranchQry & _
						 " and  a.Acno=ac.AcNo and a.scheme=AccountType.code and ac.CurrencyCode=AccountType.CurrencyCode ) as closeac, " & _
						 " (select sum(nvl(openingbalance,0)) from accounts a " & _
						 " where a.actype =AccountType.code And a.CurrencyCode=AccountType.CurrencyCode " & BranchQry & _
						 " and (NVL(a.status,0) <>9 or (a.status =9 and a.closingdate ='" & GetDateStringForSQL(stDate, False) & "'))) as opbal, " & _
						 " (select (sum(nvl(b.depositamount,0))+sum(nvl(b.interestamount,0)))- " & _
						 " (sum(nvl(b.partwithdrawal,0))+sum(nvl(b.interestpaid,0))+sum(nvl(b.cummulativetax,0))) " & _
						 " from depositmaster b,accounts a " & _
						 " where b.acno = a.acno " & BranchQry & "" & _
						 " and a.actype =AccountType.code  And a.CurrencyCode=AccountType.CurrencyCode and NVL(b.status,0)<>9 and NVL(a.status,0) <>9) as balance " & _
						 " from accounttype " & _
						 " where basetype = 6 "
				
			Else
				
				' Non-Oracle form, using IsNull, name = expression column aliases and stDate
				' formatted with SQLDATEFORMAT. Both forms yield the columns the loop reads:
				' alphacode, newac, totac, closeac, opbal and balance. Here opbal also keeps
				' accounts closed on the report date. balance is clear plus pending clearing for
				' ordinary accounts. For deposits it is deposit plus interest, less part
				' withdrawals, interest paid and cumulative tax.
				Strsql = "select alphacode ," & _
						 "newac =(select count(*) from accounts a" & _
						 " where a.openingDate='" & stDate.ToString(SQLDATEFORMAT(False)) & _
						 "'AND IsNull(STATUS,0)<>9 " & BranchQry & _
						 " and a.actype =accounttype.code and a.CurrencyCode=accounttype.CurrencyCode ) " & _
						 " ,totac =(select count(*) from accounts a" & _
						 " where a.openingDate<'" & stDate.ToString(SQLDATEFORMAT(False)) & _
						 "'AND IsNull(STATUS,0)<>9 " & BranchQry & _
						 " and a.actype =accounttype.code and a.CurrencyCode=accounttype.CurrencyCode )" & _
						 " ,closeac =(select count(*) from accounts a" & _
						 " where a.closingDate='" & stDate.ToString(SQLDATEFORMAT(False)) & _
						 "'AND IsNull(STATUS,0)=9 " & BranchQry & _
						 " and a.actype=accounttype.code And a.CurrencyCode=accounttype.CurrencyCode )," & _
						 " opbal =(select sum(isnull(openingbalance,0)) from accounts a" & _
						 " where a.actype =accounttype.code And a.CurrencyCode=accounttype.CurrencyCode " & BranchQry & _
						 " and (IsNull(a.status,0) <>9 or (IsNull(a.status,0) =9 and a.closingdate ='" & stDate.ToString(SQLDATEFORMAT(False)) & "'))" & _
						 "), balance=(select sum(isnull(clearbalance,0)+isnull(pendingclg,0)) " & _
						 " from accountmaster b,accounts a where  b.acno = a.acno " & BranchQry & _
						 " and a.actype =accounttype.code And a.CurrencyCode=accounttype.CurrencyCode and IsNull(a.status,0) <>9)" & _
						 " from accounttype " & _
						 " where basetype in(2,3,4,5) " & _
						 " union all " & _
						 " select alphacode ," & _
						 "newac =(select count(*) from depositmaster a ,accounts ac" & _
						 " where a.depositdate='" & stDate.ToString(SQLDATEFORMAT(False)) & _
						 "'AND IsNull(a.STATUS,0)<>9 " & BranchQry & _
						 " And a.Acno=ac.AcNo and a.scheme=AccountType.code and ac.CurrencyCode=AccountType.CurrencyCode ) " & _
						 " ,totac =(select count(*) from depositmaster a ,accounts ac " & _
						 " where a.depositdate<'" & stDate.ToString(SQLDATEFORMAT(False)) & _
						 "'AND IsNull(a.STATUS,0)<>9 " & BranchQry & _
						 " and  a.Acno=ac.AcNo and a.scheme=AccountType.code and ac.CurrencyCode=AccountType.CurrencyCode )" & _
						 " ,closeac =(select count(*) from depositmaster a  ,accounts ac" & _
						 " where a.closingdate='" & stDate.ToString(SQLDATEFORMAT(False)) & _
						 "'AND IsNull(a.STATUS,0)=9 " & BranchQry & _
						 " and  a.Acno=ac.AcNo and a.scheme=AccountType.code and ac.CurrencyCode=AccountType.CurrencyCode )," & _
						 " opbal =(select sum(isnull(openingbalance,0)) from accounts a" & _
						 " where a.actype =AccountType.code And a.CurrencyCode=AccountType.CurrencyCode " & BranchQry & _
						 " and (IsNull(a.status,0) <>9 or (a.status =9 and a.closingdate ='" & stDate.ToString(SQLDATEFORMAT(False)) & "'))" & _
						 ")," & _
						 " balance=(select sum(isnull(b.depositamount,0)+isnull(b.interestamount,0)-" & _
						 " isnull(b.partwithdrawal,0)-isnull(b.interestpaid,0)-isnull(b.cummulativetax,0)) " & _
						 " from depositmaster b,accounts a where  b.acno = a.acno " & BranchQry & _
						 " and a.actype =AccountType.code And a.CurrencyCode=AccountType.CurrencyCode and IsNull(b.status,0)<>9 and IsNull(a.status,0) <>9) " & _
						 " from accounttype" & _
						 " where accounttype.basetype = 6 "
				
			End If
			
			AddToLog("PrintAcSummaryList", Strsql)
			
			Rst = OpenDataTable(Strsql, "", True)
			
			If Rst.Rows.Count > 0 Then
				Try
					
					
					For srno = 0 To Rst.Rows.Count - 1
						' Types with no accounts before the date and none opened on it produce no
						' line. The jump goes to nextSr, which sits right before Next, so their
						' figures are also left out of the totals.
						If Rst.Rows(srno).Item("totac") = 0 And Rst.Rows(srno).Item("newac") = 0 Then
							GoTo nextSr
						End If
						' The widths passed add up to 120 characters (10 margin, 10 code, then 10,
						' 18, 16, 17, 17 and 22). If each part fills its width, StringToRs puts
						' the first 99 in Descr and the last 21 in Descr1.
						PrintStr = Space(10) & setStrLen(Rst.Rows(srno).Item("AlphaCode"), 10)
						PrintStr = PrintStr & setStrVal(Rst.Rows(srno).Item("totac"), 10, 0)
						PrintStr = PrintStr & setStrVal(Rst.Rows(srno).Item("newac"), 18, 0)
						PrintStr = PrintStr & setStrVal(Rst.Rows(srno).Item("closeac"), 16, 0)
						' Closing count is opening plus new minus closed. For example, totac 120,
						' newac 5 and closeac 2 print 123.
						PrintStr = PrintStr & setStrVal(Rst.Rows(srno).Item("totac") + Rst.Rows(srno).Item("newac") - Rst.Rows(srno).Item("closeac"), 17, 0)
						' Balances are turned into two-decimal strings first, then padded with 0
						' decimals, so setStrVal does no rounding of its own here.
						PrintStr = PrintStr & setStrVal(VB6.Format(Rst.Rows(srno).Item("opbal"), "0.00"), 17, 0)
						PrintStr = PrintStr & setStrVal(VB6.Format(Rst.Rows(srno).Item("Balance"), "0.00"), 22, 0)
						' The totals treat DBNull as 0, while the printed row above uses the raw
						' values.
						TotOpAc = TotOpAc + IIf(IsDBNull(Rst.Rows(srno).Item("totac")), 0, Rst.Rows(srno).Item("totac"))
						TotNewAc = TotNewAc + IIf(IsDBNull(Rst.Rows(srno).Item("newac")), 0, Rst.Rows(srno).Item("newac"))
						TotCloseAc = TotCloseAc + IIf(IsDBNull(Rst.Rows(srno).Item("closeac")), 0, Rst.Rows(srno).Item("closeac"))
						' Despite its name, TotBalance accumulates closing account counts,
						' matching the fifth column rather than either money column.
						TotBalance = TotBalance + (IIf(IsDBNull(Rst.Rows(srno).Item("totac")), 0, Rst.Rows(srno).Item("totac")) + IIf(IsDBNull(Rst.Rows(srno).Item("newac")), 0, Rst.Rows(srno).Item("newac"))) - IIf(IsDBNull(Rst.Rows(srno).Item("closeac")), 0, Rst.Rows(srno).Item("closeac"))
						TotOpBal = TotOpBal + IIf(IsDBNull(Rst.Rows(srno).Item("opbal")), 0, Rst.Rows(srno).Item("opbal"))
						TotBal = TotBal + IIf(IsDBNull(Rst.Rows(srno).Item("Balance")), 0, Rst.Rows(srno).Item("Balance"))
						If Not StringToRs(rs, PrintStr) Then
							Exit Function
						End If
nextSr:
					Next srno
					' Builds the rule as 10 spaces and 105 dashes (115 characters). StringToRs
					' therefore splits it 99/16 like the data lines.
					If Not StringToRs(rs, Space(10) & Replace(Space(105), " ", "-")) Then
						Exit Function
					End If
					' The total line uses the same widths as each data row, so its figures fall
					' under the matching columns.
					If Not StringToRs(rs, Space(10) & setStrLen("Total", 10) & setStrVal(TotOpAc, 10, 0) & setStrVal(TotNewAc, 18, 0) & setStrVal(TotCloseAc, 16, 0) & setStrVal(TotBalance, 17, 0) & setStrVal(VB6.Format(TotOpBal, "0.00"), 17, 0) & setStrVal(VB6.Format(TotBal, "0.00"), 22, 0)) Then
						Exit Function
					End If
					If Not StringToRs(rs, Space(10) & Replace(Space(105), " ", "-")) Then
						Exit Function
					End If
				Catch exList As Exception
					
				End Try
			End If
			
			PrintAcSummaryList = True
		Catch ex As Exception
			
			Throw basGen.LANVOVEXError(ex, "PrintAcSummaryList", "ClsReport3", True)
			
		End Try
		
	End Function
	
	''' <summary>
	''' Writes cheque-book stock lines grouped under currency headers, one line per page size. Each
	''' line holds the stock count from the query, the books received and issued on stDate, and a
	''' computed balance.
	''' </summary>
	Private Function ChequeStock(ByVal rs As DataTable, ByVal stDate As Object, ByVal Enddate As Object, Optional ByVal BrCode As Integer = 0) As Boolean
		Dim Rst As DataTable
		Dim BranchQry As String
		Dim Strsql As String
		Dim Bal As Long
		Dim PrintStr As String = ""
		Dim CurrCode As String
		
		
		ChequeStock = False
		
		Dim FC As Integer
		
		Try
			
			If BrCode <> 0 Then
				BranchQry = " and branchcode  =" & BrCode
			Else
				BranchQry = ""
			End If
			
			If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
				' Oracle form, which compares currency codes in upper case. For every stock row,
				' three correlated counts are taken over rows with the same branch, page count and
				' currency: bal, plus received and issued, each limited to that exact date.
				Strsql = " select a.currencycode, a.pages," & _
						 " (select count(*) from chequebookstocktrnbr where branchcode =a.branchcode and pages = a.pages" & _
						 " and UPPER(currencycode)=UPPER(a.currencycode)  and (recby is not null or recby <>0 or recdate >'" & GetDateStringForSQL(CDate(stDate), False) & "')" & _
						 "and (issueby is null or issueby =0 or issuedate >'" & GetDateStringForSQL(CDate(stDate), False) & "')) as bal," & _
						 " (select count(*) from chequebookstocktrnbr where branchcode =a.branchcode and pages =a.pages and UPPER(currencycode)=UPPER(a.currencycode)" & _
						 "  and (recby is not null or recby <>0) and recdate = '" & GetDateStringForSQL(CDate(stDate), False) & "') as received, " & _
						 " (select count(*) from chequebookstocktrnbr where branchcode =a.branchcode and pages =a.pages and UPPER(currencycode)=UPPER(a.currencycode)" & _
						 "  and (issueby is not null or issueby <>0) and issuedate = '" & GetDateStringForSQL(CDate(stDate), False) & "') as issued " & _
						 " from chequebookstocktrnbr a "
			Else
				' Non-Oracle form with the same three counts. It formats the date with
				' SQLDATEFORMAT, and it compares currency codes as stored, without upper-casing.
				Strsql = "select a.currencycode, a.pages," & _
						 " (select count(*) from chequebookstocktrnbr where branchcode =a.branchcode and pages =a.pages and currencycode=a.currencycode   " & _
						 " and (recby is not null or recby <>0 or recdate >'" & CDate(stDate).ToString(SQLDATEFORMAT(False)) & "')" & _
						 "and (issueby is null or issueby =0 or issuedate >'" & CDate(stDate).ToString(SQLDATEFORMAT(False)) & "')) as bal," & _
						 " (select count(*) from chequebookstocktrnbr where branchcode =a.branchcode and pages =a.pages and currencycode=a.currencycode  " & _
						 " and (recby is not null or recby <>0) and recdate = '" & CDate(stDate).ToString(SQLDATEFORMAT(False)) & "') as received, " & _
						 " (select count(*) from chequebookstocktrnbr where branchcode =a.branchcode and pages =a.pages and currencycode=a.currencycode " & _
						 " and (issueby is not null or issueby <>0) and issuedate = '" & CDate(stDate).ToString(SQLDATEFORMAT(False)) & "') as issued " & _
						 " from chequebookstocktrnbr a "
			End If
				
				' The branch filter and the GROUP BY that collapses duplicate
				' branch/currency/pages rows are added for both databases.
				If BrCode > 0 Then
					Strsql = Strsql & " where a.branchcode =" & BrCode
				End If
				
				
				' Ordering is by pages only, so rows of one currency need not be adjacent. A
				' currency header is then printed again each time the currency changes back.
				Strsql = Strsql & " group by a.currencycode,a.pages,a.branchcode " & _
						 " order by a.pages"
			
			AddToLog("ChequeStock", Strsql)
			
			Rst = OpenDataTable(Strsql, "", True)
			
			PrintStr = ""
			CurrCode = ""
			
			If Rst.Rows.Count > 0 Then
				For FC = 0 To Rst.Rows.Count - 1
					
					' Rows with 0 pages and nothing received are skipped without printing.
					If Rst.Rows(FC).Item("Pages") = 0 And Rst.Rows(FC).Item("Received") = 0 Then
					Else
						' Balance is the query's bal plus received minus issued, with DBNull taken
						' as 0. For example, bal 40, received 10 and issued 3 give 47.
						Bal = IIf(IsDBNull(Rst.Rows(FC).Item("bal")), 0, Rst.Rows(FC).Item("bal")) + IIf(IsDBNull(Rst.Rows(FC).Item("Received")), 0, Rst.Rows(FC).Item("Received")) - IIf(IsDBNull(Rst.Rows(FC).Item("Issued")), 0, Rst.Rows(FC).Item("Issued"))
						' Rows with a null currency code print nothing, and they leave CurrCode as
						' it was.
						If Not IsDBNull(Rst.Rows(FC).Item("currencycode")) Then
							
							' A header line is added only when the currency differs from the
							' previous printed row. The first row always gets one because CurrCode
							' starts empty.
							If CurrCode <> Rst.Rows(FC).Item("currencycode") Then
								PrintStr = Space(3) & " Currency:" & setStrVal(Rst.Rows(FC).Item("currencycode"), 5, 0)
								If Not StringToRs(rs, PrintStr) Then
									Exit Function
								End If
							End If
							
							CurrCode = Rst.Rows(FC).Item("currencycode")
							
							' The line is 5 + 8 + 5 + 4 × 20 = 98 characters if each part fills
							' its width, so it stays in Descr. The printed bal column is the raw
							' query value, and the computed Bal is last.
							PrintStr = Space(5) & " Pages -" & setStrVal(Rst.Rows(FC).Item("Pages"), 5, 0) & setStrVal(Rst.Rows(FC).Item("bal"), 20, 0) & setStrVal(Rst.Rows(FC).Item("Received"), 20, 0) & setStrVal(Rst.Rows(FC).Item("Issued"), 20, 0) & setStrVal(Bal, 20, 0)
							
							If Not StringToRs(rs, PrintStr) Then
								Exit Function
							End If
						End If
					End If
					
				Next 
			End If
			
			ChequeStock = True
			
		Catch ex As Exception
			
			Throw basGen.LANVOVEXError(ex, "ChequeStock", "ClsReport3", True)
			
		End Try
		
	End Function
End Class
