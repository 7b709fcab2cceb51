' Builds and fills a statistics balance report: it selects the accounts in an account-number
' range, groups them by a chosen statistic column, and hands the rows to a Crystal Reports
' document. For ordinary accounts (mFDAcTYpe = 0) it first copies the matching accounts, their
' summed limits and their balance rows into per-terminal work tables, then runs one report query
' against them. For deposit accounts it queries DepositMaster directly with zero balances and
' limits. The to-date (mTAcOpenDate) doubles as the as-of date for balances and closures. Work
' tables are dropped or the connection closed in Finally, even when the query fails.
Imports Microsoft.VisualBasic.ControlChars
Imports VB = Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.DBAccess
Imports Solroza.Banking.CBS.Utilities
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns the filled report, or Nothing with blnData False when no rows match or the report
    ''' file cannot be loaded. StrSelCode goes straight into the SQL: for statistic 58 it must carry
    ''' its own comparison, such as "= 5", and for every other code it is a comma list placed inside
    ''' IN ( ).
    ''' </summary>
    Public Function GetStatisticData(ByRef blnData As Boolean, ByVal chkSumm As Boolean, _
            ByVal pFAcNo As Double, ByVal pTAcNo As Double, _
            ByVal SelStatisticCode As Short, _
            ByVal mFAcOpenDate As Date, ByVal mTAcOpenDate As Date, _
            ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
            ByVal userid As String, ByVal terminalid As Integer, _
            ByVal StrTitle As String, ByVal morder As Short, _
            ByVal StrSelCode As String, ByVal BalCon As Short, _
            ByVal StrSubTitle As String, _
            ByVal mFDAcTYpe As Short, Optional ByVal mdetail As Short = 0, _
                Optional ByVal bytCusttype As Byte = 0, Optional pIncludeCloseAc As Byte = 0) As ReportDocument
        Dim strSQL As String
        Dim strTempAccTableName As String 'tmp table for Accounts
        Dim strTempBalTableName As String 'tmp table for Balances
        Dim strTempLimitTableName As String 'tmp table tot fecth limiit info
        Dim strAcFilter, strAcOpenFilter As String
        Dim strOpenDateFilter As String = String.Empty
        Dim objRpt As New clsCallReport
        Dim DTReport As New DataTable
        Dim bytSumm As Short
        Dim strLangId As String
        Dim strFldName As String
        Dim strLimitJoin As String
        Dim strCustN As String
        Dim dsAccounts As dStatistics
        Dim strStatTable As String
        Dim strStatField As String
        Dim strStatCode As String
        strAcFilter = String.Empty
        strAcOpenFilter = String.Empty
        strLangId = String.Empty
        strFldName = String.Empty
        strLimitJoin = String.Empty
        strStatTable = String.Empty
        strStatField = ""
        strStatCode = ""
        ' Holds the database's null-replacement function name, which is later written before
        ' "(column,0)" so one query text works for both dialects.
        Dim isNull As String = GetIsNullForSQL()

        Try
            dsAccounts = New dStatistics

            ' The opening-date range applies only when the from-date differs from the working
            ' date, so leaving the from-date at the working date reports accounts of any opening
            ' date.
            If mFAcOpenDate <> mworkingdate Then
                strOpenDateFilter = " and A.OpeningDate between '" & GetDateStringForSQL(mFAcOpenDate, False) & _
                    "'  and  '" & GetDateStringForSQL(mTAcOpenDate, False) & "' "
            End If
            ' The temp account tables below take the opening-date part alone; the report query
            ' adds the customer base type.
            strAcOpenFilter = strOpenDateFilter

            ' Zero means any customer base type; the c alias exists only in the report query, not
            ' in the work-table queries.
            If bytCusttype > 0 Then
                strAcOpenFilter &= " and c.BaseType =" & bytCusttype
            End If

            GetStatisticFieldName(SelStatisticCode, strFldName)

            ' The flag becomes 1 or 0 and is emitted twice, as SummTrue and ST, for the report to
            ' read.
            If chkSumm = True Then
                bytSumm = 1
            Else
                bytSumm = 0
            End If

            'based on ClearBalance not OpeningBalance

            If BalCon = 1 Then
                strAcFilter = " and b.ClearBalance > 0 "
            ElseIf BalCon = 2 Then
                strAcFilter = " and b.ClearBalance < 0 "
            End If

            strLangId = " and ds.langid = '" & "en-US" & "' "

            'the field to be used for joins with other tables
            If SelStatisticCode = 2 Or SelStatisticCode = 3 Or _
                SelStatisticCode = 4 Or SelStatisticCode = 5 Or _
                SelStatisticCode = 6 Or SelStatisticCode = 8 Or _
                SelStatisticCode = 11 Or SelStatisticCode = 56 Or SelStatisticCode = 57 Or IIf(getBankNature() = 11, SelStatisticCode = 0, SelStatisticCode = 45) Then
                strFldName = " C." & strFldName
                strLangId = " and ds.langid = '" & "en-US" & "' "
            ElseIf SelStatisticCode = 38 Or SelStatisticCode = 39 Then 'Limit Nature or Limit Security (top)
                strFldName = " LA." & strFldName
                ' Per account, picks the row with the lowest LimitNumber among limits whose status
                ' is not 9, so each account contributes at most one nature/security code.
                strLimitJoin = " left outer join (select l.Branchcode,l.acno,l.LimitNature,l.SecurityCode from LimitAccount l where l.LimitNumber=(select min(l2.LimitNumber) from LimitAccount l2 where l2.AcNo=l.AcNo and l2.Status<>9 )) LA on A.BranchCode = LA.Branchcode AND A.Acno = LA.AcNo "
                strLangId = " and ds.langid = '" & "en-US" & "' "
            ElseIf SelStatisticCode = 1 Then
                strFldName = " A." & strFldName
            ElseIf SelStatisticCode = 28 Then
                strFldName = " b." & strFldName
                strLangId = " and ds.langid = '" & "en-US" & "' "
            ElseIf SelStatisticCode = 58 Then
                'the field to be used for joins with other tables
                strFldName = " C." & strFldName
            ElseIf SelStatisticCode = 95 Then 'Field Staff
                ' For statistic 95 the statistic table is joined per account instead of by
                ' language.
                strFldName = " ds." & strFldName
                strLangId = " and a.acno = ds.AcNo  "
            Else
                strFldName = " Ac." & strFldName
                strLangId = " and ds.langid = '" & "en-US" & "' "
            End If

            ' Picks the description and code columns of the statistic table, which differ for 93
            ' and 95 from the default descr/Code pair.
            If SelStatisticCode = 93 Then
                strStatField = "ds.Name as descr"
                strStatCode = "ds.Code"

            ElseIf SelStatisticCode = 95 Then  'Field Staff
                strStatField = "ds.EmployeeName as descr"
                strLangId = " and a.acno = ds.AcNo "
                strStatCode = "ds.EmployeeCode"
            Else
                strStatField = "ds.descr"
                strStatCode = "ds.Code"

            End If

            dsAccounts = New dStatistics

            ' The enum-indexed lookup yields the table name later aliased Ds; statistic 58 never
            ' uses it because it filters on the customer BSR code instead.
            strStatTable = dsAccounts(CType(SelStatisticCode, iEnumClass.spStatictics))
            ' If the report definition fails to load, no query runs and DTReport stays empty, so
            ' the method returns Nothing below.
            If objRpt.GetReport(10157, CType(1, EnumClass.RptFileTypeEnum), True) = True Then

                If mFDAcTYpe = 0 Then
                    ' Work-table names combine the current time and the terminal id so concurrent
                    ' terminals do not share tables; the # prefix makes them session-local
                    ' temporary tables.
                    strTempAccTableName = "#tmpAccounts" & Now.ToString("ddmmyyhhmmssfftt") & terminalid
                    strTempBalTableName = "#tmpBalances" & Now.ToString("ddmmyyhhmmssfftt") & terminalid
                    strTempLimitTableName = "#tmpLimitAc" & Now.ToString("ddmmyyhhmmssfftt") & terminalid

                    strSQL = ""
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strTempAccTableName = "tmpAccounts" & Now.ToString("ddmmyyhhmmssfftt") & terminalid
                        strTempBalTableName = "tmpBalances" & Now.ToString("ddmmyyhhmmssfftt") & terminalid
                        strTempLimitTableName = "tmpLimitAc" & Now.ToString("ddmmyyhhmmssfftt") & terminalid

                        ' Oracle has no session-local # tables, so real tables are created with
                        ' CREATE TABLE AS SELECT and dropped in Finally. These hold only account
                        ' numbers; the report query applies the base-type and balance filters.
                        strSQL = " create table " & strTempAccTableName & _
                        " as select acno from accounts a where a.acno between " & pFAcNo & _
                        " and " & pTAcNo & strOpenDateFilter

                        ' Status 9 accounts are kept only if they closed after the to-date, i.e.
                        ' they were still open on the as-of date.
                        If pIncludeCloseAc = 0 Then
                            strSQL = strSQL & " and (NVL(a.Status,0)<>9 or (a.Status=9 and a.closingdate > '" & GetDateStringForSQL(mTAcOpenDate, False) & "')) "
                        End If

                        ExecuteQuery(strSQL, True, 180)

                        'create temp table to fetch the limit info (if any) 
                        strSQL = " create table " & strTempLimitTableName & _
                            " as select NVL(sum(amount),0) LimitAmount,NVL(sum(drawingpower),0) drawingPower,acno" & _
                            " from limitaccount where NVL(status,0)<>9 and NVL(TodAtInt,0)<>1 and RenewalDate >= '" & _
                            GetDateStringForSQL(mworkingdate, False) & "'"

                        strSQL = strSQL & " and acno in (select acno from " & strTempAccTableName & ") group by acno "
                        ExecuteQuery(strSQL, True, 180)

                        ' Only balance rows on or after the to-date are copied, which is all the
                        ' balance expression below looks at.
                        strSQL = "create table " & strTempBalTableName & _
                        " as select * from balances where acno in (select * from " & strTempAccTableName & ") and trndate >= '" & _
                        GetDateStringForSQL(mTAcOpenDate, False) & "'"
                        ExecuteQuery(strSQL, True, 180)
                    Else
                        strTempAccTableName = "#tmpAccounts" & Now.ToString("ddmmyyhhmmssfftt") & terminalid
                        strTempBalTableName = "#tmpBalances" & Now.ToString("ddmmyyhhmmssfftt") & terminalid
                        strTempLimitTableName = "#tmpLimitAc" & Now.ToString("ddmmyyhhmmssfftt") & terminalid

                        ' Unlike the Oracle path, accounts in branch 9999 are excluded here.
                        strSQL = " select acno into " & strTempAccTableName & _
                            " from accounts a where a.acno between " & pFAcNo & _
                            " and " & pTAcNo & " and a.branchcode<>9999" & strOpenDateFilter

                        If pIncludeCloseAc = 0 Then
                            strSQL = strSQL & " and (isnull(a.Status,0)<>9 or (a.Status=9 and a.closingdate > '" & GetDateStringForSQL(mTAcOpenDate, False) & "')) "
                        End If

                        ExecuteQuery(strSQL, False, 180)

                        'put primary key to acno
                        strSQL = "alter table " & strTempAccTableName & " alter column acno numeric(15,0) not null"
                        ExecuteQuery(strSQL, False, 180)
                        strSQL = "alter table " & strTempAccTableName & " add constraint pk_ac" & Now.ToString("ddmmyyhhmmssfftt") & terminalid & " primary key(acno)"
                        ExecuteQuery(strSQL, False, 180)

                        'create temp table to fetch the limit info (if any) 
                        strSQL = "select isnull(sum(amount),0) LimitAmount,isnull(sum(drawingpower),0) drawingPower,acno into " & strTempLimitTableName & _
                        "  from limitaccount where isnull(status,0)<>9 and isnull(TodAtInt,0)<>1 and RenewalDate >= '" & GetDateStringForSQL(mworkingdate, False) & "'"
                        strSQL = strSQL & " and acno in (select acno from " & strTempAccTableName & ") group by acno "

                        ExecuteQuery(strSQL, False, 180)
                        'put primary key to acno
                        strSQL = "alter table " & strTempLimitTableName & " alter column acno numeric(15,0) not null"
                        ExecuteQuery(strSQL, False, 180)
                        strSQL = "alter table " & strTempLimitTableName & " add constraint pk_lm" & Now.ToString("ddmmyyhhmmssfftt") & terminalid & " primary key(acno)"
                        ExecuteQuery(strSQL, False, 180)

                        ' The composite key on acno and trndate serves the per-account, per-date
                        ' lookups in the balance subqueries.
                        strSQL = "select * into " & strTempBalTableName & _
                        " from balances where acno in (select * from " & strTempAccTableName & ") and trndate >= '" & _
                        GetDateStringForSQL(mTAcOpenDate, False) & "'"
                        ExecuteQuery(strSQL, False, 180)
                        'put primary key to acno, trndate
                        strSQL = "alter table " & strTempBalTableName & " alter column acno numeric(15,0) not null"
                        ExecuteQuery(strSQL, False, 180)
                        strSQL = "alter table " & strTempBalTableName & " alter column trndate datetime not null"
                        ExecuteQuery(strSQL, False, 180)
                        strSQL = "alter table " & strTempBalTableName & " add constraint pk_ba" & Now.ToString("ddmmyyhhmmssfftt") & terminalid & " primary key(acno,trndate)"
                        ExecuteQuery(strSQL, False, 180)
                    End If

                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                        ' Balance as of the to-date: the closing balance on that date, else the
                        ' opening balance of the first later row, else the account's opening
                        ' balance. Example: no row on the to-date and the next row opens at 500
                        ' gives 500; no rows at all falls back to accounts.openingbalance.
                        strCustN = "nvl((select closingbalance from " & strTempBalTableName & " where acno=a.acno and trndate='" & GetDateStringForSQL(mTAcOpenDate, False) & _
                        "' and rownum < 2), nvl((select openingbalance from " & strTempBalTableName & " where acno=a.acno and trndate=(select min(trndate) from " & strTempBalTableName & " where acno=a.acno and trndate>'" & GetDateStringForSQL(mTAcOpenDate, False) & _
                          "') and rownum < 2 ),  (nvl(a.openingbalance,0)))) Balance "
                    Else
                        strCustN = "(select closingbalance= isnull((select top 1 closingbalance from " & strTempBalTableName & " where acno=a.acno and trndate='" & GetDateStringForSQL(mTAcOpenDate, False) & _
                        "'), isnull((select top 1 openingbalance from " & strTempBalTableName & " where acno=a.acno and trndate>'" & GetDateStringForSQL(mTAcOpenDate, False) & _
                          "' order by trndate),  (isnull(a.openingbalance,0))))) Balance "
                    End If

                    ' Statistic 95 adds the employee name up front; statistic 58 omits the
                    ' statistic description because no Ds table is joined. DueInst is due minus
                    ' paid instalments, and the interest columns add the main and ind7 parts, each
                    ' null taken as 0.
                    strSQL = " select " & IIf(SelStatisticCode = 95, " ds.EmployeeName , ", "") & _
                    "      c.code as CustCode," & IIf(SelStatisticCode = 58, " ", "" & strStatField & ",") & _
                    " " & morder & " as SelGroup, " & strFldName & " as FField, " & _
                    bytSumm & " as SummTrue," & mFDAcTYpe & " as FDTYPE, " & mdetail & _
                    " as FDDetail, at.accountname,at.code,at.AlphaCode, a.acno,a.name, " & isNull & _
                    "(LA1.LimitAmount,0) as LimitAmount , " & isNull & "(LA1.drawingPower,0) as drawingPower, " & _
                    " (" & isNull & "(drinterest,0)+" & isNull & "(interestind7,0)) uptodatedateint ,(" & isNull & _
                    "(penalinterest,0)+" & isNull & "(penalinterestind7,0)) uptodatepenalint," & _
                     bytSumm & " ST, " & strCustN & " ,a.basetype," & isNull & "(l.Installmenttype,0) Installmenttype, " & isNull & "(l.InstalmentAmount,0) InstalmentAmount," & isNull & "(l.DueInstalment,0)-" & isNull & "(l.PaidInstalment,0) as DueInst, " & _
                     isNull & "(l.overdue5,0) as Overdue5," & isNull & "(b.CurrentBD,0) as CurrentBD " & _
                    " from Accounts a " & strLimitJoin & " " & _
                    " left outer join " & strTempLimitTableName & " LA1 on A.acno = LA1.acno " & _
                    "  left outer join loandetails l on a.acno =l.acno  " & _
                    ",accountmaster b,accounttype At,AccountCodes ac,Customer C  " & _
                        IIf(SelStatisticCode = 58, " ", ", " & strStatTable & "  Ds ") & _
                    "         " & _
                    " where " & _
                    "  a.Acno=b.Acno and A.BaseType = At.BaseType AND A.Actype = At.Code and  ac.Acno=a.Acno and Ac.BranchCode=a.BranchCode and  "

                    ' Same closed-account rule as the work tables, applied again because the
                    ' report reads Accounts directly.
                    If pIncludeCloseAc = 0 Then
                        strSQL = strSQL & " (" & isNull & "(a.Status,0)<>9 or (a.Status=9 and a.closingdate > '" & GetDateStringForSQL(mTAcOpenDate, False) & "')) and "
                    End If

                    ' Ties the statistic code to the qualified field, keeps the account range,
                    ' applies the selection, opening-date, base-type and balance filters, and,
                    ' except for 58, either the language filter or the per-account join for 95.
                    ' Rows are ordered by account type then account number.
                    strSQL = strSQL & " c.Code=a.CustomerNumber  " & _
                    IIf(SelStatisticCode = 58, " ", " and " & strStatCode & " = " & strFldName & "  ") & _
                   "  " & _
                    " and at.code = a.actype and a.acno between " & pFAcNo & " and " & pTAcNo & "  and   " & _
                    IIf(SelStatisticCode = 58, " " & isNull & "(C.BSRCode,0) " & StrSelCode & " ", " " & strFldName & " in ( " & StrSelCode & " )") & _
                    "           " & strAcOpenFilter & "  " & strAcFilter & "  " & IIf(SelStatisticCode = 58, " ", strLangId) & "  " & _
                    " order by at.code,a.acno   "
                    DTReport = OpenDataTable(strSQL, "", True)
                Else

                    ' Deposit path: no work tables, balances and limits are fixed at 0, and
                    ' deposit amounts and maturity come from DepositMaster. Closed accounts and
                    ' deposits are always excluded, whatever pIncludeCloseAc says.
                    strSQL = " select " & IIf(SelStatisticCode = 95, " ds.EmployeeName , ", "") & _
                    "  c.code as CustCode," & IIf(SelStatisticCode = 58, " ", "" & strStatField & " ,") & _
                    " 0 as LimitAmount,0 as drawingPower,0 as Balance , " & _
                     morder & " as SelGroup, " & strFldName & " as FField, " & _
                      bytSumm & " as SummTrue," & mFDAcTYpe & " as FDTYPE, " & mdetail & _
                     " as FDDetail, at.accountname,at.code,at.AlphaCode, a.acno,a.name," & "  dm.DepositAmount ,dm.MaturityAmount ,dm.MaturityDate,dm.DepositNumber, " & _
                     bytSumm & " ST,0 uptodatedateint ,0 uptodatepenalint " & " ,at.basetype,0 as  Installmenttype, 0 as InstalmentAmount,0 as DueInst, 0 as Overdue5,0 as CurrentBD " & _
                    " from Accounts a left outer join AccountCodes ac on ac.Acno=a.Acno and Ac.BranchCode=a.BranchCode " & _
                    "  ,DepositMaster dm ,accounttype At,Customer C  " & _
                         IIf(SelStatisticCode = 58, " ", ", " & strStatTable & "  Ds ") & _
                         "          " & _
                    "   where " & _
                    "  a.Acno=dm.Acno and A.BaseType = At.BaseType AND A.Actype = At.Code and  " & isNull & "(a.Status,0)<>9 and " & isNull & "(dm.status,0) <> 9 and c.Code=a.CustomerNumber " & _
                   IIf(SelStatisticCode = 58, " ", " and " & strStatCode & " = " & strFldName & "  ") & _
                   "  " & _
                     " and at.code = a.actype and a.acno between " & pFAcNo & " and " & pTAcNo & "  and   " & _
                    IIf(SelStatisticCode = 58, " " & isNull & "(C.BSRCode,0) " & StrSelCode & " ", " " & strFldName & " in ( " & StrSelCode & " )") & _
                          "           " & strAcOpenFilter & "  " & strAcFilter & " " & IIf(SelStatisticCode = 58, " ", strLangId) & " " & _
                    " order by at.code,a.acno"
                    DTReport = OpenDataTable(strSQL, "", True)

                End If
            End If
            ' Logs the last statement built, which is the report query whenever a report was
            ' loaded.
            AddToLog("GetStatisticData", strSQL)
            If DTReport.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' Fills the page-header text objects with title, header, user and terminal, subtitle
            ' and the working date with the current time.
            CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = StrTitle
            CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtSubTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = StrSubTitle

            CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mworkingdate & " Time : " & TimeOfDay.ToString("HH:mm")

            'Grouping based on Customer name or Code
            If morder = 1 Then
                objRpt.m_Report.DataDefinition.FormulaFields("GrpField1").Text = "{StatisticBal.code}"
                objRpt.m_Report.DataDefinition.FormulaFields("GrpField2").Text = "{StatisticBal.FField}"
            ElseIf morder = 2 Then
                objRpt.m_Report.DataDefinition.FormulaFields("GrpField1").Text = "{StatisticBal.FField}"
                objRpt.m_Report.DataDefinition.FormulaFields("GrpField2").Text = "{StatisticBal.code}"
            End If

            ' The summary subreport gets the same table; any error there is ignored so the main
            ' report still receives its data.
            Try
                objRpt.m_Report.Subreports("StatisticSummary").Database.Tables(0).SetDataSource(DTReport)
            Catch exp As Exception

            End Try

            objRpt.m_Report.Database.Tables(0).SetDataSource(DTReport)

            blnData = True
            Return objRpt.m_Report


        Catch ex As Exception
            ' Errors are wrapped and rethrown; Finally still runs first.
            Throw LANVOVEXError(ex, "GetStatisticData", g_modName, True)
        Finally
            ' On Oracle the work tables are dropped explicitly; on SQL Server the # tables belong
            ' to the session, so only the connection is closed.
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.Oracle
                    DropTableExist(strTempAccTableName, True)
                    DropTableExist(strTempBalTableName, True)
                    DropTableExist(strTempLimitTableName, True)
                Case EnumClass.DataBaseTypeEnum.SQLServer
                    cnClose()
            End Select
        End Try

    End Function

End Class
