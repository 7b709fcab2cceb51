' Reads and saves rows of the PasswordReqMaster table through the DataCommon base helpers.
' GetRecord selects one SubCode's row, GetList returns SubCode and FunctionOption pairs, and
' InsertUpdateRecord passes a changed DataTable to UpdateDataTable. Each method wraps any
' exception with LANVOVEXError, passing the method and module names, and rethrows it.
Imports System.data
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums
Public Class dPasswordReqMaster
    Inherits DataCommon

    Protected Shadows Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPassingLevel"
    Protected Shadows Const TableName As String = "PasswordReqMaster"

    ''' <summary>
    ''' When sQuery is supplied, its text replaces the built SELECT and pSubCode is ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pSubCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSQL As String
            If IsNothing(sQuery) Then
                strSQL = "Select " & dbHelper.GetFieldNames("PasswordReqMaster") & " from PasswordReqMaster where SubCode = " & pSubCode
            Else
                strSQL = sQuery
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' With no pMenuId, every row is listed; otherwise CLng converts it, so a non-numeric value
    ''' throws and is wrapped like any other failure.
    ''' </summary>
    Public Function GetList(Optional ByVal pMenuId As Object = Nothing) As DataTable
        Try
            Dim strSQL As String
            If IsNothing(pMenuId) Then
                strSQL = "Select SubCode,FunctionOption from PassWordReqMaster Order by SubCode"
            Else
                strSQL = "Select SubCode,FunctionOption from PassWordReqMaster where MenuGroup = " & CLng(pMenuId) & " Order by SubCode"
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

End Class
