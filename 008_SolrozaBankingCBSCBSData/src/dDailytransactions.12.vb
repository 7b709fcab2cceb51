' Builds and runs SQL over dailytransactions for the transfer batch identified by a branch code
' and a scroll id, choosing SQL Server or Oracle syntax from DBType where the two differ. The read
' methods return the batch's pending rows by category (cheques, term deposits, loans, accounts of
' base type 4). Some of them also append, through UNION ALL, authorised rows from other branches
' whose transactioncode is this branch. The two check methods test a batch before it is passed or
' rejected, reporting failure as False plus a message in the ByRef iError argument.
' MarkTransferBatchRejected writes the rejection itself, and every method rethrows failures
' through LANVOVEXError.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient
Imports System.Configuration
Imports Functions.Util
Partial Public Class dDailytransactions
    Inherits DataCommon

#Region "VoucherBatch"

    ''' <summary>
    ''' Returns True only after both statements run. Any failure is rethrown through LANVOVEXError,
    ''' never returned as False.
    ''' </summary>
    Public Function MarkTransferBatchRejected(ByVal iBranchCode As Double, ByVal iBatchID As Integer, ByVal iSupervisor As Integer, ByVal iAuthoNode As Integer, ByVal iRejectCode As Short) As Boolean
        MarkTransferBatchRejected = False
        Dim strSQL As String = ""
        Try
            ' On SQL Server a first update runs before the rejection: depositmaster rows with
            ' status 1 get status 9 when they are joined to this batch's pending crdr 3, type 3
            ' rows with voucher source and type 71 and were deposited on the row's transaction
            ' date. The Oracle branch has no such step, so there only dailytransactions changes.
            If DBType = DataBaseTypeEnum.SQLServer Then
                strSQL = "update depositmaster set status = 9 from  " & _
                         "dailytransactions m,depositmaster d where m.branchcode = " & iBranchCode & " and m.scrollid = " & iBatchID & " and m.acno=d.acno and m.depositnumber = d.depositnumber " & _
                         " and m.crdr = 3 and d.dateofdeposit = m.trndate  and m.status = 0  and m.authorised = 0 " & _
                         " and vouchertakenfrom = 71 and vouchertype = 71 " & _
                         " and m.type < 26 and m.type = 3 and d.status = 1 "
                ExecuteQuery(strSQL, True, 180)
                ' A positive iSupervisor is stored as the supervisor. Zero or a negative value
                ' copies each row's own operator column instead. Both crdr 3 and crdr 6 rows get
                ' status 1 and authorised 1, so they stop matching the status = 0 and authorised =
                ' 0 filters used by the read and check methods below.
                If iSupervisor > 0 Then
                    strSQL = "update dailytransactions set status = 1, authorised = " & _
                 "1, rejectcode = " & iRejectCode & ", supervisor = " & iSupervisor & ", authorisationnode = " & iAuthoNode & ", authorisationtime = getdate()  " & _
                 " where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & " and crdr in (3,6) and status = 0 and authorised = 0 " & _
                 " and (type < 26 or (type = 45 and vouchertype = " & VoucherTypesEnum.Locker & "))"
                Else
                    strSQL = "update dailytransactions set status = 1, authorised = " & _
                 "1, rejectcode = " & iRejectCode & ", supervisor = operator, authorisationnode = " & iAuthoNode & ", authorisationtime = getdate()  " & _
                 " where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & " and crdr in (3,6) and status = 0 and authorised = 0" & _
                 " and (type < 26 or (type = 45 and vouchertype = " & VoucherTypesEnum.Locker & "))"
                End If
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                ' Same two updates as the SQL Server branch, differing only in using SysDate where
                ' SQL Server uses getdate() for the authorisation time.
                If iSupervisor > 0 Then
                    strSQL = "update dailytransactions set status = 1, authorised = " & _
                 "1, rejectcode = " & iRejectCode & ", supervisor = " & iSupervisor & ", authorisationnode = " & iAuthoNode & ", authorisationtime = SysDate  " & _
                 " where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & " and crdr in (3,6) and status = 0 and authorised = 0" & _
                 " and (type < 26 or (type = 45 and vouchertype = " & VoucherTypesEnum.Locker & "))"
                Else
                    strSQL = "update dailytransactions set status = 1, authorised = " & _
                 "1, rejectcode = " & iRejectCode & ", supervisor = operator, authorisationnode = " & iAuthoNode & ", authorisationtime = SysDate  " & _
                 " where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & " and crdr in (3,6) and status = 0 and authorised = 0" & _
                 " and (type < 26 or (type = 45 and vouchertype = " & VoucherTypesEnum.Locker & "))"
                End If
            End If
            ' Runs whichever dailytransactions update was chosen above, with the same extra
            ' arguments as the depositmaster update.
            ExecuteQuery(strSQL, True, 180)
            MarkTransferBatchRejected = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkTransferBatchRejected", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the batch's pending crdr 6 rows that carry a nonzero cheque number and have voucher
    ''' type 1 or 1029. Rows of type 26 and above are excluded, as in every read here.
    ''' </summary>
    Public Function GetRSForChequePaidFromTransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
        Dim strSQL As String
        Try
            strSQL = dbHelper.GetSelectQuery("dailytransactions") & " where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & _
                " and crdr = 6 and status = 0 and authorised = 0 and type < 26 and chequenumber <> 0 and (vouchertype = 1 or vouchertype=1029)"
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSForChequePaidFromTransferBatch", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the term-deposit rows of the batch, filtered by a fixed list of voucher types. The
    ''' list includes the literal 81 next to the enum members.
    ''' </summary>
    Public Function GetRSForTDFromTransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
        Dim strSQL As String
        Try
            ' First half of the result: rows owned by this branch (branchcode) that are still
            ' pending, status 0 and authorised 0.
            strSQL = dbHelper.GetSelectQuery("dailytransactions") & " where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & _
              " and status = 0 and authorised = 0 and type < 26 and vouchertype in (" & FDVoucherTypeEnum.FDAdvance & ", " & VoucherTypesEnum.FixedDepositClosure & ", " & _
              81 & ", " & FDVoucherTypeEnum.FDExchange & ", " & FDVoucherTypeEnum.FDDeposit & ", " & FDVoucherTypeEnum.FDMatureClosure & ", " & _
              FDVoucherTypeEnum.FDPreMatureClosure & ", " & VoucherTypesEnum.FixedDepositRenewal & ", " & FDVoucherTypeEnum.FDNomination & "," & _
              FDVoucherTypeEnum.FDSplit & "," & FDVoucherTypeEnum.FDOrdinaryPre & "," & FDVoucherTypeEnum.FDFinYearClosure & "," & FDVoucherTypeEnum.JointActChange & ")"
            ' Second half: rows owned by another branch whose transactioncode is this branch and
            ' which are already authorised. A row cannot appear in both halves, because one half
            ' needs authorised 0 and the other authorised 1. The voucher-type list is repeated
            ' verbatim, so a change to one list must be copied to the other.
            strSQL = strSQL & " union all  " & _
                dbHelper.GetSelectQuery("dailytransactions") & " where transactioncode = " & iBranchCode & _
                " and transactioncode <> branchcode and scrollid = " & iBatchID & _
                " and status = 0 and authorised = 1 and status =0  and type < 26 and vouchertype in (" & FDVoucherTypeEnum.FDAdvance & ", " & VoucherTypesEnum.FixedDepositClosure & ", " & _
              81 & ", " & FDVoucherTypeEnum.FDExchange & ", " & FDVoucherTypeEnum.FDDeposit & ", " & FDVoucherTypeEnum.FDMatureClosure & ", " & _
              FDVoucherTypeEnum.FDPreMatureClosure & ", " & VoucherTypesEnum.FixedDepositRenewal & ", " & FDVoucherTypeEnum.FDNomination & "," & _
              FDVoucherTypeEnum.FDSplit & "," & FDVoucherTypeEnum.FDOrdinaryPre & "," & FDVoucherTypeEnum.FDFinYearClosure & "," & FDVoucherTypeEnum.JointActChange & ")"

            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSForTDFromTransferBatch", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the batch's loan rows, joined to Accounts, accounttypebranchparameters and
    ''' AccountType. These inner joins add the account currency and the IntAsPerRepaySch,
    ''' ODIntOnDeposit and base-type columns, and they drop any row whose account has no matching
    ''' parameter or type row for its branch, type and currency.
    ''' </summary>
    Public Function GetRSForLoanFromTransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Integer, Optional ByVal bytBankNature As Byte = 0) As DataTable
        Dim strSQL As String
        Try
            ' A bytBankNature of 0 means "not supplied", so the value is looked up with
            ' getBankNature. A caller therefore cannot force nature 0.
            If bytBankNature = 0 Then
                bytBankNature = getBankNature()
            End If
            strSQL = "Select " & dbHelper.GetFieldNames("dailytransactions", "d") & ",a.currencycode as AcCurrency,abp.IntAsPerRepaySch,at.ODIntOnDeposit,at.BaseType as AcBaseType  from dailytransactions d, accounttypebranchparameters abp, Accounts a, AccountType at " & _
                " where d.acno=a.acno and a.branchcode=abp.branchcode and a.actype=abp.code and a.currencycode=abp.currencycode and a.actype=at.code and a.currencycode=at.currencycode and d.branchcode = " & iBranchCode & " and d.scrollid = " & _
              iBatchID & " and d.status = 0 and d.authorised = 0 and d.type < 26 and d.vouchertype in (" & _
              LoanTypeEnum.LoanAdvance & ", " & LoanTypeEnum.LoanClosure & ", " & LoanTypeEnum.LoanPayment & ", " & _
              LoanTypeEnum.LoanSuspension & ", " & LoanTypeEnum.LoanInterestPayment & ", " & LoanTypeEnum.LoanSuspCreditInt & ", " & _
              LoanTypeEnum.LoanSuspInterestPayment & ", " & LoanTypeEnum.LoanChargesCollection & ")"
            'if dena bank then below is to be added
            Select Case bytBankNature
                ' This Case is empty on purpose: for these bank natures control falls through to
                ' the UNION ALL at the label below, which adds the other-branch rows.
                Case BankNatureEnum.DenaBank, 17
                Case Else
                    ' Appending "" turns a missing BankShortName setting into an empty string, so
                    ' ToUpper does not fail. Under Case Else the union is kept only when the
                    ' upper-cased name equals one of the two short names tested here; any other
                    ' name, including a missing setting, jumps to L_Return. Example: an unlisted
                    ' nature with no setting gives "", which is not the second name, so only this
                    ' branch's pending rows are returned.
                    If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "SSBL" Then
                    ElseIf (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper <> "RCBL" Then
                        GoTo L_Return


                    End If
            End Select

            ' Adds authorised rows from other branches whose transactioncode is this branch, with
            ' the same joins and the same voucher-type list as the first half. Both halves must
            ' keep identical column lists for UNION ALL.
            strSQL = strSQL & " union all Select " & dbHelper.GetFieldNames("dailytransactions", "d") & ",a.currencycode as AcCurrency,abp.IntAsPerRepaySch,at.ODIntOnDeposit,at.BaseType as AcBaseType  from dailytransactions d, accounttypebranchparameters abp, Accounts a, AccountType at " & _
                " where d.acno=a.acno and a.branchcode=abp.branchcode and a.actype=abp.code and a.currencycode=abp.currencycode and a.actype=at.code and a.currencycode=at.currencycode and d.transactioncode = " & iBranchCode & _
                " and d.transactioncode <> d.branchcode and d.scrollid = " & iBatchID & _
                " and d.status = 0 and d.authorised = 1 and d.status =0 " & _
                " and d.type < 26 and d.vouchertype in (" & LoanTypeEnum.LoanAdvance & ", " & LoanTypeEnum.LoanClosure & ", " & _
                LoanTypeEnum.LoanPayment & ", " & LoanTypeEnum.LoanSuspension & ", " & _
                LoanTypeEnum.LoanInterestPayment & ", " & LoanTypeEnum.LoanSuspCreditInt & ", " & _
                LoanTypeEnum.LoanSuspInterestPayment & ", " & LoanTypeEnum.LoanChargesCollection & ")"

' Both paths end here: strSQL holds either the single query or the union, and it is run unchanged.
L_Return:
            Return OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSForLoanFromTransferBatch", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the batch's pending rows on accounts whose base type is 4, whatever their voucher
    ''' type, with the account currency and two AccountType columns added.
    ''' </summary>
    Public Function GetRSForAdvanceFromTransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Integer) As DataTable
        ' This is read outside the Try, so a failure here is not wrapped by LANVOVEXError.
        Dim bytBankNature As Short = getBankNature()
        Dim strSQL As String
        Try
            strSQL = "select " & dbHelper.GetFieldNames("dailytransactions", "d") & ",a.currencycode as AcCurrency,at.ODIntOnDeposit,at.BaseType as AcBaseType " & _
                " from dailytransactions d,accounts a, AccountType at where  d.branchcode = " & iBranchCode & " and d.scrollid = " & iBatchID & _
                " and d.status = 0 and d.authorised = 0 and d.type < 26 and  a.acno=d.acno and a.actype=at.code and a.currencycode=at.currencycode and a.basetype=4 "

            ' The union for other-branch rows is added for the bank natures in the first Case, or
            ' when the upper-cased BankShortName equals the one name tested. Every other
            ' combination jumps to L_Return with only this branch's rows.
            Select Case bytBankNature
                Case BankNatureEnum.DenaBank, 14
                Case Else
                    If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper <> "SSBL" Then
                        GoTo L_Return

                    End If
            End Select

            strSQL = strSQL & " union all  " & _
                   "select " & dbHelper.GetFieldNames("dailytransactions", "d") & ",a.currencycode as AcCurrency,at.ODIntOnDeposit,at.BaseType as AcBaseType " & _
                   " from dailytransactions d,accounts a, AccountType at where  d.transactioncode = " & iBranchCode & " and d.transactioncode <> d.branchcode and d.scrollid = " & iBatchID & _
                   " and d.status = 0 and d.authorised = 1 and d.type < 26 and  a.acno=d.acno and a.actype=at.code and a.currencycode=at.currencycode and a.basetype=4 "
