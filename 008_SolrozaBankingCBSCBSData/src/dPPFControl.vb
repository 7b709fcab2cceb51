Public Class dPPFControl
    Inherits DataCommon
#Region " Routine declarations "
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPPFControl"
#End Region
#Region " Table information "
    Protected Const TableName As String = "PPFControl"
#End Region
#Region " Field delimiters "
    Private Const VcFieldDelimiter As String = "^"
    Private Const VcRecordDelimiter As String = "|"
#End Region
#Region " Routine definitions "

    'Description:   Returns all or some records from the PPFControl table
    '               in a recordset object. If the sQuery parameter is not
    '               passed then all records are returned.
    Public Function GetRecord(Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim lsSQL As String
            If IsNothing(sQuery) Then
                lsSQL = "Select " & dbHelper.GetFieldNames(TableName) & IIf(DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle, ",Auto", "") & " from " & TableName & ""
            Else
                lsSQL = sQuery
            End If
            GetRecord = OpenDataTable(lsSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    'Description:   This function is used for inserting and updating
    '               records of the [PPFControl] table.
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                For Each dr As DataRow In rs.Rows
                    If dr.RowState = DataRowState.Added Then
                        dr("Auto") = GetNextSequenceValue("seq_ppfcontrol")
                    End If
                Next
            End If
            InsertUpdateRecord = UpdateDataTable(rs, False)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

#End Region
End Class
