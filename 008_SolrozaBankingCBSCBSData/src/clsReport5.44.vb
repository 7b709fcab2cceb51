' Builds two Crystal Reports documents for the partial clsReport5 class. One lists balance-sheet
' heads with per-account GL balances averaged over three age buckets. The other lists FDOD
' activations against limit accounts. Both follow the same path: load a template through
' clsCallReport.GetReport by numeric id, build SQL text with dates formatted by
' GetDateStringForSQL, fill a DataTable with OpenDataTable, bind it to the report, set the
' page-header text objects and return the ReportDocument. When the query returns no rows, blnData
' is set to False and Nothing is returned. Exceptions are rethrown through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport5
    Inherits clsCommon
    ''' <summary>
    ''' Returns the notes-to-financial-statement report for branch pBrCode as at pFDate, or Nothing
    ''' when the template does not load or no rows match. Each balance-sheet final group gets three
    ''' averaged balance columns, one for each age window measured back from pFDate.
    ''' </summary>
    Public Function GetFinancialStatement(ByRef blnData As Boolean, pBrCode As Integer, pFDate As Object, mworkingdate As Date, mbranchcode As Short, userid As String, terminalid As Integer) As ReportDocument

        Dim StrSql As String = ""
        Dim mJVTable As String
        Dim TbName As String = ""
        Dim mclosingbal As String = ""
        Dim PlBrCode As Short
        Dim dt As DataTable = New DataTable
        Dim odjViewer As clsCallReport = New clsCallReport
        Dim mcleardate As Date
        Dim mclosingdate As Date
        Dim dtnca As DataTable = New DataTable

        PlBrCode = getBankNature()
        Dim mselectedacno As String = ""
        Try

            ' pFDate is an Object, so the title shows its default string form rather than a fixed
            ' date format.
            Dim reportTitle As String = "Notes to the Financial   Statement  As On : " & pFDate
            ' The two derived dates split history into buckets. For a pFDate in month 6,
            ' mclosingdate falls in month 3 of the same year and mcleardate in month 6 of the
            ' prior year.
            mclosingdate = DateAdd(DateInterval.Month, -3, pFDate)
            mcleardate = DateAdd(DateInterval.Month, -12, pFDate)
            If odjViewer.GetReport(13550, RptFileTypeEnum.Crystal, True) Then
                ' The two SQL branches differ only in the GL source table: GLPL at the head office
                ' and BranchGLPL elsewhere. Any edit must be made in both.
                If pBrCode = HOBRANCHCODE Then
                    ' ClosingBalance and Clearbalance are wrapped in ISNULL and default to 0.
                    ' ClosingBalance1 is exposed as Clearbalance1 without ISNULL, so it can be
                    ' null in the report.
                    StrSql = "Select 3 as Reporttype,BalanceSheettype, ISNULL(d.ClosingBalance,0) as ClosingBalance, ISNULL(d.Clearbalance,0) as Clearbalance,d.ClosingBalance1 as Clearbalance1  , "
                    StrSql = StrSql & "d.acno,a.code, a.descr as Group1, a.indexid Aindexid, b.subgroupcode, "
                    StrSql = StrSql & "b.descr as Group2, b.indexid Bindexid, b.scheduleno, c.descr as  group3, c.finalgroupcode, c.indexid Cindexid  "
                    StrSql = StrSql & "from balancesheetheadentry a left outer join balancesheetsubgrpentry b on "
                    StrSql = StrSql & "a.code = b.groupid Left outer join "
                    StrSql = StrSql & "(Select c.* from balancesheetsubgrpentry b left outer join "
                    StrSql = StrSql & "balancesheetfinalgroup c  on c.groupid = b.groupid and b.subgroupcode = c.subgroupcode) c on "
                    StrSql = StrSql & "c.subgroupcode = b.subgroupcode and c.groupid = b.groupid Left Outer join "
                    StrSql = StrSql & "(Select x.ClosingBalance ,y.Clearbalance ,z.ClosingBalance1,FinalGroupCode, SubGroupCode, g.Acno, Name "
                    StrSql = StrSql & "From glheadfinalmapping d, GLPL g, accounts a left outer join "
                    ' sum/count is the mean of the daily ClosingBalance rows in the window. For
                    ' example, three rows of 100, 200 and 300 give 200. Window x covers
                    ' mclosingdate through pFDate inclusive.
                    StrSql = StrSql & "(Select Acno, sum(ClosingBalance)/count(*) as ClosingBalance,branchcode From Balances where TrnDate >='" & GetDateStringForSQL(mclosingdate, False) & "' and trndate <='" & GetDateStringForSQL(CDate(pFDate), False) & "' And BranchCode = " & pBrCode & " group by acno ,branchcode) x  "
                    StrSql = StrSql & "on x.acno = a.acno  left outer join "

                    ' Window y runs from mcleardate up to but excluding mclosingdate, so a row
                    ' dated exactly mclosingdate is averaged only in x.
                    StrSql = StrSql & "(Select Acno, sum(ClosingBalance)/count(*) as Clearbalance,branchcode From Balances where TrnDate >='" & GetDateStringForSQL(mcleardate, False) & "' and trndate <'" & GetDateStringForSQL(mclosingdate, False) & "' And BranchCode = " & pBrCode & " group by acno ,branchcode) y "
                    StrSql = StrSql & "on y.acno = a.acno   left outer join "

                    ' Window z takes every Balances row strictly before mcleardate, with no lower
                    ' bound.
                    StrSql = StrSql & "(Select Acno, sum(ClosingBalance)/count(*) as ClosingBalance1,branchcode From Balances where TrnDate <'" & GetDateStringForSQL(mcleardate, False) & "' And BranchCode = " & pBrCode & " group by acno ,branchcode) z "
                    StrSql = StrSql & "on z.acno = a.acno  "
                    ' The condition x.Branchcode = g.BranchCode sits in the WHERE clause. An
                    ' account with no Balances rows in the last three months therefore drops out
                    ' of d, and its group rows come back with zero balances.
                    StrSql = StrSql & "where d.glacno = g.acno and g.acno = a.acno and x.Branchcode =g.BranchCode) d on d.finalgroupcode = c.finalgroupcode and "
                    ' Only balance-sheet types 1 and 2 and the listed head codes are returned. The
                    ' index ordering drives the grouping and sequence in the report.
                    StrSql = StrSql & "c.subgroupcode = d.subgroupcode  where BalanceSheettype in (1,2)  and code in(1,3,11,4,5,6,13) order by Balancesheettype    , a.indexid, b.indexid, c.indexid "
                Else
                    StrSql = "Select 3 as Reporttype,BalanceSheettype, ISNULL(d.ClosingBalance,0) as ClosingBalance, ISNULL(d.Clearbalance,0) as Clearbalance,d.ClosingBalance1 as Clearbalance1  , "
                    StrSql = StrSql & "d.acno,a.code, a.descr as Group1, a.indexid Aindexid, b.subgroupcode, "
                    StrSql = StrSql & "b.descr as Group2, b.indexid Bindexid, b.scheduleno, c.descr as  group3, c.finalgroupcode, c.indexid Cindexid  "
                    StrSql = StrSql & "from balancesheetheadentry a left outer join balancesheetsubgrpentry b on "
                    StrSql = StrSql & "a.code = b.groupid Left outer join "
                    StrSql = StrSql & "(Select c.* from balancesheetsubgrpentry b left outer join "
                    StrSql = StrSql & "balancesheetfinalgroup c  on c.groupid = b.groupid and b.subgroupcode = c.subgroupcode) c on "
                    StrSql = StrSql & "c.subgroupcode = b.subgroupcode and c.groupid = b.groupid Left Outer join "
                    StrSql = StrSql & "(Select x.ClosingBalance ,y.Clearbalance ,z.ClosingBalance1,FinalGroupCode, SubGroupCode, g.Acno, Name "
                    StrSql = StrSql & "From glheadfinalmapping d, BranchGLPL g, accounts a left outer join "
                    StrSql = StrSql & "(Select Acno, sum(ClosingBalance)/count(*) as ClosingBalance,branchcode From Balances where TrnDate >='" & GetDateStringForSQL(mclosingdate, False) & "' and trndate <='" & GetDateStringForSQL(CDate(pFDate), False) & "' And BranchCode = " & pBrCode & " group by acno ,branchcode) x  "
                    StrSql = StrSql & "on x.acno = a.acno  left outer join "

                    StrSql = StrSql & "(Select Acno, sum(ClosingBalance)/count(*) as Clearbalance,branchcode From Balances where TrnDate >='" & GetDateStringForSQL(mcleardate, False) & "' and trndate <'" & GetDateStringForSQL(mclosingdate, False) & "' And BranchCode = " & pBrCode & " group by acno ,branchcode) y "
                    StrSql = StrSql & "on y.acno = a.acno   left outer join "

                    StrSql = StrSql & "(Select Acno, sum(ClosingBalance)/count(*) as ClosingBalance1,branchcode From Balances where TrnDate <'" & GetDateStringForSQL(mcleardate, False) & "' And BranchCode = " & pBrCode & " group by acno ,branchcode) z "
                    StrSql = StrSql & "on z.acno = a.acno  "
                    StrSql = StrSql & "where d.glacno = g.acno and g.acno = a.acno and x.Branchcode =g.BranchCode) d on d.finalgroupcode = c.finalgroupcode and "
                    StrSql = StrSql & "c.subgroupcode = d.subgroupcode  where BalanceSheettype in (1,2)  and code in(1,3,11,4,5,6,13) order by Balancesheettype    , a.indexid, b.indexid, c.indexid "
                End If

                dt = OpenDataTable(StrSql, "", True)


                If dt.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If


                ' The whole result is bound to the template's first table, so the column aliases
                ' above must match the template's field names.
                odjViewer.m_Report.Database.Tables.Item(0).SetDataSource(dt)

                CType(odjViewer.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRep"), TextObject).Text = reportTitle
                CType(odjViewer.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                CType(odjViewer.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = userid & " / " & terminalid

                ' These formula fields relabel the three balance columns by age bucket. The empty
                ' Catch lets a template without these fields still be returned.
                Try
                    odjViewer.m_Report.DataDefinition.FormulaFields("ThisYear").Text = "' Less than 3 month'"
                    odjViewer.m_Report.DataDefinition.FormulaFields("PreviousYear").Text = "' Between 3Month and 1 Yr'"
                    odjViewer.m_Report.DataDefinition.FormulaFields("OverYear").Text = "' Over One Year'"
                Catch ex As Exception

                End Try
                blnData = True
                Return odjViewer.m_Report
            End If
            ' Reached only when GetReport returns False. The function then returns Nothing and
            ' leaves blnData unchanged.
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNRBBalSheetAndProfitLoss", g_modName, True)
        Finally

            ' The Finally block runs on every exit, including the early Return statements. On
            ' Oracle it drops the named work tables; on SQL Server it closes the connection.
            Select Case DBType
                Case DataBaseTypeEnum.oracle
                    DropTableExist(mJVTable, True)
                    DropTableExist(TbName, True)
                Case DataBaseTypeEnum.SQLSERVER
                    cnClose()
            End Select
        End Try
    End Function
    ''' <summary>
    ''' Returns the FDOD activation limit register for accounts pFAcno to pTAcno activated between
    ''' mFromDt and mTodate. mSelType 0 gives the renewal-date query only, 1 gives the lien query
    ''' only, and 2 joins both with UNION ALL. mDetail is passed through as the DetailSumm column; a
    ''' value of 3 also fills the joint-names subreport.
    ''' </summary>
    Public Function GetFDODActiveLmtReg(ByRef blnData As Boolean, pFAcno As Double, pTAcno As Double, mworkingdate As Date, mbranchcode As Short, userid As String, terminalid As Integer, Optional ByVal mFromDt As Object = Nothing, Optional ByVal mTodate As Object = Nothing, Optional ByVal mSelType As Short = 0, Optional ByVal mDetail As Short = 0, Optional ByVal pWorkingDate As Object = Nothing, Optional ByVal pExpFromDate As Object = Nothing, Optional ByVal pExpToDate As Object = Nothing) As ReportDocument


        ' A single builder accumulates both halves of the query and the ORDER BY, so the pieces
        ' are appended in a fixed order.
        Dim StrSql As New Text.StringBuilder
        Dim dtable As New DataTable
        Dim odjViewer As clsCallReport = New clsCallReport


        Try

            If odjViewer.GetReport(10116, RptFileTypeEnum.Crystal, True) Then
                If mSelType = 0 Or mSelType = 2 Then
                    StrSql.Length = 0
                    ' Each activation row is matched to its limit, the borrower account, the
                    ' pledged deposit, and the account-type codes of both the account and the
                    ' deposit scheme.
                    StrSql.Append(" select " & mSelType & " as SelType, " & mDetail & " as DetailSumm , cast('" & GetDateStringForSQL(mworkingdate, False) & "' as Datetime) as VarWorkingDate, a.acno ,a.Name ,f.DepAcno,f.DepositNo,f.DepAmount,f.IntRate,f.FDODIntrate,f.ActivateAmt,f.IntTypeInd, l.LimitNumber,  d.scheme,d.DepositDate,d.MaturityDate,at.AlphaCOde,at1.AlphaCode as AlphaDesc, l.sanctiondate, l.Renewaldate,F.ActivationDate  from FDODActivation F, DepositMaster d,Accounts a,AccountType at,AccountType at1, LimitAccount L  where f.acno = l.acno And f.limitno = l.limitnumber and F.Acno = a.acno and d.acno =f.DepAcno  and f.DepositNo = d.DepositNumber  and at.code = a.actype and at1.Code = d.Scheme and a.acno  between " & pFAcno & " and  " & pTAcno & " and F.ActivationDate between '" & GetDateStringForSQL(CDate(mFromDt), False) & "' and '" & GetDateStringForSQL(CDate(mTodate), False) & "' ")
                    ' The explicit renewal-date range is used only when both expiry arguments are
                    ' supplied and the from value is not empty. Otherwise rows are limited to
                    ' renewal dates before mworkingdate.
                    If Not IsNothing(pExpFromDate) And Not IsNothing(pExpToDate) Then

                        If pExpFromDate <> "" Then
                            StrSql.Append(" and l.Renewaldate between '" & GetDateStringForSQL(CDate(pExpFromDate), False) & "' and  '" & GetDateStringForSQL(CDate(pExpToDate), False) & "' ")

                        Else
                            StrSql.Append(" and l.Renewaldate <  '" & GetDateStringForSQL(mworkingdate, False) & "' ")

                        End If
                    Else
                        StrSql.Append(" and l.Renewaldate <  '" & GetDateStringForSQL(mworkingdate, False) & "' ")

                    End If
                End If
                If mSelType = 1 Or mSelType = 2 Then
                    If mSelType = 2 Then
                        ' UNION ALL needs the same column list and order in both halves, so any
                        ' column change must be made in both SELECTs. With mSelType 2, both halves
                        ' carry SelType 2.
                        StrSql.Append(" Union all ")
                    End If

                    ' Joining lien can produce several rows for one deposit, and DISTINCT
                    ' collapses exact duplicates.
                    StrSql.Append(" select distinct " & mSelType & " as SelType, " & mDetail & " as DetailSumm , cast('" & GetDateStringForSQL(mworkingdate, False) & "' as datetime) as VarWorkingDate, a.acno ,a.Name ,f.DepAcno,f.DepositNo,f.DepAmount,f.IntRate,f.FDODIntrate,f.ActivateAmt,f.IntTypeInd, l.LimitNumber,  d.scheme,d.DepositDate,d.MaturityDate,at.AlphaCOde,at1.AlphaCode as AlphaDesc, l.sanctiondate, l.Renewaldate,F.ActivationDate  from FDODActivation F, DepositMaster d,Accounts a,AccountType at,AccountType at1, LimitAccount L ,lien  where f.acno = l.acno And f.limitno = l.limitnumber and F.Acno = a.acno and d.acno =f.DepAcno  and f.DepositNo = d.DepositNumber  and at.code = a.actype and at1.Code = d.Scheme and a.acno  between " & pFAcno & " and  " & pTAcno & " and F.ActivationDate between '" & GetDateStringForSQL(CDate(mFromDt), False) & "' and '" & GetDateStringForSQL(CDate(mTodate), False) & "'  and lien.acno = d.acno and lien.depositnumber = d.depositnumber ")
                    ' A row is kept if its limit renews on or after mworkingdate, or if a lien on
                    ' the deposit took effect by mTodate and is cancelled after mTodate.
                    StrSql.Append(" and (l.Renewaldate >= '" & GetDateStringForSQL(mworkingdate, False) & "' or (lien.canceldate > '" & GetDateStringForSQL(CDate(mTodate), False) & "' and lien.EffectiveDate <= '" & GetDateStringForSQL(CDate(mTodate), False) & "' )) ")

                End If
                ' The ORDER BY follows the whole query when mSelType is 2. Oracle sorts by output
                ' column names, while SQL Server uses the table-qualified names.
                If DBType = DataBaseTypeEnum.oracle Then
                    StrSql.Append(" Order By AlphaCode,Acno")

                Else
                    StrSql.Append(" Order By at.AlphaCode,A.Acno")

                End If

                ' The final SQL text is logged before it runs.
                AddToLog("GetFDODActiveLmtReg", StrSql.ToString)

                dtable = OpenDataTable(StrSql.ToString, "", True)


                If dtable.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If


                odjViewer.m_Report.Database.Tables.Item(0).SetDataSource(dtable)
                ' The same result table feeds both the main report and the FDODActivLmtRegSub.rpt
                ' subreport.
                odjViewer.m_Report.Subreports("FDODActivLmtRegSub.rpt").Database.Tables.Item(0).SetDataSource(dtable)
                Dim mdtable As DataTable
                Try
                    ' Joint names are loaded for the whole account range, not only for accounts in
                    ' dtable. Any failure here, such as a missing rptjointname.rpt subreport, is
                    ' swallowed so the main report still returns.
                    If mDetail = 3 Then
                        mdtable = New DataTable
                        mdtable = OpenDataTable("select AcNo,CustNo,Name,DepositNumber from jointnames where acno between " & pFAcno & " and " & pTAcno, "", True)
                        odjViewer.m_Report.Subreports("rptjointname.rpt").Database.Tables.Item(0).SetDataSource(mdtable)

                    End If

                Catch ex2 As Exception

                End Try
                ' The activation range is printed as dd/MM/yyyy, while mworkingdate uses the
                ' default Date string form.
                CType(odjViewer.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRep"), TextObject).Text = "FDOD Activation Limit Register For Activation Date Between " & CDate(mFromDt).ToString("dd/MM/yyyy") & " and " & CDate(mTodate).ToString("dd/MM/yyyy") & " on date " & mworkingdate
                CType(odjViewer.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                CType(odjViewer.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = userid & " / " & terminalid
                blnData = True
                Return odjViewer.m_Report
            End If
            ' The report template did not load, so no data is reported.
            blnData = False
            Return Nothing

        Catch ex As Exception
            ' Any failure in the query or binding surfaces as a LANVOVEXError tagged with this
            ' function's name.
            Throw LANVOVEXError(ex, "GetFDODActiveLmtReg", g_modName, True)
        End Try
    End Function

End Class
