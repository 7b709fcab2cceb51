' Builds the data tables behind account certificates: interest credited over a date range, and
' fixed-deposit balances as of a given date. Each function puts together a SQL string that embeds
' its account range, branch and dates as literals, runs it through OpenDataTable and rethrows any
' failure wrapped by LANVOVEXError. The two deposit functions work in two stages. A first query
' writes per-account rows into a scratch table: a uniquely named real table on Oracle, or the
' session's #FDBALCER temp table otherwise. A second query joins that table to customer and
' account type data, and the Finally block then drops the table or closes the connection.
Imports Solroza.Banking.CBS.Enums

Imports Solroza.Banking.CBS.CBSProcess

Partial Public Class dPRTProcess
    Inherits clsCommon

    ''' <summary>
    ''' Returns one row per account and transaction date in the account range, with customer
    ''' address, account type code, clear balance and the rate from an IntRateMaster row of rate
    ''' type 2 whose period covers that transaction date.
    ''' </summary>
    Public Function AdvanceCertRs(ByVal pStAcNo As Double, ByVal pEnAcno As Double, ByVal pStDate As Object, ByVal pEnDate As Object, ByVal pCloseInd As Short) As DataTable

        'Retrieve Loan

        Dim SqlStr As String

        Try

            ' l1 is the derived table joined below; its intamount sums the day's qualifying
            ' postings for an account.
            SqlStr = " select l1.trndate, c.title,c.code as custno," _
                    & "c.resaddress1,c.resaddress2,c.resaddress3," _
                    & "   c.rescity,c.respin,c.resphone1,c.resphone2, at.alphacode,a.acno,a.name,a.openingdate," _
                    & "  l1.intamount, a.CurrencyCode,am.ClearBalance ,i.Rate1" _
                    & "    from accounts a,accounttype at,customer c,AccountMaster am," _
                    & "   IntRateMaster i, "

            ' Only type 21 postings with crdr above 3, status null or 0, authorised and dated
            ' inside the range are summed, grouped per account and date. Example: two such
            ' postings of 40 and 60 on one date give a single l1 row with intamount 100. A rate
            ' row must overlap the requested range and also span the transaction date, so a date
            ' that falls in no ratetype 2 period drops out.
            SqlStr = SqlStr _
                     & "   (select m.acno,m.trndate," & GetIsNullForSQL() & "(sum(m.amount),0) as intamount " _
                     & "  from monthlytransactions m " _
                     & " where m.acno between " & pStAcNo & " and " & pEnAcno _
                     & "  and m.type=21 and m.crdr > 3  and " & GetIsNullForSQL() & "(m.status,0)=0 and m.authorised=1 and m.trndate between '" & GetDateStringForSQL(pStDate, False) & "' and '" & GetDateStringForSQL(pEnDate, False) _
                     & "'   group by m.acno,trndate) l1" _
                     & " where a.acno = l1.acno and a.actype=at.code    and UPPER(a.currencycode) = UPPER(at.currencycode)" _
                     & " and a.acno = am.acno and l1.acno = am.acno    and a.customernumber=c.code  and a.acno = i.acno" _
                     & " and am.acno  = i.acno " _
                     & " and  " _
                     & "  ( i.StartingDate Between  '" & GetDateStringForSQL(pStDate, False) & "'  and  '" & GetDateStringForSQL(pEnDate, False) _
                     & "'  or  i.endingdate Between  '" & GetDateStringForSQL(pStDate, False) & "'  and  '" & GetDateStringForSQL(pEnDate, False) _
                     & "'  or '" & GetDateStringForSQL(pStDate, False) & "' Between   i.StartingDate  and  i.EndingDate " _
                     & " or '" & GetDateStringForSQL(pEnDate, False) & "' Between   i.StartingDate  and  i.EndingDate ) " _
                     & " and trndate between i.StartingDate  and  i.EndingDate " _
                     & "   and i.ratetype = 2"

            ' A pCloseInd of 0 leaves out accounts whose status is 9; any other value keeps them.
            If pCloseInd = 0 Then
                SqlStr = SqlStr & "  and " & GetIsNullForSQL() & "(a.status,0)<>9"
            End If

            SqlStr = SqlStr & " order by a.acno"

            Return OpenDataTable(SqlStr, TableName, True)

        Catch ex As Exception
            ' The error is tagged with the name LoanInterestCertRs, not this function's name.
            Throw LANVOVEXError(ex, "LoanInterestCertRs", gModuleName, True)

        Finally

        End Try

    End Function

    ''''Cerification functions

    Public Function FDBalanceCertRs(ByVal pBrNo As Integer, ByVal pStAcNo As Double, ByVal pEnAcno As Double, ByVal StDate As Object, ByVal pCloseInd As Short) As DataTable
        ' Gives one row per deposit account of base type 6 in the branch and account range, with
        ' its balance as of StDate plus customer details.
        Dim SqlStr As String
        ' Starts empty so the Finally block drops nothing when the failure happens before a table
        ' was named.
        Dim MAWC_Temp As String = ""
        Try
            ' The GUID text in N format has 32 hex digits; taking 22 of them after the 8-letter
            ' prefix gives a 30-character table name.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Each call gets its own table name, so concurrent sessions never share one table.
                MAWC_Temp = "FDBALCER" & Guid.NewGuid().ToString("N").Substring(0, 22).ToUpper()
                ' Create Table As fails if the table already exists, so any earlier table of this
                ' name is removed first.
                DeleteDummyTable(MAWC_Temp)
                ' Opening balance is chosen in order: the fdbalances closing balance dated exactly
                ' StDate, else the closing balance from the earliest later date, else the
                ' account's own opening balance, else 0. Example: with no row on StDate and rows
                ' dated two and five days later, the two-day row is used. The inner ordered
                ' subquery is needed because rownum is assigned before Oracle sorts. Rows with
                ' status 9 are kept only when their closing date is on or after StDate.
                SqlStr = " Create Table " & MAWC_Temp & " AS " _
                        & "select distinct am.acno, nvl((select closingbalance from fdbalances b where b.acno=a.acno  " _
                        & " and b.trndate='" & GetDateStringForSQL(StDate, False) & "' and b.branchcode=" & pBrNo & " and rownum < 2), " _
                        & "  nvl((select * from (select closingbalance from fdbalances b where b.trndate>'" & GetDateStringForSQL(StDate, False) & "'  " _
                        & " and b.branchcode=" & pBrNo & " and b.acno = a.acno order by b.trndate) where rownum < 2), " _
                        & " nvl(a.openingbalance,0))) as " _
                        & "openingbalance,at.glaccountnumber " _
                        & " from accounts a, Depositmaster am,accounttype at  " _
                        & " where a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode) and a.acno=am.acno  " _
                        & " and a.acno between " & pStAcNo & " and " & pEnAcno _
                        & " and UPPER(a.CurrencyCode) = UPPER(at.CurrencyCode) " _
                        & " and a.openingdate<='" & GetDateStringForSQL(StDate, False) & "'" _
                        & " and (nvl(a.status,0)<>9 or (nvl(a.status,0) = 9 and a.closingdate>='" _
                        & GetDateStringForSQL(StDate, False) & "')) " _
                        & "  and a.branchcode = " & pBrNo _
                        & " and (nvl(am.status,0)<>9 or (nvl(am.status,0) = 9 and am.closingdate>='" _
                        & GetDateStringForSQL(StDate, False) & "'))   and am.scheme = a.actype order by am.acno  "
                ' The table has to exist before the main query below reads it.
                ExecuteQuery(SqlStr, True, 180)

            Else
                ' A # table belongs only to the session that created it, so a fixed name serves
                ' every caller.
                MAWC_Temp = "#FDBALCER"
                ' Same choice of balance as the Oracle branch, with top 1 and ORDER BY picking the
                ' earliest later date. The currency match here compares the codes without UPPER.
                SqlStr = " select distinct am.acno, isnull((select top 1 closingbalance from fdbalances b where b.acno=a.acno  " _
                        & " and b.trndate='" & GetDateStringForSQL(StDate, False) & "' and b.branchcode=" & pBrNo & "), " _
                        & "  isnull((select top 1 closingbalance from fdbalances b where b.trndate>'" & GetDateStringForSQL(StDate, False) & "'  " _
                        & " and b.branchcode=" & pBrNo & " and b.acno = a.acno order by b.trndate), " _
                        & " isnull(a.openingbalance,0))) as " _
                        & "openingbalance,at.glaccountnumber  into " & MAWC_Temp _
                        & " from accounts a, Depositmaster am,accounttype at  " _
                        & " where a.actype=at.code and a.currencycode=at.currencycode and a.acno=am.acno  " _
                        & " and a.acno between " & pStAcNo & " and " & pEnAcno _
                        & " and a.CurrencyCode = at.CurrencyCode  " _
                        & " and a.openingdate<='" & GetDateStringForSQL(StDate, False) & "'" _
                        & " and (IsNull(a.status,0)<>9 or (IsNull(a.status,0) = 9 and a.closingdate>='" _
                        & GetDateStringForSQL(StDate, False) & "')) " _
                        & "  and a.branchcode = " & pBrNo _
                        & " and (IsNull(am.status,0)<>9 or (isNull(am.status,0) = 9 and am.closingdate>='" _
                        & GetDateStringForSQL(StDate, False) & "'))   and am.scheme = a.actype order by am.acno  "
                ExecuteQuery(SqlStr, False, 180)
            End If


            '' Main Account Details Retrieval Query

            SqlStr = " select distinct a.acno ,c.Title, c.name ," _
                    & " c.code ,c.resaddress1,c.resaddress2,c.resaddress3,c.respin, " _
                    & " c.rescity,p.OpeningBalance,at.alphacode as actype " _
                    & " from Accounts a,customer c,Accounttype at,DepositMaster d," _
                    & MAWC_Temp & " p " _
                    & " where a.CustomerNumber = c.code and a.acno = d.acno and d.acno = p.acno and p.acno =a.acno  " _
                    & " and a.actype = at.code and UPPER(a.CurrencyCode) = UPPER(at.currencyCode) " _
                    & " and a.basetype= 6 and d.scheme = a.actype " _
                    & " and a.acno between " & pStAcNo & " and " & pEnAcno & " "

            ' This status filter acts only on the final rows. With pCloseInd 0, an account whose
            ' status is 9 is dropped even if the scratch stage kept it because it closed on or
            ' after StDate.
            If pCloseInd = 0 Then
                SqlStr = SqlStr & " and " & GetIsNullForSQL() & "(a.status,0)<>9"
            End If

            SqlStr = SqlStr & " order by a.acno"

            ' Accounts missing from the scratch table produce no row, because the join to p is an
            ' inner join.
            Return OpenDataTable(SqlStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FDBalanceCertRs", gModuleName, True)

        Finally
            ' Cleanup runs on success and on failure alike, so the scratch table does not outlive
            ' the call.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                If MAWC_Temp <> "" Then
                    DropTableExist(MAWC_Temp, True)
                End If
            ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                ' Closing the connection ends the session that owns #FDBALCER. A later call in
                ' that session would otherwise fail when SELECT INTO meets the existing table.
                cnClose()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Lists each deposit in the branch and account range that was made on or before StDate, with
    ''' its number, receipt number, deposit and maturity dates, and the deposited amount reported as
    ''' OpeningBalance. The two-stage scratch-table flow and cleanup match FDBalanceCertRs. Here,
    ''' though, the balance is not looked up from fdbalances, and the account's opening date and
    ''' status are not checked in the first stage.
    ''' </summary>
    Public Function FDBalanceCertRsEVBEFEN(ByVal pBrNo As Integer, ByVal pStAcNo As Double, ByVal pEnAcno As Double, ByVal StDate As Object, ByVal pCloseInd As Short) As DataTable
        Dim SqlStr As String
        Dim MAWC_Temp As String = ""
        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Each call gets its own table name, so concurrent sessions never share one table.
                MAWC_Temp = "FDBALCER" & Guid.NewGuid().ToString("N").Substring(0, 22).ToUpper()
                ' Create Table As fails if the table is already there, so it is removed first.
                DeleteDummyTable(MAWC_Temp)
                ' Each Depositmaster row gives its own row, so an account holding three deposits
                ' yields three rows. Deposit rows with status 9 are kept only when their closing
                ' date is on or after StDate.
                SqlStr = " Create Table " & MAWC_Temp & " AS " _
                        & "select distinct am.acno,am.depositnumber ,am.receiptnumber,am.depositdate,am.maturitydate, " _
                        & " am.depositamount as Openingbalance,at.glaccountnumber " _
                        & " from accounts a, Depositmaster am,accounttype at  " _
                        & " where a.actype=at.code and a.currencycode=at.currencycode and a.acno=am.acno  " _
                        & " and a.acno between " & pStAcNo & " and " & pEnAcno _
                        & " and a.CurrencyCode = at.CurrencyCode  " _
                        & " and am.DateofDeposit<='" & GetDateStringForSQL(StDate, False) & "'  " _
                        & " and a.branchcode = " & pBrNo _
                        & " and (NVL(am.status,0)<>9 or (NVL(am.status,0) = 9 and am.closingdate>='" _
                        & GetDateStringForSQL(StDate, False) & "'))  " _
                        & " and am.scheme = a.actype order by am.acno  "
                ExecuteQuery(SqlStr, True, 180)

            Else
                ' Same session-scoped # table as in FDBalanceCertRs, filled here with
                ' deposit-level columns.
                MAWC_Temp = "#FDBALCER"
                SqlStr = " select distinct am.acno,am.depositnumber ,am.receiptnumber,am.depositdate,am.maturitydate, " _
                        & " am.depositamount as Openingbalance,at.glaccountnumber   into " & MAWC_Temp _
                        & " from accounts a, Depositmaster am,accounttype at  " _
                        & " where a.actype=at.code and a.currencycode=at.currencycode and a.acno=am.acno  " _
                        & " and a.acno between " & pStAcNo & " and " & pEnAcno _
                        & " and a.CurrencyCode = at.CurrencyCode  " _
                        & " and am.DateofDeposit<='" & GetDateStringForSQL(StDate, False) & "'  " _
                        & " and a.branchcode = " & pBrNo _
                        & " and (IsNull(am.status,0)<>9 or (isNull(am.status,0) = 9 and am.closingdate>='" _
                        & GetDateStringForSQL(StDate, False) & "'))   and am.scheme = a.actype order by am.acno  "
                ExecuteQuery(SqlStr, False, 180)

            End If


            '' Main Account Details Retrieval Query

            SqlStr = " select distinct a.acno ,c.Title, c.name ," _
                    & " c.code ,c.resaddress1,c.resaddress2,c.resaddress3,c.respin, " _
                    & " c.rescity,p.OpeningBalance,at.alphacode as actype, " _
                    & " p.depositnumber ,p.receiptnumber,p.depositdate,p.maturitydate " _
                    & " from Accounts a,customer c,Accounttype at,DepositMaster d," _
                    & MAWC_Temp & " p " _
                    & " where a.CustomerNumber = c.code and a.acno = d.acno and d.acno = p.acno and p.acno =a.acno  " _
                    & " and a.actype = at.code and UPPER(a.CurrencyCode) = UPPER(at.currencyCode) " _
                    & " and a.basetype= 6 and d.scheme = a.actype " _
                    & " and a.acno between " & pStAcNo & " and " & pEnAcno & " "

            ' As above, a pCloseInd of 0 removes rows whose account status is 9, even when the
            ' deposit itself passed the first stage.
            If pCloseInd = 0 Then
                SqlStr = SqlStr & " and " & GetIsNullForSQL() & "(a.status,0)<>9"
            End If

            SqlStr = SqlStr & " order by a.acno"

            Return OpenDataTable(SqlStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FDBalanceCertRsEVBEFEN", gModuleName, True)

        Finally
            ' The Oracle table is dropped only when a name was set, and on SQL Server the
            ' connection is closed so the # table goes with it.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                If MAWC_Temp <> "" Then
                    DropTableExist(MAWC_Temp, True)
                End If
            ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                cnClose()
            End If

        End Try

    End Function

End Class
