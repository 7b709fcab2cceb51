' Builds the Crystal scroll report. GetScroll_SP loads report 78 through clsCallReport, runs a
' stored procedure with 27 input parameters plus a return value, and binds its result sets to the
' report. Table 0 feeds the main report. Table 1 feeds the AccountSummaryA4 subreport and the
' strA/cSummary formula, and table 2 feeds the RecordwiseSummaryA4 subreport and the strTrnSummary
' formula. A title built from mRepind, the selection, the account range, the optional date range
' and the terminal is written into header text objects. The caller gets the report document back,
' plus a ByRef flag that says whether data was bound.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data

Imports System.Linq

Imports System.Transactions


Imports Solroza.Banking.CBS.Enums.EnumClass
Imports VB = Microsoft.VisualBasic

Partial Public Class clsReport5
    Inherits clsCommon

#Region "Reports"

#Region " Reports Functions"

    ''' <summary>
    ''' Returns Nothing, leaving blndata False, when the report cannot be loaded or the procedure
    ''' returns no dataset or no tables. Otherwise it returns the populated m_Report with blndata
    ''' True. The optional pDayEB, sScrollId and eScrollId default to 0 and are passed to the
    ''' procedure unchanged.
    ''' </summary>
    Private Function GetScroll_SP(ByRef blndata As Boolean, ByVal Fromuser As Integer, ByVal touser As Integer, _
                               ByVal Fusernm As String, ByVal Tousernm As String, ByVal TrnType As Integer, ByVal DeptStatus As Integer, _
                               ByVal DeptSelection As Integer, ByVal DeptVal As Integer, ByVal DeptName As String, _
                               ByVal pFromCurrency As String, ByVal pToCurrency As String, ByVal mMonthly As Boolean, _
                               ByVal mAccountwise As Int16, ByVal mSAmt As Decimal, ByVal mEAmt As Decimal, _
                               ByVal mSacno As Double, ByVal mEacno As Double, _
                               ByVal mSRec As Double, ByVal mERec As Double, ByVal mRepind As Int16, ByVal mTerminal As Int16, _
                               ByVal mDetail As Int16, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, _
                               ByVal mSelType As Int16, ByVal mSDate As Date, ByVal mEDate As Date, ByVal Userid As String, _
                               ByVal TerminalId As Integer, Optional ByVal pDayEB As Int32 = 0, Optional ByVal sScrollId As Long = 0, Optional ByVal eScrollId As Long = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim objCallReport As clsCallReport

        Dim dsData As System.Data.DataSet
        Dim dtData As System.Data.DataTable = Nothing
        Dim dtSummary As System.Data.DataTable = Nothing

        Dim dtData_1, dtData_2, strRepTitle As String

        Try
            ' Reset first, so every early Return Nothing and every thrown exception leaves the
            ' caller's flag False.
            blndata = False
            objCallReport = New clsCallReport
            ' Stops before any database work if clsCallReport cannot load the report; its m_Report
            ' is the object that every binding below writes into.
            If objCallReport.GetReport(78, RptFileTypeEnum.rptFileCrystalReport, True) = False Then Return Nothing

            ' Indexes 0 to 27 give 28 slots: 27 inputs, with the return-value parameter in the
            ' last slot.
            Dim ObjSqlParameters(27) As SqlParameter
            ObjSqlParameters(0) = GetDBParameterWithoutCMD("@FromUser", System.Data.DbType.Int32, Fromuser, ParameterDirection.Input)
            ObjSqlParameters(1) = GetDBParameterWithoutCMD("@ToUser", System.Data.DbType.Int32, touser, ParameterDirection.Input)
            ObjSqlParameters(2) = GetDBParameterWithoutCMD("@TrnType", System.Data.DbType.Int32, TrnType, ParameterDirection.Input)
            ObjSqlParameters(3) = GetDBParameterWithoutCMD("@DeptStatus", System.Data.DbType.Int32, DeptStatus, ParameterDirection.Input)
            ObjSqlParameters(4) = GetDBParameterWithoutCMD("@DeptSelection", System.Data.DbType.Int32, DeptSelection, ParameterDirection.Input)
            ObjSqlParameters(5) = GetDBParameterWithoutCMD("@DeptVal", System.Data.DbType.Int32, DeptVal, ParameterDirection.Input)
            ObjSqlParameters(6) = GetDBParameterWithoutCMD("@pFromCurrency", System.Data.DbType.String, pFromCurrency, ParameterDirection.Input)
            ObjSqlParameters(7) = GetDBParameterWithoutCMD("@pToCurrency", System.Data.DbType.String, pToCurrency, ParameterDirection.Input)
            ObjSqlParameters(8) = GetDBParameterWithoutCMD("@mMonthly", System.Data.DbType.Boolean, mMonthly, ParameterDirection.Input)
            ObjSqlParameters(9) = GetDBParameterWithoutCMD("@mAccountwise", System.Data.DbType.Boolean, mAccountwise, ParameterDirection.Input)
            ObjSqlParameters(10) = GetDBParameterWithoutCMD("@mSAmt", System.Data.DbType.Currency, mSAmt, ParameterDirection.Input)
            ObjSqlParameters(11) = GetDBParameterWithoutCMD("@mEAmt", System.Data.DbType.Currency, mEAmt, ParameterDirection.Input)
            ObjSqlParameters(12) = GetDBParameterWithoutCMD("@mSacno", System.Data.DbType.Int64, mSacno, ParameterDirection.Input)
            ObjSqlParameters(13) = GetDBParameterWithoutCMD("@mEacno", System.Data.DbType.Int64, mEacno, ParameterDirection.Input)
            ObjSqlParameters(14) = GetDBParameterWithoutCMD("@mSRec", System.Data.DbType.Int64, mSRec, ParameterDirection.Input)
            ObjSqlParameters(15) = GetDBParameterWithoutCMD("@mERec", System.Data.DbType.Int64, mERec, ParameterDirection.Input)
            ObjSqlParameters(16) = GetDBParameterWithoutCMD("@mRepind", System.Data.DbType.Int16, mRepind, ParameterDirection.Input)
            ObjSqlParameters(17) = GetDBParameterWithoutCMD("@mTerminal", System.Data.DbType.Int32, mTerminal, ParameterDirection.Input)
            ObjSqlParameters(18) = GetDBParameterWithoutCMD("@mDetail", System.Data.DbType.Int16, mDetail, ParameterDirection.Input)
            ObjSqlParameters(19) = GetDBParameterWithoutCMD("@mWorkingDate", System.Data.DbType.Date, mWorkingDate, ParameterDirection.Input)
            ObjSqlParameters(20) = GetDBParameterWithoutCMD("@mBranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
            ObjSqlParameters(21) = GetDBParameterWithoutCMD("@mSelType", System.Data.DbType.Int16, mSelType, ParameterDirection.Input)
            ObjSqlParameters(22) = GetDBParameterWithoutCMD("@mSDate", System.Data.DbType.Date, mSDate, ParameterDirection.Input)
            ObjSqlParameters(23) = GetDBParameterWithoutCMD("@mEDate", System.Data.DbType.Date, mEDate, ParameterDirection.Input)
            ObjSqlParameters(24) = GetDBParameterWithoutCMD("@pDayEB", System.Data.DbType.Int32, pDayEB, ParameterDirection.Input)
            ObjSqlParameters(25) = GetDBParameterWithoutCMD("@sScrollId", System.Data.DbType.Double, sScrollId, ParameterDirection.Input)
            ObjSqlParameters(26) = GetDBParameterWithoutCMD("@eScrollId", System.Data.DbType.Double, eScrollId, ParameterDirection.Input)
            ObjSqlParameters(27) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

            ' The procedure may return up to three result sets. Only table 0 is required; tables 1
            ' and 2 are optional summaries, checked by table count further down.
            dsData = OpenDataSetWithStoredProc("lanvovex_REPGetScroll", ObjSqlParameters, 0)

            ' A missing dataset or an empty table collection is treated as "no report" rather than
            ' as an error.
            If IsNothing(dsData) = True OrElse dsData.Tables.Count = 0 Then Return Nothing
            dtData = dsData.Tables(0)

            ' dtData_1 is reused here as a title fragment. mSelType 0 gives " All Combine ", and
            ' any other value gives " For " plus the number, e.g. " For 2 ".
            If mSelType = 0 Then
                dtData_1 = " All Combine "
            Else
                dtData_1 = " For " & mSelType
            End If
            dtData_1 = dtData_1 & " As On " & mWorkingDate.ToString("dd/MM/yyyy")
            ' mRepind picks the label: 1 Credit Cash, 2 Credit Transfer, 3 Credit Clearing, 4
            ' Debit Cash, 6 Debit Clearing. Any other value, including 5 or 0, falls through to
            ' Debit Transfer. For example, mRepind 3 with mSelType 0 gives "Credit Clearing  All
            ' Combine  As On dd/MM/yyyy".
            If mRepind = 1 Then
                strRepTitle = "Credit Cash " & dtData_1
            ElseIf mRepind = 3 Then
                strRepTitle = "Credit Clearing " & dtData_1
            ElseIf mRepind = 2 Then
                strRepTitle = "Credit Transfer " & dtData_1
            ElseIf mRepind = 4 Then
                strRepTitle = "Debit Cash " & dtData_1
            ElseIf mRepind = 6 Then
                strRepTitle = "Debit Clearing " & dtData_1
            Else
                strRepTitle = "Debit Transfer " & dtData_1
            End If

            ' Table 1 is optional; when it is absent, Nothing is passed on to the subreport.
            If dsData.Tables.Count > 1 Then
                dtSummary = dsData.Tables(1)
            Else
                dtSummary = Nothing
            End If

            objCallReport.m_Report.Subreports("AccountSummaryA4").Database.Tables(0).SetDataSource(dtSummary)

            Dim strAccountSummary As String
            Dim strTrnSummary As String

            strAccountSummary = ""
            strTrnSummary = ""

            ' Builds a fixed-width text block, one line per summary row, for the strA/cSummary
            ' formula.
            If Not dtSummary Is Nothing AndAlso dtSummary.Rows.Count > 0 Then
                For Each rsldForm1 As DataRow In dtSummary.Rows

                    ' Column 3 is padded or cut to exactly 5 characters and column 2 to exactly
                    ' 30, so "AB" becomes "AB" followed by three spaces.
                    dtData_1 = Left(rsldForm1.Item(3) + Space(5), 5) & " " & Left(rsldForm1.Item(2) + Space(30), 30)
                    ' The currencycode column is read by name. Column 4 is formatted as a whole
                    ' number right-aligned in 10 characters, and column 0 with two decimals
                    ' right-aligned in 20. For example, 7 becomes nine spaces then "7", and 1500
                    ' becomes 13 spaces then "1500.00".
                    dtData_2 = rsldForm1.Item("currencycode") & Right(Space(10) + (VB6.Format(rsldForm1.Item(4), "0")), 10) & " " & Right(Space(20) + (VB6.Format(rsldForm1.Item(0), "0.00")), 20)

                    strAccountSummary = strAccountSummary & dtData_1 & dtData_2 & vbCrLf
                Next
                ' Lines joined with vbCrLf are passed through getlinebreak before being set as the
                ' formula text; when there are no rows, the formula is set to an empty string.
                objCallReport.m_Report.DataDefinition.FormulaFields("strA/cSummary").Text = getlinebreak(strAccountSummary)
            Else
                objCallReport.m_Report.DataDefinition.FormulaFields("strA/cSummary").Text = ""
            End If

            ' Working strings are cleared because strAccountSummary is reused below to build the
            ' record-wise block.
            dtData_1 = ""
            dtData_2 = ""
            strAccountSummary = ""
            ' Table 2 is handled the same way as table 1: it is optional, and Nothing is bound
            ' when it is absent.
            If dsData.Tables.Count > 2 Then
                dtSummary = dsData.Tables(2)
            Else
                dtSummary = Nothing
            End If
            objCallReport.m_Report.Subreports("RecordwiseSummaryA4").Database.Tables(0).SetDataSource(dtSummary)

            If Not dtSummary Is Nothing AndAlso dtSummary.Rows.Count > 0 Then
                For Each rsldForm1 As DataRow In dtSummary.Rows

                    ' Column 1 is padded or cut to 15 characters.
                    dtData_1 = Left(rsldForm1.Item(1) + Space(15), 15)
                    ' The count in column 2 is right-aligned in 5 characters and the amount in
                    ' column 0 in 15, so 12 becomes three spaces then "12".
                    dtData_2 = rsldForm1.Item("currencycode") & Right(Space(5) + (VB6.Format(rsldForm1.Item(2), "0")), 5) & " " & Right(Space(15) + (VB6.Format(rsldForm1.Item(0), "0.00")), 15)

                    strAccountSummary = strAccountSummary & dtData_1 & dtData_2 & vbCrLf
                Next
                objCallReport.m_Report.DataDefinition.FormulaFields("strTrnSummary").Text = getlinebreak(strAccountSummary)
            Else
                objCallReport.m_Report.DataDefinition.FormulaFields("strTrnSummary").Text = ""
            End If

            ' The account bounds are appended using the default text form of the Double values.
            strRepTitle = strRepTitle & " For Account Between " & mSacno & " And " & mEacno

            ' The date range is added only for monthly runs; otherwise mSDate and mEDate affect
            ' the procedure but not the title.
            If mMonthly = True Then
                strRepTitle = strRepTitle & " And Date From : " & GetDateStringForSQL(mSDate, False) & " To : " & GetDateStringForSQL(mEDate, False)
            End If
            ' A terminal value equal to HOBRANCHCODE is labelled "For All Terminals"; any other
            ' value is printed as a terminal number.
            If mTerminal = HOBRANCHCODE Then
                strRepTitle = strRepTitle & ", For All Terminals"
            Else
                strRepTitle = strRepTitle & ", For Terminal No: " & mTerminal
            End If
            ' Any exception while finding or setting these header text objects is ignored, so a
            ' template without one of them still returns a bound report.
            Try
                ' Area 1 section 0 holds the page header objects, which are looked up by name and
                ' cast to TextObject.
                DirectCast(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtbk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                DirectCast(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & Userid & "/" & TerminalId
                ' Stamps the machine's current date and time, not mWorkingDate.
                DirectCast(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text24"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")

                DirectCast(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strRepTitle & ", Taken As on " & mWorkingDate.ToString("dd/MM/yyyy")
                ' The column heading in area 2 reads "Token Id" only when mRepind is 4 and "Scroll
                ' Id" otherwise.
                If mRepind <> 4 Then
                    DirectCast(objCallReport.m_Report.ReportDefinition.Areas(2).Sections(0).ReportObjects("Text9"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Scroll Id"
                Else
                    DirectCast(objCallReport.m_Report.ReportDefinition.Areas(2).Sections(0).ReportObjects("Text9"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Token Id"
                End If

                ' When mDetail is not 1, the same three header objects are set again with the same
                ' values as above.
                If mDetail <> 1 Then
                    DirectCast(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtbk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strRepTitle & ", Taken As on " & mWorkingDate.ToString("dd/MM/yyyy")
                    DirectCast(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & Userid & "/" & TerminalId
                End If
            Catch ex As Exception
            End Try
            ' The main data is bound last, after the subreports and formulas, and the flag is set
            ' only once binding has finished.
            objCallReport.m_Report.Database.Tables(0).SetDataSource(dtData)
            blndata = True
            Return objCallReport.m_Report

        Catch ex As Exception
            ' Failures are wrapped with the method and module name and rethrown, so callers see an
            ' exception here rather than the Nothing returned for an empty result.
            Throw LANVOVEXError(ex, "GetScroll_SP", g_modName, True)
        Finally
            ' Runs on every exit path, dropping the clsCallReport reference and clearing and
            ' disposing whichever tables were assigned.
            objCallReport = Nothing
            If Not IsNothing(dtData) Then
                dtData.Clear()
                dtData.Dispose()
                dtData = Nothing
            End If

            If Not IsNothing(dtSummary) Then
                dtSummary.Clear()
                dtSummary.Dispose()
                dtSummary = Nothing
            End If
        End Try
    End Function

#End Region

#End Region

End Class
