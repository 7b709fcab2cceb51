' Loads and saves rows of the DenominationTransferHistory table through DataCommon helpers.
' GetRecord fetches one row by Auto or runs a caller-supplied query. InsertUpdateRecord gives each
' added row an Auto number before passing the table to UpdateDataTable. Errors are rewrapped by
' LANVOVEXError.
Imports Solroza.Banking.CBS.Enums

Public Class dDenominationTransferHistory
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDenominationTransferHistory"
    Protected Const TableName As String = "DenominationTransferHistory"

    Public Function GetRecord(ByVal pAuto As Short, Optional ByRef sQuery As String = "") As DataTable
        Try
            Dim sSelect As String
            If sQuery.Trim = "" Then
                sSelect = dbHelper.GetSelectQuery(TableName) & " where Auto = " & pAuto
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
            ' The next number is fetched once, so three added rows get, for example, 7, 8 and 9,
            ' while other rows keep theirs.
            Dim HighAuto As Integer = Me.GetNextAutoNo(TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = HighAuto
                    HighAuto += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

End Class
