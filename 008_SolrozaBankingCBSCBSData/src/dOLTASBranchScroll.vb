' Reads OLTASBranchScroll rows for one branch and sub-head, and saves a DataTable the caller has
' edited, wrapping any failure with LANVOVEXError before rethrowing it.
Option Strict Off
Option Explicit On
Public Class dOLTASBranchScroll
    Inherits Solroza.Banking.CBS.CBSData.DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOLTASBranchScroll"
    Protected Const TableName As String = "OLTASBranchScroll"
    Public Function GetRecord(ByVal pBranchId As Int32, ByVal pSubHeadId As Short, Optional ByRef sQuery As System.Object = Nothing) As DataTable
        Try
            Dim sSql As String
            If IsNothing(sQuery) Then
                ' Without a caller query, both ids go into the filter as numbers, so branch 7 and
                ' sub-head 3 select the rows with branchcode=7 and subheadid=3.
                sSql = "Select * from OLTASBranchScroll where branchcode=" & pBranchId & " and subheadid=" & pSubHeadId
            Else
                sSql = sQuery
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
