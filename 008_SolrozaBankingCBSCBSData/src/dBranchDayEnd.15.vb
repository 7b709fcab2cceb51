' Assembles the manager day-end Crystal report for one transaction date. GetMgrDayRpt gets its
' source tables either from one stored procedure or through GetManagerDayEndData, then binds each
' table to its own subreport of the report that clsCallReport loads. Along the way it rolls the
' account rows up into a per-type summary of negative balances. It also works out a net profit, a
' risk value and a running total, which are written into footer text objects. The filled report
' goes back to the caller, while on the no-data path the Finally block closes and disposes the
' report object.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VstlCKBarcode128
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class dBranchDayEnd
    Inherits CBSData.DataCommon
    ' High level Manager

    ''' <summary>
    ''' Builds the manager day-end report for pTrnDate. It returns the filled report with
    ''' blndata True, or Nothing with blndata False when there are no account rows. Errors are
    ''' wrapped by LANVOVEXError and thrown again.
    ''' </summary>
    Public Function GetMgrDayRpt(ByRef blndata As Boolean, ByVal pTrnDate As Date, ByVal mworkingdate As Date, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal pCurrencyCode As String = "USD") As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim RptTitle As String
        Dim i As Integer
        ' Running sum of the negative CLearBalance values for the OrgAcAlpha group being read; it
        ' is reset whenever the group key changes in the summary loop.
        Dim tmpbalance As Double
        Dim rsDayEnd As New DataTable
        Dim rsBalSheet As New DataTable
        Dim rsPL As New DataTable
        Dim rsBrOpt As New DataTable
        Dim rsProvision As New DataTable
        Dim rsSusProv As New DataTable
        Dim dtCLAccounts As New DataTable
        Dim rsLnRisk As New DataTable
        Dim dTmp As DataTable
        Dim dTmpState As DataTable
        Dim dCurr As dCurrency
        Dim B As clsCallReport
        ' Total advances, read from the procedure's output parameter or filled by
        ' GetManagerDayEndData; it feeds the risk value near the end.
        Dim curTotAdv As Decimal

        dTmp = New DataTable
        dCurr = New dCurrency
        B = New clsCallReport
        Try
            Dim arrParams As SqlClient.SqlParameter()
            ' Chooses between the single stored procedure call and GetManagerDayEndData; both
            ' paths must fill the same set of tables and curTotAdv.
            If ExecuteByStoredProcedure(StoredProcedureType.VSTL_REPManagementDayEnd) Then
                ReDim arrParams(2)
                arrParams(0) = GetDBParameterWithoutCMD("@Date", System.Data.DbType.Date, pTrnDate, ParameterDirection.Input)
                ' This path sends the literal "USD" as the currency, whereas the
                ' GetManagerDayEndData path passes pCurrencyCode.
                arrParams(1) = GetDBParameterWithoutCMD("@CurrencyCode", System.Data.DbType.String, "USD", ParameterDirection.Input)

                arrParams(2) = GetDBParameterWithoutCMD("@curRtnTotAdv", System.Data.DbType.Decimal, curTotAdv, ParameterDirection.Output)
                Dim dsMngDayEndData As DataSet
                dsMngDayEndData = OpenDataSetWithStoredProc("LANVOVEX_REPManagementDayEnd", arrParams, 120)
                ' The table positions must follow the procedure's result set order; shifting any
                ' of them binds the wrong data to a subreport.
                rsDayEnd = dsMngDayEndData.Tables(0)
                rsBalSheet = dsMngDayEndData.Tables(1)
                rsPL = dsMngDayEndData.Tables(2)
                rsBrOpt = dsMngDayEndData.Tables(3)
                rsProvision = dsMngDayEndData.Tables(4)
                rsSusProv = dsMngDayEndData.Tables(5)
                rsLnRisk = dsMngDayEndData.Tables(6)
                dtCLAccounts = dsMngDayEndData.Tables(7)
                dTmp = dsMngDayEndData.Tables(8)
                ' A NULL output value becomes 0, so the later risk value is worked out from zero
                ' advances.
                If IsDBNull(arrParams(2).Value) = False Then
                    curTotAdv = arrParams(2).Value
                Else
                    curTotAdv = 0
                End If
            Else
                dTmp = GetManagerDayEndData(pTrnDate, rsDayEnd, rsBalSheet, rsPL, rsBrOpt, rsProvision, rsSusProv, rsLnRisk, dtCLAccounts, curTotAdv, pCurrencyCode)
            End If
            ' With no account rows no report is built; the GoTo leaves the Try, and the Finally
            ' block still runs with blndata False.
            If dTmp.Rows.Count <= 0 Then
                blndata = False
                GetMgrDayRpt = Nothing
                GoTo exit_Renamed
            End If
            ' If the report definition cannot be loaded, the caller gets Nothing and blndata
            ' False, just as when there is no data.
            If B.GetReport(ReportId.RPTMNGNDTRAN, RptFileTypeEnum.RPT, True) = True Then
                B.m_Report.Database.Tables(0).SetDataSource(dTmp)
                RptTitle = "Manager Day End Report As On " & pTrnDate
            Else
                blndata = False
                GetMgrDayRpt = Nothing
                GoTo exit_Renamed
            End If
            With B.m_Report.ReportDefinition
                CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtCurrTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ""
            End With
            ' A past transaction date uses the currency rates as they stood on that date;
            ' otherwise the current list is bound to the rate subreport.
            If pTrnDate < mworkingdate Then
                dTmpState = dCurr.GetBackDatedList(pTrnDate)
            Else
                dTmpState = dCurr.GetList(True, False)
            End If
            B.m_Report.OpenSubreport("MngDayEndCurConvRate.rpt").Database.Tables(0).SetDataSource(dTmpState)
            With B.m_Report.ReportDefinition
                CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ""
                CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRptTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RptTitle
                CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtWorkingDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CStr(mworkingdate)
                CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                CType(.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mworkingdate
            End With

            ' The raw account rows are bound unchanged to the detail subreport, before they are
            ' condensed below.
            B.m_Report.OpenSubreport("MngDayEndCurrAc1.rpt").Database.Tables(0).SetDataSource(dTmp)
            Dim tbMngDayEndSummarydata As DataTable
            tbMngDayEndSummarydata = New DataTable
            ' The summary holds one row per OrgAcAlpha value, with the summed negative balance,
            ' its base type and a three-digit code.
            tbMngDayEndSummarydata.Columns.Add("acType", GetType(String))
            tbMngDayEndSummarydata.Columns.Add("Balance", GetType(Decimal))
            tbMngDayEndSummarydata.Columns.Add("BaseType", GetType(Integer))
            tbMngDayEndSummarydata.Columns.Add("Code", GetType(Integer))
            Dim ccode As String
            Dim MngDayEndSummaryDataRows() As DataRow
            Dim MngDayEndSummaryDataRow As DataRow
            Dim tcBaseType As Integer
            Dim tcAcCode As Double
            ccode = ""
            If IsNothing(dTmp) = False Then
                Dim i1 As Double
                ' The loop runs one step past the last row on purpose: that extra pass (i1 =
                ' Count) flushes the last group, which no later key change would otherwise write
                ' out.
                For i1 = 0 To dTmp.Rows.Count
                    If i1 = dTmp.Rows.Count Then
                        ' Merges into an existing row for the same acType if there is one, so a
                        ' key that appears again in a later, separate run of rows adds to its
                        ' first total instead of making a second row.
                        MngDayEndSummaryDataRows = tbMngDayEndSummarydata.Select("acType = '" & VB.Trim(UCase(ccode)) & "'")
                        If MngDayEndSummaryDataRows.Length > 0 Then
                            MngDayEndSummaryDataRows(0)("acType") = ccode
                            MngDayEndSummaryDataRows(0)("Balance") = Val(MngDayEndSummaryDataRows(0)("Balance")) + tmpbalance
                            MngDayEndSummaryDataRows(0)("BaseType") = tcBaseType
                            ' Code is characters 5 to 7 of the account number as text; for
                            ' example, AcNo 1234567890 gives "567" and then 567.
                            MngDayEndSummaryDataRows(0)("Code") = Val(Mid(tcAcCode, 5, 3))
                        Else
                            MngDayEndSummaryDataRow = tbMngDayEndSummarydata.NewRow()
                            MngDayEndSummaryDataRow("acType") = ccode
                            MngDayEndSummaryDataRow("Balance") = tmpbalance
                            MngDayEndSummaryDataRow("BaseType") = tcBaseType
                            MngDayEndSummaryDataRow("Code") = Val(Mid(tcAcCode, 5, 3))
                            tbMngDayEndSummarydata.Rows.Add(MngDayEndSummaryDataRow)
                        End If
                        Exit For
                    Else
                        ' Same group as the previous row: only negative balances are added, and
                        ' NULL balances are skipped.
                        If ccode = dTmp.Rows(i1)("OrgAcAlpha") Then
                            If IsDBNull(dTmp.Rows(i1)("CLearBalance")) = False Then
                                If dTmp.Rows(i1)("CLearBalance") < 0 Then
                                    tmpbalance = tmpbalance + dTmp.Rows(i1)("CLearBalance")
                                End If
                            End If
                        Else
                            ' ccode is empty only before the first row, so nothing is flushed on
                            ' the first pass.
                            If ccode <> "" Then
                                MngDayEndSummaryDataRows = tbMngDayEndSummarydata.Select("acType = '" & VB.Trim(UCase(ccode)) & "'")
                                If MngDayEndSummaryDataRows.Length > 0 Then
                                    MngDayEndSummaryDataRows(0)("acType") = ccode
                                    MngDayEndSummaryDataRows(0)("Balance") = Val(MngDayEndSummaryDataRows(0)("Balance")) + tmpbalance
                                    MngDayEndSummaryDataRows(0)("BaseType") = tcBaseType
                                    ' If the remembered account number is 0, the current row's
                                    ' AcNo supplies the code instead.
                                    MngDayEndSummaryDataRows(0)("Code") = Val(Mid(IIf(tcAcCode = 0, dTmp.Rows(i1)("AcNo"), tcAcCode), 5, 3))
                                Else
                                    MngDayEndSummaryDataRow = tbMngDayEndSummarydata.NewRow()
                                    MngDayEndSummaryDataRow("acType") = ccode
                                    MngDayEndSummaryDataRow("Balance") = tmpbalance
                                    MngDayEndSummaryDataRow("BaseType") = tcBaseType
                                    MngDayEndSummaryDataRow("Code") = Val(Mid(IIf(tcAcCode = 0, dTmp.Rows(i1)("AcNo"), tcAcCode), 5, 3))
                                    tbMngDayEndSummarydata.Rows.Add(MngDayEndSummaryDataRow)
                                End If
                            End If
                            ' The new group's sum starts with this row's balance if it is
                            ' negative, otherwise at 0.
                            If dTmp.Rows(i1)("CLearBalance") < 0 Then
                                tmpbalance = dTmp.Rows(i1)("CLearBalance")
                            Else
                                tmpbalance = 0
                            End If
                        End If
                        ' The key, base type and account number are remembered so the group can be
                        ' written out when the key changes or the rows run out.
                        ccode = dTmp.Rows(i1)("OrgAcAlpha")
                        tcBaseType = dTmp.Rows(i1)("baseType")
                        tcAcCode = dTmp.Rows(i1)("AcNo")
                    End If

                Next
            End If
            tbMngDayEndSummarydata.AcceptChanges()
            Dim dvSubData As DataView = tbMngDayEndSummarydata.DefaultView
            ' The summary subreport gets its rows ordered by BaseType, not by the order in which
            ' the groups were met.
            dvSubData.Sort = "BaseType"
            B.m_Report.OpenSubreport("MngDayEnd1Summ.rpt").Database.Tables(0).SetDataSource(dvSubData)
            ' Each table's reference is dropped once it is bound, since the subreport now holds
            ' what it needs.
            tbMngDayEndSummarydata = Nothing
            dTmp = Nothing
            B.m_Report.OpenSubreport("MngDayEnd2BrDep.rpt").Database.Tables(0).SetDataSource(rsDayEnd)
            rsDayEnd = Nothing
            B.m_Report.OpenSubreport("MngDayEnd34TotCash.rpt").Database.Tables(0).SetDataSource(rsBalSheet)
            rsBalSheet = Nothing
            B.m_Report.OpenSubreport("MngDayEnd5GrBalance.rpt").Database.Tables(0).SetDataSource(rsPL)
            rsPL = Nothing
            B.m_Report.OpenSubreport("MngDayEnd6CrRecvGrp.rpt").Database.Tables(0).SetDataSource(rsBrOpt)
            rsBrOpt = Nothing
            Dim curBkPL As Decimal
            Dim curGrp9999 As Decimal
            Dim curNetProfit As Decimal
            If IsNothing(rsProvision) = False Then
                curNetProfit = 0
                curBkPL = 0
                curGrp9999 = 0
                With rsProvision
                    ' Rows of part 7A add up to the bank profit/loss, and rows of part 7B from
                    ' branches other than 9999 are summed apart; NULL balances count as 0.
                    For i = 0 To rsProvision.Rows.Count - 1
                        If .Rows(i)("part") = "7A" Then
                            curBkPL = curBkPL + IIf(IsDBNull(.Rows(i)("ClosingBalance")) = True, 0, .Rows(i)("ClosingBalance"))
                        End If
                        If .Rows(i)("part") = "7B" And .Rows(i)("BranchCode") <> 9999 Then
                            curGrp9999 = curGrp9999 + IIf(IsDBNull(.Rows(i)("ClosingBalance")) = True, 0, .Rows(i)("ClosingBalance"))
                        End If
                    Next i
                End With
                ' Net profit is the 7A total minus the 7B total; for example, 1000 and 300 give
                ' 700, shown in the 7B subreport footer.
                curNetProfit = curBkPL - curGrp9999
            End If
            B.m_Report.OpenSubreport("MngDayEnd7PL.rpt").Database.Tables(0).SetDataSource(rsProvision)
            B.m_Report.OpenSubreport("MngDayEnd7BPL.rpt").Database.Tables(0).SetDataSource(rsProvision)
            CType(B.m_Report.Subreports("MngDayEnd7BPL.rpt").ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtNetProfit"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = curNetProfit.ToString("#0.00")
            rsProvision = Nothing
            Dim totalAmt As Decimal
            ' totalAmt gathers the suspense provision balances, then the loan risk balances, then
            ' the risk value and the 7A profit/loss.
            totalAmt = 0
            If IsNothing(rsSusProv) = False Then
                For i = 0 To rsSusProv.Rows.Count - 1
                    With rsSusProv
                        totalAmt = totalAmt + IIf(IsDBNull(.Rows(i)("CLearBalance")) = True, 0, .Rows(i)("CLearBalance"))
                    End With
                Next
            End If
            B.m_Report.OpenSubreport("MngDayEnd8ProvAcDet.rpt").Database.Tables(0).SetDataSource(rsSusProv)
            rsSusProv = Nothing
            If IsNothing(rsLnRisk) = False Then
                For i = 0 To rsLnRisk.Rows.Count - 1
                    With rsLnRisk
                        totalAmt = totalAmt + IIf(IsDBNull(.Rows(i)("CLearBalance")) = True, 0, .Rows(i)("CLearBalance"))
                    End With
                Next
            End If
            B.m_Report.OpenSubreport("MngDayEnd9ProvAcDet.rpt").Database.Tables(0).SetDataSource(rsLnRisk)
            rsLnRisk = Nothing
            Dim curRiskValue As Decimal
            curRiskValue = 0
            If IsNothing(dtCLAccounts) = False Then
                For Each MngDayEndSummaryDataRow In dtCLAccounts.Rows
                    curRiskValue = curRiskValue + IIf(IsDBNull(MngDayEndSummaryDataRow("CLearBalance")) = True, 0, MngDayEndSummaryDataRow("CLearBalance"))
                Next
                ' Risk value = (total advances minus half the CL account balances) times 1.25 /
                ' 100; for example, CL balances of 2000 and advances of 50000 give (50000 - 1000)
                ' * 1.25 / 100 = 612.50.
                curRiskValue = curRiskValue / 2
                curRiskValue = (curTotAdv - curRiskValue) * 1.25 / 100
            End If
            ' The 7A profit/loss is added here, so it appears both in this total and in its own
            ' txtTotalPL footer field.
            totalAmt = totalAmt + curRiskValue + curBkPL
            B.m_Report.OpenSubreport("MngDayEnd10ProvAcDet.rpt").Database.Tables(0).SetDataSource(dtCLAccounts)
            CType(B.m_Report.OpenSubreport("MngDayEnd10ProvAcDet.rpt").ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtTotalRiskValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = curRiskValue.ToString("#0.00")
            CType(B.m_Report.OpenSubreport("MngDayEnd10ProvAcDet.rpt").ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtTotAdv"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = curTotAdv.ToString("#0.00")
            dtCLAccounts = Nothing
            CType(B.m_Report.OpenSubreport("MngDayEnd8ProvAcDet.rpt").ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtTotalRC"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = totalAmt.ToString("#0.00")
            CType(B.m_Report.OpenSubreport("MngDayEnd8ProvAcDet.rpt").ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtTotalPL"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = curBkPL.ToString("#0.00")
            ' blndata turns True only after every subreport is bound, so the Finally block keeps
            ' the report that is returned.
            blndata = True
            GetMgrDayRpt = B.m_Report
        Catch ex As Exception
            ' Any failure is wrapped with this method's name and the module name and thrown again,
            ' after the Finally block has run.
            Throw LANVOVEXError(ex, "GetMgrDayRpt", gModuleName, True)
        Finally
            ' When no report is handed back, the report is closed and disposed; an error from
            ' Close is ignored so that Dispose still runs.
            If Not blndata Then
                If B.m_Report IsNot Nothing Then
                    Try
                        B.m_Report.Close()
                    Catch e As Exception
                    End Try
                    B.m_Report.Dispose()
                    B.m_Report = Nothing
                    B = Nothing
                    dCurr = Nothing
                End If
            End If
        End Try
exit_Renamed:
    End Function
End Class
