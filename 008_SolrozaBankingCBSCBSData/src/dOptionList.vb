' Reads OptionList rows by code or by program id and saves changes, passing an extra True argument
' to both OpenDataTable and UpdateDataTable.
Option Strict Off
Option Explicit On

Public Class dOptionList
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOptionList"

    Protected Const TableName As String = "OptionList"

    Public Function GetRecord(ByRef OptionCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try

            Dim lQuery As String
            ' A supplied sQuery replaces the code lookup entirely, and OptionCode is then ignored.
            If IsNothing(sQuery) = True Then
                lQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from OptionList where code = " & OptionCode
            Else
                lQuery = sQuery
            End If

            Return OpenDataTable(lQuery, TableName,True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetRecordByProgID(ByRef ProgID As Integer) As DataTable
        Try

            Dim lQuery As String
            ' Unlike GetRecord there is no query override; every row with the given progid is
            ' returned.
            lQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from OptionList where progid = " & ProgID
            Return OpenDataTable(lQuery, TableName,True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByProgID", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try

            ' The True flag is passed on to UpdateDataTable unchanged; no keys are assigned here,
            ' so added rows must arrive with their code set.
            Return UpdateDataTable(rs,true)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
