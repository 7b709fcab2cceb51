' Reads and saves batch headers in CMSDailyCollection, each linked to a collection agent and
' branch, whose per-type status columns are updated by dCMSCollectionTrans. Reads here skip rows
' marked status 9. InsertUpdateRecord assigns BatchIDs to new rows before saving, and
' GetUnAuthoEntryList lists headers of a branch still awaiting authorisation.
Imports System.Data

Public Class dCMSDailyCollection
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    Private Const TableName As String = "CMSDailyCollection"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCMSDailyCollection"

    Public Function GetRecord(ByVal pBatchID As Long) As DataTable
        Dim rs As DataTable = Nothing

        Try
            Dim sSql As String
            sSql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE BatchID={1} AND " & GetIsNullForSQL() & "(Status,0) <> 9 "
            sSql = String.Format(sSql, TableName, pBatchID)

            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

        Return rs
    End Function


    ''' <summary>
    ''' New rows get consecutive BatchIDs from one GetNextAutoNo call on the first added row, e.g.
    ''' 120 then 121 for two new rows; existing rows keep theirs.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Dim okay As Boolean = False
        Try
            Dim pBatchID As Long
            Dim row As DataRow
            For Each row In dt.Rows
                If row.RowState = DataRowState.Added Then
                    If pBatchID = 0 Then
                        pBatchID = GetNextAutoNo(TableName, "BatchID")
                    End If
                    row("BatchID") = pBatchID
                    pBatchID += 1
                End If
            Next
            okay = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

        Return okay
    End Function

    Public Function GetUnAuthoEntryList(ByVal pBranchCode As Integer) As DataTable
        Dim rs As DataTable = Nothing

        Try
            Dim sSql As String
            ' The left join keeps batches whose EntryOpr has no Users row (Opr is then null),
            ' while the inner joins to CMSCollAgentMst and Customer drop batches whose agent or
            ' the agent's customer is missing.
            sSql = " SELECT a.BatchID,a.CollAgentCode AS CollAgent,d.Name AS AgentName,b.AlphaCode AS Opr," & _
                    "a.EntryNode AS Node " & _
                    " FROM CMSDailyCollection a " & _
                    " LEFT OUTER JOIN Users b ON a.EntryOpr=b.Code, CMSCollAgentMst c, Customer d " & _
                    " WHERE a.CollAgentCode = c.CollectionAgentCode AND c.CustomerNumber = d.Code " & _
                    " And " & GetIsNullForSQL() & "(a.Authorised,0)=0 AND " & _
                    GetIsNullForSQL() & "(a.Status,0) <> 9 AND a.BranchCode=" & pBranchCode

            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoEntryList", gModuleName, True)
        End Try

        Return rs
    End Function
End Class
