' Reverses a transfer of TrnAmount between two deposit accounts: it posts a debit on
' Acno/DepositNumber and a matching credit on ConvToAcNo/ToDepositNo, then adjusts the deposit
' master records to match. The methods share the class fields Acno, DepositNumber, ConvToAcNo,
' ToDepositNo, TrnAmount and EffDate, which must be set before any call. Several methods also
' reuse the shared DepositMaster object, reloading it with GetRecord for each account in turn.
' PostVouchersForReversal writes the daily-transaction rows and a special-transaction row, and the
' Update* methods apply the same amount to balances, instalment counts, paid dates or interest
' paid. Errors are wrapped by LANVOVEXError with the method name and rethrown.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Microsoft.VisualBasic.CompilerServices

Partial Public Class bTrnFixedDeposit
    Inherits BusinessCommon


    '***************************************************************************************************
    '***   Procedures used for posting voucher through Convertion transaction  *******
    '***************************************************************************************************


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' Purpose    : Post voucher for both A/cs in concerned vouchers.
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function PostVouchersForReversal() As Boolean


        Dim mDailyTransObj As bDailyTransactions
        Dim mAccountsObj As bAccounts
        Dim lScrollID As Integer
        Dim mBankParameterObj As bBankParameters

        Try
            mDailyTransObj = New bDailyTransactions
            mAccountsObj = New bAccounts
            mBankParameterObj = New bBankParameters

            'Chq/Cash Debit entry post to debit deposit No.
            Dim lBaseGroup As Byte

            ' Bank parameters supply the ALLOWSBForRDPost switch, and the source account's
            ' SchemeNature ("D" or not) chooses between deposit-transfer and cheque reversal
            ' voucher types for both legs.
            mBankParameterObj.GetRecord()
            mAccountsObj.GetRecord(Acno, DepositNumber)

            With mDailyTransObj
                .AcNo = Acno
                .DepositNumber = DepositNumber
                .CrDr = TransactionNatureEnum.Debit
                ' The narration names the other side of the transfer, plus the first four
                ' characters of Acno as the branch; for example, an Acno printing as 12340000056
                ' gives "(Tsrf to 1234 Br)".
                .Particulars = CStr(ConvToAcNo) & " / " & ToDepositNo & "(Tsrf to " & Left(CStr(Acno), 4) & " Br)"
                .Amount = TrnAmount
                ' The transaction date is the branch's working date, while the value date is
                ' EffDate, so the entry can carry an earlier value date.
                .TrnDate = FetchWorkingDate(BranchCode)
                .ValueDate = EffDate
                .TrnType = TransactionTypeEnum.Transfer
                .VoucherTakenFrom = ModuleTypesEnum.FixedDeposit
                If mAccountsObj.SchemeNature = "D" Then
                    .VoucherType = VoucherTypesEnum.ReverseDepTransferDebit
                Else
                    .VoucherType = VoucherTypesEnum.ReverseChequeDebit
                End If
                .BranchCode = BranchCode
                .OperatorID = Operator_Renamed
                .EntryTime = TimeOfDay
                .EntryNode = ConvNode
                .Supervisor = Supervisor
                .AuthorisationNode = CShort(AuthorisationNode)
                .AuthorisationTime = Now
                ' Both legs are written already authorised and flagged as system generated, with
                ' process type 5.
                .Authorised = 1
                .SystemGenerated = 1
                .DenominationFlag = 1
                .TrnProcessType = 5
                If .IsValid Then
                    ' A failed insert leaves the function returning the default False, before any
                    ' credit leg is attempted.
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) = False Then Exit Function
                    ' The scroll number assigned to the debit is kept so that the credit leg is
                    ' posted under the same scroll.
                    lScrollID = .ScrollID
                End If

                lBaseGroup = gBaseType(ConvToAcNo)

                ' With the switch on, a target whose base group is 2 or 3, or which gPigmy reports
                ' as pigmy, is credited as a savings-module cash credit voucher. The GoTo skips
                ' the deposit-module settings and joins the common fields at AAA.
                If mBankParameterObj.ALLOWSBForRDPost = 1 Then
                    If lBaseGroup = 2 Or lBaseGroup = 3 Or gPigmy(ConvToAcNo) = 1 Then
                        .AcNo = ConvToAcNo
                        .DepositNumber = ToDepositNo
                        .CrDr = TransactionNatureEnum.Credit
                        .TrnType = TransactionTypeEnum.Transfer
                        .Particulars = "" & CStr(Acno) & " / " & DepositNumber & "(Tsrf from " & Left(CStr(Acno), 4) & " Br)"

                        .Amount = TrnAmount
                        .TrnDate = FetchWorkingDate(BranchCode)
                        .ValueDate = EffDate
                        .VoucherTakenFrom = ModuleTypesEnum.Savings
                        .VoucherType = VoucherTypesEnum.Cash_Credit_Voucher

                        GoTo AAA
                    End If
                End If
                ' The same transaction object is reused from the debit, so every leg-specific
                ' field is reassigned here. Supervisor is not reassigned, so the credit keeps the
                ' value set for the debit.
                .AcNo = ConvToAcNo
                .DepositNumber = ToDepositNo
                .CrDr = TransactionNatureEnum.Credit
                .TrnType = TransactionTypeEnum.Transfer
                .Particulars = "" & CStr(Acno) & " / " & DepositNumber & "(Tsrf from " & Left(CStr(Acno), 4) & " Br)"

                .Amount = TrnAmount
                .TrnDate = FetchWorkingDate(BranchCode)
                .ValueDate = EffDate
                .VoucherTakenFrom = ModuleTypesEnum.FixedDeposit
                If mAccountsObj.SchemeNature = "D" Then
                    .VoucherType = VoucherTypesEnum.ReverseDepTransferCredit
                Else
                    .VoucherType = VoucherTypesEnum.ReverseChequeCredit
                End If

