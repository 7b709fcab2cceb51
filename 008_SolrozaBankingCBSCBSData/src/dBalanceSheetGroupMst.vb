' Reads and writes rows of the BalanceSheetGroupMst table through the query and update helpers
' inherited from DataCommon. Callers fetch one group by Code, or a list ordered by IndexId that
' can be filtered by balance sheet type. InsertUpdateRecord numbers newly added rows itself. It
' calls GetNextCode and GetNextIndex before passing the whole table to UpdateDataTable, so the
' numbers come from the rows already stored. Each method wraps a failure with LANVOVEXError and
' rethrows it, so callers get an exception rather than a False or zero result.
Imports System.Data.OracleClient
Imports iCBS.DataAccess
Imports Solroza.Banking.CBS.ComponentFactory
Imports Solroza.Banking.CBS.Common
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>This class is a data class and contains stuff specific for
''' the backend.
''' </summary>
Public Class dBalanceSheetGroupMst
    Inherits DataCommon
    ''-- name declarations --''
    Private Const TableName As String = "BalanceSheetGroupMst"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBalanceSheetGroupMst"

    ''' <summary>
    '''    SELECT * FROM BalanceSheetGroupMst WHERE Code=pCode
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Int64, Optional ByVal sQuery As String = "") As DataTable
        '' builds the sql string builds up the where 
        '' clausule and calls the method in the parent 
        '' class to execute the sql 
        Try

            ' Whatever the caller passes in sQuery is overwritten here, so only pCode selects the
            ' row.
            sQuery = dbHelper.GetSelectQuery(TableName) & " where Code = " & pCode
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim nextCode As Int64 = GetNextCode()
            ' The type is read from the first row only, using the Original version when that row
            ' is deleted, because a deleted row's current values cannot be read. An empty table
            ' fails here and is rethrown as an error.
            Dim nextIndex As Int64 = GetNextIndex(If(dt.Rows(0).RowState = DataRowState.Deleted, dt.Rows(0)("BalanceSheetType", DataRowVersion.Original), dt.Rows(0)("BalanceSheetType")))
            ' Only Added rows get numbers, and they are consecutive. For example, with a highest
            ' Code of 7 and a highest IndexId of 4 for the first row's type, two added rows get
            ' Codes 8 and 9 and IndexIds 5 and 6. Every added row takes its index from the first
            ' row's type.
            For Each row As DataRow In dt.Rows
                If row.RowState = DataRowState.Added Then
                    row("Code") = nextCode
                    row("IndexId") = nextIndex
                    nextCode += 1
                    nextIndex += 1
                End If
            Next

            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    Public Function GetList(ByVal enBSType As Enums.EnumClass.BalanceSheetEnum) As DataTable
        Try

            Dim strSQL As String = dbHelper.GetSelectQuery("BalanceSheetGroupMst ")

            If Not IsNothing(enBSType) Then
                ' An enum compared with Nothing is compared with its zero value, so the type
                ' filter is added only for a nonzero enBSType, and zero lists every type.
                If enBSType <> Nothing Then
                    strSQL = strSQL & " where BalanceSheetType = " & CInt(enBSType)
                End If
            End If


            strSQL = strSQL & " order by IndexID"
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetNextCode() As Int64
        Dim dt As DataTable
        Try
            ' MAX over an empty table returns one row holding NULL, which is mapped to 1. The
            ' first group therefore gets Code 1.
            dt = OpenDataTable("select max(Code)+ 1 as NewValue from BalanceSheetGroupMst", TableName, True)

            If Not dt Is Nothing AndAlso dt.Rows.Count <> 0 Then
                GetNextCode = IIf(IsDBNull(dt.Rows(0)(0)), 1, dt.Rows(0)(0))
            Else
                GetNextCode = 1
            End If
        Catch ex As Exception
            ' This zero never reaches a caller, because the exception is rethrown immediately.
            GetNextCode = 0
            Throw LANVOVEXError(ex, "GetNextCode", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function

    Public Function GetNextIndex(ByVal pBalanceSheetType As Int64) As Int64
        Dim dt As DataTable
        Try
            ' Index numbering is separate for each BalanceSheetType. MAX skips NULL IndexIds, so
            ' rows cleared by RemoveAllIndex do not count.
            dt = OpenDataTable("select max(IndexId)+ 1 as NewValue from BalanceSheetGroupMst Where BalanceSheetType = " & pBalanceSheetType, TableName, True)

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
    Public Function DeleteGroup(ByVal pGroupCode As Int32) As Boolean
        Try
            ' Returns True once the statement has run. A failure throws instead, so False is never
            ' returned.
            Dim sSql As String = "delete from BalanceSheetGroupMst where Code = " & pGroupCode
            ExecuteQuery(sSql, True, 180)
            Return True
        Catch ex As Exception
            DeleteGroup = False
            Throw LANVOVEXError(ex, "DeleteGroup", gModuleName, True)
        End Try
    End Function

    Public Function RemoveAllIndex(ByVal pGroupCode As Int32) As Boolean
        Try
            ' Clears IndexId only on the group whose Code matches. After that, GetNextIndex for
            ' its type no longer counts this group.
            Dim sSql As String = "Update BalanceSheetGroupMst Set IndexId = Null where Code = " & pGroupCode
            ExecuteQuery(sSql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveAllIndex", gModuleName, True)
        End Try
    End Function
#End Region

End Class
