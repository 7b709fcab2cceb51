' Loads and saves rows of the ChargesSubPatternSTaxMst table through the inherited DataCommon
' helpers. A caller reads rows with GetRecord, edits the returned DataTable, then passes it to
' InsertUpdateRecord. Both methods rethrow any failure wrapped by LANVOVEXError.
#Region "Imports"
Imports System.Data
Imports Solroza.Banking.CBS.CBSData.dbHelper
Imports Solroza.Banking.CBS.CBSData.basGen
#End Region

Public Class dChargesSubPatternSTaxMst
    Inherits DataCommon

#Region "Private Constant"
    Private Const TableName As String = "ChargesSubPatternSTaxMst"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChargesSubPatternSTaxMst"
#End Region


    Public Function GetRecord(ByVal pChgPatNo As String, ByVal pChgSubPatNo As String, Optional ByRef sQuery As String = "") As DataTable
        Dim dt As DataTable
        Try
            If sQuery.Trim = "" Then
                ' Nothing becomes an empty string and single quotes are doubled, so a key such as
                ' A'1 matches literally; the built text also flows back through the ByRef sQuery.
                sQuery = GetSelectQuery(TableName) & " where chargespatno='" & If(pChgPatNo, "").Replace("'", "''") & "' and chargessubpatno='" & If(pChgSubPatNo, "").Replace("'", "''") & "'"
            End If
            dt = OpenDataTable(sQuery, TableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class
