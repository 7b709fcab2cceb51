' Builds four Crystal Reports documents: account balances set against limits, advance and loan
' balances, nominee member lists, and installment totals by resolution. All four functions follow
' the same path. Each loads a numbered layout through clsCallReport.GetReport, builds a SQL string
' with the shared GetIsNullForSQL and GetDateStringForSQL helpers, fills a DataTable with
' OpenDataTable, and logs the query with AddToLog. It then writes the header text objects and
' binds the table to the report. The ByRef blnData flag tells the caller whether any rows came
' back; when none did, the function returns Nothing instead of a report. Errors are wrapped by
' LANVOVEXError under the function's name and rethrown.
Option Strict Off
Option Explicit On
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Imports System.Data.SqlClient
Imports System.Data.OracleClient

Partial Public Class clsReport5
    Inherits clsCommon

#Region "CreateGetDataForlets"

    ''' <summary>
    ''' Lists accounts with their summed limit amount, drawing power and balance, sorted by account
    ''' type, rate and account number. strSelection is placed unquoted inside an IN list of account
    ''' type codes, so the caller must pass a non-empty, comma-separated list that is ready for SQL.
    ''' The balance source depends on whether mgetDate equals mworkingdate: live clear balance when
    ''' they match, latest stored closing balance otherwise.
    ''' </summary>
    Public Function GetBalLimitDetail(ByRef blnData As Boolean, ByVal pCurr As String, ByVal pFAcType As Integer, ByVal pTAcType As Integer, ByVal SelType As Short, ByVal mgetDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal StrTitle As String, Optional ByVal mRepType As Short = 0, Optional ByVal mOnlyIntRec As Boolean = False, Optional ByVal mSkipZerobal As Boolean = False, Optional ByVal strSelection As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strsql As String
        Dim headersql As String
        Dim mLNR1 As Integer
        Dim dt As New DataTable
        Dim mCurrCode As String
        Dim objRep As New clsCallReport

        Dim dt1 As New DataTable
        Dim mActType As String
        mActType = String.Empty
        Try
            ' The currency filter is added only when pCurr is neither "ALL" nor empty. Otherwise
            ' mCurrCode stays Nothing, which concatenates as an empty string, so no currency
            ' condition is added.
            If pCurr <> "ALL" And pCurr <> "" Then
                mCurrCode = " and a.CurrencyCode = '" & pCurr & "'"
            End If

            ' A null IsBorrowerType is read as 0, so untagged account types fall in the
            ' non-borrower group. SelType 1 keeps borrower types; any other value keeps the rest.
            If SelType = 1 Then
                mActType = " and " & GetIsNullForSQL() & "(at.IsBorrowerType, 0) = 1 "
            Else
                mActType = " and " & GetIsNullForSQL() & "(at.IsBorrowerType, 0) = 0 "
            End If

            ' Picks the layout number. mRepType 0 or 1 with mOnlyIntRec gives 10290, and mRepType
            ' 0 or 1 without it gives 10155. Any other mRepType gives 10221 whatever mOnlyIntRec
            ' is; for example, mRepType 2 with mOnlyIntRec True still gives 10221.
            If (mOnlyIntRec = True And (mRepType = 0 Or mRepType = 1)) Then
                mLNR1 = 10290
            ElseIf (mRepType = 0 Or mRepType = 1) Then
                mLNR1 = 10155
            Else
                mLNR1 = 10221
            End If

            'lets get the records first.
            If objRep.GetReport(mLNR1, RptFileTypeEnum.RPT, True) = True Then

                'formulate the data query now
                If mworkingdate = mgetDate Then
                    ' In this branch the report date is the working date, so the live ClearBalance
                    ' from accountmaster is used as the balance. OldAcno is cut to the text before
                    ' its first hyphen, so "12-34" becomes "12". Oracle does this with
                    ' substr/instr and SQL Server with substring/charindex.
                    If (DBType = EnumClass.DataBaseTypeEnum.Oracle) Then
                        strsql = " select substr(acm.OldAcno,1,instr(acm.OldAcno,'-',1,1) - 1) as OldAcno , at.accountname,at.code,at.AlphaCode, a.acno,a.name,a.eefcaper as Rate1," & GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal, "
                    Else
                        strsql = " select substring(acm.OldAcno,1,charindex('-',acm.OldAcno) - 1) as OldAcno , at.accountname,at.code,at.AlphaCode, a.acno,a.name, a.eefcaper as Rate1," & GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal, "
                    End If

                    ' LimitAmount and drawingPower each sum the account's limitaccount rows where
                    ' status is not 9, TodAtInt is not 1 and RenewalDate is on or after mgetDate.
                    ' For example, two such limits of 50,000 and 20,000 give 70,000. An account
                    ' with no matching rows gets a null sum, which is turned into 0. This branch
                    ' has no effectivedate check.
                    strsql = strsql & GetIsNullForSQL() & "((select sum(amount) from limitaccount where " & _
                        " a.Acno=AcNo and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(TodAtInt,0)<>1 and RenewalDate >= '" & GetDateStringForSQL(mgetDate, False) & "') ,0) as LimitAmount , " & _
                        GetIsNullForSQL() & "((select  sum(drawingpower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(TodAtInt,0)<>1 and RenewalDate >= '" & GetDateStringForSQL(mgetDate, False) & "' ),0) as drawingPower ," & _
                        "  b.ClearBalance as Balance from Accounts a ,accountmaster b,accounttype At,AccountMapping acm   " & _
                        " where   a.Acno=b.Acno and A.BaseType = At.BaseType AND A.Actype = At.Code and  " & GetIsNullForSQL() & "(a.Status,0)<>9  and at.code = a.actype and a.actype in (" & strSelection & ") " & mActType & mCurrCode & " and acm.Acno = a.Acno "

                    ' The zero-balance filter tests ClearBalance, the same column reported as
                    ' Balance in this branch.
                    If mSkipZerobal = True Then
                        strsql = strsql & " and b.clearbalance <> 0 "
                    End If


                    ' Rows are ordered by account type code, then the eefcaper rate, then account
                    ' number.
                    strsql = strsql & " order by at.code,a.eefcaper,a.acno "
                Else

                    'formulate the data query now
                    If (DBType = EnumClass.DataBaseTypeEnum.Oracle) Then
                        ' Historical branch, used when the report date differs from the working
                        ' date, so the balance must come from the Balances history.
                        strsql = "select substr(acm.OldAcno,1,instr(acm.OldAcno,'-',1,1) - 1) as OldAcno , at.accountname,at.code,at.AlphaCode, a.acno,a.name,a.eefcaper as Rate1," & GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal , "
                    Else
                        strsql = "select substring(acm.OldAcno,1,charindex('-',acm.OldAcno) - 1) as OldAcno , at.accountname,at.code,at.AlphaCode, a.acno,a.name, a.eefcaper as Rate1," & GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal , "
                    End If

                    ' The limit subqueries also require effectivedate on or before mgetDate, so
                    ' limits starting after the report date are left out. Balance is the latest
                    ' Closingbalance dated on or before mgetDate. Oracle sorts in an inner query
                    ' and then takes rownum<2, because rownum is assigned before ORDER BY; SQL
                    ' Server uses top 1. For example, rows of 100 on the 1st and 250 on the 10th
                    ' with mgetDate on the 5th give 100; with no row at all the balance is 0.
                    If (DBType = EnumClass.DataBaseTypeEnum.Oracle) Then
                        strsql = strsql & "" & GetIsNullForSQL() & "((select sum(amount) from limitaccount where " & _
                        " a.Acno=AcNo and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(TodAtInt,0)<>1 and RenewalDate >= '" & GetDateStringForSQL(mgetDate, False) & "'" & _
                        " and effectivedate <= '" & GetDateStringForSQL(mgetDate, False) & "') ,0) as LimitAmount , " & _
                        GetIsNullForSQL() & "((select  sum(drawingpower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(TodAtInt,0)<>1 and RenewalDate >= '" & GetDateStringForSQL(mgetDate, False) & "' and effectivedate <= '" & GetDateStringForSQL(mgetDate, False) & "' ),0) as drawingPower , " & _
                        GetIsNullForSQL() & "((select Closingbalance  from (select Closingbalance  from Balances where Acno= a.acno and trndate <= '" & GetDateStringForSQL(mgetDate, False) & "'  order by trndate desc) where rownum<2),0) as Balance "
                    Else
                        strsql = strsql & "" & GetIsNullForSQL() & "((select sum(amount) from limitaccount where " & _
                        " a.Acno=AcNo and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(TodAtInt,0)<>1 and RenewalDate >= '" & GetDateStringForSQL(mgetDate, False) & "'" & _
                        " and effectivedate <= '" & GetDateStringForSQL(mgetDate, False) & "') ,0) as LimitAmount , " & _
                        GetIsNullForSQL() & "((select  sum(drawingpower) from limitaccount where  acno = a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(TodAtInt,0)<>1 and RenewalDate >= '" & GetDateStringForSQL(mgetDate, False) & "' and effectivedate <= '" & GetDateStringForSQL(mgetDate, False) & "' ),0) as drawingPower , " & _
                        GetIsNullForSQL() & "((select top 1 Closingbalance  from Balances where Acno= a.acno and trndate <= '" & GetDateStringForSQL(mgetDate, False) & "'  order by trndate desc),0) as Balance "
                    End If
                    ' The joins are inner joins written in the WHERE clause, so an account without
                    ' an accountmaster or AccountMapping row is dropped from the report.
                    strsql = strsql & " from Accounts a ,accountmaster b,accounttype At,AccountMapping acm " & _
                        " where  a.Acno = b.Acno And A.BaseType = At.BaseType And A.Actype = At.Code  and at.code = a.actype and a.actype in (" & strSelection & ") " & mActType & mCurrCode & _
                        "   and " & GetIsNullForSQL() & "(a.Status,0)<>9 and acm.Acno = a.Acno "
                    ' The balance subquery is repeated here because a column alias from the SELECT
                    ' list cannot be used in the WHERE clause.
                    If mSkipZerobal = True Then

                        If (DBType = EnumClass.DataBaseTypeEnum.Oracle) Then
                            strsql = strsql & " and nvl((select Closingbalance from (select Closingbalance  from Balances where Acno= a.acno and trndate <= '" & GetDateStringForSQL(mgetDate, False) & "'  order by trndate desc) where rownum<2),0) <> 0"
                        Else
                            strsql = strsql & " and isnull((select top 1 Closingbalance  from Balances where Acno= a.acno and trndate <= '" & GetDateStringForSQL(mgetDate, False) & "'  order by trndate desc),0) <> 0"
                        End If

                    End If

                    If (DBType = EnumClass.DataBaseTypeEnum.Oracle) Then
                        strsql = strsql & " order by code,eefcaper,acno "
                    Else
                        strsql = strsql & " order by at.code,a.eefcaper,a.acno "
                    End If

                End If

                ' The query runs only if the layout loaded. Otherwise dt stays the empty table
                ' created above, and the row check below returns Nothing with blnData False.
                dt = Me.OpenDataTable(strsql, "", True)
            End If

            Me.AddToLog("GetBalLimitDetail", strsql)

            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' For mRepType 1 the same query is run again into dt1 to feed the
            ' BorroAdvBalSummarySub subreport, and the mRepSumm formula is set to the report type.
            ' Any failure here is swallowed, so the main report still renders without the summary.
            If mRepType = 1 Then

                dt1 = Me.OpenDataTable(strsql, "", True)

                Try
                    objRep.m_Report.Subreports("BorroAdvBalSummarySub").Database.Tables(0).SetDataSource(dt1)
                    objRep.m_Report.DataDefinition.FormulaFields("mRepSumm").Text = mRepType
                Catch ex As Exception

                End Try

            End If

            ' Header objects are looked up by name; a name missing from the layout throws, and the
            ' error is wrapped below. The user line is written as "userid / terminalid".
            CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = StrTitle
            CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            objRep.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True
            Return objRep.m_Report
        Catch ex As Exception
            ' Every failure, including a failed report lookup or query, reaches the caller as the
            ' wrapped exception.
            Throw LANVOVEXError(ex, "GetBalLimitDetail", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists accounts whose number lies between pFAcNo and pTAcNo, inclusive at both ends, with
    ''' summed limit, drawing power, earliest sanction and renewal dates, and a balance. pBaseType
    ''' is placed unquoted in an IN list of base types, so it must be a non-empty, SQL-ready list.
    ''' </summary>
    Public Function GetAdvanceLoanBalanceReport(ByRef blnData As Boolean, ByVal pCurr As String, ByVal pFAcNo As Long, ByVal pTAcNo As Long, ByVal pBaseType As String, ByVal mgetDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal StrTitle As String, ByVal mSkipZerobal As Boolean) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strsql As String
        Dim headersql As String
        Dim dt As New DataTable
        Dim objRep As New clsCallReport
        Dim mFromToAcno As String = String.Empty

        Try

            mFromToAcno = " and a.acno between " & pFAcNo & " and " & pTAcNo

            If pCurr <> "ALL" And pCurr <> "" Then
                ' Single quotes in the currency code are doubled so the value stays inside its
                ' string literal.
                mFromToAcno = mFromToAcno & " and a.CurrencyCode = '" & Replace(pCurr, "'", "''") & "'"
            End If

            ' The branch filter is left out when mbranchcode is HOBRANCHCODE or 9991, so those
            ' codes see accounts from all branches.
            If mbranchcode <> HOBRANCHCODE And mbranchcode <> 9991 Then
                mFromToAcno = mFromToAcno & " and a.Branchcode = " & mbranchcode
            End If

            If objRep.GetReport(13522, RptFileTypeEnum.RPT, True) = True Then

                If mworkingdate = mgetDate Then

                    ' l1 sums active limits in force on mgetDate, and l2 takes the earliest
                    ' SanctionDate and RenewalDate of any active limit regardless of date. Both
                    ' are left joins, so accounts without limits still appear, with limit and
                    ' drawing power shown as 0. Account types are matched on code and currency
                    ' here, not on base type.
                    strsql = " select at.basetype,at.accountname,at.code,at.AlphaCode, a.acno,a.name," & GetIsNullForSQL() & "(l1.LimitAmount,0) LimitAmount," & GetIsNullForSQL() & "(l1.drawingPower,0) drawingPower,l2.SanctionDate,l2.RenewalDate," & _
                                " b.ClearBalance as Balance " & _
                                " from Accounts a left outer join  (select acno,sum(amount) LimitAmount,sum(drawingpower) drawingPower" & _
                                " from limitaccount where " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(TodAtInt,0)<>1 and RenewalDate >= '" & GetDateStringForSQL(mgetDate, False) & "'" & _
                                " and effectivedate <= '" & GetDateStringForSQL(mgetDate, False) & "' group by acno) l1 on a.acno=l1.acno" & _
                                " left outer join  (select acno,min(SanctionDate) SanctionDate,min(RenewalDate) RenewalDate from limitaccount where " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(TodAtInt,0)<>1 group by acno) l2 on a.acno=l2.acno  " & _
                                " ,accountmaster b,accounttype At " & _
                                " where   a.Acno=b.Acno AND A.Actype = At.Code and a.currencycode=at.currencycode  and " & GetIsNullForSQL() & "(a.Status,0)<>9  and a.basetype in (" & pBaseType & ") " & mFromToAcno & " "
                    'If the balance is to be shown as on today - 
                    'maybe this is the only case as known till now.

                    If mSkipZerobal = True Then
                        strsql = strsql & " and b.clearbalance <> 0 "
                    End If

                    strsql = strsql & " order by at.basetype,at.code,a.acno "
                Else

                    ' In the historical query LimitAmount and drawingPower have no null default,
                    ' so accounts without a current limit show null rather than 0. accountmaster
                    ' is not joined, because the balance comes from Balances.
                    strsql = " select at.basetype,at.accountname,at.code,at.AlphaCode, a.acno,a.name,l1.LimitAmount,l1.drawingPower,l2.SanctionDate,l2.RenewalDate, "
                    If (DBType = EnumClass.DataBaseTypeEnum.Oracle) Then
                        strsql = strsql & "nvl((select Closingbalance from (select Closingbalance  from Balances where Acno= a.acno and trndate <= '" & GetDateStringForSQL(mgetDate, False) & "'  order by trndate desc) where rownum<2),0) as Balance "
                    Else
                        strsql = strsql & "isnull((select top 1 Closingbalance  from Balances where Acno= a.acno and trndate <= '" & GetDateStringForSQL(mgetDate, False) & "'  order by trndate desc),0) as Balance "
                    End If

                    strsql = strsql & " from Accounts a left outer join  (select acno,sum(amount) LimitAmount,sum(drawingpower) drawingPower" & _
                            " from limitaccount where " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(TodAtInt,0)<>1 and RenewalDate >= '" & GetDateStringForSQL(mgetDate, False) & "'" & _
                            " and effectivedate <= '" & GetDateStringForSQL(mgetDate, False) & "' group by acno) l1 on a.acno=l1.acno" & _
                            " left outer join  (select acno,min(SanctionDate) SanctionDate,min(RenewalDate) RenewalDate from limitaccount where " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(TodAtInt,0)<>1 group by acno) l2 on a.acno=l2.acno " & _
                            " ,accounttype At " & _
                            " where  A.Actype = At.Code and a.currencycode=at.currencycode  and " & GetIsNullForSQL() & "(a.Status,0)<>9  and a.basetype in (" & pBaseType & ") " & mFromToAcno & " "

                    ' As in the other report, the balance subquery is repeated because its alias
                    ' cannot be used in WHERE. Accounts with no Balances row count as zero and are
                    ' dropped.
                    If mSkipZerobal = True Then
                        If (DBType = EnumClass.DataBaseTypeEnum.Oracle) Then
                            strsql = strsql & " and nvl((select Closingbalance from (select Closingbalance  from Balances where Acno= a.acno and trndate <= '" & GetDateStringForSQL(mgetDate, False) & "'  order by trndate desc) where rownum<2),0) <> 0"
                        Else
                            strsql = strsql & " and isnull((select top 1 Closingbalance  from Balances where Acno= a.acno and trndate <= '" & GetDateStringForSQL(mgetDate, False) & "'  order by trndate desc),0) <> 0"
                        End If
                    End If

                    strsql = strsql & " order by at.basetype,at.code,a.acno "

                End If


                ' Runs only when layout 13522 loaded; otherwise the empty dt makes the function
                ' return Nothing.
                dt = Me.OpenDataTable(strsql, "", True)
            End If

            Me.AddToLog("GetAdvanceLoanBalanceReport", strsql)

            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' This layout names its header objects RepTitle, txtBnkName and txtUseID, unlike the
            ' Text14/text13/text16 objects used by the other layouts.
            CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), TextObject).Text = StrTitle
            CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader
            CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid
            objRep.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True
            Return objRep.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAdvanceLoanBalanceReport", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' Lists deposits with their receipt number, customer, amount and member number, for accounts
    ''' in the pFAcno to pTAcno range. The range bounds are written as quoted literals in the query.
    ''' Rows whose deposit status is 9 or null are excluded, since a null fails the &lt;&gt;
    ''' comparison.
    ''' </summary>
    Public Function GetNomineeMemberList(ByRef blnData As Boolean, ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal mAuthoStatus As Short, ByVal iShowAllCustomer As Short, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal RepTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strsql As String
        Dim dt As New DataTable
        Dim objRep As New clsCallReport
        Dim mAuthoFilter As String

        Try
            mAuthoFilter = String.Empty

            If objRep.GetReport(10312, RptFileTypeEnum.Grid, True) = True Then

                mAuthoFilter = IIf(mAuthoStatus = 2, " ", " and t.Authorised = " & mAuthoStatus)
                strsql = " select   a.acno, t.alphacode,t.code,d.depositnumber,d.receiptnumber,a.customernumber, a.name,d.depositamount,c.memberno from depositmaster d,customer c,accounts a, " & _
                            "  accounttype t where d.acno = a.acno and a.customernumber = c.code   and t.code =a.actype and t.currencycode = a.currencycode " & _
                            " and d.acno between '" & pFAcno & "' and '" & pTAcno & "' and d.status <> 9 "

                ' iShowAllCustomer 0 keeps only customers with a non-empty member number and
                ' membertype 2; a null memberno counts as empty. Any other value lists all
                ' matching deposits.
                If iShowAllCustomer = 0 Then
                    strsql = strsql & " And " & GetIsNullForSQL() & "(memberno,'') <> '' and membertype = 2  "
                End If


                dt = Me.OpenDataTable(strsql, "", True)
            End If

            Me.AddToLog("GetNomineeMemberList", strsql)

            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = RepTitle
            CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            objRep.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True
            Return objRep.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNomineeMemberList", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Totals the amounts of authorised VoucherType 32 transactions with status 0, dated from
    ''' FromDate to ToDate inclusive, for each resolution number and date in limitaccount. It reads
    ''' both Dailytransactions and MonthlyTransactions. UNION ALL keeps rows that appear in both
    ''' tables. Because the totals are joined to limitaccount, a transaction is added to each
    ''' resolution row linked to its account.
    ''' </summary>
    Public Function GetResolutionWiseInstallment(ByRef blnData As Boolean, ByVal FromActype As Integer, ByVal ToAcType As Integer, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strsql As New System.Text.StringBuilder
        Dim headersql As New System.Text.StringBuilder
        Dim dt As New DataTable
        Dim objRep As New clsCallReport
        Try
            If objRep.GetReport(10323, RptFileTypeEnum.Grid, True) = True Then
                strsql.Append(" Select b.Resolutionno,b.resolutiondate,sum(tab.Amount) as Amount ")
                strsql.Append(" from( ")
                strsql.Append(" select acno,Amount From Dailytransactions where TrnDate >= '" & GetDateStringForSQL(FromDate, False) & "' ")
                strsql.Append(" and TrnDate <= '" & GetDateStringForSQL(ToDate, False) & "' ")
                strsql.Append(" and VoucherType = 32 and status =0 and authorised = 1 ")
                strsql.Append(" Union all ")
                strsql.Append(" Select acno,Amount From MonthlyTransactions ")
                strsql.Append(" where TrnDate >= '" & GetDateStringForSQL(FromDate, False) & "' ")
                strsql.Append(" and TrnDate <= '" & GetDateStringForSQL(ToDate, False) & "' ")
                strsql.Append(" and VoucherType = 32 and status =0 and authorised = 1 ) ")
                strsql.Append(" tab , limitaccount b ,Accounts c ")
                ' Account type limits are inclusive. The branch filter always applies here, with
                ' no head-office exception.
                strsql.Append(" where tab.acno = b.acno  and c.AcType between " & FromActype & " and " & (ToAcType) & " and c.BranchCode = " & mbranchcode & " and tab.acno = c.AcNo ")
                strsql.Append(" group by b.Resolutionno,b.resolutiondate ")

            End If
            dt = Me.OpenDataTable(strsql.ToString, "", True)

            Me.AddToLog("GetResolutionWiseInstallment", strsql.ToString)

            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            CType(objRep.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader
            CType(objRep.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid
            ' The layout's header objects are reached through the first area by index rather than
            ' by name. The title shows the date range in dd/MM/yyyy form.
            CType(objRep.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("RepTitle"), TextObject).Text = "ResolutionWise Installment Register For TrnDate between " & FromDate.ToString("dd/MM/yyyy") & " and " & ToDate.ToString("dd/MM/yyyy")

            objRep.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True
            Return objRep.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetResolutionWiseInstallment", g_modName, True)
        Finally
            ' The finally block clears the builder reference on both the success and the failure
            ' path.
            strsql = Nothing
        End Try
    End Function
#End Region

End Class
