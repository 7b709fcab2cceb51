' Reads and saves CotMaster rows, each identified by an originating and a responding branch code;
' failures are rethrown through LANVOVEXError.
Option Strict Off
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Public Class dCotMaster
    Inherits DataCommon

    Private Const TableName As String = "CotMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCotMaster"

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' A non-blank sQuery is run instead of the built lookup. Because sQuery is ByVal, the built
    ''' text is not passed back to the caller, and no status filter is applied.
    ''' </summary>
    Public Function GetRecord(ByVal pOrgBranchCode As Integer, ByVal pRespBranchCode As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            If sQuery.Trim() = "" Then
                sQuery = GetSelectQuery("cotmaster") & " where OrgBranchCode = " & pOrgBranchCode & " and RespBranchCode = " & pRespBranchCode
            End If
            Return OpenDataTable(sQuery, TableName, True)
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

End Class
