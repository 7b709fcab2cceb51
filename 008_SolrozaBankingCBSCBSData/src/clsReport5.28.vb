' Builds and runs the account open/close register: one SQL string for the detail rows and a second
' one for per-account-type open and closed counts, then binds both to Crystal report 9002 and its
' "Summary.rpt" subreport. The SQL text is built in stages. A branch restriction fragment is
' computed first and reused in every query part. Separate Oracle and SQL Server text is written
' wherever function names, joins or balance logic differ. Report type, base-type range, risk
' filters and deposit type then add their conditions, and the open register is finally wrapped to
' attach the transaction amount posted on each account's opening date. The report object is
' returned only when the detail query yields rows, and the caller learns this through the ByRef
' flag.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient
Imports System.Text
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns the loaded report, or Nothing when no account qualifies; blnData is set True or
    ''' False to match. pRptType 1 lists openings in the date range, 2 lists closings, and any other
    ''' value (default 3) lists both. FrmBase/ToBase select the base-type range, and both equal to
    ''' CurrentAccount gives the combined current-account layout. A Risk...Type argument of 1
    ''' enables the matching risk-category filter. pDepType 1 or 2 narrows deposit rows to new or
    ''' renewal deposits. mstBrCode/mEndBrCode are used only when running as the head-office branch.
    ''' </summary>
    Public Function getOpenCloseRegister(ByRef blnData As Boolean,
                                  ByVal stAcno As Double,
                                  ByVal EnAcno As Double,
                                  ByVal StDate As Date,
                                  ByVal EnDate As Date,
                                  ByVal FrmBase As Short,
                                  ByVal ToBase As Short,
                                  ByVal mBranchCode As Integer,
                                  ByVal mWorkingDate As Date,
                                  ByVal Userid As String,
                                  ByVal TerminalId As Integer,
                                  Optional ByVal pRptType As Short = 3,
                                  Optional ByVal showsecondDate As Boolean = False,
                                  Optional ByVal mstBrCode As Integer = 0,
                                  Optional ByVal mEndBrCode As Integer = 0,
                                  Optional ByVal RiskcategoryTypeDoc As Short = 0,
                                  Optional ByVal RiskcategoryDoc As Short = 0,
                                  Optional ByVal RiskcategoryTypeTran As Short = 0,
                                  Optional ByVal RiskcategoryTran As Short = 0,
                                  Optional ByVal pDepType As Short = 0) As ReportDocument

        ' mSqlString receives the detail query and mSqlString2 the summary count query; both are
        ' cleared in the Finally block.
        Dim mSqlString As New StringBuilder()
        Dim mSqlString2 As New StringBuilder()
        Dim objDataTab As New DataTable()
        Dim objDataTab2 As New DataTable()
        ' Branch restriction appended to the WHERE clause of every query part. It is left
        ' unassigned for the combined current-account report, and concatenating an unassigned
        ' String in VB adds nothing, so that report has no branch filter.
        Dim strBrCodeWithRst As String
        Dim rptObj As New clsCallReport
        Dim strHead As String
        Dim regDateQuery As String
        Dim regDate As Object
        Dim strRegion As String
        Dim strSQL As String
        Try
            ' Stays empty unless second dates are requested, so by default the select lists carry
            ' no region-date columns at all.
            regDateQuery = ""
            ' The region-date lookup runs only when showsecondDate is True and the report object's
            ' mByteReportType is not 2.
            If showsecondDate And Not rptObj.mByteReportType = 2 Then
                strSQL = "select  regionDate from RegionDateMst where englishdate = '" & GetDateStringForSQL(mWorkingDate, False) & "'"
                ' Looks up the region date that corresponds to the working date; the result is
                ' used only for the heading suffix.
                regDate = ExecuteScalar(strSQL, True)
                ' With no matching row the same three columns are still emitted as constants (flag
                ' 0, empty dates), so the report always receives the same column shape once second
                ' dates are requested.
                If IsNothing(regDate) OrElse IsDBNull(regDate) Then
                    strRegion = ""
                    regDateQuery = "0 as ShowSecondDate,'' as OpeningRegionDate,'' as ClosingRegionDate, "
                Else
                    ' For example, a found value X yields the heading suffix " Region Date ( X )
                    ' ", appended after the date range in the report title.
                    strRegion = " Region Date ( " & regDate & " ) "
                    ' Each detail row converts its own opening and closing dates through
                    ' correlated lookups in RegionDateMst; either column is null when a date has
                    ' no entry there.
                    regDateQuery = "1 as ShowSecondDate, (select  regionDate from RegionDateMst where englishdate = a.Openingdate) as OpeningRegionDate,(select  regionDate from RegionDateMst where englishdate = a.ClosingDate) as ClosingRegionDate, "
                End If
            End If

            ' Both-CurrentAccount selection is handled before the branch test, so head-office and
            ' branch users get the same unrestricted combined report.
            If (FrmBase = BaseTypeEnum.CurrentAccount) And (ToBase = BaseTypeEnum.CurrentAccount) Then 'COMBINED OPENED REPORT

            ElseIf mBranchCode <> HOBRANCHCODE Then
                ' A non-head-office user sees only their own branch. Only accounts whose type has
                ' SubTypeInd null or 0 are included.
                strBrCodeWithRst = "  and a.branchcode = " & CStr(mBranchCode) & " and " & GetIsNullForSQL() & " (c.SubTypeInd,0) =0"
            Else
                ' Head office uses the given branch range. With both optional codes left at 0, the
                ' filter becomes "between 0 and 0", and only branch code 0 matches.
                strBrCodeWithRst = "  and a.branchcode between " & CStr(mstBrCode) & " and " & CStr(mEndBrCode) & " and " & GetIsNullForSQL() & " (c.SubTypeInd,0) =0"
            End If

            ' The Oracle statement must begin with this CTE, because the Oracle select lists read
            ' DrRate from intRateMasterWith instead of using TOP 1. It collects rate type 2 rows
            ' of non-base-type-2 accounts, newest auto first.
            If DBType = DataBaseTypeEnum.Oracle Then
                mSqlString.Append(" WITH intRateMasterWith AS ")
                mSqlString.Append(" (Select rate1,i.acno from intratemaster i,accounts a ")
                mSqlString.Append(" where i.acno=a.acno and a.basetype<>2 and i.ratetype=2 order by auto desc) ")
            End If

            ' Combined current-account layout: a single select over base type 1 with no
            ' AccountMaster join, no risk filters and no deposit union.
            If (FrmBase = BaseTypeEnum.CurrentAccount) And (ToBase = BaseTypeEnum.CurrentAccount) Then
                'COMBINED OPENED REPORT
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' The column order here fixes the report's field layout; the SQL Server text
                    ' below lists the same columns in the same order.
                    mSqlString.Append("select a.BranchCode,a.CustomerNumber,a.Acno,a.Name,a.Openingdate,a.ClosingDate," & regDateQuery & " ")
                    ' Sanctioned amount sums every limit row of the account except status 9 rows,
                    ' and falls back to 0 when none exist.
                    mSqlString.Append(" NVL((select sum(Amount) from LimitAccount where acno=a.acno and NVL(status,0)<>9),0) as SancAmt, ")
                    ' This layout reports the account's opening balance, not a current balance.
                    mSqlString.Append(" a.OpeningBalance as Balance, ")
                    mSqlString.Append(" c.alphacode as acalpha, ")
                    ' Takes a single rate1 row from the CTE for the account (rownum < 2), or 0
                    ' when the account has none.
                    mSqlString.Append(" NVL((select rate1 from intRateMasterWith where acno=a.acno and rownum < 2),0) as DrRate, ")
                    mSqlString.Append(" (Select min(renewaldate) from limitaccount where acno=a.acno) as LimitRenDate,c.CurrencyCode, ")
                    ' Operator and supervisor codes are resolved by scalar subqueries here; the
                    ' SQL Server text gets the same values through outer joins to users.
                    mSqlString.Append(" (select alphacode from users where code=a.Operator) opr,(select alphacode from users where code=a.Supervisor) Sup ")
                    mSqlString.Append(" from accounttype c,Accounts a ")
                    ' Oracle compares currency codes case-insensitively with upper(); the SQL
                    ' Server text compares them directly.
                    mSqlString.Append(" where a.actype=c.code and upper(a.CurrencyCode)=upper(c.CurrencyCode) and a.basetype = 1 ")
                    ' Every current-account report type is first limited to accounts opened in the
                    ' range; the report-type conditions below narrow this further.
                    mSqlString.Append(" and a.openingdate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "' ")
                    mSqlString.Append(" and a.acno between " & stAcno & " and " & EnAcno & " " & strBrCodeWithRst)
                Else

                    mSqlString.Append("select a.BranchCode,a.CustomerNumber,a.Acno,a.Name,a.Openingdate,a.ClosingDate," & regDateQuery & " ")
                    mSqlString.Append(" SancAmt=isnull((select sum(Amount) from LimitAccount where acno=a.acno and IsNull(status,0)<>9),0), ")
                    mSqlString.Append(" a.OpeningBalance As Balance, ")
                    mSqlString.Append(" c.alphacode as acalpha, ")
                    ' TOP 1 with auto descending picks the most recent rate type 2 entry; 0 when
                    ' the account has no such row.
                    mSqlString.Append(" DrRate=isnull((Select top 1 rate1 from intratemaster where acno=a.acno and a.basetype<>2 and ratetype=2 order by auto desc),0), ")
                    mSqlString.Append(" LimitRenDate=(Select min(renewaldate) from limitaccount where acno=a.acno),c.CurrencyCode,op.alphacode as opr,sp.alphacode as sup ")

                    ' Outer joins keep accounts whose operator or supervisor has no users row; the
                    ' names then come back null.
                    mSqlString.Append(" from accounttype c,Accounts a LEFT outer join users op ON a.operator=op.code LEFT outer join users sp ON a.supervisor=sp.code ")
                    mSqlString.Append(" where a.actype=c.code and a.CurrencyCode=c.CurrencyCode and a.basetype = 1 ")
                    mSqlString.Append(" and a.openingdate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "' ")
                    mSqlString.Append(" and a.acno between " & stAcno & " and " & EnAcno & " " & strBrCodeWithRst)
                End If

                ' Report type 1 (open register) repeats the opening-date filter and drops account
                ' type code 0.
                If pRptType = 1 Then
                    mSqlString.Append(" and a.openingdate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "' and c.code >0  ")
                    strHead = "Account Open  Register As On"
                    If (FrmBase = BaseTypeEnum.CurrentAccount) And (ToBase = BaseTypeEnum.CurrentAccount) Then

                    Else
                        ' Wraps the query built so far in a CTE join that adds an Amount column.
                        ' The wrapping and the ORDER BY must come after every filter has been
                        ' appended.
                        Dim strSubQry3 As String = ""

                        strSubQry3 = strSubQry3 & " with monthView as (select sum(amount) Trnamount,TrnDate,Acno" & _
                                " from MonthlyTrnView" & _
                                " where trndate  Between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "'" & _
                                " and Type < 21 and CrDr < 4 and auto > 0 and Status=0 and Authorised=1" & _
                                " group by acno,TrnDate) "

                        strSubQry3 = strSubQry3 & " select a.*,m.Trnamount Amount from (" & _
                                mSqlString.ToString() & ") a left outer join monthView m on" & _
                                " a.OpeningDate = m.TrnDate and a.Acno = m.Acno "

                        ' The builder is emptied only after its text has been copied into
                        ' strSubQry3. Reversing these steps would lose the inner query.
                        mSqlString.Length = 0
                        mSqlString.Append(strSubQry3)
                        mSqlString.Append(" order by a.acno")
                    End If
                ElseIf pRptType = 2 Then
                    ' Close register: status 9 with the closing date in range, on top of the
                    ' opening-date filter already applied to this layout.
                    mSqlString.Append(" and " & GetIsNullForSQL() & "(a.status,0)=9")
                    mSqlString.Append(" and a.ClosingDate Between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "' and c.code >0 ")
                    strHead = "Account Close Register For "
                Else

                    ' Open/close register: opened in range, or closed (status 9) in range. The
                    ' extra OR group repeats the closed-in-range test.
                    mSqlString.Append(" and ((a.openingdate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False))
                    mSqlString.Append("' or (" & GetIsNullForSQL() & "(a.status,0) =9 and a.ClosingDate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "'))")

                    mSqlString.Append(" or (" & GetIsNullForSQL() & "(a.status,0)=9")
                    mSqlString.Append(" and a.ClosingDate Between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "')) and c.code >0  ")
                    strHead = "Account Open/Close Register For "
                End If
SkipAcenoFilter:
                ' For the combined current-account report this heading replaces the one chosen by
                ' pRptType. Every report type here therefore gets the opening-date heading, and
                ' the title assignment at the end still appends the start and end dates after it.
                strHead = "Account Open Register For Opening Date Between " & StDate.ToString("dd/MM/yyyy") & " and " & EnDate.ToString("dd/MM/yyyy") & " As On"
            Else
                ' The open register leaves status 9 limit rows out of the sanctioned sum; the
                ' other report types add every limit row.
                Dim mStatusStr As String = ""
                If pRptType = 1 Then
                    mStatusStr = " and " & GetIsNullForSQL() & "(status,0)<>9"
                End If
                If DBType = DataBaseTypeEnum.Oracle Then
                    mSqlString.Append("select a.BranchCode,a.CustomerNumber,a.Acno,a.Name,a.Openingdate,a.ClosingDate," & regDateQuery & " ")
                    mSqlString.Append(" NVL((select sum(Amount) from LimitAccount where acno=a.acno " & mStatusStr & " ),0) as SancAmt, ")
                    ' The Oracle text always takes the current clear balance from AccountMaster,
                    ' whatever EnDate is.
                    mSqlString.Append(" b.clearbalance as Balance,c.alphacode as acalpha, ")
                    mSqlString.Append(" NVL((select rate1 from intRateMasterWith where acno=a.acno and rownum < 2),0) as DrRate, ")
                    ' Closing operator and supervisor come from the authorised acclosing row
                    ' (status 9). They are null for accounts without one.
                    mSqlString.Append(" (Select min(renewaldate) from limitaccount where acno=a.acno) as LimitRenDate,c.CurrencyCode,op.alphacode as opr,sp.alphacode as sup,acop.alphacode as AcClosingOpr,acsp.alphacode as AcClosingSup ")
                    ' An operation mode of 0 or null prints as 'SINGLY'; otherwise the mode's
                    ' description from GetSubQueryForLangDesc is used, converted with to_char on
                    ' Oracle.
                    mSqlString.Append(" ,case NVL(a.operationmode,0) when 0 then 'SINGLY' else to_char(om.descr) end OMDescr,CT.DEscr CategoryDescr ")

                    mSqlString.Append(" from Accounts a left outer join users op on a.operator=op.code left outer join users sp on a.supervisor=sp.code ")
                    mSqlString.Append(" left outer join acclosing ac on a.acno = ac.acno and ac.isclosingauthorised=1 and ac.status=9 " &
                                        "left outer join users acop on ac.closingoperator=acop.code  left outer join users acsp on ac.closingsupervisor=acsp.code ")
                    ' The category description prefers the row whose LangID matches the current UI
                    ' culture name, upper-cased, and falls back through the null-replacement
                    ' function to the EN-US description. Categories with no EN-US row yield a null
                    ' CategoryDescr.
                    mSqlString.Append(" left outer join (" & GetSubQueryForLangDesc("operationmode", "Descr", "Descr1", "Code") & ") om on a.operationmode = om.code left outer join customer CS on a.CustomerNumber = CS.code " &
                                        "left outer join (SELECT a.code," & _
                                        "" & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr " & _
                                        "FROM Category a " & _
                                        "LEFT OUTER JOIN Category b " & _
                                        "ON a.code=b.code " & _
                                        "AND UPPER(b.LangID)='" & System.Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim.ToUpper() & "' " & _
                                        "WHERE UPPER(a.LangID)='EN-US') CT on CS.category = CT.Code ")
                    ' AccountMaster and accounttype are added with comma joins after the ANSI
                    ' joins, and the WHERE clause below links them. Accounts without an
                    ' AccountMaster row therefore drop out.
                    mSqlString.Append(" ,AccountMaster b,accounttype c  ")
                    ' The base-type range is applied to both the account and its account type, so
                    ' a row must match on both.
                    mSqlString.Append(" where a.actype=c.code and upper(a.CurrencyCode)=upper(c.CurrencyCode) and a.acno=b.acno and a.basetype between " & CStr(FrmBase) & " and " & CStr(ToBase) & "")
                    mSqlString.Append(" and a.acno between " & Val(stAcno) & " and " & Val(EnAcno) & " and  c.basetype between " & CStr(FrmBase) & " and " & CStr(ToBase) & " " & strBrCodeWithRst & " ")

                    ' Document risk filter: with type 1, only accounts whose AccountMaster risk
                    ' category equals RiskcategoryDoc are kept. Any other type value adds no
                    ' filter.
                    If RiskcategoryTypeDoc = 1 Then
                        mSqlString.Append(" and b.RiskcategoryType=1 and b.riskcategory = " & RiskcategoryDoc)
                    End If

                    'TRAN RISK
                    If RiskcategoryTypeTran = 1 Then
                        ' Transaction risk filter works the same way against the tran risk
                        ' columns.
                        mSqlString.Append(" and b.RiskCategoryTypeTran=1 and b.riskcategorytran = " & RiskcategoryTran)
                    End If
                Else
                    mSqlString.Append("select a.BranchCode,a.CustomerNumber,a.Acno,a.Name,a.Openingdate,a.ClosingDate," & regDateQuery & " ")
                    ' SQL Server places acalpha before Balance here. The deposit parts below
                    ' follow the same order, because UNION ALL matches columns by position.
                    mSqlString.Append(" SancAmt=isnull((select sum(Amount) from LimitAccount where acno=a.acno " & mStatusStr & " ),0),c.alphacode as acalpha, ")
                    ' When the report ends on the working date, the live clear balance is used.
                    ' Otherwise the balance as at EnDate is reconstructed from the balances table.
                    If mWorkingDate = EnDate Then
                        mSqlString.Append(" Balance=b.clearbalance, ")
                    Else
                        ' The fallback chain for a past EnDate is: the closing balance recorded on
                        ' EnDate itself; else the opening balance of the first later balances row;
                        ' else the account's OpeningBalance; else 0. For example, with no row on
                        ' EnDate and a next row two days later opening at 500, Balance is 500.
                        mSqlString.Append(" isnull((select min(closingbalance) from balances b where b.trndate " & _
                                            " Between '" & GetDateStringForSQL(EnDate, False) & "' and  '" & _
                                            GetDateStringForSQL(EnDate, False) & "' and b.acno = a.acno), ")
                        mSqlString.Append(" isnull((select top 1 openingbalance from balances b " & _
                                            "where b.trndate > '" & GetDateStringForSQL(EnDate, False) & "' ")
                        mSqlString.Append(" and b.acno = a.acno order by b.trndate), ")
                        mSqlString.Append(" isnull((select Openingbalance from accounts m " & _
                                            "where m.acno = a.acno ),0))) as Balance, ")

                    End If
                    mSqlString.Append(" DrRate=isnull((Select top 1 rate1 from intratemaster where acno=a.acno and a.basetype<>2 and ratetype=2 order by auto desc),0), ")
                    mSqlString.Append(" LimitRenDate=(Select min(renewaldate) from limitaccount where acno=a.acno),c.CurrencyCode,op.alphacode as opr,sp.alphacode as sup,acop.alphacode as AcClosingOpr,acsp.alphacode as AcClosingSup ")
                    ' The constant maturityamount 0 gives this select the same column count as the
                    ' SQL Server deposit parts that follow.
                    mSqlString.Append(" ,case isnull(a.operationmode,0) when 0 then 'SINGLY' else om.descr end OMDescr,CT.DEscr CategoryDescr,0 maturityamount ")
                    mSqlString.Append(" from Accounts a left outer join users op on a.operator=op.code left outer join users sp on a.supervisor=sp.code ")
                    mSqlString.Append(" left outer join acclosing ac on a.acno = ac.acno and ac.isclosingauthorised=1 and ac.status=9 " &
                                        "left outer join users acop on ac.closingoperator=acop.code  left outer join users acsp on ac.closingsupervisor=acsp.code ")
                    mSqlString.Append(" left outer join (" & GetSubQueryForLangDesc("operationmode", "Descr", "Descr1", "Code") & ") om on a.operationmode = om.code left outer join customer CS on a.CustomerNumber = CS.code " &
                                        "left outer join (SELECT a.code," & _
                                        "" & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr " & _
                                        "FROM Category a " & _
                                        "LEFT OUTER JOIN Category b " & _
                                        "ON a.code=b.code " & _
                                        "AND UPPER(b.LangID)='" & System.Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim.ToUpper() & "' " & _
                                        "WHERE UPPER(a.LangID)='EN-US') CT on CS.category = CT.Code ")
                    mSqlString.Append(" ,AccountMaster b,accounttype c  ")
                    ' The SQL Server text compares currency codes as stored, without upper().
                    mSqlString.Append(" where a.actype=c.code and a.CurrencyCode=c.CurrencyCode and a.acno=b.acno and a.basetype between " & FrmBase & " and " & ToBase)
                    mSqlString.Append(" and a.acno between " & Val(stAcno) & " and " & Val(EnAcno) & " and  c.basetype between " & CStr(FrmBase) & " and " & CStr(ToBase) & " " & strBrCodeWithRst & " ")

                    If RiskcategoryTypeDoc = 1 Then
                        mSqlString.Append(" and b.RiskcategoryType=1 and b.riskcategory = " & RiskcategoryDoc)
                    End If

                    'TRAN RISK
                    If RiskcategoryTypeTran = 1 Then
                        mSqlString.Append(" and b.RiskCategoryTypeTran=1 and b.riskcategorytran = " & RiskcategoryTran)
                    End If
                End If
                ' Report-type date conditions apply to the select built above. They are appended
                ' before any UNION ALL, so they do not reach the deposit part.
                If pRptType = 1 Then
                    mSqlString.Append(" and a.openingdate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "' and c.code >0 ")
                ElseIf pRptType = 2 Then
                    mSqlString.Append(" and " & GetIsNullForSQL() & "(a.status,0)=9")
                    mSqlString.Append(" and a.ClosingDate Between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "' and c.code >0 ")
                Else

                    ' Parenthesised so that the later "and c.code > 0" applies to both the opened
                    ' and the closed alternatives.
                    mSqlString.Append(" and ((a.openingdate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False))
                    mSqlString.Append("' or (" & GetIsNullForSQL() & "(a.status,0) =9 and a.ClosingDate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "'))")

                    mSqlString.Append(" or (" & GetIsNullForSQL() & "(a.status,0)=9")
                    mSqlString.Append(" and a.ClosingDate Between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "'))  and c.code >0  ")
                End If
                ' A deposit part is added whenever the base-type range includes Deposit, for
                ' example FrmBase below Deposit and ToBase above it.
                If FrmBase <= BaseTypeEnum.Deposit AndAlso ToBase >= BaseTypeEnum.Deposit Then
                    If DBType = DataBaseTypeEnum.Oracle Then
                        mSqlString.Append(" Union All ")
                        ' The Oracle deposit select mirrors the Oracle main select column for
                        ' column, ending at CategoryDescr, with the account opening balance as
                        ' Balance.
                        mSqlString.Append("select a.BranchCode,a.CustomerNumber,a.Acno,a.Name,a.Openingdate,a.ClosingDate," & regDateQuery & " ")
                        mSqlString.Append(" NVL((select sum(Amount) from LimitAccount where acno=a.acno " & mStatusStr & " ),0) as SancAmt, ")
                        mSqlString.Append("  a.OpeningBalance as Balance , ")
                        mSqlString.Append(" c.alphacode as acalpha, ")
                        mSqlString.Append(" NVL((select rate1 from intRateMasterWith where acno=a.acno and rownum < 2),0) as DrRate, ")
                        mSqlString.Append(" (Select min(renewaldate) from limitaccount where acno=a.acno) as LimitRenDate,c.CurrencyCode,op.alphacode as opr,sp.alphacode as sup,acop.alphacode as AcClosingOpr,acsp.alphacode as AcClosingSup ")
                        mSqlString.Append(" ,case nvl(a.operationmode,0) when 0 then 'SINGLY' else to_char(om.descr) end OMDescr,CT.DEscr CategoryDescr ")

                        mSqlString.Append(" from Accounts a ")

                        ' AccountMaster is joined only when some risk filter type is non-zero. The
                        ' risk conditions go into the inner join's ON clause, so accounts failing
                        ' them, or with no AccountMaster row, are dropped.
                        If RiskcategoryTypeDoc <> 0 OrElse RiskcategoryTypeTran <> 0 Then
                            mSqlString.Append(" inner join accountmaster b on a.acno = b.acno ")

                            If RiskcategoryTypeDoc = 1 Then
                                mSqlString.Append(" and b.RiskcategoryType=1 and b.riskcategory = " & RiskcategoryDoc)
                            End If

                            'TRAN RISK
                            If RiskcategoryTypeTran = 1 Then
                                mSqlString.Append(" and b.RiskCategoryTypeTran=1 and b.riskcategorytran = " & RiskcategoryTran)
                            End If

                        End If

                        mSqlString.Append(" left outer join acclosing ac on a.acno = ac.acno and ac.isclosingauthorised=1 and ac.status=9 " &
                                            "left outer join users acop on ac.closingoperator=acop.code  left outer join users acsp on ac.closingsupervisor=acsp.code ")


                        mSqlString.Append(" left outer join users op on a.operator=op.code left outer join users sp on a.supervisor=sp.code ")

                        mSqlString.Append(" left outer join (" & GetSubQueryForLangDesc("operationmode", "Descr", "Descr1", "Code") & ") om on a.operationmode = om.code left outer join customer CS on a.CustomerNumber = CS.code " &
                                        "left outer join (SELECT a.code," & _
                                        "" & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr " & _
                                        "FROM Category a " & _
                                        "LEFT OUTER JOIN Category b " & _
                                        "ON a.code=b.code " & _
                                        "AND UPPER(b.LangID)='" & System.Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim.ToUpper() & "' " & _
                                        "WHERE UPPER(a.LangID)='EN-US') CT on CS.category = CT.Code ")

                        ' The deposit part requires a DepositMaster row, and its account type is
                        ' fixed to base type 6 regardless of the requested range.
                        mSqlString.Append(" ,accounttype c ,depositmaster d where a.acno=d.acno and  a.actype=c.code " &
                            "and upper(a.CurrencyCode)=upper(c.CurrencyCode)  and a.basetype between " & CStr(FrmBase) & " and " & CStr(ToBase) & " ")
                        mSqlString.Append(" and a.acno between " & Val(stAcno) & " and " & Val(EnAcno) & " and  c.basetype between 6 and 6 " & strBrCodeWithRst & " ")

                    Else
                        ' In deposit-taking banks each DepositMaster receipt becomes its own row.
                        ' The deposit date and closing date take the places of the account dates.
                        If getBankNature() = BankNatureEnum.Deposit_Taking_Banking Then
                            mSqlString.Append(" Union All ")
                            mSqlString.Append("select a.BranchCode,a.CustomerNumber,a.Acno,a.Name,d.depositdate as Openingdate,d.closingdate as ClosingDate," & regDateQuery & " ")
                            ' The unnamed 0 sits in the SancAmt position. Balance is deposit
                            ' amount minus part withdrawals, or 0 once the receipt has status 9.
                            ' For example, 10000 deposited with 2000 withdrawn gives 8000 while
                            ' open.
                            mSqlString.Append(" 0 ,c.alphacode as acalpha,(case d.Status when 9 then 0 else (ISNULL(d.depositamount,0) - ISNULL(d.partwithdrawal,0)) end) as Balance, ")
                            mSqlString.Append(" 0 DrRate, ")
                            mSqlString.Append(" Null LimitRenDate,c.CurrencyCode,op.alphacode as opr,sp.alphacode as sup,acop.alphacode as AcClosingOpr,acsp.alphacode as AcClosingSup ")
                            mSqlString.Append(" ,case isnull(a.operationmode,0) when 0 then 'SINGLY' else om.descr end OMDescr,CT.DEscr CategoryDescr,(case d.Status when 9 then 0 else ISNULL(d.maturityamount,0) end) as maturityamount ")
                            mSqlString.Append(" from Accounts a ")
                            mSqlString.Append(" left outer join users op on a.operator=op.code left outer join users sp on a.supervisor=sp.code  ")
                            mSqlString.Append(" left outer join acclosing ac on a.acno = ac.acno and ac.isclosingauthorised=1 and ac.status=9 " &
                                        "left outer join users acop on ac.closingoperator=acop.code  left outer join users acsp on ac.closingsupervisor=acsp.code ")

                            mSqlString.Append(" left outer join (" & GetSubQueryForLangDesc("operationmode", "Descr", "Descr1", "Code") & ") om on a.operationmode = om.code left outer join customer CS on a.CustomerNumber = CS.code " &
                                                "left outer join (SELECT a.code," & _
                                                "" & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr " & _
                                                "FROM Category a " & _
                                                "LEFT OUTER JOIN Category b " & _
                                                "ON a.code=b.code " & _
                                                "AND UPPER(b.LangID)='" & System.Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim.ToUpper() & "' " & _
                                                "WHERE UPPER(a.LangID)='EN-US') CT on CS.category = CT.Code ")
                            ' Inner join to account type restricted to base type 6 and code above
                            ' 0, so receipts of other or zero-coded types never appear.
                            mSqlString.Append(" inner join accounttype c on a.Actype=c.Code and a.CurrencyCode=c.CurrencyCode and  c.basetype between 6 and 6  and c.code >0 ")
                            mSqlString.Append(" inner join  DepositMaster  d on d.acno = a.acno ")
                            mSqlString.Append(" where a.basetype between 6 and 6 ")
                            mSqlString.Append(" and a.acno between " & Val(stAcno) & " and " & Val(EnAcno) & " " & strBrCodeWithRst)

                            ' Deposit rows are filtered on the receipt's own dates and status, not
                            ' on the account's.
                            Select Case pRptType
                                Case 1
                                    mSqlString.Append(" and d.depositdate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "' ")
                                    ' pDepType 1 keeps receipts with status other than 3 and 9; 2
                                    ' keeps only status 3; any other value keeps all receipts.
                                    If pDepType = 1 Then
                                        'New FD
                                        mSqlString.Append(" and " & GetIsNullForSQL() & "(d.status,0) not in(3,9)")
                                    ElseIf pDepType = 2 Then
                                        'Renewal FD
                                        mSqlString.Append(" and " & GetIsNullForSQL() & "(d.status,0)=3")
                                    End If

                                Case 2
                                    mSqlString.Append(" and " & GetIsNullForSQL() & "(d.status,0)=9")
                                    mSqlString.Append(" and d.ClosingDate Between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "' ")
                                Case Else
                                    ' Here the deposit-type condition binds to the deposit-date
                                    ' test by AND precedence, so receipts closed in range are
                                    ' listed whatever their status history.
                                    mSqlString.Append("  and (d.depositdate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "' ")
                                    If pDepType = 1 Then
                                        'New FD
                                        mSqlString.Append(" and " & GetIsNullForSQL() & "(d.status,0) not in(3,9)")
                                    ElseIf pDepType = 2 Then
                                        'Renewal FD
                                        mSqlString.Append(" and " & GetIsNullForSQL() & "(d.status,0)=3")
                                    End If
                                    mSqlString.Append(" or (" & GetIsNullForSQL() & "(d.status,0) =9 and d.ClosingDate between '" & _
                                                        GetDateStringForSQL(StDate, False) & "' and  '" & _
                                                        GetDateStringForSQL(EnDate, False) & "'))")

                            End Select
                        Else

                            ' Other banks get one row per deposit account. Balance and maturity
                            ' amount are summed over the account's DepositMaster rows, and closed
                            ' receipts count as 0.
                            mSqlString.Append(" Union All ")
                            mSqlString.Append("select a.BranchCode,a.CustomerNumber,a.Acno,a.Name,a.Openingdate,a.ClosingDate," & regDateQuery & " ")
                            mSqlString.Append(" 0 ,c.alphacode as acalpha,d.Balance, ")
                            mSqlString.Append(" 0 DrRate, ")
                            mSqlString.Append(" Null LimitRenDate,c.CurrencyCode,op.alphacode as opr,sp.alphacode as sup,acop.alphacode as AcClosingOpr,acsp.alphacode as AcClosingSup ")
                            mSqlString.Append(" ,case isnull(a.operationmode,0) when 0 then 'SINGLY' else om.descr end OMDescr,CT.DEscr CategoryDescr,d.maturityamount ")
                            mSqlString.Append(" from Accounts a ")
                            mSqlString.Append(" left outer join users op on a.operator=op.code left outer join users sp on a.supervisor=sp.code  ")
                            mSqlString.Append(" left outer join acclosing ac on a.acno = ac.acno and ac.isclosingauthorised=1 and ac.status=9 " &
                                        "left outer join users acop on ac.closingoperator=acop.code  left outer join users acsp on ac.closingsupervisor=acsp.code ")

                            mSqlString.Append(" left outer join (" & GetSubQueryForLangDesc("operationmode", "Descr", "Descr1", "Code") & ") om on a.operationmode = om.code left outer join customer CS on a.CustomerNumber = CS.code " &
                                                "left outer join (SELECT a.code," & _
                                                "" & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr " & _
                                                "FROM Category a " & _
                                                "LEFT OUTER JOIN Category b " & _
                                                "ON a.code=b.code " & _
                                                "AND UPPER(b.LangID)='" & System.Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim.ToUpper() & "' " & _
                                                "WHERE UPPER(a.LangID)='EN-US') CT on CS.category = CT.Code ")
                            mSqlString.Append(" inner join accounttype c on a.Actype=c.Code and a.CurrencyCode=c.CurrencyCode and  c.basetype between 6 and 6  and c.code >0 ")
                            ' Left join to the aggregated subquery, so an account with no
                            ' qualifying receipts still appears with null Balance and
                            ' maturityamount.
                            mSqlString.Append(" left outer join (select d.acno, SUM(case d.Status when 9 then 0 else (ISNULL(d.depositamount,0) - ISNULL(d.partwithdrawal,0)) end) as Balance, SUM(case d.Status when 9 then 0 else ISNULL(d.maturityamount,0) end) as maturityamount from DepositMaster  d inner join accounts a on d.acno = a.acno where ")

                            Select Case pRptType
                                Case 1
                                    ' For the open register the receipt subquery filters on the
                                    ' account opening date, so all receipts of an account opened
                                    ' in range are summed.
                                    mSqlString.Append(" a.openingdate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "' ")
                                Case 2
                                    mSqlString.Append(" " & GetIsNullForSQL() & "(d.status,0)=9")
                                    mSqlString.Append(" and d.ClosingDate Between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "' ")
                                Case Else
                                    mSqlString.Append("  (a.openingdate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False))
                                    mSqlString.Append("' or (" & GetIsNullForSQL() & "(d.status,0) =9 and d.ClosingDate between '" & _
                                                        GetDateStringForSQL(StDate, False) & "' and  '" & _
                                                        GetDateStringForSQL(EnDate, False) & "'))")

                            End Select

                            ' The outer WHERE then applies base type 6, the account range, the
                            ' branch fragment and the account-level report-type conditions.
                            mSqlString.Append(" group by d.acno ) d on a.acno = d.Acno where a.basetype between 6 and 6 ")
                            mSqlString.Append(" and a.acno between " & Val(stAcno) & " and " & Val(EnAcno) & " " & strBrCodeWithRst)

                            Select Case pRptType
                                Case 1
                                    mSqlString.Append(" and a.openingdate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "' ")
                                Case 2
                                    mSqlString.Append(" and " & GetIsNullForSQL() & "(a.status,0)=9")
                                    mSqlString.Append(" and a.ClosingDate Between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "' ")
                                Case Else
                                    mSqlString.Append("  and (a.openingdate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False))
                                    mSqlString.Append("' or (" & GetIsNullForSQL() & "(a.status,0) =9 and a.ClosingDate between '" & _
                                                        GetDateStringForSQL(StDate, False) & "' and  '" & _
                                                        GetDateStringForSQL(EnDate, False) & "'))")
                            End Select

                        End If
                    End If


                End If

                ' Headings for the non-combined layouts are fixed here, after every UNION ALL part
                ' exists.
                Select Case pRptType
                    Case 1
                        strHead = "Account Open  Register As On"
                        If (FrmBase = BaseTypeEnum.CurrentAccount) And (ToBase = BaseTypeEnum.CurrentAccount) Then

                        Else
                            ' The open register wraps the whole union. monthView sums authorised
                            ' status 0 transactions per account and date within the range, under
                            ' the type, CrDr and auto conditions shown. The left join on opening
                            ' date then adds Amount, which stays null when nothing was posted that
                            ' day.
                            Dim strSubQry3 As String = ""

                            strSubQry3 = strSubQry3 & " with monthView as (select sum(amount) Trnamount,TrnDate,Acno" & _
                                    " from MonthlyTrnView" & _
                                    " where trndate  Between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "'" & _
                                    " and Type < 21 and CrDr < 4 and auto > 0 and Status=0 and Authorised=1" & _
                                    " group by acno,TrnDate) "

                            strSubQry3 = strSubQry3 & " select a.*,m.Trnamount Amount from (" & _
                                    mSqlString.ToString() & ") a left outer join monthView m on" & _
                                    " a.OpeningDate = m.TrnDate and a.Acno = m.Acno "

                            ' Copy first, then clear and re-append, as in the current-account
                            ' layout. The ORDER BY is added here, which is why the generic ORDER
                            ' BY below is skipped for report type 1.
                            mSqlString.Length = 0
                            mSqlString.Append(strSubQry3)
                            mSqlString.Append(" order by a.acno")
                        End If
                    Case 2
                        strHead = "Account Close Register For "
                    Case Else
                        strHead = "Account Open/Close Register For "

                End Select
' pDepType only extends the heading; the SQL deposit-type filters were applied above.
SkipAcSelectQry:
                If pDepType = 1 Then
                    strHead = strHead & " New Deposits For "
                ElseIf pDepType = 2 Then
                    strHead = strHead & " Renewal Deposits For "
                End If
            End If

            ' Report types other than 1 get their ORDER BY here, at the very end of the statement,
            ' so it covers the whole union.
            If Not pRptType = 1 Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Oracle orders by the bare column name; SQL Server keeps the a. qualifier.
                    mSqlString.Append(" order by acno")
                Else
                    mSqlString.Append(" order by a.acno")
                End If
            End If
            ' The summary query for the subreport groups by account type, status, opening date and
            ' closing date, so one type can yield several count rows.
            If (FrmBase = BaseTypeEnum.CurrentAccount) And (ToBase = BaseTypeEnum.CurrentAccount) Then 'COMBINED OPENED REPORT

                ' NoofOpen counts the group when status is not 9, or when status 9 carries a
                ' closing date. NoofClos counts it only when status 9 carries a closing date.
                ' Groups that do not qualify get 0 through the null-replacement function.
                mSqlString2.Append(" select distinct c.alphacode ," & GetIsNullForSQL() & "(case  when " & GetIsNullForSQL() & "(a.status,0) <> 9 Or (" & GetIsNullForSQL() & "(a.status,0) = 9 And a.ClosingDate is not null) then Count(a.Acno) end,0) as NoofOpen, " & GetIsNullForSQL() & "(case  when a.status = 9 And (" & GetIsNullForSQL() & "(a.status,0) = 9 And a.ClosingDate is not null) then Count(a.acno) end,0) as NoofClos ,a.status ,a.AcType  ")
                mSqlString2.Append(" from accounttype c,Accounts a LEFT outer join users op ON a.operator=op.code LEFT outer join users sp ON a.supervisor=sp.code ")
                mSqlString2.Append(" where a.actype=c.code and a.CurrencyCode=c.CurrencyCode and a.basetype = 1 ")
                mSqlString2.Append(" and a.openingdate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "' ")
                mSqlString2.Append(" and a.acno between " & stAcno & " and " & EnAcno & " " & strBrCodeWithRst)

                mSqlString2.Append(" Group by  a.AcType,c.Alphacode ,a.status,a.openingdate,a.ClosingDate ")

            Else

                ' In the general layout, closed accounts count as opened only if both opening and
                ' closing dates fall on or after StDate. NoofClos requires status 9 with a closing
                ' date inside the range.
                mSqlString2.Append(" select c.AlphaCode," & GetIsNullForSQL() & "(case  when ((" & GetIsNullForSQL() & "(a.status,0)<>9 ) or (" & GetIsNullForSQL() & "(a.status,0) =9 and (" & GetIsNullForSQL() & "(a.status,0) = 9 And a.ClosingDate is not null) and a.openingdate >= '" & GetDateStringForSQL(StDate, False) & "' and a.ClosingDate >= '" & GetDateStringForSQL(StDate, False) & "')) then Count(a.Acno) end,0) as NoofOpen," & GetIsNullForSQL() & "(case  when a.status = 9 And (" & GetIsNullForSQL() & "(a.status,0) = 9 And a.closingdate is not null and a.ClosingDate Between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "') then Count(a.acno) end,0) as NoofClos,a.status,a.AcType   ")
                mSqlString2.Append(" from Accounts a left outer join users op on a.operator=op.code left outer join users sp on a.supervisor=sp.code ,accounttype c ")
                mSqlString2.Append(" where a.actype=c.code and a.CurrencyCode=c.CurrencyCode and a.basetype between " & CStr(FrmBase) & " and " & CStr(ToBase) & "")
                mSqlString2.Append(" and a.acno between " & Val(stAcno) & " and " & Val(EnAcno) & " and  c.basetype between " & CStr(FrmBase) & " and " & CStr(ToBase) & " " & strBrCodeWithRst & "")


                ' The summary uses the same report-type filters as the account-level detail
                ' conditions, so the counts cover the same accounts.
                If pRptType = 1 Then
                    mSqlString2.Append(" and a.openingdate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "' and c.code >0 ")
                ElseIf pRptType = 2 Then
                    mSqlString2.Append(" and a.ClosingDate Between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "'")
                    mSqlString2.Append(" and " & GetIsNullForSQL() & "(a.status,0)=9")

                Else

                    mSqlString2.Append(" and ((a.openingdate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False))
                    mSqlString2.Append("' or (" & GetIsNullForSQL() & "(a.status,0) =9 and a.ClosingDate between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "'))")

                    mSqlString2.Append(" or (" & GetIsNullForSQL() & "(a.status,0)=9")
                    mSqlString2.Append(" and a.ClosingDate Between '" & GetDateStringForSQL(StDate, False) & "' and  '" & GetDateStringForSQL(EnDate, False) & "')) and c.code >0  ")

                End If
                mSqlString2.Append(" Group by a.AcType,c.Alphacode,a.status,a.openingdate,a.ClosingDate ")

            End If
            ' The detail query runs first and is written to the log; the summary query runs only
            ' when detail rows exist.
            objDataTab = OpenDataTable(mSqlString.ToString(), "", True)
            AddToLog("getOpenCloseRegister", mSqlString.ToString())
            If objDataTab.Rows.Count > 0 Then
                objDataTab2 = OpenDataTable(mSqlString2.ToString(), "", True)
                ' Report 9002 is loaded as a Crystal file. Table 0 of the main report gets the
                ' detail rows, and the "Summary.rpt" subreport gets the counts.
                If rptObj.GetReport(9002, RptFileTypeEnum.CrystalRptFile, True) Then
                    rptObj.m_Report.Database.Tables(0).SetDataSource(objDataTab)
                    rptObj.m_Report.Subreports("Summary.rpt").Database.Tables(0).SetDataSource(objDataTab2)
                    ' Heading and label updates sit in their own Try with an empty Catch. A
                    ' missing text object or formula therefore leaves the report as loaded instead
                    ' of failing the call.
                    Try
                        CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
                        ' Title is the heading, then the start date, " and ", the end date
                        ' (dd/MM/yyyy), then any region-date suffix.
                        CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = strHead & StDate.ToString("dd/MM/yyyy") & " and " & EnDate.ToString("dd/MM/yyyy") & strRegion
                        CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUserId"), TextObject).Text = "User Id : " & Userid & " / " & TerminalId
                        ' Deposit-only ranges set the BASETYPE formula to Deposit and relabel the
                        ' limit and rate columns as deposit amount and credit rate.
                        If (FrmBase = BaseTypeEnum.Deposit) AndAlso (ToBase = BaseTypeEnum.Deposit) Then ' deposit Account
                            rptObj.m_Report.DataDefinition.FormulaFields("BASETYPE").Text = CStr(BaseTypeEnum.Deposit)
                            CType(rptObj.m_Report.ReportDefinition.ReportObjects("lblLimitAmount"), TextObject).Text = "Deposit amount"
                            CType(rptObj.m_Report.ReportDefinition.ReportObjects("lblDrRate"), TextObject).Text = "Cr Rate(%)"
                        ElseIf (FrmBase <= BaseTypeEnum.Deposit) AndAlso (ToBase >= BaseTypeEnum.Deposit) Then
                            rptObj.m_Report.DataDefinition.FormulaFields("BASETYPE").Text = CStr(BaseTypeEnum.Deposit)
                            CType(rptObj.m_Report.ReportDefinition.ReportObjects("lblLimitAmount"), TextObject).Text = "Limit/Deposit amount"
                            CType(rptObj.m_Report.ReportDefinition.ReportObjects("lblDrRate"), TextObject).Text = "Dr/Cr Rate(%)"
                        Else
                            ' Ranges without Deposit set BASETYPE to 0 and keep the limit and
                            ' debit-rate labels.
                            rptObj.m_Report.DataDefinition.FormulaFields("BASETYPE").Text = CStr(0)
                            CType(rptObj.m_Report.ReportDefinition.ReportObjects("lblLimitAmount"), TextObject).Text = "Limit amount"
                            CType(rptObj.m_Report.ReportDefinition.ReportObjects("lblDrRate"), TextObject).Text = "Dr Rate(%)"
                        End If
                    Catch ex As Exception

                    End Try
                End If
                ' The report object is returned with blnData True whenever detail rows exist.
                getOpenCloseRegister = rptObj.m_Report
                blnData = True
            Else
                blnData = False
                ' With no detail rows, neither the summary query nor the report is loaded.
                getOpenCloseRegister = Nothing
            End If

        Catch myex As Exception
            ' Failures from query building, data loading or report loading surface here, rethrown
            ' through LANVOVEXError with the method and module names.
            Throw LANVOVEXError(myex, "getOpenCloseRegister", g_modName, True)

        Finally
            ' Runs on success and on failure; it empties and releases both builders.
            If Not mSqlString Is Nothing Then
                mSqlString.Length = 0
                mSqlString = Nothing
            End If
            If Not mSqlString2 Is Nothing Then
                mSqlString2.Length = 0
                mSqlString2 = Nothing
            End If

        End Try
    End Function

End Class
