' Builds a Crystal Reports register of accounts whose operative, in-operative or dormant status
' changed within a date range for one branch. The flow is linear. clsCallReport.GetReport must
' succeed first. Then a SQL query over the in-operative history is built and narrowed by report
' type and date. The rows are loaded with OpenDataTable, bound to the report's first table, and
' the page-header text objects are filled. BlnData tells the caller whether a populated report
' came back.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Transactions
Imports System.Data.OracleClient

Partial Public Class ClsReport2
	Inherits clsCommon
	''' <summary>
	''' BlnData is an output flag. It is False and the function returns Nothing when GetReport fails
	''' or the query finds no rows. It is True only when the loaded report is returned.
	''' </summary>
	Public Function GetAccountOperativeReport(ByRef BlnData As Boolean, ByVal mvrFromdate As Date, ByVal mvrTodate As Date, ByVal pRepType As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal terminalid As Integer, ByVal userid As String, Optional ByVal mShowSecondDate As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument
		
		Dim PSQL As New System.Text.StringBuilder
		Dim objclscallreport As New clsCallReport
		Dim RecordSource As New DataTable
		
		Try
			
			' All later steps depend on this call succeeding, because m_Report, which is bound and
			' returned below, belongs to objclscallreport.
			If objclscallreport.GetReport(9202, 1, True) Then
				
				
				' The base query inner-joins history, account master, accounts and account types.
				' LastOperationDate falls back to the opening date when it is null, and a null
				' IsDormant or FromDayBegin reads as 0. Accounts with status 9 are excluded, and
				' the marking user codes are turned into alpha codes by subqueries.
				PSQL.Append("SELECT ac.Actype, at.AlphaCode, am.Acno, ac.Name, " & GetIsNullForSQL() & "(am.LastOperationDate,ac.OpeningDate) as LastOperationDate, " & _
							" I.InOperativeSince, I.InOperativeMarkedOn, I.InOperativeUpto, " & _
							" at.InoperativePeriod, at.DormentPeriod, at.AccountName, at.CurrencyCode, " & _
							" am.ClearBalance, am.PendingClg, ac.BranchCode, " & GetIsNullForSQL() & _
							"(I.IsDormant,0) as IsDormant, I.OperativeMarkdOn," & GetIsNullForSQL() & _
							"(I.FromDayBegin,0) as FromDayBegin, I.InOperativeMarkedBy,(Select Alphacode from users where Code=I.InOperativeMarkedBy) as InOperMarkUser, I.OperativeMarkedBy,(Select Alphacode from users where Code=I.OperativeMarkedBy) as OperMarkUser " & _
							" FROM InOperativeAcHistory I, AccountMaster am, " & _
							" Accounts ac, AccountType at " & _
							" WHERE ac.Actype = at.Code AND ac.CurrencyCode = at.CurrencyCode  and I.AcNo=am.AcNo and am.Acno = ac.Acno and " & GetIsNullForSQL() & "(ac.Status, 0) <> 9 AND " & _
							"ac.BranchCode = " & mBranchCode & "")
				Dim strHeader As String
				' pRepType chooses the date column and the dormant flag. Types 1 and 2 filter on
				' OperativeMarkdOn, and types 3 and 4 on InOperativeMarkedOn. Odd types require
				' IsDormant=0 and even types require 1. For example, type 4 with 01/04 to 30/04
				' lists accounts marked dormant in that range.
				If pRepType = 1 Then
					strHeader = "In-operative to Operative Account Register For Operative Date Between " & mvrFromdate.ToString("dd/MM/yyyy") & " To " & mvrTodate.ToString("dd/MM/yyyy")
					PSQL.Append(" and I.OperativeMarkdOn between '" & GetDateStringForSQL(mvrFromdate, False) & "' and '" & GetDateStringForSQL(mvrTodate, False) & "' ")
					PSQL.Append(" and " & GetIsNullForSQL() & "(I.IsDormant,0)=0")
				ElseIf pRepType = 2 Then
					strHeader = "Dormant to Operative Account Register For Operative Date Between " & mvrFromdate.ToString("dd/MM/yyyy") & " To " & mvrTodate.ToString("dd/MM/yyyy")
					PSQL.Append(" and I.OperativeMarkdOn between '" & GetDateStringForSQL(mvrFromdate, False) & "' and '" & GetDateStringForSQL(mvrTodate, False) & "' ")
					PSQL.Append(" and " & GetIsNullForSQL() & "(I.IsDormant,0)=1")
				ElseIf pRepType = 3 Then
					strHeader = "Operative to In-operative Account Register For In-Operative Date Between " & mvrFromdate.ToString("dd/MM/yyyy") & " To " & mvrTodate.ToString("dd/MM/yyyy")
					PSQL.Append(" and I.InOperativeMarkedOn between '" & GetDateStringForSQL(mvrFromdate, False) & "' and '" & GetDateStringForSQL(mvrTodate, False) & "' ")
					PSQL.Append(" and " & GetIsNullForSQL() & "(I.IsDormant,0)=0")
				ElseIf pRepType = 4 Then
					strHeader = "Operative to Dormant Account Register For Dormant Date Between " & mvrFromdate.ToString("dd/MM/yyyy") & " To " & mvrTodate.ToString("dd/MM/yyyy")
					PSQL.Append(" and I.InOperativeMarkedOn between '" & GetDateStringForSQL(mvrFromdate, False) & "' and '" & GetDateStringForSQL(mvrTodate, False) & "' ")
					PSQL.Append(" and " & GetIsNullForSQL() & "(I.IsDormant,0)=1")
				End If
				
				' An extra branch condition is appended only when the branch is not the head
				' office.
				If mBranchCode <> HOBRANCHCODE Then
					PSQL.Append(" and ac.branchcode =" & mBranchCode)
				End If
				PSQL.Append(" ORDER BY ac.acno")
				' The final SQL is logged before it runs.
				AddToLog("GetAccountOperativeReport", PSQL.ToString)
				RecordSource = OpenDataTable(PSQL.ToString, "", True)
				
				If RecordSource.Rows.Count <= 0 Then
					BlnData = False
					GetAccountOperativeReport = Nothing
					Exit Function
				Else
					' Rows go to the report's first table, so the report's fields must match the
					' column names selected above.
					objclscallreport.m_Report.Database.Tables(0).SetDataSource(RecordSource)
					' Header objects are found by name. Any failure here is swallowed, so a
					' missing object still lets the report be returned.
					Try
						CType(objclscallreport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
						CType(objclscallreport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strHeader
						CType(objclscallreport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
						CType(objclscallreport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & VB.Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
					Catch ex As Exception
					End Try
				End If
			Else
				'No report permission
				BlnData = False
				GetAccountOperativeReport = Nothing
				Exit Function
			End If
			
			BlnData = True
			GetAccountOperativeReport = objclscallreport.m_Report
			
		Catch ex As Exception
			' Errors are wrapped by LANVOVEXError and rethrown, so the caller gets an exception
			' rather than BlnData False.
			Throw LANVOVEXError(ex, "GetAccountOperativeReport", g_modName, True)
		Finally
            ' This cleanup runs on every exit path, including the early Exit Function returns
            ' above.
            If RecordSource IsNot Nothing Then
                RecordSource.Clear()
                RecordSource.Dispose()
                RecordSource = Nothing
            End If

            objclscallreport = Nothing
        End Try

    End Function

End Class
