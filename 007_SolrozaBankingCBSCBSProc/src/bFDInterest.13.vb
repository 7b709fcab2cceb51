' Posts fixed-deposit interest entries into the daily transaction ledger for one deposit, and for
' non-cumulative deposits spreads that interest across linked accounts by percentage.
' PostForCummPartyApplyForCloseAc reuses one bDailyTransactions object for every leg, changing
' only the fields each leg needs before each insert, so values set for one leg carry into the next
' unless reset. It reads and updates members shared with the rest of the class (scroll id, batch
' number, distributed total, node id, current deposit and account type). GetConstBankCode serves
' the demand-draft leg by mapping a GL account to its constituent bank code.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Configuration
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Public Class bFDInterest
    Inherits BusinessCommon


    ''' <summary>
    ''' Returns True when the legs whose results are checked all insert, False when one of them
    ''' fails, and False at once when PartyEffect is off, because Exit Function returns the Boolean
    ''' default. pIsTDSEntry selects the mode: 1 posts a tax leg, 0 posts interest and may
    ''' distribute it, and -1 leaves TrnType as the object's default.
    ''' </summary>
    Private Function PostForCummPartyApplyForCloseAc(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, _
    ByVal pBrCode As Integer, Optional ByVal pIsTDSEntry As Short = 0, Optional ByVal pIsForNonCum As Boolean = False, Optional ByVal pIsForLastInt As Boolean = False, _
    Optional ByVal pCurAmtOverInt As Decimal = 0, Optional ByVal pCurTaxAmt As Decimal = 0, Optional ByVal pIsPayThroughECS As Boolean = False, _
    Optional ByVal bECSClientRefno As Integer = 0, Optional ByVal pCloseAcNo As Double = 0 _
        , Optional ByVal pCloseDepNo As Integer = 0) As Boolean

        Dim vobjDailyTrans As New bDailyTransactions
        Dim vblnStatus As Boolean
        Dim strCashParticulars As String = ""
        ' These four ledger accounts come from objAcType, so objAcType and objDeposit must already
        ' be loaded for the current deposit. When the payable and expense accounts are equal, no
        ' separate payable legs are posted.
        Dim vdouIntPaidA As Double, vdouIntExpA As Double, vdouIntPayA As Double, vdouGLAAcNo As Double
        Dim vcurIntAmount As Decimal
        Dim vlngMultiArr As Integer
        Dim varrTranDetails As Object
        Dim varrAcs() As Double
        Dim varrBrCodes() As String
        Dim varrRemFavors() As String
        Dim varrPCTs() As Single
        Dim vTotDistAmt As Decimal, vstrDistAccos As Object
        Dim strMultipleAccounts As String
        Dim objAcStructure As Object

        Try
            If Not PartyEffect Then Exit Function
            vobjDailyTrans = New bDailyTransactions
            vblnStatus = True
            vdouGLAAcNo = objAcType.TDSPayableGLAccount
            vdouIntPaidA = objAcType.InterestPaidAccount
            vdouIntPayA = objAcType.InterestPayableAccount
            vdouIntExpA = objAcType.GLAccountNumber
            With vobjDailyTrans

                ' A zero amount posts nothing and returns True.
                If pCurAmt <> 0 Then
                    .CrDr = TransactionNatureEnum.Credit
                    .DepositNumber = objDeposit.DepositNumber
                    ' Type 26 is used when a separate interest payable account exists, otherwise
                    ' 21. The -1 mode skips both.
                    If pIsTDSEntry <> -1 Then
                        If vdouIntPayA <> vdouIntExpA Then
                            .TrnType = 26
                        Else
                            .TrnType = 21
                        End If
                    End If
                    .AcNo = pAcNo
                    .TrnDate = WorkingDate
                    .Amount = pCurAmt
                    .VoucherType = VoucherTypesEnum.ContraVoucher
                    .VoucherTakenFrom = ModuleTypesEnum.ClampBased
                    .OperatorID = Operator_Renamed
                    .Supervisor = Operator_Renamed
                    .Authorised = 1
                    .BranchCode = pBrCode
                    ' A tax entry turns the leg into a debit. Otherwise a negative amount becomes
                    ' a debit of its absolute value as a reversal, so -25.50 posts a debit of
                    ' 25.50.
                    If pIsTDSEntry = 1 Then
                        .Particulars = " Tax Payable - by party For A/c " & pCloseAcNo & "\" & pCloseDepNo & " from " & objDeposit.Acno & "/" & objDeposit.DepositNumber
                        .CrDr = TransactionNatureEnum.Debit
                    Else
                        .Particulars = " Interest Receive  Int.Rate = " & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & " from Int.Paid A/c " & vdouIntPaidA
                        'Interest will be deduct mean debit
                        If pCurAmt < 0 Then
                            .CrDr = TransactionNatureEnum.Debit
                            .Amount = Math.Abs(pCurAmt)
                            .Particulars = "Reversal of Excess Interest = " & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & " from Int.Paid A/c " & vdouIntPaidA
                        End If
                    End If
                    .SystemGenerated = 1
                    .DenominationFlag = 1
                    .Authorised = 1
                    .TrnProcessType = TransProcessEnum.FDInterest
                    .ScrollID = vlngDailyScrollId
                    ' CType to Short throws if mvarNodeid is outside the Short range, and the
                    ' Catch then wraps the error.
                    .EntryNode = CType(mvarNodeid, Short)
                    .AuthorisationNode = CType(mvarNodeid, Short)
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        strCashParticulars = .Accounts.Name
                        ' The first insert creates the scroll and batch numbers. They are kept
                        ' only while still zero, so each later insert, here and in later calls,
                        ' joins the same scroll.
                        If vlngDailyScrollId = 0 Then vlngDailyScrollId = .ScrollID
                        If vlngTDBatchNumber = 0 Then vlngTDBatchNumber = .TDBatchNumber

                        ' For interest posted from day-begin with a separate payable account, a
                        ' matching leg goes to the payable account with deposit number 0. CrDr and
                        ' Amount are not reset, so this leg has the same direction and amount as
                        ' the first one.
                        If pIsTDSEntry <> 1 Then
                            If vblnIsCalledFromDayBegin Then
                                If vdouIntPayA <> vdouIntExpA Then
                                    .TrnType = 21
                                    .AcNo = vdouIntPayA
                                    .ScrollID = vlngDailyScrollId
                                    .DepositNumber = 0
                                    .TrnProcessType = TransProcessEnum.FDInterest
                                End If
                                If vdouIntPayA <> vdouIntExpA Then
                                    .EntryNode = CType(mvarNodeid, Short)
                                    .AuthorisationNode = CType(mvarNodeid, Short)
                                    If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then vblnStatus = False
                                End If
                            End If
                        End If


                    Else
                        vblnStatus = False
                    End If

                    ' The tax leg is debited to the payable account with type 3. Its insert result
                    ' is not checked, so a failure here does not change the returned status.
                    If vblnStatus Then
                        'To Post Tax Against Interest
                        If pIsTDSEntry = 1 Then
                            If vdouIntPayA <> vdouIntExpA Then
                                .CrDr = TransactionNatureEnum.Debit
                                .DepositNumber = 0
                                .Particulars = " Tax Payable - by party For A/c " & pCloseAcNo & "\" & pCloseDepNo & " from " & objDeposit.Acno & " / " & objDeposit.DepositNumber
                                .TrnType = 3
                                .AcNo = vdouIntPayA
                                .ScrollID = vlngDailyScrollId
                                .TrnProcessType = TransProcessEnum.FDInterest
                                .EntryNode = CType(mvarNodeid, Short)
                                .AuthorisationNode = CType(mvarNodeid, Short)
                                If .InsertUpdateRecord(DataUpdateEnum.Insert) Then

                                End If
                            End If
                        End If
                    End If

                    ' A reversal stops here, so negative amounts are never distributed.
                    If pCurAmt < 0 Then Return vblnStatus
                    If pIsTDSEntry = 0 Then


                        If pIsForNonCum Then
                            'Multi Int Apl Ac
                            If pCurTaxAmt <> 0 And pCurTaxAmt < pCurAmt Then pCurAmt = pCurAmt - pCurTaxAmt
                            strMultipleAccounts = fGetMultipleIntAplAc(pAcNo)
                            ' vnTotDistAmt is a class member, not a local. An empty account list
                            ' leaves it at 0 and jumps past all distribution.
                            vnTotDistAmt = 0
                            If strMultipleAccounts = "" Then GoTo ExitPostInt

                            vnTotDistAmt = pCurAmt


                            ' The appended "|" gives the split a trailing empty element, which the
                            ' array sizing below drops. For example, "A^..|B^.." becomes three
                            ' elements, so UBound is 2 and the arrays hold indexes 0 and 1. Each
                            ' record must have at least ten "^"-separated fields, or reading field
                            ' 9 throws.
                            strMultipleAccounts = strMultipleAccounts & "|"
                            objAcStructure = Split(strMultipleAccounts, "|")
                            ReDim varrAcs(UBound((objAcStructure)) - 1), varrPCTs(UBound((objAcStructure)) - 1), varrRemFavors(UBound((objAcStructure)) - 1), varrBrCodes(UBound((objAcStructure)) - 1)
                            For vlngMultiArr = 0 To CInt(UBound((objAcStructure))) - 1
                                varrTranDetails = Split(objAcStructure(vlngMultiArr), "^")
                                varrAcs(vlngMultiArr) = varrTranDetails(0)
                                varrPCTs(vlngMultiArr) = varrTranDetails(1)
                                varrRemFavors(vlngMultiArr) = varrTranDetails(9)
                                varrBrCodes(vlngMultiArr) = varrTranDetails(5)
                            Next
                            'Insert Int Accounts 
                            vstrDistAccos = ""
                            ' The over-interest is added only after the tax deduction, so it is
                            ' distributed in full.
                            pCurAmt = pCurAmt + pCurAmtOverInt
                            For vlngMultiArr = 0 To UBound(varrAcs)
                                ' Accounts that fail to load, have status 9, or are the deposit's
                                ' own account are skipped and get no share.
                                If .Accounts.GetRecord(varrAcs(vlngMultiArr), Nothing, 0, 0, True, True) Then
                                    If .Accounts.Status <> 9 Then
                                        If varrAcs(vlngMultiArr) = objDeposit.Acno Then
                                            GoTo nextAcSeq
                                        End If
                                        ' Each share is rounded separately, so shares can total
                                        ' less than pCurAmt. For example, 1000 split three ways at
                                        ' 33.33% gives 333.30 each, or 999.90 in all. The
                                        ' balancing debit below uses that accumulated total, not
                                        ' pCurAmt.
                                        vcurIntAmount = CDec(Math.Round(((pCurAmt * CDec(varrPCTs(vlngMultiArr))) / 100), 2))
                                        .CrDr = TransactionNatureEnum.Credit
                                        .AcNo = varrAcs(vlngMultiArr)
                                        .TrnType = 21
                                        .TrnDate = WorkingDate
                                        .Amount = vcurIntAmount
                                        .VoucherType = VoucherTypesEnum.ContraVoucher
                                        .VoucherTakenFrom = ModuleTypesEnum.ClampBased
                                        .OperatorID = Operator_Renamed
                                        .Supervisor = Operator_Renamed
                                        .Authorised = 1
                                        .BranchCode = pBrCode
                                        ' Bank nature 20 ends the narration with the depositor's
                                        ' name, and other natures end it with the receipt number.
                                        ' A BankShortName setting of VALVATIA replaces the whole
                                        ' narration with the short form.
                                        If GetBankNature() = 20 Then
                                            .Particulars = "Interest from " & objDeposit.Acno & "/" & objDeposit.DepositNumber & " FD Rt." & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & "  PCT :" & varrPCTs(vlngMultiArr) & " %  :" & objDeposit.AcName
                                        Else
                                            .Particulars = "Interest from " & objDeposit.Acno & "/" & objDeposit.DepositNumber & " FD Rt." & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & "  PCT :" & varrPCTs(vlngMultiArr) & " %  :" & objDeposit.ReceiptNumber
                                        End If
                                        If (CStr(ConfigurationManager.AppSettings("BankShortName") & "")).ToUpper() = "VALVATIA" Then
                                            .Particulars = objAcType.AlphaCode & "-" & CStr(Val(Right(objDeposit.Acno, 6))) & "/" & objDeposit.DepositNumber & " Int."
                                        End If
                                        .SystemGenerated = 1
                                        .DenominationFlag = 1
                                        .Authorised = 1
                                        .TrnProcessType = TransProcessEnum.FDInterest
                                        .ScrollID = vlngDailyScrollId
                                        .EntryNode = CType(mvarNodeid, Short)
                                        .AuthorisationNode = CType(mvarNodeid, Short)

                                        ' GL targets of nature 8 are paid by banker's cheque and
                                        ' nature 5 by demand draft, and each is given remittance
                                        ' details. RemitDetails is created only when absent, so
                                        ' one instance is reused across loop iterations.
                                        If .Accounts.BaseType = 1 Then
                                            If .Accounts.GLPL.AccountNature = 8 Or .Accounts.GLPL.AccountNature = 5 Then
                                                If .RemitDetails Is Nothing Then .RemitDetails = New bTrnRemitDetails
                                                If .Accounts.GLPL.AccountNature = 8 Then
                                                    .VoucherType = VoucherTypesEnum.BankersCheque
                                                    .RemitDetails.SUBTRCODE = "BC"
                                                Else
                                                    .VoucherType = VoucherTypesEnum.DemandDraft
                                                    .RemitDetails.SUBTRCODE = "DD"
                                                    ' GetConstBankCode returns 0 when this GL account
                                                    ' has no constituent bank row.
                                                    .RemitDetails.RemConstituentBankCode = GetConstBankCode(.AcNo)
                                                End If

                                                ' strCashParticulars holds the account name read
                                                ' after the first insert. It is used as remitter,
                                                ' and as payee when the record's favouring field is
                                                ' blank.
                                                .RemitDetails.RemmiterName = strCashParticulars
                                                If Trim(varrRemFavors(vlngMultiArr)) = "" Then
                                                    .RemitDetails.Favouring = strCashParticulars
                                                Else
                                                    .RemitDetails.Favouring = Trim(varrRemFavors(vlngMultiArr))
                                                End If
                                                .RemitDetails.BCRemarks = objDeposit.Acno & "/" & objDeposit.DepositNumber
                                                ' The provision due date is appended only when
                                                ' IsDate accepts it.
                                                If IsDate(objDeposit.ProvisionDueDate) Then .RemitDetails.BCRemarks = .RemitDetails.BCRemarks & ".Interest Applied Upto " & VB6.Format(objDeposit.ProvisionDueDate, "dd-MM-yyyy")
                                                .RemitDetails.AuthoriseSign1 = Operator_Renamed
                                                .RemitDetails.AuthoriseSign2 = Operator_Renamed
                                                .RemitDetails.Commission = 0
                                            End If

                                        End If
                                        ' With a single-line If, both statements after Then are
                                        ' conditional. Only recurring-scheme accounts of base type
                                        ' 6 get the RD voucher and deposit number 1.
                                        If .Accounts.BaseType = 5 Then .VoucherType = VoucherTypesEnum.DDS
                                        If .Accounts.BaseType = 6 And .Accounts.SchemeNature = "R" Then .VoucherType = VoucherTypesEnum.RecurringDeposit : .DepositNumber = 1

                                        .EntryNode = CType(mvarNodeid, Short)
                                        .AuthorisationNode = CType(mvarNodeid, Short)
                                        ' Only shares that insert successfully count toward the
                                        ' total and the narration list. The list has the form
                                        ' "acno=pct / " for each account.
                                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                            vTotDistAmt = vTotDistAmt + vcurIntAmount
                                            vstrDistAccos = vstrDistAccos & varrAcs(vlngMultiArr) & "=" & varrPCTs(vlngMultiArr) & " / "
                                        End If
                                    End If
                                End If
