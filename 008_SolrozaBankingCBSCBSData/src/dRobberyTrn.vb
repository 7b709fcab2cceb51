' Reads and maintains robbery transaction records. GetRecord loads a row by Auto, GetList returns
' every row not marked Status 9, and GetAutoNo works out the next Auto from the table's current
' maximum. PassReject sets the status on every row that matches a transaction date and its daily
' and cashier references.
Imports System
Imports System.Data
Imports Solroza.Banking.CBS.Enums

Public Class dRobberyTrn : Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRobberyTrn"
    Protected Const TableName As String = "RobberyTrn"

    Public Function GetRecord(ByVal pCode As Integer) As DataTable
        Dim rs As DataTable
        Try
            Dim sQuery As String = "Select " & dbHelper.GetFieldNames(TableName) & "  from RobberyTrn where Auto=" & pCode
            rs = OpenDataTable(sQuery, TableName, True)
            Return rs
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim bRet As Boolean = UpdateDataTable(rs, True)
            Return bRet
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim sQuery As String
            Dim rsData As DataTable
            ' GetIsNullForSQL supplies the database's null-replacement function. A null status
            ' therefore counts as 0 and such rows are kept.
            sQuery = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM  RobberyTrn where " & GetIsNullForSQL() & "(status,0)<>9"
            rsData = OpenDataTable(sQuery, TableName, True)
            Return rsData
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        Try
            Dim sQuery As String
            Dim rs As DataTable

            ' MAX on an empty table is null, which the check below turns into 1. If the highest
            ' Auto is 41, the result is 42.
            sQuery = "SELECT MAX(Auto) + 1 FROM  RobberyTrn"

            rs = OpenDataTable(sQuery, TableName, True)
            If IsDBNull(rs.Rows(0).Item(0)) Then
                GetAutoNo = 1
            Else
                ' The value in the result cell is converted to Integer on return.
                GetAutoNo = rs.Rows(0).Item(0)
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function

    Public Function PassReject(ByVal pStatus As Integer, ByVal pTrnDate As Date, ByVal pDailyAuto As Integer, _
                ByVal pCashierAuto As Integer, ByRef pSpr As Integer, ByVal pTerminalId As Integer) As Boolean
        Try
            Dim sQuery As String

            ' Authorised is reset to 0 for any pStatus. AuthoNode records the terminal, and Spr is
            ' written from pSpr, which this method does not change.
            sQuery = "Update RobberyTrn set AuthoNode = " & pTerminalId & ",Authorised=0,Status=" & pStatus _
                   & ",Spr=" & pSpr & "  where TrnDate = '" & GetDateStringForSQL(pTrnDate, False) _
                   & "' and RefDailyAuto = " & pDailyAuto & "  and RefCashierAuto = " & pCashierAuto & ""

            ' True only when at least one row matched and was updated.
            If ExecuteQuery(sQuery, True, 180S) > 0 Then
                PassReject = True
            Else
                PassReject = False
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "PassReject", gModuleName, True)
        End Try
    End Function

End Class
