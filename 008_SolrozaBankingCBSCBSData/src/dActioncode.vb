''' <summary>
''' Reads and saves rows of the Actioncode table through the shared DataCommon helpers. Each query
''' is built as SQL text and run with OpenDataTable, and the resulting DataTable goes back to the
''' caller, who edits it and passes it to InsertUpdateRecord for saving. AutoNo proposes the next
''' code as one above the current maximum. Every method catches any failure and throws the exception
''' returned by LANVOVEXError, tagged with the method name and this class's module name.
''' </summary>
Public Class dActioncode
    Inherits DataCommon
#Region " Constants "
    Private Const TableName As String = "Actioncode"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dActioncode"
#End Region
    Public Function GetRecord(ByRef pCode As Short, Optional ByRef sQuery As String = "") As DataTable
        Dim rs As New DataTable
        Try
            ' A blank or whitespace-only sQuery falls back to the lookup by code. Because sQuery
            ' is ByRef, the caller's variable then holds the query that was built.
            If sQuery.Trim = "" Then
                sQuery = "Select * from Actioncode where code = " & pCode
            End If
            rs = OpenDataTable(sQuery, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetList() As DataTable
        Try
            Dim sQuery As String
            sQuery = " Select * from Actioncode order by code "
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function AutoNo() As Integer
        Try
            Dim dt As New DataTable
            Dim sQuery As String = "Select max(Code)+1 from Actioncode "
            dt = OpenDataTable(sQuery, TableName, True)
            Return Val(dt.Rows(0)(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        End Try
    End Function
    Public Function GetRangeOfRecords(ByVal pStartcode As Integer, ByVal pEndcode As Integer) As DataTable
        Try
            Dim sQuery As String
            ' BETWEEN includes both ends, so 5 and 8 return the rows with codes 5, 6, 7 and 8.
            sQuery = " Select * from Actioncode " & _
            " where code between  " & pStartcode & " and  " & pEndcode
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRangeOfRecords", gModuleName, True)
        End Try
    End Function

End Class
