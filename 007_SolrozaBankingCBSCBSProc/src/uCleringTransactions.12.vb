' Part of the clearing-transaction business class: account validation checks, loan and
' recurring-deposit effects after a return, splitting a loan recovery across its components, list
' lookups, choosing the transaction option, marking a record for deletion, and loan updates when
' clearing is released. Most private members read and write the instance's own transaction
' properties (AcNo, TrnDate, Amount, ReturnCharges, VoucherType and others) rather than taking
' parameters, so these must be filled first, for example by FillProperties or
' setValuesToOwnObject. Validation failures add business messages to ErrorStr. Every exception is
' rethrown through LANVOVEXError with the method name and g_modName.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class uCleringTransactions
    Inherits BusinessCommon
#Region "Functional Checks"
    ''' <summary>
    ''' Returns True only when the account's branch and the given branch have different city codes.
    ''' The branch id is taken from the leading four characters of the account number.
    ''' </summary>
    Private Function IsTrnOfOtherCity(ByVal pAcno As Double, ByVal pBranchId As Integer) As Boolean
        Dim cityCode As Short
        Dim TargetCityCode As Short
        Dim retVal As Boolean
        Dim objBranch As New dBranchMaster
        Try
            objBranch = New dBranchMaster
            cityCode = objBranch.GetBranchCityCode(pBranchId)
            ' The Double account number is turned into text, its first four characters are cut off
            ' and Val turns them into the branch id. An account 1234000056 looks up branch 1234.
            TargetCityCode = objBranch.GetBranchCityCode(Val(Mid(pAcno, 1, 4)))
            ' retVal defaults to False, so equal city codes, including two lookups that return the
            ' same default, count as same-city.
            If cityCode <> TargetCityCode Then retVal = True
            objBranch = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsTrnOfOtherCity", g_modName)
        End Try
        Return retVal
    End Function
    Private Function IsFirstTrnEntryofTheAc(ByVal dblAcNo As Double) As Boolean
        Dim objData As New dDailytransactions
        Try
            objData = New dDailytransactions
            ' The data layer decides whether the account has any earlier transaction. This wrapper
            ' only adds the standard exception wrapping.
            IsFirstTrnEntryofTheAc = objData.IsFirstTrnEntryofTheAc(dblAcNo)
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsFirstTrnEntryofTheAc", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Checks a credit against the account type's minimum first-entry clearing amount. The function
    ''' starts as True and is cleared only on a failure. Messages are appended to ErrorStr with a
    ''' "|" separator, so messages from earlier checks in the same pass are kept.
    ''' </summary>
    Private Function isTrnValidForFirstEntry(ByVal intAcType As Short, ByVal crTrnAmount As Decimal, ByVal pCurrencyCode As String) As Boolean
        Dim objAccTyp As New bAccountType
        Try
            isTrnValidForFirstEntry = True
            objAccTyp = New bAccountType
            If objAccTyp.GetRecord(intAcType, pCurrencyCode) Then
                ' The minimum applies only when first-entry clearing is marked Allowed. Any other
                ' setting passes the transaction with no amount check.
                If objAccTyp.FirstEntryClgAllowed = EnumClass.FirstLastEntryBooleanEn.Allowed Then
                    ' A strict less-than test: with a minimum of 500, a credit of 500 passes and
                    ' 499.99 fails.
                    If crTrnAmount < objAccTyp.MinFirstEntryClgAmt Then
                        isTrnValidForFirstEntry = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0309") & "|"
                    End If
                End If
            Else
                ' A missing account-type record for this type and currency is treated as a
                ' failure, unlike in isTrnValidDuringNewAcPeriod.
                isTrnValidForFirstEntry = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0310") & "|"
            End If
            objAccTyp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isTrnValidForFirstEntry", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Checks a credit made during the new-account period against the account type's CrOtherLimit.
    ''' If the account-type record is not found, the check passes.
    ''' </summary>
    Private Function isTrnValidDuringNewAcPeriod(ByVal intAcType As Short, ByVal crAmount As Decimal, ByVal pCurrencyCode As String) As Boolean
        Dim objAccType As New bAccountType
        Try
            isTrnValidDuringNewAcPeriod = True
            objAccType = New bAccountType
            If objAccType.GetRecord(intAcType, pCurrencyCode) Then
                ' Strict greater-than: with a limit of 10000, exactly 10000 passes and 10000.01
                ' fails with Msg0311.
                If crAmount > objAccType.CrOtherLimit Then
                    isTrnValidDuringNewAcPeriod = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0311") & "|"
                End If
            End If
            objAccType = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isTrnValidDuringNewAcPeriod", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Uses the instance's AcNo, DepositNumber and TrnDate. Returns True when the transaction date
    ''' is no more than the account type's NewAccountPeriod days after the opening date. It returns
    ''' False when the account is not found or the opening date is not a valid date.
    ''' </summary>
    Private Function isNewAcPeriod() As Boolean
        Dim objAccount As New bAccounts
        Dim dayDiff As Short
        Try
            objAccount = New bAccounts
            If objAccount.GetRecord(AcNo, DepositNumber) Then
                With objAccount
                    If IsDate(.OpeningDate) Then
                        ' Whole days from opening to transaction date. An account opened 10 days
                        ' before TrnDate with a period of 15 gives 10 <= 15, so it is still new.
                        dayDiff = DateDiff(DateInterval.Day, CType(.OpeningDate, Date), CType(TrnDate, Date))
                        If dayDiff <= .AccountType.NewAccountPeriod Then
                            ' WarningMessages is overwritten here, not appended, so only this
                            ' warning survives from this step.
                            WarningMessages = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0312")
                            isNewAcPeriod = True
                        End If
                    End If
                End With
            End If
            objAccount = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isNewAcPeriod", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the city's SelfBankCode, or 0 (the Short default) when the city has no row or the
    ''' column is DBNull.
    ''' </summary>
    Private Function getSelfBankCode(ByVal intCityCode As Short) As Short
        Dim objCityMast As New dCities
        Dim dtCityMast As New DataTable
        Try
            objCityMast = New dCities
            ' Only the first returned row is used.
            dtCityMast = objCityMast.GetRecord(intCityCode, Nothing)
            If Not dtCityMast.Rows.Count = 0 Then
                If Not IsDBNull(dtCityMast.Rows(0)("SelfBankCode")) Then
                    getSelfBankCode = dtCityMast.Rows(0)("SelfBankCode")
                End If
            End If
            dtCityMast = Nothing
            objCityMast = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getSelfBankCode", g_modName)
        End Try
    End Function
