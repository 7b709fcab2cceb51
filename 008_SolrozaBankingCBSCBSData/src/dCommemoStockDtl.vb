' Holds per-branch stock rows of commemorative items in CommemoStockDtl. Rows are found by code
' and branch together with either Auto or a teller code. Codes are matched upper-cased with quotes
' doubled. InsertUpdateRecord numbers new rows from GetAutoNo before UpdateDataTable saves the
' whole table.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.Transactions
Public Class dCommemoStockDtl : Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCommemoStockDtl"
    Private Const TableName As String = "CommemoStockDtl"

    ''' <summary>
    ''' Without sQuery, a row must match all three values: the code ignoring case, the branch and
    ''' Auto. A supplied sQuery replaces this filter entirely.
    ''' </summary>
    Public Function GetRecord(ByVal pCommCode As String, ByVal pBrCode As Integer, ByVal pAuto As Integer, _
                                Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSql As String
        Dim rs As DataTable
        Try
            If IsNothing(sQuery) Then
                sSql = dbHelper.GetSelectQuery(TableName) & " where " & _
                        " UPPER(CommemoCode) =  '" & pCommCode.ToUpper.Replace("'", "''") & "' and " & _
                        "BranchCode = " & pBrCode & " and " & _
                        "Auto = " & pAuto & ""
            Else
                sSql = sQuery
            End If
            rs = OpenDataTable(sSql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordTeller(ByVal pCommCode As String, ByVal pBrCode As Integer, ByVal pTeller As Integer, _
                                Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSql As String
        Dim rs As DataTable
        Try
            If IsNothing(sQuery) Then
                sSql = dbHelper.GetSelectQuery(TableName) & " where " & _
                        " UPPER(CommemoCode) =  '" & pCommCode.ToUpper.Replace("'", "''") & "' and " & _
                        "BranchCode = " & pBrCode & " and " & GetIsNullForSQL() & "(tellercode,0) = " & pTeller & ""
            Else
                sSql = sQuery
            End If
            rs = OpenDataTable(sSql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordTeller", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim dTrnNumber As Double
            Dim rNewRow As DataRow
            ' For example, if the largest Auto is 10, two added rows become 11 and 12, and
            ' existing rows are left unchanged.
            dTrnNumber = GetAutoNo()
            For Each rNewRow In rs.Rows
                If rNewRow.RowState = DataRowState.Added Then
                    rNewRow.Item("Auto") = dTrnNumber
                    dTrnNumber += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetList() As DataTable
        Dim rs As DataTable
        Try
            Dim strsql As String = dbHelper.GetSelectQuery(TableName) & " where " & _
                                        GetIsNullForSQL() & "(status,0) = 0 "
            rs = OpenDataTable(strsql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function GetAutoNo() As Integer
        Try
            Dim SqlStr As String = ""
            Dim rs As New DataTable
            ' An empty table yields 1, because the null maximum is replaced by 0 before adding
            ' one.
            SqlStr = " select " & GetIsNullForSQL() & "(max(Auto),0)+1 as Auto from CommemoStockDtl "
            rs = OpenDataTable(SqlStr, TableName, True)
            GetAutoNo = Val(rs.Rows(0).Item("Auto"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        End Try
    End Function
End Class
