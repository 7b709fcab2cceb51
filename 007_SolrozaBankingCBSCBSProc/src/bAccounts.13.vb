' Adds account-level operations to the partial bAccounts class: moving a set of accounts to
' another customer, validating and saving bank guarantee accounts together with their limit
' record, fetching account lists through the dAccounts data layer, and recomputing a loan
' repayment schedule. Most methods work on this instance's own loaded record: GetRecord fills
' AccountMaster, LoanDetails and the other properties, and the save calls then persist them.
' Validation problems are reported as pipe-terminated resource messages in ErrorStr. Unexpected
' exceptions are rethrown through LANVOVEXError, tagged with the method name and gModuleName.
' isValidLoanRepSchd changes LoanDetails in place, so callers see the new instalment count and
' amount on the instance as well as in its ByRef outputs.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Microsoft.VisualBasic
Imports System.Configuration

Partial Public Class bAccounts
	Inherits BusinessCommon
	Implements System.IDisposable
	
	''' <summary>
	''' Reassigns selected accounts to pNewCustNo, one save per account, and returns True only if at
	''' least one account was saved. pAcList holds entries of the form "acno^flag", each ending with
	''' "|". For example, "1001^1|1002^0|" splits into three elements, the last one empty. The loop
	''' stops one short of UBound, so it handles 1001 and 1002, and only 1001 is changed.
	''' pOutUpdateAcList is ByRef and is appended to, not cleared first.
	''' </summary>
	Public Function UpdateCustomerChange(ByVal pAcList As String, ByVal pOldCustNo As Long, ByVal pNewCustNo As Long, ByRef pOutUpdateAcList As String) As Boolean
		Dim intCount As Integer
		
		Dim dblAcNo As Double
		Dim blnUpdated As Boolean
		Dim lngOprId As Long
		Dim obj As bCustomer
		Dim strNewCustName As String
		
		Dim arrAcList As Object
		Dim arrAc As Object
		Dim objBatchID As Object
		
		obj = New bCustomer
		
		strNewCustName = ""
		
        Try
            With Me
                ' The operator is read once, before the loop, because the loop reinitialises and
                ' reloads this instance for each account. Every re-pointed account is stamped with
                ' the operator current at the start.
                lngOprId = .LastCorrectionOpr

                ' If the new customer is not found, the name stays empty and the accounts are
                ' still moved to pNewCustNo with a blank name.
                If obj.GetRecord(pNewCustNo) Then
                    strNewCustName = Trim(obj.Name)
                End If

                ' An empty or blank list returns False with Msg0096 in ErrorStr, before any
                ' account is touched.
                If Trim(pAcList) = "" Then
                    ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0096") & "|"
                    Exit Function
                End If
                arrAcList = Split(pAcList, "|")
                For intCount = 0 To UBound(arrAcList) - 1
                    arrAc = Split(arrAcList(intCount), "^")
                    dblAcNo = Val(arrAc(0))

                    ' Only entries whose second field evaluates to 1 are changed; the rest are
                    ' passed over with no message.
                    If Val(arrAc(1)) = 1 Then
                        ' Resetting before GetRecord keeps values from the previous account out of
                        ' this one. If the account cannot be loaded, it is skipped silently.
                        .NewAccountInitialise()
                        If .GetRecord(dblAcNo) Then
                            .mvarLastCorrectionOpr = lngOprId
                            .mvarCustomerNumber = pNewCustNo
                            .mvarName = strNewCustName
                            ' The account is flagged as a multiple-account customer change.
                            ' InsertUpdateRecord is then called in Update mode to write the new
                            ' customer number and name.
                            .AddEdit = AcAddEditEnum.Add

                            .blnRecordChanges = True
                            .intProcessToSave = AccountOpeningProcessEnum.AcOpProcessMultipleAcCustomerChange

                            ' The batch ID is fetched for the first account that is loaded.
                            ' Later accounts reuse it.
                            If objBatchID Is Nothing Then
                                objBatchID = GetCorrectionBatchID()
                            End If
                            .iBatchID = objBatchID
                            ' On success Msg0097, formatted with the account number, is added to
                            ' the output list. On failure Msg0098 is added to ErrorStr. The loop
                            ' carries on either way, so some accounts can be moved while others
                            ' fail.
                            If .InsertUpdateRecord(DataUpdateEnum.Update) Then

                                blnUpdated = True

                                pOutUpdateAcList = pOutUpdateAcList & String.Format(GetBusinessMessage(BusinessResource.AccountResource, "Msg0097"), dblAcNo) & "|"
                            Else
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.AccountResource, "Msg0098"), dblAcNo) & "|"
                            End If
                        End If
                    End If
                Next
            End With

            If blnUpdated Then
                ' The header message with the new customer number and name is put in front of the
                ' per-account lines, but only when something was saved.
                pOutUpdateAcList = String.Format(GetBusinessMessage(BusinessResource.AccountResource, "Msg0099"), pNewCustNo, strNewCustName) & "|" & pOutUpdateAcList
                UpdateCustomerChange = True
            End If

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustomerChange", gModuleName)
        End Try
    End Function
	
	
	''' <summary>
	''' Checks the guarantee account's introducer account and its guarantee limit dates against the
	''' head office working date. It keeps going after a failure, so one call can report several
	''' problems in ErrorStr, and the result is False if any check fails.
	''' </summary>
	Public Function IsValidBGAccount(ByVal pUpdateMode As DataUpdateEnum) As Boolean

        Dim dtIntroAcNo As Double
        Dim dtWorkingDate As Object
        Dim objBgLmt As bGuaranteeLimit
        Dim objbAc As bAccounts

        Try

            dtWorkingDate = gWorkingDateOfHO()

            dtIntroAcNo = AccountMaster.IntroducerAcno

            IsValidBGAccount = True

            ' An introducer account number of 0 means none was entered.
            If dtIntroAcNo = 0 Then
                IsValidBGAccount = False
                ' This assigns rather than appends, so any earlier text in ErrorStr is replaced by
                ' this first message.
                ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0100") & "|"
            Else
                objbAc = New bAccounts
                If objbAc.GetRecord(dtIntroAcNo) Then

                    ' Only introducer accounts with base type 2, 3 or 4 pass this check.
                    If objbAc.BaseType <> 2 And objbAc.BaseType <> 3 And objbAc.BaseType <> 4 Then
                        IsValidBGAccount = False
                        ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0101") & "|"
                    End If

                    ' Currencies are compared after trimming and upper-casing, so "inr " matches
                    ' "INR".
                    If objbAc.CurrencyCode.Trim.ToUpper <> CurrencyCode.Trim.ToUpper Then
                        IsValidBGAccount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0102") & "|"
                    End If

                    ' The introducer's name is copied into AccountMaster whenever the account
                    ' loads, even if the type or currency checks above fail.
                    AccountMaster.IntroducerName = objbAc.Name.Trim
                Else
                    IsValidBGAccount = False
                    ' Like Msg0100, this assigns ErrorStr and so replaces earlier text.
                    ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0103") & "|"
                End If
            End If

            ' The limit date checks run only when a guarantee limit object has been attached to
            ' this account.
            If BGLimitObj IsNot Nothing Then

                With BGLimitObj

                    If IsDateNull(.LimitSanctionDate) Then
                        IsValidBGAccount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0104") & "|"
                    Else
                        ' A sanction date later than the working date fails.
                        If CDate(.LimitSanctionDate) > CDate(dtWorkingDate) Then
                            IsValidBGAccount = False

                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0105") & "|"

                        End If
                    End If

                    If IsDateNull(.LimitExpiryDate) Then
                        IsValidBGAccount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0106") & "|"
                    Else
                        ' Appending "" turns a missing SkipBGIssueVouchers setting into an empty
                        ' string, which Val reads as 0. The expiry-before-working-date check is
                        ' skipped only when the setting is exactly 1.
                        If Val(System.Configuration.ConfigurationManager.AppSettings.Item("SkipBGIssueVouchers") & "") <> 1 Then
                            If CDate(.LimitExpiryDate) < CDate(dtWorkingDate) Then
                                IsValidBGAccount = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0107") & "|"
                            End If
                        End If

                        ' Expiry is compared with sanction only when a sanction date exists; a
                        ' missing sanction date was already reported above.
                        If IsDateNull(.LimitSanctionDate) = False Then
                            If CDate(.LimitExpiryDate) < CDate(.LimitSanctionDate) Then
                                IsValidBGAccount = False

                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0108") & "|"
                            End If

                        End If

                    End If

                End With
            End If

            objbAc = Nothing

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidBGAccount", gModuleName)
        End Try
    End Function
	
	
	''' <summary>
	''' Inserts or updates the guarantee account and then its limit record. It also keeps the
	''' customer's used security amount in line with the limit. The result is False if either save
	''' fails, even when the account row itself was already saved.
	''' </summary>
	Public Function Create_UpdateBGAccount(ByVal pUpdateMode As DataUpdateEnum, Optional ByVal acNo As Long = 0) As Boolean

        Dim objCustShareMst As dCustomerSecurityMaster
        Dim blnUpdated As Boolean
        Dim decUsedLimit As Decimal
        Dim objGrntTemp As bGuaranteeLimit

        Try

            ' For a new account, general details and statistical codes are marked with 1 and every
            ' other section with 2, and ProcessOver is set, before the insert. The save routine
            ' reads these flags to decide which sections it processes.
            If pUpdateMode = DataUpdateEnum.Insert Then
                GeneralDetProccess = 1
                JointProcess = 2
                NomineesProcess = 2
                SignatoriesProcess = 2
                RemarksProcess = 2
                PowerofAttProcess = 2
                StatCodesProcess = 1
                LimitSecProcess = 2
                SuretyProcess = 2
                LoanDetailsProcess = 2
                DisbProcess = 2
                RepaySchProcess = 2
                TDLinkProcess = 2
                ChargesProcess = 2
                DrIntProcess = 2
                CrIntProcess = 2
                PenalIntProcess = 2
                PenalIntCalcProcess = 2
                AgClgIntProcess = 2
                DailyDepositProcess = 2

                ProcessOver = 1

                If InsertUpdateRecord(DataUpdateEnum.Insert) Then

                    blnUpdated = True

                    If BGLimitObj IsNot Nothing Then
                        With BGLimitObj

                            ' The flag tells the limit record that it is being created as part of
                            ' opening a new account.
                            .IsEntryFromNewAcOpen = True
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                ' The used amount is not adjusted when IMFCode is 2 and the bank
                                ' nature is IMF. In every other case the new limit is added to the
                                ' customer's used amount.
                                If Not (IMFCode = 2 AndAlso GetBankNature() = BankNatureEnum.BankNatureIMF) Then
                                    objCustShareMst = New dCustomerSecurityMaster
                                    objCustShareMst.UpdateUsedAmtForCustNo(CustomerNumber, .Limit, True)
                                End If

                            Else
                                ' Here the account has already been inserted but the limit has
                                ' not, and the method returns False with Msg0109.
                                ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0109") & "|"
                                blnUpdated = False
                            End If

                        End With
                    End If
                Else
                    blnUpdated = False
                    ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0110") & "|"
                End If
            ElseIf pUpdateMode = DataUpdateEnum.Update Then
                If InsertUpdateRecord(DataUpdateEnum.Update) Then
                    blnUpdated = True

                    If BGLimitObj IsNot Nothing Then
                        objGrntTemp = New bGuaranteeLimit
                        ' The stored limit has to be read before BGLimitObj is saved; read
                        ' afterwards, it would give the new value. For example, an old limit of
                        ' 50000 changed to 80000 subtracts 50000 and adds 80000, a net change of
                        ' +30000.
                        objGrntTemp.GetRecord(BGLimitObj.AcNo, 1)
                        decUsedLimit = objGrntTemp.Limit
                        objGrntTemp = Nothing

                        With BGLimitObj

                            If .InsertUpdateRecord(DataUpdateEnum.Update) Then
                                If Not (IMFCode = 2 AndAlso GetBankNature() = BankNatureEnum.BankNatureIMF) Then
                                    objCustShareMst = New dCustomerSecurityMaster
                                    ' Old limit is removed first, then the new limit is added.
                                    objCustShareMst.UpdateUsedAmtForCustNo(CustomerNumber, decUsedLimit, False)
                                    objCustShareMst.UpdateUsedAmtForCustNo(CustomerNumber, .Limit, True)
                                End If

                            Else
                                ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0157") & "|"
                                blnUpdated = False

                            End If

                        End With
                    End If
                Else
                    blnUpdated = False
                    ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0110") & "|"
                End If

            End If

            ' Any pUpdateMode other than Insert or Update leaves blnUpdated False, so the method
            ' returns False without writing anything.
            Create_UpdateBGAccount = blnUpdated

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Create_UpdateBGAccount", gModuleName)
        End Try

    End Function
	
	
	''' <summary>
	''' Passes the request straight to dAccounts.GetSpecificAcListByCustID; the optional currency
	''' and scheme nature filters go through as empty strings when they are omitted.
	''' </summary>
	Public Function GetSpecificAcListByCustID(ByVal pCustNo As Long, ByVal pBaseType As Integer, Optional ByVal pCurrencyCode As String = "", Optional ByVal pSchNature As String = "") As DataTable

        Dim obj As dAccounts
        Dim rsTemp As DataTable

        Try

            obj = New dAccounts
            rsTemp = obj.GetSpecificAcListByCustID(pCustNo, pBaseType, pCurrencyCode, pSchNature)
            obj = Nothing

            GetSpecificAcListByCustID = rsTemp

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSpecificAcListByCustID", gModuleName)
        End Try

    End Function
	
	
	''' <summary>
	''' Loads pLoanAc into this instance and sets the instalment count and amount from either
	''' pNumofInst or pInstAmt, whichever is given. For instalment type 0 it also works out total
	''' interest, from a single PLR rate or from up to five amount slabs, and spreads it over the
	''' instalments. The results are written to LoanDetails and returned through the pout
	''' parameters. It returns True except when the account is missing or invalid, or when an NBFC
	''' has no usable principal.
	''' </summary>
	Public Function isValidLoanRepSchd(ByVal pLoanAc As Double, ByVal pNumofInst As Long, ByVal pInstAmt As Decimal, ByVal pChangeFromInstNo As Long, ByRef poutInstAmount As Decimal, ByRef poutNumofInst As Long, ByRef poutIntAmount As Decimal, Optional ByVal ForCorrection As Boolean = False, Optional ByVal pInstType As Integer = 0, Optional ByVal pOnDPower As Boolean = False, Optional ByVal pDuePrinciple As Decimal = 0, Optional ByVal decNewPLRRate As Decimal = 0) As Boolean
        Dim strbankname As String
        Dim value As Boolean
        Dim ActualIntAmount, DrawingPowerToCons As Decimal
        Dim UpLimit_0_Principal_Changed As Long
        Dim CurrentSlabAmt As Decimal
        Dim CurrentSlabRate As Decimal
        Dim UpLimit_0_Changed As Long
        Dim UpLimit_1_Changed As Decimal
        Dim DiffPrincipal As Decimal

        Dim decSlab1 As Decimal
        Dim decSlab2 As Decimal
        Dim decSlab3 As Decimal
        Dim decSlab4 As Decimal
        Dim decSlab5 As Decimal
        Dim decSlab1Amt As Decimal
        Dim decSlab2Amt As Decimal
        Dim decSlab3Amt As Decimal
        Dim decSlab4Amt As Decimal
        Dim decSlab5Amt As Decimal

        Dim decNewInstAmt As Decimal
        Dim intNewNoOfInst As Long
        Dim UpLimit_1_0_Changed As Double
        Dim UpLimit_0_Changed_Principle As Long
        Dim UpLimit_1_Changed_Amt As Decimal

        Dim rtnIntCalcType As BankNatureEnum
        Dim DueInst As Integer

        Try

            ' When the configured bank short name equals this literal, the bank follows the same
            ' rules as the JMCUB, NBFC and HFC group below.
            If UCase(ConfigurationManager.AppSettings.Item("BankShortName") & "") = "MHC" Then
                value = True
            End If


            isValidLoanRepSchd = True

            ' GetRecord loads the loan into this instance, and every later reference to
            ' LoanDetails and AccountMaster reads that record.
            If GetRecord(pLoanAc) Then
                If IsValidAccount() = False Then
                    isValidLoanRepSchd = False
                    Exit Function
                End If
            Else
                isValidLoanRepSchd = False
                ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0111") & "|"
                isValidLoanRepSchd = False

                Exit Function
            End If

            rtnIntCalcType = GetBankNature()

            UpLimit_0_Changed = pChangeFromInstNo

            ' Instalment number 0 is treated as 1, so the interest calculation always starts from
            ' the first instalment or later.
            If UpLimit_0_Changed = 0 Then UpLimit_0_Changed = 1

            ' The base amount is the loan principal. If the principal is zero or negative, the
            ' account's drawing power is used instead.
            DrawingPowerToCons = LoanDetails.Principle

            If DrawingPowerToCons <= 0 Then
                DrawingPowerToCons = AccountMaster.DrawingPower
            End If

            ' For a correction, group banks not using drawing power base the schedule on the
            ' outstanding balance, taken as an absolute value. When pOnDPower is set, the base is
            ' drawing power minus the principal already due. Corrections take the instalment type
            ' from the parameter; otherwise it comes from the loan record.
            If ForCorrection = True Then

                If (rtnIntCalcType = BankNatureEnum.BankNatureJMCUB Or rtnIntCalcType = BankNatureEnum.NBFC _
                    Or rtnIntCalcType = BankNatureEnum.BankNatureHFC Or value) And pOnDPower = False Then

                    DrawingPowerToCons = Math.Abs(AccountMaster.ClearBalance)

                ElseIf pOnDPower = True Then

                    DrawingPowerToCons = AccountMaster.DrawingPower - pDuePrinciple

                Else
                    DrawingPowerToCons = AccountMaster.DrawingPower
                End If

                pInstType = pInstType

            Else
                pInstType = LoanDetails.InstallmentType
            End If

            With LoanDetails

                ' In the bank group, paid instalments are added to the total, and the amount is
                ' worked out over the instalments that are not yet due. For example, base 120000,
                ' 12 instalments, 3 paid and 0 due gives NumberOfInst 15 and an amount of 10000.
                ' If pNumofInst equals DueInstalment, the Decimal division throws and the error is
                ' rethrown. Math.Round on a Decimal rounds halves to even.
                If pNumofInst > 0 Then

                    If rtnIntCalcType = BankNatureEnum.BankNatureJMCUB Or rtnIntCalcType = BankNatureEnum.NBFC _
                        Or rtnIntCalcType = BankNatureEnum.BankNatureHFC Or value Then
                        'if paidinst # 0 the add it
                        .NumberOfInst = pNumofInst + .PaidInstalment
                        .InstalmentAmount = System.Math.Round(DrawingPowerToCons / (pNumofInst - .DueInstalment))
                    Else
                        .NumberOfInst = pNumofInst
                        .InstalmentAmount = System.Math.Round(DrawingPowerToCons / .NumberOfInst)
                    End If

                End If

                ' A given instalment amount runs after the count block, so it overrides pNumofInst
                ' when both are passed. The count is the whole number of instalments plus one for
                ' any remainder. For example, 100000 at 30000 gives Int 3, remainder 10000, so 4
                ' instalments, plus paid instalments for the bank group.
                If pInstAmt > 0 Then
                    .InstalmentAmount = pInstAmt

                    If rtnIntCalcType = BankNatureEnum.BankNatureJMCUB Or rtnIntCalcType = BankNatureEnum.NBFC _
                        Or rtnIntCalcType = BankNatureEnum.BankNatureHFC Or value Then
                        'if paidinst # 0 the add it
                        .NumberOfInst = Int(DrawingPowerToCons / .InstalmentAmount) + .PaidInstalment
                    Else
                        .NumberOfInst = Int(DrawingPowerToCons / .InstalmentAmount)
                    End If

                    If DrawingPowerToCons Mod .InstalmentAmount > 0 Then
                        .NumberOfInst = .NumberOfInst + 1
                    End If
                End If

                ' The schedule is only worked out when amount, count and base are all positive;
                ' otherwise control goes to the NBFC check at the end.
                If .InstalmentAmount > 0 And .NumberOfInst > 0 And DrawingPowerToCons > 0 Then
                    ' Only instalment type 0 gets interest added. Any other type returns the
                    ' amount and count as they stand.
                    If pInstType = 0 Then
                        If AccountMaster.PLRPattern > 0 And AccountMaster.RateType = 2 Then

                            UpLimit_0_Changed_Principle = .NumberOfInst
                            If pInstAmt > 0 Then
                                ' decNewPLRRate is an annual percentage, so dividing by 1200
                                ' gives a monthly fraction. NPer then gives the number of payments
                                ' needed for the given instalment. For example, 100000 at 12% with
                                ' 10000 a month gives about 10.59, which is stored as 11 in the
                                ' Long.
                                UpLimit_0_Changed_Principle = Financial.NPer(System.Convert.ToDouble(decNewPLRRate / 1200), System.Convert.ToDouble(-pInstAmt), System.Convert.ToDouble(DrawingPowerToCons))
                                .NumberOfInst = UpLimit_0_Changed_Principle
                            End If

                            ' The count is narrowed with CShort, so a count above 32767 throws.
                            ' The interest returned here is gathered in DiffPrincipal.
                            DiffPrincipal = GetLoanInterestAmount(CShort(UpLimit_0_Changed_Principle), DrawingPowerToCons, System.Convert.ToDouble(decNewPLRRate), UpLimit_0_Changed, .InstFrequency)

                        ElseIf decNewPLRRate > 0 Then

                            UpLimit_0_Changed_Principle = .NumberOfInst
                            If pInstAmt > 0 Then
                                UpLimit_0_Changed_Principle = Financial.NPer(System.Convert.ToDouble(decNewPLRRate / 1200), System.Convert.ToDouble(-pInstAmt), System.Convert.ToDouble(DrawingPowerToCons))
                                .NumberOfInst = UpLimit_0_Changed_Principle
                            End If

                            DiffPrincipal = GetLoanInterestAmount(CShort(UpLimit_0_Changed_Principle), DrawingPowerToCons, System.Convert.ToDouble(decNewPLRRate), UpLimit_0_Changed, .InstFrequency)

                        Else

                            ' getSlabRates fills its first five ByRef slots with slab amounts and
                            ' the next five with rates. So decSlab1 to decSlab5 receive amount
                            ' ceilings, and decSlab1Amt to decSlab5Amt receive rates. If no rate
                            ' record is found, all of them stay zero.
                            getSlabRates(AcNo, decSlab1, decSlab2, decSlab3, decSlab4, decSlab5, decSlab1Amt, decSlab2Amt, _
                                                            decSlab3Amt, decSlab4Amt, decSlab5Amt, BranchCode)

                            ' When the first slab ceiling covers the whole base, a single rate
                            ' applies: slab 1 rate plus the account's PLR rate.
                            If decSlab1 >= DrawingPowerToCons Then
                                CurrentSlabRate = decSlab1Amt + AccountMaster.PLRRate

                                UpLimit_0_Changed_Principle = .NumberOfInst
                                If pInstAmt > 0 Then
                                    UpLimit_0_Changed_Principle = Financial.NPer(System.Convert.ToDouble(CurrentSlabRate / 1200), System.Convert.ToDouble(-pInstAmt), System.Convert.ToDouble(DrawingPowerToCons))
                                    .NumberOfInst = UpLimit_0_Changed_Principle
                                End If

                                DiffPrincipal = GetLoanInterestAmount(CShort(UpLimit_0_Changed_Principle), DrawingPowerToCons, System.Convert.ToDouble(CurrentSlabRate), UpLimit_0_Changed, .InstFrequency)


                            Else

                                ' Otherwise the first slab gets as many instalments as its ceiling
                                ' allows at the current amount, rounded by CInt. For example, a
                                ' ceiling of 50000 at 10000 gives 5.
                                UpLimit_0_Changed_Principle = CInt(decSlab1 / .InstalmentAmount)
                                CurrentSlabRate = decSlab1Amt + AccountMaster.PLRRate

                                If pInstAmt > 0 Then
                                    UpLimit_0_Changed_Principle = Financial.NPer(System.Convert.ToDouble(CurrentSlabRate / 1200), System.Convert.ToDouble(-pInstAmt), System.Convert.ToDouble(DrawingPowerToCons))
                                    .NumberOfInst = UpLimit_0_Changed_Principle
                                End If

                                DiffPrincipal = GetLoanInterestAmount(CShort(UpLimit_0_Changed_Principle), DrawingPowerToCons, System.Convert.ToDouble(CurrentSlabRate), UpLimit_0_Changed, .InstFrequency)

                                ' The second slab's width is the gap between the two ceilings. The
                                ' test below checks whether the rest of the base fits inside it.
                                UpLimit_1_Changed = (decSlab2 - decSlab1)

                                ' Example: base 70000, slab1 50000, slab2 100000. The remainder of
                                ' 20000 fits in the 50000 width, so 2 instalments at the slab 2
                                ' rate are added, and no further slabs are used.
                                If ((DrawingPowerToCons - decSlab1) <= UpLimit_1_Changed) Then
                                    UpLimit_0_Changed_Principle = CInt((DrawingPowerToCons - decSlab1) / .InstalmentAmount)
                                    CurrentSlabRate = decSlab2Amt + AccountMaster.PLRRate

                                    DiffPrincipal = DiffPrincipal + _
                                        GetLoanInterestAmount(CShort(UpLimit_0_Changed_Principle), DrawingPowerToCons, System.Convert.ToDouble(CurrentSlabRate), UpLimit_0_Changed, .InstFrequency)

                                Else

                                    UpLimit_0_Changed_Principle = CInt((decSlab2 - decSlab1) / .InstalmentAmount)
                                    CurrentSlabRate = decSlab2Amt + AccountMaster.PLRRate

                                    If pInstAmt > 0 Then
                                        UpLimit_0_Changed_Principle = Financial.NPer(System.Convert.ToDouble(CurrentSlabRate / 1200), System.Convert.ToDouble(-pInstAmt), System.Convert.ToDouble(DrawingPowerToCons))
                                        .NumberOfInst = UpLimit_0_Changed_Principle
                                    End If

                                    DiffPrincipal = DiffPrincipal + _
                                        GetLoanInterestAmount(CShort(UpLimit_0_Changed_Principle), DrawingPowerToCons, System.Convert.ToDouble(CurrentSlabRate), UpLimit_0_Changed, .InstFrequency)

                                    ' If the remainder is larger than slab 2, the whole slab 2
                                    ' width is charged and the same test moves on to slab 3, and
                                    ' so on up to slab 5. Any amount above slab 5 adds no further
                                    ' interest.
                                    UpLimit_1_Changed_Amt = decSlab3 - decSlab2

                                    If (DrawingPowerToCons - decSlab2) <= UpLimit_1_Changed_Amt Then

                                        UpLimit_0_Changed_Principle = CInt((DrawingPowerToCons - decSlab2) / .InstalmentAmount)
                                        CurrentSlabRate = decSlab3Amt + AccountMaster.PLRRate

                                        If pInstAmt > 0 Then
                                            UpLimit_0_Changed_Principle = Financial.NPer(System.Convert.ToDouble(CurrentSlabRate / 1200), System.Convert.ToDouble(-pInstAmt), System.Convert.ToDouble(DrawingPowerToCons))
                                            .NumberOfInst = UpLimit_0_Changed_Principle
                                        End If

                                        DiffPrincipal = DiffPrincipal + _
                                            GetLoanInterestAmount(CShort(UpLimit_0_Changed_Principle), DrawingPowerToCons, System.Convert.ToDouble(CurrentSlabRate), UpLimit_0_Changed, .InstFrequency)

                                    Else
                                        UpLimit_0_Changed_Principle = CInt((decSlab3 - decSlab2) / .InstalmentAmount)
                                        CurrentSlabRate = decSlab3Amt + AccountMaster.PLRRate

                                        If pInstAmt > 0 Then
                                            UpLimit_0_Changed_Principle = Financial.NPer(System.Convert.ToDouble(CurrentSlabRate / 1200), System.Convert.ToDouble(-pInstAmt), System.Convert.ToDouble(DrawingPowerToCons))
                                            .NumberOfInst = UpLimit_0_Changed_Principle
                                        End If

                                        DiffPrincipal = DiffPrincipal + _
                                            GetLoanInterestAmount(CShort(UpLimit_0_Changed_Principle), DrawingPowerToCons, System.Convert.ToDouble(CurrentSlabRate), UpLimit_0_Changed, .InstFrequency)

                                        UpLimit_1_Changed_Amt = decSlab4 - decSlab3
                                        If (DrawingPowerToCons - decSlab3) <= UpLimit_1_Changed_Amt Then
                                            UpLimit_0_Changed_Principle = CInt((DrawingPowerToCons - decSlab3) / .InstalmentAmount)
                                            CurrentSlabRate = decSlab4Amt + AccountMaster.PLRRate

                                            If pInstAmt > 0 Then
                                                UpLimit_0_Changed_Principle = Financial.NPer(System.Convert.ToDouble(CurrentSlabRate / 1200), System.Convert.ToDouble(-pInstAmt), System.Convert.ToDouble(DrawingPowerToCons))
                                                .NumberOfInst = UpLimit_0_Changed_Principle
                                            End If

                                            DiffPrincipal = DiffPrincipal + _
                                                GetLoanInterestAmount(CShort(UpLimit_0_Changed_Principle), DrawingPowerToCons, System.Convert.ToDouble(CurrentSlabRate), UpLimit_0_Changed, .InstFrequency)

                                        Else

                                            UpLimit_0_Changed_Principle = CInt((decSlab4 - decSlab3) / .InstalmentAmount)
                                            CurrentSlabRate = decSlab4Amt + AccountMaster.PLRRate

                                            If pInstAmt > 0 Then
                                                UpLimit_0_Changed_Principle = Financial.NPer(System.Convert.ToDouble(CurrentSlabRate / 1200), System.Convert.ToDouble(-pInstAmt), System.Convert.ToDouble(DrawingPowerToCons))
                                                .NumberOfInst = UpLimit_0_Changed_Principle
                                            End If

                                            DiffPrincipal = DiffPrincipal + _
                                                GetLoanInterestAmount(CShort(UpLimit_0_Changed_Principle), DrawingPowerToCons, System.Convert.ToDouble(CurrentSlabRate), UpLimit_0_Changed, .InstFrequency)

                                            UpLimit_1_Changed_Amt = decSlab5 - decSlab4

                                            If (DrawingPowerToCons - decSlab4) <= UpLimit_1_Changed_Amt Then
                                                UpLimit_0_Changed_Principle = CInt((DrawingPowerToCons - decSlab4) / .InstalmentAmount)
                                                CurrentSlabRate = decSlab5Amt + AccountMaster.PLRRate

                                                If pInstAmt > 0 Then
                                                    UpLimit_0_Changed_Principle = Financial.NPer(System.Convert.ToDouble(CurrentSlabRate / 1200), System.Convert.ToDouble(-pInstAmt), System.Convert.ToDouble(DrawingPowerToCons))
                                                    .NumberOfInst = UpLimit_0_Changed_Principle
                                                End If

                                                DiffPrincipal = DiffPrincipal + _
                                                    GetLoanInterestAmount(CShort(UpLimit_0_Changed_Principle), DrawingPowerToCons, System.Convert.ToDouble(CurrentSlabRate), UpLimit_0_Changed, .InstFrequency)


                                            End If
                                        End If

                                    End If

                                End If
                            End If

                        End If

                        ' When an instalment amount was given, the bank group adds instalments
                        ' already due back into the total count.
                        If pInstAmt > 0 And (rtnIntCalcType = BankNatureEnum.BankNatureJMCUB Or rtnIntCalcType = BankNatureEnum.NBFC _
                            Or rtnIntCalcType = BankNatureEnum.BankNatureHFC Or value) Then
                            UpLimit_0_Changed_Principle = .NumberOfInst + .DueInstalment
                            .NumberOfInst = UpLimit_0_Changed_Principle
                        End If

                        ' A given instalment amount is kept as it is. Otherwise interest per
                        ' instalment is added, for example 10000 plus Round(6000 / 12) gives
                        ' 10500.
                        If pInstAmt > 0 Then
                            .InstalmentAmount = pInstAmt
                        Else
                            .InstalmentAmount = .InstalmentAmount + System.Math.Round(DiffPrincipal / .NumberOfInst)
                        End If

                        ' Interest per instalment is returned separately from the instalment
                        ' amount.
                        poutIntAmount = System.Math.Round(DiffPrincipal / .NumberOfInst)

                        poutInstAmount = .InstalmentAmount
                        poutNumofInst = .NumberOfInst
                    Else
                        poutInstAmount = .InstalmentAmount
                        poutNumofInst = .NumberOfInst
                    End If
                Else

                    ' Without a positive amount, count and base, only NBFC banks fail. Every other
                    ' bank nature returns True and leaves the pout parameters unchanged.
                    If GetBankNature() = BankNatureEnum.NBFC Then
                        ErrorStr = " Principle Amount Not Found. Correction Not Possible|"
                        isValidLoanRepSchd = False
                        Exit Function
                    End If

                End If
            End With
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidLoanRepSchd", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Reads the drawing power historic interest rate record for the account, as of its branch's
    ''' working date, into the ten ByRef slots. If no record exists, the slots keep whatever values
    ''' the caller passed in.
    ''' </summary>
    Private Function getSlabRates(ByVal dblLoanAc As Double, ByRef rtnSlab1Amt As Decimal, _
                             ByRef rtnSlab2Amt As Decimal, ByRef rtnSlab3Amt As Decimal, _
                             ByRef rtnSlab4Amt As Decimal, ByRef rtnSlab5Amt As Decimal, _
                             ByRef rtnRate1 As Decimal, ByRef rtnRate2 As Decimal, _
                             ByRef rtnRate3 As Decimal, ByRef rtnRate4 As Decimal, _
                             ByRef rtnRate5 As Decimal, ByVal pBranchId As Long)
        Dim obj As bIntRateMaster
        Dim dtWorkingDate As Object

        Try


            obj = New bIntRateMaster
            With obj
                dtWorkingDate = FetchWorkingDate(pBranchId)
                If .GetRecord(dblLoanAc, InterestRateTypeEnum.DrawingPowerHistoric, dtWorkingDate) Then
                    rtnSlab1Amt = .Amount1
                    rtnSlab2Amt = .Amount2
                    rtnSlab3Amt = .Amount3
                    rtnSlab4Amt = .Amount4
                    rtnSlab5Amt = .Amount5
                    rtnRate1 = .Rate1
                    rtnRate2 = .Rate2
                    rtnRate3 = .Rate3
                    rtnRate4 = .Rate4
                    rtnRate5 = .Rate5
                End If
                obj = Nothing

            End With

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getSlabRates", gModuleName)
        End Try
    End Function
	
	
	''' <summary>
	''' Passes pInd, the login branch and the currency straight to dAccounts.GetPointerAcList. The
	''' data object is created before Try so that Finally can always release it.
	''' </summary>
	Public Function GetPointerAcList(ByVal pInd As Short, ByVal pLoginBrCode As Integer, ByVal pCurrencyCode As String) As DataTable

        Dim obj As dAccounts

        obj = New dAccounts

        Try
            GetPointerAcList = obj.GetPointerAcList(pInd, pLoginBrCode, pCurrencyCode)

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPointerAcList", gModuleName)
        Finally
            obj = Nothing
        End Try

    End Function
End Class
