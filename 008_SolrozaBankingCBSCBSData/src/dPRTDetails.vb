Public Class dPRTDetails
    Inherits DataCommon
#Region " Routine declarations "
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPRTDetails"
#End Region
#Region " Table information "
    Protected Const TableName As String = "PRTDetails"
#End Region
#Region " Field delimiters "
#End Region
#Region " Routine definitions "

    'Description:   Returns all or some records from the PRTDetails table
    '               in a recordset object. If the sQuery parameter is not
    '               passed then the record with the given code is returned.
    Public Function GetRecord(ByRef lgCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim lsSQL As String
            If IsNothing(sQuery) Then
                lsSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from PRTDetails where code = " & lgCode
            Else
                lsSQL = CStr(sQuery)
            End If
            GetRecord = OpenDataTable(lsSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    'Description:   This function is used for inserting and updating
    '               records of the [PRTDetails] table.
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim ldNextCodeNo As Double = GetNextCodeNo(TableName)
            For Each NewDataRow As DataRow In rs.Rows
                If NewDataRow.RowState = DataRowState.Added Then
                    NewDataRow("Code") = ldNextCodeNo
                    ldNextCodeNo = ldNextCodeNo + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    'Description: This function is used to open the recordset using
    '              string by the GetRecordsetByQuery from the  table.
    Public Function GetRecordsetByQuery(ByVal strSQL As String) As DataTable
        Try
            GetRecordsetByQuery = OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsetByQuery", gModuleName)
        End Try
    End Function
    Public Function GetList() As Object
        Try
            Dim sqlstr As String = "Select " & dbHelper.GetFieldNames(TableName) & " from PRTDetails"
            GetList = OpenDataTable(sqlstr, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

#End Region
End Class
