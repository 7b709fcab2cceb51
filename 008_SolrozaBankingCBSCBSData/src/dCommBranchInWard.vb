' Reads and writes rows of the CommBranchInWard table through the DataCommon helpers. Every
' failure is rethrown through LANVOVEXError with this class's module name. InsertUpdateRecord
' calls GetAutoNo once per save to number the newly added rows. The two authorisation lists work
' the same way. Each reads the branch through dBranchMaster, may narrow the result to the
' requesting user's department, and then selects pending, unauthorised entries with indicator 1 or
' indicator 2.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Public Class dCommBranchInWard : Inherits DataCommon
    ''' <summary>
    ''' Passed to LANVOVEXError in every handler, so a wrapped error names this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCommBranchInWard"
    Private Const TableName As String = "CommBranchInWard"

    ''' <summary>
    ''' When sQuery is supplied it is run unchanged and pAuto is ignored. Otherwise the rows whose
    ''' Auto equals pAuto are selected.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, _
                              Optional ByRef sQuery As Object = Nothing _
                             ) As DataTable
        Dim sSql As String
        Dim rs As DataTable
        Try
            If IsNothing(sQuery) Then
                sSql = dbHelper.GetSelectQuery(TableName) & " where " & _
                        " Auto = " & pAuto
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
            ' Numbering starts one past the current largest Auto. For example, with a maximum of
            ' 41 and three added rows, the new keys are 42, 43 and 44. Modified and deleted rows
            ' keep their existing keys.
            dTrnNumber = GetAutoNo()
            For Each rNewRow In rs.Rows
                If rNewRow.RowState = DataRowState.Added Then
                    rNewRow.Item("Auto") = dTrnNumber
                    dTrnNumber += 1
                End If
            Next
            ' UpdateDataTable writes every pending change in the table, not only the added rows,
            ' and its result becomes the return value.
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    Public Function GetList() As DataTable
        Dim rs As DataTable
        Try
            Dim strsql As String
            ' A null Status is treated as 0, so rows never given a status are listed together with
            ' the rows at status 0.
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
            ' Wrapping max(Auto) this way makes an empty table return 1 instead of null. Val then
            ' turns the single result cell into a number.
            SqlStr = " select " & GetIsNullForSQL() & "(max(Auto),0)+1 as Auto from CommBranchInWard "
            rs = OpenDataTable(SqlStr, TableName, True)
            GetAutoNo = Val(rs.Rows(0).Item("Auto"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        End Try
    End Function

    'Commemorative of Branch In Ward in Authorised Grid
    Public Function GetListAuthorised(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rs As New DataTable
        Dim pUserDeptCode As Integer
        Dim dBrMast As New dBranchMaster
        Dim strsql As String
        Dim strCriteria As String = ""
        Try
            rs = dBrMast.GetRecord(pBranchCode)
            ' Department filtering applies only when the branch's UserDeptWiseAutho flag is
            ' exactly 1. A null flag or any other value lists entries from every department.
            If Not IsDBNull(rs.Rows(0).Item("UserDeptWiseAutho")) Then
                If rs.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    ' pSpr is looked up as a user code, and a missing department code comes back
                    ' as 0.
                    pUserDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If pUserDeptCode > 0 Then
                        strCriteria = " and u.userdeptcode=" & pUserDeptCode & " "
                    Else
                        ' Under department-wise authorisation, a user with no department gets an
                        ' empty table rather than an unfiltered list.
                        rs = New DataTable
                        Return rs
                    End If
                End If
            End If
            ' The LEFT OUTER JOIN keeps entries whose DespatchBy matches no user, with a null
            ' DespatchBy. Once the department criterion is appended, only entries with a matching
            ' user remain. Indicator 1 is what separates this list from the teller list.
            strsql = " select c.Auto,c.CommemoCode,c.BranchCode,c.DespatchDate,c.NoOfUnits,u.AlphaCode as DespatchBy,c.EntryNode " & _
                      " from CommBranchInWard c LEFT OUTER JOIN Users u ON c.DespatchBy = u.Code " & _
                      "  Where " & GetIsNullForSQL() & "(c.Status,0) = 0 and " & GetIsNullForSQL() & "(c.Authorised,0) = 0 and " & GetIsNullForSQL() & "(c.indicator,0) = 1 " & strCriteria
            rs = OpenDataTable(strsql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAuthorised", gModuleName, True)
        End Try
    End Function
    'Commemorative of Branch In Ward for tellers in Authorised Grid
    Public Function GetTellerListAuthorised(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rs As New DataTable
        Dim pUserDeptCode As Integer
        Dim dBrMast As New dBranchMaster
        Dim strsql As String
        Dim strCriteria As String = ""
        Try
            rs = dBrMast.GetRecord(pBranchCode)
            If Not IsDBNull(rs.Rows(0).Item("UserDeptWiseAutho")) Then
                If rs.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    pUserDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If pUserDeptCode > 0 Then
                        strCriteria = " and u.userdeptcode=" & pUserDeptCode & " "
                    Else
                        rs = New DataTable
                        Return rs
                    End If
                End If
            End If
            strsql = " select c.Auto,c.CommemoCode,c.BranchCode,c.DespatchDate,c.NoOfUnits,u.AlphaCode as DespatchBy,c.EntryNode " & _
                      " from CommBranchInWard c LEFT OUTER JOIN Users u ON c.DespatchBy = u.Code " & _
                      "  Where " & GetIsNullForSQL() & "(c.Status,0) = 0 and " & GetIsNullForSQL() & "(c.Authorised,0) = 0 and " & GetIsNullForSQL() & "(c.indicator,0) = 2 " & strCriteria
            rs = OpenDataTable(strsql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAuthorised", gModuleName, True)
        End Try
    End Function

End Class
