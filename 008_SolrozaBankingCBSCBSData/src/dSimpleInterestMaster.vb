' Reads and saves rows of the SimpleInterestMaster table through the DataCommon base class.
' GetRecord builds a select on the code key, unless the caller passes its own query, and
' InsertUpdateRecord passes an edited table back to be saved.
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Public Class dSimpleInterestMaster
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSimpleInterestMaster"
    Protected Const TableName As String = "SimpleInterestMaster"

    Public Function GetRecord(ByRef PrimKey As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            ' If sQuery is given, it is used exactly as passed and PrimKey is ignored, but the
            ' result is still loaded under the SimpleInterestMaster table name.
            If IsNothing(sQuery) Then
                sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " " & _
                        "from SimpleInterestMaster " & _
                        "where code = " & PrimKey
            Else
                sSQL = sQuery
            End If

            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class
