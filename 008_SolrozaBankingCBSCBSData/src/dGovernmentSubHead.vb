' Reads, lists and saves government subheads, and proposes the next subhead code. GetList filters
' by parent head when one is given. GetListForTrn returns only subheads whose GL account passes
' the account checks, joined with their head and account details.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports Solroza.Banking.CBS.CBSFunctions.DBObjects
imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dGovernmentSubHead
	Inherits DataCommon
	
	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGovernmentSubHead"
	Protected Const TableName As String = "GovernmentSubHead"
	
	Public Function GetRecord(ByVal GovtSubHead As Short, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
		Try
			Dim strQuery As String
			If sQuery.Trim = "" Then
				' A non-blank sQuery replaces this query, and GovtSubHead is not used.
				strQuery = dbHelper.GetSelectQuery(TableName) & " where Code = " & GovtSubHead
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
	
	Public Function GetList(ByRef intListOpt As myListOptions, ByVal HeadCode As Integer) As DataTable
		Dim str As String
           Dim dt As New DataTable
		str = ""
		Try
			Select Case intListOpt
				Case myListOptions.Code_Only
					str = "Select Code from GovernmentSubHead "
				Case myListOptions.ListCodeAndDescription
					str = "Select Code, Descr from GovernmentSubHead "
				Case myListOptions.AllFields
					str = "select Code,Descr,HeadCode,GLAcNo,BatchNo,PrefixCode, RunningScrollNo,ReqPanTan from GovernmentSubHead "
			End Select
			
			' A HeadCode of zero or less lists the subheads of every head. None of the option
			' queries has an order clause.
			If HeadCode > 0 Then
				str = str & " Where HeadCode = " & HeadCode
			End If
			
			' The local table is handed to OpenDataTable with a blank table name, whereas the
			' other methods pass TableName.
			dt = Me.OpenDataTable(str, dt, "", True)
			GetList = dt
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetList", gModuleName, True)
		End Try
	End Function
	
	Public Function GetListForTrn() As DataTable
		Dim str As String
		
		Try
			' Uses the same account filter as dGovernmentHead.GetHeadName, but across all
			' subheads, and adds PrefixCode and RunningScrollNo. Rows are ordered by subhead code,
			' and a subhead whose GL account fails any test is left out.
			str = "Select GS.Code,GS.Descr,GH.Code as headcode,GH.Discription as headdescr,GS.GlAcno,A.Name,A.CurrencyCode,gs.PrefixCode,gs.RunningScrollNo " & "From GovernmentHead GH,GovernmentSubHead GS,Accounts A,GLPL GL " & "Where A.acno = GS.GLAcno And GL.acno = A.acno " & "And GL.AccountNature = " & 6 & " And " & GetIsNullForSQL() & "(A.Status,0)<>9 And A.Authorised=0 And GS.HeadCode=GH.Code " & "Order By GS.Code"
			
			GetListForTrn = Me.OpenDataTable(str, TableName, True)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetListForTrn", gModuleName, True)
		End Try
	End Function
	
	Public Function AutoNo() As Integer
		Try
			Dim rs As New DataTable
			Dim str As String
			' Returns one more than the highest subhead code, or 1 when the table is empty; the
			' value is read through Val.
			str = "Select " & GetIsNullForSQL() & "(max(Code),0)+1 from governmentsubhead"
			rs = Me.OpenDataTable(str, TableName, True)
			AutoNo = Val(rs.Rows(0).Item(0))
		Catch ex As Exception
			Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
		End Try
	End Function
End Class
