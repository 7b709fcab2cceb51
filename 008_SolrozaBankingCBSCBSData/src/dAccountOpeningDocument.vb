' Data access for documents attached to account opening records, which are linked to their parent
' by RefAuto. It reads one document by Auto or all documents for a parent. It also saves a
' DataTable, giving added rows new Auto numbers, and deletes a single document.
Imports System.Data
Imports System.Data.OleDb
Imports Solroza.Banking.CBS
Public Class dAccountOpeningDocument
    Inherits DataCommon
    Const TableName As String = "AccountOpeningDocument"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAccountOpeningDocument"
    Public Function GetRecordByAuto(ByVal pAutoNo As Integer) As DataTable
        Try
            Dim pSelectQuery As String = dbHelper.GetSelectQuery(TableName) + " where Auto= " + CStr(pAutoNo)
            GetRecordByAuto = OpenDataTable(pSelectQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim pNextAuto As Integer
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' The next Auto number is fetched only on the first added row, and each
                    ' further added row takes the following number.
                    If pNextAuto = 0 Then pNextAuto = GetNextAutoNo(TableName)
                    dr("Auto") = pNextAuto
                    pNextAuto += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Function GetListByRefAuto(ByVal pRefAuto As Integer) As DataTable
        Try
            Dim pQuery As String = dbHelper.GetSelectQuery(TableName) + " where RefAuto=" + CStr(pRefAuto)
            GetListByRefAuto = OpenDataTable(pQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByRefAuto", gModuleName, True)
        End Try
    End Function
    Function RemoveDocument(ByVal pAutoNo As Integer) As Boolean
        Try
            Dim pDeleteQuery As String
            Dim pEffectedRows As Short
            ' The delete runs with a timeout argument of 180.
            pDeleteQuery = "Delete From AccountOpeningDocument where Auto=" & pAutoNo
            ' The count of deleted rows is narrowed to Short before it is tested.
            pEffectedRows = CShort(ExecuteQuery(pDeleteQuery, True, 180))
            ' True only when at least one row was deleted; otherwise the function ends without a
            ' Return and yields its default of False.
            If pEffectedRows > 0 Then
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveDocument", gModuleName, True)
        End Try
    End Function

End Class
