' Posts day-end NPA provision and Int7 vouchers as paired ledger entries through
' bDailyTransactions, using account-type settings to pick the accounts on each side.
' GetNPAInterestCrAc works out the per-party interest provision account and can open it on the
' fly; both GenerateProvVouchers and Generate_Prov_VouchersIII call it before posting. Each pair
' reuses one bDailyTransactions object: the first insert posts one leg, then only the account,
' side and type are changed before the second insert. Generate_Prov_VouchersIII drives the batch
' from rows returned by dNpaCal and marks each row through UpdateStatusWhileProvVchGen once both
' of its legs are inserted.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Configuration

Partial Public Class bNpaCal
    Inherits BusinessCommon

    ''' <summary>
    ''' Posts up to two voucher pairs for one party account: an interest pair for pIntProvAmt and a
    ''' principal pair for pPrinProvAmt. The accounts come from the party's account type, and
    ''' pIsRevVch flips the sides of each leg. A pair is skipped when either of its accounts or its
    ''' amount is not positive.
    ''' </summary>
    Private Function GenerateProvVouchers(ByVal pIsRevVch As Boolean, ByVal pIntProvAmt As Double, ByVal pPrinProvAmt As Double, ByVal pAcno As Double, ByVal pBranchCode As Long, ByVal pWorkingDate As Date, ByVal pNPACode As Integer, ByVal pOpr As Long, ByVal pNode As Long, ByRef poutMsg As String, ByRef pOutErrStr As String, ByVal pCurrencyCode As String) As Boolean
        Dim mAcType As Integer
        Dim NpaCode As Integer
        Dim oAcType As bAccountType
        Dim NpaIntCrAc As Double
        Dim NpaIntProvDrAc As Double
        Dim NpaPrincipalCrAc As Double
        Dim NpaPrincipalDrAc As Double
        Dim oDailyTrn As bDailyTransactions
        Try
            mAcType = gAccountType(pAcno)

            oAcType = New bAccountType
            ' If the account type record is not found, all four ledger accounts stay 0, so both
            ' guards below fail and nothing is posted.
            If oAcType.GetRecord(mAcType, pCurrencyCode) = True Then
                NpaCode = oAcType.NPAAcType
                ' NpaCode is passed as the NPA type, so the derived account is built from it
                ' directly. An empty string is passed for the ByRef error message, so any message
                ' set there is dropped.
                NpaIntCrAc = GetNPAInterestCrAc(gBranchCode(pAcno), NpaCode, pAcno, 0, "", pOpr, pNode, pWorkingDate, True, "", pCurrencyCode)
                NpaIntProvDrAc = oAcType.NpaInterestProvisionDr
                NpaPrincipalCrAc = oAcType.NpaPrincipalProvisionCr
                NpaPrincipalDrAc = oAcType.NpaPrincipalProvisionDr
            End If


            If NpaIntCrAc > 0 And NpaIntProvDrAc > 0 And pIntProvAmt > 0 Then
                oDailyTrn = New bDailyTransactions
                With oDailyTrn
                    .AcNo = NpaIntCrAc
                    .BranchCode = gBranchCode(pAcno)
                    .TrnDate = pWorkingDate
                    ' The first leg uses code 3 and the second uses code 6. On reversal the codes
                    ' swap, so a reversal mirrors the original pair.
                    .CrDr = 3
                    If pIsRevVch = True Then
                        .CrDr = 6
                    End If
                    .TrnType = TransactionTypeEnum.TransferCr
                    .Amount = pIntProvAmt
                    .AcType = gAccountType(NpaIntCrAc)
                    .VoucherType = VoucherTypesEnum.TransferVoucher
                    .VoucherTakenFrom = ModuleTypesEnum.DayEndProcess
                    If pIsRevVch = True Then
                        .Particulars = "NPA Interest Provision Reversal Against A/c# " & pAcno
                    Else
                        .Particulars = "NPA Interest Provision Against A/c# " & pAcno
                    End If
                    .OperatorID = pOpr
                    .EntryNode = pNode
                    .Supervisor = pOpr
                    .AuthorisationNode = pNode
                    .TrnProcessType = TransProcessEnum.DayEndProcess
                    ' The currency amount is set equal to the posting amount, and it carries over
                    ' to the second leg.
                    .CurrencyAmount = .Amount
                    .SystemGenerated = YesNoEnum.Yes

                    ' The second leg is written only if the first insert succeeds. It reuses every
                    ' other field already set on the object, including amount, particulars, date
                    ' and operator.
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                        .AcNo = NpaIntProvDrAc
                        .CrDr = 6
                        If pIsRevVch = True Then
                            .CrDr = 3
                        End If
                        .AcType = gAccountType(.AcNo)
                        .TrnProcessType = TransProcessEnum.DayEndProcess
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then

                        End If
                    End If
                End With
                oDailyTrn = Nothing
            End If

            ' The principal pair uses the provision accounts stored on the account type, with no
            ' derived account. It follows the same two-leg pattern as the interest pair.
            If NpaPrincipalCrAc > 0 And NpaPrincipalDrAc > 0 And pPrinProvAmt > 0 Then
                oDailyTrn = New bDailyTransactions
                With oDailyTrn
                    .AcNo = NpaPrincipalCrAc
                    .BranchCode = gBranchCode(pAcno)
                    .TrnDate = pWorkingDate
                    .CrDr = 3
                    If pIsRevVch = True Then
                        .CrDr = 6
                    End If
                    .TrnType = TransactionTypeEnum.TransferCr
                    .Amount = pPrinProvAmt
                    .AcType = gAccountType(NpaPrincipalCrAc)
                    If pIsRevVch = True Then
                        .Particulars = "NPA Principal Provision Reversal Against A/c# " & pAcno
                    Else
                        .Particulars = "NPA Principal Provision Against A/c# " & pAcno
                    End If
                    .VoucherType = VoucherTypesEnum.TransferVoucher
                    .VoucherTakenFrom = ModuleTypesEnum.DayEndProcess
                    .OperatorID = pOpr
                    .EntryNode = pNode
                    .Supervisor = pOpr
                    .AuthorisationNode = pNode
                    .TrnProcessType = TransProcessEnum.DayEndProcess
                    .CurrencyAmount = .Amount
                    .SystemGenerated = YesNoEnum.Yes
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                        .AcNo = NpaPrincipalDrAc
                        .CrDr = 6
                        If pIsRevVch = True Then
                            .CrDr = 3
                        End If
                        .AcType = gAccountType(.AcNo)
                        .TrnProcessType = TransProcessEnum.DayEndProcess
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then

                        End If
                    End If
                End With
                oDailyTrn = Nothing
            End If
            ' Returns True whenever no exception is raised, even if a pair was skipped or a
            ' second-leg insert returned False.
            GenerateProvVouchers = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateProvVouchers", g_modName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the interest provision account for a party account, or 0 when none can be resolved.
    ''' When pNPAAcType is 0, the NPA type is read from the party's own account type. The result is
    ''' a derived account number under that NPA type, which is created if it does not exist and
    ''' pCreateNewAcIfNotFound is True.
    ''' </summary>
    Private Function GetNPAInterestCrAc(ByVal pBranchCode As Long, ByVal pNPAAcType As Integer, ByVal pAcno As Double, ByVal pCustNo As Long, ByVal pName As String, ByVal pOpr As Long, ByVal pEntryNode As Long, ByVal pWorkingDate As Object, ByVal pCreateNewAcIfNotFound As Boolean, ByRef poutErrMsg As String, ByVal pCurrencyCode As String) As Double
        Dim oAc As bAccounts
        Dim oAcType As bAccountType
        Dim mBaseType As Integer
        Dim mAc As Double
        Dim mOrgAcType As Integer
        Dim mAcType As Integer
        Try
            mOrgAcType = gAccountType(pAcno)
            mAcType = pNPAAcType
            ' Fallback used by the batch, which passes 0. It looks up the party's own type to get
            ' both its NPA type and its fixed NpaInterestProvisionCr account.
            If mAcType = 0 Then
                oAcType = New bAccountType
                If oAcType.GetRecord(mOrgAcType, pCurrencyCode) = True Then
                    mAcType = oAcType.NPAAcType
                    mAc = oAcType.NpaInterestProvisionCr
                End If
                ' When the party's type has no NPA type, the fixed NpaInterestProvisionCr account
                ' is returned as is. That value is 0 if the type lookup failed.
                If mAcType = 0 Then
                    GetNPAInterestCrAc = mAc
                    GoTo ExitProc
                End If
            End If

            oAcType = New bAccountType
            ' The NPA account type must exist, because its base type is needed to open the derived
            ' account.
            If oAcType.GetRecord(mAcType, pCurrencyCode) = False Then
                poutErrMsg = GetBusinessMessage(BusinessResource.CommonResource, "Msg1079")
                GetNPAInterestCrAc = 0
                GoTo ExitProc
            End If
            mBaseType = oAcType.BaseType
            ' Customer number and name are taken from the party account only when the caller did
            ' not supply a customer number. They are used only if a new account has to be opened.
            If pCustNo = 0 Then
                oAc = New bAccounts
                If oAc.GetOnlyAccountsRecord(pAcno) = True Then
                    pCustNo = oAc.CustomerNumber
                    pName = Trim(oAc.Name)
                End If
            End If
            ' Keeps the first 4 digits of the party account, inserts the NPA type as 3 digits,
            ' then appends the last 6 digits. For example, party 1001012000123 with NPA type 45
            ' gives "1001" & "045" & "000123" = 1001045000123.
            mAc = Val(Mid(pAcno, 1, 4) & Format(mAcType, "000") & Right(pAcno, 6))
            oAc = New bAccounts
            ' An existing account with the derived number is returned without change, so repeated
            ' calls for the same party resolve to one account.
            If oAc.GetOnlyAccountsRecord(mAc) = True Then
                GetNPAInterestCrAc = mAc
                GoTo ExitProc
            End If
            If pCreateNewAcIfNotFound = True Then
                oAc = New bAccounts
                ' The record is initialised before its fields are set, and MarkNotAvailableScreens
                ' is called with the NPA type before any other field.
                oAc.NewAccountInitialise()
                With oAc
                    .MarkNotAvailableScreens(mAcType)
                    .AcNo = CDbl(mAc)
                    .BranchCode = CInt(pBranchCode)
                    .CustomerNumber = CInt(pCustNo)
                    .Name = Trim(pName)
                    .OpeningDate = pWorkingDate
                    .OpeningBalance = 0
                    .AcType = CShort(mAcType)
                    .BaseType = CShort(mBaseType)
                    .OperationMode = EnumOperationMode.Singly
                    .OperatorID = CInt(pOpr)
                    .Supervisor = pOpr
                    .Status = AccountStatusEnum.Operative
                    ' Every account-opening stage is marked completed and
                    ' IsNewAcOpenedAuthorisedDirectly is set. The new account can therefore take
                    ' postings in the same run.
                    .Authorised = False
                    .GeneralDetProccess = EnumGeneralDetProccess.Completed
                    .JointProcess = EnumJointProcess.Completed
                    .SignatoriesProcess = EnumSignatoriesProcess.Completed
                    .NomineesProcess = EnumNomineesProcess.Completed
                    .RemarksProcess = EnumRemarksProcess.Completed
                    .PowerofAttProcess = EnumPowerofAttProcess.Completed
                    .LimitSecProcess = EnumLimitSecProcess.Completed
                    .ChargesProcess = EnumChargesProcess.Completed
                    .DrIntProcess = EnumDrIntProcess.Completed
                    .CrIntProcess = EnumCrIntProcess.Completed
                    .PenalIntProcess = EnumPenalIntProcess.Completed
                    .PenalIntCalcProcess = EnumPenalIntCalcProcess.Completed
                    .AgClgIntProcess = EnumAgClgIntProcess.Completed
                    .ProcessOver = EnumProcessOver.Completed
                    .IsNewAcOpenedAuthorisedDirectly = True
                    .CurrencyCode = pCurrencyCode
                    ' If the insert returns False, no value is assigned and the function returns
                    ' 0. Callers' guards then skip the interest pair.
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                        GetNPAInterestCrAc = mAc
                        GoTo ExitProc
                    End If
                End With
            Else
                GoTo ExitProc
            End If

