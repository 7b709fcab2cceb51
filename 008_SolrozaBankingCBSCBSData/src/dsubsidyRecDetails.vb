' Reads and saves SubsidyRecDetails rows, skipping status 9 and counting a null status as 0. A
' single record is keyed by account, branch code and serial number. The list returns only
' authorised rows, and saving passes the table to UpdateDataTable unchanged. Errors are rethrown
' through basGen.LANVOVEXError.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dsubsidyRecDetails
    Inherits DataCommon
    Private Const TableName As String = "subsidyRecDetails"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dsubsidyRecDetails"
    Public Function GetRecord(ByVal pAcno As Double, ByVal pBranchCode As Integer, ByVal pSrNo As Integer) As DataTable
        'This will return only one record'
        Dim dtFrmRecord As DataTable = Nothing
        Try
            Dim myQuery As String
            ' All three keys must match, and a status-9 row is not returned even when the keys
            ' match.
            myQuery = "SELECT * FROM subsidyRecDetails WHERE AcNo = " & pAcno & " AND " & GetIsNullForSQL() & "(Status,0) <> 9 and BranchCode= " & pBranchCode & " and  SrNo=" & pSrNo
            dtFrmRecord = OpenDataTable(myQuery, TableName)
            GetRecord = dtFrmRecord
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function GetList() As DataTable
        'Returns all the records'
        Try
            Dim myQuery As String
            ' A null Authorised is read as 0, so such rows are left out.
            myQuery = "select * from subsidyRecDetails where " & GetIsNullForSQL() & "(status,0) <> 9 and " & _
                    GetIsNullForSQL() & "(Authorised,0) = 1"
            GetList = OpenDataTable(myQuery, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
End Class
