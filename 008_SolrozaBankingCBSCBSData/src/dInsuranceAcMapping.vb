' Stores the insurance account mapping rows, keyed by Auto and filtered by branch and insurance
' scheme. GetRecord reads one row by Auto or runs a caller's own query. GetList applies optional
' branch and scheme filters. InsertUpdateRecord gives new rows consecutive Auto numbers before
' saving. DeleteRecord removes one row by Auto. Errors are rethrown through LANVOVEXError with
' gModuleName.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.Reflection
Imports Solroza.Banking.CBS.Enums

Public Class dInsuranceAcMapping
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInsuranceAcMapping" ' Const for holding the Module Name
    Protected Const TableName As String = "InsuranceAcMapping"

#Region "Public Methods"
    Public Function GetRecord(ByVal iAuto As Integer, _
                              Optional ByRef sQuery As String = Nothing, _
                              Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim l_sSQL As String

            ' A null or blank sQuery builds a select by Auto; any other text replaces it entirely.
            If IsNothing(sQuery) OrElse sQuery.Trim = "" Then
                l_sSQL = dbHelper.GetSelectQuery(TableName) + " where auto = " & iAuto
            Else
                l_sSQL = sQuery
            End If

            Return OpenDataTable(l_sSQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim l_lgAuto As Integer
            Dim myRow As DataRow

            ' Added rows are numbered in order from GetNextAutoNo. With a next number of 7, three
            ' new rows get 7, 8 and 9; other rows keep their Auto.
            l_lgAuto = GetNextAutoNo(TableName)
            For Each myRow In dt.Rows
                If myRow.RowState = DataRowState.Added Then
                    myRow.Item("auto") = l_lgAuto
                    l_lgAuto = l_lgAuto + 1
                End If
            Next
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetList(Optional ByVal BranchCode As Integer = 0, Optional ByVal InsScheme As Integer = 0) As DataTable
        Try
            Dim sQuery As String
            ' Zero leaves a column unfiltered. GetList(0, 5) adds "where InsScheme = 5". Negative
            ' values reach the last branch and filter on both columns.
            If BranchCode = 0 And InsScheme = 0 Then
                sQuery = dbHelper.GetSelectQuery(TableName)
            ElseIf BranchCode > 0 And InsScheme = 0 Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where branchcode = " & BranchCode
            ElseIf BranchCode = 0 And InsScheme > 0 Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where InsScheme = " & InsScheme
            Else
                sQuery = dbHelper.GetSelectQuery(TableName) & " where branchcode = " & BranchCode & " and InsScheme = " & InsScheme
            End If

            Return OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function


    Public Function DeleteRecord(ByVal pAuto As Long) As Boolean
        Try
            ' Returns True whenever the delete does not throw, whether or not a row matched.
            ExecuteQuery("Delete from InsuranceAcMapping where Auto = " & pAuto)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function

#End Region

End Class
