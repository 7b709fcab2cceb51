' Reads and saves BrokerMaster rows keyed by Code, and lists brokers together with the name on
' their broker account. InsertUpdateRecord numbers new rows from GetNextCodeNo before saving
' through UpdateDataTable.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports System.Transactions

Public Class dBrokerMaster
	Inherits DataCommon
	
	
	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBrokerMaster"
	Protected Const TableName As String = "BrokerMaster"
	
	
	''' <summary>
	''' A non-blank sQuery is run as given and pCode is ignored; the built query stays in a local
	''' and is not returned through sQuery.
	''' </summary>
	Public Function GetRecord(ByVal pCode As Short, Optional ByRef sQuery As String = "") As DataTable
		Try
			
			'checking if string variable is blank.
			Dim SqlStr As String
			If sQuery.Trim = "" Then
				SqlStr = dbHelper.GetSelectQuery(TableName) & " where code = " & pCode
			Else
				SqlStr = sQuery
			End If
			
			GetRecord = OpenDataTable(SqlStr, TableName, True)
		Catch exc As Exception
			Throw LANVOVEXError(exc, "GetRecord", gModuleName, True)
		End Try
	End Function
	
	
	Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
		Try
			
			Dim nextCode2 As Double
			Dim dr As DataRow
			
			' Fetched once before the loop, even with no added rows; from a start of 12, three new
			' rows get codes 12, 13 and 14.
			nextCode2 = GetNextCodeNo(TableName)
			
			For Each dr In rs.Rows
				If dr.RowState = DataRowState.Added Then
					dr("Code") = nextCode2
					nextCode2 = nextCode2 + 1
				End If
			Next dr
			
			InsertUpdateRecord = UpdateDataTable(rs, True)
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "InsertUpdateRecord", gModuleName, True)
		End Try
	End Function
	
	Public Function GetBrokerList(ByVal pBrokerType As Short) As DataTable
		GetBrokerList = New DataTable
		Try
			Dim SqlStr As String = String.Empty
			SqlStr = "select B.Code, B.Descr, B.BrokerAcNo, B.BrokerType, A.Name from BrokerMaster B, Accounts A where b.BrokerAcNo = A.AcNo "
			' A type of 0 or less lists brokers of all types; the join to Accounts leaves out
			' brokers whose BrokerAcNo has no account row.
			If pBrokerType > 0 Then
				SqlStr = SqlStr & " And B.BrokerType = " & pBrokerType
			End If
			OpenDataTable(SqlStr, GetBrokerList, "", True)
		Catch exc As Exception
			' On error LANVOVEXError is called without a throw, and the table created at the start
			' is returned.
			LANVOVEXError(exc, "GetBrokerList", gModuleName, True)
		End Try
	End Function
End Class
