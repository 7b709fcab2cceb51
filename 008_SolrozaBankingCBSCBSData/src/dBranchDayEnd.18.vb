' Each function counts pending or unauthorised rows for one branch by building a count(*) SQL
' string, running it through the inherited ExecuteScalar and returning zero when the scalar is
' DBNull. Five of them also filter on a date and substitute the branch's working date when given
' DateTime.MinValue; the currency conversion count has no date filter. GetIsNullForSQL supplies
' the null-substituting function placed before each "(column,0)" pair, and GetDateStringForSQL
' formats the quoted date literal. Any failure is rethrown wrapped by LANVOVEXError with the
' method name and gModuleName. Option Strict Off is what allows the Object scalar to be assigned
' to the Integer results implicitly.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient

Partial Public Class dBranchDayEnd
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

#Region "Constants Declaration"
#End Region

#Region "Read Operations"

#Region "Generated Read Methods"

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function GetECSCreditUnAuthorisedListForDayEnd(ByVal lgBranchId As Integer, ByVal pDate As Date) As Integer
        Try
            Dim lstrSQL As String
            Dim lIntRetId As Object
            ' DateTime.MinValue acts as "no date supplied"; replacing it with the branch's working
            ' date keeps the query from comparing against an unusable minimum date.
            If pDate = System.DateTime.MinValue Then
                pDate = GetWorkingDate(lgBranchId)
            End If
            ' Counts rows with transaction code 22 whose authorised flag is 0 or null and whose
            ' status is anything but 9, with a null status read as 0 and so included. The branch
            ' id is concatenated as a bare number, while the date is wrapped in quotes.
            lstrSQL = "select count(*) from ecsrbifiledtl where ECSTransCode = 22 and " & GetIsNullForSQL() & "(authorised,0)=0  and " & GetIsNullForSQL() & "(status,0) <> 9 and branchcode=" & lgBranchId & " and ECSTransDate ='" & GetDateStringForSQL(pDate, False) & "'"
            lIntRetId = ExecuteScalar(lstrSQL, True)
            ' A DBNull scalar becomes 0; any other value is converted implicitly to Integer on
            ' assignment.
            If IsDBNull(lIntRetId) Then
                GetECSCreditUnAuthorisedListForDayEnd = 0
            Else
                GetECSCreditUnAuthorisedListForDayEnd = lIntRetId
            End If
        Catch ex As Exception
            ' The original exception is passed along with the method name, so callers see a
            ' wrapped error rather than the raw provider exception.
            Throw LANVOVEXError(ex, "GetECSCreditUnAuthorisedListForDayEnd", gModuleName, True)
        End Try
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
#End Region

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function GetECSDebitUnAuthorisedListForDayEnd(ByVal lgBranchId As Integer, ByVal pDate As Date) As Integer
        Try
            Dim lstrSQL As String
            Dim lIntRetId As Object
            If pDate = System.DateTime.MinValue Then
                pDate = GetWorkingDate(lgBranchId)
            End If
            ' Same authorised and status filter as the code 22 count, but selecting transaction
            ' code 66.
            lstrSQL = "select count(*) from ecsrbifiledtl where ECSTransCode = 66 and " & GetIsNullForSQL() & "(authorised,0)=0  and " & GetIsNullForSQL() & "(status,0) <> 9 and branchcode=" & lgBranchId & " and ECSTransDate ='" & GetDateStringForSQL(pDate, False) & "'"
            lIntRetId = ExecuteScalar(lstrSQL, True)
            If IsDBNull(lIntRetId) Then
                GetECSDebitUnAuthorisedListForDayEnd = 0
            Else
                GetECSDebitUnAuthorisedListForDayEnd = lIntRetId
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetECSDebitUnAuthorisedListForDayEnd", gModuleName, True)
        End Try
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function GetCFATransactionBorrowing(ByVal lgBranchId As Integer, ByVal pDate As Date) As Integer
        Try
            Dim lstrSQL As String
            Dim lIntRetId As Object
            If pDate = System.DateTime.MinValue Then
                pDate = GetWorkingDate(lgBranchId)
            End If
            ' Unlike the ECS counts, status must equal 0 (null read as 0), so rows with any other
            ' status are left out; IsBorrowingTrn = 1 picks the borrowing rows.
            lstrSQL = "select count(*) from CFATransactions where IsBorrowingTrn = 1 and " & GetIsNullForSQL() & "(authorised,0)=0  and " & GetIsNullForSQL() & "(status,0) = 0 and branchcode=" & lgBranchId & " and TrnDate ='" & GetDateStringForSQL(pDate, False) & "'"
            lIntRetId = ExecuteScalar(lstrSQL, True)
            If IsDBNull(lIntRetId) Then
                GetCFATransactionBorrowing = 0
            Else
                GetCFATransactionBorrowing = lIntRetId
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCFATransactionBorrowing", gModuleName, True)
        End Try
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function GetCFATransactionAdvance(ByVal lgBranchId As Integer, ByVal pDate As Date) As Integer
        Try
            Dim lstrSQL As String
            Dim lIntRetId As Object
            If pDate = System.DateTime.MinValue Then
                pDate = GetWorkingDate(lgBranchId)
            End If
            ' IsBorrowingTrn = 0 here, so a row with a null IsBorrowingTrn is counted by neither
            ' this query nor the borrowing one.
            lstrSQL = "select count(*) from CFATransactions where IsBorrowingTrn = 0 and " & GetIsNullForSQL() & "(authorised,0)=0  and " & GetIsNullForSQL() & "(status,0) = 0 and branchcode=" & lgBranchId & " and TrnDate ='" & GetDateStringForSQL(pDate, False) & "'"
            lIntRetId = ExecuteScalar(lstrSQL, True)
            If IsDBNull(lIntRetId) Then
                GetCFATransactionAdvance = 0
            Else
                GetCFATransactionAdvance = lIntRetId
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCFATransactionAdvance", gModuleName, True)
        End Try
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function GetPendingTellerToTellerAck(ByVal lgBranchId As Integer, ByVal pDate As Date) As Integer
        Try
            Dim lstrSQL As String
            Dim lIntRetId As Object
            If pDate = System.DateTime.MinValue Then
                pDate = GetWorkingDate(lgBranchId)
            End If
            ' Both inner joins to users must match, so a transfer whose sending or receiving
            ' cashier code has no users row is not counted. Only OptionId 13 rows with authorised
            ' exactly 0 (a null is not treated as 0 here) and a non-zero, non-null ToCashierNo are
            ' included.
            lstrSQL = "select count(*) from cashiertransactions CT,users U1,users U2 " & _
             " where CT.CashierNumber = U1.Code and CT.ToCashierNo = U2.Code " & _
            " and CT.branchcode=" & lgBranchId & " and CT.trndate='" & GetDateStringForSQL(pDate, False) & "' " & _
            " and CT.OptionId =13  and CT.authorised=0 and " & GetIsNullForSQL() & "(CT.ToCashierNo,0) <> 0 "
            lIntRetId = ExecuteScalar(lstrSQL, True)
            If IsDBNull(lIntRetId) Then
                GetPendingTellerToTellerAck = 0
            Else
                GetPendingTellerToTellerAck = lIntRetId
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingTellerToTellerAck", gModuleName, True)
        End Try
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function GetPendingCurrencyConversionPayments(ByVal lgBranchId As Integer) As Integer
        Try
            Dim lstrSQL As String
            Dim lIntRetId As Object
            ' Counts conversions for the branch across all dates where payment is not done and
            ' isothercurrency is null or 0, provided at least one dailytransactions row with the
            ' same batch, date and branch is authorised, has status 0 and is not flagged deleted.
            ' For example, a conversion with two such daily rows still counts once, since the
            ' subquery only tests for more than zero.
            lstrSQL = "select count(*) from trncurrencyconversion t,users u where t.operator=u.code " & " and t.branchcode=" & lgBranchId & " and (t.paymentdone is null or t.paymentdone = 0) " & " and (t.isothercurrency is null or t.isothercurrency=0) " & " and " & GetIsNullForSQL() & "((select count(*) from dailytransactions d " & " where d.tdbatchnumber=t.tdbatchnumber and d.trndate=t.trndate " & " and d.branchcode=t.branchcode and d.status = 0 and d.authorised=1 " & " and " & GetIsNullForSQL() & "(d.deleteflag,0)=0),0) > 0 "
            lIntRetId = ExecuteScalar(lstrSQL, True)
            If IsDBNull(lIntRetId) Then
                GetPendingCurrencyConversionPayments = 0
            Else
                GetPendingCurrencyConversionPayments = lIntRetId
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingCurrencyConversionPayments", gModuleName, True)
        End Try
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
#End Region

#Region "Update Operations"

#End Region

End Class
