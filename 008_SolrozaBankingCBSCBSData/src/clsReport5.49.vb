' Builds the Crystal Reports document of credit clearing slips, and separately returns a
' per-cheque breakdown of clearing transactions for one branch and date. GetSlipClgBooking_SP
' loads report template 46 through clsCallReport. It passes every filter to the stored procedure
' vstl_REPGetClgSlipScroll and assembles a title from the booking mode, clearing type, account
' range, selected date and terminal. It then binds the first result table to the main report and
' the second to the SlipBookingSummary subreport. GetBookingClgDetails builds a grouped SQL query
' over ClearingTransactions and returns the table that OpenDataTable produces. With Option Strict
' Off, dates and Doubles are joined into strings by implicit conversion.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums


Partial Public Class clsReport5
	Inherits clsCommon

	'Branch Header

    Public Function GetSlipClgBooking_SP(ByRef blndata As Boolean, ByVal Fromuser As Integer, ByVal touser As Integer, ByVal Fusernm As String, ByVal Tousernm As String, ByVal TrnType As Integer, ByVal DeptStatus As Integer, ByVal DeptSelection As Integer, ByVal DeptVal As Integer, ByVal DeptName As String, ByVal pFromCurrency As String, ByVal pToCurrency As String, ByVal mSacno As Double, ByVal mEacno As Double, ByVal mSAmt As Double, ByVal mEAmt As Double, ByVal mClgTypeCond As String, ByVal mintClgType As Short, ByVal mMonthly As Boolean, ByVal BookingCreditNormal As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByRef mDateStr As String, ByVal mAccountwise As Short, ByVal mSRec As Double, ByVal mERec As Double, ByVal mSMonth As Object, ByVal mEMonth As Object, ByVal mSelType As Short, ByVal mTerminal As Short, ByVal mDetail As Short, ByVal Userid As String, ByVal TerminalId As Integer, Optional ByVal mblnBnkWiseTotal As Boolean = False, Optional ByVal mblnAcWise As Boolean = False, Optional ByVal mblnTrnTypeWise As Boolean = False, Optional ByVal mblnBankWise As Boolean = False, Optional ByVal pDayEB As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ''Display the Slips of Credit Transactions From ClearingTransactions Table
        ''Run time qry to SP

        Dim rsRes As DataSet
        ' rsData and rstemp start as empty tables so the Finally block has something to check even
        ' if the procedure never runs. They are replaced by the dataset's tables once it returns.
        Dim rsData As New DataTable
        Dim rstemp As New DataTable
        ' rptRequest exposes the loaded template as m_Report, and every later step works on that
        ' object.
        Dim rptRequest As New clsCallReport
        Dim pDBPara() As SqlParameter
        Dim mACTypeCond As String
        Dim vRptTitlename As String

        Try

            ' When GetReport returns False, blndata is set to False and Nothing is returned
            ' without touching the database.
            If rptRequest.GetReport(46, EnumClass.RptFileTypeEnum.PDF, True) Then

                ' ReDim with bound 37 gives 38 slots, indexes 0 to 37: thirty-seven input filters
                ' plus the return-value slot. Adding a filter means raising this bound and keeping
                ' the names in step with the procedure's parameters.
                ReDim pDBPara(37)
                pDBPara(0) = GetDBParameterWithoutCMD("@Fromuser", System.Data.DbType.Int32, Fromuser, ParameterDirection.Input)
                pDBPara(1) = GetDBParameterWithoutCMD("@touser", System.Data.DbType.Int32, touser, ParameterDirection.Input)
                pDBPara(2) = GetDBParameterWithoutCMD("@Fusernm", System.Data.DbType.String, Fusernm, ParameterDirection.Input)
                pDBPara(3) = GetDBParameterWithoutCMD("@Tousernm", System.Data.DbType.String, Tousernm, ParameterDirection.Input)
                pDBPara(4) = GetDBParameterWithoutCMD("@TrnType", System.Data.DbType.Int32, TrnType, ParameterDirection.Input)
                pDBPara(5) = GetDBParameterWithoutCMD("@DeptStatus", System.Data.DbType.Int32, DeptStatus, ParameterDirection.Input)
                pDBPara(6) = GetDBParameterWithoutCMD("@DeptSelection", System.Data.DbType.Int32, DeptSelection, ParameterDirection.Input)
                pDBPara(7) = GetDBParameterWithoutCMD("@DeptVal", System.Data.DbType.Int32, DeptVal, ParameterDirection.Input)
                pDBPara(8) = GetDBParameterWithoutCMD("@DeptName", System.Data.DbType.String, DeptName, ParameterDirection.Input)
                pDBPara(9) = GetDBParameterWithoutCMD("@pFromCurrency", System.Data.DbType.String, pFromCurrency, ParameterDirection.Input)
                pDBPara(10) = GetDBParameterWithoutCMD("@pToCurrency", System.Data.DbType.String, pToCurrency, ParameterDirection.Input)
                ' The account and record bounds arrive as Double but are declared Int64, so the
                ' parameter helper has to convert them.
                pDBPara(11) = GetDBParameterWithoutCMD("@mSacno", System.Data.DbType.Int64, mSacno, ParameterDirection.Input)
                pDBPara(12) = GetDBParameterWithoutCMD("@mEacno", System.Data.DbType.Int64, mEacno, ParameterDirection.Input)
                pDBPara(13) = GetDBParameterWithoutCMD("@mSAmt", System.Data.DbType.Currency, mSAmt, ParameterDirection.Input)
                pDBPara(14) = GetDBParameterWithoutCMD("@mEAmt", System.Data.DbType.Currency, mEAmt, ParameterDirection.Input)
                pDBPara(15) = GetDBParameterWithoutCMD("@mClgTypeCond", System.Data.DbType.String, mClgTypeCond, ParameterDirection.Input)
                pDBPara(16) = GetDBParameterWithoutCMD("@mintClgType", System.Data.DbType.Int32, mintClgType, ParameterDirection.Input)
                pDBPara(17) = GetDBParameterWithoutCMD("@mMonthly", System.Data.DbType.Boolean, mMonthly, ParameterDirection.Input)
                pDBPara(18) = GetDBParameterWithoutCMD("@BookingCreditNormal", System.Data.DbType.Int32, BookingCreditNormal, ParameterDirection.Input)
                pDBPara(19) = GetDBParameterWithoutCMD("@mWorkingDate", System.Data.DbType.Date, mWorkingDate, ParameterDirection.Input)
                pDBPara(20) = GetDBParameterWithoutCMD("@mBranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                ' mDateStr is taken ByRef but sent only as an input, so nothing here changes the
                ' caller's string. It is reused later in the title text.
                pDBPara(21) = GetDBParameterWithoutCMD("@mDateStr", System.Data.DbType.String, mDateStr, ParameterDirection.Input)
                pDBPara(22) = GetDBParameterWithoutCMD("@mAccountwise", System.Data.DbType.Int16, mAccountwise, ParameterDirection.Input)
                pDBPara(23) = GetDBParameterWithoutCMD("@mSRec", System.Data.DbType.Int64, mSRec, ParameterDirection.Input)
                pDBPara(24) = GetDBParameterWithoutCMD("@mERec", System.Data.DbType.Int64, mERec, ParameterDirection.Input)
                ' mSMonth and mEMonth are Object parameters declared as Date for the procedure, so
                ' whatever the caller passes must convert to a date.
                pDBPara(25) = GetDBParameterWithoutCMD("@mSMonth", System.Data.DbType.Date, mSMonth, ParameterDirection.Input)
                pDBPara(26) = GetDBParameterWithoutCMD("@mEMonth", System.Data.DbType.Date, mEMonth, ParameterDirection.Input)
                pDBPara(27) = GetDBParameterWithoutCMD("@mSelType", System.Data.DbType.Int32, mSelType, ParameterDirection.Input)
                pDBPara(28) = GetDBParameterWithoutCMD("@mTerminal", System.Data.DbType.Int32, mTerminal, ParameterDirection.Input)
                pDBPara(29) = GetDBParameterWithoutCMD("@mDetail", System.Data.DbType.Int32, mDetail, ParameterDirection.Input)
                pDBPara(30) = GetDBParameterWithoutCMD("@Userid", System.Data.DbType.String, Userid, ParameterDirection.Input)
                pDBPara(31) = GetDBParameterWithoutCMD("@TerminalId", System.Data.DbType.Int32, TerminalId, ParameterDirection.Input)
                pDBPara(32) = GetDBParameterWithoutCMD("@mblnBnkWiseTotal", System.Data.DbType.Boolean, mblnBnkWiseTotal, ParameterDirection.Input)
                pDBPara(33) = GetDBParameterWithoutCMD("@mblnAcWise", System.Data.DbType.Boolean, mblnAcWise, ParameterDirection.Input)
                pDBPara(34) = GetDBParameterWithoutCMD("@mblnTrnTypeWise", System.Data.DbType.Boolean, mblnTrnTypeWise, ParameterDirection.Input)
                pDBPara(35) = GetDBParameterWithoutCMD("@mblnBankWise", System.Data.DbType.Boolean, mblnBankWise, ParameterDirection.Input)
                pDBPara(36) = GetDBParameterWithoutCMD("@pDayEB", System.Data.DbType.Int32, pDayEB, ParameterDirection.Input)
                ' The ReturnValue slot receives the procedure's return code, but nothing in this
                ' method reads it afterwards.
                pDBPara(37) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                rsRes = OpenDataSetWithStoredProc("vstl_REPGetClgSlipScroll", pDBPara, 0)

                ' A missing dataset, or one with no tables, returns Nothing without assigning
                ' blndata, so the caller's flag keeps the value it already had.
                If (IsNothing(rsRes)) OrElse (rsRes.Tables.Count = 0) Then
                    Return Nothing
                Else
                    rsData = rsRes.Tables(0)
                    ' If the procedure returns only one table, rstemp becomes Nothing and the
                    ' summary subreport is later given Nothing as its data source.
                    If rsRes.Tables.Count > 1 Then
                        rstemp = rsRes.Tables(1)
                    Else
                        rstemp = Nothing
                    End If

                    vRptTitlename = "Credit Clearing "
                    ' BookingCreditNormal values 1, 2 and 3 add Booking, Normal-Posted and
                    ' Clearing respectively; any other value leaves only "Credit Clearing ". The
                    ' base ends in a space and each suffix starts with one, so the text contains a
                    ' double space.
                    If BookingCreditNormal = 3 Then
                        vRptTitlename = vRptTitlename & " (Clearing) "
                    ElseIf BookingCreditNormal = 1 Then
                        vRptTitlename = vRptTitlename & " (Booking) "
                    ElseIf BookingCreditNormal = 2 Then
                        vRptTitlename = vRptTitlename & " (Normal-Posted) "
                    End If
                    ' mintClgType values 1 to 6 append a type name, and other values append
                    ' nothing. For example, BookingCreditNormal 1 with mintClgType 3 gives "Credit
                    ' Clearing  (Booking) High Value Clearing".
                    Select Case mintClgType
                        Case 1
                            vRptTitlename = vRptTitlename & "Normal Clearing"
                        Case 2
                            vRptTitlename = vRptTitlename & "Second Clearing"
                        Case 3
                            vRptTitlename = vRptTitlename & "High Value Clearing"
                        Case 4
                            vRptTitlename = vRptTitlename & "Instrument Clearing"
                        Case 5
                            vRptTitlename = vRptTitlename & "Special Clearing"
                        Case 6
                            vRptTitlename = vRptTitlename & "Return Clearing"
                    End Select

                    ' mWorkingDate, mSacno and mEacno are turned into text by implicit conversion,
                    ' so their appearance follows the current culture's default formatting.
                    vRptTitlename = vRptTitlename & " As on Date " & mWorkingDate & " For Account Between " & mSacno & " And " & mEacno

                    vRptTitlename = vRptTitlename & " And Date Selected is " & mDateStr
                    'Report Printing
                    If mTerminal = HOBRANCHCODE Then
                        vRptTitlename = vRptTitlename & ", For All Terminals"
                    Else
                        vRptTitlename = vRptTitlename & ", For Terminal No: " & mTerminal
                    End If

                    ' Only the exact trimmed forms "(1)" to "(6)" get a specific label, and any
                    ' other non-empty text is labelled ALL. An empty string adds no Clearing Type
                    ' clause, and so does Nothing, because VB compares Nothing equal to "".
                    If mClgTypeCond <> "" Then
                        If mClgTypeCond.ToString.Trim = "(1)" Then
                            mACTypeCond = "Normal"
                        ElseIf mClgTypeCond.ToString.Trim = "(2)" Then
                            mACTypeCond = "Second Clearing"
                        ElseIf mClgTypeCond.ToString.Trim = "(3)" Then
                            mACTypeCond = "High Value"
                        ElseIf mClgTypeCond.ToString.Trim = "(4)" Then
                            mACTypeCond = "Instrument"
                        ElseIf mClgTypeCond.ToString.Trim = "(5)" Then
                            mACTypeCond = "Special"
                        ElseIf mClgTypeCond.ToString.Trim = "(6)" Then
                            mACTypeCond = "Return"
                        Else
                            mACTypeCond = "ALL"
                        End If
                        vRptTitlename = vRptTitlename & " Clearing Type: " & mACTypeCond
                    End If

                    ' The header text objects are looked up by name in section 0 of
                    ' PageHeaderArea1. If one is missing, the exception is swallowed and the
                    ' assignments after it in this block are skipped, but the report is still
                    ' produced.
                    Try
                        CType(rptRequest.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbk"), TextObject).Text = gStrRepHeader
                        CType(rptRequest.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = vRptTitlename
                        ' System date and time use the explicit formats dd/MM/yyyy and HH:mm,
                        ' unlike the working date in the title.
                        CType(rptRequest.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "Sys Dt:" & Today.ToString("dd/MM/yyyy") & " - " & TimeOfDay.ToString("HH:mm")
                        CType(rptRequest.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & Userid & "/" & TerminalId

                    Catch ex As Exception
                        'DOesn't matter if it error comes
                    End Try


                    ' An empty main table returns Nothing before any data source is bound, again
                    ' leaving blndata unchanged.
                    If rsData.Rows.Count <= 0 Then GetSlipClgBooking_SP = Nothing : Exit Function
                    ' The template must contain a subreport named SlipBookingSummary, or this line
                    ' throws and the error goes to the outer handler. The main report and the
                    ' subreport each bind only their first database table.
                    rptRequest.m_Report.Subreports("SlipBookingSummary").Database.Tables(0).SetDataSource(rstemp)
                    rptRequest.m_Report.Database.Tables(0).SetDataSource(rsData)
                    GetSlipClgBooking_SP = rptRequest.m_Report
                    blndata = True
                    Exit Function

                End If
            Else
                blndata = False : GetSlipClgBooking_SP = Nothing : Exit Function
            End If

        Catch ex As Exception

            ' Every failure is rethrown through LANVOVEXError with this method's name and g_modName.
            Throw LANVOVEXError(ex, "GetSlipClgBooking_SP", g_modName, True)

        Finally
            ' Finally runs on every exit, including the early Return and Exit Function paths. It
            ' clears and disposes whichever of the two tables is not Nothing.
            If Not IsNothing(rsData) Then rsData.Clear() : rsData.Dispose() : rsData = Nothing
            If Not IsNothing(rstemp) Then rstemp.Clear() : rstemp.Dispose() : rstemp = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds its SQL as text for one branch and transaction date, optionally limited to one
    ''' clearing type, and returns the table that OpenDataTable produces.
    ''' </summary>
    Public Function GetBookingClgDetails(ByVal pBranchCode As Integer, ByVal pTrnDate As Date, Optional ByVal PClgType As Integer = 0) As DataTable

        Try
            Dim mSqlStr As String

            ' Auto, Amount, Authorised and Status are all grouping columns, so rows with different
            ' Auto values are never merged. The per-type totals therefore have to be summed by the
            ' caller. Authorised NULL or 0 counts as unauthorised and only 1 counts as authorised.
            ' The WHERE clause already drops Status 1, so the Status tests inside the CASE
            ' expressions hold for every returned row.
            mSqlStr = " SELECT a.ClgType,CASE a.ClgType WHEN 1 THEN 'Normal Clearing'" & _
                      " WHEN 2 THEN 'Second Clearing'  " & _
                      " WHEN 3 THEN 'High Value' WHEN 4 THEN 'Instrument' WHEN 5 THEN 'Special' When 6 then 'Return' END AS ClgTypeDesc, " & _
                      "  Count(a.Auto) AS TotalCheques, a.Amount AS TotalAmount , " & _
                      "  case when (Authorised IS NULL OR Authorised=0) AND Status <> 1 then Count(Auto) else 0 end TotalUnAuthoCheques , " & _
                      " case when (Authorised IS NULL OR Authorised=0) AND Status <> 1 then Amount else 0 end TotalUnAuthoAmount , " & _
                      " case when (Authorised IS NOT NULL AND Authorised=1) AND Status <> 1  then count(Auto) else 0 end TotalAuthoCheques , " & _
                      " case when (Authorised IS NOT NULL AND Authorised=1) AND Status <> 1  then Amount else 0 end TotalAuthoAmount " & _
                      "  FROM ClearingTransactions a" & _
                      " WHERE a.TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "' AND  " & _
                      " a.BranchCode=" & pBranchCode & " AND a.Status <> 1    "


            ' The default PClgType of 0 keeps every clearing type, and any other value restricts
            ' the rows to that one type.
            If PClgType <> 0 Then
                mSqlStr = mSqlStr & " and a.ClgType =  " & PClgType & " "
            End If

            ' The clearing-type filter has to be appended before GROUP BY, because anything added
            ' after this line would fall outside the WHERE clause.
            mSqlStr = mSqlStr & "  GROUP BY a.ClgType,a.BranchCode,a.TrnDate ,a.Amount,Authorised,status,auto Order by a.ClgType  "

            GetBookingClgDetails = OpenDataTable(mSqlStr, "GetBookingClgDetails", True)
            Exit Function

        Catch ex As Exception

            ' Failures are wrapped through LANVOVEXError with this method's name and g_modName and
            ' rethrown, so callers never receive a partial table.
            Throw LANVOVEXError(ex, "GetBookingClgDetails", g_modName, True)

        End Try

    End Function

End Class
