' Does the same for the head-office ScheduleHO table, keyed by schedule name alone with no branch.
' The lookup accepts a ready-made query, and the save hands the edited DataTable straight to
' UpdateDataTable.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.Functions

Public Class dScheduleHO
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dScheduleHO"
    Protected Const TableName As String = "ScheduleHO"


    ''' <summary>
    ''' pSchedule is ByRef but only read. A non-Nothing sQuery is cast to String and run in place of
    ''' the schedule lookup; otherwise both sides are upper-cased without trimming.
    ''' </summary>
    Public Function GetRecord(ByRef pSchedule As String, Optional ByRef sQuery As Object = Nothing) As DataTable

        Try
            Dim strSql As String

            '---------------------------------------------- PREPARE SQL ----------------------------------------------------------
            If IsNothing(sQuery) Then
                strSql = "Select " & GetFieldNames("scheduleHO") & " from scheduleHO" & _
                            " where UPPER(schedule) = '" & pSchedule.ToUpper.Replace("'", "''") & "'"
            Else
                strSql = CType(sQuery, String)
            End If

            '---------------------------------------- OPEN DATATABLE -----------------------------------------------------------
            Return OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function



    ''' <summary>
    ''' Added, changed and deleted rows in rs all go to UpdateDataTable unchanged, without any key
    ''' or number being filled in here.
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
