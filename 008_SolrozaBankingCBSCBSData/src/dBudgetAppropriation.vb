' Reads and saves BudgetAppropriation rows, either by AppropriationId or by the budget they belong
' to through budgetdetails, rethrowing failures wrapped by LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports System.Transactions
Public Class dBudgetAppropriation
	Inherits DataCommon
	
	Private Const TableName As String = "BudgetAppropriation"
	
	' required for error handling
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBudgetAppropriation"
	
       ''' <summary>
       ''' sQuery is ByVal here, so a built query is not handed back to the caller; a non-blank
       ''' sQuery is run as given and AppropriationId is ignored.
       ''' </summary>
       Public Function GetRecord(ByVal AppropriationId As Long, Optional ByVal sQuery As String = "") As DataTable
           Try
               If sQuery.Trim = "" Then
                   sQuery = dbHelper.GetSelectQuery(TableName) & " where AppropriationId=" & AppropriationId
               End If
               GetRecord = OpenDataTable(sQuery, TableName, True)

           Catch exc As Exception
               Throw LANVOVEXError(exc, "GetRecord", gModuleName, True)
           End Try
       End Function
	
	Public Function GetRecordForBudget(ByVal BudgetYear As Integer, ByVal BranchCode As Integer, ByVal BudgetId As Integer, Optional ByVal sQuery As String = "") As DataTable
		Try
			
			'checking if string variable is blank.
			If sQuery.Trim = "" Then
				' Picks the appropriations whose budget detail belongs to the given budget, year
				' and branch in budgetdetails.
				sQuery = dbHelper.GetSelectQuery(TableName) & " where Budgetdetailid in(select budgetdetailid from budgetdetails where BudgetID = " & BudgetId & " and Budgetyear=" & BudgetYear & " and BranchCode=" & BranchCode & ")"
			End If
			
			GetRecordForBudget = OpenDataTable(sQuery, TableName, True)
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "GetRecordForBudget", gModuleName, True)
		End Try
	End Function
	
	Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
		Try
			' Only on Oracle does each added row get its AppropriationId from the
			' SEQ_BudgetAppropriation sequence, one call per row; on other database types the
			' column is saved as the caller left it.
			If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
				Dim dr As DataRow
				
				For Each dr In dt.Rows
					If dr.RowState = DataRowState.Added Then
						dr("AppropriationId") = GetNextSequenceValue("SEQ_BudgetAppropriation")
					End If
				Next dr
			End If
			InsertUpdateRecord = UpdateDataTable(dt, True)
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "InsertUpdateRecord", gModuleName, True)
		End Try
	End Function
End Class
