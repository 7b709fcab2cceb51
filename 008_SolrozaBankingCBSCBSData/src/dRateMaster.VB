Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

Public Class dRateMaster
    Inherits DataCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRateMaster"

#Region "Members"

    Private Const TableName As String = "RateMaster"


#End Region

    Public Function GetRecord(ByRef AccountID As Double, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try

            Dim sqlStr As String
            If IsNothing(sQuery) Then
                sqlStr = "Select " & dbHelper.GetFieldNames(TableName) & " from RateMaster where Acno = " & AccountID
            Else
                sqlStr = sQuery
            End If
            GetRecord = OpenDataTable(sqlStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function
End Class
