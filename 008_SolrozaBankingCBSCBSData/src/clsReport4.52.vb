' Builds Crystal Reports documents from SQL that is put together in code. GetScroll and
' GetCurBalance each follow the same steps: load a numbered report template through clsCallReport,
' run the query through OpenDataTable, log the SQL, and either return Nothing with the ByRef flag
' cleared when no rows come back, or bind the rows to the template's first table and fill its
' header text objects. Errors in either method are rethrown through LANVOVEXError with the method
' name and g_modName. GetStatisticFieldName is separate: it turns a numeric code into a column
' name through its ByRef argument.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports System.Globalization
Imports System.Threading
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class clsReport4
	Inherits clsCommon
	
	''' <summary>
	''' Returns a transaction report of agent-linked deposit accounts for an agent range, an account
	''' range and a date range, or Nothing when nothing matches. The caller learns which case
	''' applied from blndata.
	''' </summary>
	Function GetScroll(ByRef blndata As Boolean, ByVal strTitle As String, ByVal FAgent As Integer, ByVal TAgent As Integer, ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal pFAcType As Integer, ByVal pTAcType As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal FromDate As Date, ByVal ToDate As Date, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
		
		Dim dtdata As New DataTable
		Dim Rep As New clsCallReport
		Dim sqlstmt As String
		Dim tblename As String
		
		Try
	
			' A range whose two ends map to the same table reads that table. Any other range reads
			' monthlytrnview, with DailyTransactions added when it reaches the working date; both
			' give the columns used below in the same order.
			tblename = GetTrnMonthTableName(FromDate, True)
			If tblename <> GetTrnMonthTableName(ToDate, True) Then
				' The outer query reads this source with select *, so the report columns depend on
				' this list being identical on both sides of the union all. A union matches
				' columns by position, not by name.
				Dim mCols As String = "auto,trndate,branchcode,acno,depositnumber,status,type,crdr,actype,particulars,chequenumber,chequedate,vouchernumber,vouchertype,scrollid,tokenid,entrynode,operator,supervisor,authorised,currencycode,currencyamount,transactioncode"
				tblename = "monthlytrnview"
				If ToDate >= mworkingdate Then tblename = "(select " & mCols & " from DailyTransactions union all select " & mCols & " from monthlytrnview)"
			End If
      
		
			' If the template cannot be loaded, no query runs and dtdata stays empty. The row
			' check below then returns Nothing with blndata False.
			If Rep.GetReport(10293, RptFileTypeEnum.ReportFile, True) = True Then
	
				' The type, voucher, Crdr, status, authorised and date filters are applied both
				' inside the derived table and again in the outer where clause. The joins keep
				' only deposits whose scheme has nature 'D' in branch mbranchcode, and they reach
				' the agent through DepositMaster.Agent. Operator and supervisor codes are shown
				' by their alphacode through correlated subqueries. The constant columns fill
				' template fields that this query does not use. All ranges are inclusive: FAgent=5
				' and TAgent=5 selects a single agent. The ordering decides the report's grouping
				' sequence.
				sqlstmt = " select da.code as AgentCode,da.AgentName as Agentname,da.Accountcode, 1 as SummaryDetail,1 as ACTrn " & _
                        " ,a.trnDate,a.branchcode,a.acno   as acn,p.basetype, a.actype as atype " & _
                        " ,p.alphacode as alpha,am.name, t.name   as tname,a.tokenid,a.scrollid,a.auto as   autono,a.vouchernumber,a.particulars, " & _
                        " a.chequenumber,a.chequedate, a.transactionCode,    0 as DepartmentStatus,0 as DepartmentSelection, " & _
                        " 0 as DeptCode,' ' as DeptName,  (select alphacode  from users where code = a.operator) as optr, " & _
                        " (select alphacode from users where code =  a.supervisor) as super,a.currencyAmount as  amount,a.entrynode as node,p.basetype as base, " & _
                " a.depositnumber as Depno,a.crdr,a.CurrencyCode " & _
                        " from   ( " & _
                        " select  *   " & _
                " from " & tblename & " a where    a.type<26 and a.type>0     and a.acno between " & pFAcno & " and  " & pTAcno & " and a.vouchertype <> 1038 AND A.Crdr>3  AND  " & GetIsNullForSQL() & "(A.Status,0)=0   AND A.Authorised = 1 AND  A.TrnDate >= '" & GetDateStringForSQL(FromDate, False) & "'  AND  A.TrnDate <= '" & GetDateStringForSQL(ToDate, False) & "' " & _
                " ) a,  accounts am,accounttype p,transactiontype  t  ,DepositMaster de , dailyAgent Da   " & _
                " where  de.scheme = p.code and p.schemenature ='D' and   de.Agent=da.code and  de.acno = a.acno  and de.depositNumber = a.depositNumber and   de.BranchCode = " & mbranchcode & " And  am.actype = p.code and  Upper(p.currencyCode)  = Upper(am.currencycode) and a.actype=p.code  and   am.acno = a.acno and  am.acno = a.acno and t.code  = a.type and a.type<26 and a.type>0    and a.acno between " & pFAcno & "  and " & pTAcno & " and a.vouchertype <> 1038   AND A.Crdr > 3  AND  " & GetIsNullForSQL() & "(A.Status,0)=0 AND A.Authorised = 1 AND   A.TrnDate >= '" & GetDateStringForSQL(FromDate, False) & "' AND  A.TrnDate <= '" & GetDateStringForSQL(ToDate, False) & "' and da.code between " & FAgent & " and  " & TAgent & "  order BY da.code,a.currencycode,p.basetype,a.actype  ,a.transactionCode, a.acno "

				dtdata = OpenDataTable(sqlstmt, "", True)
			End If
		
			' Runs whether or not rows came back, so an empty result still leaves the SQL in the
			' log.
			AddToLog("GetScroll", sqlstmt)
		
			' A return of Nothing together with blndata False tells the caller there is nothing to
			' print.
			If dtdata.Rows.Count = 0 Then
				blndata = False
				GetScroll = Nothing
				Exit Function
			End If
		
			' Text objects are found by name. A missing name throws into the outer Catch, which
			' fails the whole call.
			CType(Rep.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtbk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
			CType(Rep.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & "/" & terminalid
			' Stamps the machine's current date and time. The title below uses the working date
			' passed in.
			CType(Rep.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text24"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")

			CType(Rep.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strTitle & ", Taken As on " & mworkingdate.ToString("dd/MM/yyyy")

			CType(Rep.m_Report.ReportDefinition.Areas(2).Sections(0).ReportObjects("Text9"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Scroll Id"
		
		
			CType(Rep.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strTitle & ", Taken As on " & mworkingdate.ToString("dd/MM/yyyy")
			' Binding comes after the text is set. Either order works because the text objects are
			' independent of the data.
			Rep.m_Report.Database.Tables(0).SetDataSource(dtdata)
		
			blndata = True
		
			GetScroll = Rep.m_Report
		
			Exit Function
		Catch ex As Exception
			' Wraps and rethrows the error, so the caller never receives a partly built report.
			Throw LANVOVEXError(ex, "GetScroll", g_modName, True)
		Finally
			Rep = Nothing
		End Try
	End Function
	

    ''' <summary>
    ''' Returns a report of accounts that carry active limits, or Nothing when none qualify. SelType
    ''' chooses between the two queries below and is also written into every row as a column.
    ''' </summary>
    Function GetCurBalance(ByRef blndata As Boolean, ByVal SelType As Short, ByVal STitle As String, ByVal mStAcNo As Double, ByVal mEnAcNo As Double, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mCurrencyCode As String = "") As ReportDocument
        Dim rs As New DataTable
        Dim Rep As New clsCallReport
        Dim SQL, LangCulture As String
        Dim strCultureInfo As CultureInfo
        Try
            LangCulture = ""
            ' The culture name is used only by the SelType<>0 branch, where GetSubQueryForLang
            ' supplies SecurityNature descriptions for it.
            strCultureInfo = Thread.CurrentThread.CurrentUICulture
            LangCulture = strCultureInfo.TextInfo.CultureName
            ' Exits with the function result unset and without touching blndata.
            If Rep.GetReport(10150, RptFileTypeEnum.ReportFile, True) = False Then Exit Function
            ' Both branches join Accounts to each limitaccount row whose status is not 9 and whose
            ' TodAtInt is not 1. Both also require that account's summed limit amount to be
            ' nonzero.
            If SelType = 0 Then
                ' The limit amount and the earliest sanction date come from correlated subqueries,
                ' so they are the same on every limit row of an account. Distinct then folds those
                ' repeated rows into one.
                SQL = "select distinct  " & SelType & " as SelType,  at.code,at.AlphaCode, a.acno,a.name, " & GetIsNullForSQL() & "((select min(sanctiondate)  from limitaccount where  a.Acno=AcNo and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(l.TodAtInt,0)<>1),0) as sanctiondate, " & GetIsNullForSQL() & "((select sum(amount) from limitaccount where  a.Acno=AcNo and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(l.TodAtInt,0)<>1),0) as AmountL , " & _
                    " b.ClearBalance from Accounts a ,limitaccount L,accountmaster b,accounttype At " & _
                    " where  a.Acno=l.AcNo and a.Acno=b.Acno and A.BaseType = At.BaseType AND A.Actype = At.Code and " & GetIsNullForSQL() & "(a.Status,0)<>9 and " & GetIsNullForSQL() & "(l.Status,0)<>9 and a.BranchCode=l.Branchcode and " & GetIsNullForSQL() & "(l.TodAtInt,0)<>1 and " & GetIsNullForSQL() & _
                    "((select sum(amount) from limitaccount where  a.Acno=AcNo and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(l.TodAtInt,0)<>1),0) <> 0 "
            Else
                ' Left join keeps limits that have no security code, with SecNature null. Because
                ' SecNature can differ from one limit to another, an account may still appear once
                ' per distinct nature.
                SQL = "select distinct  " & SelType & " as SelType, at.code,at.AlphaCode, a.acno,a.name,SecurityNature.Descr AS SecNature, " & GetIsNullForSQL() & "((select sum(amount) from limitaccount where  a.Acno=AcNo and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(l.TodAtInt,0)<>1),0) as AmountL, " & GetIsNullForSQL() & "((select min(sanctiondate)  from limitaccount where  a.Acno=AcNo and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(l.TodAtInt,0)<>1),0) as sanctiondate, " & _
                    " b.ClearBalance from Accounts a ,limitaccount L  left outer join " & GetSubQueryForLang("SecurityNature", LangCulture) & " on L.securitycode = SecurityNature.code " & " ,accountmaster b,accounttype At " & _
                    " where  a.Acno=l.AcNo and a.Acno=b.Acno and A.BaseType = At.BaseType AND A.Actype = At.Code and " & GetIsNullForSQL() & "(a.Status,0)<>9 and " & GetIsNullForSQL() & "(l.Status,0)<>9 and a.BranchCode=l.Branchcode  and " & GetIsNullForSQL() & "(l.TodAtInt,0)<>1 and l.RenewalDate >= '" & GetDateStringForSQL(mWorkingDate, False) & " ' "
                ' Keeps only accounts whose total drawing power plus clear balance is below zero.
                ' For example, drawing power 50000 and balance -60000 give -10000, which is kept;
                ' a balance of -40000 gives 10000, which is dropped.
                SQL = SQL & " and " & GetIsNullForSQL() & "((select sum(drawingpower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(l.TodAtInt,0)<>1) +  b.ClearBalance,0) < 0 and " & GetIsNullForSQL() & _
                    "((select sum(amount) from limitaccount where  a.Acno=AcNo and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(l.TodAtInt,0)<>1),0) <> 0 "
            End If

            ' An empty code means all currencies. Otherwise the comparison ignores case on both
            ' sides, and any apostrophes are doubled so they stay inside the literal.
            If mCurrencyCode <> "" Then
                SQL = SQL & " and UPPER(at.currencycode) ='" & mCurrencyCode.ToUpper().Replace("'", "''") & "' "
            End If
            ' The account numbers are inserted as plain numbers, and the range includes both ends.
            SQL = SQL & " and a.acno between " & mStAcNo & " and " & mEnAcNo
            SQL = SQL & " Order By at.AlphaCode,A.Acno"
            AddToLog("GetCurBalance", SQL)

            rs = OpenDataTable(SQL, "", True)

            If rs.Rows.Count <= 0 Then
                blndata = False
                GetCurBalance = Nothing
                Exit Function
            End If

            ' Binds the data before the header text is set.
            Rep.m_Report.Database.Tables(0).SetDataSource(rs)

            ' Any failure while setting these header objects is swallowed, so the report is still
            ' returned with whatever text it already had.
            Try

                CType(Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = STitle
                ' The footer date shows the working date passed in, not the machine date, next to
                ' the current time.
                CType(Rep.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserID & " / " & TerminalId

            Catch ex As Exception

            End Try
            blndata = True
            GetCurBalance = Rep.m_Report
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurBalance", g_modName, True)
        End Try

    End Function

    '-- To get statistics fields of info
    Public Function GetStatisticFieldName(ByVal Code As Integer, ByRef FieldName As String)
        ' Codes not listed leave the caller's FieldName as it was, since the argument is ByRef.
        ' Code 10 sets it to an empty string.
        Select Case Code
            Case 1
                FieldName = "Status"
            Case 2
                FieldName = "Occupation"

            Case 3
                FieldName = "Classification"
            Case 4
                FieldName = "Category"
            Case 5
                FieldName = "Country"
            Case 6
                FieldName = "Constitution"

            Case 7
                FieldName = "Segment"

            Case 8
                FieldName = "ITCode"

            Case 9
                FieldName = "PassingIndicator"

            Case 10
                FieldName = ""
            Case 11
                FieldName = "Location"

            Case 12
                FieldName = "Authority"
            Case 13
                FieldName = "MRTP"
            Case 14
                FieldName = "SSI"
            Case 15
                FieldName = "Industry"
            Case 16
                FieldName = "Refinance"
            Case 17
                FieldName = "Health"
            Case 18
                FieldName = "Purpose"

            Case 19
                FieldName = "TwentyPoint"

            Case 20
                FieldName = "SCC"
            Case 21
                FieldName = "SccClassification"
            Case 22
                FieldName = "PrioritySector"
            Case 23
                FieldName = "GovtGuarantee"
            Case 24
                FieldName = "FreezingInd"
            Case 28
                FieldName = "NPACode"
            Case 38
                FieldName = "SecurityCode"
            Case 39
                FieldName = "LimitNature"
            Case 52
                FieldName = "Scheme"
            Case 56
                FieldName = "Religion"
            Case 57
                FieldName = "Caste"
            Case 58
                FieldName = "BSRCode"
            Case 45
                FieldName = "CreditGrade"
            Case 93
                FieldName = "DirectorCode"
            Case 44
                FieldName = "ActivityCode"
            Case 95
                FieldName = "EmployeeCode"
        End Select
    End Function
End Class
