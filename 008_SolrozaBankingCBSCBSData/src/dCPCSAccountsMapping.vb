' Reads and saves rows of the CPCSAccountsMapping table, each of which pairs a CPCSAcNo with a
' CurrentAcNo. Every read leaves out rows whose Status is 9, and a null Status is treated as 0.
' Each method rethrows any failure through LANVOVEXError, tagged with its own method name. Saving
' goes straight through UpdateDataTable from the inherited DataCommon.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Public Class dCPCSAccountsMapping
    Inherits DataCommon

    Private Const TableName As String = "CPCSAccountsMapping"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCPCSAccountsMapping"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function GetRecord(ByVal pCPCSAcNo As Long) As DataTable
        Dim dtTemp As DataTable = Nothing
        Dim sQuery As String
        Try
            ' pCPCSAcNo is a Long, so only digits are concatenated into the query; an unknown
            ' number returns an empty table rather than an error.
            sQuery = GetSelectQuery(TableName) & " WHERE CPCSAcNo=" & pCPCSAcNo & " AND " & GetIsNullForSQL() & "(Status,0) <> 9"
            dtTemp = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return dtTemp
    End Function

    Public Function GetList() As DataTable
        Dim dtTemp As DataTable = Nothing
        Dim sQuery As String
        Try
            sQuery = GetSelectQuery(TableName) & " WHERE " & GetIsNullForSQL() & "(Status,0) <> 9 ORDER BY CPCSAcNo"
            dtTemp = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
        Return dtTemp
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim blnRet As Boolean = False
        Try
            blnRet = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return blnRet
    End Function

    Public Function GetListWithAcNames() As DataTable
        Dim dtTemp As DataTable = Nothing
        Dim sQuery As String
        Try
            ' Joins Accounts twice, once for each mapped number. A mapping whose CPCSAcNo or
            ' CurrentAcNo has no Accounts row is therefore left out of the result.
            sQuery = "SELECT a.CPCSAcNo,a.CurrentAcNo,b.Name AS CPCSAcName,c.Name AS CurrentAcName FROM CPCSAccountsMapping a,Accounts b,Accounts c WHERE " & _
                        GetIsNullForSQL() & "(a.Status,0) <> 9 AND a.CPCSAcNo=b.AcNo AND a.CurrentAcNo=c.AcNo ORDER BY a.CPCSAcNo"
            dtTemp = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListWithAcNames", gModuleName, True)
        End Try
        Return dtTemp
    End Function

End Class
