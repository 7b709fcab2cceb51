' Builds Crystal Reports documents for two bank reports: client audit, visit and inspection
' queries, and machinery inspection of limit accounts. Each function loads a stored layout by
' numeric id through clsCallReport.GetReport and builds a SQL string from the caller's filters. It
' runs that SQL with OpenDataTable, binds the rows to the report and writes the heading, the bank
' header and the user/terminal text into named page-header text objects. When the main query
' returns no rows, blnData is set to False and Nothing is returned, so callers must check the flag
' before using the document. Any exception is rethrown through LANVOVEXError, tagged with the
' method name and g_modName.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.Threading

Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class clsReport4
	Inherits clsCommon


	''' <summary>
	''' Reports rows of ClientQueryMst either per account (Querywise 1, layout 9124) or per customer
	''' (Querywise 2, layout 9132). Each optional range is a pair of bounds, and the range filters
	''' only when both bounds are above zero, so the zero defaults mean no filter. blnData is an
	''' output flag the caller reads to tell an empty report from a filled one.
	''' </summary>
	Public Function GetAuditQuery(ByRef blnData As Boolean, ByVal AuditQuery As Integer, ByVal Querywise As Integer, ByVal FromDate As Date, ByVal ToDate As Date, ByVal QueryStatus As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal fromBankOfficer As Integer = 0, Optional ByVal toBankOfficer As Integer = 0, Optional ByVal fromCustNo As Integer = 0, Optional ByVal toCustNo As Integer = 0, Optional ByVal fromAcNo As Long = 0, Optional ByVal toAcNo As Long = 0, Optional ByVal bytAuditType As Byte = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
		Dim strSQL As String
		Dim rsCust As New DataTable
		Dim mRepHead As String
		Dim rptCallReport As New clsCallReport
		Try

			mRepHead = ""
			If Querywise = 1 Then
				If rptCallReport.GetReport(9124, Enums.EnumClass.RptFileTypeEnum.CrystalReport, True) Then

					' QueryStatus is selected as a literal column so the layout can read the
					' chosen filter. The right outer join keeps every query row even when its
					' account has no matching customer or account type. ISNULL(Status,0)<>9 drops
					' rows with status 9 but keeps rows whose status is null.
					strSQL = "SELECT  " & QueryStatus & " as QueryStatus,CQM.Auto, CQM.BranchCode, CQM.AcNo, CQM.CustomerNo, CQM.Remarks, CQM.EntryDateTime," & _
					  " CQM.EntryNode, CQM.QueryDate,  CQM.SolveDate, CQM.Opr, CQM.SolveBy, CQM.OptionID, OPR.AlphaCode AS Operator, SPR.AlphaCode AS Supervisor, " & _
					   "Accounts.Name,  Cust.ResPhone1, AccountType.AlphaCode AS Type, CQM.BankOfficer, BO.Name As BankofficerName,CQM.BankCompliance,case CQM.audittype when 1 then 'SPL Audit' when 2 then 'RBI Audit' when 3 then 'Concurrent Audit' end AuditDescr  " & _
					 " FROM Customer Cust " & _
					" INNER JOIN Accounts ON Cust.Code = Accounts.CustomerNumber " & _
					" INNER JOIN AccountType ON Accounts.Actype = AccountType.Code and Accounts.basetype = AccountType.basetype " & _
					" RIGHT OUTER JOIN ClientQueryMst CQM ON Accounts.Acno = CQM.AcNo " & _
					" LEFT OUTER JOIN Users SPR ON CQM.SolveBy = SPR.Code " & _
					" LEFT OUTER JOIN Users OPR ON CQM.Opr = OPR.Code " & _
					" LEFT OUTER JOIN Users BO ON CQM.BankOfficer = BO.Code " & _
					" Where " & GetIsNullForSQL() & "(CQM.Status,0)<>9 and " & _
					"CQM.Acno Is Not null and CQM.QueryDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' "


					' Both bounds must be positive, so fromAcNo 100 with toAcNo 0 applies no
					' account filter at all rather than an open-ended range.
					If fromAcNo > 0 AndAlso toAcNo > 0 Then
						strSQL += " and CQM.Acno between " & fromAcNo & " and " & toAcNo
					End If

					' QueryStatus 1 keeps unsolved queries (no SolveDate) and 2 keeps solved ones;
					' any other value adds neither condition and lists both.
					If QueryStatus = 1 Then
						strSQL = strSQL & " and CQM.SolveDate is null "
					End If
					If QueryStatus = 2 Then
						strSQL = strSQL & " and CQM.SolveDate is not null "
					End If

					' AuditQuery values 1 to 4 map directly onto the OptionID code; any other
					' value, such as 0, selects every option.
					If AuditQuery = 1 Then
						strSQL = strSQL & " and CQM.Optionid=1 "
					ElseIf AuditQuery = 2 Then
						strSQL = strSQL & " and CQM.Optionid=2 "
					ElseIf AuditQuery = 3 Then
						strSQL = strSQL & " and CQM.Optionid=3 "
					ElseIf AuditQuery = 4 Then
						strSQL = strSQL & " and CQM.Optionid=4 "
					End If

					' bytAuditType 1 to 3 matches the audittype codes that the CASE expression
					' above turns into AuditDescr text; the default 0 keeps all audit types.
					Select Case bytAuditType
						Case 1
							strSQL = strSQL & " and CQM.audittype=1 "
						Case 2
							strSQL = strSQL & " and CQM.audittype=2 "
						Case 3
							strSQL = strSQL & " and CQM.audittype=3 "
					End Select

					' ORDER BY is appended only when a bank officer range is given, and it has to
					' remain the last clause, so any new filter must be added before this block.
					' Without an officer range the SQL has no ORDER BY clause.
					If fromBankOfficer > 0 AndAlso toBankOfficer > 0 Then
						strSQL += " and CQM.BankOfficer between " & fromBankOfficer & " and " & toBankOfficer
						strSQL += " Order by CQM.BankOfficer "
					End If
				End If
			End If

			If Querywise = 2 Then
				If rptCallReport.GetReport(9132, Enums.EnumClass.RptFileTypeEnum.CrystalReport, True) Then
					' The customerwise variant joins ClientQueryMst to Customer on CustomerNo and
					' fills the Type column from the CustomerTypeControl description instead of
					' the account type code. It also requires a non-null CustomerNo in place of a
					' non-null AcNo.
					strSQL = " SELECT  " & QueryStatus & " as QueryStatus, CQM.Auto, CQM.BranchCode, CQM.AcNo, CQM.CustomerNo, CQM.Remarks, CQM.EntryDateTime, " & _
												 "CQM.EntryNode, CQM.QueryDate,  " & _
							   "CQM.SolveDate, CQM.Opr, CQM.SolveBy, CQM.OptionID, " & _
							   "OPR.AlphaCode AS Operator, SPR.AlphaCode AS Supervisor, Cust.Name, Cust.ResPhone1,  " & _
				   "CTC.Description AS Type, CQM.BankOfficer, BO.Name As BankofficerName,CQM.BankCompliance,case CQM.audittype when 1 then 'SPL Audit' when 2 then 'RBI Audit' when 3 then 'Concurrent Audit' end AuditDescr    " & _
				 "FROM Customer Cust  " & _
				"INNER JOIN CustomerTypeControl CTC ON Cust.CustomerType = CTC.CustomerType  " & _
				"RIGHT OUTER JOIN ClientQueryMst CQM ON Cust.Code = CQM.CustomerNo  " & _
				"LEFT OUTER JOIN Users SPR ON CQM.SolveBy = SPR.Code  " & _
				"LEFT OUTER JOIN Users OPR ON CQM.Opr = OPR.Code  " & _
				"LEFT OUTER JOIN Users BO ON CQM.BankOfficer = BO.Code  " & _
				"where " & GetIsNullForSQL() & "(CQM.Status,0)<>9 and CQM.CustomerNo Is Not null and CQM.QueryDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' "

					' Filters on Cust.code, so query rows kept by the right outer join without a
					' matching customer are excluded whenever a customer range is given.
					If fromCustNo > 0 AndAlso toCustNo > 0 Then
						strSQL += " and Cust.code between " & fromCustNo & " and " & toCustNo
					End If

					Select Case QueryStatus
						Case 1
							strSQL = strSQL & " and CQM.SolveDate is null "
						Case 2
							strSQL = strSQL & " and CQM.SolveDate is not null "
					End Select

					Select Case AuditQuery
						Case 1
							strSQL = strSQL & " and CQM.Optionid=1 "
						Case 2
							strSQL = strSQL & " and CQM.Optionid=2 "
						Case 4
							strSQL = strSQL & " and CQM.Optionid=4 "
					End Select

					Select Case bytAuditType
						Case 1
							strSQL = strSQL & " and CQM.audittype=1 "
						Case 2
							strSQL = strSQL & " and CQM.audittype=2 "
						Case 3
							strSQL = strSQL & " and CQM.audittype=3 "
					End Select

					If fromBankOfficer > 0 AndAlso toBankOfficer > 0 Then
						strSQL += " and CQM.BankOfficer between " & fromBankOfficer & " and " & toBankOfficer
						strSQL += " Order by CQM.BankOfficer "
					End If
				End If
			End If

			If AuditQuery = 1 Then
				mRepHead = mRepHead & " Normal Audit Query Report"
			ElseIf AuditQuery = 3 Then
				mRepHead = mRepHead & " Normal Recovery Visit Report"
			ElseIf AuditQuery = 4 Then
				mRepHead = mRepHead & " Normal Inspection Allocation Report"
			Else
				mRepHead = mRepHead & " Auditor Audit Query Report"
			End If

			If Querywise = 2 Then
				mRepHead = mRepHead & " Customerwise"
			Else
				mRepHead = mRepHead & " Accountwise"
			End If

			mRepHead = ""

			' The printed heading is built from the status wording plus the date range. For
			' example, QueryStatus 2 yields " Solved Queries Of Client ReportFrom Date …  To Date
			' …", followed by " As on " and the working date.
			If QueryStatus = 1 Then
				mRepHead = mRepHead & " Pending Queries Of Client Report "
			ElseIf QueryStatus = 2 Then
				mRepHead = mRepHead & " Solved Queries Of Client Report"
			Else
				mRepHead = mRepHead & " Pending and Solved Queries Report "
			End If

			' The dates are formatted with the en-US culture, so month abbreviations stay English
			' whatever the thread culture is.
			mRepHead = mRepHead & "From Date " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & "  To Date " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))


			' The heading is written into Text14 before the query runs, so the loaded report is
			' already changed even when no rows come back.
			DirectCast(rptCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = mRepHead & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))

			' The exact SQL is logged before it is executed, which lets a failing or empty query
			' be checked afterwards.
			Call AddToLog("GetAuditQuery", strSQL)
			rsCust = OpenDataTable(strSQL, "", True)
			' On an empty result the loaded report is dropped and Nothing is returned; only
			' blnData tells the caller why.
			If rsCust.Rows.Count = 0 Then
				blnData = False
				Return Nothing
			End If

			' Binds to the report's first table, so the column aliases in the SELECT must match
			' the field names the layout expects.
			rptCallReport.m_Report.Database.Tables(0).SetDataSource(rsCust)
			' text13 receives the global bank header gStrRepHeader and text16 receives "userid /
			' terminalid", for example "ADMIN / 3".
			DirectCast(rptCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader

			'User id and Terminal id
			DirectCast(rptCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

			blnData = True
			Return rptCallReport.m_Report
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetAuditQuery", g_modName, True)
		End Try
	End Function
	''' <summary>
	''' Lists limit accounts of one branch whose LimitAccount.InspDate falls in the inclusive range
	''' InspDate to InspToDate, filtered by currency, account type range and account number range.
	''' The main table feeds layout 9125, and two subreports receive the security field data and the
	''' insurance rows for the same account range.
	''' </summary>
	Public Function GetInspectionReport(ByRef blnData As Boolean, ByVal CurrencyCode As String, ByVal dblstacno As Double, ByVal dblenacno As Double, ByVal FACtype As Integer, ByVal TACtype As Integer, ByVal Basetype As Integer, ByVal InspDate As Date, ByVal InspToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
		Dim SQL, SQL1 As String
		Dim rsCust As New DataTable
		Dim rptCallReport As New clsCallReport
		Dim staticdata As New DataTable
		Dim insdetails As New DataTable
		Dim resTextVal As String
		Try
			resTextVal = ""
			' The current UI culture name is passed to GetSubQueryForLang, so lookup descriptions
			' (refinance, security nature, insurance company) come from the language-specific
			' source chosen for that culture.
			Dim cultureInfoVal As CultureInfo = Thread.CurrentThread.CurrentUICulture
			resTextVal = cultureInfoVal.TextInfo.CultureName
			If rptCallReport.GetReport(9125, Enums.EnumClass.RptFileTypeEnum.CrystalReport, True) Then

				' Two variants of the same query: the first joins LoanDetails and reports its
				' principal, due and recovered amounts with nulls turned into 0. The second skips
				' LoanDetails, returns those columns as constant 0 and also matches Customer on
				' branch code. Both then append a fixed basetype condition.
				If Basetype <> 5 Then
					' Derived table b sums SecurityData.valueN per account, branch and security
					' type into MachineValue. The inner join to it drops accounts with no security
					' data, and the final ISNULL(securityType,0)=0 keeps only type 0 totals. The
					' currency comparison is upper-cased on both sides and single quotes are
					' doubled inside the literal.
					SQL = " select a.*,b.* from  " & _
					" (SELECT A.BranchCode, A.Acno, A.Actype, A.BaseType, " & _
					"   A.CustomerNumber, A.Name, A.OpeningDate, Cust.Name AS CustomerName, Cust.ShortName, " & _
					"    Cust.ResAddress1, Cust.ResAddress2, Cust.ResAddress3, Cust.ResCity, Cust.ResPin, " & _
					"   Cust.ResPhone1, " & GetIsNullForSQL() & "(AM.ClearBalance,0) as ClearBalance ," & GetIsNullForSQL() & "(LA.Amount,0) as " & _
					"   Amount ,  LA.SanctionDate, LA.EffectiveDate, LA.DrawingPower, LA.InspDate, " & _
					"   SecurityNature.Descr AS SecNature, " & _
					GetIsNullForSQL() & "(LD.Principle,0) as Principle, " & _
					"  " & GetIsNullForSQL() & "(LD.DuePrinciple,0) as DuePrinciple ," & GetIsNullForSQL() & "(LD.DueInterest,0) as DueInterest ," & _
					"     " & GetIsNullForSQL() & "(LD.DueCharges,0) as DueCharges , " & GetIsNullForSQL() & "(LD.RecPrinciple,0) as RecPrinciple ," & _
					"   " & GetIsNullForSQL() & "(LD.RecInterest,0) as RecInterest ," & GetIsNullForSQL() & "(LD.RecCharges,0) as RecCharges ,  " & _
					"   NPAP.Classification, " & _
					" refinance.Descr as IntroducerName  " & _
					" FROM        " & _
					" Accounts A INNER JOIN  Customer Cust ON     A.CustomerNumber = Cust.Code INNER JOIN    " & _
					" AccountMaster AM ON A.Acno = AM.Acno AND A.BranchCode = AM.BranchCode    " & _
					" Inner Join AccountCodes ACd ON A.Acno = ACd.Acno AND A.BranchCode = ACd.BranchCode    " & _
					" left outer join " & GetSubQueryForLang("refinance", resTextVal) & " on ACd.refinance = refinance.Code   " & _
					" INNER JOIN  LimitAccount LA ON A.BranchCode = LA.Branchcode AND A.Acno = LA.AcNo   " & _
					" INNER   JOIN     " & GetSubQueryForLang("SecurityNature", resTextVal) & " on LA.securitycode = SecurityNature.code  " & _
					" INNER JOIN  LoanDetails LD ON A.BranchCode =  " & _
					"  LD.BranchCode AND A.Acno = LD.Acno   " & _
					" LEFT OUTER JOIN   " & _
					"iNPAParameter NPAP ON AM.NPACode = NPAP.Code   " & _
					" WHERE" & _
					" UPPER(a.CurrencyCode)='" & CurrencyCode.ToUpper.Replace("'", "''") & "' and a.actype between " & FACtype & " and " & TACtype & " and   " & _
					" LA.InspDate >='" & GetDateStringForSQL(InspDate, False) & "' and LA.InspDate <='" & GetDateStringForSQL(InspToDate, False) & "' and a.acno between " & dblstacno & " and " & dblenacno & _
					"   and a.branchcode=" & CInt(mbranchcode) & ")a,    " & _
					" (select acno,branchcode,sum(valueN) as MachineValue  ,SecurityType   from SecurityData  group by acno,branchcode ,SecurityType)b    " & _
					" where(a.acno = b.acno And   " & _
					" a.branchcode = b.branchcode)  and " & GetIsNullForSQL() & "(b.securityType,0) = 0  "

					SQL += " and a.basetype=" & 5
				Else
					SQL = " select a.*,b.* from  " & _
					" (SELECT A.BranchCode, A.Acno, A.Actype, A.BaseType, " & _
					"   A.CustomerNumber, A.Name, A.OpeningDate, Cust.Name AS CustomerName, Cust.ShortName, " & _
					"    Cust.ResAddress1, Cust.ResAddress2, Cust.ResAddress3, Cust.ResCity, Cust.ResPin, " & _
					"   Cust.ResPhone1, " & GetIsNullForSQL() & "(AM.ClearBalance,0) as ClearBalance ," & GetIsNullForSQL() & "(LA.Amount,0) as " & _
					"   Amount ,  LA.SanctionDate, LA.EffectiveDate, LA.DrawingPower, LA.InspDate, " & _
					"   SecurityNature.Descr AS SecNature, " & _
					"0 as Principle, " & _
					"  0 as DuePrinciple ,0 as DueInterest ," & _
					"     0 as DueCharges , 0 as RecPrinciple ," & _
					"   0 as RecInterest ,0 as RecCharges ,  " & _
					"   NPAP.Classification," & _
					" refinance.Descr as IntroducerName " & _
					" FROM        " & _
					" Accounts A INNER JOIN  Customer Cust ON    A.BranchCode = Cust.BranchCode AND A.CustomerNumber = Cust.Code INNER JOIN    " & _
					" AccountMaster AM ON A.Acno = AM.Acno AND A.BranchCode = AM.BranchCode    " & _
					" Inner Join AccountCodes ACd ON A.Acno = ACd.Acno AND A.BranchCode = ACd.BranchCode    " & _
					" left outer join " & GetSubQueryForLang("refinance", resTextVal) & " on ACd.refinance = refinance.Code   " & _
					" INNER JOIN  LimitAccount LA ON A.BranchCode = LA.Branchcode AND A.Acno = LA.AcNo   " & _
					" INNER   JOIN     " & GetSubQueryForLang("SecurityNature", resTextVal) & " on LA.securitycode = SecurityNature.code " & _
					" LEFT OUTER JOIN   " & _
					"iNPAParameter NPAP ON AM.NPACode = NPAP.Code " & _
					" WHERE" & _
					" UPPER(a.CurrencyCode)='" & CurrencyCode.ToUpper.Replace("'", "''") & "' and a.actype between " & FACtype & " and " & TACtype & " and   " & _
					" LA.InspDate >='" & GetDateStringForSQL(InspDate, False) & "' and LA.InspDate <='" & GetDateStringForSQL(InspToDate, False) & "' and a.acno between " & dblstacno & " and " & dblenacno & _
					"   and a.branchcode=" & CInt(mbranchcode) & ")a,    " & _
					" (select acno,branchcode,sum(valueN) as MachineValue  ,SecurityType   from SecurityData  group by acno,branchcode ,SecurityType)b    " & _
					" where(a.acno = b.acno And   " & _
					" a.branchcode = b.branchcode)  and " & GetIsNullForSQL() & "(b.securityType,0) = 0  "

					SQL += " and a.basetype=" & 4
				End If

				' The heading names both ends of the inspection range and is written into Text14
				' before the data query runs, in the same way as the audit report.
				Dim mRepHead As String = "Machinery Inspection Report for Date " & InspDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " and  " & InspToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))

				DirectCast(rptCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = mRepHead & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))

			End If

			' The main query is logged, then run; an empty result returns Nothing with blnData
			' False before either subreport query is executed.
			Call AddToLog("GetInspectionReport", SQL)
			rsCust = OpenDataTable(SQL, "", True)
			If rsCust.Rows.Count = 0 Then
				blnData = False
				Return Nothing
			End If

			rptCallReport.m_Report.Database.Tables(0).SetDataSource(rsCust)

			' Static security fields are filtered only by security type 0 and the account number
			' range, not by branch or inspection date. The subreport is then expected to link
			' these rows to each account.
			SQL1 = " SELECT     BranchCode, Acno, LimitNumber, SerialNumber, SecurityCode, SecurityBaseCode, FieldNumber, Caption, ValueV, " & GetIsNullForSQL() & "(ValueN,0) as ValueN, ValueD, Status  FROM SecurityData  where SecurityType = 0 and Acno between " & dblstacno & " and " & dblenacno & ""

			staticdata = OpenDataTable(SQL1, "", True)


			' Insurance rows with status 9 are excluded. A policy is kept when its insurance date
			' is after the range start or its renewal date is on or after the range end, within
			' the same account number range.
			SQL1 = " select ID.PolicyNo, ID.InsuranceDate, ID.RenewalDate, " & GetIsNullForSQL() & "(ID.InsuranceAmount,0) as  InsuranceAmount, InsuranceCompanyMaster.Descr " & _
			" AS InsuranceCompName  ,ID.BranchCode,ID.Acno " & _
			" from InsuranceDetails ID inner join   " & GetSubQueryForLang("InsuranceCompanyMaster", resTextVal) & " on ID.InsCompCode = InsuranceCompanyMaster.Code  where(ID.InsCompCode =" & _
			" InsuranceCompanyMaster.Code)  and id.Status <> 9 and id.Acno between " & dblstacno & " and " & dblenacno & " and (id.InsuranceDate > '" & GetDateStringForSQL(InspDate, False) & "' or renewaldate >='" & GetDateStringForSQL(InspToDate, False) & "' )"

			insdetails = OpenDataTable(SQL1, "", True)

			rptCallReport.m_Report.Database.Tables(0).SetDataSource(rsCust)
			' The subreport names must match the subreports embedded in layout 9125; each one is
			' bound to its own table by index 0.
			rptCallReport.m_Report.Subreports("InspectionSub.rpt").Database.Tables(0).SetDataSource(staticdata)
			rptCallReport.m_Report.Subreports("InspectionSub2.rpt").Database.Tables(0).SetDataSource(insdetails)

			' As in GetAuditQuery, text13 carries the bank header and text16 the user and
			' terminal, set only once data is known to exist.
			DirectCast(rptCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader

			'User id and Terminal id
			DirectCast(rptCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

			blnData = True
			Return rptCallReport.m_Report
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetInspectionReport", g_modName, True)
		End Try
	End Function

End Class
