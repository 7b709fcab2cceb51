' Builds a Crystal Reports document listing the accounts in an account-number range, grouped by a
' chosen statistic, with each account's balance as of a date, its limits, instalments and
' interest. The method first works out which column holds the statistic, which table alias
' qualifies it, and which description table to join. It then loads the report template and stages
' account numbers, summed limits and balance rows into uniquely named work tables. A single query
' joins Accounts to those tables, and the result feeds the report's header texts, grouping
' formulas and data source. The Finally block drops the work tables for DBType 2 and closes the
' connection for DBType 1.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Web
Imports System.Math
Imports System.Web.HttpContext
Imports System.Data
Imports System.Data.OracleClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns the filled report and sets blnData True, or returns Nothing with blnData False when
    ''' no rows come back. pFAcNo and pTAcNo are an inclusive range used with "between".
    ''' mTAcOpenDate is the as-of date for the opening-date cutoff, closed-account test, balance
    ''' lookup and interest cutoff. mworkingdate only drives the limit renewal test and the printed
    ''' system date.
    ''' </summary>
    Public Function GetAdvanceYield(ByRef blnData As Boolean, ByVal chkSumm As Boolean, ByVal pFAcNo As Double,
                                   ByVal pTAcNo As Double, ByVal SelStatisticCode As Short, ByVal mFAcOpenDate As Date, ByVal mTAcOpenDate As Date,
                                   ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal StrTitle As String, ByVal morder As Short,
                                   ByVal StrSelCode As String, ByVal BalCon As Short, ByVal StrSubTitle As String, ByVal mFDAcTYpe As Short, Optional ByVal mdetail As Short = 0, Optional bytCusttype As Byte = 0, Optional pIncludeCloseAc As Byte = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim tmpClsRep As clsCallReport
        Dim adoRep As System.Data.DataTable = New System.Data.DataTable
        tmpClsRep = New clsCallReport
        Dim strQry As String
        Dim strAccountsTable As String
        Dim strBalancesTable As String
        Dim strLimitAcTable As String
        Dim pStatus As Short
        Dim selBalcon As String
        Dim selLang As String
        Dim strLangId As String
        Dim NullForSql As String
        Dim rsStat As dStatistics
        Dim dtWhere As String = String.Empty
        Dim strStatField As String = String.Empty
        Dim AlCode As String
        Dim JoinQuery As String = String.Empty
        Dim stdFields As String
        Dim stdTables As String = String.Empty
        selBalcon = String.Empty
        selLang = String.Empty
        strLangId = String.Empty
        stdFields = ""
        AlCode = ""

        ' The returned name is pasted in front of "(expr,0)" throughout the query, so it must be a
        ' two-argument null-replacing function for the active database.
        NullForSql = GetIsNullForSQL()

        Try
            strLangId = "en-US"

            rsStat = New dStatistics
            ' The opening-date cutoff uses the to-date, so any account opened on or before the
            ' as-of date qualifies.
            dtWhere = " and A.OpeningDate <= '" & GetDateStringForSQL(mTAcOpenDate, False) & "' "
            ' A bytCusttype of 0 adds no customer base-type filter, so customers of every type are
            ' reported.
            If bytCusttype > 0 Then
                dtWhere = dtWhere & " and c.BaseType =" & bytCusttype
            End If
            ' The column name left in strStatField is qualified with a table alias by the branches
            ' below and reused in the select list, the join to the description table and the IN
            ' filter.
            Call GetStatisticFieldName(SelStatisticCode, strStatField)

            'SELECTED CHECK CONDITION TO GET STATUS
            If chkSumm = True Then
                pStatus = 1
            Else
                pStatus = 0
            End If

            ' BalCon 1 keeps positive clear balances and 2 keeps negative ones; any other value
            ' adds no balance filter.
            If BalCon = 1 Then
                selBalcon = " and b.ClearBalance > 0 "
            ElseIf BalCon = 2 Then
                selBalcon = " and b.ClearBalance < 0 "
            End If

            selLang = " and ds.langid = '" & strLangId & "' "

            ' These codes read the statistic from Customer. The IIf adds code 0 to the list when
            ' getBankNature returns 11, and otherwise adds code 45.
            If (SelStatisticCode = 2 Or SelStatisticCode = 3 Or SelStatisticCode = 4 Or SelStatisticCode = 5 Or SelStatisticCode = 6 _
                Or SelStatisticCode = 8 Or SelStatisticCode = 11 Or SelStatisticCode = 56 Or SelStatisticCode = 57 Or IIf(getBankNature() = 11, SelStatisticCode = 0, SelStatisticCode = 45)) Then

                strStatField = " C." & strStatField
                selLang = " and ds.langid = '" & strLangId & "' "
            ElseIf SelStatisticCode = 38 Or SelStatisticCode = 39 Then
                strStatField = " LA." & strStatField
                ' For each account the derived table keeps the LimitAccount row with the lowest
                ' LimitNumber among rows whose status is not 9. The left outer join keeps accounts
                ' that have no limit.
                JoinQuery = " left outer join (select l.Branchcode,l.acno,l.LimitNature,l.SecurityCode from LimitAccount l where l.LimitNumber=(select min(l2.LimitNumber) from LimitAccount l2 where l2.AcNo=l.AcNo and l2.Status<>9 )) LA on A.BranchCode = LA.Branchcode AND A.Acno = LA.AcNo "
                selLang = " and ds.langid = '" & strLangId & "' "
            ElseIf SelStatisticCode = 1 Then
                ' Code 1 reads from Accounts, 28 from accountmaster and 58 from Customer. For 58
                ' no description table is joined later, so selLang is never applied.
                strStatField = " A." & strStatField
            ElseIf SelStatisticCode = 28 Then
                strStatField = " b." & strStatField
                selLang = " and ds.langid = '" & strLangId & "' "
            ElseIf SelStatisticCode = 58 Then
                strStatField = " C." & strStatField
            ElseIf SelStatisticCode = 95 Then
                ' For 95 the description table is matched on account number instead of language,
                ' so each account pairs with its own ds row.
                strStatField = " ds." & strStatField

                selLang = " and a.acno = ds.AcNo  "
            Else
                ' Any other code reads the statistic from AccountCodes.
                strStatField = " Ac." & strStatField
                selLang = " and ds.langid = '" & strLangId & "' "
            End If

            ' stdFields is the description column and AlCode the key column of ds. The query joins
            ' them with AlCode = strStatField, so the key must hold the same values as the
            ' statistic column.
            If (SelStatisticCode = 93) Then
                stdFields = "ds.Name as descr"
                AlCode = "ds.Code"
            ElseIf (SelStatisticCode = 95) Then
                stdFields = "ds.EmployeeName as descr"
                selLang = " and a.acno = ds.AcNo "
                AlCode = "ds.EmployeeCode"
            Else
                stdFields = "ds.descr"
                AlCode = "ds.Code"
            End If

            rsStat = New dStatistics
            ' The value at this code is placed before the alias Ds in the FROM list, except for
            ' code 58.
            stdTables = rsStat(SelStatisticCode)

            ' When the template does not load, no query runs and adoRep stays the empty table
            ' created above, so the method returns Nothing with blnData False.
            If tmpClsRep.GetReport(13537, 1, True) Then

                ' In .NET format strings "mm" is minutes. The stamp is therefore day, minute,
                ' year, 12-hour hour, minute, second, hundredths and the AM/PM designator,
                ' followed by the terminal id. Each name is kept in its variable, so later Now
                ' calls do not change which table is referenced.
                strAccountsTable = "#tmpAccounts" & Now.ToString("ddmmyyhhmmssfftt") & terminalid
                strBalancesTable = "#tmpBalances" & Now.ToString("ddmmyyhhmmssfftt") & terminalid
                strLimitAcTable = "#tmpLimitAc" & Now.ToString("ddmmyyhhmmssfftt") & terminalid

                Dim strSqlLiTable As String = ""

                ' For DBType 2 the work tables are ordinary tables without the # prefix and use
                ' NVL. The Finally block drops them explicitly.
                If DBType = 2 Then
                    strAccountsTable = "tmpAccounts" & Now.ToString("ddmmyyhhmmssfftt") & terminalid
                    strBalancesTable = "tmpBalances" & Now.ToString("ddmmyyhhmmssfftt") & terminalid
                    strLimitAcTable = "tmpLimitAc" & Now.ToString("ddmmyyhhmmssfftt") & terminalid

                    ' Stages the account numbers in the range that were opened by the as-of date.
                    ' The later limit and balance staging is restricted to this set.
                    strSqlLiTable = " select acno into " & strAccountsTable & " from accounts a where a.acno between " & pFAcNo & " and " & pTAcNo & " and A.OpeningDate <= '" & GetDateStringForSQL(mTAcOpenDate, False) & "'"
                    ' Status 9 counts as closed. A closed account is still kept when its closing
                    ' date falls after the as-of date, because it was open on that day.
                    If pIncludeCloseAc = 0 Then
                        strSqlLiTable = strSqlLiTable & " and (NVL(a.Status,0)<>9 or (a.Status=9 and a.closingdate > '" & GetDateStringForSQL(mTAcOpenDate, False) & "')) "
                    End If
                    ExecuteQuery(strSqlLiTable, True, 180)

                    ' Sums every limit per account whose status is not 9, whose TodAtInt is not 1
                    ' and whose renewal date falls on or after the working date. For example,
                    ' active limits of 100000 and 50000 give a LimitAmount of 150000.
                    strSqlLiTable = "select NVL(sum(amount),0) LimitAmount,NVL(sum(drawingpower),0) drawingPower,acno into " & strLimitAcTable & "  from limitaccount where NVL(status,0)<>9 and NVL(TodAtInt,0)<>1 and RenewalDate >= '" & GetDateStringForSQL(mworkingdate, False) & "'"
                    strSqlLiTable = strSqlLiTable & " and acno in (select acno from " & strAccountsTable & ") group by acno "
                    ExecuteQuery(strSqlLiTable, True, 180)

                    ' Only balance rows from the as-of date onward are copied, since the Balance
                    ' expression needs just the row on that date or the first later one.
                    strSqlLiTable = "select * into " & strBalancesTable & " from balances where acno in (select * from " & strAccountsTable & ") and trndate >= '" & GetDateStringForSQL(mTAcOpenDate, False) & "'"
                    ExecuteQuery(strSqlLiTable, True, 180)

                Else
                    strAccountsTable = "#tmpAccounts" & Now.ToString("ddmmyyhhmmssfftt") & terminalid
                    strBalancesTable = "#tmpBalances" & Now.ToString("ddmmyyhhmmssfftt") & terminalid
                    strLimitAcTable = "#tmpLimitAc" & Now.ToString("ddmmyyhhmmssfftt") & terminalid

                    ' Besides using # temp tables and isnull, this branch also leaves out rows
                    ' with branch code 9999, which the DBType 2 branch keeps.
                    strSqlLiTable = " select acno into " & strAccountsTable & " from accounts a where a.acno between " & pFAcNo & " and " & pTAcNo & "  and A.OpeningDate <= '" & GetDateStringForSQL(mTAcOpenDate, False) & "'  and a.branchcode<>9999"
                    If pIncludeCloseAc = 0 Then
                        strSqlLiTable = strSqlLiTable & " and (isnull(a.Status,0)<>9 or (a.Status=9 and a.closingdate > '" & GetDateStringForSQL(mTAcOpenDate, False) & "')) "
                    End If
                    ExecuteQuery(strSqlLiTable, False, 180)
                    ' The acno column is made NOT NULL before the primary key is added, because a
                    ' primary key column cannot allow nulls. The keys index the staged tables for
                    ' the correlated lookups in the main query.
                    ExecuteQuery("alter table " & strAccountsTable & " alter column acno numeric(15,0) not null", False, 180)
                    ExecuteQuery("alter table " & strAccountsTable & " add constraint pk_ac" & Now.ToString("ddmmyyhhmmssfftt") & terminalid & " primary key(acno)", False, 180)
                    strSqlLiTable = "select isnull(sum(amount),0) LimitAmount,isnull(sum(drawingpower),0) drawingPower,acno into " & strLimitAcTable & "  from limitaccount where isnull(status,0)<>9 and isnull(TodAtInt,0)<>1 and RenewalDate >= '" & GetDateStringForSQL(mworkingdate, False) & "'"
                    strSqlLiTable = strSqlLiTable & " and acno in (select acno from " & strAccountsTable & ") group by acno "
                    ExecuteQuery(strSqlLiTable, False, 180)
                    ExecuteQuery("alter table " & strLimitAcTable & " alter column acno numeric(15,0) not null", False, 180)
                    ExecuteQuery("alter table " & strLimitAcTable & " add constraint pk_lm" & Now.ToString("ddmmyyhhmmssfftt") & terminalid & " primary key(acno)", False, 180)
                    strSqlLiTable = "select * into " & strBalancesTable & " from balances where acno in (select * from " & strAccountsTable & ") and trndate >= '" & GetDateStringForSQL(mTAcOpenDate, False) & "'"
                    ExecuteQuery(strSqlLiTable, False, 180)
                    ExecuteQuery("alter table " & strBalancesTable & " alter column acno numeric(15,0) not null", False, 180)
                    ExecuteQuery("alter table " & strBalancesTable & " alter column trndate datetime not null", False, 180)
                    ' The balances key is (acno, trndate), so the Balance subqueries find the
                    ' as-of row or the next later row through the index.
                    ExecuteQuery("alter table " & strBalancesTable & " add constraint pk_ba" & Now.ToString("ddmmyyhhmmssfftt") & terminalid & " primary key(acno,trndate)", False, 180)
                End If

                Dim strBalanceAc As String

                If DBType = 2 Then
                    ' Balance is the closing balance on the as-of date when that row exists.
                    ' Otherwise it is the opening balance of the first later row, then the
                    ' account's opening balance, then 0. If rows exist for days 10 and 15 and the
                    ' as-of day is 12, the opening balance of day 15 is used.
                    strBalanceAc = "nvl((select closingbalance from " & strBalancesTable & " where acno=a.acno and trndate='" & GetDateStringForSQL(mTAcOpenDate, False) & "' and rownum < 2), nvl((select openingbalance from " & strBalancesTable & " where acno=a.acno and trndate=(select min(trndate) from " & strBalancesTable & " where acno=a.acno and trndate>'" & GetDateStringForSQL(mTAcOpenDate, False) & "') and rownum < 2 ),  (nvl(a.openingbalance,0)))) Balance "
                Else

                    ' This is the same three-step fallback as the DBType 2 form, using TOP 1 with
                    ' ORDER BY trndate instead of a min(trndate) subquery.
                    strBalanceAc = "(select closingbalance= isnull((select top 1 closingbalance from " & strBalancesTable & " where acno=a.acno and trndate='" & GetDateStringForSQL(mTAcOpenDate, False) & "'), isnull((select top 1 openingbalance from " & strBalancesTable & " where acno=a.acno and trndate>'" & GetDateStringForSQL(mTAcOpenDate, False) & "' order by trndate),  (isnull(a.openingbalance,0))))) Balance "

                End If

                ' SelGroup, SummTrue, FDTYPE and FDDetail are constants repeated on every row for
                ' the report to use. FField carries the statistic value, code 58 adds no
                ' description column, and code 95 puts EmployeeName first.
                strQry = " select " & IIf(SelStatisticCode = 95, " ds.EmployeeName , ", "") & "      c.code as CustCode," & IIf(SelStatisticCode = 58, " ", "" & stdFields & ",") & " " & morder & " as SelGroup, " & strStatField & " as FField, " & pStatus & " as SummTrue," & mFDAcTYpe & " as FDTYPE, " & mdetail & " as FDDetail, at.accountname,at.code,at.AlphaCode, a.acno,a.name, " & NullForSql & "(LA1.LimitAmount,0) as LimitAmount , " & NullForSql & "(LA1.drawingPower,0) as drawingPower, " &
                                     " (" & NullForSql & "(drinterest,0)+" & NullForSql & "(interestind7,0)) uptodatedateint ,(" & NullForSql & "(penalinterest,0)+" & NullForSql & "(penalinterestind7,0)) uptodatepenalint," & pStatus & " ST, " & strBalanceAc & " ,a.basetype," &
                                     NullForSql & "(l.Installmenttype,0) Installmenttype, " & NullForSql & "(l.InstalmentAmount,0) InstalmentAmount,"
                ' DueInst is due minus paid instalments, so 12 due and 9 paid gives 3.
                strQry = strQry & "" & NullForSql & "(l.DueInstalment,0)-" & NullForSql & "(l.PaidInstalment,0) as DueInst, "
                strQry = strQry & "" & NullForSql & "(l.overdue5,0) as Overdue5,"
                strQry = strQry & "" & NullForSql & "(b.CurrentBD,0) as CurrentBD "

                strQry = strQry & " ," & NullForSql & "(i.CalculatedInt,0)  CalculatedInt , " & NullForSql & "(i.RecInt,0)  RecInt "

                strQry = strQry & " from Accounts a "
                strQry = strQry & JoinQuery & " "
                strQry = strQry & " left outer join " & strLimitAcTable & " LA1 on A.acno = LA1.acno "

                strQry = strQry & "  left outer join loandetails l on a.acno =l.acno  "

                ' Sums interestmaster rows of nature 1 applied up to the as-of date, per account,
                ' into CalculatedInt and RecInt. Accounts with no such rows get 0 through the null
                ' replacement.
                strQry = strQry & " left outer join (select acno, sum(amount) as CalculatedInt,sum(amountRec) as RecInt from interestmaster where intnature = 1 " & _
                            " and intapplydate <='" & GetDateStringForSQL(mTAcOpenDate, False) & "' " & _
                            " group by acno) i on a.acno =i.acno "
                ' These tables are listed with commas, so their rows are inner-joined through the
                ' WHERE conditions that follow.
                strQry = strQry & ",accountmaster b" & ",accounttype At,AccountCodes ac,Customer C  " & IIf(SelStatisticCode = 58, " ", ", " & stdTables & "  Ds ") & "         "

                strQry = strQry & " where " & "  a.Acno=b.Acno and A.BaseType = At.BaseType AND A.Actype = At.Code and  ac.Acno=a.Acno and Ac.BranchCode=a.BranchCode and  "
                If pIncludeCloseAc = 0 Then
                    ' This repeats the closed-account test used when staging, applied here to the
                    ' Accounts rows themselves.
                    strQry = strQry & " (" & NullForSql & "(a.Status,0)<>9 or (a.Status=9 and a.closingdate > '" & GetDateStringForSQL(mTAcOpenDate, False) & "')) and "
                End If

                ' For code 58, StrSelCode is appended directly after the BSRCode expression, so it
                ' must carry its own operator and operand. For every other code it is placed
                ' inside IN ( ) as a comma-separated list. Rows are ordered by account type code,
                ' then account number.
                strQry = strQry & " c.Code=a.CustomerNumber  " & IIf(SelStatisticCode = 58, " ", " and " & AlCode & " = " & strStatField & "  ") & "  " & " and at.code = a.actype and a.acno between " & pFAcNo & " and " & pTAcNo & "  and   " & IIf(SelStatisticCode = 58, " " & NullForSql & "(C.BSRCode,0) " & StrSelCode & " ", " " & strStatField & " in ( " & StrSelCode & " )") & "           " & dtWhere & "  " & selBalcon & "  " & IIf(SelStatisticCode = 58, " ", selLang) & "  " & " order by at.code,a.acno   "
                adoRep = OpenDataTable(strQry, "", True)

            End If

            ' strQry is still unassigned here when the template did not load.
            AddToLog("GetStatisticData", strQry)

            ' Returning here still runs the Finally block, so the work tables are dropped or the
            ' connection closed.
            If adoRep.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                ' The named text objects must exist in the template's first page-header section; a
                ' missing name throws and reaches the outer Catch.
                CType(tmpClsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = StrTitle
                CType(tmpClsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(tmpClsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid.ToString
                CType(tmpClsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSubTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = StrSubTitle

                CType(tmpClsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mworkingdate & " Time : " & TimeOfDay.ToString("HH:mm")
                ' morder 1 groups by account type code and then the statistic, and 2 reverses that
                ' order. Any other value leaves the template's grouping formulas unchanged.
                If morder = 1 Then
                    'Here I have to group code 
                    tmpClsRep.m_Report.DataDefinition.FormulaFields("GrpField1").Text = "{StatisticBal.code}"
                    tmpClsRep.m_Report.DataDefinition.FormulaFields("GrpField2").Text = "{StatisticBal.FField}"
                ElseIf morder = 2 Then
                    'Here I have to group Field 
                    tmpClsRep.m_Report.DataDefinition.FormulaFields("GrpField1").Text = "{StatisticBal.FField}"
                    tmpClsRep.m_Report.DataDefinition.FormulaFields("GrpField2").Text = "{StatisticBal.code}"
                End If
                ' Any exception is ignored, so a template without this subreport still gets its
                ' main data below.
                Try
                    tmpClsRep.m_Report.Subreports("StatisticSummary").Database.Tables(0).SetDataSource(adoRep)

                Catch ex As Exception

                End Try

                ' The main report and the subreport are bound to the same DataTable.
                tmpClsRep.m_Report.Database.Tables(0).SetDataSource(adoRep)
                blnData = True
                Return tmpClsRep.m_Report
            End If
        Catch ex As Exception
            ' The error is passed through LANVOVEXError with the method name and g_modName, and
            ' the exception it returns is thrown.
            Throw LANVOVEXError(ex, "GetAdvanceYield", g_modName, True)

        Finally
            ' DBType 2 needs explicit drops because its work tables are ordinary tables. Closing
            ' the connection for DBType 1 ends the session, and the # temp tables go with it.
            ' Other DBType values do neither.
            Select Case DBType
                Case 2

                    DropTableExist(strAccountsTable, True)
                    DropTableExist(strBalancesTable, True)
                    DropTableExist(strLimitAcTable, True)

                Case 1
                    cnClose()
            End Select
        End Try
    End Function
End Class