#End Region
#Region "Post Accounting Effects"
    ''' <summary>
    ''' Runs after a loan credit is returned. It sets the matching loan transaction detail (keyed by
    ''' ValueDate, ValueAuto and BranchCode) to status 1, then adds ReturnCharges to the loan's
    ''' DueCharges.
    ''' </summary>
    Private Function LoanReturnEffects() As Boolean
        Dim objTrnLoan As New bTrnLoanDetails
        Dim objLoan As New bLoanDetails
        Try
            objTrnLoan = New bTrnLoanDetails
            objLoan = New bLoanDetails
            ' Each step runs only if the one before succeeded. The result is True only when the
            ' final loan update succeeds and stays False if any lookup or update fails.
            If objTrnLoan.GetRecord(ValueDate, ValueAuto, BranchCode) Then
                objTrnLoan.Status = 1
                If objTrnLoan.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then
                    If objLoan.GetRecord(AcNo) Then
                        ' The charges are added to what is already due. Due charges of 150 with
                        ' return charges of 50 are saved as 200.
                        objLoan.DueCharges = objLoan.DueCharges + ReturnCharges
                        LoanReturnEffects = objLoan.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    End If
                End If
            End If
            objTrnLoan = Nothing
            objLoan = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "LoanReturnEffects", g_modName)
        End Try
    End Function
    Private Function ReverseRDInstlEffects() As Boolean
        Dim objDepMast As New bDepositMaster
        Try
            objDepMast = New bDepositMaster
            ' The deposit layer records the reversal of a recurring-deposit installment, using the
            ' instance's account, deposit number, value date, amount and return charges. Its
            ' result is passed back unchanged.
            ReverseRDInstlEffects = objDepMast.MarkRDInstallmentReversal(AcNo, DepositNumber, _
                                                                ValueDate, Amount, ReturnCharges)
            objDepMast = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseRDInstlEffects", g_modName)
        End Try
    End Function
#End Region
#Region "Calculations"
    ''' <summary>
    ''' Splits the transaction amount across loan principal, interest, charges and penal in the
    ''' order given by a four-digit repayment pattern. The results go into the mvarLoanRec* fields
    ''' rather than the function's return value. It exits early when the loan record is missing.
    ''' </summary>
    Private Function setLoanRecValues() As Boolean
        Dim blnRecFlag As Boolean
        Dim RecAllotedAmt, RecDC, DueChg, DueInt, DuePen, DuePrin, DueSilentChg, DueSilentInt, DueSilentPen As Decimal
        Dim RecDI, RecDPL, RecDP, RecChg, RecInt, RecPen, RecPrin As Decimal
        Dim ShadowChg, ShadowInt, ShadowPen, ShadowPrin, CorPL, InstlAmt, TempAmt, CorAmt As Decimal
        Dim IntPtr As Short
        Dim objAcctType As New bAccountType
        Dim objLoan As New bLoanDetails
        Dim RepayObjOfLoan As String
        Dim objAccount As bAccountMaster
        Try
            objLoan = New bLoanDetails
            blnRecFlag = objLoan.GetRecord(mvarAcNo)
            If Not blnRecFlag Then Exit Function
            ' The recovered components are zeroed before the allocation, so values from an earlier
            ' call do not carry over into this transaction.
            LoanRecPrinciple = 0
            LoanRecInterest = 0
            LoanRecPenal = 0
            mvarLoanRecCharges = 0
            LoanRepPattern = objLoan.LoanRepPattern
            'if there is no Repayment pattern for this loan then get it from Account type
            If LoanRepPattern = "" Then
                objAcctType = New bAccountType
                If objAcctType.GetRecord(mvarAcType, mvarCurrencyCode) Then LoanRepPattern = objAcctType.LoanRepPattern
            End If
            'if there is no repayment pattern even in Acct type level
            'then we consider the standard pattern
            If LoanRepPattern = "" Then LoanRepPattern = "3421"

            If blnRecFlag Then
                ' The allocation uses only mvarAmount. RecAllotedAmt is reduced as each component
                ' takes its share.
                CorAmt = mvarAmount
                'make a copy of amt to be used for calculation for THIS loan
                RecAllotedAmt = mvarAmount
                With objLoan
                    DuePrin = .DuePrinciple
                    DueInt = .DueInterest
                    DueChg = .DueCharges
                    DuePen = .DuePenal
                    DueSilentChg = .DueSilentCharges
                    DueSilentInt = .DueSilentInterest
                    DueSilentPen = .DueSilentPenal
                    RecPrin = .RecPrinciple
                    RecInt = .RecInterest
                    RecChg = .RecCharges
                    RecPen = .RecPenal
                    ShadowPrin = .ShadowPrinciple
                    ShadowChg = .ShadowCharges
                    ShadowInt = .ShadowInterest
                    ShadowPen = .ShadowPenal
                    ' Recovered amounts include their shadow counterparts, so a component's
                    ' outstanding dues are its due minus recovered plus shadow.
                    RecPrin = RecPrin + ShadowPrin
                    RecInt = RecInt + ShadowInt
                    RecChg = RecChg + ShadowChg
                    RecPen = RecPen + ShadowPen
                    InstlAmt = DuePrin + DueInt + DueChg + DuePen + DueSilentChg + DueSilentInt + DueSilentPen
                    TempAmt = RecPrin + RecInt + RecChg + RecPen + ShadowChg + ShadowInt + ShadowPen + ShadowPrin
                    ' Outstanding principal, interest and charges. Zero or negative values are
                    ' skipped in the loop below.
                    RecDP = DuePrin - RecPrin
                    RecDI = DueInt - RecInt
                    RecDC = DueChg - RecChg
                    ' The upper-cased BankShortName setting is compared with a fixed name. A
                    ' missing setting becomes an empty string through & "".
                    If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "MIDETIA" Then
                        objAccount = New bAccountMaster
                        objAccount.GetRecord(mvarAcNo, True)
                        ' For that setting, the outstanding charges are due charges plus the
                        ' account's InsuranceChg, and the recovered charges are not subtracted.
                        RecDC = DueChg + objAccount.InsuranceChg
                    End If
                    'NOW the penalty amts
                    RecDPL = DuePen - RecPen
                End With
                ' A pattern that is not exactly four characters skips the allocation, so every
                ' recovered component stays at zero.
                If Len(LoanRepPattern) = 4 Then
                    RepayObjOfLoan = Mid(LoanRepPattern, 1, 1)
                    CorPL = 0D
                    ' Each position's digit picks a component: 1 principal, 2 interest, 3 charges,
                    ' 4 penal. With "3421", 1000 received and dues of charges 100, penal 50,
                    ' interest 200 and principal 2000, the split is 100, 50, 200, then principal
                    ' takes the remaining 650.
                    For IntPtr = 1 To 4
                        ' Stops the allocation as soon as the amount is used up, jumping to the
                        ' cleanup label.
                        If RecAllotedAmt <= 0 Then GoTo x
                        RepayObjOfLoan = Mid(LoanRepPattern, IntPtr, 1)
                        If RepayObjOfLoan = "1" And RecDP > 0 Then ' { if its Principal }
                            mvarLoanRecPrinciple = RecDP ' { setting of Recovered Amount }
                            ' A component takes the smaller of its outstanding dues and the amount
                            ' still unallotted.
                            If RecDP >= RecAllotedAmt Then mvarLoanRecPrinciple = RecAllotedAmt
                            CorPL = CorPL + mvarLoanRecPrinciple
                            RecAllotedAmt = RecAllotedAmt - mvarLoanRecPrinciple
                        End If
                        If RepayObjOfLoan = "2" And RecDI > 0 Then ' { if its Interest }
                            mvarLoanRecInterest = RecDI ' { setting of Recovered Amount }
                            If RecDI >= RecAllotedAmt Then mvarLoanRecInterest = RecAllotedAmt
                            RecAllotedAmt = RecAllotedAmt - mvarLoanRecInterest
                            CorPL = CorPL - mvarLoanRecInterest
                        End If
                        If RepayObjOfLoan = "3" And RecDC > 0 Then ' { if its Charges }
                            mvarLoanRecCharges = RecDC ' { setting of Recovered Amount }
                            If RecDC >= RecAllotedAmt Then mvarLoanRecCharges = RecAllotedAmt
                            CorPL = CorPL + mvarLoanRecCharges
                            RecAllotedAmt = RecAllotedAmt - mvarLoanRecCharges
                        End If
                        If RepayObjOfLoan = "4" And RecDPL > 0 Then '{ if its Penal }
                            mvarLoanRecPenal = RecDPL ' { setting of Recovered Amount }
                            If RecDPL >= RecAllotedAmt Then mvarLoanRecPenal = RecAllotedAmt
                            RecAllotedAmt = RecAllotedAmt - mvarLoanRecPenal
                            CorPL = CorPL - mvarLoanRecPenal
                        End If
                    Next

                    ' Anything left after all four components goes to principal. With 3000
                    ' received and the dues above, principal takes 2000 in the loop plus the 650
                    ' left over, 2650 in all.
                    If RecAllotedAmt > 0 Then
                        mvarLoanRecPrinciple = mvarLoanRecPrinciple + RecAllotedAmt
                    End If
                End If
            End If
x:
            objAcctType = Nothing
            objLoan = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "setLoanRecValues", g_modName)
        End Try
    End Function
