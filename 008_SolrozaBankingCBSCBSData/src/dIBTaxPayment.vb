' Reads and saves IBTaxPayment rows for a customer and tax code, optionally narrowed to one
' assessment year, and also reads the taxmaster table. Reads return DataTables that the caller
' edits and passes back to InsertUpdateRecord. Errors are rethrown through LANVOVEXError tagged
' with gModuleName.
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dIBTaxPayment
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIBTaxPayment"
    Protected Const TableName As String = "IBTaxPayment"

    ''' <summary>
    ''' custId and taxCode are integers appended directly, so custId 12 and taxCode 3 give where
    ''' custId=12 and taxCode=3. The year clause is added only when finYear is not blank after
    ''' trimming, but the untrimmed value, with its quotes doubled, is what gets compared. A
    ''' non-null sQuery replaces the whole query and all three filters.
    ''' </summary>
    Public Function GetRecord(ByVal custId As Integer, ByVal taxCode As Integer, Optional ByVal finYear As String = "", Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim str As String
            If IsNothing(sQuery) Then
                str = dbHelper.GetSelectQuery(TableName) & " where custId=" & custId & " and taxCode=" & taxCode
                If finYear.Trim.Length > 0 Then
                    str = str & " and AssementYr='" & Replace(finYear, "'", "''") & "'"
                End If
            Else
                str = CType(sQuery, String)
            End If

            Return OpenDataTable(str, TableName, True)

        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord( _
        ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetTaxMaster() As System.Data.DataTable
        Try
            ' Returns every row of taxmaster, unfiltered.
            Return OpenDataTable("select * from taxmaster", TableName, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "GetTaxMaster", gModuleName, True)
        End Try
    End Function

End Class
