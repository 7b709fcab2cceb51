''' <summary>
''' Reads and saves a customer's CustomerDelChnls rows, selected by the code column.
''' </summary>
Public Class dCustomerDelChnls
    Inherits DataCommon

#Region "Declarations"

    Const TableName As String = "CustomerDelChnls"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerDelChnls"

#End Region
#Region "Public Methods"

    ''' <summary>
    ''' A caller-supplied sQuery is run as given. When it is blank, the built query is written back
    ''' through the ByRef argument so the caller sees what ran.
    ''' </summary>
    Public Function GetRecord(ByVal pCustId As Short, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where code = " & pCustId
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

#End Region

End Class
