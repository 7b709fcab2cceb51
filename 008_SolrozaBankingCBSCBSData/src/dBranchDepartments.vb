' Reads and saves rows of the BranchDepartments table, where each row is identified by Code
' together with BranchCode, and codes are numbered separately for each branch. InsertUpdateRecord
' gives new rows a Code from GetNextCodeForBranch, which reads the highest existing Code for the
' branch, then saves the table with UpdateDataTable. GetRecord and GetBranchDepartmentList build
' select text and read it through OpenDataTable.
Imports System
Imports System.Data
Public Class dBranchDepartments
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBranchDepartments"
    Protected Const TableName As String = "BranchDepartments"

    Public Function GetRecord(pCode As Integer, pBranchCode As Integer, Optional ByRef sQuery As String = "") As DataTable
        Dim sSQL As String
        Try
            ' A blank sQuery builds the default select by code and branch; any other text is run
            ' as given, and both codes are ignored.
            If sQuery.Trim = "" Then
                sSQL = dbHelper.GetSelectQuery(TableName) & " where code = " & pCode & " and BranchCode = " & pBranchCode
            Else
                sSQL = sQuery
            End If
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            sSQL = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim dblNextCode As Double
            For Each dr As DataRow In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    ' Only the first added row queries the database, and later added rows continue
                    ' the count: a maximum Code of 7 gives 8, 9 and 10 to three new rows. The
                    ' branch comes from that first added row, so every added row is numbered as if
                    ' it belonged to that branch.
                    If dblNextCode = 0 Then
                        dblNextCode = GetNextCodeForBranch(dr("BranchCode"))
                    End If
                    dr("Code") = dblNextCode
                    dblNextCode = dblNextCode + 1
                End If
            Next

            Return UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetNextCodeForBranch(ByVal pBranchCode As Integer) As Integer
        Dim rs As New DataTable
        Try
            Dim sSQL As String = "Select Max(Code) As AutoNo From BranchDepartments where branchcode = " & pBranchCode
            rs = OpenDataTable(sSQL, TableName)
            ' Max over no rows returns one row holding null, so a branch with no departments
            ' starts at 1.
            If rs.Rows(0).IsNull(0) Then
                Return 1
            Else
                Return rs.Rows(0)("AutoNo") + 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextCodeForBranch", gModuleName)
        Finally
            rs = Nothing

        End Try
    End Function
    Public Function GetBranchDepartmentList(ByVal pBranchCode As Integer) As DataTable
        Dim sSql As String = String.Empty

        Try
            sSql = "select A.Code, A.Descr, A.BranchCode, B.Name as BranchName from BranchDepartments A, Branchmaster B where A.BranchCode = B.Code "

            ' A branch code of zero or less drops the filter and lists the departments of every
            ' branch, joined to Branchmaster for the branch name.
            If pBranchCode > 0 Then
                sSql = sSql & " And A.BranchCode = " & pBranchCode
            End If
            sSql = sSql & " Order by A.BranchCode, A.Code"
            Return OpenDataTable(sSql)
        Catch ex As Exception
            LANVOVEXError(ex, "GetBranchDepartmentList", gModuleName)
        Finally


        End Try
    End Function

End Class
