' Builds a Crystal Reports document for credit clearing transactions from the result sets of one
' stored procedure call. The single method loads the report template through clsCallReport and
' passes the caller's filters as 26 SQL parameters. It binds the first result set to the main
' report and the second and third to two subreports. It then builds the title, header texts and
' two fixed-width summary strings from those sets, and sets the title and summaries on the
' report's text objects and formula fields. The caller reads the ByRef flag to learn whether a
' document was produced.
Imports System.Data.SqlClient
Imports System.Transactions
Imports System.Web

Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Imports Solroza.Banking.CBS.CBSData.CBSCommon
Imports Solroza.Banking.CBS.CBSData.CBSCommon.ReportType
Imports Solroza.Banking.CBS.CBSData.CBSCommon.CBSDataSource
Imports Solroza.Banking.CBS.CBSData.ReportRelated.Report

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

#Region "Class clsReport5"

Partial Public Class clsReport5
    Inherits clsCommon

#Region " Crystal Report "


    ''' <summary>
    ''' Returns the populated report, or Nothing when the template cannot be loaded or the procedure
    ''' yields no tables. blndata is False on entry to the Try and becomes True only after every
    ''' step has succeeded.
    ''' </summary>
    Public Function GetCreditClearing_SP(ByRef blndata As Boolean, ByVal Fromuser As Integer, ByVal touser As Integer, ByVal Fusernm As String, ByVal Tousernm As String, ByVal TrnType As Integer, _
                   ByVal DeptStatus As Integer, ByVal DeptSelection As Integer, ByVal DeptVal As Integer, ByVal DeptName As String, _
                    ByVal pFromCurrency As String, ByVal pToCurrency As String, _
                    ByVal mSacno As Double, ByVal mEacno As Double, _
                    ByVal mSAmt As Double, ByVal mEAmt As Double, _
                    ByVal mClgTypeCond As String, ByVal mintClgType As Short, _
                    ByVal mMonthly As Boolean, ByVal BookingCreditNormal As Short, _
                    ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, _
                    ByRef mDateStr As String, ByVal mAccountwise As Short, _
                    ByVal mSRec As Double, ByVal mERec As Double, _
                    ByVal mSMonth As Object, ByVal mEMonth As Object, _
                    ByVal mSelType As Short, ByVal mTerminal As Short, _
                    ByVal mDetail As Short, ByVal Userid As String, ByVal TerminalId As Integer, _
                    Optional ByVal mblnBnkWiseTotal As Boolean = False, _
                    Optional ByVal mblnAcWise As Boolean = False, _
                    Optional ByVal mblnTrnTypeWise As Boolean = False, _
                    Optional ByVal mblnBankWise As Boolean = False, _
                    Optional ByVal pDayEB As Integer = 0, Optional ByVal pIncludeOtherBranchChq As Boolean = False _
                                   ) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim dsReports As DataSet
        Dim oDt As New DataTable
        Dim oDtSummary As New DataTable
        Dim objCallReport As clsCallReport
        Dim strReportTitle As String
        Dim SysDatetime As String
        Dim strString As String
        Dim TrnCount As Integer = 0
        Dim TrnTotal As Double = 0
        Dim mClgCodeCondSummary As String
        Dim mClgcode As String
        Dim mClgtype As String
        Dim dbParams0() As System.Data.SqlClient.SqlParameter
        Dim objsqlsrv As clsSqlServer

        objCallReport = New clsCallReport
        strReportTitle = ""
        Dim strTrnSummary As String = ""
        Dim mSmall As String = ""
        Dim clginfo As String = ""
        Dim mClgcodeDesc As String
        Dim mClgtypeDesc As String
        Dim mClgSubTypeDesc As String
        Dim acsInfo As String

        mClgcode = ""
        mClgtype = ""
        SysDatetime = ""
        objsqlsrv = New clsSqlServer
        mClgcodeDesc = ""
        mClgtypeDesc = ""
        mClgSubTypeDesc = ""
        acsInfo = ""

        Try

            blndata = False

            ' If loading the template fails, the function returns Nothing at once and blndata
            ' stays False.
            If Not objCallReport.GetReport(46, RptFileTypeEnum.rptFile_Active, True) Then GetCreditClearing_SP = Nothing : Exit Function

            ' In VB the bound is the upper index, so this array holds 26 slots, indexes 0 through
            ' 25, one for each parameter set below.
            dbParams0 = New System.Data.SqlClient.SqlParameter(25) {}

            dbParams0(0) = GetDBParameterWithoutCMD("@FromUser", System.Data.DbType.Int32, Fromuser, ParameterDirection.Input)
            dbParams0(1) = GetDBParameterWithoutCMD("@ToUser", System.Data.DbType.Int32, touser, ParameterDirection.Input)
            dbParams0(2) = GetDBParameterWithoutCMD("@DeptStatus", System.Data.DbType.Int32, DeptStatus, ParameterDirection.Input)
            dbParams0(3) = GetDBParameterWithoutCMD("@DeptSelection", System.Data.DbType.Int32, DeptSelection, ParameterDirection.Input)
            dbParams0(4) = GetDBParameterWithoutCMD("@DeptVal", System.Data.DbType.Int32, DeptVal, ParameterDirection.Input)
            dbParams0(5) = GetDBParameterWithoutCMD("@pFromCurrency", System.Data.DbType.String, pFromCurrency, ParameterDirection.Input)
            dbParams0(6) = GetDBParameterWithoutCMD("@pToCurrency", System.Data.DbType.String, pToCurrency, ParameterDirection.Input)
            dbParams0(7) = GetDBParameterWithoutCMD("@mSacno", System.Data.DbType.Int64, mSacno, ParameterDirection.Input)
            dbParams0(8) = GetDBParameterWithoutCMD("@mEacno", System.Data.DbType.Int64, mEacno, ParameterDirection.Input)
            dbParams0(9) = GetDBParameterWithoutCMD("@mSAmt", System.Data.DbType.Currency, mSAmt, ParameterDirection.Input)
            dbParams0(10) = GetDBParameterWithoutCMD("@mEAmt", System.Data.DbType.Currency, mEAmt, ParameterDirection.Input)
            dbParams0(11) = GetDBParameterWithoutCMD("@mMonthly", System.Data.DbType.Boolean, mMonthly, ParameterDirection.Input)
            dbParams0(12) = GetDBParameterWithoutCMD("@BookingCreditNormal", System.Data.DbType.Int32, BookingCreditNormal, ParameterDirection.Input)
            dbParams0(13) = GetDBParameterWithoutCMD("@mWorkingDate", System.Data.DbType.Date, mWorkingDate, ParameterDirection.Input)
            dbParams0(14) = GetDBParameterWithoutCMD("@mBranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
            dbParams0(15) = GetDBParameterWithoutCMD("@mAccountwise", System.Data.DbType.Int16, mAccountwise, ParameterDirection.Input)
            dbParams0(16) = GetDBParameterWithoutCMD("@mSRec", System.Data.DbType.Int64, mSRec, ParameterDirection.Input)
            dbParams0(17) = GetDBParameterWithoutCMD("@mERec", System.Data.DbType.Int64, mERec, ParameterDirection.Input)
            dbParams0(18) = GetDBParameterWithoutCMD("@mSMonth", System.Data.DbType.Date, mSMonth, ParameterDirection.Input)
            dbParams0(19) = GetDBParameterWithoutCMD("@mEMonth", System.Data.DbType.Date, mEMonth, ParameterDirection.Input)
            dbParams0(20) = GetDBParameterWithoutCMD("@mSelType", System.Data.DbType.Int16, mSelType, ParameterDirection.Input)
            dbParams0(21) = GetDBParameterWithoutCMD("@mTerminal", System.Data.DbType.Int32, mTerminal, ParameterDirection.Input)
            dbParams0(22) = GetDBParameterWithoutCMD("@mDetail", System.Data.DbType.Int16, mDetail, ParameterDirection.Input)
            dbParams0(23) = GetDBParameterWithoutCMD("@pDayEB", System.Data.DbType.Int32, pDayEB, ParameterDirection.Input)
            dbParams0(24) = GetDBParameterWithoutCMD("@pIncludeOtherBranchChq", System.Data.DbType.Boolean, pIncludeOtherBranchChq, ParameterDirection.Input)
            ' The last slot is a return-value parameter, not an input, so it takes a placeholder
            ' value of 0.
            dbParams0(25) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
            dsReports = OpenDataSetWithStoredProc("lanvovex_REPGetCreditClearing", dbParams0, 0)
            ' A missing DataSet or one with no tables gives Nothing rather than an empty report.
            ' blndata remains False.
            If IsNothing(dsReports) OrElse dsReports.Tables.Count = 0 Then GetCreditClearing_SP = Nothing : Exit Function
            oDt = dsReports.Tables(0)
            ' The first result set feeds the detail rows of the main report.
            objCallReport.m_Report.Database.Tables(0).SetDataSource(oDt)
            strReportTitle = "Credit Clearing "


            ' The booking qualifier is added only for non-monthly reports. BookingCreditNormal 3,
            ' 1 and 2 add Clearing, Booking and Normal-Posted, and any other value adds nothing.
            If Not mMonthly Then
                If BookingCreditNormal = 3 Then
                    strReportTitle += " (Clearing) "
                ElseIf BookingCreditNormal = 1 Then
                    strReportTitle = strReportTitle + " (Booking) "
                ElseIf BookingCreditNormal = 2 Then
                    strReportTitle = strReportTitle + " (Normal-Posted) "
                End If
            End If

            ' A clearing type outside 1 to 6 adds no name. For example, mMonthly False,
            ' BookingCreditNormal 1 and mintClgType 2 give "Credit Clearing  (Booking) Second
            ' Clearing".
            Select Case mintClgType
                Case 1
                    strReportTitle += "Normal Clearing"
                Case 2
                    strReportTitle += "Second Clearing"
                Case 3
                    strReportTitle += "High Value Clearing"
                Case 4
                    strReportTitle += "Instrument Clearing"
                Case 5
                    strReportTitle += "Special Clearing"
                Case 6
                    strReportTitle += "Return Clearing"
            End Select

            ' mWorkingDate is joined with the default Date-to-string conversion here, unlike the
            ' dd/MM/yyyy format applied when the title is placed on the report.
            strReportTitle = strReportTitle & " As on Date " & mWorkingDate & " For Account Between " & mSacno & " And " & mEacno
            strReportTitle = strReportTitle & " And Date Selected is " & mDateStr



            ' A terminal number equal to HOBRANCHCODE is read as all terminals, and any other
            ' value is printed as a specific terminal.
            If mTerminal = HOBRANCHCODE Then
                strReportTitle += ", For All Terminals"
            Else
                strReportTitle = strReportTitle & ", For Terminal No: " & mTerminal
            End If
            Dim mClearingType As String
            ' The label is added only when the summary condition is non-empty. After trimming,
            ' "(1)" through "(6)" map to names, and any other text takes the catch-all label.
            If mClgCodeCondSummary <> "" Then

                If mClgCodeCondSummary.ToString.Trim = "(1)" Then
                    mClearingType = "Normal"
                ElseIf mClgCodeCondSummary.ToString.Trim = "(2)" Then
                    mClearingType = "Second Clearing"
                ElseIf mClgCodeCondSummary.ToString.Trim = "(3)" Then
                    mClearingType = "High Value"
                ElseIf mClgCodeCondSummary.ToString.Trim = "(4)" Then
                    mClearingType = "Instrument"
                ElseIf mClgCodeCondSummary.ToString.Trim = "(5)" Then
                    mClearingType = "Special"
                ElseIf mClgCodeCondSummary.ToString.Trim = "(6)" Then
                    mClearingType = "Return"
                Else
                    mClearingType = "ALl"
                End If
                strReportTitle += " Clearing Type: " & mClearingType
            End If

            ' The account-wise summary is the optional second result set. Without it, the
            ' subreport is bound to Nothing.
            If (dsReports.Tables.Count > 1) Then
                oDtSummary = dsReports.Tables(1)
            Else
                oDtSummary = Nothing
            End If

            objCallReport.m_Report.Subreports("AccountSummaryA4").Database.Tables(0).SetDataSource(oDtSummary)
            Dim dr As DataRow

            If Not oDtSummary Is Nothing AndAlso oDtSummary.Rows.Count > 0 Then
                With oDtSummary
                    For Each dr In oDtSummary.Rows
                        ' Left over a string padded with spaces gives a fixed width: it pads short
                        ' text and cuts long text. Column 2 becomes 20 characters, so "ABC" turns
                        ' into ABC plus 17 spaces, and column 3 becomes 10 characters.
                        mSmall = Left(dr(2) + Space(20), 20) + " " + Left(dr(3) + Space(10), 10)
                        ' Right over leading spaces right-aligns the values. A count of 12 in
                        ' column 4 becomes "   12". An amount of 1234.5 in column 0 formats as
                        ' "1234.50" and is padded to 15 characters. The currency column is read by
                        ' name, and the others are read by position.
                        clginfo = " - " & dr("currencycode") & Right(Space(5) & dr(4).ToString, 5) & " " & Right(Space(15) & CType(dr(0), Double).ToString("#############0.00"), 15)
                        strTrnSummary = strTrnSummary + mSmall + " " + clginfo + vbCrLf

                        ' Column 4 holds the count and column 0 the amount, so both must be
                        ' numeric for these sums.
                        TrnCount = TrnCount + dr(4)
                        TrnTotal = TrnTotal + dr(0)
                    Next
                End With
            End If


            ' strString takes only the account-wise lines at this point. strTrnSummary keeps
            ' growing below, so TrnSummary ends up with the account-wise lines followed by the
            ' record-wise ones, while AcSummary gets only the account-wise lines.
            strString = strTrnSummary

            TrnCount = 0
            TrnTotal = 0

            ''// record wise summary
            If (dsReports.Tables.Count > 2) Then
                ' The record-wise summary is the optional third result set. Here column 1 is the
                ' label, column 2 the count and column 0 the amount.
                oDtSummary = dsReports.Tables(2)
            Else
                oDtSummary = Nothing
            End If


            objCallReport.m_Report.Subreports("RecordwiseSummaryA4").Database.Tables(0).SetDataSource(oDtSummary)
            If Not oDtSummary Is Nothing AndAlso oDtSummary.Rows.Count > 0 Then
                With oDtSummary
                    For Each dr In oDtSummary.Rows

                        ' The label is padded or cut to 25 characters, which replaces the two text
                        ' columns used in the account-wise layout.
                        mSmall = Left(dr(1) + Space(25), 25)
                        clginfo = " - " & dr("currencycode") & Right(Space(5) & dr(2).ToString, 5) & " " & Right(Space(15) & CType(dr(0), Double).ToString("#############0.00"), 15)
                        strTrnSummary = strTrnSummary & mSmall & clginfo & vbCrLf
                        TrnTotal = TrnTotal + dr(0)
                        TrnCount = TrnCount + dr(2)
                    Next
                End With
                ' The accumulated text goes through getlinebreak before it is set as the formula
                ' text.
                objCallReport.m_Report.DataDefinition.FormulaFields("TrnSummary").Text = getlinebreak(strTrnSummary)

            Else
                ' When there are no record-wise rows, TrnSummary is blanked, even if account-wise
                ' lines were built above.
                objCallReport.m_Report.DataDefinition.FormulaFields("TrnSummary").Text = ""
            End If


            ' The branch header comes from gStrRepHeader, and the title is given the working date
            ' in dd/MM/yyyy.
            CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strReportTitle & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")

            ' Any error while setting the system date and time text is swallowed, so it cannot
            ' stop the report from being returned.
            Try
                CType(objCallReport.m_Report.ReportDefinition.ReportObjects("text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try


            ' The user line joins Userid and TerminalId with a slash, for example "User ID :
            ' abc/3".
            CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & Userid & "/" & TerminalId

            ' AcSummary always gets the account-wise text through getlinebreak, even when that
            ' text is empty.
            objCallReport.m_Report.DataDefinition.FormulaFields("AcSummary").Text = getlinebreak(strString)

            ' Only this assignment gives the function a non-Nothing result, and blndata is set
            ' right after it.
            GetCreditClearing_SP = objCallReport.m_Report
            blndata = True

        Catch Exp As Exception
            ' Every failure is wrapped through LANVOVEXError with the method name and rethrown, so
            ' callers get an exception and never a partial report.
            Throw LANVOVEXError(Exp, "GetCreditClearing_SP", g_modName, True)

        Finally
            ' The Finally block runs on every path, including the early Exit Function returns. It
            ' clears and disposes whichever DataTable each variable holds at that time.
            If Not IsNothing(oDt) Then
                oDt.Clear()
                oDt.Dispose()
                oDt = Nothing
            End If

            ' By this point oDtSummary holds the third result set, Nothing, or the empty table
            ' created at declaration if an early exit happened before it was assigned.
            If Not IsNothing(oDtSummary) Then
                oDtSummary.Clear()
                oDtSummary.Dispose()
                oDtSummary = Nothing
            End If

        End Try
    End Function

#End Region

End Class

#End Region
