Public Class dCustomerDefaultValues
    Inherits DataCommon

    '=========================================================================================================
    'Indent Level : 1
    'Is Major : Y
    'Note : This class is used for to Save Base Type KYC Parameters like Rent Agreement,life insurance Agreement
    'Note : This function retrieve the records from table CustomerDefaultValues
    'Arguments : All fields of the CustomerDefaultValues table
    'Created On : 05-06-2008

    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerDefaultValues"
    Const TableName As String = "CustomerDefaultValues"

    Public Function GetRecord(ByVal pCustBaseType As Short) As DataTable
        'Note : This function retrieve the records from table CustomerDefaultValues for selected Customer Base Type
        'Arguments : Customer Base Type
        'Created On : 05-06-2008
        Dim strSql As String

        Try
            ' Returns an empty table when the base type has no saved values.
            strSql = dbHelper.GetSelectQuery(TableName) & " where CustBaseType = " & pCustBaseType

            Return OpenDataTable(strSql, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        'Note : This function Insert/update records in the table CustomerDefaultValues
        'Arguments : All fields of the CustomerDefaultValues table
        'Created On : 05-06-2008
        Try
            ' Rows are saved by row state. No key is generated here, so key columns must be set by
            ' the caller.
            Return UpdateDataTable(dt, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class
