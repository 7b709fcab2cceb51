' Builds a Crystal Reports document listing account balances, with DICGC code and description
' columns, for a range of account numbers as of an opening date; fourteen caller-supplied slab
' amounts are passed to the report as formulas. GetDicgcSumm first loads a report template through
' clsCallReport, then takes one of two query paths. Deposit types are totalled from depositmaster
' into a per-call temporary table and read back through the slab filter, while other types read
' current or historical balances directly. For AgriCoopBank banks on historical dates, a UNION
' adds accounts that have no balances row. The one resulting DataTable feeds the main report and
' two subreports, and the temporary table is dropped in Finally.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Returns the filled report. It returns Nothing when the template cannot be loaded or the
    ''' query finds no rows. blndata becomes True on success and False on no rows, and is left
    ''' untouched when the template fails to load. mSacno to mEacno bound account numbers
    ''' inclusively through BETWEEN, and mOpDate goes through CDate, so it must hold a date.
    ''' mBaseType picks the account-family filter.
    ''' </summary>
    Public Function GetDicgcSumm(ByRef blndata As Boolean, ByVal mSacno As Long, ByVal mEacno As Long, ByVal mOpDate As Object, ByVal mDetail As Boolean, ByVal Amt1 As Double, ByVal Amt2 As Double, ByVal Amt3 As Double, ByVal Amt4 As Double, ByVal Amt5 As Double, ByVal Amt6 As Double, ByVal Amt7 As Double, ByVal Amt8 As Double, ByVal Amt9 As Double, ByVal Amt10 As Double, ByVal Amt11 As Double, ByVal Amt12 As Double, ByVal Amt13 As Double, ByVal Amt14 As Double, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal pAlowedSlab As Integer = 0, Optional ByVal mBaseType As Short = 0, Optional ByVal mDoNotincludeOverdueDep As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument 'pAlowedSlab=0 - Allow Dicgc wise Slab wise Summary 
        Dim lStra As String = String.Empty
        ' Starts at zero, so it ends as the largest slab amount only if at least one amount is
        ' positive; with every amount zero or negative the balance filter becomes clearbalance <
        ' 0.
        Dim lSlab As Decimal
        Dim lcrReport As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim lenmBankNature As BankNatureEnum
        Dim strWhere As String
        Dim strWhereBal As String
        Dim clsrpt As clsCallReport
        ' Stays empty until a name is built below; Finally drops the table only when this is
        ' non-empty, so a failure before naming drops nothing.
        Dim lsTemp_Dicgc As String = String.Empty
        Dim dtSummary As DataTable
        Dim dBank As New dBankParameters
        strWhere = String.Empty
        strWhereBal = String.Empty
        Try
            ' Read first because it decides, near the end, whether the UNION for accounts without
            ' balance history is appended.
            lenmBankNature = CType(dBank.GetBankNature, BankNatureEnum)
            lcrReport = Nothing
            clsrpt = New clsCallReport
            ' Loads template 60 into clsrpt.m_Report; on failure the function leaves with Nothing
            ' before any temporary table exists.
            If clsrpt.GetReport(60, RptFileTypeEnum.cmTrialNotProcessed, True) = False Then Exit Function
            ' Takes the maximum of the fourteen amounts, e.g. Amt1=100000, Amt2=500000 and the
            ' rest 0 give lSlab=500000; each Double is converted to Decimal implicitly under
            ' Option Strict Off.
            If lSlab < Amt1 Then lSlab = Amt1
            If lSlab < Amt2 Then lSlab = Amt2
            If lSlab < Amt3 Then lSlab = Amt3
            If lSlab < Amt4 Then lSlab = Amt4
            If lSlab < Amt5 Then lSlab = Amt5
            If lSlab < Amt6 Then lSlab = Amt6
            If lSlab < Amt7 Then lSlab = Amt7
            If lSlab < Amt8 Then lSlab = Amt8
            If lSlab < Amt9 Then lSlab = Amt9
            If lSlab < Amt10 Then lSlab = Amt10
            If lSlab < Amt11 Then lSlab = Amt11
            If lSlab < Amt12 Then lSlab = Amt12
            If lSlab < Amt13 Then lSlab = Amt13
            If lSlab < Amt14 Then lSlab = Amt14
            ' With pAlowedSlab 0 both strings restrict rows to balances below the largest slab,
            ' e.g. " and clearbalance < 500000"; any other value leaves them empty, so the
            ' current-date and temporary-table queries keep every balance. The historical-balance
            ' query applies lSlab on its own in either case.
            If pAlowedSlab = 0 Then
                strWhere = " and clearbalance < " & lSlab & ""
                strWhereBal = " where clearbalance < " & lSlab & ""
            End If
            'TempDiGC
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' The name joins the time as hhmmss on a 12-hour clock, a random whole number from
                ' 0 to 999 and the terminal id, making clashes between runs unlikely; on Oracle
                ' this is an ordinary table, so a leftover with the same name is dropped first.
                lsTemp_Dicgc = "TempDiGC" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                DropTableExist(lsTemp_Dicgc, True)
            Else
                ' The # prefix makes SQL Server create it as a local temporary table through the
                ' SELECT INTO below.
                lsTemp_Dicgc = "#TempDiGC" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
            End If


            ' These six types build per-account balances from depositmaster into the temporary
            ' table; every other type reads balances from accountmaster or balances directly.
            If mBaseType = 7 Or mBaseType = 8 Or mBaseType = 9 Or mBaseType = 10 Or mBaseType = 14 Or mBaseType = 16 Then
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' An account's balance is the sum over its depositmaster rows of depositamount
                    ' minus partwithdrawal plus interestamount minus interestpaid minus
                    ' cummulativetax, with nulls as 0; e.g. 50000 - 0 + 4000 - 1000 - 300 = 52700.
                    ' A deposit counts if made on or before the opening date and either not closed
                    ' (status not 9) or closed from the day after the opening date through the
                    ' working date, so one closed on the opening date itself is left out.
                    lStra = "Create Table " & lsTemp_Dicgc & " AS " & _
                    "select c.alphacode,c.accountname as name,a.acno,a.name as acname, " & _
                    "nvl(sum(nvl(d.depositamount,0)-nvl(partwithdrawal,0)+ " & _
                    "nvl(interestamount,0)-nvl(interestpaid,0)-nvl(cummulativetax,0)),0) as clearbalance, " & _
                    "1 as dicgccode,' ' as dicgcdesc,c.CurrencyCode " & _
                    " from accounts a ,depositmaster d,accounttype c where a.acno = d.acno " & _
                    "And a.AcType = c.Code and UPPER(a.CurrencyCode) = UPPER(c.CurrencyCode) " & _
                    " and d.scheme=c.code and a.branchcode = d.branchcode and nvl(a.status,0) <> 9 " & _
                    "and (nvl(d.status,0)<>9 or (nvl(d.status,0)=9 and d.closingdate between '" & GetDateStringForSQL(DateAdd(DateInterval.Day, 1, CDate(mOpDate)), False) & "' and '" & GetDateStringForSQL(mWorkingDate, False) & "')) and d.acno Between " & mSacno & " and " & mEacno & " and d.depositdate <='" & GetDateStringForSQL(CDate(mOpDate), False) & "' "
                    ' HOBRANCHCODE means all branches; any other code narrows every query built
                    ' here to that branch.
                    If mBranchCode <> HOBRANCHCODE Then lStra = lStra & " and a.branchcode = " & mBranchCode

                    ' Every case here also requires a.basetype=6; for 14 no case matches, so all
                    ' deposit schemes in the account range are kept.
                    Select Case mBaseType
                        Case 7 'OnlyFDR
                            lStra = lStra & " and a.basetype=6 and c.schemenature='F' "
                        Case 8 'RD
                            lStra = lStra & " and a.basetype=6 and c.schemenature='R' "
                        Case 9 'DDS
                            lStra = lStra & " and a.basetype=6 and c.schemenature='D' "
                        Case 10 'CD 
                            lStra = lStra & " and a.basetype=6 and c.schemenature='C' "
                        Case 16 'Term Deposit
                            lStra = lStra & " and a.basetype=6 "

                    End Select
                    ' Overdue deposits are dropped only for types 7 and 16 and only when the flag
                    ' is exactly 1.
                    If mDoNotincludeOverdueDep = 1 AndAlso (mBaseType = 7 Or mBaseType = 16) Then
                        lStra = lStra & " and d.overduedate is null "
                    End If
                   
                    ' Grouping collapses the several depositmaster rows of one account into a
                    ' single balance row.
                    lStra = lStra & " group by c.alphacode,c.accountname,a.acno,a.name,c.CurrencyCode"
                    lStra = lStra & " order by c.alphacode,a.acno,c.CurrencyCode "

                Else
                    'SQLDicgc
                    lStra = " select c.alphacode,c.accountname as name,a.acno,a.name as acname, " & _
                    "isnull(sum(isnull(d.depositamount,0)-isnull(partwithdrawal,0)+" & _
                    "isnull(interestamount,0)-isnull(interestpaid,0)-isnull(cummulativetax,0)),0) as clearbalance, " & _
                    "1 as dicgccode,'' as dicgcdesc,c.CurrencyCode " & _
                    " into " & lsTemp_Dicgc & " " & _
                    " from accounts a ,depositmaster d,accounttype c where a.acno = d.acno " & _
                    "And a.AcType = c.Code and a.CurrencyCode = c.CurrencyCode " & _
                    " and d.scheme=c.code and a.branchcode = d.branchcode and IsNull(a.status,0) <> 9 " & _
                    "and (IsNull(d.status,0)<>9 or (IsNull(d.status,0)=9 and d.closingdate between '" & GetDateStringForSQL(DateAdd(DateInterval.Day, 1, CDate(mOpDate)), False) & "' and '" & GetDateStringForSQL(mWorkingDate, False) & "')) and d.acno Between " & mSacno & " and " & mEacno & " and d.depositdate <='" & GetDateStringForSQL(CDate(mOpDate), False) & "' "
                    ' Matches the Oracle text filter for filter, except that Oracle compares
                    ' currency codes case-insensitively and uses nvl; a change to one branch must
                    ' be copied to the other.
                    If mBranchCode <> HOBRANCHCODE Then lStra = lStra & " and a.branchcode = " & mBranchCode

                    Select Case mBaseType
                        Case 7 'OnlyFDR
                            lStra = lStra & " and a.basetype=6 and c.schemenature='F' "
                        Case 8 'RD
                            lStra = lStra & " and a.basetype=6 and c.schemenature='R' "
                        Case 9 'DDS
                            lStra = lStra & " and a.basetype=6 and c.schemenature='D' "
                        Case 10 'CD 
                            lStra = lStra & " and a.basetype=6 and c.schemenature='C' "
                        Case 16 'Term Deposit
                            lStra = lStra & " and a.basetype=6 "
                    End Select
                    If mDoNotincludeOverdueDep = 1 AndAlso (mBaseType = 7 Or mBaseType = 16) Then
                        lStra = lStra & " and d.overduedate is null "
                    End If
                    
                    lStra = lStra & " group by c.alphacode,c.accountname,a.acno,a.name,c.CurrencyCode"
                    lStra = lStra & " order by c.alphacode,a.acno,c.CurrencyCode "
                End If
                ' Must run before the read-back select built below, which reads the table this
                ' statement creates; only the second argument differs by database type.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    Call ExecuteQuery(lStra, True, 180)
                Else
                    Call ExecuteQuery(lStra, False, 180)
                End If
            Else
                ' mOpDate is an Object compared late-bound with the working date. When they are
                ' equal, live balances are read as accountmaster clearbalance plus pendingclg.
                ' Otherwise each account's balance is the sum of closingbalance on its latest
                ' balances row dated on or before the opening date, matched by branch, and that
                ' sum is bounded by lSlab directly.
                If mOpDate = mWorkingDate Then
                    ' An account qualifies if opened on or before the opening date and either
                    ' closed (status 9) after that date or still open with no closing date and
                    ' status other than 9; the DICGC code and description come from an outer join
                    ' on accountcodes.agentcode, so unmatched accounts carry nulls there.
                    lStra = " select c.alphacode,c.accountname as name,a.acno,a.name as acname, " & _
                                " " & GetIsNullForSQL() & "(am.clearbalance,0)+" & _
                                "" & GetIsNullForSQL() & "(am.pendingclg,0) clearbalance, " & _
                                " e.code as dicgccode, e.descr as dicgcDesc,c.CurrencyCode " & _
                                " from accounts a , accountmaster am,accounttype c, accountcodes d " & _
                                "left outer join dicgc e  on d.agentcode= e.code where a.acno =am.acno " & _
                                "and a.actype = c.code " & _
                                " and a.CurrencyCode = c.CurrencyCode  and a.branchcode = d.branchcode and a.acno = d.acno " & _
                                " and ((" & GetIsNullForSQL() & "(a.Status,0)=9 and a.closingdate > '" & GetDateStringForSQL(CDate(mOpDate), False) & "') or (closingdate is null and " & GetIsNullForSQL() & "(status,0)<>9))  and a.acno  between " & mSacno & " and " & mEacno & " and a.openingdate <='" & GetDateStringForSQL(CDate(mOpDate), False) & "' " & strWhere & " "

                Else
                    'Up to Opening Date Balances Only.
                    lStra = " select c.alphacode,c.accountname as name,a.acno,a.name as acname, " & _
                              " p.clearbalance as clearbalance, " & _
                              " e.code as dicgccode, e.descr as dicgcDesc,c.CurrencyCode " & _
                              " from accounts a left outer join (select bl.acno, sum(bl.closingbalance) as Clearbalance from  balances bl where bl.acno  between " & mSacno & " and " & mEacno & " " & _
                              " and bl.trndate = (select Max(trndate) from balances where acno = bl.acno and trndate <='" & GetDateStringForSQL(CDate(mOpDate), False) & "' and branchcode = bl.Branchcode )  group by bl.acno ) p on a.Acno = p.acno  , accountmaster am,accounttype c, accountcodes d " & _
                              "left outer join dicgc e  on d.agentcode= e.code where a.acno =am.acno " & _
                              "and a.actype = c.code " & _
                              " and a.CurrencyCode = c.CurrencyCode  and a.branchcode = d.branchcode and a.acno = d.acno " & _
                              " and ((" & GetIsNullForSQL() & "(a.Status,0)=9 and a.closingdate > '" & GetDateStringForSQL(CDate(mOpDate), False) & "') or (closingdate is null and " & GetIsNullForSQL() & "(status,0)<>9))  and a.acno  between " & mSacno & " and " & mEacno & " and a.openingdate <='" & GetDateStringForSQL(CDate(mOpDate), False) & "' and p.clearbalance < " & lSlab & " "

                End If
                If mBranchCode <> HOBRANCHCODE Then lStra = lStra & " and a.branchcode = " & mBranchCode

                ' Applies to whichever balance query was built above; a type with no case here
                ' adds no type filter.
                Select Case mBaseType
                    Case 1 'CA
                        lStra = lStra & " and a.actype=1 "
                    Case 2 'SBA
                        lStra = lStra & " and a.actype=2 "
                    Case 3 'LN
                        lStra = lStra & " and a.basetype=2 and " & GetIsNullForSQL() & "(schemenature,'') <> 'P' "
                    Case 4 'GL
                        lStra = lStra & " and a.basetype=3 "
                    Case 5 'RL
                        lStra = lStra & " and a.basetype=4 "
                    Case 6 'CL
                        lStra = lStra & " and a.basetype=5 "
                    Case 11 'Indirect Finance
                        lStra = lStra & " and a.basetype=11 "
                    Case 12 'TDS
                        lStra = lStra & " and a.basetype=12 "
                    Case 13 'Phigme
                        lStra = lStra & " and a.basetype=2 and c.SchemeNature='P' "
                    Case 14 'Only Loans
                        lStra = lStra & " and a.basetype in (2,3) and " & GetIsNullForSQL() & "(schemenature,'') <> 'P' "
                    Case 15 'All Loan
                        lStra = lStra & " and a.basetype in (4,5) "
                End Select
            End If
            ' For the deposit path the final query becomes a read-back of the temporary table, and
            ' the slab filter is applied here, because the balance exists only after aggregation.
            If mBaseType = 7 Or mBaseType = 8 Or mBaseType = 9 Or mBaseType = 10 Or mBaseType = 14 Or mBaseType = 16 Then
                lStra = " select alphacode,name,acno,acname,clearbalance, " & _
                        " dicgccode,dicgcdesc,CurrencyCode from " & lsTemp_Dicgc & " " & _
                        "   " & strWhereBal & ""
            Else
                lStra = lStra
            End If
            ' The UNION is considered only for types outside 7, 8, 9, 10 and 16, so type 14 can
            ' reach it.
            If mBaseType = 7 Or mBaseType = 8 Or mBaseType = 9 Or mBaseType = 10 Or mBaseType = 16 Then
            Else
                If lenmBankNature = BankNatureEnum.AgriCoopBank Then
                    If mOpDate <> mWorkingDate Then
                        ' In the historical query, accounts with no balances row up to the opening
                        ' date drop out, since comparing the null p.clearbalance with lSlab is not
                        ' true. This SELECT brings such accounts back. It takes the first
                        ' openingbalance found when above 0 and the current accountmaster
                        ' clearbalance otherwise, and applies strWhere so the slab bound still
                        ' holds when pAlowedSlab is 0. UNION also removes duplicate rows.
                        lStra = lStra & " UNION " & _
                        " Select c.alphacode,c.accountname as name,a.acno,a.name as acname, " & _
                        " case when " & GetIsNullForSQL() & "((select top 1 openingbalance from balances where acno = a.Acno and a.branchcode = branchcode),0) > 0 then " & _
                        " " & GetIsNullForSQL() & "((select top 1 openingbalance from balances where acno = a.Acno and a.branchcode = branchcode),0)  " & _
                        " Else  am.Clearbalance end as clearbalance, " & _
                        " e.code as dicgccode, e.descr as dicgcDesc,c.CurrencyCode " & _
                        " from accounts a  inner join accountmaster am on a.Acno = am.Acno and a.BranchCode = am.BranchCode ,accounttype c, accountcodes d " & _
                        " left outer join dicgc e  on d.agentcode= e.code where a.basetype <> 6  and a.actype = c.code " & _
                        " and a.CurrencyCode = c.CurrencyCode  and a.branchcode = d.branchcode and a.acno = d.acno  " & _
                        " and a.Acno not in (select bl.acno from balances bl where bl.acno between " & mSacno & " and " & mEacno & " " & _
                        " and bl.TrnDate <='" & GetDateStringForSQL(CDate(mOpDate), False) & "') and a.acno between " & mSacno & " and " & mEacno & " " & _
                        " and ((" & GetIsNullForSQL() & "(a.Status,0)=9 and a.closingdate>'" & GetDateStringForSQL(CDate(mOpDate), False) & "') or (closingdate is null and " & GetIsNullForSQL() & "(status,0)<>9))  " & _
                        " and a.openingdate <='" & GetDateStringForSQL(CDate(mOpDate), False) & "' " & strWhere

                        If mBranchCode <> HOBRANCHCODE Then lStra = lStra & " and a.branchcode = " & mBranchCode

                        Select Case mBaseType
                            Case 1 'CA
                                lStra = lStra & " and a.actype=1 "
                            Case 2 'SBA
                                lStra = lStra & " and a.actype=2 "
                            Case 3 'LN
                                lStra = lStra & " and a.basetype=2 and " & GetIsNullForSQL() & "(schemenature,'') <> 'P' "
                            Case 4 'GL
                                lStra = lStra & " and a.basetype=3 "
                            Case 5 'RL
                                lStra = lStra & " and a.basetype=4 "
                            Case 6 'CL
                                lStra = lStra & " and a.basetype=5 "
                            Case 11 'Indirect Finance
                                lStra = lStra & " and a.basetype=11 "
                            Case 12 'TDS
                                lStra = lStra & " and a.basetype=12 "
                            Case 13 'Phigme
                                lStra = lStra & " and a.basetype=2 and c.SchemeNature='P' "
                            Case 14 'Only Loans
                                lStra = lStra & " and a.basetype in (2,3) and " & GetIsNullForSQL() & "(schemenature,'') <> 'P' "
                            Case 15 'All Loan
                                lStra = lStra & " and a.basetype in (4,5) "
                        End Select
                        ' Sorts the whole UNION result, so it must stay the last clause appended.
                        lStra = lStra & "  order by a.acno "
                    End If
                End If
            End If
            ' The finished SQL is logged under the function name before it runs.
            AddToLog("GetDicgcSumm", lStra)
            dtSummary = OpenDataTable(lStra, "", True)
            ' No rows: blndata is set False and the function returns Nothing, and Finally still
            ' drops the temporary table.
            If dtSummary.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If
            ' The same eight-column DataTable feeds the main report here and both subreports
            ' below.
            clsrpt.m_Report.Database.Tables(0).SetDataSource(dtSummary)
            ' The empty Catch means a renamed or missing text object only leaves texts unset;
            ' every assignment after the failing one in this block is skipped too.
            Try
                CType(clsrpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                CType(clsrpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "DICGC Wise Report As On Date : " & CDate(mOpDate).ToString("dd/MM/yyyy") & "  "
                CType(clsrpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User ID   : " & userid & " / " & terminalid
                CType(clsrpt.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDateTime"), TextObject).Text = "System Date: " & Today.ToString("dd/MM/yyyy")
                CType(clsrpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtacno"), TextObject).Text = "A/c No Between : " & mSacno & " To " & mEacno & " OpenDate : - " & CDate(mOpDate).ToString("dd/MM/yyyy") & ""
            Catch ex As Exception

            End Try
            ' lSlab is rebuilt alongside p1 to p13 so that p14 gets the largest of all fourteen
            ' amounts rather than Amt14 itself: with Amt13=1000000 and Amt14=500000, p14 is
            ' 1000000.
            lSlab = 0
            clsrpt.m_Report.DataDefinition.FormulaFields("p1").Text = Amt1 : If lSlab < Amt1 Then lSlab = Amt1
            clsrpt.m_Report.DataDefinition.FormulaFields("p2").Text = Amt2 : If lSlab < Amt2 Then lSlab = Amt2
            clsrpt.m_Report.DataDefinition.FormulaFields("p3").Text = Amt3 : If lSlab < Amt3 Then lSlab = Amt3
            clsrpt.m_Report.DataDefinition.FormulaFields("p4").Text = Amt4 : If lSlab < Amt4 Then lSlab = Amt4
            clsrpt.m_Report.DataDefinition.FormulaFields("p5").Text = Amt5 : If lSlab < Amt5 Then lSlab = Amt5
            clsrpt.m_Report.DataDefinition.FormulaFields("p6").Text = Amt6 : If lSlab < Amt6 Then lSlab = Amt6
            clsrpt.m_Report.DataDefinition.FormulaFields("p7").Text = Amt7 : If lSlab < Amt7 Then lSlab = Amt7
            clsrpt.m_Report.DataDefinition.FormulaFields("p8").Text = Amt8 : If lSlab < Amt8 Then lSlab = Amt8
            clsrpt.m_Report.DataDefinition.FormulaFields("p9").Text = Amt9 : If lSlab < Amt9 Then lSlab = Amt9
            clsrpt.m_Report.DataDefinition.FormulaFields("p10").Text = Amt10 : If lSlab < Amt10 Then lSlab = Amt10
            clsrpt.m_Report.DataDefinition.FormulaFields("p11").Text = Amt11 : If lSlab < Amt11 Then lSlab = Amt11
            clsrpt.m_Report.DataDefinition.FormulaFields("p12").Text = Amt12 : If lSlab < Amt12 Then lSlab = Amt12
            clsrpt.m_Report.DataDefinition.FormulaFields("p13").Text = Amt13 : If lSlab < Amt13 Then lSlab = Amt13
            clsrpt.m_Report.DataDefinition.FormulaFields("p14").Text = IIf(lSlab < Amt14, Amt14, lSlab)

            ' This subreport gets the same data, header texts and slab formulas; its text objects
            ' are looked up in section index 1 of named header and footer areas.
            clsrpt.m_Report.Subreports("rptDicgcSummary").Database.Tables(0).SetDataSource(dtSummary)
            Try
                CType(clsrpt.m_Report.Subreports("rptDicgcSummary").ReportDefinition.Areas("ReportHeaderArea1").Sections(1).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                CType(clsrpt.m_Report.Subreports("rptDicgcSummary").ReportDefinition.Areas("ReportHeaderArea1").Sections(1).ReportObjects("txtDate"), TextObject).Text = "DIDGC Wise Report As On Date : " & CDate(mOpDate).ToString("dd/MM/yyyy") & "  "
                CType(clsrpt.m_Report.Subreports("rptDicgcSummary").ReportDefinition.Areas("ReportHeaderArea1").Sections(1).ReportObjects("txtuser"), TextObject).Text = "User ID    : " & userid & "/" & terminalid
                CType(clsrpt.m_Report.Subreports("rptDicgcSummary").ReportDefinition.Areas("ReportFooterArea1").Sections(1).ReportObjects("txtSysDateTime"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                CType(clsrpt.m_Report.Subreports("rptDicgcSummary").ReportDefinition.Areas("ReportHeaderArea1").Sections(1).ReportObjects("txtacno"), TextObject).Text = "A/c No Between : " & mSacno & " To " & mEacno & " OpenDate : - " & CDate(mOpDate).ToString("dd/MM/yyyy")
            Catch ex As Exception

            End Try
            ' Reset again so this subreport's p14 is also the overall maximum.
            lSlab = 0
            clsrpt.m_Report.Subreports("rptDicgcSummary").DataDefinition.FormulaFields("p1").Text = Amt1 : If lSlab < Amt1 Then lSlab = Amt1
            clsrpt.m_Report.Subreports("rptDicgcSummary").DataDefinition.FormulaFields("p2").Text = Amt2 : If lSlab < Amt2 Then lSlab = Amt2
            clsrpt.m_Report.Subreports("rptDicgcSummary").DataDefinition.FormulaFields("p3").Text = Amt3 : If lSlab < Amt3 Then lSlab = Amt3
            clsrpt.m_Report.Subreports("rptDicgcSummary").DataDefinition.FormulaFields("p4").Text = Amt4 : If lSlab < Amt4 Then lSlab = Amt4
            clsrpt.m_Report.Subreports("rptDicgcSummary").DataDefinition.FormulaFields("p5").Text = Amt5 : If lSlab < Amt5 Then lSlab = Amt5
            clsrpt.m_Report.Subreports("rptDicgcSummary").DataDefinition.FormulaFields("p6").Text = Amt6 : If lSlab < Amt6 Then lSlab = Amt6
            clsrpt.m_Report.Subreports("rptDicgcSummary").DataDefinition.FormulaFields("p7").Text = Amt7 : If lSlab < Amt7 Then lSlab = Amt7
            clsrpt.m_Report.Subreports("rptDicgcSummary").DataDefinition.FormulaFields("p8").Text = Amt8 : If lSlab < Amt8 Then lSlab = Amt8
            clsrpt.m_Report.Subreports("rptDicgcSummary").DataDefinition.FormulaFields("p9").Text = Amt9 : If lSlab < Amt9 Then lSlab = Amt9
            clsrpt.m_Report.Subreports("rptDicgcSummary").DataDefinition.FormulaFields("p10").Text = Amt10 : If lSlab < Amt10 Then lSlab = Amt10
            clsrpt.m_Report.Subreports("rptDicgcSummary").DataDefinition.FormulaFields("p11").Text = Amt11 : If lSlab < Amt11 Then lSlab = Amt11
            clsrpt.m_Report.Subreports("rptDicgcSummary").DataDefinition.FormulaFields("p12").Text = Amt12 : If lSlab < Amt12 Then lSlab = Amt12
            clsrpt.m_Report.Subreports("rptDicgcSummary").DataDefinition.FormulaFields("p13").Text = Amt13 : If lSlab < Amt13 Then lSlab = Amt13
            clsrpt.m_Report.Subreports("rptDicgcSummary").DataDefinition.FormulaFields("p14").Text = IIf(lSlab < Amt14, Amt14, lSlab)


            ' This subreport's text objects are looked up in Sections(0) of the whole definition
            ' rather than in a named area.
            clsrpt.m_Report.Subreports("rptDicgcClubSummary").Database.Tables(0).SetDataSource(dtSummary)
            Try
                CType(clsrpt.m_Report.Subreports("rptDicgcClubSummary").ReportDefinition.Sections(0).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                CType(clsrpt.m_Report.Subreports("rptDicgcClubSummary").ReportDefinition.Sections(0).ReportObjects("txtDate"), TextObject).Text = "DIDGC Wise Report As On Date : " & CDate(mOpDate).ToString("dd/MM/yyyy")
                CType(clsrpt.m_Report.Subreports("rptDicgcClubSummary").ReportDefinition.Sections(0).ReportObjects("txtuser"), TextObject).Text = "User ID  : " & userid & "/" & terminalid
                CType(clsrpt.m_Report.Subreports("rptDicgcClubSummary").ReportDefinition.Sections(0).ReportObjects("txtSysDateTime"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                CType(clsrpt.m_Report.Subreports("rptDicgcClubSummary").ReportDefinition.Sections(0).ReportObjects("txtacno"), TextObject).Text = "A/c No Between : " & mSacno & " To " & mEacno & " OpenDate : - " & CDate(mOpDate).ToString("dd/MM/yyyy")
            Catch ex As Exception

            End Try
            ' Same maximum rebuild as for the other two reports.
            lSlab = 0
            clsrpt.m_Report.Subreports("rptDicgcClubSummary").DataDefinition.FormulaFields("p1").Text = Amt1 : If lSlab < Amt1 Then lSlab = Amt1
            clsrpt.m_Report.Subreports("rptDicgcClubSummary").DataDefinition.FormulaFields("p2").Text = Amt2 : If lSlab < Amt2 Then lSlab = Amt2
            clsrpt.m_Report.Subreports("rptDicgcClubSummary").DataDefinition.FormulaFields("p3").Text = Amt3 : If lSlab < Amt3 Then lSlab = Amt3
            clsrpt.m_Report.Subreports("rptDicgcClubSummary").DataDefinition.FormulaFields("p4").Text = Amt4 : If lSlab < Amt4 Then lSlab = Amt4
            clsrpt.m_Report.Subreports("rptDicgcClubSummary").DataDefinition.FormulaFields("p5").Text = Amt5 : If lSlab < Amt5 Then lSlab = Amt5
            clsrpt.m_Report.Subreports("rptDicgcClubSummary").DataDefinition.FormulaFields("p6").Text = Amt6 : If lSlab < Amt6 Then lSlab = Amt6
            clsrpt.m_Report.Subreports("rptDicgcClubSummary").DataDefinition.FormulaFields("p7").Text = Amt7 : If lSlab < Amt7 Then lSlab = Amt7
            clsrpt.m_Report.Subreports("rptDicgcClubSummary").DataDefinition.FormulaFields("p8").Text = Amt8 : If lSlab < Amt8 Then lSlab = Amt8
            clsrpt.m_Report.Subreports("rptDicgcClubSummary").DataDefinition.FormulaFields("p9").Text = Amt9 : If lSlab < Amt9 Then lSlab = Amt9
            clsrpt.m_Report.Subreports("rptDicgcClubSummary").DataDefinition.FormulaFields("p10").Text = Amt10 : If lSlab < Amt10 Then lSlab = Amt10
            clsrpt.m_Report.Subreports("rptDicgcClubSummary").DataDefinition.FormulaFields("p11").Text = Amt11 : If lSlab < Amt11 Then lSlab = Amt11
            clsrpt.m_Report.Subreports("rptDicgcClubSummary").DataDefinition.FormulaFields("p12").Text = Amt12 : If lSlab < Amt12 Then lSlab = Amt12
            clsrpt.m_Report.Subreports("rptDicgcClubSummary").DataDefinition.FormulaFields("p13").Text = Amt13 : If lSlab < Amt13 Then lSlab = Amt13
            clsrpt.m_Report.Subreports("rptDicgcClubSummary").DataDefinition.FormulaFields("p14").Text = IIf(lSlab < Amt14, Amt14, lSlab)
            ' With mDetail True the detail area and the second group's header and footer are
            ' hidden and formula 20 is set to 1; otherwise only formula 20 is set, to 0. The
            ' formula is chosen by position, so reordering formulas in the template changes which
            ' one is set, and errors here are swallowed.
            Try
                If mDetail = True Then
                    clsrpt.m_Report.ReportDefinition.Areas("DetailArea1").AreaFormat.EnableSuppress = True
                    clsrpt.m_Report.ReportDefinition.Areas("GroupHeaderArea2").AreaFormat.EnableSuppress = True
                    clsrpt.m_Report.ReportDefinition.Areas("GroupFooterArea2").AreaFormat.EnableSuppress = True
                    clsrpt.m_Report.DataDefinition.FormulaFields(20).Text = 1
                Else
                    clsrpt.m_Report.DataDefinition.FormulaFields(20).Text = 0
                End If
            Catch ex As Exception

            End Try
            
            ' Set only after every data source and formula has been assigned.
            blndata = True
            GetDicgcSumm = clsrpt.m_Report
        Catch ex As Exception
            ' Any error is passed to LANVOVEXError with the function and module names, and the
            ' result is thrown.
            Throw LANVOVEXError(ex, "GetDicgcSumm", g_modName, True)
        Finally
            ' Runs on every exit, including the Exit Function paths inside the Try, so the
            ' temporary table is dropped once a name has been built.
            If lsTemp_Dicgc <> "" Then DropTableExist(lsTemp_Dicgc, True)
            clsrpt = Nothing
        End Try
    End Function


End Class
