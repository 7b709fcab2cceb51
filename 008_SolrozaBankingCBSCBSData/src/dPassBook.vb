''' <summary>
''' Reads and writes passbook data through the DataCommon base class. GetRecord selects the PassBook
''' rows for one account and deposit number, or runs a query the caller supplies instead.
''' InsertUpdateRecord hands a changed DataTable back to UpdateDataTable. GetRecordsForPassbook
''' builds the list of transaction lines for a passbook by joining TrnPassBook to both the daily and
''' the monthly transaction tables. On failure, every method passes the exception, its own name and
''' gModuleName to LANVOVEXError and throws what that returns.
''' </summary>
Public Class dPassBook
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPassBook"
    Protected Const TableName As String = "PassBook"

#Region "Public Functions"

    Public Function GetRecord(ByRef AcNo As Double, ByRef DepNo As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim SqlQuery As String
            ' When sQuery is given, AcNo and DepNo are ignored and the string is run as it is, so
            ' the caller owns the whole statement.
            If IsNothing(sQuery) Then
                SqlQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from PassBook where Acno = " & CDbl(AcNo) & " and DepositNumber = " & DepNo
            Else
                SqlQuery = CStr(sQuery)
            End If
            Return OpenDataTable(SqlQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordsForPassbook(ByVal pAcno As Double, ByVal pFromDate As Date, Optional ByVal blnGetNotPrinted As Boolean = False) As DataTable
        Dim strQuery As String
        Dim strPrintedSql As String
        Dim SqlQuery As String
        Try

            strPrintedSql = ""
            ' The unprinted filter is appended to both halves of the union below, so it applies to
            ' daily and monthly rows alike; a null Printed counts as not printed.
            If blnGetNotPrinted = True Then
                strPrintedSql = " And (p.Printed is null or p.Printed = 0) "
            End If

            ' Union All keeps every row from both tables, with the same filters on each half.
            ' Users is joined twice, once for the operator and once for the supervisor, to fetch
            ' their alpha codes. The joins are outer, so a transaction whose operator or
            ' supervisor has no user row is still returned, with null codes.
            strQuery = " Select d.Auto,d.BranchCode, d.Acno, d.DepositNumber, d.TrnDate, d.Type, d.CrDr, d.ChequeNumber, d.Particulars, d.Amount, d.LoanAdjIndicator, VoucherNumber, p.Printed,d.Operator,d.Supervisor, u.alphacode as AlphaOpr,u1.alphacode as AlphaSpr " & _
                       " From TrnPassBook P, DailyTransactions D Left Outer Join users u on u.code=d.operator Left Outer Join users u1 on u1.code=d.supervisor " & _
                       " Where D.Auto = P.Auto And D.TrnDate = P.TrnDate And D.BranchCode = P.BranchCode and D.Acno = p.Acno" & _
                       " and d.acno = " & CType(pAcno, String) & " and d.TrnDate >='" & GetDateStringForSQL(pFromDate, False) & "' " & _
                       " and d.Type <= 26 and " & GetIsNullForSQL() & "(d.Status,0) = 0 and d.Authorised = 1 " & strPrintedSql & _
                       " Union All " & _
                       " Select d.Auto,d.BranchCode, d.Acno, d.DepositNumber, d.TrnDate, d.Type, d.CrDr, d.ChequeNumber, d.Particulars, d.Amount, d.LoanAdjIndicator, VoucherNumber, p.Printed,d.Operator,d.Supervisor, u.alphacode as AlphaOpr,u1.alphacode as AlphaSpr " & _
                       " From TrnPassBook P, MonthlyTransactions D Left Outer Join users u on u.code=d.operator Left Outer Join users u1 on u1.code=d.supervisor " & _
                       " Where D.Auto = P.Auto And D.TrnDate = P.TrnDate And D.BranchCode = P.BranchCode and D.Acno = p.Acno" & _
                       " and d.acno = " & CType(pAcno, String) & " and d.TrnDate >='" & GetDateStringForSQL(pFromDate, False) & "' " & _
                       " and d.Type <= 26 and " & GetIsNullForSQL() & "(d.Status,0) = 0 and d.Authorised = 1 " & strPrintedSql
            ' The Order By applies to the combined union result. The Oracle form names the output
            ' columns without the d/p prefixes, while other databases get the prefixed form.
            ' Within each date, rows sort by Printed descending, then auto, then voucher number.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                SqlQuery = strQuery & "Order by TrnDate,Printed desc,auto,VoucherNumber"
            Else
                SqlQuery = strQuery & "Order by d.TrnDate,p.Printed desc,d.auto,d.VoucherNumber"
            End If

            Return OpenDataTable(SqlQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForPassbook", gModuleName, True)
        End Try
    End Function
#End Region

End Class
