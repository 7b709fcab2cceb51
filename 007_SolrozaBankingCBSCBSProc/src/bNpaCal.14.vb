' Classifies a loan or advance account as non-performing by how long it has been since its NPA
' date, records that classification and its provisions, and posts paired provision ledger entries.
' The public method first loads several things: the account type's interest-indicator setup, the
' account's current NPA master record, the NPA parameter rows for the account type, and the
' account detail row. It then picks the first band whose month range covers the account's age.
' With a band chosen, it leaves a higher existing classification untouched, refreshes a record
' with the same code, or reverses the old record and its provisions, inserts new ones and marks
' the account. The private routine books balanced credit and debit pairs for principal
' provisioning and for their reversal.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
Imports Solroza.Banking.Utilities.Errors
Imports Solroza.Banking.Utilities.GenUtilities
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient
Partial Public Class bNpaCal
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns False with a message in pOutError when the base type, current NPA record, parameter
    ''' rows or account row is missing. It returns False with no message when the account type has
    ''' no interest-indicator record, and True in every other path, including when no band matches
    ''' and nothing is written.
    ''' </summary>
    Public Function NPAIdentificationForNPAWithAcTypeOnNPADate(ByVal pAcno As Double, ByVal pBaseType As Integer,
                   ByVal pWorkingDate As Date,
                   ByVal pBranchCode As Long,
                   ByVal pOpr As Long,
                   ByVal pEntryNode As Long,
                   ByVal pGenProvisionVch As Boolean,
                   ByVal pFromDayEnd As Boolean, _
                   ByRef pOutError As String, _
                   ByVal pCurrencyCode As String) As Boolean
        Try
            Dim LNPAAcType As Integer
            Dim lblnAcIdentified As Boolean
            'provision factors as per table
            Dim ldblPrinProvPer As Double
            Dim lintbLinkingAcType As Integer
            Dim llngEndDay As Long, llngStartDay As Long
            Dim llngStartInstDay As Long
            Dim llngEndInstDay As Long, llngAmtProvRate As Double
            Dim llngIntProvRate As Double, lintPrinProvReq As Integer
            Dim lintMarkAcAsNPA As Integer
            Dim llngRowCount As Integer
            Dim llngI As Integer
            Dim lintCustCode As Integer
            Dim lintStdAssets As Integer
            Dim ldblClearBalance As Double
            Dim ldblNPAInterest As Double
            Dim ldblPrinProvAmt As Double, ldblIntProvAmt As Double
            Dim lintIntIndicator As Integer
            Dim ldblIntPer As Double
            Dim ldblPrinPer As Double
            Dim lintPrinProvPer As Short
            Dim objAccountMaster As dAccountMaster
            Dim objGlobalParamNPA As diNPAParameter
            Dim objNPAProvisionMaster As diNPAProvisionMaster
            Dim objInterestMaster As dInterestMaster
            Dim lobjNPAAcman As biNPAAcMaster
            Dim dobjNpaCal As dNpaCal
            Dim lobjNPAIntInd As biNPAINTIndicator
            Dim lobjNPAProvision As biNPAProvisionMaster
            Dim lobjNpAReason As biNPAReason
            Dim dsGlobalParamNPA As DataTable
            Dim dsAccMaster As DataTable
            Dim lintDrIntIndicator As Integer
            Dim intNPACode As Integer
            Dim intNPASubCode As Integer
            Dim dtmNPADate As Date
            Dim dtmWorkingDate As Date
            Dim dtmOpeningDate As Date
            Dim dtmTODDate As Date
            Dim dtmStartNPAOn As Date
            Dim lblnToMarkNPA As Boolean
            Dim ldblPrinProvRate As Double
            Dim blnAlreadyAsNPA As Boolean
            Dim ldblTotIntPendingDueSince As Double
            Dim ldblNPAProvisionInt As Double
            Dim ldblNPAProvInterest As Double
            Dim ldblNPAProvPrin As Double
            Dim lblnReturnNPAIdentified As Boolean

            ' A base type of 0 means the caller left it out, so it is derived from the account
            ' number.
            If pBaseType = 0 Then
                pBaseType = gBaseType(pAcno)
            End If
            ' Only Advances and Loans accounts can be classified here; every other base type is
            ' rejected.
            If Not pBaseType = AcBaseType.Advances And Not pBaseType = AcBaseType.Loans Then
                pOutError = GetBusinessMessage(BusinessResource.CommonResource, "Msg1075") & "|"
                Return False
            End If
            lintIntIndicator = 0
            lintMarkAcAsNPA = 0
            intNPACode = 0
            intNPASubCode = 0

            'check Interest Indicator is identified or not
            LNPAAcType = gAccountType(pAcno)
            lobjNPAIntInd = New biNPAINTIndicator
            ' Without an interest-indicator record for the account type, the method stops here and
            ' leaves pOutError untouched.
            lblnAcIdentified = lobjNPAIntInd.GetRecord(LNPAAcType, Nothing)
            If Not lblnAcIdentified Then
                Return False
            End If

            lobjNPAAcman = New biNPAAcMaster
            ' The account must already have a current NPA master record. Its NPACode is the
            ' baseline that the newly matched band is compared against below.
            If lobjNPAAcman.GetCurrentNPAAcDetails(pAcno) Then
                With lobjNPAAcman
                    blnNPADATE = IIf(.NpaReasion9 = 0, False, True)
                    lintbLinkingAcType = .NPACode
                End With
            Else
                pOutError = GetBusinessMessage(BusinessResource.CommonResource, "Msg1078") & "|"
                Return False
            End If

            objGlobalParamNPA = New diNPAParameter
            dsGlobalParamNPA = objGlobalParamNPA.GetList(LNPAAcType)

            If dsGlobalParamNPA.Rows.Count = 0 Then
                pOutError = GetBusinessMessage(BusinessResource.CommonResource, "Msg1076") & "|"
                Return False
            End If
            dobjNpaCal = New dNpaCal

            ' The same account number is passed as both ends of the range, so only this account's
            ' row is expected back.
            dsAccMaster = dobjNpaCal.GetAccountDetail(LNPAAcType, pAcno, pAcno)

            If dsAccMaster.Rows.Count = 0 Then
                pOutError = GetBusinessMessage(BusinessResource.CommonResource, "Msg1077") & "|"
                Return False
            End If

            ' Null columns fall back to 0, except OpeningDate, which falls back to the working
            ' date. An account with no NPA date and no opening date therefore has an age of 0
            ' days.
            ldblNPAProvisionInt = IIf(IsDBNull(dsAccMaster.Rows(0)("InterestInd7")), 0, dsAccMaster.Rows(0)("InterestInd7"))
            ldblClearBalance = IIf(IsDBNull(dsAccMaster.Rows(0)("ClearBalance")), 0, dsAccMaster.Rows(0)("ClearBalance"))
            dtmOpeningDate = IIf(IsDBNull(dsAccMaster.Rows(0)("OpeningDate")), pWorkingDate, dsAccMaster.Rows(0)("OpeningDate"))
            dtmTODDate = IIf(IsDBNull(dsAccMaster.Rows(0)("TODDate")), Date.MinValue, dsAccMaster.Rows(0)("TODDate"))
            lintCustCode = IIf(IsDBNull(dsAccMaster.Rows(0)("CustNPACode")), 0, dsAccMaster.Rows(0)("CustNPACode"))
            ldblNPAInterest = IIf(IsDBNull(dsAccMaster.Rows(0)("NPAInterest")), 0, dsAccMaster.Rows(0)("NPAInterest"))
            lintDrIntIndicator = IIf(IsDBNull(dsAccMaster.Rows(0)("InterestIndDr")), 0, dsAccMaster.Rows(0)("InterestIndDr"))
            dtmWorkingDate = pWorkingDate

            objInterestMaster = New dInterestMaster
            objInterestMaster.GetStartDateSinceIntPending(pAcno, dtmStartNPAOn)
            ' The pending-interest total found here is the base for the interest provision and is
            ' also subtracted from the principal provision base.
            objInterestMaster.GetTotInterestPendingSince(pAcno, dtmStartNPAOn, ldblTotIntPendingDueSince)

            If dtmStartNPAOn = Date.MinValue Then
                dtmStartNPAOn = pWorkingDate
            End If

            ldblIntPer = 0
            ldblPrinProvPer = 0
            ldblNPAProvInterest = 0
            ldblNPAProvPrin = 0

            ' Clears the class-level flag so that only a band matched below can set it, whatever
            ' the current record's reason 9 held.
            blnNPADATE = False

            lobjNpAReason = New biNPAReason
            ' The band search runs only when the reason 9 record exists and the account type's
            ' indicator enables reason 9. Otherwise the flag stays False and nothing is written.
            If lobjNpAReason.GetRecord(9) And lobjNPAIntInd.Reason9 = True Then
                For llngI = 0 To dsGlobalParamNPA.Rows.Count - 1
                    lintStdAssets = IIf(IsDBNull(dsGlobalParamNPA.Rows(llngI).Item("StdAssets")), 0, dsGlobalParamNPA.Rows(llngI).Item("StdAssets"))
                    ' Only non-standard-asset rows take part; rows with StdAssets set are skipped.
                    If lintStdAssets = 0 Then
                        ' The lower bound comes from StartRangeInstallment and the upper bound
                        ' from EndRangeInstallment, even though the variable names read the other
                        ' way round. The range test below uses them as lower then upper.
                        llngEndInstDay = IIf(IsDBNull(dsGlobalParamNPA.Rows(llngI).Item("StartRangeInstallment")), 0, dsGlobalParamNPA.Rows(llngI).Item("StartRangeInstallment"))
                        llngStartInstDay = IIf(IsDBNull(dsGlobalParamNPA.Rows(llngI).Item("EndRangeInstallment")), 0, dsGlobalParamNPA.Rows(llngI).Item("EndRangeInstallment"))
                        llngEndDay = IIf(IsDBNull(dsGlobalParamNPA.Rows(llngI).Item("StartRangeInterest")), 0, dsGlobalParamNPA.Rows(llngI).Item("StartRangeInterest"))
                        llngStartDay = IIf(IsDBNull(dsGlobalParamNPA.Rows(llngI).Item("EndRangeInterest")), 0, dsGlobalParamNPA.Rows(llngI).Item("EndRangeInterest"))
                        llngAmtProvRate = IIf(IsDBNull(dsGlobalParamNPA.Rows(llngI).Item("AmtProRate")), 0, dsGlobalParamNPA.Rows(llngI).Item("AmtProRate"))
                        llngIntProvRate = IIf(IsDBNull(dsGlobalParamNPA.Rows(llngI).Item("IntProRate")), 0, dsGlobalParamNPA.Rows(llngI).Item("IntProRate"))
                        lintPrinProvReq = IIf(IsDBNull(dsGlobalParamNPA.Rows(llngI).Item("PrinProvReqd")), 0, dsGlobalParamNPA.Rows(llngI).Item("PrinProvReqd"))
                        llngRowCount = 0
                        ' The age is counted in days from the account's NPA date, or from its
                        ' opening date when the NPA date is null. It is counted only if the reason
                        ' applies to this base type; otherwise it stays 0.
                        If pBaseType = AcBaseType.Advances And lobjNpAReason.AdvApply = 1 Then
                            dtmNPADate = IIf(IsDBNull(dsAccMaster.Rows(0)("NPADAte")), dtmOpeningDate, dsAccMaster.Rows(0)("NPADAte"))
                            llngRowCount = DateDiff("d", dtmNPADate, dtmWorkingDate)
                            ' This flag is never reset inside the loop. Because the base type does
                            ' not change, it has the same value for every row.
                            lblnToMarkNPA = True
                        ElseIf pBaseType = AcBaseType.Loans And lobjNpAReason.LoanApply = 1 Then
                            dtmNPADate = IIf(IsDBNull(dsAccMaster.Rows(0)("NPADAte")), dtmOpeningDate, dsAccMaster.Rows(0)("NPADAte"))
                            llngRowCount = DateDiff("d", dtmNPADate, dtmWorkingDate)
                            lblnToMarkNPA = True
                        End If
                        lintPrinProvPer = IIf(IsDBNull(dsGlobalParamNPA.Rows(llngI).Item("PrinProvOn")), 0, dsGlobalParamNPA.Rows(llngI).Item("PrinProvOn"))
                        ldblPrinProvRate = IIf(IsDBNull(dsGlobalParamNPA.Rows(llngI).Item("UnSecAmtProvRate")), 0, dsGlobalParamNPA.Rows(llngI).Item("UnSecAmtProvRate"))

                        ' Converts days to months and rounds up any part month. For example, 95
                        ' days gives 3 with a remainder of 5, so 4 months; 60 days gives exactly
                        ' 2; anything under 30 days counts as 0.
                        If Int(llngRowCount / 30) > 0 Then
                            If llngRowCount Mod 30 > 0 Then
                                llngRowCount = Int(llngRowCount / 30) + 1
                            Else
                                llngRowCount = Int(llngRowCount / 30)
                            End If
                        Else
                            llngRowCount = 0
                        End If

                        ' The range is inclusive on both ends: an age of 4 months matches a band
                        ' of 3 to 6. Exit For means the first matching row wins, so the order of
                        ' rows from GetList decides overlaps.
                        If llngRowCount >= llngEndInstDay And llngRowCount <= llngStartInstDay And lblnToMarkNPA Then
                            lintMarkAcAsNPA = IIf(IsDBNull(dsGlobalParamNPA.Rows(llngI).Item("MarkAcAsNPA")), 0, dsGlobalParamNPA.Rows(llngI).Item("MarkAcAsNPA"))
                            lintIntIndicator = IIf(IsDBNull(dsGlobalParamNPA.Rows(llngI).Item("DrIntIndicator")), 0, dsGlobalParamNPA.Rows(llngI).Item("DrIntIndicator"))
                            intNPACode = dsGlobalParamNPA.Rows(llngI).Item("Code")
                            blnNPADATE = True
                            ldblPrinProvPer = llngAmtProvRate
                            ldblPrinPer = ldblPrinProvRate
                            ldblIntPer = llngIntProvRate
                            ' When the band does not require principal provisioning, the principal
                            ' rates are zeroed, so the principal provision test later fails.
                            If lintPrinProvReq = 0 Then
                                ldblPrinProvPer = 0
                                ldblPrinPer = 0
                            End If
                            Exit For
                        End If
                    End If
                Next llngI
            End If
            ' Everything below runs only when a band matched; otherwise the method returns True
            ' with no record, provision or account change.
            If blnNPADATE Then

                'check Upperlevel NPA is identified Then not process again
                If lintbLinkingAcType > intNPACode Then
                    ' A current classification higher than the matched band is kept. For example,
                    ' a current code of 3 and a matched code of 2 returns True with nothing
                    ' changed.
                    lblnReturnNPAIdentified = True
                    Return lblnReturnNPAIdentified
                End If

                If intNPACode <> lintbLinkingAcType Then
                    objAccountMaster = New dAccountMaster
                    If objAccountMaster.GetNPAAccountCount(pAcno) = 0 Then
                        blnAlreadyAsNPA = True
                    End If
                End If
                ' A changed code retires the current master record by flagging it reversed, then
                ' inserts a fresh record for the new code.
                If intNPACode <> lintbLinkingAcType Then
                    If lobjNPAAcman.GetCurrentNPAAcDetails(pAcno) Then
                        lobjNPAAcman.IsReversed = 1
                        lobjNPAAcman.InsertUpdateRecord(DataUpdateEnum.Update)
                    End If
                    lobjNPAAcman = New biNPAAcMaster
                    With lobjNPAAcman
                        .Acno = pAcno
                        ' The branch code is taken from the first four characters of the account
                        ' number's text. For example, 1234000056 gives branch 1234.
                        .BranchCode = Val(Mid(pAcno, 1, 4))
                        .DateofCal = pWorkingDate
                        .EffDate = pWorkingDate
                        .NPACode = intNPACode
                        .NPASubCode = intNPASubCode
                        ' The reason columns come from class-level flags that this method never
                        ' sets; reason 9 is not written here.
                        .NpaReasion1 = IIf(blnDocRenewalDate = True, 1, 0)
                        .NpaReasion2 = IIf(blnLmtRenewalDate = True, 1, 0)
                        .NpaReasion3 = IIf(blnOverDueInstallment = True, 1, 0)
                        .NpaReasion4 = IIf(blnOverDueInterest = True, 1, 0)
                        .NpaReasion5 = IIf(blnExcessDP = True, 1, 0)
                        .NpaReasion7 = IIf(blnStockRenDate = True, 1, 0)
                        .OperatorID = pOpr
                        ' The new record for a changed code is inserted as unauthorised. A
                        ' same-code refresh below is saved as authorised instead.
                        .Status = AuthorisedEnum.UnAuthorised
                        .IsReversed = 0
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                    End With
                Else
                    ' When the code is unchanged, the existing record is refreshed in place rather
                    ' than reversed.
                    If lobjNPAAcman.GetCurrentNPAAcDetails(pAcno) Then
                        With lobjNPAAcman
                            .NPACode = intNPACode
                            .NPASubCode = intNPASubCode
                            .NpaReasion1 = IIf(blnDocRenewalDate = True, 1, 0)
                            .NpaReasion2 = IIf(blnLmtRenewalDate = True, 1, 0)
                            .NpaReasion3 = IIf(blnOverDueInstallment = True, 1, 0)
                            .NpaReasion4 = IIf(blnOverDueInterest = True, 1, 0)
                            .NpaReasion5 = IIf(blnExcessDP = True, 1, 0)
                            .NpaReasion7 = IIf(blnStockRenDate = True, 1, 0)
                            .OperatorID = pOpr
                            .Status = AuthorisedEnum.Authorised
                            .InsertUpdateRecord(DataUpdateEnum.Update)
                        End With
                    End If
                End If


                ' This one provision object serves both the interest insert and the principal
                ' insert. The second insert overwrites every field the first one set.
                lobjNPAProvision = New biNPAProvisionMaster

                ldblPrinProvAmt = 0
                ldblIntProvAmt = 0

                ' Old provisions are reversed and new ones inserted only when the code changes; a
                ' same-code match only re-marks the account below.
                If intNPACode <> lintbLinkingAcType Then
                    objNPAProvisionMaster = New diNPAProvisionMaster
                    objAccountMaster = New dAccountMaster

                    ' Reverses provisions held under the old code as of the working date. Both
                    ' amount variables are zeroed just before this call.
                    objNPAProvisionMaster.GetReverseInt_PrinProvAmt(pAcno, lintbLinkingAcType, pWorkingDate, ldblIntProvAmt, ldblPrinProvAmt, "", 0)
                    'Reverse Int provision once account is classified

                    objNPAProvisionMaster.UpdateStatusWhenReversed(pAcno, lintbLinkingAcType, pBranchCode, pWorkingDate)

                    ' Interest already taken on the performing-asset basis is handled in three
                    ' steps: vouchers are posted, the account is marked NPA with indicator 0, and
                    ' its interest type 3 entries are changed to 1. The account is marked again at
                    ' the end with the final indicator.
                    If ldblNPAInterest > 0 And lintDrIntIndicator = DrInterestIndicator.ComputeInterestOnPerfectAssets Then
                        GenerateIndInd3Vouchers(pAcno, pBaseType, ldblNPAInterest, pBranchCode, pWorkingDate, pOpr, pEntryNode, "", pCurrencyCode)
                        objAccountMaster.MarkAccountNPA(pAcno, intNPACode, pWorkingDate, Nothing, 0, intNPASubCode)
                        objInterestMaster.UpdateInterestType3To1(pAcno, pWorkingDate)
                    End If
                    ' Indicator 7 interest vouchers are posted only for banks that are neither MCB
                    ' nor urban cooperative, and only when debit interest is not computed and the
                    ' amount is positive.
                    If GetBankNature() <> BankNatureEnum.MCB Then
                        If GetBankNature() <> BankNatureEnum.UrbanCooperativeBank Then
                            If lintDrIntIndicator = DrInterestIndicator.DoNotComputeInterest And ldblNPAProvisionInt > 0 Then
                                GenerateIntInd7Vouchers(pAcno, pBaseType, ldblNPAProvisionInt, pBranchCode, pWorkingDate, pOpr, pEntryNode, "", pCurrencyCode)
                            End If
                        End If
                    End If
                    'Provision on pending interest
                    If (ldblTotIntPendingDueSince * ldblIntPer) / 100 > 0 And lintMarkAcAsNPA = 1 Then
                        ' Example: 10,000 of pending interest at a 10% rate stores a provision of
                        ' "1000.00". The formatted string is converted implicitly because Option
                        ' Strict is off. A zero rate, zero pending interest, or a band that does
                        ' not mark the account NPA inserts nothing.
                        With lobjNPAProvision
                            .Acno = pAcno
                            .DateofCalculation = pWorkingDate
                            .NPACode = intNPACode
                            .NPASubCode = intNPASubCode
                            .BaseAmount = ldblTotIntPendingDueSince
                            .ProvisionRate = ldblIntPer
                            .Provision = Format((ldblTotIntPendingDueSince * ldblIntPer) / 100, "0.00")
                            .NpaNature = NPANature.NPAInterestProvision
                            .NetAmount = .Provision
                            .OperatorID = pOpr
                            .Status = AuthorisedEnum.UnAuthorised
                            .IsReversed = 0
                            .ToGenerateVoucher = 1
                            ldblNPAProvInterest = .Provision
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End With
                    End If

                    'Provision on Principal
                    If (Math.Abs(ldblClearBalance) - ldblTotIntPendingDueSince) * ldblPrinProvPer / 100 > 0 And lintMarkAcAsNPA = 1 Then
                        ' Example: a clear balance of -150,000 has its absolute value reduced by
                        ' 10,000 of pending interest, giving 140,000; at 15% that is 21000.00.
                        ' BaseAmount keeps the signed balance, not the reduced base. If pending
                        ' interest reaches or exceeds the balance, no row is inserted.
                        With lobjNPAProvision
                            .Acno = pAcno
                            .DateofCalculation = pWorkingDate
                            .NPACode = intNPACode
                            .NPASubCode = intNPASubCode
                            .BaseAmount = ldblClearBalance
                            .ProvisionRate = ldblPrinProvPer
                            .Provision = Format(((Math.Abs(ldblClearBalance) - ldblTotIntPendingDueSince) * ldblPrinProvPer / 100), "0.00")
                            .NpaNature = NPANature.NPAPrincipalProvision
                            .NetAmount = .Provision
                            .OperatorID = pOpr
                            .Status = AuthorisedEnum.UnAuthorised
                            .IsReversed = 0
                            .ToGenerateVoucher = 1
                            ldblNPAProvPrin = .Provision
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End With
                    End If
                End If

                ' A band that marks the account NPA overrides its own debit-interest indicator
                ' with ComputeInterestOnPerfectAssets. Otherwise the band's DrIntIndicator, or 0,
                ' is used.
                If lintMarkAcAsNPA = 1 Then
                    lintIntIndicator = DrInterestIndicator.ComputeInterestOnPerfectAssets
                End If

                objAccountMaster = New dAccountMaster
                ' Runs for every matched band that was not skipped by the higher-code guard,
                ' whether or not the code changed.
                objAccountMaster.MarkAccountNPA(pAcno, intNPACode, pWorkingDate, Nothing, lintIntIndicator, intNPASubCode)
                objAccountMaster = Nothing

            End If

            Return True

        Catch ex As Exception
            ' Wraps any failure with the routine name and module name and rethrows, so callers
            ' never see False from an exception.
            Throw LANVOVEXError(ex, "NPAIdentificationForNPAWithAcType", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Posts up to two double-entry pairs and then updates the stored provision amount. A reversal
    ''' swaps every debit and credit, and the method returns True unless an exception occurs.
    ''' </summary>
    Private Function GenerateProvVouchersFORAB(ByVal pIsRevVch As Boolean, _
                                ByVal pdecPrinProvRate As Decimal, _
                                ByVal pPrinProvAmt As Double, _
                                ByVal pdecPartyBalance As Decimal, _
                                ByVal pAcno As Double, _
                                ByVal pBranchCode As Long, _
                                ByVal pWorkingDate As Date, _
                                ByVal pNPACode As Integer, _
                                ByVal pOpr As Long, _
                                ByVal pNode As Long, _
                                ByRef poutMsg As String, _
                                ByRef pOutErrStr As String, _
                                ByVal pCurrencyCode As String, _
                                ByVal dblNPaAcno As Double) As Boolean

        Dim NPABaseType As Integer
        Dim dblNPAAdvProv As Double
        Dim objAccountType As bAccountType
        Dim ldblNPAMasterAsGLNo As Double
        Dim dblNPABadDebtsGLNo As Double
        Dim ldblNPAAcno As Double
        Dim lobjdaccounts As bDailyTransactions
        Dim objNpaCal As dNpaCal

        Try
            objNpaCal = New dNpaCal
            NPABaseType = gAccountType(pAcno)

            objAccountType = New bAccountType
            ' The bad-debts GL and advance-provision GL tested below come from this call. If
            ' either is left at 0, the second pair is skipped.
            objNpaCal.GetNPAProvisionExpense(NPABaseType, pNPACode, pCurrencyCode, dblNPABadDebtsGLNo, dblNPAAdvProv)
            objAccountType.GetRecord(NPABaseType, pCurrencyCode)
            ' The account type's own GL number is the debit side of the first pair.
            ldblNPAMasterAsGLNo = objAccountType.GLAccountNumber
            ldblNPAAcno = dblNPaAcno
            'Credit Change for master NPA Ac No with party balance
            If ldblNPAAcno > 0 And ldblNPAMasterAsGLNo > 0 And pdecPartyBalance > 0 Then
                lobjdaccounts = New bDailyTransactions
                With lobjdaccounts
                    .AcNo = ldblNPAAcno
                    ' Entries are booked at the branch of the party account, not at pBranchCode.
                    .BranchCode = gBranchCode(pAcno)
                    .TrnDate = pWorkingDate
                    .CrDr = TransactionNatureEnum.Credit
                    If pIsRevVch = True Then
                        .CrDr = TransactionNatureEnum.Debit
                    End If
                    .TrnType = TransactionTypeEnum.GL
                    .Amount = pdecPartyBalance
                    .AcType = gAccountType(.AcNo)
                    If pIsRevVch = True Then
                        .Particulars = "NPA Principal Provision Reversal Against A/c# " & pAcno
                    Else
                        .Particulars = "NPA Principal Provision Against A/c# " & pAcno
                    End If
                    .VoucherType = VoucherTypesEnum.SystemVoucher
                    .VoucherTakenFrom = ModuleTypesEnum.NPA
                    .OperatorID = pOpr
                    .EntryNode = pNode
                    .Supervisor = pOpr
                    .AuthorisationNode = pNode
                    .TrnProcessType = TransProcessEnum.NPAProvision
                    .CurrencyAmount = .Amount
                    .SystemGenerated = 1
                    ' The debit leg is inserted only if the credit leg succeeded. It reuses the
                    ' same object, so amount, branch, date and particulars carry over, and only
                    ' the account, side and type change.
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        'Debit Change for account type GL No
                        .AcNo = ldblNPAMasterAsGLNo
                        .CrDr = TransactionNatureEnum.Debit
                        If pIsRevVch = True Then
                            .CrDr = TransactionNatureEnum.Credit
                        End If
                        .AcType = gAccountType(.AcNo)
                        .TrnProcessType = TransProcessEnum.NPAProvision
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                    End If
                End With
            End If

            'Credit Change for provision GL with principal provision amt
            If dblNPABadDebtsGLNo > 0 And dblNPAAdvProv > 0 Then

                ' The second pair credits the advance-provision GL with the principal provision
                ' amount and debits the bad-debts GL, reversing both sides when pIsRevVch is set.
                lobjdaccounts = New bDailyTransactions
                With lobjdaccounts
                    .AcNo = dblNPAAdvProv
                    .BranchCode = gBranchCode(pAcno)
                    .TrnDate = pWorkingDate
                    .CrDr = TransactionNatureEnum.Credit
                    If pIsRevVch = True Then
                        .CrDr = TransactionNatureEnum.Debit
                    End If
                    .TrnType = TransactionTypeEnum.GL
                    .Amount = pPrinProvAmt
                    .AcType = gAccountType(.AcNo)
                    If pIsRevVch = True Then
                        .Particulars = "NPA Principal Provision Reversal Against A/c# " & pAcno
                    Else
                        .Particulars = "NPA Principal Provision Against A/c# " & pAcno
                    End If
                    .VoucherType = VoucherTypesEnum.SystemVoucher
                    .VoucherTakenFrom = ModuleTypesEnum.NPA
                    .OperatorID = pOpr
                    .EntryNode = pNode
                    .Supervisor = pOpr
                    .AuthorisationNode = pNode
                    .TrnProcessType = TransProcessEnum.NPAProvision
                    .CurrencyAmount = .Amount
                    .SystemGenerated = 1
                    ' As in the first pair, the bad-debts leg is inserted only after the
                    ' provision-GL leg succeeds, and it carries over that leg's amount and
                    ' particulars.
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        'Debit Change for bad and doubtful debts GL No
                        .AcNo = dblNPABadDebtsGLNo
                        .CrDr = TransactionNatureEnum.Debit
                        If pIsRevVch = True Then
                            .CrDr = TransactionNatureEnum.Credit
                        End If
                        .AcType = gAccountType(.AcNo)
                        .TrnProcessType = TransProcessEnum.NPAProvision
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                    End If
                End With
            End If
            ' The stored provision amount is updated whenever the party balance is positive, even
            ' if the first pair was skipped because an account number or GL was 0.
            If pdecPartyBalance > 0 Then
                objNpaCal.UpdateProvisionAmt(pAcno, pdecPartyBalance, pIsRevVch)
            End If
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateProvVouchersFORAB", g_modName)
        Finally
            ' The references are released whether the routine returns or throws.
            objNpaCal = Nothing
            objAccountType = Nothing
            lobjdaccounts = Nothing
        End Try

    End Function

End Class
