' Loads and saves the LoanChargePattern table through DataCommon helpers, with GetRecord reading
' rows and InsertUpdateRecord writing back the caller's DataTable.
Option Explicit On

Public Class dLoanChargePattern
    Inherits DataCommon

    Private Const TableName As String = "LoanChargePattern"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLoanChargePattern"

    ''' <summary>
    ''' A blank or whitespace sQuery is replaced by a select of every row. Because sQuery is ByRef,
    ''' the caller's variable then holds that default text.
    ''' </summary>
    Public Function GetRecord(Optional ByRef sQuery As String = "") As DataTable
        Dim rs As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = "Select " & GetFieldNames(TableName) & " from LoanChargePattern "
            End If
            rs = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return rs
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim row As DataRow

        Try
            ' Reading row 0 throws when dt has no rows, so an empty table ends in the catch block.
            row = dt.Rows(0)
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class
