''' <summary>
''' Reads and writes DepositMainMap rows through the DataCommon helpers. Single-group reads and
''' deletes are keyed on grpcode, and the full list is ordered by code. Edited tables go back
''' through UpdateDataTable unchanged, and every failure is rethrown via LANVOVEXError tagged with
''' this module's name.
''' </summary>
Public Class Ddepositsubmap
    Inherits DataCommon
    Private Const TableName As String = "DepositMainMap"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.Ddepositsubmap.vb"



    Public Function GetRecord(ByVal code As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try

            Dim sQry As String
            ' A Nothing sQuery builds the grpcode filter. Any other value, even an empty string,
            ' is passed through CStr and run as the whole query, so code is then ignored.
            If IsNothing(sQuery) Then
                sQry = "Select " & dbHelper.GetFieldNames(TableName) & " from " & TableName & " where grpcode = " & code
            Else
                sQry = CStr(sQuery)
            End If
            GetRecord = OpenDataTable(sQry, TableName)


        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try

    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(dt)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        End Try


    End Function

    Public Function DeleteRecord(ByVal code As Integer) As DataTable
        Dim dt As New DataTable

        Try
            Dim sql As String
            ' Removes every row of the group, not a single row.
            sql = "delete from " & TableName & " where grpcode=" & code
            dt = OpenDataTable(sql, TableName)
            Return dt
        Catch exp As Exception
            Throw LANVOVEXError(exp, "DeleteRecord", gModuleName)
        End Try

    End Function
    Public Function GetList() As DataTable
        Try
            Dim sQuery As String
            GetList = Nothing
            sQuery = "select * from DepositMainMap order by code"
            GetList = OpenDataTable(sQuery, TableName)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try
    End Function

End Class
