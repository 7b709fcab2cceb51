' Reads and saves the CurrWiseBranchDtl rows for one branch and currency through the DataCommon
' helpers. GetRecord builds a filtered select unless the caller passes a ready query, and
' InsertUpdateRecord hands the edited table back to UpdateDataTable.
Imports System.Data
Imports System.Data.OracleClient

Public Class dCurrWiseBranchDtl
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCurrWiseBranchDtl"
    Protected Const TableName As String = "CurrWiseBranchDtl"

    Public Function GetRecord(ByVal pBrCode As Int32, ByVal pCurr As String, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim strQuery As String

        Try
            If IsNothing(sQuery) Then
                ' The currency matches case-insensitively because both sides are upper-cased, and
                ' single quotes in pCurr are doubled so they stay inside the SQL literal.
                strQuery = dbHelper.GetSelectQuery(TableName) & " where BranchCode = " & pBrCode & _
                               "  and UPPER(CurrencyCode) = '" & pCurr.ToUpper.Replace("'", "''") & "'"
            Else
                strQuery = CStr(sQuery)
            End If
            Dim MainTbl As DataTable = OpenDataTable(strQuery, TableName, True)
            Return MainTbl
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Failures are rethrown with error detail, as in GetRecord.
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
