' Reads and writes bank-guarantee rows in the GuaranteeIssue table and builds branch-level
' listings and dashboard figures from the account, deposit, limit and balance tables. Most methods
' build a SQL string by concatenating their arguments and run it through the inherited
' OpenDataTable, ExecuteScalar or ExecuteQuery helpers. Every method wraps any failure with
' LANVOVEXError, passing a method name and gModuleName, and rethrows it. A guarantee moves through
' eGuaranteeStatus values, and the extend, cancel, revoke, retire and invoke steps each carry
' their own operator and authorised columns. GetUnAuthorisedList reads those columns to build
' approval queues, and MarkGuaranteeRetireAtDayEnd sets them in bulk. Where the Oracle and SQL
' Server dialects differ, the code branches on DBType or uses GetIsNullForSQL for the
' null-replacement function.
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Takes its connection, query and helper members from DataCommon and declares no fields besides
''' the two constants, so each call stands on its own.
''' </summary>
Public Class dGuaranteeIssue : Inherits DataCommon

    ''' <summary>
    ''' Every Catch block passes this module name, together with its method name, to LANVOVEXError.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGuaranteeIssue"
    ''' <summary>
    ''' Used both as the table for dbHelper.GetSelectQuery and as the table-name argument given to
    ''' OpenDataTable.
    ''' </summary>
    Protected Const TableName As String = "GuaranteeIssue"

    ''' <summary>
    ''' Chooses its query in priority order: a non-blank sQuery is run as given; otherwise a
    ''' positive autoNo selects by AutoNo and ignores pAcno and pGntNo; otherwise the pair AcNo plus
    ''' GuaranteeNo is used. For example, GetRecord(0, 0, , , 17) reads the row whose AutoNo is 17.
    ''' sQuery is ByRef but this method never changes it, and dt is handed to OpenDataTable along
    ''' with the query.
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Long, ByVal pGntNo As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing, Optional ByVal autoNo As Long = 0) As DataTable
        Dim strQuery As String
        Try
            ' Because of Trim, a query made only of spaces counts as blank and falls through to
            ' the built queries.
            If sQuery.Trim = "" Then
                If autoNo > 0 Then
                    strQuery = dbHelper.GetSelectQuery(TableName) & " where AutoNo = " & autoNo
                Else
                    strQuery = dbHelper.GetSelectQuery(TableName) & " where AcNo = " & pAcno & " and GuaranteeNo = " & pGntNo
                End If
            Else
                strQuery = sQuery
            End If
            Return OpenDataTable(strQuery, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Only the first row of dt is examined. When that row is newly added, it gets a guarantee
    ''' number before the table is saved through UpdateDataTable, with True passed as the second
    ''' argument. A modified row keeps its existing number, and rows after the first are not
    ''' numbered here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim dRn As dRunningNumbers
        Dim yEndDate As Object
        Try
            dRn = New dRunningNumbers
            If dt.Rows(0).RowState = DataRowState.Added Then
                ' The running number from the GuaranteeNo sequence is written first; for a
                ' co-operative bank the next block may overwrite it with a year-prefixed form.
                dt.Rows(0).Item("GuaranteeNo") = dRn.NextNumber(RunningNumbersEnum.GuaranteeNo)
                If getBankNature() = BankNatureEnum.CoOperativeBank Then
                    yEndDate = ExecuteScalar("Select YearEndDate from BankParameters")

                    ' When BankParameters holds a year-end date, the number becomes that date's
                    ' year followed by the running number padded to five digits. A year-end year Y
                    ' and running number 42 give Y then 00042. The padding sets a minimum width
                    ' only, so 123456 stays six digits. A null YearEndDate leaves the plain
                    ' running number in place.
                    If Not IsDBNull(yEndDate) Then
                        dt.Rows(0).Item("GuaranteeNo") = CDate(yEndDate).Year & Val(dt.Rows(0).Item("GuaranteeNo")).ToString("00000")
                    End If
                End If
            End If
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds the approval queue for one branch and one guarantee status. It lists rows in that
    ''' status whose relevant authorised flag is still 0, with the Alphacode of the user who made
    ''' the change. Which operator column is joined to Users depends on the status: operator for
    ''' issue and amend, then ExtendOpr, CancelOperator, RevokeOperator, RetireOperator and
    ''' InvokeOperator. The Users join is a left outer join, so a row whose operator is missing
    ''' still appears, with a null Name.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pBranchId As Integer, ByVal pGrnType As eGuaranteeStatus, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim strQuery As String = ""
        Dim dtTemp As DataTable = New DataTable
        Dim dBr As dBranchMaster = New dBranchMaster
        Dim strSPWhere As String = ""
        Dim auth As Integer
        Try
            ' pBranchId must match a BranchMaster row, because Rows(0) is read directly. When
            ' UserDeptWiseAutho is 1, the queue is narrowed to changes made by users in the same
            ' department as pSpr.
            dtTemp = dBr.GetRecord(pBranchId)
            If Not IsDBNull(dtTemp.Rows(0).Item("UserDeptWiseAutho")) AndAlso dtTemp.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                ' A null department reads as 0 through the null function. A pSpr that matches no
                ' user also ends as 0, since Nothing converts to 0 for an Integer.
                auth = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr)
                ' With department-wise authorisation switched on but no department found, the
                ' method returns an empty DataTable instead of an unfiltered list.
                If auth > 0 Then
                    ' The fragment uses alias u, which each query below joins to its own operator
                    ' column, so the department test applies to whoever performed that particular
                    ' change.
                    strSPWhere = " and u.userdeptcode=" & auth & " "
                Else
                    Return New DataTable
                End If
            End If
            Select Case pGrnType
                ' Only this case joins Accounts. It lists an issued guarantee only while its
                ' account row is also unauthorised (ac.authorised = 0).
                Case eGuaranteeStatus.Issued
                    strQuery = "Select g.Acno, g.GuaranteeNo, g.Amount, g.Favouring, u.Alphacode as Name from Accounts Ac, GuaranteeIssue G Left Outer Join Users U On u.Code = G.operator Where g.acno=ac.acno and ac.authorised=0 and " & GetIsNullForSQL() & "(G.Status,0) = " & eGuaranteeStatus.Issued & " And " & GetIsNullForSQL() & "(G.Authorised,0) = 0 And G.BranchCode = " & pBranchId
                Case eGuaranteeStatus.Amended
                    strQuery = "Select Acno, GuaranteeNo, Amount, Favouring, u.Alphacode as Name from GuaranteeIssue G Left Outer Join Users U On u.Code = G.operator Where " & GetIsNullForSQL() & "(G.Status,0) = " & eGuaranteeStatus.Amended & " And " & GetIsNullForSQL() & "(G.Authorised,0) = 0 And G.BranchCode = " & pBranchId
                ' An extension waits in this queue only while both ExtendAuthorised and the main
                ' Authorised flag are 0.
                Case eGuaranteeStatus.Extended
                    strQuery = "Select Acno, GuaranteeNo, Amount, Favouring, u.Alphacode as Name from GuaranteeIssue G Left Outer Join Users U On u.Code = G.ExtendOpr Where " & GetIsNullForSQL() & "(G.Status,0) = " & eGuaranteeStatus.Extended & "  And " & GetIsNullForSQL() & "(G.ExtendAuthorised,0) = 0 And " & GetIsNullForSQL() & "(G.Authorised,0) = 0 And G.BranchCode = " & pBranchId
                ' The cancel, revoke, retire and invoke queues take guarantees that are already
                ' authorised (Authorised = 1) and wait only on their own step's flag. The cancel
                ' queue also requires CancelOperator to be set.
                Case eGuaranteeStatus.Cancelled
                    strQuery = "Select Acno, GuaranteeNo, Amount, Favouring, u.Alphacode as Name from GuaranteeIssue G Left Outer Join Users U On u.Code = G.CancelOperator Where " & GetIsNullForSQL() & "(G.Authorised,0) = 1 And " & GetIsNullForSQL() & "(G.Status,0) = " & eGuaranteeStatus.Cancelled & " And " & GetIsNullForSQL() & "(G.CancelAuthorised,0) = 0 and g.canceloperator is not null And G.BranchCode = " & pBranchId
                Case eGuaranteeStatus.Revoked
                    strQuery = "Select Acno, GuaranteeNo, Amount, Favouring, u.Alphacode as Name from GuaranteeIssue G Left Outer Join Users U On u.Code = G.RevokeOperator Where " & GetIsNullForSQL() & "(G.Authorised,0) = 1 And " & GetIsNullForSQL() & "(G.Status,0) = " & eGuaranteeStatus.Revoked & " And " & GetIsNullForSQL() & "(G.RevokeAuthorised,0) = 0 And G.BranchCode = " & pBranchId
                Case eGuaranteeStatus.Retired
                    strQuery = "Select Acno, GuaranteeNo, Amount, Favouring, u.Alphacode as Name from GuaranteeIssue G Left Outer Join Users U On u.Code = G.RetireOperator Where " & GetIsNullForSQL() & "(G.Authorised,0) = 1 And " & GetIsNullForSQL() & "(G.Status,0) = " & eGuaranteeStatus.Retired & " And " & GetIsNullForSQL() & "(G.RetireAuthorised,0) = 0 And G.BranchCode = " & pBranchId
                Case eGuaranteeStatus.Invoked
                    strQuery = "Select Acno, GuaranteeNo, Amount, Favouring, u.Alphacode as Name from GuaranteeIssue G Left Outer Join Users U On u.Code = G.InvokeOperator Where " & GetIsNullForSQL() & "(G.Authorised,0) = 1 And " & GetIsNullForSQL() & "(G.Status,0) = " & eGuaranteeStatus.Invoked & " And " & GetIsNullForSQL() & "(G.InvokeAuthorised,0) = 0 And G.BranchCode = " & pBranchId
            End Select
            ' The department filter goes last, so it follows the branch condition of whichever
            ' query was chosen.
            strQuery = strQuery & strSPWhere
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the issued and authorised guarantees of one branch. The AutoNo column in the result is
    ''' the value that GetRecord accepts as its autoNo argument.
    ''' </summary>
    Public Function GetGntIssuedList(ByVal pBranchId As Integer) As DataTable
        Dim strQuery As String
        Try
            strQuery = "Select Acno, GuaranteeNo, IssueDate, Amount, Favouring,AutoNo from GuaranteeIssue G Where " & GetIsNullForSQL() & "(G.Status,0) = " & eGuaranteeStatus.Issued & " And " & GetIsNullForSQL() & "(G.Authorised,0) = 1 And BranchCode = " & pBranchId
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGntIssuedList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists a branch's authorised guarantees that are still open, with a readable Gstatus label
    ''' built by a SQL CASE over the eGuaranteeStatus values. Cancelled, retired, revoked and
    ''' invoked rows are filtered out, so the labels that can appear are Issued, Amended and
    ''' Extended. Any other status value gets a null label. A null Status fails the NOT IN test, so
    ''' those rows are excluded. Expiry dates are returned but not filtered on.
    ''' </summary>
    Public Function GetListForGuaranteesToBeExtended(ByVal lngBranchId As Integer) As DataTable
        Try
            Dim sQry As String
            sQry = " Select AcNo,Guaranteeno,Amount,IssueDate,ExpiryDate, case when " & _
                        " Status = " & CInt(eGuaranteeStatus.Issued) & " then 'Issued' " & _
                        " when status = " & CInt(eGuaranteeStatus.Amended) & " then 'Amended' " & _
                        " when status = " & CInt(eGuaranteeStatus.Revoked) & " then 'Revoked' " & _
                        " when status = " & CInt(eGuaranteeStatus.Cancelled) & " then 'Cancelled' " & _
                        " when status = " & CInt(eGuaranteeStatus.Invoked) & " then 'Invoked' " & _
                        " when status = " & CInt(eGuaranteeStatus.Retired) & " then 'Retired' " & _
                        " when status = " & CInt(eGuaranteeStatus.Extended) & " then 'Extended' " & _
                        " end as Gstatus" & _
                        " from GuaranteeIssue where Branchcode=" & lngBranchId & " and Status not in (" & CInt(eGuaranteeStatus.Cancelled) & "," & CInt(eGuaranteeStatus.Retired) & "," & CInt(eGuaranteeStatus.Revoked) & "," & CInt(eGuaranteeStatus.Invoked) & ") and Authorised=1"
            Return OpenDataTable(sQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForGuaranteesToBeExtended", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Runs caller-supplied SQL unchanged and names the result GuaranteeIssue, whatever tables the
    ''' query reads.
    ''' </summary>
    Public Function GetRecordsByQuery(ByVal strQuery As String) As DataTable
        Try
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsByQuery", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Produces one ranked dashboard list chosen by pIndex and returns its detail rows. The ByRef
    ''' Total receives a grand figure from a second, aggregate query over the same filters. Each
    ''' case runs its total query first and its list query second. A pIndex outside 0 to 9 matches
    ''' no case, so an empty DataTable comes back and Total keeps the value the caller passed. A
    ''' pBrCode of 9999 drops the branch filter, while the currency filter always applies.
    ''' pDrwAcCus, pDrwDate and pOrder matter only in case 2.
    ''' </summary>
    Public Function GetTopData(ByVal pIndex As Integer, _
                               ByVal pWorkingDate As Date, _
                               ByVal pBrCode As Integer, _
                               ByVal pCurrencyCode As String, _
                               ByRef Total As Decimal, _
                               Optional ByVal pDrwAcCus As Integer = 0, _
                               Optional ByVal pDrwDate As Object = Nothing, _
                               Optional ByVal pOrder As Integer = 0) As DataTable

        ' Set only in case 5, yet the Finally block passes it to DropTableExist on every exit.
        Dim TopCustomertable As String
        Dim dtResult As DataTable = New DataTable
        Dim strQuery As String
        Dim strDateWhere As String = ""
        Dim strDateWhere1 As String = ""
        Dim strBrWhere As String = ""
        Dim strTable As String = ""

        Dim strBrWhereTMV As String
        Dim strQry As New System.Text.StringBuilder
        Try

            ' Builds the April-to-March year that contains pWorkingDate. A working date in January
            ' to March of year Y gives 01-Apr-(Y-1) to 31-Mar-Y. A working date in April to
            ' December of Y gives 01-Apr-Y to 31-Mar-(Y+1). Cases 8 and 9 reuse the start date but
            ' stop at the working date instead of 31 March.
            If Month(pWorkingDate) <= 3 Then ' Jan,Feb,Mar
                strDateWhere = "01-Apr-" & Year(pWorkingDate) - 1
                strDateWhere1 = "31-Mar-" & Year(pWorkingDate)
            Else  ' All Other months of the year
                strDateWhere = "01-Apr-" & Year(pWorkingDate)
                strDateWhere1 = "31-Mar-" & Year(pWorkingDate) + 1
            End If

            ' Used only by the MonthlyTrnView cases 3 and 4. These dates go into the SQL as
            ' dd-Mon-yyyy text, not through GetDateStringForSQL.
            strBrWhereTMV = " and TrnDate Between '" & strDateWhere & "' and '" & strDateWhere1 & "' "

            ' Currency is compared upper-cased on both sides, with single quotes doubled, so an
            ' argument of usd matches a stored USD. Every list and total query below aliases
            ' Accounts as A and appends this fragment.
            strBrWhere = " and UPPER(A.CurrencyCode) = '" & pCurrencyCode.ToUpper.Replace("'", "''") & "' "
            If pBrCode <> 9999 Then strBrWhere = strBrWhere & " and A.BranchCode = " & pBrCode & " "

            ' strTable carries the same branch test without an alias. The MonthlyTrnView
            ' subqueries in cases 3 and 4 have no Accounts alias, so they use this form.
            If pBrCode <> 9999 Then strTable = " and BranchCode = " & pBrCode & " "
            Select Case pIndex
                Case 0 ' Top Deposit Accounts 
                    strQry.Length = 0
                    ' Sums deposit amounts per customer over deposits whose status is not 9,
                    ' largest first. The total is the same sum without grouping.
                    strQry.Append("select A.CustomerNumber as custno, sum(d.DepositAmount) as DepAmount ,A.Name  from Accounts A, Depositmaster D where " & GetIsNullForSQL() & "(d.Status,0) <> 9 and A.AcNo = D.AcNo " & strBrWhere & " Group By A.CustomerNumber, A.Name order by sum(D.DepositAmount) Desc ")
                    strQuery = "select sum(D.DepositAmount) as DepAmount from DepositMaster D, Accounts A where A.AcNo = D.AcNo and " & GetIsNullForSQL() & "(D.status,0) <> 9 " & strBrWhere
                    dtResult = OpenDataTable(strQuery)
                    ' Every case reads Total the same way. A missing table or no rows gives 0. A
                    ' SQL SUM over no matching rows returns NULL, which also becomes 0. Otherwise
                    ' Total takes the sum.
                    If dtResult Is Nothing OrElse dtResult.Rows.Count = 0 Then
                        Total = 0
                    Else
                        Total = IIf(IsDBNull(dtResult.Rows(0).Item("DepAmount")), 0, dtResult.Rows(0).Item("DepAmount"))
                    End If
                    ' The list runs after the total, so dtResult is replaced by the detail rows
                    ' that the method returns.
                    dtResult = OpenDataTable(strQry.ToString)
                ' Groups by A.acno as well as customer, so a customer with several basetype 4 or 5
                ' accounts appears once per account. Ordering by clear balance ascending puts the
                ' most negative balances first.
                Case 1 ' Top Current Accounts 
                    strQry.Length = 0
                    ' The DBType = 2 form uses nvl and a trailing column alias; the other form
                    ' uses IsNull and the Limit = subquery syntax. Limit is each account's total
                    ' of limits whose status is not 9.
                    If DBType = 2 Then
                        strQry.Append("select A.CustomerNumber as CustNo, A.Name, sum(AM.ClearBalance) as DepAmount ,(Select Sum(L.amount) from LimitAccount L Where L.acno =A.acno and nvl(L.status,0) <>9) Limit from AccountMaster AM, Accounts A where AM.AcNo = A.AcNo And A.basetype in (4,5) and nvl(A.status,0) <> 9 " & strBrWhere & " group by A.acno ,A.CustomerNumber, A.Name order by sum(AM.ClearBalance) Asc")
                    Else
                        strQry.Append("select A.CustomerNumber as CustNo, A.Name, sum(AM.ClearBalance) as DepAmount ,Limit = (Select Sum(L.amount) from LimitAccount L Where L.acno =A.acno and IsNull(L.status,0) <>9) from AccountMaster AM, Accounts A where AM.AcNo = A.AcNo And A.basetype in (4,5) and IsNull(A.status,0) <> 9 " & strBrWhere & " group by A.acno ,A.CustomerNumber, A.Name order by sum(AM.ClearBalance) Asc")
                    End If
                    strQuery = "select sum(AM.ClearBalance) as DepAmount from AccountMaster AM, Accounts A where AM.AcNo = A.AcNo And A.basetype in (4,5) and " & GetIsNullForSQL() & "(A.status,0) <> 9 " & strBrWhere & " order by sum(AM.ClearBalance) Asc"

                    dtResult = OpenDataTable(strQuery)
                    If dtResult Is Nothing OrElse dtResult.Rows.Count = 0 Then
                        Total = 0
                    Else
                        Total = IIf(IsDBNull(dtResult.Rows(0).Item("DepAmount")), 0, dtResult.Rows(0).Item("DepAmount"))
                    End If

                    dtResult = OpenDataTable(strQry.ToString)
                Case 2 ' Top Drawing Power
                    ' A pDrwAcCus other than 1 gives a per-customer view of limits whose renewal
                    ' date is on or after the working date. A value of 1 gives a per-account view
                    ' as of pDrwDate.
                    If pDrwAcCus <> 1 Then  ' Drawing Power

                        strQry.Length = 0
                        If DBType = 2 Then
                            ' The candidates are the 100 accounts with the largest total
                            ' DrawingPower across all of LimitAccount. Oracle takes them by rownum
                            ' over an ordered inline view, and SQL Server by TOP 100. The outer
                            ' query then applies the branch, currency, status and renewal-date
                            ' filters and groups by customer. overdrawn adds clear balance to
                            ' drawing power on each row before summing.
                            strQry.Append("select a.CustomerNumber as custno, a.Name, sum(l.Amount) as limit, sum(l.drawingPower)  as DepAmount, sum(AM.ClearBalance) As Balance, sum(AM.ClearBalance + l.drawingPower) as overdrawn from LimitAccount l, accountmaster am, Accounts A where A.AcNo = AM.AcNo and l.acno = a.acno and nvl(a.status,0) <> 9 and nvl(l.status,0) <> 9 And l.renewalDate >= '" & GetDateStringForSQL(pWorkingDate) & "'" & strBrWhere & "and l.acno in ( select * from (select acno from LimitAccount GROUP BY ACNO order by SUM(DrawingPower) Desc) where rownum <=100 ) GROUP BY a.CustomerNumber, a.name order by sum(l.drawingpower) desc")
                        Else
                            strQry.Append("select a.CustomerNumber as custno, a.Name, sum(l.Amount) as limit, sum(l.drawingPower)  as DepAmount, sum(AM.ClearBalance) As Balance, sum(AM.ClearBalance + l.drawingPower) as overdrawn from LimitAccount l, accountmaster am, Accounts A where A.AcNo = AM.AcNo and l.acno = a.acno and IsNull(a.status,0) <> 9 and IsNull(l.status,0) <> 9 And l.renewalDate >= '" & GetDateStringForSQL(pWorkingDate) & "'" & strBrWhere & "and l.acno in ( select top 100 acno from LimitAccount GROUP BY ACNO order by SUM(DrawingPower) Desc) GROUP BY a.CustomerNumber, a.name order by sum(l.drawingpower) desc")
                        End If

                        ' This total covers every qualifying limit, not just the 100 candidate
                        ' accounts, so the listed rows need not add up to Total.
                        strQuery = "select sum(l.drawingPower) as DepAmount from accounts a, limitAccount l  where  a.acno = l.acno and " & GetIsNullForSQL() & "(a.status,0) <> 9 And " & GetIsNullForSQL() & "(l.status,0) <> 9 And l.renewalDate >= '" & GetDateStringForSQL(pWorkingDate) & "'" & strBrWhere

                        dtResult = OpenDataTable(strQuery)
                        If dtResult Is Nothing OrElse dtResult.Rows.Count = 0 Then
                            Total = 0
                        Else
                            Total = IIf(IsDBNull(dtResult.Rows(0).Item("DepAmount")), 0, dtResult.Rows(0).Item("DepAmount"))
                        End If
                        dtResult = OpenDataTable(strQry.ToString)
                    Else
                        strQry.Length = 0
                        If DBType = 2 Then
                            ' Balance as of pDrwDate falls back in three steps: the closing
                            ' balance on that exact date, then the opening balance of the first
                            ' later date in balances, then the account's own opening balance.
                            ' LimitDate is the latest renewal date among the account's limits
                            ' whose status is not 9. Only limits effective before pDrwDate are
                            ' summed.
                            strQry.Append(" select * from (select a.Acno as custno, a.Name, sum(l.Amount) as limit, sum(l.drawingPower)  as DepAmount, " & _
                                            " (select * from (Select renewalDate From LimitAccount where acno = A.acno and nvl(Status,0) <> 9" & _
                                            " Order by renewaldate desc) where rownum < 2) LimitDate, " & _
                                            " nvl((select closingbalance from balances b where b.acno=a.acno and b.trndate='" & GetDateStringForSQL(pDrwDate) & "' and b.branchcode=a.branchcode and rownum < 2), " & _
                                            " nvl((select * from (select openingbalance from balances b where b.trndate> '" & GetDateStringForSQL(pDrwDate) & "' and b.branchcode=a.branchcode and b.acno = a.acno order by b.trndate) where rownum < 2) " & _
                                            " ,nvl(a.openingbalance,0))) as Balance,0 as overdrawn from LimitAccount l, accountmaster am, Accounts A where A.AcNo = AM.AcNo and l.acno = a.acno  " & _
                                            " and nvl(a.status,0) <> 9 " & strBrWhere & "   and nvl(l.status,0) <> 9 and L.effectivedate < '" & GetDateStringForSQL(pDrwDate) & "'" & _
                                            " GROUP BY a.BranchCode, a.acno,a.name, openingbalance ")

                        Else
                            strQry.Append(" select top 100 a.Acno as custno, a.Name, sum(l.Amount) as limit, sum(l.drawingPower)  as DepAmount, " & _
                                            " LimitDate = (Select top 1 renewalDate From LimitAccount where acno = A.acno and IsNull(Status,0) <> 9" & _
                                            " Order by renewaldate desc), " & _
                                            " isnull((select top 1 closingbalance from balances b where b.acno=a.acno and b.trndate='" & GetDateStringForSQL(pDrwDate) & "' and b.branchcode=a.branchcode), " & _
                                            " isnull((select top 1 openingbalance from balances b where b.trndate> '" & GetDateStringForSQL(pDrwDate) & "' and b.branchcode=a.branchcode and b.acno = a.acno order by b.trndate) " & _
                                            " ,isnull(a.openingbalance,0))) as Balance,0 as overdrawn from LimitAccount l, accountmaster am, Accounts A where A.AcNo = AM.AcNo and l.acno = a.acno  " & _
                                            " and IsNull(a.status,0) <> 9  " & strBrWhere & "   and IsNull(l.status,0) <> 9 and L.effectivedate < '" & GetDateStringForSQL(pDrwDate) & "' GROUP BY a.BranchCode, a.acno,a.name, openingbalance ")
                        End If

                        ' A pOrder of 2 sorts by summed opening balance, ascending. Any other
                        ' value sorts by summed limit amount, largest first.
                        If pOrder = 2 Then
                            strQry.Append(" order by sum(openingbalance) ")
                        Else
                            strQry.Append(" order by sum(amount) desc")
                        End If
                        ' For Oracle, the sort sits inside the inline view opened by the leading
                        ' select * from (, and rownum is applied outside it, so the 100 rows kept
                        ' are the first 100 in that order. SQL Server's TOP 100 applies after the
                        ' ORDER BY of the same statement.
                        If DBType = 2 Then strQry.Append(") where rownum <= 100")


                        ' This total has no renewal-date or effective-date condition, unlike the
                        ' list above.
                        strQuery = "select sum(l.drawingPower) as DepAmount from accounts a, limitAccount l  where  a.acno = l.acno and " & GetIsNullForSQL() & "(a.status,0) <> 9 And " & GetIsNullForSQL() & "(l.status,0) <> 9 " & strBrWhere
                        dtResult = OpenDataTable(strQuery)
                        If dtResult Is Nothing OrElse dtResult.Rows.Count = 0 Then
                            Total = 0
                        Else
                            Total = IIf(IsDBNull(dtResult.Rows(0).Item("DepAmount")), 0, dtResult.Rows(0).Item("DepAmount"))
                        End If
                        dtResult = OpenDataTable(strQry.ToString)
                    End If
                Case 4 ' export Top Customers 

                    strQry.Length = 0
                    If DBType = 2 Then
                        ' Ranks customers by summed MonthlyTrnView amounts within the financial
                        ' year. The ranking is limited to the 100 accounts with the largest totals
                        ' among rows of type 21 or 26, crdr 4 to 6 and status 0. For those
                        ' accounts, the outer sum then takes all status-0 rows in the year, not
                        ' only the rows used for selection.
                        strQry.Append("select a.CustomerNumber CustNo, a.Name, sum(t.amount) as DepAmount from MonthlyTrnView t, Accounts a  where t.acno = a.acno " & strBrWhereTMV & strBrWhere & " and NVL(a.status,0) <> 9 and nvl(t.status,0) = 0  and t.acno in ( select * from (select acno from MonthlyTrnView where Type in (26,21) " & strBrWhereTMV & strTable & " and crdr >= 4 and crdr <= 6 and nvl(status,0) = 0 GROUP BY ACNO order by SUM(amount) Desc) where rownum <=100 ) GROUP BY a.CustomerNumber, a.name order by sum(t.amount) desc")
                    Else
                        strQry.Append("select a.CustomerNumber CustNo, a.Name, sum(t.amount) as DepAmount from MonthlyTrnView t, Accounts a  where t.acno = a.acno " & strBrWhereTMV & strBrWhere & " and IsNull(a.status,0) <> 9 and isnull(t.status,0) = 0 and t.acno in ( select top 100 acno from MonthlyTrnView where Type in (26,21) " & strBrWhereTMV & strTable & " and crdr >= 4 and crdr <= 6 and isnull(status,0) = 0 GROUP BY ACNO order by SUM(amount) Desc) GROUP BY a.CustomerNumber, a.name order by sum(t.amount) desc")
                    End If
                    ' The total uses the same selection subquery without the 100-account cap.
                    strQuery = "select sum(t.amount) as DepAmount from MonthlyTrnView t, accounts a  where t.acno = a.acno " & strBrWhereTMV & strBrWhere & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 and " & GetIsNullForSQL() & "(t.status,0) = 0  and t.acno in ( select acno from MonthlyTrnView where Type in (26,21) " & strBrWhereTMV & strTable & " and crdr >= 4 and crdr <= 6  and  " & GetIsNullForSQL() & "(status,0) = 0 GROUP BY ACNO )"
                    dtResult = OpenDataTable(strQuery)
                    If dtResult Is Nothing OrElse dtResult.Rows.Count = 0 Then
                        Total = 0
                    Else
                        Total = IIf(IsDBNull(dtResult.Rows(0).Item("DepAmount")), 0, dtResult.Rows(0).Item("DepAmount"))
                    End If

                    dtResult = OpenDataTable(strQry.ToString)
                ' Same shape as case 4, except that the selection subquery takes crdr 1 to 3.
                Case 3 ' Import Top Customers 

                    strQry.Length = 0
                    If DBType = 2 Then
                        strQry.Append("select a.CustomerNumber CustNo, a.Name, sum(t.amount) as DepAmount from MonthlyTrnView t, accounts a  where t.acno = a.acno " & strBrWhereTMV & strBrWhere & " and nvl(a.status,0) <> 9 and nvl(t.status,0) = 0 and t.acno in (select * from (select acno from MonthlyTrnView where Type in (26,21) " & strBrWhereTMV & strTable & " and crdr >= 1 and crdr <= 3 and nvl(status,0) = 0 GROUP BY ACNO order by SUM(amount) Desc) where rownum <=100 ) GROUP BY a.CustomerNumber, a.name order by sum(t.amount) desc")
                    Else
                        strQry.Append("select a.CustomerNumber CustNo, a.Name, sum(t.amount) as DepAmount from MonthlyTrnView t, accounts a  where t.acno = a.acno " & strBrWhereTMV & strBrWhere & " and IsNull(a.status,0) <> 9 and isnull(t.status,0) = 0 and t.acno in ( select top 100 acno from MonthlyTrnView where Type in (26,21) " & strBrWhereTMV & strTable & " and crdr >= 1 and crdr <= 3 and isnull(status,0) = 0 GROUP BY ACNO order by SUM(amount) Desc) GROUP BY a.CustomerNumber, a.name order by sum(t.amount) desc")
                    End If
                    strQuery = "select sum(t.amount) as DepAmount from MonthlyTrnView t, accounts a  where t.acno = a.acno " & strBrWhereTMV & strBrWhere & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 and " & GetIsNullForSQL() & "(t.status,0) = 0  and t.acno in ( select acno from MonthlyTrnView where Type in (26,21) " & strBrWhereTMV & strTable & " and crdr >= 1 and crdr <= 3 and " & GetIsNullForSQL() & "(status,0) = 0 GROUP BY ACNO )"
                    dtResult = OpenDataTable(strQuery)
                    If dtResult Is Nothing OrElse dtResult.Rows.Count = 0 Then
                        Total = 0
                    Else
                        Total = IIf(IsDBNull(dtResult.Rows(0).Item("DepAmount")), 0, dtResult.Rows(0).Item("DepAmount"))
                    End If

                    dtResult = OpenDataTable(strQry.ToString)
                Case 5 ' Account holding Customers
                    ' With DBType 1 the "#" name makes a session-local temp table. Otherwise
                    ' an ordinary table with a name unique to this call is used, dropped before and after use.
                    If DBType = 1 Then '- Different table for SQL Scripts
                        TopCustomertable = "#" & "TOPCUST"
                    Else
                        TopCustomertable = "TOPCUST" & System.Guid.NewGuid().ToString("N").Substring(0, 20)
                    End If
                    ' Dropping first clears any table of the same name left in the session before
                    ' it is created again.
                    DropTableExist(TopCustomertable)
                    strQry.Length = 0
                    strQry.Append("create table " & TopCustomertable & " ( custNo Int, NoAccounts int)")
                    ExecuteQuery(strQry.ToString, False)
                    strQry.Length = 0
                    ' The first insert counts deposits with a status other than 9 for each
                    ' customer. The second insert counts accountmaster rows for each customer
                    ' whose account status is not 9. Each insert adds its own rows, so a customer
                    ' found in both sources appears twice in the final list, once per source.
                    strQry.Append("insert into " & TopCustomertable & " select A.CustomerNumber as CustNo, count(D.acno) from depositmaster D,Accounts A where " & GetIsNullForSQL() & "(D.status,0) <> 9 and A.AcNo = D.AcNo " & strBrWhere & " group by A.CustomerNumber order by count(A.CustomerNumber) desc")
                    ExecuteQuery(strQry.ToString, False)
                    strQry.Length = 0
                    strQry.Append("insert into " & TopCustomertable & " select A.CustomerNumber as CustNo, count(D.acno) from accountmaster D,Accounts A where " & GetIsNullForSQL() & "(A.status,0) <> 9 and A.AcNo = D.AcNo " & strBrWhere & " group by A.CustomerNumber order by count(A.CustomerNumber) desc")
                    ExecuteQuery(strQry.ToString, False)
                    strQry.Length = 0
                    ' Names come from customer by code. A custno with no customer record drops out
                    ' of the list but still counts in Total.
                    strQry.Append("select t.custno, c.Name, t.NoAccounts as DepAmount  from " & TopCustomertable & " t, customer c  where t.custno = c.code order by t.NoAccounts Desc")
                    ' Total here is the sum of all account counts in the work table.
                    strQuery = "select sum(t.NoAccounts) as DepAmount  from " & TopCustomertable & " t"
                    dtResult = OpenDataTable(strQuery, "MaxAcNoOfCust", False)
                    If dtResult Is Nothing OrElse dtResult.Rows.Count = 0 Then
                        Total = 0
                    Else
                        Total = IIf(IsDBNull(dtResult.Rows(0).Item("DepAmount")), 0, dtResult.Rows(0).Item("DepAmount"))
                    End If
                    dtResult = OpenDataTable(strQry.ToString, False)

                Case 7 ' top NPA ACs
                    strQry.Length = 0
                    If DBType = 2 Then
                        ' Covers accounts flagged NPA = 1, one row per account with its limit
                        ' total. order by 3 refers to DepAmount by position, so adding a column
                        ' before it changes the sort. The sort is ascending by summed clear
                        ' balance.
                        strQry.Append("Select A.CustomerNumber CustNo, A.Name, Sum(AM.ClearBalance) as DepAmount ,(Select Sum(L.amount) from LimitAccount L Where L.acno =A.acno and NVL(L.status,0) <>9) Limit from AccountMaster AM, Accounts A where AM.AcNo = A.AcNo and AM.NPA = 1 " & strBrWhere & " group by A.acno ,A.CustomerNumber, A.Name order by 3")
                    Else
                        strQry.Append("Select A.CustomerNumber CustNo, A.Name, Sum(AM.ClearBalance) as DepAmount ,Limit = (Select Sum(L.amount) from LimitAccount L Where L.acno =A.acno and IsNull(L.status,0) <>9) from AccountMaster AM, Accounts A where AM.AcNo = A.AcNo and AM.NPA = 1 " & strBrWhere & " group by A.acno ,A.CustomerNumber, A.Name order by 3")
                    End If
                    strQuery = "Select Sum(AM.ClearBalance) as DepAmount from AccountMaster AM, Accounts A where A.AcNo = AM.AcNO and AM.NPA = 1 " & strBrWhere & " and " & GetIsNullForSQL() & "(A.status,0) <> 9"

                    dtResult = OpenDataTable(strQuery)
                    If dtResult Is Nothing OrElse dtResult.Rows.Count = 0 Then
                        Total = 0
                    Else
                        Total = IIf(IsDBNull(dtResult.Rows(0).Item("DepAmount")), 0, dtResult.Rows(0).Item("DepAmount"))
                    End If
                    dtResult = OpenDataTable(strQry.ToString)
                Case 8 ' Top Deposits (FD)
                    strQry.Length = 0
                    If DBType = 2 Then
                        ' Computes the average closing balance per basetype 2 account, from the
                        ' start of the financial year up to pWorkingDate, as sum divided by count
                        ' of its balances rows. The Oracle form casts the result to number(17,2).
                        ' Rows group by account, so a customer with several accounts appears once
                        ' per account.
                        strQry.Append("select a.CustomerNumber custno, a.name, cast((sum(b.ClosingBalance) / count(b.ClosingBalance)) as number(17,2)) As DepAmount " & _
                                            " from balances b, accounts a where a.basetype = 2 and " & GetIsNullForSQL() & "(a.status,0) <> 9 and TRNDATE >= '" & strDateWhere & "' AND trndate <= '" & pWorkingDate.ToString(SQLDATEFORMAT) & "' and b.acno = a.acno " & strBrWhere & " group by b.acno, a.customerNumber, a.name order by DepAmount Desc")
                        ' The total is one average over all matching balance rows, not an average
                        ' of the per-account figures. For example, an account at 100 for two days
                        ' and another at 400 for three days give 1400 / 5 = 280, while their own
                        ' averages are 100 and 400.
                        strQuery = "select cast((sum(b.ClosingBalance) / count(b.ClosingBalance)) as number(17,2)) As DepAmount  " & _
                                    "from balances b,accounts a where a.basetype = 2 and " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.acno = b.acno and TRNDATE >= '" & strDateWhere & "'  AND trndate <= '" & pWorkingDate.ToString(SQLDATEFORMAT) & "' and b.branchcode=a.branchcode " & strBrWhere & " "
                    Else
                        strQry.Append("select a.CustomerNumber custno, a.name, (sum(b.ClosingBalance) / count(b.ClosingBalance)) As DepAmount " & _
                                            " from balances b, accounts a where a.basetype = 2 and " & GetIsNullForSQL() & "(a.status,0) <> 9 and TRNDATE >= '" & strDateWhere & "' AND trndate <= '" & pWorkingDate.ToString(SQLDATEFORMAT) & "' and b.acno = a.acno " & strBrWhere & " group by b.acno, a.customerNumber, a.name order by DepAmount Desc")
                        strQuery = "select (sum(b.ClosingBalance) / count(b.ClosingBalance)) As DepAmount  " & _
                                    "from balances b,accounts a where a.basetype = 2 and " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.acno = b.acno and TRNDATE >= '" & strDateWhere & "'  AND trndate <= '" & pWorkingDate.ToString(SQLDATEFORMAT) & "' and b.branchcode=a.branchcode " & strBrWhere & " "
                    End If
                    dtResult = OpenDataTable(strQuery)
                    If dtResult Is Nothing OrElse dtResult.Rows.Count = 0 Then
                        Total = 0
                    Else
                        Total = IIf(IsDBNull(dtResult.Rows(0).Item("DepAmount")), 0, dtResult.Rows(0).Item("DepAmount"))
                    End If
                    dtResult = OpenDataTable(strQry.ToString)
                ' Same as case 8 for basetype 3 accounts. The SQL Server form also casts, to
                ' numeric(17,2). These two calls pass TableName to OpenDataTable, unlike the other
                ' cases.
                Case 9 ' Top CBs recurring
                    strQry.Length = 0
                    If DBType = 2 Then
                        strQry.Append("select a.CustomerNumber custno, a.name, cast((sum(b.ClosingBalance) / count(b.ClosingBalance)) as  number(17,2)) As DepAmount " & _
                                            " from balances b, accounts a where a.basetype = 3 and " & GetIsNullForSQL() & "(a.status,0) <> 9 and TRNDATE >= '" & strDateWhere & "' AND trndate <= '" & pWorkingDate.ToString(SQLDATEFORMAT) & "' and b.acno = a.acno " & strBrWhere & " group by b.acno, a.customerNumber, a.name order by DepAmount Desc")
                        strQuery = "select cast((sum(b.ClosingBalance) / count(b.ClosingBalance))  as  number(17,2)) As DepAmount " & _
                                    " from balances b,accounts a where a.basetype = 3 and " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.acno = b.acno and TRNDATE >= '" & strDateWhere & "'  AND trndate <= '" & pWorkingDate.ToString(SQLDATEFORMAT) & "' and b.branchcode=a.branchcode " & strBrWhere & " "
                    Else
                        strQry.Append("select a.CustomerNumber custno, a.name, cast((sum(b.ClosingBalance) / count(b.ClosingBalance)) as  numeric(17,2)) As DepAmount " & _
                                            " from balances b, accounts a where a.basetype = 3 and " & GetIsNullForSQL() & "(a.status,0) <> 9 and TRNDATE >= '" & strDateWhere & "' AND trndate <= '" & pWorkingDate.ToString(SQLDATEFORMAT) & "' and b.acno = a.acno " & strBrWhere & " group by b.acno, a.customerNumber, a.name order by DepAmount Desc")
                        strQuery = "select cast((sum(b.ClosingBalance) / count(b.ClosingBalance))  as  numeric(17,2)) As DepAmount " & _
                                   " from balances b,accounts a where a.basetype = 3 and " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.acno = b.acno and TRNDATE >= '" & strDateWhere & "'  AND trndate <= '" & pWorkingDate.ToString(SQLDATEFORMAT) & "' and b.branchcode=a.branchcode " & strBrWhere & " "
                    End If
                    dtResult = OpenDataTable(strQuery, TableName)
                    If dtResult Is Nothing OrElse dtResult.Rows.Count = 0 Then
                        Total = 0
                    Else
                        Total = IIf(IsDBNull(dtResult.Rows(0).Item("DepAmount")), 0, dtResult.Rows(0).Item("DepAmount"))
                    End If
                    dtResult = OpenDataTable(strQry.ToString, TableName)
                Case 6
                    strQry.Length = 0
                    If DBType = 2 Then
                        ' Sums overdue5 from loandetails per basetype 4 or 5 account, largest
                        ' first, alongside each account's total of limits whose status is not 9.
                        strQry.Append("select A.CustomerNumber as CustNo, A.Name, sum(AM.overdue5) as DepAmount ,(Select Sum(L.amount) from LimitAccount L Where L.acno =A.acno and nvl(L.status,0) <>9) Limit from loandetails AM, Accounts A where AM.AcNo = A.AcNo And A.basetype in (4,5) and nvl(A.status,0) <> 9 " & strBrWhere & " group by A.acno ,A.CustomerNumber, A.Name order by sum(AM.overdue5) desc")
                    Else
                        strQry.Append("select A.CustomerNumber as CustNo, A.Name, sum(AM.overdue5) as DepAmount ,Limit = (Select Sum(L.amount) from LimitAccount L Where L.acno =A.acno and IsNull(L.status,0) <>9) from loandetails AM, Accounts A where AM.AcNo = A.AcNo And A.basetype in (4,5) and IsNull(A.status,0) <> 9 " & strBrWhere & " group by A.acno ,A.CustomerNumber, A.Name order by sum(AM.overdue5) desc")
                    End If
                    strQuery = "select sum(AM.overdue5) as DepAmount from loandetails AM, Accounts A where AM.AcNo = A.AcNo And A.basetype in (4,5) and " & GetIsNullForSQL() & "(A.status,0) <> 9 " & strBrWhere
                    dtResult = OpenDataTable(strQuery)
                    If dtResult Is Nothing OrElse dtResult.Rows.Count = 0 Then
                        Total = 0
                    Else
                        Total = IIf(IsDBNull(dtResult.Rows(0).Item("DepAmount")), 0, dtResult.Rows(0).Item("DepAmount"))
                    End If
                    dtResult = OpenDataTable(strQry.ToString)
            End Select
            Return dtResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsByQuery", gModuleName, True)
        Finally
            ' Finally runs after the Return value has been taken, so dropping the work table,
            ' calling cnClose and clearing dtResult do not affect the table handed back. The case
            ' 5 table is dropped here whether the method returned or threw.
            DropTableExist(TopCustomertable, True)

            cnClose()
            dtResult = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gathers one guarantee for application printing. It returns the account and customer address
    ''' and phones, the branch name, the account's introducer from AccountMaster, and the
    ''' guarantee's ReferenceAcNo under the name IntroducerAcNo. All five tables are inner-joined,
    ''' so a missing customer, branch or AccountMaster row yields no rows. The account must belong
    ''' to pBranchCode and must not have status 9.
    ''' </summary>
    Public Function GetRecordsForBGAppPrinting(ByVal pBranchCode As Integer, ByVal pAcNo As Double, _
        ByVal pGuaranteeNo As Integer) As DataTable
        Try
            Dim strQuery As String
            strQuery = " select A.AcNo, GI.GuaranteeNo, GI.Favouring, GI.Address as FAddress, " & _
                        " A.Name as AcName, C.ResAddress1,C.ResAddress2,C.ResAddress3, " & _
                        " a.CurrencyCode , " & _
                        " c.resphone1,c.resphone2, AM.IntroducerAcNo as OrgIntroducerAcNo, GI.ReferenceAcNo as IntroducerAcNo ," & _
                        " B.Name as BrName,GI.Details, GI.GrntPeriodMM, " & _
                        " GI.GrntPeriodDD, " & _
                        " GI.Amount, GI.ExpiryDate, GI.MarginPct from Accounts A, Customer C, GuaranteeIssue GI, " & _
                        " AccountMaster AM, BranchMaster B  Where a.BranchCode = b.Code and" & _
                        " a.CustomerNumber = C.Code And a.Status <> 9 And a.Acno = GI.Acno and A.BranchCode = " & pBranchCode & " and AM.AcNo = A.AcNo" & _
                        " and GI.AcNo = " & pAcNo & _
                        " And GI.GuaranteeNo = " & pGuaranteeNo
            Return OpenDataTable(strQuery)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForBGAppPrinting", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns a smaller set for the guarantee document: the favouring party and its address, the
    ''' account holder and customer address, currency, amount and expiry. It applies the same branch
    ''' and status-9 conditions as the application query. MarkDocPrinted updates the DocPrinted flag
    ''' on this same branch, account and guarantee key.
    ''' </summary>
    Public Function GetRecordsForBGDocPrinting(ByVal pBranchCode As Integer, ByVal pAcNo As Double, _
        ByVal pGuaranteeNo As Integer) As DataTable
        Try
            Dim strQuery As String
            strQuery = " select A.AcNo, GI.GuaranteeNo, GI.Favouring, GI.Address as FAddress, " & _
                        "A.Name as AcName, C.ResAddress1,C.ResAddress2,C.ResAddress3, " & _
                        " a.CurrencyCode , GI.Amount, GI.ExpiryDate  from Accounts A, Customer C, GuaranteeIssue GI " & _
                        " Where a.CustomerNumber = C.Code And a.Status <> 9 and A.BranchCode = " & pBranchCode & " and A.AcNo = GI.AcNo and GI.AcNo = " & pAcNo & _
                        " And GI.GuaranteeNo = " & pGuaranteeNo
            Return OpenDataTable(strQuery)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForBGDocPrinting", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Finds the account type named in the guarantee type's NPAAcType field, matched on currency
    ''' and live in pBranchID. It returns the next account number as LastAccountNumber + 1, reading
    ''' a null counter as 0: a null counter gives 1, and a counter of 57 gives 58. The counter is
    ''' only read here, not advanced.
    ''' </summary>
    Public Function GetDeposittypeForBGAcType(ByVal pBGAcType As Integer, ByVal pBranchID As Integer) As DataTable
        Try
            Dim strQuery As String
            strQuery = " select AT.Code,AT.AlphaCode,AT.BaseType," & _
                        GetIsNullForSQL() & "(B.LastAccountNumber,0)+1 as LastAccountNumber,AT.CurrencyCode " & _
                        " from AccountType AT, AccountType ATBG, AccountTypeBranchParameters B " & _
                        " Where AT.Code = ATBG.NPAAcType And AT.CurrencyCode=ATBG.CurrencyCode And AT.Code=B.Code " & _
                        " And UPPER(AT.CurrencyCode)=UPPER(B.CurrencyCode) And B.Live=1 " & _
                        " And B.BranchCode=" & pBranchID & " and ATBG.code= " & pBGAcType
            Return OpenDataTable(strQuery)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForBGDocPrinting", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Sets DocPrinted to 1 for one guarantee keyed on branch, account and guarantee number. It
    ''' returns True once ExecuteQuery completes; a failure comes back as the wrapped exception.
    ''' </summary>
    Public Function MarkDocPrinted(ByVal pBranchCode As Integer, ByVal pAcNo As Double, _
        ByVal pGuaranteeNo As Integer) As Boolean
        Try
            Dim strQuery As String
            strQuery = " Update GuaranteeIssue Set DocPrinted=1 " & _
                        " Where BranchCode = " & pBranchCode & _
                        " and AcNo = " & pAcNo & _
            " And GuaranteeNo = " & pGuaranteeNo

            ExecuteQuery(strQuery, True)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkDocPrinted", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Bulk-retires every guarantee across all branches whose expiry date is on or before
    ''' pWorkingDate and whose status is not already invoked, revoked, retired or cancelled. The
    ''' retirement is recorded as authorised at once, with pOperator as both operator and
    ''' supervisor, so these rows never wait in the retire queue of GetUnAuthorisedList. A null
    ''' status fails the NOT IN test, so such rows stay untouched.
    ''' </summary>
    Public Function MarkGuaranteeRetireAtDayEnd(ByVal pWorkingDate As Date, ByVal pOperator As Integer) As Boolean
        Dim strQuery As String
        Try
            strQuery = "Update GuaranteeIssue Set status=" & CInt(eGuaranteeStatus.Retired) & ", RetireDate='" & GetDateStringForSQL(pWorkingDate) & "', RetireReason='Guarantee Auto-Expired', " & _
                       " RetireOperator=" & pOperator & ", RetireSupervisor=" & pOperator & ", " & _
                       " RetireAuthorised=1 Where ExpiryDate <= '" & GetDateStringForSQL(pWorkingDate) & "' and status Not in (" & eGuaranteeStatus.Invoked & "," & eGuaranteeStatus.Revoked & "," & eGuaranteeStatus.Retired & "," & eGuaranteeStatus.Cancelled & ")"
            ExecuteQuery(strQuery, True)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkGuaranteeRetireAtDayEnd", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Selects the same kind of candidates as MarkGuaranteeRetireAtDayEnd but with a strict
    ''' comparison. A guarantee expiring on pWorkingDate itself is not listed here, while the
    ''' day-end update does include it.
    ''' </summary>
    Public Function GetListToMarkGuaranteeRetireAtDayBegin(ByVal pWorkingDate As Date) As DataTable
        Dim strQuery As String
        Try
            strQuery = "Select AcNo,GuaranteeNo From GuaranteeIssue " & _
                       " Where ExpiryDate < '" & GetDateStringForSQL(pWorkingDate) & "' and status Not in (" & eGuaranteeStatus.Invoked & "," & eGuaranteeStatus.Revoked & "," & eGuaranteeStatus.Retired & "," & eGuaranteeStatus.Cancelled & ")"
            Return OpenDataTable(strQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkGuaranteeRetireAtDayBegin", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns every guarantee on one account, with the full column list from GetSelectQuery.
    ''' </summary>
    Public Function GetListByAcNo(ByVal pAcno As Long) As DataTable
        Dim strQuery As String
        Try
            strQuery = dbHelper.GetSelectQuery(TableName) & " where AcNo = " & pAcno
            Return OpenDataTable(strQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The guarantee number is looked up without an account, so every account holding that number
    ''' comes back, one row each. The result can also be empty.
    ''' </summary>
    Public Function GetAcNoByGuaranteeNo(ByVal pGntNo As Integer) As DataTable
        Dim strQuery As String
        Try
            strQuery = "Select AcNo From GuaranteeIssue where GuaranteeNo = " & pGntNo
            Return OpenDataTable(strQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Proposes the next FD account number. It looks at guarantees whose account number begins with
    ''' the same first seven characters as acNo and returns their highest fdacno plus one, or the
    ''' caller's fdAcNo when that highest value is 0. For example, a stored maximum of 500 returns
    ''' 501. An acNo of fewer than seven digits makes Substring throw, and the exception is rethrown
    ''' wrapped.
    ''' </summary>
    Public Function GetNextFDAcNo(ByVal acNo As Long, ByVal fdAcNo As Long) As Long
        Dim tmpFdAcno As Long
        Dim stmt As String = ""
        Try
            Select Case DBType
                Case DataBaseTypeEnum.SQLServer
                    ' Both dialects convert the stored acno to text and compare its first seven
                    ' characters with the leading seven digits of acNo.
                    stmt = "select isnull(max(fdacno),0) from guaranteeissue where substring(cast(acno as varchar),1,7)=" & acNo.ToString.Substring(0, 7)
                Case DataBaseTypeEnum.Oracle
                    stmt = "select max(nvl(fdacno,0)) from guaranteeissue where substr(acno,1,7)=" & acNo.ToString.Substring(0, 7)
            End Select
            ' Appending an empty string turns a null scalar into text, so Val reads it as 0 and
            ' the caller's fdAcNo is returned.
            tmpFdAcno = Val(ExecuteScalar(stmt) & "")
            If tmpFdAcno = 0 Then
                Return fdAcNo
            Else
                Return tmpFdAcno + 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextFDAcNo", gModuleName, True)
        End Try
    End Function

End Class
