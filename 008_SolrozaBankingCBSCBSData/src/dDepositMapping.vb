' Reads, saves and deletes depositsubmap rows grouped by grpcode through DataCommon helpers.
' GetRecord returns a group's rows or runs a caller-given query, and GetList returns every row
' ordered by grpcode. DeleteRecord removes a whole group at once, and InsertUpdateRecord passes
' edited rows to UpdateDataTable unchanged.
Imports Solroza.Banking.CBS.Enums
Public Class ddepositmapping
    Inherits DataCommon

    Private Const TableName = "depositsubmap"
    Private Const gModuleName = "Solroza.Banking.CBS.CBSData.ddepositmapping.vb"

    Public Function GetRecord(ByVal code As Integer, Optional ByRef sQuery As String = Nothing) As DataTable
        Try
            Dim sSelect As String
            ' Only Nothing, the default, builds the grpcode query. Any other string, including an
            ' empty one, is run as given.
            If IsNothing(sQuery) Then
                sSelect = "Select " & dbHelper.GetFieldNames(TableName) & " from depositsubmap" & _
                          " where grpcode = " & code
            Else
                sSelect = sQuery
            End If
            GetRecord = Me.OpenDataTable(sSelect, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try

            ' No numbers are assigned here, so grpcode and any other keys must be set by the
            ' caller.
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    Public Function DeleteRecord(ByVal code As Integer) As DataTable
        Dim dt As New DataTable
        Try
            Dim strquery As String
            ' Every row of the group is removed, not a single mapping. The statement runs through
            ' OpenDataTable, and whatever table that returns is passed back.
            strquery = "delete from depositsubmap where grpcode=" & code
            dt = Me.OpenDataTable(strquery, TableName, True)
            DeleteRecord = dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function


    Public Function GetList() As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim sSelect As String
            ' All columns and all groups are returned, sorted by grpcode.
            sSelect = "select * from depositsubmap order by grpcode"
            GetList = Me.OpenDataTable(sSelect, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

End Class
