''' <summary>
''' Maintains the RatioAnalysisAccounts table, which tags accounts with a numeric code, and uses
''' those tags to build a twelve-row ratio report. Rows are soft-deleted by setting status to 9;
''' GetRecord, GetRatioAnalysisCodeList and the report queries skip that status. InsertUpdateRecord
''' numbers new rows from GetNextAutoNo before saving. GetRatioAnalysis sums glpl balances for the
''' accounts tagged with codes 1 to 7, reads totals and counts from accounts, and derives each ratio
''' from those figures. Every method rethrows failures through LANVOVEXError.
''' </summary>
Public Class dRatioAnalysisAccounts
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRatioAnalysisAccounts"

    Protected Const TableName As String = "RatioAnalysisAccounts"
    Public Function GetRecord(ByVal pAcno As Double, ByVal pCode As Int16, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim SSQL As String
        Try
            ' A custom query is run as given, without the status-9 exclusion that is added here.
            If sQuery.Trim = "" Then
                SSQL = dbHelper.GetSelectQuery(TableName) & _
                            " where acno = " & pAcno & _
                                    " and  code = " & pCode & " and " & _
                             GetIsNullForSQL() & "(status,0) <> 9 "
            Else
                SSQL = sQuery
            End If
            ' The caller's dt is passed to OpenDataTable together with the query.
            Return OpenDataTable(SSQL, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' The number is fetched once and then handed out in row order, so with a next number
            ' of 50 and three added rows the rows get 50, 51 and 52; rows in any other state keep
            ' their existing auto value.
            Dim nextautono As Integer = GetNextAutoNo(TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = nextautono
                    nextautono = nextautono + 1
                End If
            Next
            Return UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function
    Public Function GetList() As DataTable
        Try
            ' The comma join keeps only entries whose account exists in accounts, and no status
            ' filter is applied, so entries marked 9 are listed as well.
            Dim SSQL As String = "select a.name,g.*  from accounts a,RatioAnalysisAccounts g where a.acno=g.acno order by a.acno"
            Return OpenDataTable(SSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetRatioAnalysisCodeList(ByVal code As Int32) As DataTable
        Try
            ' The left outer join keeps entries whose account is missing from accounts, and those
            ' entries carry a null name.
            Dim SSQL As String = "select a.name,g.*  from RatioAnalysisAccounts g left outer join accounts a on a.acno=g.acno where g.code=" & code & " and isnull(g.status,0) <> 9 order by a.acno"
            Return OpenDataTable(SSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function DeleteRecord(ByVal pAcNo As String) As Boolean
        Try
            ' Each comma-separated part must parse as a Double before the list is placed in the IN
            ' clause. An empty or null input splits into one empty part, fails the parse and
            ' raises ArgumentException, which the Catch rethrows through LANVOVEXError.
            For Each sAcNo As String In (pAcNo & "").Split(","c)
                Dim dAcNo As Double
                If Not Double.TryParse(sAcNo.Trim, dAcNo) Then Throw New ArgumentException("Invalid account number list.", "pAcNo")
            Next
            ' Marks every matching entry, under every code for those accounts, with status 9
            ' instead of removing it; for example "1001, 1002" becomes "acno in (1001, 1002)".
            Dim ssql As String = "update RatioAnalysisAccounts set status=9 where acno in (" & pAcNo & ")"
            ExecuteQuery(ssql, True, 180)
            ' True is returned whenever no exception occurs, even when no row matched.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetRatioAnalysis() As DataTable
        Try
            Dim InterestIncome As Decimal = 0
            ' A SUM with no qualifying row yields NULL, and the Nothing and DBNull checks leave
            ' the figure at 0 in that case; the same pattern repeats for every figure below.
            Dim rs As Object = ExecuteScalar(" select sum(clearbalance) from glpl where balancesheettype=3 ", True)

            If Not rs Is Nothing AndAlso Not IsDBNull(rs) Then InterestIncome = CDec(rs)
            Dim operatingIncome As Decimal = 0
            ' Codes 1 to 7 each select a group of tagged, non-deleted accounts whose clear
            ' balances are summed into the matching local figure.
            rs = ExecuteScalar(" select sum(clearbalance) from glpl where acno in (select acno from RatioAnalysisAccounts where code=1 and isnull(status,0) <> 9) ", True)

            If Not rs Is Nothing AndAlso Not IsDBNull(rs) Then operatingIncome = CDec(rs)

            Dim InterestExpense As Decimal = 0

            rs = ExecuteScalar(" select sum(clearbalance) from glpl where acno in (select acno from RatioAnalysisAccounts where code=2 and isnull(status,0) <> 9) ", True)

            If Not rs Is Nothing AndAlso Not IsDBNull(rs) Then InterestExpense = CDec(rs)

            Dim othercharges As Decimal = 0
            rs = ExecuteScalar(" select sum(clearbalance) from glpl where acno in (select acno from RatioAnalysisAccounts where code=3 and isnull(status,0) <> 9) ", True)

            If Not rs Is Nothing AndAlso Not IsDBNull(rs) Then othercharges = CDec(rs)

            Dim treasuryprofite As Decimal = 0
            rs = ExecuteScalar(" select sum(clearbalance) from glpl where acno in (select acno from RatioAnalysisAccounts where code=4 and isnull(status,0) <> 9) ", True)

            If Not rs Is Nothing AndAlso Not IsDBNull(rs) Then treasuryprofite = CDec(rs)

            Dim jpsexpense As Decimal = 0
            rs = ExecuteScalar(" select sum(clearbalance) from glpl where acno in (select acno from RatioAnalysisAccounts where code=5 and isnull(status,0) <> 9) ", True)

            If Not rs Is Nothing AndAlso Not IsDBNull(rs) Then jpsexpense = CDec(rs)

            Dim hdcexpense As Decimal = 0
            rs = ExecuteScalar(" select sum(clearbalance) from glpl where acno in (select acno from RatioAnalysisAccounts where code=6 and isnull(status,0) <> 9) ", True)

            If Not rs Is Nothing AndAlso Not IsDBNull(rs) Then hdcexpense = CDec(rs)

            Dim pelexpense As Decimal = 0
            rs = ExecuteScalar(" select sum(clearbalance) from glpl where acno in (select acno from RatioAnalysisAccounts where code=7 and isnull(status,0) <> 9) ", True)

            If Not rs Is Nothing AndAlso Not IsDBNull(rs) Then pelexpense = CDec(rs)
            Dim totalDeposits As Decimal = 0
            ' Deposits come from accounts with basetype 2 or 6 and loans from basetype 5.
            ' COUNT(openingbalance) skips null opening balances, just as SUM does.
            rs = ExecuteScalar("select sum(openingbalance) from accounts where basetype in (2,6) and isnull(status,0) <> 9", True)

            If Not rs Is Nothing AndAlso Not IsDBNull(rs) Then totalDeposits = CDec(rs)
            Dim totalDepositsAccount As Decimal = 0

            rs = ExecuteScalar("select count(openingbalance) from accounts where basetype in (2,6) and isnull(status,0) <> 9", True)


            If Not rs Is Nothing AndAlso Not IsDBNull(rs) Then totalDepositsAccount = CDec(rs)

            Dim totalLoans As Decimal = 0

            ' ABS counts each loan balance by its size whatever its sign, so the total is a sum of
            ' magnitudes.
            rs = ExecuteScalar("select sum(abs(openingbalance)) from accounts where basetype in (5) and isnull(status,0) <> 9", True)


            If Not rs Is Nothing AndAlso Not IsDBNull(rs) Then totalLoans = CDec(rs)
            Dim totalLoansAccount As Decimal = 0

            rs = ExecuteScalar("select count(openingbalance) from accounts where basetype in (5) and isnull(status,0) <> 9", True)


            If Not rs Is Nothing AndAlso Not IsDBNull(rs) Then totalLoansAccount = CDec(rs)

            Dim totalemployee As Decimal = 0

            ' The employee figure is the scalar this query returns for the acno column of the code
            ' 8 entries, converted with CDec; with no code 8 entry it stays 0.
            rs = ExecuteScalar("select acno from ratioanalysisaccounts where code=8 and isnull(status,0) <> 9", True)


            If Not rs Is Nothing AndAlso Not IsDBNull(rs) Then totalemployee = CDec(rs)


            Dim tblReport1 As DataTable
            Dim rowReport1 As DataRow
            tblReport1 = New DataTable
            rowReport1 = Nothing
            ' Each report row holds a serial number, a label, the two input amounts and the ratio
            ' computed from them.
            tblReport1.Columns.Add(New DataColumn("SrNo", GetType(Int16)))
            tblReport1.Columns.Add(New DataColumn("Particular", GetType(String)))
            tblReport1.Columns.Add(New DataColumn("Amount1", GetType(Decimal)))
            tblReport1.Columns.Add(New DataColumn("Amount2", GetType(Decimal)))
            tblReport1.Columns.Add(New DataColumn("RatioAmount", GetType(Decimal)))

            rowReport1 = tblReport1.NewRow
            rowReport1.Item("SrNo") = 1
            rowReport1.Item("Particular") = "Operation Income to Total Income"
            rowReport1.Item("Amount1") = InterestIncome
            rowReport1.Item("Amount2") = operatingIncome
            ' Percentage rows multiply by 100, divide and format to two decimals, and the Decimal
            ' column converts the text back; operating income 2,500 over income 10,000 gives
            ' "25.00". A zero denominator skips the division and stores 100.
            If InterestIncome = 0 Then
                rowReport1.Item("RatioAmount") = 100
            Else
                rowReport1.Item("RatioAmount") = CDbl(operatingIncome * 100 / InterestIncome).ToString("00.00")
            End If
            tblReport1.Rows.Add(rowReport1)
            rowReport1 = tblReport1.NewRow
            rowReport1.Item("SrNo") = 2
            rowReport1.Item("Particular") = "Interest Income to Operating Income"
            rowReport1.Item("Amount1") = operatingIncome
            rowReport1.Item("Amount2") = InterestExpense
            If operatingIncome = 0 Then
                rowReport1.Item("RatioAmount") = 100
            Else
                ' This ratio divides the code 2 total by the code 1 total.
                rowReport1.Item("RatioAmount") = CDbl(InterestExpense * 100 / operatingIncome).ToString("00.00")
            End If
            tblReport1.Rows.Add(rowReport1)

            rowReport1 = tblReport1.NewRow
            rowReport1.Item("SrNo") = 3
            rowReport1.Item("Particular") = "Charges Received to Operating Income"
            rowReport1.Item("Amount1") = operatingIncome
            rowReport1.Item("Amount2") = othercharges
            If operatingIncome = 0 Then
                rowReport1.Item("RatioAmount") = 100
            Else
                rowReport1.Item("RatioAmount") = CDbl(othercharges * 100 / operatingIncome).ToString("00.00")
            End If
            tblReport1.Rows.Add(rowReport1)

            rowReport1 = tblReport1.NewRow
            rowReport1.Item("SrNo") = 4
            rowReport1.Item("Particular") = "Treasury Profit to Operating Income"
            rowReport1.Item("Amount1") = operatingIncome
            rowReport1.Item("Amount2") = treasuryprofite
            If operatingIncome = 0 Then
                ' Unlike the other rows, a zero operating income stores 0 here instead of 100.
                rowReport1.Item("RatioAmount") = 0
            Else
                rowReport1.Item("RatioAmount") = CDbl(treasuryprofite * 100 / operatingIncome).ToString("00.00")
            End If
            tblReport1.Rows.Add(rowReport1)

            rowReport1 = tblReport1.NewRow
            rowReport1.Item("SrNo") = 5
            rowReport1.Item("Particular") = "Average Deposit Per Customer"
            rowReport1.Item("Amount1") = totalDeposits
            rowReport1.Item("Amount2") = totalDepositsAccount
            If totalDepositsAccount = 0 Then
                rowReport1.Item("RatioAmount") = 100
            Else
                ' Rows 5 to 9 are plain averages with no scaling or formatting; deposits of
                ' 1,000,000 over 400 accounts give 2,500.
                rowReport1.Item("RatioAmount") = CDbl(totalDeposits / totalDepositsAccount)
            End If
            tblReport1.Rows.Add(rowReport1)


            rowReport1 = tblReport1.NewRow
            rowReport1.Item("SrNo") = 6
            rowReport1.Item("Particular") = "Average Deposit Per Employee"
            rowReport1.Item("Amount1") = totalDeposits
            rowReport1.Item("Amount2") = totalemployee
            If totalemployee = 0 Then
                rowReport1.Item("RatioAmount") = 100
            Else
                ' The divisor is the figure read from the code 8 entries, and a zero figure stores
                ' 100.
                rowReport1.Item("RatioAmount") = CDbl(totalDeposits / totalemployee)
            End If
            tblReport1.Rows.Add(rowReport1)


            rowReport1 = tblReport1.NewRow
            rowReport1.Item("SrNo") = 7
            rowReport1.Item("Particular") = "Average Loan Per Customer"
            rowReport1.Item("Amount1") = totalLoans
            rowReport1.Item("Amount2") = totalLoansAccount
            If totalLoansAccount = 0 Then
                rowReport1.Item("RatioAmount") = 100
            Else
                rowReport1.Item("RatioAmount") = CDbl(totalLoans / totalLoansAccount)
            End If
            tblReport1.Rows.Add(rowReport1)

            rowReport1 = tblReport1.NewRow
            rowReport1.Item("SrNo") = 8
            rowReport1.Item("Particular") = "Average Loan Per Employee"
            rowReport1.Item("Amount1") = totalLoans
            rowReport1.Item("Amount2") = totalemployee
            If totalemployee = 0 Then
                rowReport1.Item("RatioAmount") = 100
            Else
                rowReport1.Item("RatioAmount") = CDbl(totalLoans / totalemployee)
            End If
            tblReport1.Rows.Add(rowReport1)


            rowReport1 = tblReport1.NewRow
            rowReport1.Item("SrNo") = 9
            rowReport1.Item("Particular") = "Bussiness Per Employee (Deposit + Loan)"
            ' Business is deposits plus loans, so 1,000,000 and 600,000 over 40 employees give
            ' 40,000.
            rowReport1.Item("Amount1") = totalDeposits + totalLoans
            rowReport1.Item("Amount2") = totalemployee
            If totalemployee = 0 Then
                rowReport1.Item("RatioAmount") = 100
            Else
                rowReport1.Item("RatioAmount") = CDbl((totalDeposits + totalLoans) / totalemployee)
            End If
            tblReport1.Rows.Add(rowReport1)

            rowReport1 = tblReport1.NewRow
            rowReport1.Item("SrNo") = 10
            rowReport1.Item("Particular") = "PEL to Total Deposits"
            rowReport1.Item("Amount1") = totalDeposits
            rowReport1.Item("Amount2") = pelexpense
            If totalDeposits = 0 Then
                rowReport1.Item("RatioAmount") = 100
            Else
                ' Rows 10 to 12 express the code 7, 5 and 6 totals as a percentage of total
                ' deposits, formatted to two decimals.
                rowReport1.Item("RatioAmount") = CDbl(pelexpense * 100 / totalDeposits).ToString("00.00")
            End If
            tblReport1.Rows.Add(rowReport1)

            rowReport1 = tblReport1.NewRow
            rowReport1.Item("SrNo") = 11
            rowReport1.Item("Particular") = "JPS to Total Deposits"
            rowReport1.Item("Amount1") = totalDeposits
            rowReport1.Item("Amount2") = jpsexpense
            If totalDeposits = 0 Then
                rowReport1.Item("RatioAmount") = 100
            Else
                rowReport1.Item("RatioAmount") = CDbl(jpsexpense * 100 / totalDeposits).ToString("00.00")
            End If
            tblReport1.Rows.Add(rowReport1)

            rowReport1 = tblReport1.NewRow
            rowReport1.Item("SrNo") = 12
            rowReport1.Item("Particular") = "HDC to Total Deposits"
            rowReport1.Item("Amount1") = totalDeposits
            rowReport1.Item("Amount2") = hdcexpense
            If totalDeposits = 0 Then
                rowReport1.Item("RatioAmount") = 100
            Else
                rowReport1.Item("RatioAmount") = CDbl(hdcexpense * 100 / totalDeposits).ToString("00.00")
            End If
            tblReport1.Rows.Add(rowReport1)

            ' The rows are added in serial order 1 to 12, and the table is returned without being
            ' saved.
            Return tblReport1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRatioAnalysis", gModuleName, True)
        End Try
    End Function

End Class
