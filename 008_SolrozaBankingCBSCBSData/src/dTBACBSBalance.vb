' Reads and writes the TBACBSBalance table and looks up related account data for one branch. Each
' method builds its SQL as text and runs it through OpenDataTable or ExecuteQuery, and changes are
' saved with UpdateDataTable. Every failure is rethrown after LANVOVEXError wraps it with the
' method and module name. GetCBSAcNo uses Nty to turn an account number into the tbacode it
' filters on.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dTBACBSBalance
	Inherits DataCommon
    Private Const TableName As String = "TBACBSBalance"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTBACBSBalance"

    ''' <summary>
    ''' BankCode filters the BranchCode column. Because sQuery is ByRef, a blank query is replaced
    ''' by the generated SQL and the caller's variable then holds that text. A non-blank query is
    ''' run unchanged.
    ''' </summary>
    Public Function GetRecord(ByRef BankCode As Integer, Optional ByRef sQuery As String = "") As DataTable
		Try
            If sQuery.Trim() = "" Then
                sQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from TBACBSBalance where BranchCode = " & BankCode
            End If
			GetRecord = OpenDataTable(sQuery, TableName, True)
		Catch e As Exception
            Throw basGen.LANVOVEXError(e, "GetRecord", gModuleName, True)
		End Try
	End Function

	Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
		Try
            ' Reading Rows(0) first makes an empty table throw, and the error is wrapped by
            ' LANVOVEXError before anything is saved.
            Dim rs As DataRow = dt.Rows(0)
            InsertUpdateRecord = UpdateDataTable(dt, True)
		Catch e As Exception
            Throw basGen.LANVOVEXError(e, "InsertUpdateRecord", gModuleName, True)
		End Try
	End Function

    Public Function GetCBSAcNo(ByVal pBranchcode As Integer, ByVal pAcNo As Double, ByVal pScheme As Short) As DataTable
        Dim nSQLString As String
        Try
            ' tbacode is matched against Nty(pAcNo), the leading part of the account number.
            ' Branch and scheme are matched directly.
            nSQLString = "select " & dbHelper.GetFieldNames("cbstbaactype") & " from cbstbaactype where branchcode =" & pBranchcode & " and tbacode = " & Nty(pAcNo) & " and scheme = " & pScheme

            GetCBSAcNo = OpenDataTable(nSQLString, TableName, True)

        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "GetCBSAcNo", gModuleName, True)
        End Try
    End Function

    Public Function DeleteExistingData(ByVal pBranchcode As Integer, ByVal pTrndate As Date) As Boolean
        Try
            Dim nSQLString As String
            ' GetDateStringForSQL formats the date and the result is quoted, so only rows of that
            ' branch and that transaction date are removed.
            nSQLString = "Delete From TBACBSBalance where branchcode = " & pBranchcode & " and trndate ='" & GetDateStringForSQL(pTrndate, False) & "'"
            ExecuteQuery(nSQLString, True, 180)
            ' The result is True whenever the delete does not throw, even when it matches no rows.
            DeleteExistingData = True
        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "DeleteExistingData", gModuleName, True)
        End Try
    End Function

    Public Function GetOtherAccounts(ByVal pBranchcode As Integer) As DataTable
        Try
            Dim nSQLString As String
            ' Returns the branch's accounts whose acno does not yet appear as a cbsacno in
            ' TBACBSBalance for the same branch, sorted by acno.
            nSQLString = "select " & dbHelper.GetFieldNames("accounts") & " from accounts where branchcode = " & pBranchcode & " and " & _
            " acno not in(select cbsacno from tbacbsbalance where branchcode = " & pBranchcode & " ) order by acno"
            GetOtherAccounts = OpenDataTable(nSQLString, TableName, True)
        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "DeleteExistingData", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Divides by 10000000 and keeps the whole part, which drops the last seven digits: 123456789
    ''' becomes 12.3456789 and then 12.
    ''' </summary>
    Public Function Nty(ByVal lngAcNo As Double) As Integer
        Nty = Int(lngAcNo / 10000000)
    End Function

    Public Function GetOldNewAcNo(ByVal pBranchcode As Integer, ByVal pAcNo As String) As DataTable
        Dim nSQLString As String
        Try
            ' Single quotes in pAcNo are doubled so the old account number stays inside its SQL
            ' string literal. The branch filter applies to the Accounts side of the join.
            nSQLString = "select A.*, b.BaseType, b.actype from AccountMapping a, Accounts b where a.acno = b.acno and b.branchcode =" & pBranchcode & _
            " and a.OldAcno = '" & Replace(pAcNo, "'", "''") & "'"

            GetOldNewAcNo = OpenDataTable(nSQLString, TableName, True)

        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "GetCBSAcNo", gModuleName, True)
        End Try
    End Function
End Class
