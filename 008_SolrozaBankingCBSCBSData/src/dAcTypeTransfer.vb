' Reads and saves rows of the ACTYPETRANSFER table and checks whether an account is ready for a
' type transfer. Reads go through GetSelectQuery and OpenDataTable. Both InsertUpdateRecord
' overloads give newly added rows an Auto from the seq_ACTYPETRANSFER sequence when the database
' is Oracle, then save through UpdateDataTable; the second overload also passes its own SQL text.
' IsvalidAcForTransfer counts pending rows in four transaction tables for one account and reports
' each non-zero count. Errors are rethrown through LANVOVEXError.
Option Strict Off
Imports System.Data


Public Class dAcTypeTransfer
	Inherits DataCommon
	Private Const TableName As String = "ACTYPETRANSFER"
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAcTypeTransfer"
	
	''' <summary>
	''' sQuery is ByRef, so when it comes in blank the built SELECT is written back to the caller.
	''' With a non-zero PrimKey the row must also match mTransferType, where a NULL TransferType
	''' counts as 0. A PrimKey of 0 returns the whole table.
	''' </summary>
	Public Function GetRecord(ByVal PrimKey As Integer, Optional ByRef sQuery As String = "", Optional ByVal mTransferType As Short = 0) As DataTable
		Try
			If sQuery.Trim = "" Then
				If PrimKey <> 0 Then
					sQuery = GetSelectQuery("AcTypeTransfer") & " where auto = " & PrimKey & " and " & GetIsNullForSQL() & "(TransferType,0) = " & mTransferType
				Else
					sQuery = GetSelectQuery("AcTypeTransfer")
				End If
			End If
			GetRecord = OpenDataTable(sQuery, TableName)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName)
		End Try
	End Function
	
	Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
		Dim bInsertUpdateRecord As Boolean = False
		Try
			
			' On Oracle, each added row in dt gets a new sequence value. On
			' other databases Auto is not set here.
			If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
				For Each dr As DataRow In dt.Rows
					If dr.RowState = DataRowState.Added Then
						dr("Auto") = GetNextSequenceValue("seq_ACTYPETRANSFER")
					End If
				Next
			End If
			bInsertUpdateRecord = UpdateDataTable(dt)
		Catch ex As Exception
			bInsertUpdateRecord = False
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		End Try
		Return bInsertUpdateRecord
	End Function
	
	''' <summary>
	''' Rows get the same Oracle numbering as in the overload above, and StrSql and False are then
	''' handed on to UpdateDataTable.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef dt As DataTable, ByVal StrSql As String) As Boolean
		Dim bInsertUpdateRecord As Boolean = False
		Try
			
			If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
				For Each dr As DataRow In dt.Rows
					If dr.RowState = DataRowState.Added Then
						dr("Auto") = GetNextSequenceValue("seq_ACTYPETRANSFER")
					End If
				Next
			End If
			bInsertUpdateRecord = UpdateDataTable(dt, StrSql, False)
		Catch ex As Exception
			bInsertUpdateRecord = False
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		End Try
		Return bInsertUpdateRecord
	End Function
	
	''' <summary>
	''' Runs the given statement text unchanged and returns the integer that ExecuteQuery gives
	''' back.
	''' </summary>
	Public Function UpdateOtherTables(ByVal strSql As String) As Integer
		Try
			UpdateOtherTables = ExecuteQuery(strSql, True)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		End Try
	End Function
	
	''' <summary>
	''' Returns True only when all four counts are zero. Each non-zero count adds a part ending in
	''' "|" to the message returned in pMsg. For example, 2 daily rows and 1 OBC row give two
	''' "|"-ended parts. pMsg is Nothing when every check passes.
	''' </summary>
	Public Function IsvalidAcForTransfer(ByVal mAcNo As Double, ByRef pMsg As String) As Boolean
		Dim dt As DataTable, sMsg As String
		Try
			IsvalidAcForTransfer = True
			
			'Dailytransactions
			dt = OpenDataTable("select " & GetIsNullForSQL() & "(count(*),0) as TotRec from dailytransactions where " & GetIsNullForSQL() & "(status,0) <> 1 and crdr between 1 and 6 and type<26 and acno = " & mAcNo)
			If dt.Rows(0)("TotRec") <> 0 Then
				sMsg = dt.Rows(0)("TotRec") & " records are available into Daily Transaction file "
				sMsg = sMsg & "|"
				IsvalidAcForTransfer = False
			End If
			
			'Clearingtransactions
			dt = OpenDataTable("select " & GetIsNullForSQL() & "(count(*),0)  as TotRec from clearingtransactions where status <> 3 and acno = " & mAcNo)
			If dt.Rows(0)("TotRec") <> 0 Then
				sMsg = sMsg & dt.Rows(0)("TotRec") & " records are available into Clearing Transaction file"
				sMsg = sMsg & "|"
				IsvalidAcForTransfer = False
			End If
			
			'OBC transaction file
			dt = OpenDataTable("select " & GetIsNullForSQL() & "(count(*),0) as TotRec from obc where isrealised <> 1 and acno = " & mAcNo)
			If dt.Rows(0)("TotRec") <> 0 Then
				sMsg = sMsg & dt.Rows(0)("TotRec") & " records are not realised into OBC Transaction file"
				sMsg = sMsg & "|"
				IsvalidAcForTransfer = False
			End If
			
			'OCC transaction file
			dt = OpenDataTable("select " & GetIsNullForSQL() & "(count(*),0) as TotRec from occ where realised <> 1 and acno = " & mAcNo)
			If dt.Rows(0)("TotRec") <> 0 Then
				sMsg = sMsg & dt.Rows(0)("TotRec") & " records are not realised into OCC Transaction file"
				sMsg = sMsg & "|"
				IsvalidAcForTransfer = False
			End If
			
			pMsg = sMsg
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsvalidAcForTransfer", gModuleName)
		Finally
			
		End Try
	End Function
End Class
