' Loads and saves rows of the States table. Lookups go by code or by a caller-supplied query, and
' new rows get sequential codes before being saved. Lists come from a stored procedure on SQL
' Server or from inline queries on Oracle. A further list joins each state to its English country
' description.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Public Class dStates
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dStates"
    Protected Const TableName As String = "States"

    ''' <summary>
    ''' A supplied sQuery replaces the code lookup entirely.
    ''' </summary>
    Public Function GetRecord(ByRef pStateCode As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim strSQL As String
        Try
            If IsNothing(sQuery) = True Then
                strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from States where code = " & pStateCode

            Else
                strSQL = sQuery
            End If
            GetRecord = OpenDataTable(strSQL, TableName, True)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName, True)

        End Try
    End Function


    ''' <summary>
    ''' GetNextCodeNo is called once, and each Added row takes the next value in turn. If it returns
    ''' 12, two new rows get codes 12 and 13. Existing rows keep their codes.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim dr As DataRow
        Dim nextCode As Double

        Try

            nextCode = GetNextCodeNo(TableName)
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Code") = nextCode
                    nextCode = nextCode + 1
                End If
            Next

            InsertUpdateRecord = UpdateDataTable(rs, True)

        Catch exp As Exception

            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName, True)

        End Try
    End Function


    Public Function GetList(ByRef intListOpt As Enums.EnumClass.myListOptions) As DataTable
        Dim strSQL As String
        Dim rs As DataTable

        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                ' The list option is passed to the stored procedure as a single TinyInt parameter,
                ' @Option.
                rs = RunSPReturnRS("State_GetList", New Object(0) {New Object() {"@Option", OleDbType.TinyInt, 2, intListOpt}})
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' On Oracle, only the Code option returns codes alone, sorted by code. Every other
                ' option returns code with the trimmed name, sorted by name.
                If intListOpt = Enums.EnumClass.myListOptions.Code Then
                    strSQL = "select Code from States order by code"
                    rs = OpenDataTable(strSQL, TableName, True)

                Else
                    strSQL = "select Code, ltrim(rtrim(Name)) as Name from States order by name"
                    rs = OpenDataTable(strSQL, TableName, True)
                End If
            End If
            Return rs
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName, True)

        End Try
    End Function


    Public Function GetListWithCountryNames() As DataTable
        Dim retDs As DataTable

        Try
            ' UPPER makes the language match case-insensitive. A state is left out if its country
            ' has no row whose language is EN-US.
            Dim strSQL As String = "select s.Code, s.Name,s.NameLocal,s.Countrycode,co.Descr as CountryName,s.ShortName from States S, country co where s.Countrycode=co.Code and UPPER(co.Langid)='EN-US' order by s.name"
            retDs = OpenDataTable(strSQL, "", True)
            Return retDs
        Catch exp As Exception

            Throw LANVOVEXError(exp, "GetListWithCountryNames", gModuleName, True)

        End Try
    End Function

End Class
