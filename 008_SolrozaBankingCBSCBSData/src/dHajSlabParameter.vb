''' <summary>
''' Reads and saves Haj slab parameters by currency and Haj type. The second GetList overload
''' narrows slabs to those in force on a given date.
''' </summary>
Public Class dHajSlabParameter
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dHajSlabParameter"
    ' Table related Constants
    Protected Const TableName As String = "HajSlabParameter"
    Public Function GetRecord(ByVal CurrencyCode As String, ByVal HajType As String) As DataTable
        Try
            ' HajType is compared exactly as given, while CurrencyCode is compared upper-cased;
            ' quotes are doubled in both.
            Dim sSQL As String = dbHelper.GetSelectQuery(TableName) & " where HajType='" & HajType.Replace("'", "''") & "' and upper(CurrencyCode)='" & CurrencyCode.ToUpper.Replace("'", "''") & "'"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList(ByVal CurrencyCode As String) As DataTable
        Try
            ' Returns every slab for the currency, whatever its type or date range.
            Dim sSQL As String = dbHelper.GetSelectQuery(TableName) & " WHERE  upper(CurrencyCode) = '" & CurrencyCode.ToUpper.Replace("'", "''") & "'"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function


    Public Function GetList(ByVal CurrencyCode As String, ByVal WDate As Date) As DataTable
        Try
            ' Both bounds are inclusive, so a slab whose startdate or enddate equals WDate is
            ' still returned. WDate is written with SQLDATEFORMAT on both sides.
            Dim sSQL As String = dbHelper.GetSelectQuery(TableName) & "  WHERE  upper(CurrencyCode) = '" & CurrencyCode.ToUpper.Replace("'", "''") & _
                                        "' and startdate <='" & WDate.ToString(SQLDATEFORMAT) & _
                                        "' and enddate >='" & WDate.ToString(SQLDATEFORMAT) & "'"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    Public Function DeleteRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Deletion uses the same UpdateDataTable call as saving, so what gets removed depends
            ' on which rows in rs are marked Deleted.
            Return UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function
End Class
