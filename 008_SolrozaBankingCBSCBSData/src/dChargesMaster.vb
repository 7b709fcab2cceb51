' Reads and maintains ChargesMaster rows: single lookups by charge number, full lists, lists of
' rows whose status is null or 0 (optionally narrowed to one group), and the next charge number.
' Queries run through the inherited OpenDataTable and saves go through UpdateDataTable. Errors are
' rethrown via LANVOVEXError with the method name.
Option Explicit On

Imports Solroza.Banking
Imports System
Imports Solroza.Banking.CBS.CBSData.DataCommon
Imports Solroza.Banking.CBS.CBSData.DBConnection
Imports Solroza.Banking.CBS.Enums
Imports System.Data
Imports System.Data.OracleClient
Public Class dChargesMaster
    Inherits DataCommon

    Private Const TableName As String = "ChargesMaster"
    Private Const gModuleName = "Solroza.Banking.CBS.CBSData.dChargesMaster"

    Public Function GetRecord(ByVal pChargesNo As EnumCharges.ChargesEnum, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' As in the other GetRecord methods, a blank sQuery is replaced by a ChargesNo lookup
            ' and handed back through the ByRef parameter. pChargesNo is concatenated as its
            ' numeric enum value.
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery("chargesmaster") & " where ChargesNo = " & pChargesNo
            End If
            GetRecord = OpenDataTable(sQuery, TableName, True)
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

    Public Function GetList(Optional ByVal pDisplayChargesNo As Boolean = False) As DataTable
        Try
            Dim sQuery As String
            ' With the flag set on SQL Server, the charge number is cast to text, trimmed of
            ' padding and appended in brackets. For example, Description "Ledger Fee" with
            ' ChargesNo 12 reads "Ledger Fee(12)". Any other database, or a false flag, gets the
            ' plain column set; both lists are ordered by ChargesNo.
            If pDisplayChargesNo And DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                sQuery = "select ChargesNo, Description + '(' + ltrim(rtrim(cast(ChargesNo as Char))) + ')' as Description " & _
                         " from ChargesMaster order by chargesNo"
            Else
                sQuery = dbHelper.GetSelectQuery(TableName) & " Order by ChargesNo"
            End If
            GetList = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function AutoNo() As Integer
        Try

            Dim dt As New DataTable, sQuery As String
            ' max(ChargesNo)+1 is null on an empty table, and the IsDBNull check turns that into
            ' 1. Otherwise a current maximum of 14 yields 15, passed through Val and CInt.
            sQuery = "Select max(ChargesNo)+1 from ChargesMaster "
            dt = OpenDataTable(sQuery, TableName, True)
            If IsDBNull(dt.Rows(0).Item(0)) Then
                AutoNo = 1
            Else
                AutoNo = CInt(Val(dt.Rows(0).Item(0)))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        End Try
    End Function
    Public Function GetUnAuthorisedList() As DataTable
        Try
            Dim sQuery As String
            sQuery = dbHelper.GetSelectQuery(TableName) & " where (status is null or status= 0)"
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        End Try
    End Function

    Public Function GetListForGroup(ByVal pGroupId As Short) As DataTable
        Try
            Dim sQuery As String
            ' Applies the same null-or-zero status filter as GetUnAuthorisedList, narrowed to one
            ' GroupCode.
            sQuery = dbHelper.GetSelectQuery(TableName) & _
                     " where (status is null or status = 0) " & _
                     "    and GroupCode = " & pGroupId
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForGroup", gModuleName, True)
        End Try
    End Function
End Class
