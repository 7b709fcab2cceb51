' Keeps the ChequeBookStockTrnHO cheque book stock table, where each row is one book keyed by
' series, start page, page count, branch and currency and carrying status, dispatch, receipt,
' account and loose-book fields. Most methods build SQL text and return a DataTable from
' OpenDataTable; a few run updates through ExecuteQuery. Where the two database dialects differ,
' DBType picks the Oracle form or the other form. A run of consecutive books is given as a start
' page plus a count, and the last start page is start + books × pages − 1. Every method passes a
' caught exception to LANVOVEXError with its own name and gModuleName and throws what comes back.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions

Public Class dChequeBookStockTrnHO
    Inherits DataCommon


    ''' <summary>
    ''' Used as the table name in the queries and as the name given to every DataTable returned.
    ''' Some queries spell the table name out instead.
    ''' </summary>
    Private Const TableName As String = "ChequeBookStockTrnHO"

    ''' <summary>
    ''' Passed to LANVOVEXError on every failure, so errors from this class name it as their source.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChequeBookStockTrnHO"

    ''' <summary>
    ''' sQuery is ByRef. When it is blank, the default select for auto = lgAuto is built and written
    ''' back to the caller's variable. When it is not blank, it is run as given and lgAuto is
    ''' ignored.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) + " where auto=" & lgAuto
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Numbers new rows from one call to GetNextAutoNo, then saves the whole table through
    ''' UpdateDataTable. Modified and deleted rows keep their Auto. For example, if GetNextAutoNo
    ''' returns 501 and the table holds three Added rows, they get 501, 502 and 503 in row order.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Read once before the loop, so the Added rows get consecutive numbers from this one
            ' value.
            Dim lgAuto As Integer = GetNextAutoNo(TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = lgAuto
                    lgAuto = lgAuto + 1
                End If
            Next
            ' Runs only after every Added row has its Auto, so no new row reaches the save without
            ' a key.
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Lists the series that have books at status 0 for a page count, each with the lowest matching
    ''' start page as startno. DISTINCT covers the whole select list, not just series, so a series
    ''' held in two currencies or cheque types gives two rows. When blnBrApplicable is False, only
    ''' rows with a null branchcode are searched, and lgBranchId is not used.
    ''' </summary>
    Public Function GetAvailableSeriesForIssue(ByVal intPages As Short, ByVal lgBranchId As Integer, Optional ByVal blnBrApplicable As Boolean = True) As DataTable
        Dim strSQL As String = ""
        Try
            ' Oracle has no TOP, so the first start page comes from an inline view sorted by
            ' currency, series and start page and cut with rownum<2. The correlated filters pick
            ' the same branch, status, pages, series and currency as the outer row.
            If DBType = DataBaseTypeEnum.Oracle Then
                If blnBrApplicable = True Then
                    strSQL = "select distinct(UPPER(series)) series,(select c1.Startpage from (select branchcode,startpage,status,pages,series,currencycode from chequebookstocktrnho order by currencycode,series,startpage ) c1 where rownum<2 and c1.branchcode = c.branchcode and c1.status = c.status and c1.pages = c.pages and c1.series=c.series and c1.currencycode=c.currencycode) as startno,c.currencycode,c.ChequeType from chequebookstocktrnho c where pages=" & intPages & " and branchcode=" & lgBranchId & " and status=0 order by series"
                Else
                    strSQL = "select distinct(series), (select c1.Startpage from (select branchcode,startpage,status,pages,series,currencycode from chequebookstocktrnho order by currencycode,series,startpage ) c1 where rownum<2 and c1.status = c.status and c1.pages = c.pages and c1.series=c.series and currencycode=c.currencycode) as startno,c.currencycode,c.ChequeType from chequebookstocktrnho c where pages=" & intPages & " and branchcode is null and status=0 order by c.series"
                End If
            Else
                ' The other dialect gets the same first start page with TOP 1 and an ORDER BY
                ' inside the correlated subquery.
                If blnBrApplicable = True Then
                    strSQL = "select distinct(series), startno=(select top 1 startpage from chequebookstocktrnho c1 where c1.branchcode = c.branchcode and c1.status = c.status and c1.pages = c.pages and c1.series=c.series and c1.currencycode=c.currencycode order by c1.currencycode,c1.series,c1.startpage),c.currencycode,c.ChequeType from chequebookstocktrnho c where pages=" & intPages & " and branchcode=" & lgBranchId & " and status=0 order by c.series"
                Else
                    strSQL = "select distinct(series), startno=(select top 1 startpage from chequebookstocktrnho c1 where c1.status = c.status and c1.pages = c.pages and c1.series=c.series and c1.currencycode=c.currencycode order by c1.currencycode,c1.series,c1.startpage),c.currencycode,c.ChequeType from chequebookstocktrnho c where pages=" & intPages & " and branchcode is null and status=0 order by c.series"
                End If
            End If


            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvailableSeriesForIssue", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds the books of one series and page count whose start page falls in the run, for example
    ''' start 1001 with 4 books of 50 pages gives 1001 to 1200, at the given status. blnBrApplicable
    ''' adds the branch filter. blnToMarkBrRcd chooses between books already dispatch-authorised and
    ''' books not yet authorised or received. pCurrencyCode is ByRef but never assigned here.
    ''' </summary>
    Public Function GetListToMarkBranch(ByVal lgMarkBr As Integer, ByVal intPages As Short, ByVal strSeries As String, ByVal lgStartPg As Integer, ByVal lgNoofBooks As Integer, ByVal intStatus As Short, ByVal blnToMarkBrRcd As Boolean, Optional ByRef pCurrencyCode As String = "", Optional ByVal blnBrApplicable As Boolean = True) As DataTable
        Dim strSQL As String = "", strCur As String = ""
        Try

            ' A blank currency adds no filter, so books in every currency in the run are returned.
            If pCurrencyCode.Trim <> "" Then
                strCur = " and UPPER(currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
            End If

            If blnBrApplicable = True Then
                strSQL = dbHelper.GetSelectQuery("chequebookstocktrnho") & " where pages=" & intPages & " and UPPER(series)='" & strSeries.ToUpper.Replace("'", "''") & "' and branchcode=" & lgMarkBr & " and startpage between " & lgStartPg & " and " & lgStartPg + (lgNoofBooks * intPages) - 1 & " and status=" & intStatus
            Else
                strSQL = dbHelper.GetSelectQuery("chequebookstocktrnho") & " where pages=" & intPages & " and UPPER(series)='" & strSeries.ToUpper.Replace("'", "''") & "' and startpage between " & lgStartPg & " and " & lgStartPg + (lgNoofBooks * intPages) - 1 & " and status=" & intStatus
            End If
            ' The two cases ask for opposite dispatchauthorised values. Only the False case also
            ' requires recby to be null.
            If blnToMarkBrRcd = True Then
                strSQL += " and dispatchauthorised=1 "
            Else
                strSQL += " and dispatchauthorised=0 and recby is null"
            End If

            strSQL = strSQL + strCur

            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkBranch", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Only forwards the call to dBranchInwardChqTrn. Its error is wrapped again with this method's
    ''' name and module.
    ''' </summary>
    Public Function GetListForDespatchAutho() As DataTable
        Try
            Dim objTrnBr As New dBranchInwardChqTrn
            Return objTrnBr.GetListForDespatchAutho()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDespatchAutho", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Forwards to the method on dCustomerInwardChqTrn whose name ends in FORHO, and wraps any
    ''' error under this class's name.
    ''' </summary>
    Public Function GetListForCustomerDespatchAuthoHO() As DataTable
        Try
            Dim objTrnBr As New dCustomerInwardChqTrn
            Return objTrnBr.GetListForDespatchAuthoFORHO()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCustomerDespatchAuthoHO", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds one book by its exact start page, with no range and no status filter. Series and
    ''' currency are compared in upper case. pCurrencyCode is required, because calling ToUpper on
    ''' Nothing throws before any query runs.
    ''' </summary>
    Public Function GetForMarkStatusAsIssueFromBr_Teller(ByVal intPages As Short, ByVal strChqSr As String, ByVal lgStartNo As Integer, ByVal lgBranchId As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim strSQL As String
        Try
            strSQL = dbHelper.GetSelectQuery("chequebookstocktrnho") & " where pages=" & intPages & " and UPPER(series)='" & strChqSr.ToUpper.Replace("'", "''") & "' and branchcode=" & lgBranchId & " and startpage=" & lgStartNo & " and UPPER(currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetForMarkStatusAsIssueFromBr_Teller", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Picks books in the run that belong to no customer and no account and are not
    ''' dispatch-authorised. With blnForAutho False it takes status 0 rows, and with blnForAutho
    ''' True it takes status 9 rows. Example: start 501 with 2 books of 25 pages covers start pages
    ''' 501 to 550.
    ''' </summary>
    Public Function GetListToMarkLOSTATHOLevel(lgBranchId As Integer, intPages As Short, strChqSr As String, lgStartNo As Integer, lgNoofBooks As Integer, blnForAutho As Boolean, Optional CurrencyCode As String = "") As DataTable
        Dim strSQL As String
        Try
            strSQL = dbHelper.GetSelectQuery("chequebookstocktrnho") & " where branchcode=" & lgBranchId & " and pages=" & intPages & " and startpage between " & lgStartNo & " and " & lgStartNo + (intPages * lgNoofBooks) - 1 & " and custno is null" &
                            " and acno is null and dispatchauthorised=0 and UPPER(series)='" & strChqSr.ToUpper.Replace("'", "''") & "'"
            If blnForAutho = False Then
                strSQL += " and status=0"
            Else
                strSQL += " and status=9"
            End If
            ' CurrencyCode is checked for Nothing before Trim, so a Nothing currency and a blank
            ' one both skip the filter.
            If CurrencyCode IsNot Nothing Then
                If CurrencyCode.Trim.Length > 0 Then
                    strSQL += " and UPPER(CurrencyCode)='" & CurrencyCode.Trim.ToUpper.Replace("'", "''") & "'"
                End If
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkLOSTATHOLevel", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same run and ownership filters as GetListToMarkLOSTATHOLevel, but it needs
    ''' dispatchauthorised=1 and recby null or 0. Without blnForAutho it takes status 1 instead of
    ''' 0.
    ''' </summary>
    Public Function GetListToMarkLOSTATHO_BRLevel(lgBranchId As Integer, intPages As Short, strChqSr As String, lgStartNo As Integer, lgNoofBooks As Integer, blnForAutho As Boolean, Optional CurrencyCode As String = "") As DataTable
        Dim strSQL As String
        Try
            strSQL = dbHelper.GetSelectQuery("chequebookstocktrnho") & " where branchcode=" & lgBranchId & " and pages=" & intPages & " and startpage between " & lgStartNo & " and " & lgStartNo + (intPages * lgNoofBooks) - 1 & " and custno is null" &
                       " and acno is null and dispatchauthorised=1 and (recby is null or recby=0) and UPPER(series)='" & strChqSr.ToUpper.Replace("'", "''") & "'"
            If blnForAutho = False Then
                strSQL += " and status=1"
            Else
                strSQL += " and status=9"
            End If
            If CurrencyCode IsNot Nothing Then
                If CurrencyCode.Trim.Length > 0 Then
                    strSQL += " and UPPER(CurrencyCode)='" & CurrencyCode.Trim.ToUpper.Replace("'", "''") & "'"
                End If
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkLOSTATHO_BRLevel", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists series with a startno for lost-book entry at one branch. Unlike
    ''' GetAvailableSeriesForIssue, the startno subquery does not match on currency, so its start
    ''' page may come from another currency of the same series.
    ''' </summary>
    Public Function GetAvailableSeriesForLostEntry(ByVal intPages As Short, ByVal lgBranchId As Integer, ByVal blnHOInventory As Boolean) As DataTable
        Dim strSQL As String
        Try
            If DBType = DataBaseTypeEnum.Oracle Then
                strSQL = "select distinct(UPPER(series)) series, (select c1.startpage from (select startpage,branchcode,status,pages,series from chequebookstocktrnho order by series,startpage ) c1 where rownum<2 and c1.branchcode = c.branchcode and c1.status = c.status and c1.pages = c.pages and c1.series=c.series ) as startno,c.CurrencyCode from chequebookstocktrnho c where pages=" & intPages & " and branchcode=" & lgBranchId & " and series is not null and startpage is not null"
            Else
                strSQL = "select distinct(series),startno=(select top 1 startpage from chequebookstocktrnho c1 where c1.branchcode = c.branchcode and c1.status = c.status and c1.pages = c.pages and c1.series=c.series order by c1.series,c1.startpage),c.CurrencyCode from chequebookstocktrnho c where pages=" & intPages & " and branchcode=" & lgBranchId & " and series is not null and startpage is not null"
            End If

            ' Appended to the outer WHERE only. The subquery still matches on c.status, so startno
            ' is taken from books at the same status that the outer filter chose.
            If blnHOInventory Then
                strSQL = strSQL + " and Status=0 and dispatchauthorised=0"
            Else
                strSQL = strSQL + " and Status=1 and dispatchauthorised=1 and (recby is null or recby=0)"
            End If

            ' Must be added after the status filter, because text placed after ORDER BY would no
            ' longer be part of the WHERE clause.
            strSQL = strSQL + " order by c.series"
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvailableSeriesForLostEntry", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Counts books at the branch and page count that have both a customer and an account number
    ''' and whose status is not 9. The scalar result is converted with CInt.
    ''' </summary>
    Public Function GetTotalIssuedBooks(ByVal intPages As Short, ByVal lgBranchId As Integer) As Integer
        Try
            Return CInt(Me.ExecuteScalar("select count(*) from chequebookstocktrnho where branchcode=" & lgBranchId & " and pages=" & intPages & " and status<>9 and (custno is not null and acno is not null)", True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalIssuedBooks", gModuleName, True)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Returns the books in the run whose status is neither 0 nor null, because SQL's &lt;&gt; 0
    ''' does not match null. An empty table therefore means no book in the range has another status.
    ''' With blnIsBrApplicable False the branch is not matched, so books in the range at any branch
    ''' count.
    ''' </summary>
    Public Function IsValidForIssueToBranch(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal strSeries As String, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer, Optional ByVal blnIsBrApplicable As Boolean = True, Optional ByVal pCurrencyCode As String = "") As DataTable
        Dim strSQL As String = ""
        Try

            If blnIsBrApplicable = False Then
                strSQL = "select auto,custno,acno,status from chequebookstocktrnho where UPPER(series)='" & strSeries.ToUpper.Replace("'", "''") & "' and startpage between " & lgStartNo & " and " & lgStartNo + (intPages * lgNoofBooks) - 1 & " and pages=" & intPages & " and status <> 0 "
                If pCurrencyCode.Trim <> String.Empty Then
                    strSQL = strSQL + " and UPPER(Currencycode) ='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
                End If
            Else
                strSQL = "select auto,custno,acno,status from chequebookstocktrnho where branchcode=" & lgBranchId & " and UPPER(series)='" & strSeries.ToUpper.Replace("'", "''") & "' and startpage between " & lgStartNo & " and " & lgStartNo + (intPages * lgNoofBooks) - 1 & " and pages=" & intPages & " and status <> 0 "
                If pCurrencyCode.Trim <> String.Empty Then
                    strSQL = strSQL + " and UPPER(Currencycode) ='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
                End If
            End If

            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForIssueToBranch", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the books in the run whose status is 0 or null. Unlike IsValidForIssueToBranch,
    ''' intPages only sets the end of the range and is not a filter here, so books of other page
    ''' counts whose start page falls in the range are included.
    ''' </summary>
    Public Function IsStockAvailableForIssue(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal strSeries As String, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer, Optional ByVal blnIsBrApplicable As Boolean = True, Optional ByVal pCurrencyCode As String = "") As DataTable
        Dim strSQL As String = ""
        Try
            If blnIsBrApplicable = True Then
                strSQL = "select auto,custno,acno,status from chequebookstocktrnho where branchcode=" & lgBranchId & " and UPPER(series)='" & strSeries.ToUpper.Replace("'", "''") & "' and startpage between " & lgStartNo & " and " & lgStartNo + (intPages * lgNoofBooks) - 1 & " and (status = 0 or status is null) "
                If pCurrencyCode.Trim <> String.Empty Then
                    strSQL = strSQL + " and UPPER(Currencycode) ='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
                End If
            Else
                strSQL = "select auto,custno,acno,status from chequebookstocktrnho where UPPER(series)='" & strSeries.ToUpper.Replace("'", "''") & "' and startpage between " & lgStartNo & " and " & lgStartNo + (intPages * lgNoofBooks) - 1 & " and (status = 0 or status is null) "
                If pCurrencyCode.Trim <> String.Empty Then
                    strSQL = strSQL + " and UPPER(Currencycode) ='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
                End If
            End If

            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsStockAvailableForIssue", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Loose books are always left out. bHOInventory True accepts status null or 0 with no
    ''' ownership check. bHOInventory False needs unowned, dispatch-authorised, unreceived books at
    ''' status 1.
    ''' </summary>
    Public Function IsStockAvailForLost(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal strSeries As String, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer, ByVal bHOInventory As Boolean) As DataTable
        Dim strSQL As String
        Try
            strSQL = "select auto,custno,acno,status from chequebookstocktrnho where branchcode=" & lgBranchId & " and UPPER(series)='" & strSeries.ToUpper.Replace("'", "''") & "' and startpage between " & lgStartNo & " and " & lgStartNo + (intPages * lgNoofBooks) - 1 & " and (IsLooseCheqBook=0 or IsLooseCheqBook Is Null)"
            If bHOInventory = True Then
                strSQL = strSQL & " and (status is null or status=0)"
            Else
                strSQL = strSQL & " and custno is null and acno is null and dispatchauthorised=1 and (recby is null or recby=0)" & " and status=1"
            End If

            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsStockAvailForLost", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Inner joins to accounts, accounttype (matched on type and currency) and branchmaster, so
    ''' only books whose Acno matches an account are listed. NoofBook counts the rows that share
    ''' this row's auto.
    ''' </summary>
    Public Function ChqBookStockReg() As DataTable
        Dim strSQL As String = ""
        Try
            strSQL = "select a.branchcode,d.name, a.pages,(select count(*) from chequebookstocktrnho where auto=a.auto group by branchcode,pages) NoofBook, a.Series , a.StartPage, c.AlphaCode " & _
                            "from chequebookstocktrnho a ,accounts b,accounttype c,branchmaster d " & _
                            " Where a.Acno = b.Acno And b.AcType = c.Code and b.currencycode=c.currencycode And a.branchcode = d.Code " & _
                            "order by a.branchcode,a.pages,c.alphacode "
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChqBookStockReg", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists account-linked books that were dispatched with dispatchby=1, are authorised, and have
    ''' no receipt, receiver or receipt authorisation. The dispatch date and branch ranges are both
    ''' inclusive through BETWEEN. Rows whose account has status 9 are left out.
    ''' </summary>
    Public Function ChqBookStatusSummRs(ByVal StDate As Date, ByVal Endate As Date, ByVal stBrCode As Short, ByVal EnBrCode As Short) As DataTable
        Dim strSQL As String
        Try
            ' Dates are turned into SQL literals by GetDateStringForSQL and quoted here. The
            ' branch codes are plain numbers with no quotes.
            strSQL = "select a.Branchcode,a.Pages,a.series, a.StartPage,b.AcType , c.AlphaCode, a.DispatchDate, a.DispatchThru, " & _
                     "a.DispatchRegNo from chequebookstocktrnHo a,accounts b,accounttype c " & _
                     "Where a.Acno = b.Acno And b.AcType = c.Code and UPPER(b.currencycode)=UPPER(c.currencycode) and b.status<>9 " & _
                     "and a.dispatchby=1 " & _
                     "and a.dispatchAuthorised=1 " & _
                     "and a.recdate is null " & _
                     "and a.recby is null " & _
                     "and a.recauthorised=0 " & _
                     "and a.dispatchdate between '" & GetDateStringForSQL(StDate, False) & "' and " & _
                     "'" & GetDateStringForSQL(Endate, False) & "' " & _
                     "and a.branchcode between " & stBrCode & " and " & EnBrCode & _
                     " order by a.branchcode,a.acno "
            Return OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChqBookStatusSummRs", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads chequebookStockMaster rather than this class's table, but still names the result with
    ''' TableName. Null pages and balances come back as 0 through nvl on Oracle and isnull on the
    ''' other dialect.
    ''' </summary>
    Public Function ChqBookStockSummRs(ByVal stBrCode As Short, ByVal EnBrCode As Short) As DataTable
        Dim strSQL As String
        Try
            If DBType = DataBaseTypeEnum.Oracle Then
                strSQL = " select a.branchcode,nvl(a.pages,0) as Pages,nvl(a.openingbalance,0) as openingbalance,nvl(a.Received,0) as Received, nvl(a.Issued,0) as Issued,b.Name from chequebookStockMaster a,branchmaster b where a.branchcode=b.code and a.branchcode between " & stBrCode.ToString & " and " & EnBrCode.ToString & " order by a.branchcode"
            Else
                strSQL = " select a.branchcode,isnull(a.pages,0) as Pages,isnull(a.openingbalance,0) as openingbalance,isnull(a.Received,0) as Received, isnull(a.Issued,0) as Issued,b.Name from chequebookStockMaster a,branchmaster b where a.branchcode=b.code and a.branchcode between " & stBrCode.ToString & " and " & EnBrCode.ToString & " order by a.branchcode"
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChqBookStockSummRs", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds a summary table for each page count. It first creates a real table named
    ''' strTableName, then reads its empty schema and fills one row per page count. HO is the count
    ''' of stock rows whose status is not 9. BR and Transit come from CreateBRRsForReport. The new
    ''' rows are only added to the returned DataTable and are not written back to the database.
    ''' </summary>
    Public Function ChqBookSumm(ByVal strTableName As String) As DataTable
        Dim dtHOStock As New DataTable
        Dim dtBRs As New DataTable
        Dim dtSumm As New DataTable
        Dim drow As DataRow, arrDRBr() As DataRow
        Dim strSQL As String
        Try

            If DBType = DataBaseTypeEnum.Oracle Then
                strSQL = "Create table " & strTableName & " (Deno number,HO number,BR number,Transit number)"
            Else
                strSQL = "Create table " & strTableName & " (Deno [int],HO [int],BR [Int],Transit[int])"
            End If

            ' Must run first: the later "where 1=2" select takes its columns from this table. A
            ' table that already has this name makes the CREATE, and so the whole call, fail.
            ExecuteQuery(strSQL, True, 180)

            If DBType = DataBaseTypeEnum.Oracle Then
                ' Oracle joins branchmaster on code 9999 to get the name, so when that branch row
                ' is missing no HO rows come back. The other dialect uses a scalar subquery and
                ' gives a null bname instead.
                strSQL = "select 9999 as brcode,c.pages as page,count(*) as pg, b.name as bname from chequebookstocktrnho c,branchmaster b where b.code=9999 and c.status<>9 group by c.pages,b.name order by pages "
            Else
                strSQL = "select 9999 as brcode,c.pages as page,count(*) as pg,bname=(select name from branchmaster where code=9999) from chequebookstocktrnho c where status<>9 group by pages order by pages"

            End If
            dtHOStock = OpenDataTable(strSQL, TableName, True)

            ' The ByRef argument receives the table the helper builds.
            CreateBRRsForReport(dtBRs)

            ' "where 1=2" matches nothing, so dtSumm gets only the new table's columns and no
            ' rows.
            strSQL = "select * from " & strTableName & " where 1=2"
            dtSumm = OpenDataTable(strSQL, TableName, True)

            For Each drtemp As DataRow In dtHOStock.Rows
                drow = dtSumm.NewRow
                drow("Deno") = drtemp("Page")
                drow("Ho") = drtemp("PG")
                ' Takes the first branch row for the same page count. A page count outside the
                ' five fixed sizes finds no row and leaves Br and Transit unset.
                arrDRBr = dtBRs.Select("Page=" & drtemp("Page"))
                If arrDRBr IsNot Nothing AndAlso arrDRBr.Length > 0 Then
                    drow("Br") = arrDRBr(0)("BranchRc")
                    drow("Transit") = arrDRBr(0)("Transit")
                End If
                dtSumm.Rows.Add(drow)
                drow = Nothing
            Next

            ' Set before Finally runs, so the caller receives dtSumm while only the two temporary
            ' tables are cleared and disposed.
            ChqBookSumm = dtSumm
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChqBookSumm", gModuleName, True)
        Finally
            If dtHOStock IsNot Nothing Then
                dtHOStock.Clear()
                dtHOStock.Dispose()
                dtHOStock = Nothing
            End If
            If dtBRs IsNot Nothing Then
                dtBRs.Clear()
                dtBRs.Dispose()
                dtBRs = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Replaces the ByRef table with one row for each of the fixed page sizes 10, 20, 25, 50 and
    ''' 100. BranchRc is the count of dispatch-authorised stock rows of that size. Transit is the
    ''' sum of NoofBooks in branchInwardChqTrn for that size that has no receiving operator yet.
    ''' UNION removes the repeats that come from selecting over every chequeBookSummary row, but a
    ''' size appears only if at least one summary row has a branchcode other than 9999.
    ''' </summary>
    Private Sub CreateBRRsForReport(ByRef dtHOStock As DataTable)
        Dim strSQL As String
        Try
            ' Oracle treats an rcdoperator of 0 the same as null when it counts books in transit.
            ' The other dialect counts only null, so the two can give different Transit totals.
            If DBType = DataBaseTypeEnum.Oracle Then
                strSQL = "select 10 as Page,(select count(*) from chequebookstocktrnho where Dispatchauthorised=1 and pages=10) as BranchRc, nvl((select sum(NoofBooks) from branchInwardChqTrn where pages=10 and nvl(rcdoperator,0)=0),0) as Transit from chequeBookSummary  where branchcode<>9999 Union select 20 as Page, (select count(*) from chequebookstocktrnho where Dispatchauthorised=1 and pages=20) as BranchRc, nvl((select sum(NoofBooks) from branchInwardChqTrn where pages=20 and nvl(rcdoperator,0)=0),0) as Transit from chequeBookSummary  where branchcode<>9999 Union select 25 as Page, (select count(*) from chequebookstocktrnho where Dispatchauthorised=1 and pages=25) as BranchRc, nvl((select sum(NoofBooks) from branchInwardChqTrn where pages=25 and nvl(rcdoperator,0)=0),0) as Transit from chequeBookSummary  where branchcode<>9999 Union  select 50 as Page, (select count(*) from chequebookstocktrnho where Dispatchauthorised=1 and pages=50) as BranchRc, nvl((select sum(NoofBooks) from branchInwardChqTrn where pages=50 and nvl(rcdoperator,0)=0),0) as Transit from chequeBookSummary  where branchcode<>9999  Union select 100 as Page, (select count(*) from chequebookstocktrnho where Dispatchauthorised=1 and pages=100) as BranchRc, nvl((select sum(NoofBooks) from branchInwardChqTrn where pages=100 and nvl(rcdoperator,0)=0),0) as Transit from chequeBookSummary  where branchcode<>9999 "
            Else
                strSQL = "select 10 as Page, BranchRc=(select count(*) from chequebookstocktrnho where Dispatchauthorised=1 and pages=10),  " & _
                        "Transit=isnull((select sum(NoofBooks) from branchInwardChqTrn  where pages=10 and rcdoperator is null),0) " & _
                        "from chequeBookSummary  where  branchcode<>9999  " & _
                        "Union  " & _
                        "select 20 as Page, " & _
                        " BranchRc=(select count(*) from chequebookstocktrnho where Dispatchauthorised=1  and pages=20),  " & _
                        "Transit=isnull((select sum(NoofBooks) from branchInwardChqTrn where pages=20 and rcdoperator is null),0) " & _
                        "from chequeBookSummary  where branchcode<>9999 " & _
                        "Union " & _
                        "select 25 as Page, BranchRc=(select count(*) from chequebookstocktrnho where Dispatchauthorised=1 and pages=25), " & _
                        "Transit=isnull((select sum(NoofBooks) from branchInwardChqTrn where pages=25 and rcdoperator is null),0) " & _
                        "from chequeBookSummary  where branchcode<>9999 " & _
                        "Union  " & _
                        "select 50 as Page, BranchRc=(select count(*) from chequebookstocktrnho where Dispatchauthorised=1  and pages=50), Transit=isnull((select sum(NoofBooks) from branchInwardChqTrn where pages=50 and rcdoperator is null),0) " & _
                        " from chequeBookSummary  where branchcode<>9999  " & _
                        "Union  " & _
                        "select 100 as Page,  BranchRc=(select count(*) from chequebookstocktrnho where Dispatchauthorised=1 and pages=100), " & _
                        "Transit=isnull((select sum(NoofBooks) from branchInwardChqTrn where pages=100 and rcdoperator is null),0) " & _
                        "from chequeBookSummary  where branchcode<>9999 "
            End If
            dtHOStock = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateBRRsForReport", gModuleName, True)
        End Try
    End Sub

    ''' <summary>
    ''' The dispatch date is matched exactly through GetDateStringForSQL. Only books at status 1
    ''' linked to an account (acno &gt; 0) qualify, and they must be dispatch-authorised, not
    ''' received and not yet acknowledged, with 0 and null both counting as not acknowledged. Rows
    ''' are sorted by account number.
    ''' </summary>
    Public Function GetListForAcknowledgement(ByVal vrDispatchDate As Date, ByVal lgBranchId As Integer) As DataTable
        Dim strSQL As String
        Try
            strSQL = "select s.auto,a.acno,a.name,s.pages,s.series,s.startpage,s.dispatchthru,s.dispatchregno from accounts a,chequebookstocktrnho s where s.dispatchdate='" & GetDateStringForSQL(vrDispatchDate, False) & "' and s.branchcode=" & lgBranchId & " and (s.acknowledged=0 or s.acknowledged is null) and s.dispatchauthorised=1 and s.acno>0 and s.recby is null and s.recdate is null and s.status=1 and s.acno=a.acno order by a.acno"
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAcknowledgement", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets Acknowledged=1 on every auto number in the comma list. It returns True whenever no
    ''' exception is raised, whatever number of rows changed.
    ''' </summary>
    Public Function MarkAcknowledgement(ByVal strAutoNos As String) As Boolean
        Try
            ' The list passes through ToAutoNoList first, so a non-integer entry throws inside
            ' this Try, before any update is sent.
            Dim strSql As String = "update chequebookstocktrnho set Acknowledged=1 where auto in (" & ToAutoNoList(strAutoNos) & ")"
            ExecuteQuery(strSql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAcknowledgement", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Splits on commas, skips blank entries, and parses each remaining entry as an Integer with
    ''' the invariant culture before joining them again. Example: "12, 15,,7" becomes "12,15,7". An
    ''' entry such as "x" throws FormatException, and an empty or all-comma input gives an empty
    ''' string.
    ''' </summary>
    Private Shared Function ToAutoNoList(ByVal strAutoNos As String) As String
        Dim lstAutoNos As New System.Collections.Generic.List(Of String)
        For Each strAutoNo As String In strAutoNos.Split(","c)
            If strAutoNo.Trim <> "" Then
                lstAutoNos.Add(Integer.Parse(strAutoNo.Trim, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        Return String.Join(",", lstAutoNos.ToArray())
    End Function

    ''' <summary>
    ''' Matches one book exactly on branch, account, series (in upper case), start page and pages,
    ''' and only at status 1.
    ''' </summary>
    Public Function GetUniqueRecordByParam(ByVal lgBranchCode As Integer, ByVal dblAcNo As Double, ByVal strSeries As String, ByVal lgStartNo As Integer, ByVal intPages As Short) As DataTable
        Dim strSql As String
        Try
            strSql = dbHelper.GetSelectQuery("ChequeBookStockTrnHo") & " Where BranchCode=" & lgBranchCode & " And Acno=" & dblAcNo & _
                    " And UPPER(Series)='" & strSeries.ToUpper.Replace("'", "''") & "' And Status=1 And StartPage=" & lgStartNo & _
                    " And Pages=" & intPages
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUniqueRecordByParam", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' With iMark 1, sets IsLooseCheqBook on status 1 books in the run that are not flagged yet.
    ''' With iMark 2, clears the flag only where it is 1. Each filter leaves rows already in the
    ''' target state out, so running the call again changes no further rows. Example: start 1 with 3
    ''' books of 10 pages covers start pages 1 to 21.
    ''' </summary>
    Public Function Mark_UnMarkChequeBooksAsLoose(ByVal iMark As Short, ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal strChqSr As String, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer) As Boolean
        Dim strSQL As String = ""
        Try
            If iMark = 1 Then
                strSQL = "Update ChequeBookStockTrnHo Set IsLooseCheqBook=1 where branchcode=" & lgBranchId & " and pages=" & intPages & " and UPPER(series)='" & strChqSr.ToUpper.Replace("'", "''") & "' and status=1 and startpage between " & lgStartNo & " and " & lgStartNo + (lgNoofBooks * intPages) - 1 & " and (IslooseCheqBook Is Null Or IsLooseCheqBook=0)"
            ElseIf iMark = 2 Then
                strSQL = "Update ChequeBookStockTrnHo Set IsLooseCheqBook=0 where branchcode=" & lgBranchId & " and pages=" & intPages & " and UPPER(series)='" & strChqSr.ToUpper.Replace("'", "''") & "' and status=1 and startpage between " & lgStartNo & " and " & lgStartNo + (lgNoofBooks * intPages) - 1 & " and (IslooseCheqBook=1)"
            End If
            ExecuteQuery(strSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Mark_UnMarkChequeBooksAsLoose", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Series is compared as stored, without UPPER, unlike the other lookups here. A Nothing series
    ''' is concatenated as an empty string. pMarkInd 1 adds status 1 and pMarkInd 2 adds status 9,
    ''' and any other value adds no status filter.
    ''' </summary>
    Public Function GetRecordForDeletionMarking(ByVal pMarkInd As Short, ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pSeries As String, ByVal pStartNo As Integer, ByVal iPages As Short) As DataTable
        Dim strSQL As String
        Try
            strSQL = dbHelper.GetSelectQuery(TableName) & " Where BranchCode=" & pBranchCode & " And Acno=" & pAcno & " And Series='" & If(pSeries Is Nothing, pSeries, pSeries.Replace("'", "''")) & "' And StartPage=" & pStartNo & " And Pages=" & iPages
            If pMarkInd = 1 Then
                strSQL = strSQL & " And Status=1"
            ElseIf pMarkInd = 2 Then
                strSQL = strSQL & " And Status=9"
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForDeletionMarking", gModuleName, True)
        End Try
    End Function

End Class
