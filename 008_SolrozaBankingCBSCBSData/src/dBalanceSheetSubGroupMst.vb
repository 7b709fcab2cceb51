' Reads and writes rows of BalanceSheetSubGroupMst, where each sub group belongs to a group
' through GroupID. Rows can be fetched by GroupID and SubGroupCode together, or by the Auto
' column. A list joins each row to its parent group so it can sort by both IndexIds.
' InsertUpdateRecord gives added rows an Auto value from the inherited GetNextAutoNo. It also
' assigns a SubGroupCode and an IndexId, each numbered separately inside the first row's group,
' and then saves the whole table. Failures are wrapped with LANVOVEXError and rethrown.
Imports System.Data.OracleClient
Imports iCBS.DataAccess
Imports Solroza.Banking.CBS.ComponentFactory
Imports Solroza.Banking.CBS.Common

''' <summary>This class is a data class and contains stuff specific for
''' the backend.
''' </summary>
Public Class dBalanceSheetSubGroupMst
    Inherits DataCommon
    ''-- name declarations --''
    Private Const TableName As String = "BalanceSheetSubGroupMst"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBalanceSheetSubGroupMst"

    ''' <summary>
    '''    SELECT * FROM BalanceSheetSubGroupMst WHERE GroupID=pGroupId AND SubGroupCode=pSubGroupCode
    ''' </summary>
    Public Function GetRecord(ByVal pGroupId As Int64, ByVal pSubGroupCode As Int64, Optional ByVal sQuery As String = "") As DataTable
        '' builds the sql string builds up the where 
        '' clausule and calls the method in the parent 
        '' class to execute the sql ''
        Try
            'this line shows an example of hardcoded sql
            sQuery = dbHelper.GetSelectQuery(TableName) & " where GroupID = " & pGroupId & " and SubGroupCode = " & pSubGroupCode
            ' The sQuery parameter was overwritten just above, so the query is built only from
            ' pGroupId and pSubGroupCode.
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByAuto(ByVal pAutoId As Int64, Optional ByVal sQuery As String = "") As DataTable
        '' builds the sql string builds up the where 
        '' clausule and calls the method in the parent 
        '' class to execute the sql 
        Try
            ' A non-blank caller query runs as given and pAutoId is ignored. Passing Nothing for
            ' sQuery would fail at Trim and be rethrown.
            If sQuery.Trim <> "" Then
                Return OpenDataTable(sQuery, TableName, True)
            End If
            'this line shows an example of hardcoded sql
            sQuery = dbHelper.GetSelectQuery(TableName) & " where Auto = " & pAutoId

            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim NextAutoNo As Int64 = GetNextAutoNo(TableName)
            ' The group is taken from the first row, using its Original version when that row is
            ' deleted. Codes and indexes for every added row are counted within that group, and an
            ' empty table fails here.
            Dim groupId As Object = If(dt.Rows(0).RowState = DataRowState.Deleted, dt.Rows(0)("GroupId", DataRowVersion.Original), dt.Rows(0)("GroupId"))
            Dim nextCode As Int64 = GetNextCode(groupId)
            Dim nextIndex As Int64 = GetNextIndex(groupId, False)
            ' For example, if group 3 already holds SubGroupCode 5 and IndexId 5, and the next
            ' Auto is 40, two added rows get Auto 40 and 41, codes 6 and 7, and indexes 6 and 7.
            For Each row As DataRow In dt.Rows
                If row.RowState = DataRowState.Added Then
                    row("Auto") = NextAutoNo
                    row("SubGroupCode") = nextCode
                    row("IndexId") = nextIndex
                    nextCode += 1
                    nextIndex += 1
                    NextAutoNo += 1
                End If
            Next

            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    Public Function GetList(ByVal pGroupId As Int64) As DataTable
        Dim sSQL As String
        Dim sWhere As String = ""
        Try

            ' The join in the WHERE clause drops any sub group whose GroupID has no matching group
            ' row.
            sSQL = "select SGM.* from BalanceSheetSubGroupMst SGM, BalanceSheetGroupMst GM where SGM.GroupID = GM.Code "

            ' A pGroupId of 0 lists the sub groups of every group, ordered by the group's IndexID
            ' and then the sub group's IndexID.
            If pGroupId <> 0 Then
                sSQL = sSQL & " and SGM.GroupID = " & pGroupId & " "
            End If

            sSQL = sSQL & " order by GM.IndexID, SGM.IndexID"

            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetNextCode(ByVal pGroupId As Int64) As Int64
        Dim dt As DataTable
        Try
            ' Codes restart for each group. A group with no sub groups yields NULL from MAX, which
            ' becomes 1.
            dt = OpenDataTable("select max(SubGroupCode)+ 1 as NewValue from BalanceSheetSubGroupMst Where GroupID = " & pGroupId, TableName, True)

            If Not dt Is Nothing AndAlso dt.Rows.Count <> 0 Then
                GetNextCode = IIf(IsDBNull(dt.Rows(0)(0)), 1, dt.Rows(0)(0))
            Else
                GetNextCode = 1
            End If
        Catch ex As Exception
            GetNextCode = 0
            Throw LANVOVEXError(ex, "GetNextCode", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function

    Public Function GetNextIndex(ByVal pGroupId As Int64, Optional ByVal blnForUS As Boolean = False) As Int64
        Dim dt As DataTable
        Try
            ' The blnForUS flag does not change this query, so the result depends only on
            ' pGroupId. MAX skips NULL IndexIds.
            dt = OpenDataTable("select max(IndexId)+ 1 as NewValue from BalanceSheetSubGroupMst Where GroupID = " & pGroupId, TableName, True)

            If Not dt Is Nothing AndAlso dt.Rows.Count <> 0 Then
                GetNextIndex = IIf(IsDBNull(dt.Rows(0)(0)), 1, dt.Rows(0)(0))
            Else
                GetNextIndex = 1
            End If
        Catch ex As Exception
            GetNextIndex = 0
            Throw LANVOVEXError(ex, "GetNextIndex", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function

# Region "Update"
    Public Function RemoveAllIndex(ByVal pSubGroupCode As Int32) As Boolean
        Try
            ' There is no GroupID condition, so IndexId is cleared on every row with this
            ' SubGroupCode, in whichever groups it appears.
            Dim sSql As String = "Update BalanceSheetSubGroupMst Set IndexId = Null where SubGroupCode = " & pSubGroupCode
            ExecuteQuery(sSql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveAllIndex", gModuleName, True)
        End Try
    End Function
#End Region

End Class
