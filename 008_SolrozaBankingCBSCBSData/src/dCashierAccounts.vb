' Reads and saves rows of the CashierAccounts table, which links a cashier (a user code) in a
' branch and currency to a teller GL account number. Each method builds its SQL text by joining in
' its arguments, runs it through the inherited OpenDataTable, ExecuteScalar, ExecuteQuery or
' UpdateDataTable helpers, and rethrows any failure wrapped by LANVOVEXError with the method name
' and gModuleName. String arguments have single quotes doubled so they stay inside their SQL
' literal. Lookups return whole DataTables, while GetTellerGlAcno and CheckAcNoForSameBr reduce a
' scalar result to a number or a flag.
#Region "Imports"

Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

#End Region

Public Class dCashierAccounts: Inherits DataCommon

#Region "Constants"

    Const TableName As String = "CashierAccounts"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCashierAccounts"

#End Region

#Region "Class Methods"


    Public Function GetRecord(ByVal pBranchCode As Integer,ByVal pCashierId As Integer,
                             ByVal pCurrencyCode As String) As DataTable

        Try
            ' Currency matching ignores case and surrounding spaces, because both the column and
            ' the trimmed argument are upper-cased.
            Dim SQLStr As String = dbHelper.GetSelectQuery(TableName) & _
                                        " where BranchCode = " & pBranchCode & _
                                        " and CashierId = " & pCashierId & _
                                        " and UPPER(CurrencyCode)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "' "

            Return OpenDataTable(SQLStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function


    Public Function GetRecordByAutoNo(ByVal pAutoNo As Integer) As DataTable

        Try
            Dim SQLStr As String = dbHelper.GetSelectQuery(TableName) & _
                                     " where Auto = " & pAutoNo

            ' The key column is named Auto, so pAutoNo 42 yields a table with the single row whose
            ' Auto is 42, or an empty table.
            Return OpenDataTable(SQLStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAutoNo", gModuleName, True)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try
            ' As the code stands, new rows are numbered here only when DBType is ORACLE; rows in
            ' other states keep their Auto. This has to happen before UpdateDataTable, which saves
            ' the rows with whatever Auto they hold.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                For Each dRow As DataRow In dt.Rows
                    ' On Sybase every newly added row in dt gets its Auto value from
                    ' GetNextAutoNo before saving. Other database types keep whatever Auto the row
                    ' already holds.
                    If dRow.RowState = DataRowState.Added Then
                        dRow("Auto") = GetNextAutoNo(TableName)
                    End If
                Next
            End If

            ' dt is passed ByRef, so the Auto values set above are visible to the caller.
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function


    Public Function GetListForCashier(ByVal pBranchCode As Integer, ByVal pCashierId As Integer) As DataTable
        Try
            Dim SQLStr As String = dbHelper.GetSelectQuery(TableName) & _
                                    " where BranchCode = " & pBranchCode & _
                                    " and CashierId = " & pCashierId

            Return OpenDataTable(SQLStr, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCashier", gModuleName, True)
        End Try
    End Function

    Public Function CheckRecordForDisplayInUser(ByVal pUserId As Integer) As DataTable
        Try
            ' Same filter as GetListForCashier but without a branch, so one row comes back for
            ' each branch and currency the user is cashier of.
            Dim strSQL As String = "select * from CashierAccounts where Cashierid = " & pUserId & ""
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckRecordForDisplayInUser", gModuleName, True)
        End Try
    End Function

    Public Function CheckRecordFromUserCode(ByVal pUserId As String) As DataTable
        Try
            ' The user's alpha code is turned into numeric CashierId values through the users
            ' table, compared case-insensitively after trimming.
            Dim strSql As String = "select BranchCode,CurrencyCode,TellerGLAcNo from CashierAccounts where CashierId in (Select Code from users where UPPER(alphaCode) = '" & pUserId.ToUpper.Trim.Replace("'", "''") & "')"
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckRecordFromUserCode", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordForDisplay() As DataTable
        Try
            ' The prefix from GetIsNullForSQL turns a null status into 0, so only rows whose
            ' status is exactly 2 are listed.
            Dim strSQL As String = " Select a.Auto,b.AlphaCode as CashierCode,a.BranchCode  ,a.CurrencyCode ,a.TellerGLACNo,a.CashierId as CashierId from CashierAccounts a  ,users b  where a.CashierId = b.Code and " & GetIsNullForSQL() & "(a.status,0) = 2 "
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForDisplay", gModuleName, True)
        End Try
    End Function


    Public Function GetRecordAuthorisedRecord() As DataTable
        Try
            ' A null status counts as 0 and is therefore included, while statuses 2 and 9 are left
            ' out; the user must also have Authorised equal to 1.
            Dim strSQL As String = " Select a.Auto,b.AlphaCode as AlphaCode,b.Code as CashierCode,a.BranchCode  ,a.CurrencyCode ,a.TellerGLACNo as TellerGLAcNo from CashierAccounts a  ,users b  where a.CashierId = b.Code and " & _
                                   GetIsNullForSQL() & "(a.status,0) Not in (2,9) and " & GetIsNullForSQL() & "(b.Authorised,0) = 1 "
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordAuthorisedRecord", gModuleName, True)
        End Try
    End Function


    Public Function ExecuteQueryData(ByVal Strqry As String) As Integer
        Try
            ' Runs the caller's SQL text unchanged and returns the helper's integer result.
            Return ExecuteQuery(Strqry, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ExecuteQueryData", gModuleName, True)
        End Try
    End Function

    Public Function GetTellerGlAcno(ByVal pCashierId As Integer, ByVal pCurrencyCode As String) As Double
        Try
            Dim strsql As String = "select tellerglacno from cashieraccounts where CashierId = " & pCashierId & " and UPPER(CurrencyCode)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "'"
            Dim acno As Object
            acno = ExecuteScalar(strsql, True)
            ' With no matching row the scalar is Nothing and 0 is returned, so callers see 0 as
            ' "no account set".
            If IsNothing(acno) Then Return 0
            Return CType(acno, Double)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTellerGlAcno", gModuleName, True)
        End Try
    End Function


    Public Function CheckAcNoForSameBr(ByVal pBranchCode As Integer, ByVal pCashierID As Integer, ByVal pAcno As Double, ByVal pCurrencyCode As String) As Boolean
        Try
            ' Rows of the cashier being checked are excluded. Example: cashier 5 in branch 3
            ' checks 1001 in usd; if cashier 7 already holds 1001 for USD in branch 3, the count
            ' is 1 and the result is True.
            Dim strSQL As String = "select count(tellerglacno) from cashieraccounts where BranchCode = " & pBranchCode & " and UPPER(CurrencyCode)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "' And TellerGLAcno = " & pAcno & " And CashierId <> " & pCashierID
            Dim chk As Object = ExecuteScalar(strSQL, True)
            If IsNothing(chk) Then Return False
            If CType(chk, Integer) > 0 Then Return True
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAcNoForSameBr", gModuleName, True)
        End Try
    End Function

#End Region

End Class
