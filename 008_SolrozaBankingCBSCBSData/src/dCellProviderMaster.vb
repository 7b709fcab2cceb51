Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.OracleClient

''' <summary>
''' Reads and saves the mobile network provider list in CellProviderMaster and assigns codes to new
''' rows.
''' </summary>
Public Class dCellProviderMaster
    Inherits DataCommon
    Private Const TableName As String = "CellProviderMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCellProviderMaster"


    ''' <summary>
    ''' A non-empty sQuery replaces the code filter entirely. When it is empty, the built query is
    ''' written back to the caller's variable because the parameter is ByRef.
    ''' </summary>
    Public Function GetRecord(ByRef Code As Short, Optional ByRef sQuery As String = "") As DataTable

        Try
            'if the sql query is null then we will set the query as below
            If sQuery.Trim = "" Then
                'Select * from _tableName where Code
                sQuery = dbHelper.GetSelectQuery(TableName) & " where code = " & Code
            End If
            'Return all rows of that code
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            'Send error message to user by rethrowing exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Only rows in the Added state get a code. Modified and deleted rows keep theirs.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            'The find the code for the next insert record
            Dim padrDrNextCode As Long = GetNextCode()

            'Assign the next code to each row which is to be added in table
            For Each pdr As DataRow In dt.Rows
                ' Codes run on from the current maximum. With a maximum of 7, two new rows get 8
                ' and 9.
                If pdr.RowState = DataRowState.Added Then
                    pdr("Code") = padrDrNextCode
                    padrDrNextCode = padrDrNextCode + 1
                End If
            Next
            'Update the datatable in database
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            'Send error message to user by rethrowing exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetList() As DataTable
        Try
            'Get select query for cellprovidermaster
            Dim sSql As String = dbHelper.GetSelectQuery(TableName)
            'get all the records in cellprovidermaster table
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            'Send error message to user by rethrowing exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' An empty table yields 1, because a null maximum is treated as 0 before adding one.
    ''' </summary>
    Public Function GetNextCode() As Long
        Try
            'Add one in code as next code which should be enter 
            Return CLng(ExecuteScalar("select " & GetIsNullForSQL() & "(max(Code),0)+ 1 from CellProviderMaster", True))
        Catch ex As Exception
            GetNextCode = 0
            'Send error message to user by rethrowing exception
            Throw LANVOVEXError(ex, "GetNextCode", gModuleName, True)
        End Try
    End Function


End Class
