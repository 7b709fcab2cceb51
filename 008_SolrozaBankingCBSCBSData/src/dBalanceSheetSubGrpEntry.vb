''' <summary>
''' Provides the data access for BalanceSheetSubGrpEntry, the sub-groups that sit under a head
''' through GroupID, which matches BalanceSheetHeadEntry.Code. SubGroupCode and IndexId are numbered
''' within each GroupID as the current maximum plus one, and Auto is taken from GetNextAutoNo.
''' InsertUpdateRecord stamps these three values on added rows before UpdateDataTable saves the
''' table. The list queries join to the heads, so results are ordered first by the head's IndexID
''' and then by the sub-group's own IndexID, and they can be narrowed by group range or balance
''' sheet type range.
''' </summary>
Public Class dBalanceSheetSubGrpEntry
    Inherits DataCommon
    Private Const TableName As String = "BalanceSheetSubGrpEntry"

    Private Const gModuleName As String = _
        "Solroza.Banking.CBS.CBSData." & "dBalanceSheetSubGrpEntry"

    ''' <summary>
    ''' A sub-group is identified by the pair GroupID and SubGroupCode, because SubGroupCode
    ''' restarts within each group.
    ''' </summary>
    Public Function GetRecord(ByVal pGroupId As Long, ByVal pSubGroupCode As Long, Optional ByVal sQuery As String = "") As DataTable
        Try
            sQuery = dbHelper.GetSelectQuery(TableName) & " where GroupID = " & pGroupId & " and SubGroupCode = " & pSubGroupCode
            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' A non-blank sQuery is run unchanged and pAutoId is then unused; otherwise the single row
    ''' with that Auto is selected.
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
            ' The group is read from the first row, using the Original version when that row is
            ' deleted, since a deleted row's current values cannot be read. An empty table fails
            ' on Rows(0) and is rethrown.
            Dim groupId As Object = If(dt.Rows(0).RowState = DataRowState.Deleted, dt.Rows(0)("GroupId", DataRowVersion.Original), dt.Rows(0)("GroupId"))
            Dim nextCode As Long = GetNextCode(groupId)
            Dim nextIndex As Long = GetNextIndex(groupId)

            ' Every added row continues the first row's group sequence. With a group maximum
            ' SubGroupCode of 5, a maximum IndexId of 5 and a next Auto of 40, three new rows get
            ' codes 6, 7 and 8, indexes 6, 7 and 8, and Autos 40, 41 and 42.
            For Each row As DataRow In dt.Rows
                If row.RowState = DataRowState.Added Then
                    row("Auto") = nextAutoNo
                    row("SubGroupCode") = nextCode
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
    ''' A zero pGroupId returns the sub-groups of all heads. The result keeps each head's sub-groups
    ''' together in head order.
    ''' </summary>
    Public Function GetList(ByVal pGroupId As Long) As DataTable
        Dim query As String
        Dim hlCode As String = ""
        Try
            ' The join in the WHERE clause is an inner join, so a sub-group whose GroupID matches
            ' no head Code is left out.
            query = "select SGM.* from BalanceSheetSubGrpEntry SGM, BalanceSheetHeadEntry GM where SGM.GroupID = GM.Code "
            If (pGroupId <> 0) Then query = query & " and SGM.GroupID = " & pGroupId & " "
            query = query & " order by GM.IndexID, SGM.IndexID"
            Return OpenDataTable(query, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Each range is applied only when both of its bounds are set, that is, non-zero group ids or
    ''' positive balance sheet types. Both ranges use inclusive BETWEEN.
    ''' </summary>
    Public Function GetListFromTo(ByVal sPGroupId As Long, ByVal ePGroupId As Long, Optional ByVal bytBalancesheetTypeFrom As Byte = 0, Optional ByVal bytBalancesheetTypeTo As Byte = 0) As DataTable
        Dim query As String
        Dim hlCode As String = ""
        Try
            query = " select SGM.* from BalanceSheetSubGrpEntry SGM, BalanceSheetHeadEntry GM where  SGM.GroupID = GM.Code "
            If Not (sPGroupId = 0) And Not (ePGroupId = 0) Then
                query = query & " and SGM.GroupID Between " & sPGroupId & " And " & ePGroupId
            End If
            ' This filter is on the joined head's balancesheettype, so sub-groups are selected by
            ' the type of their parent head.
            If bytBalancesheetTypeFrom > 0 And bytBalancesheetTypeTo > 0 Then
                query = query & " and gm.balancesheettype between " & bytBalancesheetTypeFrom & " and " & bytBalancesheetTypeTo
            End If

            query = query & " order by GM.IndexID, SGM.IndexID"
            Return OpenDataTable(query, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' This returns MAX(SubGroupCode)+1 within the group, or 1 when the group has no rows yet.
    ''' </summary>
    Public Function GetNextCode(ByVal pGroupId As Long) As Long
        Dim dt As DataTable

        Try
            dt = OpenDataTable("select max(SubGroupCode)+ 1 as NewValue from BalanceSheetSubGrpEntry Where GroupID = " & pGroupId, TableName, True)

            If Not dt Is Nothing AndAlso dt.Rows.Count <> 0 Then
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
    ''' This follows the same rule on IndexId within the group. NULL indexes left by RemoveAllIndex
    ''' are ignored by MAX.
    ''' </summary>
    Public Function GetNextIndex(ByVal pGroupId As Long, Optional ByVal blnForUS As Boolean = False) As Long
        Dim dt As DataTable

        Try
            dt = OpenDataTable("select max(IndexId)+ 1 as NewValue from BalanceSheetSubGrpEntry Where GroupID = " & pGroupId, TableName, True)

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
    ''' The match is on SubGroupCode alone, so every row carrying this code has its IndexId cleared,
    ''' whatever its GroupID.
    ''' </summary>
    Public Function RemoveAllIndex(ByVal pSubGroupCode As Integer) As Boolean
        Try
            Dim strQuery As String = "Update BalanceSheetSubGrpEntry Set IndexId = Null where SubGroupCode = " & pSubGroupCode
            ExecuteQuery(strQuery, True, 180)
            RemoveAllIndex = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveAllIndex", gModuleName, True)
        End Try
    End Function
End Class
