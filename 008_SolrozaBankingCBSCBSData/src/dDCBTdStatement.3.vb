' Builds Crystal Reports for subsidy registers and for one account's utility transactions, and
' returns culture-aware lookup lists of purposes, sectors and account statuses. Each report method
' follows the same sequence: it builds SQL for the requested case and fills a DataTable through
' OpenDataTable, returning Nothing if no rows come back. Otherwise it loads a numbered template
' through clsCallReport, binds the table to the template's first data table and fills the header
' text objects. The lookup methods join each code table to itself so that the current UI culture's
' description is used where one exists, with the EN-US description as the fallback. Every method
' wraps failures with LANVOVEXError and rethrows them.
Option Strict Off
Option Explicit On

Imports System.Data
Imports Solroza.Banking.CBS.Enums


Imports Functions
Imports iCBSData.clsCBSDataBase


Partial Public Class dDCBTdStatement
	Inherits clsCommon
	
	''' <summary>
	''' Returns one of five subsidy registers, chosen by mRepOption (1 to 5). blnData becomes True
	''' only after rows are found, so on an empty result the caller gets Nothing and blnData keeps
	''' its incoming value.
	''' </summary>
	Public Function GetLoanSubSidyReg(ByRef blnData As Boolean, ByVal mRepOption As Short, ByVal mPurpose As String, ByVal mScheme As String, ByVal mFromDate As System.DateTime, ByVal mToDate As System.DateTime, ByVal mFromAcno As Double, _
																   ByVal mToAcNo As Double, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
		
		Dim bln25Report As Boolean
		Dim sSqlStr As String
		Dim sRepName As String
		Dim ObjCallReport As New clsCallReport
		Dim m_DataTable As New DataTable
		Dim dtSubquery As New DataTable
		Dim culture As System.Globalization.CultureInfo
		Dim strCultureName As String = ""
		' The culture name is passed to GetSubQueryForLang, which supplies the Purpose join in
		' option 1. That is the only option that uses the culture.
		culture = System.Threading.Thread.CurrentThread.CurrentUICulture
		strCultureName = culture.TextInfo.CultureName
		Try
			sSqlStr = ""
			' Option 1 selects subsidy details whose StartDate falls in the range. BETWEEN
			' includes both ends, so accounts 100 to 200 include 100 and 200. Accounts with status
			' 9 are excluded in every option.
			If mRepOption = 1 Then
				sSqlStr = "select s.Acno,b.Alphacode as AcType,a.acno as AcNo1, C.name as AcName,S.SubsidyScheme,N.SchemeName,s.Amount,s.AmountCrInd,subsidyAdjDate,InterestRate, " & "s.InterestType , s.StartDate, s.DueDate, s.RefDepositNo, s.Remarks, s.Operator, s.Supervisor,Purpose.code as PurposeCode,Purpose.Descr as PurposeDescr " & "FROM Accounts AS C LEFT OUTER JOIN AccountMaster AS A ON A.Acno = C.Acno LEFT OUTER JOIN AccountCodes AS E ON A.Acno = E.Acno" & " LEFT OUTER JOIN Accounttype AS B ON C.Actype = B.Code LEFT OUTER JOIN subsidydetails AS S ON S.acno=A.acno  LEFT OUTER JOIN subsidyschemes AS N ON S.subsidyscheme=N.code  LEFT OUTER JOIN" & GetSubQueryForLang("Purpose", strCultureName) & " ON E.purpose=Purpose.code" & _
					" where  s.acno between " & mFromAcno & " and " & mToAcNo & " And C.Status <> 9 and s.Startdate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mToDate.ToString(SQLDATEFORMAT(False)) & "'"
				
				' Only option 1 applies the scheme and purpose filters. Each list is validated by
				' CheckedInList before it is inserted into the IN clause.
				If mScheme <> "" Then
					sSqlStr = sSqlStr & " and n.code in (" & CheckedInList(mScheme, "mScheme") & ")"
				End If
				
				If mPurpose <> "" Then
					sSqlStr = sSqlStr & " and E.purpose in (" & CheckedInList(mPurpose, "mPurpose") & ") "
				End If
				
				' Rows are ordered by scheme so that the template can group or sort subsidies by
				' scheme.
				sSqlStr = sSqlStr & " order by s.subsidyscheme "
				sRepName = "Subsidy Details (Scheme wise) Register "
			ElseIf mRepOption = 2 Then 
				' Option 2 reads receipts from subsidyrecdetails filtered on RecDate, and joins
				' schemes on the receipt's Srno rather than on SubsidyScheme. NonTDAc joins the
				' linked account's type code and number with a hyphen. For example, type code SB
				' and account 1234 give "SB-1234". The number is converted to varchar(7).
				sSqlStr = "Select S.Acno,b.Alphacode as AcType,A.acno as AcNo1, " & " C.name as AcName,S.srno,N.SchemeName,s.RecAmount,s.RecDate, " & " NonTDAc=Ltrim(Rtrim((SELECT AlphaCode From AccountType ,AccountMaster,Accounts WHERE AccountMaster.Acno = Accounts.Acno and Accounts.AcType=AccountType.Code And AccountMaster.Acno = D.NonTDRefAcNo ))) +'-'+Convert(varchar(7),(D.NonTDRefAcNo)), s.EffectInAc, s.TDAcno, s.TdDepNo, s.Operator, s.Supervisor " & " FROM Accounts AS C LEFT OUTER JOIN " & " AccountMaster AS A ON A.Acno = C.Acno LEFT OUTER JOIN " & " Accounttype AS B ON C.Actype = B.Code LEFT OUTER JOIN " & " subsidydetails AS D ON A.Acno=D.acno  LEFT OUTER JOIN " & " subsidyrecdetails AS S ON S.acno=d.acno AND s.ACNO=a.aCNO  LEFT OUTER JOIN " & " subsidyschemes AS N ON S.Srno=N.code " & " where  s.acno between " & mFromAcno & " " & " and " & mToAcNo & " " & " And C.Status <> 9 " & " and s.Recdate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' " & " order by s.Recdate "
				sRepName = "Subsidy Received Register "
				
			ElseIf mRepOption = 3 Then 
				' Option 3 uses the same subsidy columns as option 1, plus receiveamount and
				' Inspectionby. It filters on Inspectiondate instead of StartDate.
				sSqlStr = "select s.Acno,b.Alphacode as AcType,a.acno as AcNo1, c.name as AcName,S.SubsidyScheme,N.SchemeName,s.Amount,s.receiveamount," & "s.AmountCrInd,subsidyAdjDate,InterestRate, s.InterestType, s.StartDate, s.DueDate, s.RefDepositNo, s.Remarks, Inspectionby, s.operator, s.supervisor " & "FROM   Accounts AS C LEFT OUTER JOIN AccountMaster AS A ON A.Acno = C.Acno LEFT OUTER JOIN AccountCodes AS E ON A.Acno = E.Acno" & " LEFT OUTER JOIN Accounttype AS B ON C.Actype = B.Code LEFT OUTER JOIN  subsidydetails AS S ON S.acno=A.acno " & " LEFT OUTER JOIN  subsidyschemes AS N ON S.subsidyscheme=N.code   " & "where  s.acno between " & mFromAcno & " " & " and " & mToAcNo & " " & " And C.Status <> 9 " & " and s.Inspectiondate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' " & " order by s.subsidyscheme"
				sRepName = "Subsidy Inspection Register "
				
			ElseIf mRepOption = 4 Then 
				' Option 4 reports forfeited subsidies and filters on Forfeightdate. It shows the
				' forfeiture operator and supervisor columns instead of the ordinary ones.
				sSqlStr = "select s.Acno,b.Alphacode as AcType,a.acno as AcNo1, c.name as AcName,S.SubsidyScheme,N.SchemeName,s.Amount,s.receiveamount," & "s.AmountCrInd,subsidyAdjDate,InterestRate, " & " s.InterestType, s.StartDate, s.DueDate, s.RefDepositNo, s.Remarks, s.FFoperator, s.FFsupervisor, forfeightAmount, forfeightdate, forfeightremarks " & " FROM   Accounts AS C LEFT OUTER JOIN " & " AccountMaster AS A ON A.Acno = C.Acno LEFT OUTER JOIN " & " AccountCodes AS E ON A.Acno = E.Acno" & " LEFT OUTER JOIN " & " Accounttype AS B ON C.Actype = B.Code LEFT OUTER JOIN " & " subsidydetails AS S ON S.acno=A.acno  LEFT OUTER JOIN " & " subsidyschemes AS N ON S.subsidyscheme=N.code    " & "where  s.acno between " & mFromAcno & " and " & mToAcNo & " And C.Status <> 9 " & " and s.Forfeightdate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' " & " order by s.subsidyscheme "
				sRepName = "Subsidy Forfeight Register "
				
			ElseIf mRepOption = 5 Then 
				' Option 5 filters on the subsidy record D rather than on the receipt row, and
				' returns every column of both D and S.
				sSqlStr = "Select b.Alphacode as AcType,A.acno as AcNo1, " & " C.name as AcName,N.SchemeName, C.CustomerNumber , " & "NonTDAc=Ltrim(Rtrim((SELECT AlphaCode From AccountType ,AccountMaster,Accounts WHERE AccountMaster.Acno = Accounts.Acno and Accounts.AcType=AccountType.Code And AccountMaster.Acno = D.NonTDRefAcNo ))) +'-'+Convert(varchar(7),(D.NonTDRefAcNo)), " & " D.*,S.* " & " FROM Accounts AS C LEFT OUTER JOIN " & " AccountMaster AS A ON A.Acno = C.Acno LEFT OUTER JOIN " & " Accounttype AS B ON C.Actype = B.Code LEFT OUTER JOIN " & " subsidydetails AS D ON A.Acno=D.acno  LEFT OUTER JOIN " & " subsidyrecdetails AS S ON S.acno=d.acno AND s.ACNO=a.aCNO  LEFT OUTER JOIN " & " subsidyschemes AS N ON S.Srno=N.code " & " where  D.acno between " & mFromAcno & " and " & mToAcNo & " And C.Status <> 9  and d.Startdate  between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' " & "order by D.subsidyscheme"
				
				sRepName = "Subsidy Register "
			End If

			' For any option outside 1 to 5, sSqlStr is still the empty string assigned above.
			m_DataTable = OpenDataTable(sSqlStr, "", True)
			' With no rows, no template is loaded.
			If m_DataTable.Rows.Count <= 0 Then
				GetLoanSubSidyReg = Nothing
				Exit Function
			End If
			
			' Each option maps to its own template number, from 11163 to 11167. A template's
			' fields must match the columns selected for the same option.
			If mRepOption = 1 Then
				bln25Report = ObjCallReport.GetReport(11163, EnumClass.RptFileTypeEnum.CrystalReport, True)
			ElseIf mRepOption = 2 Then 
				bln25Report = ObjCallReport.GetReport(11164, EnumClass.RptFileTypeEnum.CrystalReport, True)
			ElseIf mRepOption = 3 Then 
				bln25Report = ObjCallReport.GetReport(11165, EnumClass.RptFileTypeEnum.CrystalReport, True)
			ElseIf mRepOption = 4 Then 
				bln25Report = ObjCallReport.GetReport(11166, EnumClass.RptFileTypeEnum.CrystalReport, True)
			ElseIf mRepOption = 5 Then 
				bln25Report = ObjCallReport.GetReport(11167, EnumClass.RptFileTypeEnum.CrystalReport, True)
			End If

			' The header objects are filled only when GetReport reports success. The data table is
			' then bound before any text is set.
			If bln25Report = True Then
				ObjCallReport.m_Report.Database.Tables.Item(0).SetDataSource(m_DataTable)
				
				' The title shows the working date, while the selected date range goes into
				' txtSelection.
				DirectCast(ObjCallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = sRepName & " As On : " & mWorkingDate.ToString("dd/MM/yyyy")
				DirectCast(ObjCallReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
				DirectCast(ObjCallReport.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
				DirectCast(ObjCallReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date During :- " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")

			End If
			blnData = True
			
			GetLoanSubSidyReg = ObjCallReport.m_Report

		Catch ex As Exception
			' Every failure, including a list rejected by CheckedInList, leaves the method through
			' LANVOVEXError.
			Throw LANVOVEXError(ex, "GetLoanSubSidyReg", g_modName, True)
		End Try
	End Function
	
	''' <summary>
	''' Returns strList unchanged if it is a comma-separated list of single-quoted strings
	''' (optionally N-prefixed) or signed decimal numbers. For example, "'A','B'", "N'X', 12" and
	''' "-3.5" pass, but "'A' or 1=1" raises ArgumentException under strParamName.
	''' </summary>
	Private Shared Function CheckedInList(ByVal strList As String, ByVal strParamName As String) As String
		Const sItem As String = "(?:N?'(?:[^']|'')*'|[-+]?\d+(?:\.\d+)?)"
		' The anchors force the whole string to match. An empty or whitespace-only string
		' therefore fails, and the callers invoke this only for non-empty input.
		Dim sPattern As String = "^\s*" & sItem & "\s*(?:,\s*" & sItem & "\s*)*$"
		If Not System.Text.RegularExpressions.Regex.IsMatch(strList, sPattern) Then
			Throw New ArgumentException("Invalid list of codes.", strParamName)
		End If
		Return strList
	End Function
	
	Public Function GetPurpose() As DataTable
		Dim sSqlStr As String
		Dim culture As System.Globalization.CultureInfo
		Dim strCultureName As String = ""
		culture = System.Threading.Thread.CurrentThread.CurrentUICulture
		strCultureName = culture.TextInfo.CultureName
		Try
			' The constant "selected" column starts each row at 0, for use as a selection flag.
			' The outer join keeps every English code even when no translation exists, and ISNULL
			' then returns the English description. For example, under culture fr-FR a code
			' without a FR-FR row shows its EN-US text.
			sSqlStr = " SELECT 0 as selected,a.Code as Code,ISNULL(b.Descr,a.Descr) AS Descr FROM Purpose a LEFT OUTER JOIN Purpose b " & _
						" ON a.Code=b.Code AND UPPER(b.LangID)='" & strCultureName.ToUpper & "' " & _
						" WHERE UPPER(a.LangID)='EN-US' Order By Code"
				
			GetPurpose = OpenDataTable(sSqlStr, "Purpose", True)
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetPurpose", g_modName, True)
		End Try
	End Function


    
	''' <summary>
	''' Lists authorised, non-cancelled utility transactions for the single account mFromAcno. The
	''' result is shaped the same way as GetLoanSubSidyReg: Nothing when empty, otherwise the filled
	''' template.
	''' </summary>
	Public Function GetUtilityReport(ByRef blnData As Boolean, ByVal mFromDate As System.DateTime, ByVal mToDate As System.DateTime, ByVal mFromAcno As Double, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
		Dim sSqlStr As String
		Dim bln25Report As Boolean
		Dim ObjCallReport As New clsCallReport
		Dim m_DataTable As New DataTable
        Dim mTransactionTable As String = ""
		
		' Only a range that starts and ends on the working date reads Dailytransactions. Any other
		' range, even a single earlier day, reads Monthlytransactions.
		If mFromDate = mWorkingDate And mToDate = mWorkingDate Then
			mTransactionTable = "Dailytransactions"
		Else
			mTransactionTable = "Monthlytransactions"
		End If
		
		Try
			
			' Opbal takes the opening balance from the latest balances row dated on or before the
			' start date, using TOP 1 with descending date. Balance is initially just a second
			' copy of Amount.
			sSqlStr = "select a.auto,a.trndate as transactiondate,b.BillNo,b.refno,a.Amount, " & " Opbal=(select top 1 openingbalance from balances " & " where trndate<='" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and acno=" & mFromAcno & " " & " order by trndate desc),a.CRDR, a.Amount as Balance "
			sSqlStr = sSqlStr & "from " & mTransactionTable & " a,TrnUtility b "
			' The utility detail is matched on both auto and trndate. The date range and account
			' filter are applied to the transaction table a.
			sSqlStr = sSqlStr & " where a.auto = b.auto And a.trndate = b.trndate And a.status = 0 and a.authorised=1 and a.trndate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & mToDate.ToString(SQLDATEFORMAT(False)) & "'  and a.Acno=" & mFromAcno

			m_DataTable = OpenDataTable(sSqlStr, "", True)
			If m_DataTable.Rows.Count <= 0 Then
				GetUtilityReport = Nothing
				Exit Function
			End If
			
			' Template 11168 serves this report, and its title is a fixed label combined with the
			' working date.
			bln25Report = ObjCallReport.GetReport(11168, EnumClass.RptFileTypeEnum.CrystalReport, True)
			If bln25Report = True Then
				ObjCallReport.m_Report.Database.Tables.Item(0).SetDataSource(m_DataTable)
				
				DirectCast(ObjCallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Lic Premium As On : " & mWorkingDate.ToString("dd/MM/yyyy")
				DirectCast(ObjCallReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
				DirectCast(ObjCallReport.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                DirectCast(ObjCallReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date During :- " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")

			End If
			blnData = True
			GetUtilityReport = ObjCallReport.m_Report
			
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetUtilityReport", g_modName, True)
		End Try
	End Function
	

	''' <summary>
	''' Same pattern as GetPurpose, applied to the Sector code table: each English code appears
	''' once, with the current culture's description where one exists.
	''' </summary>
	Public Function GetSector() As DataTable
		Dim sSqlStr As String
		Dim culture As System.Globalization.CultureInfo
		Dim strCultureName As String = ""
		culture = System.Threading.Thread.CurrentThread.CurrentUICulture
		strCultureName = culture.TextInfo.CultureName
		Try
			sSqlStr = " SELECT 0 as selected,a.Code as Code,ISNULL(b.Descr,a.Descr) AS Descr FROM Sector a LEFT OUTER JOIN Sector b " & _
						" ON a.Code=b.Code AND UPPER(b.LangID)='" & strCultureName.ToUpper & "' " & _
						" WHERE UPPER(a.LangID)='EN-US' Order By Code"
			
			GetSector = OpenDataTable(sSqlStr, "Sector", True)
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetSector", g_modName, True)
		End Try
	End Function
	
	''' <summary>
	''' Same pattern as GetPurpose, applied to Accountstatus. The result table is named after the
	''' source table, so callers can bind it by that name.
	''' </summary>
	Public Function GetAcStatus() As DataTable
		Dim sSqlStr As String
		Dim culture As System.Globalization.CultureInfo
		Dim strCultureName As String = ""
		culture = System.Threading.Thread.CurrentThread.CurrentUICulture
		strCultureName = culture.TextInfo.CultureName
		Try
			sSqlStr = " SELECT 0 as selected,a.Code as Code,ISNULL(b.Descr,a.Descr) AS Descr FROM Accountstatus a LEFT OUTER JOIN Accountstatus b " & _
						" ON a.Code=b.Code AND UPPER(b.LangID)='" & strCultureName.ToUpper & "' " & _
						" WHERE UPPER(a.LangID)='EN-US' Order By Code"
			GetAcStatus = OpenDataTable(sSqlStr, "Accountstatus", True)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetAcStatus", g_modName, True)
		End Try
	End Function
	
End Class
