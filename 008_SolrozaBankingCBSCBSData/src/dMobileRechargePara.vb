' Reads and saves the MobileRechargePara table. GetRecord selects the rows for one currency code,
' and InsertUpdateRecord hands an edited DataTable back to the inherited UpdateDataTable. Both
' rethrow any error through LANVOVEXError, tagged with the method and module name.
Option Strict On
Option Explicit On

''' <summary>
'''     Summary description for dMobileRechargePara.
''' </summary>
Public Class dMobileRechargePara
    Inherits DataCommon

	Private Const TableName As String = "MobileRechargePara"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dMobileRechargePara"

	Public Function GetRecord(ByVal pCurrencyCode As String) As DataTable
		Try
            ' The match ignores case and outer spaces, so " usd " finds a stored "USD". Single
            ' quotes are doubled so the value stays one SQL literal.
            Dim pQuery As String = dbHelper.GetSelectQuery(TableName) & " where UPPER(CurrencyCode)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "'"
			Return OpenDataTable(pQuery, TableName, True)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
		End Try
	End Function

	Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
		Try
			Return UpdateDataTable(dt, True)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
		End Try
	End Function

End Class
