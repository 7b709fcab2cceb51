' Builds a Crystal Reports day-book scroll report from the result sets of the stored procedure
' lanvovex_REPGetScrollBr. GetScrollBR_SP loads report 235, passes every filter to the procedure,
' and fills the report's data sources and text objects from the tables that come back. The first
' table feeds the main report. Optional second and third tables feed the account-wise and
' record-wise summary subreports. They also become fixed-width text in formula fields. The ByRef
' flag blndata tells the caller whether a usable report came back, and the Finally block uses the
' same flag to decide whether to close the report or hand it over open.
#Region "Imports"

Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Imports System
Imports System.Data
Imports System.Math
Imports System.Data.SqlClient
Imports System.Transactions

Imports Solroza.Banking.CBS.Enums.EnumModBranch
Imports Solroza.Banking.CBS.Enums.EnumModAccount
Imports Solroza.Banking.CBS.Enums.EnumModLoan
Imports Solroza.Banking.CBS.Enums.EnumCBSData.DayBookReports
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.ReportTypeEnum

#End Region

Partial Public Class clsReport5
	Inherits clsCommon


	Private Function GetScrollBR_SP(ByRef blndata As Boolean, ByVal Fromuser As Integer, ByVal touser As Integer, ByVal Fusernm As String, ByVal Tousernm As String, ByVal TrnType As Integer, ByVal DeptStatus As Integer, ByVal DeptSelection As Integer, ByVal DeptVal As Integer, ByVal DeptName As String, ByVal pFromCurrency As String, ByVal pToCurrency As String, ByVal mMonthly As Boolean, ByVal mAccountwise As Int16, ByVal mSAmt As Decimal, ByVal mEAmt As Decimal, ByVal mSacno As Double, ByVal mEacno As Double, ByVal mSRec As Double, ByVal mERec As Double, ByVal mRepind As Int16, ByVal mTerminal As Int16, ByVal mDetail As Int16, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal mSelType As Int16, ByVal mSDate As Date, ByVal mEDate As Date, ByVal Userid As String, ByVal TerminalId As Integer, Optional ByVal pDayEB As Integer = 0, Optional ByVal sScrollId As Long = 0, Optional ByVal eScrollId As Long = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

		Dim ds As DataSet = Nothing
		Dim dt, dt1 As DataTable
		Dim ValArray() As SqlClient.SqlParameter

		Dim strHead, mHead, strbr, strbr1, strUser1 As String
		Dim rowcr As DataRow, rowdr As DataRow
		Dim objDayBookReport As clsCallReport

		Try

			blndata = False

			objDayBookReport = New clsCallReport

			' If the report definition cannot be loaded, the method returns Nothing with blndata
			' still False, and Finally closes whatever report object exists.
			If objDayBookReport.GetReport(235, EnumClass.RptFileTypeEnum.RPT, True) = False Then
				Return Nothing
			End If

			' Twenty-eight slots, 0 to 27. The parameter names must match the procedure's. The
			' last slot is the procedure's return value rather than an input.
			ReDim ValArray(27)
			ValArray(0) = GetDBParameterWithoutCMD("@FromUser", System.Data.DbType.Int32, Fromuser, ParameterDirection.Input)
			ValArray(1) = GetDBParameterWithoutCMD("@ToUser", System.Data.DbType.Int32, touser, ParameterDirection.Input)

			ValArray(2) = GetDBParameterWithoutCMD("@TrnType", System.Data.DbType.Int32, TrnType, ParameterDirection.Input)
			ValArray(3) = GetDBParameterWithoutCMD("@DeptStatus", System.Data.DbType.Int32, DeptStatus, ParameterDirection.Input)
			ValArray(4) = GetDBParameterWithoutCMD("@DeptSelection", System.Data.DbType.Int32, DeptSelection, ParameterDirection.Input)
			ValArray(5) = GetDBParameterWithoutCMD("@DeptVal", System.Data.DbType.Int32, DeptVal, ParameterDirection.Input)

			ValArray(6) = GetDBParameterWithoutCMD("@pFromCurrency", System.Data.DbType.String, pFromCurrency, ParameterDirection.Input)
			ValArray(7) = GetDBParameterWithoutCMD("@pToCurrency", System.Data.DbType.String, pToCurrency, ParameterDirection.Input)
			ValArray(8) = GetDBParameterWithoutCMD("@mMonthly", System.Data.DbType.Boolean, mMonthly, ParameterDirection.Input)
			ValArray(9) = GetDBParameterWithoutCMD("@mAccountwise", System.Data.DbType.Boolean, mAccountwise, ParameterDirection.Input)
			ValArray(10) = GetDBParameterWithoutCMD("@mSAmt", System.Data.DbType.Currency, mSAmt, ParameterDirection.Input)
			ValArray(11) = GetDBParameterWithoutCMD("@mEAmt", System.Data.DbType.Currency, mEAmt, ParameterDirection.Input)
			ValArray(12) = GetDBParameterWithoutCMD("@mSacno", System.Data.DbType.Int64, mSacno, ParameterDirection.Input)
			ValArray(13) = GetDBParameterWithoutCMD("@mEacno", System.Data.DbType.Int64, mEacno, ParameterDirection.Input)
			ValArray(14) = GetDBParameterWithoutCMD("@mSRec", System.Data.DbType.Int64, mSRec, ParameterDirection.Input)
			ValArray(15) = GetDBParameterWithoutCMD("@mERec", System.Data.DbType.Int64, mERec, ParameterDirection.Input)
			ValArray(16) = GetDBParameterWithoutCMD("@mRepind", System.Data.DbType.Int16, mRepind, ParameterDirection.Input)
			ValArray(17) = GetDBParameterWithoutCMD("@mTerminal", System.Data.DbType.Int32, mTerminal, ParameterDirection.Input)
			ValArray(18) = GetDBParameterWithoutCMD("@mDetail", System.Data.DbType.Int16, mDetail, ParameterDirection.Input)
			ValArray(19) = GetDBParameterWithoutCMD("@mWorkingDate", System.Data.DbType.Date, mWorkingDate, ParameterDirection.Input)
			ValArray(20) = GetDBParameterWithoutCMD("@mBranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
			ValArray(21) = GetDBParameterWithoutCMD("@mSelType", System.Data.DbType.Int16, mSelType, ParameterDirection.Input)
			ValArray(22) = GetDBParameterWithoutCMD("@mSDate", System.Data.DbType.Date, mSDate, ParameterDirection.Input)
			ValArray(23) = GetDBParameterWithoutCMD("@mEDate", System.Data.DbType.Date, mEDate, ParameterDirection.Input)
			ValArray(24) = GetDBParameterWithoutCMD("@pDayEB", System.Data.DbType.Int32, pDayEB, ParameterDirection.Input)
			ValArray(25) = GetDBParameterWithoutCMD("@sScrollId", System.Data.DbType.Double, sScrollId, ParameterDirection.Input)
			ValArray(26) = GetDBParameterWithoutCMD("@eScrollId", System.Data.DbType.Double, eScrollId, ParameterDirection.Input)
			ValArray(27) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

			ds = OpenDataSetWithStoredProc("lanvovex_REPGetScrollBr", ValArray, 0)
			' A missing DataSet or one with no tables is treated as no data, so the caller gets
			' Nothing and blndata stays False.
			If IsNothing(ds) OrElse ds.Tables.Count = 0 Then
				Return Nothing
			End If

			' The heading fragment depends on the selection type. For example, mSelType 0 gives "
			' All Combine  As On <date>" and mSelType 3 gives " For 3 As On <date>".
			If mSelType = 0 Then
				mHead = " All Combine "
			Else
				mHead = " For " & mSelType
			End If
			mHead = mHead & " As On " & GetDateStringForSQL(mWorkingDate, False)
			' Maps the report indicator to a title prefix: 1 Credit Cash, 2 Credit Transfer, 3
			' Credit Clearing, 4 Debit Cash, 6 Debit Clearing. Any other value, such as 5 or 0,
			' falls through to Debit Transfer.
			If mRepind = 1 Then
				strUser1 = "Credit Cash " & mHead
			ElseIf mRepind = 3 Then
				strUser1 = "Credit Clearing " & mHead
			ElseIf mRepind = 2 Then
				strUser1 = "Credit Transfer " & mHead

			ElseIf mRepind = 4 Then
				strUser1 = "Debit Cash " & mHead
			ElseIf mRepind = 6 Then
				strUser1 = "Debit Clearing " & mHead
			Else
				strUser1 = "Debit Transfer " & mHead

			End If

			dt = ds.Tables(0)
			' An empty main table means nothing to print, so Nothing is returned and Finally
			' closes the report.
			If IsNothing(dt) OrElse dt.Rows.Count = 0 Then
				blndata = False
				Return Nothing
			Else
				If ds.Tables.Count > 1 Then

					dt1 = ds.Tables(1)
				Else
					dt1 = Nothing
				End If

				' The account summary subreport is bound even when the second table is absent, in
				' which case its source is Nothing.
				objDayBookReport.m_Report.Subreports("AccountSummaryA4").Database.Tables(0).SetDataSource(dt1)
				If Not (dt1 Is Nothing) AndAlso dt1.Rows.Count > 0 Then
					With dt1
						For Each rowcr In dt1.Rows
							' Each line is built as fixed-width columns. Column 3 is padded or cut
							' to 5 characters and column 2 to 30. Then come the currency code, the
							' count in column 4 right-aligned in 5, and the amount in column 0
							' right-aligned in 15. For example, an amount of 1234.5 prints as
							' "1234.50" after eight spaces.
							strbr = Left((rowcr.Item(3) + Space(5)), 5) & " " & Left((rowcr.Item(2) + Space(30)), 30)
							strbr1 = " -" & rowcr("currencycode") & Right(Space(5) & Support.Format(rowcr.Item(4), "0"), 5) & " " & Right(Space(15) & Support.Format(rowcr.Item(0), "#0.00"), 15)

							strHead = strHead & strbr & strbr1 & vbCrLf
						Next
						objDayBookReport.m_Report.DataDefinition.FormulaFields("AcSummary").Text = getlinebreak(strHead)
					End With
				Else
					objDayBookReport.m_Report.DataDefinition.FormulaFields("AcSummary").Text = ""
				End If

				' The buffers are cleared so the record summary does not start with the account
				' summary text.
				strbr = ""
				strbr1 = ""
				strHead = ""
				'Record Summary
				If ds.Tables.Count > 2 Then

					dt1 = ds.Tables(2)
				Else
					dt1 = Nothing
				End If
				' The same pattern as the account summary, but read from the third table. Its
				' lines start with a 30-character label from column 1, with the count in column 2
				' and the amount in column 0.
				objDayBookReport.m_Report.Subreports("RecordwiseSummaryA4").Database.Tables(0).SetDataSource(dt1)
				If Not (dt1 Is Nothing) AndAlso dt1.Rows.Count > 0 Then
					With dt1
						For Each rowdr In dt1.Rows
							strbr = Left((rowdr.Item(1) + Space(30)), 30)
							strbr1 = " -" & rowdr("currencycode") & Right(Space(5) & Support.Format(rowdr.Item(2), "0"), 5) & " " & Right(Space(15) & Support.Format(rowdr.Item(0), "0.00"), 15)

							strHead = strHead & strbr & strbr1 & vbCrLf
						Next
					End With
					objDayBookReport.m_Report.DataDefinition.FormulaFields("TrnSummary").Text = getlinebreak(strHead)

				Else
					objDayBookReport.m_Report.DataDefinition.FormulaFields("TrnSummary").Text = ""

				End If


				' The title always states the account range. The date range is added only for
				' monthly reports.
				strUser1 = strUser1 & " For Account Between " & mSacno & " And " & mEacno
				If mMonthly = True Then
					strUser1 = strUser1 & " And Date From : " & GetDateStringForSQL(mSDate, False) & " To : " & GetDateStringForSQL(mEDate, False)
				End If
				' A terminal value equal to HOBRANCHCODE is shown as covering all terminals; any
				' other value is printed as the terminal number.
				If mTerminal = HOBRANCHCODE Then
					strUser1 = strUser1 & ", For All Terminals"
				Else
					strUser1 = strUser1 & ", For Terminal No: " & mTerminal

				End If

				' All header text objects are set in this inner block. Any exception raised here,
				' such as a missing object name, is caught and ignored, so the report is still
				' bound and returned.
				Try
					CType(objDayBookReport.m_Report.ReportDefinition.ReportObjects.Item("txtbk"), TextObject).Text = gStrRepHeader
					CType(objDayBookReport.m_Report.ReportDefinition.ReportObjects.Item("txtuser"), TextObject).Text = "User ID : " & Userid & "/" & TerminalId
					' The header shows the operating date passed in, beside the machine's current
					' date and time.
					CType(objDayBookReport.m_Report.ReportDefinition.ReportObjects.Item("Text11"), TextObject).Text = "Oper Dt:" & mWorkingDate.ToString("dd/MM/yyyy") & " Sys Dt:" & Today.ToString("dd/MM/yyyy") & " - " & TimeOfDay.ToString("HH:mm")
					CType(objDayBookReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = strUser1
					' Only indicator 6 (debit clearing) labels the reference column as a scroll
					' id; every other indicator labels it as a token id.
					If mRepind = 6 Then
						CType(objDayBookReport.m_Report.ReportDefinition.ReportObjects.Item("Text9"), TextObject).Text = "Scroll Id"
					Else
						CType(objDayBookReport.m_Report.ReportDefinition.ReportObjects.Item("Text9"), TextObject).Text = "Token Id"
					End If

					If mDetail <> 1 Then
						CType(objDayBookReport.m_Report.ReportDefinition.ReportObjects.Item("txtbk"), TextObject).Text = gStrRepHeader
						CType(objDayBookReport.m_Report.ReportDefinition.ReportObjects.Item("txtuser"), TextObject).Text = "User ID : " & Userid & "/" & TerminalId
						CType(objDayBookReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = strUser1
					End If

				Catch ex As Exception

				End Try


				' The main report is bound to the first table after the subreports and formula
				' fields have been set up.
				objDayBookReport.m_Report.Database.Tables(0).SetDataSource(dt)

			End If
			' This is reached only after the main table was bound. Setting the flag here also
			' stops Finally from closing the report that is about to be returned.
			blndata = True
			Return objDayBookReport.m_Report


		Catch ex As Exception
			' Errors are wrapped by LANVOVEXError with this method's name and rethrown. Because
			' blndata is still False at that point, Finally closes the report.
			Throw (LANVOVEXError(ex, "GetScrollBR_SP", g_modName, True))

		Finally

			' The DataTables and DataSet are cleared and disposed on every exit path, including
			' the successful one.
			If Not IsNothing(dt) Then
				dt.Clear()
				dt.Dispose()
				dt = Nothing
			End If

			If Not IsNothing(dt1) Then
				dt1.Clear()
				dt1.Dispose()
				dt1 = Nothing
			End If

			If Not IsNothing(ds) Then
				ds.Clear()
				ds.Dispose()
				ds = Nothing
			End If

			' The report is closed and disposed only when it is not being handed to the caller. On
			' success the caller owns the open ReportDocument.
			If Not blndata AndAlso Not IsNothing(objDayBookReport) AndAlso Not IsNothing(objDayBookReport.m_Report) Then
				objDayBookReport.m_Report.Close()
				objDayBookReport.m_Report.Dispose()
			End If

			objDayBookReport = Nothing

		End Try

	End Function
End Class
