' Reads and saves government challan definitions, and lists challan choices from either
' GovtChallanMaster or RACodeMaster. GetListBySubHead returns three columns in every branch (a
' code, ChallanDesc and ReqPanTan), so callers can bind either source the same way.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports Solroza.Banking.CBS.CBSFunctions.DBObjects
imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dGovtChallanMaster
	Inherits DataCommon

       Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGovtChallanMaster"
       Protected Const TableName As String = "GovtChallanMaster"
	
	Public Function GetRecord(ByRef pChallanNo As Short, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
		Try
			Dim strQuery As String
			If sQuery.Trim = "" Then
				' A non-blank sQuery replaces this query, and pChallanNo is not used.
				strQuery = dbHelper.GetSelectQuery(TableName) & " where ChallanNo = " & pChallanNo
			Else
				strQuery = sQuery
			End If
			
			GetRecord = Me.OpenDataTable(strQuery, TableName, True)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
		End Try
	End Function
	
	Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
		Try
			Return Me.UpdateDataTable(rs, True)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
		End Try
	End Function
	
	Public Function GetListBySubHead(Optional ByVal strSubHeadList As String = "", Optional ByVal IsRACode As Boolean = False) As DataTable
		Dim str As String
		
		Try
			' A blank or whitespace-only list returns every challan, or every RA code when
			' IsRACode is set.
			If Trim(strSubHeadList) = "" Then
				If IsRACode = False Then
					str = "select Challanno,ChallanDesc,ReqPanTan from GovtChallanMaster"
				Else
					' Description is aliased to ChallanDesc, as in the filtered branch.
					str = "select FullRaCode,Description as ChallanDesc,0 as ReqPanTan from RACODEMaster"
				End If
			Else
				If IsRACode = False Then
					' Single quotes in the upper-cased text are doubled before it is embedded. The
					' match is a substring test against the upper-cased govtsubheadallowed column.
					str = "select Challanno,ChallanDesc,ReqPanTan from GovtChallanMaster where UPPER(govtsubheadallowed) like '%" & Replace(UCase(strSubHeadList), "'", "''") & "%'"
				Else
					' Val reads only the leading number, so "12" and "12,15" both filter on
					' Subhead = 12.
					str = "select FullRaCode,Description as ChallanDesc,0 as ReqPanTan from RACodeMaster where Subhead = " & Val(strSubHeadList)
				End If
			End If
			
			GetListBySubHead = OpenDataTable(str, TableName, True)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetListBySubHead", gModuleName, True)
		End Try
	End Function
End Class
