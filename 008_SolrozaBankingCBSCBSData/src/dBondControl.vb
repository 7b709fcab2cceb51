' Reads and saves BondControl and BorrowerMaster records through DataCommon helpers for queries,
' table updates and error wrapping. BondControl reads skip rows whose Status is 9, which
' DeleteRecord sets instead of removing the row. New BondControl rows get their codes here before
' the table is saved. A deposit summary joins deposits, accounts and account types linked to bond
' codes and totals deposits per date.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.CBSEnums.DBConsts

Public Class dBondControl
    Inherits DataCommon

#Region "Declarations"
    Private Const TableName As String = "BondControl"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBondControl"
#End Region

#Region "Public Sub New()"

    Public Sub New()
    End Sub

#End Region

#Region "GetRecord"

    Public Function GetRecord(ByVal Code As Integer) As DataTable
        Dim dt As DataTable = Nothing

        Try
            Dim sSQL As String

            ' The null-replacement function from GetIsNullForSQL treats a null Status as 0, so
            ' rows without a status are still returned.
            sSQL = dbHelper.GetSelectQuery(TableName) & " WHERE Code = " & Code & " AND " & GetIsNullForSQL() & "(Status,0) <> 9 "
            dt = OpenDataTable(sSQL, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try

        Return dt
    End Function

#End Region

#Region "InsertUpdateRecord"

    Public Function InsertUpdateRecord(ByVal dt As DataTable) As Boolean
        Dim nextCode As Integer

        Try
            ' Only Added rows get a code; modified or deleted rows keep theirs. The first added
            ' row takes GetNextCodeNo and later ones count up locally, so if it returns 15, three
            ' new rows get 15, 16 and 17.
            For Each row As DataRow In dt.Rows
                Select Case row.RowState
                    Case DataRowState.Added
                        If nextCode = 0 Then
                            nextCode = GetNextCodeNo(TableName)
                        Else
                            nextCode = nextCode + 1
                        End If
                        row("Code") = nextCode
                End Select
            Next

            ' Codes are in place before this single save, so all added rows go to the database
            ' together with the other changes.
            Return UpdateDataTable(dt)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

#End Region

#Region "GetList"

    Public Function GetList(ByVal CurrencyCode As String) As DataTable
        Dim dt As DataTable = Nothing

        Try
            Dim sSQL As String

            ' The currency is trimmed, upper-cased and has quotes doubled, and the column is
            ' upper-cased too, so the match ignores case and surrounding spaces.
            sSQL = dbHelper.GetSelectQuery(TableName) & " WHERE UPPER(Currency) = '" & CurrencyCode.Trim.ToUpper.Replace("'", "''") & "' AND " & GetIsNullForSQL() & "(Status,0) <> 9 "
            dt = OpenDataTable(sSQL, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName)
        End Try

        Return dt
    End Function

#End Region

#Region "DeleteRecord"

    Public Function DeleteRecord(ByVal Code As Integer) As Boolean
        DeleteRecord = False

        Try
            Dim sSQL As String

            sSQL = "UPDATE BondControl SET Status=9 WHERE Code = " & Code
            ExecuteQuery(sSQL)
            DeleteRecord = True
        Catch exp As Exception
            Throw LANVOVEXError(exp, "DeleteRecord", gModuleName)
        End Try
    End Function

#End Region

    Public Function GetListForCommCalculation(ByVal pLastAppDate As Date, ByVal pEndDate As Date, ByVal pBranchCode As Integer, ByVal pCurrency As String, ByVal pStAcType As Integer, ByVal pEnAcType As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Dim sQuery As String = ""
        Dim sSQL As String

        Try
            ' The last application date is an exclusive lower bound and is skipped when null; the
            ' end date below is inclusive.
            If Not IsDateNull(pLastAppDate) Then
                sQuery = " and d.depositdate > '" & GetDateStringForSQL(pLastAppDate) & "' "
            End If
            ' A branch code of 9999 adds no branch filter.
            If pBranchCode <> 9999 Then
                sQuery = sQuery & " and a.BranchCode = " & pBranchCode

            End If
            ' Only bond-scheme account types (scheme nature B) whose currency matches the
            ' account's are counted, limited to accounts with authorised 0 and types in the
            ' inclusive range from pStAcType to pEnAcType. The result has one row per deposit date
            ' with its summed amount, in date order.
            sSQL = "select d.depositdate,sum(depositamount) as TotDepAmount from depositmaster d, AccountType at, accounts a, BondControl b " & _
                     "where d.acno = a.acno and a.actype = at.code and UPPER(a.currencycode) = UPPER(at.currencycode) and UPPER(at.schemenature)='B' " & _
                     "and at.bondcode = b.code and " & GetIsNullForSQL() & "(b.status,0) <> 9 and " & GetIsNullForSQL() & "(d.status,0) <> 9 and " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.authorised = 0 " & _
                     "and d.depositdate <= '" & pEndDate.ToString(SQLDATEFORMAT) & "' and UPPER(at.currencycode) = '" & pCurrency.ToUpper.Trim.Replace("'", "''") & "' and at.code between " & pStAcType & " and " & pEnAcType & _
                     sQuery & " group by d.depositdate order by d.depositdate "
            dt = OpenDataTable(sSQL, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForCalculation", gModuleName)
        End Try

        Return dt
    End Function

End Class

Public Class dBorrowerMaster
    Inherits DataCommon

#Region "Declarations"
    Private Const TableName As String = "BorrowerMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBorrowerMaster"
#End Region

#Region "GetRecord"
    Public Function GetRecord(ByVal CustomerID As Integer, Optional ByRef sQuery As String = "") As DataTable

        Try
            If sQuery.Trim = "" Then
                ' Because sQuery is ByRef, a blank value is replaced with the built query, and the
                ' caller sees that text after the call.
                sQuery = dbHelper.GetSelectQuery(TableName) & " where Customercode = " & CustomerID
            End If
            Return OpenDataTable(sQuery, TableName)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try

    End Function
#End Region


#Region "InsertUpdateRecord"
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try
            Return UpdateDataTable(dt)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        End Try

    End Function
#End Region

End Class
