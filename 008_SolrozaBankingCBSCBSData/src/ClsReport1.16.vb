' Builds a Crystal Reports turnover document for a range of accounts and a period, choosing one of
' four paths from the bank nature, a configured bank short name and the month-wise and report-type
' flags. Each path first asks a fill helper to load RptTrn. It then has clsCallReport load a
' report layout, binds RptTrn as the layout's first table, and writes the branch header,
' user/terminal pair, title and footer time stamp into named text objects. A False result from the
' helper or from the layout load ends the call with Nothing. blnData is only ever set to True, so
' the caller's own value survives those early exits.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Configuration
Imports System.Windows.Forms
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


Partial Public Class ClsReport1

    Inherits clsCommon

    '\\===================================================================================================
    ' Name            :GetTurnOver      
    ' Argument(s)     :ByRef blnData As Boolean
    '                 :ByVal mStartAcNo As Double
    '                 :ByVal mEndAcNo As Double
    '                 :ByVal mWorkingDate As Date
    '                 :ByVal mBranchCode As Integer
    '                 :ByVal UserID As String
    '                 :ByVal TerminalId As Integer
    '                 :Optional ByVal mMonthWise As Short = 0
    '                 :Optional ByVal mReportType As Short = 0
    '                 :Optional ByVal mStartDate As Date
    '                 :Optional ByVal mEndDate As Date
    '                 :Optional ByVal mNullValue As Short = 0
    '                 :Optional ByVal currencyCode As String = ""
    '                 :Optional ByVal mBankNature As Short = 0
    '                 :Optional ByVal pCrdr As Short = 0
    '\===================================================================================================
    Public Function GetTurnOver(ByRef blnData As Boolean, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mMonthWise As Short = 0, Optional ByVal mReportType As Short = 0, Optional ByVal mStartDate As Date = Nothing, Optional ByVal mEndDate As Date = Nothing, Optional ByVal mNullValue As Short = 0, Optional ByVal currencyCode As String = "", Optional ByVal mBankNature As Short = 0, Optional ByVal pCrdr As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' clsRpt loads the layout: after a successful GetReport its m_Report holds the
        ' ReportDocument that every path fills and returns.
        Dim clsRpt As New clsCallReport
        Dim tableName As String
        Dim RptTrn As New DataTable
        Dim RptTrnDetail As New DataTable
        Dim dcColsAcDetail(0) As DataColumn

        ' Any exception not swallowed inside is wrapped by LANVOVEXError with the function and
        ' module name and thrown again. Nothing is returned in that case.
        Try

            ' The GB path is taken when mBankNature equals 19 or the BankShortName setting is PB
            ' in any letter case. Appending an empty string turns a missing setting into an empty
            ' one, so ToUpper cannot fail on Nothing. Or evaluates both sides, so the setting is
            ' read even when the nature already matches.
            If mBankNature = 19 Or (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "PB" Then
                ' RptTrn is passed here before the column schema below is added, so this helper
                ' gets a table with no columns from this method. currencyCode and pCrdr are used
                ' on this path only.
                If Not ShowMonthlyTurnoverGB(RptTrn, currencyCode, mStartAcNo, mEndAcNo, mStartDate, mEndDate, mBranchCode, mWorkingDate, pCrdr) Then
                    GetTurnOver = Nothing
                    Exit Function
                End If

                If Not clsRpt.GetReport(RpEnum.AnnualIncomeRegister, RptFileTypeEnum.CrystalReport, True) Then
                    GetTurnOver = Nothing
                    Exit Function
                Else
                    ' Unlike the other paths, this one has no zero-row check, so an empty result
                    ' still returns the bound report with blnData set to True.
                    With clsRpt.m_Report
                        'We'll modify this logic for each report depending on table structures
                        .Database.Tables(0).SetDataSource(RptTrn)
                        ' The empty Catch means a missing text object or formula field does not
                        ' fail the report. The statements after the failing one are skipped,
                        ' leaving the rest of the header unset.
                        Try
                            CType(.ReportDefinition.ReportObjects("txtBr"), TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.ReportObjects("txtuser"), TextObject).Text = UserID & " / " & TerminalId
                            ' Account numbers are Doubles concatenated as text, so 101 prints as
                            ' 101 while 101.5 would print with its decimal. Both dates use a
                            ' day/month/year pattern.
                            CType(.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Exceed Annual Income Limit Register For A/c Type From " & mStartAcNo & " To " & mEndAcNo & " And For The Period Of " & mStartDate.ToString("dd/MM/yyyy") & " To " & mEndDate.ToString("dd/MM/yyyy")
                            CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date " & Today.ToString("dd/MM/yyyy") & " - " & TimeOfDay.ToString("HH:mm")
                            ' Option Strict Off lets the Short pCrdr be assigned as formula text.
                            ' A value of 1 becomes the text 1 for the layout's CrDR formula.
                            clsRpt.m_Report.DataDefinition.FormulaFields("CrDR").Text = pCrdr
                        Catch exp As Exception
                        End Try
                    End With
                    blnData = True
                    GetTurnOver = clsRpt.m_Report
                    Exit Function
                End If
            End If

            ' This range check guards only the three non-GB paths. Equal ends pass, while a start
            ' of 200 and an end of 100 return Nothing and leave blnData unchanged.
            If mStartAcNo > mEndAcNo Then
                GetTurnOver = Nothing
                Exit Function
            End If

            ' The schema is fixed here before the table is handed to the fill helpers and then
            ' bound to the report, so these column names and types are what both of them work
            ' against.
            RptTrn.Columns.Add("acno", GetType(Double))
            RptTrn.Columns.Add("alphacode", GetType(String))
            RptTrn.Columns.Add("name", GetType(String))
            RptTrn.Columns.Add("fromtrndate", GetType(Date))
            RptTrn.Columns.Add("totrndate", GetType(Date))
            RptTrn.Columns.Add("acopdate", GetType(Date))
            RptTrn.Columns.Add("limit", GetType(Double))
            RptTrn.Columns.Add("fixedopbal", GetType(Double))
            RptTrn.Columns.Add("openingbal", GetType(Double))
            RptTrn.Columns.Add("closingbal", GetType(Double))
            RptTrn.Columns.Add("drturnover", GetType(Double))
            RptTrn.Columns.Add("crturnover", GetType(Double))
            RptTrn.Columns.Add("maxbal", GetType(Double))
            RptTrn.Columns.Add("minbal", GetType(Double))
            RptTrn.Columns.Add("avgbal", GetType(Double))
            RptTrn.Columns.Add("maxdr", GetType(Double))
            RptTrn.Columns.Add("mindr", GetType(Double))
            RptTrn.Columns.Add("maxcr", GetType(Double))
            RptTrn.Columns.Add("mincr", GetType(Double))
            RptTrn.Columns.Add("drvch", GetType(Integer))
            RptTrn.Columns.Add("crvch", GetType(Integer))
            RptTrn.Columns.Add("drbal", GetType(Integer))
            RptTrn.Columns.Add("crbal", GetType(Integer))
            RptTrn.Columns.Add("monthname", GetType(String))
            RptTrn.Columns.Add("Status", GetType(String))

            ' Month-wise 1 with report type 1 uses ShowMonthlyTurnover over Monthlytransactions
            ' and the costcenterledger layout. Month-wise 1 with any other type uses
            ' ShowMonthlyTurnOver1 and costcenterledger1. Any other month-wise value takes the
            ' daily path and ignores mReportType, so month-wise 0 with type 1 still goes daily.
            If mMonthWise = 1 Then
                If mReportType = 1 Then
                    tableName = "Monthlytransactions"
                    ' The tableName value is the only thing separating this call from the
                    ' daily-path call further down, which uses the same helper and layout.
                    ' RptTrnDetail is passed to the helper but is never bound to the report.
                    If Not ShowMonthlyTurnover(RptTrn, RptTrnDetail, mStartAcNo, mEndAcNo, mStartDate, mEndDate, tableName, mNullValue, mBranchCode, mWorkingDate) Then
                        GetTurnOver = Nothing
                        Exit Function
                    End If

                    If Not clsRpt.GetReport(RpEnum.costcenterledger, RptFileTypeEnum.CrystalReport, True) Then
                        GetTurnOver = Nothing
                        Exit Function
                    Else
                        ' Only table 0 of the layout receives data, and it gets RptTrn.
                        With clsRpt.m_Report
                            'We'll modify this logic for each report depending on table structures
                            .Database.Tables(0).SetDataSource(RptTrn)
                            Try
                                ' An empty fill counts as a completed run: blnData becomes True
                                ' yet Nothing is returned. The report is closed and disposed here
                                ' because it is not handed back. Exit Function inside the Try
                                ' still leaves the function normally.
                                If RptTrn.Rows.Count = 0 Then
                                    blnData = True
                                    .Close()
                                    .Dispose()
                                    GetTurnOver = Nothing
                                    Exit Function
                                End If
                                CType(.ReportDefinition.ReportObjects("txtBr"), TextObject).Text = gStrRepHeader
                                CType(.ReportDefinition.ReportObjects("txtuser"), TextObject).Text = UserID & " / " & TerminalId
                                CType(.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "TurnOver Report For The A/c From " & mStartAcNo & " To " & mEndAcNo & " And For The Period Of " & mStartDate.ToString("dd/MM/yyyy") & " To " & mEndDate.ToString("dd/MM/yyyy")
                                CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date " & Today.ToString("dd/MM/yyyy") & " - " & TimeOfDay.ToString("HH:mm")
                            Catch exp As Exception
                            End Try
                            ' This line is reached even if a header assignment threw, because the
                            ' Catch above is empty.
                            blnData = True
                        End With
                    End If
                Else
                    tableName = "Monthlytransactions"
                    ' ShowMonthlyTurnOver1 feeds the costcenterledger1 layout loaded next, so the
                    ' two are paired on this path.
                    If Not ShowMonthlyTurnOver1(RptTrn, RptTrnDetail, mStartAcNo, mEndAcNo, mStartDate, mEndDate, tableName, mNullValue, mBranchCode, mWorkingDate) Then
                        GetTurnOver = Nothing
                        Exit Function
                    End If

                    If Not clsRpt.GetReport(RpEnum.costcenterledger1, RptFileTypeEnum.CrystalReport, True) Then
                        GetTurnOver = Nothing
                        Exit Function
                    Else
                        With clsRpt.m_Report
                            'We'll modify this logic for each report depending on table structures
                            .Database.Tables(0).SetDataSource(RptTrn)
                            Try
                                ' The empty-result handling is the same as on the other month-wise
                                ' path: True flag, disposed report, Nothing returned.
                                If RptTrn.Rows.Count = 0 Then
                                    blnData = True
                                    .Close()
                                    .Dispose()
                                    GetTurnOver = Nothing
                                    Exit Function
                                End If
                                CType(.ReportDefinition.ReportObjects("txtBr"), TextObject).Text = gStrRepHeader
                                CType(.ReportDefinition.ReportObjects("txtuser"), TextObject).Text = UserID & " / " & TerminalId
                                CType(.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "TurnOver Report For The A/c From " & mStartAcNo & " To " & mEndAcNo & " And For The Period Of " & mStartDate.ToString("dd/MM/yyyy") & " To " & mEndDate.ToString("dd/MM/yyyy")
                                CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date " & Today.ToString("dd/MM/yyyy") & " - " & TimeOfDay.ToString("HH:mm")
                            Catch exp As Exception
                            End Try
                            blnData = True
                        End With
                    End If
                End If
            Else
                ' The daily path reads Dailytransactions through the same helper and layout as
                ' month-wise type 1.
                tableName = "Dailytransactions"
                If Not ShowMonthlyTurnover(RptTrn, RptTrnDetail, mStartAcNo, mEndAcNo, mStartDate, mEndDate, tableName, mNullValue, mBranchCode, mWorkingDate) Then
                    GetTurnOver = Nothing
                    Exit Function
                End If

                If Not clsRpt.GetReport(RpEnum.costcenterledger, RptFileTypeEnum.CrystalReport, True) Then
                    GetTurnOver = Nothing
                    Exit Function
                Else
                    With clsRpt.m_Report
                        'We'll modify this logic for each report depending on table structures
                        .Database.Tables(0).SetDataSource(RptTrn)
                        Try
                            ' The empty-result handling is the same as on the month-wise paths, so
                            ' callers must treat Nothing with blnData True as a run that produced
                            ' no rows rather than as a failure.
                            If RptTrn.Rows.Count = 0 Then
                                blnData = True
                                .Close()
                                .Dispose()
                                GetTurnOver = Nothing
                                Exit Function
                            End If
                            CType(.ReportDefinition.ReportObjects("txtBr"), TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.ReportObjects("txtuser"), TextObject).Text = UserID & " / " & TerminalId
                            CType(.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "TurnOver Report For The A/c From " & mStartAcNo & " To " & mEndAcNo & " And For The Period Of " & mStartDate.ToString("dd/MM/yyyy") & " To " & mEndDate.ToString("dd/MM/yyyy")
                            CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date " & Today.ToString("dd/MM/yyyy") & " - " & TimeOfDay.ToString("HH:mm")
                        Catch exp As Exception
                        End Try
                        ' blnData is set only after binding, so a helper or layout failure above
                        ' leaves the caller's flag as it was.
                        blnData = True
                    End With
                End If
            End If
            ' Only the three non-GB paths reach here, and only with a non-empty RptTrn, because
            ' the empty cases have already returned Nothing.
            GetTurnOver = clsRpt.m_Report
        Catch exp As Exception
            'basGen : Common VisualBasic Module
            Throw LANVOVEXError(exp, "GetTurnOver", g_modName, True)
        End Try
    End Function

End Class
