' Builds Crystal Reports documents for commemorative stock receipts, branch inward despatches,
' issues, losses and returns, and supplies a category lookup list. Each report method follows the
' same path. It loads a numbered template through clsCallReport and builds a SQL string from the
' date range and branch arguments. It logs that SQL with AddToLog, fills a DataTable with
' OpenDataTable and binds it to the template's first table. It then writes a title, the shared
' gStrRepHeader and a user/terminal stamp into named page-header text objects. When the query
' returns no rows a method sets blnData to False and returns Nothing, so callers must test blnData
' before using the result.
Imports Solroza.Banking.CBS.Enums
Partial Public Class clsReport4
    Inherits clsCommon


    ''' <summary>
    ''' Returns the filled receipt report, or Nothing with blnData False when no receipt falls in
    ''' the range. A status of 1 lists every branch; any other value limits the list to Branchcode.
    ''' </summary>
    Public Function GetCommemorativeStockHo(ByRef blnData As Boolean, ByVal status As Integer, ByVal Branchcode As Integer, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sSql As String
        Dim objCR As clsCallReport
        Dim dtLeger As New DataTable
        objCR = New clsCallReport
        Try

            ' GetReport loads template 9095 into objCR.m_Report and reports success as a Boolean.
            ' On failure this method throws instead of running a query against a template that is
            ' not there.
            If objCR.GetReport(9095, EnumClass.RptFileTypeEnum.Branches, True) Then
                ' The joins nest so that their ON clauses close from the inside out.
                ' CommemoRativeMst is the outer preserved side, and each receipt is joined to its
                ' stock detail, operator and supervisor. Master rows with no receipt drop out,
                ' because a NULL ReceivedDate fails the date comparisons. Both date bounds are
                ' inclusive. The text returned by GetIsNullForSQL is placed directly before
                ' "(column,0)", so a NULL master status counts as 0 and is kept, while status 9 is
                ' excluded.
                sSql = "SELECT  CommemoRativeMst.Code, CommemoRativeMst.Currency, " & _
                    "CommemoRativeMst.Description, CommemoRativeMst.FaceValue, " & _
                    " CommemoRativeMst.SellValue, CommemoRativeMst.BalanceGlAcno, " & _
                    "CommemoRativeMst.IncomeGlAcno,  CommemoRativeMst.Status AS CommemorativMstStatus, " & _
                    "CommemoRativeMst.Operator,  CommemoRativeMst.EntryNode AS CommemorativeMstEntrymode, " & _
                    "CommemoRativeMst.EntryTime AS CommemorativemstEntryTime,  CommemoRativeMst.CreditGLAcno, " & _
                    "CommemoRativeMst.LostPLAcno, CommemoStockReceived.CommemoCode, " & _
                     " CommemoStockReceived.BranchCode, CommemoStockReceived.ReceivedDate, " & _
                     "CommemoStockReceived.NoOfUnits, CommemoStockReceived.OPR, " & _
                     " CommemoStockReceived.EntryTime, CommemoStockReceived.EntryNode, " & _
                     "CommemoStockReceived.SPR, CommemoStockReceived.AuthoTime,  " & _
                     "CommemoStockReceived.AuthoNode, CommemoStockReceived.Authorised, " & _
                     "CommemoStockReceived.Status," & _
                     " CommemoStockDtl.Balance,  CommemoStockDtl.Issue, CommemoStockDtl.Received, " & _
                     "OperatorUser.AlphaCode AS OperatorUser, Superviser.AlphaCode AS Superviser  " & _
                     "FROM         CommemoRativeMst LEFT OUTER JOIN  Users OperatorUser RIGHT OUTER JOIN  " & _
                     "CommemoStockDtl RIGHT OUTER JOIN  CommemoStockReceived ON CommemoStockDtl.BranchCode = " & _
                     "CommemoStockReceived.BranchCode AND   CommemoStockDtl.CommemoCode = " & _
                     "CommemoStockReceived.CommemoCode LEFT OUTER JOIN  Users Superviser ON " & _
                     "CommemoStockReceived.SPR = Superviser.Code ON OperatorUser.Code = " & _
                     "CommemoStockReceived.OPR ON  CommemoRativeMst.Code = CommemoStockReceived.CommemoCode " & _
                     "where CommemoStockReceived.ReceivedDate > = '" & GetDateStringForSQL(FromDate, False) & "' and CommemoStockReceived.ReceivedDate <= '" & GetDateStringForSQL(ToDate, False) & "' and " & GetIsNullForSQL() & "(CommemoRativeMst.status,0)<>9 "
                ' With status 1 no branch condition is added, so receipts of all branches are
                ' listed in received-date order.
                If status = 1 Then
                    sSql = sSql & " order by CommemoStockReceived.ReceivedDate "
                End If
                ' Any status other than 1 is treated as a single-branch request. For example,
                ' status 2 with Branchcode 12 appends " and CommemoStockReceived.BranchCode=12
                ' order by ...". The ORDER BY must stay last, so the filter and the sort are
                ' appended together.
                If status <> 1 Then
                    ' This filter is on the receipt table, so a receipt with no matching
                    ' CommemoStockDtl row still appears when a single branch is asked for.
                    sSql = sSql & " and CommemoStockReceived.BranchCode=" & Branchcode & " " & _
                    "order by CommemoStockReceived.ReceivedDate"
                End If
            Else
                Throw New Exception("Report template 9095 could not be loaded.")
            End If
            ' The SQL is logged before it runs, so the text is on record even when OpenDataTable
            ' throws.
            AddToLog("GetCommemorativeStockHo", sSql)
            dtLeger = OpenDataTable(sSql, "", True)
            ' Nothing is returned to the caller here, so the loaded template is closed and
            ' disposed before returning.
            If dtLeger.Rows.Count = 0 Then
                objCR.m_Report.Close()
                objCR.m_Report.Dispose()
                blnData = False : Return Nothing
            End If
            ' The DataTable columns must match the fields the template's first table expects. The
            ' aliases in the SELECT, such as CommemorativMstStatus and OperatorUser, exist for
            ' that binding.
            objCR.m_Report.Database.Tables(0).SetDataSource(dtLeger)
            ' This title formats the dates through CStr, so their layout follows the current
            ' culture. mworkingdate is concatenated with its default conversion. The other report
            ' methods fix the layout with "dd-MMM-yyyy" and en-US.
            CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
            ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Commemorative Stock Received Report" & _
               " For The Period Of " & CStr(CDate(FromDate).Date) & " To " & CStr(CDate(ToDate).Date) & _
               " As on " & mworkingdate & " For Branch " & Branchcode & " " & gBranchName
            CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
            ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            ' The stamp joins the user id and the terminal number, so "op1" and 4 give "op1 / 4".
            CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
            ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            blnData = True
            Return objCR.m_Report
        Catch ex As Exception
            objCR.m_Report.Close()
            objCR.m_Report.Dispose()
            Throw LANVOVEXError(ex, "GetCommemorativeStockHo", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists inward despatches to branches (template 9109) with the current stock balance and the
    ''' despatcher and supervisor codes. A status of 1 covers all branches; any other value covers
    ''' only Branchcode.
    ''' </summary>
    Public Function GetCommemorativeStockBranch(ByRef blnData As Boolean, ByVal status As Integer, ByVal Branchcode As Integer, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sSql As String
        Dim objCR As clsCallReport
        Dim dtLeger As New DataTable
        objCR = New clsCallReport
        Try

            If objCR.GetReport(9109, EnumClass.RptFileTypeEnum.Branches, True) Then
                ' Every join is a LEFT OUTER JOIN from CommBranchInWard, so each inward row in the
                ' range appears once per matching detail row, even without a master, branch or
                ' user row. BETWEEN includes both dates. This query applies no status condition,
                ' so inward rows are listed whatever their status.
                sSql = "SELECT CommBranchInWard.Auto, CommBranchInWard.CommemoCode, " & _
                      "CommBranchInWard.BranchCode, CommBranchInWard.NoOfUnits,  CommBranchInWard.DespatchBy, " & _
                      "CommBranchInWard.DespatchDate, CommBranchInWard.EntryTime, CommBranchInWard.EntryNode,  " & _
                      "CommBranchInWard.SPR, CommBranchInWard.AuthoTime, CommBranchInWard.AuthoNode, CommBranchInWard.Authorised,  " & _
                      "CommBranchInWard.Status, CommBranchInWard.TellerCode, CommBranchInWard.Indicator, " & _
                      "CommemoRativeMst.Currency,  CommemoRativeMst.Description, CommemoRativeMst.FaceValue," & _
                      " CommemoRativeMst.SellValue,  CommemoRativeMst.Status AS CommemoMstStatus," & _
                      " BranchMaster.Name AS BranchName, Users.Name AS DespatchName, Users.AlphaCode,  " & _
                      " CommemoStockDtl.Balance," & _
                      "SUsers.AlphaCode as Superviser  " & _
                      "FROM CommBranchInWard LEFT OUTER JOIN  Users SUsers ON CommBranchInWard.SPR = SUsers.Code " & _
                      "LEFT OUTER JOIN  CommemoStockDtl ON CommBranchInWard.BranchCode = CommemoStockDtl.BranchCode AND  " & _
                      "CommBranchInWard.CommemoCode = CommemoStockDtl.CommemoCode LEFT OUTER JOIN  Users ON " & _
                      "CommBranchInWard.DespatchBy = Users.Code LEFT OUTER JOIN  BranchMaster ON " & _
                      "CommBranchInWard.BranchCode = BranchMaster.Code LEFT OUTER JOIN  CommemoRativeMst ON " & _
                      "CommBranchInWard.CommemoCode = CommemoRativeMst.Code " & _
                      "where CommBranchInWard.DespatchDate  between  '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "'  "

                ' Status 1 adds only the sort, so all branches are included.
                If status = 1 Then
                    sSql = sSql & " order by CommBranchInWard.DespatchDate "
                End If
                ' Other status values add the branch equality before the ORDER BY, because the
                ' WHERE clause must be complete before sorting is appended.
                If status <> 1 Then
                    sSql = sSql & " and CommBranchInWard.BranchCode=" & Branchcode & " " & _
                   "order by CommBranchInWard.DespatchDate  "

                End If

            End If


            ' Logging happens before the query so the exact SQL is kept even if execution fails.
            AddToLog("GetCommemorativeStockBranch", sSql)
            dtLeger = OpenDataTable(sSql, "", True)
            ' An empty result is reported through blnData = False and a Nothing return. Callers
            ' must not use the return value without checking the flag.
            If dtLeger.Rows.Count = 0 Then
                blnData = False : Return Nothing
            End If
            objCR.m_Report.Database.Tables(0).SetDataSource(dtLeger)
            ' Each date is formatted as "dd-MMM-yyyy" with en-US month names, so the title reads
            ' the same on any machine culture.
            CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
            ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Commemorative Stock Received Report" & _
               " For The Period Of " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US")) & _
               " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US")) & _
               " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US")) & _
               " For Branch " & Branchcode & " " & gBranchName
            CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
            ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
            ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            blnData = True
            Return objCR.m_Report
        Catch ex As Exception
            ' The exception is wrapped and rethrown. The loaded report is not closed on this path.
            Throw LANVOVEXError(ex, "GetCommemorativeStockHo", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' Lists stock issued to a range of branches (template 9096). There is no status switch:
    ''' FromBranchCode and ToBranchCode always bound the branch, both inclusively, and the names are
    ''' used only in the title.
    ''' </summary>
    Public Function GetCommemorativeStockIssuedBrnHo(ByRef blnData As Boolean, ByVal Branchcode As Integer, ByVal FromDate As Date, ByVal ToDate As Date, ByVal FromBranchCode As Integer, ByVal ToBranchCode As Integer, ByVal FromBrnName As String, ByVal ToBrnName As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sSql As String
        Dim objCR As clsCallReport
        Dim dtLeger As New DataTable
        objCR = New clsCallReport
        Try

            If objCR.GetReport(9096, EnumClass.RptFileTypeEnum.Branches, True) Then
                ' Issue rows come from CommBranchInWard, left-joined to the despatching user, the
                ' branch and the commemorative master. A NULL inward status is treated as 0, rows
                ' with status 9 are left out, and both branch and date bounds are inclusive. For
                ' example, FromBranchCode 3 and ToBranchCode 7 keep branches 3 through 7.
                sSql = "SELECT CommBranchInWard.Auto, CommBranchInWard.CommemoCode, " & _
                       "CommBranchInWard.BranchCode, CommBranchInWard.NoOfUnits," & _
                       "  CommBranchInWard.DespatchBy, CommBranchInWard.DespatchDate, " & _
                       "CommBranchInWard.EntryTime, CommBranchInWard.EntryNode,  " & _
                       "CommBranchInWard.SPR, CommBranchInWard.AuthoTime, " & _
                       "CommBranchInWard.AuthoNode, CommBranchInWard.Authorised,  " & _
                       "CommBranchInWard.Status, CommBranchInWard.TellerCode, CommBranchInWard.Indicator," & _
                      " CommemoRativeMst.Currency,  CommemoRativeMst.Description, " & _
                      "CommemoRativeMst.FaceValue, CommemoRativeMst.SellValue, " & _
                      " CommemoRativeMst.Status AS CommemoMstStatus, BranchMaster.Name AS BranchName, Users.Name AS DespatchName, Users.AlphaCode " & _
                      " FROM         CommBranchInWard LEFT OUTER JOIN  Users ON CommBranchInWard.DespatchBy = " & _
                      "Users.Code  LEFT OUTER JOIN   BranchMaster ON CommBranchInWard.BranchCode = BranchMaster.Code " & _
                      "LEFT OUTER JOIN  CommemoRativeMst ON CommBranchInWard.CommemoCode = CommemoRativeMst.Code  where CommBranchInWard.BranchCode >= " & FromBranchCode & " and CommBranchInWard.BranchCode<= " & ToBranchCode & "  and CommBranchInWard.DespatchDate >= '" & GetDateStringForSQL(FromDate, False) & "' and CommBranchInWard.DespatchDate <= '" & GetDateStringForSQL(ToDate, False) & "' and " & GetIsNullForSQL() & "(CommBranchInWard.status,0)<>9 order by CommBranchInWard.DespatchDate"

            End If
            ' The SQL is logged under this method's name before OpenDataTable runs it.
            AddToLog("GetCommemorativeStockIssuedBrnHo", sSql)
            dtLeger = OpenDataTable(sSql, "", True)
            ' When no issue matches, the caller gets Nothing and blnData False.
            If dtLeger.Rows.Count = 0 Then
                blnData = False : Return Nothing
            End If
            objCR.m_Report.Database.Tables(0).SetDataSource(dtLeger)
            ' The title carries the date range, both branch codes with their names, and the
            ' working date, all in "dd-MMM-yyyy" en-US form.
            CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
            ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Commemorative Stock Issue Report" & _
               " For From " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & _
               " From Brnach" & FromBranchCode & FromBrnName & " To " & ToBranchCode & ToBrnName & _
               " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
            ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
            ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            blnData = True
            Return objCR.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCommemorativeStockHo", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' Lists lost stock (template 9097). A status of 1 selects the branch range
    ''' FromBranchCode..ToBranchCode; any other value selects only Branchcode. Each branch also
    ''' builds its own title.
    ''' </summary>
    Public Function GetCommemorativeStockLost(ByRef blnData As Boolean, ByVal status As Integer, ByVal Branchcode As Integer, ByVal FromDate As Date, ByVal ToDate As Date, ByVal FromBranchCode As Integer, ByVal ToBranchCode As Integer, ByVal FromBrnName As String, ByVal ToBrnName As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sSql As String
        Dim objCR As clsCallReport
        Dim dtLeger As New DataTable
        objCR = New clsCallReport
        Try

            If objCR.GetReport(9097, EnumClass.RptFileTypeEnum.Branches, True) Then
                ' The status argument is written into the SELECT as a constant LoginUser column.
                ' With status 1, every row carries LoginUser = 1, so the template can read which
                ' mode produced the data. Loss rows are left-joined to the master, stock detail,
                ' branch, operator and supervisor; NULL status counts as 0 and status 9 is
                ' excluded.
                sSql = " SELECT     CSL.Auto, CSL.CommemoCode, CSL.BranchCode, CSL.TrnDate, CSL.NoOfUnits, CSL.Amount, CSL.OPR, " & _
                    "CSL.EntryTime, CSL.EntryNode, CSL.SPR,  CSL.AuthoTime, CSL.AuthoNode, CSL.Authorised, CSL.Status, " & _
                    "Branch.Name AS BranchName, CSD.Issue, CSD.Balance, Users.AlphaCode AS Operator,  Susers.AlphaCode AS Superviser, " & _
                    "CM.Currency," & status & " as LoginUser  FROM         CommemoStockLost  CSL LEFT OUTER JOIN  CommemoRativeMst  " & _
                    "CM ON CSL.CommemoCode = CM.Code LEFT OUTER JOIN  CommemoStockDtl  CSD ON CSL.CommemoCode = CSD.CommemoCode AND " & _
                    "CSL.BranchCode = CSD.BranchCode LEFT OUTER JOIN  BranchMaster  Branch ON CSL.BranchCode = Branch.Code LEFT OUTER " & _
                    "JOIN  Users ON CSL.OPR = Users.Code LEFT OUTER JOIN  Users  Susers ON CSL.SPR = Susers.Code  where CSL.trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' and " & GetIsNullForSQL() & "(CSL.status,0)<>9 "


                ' For status 1 the range is inclusive at both ends and the title names both
                ' branches. The title is set here, before the query runs, because its wording
                ' depends on the same status test.
                If status = 1 Then
                    sSql = sSql & " and CSL.BranchCode between " & FromBranchCode & " and " & ToBranchCode & " order by CSL.TrnDate "
                    CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
                    ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Commemorative Stock Lost Report" & _
                       " From " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & _
                       " From Brnach" & FromBranchCode & FromBrnName & " To " & ToBranchCode & ToBrnName & _
                       " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                End If

                ' Any other status limits the rows to Branchcode, and the title shows Branchcode
                ' with gBranchName instead of the range.
                If status <> 1 Then
                    sSql = sSql & " and CSL.BranchCode=" & Branchcode & " " & _
                    "order by CSL.TrnDate"
                    CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
              ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Commemorative Stock Lost Report" & _
                 " From " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & _
                 " For Brnach" & Branchcode & " " & gBranchName & _
                 " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                End If
            End If
            ' The SQL is logged before execution so that a failing statement can still be traced.
            AddToLog("GetCommemorativeStockLost", sSql)
            dtLeger = OpenDataTable(sSql, "", True)
            ' An empty result returns Nothing even though the title has already been written into
            ' the template.
            If dtLeger.Rows.Count = 0 Then
                blnData = False : Return Nothing
            End If
            ' The title is already set by the status branches, so only the common header and the
            ' user/terminal stamp remain to be filled here.
            objCR.m_Report.Database.Tables(0).SetDataSource(dtLeger)
            CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
            ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
            ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            blnData = True
            Return objCR.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCommemorativeStockHo", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' Lists returned stock (template 9098) and follows the same scheme as the lost-stock report.
    ''' Status 1 selects the inclusive branch range, any other value selects Branchcode alone, and
    ''' status is also exposed as the LoginUser column.
    ''' </summary>
    Public Function GetCommemorativeStockRetrun(ByRef blnData As Boolean, ByVal status As Integer, ByVal Branchcode As Integer, ByVal FromDate As Date, ByVal ToDate As Date, ByVal FromBranchCode As Integer, ByVal ToBranchCode As Integer, ByVal FromBrnName As String, ByVal ToBrnName As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sSql As String
        Dim objCR As clsCallReport
        Dim dtLeger As New DataTable
        objCR = New clsCallReport
        Try

            If objCR.GetReport(9098, EnumClass.RptFileTypeEnum.Branches, True) Then
                ' Return rows are left-joined to the master, stock detail, branch, operator and
                ' supervisor. Rows whose status is 9 are excluded, and a NULL status is treated as
                ' 0 so those rows are kept.
                sSql = "SELECt CSR.Auto, CSR.CommemoCode, CSR.BranchCode, CSR.TrnDate, " & _
                       "CSR.NoOfUnits, CSR.Amount, CSR.OPR, CSR.EntryTime, CSR." & _
                       "EntryNode, CSR.SPR,  CSR.AuthoTime, CSR.AuthoNode, CSR.Authorised, " & _
                       "CSR.Status, Branch.Name AS BranchName, CSD.Issue, CSD.Balance, " & _
                       "Users.AlphaCode AS Operator,  Susers.AlphaCode AS Superviser, " & _
                       "CommemoRativeMst.Currency," & status & " as LoginUser  FROM         CommemoStockReturn CSR LEFT OUTER JOIN  " & _
                       "CommemoRativeMst ON CSR.CommemoCode = CommemoRativeMst.Code LEFT OUTER JOIN  " & _
                       "CommemoStockDtl CSD ON CSR.CommemoCode = CSD.CommemoCode AND CSR.BranchCode = CSD.BranchCode LEFT OUTER JOIN  " & _
                       "BranchMaster Branch ON CSR.BranchCode = Branch.Code LEFT OUTER JOIN  Users ON CSR.OPR = Users.Code LEFT OUTER JOIN  Users Susers ON CSR.SPR = Susers.Code " & _
                       " where CSR.trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' and " & GetIsNullForSQL() & "(CSR.status,0) <> 9"
                ' The range condition and ORDER BY are appended together, and the title naming
                ' both branches is written at the same time.
                If status = 1 Then
                    sSql = sSql & " and CSR.BranchCode between " & FromBranchCode & " and " & ToBranchCode & " order by CSR.TrnDate"
                    CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
                    ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Commemorative Stock Return Report For" & _
                       " From " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & _
                       " From Brnach" & FromBranchCode & FromBrnName & " To " & ToBranchCode & ToBrnName & _
                       " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                End If
                ' For any status other than 1, the single-branch condition is appended and the
                ' title shows Branchcode with gBranchName.
                If status <> 1 Then
                    sSql = sSql & " and CSR.BranchCode=" & Branchcode & " " & _
                 "order by CSR.TrnDate"
                    CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
             ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Commemorative Stock Return Report" & _
                " For From " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & _
                " For Brnach " & Branchcode & " " & gBranchName & _
                " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                End If
            End If


            ' The final SQL, including the status-dependent branch filter, is logged before it
            ' runs.
            AddToLog("GetCommemorativeStockRetrun", sSql)
            dtLeger = OpenDataTable(sSql, "", True)
            ' With no return rows the caller receives Nothing and blnData False.
            If dtLeger.Rows.Count = 0 Then
                blnData = False : Return Nothing
            End If
            objCR.m_Report.Database.Tables(0).SetDataSource(dtLeger)

            ' The shared header and the user/terminal stamp are written only after the data has
            ' been bound.
            CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
            ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
            ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            blnData = True
            Return objCR.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCommemorativeStockHo", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one row per category code with a display text in the form "[code] description",
    ''' drawn only from rows whose Langid, upper-cased, is 'EN-US'. The rows are ordered by code,
    ''' and DISTINCT removes repeated code/description pairs.
    ''' </summary>
    Public Function GetList() As System.Data.DataTable
        Dim strSQL As String
        Try
            ' Oracle joins strings with || and can concatenate code directly, so a separate
            ' statement is built for it.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSQL = "select distinct code,'[' || rtrim(ltrim(code))" & "    " & "||  ']' ||  ' ' ||  descr as Descr" & " from CategoryType where " & "UPPER(Langid)='EN-US'" & " order by code"
            Else
                ' Otherwise + joins the strings, and str() first turns the numeric code into text.
                ' STR right-justifies with leading spaces, so ltrim and rtrim strip them: code 5
                ' becomes "[5]" followed by a space and the description.
                strSQL = "select distinct code,'[' +  rtrim(ltrim(str(code))) + ']'" & "  +  ' '  +  descr as Descr" & " from CategoryType where " & "UPPER(Langid)='EN-US'" & " order by code"
            End If

            ' The result is opened under the table name "CategoryType", and the DataTable is the
            ' function's return value.
            GetList = OpenDataTable(strSQL, "CategoryType", True)
        Catch ex As Exception
            ' Any failure is wrapped with the method name and g_modName and rethrown rather than
            ' returning an empty list.
            Throw LANVOVEXError(ex, "GetList", g_modName, True)
        End Try
    End Function
End Class
