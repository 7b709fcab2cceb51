' Reads and saves consortium meeting detail rows, found either by their Auto key or by account
' number. Only on Oracle does InsertUpdateRecord give added rows their Auto numbers, and on every
' database UpdateDataTable then writes the table.
Option Explicit On
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Imports Functions.Solroza.Banking.CBS.Functions
Public Class dConsortiumMeetingDtl
    Inherits DataCommon

    Private Const TableName As String = "ConsortiumMeetingDtl"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.d" & TableName

    ''' <summary>
    ''' A non-blank sQuery is run as given. Because sQuery is ByVal, a query built here is not
    ''' returned to the caller.
    ''' </summary>
    Public Function GetRecord(ByVal Auto As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = " select * from ConsortiumMeetingDtl where auto = " & Auto
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' On Oracle, Added rows take consecutive Auto values from GetNextAutoNo onward, while modified
    ''' and deleted rows keep theirs. A start of 12 numbers three new rows 12, 13 and 14. Other
    ''' databases skip the numbering, and UpdateDataTable's result is returned either way.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim iAuto As Integer
        Try
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                iAuto = GetNextAutoNo(TableName)
                For Each dr As DataRow In dt.Rows
                    If dr.RowState = DataRowState.Added Then
                        dr("Auto") = iAuto
                        iAuto = iAuto + 1
                    End If
                Next
            End If
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' pAcno is a Double and is put into the SQL text as a number, without quotes.
    ''' </summary>
    Public Function GetList(ByVal pAcno As Double) As DataTable
        Try
            Dim sSql As String
            ' Meeting rows of the given account are returned, ordered by Auto.
            sSql = "Select * from ConsortiumMeetingDtl where Acno = " & pAcno & " order by Auto"

            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

End Class
