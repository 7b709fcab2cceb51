' Builds two Crystal Reports documents, a stock register and a bills/cheque report, from filter
' arguments chosen by the caller. Each method puts together one SQL string from its filters, logs
' it with AddToLog and loads it through OpenDataTable. It then asks clsCallReport.GetReport for a
' numbered template, binds the table, and fills the header and footer text objects. The report
' goes back as the return value, with blndata passed by reference as a flag. Failures in the outer
' Try are passed to LANVOVEXError and the result is thrown.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class ClsReport1
	Inherits clsCommon
	
	''' <summary>
	''' blndata is set True only after the template loads. If GetReport fails, Nothing is returned
	''' and blndata keeps whatever value the caller passed in. Unlike GetBillsReport, an empty
	''' result still yields a report and blndata True. The optional security codes both default to
	''' 0, so BETWEEN 0 AND 0 keeps only rows whose SecurityCode is 0.
	''' </summary>
	Public Function getStockRegister(ByRef blndata As Boolean, ByVal mStartDate As Date, ByVal mEndDate As Date, ByVal mStartCustNo As Double, ByVal mEndCustNo As Double, ByVal mWorkingDate As Date, ByVal AcOrCustType As Double, ByVal TypeOnlyPencing As Double, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mStSecurityCode As Integer = 0, Optional ByVal mEndSecurityCode As Integer = 0, Optional ByVal mWithCloseLimit As Short = 0, Optional ByVal mWithCloseAc As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
		
		Dim strSql, strBank, strRepHeader As String
		Dim strBankHeader, strUserText As String
		Dim objCallRep As clsCallReport
		Dim RptData As DataTable
		Dim widcn As String = ""
		
		
		objCallRep = New clsCallReport
		
		RptData = New DataTable
		strBank = String.Empty
		
		Try
			
			
			' The header title shows the date range as dd/MM/yyyy. That same range filters
			' ST.DueDate further down.
			strRepHeader = "STOCK REGISTER (Full Detail) from " & mStartDate.ToString("dd/MM/yyyy") & " To " & mEndDate.ToString("dd/MM/yyyy")
			
			' The head-office branch code adds no branch filter, so it sees stock rows from every
			' branch. Any other branch sees only its own rows.
			If mBranchCode <> HOBRANCHCODE Then widcn = " AND ST.branchcode = " & mBranchCode
			
			' The security-code range is added in every case, whatever the other flags are. widcn
			' collects the WHERE fragments that are appended after the fixed join conditions.
			widcn = widcn & " AND ST.SecurityCode BETWEEN " & mStSecurityCode & " AND " & mEndSecurityCode
			' strBank holds the status filters. With mWithCloseLimit = 1, limits whose status is 9
			' stay in. Any other value drops them. A null status counts as 0 and so is kept.
			If mWithCloseLimit = 1 Then
				strBank = " "
			Else
				strBank = "and " & GetIsNullForSQL() & "(l.status,0) <> 9"
			End If
			
			' With mWithCloseAc = 0, accounts whose status is 9 are dropped. Any other value keeps
			' them.
			If mWithCloseAc = 0 Then
				strBank = strBank & "and " & GetIsNullForSQL() & "(a.status,0) <> 9"
			End If
			
			
			' The same mStartCustNo/mEndCustNo pair serves two purposes. With AcOrCustType = 0 it
			' is a customer-number range. With any other value it is an account-number range on
			' ST.AcNo.
			If AcOrCustType = 0 Then
				
				widcn = widcn & " AND ST.DueDate between '" & GetDateStringForSQL(mStartDate) & "' and '" & GetDateStringForSQL(mEndDate) & "'"
				widcn = widcn & " AND ST.CustNo BETWEEN " & mStartCustNo & " AND " & mEndCustNo
				' With TypeOnlyPencing = 0, all stock rows are selected. Any other value keeps
				' only rows whose TrnDate is null. Every query joins stock, account, account type
				' and limit rows on account and limit number. It keeps only limits whose TodAtInt
				' is null or 0, and sorts by type alpha code, customer, year, month and account.
				If TypeOnlyPencing = 0 Then
					strSql = "SELECT ST.AcNo,ST.SecurityCode,ST.StockMth,ST.StockYr,ST.CustNo,st.TrnDate,St.limitno," & GetIsNullForSQL() & "(st.BookDebts,0) as BookDebtors," & GetIsNullForSQL() & "(st.creditors,0) as BookCreditors, " & " ST.DueDate,ST.StockValue,ST.StockDate,ST.DPEffectiveDate,ST.Remarks,ST.Margin, " & " ST.DrawingPower,A.Name as PartyName,at.code,at.alphacode,at.currencyCode,ST.BdMArgin   " & " FROM StockTransaction ST,Accounts A,accounttype at ,LimitAccount L  " & " WHERE at.CurrencyCode = a.CurrencyCOde and ST.AcNo = A.AcNo and at.code=A.actype  " & " and st.acno = l.acno and a.acno = l.acno and st.limitno = l.limitnumber  " & strBank & " and " & GetIsNullForSQL() & "(l.TodAtInt,0) = 0 " & widcn & " ORDER BY at.AlphaCode,ST.Custno,ST.StockYr,ST.StockMth,ST.Acno"
				Else
					strSql = "SELECT ST.AcNo,ST.SecurityCode,ST.StockMth,ST.StockYr,ST.CustNo,st.TrnDate,St.limitno," & GetIsNullForSQL() & "(st.BookDebts,0) as BookDebtors," & GetIsNullForSQL() & "(st.creditors,0) as BookCreditors, " & " ST.DueDate,ST.StockValue,ST.StockDate,ST.DPEffectiveDate,ST.Remarks,ST.Margin, " & " ST.DrawingPower,A.Name as PartyName,at.code,at.alphacode,at.currencyCode,ST.BdMArgin   " & " FROM StockTransaction ST,Accounts A,accounttype at ,LimitAccount L  " & " WHERE at.CurrencyCode = a.CurrencyCOde and ST.AcNo = A.AcNo and at.code=A.actype  " & " and st.acno = l.acno and a.acno = l.acno and st.limitno = l.limitnumber  " & strBank & " and ST.Trndate is null and " & GetIsNullForSQL() & "(l.TodAtInt,0) = 0 " & widcn & " ORDER BY at.AlphaCode,ST.Custno,ST.StockYr,ST.StockMth,ST.Acno"
				End If
				
			Else
				
				widcn = widcn & " AND ST.DueDate between '" & GetDateStringForSQL(mStartDate) & "' and '" & GetDateStringForSQL(mEndDate) & "'"
				widcn = widcn & " AND ST.AcNo BETWEEN " & mStartCustNo & " AND " & mEndCustNo
				' The branches here match the customer-range branch above, except that the range
				' applies to ST.AcNo.
				If TypeOnlyPencing = 0 Then
					strSql = "SELECT ST.AcNo,ST.SecurityCode,ST.StockMth,ST.StockYr,ST.CustNo,st.TrnDate,St.limitno," & GetIsNullForSQL() & "(st.BookDebts,0) as BookDebtors," & GetIsNullForSQL() & "(st.creditors,0) as BookCreditors, " & " ST.DueDate,ST.StockValue,ST.StockDate,ST.DPEffectiveDate,ST.Remarks,ST.Margin, " & " ST.DrawingPower,A.Name as PartyName,at.code,at.alphacode,at.currencyCode,ST.BdMArgin   " & " FROM StockTransaction ST,Accounts A,accounttype at ,LimitAccount L  " & " WHERE at.CurrencyCode = a.CurrencyCOde and ST.AcNo = A.AcNo and at.code=A.actype  " & " and st.acno = l.acno and a.acno = l.acno and st.limitno = l.limitnumber  " & strBank & " and " & GetIsNullForSQL() & "(l.TodAtInt,0) = 0 " & widcn & " ORDER BY at.AlphaCode,ST.Custno,ST.StockYr,ST.StockMth,ST.Acno"
				Else
					strSql = "SELECT ST.AcNo,ST.SecurityCode,ST.StockMth,ST.StockYr,ST.CustNo,st.TrnDate,St.limitno," & GetIsNullForSQL() & "(st.BookDebts,0) as BookDebtors," & GetIsNullForSQL() & "(st.creditors,0) as BookCreditors, " & " ST.DueDate,ST.StockValue,ST.StockDate,ST.DPEffectiveDate,ST.Remarks,ST.Margin, " & " ST.DrawingPower,A.Name as PartyName,at.code,at.alphacode,at.currencyCode,ST.BdMArgin   " & " FROM StockTransaction ST,Accounts A,accounttype at ,LimitAccount L  " & " WHERE at.CurrencyCode = a.CurrencyCOde and ST.AcNo = A.AcNo and at.code=A.actype  " & " and st.acno = l.acno and a.acno = l.acno and st.limitno = l.limitnumber  " & strBank & " and  ST.Trndate is null and  " & GetIsNullForSQL() & "(l.TodAtInt,0) = 0 " & widcn & " ORDER BY at.AlphaCode,ST.Custno,ST.StockYr,ST.StockMth,ST.Acno"
				End If
				
			End If
			
			' The bank header comes from the shared gStrRepHeader. The user text is written as
			' "UserID / TerminalId", for example "u1 / 7".
			strBankHeader = gStrRepHeader
			strUserText = UserID & " / " & TerminalId
			
			AddToLog("getStockRegister", strSql)
			RptData = OpenDataTable(strSql)
			
			' Template 140 is the stock register layout. Its first database table receives the
			' query result.
			If objCallRep.GetReport(140, RptFileTypeEnum.Crystal, True) = True Then
				With objCallRep.m_Report
					.Database.Tables(0).SetDataSource(RptData)
					
					' A missing text object raises an error inside this inner Try, and the error
					' is swallowed. The report is still returned, with that object keeping its
					' template text.
					Try
						CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strBankHeader
						CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strRepHeader
						' "HH" is a 24-hour clock, so 14:05 prints as 14:05, as in the bills
						' report.
						CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date " & mWorkingDate.ToString("dd/MM/yyyy") & " Time " & TimeOfDay.ToString("HH:mm")
						CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strUserText
						
					Catch ex As Exception
						
					End Try
				End With
			Else
				getStockRegister = Nothing
				Exit Function
			End If
			
			blndata = True
			getStockRegister = objCallRep.m_Report
			
		Catch excep As Exception
			
			
			' Any failure inside the method is passed to LANVOVEXError with the method and module
			' name, and the result is thrown.
			Throw LANVOVEXError(excep, "getStockRegister", g_modName, True)
			
		End Try
		
	End Function
	
	''' <summary>
	''' mintreport picks the query. 2 lists items sent on this branch that have no matching receipt.
	''' 1 lists items sent by this branch, filtered by the received flags. mintdataselection picks
	''' the sort order, and mblnSummary picks which sections are shown.
	''' </summary>
	Public Function GetBillsReport(ByRef blndata As Boolean, ByVal mintreport As Short, ByVal mblnReceived As Boolean, ByVal mblnUnReceived As Boolean, ByVal mintdataselection As Short, ByVal mintStartType As Short, ByVal mintEndType As Short, ByVal mvarStartDate As Date, ByVal mvarEndDate As Date, ByVal mcurStartAmount As Decimal, ByVal mcurEndAmount As Decimal, ByVal mlngStartBranch As Decimal, ByVal mlngEndBranch As Integer, ByVal mblnSummary As Boolean, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
		
		Dim strSql As String = ""
		Dim strSort As String
		Dim rptdata As DataTable
		Dim strRepHeader As String
		Dim objcallreport As clsCallReport
		
		
		strRepHeader = ""
		
		objcallreport = New clsCallReport
		rptdata = New DataTable
		
		Try
			
			If mintreport = 2 Then
				' The first half reads occ rows and keeps those with no icc row for the same
				' number, year, type and receiving branch. Here the sending branch must equal
				' mBranchCode, and branchcode must fall in the branch range.
				strSql = "select d.callingcode,a.occno as No,a.acno,a.occdate as billdate,a.occamount as billamount, a.sendbranchcode as billbranchcode,b.name as BranchName,c.name as PartyName, a.chqddno , a.chqdddate, a.draweeBank, a.draweeBranch,c.CurrencyCode " & " from occ a,branchmaster b, accounts c, billscontrol d " & " Where a.sendbranchcode = b.Code And a.acno = c.acno And a.Type = d.Code " & " and (select count(*) from icc where occnumber= a.occno and occyear=a.year  and occtype = a.type and recbranch =a.branchcode)<=0 " & " and a.type  between " & mintStartType & " And " & mintEndType & " and a.occdate between '" & GetDateStringForSQL(mvarStartDate) & "' and '" & GetDateStringForSQL(mvarEndDate) & "' " & " and a.occamount between " & mcurStartAmount & " and " & mcurEndAmount & " and a.sendbranchcode =" & mBranchCode & " and a.branchcode between " & mlngStartBranch & " and " & mlngEndBranch

				' UNION ALL keeps duplicates across the two halves. Both SELECTs return 13 columns
				' in the same order, and NULLs fill the drawee columns that the obc side lacks.
				strSql = strSql & " union all "
				
				strSql = strSql & " select d.callingcode,a.obcno as No,a.acno,a.billdate as billdate,a.billamount as billamount, " & " a.sendbranchcode as billbranchcode,b.name as BranchName,c.name as PartyName, " & " a.Billnumber,a.Billdate,NULL as draweeBank,NULL as draweeBranch,c.CurrencyCode " & " from obc a,branchmaster b, accounts c, billscontrol d " & " Where a.sendbranchcode = b.Code And a.acno = c.acno And a.Type = d.Code " & " and (select count(*) from ibc where obcnumber= a.obcno and obcyear=a.year  and obctype = a.type and recbranch =a.branchcode )<=0 " & " and a.type  between " & mintStartType & " and " & mintEndType & " and a.billdate between " & "'" & GetDateStringForSQL(mvarStartDate) & "' and '" & GetDateStringForSQL(mvarEndDate) & "' " & " and a.billamount between " & mcurStartAmount & " and " & mcurEndAmount & " and a.sendbranchcode =" & mBranchCode & " and a.branchcode between " & mlngStartBranch & " and " & mlngEndBranch
				
			ElseIf mintreport = 1 Then 
				
				strSql = "select d.callingcode,a.occno as No,a.acno,a.occdate as billdate,a.occamount as billamount, a.sendbranchcode as billbranchcode,b.name as BranchName,c.name as PartyName, a.chqddno , a.chqdddate, a.draweeBank, a.draweeBranch,c.CurrencyCode " & " from occ a,branchmaster b, accounts c, billscontrol d " & " Where a.sendbranchcode = b.Code And a.acno = c.acno And a.Type = d.Code "
				' The filter is added only when exactly one flag is True. Received only gives
				' count > 0. Unreceived only gives count <= 0. With both True, or both False, no
				' receipt filter is added, so every sent item is listed.
				If mblnUnReceived = False Or mblnReceived = False Then
					If mblnUnReceived = True Then
						strSql = strSql & " and (select count(*) from icc where occnumber= a.occno and occyear=a.year  and occtype = a.type and recbranch =a.branchcode)<=0 "
					End If
					If mblnReceived = True Then
						strSql = strSql & " and (select count(*) from icc where occnumber= a.occno and occyear=a.year  and occtype = a.type and recbranch =a.branchcode)>0 "
					End If
				End If
				' Here the roles of the branches are swapped from report 2. The sending branch
				' must fall in the range, and branchcode must equal mBranchCode.
				strSql = strSql & " and a.type  between " & mintStartType & " And " & mintEndType & " and a.occdate between '" & GetDateStringForSQL(mvarStartDate) & "' and '" & GetDateStringForSQL(mvarEndDate) & "' " & " and a.occamount between " & mcurStartAmount & " and " & mcurEndAmount & " and a.sendbranchcode between " & mlngStartBranch & " and " & mlngEndBranch & " and a.branchcode =" & mBranchCode

				strSql = strSql & " union all "

				' The second half repeats the same received-flag logic against obc and ibc. This
				' keeps both halves of the union filtered in the same way.
				strSql = strSql & " select d.callingcode,a.obcno as No,a.acno,a.billdate as billdate,a.billamount as billamount, " & " a.sendbranchcode as billbranchcode,b.name as BranchName,c.name as PartyName, " & " a.Billnumber,a.Billdate,NULL as draweeBank,NULL as draweeBranch,c.CurrencyCode " & " from obc a,branchmaster b, accounts c, billscontrol d " & " Where a.sendbranchcode = b.Code And a.acno = c.acno And a.Type = d.Code "
				If mblnUnReceived = False Or mblnReceived = False Then
					If mblnUnReceived = True Then
						strSql = strSql & " and (select count(*) from ibc where obcnumber= a.obcno and obcyear=a.year  and obctype = a.type and recbranch =a.branchcode)<=0 "
					End If
					If mblnReceived = True Then
						strSql = strSql & " and (select count(*) from ibc where obcnumber= a.obcno and obcyear=a.year  and obctype = a.type and recbranch =a.branchcode )>0 "
					End If
				End If
				
				strSql = strSql & " and a.type  between " & mintStartType & " and " & mintEndType & " and a.billdate between " & "'" & GetDateStringForSQL(mvarStartDate) & "' and '" & GetDateStringForSQL(mvarEndDate) & "' " & " and a.billamount between " & mcurStartAmount & " and " & mcurEndAmount & " and a.sendbranchcode between " & mlngStartBranch & " and " & mlngEndBranch & " and a.branchcode =" & mBranchCode
			End If
			
			' ORDER BY applies to the whole union. The SQL Server form names the output column
			' CurrencyCode, and the other databases use c.CurrencyCode. Sort values other than 1,
			' 2 and 3 leave the rows unsorted.
			If mintdataselection = 1 Then
				If DBType = DataBaseTypeEnum.SQLSERVER Then
					strSql = strSql & " order by CurrencyCode ,no"
				Else
					strSql = strSql & " order by c.CurrencyCode ,no"
				End If
			ElseIf mintdataselection = 2 Then 
				strSql = strSql & " order by billdate"
			ElseIf mintdataselection = 3 Then 
				strSql = strSql & " order by branchname"
			End If
			
			
			
			' Unlike the SQL, the header text formats its dates with SQLDATEFORMAT.
			strRepHeader = strRepHeader & " Date between " & mvarStartDate.ToString(SQLDATEFORMAT) & " To " & mvarEndDate.ToString(SQLDATEFORMAT) & ", OCCAmount between " & mcurStartAmount & " To " & mcurEndAmount & ", Branch between " & mlngStartBranch & " To " & mlngEndBranch
			
			AddToLog("GetBillsReport", strSql)
			rptdata = OpenDataTable(strSql)
			
			' An empty result returns Nothing with blndata False before any template is loaded.
			' The caller therefore has to check blndata or the return value.
			If rptdata.Rows.Count <= 0 Then
				blndata = False
				GetBillsReport = Nothing
				Exit Function
			End If
			
			
			' Template 143 holds the subreport rptBillsSummary. The subreport is bound to the same
			' table as the main report. Setting objRepSub to Nothing only drops the local
			' reference.
			If objcallreport.GetReport(143, RptFileTypeEnum.Crystal, True) = True Then
				Dim objRepSub As CrystalDecisions.CrystalReports.Engine.ReportDocument
				
				objRepSub = objcallreport.m_Report.Subreports("rptBillsSummary")
				objRepSub.Database.Tables(0).SetDataSource(rptdata)
				
				objRepSub = Nothing
				With objcallreport.m_Report
					.Database.Tables(0).SetDataSource(rptdata)
					
					Try
						CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
						CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MM/yyyy") & "   " & TimeOfDay.ToString("HH:mm")
						CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & UserID & " / " & TerminalId
						' With both flags True the title names neither state. With both False the
						' title is not set here.
						If mintreport = 1 Then
							If mblnReceived = True AndAlso mblnUnReceived = True Then
								CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Bills/Cheque Sent By us " & strRepHeader
							ElseIf mblnReceived = True Then
								CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Bills/Cheque Sent By us and Received " & strRepHeader
							ElseIf mblnUnReceived = True Then
								CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Bills/Cheque Sent By us But Not Received " & strRepHeader
							End If
						Else
							' Any mintreport other than 1 gets the title for items sent on us but
							' not received.
							CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Bills/Cheque Sent on us but not Received " & strRepHeader
						End If
						
					Catch ex As Exception
						
					End Try
					
					Try
						' When a section is set twice, the last assignment wins. In summary mode
						' the report footer stays visible. The group header, group footer, detail
						' and page header are hidden, so only the totals print.
						If mblnSummary = True Then
							
							.ReportDefinition.Areas("ReportFooterArea1").Sections(0).SectionFormat.EnableSuppress = True
							.ReportDefinition.Areas("ReportFooterArea1").Sections(0).SectionFormat.EnableSuppress = False
							.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
							.ReportDefinition.Areas("GroupFooterArea1").Sections(0).SectionFormat.EnableSuppress = True
							.ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = True
							.ReportDefinition.Areas("PageHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
						Else
							
							' Detail mode shows the page header, group header and detail, and
							' hides the report footer. The group footer is not touched, so it
							' keeps its template setting.
							.ReportDefinition.Areas("PageHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
							.ReportDefinition.Areas("ReportFooterArea1").Sections(0).SectionFormat.EnableSuppress = False
							.ReportDefinition.Areas("ReportFooterArea1").Sections(0).SectionFormat.EnableSuppress = True
							.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
							.ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = False
						End If
						
					Catch ex As Exception
						
					End Try
				End With
			Else
				blndata = False
				GetBillsReport = Nothing
				Exit Function
			End If
			
			' blndata is set True only once the template has loaded and the table is bound. The
			' report returned is the one held by objcallreport.
			blndata = True
			GetBillsReport = objcallreport.m_Report
			
		Catch excep As Exception
			
			
			Throw LANVOVEXError(excep, "GetBillsReport ", g_modName, True)
			
		End Try
		
	End Function
End Class
