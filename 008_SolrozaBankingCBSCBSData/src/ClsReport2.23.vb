' Builds two Crystal Reports documents for a banking system. For each one it writes SQL in the
' Oracle or SQL Server dialect chosen by DBType, loads the rows into a DataTable and binds them to
' a report template that clsCallReport fetches by number. GetRDForSuspTrn joins suspicious marks
' on single transactions with accounts whose whole customer is flagged, then sets the grouping
' formula and the heading text. GetRsOfAcListForStmt fills two intermediate tables, one for
' customer accounts and one for GL accounts, and reads their union. Its Finally block drops both
' tables on every path, so the tables live for only one call. Both methods wrap errors through
' LANVOVEXError with the method name.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine

Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums

Partial Public Class ClsReport2
    Inherits clsCommon


    ''' <summary>
    ''' Returns the suspicious-transaction report, or Nothing when the query finds no rows, in which
    ''' case blnData is False. Callers should test blnData before using the result. Each date pair
    ''' filters only when both ends are non-null, and the account range filters only when both ends
    ''' are above zero. mGroupBy values 1 to 3 choose the group field; any other value keeps the
    ''' template's own formula and leaves the title suffix empty.
    ''' </summary>
    Public Function GetRDForSuspTrn(ByRef blnData As Boolean, ByVal FromTrnDate As Object, ByVal ToTrnDate As Object, ByVal FromMarkDate As Object, ByVal ToMarkDate As Object, ByVal FromAcNo As Long, ByVal ToAcNo As Long, ByVal mGroupBy As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSQL As String = String.Empty
        Dim dt As New DataTable
        Dim strRepTitle As String = String.Empty
        Dim objrep As New clsCallReport

        Try
            ' CrDrInd 1 maps to Credit; any other value, including NULL, maps to Debit.
            strSQL &= " SELECT d.CustomerNumber,a.AcNo,a.BranchCode,a.TrnDate,Case a.CrDrInd WHEN 1 THEN 'Credit' ELSE 'Debit' END AS TransactionType, "
            strSQL &= " a.Amount,a.MarkTime,b.AlphaCode AS MarkOpr,a.MarkNode, "
            ' Oracle trims leading spaces from the description; SQL Server takes it as stored.
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.Oracle
                    strSQL &= " ltrim(c.Descr) AS Reason "
                Case EnumClass.DataBaseTypeEnum.SQLSERVER
                    strSQL &= " c.Descr AS Reason "
            End Select
            ' The outer joins keep a mark even when no operator or English description matches.
            ' Accounts is inner-joined through the WHERE clause, so a mark on an account missing
            ' from Accounts is dropped.
            strSQL &= " FROM TrnSuspiciousDetails a LEFT OUTER JOIN Users b ON a.MarkOpr=b.Code "
            strSQL &= " LEFT OUTER JOIN (SELECT Code,Descr FROM SuspiciousTypes WHERE UPPER(LangID)='EN-US') c ON a.SuspiciousCode=c.Code "
            strSQL &= " ,Accounts d WHERE a.AcNo=d.AcNo "
            If IsDateNull(FromTrnDate) = False AndAlso IsDateNull(ToTrnDate) = False Then
                strSQL &= " AND a.TrnDate BETWEEN '" & GetDateStringForSQL(CDate(FromTrnDate), False) & "' AND '" & GetDateStringForSQL(CDate(ToTrnDate), False) & "'"
            End If
            If IsDateNull(FromMarkDate) = False AndAlso IsDateNull(ToMarkDate) = False Then
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' Only the calendar date of MarkTime is compared. Casting to char(12) keeps
                    ' the date part of SQL Server's default datetime text, and the Oracle branch
                    ' does the same through the dd-Mon-yyyy format.
                    strSQL &= " AND cast(cast(a.MarkTime as char(12)) as Datetime) BETWEEN '" & GetDateStringForSQL(CDate(FromMarkDate), False) & "' AND '" & GetDateStringForSQL(CDate(ToMarkDate), False) & "'"
                Else
                    strSQL &= " AND to_date(to_char(a.MarkTime,'dd-Mon-yyyy')) BETWEEN '" & GetDateStringForSQL(CDate(FromMarkDate), False) & "' AND '" & GetDateStringForSQL(CDate(ToMarkDate), False) & "'"
                End If
            End If
            ' This range applies only to the first half of the union.
            If FromAcNo > 0 AndAlso ToAcNo > 0 Then
                strSQL &= " AND a.AcNo BETWEEN " & FromAcNo & " AND " & ToAcNo
            End If
            ' The second branch adds one row per account of a flagged customer that has no
            ' transaction-level mark, so an account appears under one kind of row and not both.
            ' Its columns must match the first branch in count and order. It fills the transaction
            ' fields with null, empty or zero, and uses the mark's EntryDate as MarkTime.
            strSQL &= " union all "
            strSQL &= " select a.customernumber,a.acno,a.branchcode,null as trndate,'' as transactiontype,0 as amount,s.entrydate as Marktime,b.alphacode as MarkOpr,0 as marknode,"
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSQL &= "rpad('Customer Mark',50) "
            Else
                strSQL &= "'Customer Mark' as reason "
            End If
            ' A customer counts only when IsSuspicious is 1 and its SuspiciousCustomer row is
            ' authorised, not in status 9, and has MarkInd 1, with NULL read as 0.
            strSQL &= " from accounts a,customer c , SuspiciousCustomer s  LEFT OUTER JOIN Users b ON s.operator=b.Code  where a.customernumber = c.code and c.issuspicious=1 and s.custno=c.code and s.authorised = 1 and s.status <> 9 and " & GetIsNullForSQL() & "(s.markind,0) = 1  and a.acno not in(select acno from TrnSuspiciousDetails) "
            ' The transaction-date range is applied to SuspDate here; the mark-date and account
            ' filters do not reach this branch.
            If IsDateNull(FromTrnDate) = False AndAlso IsDateNull(ToTrnDate) = False Then
                strSQL &= " AND s.SuspDate BETWEEN '" & GetDateStringForSQL(CDate(FromTrnDate), False) & "' AND '" & GetDateStringForSQL(CDate(ToTrnDate), False) & "'"
            End If

            ' The ORDER BY sorts the whole union. The column is written unqualified for Oracle and
            ' with the first branch's alias for SQL Server.
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.Oracle
                    strSQL &= " ORDER BY AcNo"
                Case EnumClass.DataBaseTypeEnum.SQLSERVER
                    strSQL &= " ORDER BY a.AcNo"
            End Select
            dt = OpenDataTable(strSQL, "", True)
            If dt.Rows.Count <= 0 Then
                blnData = False : GoTo Exit_Function
            End If
            ' Template 10108 is requested as PDF; the grouping and heading below are applied only
            ' if it loads.
            If objrep.GetReport(10108, EnumClass.RptFileTypeEnum.PDF, True) = True Then
                If mGroupBy = 1 Then
                    strRepTitle = "Customer Wise"
                    ' The formula names a column of the report's Command source. For example,
                    ' mGroupBy 2 groups on TrnDate, so all customer-mark rows, whose TrnDate is
                    ' null, fall into one group.
                    objrep.m_Report.DataDefinition.FormulaFields("mGrpField").Text = "{Command.CustomerNumber}"
                ElseIf mGroupBy = 2 Then
                    strRepTitle = "Transaction Date Wise"
                    objrep.m_Report.DataDefinition.FormulaFields("mGrpField").Text = "{Command.TrnDate}"
                ElseIf mGroupBy = 3 Then
                    strRepTitle = "Marked Date Wise"
                    objrep.m_Report.DataDefinition.FormulaFields("mGrpField").Text = "{Command.MarkTime}"
                End If
                ' The data is bound first, so an error in the heading code, such as converting a
                ' null date with CDate, is swallowed and does not lose the data. Later heading
                ' objects then keep their template text.
                Try
                    'run time set of report format and heading...
                    objrep.m_Report.Database.Tables(0).SetDataSource(dt)
                    CType(objrep.m_Report.ReportDefinition.ReportObjects("bankbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' With accounts 100 to 200 and mGroupBy 1, the heading reads "Suspicious
                    ' Transactions List For A/c No from 100 to 200 , Trndate from ... (Customer
                    ' Wise)".
                    CType(objrep.m_Report.ReportDefinition.ReportObjects("text12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Suspicious Transactions List For A/c No from " & FromAcNo & " to " & ToAcNo & " , Trndate from " & CDate(FromTrnDate).ToString("dd/MM/yyyy") & " to " & CDate(ToTrnDate).ToString("dd/MM/yyyy") & " (" & strRepTitle & ")"
                Catch ex As Exception
                End Try
            End If
            blnData = True
            Return objrep.m_Report
        Catch ex As Exception
            ' Any failure is rethrown wrapped with this method's name and g_modName.
            Throw LANVOVEXError(ex, "GetRDForSuspTrn", g_modName, True)
        End Try
' Reached only when no rows were found; the function ends without assigning a result, so it
' returns Nothing.
Exit_Function:
    End Function
    ''' <summary>
    ''' Returns the account-view report from template 9004, or Nothing if that template does not
    ''' load. The branch range is always applied. The account-type range applies only when both ends
    ''' are above zero, and the currency filter applies unless the code is ALL or empty.
    ''' </summary>
    Public Function GetRsOfAcListForStmt(ByVal pFromAcType As Short, ByVal pToAcType As Short, ByVal pFromBrCode As Integer, ByVal pToBrCode As Integer, ByVal pOrderSel As Short, ByVal pCurrencyCode As String, ByVal pTrnDate As Date, ByVal WorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim lstrCriAcType As String = ""
        Dim lstrCriBrCode As String
        Dim lstrCriCurr As String = ""
        Dim lstrSQL As String
        Dim objrep As clsCallReport
        Dim tmpDt As DataTable
        Dim lstrProduct As String
        Dim lstrAcno As String
        Dim lstrNetColType As String
        Dim lstrNetGLExpr As String
        Dim gTodayTrnAcView As String = ""
        Dim gTodayTrnGLView As String = ""

        ' TodayInd counts rows in this table. lstrAcno is empty, so it adds no extra condition to
        ' those counts.
        lstrProduct = "DailyTransactions"
        lstrAcno = ""
        ' Net balance for customer accounts is the cleared balance plus pending clearing, with
        ' NULL read as 0; for example, 500 and NULL give 500. GL accounts use the closing balance
        ' alone.
        lstrNetColType = " " & GetIsNullForSQL() & "(ab.CLearBalance, 0) + " & GetIsNullForSQL() & "(ab.PendingClg, 0) netbal "
        lstrNetGLExpr = " " & GetIsNullForSQL() & "(ab.closingbalance,0) netbal"
        Try
            GetRsOfAcListForStmt = Nothing
            lstrCriBrCode = " and b.code between " & pFromBrCode & " and " & pToBrCode
            If pFromAcType > 0 And pToAcType > 0 Then
                lstrCriAcType = " and at.code between " & pFromAcType & " and " & pToAcType
            End If
            If UCase(pCurrencyCode) <> "ALL" And UCase(pCurrencyCode) <> "" Then
                ' Embedded quotes are doubled so the value stays one SQL literal.
                lstrCriCurr = " and UPPER(at.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
            End If
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle needs real tables, so names get the first 20 hex digits of a new GUID,
                ' keeping them within 30 characters. Any leftover table with the same name is
                ' dropped first.
                Randomize()
                gTodayTrnAcView = "tmpAcView" & Guid.NewGuid().ToString("N").Substring(0, 20)
                gTodayTrnGLView = "tmpGLView" & Guid.NewGuid().ToString("N").Substring(0, 20)
                DropTableExist(gTodayTrnAcView, True)
                DropTableExist(gTodayTrnGLView, True)
            Else
                ' SQL Server uses #-prefixed local temporary tables named from the 12-hour time
                ' plus a random 0–999 suffix, for example #tmpAcView093015427.
                gTodayTrnAcView = "#tmpAcView" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
                gTodayTrnGLView = "#tmpGLView" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
            End If
            objrep = New clsCallReport
            If objrep.GetReport(9004, EnumClass.RptFileTypeEnum.PDF, True) = True Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The customer-account table covers account types whose base type is not 1 or
                    ' 12, and accounts opened on or before pTrnDate. Each account must be
                    ' unauthorised (0 or NULL), in status 9, and have a closing date on or after
                    ' pTrnDate. Accounts already in accountstmtview are excluded. TodayInd counts
                    ' authorised, status-0 DailyTransactions rows of type below 27 or NULL, but
                    ' only in pFromBrCode.
                    lstrSQL = "Create Table " & gTodayTrnAcView & " AS select b.code as bcode,b.name as bname," & "at.code,at.alphacode,a.acno,a.name," & lstrNetColType & ",a.currencycode, nvl((select count(*) from " & lstrProduct & " d where d.acno=a.acno " & lstrAcno & " and d.branchcode=" & pFromBrCode & " and d.authorised=1 and nvl(d.status,0)=0 and (d.type<27 or d.type is null)),0) TodayInd " & "from accounttype at,accounts a,BranchMaster b,AccountMaster ab " & "where UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) and  at.basetype not in (1,12) and a.acno=ab.acno and b.code=a.branchcode and at.code=a.actype " & lstrCriBrCode & lstrCriAcType & " and a.openingdate<='" & GetDateStringForSQL(pTrnDate, False) & "' and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) " & "and (nvl(a.status,0)=9 and a.closingdate>='" & GetDateStringForSQL(pTrnDate, False) & "') " & lstrCriCurr
                    ' Oracle sorts by the first six characters of the account number.
                    lstrSQL = lstrSQL & " and a.acno not in (select acno from accountstmtview) order by b.code,substr(cast(ab.acno as varchar2(13)),0,6)"
                Else
                    lstrSQL = "select b.code as bcode,b.name as bname," & "at.code,at.alphacode,a.acno,a.name," & lstrNetColType & ",a.currencycode, " & "TodayInd = isnull((select count(*) from " & lstrProduct & " d where d.acno=a.acno " & lstrAcno & " and d.branchcode=" & pFromBrCode & " and d.authorised=1 and IsNull(d.status,0)=0 and (d.type<27 or d.type is null)),0) into " & gTodayTrnAcView & " " & "from accounttype at,accounts a,BranchMaster b,AccountMaster ab " & "where at.CurrencyCode = a.CurrencyCode and  at.basetype not in (1,12) and a.acno=ab.acno and b.code=a.branchcode and at.code=a.actype " & lstrCriBrCode & lstrCriAcType & " and a.openingdate<='" & GetDateStringForSQL(pTrnDate, False) & "' and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) " & "and (IsNull(a.status,0)=9 and a.closingdate>='" & GetDateStringForSQL(pTrnDate, False) & "') " & lstrCriCurr
                    ' SQL Server sorts by the last six characters of the account number.
                    lstrSQL = lstrSQL & " and a.acno not in (select acno from accountstmtview) order by b.code,right(cast(ab.acno as varchar(13)),6)"
                End If
                AddToLog("GetRsOfAcListForStmt", lstrSQL)
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(lstrSQL, True, 180)
                Else
                    ExecuteQuery(lstrSQL, False, 180)
                End If
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The GL table takes base-type-1 accounts whose status is not 9, matched to
                    ' branches through BranchGLPL rather than the account's own branch, with no
                    ' opening-date check.
                    lstrSQL = "Create Table " & gTodayTrnGLView & " AS select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & lstrNetGLExpr & ",a.currencycode, " & "nvl((select count(*) from " & lstrProduct & " d where d.acno=a.acno " & lstrAcno & " and d.branchcode=" & pFromBrCode & " and d.authorised=1 and nvl(d.status,0)=0 and (d.type<27 or d.type is null)),0) TodayInd " & "from accounttype at,accounts a,BranchMaster b,BranchGLPL ab " & "where UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) and at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype " & lstrCriBrCode & lstrCriAcType & " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) " & "and nvl(a.status,0)<>9 " & lstrCriCurr
                    lstrSQL = lstrSQL & " and a.acno not in (select acno from accountstmtview) order by b.code,at.code,a.acno"
                Else
                    lstrSQL = " select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & lstrNetGLExpr & ",a.currencycode, Isnull((select count(*) from " & lstrProduct & " d where d.acno=a.acno " & lstrAcno & " and d.branchcode=" & pFromBrCode & " and d.authorised=1 and Isnull(d.status,0)=0 and (d.type<27 or d.type is null)),0) TodayInd " & " into " & gTodayTrnGLView & " from accounttype at,accounts a,BranchMaster b,BranchGLPL ab " & "where UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) and at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype " & lstrCriBrCode & lstrCriAcType & " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) " & "and Isnull(a.status,0)<>9 " & lstrCriCurr
                    lstrSQL = lstrSQL & " and a.acno not in (select acno from accountstmtview) order by b.code,at.code,a.acno"
                End If
                AddToLog("GetRsOfAcListForStmt", lstrSQL)
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(lstrSQL, True, 180)
                Else
                    ExecuteQuery(lstrSQL, False, 180)
                End If
                ' Both tables are built with the same nine columns in the same order, so select *
                ' can be unioned. GL rows are kept only when the net balance is non-zero or there
                ' was activity today; for example, netbal 0 with TodayInd 2 is kept, while netbal
                ' 0 with TodayInd 0 is dropped. All customer-account rows are kept.
                lstrSQL = "select * from " & gTodayTrnGLView & " where netbal<>0 or (netbal=0 and todayind>0) UNION ALL select * from " & gTodayTrnAcView
                AddToLog("GetRsOfAcListForStmt", lstrSQL)
                tmpDt = OpenDataTable(lstrSQL, "", True)
                ' Data is bound before the heading block, so heading errors swallowed below do not
                ' lose the rows.
                objrep.m_Report.Database.Tables(0).SetDataSource(tmpDt)
                Try
                    objrep.m_Report.ReportDefinition.Sections(0).SectionFormat.EnableSuppress = True
                    objrep.m_Report.ReportDefinition.Sections(0).SectionFormat.EnableSuppress = True
                    objrep.m_Report.ReportDefinition.Sections(0).SectionFormat.EnableSuppress = False
                    objrep.m_Report.ReportDefinition.Sections(0).SectionFormat.EnableSuppress = False
                    CType(objrep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("BankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' TimeOfDay is formatted with hh, so the time is shown in 12-hour form without
                    ' AM or PM.
                    CType(objrep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("SysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("hh:mm:ss")
                    CType(objrep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("UserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                    CType(objrep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Account View As On Date " & WorkingDate.ToString("dd/MM/yyyy")
                Catch ex As Exception
                End Try
                ' The report is assigned only after the template has loaded.
                GetRsOfAcListForStmt = objrep.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsOfAcListForStmt", g_modName, True)
        Finally
            ' The Finally block drops both intermediate tables whether the method succeeds or
            ' fails. The empty-name check skips a drop when the failure happened before the names
            ' were set.
            If gTodayTrnAcView.Trim <> "" Then DropTableExist(gTodayTrnAcView, True)
            If gTodayTrnGLView.Trim <> "" Then DropTableExist(gTodayTrnGLView, True)
            objrep = Nothing
        End Try

    End Function

End Class
