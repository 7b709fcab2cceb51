' Holds two data classes for card log transactions: one for header rows in CardLogTrnHeaderFile
' and one for detail rows in CardLogTrnDetailFile, both keyed by AutoNo. Detail rows point to
' their header through HeaderAutoNo, which GetList uses to fetch one header's details in AutoNo
' order. The header class assigns AutoNo to new rows before saving, while the detail class saves
' rows with whatever AutoNo they already carry.
Imports Solroza.Banking.CBS.Functions

Public Class dCardLogTrnDetailFile
    Inherits DataCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCardLogTrnDetailFile"
    Private Const TableName As String = "CardLogTrnDetailFile"

    Public Function GetRecord(ByVal pAutoNo As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim strSQL As String = dbHelper.GetSelectQuery(TableName) & " WHERE AutoNo = " & pAutoNo
            dt = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Rows are saved with the AutoNo and HeaderAutoNo values they already hold; no key is assigned
    ''' here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal dt As DataTable) As Boolean
        Dim lFlag As Boolean = False
        Try
            lFlag = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return lFlag
    End Function

    Public Function GetList(ByVal pHeaderAutoNo As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            ' Ordering by AutoNo returns one header's detail lines in the order their keys were
            ' given.
            Dim strSQL As String = dbHelper.GetSelectQuery(TableName) & " WHERE HeaderAutoNo = " & pHeaderAutoNo & " ORDER BY AutoNo"
            dt = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
        Return dt
    End Function
End Class
Public Class dCardLogTrnHeaderFile
    Inherits DataCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCardLogTrnHeaderFile"
    Private Const TableName As String = "CardLogTrnHeaderFile"

    Public Function GetRecord(ByVal pAutoNo As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim strSQL As String = dbHelper.GetSelectQuery(TableName) & " WHERE AutoNo = " & pAutoNo
            dt = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return dt
    End Function

    Public Function InsertUpdateRecord(ByVal dt As DataTable) As Boolean
        Dim lFlag As Boolean = False
        Try
            Dim AutoNo As Integer
            Dim row As DataRow
            For Each row In dt.Rows
                If row.RowState = DataRowState.Added Then
                    ' GetNextAutoNo is called only for the first Added row, and later added rows
                    ' count up from it. If it returns 10, three new rows get 10, 11 and 12; a
                    ' table with no added rows triggers no call at all.
                    If AutoNo = 0 Then
                        AutoNo = GetNextAutoNo(TableName, "AutoNo")
                    Else
                        AutoNo = AutoNo + 1
                    End If
                    row("AutoNo") = AutoNo
                End If
            Next
            lFlag = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return lFlag
    End Function
End Class
