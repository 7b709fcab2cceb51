' Builds SQL over the daily and monthly transaction tables to produce account statements, charge
' and service-tax voucher source rows, deposit voucher lists and today's debit totals. It also
' makes direct updates to turnover, supervisor and locker appropriation fields. Each method builds
' its SQL by string concatenation and picks dialect-specific syntax mostly through DBType or
' GetIsNullForSQL. It then runs the SQL through the inherited OpenDataTable, ExecuteQuery or
' ExecuteScalar. Only the statement method keeps state across steps: it fills a per-terminal
' scratch table, reads it back, and drops it before and after use. Exceptions are wrapped by
' LANVOVEXError with a method name and rethrown, so failures reach callers as exceptions.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums

Partial Public Class dDailytransactions
    Inherits DataCommon

#Region "Get Accounttype specific Statement list for give A/c no Range"

    ''' <summary>
    ''' Returns statement rows for accounts pFromAc to pToAc. When pOnlyNillTrnAc is True it returns
    ''' one placeholder row per account that has no balances entry in the date range. Otherwise it
    ''' returns each authorised transaction joined to its balance-sheet head group. pSubGrp and
    ''' pHeadGrp narrow the result only when they are non-zero, and pHeadGrp is applied only on the
    ''' transaction path.
    ''' </summary>
    Public Function GetStatementListForMultipleAcForBalGroup(ByVal pBranchCode As Integer, ByVal pWorkingDate As Date,
                          ByVal pFromAc As Long, ByVal pToAc As Long, ByVal pFromDate As Date,
                          ByVal pToDate As Date, ByVal pCloseInd As Short, ByVal pOnlyNillTrnAc As Boolean,
                          ByVal pSubGrp As Integer, ByVal pHeadGrp As Integer,
                          ByVal pTerminalId As Integer, ByVal pUserId As String,
                          Optional ByVal mShowSecondDate As Boolean = False) As DataTable

        ' The two group filter strings stay Nothing when their parameter is zero, so concatenating
        ' them adds nothing to the SQL.
        Dim str345CmdStmtTmp, str345CmdHeadGroup, str345CmdBalSubGroup As String
        Dim str345CmdDaily As String
        Dim str345CmdMonthly, str345CmdStmt As String
        str345CmdMonthly = ""
        str345CmdStmt = ""
        Dim dt345Stmt As New DataTable
        Try
            ' The scratch table name is suffixed with the terminal id, which gives each terminal
            ' its own table. SQL Server gets a '#' session temp table, while Oracle gets an
            ' ordinary table created with CREATE TABLE AS.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                str345CmdStmtTmp = "#PartyStmtTemp" & pTerminalId
            Else
                str345CmdStmtTmp = "PartyStmtTemp" & pTerminalId
            End If

            ' Any leftover table from an earlier run is dropped first, because both SELECT INTO
            ' and CREATE TABLE AS fail when the target already exists.
            DropTableExist(str345CmdStmtTmp, True)

            ' The head-group filter targets the alias bm, which exists only in the final select
            ' over BalanceSheetGroupMst.
            If pHeadGrp <> 0 Then
                str345CmdHeadGroup = " and bm.Code = " & pHeadGrp & " "
            End If

            ' The sub-group filter targets the GLPL alias G, which is joined in every inner query
            ' of both paths.
            If pSubGrp <> 0 Then
                str345CmdBalSubGroup = " and G.SubGroupAuto = " & pSubGrp & " "
            End If

            ' Nil-transaction path: selects accounts in the range whose acno has no balances row
            ' with trndate between pFromDate and pToDate. Each one gets a single 'No Transactions'
            ' row dated pToDate, with zero amounts.
            If pOnlyNillTrnAc = True Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' opbal is the opening balance of the first balances row dated after pToDate,
                    ' found by ordering on trndate and keeping ROWNUM 1. If no such row exists, it
                    ' falls back to the account's openingbalance.
                    str345CmdStmt = " Create Table " & str345CmdStmtTmp & " As select a.acno,'" & GetDateStringForSQL(pToDate, False) & "' as tdate,'  ' as trntype," &
                                "'No Transactions' as particulars, 0 as chequenumber, 0 as depositnumber, 0 as crdr, 0 as amount, 0 as recno, 0 as branchcode, " &
                                "a.customernumber as custno,a.name, " &
                                "Nvl((Select * From (select Nvl(openingbalance,0) As OpBal from balances  where trndate>'" & GetDateStringForSQL(pToDate, False) & "' and acno=a.acno order by trndate) Where RowNum = 1),a.openingbalance) opbal, " &
                                " Nvl(a.openingbalance,0) clbal,0 as credit,0 as debit, Nvl(a.openingbalance,0) balance, a.basetype as basetype," &
                                " a.currencycode,at.alphacode,at.code as atype,' ' as ValueDate " &
                                "from accounts a,accounttype at ,GLPL G ,BalanceSheetSubGroupMst bs " &
                                "where a.actype=at.code and a.currencycode=at.currencycode and a.acno not in (select distinct acno from balances where acno between " & pFromAc &
                                " and " & pToAc & " and trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "')  and a.acno between " & pFromAc & " and " & pToAc & " and G.SubGroupAuto = bs.Auto and G.Acno = a.acno " & str345CmdBalSubGroup & " "
                    ' When pCloseInd is 0, accounts with status 9 are left out; any other value
                    ' keeps them.
                    If pCloseInd = 0 Then str345CmdStmt = str345CmdStmt & " and Nvl(a.status,0)<>9"
                    str345CmdStmt = str345CmdStmt & " order by acno"
                Else
                    ' SQL Server form of the same query, using TOP 1 and SELECT ... INTO to create
                    ' the session temp table in one statement.
                    str345CmdStmt = "select a.acno,'" & pToDate & "' as tdate,' ' as trntype," &
                                    "'No Transactions' as particulars,  0 as chequenumber,0 as depositnumber,0 as crdr,0 as amount,0 as recno,0 as branchcode, " &
                                    " a.customernumber as custno,a.name, " &
                                    " opbal=isnull((select top 1 isnull(openingbalance,0) from balances  where trndate>'" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and acno=a.acno order by trndate),a.openingbalance), " &
                                    " clbal=isnull(a.openingbalance,0),0 as credit,0 as debit, " &
                                    " balance=isnull(a.openingbalance,0),a.basetype as basetype, " &
                                    " a.currencycode,at.alphacode,at.code as atype,'' as ValueDate into " & str345CmdStmtTmp &
                                    " from accounts a,accounttype at ,GLPL G ,BalanceSheetSubGroupMst bs  " &
                                    " where a.actype=at.code and a.currencycode=at.currencycode and " &
                                    "   a.acno not in (select distinct acno from balances where acno between " & pFromAc &
                                    " and " & pToAc & " and trndate between '" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "')  and a.acno between " & pFromAc & " and " & pToAc & " and G.SubGroupAuto = bs.Auto and G.Acno = a.acno " & str345CmdBalSubGroup & " "
                    If pCloseInd = 0 Then str345CmdStmt = str345CmdStmt & " and IsNull(a.status,0)<>9"
                    str345CmdStmt = str345CmdStmt & " order by acno"
                End If

                ' The statement runs with a 180-second timeout, and the second argument to
                ' ExecuteQuery differs by database type.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ExecuteQuery(str345CmdStmt, False, 180)
                Else
                    ExecuteQuery(str345CmdStmt, True, 180)
                End If

                ' clbal is first filled from openingbalance and is then overwritten with the
                ' derived opbal, so both columns show the balance carried after pToDate.
                str345CmdStmt = "update " & str345CmdStmtTmp & " set clbal=opbal"
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ExecuteQuery(str345CmdStmt, False, 180)
                Else
                    ExecuteQuery(str345CmdStmt, True, 180)
                End If

                ' The nil path returns the scratch table as it is, without the head-group join.
                str345CmdStmt = "select * from " & str345CmdStmtTmp & " order by acno,tdate,recno"
            Else
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Daily part: authorised rows with status 0 or null, type below 27 or null,
                    ' not collection vouchers, with no date filter. Rows with crdr below 4 fill
                    ' the credit column and rows above 3 fill the debit column. clbal comes from
                    ' accountmaster's clearbalance, then GLPL's, then 0.
                    str345CmdDaily = "Create Table " & str345CmdStmtTmp & " as select d.acno as acno, d.trndate as tdate, " &
                                    "Nvl((select name from transactiontype where code=d.type),'') trntype," &
                                    "d.particulars, d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode," &
                                    "a.name,a.customernumber as custno, " &
                                    " a.openingbalance as opbal,nvl(nvl((select nvl(clearbalance,0) from accountmaster where acno=a.acno),(select nvl(clearbalance,0) from glpl where acno=a.acno)),0) clbal," &
                                    " case when crdr<4 then amount else 0 end credit,case when crdr>3 then amount else 0 end debit," &
                                    "nvl(a.openingbalance,0) balance,a.basetype as basetype, " &
                                    " a.currencycode,at.alphacode,at.code as atype,d.ValueDate,br.alphacode as bralpha ,g.SubGroupAuto,bs.Descr as BalSubName,bs.GroupId " &
                                    " from dailytransactions d,accounts a,accounttype at,branchmaster br ,GLPL G ,BalanceSheetSubGroupMst bs  " &
                                    " where d.branchcode=br.code and a.actype=at.code and a.currencycode=at.currencycode and d.acno=a.acno and d.authorised=1 and nvl(d.status,0)=0" &
                                    " and (d.type<27 or d.type is null)  and d.acno between " & pFromAc & " and " & pToAc & " and d.vouchertype<>" & Enums.EnumClass.TransactionCodesEnum.CollectionTypeTrn & " and G.SubGroupAuto = bs.Auto and G.Acno = a.acno " & str345CmdBalSubGroup & ""
                Else
                    str345CmdDaily = "select d.acno as acno,d.trndate as tdate,trntype=isnull((select name from transactiontype where code=d.type),'')," &
                                        "d.particulars,  d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode,a.name,a.customernumber as custno, " &
                                        " a.openingbalance as opbal,clbal=isnull(isnull((select isnull(clearbalance,0) from accountmaster where acno=a.acno),(select isnull(clearbalance,0) from glpl where acno=a.acno)),0), " &
                                        " credit=case when crdr<4 then amount else 0 end,debit=case when crdr>3 then amount else 0 end," &
                                        "balance=isnull(a.openingbalance,0),a.basetype as basetype, " &
                                        " a.currencycode,at.alphacode,at.code as atype,d.ValueDate,br.alphacode as bralpha ,g.SubGroupAuto,bs.Descr as BalSubName,bs.GroupId into " & str345CmdStmtTmp &
                                        " from dailytransactions d,accounts a,accounttype at,branchmaster br ,GLPL G ,BalanceSheetSubGroupMst bs  " &
                                        " where d.branchcode=br.code and a.actype=at.code and a.currencycode=at.currencycode and d.acno=a.acno and d.authorised=1 and IsNull(d.status,0)=0" &
                                        " and (d.type<27 or d.type is null)  and d.acno between " & pFromAc & " and " & pToAc & " and d.vouchertype<>" & Enums.EnumClass.TransactionCodesEnum.CollectionTypeTrn & " and G.SubGroupAuto = bs.Auto and G.Acno = a.acno " & str345CmdBalSubGroup & ""
                End If


                ' The status 9 exclusion is appended after the dialect branch, so it applies to
                ' either form of the daily query.
                If pCloseInd = 0 Then str345CmdDaily = str345CmdDaily & " and " & GetIsNullForSQL() & "(a.status,0)<>9"

                ' The branch restriction is added only when either account bound exceeds its
                ' threshold and pBranchCode is not 9999.
                If pFromAc > 9999001000000.0 Or pToAc > 999900100000.0 Then
                    If pBranchCode <> 9999 Then str345CmdDaily = str345CmdDaily & " and d.branchcode=" & pBranchCode
                End If

                ' The monthly part is built only when the range starts or ends before the working
                ' date. Unlike the daily part, it is restricted to trndate between pFromDate and
                ' pToDate, and opbal and clbal come from the transaction row itself.
                If pFromDate < pWorkingDate Or pToDate < pWorkingDate Then
                    str345CmdMonthly = " select m.acno as acno,m.trndate as tdate," & GetIsNullForSQL() & "((select name from transactiontype where code=m.type),'') trntype, " &
                                    " m.particulars, m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode,a.name,a.customernumber as custno, " &
                                    " m.openingbalance as opbal,m.closingbalance as clbal, " &
                                    " case when crdr<4 then amount else 0 end credit, case when crdr>3 then amount else 0 end debit,  " &
                                    GetIsNullForSQL() & "(a.openingbalance,0) balance,a.basetype as basetype, " &
                                    " a.currencycode,at.alphacode,at.code as atype,m.ValueDate,br.alphacode as bralpha ,g.SubGroupAuto,bs.Descr as BalSubName,bs.GroupId "

                    ' The monthly query becomes the table-creating statement only when neither
                    ' bound equals the working date. Otherwise the daily query owns the INTO or
                    ' CREATE clause and the monthly rows are appended to it.
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        If pFromDate <> pWorkingDate And pToDate <> pWorkingDate Then
                            str345CmdMonthly = " Create Table " & str345CmdStmtTmp & " As " & str345CmdMonthly
                        End If
                    Else
                        If pFromDate <> pWorkingDate And pToDate <> pWorkingDate Then
                            str345CmdMonthly = str345CmdMonthly & " into " & str345CmdStmtTmp
                        End If
                    End If

                    str345CmdMonthly = str345CmdMonthly & " from monthlytransactions m,accounts a,accounttype at,branchmaster br ,GLPL G ,BalanceSheetSubGroupMst bs  " &
                                    " where m.branchcode=br.code  and  a.actype=at.code and a.currencycode=at.currencycode and m.acno=a.acno and m.authorised=1 and " & GetIsNullForSQL() & "(m.status,0)=0" &
                                    " and (m.type<27 or m.type is null)  and m.acno between " & pFromAc & " and " & pToAc & " and m.vouchertype<>" & Enums.EnumClass.TransactionCodesEnum.CollectionTypeTrn &
                                    " and m.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' " &
                                    " and G.SubGroupAuto = bs.Auto and G.Acno = a.acno " & str345CmdBalSubGroup & " "

                    If pCloseInd = 0 Then str345CmdMonthly = str345CmdMonthly & " and " & GetIsNullForSQL() & " (a.status,0)<>9"

                    If pFromAc > 9999001000000.0 Or pToAc > 999900100000.0 Then
                        If pBranchCode <> 9999 Then str345CmdMonthly = str345CmdMonthly & " and m.branchcode=" & pBranchCode
                    End If

                End If

                ' A range lying entirely on the working date reads only daily transactions, and
                ' the monthly text is cleared.
                If pFromDate = pWorkingDate And pToDate = pWorkingDate Then
                    str345CmdStmt = str345CmdDaily
                    str345CmdMonthly = ""
                End If
                ' Example: working date is the 10th, range is the 1st to the 10th. The daily
                ' query, carrying INTO, is chosen here and the monthly rows for the 1st to the
                ' 10th are joined below with UNION ALL. When both bounds are before the working
                ' date, str345CmdStmt is still empty, so the monthly query alone is used.
                If pFromDate < pWorkingDate And pToDate = pWorkingDate Then
                    str345CmdStmt = str345CmdDaily
                End If

                ' UNION ALL keeps duplicate rows, and both selects list the same columns in the
                ' same order, as the union requires.
                If (str345CmdMonthly <> "") Then
                    If (str345CmdStmt <> "") Then
                        str345CmdStmt = str345CmdStmt & " UNION ALL " & str345CmdMonthly
                    Else
                        str345CmdStmt = str345CmdMonthly
                    End If
                End If

                ' This single statement both fills the scratch table and sorts the rows by
                ' account, date and record number.
                str345CmdStmt = str345CmdStmt & " order by acno,tdate,recno "
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ExecuteQuery(str345CmdStmt, False, 180)
                Else
                    ExecuteQuery(str345CmdStmt, True, 180)
                End If

                ' The final select reads the scratch table back, adding the head group code and
                ' description by matching BalanceSheetGroupMst.Code to the row's GroupId.
                str345CmdStmt = " select Bm.Code, bm.Descr as HeadName , t.acno, t.trntype, t.particulars, t.chequenumber, t.depositnumber, t.crdr, " &
                 "  t.amount,t.recno, t.branchcode, t.name, t.custno, t.opbal, t.clbal, t.credit, t.debit, t.balance, " &
                 " t.basetype, t.currencycode, t.alphacode, t.atype, t.bralpha, t.SubGroupAuto, t.BalSubName, t.GroupId "


                ' With mShowSecondDate, tdate and ValueDate are replaced by the RegionDate whose
                ' Englishdate matches. A date with no match comes back as null.
                If (mShowSecondDate) Then
                    str345CmdStmt = str345CmdStmt & " , (Select RegionDate from RegionDateMst where Englishdate = t.tdate) as tdate "
                    str345CmdStmt = str345CmdStmt & " , (Select RegionDate from RegionDateMst where Englishdate = t.ValueDate) as ValueDate "
                Else
                    str345CmdStmt = str345CmdStmt & " , t.tdate, t.ValueDate "
                End If

                ' str345CmdHeadGroup applies here because bm is defined only in this query.
                str345CmdStmt = str345CmdStmt & " from BalanceSheetGroupMst Bm," & str345CmdStmtTmp & " t " &
                                " where Bm.Code = t.GroupId " & str345CmdHeadGroup &
                                " Order by acno "
            End If

            ' Both paths meet here: str345CmdStmt holds either the nil-path select or the grouped
            ' select, and its result is the returned table.
            dt345Stmt = OpenDataTable(str345CmdStmt, TableName, True)

            Return dt345Stmt
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetStatementListForMultipleAcForBalGroup", g_modName, True)
        Finally
            ' Finally drops the scratch table on success and on failure, so the next call from the
            ' same terminal starts clean.
            If str345CmdStmtTmp.Trim <> "" Then
                DropTableExist(str345CmdStmtTmp, True)
            End If
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Returns, for each GLPL account with Allowcharges set and each branch, the net of today's
    ''' daily transactions, together with the account name and its ChargesPlAc. Only accounts with a
    ''' status other than 9 and basetype 1 are included.
    ''' </summary>
    Public Function GetDataForGenerateChargesPLVoucherToPLAc() As DataTable
        Dim dtData As DataTable = Nothing
        Dim str18CmdSelect As String
        Try

            ' The inner union gives one credit row (crdr below 4) and one debit row (crdr above 3)
            ' per account and branch, each padded with a zero in the other column. The outer group
            ' then subtracts. Example: credits 500 and debits 200 give Amount 300, and Auto is the
            ' highest auto seen on either side. Only status 0 rows with type below 21 are counted.
            str18CmdSelect = "select d.*,a.name,g.ChargesPlAc from  " _
            & " (select max(a.auto) as Auto,a.branchcode, a.acno,sum(a.totalCr)-sum(a.totalDr) as Amount from " _
            & " (select  g.Acno,d.Branchcode, max(d.Auto) as Auto,sum(amount) as TotalCr,0 as totalDr from dailytransactions d,glpl g " _
            & " where(d.acno = g.acno And " & GetIsNullForSQL() & "(g.Allowcharges, 0) = 1)  and d.status = 0 and d.crdr < 4 and d.type <21  group by g.acno,d.branchcode " _
            & " union all select g.acno,d.branchcode,max(d.Auto) as Auto,0 as totalCr,sum(amount) as TotalDr  from dailytransactions d,glpl g" _
            & " where d.acno=g.acno and " & GetIsNullForSQL() & "(g.Allowcharges,0)=1 and d.status = 0 and d.crdr > 3  " _
            & " and d.type <21  group by g.acno,d.branchcode) a group by a.acno,a.branchcode" _
            & " ) d,  glpl g,accounts a where a.acno=d.acno and a.acno=g.acno and a.status <> 9  and a.basetype = 1 " _
            & " and Allowcharges = 1 "

            ' The result is returned as it comes; an account with no qualifying transactions
            ' simply has no row.
            dtData = OpenDataTable(str18CmdSelect, dtData, "", True)

            GetDataForGenerateChargesPLVoucherToPLAc = dtData
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForGenerateChargesPLVoucherToPLAc", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' CDate raises an error when pWorkingdate cannot be converted. The catch block then
    ''' rethrows it through LANVOVEXError.
    ''' </summary>
    Public Function GetDataToCreateStaxApplyLogForDirectGLVoucher(ByVal pWorkingdate As Object, ByVal pGLPL As Short) As DataTable
        Dim dtData As DataTable = Nothing
        Dim str18CmdSelect As String
        Try
            ' When pGLPL is 1, accounts need both Allowcharges and STaxApplicable and actype 1.
            ' Results are grouped by account, branch and TrnDate. Accounts already logged in
            ' staxapplylog for the working date are excluded at both levels, so running it again
            ' on the same day does not select them again.
            If pGLPL = 1 Then
                str18CmdSelect = "select d.*,g.STaxApplicable ," & GetIsNullForSQL() & "(g.StaxPattern,0) as StaxPattern from   " _
                 & " (select max(a.auto) as Auto,a.branchcode,a.TrnDate, a.acno,sum(a.totalCr)-sum(a.totalDr) as Amount from  " _
                 & " (select  g.Acno,d.Branchcode, TrnDate,max(d.Auto) as Auto,sum(amount) as TotalCr,0 as totalDr from dailytransactions d,glpl g where d.acno=g.acno and " & GetIsNullForSQL() & "(g.Allowcharges,0)=1 and " & GetIsNullForSQL() & "(g.STaxApplicable,0)=1 and d.status = 0 and d.crdr < 4 and d.type <21 and d.Acno not in(select PartyAcNo from staxapplylog where refdate ='" & GetDateStringForSQL(CDate(pWorkingdate), False) & "') group by g.acno,TrnDate,d.branchcode  " _
                 & " union all select g.acno,d.branchcode,TrnDate,max(d.Auto) as Auto,0 as totalCr,sum(amount) as TotalDr from dailytransactions d,glpl g" _
                 & " where d.acno=g.acno and " & GetIsNullForSQL() & "(g.Allowcharges,0)=1 and " & GetIsNullForSQL() & "(g.STaxApplicable,0)=1 and d.status = 0 and d.crdr > 3 and d.type <21  and d.Acno not in(select PartyAcNo from staxapplylog where refdate ='" & GetDateStringForSQL(CDate(pWorkingdate), False) & "') group by g.acno,TrnDate,d.branchcode) a " _
                 & " group by a.acno,a.TrnDate,a.branchcode ) d,  glpl g,accounts a where a.acno=d.acno and a.acno=g.acno and a.status <> 9  and a.actype = 1 and a.basetype = 1  and " & GetIsNullForSQL() & "(g.Allowcharges,0)=1  and " & GetIsNullForSQL() & "(g.STaxApplicable,0)=1  and d.Acno not in(select PartyAcNo from staxapplylog where refdate ='" & GetDateStringForSQL(CDate(pWorkingdate), False) & "') "
            Else
                ' For any other pGLPL value, only STaxApplicable is required and actype must be 2.
                ' StaxPattern is returned as it is, without the null-to-zero wrapper used above.
                str18CmdSelect = "select d.*,g.STaxApplicable ,g.StaxPattern from   " _
                 & " (select max(a.auto) as Auto,a.branchcode,a.TrnDate, a.acno,sum(a.totalCr)-sum(a.totalDr) as Amount from  " _
                 & " (select  g.Acno,d.Branchcode, TrnDate,max(d.Auto) as Auto,sum(amount) as TotalCr,0 as totalDr from dailytransactions d,glpl g where d.acno=g.acno and " & GetIsNullForSQL() & "(g.STaxApplicable,0)=1 and d.status = 0 and d.crdr < 4 and d.type <21 and d.Acno not in(select PartyAcNo from staxapplylog where refdate ='" & GetDateStringForSQL(CDate(pWorkingdate), False) & "') group by g.acno,TrnDate,d.branchcode  " _
                 & " union all select g.acno,d.branchcode,TrnDate,max(d.Auto) as Auto,0 as totalCr,sum(amount) as TotalDr from dailytransactions d,glpl g" _
                 & " where d.acno=g.acno and " & GetIsNullForSQL() & "(g.STaxApplicable,0)=1 and d.status = 0 and d.crdr > 3 and d.type <21 and d.Acno not in(select PartyAcNo from staxapplylog where refdate ='" & GetDateStringForSQL(CDate(pWorkingdate), False) & "') group by g.acno,TrnDate,d.branchcode) a " _
                 & " group by a.acno,a.TrnDate,a.branchcode ) d,  glpl g,accounts a where a.acno=d.acno and a.acno=g.acno and a.status <> 9 and a.basetype = 1  and a.actype = 2  and " & GetIsNullForSQL() & "(g.STaxApplicable,0)=1   and d.Acno not in(select PartyAcNo from staxapplylog where refdate ='" & GetDateStringForSQL(CDate(pWorkingdate), False) & "') "
            End If

            ' The credit-minus-debit netting works the same way as in
            ' GetDataForGenerateChargesPLVoucherToPLAc, with one row per account, branch and
            ' transaction date.
            dtData = OpenDataTable(str18CmdSelect, dtData, "", True)

            GetDataToCreateStaxApplyLogForDirectGLVoucher = dtData
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataToCreateStaxApplyLogForDirectGLVoucher", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the authorised daily transactions for one account and deposit number whose status is 0
    ''' or null.
    ''' </summary>
    Public Function GetListOfDepositVouchres(ByVal pdblAcNo As Double, ByVal pDepNo As Integer) As DataTable
        Dim dtData As DataTable = Nothing
        Dim str54CmdSelect As String
        Try
            ' The column list comes from dbHelper.GetSelectQuery for DailyTransactions, and the
            ' WHERE clause is appended to it.
            str54CmdSelect = dbHelper.GetSelectQuery("DailyTransactions") _
            & " where AcNo = " & pdblAcNo & " and DepositNumber = " & pDepNo _
            & " and " & GetIsNullForSQL() & "(Status,0) = 0  and authorised = 1 "
            dtData = OpenDataTable(str54CmdSelect, TableName, True)

            GetListOfDepositVouchres = dtData
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetListOfDepositVouchres", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' Sums today's authorised, status 0 transactions with CrDr exactly 4 for one account.
    ''' </summary>
    Public Function GetTodaysDebitByCash(ByVal pAcNo As Long) As Decimal
        Dim dblDebit As Object
        GetTodaysDebitByCash = 0
        Dim sCmdSelect As String
        Try
            ' The null wrapper around SUM makes the query return 0 instead of null when no rows
            ' match.
            sCmdSelect = "SELECT " & GetIsNullForSQL() & "(SUM(Amount),0) FROM DailyTransactions WHERE AcNo=" & pAcNo & " AND Status=0 AND Authorised=1 AND CrDr=4 "
            dblDebit = ExecuteScalar(sCmdSelect, True)
            ' The DBNull check also covers a null scalar; the Object is converted to Decimal
            ' implicitly under Option Strict Off.
            If Not IsDBNull(dblDebit) Then GetTodaysDebitByCash = dblDebit
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTodaysDebitByCash", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same sum as GetTodaysDebitByCash but over every CrDr above 3, so cash debits are included in
    ''' this total.
    ''' </summary>
    Public Function GetTodaysDebit(ByVal pAcNo As Long) As Decimal
        Dim dblDebit As Object
        GetTodaysDebit = 0
        Dim sCmdSelect As String
        Try
            ' Rows with status other than 0 or not authorised are left out of the total.
            sCmdSelect = "SELECT " & GetIsNullForSQL() & "(SUM(Amount),0) FROM DailyTransactions WHERE AcNo=" & pAcNo & " AND Status=0 AND Authorised=1 AND CrDr>3 "
            dblDebit = ExecuteScalar(sCmdSelect, True)
            If Not IsDBNull(dblDebit) Then GetTodaysDebit = dblDebit
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTodaysDebit", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Adds pAmount to the account's WeeklyDrTurnOver, treating a null turnover as 0.
    ''' </summary>
    Public Function UpdateWeeklyDrTurnOver(ByVal pAcNo As Long, ByVal pAmount As Decimal) As Boolean
        Dim str332CmdUpdate As String
        UpdateWeeklyDrTurnOver = False
        Try
            ' The amount is added on the server, so the stored value is incremented rather than
            ' replaced.
            str332CmdUpdate = "UPDATE AccountMaster SET WeeklyDrTurnOver=" & GetIsNullForSQL() & "(WeeklyDrTurnOver,0) + " & pAmount & " WHERE AcNo=" & pAcNo
            ExecuteQuery(str332CmdUpdate, True, 180)
            ' Failures are rethrown in the Catch block, so callers receive either True or an
            ' exception.
            UpdateWeeklyDrTurnOver = True
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "UpdateWeeklyDrTurnOver", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Stamps the supervisor, and optionally the authorisation node, on the daily transactions
    ''' matching a transaction code and TD batch number.
    ''' </summary>
    Public Function UpdateSprDetailsForValidTrnWithTD(ByVal pBranchId As Integer, ByVal pTrnDate As Date, ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer, ByVal lngTdBatchNumber As Long) As Boolean
        Dim str332CmdUpdate As String
        Try
            ' The authorisation node is written only when pAuthoNode is positive; otherwise the
            ' existing value is left as it is.
            If pAuthoNode > 0 Then
                str332CmdUpdate = "update dailytransactions set supervisor=" & pSpr & ",authorisationnode=" & pAuthoNode
            Else
                str332CmdUpdate = "update dailytransactions set supervisor=" & pSpr
            End If
            ' pBranchId is matched against the transactioncode column, and every row in the batch
            ' is updated together.
            str332CmdUpdate = str332CmdUpdate & " where transactioncode=" & pBranchId & " and tdbatchnumber = " & lngTdBatchNumber

            ExecuteQuery(str332CmdUpdate, True, 180)
            UpdateSprDetailsForValidTrnWithTD = True
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetValidTransListForSprMarking", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Adds an appropriation amount and sets the appropriation date on the locker itself and on its
    ''' locker account.
    ''' </summary>
    Public Function UpdateLockerApproDetails(ByVal pBranchId As Integer, ByVal pAcno As Double,
                                             ByVal pLockerType As String, ByVal pLockerNo As Integer,
                                             ByVal pApproAmount As Decimal, ByVal pApproDate As Object) As Boolean
        Dim str332CmdUpdate As String = ""
        Try
            ' The locker row is matched on branch, trimmed locker type (with single quotes
            ' doubled) and number, and only when its status is 1. CDate throws if pApproDate
            ' cannot be converted.
            str332CmdUpdate = "update locker set appropriationamount=isnull(appropriationamount,0) + " & pApproAmount &
                                    ", appropriationdate='" & GetDateStringForSQL(CDate(pApproDate), False) & "' where branchcode=" & pBranchId &
                                    " and lockertype='" & pLockerType.Trim.Replace("'", "''") & "' and lockernumber=" & pLockerNo & " and status=1"
            ExecuteQuery(str332CmdUpdate, True, 180)

            ' The locker account is matched by acno alone, and its amount is incremented the same
            ' way, with null treated as 0.
            str332CmdUpdate = "update lockeraccount set appropriationamount=isnull(appropriationamount,0) + " & pApproAmount &
                                    ", appropriationdate='" & GetDateStringForSQL(CDate(pApproDate), False) & "' where acno=" & pAcno
            ExecuteQuery(str332CmdUpdate, True, 180)
            UpdateLockerApproDetails = True
        Catch Ex As Exception

            Throw LANVOVEXError(Ex, "UpdateLockerApproDetails", g_modName, True)
        End Try
    End Function

End Class
