' Loads the DelChnlParameters table, with no filter unless a query is supplied, and saves changes
' back. When running on Oracle, it fills the Auto key from a database sequence before saving.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS

Public Class dDelChnlParameters
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDelChnlParameters"
    Protected Const TableName As String = "DelChnlParameters"

    ''' <summary>
    ''' There is no key argument, so without sQuery this returns every row of the table.
    ''' </summary>
    Public Function GetRecord(Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim qry As String
            If sQuery.Trim = "" Then
                qry = dbHelper.GetSelectQuery(TableName)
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
            ' On Oracle, each row in dt, including rows already saved, takes a fresh value from
            ' seq_DelChnlParameters. On other database types, Auto is left untouched.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                For Each dr As DataRow In dt.Rows
                    dr("Auto") = GetNextSequenceValue("seq_DelChnlParameters")
                Next
            End If
            InsertUpdateRecord = UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)

        End Try
    End Function
End Class
