' Builds the ALM FD period/amount report as a Crystal Reports document. The report is a grid in
' which each deposit scheme in the list gets one row per row condition, and each row holds one
' summed amount and one record count per column condition. GetALMFDPreiodAmt first splits the row
' and column header strings into the class arrays ArrRow, ArrPeriod and ArrCol and calls
' MakeRowHead with the working date. Then, for each scheme, it calls MakeAmountString and
' MakeColHead before running one aggregate query per grid cell. The loops read RowCondition,
' ColCondition, ColConditionOvd, RowHead and ColHead, which live on the class and are not set in
' this method, and the calls above run in that order before those arrays are read. The filled
' table is bound to the main report and to its two grand-total subreports, whose column titles
' come from ColHead.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data
Imports System.Data.OracleClient
Imports Microsoft.VisualBasic
Imports System.Transactions
Imports System.Web

Partial Public Class dALM
    Inherits DataCommon

#Region "ALM FD Period Amount Report"

    ''' <summary>
    ''' Returns the report, or Nothing with blndata set to False when no grid row was built or the
    ''' report template could not be loaded. blndata is set to True only on the final return and is
    ''' left untouched if an exception is rethrown. The account range, scheme list, overdue mode
    ''' intODue and the two header strings decide which deposits are counted. The six amount flags
    ''' are handed on to MakeAmountString, and the bank, branch, city, user and terminal values only
    ''' fill header text.
    ''' </summary>
    Public Function GetALMFDPreiodAmt(ByRef blndata As Boolean, ByVal lngStBranch As Integer, ByVal lngEnBranch As Integer, ByVal strAcTypeList As String, ByVal dblStAcno As Long, ByVal dblEnAcNo As Long, ByVal varRowHead As Object, ByRef varColHead As Object, ByVal intDepAmt As Short, ByVal intIntDue As Short, ByVal intIntPaid As Short, ByVal IntPartWithdrawal As Short, ByVal intCummulative As Short, ByVal intMatAmt As Short, ByVal intODue As Short, ByVal WorkingDate As DateTime, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal gBranchCity As String, ByVal pblCityName As String, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Try
            Dim rcl As New clsCallReport
            Dim tblFinalData As New DataTable
            Dim tblFD As New DataTable

            ' BETWEEN includes both ends, so 100 to 200 also takes accounts 100 and 200; this
            ' condition on alias a is spliced into every query below.
            Dim strAcnoCond As String = " a.acno between " & dblStAcno & " and " & dblEnAcNo
            Dim strDepAmtNeg As String = ""
            Dim strOverdue As String = ""
            ' Row and column indexes, both 0 to 12, are used directly as column positions in each
            ' grid row.
            Dim intRepIndex As Short
            Dim intSum As Short
            Dim rwFinal As DataRow
            Dim strsql As String = ""
            Dim strsql1 As String = ""
            Dim strDepAmt As String = ""

            '0=osd,1=nosd,2=All
            Select Case intODue
                ' Each fragment ends in "and " so it can sit straight in front of RowCondition in
                ' the mode 0 and mode 1 queries. Mode 2 writes its own overdue tests and does not
                ' use it, and a value other than 0, 1 or 2 leaves the fragment empty and builds no
                ' new query text below.
                Case 0  '0=osd
                    strOverdue = " a.OverdueDate is not null and "
                Case 1  '1=nosd
                    strOverdue = " a.OverdueDate is null and "
                Case 2  '2=All
                    strOverdue = " "
            End Select

            'Row condition
            Dim arr, arrValue
            ' Each piece has the form value^period and is split on '^' into ArrRow and ArrPeriod
            ' at the same index; a piece without '^' has no second element, so the indexing throws
            ' and the Catch below rethrows.
            arr = Split(varRowHead, "|")
            ' The loop stops one short of the last piece, so the text is expected to end with '|'.
            ' For "a^3|b^6|" Split gives three pieces and UBound is 2, so only indexes 0 and 1 are
            ' filled: ArrRow gets "a" and "b", ArrPeriod gets "3" and "6".
            For i As Short = 0 To UBound(arr) - 1
                arrValue = Split(arr(i), "^")
                ArrRow(i) = arrValue(0)
                ArrPeriod(i) = arrValue(1)
            Next

            ' Slots from the piece count up to 12 are reset to 0, so values from an earlier call
            ' on the same object do not survive; in the example above, slots 2 to 12 become 0.
            For i As Short = UBound(arr) To 12
                ArrRow(i) = 0
                ArrPeriod(i) = 0
            Next


            'Col condition
            arr = Split(varColHead, "|")
            ' The same trailing '|' rule applies as for the rows: "x|y|" fills ArrCol(0) and
            ' ArrCol(1), and the loop after it zeroes slots 2 to 12.
            For i As Short = 0 To UBound(arr) - 1
                ArrCol(i) = arr(i)
            Next

            For i As Short = UBound(arr) To 12
                ArrCol(i) = 0
            Next

            'make row head
            MakeRowHead(WorkingDate)

            'Final Table 
            strsql = "select depositamount as col0," & _
                "depositamount as col1,depositamount as col2, " & _
                " depositamount as col3,depositamount as col4,depositamount as col5, " & _
                " depositamount as col6,depositamount as col7,depositamount as col8, " & _
                " depositamount as col9,depositamount as col10,depositamount as col11, " & _
                " depositamount as col12,accounts.name as RwHead, scheme, accounts.name as AccountName, " & _
                " scheme as repindex, accounts.branchcode as sum0," & _
                "accounts.branchcode as sum1,accounts.branchcode as sum2,accounts.branchcode as sum3, " & _
                " accounts.branchcode as sum4,accounts.branchcode as sum5,accounts.branchcode as sum6,accounts.branchcode as sum7, " & _
                " accounts.branchcode as sum8,accounts.branchcode as sum9,accounts.branchcode as sum10,accounts.branchcode as sum11, " & _
                " accounts.branchcode as sum12 from depositmaster, accounts where depositmaster.acno = accounts.acno and accounts.acno =0 "
            ' Only the column layout of this result is used, because the loops below add every
            ' grid row themselves. The code relies on these positions: col0 to col12 at indexes 0
            ' to 12 hold amounts, RwHead, Scheme, AccountName and RepIndex follow at 13 to 16, and
            ' sum0 to sum12 at 17 to 29 hold record counts. That is why a cell's count is written
            ' at 17 plus its column index.
            tblFinalData = OpenDataTable(strsql, tblFinalData, TableName, True)

            ' Each scheme of the list goes in as a parameter, with any spaces or quotes around it
            ' dropped: "11, '12'" binds 11 and 12 to @p0 and @p1.
            Dim arrSchemes() As String = Split(strAcTypeList, ",")
            ' There is one placeholder name per scheme, the same length as arrSchemes, so the n-th
            ' name in the IN list lines up with the n-th value handed to OpenParamTable.
            Dim arrSchemeParams(UBound(arrSchemes)) As String
            For i As Integer = 0 To UBound(arrSchemes)
                arrSchemes(i) = Trim(arrSchemes(i)).Trim("'"c)
                arrSchemeParams(i) = "@p" & i
            Next

            ' Oracle compares currency codes through UPPER, so codes that differ only in case
            ' still join, while the other branch compares them as stored. Either query returns
            ' each listed scheme once, with its name and in scheme order, only when some account
            ' in the range holds it.
            If DBType = DataBaseTypeEnum.Oracle Then
                strsql = "Select distinct a.Scheme,b.AccountName From DepositMaster a, AccountType b, accounts c " & _
                    " Where b.code = a.Scheme and UPPER(c.currencycode) = UPPER(b.currencycode) and a.acno = c.acno and UPPER(c.currencycode) = UPPER(b.currencycode) " & _
                    " and " & strAcnoCond & " and a.scheme in (" & Join(arrSchemeParams, ",") & ") " & _
                    "order by a.Scheme "
            Else
                strsql = "Select distinct a.Scheme,b.AccountName From DepositMaster a, AccountType b, accounts c " & _
                    " Where b.code = a.Scheme and c.currencycode = b.currencycode and a.acno = c.acno and c.currencycode = b.currencycode " & _
                    " and " & strAcnoCond & " and a.scheme in (" & Join(arrSchemeParams, ",") & ") " & _
                    "order by a.Scheme "
            End If

            ' This table drives the outer loop, with one pass, and so one block of grid rows, per
            ' scheme it returns.
            tblFD = OpenParamTable(TableName, strsql, arrSchemes)

            ' On an empty result the message is only recorded. The loops below then do nothing,
            ' the final table stays empty, and the method returns Nothing with blndata False.
            If Not (tblFD.Rows.Count > 0) Then
                strError = "Record Not Found "
            End If
            ' Everything inside runs once per scheme, and every row it adds carries that scheme's
            ' code and name.
            For Each rw As DataRow In tblFD.Rows
                'Make Amount string = DepAmtNeg & DepAmt
                MakeAmountString(rw("Scheme"), strDepAmtNeg, strDepAmt, intDepAmt, intIntDue, intIntPaid, IntPartWithdrawal, intCummulative, intMatAmt, 0, Nothing)
                ' MakeColHead runs again for every scheme, so after the loop ColHead holds
                ' whatever the last call left, and that is what the report titles show.
                MakeColHead(strDepAmtNeg, strDepAmt)
                ' There are up to 13 row conditions, and each one gives one grid row for this
                ' scheme.
                For intRepIndex = 0 To 12
                    ' The first empty condition ends the rows, so conditions must be filled from
                    ' index 0 without gaps; a blank at index 3 hides every condition after it.
                    If Trim(RowCondition(intRepIndex)) = "" Then Exit For

                    ' A new row is made for each scheme and row condition; it is added to the
                    ' final table only after all its column cells are filled.
                    rwFinal = tblFinalData.NewRow()


                    'init sum = 0
                    For intSum = 0 To 12
                        ' Every amount and count cell starts at 0, so columns cut off by an empty
                        ' column condition show 0 rather than null.
                        rwFinal(intSum) = 0
                        rwFinal(17 + intSum) = 0
                    Next

                    ' Each column condition is one cell, with its amount at index intSum and its
                    ' record count at 17 + intSum; the first empty ColCondition ends the cells for
                    ' this row.
                    For intSum = 0 To 12
                        If Trim(ColCondition(intSum)) = "" Then Exit For

                        ' All branches share one filter: deposit and account status other than 9
                        ' (a null status counts as 0), the account range, this one scheme, and the
                        ' current row and column conditions. GROUP BY scheme means each SELECT
                        ' gives one row, or no row at all when nothing matches.
                        If DBType = DataBaseTypeEnum.Oracle Then
                            ' Mode 0 pairs the overdue fragment with ColConditionOvd and sums
                            ' strDepAmt.
                            If intODue = 0 Then
                                strsql1 = " select nvl(sum(" & strDepAmt & "),0) as DepAmt, nvl(count(*),0) as TotRec, a.scheme, " & _
                                    " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                    " Where a.Acno = b.Acno And a.scheme = c.Code and UPPER(b.currencycode) = UPPER(c.currencycode) And NVL(b.Status,0) <> 9 And NVL(a.status,0) <>9 " & _
                                    " and " & strAcnoCond & " and " & strOverdue & RowCondition(intRepIndex) & _
                                    " and " & ColConditionOvd(intSum) & " and scheme = " & rw("Scheme") & _
                                    " group by a.scheme, c.AccountName "
                            ElseIf intODue = 1 Then
                                ' Mode 1 pairs the not-overdue fragment with ColCondition and sums
                                ' strDepAmtNeg instead.
                                strsql1 = " select nvl(sum(" & strDepAmtNeg & "),0) as DepAmt, nvl(count(*),0) as TotRec, a.scheme, " & _
                                    " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                    " Where a.Acno = b.Acno And a.scheme = c.Code and UPPER(b.currencycode) = UPPER(c.currencycode) And NVL(b.Status,0) <> 9 And NVL(a.status,0) <>9 " & _
                                    " and " & strAcnoCond & " and " & strOverdue & RowCondition(intRepIndex) & _
                                    " and " & ColCondition(intSum) & " and scheme = " & rw("Scheme") & _
                                    " group by a.scheme, c.AccountName "
                            ElseIf intODue = 2 Then
                                ' Mode 2 covers both sets in one query. This half takes deposits
                                ' with an OverdueDate using strDepAmt and ColConditionOvd, and the
                                ' half after UNION ALL takes those without one using strDepAmtNeg
                                ' and ColCondition, so a deposit falls in one half at most.
                                strsql1 = " select nvl(sum(" & strDepAmt & "),0) as DepAmt, nvl(count(*),0) as TotRec, a.scheme, " & _
                                    " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                    " Where a.Acno = b.Acno And a.scheme = c.Code and UPPER(b.currencycode) = UPPER(c.currencycode) And NVl(b.Status,0) <> 9 And NVL(a.status,0) <> 9 " & _
                                    " and " & strAcnoCond & " and OverdueDate is not null and " & RowCondition(intRepIndex) & _
                                    " and " & ColConditionOvd(intSum) & " and scheme = " & rw("Scheme") & _
                                    " group by a.scheme, c.AccountName "
                                ' UNION ALL keeps both result rows even when they hold the same
                                ' values, so each half's amount and count can be added below; a
                                ' plain UNION would merge two equal rows into one.
                                strsql1 = strsql1 & " Union all "
                                strsql1 = strsql1 & _
                                    " select nvl(sum(" & strDepAmtNeg & "),0) as DepAmt, nvl(count(*),0) as TotRec, a.scheme, " & _
                                    " c.AccountName from DepositMaster a, accounts b, accounttype c " & _
                                    " Where a.Acno = b.Acno And a.scheme = c.Code and UPPER(b.currencycode) = UPPER(c.currencycode) And NVL(b.Status,0) <> 9 And NVL(a.status,0) <>9 and " & _
                                    strAcnoCond & " and OverdueDate is null and " & RowCondition(intRepIndex) & _
                                    " and " & ColCondition(intSum) & " and scheme = " & rw("Scheme") & _
                                    " group by a.scheme, c.AccountName "
                            End If
                        ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                            ' The SQL Server texts match the Oracle ones, with isnull in place of
                            ' nvl and currency codes compared directly without UPPER.
                            If intODue = 0 Then
                                strsql1 = " select isnull(sum(" & strDepAmt & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                    " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                    " Where a.Acno = b.Acno And a.scheme = c.Code " & _
                                    " and b.currencycode = c.currencycode And IsNull(b.Status,0) <> 9 And isNull(a.status,0) <>9 " & _
                                    " and " & strAcnoCond & " and " & strOverdue & RowCondition(intRepIndex) & _
                                    " and " & ColConditionOvd(intSum) & " and scheme = " & rw("Scheme") & _
                                    " group by a.scheme, c.AccountName "
                            ElseIf intODue = 1 Then
                                strsql1 = " select isnull(sum(" & strDepAmtNeg & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                    " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                    " Where a.Acno = b.Acno And a.scheme = c.Code " & _
                                    " and b.currencycode = c.currencycode And IsNull(b.Status,0) <> 9 And isNull(a.status,0) <>9 " & _
                                    " and " & strAcnoCond & " and " & strOverdue & RowCondition(intRepIndex) & _
                                    " and " & ColCondition(intSum) & " and scheme = " & rw("Scheme") & _
                                    " group by a.scheme, c.AccountName "
                            ElseIf intODue = 2 Then
                                strsql1 = " select isnull(sum(" & strDepAmt & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                    " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                    " Where a.Acno = b.Acno And a.scheme = c.Code " & _
                                    " and b.currencycode = c.currencycode And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                    " and " & strAcnoCond & " and OverdueDate is not null and " & RowCondition(intRepIndex) & _
                                    " and " & ColConditionOvd(intSum) & " and scheme = " & rw("Scheme") & _
                                    " group by a.scheme, c.AccountName "
                                strsql1 = strsql1 & " Union all "
                                strsql1 = strsql1 & _
                                    " select isnull(sum(" & strDepAmtNeg & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                    " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                    " Where a.Acno = b.Acno And a.scheme = c.Code " & _
                                    " and b.currencycode = c.currencycode And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                    " and " & strAcnoCond & " and OverdueDate is null and " & RowCondition(intRepIndex) & _
                                    " and " & ColCondition(intSum) & " and scheme = " & rw("Scheme") & _
                                    " group by a.scheme, c.AccountName "
                            End If
                        ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
                            If intODue = 0 Then
                                strsql1 = " select isnull(sum(" & strDepAmt & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                    " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                    " Where a.Acno = b.Acno And a.scheme = c.Code " & _
                                    " and b.currencycode = c.currencycode And IsNull(b.Status,0) <> 9 And isNull(a.status,0) <>9 " & _
                                    " and " & strAcnoCond & " and " & strOverdue & RowCondition(intRepIndex) & _
                                    " and " & ColConditionOvd(intSum) & " and scheme = " & rw("Scheme") & _
                                    " group by a.scheme, c.AccountName "
                            ElseIf intODue = 1 Then
                                strsql1 = " select isnull(sum(" & strDepAmtNeg & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                    " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                    " Where a.Acno = b.Acno And a.scheme = c.Code " & _
                                    " and b.currencycode = c.currencycode And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                    " and " & strAcnoCond & " and " & strOverdue & RowCondition(intRepIndex) & _
                                    " and " & ColCondition(intSum) & " and scheme = " & rw("Scheme") & _
                                    " group by a.scheme, c.AccountName "
                            ElseIf intODue = 2 Then
                                strsql1 = " select isnull(sum(" & strDepAmt & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                    " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                    " Where a.Acno = b.Acno And a.scheme = c.Code " & _
                                    " and b.currencycode = c.currencycode And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                    " and " & strAcnoCond & " and OverdueDate is not null and " & RowCondition(intRepIndex) & _
                                    " and " & ColConditionOvd(intSum) & " and scheme = " & rw("Scheme") & _
                                    " group by a.scheme, c.AccountName "
                                strsql1 = strsql1 & " Union all "
                                strsql1 = strsql1 & _
                                    " select isnull(sum(" & strDepAmtNeg & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                    " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                    " Where a.Acno = b.Acno And a.scheme = c.Code " & _
                                    " and b.currencycode = c.currencycode And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                    " and " & strAcnoCond & " and OverdueDate is null and " & RowCondition(intRepIndex) & _
                                    " and " & ColCondition(intSum) & " and scheme = " & rw("Scheme") & _
                                    " group by a.scheme, c.AccountName "
                            End If
                        End If
                        Dim tblTmp As New DataTable
                        tblTmp = OpenDataTable(strsql1, tblTmp, TableName, True)
                        ' The query returns no row, one row, or in mode 2 up to two rows, all for
                        ' this scheme. The row head always comes from RowHead at the current row
                        ' index.
                        If tblTmp.Rows.Count > 0 Then
                            rwFinal("RwHead") = RowHead(intRepIndex)
                            rwFinal("Scheme") = tblTmp.Rows(0)("Scheme")
                            rwFinal("AccountName") = tblTmp.Rows(0)("AccountName")
                            rwFinal("RepIndex") = intRepIndex

                            ' In mode 2 both halves are added into the same cell. An overdue half
                            ' with DepAmt 500 and TotRec 2 plus a second half with 300 and 1 gives
                            ' 800 in the amount cell and 3 in the count cell; in modes 0 and 1 the
                            ' loop runs once.
                            For intCol As Short = 0 To tblTmp.Rows.Count - 1
                                ' The cell was set to 0 above, so the null test only guards the
                                ' first addition.
                                rwFinal(intSum) = IIf(IsDBNull(rwFinal(intSum)), 0, rwFinal(intSum)) + tblTmp.Rows(intCol)("DepAmt")
                            Next
                            ' Compute adds TotRec over every returned row, giving the record count
                            ' for this cell.
                            rwFinal(17 + intSum) = tblTmp.Compute("Sum(totrec)", "")
                        Else
                            ' When no deposit matches, the grid row still gets its labels, taken
                            ' from the scheme query row, and both cells for this column are 0, so
                            ' every scheme shows every row condition.
                            rwFinal("RwHead") = RowHead(intRepIndex)
                            rwFinal("Scheme") = rw("Scheme")
                            rwFinal("AccountName") = rw("AccountName")
                            rwFinal("RepIndex") = intRepIndex
                            rwFinal(intSum) = 0
                            rwFinal(17 + intSum) = 0
                        End If
                    Next
                    ' The row is added after all its column cells are set, even when every cell is
                    ' 0.
                    tblFinalData.Rows.Add(rwFinal)
                Next
            Next
            ' A row is added for every scheme and row condition, so the table is empty only when
            ' the scheme query found nothing or RowCondition(0) is blank.
            If tblFinalData.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            'create report
            If rcl.GetReport(ReportId.RptALMFdPeriodAmt, RptFileTypeEnum.PDF, True) Then 'frmFD
                ' The main report and both subreports below are bound to this same grid table.
                rcl.m_Report.Database.Tables(0).SetDataSource(tblFinalData)
                With rcl.m_Report
                    ' All thirteen column titles come from ColHead, so ColHead needs entries 0 to
                    ' 12 even when fewer column conditions were used.
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title0"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(0)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(1)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(2)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(3)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title4"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(4)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title5"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(5)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(6)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title7"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(7)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title8"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(8)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title9"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(9)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title10"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(10)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(11)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(12)

                    ' The header joins the bank name, branch name and both city values with single
                    ' spaces.
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text10"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblBankName & " " & pblBranchName & " " & gBranchCity & " " & pblCityName
                    ' This line shows the machine's current date, while the title below shows the
                    ' working date passed in, so the two can differ.
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date :" & Now.Date
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & "/" & terminalid
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ALM FD Period / Amount Report As On " & WorkingDate
                End With
                'Grand total
                rcl.m_Report.OpenSubreport("AlmFdGrandTotalHOA4.rpt").Database.Tables(0).SetDataSource(tblFinalData)
                ' This subreport gets the same thirteen titles as the main report, plus fixed axis
                ' labels.
                With rcl.m_Report.Subreports("AlmFdGrandTotalHOA4.rpt")
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title0"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(0)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(1)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(2)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(3)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title4"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(4)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title5"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(5)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(6)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title7"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(7)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title8"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(8)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title9"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(9)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title10"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(10)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(11)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(12)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("HorTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Amounts -->"
                    ' This subreport labels its vertical axis "Rates", while the next one uses
                    ' "Scheme".
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("VerTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Rates"

                End With

                'Grand total for scheme
                rcl.m_Report.OpenSubreport("AlmFdGrandTotalsHOA4.rpt").Database.Tables(0).SetDataSource(tblFinalData)
                ' This subreport is bound and titled like the previous one; only the vertical axis
                ' label differs.
                With rcl.m_Report.Subreports("AlmFdGrandTotalsHOA4.rpt")
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title0"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(0)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(1)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(2)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(3)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title4"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(4)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title5"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(5)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(6)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title7"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(7)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title8"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(8)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title9"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(9)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title10"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(10)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(11)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(12)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("HorTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Amounts -->"
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("VerTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Scheme"

                End With
            Else
                ' GetReport returned False, so nothing is bound and the caller gets Nothing with
                ' blndata False.
                blndata = False
                Return Nothing
            End If
            ' This line is reached only after the main report and both subreports are bound and
            ' titled.
            blndata = True
            Return rcl.m_Report
        Catch ex As Exception
            ' Any failure, including a header piece without '^' or a query error, is wrapped by
            ' LANVOVEXError with this method's name and the module name and thrown again, and
            ' blndata keeps the value it had on entry.
            Throw LANVOVEXError(ex, "GetALMFDPreiodAmt", gModuleName, True)
        End Try
    End Function

#End Region

End Class
