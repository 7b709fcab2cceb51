' Maintains the reprint reason codes in FDReprintReason. Lookups are by FdPrintcode, full lists
' exclude rows with status 9, and the authorisation list adds the operator's AlphaCode from Users.
' Changes are saved as a whole DataTable through UpdateDataTable.
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dFDReprintReason
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFDReprintReason"
    Protected Const TableName As String = "FDReprintReason"

    Public Function GetRecord(ByVal pCode As Int16, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim Sql As String
            ' Reasons are keyed by FdPrintcode, not by auto. A non-blank sQuery replaces this
            ' query.
            If (sQuery.Trim = "") Then
                Sql = dbHelper.GetSelectQuery(TableName) & " where FdPrintcode = " & pCode
            Else
                Sql = sQuery
            End If
            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            ' A null status is read as 0, so rows without a status stay in the list.
            Return OpenDataTable(dbHelper.GetSelectQuery("fdreprintreason") & " where " & GetIsNullForSQL() & "(status,0) <> 9  ", TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetUnAuthorisedList() As DataTable
        Try
            Dim Sql As String
            ' Listed rows are not at status 9 and have IsAuthorised null or anything other than 1.
            ' The inner join to Users drops rows whose operator has no user record.
            Sql = " Select a.Auto, a.FDPrintCode,a.FDPrintReason, b.alphacode " & _
                                   " from fdreprintreason a, Users b where " & GetIsNullForSQL() & "(status,0)<>9 and " & GetIsNullForSQL() & "(IsAuthorised,0)<>1 " & _
                                   " and a.operator = b.code "
            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        End Try
    End Function
End Class
