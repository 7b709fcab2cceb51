' Reads and saves rows of the minimum-balance account-type mapping table through the DataCommon
' helpers, and wraps every failure with LANVOVEXError. GetList and GetRecord return DataTables.
' InsertUpdateRecord numbers the added rows from AutoNo and then hands the whole table to
' UpdateDataTable, so callers can fill new rows without an auto value.
Imports System.Data.OracleClient
Public Class dMinBalanceAcMapping
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dMinBalanceAcMapping"
    Protected Const TableName As String = "MinBalanceAcTypeMapping"

    Public Function GetList() As DataTable
        Try
            ' Rows with status 9 are left out, and rows with any other status are listed.
            Dim query As String = "select Auto,currencycode,actypecode,actypename,Status from MinBalanceAcTypeMapping where status <> 9 order by auto "
            GetList = OpenDataTable(query, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function AutoNo() As Integer
        Try
            Dim mTable As New DataTable
            ' The null-replacing function turns the max of an empty table into 0, so the first
            ' number issued is 1.
            Dim tSQL As String = "select " & GetIsNullForSQL() & "(max(auto),0) from MinBalanceAcTypeMapping"
            mTable = OpenDataTable(tSQL, TableName)
            AutoNo = mTable.Rows(0).Item(0) + 1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        End Try
    End Function


    Public Function GetRecord(ByVal pCode As Int16, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try

            Dim query As String
            If IsNothing(sQuery) Then
                ' GetFieldNames supplies the column list, and the filter is on account-type code
                ' rather than on auto.
                query = "Select " & GetFieldNames(TableName) & " from MinBalanceAcTypeMapping where actypecode = " & pCode
            Else
                query = sQuery
            End If
            GetRecord = OpenDataTable(query, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Example: if the highest saved auto is 7, two added rows get 8 and 9, while modified
            ' and deleted rows keep their numbers.
            Dim mAutoNo As Double = AutoNo()
            Dim dr As DataRow
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = mAutoNo
                    mAutoNo += 1
                End If
            Next dr
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
  
End Class
