' Data-access methods for daily transactions and related tables, built on DataCommon helpers. Each
' method builds one SQL string by joining its parameters into the text, runs it through
' ExecuteQuery, ExecuteScalar, OpenDataTable or UpdateDataTable, and wraps any exception with
' LANVOVEXError before rethrowing it, so callers see failures as exceptions rather than as a False
' or empty result. The only state the methods share is what DataCommon supplies: DBType,
' TableName, dbHelper and g_modName. The forward interest cheque pair depends on call order: the
' deposit master update only finds a cheque once updateForwardintChqDetailsByDepAcno has set its
' paid date.
Imports System.Text
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Imports System.Text.RegularExpressions

Partial Public Class dDailytransactions
    Inherits DataCommon

#Region "4 File"

    'Update Loan details for Due Int/penal/charges
    Public Function UpdateLoanDetForInd7Int(ByVal pAcno As Double, ByVal pAmount As Decimal, ByVal pInd As Short) As Boolean
        ' pInd picks the column that is reduced by pAmount: 1 is DueInterest, 2 is DuePenal, 3 is
        ' Duecharges. The null wrapper from GetIsNullForSQL counts a NULL due as 0, so taking 150
        ' off a NULL DueInterest stores -150, and taking 150 off 400 stores 250.
        Dim comm As New StringBuilder
        Try
            If pInd = 1 Then
                comm.Append("update Loandetails set DueInterest = " & GetIsNullForSQL() & "(DueInterest,0) - " & pAmount & " where acno=" & pAcno)
            ElseIf pInd = 2 Then
                comm.Append("update Loandetails set DuePenal = " & GetIsNullForSQL() & "(DuePenal,0) -" & pAmount & " where acno=" & pAcno)
            ElseIf pInd = 3 Then
                comm.Append("update Loandetails set Duecharges = " & GetIsNullForSQL() & "(Duecharges,0) -" & pAmount & " where acno=" & pAcno)
            End If

            ' The count of rows changed is not checked, so True only means the statement ran
            ' without an exception.
            ExecuteQuery(comm.ToString, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateChargesDetailsInAcMst", g_modName, True)
        Finally
            comm = Nothing
        End Try
    End Function
    ''' <summary>
    ''' iRecNo is a comma-separated list of Auto values that is placed as-is inside IN (...), so
    ''' every listed row gets the same Supervisor value.
    ''' </summary>
    Public Function UpdateValidTransactions(ByVal iRecNo As String, ByVal iSupervisor As Integer) As Boolean
        Try
            ' The pattern allows only digits, whitespace, commas and hyphens. "12, 15,18" passes
            ' and "12;x" raises ArgumentException. Nothing skips the check entirely, and an empty
            ' string matches because of the * quantifier.
            If iRecNo IsNot Nothing AndAlso Not Regex.IsMatch(iRecNo, "^[\d\s,\-]*$") Then
                Throw New ArgumentException("Invalid record list.", "iRecNo")
            End If
            ExecuteQuery(" Update DailyTransactions Set Supervisor = " & iSupervisor & " Where Auto In (" & iRecNo & ")", True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateValidTransactions", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Works like UpdateValidTransactions, but the list holds TDBatchNumber values, so every row of
    ''' each listed batch is updated, not single rows.
    ''' </summary>
    Public Function UpdateValidTransactionsWithTDBatchNumber(ByVal iRecNo As String, ByVal iSupervisor As Integer) As Boolean
        Try
            If iRecNo IsNot Nothing AndAlso Not Regex.IsMatch(iRecNo, "^[\d\s,\-]*$") Then
                Throw New ArgumentException("Invalid batch list.", "iRecNo")
            End If
            ExecuteQuery(" Update DailyTransactions Set Supervisor = " & iSupervisor & " Where TDBatchNumber In (" & iRecNo & ")", True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateValidTransactions", g_modName, True)
        End Try
    End Function

    Public Function GetBackDateTransRecord(ByVal pAutoNo As Integer) As DataTable
        Try
            ' GetSelectQuery supplies the base select for BackDatedTrans, and only the AutoNo
            ' filter is appended here.
            Return OpenDataTable(dbHelper.GetSelectQuery("BackDatedTrans") & " where AutoNo=" & pAutoNo, "BackDatedTrans", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBackDateTransRecord", g_modName, True)
        End Try
    End Function

    Public Function IsBackdatedTrnApproved(ByVal lngAuto As Long) As Byte
        Try
            Dim sql As String = "select " & GetIsNullForSQL() & "(IsApproved,0)  from BackDatedTrans where autono = " & lngAuto
            Dim objData As Object = ExecuteScalar(sql, True)

            ' No matching row and a NULL IsApproved both come back as 0. A stored value outside
            ' 0-255 makes CByte throw, and the error is rethrown through LANVOVEXError.
            If IsNothing(objData) = True Or IsDBNull(objData) = True Then
                Return 0
            Else
                Return CByte(CInt(objData))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsBackdatedTrnApproved", g_modName, True)
        End Try
    End Function

    'To get the list of backdate trns for Authorisation
    Public Function GetListForBackDateTrnAutho() As DataTable
        Try
            ' Authorised is wrapped in the null function, so rows with a NULL Authorised are
            ' listed as pending along with rows holding 0.
            Return OpenDataTable(dbHelper.GetSelectQuery("BackDatedTrans") & " Where " & GetIsNullForSQL() & "(Authorised,0) = 0", "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForBackDateTrnAutho", g_modName, True)
        End Try
    End Function

    Public Function PassRejectBackDatedTrn(ByRef dt As DataTable) As Boolean
        Try
            ' The whole table, including any row edits the caller made, is handed to
            ' UpdateDataTable, and its result is returned unchanged.
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectBackDatedTrn", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Despite its name, intBranchcode is compared with the transactioncode column, and lngScrollID
    ''' with scrollid. The target rows are those of voucher type 32 in that scroll that have a
    ''' matching TrnLoanDetails row on Auto, BranchCode and TrnDate.
    ''' </summary>
    Public Function UpdateTransactionAmountByTDBatchNumber(ByVal lngScrollID As Long, ByVal intBranchcode As Integer) As Boolean
        Dim sql As New StringBuilder
        Try
            ' Only Oracle and SqlServer build a statement. For any other DBType the builder stays
            ' empty and that empty text is passed to ExecuteQuery.
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.Oracle
                    ' Oracle gets correlated subqueries instead of an UPDATE with FROM. The
                    ' row-value comparison on (Auto, BranchCode, trndate) and the value subquery
                    ' are both single-row forms, so Oracle raises an error if more than one
                    ' voucher type 32 row matches. Only amount is set here.
                    sql.Append("update dailytransactions  set amount = (select recprinciple from dailytransactions d,TrnLoanDetails t where ")
                    sql.Append(" d.Auto = t.DailyAuto and d.BranchCode =t.BranchCode and ")
                    sql.Append(" d.TrnDate = t.TrnDate And d.scrollid = " & lngScrollID)
                    sql.Append(" and  d.VoucherType =32 and d.transactioncode =" & intBranchcode)
                    sql.Append(" ) where (Auto, BranchCode,trndate)= (select t.DailyAuto  ,t.BranchCode,t.trndate ")
                    sql.Append(" from dailytransactions d,TrnLoanDetails t where d.Auto = t.DailyAuto and d.BranchCode =t.BranchCode ")
                    sql.Append(" and d.TrnDate = t.TrnDate And d.scrollid = " & lngScrollID)
                    sql.Append(" and  d.VoucherType =32 and d.transactioncode =" & intBranchcode & ")")
                Case EnumClass.DataBaseTypeEnum.SqlServer
                    ' The SQL Server form joins TrnLoanDetails through FROM and also recomputes
                    ' CurrencyAmount. With recprinciple 1000 and CurrencyRate 1.5, amount becomes
                    ' 1000 and CurrencyAmount becomes 1500.
                    sql.Append("update dailytransactions  set CurrencyAmount =recprinciple * CurrencyRate,amount = recprinciple from TrnLoanDetails t ")
                    sql.Append(" where dailytransactions.Auto = t.DailyAuto and dailytransactions.BranchCode =t.BranchCode and ")
                    sql.Append(" dailytransactions.TrnDate = t.TrnDate And dailytransactions.scrollid = " & lngScrollID)
                    sql.Append(" and  dailytransactions.VoucherType =32 and dailytransactions.transactioncode =" & intBranchcode)
            End Select
            ExecuteQuery(sql.ToString, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateTransactionAmountByTDBatchNumber", g_modName, True)
        Finally
            sql = Nothing
        End Try
    End Function

    Public Function GetRsForSecurityAuctionTransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
        Dim strSQL As String = String.Empty
        Try
            ' Returns only the Auto keys of rows in the batch that are still live (status 0),
            ' unauthorised and of voucher type 1076.
            strSQL = "Select Auto From dailytransactions where branchcode = " & iBranchCode & _
            " and scrollid = " & iBatchID & " and status = 0 and authorised = 0 and vouchertype=" & 1076 & ""
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForPensionPaymentTransferBatch", g_modName, True)
        End Try
    End Function

    Public Function GetBranchCashLimits(ByVal pBranchCode As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim strSQL As String = String.Empty
        Try
            ' The currency code is upper-cased on both sides, so the match ignores case, and its
            ' quotes are doubled, so a'b becomes 'A''B'. A Nothing pCurrencyCode throws on
            ' ToString, and that exception is wrapped like any other.
            strSQL = dbHelper.GetSelectQuery("BranchCashLimit") & " where branchcode = " & pBranchCode & " and UPPER(CurrencyCode)='" & pCurrencyCode.ToString().ToUpper().Replace("'", "''") & "'"
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchCashLimits", g_modName, True)
        End Try
    End Function
    Public Function updateForwardintChqDetailsByDepAcno(ByVal pTrnDate As Date, ByVal pAcno As Double, ByVal pChequeNo As Integer, ByVal pOpr As Integer, ByVal pDepno As Integer) As Short
        Dim RecsEffected As Integer
        Dim lcommandtxt As String
        Try

            ' Marks a forward interest cheque as paid on pTrnDate, with pOpr as both paid operator
            ' and supervisor. It only matches cheques dated on or before pTrnDate that are
            ' issue-authorised, printed, have paidstatus 1 and have no paid date yet. Because of
            ' the paiddate is null condition, a second call for the same cheque changes no rows
            ' and returns 0.
            lcommandtxt = "update forwardintchq  set PaidDate = '" & GetDateStringForSQL(pTrnDate, False) & "',PaidOperator= " & pOpr & ",PaidSupervisor=" & pOpr & ",ispaidauthorised = 1 " & _
                           " where chequedate <='" & GetDateStringForSQL(pTrnDate, False) & _
                           "' and chqglacno <> 0 and isissueauthorised = 1  and printdate is not null and paiddate is null" & _
                                                   " and isnull(paidstatus, 0) = 1 " & _
                                                     " and Acno = " & pAcno & " and DepositNo = " & pDepno & " and chequeno =" & pChequeNo
            RecsEffected = ExecuteQuery(lcommandtxt, True, 180)
            ' CShort narrows the affected count. A count above 32767 would throw
            ' OverflowException, which is then wrapped.
            Return CShort(RecsEffected)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "updateForwardintChqDetailsByDepAcno", g_modName, True)
        End Try

    End Function
    Public Function updateDepositMasterForFwdIntChqByDepAcno(ByVal pTrnDate As Date, ByVal pAcno As Double, ByVal pChequeNo As Integer, ByVal pOpr As Integer, ByVal pDepno As Integer) As Short
        Dim RecsEffected As Integer
        Dim qry As String
        Dim rstForwardIntChq As DataTable
        Try
            ' Same filters as the paid-marking update, except that paiddate must now be set, so
            ' this finds the cheque only after updateForwardintChqDetailsByDepAcno has run.
            qry = "select * from forwardintchq  where chequedate <='" & GetDateStringForSQL(pTrnDate, False) & _
                                   "' and chqglacno <> 0 and isissueauthorised = 1  and printdate is not null and paiddate is not null" & _
                                                           " and isnull(paidstatus, 0) = 1 " & _
                                                             " and Acno = " & pAcno & " and DepositNo = " & pDepno & " and chequeno =" & pChequeNo

            rstForwardIntChq = OpenDataTable(qry, "", True)
            ' Only the first matching row is used. Its Chequeamount is added to interestpaid, with
            ' NULL treated as 0, and interestpaiddate is set to pTrnDate. For example,
            ' interestpaid 2500 and a cheque of 300 leave 2800.
            If rstForwardIntChq.Rows.Count > 0 Then
                qry = "update depositmaster set interestpaiddate= '" & GetDateStringForSQL(pTrnDate, False) & "',interestpaid=" & GetIsNullForSQL() & _
                "(interestpaid,0) + " & rstForwardIntChq.Rows(0).Item("Chequeamount") & _
                " where acno = " & rstForwardIntChq.Rows(0).Item("Acno") & _
                " and depositnumber  =" & rstForwardIntChq.Rows(0).Item("Depositno")
                RecsEffected = ExecuteQuery(qry, True, 180)
            End If
            ' When no cheque matched, RecsEffected keeps its default of 0 and 0 is returned.
            Return CShort(RecsEffected)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "updateDepositMasterForFwdIntChqByDepAcno", g_modName, True)
        Finally
            rstForwardIntChq = Nothing
        End Try
    End Function
    Public Function GetRiskCategoryAcs(ByVal pBranchCode As Integer, ByVal scrollId As Long) As DataTable
        Dim strSQL As String = String.Empty
        Try
            ' Returns one row per account, currency, customer and debit/credit direction in the
            ' scroll, for accounts of base type 2, 3 or 4. Operator, entry node and Auto are taken
            ' as the maximum in each group, so three debit rows on one account collapse to one row
            ' that carries the highest Auto.
            strSQL = "select d.acno,a.currencycode,max(d.operator) operatorid,max(d.EntryNode) EntryNode,d.crdr,max(d.auto) DailyAuto,a.basetype,a.customernumber"
            strSQL &= " from dailytransactions d inner join accounts a on d.acno=a.acno and a.basetype in (2,3,4) "
            strSQL &= " where d.branchcode=" & pBranchCode & " and d.scrollid= " & scrollId
            strSQL &= " group by a.customernumber,a.basetype,a.currencycode,d.acno,d.crdr "
            Return OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRiskCategoryLimitExceededAcs", g_modName, True)
        End Try
    End Function

    Public Function UpdateGlTrnasctions(lngGlTrnAuto As Long, decAmount As Decimal)
        Try
            ' decAmount is added to the current amount, so a negative value reduces it. For
            ' example, amount 500 and decAmount -120 leave 380.
            Dim str As String = "Update dailytransactions set amount=amount + " & decAmount & " where auto =" & lngGlTrnAuto
            ExecuteQuery(str, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateGlTrnasctions", g_modName, True)
        End Try
    End Function
    Public Function GetRSForLoanFromTrnDeletionForCash(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
        Dim strSQL As String
        Try
            ' iBranchCode is compared with transactioncode, and the transactioncode <> branchcode
            ' condition keeps only rows whose branch code differs from it. The rows must also be
            ' authorised, in batch iBatchID, with type below 26, voucher type 32 and
            ' VoucherTakenFrom 13.
            strSQL = dbHelper.GetSelectQuery("dailytransactions") & " where transactioncode = " & iBranchCode & _
                    " and transactioncode <> branchcode and tdbatchnumber = " & iBatchID & " and authorised = 1  " & _
                    " and type < 26 and vouchertype  = " & 32 & " and vouchertakenfrom  = " & 13
            Return OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSForLoanFromTrnDeletionForCash", g_modName, True)
        End Try
    End Function
    Public Function GetListForDenominationPrint(ByVal lgBranchId As Integer, Optional ByRef pCurrencyCode As String = "", Optional ByVal pAutoNo As Integer = 0, _
                                                Optional ByVal blnUnAutho As Boolean = False, Optional ByVal intOpr As Integer = 0) As DataTable
        Dim sql As String = ""

        Dim strTemp As String = ""
        Try
            ' The authorised filter is kept in sql and applied to both halves of the UNION below.
            ' blnUnAutho True selects pending rows (0) and False selects authorised rows (1).
            If blnUnAutho = True Then sql = " and d.authorised = 0 " Else sql = " and d.authorised = 1 "
            strTemp = "select d.auto,a.acno,a.name,d.depositnumber,t.name as trntype, d.chequenumber,d.particulars, "
            If blnUnAutho = True Then
                ' Amount: when the batch has a live, authorised voucher type 1038 row, that row's
                ' Amount is shown. Otherwise d.amount is shown plus the commission and exchange
                ' from trnremitdetails for the same row. With amount 1000, commission 20 and
                ' exchange 5, the result is 1025.
                strTemp = strTemp & " " & GetIsNullForSQL() & "((select Amount from Dailytransactions where TDBatchNumber=d.TDBatchNumber and VoucherType=1038 and status=0 and authorised=1),d.amount + " & GetIsNullForSQL() & "((select sum(" & GetIsNullForSQL() & _
                             "(rm.commission,0)+" & GetIsNullForSQL() & "(rm.exchange,0)) from  trnremitdetails rm where rm.trndate=d.trndate " & _
                             " and rm.branchcode=d.branchcode and rm.auto=d.auto),0)) as Amount, "
            Else
                ' In the authorised case the addition is instead the sum of live batch rows with
                ' account type 1 or 2 and the same crdr, taken from other accounts or from the
                ' same account with VoucherTakenFrom 151.
                strTemp = strTemp & " " & GetIsNullForSQL() & "((select Amount from Dailytransactions where TDBatchNumber=d.TDBatchNumber and VoucherType=1038 and status=0 and authorised=1),d.amount + " & GetIsNullForSQL() & _
                                      "((select sum(amount) from dailytransactions dt where dt.tdbatchnumber=d.tdbatchnumber and ((d.acno <> dt.acno) or (d.acno = dt.acno and dt.vouchertakenfrom = 151)) and dt.actype in(1,2)" & _
                                      " and dt.crdr = d.CRDR and dt.status = 0 ),0)) as Amount, "
            End If
            ' First half: cash-type rows (crdr 1 or 4), or crdr 3 or 6 rows whose amount differs
            ' from currencyamount, on this branch. It excludes head office accounts, types 18 and
            ' 26 and voucher type 7. Rows with VoucherTakenFrom 71 are kept only when they carry a
            ' deposit number.
            strTemp = strTemp & " d.crdr,d.currencycode,d.currencyamount,d.currencyrate ,d.TokenID  " & _
        " from dailytransactions d,accounts a,transactiontype t" & _
        " where d.type<>18 and d.type<30 and " & GetIsNullForSQL() & _
        "(d.status,0)=0 and ((d.crdr=1 or d.crdr=4) " & _
        " or (((d.crdr=3 or d.crdr=6) and  d.amount<>d.currencyamount and  d.vouchertype <> 77 and d.VoucherTakenFrom=13))) " & _
        "and d.acno not in (select hoaccountnumber from branchhoaccounts) " & _
        " and d.type <> 26 and ((d.VoucherTakenFrom = 71 and d.DepositNumber > 0) or (d.VoucherTakenFrom <> 71)) " & _
        " and d.vouchertype not in(7)" & _
        " and t.code=d.type " & sql & " and a.acno = d.acno " & _
        " and d.branchcode=" & lgBranchId & " and ((a.BaseType <> 1 and d.VoucherTakenFrom =71 )" & _
        " or (a.BaseType = 1 and d.CrDr=4 and d.VoucherTakenFrom =71) or (d.VoucherTakenFrom not in (71,151) and a.BaseType=1) or (a.BaseType<>1 and d.VoucherTakenFrom<>71)) "
            ' String.Concat with "" turns a Nothing currency code into an empty string, so Trim
            ' cannot fail. The optional filters are appended to each half separately, because each
            ' WHERE clause binds to only one side of the UNION.
            If String.Concat(pCurrencyCode, "").Trim <> "" Then
                strTemp = strTemp & " and d.currencycode='" & pCurrencyCode.Replace("'", "''") & "'"
            End If
            If pAutoNo > 0 Then
                strTemp = strTemp & " and d.auto=" & pAutoNo
            End If
            If intOpr > 0 Then
                strTemp = strTemp & " and d.Operator=" & intOpr
            End If
            strTemp = strTemp & "  "
            ' Limits the first half to rows entered at the branch that owns them, and drops the
            ' voucher type 1038 rows whose amount already feeds the Amount column.
            strTemp = strTemp & " and d.branchcode=d.transactioncode and d.vouchertype <> 1038 "
            ' UNION also removes rows that are duplicated between the two halves.
            strTemp = strTemp & " Union "

            ' Second half: crdr 3 or 6 rows posted for lgBranchId from another branch. Its
            ' fallback Amount is d.amount plus the live crdr 1 rows of other accounts in the
            ' batch, minus those of voucher type 25. With 50, 800 and 100, that gives 750.
            strTemp = strTemp & " select d.auto,a.acno,a.name,d.depositnumber,t.name as trntype, d.chequenumber,d.particulars," _
            & GetIsNullForSQL() & _
            "((select Amount from Dailytransactions where TDBatchNumber=d.TDBatchNumber and VoucherType=1038 and status=0 and authorised=1),d.amount + " & GetIsNullForSQL() & "((select sum(amount) from dailytransactions dt where " & _
            "dt.tdbatchnumber=d.tdbatchnumber and d.acno <> " & _
            "dt.acno and dt.actype in(1,2) and dt.crdr = 1 and dt.status = 0 and dt.vouchertype<>25 and dt.Acno not in (select HOAccountNumber from BranchHOAccounts) " & _
            " and dt.Type <> 26 and dt.vouchertype <> 1038 ),0)" & _
            " - " & GetIsNullForSQL() & "((select sum(amount) from dailytransactions dt where " & _
            "dt.tdbatchnumber=d.tdbatchnumber and d.acno <> " & _
            "dt.acno and dt.actype in(1,2) and dt.crdr = 1 and dt.status = 0 and dt.vouchertype=25 and dt.Acno not in (select HOAccountNumber from BranchHOAccounts) " & _
            " and dt.Type <> 26 and dt.vouchertype <> 1038 ),0)) as Amount,d.crdr,d.currencycode,d.currencyamount,d.currencyrate ,d.TokenID  from " & _
            "dailytransactions d,accounts a,transactiontype t where d.type<>18 and d.type<30 and " & _
            GetIsNullForSQL() & _
            "(d.status,0)=0 and (d.crdr=3 or d.crdr=6) and d.branchcode<>d.transactioncode and d.vouchertype <> 77 and d.acno not in (select hoaccountnumber from branchhoaccounts)" & _
            " and d.vouchertype not in(7)" & _
            " and t.code=d.type " & sql & _
            " and a.acno = d.acno and d.transactionCode=" & lgBranchId & " and d.type <> 26 and ((d.VoucherTakenFrom = 71" & _
            " and d.DepositNumber > 0) or (d.VoucherTakenFrom <> 71)) " & _
            " and d.TDBatchNumber in (select tdbatchnumber from dailytransactions where crdr in (1,4) and (denominationflag is null or denominationflag=0) and (cashierauto is null or cashierauto=0) ) " & _
            " and d.TDBatchNumber not in (select tdbatchnumber from dailytransactions where type is not null and type=18) "
            If String.Concat(pCurrencyCode, "").Trim <> "" Then
                strTemp = strTemp & " and d.currencycode='" & pCurrencyCode.Replace("'", "''") & "'"
            End If
            If pAutoNo > 0 Then
                strTemp = strTemp & " and d.auto=" & pAutoNo
            End If
            If intOpr > 0 Then
                strTemp = strTemp & " and d.Operator=" & intOpr
            End If
            ' Batches already linked to a cashier entry are dropped from the second half.
            strTemp = strTemp & " and d.TDBatchNumber not in (select tdbatchnumber from dailytransactions where cashierauto is not null and cashierauto > 0) "
            ' The ORDER BY applies to the combined UNION result, not only to the second select.
            strTemp = strTemp & " and d.vouchertype <> 1038 order by auto"
            Return OpenDataTable(strTemp, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDenominationEntry", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows in vUnTalliedTransferBatch for each transaction code. A zero or negative
    ''' intBranchcode returns counts for every branch, and a positive one returns at most one row.
    ''' </summary>
    Public Function getNoofUnTalliedBatchForTrf(Optional ByVal intBranchcode As Integer = 0) As DataTable
        Try
            Dim sql As String = "select transactioncode,count(*) NoofVch from vUnTalliedTransferBatch"
            If intBranchcode > 0 Then sql = sql & " where transactioncode = " & intBranchcode
            sql = sql & " group by transactioncode "
            Return OpenDataTable(sql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getNoofUnTalliedBatchForTrf", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same shape as the transfer count, but it reads vUnTalliedCashBatch.
    ''' </summary>
    Public Function getNoofUnTalliedBatchForCash(Optional ByVal intBranchcode As Integer = 0) As DataTable
        Try
            Dim sql As String = "select transactioncode,count(*) NoofVch from vUnTalliedCashBatch"
            If intBranchcode > 0 Then sql = sql & " where transactioncode = " & intBranchcode
            sql = sql & " group by transactioncode "
            Return OpenDataTable(sql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getNoofUnTalliedBatchForCash", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same shape again, but it reads vUnTalliedInterBranchBatch.
    ''' </summary>
    Public Function getNoofUnTalliedBatchForInterBranchGLAccount(Optional ByVal intBranchcode As Integer = 0) As DataTable
        Try
            Dim sql As String = "select transactioncode,count(*) NoofVch from vUnTalliedInterBranchBatch"
            If intBranchcode > 0 Then sql = sql & " where transactioncode = " & intBranchcode
            sql = sql & " group by transactioncode "
            Return OpenDataTable(sql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getNoofUnTalliedBatchForInterBranchAccount", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same shape again, but it reads vUnTalliedCrossCurrencyBatch.
    ''' </summary>
    Public Function getNoofUnTalliedBatchForNostroGLAccount(Optional ByVal intBranchcode As Integer = 0) As DataTable
        Try
            Dim sql As String = "select transactioncode,count(*) NoofVch from vUnTalliedCrossCurrencyBatch"
            If intBranchcode > 0 Then sql = sql & " where transactioncode = " & intBranchcode
            sql = sql & " group by transactioncode "
            Return OpenDataTable(sql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getNoofUnTalliedBatchForNostroGLAccount", g_modName, True)
        End Try
    End Function

    Public Function IsNewRDAutho(ByVal dblAcno As Double, ByVal intDepositNumber As Integer) As Boolean
        Try
            ' Counts unauthorised voucher type 51 rows for the account and deposit number.
            Dim sql As String = "select count(*) From dailytransactions where acno =" & dblAcno & _
                " and DepositNumber =" & intDepositNumber & " and Authorised=0 and vouchertype = " & _
                51
            Dim objCnt As Object = ExecuteScalar(sql, True)
            ' True only when no such pending row exists. Two pending rows give a count of 2 and a
            ' result of False.
            If CInt(objCnt) = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsNewRDAutho", g_modName, True)
        End Try
    End Function

    Public Function GetRsForUtilityReceiptTransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
        Dim strSQL As String = String.Empty
        Try
            ' Returns the full daily transaction rows of batch iBatchID at the branch that are
            ' still live, unauthorised and of voucher type 9.
            strSQL = dbHelper.GetSelectQuery("dailytransactions") & " where branchcode = " & iBranchCode & _
            " and scrollid = " & iBatchID & " and status = 0 and authorised = 0 and vouchertype=" & 9
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForUtilityReceiptTransferBatch", g_modName, True)
        End Try
    End Function
#End Region

End Class
