' Reads and writes rows of the NpaAcMaster table through helpers inherited from DataCommon.
' GetRecord is the single query path: it either selects by the auto key or runs a caller-supplied
' SQL string, and the two lookups below pass their own SQL through it. getNextAuto derives a new
' key from the current maximum, while GetAutoNo finds the key for an account on a calculation
' date.
Imports Solroza.Banking.CBS.Utils.dbFn.dbFunctions
Imports Solroza.Banking.CBS.Utils.dbFn.dbFunctions.dbTables
Imports Solroza.Banking.CBS.Utils.dbFn.ComonFunctions
Imports Solroza.Banking.CBS.Utils
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Utils.dbHelper
Imports Solroza.Banking.CBS.DBIface.DBBaseClasses
Imports Solroza.Banking.CBS.DBIface.SchemaDetails


Public Class dNpaAcMaster
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dNpaAcMaster"
    Protected Const TableName As String = "NpaAcMaster"

    ''' <summary>
    ''' When sQuery is given, PrimKey is ignored and sQuery runs as written, so callers pass 1 as a
    ''' placeholder key.
    ''' </summary>
    Public Function GetRecord(ByRef PrimKey As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            If IsNothing(sQuery) Then
                sSQL = "Select " & GetFieldNames(TableName) & " from NpaAcMaster where auto = " & PrimKey.ToString
            Else : sSQL = sQuery
            End If
            GetRecord = OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            ' Any failure is passed to LANVOVEXError with the method and module names, and
            ' whatever that returns is thrown.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function getNextAuto() As Integer
        Try
            Dim rsTemp As DataTable
            Dim sFields As String
            sFields = "select max(auto) as Maxno from NpaAcMaster "
            rsTemp = GetRecord(1, sFields)
            ' Example: a maximum auto of 41 gives 42. An empty table returns one row with a NULL
            ' max, so the result is 0 + 1 = 1.
            If rsTemp.Rows.Count > 0 Then getNextAuto = IIf(IsDBNull(rsTemp.Rows(0).Item("maxno")), 0, rsTemp.Rows(0).Item("maxno")) + 1 Else getNextAuto = 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getNextAuto", gModuleName, True)
        End Try
    End Function

    Public Function GetAutoNo(ByRef NpaDate As Date, ByRef AcNo As Double) As Integer
        Try
            Dim sFields As String
            Dim rsTemp As DataTable
            ' The date is written in dd-MMM-yyyy text form to compare against dateofcal.
            sFields = "Select " & GetFieldNames(TableName) & " from NpaAcMaster where acno = " & AcNo & " and dateofcal ='" & Format(NpaDate, "dd-MMM-yyyy") & "'"
            rsTemp = GetRecord(1, sFields)
            ' Only the first matching row is used, and a result of 0 means no match or a NULL
            ' auto.
            If rsTemp.Rows.Count > 0 Then GetAutoNo = IIf(IsDBNull(rsTemp.Rows(0).Item("auto")), 0, rsTemp.Rows(0).Item("auto")) Else GetAutoNo = 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function

End Class
