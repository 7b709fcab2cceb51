' Fixed-deposit transaction helpers: the largest posts an interest-payment reversal as a chain of
' daily-transaction vouchers, followed by one special-transaction record that ties them together.
' The posting reads the matching paid-interest ledger row first. Its scroll id and nature decide
' whether an extra credit leg is posted. One bDailyTransactions object is then reused for every
' voucher, so its fields are overwritten between inserts. The validation helpers append
' "|"-terminated messages to the shared ErrorStr and report through their Boolean result. The
' rate-change approval updates the deposit master before saving the transaction record.
#Region "Imports"

Imports Solroza.Banking.CBS.CBSData


#End Region

Partial Public Class bTrnFixedDeposit
    Inherits BusinessCommon

#Region "DLL Scope Data Members"

#End Region

#Region "Additional Concept for Supplementary Info - FD - Cr /Dr Ints"

    ''' <summary>
    ''' Reads instance state (TrnAmount, EffDate, ChequeNumber, Acno, DepositNumber, ConvToAcNo,
    ''' ToDepositNo, IntPaymentAcNo, BranchCode, Operator_Renamed) and posts up to six vouchers in a
    ''' fixed order: deposit debit, interest-payable debit, an optional credit, a credit to
    ''' ConvToAcNo/ToDepositNo, an interest-payable credit, and an IntPaymentAcNo debit. Every
    ''' voucher carries the same TrnAmount.
    ''' </summary>
    Public Function PostVoucherForFDIntPayReversal() As Boolean

        Dim lObjDailyTransactions As bDailyTransactions = Nothing
        Dim lObjAccountType As bAccountType = Nothing
        Dim lobjDBTrnFixedDeposit As dTrnFixedDeposit = Nothing
        ' Remains 0 unless the credit-account lookup further down returns at least one row.
        Dim IntCrToAcNo As Double = 0
        ' Stays 0 if either the deposit record or its account-type record is not found.
        Dim IntPayableAcno As Double = 0
        Dim lDeposit As bDepositMaster = Nothing
        Dim dttFDCurLedgerDtls As DataTable = Nothing
        Dim dttFDIntCrButFalsely As DataTable = Nothing
        Dim lScrollId As Integer = 0
        Try
            lObjDailyTransactions = New bDailyTransactions
            lObjAccountType = New bAccountType
            lDeposit = New bDepositMaster
            lobjDBTrnFixedDeposit = New dTrnFixedDeposit

            ' Matches the paid-interest ledger entry on amount, effective date and cheque number;
            ' the first row drives both the scroll id and the credit/debit decision further down.
            dttFDCurLedgerDtls = lobjDBTrnFixedDeposit.GetIntPaidDtlsForAcNoDt(TrnAmount, EffDate, ChequeNumber)

            ' An empty ledger result makes Rows(0) throw, and the Catch rethrows it through
            ' LANVOVEXError. The scroll id ties the later credit lookup to this exact ledger
            ' entry.
            lScrollId = CType(dttFDCurLedgerDtls.Rows(0)("ScrollID"), Integer)

            ' Resolves the interest-payable account through the deposit's scheme and the account's
            ' currency; both lookups must succeed for IntPayableAcno to be set.
            If lDeposit.GetRecord(Acno, DepositNumber) Then
                With lObjAccountType
                    If .GetRecord(lDeposit.Scheme, gAcCurrency(Acno)) Then
                        IntPayableAcno = .InterestPayableAccount
                    End If
                End With
            End If
            ' All legs share this object, and every block assigns the same set of fields, so no
            ' value leaks from one leg into the next. When IsValid is False, the leg is skipped
            ' silently and posting continues. Only a failed InsertUpdateRecord jumps to Bye, and
            ' by then the earlier inserts have already been issued.
            With lObjDailyTransactions
                .AcNo = Acno
                .DepositNumber = DepositNumber
                .CrDr = Solroza.Banking.CBS.Enums.EnumClass.TransactionNatureEnum.Debit
                .Particulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0126"), CStr(IntCrToAcNo))
                .Amount = TrnAmount
                .TrnDate = FetchWorkingDate(BranchCode)
                .ValueDate = EffDate
                ' Legs on the deposit side (this one and the ConvToAcNo credit) use TrnType 26;
                ' the account-side legs use 3.
                .TrnType = 26
                .VoucherTakenFrom = CInt(Solroza.Banking.CBS.Enums.EnumClass.ModuleTypesEnum.FixedDeposit)
                .VoucherType = Solroza.Banking.CBS.Enums.EnumClass.VoucherTypesEnum.TransactionReversal
                .BranchCode = BranchCode
                .OperatorID = Operator_Renamed
                .EntryTime = TimeOfDay
                .AuthorisationTime = Now()
                .Authorised = 1
                .SystemGenerated = 1
                .DenominationFlag = 1
                .TrnProcessType = Solroza.Banking.CBS.Enums.EnumClass.TransProcessEnum.OptionCR
                If .IsValid Then
                    If Not .InsertUpdateRecord Then GoTo Bye
                End If

                ' Second leg: the interest-payable account takes the debit with deposit number 0,
                ' because it is not a deposit account.
                .AcNo = IntPayableAcno
                .DepositNumber = 0
                .CrDr = Solroza.Banking.CBS.Enums.EnumClass.TransactionNatureEnum.Debit
                .Particulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0127"), CStr(Acno), CStr(DepositNumber))
                .Amount = TrnAmount
                .TrnDate = FetchWorkingDate(BranchCode)
                .ValueDate = EffDate
                .TrnType = 3
                .VoucherTakenFrom = CInt(Solroza.Banking.CBS.Enums.EnumClass.ModuleTypesEnum.FixedDeposit)
                .VoucherType = Solroza.Banking.CBS.Enums.EnumClass.VoucherTypesEnum.TransactionReversal
                .BranchCode = BranchCode
                .OperatorID = Operator_Renamed
                .EntryTime = TimeOfDay
                .AuthorisationTime = Now()
                .Authorised = 1
                .SystemGenerated = 1
                .DenominationFlag = 1
                .TrnProcessType = Solroza.Banking.CBS.Enums.EnumClass.TransProcessEnum.OptionCR
                If .IsValid Then
                    If Not .InsertUpdateRecord Then GoTo Bye
                End If

                ' The extra credit leg is posted only when the ledger row's crdr equals Credit.
                ' The comparison is late-bound between the DataRow object and the enum value.
                If dttFDCurLedgerDtls.Rows(0)("crdr") = Solroza.Banking.CBS.Enums.EnumClass.TransactionNatureEnum.Credit Then

                    ' The lookup uses the scroll id taken above, so only the credit that belongs
                    ' to the same ledger scroll is found.
                    dttFDIntCrButFalsely = lobjDBTrnFixedDeposit.GetFDIntCrToAcNo(TrnAmount, EffDate, lScrollId)

                    ' Guards both a Nothing result and an empty table; in either case IntCrToAcNo
                    ' keeps its current value.
                    If Not IsNothing(dttFDIntCrButFalsely) Then
                        If dttFDIntCrButFalsely.Rows.Count > 0 Then

                            IntCrToAcNo = CType(dttFDIntCrButFalsely.Rows(0)("Acno"), Double)

                        End If
                    End If

                    .AcNo = IntCrToAcNo
                    .DepositNumber = 0
                    .CrDr = Solroza.Banking.CBS.Enums.EnumClass.TransactionNatureEnum.Credit
                    .Particulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0127"), CStr(Acno), CStr(DepositNumber))
                    .Amount = TrnAmount
                    .TrnDate = FetchWorkingDate(BranchCode)
                    .ValueDate = EffDate
                    .TrnType = 3
                    .VoucherTakenFrom = CInt(Solroza.Banking.CBS.Enums.EnumClass.ModuleTypesEnum.FixedDeposit)
                    .VoucherType = Solroza.Banking.CBS.Enums.EnumClass.VoucherTypesEnum.TransactionReversal
                    .BranchCode = BranchCode
                    .OperatorID = Operator_Renamed
                    .EntryTime = TimeOfDay
                    .AuthorisationTime = Now()
                    .Authorised = 1
                    .SystemGenerated = 1
                    .DenominationFlag = 1
                    .TrnProcessType = Solroza.Banking.CBS.Enums.EnumClass.TransProcessEnum.OptionCR
                    If .IsValid Then
                        If Not .InsertUpdateRecord Then GoTo Bye
                    End If
                End If

                ' Repeats the interest-payable lookup with the same Acno and DepositNumber, so
                ' IntPayableAcno is reloaded just before the credit legs that use it.
                If lDeposit.GetRecord(Acno, DepositNumber) Then
                    With lObjAccountType
                        If .GetRecord(lDeposit.Scheme, gAcCurrency(Acno)) Then
                            IntPayableAcno = .InterestPayableAccount
                        End If
                    End With
                End If

                ' Credits the amount to the target account and deposit (ConvToAcNo/ToDepositNo).
                ' From here on, the voucher type switches from TransactionReversal to
                ' JournalVoucherCredit.
                .AcNo = ConvToAcNo
                .DepositNumber = ToDepositNo
                .CrDr = Solroza.Banking.CBS.Enums.EnumClass.TransactionNatureEnum.Credit
                .TrnType = 26
                .Particulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0128"), CStr(IntPaymentAcNo))
                .Amount = TrnAmount
                .TrnDate = FetchWorkingDate(BranchCode)
                .ValueDate = EffDate
                .VoucherTakenFrom = CInt(Solroza.Banking.CBS.Enums.EnumClass.ModuleTypesEnum.FixedDeposit)
                .VoucherType = Solroza.Banking.CBS.Enums.EnumClass.VoucherTypesEnum.JournalVoucherCredit
                .BranchCode = BranchCode
                .OperatorID = Operator_Renamed
                .EntryTime = TimeOfDay
                .AuthorisationTime = Now()
                .Authorised = 1
                .SystemGenerated = 1
                .DenominationFlag = 1
                .TrnProcessType = Solroza.Banking.CBS.Enums.EnumClass.TransProcessEnum.OptionCR
                If .IsValid Then
                    If Not .InsertUpdateRecord Then GoTo Bye
                End If
                ' The interest-payable account is credited here, the mirror of the debit in the
                ' second leg.
                .AcNo = IntPayableAcno
                .DepositNumber = 0
                .CrDr = Solroza.Banking.CBS.Enums.EnumClass.TransactionNatureEnum.Credit
                .Particulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0129"), CStr(ConvToAcNo), CStr(ToDepositNo))
                .Amount = TrnAmount
                .TrnDate = FetchWorkingDate(BranchCode)
                .ValueDate = EffDate
                .TrnType = 3
                .VoucherTakenFrom = CInt(Solroza.Banking.CBS.Enums.EnumClass.ModuleTypesEnum.FixedDeposit)
                .VoucherType = Solroza.Banking.CBS.Enums.EnumClass.VoucherTypesEnum.JournalVoucherCredit
                .BranchCode = BranchCode
                .OperatorID = Operator_Renamed
                .EntryTime = TimeOfDay
                .AuthorisationTime = Now()
                .Authorised = 1
                .SystemGenerated = 1
                .DenominationFlag = 1
                .TrnProcessType = Solroza.Banking.CBS.Enums.EnumClass.TransProcessEnum.OptionCR
                If .IsValid Then
                    If Not .InsertUpdateRecord Then GoTo Bye
                End If

                ' Final voucher. Its ScrollID, TrnDate and TrnAuto are what the
                ' special-transaction record below copies, so this must stay the last insert
                ' before that record.
                .AcNo = IntPaymentAcNo
                .DepositNumber = 0
                .CrDr = Solroza.Banking.CBS.Enums.EnumClass.TransactionNatureEnum.Debit
                .Particulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0129"), CStr(ConvToAcNo), CStr(ToDepositNo))
                .Amount = TrnAmount
                .TrnDate = FetchWorkingDate(BranchCode)
                .ValueDate = EffDate
                .TrnType = 3
                .VoucherTakenFrom = CInt(Solroza.Banking.CBS.Enums.EnumClass.ModuleTypesEnum.FixedDeposit)
                .VoucherType = Solroza.Banking.CBS.Enums.EnumClass.VoucherTypesEnum.JournalVoucherCredit
                .BranchCode = BranchCode
                .OperatorID = Operator_Renamed
                .EntryTime = TimeOfDay
                .AuthorisationTime = Now()
                .Authorised = 1
                .SystemGenerated = 1
                .DenominationFlag = 1
                .TrnProcessType = Solroza.Banking.CBS.Enums.EnumClass.TransProcessEnum.OptionCR
                If .IsValid Then
                    If Not .InsertUpdateRecord Then GoTo Bye
                End If
                ' Creates the special-transaction object on first use only; an existing one is
                ' reused and its fields overwritten.
                If .MySplTrnObj Is Nothing Then .MySplTrnObj = New bTrnSpl
                With .MySplTrnObj
                    .BranchCode = lObjDailyTransactions.BranchCode
                    .ScrollID = lObjDailyTransactions.ScrollID
                    .TrnDate = lObjDailyTransactions.TrnDate
                    .TrnNo = lObjDailyTransactions.TrnAuto
                    ' Fields are joined with ChrW(28), and each is followed by the separator,
                    ' including the last. For example, Acno 1001, deposit 2 and amount 500 give
                    ' "<reversal code>␜1001␜2␜<date>␜<cheque>␜500␜". CStr(EffDate) follows the
                    ' current culture's date format.
                    .Particulars = CStr(CInt(Solroza.Banking.CBS.Enums.EnumClass.VoucherTypesEnum.TransactionReversal)) & ChrW(28) & _
                        CStr(Acno) & ChrW(28) & _
                        CStr(DepositNumber) & ChrW(28) & _
                        CStr(EffDate) & ChrW(28) & _
                        CStr(ChequeNumber) & ChrW(28) & _
                        CStr(TrnAmount) & ChrW(28)
                    ' The Boolean result of this insert is not checked, so a failure here does not
                    ' stop the method.
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
            End With
            Exit Function
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetIntPaidDetailsForAcNoDate", g_modName)
        Finally
            ' The Finally block also runs on Exit Function and on the GoTo Bye jumps out of the
            ' Try.
            lObjDailyTransactions = Nothing
            lObjAccountType = Nothing
            lDeposit = Nothing
            lobjDBTrnFixedDeposit = Nothing
            dttFDCurLedgerDtls = Nothing
            dttFDIntCrButFalsely = Nothing
        End Try
Bye:
    End Function

    ''' <summary>
    ''' Queues a receipt reprint for one deposit. pTrnType fills both ReprintFromModule and
    ''' ReprintCode, and TransactionCode is taken from mvarBranchCode. The result is True only when
    ''' IsValid passes and the insert returns True.
    ''' </summary>
    Private Function AddInPrintQueue( _
ByVal pAcNo As Double, _
ByVal pDepositNumber As Integer, _
ByVal pTrnType As Enums.EnumClass.TrnFDOptionEnum, _
ByVal pOldReceiptNo As String, _
ByVal pNewReceiptNo As String, _
ByVal pOpr As Integer) As Boolean

        Dim lobjFDReprint As bFDReprint = Nothing
        Try
            lobjFDReprint = New bFDReprint
            With lobjFDReprint
                .Acno = pAcNo
                .DepositNo = pDepositNumber
                .ReprintFromModule = pTrnType
                .ReprintCode = pTrnType
                .IsAuthorised = 1
                .OldReceiptNo = pOldReceiptNo
                .NewReceiptNo = pNewReceiptNo
                .Operator_Renamed = pOpr
                .Status = 1
                .TransactionCode = mvarBranchCode
                If .IsValid Then
                    ' This early True is always overwritten by the insert result in the next few
                    ' lines.
                    AddInPrintQueue = True
                    ' CorrNode is assigned after IsValid has run, so validation cannot depend on
                    ' it.
                    .CorrNode = AuthorisationNode

                    If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                        AddInPrintQueue = True
                    Else
                        AddInPrintQueue = False
                    End If
                Else
                    AddInPrintQueue = False
                End If
            End With
            Exit Function
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "AddInPrintQueue ", g_modName)
        Finally
            lobjFDReprint = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the branch record exists and its SystemLock is not 1. A missing
    ''' branch adds Msg0131, and a locked branch adds Msg0130; each message ends with "|".
    ''' </summary>
    Private Function isValidGeneral(ByVal pBrCode As Integer) As Boolean
        Dim lBrMaster As bBranchMaster
        Try
            lBrMaster = New bBranchMaster

            isValidGeneral = True
            If lBrMaster.GetRecord(pBrCode) Then
                If lBrMaster.SystemLock = 1 Then
                    isValidGeneral = False
                    ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0130") & "|"
                End If
            Else
                isValidGeneral = False
                ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0131") & "|"
            End If

            Exit Function
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "isValidGeneral ", g_modName)
        Finally
            lBrMaster = Nothing
        End Try
