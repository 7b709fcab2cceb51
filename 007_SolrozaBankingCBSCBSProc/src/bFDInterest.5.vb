' Decides whether tax deducted at source applies to a deposit account, and posts fixed-deposit
' interest provision, reversal and apply entries as daily transactions. IsTDSApplicable gets the
' IT code, TDS group, customer, rate and limit in one of two ways: it reads them through the
' deposit and tax-pattern data classes, or it takes them from the caller. It then tests the fiscal
' amount against the limit, and a customer exemption can cancel the result. Each Post method fills
' a bDailyTransactions record from the GL accounts on objAcType, the details on objDeposit and
' class state (working date, operator, scroll ID, batch number, node), then inserts it. All four
' Post methods post nothing unless PartyEffect is True and the current amount is nonzero.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bFDInterest
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

    ''' <summary>
    ''' This name is passed to LANVOVEXError so that wrapped errors identify this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFDInterest"
    ''' <summary>
    ''' Returns True when TDS applies. When blnIsPassTDSdtl is True, no data is read: the IT code,
    ''' group, customer, rate and limit all come from the optional arguments, and the lookup is
    ''' treated as successful. On a normal exit pRetRate always receives the rate that was found,
    ''' even when the result is False. mApplicableAmt receives the tax limit only when the IT code
    ''' is positive and the lookup succeeded.
    ''' </summary>
    Public Function IsTDSApplicable(ByVal pAcNo As Double, ByVal pTotalFiscalAmt As Decimal, ByRef pRetRate As Single, Optional ByVal pDepositNumber As Short = 0, Optional ByVal mIsForNewAc As Boolean = False, Optional ByRef mApplicableAmt As Decimal = 0.0#, Optional ByVal mCurAcIntAmt As Decimal = 0.0#, Optional ByVal blnCalTDS As Boolean = False, Optional ByVal lngCustNumber As Long = 0, Optional ByVal blnIsPassTDSdtl As Boolean = False, Optional ByVal intITCode As Integer = 0, Optional ByVal lngTDSGroup As Long = 0, Optional ByVal pdblITaxRate As Double = 0, Optional ByVal pdecTaxLimit As Decimal = 0, Optional ByVal pYearlyCount As Short = 0, Optional ByVal pFiscalAmount As Decimal = 0, Optional ByVal pYearlyTax As Decimal = 0) As Boolean
        Dim blnRetVal As Boolean
        Dim vRetRate As Double
        Dim vTaxLimit As Decimal
        Dim vAcCode As Integer
        Dim vblnIsTDSApp As Boolean

        Dim rsAc As DataTable
        Dim lngCustomerNumber As Long
        Dim lngTDSGrp As Long
        Dim objDep As dDepositmaster
        Dim objITax As dITAXPattern
        Dim objTDSEx As dTDSExemption
        Dim intAcCode As Integer

        Try
            objITax = New dITAXPattern
            objDep = New dDepositmaster
            intAcCode = Mid(pAcNo, 5, 3)
            If blnIsPassTDSdtl = False Then
                ' The branch is derived from the account number. If no row comes back, vAcCode
                ' stays 0, so the function returns False and pRetRate becomes 0.
                rsAc = objDep.GetValidDataForTDS(pAcNo, Me.gBranchCode(pAcNo), blnCalTDS, lngCustNumber)
                If rsAc.Rows.Count > 0 Then
                    vAcCode = CInt(rsAc.Rows(0)("ITCode"))
                    lngTDSGrp = rsAc.Rows(0)("TDSGroup")
                    lngCustomerNumber = rsAc.Rows(0)("CustomerNumber")
                    ' The rate and limit depend on Me.IntDate. blnRetVal gates every check below,
                    ' so a failed lookup means TDS does not apply.
                    blnRetVal = objITax.GetRateAndLimit(CShort(vAcCode), Me.IntDate, vRetRate, vTaxLimit)
                End If
            Else
                vAcCode = intITCode
                lngTDSGrp = lngTDSGroup
                lngCustomerNumber = lngCustNumber
                vRetRate = pdblITaxRate
                vTaxLimit = pdecTaxLimit
                blnRetVal = True
            End If

            ' A zero IT code marks the account as outside TDS, whatever the amounts are.
            If vAcCode > 0 Then
                If blnRetVal = True Then
                    mApplicableAmt = vTaxLimit
                    ' IsDBNull is never True for a Double or Decimal value, so in effect the test
                    ' is only that the rate is nonzero.
                    If Not IsDBNull(vRetRate) And Not vRetRate = 0 Then
                        If (Not IsDBNull(vTaxLimit)) Then
                            ' The test is strictly greater than. With a limit of 40000, a fiscal
                            ' amount of 40001 applies TDS at once. An amount of exactly 40000
                            ' falls through to the per-deposit checks below.
                            If pTotalFiscalAmt > vTaxLimit Then
                                vblnIsTDSApp = True
                                pRetRate = vRetRate
                            Else
                                ' When the amount is within the limit and no deposit number is
                                ' given, the result stays False.
                                If (pDepositNumber <> 0) Then
                                    If mIsForNewAc = False Then
                                        ' For an existing account, a positive yearly count or
                                        ' yearly tax is enough on its own. The detailed validity
                                        ' check below is then skipped.
                                        If pYearlyCount > 0 Or pYearlyTax > 0 Then
                                            vblnIsTDSApp = True
                                            pRetRate = vRetRate
                                        ElseIf IsValidForTDSCalculation(pAcNo, pDepositNumber, lngCustomerNumber, pTotalFiscalAmt, vTaxLimit, lngTDSGrp, Me.gBranchCode(pAcNo), mCurAcIntAmt) = True Then
                                            vblnIsTDSApp = True
                                            pRetRate = vRetRate
                                        End If
                                    ElseIf IsValidTDScalcForNewAc(pAcNo, pDepositNumber, lngCustomerNumber, pTotalFiscalAmt, vTaxLimit, lngTDSGrp) = True Then
                                        vblnIsTDSApp = True
                                        pRetRate = vRetRate
                                    End If
                                End If
                            End If
                        End If
                    Else
                        vblnIsTDSApp = False
                    End If
                End If
            End If
            ' The exemption is looked up only after TDS is found to apply. A customer exemption
            ' then overrides every earlier outcome.
            If vblnIsTDSApp = True Then
                objTDSEx = New dTDSExemption
                If objTDSEx.IsTDSExemption(lngCustomerNumber) = True Then
                    vblnIsTDSApp = False
                End If
            End If
            ' This overwrites any rate set above, so callers always get the looked-up rate,
            ' including when TDS does not apply or the customer is exempt.
            pRetRate = vRetRate
            Return vblnIsTDSApp
        Catch ex As Exception
            ' Any failure is rethrown wrapped, with the method name and g_modName, so the caller
            ' sees where it came from.
            Throw LANVOVEXError(ex, "IsTDSApplicable", g_modName)
        Finally
            objITax = Nothing
            objTDSEx = Nothing
            objDep = Nothing
            rsAc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Posts the aggregate provision for a branch and scheme in two passes over one reused record.
    ''' Pass 1 posts pCurAmt and pass 2 reverses pCurOldProvAmt. In apply mode each successful leg
    ''' also gets a contra entry on the interest-paid account. The result is the status of the last
    ''' insert tried, or False when nothing is posted.
    ''' </summary>
    Private Function PostAcForProv(ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, Optional ByVal pIsFromApplyPrg As Boolean = False, Optional ByVal pCurOldProvAmt As Decimal = 0.0#) As Boolean
        Dim objTrans As bDailyTransactions
        Dim vInt As Short
        Dim BlnResp As Boolean
        Dim blnIsVchCrUsed As Boolean
        Dim vCurAmt As Decimal
        Dim vTDSPayAc As Double
        Dim vAcPaid As Double
        Dim vAcPayable As Double
        Dim vAcJV As Double
        Dim vAcNo As Double

        Try
            objTrans = New bDailyTransactions
            ' With PartyEffect off the function exits before any account is read, and returns
            ' False.
            If (PartyEffect <> True) Then
                Exit Function
            End If
            objTrans = New bDailyTransactions
            vTDSPayAc = objAcType.TDSPayableGLAccount
            vAcPaid = objAcType.InterestPaidAccount
            vAcPayable = objAcType.InterestPayableAccount
            vAcJV = objAcType.GLAccountNumber
            ' Provision runs post to the interest-payable account. Other runs post to the scheme's
            ' GL account.
            If IsForProvision = True Then
                vAcNo = vAcPayable
            Else
                vAcNo = vAcJV
            End If
            ' A zero current amount also skips the reversal of the old provision in pass 2, even
            ' when pCurOldProvAmt is nonzero.
            If pCurAmt = 0 Then
                Exit Function
            End If
            ' Pass 1 credits the new provision. Pass 2 debits the old provision as a reversal.
            For vInt = 1 To 2
                If vInt = 1 Then
                    vCurAmt = pCurAmt
                Else
                    vCurAmt = pCurOldProvAmt
                End If
                ' A pass whose amount is zero posts nothing, and BlnResp keeps its earlier value.
                If vCurAmt <> 0 Then
                    With objTrans
                        If vInt = 1 Then
                            .CrDr = EnumClass.TransactionNatureEnum.Credit
                            .Particulars = " Agg. Interest Provision for Branch " & pBrCode & " Scheme : " & objDeposit.Scheme
                        Else
                            .CrDr = EnumClass.TransactionNatureEnum.Debit
                            .Particulars = " Reversal of Old Interest Provision for Branch " & pBrCode & " Scheme : " & objDeposit.Scheme
                        End If
                        .TrnType = 21
                        .AcNo = vAcNo
                        .DepositNumber = 0
                        .TrnDate = Me.WorkingDate
                        .Amount = vCurAmt
                        .VoucherType = EnumClass.VoucherTypesEnum.TransferVoucher 'Transfer Voucher
                        .VoucherTakenFrom = EnumClass.ModuleTypesEnum.FixedDeposit
                        .OperatorID = Me.Operator_Renamed
                        .Supervisor = Me.Operator_Renamed
                        .Authorised = 1
                        .BranchCode = pBrCode
                        .SystemGenerated = 1
                        .DenominationFlag = 1
                        .TrnProcessType = EnumClass.TransProcessEnum.ForFDInterestProvision
                        .ScrollID = vlngDailyScrollId
                        .EntryNode = mvarNodeid
                        .AuthorisationNode = mvarNodeid
                        ' This applies only in apply mode and only while pCurAmt is still
                        ' negative. After pass 1 takes the absolute value it is not negative
                        ' again, so only pass 1 can enter here. blnIsVchCrUsed is never reset, so
                        ' it still holds in pass 2. Example: -500 becomes a debit of 500 on the
                        ' provision account.
                        If pIsFromApplyPrg = True Then
                            If pCurAmt < 0 Then
                                'Reverse Entry
                                blnIsVchCrUsed = True
                                pCurAmt = Math.Abs(pCurAmt)
                                .Amount = pCurAmt
                                .CrDr = EnumClass.TransactionNatureEnum.Debit
                                .Particulars = " Reverse of Agg. Interest Provision for Branch " & pBrCode & " Scheme : " & objDeposit.Scheme & _
                                             "Old Prov. = " & vCurOldBrSchProvAmount & " New.Prov. " & vCurBrProvision
                            End If
                        End If
                        ' A failed insert here stops the contra entry for this pass.
                        BlnResp = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        If pIsFromApplyPrg = True Then
                            If blnIsVchCrUsed = True Then
                                ' Each insert in apply mode adds a line to the shared vstrVchStr,
                                ' so the text builds up across passes and calls. The line uses
                                ' pCurAmt as its amount.
                                vstrVchStr = vstrVchStr & gAccountName(.AcNo) & " (" & .AcNo & ") " & "Cr  " & pCurAmt & vbCrLf
                            Else
                                vstrVchStr = vstrVchStr & gAccountName(.AcNo) & " (" & .AcNo & ") " & "Dr  " & pCurAmt & vbCrLf
                            End If
                        End If
                    End With

                    ' Contra legs are posted only in apply mode and only after the leg above
                    ' succeeded. They reuse every field not set again here.
                    If pIsFromApplyPrg = True Then
                        If BlnResp = True Then
                            With objTrans
                                If vInt = 1 Then
                                    ' The contra takes the opposite side of the first leg.
                                    ' Normally it is a debit on the paid account against a credit
                                    ' on the provision account. For a negative pCurAmt the
                                    ' provision account is debited and the paid account credited.
                                    .CrDr = If(blnIsVchCrUsed, EnumClass.TransactionNatureEnum.Credit, EnumClass.TransactionNatureEnum.Debit)
                                    .Particulars = " Paid A/c - Agg. Interest Provision for Branch " & pBrCode & " Scheme : " & objDeposit.Scheme
                                Else
                                    .CrDr = EnumClass.TransactionNatureEnum.Credit
                                    .Particulars = " Reverse of Agg. Interest Provision for Branch " & pBrCode & " Scheme : " & objDeposit.Scheme & _
                                                     "Old Prov. = " & vCurOldBrSchProvAmount & " New.Prov. " & vCurBrProvision
                                End If
                                .TrnType = 21
                                .AcNo = vAcPaid
                                .DepositNumber = 0
                                .TrnDate = Me.WorkingDate
                                ' Pass 1 uses the absolute pCurAmt and pass 2 the old provision
                                ' amount, the same amount as the first leg in each pass.
                                .Amount = If(vInt = 1, pCurAmt, vCurAmt)
                                .VoucherType = EnumClass.VoucherTypesEnum.TransferVoucher ' Transfer Voucher
                                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.FixedDeposit
                                .OperatorID = Me.Operator_Renamed
                                .Supervisor = Me.Operator_Renamed
                                .Authorised = 1
                                .BranchCode = pBrCode
                                .SystemGenerated = 1
                                .DenominationFlag = 1
                                .TrnProcessType = EnumClass.TransProcessEnum.ForFDInterestProvision
                                ' A zero scroll ID leaves whatever ScrollID the reused record
                                ' already holds.
                                If vlngDailyScrollId <> 0 Then
                                    .ScrollID = vlngDailyScrollId
                                End If
                                .EntryNode = mvarNodeid
                                .AuthorisationNode = mvarNodeid
                                BlnResp = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                If pIsFromApplyPrg = True Then
                                    If blnIsVchCrUsed = True Then
                                        vstrVchStr = vstrVchStr & gAccountName(.AcNo) & " - (" & .AcNo & ") " & "Dr  " & pCurAmt & vbCrLf
                                    Else
                                        vstrVchStr = vstrVchStr & gAccountName(.AcNo) & " - (" & .AcNo & ") " & "Cr  " & pCurAmt & vbCrLf
                                    End If
                                End If
                            End With
                        End If
                    End If
                End If
            Next
            ' The result comes from the contra insert when one was tried, otherwise from the first
            ' leg.
            PostAcForProv = BlnResp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostAcForProv", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Posts a provision entry for one deposit on the interest-paid account, tagged with
    ''' objDeposit.DepositNumber. With pReverseProv, the default, it credits the paid account. If
    ''' that insert succeeds, it then debits the interest-payable account for the same amount.
    ''' Without pReverseProv it posts only a debit to the paid account.
    ''' </summary>
    Private Function PostForPartyProv(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, Optional ByVal pReverseProv As Boolean = True, Optional ByVal pIsFromApplyPrg As Boolean = False) As Boolean
        Dim objTrans As bDailyTransactions
        Dim vTDSPayAc As Double
        Dim vAcPaid As Double
        Dim vAcPayable As Double
        Dim vAcJV As Double
        Try
            objTrans = New bDailyTransactions
            ' Nothing is posted while PartyEffect is off.
            If (PartyEffect <> True) Then
                Exit Function
            End If
            objTrans = New bDailyTransactions
            vTDSPayAc = objAcType.TDSPayableGLAccount
            vAcPaid = objAcType.InterestPaidAccount
            vAcPayable = objAcType.InterestPayableAccount
            vAcJV = objAcType.GLAccountNumber
            ' A zero amount posts neither leg.
            If pCurAmt = 0 Then
                Exit Function
            End If
            With objTrans
                If pReverseProv = True Then
                    .CrDr = EnumClass.TransactionNatureEnum.Credit
                    ' The reversal text names the deposit's own account. The provision text below
                    ' names the scheme's GL account and the receipt number.
                    .Particulars = " Reverse for Interest Provision on Int. Apply in " & objDeposit.Acno & "/" & objDeposit.DepositNumber
                Else
                    .CrDr = EnumClass.TransactionNatureEnum.Debit
                    .Particulars = " Interest Provision for " & vAcJV & "/" & objDeposit.DepositNumber & " :" & objDeposit.ReceiptNumber
                End If
                .TrnType = 21
                .AcNo = vAcPaid
                .DepositNumber = objDeposit.DepositNumber
                .TrnDate = Me.WorkingDate
                .Amount = pCurAmt
                .VoucherType = EnumClass.VoucherTypesEnum.TransferVoucher 'Transfer Voucher
                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.FixedDeposit
                .OperatorID = Me.Operator_Renamed
                .Supervisor = Me.Operator_Renamed
                .Authorised = 1
                .BranchCode = pBrCode
                .SystemGenerated = 1
                .DenominationFlag = 1
                .TrnProcessType = EnumClass.TransProcessEnum.ForFDInterestProvision
                If vlngDailyScrollId <> 0 Then
                    .ScrollID = vlngDailyScrollId
                End If
                .EntryNode = mvarNodeid
                .AuthorisationNode = mvarNodeid
                ' The payable leg depends on the paid leg succeeding, so a failed first insert
                ' leaves a single-sided posting rather than two.
                If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) = True Then
                    If pReverseProv = True Then
                        .CrDr = EnumClass.TransactionNatureEnum.Debit
                        .Particulars = " Reverse for Interest Provision on Int. Apply in " & vAcJV & "/" & objDeposit.DepositNumber
                        .TrnType = 21
                        .AcNo = vAcPayable
                        .DepositNumber = objDeposit.DepositNumber
                        .TrnDate = Me.WorkingDate
                        .Amount = pCurAmt
                        .VoucherType = EnumClass.VoucherTypesEnum.TransferVoucher 'Transfer Voucher
                        .VoucherTakenFrom = EnumClass.ModuleTypesEnum.FixedDeposit
                        .OperatorID = Me.Operator_Renamed
                        .Supervisor = Me.Operator_Renamed
                        .Authorised = 1
                        .BranchCode = pBrCode
                        .SystemGenerated = 1
                        .DenominationFlag = 1
                        .TrnProcessType = EnumClass.TransProcessEnum.ForFDInterestProvision
                        If vlngDailyScrollId <> 0 Then
                            .ScrollID = vlngDailyScrollId
                        End If
                        .EntryNode = mvarNodeid
                        .AuthorisationNode = mvarNodeid
                        ' The result of this second insert is not checked.
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End If
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostForPartyProv", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Posts a single credit of the applied interest to the interest-payable account, at branch
    ''' level with deposit number 0. It carries the shared scroll ID and TD batch number.
    ''' </summary>
    Private Function PostForApply(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, Optional ByVal pTDSPct As Single = 0.0#, Optional ByVal pIsFromApplyPrg As Boolean = False) As Boolean
        Dim objTrans As bDailyTransactions
        Dim vTDSPayAc As Double
        Dim vAcPaid As Double
        Dim vAcPayable As Double
        Dim vAcJV As Double
        Try
            objTrans = New bDailyTransactions
            ' Nothing is posted while PartyEffect is off.
            If (PartyEffect <> True) Then
                Exit Function
            End If
            objTrans = New bDailyTransactions
            vTDSPayAc = objAcType.TDSPayableGLAccount
            vAcPaid = objAcType.InterestPaidAccount
            vAcPayable = objAcType.InterestPayableAccount
            vAcJV = objAcType.GLAccountNumber
            ' A zero amount posts nothing.
            If pCurAmt = 0 Then
                Exit Function
            End If
            With objTrans
                .CrDr = EnumClass.TransactionNatureEnum.Credit
                .TrnType = 21
                .AcNo = vAcPayable
                .DepositNumber = 0
                .TrnDate = Me.WorkingDate
                .Amount = pCurAmt
                .VoucherType = EnumClass.VoucherTypesEnum.TransferVoucher 'Transfer Voucher
                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.FixedDeposit
                .OperatorID = Me.Operator_Renamed
                .Supervisor = Me.Operator_Renamed
                .Authorised = 1
                .BranchCode = pBrCode
                .Particulars = " Interest Receive "
                .SystemGenerated = 1
                .DenominationFlag = 1
                .ScrollID = vlngDailyScrollId
                ' vlngTDBatchNumber is shared class state. PostForCummPaidApply fills it in when
                ' it is still zero, so calling that first links this entry to the same batch.
                .TDBatchNumber = vlngTDBatchNumber
                .TrnProcessType = EnumClass.TransProcessEnum.ForFDInterestProvision
                .EntryNode = mvarNodeid
                .AuthorisationNode = mvarNodeid
                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostForApply", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Posts one leg whose account depends on pGLPLAcNoFor. 1 means interest paid, 2 means interest
    ''' payable and 3 means TDS payable. The side comes from pCrDr. In apply mode it then posts a
    ''' credit on the same record, changed only in account, side and particulars.
    ''' </summary>
    Private Function PostForCummPaidApply(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, _
                                            ByVal pCrDr As Short, ByVal pGLPLAcNoFor As Short, Optional ByVal pTDSPct As Single = 0.0#, _
                                            Optional ByVal pIsFromApplyPrg As Boolean = False, Optional ByVal strCurrencyCode As String = "") As Boolean
        Dim objTrans As bDailyTransactions
        Dim vTDSPayAc As Double
        Dim vAcPaid As Double
        Dim vAcPayable As Double
        Dim vAcJV As Double
        Try
            objTrans = New bDailyTransactions
            If (PartyEffect <> True) Then
                Exit Function
            End If
            objTrans = New bDailyTransactions
            vTDSPayAc = objAcType.TDSPayableGLAccount
            vAcPaid = objAcType.InterestPaidAccount
            vAcPayable = objAcType.InterestPayableAccount
            vAcJV = objAcType.GLAccountNumber
            If pCurAmt = 0 Then
                Exit Function
            End If
            With objTrans
                .TrnType = 3
                If pGLPLAcNoFor = 1 Then
                    .AcNo = vAcPaid
                    ' Day-begin runs and manual runs use different particulars for the
                    ' paid-account leg. The manual text carries the range of source and target
                    ' accounts held in class state.
                    If vblnIsCalledFromDayBegin = True Then
                        .Particulars = " Interest Paid for AcNo :" & mvarFromAc & "/" & mvarFromDeposit & " Day-Begin"
                    Else
                        .Particulars = " Interest Paid from AcNo :" & mvarFromAc & "/" & mvarFromDeposit & mvarToAc & "/" & mvarToDeposit
                    End If
                ElseIf pGLPLAcNoFor = 2 Then
                    .AcNo = vAcPayable
                    .Particulars = " Interest Payable for AcNo :" & pAcNo & "/" & objDeposit.DepositNumber & " from Paid Ac "
                ElseIf pGLPLAcNoFor = 3 Then
                    .AcNo = vTDSPayAc
                    .Particulars = " Tax Receivable for AcNo :" & objDeposit.Acno & "/" & objDeposit.DepositNumber & "Cr.To Ac" & pAcNo & " Tax Rt." & pTDSPct
                End If
                .CrDr = pCrDr
                .DepositNumber = 0
                .TrnDate = Me.WorkingDate
                ' Only the absolute amount is posted. The sign of pCurAmt chooses the side
                ' instead.
                .Amount = Math.Abs(pCurAmt)
                ' A negative amount flips the requested side and rewrites the particulars as a
                ' reversal. Example: -250 with pCrDr Debit posts a credit of 250.
                If pCurAmt < 0 Then
                    If pCrDr = EnumClass.TransactionNatureEnum.Debit Then
                        .Particulars = " Interest Paid Reversed for AcNo :" & mvarFromAc & "/" & mvarFromDeposit
                        .CrDr = EnumClass.TransactionNatureEnum.Credit
                    ElseIf pCrDr = EnumClass.TransactionNatureEnum.Credit Then
                        .Particulars = " Interest Paid Reversed for AcNo :" & mvarFromAc & "/" & mvarFromDeposit
                        .CrDr = EnumClass.TransactionNatureEnum.Debit
                    End If
                End If
                .VoucherType = EnumClass.VoucherTypesEnum.TransferVoucher 'Transfer Voucher
                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.FixedDeposit
                .OperatorID = Me.Operator_Renamed
                .Supervisor = Me.Operator_Renamed
                .Authorised = 1
                .BranchCode = pBrCode
                .SystemGenerated = 1
                .DenominationFlag = 1
                ' The cheque date follows the transaction date, which is the working date.
                .ChequeDate = .TrnDate
                .TrnProcessType = EnumClass.TransProcessEnum.ForFDInterestProvision
                .TrnType = 21
                .CurrencyCode = strCurrencyCode
                If vlngDailyScrollId <> 0 Then
                    .ScrollID = vlngDailyScrollId
                End If
                ' The record's TDBatchNumber is copied into the shared batch number only while
                ' that field is zero. This happens before the insert, so the first value captured
                ' is kept for later calls and for PostForApply.
                If vlngTDBatchNumber = 0 Then
                    vlngTDBatchNumber = .TDBatchNumber
                End If
                .EntryNode = mvarNodeid
                .AuthorisationNode = mvarNodeid
                ' The second leg is posted only in apply mode and only after the first insert
                ' succeeded. Amount, date, branch, currency and the other fields carry over from
                ' the first leg.
                If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) = True Then
                    If pIsFromApplyPrg = True Then
                        .TrnType = 21
                        .AcNo = vTDSPayAc
                        ' For the paid-account case the credit goes to the payable account. When
                        ' the payable account is the scheme's GL account, the function returns
                        ' without a second leg. For the other cases the credit goes to the TDS
                        ' payable account.
                        If pGLPLAcNoFor = 1 Then
                            .AcNo = vAcPayable
                            If vAcPayable = vAcJV Then
                                Exit Function
                            End If
                        End If
                        .CrDr = EnumClass.TransactionNatureEnum.Credit
                        ' The particulars name the paid account as the source and record the
                        ' branch and account type of the current deposit.
                        .Particulars = " Agg. Trsf. of Interest from AcNo. -  :" & vAcPaid & " for Branch " & pBrCode & " A/c Type : " & gAccountType(objDeposit.Acno)
                        .TrnProcessType = EnumClass.TransProcessEnum.ForFDInterestProvision
                        If vlngDailyScrollId <> 0 Then
                            .ScrollID = vlngDailyScrollId
                        End If

                        .EntryNode = mvarNodeid

                        .AuthorisationNode = mvarNodeid
                        ' The outcome of this insert is not acted on.
                        If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) = True Then
                        End If

                    End If
                End If
            End With
        Catch ex As Exception
            ' Any failure is rethrown wrapped, tagged with this method name and g_modName.
            Throw LANVOVEXError(ex, "PostForCummPaidApply", g_modName)
        End Try
    End Function

End Class
