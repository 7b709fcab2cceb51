' Reads and saves CustCapitalGain rows: GetRecord fetches one row by its Auto key, and
' InsertUpdateRecord numbers new rows before saving the table.
#Region " Namespaces to Import "

Imports System.Data.SqlClient
Imports System.Transactions
Imports System.Data.SqlDbType
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared

#End Region

Public Class dCustCapitalGain : Inherits DataCommon
#Region " Variables "
	Private Const TableName As String = "CustCapitalGain"
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustCapitalGain"
#End Region

#Region " Get a Record "
	Public Function GetRecord(ByVal pAuto As Integer) As DataTable

		Try
			Dim sQuery As String = dbHelper.GetSelectQuery(TableName) & " where Auto = " & pAuto
		GetRecord = OpenDataTable(sQuery, TableName, True)
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetRecord", gModuleName, True)
		End Try

	End Function
#End Region

#Region " Insert,Update Functions "
	''' <summary>
	''' GetNextAutoNo is called once, only if some row is Added, and consecutive numbers are handed
	''' out from it. For example, three new rows with a next number of 57 get 57, 58 and 59, while
	''' other rows keep their keys.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

		Try
			Dim NewAuto As Integer
			For Each r As DataRow In dt.Rows
				If r.RowState = DataRowState.Added Then
					If NewAuto = 0 Then NewAuto = GetNextAutoNo(TableName)
					r("Auto") = NewAuto
					NewAuto += 1
				End If
			Next
			Return UpdateDataTable(dt, True)
		Catch excp As Exception
			Throw LANVOVEXError(excp, "InsertUpdateRecord", gModuleName, True)
		End Try

	End Function
#End Region

End Class
