' Builds data for two bank reports in the shared partial class. One routine runs a single SQL
' query over an account range and a date range. That query combines account, customer, risk,
' limit, credit and debit turnover and daily closing-balance statistics. It then copies each
' result row into a caller-supplied DataTable, with nulls replaced by defaults. A helper builds a
' language-aware lookup subquery, and the last routine queries cash deposit scrolls for one branch
' and returns a filled Crystal Reports document. SQL is built by concatenation through
' GetDateStringForSQL and GetIsNullForSQL so one code path serves Oracle and other databases.
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class ClsReport1
    Inherits clsCommon
#Region "10.SUBS"
    ''' <summary>
    ''' Fills rs with one row per non-closed account in the range whose turnover is nonzero, or
    ''' every such account when mchknull is nonzero. Each row carries counts, totals, extremes and
    ''' balance statistics for mStartDate to mEndDate. It returns True whenever no exception occurs,
    ''' even if no row was added; errors are rethrown wrapped by LANVOVEXError.
    ''' </summary>
    Private Function ShowKYCReport(ByRef rs As System.Data.DataTable, ByRef rsMinMaxBal As System.Data.DataTable, ByVal mStartAcNo As Double, _
             ByRef mEndAcNo As Double, ByVal mStartDate As Date, ByVal mEndDate As Date, ByVal strTable As String, ByVal mchknull As Short, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date) As Boolean
        Dim rdr As New System.Data.DataTable
        Dim dr As System.Data.DataRow

        Dim blnDataFound As Boolean
        Dim sb As New StringBuilder
        ' Holds the derived table "a" that both turnover subqueries read from; it is chosen below
        ' by where the dates fall relative to the working date.
        Dim strTrnTable As String = ""
        Dim strIsNull As String = GetIsNullForSQL()
        Dim drVar As System.Data.DataRow
        Dim is_in_cr, is_in_dr, is_out_cr, is_out_dr, net_turnover_out_cr_minus, net_turnover_out_dr_minus, crturvch, drturvch As Decimal
        Dim opbal As Decimal
        Dim StartDate As Date
        Dim IntCountDr, IntCountcr As Short

        Try
            blnDataFound = False
            ' A range that is only the working date reads today's unposted table alone.
            If mStartDate = mEndDate AndAlso mStartDate = mWorkingDate Then
                strTrnTable = "(select amount,acno,trndate,status,authorised,crdr,type from DailyTransactions) a "
            ElseIf mStartDate <> mWorkingDate AndAlso mEndDate <> mWorkingDate AndAlso mStartDate.Month = mEndDate.Month AndAlso mStartDate.Year = mEndDate.Year Then
                ' A closed range inside one month reads just that month's table named by
                ' GetTrnMonthTableName.
                strTrnTable = "(select amount,acno,trndate,status,authorised,crdr,type from " & GetTrnMonthTableName(mStartDate, True) & ") a "
            ElseIf mStartDate <> mWorkingDate AndAlso mEndDate = mWorkingDate AndAlso mStartDate.Month = mEndDate.Month AndAlso mStartDate.Year = mEndDate.Year Then
                ' A range in one month that ends on the working date unions today's table with
                ' that month's table so both posted and current transactions count.
                strTrnTable = "(select amount,acno,trndate,status,authorised,crdr,type from DailyTransactions " & _
                    "union all select amount,acno,trndate,status,authorised,crdr,type from " & GetTrnMonthTableName(mStartDate, True) & ") a "
            ElseIf mStartDate <> mWorkingDate AndAlso mEndDate <> mWorkingDate Then
                ' A range spanning months that does not reach the working date reads the
                ' cross-month view.
                strTrnTable = "(select amount,acno,trndate,status,authorised,crdr,type from monthlytrnview) a "
            ElseIf mStartDate <> mWorkingDate AndAlso mEndDate = mWorkingDate Then
                ' A range spanning months and ending on the working date unions today's table with
                ' the cross-month view.
                strTrnTable = "(select amount,acno,trndate,status,authorised,crdr,type from DailyTransactions " & _
                    "union all select amount,acno,trndate,status,authorised,crdr,type from monthlytrnview) a "
            End If
            sb.Append(" select a.acno,b.alphacode,a.name,a.openingdate,a1.limit,c.descr as acstatus,")
            ' TINNo comes from a scalar subquery on custadditionalinfo keyed by customer code, so
            ' the column is null when the customer has no such row.
            sb.Append(" cm.code CustNo,cm.basetype customertype,cm.citizenid,(select PannoChangeTinNo from custadditionalinfo where code=cm.code) TINNo, ")
            sb.Append(" am.riskcategory,am.riskcategoryType,am.riskcategoryTypeTran,am.riskcategoryTran, ")
            sb.Append(" trnCrTot.countCr,trnCrTot.totcr,trnCrTot.maxcr,trnCrTot.mincr,trnDrTot.countDr,trnDrTot.totdr,trnDrTot.maxdr,trnDrTot.mindr,clg.minClg,clg.maxClg,clg.avgClg,clg.drBalCnt,clg.crBalCnt, ")
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Balance fallback order: the opening balance on the start date, then the opening
                ' balance of the earliest later day, then the account's own opening balance.
                ' Oracle limits rows with rownum because it has no TOP.
                sb.Append("nvl((select openingbalance from balances b where b.acno=a.acno and b.trndate='" & GetDateStringForSQL(mStartDate, False) & "' and rownum < 2),")
                ' The inner min() is restricted to this account, so the outer lookup picks the
                ' opening balance of the account's earliest day after the start date.
                sb.Append("nvl((select openingbalance from balances b where b.trndate=(select min(b2.trndate) from balances b2 where b2.acno = a.acno and b2.trndate>'" & GetDateStringForSQL(mStartDate, False) & "') ")
                sb.Append(" and b.acno = a.acno and rownum < 2),nvl(a.openingbalance,0))) OpeningBal ")
            Else
                ' Same fallback as the Oracle branch, using TOP 1 and ORDER BY trndate to take the
                ' earliest later day.
                sb.Append("isnull((select top 1 openingbalance from balances b where b.acno=a.acno and b.trndate='" & GetDateStringForSQL(mStartDate, False) & "' ),")
                sb.Append("isnull((select top 1 openingbalance from balances b where b.trndate>'" & GetDateStringForSQL(mStartDate, False) & "' ")
                sb.Append(" and b.acno = a.acno order by b.trndate),isnull(a.openingbalance,0))) OpeningBal ")
            End If
            sb.Append(" from accounttype b,accountstatus c,accounts a left outer join")
            ' Limit is the sum of this account's limit rows that are authorised=0 and not status
            ' 9; accounts without such rows get a null limit from the outer join.
            sb.Append("(select l.acno," & GetIsNullForSQL() & "(sum(l.amount),0) as limit from limitaccount l where " & GetIsNullForSQL() & "(l.status,0)<>9 and l.authorised=0")
            sb.Append(" and l.acno between " & mStartAcNo & " and " & mEndAcNo & " group by l.acno) a1 on a.acno=a1.acno ")
            ' Credits are crdr 1 to 3 and debits (next join) crdr 4 to 6. Both count only rows
            ' with status 0 or null, authorised=1 and type below 26 in the date range.
            sb.Append(" left outer join (select acno,count(*) countCr, " & strIsNull & "(sum(amount),0) as totcr," & strIsNull & "(max(amount),0) as maxcr," & strIsNull & "(min(amount),0) as mincr  from " & strTrnTable & _
                " where trndate between '" & GetDateStringForSQL(mStartDate, False) & "'  and '" & GetDateStringForSQL(mEndDate, False) & "' and acno between " & mStartAcNo & _
                " and " & mEndAcNo & " and " & strIsNull & "(status,0) =0 and authorised =1  and crdr >=1 and crdr <=3 and type < 26 group by acno) trnCrTot on a.acno = trnCrTot.acno ")
            sb.Append(" left outer join (select acno,count(*) countDr, " & strIsNull & "(sum(amount),0) as totdr," & strIsNull & "(max(amount),0) as maxdr," & strIsNull & "(min(amount),0) as mindr  from " & strTrnTable & _
                " where trndate between '" & GetDateStringForSQL(mStartDate, False) & "'  and '" & GetDateStringForSQL(mEndDate, False) & "' and acno between " & mStartAcNo & _
                " and " & mEndAcNo & " and " & strIsNull & "(status,0) =0 and authorised =1  and crdr >=4 and crdr <=6 and type < 26 group by acno) trnDrTot on a.acno = trnDrTot.acno ")
            ' Per account, takes min, max and average daily closing balance over the range. It
            ' also counts days closing below zero (drBalCnt) and at or above zero (crBalCnt); for
            ' example, balances -50, 0 and 200 give drBalCnt 1 and crBalCnt 2.
            sb.Append(" left outer join (select a.acno,min(b.closingbalance) minClg,max(b.closingbalance) maxClg,avg(b.closingbalance) avgClg, ")
            ' The head-office branch code skips the branch filter, so head office sees balances
            ' from every branch.
            sb.Append(" (select count(closingbalance) from balances where acno=a.acno " & IIf(mBranchCode <> HOBRANCHCODE, " and branchcode=" & mBranchCode, "") & " and trndate between '" & GetDateStringForSQL(mStartDate, False) & "'  and '" & GetDateStringForSQL(mEndDate, False) & "' and closingbalance < 0) drBalCnt, ")
            sb.Append(" (select count(closingbalance) from balances where acno=a.acno " & IIf(mBranchCode <> HOBRANCHCODE, " and branchcode=" & mBranchCode, "") & " and trndate between '" & GetDateStringForSQL(mStartDate, False) & "'  and '" & GetDateStringForSQL(mEndDate, False) & "' and closingbalance >= 0) crBalCnt ")
            sb.Append(" from accounts a,balances b where a.acno=b.acno and trndate between '" & GetDateStringForSQL(mStartDate, False) & "'  and '" & GetDateStringForSQL(mEndDate, False) & "' ")
            If mBranchCode <> HOBRANCHCODE Then
                sb.Append(" and b.branchcode=" & mBranchCode)
            End If
            ' The tab only separates the closing parenthesis from the alias clg.
            sb.Append(" group by a.acno)" & vbTab & "clg on a.acno = clg.acno ")
            sb.Append(" left outer join accountmaster am on a.acno = am.acno, customer CM ")
            sb.Append(" where a.acno between " & mStartAcNo & " and " & mEndAcNo & " ")
            ' Accounts are matched to their account type on both type code and currency, so a type
            ' defined per currency joins once.
            sb.Append(" and a.actype = b.code And a.CurrencyCode = b.CurrencyCode ")
            ' Status 9 accounts, or null status treated as 0, decide exclusion; status 9 is left
            ' out entirely.
            sb.Append(" and a.customernumber = cm.code and a.status = c.code and " & strIsNull & "(a.status,0) <> 9")
            If mBranchCode <> HOBRANCHCODE Then
                sb.Append(" and a.branchcode = " & mBranchCode)
            End If
            sb.Append(" order by a.acno")
            ' Result columns are read by the names aliased above; renaming an alias in the SQL
            ' requires the same change in the loop.
            rdr = OpenDataTable(sb.ToString(), "", True)

            AddToLog("ShowMonthlyTurnover", sb.ToString)

            For Each drVar In rdr.Rows
                With rs
                    dr = rs.NewRow
                    dr("acno") = IIf(IsDBNull(drVar("acno")), 0, drVar("acno"))
                    dr("AlphaCode") = IIf(IsDBNull(drVar("AlphaCode")), "", drVar("AlphaCode"))
                    ' Name is cut to its first 50 characters.
                    dr("Name") = Left(IIf(IsDBNull(drVar("Name")), "", drVar("Name")), 50)
                    dr("CustNo") = IIf(IsDBNull(drVar("CustNo")), 0, drVar("CustNo"))
                    dr("customertype") = IIf(IsDBNull(drVar("customertype")), 0, drVar("customertype"))
                    dr("citizenid") = IIf(IsDBNull(drVar("citizenid")), "", drVar("citizenid"))
                    dr("TINNo") = IIf(IsDBNull(drVar("TINNo")), "", drVar("TINNo"))
                    dr("riskcategory") = IIf(IsDBNull(drVar("riskcategory")), 0, drVar("riskcategory"))
                    dr("riskcategoryType") = IIf(IsDBNull(drVar("riskcategoryType")), 0, drVar("riskcategoryType"))
                    dr("riskcategoryTypeTran") = IIf(IsDBNull(drVar("riskcategoryTypeTran")), 0, drVar("riskcategoryTypeTran"))
                    dr("riskcategoryTran") = IIf(IsDBNull(drVar("riskcategoryTran")), 0, drVar("riskcategoryTran"))
                    ' A failed date assignment is ignored and leaves AcOpDate unset for this row.
                    Try
                        dr("AcOpDate") = drVar("OpeningDate")
                    Catch ex As Exception
                    End Try
                    dr("status") = IIf(IsDBNull(drVar("AcStatus")), 0, drVar("AcStatus"))
                    If IsDBNull(drVar("Limit")) Then
                        dr("Limit") = 0
                    Else
                        dr("Limit") = drVar("Limit")
                    End If

                    Try
                        dr("FromTrnDate") = mStartDate
                    Catch ex1 As Exception
                    End Try
                    Try
                        dr("ToTrnDate") = mEndDate
                    Catch ex3 As Exception
                        'Do nothing
                    End Try
                    ''************Calculate opening balance
                    ''************
                    opbal = 0
                    dr("OpeningBal") = drVar("OpeningBal")
                    ' FixedOpBal keeps the opening balance with null replaced by 0.
                    dr("FixedOpBal") = IIf(IsDBNull(dr("OpeningBal")), 0, dr("OpeningBal"))
                    StartDate = mStartDate
                    is_in_dr = 0
                    is_out_cr = 0
                    net_turnover_out_cr_minus = 0
                    net_turnover_out_dr_minus = 0
                    crturvch = 0
                    drturvch = 0
                    ' Val(x & "") turns a DBNull from the outer joins into 0, because the
                    ' concatenation yields an empty string.
                    dr("crvch") = Val(drVar("countCr") & "")
                    dr("CrTurnOver") = Val(drVar("totcr") & "")
                    dr("MinCr") = Val(drVar("mincr") & "")
                    dr("MaxCr") = Val(drVar("maxcr") & "")
                    dr("drvch") = Val(drVar("countDr") & "")
                    dr("DrTurnOver") = Val(drVar("totDr") & "")
                    dr("MaxDr") = Val(drVar("maxDr") & "")
                    dr("MinDr") = Val(drVar("minDr") & "")
                    dr("maxbal") = Val(drVar("maxClg") & "")
                    dr("minbal") = Val(drVar("minClg") & "")
                    dr("avgbal") = Val(drVar("avgClg") & "")
                    dr("CrBal") = Val(drVar("crBalCnt") & "")
                    dr("DrBal") = Val(drVar("drBalCnt") & "")
                    ' Credit and debit totals decide below whether the row is kept.
                    is_in_cr = CDec(Val(drVar("totcr") & ""))
                    is_out_dr = CDec(Val(drVar("totDr") & ""))
                    ''********
                    ''********Calculate turnover
                    If (mchknull <> 0 OrElse (is_in_cr <> 0 Or is_out_dr <> 0)) Then
                        Dim bal As Decimal = 0.0
                        IntCountDr = 0
                        IntCountcr = 0
                        ' The month label always comes from the start date, even for ranges
                        ' spanning months.
                        dr("MonthName") = GetMonthName(Month(StartDate), True) & "-" & Year(StartDate)

                        ' Closing balance is opening plus credits minus debits, with nulls as 0;
                        ' for example 1000 + 500 - 200 gives 1300.
                        dr("ClosingBal") = IIf(IsDBNull(dr("OpeningBal")), 0, dr("OpeningBal")) + IIf(IsDBNull(dr("CrTurnOver")), 0, dr("CrTurnOver")) - IIf(IsDBNull(dr("DrTurnOver")), 0, dr("DrTurnOver"))

                        If mchknull = 0 Then
                            If is_in_cr <> 0 Or is_out_dr <> 0 Then
                                rs.Rows.Add(dr)
                            End If
                        Else
                            rs.Rows.Add(dr)
                        End If
                    End If

                End With 'rs
            Next
            blnDataFound = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowKYCReport", g_modName, True)
        End Try
        Return blnDataFound
    End Function

    ''' <summary>
    ''' Returns a derived table, aliased with the table's own name, listing each EN-US code with the
    ''' description in LangCode when one exists and the English description otherwise. An empty or
    ''' null table name returns an empty string.
    ''' </summary>
    Private Function GetSubQueryForLang1(ByVal TableName As String, ByVal LangCode As String) As String
        If String.IsNullOrEmpty(TableName) Then
            Return ""
        End If
        TableName = TableName.Trim()

        ' A null, empty or blank language code falls back to EN-US, in which case the join returns
        ' the English row itself.
        If String.IsNullOrEmpty(LangCode) Then
            LangCode = "EN-US"
        End If
        If LangCode.Trim = "" Then
            LangCode = "EN-US"
        End If
        LangCode = LangCode.Trim()

        ' LangCode is upper-cased and single quotes are doubled before being embedded; for example
        ' ("AccountStatus", "hi-in") joins rows whose upper-cased LangID is 'HI-IN'.
        Return "(SELECT a.Code as Code," & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr,a.basecode FROM " & TableName & " a LEFT OUTER JOIN " & _
            TableName & " b ON a.Code=b.Code AND UPPER(b.LangID)='" & LangCode.ToUpper().Replace("'", "''") & "' WHERE UPPER(a.LangID)='EN-US') " & TableName

    End Function
#End Region
    ''' <summary>
    ''' Returns a cash deposit scroll register for one branch, filtered by date and scroll-number
    ''' ranges. It sets blnData False and returns Nothing when the report cannot be loaded or the
    ''' query finds no rows.
    ''' </summary>
    Public Function GetCashDepositScrollReg(ByRef blnData As Boolean, ByVal fromDate As Date, ByVal toDate As Date, _
                ByVal fromScrollId As Long, ByVal toScrollId As Long, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sb As New StringBuilder
        Dim rs As New DataTable
        Dim clsObj As New clsCallReport
        Dim strSearch As String
        Try
            strSearch = ""
            ' The query runs only when the report template loads; otherwise rs stays an empty
            ' table and the method returns Nothing below.
            If clsObj.GetReport(13447, EnumClass.RptFileTypeEnum.PDF, True) = True Then
                'Modified on 08/08/2016 to fix the oracle issues
                sb.Append(" select CD.ScrollNo,CD.BranchCode,CD.TrnDate,CD.AcNo,CD.Amount,CD.Particulars, ")
                ' Maps scroll status 0, 1 and 9 to text; any other status gives a null
                ' StatusDescr.
                sb.Append(" U.AlphaCode,case CD.Status when 0 then 'UnCompleted' when 1 then 'Completed' when 9 then 'Deleted' end StatusDescr ")
                sb.Append(" from CashDepoScrollMst CD left outer join users U on CD.EntryOpr = U.Code ")
                sb.Append(" where CD.trnDate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'")
                sb.Append(" and CD.ScrollNo between " & fromScrollId & " and " & toScrollId)
                sb.Append(" and CD.BranchCode=" & CInt(mbranchcode))
                sb.Append(" order by CD.acno,CD.trnDate ")
                rs = OpenDataTable(sb.ToString(), "", True)
            End If

            AddToLog("GetCashDepositScrollReg", sb.ToString)

            If rs.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' The title shows the working date, not the from or to date of the filter.
            CType(clsObj.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Cash Deposit Scroll Register For Date " & mworkingdate.ToString("dd/MM/yyyy")

            CType(clsObj.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(clsObj.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = userid & " / " & terminalid
            ' The query result is bound to the report's first table, so column names must match
            ' that table's fields.
            clsObj.m_Report.Database.Tables(0).SetDataSource(rs)
            blnData = True
            Return clsObj.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashDepositScrollReg", g_modName, True)
        End Try
    End Function
End Class
