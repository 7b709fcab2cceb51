' Reads and saves per-currency cash-in-transit settings and totals the current day's
' cash-in-transit amounts, building SQL text that differs between Oracle and other databases.
' Currency codes are passed through SqlText before being placed inside quoted literals, and most
' lookups compare trimmed, upper-cased codes. Every method rethrows failures wrapped by
' LANVOVEXError.
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dCashInTransitParameter
    Inherits DataCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCashInTransitParameter"
    Private Const TableName As String = "CashInTransitParameter"
    '-----------------------------------------------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()
    End Sub
    '----------------------------------------------------------------------------------------------------------------
    Private Shared Function SqlText(ByVal pValue As String) As String
        If pValue Is Nothing Then Return pValue
        Return pValue.Replace("'", "''")
    End Function
    '----------------------------------------------------------------------------------------------------------------
    Public Function GetRecord(ByVal pCurrencyCode As String, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim tSql As String

            ' A caller-supplied sQuery is run verbatim and pCurrencyCode is then ignored.
            If (IsNothing(sQuery)) Then

                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Oracle lacks TOP, so the select is wrapped and limited with rowNum < 2 to
                    ' return at most one row; this branch trims and upper-cases the code, while
                    ' the other branch compares it as given.
                    tSql = "select * from (" & dbHelper.GetSelectQuery(TableName) & " where UPPER(CurrencyCode)='" & SqlText(pCurrencyCode.Trim().ToUpper()) & "') where rowNum < 2 "
                Else
                    tSql = "Select TOP 1 " & dbHelper.GetFieldNames(TableName) & _
                        " From CashInTransitParameter where CurrencyCode='" & SqlText(pCurrencyCode) & "'"
                End If

            Else
                tSql = sQuery
            End If

            Return OpenDataTable(tSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    '-----------------------------------------------------------------------------------------------------------------
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Dim lnAutoStamp As Long = 0

        Try
            ' The row count is used as a Boolean, so any nonzero count enters; only the first row
            ' is examined.
            If rs.Rows.Count Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' On Oracle a newly added first row takes its Auto key from the sequence
                    ' before saving; on other databases Auto is left as the caller set it.
                    If rs.Rows(0).RowState = DataRowState.Added Then
                        lnAutoStamp = GetNextSequenceValue("SEQ_CASHINTRANSITPARAMETER")
                        rs.Rows(0)("Auto") = lnAutoStamp
                    End If
                End If
            End If
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    '---------------------------------------------------------------------------------------------------------------
    Public Function GetTransactionLimit(ByVal pCurrencyCode As String) As Double
        Try
            Dim tSql As String = "Select TransactionLimit from CashInTransitParameter where UPPER(CurrencyCode)='" _
                & SqlText(pCurrencyCode.Trim().ToUpper()) & "'"
            ' The scalar result is implicitly converted to Double on return.
            Return ExecuteScalar(tSql, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTransactionLimit", gModuleName, True)
        End Try
    End Function
    '----------------------------------------------------------------------------------------------------------------
    Public Function GetInsuranceLimit(ByVal pCurrencyCode As String) As Double
        Try
            Dim tSql As String = "Select InsuranceLimit from CashInTransitParameter where UPPER(CurrencyCode)='" _
                & SqlText(pCurrencyCode.Trim().ToUpper()) & "'"
            Return ExecuteScalar(tSql, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInsuranceLimit", gModuleName, True)
        End Try
    End Function
    '----------------------------------------------------------------------------------------------------------------
    Public Function GetTotalCashTransitForDate(ByVal pCurrencyCode As String) As Double
        Try
            ' The total is restricted to the bank working date rather than the machine date.
            Dim tDate As Date = getBankWorkingDate()
            ' The inner null-replacement treats null amounts as 0 and the outer one turns an empty
            ' sum into 0, e.g. amounts 100, null and 50 give 150, and no matching rows give 0.
            Dim tSql As String = "select " & GetIsNullForSQL() & "(sum(" & GetIsNullForSQL() & "(amount,0)),0) as TotalAmount from trncashintransit where trndate='" _
                & GetDateStringForSQL(tDate, False) & "' and UPPER(CurrencyCode)='" & SqlText(pCurrencyCode.Trim().ToUpper()) & "'"
            Return ExecuteScalar(tSql, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalCashTransitForDate", gModuleName, True)
        End Try
    End Function
    '---------------------------------------------------------------------------------------------------------------
End Class
