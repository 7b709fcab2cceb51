' Builds a per-ledger-type daily position for one branch and one date by assembling a SQL query in
' pieces, running it, and binding the rows to a Crystal report. The query pairs each account type
' that has a linked borrower type with that borrower type's figures, giving an opening balance,
' the day's credits and the day's debits for both. DBType picks the SQL dialect: 2 emits
' Oracle-style WITH, NVL, ROWNUM and (+) outer joins, and any other value emits isnull, TOP 1 and
' *= outer joins. mSummary chooses between a detail query and a summary query, and it also chooses
' which report layout is loaded. blnData tells the caller whether rows were found, and Nothing is
' returned when there are none or the layout fails to load.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data
Imports System.Data.OracleClient
Imports System.Text
Imports Functions.Core
Imports Functions.DataBase
Imports Functions.Security
Imports VstlCKBarcode128.clsBarCodeGeneration

Partial Public Class clsReport5
    Inherits clsCommon


#Region "Private Declarations"

#End Region

#Region "Functions and Subroutines"

    'Function     : GetEVBEFENDayWiseBalanceStatement
    'Purpose       : Outputs the day wise position of the Groupwise Cashbook upto the current date
    'Inputs           :   blnData -> Indicate true if the statement has any data
    '                       iFromType -> The starting toplevel code of the sub ledger type account to be considered
    '                       iToType -> The ending toplevel code of the sub ledger type account to be considered
    '                       dStDate -> starting date of the statement duration
    '                       mProgId -> programme Id
    '                       mWorkingDate -> current working date
    '                       mBranchId -> current branch Id
    '                       mUserId -> current user Id
    '                       mTerminalId ->  terminal ID
    '                       dToDate -> End date of the statement duration
    '                       mSummary->if mSummary=1 then the report generates the ledgerwise amount in summary otherwise in details
    'Returns       : A crviewer object containing the statement
    Public Function GetEVBEFENDayWiseBalanceStatement(ByRef blnData As Boolean, ByVal iFromType As Integer, ByVal iToType As Integer, ByVal dStDate As Date, ByVal mProgId As Integer, ByVal mWorkingDate As Date, ByVal mBranchID As Integer, ByVal mUserID As String, ByVal mTerminalID As Integer, Optional ByVal dToDate As Date = Nothing, Optional ByVal mSummary As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objRpt As clsCallReport
        Dim strSQLstring As New StringBuilder
        Dim tblTemp As DataTable

        ' The report wrapper is created before the query runs, but it is only used once the query
        ' has returned rows.
        objRpt = New clsCallReport
        Try
            ' mSummary = 0 gives the detail query. Any other value gives the summary query in the
            ' Else branch, which has the same shape plus an isborrowertype column and a loanterm =
            ' 1 filter.
            If mSummary = 0 Then
                strSQLstring.Length = 0
                If DBType = 2 Then
                    ' For DBType 2 a WITH clause lists every Balances row for this branch dated on
                    ' or after dStDate. The correlated NVL lookups further down read an account's
                    ' opening balance from this list.
                    strSQLstring.Append("with inline1 as (SELECT acno,openingbalance FROM balances WHERE branchcode = " & mBranchID & " AND trndate >= '" & GetDateStringForSQL(dStDate) & "' ORDER BY trndate)")
                End If

                ' Outer select: z is the ledger's own account type, n holds the non-borrower
                ' ledger figures and m holds the borrower figures. Every amount is wrapped in the
                ' null replacement so that a missing outer-joined side reads as 0 rather than
                ' null.
                strSQLstring.Append("select n.alphacode,n.accountname as accountname, n.actype as code," & GetIsNullForSQL & "(m.op_bal,0) as BorrrOpBal," & GetIsNullForSQL & "(m.drawal,0) as BorrDebit," & GetIsNullForSQL & "(m.recovery,0) as BorrCredit, " & GetIsNullForSQL & "(n.opbal,0) as openingbalance," & GetIsNullForSQL & "(n.drawal,0) as debit," & GetIsNullForSQL & "(n.recovery,0) as credit  from accounttype z, " & _
                " (Select t.alphacode,t.accountname,b.AcType,  sum(g.bal) as Op_Bal, " & _
                " c.Credit as Recovery,d.debit as Drawal   from accountmaster a ,  accounts b, " & _
                " (select  ")
                ' g.bal is each account's opening balance as of dStDate. It is taken from the
                ' earliest Balances row on or after that date, or from the account's own
                ' openingbalance when no such row exists.
                If DBType = 2 Then
                    strSQLstring.Append(" NVL ((SELECT inline1.openingbalance FROM inline1 " & _
                        " WHERE inline1.acno = a.acno " & _
                        " AND ROWNUM < 2),a.openingbalance) as " & _
                        " bal, ")
                Else
                    ' Example: dStDate is the 3rd and the account has Balances rows on the 5th and
                    ' the 9th, so TOP 1 ordered by TrnDate returns the 5th's OpeningBalance. With
                    ' no row on or after the 3rd, a.OpeningBalance is used.
                    strSQLstring.Append(" bal = isnull((Select Top 1 bl.OpeningBalance From Balances bl where bl.BranchCode = " & mBranchID & " and bl.Acno= a.acno and bl.trndate >='" & GetDateStringForSQL(dStDate) & "' Order By TrnDate),a.OpeningBalance), ")
                End If

                ' g is limited to borrower types (isborrowertype = 1). The c and d subqueries
                ' total the day's amounts per actype, counting crdr below 4 as credits and crdr
                ' above 3 as debits, and only rows with status 0. For example, crdr 2 adds to
                ' Credit and crdr 5 adds to debit.
                strSQLstring.Append(" a.acno  from accounts a ,accounttype at where  a.actype = at.code " & _
                " and (at.isborrowertype = 1 )) g " & _
                " ,accounttype t , " & _
                " (select Actype,sum(Amount) as Credit from " & IIf(dStDate = mWorkingDate, "DailyTransactions ", " " & GetTrnMonthTableName(dStDate, True) & "  ") & " d,accounttype t where d.crdr < 4 and d.actype = t.code and trndate = '" & GetDateStringForSQL(dStDate) & "' and d.status = 0 and (t.isborrowertype = 1 ) group by actype) c, " & _
                " (select Actype,sum(Amount) as debit from " & IIf(dStDate = mWorkingDate, "DailyTransactions ", " " & GetTrnMonthTableName(dStDate, True) & "  ") & " d,accounttype t where d.crdr > 3 and  d.actype = t.code and trndate = '" & GetDateStringForSQL(dStDate) & "' and d.status = 0 and (t.isborrowertype = 1 ) group by actype) d " & _
                               "                where " & _
                              "               a.acno = b.acno And g.acno = b.Acno ")
                ' The c and d joins are outer joins, so an account type with no postings on
                ' dStDate still appears, with null credit and debit that the outer select turns
                ' into 0.
                If DBType = 2 Then

                    strSQLstring.Append(" and b.actype=c.actype(+) and b.actype = d.actype(+) ")
                Else

                    strSQLstring.Append(" and b.actype*=c.actype and b.actype *= d.actype  and t.code*=c.actype and t.code *= d.actype ")
                End If
                ' Within m, t joins on the account's own type and is limited to borrower types, so
                ' every m row is one borrower actype.
                strSQLstring.Append(" and b.actype = t.code  and (t.isborrowertype = 1 ) ")

                ' The HAVING clause drops account types whose clear balances and opening balances
                ' both total zero. c.Credit and d.debit appear in the GROUP BY because they
                ' already hold a single total per actype.
                strSQLstring.Append(" group by b.actype,t.alphacode,t.accountname,c.Credit,d.debit" & _
                "                 having((sum(Clearbalance) <> 0) or sum(g.bal) <> 0 )  ) m, " & _
                " (select t.alphacode,t.accountname,b.AcType,sum(g.bal) as OpBal,c.Credit as Recovery,d.debit as Drawal  from accountmaster a,accounts b , (select  ")
                If DBType = 2 Then
                    strSQLstring.Append(" NVL ((SELECT inline1.openingbalance FROM inline1 " & _
                        " WHERE inline1.acno = a.acno " & _
                        " AND ROWNUM < 2),a.openingbalance) as " & _
                       " bal, ")
                Else
                    strSQLstring.Append(" bal = isnull((Select Top 1 bl.OpeningBalance From Balances bl where bl.BranchCode = " & mBranchID & " and bl.Acno= a.acno and bl.trndate >='" & GetDateStringForSQL(dStDate) & "' Order By TrnDate),a.OpeningBalance), ")
                End If

                ' n covers account types whose borroweractype is neither 0 nor 990. The null
                ' replacement makes a null borroweractype count as 0, so such types are excluded
                ' too.
                strSQLstring.Append(" a.acno  from accounts a ,accounttype at where  a.actype = at.code " & _
                " and (" & GetIsNullForSQL() & "(at.borroweractype,0) <> 0 and " & GetIsNullForSQL() & "(at.borroweractype,0) <> 990)) g, " & _
                " accounttype t , " & _
                " (select Actype,sum(Amount) as Credit from " & IIf(dStDate = mWorkingDate, "DailyTransactions ", " " & GetTrnMonthTableName(dStDate, True) & "  ") & " d,accounttype t where d.crdr < 4 and d.actype = t.code and trndate = '" & GetDateStringForSQL(dStDate) & "' and d.status = 0 and ( " & IIf(mSummary = 0, " " & GetIsNullForSQL() & "(t.borroweractype,0) <> 0 and " & GetIsNullForSQL() & "(t.borroweractype,0) <> 990", " " & GetIsNullForSQL() & "(t.borroweractype,0) = 999 ") & ") group by actype) c, " & _
                "(select Actype,sum(Amount) as debit from " & IIf(dStDate = mWorkingDate, "DailyTransactions ", " " & GetTrnMonthTableName(dStDate, True) & "  ") & " d,accounttype t where d.crdr > 3 and  d.actype = t.code and trndate = '" & GetDateStringForSQL(dStDate) & "'  and d.status = 0 and ( " & IIf(mSummary = 0, " " & GetIsNullForSQL() & "(t.borroweractype,0) <> 0 and " & GetIsNullForSQL() & "(t.borroweractype,0) <> 990", " " & GetIsNullForSQL() & "(t.borroweractype,0) = 999 ") & ") group by actype) d " & _
               "                where " & _
               "                a.acno = b.acno And g.acno = b.Acno ")
                If DBType = 2 Then

                    strSQLstring.Append(" and b.actype=c.actype(+) and b.actype = d.actype(+) ")
                Else

                    strSQLstring.Append(" and b.actype*=c.actype and b.actype *= d.actype  and t.code*=c.actype and t.code *= d.actype ")
                End If
                ' mSummary is 0 in this branch, so each IIf here picks the "not 0 and not 990"
                ' filter. This keeps n's transaction totals and its type filter aligned with its g
                ' subquery.
                strSQLstring.Append(" and b.actype = t.code   and ( " & IIf(mSummary = 0, " " & GetIsNullForSQL() & "(t.borroweractype,0) <> 0 and " & GetIsNullForSQL() & "(t.borroweractype,0) <> 990", " " & GetIsNullForSQL() & "(t.borroweractype,0) = 999 ") & ") ")

                ' The closing filter z.code = n.actype makes each output row one ledger type taken
                ' from n.
                strSQLstring.Append(" group by b.actype,t.alphacode,t.accountname,c.Credit,d.debit" & _
               "                 having((sum(Clearbalance) <> 0) or sum(g.bal) <> 0)  ) n " & _
               "                where(z.code = n.actype) ")

                ' z.borroweractype is outer-joined to m.actype. A ledger type whose linked
                ' borrower type has no qualifying row still appears, with the borrower columns set
                ' to 0. Rows are sorted by NoofAutomaticRenewal.
                If DBType = 2 Then
                    strSQLstring.Append(" and (z.borroweractype = m.actype(+) ) order by z.NoofAutomaticRenewal ")
                Else
                    strSQLstring.Append(" and (z.borroweractype *= m.actype) order by z.NoofAutomaticRenewal ")
                End If

            Else
                ' The summary query repeats the detail structure and differs in three places: it
                ' carries t.isborrowertype through m and n, it selects it as isborrowertype
                ' (taking m's value first, then z's), and it adds the loanterm filter at the end.
                strSQLstring.Length = 0
                If DBType = 2 Then
                    strSQLstring.Append("with inline1 as (SELECT acno,openingbalance FROM balances WHERE branchcode = " & mBranchID & " AND trndate >= '" & GetDateStringForSQL(dStDate) & "' ORDER BY trndate)")
                End If

                ' isborrowertype is read from m when the borrower side matched. Otherwise it falls
                ' back to the ledger type's own z.isborrowertype, so the column is still filled on
                ' rows where the outer join found no borrower row.
                strSQLstring.Append("select " & GetIsNullForSQL() & "(m.isborrowertype,z.isborrowertype) as isborrowertype, " & _
                " n.alphacode,n.accountname as accountname, n.actype as code," & GetIsNullForSQL() & "(m.op_bal,0) as BorrrOpBal," & GetIsNullForSQL() & "(m.drawal,0) as BorrDebit," & GetIsNullForSQL() & "(m.recovery,0) as BorrCredit, " & GetIsNullForSQL() & "(n.opbal,0) as openingbalance," & GetIsNullForSQL() & "(n.drawal,0) as debit," & GetIsNullForSQL() & "(n.recovery,0) as credit  from accounttype z, " & _
                " (Select t.isborrowertype, " & _
                " t.alphacode,t.accountname,b.AcType,  sum(g.bal) as Op_Bal, " & _
                " c.Credit as Recovery,d.debit as Drawal   from accountmaster a ,  accounts b, " & _
                " (select  ")
                If DBType = 2 Then
                    strSQLstring.Append(" NVL ((SELECT inline1.openingbalance FROM inline1 " & _
                        " WHERE inline1.acno = a.acno " & _
                        " AND ROWNUM < 2),a.openingbalance) as " & _
                        " bal, ")
                Else
                    strSQLstring.Append(" bal = isnull((Select Top 1 bl.OpeningBalance From Balances bl where bl.BranchCode = " & mBranchID & " and bl.Acno= a.acno and bl.trndate >='" & GetDateStringForSQL(dStDate) & "' Order By TrnDate),a.OpeningBalance), ")
                End If

                ' Like the detail m subquery, this m is limited to borrower types. Its transaction
                ' tables follow the same rule: DailyTransactions when dStDate is the working date,
                ' otherwise the month table that GetTrnMonthTableName gives for dStDate.
                strSQLstring.Append(" a.acno  from accounts a ,accounttype at where  a.actype = at.code " & _
                " and (at.isborrowertype = 1 )) g " & _
                " ,accounttype t , " & _
                " (select Actype,sum(Amount) as Credit from " & IIf(dStDate = mWorkingDate, "DailyTransactions ", " " & GetTrnMonthTableName(dStDate, True) & "  ") & " d,accounttype t where d.crdr < 4 and d.actype = t.code and trndate = '" & GetDateStringForSQL(dStDate) & "' and d.status = 0 and (t.isborrowertype = 1 ) group by actype) c, " & _
                " (select Actype,sum(Amount) as debit from " & IIf(dStDate = mWorkingDate, "DailyTransactions ", " " & GetTrnMonthTableName(dStDate, True) & "  ") & " d,accounttype t where d.crdr > 3 and  d.actype = t.code and trndate = '" & GetDateStringForSQL(dStDate) & "' and d.status = 0 and (t.isborrowertype = 1 ) group by actype) d " & _
                               "                where " & _
                              "               a.acno = b.acno And g.acno = b.Acno ")
                If DBType = 2 Then

                    strSQLstring.Append(" and b.actype=c.actype(+) and b.actype = d.actype(+) ")
                Else

                    strSQLstring.Append(" and b.actype*=c.actype and b.actype *= d.actype  and t.code*=c.actype and t.code *= d.actype ")
                End If
                strSQLstring.Append(" and b.actype = t.code  and (t.isborrowertype = 1 ) ")

                ' isborrowertype is added to the GROUP BY so that it can be selected next to the
                ' aggregates, and this does not split any actype into more than one row.
                strSQLstring.Append(" group by t.isborrowertype, b.actype,t.alphacode,t.accountname,c.Credit,d.debit" & _
                "                 having((sum(Clearbalance) <> 0) or sum(g.bal) <> 0 )  ) m, " & _
                " (select t.isborrowertype, t.alphacode,t.accountname,b.AcType,sum(g.bal) as OpBal,c.Credit as Recovery,d.debit as Drawal  from accountmaster a,accounts b , (select  ")
                If DBType = 2 Then
                    strSQLstring.Append(" NVL ((SELECT inline1.openingbalance FROM inline1 " & _
                        " WHERE inline1.acno = a.acno " & _
                        " AND ROWNUM < 2),a.openingbalance) as " & _
                       " bal, ")
                Else
                    strSQLstring.Append(" bal = isnull((Select Top 1 bl.OpeningBalance From Balances bl where bl.BranchCode = " & mBranchID & " and bl.Acno= a.acno and bl.trndate >='" & GetDateStringForSQL(dStDate) & "' Order By TrnDate),a.OpeningBalance), ")
                End If

                ' The summary n subquery hard-codes the "borroweractype not 0 and not 990" filter,
                ' where the detail branch writes it through IIf.
                strSQLstring.Append(" a.acno  from accounts a ,accounttype at where  a.actype = at.code " & _
                " and (" & GetIsNullForSQL() & "(at.borroweractype,0) <> 0 and " & GetIsNullForSQL() & "(at.borroweractype,0) <> 990)) g, " & _
                " accounttype t , " & _
                " (select Actype,sum(Amount) as Credit from " & IIf(dStDate = mWorkingDate, "DailyTransactions ", " " & GetTrnMonthTableName(dStDate, True) & "  ") & " d,accounttype t where d.crdr < 4 and d.actype = t.code and trndate = '" & GetDateStringForSQL(dStDate) & "' and d.status = 0 and ( " & GetIsNullForSQL() & "(t.borroweractype,0) <> 0 and " & GetIsNullForSQL() & "(t.borroweractype,0) <> 990) group by actype) c, " & _
                " (select Actype,sum(Amount) as debit from " & IIf(dStDate = mWorkingDate, "DailyTransactions ", " " & GetTrnMonthTableName(dStDate, True) & "  ") & " d,accounttype t where d.crdr > 3 and  d.actype = t.code and trndate = '" & GetDateStringForSQL(dStDate) & "'  and d.status = 0 and ( " & GetIsNullForSQL() & "(t.borroweractype,0) <> 0 and " & GetIsNullForSQL() & "(t.borroweractype,0) <> 990) group by actype) d " & _
               "                where " & _
               "                a.acno = b.acno And g.acno = b.Acno ")
                If DBType = 2 Then

                    strSQLstring.Append(" and b.actype=c.actype(+) and b.actype = d.actype(+) ")
                Else

                    strSQLstring.Append(" and b.actype*=c.actype and b.actype *= d.actype  and t.code*=c.actype and t.code *= d.actype ")
                End If
                strSQLstring.Append(" and b.actype = t.code   and ( " & GetIsNullForSQL() & "(t.borroweractype,0) <> 0 and " & GetIsNullForSQL() & "(t.borroweractype,0) <> 990) ")

                strSQLstring.Append(" group by t.isborrowertype, b.actype,t.alphacode,t.accountname,c.Credit,d.debit" & _
               "                 having((sum(Clearbalance) <> 0) or sum(g.bal) <> 0)  ) n " & _
               "                where(z.code = n.actype) ")

                ' Only ledger types with loanterm = 1 are kept in the summary output, and the
                ' ordering is the same as in the detail query.
                If DBType = 2 Then
                    strSQLstring.Append(" and (z.borroweractype = m.actype(+) ) and z.loanterm = 1  order by z.NoofAutomaticRenewal ")
                Else
                    strSQLstring.Append(" and (z.borroweractype *= m.actype) and z.loanterm = 1 order by z.NoofAutomaticRenewal ")
                End If
            End If

            ' OpenDataTable runs the finished SQL text, and the returned table becomes the
            ' report's data.
            tblTemp = OpenDataTable(strSQLstring.ToString, tblTemp, "", True)

            ' With no rows, blnData is set to False and no report is built, so callers should
            ' check blnData or the Nothing result before displaying anything.
            If tblTemp.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            ' The layout is picked by mSummary: detail for 0 and summary otherwise. If loading
            ' fails the function returns Nothing and leaves blnData as the caller passed it.
            If objRpt.GetReport(IIf(mSummary = 0, ReportId.EVBEFENDayWiseBalSt_Details, ReportId.EVBEFENDayWiseBalSt_Summary), RptFileTypeEnum.CrystalReport, True) = False Then
                Return Nothing
            End If

            ' The header texts are filled in their own Try. A layout that lacks one of these named
            ' text objects still gets its data and is returned, and only the missing caption is
            ' lost.
            Try
                DirectCast(objRpt.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                DirectCast(objRpt.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "User ID : " & mUserID & "/" & mTerminalID
                ' Both the system date and the title date are formatted as day/month/year. The
                ' title shows dStDate, the one day that the transaction totals cover.
                DirectCast(objRpt.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                DirectCast(objRpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Ledger Wise Daily Position on : " & dStDate.ToString("dd/MM/yyyy")
            Catch ex As Exception
                'do nothing
            End Try


            ' The single result table is bound to the report's first table, so the report layout
            ' is expected to read all its fields from table 0.
            objRpt.m_Report.Database.Tables(0).SetDataSource(tblTemp)
            blnData = True
            GetEVBEFENDayWiseBalanceStatement = objRpt.m_Report
            tblTemp = Nothing
            objRpt = Nothing

        Catch ex As Exception
            ' Any failure in building the query, running it or loading the report is wrapped by
            ' LANVOVEXError with this function's name and the module name, and then thrown on to
            ' the caller.
            Throw LANVOVEXError(ex, "GetEVBEFENDayWiseBalanceStatement", g_modName, True)
        End Try
    End Function

#End Region

End Class
