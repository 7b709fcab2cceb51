' Records lost commemorative stock in CommemoStockLost. InsertUpdateRecord numbers added rows from
' GetAutoNo, and GetList shows the rows at status 0. GetListAuthorised builds the pending list for
' one branch. It first reads the branch's UserDeptWiseAutho flag through dBranchMaster, and when
' the flag is 1 it limits the list to operators in the requesting user's department.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.Transactions
Public Class dCommemoStockLost : Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCommemoStockLost"
    Private Const TableName As String = "CommemoStockLost"
    ''' <summary>
    ''' When sQuery is supplied it runs unchanged and pAuto is ignored. Otherwise the rows whose
    ''' Auto equals pAuto are selected.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, _
                           Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSql As String
        Dim rs As DataTable
        Try
            If IsNothing(sQuery) Then
                sSql = dbHelper.GetSelectQuery(TableName) & " where " & _
                        " Auto = " & pAuto & ""
            Else
                sSql = sQuery
            End If
            rs = OpenDataTable(sSql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim dTrnNumber As Double
            Dim rNewRow As DataRow
            ' Keys continue from one past the current maximum. For example, a maximum of 5 and two
            ' added rows give 6 and 7.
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
            Dim strsql As String
            ' A null Status counts as 0, so unset rows are listed alongside the rows at status 0.
            strsql = dbHelper.GetSelectQuery(TableName) & " Where " & GetIsNullForSQL() & "(Status,0) = 0 "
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
            SqlStr = " select " & GetIsNullForSQL() & "(max(Auto),0)+1 as Auto from CommemoStockLost "
            rs = OpenDataTable(SqlStr, TableName, True)
            GetAutoNo = Val(rs.Rows(0).Item("Auto"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        End Try
    End Function

    'Commemorative of stock lost in Authorised Grid
    Public Function GetListAuthorised(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rs As New DataTable
        Dim pUserDeptCode As Integer
        Dim dBrMast As New dBranchMaster
        Dim strsql As String
        Dim strCriteria As String = ""
        Try
            rs = dBrMast.GetRecord(pBranchCode)
            ' Only a flag value of exactly 1 turns on the department filter. A null flag or any
            ' other value leaves every operator's entries in the list.
            If Not IsDBNull(rs.Rows(0).Item("UserDeptWiseAutho")) Then
                If rs.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    pUserDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If pUserDeptCode > 0 Then
                        strCriteria = " and u.userdeptcode=" & pUserDeptCode & " "
                    Else
                        ' Under department-wise authorisation, a user without a department gets an
                        ' empty table instead of every pending entry.
                        rs = New DataTable
                        Return rs
                    End If
                End If
            End If
            ' Unlike the inward lists, there is no indicator filter. Every unauthorised
            ' lost-stock entry of the branch with status 0 qualifies.
            strsql = " select c.Auto,c.CommemoCode,c.BranchCode,c.TrnDate,c.NoOfUnits,u.AlphaCode as Opr,c.EntryNode " & _
                      " from CommemoStockLost c LEFT OUTER JOIN Users u ON c.Opr = u.Code " & _
                      "   Where " & GetIsNullForSQL() & "(c.Status,0) = 0 and " & GetIsNullForSQL() & "(c.Authorised,0) = 0  " & _
                      " and c.BranchCode = " & pBranchCode & " " & strCriteria
            ' Entries whose Opr matches no user still appear, with a null Opr. When the department
            ' criterion is appended, a matching user in that department is required.
            rs = OpenDataTable(strsql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAuthorised", gModuleName, True)
        End Try
    End Function

End Class
