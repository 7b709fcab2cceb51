' Reads and saves OperationMode rows and lists the codes of modes flagged as joint or minor.
' GetRecord builds a lookup by code unless a query object is supplied, InsertUpdateRecord hands
' the table straight to UpdateDataTable, and each method rethrows failures through LANVOVEXError
' with its own name.
Option Strict Off
Option Explicit On

Public Class dOperationMode
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOperationMode"

    Protected Const TableName As String = "OperationMode"

    Public Function GetRecord(ByRef Code As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try

            Dim lQuery As String
            ' Any sQuery that is not Nothing, even an empty string, becomes the whole query and
            ' Code is ignored; Option Strict Off lets the object be assigned to a string.
            If IsNothing(sQuery) = True Then
                lQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from OperationMode where code = " & Code
            Else
                lQuery = sQuery
            End If

            Return OpenDataTable(lQuery, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try

            Return UpdateDataTable(rs)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function GetJointList() As DataTable
        Try
            Dim pTable As DataTable

            Dim lQuery As String
            ' Only the Code column is returned, for modes whose joint flag is exactly 1; null or 0
            ' is excluded.
            lQuery = "SELECT Code FROM OperationMode where joint = 1"
            pTable = OpenDataTable(lQuery, TableName)
            Return pTable

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetJointList", gModuleName)
        End Try
    End Function
    Public Function GetMinorList() As DataTable
        Try
            Dim pTable As DataTable

            Dim lQuery As String
            ' Same shape as GetJointList, filtering on the minor flag.
            lQuery = "SELECT Code FROM OperationMode where minor = 1"
            pTable = OpenDataTable(lQuery, TableName)
            Return pTable

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMinorList", gModuleName)
        End Try
    End Function


End Class
