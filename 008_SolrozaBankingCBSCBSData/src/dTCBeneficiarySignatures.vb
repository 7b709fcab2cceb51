' Reads beneficiary signature rows, either one row by AutoNo or all rows for one BeneficiaryCode,
' and saves signature changes. InsertUpdateRecord numbers new rows before it calls
' UpdateDataTable, so the keys are in place when the rows are written.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dTCBeneficiarySignatures
	Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTCBeneficiarySignatures"

	Protected Const TableName As String = "TCBeneficiarySignatures"

	Public Function GetRecordByAutoNo(ByVal pAutoNo As Integer) As DataTable
		Try
            Dim nSQLString As String

            nSQLString = "Select " & dbHelper.GetFieldNames(TableName) & " from TCBeneficiarySignatures where AutoNo = " & pAutoNo

            GetRecordByAutoNo = OpenDataTable(nSQLString, TableName, True)
        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "GetRecordByAutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByBenefNo(ByVal pBenefCode As Integer) As DataTable
        Try
            Dim nSQLString As String

            ' Can return several rows, one for each signature stored against the beneficiary code.
            nSQLString = "Select " & dbHelper.GetFieldNames(TableName) & " from TCBeneficiarySignatures where BeneficiaryCode = " & pBenefCode

            GetRecordByBenefNo = OpenDataTable(nSQLString, TableName, True)
        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim nCode As Double
            Dim nDataRow As DataRow

            ' GetNextAutoNo supplies the first value for the AutoNo column, and each Added row
            ' takes the next value in turn. Three new rows starting at 10 get 10, 11 and 12, while
            ' other rows keep the AutoNo they already have.
            nCode = GetNextAutoNo(TableName, "AutoNo")
            For Each nDataRow In rs.Rows
                If nDataRow.RowState = DataRowState.Added Then
                    nDataRow("AutoNo") = nCode
                    nCode = nCode + 1
                End If
            Next

            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


End Class
