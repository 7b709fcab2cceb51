' Reads and saves vault balance rows through the DataCommon helpers, wrapping any failure with
' LANVOVEXError.
Imports System.Data
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums

Public Class dVaultBalances
	Inherits DataCommon 
	Const TableName As String = "VaultBalances"
	Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dVaultBalances"

    Public Function GetRecord(ByVal pVaultCode As Int32) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim strSQL As String
            ' VaultCode is an integer, so it goes into the SQL unquoted and the result holds the
            ' rows for that one vault.
            strSQL = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE VaultCode={1}", TableName, pVaultCode)
            dt = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

        Return dt
    End Function

    ''' <summary>
    ''' Unlike the VAT pattern save, no key is assigned here, so added rows reach UpdateDataTable
    ''' with whatever VaultCode the caller set.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As System.Data.DataTable) As Boolean
        Dim bResult As Boolean = False
        Try
            bResult = UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

        Return bResult
    End Function

End Class
