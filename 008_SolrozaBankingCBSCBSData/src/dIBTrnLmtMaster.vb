' Reads and saves IBTrnLmtMaster rows keyed by user and account. GetRecord builds the filter in
' the dialect chosen by DBType, or runs caller-supplied SQL from sQuery instead.
' InsertUpdateRecord writes back the DataTable the caller edited. Both methods rethrow errors
' through LANVOVEXError.
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dIBTrnLmtMaster
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIBTrnLmtMaster"
    Protected Const TableName As String = "IBTrnLmtMaster"

    Public Function GetRecord(ByVal pUserId As String, ByVal pAcno As String, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim str As String
            If IsNothing(sQuery) Then
                ' Oracle upper-cases both the column and the argument, so the match ignores case;
                ' the other branch compares the values as passed. Single quotes are doubled in
                ' both branches. A non-null sQuery bypasses both branches and both filters.
                If DBType = DataBaseTypeEnum.Oracle Then
                    str = dbHelper.GetSelectQuery(TableName) & " where UPPER(userid)='" & Replace(pUserId.ToUpper, "'", "''") & "' and UPPER(acno)='" & Replace(pAcno.ToUpper, "'", "''") & "'"
                Else
                    str = dbHelper.GetSelectQuery(TableName) & " where userid='" & Replace(pUserId, "'", "''") & "' and acno='" & Replace(pAcno, "'", "''") & "'"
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
            ' Saves the caller's pending changes; failures are rethrown through LANVOVEXError.
            Return UpdateDataTable(rs, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