#End Region
#Region "Overdraft"
    ''' <summary>
    ''' intInd 1 records the instance's Amount as used in the disbursement schedule for AcNo on
    ''' TrnDate, and intInd 2 reverses it. Any other value does nothing and returns True.
    ''' </summary>
    Private Function MarkUsedAmountInDisbSchd(ByVal intInd As Short) As Boolean
        Dim objBusiness As New bDisbursementSchedule
        Try
            objBusiness = New bDisbursementSchedule
            MarkUsedAmountInDisbSchd = True
            If intInd = 1 Then
                MarkUsedAmountInDisbSchd = objBusiness.UpdateUsedAmountInSchd(AcNo, TrnDate, Amount)
            ElseIf intInd = 2 Then
                MarkUsedAmountInDisbSchd = objBusiness.ReverseUsedAmtInSchd(AcNo, TrnDate, Amount)
            End If
            objBusiness = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkUsedAmountInDisbSchd", g_modName)
        End Try
    End Function
#End Region
#Region "List Retrival"
    ''' <summary>
    ''' Passes the date, branch, node, record-number and amount ranges to the data layer. An empty
    ''' result is returned as Nothing, not as an empty table, so callers must check for Nothing.
    ''' </summary>
    Public Function GetListForTrnCorrection_Deletion(ByVal iInd As Short, ByVal pTrnDate As Object, ByVal pBranchId As Integer, _
                ByVal pFromNode As Integer, ByVal pToNode As Integer, _
                ByVal pFromRecNo As Integer, ByVal pToRecNo As Integer, _
                ByVal pFromAmt As Decimal, ByVal pToAmt As Decimal) As DataTable
        Dim objData As New dClearingTransactions
        Dim dtList As New DataTable
        Try
            objData = New dClearingTransactions
            dtList = objData.GetListForTrnCorrection_Deletion(iInd, pTrnDate, pBranchId, pFromNode, pToNode, pFromRecNo, pToRecNo, pFromAmt, pToAmt)
            If dtList.Rows.Count <> 0 Then Return dtList
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForTrnCorrection_Deletion", g_modName)
        End Try
    End Function
