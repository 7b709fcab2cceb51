' Reads and saves GoldRate rows keyed by effective date, as a DataCommon subclass that builds SQL
' text and hands it to the inherited OpenDataTable and UpdateDataTable. A caller usually loads
' rows with GetRecord, edits the returned DataTable, and passes it back to InsertUpdateRecord.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports Solroza.Banking.CBS.CBSFunctions.DBObjects
imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dGoldRate
	Inherits DataCommon
	
	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGoldRate"
	Protected Const TableName As String = "GoldRate"
	
	Public Function GetRecord(ByVal vrEffDate As Date, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
		Try
			Dim strQuery As String
			' A whitespace-only sQuery counts as blank. Any other text is run as it stands, and
			' vrEffDate is then ignored.
			If sQuery.Trim = "" Then
				strQuery = dbHelper.GetSelectQuery(TableName) & " where EffectiveDate='" & GetDateStringForSQL(vrEffDate, False) & "'"
			Else
				strQuery = sQuery
			End If
			GetRecord = Me.OpenDataTable(strQuery, dt, TableName, True)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
		End Try
	End Function
	
	''' <summary>
	''' Any save error is rethrown through LANVOVEXError with this method and module name.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
		Try
			Return Me.UpdateDataTable(dt, True)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
		End Try
	End Function
	
End Class
