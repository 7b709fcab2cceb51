' Reads beneficiary rows by Code and saves a table of beneficiary changes, giving each newly added
' row its own Code before the save.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dTCBeneficiaryMaster
	Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTCBeneficiaryMaster"

	Protected Const TableName As String = "TCBeneficiaryMaster"

	Public Function GetRecord(ByVal pCode As Integer) As DataTable
		Try
            Dim nSQLString As String
            nSQLString = "Select " & dbHelper.GetFieldNames(TableName) & " from TCBeneficiaryMaster where Code = " & pCode
            GetRecord = OpenDataTable(nSQLString, TableName, True)
        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim nCode As Double
            Dim nDataRow As DataRow
            ' Codes are handed out from GetNextCodeNo in row order, one per Added row, while
            ' modified or deleted rows keep their Code. With a start of 41 and two added rows,
            ' those rows get 41 and 42.
            nCode = GetNextCodeNo(TableName)
            For Each nDataRow In rs.Rows
                If nDataRow.RowState = DataRowState.Added Then
                    nDataRow("Code") = nCode
                    nCode = nCode + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


End Class
