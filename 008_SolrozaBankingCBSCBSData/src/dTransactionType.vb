' Reads and saves rows of the TRANSACTIONTYPE table through the inherited DataCommon helpers.
' GetRecord selects one row by code unless the caller passes its own query, InsertUpdateRecord
' hands an edited DataTable to UpdateDataTable, and GetList builds a filtered code list. Errors
' are rethrown wrapped by LANVOVEXError with the method name and gModuleName.
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dTransactionType
	Inherits DataCommon

#Region "Declaration"
	Protected Const gModuleName As String = "dTransactionType"
	Protected Const TABLENAME As String = "TRANSACTIONTYPE"

#End Region

#Region "Select"

	Public Function GetRecord(ByVal TrnCode As Int16, _
	Optional ByRef sQuery As String = "") As DataTable
		Try
			' sQuery is ByRef, so when it comes in empty the built query is written back into the
			' caller's variable.
			If IsNothing(sQuery) OrElse sQuery = "" Then
				sQuery = "Select " + dbHelper.GetFieldNames(TABLENAME) + " from TRANSACTIONTYPE where code = " & TrnCode
			Else
				sQuery = sQuery
			End If
			Return OpenDataTable(sQuery, TABLENAME)
		Catch Excep As Exception
			Throw LANVOVEXError(Excep, "GetRecord", gModuleName)
		End Try
	End Function

	Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
		Try
			Return UpdateDataTable(rs)
		Catch Excep As Exception
			Throw LANVOVEXError(Excep, "InsertUpdateRecord", gModuleName)
		End Try
	End Function

	Public Function GetList(ByVal intListOpt As myListOptions, ByVal TrnType As TransactionTypeEnum) As DataTable
		Try
			Dim strCriteria As String = ""
			Dim strQuery As String = ""
			Dim dt As New DataTable

			' A TrnType other than these three leaves strCriteria empty, so no cash, clearing or
			' transfer flag filter is applied.
			Select Case TrnType
				Case TransactionTypeEnum.CASH
					strCriteria = " where Cash = 1"
				Case TransactionTypeEnum.CLEARING
					strCriteria = " where Clearing = 1"
				Case TransactionTypeEnum.Transfer
					strCriteria = " where Transfer = 1"
			End Select

			Select Case intListOpt
				Case myListOptions.Code_Only
					strQuery = "Select Code from TRANSACTIONTYPE" & strCriteria
				Case myListOptions.listCodeName
					strQuery = "Select Code,Name from TRANSACTIONTYPE" & strCriteria
				Case myListOptions.listAll
					strQuery = "Select code,name,cash,clearing,transfer,adviceflag from TRANSACTIONTYPE" & strCriteria
			End Select


			' The code range is joined with And or Where depending on whether a flag filter
			' exists. For example, CASH with listCodeName gives "Select Code,Name from
			' TRANSACTIONTYPE where Cash = 1 And (Code<=26 Or Code=30) Order By Code".
			If strCriteria <> "" Then
				strQuery = strQuery + " And (Code<=26 Or Code=30) Order By Code"
			Else
				strQuery = strQuery + " Where (Code<=26 Or Code=30) Order By Code"
			End If

			dt = OpenDataTable(strQuery, TABLENAME)
			' An empty result comes back as Nothing rather than an empty table, so callers must
			' test for Nothing.
			If dt.Rows.Count = 0 Then
				Return Nothing
			Else
				Return dt
			End If
		Catch Excep As Exception
			Throw LANVOVEXError(Excep, "GetList", gModuleName)
		End Try
	End Function

#End Region

End Class
