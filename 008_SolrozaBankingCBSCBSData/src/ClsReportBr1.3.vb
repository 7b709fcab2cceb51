' Builds Crystal Reports documents for three jobs: clearing schedules, slips and MICR lists; a
' profit and loss statement; and a branch-wise summary. Each method asks a clsCallReport instance
' to load a report by number, then binds the caller's DataTable to the first database table of the
' loaded ReportDocument. It then fills header text objects and formula fields by name. Those
' lookups sit in Try blocks with empty Catch clauses, so a layout that lacks a named object still
' returns a report with its data bound. Other failures are rethrown through LANVOVEXError with the
' method name and g_modName. The profit and loss method also appends a balancing Profit or Loss
' row before binding.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions

Partial Public Class ClsReportBr1
    Inherits clsCommon


    ''' <summary>
    ''' Chooses the layout by strRpt, which must be exactly "SCHD", "SLIP" or "MICR". Any other
    ''' value skips every If block, and the function ends with no Return, so Nothing comes back.
    ''' Nothing is also returned whenever GetReport reports False. Every GetReport call here passes
    ''' True as its third argument.
    ''' </summary>
    Public Function GetClearingSched(ByVal DT As DataTable, ByVal strRpt As String, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal PRepTitle As String = "", Optional ByVal SelType As Short = 0, Optional ByVal BankNature As Integer = 0, Optional ByVal homeClearing As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Try
            Dim objCall As New clsCallReport
            Dim RepNo As Integer

            ' SCHD always loads report 10019. Section 1 receives the bank header and the clearing
            ' title, and section 4 receives the system date line.
            If strRpt = "SCHD" Then
                If objCall.GetReport(10019, EnumClass.RptFileTypeEnum.Rpt, True) = True Then
                    ' The data is bound before any text object is touched, so a failure in the
                    ' header blocks below cannot leave the report without rows.
                    objCall.m_Report.Database.Tables(0).SetDataSource(DT)
                    With objCall.m_Report
                        ' The three assignments share one Try, so the first missing object stops
                        ' the rest, and the error is silently dropped.
                        Try
                            CType(.ReportDefinition.Sections(1).ReportObjects("txtBkNm"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.Sections(1).ReportObjects("txtWKDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Clearing Type:" & PRepTitle & " As On Date " & mWorkingDate.ToString("dd/MMM/yyyy")
                            ' The date comes from mWorkingDate but the time comes from the machine
                            ' clock, and "hh" gives a 12-hour hour with no AM/PM marker.
                            CType(.ReportDefinition.Sections(4).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("hh:mm:ss")
                        Catch ex As Exception

                        End Try
                        ' This sits in its own Try so that a missing lblBankName cannot cancel the
                        ' header text already set above.
                        Try
                            If homeClearing = 1 Then
                                ' Only homeClearing = 1 renames the column caption; any other
                                ' value keeps the caption stored in the layout.
                                CType(.ReportDefinition.Sections(4).ReportObjects("lblBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Branch Name"
                            End If
                        Catch ex As Exception
                        End Try
                    End With
                    Return objCall.m_Report
                Else
                    Return Nothing
                End If
            End If

            ' SLIP picks its layout from SelType: 0 loads 10020, and any other value (1, 2, ...)
            ' loads 10168.
            If strRpt = "SLIP" Then
                If SelType = 0 Then
                    RepNo = 10020
                Else
                    RepNo = 10168
                End If

                If objCall.GetReport(RepNo, EnumClass.RptFileTypeEnum.Rpt, True) = True Then
                    objCall.m_Report.Database.Tables(0).SetDataSource(DT)

                    With objCall.m_Report
                        Try
                            ' The header here is addressed by index as the first section of the
                            ' first area, unlike the named group areas below.
                            CType(objCall.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("curDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Clearing Type:" & PRepTitle & " As On Date " & mWorkingDate.ToString("dd/MMM/yyyy")
                            CType(objCall.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtBKNM"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        Catch ex As Exception

                        End Try
                        Try
                            ' SelType 2 shows the group header and footer and copies the bank
                            ' header and title into the group header, so they repeat for each
                            ' group. Every other SelType suppresses both areas. SelType 1
                            ' therefore also loads 10168 but prints it without the group bands.
                            If SelType = 2 Then
                                .ReportDefinition.Areas("GroupHeaderArea1").AreaFormat.EnableSuppress = False
                                .ReportDefinition.Areas("GroupFooterArea1").AreaFormat.EnableSuppress = False
                                CType(.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).ReportObjects("BK"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                                CType(.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).ReportObjects("TT"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Clearing Type:" & PRepTitle & " As On Date " & mWorkingDate.ToString("dd/MMM/yyyy")
                            Else
                                .ReportDefinition.Areas("GroupHeaderArea1").AreaFormat.EnableSuppress = True
                                .ReportDefinition.Areas("GroupFooterArea1").AreaFormat.EnableSuppress = True
                            End If
                        Catch ex As Exception
                        End Try
                    End With

                    Return objCall.m_Report
                Else
                    Return Nothing
                End If
            End If

            ' MICR uses report 10302 when BankNature is 9 and report 9062 for any other value,
            ' including the default 0.
            If strRpt = "MICR" Then
                Dim RepNo1 As Integer = 0
                If BankNature = 9 Then
                    RepNo1 = 10302
                Else
                    RepNo1 = 9062
                End If
                If objCall.GetReport(RepNo1, EnumClass.RptFileTypeEnum.Rpt, True) = True Then
                    objCall.m_Report.Database.Tables(0).SetDataSource(DT)
                    With objCall.m_Report
                        Try
                            ' The header text and the homeClearing formula changes share one Try,
                            ' so a missing curDate or txtBKNM object also skips the formula
                            ' changes.
                            CType(objCall.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("curDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Clearing Type:" & PRepTitle & " As On Date " & mWorkingDate.ToString("dd/MMM/yyyy")
                            CType(objCall.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtBKNM"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            If homeClearing = 1 Then
                                ' The formula mGroupFiled is pointed at the ClgBranchCode field of
                                ' BrLvlClgSlip, so the report groups by that field instead of
                                ' whatever the layout defines.
                                objCall.m_Report.DataDefinition.FormulaFields("mGroupFiled").Text = "{BrLvlClgSlip.ClgBranchCode}"
                                ' The Integer 1 is converted to the formula text "1".
                                objCall.m_Report.DataDefinition.FormulaFields("homeClg").Text = 1
                            End If


                        Catch ex As Exception
                        End Try
                    End With
                    Return objCall.m_Report
                Else
                    Return Nothing
                End If
            End If

        Catch ex As Exception
            ' Only failures outside the inner Try blocks reach here, such as errors from GetReport
            ' or SetDataSource; they are wrapped with this method's name and rethrown.
            Throw LANVOVEXError(ex, "GetClearingSched", g_modName, True)
        End Try


    End Function

    ''' <summary>
    ''' Returns a profit and loss report. When pIsDirectReport is True, the caller must pass an
    ''' already loaded mReport and its mByteReportType, and no report is loaded here. The caller's
    ''' Dt can gain a row and have AcceptChanges applied before the method rebinds to a sorted copy.
    ''' </summary>
    Public Function getProfitLossRs(ByVal Dt As DataTable, ByVal DtDate As Date, ByVal StrCmbCurrency As String, ByVal StrBranchName As String, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal BrCode As Integer = 0, Optional ByVal BrNAme As String = "", Optional ByVal pIndexed As Boolean = False, Optional ByVal showsecondDate As Boolean = False, Optional ByVal blnLandscape As Boolean = False, Optional ByVal pIsDirectReport As Boolean = False, Optional ByVal mReport As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing, Optional ByVal mByteReportType As Byte = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Declared outside the Try so that the Finally block can reach it.
        Dim drow As DataRow


        Dim objCall As New clsCallReport
        Try
            Dim RepNo As Integer
            Dim flgOpen As Boolean
            ' The layout follows two flags: landscape indexed gives 10004, landscape plain gives
            ' 10003, portrait plain gives 10002, and portrait indexed gives 10001. For example,
            ' blnLandscape True with pIndexed False gives 10003.
            If blnLandscape Then
                If pIndexed = True Then
                    RepNo = 10004
                Else
                    RepNo = 10003
                End If
            Else
                If pIndexed = False Then
                    RepNo = 10002
                Else
                    RepNo = 10001
                End If
            End If

            ' The direct path sets flgOpen True without checking mReport. If mReport is Nothing,
            ' SetDataSource below throws and the outer Catch wraps the error.
            If pIsDirectReport = True Then
                flgOpen = True
            Else
                ' Report 10003 alone passes False as the third GetReport argument; the other
                ' layouts pass True.
                If RepNo = 10003 Then
                    flgOpen = objCall.GetReport(RepNo, EnumClass.RptFileTypeEnum.Rpt, False)
                Else
                    flgOpen = objCall.GetReport(RepNo, EnumClass.RptFileTypeEnum.Rpt, True)

                End If
                ' mReport and mByteReportType are taken from objCall even when GetReport returned
                ' False. In that case flgOpen skips all binding, but mReport is still returned at
                ' the end.
                mReport = objCall.m_Report
                mByteReportType = objCall.mByteReportType

            End If

            If flgOpen Then
                ' The balancing row is added only when the report type is above 1; for types 0 and
                ' 1 the table is bound exactly as given.
                If mByteReportType > 1 Then
                    Dim BlnAggreagate As Boolean
                    BlnAggreagate = True
                    ' In portrait, the two sides are rows flagged 'AAAAB' and rows flagged
                    ' 'Income', each summed over MainTotal. If the AAAAB side is larger, a "Loss"
                    ' row for the difference joins the Income side. Otherwise a "Profit" row joins
                    ' the AAAAB side. Example: AAAAB 1500 and Income 1200 give a Loss of 300, so
                    ' both sides total 1500. Equal totals give a Profit row of 0.
                    If Not blnLandscape Then
                        Dim decTemp As Decimal
                        Dim decTemp1 As Decimal
                        ' If no row carries the flag, SUM returns DBNull, CDec throws, and the
                        ' outer Catch wraps the error.
                        decTemp = CDec(Dt.Compute("SUM(MainTotal)", "FLAG='AAAAB'"))
                        decTemp1 = CDec(Dt.Compute("SUM(MainTotal)", "FLAG='Income'"))
                        If decTemp > decTemp1 Then
                            ' Numbering the new row one past its side's highest SrNo places it
                            ' last on that side once the table is sorted by flag and srno.
                            Dim maxSr As Integer = CInt(Dt.Compute("MAX(SrNo)", "FLAG='Income'"))
                            drow = Dt.NewRow
                            drow("SrNo") = maxSr + 1
                            drow("Particulars") = "Loss"
                            drow("MainTotal") = decTemp - decTemp1
                            drow("Flag") = "Income"
                            drow("LineType") = 2 ' vbLineTypeSum
                            Dt.Rows.Add(drow)
                        Else
                            Dim maxSr As Integer = CInt(Dt.Compute("MAX(SrNo)", "FLAG='AAAAB'"))
                            drow = Dt.NewRow
                            drow("SrNo") = maxSr + 1
                            drow("Particulars") = "Profit"
                            drow("MainTotal") = decTemp1 - decTemp
                            drow("Flag") = "AAAAB"
                            drow("LineType") = 2 ' vbLineTypeSum
                            Dt.Rows.Add(drow)
                        End If
                    Else
                        ' In landscape, each row carries both sides: MainTotal is one side and
                        ' MainTotal1 the other, summed over all rows. A Loss is written into
                        ' Particulars1 and MainTotal1, while a Profit goes into Particulars and
                        ' MainTotal. Example: MainTotal 800 and MainTotal1 1000 give a Profit of
                        ' 200 in MainTotal, flagged AAAAB.
                        Dim decTemp As Decimal
                        Dim decTemp1 As Decimal
                        decTemp = CDec(Dt.Compute("SUM(MainTotal)", ""))
                        decTemp1 = CDec(Dt.Compute("SUM(MainTotal1)", ""))

                        If decTemp > decTemp1 Then
                            ' SrNo here is the highest over the whole table, because both sides
                            ' share each row.
                            Dim maxSr As Integer = CInt(Dt.Compute("Max(SrNo)", ""))
                            drow = Dt.NewRow
                            drow("SrNo") = maxSr + 1
                            drow("Particulars1") = "Loss"
                            drow("MainTotal1") = decTemp - decTemp1
                            drow("Flag") = "Income"
                            drow("LineType") = 2 ' vbLineTypeSum
                            Dt.Rows.Add(drow)
                        Else
                            Dim maxSr As Integer = CInt(Dt.Compute("Max(SrNo)", ""))
                            drow = Dt.NewRow
                            drow("SrNo") = maxSr + 1
                            drow("Particulars") = "Profit"
                            drow("MainTotal") = decTemp1 - decTemp
                            drow("Flag") = "AAAAB"
                            drow("LineType") = 2 ' vbLineTypeSum
                            Dt.Rows.Add(drow)
                        End If
                    End If
                    ' The added row is committed, and the table is then copied in flag-then-srno
                    ' order, so the 'AAAAB' rows come before the 'Income' rows. Dt is rebound to
                    ' this copy, while the caller's table keeps the added row.
                    Dt.AcceptChanges()
                    Dt.DefaultView.Sort = "flag,srno"
                    Dt = Dt.DefaultView.ToTable
                End If
                mReport.Database.Tables(0).SetDataSource(Dt)
                Dim strRegText As String
                Dim strRegText2 As String

                strRegText = ""
                strRegText2 = ""
                ' The region-date lookup runs only when showsecondDate is True and the report type
                ' is not 2. If a date has no RegionDateMst row or holds NULL, its text stays empty
                ' and the title simply omits it.
                If showsecondDate = True And mByteReportType <> 2 Then
                    Dim stg As String


                    ' The date is formatted by GetDateStringForSQL, and the query is logged
                    ' through AddToLog before it is executed.
                    stg = "select  regionDate from RegionDateMst where englishdate = '" & GetDateStringForSQL(mWorkingDate, False) & "'"
                    AddToLog("getProfitLossRs", stg)
                    Dim objVal As Object = ExecuteScalar(stg, True)

                    If Not IsNothing(objVal) Then
                        If Not IsDBNull(objVal) Then
                            strRegText = " Region Date ( " & objVal & " ) "
                        End If
                    End If

                    'Second Date

                    stg = "select  regionDate from RegionDateMst where englishdate = '" & GetDateStringForSQL(DtDate, False) & "'"
                    AddToLog("getProfitLossRs", stg)
                    Dim objVal2 As Object = ExecuteScalar(stg, True)

                    If Not IsNothing(objVal2) Then
                        If Not IsDBNull(objVal2) Then
                            strRegText2 = " ( " & objVal2 & " ) "
                        End If
                    End If


                End If
                ' Outside the head office, the title always names StrBranchName and mBranchCode,
                ' and BrCode and BrNAme are ignored.
                If mBranchCode <> HOBRANCHCODE Then
                    With mReport

                        Try
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text17"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Profit & Loss Account Report of " & StrBranchName & " (" & mBranchCode & ") for " & DtDate.ToString("dd/MMM/yyyy") & strRegText & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & strRegText2 & " For " & StrCmbCurrency & " Currency "
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text20"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & UserID & "/" & TerminalId
                            ' The portrait layouts keep the total labels in section 1 of Area3.
                            ' The landscape layouts find the same labels through the report-wide
                            ' ReportObjects collection.
                            If Not blnLandscape Then
                                CType(.ReportDefinition.Areas("Area3").Sections(1).ReportObjects("txtLE"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Total Of Expenditure :"
                                CType(.ReportDefinition.Areas("Area3").Sections(1).ReportObjects("txtAI"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Total Of Income :"
                            Else
                                CType(.ReportDefinition.ReportObjects("Text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Total Of Expenditure :"
                                CType(.ReportDefinition.ReportObjects("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Total Of Income :"
                                CType(.ReportDefinition.ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Expenditure"
                                CType(.ReportDefinition.ReportObjects("Text6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Income"
                                CType(.ReportDefinition.ReportObjects("Text18"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ""
                                ' Unlike the other dates, this line uses the machine's Today and a
                                ' 24-hour time, not mWorkingDate.
                                CType(.ReportDefinition.ReportObjects("txtDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")


                            End If
                        Catch

                        End Try
                    End With
                Else
                    With mReport
                        Try
                            ' The head-office path also writes the currency name into txtCurRate.
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtCurRate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = StrCmbCurrency
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            ' BrCode selects the title. HOBRANCHCODE or 0 gives the consolidated
                            ' report, -1 gives all branches, and any other code names BrNAme with
                            ' that code.
                            If BrCode = HOBRANCHCODE Or BrCode = 0 Then
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text17"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Consolidated Profit & Loss Account Report for " & DtDate.ToString("dd/MMM/yyyy") & strRegText & " taken as on " & mWorkingDate.ToString("dd/MMM/yyyy") & strRegText2 & " For " & StrCmbCurrency & " Currency"
                            ElseIf BrCode = -1 Then
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text17"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Consolidated Profit & Loss Account Report of All Branches for " & DtDate.ToString("dd/MMM/yyyy") & strRegText & " taken as on " & mWorkingDate.ToString("dd/MMM/yyyy") & strRegText2 & " For " & StrCmbCurrency & " Currency"
                            Else
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text17"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Profit & Loss Account Report of " & BrNAme & " (" & BrCode & ") for " & DtDate.ToString("dd/MMM/yyyy") & strRegText & " taken as on " & mWorkingDate.ToString("dd/MMM/yyyy") & strRegText2 & " For " & StrCmbCurrency & " Currency "
                            End If

                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text20"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & UserID & "/" & TerminalId
                            If Not blnLandscape Then
                                CType(.ReportDefinition.Areas("Area3").Sections(1).ReportObjects("txtLE"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Total Of Expenditure :"
                                CType(.ReportDefinition.Areas("Area3").Sections(1).ReportObjects("txtAI"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Total Of Income :"

                                ' Only the portrait head-office layout blanks Text13.
                                CType(.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("Text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ""
                            Else
                                CType(.ReportDefinition.ReportObjects("Text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Total Of Expenditure :"
                                CType(.ReportDefinition.ReportObjects("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Total Of Income :"
                                CType(.ReportDefinition.ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Expenditure"
                                CType(.ReportDefinition.ReportObjects("Text6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Income"
                                CType(.ReportDefinition.ReportObjects("Text18"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ""
                            End If
                        Catch

                        End Try
                    End With
                End If
                ' This applies to layout 10003 only, meaning landscape without an index. On the
                ' direct path RepNo is still derived from the flags, so the passed mReport gets
                ' these changes when the flags select 10003.
                If RepNo = 10003 Then
                    With mReport
                        Try
                            CType(.ReportDefinition.Areas("Area4").Sections(0).ReportObjects("Text18"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ""
                            CType(.ReportDefinition.Areas("Area4").Sections(0).ReportObjects("Text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Total Of Expenditure"
                            CType(.ReportDefinition.Areas("Area4").Sections(0).ReportObjects("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Total Of Income"
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Expenditure"
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Income"
                            Dim DtAttach As DataTable
                            Dim DefaultAcc As Double
                            DtAttach = OpenDataTable("select GLAccountNumber from accounttype where Code=2", "", True)
                            If DtAttach.Rows.Count > 0 Then
                                DefaultAcc = IIf(IsDBNull(DtAttach.Rows(0)(0)), 0, DtAttach.Rows(0)(0))
                            End If
                            If DefaultAcc > 0 Then
                                DefaultAcc = DefaultAcc - 9999001000000.0R
                            End If
                            Dim dv As DataView
                            dv = Dt.DefaultView()
                            ' The filter "1=2" matches no row, so the view is empty and section 1
                            ' of Areas(3) is suppressed. The ReverseLiability subreport is then
                            ' bound to an empty table that has Dt's columns.
                            dv.RowFilter = "1=2"
                            If dv.Count = 0 Then
                                mReport.ReportDefinition.Areas(3).Sections(1).SectionFormat.EnableSuppress = True
                            End If
                            DtAttach = dv.ToTable
                            mReport.ReportDefinition.Areas(3).Sections(1).SectionFormat.EnableSuppress = True
                            .Subreports("ReverseLiability.rpt").Database.Tables(0).SetDataSource(DtAttach)
                        Catch ex As Exception
                        End Try
                    End With
                End If
            End If
            ' Indexed layouts blank their trial-balance labels and formulas. This block runs even
            ' when flgOpen is False, and its empty Catch also absorbs a Nothing mReport.
            Try
                If pIndexed Then
                    CType(mReport.ReportDefinition.ReportObjects("txtExpenseInTrialBalance"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ""
                    CType(mReport.ReportDefinition.ReportObjects("txtIncomeInTrialBalance"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ""
                    mReport.DataDefinition.FormulaFields("f_ProfitOrLossinTB").Text = ""
                    mReport.DataDefinition.FormulaFields("f_ExpenseAmtInTB").Text = ""
                    mReport.DataDefinition.FormulaFields("f_IncomeAmtInTB").Text = ""
                    mReport.DataDefinition.FormulaFields("f_PLAmtInTB").Text = ""
                End If
            Catch ex As Exception
            End Try

            ' Dt is passed ByVal, so clearing it affects only this method's reference and not the
            ' caller's.
            Dt = Nothing
            Return mReport
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getProfitLossRs", g_modName, True)

        Finally
            ' Clears the local row reference whether the method returned or threw.
            If Not drow Is Nothing Then
                drow = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Always loads report 9046. objCall.m_Report is returned even when GetReport reports False,
    ''' because the result only guards the binding and text block.
    ''' </summary>
    Public Function getBranchWiseSummSrv(ByVal Dt As DataTable, ByVal dateValue As Date, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objCall As New clsCallReport

        Try
            If objCall.GetReport(9046, EnumClass.RptFileTypeEnum.Rpt, True) Then
                objCall.m_Report.Database.Tables(0).SetDataSource(Dt)
                With objCall.m_Report
                    Try
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' dateValue is appended through the default Date-to-String conversion, so
                        ' its format follows the current culture, unlike the explicitly formatted
                        ' dates elsewhere.
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Branch Wise Lot Summary Report For The Date :" & dateValue
                        ' The date comes from mWorkingDate and the time from the machine clock in
                        ' 24-hour form. Between strings, + concatenates just as & does.
                        CType(.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") + " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserID & " / " & TerminalId
                    Catch

                    End Try

                End With
            End If
            ' Clears only the local parameter; the caller's table is not affected.
            Dt = Nothing
            Return objCall.m_Report

        Catch ex As Exception
            ' Failures from GetReport or SetDataSource are wrapped with this method's name and
            ' rethrown; errors from missing text objects were already swallowed above.
            Throw LANVOVEXError(ex, "getBranchWiseSummSrv", g_modName, True)
        End Try
    End Function

End Class
