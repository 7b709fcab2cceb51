' Reads, numbers and saves solvency certificates held in the SolvencyCertificate table.
' InsertUpdateRecord gives each new row the next free values in the auto column before saving.
' GetList returns every certificate whose status is not 9. GetUnAuthorisedList returns
' certificates with a null or 0 status for one branch. When the branch has UserDeptWiseAutho set
' to 1, that list is narrowed to signers in the same department as the user pSpr.
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient

Public Class dSolvencyCertificate
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSolvencyCertificate"
    Protected Const TableName As String = "SolvencyCertificate"

    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            ' If sQuery is given, it replaces the built query and pAuto is not used.
            If IsNothing(sQuery) Then
                sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " " & _
                        "from SolvencyCertificate " & _
                        "where Auto = " & pAuto
            Else
                sSQL = sQuery
            End If

            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim dr As DataRow
            Dim cde As Double
            ' Numbers are handed out in row order, starting from GetNextAutoNo. For example, if it
            ' returns 41, two added rows get 41 and 42. Modified or deleted rows keep their auto
            ' value.
            cde = GetNextAutoNo(TableName)
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr.Item("auto") = cde
                    cde = cde + 1
                End If
            Next
            Return UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim dt As DataTable
        Try
            Dim sSQL As String
            ' A null status counts as not deleted, so those rows are included. Only status 9 is
            ' excluded.
            sSQL = " Select " & dbHelper.GetFieldNames(TableName) & " from SolvencyCertificate where ( status is null or  status <> 9) "
            dt = OpenDataTable(sSQL, TableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        Finally
            ' The return value has already been set by this point, so clearing the local variable
            ' does not affect the table the caller receives.
            dt = Nothing
        End Try
    End Function

    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dt As New DataTable
        Dim dbBRHO As New dBranchMaster
        Dim dept As Integer
        Dim cond As String = ""
        Try
            Dim sSQL As String


            dt = dbBRHO.GetRecord(pBranchCode, Nothing)
            ' If the branch code is unknown there is no row, so Rows(0) throws and the error
            ' passes through LANVOVEXError.
            If Not IsDBNull(dt.Rows(0).Item("UserDeptWiseAutho")) Then
                If dt.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    ' The department of user pSpr is read with null treated as 0. For example,
                    ' department 3 gives cond " and c.userdeptcode=3 ". No department gives 0, and
                    ' then an empty table is returned instead of a list for the whole branch.
                    dept = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If dept > 0 Then
                        cond = " and c.userdeptcode=" & dept & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If

            ' Unauthorised means status is null or 0. The inner joins leave out certificates that
            ' have no matching account or signing user.
            sSQL = " Select a.*,b.name as acname, c.name as SignedByName " & _
                    " from SolvencyCertificate a, Accounts b, Users c " & _
                    " where ( a.status is null or  a.status =0) " & _
                    " and a.acno = b.acno " & _
                    " and a.signedby = c.code " & _
                    " and a.branchCode = " & pBranchCode & _
                    cond
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        Finally
            ' At this point dt holds the branch row, not the result. The result came straight from
            ' OpenDataTable, so disposing dt here does not touch the table returned to the caller.
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            dbBRHO = Nothing
        End Try
    End Function

End Class