Bye:
    End Function

    ''' <summary>
    ''' Performs no check and returns True on each call; the Catch block can never be reached.
    ''' </summary>
    Private Function IsValidIntMatAcNoStr() As Boolean

        Try

            Return True

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IsValidIntMatAcNoStr", g_modName)
        Finally
        End Try
Bye:
    End Function

    ''' <summary>
    ''' pStr holds "|"-separated entries of the form "first^second". The loops stop at UBound - 1,
    ''' so the string is expected to end with "|". For example, "1001^60|1002^50|" splits into three
    ''' parts and only the first two are read. The first field goes into dPct and is used as the
    ''' account for GetRecord; the second is added to nTotal.
    ''' </summary>
    Private Function IsValidIntMatDistributionPct(ByVal pStr As String, ByVal ChkForInt As Byte) As Boolean

        Dim varArray As Object
        Dim dPct As Double
        Dim varInnerArray As Object
        Dim nTotal As Short
        Dim i, j As Short
        Dim lobjBaccount As New bAccounts
        Dim dPctFound As Boolean
        'ChkForInt is a flag which indicates what original constraint we are checking for
        'i.e for Interest Credits or Interest Matured
        Try
            ' Starts True; only a missing account record, a duplicate, a total above 100, or
            ' having no non-zero entries turns it False.
            IsValidIntMatDistributionPct = True
            varArray = Split(pStr, "|") 'Returns the Array of accounts

            'checks whether a pAcno appears twice or more. if yes raises error
            'Checks whether the % is less than or equal to 0
            'Checks whether the total is greater than 100

            For i = 0 To UBound(varArray) - 1
                varInnerArray = Split(varArray(i), "^")
                dPct = varInnerArray(0)
                ' Entries whose first field is 0 are skipped entirely: they are not looked up, not
                ' counted in nTotal, and do not set dPctFound.
                If dPct = 0 Then Continue For
                dPctFound = True
                ' nTotal is a Short filled by late-bound conversion. A non-numeric second field,
                ' or a total beyond the Short range, throws and is rethrown through the Catch
                ' block.
                nTotal = nTotal + varInnerArray(1)
                With lobjBaccount
                    If .GetRecord(dPct) Then
                        ' A base type of 1, 6, 11 or 12, or an IsValidAccount result, only appends
                        ' text to ErrorStr. The return flag is cleared only in the Else branch,
                        ' where the record is not found.
                        If .BaseType = 1 Or .BaseType = 6 Or .BaseType = 11 Or .BaseType = 12 Then
                            ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0132") & "|"
                        ElseIf .IsValidAccount Then
                            ErrorStr += .ErrorStr
                        End If
                    Else
                        ' ChkForInt selects between the message variants, Msg0133 when it is 1 and
                        ' Msg0134 otherwise; both embed the first field and the account object's
                        ' own ErrorStr.
                        If ChkForInt = 1 Then
                            ErrorStr += String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0133"), dPct, .ErrorStr) & "|"
                        Else
                            ErrorStr += String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0134"), dPct, .ErrorStr) & "|"
                        End If
                        IsValidIntMatDistributionPct = False
                    End If
                End With
            Next i

            ' Pairwise duplicate check with j running from i+1, so each pair is compared once and
            ' the j <> i test always holds. Three equal entries produce three Msg0135 messages
            ' (pairs 0-1, 0-2, 1-2).
            For i = 0 To UBound(varArray) - 1
                varInnerArray = Split(varArray(i), "^")
                dPct = varInnerArray(0)
                'Checks whether Pct is <= 0
                If dPct = 0 Or varInnerArray(0) <= 0 Then Continue For
                For j = i + 1 To UBound(varArray) - 1
                    varInnerArray = Split(varArray(j), "^")
                    If j <> i Then
                        If dPct = varInnerArray(0) Then
                            IsValidIntMatDistributionPct = False
                            ErrorStr += String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0135"), CStr(dPct)) & "|"
                        End If
                    End If
                Next j
            Next i
            ' In the example above, 60 + 50 gives nTotal 110, which adds the total-percent
            ' messages and returns False. The "nothing found" branch can only run when nTotal is
            ' at most 100, because only counted entries set dPctFound. A ChkForInt other than 1 or
            ' 2 still gets the generic Msg0138/Msg0139 text.
            If nTotal > 100 Then
                ErrorStr += " Total % "
                If ChkForInt = 1 Then
                    ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0136") & "|"
                ElseIf ChkForInt = 2 Then
                    ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0137") & "|"
                End If
                ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0138") & "|"
                ErrorStr += String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0139"), CStr(nTotal)) & "|"
                IsValidIntMatDistributionPct = False
            ElseIf dPctFound = False Then
                If ChkForInt = 1 Then
                    ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0140") & "|"
                ElseIf ChkForInt = 2 Then
                    ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0141") & "|"
                End If
                IsValidIntMatDistributionPct = False
            End If
            Exit Function
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IsValidIntDistributionPct", g_modName)
        Finally
            lobjBaccount = Nothing
        End Try
Bye:
    End Function

    ''' <summary>
    ''' Loads the pending change by its auto number; if none is found, the result stays False and no
    ''' message is added. Authorised and Supervisor are set for both pass and reject before the
    ''' record is saved.
    ''' </summary>
    Public Function PassRejectFDRateChange(ByVal pnSpr As Integer, ByVal pnAuto As Integer, ByVal pntPassReject As Enums.EnumClass.TransactionPassRejectEnum) As Boolean
        Try
            If Me.GetRecordByAuto(pnAuto) Then
                Me.Authorised = 1
                Me.Supervisor = pnSpr
                If pntPassReject = Solroza.Banking.CBS.Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                    ' The deposit master is updated before the transaction record is saved. If
                    ' that update fails, Msg0142 is added and nothing is saved.
                    If UpdateDepositMasterForRateChange() Then

                        If Me.InsertUpdateRecord(Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Update, Solroza.Banking.CBS.Enums.EnumClass.TransactionPassRejectEnum.Pass) Then
                            PassRejectFDRateChange = True
                            ' The change-history entry is written only after the update succeeds,
                            ' and it is keyed by the branch, the table name, Acno, the supervisor
                            ' and the auto number.
                            Me.UpdateChangeHistory(Me.BranchCode, "TRNFIXEDDEPOSIT", Me.Acno, pnSpr, Solroza.Banking.CBS.Enums.EnumClass.TransactionPassRejectEnum.Pass, CShort(Me.AuthorisationNode), pnAuto)
                        End If
                        ' This call sits outside the InsertUpdateRecord check, so it runs whenever
                        ' the deposit-master update succeeded. CShort and CSng narrow the operator
                        ' and the rate, and an operator value beyond the Short range throws.
                        Me.DepositMaster.GiveRatePatternChangeEffect(Me.TrnDate, CShort(Me.Operator_Renamed), 1, Me.TrnDate, Me.TrnAmount, CSng(Me.InterestRate), CStr(Me.RatePattern))
                    Else
                        ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0142") & "|"
                        PassRejectFDRateChange = False
                    End If
                ElseIf pntPassReject = Solroza.Banking.CBS.Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                    ' A rejection is marked by ConvAuthorised = 9, and the history entry written
                    ' below records Reject.
                    Me.ConvAuthorised = 9
                    If Me.InsertUpdateRecord(Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Update, Solroza.Banking.CBS.Enums.EnumClass.TransactionPassRejectEnum.Pass) Then
                        PassRejectFDRateChange = True
                        Me.UpdateChangeHistory(Me.BranchCode, "TRNFIXEDDEPOSIT", Me.Acno, pnSpr, Solroza.Banking.CBS.Enums.EnumClass.TransactionPassRejectEnum.Reject, CShort(Me.AuthorisationNode), pnAuto)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "PassRejectFDRateChange", g_modName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Delegates straight to the data layer's query for unauthorised rate changes and returns its
    ''' table as is; any error is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetUnAuthorisedFDRateChange(ByVal pBranchCode As Integer, Optional ByRef pSpr As Short = 0) As System.Data.DataTable

        Dim lobjDTrnFixedDeposit As dTrnFixedDeposit

        Try
            lobjDTrnFixedDeposit = New dTrnFixedDeposit
            GetUnAuthorisedFDRateChange = lobjDTrnFixedDeposit.GetUnAuthorisedFDRateChange(pBranchCode, pSpr)

            Exit Function
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetUnAuthorisedFDRateChange", g_modName)
        Finally
            lobjDTrnFixedDeposit = Nothing
        End Try

    End Function

#End Region
End Class