#End Region
#Region "Calculations"
    ''' <summary>
    ''' Sets MyTrnOption from VoucherType. Types not listed fall to Clearing.
    ''' </summary>
    Private Function setMyTrnOption()
        Dim objBankPara As New bBankParameters
        Try
            objBankPara = New bBankParameters
            Select Case VoucherType
                Case EnumClass.VoucherTypesEnum.SpeedClearingReceipt
                    MyTrnOption = EnumClass.BookingClgTrnOption.SPEEDCLG_REC
                Case EnumClass.VoucherTypesEnum.SpeedClearingPayment
                    MyTrnOption = EnumClass.BookingClgTrnOption.SPEEDCLG_PAY
                Case EnumClass.VoucherTypesEnum.ChequeReturnReceipt
                    MyTrnOption = EnumClass.BookingClgTrnOption.ChqRetREC
                Case EnumClass.VoucherTypesEnum.BookingReleaseReceipt
                    MyTrnOption = EnumClass.BookingClgTrnOption.BookingReleaseReceipt
                Case EnumClass.VoucherTypesEnum.ExpiryReceipt
                    MyTrnOption = EnumClass.BookingClgTrnOption.EXPIRY
                Case EnumClass.VoucherTypesEnum.FundTransfer
                    MyTrnOption = EnumClass.BookingClgTrnOption.S_Trn
                ' These two cases match raw voucher-type values, not named enum members.
                Case 1088
                    MyTrnOption = EnumClass.BookingClgTrnOption.FDA_CLOSE_INT_TDS
                Case 1089
                    MyTrnOption = EnumClass.BookingClgTrnOption.FDA_CLOSE_INT_TDS_Reversal
                Case Else
                    MyTrnOption = EnumClass.BookingClgTrnOption.Clearing
            End Select
            'for Multiple Booking
            If gBaseType(AcNo) = EnumClass.AccountClass.GLAccount And _
                CreditMultiIndicator = EnumClass.BookingMultiIndicator.MULTIPLE Then
                ' The multiple-booking option overrides whatever the voucher type chose. It
                ' applies only when AcNo is a GL account, the credit is marked multiple, and AcNo
                ' is the bank's configured multiple-credit GL account.
                If objBankPara.GetRecord() Then
                    If objBankPara.MutipleCreditGLAcForClg = AcNo Then
                        MyTrnOption = EnumClass.BookingClgTrnOption.MulipleCreditAcBookingClearing
                    End If
                End If
            End If
            objBankPara = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "setMyTrnOption", g_modName)
        End Try
    End Function
#End Region
#Region "Mark/UnMark For Deletion"
    ''' <summary>
    ''' Loads the clearing record by record number, date and branch and copies it into the
    ''' instance's properties. It then checks the deleting supervisor's level and saves the record
    ''' with DeleteFlag set to 1. It returns False when no record is found or the check fails, and
    ''' ErrorStr explains a failed check.
    ''' </summary>
    Public Function MarkForDeletion(ByVal pBranchId As Integer, ByVal pTrnDate As Object, _
                       ByVal pRecordNo As Integer, ByVal pDelSpr As Integer, ByVal pDelNode As Integer) As Boolean
        Try
            objTrans = New dClearingTransactions
            rsMain = objTrans.GetRecord(pRecordNo, pTrnDate, pBranchId)
            If rsMain.Rows.Count <> 0 Then
                drMain = rsMain.Rows(0)
                FillProperties()
                ' The correction fields must be set before the check, because
                ' isValidForDeleteMarking reads CorrectionAuthoriser.
                CorrectionTime = Now()
                CorrectionAuthoriser = pDelSpr
                CorrectionNode = pDelNode
                If Not isValidForDeleteMarking() Then Return False
                DeleteFlag = 1
                ' FillRs writes the instance's properties back into drMain, so drMain must point
                ' at the loaded row before the record is saved.
                drMain = rsMain.Rows(0)
                FillRs()
                MarkForDeletion = objTrans.InsertUpdateRecord(rsMain)
            End If
            objTrans = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkForDeletion", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Compares passing levels: deletion is refused when the authoriser's level is higher than the
    ''' original supervisor's. With supervisor level 2, an authoriser at level 3 fails and one at
    ''' level 2 or lower passes.
    ''' </summary>
    Private Function isValidForDeleteMarking() As Boolean
        Dim objUser As New bUsers
        Dim intSPLevel, intAutLevel As Short
        Try
            isValidForDeleteMarking = True
            objUser = New bUsers
            ' A user who is not found leaves that level at 0, so a missing supervisor blocks any
            ' authoriser whose level is above 0.
            If objUser.GetRecord(Supervisor) Then intSPLevel = objUser.PassingLevel
            If objUser.GetRecord(CorrectionAuthoriser) Then intAutLevel = objUser.PassingLevel
            If intAutLevel > intSPLevel Then
                isValidForDeleteMarking = False
                ' ErrorStr is replaced here, not appended to as in the other checks.
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0316")
            End If
            objUser = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidForDeleteMarking", g_modName)
        End Try
    End Function
