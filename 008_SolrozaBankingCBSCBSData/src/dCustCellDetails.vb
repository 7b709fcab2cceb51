' Reads, lists, saves and deletes the cell numbers stored against a customer in CustCellDetails,
' matching rows by customer id and cell number.
#Region " Namespaces to Import "

Imports System.Data.SqlClient
Imports System.Transactions
Imports System.Data.SqlDbType
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared

#End Region

Public Class dCustCellDetails : Inherits DataCommon
#Region " Variables "
    Private Const TableName As String = "CustCellDetails"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustCellDetails"
#End Region

#Region " Get a Record "
    ''' <summary>
    ''' Compares CellNo case-insensitively and doubles single quotes so the value stays inside the
    ''' SQL literal. A caller may pass its own sQuery instead, and because sQuery is ByRef the built
    ''' query is handed back to the caller.
    ''' </summary>
    Public Function GetRecord(ByRef CustId As Integer, ByRef CellNo As String, Optional ByRef sQuery As String = "") As DataTable

        Try
            If sQuery.Trim = "" Then sQuery = dbHelper.GetSelectQuery(TableName) & " where CustId = " & CustId & " and UPPER(CellNo)= UPPER('" & Replace(CellNo, "'", "''") & "') "
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecord", gModuleName, True)
        End Try

    End Function
#End Region

#Region " Insert,Update Functions "
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function
#End Region

#Region "GetList"

    ''' <summary>
    ''' The inner join on CellProviderMaster leaves out cells whose ProviderId has no master row.
    ''' Results are sorted by provider, then cell number.
    ''' </summary>
    Public Function GetList(ByRef CustNo As Integer) As DataTable
        Try
            Dim sSQL As String = "Select C.CellNo, C.ProviderId, P.Descr as ProviderName from CustCellDetails C, CellProviderMaster P where C.ProviderId = P.Code and C.CustId = " & CustNo & " Order By C.ProviderId, C.CellNo"

            Return OpenDataTable(sSQL, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetList", gModuleName, True)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Removes every cell row of the customer in one statement, whatever provider or number it
    ''' holds.
    ''' </summary>
    Public Function DeleteRecordFromCustomerNo(ByVal iCustomerNo As Int64)
        Try
            ExecuteQuery(" Delete From CustCellDetails Where Custid = " & iCustomerNo, True, 180)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "DeleteRecordFromCustomerNo", gModuleName, True)
        End Try

    End Function
End Class
