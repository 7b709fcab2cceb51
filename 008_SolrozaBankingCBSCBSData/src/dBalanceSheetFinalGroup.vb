' Provides the data access for the BalanceSheetFinalGroup table, whose rows sit under a sub-group
' (SubGroupCode) and a group (GroupId) and are numbered by FinalGroupCode and ordered by IndexId.
' Reads build SQL text from the numeric arguments and return a DataTable through the inherited
' OpenDataTable. Before saving, InsertUpdateRecord stamps new rows with the next Auto,
' FinalGroupCode and IndexId. GetNextCode and GetNextIndex derive these as the current maximum
' plus one within the sub-group. RemoveAllIndex and RemoveRecord run direct UPDATE and DELETE
' statements, and every method rethrows failures wrapped by LANVOVEXError.
Imports System.Data.OracleClient

Public Class dBalanceSheetFinalGroup
    Inherits DataCommon
    Private Const TableName As String = "BalanceSheetFinalGroup"

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData." & "dBalanceSheetFinalGroup"

    ''' <summary>
    ''' The arguments are matched by position, not by name: the first filters SubGroupCode, the
    ''' second FinalGroupCode and the third GroupId, so callers must pass them in that order.
    ''' </summary>
    Public Function GetRecord(ByVal pGroupId As Long, ByVal pSubGroupCode As Long, ByVal pMainGroupID As Long, Optional ByVal sQuery As String = "") As DataTable
        Try
            sQuery = dbHelper.GetSelectQuery(TableName) & " c where c.SubGroupCode = " & pGroupId & " and c.FinalGroupCode = " & pSubGroupCode & " And c.GroupId = " & pMainGroupID
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' A non-blank sQuery is run exactly as given and pAutoId is then ignored; otherwise the single
    ''' row whose Auto equals pAutoId is selected.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAutoId As Long, Optional ByVal sQuery As String = "") As DataTable
        Try
            If sQuery.Trim <> "" Then Return OpenDataTable(sQuery, TableName, True)

            sQuery = dbHelper.GetSelectQuery(TableName) & " where Auto = " & pAutoId
            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim nextAutoNo As Long = GetNextAutoNo(TableName)
            ' A deleted row only exposes its Original version, so reading the current SubGroupCode
            ' of a deleted first row would throw; an empty table fails on Rows(0) and is rethrown
            ' by the Catch.
            Dim subGroupCode As Object = If(dt.Rows(0).RowState = DataRowState.Deleted, dt.Rows(0)("SubGroupCode", DataRowVersion.Original), dt.Rows(0)("SubGroupCode"))
            ' Both sequences are taken from the first row's sub-group, so every added row
            ' continues that sub-group's numbering; the table is expected to hold rows of one
            ' sub-group.
            Dim nextCode As Long = GetNextCode(subGroupCode)
            Dim nextIndex As Long = GetNextIndex(subGroupCode)

            ' Only Added rows get keys, and the counters rise once per added row. If the maximum
            ' FinalGroupCode is 7 and the maximum IndexId is 3, two new rows get codes 8 and 9 and
            ' indexes 4 and 5. Modified and deleted rows pass through unchanged.
            For Each row As DataRow In dt.Rows
                If row.RowState = DataRowState.Added Then
                    row("Auto") = nextAutoNo
                    row("FinalGroupCode") = nextCode
                    row("IndexId") = nextIndex
                    nextCode += 1
                    nextIndex += 1
                    nextAutoNo += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' A zero for either argument drops that filter, so GetList(0, 0) returns the whole table
    ''' ordered by IndexID.
    ''' </summary>
    Public Function GetList(ByVal pGroupId As Long, ByVal pMainGroup As Long) As DataTable
        Dim query As String
        Dim hlCode As String = ""
        Try
            ' The constant 1=1 condition lets each optional filter be appended with a leading
            ' "and".
            query = "select SGM.* from BalanceSheetFinalGroup SGM where 1=1 "
            If (pGroupId <> 0) Then query = query & " and SGM.SubGroupCode = " & pGroupId & " "
            If (pMainGroup <> 0) Then query = query & " and SGM.Groupid = " & pMainGroup & " "
            query = query & " order by SGM.IndexID"
            Return OpenDataTable(query, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Codes are numbered within one SubGroupCode, so different sub-groups can reuse the same
    ''' FinalGroupCode.
    ''' </summary>
    Public Function GetNextCode(ByVal pGroupId As Long) As Long
        Dim dt As DataTable

        Try
            dt = OpenDataTable("select max(FinalGroupCode)+ 1 as NewValue from BalanceSheetFinalGroup Where SubGroupCode = " & pGroupId, TableName, True)

            If Not dt Is Nothing AndAlso dt.Rows.Count <> 0 Then
                ' MAX over no rows yields NULL, so a sub-group with no rows starts at 1. A maximum
                ' of 7 gives 8.
                Return CType(IIf(IsDBNull(dt.Rows(0)(0)), 1, dt.Rows(0)(0)), Long)
            Else
                Return 1
            End If

        Catch ex As Exception
            GetNextCode = 0
            Throw (LANVOVEXError(ex, "GetNextCode", gModuleName, True))
        Finally
            dt = Nothing

        End Try
    End Function
    ''' <summary>
    ''' This uses the same max-plus-one rule as GetNextCode, but on IndexId within the sub-group.
    ''' Rows whose IndexId is NULL are ignored by MAX.
    ''' </summary>
    Public Function GetNextIndex(ByVal pGroupId As Long, Optional ByVal blnForUS As Boolean = False) As Long
        Dim dt As DataTable

        Try
            dt = OpenDataTable("select max(IndexId)+ 1 as NewValue from BalanceSheetFinalGroup Where SubGroupCode = " & pGroupId, TableName, True)

            If Not dt Is Nothing AndAlso dt.Rows.Count <> 0 Then
                Return CType(IIf(IsDBNull(dt.Rows(0)(0)), 1, dt.Rows(0)(0)), Long)
            Else
                Return 1
            End If

        Catch ex As Exception
            GetNextIndex = 0
            Throw (LANVOVEXError(ex, "GetNextIndex", gModuleName, True))
        Finally
            dt = Nothing

        End Try
    End Function
    ''' <summary>
    ''' This clears IndexId on every row of the sub-group. Afterwards MAX(IndexId) is NULL, so
    ''' GetNextIndex returns 1 and numbering restarts.
    ''' </summary>
    Public Function RemoveAllIndex(ByVal pSubGroupCode As Integer) As Boolean
        Try
            Dim strQuery As String = "Update BalanceSheetFinalGroup Set IndexId = Null where SubGroupCode = " & pSubGroupCode
            ExecuteQuery(strQuery, True, 180)
            RemoveAllIndex = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveAllIndex", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' FinalGroupCode is only unique within a sub-group, so both codes are needed to delete exactly
    ''' one final group.
    ''' </summary>
    Public Function RemoveRecord(ByVal pFinalGroupCode As Integer, ByVal pSubGroupCode As Integer) As Boolean
        Try
            Dim strQuery As String = "Delete From BalanceSheetFinalGroup where FinalGroupCode = " & pFinalGroupCode & " And SubGroupCode =" & pSubGroupCode
            ExecuteQuery(strQuery, True, 180)
            RemoveRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveRecord", gModuleName, True)
        End Try
    End Function

End Class
