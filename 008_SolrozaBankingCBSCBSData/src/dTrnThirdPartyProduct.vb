' Reads and saves TrnThirdPartyProduct rows keyed by branch code, transaction date and auto
' number, using the DataCommon helpers.
Imports Solroza.Banking.CBS.Enums

Public Class dTrnThirdPartyProduct
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnThirdPartyProduct"

    Protected Const TableName As String = "TrnThirdPartyProduct"

    ''' <summary>
    ''' pTrnDate must be convertible by CDate. Otherwise CDate throws, and the error comes back
    ''' through LANVOVEXError.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pTrnDate As Object, ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            ' A non-Nothing sQuery replaces the built SELECT entirely, so the key arguments are
            ' then ignored; otherwise the date goes into the quoted literal in
            ' SQLDATEFORMAT(False) form.
            If IsNothing(sQuery) Then
                sSQL = "Select " & dbHelper.GetFieldNames(TableName) & "  from TrnThirdPartyProduct" & _
                " Where BranchCode=" & pBranchCode & " And TrnDate='" & CDate(pTrnDate).ToString(SQLDATEFORMAT(False)) & "' And Auto=" & pAuto
            Else
                sSQL = CStr(sQuery)
            End If
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Unlike dTrnTellerReversals, no auto number is set here; the table goes to
            ' UpdateDataTable with True as given.
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class
