' Reads and saves rows of the cashflowparameter table, one row by code or every row in code order.
' Failures are rethrown through basGen.LANVOVEXError.
Option Strict Off
Option Explicit On

Public Class dcashflowparameter
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dcashflowparameter"
    Protected Const TableName As String = "cashflowparameter"

    ''' <summary>
    ''' The row is chosen by code alone, taken from intInsuraceType. A non-Nothing sQuery replaces
    ''' the default query and is run as given.
    ''' </summary>
    Public Function GetRecord(ByVal intInsuraceType As Integer, ByVal dtDueDate As Date, Optional ByRef sQuery As Object = Nothing) As DataTable

        Dim qurstring As String

        Try

            If IsNothing(sQuery) = True Then
                qurstring = dbHelper.GetSelectQuery(TableName) & " where code = " & intInsuraceType
            Else
                qurstring = sQuery
            End If

            Return OpenDataTable(qurstring, TableName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Dim dr As DataRow

        Try

            For Each dr In rs.Rows
            Next

            ' Rows are saved through UpdateDataTable; no key is assigned here beforehand.
            Return UpdateDataTable(rs)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    Public Function GetList() As DataTable

        Dim qurstring As String
        Try

            qurstring = "select " & dbHelper.GetFieldNames(TableName) & " from cashflowparameter order by code"

            Return OpenDataTable(qurstring, TableName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListUser", gModuleName)
        End Try

    End Function

End Class
