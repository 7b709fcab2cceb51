' Reads and saves SecurityNature code rows, with column lists supplied by dbHelper.GetFieldNames.
' GetRecord fetches one code in any language, and GetList returns only the en-US rows, ordered by
' code. CheckDuplicate reuses GetRecord to test whether a code is already taken.
Option Strict Off
Option Explicit On 

Public Class dSecurityNature : Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSecurityNature"
    Protected Const TableName As String = "SecurityNature"

    Public Function GetRecord(ByVal intCode As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSQLSt As String

        Try
            ' With no sQuery, the lookup is built from the code; any supplied query is run as is.
            If IsNothing(sQuery) Then
                sSQLSt = "Select " & dbHelper.GetFieldNames(TableName) & " from SecurityNature where code = " & intCode
            Else
                sSQLSt = sQuery
            End If
            GetRecord = OpenDataTable(sSQLSt, TableName, True)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal intFrom As Short, ByVal intTo As Short, ByVal blnAll As Boolean) As DataTable
        Dim sSQLSt As String

        Try
            ' BETWEEN is inclusive, so a range of 3 to 5 returns codes 3, 4 and 5. When blnAll is
            ' set, the range arguments are ignored. Both branches list only rows whose LangId is
            ' en-US.
            If Not blnAll Then
                sSQLSt = "select " & dbHelper.GetFieldNames(TableName) & " from SecurityNature where code between " & intFrom & " and " & intTo & " and LangId = 'en-US'  order by code"
            Else
                sSQLSt = "select " & dbHelper.GetFieldNames(TableName) & " from SecurityNature where LangId = 'en-US'  order by code"
            End If
            GetList = OpenDataTable(sSQLSt, TableName, True)
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function CheckDuplicate(ByVal intCode As Short) As Boolean
        Dim rsSecNature As DataTable

        Try
            ' GetRecord has no LangId filter, so a code present only in another language still
            ' counts as a duplicate.
            rsSecNature = GetRecord(intCode)
            If rsSecNature.Rows.Count > 0 Then
                CheckDuplicate = True
                Exit Function
            End If
            CheckDuplicate = False
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", gModuleName, True)
        End Try
    End Function
End Class
