''' <summary>
''' Reads and saves ProductStatus rows, which are keyed by a numeric code within a branch. GetRecord
''' runs a caller's query as given when one is passed, and InsertUpdateRecord hands an edited table
''' to UpdateDataTable.
''' </summary>
Public Class dProductStatus
    Inherits DataCommon

#Region " Routine declarations "
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dProductStatus"
#End Region
#Region " Table information "
    Protected Const TableName As String = "ProductStatus"
#End Region
#Region " Field delimiters "
#End Region
#Region " Routine definitions "

    Public Function GetRecord(ByVal pCode As String, ByVal pBranchCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim lsSQL As String
            If IsNothing(sQuery) Then
                ' The code is parsed as a decimal in the invariant culture and written back, so
                ' only numeric text reaches the query. For example, " 42 " becomes 42, while "abc"
                ' raises a FormatException that is rethrown through LANVOVEXError.
                Dim lsCode As String = Decimal.Parse(pCode, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
                lsSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from ProductStatus where code = " & lsCode & " and BranchCode =" & pBranchCode
            Else
                lsSQL = CStr(sQuery)
            End If
            GetRecord = OpenDataTable(lsSQL, TableName)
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
#End Region
End Class
