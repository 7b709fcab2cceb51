''' <summary>
''' Maintains the PPOControl code table. GetRecord reads one row by Code or runs a caller's query,
''' GetAutoNo proposes the next Code, InsertUpdateRecord saves an edited DataTable, GetList returns
''' the active rows, and DeleteRecord marks a row deleted. Deletion is a status change rather than a
''' row removal. Because GetList returns only rows whose Status is 1, a row marked 9 drops out of
''' the list but can still be read through GetRecord.
''' </summary>
Public Class dPPOControl
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPPOControl"

    Private Const TableName As String = "PPOControl"

    Public Function GetRecord(ByVal Code As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim lsSQL As String
            If IsNothing(sQuery) Then
                lsSQL = "select " & dbHelper.GetFieldNames(TableName) & " from PPOControl where  Code = " & Code
            Else
                lsSQL = CStr(sQuery)
            End If
            GetRecord = OpenDataTable(lsSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function GetAutoNo() As Integer
        Try
            Dim sqlstr As String = ""
            Dim rsRet As New DataTable

            ' With no rows, MAX(Code) is null and is replaced by 0, so the first code is 1. With
            ' codes 1 to 7, it returns 8.
            sqlstr = " select " & GetIsNullForSQL() & "(max(Code),0)+1 as Code from PPOControl "

            rsRet = OpenDataTable(sqlstr, TableName)
            GetAutoNo = Val(rsRet.Rows(0).Item("Code"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName)
        End Try
    End Function
    Public Function GetList() As DataTable
        Try
            Dim sqlstr As String = "select " & dbHelper.GetFieldNames(TableName) & " from PPOControl where " & _
                                   GetIsNullForSQL() & "(status,0) = 1"
            GetList = OpenDataTable(sqlstr, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function DeleteRecord(ByVal pcode As Integer) As Boolean

        Try
            Dim SqlStr As String = ""
            ' Status 9 marks the row as deleted. True is returned once ExecuteQuery completes
            ' without throwing.
            SqlStr = "update ppocontrol set status = 9 where code = " & pcode & " "

            ExecuteQuery(SqlStr)

            DeleteRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try

    End Function

End Class
