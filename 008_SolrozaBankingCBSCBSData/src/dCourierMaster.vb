' Reads, lists and saves CourierMaster rows keyed by Code, hiding rows with Status 9. When saving,
' Code values are assigned to new rows before UpdateDataTable writes the table.
Option Strict Off
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Public Class dCourierMaster
    Inherits DataCommon

    Private Const TableName As String = "CourierMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCourierMaster"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function GetRecord(ByVal pCode As Long) As DataTable
        Dim dtTemp As DataTable = Nothing
        Dim sQuery As String
        Try
            ' String.Format fills {0} with the table name and {1} with pCode. A null Status counts
            ' as 0, so only rows not marked 9 are returned.
            Dim sSelect As String = "SELECT " & GetFieldNames(TableName) & " FROM {0} WHERE Code={1} AND " & GetIsNullForSQL() & "(Status,0) <> 9 "
            sQuery = String.Format(sSelect, TableName, pCode)
            dtTemp = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return dtTemp
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim blnRet As Boolean = False
        Dim lngCode As Long
        Try
            Dim row As DataRow
            For Each row In dt.Rows
                ' Only added rows get a Code, numbered consecutively from one GetNextAutoNo call:
                ' if it returns 7, three new rows receive 7, 8 and 9, and modified rows keep their
                ' Code. lngCode starts at 0 to show that no number has been fetched yet.
                If row.RowState = DataRowState.Added Then
                    If lngCode = 0 Then lngCode = GetNextAutoNo(TableName, "Code")
                    row("Code") = lngCode
                    lngCode = lngCode + 1
                End If
            Next
            blnRet = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return blnRet
    End Function

    Public Function GetList() As DataTable
        Dim dtTemp As DataTable = Nothing
        Dim sQuery As String
        Try
            Dim sSelect As String
            sSelect = "SELECT Code,CompanyName,WebAddress FROM {0} WHERE " & GetIsNullForSQL() & "(Status,0) <> 9 ORDER BY Code"
            sQuery = String.Format(sSelect, TableName)
            dtTemp = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
        Return dtTemp
    End Function

End Class
