' Reads and saves BudgetData rows, one per account, branch, financial year and month, through the
' inherited DataCommon helpers, wrapping any failure in LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports System.Transactions

Public Class dBudgetData
	Inherits DataCommon
	
	Private Const TableName As String = "BudgetData"
	
	' required for error handling
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBudgetData"
	
	''' <summary>
	''' The key adds MonthNo to the account, branch and financial year used by Budget.
	''' </summary>
	Public Function GetRecord(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pFinancialYear As Integer, ByVal pMonthNo As Short) As DataTable
		Try
			Dim sqlStr As String
			
			sqlStr = dbHelper.GetSelectQuery(TableName) & " where AcNo=" & pAcNo & " and BranchCode=" & pBranchCode & " and FinancialYear=" & pFinancialYear & " and MonthNo=" & pMonthNo
			GetRecord = OpenDataTable(sqlStr, TableName, True)
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "GetRecord", gModuleName, True)
		End Try
	End Function
	
	
	''' <summary>
	''' Saves dt unchanged; new rows must already hold every key column.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
		Try
			InsertUpdateRecord = UpdateDataTable(dt, True)
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "InsertUpdateRecord", gModuleName, True)
		End Try
	End Function
	
	''' <summary>
	''' All months and accounts for the branch and financial year.
	''' </summary>
	Public Function GetList(ByVal pBranchCode As Integer, ByVal pFinancialYear As Integer) As DataTable
		Try
			Dim sqlStr As String
			
			sqlStr = dbHelper.GetSelectQuery(TableName) & " where BranchCode=" & pBranchCode & " and FinancialYear=" & pFinancialYear
			GetList = OpenDataTable(sqlStr, TableName, True)
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "GetList", gModuleName, True)
		End Try
	End Function
End Class
