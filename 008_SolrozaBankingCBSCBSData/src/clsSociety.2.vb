' Builds a printable party statement for a society account, listing the authorised transactions of
' its member accounts over a date range, for SQL Server or Oracle. GetSocietyPartyStatement works
' in three temporary tables, each filled from the one before: the member account numbers, then
' their raw transactions, then display-ready statement rows. The final rows are read back sorted
' and bound to a loaded report definition whose header fields and grouping formulas are set here.
' The Finally block drops all three tables whether the method returns a report, returns Nothing or
' throws.
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsSociety
    Inherits clsCommon


    ''' <summary>
    ''' Returns the report object with its data bound, or Nothing when there are no rows to print or
    ''' the report definition cannot be loaded; blnData is set True only on the first outcome.
    ''' mInclude adds the society account's own transactions, mNil asks for placeholder rows when
    ''' the period is empty, and mReportOrder picks member-first or date-first grouping.
    ''' </summary>
    Public Function GetSocietyPartyStatement(ByRef blnData As Boolean, ByVal mAcno As Double, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mInclude As Boolean, ByVal mNil As Boolean, ByVal mReportOrder As Integer, _
                                            ByVal mWorkingDate As Date, ByVal mBranchID As Integer, ByVal mUserID As String, ByVal mTerminalID As String _
                                            ) As Object
        Dim mRetVal As Object
        Dim rptHO As New clsCallReport
        Dim rsMain As DataTable
        Dim rsMember As DataTable
        Dim dbQry As String = ""
        Dim mTmpTable As String
        Dim mTmpStmtTable As String
        Dim mTmpPartyTable As String
        Dim retVal As Integer
        Dim dsStatistics As dStatistics
        Dim mLang As String
        mLang = ""
        mTmpTable = ""
        mTmpStmtTable = ""
        mTmpPartyTable = ""


        ' rsMember ends up holding the statement rows bound to the report; rsMain holds only the
        ' society account's own header data.
        rsMember = New DataTable
        rsMain = New DataTable
        ' dsStatistics supplies the lookup tables used to turn sector and purpose codes into text
        ' for the report header.
        dsStatistics = New dStatistics

        Dim cc As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
        mLang = cc.TextInfo.CultureName
        Try
            ' SQL Server names get a leading # so they are session-local temporary tables; Oracle
            ' names are plain, so those tables are real tables that the Finally block must drop.
            If DBType = DataBaseTypeEnum.Oracle Then
                mTmpTable = "SocietyStmt" & Int(Rnd() * 1000000)
                ' The suffix is the account number followed by the unpadded hour, minute and
                ' second. For example, account 1234 at 9:05:07 gives Month1234957.
                mTmpStmtTable = "Month" & mAcno & Now.Hour.ToString & Now.Minute.ToString & Now.Second.ToString
                ' This name depends only on the terminal, so two runs from the same terminal share
                ' it; the drop just below clears any table left behind by an earlier run.
                mTmpPartyTable = "PartyStatement" & Trim(Str(mTerminalID))
            Else
                mTmpTable = "#SocietyStmt" & Int(Rnd() * 1000000)
                mTmpStmtTable = "#Month" & mAcno & Now.Hour.ToString & Now.Minute.ToString & Now.Second.ToString
                mTmpPartyTable = "#PartyStatement" & Trim(Str(mTerminalID))
            End If


            ' Each name is dropped before use so that the SELECT INTO and CREATE TABLE steps below
            ' do not fail because a table with that name already exists.
            DropTableExist(mTmpTable, True)
            DropTableExist(mTmpStmtTable, True)

            DropTableExist(mTmpPartyTable, True)

            mRetVal = Nothing

            If DBType = DataBaseTypeEnum.SQLServer Then
                ' Collects the member accounts. An account matches when its societyacno equals
                ' mAcno, or when its account type has isdirectsociety = 1 and its own acno equals
                ' mAcno. For example, with mAcno 500, account 501 with societyacno 500 matches,
                ' and account 500 itself matches only if its type is flagged direct.
                dbQry = "select Acno,customernumber,name,societyacno  into " & mTmpTable & _
                                     "  from accounts A, accounttype AT where A.Basetype = AT.Basetype and A.Actype = AT.code  and (case when " & _
                                      GetIsNullForSQL() & "(isdirectsociety,0) = 1 then (acno) else (societyacno) end ) = " & mAcno

                retVal = ExecuteQuery(dbQry, False, 180)
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                ' Oracle has no SELECT INTO for new tables, so the table is created with explicit
                ' columns and then filled, with both statements sent in one call.
                dbQry = " CREATE TABLE " & mTmpTable & " (AcNo number(15) ,CustomerNumber number(10),  Name nvarchar2(100),societyacno number(15)); "
                dbQry = dbQry & "INSERT INTO " & mTmpTable & " select Acno,customernumber,name,societyacno   into " & mTmpTable & _
                                     "  from accounts A, accounttype AT  where A.Basetype = AT.Basetype and A.Actype = AT.code   and (case when " & _
                                      GetIsNullForSQL() & "(isdirectsociety,0) = 1  then (acno) else (societyacno) end ) = " & mAcno

                retVal = ExecuteQuery(dbQry, True, 180)
            End If


            If DBType = DataBaseTypeEnum.SQLServer Then
                ' Gathers the members' transactions from both the monthly and daily tables. Only
                ' rows with status 0 or null, authorised, of type 0 to 26 and dated within the
                ' range, inclusive at both ends, are kept. Balance is a constant column on every
                ' row, because this method never computes a running balance.
                dbQry = "Select acno,actype,crdr,particulars,auto,type,trndate,status,authorised,Amount, VoucherNumber, chequenumber, chequedate, operator, supervisor, 9999999999.99 as Balance into " & mTmpStmtTable & _
                                " From MonthlyTransactions d Where " & _
                                GetIsNullForSQL() & "(d.Status,0)=0 And d.Authorised=1 And d.type between 0 and 26 and trndate >= cast('" & GetDateStringForSQL(mFromDate, False) & "' as datetime) and trndate <= cast('" & _
                                GetDateStringForSQL(mToDate, False) & "' as datetime) and d.acno in (select acno from " & mTmpTable & ") "
                dbQry = dbQry & " union all Select acno,actype,crdr,particulars,auto,type,trndate,status,authorised,Amount, VoucherNumber, chequenumber, chequedate, operator, supervisor, 9999999999.99 as Balance From DailyTransactions d Where " & _
                                GetIsNullForSQL() & "(d.Status,0)=0 And d.Authorised=1 And d.type between 0 and 26 and trndate >= cast('" & GetDateStringForSQL(mFromDate, False) & "' as datetime) and trndate <= cast('" & _
                                GetDateStringForSQL(mToDate, False) & "' as datetime) and d.acno in (select acno from " & mTmpTable & ") "
                ' With mInclude, transactions posted directly to the society account are added,
                ' limited to rows whose fritransindicator is 0.
                If mInclude Then '     condictional select statement
                    dbQry = dbQry & " union all Select acno,actype,crdr,particulars,auto,type,trndate,status,authorised,Amount, VoucherNumber, chequenumber, chequedate, operator, supervisor, 9999999999.99 as Balance  From MonthlyTransactions d Where " & _
                                       GetIsNullForSQL() & "(d.Status,0)=0 And d.Authorised=1 And d.type between 0 and 26 and trndate >= cast('" & GetDateStringForSQL(mFromDate, False) & "' as datetime) and trndate <= cast('" & _
                                       GetDateStringForSQL(mToDate, False) & "' as datetime) and fritransindicator=0 and d.acno =" & mAcno & " Union All  select acno,actype,crdr,particulars,auto,type,trndate,status,authorised,Amount, VoucherNumber, chequenumber, chequedate, operator, supervisor, 9999999999.99 as Balance from DailyTransactions d Where " & _
                                       GetIsNullForSQL() & "(d.Status,0)=0 And d.Authorised=1 And d.type between 0 and 26 and fritransindicator=0 and d.acno =" & mAcno

                End If

                retVal = ExecuteQuery(dbQry, False, 180)
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                ' The WHERE 1 = 2 condition makes CREATE TABLE AS SELECT copy only the column
                ' layout and no rows; the INSERT below then fills the table.
                dbQry = "create table " & mTmpStmtTable & " as Select acno,actype,crdr,particulars,auto,type,trndate,status,authorised,Amount,  VoucherNumber, chequenumber, chequedate, operator, supervisor,  9999999999.99 as Balance into " & _
                                mTmpStmtTable & "  From MonthlyTransactions d Where 1 = 2 "
                ExecuteQuery(dbQry, True, 180)

                dbQry = "insert into " & mTmpStmtTable & " Select acno,actype,crdr,particulars,auto,type,  trndate,status,authorised,Amount, VoucherNumber, chequenumber, chequedate,  operator, supervisor, 9999999999.99 as Balance  From MonthlyTransactions d Where " & _
                                GetIsNullForSQL() & "(d.Status,0)=0  And d.Authorised=1 And d.type between 0 and 26  and trndate >= '" & GetDateStringForSQL(mFromDate, False) & "'  and trndate <= '" & _
                                GetDateStringForSQL(mToDate, False) & "'  and d.acno in (select acno from " & mTmpTable & ") "
                dbQry = dbQry & " union all Select acno,actype,crdr,particulars,auto,type,trndate,status,  authorised,Amount, VoucherNumber, chequenumber, chequedate, operator,  supervisor, 9999999999.99 as Balance From DailyTransactions d  Where " & _
                                GetIsNullForSQL() & "(d.Status,0)=0 And d.Authorised=1  And d.type between 0 and 26  and trndate >= '" & GetDateStringForSQL(mFromDate, False) & "'  and trndate <= '" & _
                                GetDateStringForSQL(mToDate, False) & "'  and d.acno in (select acno from " & mTmpTable & ") "
                If mInclude Then
                    dbQry = dbQry & " union all Select acno,actype,crdr,particulars,auto,type,trndate,  status,authorised,Amount, VoucherNumber, chequenumber, chequedate, operator,  supervisor, 9999999999.99 as Balance  From MonthlyTransactions d  Where " & _
                                       GetIsNullForSQL() & " (d.Status,0)=0 And d.Authorised=1  And d.type between 0 and 26  and trndate >= '" & GetDateStringForSQL(mFromDate, False) & "'  and trndate <= '" & _
                                       GetDateStringForSQL(mToDate, False) & "' and fritransindicator=0  and d.acno =" & mAcno & "  Union All   select acno,actype,crdr,particulars,auto,type,trndate,status,authorised,Amount,  VoucherNumber, chequenumber, chequedate, operator, supervisor,  9999999999.99 as Balance from DailyTransactions d  Where " & _
                                       GetIsNullForSQL() & "(d.Status,0)=0 And d.Authorised=1  And d.type between 0 and 26 and fritransindicator=0 and d.acno =" & mAcno
                End If

                retVal = ExecuteQuery(dbQry, True, 180)
            End If


            If DBType = DataBaseTypeEnum.SQLServer Then
                ' Turns each raw transaction into a display row. crdr below 4 gives a "By
                ' <transaction type name> - <particulars>" line, and above 3 gives "To ...". Style
                ' 113 cut to 11 characters leaves the date as "dd mon yyyy". The left joins keep a
                ' transaction even when its account, customer or type row is missing; its text
                ' columns are then null.
                dbQry = "select cast(d.acno as varchar(13)) as acn, toby=case when crdr<4 then 'By '+rtrim(tt.name)+' - '+rtrim(d.particulars) " & _
                       " when crdr>3 then 'To ' +rtrim(tt.name)+' - '+rtrim(d.particulars) end," & _
                       "d.auto,d.acno,d.type, " & _
                       " Convert(Varchar(11),d.trndate,113) As transactiondate," & _
                       "d.Crdr,0 as openingbalance,d.amount,d.chequenumber,d.chequedate," & _
                        "d.operator as opr,d.supervisor as spr, 2 as basetype," & _
                        "a.status,a.closingdate,a.ClosingOperator as operator " & _
                        ",a.ClosingSupervisor as supervisor,a.customernumber,a.name," & _
                        " rtrim(c.resaddress1)+', '+rtrim(c.resaddress2) as Add1," & _
                        " rtrim(c.resaddress3)+', '+rtrim(c.rescity)+'-'+ltrim(str(c.respin)) as Add2," & _
                        " Balance, star='',Cr_Dr = case when " & _
                        " balance < 0 then 'Dr' when balance > 0 then 'Cr' else ' ' end, d.VoucherNumber into " & mTmpPartyTable & _
                        " from " & mTmpStmtTable & " d left outer join accounttype t on t.code=d.actype left outer join accountmaster m" & _
                        " on m.acno=d.acno " & _
                        " left outer join accounts a on a.acno=d.acno left outer join TransactionType tt" & _
                        " on tt.code=d.type left outer join customer c on a.customernumber=c.code " & _
                        " Where " & GetIsNullForSQL() & "(d.status,0)=0 And d.Authorised=1 And d.type between 0 and 25 and " & _
                        " trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & _
                        "' order by d.acno,d.trndate,d.VoucherNumber"


                ' With the constant Balance, the Cr_Dr case above gives 'Cr' on every row built
                ' here.
                retVal = ExecuteQuery(dbQry, False, 180)
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                ' This is the same shape-then-fill pattern as the statement table, using Oracle's
                ' || concatenation and TO_CHAR in place of + and Convert.
                dbQry = " create table " & mTmpPartyTable & " as select cast(d.acno as varchar(13)) as acn,  "
                dbQry &= "case when crdr<4 then 'By '||rtrim(tt.name)||' - '||rtrim(d.particulars)  "
                dbQry &= " when crdr>3 then 'To ' ||rtrim(tt.name)||' - '||rtrim(d.particulars) end AS toby, "
                dbQry &= " d.auto,d.acno,d.type,  "
                dbQry &= " TO_CHAR(d.trndate,'DD MMM YYYY') As transactiondate, "
                dbQry &= " d.Crdr,0 as openingbalance,d.amount,d.chequenumber, "
                dbQry &= "d.chequedate,d.operator as opr,d.supervisor as spr, 2 as basetype, "
                dbQry &= "a.status,a.closingdate,a.ClosingOperator as operator "
                dbQry &= " ,a.ClosingSupervisor as supervisor,a.customernumber,a.name,  "
                dbQry &= " rtrim(c.resaddress1)||', '||rtrim(c.resaddress2) as Add1, "
                dbQry &= " rtrim(c.resaddress3)||', '||rtrim(c.rescity)||'-'||ltrim(TO_CHAR(c.respin)) as Add2,  "
                dbQry &= " Balance, ' ' AS star, case when  "
                dbQry &= " balance < 0 then 'Dr' when balance > 0 then 'Cr' else ' ' end AS Cr_Dr,  "
                dbQry &= " d.VoucherNumber  "
                dbQry &= " from  " & mTmpStmtTable & "  d left outer join accounttype t on t.code=d.actype left outer join accountmaster m on m.acno=d.acno  "
                dbQry &= " left outer join accounts a on a.acno=d.acno left outer join TransactionType tt  "
                dbQry &= " on tt.code=d.type left outer join customer c on a.customernumber=c.code  "
                dbQry &= "where 1 = 2 "
                ExecuteQuery(dbQry, True, 180)

                dbQry = " insert into " & mTmpPartyTable & " select cast(d.acno as varchar(13)) as acn,  "
                dbQry &= "case when crdr<4 then 'By '||rtrim(tt.name)||' - '||rtrim(d.particulars)  "
                dbQry &= " when crdr>3 then 'To ' ||rtrim(tt.name)||' - '||rtrim(d.particulars) end AS toby, "
                dbQry &= " d.auto,d.acno,d.type,  "
                dbQry &= " TO_CHAR(d.trndate,'DD MMM YYYY') As transactiondate, "
                dbQry &= " d.Crdr,0 as openingbalance,d.amount,d.chequenumber, "
                dbQry &= "d.chequedate,d.operator as opr,d.supervisor as spr, 2 as basetype, "
                dbQry &= "a.status,a.closingdate,a.ClosingOperator as operator "
                dbQry &= " ,a.ClosingSupervisor as supervisor,a.customernumber,a.name,  "
                dbQry &= " rtrim(c.resaddress1)||', '||rtrim(c.resaddress2) as Add1, "
                dbQry &= " rtrim(c.resaddress3)||', '||rtrim(c.rescity)||'-'||ltrim(TO_CHAR(c.respin)) as Add2,  "
                dbQry &= " Balance, ' ' AS star, case when  "
                dbQry &= " balance < 0 then 'Dr' when balance > 0 then 'Cr' else ' ' end AS Cr_Dr,  "
                dbQry &= " d.VoucherNumber  "
                dbQry &= " from  " & mTmpStmtTable & "  d left outer join accounttype t on t.code=d.actype left outer join accountmaster m on m.acno=d.acno  "
                dbQry &= " left outer join accounts a on a.acno=d.acno left outer join TransactionType tt  "
                dbQry &= " on tt.code=d.type left outer join customer c on a.customernumber=c.code  "
                dbQry = dbQry & " Where " & GetIsNullForSQL() & "(d.status,0)=0 And d.Authorised=1  And d.type between 0 and 25 and   trndate between '" & _
                        GetDateStringForSQL(mFromDate, False) & "'  and '" & GetDateStringForSQL(mToDate, False) & _
                        "'  order by d.acno,d.trndate,d.VoucherNumber"

                retVal = ExecuteQuery(dbQry, True, 180)
            End If

            If DBType = DataBaseTypeEnum.Oracle Then
                ' transactiondate is stored as text, so it is converted back to a date before
                ' sorting. Sorting the text would put "01 Feb 2020" before "02 Jan 2020". Voucher
                ' number breaks ties within a day.
                rsMember = OpenDataTable("Select * from " & mTmpPartyTable & " order by to_date(transactiondate,'DD MMM YYYY'), vouchernumber ", "", True)
            Else
                rsMember = OpenDataTable("Select * from " & mTmpPartyTable & " order by convert(datetime, transactiondate, 113), vouchernumber ", mTmpPartyTable, False)
            End If

            ' An empty period produces a statement only when mNil is set. In that case one
            ' placeholder row per member account is built instead.
            If (rsMember.Rows.Count = 0) Then


                If mNil = True Then

                    If DBType = DataBaseTypeEnum.SQLServer Then
                        ' Each placeholder row says "No Transaction Since" with the account's last
                        ' operation date, has zero amounts and balance, and is dated at the
                        ' period's end. The inner join to customer leaves out member accounts that
                        ' have no customer record.
                        dbQry = "select cast(m.acno as varchar(13)) as acn,toby= 'No Transaction Since ' + Convert(varchar(11),am.LastOperationDate,113),0 As auto,m.acno,0 As TrnType,'" & _
                                GetDateStringForSQL(mToDate, False) & "' As TransactionDate ,0 As Crdr,0 as openingbalance,cast('0' As Money) As amount, 0 As chequenumber,NULL AS chequedate,'' As opr,'' As spr,2 as basetype,M.status,m.closingdate,'' as operator,'' as supervisor, m.customernumber,m.name, rtrim(c.resaddress1)+', '+rtrim(c.resaddress2) as Add1," & _
                                "rtrim(c.resaddress3)+', '+rtrim(c.rescity)+'-' +ltrim(str(c.respin)) as Add2, 0 as Balance,'' As star , '' As Cr_Dr " & _
                            "from  accounts m left outer join accountmaster am on am.acno = m.acno  Inner join customer c on m.customernumber=c.code " & _
                            " Where m.acno in (select acno from " & mTmpTable & ")"
                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        dbQry = " select cast(m.acno as varchar(13)) as acn, 'No Transaction Since ' ||  "
                        dbQry &= "to_char(am.LastOperationDate,'DD MMM YYYY') AS toby,0 As auto,m.acno,0 As TrnType, "
                        dbQry = dbQry & "'" & GetDateStringForSQL(mToDate, False) & "' As TransactionDate ,0 As Crdr,0 as openingbalance,cast('0' As number(18,2)) As amount, "
                        dbQry &= " 0 As chequenumber,NULL AS chequedate,'' As opr,'' As spr,2 as basetype,M.status,m.closingdate,'' as operator,'' as supervisor, "
                        dbQry &= " m.customernumber,m.name, rtrim(c.resaddress1)||', '||rtrim(c.resaddress2) as Add1, "
                        dbQry &= " rtrim(c.resaddress3)||', '||rtrim(c.rescity)||'-' ||ltrim(to_char(c.respin)) as Add2, "
                        dbQry &= "  0 as Balance,'' As star ,  "
                        dbQry &= " '' As Cr_Dr from  accounts m left outer join accountmaster am on am.acno = m.acno  "
                        dbQry &= " Inner join customer c on m.customernumber=c.code   "
                        dbQry = dbQry & " Where m.acno in (select acno from  " & mTmpTable & " ) "
                    End If

                    ' This clause is appended to the end of the WHERE, so the society account
                    ' itself is also listed when mInclude is set.
                    If mInclude Then
                        dbQry = dbQry & " Or m.Acno = " & mAcno
                    End If


                    ' The empty table is replaced by the placeholder query's result.
                    rsMember.Clear()
                    rsMember = OpenDataTable(dbQry, "", True)
                End If
            End If


            ' The method still finds nothing when mNil is off or no member accounts matched. In
            ' that case it exits with Nothing, and the Finally block still drops the temporary
            ' tables.
            If rsMember.Rows.Count <= 0 Then
                blnData = False
                mRetVal = Nothing
                Exit Function
            End If


            ' Report header fields are filled only after the definition loads; the text objects
            ' are looked up by their names in the report layout.
            If rptHO.GetReport(11001, RptFileTypeEnum.ctRPT, True) = True Then
                CType(rptHO.m_Report.ReportDefinition.ReportObjects("bankbrname"), TextObject).Text = gStrRepHeader
                CType(rptHO.m_Report.ReportDefinition.ReportObjects("text12"), TextObject).Text = "Party Statement For The Period Of " + _
                                                mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")

                ' Header details come from the society account itself, joined to its customer.
                ' Missing statistic codes are read as 0 so the lookups below always receive a
                ' number.
                rsMain = OpenDataTable("select A.AcType,A.Acno," & GetIsNullForSQL() & "(Ac.SubPurpose,0) as SubPurpose," & _
                                              "b.Name,b.Resaddress1,b.Resaddress2,b.Resaddress3,b.Rescity,b.Respin," & GetIsNullForSQL() & "(Ac.PrioritySector,0) as PrioritySector," & GetIsNullForSQL() & "(Ac.SubSector,0) as SubSector," & GetIsNullForSQL() & "(Ac.Purpose,0) as Purpose" & _
                                              " from Accounts a left outer join accountcodes ac on ac.acno = a.acno ,customer b" & _
                                              " where A.Customernumber=b.code and A.Acno=" & mAcno, "", True)

                If rsMain.Rows.Count > 0 Then
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("txtSocAcNo"), TextObject).Text = rsMain.Rows(0).Item("Acno")
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("Text3"), TextObject).Text = rsMain.Rows(0).Item("Name")
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("Text4"), TextObject).Text = rsMain.Rows(0).Item("ResAddress1")
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("text5"), TextObject).Text = rsMain.Rows(0).Item("ResAddress2") & "" & _
                                                                                                    IIf(rsMain.Rows(0).Item("ResAddress2") & "" <> "" And _
                                                                                                    rsMain.Rows(0).Item("ResAddress3") & "" <> "", ",", "") & rsMain.Rows(0).Item("ResAddress3") & ""
                    ' City and PIN are joined with a hyphen only when both are present, following
                    ' the same rule as the address lines.
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("Text6"), TextObject).Text = rsMain.Rows(0).Item("ResCity") & "" & _
                                                                                        IIf(rsMain.Rows(0).Item("ResCity") & "" <> "" And rsMain.Rows(0).Item("ResPIN") & "" <> "", "-", "") & _
                                                                                        rsMain.Rows(0).Item("ResPIN") & ""
                    ' Each stored code is passed to GetStatisticDescr together with the matching
                    ' lookup table from dsStatistics to produce the text shown.
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("txtSector"), TextObject).Text = GetStatisticDescr(rsMain.Rows(0).Item("PrioritySector"), dsStatistics(iEnumClass.spStatictics.spSector))
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("txtSubSect"), TextObject).Text = GetStatisticDescr(rsMain.Rows(0).Item("SubSector"), dsStatistics(iEnumClass.spStatictics.SubSector))
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("txtPurpose"), TextObject).Text = GetStatisticDescr(rsMain.Rows(0).Item("Purpose"), dsStatistics(iEnumClass.spStatictics.Purpose))
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("txtsubPurp"), TextObject).Text = GetStatisticDescr(rsMain.Rows(0).Item("SubPurpose"), dsStatistics(iEnumClass.spStatictics.SubPurpose))
                Else
                    ' If the society account's header row is not found, the report still prints,
                    ' with "N/A" as the name and the other header fields blank.
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("txtSocAcNo"), TextObject).Text = ""
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("Text3"), TextObject).Text = "N/A"
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("Text4"), TextObject).Text = ""
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("text5"), TextObject).Text = ""
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("Text6"), TextObject).Text = ""
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("txtSector"), TextObject).Text = ""
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("txtSubSect"), TextObject).Text = ""
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("txtPurpose"), TextObject).Text = ""
                    CType(rptHO.m_Report.ReportDefinition.ReportObjects("txtsubPurp"), TextObject).Text = ""
                End If

                ' The report's formula fields are set to formula text. With order 1, the report
                ' groups by member account with the group visible, and the member column comes
                ' first. Any other value groups by transaction date, suppresses that group, and
                ' puts the date first.
                If mReportOrder = 1 Then
                    rptHO.m_Report.DataDefinition.FormulaFields("GrpFld1").Text = "{Command.Acno}"
                    rptHO.m_Report.DataDefinition.FormulaFields("SupGrp1").Text = "False"
                    rptHO.m_Report.DataDefinition.FormulaFields("FstCol").Text = "{Command.Acn}"
                    rptHO.m_Report.DataDefinition.FormulaFields("FstColHd").Text = "'Member'"
                    rptHO.m_Report.DataDefinition.FormulaFields("SndCol").Text = "Date({Command.TransactionDate})"
                    rptHO.m_Report.DataDefinition.FormulaFields("SecColHd").Text = "'Date'"
                Else
                    rptHO.m_Report.DataDefinition.FormulaFields("GrpFld1").Text = "{Command.TransactionDate}"
                    rptHO.m_Report.DataDefinition.FormulaFields("SupGrp1").Text = "True"
                    rptHO.m_Report.DataDefinition.FormulaFields("FstCol").Text = "Date({Command.TransactionDate})"
                    rptHO.m_Report.DataDefinition.FormulaFields("FstColHd").Text = "'Date'"
                    rptHO.m_Report.DataDefinition.FormulaFields("SndCol").Text = "{Command.Acn}"
                    rptHO.m_Report.DataDefinition.FormulaFields("SecColHd").Text = "'Member'"
                End If
                ' The sorted statement rows become the data of the report's first table, so the
                ' column names built into the party table must match the report's Command fields.
                rptHO.m_Report.Database.Tables(0).SetDataSource(rsMember)

            Else
                ' If the report definition cannot be loaded, the function returns Nothing and
                ' sets blnData to False.
                blnData = False
                mRetVal = Nothing
                Exit Function
            End If

            blnData = True
            ' Only the local reference to the helper is cleared; the report object it loaded is
            ' still returned through mRetVal.
            mRetVal = rptHO.m_Report
            rptHO = Nothing

            Return mRetVal


        Catch ex As Exception

            ' Errors are passed through LANVOVEXError with g_modName as the module name. The
            ' Finally block below runs before the error reaches the caller.
            Throw LANVOVEXError(ex, "GetSocietyPartyStatement", Me.g_modName, True)
        Finally


            ' The names start as "", so if the failure happened before they were assigned, no drop
            ' is attempted. Each drop runs on success, on early exit and on error, which leaves no
            ' Oracle table behind.
            If mTmpTable <> "" Then
                DropTableExist(mTmpTable, True)
            End If


            If mTmpStmtTable <> "" Then
                DropTableExist(mTmpStmtTable, True)

            End If

            If mTmpPartyTable <> "" Then
                DropTableExist(mTmpPartyTable, True)

            End If
        End Try
    End Function

End Class
