' Reads and saves TRANSPORTMASTER rows. GetRecord fetches one code within one branch and skips
' rows whose status is 9. GetList returns code and name for rows with status 1. GetUnAuthoList
' returns rows with a null or zero status, joined to users for the operator's alpha code. Both
' list methods return Nothing when no rows match, and every method rethrows errors wrapped by
' LANVOVEXError.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass


Public Class dTransportMaster
	Inherits DataCommon
#Region "Declaration"
	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTouchScreen"

	Protected Const TABLENAME As String = "TRANSPORTMASTER"

#End Region


#Region "Select"

	Public Function GetRecord(ByRef PrimKey As Short, ByVal BrCode As Integer, _
	Optional ByRef sQuery As String = "") As DataTable

		Try

			If sQuery.Trim = "" Then
				' The prefix from GetIsNullForSQL is joined to "(status,0)", so a null status
				' counts as 0 and only rows with status 9 are left out.
				sQuery = "Select " + dbHelper.GetFieldNames(TABLENAME) + " from TRANSPORTMASTER where code = " & PrimKey & " and BranchCode=" & BrCode & " and   " & GetIsNullForSQL() & "(status,0) <> 9"
			Else
				sQuery = sQuery
			End If
			Return OpenDataTable(sQuery, TABLENAME)
		Catch Excep As Exception
			Throw LANVOVEXError(Excep, "GetRecord", gModuleName)
		End Try
	End Function

	''' <summary>
	'''     Insert OR Update data into "TRANSPORTMASTER" table
	''' </summary>
	''' <param name="rs"></param>
	''' <returns>Boolean</returns>
	''' <remarks></remarks>
	Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
		Try
			Return UpdateDataTable(rs)
		Catch Excep As Exception
			Throw LANVOVEXError(Excep, "InsertUpdateRecord", gModuleName)
		End Try
	End Function

	''' <summary>
	'''     Returns listbox of TransportMaster data, based on the list options provided
	''' </summary>
	''' <param name="intListOpt"></param>
	''' <returns>DataTable</returns>
	''' <remarks></remarks>
	Public Function GetList(ByRef intListOpt As myListOptions) As DataTable
		Dim rsTemp As DataTable
		Dim sQuery As String = ""

		Try
			' Only rows with status exactly 1 are listed, and a null status does not match.
			sQuery = " Select code,transportname" & _
				" from transportmaster where status =1 "

			rsTemp = OpenDataTable(sQuery, TABLENAME, True)

			If rsTemp.Rows.Count = 0 Then
				Return Nothing
			Else
				Return rsTemp
			End If


		Catch Excep As Exception
			Throw LANVOVEXError(Excep, "GetList", gModuleName)
		Finally
			rsTemp = Nothing
		End Try

	End Function
	''' <summary>
	'''   Returns list of unauthorised Transit Master data, based on the list options provided
	''' </summary>
	''' <param name="BrCode"></param>
	''' <returns>DataTable</returns>
	''' <remarks></remarks>
	Public Function GetUnAuthoList(ByVal BrCode As Integer) As DataTable
		Dim rsTemp As DataTable
		Dim sQuery As String = ""

		Try
			' The query text depends on DBType: SQL Server uses IsNull and Oracle uses nvl. The
			' left outer join keeps transport rows that have no matching user, and for those rows
			' opr is null.
			If DBType = DataBaseTypeEnum.SQLSERVER Then
				sQuery = " Select transportmaster.code,transportname,City,b.Alphacode as opr" & _
							" from transportmaster  left outer join users B " & _
							" on  transportmaster.operator = b.code" & _
							" Where (status is null or IsNull(status,0)=0)"

			ElseIf DBType = DataBaseTypeEnum.Oracle Then
				sQuery = " Select transportmaster.code,transportname,City,b.Alphacode as opr" & _
						" from transportmaster  left outer join users B " & _
						" on  transportmaster.operator = b.code" & _
						" Where (status is null or nvl(status,0)=0)"

			ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
				sQuery = " Select code,transportname,City,b.Alphacode as opr" & _
						" from transportmaster ,users B " & _
						" Where transportmaster.operator = b.code(+)" & _
						" and (status is null or IsNull(status,0)=0)"
			End If


			rsTemp = OpenDataTable(sQuery, TABLENAME, True)
			' As in GetList, an empty result is returned as Nothing rather than as an empty table.
			If rsTemp.Rows.Count = 0 Then
				Return Nothing
			Else
				Return rsTemp
			End If

		Catch Excep As Exception
			Throw LANVOVEXError(Excep, "GetUnAuthoList", gModuleName)
		Finally
			' The Finally block clears only the local reference after the return value has been
			' taken, so the table handed to the caller is unaffected.
			rsTemp = Nothing

		End Try

	End Function
#End Region

End Class
