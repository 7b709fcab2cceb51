' Reads and saves GoldSecurity rows for one account and limit number through the inherited
' DataCommon helpers. Any error is rethrown as the result of LANVOVEXError, tagged with the method
' and module name.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports Solroza.Banking.CBS.CBSFunctions.DBObjects
imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dGoldSecurity
	Inherits DataCommon
	
	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGoldSecurity"
	Protected Const TableName As String = "GoldSecurity"
	
	Public Function GetRecord(ByVal dblAcNo As Long, ByVal intLimitNo As Short, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
		Try
			Dim strQuery As String
			If sQuery.Trim = "" Then
				' Both keys are numeric and go into the SQL unquoted. For example, account 1001
				' and limit 2 give "Where Acno=1001 And LimitNo =2".
				strQuery = dbHelper.GetSelectQuery(TableName) & " Where Acno=" & dblAcNo & " And LimitNo =" & intLimitNo
			Else
				strQuery = sQuery
			End If
		
			GetRecord = Me.OpenDataTable(strQuery, dt, TableName, True)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
		End Try
	End Function
	
	Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
		Try
			Return Me.UpdateDataTable(dt, True)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
		End Try
	End Function
End Class
