' Reads SecurityRateMaster rows by code and saves edited tables, numbering newly added rows before
' the save.
Option Strict Off
Option Explicit On 

Public Class dSecurityRateMaster : Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSecurityRateMaster"
    Protected Const TableName As String = "SecurityRateMaster"

    Public Function GetRecord(ByRef SecRateCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSQLSt As String

        Try
            If IsNothing(sQuery) Then
                ' The column list is requested under the lowercase table name.
                sSQLSt = "select " & dbHelper.GetFieldNames("securityratemaster") & " from securityratemaster where code = " & SecRateCode
            Else
                sSQLSt = sQuery
            End If
            GetRecord = OpenDataTable(sSQLSt, TableName, True)
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim dblCode As Double
        Dim dr As DataRow
        Try
            ' GetNextCodeNo is called once, even when no row is added. Added rows then take
            ' consecutive codes in table order, so with a next code of 15 three added rows get 15,
            ' 16 and 17, while modified or deleted rows keep their codes.
            dblCode = GetNextCodeNo(TableName)
            For Each dr In rs.Rows
                With dr
                    If .RowState = DataRowState.Added Then
                        .Item("Code") = dblCode
                        dblCode = dblCode + 1
                    End If
                End With
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
