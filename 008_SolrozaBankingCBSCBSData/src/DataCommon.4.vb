' Drops a stored procedure on SQL Server or Oracle only after a catalog lookup finds it, so a
' missing procedure is not an error.
Option Strict Off

Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Win32
Imports System.Data
Imports System.Data.OracleClient

Partial Public Class DataCommon

    Public Function DropStoredProcedure(ByVal strSPName As String) As Boolean
        Dim dTable As DataTable
        Dim strQuery As String = Nothing
        Try
            ' Each branch searches that database's own catalog for a procedure with this name,
            ' doubling single quotes so the name stays one string literal.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                strQuery = "select * from sysobjects where name = '" & Replace(strSPName, "'", "''") & "' and xtype='P'"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strQuery = "select object_name from user_objects where object_Type ='PROCEDURE' and  object_name ='" & Replace(strSPName, "'", "''") & "' "
            End If
            dTable = New DataTable
            dTable = OpenDataTable(strQuery, "", True)
            ' No matching row means there is nothing to drop, and the function still returns True.
            If dTable.Rows.Count <> 0 Then
                strQuery = "drop procedure " & strSPName
                ExecuteQuery(strQuery, True, 180)
            End If
            Return True
        Catch ex As Exception
            ' Failures are wrapped and rethrown, so the function never returns False.
            Throw basGen.LANVOVEXError(ex, "DropStoredProcedure", "DataCommon", True)
        End Try
    End Function
End Class
