''' <summary>
''' Reads and saves IncomeTax rows through query and update helpers inherited from DataCommon.
''' GetRecord selects by tax code unless the caller passes a complete query, InsertUpdateRecord
''' writes an edited DataTable back, and GetList returns code and description pairs, optionally
''' filtered by form type. GetRecord and InsertUpdateRecord rethrow errors wrapped by LANVOVEXError.
''' </summary>
Public Class dIncomeTax : Inherits DataCommon
#Region "Declarations"
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIncomeTax"
    Protected Const TableName As String = "IncomeTax"
#End Region
#Region "Income Tax"
    Public Function GetRecord(ByRef TaxCode As Int16, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            ' A supplied sQuery replaces the generated select entirely, so TaxCode is ignored and
            ' the object is turned into the SQL text with CStr.
            If IsNothing(sQuery) Then
                ' The numeric code is appended directly, so TaxCode 5 gives "... where code = 5".
                sSQL = dbHelper.GetSelectQuery(TableName) & " where code = " & TaxCode
            Else
                sSQL = CStr(sQuery)
            End If
            GetRecord = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' pFormType 0 means no filter, so all codes are returned. The exception is not rethrown,
    ''' so a failure returns Nothing instead of raising an error.
    ''' </summary>
    Public Function GetList(Optional ByVal pFormType As Int16 = 0) As DataTable
        Dim rs As DataTable = Nothing
        Try
            Dim sSQL As String = " Select Code,Descr from IncomeTax"
            ' For example, pFormType 2 appends " where formtype = 2".
            If pFormType <> 0 Then
                sSQL = sSQL & " where formtype = " & pFormType
            End If
            rs = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return rs
    End Function
#End Region

End Class
