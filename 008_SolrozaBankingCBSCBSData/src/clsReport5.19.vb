' Produces Crystal Reports documents for teller and transaction scrolls. GetTellerScroll builds a
' SQL query in SQL Server or Oracle form, chosen by DBType. The query covers authorised daily
' transactions tied to one teller GL account; the rows are bound to report 9005, and a second
' account lookup fills the page-header text. GetTransactionScroll builds no query of its own: it
' picks one of the other scroll builders in this partial class by scroll type and flags, and
' forwards the parameters that builder takes. Callers read the ByRef blndata flag alongside the
' returned document, and failures are rethrown through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient
Imports System.Transactions
Imports System.Linq

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns the teller scroll for teller GL account dblAcno, or Nothing when the report template
    ''' cannot be loaded or the query finds no rows. blndata is set to True only when a report is
    ''' returned; otherwise it keeps the caller's value. Rows come from two unioned queries: counter
    ''' transactions that share a batch with a teller GL posting of crdr 1 or 4, and transactions
    ''' linked to vault movements of crdr 3 or 6.
    ''' </summary>
    Public Function GetTellerScroll(ByRef blndata As Boolean, ByVal dblAcno As Double, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal Userid As String, ByVal TerminalId As Integer) As ReportDocument
        Dim Orscroll As New DataTable
        Dim DsTellerInfo As New DataTable
        Dim objrep As New clsCallReport
        Dim branch_where As String
        Dim RsSql As New System.Text.StringBuilder
        Dim strClause As String
        Try
            ' branch_where is used only inside the vault-total subqueries, where branchcode is
            ' unqualified. For example, branch code 12 outside head office gives " and branchcode
            ' = 12", while head office leaves it empty so vault totals span all branches.
            branch_where = ""
            If mBranchCode <> HOBRANCHCODE Then
                branch_where = " and branchcode = " & mBranchCode
            End If
            ' Loads report definition 9005 into objrep.m_Report; on failure the function exits
            ' returning Nothing without touching blndata.
            If Not objrep.GetReport(9005, EnumClass.RptFileTypeEnum.crptFileCRF, True) Then Exit Function

            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                RsSql.Length = 0
                ' Every row repeats the same account-level scalars (teller GL name, opening
                ' balance, the crdr 6 total as RecFromVault and the crdr 3 total as PayToVault),
                ' so the report can print them from any detail row. The IN subquery picks batch
                ' numbers where this GL account was posted by a cashier whose CashierAccounts
                ' mapping points to it in the row's currency. The outer filter then drops the GL
                ' account's own rows and type 26 entries.
                RsSql.Append("select TellerglAcno=(select TellerGLAcNo from CashierAccounts where CashierId=a.operator and Currencycode=a.currencycode)," &
                "a.acno,a.crdr,ac.name,ac.CurrencyCode,a.Auto as TrnID , " &
                " a.BranchCode,a.particulars,a.Amount,'' as Email,a.operator as TellerNo," &
                "useralpha=(Select Alphacode from users where Code=a.operator), " &
                " TellerGLName=(select name from accounts where acno= " & dblAcno & " ), " &
                " Openingbalance = (select isnull(OpeningBalance,0) from Accounts Where acno = " & dblAcno & "), " &
                "RecFromVault = (select isnull(sum(amount),0) from dailytransactions Where acno = " & dblAcno & " and crdr=6 and authorised=1 and IsNull(status,0)=0 " & branch_where & "), " &
                " PayToVault = (select isnull(sum(amount),0) from dailytransactions Where acno = " & dblAcno & " and crdr=3 and authorised=1 and IsNull(status,0)=0 " & branch_where & ") " &
                " from dailytransactions a,Accounts ac" &
                " where ac.acno = a.acno " &
                " and tdbatchnumber in (select d.tdbatchnumber from dailytransactions d,cashieraccounts ca where acno= " & dblAcno & " and d.operator=ca.Cashierid and d.acno=ca.tellerglacno and d.authorised=1 and d.currencycode=a.currencycode " &
                " and IsNull(d.status,0)=0 and d.crdr in (1,4)) " &
                "and a.acno <> " & dblAcno & " and a.authorised=1 and IsNull(a.status,0)=0 and a.type <> 26 ")
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                RsSql.Length = 0
                ' Oracle form of the same query, using nvl and an inner join to Users instead of a
                ' correlated subquery. Here a row whose operator has no Users record is left out,
                ' whereas the SQL Server form keeps it with a null useralpha.
                RsSql.Append("select (select TellerGLAcNo from CashierAccounts where CashierId=a.operator and Currencycode=a.currencycode) as TellerglAcno," &
                    "a.acno,a.crdr,ac.name,ac.CurrencyCode,a.Auto as TrnID , " &
                    " a.BranchCode,a.particulars,a.Amount,'' as Email,a.operator as TellerNo," &
                    "u.Alphacode as useralpha, " &
                    " (select name from accounts where acno= " & dblAcno & " ) as TellerGLName, " &
                    " (select nvl(OpeningBalance,0) from Accounts Where acno = " & dblAcno & ") as Openingbalance, " &
                    "(select nvl(sum(amount),0) from dailytransactions Where acno = " & dblAcno & " and crdr=6 and authorised=1 and nvl(status,0)=0 " & branch_where & ") as RecFromVault, " &
                    " (select nvl(sum(amount),0) from dailytransactions Where acno = " & dblAcno & " and crdr=3 and authorised=1 and nvl(status,0)=0 " & branch_where & ") as PayToVault " &
                    " from dailytransactions a,Accounts ac,Users u" &
                    " where ac.acno = a.acno and a.operator = u.code " &
                    " and tdbatchnumber in (select d.tdbatchnumber from dailytransactions d,cashieraccounts ca " &
                    " where acno= " & dblAcno & " and d.operator=ca.cashierid and d.acno=ca.tellerglacno and d.authorised=1 and d.currencycode =a.currencycode " &
                    " and nvl(d.status,0)=0 and d.crdr in (1,4)) and a.acno <> " & dblAcno & " and a.authorised=1 and nvl(a.status,0)=0 and a.type <> 26 ")
            End If

            ' Applies the branch filter to the first SELECT; it has to be appended before "Union
            ' All" so it lands in this half's WHERE clause.
            If mBranchCode <> HOBRANCHCODE Then
                RsSql.Append(" and a.branchcode = " & mBranchCode)
            End If
            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                ' The SQL Server second half picks rows by scroll id instead of batch number,
                ' taking scrolls in which this GL account carries a vault movement (crdr 3 or 6).
                ' Union All keeps duplicates, so a transaction matched by both halves appears
                ' twice.
                RsSql.Append(" Union All " &
                "select TellerglAcno=(select TellerGLAcNo from CashierAccounts where CashierId=a.operator and Currencycode=a.currencycode)," &
                "a.acno,a.crdr,ac.name,ac.CurrencyCode,a.Auto as TrnID ," &
                " a.BranchCode,a.particulars,a.Amount,'' as Email,a.operator as TellerNo," &
                " useralpha=(Select Alphacode from users where Code=a.operator)," &
                " TellerGLName=(select name from accounts where acno= " & dblAcno & ")," &
                " Openingbalance = (select isnull(OpeningBalance,0) from Accounts Where acno = " & dblAcno & "), " &
                "RecFromVault = (select isnull(sum(amount),0) from dailytransactions Where acno = " & dblAcno & " and crdr=6 and authorised=1 and IsNull(status,0)=0 " & branch_where & ")," &
                " PayToVault = (select isnull(sum(amount),0) from dailytransactions Where acno = " & dblAcno & " and crdr=3 and authorised=1 and IsNull(status,0)=0 " & branch_where & ")" &
                " from dailytransactions a,Accounts ac" &
                " where ac.acno = a.acno" &
                " and scrollid in (select distinct scrollid from dailytransactions d,cashieraccounts ca" &
                " where acno= " & dblAcno & " and d.operator=ca.Cashierid and d.acno=ca.tellerglacno and d.authorised=1  and d.currencycode=a.currencycode and IsNull(d.status,0)=0 and d.crdr in (3,6))" &
                " and a.acno <> " & dblAcno & " and a.authorised=1 and IsNull(a.status,0)=0 and a.type <> 26 ")
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' In the Oracle form the second half matches on tdBatchNumber, as the first half
                ' does, not on scrollid as in the SQL Server form.
                RsSql.Append(" Union All " &
                    "select (select TellerGLAcNo from CashierAccounts where CashierId=a.operator and Currencycode=a.currencycode) as TellerglAcno," &
                    "a.acno,a.crdr,ac.name,ac.CurrencyCode,a.Auto as TrnID ," &
                    " a.BranchCode,a.particulars,a.Amount,'' as Email,a.operator as TellerNo," &
                    " u.Alphacode as useralpha,(select name from accounts where acno= " & dblAcno & ") as TellerGLName," &
                    "(select nvl(OpeningBalance,0) from Accounts Where acno = " & dblAcno & ") as Openingbalance ," &
                    " (select nvl(sum(amount),0) from dailytransactions Where acno = " & dblAcno & " and crdr=6 and authorised=1 and nvl(status,0)=0 " & branch_where & ") as RecFromVault," &
                    " (select nvl(sum(amount),0) from dailytransactions Where acno = " & dblAcno & " and crdr=3 and authorised=1 and nvl(status,0)=0 " & branch_where & ") as PayToVault" &
                    " from dailytransactions a,Accounts ac,Users u" &
                    " where ac.acno = a.acno and a.operator = u.code " &
                    " and tdBatchNumber in (select distinct tdBatchNumber from dailytransactions d,cashieraccounts ca" &
                    " where acno= " & dblAcno & " and d.operator=ca.cashierid and d.acno=ca.tellerglacno and d.authorised=1 and d.currencycode=a.currencycode " &
                    " and nvl(d.status,0)=0 and d.crdr in (3,6)) and a.acno <> " & dblAcno & " and a.authorised=1 and nvl(a.status,0)=0 and a.type <> 26 ")
            End If

            ' Branch filter for the second SELECT, placed after it and before the ORDER BY so it
            ' qualifies that half only.
            If mBranchCode <> HOBRANCHCODE Then
                RsSql.Append(" and a.branchcode = " & mBranchCode)
            End If
            ' The ORDER BY applies to the whole union. Oracle sorts by the output names crdr and
            ' TrnID, while SQL Server refers to a.crdr and a.auto, which TrnID aliases, so both
            ' sort by transaction code, then transaction id.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                RsSql.Append(" order by crdr,TrnID")
            Else
                RsSql.Append(" order by a.crdr,a.auto")
            End If
            ' The SQL is logged only after OpenDataTable returns, so a query that throws is not
            ' logged here.
            Orscroll = OpenDataTable(RsSql.ToString, "", True)
            AddToLog("GetTellerScroll", RsSql.ToString)
            ' No matching transactions means no report: Nothing is returned and blndata is left as
            ' the caller passed it.
            If Not Orscroll.Rows.Count > 0 Then GetTellerScroll = Nothing : Exit Function


            ' Reads the teller GL account's currency code and its account type's AlphaCode,
            ' joining accounttype on both type code and currency. GetIsNullForSQL supplies the
            ' null-function name so one string serves both databases.
            strClause = " select OpeningBalance," & GetIsNullForSQL() & "(a.currencycode,'') as currencycode," & GetIsNullForSQL() & "(at.AlphaCode,0) as  AlphaCode from Accounts a inner join accounttype at" &
            " on a.actype=at.code and a.currencycode =at.currencycode " &
            " Where acno =" & dblAcno & ""

            DsTellerInfo = OpenDataTable(strClause, "", True)

            ' The report's first table takes the scroll rows as its data source; the query's
            ' column aliases must match the fields the template expects.
            objrep.m_Report.Database.Tables(0).SetDataSource(Orscroll)
            Dim formulastring As String

            formulastring = ""
            ' The region date is added to the title only when GetRegionDateString yields a
            ' non-empty string; it is called twice with the same arguments.
            If GetRegionDateString(mWorkingDate, True, 1, "", True) <> "" Then formulastring = " Region Date ( " & GetRegionDateString(mWorkingDate, True, 1, "", True) & " ) "

            ' Header objects are looked up by name in section 1 of PageHeaderArea1. Any exception
            ' here is discarded and the report is still returned, so fields after a failing line
            ' keep their template values.
            Try
                CType(objrep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(1).ReportObjects.Item("txtBrName"), TextObject).Text = gStrRepHeader
                CType(objrep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(1).ReportObjects.Item("RepTitle"), TextObject).Text = "Teller Scroll  AccountNo : " & dblAcno & " and " & "Form as on Date " & mWorkingDate.ToString("dd/MM/yyyy") & "  " & formulastring
                CType(objrep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(1).ReportObjects.Item("UserID"), TextObject).Text = "User Id : " & Userid & "/" & TerminalId
                ' Rows(0) requires the account lookup to have found a row; with none, this throws
                ' and the currency and AlphaCode fields stay unset.
                CType(objrep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(1).ReportObjects.Item("Text1"), TextObject).Text = DsTellerInfo.Rows(0)("currencycode")
                CType(objrep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(1).ReportObjects.Item("Text17"), TextObject).Text = DsTellerInfo.Rows(0)("AlphaCode")

            Catch ex As Exception

            End Try
            ' Reached only after data is bound, so blndata True means the returned document
            ' carries scroll rows.
            blndata = True
            GetTellerScroll = objrep.m_Report
            Exit Function
        Catch ex As Exception
            ' Any other failure, including a failed query, is wrapped with the method and module
            ' names and rethrown.
            Throw LANVOVEXError(ex, "GetTellerScroll", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Routes a scroll request to a specialised builder and returns its report, passing blndata
    ''' ByRef so the chosen builder can set it. Transfer scrolls go to slip-wise clearing booking,
    ''' bank-wise clearing totals or credit clearing. Other scroll types go to the branch-wise
    ''' builder or the general scroll builder. Parameters such as pIncludeOtherBranchChq,
    ''' mOnlyATMVoucher, selectedUserList and the scroll id range reach only the builders that
    ''' accept them.
    ''' </summary>
    Public Function GetTransactionScroll(ByRef blndata As Boolean, ByVal Fromuser As Integer, ByVal touser As Integer, ByVal Fusernm As String, ByVal Tousernm As String, ByVal TrnType As Integer, ByVal DeptStatus As Integer, ByVal DeptSelection As Integer, ByVal DeptVal As Integer, ByVal DeptName As String, ByVal pFromCurrency As String, ByVal pToCurrency As String, ByVal mblnMonthlyScr As Boolean, ByVal mintSortOrder As Object, ByVal mcurStAmt As Decimal, ByVal mcurEnAmt As Decimal, ByVal mdblStAcNo As Double, ByVal mdblEnAcNo As Double, ByVal mlngStRecNo As Double, ByVal mlngEnRecNo As Double, ByVal mintTrnScroll As Short, ByVal mintTerminalNo As Short, ByVal mintDetail As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal Userid As String, ByVal TerminalId As Integer, Optional ByVal mintStoreType As Short = 0, Optional ByVal mvarStDate As Date = Nothing, Optional ByVal mvarEnDate As Date = Nothing, Optional ByVal mstrClgTypeCode As String = "", Optional ByVal intClgType As Short = 0, Optional ByVal mintBooking As Short = 0, Optional ByVal mDateStr As String = "", Optional ByVal mblnBnkWiseTotal As Boolean = False, Optional ByVal mblnAcWise As Boolean = False, Optional ByVal mblnTrnTypeWise As Boolean = False, Optional ByVal mblnBankWise As Boolean = False, Optional ByVal pDayEB As Integer = 0, Optional ByVal pSlipWise As Boolean = False, Optional ByVal pIncludeOtherBranchChq As Boolean = False, Optional ByVal pInclueOtherBr As Boolean = False, Optional ByVal mOnlyATMVoucher As Boolean = False, Optional ByVal sScrollId As Long = 0, Optional ByVal eScrollId As Long = 0, Optional ByVal selectedUserList As String = "") As ReportDocument

        ' No template is loaded into this object; it serves only the fallback return below.
        Dim mobjReport As New clsCallReport

        Try


            If mintTrnScroll = EnumTrnScroll.Transfer Then
                ' For transfer scrolls, slip-wise takes precedence over bank-wise totals; the two
                ' trailing False arguments are fixed here rather than taken from the caller.
                If pSlipWise = True Then
                    GetTransactionScroll = GetSlipClgBooking(blndata, Fromuser, touser, Fusernm, Tousernm, TrnType, DeptStatus, DeptSelection, DeptVal, DeptName, pFromCurrency, pToCurrency, mdblStAcNo, mdblEnAcNo, mcurStAmt, mcurEnAmt, mstrClgTypeCode, intClgType, mblnMonthlyScr, mintBooking, mWorkingDate, mBranchCode, mDateStr, mintSortOrder, mlngStRecNo, mlngEnRecNo, mvarStDate, mvarEnDate, mintStoreType, mintTerminalNo, mintDetail, Userid, TerminalId, mblnTrnTypeWise, mblnBankWise, False, False, pDayEB)
                Else
                    If mblnBnkWiseTotal Then
                        GetTransactionScroll = GetBankWiseClgScroll(blndata, Fromuser, touser, Fusernm, Tousernm, TrnType, DeptStatus, DeptSelection, DeptVal, DeptName, pFromCurrency, pToCurrency, mdblStAcNo, mdblEnAcNo, mcurStAmt, mcurEnAmt, mstrClgTypeCode, intClgType, mblnMonthlyScr, mintBooking, mWorkingDate, mBranchCode, mDateStr, mintSortOrder, mlngStRecNo, mlngEnRecNo, mvarStDate, mvarEnDate, mblnAcWise, mblnTrnTypeWise, mblnBankWise, mintStoreType, mintTerminalNo, mintDetail, Userid, TerminalId, pDayEB)
                    Else
                        ' Reached only with mblnBnkWiseTotal False, so that argument is always
                        ' False in this call; this is the only route that passes
                        ' pIncludeOtherBranchChq.
                        GetTransactionScroll = GetCreditClearing(blndata, Fromuser, touser, Fusernm, Tousernm, TrnType, DeptStatus, DeptSelection, DeptVal, DeptName, pFromCurrency, pToCurrency, mdblStAcNo, mdblEnAcNo, mcurStAmt, mcurEnAmt, mstrClgTypeCode, intClgType, mblnMonthlyScr, mintBooking, mWorkingDate, mBranchCode, mDateStr, mintSortOrder, mlngStRecNo, mlngEnRecNo, mvarStDate, mvarEnDate, mintStoreType, mintTerminalNo, mintDetail, mblnBnkWiseTotal, mblnAcWise, mblnTrnTypeWise, mblnBankWise, False, False, pDayEB, pIncludeOtherBranchChq, pInclueOtherBr, selectedUserList)
                    End If
                End If
            Else
                ' Outside transfer scrolls, bank-wise totals are served only for the BranchWise
                ' scroll type, which also receives the scroll id range.
                If mblnBnkWiseTotal = True And mintTrnScroll = EnumTrnScroll.BranchWise Then
                    GetTransactionScroll = GetScrollBr(blndata, Fromuser, touser, Fusernm, Tousernm, TrnType, DeptStatus, DeptSelection, DeptVal, DeptName, pFromCurrency, pToCurrency, mblnMonthlyScr, mintSortOrder, mcurStAmt, mcurEnAmt, mdblStAcNo, mdblEnAcNo, mlngStRecNo, mlngEnRecNo, mintTrnScroll, mintTerminalNo, mintDetail, mWorkingDate, mBranchCode, mintStoreType, mvarStDate, mvarEnDate, mblnBnkWiseTotal, Userid, TerminalId, pDayEB, sScrollId, eScrollId)
                ElseIf Not mblnBnkWiseTotal Then
                    ' Without bank-wise totals, every non-transfer scroll type, BranchWise
                    ' included, uses GetScroll.
                    GetTransactionScroll = GetScroll(blndata, Fromuser, touser, Fusernm, Tousernm, TrnType, DeptStatus, DeptSelection, DeptVal, DeptName, pFromCurrency, pToCurrency, mblnMonthlyScr, mintSortOrder, mcurStAmt, mcurEnAmt, mdblStAcNo, mdblEnAcNo, mlngStRecNo, mlngEnRecNo, mintTrnScroll, mintTerminalNo, mintDetail, mWorkingDate, mBranchCode, mintStoreType, mvarStDate, mvarEnDate, Userid, TerminalId, pDayEB, pInclueOtherBr, mOnlyATMVoucher, sScrollId, eScrollId, selectedUserList)
                Else
                    ' This branch is taken when bank-wise totals are requested with a scroll type
                    ' other than Transfer or BranchWise. The return is the report object of a
                    ' clsCallReport on which GetReport was never called, and blndata is not
                    ' changed.
                    GetTransactionScroll = mobjReport.m_Report
                End If
            End If

        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError, tagged with the method name and module
            ' name.
            Throw LANVOVEXError(ex, "GetTransactionScroll", g_modName, True)
        End Try
    End Function




End Class
