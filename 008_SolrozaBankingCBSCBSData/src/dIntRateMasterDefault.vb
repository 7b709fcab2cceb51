' Reads and saves per-account default interest rate rows in IntRateMasterDefault, chosen by
' account number and rate type, rethrowing failures through LANVOVEXError with gModuleName.
Imports Solroza.Banking.CBS.Enums.EnumClass


Public Class dIntRateMasterDefault
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIntRateMasterDefault"

    Protected Const TableName As String = "IntRateMasterDefault"

    ''' <summary>
    ''' Unlike the dated lookup in dIntRateMaster, there is no date filter, so all rows for the
    ''' account and rate type come back. A supplied sQuery replaces the generated text and the other
    ''' arguments are then ignored.
    ''' </summary>
    Public Function GetRecord(ByVal dblAcNo As Double, ByVal intRtTp As InterestRateTypeEnum, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSql As String
            If IsNothing(sQuery) Then
                sSql = "Select " & dbHelper.GetFieldNames(TableName) & " from IntRateMasterDefault where acno=" & dblAcNo & " and ratetype=" & intRtTp
            Else
                sSql = sQuery
            End If
            Return OpenDataTable(sSql, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
