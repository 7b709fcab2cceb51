' Reads and saves DepositTransactions rows for a branch, transaction date and TD batch number,
' optionally narrowed to one account and deposit number. Both readers let a non-blank sQuery
' replace the generated filter and pass the caller's dt, or Nothing, on to OpenDataTable.
' InsertUpdateRecord hands the edited table straight to UpdateDataTable without assigning any
' keys.
Imports System.Data
Imports Solroza.Banking.CBS.Enums


Public Class dDepositTransactions

    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDepositTransactions"

    Protected Const TableName As String = "DepositTransactions"

    ''' <summary>
    ''' A non-blank sQuery replaces the batch filter, and the key arguments are then ignored.
    ''' Passing Nothing for sQuery makes Trim throw, and the error is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchId As Integer, ByVal pTrnDate As Date, ByVal pTDBatchNumber As Integer,
                                Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable


        Try
            Dim sQry As String
            If sQuery.Trim = "" Then
                ' The date is rendered with GetDateStringForSQL and quoted, while branch and batch
                ' numbers are concatenated unquoted.
                sQry = dbHelper.GetSelectQuery(TableName) & " Where BranchCode=" & pBranchId & " And TrnDate='" _
                    & GetDateStringForSQL(pTrnDate) & "' And TDBatchNumber=" & pTDBatchNumber
            Else
                sQry = sQuery
            End If
            GetRecord = OpenDataTable(sQry, dt, TableName)


        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Adds acno and depositNumber to the same batch filter GetRecord builds. A non-blank sQuery
    ''' replaces the whole query here too, and a Nothing sQuery makes Trim throw.
    ''' </summary>
    Public Function GetRecordByDepAcNo(ByVal pBranchId As Integer, ByVal pTrnDate As Date, ByVal pTDBatchNumber As Integer,
                               ByVal pAcno As Double, ByVal pDepNo As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable


        Try
            Dim sQry As String
            If sQuery.Trim = "" Then
                sQry = dbHelper.GetSelectQuery(TableName) & " Where BranchCode=" & pBranchId & " And TrnDate='" _
                    & GetDateStringForSQL(pTrnDate) & "' And TDBatchNumber=" & pTDBatchNumber
                sQry += " and acno = " & pAcno & " and depositNumber = " & pDepNo
            Else
                sQry = sQuery
            End If
            GetRecordByDepAcNo = OpenDataTable(sQry, dt, TableName)


        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecordByDepAcNo", gModuleName)
        End Try

    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try
            ' Rows must already carry their branch, date and batch keys, since nothing is numbered
            ' here.
            InsertUpdateRecord = UpdateDataTable(dt)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        End Try


    End Function


End Class