#End Region
#Region "Creation"
    ''' <summary>
    ''' Copies every transaction property, including loan recovery splits, utility and government
    ''' dates and the delete flag, from another clearing-transaction object into this one. The other
    ''' object's OperatorID goes into Operator_Renamed.
    ''' </summary>
    Private Function setValuesToOwnObject(ByVal myMirrorObj As bClearingTransactions)
        Try
            With myMirrorObj
                TrnDate = .TrnDate
                BranchCode = .BranchCode
                AcNo = .Acno
                DepositNumber = .DepositNumber
                Status = .Status
                TrnType = .TrnType
                ClgType = .ClgType
                CrDr = .CrDr
                Amount = .Amount
                BankCode = .BankCode
                ClgBranch = .ClgBranch
                CreditMultiIndicator = .CreditMultiIndicator
                Marking = .Marking
                ReasonCode = .ReasonCode
                ReturnIndicator = .ReturnIndicator
                ReturnCharges = .ReturnCharges
                Particulars = .Particulars
                drawername = .drawername
                LocalHome = .LocalHome
                AcType = .AcType
                LedgerNumber = .LedgerNumber
                ChequeNumber = .ChequeNumber
                ChequeAlpha = .ChequeAlpha
                ChequeDate = .ChequeDate
                GovtHead = .GovtHead
                GovtSubHead = .GovtSubHead
                RefNo = .RefNo
                RefDesc = .RefDesc
                PartyName = .PartyName
                PassingIndicator = .PassingIndicator
                LoanAdjIndicator = .LoanAdjIndicator
                FriTransIndicator = .FriTransIndicator
                VoucherNumber = .VoucherNumber
                VoucherTakenFrom = .VoucherTakenFrom
                VoucherType = .VoucherType
                ScrollID = .ScrollID
                TDBatchNumber = .TDBatchNumber
                AdviceFlag = .AdviceFlag
                SystemGenerated = .SystemGenerated
                CorrectionInd = .CorrectionInd
                CorrectionTime = .CorrectionTime
                CorrectionOperator = .CorrectionOperator
                CorrectionAuthoriser = .CorrectionAuthoriser
                CorrectionNode = .CorrectionNode
                ValueDate = .ValueDate
                ValueAuto = .ValueAuto
                PrintedInPassBook = .PrintedInPassBook
                LockTrn = .LockTrn
                EntryTime = .EntryTime
                EntryNode = .EntryNode
                AuthorisationTime = .AuthorisationTime
                AuthorisationNode = .AuthorisationNode
                Operator_Renamed = .OperatorID
                Supervisor = .Supervisor
                Authorised = .Authorised
                ChannelID = .ChannelID
                ChannelSubID = .ChannelSubID
                LotNo = .LotNo
                LotDate = .LotDate
                LotMerged = .LotMerged
                RejectCode = .RejectCode

                LoanRecPrinciple = .LoanRecPrinciple
                LoanRecCharges = .LoanRecCharges
                LoanRecPenal = .LoanRecPenal
                LoanRecInterest = .LoanRecInterest

                UtilServiceType = .UtilServiceType
                UtilBillDate = .UtilBillDate
                UtilRefDate = .UtilRefDate
                GovtFromDate = .GovtFromDate
                GovtToDate = .GovtToDate

                FundsTrf = .FundsTrf
                ReturnPattern = .ReturnPattern
                ReturnSubPattern = .ReturnSubPattern
                DeleteFlag = .DeleteFlag
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "setValuesToOwnObject", g_modName)
        End Try
    End Function
#End Region
#Region "Functional Checks"
    ''' <summary>
    ''' Fetches the branch's clearing records for the given posting-credit mode. An empty result is
    ''' returned as Nothing.
    ''' </summary>
    Public Function GetListForUnlockBankBranch(ByVal lngBranchCode As Integer _
                                                , ByVal intForPostingCredit As EnumClass.ClearingPostCreditEnum) As DataTable
        Dim objData As New dClearingTransactions
        Dim dtList As New DataTable
        Try
            objData = New dClearingTransactions
            dtList = objData.GetListForUnlockBankBranch(lngBranchCode, intForPostingCredit)
            If dtList.Rows.Count <> 0 Then Return dtList
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForUnlockBankBranch", g_modName)
        End Try
    End Function

#End Region
#Region "Update"
    ''' <summary>
    ''' For each loan row released from clearing, it may charge interest up to WorkingDate, then
    ''' raises the interest voucher and updates the loan transaction details. It then posts the
    ''' recovered principal, charges, interest and penal. The result is that of the last row's
    ''' update, and an empty table returns False.
    ''' </summary>
    Private Function UpdateLoanFromReleaseClearing(ByRef rsLoan As DataTable, ByRef TransObj As dClearingTransactions, ByVal pInstPaidDate As Object) As Boolean
        Dim objLoanRepSch As New bLoanRepaymentsSchedule
        Try
            objLoanRepSch = New bLoanRepaymentsSchedule
            Dim DueInterestSt As Decimal
            Dim DueInterestLt As Decimal
            Dim RecInterest, RecCharges, RecPenal, RecPrinciple As Decimal
            Dim LoanInstallmentType As Short
            For Each drdr As DataRow In rsLoan.Rows
                ''To Get Loan Installment Type
                ''1 means Double Account Type
                ''2 means Single Account Type
                LoanInstallmentType = GetLoanInstallmentType(CDbl(drdr.Item("AcNo")))
                DueInterestSt = 0
                DueInterestLt = 0
                'accounting interest on each Dr Cr entry
                If drdr.Item("appintattran") = 1 And (drdr.Item("IntOnEMIBasis") = 0 _
                                        Or (drdr.Item("IntOnEMIBasis") = 1 And LoanInstallmentType = 1)) Then
                    ' Interest is charged only when the row has appintattran = 1 and either
                    ' IntOnEMIBasis = 0, or IntOnEMIBasis = 1 with installment type 1.
                    ApplyDebitInterestTillDate(WorkingDate, CDbl(drdr.Item("Acno")), 5, DueInterestSt, DueInterestLt)
                End If
                ' DueInterestSt and DueInterestLt are reset for each row, so a row that skips
                ' accrual passes 0, not the previous row's values.
                GenerateInterestRecPayVoucher(drdr, DueInterestSt, DueInterestLt)
                UpdateTrnLoanDetailsForRecPay(drdr)
                ' A DBNull recovery component is posted as 0, so a row with no split still posts
                ' its amount.
                RecPrinciple = IIf(IsDBNull(drdr.Item("LoanRecPrinciple")), 0, drdr.Item("LoanRecPrinciple"))
                RecPenal = IIf(IsDBNull(drdr.Item("LoanRecPenal")), 0, drdr.Item("LoanRecPenal"))
                RecInterest = IIf(IsDBNull(drdr.Item("LoanRecInterest")), 0, drdr.Item("LoanRecInterest"))
                RecCharges = IIf(IsDBNull(drdr.Item("LoanRecCharges")), 0, drdr.Item("LoanRecCharges"))

                'Transaction unit is "Date+Branch+Account Number+TrnType" as releasing interest can also be done on partially paid amount
                UpdateLoanFromReleaseClearing = TransObj.UpdateLoanTrnFromReleaseClearing(CInt(drdr.Item("BranchCode")), CDbl(drdr.Item("AcNo")), _
                            CDec(drdr.Item("Amount")), RecPrinciple, RecCharges, RecInterest, RecPenal, pInstPaidDate)
            Next
            objLoanRepSch = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLoanFromReleaseClearing", g_modName)
        End Try
    End Function
#End Region
End Class
