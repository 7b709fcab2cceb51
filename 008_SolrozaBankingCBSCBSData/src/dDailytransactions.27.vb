' Posts daily-transaction vouchers and applies related single-statement SQL updates for accounts,
' deposits, cheques and denomination flags. The main posting routine reads the bank working date
' and decides whether the account belongs to another branch. Inside one database transaction it
' then inserts either one party voucher or a chain of inter-branch vouchers, optionally adds a
' funds-transfer debit leg, and saves a ticket-booking or bill-payment record under the same batch
' and scroll numbers before committing. The remaining methods each build one SQL string and run it
' through OpenDataTable, ExecuteQuery or ExecuteScalar. Every method wraps exceptions with
' LANVOVEXError and rethrows them.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.Data.Common
Imports System.Globalization
Imports Solroza.Banking.CBS
Partial Public Class dDailytransactions
    Inherits DataCommon

    ''' <summary>
    ''' Returns False with pobjDB.ErrorStr filled on a validation or posting failure, and rethrows
    ''' exceptions after rolling back. pobjDB is rewritten for every voucher leg, so on success its
    ''' dlyAuto, dlyScrollID and dlyTDBatchNo hold the values set at the end. The caller must pass
    ''' objdTrnDABSBillPayment when dlyVoucherTakenFrom is 1092, and objdTrnTicketBooking otherwise,
    ''' because the matching object is used without a Nothing check.
    ''' </summary>
    Public Function Proc_InsertTrans_SP_ForPAMIRAIR(ByRef pobjDB As dTransactions, Optional ByVal objdTrnTicketBooking As dTrnTicketBook = Nothing, Optional ByVal objdTrnDABSBillPayment As dTrnDABSBillPayment = Nothing) As Boolean
        Dim dblPartyAAcNo As Double
        Dim iPartyACrDr As Integer
        Dim iPartyVchType As Enums.EnumClass.VoucherTypesEnum
        Dim iPartyVchTakenFrom As Enums.EnumClass.ModuleTypesEnum
        Dim iPartyTrnNature As Integer
        Dim decPartyTrnAmount As Decimal
        Dim decPartyCurrencyAmt As Decimal
        Dim decPartyCurrAmtPerUnit As Decimal
        Dim strPartyCurrencyCode As String
        Dim strPartyParticulars As String
        Dim dtPartyChequeDate As Object
        Dim lngPartyChequeNumber As Long
        Dim iPartyDepositNumber As Integer
        Dim dtPartyValueDate As Object
        Dim cnSP As DbConnection
        Dim tnSP As DbTransaction
        Dim bInsertSPTran As Boolean
        Dim bInsertInter As Boolean
        Dim sqlStr As String
        Dim od As DataTable
        Dim dblTransactionBranchHOAcno As Double
        Dim dblAccountBranchHOAcno As Double
        Dim dblTransactionSuspectACno As Double
        Dim dblAccountSuspectACno As Double
        Dim iOpertedByBrCode As Integer
        Dim iInterBranchAllowed As Integer
        Dim lngFinAuto As Long, lngScroll As Long, lngTSB As Long
        Dim objRNum As dRunningNumbers
        Dim objdBranchHOAccounts As dBranchHOAccounts
        Dim dtWorkingDate As Object
        Try
            ' The first bankparameters row supplies the working date used as the transaction date
            ' and as the default cheque and value dates. If the table is empty, Rows(0) throws
            ' before any transaction has started, so the Catch block does not roll back.
            sqlStr = "select workingdate from bankparameters"
            od = OpenDataTable(sqlStr, "", True)
            dtWorkingDate = od.Rows(0).Item("WorkingDate")

            ' For funds-transfer sources a debit account must exist before anything is posted,
            ' because the debit leg further down uses it.
            If pobjDB.dlyVoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.FundsTransfer Or pobjDB.dlyVoucherTakenFrom = 1092 Then
                If pobjDB.dblFundsTrfDebitAcno = 0 Then
                    pobjDB.ErrorStr = "To Account No not set"
                    Return False
                End If
            End If
            ' A cross-branch posting is assumed when the account's branch differs from the posting
            ' branch, and the account's branch becomes the operating branch.
            If pobjDB.BranchCode <> gBranchCode(pobjDB.Acno) Then
                iOpertedByBrCode = gBranchCode(pobjDB.Acno)
                bInsertInter = True
                ' Accounts of branch 9999 are resolved through their glpl row instead. If
                ' OperatedByBranchCode is null, 0 or the posting branch, the voucher is a single
                ' one. For example, with posting branch 5 and OperatedByBranchCode 5 the code
                ' jumps to NoInter. If no glpl row exists, bInsertInter stays False.
                If gBranchCode(pobjDB.Acno) = 9999 Then
                    bInsertInter = False
                    sqlStr = "select a.currencycode,g.* from accounts a,glpl g where a.acno=g.acno and a.acno=" & pobjDB.Acno
                    od = OpenDataTable(sqlStr, "", True)
                    If od.Rows.Count > 0 Then
                        iOpertedByBrCode = IIf(IsDBNull(od.Rows(0).Item("OperatedByBranchCode")), 0, od.Rows(0).Item("OperatedByBranchCode"))
                        If iOpertedByBrCode = 0 Or iOpertedByBrCode = pobjDB.BranchCode Then
                            GoTo NoInter
                        End If
                        ' A different operating branch is accepted only when InterBranchAllowed is
                        ' non-zero. A null value counts as 0 and rejects the posting.
                        iInterBranchAllowed = IIf(IsDBNull(od.Rows(0).Item("InterBranchAllowed")), 0, od.Rows(0).Item("InterBranchAllowed"))
                        If iInterBranchAllowed = 0 Then
                            pobjDB.ErrorStr = "Inter Branch Allowed Flag is Not Set"
                            Return False
                        Else
                            bInsertInter = True
                        End If
                    End If
                End If
            End If

            ' The lookup fills the four account numbers by reference. Mode 2 is used for
            ' ExcessRecovery and mode 1 otherwise. Only the transaction-side suspense and HO
            ' accounts are checked, and both must be non-zero before any voucher is written.
            If bInsertInter Then
                objdBranchHOAccounts = New dBranchHOAccounts
                If pobjDB.dlyVoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.ExcessRecovery Then
                    objdBranchHOAccounts.GetBranchHOAccountsForInterBranch(2, pobjDB.BranchCode, iOpertedByBrCode, pobjDB.CurrencyCode, dblTransactionSuspectACno, dblTransactionBranchHOAcno, dblAccountSuspectACno, dblAccountBranchHOAcno, 0)
                Else
                    objdBranchHOAccounts.GetBranchHOAccountsForInterBranch(1, pobjDB.BranchCode, iOpertedByBrCode, pobjDB.CurrencyCode, dblTransactionSuspectACno, dblTransactionBranchHOAcno, dblAccountSuspectACno, dblAccountBranchHOAcno, 0)
                End If
                objdBranchHOAccounts = Nothing
                If dblTransactionSuspectACno = 0 Or dblTransactionBranchHOAcno = 0 Then
                    If dblTransactionSuspectACno = 0 Then
                        pobjDB.ErrorStr = "Transaction Branch HO Account is not set |"
                    End If
                    If dblTransactionBranchHOAcno = 0 Then
                        pobjDB.ErrorStr = pobjDB.ErrorStr & "Account Branch HO Account is not set |"
                    End If
                    Return False
                End If
            End If

NoInter:
            ' A batch number is drawn from running-number series 10 only when the caller has none,
            ' so that all legs posted below share one batch.
            If pobjDB.dlyTDBatchNo = 0 Then
                objRNum = New dRunningNumbers
                lngTSB = objRNum.NextNumber(10)
                pobjDB.dlyTDBatchNo = lngTSB
                objRNum = Nothing
            End If

            pobjDB.TrnDate = dtWorkingDate
            pobjDB.dlyTrnDate = dtWorkingDate
            ' Cheque and value dates that are not valid dates fall back to the working date; valid
            ' dates supplied by the caller are kept.
            If IsDate(pobjDB.dlyChequeDate) = False Then pobjDB.dlyChequeDate = dtWorkingDate

            If IsDate(pobjDB.dlyValueDate) = False Then
                pobjDB.dlyValueDate = dtWorkingDate
            End If

            ' The caller cannot continue unless cnOpenSP returns an open connection, because every
            ' insert below runs on it.
            cnSP = cnOpenSP()
            If cnSP.State <> ConnectionState.Open Then
                pobjDB.ErrorStr = "Error while opening connection"
                Return False
            End If
            ' These locals keep the caller's original voucher fields, because the inter-branch
            ' legs overwrite pobjDB and the party and host legs must restore them.
            dblPartyAAcNo = pobjDB.Acno
            iPartyACrDr = pobjDB.dlyCrDr
            iPartyVchType = pobjDB.dlyVoucherType
            iPartyVchTakenFrom = pobjDB.dlyVoucherTakenFrom
            iPartyTrnNature = pobjDB.dlyTrnType
            decPartyTrnAmount = pobjDB.dlyTrnAmount
            decPartyCurrencyAmt = pobjDB.dlyCurrencyAmt
            decPartyCurrAmtPerUnit = pobjDB.dlyCurrencyRate
            strPartyCurrencyCode = pobjDB.dlyCurrencyCode
            strPartyParticulars = pobjDB.dlyParticulars
            dtPartyChequeDate = pobjDB.dlyChequeDate
            lngPartyChequeNumber = pobjDB.dlyChequeNo
            iPartyDepositNumber = pobjDB.dlyDepositNumber
            dtPartyValueDate = pobjDB.dlyValueDate

            ' bInsertSPTran is set right after BeginTransaction so that Catch rolls back only a
            ' pending transaction. It is cleared after Commit so that a later exception does not
            ' roll back again.
            tnSP = cnSP.BeginTransaction()
            bInsertSPTran = True

            ' On the same-branch path a single voucher is posted on the party account at the
            ' posting branch. Proc_InsertDailyTrans_SP is expected to fill dlyAuto, so a zero Auto
            ' is treated as a failure just like a False return.
            If bInsertInter = False Then
                pobjDB.dlyAcno = pobjDB.Acno
                pobjDB.dlyBranchCode = pobjDB.BranchCode
                pobjDB.dlyTrnDate = dtWorkingDate
                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                pobjDB.dlyTransactionCode = pobjDB.dlyBranchCode
                pobjDB.dlyFundsTrf = 0
                pobjDB.dlySystemGenerated = 0
                If Proc_InsertDailyTrans_SP(pobjDB, cnSP, tnSP) = False Then
                    tnSP.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Party A/c Voucher"
                    Return False
                End If

                If pobjDB.dlyAuto = 0 Then
                    tnSP.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Party A/c Voucher"
                    Return False
                End If
                ' These values become the returned Auto, scroll and batch after the optional debit
                ' leg has overwritten pobjDB.
                lngFinAuto = pobjDB.dlyAuto
                lngScroll = pobjDB.dlyScrollID
                lngTSB = pobjDB.dlyTDBatchNo
            End If

            ' The inter-branch path posts three legs in order: the HO account at the operating
            ' branch, the party account at the operating branch, and the suspense account at the
            ' posting branch. dlyTrnAmount is never changed, so all legs carry the same amount.
            If bInsertInter Then
                With pobjDB
                    .dlyAuto = 0
                    .dlyBranchCode = iOpertedByBrCode
                    .dlyAcno = dblTransactionBranchHOAcno   'GL Code
                    .dlySystemGenerated = 1
                    .dlyValueDate = .TrnDate
                    .dlyTrnType = 3
                    ' The HO leg takes the side opposite the party leg. For a party CrDr of 1 the
                    ' HO leg gets 6, the party leg 3 and the host leg 1. For a party CrDr of 4
                    ' they get 3, 6 and 4.
                    If iPartyACrDr < 4 Then
                        .dlyCrDr = 6
                    Else
                        .dlyCrDr = 3
                    End If
                    .dlyVoucherType = Enums.EnumClass.VoucherTypesEnum.CashDepositSlip
                    .dlyVoucherTakenFrom = iPartyVchTakenFrom
                    .dlyTransactionCode = .BranchCode
                    .dlyChequeDate = .dlyTrnDate
                    .dlyChequeNo = 0
                    .dlyDepositNumber = 0
                    .dlyStatus = 0
                    .dlyAuthorised = Enums.EnumClass.AuthorisedEnum.Authorised
                    .dlyFundsTrf = Enums.EnumClass.FundsTrfTransEnum.IsFundTrfTransaction
                    .dlyTrnProcessType = Enums.EnumClass.TransProcessEnum.AutomaticTransaction
                    If Proc_InsertDailyTrans_SP(pobjDB, cnSP, tnSP) = False Then
                        tnSP.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch HO A/c Voucher"
                        Return False
                    End If
                    If pobjDB.dlyAuto = 0 Then
                        tnSP.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch HO A/c Voucher"
                        Return False
                    End If

                    'Party A/c
                    .CashierAuto = 0
                    ' Party leg: the cheque, deposit, voucher-type and value-date fields are
                    ' restored from the saved locals, because the HO leg replaced them.
                    .dlyAuto = 0
                    .dlyAcno = .Acno
                    .dlyBranchCode = iOpertedByBrCode
                    .dlySystemGenerated = 0
                    .dlyChequeDate = dtPartyChequeDate
                    .dlyChequeNo = lngPartyChequeNumber
                    .dlyDepositNumber = iPartyDepositNumber
                    .dlyVoucherType = iPartyVchType
                    .dlyVoucherTakenFrom = iPartyVchTakenFrom
                    .dlyValueDate = dtPartyValueDate
                    .dlyTrnType = 3
                    .dlyFundsTrf = 0
                    If iPartyACrDr < 4 Then
                        .dlyCrDr = 3
                    Else
                        .dlyCrDr = 6
                    End If
                    If Proc_InsertDailyTrans_SP(pobjDB, cnSP, tnSP) = False Then
                        tnSP.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch Party A/c Voucher"
                        Return False
                    End If
                    If pobjDB.dlyAuto = 0 Then
                        tnSP.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch Party A/c Voucher"
                        Return False
                    End If
                    'Host Branch HO A/c

                    .CashierAuto = 0
                    ' Host leg: posted on the transaction suspense account at the posting branch,
                    ' with the party's original CrDr, nature and particulars. Its cheque and value
                    ' dates are reset to the transaction date.
                    .dlyAuto = 0
                    .dlyAcno = dblTransactionSuspectACno
                    .dlyBranchCode = .BranchCode
                    .dlyTrnDate = dtWorkingDate
                    .dlyTransactionCode = .BranchCode
                    .dlyVoucherType = Enums.EnumClass.VoucherTypesEnum.CashDepositSlip
                    .dlyVoucherTakenFrom = iPartyVchTakenFrom
                    .dlyTrnType = iPartyTrnNature
                    .dlyParticulars = strPartyParticulars
                    .dlyCrDr = iPartyACrDr
                    .dlyChequeDate = .TrnDate
                    .dlyValueDate = .TrnDate
                    .dlyChequeNo = lngPartyChequeNumber
                    .dlyDepositNumber = 0
                    .dlyFundsTrf = Enums.EnumClass.FundsTrfTransEnum.IsFundTrfTransaction
                    .dlyTrnProcessType = Enums.EnumClass.TransProcessEnum.AutomaticTransaction

                    If Proc_InsertDailyTrans_SP(pobjDB, cnSP, tnSP) = False Then
                        tnSP.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch Host Branch A/c Voucher"
                        Return False
                    End If
                    If pobjDB.dlyAuto = 0 Then
                        tnSP.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch Host Branch A/c Voucher"
                        Return False
                    End If
                    ' The host leg's Auto, scroll and batch become the values returned by the
                    ' inter-branch path.
                    lngFinAuto = pobjDB.dlyAuto
                    lngScroll = pobjDB.dlyScrollID
                    lngTSB = pobjDB.dlyTDBatchNo

                End With

            End If

            ' Funds-transfer debit leg: posted as a Debit on dblFundsTrfDebitAcno at the posting
            ' branch under the shared batch. Its nature is 3 for source 1092 and 1 otherwise, and
            ' the currency fields are taken from the header CurrencyAmount, CurrencyCode and
            ' CurrencyRate. Both inter-branch legs keep the original voucher source, so this test
            ' still sees the caller's value.
            If pobjDB.dlyVoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.FundsTransfer Or pobjDB.dlyVoucherTakenFrom = 1092 Then
                If pobjDB.dblFundsTrfDebitAcno <> 0 Then
                    With pobjDB
                        .CashierAuto = 0
                        .dlyAuto = 0
                        .dlyAcno = .dblFundsTrfDebitAcno
                        .dlyTrnDate = .dlyTrnDate
                        .dlyBranchCode = .BranchCode
                        .dlyTransactionCode = .BranchCode
                        .dlyCrDr = Enums.EnumClass.CreditType.Debit
                        .dlyTrnAmount = .dlyTrnAmount
                        If pobjDB.dlyVoucherTakenFrom = 1092 Then
                            .dlyTrnType = 3
                        Else
                            .dlyTrnType = 1
                        End If
                        .dlyTDBatchNo = lngTSB
                        .dlyFundsTrf = Enums.EnumClass.FundsTrfTransEnum.NotFundTrfTransaction
                        .dlyChequeDate = .dlyTrnDate
                        .dlyChequeNo = 0
                        .dlyDepositNumber = 0
                        .dlySystemGenerated = 1
                        .dlyCurrencyAmt = .CurrencyAmount
                        .dlyCurrencyCode = .CurrencyCode
                        .dlyCurrencyRate = .CurrencyRate
                        .dlyVoucherType = Enums.EnumClass.VoucherTypesEnum.CashDepositSlip
                        .dlyVoucherTakenFrom = iPartyVchTakenFrom
                    End With
                    If Proc_InsertDailyTrans_SP(pobjDB, cnSP, tnSP) = False Then
                        tnSP.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Debit  Account A/c Entry"
                        Return False
                    End If
                    If pobjDB.dlyAuto = 0 Then
                        tnSP.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Debit Entry"
                        Return False
                    End If
                    ' The debit voucher's Auto is reported separately through intCreditTrnno,
                    ' because dlyAuto is restored below.
                    pobjDB.intCreditTrnno = pobjDB.dlyAuto
                End If
            End If
            ' Restoring the saved values makes the caller see the party voucher (same-branch path)
            ' or the host voucher (inter-branch path), not the debit leg.
            pobjDB.dlyAuto = lngFinAuto
            pobjDB.dlyScrollID = lngScroll
            pobjDB.dlyTDBatchNo = lngTSB

            ' The booking or bill-payment record is written on the same connection and
            ' transaction, so it commits or rolls back together with the vouchers.
            If pobjDB.dlyVoucherTakenFrom = 1092 Then
                objdTrnDABSBillPayment.TDBatchNumber = lngTSB
                objdTrnDABSBillPayment.ScrollID = lngScroll
                objdTrnDABSBillPayment.InsertUpdate(cnSP, tnSP)
            Else
                objdTrnTicketBooking.TDBatchNumber = lngTSB
                objdTrnTicketBooking.ScrollID = lngScroll
                objdTrnTicketBooking.InsertUpdate(cnSP, tnSP)
            End If

            tnSP.Commit()
            bInsertSPTran = False
            Proc_InsertTrans_SP_ForPAMIRAIR = True
            cnSP.Close()
        Catch ex As Exception
            Proc_InsertTrans_SP_ForPAMIRAIR = False
            ' A rollback is attempted only while a transaction is still pending.
            If bInsertSPTran = True Then
                tnSP.Rollback()
            End If
            Throw LANVOVEXError(ex, "Proc_InsertTrans_SP_ForP@^^!R@!R", g_modName, True)
        Finally
            ' Finally closes the connection on every exit, including the early Return False paths
            ' that have already rolled back.
            If Not IsNothing(cnSP) Then
                If cnSP.State = ConnectionState.Open Then cnSP.Close()
            End If
            cnSP = Nothing
            od = Nothing
            objdBranchHOAccounts = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the account's interest indicator equals Credit7Interest and
    ''' GenerateInt7RecPayVch equals yes. In that case dblRecGlAcno receives ChargesReceivableAcno,
    ''' which isnull turns into 0 when unset. When no row exists, the method returns False and
    ''' leaves dblRecGlAcno unchanged.
    ''' </summary>
    Public Function IsReceivableAccounting(ByVal dblacno As Double, Optional ByRef dblRecGlAcno As Double = 0) As Boolean
        Dim sqlStr As String
        Dim dt As DataTable
        Try
            sqlStr = "select isnull(am.interestinddr,0) as interestinddr " & _
            ",isnull(GenerateInt7RecPayVch,0) as GenerateInt7RecPayVch " & _
            ",isnull(ChargesReceivableAcno,0) as  ChargesReceivableAcno" & _
            " from accountmaster  am,accounttype at,accounts a" & _
            " where am.acno=a.acno and a.actype=at.code and am.acno= " & dblacno
            dt = OpenDataTable(sqlStr, "", True)
            If dt.Rows.Count > 0 Then
                ' Items 0 and 1 are read by position and follow the column order of the select
                ' list.
                If dt.Rows(0).Item(0) = Enums.EnumClass.InterestIndicatorEnums.Credit7Interest And dt.Rows(0).Item(1) = Enums.EnumClass.YesNoEnum.yes Then
                    dblRecGlAcno = dt.Rows(0).Item("ChargesReceivableAcno")
                    Return True

                Else
                    Return False
                End If

            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsReceivableAccounting", g_modName, True)
        End Try


    End Function


    ''' <summary>
    ''' Auto holds comma-separated "number^date" pairs, and each pair becomes one insert into
    ''' InterBranchApproved. All inserts run as one batch in a single ExecuteQuery call with a
    ''' 180-second timeout.
    ''' </summary>
    Public Function AcknowledgeDailyTrans(ByVal Auto As String) As Boolean
        Dim sqlStr As New StringBuilder
        Dim RetStr As String

        AcknowledgeDailyTrans = False
        Try
            For Each RetStr In Split(Auto, ",")
                ' Long.Parse runs while the batch is being built, so a non-numeric number throws
                ' before any SQL is sent and nothing is inserted. A pair without "^" fails on
                ' index 1 in the same way.
                sqlStr.Append("insert into InterBranchApproved values(" & Long.Parse(Split(RetStr, "^")(0), NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture) & ",'" & GetDateStringForSQL(Split(RetStr, "^")(1), False) & "');")
            Next
            ExecuteQuery(sqlStr.ToString, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AcknowledgeDailyTrans", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Counts the rows in the batch for this branch and account whose CrDr is 6. ExecuteScalar's
    ''' result is narrowed to Short on return.
    ''' </summary>
    Public Function GetAccountCountForTransferOfDailTransactions(ByVal iAcNo As Long, ByVal iTDBatchNumber As Long, ByVal iBranch As Integer) As Short
        Try
            GetAccountCountForTransferOfDailTransactions = ExecuteScalar(" Select Count(AcNo) From DailyTransactions Where BranchCode = " & iBranch & " And AcNo = " & iAcNo & " And TDBatchNumber = " & iTDBatchNumber & " And CrDr = 6 ", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDisbursementChargesAmount", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets denominationflag to 1 and stamps pCashierAuto on the listed Auto numbers for the given
    ''' branch and date. VoucherTakenFrom is overwritten only when pVchTakenFrom is greater than 0.
    ''' </summary>
    Public Function UpdateDenominationFlagAndCashierAuto(ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal sAutoNoList As String, ByVal pCashierAuto As Long, ByVal pVchTakenFrom As Integer) As Short
        Dim iCnt As Integer
        Try
            Dim sqlstr As String = "Update dailytransactions Set denominationflag=1, Cashierauto=" & pCashierAuto & _
                                   IIf(pVchTakenFrom > 0, ", VoucherTakenFrom=" & pVchTakenFrom, "") & _
                                   " where BranchCode=" & pBranchCode & _
                                   " and TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "'" & _
                                   " and Auto in (" & ToAutoNumberList(sAutoNoList) & ")"
            iCnt = ExecuteQuery(sqlstr, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDenominationFlagAndCashierAuto", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Parses each comma-separated entry as a Long and writes it back in invariant culture. For
    ''' example, " 12,0034" becomes "12,34", since NumberStyles.Integer allows surrounding spaces
    ''' and a sign. Any non-integer entry, including the single empty entry produced by an empty
    ''' string, throws FormatException before the calling update runs.
    ''' </summary>
    Private Shared Function ToAutoNumberList(ByVal sList As String) As String
        Dim parts() As String = Split(sList, ",")
        For i As Integer = 0 To parts.Length - 1
            parts(i) = Long.Parse(parts(i), NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' Marks one forward-interest cheque as paid and authorised, with pOpr recorded as both
    ''' operator and supervisor. Only rows dated on or before pTrnDate that are issue-authorised,
    ''' printed, not yet paid, have paidstatus 1, and match a non-zero GL account and cheque number
    ''' are changed.
    ''' </summary>
    Public Function updateForwardintChqDetails(ByVal pTrnDate As Date, ByVal pAcno As Double, ByVal pChequeNo As Integer, ByVal pOpr As Integer) As Short

        Dim iCnt As Integer
        Dim sqlstr As String
        Try
            sqlstr = "update forwardintchq  " & _
                     "set PaidDate = '" & GetDateStringForSQL(pTrnDate, False) & "'," & _
                     "PaidOperator= " & pOpr & "," & _
                     "PaidSupervisor=" & pOpr & "," & _
                     "ispaidauthorised = 1  " & _
                     "where chequedate <='" & GetDateStringForSQL(pTrnDate, False) & "' " & _
                     "and chqglacno <> 0 " & _
                     "and isissueauthorised = 1  " & _
                     "and printdate is not null " & _
                     "and paiddate is null " & _
                     "and isnull(paidstatus, 0) = 1  " & _
                     "and chqglacno = " & pAcno & " " & _
                     "and chequeno =" & pChequeNo
            iCnt = ExecuteQuery(sqlstr, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "updateForwardintChqDetails", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same filter as updateForwardintChqDetails, so it must run before that method. Once
    ''' paiddate is set, the cheque no longer matches.
    ''' </summary>
    Public Function updateDepositMasterForFwdIntChq(ByVal pTrnDate As Date, ByVal pAcno As Double, ByVal pChequeNo As Integer, ByVal pOpr As Integer) As Short
        Dim iCnt As Integer
        Dim sqlstr As String
        Dim dt As DataTable
        Try
            sqlstr = "select * from forwardintchq  " & _
                     "where chequedate <='" & GetDateStringForSQL(pTrnDate, False) & "' " & _
                     "and chqglacno <> 0 " & _
                     "and isissueauthorised = 1  " & _
                     "and printdate is not null " & _
                     "and paiddate is null " & _
                     "and isnull(paidstatus, 0) = 1  " & _
                     "and chqglacno = " & pAcno & " " & _
                     "and chequeno =" & pChequeNo
            dt = OpenDataTable(sqlstr, "", True)

            ' Only the first matching cheque is used: its Chequeamount is added to interestpaid
            ' (null counts as 0), and interestpaiddate is set on that cheque's Acno and Depositno
            ' deposit.
            If dt.Rows.Count > 0 Then
                sqlstr = "update depositmaster set interestpaiddate= '" & GetDateStringForSQL(pTrnDate, False) & "'," & _
                        "interestpaid=" & GetIsNullForSQL() & "(interestpaid,0) + " & dt.Rows(0).Item("Chequeamount") & _
                        " where acno = " & dt.Rows(0).Item("Acno") & " and depositnumber  =" & dt.Rows(0).Item("Depositno")
                iCnt = ExecuteQuery(sqlstr, True, 180)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "updateDepositMasterForFwdIntChq", g_modName, True)
        Finally
            dt = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Sets status 9 on every cfatransactions row of the branch, date and batch.
    ''' </summary>
    Public Function updateCFATransactionForDelete(ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal pTDBatchNumber As Integer) As Short
        Dim iCnt As Integer
        Dim sqlstr As String
        Try
            sqlstr = "Update cfatransactions " & _
                     "Set status = 9" & _
                     " where BranchCode=" & pBranchCode & _
                     " and TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "'" & _
                     " and tdbatchnumber = " & pTDBatchNumber

            iCnt = ExecuteQuery(sqlstr, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "updateCFATransactionForDelete", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Flags the batch's rows that are authorised, have status 0 and are not yet flagged, with type
    ''' below 30 and not 18, and voucher type not 7 or 1038. A row qualifies with CrDr 1 or 4, or
    ''' with CrDr 3 or 6 when its amount differs from its currency amount and its voucher type is
    ''' not 77.
    ''' </summary>
    Public Sub UpdateDenominationFlag(ByVal lngTDBatchNumber As Long)
        Dim sqlStr As StringBuilder

        Try
            sqlStr = New StringBuilder
            sqlStr.Append("Update Dailytransactions set DenominationFlag=1 where ")
            sqlStr.Append("TDBatchNumber=" & lngTDBatchNumber & " and type<>18 and type<30 and ")
            sqlStr.Append(GetIsNullForSQL() & "(status,0)=0 and ((crdr=1 or crdr=4) " & " or (((crdr=3 or crdr=6) and ")
            sqlStr.Append("amount<>currencyamount and  vouchertype <> 77)))  ")
            sqlStr.Append(" and vouchertype not in(7) ")
            sqlStr.Append("and authorised = 1  and (denominationflag=0  or denominationflag is null)and vouchertype <> 1038")
            ExecuteQuery(sqlStr.ToString, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDenominationFlag", g_modName, True)
        Finally
            sqlStr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Adds pAmount to InterestInd7 when pInd is 1, PenalInterestInd7 when it is 2, or
    ''' UnrecoverCharg when it is 3, with a null column counted as 0 before the addition.
    ''' </summary>
    Public Function UpdateAccountMastForInd7Int(ByVal pAcno As Double, ByVal pAmount As Decimal, ByVal pInd As Int16) As Boolean
        Dim sqlStr As New StringBuilder

        Try
            If pInd = 1 Then
                sqlStr.Append("update accountmaster set InterestInd7 = " & GetIsNullForSQL() & "(InterestInd7,0)+" & pAmount & " where acno=" & pAcno)
            ElseIf pInd = 2 Then
                sqlStr.Append("update accountmaster set PenalInterestInd7 = " & GetIsNullForSQL() & "(PenalInterestInd7,0)+" & pAmount & " where acno=" & pAcno)
            ElseIf pInd = 3 Then
                sqlStr.Append("update accountmaster set UnrecoverCharg = " & GetIsNullForSQL() & "(UnrecoverCharg,0)+" & pAmount & " where acno=" & pAcno)
            End If
            ExecuteQuery(sqlStr.ToString, True, 180)
            UpdateAccountMastForInd7Int = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateChargesDetailsInAcMst", g_modName, True)
        Finally
            sqlStr = Nothing
        End Try
    End Function

End Class
