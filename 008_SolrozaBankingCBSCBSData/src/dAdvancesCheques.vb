' Reads and saves rows of the AdvanceCheques table for an account. The three readers differ only
' in the WHERE clause they build: date and cheque number, transaction type, or cheque number
' alone. Each reader lets a caller pass its own query in sQuery instead. All of them load through
' OpenDataTable with the optional dt, and InsertUpdateRecord hands the table to UpdateDataTable.
' Failures are rethrown through LANVOVEXError.
Option Strict Off
Imports System.Data.OracleClient


Public Class dAdvancesCheques
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAdvancesCheques"
    Protected Const TableName As String = "AdvanceCheques"

    ''' <summary>
    ''' The row is found by acno, trndate and chequeno. TrnDate goes through CDate, so a value that
    ''' is not a date throws, wrapped by LANVOVEXError.
    ''' </summary>
    Public Function GetRecord(ByRef AcNo As Double, ByRef TrnDate As Object, ByRef CheqNo As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strSQL As String
        Try
            ' When sQuery holds text it is run unchanged, and AcNo, TrnDate and CheqNo are not
            ' used.
            If sQuery.Trim = "" Then
                strSQL = GetSelectQuery("advancecheques") & " where acno=" & AcNo & " and trndate='" & CDate(TrnDate).ToString(SQLDATEFORMAT) & "' and chequeno=" & CheqNo
            Else
                strSQL = sQuery
            End If
            GetRecord = OpenDataTable(strSQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns every cheque row of the account with the given trntype; a blank sQuery builds that
    ''' filter and any other text replaces it.
    ''' </summary>
    Public Function GetListByTrnType(ByRef AcNo As Double, ByRef TrnType As Short, Optional ByRef sQuery As String = "", Optional ByVal dt As System.Data.DataTable = Nothing) As DataTable
        Dim strSQL As String
        Try
            If sQuery.Trim = "" Then
                strSQL = GetSelectQuery("advancecheques") & " where acno=" & AcNo & " and trntype=" & TrnType
            Else
                strSQL = sQuery
            End If
            GetListByTrnType = OpenDataTable(strSQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByTrnType", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Matches on account and cheque number only, so rows for the same cheque on different dates
    ''' all come back, unlike GetRecord, which also filters on trndate.
    ''' </summary>
    Public Function GetRecordByCheqNo(ByRef AcNo As Double, ByRef CheqNo As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As System.Data.DataTable = Nothing) As DataTable
        Dim strSQL As String
        Try
            If sQuery.Trim = "" Then
                strSQL = GetSelectQuery("advancecheques") & " where acno=" & AcNo & " and chequeno=" & CheqNo
            Else
                strSQL = sQuery
            End If
            GetRecordByCheqNo = OpenDataTable(strSQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCheqNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' No Auto value is assigned here; the table goes to UpdateDataTable exactly as the caller left
    ''' it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

End Class
