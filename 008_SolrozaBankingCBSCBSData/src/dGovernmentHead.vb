' Looks up government heads, either directly from the GovernmentHead table or through a subhead,
' and saves edited head rows. GetHeadName and GetHeadValue run the same join from a subhead code
' through its GL account to the parent head; they differ only in whether the first row's head
' description or head code is returned. GetRecord, GetList and InsertUpdateRecord work on
' GovernmentHead alone, and AutoNo proposes the next head code from the current maximum.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports Solroza.Banking.CBS.CBSFunctions.DBObjects
imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dGovernmentHead
	Inherits DataCommon
	
	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGovernmentHead"
	Protected Const TableName As String = "GovernmentHead"
	
	Public Function GetHeadName(ByVal subhead As Integer) As String
		Try
			Dim str As String
			' A subhead is joined to its head only when its GL account is present in both Accounts
			' and GLPL, has AccountNature 6, has a status other than 9 (a null status counts as 0)
			' and has Authorised=0. A subhead that fails any of these tests yields no row.
			str = "Select GS.Code,GS.Descr,GH.Code as headcode,GH.Discription as headdescr,GS.GlAcno,A.Name,A.CurrencyCode " & "From GovernmentHead GH,GovernmentSubHead GS,Accounts A,GLPL GL " & "Where A.acno = GS.GLAcno And GL.acno = A.acno " & "And gs.code = " & subhead & " and GL.AccountNature = " & 6 & " And " & GetIsNullForSQL() & "(A.Status,0)<>9 And A.Authorised=0 And GS.HeadCode=GH.Code " & "Order By GS.Code"
			
			Dim rs As DataTable
			rs = Me.OpenDataTable(str, TableName, True)
			
			If rs.Rows.Count > 0 And Not IsNothing(rs) Then
				GetHeadName = rs.Rows(0).Item("headdescr")
			Else
				GetHeadName = 0
               End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetHeadName", gModuleName, True)
		End Try
	End Function
	
	
	''' <summary>
	''' Returns the headcode column from the same join as GetHeadName, or 0 when the subhead has no
	''' qualifying row.
	''' </summary>
	Public Function GetHeadValue(ByVal subhead As Integer) As Integer
		Try
			Dim str As String
			str = "Select GS.Code,GS.Descr,GH.Code as headcode,GH.Discription as headdescr,GS.GlAcno,A.Name,A.CurrencyCode " & "From GovernmentHead GH,GovernmentSubHead GS,Accounts A,GLPL GL " & "Where A.acno = GS.GLAcno And GL.acno = A.acno " & "And gs.code = " & subhead & " And GL.AccountNature = " & 6 & " And " & GetIsNullForSQL() & "(A.Status,0)<>9 And A.Authorised=0 And GS.HeadCode=GH.Code " & "Order By GS.Code"
			
			Dim rs As DataTable
			rs = Me.OpenDataTable(str, TableName, True)
			
			If rs.Rows.Count > 0 And Not IsNothing(rs) Then
				GetHeadValue = rs.Rows(0).Item("headcode")
			Else
				GetHeadValue = 0
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetHeadValue", gModuleName, True)
		End Try
	End Function
	
	Public Function GetRecord(ByVal GovtCode As Short, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
		Try
			Dim strQuery As String
			If sQuery.Trim = "" Then
				' A non-blank sQuery replaces this query, and GovtCode is not used.
				strQuery = dbHelper.GetSelectQuery(TableName) & " where Code = " & GovtCode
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
	
	Public Function GetList(ByRef intListOpt As myListOptions) As DataTable
		Dim str As String
		str = ""
		Try
			' Any option other than these three leaves str empty when it reaches OpenDataTable.
			Select Case intListOpt
				Case myListOptions.Code_Only
					str = "Select Code from GovernmentHead order by Code"
				Case myListOptions.ListCodeAndDescription
					str = "Select Code, Discription from GovernmentHead order by Code"
				Case myListOptions.AllFields
					str = "Select Code, Discription,DefaultReq,DefaultSubHead,IndirectInd " & " from GovernmentHead order by Code"
			End Select
			
			GetList = Me.OpenDataTable(str, TableName, True)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetList", gModuleName, True)
		End Try
	End Function
	
	Public Function AutoNo() As Integer
		Try
			Dim rs As New DataTable
			Dim str As String
			' The null-replacement function from GetIsNullForSQL makes an empty table yield 1.
			' With codes 1 to 7 present, the query yields 8.
			str = "Select " & GetIsNullForSQL() & "(max(Code),0)+1 from GovernmentHead"
			rs = Me.OpenDataTable(str, TableName, True)
			AutoNo = Val(rs.Rows(0).Item(0))
		Catch ex As Exception
			Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
		End Try
	End Function
End Class
