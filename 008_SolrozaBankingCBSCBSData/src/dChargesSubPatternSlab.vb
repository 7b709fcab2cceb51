' Reads and saves the charge slabs of a sub pattern: the ChargesSubPatternSlab rows that carry
' ranges, effective dates and charge amounts for one PatternNo and SubPatternNo. Lookups are by
' the pair, optionally limited to slabs whose EffTo is not before a working date. GetEmptySlab
' supplies a zero-row table with the slab columns, and AutoNo gives the next Auto value after the
' current maximum.
Option Explicit On

Imports Solroza.Banking
Imports System
Imports Solroza.Banking.CBS.CBSData.DataCommon
Imports Solroza.Banking.CBS.CBSData.DBConnection
Imports System.Data
Imports System.Data.OracleClient
Public Class dChargesSubPatternSlab
    Inherits DataCommon

    Private Const TableName As String = "ChargesSubPatternSlab"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChargesSubPatternSlab"

    Public Function GetRecord(ByRef pPatternNo As String, ByRef pSubPatternNo As String, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                ' Builds the pair lookup when sQuery is blank, and the built text goes back
                ' through the ByRef parameter. A supplied query replaces it entirely.
                sQuery = dbHelper.GetSelectQuery("chargessubpatternslab") & _
                         " where PatternNo = '" & Replace(pPatternNo, "'", "''") & _
                         "'  and SubPatternNo = '" & Replace(pSubPatternNo, "'", "''") & "' "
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

    Public Function getChosenSlabForPatSubPat(ByVal pPatternNo As String, ByVal pSubPatternNo As String) As DataTable
        Dim sSql As String
        Try
            sSql = dbHelper.GetSelectQuery(TableName) & _
                 " WHERE PatternNo = '" & Replace(pPatternNo, "'", "''") & _
                 "'  and subPatternNo = '" & Replace(pSubPatternNo, "'", "''") & _
                 "'  order by PatternNo,SubPatternNo "
            Return (OpenDataTable(sSql, TableName, True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getChosenSlabForPatSubPat", gModuleName, True)
        End Try
    End Function

    Public Function getChosenSlabForPatSubPat(ByVal pPatternNo As String, ByVal pSubPatternNo As String, ByVal pWorkingDate As Object) As DataTable
        Dim sSql As String
        Try
            ' The working date is converted with CDate and written as a quoted literal in the
            ' SQLDATEFORMAT(False) layout under usCulture; a value CDate cannot convert raises and
            ' is rethrown. Slabs whose EffTo is before the date, or is null, fail the comparison
            ' and are excluded. EffFrom is not checked.
            sSql = dbHelper.GetSelectQuery(TableName) & _
                 " WHERE PatternNo = '" & Replace(pPatternNo, "'", "''") & _
                 "'  AND SubPatternNo = '" & Replace(pSubPatternNo, "'", "''") & _
                 "' AND EffTo >= '" & CDate(pWorkingDate).ToString(SQLDATEFORMAT(False), usCulture) & _
                 "' ORDER BY PatternNo,SubPatternNo "
            Return (OpenDataTable(sSql, TableName, True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getChosenSlabForPatSubPat", gModuleName, True)
        End Try
    End Function

    Public Function GetEmptySlab() As DataTable
        Dim sSql As String
        Try
            ' The 1=2 condition matches nothing, so the result holds the listed slab columns with
            ' zero rows, ready for callers to add rows to.
            sSql = " Select Auto,PatternNo,SubPatternNo,EffFrom,EffTo,SlabNo,SlabFrom,SlabTo,Fixed," & _
                   "Flat,Free,PerUnitCharge,BlockNo,BlockCharge,Charge,Percentage,Minimum,Maximum " & _
                   " from chargesSubPatternSlab a  " & _
                   " where 1=2"
            Return (OpenDataTable(sSql, TableName, True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEmptySlab", gModuleName, True)
        End Try
    End Function
    Public Function AutoNo() As Integer
        Dim dt As New DataTable, sSql As String
        Try
            ' The max of Auto is wrapped by the GetIsNullForSQL expression with 0, and the
            ' IsDBNull check also maps a null to 0. An empty table therefore gives 1, and a
            ' maximum Auto of 7 gives 8.
            sSql = "  Select " & GetIsNullForSQL() & "(max(Auto), 0) from chargesSubPatternSlab "
            dt = OpenDataTable(sSql, TableName, True)
            AutoNo = CInt(IIf(IsDBNull(dt.Rows(0).Item(0)), 0, CInt(dt.Rows(0).Item(0))) + 1)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEmptySlab", gModuleName, True)
        End Try
    End Function

    Public Function GetMinSlabForDailyDepPreMat(ByVal pPatternNo As String, ByVal pSubPatternNo As String) As Integer
        Dim dt As New DataTable, sSQL As String
        Try
            sSQL = dbHelper.GetSelectQuery(TableName) & " where PatternNo = '" & Replace(pPatternNo, "'", "''") & _
                   "'  and subpatternno = '" & Replace(pSubPatternNo, "'", "''") & _
                   "'  order by auto "
            dt = OpenDataTable(sSQL, TableName, True)
            If dt.Rows.Count = 0 Then Exit Try
            GetMinSlabForDailyDepPreMat = CInt(Val(dt.Rows(0).Item("Auto") & ""))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMinSlabForDailyDepPreMat", gModuleName, True)
        End Try
    End Function

End Class