ExitProc:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNPAInterestCrAc", g_modName)
        Finally
            oAcType = Nothing
            oAc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posts an Int7 effect for a party account, but only when the bank parameter
    ''' GetNPAIntVchGenReq is 0. It debits the party for pIntInd7Amt, then posts that amount to the
    ''' type's payable and receivable accounts when they are set.
    ''' </summary>
    Private Function GenerateIntInd7Vouchers(ByVal pAcno As Double, ByVal pBaseType As Integer, ByVal pIntInd7Amt As Double, ByVal pBranchCode As Long, ByVal pWorkingDate As Date, ByVal pOpr As Long, ByVal pEntryNode As Long, ByRef pOutErrStr As String, ByVal pCurrencyCode As String) As Boolean
        Dim oAcType As Solroza.Banking.CBS.CBSData.dAccountType
        Dim odailytrn As bDailyTransactions
        Dim odBankParameters As Solroza.Banking.CBS.CBSData.dBankParameters
        Dim reader As System.Data.DataTable
        Try
            Dim oAccount As Double
            Dim overdraftId As Double
            oAcType = New Solroza.Banking.CBS.CBSData.dAccountType
            odBankParameters = New Solroza.Banking.CBS.CBSData.dBankParameters
            If odBankParameters.GetNPAIntVchGenReq = 0 Then

                reader = oAcType.GetRecord(gAccountType(pAcno), pCurrencyCode)
                ' With no account type row, it returns False and appends a message terminated by
                ' "|" to pOutErrStr.
                If reader.Rows.Count = 0 Then
                    pOutErrStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1080") + "|"
                    Return False
                End If


                If pBaseType = 0 Then pBaseType = gBaseType(pAcno)

                ' Both ledger accounts are optional. A null column becomes 0, which suppresses
                ' that leg below.
                overdraftId = IIf(IsDBNull(reader.Rows(0)("InterestReceivedAccount")), 0, reader.Rows(0)("InterestReceivedAccount"))

                oAccount = IIf(IsDBNull(reader.Rows(0)("InterestPayableAccount")), 0, reader.Rows(0)("InterestPayableAccount"))

                ' The party leg is marked authorised directly and uses a currency rate of 1 with a
                ' currency amount equal to the amount.
                odailytrn = New bDailyTransactions
                With odailytrn
                    .AcNo = pAcno
                    .BranchCode = CInt(gBranchCode(pAcno))
                    .TrnDate = pWorkingDate
                    .AcType = gAccountType(pAcno)
                    .TrnType = TransactionTypeEnum.Int7Effect
                    .Amount = pIntInd7Amt
                    .Particulars = "Int7 Interest Party Effect"
                    .CrDr = TransactionNatureEnum.Debit
                    .VoucherType = VoucherTypesEnum.Int7Effect
                    .VoucherTakenFrom = ModuleTypesEnum.DayEndProcess
                    .OperatorID = pOpr
                    .Supervisor = pOpr
                    .EntryNode = pEntryNode
                    .AuthorisationNode = pEntryNode
                    .Authorised = YesNoEnum.Yes
                    .TrnProcessType = TransProcessEnum.DayEndProcess
                    .CurrencyAmount = .Amount
                    .CurrencyRate = 1

                    ' Follow-on legs run only after the party leg is inserted. If that insert
                    ' fails, nothing more is posted and the function returns False.
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) Then

                        If overdraftId > 0 Or oAccount > 0 Then
                            If oAccount > 0 Then

                                .AcNo = oAccount
                                .AcType = gAccountType(oAccount)
                                .CrDr = TransactionNatureEnum.Debit
                                ' The payable leg uses transaction type 26 and a transfer voucher,
                                ' while the receivable leg keeps the Int7 type. Both reuse the
                                ' party leg's operator, date and branch fields.
                                .TrnType = 26
                                .VoucherType = VoucherTypesEnum.TransferVoucher
                                .VoucherTakenFrom = ModuleTypesEnum.DayEndProcess
                                .Particulars = "Application for Ind7 Int Payable A/c Against Party A/c# " & pAcno
                                .Amount = pIntInd7Amt
                                .TrnProcessType = TransProcessEnum.DayEndProcess
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                            If overdraftId > 0 Then
                                .AcNo = overdraftId
                                .AcType = gAccountType(overdraftId)
                                .CrDr = TransactionNatureEnum.Credit
                                .TrnType = TransactionTypeEnum.Int7Effect
                                .Amount = pIntInd7Amt
                                .TrnProcessType = TransProcessEnum.DayEndProcess
                                .Particulars = "Application for Ind7 Int Receivable A/c Against Party A/c# " & pAcno
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                        End If
                        ' True is returned once the party leg is in, regardless of whether either
                        ' follow-on insert succeeded.
                        Return True
                    End If
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateIntInd7Vouchers", g_modName)
        Finally
            oAcType = Nothing
            reader = Nothing
            odBankParameters = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Batch entry point for day-end provision vouchers. Each row from GetDetailsToGenProvVouchers
    ''' yields at most one voucher pair, chosen by NpaNature: 1 posts interest accounts and 2 posts
    ''' principal accounts. The row is marked done only after both legs are inserted.
    ''' </summary>
    Public Function Generate_Prov_VouchersIII(ByVal pWorkingDate As Date, ByVal pOpr As Long, ByVal pNode As Long, ByVal pIndicator As Integer) As Boolean
        Dim oAcType As bAccountType
        Dim odailytrn As bDailyTransactions
        Dim oNpaCal As Solroza.Banking.CBS.CBSData.dNpaCal
        Dim reader As System.Data.DataTable
        Dim mAcNo As Double
        Dim mIntProvAmt As Double
        Dim NpaIntCrAc As Double
        Dim NpaIntProvDrAc As Double
        Dim NpaPrincipalCrAc As Double
        Dim NpaPrincipalDrAc As Double
        Dim mPrinReversal As Double
        Dim mOutmsg As String
        Dim mCustName As String
        Dim mCurrencyCd As String
        Dim mCustno As Long
        Dim IsReversed As Integer
        Dim NpaNature As Integer
        Dim Autoinc As Long
        Try
            Dim i As Integer
            oNpaCal = New Solroza.Banking.CBS.CBSData.dNpaCal
            ' An empty result is treated as success, and the claim-voucher step below is skipped.
            reader = oNpaCal.GetDetailsToGenProvVouchers(pWorkingDate, 1)
            If reader.Rows.Count = 0 Then
                Generate_Prov_VouchersIII = True
                GoTo ExitProc
            End If
            For i = 0 To reader.Rows.Count - 1
                ' The message is reset per row so a message from one account does not carry into
                ' the next call.
                mOutmsg = ""
                Autoinc = IIf(IsDBNull(reader.Rows(i)("Auto")), 0, reader.Rows(i)("Auto"))
                IsReversed = IIf(IsDBNull(reader.Rows(i)("IsReversed")), 0, reader.Rows(i)("IsReversed"))
                NpaNature = IIf(IsDBNull(reader.Rows(i)("NpaNature")), 0, reader.Rows(i)("NpaNature"))

                mAcNo = CDbl(reader.Rows(i)("Acno"))

                mCurrencyCd = gAcCurrency(mAcNo)
                mCustno = IIf(IsDBNull(reader.Rows(i)("CustNo")), 0, reader.Rows(i)("CustNo"))
                mCustName = IIf(IsDBNull(reader.Rows(i)("AcName")), "", reader.Rows(i)("AcName"))
                ' Passes 0 as the NPA type so GetNPAInterestCrAc falls back to the party's own
                ' account type. The derived account is opened when missing, using the row's
                ' customer number and name.
                NpaIntCrAc = GetNPAInterestCrAc(gBranchCode(mAcNo), 0, mAcNo, mCustno, mCustName, pOpr, pNode, pWorkingDate, True, mOutmsg, mCurrencyCd)


                NpaIntProvDrAc = IIf(IsDBNull(reader.Rows(i)("NpaInterestProvisionDr")), 0, reader.Rows(i)("NpaInterestProvisionDr"))

                NpaPrincipalCrAc = IIf(IsDBNull(reader.Rows(i)("NpaPrincipalProvisionCr")), 0, reader.Rows(i)("NpaPrincipalProvisionCr"))

                NpaPrincipalDrAc = IIf(IsDBNull(reader.Rows(i)("NpaPrincipalProvisionDr")), 0, reader.Rows(i)("NpaPrincipalProvisionDr"))

                ' For a reversed row the posted amount is the provision less the reversal amount.
                ' For example, Provision 500 and ReversAmount 200 post 300. If the reversal equals
                ' or exceeds the provision, the amount is not positive and no pair is posted.
                mIntProvAmt = IIf(IsDBNull(reader.Rows(i)("Provision")), 0, reader.Rows(i)("Provision"))
                mPrinReversal = IIf(IsDBNull(reader.Rows(i)("ReversAmount")), 0, reader.Rows(i)("ReversAmount"))
                If IsReversed = 1 Then
                    mIntProvAmt = mIntProvAmt - mPrinReversal
                End If

                ' The interest pair needs NpaNature 1, a resolved derived account, a provision
                ' debit account and a positive amount. Reversal swaps credit and debit on both
                ' legs.
                If NpaNature = 1 And NpaIntCrAc > 0 And NpaIntProvDrAc > 0 And mIntProvAmt > 0 Then

                    odailytrn = New bDailyTransactions
                    With odailytrn
                        .AcNo = NpaIntCrAc
                        .BranchCode = gBranchCode(mAcNo)
                        .TrnDate = pWorkingDate
                        .CrDr = TransactionNatureEnum.Credit
                        If IsReversed = 1 Then .CrDr = TransactionNatureEnum.Debit
                        .TrnType = TransactionTypeEnum.TransferCr
                        .Amount = mIntProvAmt
                        .AcType = gAccountType(NpaIntCrAc)
                        .VoucherType = VoucherTypesEnum.TransferVoucher
                        .VoucherTakenFrom = ModuleTypesEnum.DayEndProcess
                        If IsReversed Then
                            .Particulars = "NPA Interest Provision Reversal Against A/c# " & mAcNo
                        Else
                            .Particulars = "NPA Interest Provision Against A/c# " & mAcNo
                        End If
                        .OperatorID = pOpr
                        .EntryNode = pNode
                        .Supervisor = pOpr
                        .AuthorisationNode = pNode
                        .TrnProcessType = TransProcessEnum.DayEndProcess
                        .CurrencyAmount = .Amount
                        .SystemGenerated = YesNoEnum.Yes

                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            .AcNo = NpaIntProvDrAc
                            .CrDr = TransactionNatureEnum.Debit
                            If IsReversed = 1 Then .CrDr = TransactionNatureEnum.Credit
                            .AcType = gAccountType(.AcNo)
                            .TrnProcessType = TransProcessEnum.DayEndProcess
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                ' The status update depends on both inserts returning True. If the
                                ' second leg fails, the row is left unmarked even though the first
                                ' leg was written.
                                oNpaCal.UpdateStatusWhileProvVchGen(Autoinc, pWorkingDate, IsReversed, NpaNature)
                            End If
                        End If
                    End With
                    odailytrn = Nothing
                End If

                ' The principal pair posts the same Provision-derived amount as the interest pair,
                ' using the principal accounts read from the row.
                If NpaNature = 2 And NpaPrincipalCrAc > 0 And NpaPrincipalDrAc > 0 And mIntProvAmt > 0 Then
                    odailytrn = New bDailyTransactions
                    With odailytrn
                        .AcNo = NpaPrincipalCrAc
                        .BranchCode = gBranchCode(mAcNo)
                        .TrnDate = pWorkingDate
                        .CrDr = TransactionNatureEnum.Credit
                        If IsReversed = 1 Then .CrDr = TransactionNatureEnum.Debit
                        .TrnType = TransactionTypeEnum.TransferCr
                        .Amount = mIntProvAmt
                        .AcType = gAccountType(NpaPrincipalCrAc)
                        If IsReversed = 1 Then
                            .Particulars = "NPA Principal Provision Reversal Against A/c# " & mAcNo
                        Else
                            .Particulars = "NPA Principal Provision Against A/c# " & mAcNo
                        End If
                        .VoucherType = VoucherTypesEnum.TransferVoucher
                        .VoucherTakenFrom = ModuleTypesEnum.DayEndProcess
                        .OperatorID = pOpr
                        .EntryNode = pNode
                        .Supervisor = pOpr
                        .AuthorisationNode = pNode
                        .TrnProcessType = TransProcessEnum.DayEndProcess
                        .CurrencyAmount = .Amount
                        .SystemGenerated = YesNoEnum.Yes
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                            .AcNo = NpaPrincipalDrAc
                            .CrDr = TransactionNatureEnum.Debit
                            If IsReversed = 1 Then .CrDr = TransactionNatureEnum.Credit
                            .AcType = gAccountType(.AcNo)
                            .TrnProcessType = TransProcessEnum.DayEndProcess
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                oNpaCal.UpdateStatusWhileProvVchGen(Autoinc, pWorkingDate, IsReversed, NpaNature)
                            End If
                        End If
                    End With
                    odailytrn = Nothing
                End If
            Next
            ' Appending "" turns a missing setting into an empty string, and UCase makes the match
            ' case-insensitive. Claim vouchers are generated only for that one configured bank
            ' short name.
            If UCase(ConfigurationManager.AppSettings("BankShortName") & "") = "TSCB" Then
                GenerateClaimVouchers(pWorkingDate, pOpr, pNode, pIndicator)
            End If

            ' The function reaches here only after every row has been processed, so an exception
            ' in any row aborts the batch through the Catch.
            Generate_Prov_VouchersIII = True
ExitProc:

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Generate_Prov_VouchersIII", g_modName)
        Finally
            reader = Nothing
            oNpaCal = Nothing
            oAcType = Nothing
        End Try
    End Function


End Class
