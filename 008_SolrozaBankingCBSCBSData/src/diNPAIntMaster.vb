' Reads and saves iNPAIntMaster rows keyed by Auto; GetRecord runs a caller query when one is
' passed, and InsertUpdateRecord assigns a new Auto before saving.
Option Strict On
Option Explicit On 

Imports Solroza.Banking.CBS.iCBSEnums.GeneralEnums

Public Class diNPAIntMaster
    Inherits DataCommon
    Private Const g_modName As String = "iCBSData.diNPAIntMaster"

    Public Function GetRecord(ByVal pAutoNo As Integer _
        , Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim SSQL As String

            If IsNothing(sQuery) Then
                SSQL = dbHelper.GetSelectQuery("iNPAIntMaster") & " where Auto= " & pAutoNo
            Else
                ' Any object other than Nothing is converted to text and run as the query, even a
                ' blank one.
                SSQL = CStr(sQuery)
            End If
            Return OpenDataTable(SSQL, "iNPAIntMaster", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Only the first row is checked, so the table must hold at least one row, and only
            ' that row gets a new Auto when it is newly added.
            If rs.Rows(0).RowState = DataRowState.Added Then
                rs.Rows(0)("Auto") = GetNextAutoNo("iNPAIntMaster")
            End If
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName, True)
        End Try
    End Function


End Class
