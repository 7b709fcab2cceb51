' Reads DelChnlAccessLog rows by their Auto key and saves new or changed rows, giving each newly
' added row a key before saving.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS

Public Class dDelChnlAccessLog
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDelChnlAccessLog"
    Protected Const TableName As String = "DelChnlAccessLog"

    ''' <summary>
    ''' A non-blank sQuery replaces the generated select, so pAuto is then ignored. Otherwise "
    ''' where Auto = " followed by pAuto's value is appended.
    ''' </summary>
    Public Function GetRecord(ByRef pAuto As Double, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim qry As String
            If sQuery.Trim = "" Then
                qry = dbHelper.GetSelectQuery(TableName) & " where Auto = " & pAuto
            Else
                qry = sQuery
            End If

            Return OpenDataTable(qry, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)

        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Added rows get consecutive keys starting from GetNextAutoNo. If it returns 41, two
            ' new rows get 41 and 42, while modified or deleted rows keep their existing auto
            ' value.
            Dim Nextid As Integer = GetNextAutoNo(TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = Nextid
                    Nextid = Nextid + 1
                End If
            Next

            InsertUpdateRecord = UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
