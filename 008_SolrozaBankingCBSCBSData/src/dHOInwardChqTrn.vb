' Reads and writes HOInwardChqTrn rows, each describing a batch of cheque books by series, start
' number, pages per book, number of books, branch, currency, operator, authorised flag and status.
' InsertUpdateRecord numbers new rows from GetNextAutoNo before saving through UpdateDataTable.
' GetListForAuthorisation lists batches still awaiting authorisation, optionally limited to the
' requesting user's department according to the branch setting. GetListForValidation and
' IsGivenStartNoIssued compare a proposed start number with batches already recorded. Each method
' rethrows failures through basGen.LANVOVEXError.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.OracleClient
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility

Public Class dHOInwardChqTrn
    Inherits DataCommon

#Region " Private constants "
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dHOInwardChqTrn"

    Protected Const TableName As String = "HOInwardChqTrn"
    ''' <summary>
    ''' UNAUTHO and AUTHO are values of the authorised column. Rows whose status equals DELESTAT are
    ''' left out of the authorisation list.
    ''' </summary>
    Const UNAUTHO As Short = 0, AUTHO As Short = 1, DELESTAT As Short = 9

#End Region

#Region " Public Functions to Get and Insert records "

    ''' <summary>
    ''' Gets a particular record of the table HOInwardChqTrn as per the given condition.
    ''' </summary>
    ''' <param name="lgAuto">A PrimaryKey field of type int.</param>
    ''' <returns>On success function returns a DataTable containing the desired record, else throws an Exception.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable

        Dim rs As DataTable
        Dim strSQLQuery As String

        Try

            ' A caller-supplied sQuery replaces the generated query entirely, and lgAuto is then
            ' ignored. Option Strict Off lets the Object be assigned to the String.
            If IsNothing(sQuery) = True Then
                strSQLQuery = dbHelper.GetSelectQuery(TableName) & " where auto=" & lgAuto
            Else
                strSQLQuery = sQuery
            End If
            rs = OpenDataTable(strSQLQuery, TableName, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

        Return rs

    End Function

    ''' <summary>
    ''' Inserts or updates record(s) in the table(s) HOInwardChqTrn.
    ''' </summary>
    ''' <param name="rs">A datatable that is to be inserted or updated.</param>
    ''' <returns>On success the function returns a True after successful insert or update or false.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Dim lngNextAutoNo As Double
        Dim drRow As DataRow
        Dim blnRetValue As Boolean

        Try

            ' GetNextAutoNo is called once, and each Added row takes the next consecutive value.
            ' For example, a start of 41 with three added rows gives 41, 42 and 43. Modified and
            ' deleted rows keep their existing auto.
            lngNextAutoNo = GetNextAutoNo(TableName)
            For Each drRow In rs.Rows
                If drRow.RowState = DataRowState.Added Then
                    drRow("auto") = lngNextAutoNo : lngNextAutoNo += 1
                End If
            Next

            ' The auto values set above stay on the caller's rows after the save.
            blnRetValue = UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return blnRetValue

    End Function

#End Region

