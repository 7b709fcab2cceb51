' Builds Crystal Reports documents for three bank reports: an account-wise drawing power listing,
' a trial balance and a clean cash book. Each method asks clsCallReport to load a layout by
' numeric ID and binds DataTables to the main report or its subreports. It then overwrites named
' text objects with titles, the shared gStrRepHeader and a user/terminal stamp, and returns the
' loaded ReportDocument. Errors in the outer flow are rethrown through LANVOVEXError with the
' method name and g_modName, while many cosmetic steps sit in empty Catch blocks so that a failing
' text or subreport edit does not stop the report.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OracleClient
Imports System.Data
Imports cr = CrystalDecisions.CrystalReports.Engine

Imports System.Math


Partial Public Class ClsReportBr1
    Inherits clsCommon


    ''' <summary>
    ''' Loads layout 9117 and binds DT as its only table. It stamps the title, header and
    ''' user/terminal inside PageHeaderArea1, and returns Nothing when the layout cannot be loaded.
    ''' </summary>
    Public Function GetAcWiseDrawingPower(ByVal DT As DataTable, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objReport As New clsCallReport
        Try
            Dim RetVal As Boolean
            RetVal = objReport.GetReport(9117, RptFileTypeEnum.Daily, True)
            If RetVal = True Then


                objReport.m_Report.Database.Tables(0).SetDataSource(DT)
                With objReport.m_Report
                    ' mWorkingDate is joined with & and so uses the default Date-to-String
                    ' conversion rather than an explicit format, unlike the dd/MMM/yyyy titles of
                    ' the other reports.
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), cr.TextObject).Text = "A/c Wise Drawing Power Report as on date " & mWorkingDate
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), cr.TextObject).Text = gStrRepHeader
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), cr.TextObject).Text = UserID & " / " & TerminalId
                End With
                Return objReport.m_Report
            End If
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcWiseDrawingPower", g_modName, True)
        Finally
            If Not objReport Is Nothing Then
                objReport = Nothing
            End If

            ' The Finally block clears and disposes the caller's DT after every call, successful
            ' or not, so callers must not reuse that table afterwards.
            If Not DT Is Nothing Then
                DT.Clear()
                DT.Dispose()
                DT = Nothing
            End If

        End Try
    End Function
    ''' <summary>
    ''' Binds the caller's trial balance rows to layout 10285, or to 13510 for the GB format, and
    ''' builds a title from branch, dates, region dates and currency. It also fills a currency
    ''' conversion rate subreport.
    ''' </summary>
    Public Function getTrialBalanceForFenvelor(ByVal DtDate As Date, ByVal StrCmbCurrency As String, ByVal strOutPutCur As String, ByVal intFiguresIn As Int16, ByVal cboBranch As Integer,
                                     ByVal cboStrBranch As String, ByRef Dt As DataTable, ByVal mWorkingDate As Date,
                                     ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, ByVal showsecondDate As Boolean, ByVal pWithPL As Boolean, Optional ByVal pIsForRangewise As Boolean = False, Optional ByVal pGBFormat As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim DV As DataView = Nothing
        Dim objReport As New clsCallReport
        Dim resultScalar = Nothing, SecondDateScalar = Nothing
        Dim RegionDateStr As String = "", RegionDateStrS As String = ""
        Try
            Dim mSqlStr, strDay, mTitle As String, RetVal As Boolean
            Dim dCur As dCurrency, Dtab As DataTable

            ' The GB layout also receives Dt in its TrailBalGBSub.rpt subreport, which is bound
            ' near the end of the method.
            If pGBFormat Then
                RetVal = objReport.GetReport(13510, RptFileTypeEnum.Daily, False)
            Else
                RetVal = objReport.GetReport(10285, RptFileTypeEnum.Daily, False)
            End If

            If RetVal = True Then

                ' Example: StrCmbCurrency " usd" with strOutPutCur "EUR" gives " For Currency USD
                ' Converted To EUR Currency"; an empty StrCmbCurrency gives " For All Currency
                ' Converted To EUR Currency".
                If StrCmbCurrency = "" Then
                    strDay = " For All Currency"

                Else
                    strDay = " For Currency " & StrCmbCurrency.Trim.ToUpper
                End If

                strDay = strDay & " Converted To " & strOutPutCur & " Currency"

                With objReport.m_Report

                    objReport.m_Report.Database.Tables(0).SetDataSource(Dt)
                    ' This Try wraps every text-object edit, so one failure, such as an object
                    ' name absent from the layout, silently skips all the edits after it while the
                    ' report is still returned.
                    Try
                        ' Region dates are looked up only when showsecondDate is set and the
                        ' loaded layout is not Monthly; otherwise both region strings stay empty
                        ' and the title omits them.
                        If showsecondDate And objReport.mByteReportType <> RptFileTypeEnum.Monthly Then

                            ' Looks up the region date for the report date using
                            ' GetDateStringForSQL; a missing row (Nothing) or a NULL value leaves
                            ' RegionDateStr empty.
                            mSqlStr = "select  regionDate from RegionDateMst where englishdate = '" & Me.GetDateStringForSQL(DtDate, False) & "'"
                            resultScalar = ExecuteScalar(mSqlStr, True)
                            If Not IsNothing(resultScalar) Then
                                If Not IsDBNull(resultScalar) Then
                                    RegionDateStr = " Region Date ( " & resultScalar & " ) "
                                End If
                            End If

                            ' The second lookup is for the print date mWorkingDate, and its result
                            ' follows "printed on" in the title.
                            mSqlStr = "select  regionDate from RegionDateMst where englishdate = '" & Me.GetDateStringForSQL(mWorkingDate, False) & "'"
                            SecondDateScalar = ExecuteScalar(mSqlStr, True)
                            If Not IsNothing(SecondDateScalar) Then
                                If Not IsDBNull(SecondDateScalar) Then
                                    RegionDateStrS = " ( " & SecondDateScalar & " ) "
                                End If
                            End If

                        End If


                        ' There are four title variants. The head office code gives a consolidated
                        ' title without a branch name, other branches show cboStrBranch followed
                        ' by its code in parentheses, and pIsForRangewise adds "Range Wise".
                        ' cboBranch, not mBranchCode, decides which variant is used.
                        If cboBranch = HOBRANCHCODE Then
                            If pIsForRangewise Then
                                CType(.ReportDefinition.ReportObjects("Text17"), cr.TextObject).Text = "Range Wise Consolidated Trial Balance for " & DtDate.ToString("dd/MMM/yyyy") & RegionDateStr & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & RegionDateStrS & strDay
                            Else
                                CType(.ReportDefinition.ReportObjects("Text17"), cr.TextObject).Text = "Consolidated Trial Balance for " & DtDate.ToString("dd/MMM/yyyy") & RegionDateStr & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & RegionDateStrS & strDay
                            End If
                        Else
                            If pIsForRangewise Then
                                CType(.ReportDefinition.ReportObjects("Text17"), cr.TextObject).Text = "Range Wise Trial Balance of " & cboStrBranch & " (" & cboBranch & ") for " & DtDate.ToString("dd/MMM/yyyy") & RegionDateStr & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & RegionDateStrS & strDay
                            Else
                                CType(.ReportDefinition.ReportObjects("Text17"), cr.TextObject).Text = "Trial Balance of " & cboStrBranch & " (" & cboBranch & ") for " & DtDate.ToString("dd/MMM/yyyy") & RegionDateStr & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & RegionDateStrS & strDay
                            End If

                        End If
                        CType(.ReportDefinition.ReportObjects("Text2"), cr.TextObject).Text = gStrRepHeader
                        CType(.ReportDefinition.ReportObjects("Text20"), cr.TextObject).Text = "User ID : " + Trim(UserID) + "/" + Trim(Str(TerminalId))

                        ' Only 1 and 2 unsuppress txtFiguresIn; any other value leaves that object
                        ' as the layout defines it.
                        If intFiguresIn = 1 Then  'In Thousand
                            .ReportDefinition.ReportObjects("txtFiguresIn").ObjectFormat.EnableSuppress = False
                            CType(.ReportDefinition.ReportObjects("txtFiguresIn"), cr.TextObject).Text = "Figures In Thousands"
                        ElseIf intFiguresIn = 2 Then  'In Millions
                            .ReportDefinition.ReportObjects("txtFiguresIn").ObjectFormat.EnableSuppress = False
                            CType(.ReportDefinition.ReportObjects("txtFiguresIn"), cr.TextObject).Text = "Figures In Millions"
                        End If
                        ' The wording under Text1 depends on the bank nature returned by
                        ' getBankNature.
                        If Me.getBankNature = BankNatureEnum.Other_Private Then
                            CType(.ReportDefinition.ReportObjects("Text1"), cr.TextObject).Text = strOutPutCur & " Equivalant"
                        Else
                            CType(.ReportDefinition.ReportObjects("Text1"), cr.TextObject).Text = "Converted To " & strOutPutCur & " Currency"
                        End If
                    Catch ex As Exception

                    End Try


                End With

            End If

            ' When DtDate is before the working date, the rate subreport gets the rates for
            ' DtDate; otherwise it gets the current list. Errors are swallowed, so a layout
            ' without MngDayEndCurConvRate.rpt still returns.
            Try
                dCur = New dCurrency
                If DtDate < mWorkingDate Then
                    Dtab = dCur.GetBackDatedList(DtDate)
                Else
                    Dtab = dCur.GetList(True, False)
                End If
                objReport.m_Report.OpenSubreport("MngDayEndCurConvRate.rpt").Database.Tables(0).SetDataSource(Dtab)
                dCur = Nothing

                Dtab.Clear()
                Dtab.Dispose()
                Dtab = Nothing
            Catch ex As Exception

            End Try
            If pGBFormat Then
                Try
                    objReport.m_Report.OpenSubreport("TrailBalGBSub.rpt").Database.Tables(0).SetDataSource(Dt)
                Catch ex As Exception

                End Try
            End If

            Return objReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getTrialBalanceForFenvelor", g_modName, True)
        Finally
            ' Setting objReport to Nothing only drops the local reference, because the return
            ' value has already been evaluated before Finally runs.
            If Not objReport Is Nothing Then
                objReport = Nothing
            End If

            If Not DV Is Nothing Then
                DV.Dispose()
                DV = Nothing
            End If

        End Try
    End Function
    ''' <summary>
    ''' Renders the clean cash book with layout 13589. It uses a two-row driver table for the main
    ''' report, passes DT to the debit and credit subreports, and derives the opening, credit, debit
    ''' and closing figures from the three cash totals.
    ''' </summary>
    Function GetCashBookRsCYTENOR(ByVal DT As DataTable, ByVal WorkDate As Date, ByVal cOpBal As Decimal, ByVal cCrCash As Decimal, ByVal cDrCash As Decimal, ByVal strCurrency As String, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal showsecondDate As Boolean = False, Optional ByVal mDebitCredit As Boolean = False, Optional ByVal sSubAcNature As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim objReport As New clsCallReport
        Dim row As DataRow
        Dim dtlevel As New DataTable
        Dim PageLayOut As Int32
        Try
            Try
                ' dtlevel has one Int32 column, Code, with two rows, 1 and 2; the string values
                ' are converted to Int32 when assigned. This table is the main report's only data
                ' source.
                dtlevel.Columns.Add("Code", Type.GetType("System.Int32"))

                row = dtlevel.NewRow

                row.Item("Code") = "1"
                dtlevel.Rows.Add(row)
                row = dtlevel.NewRow
                row.Item("Code") = "2"
                dtlevel.Rows.Add(row)

            Catch ex As Exception

            End Try


            PageLayOut = 13589

            If objReport.GetReport(PageLayOut, RptFileTypeEnum.Daily, True) Then
                Dim strHeading As String

                objReport.m_Report.Database.Tables(0).SetDataSource(dtlevel)
                Try
                    ' Both subreports receive the same full DT, so any split between debit and
                    ' credit rows is left to the subreports themselves; a missing subreport name
                    ' is swallowed.
                    objReport.m_Report.Subreports("CashBookHOA4DEBIT").Database.Tables(0).SetDataSource(DT)
                    objReport.m_Report.Subreports("CashBookHOA4CREDIT").Database.Tables(0).SetDataSource(DT)
                Catch ex As Exception

                End Try


                ' The two branches differ only in which object gets the user stamp: lblNodeUser
                ' outside head office and Text15 at head office. Titles and balances are the same.
                If mBranchCode <> HOBRANCHCODE Then
                    With objReport.m_Report
                        Try
                            ' When WorkDate equals mWorkingDate the title shows one date;
                            ' otherwise it adds "printed on" with the working date.
                            If WorkDate = mWorkingDate Then
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text16"), cr.TextObject).Text = "Clean Cash Book/DayBook As On " & mWorkingDate.ToString("dd/MMM/yyyy") & " For " & strCurrency & " Currency"
                            Else
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text16"), cr.TextObject).Text = "Clean Cash Book/DayBook As On " & WorkDate.ToString("dd/MMM/yyyy") & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & " For " & strCurrency & " Currency"
                            End If

                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text13"), cr.TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("lblNodeUser"), cr.TextObject).Text = "User ID : " & UserID & "/" & TerminalId
                            ' Today and TimeOfDay read the machine clock, so this stamp can differ
                            ' from mWorkingDate.
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text14"), cr.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            'Open Balance
                            Dim DebitAmt As Double

                            Try
                                ' Worked example with cOpBal 1000, cCrCash 300, cDrCash 200:
                                ' OpenBal shows 700, CreditAmt 1000, DebitAmt 900 (700 + 200), and
                                ' CloseBal 800 (1000 - 200). Math.Abs drops the sign, so a negative
                                ' balance prints as a positive figure.
                                CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("OpenBal"), cr.TextObject).Text = Math.Abs(cOpBal - cCrCash).ToString("##########0.00")
                                ' CreditAmt equals OpenBal plus cCrCash, because OpenBal was
                                ' cOpBal minus cCrCash.
                                CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("CreditAmt"), cr.TextObject).Text = Math.Abs(cOpBal).ToString("##########0.00")
                                DebitAmt = ((cOpBal - cCrCash) + (cDrCash))
                                CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("DebitAmt"), cr.TextObject).Text = CDec(Math.Abs(DebitAmt)).ToString("##########0.00")
                                ' CloseBal is cOpBal less cDrCash. DebitAmt is
                                ' a Double, so the Decimal inputs pass through floating point
                                ' before CDec converts them back.
                                DebitAmt = CDbl(cOpBal) - CDbl(cDrCash)
                                ' CloseBal is in Area1, while the other three figures are in
                                ' Area3.
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("CloseBal"), cr.TextObject).Text = CDec(Math.Abs(DebitAmt)).ToString("##########0.00")
                            Catch ex As Exception
                            End Try

                        Catch ex As Exception

                        End Try
                    End With
                Else
                    With objReport.m_Report

                        Try
                            If WorkDate = mWorkingDate Then
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text16"), cr.TextObject).Text = "Clean Cash Book/DayBook As On " & mWorkingDate.ToString("dd/MMM/yyyy") & " For " & strCurrency & " Currency"
                            Else
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text16"), cr.TextObject).Text = "Clean Cash Book/DayBook As On " & WorkDate.ToString("dd/MMM/yyyy") & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & " For " & strCurrency & " Currency"
                            End If

                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text13"), cr.TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text15"), cr.TextObject).Text = "User ID : " & UserID & "/" & TerminalId
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text14"), cr.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            'Open Balance
                            Dim DebitAmt As Double
                            Try
                                ' This is the same arithmetic as the other branch. The format
                                ' "##########0.00" keeps at least one integer digit and two
                                ' decimals, so 0.5 prints "0.50" and 12345.678 prints "12345.68".
                                CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("OpenBal"), cr.TextObject).Text = Math.Abs(cOpBal - cCrCash).ToString("##########0.00")
                                CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("CreditAmt"), cr.TextObject).Text = Math.Abs(cOpBal).ToString("##########0.00")
                                DebitAmt = ((cOpBal - cCrCash) + (cDrCash))
                                CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("DebitAmt"), cr.TextObject).Text = CDec(Math.Abs(DebitAmt)).ToString("##########0.00")
                                DebitAmt = CDbl(cOpBal) - CDbl(cDrCash)
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("CloseBal"), cr.TextObject).Text = CDec(Math.Abs(DebitAmt)).ToString("##########0.00")
                            Catch ex As Exception

                            End Try

                        Catch ex As Exception

                        End Try
                    End With

                End If

                Return objReport.m_Report
            End If

            ' Returns Nothing when layout 13589 cannot be loaded.
            Return Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashBookRsCYTENOR", g_modName, True)
        Finally

        End Try
    End Function

End Class
