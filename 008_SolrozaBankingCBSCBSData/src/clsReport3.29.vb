' Builds Crystal Reports documents for a budget-versus-expense report, a customer document expiry
' register and two reports over Aadhaar mapping and inward payment tables. Every public method
' follows the same path. It loads a numbered report template through clsCallReport.GetReport,
' builds a SQL string by appending filters taken from its parameters, and fills a DataTable with
' OpenDataTable. It then binds that table to the template's first table, fills the header text
' objects and returns m_Report. The ByRef blndata flag tells the caller whether any rows were
' found. HOBRANCHCODE decides the branch scope: the head office may cover several branches, and
' any other branch sees only its own.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Data.Functions.clsDatabaseFunctions
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Functions.basGenFunctions
Imports System.Text
Imports System.Web
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Imports System.Transactions
#End Region
Public Partial Class clsReport3
	Inherits clsCommon

#Region "General Report"
       ''' <summary>
       ''' Option 1 gives one row per budget group, and option 2 gives one row per budget within a
       ''' group. The six-month figure is half the current-year approved budget, so 120000 shows as
       ''' 60000. If the template fails to load, the function returns Nothing and leaves blndata as
       ''' the caller passed it.
       ''' </summary>
       Public Function GetGeneralBudgetReport(ByRef blndata As Boolean, ByVal reportOption As Short, ByVal mWorkingDate As Object, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, ByVal ReportTitle As String, ByVal BudgetYear As Long, ByVal StartDate As Date, ByVal EndDate As Date, ByVal afnBudgetYear As String, Optional ByVal Branchcode As Long = 0, Optional ByVal mainBudgetGroupId As Long = 0, Optional ByVal BudgetGroupId As Long = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

           Dim strSQL As String = ""
           ' Each call creates its own clsCallReport, so the returned m_Report belongs to this
           ' call alone.
           Dim clsReport As New clsCallReport
           Dim dtfind As DataTable
           Dim boo101 As dBudgetPraposal
           boo101 = New dBudgetPraposal
           Try
               ' The rest of the method runs only when GetReport returns True for template 13631.
               ' Otherwise it falls through and returns Nothing.
               If clsReport.GetReport(13631, RptFileTypeEnum.Excel, True) = True Then
                   ' Only reportOption 1 and 2 build a query. Any other value leaves strSQL empty.
                   Select Case reportOption
                       Case 1
                           ' The approved budget is summed over every budgetdetails row joined to
                           ' the group. At the head office, those rows come from every branch.
                           strSQL = "select 1 reportoption," _
                                & "bgm.budgetgroupid," _
                                & "bgm.budgetgroupname," _
                                & "sum(d.curryearapprovedbudget) curryearapprovedbudget," _
                                & "sum(d.curryearapprovedbudget/2) sixmonthapprovedbudget," _
                                & "sum(ax.actualexp) actualexp " _
                                & " from budgetgroupmaster bgm" _
                                & " left outer join budgetmaster b on b.budgetgroupid=bgm.budgetgroupid " _
                                & " left outer join budgetdetails d on d.budgetid=b.budgetid "
                           ' This condition goes into the ON clause of the left outer join, not a
                           ' WHERE clause. A budget with no detail row for this branch still
                           ' appears, with null budget figures, instead of being dropped.
                           If mBranchCode <> HOBRANCHCODE Then
                               strSQL = strSQL & "  and d.branchcode=" & mBranchCode
                           End If
                           ' An account can contribute two rows to x, one from dailytransactions
                           ' and one from monthlytrnview, and ax adds them per budget. Only
                           ' authorised entries with a null or zero status and crdr above 3
                           ' count. The date range limits only the monthlytrnview part.
                           strSQL = strSQL & " left outer join (select bb.budgetid, sum(x.actualexp) actualexp " _
                                       & " from budgetaccounts bb inner join (select sum(amount) actualexp, ba.acno " _
                                       & " from budgetaccounts ba inner join dailytransactions d on ba.acno = d.acno" _
                                       & " and d.Authorised=1 AND " & GetIsNullForSQL() & "(d.Status,0)=0 and d.crdr > 3 group by ba.acno " _
                                       & " union all " _
                                       & " select sum(amount) actualexp, ba.acno " _
                                       & " from budgetaccounts ba inner join monthlytrnview d on ba.acno = d.acno" _
                                       & " and d.Authorised=1 AND " & GetIsNullForSQL() & "(d.Status,0)=0 " _
                                       & " and d.crdr > 3 and trndate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' " _
                                       & " group by ba.acno) x on bb.acno = x.acno group by bb.budgetid) ax on d.budgetid = ax.budgetid " _
                                       & " where bgm.budgetMainGrpcode = " & mainBudgetGroupId
                           ' A BudgetGroupId of zero or less keeps every group under the main
                           ' group.
                           If BudgetGroupId > 0 Then
                               strSQL = strSQL & " and bgm.BudgetGroupId=" & BudgetGroupId
                           End If
                           ' Grouping by id and name collapses all budgets and details of a group
                           ' into one row. That is why the budget and expense columns are summed
                           ' here.
                           strSQL = strSQL & " group by bgm.budgetgroupid,bgm.budgetgroupname "
                       ' Option 2 keeps budgets apart, and it joins expense per account instead of
                       ' the per-budget ax total used in option 1.
                       Case 2
                           strSQL = "select 2 reportoption, " _
                                & "bgm.budgetgroupid," _
                                & "bgm.budgetgroupname," _
                                & "d.curryearapprovedbudget," _
                                & "d.curryearapprovedbudget/2  sixmonthapprovedbudget," _
                                & "sum(ax.actualexp) actualexp,b.budgetid,b.budgetname " _
                                & " from budgetgroupmaster bgm" _
                                & " left outer join budgetmaster b on b.budgetgroupid=bgm.budgetgroupid " _
                                & " left outer join budgetdetails d on d.budgetid=b.budgetid "
                           If mBranchCode <> HOBRANCHCODE Then
                               strSQL = strSQL & "  and d.branchcode=" & mBranchCode
                           End If
                           ' Each budgetaccounts row of the budget joins its account's expense
                           ' rows. The union can return two rows for one account, one from
                           ' dailytransactions and one from the dated monthlytrnview, and
                           ' sum(ax.actualexp) adds both. The same status, authorisation and crdr
                           ' rules as option 1 apply.
                           strSQL = strSQL & " left outer join budgetaccounts ba on d.budgetid = ba.budgetid " _
                                       & " left outer join (select sum(amount) actualexp, ba.acno " _
                                       & " from budgetaccounts ba inner join dailytransactions d on ba.acno = d.acno" _
                                       & " and d.Authorised=1 AND " & GetIsNullForSQL() & "(d.Status,0)=0 and d.crdr > 3 group by ba.acno " _
                                       & " union all " _
                                       & " select sum(amount) actualexp, ba.acno " _
                                       & " from budgetaccounts ba inner join monthlytrnview d on ba.acno = d.acno" _
                                       & " and d.Authorised=1 AND " & GetIsNullForSQL() & "(d.Status,0)=0 " _
                                       & " and d.crdr > 3 and trndate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' " _
                                       & " group by ba.acno) ax on ba.acno = ax.acno " _
                                       & " where bgm.budgetMainGrpcode = " & mainBudgetGroupId
                           If BudgetGroupId > 0 Then
                               strSQL = strSQL & " and bgm.BudgetGroupId=" & BudgetGroupId
                           End If
                           ' The approved budget is part of the GROUP BY, so it is shown unsummed.
                           ' A budget with detail rows holding different amounts, for example from
                           ' several branches at the head office, yields one row per distinct
                           ' amount.
                           strSQL = strSQL & " group by bgm.budgetgroupid,bgm.budgetgroupname,d.curryearapprovedbudget,b.budgetid,b.budgetname "

                   End Select
                   ' The built string is run as-is. The returned table decides whether a report is
                   ' produced at all.
                   dtfind = OpenDataTable(strSQL, "", True)
                   If dtfind.Rows.Count > 0 Then
                       ' Binding to table index 0 assumes the template has a single data table
                       ' whose columns match the aliases selected above.
                       clsReport.m_Report.Database.Tables(0).SetDataSource(dtfind)
                       Try
                           ' Header objects are looked up in the first section of the first area.
                           ' A missing or differently typed object throws inside this inner Try,
                           ' which is caught and ignored, so the report is still returned.
                           CType(clsReport.m_Report.ReportDefinition.Areas.Item(0).Sections.Item(0).ReportObjects("txtRepTitle"), TextObject).Text = "General Budget of " & afnBudgetYear
                           CType(clsReport.m_Report.ReportDefinition.Areas.Item(0).Sections.Item(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                           CType(clsReport.m_Report.ReportDefinition.Areas.Item(0).Sections.Item(0).ReportObjects("txtUserID"), TextObject).Text = UserId & " / " & TerminalId
                           ' mWorkingDate is an Object and is concatenated as its string form. The
                           ' time is the current clock in 24-hour format, not a working-day time.
                           CType(clsReport.m_Report.ReportDefinition.Areas.Item(0).Sections.Item(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mWorkingDate & " Time : " & TimeOfDay.ToString("HH:mm")
                           Select Case reportOption
                               Case 0

                               Case 1

                               Case 2
                           End Select
                       Catch ex As Exception
                       End Try
                       ' blndata becomes True only once data is bound. The caller can test it
                       ' instead of checking for Nothing.
                       blndata = True
                       GetGeneralBudgetReport = clsReport.m_Report
                   Else
                       ' No rows means blndata is False, and the function returns its default of
                       ' Nothing.
                       blndata = False
                   End If
               Else

               End If
           Catch ex As Exception
               ' Any failure in the outer block, including a SQL error from OpenDataTable, is
               ' rethrown as the exception LANVOVEXError builds from the error, the method name
               ' and g_modName.
               Throw LANVOVEXError(ex, "GetGeneralBudgetReport", g_modName, True)
           End Try
       End Function
#End Region

	''' <summary>
	''' Lists customer documents whose expiry date falls in the given range, with one row per
	''' received document. It uses template 13656 and follows the same load, query, bind and header
	''' steps as the budget report.
	''' </summary>
	Public Function GetCustomerDocumentExpiryRegister(ByRef blndata As Boolean, ByVal mlngStCustNo As Integer, ByVal mlngEnCustNo As Integer, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal mlngStBranch As Integer, ByVal mlngEnBranch As Integer, ByVal mFDate As Date, ByVal mTdate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
		Dim clsReport As New clsCallReport
		Dim dtfind As DataTable
		Dim sb As New StringBuilder
		Try
			' The query is built only after template 13656 loads. A failed load returns Nothing
			' with blndata untouched.
			If clsReport.GetReport(13656, RptFileTypeEnum.Excel, True) = True Then

				sb.Append(" select c.code,c.name,cd.documentname,cd.receiveddate,cd.documentexpirydate ")
				' All filters sit in the ON clause of an inner join, so they act like WHERE
				' conditions. Customers with status 9 are excluded. The customer-number range and
				' the expiry-date range are both inclusive, so mFDate equal to mTdate keeps
				' documents expiring on that single day.
				sb.Append(" from customer c inner join customerdocreceived cd on c.code = cd.custid and c.status  <> 9 " & " and c.code between " & mlngStCustNo & " and " & mlngEnCustNo & " and cd.documentexpirydate between '" & GetDateStringForSQL(mFDate, False) & "' and '" & GetDateStringForSQL(mTdate, False) & "' ")

				' Only a head-office caller uses mlngStBranch to mlngEnBranch. Any other branch
				' ignores those arguments and sees only mBranchCode.
				If mBranchCode = HOBRANCHCODE Then
					sb.Append(" and c.branchcode between " & mlngStBranch & " and " & mlngEnBranch)
				Else
					sb.Append(" and c.branchcode = " & mBranchCode)
				End If

				' Rows come out ordered by customer code, so one customer's documents stay
				' together.
				sb.Append(" order by code")

				dtfind = OpenDataTable(sb.ToString, "", True)

				' The query text is logged after it has run, so a query that throws in
				' OpenDataTable is not logged here.
				AddToLog("CustomerDocumentExpiryRegister", sb.ToString)

				If dtfind.Rows.Count > 0 Then
					clsReport.m_Report.Database.Tables(0).SetDataSource(dtfind)
					Try
						CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
						' Both dates are formatted as day, abbreviated month and four-digit year
						' under usCulture, so month names do not depend on the server's culture.
						CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Customer Document Expiry Register For date " & mFDate.ToString("dd/MMM/yyyy", usCulture) & " to " & mTdate.ToString("dd/MMM/yyyy", usCulture) & ", Cust No " & mlngStCustNo & " to " & mlngEnCustNo
						' The printed date comes from Now, not from mWorkingDate, so it shows the
						' machine date rather than the bank's working date.
						CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSysdate"), TextObject).Text = "Date : " & Now.ToString("dd/MMM/yyyy", usCulture) & " Time : " & TimeOfDay.ToString("HH:mm")
						CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "UserID : " & userid & " / " & terminalid


					Catch ex As Exception
					End Try

					blndata = True
					GetCustomerDocumentExpiryRegister = clsReport.m_Report
				Else
					blndata = False
					' An empty result returns Nothing explicitly, with blndata False.
					Return Nothing
				End If
			Else

			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetCustomerDocumentExpiryRegister", g_modName, True)
		End Try
	End Function
       ''' <summary>
       ''' pRepId chooses which mapping state is listed. The matching date range applies only when
       ''' both dates are set and ordered, and the account and customer ranges apply only when
       ''' valid.
       ''' </summary>
       Public Function GetAadhaarMappingReport(ByRef blndata As Boolean, ByVal mlngStCustNo As Integer, ByVal mlngEnCustNo As Integer, ByVal mBranchCode As Integer, _
                                               ByVal mWorkingDate As DateTime, ByVal userid As String, ByVal terminalid As Integer, ByVal mlngStBranch As Integer, _
                                               ByVal mlngEnBranch As Integer, ByVal mFDate As DateTime, ByVal mTdate As DateTime, ByVal RepTitle As String, _
                                               ByVal pRepId As Short, ByVal sAcType As Integer, ByVal eAcType As Integer, ByVal mFromAcNo As Long, ByVal mToAcNo As Long) As CrystalDecisions.CrystalReports.Engine.ReportDocument
           Dim clsReport As New clsCallReport
           Dim dtfind As DataTable
           Dim sb As New StringBuilder
           Dim strCriteria As String
           Try

               ' Report 1 lists customers with no mapped number, where AadhaarNumber is null or
               ' zero. Its date range applies to the customer's opening date.
               If pRepId = 1 Then
                   strCriteria = " and " & GetIsNullForSQL() & "(m.AadhaarNumber,0)=0 "
                   ' Both dates must be non-null and mTdate must not be earlier than mFDate.
                   ' Otherwise no date condition is added, and every date qualifies instead of
                   ' none.
                   If IsDateNull(mFDate) = False AndAlso IsDateNull(mTdate) = False Then
                       If mTdate >= mFDate Then strCriteria = strCriteria & " and c.opendate between '" & GetDateStringForSQL(mFDate, False) & "' and '" & GetDateStringForSQL(mTdate, False) & "' "
                   End If
               End If

               ' Report 2 lists mapped numbers not yet in a generated file, where FileGenerated is
               ' null or zero. It dates each mapping by AuthoDate, falling back to EntryDate when
               ' the mapping has not been authorised.
               If pRepId = 2 Then
                   strCriteria = " and m.AadhaarNumber > 0 and " & GetIsNullForSQL() & "(m.FileGenerated,0)=0"
                   If IsDateNull(mFDate) = False AndAlso IsDateNull(mTdate) = False Then
                       If mTdate >= mFDate Then strCriteria = strCriteria & " and isnull(m.AuthoDate,m.EntryDate) between '" & GetDateStringForSQL(mFDate, False) & "' and '" & GetDateStringForSQL(mTdate, False) & "' "
                   End If
               End If

               ' Report 3 lists mappings already written to a file, where FileGenerated is 1. It
               ' dates them by the file history's generation date.
               If pRepId = 3 Then
                   strCriteria = " and " & GetIsNullForSQL() & "(m.FileGenerated,0)=1"
                   If IsDateNull(mFDate) = False AndAlso IsDateNull(mTdate) = False Then
                       If mTdate >= mFDate Then strCriteria = strCriteria & " and f.GenDate between '" & GetDateStringForSQL(mFDate, False) & "' and '" & GetDateStringForSQL(mTdate, False) & "' "
                   End If
               End If

               ' Report 4 lists every mapped number regardless of file state, dated the same way
               ' as report 2.
               If pRepId = 4 Then
                   strCriteria = " and m.AadhaarNumber > 0 "
                   If IsDateNull(mFDate) = False AndAlso IsDateNull(mTdate) = False Then
                       If mFDate <= mTdate Then strCriteria = strCriteria & " and isnull(m.AuthoDate,m.EntryDate) between '" & GetDateStringForSQL(mFDate, False) & "' and '" & GetDateStringForSQL(mTdate, False) & "' "
                   End If
               End If

               ' Account filters apply to every report except 1. A pRepId outside 1 to 4 starts
               ' with no status condition, since concatenating a Nothing string gives an empty
               ' string. Because a.actype is tested in WHERE, rows with no joined account drop out
               ' of these reports.
               If pRepId <> 1 Then
                   strCriteria = strCriteria & " and a.actype between " & sAcType & " and " & eAcType
                   ' The account range is used only when both bounds are positive and ordered. For
                   ' example, 0 to 500 or 900 to 100 adds no account restriction.
                   If mFromAcNo > 0 AndAlso mToAcNo > 0 AndAlso mToAcNo >= mFromAcNo Then
                       strCriteria = strCriteria & " and a.ACNO between " & mFromAcNo & " and " & mToAcNo
                   End If
               End If

               ' The same rule governs the customer range. If either number is zero or the range
               ' is reversed, every customer is eligible.
               If mlngStCustNo > 0 AndAlso mlngEnCustNo > 0 AndAlso mlngEnCustNo >= mlngStCustNo Then
                   strCriteria = strCriteria & " and c.code between " & mlngStCustNo & " and " & mlngEnCustNo
               End If

               ' The criteria are built before the template loads. If GetReport returns False,
               ' they are discarded and Nothing is returned.
               If clsReport.GetReport(13660, RptFileTypeEnum.Excel, True) = True Then
                   ' BranchCode takes the account's branch when an account joined, and the
                   ' customer's branch otherwise. The branch filter below uses the same fallback.
                   sb.Append(" select isnull(a.branchcode,c.branchcode) as BranchCode,c.code,c.name,m.AadhaarNumber,m.AcNo,c.OpenDate,m.EntryDate,m.AuthoDate,m.FileGenerated,f.GenDate,u1.Alphacode as OprAlpha,u2.AlphaCode as SprAlpha,At.AlphaCode ")
                   ' A mapping joins only when it matches the customer's number, is authorised and
                   ' does not have status 9. An account joins only if it is the mapping's account
                   ' and the customer owns it, either directly or through a jointnames row.
                   sb.Append(" from customer c " _
                           & " left outer join aadhaarnumbermapping m on m.AadhaarNumber=c.AadharNumber and m.status<>9 and m.authorised=1 " _
                           & " left outer join jointnames j on c.code=j.custno and j.Status<>9 " _
                           & " left outer join Accounts a on (c.code=a.customernumber or a.acno=j.Acno) and m.Acno = a.acno " _
                           & " left outer join AccountType at on a.actype=at.code and a.currencycode=at.currencycode " _
                           & " left outer join Users u1 on m.OprId = u1.code " _
                           & " left outer join Users u2 on m.SprId = u2.code " _
                           & " left outer join AadhaarFileHistory f on m.FileRefAuto = f.AutoNo " _
                           & " where c.status <> 9 " & strCriteria)

                   ' The head office filters a branch range, and other branches only their own,
                   ' both on the fallback branch expression.
                   If mBranchCode = HOBRANCHCODE Then
                       sb.Append(" and isnull(a.branchcode,c.branchcode) between " & mlngStBranch & " and " & mlngEnBranch)
                   Else
                       sb.Append(" and isnull(a.branchcode,c.branchcode) = " & mBranchCode)
                   End If

                   sb.Append(" order by c.code")

                   dtfind = OpenDataTable(sb.ToString, "", True)
                   AddToLog("GetAadhaarMappingReport", sb.ToString)
                   If dtfind.Rows.Count > 0 Then
                       clsReport.m_Report.Database.Tables(0).SetDataSource(dtfind)
                       Try
                           CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                           CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = RepTitle
                           CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSysdate"), TextObject).Text = "Date : " & Now.ToString("dd/MMM/yyyy", usCulture) & " Time : " & TimeOfDay.ToString("HH:mm")
                           CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "UserID : " & userid & " / " & terminalid

                       Catch ex As Exception
                       End Try

                       blndata = True
                       GetAadhaarMappingReport = clsReport.m_Report
                   Else
                       blndata = False
                       Return Nothing
                   End If
               Else

               End If
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetAadhaarMappingReport", g_modName, True)
           End Try
       End Function
       ''' <summary>
       ''' Lists inward payment detail rows with their header, account, account type and operator
       ''' codes from template 13664. pRepId decides which VoucherEntry values are listed.
       ''' </summary>
       Public Function GetAadhaarPaymentReport(ByRef blndata As Boolean, ByVal mlngStCustNo As Integer, ByVal mlngEnCustNo As Integer, ByVal mBranchCode As Integer, _
                                               ByVal mWorkingDate As DateTime, ByVal userid As String, ByVal terminalid As Integer, ByVal mlngStBranch As Integer, _
                                               ByVal mlngEnBranch As Integer, ByVal mFDate As DateTime, ByVal mTdate As DateTime, ByVal RepTitle As String, _
                                               ByVal pRepId As Short, ByVal sAcType As Integer, ByVal eAcType As Integer, ByVal mFromAcNo As Long, ByVal mToAcNo As Long) As CrystalDecisions.CrystalReports.Engine.ReportDocument
           Dim clsReport As New clsCallReport
           Dim dtfind As DataTable
           Dim sb As New StringBuilder
           Try
               If clsReport.GetReport(13664, RptFileTypeEnum.Excel, True) = True Then
                   ' Report 4 lists details with no voucher entry, where VoucherEntry is null or
                   ' 0. The other branch of this If builds the same query with a different
                   ' VoucherEntry rule.
                   If pRepId = 4 Then
                       ' The header and its user joins are comma-joined to the details. The WHERE
                       ' clause appended below turns that comma into a match on headerauto. Each
                       ' details row joins its account, if one exists.
                       sb.Append("select " & dbHelper.GetFieldNames("AadhaarInwardDetails", "a") & ",ac.Branchcode as AcBrCode, ac.Name as AcName,ac.CustomerNumber,ac.Basetype, h.AuthoDate,h.AuthoTime,h.DebitAcNo,h.BranchCode,h.FileName, " _
                               & "u1.AlphaCode as OprAlpha,u2.AlphaCode as SprAlpha,at.Alphacode as AcTypeAlpha from AadhaarInwardheader h left outer join users u1 on h.OprId=u1.code left outer join users u2 on h.Spr=u2.code, AadhaarInwardDetails a left outer join Accounts ac on a.acno=ac.acno ")
                       ' This and the account-number range are appended to the ON clause of the
                       ' Accounts join. An account outside the range does not remove the detail
                       ' row; it only leaves the account columns null.
                       sb.Append(" and ac.actype between " & sAcType & " and " & eAcType)
                       ' Unlike the mapping report, the account range here needs both bounds
                       ' positive but does not check that they are ordered.
                       If mFromAcNo > 0 AndAlso mToAcNo > 0 Then
                           sb.Append(" and ac.ACNO between " & mFromAcNo & " and " & mToAcNo)
                       End If
                       sb.Append(" left outer join AccountType at on ac.actype=at.code and ac.currencycode=at.currencycode")
                       ' Pairs each detail row with its own header through autono and headerauto.
                       sb.Append(" where h.autono=a.headerauto ")
                       ' Dates use AuthoDate, falling back to EntryDate. They apply only when both
                       ' bounds are set and mFDate is not later than mTdate.
                       If IsDateNull(mFDate) = False AndAlso IsDateNull(mTdate) = False Then
                           If mFDate <= mTdate Then sb.Append(" and isnull(h.AuthoDate,h.EntryDate) between '" & GetDateStringForSQL(mFDate, False) & "' and '" & GetDateStringForSQL(mTdate, False) & "' ")
                       End If
                       If mBranchCode = HOBRANCHCODE Then
                           ' A row whose account did not join, whether missing or outside the type
                           ' or number range, is judged by the header's branch instead.
                           sb.Append(" and ((ac.branchcode between " & mlngStBranch & " and " & mlngEnBranch & ") or (ac.branchcode is null and h.branchcode between " & mlngStBranch & " and " & mlngEnBranch & ")) ")
                       Else
                           sb.Append(" and ((ac.branchcode = " & mBranchCode & ") or (ac.branchcode is null and h.branchcode = " & mBranchCode & ")) ")
                       End If
                       ' Report 4 keeps only rows where VoucherEntry is null or 0.
                       sb.Append(" and (a.VoucherEntry is null or a.VoucherEntry = 0)")
                   Else
                       ' This query is the same as the one in the report 4 branch. Only the
                       ' VoucherEntry condition added further down differs.
                       sb.Append("select " & dbHelper.GetFieldNames("AadhaarInwardDetails", "a") & ",ac.Branchcode as AcBrCode, ac.Name as AcName,ac.CustomerNumber,ac.Basetype, h.AuthoDate,h.AuthoTime,h.DebitAcNo,h.BranchCode,h.FileName, " _
                               & "u1.AlphaCode as OprAlpha,u2.AlphaCode as SprAlpha,at.Alphacode as AcTypeAlpha from AadhaarInwardheader h left outer join users u1 on h.OprId=u1.code left outer join users u2 on h.Spr=u2.code, AadhaarInwardDetails a left outer join Accounts ac on a.acno=ac.acno ")
                       sb.Append(" and ac.actype between " & sAcType & " and " & eAcType)
                       If mFromAcNo > 0 AndAlso mToAcNo > 0 Then
                           sb.Append(" and ac.ACNO between " & mFromAcNo & " and " & mToAcNo)
                       End If
                       sb.Append(" left outer join AccountType at on ac.actype=at.code and ac.currencycode=at.currencycode")
                       sb.Append(" where h.autono=a.headerauto ")
                       If IsDateNull(mFDate) = False AndAlso IsDateNull(mTdate) = False Then
                           If mFDate <= mTdate Then sb.Append(" and isnull(h.AuthoDate,h.EntryDate) between '" & GetDateStringForSQL(mFDate, False) & "' and '" & GetDateStringForSQL(mTdate, False) & "' ")
                       End If
                       If mBranchCode = HOBRANCHCODE Then
                           sb.Append(" and ((ac.branchcode between " & mlngStBranch & " and " & mlngEnBranch & ") or (ac.branchcode is null and h.branchcode between " & mlngStBranch & " and " & mlngEnBranch & ")) ")
                       Else
                           sb.Append(" and ((ac.branchcode = " & mBranchCode & ") or (ac.branchcode is null and h.branchcode = " & mBranchCode & ")) ")
                       End If
                       ' The VoucherEntry ranges overlap. A row with value 1 appears in reports 1
                       ' and 2, and a row with value 2 appears in reports 1 and 3. Any pRepId
                       ' other than 1 to 4 adds no VoucherEntry condition, so null and zero rows
                       ' are listed as well.
                       If pRepId = 1 Then
                           sb.Append(" and a.VoucherEntry > 0 ")
                       ElseIf pRepId = 2 Then
                           sb.Append(" and a.VoucherEntry = 1 ")
                       ElseIf pRepId = 3 Then
                           sb.Append(" and a.VoucherEntry > 1 ")
                       End If
                   End If
                   ' Rows are ordered by the joined account number. Detail rows whose account did
                   ' not join have a null key there.
                   sb.Append(" order by ac.acno")

                   dtfind = OpenDataTable(sb.ToString, "", True)
                   ' As in the other reports, the query text is logged only after OpenDataTable
                   ' has returned.
                   AddToLog("GetAadhaarPaymentReport", sb.ToString)
                   If dtfind.Rows.Count > 0 Then
                       clsReport.m_Report.Database.Tables(0).SetDataSource(dtfind)
                       Try
                           CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                           CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = RepTitle
                           CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSysdate"), TextObject).Text = "Date : " & Now.ToString("dd/MMM/yyyy", usCulture) & " Time : " & TimeOfDay.ToString("HH:mm")
                           CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "UserID : " & userid & " / " & terminalid

                       Catch ex As Exception
                       End Try

                       blndata = True
                       ' The returned document holds the bound rows and the filled header. blndata
                       ' is True only on this path.
                       GetAadhaarPaymentReport = clsReport.m_Report
                   Else
                       blndata = False
                       Return Nothing
                   End If
               Else

               End If
           Catch ex As Exception
               ' Any failure in the outer block is rethrown as the exception LANVOVEXError builds,
               ' tagged with this method's name.
               Throw LANVOVEXError(ex, "GetAadhaarPaymentReport", g_modName, True)
           End Try
       End Function

End Class
