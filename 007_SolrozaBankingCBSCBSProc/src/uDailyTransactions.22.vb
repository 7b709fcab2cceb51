' Posts funds-sweeping vouchers, and applies loan-side effects when loan transfer vouchers are
' reversed. Both methods set fields on the current instance (AcNo, Amount, CrDr, Particulars and
' the rest) and then call InsertUpdateRecord, so each posting reuses whatever the previous posting
' left in any field it does not set again. The sweeping method posts one debit leg per entry in a
' delimited account list, then one balancing credit, then optional charge legs, and reports each
' step through NotifyEventMsg. The reversal method reads a separator-delimited record from the
' special transaction table and adjusts the account's loan details, its repayment and disbursement
' schedules, and its loan transaction detail rows.
Imports Solroza.Banking.CBS.CBSProc.basGen
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData.Entity
Imports Solroza.Banking.CBS.CBSBusiness.CBSFields
Imports Solroza.Banking.CBS.IDataLayer
Imports Solroza.Banking.CBS.IBusinessLayer
Imports Solroza.Banking.CBS.CBSData.hlpMethods

Imports System.Data.SqlClient
Imports System.Linq.Expressions

Imports System.Transactions

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns True only when at least one debit leg was posted and every later insert succeeded.
    ''' It stops at the first failed insert. With no positive entries, or when an exception is
    ''' caught and reported through NotifyEventMsg, it returns the Boolean default False.
    ''' </summary>
    Private Function GenerateFundsSweepingVouchers(dblCrAcno As Double, lgOpr As Integer, lgEntryNode As Integer, lgBranchCode As Integer, _
                                                   vTrnDate As Object, vrFundsTrfThruAcs As String) As Boolean
        Try
            Dim SplitAcInfo, strTemp As Object
            Dim dblAcNo, dblFundsSweepChargeOnAc As Double
            Dim dblTotTransfer, decChargeAmount, decChgAmt As Decimal
            Dim bRetValue As Boolean
            Dim lgReceiptNo As Integer
            Dim i As Short
            Dim strDebitAcs As String = ""

            ' vrFundsTrfThruAcs holds "account,amount" pairs separated by "|".
            SplitAcInfo = Split(vrFundsTrfThruAcs, "|")

            Me.ScrollID = 0

            ' The loop stops one short of UBound, so the piece after the last "|" is never read.
            ' "101,500|102,250|" splits into three pieces and yields two entries, while a list
            ' with no trailing "|" loses its final pair.
            For i = 0 To UBound(SplitAcInfo) - 1
                strTemp = Split(SplitAcInfo(i), ",")
                dblAcNo = Val(strTemp(0))

                decChargeAmount = Val(strTemp(1))

                ' Val turns blank or non-numeric text into 0, so an entry with a zero or negative
                ' account or amount is skipped without any message.
                If dblAcNo > 0 And decChargeAmount > 0 Then

                    Me.AcNo = dblAcNo
                    Me.Amount = decChargeAmount
                    Me.CrDr = TransactionNatureEnum.Debit
                    Me.BranchCode = lgBranchCode
                    Me.TrnDate = vTrnDate
                    Me.TrnType = TransactionTypeEnum.FundsTransfered
                    Me.Particulars = "Funds Transfered To A/c:" & dblCrAcno & " , Amount:" & decChargeAmount

                    Me.TrnProcessType = TransProcessEnum.ClearingTransaction
                    Me.SystemGenerated = SystemGeneratedEnum.SystemGenerated
                    Me.VoucherType = VoucherTypesEnum.StandardVoucher
                    Me.VoucherTakenFrom = ModuleTypesEnum.FixedDeposit
                    Me.Operator_Renamed = lgOpr
                    Me.Supervisor = lgOpr
                    Me.EntryNode = lgEntryNode
                    ' The running total becomes the single credit amount. strDebitAcs collects
                    ' each debited account followed by a comma, for example "101,102,".
                    dblTotTransfer = dblTotTransfer + decChargeAmount
                    strDebitAcs = strDebitAcs & dblAcNo & ","

                    bRetValue = Me.InsertUpdateRecord(DataUpdateEnum.Insert)
                    If Not bRetValue Then
                        GenerateFundsSweepingVouchers = False
                        RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0369")) 'Error in inserting transaction in funds sweeping.
                        Exit Function
                    Else
                        ' The ScrollID after the first successful insert is kept as the receipt
                        ' number reported at the end in Trn0513.
                        If lgReceiptNo = 0 Then lgReceiptNo = ScrollID
                        RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0370"),
                                                                dblAcNo, decChargeAmount, Me.Auto_Renamed))
                    End If
                    ' Cleared after the message has shown the new transaction number, so the next
                    ' insert does not start with it.
                    Me.Auto_Renamed = 0
                End If
            Next

            If dblTotTransfer > 0 Then

                ' The credit leg keeps TrnType, BranchCode, TrnDate, voucher settings and operator
                ' from the last debit leg, and changes only account, side, amount, process type
                ' and particulars. With debits of 500 and 250, 750 is credited.
                Me.AcNo = dblCrAcno
                Me.CrDr = TransactionNatureEnum.Credit
                Me.Amount = dblTotTransfer
                Me.TrnProcessType = TransProcessEnum.ClearingTransaction

                ' Trimmed to 100 characters, so a long list of debited accounts is cut off in the
                ' particulars.
                Me.Particulars = Microsoft.VisualBasic.Left("Funds transfered from a/cs:" & strDebitAcs, 100)
                bRetValue = Me.InsertUpdateRecord(DataUpdateEnum.Insert)
                If Not bRetValue Then
                    GenerateFundsSweepingVouchers = False
                    RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0372")) 'Error in inserting transaction for funds sweeping.
                    Exit Function
                Else
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0373"), dblCrAcno, dblTotTransfer, Me.Auto_Renamed))
                End If

                Me.Auto_Renamed = 0

                ' dblAcNo here is the account from the last pair read by the loop.
                ' dblFundsSweepChargeOnAc starts at zero, so the charge legs run only when
                ' getFundsSweepChgs returns a positive amount and also supplies a nonzero account.
                decChgAmt = getFundsSweepChgs(dblAcNo, Me.BranchCode, Me.TrnDate, dblTotTransfer, dblFundsSweepChargeOnAc)
                If decChgAmt > 0 And dblFundsSweepChargeOnAc > 0 Then
                    ' The charge is debited from the account that just received the sweep. TrnType
                    ' becomes Charges and stays that way for the matching credit leg.
                    Me.AcNo = dblCrAcno
                    Me.Amount = decChgAmt
                    Me.CrDr = TransactionNatureEnum.Debit
                    Me.TrnType = TransactionTypeEnum.Charges
                    Me.Particulars = "Funds Sweeping Charges"
                    Me.TrnProcessType = TransProcessEnum.ClearingTransaction
                    bRetValue = Me.InsertUpdateRecord(DataUpdateEnum.Insert)
                    If bRetValue Then
                        RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0375"), decChgAmt, Me.Auto_Renamed))
                    Else
                        GenerateFundsSweepingVouchers = False
                        RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0379")) 'Error in inserting transaction for funds sweeping charges on destinate account.
                        Exit Function
                    End If

                    Me.AcNo = dblFundsSweepChargeOnAc
                    Me.CrDr = TransactionNatureEnum.Credit
                    Me.Amount = decChgAmt
                    ' Built before Auto_Renamed is cleared, so the particulars quote the
                    ' transaction number of the charge debit just posted.
                    Me.Particulars = "Funds Sweeping Charges For A/c:" & dblCrAcno & " Against Trans#:" & Me.Auto_Renamed
                    Me.Auto_Renamed = 0
                    Me.TrnProcessType = TransProcessEnum.ClearingTransaction
                    bRetValue = Me.InsertUpdateRecord(DataUpdateEnum.Insert)
                    If bRetValue Then
                        RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0377"), decChgAmt, Me.Auto_Renamed))
                    Else
                        GenerateFundsSweepingVouchers = False
                        RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0378")) 'Error in inserting transaction for funds sweeping charges.
                        Exit Function
                    End If
                End If

                RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0513"), lgReceiptNo))

                ' bRetValue is True at this point, since every failed insert has already exited.
                GenerateFundsSweepingVouchers = bRetValue
            End If

        Catch ex As Exception
            RaiseEvent NotifyEventMsg(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies a reversal to the loan only when TrnType is LoanEITransfer and a trn_spl record
    ''' exists. Otherwise, and on success, it returns True. Errors are rethrown wrapped by
    ''' LANVOVEXError.
    ''' </summary>
    Private Function UpdateLoanReversalTransactions() As Boolean
        Dim dblDuePrincipalAmount, dblRecPrincipalAmount As Decimal
        Dim i As Short
        Dim LoanTrnDetObj As New bTrnLoanDetails
        Dim objDisbSchedule As New bDisbursementSchedule
        Dim strTrnParticulars As String = ""
        Dim SplitAcInfo As Object = Nothing
        i = 0
        Try

            ' Defaults to True, so any other TrnType, or a missing trn_spl record, returns True
            ' without changing anything.
            UpdateLoanReversalTransactions = True

            Me.MySplTrnObj = New bTrnSpl
            LoanTrnDetObj = New bTrnLoanDetails
            objDisbSchedule = New bDisbursementSchedule

            If TrnType = TransactionTypeEnum.LoanEITransfer Then

                'Obtain The Scroll info from trn_spl table at record number DailyAuto.
                If Me.MySplTrnObj.GetRecord(Auto_Renamed, TrnDate, BranchCode, Nothing) Then
                    'if scroll exists, obtain the loan info from trn_spl table
                    strTrnParticulars = MySplTrnObj.Particulars
                    ' Fields 0 and 1 locate the earlier loan detail row through GetRecord. Field 2
                    ' is a single amount, and fields 3 to 6 are principal, charges, penal and
                    ' interest in the order used below. A record with fewer fields raises an
                    ' exception, which the handler wraps and rethrows.
                    SplitAcInfo = Split(strTrnParticulars, ChrW(28))

                    If VoucherType = VoucherTypesEnum.LoanEIRealisationReversal Or VoucherType = VoucherTypesEnum.LoanEIDueReversal Or VoucherType = VoucherTypesEnum.LoanEIOSReversal Then
                        With Me.Accounts.LoanDetails
                            If VoucherType = VoucherTypesEnum.LoanEIDueReversal Then
                                ' A CrDr value at or below Credit reduces the due figure; any
                                ' other value adds it back.
                                If CrDr <= TransactionNatureEnum.Credit Then
                                    .DueInterest -= Val(SplitAcInfo(2))
                                Else
                                    .DueInterest += Val(SplitAcInfo(2))
                                End If

                            ElseIf VoucherType = VoucherTypesEnum.LoanEIRealisationReversal Then
                                If CrDr <= TransactionNatureEnum.Credit Then
                                    .DuePenal -= Val(SplitAcInfo(2))
                                Else
                                    .DuePenal += Val(SplitAcInfo(2))
                                End If
                            ElseIf VoucherType = VoucherTypesEnum.LoanEIOSReversal Then
                                If CrDr <= TransactionNatureEnum.Credit Then
                                    .DueCharges -= Val(SplitAcInfo(2))
                                Else
                                    .DueCharges += Val(SplitAcInfo(2))
                                End If
                            End If
                        End With

                        'Obtain LoanTranDetails
                        If LoanTrnDetObj.GetRecord(SplitAcInfo(0), Val(SplitAcInfo(1)), BranchCode) Then
                            LoanTrnDetObj.Status = TransactionStatusEnum.Reversed
                            LoanTrnDetObj.InsertUpdateRecord(DataUpdateEnum.Update)
                        End If
                        ' The same object that GetRecord used is filled again here, and only the
                        ' fields assigned below are set before the insert. The final Else branch
                        ' covers LoanEIDueReversal and writes the interest fields.
                        With LoanTrnDetObj
                            .Acno = AcNo
                            .BranchCode = BranchCode
                            .TrnDate = TrnDate
                            .DailyAuto = Auto_Renamed
                            .DuePrinciple = 0.0
                            If VoucherType = VoucherTypesEnum.LoanEIOSReversal Then
                                If CrDr <= TransactionNatureEnum.Credit Then
                                    .RecCharges = Val(SplitAcInfo(2))
                                Else
                                    .DueCharges = Val(SplitAcInfo(2))
                                End If
                            ElseIf VoucherType = VoucherTypesEnum.LoanEIRealisationReversal Then
                                If CrDr <= TransactionNatureEnum.Credit Then
                                    .RecPenal = Val(SplitAcInfo(2))
                                Else
                                    .DuePenal = Val(SplitAcInfo(2))
                                End If
                            Else
                                If CrDr <= TransactionNatureEnum.Credit Then
                                    .RecInterest = Val(SplitAcInfo(2))
                                Else
                                    .DueInterest = Val(SplitAcInfo(2))
                                End If
                            End If
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End With

                        ' On this path the loan details are saved here and again after the outer
                        ' If.
                        Me.Accounts.LoanDetails.InsertUpdateRecord(DataUpdateEnum.Update)

                    Else
                        ' A sanction reversal subtracts recovered amounts 3 to 6, then clears paid
                        ' marks in the repayment schedule and reverses used amounts in the
                        ' disbursement schedule by the voucher Amount.
                        If VoucherType = VoucherTypesEnum.LoanEISancReversal Then
                            With Me.Accounts.LoanDetails
                                .RecPrinciple -= Val(SplitAcInfo(3))
                                .RecCharges -= Val(SplitAcInfo(4))
                                .RecPenal -= Val(SplitAcInfo(5))
                                .RecInterest -= Val(SplitAcInfo(6))

                                .UnMarkPaidDateInRepaySchd(Me.AcNo, Amount, .InstalmentAmount)

                                objDisbSchedule.ReverseUsedAmtInSchd(Me.AcNo, TrnDate, Amount)
                            End With

                            'Update user defined LoanDetails Variables for EIInformation
                        ElseIf VoucherType = VoucherTypesEnum.LoanOSPaymentReversal Then

                            ' An outstanding payment reversal adds recovered amounts 3 to 6 back
                            ' to the account.
                            With Me.Accounts.LoanDetails
                                .RecPrinciple += Val(SplitAcInfo(3))
                                .RecCharges += Val(SplitAcInfo(4))
                                .RecPenal += Val(SplitAcInfo(5))
                                .RecInterest += Val(SplitAcInfo(6))

                                'If the realised installments were modified-
                                If (Amount - Val(SplitAcInfo(5))) >= 0 Then
                                    'if the modified amount is greater than the charges amount on the
                                    'account then push total realised amount-principle reversal amount
                                    '(calculated earlier in marked_mode) otherwise push 0 to charges 
                                    .MarkPaidDateInRepaySchd(Me.AcNo, Amount - Val(SplitAcInfo(5)), .InstalmentAmount, TrnDate, 0, False)
                                End If

                                ' The used amount in the schedule moves by the full Amount, while
                                ' the repayment marking above excludes the penal part.
                                objDisbSchedule.UpdateUsedAmountInSchd(Me.AcNo, TrnDate, Amount)

                            End With
                        End If
                        'update modified Trn_LoanEI info in Account object
                        If VoucherType = VoucherTypesEnum.LoanOSPaymentReversal Or VoucherType = VoucherTypesEnum.LoanEISancReversal Then
                            ' A zero instalment amount skips the recount, which also keeps the
                            ' divisions below from dividing by zero.
                            If Me.Accounts.LoanDetails.InstalmentAmount <> 0 Then
                                'Calculate InstalmentsPAID to be updated after reversing this transaction

                                If Me.Accounts.LoanDetails.InstallmentType = LoanInstallmentTypeEnum.Arrears Then

                                    ' For the Arrears instalment type all four due and recovered
                                    ' components count; for other types only principal counts.
                                    dblDuePrincipalAmount = Me.Accounts.LoanDetails.DuePrinciple + _
                                                            Me.Accounts.LoanDetails.DueInterest + _
                                                            Me.Accounts.LoanDetails.DueCharges + _
                                                            Me.Accounts.LoanDetails.DuePenal

                                    dblRecPrincipalAmount = Me.Accounts.LoanDetails.RecPrinciple + _
                                                             Me.Accounts.LoanDetails.RecInterest + _
                                                             Me.Accounts.LoanDetails.RecCharges + _
                                                             Me.Accounts.LoanDetails.RecPenal
                                Else

                                    dblDuePrincipalAmount = Me.Accounts.LoanDetails.DuePrinciple
                                    dblRecPrincipalAmount = Me.Accounts.LoanDetails.RecPrinciple

                                End If

                                ' Example: DueInstalment 5, due 5000, recovered 3000, instalment
                                ' 1000 gives 5 - 2 = 3 instalments paid. With 6000 recovered it
                                ' gives 5 + 1 = 6.
                                If dblDuePrincipalAmount >= dblRecPrincipalAmount Then
                                    Me.Accounts.LoanDetails.PaidInstalment = Me.Accounts.LoanDetails.DueInstalment - ((dblDuePrincipalAmount - dblRecPrincipalAmount) / Me.Accounts.LoanDetails.InstalmentAmount)
                                Else
                                    Me.Accounts.LoanDetails.PaidInstalment = Me.Accounts.LoanDetails.DueInstalment + ((dblRecPrincipalAmount - dblDuePrincipalAmount) / Me.Accounts.LoanDetails.InstalmentAmount)
                                End If

                            End If

                        ElseIf VoucherType = VoucherTypesEnum.LoanDisbursementReversal Then
                            With Me.Accounts.LoanDetails
                                ' Principal moves by field 2, while the schedule reversal uses the
                                ' voucher Amount.
                                .Principle -= Val(SplitAcInfo(2))
                            End With
                            ReverseDisbEffectsInSchd(Me.AcNo, Me.Amount)
                        ElseIf VoucherType = VoucherTypesEnum.LoanDisbursementVoucher Then
                            With Me.Accounts.LoanDetails
                                .Principle += Val(SplitAcInfo(2))
                                .LastDisbDate = TrnDate
                            End With
                            ' A disbursement voucher adds field 2 to principal, stamps the last
                            ' disbursement date and refreshes the disbursement schedule.
                            UpdateDisbursementSchedule()
                        End If


                        'Update TrnLoanInstalDetails
                        With LoanTrnDetObj
                            ' Fields 0 and 1 locate the earlier detail row again; if it is found,
                            ' it is marked Reversed.
                            If .GetRecord(SplitAcInfo(0), Val(SplitAcInfo(1)), BranchCode) Then
                                LoanTrnDetObj.Status = TransactionStatusEnum.Reversed
                                LoanTrnDetObj.InsertUpdateRecord(DataUpdateEnum.Update)
                            End If
                        End With
                        With LoanTrnDetObj
                            .Acno = AcNo
                            .BranchCode = BranchCode
                            .TrnDate = TrnDate
                            .DailyAuto = Auto_Renamed
                            ' Principle is set only for a disbursement voucher, while recovered
                            ' amounts always come from fields 3 to 6.
                            If VoucherType = VoucherTypesEnum.LoanDisbursementVoucher Then
                                .Principle = Val(SplitAcInfo(2))
                            End If

                            .RecPrinciple = Val(SplitAcInfo(3))
                            .RecCharges = Val(SplitAcInfo(4))
                            .RecPenal = Val(SplitAcInfo(5))
                            .RecInterest = Val(SplitAcInfo(6))
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End With
                    End If
                    ' Saves the loan details for every voucher type that reaches this point with a
                    ' trn_spl record found.
                    Me.Accounts.LoanDetails.InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End If

        Catch ex As Exception
            ' Wraps the exception with this method's name and g_modName before throwing it to the
            ' caller.
            Throw basGen.LANVOVEXError(ex, "UpdateLoanReversalTransactions", g_modName)
        End Try
    End Function

End Class
