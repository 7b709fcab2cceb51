' Builds SQL text against the branch cheque-book stock table and returns the rows as DataTables
' through the inherited OpenDataTable, or writes changes through UpdateDataTable and ExecuteQuery.
' Most lookups select a run of books by start page, from the given start number up to start +
' books × pages − 1, then narrow by branch, series, pages, status, user id, loose-book flag and,
' where given, currency. Where SQL Server and Oracle need different syntax to pick the lowest
' start page per series, the method branches on DBType. Every method catches any exception, wraps
' it with basGen.LANVOVEXError together with its own name and the module name, and rethrows it, so
' callers always receive errors in that wrapped form.
Option Explicit On

Imports System.Text
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Data-access class for branch-level cheque-book stock; the connection, dbHelper, DBType and the
''' query helpers all come from DataCommon.
''' </summary>
Public Class dChequeBookStockTrnBr
    Inherits DataCommon

    ''' <summary>
    ''' Used by GetRecord, InsertUpdateRecord, GetUniqueRecordByParam and the other helper-built
    ''' selects as the table to query, by GetNextAutoNo as the counter key, and as the name argument
    ''' passed to every OpenDataTable call, including queries that read other tables.
    ''' </summary>
    Private Const TableName As String = "ChequeBookStockTrnBr"
    ''' <summary>
    ''' Passed as the module argument to basGen.LANVOVEXError in every Catch block, so a wrapped
    ''' error names this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChequeBookStockTrnBr"

