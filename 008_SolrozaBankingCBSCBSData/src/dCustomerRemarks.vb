' Reads and saves rows of the CustomerRemarks table. GetRecord fetches one row by its auto key or
' runs a query the caller supplies, GetList returns a customer's remarks in auto order, and
' InsertUpdateRecord numbers any new rows before writing the table back. Every method rethrows a
' failure through LANVOVEXError, tagged with the method name and gModuleName.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Public Class dCustomerRemarks

    Inherits DataCommon

    Private Const TableName As String = "CustomerRemarks"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerRemarks"

    '*******************************************************************
    'Function:      GetRecord
    'Description:
    '*******************************************************************
    Function GetRecord(ByVal AutoNo As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim strQuery As String

            ' If sQuery is blank or only whitespace, the query selects the row whose auto equals
            ' AutoNo; any other text is run as given and AutoNo is ignored.
            If sQuery.Trim() = "" Then
                strQuery = dbHelper.GetSelectQuery(TableName) & " where auto=" & AutoNo
            Else
                strQuery = sQuery
            End If

            GetRecord = OpenDataTable(strQuery, dt, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    '*******************************************************************
    'Function:      InsertUpdateRecord
    'Description:
    '*******************************************************************
    Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try
            Dim NextAuto As Integer
            ' New rows take keys in sequence from one starting value. If the start is 40 and the
            ' second and third rows are Added, they get 40 and 41; rows that are modified, deleted
            ' or unchanged keep their auto.
            NextAuto = GetNextAutoNo(TableName)
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = NextAuto
                    NextAuto = NextAuto + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    '*******************************************************************
    'Function:      GetList
    'Description:
    '*******************************************************************
    Function GetList(ByVal lgCustNo As Integer) As DataTable

        Try
            Dim sSQL As String
            ' Rows with status 9 are left out. The null-handling function named by GetIsNullForSQL
            ' makes a null status compare as 0, so those rows stay in the list.
            sSQL = "select auto,branchcode,custno,remarks,remtype,status from customerremarks " & _
                    " where " & GetIsNullForSQL() & "(status,0)<>9 and custno=" & lgCustNo & _
                    " order by auto"
            GetList = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

End Class
