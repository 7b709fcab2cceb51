Public Class dCustomerDefaults
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustTemplateMaster"
    Const TableName As String = "CustomerDefaults"
    'Indent Level : 1
    'Is Major : Y
    'Note : This function retrieve the records from table CustomerDefaults
    'Arguments : All fields of the CustomerDefaults table and Query
    'Created On : 27-02-2008

    Public Function GetRecord(ByVal pTemplateCode As Short, ByVal pCustFieldCode As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sQ As String
        Try
            ' When sQuery is Nothing, the query selects by template and field. Otherwise sQuery
            ' runs as given. The built query is not written back to the caller.
            If IsNothing(sQuery) Then
                sQ = dbHelper.GetSelectQuery(TableName) & " where TemplateID = " & pTemplateCode & " and  CustFieldCode = " & pCustFieldCode & ""
            Else
                sQ = sQuery
            End If
            Return OpenDataTable(sQ, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecord", gModuleName, True)
        End Try
    End Function
    'Indent Level : 1
    'Is Major : Y
    'Note : This function retrieve the records from table CustomerDefaults
    'Arguments : All fields of the CustomerDefaults table and Query
    'Created On : 27-02-2008

    Public Function GetTypRecord(ByVal pTemplateCode As Short, Optional ByRef sQuery As Object = Nothing) As DataTable

        Dim sQ As String
        Try
            If IsNothing(sQuery) Then
                ' Joins each default row of the template to its CustomerFields row, with columns
                ' taken from aliases c and f.
                sQ = " select " & dbHelper.GetFieldNames(TableName, "c") & "," & dbHelper.GetFieldNames("CustomerFields", "f") & _
                     " from CustomerDefaults c,CustomerFields f " & _
                     " where c.CustFieldCode  = f.Code and c.TemplateID =  " & pTemplateCode & " "
            Else
                sQ = sQuery
            End If
            Return OpenDataTable(sQ, TableName, True)
        Catch excp As Exception
            ' As in the other methods, errors are wrapped and raised to the caller.
            Throw LANVOVEXError(excp, "GetTypRecord", gModuleName, True)
        End Try
    End Function
    'Indent Level : 1
    'Is Major : Y
    'Note : This function retrieve the records from table CustomerDefaults
    'Arguments : All fields of the CustomerDefaults table and Query
    'Created On : 27-02-2008

    Public Function GetTypRecordVis(ByVal pTemplateCode As Short, Optional ByRef sQuery As Object = Nothing) As DataTable

        Dim sQ As String
        Try
            If IsNothing(sQuery) Then
                ' Builds the same query as GetTypRecord.
                sQ = " select " & dbHelper.GetFieldNames(TableName, "c") & "," & dbHelper.GetFieldNames("CustomerFields", "f") & _
                     " from CustomerDefaults c,CustomerFields f " & _
                     " where c.CustFieldCode  = f.Code and c.TemplateID =  " & pTemplateCode & " "
            Else
                sQ = sQuery
            End If
            Return OpenDataTable(sQ, TableName, True)
        Catch excp As Exception
            ' Errors are wrapped and raised to the caller, as in GetTypRecord.
            Throw LANVOVEXError(excp, "GetTypRecordVis", gModuleName, True)
        End Try

    End Function
    'Indent Level : 1
    'Is Major : Y
    'Note : This function Insert/update records in the table CustomerDefaults
    'Arguments : All fields of the CustomerDefaults table
    'Created On : 27-02-2008


    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    'Indent Level : 1
    'Is Major : N
    'Note : This function retrieve entire records of the the table CustomerDefaults
    'Created On : 27-02-2008

    Public Function GetList() As DataTable
        Try
            Dim strSql As String
            ' No filter is applied, so every template's defaults are returned.
            strSql = dbHelper.GetSelectQuery(TableName)
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
End Class