AAA:                .BranchCode = BranchCode
                .OperatorID = Operator_Renamed
                .EntryTime = TimeOfDay
                ' The credit leg records ExtensionNode as its entry node, whereas the debit leg
                ' used ConvNode.
                .EntryNode = ExtensionNode
                .AuthorisationNode = CShort(AuthorisationNode)
                .AuthorisationTime = Now
                .Authorised = 1
                .SystemGenerated = 1
                .DenominationFlag = 1
                .ScrollID = lScrollID
                .TrnProcessType = 5
                If .IsValid Then
                    ' When this insert fails the function returns False, and by then the debit leg
                    ' has already been inserted.
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) = False Then Exit Function
                End If

                If .MySplTrnObj Is Nothing Then
                    .MySplTrnObj = New bTrnSpl
                End If

                With .MySplTrnObj
                    .BranchCode = mDailyTransObj.BranchCode
                    ' ScrollID, TrnDate and TrnAuto are read after the credit insert, so the
                    ' special-transaction row points at the credit row.
                    .ScrollID = mDailyTransObj.ScrollID
                    .TrnDate = mDailyTransObj.TrnDate
                    .TrnNo = mDailyTransObj.TrnAuto
                    If mAccountsObj.SchemeNature = "D" Then
                        ' Eight fields are joined with Chr(28): the debit voucher type, source
                        ' account, source deposit, EffDate, target account, target deposit,
                        ' TrnDate and DailyAuto.
                        .Particulars = CStr(VoucherTypesEnum.ReverseDepTransferDebit) & Chr(28) _
                        & CStr(Acno) & Chr(28) & CStr(DepositNumber) _
                        & Chr(28) & CStr(EffDate) & Chr(28) _
                        & CStr(ConvToAcNo) & Chr(28) & CStr(ToDepositNo) _
                        & Chr(28) & CStr(TrnDate) & Chr(28) _
                        & CStr(DailyAuto)
                    Else
                        .Particulars = CStr(VoucherTypesEnum.ReverseChequeDebit) & Chr(28) _
                        & CStr(Acno) & Chr(28) & CStr(DepositNumber) _
                        & Chr(28) & CStr(EffDate) & Chr(28) _
                        & CStr(ConvToAcNo) & Chr(28) & CStr(ToDepositNo) _
                        & Chr(28) & CStr(TrnDate) & Chr(28) _
                        & CStr(DailyAuto)
                    End If
                    ' The result of this insert is not checked, and the function returns True once
                    ' it is reached.
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
            End With

            PostVouchersForReversal = True

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostVouchersForReversal", g_modName)
        Finally
            'UPGRADE_NOTE: Object mDailyTransObj may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            mDailyTransObj = Nothing
            'UPGRADE_NOTE: Object mAccountsObj may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            mAccountsObj = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Moves TrnAmount between the two deposit masters. The target is credited first and the source
    ''' debited second, using one object reloaded by GetRecord; an account that is not found is
    ''' silently skipped.
    ''' </summary>
    Private Function UpdateDepositMasterDetails() As Boolean

        Dim mDepositMasterObj As bDepositMaster
        Dim mDailyTransObj As CBSData.dDailytransactions

        Try
            mDepositMasterObj = New bDepositMaster
            mDailyTransObj = New dDailytransactions

            With mDepositMasterObj


                'Updating dep master for those deposits which are converted ie credit part
                If .GetRecord(ConvToAcNo, ToDepositNo) Then

                    .DepositAmount = .DepositAmount + TrnAmount

                    ' The paid date only moves forward: it becomes EffDate unless the stored date
                    ' is already later.
                    If CDate(.InstallmentPaidDate) > EffDate Then
                    Else
                        .InstallmentPaidDate = EffDate
                    End If

                    ' Only whole instalments are counted. For example, TrnAmount 2500 with
                    ' InstallmentAmount 1000 adds Int(2.5) = 2, and a zero instalment amount
                    ' leaves the count unchanged.
                    If .InstallmentAmount <> 0 Then .PaidInstallment = CShort(.PaidInstallment + Int(TrnAmount / .InstallmentAmount))

                    .InsertUpdateRecord(DataUpdateEnum.Update)

                End If

                If .GetRecord(Acno, DepositNumber) Then

                    .DepositAmount = .DepositAmount - TrnAmount

                    If CDate(.InstallmentPaidDate) > EffDate Then
                    Else
                        .InstallmentPaidDate = EffDate
                    End If

                    ' This is the mirror of the credit side: the same whole-instalment count is
                    ' subtracted, so 2500 against 1000 removes 2.
                    If .InstallmentAmount <> 0 Then .PaidInstallment = CShort(.PaidInstallment - Int(TrnAmount / .InstallmentAmount))

                    .InsertUpdateRecord(DataUpdateEnum.Update)

                End If

            End With

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDepositMasterDetails", g_modName)
        Finally
            mDailyTransObj = Nothing
            'UPGRADE_NOTE: Object mDepositMasterObj may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            mDepositMasterObj = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Stores a new rate, rate pattern and maturity amount on the source deposit. It returns the
    ''' update's result, or False when the deposit is not found.
    ''' </summary>
    Private Function UpdateDepositMasterForRateChange() As Boolean


        Dim mDailyTransObj As CBSData.dDailytransactions
        Try
            ' DepositMaster is created lazily here. The other methods in this file use it without
            ' this check, so it must already be assigned when they are called.
            If DepositMaster Is Nothing Then DepositMaster = New bDepositMaster

            With DepositMaster
                If .GetRecord(Acno, DepositNumber) Then
                    .InterestRate = InterestRate
                    .InterestPattern = RatePattern
                    ' The maturity amount is taken from TrnAmount, so the caller must load
                    ' TrnAmount with the recalculated maturity value, not a transfer amount.
                    .MaturityAmount = TrnAmount

                    UpdateDepositMasterForRateChange = .InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End With
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDepositMasterForRateChange ", g_modName)
        Finally
            'UPGRADE_NOTE: Object mDailyTransObj may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            mDailyTransObj = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Undoes a posted transfer on both deposit masters. The source loses TrnAmount and its
    ''' instalments, and the target gains them, unless the target was credited as a savings-type
    ''' account. The return value reflects the last update performed.
    ''' </summary>
    Public Function UpdateDepositDetailsOnReversal() As Boolean

        Dim mBankParameters As bBankParameters
        Dim mTempDate As Object
        Try
            mBankParameters = New bBankParameters

            With DepositMaster

                If .GetRecord(Acno, DepositNumber) Then
                    .DepositAmount = .DepositAmount - TrnAmount
                    If .InstallmentAmount <> 0 Then .PaidInstallment = CShort(.PaidInstallment - Int(TrnAmount / .InstallmentAmount))

                    Try
                        ' The paid date rolls back to the last instalment before EffDate. A
                        ' failed lookup is reported through LANVOVEXError but not rethrown, so the
                        ' record is still saved with its old paid date.
                        mTempDate = GetPreviousInstPaidDate(Acno, DepositNumber, EffDate)

                    Catch ex As Exception
                        Call LANVOVEXError(ex, "Installment Date not update ", g_modName)
                    End Try

                    If IsDate(mTempDate) Then .InstallmentPaidDate = mTempDate

                    If .InsertUpdateRecord(DataUpdateEnum.Update) Then
                        UpdateDepositDetailsOnReversal = True
                    Else
                        UpdateDepositDetailsOnReversal = False

                    End If
                End If
            End With

            ' The target deposit master is left untouched when ALLOWSBForRDPost is 1 and the
            ' target has base type 2 or is pigmy, because such credits were posted as savings
            ' entries. Base type 3 is not part of this test.
            mBankParameters.GetRecord()
            If mBankParameters.ALLOWSBForRDPost = 1 And (gBaseType(ConvToAcNo) = 2 Or gPigmy(ConvToAcNo) = 1) Then
            Else

                With DepositMaster

                    If .GetRecord(ConvToAcNo, ToDepositNo) Then
                        ' Amount, instalment count and paid date are added only when the source
                        ' account's scheme nature is "D"; otherwise only the date adjustment below
                        ' applies.
                        If GetSchemeNature(Acno) = "D" Then
                            .DepositAmount = .DepositAmount + TrnAmount
                            If .InstallmentAmount <> 0 Then .PaidInstallment = CShort(.PaidInstallment + Int(TrnAmount / .InstallmentAmount))
                            If IsDate(EffDate) Then .InstallmentPaidDate = EffDate

                        End If

                        ' The next instalment paid after EffDate replaces the paid date when it is
                        ' not earlier than the current one, and the due date then moves one
                        ' frequency period ahead. For example, a due date of 10 Jan with a
                        ' frequency of 30 days becomes 9 Feb.
                        mTempDate = GetNextInstPaidDate(ConvToAcNo, ToDepositNo, EffDate)
                        If IsDate(mTempDate) Then
                            If CDate(mTempDate) >= CDate(.InstallmentPaidDate) Then
                                If Not IsDateNull(.InstallmentDueDate) Then
                                    ' The later-than test holds only for a positive frequency, so
                                    ' a frequency of zero or less leaves the due date unchanged.
                                    If (DateAdd(DateInterval.Day, .InstallmentFrequency, CDate(.InstallmentDueDate)) > (.InstallmentDueDate)) Then .InstallmentDueDate = DateAdd(DateInterval.Day, .InstallmentFrequency, CDate(.InstallmentDueDate))
                                End If
                                .InstallmentPaidDate = mTempDate
                            End If
                        End If
                        If .InsertUpdateRecord(DataUpdateEnum.Update) Then

                            UpdateDepositDetailsOnReversal = True

                        Else

                            UpdateDepositDetailsOnReversal = False
                        End If
                    End If


                End With

            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDepositDetailsOnReversal ", g_modName)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Moves TrnAmount of interest paid from the source deposit to the target. The return value is
    ''' the target's update result when the target exists, otherwise the source's, and False when
    ''' neither is found.
    ''' </summary>
    Public Function UpdateDepMstForFDIntRev() As Boolean


        Try
            With DepositMaster
                If .GetRecord(Acno, DepositNumber) Then
                    .InterestPaid = .InterestPaid - TrnAmount
                    If .InsertUpdateRecord(DataUpdateEnum.Update) Then
                        UpdateDepMstForFDIntRev = True
                    Else
                        UpdateDepMstForFDIntRev = False
                    End If

                End If
            End With

            With DepositMaster
                If .GetRecord(ConvToAcNo, ToDepositNo) Then
                    .InterestPaid = .InterestPaid + TrnAmount
                    If .InsertUpdateRecord(DataUpdateEnum.Update) Then
                        UpdateDepMstForFDIntRev = True
                    Else
                        UpdateDepMstForFDIntRev = False
                    End If

                End If
            End With
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDepMstForFDIntRev ", g_modName)
        Finally
        End Try

    End Function


    ''' <summary>
    ''' Thin wrapper over the data layer. It returns Object because the lookup may yield a non-date,
    ''' which callers screen with IsDate before use.
    ''' </summary>
    Private Function GetPreviousInstPaidDate(ByVal pAcNo As Double, ByVal pDepositNo As Short, ByVal pInstBeforeDate As Object) As Object

        Dim mDailyTransObj As CBSData.dDailytransactions
        Try
            mDailyTransObj = New CBSData.dDailytransactions
            GetPreviousInstPaidDate = mDailyTransObj.GetPreviousInstPaidDate(pAcNo, pDepositNo, pInstBeforeDate)

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPreviousInstPaidDate ", g_modName)
        Finally
            mDailyTransObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counterpart of GetPreviousInstPaidDate, looking for the first instalment paid after the
    ''' given date. Callers again check the result with IsDate.
    ''' </summary>
    Private Function GetNextInstPaidDate(ByVal pAcNo As Double, ByVal pDepositNo As Short, ByVal pInstAfterDate As Object) As Object

        Dim mDailyTransObj As CBSData.dDailytransactions
        Try
            mDailyTransObj = New CBSData.dDailytransactions
            GetNextInstPaidDate = mDailyTransObj.GetNextInstPaidDate(pAcNo, pDepositNo, pInstAfterDate)

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextInstPaidDate ", g_modName)
        Finally
            mDailyTransObj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes straight through to the data layer and returns its text unchanged, with errors
    ''' wrapped under this method's name.
    ''' </summary>
    Public Function GetIntPaidDetailsForAcNoDate(ByVal pAcNo As Double, ByVal pDepositNo As Short, ByVal pTrnDate As Object) As String

        Dim dTrnFDObj As CBSData.dTrnFixedDeposit
        Try
            dTrnFDObj = New CBSData.dTrnFixedDeposit
            GetIntPaidDetailsForAcNoDate = dTrnFDObj.GetIntPaidDetailsForAcNoDate(pAcNo, pDepositNo, pTrnDate)

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntPaidDetailsForAcNoDate", g_modName)
        Finally
            dTrnFDObj = Nothing
        End Try
    End Function

    ' 1 when the account is of the daily-deposit (pigmy) scheme, base type 6 with scheme nature "D" as dAccountType.GetAcTypeForDailyDeposit selects it; else 0.
    Private Function gPigmy(ByVal pAcNo As Double) As Short
        Dim oAccount As New bAccounts
        Try
            ' AndAlso stops the account-type lookup when the account record is not found, and
            ' UCase lets a lowercase "d" match as well.
            If oAccount.GetRecord(pAcNo) AndAlso oAccount.AccountType.GetRecord(oAccount.AcType, oAccount.CurrencyCode) Then
                If oAccount.AccountType.BaseType = 6 AndAlso UCase(oAccount.AccountType.SchemeNature) = "D" Then Return 1
            End If
            Return 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gPigmy", g_modName)
        Finally
            oAccount = Nothing
        End Try
    End Function
End Class