nextAcSeq:
                            Next
                            ' The loop may have left a BC, DD, DDS or RD voucher type, so the
                            ' balancing legs switch back to contra.
                            .VoucherType = VoucherTypesEnum.ContraVoucher

                            ' Nothing is debited when no share was posted.
                            If vTotDistAmt > 0 Then
                                ' The distributed total is debited from the payable account when
                                ' one exists, otherwise from the deposit account itself.
                                If vdouIntPayA <> vdouIntExpA Then .AcNo = vdouIntPayA Else .AcNo = pAcNo
                                .Amount = vTotDistAmt
                                .TrnType = 21
                                .CrDr = TransactionNatureEnum.Debit
                                .Particulars = objDeposit.Acno & "- Interest distributed on " & objDeposit.DepositAmount & " from Int.Paid A/c " & vdouIntPaidA
                                .TrnProcessType = TransProcessEnum.FDInterest
                                .EntryNode = CType(mvarNodeid, Short)
                                .AuthorisationNode = CType(mvarNodeid, Short)
                                ' On failure the shares already posted stay in place. The
                                ' distributed total is still recorded before returning False.
                                If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                    vnTotDistAmt = vTotDistAmt
                                    Return False
                                End If
                                ' With a separate payable account, a second debit of the same
                                ' total is posted to the deposit account with type 26. Its insert
                                ' result is not checked.
                                If Val(vdouIntPayA) <> 0 And vdouIntPayA <> vdouIntExpA Then
                                    .AcNo = pAcNo
                                    .DepositNumber = objDeposit.DepositNumber
                                    .TrnDate = WorkingDate
                                    .VoucherTakenFrom = ModuleTypesEnum.ClampBased
                                    .OperatorID = Operator_Renamed
                                    .Supervisor = Operator_Renamed
                                    .BranchCode = pBrCode
                                    .SystemGenerated = 1
                                    .DenominationFlag = 1
                                    .Authorised = 1
                                    .TrnProcessType = TransProcessEnum.FDInterest
                                    .ScrollID = vlngDailyScrollId
                                    .Amount = vTotDistAmt
                                    .CrDr = TransactionNatureEnum.Debit
                                    .Particulars = vstrDistAccos & "- Interest distributed into" & vstrDistAccos
                                    .TrnType = 26
                                    .TrnProcessType = TransProcessEnum.FDInterest
                                    .EntryNode = CType(mvarNodeid, Short)
                                    .AuthorisationNode = CType(mvarNodeid, Short)
                                    If .InsertUpdateRecord(DataUpdateEnum.Insert) Then

                                    End If
                                End If
                            End If
                        End If
                        ' This runs for every non-reversal interest call. When distribution did
                        ' not apply, vTotDistAmt is still 0, so the member is reset to 0.
                        vnTotDistAmt = vTotDistAmt
                    End If
                End If
