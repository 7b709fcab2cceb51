' Reads a VendorMaster row by code and saves vendor tables, numbering newly added rows with
' consecutive codes before the save.
Option Strict Off
Option Explicit On

Public Class dVendorMaster
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dVendorMaster"

    Protected Const TableName As String = "VendorMaster"

    Public Function GetRecord(ByVal pCode As Integer) As DataTable
        Try

            Return OpenDataTable(dbHelper.GetSelectQuery(TableName) & " where Code = " & pCode, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try

            Dim CodeNo As Integer

            Dim dr As DataRow
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    ' The next code is fetched only when the first added row is reached, so a
                    ' table with no added rows makes no lookup. Later added rows continue from
                    ' that code, for example 20, 21 and 22.
                    If CodeNo = 0 Then
                        CodeNo = Me.GetNextAutoNo(TableName, "Code")
                    End If
                    dr.Item("Code") = CodeNo
                    CodeNo = CodeNo + 1
                End If
            Next

            ' The function result is whatever UpdateDataTable returns for the whole table.
            InsertUpdateRecord = UpdateDataTable(rs)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
End Class
