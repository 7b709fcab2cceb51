' Reads and saves rows of the AlertParameterLang table through helpers inherited from DataCommon.
' GetRecord and GetList build SQL by appending the numeric code to the query text and return a
' DataTable. InsertUpdateRecord writes an edited table back through UpdateDataTable. GetNextCode
' derives a new code from the current maximum. Failures are rethrown through LANVOVEXError, tagged
' with gModuleName.
Option Strict On

Public Class dAlertParameterLang
    Inherits DataCommon
#Region "Data Object Implementation"
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAlertParameterLang"
    Protected Const TableName As String = "AlertParameterLang"

    Public Function GetRecord(ByVal Code As Int16, Optional ByRef sQuery As String = Nothing, Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim str As String
            ' A non-blank sQuery is run as given, and Code is then ignored.
            If IsNothing(sQuery) OrElse sQuery.Trim = "" Then
                str = dbHelper.GetSelectQuery(TableName) & " where Code = " & Code
            Else
                str = sQuery
            End If
            Return OpenDataTable(str, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetList(Optional ByVal Code As Int16 = 0) As DataTable
        Dim SQLstr As String = ""
        Try

            SQLstr = " select Code, Descr From AlertParameterLang "
            ' Code 0 means no filter, so every row is returned in Code order.
            If Code <> 0 Then
                SQLstr = SQLstr + " where Code=" & Code
            End If
            SQLstr = SQLstr + " Order by Code "
            Return OpenDataTable(SQLstr, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally

        End Try
    End Function

    Public Function GetNextCode() As Object
        Dim obj As Object
        Dim sqlstr As String
        sqlstr = "SELECT MAX(Code) FROM AlertParameterLang"
        obj = ExecuteScalar(sqlstr)
        ' MAX over an empty table gives DBNull, so the result is 0. Otherwise the result is max
        ' plus one, for example 7 becomes 8, boxed as the Double that Val returns.
        If IsDBNull(obj) Then
            GetNextCode = 0
        Else
            GetNextCode = Val(obj.ToString) + 1
        End If
    End Function
#End Region
End Class
