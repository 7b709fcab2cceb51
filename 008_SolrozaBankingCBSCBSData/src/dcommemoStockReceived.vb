' Gives data access to the commemoStockReceived table through the DataCommon helpers
' OpenDataTable, UpdateDataTable and ExecuteScalar. GetRecord and GetList read rows, and
' InsertUpdateRecord stores a DataTable after GetAutoNo assigns Auto numbers to its added rows.
' GetListAuthorised returns a branch's unauthorised receipts, filtered by the operator's
' department when the branch enables that. Failures are rethrown through LANVOVEXError with a
' method label and gModuleName.
Option Strict Off
Option Explicit On

Imports System

Public Class dcommemoStockReceived
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dcommemoStockReceived"

    Private Const TableName As String = "commemoStockReceived"

    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable

        Try

            Dim sSql As String

            ' If sQuery is supplied it is run as is, and pAuto plays no part.
            If IsNothing(sQuery) Then
                sSql = dbHelper.GetSelectQuery(TableName) & " where  Auto = " & pAuto
            Else
                sSql = sQuery
            End If

            Return OpenDataTable(sSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Try

            Dim AutoNo As Double
            Dim ds As DataRow

            ' Added rows are numbered from one above the highest stored Auto. For example, a
            ' maximum of 9 with three Added rows gives 10, 11 and 12, and rows in other states
            ' keep their values.
            AutoNo = GetAutoNo()

            For Each ds In rs.Rows
                If ds.RowState = DataRowState.Added Then
                    ds("Auto") = AutoNo
                    AutoNo += 1
                End If

            Next
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)

        End Try
    End Function

    Public Function GetList() As DataTable

        Try
            Dim sSql As String
            ' Returns rows with Status 0, counting a null Status as 0.
            sSql = dbHelper.GetSelectQuery(TableName) & " Where " & GetIsNullForSQL() & "(Status,0) = 0 "

            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

    End Function


    Public Function GetAutoNo() As Integer

        Try
            Dim p_sSQL As String = ""
            Dim rs As New DataTable

            ' With no rows, max(Auto) is null and the 0 default makes the first number 1.
            p_sSQL = " select " & GetIsNullForSQL() & "(max(Auto),0)+1 as Auto from commemoStockReceived "
            rs = OpenDataTable(p_sSQL, TableName, True)

            GetAutoNo = Val(rs.Rows(0).Item("Auto"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)

        End Try
    End Function

    Public Function GetListAuthorised(ByVal pBranchCode As Int32, Optional ByVal pSpr As Integer = 0) As DataTable

        Dim rs As New DataTable
        Dim oBrk As New dBranchMaster
        Dim sSql As String
        Dim psubAdd As String = ""
        Dim iDeptCode As Integer

        Try
            rs = oBrk.GetRecord(pBranchCode, Nothing)
            ' A UserDeptWiseAutho value of 1 on the branch limits the list to entries by users in
            ' pSpr's department. A null value or any other value skips that limit.
            If Not IsDBNull(rs.Rows(0).Item("UserDeptWiseAutho")) Then
                If rs.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    'Get Department code
                    iDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If iDeptCode > 0 Then
                        psubAdd = " and u.userdeptcode=" & iDeptCode & " "
                    Else
                        ' Without a department code the operator sees nothing; the returned
                        ' DataTable is new and has no columns.
                        rs = New DataTable
                        Return rs
                    End If
                End If
            End If


            ' Lists the branch's receipts whose Status and Authorised are both 0 or null, showing
            ' the operator's AlphaCode as Opr. Rows with no matching user stay in the result
            ' unless psubAdd adds the department filter.
            sSql = " select c.Auto,c.CommemoCode,c.BranchCode,c.ReceivedDate,c.NoOfUnits,u.AlphaCode as Opr,c.EntryNode  from commemoStockReceived c LEFT OUTER JOIN Users u ON c.Opr = u.Code    Where " _
            & GetIsNullForSQL() & "(c.Status,0) = 0 and " _
            & GetIsNullForSQL() & "(c.Authorised,0) = 0  " _
            & " and c.BranchCode = " & pBranchCode & " " & psubAdd
            rs = OpenDataTable(sSql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAuthorised", gModuleName, True)
        End Try

    End Function

End Class
