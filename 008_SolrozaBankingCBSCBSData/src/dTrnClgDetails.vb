' Loads and saves TRNCLGDETAILS rows for one branch, transaction date and auto number, and lets a
' caller supply its own query text instead. Saving writes the table's pending changes as they are,
' with no key numbering.
Option Explicit On

Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.CBSFunctions
Imports Solroza.Banking.CBS.CBSData.DataCommon.dbHelper


Public Class dTrnClgDetails
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnClgDetails"
    Protected Const TableName As String = "TRNCLGDETAILS"

    Public Function GetRecord(ByVal BranchID As Integer, ByVal TrnDate As Date, ByVal auto_Renamed As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' A blank sQuery builds the branch, date and auto filter and, being ByRef, returns
            ' that text to the caller; non-blank text runs as given.
            If sQuery.Trim = "" Then
                sQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from TRNCLGDETAILS where BranchCode = " & BranchID & " And trndate = '" & GetDateStringForSQL(TrnDate, False) & "' and auto = " & auto_Renamed
            Else
                sQuery = sQuery
            End If
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "InswertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