#Region "Methods"

    '****************************************************************
    'Purpose   : Get Details of one record
    'Inputs    : Auto
    'Outputs   : Datatable
    'Returns   : Datatable
    'Created on: 1/9/2006
    '****************************************************************
    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As String = "") As DataTable

        Try
            ' An empty or blank query means the default select on this table filtered by Auto;
            ' because sQuery is ByRef, the caller gets back the query that was actually run.
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where auto=" & lgAuto
            End If

            ' A caller-supplied query is run as is, and lgAuto is then ignored.
            GetRecord = OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)

        End Try
    End Function

    '****************************************************************
    'Purpose   : This procedure Inserts new records and updates changed ones
    'Inputs    : Datatable
    'Outputs   : Nothing
    'Returns   : True
    'Created on: 1/9/2006
    '****************************************************************
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        ' The Try covers GetNextAutoNo, the numbering loop and the save, so a failure in any of
        ' them reaches the same wrapper.
        Try

            'Updates done for issue to Teller, 
            'Return to Branch by Teller and Return to HO by Branch/Teller

            Dim lgIndexOf As Integer = GetNextAutoNo(TableName)
            ' GetNextAutoNo is read once, and the new rows are numbered from it in table order;
            ' for example, a next value of 500 with three added rows gives Auto values 500, 501
            ' and 502.
            Dim dr As DataRow

            ' Only rows in the Added state get a number, so modified and deleted rows keep their
            ' stored Auto and no Auto is used up for them.
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr.Item("Auto") = lgIndexOf
                    lgIndexOf += 1
                End If
            Next

            ' Numbers are assigned before the save so every inserted row already carries its key
            ' when UpdateDataTable writes the table; the function returns whatever UpdateDataTable
            ' returns.
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)

        End Try
    End Function

    '****************************************************************
    'Purpose   : This function Selects the series available for issue.
    'Inputs    : BranchId/Pages/UserId/CurrencyCode
    'Outputs   : Datatable
    'Returns   : Datatable
    'Created on: 1/9/2006
    '****************************************************************
    Public Function GetAvailableSeriesForIssue(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal lgUserId As Integer, Optional ByRef pCurrencyCode As String = "") As DataTable


        ' The query is built in pieces because both the currency filter and the user filter are
        ' optional.
        Dim sbQuery As New StringBuilder
        Dim strSubSQL As String = ""
        Try

            ' A blank currency code adds no currency filter; a non-blank one is compared
            ' case-insensitively, with single quotes doubled so an apostrophe stays inside the SQL
            ' literal.
            If pCurrencyCode.Trim <> "" Then
                strSubSQL = " and UPPER(c.currencycode)='" & pCurrencyCode.ToUpper().Replace("'", "''") & "'"
            End If

            ' Grouping by series, currency and cheque type with MIN(StartPage) yields one row per
            ' group carrying its lowest matching start page; rows with a null currency are left
            ' out, and a null status or null loose flag counts the same as 0.
            sbQuery.Append(" select c.series,min(c.StartPage) as StartPage,c.CurrencyCode,c.ChequeType " & _
            " from chequebookstocktrnbr c" & _
            " Where c.currencycode is not null " & _
            " and c.Pages = " & intPages & _
            "  and c.BranchCode = " & lgBranchId & _
            " and (c.Status = 0 or c.status is null)" & _
            " and (c.IsLooseCheqBook is Null Or c.IsLooseCheqBook=0)" & _
             strSubSQL)

            ' A user id of 0 selects rows with no user id; any other value selects only that
            ' user's rows.
            If lgUserId = 0 Then
                sbQuery.Append(" and c.userid is null")
            Else
                sbQuery.Append(" and c.userid=" & lgUserId)
            End If

            ' The GROUP BY must follow all of the WHERE conditions, so it is appended last.
            sbQuery.Append(" group by c.series,c.currencycode,c.ChequeType order by c.series ")

            GetAvailableSeriesForIssue = OpenDataTable(sbQuery.ToString(), TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetAvailableSeriesForIssue", gModuleName, True)

        Finally
            ' Only the local reference is cleared here; the result has already been assigned.
            If sbQuery IsNot Nothing Then sbQuery = Nothing
        End Try
    End Function

    '****************************************************************
    'Purpose   : To fetch series list to mark ChequeBooks for issue to Teller
    'Inputs    : BranchId/Pages
    'Outputs   : Datatable
    'Returns   : Datatable
    'Created on: 1/9/2006
    '****************************************************************
    Public Function GetListToMarkForTeller(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal strChqSr As String, ByVal intStatus As Short, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer, Optional ByRef pCurrencyCode As String = "") As DataTable

        Dim strSQL As String
        Dim strSubSQL As String = ""

        Try

            ' Same optional, case-insensitive currency filter as in GetAvailableSeriesForIssue.
            If pCurrencyCode.Trim <> "" Then
                strSubSQL = " and UPPER(currencycode)='" & pCurrencyCode.ToUpper().Replace("'", "''") & "'"
            End If


            ' Start pages are matched over the block of books: for a start of 101 with 3 books of
            ' 25 pages the range is 101 to 175, which takes in the books starting at 101, 126 and
            ' 151. Only rows with no user id, the exact status given and no loose flag qualify.
            ' With 0 books the upper bound falls below the start, so no row matches.
            strSQL = dbHelper.GetSelectQuery("chequebookstocktrnbr") & " where branchcode=" & lgBranchId & " and pages=" & intPages & " and UPPER(series)='" & strChqSr.ToUpper().Replace("'", "''") & "' and userid is null and status=" & intStatus & " and startpage between " & lgStartNo & " and " & (lgStartNo + (lgNoofBooks * intPages) - 1) & " and (IslooseCheqBook Is Null Or IsLooseCheqBook=0) " & strSubSQL
            GetListToMarkForTeller = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetListToMarkForTeller", gModuleName, True)

        End Try

    End Function

    '****************************************************************
    'Purpose   : To fetch series list to mark ChequeBooks draw from Teller
    'Outputs   : Datatable
    'Returns   : Datatable
    'Created on: 2/2/2007
    '****************************************************************
    Public Function GetListToMarkCustomer(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal strChqSr As String, ByVal intStatus As Short, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer, ByVal lngUserId As Integer, ByVal pCurrencyCode As String) As DataTable

        Dim strSQL As String

        Try

            ' Currency is required here, and because it is compared inside the base condition, a
            ' blank code matches only rows whose upper-cased currency is blank.
            strSQL = dbHelper.GetSelectQuery("chequebookstocktrnbr") & " where UPPER(currencycode)='" & pCurrencyCode.ToUpper().Replace("'", "''") & "' and branchcode=" & lgBranchId & " and pages=" & intPages & " and UPPER(series)='" & strChqSr.ToUpper().Replace("'", "''") & "' and status=" & intStatus & " and startpage between " & lgStartNo & " and " & (lgStartNo + (lgNoofBooks * intPages) - 1) & " and (IslooseCheqBook Is Null Or IsLooseCheqBook=0)"

            ' A positive user id restricts the result to that user's books; zero or any negative
            ' value selects rows with no user id instead.
            If lngUserId > 0 Then
                strSQL = strSQL & " and userid=" & lngUserId
            Else
                strSQL = strSQL & " and userid is null"
            End If

            ' The status filter is the one the caller passes, so the same query serves every stage
            ' the caller uses it for.
            GetListToMarkCustomer = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetListToMarkCustomer", gModuleName, True)

        End Try
    End Function

    '****************************************************************
    'Purpose   : To Mark/UnMark ChequeBooks as loose
    'Inputs    : Mark/BranchId/Pages/Series/StartNo/NoofBooks
    'Returns   : True
    'Created on: 4/11/2007
    '****************************************************************
    Public Function Mark_UnMarkChequeBooksAsLoose(ByVal iMark As Short, ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal strChqSr As String, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer) As Boolean


        Dim strSQL As String = ""

        Try
            ' Marking (1) sets both the loose flag and status 1, and touches only books in the
            ' range that are at status 0 and not yet loose.
            If iMark = 1 Then
                strSQL = "Update ChequeBookStockTrnBr Set IsLooseCheqBook=1,Status=1 where branchcode=" & lgBranchId & " and pages=" & intPages & " and UPPER(series)='" & strChqSr.ToUpper().Replace("'", "''") & "' and status=0 and startpage between " & lgStartNo & " and " & (lgStartNo + (lgNoofBooks * intPages) - 1) & " and (IslooseCheqBook Is Null Or IsLooseCheqBook=0)"

            ElseIf iMark = 2 Then
                ' Unmarking (2) reverses this, touching only books at status 1 that carry the
                ' loose flag, so rows in other states inside the range are left unchanged.
                strSQL = "Update ChequeBookStockTrnBr Set IsLooseCheqBook=0,Status=0 where branchcode=" & lgBranchId & " and pages=" & intPages & " and UPPER(series)='" & strChqSr.ToUpper().Replace("'", "''") & "' and status=1 and startpage between " & lgStartNo & " and " & (lgStartNo + (lgNoofBooks * intPages) - 1) & " and (IslooseCheqBook=1)"

            End If
            ' For any other iMark value the statement text remains empty when it is passed here.
            ExecuteQuery(strSQL, True, 180)

            ' True only reports that the statement ran without an exception; it does not report
            ' how many rows changed.
            Mark_UnMarkChequeBooksAsLoose = True

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "Mark_UnMarkChequeBooksAsLoose", gModuleName, True)

        End Try

    End Function

    '****************************************************************
    'Purpose   : To fetch series list to mark ChequeBooks for return to Branch by Teller
    'Inputs    : BranchId/UserId/Pages
    'Outputs   : Datatable
    'Returns   : Datatable
    'Created on: 1/9/2006
    '****************************************************************
    Public Function GetSeriesListToMarkReturnByTellerToBr(ByVal lgBranchId As Integer, ByVal lgUserId As Integer, ByVal intPages As Short, Optional ByRef pCurrencyCode As String = "") As DataTable


        Dim strSQL As String
        Dim strSubSQL As String = ""

        Try

            'A007 Starts
            If pCurrencyCode.Trim <> "" Then
                ' Optional currency filter, trimmed and compared case-insensitively with quotes
                ' doubled.
                strSubSQL = " and UPPER(c.currencycode)='" & pCurrencyCode.ToUpper().Replace("'", "''") & "'"
            End If
            'A007 Ends

            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then

                ' On SQL Server, a correlated TOP 1 subquery ordered by series and start page
                ' gives each series its lowest start page among books with the same pages, series,
                ' currency, branch, user, status and loose flag. Because the outer query fixes
                ' status 0, the subquery also looks only at status 0. DISTINCT then folds the
                ' repeated rows of a series into one.
                strSQL = "select distinct c.series,startpg=(select top 1 c1.startpage from chequebookstocktrnbr c1 where C1.Pages = c.Pages " & _
                 "And C1.Series = c.Series and c1.currencycode=c.currencycode and (c1.IslooseCheqBook Is Null Or c1.IsLooseCheqBook=0) " & _
                "and C1.BranchCode = c.BranchCode and c1.userid=c.userid " & _
                "and c1.status=c.status order by c1.series,c1.startpage),c.currencycode from chequebookstocktrnbr c where c.pages=" & intPages & _
                 " and c.branchcode=" & lgBranchId & " and c.userid=" & lgUserId & " and c.custcode is null and c.acno is null and c.currencycode is not null and (c.IslooseCheqBook Is Null Or c.IsLooseCheqBook=0) and c.status=0 " & strSubSQL & " order by c.series"
            Else

                ' On any other database type the same per-series lowest start page comes from MIN
                ' with GROUP BY series and currency, which avoids the TOP syntax.
                strSQL = "SELECT DISTINCT c.series, min(c.StartPage) startpg, c.currencycode " & _
                    "FROM chequebookstocktrnbr c where c.pages=" & intPages & " and c.branchcode=" & lgBranchId & _
                    " and c.userid=" & lgUserId & " and c.custcode is null and c.acno is null" & _
                    " and (c.IslooseCheqBook Is Null Or c.IsLooseCheqBook=0) and c.currencycode is not null and c.status=0 " & strSubSQL & " Group by c.series,c.currencycode order by c.series"

            End If

            ' Both branches return the series, its lowest start page under the column name
            ' startpg, and its currency, ordered by series.
            GetSeriesListToMarkReturnByTellerToBr = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetSeriesListToMarkReturnByTellerToBr", gModuleName, True)

        End Try

    End Function

    '****************************************************************
    'Purpose   : To fetch list to mark ChequeBooks for return to Branch by Teller
    'Inputs    : BranchId/UserId/Pages
    'Outputs   : Datatable
    'Returns   : Datatable
    'Created on: 1/9/2006
    '****************************************************************
    Public Function GetListToMarkReturnToBr(ByVal lgUserId As Integer, ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer, ByVal strSeries As String) As DataTable


        Dim strSQL As String

        Try

            ' Picks the teller's books in the range that are still unattached to a customer or
            ' account and at status 0. This query has no currency or loose-flag filter, unlike the
            ' series list it pairs with.
            strSQL = dbHelper.GetSelectQuery("chequebookstocktrnbr") & " where userid=" & lgUserId & " and branchcode=" & lgBranchId & " and pages=" & intPages & " and startpage between " & lgStartNo & " and " & (lgStartNo + (lgNoofBooks * intPages) - 1) & " and custcode is null  and acno is null and status=0 and UPPER(series)='" & strSeries.ToUpper().Replace("'", "''") & "'"
            GetListToMarkReturnToBr = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetListToMarkReturnToBr", gModuleName, True)

        End Try
    End Function

    '****************************************************************
    'Purpose   : To fetch series list to mark ChequeBooks for return to HO
    'Inputs    : BranchId/Pages
    'Outputs   : Datatable
    'Returns   : Datatable
    'Created on: 9/2/2007
    '****************************************************************
    Public Function GetSeriesListToReturnToHO(ByVal lgBranchId As Integer, ByVal intPages As Short) As DataTable


        Dim strSQL As String

        Try

            ' Oracle has no TOP, so the lowest start page comes from an inner query ordered by
            ' start page and wrapped in rownum < 2. Oracle assigns rownum before an ORDER BY at
            ' the same level, so the ordering has to sit one level down.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The outer filter leaves out rows with a user id, customer or account, and status
                ' <> 9 also drops rows whose status is null.
                strSQL = "select distinct c.series,(select * from(select c1.startpage from chequebookstocktrnbr c1 Where C1.Pages = c.Pages And C1.Series = c.Series  And C1.BranchCode = c.BranchCode order by c1.startpage) where rownum < 2) startpg from chequebookstocktrnbr c where c.pages=" & intPages & " and c.branchcode=" & lgBranchId & " and c.userid is null and c.custcode is null and c.acno is null and c.status<>9"

            Else

                ' Non-Oracle path: TOP 1 ordered by start page gives the same lowest start page
                ' per series.
                strSQL = "select distinct c.series,startpg=(select top 1 c1.startpage from chequebookstocktrnbr c1 Where C1.Pages = c.Pages" & _
                  " And C1.Series = c.Series And C1.BranchCode = c.BranchCode" & _
                  " order by c1.startpage) from chequebookstocktrnbr c where c.pages=" & intPages & " and c.branchcode=" & lgBranchId & " and c.userid is null and c.custcode is null and c.acno is null and c.status<>9"

            End If

            ' The start page of each series is taken over all of its rows with the same pages and
            ' branch, whatever their user or status.
            GetSeriesListToReturnToHO = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetSeriesListToReturnToHO", gModuleName, True)

        End Try
    End Function

    '****************************************************************
    'Purpose   : To fetch list to mark ChequeBooks for return to HO
    'Inputs    : BranchId/Pages/StartNo/NoofBooks.
    'Outputs   : Datatable
    'Returns   : Datatable
    'Created on: 1/9/2006
    '0.1       31-Dec-2008:modified for cheque book reconcilation    
    'A002      05.Mar.08   Issue with cheque return checker
    '****************************************************************
    Public Function GetListToMarkReturnToHO(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer, ByVal blnForAutho As Boolean) As DataTable


        Dim strSQL As String

        Try

            ' Only books in the range with no customer, no account, and a user id that is null or
            ' 0 are candidates.
            strSQL = dbHelper.GetSelectQuery("chequebookstocktrnbr") & " where branchcode=" & lgBranchId & " and pages=" & intPages & " and startpage between " & lgStartNo & " and " & (lgStartNo + (lgNoofBooks * intPages) - 1) & " and custcode is null  and acno is null and (userid is null or userid = 0 )" 'A002

            ' For marking, every status other than 9 and 13 is accepted, and NOT IN also excludes
            ' null status; for authorisation, only status 13 is returned.
            If blnForAutho = False Then
                strSQL = strSQL & " and status not in (9,13)" 'A002
            Else
                strSQL = strSQL & " and status=13"

            End If
            GetListToMarkReturnToHO = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetListToMarkReturnToHO", gModuleName, True)

        End Try
    End Function

    '****************************************************************
    'Purpose   : To fetch List to Authorise Despatch for return to HO
    'Inputs    : BranchId
    'Outputs   : Datatable
    'Returns   : Datatable
    'Created on: 3/10/2007
    '****************************************************************
    Public Function GetListForReturnToHOAutho(ByVal lgBranchId As Integer) As DataTable


        Dim strSQL As String

        Try

            ' Reads pending despatches from returninwardchqtrn, meaning despatch set and not yet
            ' authorised, oldest Auto first; the books are described by their start number and
            ' book count, not by individual rows.
            strSQL = "select auto,pages,series,startno,noofbooks from returninwardchqtrn where branchcode=" & lgBranchId & " and despatch=1 and despatchauthorised=0 order by auto"
            GetListForReturnToHOAutho = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetListForReturnToHOAutho", gModuleName, True)

        End Try

    End Function

    '****************************************************************
    'Purpose   : To check whether series can be Issue to Teller
    'Inputs    : BranchId/Deno/Series/ChequeBook
    'A002      28 Nov 2008    Changes reg. Cheque LossEntry
    'Outputs   : Datatable
    'Returns   : Datatable
    'Created on: 1/9/2006
    '****************************************************************
    Public Function IsValidForIssueToTeller(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal strSeries As String, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer, Optional ByRef pCurrencyCode As String = "") As DataTable


        Dim strSQL As String
        Dim strSubSQL As String = ""

        Try

            ' Unlike the sibling methods, this check does not trim the code first, so a code made
            ' only of blanks still adds a currency filter.
            If pCurrencyCode <> "" Then
                strSubSQL = " and UPPER(currencycode)='" & pCurrencyCode.ToUpper().Replace("'", "''") & "'"
            End If

            ' Returns the rows in the range that already have a user id and a status other than 0,
            ' so an empty table means no book in the range matches these conditions. Pages only
            ' sets the range width here; it is not compared with the Pages column.
            strSQL = "select auto,userid,status from chequebookstocktrnbr where branchcode=" & lgBranchId & " and UPPER(series)='" & strSeries.ToUpper().Replace("'", "''") & "' and startpage between " & lgStartNo & " and " & (lgStartNo + (intPages * lgNoofBooks) - 1) & " and (IsLooseCheqBook Is Null Or IsLooseCheqBook=0) and status <> 0 and userid is not null " & strSubSQL
            IsValidForIssueToTeller = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IsValidForIssueToTeller", gModuleName, True)

        End Try

    End Function

    Public Function IsStockAvailableForIssueToTeller(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal strSeries As String, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer, Optional ByRef pCurrencyCode As String = "") As DataTable


        Dim strSQL As String
        Dim strSubSQL As String = ""

        Try

            ' Optional currency filter, trimmed before the blank check.
            If pCurrencyCode.Trim <> "" Then
                strSubSQL = " and UPPER(currencycode)='" & pCurrencyCode.ToUpper().Replace("'", "''") & "'"
            End If

            ' The mirror of IsValidForIssueToTeller: it returns the books in the range that are
            ' free, meaning status 0 or null, user id 0 or null, and not loose, so a caller can
            ' compare the rows found against the books it asked for.
            strSQL = "select auto,userid,status from chequebookstocktrnbr where branchcode=" & lgBranchId & " and UPPER(series)='" & strSeries.ToUpper().Replace("'", "''") & "' and startpage between " & lgStartNo & " and " & (lgStartNo + (intPages * lgNoofBooks) - 1) & " and (isloosecheqbook is null or isloosecheqbook=0) and (status = 0 or status is null) and (userid=0 or userid is null) " & strSubSQL
            IsStockAvailableForIssueToTeller = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IsStockAvailableForIssueToTeller", gModuleName, True)

        End Try

    End Function


    '****************************************************************
    'Purpose   : To check whether series CheqBK can be Issue to Customer
    'Inputs    : BranchId/Deno/Series/ChequeBook
    'A002      28 Nov 2008    Changes reg. cheque loss entry
    'Outputs   : Datatable
    'Returns   : Datatable
    'Created on: 1/9/2006
    '****************************************************************
    Public Function IsValidForIssueToCustomer(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal strSeries As String, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer, ByVal lngUserId As Integer, ByVal blnByBranch As Boolean) As DataTable


        Dim strSQL As String
        Dim strSubSQL As String = ""

        Try

            ' When issuing from the branch, the user condition depends on getBankNature: when it
            ' returns 10 no user condition is added, otherwise only rows with a user id are
            ' returned.
            If blnByBranch = True Then
                'A002 Starts
                If getBankNature() <> 10 Then
                    strSubSQL = " and userid is not null"
                End If
                'A002 Ends
            Else
                ' When issuing from a teller, rows held by any other user are returned; SQL's <>
                ' also leaves out rows whose user id is null.
                strSubSQL = " and userid<>" & lngUserId
            End If

            ' Multiplication and addition bind tighter than &, so the upper bound is computed as a
            ' number before it is joined into the text, the same range as in the other methods.
            ' Status <> 0 excludes null status.
            strSQL = "select auto,userid,status from chequebookstocktrnbr where branchcode=" & lgBranchId & " and pages=" & intPages & " and UPPER(series)='" & strSeries.ToUpper().Replace("'", "''") & "' and startpage between " & lgStartNo & " and " & lgStartNo + ((intPages * lgNoofBooks) - 1) & " and (isloosecheqbook is null or isloosecheqbook=0) and status <> 0 " & strSubSQL

            IsValidForIssueToCustomer = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IsValidForIssueToCustomer", gModuleName, True)

        End Try

    End Function

    Public Function IsStockAvailableLooseChequeBk(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal strSeries As String, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer) As DataTable


        Dim strSQL As String

        Try

            ' Free, non-loose books in the range at status 0 or null, with no user or pages
            ' condition; the select returns only Auto and Status.
            strSQL = "select auto,status from chequebookstocktrnbr where branchcode=" & lgBranchId & " and UPPER(series)='" & strSeries.ToUpper().Replace("'", "''") & "' and startpage between " & lgStartNo & " and " & (lgStartNo + (intPages * lgNoofBooks) - 1) & " and (isloosecheqbook is null or isloosecheqbook=0) and (status = 0 or status is null) "
            IsStockAvailableLooseChequeBk = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IsStockAvailableLooseChequeBk", gModuleName, True)

        End Try

    End Function


    '****************************************************************
    'Purpose   : To check whether series CheqBK stock is available for issue to Customer
    'Inputs    : BranchId/Deno/Series/ChequeBook
    'A002      28 Nov 2008    Changes reg. cheque loss entry
    'Outputs   : Datatable
    'Returns   : Datatable
    'Created on: 1/9/2006
    '****************************************************************
    Public Function IsStockAvailableForIssueToCustomer(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal strSeries As String, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer, ByVal lngUserId As Integer, ByVal blnByBranch As Boolean) As DataTable


        Dim strSQL As String
        Dim strSubSQL As String = ""

        Try

            ' Branch issue looks for books not held by any user (0 or null); teller issue looks
            ' only at that user's books.
            If blnByBranch = True Then
                strSubSQL = " and (userid=0 or userid is null)"
            Else
                strSubSQL = " and userid=" & lngUserId
            End If

            ' The same free-stock test as the teller check, with the user condition chosen above
            ' appended last.
            strSQL = "select auto,userid,status from chequebookstocktrnbr where branchcode=" & lgBranchId & " and UPPER(series)='" & strSeries.ToUpper().Replace("'", "''") & "' and startpage between " & lgStartNo & " and " & lgStartNo + ((intPages * lgNoofBooks) - 1) & " and (isloosecheqbook is null or isloosecheqbook=0) and (status = 0 or status is null) " & strSubSQL

            IsStockAvailableForIssueToCustomer = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IsStockAvailableForIssueToCustomer", gModuleName, True)

        End Try

    End Function

    Public Function BrChqBookRegReport(ByVal mintType As Short, ByVal mintStDeno As Short, ByVal mintEnDeno As Short, ByVal mlngBranch As Integer, ByVal frmdate As Date, ByVal todate As Date) As DataTable

        Dim strSQL As String
        Dim strsql1 As String = ""
        Dim strsql2 As String = ""
        Dim strSQLMain As String

        Try

            ' Base filter: an inclusive range of page counts within one branch.
            strsql1 = " pages between " & mintStDeno & " and " & mintEnDeno & _
                  " and branchcode = " & mlngBranch
            ' Type 1 adds nothing; type 2 keeps books with an account issued between the two
            ' dates, both ends included; type 3 keeps books with no account and ignores the dates.
            ' Any other type value matches no Case and behaves like type 1.
            Select Case mintType
                Case 1
                Case 2
                    strsql1 = strsql1 & " and acno is not null"
                    ' Both dates are formatted by GetDateStringForSQL and enclosed in quotes as
                    ' SQL literals.
                    strsql2 = " and issuedate between '" & GetDateStringForSQL(frmdate, False) & "' and '" & GetDateStringForSQL(todate, False) & "'"
                Case 3
                    strsql1 = strsql1 & " and acno is null"
                    strsql2 = ""
            End Select
            ' The listing is ordered by pages and then series, so books of one page count appear
            ' together.
            strSQLMain = " select branchcode,pages,series,startpage,status,acno,CurrencyCode from chequebookstocktrnbr where " & strsql1 & strsql2 & " order by pages,series "

            BrChqBookRegReport = OpenDataTable(strSQLMain, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "BrChqBookRegReport", gModuleName, True)

        End Try

    End Function

    Public Function BrChqBookSummaryReport(ByVal minttype As Integer, ByVal mintStDeno As Short, ByVal mintEnDeno As Short, ByVal mlngBranch As Integer, Optional ByVal frmdate As Date = Nothing, Optional ByVal todate As Date = Nothing) As DataTable


        Dim strsql1 As String = ""
        Dim strsql2 As String = ""
        Dim strSQLMain As String
        Try

            ' Uses the same branch, page-range and type filters as BrChqBookRegReport, with the
            ' clauses in a different order.
            strsql1 = " branchcode = " & mlngBranch & " and pages between " & mintStDeno & " and " & mintEnDeno
            ' The optional dates default to Date's Nothing value and only take part for type 2.
            Select Case minttype
                Case 1
                Case 2
                    strsql1 = strsql1 & " and acno is not null"
                    strsql2 = " and issuedate between '" & GetDateStringForSQL(frmdate, False) & "' and '" & GetDateStringForSQL(todate, False) & "'"
                Case 3
                    strsql1 = strsql1 & " and acno is null"
                    strsql2 = ""
            End Select

            ' Counts the matching books per currency and page count instead of listing them.
            strSQLMain = "select Count(*) as Records, currencycode, pages from chequebookstocktrnbr a Where " & strsql1 & strsql2 & " group by currencycode,pages"
            BrChqBookSummaryReport = OpenDataTable(strSQLMain, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "BrChqBookSummaryReport", gModuleName, True)

        End Try

    End Function


    Public Function DispatchToCustomerByBrReport(ByVal dblStAcno As Double, ByVal dblEnAcNo As Double, ByVal varStDate As Date, ByVal varEnDate As Date, ByVal lgBranchId As Integer, Optional ByVal mShowSecondDate As Boolean = False) As DataTable


        Dim strSQL As String
        Try

            ' Lists customer despatches joined to their account and its account type, including
            ' the charge columns.
            strSQL = " select at.code as AcType, at.alphacode, at.AccountName,  at.currencycode, a.name as CustName, c.custno,c.acno,c.pages,c.series,c.startno,c.noofbooks,c.entrydate as despdate,c.dispatchthru,c.dispatchregno,c.IssueCharges,c.WaiveCharges,c.PostageCharges "

            ' The second date is a correlated lookup of regiondate for the entry date; when it is
            ' not wanted an empty column of the same name is returned, so the result has the same
            ' columns either way.
            If mShowSecondDate Then
                strSQL = strSQL & " , (Select regiondate from regiondatemst where englishdate = c.entrydate) odespdate "
            Else
                strSQL = strSQL & " , '' as odespdate "
            End If

            ' Only entries whose entryfrom is empty or null are included. Entry date and account
            ' number are both inclusive ranges, and the account type is matched on code and on
            ' currency without regard to case.
            strSQL = strSQL & " from customerinwardchqtrn c, Accounts a, AccountType AT " & _
                "where (c.entryfrom ='' or c.entryfrom is null)  and c.entrydate between '" & GetDateStringForSQL(varStDate, False) & _
                "' and '" & GetDateStringForSQL(varEnDate, False) & _
                "' and c.acno  between " & dblStAcno & " and " & dblEnAcNo & "" & _
                " and c.acno=a.acno and a.actype=at.code" & _
                " and UPPER(a.currencycode)=UPPER(at.currencycode)" & _
                " and c.branchcode=" & lgBranchId

            DispatchToCustomerByBrReport = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "DispatchToCustomerByBrReport", gModuleName, True)

        End Try

    End Function


    ''' <summary>
    ''' The despatch date is compared for equality with one formatted date, not over a range.
    ''' </summary>
    Public Function GetListForAcknowledgement(ByVal vrDispatchDate As Date, ByVal lgBranchId As Integer) As DataTable

        Dim strSQL As String
        Try

            ' Qualifying books belong to an account, have no user id, are at status 1, are not
            ' loose, are not yet acknowledged (0 or null), have their dispatch authorised and sit
            ' in the given branch; results are ordered by account number.
            strSQL = "select s.auto,a.acno,a.name,s.pages,s.series,s.startpage,s.dispatchthru,s.dispatchregno from accounts a,chequebookstocktrnbr s " & _
                        "where s.acno=a.acno and s.dispatchdate='" & GetDateStringForSQL(vrDispatchDate, False) & "' and s.userid is null and s.acno>0 and s.status=1 and (isloosecheqbook is null or isloosecheqbook=0) and (s.acknowledged=0 or s.acknowledged is null) and s.dispatchauthorised=1 and s.branchcode=" & lgBranchId & _
                        " order by a.acno"

            GetListForAcknowledgement = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetListForAcknowledgement", gModuleName, True)

        End Try

    End Function

    '****************************************************************
    'Purpose   : Mark Acknowledgement
    '****************************************************************
    Public Function MarkAcknowledgement(ByVal strAutoNos As String) As Boolean

        Dim strSQL As String

        Try

            ' strAutoNos is placed verbatim between the IN parentheses, so it must already be a
            ' comma-separated list of Auto values such as "12,15,20", which
            ' GetListForAcknowledgement supplies through its auto column.
            strSQL = "update chequebookstocktrnbr set Acknowledged=1 where auto in (" & strAutoNos & ")"
            ExecuteQuery(strSQL, True, 180)

            ' True means the update ran without an exception, not that every listed row existed.
            MarkAcknowledgement = True

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "MarkAcknowledgement", gModuleName, True)

        End Try

    End Function

    '****************************************************************
    'Purpose   : Get the issued record by Branch/AcNo/Series/StartNo/Pages
    'Inputs    : BranchCode/AcNo/Series/StartNo/Pages
    'Outputs   : Datatable
    'Returns   : Datatable
    'Created on: 1/9/2006
    '****************************************************************
    Public Function GetUniqueRecordByParam(ByVal lgBranchCode As Integer, ByVal dblAcNo As Double, ByVal strSeries As String, ByVal lgStartNo As Integer, ByVal intPages As Short) As DataTable

        Dim strSQL As String

        Try

            ' Finds an issued book by exact branch, account, series, start page and pages, and
            ' only at status 1; the series comparison ignores case.
            strSQL = dbHelper.GetSelectQuery(TableName) & " Where BranchCode=" & lgBranchCode & " And Acno=" & dblAcNo & " And UPPER(Series)='" & strSeries.ToUpper().Replace("'", "''") & "' And Status=1 And StartPage=" & lgStartNo & " And Pages=" & intPages

            GetUniqueRecordByParam = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetUniqueRecordByParam", gModuleName, True)

        End Try
    End Function

    '****************************************************************
    'Purpose   : To fetch series list to mark ChequeBooks as Lost 
    'Inputs    : BranchId/Deno
    '0.2       23-Jul-2008     Integration of currencycode            
    'Outputs   : Datatable
    'Returns   : Datatable
    'Created on: 10/1/2007
    '****************************************************************
    Public Function GetListToMarkLostAtBranchLevel(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal strChqSr As String, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer, ByVal blnForAutho As Boolean, Optional ByVal CurrencyCode As String = "") As DataTable


        Dim strSQL As String

        Try

            ' Candidates are books in the range with no customer and no account, matched on series
            ' regardless of case.
            strSQL = dbHelper.GetSelectQuery("chequebookstocktrnbr") & " where branchcode=" & lgBranchId & " and pages=" & intPages & " and startpage between " & lgStartNo & " and " & (lgStartNo + (intPages * lgNoofBooks) - 1) & " and custcode is null and acno is null and UPPER(series)='" & strChqSr.ToUpper().Replace("'", "''") & "'"

            ' Marking works on books at status 0; authorising works on books at status 9.
            If blnForAutho = False Then
                strSQL = strSQL & " and status=0 "
            Else
                strSQL = strSQL & " and status=9 "
            End If

            'A0.2
            If (CurrencyCode IsNot Nothing) AndAlso (CurrencyCode.Trim.Length > 0) Then
                strSQL = strSQL & " and UPPER(CurrencyCode)='" & CurrencyCode.Trim.ToUpper().Replace("'", "''") & "'"
            End If

            GetListToMarkLostAtBranchLevel = OpenDataTable(strSQL, TableName, True)


        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetListToMarkLostAtBranchLevel", gModuleName, True)

        End Try
    End Function

    '****************************************************************
    'Purpose   : To fetch avaliable series list for Lost Entry
    'Inputs    : BranchId/Deno
    'Outputs   : Datatable
    'Added     : 21 Nov 2008
    'Returns   : Datatable
    '****************************************************************
    Public Function GetAvailableSeriesForLostEntry(ByVal intPages As Short, ByVal lgBranchId As Integer) As DataTable
        Dim strSQL As String = ""
        Dim strSubSQL As String = ""
        Try

            ' Each database type has its own way to pick the first start page per series; the
            ' subquery keeps the outer row's branch, status, pages and series.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then

                ' On SQL Server, TOP 1 ordered by series and start page yields the lowest start
                ' page among status-0 books with no account or customer, returned as startno.
                strSQL = "select distinct(series),startno=(select top 1 startpage from chequebookstocktrnbr c1 where c1.branchcode = c.branchcode and c1.status = c.status and c1.pages = c.pages and c1.series=c.series order by c1.series,c1.startpage) from chequebookstocktrnbr c where pages=" & intPages & " and branchcode=" & lgBranchId & " and status=0 and acno is null and custcode is null"
                ' Ordering is added after the select so the list comes back by series.
                strSQL = strSQL & " order by c.series"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                'Start A008
                strSQL = "select distinct(UPPER(series)) series,(select c1.Startpage from (select branchcode,startpage,status,pages,series from chequebookstocktrnbr order by series,startpage ) c1 where rownum<2 and c1.branchcode = c.branchcode and c1.status = c.status and c1.pages = c.pages and c1.series=c.series ) as startno" & _
                                   " from chequebookstocktrnbr c" & _
                                   " where pages=" & intPages & " and branchcode=" & lgBranchId & " and status=0" & _
                                   " and (acno is null or acno=0)" & _
                                   " and (custcode is null or custcode=0)order by series"
                'End A008
            End If

            ' Only SQL Server and Oracle build query text here.
            GetAvailableSeriesForLostEntry = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetAvailableSeriesForLostEntry", gModuleName, True)

        End Try
    End Function

    '****************************************************************
    'Purpose   : Gets the record from the chequebook stock table for transaction
    'Inputs    : Branchid/ChequeNumber
    'Outputs   : DataTable
    'Added     : 27 Nov 2008
    '****************************************************************
    Public Function GetRecordForTransaction(ByVal pBranchId As Integer, ByRef pChequeNumber As Integer, ByVal pChequeAlpha As String) As DataTable

        Dim strSQL As String

        Try

            ' A cheque number belongs to a book when it falls between StartPage and StartPage +
            ' Pages − 1; for example, a book starting at 1001 with 25 pages covers 1001 to 1025,
            ' so cheque 1010 matches. Only loose books at status 1 with RecAuthorised set qualify.
            strSQL = dbHelper.GetSelectQuery(TableName) & " Where " & pChequeNumber & " Between StartPage and StartPage+Pages-1" & " And BranchCode=" & pBranchId & " And IsLooseCheqBook=1 And Status=1 And RecAuthorised=1"

            ' String.Concat with an empty string turns Nothing into an empty string, so Trim does
            ' not fail when no alpha prefix is passed; a blank prefix leaves out the series
            ' condition.
            If String.Concat(pChequeAlpha, "").Trim <> "" Then
                strSQL = strSQL & " and UPPER(Series)='" & String.Concat(pChequeAlpha, "").Trim.ToUpper().Replace("'", "''") & "' "
            End If

            ' Without a series, more than one book may contain the same number, and every such row
            ' is returned.
            GetRecordForTransaction = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetRecordForTransaction", gModuleName, True)

        End Try

    End Function

    '****************************************************************
    '        Parameters: lgBranchId,intPages,strSeries,lgStartNo,lgNoofBooks
    '        Returns :   Datatable
    'A002      28 Nov 2008    Changes reg. cheque loss entry
    '****************************************************************
    Public Function IsStockAvailForLost(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal strSeries As String, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer, ByVal bInTransit As Boolean) As DataTable

        Dim strSQL As String
        Try

            ' Base condition: non-loose books in the range for the series, regardless of case;
            ' pages sets only the range width.
            strSQL = "select auto,custcode,acno,status from chequebookstocktrnbr where branchcode=" & lgBranchId & " and UPPER(series)='" & strSeries.ToUpper().Replace("'", "''") & "' and startpage between " & lgStartNo & " and " & (lgStartNo + (intPages * lgNoofBooks) - 1) & " and (IsLooseCheqBook=0 or IsLooseCheqBook Is Null)"

            ' Stock held at the branch counts as available when its status is null or 0.
            If bInTransit = False Then
                'A002 Starts
                strSQL = strSQL & " and (status is null or status=0 )"
                'A002 Ends
            Else
                ' Books in transit qualify when they have no customer or account, their dispatch
                ' is authorised, no receipt is recorded (recby null or 0), and their status is 1.
                strSQL = strSQL & " and custcode is null and acno is null and dispatchauthorised=1 and (recby is null or recby=0) and status=1 "

            End If


            IsStockAvailForLost = OpenDataTable(strSQL, TableName, True)


        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "IsStockAvailForLost", gModuleName, True)

        End Try
    End Function
    '****************************************************************
    'Purpose   : Gets the record from the chequebook stock table for marking deletion
    'Inputs    : Pages,Series,StartPage
    'Outputs   : DataTable
    'Added     : 11/24/2008
    '****************************************************************
    Public Function GetRecordForDeletionMarking(ByVal pMarkInd As Short, ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pSeries As String, ByVal pStartNo As Integer, ByVal iPages As Short) As DataTable

        Dim strSQL As String

        Try

            ' Identifies one book exactly by branch, account, series, start page and pages.
            strSQL = dbHelper.GetSelectQuery(TableName) & " Where BranchCode=" & pBranchCode & " And Acno=" & pAcno & " And UPPER(Series)='" & pSeries.ToUpper().Replace("'", "''") & "' And StartPage=" & pStartNo & " And Pages=" & iPages

            ' Mark indicator 1 looks for status 1 and 2 looks for status 9; any other value adds
            ' no status condition, so a row in any status is returned.
            If pMarkInd = 1 Then
                strSQL = strSQL & " And Status=1"
            ElseIf pMarkInd = 2 Then
                strSQL = strSQL & " And Status=9"
            End If

            GetRecordForDeletionMarking = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetRecordForDeletionMarking", gModuleName, True)

        End Try
    End Function

    '****************************************************************
    ' Purpose   : Gets the cheque book stock for the selected issue stage
    ' 0.2       04-Aug-2009:Integration of currency code
    ' Inputs    : Branch Code, Pages, Selection
    ' Outputs   : Datatable
    ' Returns   : Datatable
    ' Created on: 11/21/2008
    '****************************************************************
    Public Function GetChequeBookIssuetoBr(ByVal pBranhCode As Integer, ByVal pPages As Integer, ByVal PSele As Integer, Optional ByVal puser As Integer = 0, Optional ByVal CurrencyCode As String = "") As DataTable

        Dim strSQL As String = ""

        Try

            ' Each selection value builds a different query: 1 returns a user's unissued stock
            ' with a currency and no loose flag; 2 returns received-and-authorised branch stock
            ' held by no user; 3 reads the head-office stock table for books not yet
            ' dispatch-authorised or received; 4 is like 2 but ignores the loose flag and
            ' currency; 5 returns books dispatched and authorised but not yet received.
            If PSele = 1 Then
                ' With the default puser of 0, this matches rows whose user id is exactly 0,
                ' because userid = 0 is tested alongside userid is not null.
                strSQL = dbHelper.GetSelectQuery("chequebookstocktrnbr") & " where (userid is not null and acno is null) and currencycode is not null and (IsLooseCheqBook is Null Or IsLooseCheqBook=0) and (Status = 0 or status is null) and  branchcode = " & pBranhCode & " and pages= " & pPages & " and userid = " & puser
            ElseIf PSele = 2 Then
                strSQL = dbHelper.GetSelectQuery("chequebookstocktrnbr") & " where recauthorised=1 and userid is null and acno is null and (isloosecheqbook is null or isloosecheqbook=0) and pages= " & pPages & " and branchcode = " & pBranhCode & " and (Status = 0 or status is null) and currencycode is not null"
            ElseIf PSele = 3 Then
                ' This branch selects only five named columns from chequebookstocktrnho rather
                ' than the helper's full select, yet the table name passed to OpenDataTable is
                ' still this class's table.
                strSQL = "select Pages,BranchCode,StartPage,Series,CurrencyCode from chequebookstocktrnho where status = 0 and dispatchauthorised= 0 and (recby is null or recby=0) and branchcode = " & pBranhCode & " and pages = " & pPages & " and acno is null"
            ElseIf PSele = 4 Then
                strSQL = dbHelper.GetSelectQuery("chequebookstocktrnbr") & " where userid is null and acno is null and (Status = 0 or status is null) and recauthorised=1 and pages =" & pPages & " and branchcode = " & pBranhCode
            ElseIf PSele = 5 Then
                strSQL = dbHelper.GetSelectQuery("chequebookstocktrnbr") & " where acno is null and recauthorised = 0 and status = 1 and dispatchauthorised = 1 and branchcode = " & pBranhCode & " and pages = " & pPages
            End If

            'A0.2 start
            If (CurrencyCode IsNot Nothing) AndAlso (CurrencyCode.Trim.Length > 0) Then
                strSQL = strSQL + "  and UPPER(currencycode)='" + CurrencyCode.Trim.ToUpper().Replace("'", "''") + "'"
            End If
            'A0.2 end
            GetChequeBookIssuetoBr = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetChequeBookIssuetoBr", gModuleName, True)
        End Try

    End Function

    '****************************************************************
    ' Purpose   : Gets the cheque book series available for despatch to customer
    ' Inputs    : Branch Code, Pages, Series, StartNo
    ' Outputs   : Datatable
    ' Returns   : Datatable
    ' Created on: 11/21/2008
    '****************************************************************
    Public Function GetDespatchCustomerSeries(ByVal pBranhCode As Integer, ByVal pPages As Integer, ByRef pSeries As String, ByVal pStartNo As Integer) As DataTable

        Dim strSQL As String

        Try

            ' Matches one specific free book for customer despatch: received and authorised, with
            ' no user, no account, not loose, status 0 or null, a currency set, and the exact
            ' series (ignoring case) and start page.
            strSQL = dbHelper.GetSelectQuery("chequebookstocktrnbr") & " where recauthorised=1 and userid is null   and acno is null and (isloosecheqbook is null or isloosecheqbook=0)   and pages= " & pPages & " and branchcode = " & pBranhCode & " and (Status = 0 or status is null) and currencycode is not null " & " and UPPER(series) = '" & pSeries.ToUpper().Replace("'", "''") & "' and  startPage = " & pStartNo

            GetDespatchCustomerSeries = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetDespatchCustomerSeries", gModuleName, True)
        End Try

    End Function


#End Region


End Class
