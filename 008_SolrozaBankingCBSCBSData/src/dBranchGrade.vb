' Reads and saves BranchGrade rows, identified by GradeId, through the DataCommon helpers. AutoNo
' supplies the next GradeId as one more than the current maximum.
Imports System
Imports System.Data

Public Class dBranchGrade
	Inherits DataCommon
	Private Const TableName As String = "BranchGrade"
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBranchGrade"
	Public Function GetRecord(ByRef pGradeId As Short, Optional ByRef sQuery As String = "") As DataTable
		Dim rs As DataTable = New DataTable
		Try
			' A blank sQuery is replaced with the select by GradeId, and because it is ByRef the
			' caller receives the query text.
			If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery("branchGrade") & " where GradeId = " & pGradeId
			End If
			rs = OpenDataTable(sQuery, TableName)
			Return rs
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName)
		End Try
    End Function
	Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
		Try
			Return UpdateDataTable(dt)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		End Try
    End Function
	Public Function GetList() As DataTable
		Dim rs As DataTable
		Try
			Dim sQuery As String = dbHelper.GetSelectQuery(TableName)
			rs = OpenDataTable(sQuery, TableName)
			Return rs
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetList", gModuleName)
		End Try
	End Function
	Public Function AutoNo() As Integer
		Try
			Dim rs As New DataTable
			' coalesce makes an empty table give 0 + 1 = 1, and grades 1 to 5 give 6. Val then
			' converts the single returned value to a number.
			Dim sQuery As String = "Select coalesce(max(GradeId),0)+1 from BranchGrade "
			rs = OpenDataTable(sQuery, TableName)
			AutoNo = Val(rs.Rows(0).Item(0))
		Catch ex As Exception
			Throw LANVOVEXError(ex, "AutoNo", gModuleName)
		End Try
    End Function
    Public Function GetRangeOfRecords(ByVal pStartBrGr As Integer, ByVal pEndBrGr As Integer) As DataTable
        Try
            ' Both ends of the range are included, as SQL between does, and a start above the end
            ' returns no rows.
            Dim sSQL As String = dbHelper.GetSelectQuery(TableName) & " where GradeID between  " & pStartBrGr & " and  " & pEndBrGr

            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRangeOfRecords", gModuleName)
        End Try
    End Function
End Class
