' Reads and saves ScheduleBranch rows keyed by schedule name and branch code, returning DataTables
' that callers edit and pass back to InsertUpdateRecord.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Imports Solroza.Banking.Functions

Public Class dScheduleBranch
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dScheduleBranch"
    Protected Const TableName As String = "ScheduleBranch"

    ''' <summary>
    ''' A non-Nothing sQuery replaces the built query entirely, and pSchedule and pBranchCode are
    ''' then ignored. Otherwise the schedule match is case-insensitive but not trimmed.
    ''' </summary>
    Public Function GetRecord(ByVal pSchedule As String, ByVal pBranchCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSql As String
            If IsNothing(sQuery) Then
                strSql = "Select " & GetFieldNames(TableName) & " from ScheduleBranch " & _
                " where UPPER(Schedule) = '" & pSchedule.ToUpper.Replace("'", "''") & "'" & _
                " and BranchCode = " & pBranchCode
            Else
                strSql = CType(sQuery, String)
            End If

            Return OpenDataTable(strSql, TableName, True)
            '---------------------------------------- OPEN DATATABLE -----------------------------------------------------------
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Rows are passed to UpdateDataTable as they are; no Auto number is assigned here, unlike in
    ''' the salary bag classes.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Try
            '-------------------------------------- INSERT UPDATE DATA TABLE ---------------------------------------------------
            Return UpdateDataTable(rs, True)
            '-------------------------------------- INSERT UPDATE DATA TABLE ---------------------------------------------------

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

End Class
