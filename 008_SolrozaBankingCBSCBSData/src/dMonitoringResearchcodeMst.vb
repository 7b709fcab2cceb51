''' <summary>
''' Reads and writes the MONITORINGRESEARCHCODEMST master of numeric Code, AlphaCode and
''' Description. Lookups compare AlphaCode in upper case on both sides and double any single quotes
''' in the input before quoting it, while GetRecord also accepts a full replacement query. New rows
''' get their Code from GetAutoNo, one past the current maximum, assigned in InsertUpdateRecord
''' before UpdateDataTable saves the table.
''' </summary>
Public Class dMonitoringResearchcodeMst
	Inherits DataCommon

	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dMonitoringResearchcodeMst"
	Protected Const TableName As String = "MONITORINGRESEARCHCODEMST"

	Public Function GetRecord(ByVal pCode As Int16, ByVal pAlphaCode As String, Optional ByRef sQuery As Object = Nothing) As DataTable
		Try
			Dim sSQL As String
			' A supplied sQuery is used as it stands, and both key parameters are ignored.
			If IsNothing(sQuery) Then
				sSQL = dbHelper.GetSelectQuery(TableName) & " where Code = " & pCode & "" _
				& " and UPPER(Alphacode)='" & pAlphaCode.ToUpper().Replace("'", "''") & "' "
			Else
				sSQL = sQuery
			End If
			Return OpenDataTable(sSQL, TableName, True)
		Catch ex As Exception
			Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
		End Try
	End Function
	Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
		Try
			' Added rows are numbered from the current maximum plus one, e.g. a maximum of 12
			' gives 13 and 14 for two new rows; existing rows keep their Code.
			Dim nAuto As Double = GetAutoNo()
			Dim rw As DataRow
			For Each rw In rs.Rows
				If rw.RowState = DataRowState.Added Then
					rw("Code") = nAuto
					nAuto += 1
				End If
			Next

			Return UpdateDataTable(rs, True)

		Catch ex As Exception
			Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
		End Try
	End Function
	Public Function GetAutoNo() As Integer
		Dim sSQL As String = String.Empty
		Dim rs As DataTable
		Dim nAutoId As Integer

		Try
			sSQL = " select max(Code) as Code from MONITORINGRESEARCHCODEMST "
			rs = OpenDataTable(sSQL, TableName, True)
			' An empty table gives a null maximum, treated as 0, so the first Code is 1.
			nAutoId = IIf(IsDBNull((rs.Rows(0)("Code"))), 0, (rs.Rows(0)("Code"))) + 1
		Catch ex As Exception
			Throw basGen.LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
		End Try
		Return nAutoId
	End Function

	Public Function GetList() As DataTable
		Dim sSql As String = String.Empty
		Try
			sSql = "select Code,AlphaCode,Description from MONITORINGRESEARCHCODEMST "
			Return OpenDataTable(sSql, "", True)
		Catch ex As Exception
			Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
		End Try
	End Function

	Public Function GetAlphaCode(ByVal pAlphaCode As String) As DataTable
		Dim sSql As String = String.Empty
		Try
			sSql = "select Code,AlphaCode,Description from MONITORINGRESEARCHCODEMST  where UPPER(AlphaCode) = '" & pAlphaCode.ToUpper().Replace("'", "''") & "'"
			Return OpenDataTable(sSql, "", True)
		Catch ex As Exception
			Throw basGen.LANVOVEXError(ex, "GetAlphaCode", gModuleName, True)
		End Try
	End Function

	Public Function GetCode(ByVal pCode As Integer) As DataTable
		Dim sSql As String = String.Empty
		Try
			sSql = "select Code,AlphaCode,Description from MONITORINGRESEARCHCODEMST  where Code = " & pCode & ""
			Return OpenDataTable(sSql, "", True)
		Catch ex As Exception
			Throw basGen.LANVOVEXError(ex, "GetCode", gModuleName, True)
		End Try
	End Function
End Class
