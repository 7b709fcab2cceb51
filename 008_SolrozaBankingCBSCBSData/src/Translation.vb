' Data-access classes for three loan tables: each builds SQL text from its arguments and runs it
' through the inherited DataCommon helpers OpenDataTable, UpdateDataTable and ExecuteQuery. Read
' methods select rows by key, account, branch or reference number. Save methods push a
' caller-edited DataTable back to its table, and two of them first number the newly added rows.
' Every method catches any exception and rethrows the result of LANVOVEXError, passing its own
' name and the class's module string.
Option Strict Off
Option Explicit On

Imports System.Transactions

''' <summary>
''' Reads, saves and updates the posting state of LoanSubsidyTrn rows, which carry references to
''' cashier, daily and clearing entries.
''' </summary>
Public Class dLoanSubsidyTrn
    Inherits DataCommon

    ''' <summary>
    ''' Passed to LANVOVEXError so wrapped errors identify this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLoanSubsidyTrn"
    Protected Const TableName As String = "LoanSubsidyTrn"

    Public Function GetRecord(ByVal pAuto As Long) As DataTable
        Try
            ' Auto is the row key, so at most one row is expected back.
            Dim strSQL As String = "Select " & dbHelper.GetFieldNames(TableName) & " from LoanSubsidyTrn where Auto = " & pAuto
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Gives each added row a consecutive Auto starting from GetNextAutoNo, then saves the whole
    ''' table. For example, if the next number is 50 and two rows were added, they get 50 and 51.
    ''' Modified and deleted rows keep their Auto. Because rs is ByRef, the caller's table holds the
    ''' assigned numbers afterwards.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim iAuto As Long
            iAuto = GetNextAutoNo(TableName)
            Dim dr As DataRow
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr.Item("Auto") = iAuto
                    iAuto = iAuto + 1
                End If
            Next dr
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRSByAcNo(ByVal pAcNo As Long) As DataTable
        Try
            ' A null Authorised or status counts as 0, so rows never authorised are returned, and
            ' rows with no status are kept rather than being dropped by the status <> 9 test.
            Dim strSQL As String = "Select " & dbHelper.GetFieldNames(TableName) & " from LoanSubsidyTrn where " & GetIsNullForSQL() & "(Authorised,0) = 0 and " & GetIsNullForSQL() & "(status,0) <> 9 and AcNo = " & pAcNo
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSByAcNo", gModuleName, True)
        End Try
    End Function

    Function GetRecordByCashierAuto(ByVal BranchCode As Integer, ByVal TrnDate As Date, ByVal CashierAuto As Long) As DataTable
        Try
            Dim strSQL As String
            ' Returns one branch's rows for a given transaction date whose RefCashierAutoNo
            ' matches. The date goes in as the quoted string from GetDateStringForSQL.
            strSQL = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE BranchCode={1} AND TrnDate='{2}' AND RefCashierAutoNo={3}",
                                    TableName, BranchCode, GetDateStringForSQL(TrnDate, False), CashierAuto)
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCashierAuto", gModuleName, True)
        End Try
    End Function

    Function GetRecordByDailyAuto(ByVal BranchCode As Integer, ByVal TrnDate As Date, ByVal DailyAuto As Long) As DataTable
        Try
            Dim strSQL As String
            strSQL = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE BranchCode={1} AND TrnDate='{2}' AND RefDailyAutoNo={3}",
                                    TableName, BranchCode, GetDateStringForSQL(TrnDate, False), DailyAuto)
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", gModuleName, True)
        End Try
    End Function
    Function GetRecordByClgAuto(ByVal BranchCode As Integer, ByVal TrnDate As Date, ByVal DailyAuto As Long) As DataTable
        Try
            Dim strSQL As String
            ' Unlike the two lookups above, this one matches RefClgTrnDate and RefClgAuto, so the
            ' DailyAuto argument carries the clearing reference number here.
            strSQL = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE BranchCode={1} AND RefClgTrnDate='{2}' AND RefClgAuto={3}",
                                    TableName, BranchCode, GetDateStringForSQL(TrnDate, False), DailyAuto)
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByClgAuto", gModuleName, True)
        End Try
    End Function

    Function UpdateBookingStatus(ByVal pAutoNo As Integer, ByVal pPostingStatus As Short) As Boolean
        Try
            ' Sets PostingStatus on the single row with this Auto, casting the Short to Integer
            ' for the SQL text.
            ExecuteQuery("Update LoanSubsidyTrn set PostingStatus=" & CInt(pPostingStatus) & " where Auto=" & pAutoNo, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBookingStatus", gModuleName, True)
        End Try
    End Function
    Function UpdateBookingReleaseStatus(ByVal pAuto As Integer, ByVal pDailyAuto As Integer,
                                        ByVal pDailyTrnDate As Date) As Boolean
        Try
            ' Release sets PostingStatus to 3, stores the daily reference and overwrites TrnDate
            ' with the daily transaction's date. A row released with daily number 12 on a given
            ' date is then found by GetRecordByDailyAuto for that branch, date and 12.
            ExecuteQuery("Update LoanSubsidyTrn set PostingStatus=3,RefDailyAutoNo=" & pDailyAuto & ",TrnDate='" & GetDateStringForSQL(pDailyTrnDate, False) & "' " & " where Auto=" & pAuto, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBookingReleaseStatus", gModuleName, True)
        End Try
    End Function

End Class


''' <summary>
''' Reads and saves LoanTrnMurabaha rows and lists rows waiting for authorisation at each stage.
''' </summary>
Public Class dLoanTrnMurabaha
    Inherits DataCommon

    Const TableName As String = "LoanTrnMurabaha"

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLoanTrnMurabaha"
    ''' <summary>
    ''' If sQuery is blank, it is filled with a select by account number, and because it is ByRef
    ''' the caller's variable receives that SQL. Otherwise the caller's SQL is run as given.
    ''' </summary>
    Function GetRecord(ByRef mAcNo As Double, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = "select * from LoanTrnMurabaha where Acno = " & mAcNo
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' No Auto numbering is done here, so added rows must already carry whatever key the
            ' table needs.
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function ExecuteSQl(mstrSql As String) As Integer
        Try
            Dim dA As New Solroza.Banking.CBS.CBSData.dCFATransactions
            ' Returns whatever ExecuteQuery returns for the given statement.
            ExecuteSQl = ExecuteQuery(mstrSql, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ExecuteSQl", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' mOption 1 to 4 selects a stage. It returns rows whose status equals the option and whose
    ''' stage flag (advauthorised, pauthorised, cauthorised, fauthorised) is null or 0, joined to
    ''' accounts for the name.
    ''' </summary>
    Function GetAuthoList(ByVal mOption As Short, ByVal mBranchCode As Integer) As DataTable
        Dim sQuery As String = ""
        Try
            Select Case mOption
                Case 1
                    sQuery = "select a.Acno,a.Name,TrnDate,AdvancePaymentAmt,InsuranceAmt from LoanTrnMurabaha l,accounts a where l.acno =a.acno and l.status = 1 and " & GetIsNullForSQL() & "(l.advauthorised,0) = 0 and l.branchcode =" & mBranchCode
                Case 2
                    sQuery = "select a.Acno,a.Name,PurchaseDate,Purchaseamt,pparticulars from LoanTrnMurabaha l,accounts a where l.acno =a.acno and l.status = 2 and " & GetIsNullForSQL() & "(l.pauthorised,0) = 0 and l.branchcode =" & mBranchCode
                Case 3
                    sQuery = "select a.Acno,a.Name,CotractDate,Salesamt,ProfitAmt from LoanTrnMurabaha l,accounts a where l.acno =a.acno and l.status = 3 and " & GetIsNullForSQL() & "(l.cauthorised,0) = 0  and l.branchcode =" & mBranchCode
                Case 4
                    ' Nulls count as 0 in the total, so sales 1000, profit 150 and a null
                    ' insurance give a TotalAmount of 1150.
                    sQuery = "select a.Acno,a.Name," & GetIsNullForSQL() & "(Salesamt,0) + " & GetIsNullForSQL() & "(ProfitAmt,0) + " & GetIsNullForSQL() & "(InsuranceAmt,0) as TotalAmount,InsuranceAmt,profitamt from LoanTrnMurabaha l,accounts a where l.acno =a.acno and l.status = 4 and " & GetIsNullForSQL() & "(l.fauthorised,0) = 0  and l.branchcode =" & mBranchCode
            End Select
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuthoList", gModuleName, True)
        End Try
    End Function

End Class

''' <summary>
''' Reads, saves and lists unauthorised rows of TrnLoanMurabaha, keyed by Auto.
''' </summary>
Public Class dTrnLoanMurabaha
    Inherits DataCommon

    Const TableName As String = "TrnLoanMurabaha"

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnLoanMurabaha"
    ''' <summary>
    ''' Works the same way as the LoanTrnMurabaha lookup, except that the default query selects by
    ''' Auto instead of account number.
    ''' </summary>
    Function GetRecord(ByRef mAuto As Double, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = "select * from TrnLoanMurabaha where Auto = " & mAuto
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim mNextAuto As Integer
            ' Names the key column explicitly. Added rows are numbered on from this value in row
            ' order before the save, as in dLoanSubsidyTrn.
            mNextAuto = GetNextAutoNo(TableName, "Auto")
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr.Item("Auto") = mNextAuto
                    mNextAuto = mNextAuto + 1
                End If
            Next dr
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Function GetAuthoList(ByVal mBranchCode As Integer) As DataTable
        Dim sQuery As String = ""
        Try
            ' Includes l.Auto so the caller can act on a specific listed row. Only rows with
            ' status 1 and a null or 0 authorised flag are returned.
            sQuery = "select l.Auto,a.Acno,a.Name,TrnDate,Amount,PrincipleAmt,IntAmt from TrnLoanMurabaha l,accounts a where l.acno =a.acno and l.status = 1 and " & GetIsNullForSQL() & "(l.authorised,0) = 0 and l.branchcode =" & mBranchCode
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuthoList", gModuleName, True)
        End Try
    End Function

End Class