L_Return:
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSForAdvanceFromTransferBatch", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Runs up to three checks in order and stops at the first failure, returning False with its
    ''' message in iError. The result starts as True, so a batch that passes every check, or whose
    ''' counts come back Nothing or DBNull, returns True with an empty iError.
    ''' </summary>
    Public Function CheckTransferBatchValidForPassing(ByVal iBranchCode As Double, ByVal iBatchID As Integer, ByVal iSupervisor As Integer, ByRef iError As String) As Boolean
        Dim strSQL As String = ""
        Dim tblTemp As DataTable
        Dim TempObj As Object
        Try
            CheckTransferBatchValidForPassing = True
            iError = ""
            ' This first check matches on transactioncode rather than branchcode. It finds rows of
            ' this scroll that another branch has already authorised for this branch.
            strSQL = "select count(*) from dailytransactions d where   d.scrollid = " & iBatchID & " and transactioncode = " & iBranchCode & " and d.crdr in(3,6) and d.status = 0 and d.authorised = 1 and d.type < 26"
            TempObj = ExecuteScalar(strSQL, True)
            ' The Object result is compared with 0 through late binding. Nothing or DBNull count
            ' as no rows found.
            If Not TempObj Is Nothing AndAlso Not IsDBNull(TempObj) AndAlso TempObj <> 0 Then
                CheckTransferBatchValidForPassing = False
                iError = "Transaction is already authorised"
                Exit Function
            Else
                Dim dbk_parameter As New dBankParameters
                ' The tally check runs only when the bank parameter does not allow incomplete
                ' transfer batches. Otherwise control goes straight to the maker-checker check.
                If Not dbk_parameter.AllowInCompleteTransferBatch() Then
                    If DBType = DataBaseTypeEnum.SQLServer Then
                        ' Selects two totals as a single row. The first is the crdr 3 rows (type
                        ' below 26 or type 45) plus remittance commission and exchange, the
                        ' absolute value of positive MOFDiffAmt, locker penalties and utility
                        ' charges. The second is the crdr 6 rows plus the absolute value of
                        ' negative MOFDiffAmt. The left outer joins count missing detail rows as
                        ' 0. For one bank nature the remittance join also carries an extra
                        ' crdr/vouchertype condition. Example: a crdr 3 row of 1000 with
                        ' commission 10 totals 1010 and tallies with crdr 6 rows of 600 and 410.
                        strSQL = "select " & _
                                "(select sum(d.currencyamount + isnull(t.commission,0) + isnull(t.exchange,0) + Abs(isnull(SPL.MOFDiffAmt,0)) + IsNull(TL.PenalAmount,0) + isnull(tu.charges,0) )  from dailytransactions d  " & _
                                 "left outer join trnremitdetails t on d.branchcode = t.branchcode and d.trndate = t.trndate and d.auto = t.auto " &
                                 If(getBankNature() = BankNatureEnum.IDBI, " and ((d.crdr=3 and d.vouchertype not in (4,20)) or d.crdr=6) ", "")

                        ' Each detail join is limited to pending crdr 3 or crdr 6 rows of the same
                        ' branch and scroll. The locker join also needs the locker voucher type,
                        ' and the utility join voucher type 9, so charges from other batches do
                        ' not enter the total.
                        strSQL &= "left outer join TrnSPL SPL on d.branchcode = SPL.branchcode and d.trndate = SPL.trndate and d.scrollid = SPL.scrollid and isnull(SPL.MOFDiffAmt,0) > 0 " & _
                                        "and SPL.TrnNo in (select auto from dailytransactions ds where ds.branchcode=d.branchcode and ds.scrollid=d.scrollid and (ds.crdr=3 or ds.crdr=6) and ds.authorised=0 and isnull(ds.status,0)=0)  " & _
                                        "left outer join TrnLocker TL on d.branchcode = TL.branchcode and d.trndate = TL.trndate and isnull(TL.PenalAmount,0) > 0 " & _
                                         "and TL.Auto in (select auto from dailytransactions ds where ds.branchcode=d.branchcode and ds.scrollid=d.scrollid and ds.scrollid=d.scrollid and (ds.crdr=3 or ds.crdr=6) and ds.vouchertype=" & VoucherTypesEnum.Locker & " and ds.authorised=0 and isnull(ds.status,0)=0) " & _
                                        " left outer join trnutility tu on d.branchcode=tu.branchcode and d.trndate =tu.trndate and d.auto =tu.auto and tu.auto in(select auto from dailytransactions ds where " & _
                                "ds.branchcode=d.branchcode and ds.scrollid=d.scrollid and ds.scrollid=d.scrollid and (ds.crdr=3 or ds.crdr=6) and ds.vouchertype= 9 and ds.authorised=0 " & _
                                "and isnull(ds.status,0)=0) " & _
                                " where  d.branchcode = " & iBranchCode & " and d.scrollid = " & iBatchID & " and d.crdr = 3 and d.status = 0 and d.authorised = 0 and ( d.type < 26 or d.type = 45 ) ),  " & _
                            "(select sum(d.currencyamount + Abs(isnull(SPL.MOFDiffAmt,0))) from dailytransactions d  left outer join TrnSPL SPL on d.branchcode = SPL.branchcode and d.trndate = SPL.trndate and d.scrollid = SPL.scrollid and isnull(SPL.MOFDiffAmt,0) < 0" & _
                                        " and SPL.TrnNo in (select auto from dailytransactions ds where ds.branchcode=d.branchcode and ds.scrollid=d.scrollid and (ds.crdr=3 or ds.crdr=6) and ds.authorised=0 and isnull(ds.status,0)=0) " & _
                                          " where d.branchcode = " & iBranchCode & " and d.scrollid = " & iBatchID & " and d.crdr = 6 and d.status = 0 and d.authorised = 0 and d.type < 26)"

                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        ' Oracle version of the same two totals, using nvl in place of isnull. The
                        ' two scalar subqueries are placed in the FROM clause, so "select *"
                        ' returns them as the first and second columns of one row.
                        strSQL = "select * from " & _
                            "(select sum(d.currencyamount + nvl(t.commission,0) + nvl(t.exchange,0) + Abs(nvl(SPL.MOFDiffAmt,0)) + nvl(TL.PenalAmount,0) + nvl(tu.charges,0) )  from dailytransactions d  " & _
                                "left outer join trnremitdetails t on d.branchcode = t.branchcode and d.trndate = t.trndate and d.auto = t.auto " &
                                 If(getBankNature() = BankNatureEnum.IDBI, " and ((d.crdr=3 and d.vouchertype not in (4,20)) or d.crdr=6) ", "")

                        strSQL &= "left outer join TrnSPL SPL on d.branchcode = SPL.branchcode and d.trndate = SPL.trndate and d.scrollid = SPL.scrollid and nvl(SPL.MOFDiffAmt,0) > 0 " & _
                                         "and SPL.TrnNo in (select auto from dailytransactions ds where ds.branchcode=d.branchcode and ds.scrollid=d.scrollid and (ds.crdr=3 or ds.crdr=6) and ds.authorised=0 and nvl(ds.status,0)=0)  " & _
                                         "left outer join TrnLocker TL on d.branchcode = TL.branchcode and d.trndate = TL.trndate and nvl(TL.PenalAmount,0) > 0 " & _
                                         "and TL.Auto in (select auto from dailytransactions ds where ds.branchcode=d.branchcode and ds.scrollid=d.scrollid and ds.scrollid=d.scrollid and (ds.crdr=3 or ds.crdr=6) and ds.vouchertype=" & VoucherTypesEnum.Locker & " and ds.authorised=0 and nvl(ds.status,0)=0)  " & _
                                         "left outer join trnutility tu on d.branchcode=tu.branchcode and d.trndate =tu.trndate  and d.auto =tu.auto and  tu.auto in(select auto from dailytransactions ds where " & _
                                "ds.branchcode=d.branchcode and ds.scrollid=d.scrollid and ds.scrollid=d.scrollid and (ds.crdr=3 or ds.crdr=6) and ds.vouchertype= 9 and ds.authorised=0 " & _
                                "and nvl(ds.status,0)=0) " & _
                             " where  d.branchcode = " & iBranchCode & " and d.scrollid = " & iBatchID & "  and d.crdr = 3 and d.status = 0 and d.authorised = 0 and ( d.type < 26 or d.type = 45 ) ),  " & _
                                "(select sum(d.currencyamount + Abs(nvl(SPL.MOFDiffAmt,0))) from dailytransactions d  " & _
                                        " left outer join TrnSPL SPL on d.branchcode = SPL.branchcode and d.trndate = SPL.trndate and d.scrollid = SPL.scrollid and nvl(SPL.MOFDiffAmt,0) < 0" & _
                                        " and SPL.TrnNo in (select auto from dailytransactions ds where ds.branchcode=d.branchcode and ds.scrollid=d.scrollid and (ds.crdr=3 or ds.crdr=6) and ds.authorised=0 and nvl(ds.status,0)=0) " & _
                                        " where d.branchcode = " & iBranchCode & " and d.scrollid = " & iBatchID & " and d.crdr = 6 and d.status = 0 and d.authorised = 0 and d.type < 26)"
                    End If

                    tblTemp = OpenDataTable(strSQL, TableName, True)

                    If Not tblTemp Is Nothing AndAlso tblTemp.Rows.Count <> 0 Then
                        ' A side with no rows gives a SUM of NULL, which is read here as 0. So a
                        ' batch with crdr 3 rows but no crdr 6 rows fails unless its crdr 3 total
                        ' is 0, and an empty batch passes.
                        If IIf(IsDBNull(tblTemp.Rows(0).Item(0)), 0, tblTemp.Rows(0).Item(0)) <> IIf(IsDBNull(tblTemp.Rows(0).Item(1)), 0, tblTemp.Rows(0).Item(1)) Then
                            CheckTransferBatchValidForPassing = False
                            iError = "Transfer Batch is not tallied"
                            Exit Function
                        End If
                    End If
                    tblTemp = Nothing
                End If

                ' Maker-checker rule: the batch fails if any of its pending rows of this branch
                ' was entered by the same user who is now authorising it.
                strSQL = "select count(*) from dailytransactions d where   d.scrollid = " & iBatchID & " and branchcode = " & iBranchCode & " and d.crdr in(3,6) and d.status = 0 and d.authorised = 0 and d.type < 26 " & _
                        " and d.operator = " & iSupervisor

                TempObj = ExecuteScalar(strSQL, True)
                If Not TempObj Is Nothing AndAlso Not IsDBNull(TempObj) AndAlso TempObj <> 0 Then
                    CheckTransferBatchValidForPassing = False
                    iError = "Same User can not authorise the batch"
                    Exit Function
                Else
                    tblTemp = Nothing
                End If
            End If
' Also reached by falling through after every check has passed, leaving the True set at the start.
L_Return:
            tblTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckTransferBatchValidForPassing", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Only one check runs before rejection. It counts rows of this scroll whose branchcode, not
    ''' transactioncode, is this branch and which have status 0 and authorised 1. Any such row makes
    ''' the method return False with the message in iError.
    ''' </summary>
    Public Function CheckTransferBatchValidForRejection(ByVal iBranchCode As Double, ByVal iBatchID As Integer, ByVal iSupervisor As Integer, ByRef iError As String) As Boolean
        Dim strSql As String = ""
        Dim tblTemp As New DataTable
        Try
            CheckTransferBatchValidForRejection = True
            iError = ""
            strSql = "select count(*) from dailytransactions d where   d.scrollid = " & iBatchID & " and branchcode = " & iBranchCode & _
              " and d.crdr in(3,6) and d.status = 0 and d.authorised = 1 and d.type < 26"

            ' The count is read through OpenDataTable, from the first column of the first row,
            ' rather than through ExecuteScalar as in the passing check.
            tblTemp = OpenDataTable(strSql, TableName, True)
            If Not tblTemp Is Nothing AndAlso Not IsDBNull(tblTemp.Rows(0).Item(0)) AndAlso (tblTemp.Rows(0).Item(0)) <> 0 Then
                CheckTransferBatchValidForRejection = False
                iError = "Transaction is already authorised/rejected"
                Exit Function
            Else
                tblTemp = Nothing
            End If
            tblTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckTransferBatchValidForRejection", g_modName, True)
        End Try
    End Function

#End Region

End Class