' Reached both by falling through and by the jump for an empty account list. In the jump case
' vnTotDistAmt stays at the 0 set earlier.
ExitPostInt:


            End With
            vobjDailyTrans = Nothing
            Return vblnStatus
        Catch ex As Exception
            ' Errors are rethrown wrapped with this method's name and the module name, not
            ' swallowed.
            Throw LANVOVEXError(ex, "PostForCummPartyApplyForCloseAc", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Maps a GL account number to the bank code of its first constituent-bank row. It returns 0
    ''' when there are no rows, and also when BankCode is null, because the appended "" gives Val an
    ''' empty string.
    ''' </summary>
    Private Function GetConstBankCode(ByVal pGLACno As Double) As Integer
        Dim objConstBank As dConstituentBank
        Dim tblConstBank As DataTable
        Try
            objConstBank = New dConstituentBank
            tblConstBank = objConstBank.GetRecordByGlAcno(pGLACno, "")
            If tblConstBank.Rows.Count > 0 Then
                Return Val(tblConstBank.Rows(0)("BankCode") & "")
            Else
                Return 0
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetConstBankCode", g_modName)
        Finally
            ' References are released in Finally, so this runs on both the return and the throw
            ' paths.
            objConstBank = Nothing
            tblConstBank = Nothing
        End Try
    End Function

End Class