#Region " Functions containing SQL queries... "

    Public Function GetListForAuthorisation(Optional ByVal pBranchId As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable

        Dim rs As DataTable = New DataTable
        Dim strSQLQuery As String
        Dim lngDeptCode As Integer
        Dim objBranchMasterD As New dBranchMaster
        Dim DeptWiseQuery As String = ""

        Try

            ' Row 0 of the branch record decides whether department filtering applies. An unknown
            ' branch gives no row 0, and the resulting error is rethrown through the catch.
            rs = objBranchMasterD.GetRecord(pBranchId)
            If IsDBNull(rs.Rows(0).Item("UserDeptWiseAutho")) = False Then
                ' When UserDeptWiseAutho is 1, the list is limited to entries made by operators in
                ' user pSpr's department. A NULL department is read as 0.
                If rs.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    lngDeptCode = CInt(Me.ExecuteScalar("select  " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
                    ' A user with no department gets an empty table, so department-wise
                    ' authorisation never falls back to showing every entry.
                    If lngDeptCode > 0 Then
                        DeptWiseQuery = " and u.userdeptcode=" & lngDeptCode & " "
                    Else
                        GetListForAuthorisation = New DataTable
                        Exit Function
                    End If
                End If
            End If

            ' The join on operator supplies the entering user's alphacode. Only rows with
            ' authorised equal to UNAUTHO and a status other than DELESTAT are listed, with a NULL
            ' status read as 0. pBranchId only picks the branch settings; the rows themselves are
            ' not filtered by branch.
            strSQLQuery = "select i.auto,i.pages,i.series,i.startno,i.noofbooks,u.alphacode,i.branchcode,i.operator,i.currencycode,i.ChequeType " & _
                   "from users u,hoinwardchqtrn i " & _
                   "where i.operator=u.code and i.authorised=" & UNAUTHO & " and  " & GetIsNullForSQL() & "(i.status,0)<>" & DELESTAT
            strSQLQuery = strSQLQuery & DeptWiseQuery
            GetListForAuthorisation = OpenDataTable(strSQLQuery, TableName, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try

    End Function

    Public Function GetListForValidation(ByVal intPages As Short, _
                                        ByVal strSeries As String, _
                                        ByVal lgNoofBooks As Integer, _
                                        ByVal lgBranchCode As Integer, _
                                        ByVal lgStartNo As Integer, Optional ByVal blnIsBrInputReqd As Boolean = True) As DataTable

        Dim rs As DataTable
        Dim strSQLQuery As String

        Try

            If blnIsBrInputReqd = True Then
                ' A batch covers startno through startno + pages*noofbooks - 1, and a row matches
                ' when that last leaf is at or beyond lgStartNo. For example, startno 1000 with 50
                ' pages and 2 books ends at 1099, so it matches lgStartNo 1050 but not 1100.
                ' Batches that start after lgStartNo also match, since only the end is compared;
                ' startno is returned for the caller to check.
                strSQLQuery = "select auto,startno from HOInwardChqTrn " & _
                                        "where pages=" & intPages & " and series='" & Replace(strSeries, "'", "''") & "' " & _
                                        "and branchcode=" & lgBranchCode & " and startno + (pages*noofbooks)-1>=" & lgStartNo
            Else
                ' This is the same test without the branch condition, so batches of every branch
                ' are checked.
                strSQLQuery = "select auto,startno from HOInwardChqTrn " & _
                    "where pages=" & intPages & " and series='" & Replace(strSeries, "'", "''") & "' " & _
                     "and startno + (pages*noofbooks)-1>=" & lgStartNo
            End If
            rs = OpenDataTable(strSQLQuery, TableName, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForValidation", gModuleName, True)
        End Try

        Return rs

    End Function
    Public Function IsGivenStartNoIssued(ByVal plgstartNo As Long, ByVal pshPages As Short, ByVal pSeriesAlpha As String, Optional ByVal pBranchCode As Integer = 0, Optional ByVal pCurrencyCode As String = "") As Boolean
        Dim shCount As Short
        Dim strsqlQuery As String
        Try

            ' This counts rows with exactly this start number, series and currency. Quotes in the
            ' text values are doubled for the SQL literals.
            strsqlQuery = "select count(*) from hoinwardchqtrn where Startno = " & plgstartNo & " AND SERIES = '" & Replace(pSeriesAlpha, "'", "''") & "' and currencycode='" & Replace(pCurrencyCode, "'", "''") & "'"

            If pBranchCode <> 0 Then
                strsqlQuery = strsqlQuery & ""
            End If
            ' The result is True as soon as one matching row exists.
            shCount = CShort(ExecuteScalar(strsqlQuery, True))
            If shCount > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IsGivenStartNoIssued", gModuleName, True)
        End Try
    End Function
#End Region

End Class

'--------------------------------------------------------------------
