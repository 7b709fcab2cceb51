' Reads, saves and lists BuyerMaster rows through the DataCommon helpers it inherits. Reads select
' by branch and code. Saves give each row lacking a Code the next number before the whole table is
' written back. The two list methods return Code, or Code and BuyerName, either across all
' branches or for one branch.
Imports Solroza.Banking.CBS.Enums
Public Class dBuyerMaster
    Inherits DataCommon
    Private Const TableName = "BuyerMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBuyerMaster"


    Public Function GetRecord(ByVal BranchID As Integer, ByVal BuyerID As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try

            ' A blank or whitespace-only sQuery builds the branch-and-code query, and because
            ' sQuery is ByRef the caller gets the built text back; any other text runs as given.
            If sQuery.Trim = "" Then
                sQuery = GetSelectQuery(TableName) + " where BranchCode = " & BranchID & " and code = " & BuyerID
            End If
            GetRecord = Me.OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim nextcode As Integer = GetNextCodeNo(TableName)
            For Each row As DataRow In dt.Rows
                ' RowState is tested first so that AndAlso never reads Code from a Deleted row,
                ' which would throw. A DBNull or 0 Code in any other state takes the next number:
                ' with 41 from GetNextCodeNo, codes DBNull, 7 and 0 become 41, 7 and 42.
                If row.RowState <> DataRowState.Deleted AndAlso (IsDBNull(row("Code")) OrElse CInt(row("Code")) = 0) Then
                    row("Code") = nextcode
                    nextcode = nextcode + 1
                End If
            Next
            Return Me.UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByRef intListOpt As EnumClass.myListOptions) As DataTable
        Dim lsqlstring As String = ""
        Try
            ' Any other option leaves lsqlstring empty when it reaches OpenDataTable.
            Select Case intListOpt
                Case EnumClass.myListOptions.Code_Only
                    lsqlstring = "Select Code from BuyerMaster order by Code"
                Case EnumClass.myListOptions.lsltCodeNarration
                    lsqlstring = "Select Code, BuyerName from BuyerMaster order by Code"
            End Select
            GetList = OpenDataTable(lsqlstring, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetListForBrCode(ByRef intListOpt As EnumClass.myListOptions, ByVal pBrCode As Integer) As DataTable
        Dim lsqlstring As String = ""
        Try
            Select Case intListOpt
                Case EnumClass.myListOptions.Code_Only
                    lsqlstring = "Select Code from BuyerMaster  where branchcode = " & pBrCode & " order by Code "
                Case EnumClass.myListOptions.lsltCodeNarration
                    lsqlstring = "Select Code, BuyerName from BuyerMaster  where branchcode = " & pBrCode & " order by Code "
            End Select
            GetListForBrCode = OpenDataTable(lsqlstring, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForBrCode", gModuleName, True)
        End Try
    End Function

End Class
