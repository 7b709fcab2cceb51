' Builds the Crystal report for a yearly return on doubtful (non-performing) accounts.
' GetAnnualReturnDoubtfulAsset first picks an npadate window from mForReport, mReportOpt and the
' April-to-March year that contains mForDate. It then reads the matching accounts within an
' account and segment range and fills one row per account from limit, security, stock, credit,
' provision, insurance and balance lookups. Several columns are derived from those values, and the
' table is bound to the report layout that mForReport selects. blnData is set True only when a
' report is returned; otherwise the function returns Nothing and leaves blnData as passed in.
Imports Solroza.Banking.CBS.Enums
Partial Public Class clsVELTAZOReport
    Inherits clsCommon


    ''' <summary>
    ''' mBranchId and mWorkingDate feed the limit, balance and insurance lookups. mForDate sets the
    ''' npadate window, the credit total and the outstanding balance. mUserId and mTerminalId are
    ''' only printed on the report.
    ''' </summary>
    Public Function GetAnnualReturnDoubtfulAsset(ByRef blnData As Boolean, ByVal mFromAcno As Long, ByVal mToAcno As Long, ByVal mReportOpt As Integer, ByVal mForDate As Date, ByVal mFromSegment As Integer, ByVal mToSegment As Integer, ByVal mForReport As Integer, _
        ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim repClass As New clsCallReport
        Try

            Dim drRow As DataRow
            Dim dtData As DataTable, dtRetData As DataTable

            ' This schema is what the report's first table receives at SetDataSource, so renaming
            ' or retyping a column changes what the layout gets. Columns left unset in a row stay
            ' DBNull.
            dtRetData = New DataTable()
            dtRetData.Columns.Add("Acno", GetType(System.Int64))
            dtRetData.Columns.Add("acno2", GetType(System.String))
            dtRetData.Columns.Add("Name", GetType(System.String))
            dtRetData.Columns.Add("Consitution4", GetType(System.String))
            dtRetData.Columns.Add("Purpose5", GetType(System.String))
            dtRetData.Columns.Add("Opendate", GetType(System.DateTime))
            dtRetData.Columns.Add("DrawingPower7", GetType(System.Double))
            dtRetData.Columns.Add("PrimarySecurity8", GetType(System.Double))
            dtRetData.Columns.Add("MrktPrimarySecurity9", GetType(System.Double))
            dtRetData.Columns.Add("CollateralSecurity10", GetType(System.Double))
            dtRetData.Columns.Add("MrktCollateralSecu11", GetType(System.Double))
            dtRetData.Columns.Add("DtLastStockStatement12", GetType(System.DateTime))
            dtRetData.Columns.Add("DocsInForce13", GetType(System.Double))
            dtRetData.Columns.Add("TotalRecovery14", GetType(System.Double))
            dtRetData.Columns.Add("DtLstCr15", GetType(System.DateTime))
            dtRetData.Columns.Add("IrreAmount16", GetType(System.Double))
            dtRetData.Columns.Add("IrreDt17", GetType(System.DateTime))
            dtRetData.Columns.Add("IssuranceDt18", GetType(System.DateTime))
            dtRetData.Columns.Add("IssuranceAmt18", GetType(System.Double))
            dtRetData.Columns.Add("Outstanding19", GetType(System.Double))
            dtRetData.Columns.Add("New20", GetType(System.Double))
            dtRetData.Columns.Add("DICGCGov21", GetType(System.Double))
            dtRetData.Columns.Add("UnSecured22", GetType(System.Double))
            dtRetData.Columns.Add("AmtINCAcc23", GetType(System.Double))
            dtRetData.Columns.Add("New24", GetType(System.Double))
            dtRetData.Columns.Add("SecuredPortionLoan25", GetType(System.Double))
            dtRetData.Columns.Add("ProvisionAC26", GetType(System.Double))
            dtRetData.Columns.Add("Remarks28", GetType(System.String))
            dtRetData.Columns.Add("Segment", GetType(System.Int32))

            ' When no branch below matches, such as mReportOpt 3 or mForReport 6, mOpendateSQL
            ' stays Nothing. The & operator treats Nothing as an empty string, so the query then
            ' runs with no npadate filter.
            Dim mpSQL, xStr, mOpendateSQL As String
            ' Report 4 takes accounts whose npadate falls in the fiscal year containing mForDate.
            ' For both 10 Jun 2020 and 10 Feb 2021 the window is 2020-04-1 to 2021-03-31.
            If Val(mForReport) = 4 Then
                ' January to March belong to the fiscal year that began the previous April, so the
                ' start year drops by one for those months.
                If mForDate.Month >= 1 And mForDate.Month <= 3 Then
                    mOpendateSQL = " and am.npadate >= '" & Year(mForDate) - 1 & "-04-1' and am.npadate <= '" & Year(mForDate) & "-03-31'"
                Else
                    mOpendateSQL = " and am.npadate >= '" & Year(mForDate) & "-04-1' and am.npadate <= '" & Year(mForDate) + 1 & "-03-31'"
                End If
            ElseIf Val(mForReport) = 5 Then
                ' Report 5 option 1 takes accounts that became NPA before the current fiscal year
                ' began. For 10 Feb 2021 that means npadate before 2020-04-1.
                If mReportOpt = 1 Then
                    If mForDate.Month >= 1 And mForDate.Month <= 3 Then
                        mOpendateSQL = " and am.npadate < '" & Year(mForDate) - 1 & "-04-1'"
                    Else
                        mOpendateSQL = " and am.npadate < '" & Year(mForDate) & "-04-1'"
                    End If
                ElseIf mReportOpt = 2 Then
                    ' Option 2 covers three fiscal years ending with the current one. For 10 Feb
                    ' 2021, Year - 3 gives 2018-04-1 to 2021-03-31, and 10 Jun 2020 gives the same
                    ' range through Year - 2.
                    If mForDate.Month >= 1 And mForDate.Month <= 3 Then
                        mOpendateSQL = " and am.npadate >= '" & Year(mForDate) - 3 & "-04-1' and am.npadate <= '" & Year(mForDate) & "-03-31'"
                    Else
                        mOpendateSQL = " and am.npadate >= '" & Year(mForDate) - 2 & "-04-1' and am.npadate <= '" & Year(mForDate) + 1 & "-03-31'"
                    End If
                End If
            ElseIf Val(mForReport) = 7 Then
                ' Report 7 takes accounts older than that three-year window. For 10 Jun 2020 the
                ' cut-off is npadate before 2018-04-1.
                If mForDate.Month >= 1 And mForDate.Month <= 3 Then
                    mOpendateSQL = " and am.npadate < '" & Year(mForDate) - 3 & "-04-1'"
                Else
                    mOpendateSQL = " and am.npadate < '" & Year(mForDate) - 2 & "-04-1'"
                End If
            ElseIf Val(mForReport) = 2 Or Val(mForReport) = 3 Then
                ' For reports 2 and 3, option 1 ends at 31 March of the same year. Apart from a
                ' time part on npadate, this selects what report 7 selects. Option 2 uses the same
                ' three-year window as report 5 option 2.
                If mReportOpt = 1 Then
                    If mForDate.Month >= 1 And mForDate.Month <= 3 Then
                        mOpendateSQL = " and am.npadate <= '" & Year(mForDate) - 3 & "-03-31'"
                    Else
                        mOpendateSQL = " and am.npadate <= '" & Year(mForDate) - 2 & "-03-31'"
                    End If
                ElseIf mReportOpt = 2 Then
                    If mForDate.Month >= 1 And mForDate.Month <= 3 Then
                        mOpendateSQL = " and am.npadate >= '" & Year(mForDate) - 3 & "-04-1' and am.npadate <= '" & Year(mForDate) & "-03-31'"
                    Else
                        mOpendateSQL = " and am.npadate >= '" & Year(mForDate) - 2 & "-04-1' and am.npadate <= '" & Year(mForDate) + 1 & "-03-31'"
                    End If
                End If
            End If
            ' The where clause tests am.npacode and ac.segment, so accounts with no matching
            ' AccountMaster or AccountCodes row are dropped despite the outer joins. The explicit
            ' aliases OpenDate and ACNo2 are read below as Opendate and acno2, which works because
            ' DataRow column lookup ignores case.
            mpSQL = "select a.openingdate as OpenDate, a.acno as ACNo2,co.descr as consitutionDescr, p.descr as PurposeDescr, a.* ,t.*,ac.*,am.*,c.*,co.*,p.* from accounts a left outer join accounttype t on a.actype=t.code Left Outer Join AccountCodes ac on a.acno = ac.acno Left Outer Join AccountMaster am on a.acno = am.acno " & _
            " Left Outer Join Customer c on c.Code = a.customernumber Left Outer Join Constitution co on c.Constitution = co.code " & _
            " Left Outer Join Purpose p on ac.Purpose = p.code where a.status <> 9 and am.npacode <>0 and a.acno Between " & mFromAcno & " And " & mToAcno & " " & mOpendateSQL & " and ac.segment Between " & mFromSegment & " And " & mToSegment & _
            " order by a.acno "
            dtData = New DataTable
            dtData = OpenDataTable(mpSQL, dtData, "", True)
            If dtData.Rows.Count > 0 Then
                Dim dtBal As New dBalances
                Dim drlimit As Object
                Dim objLimit As New dLimit
                For Each xRow As DataRow In dtData.Rows
                    drRow = dtRetData.NewRow
                    drRow("Acno") = xRow("Acno")
                    drRow("acno2") = xRow("acno2")
                    drRow("Name") = xRow("Name")
                    drRow("Consitution4") = xRow("ConsitutionDescr")
                    drRow("Purpose5") = xRow("PurposeDescr")
                    drRow("Opendate") = xRow("Opendate")

                    ' GetLimitDetailsList returns a caret-separated string for the account. An
                    ' empty string means no limit, and both limit-based columns then become 0.
                    Dim mlimit As String = objLimit.GetLimitDetailsList(xRow("Acno"), mBranchId, mWorkingDate)
                    Dim xStrSplit As String = mlimit.ToString
                    If xStrSplit <> "" Then
                        ' Only zero-based fields 1 and 3 are used. For example, "x^5000^y^200"
                        ' gives drawing power 5000 and insurance amount 200. Val reads the leading
                        ' number of each field and yields 0 for text.
                        drlimit = Split(xStrSplit, "^")

                        drRow("DrawingPower7") = Val(drlimit(1).ToString)
                        drRow("IssuranceAmt18") = Val(drlimit(3).ToString)
                    Else
                        drRow("DrawingPower7") = 0
                        drRow("IssuranceAmt18") = 0
                    End If
                    ' PrimarySecurity8 and CollateralSecurity10 receive the account's LoanType and
                    ' CollateralReq values as read, converted by the Double column type.
                    drRow("PrimarySecurity8") = xRow("LoanType")
                    ' GetPrimarySecurity is called with True here for the primary market value and
                    ' with False on the collateral line. A null LoanType is passed as 0.
                    drRow("MrktPrimarySecurity9") = GetPrimarySecurity(xRow("Acno"), IIf(IsDBNull(xRow("LoanType")), 0, xRow("LoanType")), True)
                    drRow("CollateralSecurity10") = xRow("CollateralReq")
                    drRow("MrktCollateralSecu11") = GetPrimarySecurity(xRow("Acno"), IIf(IsDBNull(xRow("LoanType")), 0, xRow("LoanType")), False)
                    ' An empty result, such as an account with no stock transactions, leaves
                    ' DtLastStockStatement12 as DBNull.
                    xStr = GetSingleValue("Select Max(TrnDate) from StockTransaction where Acno = " & xRow("Acno"))
                    If xStr <> "" Then
                        drRow("DtLastStockStatement12") = CDate(xStr)
                    End If
                    ' xStr is reused for the insurance lookup, so it is cleared after the stock
                    ' date is used.
                    xStr = ""
                    drRow("DocsInForce13") = 1
                    ' The credit total is measured up to mForDate. The last credit date and the
                    ' provision amount are fetched per account, with no date argument.
                    drRow("TotalRecovery14") = GetTotalCreditAmount(xRow("Acno"), mForDate)
                    drRow("DtLstCr15") = GetLastCreditTrnDate(xRow("Acno"))
                    drRow("IrreAmount16") = GetProvisionAmount(xRow("Acno"))
                    drRow("IrreDt17") = DBNull.Value

                    ' Takes the earliest insurance date among policies whose renewal date falls
                    ' after mWorkingDate. If none qualify, IssuranceDt18 stays DBNull.
                    xStr = GetSingleValue("Select Min(InsuranceDate) From InsuranceMaster where Acno = " & xRow("Acno") & " and RenewalDate >'" & GetDateStringForSQL(mWorkingDate, False) & "'")
                    If xStr <> "" Then
                        drRow("IssuranceDt18") = CDate(xStr)
                    End If
                    ' Outstanding19 is the closing balance at mForDate for mBranchId, and every
                    ' derived column below starts from it.
                    drRow("Outstanding19") = dtBal.GetClosingBalForTheGivenDate(xRow("Acno"), mForDate, mBranchId)
                    ' Worked example: outstanding 100000, primary market 30000 and collateral
                    ' market 20000 give New20 50000 and UnSecured22 50000. Because DICGCGov21 and
                    ' AmtINCAcc23 are 0, New24 is 50000 too.
                    drRow("New20") = drRow("MrktPrimarySecurity9") + drRow("MrktCollateralSecu11")
                    drRow("DICGCGov21") = 0
                    drRow("UnSecured22") = drRow("Outstanding19") - drRow("New20") - drRow("DICGCGov21")
                    drRow("AmtINCAcc23") = 0
                    drRow("New24") = drRow("UnSecured22") - drRow("AmtINCAcc23")
                    ' UnSecured22 minus New24 is AmtINCAcc23, so with the zeros set here
                    ' SecuredPortionLoan25 comes out as 0.
                    drRow("SecuredPortionLoan25") = drRow("UnSecured22") - drRow("New24")
                    drRow("ProvisionAC26") = 0
                    drRow("Remarks28") = ""
                    drRow("Segment") = xRow("Segment")
                    dtRetData.Rows.Add(drRow)
                Next
            End If
            ' When no accounts matched, the function returns Nothing before any report is loaded,
            ' and blnData keeps the value it was passed.
            If dtRetData.Rows.Count <= 0 Then
                Exit Function
            End If

            ' Each mForReport value loads its own layout: 2 uses 11082, 3 uses 11095, 4 uses
            ' 11096, 5 uses 11097 and 7 uses 11098. All of them receive the same table and header
            ' fields.
            If mForReport = 2 Then

                ' If GetReport returns False, the function returns Nothing and blnData is left
                ' unchanged.
                If repClass.GetReport(11082, EnumClass.RptFileTypeEnum.Crystal, True) = True Then
                    ' Only the layout's first table is bound. The layout must read the columns
                    ' defined above from that table.
                    repClass.m_Report.Database.Tables.Item(0).SetDataSource(dtRetData)
                    CType(repClass.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' The user line joins the user and terminal, so "u1" and 3 print as "u1 / 3".
                    CType(repClass.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    ' The heading always shows the April to March fiscal year that contains
                    ' mForDate, whatever window filtered the rows. For 10 Jun 2020 it prints
                    ' 01/04/2020 To 31/03/2021.
                    CType(repClass.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Yearly Return On INCA From : " & DateSerial(mForDate.AddMonths(-3).Year, 4, 1).ToString("dd/MM/yyyy") & " To " & DateSerial(mForDate.AddMonths(-3).Year + 1, 3, 31).ToString("dd/MM/yyyy") & "  And From A/c Type : " & mFromAcno & " And " & mToAcno
                    GetAnnualReturnDoubtfulAsset = repClass.m_Report
                    blnData = True
                    Exit Function
                Else
                    Exit Function
                End If
            ElseIf mForReport = 3 Then
                If repClass.GetReport(11095, EnumClass.RptFileTypeEnum.Crystal, True) = True Then
                    repClass.m_Report.Database.Tables.Item(0).SetDataSource(dtRetData)
                    CType(repClass.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(repClass.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    CType(repClass.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Yearly Return On INCA From : " & DateSerial(mForDate.AddMonths(-3).Year, 4, 1).ToString("dd/MM/yyyy") & " To " & DateSerial(mForDate.AddMonths(-3).Year + 1, 3, 31).ToString("dd/MM/yyyy") & "  And From A/c Type : " & mFromAcno & " And " & mToAcno
                    GetAnnualReturnDoubtfulAsset = repClass.m_Report
                    blnData = True
                    Exit Function
                Else
                    Exit Function
                End If
            ElseIf mForReport = 4 Then
                ' The report 4 layout receives rows filtered to the fiscal year containing
                ' mForDate.
                If repClass.GetReport(11096, EnumClass.RptFileTypeEnum.Crystal, True) = True Then
                    repClass.m_Report.Database.Tables.Item(0).SetDataSource(dtRetData)
                    CType(repClass.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(repClass.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    CType(repClass.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Yearly Return On INCA From : " & DateSerial(mForDate.AddMonths(-3).Year, 4, 1).ToString("dd/MM/yyyy") & " To " & DateSerial(mForDate.AddMonths(-3).Year + 1, 3, 31).ToString("dd/MM/yyyy") & "  And From A/c Type : " & mFromAcno & " And " & mToAcno
                    GetAnnualReturnDoubtfulAsset = repClass.m_Report
                    blnData = True
                    Exit Function
                Else
                    Exit Function
                End If
            ElseIf mForReport = 5 Then
                ' The report 5 rows depend on mReportOpt as chosen in the window selection above.
                If repClass.GetReport(11097, EnumClass.RptFileTypeEnum.Crystal, True) = True Then
                    repClass.m_Report.Database.Tables.Item(0).SetDataSource(dtRetData)
                    CType(repClass.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(repClass.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    CType(repClass.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Yearly Return On INCA From : " & DateSerial(mForDate.AddMonths(-3).Year, 4, 1).ToString("dd/MM/yyyy") & " To " & DateSerial(mForDate.AddMonths(-3).Year + 1, 3, 31).ToString("dd/MM/yyyy") & "  And From A/c Type : " & mFromAcno & " And " & mToAcno
                    GetAnnualReturnDoubtfulAsset = repClass.m_Report
                    blnData = True
                    Exit Function
                Else
                    Exit Function
                End If
            ElseIf mForReport = 7 Then
                ' Report 7 is the last layout handled. Any other mForReport value with matching
                ' rows, such as 6, falls past this block and returns Nothing after the rows have
                ' been built.
                If repClass.GetReport(11098, EnumClass.RptFileTypeEnum.Crystal, True) = True Then
                    repClass.m_Report.Database.Tables.Item(0).SetDataSource(dtRetData)
                    CType(repClass.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(repClass.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    CType(repClass.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Yearly Return On INCA From : " & DateSerial(mForDate.AddMonths(-3).Year, 4, 1).ToString("dd/MM/yyyy") & " To " & DateSerial(mForDate.AddMonths(-3).Year + 1, 3, 31).ToString("dd/MM/yyyy") & "  And From A/c Type : " & mFromAcno & " And " & mToAcno
                    ' The returned document is the one held in repClass.m_Report, with its data
                    ' source and text fields already set.
                    GetAnnualReturnDoubtfulAsset = repClass.m_Report
                    blnData = True
                    Exit Function
                Else
                    Exit Function
                End If
            End If

        Catch ex As Exception
            ' Every failure, including a short limit string, leaves through LANVOVEXError with
            ' this method's name and g_modName.
            Throw LANVOVEXError(ex, "GetAnnualReturnDoubtfulAsset", g_modName, True)
        End Try
    End Function
End Class
