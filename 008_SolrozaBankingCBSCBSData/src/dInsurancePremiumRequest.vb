''' <summary>
''' Reads and saves rows of the InsurancePremiumRequest table through the DataCommon helpers: SQL
''' text is built by concatenation, run with OpenDataTable, and written back with UpdateDataTable.
''' Most readers select unprocessed requests for one due date and branch, each for a single payment
''' route. The routes are direct debit, fee debit, debit card, ECS and voucher premium types. Others
''' read requests already processed, either by receipt date, by policy, or joined to authorised
''' daily transactions for day-end vouchers. InsertUpdateRecord numbers new rows by calling
''' GetNextAuto once per save. Every method wraps failures with LANVOVEXError and rethrows them.
''' </summary>
Public Class dInsurancePremiumRequest
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInsurancePremiumRequest"
    Protected Const TableName As String = "InsurancePremiumRequest"
    Public Function GetRecord(ByVal lngPolicyNumber As Long, ByVal dtDueDate As Date, Optional ByRef sQuery As Object = Nothing, Optional ByVal pPolicyType As String = "") As DataTable
        Dim sSQL As String
        Dim myTable As DataTable
        Try
            ' With no caller query, the row is picked by policy number and due date. Because the
            ' premium-type clause is always appended with " and ", a caller-supplied sQuery must
            ' already end in a where condition that can take it.
            If IsNothing(sQuery) Then
                sSQL = GetSelectQuery(TableName) & " where PolicyNumber = " & lngPolicyNumber & " and duedate ='" & GetDateStringForSQL(dtDueDate) & "'"
            Else
                sSQL = CType(sQuery, String)
            End If
            ' An empty type selects both 'P' and 'A' premium rows. Any other value is matched
            ' exactly, with single quotes doubled so that O'X becomes O''X inside the literal.
            If pPolicyType = "" Then
                sSQL = sSQL + " and (Premiumtype='P' or Premiumtype='A')"
            Else
                sSQL = sSQL + " and Premiumtype='" & Replace(pPolicyType, "'", "''") & "'"
            End If

            myTable = OpenDataTable(sSQL, TableName)
            Return myTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordbyDailyAuto(ByVal lngDailyAuto As Long, ByVal dtTrndate As Date, ByVal intBranchcode As Integer) As DataTable
        Dim sSQL As String
        Dim myTable As DataTable
        Try

            ' Dailyauto, recdate and branchcode together identify the daily transaction that
            ' produced the request. getlistForDayEndVoucher joins on the same three columns.
            sSQL = GetSelectQuery(TableName) & " where dailyauto = " & lngDailyAuto & " and recdate ='" & GetDateStringForSQL(dtTrndate) & "' and branchcode =" & intBranchcode
            myTable = OpenDataTable(sSQL, TableName)
            Return myTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' GetNextAuto is queried once, and then the number is incremented locally for each new
            ' row. For example, if it returns 58 and three rows are Added, they get 58, 59 and 60,
            ' in Rows order. Modified and deleted rows keep their RecordNo.
            Dim lngAuto As Long
            lngAuto = GetNextAuto()
            For Each r As DataRow In rs.Rows
                If r.RowState = DataRowState.Added Then
                    r("RecordNo") = lngAuto
                    lngAuto += 1
                End If
            Next
            Return UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    Public Function getlistforDirectDebit(ByVal dtTrnDate As Date, ByVal intBranchcode As Integer) As DataTable
        Dim sSQL As String
        Dim myTable As DataTable

        Try
            ' The branch is taken from the first four characters of the debit account number as
            ' text. For example, account 100200000123 gives "1002", which matches branch 1002. A
            ' null isprocess or ModeofPayment counts as 0, so only unprocessed requests with
            ' payment mode 2 and a positive account are returned.
            sSQL = "select * from insurancepremiumrequest where duedate ='" & GetDateStringForSQL(dtTrnDate) & _
            "' and substring(cast(debitaccountno as varchar(15)),1,4) = " & intBranchcode & _
            " and  debitaccountno  >0 and " & _
                        GetIsNullForSQL() & "(isprocess,0)=0 and " & GetIsNullForSQL() & "(ModeofPayment,0)=2 "
            myTable = OpenDataTable(sSQL)
            Return myTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getlistforDirectDebit", gModuleName, True)
        End Try
    End Function
    Public Function getlistforDirectFeesDebit(ByVal dtTrnDate As Date, ByVal intBranchcode As Integer) As DataTable
        Dim sSQL As String
        Dim myTable As DataTable

        Try
            ' Uses the same branch-from-account prefix and unprocessed test as
            ' getlistforDirectDebit, but it selects by premium type 'F' or 'M' and applies no
            ' payment-mode filter.
            sSQL = "select * from insurancepremiumrequest where duedate ='" & GetDateStringForSQL(dtTrnDate) & _
            "' and substring(cast(debitaccountno as varchar(15)),1,4) = " & intBranchcode & _
            " and  debitaccountno  >0 and " & GetIsNullForSQL() & "(isprocess,0)=0 and (Premiumtype='F' or Premiumtype='M') "
            myTable = OpenDataTable(sSQL)
            Return myTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getlistforDirectFeesDebit", gModuleName, True)
        End Try
    End Function
    Public Function getlistforDebitCard(ByVal dtTrnDate As Date, ByVal intBranchcode As Integer) As DataTable
        Dim sSQL As String
        Dim myTable As DataTable

        Try
            ' The branch here is matched on the branchcode column, not on the account prefix.
            ' Payment mode 6 selects these rows.
            sSQL = "select * from insurancepremiumrequest where duedate ='" & GetDateStringForSQL(dtTrnDate) & _
            "' and branchcode = " & intBranchcode & _
            " and " & GetIsNullForSQL() & "(isprocess,0)=0 and " & GetIsNullForSQL() & "(ModeofPayment,0)=6 "
            myTable = OpenDataTable(sSQL)
            Return myTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getlistforDebitCard", gModuleName, True)
        End Try
    End Function
    Public Function GetListForShareDividendPaymentVouchers(ByVal dtTrnDate As Date, ByVal intBranchcode As Integer) As DataTable
        Dim sSQL As String
        Dim myTable As DataTable
        Dim sIsNull As String = GetIsNullForSQL()
        Try
            ' Lowering premiumtype makes the match ignore the case of stored values, so 'Issue'
            ' and 'ISSUE' both match 'issue'. A null status or isprocess counts as 0.
            sSQL = "select * from insurancepremiumrequest where duedate ='" & GetDateStringForSQL(dtTrnDate) & _
            "' and branchcode = " & intBranchcode & _
            " and " & sIsNull & "(isprocess,0)=0 and " & sIsNull & "(status,0)=0 and lower(premiumtype) in ('appl.','issue','transfer','reissue','byback','fees') "
            myTable = OpenDataTable(sSQL)
            Return myTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForShareDividendPaymentVouchers", gModuleName, True)
        End Try
    End Function
    Public Function getlistforECSDebit(ByVal dtTrnDate As Date, ByVal intBranchcode As Integer) As DataTable
        Dim sSQL As String
        Dim myTable As DataTable

        Try
            ' Rows are picked by ESCTrnDate rather than duedate, with payment mode 3 and the
            ' account-prefix branch test.
            sSQL = "select * from insurancepremiumrequest where ESCTrnDate ='" & GetDateStringForSQL(dtTrnDate) & _
            "' and substring(cast(debitaccountno as varchar(15)),1,4) = " & intBranchcode & _
            "  and " & GetIsNullForSQL() & "(isprocess,0)=0 and " & GetIsNullForSQL() & "(ModeofPayment,0)=3 "
            myTable = OpenDataTable(sSQL)
            Return myTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getlistforDirectDebit", gModuleName, True)
        End Try
    End Function
    Public Function getListOfInsurancePremiumReceived(ByVal dtRecDate As Date) As DataTable
        Dim sSQL As String
        Dim myTable As DataTable

        Try
            ' Status is not wrapped in the null function, so rows whose status is null fail
            ' "status = 0" and are left out, while a null isprocess becomes 0 and is excluded
            ' anyway.
            sSQL = "select * from insurancepremiumrequest where RecDate ='" & GetDateStringForSQL(dtRecDate) & _
           "' and " & GetIsNullForSQL() & "(isprocess,0)=1 and status =0"
            myTable = OpenDataTable(sSQL)
            Return myTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getListOfInsurancePremiumReceived", gModuleName, True)
        End Try
    End Function

    Public Function getListOfInsurancePremiumReceivedPolicyNo(ByVal pPolicyNo As Long, ByVal pPremiumType As String) As DataTable
        Dim sSQL As String
        Dim myTable As DataTable

        Try
            ' Returns processed, status-0 requests for one policy and one premium type. Quotes in
            ' the type are doubled before it is embedded.
            sSQL = "select * from insurancepremiumrequest where Policynumber=" & pPolicyNo & _
            " and premiumtype='" & Replace(pPremiumType, "'", "''") & "' and " & GetIsNullForSQL() & "(isprocess,0)=1 and status =0"
            myTable = OpenDataTable(sSQL)
            Return myTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getListOfInsurancePremiumReceivedPolicyNo", gModuleName, True)
        End Try
    End Function

    Public Function getlistForDayEndVoucher(ByVal bytInsuranceType As Byte) As DataTable
        Try
            ' Only requests whose daily transaction is authorised and has a null or 0 status are
            ' returned. Each row carries the request columns only (i.*).
            Dim sSQL As String = "select i.* from dailytransactions d inner join  insurancepremiumrequest  i on d.auto = i.dailyauto and d.branchcode =i.branchcode and d.trndate =i.recdate where insurancetype =" & bytInsuranceType & " and isprocess=1 and i.status =0  and d.authorised=1  and " & GetIsNullForSQL() & "(d.status,0) =0"
            Dim myTable As DataTable = OpenDataTable(sSQL)
            Return myTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getlistForDayEndVoucher", gModuleName, True)
        End Try
    End Function

    Public Function GetNextAuto() As Integer
        Try
            Dim sSQL As String
            Dim myTable As DataTable
            ' Gives one past the current maximum AUTO, for example 58 when the highest is 57. On
            ' an empty table max() is NULL, and 1 is returned.
            sSQL = "select max(AUTO)+ 1 as NewValue from InsurancePremiumRequest"
            myTable = OpenDataTable(sSQL, TableName)
            If myTable.Rows.Count > 0 Then
                Return IIf(IsDBNull(myTable.Rows(0).Item(0)), 1, myTable.Rows(0).Item(0))
            Else
                myTable = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAuto", gModuleName, True)
        End Try
    End Function
End Class
