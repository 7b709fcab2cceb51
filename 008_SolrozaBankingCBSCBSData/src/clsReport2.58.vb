' Builds Crystal Reports documents for the loan and limit accounts of one branch.
' GetTermWiseLoanSummary counts accounts and sums balances per account type in three term buckets:
' 0–12 months, 13–60 months, and 61 months or more. GetOutStandingRegister lists each limit
' account with its balance as of a chosen date, its interest due and its rate. Both methods follow
' the same steps: build the SQL text, picking Oracle or other syntax from DBType, load it through
' OpenDataTable, log it, load a numbered report template through clsCallReport, set the
' page-header text objects and bind the table. A missing result is signalled to the caller by
' returning Nothing with the ByRef blnData set to False.
Imports System.Data.OracleClient
Imports System.Globalization
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Controller.VBFunctions
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Picks its query by BaseType. With 4, the term is the number of months from LimitAccount
    ''' SanctionDate to RenewalDate. With 5, the term is the number of installments times the months
    ''' each installment covers. Both queries produce the same ten columns, so template 10295 can
    ''' bind either of them. The outer query sums the per-bucket rows, so each account type appears
    ''' once in the result.
    ''' </summary>
    Public Function GetTermWiseLoanSummary(ByRef blnData As Boolean, _
                                           ByVal StAcNo As Double, _
                                           ByVal EndAcNo As Double, _
                                           ByVal BaseType As Integer, _
                                           ByVal BranchID As Double, _
                                           ByVal mRepTitle As String, _
                                           ByVal userid As String, _
                                           ByVal terminalid As Integer) As ReportDocument
        Dim da As New DataTable
        ' Report holds the loaded template in m_Report once GetReport succeeds; that object is
        ' what gets returned.
        Dim Report As New clsCallReport
        Dim StrSql As String
        Dim MProcName As String = String.Empty
        Dim strUserTerminal As String
        Try
            ' Three UNION ALL parts each fill one bucket's count and amount and put 0 in every
            ' other bucket column; summing by AcType then merges them. The overdue columns are a
            ' constant 0 here, since this path has no overdue source. On Oracle, months_between is
            ' truncated, while datediff counts month boundaries crossed, so the same term can fall
            ' in different buckets: 12.03 months truncates to 12 (short) on Oracle but may cross
            ' 13 boundaries (medium) elsewhere. A null RenewalDate makes every range test unknown,
            ' so that account is left out. A term below 0 matches no bucket.
            If BaseType = 4 Then
                StrSql = " SElect tab.AcType," & _
                            "sum(tab.ShortNumber) as ShortNumber, " & _
                            " sum(tab.ShortAmount) as ShortAmount," & _
                            "sum(tab.MediumNumber) as MediumNumber, " & _
                            " sum(tab.MediumAmount) as MediumAmount," & _
                            "sum(tab.LongNumber) as LongNumber, " & _
                            " sum(tab.LongAmount) as LongAmount " & _
                            ",0 as ShortOverDue  " & _
                            " ,0 as MidimumOverDue " & _
                            " ,0 as LongOverDue " & _
                            " from(  " & _
                            "SElect  a.alphaCode as AcType,Count(b.AcNo) as ShortNumber, " & _
                            " sum(" & GetIsNullForSQL() & "(am.ClearBalance,0)) as ShortAmount , 0 as MediumNumber , 0  " & _
                            " as MediumAmount , 0 as LongNumber , 0  " & _
                            " as LongAmount " & _
                            " from accounttype a,LimitAccount b,Accounts c , AccountMaster am " & _
                            " where c.acno  = am.acno and  " & _
                            "c.Acno = b.AcNo and " & GetIsNullForSQL() & "(c.Status,0) <> 9 " & _
                            " and " & GetIsNullForSQL() & "(c.Authorised,0) = 0 and " & GetIsNullForSQL() & "(b.Status,0) <> 9  " & _
                            " and " & " " & GetIsNullForSQL() & "(b.Authorised,0) = 1  " & _
                            " and " & " c.Actype = a.Code " & _
                            " and " & IIf(DBType = DataBaseTypeEnum.ORACLE, "trunc(months_between(b.RenewalDate, b.SanctionDate)) ", " datediff(mm,b.SanctionDate,b.RenewalDate)") & " >= 0 and " _
                             & IIf(DBType = DataBaseTypeEnum.ORACLE, "trunc(months_between(b.RenewalDate, b.SanctionDate)) ", " datediff(mm,b.SanctionDate,b.RenewalDate)") & "<=12 and " & _
                             "c.Acno >= " & StAcNo & " and " & _
                             "c.Acno <= " & EndAcNo & " and " & _
                             "c.BranchCode = " & BranchID & "  " & _
                             " group by a.alphaCode  " & _
                             " Union all " & _
                             " SElect " & _
                             " a.alphaCode as AcType,0 as ShortNumber, " & _
                             " 0 as ShortAmount , Count(b.AcNo) as MediumNumber , sum(" & GetIsNullForSQL() & "(am.ClearBalance,0))  " & _
                             " as MediumAmount , 0 as LongNumber , 0  " & _
                             " as LongAmount " & _
                             " from accounttype a,LimitAccount b,Accounts c , AccountMaster am " & _
                             " where c.acno  = am.acno and " & _
                             "c.Acno = b.AcNo and " & GetIsNullForSQL() & "(c.Status,0) <> 9 " & _
                             " and " & GetIsNullForSQL() & "(c.Authorised,0) = 0 and " & GetIsNullForSQL() & "(b.Status,0) <> 9  " & _
                             " and " & " " & GetIsNullForSQL() & "(b.Authorised,0) = 1  " & _
                             " and " & " c.Actype = a.Code " & _
                            " and " & IIf(DBType = DataBaseTypeEnum.ORACLE, "trunc(months_between(b.RenewalDate, b.SanctionDate)) ", " datediff(mm,b.SanctionDate,b.RenewalDate)") & " >= 13 and " _
                             & IIf(DBType = DataBaseTypeEnum.ORACLE, "trunc(months_between(b.RenewalDate, b.SanctionDate)) ", " datediff(mm,b.SanctionDate,b.RenewalDate)") & "<=60 and c.Acno >= " & StAcNo & " and " & _
                             "c.Acno <= " & EndAcNo & " and " & _
                             "c.BranchCode = " & BranchID & "   " & _
                             " group by a.alphaCode " & _
                             " Union all " & _
                             " SElect " & _
                             " a.alphaCode as AcType,0 as ShortNumber, " & _
                             " 0 as ShortAmount , 0 as MediumNumber , 0  " & _
                             " as MediumAmount , Count(b.AcNo) as LongNumber ,sum( " & GetIsNullForSQL() & "(am.ClearBalance,0))  " & _
                             " as LongAmount " & _
                             " from accounttype a,LimitAccount b,Accounts c , AccountMaster am  " & _
                             " where c.acno  = am.acno and " & _
                             "c.Acno = b.AcNo and " & GetIsNullForSQL() & "(c.Status,0) <> 9 " & _
                             " and " & GetIsNullForSQL() & "(c.Authorised,0) = 0  " & _
                             " and " & GetIsNullForSQL() & "(b.Status,0) <> 9  " & _
                             " and " & " " & GetIsNullForSQL() & "(b.Authorised,0) = 1  " & _
                             " and " & " c.Actype = a.Code " & _
                            " and " & IIf(DBType = DataBaseTypeEnum.ORACLE, "trunc(months_between(b.RenewalDate, b.SanctionDate)) ", " datediff(mm,b.SanctionDate,b.RenewalDate)") & " >= 61 and " _
                             & "c.Acno >= " & StAcNo & " and " & _
                             "c.Acno <= " & EndAcNo & " and " & _
                             "c.BranchCode = " & BranchID & "  " & _
                             " group by a.alphaCode  " & _
                             " ) tab group by tab.AcType "

            ElseIf BaseType = 5 Then
                ' Term in months is NumberOfInst times a multiplier taken from InstFrequency in
                ' days: 30→1, 60→2, 90→3, 180→6, 360→12, anything else→0. For example, 24
                ' installments at 30 days gives 24, which is medium; 8 at 90 also gives 24. 10
                ' installments at 7 days gives 0, which lands in the short bucket, as does a null
                ' NumberOfInst. Overdue5 is summed into the overdue column of the matching bucket.
                ' Unlike the BaseType 4 query, loandetails rows are not filtered on their own
                ' status or authorisation.
                StrSql = " SElect tab.AcType," & _
                                 "sum(tab.ShortNumber) as ShortNumber, " & _
                                 " sum(tab.ShortAmount) as ShortAmount," & _
                                 "sum(tab.MediumNumber) as MediumNumber, " & _
                                 " sum(tab.MediumAmount) as MediumAmount," & _
                                 "sum(tab.LongNumber) as LongNumber, " & _
                                 " sum(tab.LongAmount) as LongAmount " & _
                                 ",sum(tab.ShortOverDue) as ShortOverDue  " & _
                                 " ,sum(tab.MidimumOverDue) as MidimumOverDue " & _
                                 " ,sum(tab.LongOverDue) as LongOverDue " & _
                                 "from( " & _
                                 "Select a.alphaCode as AcType," & _
                                 "  COUNT(b.acNo) as ShortNumber," & _
                                 "sum(" & GetIsNullForSQL() & "(am.ClearBalance,0)) as ShortAmount " & _
                                 " , 0 as MediumNumber , 0 as MediumAmount , 0 as LongNumber, 0 as  " & _
                                 " LongAmount ,sum(" & GetIsNullForSQL() & "(b.Overdue5,0)) as ShortOverDue,0 as MidimumOverDue" & _
                                 " , 0 as LongOverDue " & _
                                 " from  accounttype a,loandetails b,Accounts c , AccountMaster am " & _
                                 " where c.acno  = am.acno and (c.Acno = b.AcNo And " & GetIsNullForSQL() & "(c.Status, 0) <> 9)  and " & GetIsNullForSQL() & "(c.Authorised,0) = 0  " & _
                                 " and  c.Actype = a.Code and  " & GetIsNullForSQL() & "(b.NumberOfInst,0) * (case  " & _
                                 " " & GetIsNullForSQL() & "(b.InstFrequency,0) when  30 then 1 when 60 then 2 when 90 then 3 when 180 then 6 when 360 then 12 " & _
                                 " else 0 end  ) >= 0 and  " & GetIsNullForSQL() & "(b.NumberOfInst,0) * (case  " & _
                                 " " & GetIsNullForSQL() & "(b.InstFrequency,0) when  30 then 1 when 60 then 2 when 90 then 3 when 180 then 6 when 360 then 12 " & _
                                 " else 0 end  ) <= 12 and c.Acno >= " & StAcNo & "  and c.Acno <= " & EndAcNo & " and c.BranchCode = " & BranchID & " " & _
                                 " group by a.alphaCode  " & _
                                 " Union all " & _
                                 " Select a.alphaCode as AcType, " & _
                                 " 0 as ShortNumber,0 as ShortAmount " & _
                                 " , COUNT(b.acNo) as MediumNumber ,sum(" & GetIsNullForSQL() & "(am.ClearBalance,0))" & _
                                 " as MediumAmount , 0 as LongNumber, 0 as  " & _
                                 " LongAmount,  0 as ShortOverDue ,sum(" & GetIsNullForSQL() & "(b.Overdue5,0)) as MidimumOverDue" & _
                                 " , 0 as LongOverDue " & _
                                 " from   accounttype a,loandetails b,Accounts c  , AccountMaster am " & _
                                 " where c.acno  = am.acno and c.Acno = b.AcNo and " & GetIsNullForSQL() & "(c.Status,0) <> 9  and " & GetIsNullForSQL() & "(c.Authorised,0) = 0  " & _
                                 " and  c.Actype = a.Code and  " & GetIsNullForSQL() & "(b.NumberOfInst,0) * (case  " & _
                                 " " & GetIsNullForSQL() & "(b.InstFrequency,0) when  30 then 1 when 60 then 2 when 90 then 3 when 180 then 6 when 360 then 12 " & _
                                 " else 0 end  ) >= 13 and  " & GetIsNullForSQL() & "(b.NumberOfInst,0) * (case  " & _
                                 " " & GetIsNullForSQL() & "(b.InstFrequency,0) when  30 then 1 when 60 then 2 when 90 then 3 when 180 then 6 when 360 then 12 " & _
                                 " else 0 end  ) <= 60 and c.Acno >= " & StAcNo & " " & _
                                 " and c.Acno <= " & EndAcNo & " and c.BranchCode = " & BranchID & " " & _
                                 " group by a.alphaCode " & _
                                 " Union all " & _
                                 " Select a.alphaCode as AcType, " & _
                                 " 0 as ShortNumber,0 as ShortAmount " & _
                                 " , 0 as MediumNumber , 0 as MediumAmount , COUNT(b.acNo) as LongNumber, sum(" & GetIsNullForSQL() & "(am.ClearBalance,0)) as  " & _
                                 " LongAmount, 0 as ShortOverDue , 0 as MidimumOverDue ,sum(" & GetIsNullForSQL() & "(b.Overdue5,0)) as LongOverDue " & _
                                 " from   accounttype a,loandetails b,Accounts c , AccountMaster am " & _
                                 " where c.acno  = am.acno and c.Acno = b.AcNo and " & GetIsNullForSQL() & "(c.Status,0) <> 9  and " & GetIsNullForSQL() & "(c.Authorised,0) = 0  " & _
                                 " and  c.Actype = a.Code and  " & GetIsNullForSQL() & "(b.NumberOfInst,0) * (case  " & _
                                 " " & GetIsNullForSQL() & "(b.InstFrequency,0) when  30 then 1 when 60 then 2 when 90 then 3 when 180 then 6 when 360 then 12 " & _
                                 " else 0 end  ) >= 61  and" & _
                                 " c.Acno >= " & StAcNo & " " & _
                                 " and c.Acno <= " & EndAcNo & " and c.BranchCode = " & BranchID & " " & _
                                 " group by a.alphaCode " & _
                                 " ) tab group by tab.AcType "
            End If

            ' Runs the assembled SQL; the SQL is logged only after this call returns.
            da = OpenDataTable(StrSql, "", True)
            AddToLog("GetTermWiseLoanSummary", StrSql)
            ' An empty result returns Nothing with blnData False, so the caller can tell "no data"
            ' apart from a built report.
            If da.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' Loads template 10295. If loading fails, control skips to the final Return Nothing
            ' and blnData is not assigned.
            If Report.GetReport(10295, RptFileTypeEnum.CryRpt, True) Then
                ' Header text objects are looked up by name in the first section of
                ' PageHeaderArea1, so these names must match objects in the template.
                CType(Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).
                       ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader
                CType(Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).
                     ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid
                CType(Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).
                 ReportObjects("txtRepTitle"), TextObject).Text = mRepTitle
                ' Binds the query table to the template's first table; the column aliases above
                ' must match that table's field names.
                Report.m_Report.Database.Tables(0).SetDataSource(CType(da, DataTable))
                blnData = True
                Return Report.m_Report
            End If
        Catch ex As Exception
            ' Any failure, including in the header lookups, is wrapped and rethrown rather than
            ' returned as Nothing.
            Throw LANVOVEXError(ex, "GetSocietyWiseOverDueReport", g_modName, True)
        End Try
        ' Reached only when GetReport returns False.
        Return Nothing
    End Function

    ''' <summary>
    ''' Lists branch limit accounts (basetype 4) for either a customer-number range or an
    ''' account-number range, optionally narrowed to a list of account types. Each row carries the
    ''' balance as of mDtpFor, the outstanding interest and the latest rate. After loading, only
    ''' rows whose balance is below zero are kept and bound to template 10306.
    ''' </summary>
    Public Function GetOutStandingRegister(ByRef blnData As Boolean, _
                                       ByVal pFAcType As Integer, _
                                       ByVal pTAcType As Integer, _
                                       ByVal pFAcno As Double, _
                                       ByVal pTAcno As Double, _
                                       ByVal mvarStDate As Date, _
                                       ByVal mvarEnDate As Date, _
                                       ByVal mProgid As Integer, _
                                       ByVal mworkingdate As Date, _
                                       ByVal mbranchcode As Short, _
                                       ByVal userid As String, _
                                       ByVal terminalid As Integer, _
                                       ByVal FromCustId As Double, _
                                       ByVal ToCustId As Double, _
                                       ByVal BankNature As Double, _
                                       Optional ByVal RepSubTitle As String = "", _
                                       Optional ByVal mEmployeeWise As Boolean = False, _
                                       Optional ByVal mDtpFor As Date = #12:00:00 AM#, _
                                       Optional ByVal strSelection As String = "") As ReportDocument
        Dim dt As New DataTable
        Dim da As DataTable
        Dim Report As New clsCallReport
        Dim RepDte As Date
        Dim StrSql As String
        Dim gStrWHeader As String
        Dim MProcName As String = String.Empty
        Dim strUserTerminal As String
        Dim gintWHeaderIsSocName As Integer
        Dim gintWHeaderIsUserIDPrt As Integer
        Dim mdbParam As New dBankParameters
        Dim repid As Integer
        Dim strTransID As String = String.Empty
        Dim tmpSql As String = String.Empty
        Dim sql As String = String.Empty
        Dim strCondition As String = ""
        Try
            ' The template is loaded before any query; if it cannot be loaded, da stays unassigned
            ' and the check below returns Nothing.
            repid = 10306
            If Report.GetReport(repid, RptFileTypeEnum.CryRpt, True) Then
                Dim strWithSubQuery As String
                ' The customer range is used only when both bounds are non-zero. For example,
                ' FromCustId=100 with ToCustId=0 falls back to the account range pFAcno..pTAcno.
                If FromCustId <> 0 And ToCustId <> 0 Then
                    strCondition = " and a.customernumber >= " & FromCustId & " and a.customernumber <= " & ToCustId & " and a.basetype   = 4 "
                Else
                    strCondition = " and a.acno >= " & pFAcno & " and a.acno <= " & pTAcno & " and a.basetype   = 4   "
                End If

                ' Each comma-separated item is trimmed and stripped of surrounding single quotes.
                ' Non-numeric items are dropped, and the rest are re-rendered with invariant
                ' culture before being spliced into the IN list. For example, "'3', 5,abc" becomes
                ' "3,5".
                If strSelection.Trim.Length > 0 Then
                    Dim strSafeSelection As String = String.Join(",", strSelection.Split(","c) _
                        .Select(Function(s) s.Trim().Trim("'"c).Trim()) _
                        .Where(Function(s) IsNumeric(s)) _
                        .Select(Function(s) CDbl(s).ToString(CultureInfo.InvariantCulture)))
                    strCondition &= " and a.actype in (" & strSafeSelection & ")  "
                End If
                ' Both branches define IntRateMst over rate type 2 and pick one rate1 per account.
                ' Oracle orders inside the WITH clause by auto descending and takes rownum < 2.
                ' The other branch uses top 1 ordered by auto descending in the outer subquery.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    strWithSubQuery = " With IntRateMst as (select rate1,acno from intratemaster where ratetype=2 order by auto desc) "
                    ' The clearbalance column is the OpeningBalance of the earliest Balances row
                    ' dated on or after mDtpFor for the account and branch. If there is no such
                    ' row, it falls back to the current AccountMaster ClearBalance.
                    ' OutstandingIntrest sums Amount minus AmountRec from InterestMaster. Accounts
                    ' with status 9 are still included when their closing date is after mDtpFor.
                    ' Only this Oracle query joins Customer again on ChmName and SecName to add
                    ' PresidentNM and VicePresidentNM.
                    StrSql = strWithSubQuery & " Select " & BankNature & "  as BankNature, a.Acno as AccountNo, a.Name as AccountName, " & _
                                    " c.Amount as LimitAmount, c.DrawingPower, b.ClearBalance as ClearBalanceMaster " & _
                                    " ,c.SanctionDate as IssueDate,c.RenewalDate as ExpireDate ," & _
                                    GetIsNullForSQL() & "((Select  bl.OpeningBalance  " & _
                                  " From Balances bl  " & _
                                  " where bl.BranchCode =    " & mbranchcode & " And bl.Acno = a.acno  " & _
                                  " and bl.trndate = (Select Min(Trndate) From Balances b2 where b2.acno = bl.acno and b2.BranchCode = bl.BranchCode and trndate>=    '" & GetDateStringForSQL(mDtpFor, False) & "')  " & _
                                                                          "  ),b.clearbalance)  as clearbalance " & _
                                                                          ",(SElect sum(" & GetIsNullForSQL() & "(d.Amount,0) - " & GetIsNullForSQL() & "(d.AmountRec,0)) from InterestMaster d where " & _
                                        " a.Acno = d.Acno) as OutstandingIntrest ,e.ChmName,e.SecName," & _
                                        "PN.Name PresidentNM,VPN.Name VicePresidentNM,(select rate1 from IntRateMst where acno = a.acno and rownum < 2) rate1" & _
                                        "  ,AC.AlphaCode  " & _
                                        "from  Accounts a inner join accounttype ac on a.actype = ac.code and a.currencycode = ac.currencycode and a.basetype = ac.basetype " & _
                                        ",AccountMaster b ,LimitAccount c  ,Customer e left outer join customer PN on e.chmname = to_char(PN.code) " & _
                                        "left outer join customer VPN on e.secname = to_char(VPN.code)  " & _
                                        " where(a.Acno = b.AcNo And b.AcNo = c.AcNo)  " & _
                                                            "and (" & GetIsNullForSQL() & "(a.status,0) <> 9 or (a.status=9 and a.closingdate>'" & GetDateStringForSQL(mDtpFor, False) & "')) and " & GetIsNullForSQL() & "(c.Status,0) <> 9 and a.BranchCode = " & mbranchcode & " and " & _
                                        " a.CustomerNumber = e.Code and " & GetIsNullForSQL() & "(e.status,0) <> 9 "
                    ' strCondition starts with " and", so it is appended straight after the last
                    ' WHERE predicate and before the ORDER BY.
                    StrSql &= strCondition
                    StrSql &= " Order By a.Acno"
                Else
                    ' In this branch the earliest balance row on or after mDtpFor is taken with
                    ' top 1 ordered by TrnDate. This query returns no president or vice-president
                    ' name columns.
                    strWithSubQuery = " with IntRateMst as (select rate1,acno,auto from intratemaster where ratetype=2) "
                    StrSql = strWithSubQuery & " Select " & BankNature & "  as BankNature, a.Acno as AccountNo, a.Name as AccountName, " & _
                                    " c.Amount as LimitAmount, c.DrawingPower, b.ClearBalance as ClearBalanceMaster " & _
                                    " ,c.SanctionDate as IssueDate,c.RenewalDate as ExpireDate ," & _
                                    GetIsNullForSQL() & "((Select Top 1 bl.OpeningBalance  " & _
                                  " From Balances bl  " & _
                                  " where bl.BranchCode =    " & mbranchcode & " And bl.Acno = a.acno  " & _
                                  " and bl.trndate >=    '" & GetDateStringForSQL(mDtpFor, False) & "'   " & _
                                                                          " Order By TrnDate),b.clearbalance)  as clearbalance " & _
                                                                          ",(SElect sum(" & GetIsNullForSQL() & "(d.Amount,0) - " & GetIsNullForSQL() & "(d.AmountRec,0)) from InterestMaster d where " & _
                                        " a.Acno = d.Acno) as OutstandingIntrest ,e.ChmName,e.SecName,(select top 1 rate1 from IntRateMst where acno=a.acno order by auto desc) rate1" & _
                                        "  ,AC.AlphaCode  " & _
                                        "from  Accounts a inner join accounttype ac on a.actype = ac.code " & _
                                        "and a.currencycode = ac.currencycode and a.basetype = ac.basetype " & _
                                         ",AccountMaster b ,LimitAccount c  ,Customer e" & _
                                        " where(a.Acno = b.AcNo And b.AcNo = c.AcNo)  and " & _
                                                            "(" & GetIsNullForSQL() & "(a.status,0) <> 9 or (a.status=9 and a.closingdate>'" & GetDateStringForSQL(mDtpFor, False) & "')) and " & _
                                                            GetIsNullForSQL() & "(c.Status,0) <> 9 and a.BranchCode = " & mbranchcode & " and " & _
                                        " a.CustomerNumber = e.Code and " & GetIsNullForSQL() & "(e.status,0) <> 9 "
                    StrSql &= strCondition
                    StrSql &= " Order By a.Acno"
                End If

                da = OpenDataTable(StrSql, "", True)
                AddToLog("GetOutStandingRegister", StrSql)
            End If
            ' da is Nothing when GetReport failed; in that case, or when no rows came back, the
            ' result is Nothing with blnData False.
            If da Is Nothing OrElse da.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' The negative-balance test is applied in memory rather than in SQL. For example, rows
            ' with balances -5000, 0, 200 and null keep only the -5000 row. If every row is
            ' filtered out, the report is still bound and returned with blnData True.
            Dim dv As DataView = da.DefaultView
            dv.RowFilter = "Clearbalance is not null and Clearbalance < 0 "
            dt = dv.ToTable()
            ' The header assignments have their own Try with an empty Catch, so a missing or
            ' renamed text object leaves that header unset without stopping the data binding.
            Try
                CType(Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
                ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader

                CType(Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
                                    ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid


                ' The title date is formatted dd/MMM/yyyy with usCulture as the format provider,
                ' so the month abbreviation does not depend on the machine's culture.
                CType(Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0). _
                     ReportObjects("RepTitle"), TextObject).Text = "ADVANCE OUTSTANDING REGISTER ON " + mDtpFor.ToString("dd/MMM/yyyy", usCulture)
            Catch ex As Exception

            End Try
            ' The filtered copy dt is bound, not the full query result da.
            Report.m_Report.Database.Tables(0).SetDataSource(CType(dt, DataTable))

            blnData = True
            Return Report.m_Report
        Catch ex As Exception
            ' Failures are wrapped with this method's name and module name and rethrown.
            Throw LANVOVEXError(ex, "GetOutStandingRegister", g_modName, True)
        Finally
            ' The Finally block runs after the successful Return as well as on error, clearing and
            ' disposing dt once SetDataSource has been called with it.
            If dt IsNot Nothing Then
                dt.Rows.Clear()
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function

End Class
