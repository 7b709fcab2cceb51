' Reads and saves rows of the ClearingBanks table, where a bank row is identified by its city code
' together with its bank code. Lookups build SQL text from those keys and run it through the
' inherited OpenDataTable or ExecuteScalar, and saves pass a DataTable to the inherited
' UpdateDataTable. GetRecord writes the query it builds back into the caller's ByRef sQuery, so
' the same text can be passed again to skip rebuilding it. Each catch passes the exception, the
' method's name and gModuleName to LANVOVEXError and throws the result.
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dClearingBanks
    Inherits DataCommon

    Private Const TableName As String = "ClearingBanks"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dClearingBanks"

    Public Function GetRecord(ByVal CityCode As Integer, ByVal BankID As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' A blank or all-space sQuery means build the query from the keys; anything else is
            ' run exactly as given.
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where  Code = " & BankID & " AND citycode = " & CityCode
            End If
            Return OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    Public Function GetList(ByVal intListOpt As myListOptions, ByVal CityCode As Integer) As DataTable
        Dim sSQL As String
        Dim rs As New DataTable
        Try
            ' Option 1 returns codes only, ordered by code; every other option also returns the
            ' trimmed name and orders by name.
            If intListOpt = 1 Then
                sSQL = "select Code from ClearingBanks Where Citycode=" & CityCode & " order by code"
            Else
                sSQL = "select Code, ltrim(rtrim(Name)) as Name from ClearingBanks Where citycode =" & CityCode & " order by name "
            End If
            rs = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return rs
    End Function
    ' Procedure to get active agents list for the particular city.

    Public Function GetAgentList(ByVal intCityCode As Short) As DataTable
        Try
            ' Selects banks in the city whose agentcode is 0 or NULL, so banks with an agent code
            ' set are left out.
            Return OpenDataTable("select code,name from clearingbanks where citycode=" & intCityCode & " and (agentcode=0 or agentcode is null)", TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAgentList", gModuleName)
        End Try
    End Function

    Public Function CheckDuplicate(ByVal intCityCode As Short, ByRef ClgBankCode As Integer) As Boolean
        Dim lngPrimkey As Integer
        Try
            ' The scalar is converted to Integer, and the result is True only when a code greater
            ' than 0 comes back, so a matching row whose Code is 0 still gives False.
            lngPrimkey = ExecuteScalar("SELECT Code FROM ClearingBanks WHERE CityCode=" & intCityCode & " AND Code=" & ClgBankCode, True)
            If Not IsNothing(lngPrimkey) Then
                If lngPrimkey > 0 Then
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", gModuleName)
        End Try
    End Function
    ' GetBanksListByCityCode for doing Transactions, gives all Banks based on Citycode without any condition.
    Public Function GetBanksListByCityCode(ByVal intCityCode As Short) As DataTable
        Try
            ' Unlike GetAgentList, applies no agent filter and orders by code.
            Return OpenDataTable("select code,name from clearingbanks where citycode=" & intCityCode & " order by code", TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBanksListByCityCode", gModuleName)
        End Try
    End Function

    Public Function GetRecordByCity_BankCode(ByVal intCityCode As Short, ByVal intBkCode As Short) As DataTable
        Dim SQLQuery As String
        Try
            ' Codes arrive as Short, so only values from -32768 to 32767 can be looked up here,
            ' while GetRecord takes Integer codes.
            SQLQuery = dbHelper.GetSelectQuery("clearingbanks") & " where citycode=" & intCityCode & " and code=" & intBkCode

            Return OpenDataTable(SQLQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCity_BankCode", gModuleName)
        End Try
    End Function

    Public Function getSelfClgBankCode() As Integer
        Dim sSQL As String

        Try
            Dim obj As Object
            ' A NULL code becomes 0 through isnull, and a Nothing scalar also returns 0, so
            ' callers read 0 as no self bank code.
            sSQL = "select isnull(code,0) as code from clearingbanks where isselfbank=1"
            obj = ExecuteScalar(sSQL)
            If IsNothing(obj) = True Then
                Return 0
            Else
                Return CInt(obj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getSelfClgBankCode", gModuleName)
        End Try

    End Function
End Class
