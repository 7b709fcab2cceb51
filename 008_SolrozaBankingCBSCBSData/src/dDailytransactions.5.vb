' Reads and moves banking transaction rows, which sit either in the DailyTransactions table for
' the current working day or in per-month tables whose name comes from a date. Each method builds
' a SQL string and runs it through the inherited ExecuteQuery, ExecuteScalar or OpenDataTable
' helpers. Several lookups first compare a transaction date with a working date to choose between
' the live daily table and the month table from GetTrnMonthTableName. Transfer2MonthlyTable copies
' the daily table into its month table. The reads mostly keep only authorised rows whose status is
' null or zero, and every method wraps any exception through LANVOVEXError and rethrows it.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Utils.Functionality
Imports System.Configuration

Partial Public Class dDailytransactions
    Inherits DataCommon



    ''' <summary>
    ''' Copies the daily table into the month table for pWorkingDate. The target name is "Trn", then
    ''' what GetMonthName returns for the month number, then the four-digit year. pWorkingDate is
    ''' ByRef but is only read here.
    ''' </summary>
    Public Function Transfer2MonthlyTable(ByRef pWorkingDate As Date) As Boolean

        Dim vSelSql As String, vInsSQL As String
        Dim vMonthTable As String
        Try

            vMonthTable = "Trn" & GetMonthName(Month(pWorkingDate), True) & Year(pWorkingDate)
            ' Deleting that date's rows first means running the transfer twice for the same date
            ' replaces the rows instead of adding them a second time.
            vSelSql = "Delete from " & vMonthTable & " where TrnDate = '" & GetDateStringForSQL(pWorkingDate, False) & "'"
            ' The two database types need different INSERT…SELECT forms. The insert has no date
            ' filter, so it copies every row the daily table holds, while the delete clears only
            ' pWorkingDate's rows.
            If DBType = DataBaseTypeEnum.ORACLE Then
                vInsSQL = "Insert into " & vMonthTable & "  " & dbHelper.GetSelectQuery(TableName)
            ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                vInsSQL = "Insert into " & vMonthTable & " as " & dbHelper.GetSelectQuery(TableName)
            End If

            ' The delete must run before the insert, or the freshly copied rows would be removed.
            ' Each statement gets a 180 timeout.
            ExecuteQuery(vSelSql, True, 180)
            ExecuteQuery(vInsSQL, True, 180)

            ' True is returned only after both statements finish. A failure in either one goes to
            ' the Catch and is rethrown, so callers never see False from this method.
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Transfer2MonthlyTable", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Reads the rows for one branch, date and auto value from the month table of TrnDate. If
    ''' sQuery is not blank, that text runs as given and the three filters are ignored. The optional
    ''' dt is handed to OpenDataTable along with the query.
    ''' </summary>
    Public Function GetRecForIBITFromMthly(ByVal BranchID As Integer, ByVal TrnDate As Date, ByVal auto_Renamed As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim sSQL As String
        Dim strTableName As String
        Try
            If sQuery.Trim = "" Then
                strTableName = GetTrnMonthTableName(TrnDate, True)
                ' Uses the field list of this class's own table against the month table, so both
                ' tables must share those columns.
                sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from " & strTableName & " where BranchCode = " & BranchID & " and trndate = '" & GetDateStringForSQL(TrnDate, False) & "' and auto = " & auto_Renamed

            Else
                sSQL = sQuery
            End If

            GetRecForIBITFromMthly = OpenDataTable(sSQL, dt, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecForIBITFromMthly", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns True when DailyTransactions holds no authorised, non-cancelled row for the account.
    ''' For example, one authorised row with null status gives a count of 1, so the result is False.
    ''' Month tables are not checked.
    ''' </summary>
    Public Function IsFirstTrnEntryofTheAc(ByVal dblAcNo As Double) As Boolean
        Dim vSQL As String
        Dim lgCount As Long
        Try
            vSQL = "Select Count(*) From DailyTransactions Where Acno=" & dblAcNo & " And " & GetIsNullForSQL() & "(Status,0)=0 And Authorised=1"
            lgCount = ExecuteScalar(vSQL, True)

            If lgCount > 0 Then
                IsFirstTrnEntryofTheAc = False
            Else
                IsFirstTrnEntryofTheAc = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecForIBITFromMthly", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Finds possible matches for a back-dated entry in the month table of vTrnDate. A row matches
    ''' when it has the same date, exact amount and branch, is authorised, has status null or 0, has
    ''' actype above 2 and is not system generated. Account names come from the join with accounts.
    ''' </summary>
    Public Function GetListForBackDatedTrn(ByVal lgBranchId As Integer, ByVal vTrnDate As Date, ByVal crTrnAmount As Decimal, ByVal intCrDr As Short, ByVal intTrnType As TransactionTypeEnum) As DataTable
        Dim vSQL As String, strTrnTables As String
        Dim strSQL As String
        Dim vTrnTypes As String = ""
        Dim objTransactionType As dTransactionType = New dTransactionType()
        Try

            objTransactionType = New dTransactionType()
            vSQL = " d.trndate='" & GetDateStringForSQL(vTrnDate, False) & "'  and d.amount=" & crTrnAmount & " and d.authorised=1 and " & GetIsNullForSQL() & "(d.status,0)=0  and d.branchcode=" & lgBranchId & " and d.actype>2"

            ' intCrDr 1 keeps crdr values below 4, and 2 keeps values 4 to 6. Any other value adds
            ' no crdr filter, so both sides are returned.
            If intCrDr = 1 Then
                vSQL = vSQL & " and d.crdr<4"
            ElseIf intCrDr = 2 Then
                vSQL = vSQL & " and d.crdr>3 and d.crdr<7"
            End If

            If (vTrnTypes <> "") And (intTrnType <> TransactionTypeEnum.SystemGenerated) Then
                vTrnTypes = Replace(vTrnTypes, "|", ",")
                vTrnTypes = Left(vTrnTypes, Len(vTrnTypes) - 1)
                vSQL = vSQL & " and d.type in (" & vTrnTypes & ")"
            End If

            strTrnTables = GetTrnMonthTableName(vTrnDate, True)
            ' Returns Nothing, not an empty table, when the month table does not exist, so callers
            ' must test for Nothing before reading rows.
            If CheckTableExists(strTrnTables) = False Then
                Return Nothing
            End If

            strSQL = "select d.auto,a.acno,a.name,d.amount,d.chequenumber,d.chequedate,d.particulars,d.crdr,d.type from " & strTrnTables & " d,accounts a where d.acno=a.acno and (d.systemgenerated=0 or d.systemgenerated is null) and "
            strSQL = strSQL & vSQL

            Return OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForBackDatedTrn", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists clearing entries (crdr 5 with a trnclgdetails row) for one branch within a date range
    ''' and an amount range. Optional cheque, clearing bank and clearing branch filters apply only
    ''' when they are above zero.
    ''' </summary>
    Public Function GetListForSpecifiedCriterias(ByVal lgBranchId As Integer, ByVal vWorkingdate As Date, ByVal vFDate As Date, ByVal vTDate As Date, ByVal crFAmount As Decimal, ByVal crTAmount As Decimal, ByVal lgChqNo As Integer, Optional ByVal authoUnautho As Short = 0, Optional ByVal iClgBk As Short = 0, Optional ByVal iClgBr As Short = 0) As DataTable
        Dim vSQL As String, vTrnSQL As String, strTrnTables As String = ""
        ' Despite its name, this holds the branch's current working date, and the date comparisons
        ' below use it.
        Dim lgCurrentBranchID As Object = GetWorkingDate(lgBranchId)
        Try

            ' Chooses the row source. If both ends equal the working date, only DailyTransactions
            ' is read. If the range starts earlier, ends on the working date and stays in one
            ' month, DailyTransactions is unioned with the month table of vFDate. Any other range
            ' within one month reads only that month table, and ranges crossing months use
            ' monthlytrnview. For example, a working date on the 15th with a range from the 1st to
            ' the 15th takes the union branch.
            If lgCurrentBranchID = vFDate AndAlso lgCurrentBranchID = vTDate Then
                strTrnTables = "(select trndate,chequenumber,amount,status,auto,crdr,acno,branchcode,actype,operator,supervisor,PassingIndicator from DailyTransactions)"
            ElseIf lgCurrentBranchID <> vFDate AndAlso lgCurrentBranchID = vTDate AndAlso vFDate.Month = vTDate.Month AndAlso vFDate.Year = vTDate.Year Then

                strTrnTables = "( select trndate,chequenumber,amount,status,auto,crdr,acno,branchcode,actype,operator,supervisor,PassingIndicator from DailyTransactions " & _
                 " union all " & _
                 " select trndate,chequenumber,amount,status,auto,crdr,acno,branchcode,actype,operator,supervisor,PassingIndicator from " & GetTrnMonthTableName(vFDate, True) & " ) "
            ElseIf vFDate.Month = vTDate.Month AndAlso vFDate.Year = vTDate.Year Then
                strTrnTables = "( select trndate,chequenumber,amount,status,auto,crdr,acno,branchcode,actype,operator,supervisor,PassingIndicator from " & GetTrnMonthTableName(vFDate, True) & " ) "
            Else
                strTrnTables = "( select trndate,chequenumber,amount,status,auto,crdr,acno,branchcode,actype,operator,supervisor,PassingIndicator from monthlytrnview ) "

            End If

            ' The crdr = 5 test sits inside the inner join, so only those rows survive. The
            ' supervisor is left-joined, so rows without one are kept, while the operator comes
            ' through the comma join on users and must exist. Particulars, statdesc, clgdesc,
            ' clgtype and returnindicator are returned as constants.
            vTrnSQL = "select c.trndate,a.acno,a.name,c.chequenumber,c.amount,'' as particulars,trd.bankcode clgBankCode,cb.name as cbkname,trd.branch clgBrCode,cbr.name as cbrname,'' as statdesc,'' as clgdesc,c.status,1 clgtype,0 returnindicator, u.Alphacode as operator ,u1.alphacode as supervisor ,a.CurrencyCode,at.alphacode,c.PassingIndicator " & _
                      " from " & strTrnTables & " c inner join trnclgdetails trd on c.auto = trd.auto and c.trndate = trd.trndate and c.crdr = 5 " & _
                      " left outer join clearingbanks cb on trd.bankcode=cb.code " & _
                      " left outer join clearingbranches cbr on trd.branch=cbr.code and cb.citycode=cbr.citycode and cbr.bankcode=cb.code " & _
                      " left outer join branchmaster b on b.code=c.branchcode and b.citycode=cb.citycode and b.citycode=cbr.citycode" & _
                      " left outer join users u1  on c.supervisor =u1.code " & _
                      " , accounts a,accounttype at,users u" & _
                      " where c.acno=a.acno and c.branchcode=" & lgBranchId & " and a.actype=at.code and a.currencycode=at.currencycode and c.actype=at.code and u.code = c.operator and c.actype=a.actype and a.currencycode=at.currencycode "

            ' BETWEEN includes both ends, so with amounts 0 and 1000 a 1000 entry is listed.
            ' crFAmount above crTAmount returns no rows.
            vSQL = " and c.trndate between '" & GetDateStringForSQL(vFDate, False) & "' and '" & GetDateStringForSQL(vTDate, False) & "' and c.amount between " & crFAmount & " and " & crTAmount

            If lgChqNo > 0 Then vSQL = vSQL & " and c.chequenumber=" & lgChqNo

            If iClgBk > 0 Then
                vSQL = vSQL & " and trd.bankcode=" & iClgBk
            End If

            If iClgBr > 0 Then
                vSQL = vSQL & " and trd.branch=" & iClgBr
            End If

            vTrnSQL = vTrnSQL & vSQL


            ' Results are ordered by date only, so rows within one day come in no guaranteed
            ' order.
            vTrnSQL = vTrnSQL & " order by c.trndate "

            GetListForSpecifiedCriterias = OpenDataTable(vTrnSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForSpecifiedCriterias", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' Sets printimmediate to 9 on the single row matching branch and auto. If no row matches,
    ''' nothing changes and True is still returned.
    ''' </summary>
    Public Function UpdateImmediatePrintFlag(ByVal lgBranchId As Integer, ByVal lgAuto As Integer) As Boolean
        Dim strSQl As String
        Try
            strSQl = "update dailytransactions set printimmediate=9 where branchcode=" & lgBranchId & " and auto=" & lgAuto
            ExecuteQuery(strSQl, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateImmediatePrintFlag", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Puts printimmediate back to 0 for the row matching branch and auto, the counterpart of the 9
    ''' set by UpdateImmediatePrintFlag.
    ''' </summary>
    Public Function UpdateDataNotFoundPrint(ByVal lgBranchId As Integer, ByVal lgAuto As Integer) As Boolean
        Dim strSQl As String
        Try
            strSQl = "update dailytransactions set printimmediate=0 where branchcode=" & lgBranchId & " and auto=" & lgAuto
            ExecuteQuery(strSQl, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateImmediatePrintFlag", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Looks up debit rows (CrDr from CashDR to TransferDR) for one deposit on pEffTrnDate with
    ''' exactly pAmount. The daily table is used when pEffTrnDate equals the WorkingDate passed in,
    ''' and the month table otherwise. An empty table means no matching installment row.
    ''' </summary>
    Public Function IsRDInstValidForReversal(ByVal pAcno As Long, ByVal pDepositNo As Short, ByVal pEffTrnDate As Date, ByVal pAmount As Decimal, ByVal WorkingDate As Date, Optional ByVal mCheckVoucherType As Boolean = True, Optional ByVal pTrnAuto As Integer = 0, Optional ByVal pIsfromAutho As Boolean = False) As DataTable
        Dim vSQL As String, strTrnTable As String
        Try
            strTrnTable = GetTrnMonthTableName(pEffTrnDate, True)

            If WorkingDate = pEffTrnDate Then
                strTrnTable = "DailyTransactions"
            Else
                strTrnTable = GetTrnMonthTableName(pEffTrnDate, True)
            End If

            ' With mCheckVoucherType set, only cash-withdrawal vouchers are kept. Without it, any
            ' voucher type in the CrDr range qualifies.
            If mCheckVoucherType Then
                vSQL = " Select " & dbHelper.GetFieldNames(TableName) & " from " & strTrnTable & " where AcNo = " & pAcno & " and DepositNumber = " & pDepositNo & " and TrnDate = '" & GetDateStringForSQL(pEffTrnDate, False) & "'   and Amount = " & pAmount & " and CrDr between " & TransactionDrCr.CashDR & " and " & TransactionDrCr.TransferDR & " and Vouchertype  = " & VoucherTypesEnum.CashWithDrawal
            Else
                vSQL = " Select " & dbHelper.GetFieldNames(TableName) & " from " & strTrnTable & " where AcNo = " & pAcno & " and DepositNumber = " & pDepositNo & " and TrnDate = '" & GetDateStringForSQL(pEffTrnDate, False) & "'   and Amount = " & pAmount & " and CrDr between " & TransactionDrCr.CashDR & " and " & TransactionDrCr.TransferDR
            End If

            ' A non-zero pTrnAuto narrows the search to that single transaction.
            If pTrnAuto <> 0 Then
                vSQL = vSQL & " and auto = " & pTrnAuto
            End If

            ' Unless called from authorisation, rows whose auto is already recorded as dailyauto
            ' in trnfixeddeposit are dropped. That record must have option type 2 and the same
            ' account, deposit, date and amount.
            If Not pIsfromAutho Then
                vSQL = vSQL & " and auto not in (select dailyauto from trnfixeddeposit where acno = " & pAcno & " and depositnumber = " & pDepositNo & " and EffDate =  '" & GetDateStringForSQL(pEffTrnDate, False) & "'  and optiontype = " & 2 & " and trnamount = " & pAmount & ")"
            End If
            IsRDInstValidForReversal = OpenDataTable(vSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsRDInstValidForReversal", g_modName, True)
        End Try
    End Function

    Public Function GetPrvPaidInstDt(ByVal pAcno As Double, ByVal pDepositNo As Short, ByRef pTillDate As Object) As Boolean
        Try
            Dim vSQL As String = ""

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPrvPaidInstDt", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists loan installment credits (CrDr below 4) for one account and date, with the principal,
    ''' interest, penal and charges split taken from TrnLoanDetails. Both the daily row and its loan
    ''' detail must have status null or 0, and the table comes from comparing the date with the
    ''' branch's working date.
    ''' </summary>
    Public Function GetLoanInstallmentReversalList(ByVal lgBranchId As Integer, ByVal dblOrgAcno As Double, ByVal vrOrgTrnDate As Date) As DataTable
        Dim vSQL As String, strDailyTable As String
        Dim dtCurrentWorkingDate As Date
        Try
            dtCurrentWorkingDate = GetWorkingDate(lgBranchId)

            If dtCurrentWorkingDate = vrOrgTrnDate Then
                strDailyTable = "DailyTransactions"
            Else
                strDailyTable = GetTrnMonthTableName(vrOrgTrnDate, True)
            End If

            vSQL = "SELECT D.Auto,D.Amount,T.Name,TL.RecPrinciple,TL.RecInterest, TL.RecPenal,TL.RecCharges FROM " & strDailyTable & " D,TransactionType T,TrnLoanDetails TL " & _
                   "Where TL.DailyAuto = D.Auto And TL.BranchCode = D.BranchCode And TL.Acno = D.Acno AND TL.TrnDate=D.TrnDate AND T.Code=D.Type AND D.CrDr<4 AND D.BranchCode=" & lgBranchId & _
                   " AND D.Acno=" & dblOrgAcno & " AND D.TrnDate='" & GetDateStringForSQL(vrOrgTrnDate, False) & "' AND D.VoucherType=" & VoucherTypesEnum.LoanInstallment & " AND D.Authorised=1 AND " & GetIsNullForSQL() & "(D.Status,0)=0 AND " & GetIsNullForSQL() & "(TL.Status,0)=0 ORDER BY D.Auto"

            GetLoanInstallmentReversalList = OpenDataTable(vSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanInstallmentReversalList", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists interest, penal, charge or extra silent-interest receipts for reversal. intLoanInd 1,
    ''' 2, 3 or 4 picks both the TrnLoanDetails due column and the voucher type, and the table again
    ''' depends on the branch's working date.
    ''' </summary>
    Public Function GetLoanInt_Pen_ChgListForReversal(ByVal intLoanInd As Short, ByVal lgBranchId As Integer, ByVal dblOrgAcno As Double, ByVal vrOrgTrnDate As Date) As DataTable
        Dim vSQL As String
        Dim vIPCGtableName As String = ""
        Dim pVoucherType As VoucherTypesEnum
        Dim strDailyTable As String = ""
        Dim dtCurrentWorkingDate As Date
        Try
            dtCurrentWorkingDate = GetWorkingDate(lgBranchId)

            If dtCurrentWorkingDate = vrOrgTrnDate Then
                strDailyTable = "DailyTransactions"
            Else
                strDailyTable = GetTrnMonthTableName(vrOrgTrnDate, True)
            End If

            If intLoanInd = 1 Then
                vIPCGtableName = "TL.DueInterest"
                pVoucherType = VoucherTypesEnum.InterestReceived
            ElseIf intLoanInd = 2 Then
                vIPCGtableName = "TL.DuePenal"
                pVoucherType = VoucherTypesEnum.PenaltyReceived
            ElseIf intLoanInd = 3 Then
                vIPCGtableName = "TL.DueCharges"
                pVoucherType = VoucherTypesEnum.ChargeReceived
            ElseIf intLoanInd = 4 Then
                vIPCGtableName = "d.amount as DueSilentInterest"
                pVoucherType = VoucherTypesEnum.LnAddlSilentInt
            End If

            ' Silent interest has no loan detail join, so the daily amount itself is returned
            ' under the name DueSilentInterest.
            If intLoanInd = 4 Then
                vSQL = "SELECT D.Auto,D.Amount,T.Name," & vIPCGtableName & " FROM " & strDailyTable & " D,TransactionType T Where T.Code=D.Type AND D.CrDr>4 AND D.BranchCode=" & lgBranchId & " AND D.Acno=" & dblOrgAcno & " AND D.TrnDate='" & GetDateStringForSQL(vrOrgTrnDate, False) & "' AND D.VoucherType=" & pVoucherType & " AND D.Authorised=1 AND " & GetIsNullForSQL() & "(D.Status,0)=0  ORDER BY D.Auto"
            ElseIf (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "MIDETIA" Then

                vSQL = "SELECT TL.DailyAuto as Auto,D.Amount,T.Name," & vIPCGtableName & " FROM " & strDailyTable & " D,TransactionType T,TrnLoanDetails TL Where TL.BranchCode = D.BranchCode And TL.Acno = D.Acno AND TL.TrnDate=D.TrnDate AND T.Code=D.Type AND D.CrDr>4 AND D.BranchCode=" & lgBranchId & " AND D.Acno=" & dblOrgAcno & " AND D.TrnDate='" & GetDateStringForSQL(vrOrgTrnDate, False) & "' AND D.VoucherType=" & pVoucherType & " AND D.Authorised=1 AND " & GetIsNullForSQL() & "(D.Status,0)=0 AND " & GetIsNullForSQL() & "(TL.Status,0)=0 ORDER BY D.Auto"

            Else
                ' By default the loan detail must also point back to the daily row through
                ' DailyAuto, giving one detail per transaction.
                vSQL = "SELECT D.Auto,D.Amount,T.Name," & vIPCGtableName & " FROM " & strDailyTable & " D,TransactionType T,TrnLoanDetails TL Where TL.DailyAuto = D.Auto And  TL.BranchCode = D.BranchCode And TL.Acno = D.Acno AND TL.TrnDate=D.TrnDate AND T.Code=D.Type AND D.CrDr>4 AND D.BranchCode=" & lgBranchId & " AND D.Acno=" & dblOrgAcno & " AND D.TrnDate='" & GetDateStringForSQL(vrOrgTrnDate, False) & "' AND D.VoucherType=" & pVoucherType & " AND D.Authorised=1 AND " & GetIsNullForSQL() & "(D.Status,0)=0 AND " & GetIsNullForSQL() & "(TL.Status,0)=0 ORDER BY D.Auto"
            End If


            GetLoanInt_Pen_ChgListForReversal = OpenDataTable(vSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanInt_Pen_ChgListForReversal", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists loan disbursement rows (CrDr above 3) for one account and date that were raised from
    ''' cash or transfer vouchers. Each row needs a matching TrnLoanDetails entry by DailyAuto, and
    ''' both records must be authorised or not cancelled as tested.
    ''' </summary>
    Public Function GetLoanDisbursementListForReversal(ByVal lgBranchId As Integer, ByVal dblOrgAcno As Double, ByVal vrOrgTrnDate As Date) As DataTable
        Dim vSQL As String, strDailyTable As String
        Dim dtCurrentWorkingDate As Date
        Try
            dtCurrentWorkingDate = GetWorkingDate(lgBranchId)
            If dtCurrentWorkingDate = vrOrgTrnDate Then
                strDailyTable = "DailyTransactions"
            Else
                strDailyTable = GetTrnMonthTableName(vrOrgTrnDate, True)
            End If
            vSQL = "SELECT D.Auto,D.Amount,T.Name,D.CrDr,D.Particulars,D.Amount  FROM " & strDailyTable & " D,TransactionType T,TrnLoanDetails TL " & " Where TL.DailyAuto = D.Auto And TL.BranchCode = D.BranchCode And TL.Acno = D.Acno " & " AND TL.TrnDate=D.TrnDate AND T.Code=D.Type AND D.CrDr>3 " & " AND D.BranchCode=" & lgBranchId & " AND D.Acno=" & dblOrgAcno & " AND D.TrnDate='" & GetDateStringForSQL(vrOrgTrnDate, False) & "' " & " AND D.VoucherType=" & VoucherTypesEnum.LoanDisbursementVoucher & " AND (D.VoucherTakenFrom=" & VoucherTypesEnum.CashVoucher & " OR D.VoucherTakenFrom=" & VoucherTypesEnum.TransferVoucher & ") " & " AND D.Authorised=1 AND " & GetIsNullForSQL() & "(D.Status,0)=0 AND " & GetIsNullForSQL() & "(TL.Status,0)=0 " & " ORDER BY D.Auto"

            GetLoanDisbursementListForReversal = OpenDataTable(vSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanDisbursementListForReversal", g_modName, True)
        End Try
    End Function
End Class
