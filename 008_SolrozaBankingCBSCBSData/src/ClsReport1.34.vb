' Builds two Crystal Reports registers: an unpaid demand-draft register (which also serves as a
' bank advice register) and a QIS register. Each method loads a report template through
' clsCallReport.GetReport and assembles one SQL string from its parameters. It reads the rows with
' OpenDataTable, binds them to the report's first table, and then fills header and footer text
' objects. GetDDUnPaidRegister picks daily or monthly transaction tables by date, and for some
' options it copies monthly rows into a temp table that its Finally block drops on SQL Server.
' When a report is returned, the ByRef flag says whether any rows came back, and errors are
' wrapped by LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class ClsReport1
	Inherits clsCommon
	
	
	''' <summary>
	''' mintOption selects the register: 1 lists drafts between own branches (joined to
	''' branchmaster), 2 lists drafts involving constituent banks, and 3 is the bank advice register
	''' built on the DraftPendingEntryRegister template. mintRegType chooses which branch column is
	''' filtered and shown as BrCode. showPendingEntry matters only for option 3: 1 returns pending
	''' entries alone, and 2 appends them to the transaction rows. Returns Nothing when the template
	''' cannot be loaded, and blnData is then left unchanged.
	''' </summary>
	Public Function GetDDUnPaidRegister( ByRef blnData As Boolean, ByVal mintOption As Short, ByVal mintRegType As Short, ByVal mdblAcNo As Double, ByVal mvarStartTrnDate As Date, ByVal mvarEndTrnDate As Date, ByVal mlngStartBrCode As Integer, ByVal mlngEndBrCode As Integer, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, ByVal AccountCodeList As String, Optional ByVal mlngStartDDNo As Integer = 0, Optional ByVal mlngEndDDNo As Integer = 0, Optional ByVal mcurStartDDAmt As Decimal = 0, Optional ByVal mcurEndDDAmt As Decimal = 0, Optional ByVal showPendingEntry As Short = 0, Optional ByVal pPaymentDate As Object = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument
		Dim ConData As String = ""
		Dim ConData1 As String = ""
		Dim ConData3 As String
		Dim StrSql As String
		Dim StrSql1 As String
		Dim rsClosing As DataTable
		Dim StrSortOrder As String
		Dim TblName As String
		Dim rsReport As clsCallReport
		Dim TblName1 As String
		
		StrSortOrder = ""
		rsReport = New clsCallReport
		rsClosing = New DataTable
		TblName = ""
		ConData3 = ""
		TblName1 = ""
		
		Try
			' The report id is chosen inline, so option 3 gets a different template from options 1
			' and 2.
			If rsReport.GetReport(IIf(mintOption = 3, ReportId.DraftPendingEntryRegister, ReportId.DDUnPaidRegister), RptFileTypeEnum.rptNew, True) Then
				
				' Only the start date decides the source table. A range starting on the working
				' date reads dailytransactions, and anything earlier reads monthlytransactions.
				' Today's rows are added later by a union when the range ends on the working date.
				If mvarStartTrnDate = mWorkingDate Then
					TblName = "dailytransactions"
				Else
					TblName = "monthlytransactions"
				End If
				
				If mintOption = 1 Then
					TblName1 = ",branchmaster br "
					ConData3 = "select a.auto,f.instrumentalpha as instrumentalpha,f.instrumentnumber as instrumentnumber,f.trndate as InstDate,a.chequedate,a.chequenumber,  a.Amount , f.Favouring, a.acno,br.name as brname "
					If mintRegType = 1 Then
						ConData3 = ConData3 & ", f.rembranchcode as BrCode "
						' For example, with user branch 5 (not head office) and range 1 to 10,
						' this lists drafts issued by branch 5 that are payable at branches 1
						' through 10. Head office sees every issuing branch.
						ConData = " and f.rembranchcode between " & mlngStartBrCode & " and " & mlngEndBrCode
						If mBranchCode <> HOBRANCHCODE Then
							ConData = ConData & " and f.branchcode =" & mBranchCode
						End If
						ConData = ConData & " and f.rembranchcode  = br.code "
						' SQL Server sorts on the output alias BrCode, which stays valid when a
						' union follows. Other databases sort on the underlying column.
						If DBType = DataBaseTypeEnum.SQLServer Then
							StrSortOrder = " order by brCode,instrumentalpha,instrumentnumber,instdate"
						Else
							StrSortOrder = " order by f.rembranchcode,instrumentalpha,instrumentnumber,instdate"
						End If
					ElseIf mintRegType = 2 Then 
						' Mirror of type 1 with the columns swapped: the range applies to the
						' issuing branch, and a non-head-office user sees only drafts payable at
						' their own branch.
						ConData3 = ConData3 & ", f.branchcode as BrCode "
						ConData = " and f.branchcode between " & mlngStartBrCode & " and " & mlngEndBrCode
						If mBranchCode <> HOBRANCHCODE Then
							ConData = ConData & " and f.rembranchcode =" & mBranchCode
						End If
						ConData = ConData & " and f.branchcode  = br.code "
						If DBType = DataBaseTypeEnum.SQLServer Then
							StrSortOrder = " order by BrCode,instrumentalpha,instrumentnumber,instdate"
						Else
							StrSortOrder = " order by f.branchcode,instrumentalpha,instrumentnumber,instdate"
						End If
					ElseIf mintRegType = 3 Then 
						' Type 3 filters only on the remitting branch range, with no restriction
						' to the user's branch.
						ConData3 = ConData3 & ", f.rembranchcode as BrCode "
						ConData = " and f.rembranchcode between " & mlngStartBrCode & " and " & mlngEndBrCode
						If DBType = DataBaseTypeEnum.SQLServer Then
							StrSortOrder = " order by BrCode,instrumentalpha,instrumentnumber,instdate"
						Else
							StrSortOrder = " order by f.rembranchcode,instrumentalpha,instrumentnumber,instdate"
						End If
					End If
					
				ElseIf mintOption = 2 Then 
					TblName1 = ",constituentbank br,constituentbranch cbr "
					If mvarStartTrnDate <> mWorkingDate Then
						' The "#" prefix gives a session temp table whose name carries a
						' clock-based suffix. Any existing copy is dropped first. Reassigning
						' TblName makes the main query below read from this table instead of
						' monthlytransactions.
						TblName = "#tmpMonth" & Date.Now().ToString("HHMMss")
						DropTableExist(TblName, True)
						
						' The 1=2 condition copies the daily table's column layout without copying
						' any rows.
						StrSql = "select auto,branchcode,acno,trndate,status,type,authorised,chequenumber,amount,chequedate,vouchertype into " & TblName & " from dailytransactions where 1=2"
						ExecuteQuery(StrSql, False, 180)
						' Pre-filters the monthly rows by date range, account list, status 0 (null
						' counts as 0), authorised, and amount between 1 and 99999999999.
						' Non-head-office users are also limited to their own branch.
						StrSql = " insert into " & TblName & " select auto,branchcode,acno,trndate,status,type,authorised,chequenumber,amount,chequedate,vouchertype " & " from monthlytransactions " & " where trndate between '" & GetDateStringForSQL(mvarStartTrnDate, False) & "' and '" & GetDateStringForSQL(mvarEndTrnDate, False) & "' " & " and acno in (" & AccountCodeList & " ) and " & GetIsNullForSQL() & "(status,0) =0  " & " and authorised =1 " & " and amount between 1.00 and 99999999999.00 "
						If mBranchCode <> HOBRANCHCODE Then
							StrSql = StrSql & " And  branchcode = " & mBranchCode
						End If
						ExecuteQuery(StrSql, False, 180)
					End If
					' The branch name column combines the constituent bank and branch names as
					' "bank-branch", and BrCode holds the constituent bank code.
					ConData3 = "select a.auto,f.instrumentalpha as instrumentalpha,f.instrumentnumber as instrumentnumber,f.trndate as InstDate, a.chequedate,a.chequenumber,  a.Amount , f.Favouring, a.acno,br.name  + '-' +  cbr.name   as brname ,f.remconstituentbankcode as BrCode  "
					
					If mintRegType = 1 Then
						' Both register types add the same condition. Any other type leaves
						' ConData empty before the join conditions are appended.
						ConData = " and f.isforconstituentbank is not null"
					ElseIf mintRegType = 2 Then 
						ConData = " and f.isforconstituentbank is not null"
					End If
					
					ConData = ConData & " and f.remconstituentbankcode = br.bankcode "
					If mBranchCode <> HOBRANCHCODE Then
						ConData = ConData & " and f.branchcode =" & mBranchCode
					End If
					ConData = ConData & " and f.remconstituentbankcode = cbr.cbcode and " & " f.remconstituentbranchcode = cbr.cbrcode "
					StrSortOrder = " order by f.remconstituentbankcode,instrumentalpha,instrumentnumber,instdate"
					
					' This sort choice overrides the assignment just above it.
					If DBType = DataBaseTypeEnum.SQLServer Then
						StrSortOrder = " order by BrCode,instrumentalpha,instrumentnumber,instdate"
					Else
						StrSortOrder = " order by f.remconstituentbankcode,instrumentalpha,instrumentnumber,instdate"
					End If
					
				ElseIf mintOption = 3 Then 
					' Pending-only mode returns draftissueentry rows that have no payment date and
					' jumps straight to QuitHere. It skips the DD number, amount and date filters
					' and the sort order built later, and uses its own ORDER BY. crdr 1 maps to 3
					' and any other value maps to 6, while entryFrom 1 marks these rows against 2
					' for transaction rows.
					If showPendingEntry = 1 Then
						ConData1 = " select a.auto,'' instrumentalpha,0 instrumentnumber,a.trndate,null chequedate, "
						ConData1 = ConData1 & " 0 chequenumber,  a.Amount ,a.particulars as Favouring, a.acno,'' as Acname,(case crdr when 1 then 3 else 6 end) crdr, '" & "Pending Entry" & "' as Particulars,1 entryFrom  "
						ConData1 = ConData1 & " from draftissueentry a where paymentdate is null "
						ConData1 = ConData1 & " order by trndate,auto "
						GoTo QuitHere
					End If
					' Same temp-table copy as option 2, but it also carries crdr and particulars,
					' which the option 3 select needs. The second ExecuteQuery argument differs by
					' database type.
					If mvarStartTrnDate <> mWorkingDate Then
						TblName = "#tmpMonth" & Date.Now().ToString("HHMMss")
						DropTableExist(TblName, True)
						
						StrSql1 = "select auto,branchcode,acno,trndate,status,type,authorised,chequenumber,amount,chequedate,vouchertype,crdr,particulars into " & TblName & " from dailytransactions where 1=2"
						Select Case DBType
							Case DataBaseTypeEnum.SQLServer
								ExecuteQuery(StrSql1, True, 180)
							Case DataBaseTypeEnum.Oracle
								ExecuteQuery(StrSql1, False, 180)
						End Select
						StrSql1 = " insert into " & TblName & " select auto,branchcode,acno,trndate,status,type,authorised,chequenumber,amount,chequedate,vouchertype,crdr,particulars " & " from monthlytransactions " & " where trndate between '" & GetDateStringForSQL(mvarStartTrnDate, False) & "' and '" & GetDateStringForSQL(mvarEndTrnDate, False) & "' " & " and acno in (" & AccountCodeList & " ) and " & GetIsNullForSQL() & "(status,0) =0  " & " and authorised =1 " & " and amount between 1.00 and 99999999999.00 "
						If mBranchCode <> HOBRANCHCODE Then
							StrSql1 = StrSql1 & " and branchcode =" & mBranchCode
						End If
						Select Case DBType
							Case DataBaseTypeEnum.SQLServer
								ExecuteQuery(StrSql1, True, 180)
							Case DataBaseTypeEnum.Oracle
								ExecuteQuery(StrSql1, False, 180)
						End Select
					End If
					' Option 3 shows the account name from accounts and the transaction's own crdr
					' and particulars, ordered by date and auto number.
					ConData3 = "select a.auto,f.instrumentalpha,f.instrumentnumber,f.trndate, a.chequedate,a.chequenumber,  a.Amount , f.Favouring, a.acno,d.name as Acname,a.crdr,a.particulars,2 entryFrom "
					StrSortOrder = " order by trndate,auto"
				End If
				
				
				' The DD number range applies only to options 1 and 2, and it is added when either
				' bound is positive. For example, start 0 and end 500 gives "between 0 and 500".
				If mintOption <> 3 And (mlngStartDDNo > 0 Or mlngEndDDNo > 0) Then
					ConData = ConData & " and F.INSTRUMENTNUMBER between " & mlngStartDDNo & " and " & mlngEndDDNo
				End If
				
				' The amount range applies to every option under the same either-bound rule.
				' Example: 0 to 5000 keeps drafts up to 5000.
				If mcurStartDDAmt > 0 Or mcurEndDDAmt > 0 Then
					ConData = ConData & " and a.amount between " & mcurStartDDAmt & " and " & mcurEndDDAmt
				End If
				
				' Joins each transaction to its account and its remittance detail on branch, date,
				' auto number and account, then applies the date, account-list, status and
				' authorised filters. A draft counts as unpaid when instrumentstatus is not 1 or
				' 2, or when it is but the payment date falls after pPaymentDate (the end date if
				' pPaymentDate is omitted). One opening parenthesis is left open here on purpose
				' and closed below.
				ConData1 = ConData3 & " from " & TblName & " a,accounts d,trnremitdetails f " & TblName1 & " Where a.acno = d.acno And a.BranchCode = f.BranchCode" & " And a.TrnDate = f.TrnDate" & " And a.Auto = f.Auto " & " and a.acno = f.acno and a.trndate between '" & GetDateStringForSQL(mvarStartTrnDate, False) & "' and '" & GetDateStringForSQL(mvarEndTrnDate, False) & "' " & " and a.acno in (" & AccountCodeList & " ) and " & GetIsNullForSQL() & "(a.status,0) =0 and a.authorised =1 " & " and ( (" & GetIsNullForSQL() & "(f.instrumentstatus,0) not in (1,2)  or " & "(f.instrumentstatus in (1,2) and f.paymentdate >'" & IIf(IsNothing(pPaymentDate), GetDateStringForSQL(mvarEndTrnDate, False), GetDateStringForSQL(pPaymentDate, False)) & "')) "
				
				
				If mintOption <> 2 And mintOption <> 3 Then
					' Option 1 only: also drops drafts that have a ddpaid row paid on or before
					' the end date. Constituent-bank drafts match on issuing branch and account,
					' other drafts match on remitting branch, and both also match on instrument
					' number and alpha code.
					ConData1 = ConData1 & " and (select count(*) from ddpaid g where ((f.IsForConstituentBank = 1 and f.branchcode = g.branchCode and f.acno = g.acno) OR (" & GetIsNullForSQL() & "(f.IsForConstituentBank,0)=0 " & " and f.RemBranchCode = g.BranchCode)) " & " and f.instrumentnumber = g.instrumentnumber " & " and f.instrumentalpha = g.alphacode " & "and paiddate <= '" & GetDateStringForSQL(mvarEndTrnDate, False) & "') <=0 "
				End If
				
				If mintOption = 3 Then
					' The leading ")" closes the group opened in the main select, so the ddpaid
					' test stays inside it. Option 3 takes any voucher type, while options 1 and 2
					' require voucher type 2.
					ConData1 = ConData1 & ")" & " and f.subtrcode ='DD' " & ConData
				Else
					ConData1 = ConData1 & ")" & " and f.subtrcode ='DD' and a.vouchertype =" & 2 & ConData
				End If
				
				' When the range starts before the working date and ends on it, the monthly or
				' temp source lacks today's rows. The same select is therefore repeated against
				' dailytransactions with identical filters and joined with union all.
				If mvarStartTrnDate <> mWorkingDate And mvarEndTrnDate = mWorkingDate Then
					ConData1 = ConData1 & " union all "
					ConData1 = ConData1 & ConData3 & " from dailytransactions a,accounts d,trnremitdetails f " & TblName1 & " Where a.acno = d.acno And a.BranchCode = f.BranchCode" & " And a.TrnDate = f.TrnDate" & " And a.Auto = f.Auto " & " and a.acno = f.acno and a.trndate between '" & GetDateStringForSQL(mvarStartTrnDate, False) & "' and '" & GetDateStringForSQL(mvarEndTrnDate, False) & "' " & " and a.acno in (" & AccountCodeList & ") and " & GetIsNullForSQL() & "(a.status,0) =0 and a.authorised =1 " & " and ( (" & GetIsNullForSQL() & "(f.instrumentstatus,0) not in (1,2)  or " & "(f.instrumentstatus in (1,2) and f.paymentdate >'" & IIf(IsNothing(pPaymentDate), GetDateStringForSQL(mvarEndTrnDate, False), GetDateStringForSQL(pPaymentDate, False)) & "')) "
					
					If mintOption <> 2 And mintOption <> 3 Then
						ConData1 = ConData1 & " and (select count(*) from ddpaid g " & "where ((f.IsForConstituentBank = 1 and f.branchcode = g.branchCode and f.acno = g.acno) OR (" & GetIsNullForSQL() & "(f.IsForConstituentBank,0)=0 " & " and f.RemBranchCode = g.BranchCode)) " & " and f.instrumentnumber = g.instrumentnumber " & " and f.instrumentalpha = g.alphacode " & "and paiddate <= '" & GetDateStringForSQL(mvarEndTrnDate, False) & "') <=0 "
					End If
					
					If mintOption = 3 Then
						ConData1 = ConData1 & ")" & " and f.subtrcode ='DD' " & ConData
					Else
						ConData1 = ConData1 & ")" & " and f.subtrcode ='DD' and a.vouchertype = " & 2 & ConData
					End If
					
				End If
				
				' Mode 2 appends pending draftissueentry rows, shaped like the mode 1 query, to
				' the transaction rows.
				If mintOption = 3 And showPendingEntry = 2 Then
					ConData1 = ConData1 & " union all " & "select a.auto,'' instrumentalpha,0 instrumentnumber,a.trndate,null chequedate, "
					ConData1 = ConData1 & " 0 chequenumber,  a.Amount ,a.particulars as Favouring, a.acno,'' as Acname,(case crdr when 1 then 3 else 6 end) crdr, '" & "Pending Entry" & "' as Particulars,1 entryFrom " & " from draftissueentry a where paymentdate is null "
				End If
				
				' Appended last so that a single ORDER BY sorts the whole union.
				ConData1 = ConData1 & StrSortOrder
				
' Reached both normally and by the GoTo from pending-only mode, so the query is logged and run the
' same way in both cases.
QuitHere: '
				AddToLog("GetDDUnPaidRegister", ConData1)
				rsClosing = OpenDataTable(ConData1, "", True)
				
				' The report's first table takes its data directly from the DataTable, so the
				' select's column names must match the template's fields.
				rsReport.m_Report.Database.Tables(0).SetDataSource(rsClosing)
				
				' Failures while setting text objects are swallowed, so a template lacking any of
				' these objects still returns a report with its data bound.
				Try
					
					If mintOption = 1 Then
						If mintRegType = 1 Then
							
							CType(rsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Draft Unpaid Register for the period of " & mvarStartTrnDate.ToString("dd/MM/yyyy") & " To " & mvarEndTrnDate.ToString("dd/MM/yyyy") & " Issued by us on own Branch , Taken As On " & mWorkingDate.ToString("dd/MM/yyyy")
							
						ElseIf mintRegType = 2 Then 
							
							CType(rsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Draft Unpaid Register for the period of " & mvarStartTrnDate.ToString("dd/MM/yyyy") & " To " & mvarEndTrnDate.ToString("dd/MM/yyyy") & " Drawn on us by own Branch , Taken As On " & mWorkingDate.ToString("dd/MM/yyyy")
						ElseIf mintRegType = 3 Then 
							
							CType(rsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Draft Unpaid Register for the period of " & mvarStartTrnDate.ToString("dd/MM/yyyy") & " To " & mvarEndTrnDate.ToString("dd/MM/yyyy") & " Drawn on own Branch , Taken As On " & mWorkingDate.ToString("dd/MM/yyyy")
						End If
						
						' The two column headings read as branch labels for option 1 and as bank
						' labels for option 2, which matches what brname and BrCode hold.
						CType(rsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("text5"), TextObject).Text = "Br Code "
						CType(rsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("Text12"), TextObject).Text = "Branch Name "
					ElseIf mintOption = 2 Then 
						If mintRegType = 1 Then
							
							CType(rsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Draft Unpaid Register for the period of " & mvarStartTrnDate.ToString("dd/MM/yyyy") & " To " & mvarEndTrnDate.ToString("dd/MM/yyyy") & " Issued by us on other Bank , Taken As On " & mWorkingDate.ToString("dd/MM/yyyy")
							
							
						ElseIf mintRegType = 2 Then 
							
							CType(rsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Draft Unpaid Register for the period of " & mvarStartTrnDate.ToString("dd/MM/yyyy") & " To " & mvarEndTrnDate.ToString("dd/MM/yyyy") & " Drawn on our Bank by other Bank , Taken As On " & mWorkingDate.ToString("dd/MM/yyyy")
							
						End If
						
						CType(rsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("text5"), TextObject).Text = "Bk Code "
						CType(rsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("Text12"), TextObject).Text = "Bank Name "
					ElseIf mintOption = 3 Then 
						CType(rsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Bank Advice Register for the period of " & mvarStartTrnDate.ToString("dd/MM/yyyy") & " To " & mvarEndTrnDate.ToString("dd/MM/yyyy") & ", Taken As On " & mWorkingDate.ToString("dd/MM/yyyy")
					End If
					
					CType(rsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
					' The footer uses the current clock for both date and time, not the working
					' date.
					CType(rsReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSystemDate"), TextObject).Text = "System Date : " & VB.Now.ToString("dd/MM/yyyy") & "  " & TimeOfDay().ToString("HH:mm")
					CType(rsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "User ID     : " & UserId & " / " & TerminalId
					
				Catch ex As Exception
					
				End Try
				
				' True when at least one row was read. The report is returned even when it is
				' empty.
				blnData = rsClosing.Rows.Count > 0
				Return rsReport.m_Report
			Else
				Return Nothing
			End If
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetDDUnPaidRegister", g_modName, True)
		Finally
			' Runs on success and on failure. On SQL Server it calls DropTableExist with whatever
			' TblName holds at this point, and on Oracle it closes the connection instead.
			Select Case DBType
				Case DataBaseTypeEnum.SQLServer
					DropTableExist(TblName, True)
				Case DataBaseTypeEnum.Oracle
					cnClose()
			End Select
		End Try
	End Function
	
	''' <summary>
	''' Lists QIS transactions with customer number and name, account type code and currency for the
	''' given date range. Returns Nothing with blndata False when no rows are found or when the
	''' template fails to load.
	''' </summary>
	Public Function getQISRegister( ByRef blndata As Boolean, ByVal mvarStartDate As Date, ByVal mvarEndDate As Date, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mlngStartBranchCode As Integer = 0, Optional ByVal mlngEndBranchCode As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
		Dim rsrep As New clsCallReport
		Dim rsData As DataTable
		Dim StrSql As String
		rsData = New DataTable
		Try
			
			' The account type join matches both code and currency, which pairs each account with
			' its own account type row.
			StrSql = "select c.code as customerNo,c.name,a.qismth,a.qisyr,a.branchcode,a.trndate,a.acno," & " a.qisrecddate , a.DueDate, a.Remarks, a.actiontaken,at.AlphaCode,at.CurrencyCode " & " from qistransaction a, accounts b, customer c,AccountType at " & " Where at.code= b.actype and at.CurrencyCode=b.CurrencyCOde and a.acno = b.acno And b.CustomerNumber = c.Code " & " and a.trndate between '" & GetDateStringForSQL(mvarStartDate, False) & "' and '" & GetDateStringForSQL(mvarEndDate, False) & "'"
			' A branch user sees only their own branch, for example branch 12 gives "branchcode =
			' 12". Head office uses the given range, which defaults to 0 to 0.
			If mBranchCode <> HOBRANCHCODE Then
				
				StrSql = StrSql & " and a.branchcode =" & mBranchCode
			Else
				
				StrSql = StrSql & " and a.branchcode between " & mlngStartBranchCode & " and " & mlngEndBranchCode
			End If
			
			StrSql = StrSql & " order by at.AlphaCode,c.code,a.acno,a.qisyr,a.qismth "
			
			AddToLog("getQISRegister", StrSql)
			rsData = OpenDataTable(StrSql, "", True)
			' Exiting here returns Nothing before any template is loaded.
			If rsData.Rows.Count <= 0 Then
				blndata = False
				Exit Function
			End If
			
			If rsrep.GetReport(ReportId.QISRegister, RptFileTypeEnum.rptNew, True) = True Then
				With rsrep.m_Report
					.Database.Tables(0).SetDataSource(rsData)
					
					Try
						CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
						CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "QIS Register For Date Between " & mvarStartDate.ToString("dd/MM/yyyy") & " And " & mvarEndDate.ToString("dd/MM/yyyy")
						' The footer date is the working date and the time is taken from the
						' current clock.
						CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSystemDate"), TextObject).Text = "System Date " & mWorkingDate.ToString("dd/MM/yyyy") & " Time " & VB.Now.ToString("HH:mm")
						CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "User Id " & userid & " / " & terminalid
						
					Catch ex As Exception
						
					End Try
					
				End With
				' Set only after the data is bound. Failures on the text objects above do not
				' change it.
				blndata = True
			Else
				blndata = False
				Exit Function
			End If
			Return rsrep.m_Report
		Catch ex As Exception
			Throw LANVOVEXError(ex, "getQISRegister", g_modName, True)
		End Try
	End Function
End Class
