' Charge vouchers are built, validated and posted here, and the charge's calculation function is
' resolved before a charge is computed. sSaveDailyTrn posts one amount as a pre-authorised,
' system-generated daily voucher. It returns the assigned scroll, batch and transaction numbers by
' reference so later calls can reuse them. GetFunctionType maps an account and charge number to a
' pattern, a sub-pattern and a calculation function. For periodical runs, IsValid checks the run
' parameters, and TrsfToChgPaidDetails saves the computed rows of rsFinalOutPut as paid details.
' The methods share class state: ErrorStr, ApplyDate, Supervisor, IsCalForPeriodical and the
' cached mPassingLevel.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bChargeCalcARS
    Inherits BusinessCommon
    'Set this variable to the returned string to have a list of error
    'Added Staxapplicable
    Private Function sSaveDailyTrn(ByVal pnDTAmount As Decimal, ByVal pnDTCrDr As Byte, ByVal psParticular As String, ByVal pnAcno As Double, ByVal pnTrnType As Short, ByVal pnBrCode As Integer, ByRef pRefIsBalShort As Boolean, Optional ByRef pScrollId As Integer = 0, Optional ByRef pBatchId As Integer = 0 _
    , Optional ByRef pDailyAuto As Long = 0, Optional ByVal sServiceTaxVoucherInfo As String = "", Optional ByVal mServiceTax As Decimal = 0) As Boolean
        Dim cDailyTrn As bDailyTransactions
        Dim blnVchrSuccess As Boolean
        Dim lnBaseTypeAndRA As Short
        Try
            cDailyTrn = New bDailyTransactions
            ' Cleared first, so a False result only signals a balance shortfall when one of the
            ' validation paths below sets this flag.
            pRefIsBalShort = False
            With cDailyTrn
                ' TrnAuto starts at zero; after a successful insert the generated value is read
                ' back into pDailyAuto.
                .TrnAuto = 0
                .Amount = pnDTAmount
                .CrDr = pnDTCrDr
                .Particulars = psParticular
                .AcNo = pnAcno
                .TrnType = pnTrnType
                .BranchCode = pnBrCode
                ' Receivable-asset accounts get an accounts-receivable voucher and every other
                ' base type gets a transfer voucher, and that choice decides which validation runs
                ' below.
                lnBaseTypeAndRA = .gBaseType(pnAcno)
                If lnBaseTypeAndRA = BaseTypeEnum.btReceivableAsset Then
                    .VoucherType = RAVoucherEnum.rvAccountReceivable
                Else
                    .VoucherType = VoucherTypesEnum.TransferVoucher
                End If
                .VoucherTakenFrom = ModuleTypesEnum.mtCharges
                .TrnDate = ApplyDate
                ' The supervisor is both operator and authoriser and the voucher is marked
                ' authorised and system-generated, so no separate authorisation step follows the
                ' insert.
                .OperatorID = Supervisor
                .EntryNode = NodeID
                .AuthorisationNode = NodeID
                .Supervisor = Supervisor
                .Authorised = 1
                .SystemGenerated = 1
                .DenominationFlag = 1
                .TrnProcessType = TransProcessEnum.tpVchTxn 'Needs to be insert thru tpVchTxn
                .CurrencyAmount = .Amount
                ' ValueDate is copied only when set; on the stored-procedure route below it is
                ' overwritten with the transaction date.
                If Not IsDateNull(ValueDate) Then
                    .ValueDate = ValueDate
                End If
                ' Zero means no scroll or batch yet; when a caller passes back the numbers
                ' returned by an earlier call, later entries go into the same scroll and batch.
                If pScrollId > 0 Then .ScrollID = pScrollId
                If pBatchId > 0 Then .TDBatchNumber = pBatchId
                .blnChargesAtDayEndTime = blnChargesAtDayEndTime
                'Added Staxapplicable
                If blnStaxApplicable = True Then
                    ' Concatenating with an empty string turns a Nothing value into an empty
                    ' string.
                    .ServiceTaxVoucherInfo = sServiceTaxVoucherInfo & ""
                End If
                blnVchrSuccess = False
                If .VoucherType = VoucherTypesEnum.TransferVoucher Then
                    ' A value of -1 marks the passing level as not yet loaded, so it is fetched
                    ' for the supervisor once and reused on later calls.
                    If mPassingLevel = -1 Then
                        mPassingLevel = CInt(gPassingLevel(Supervisor))
                    End If
                    ' Transfer vouchers are checked by IsValidForChargesNew, which may itself set
                    ' pRefIsBalShort; a failure returns False at once and skips the balance-short
                    ' lookup at the end.
                    blnVchrSuccess = IsValidForChargesNew(cDailyTrn, mPassingLevel, pRefIsBalShort)
                    If Not blnVchrSuccess Then
                        sSaveDailyTrn = False
                        Exit Function
                    Else
                        ' Jumps past IsValidForCharges so a transfer voucher is not validated a
                        ' second time; only receivable vouchers reach that call.
                        GoTo GotoUpdateDaily 'work around
                    End If
                End If
                blnVchrSuccess = .IsValidForCharges()
GotoUpdateDaily:
                If blnVchrSuccess = True Then
                    ' With service tax applicable or during day-end charging the voucher goes
                    ' through InsertUpdateRecord; otherwise it goes through InsertThruSP.
                    If blnStaxApplicable = True Or blnChargesAtDayEndTime = True Then
                        .TrnProcessType = TransProcessEnum.tpVchTxn
                        If Not .InsertUpdateRecord(DataUpdateEnum.duForDailyVoucher) Then
                            ' The event carries ErrorStr with the voucher's own error text
                            ' appended.
                            ErrorStr = ErrorStr & .ErrorStr
                            RaiseEvent ErrorProcess(ErrorStr)
                            GoTo ErrLine
                        Else
                            ' The scroll, batch and transaction numbers assigned by the insert are
                            ' handed back to the caller.
                            pScrollId = .ScrollID
                            pBatchId = .TDBatchNumber
                            pDailyAuto = .TrnAuto
                        End If
                        sSaveDailyTrn = True
                    Else
                        'Following condition for ZeroAmtCharges
                        If .Amount <> 0 Then
                            ' A zero amount inserts nothing and leaves the result at its default
                            ' False with no error text; for a non-zero amount, cheque and value
                            ' dates are forced to the transaction date on this route.
                            .ChequeDate = .TrnDate
                            .ValueDate = .TrnDate
                            ' A failure here adds the voucher's error text to ErrorStr without
                            ' raising ErrorProcess, unlike the InsertUpdateRecord route above.
                            If Not InsertThruSP(cDailyTrn) Then
                                ErrorStr = ErrorStr & cDailyTrn.ErrorStr
                                GoTo ErrLine
                            Else
                                pDailyAuto = cDailyTrn.TrnAuto
                                pScrollId = cDailyTrn.ScrollID
                                pBatchId = cDailyTrn.TDBatchNumber
                            End If
                            sSaveDailyTrn = True
                        End If
                    End If
                Else
                    ' Validation failed: the account is reloaded and, for loan, deposit and
                    ' cash-credit accounts only, a failed IsValidForBalanceShort check tells the
                    ' caller the failure was a balance shortfall.
                    If .Accounts.GetRecord(pnAcno, Nothing, 0, 0, True, True) Then
                        If .Accounts.BaseType = BaseTypeEnum.LoanAccounts Or .Accounts.BaseType = BaseTypeEnum.Deposit Or .Accounts.BaseType = BaseTypeEnum.CashCredit Then
                            If Not .IsValidForBalanceShort() Then pRefIsBalShort = True
                        End If
                    End If
                    sSaveDailyTrn = False
                    Exit Function
                End If
            End With
            ' Reached after an insert or a zero-amount skip, leaving the result as set above.
            Exit Function
ErrLine:
            sSaveDailyTrn = False
            Exit Function
        Catch ex As Exception
            ' Any exception is rethrown wrapped by LANVOVEXError with the method and module names.
            Throw LANVOVEXError(ex, "sSaveDailyTrn", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Builds one paid-details row per row of rsFinalOutPut, saves the table through dChargeCalc
    ''' and returns it. The periodical flag is tested inside the loop, so for a non-periodical run
    ''' an empty table is still passed to InsertUpdateRecord and returned.
    ''' </summary>
    Private Function TrsfToChgPaidDetails(ByVal pStDt As Object, ByVal pEndDt As Object) As Object
        Dim cChargeCalc As dChargeCalc
        Dim rsPaidCharges As DataTable
        Dim rsRow1 As DataRow, rsRow2 As DataRow
        Try
            cChargeCalc = New dChargeCalc
            rsPaidCharges = cChargeCalc.GetRsForPaidDetails()
            For Each rsRow1 In rsFinalOutPut.Rows
                If IsCalForPeriodical = 1 Then
                    rsRow2 = rsPaidCharges.NewRow
                    ' Several columns are renamed on the way: ApplAmtType goes to ApplAmtNo,
                    ' FlatCharge to Flat, CalculatedCharges to Calculated, MinCharge and MaxCharge
                    ' to Minimum and Maximum, EffFrom and EffTo to FromDate and ToDate.
                    rsRow2.Item("Acno") = rsRow1.Item("Acno")
                    rsRow2.Item("brGrade") = rsRow1.Item("brGrade")
                    rsRow2.Item("PatternNo") = rsRow1.Item("PatternNo")
                    rsRow2.Item("SubPatternNo") = rsRow1.Item("SubPatternNo")
                    rsRow2.Item("ApplAmtNo") = rsRow1.Item("ApplAmtType")
                    rsRow2.Item("BaseType") = rsRow1.Item("BaseType")
                    rsRow2.Item("Flat") = rsRow1.Item("FlatCharge")
                    rsRow2.Item("Fixed") = rsRow1.Item("Fixed")
                    rsRow2.Item("Calculated") = rsRow1.Item("CalculatedCharges")
                    rsRow2.Item("Minimum") = rsRow1.Item("MinCharge")
                    rsRow2.Item("Maximum") = rsRow1.Item("MaxCharge")
                    rsRow2.Item("FinalApplChg") = rsRow1.Item("FinalApplChg")
                    rsRow2.Item("FromDate") = rsRow1.Item("EffFrom")
                    rsRow2.Item("ToDate") = rsRow1.Item("EffTo")
                    ' Every row is stamped with the run's ApplyDate rather than a value from the
                    ' source row.
                    rsRow2.Item("ApplyDate") = ApplyDate
                    rsPaidCharges.Rows.Add(rsRow2)
                    rsRow2 = Nothing
                End If
            Next
            cChargeCalc.InsertUpdateRecord(rsPaidCharges)
            TrsfToChgPaidDetails = rsPaidCharges
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "TrsfToChgPaidDetails", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Checks the periodical run parameters only; when IsCalForPeriodical is not 1 it returns True
    ''' with ErrorStr cleared. Every check runs instead of stopping at the first failure, so
    ''' ErrorStr collects one message per broken rule and ErrorProcess is raised once with all of
    ''' them.
    ''' </summary>
    Private Function IsValid() As Boolean
        Dim cBr As bBranchMaster
        Try
            cBr = New bBranchMaster
            ErrorStr = ""
            IsValid = True
            If IsCalForPeriodical = 1 Then
                If IsDateNull(Startdate) Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0197")
                End If
                If IsDateNull(EndDate) Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0198")
                End If
                ' IsValid is still True here only when both dates are present, so the order is
                ' compared only then; an end date earlier than the start date adds Msg0199.
                If IsValid Then
                    If CDate(EndDate) < CDate(Startdate) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0199")
                        IsValid = False
                    End If
                End If
                ' Charge numbers and branch codes must be positive; a zero or negative value gets
                ' its own message.
                If StartChargeNo <= 0 Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0200")
                End If
                If EndChargeNo <= 0 Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0201")
                End If
                If StartBranch <= 0 Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0202")
                Else
                    ' A positive branch code must also exist in the branch master; a non-positive
                    ' code skips this lookup.
                    If Not cBr.GetRecord(StartBranch) Then
                        IsValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0203")
                    End If
                End If
                If EndBranch <= 0 Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0204")
                Else
                    If Not cBr.GetRecord(EndBranch) Then
                        IsValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0205")
                    End If
                End If
                If IsDateNull(ApplyDate) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0206")
                    IsValid = False
                End If
            Else
                'Nothing to do
            End If
            If IsValid = False Then
                RaiseEvent ErrorProcess(ErrorStr)
            End If
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Passes the date, branch and account ranges straight to dChargeCalc and returns its table
    ''' unchanged.
    ''' </summary>
    Public Function GetListForChgPaidDtls(ByVal pStartDate As Object, ByVal pEndDate As Object, ByVal pStartBrCode As Integer, ByVal pEndBrCode As Integer, _
    ByVal pStartAcNo As Double, ByVal pEndAcNo As Double) As DataTable
        Dim cChargeCalc As dChargeCalc
        Try
            cChargeCalc = New dChargeCalc
            GetListForChgPaidDtls = cChargeCalc.fGetListForChgPaidDtls(pStartDate, pEndDate, pStartBrCode, pEndBrCode, pStartAcNo, pEndAcNo)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForChgPaidDtls", gModuleName)
        Finally
            cChargeCalc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Looks up the pattern row for the account and charge, settles the sub-pattern, then reads the
    ''' pattern's apply-amount type and base type to choose a calculation function. Pattern,
    ''' sub-pattern and profit-and-loss account numbers are returned by reference, along with the
    ''' apply-amount and base types.
    ''' </summary>
    Public Function GetFunctionType(ByVal pAcNo As Double, ByVal pChargesNo As Short, ByVal pBranchCode As Integer, ByRef pPatNo As String, ByRef pSubPatNo As String, ByRef pPLAcno As Double, Optional ByRef pRefApplyAmtType As Short = 0, Optional ByRef pRefBaseType As Short = 0) As ChgCalFunction
        Dim cAc As bAccountMaster
        Dim cBr As bBranchMaster
        Dim cChgMas As bChargesMaster
        Dim cChargeCalc As dChargeCalc
        Dim rsAcnoBrGradeAcTypeChg As DataTable
        Dim rsPatType As DataTable
        Dim bPatTypeAmt As Object
        Dim vSubPatNo As Object
        Dim lPatTypeApplyAmtType As Short
        Dim lPatTypeBaseType As Short
        Dim lngIsApplicationAmtType As Boolean
        Dim lngIsBaseType As Boolean
        Dim lngCalcBasis As ChgCalcBasisEnum
        Dim lngSinglePeriodOfflineDebitAmount As Single
        Try
            cAc = New bAccountMaster
            cChgMas = New bChargesMaster
            cBr = New bBranchMaster
            cChargeCalc = New dChargeCalc
            ' The pattern row is required; nothing returned or no rows gives chrImpossible and
            ' raises ErrorProcess with Msg0207.
            rsAcnoBrGradeAcTypeChg = cChargeCalc.GetAcNoBrGradeAcTypeChg(pAcNo, pChargesNo, 0, 0, 0)
            If rsAcnoBrGradeAcTypeChg Is Nothing Then
                bPatTypeAmt = 0
                GetFunctionType = ChgCalFunction.chrImpossible
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0207")
                RaiseEvent ErrorProcess(ErrorStr)
                Exit Function
            ElseIf rsAcnoBrGradeAcTypeChg.Rows.Count = 0 Then
                bPatTypeAmt = 0
                GetFunctionType = ChgCalFunction.chrImpossible
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0207")
                RaiseEvent ErrorProcess(ErrorStr)
                Exit Function
            End If
            bPatTypeAmt = rsAcnoBrGradeAcTypeChg.Rows(0).Item("PatternNo")
            ' If the account, the charge master or the account's branch cannot be loaded, the
            ' function exits without assigning a result, so the caller receives the enum's default
            ' value and no message is set.
            If Not cAc.GetRecord(pAcNo, True) Then Exit Function
            If Not cChgMas.GetRecord(pChargesNo) Then Exit Function
            'Function should not proceed...
            If cChgMas.IsApplicable = 0 Then
                ' A non-applicable charge returns chrImpossible with Msg0208 plus a trailing
                ' separator in ErrorStr, but no event is raised.
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0208") & "|"
                GetFunctionType = ChgCalFunction.chrImpossible
                Exit Function
            End If
            If Not cBr.GetRecord(cAc.BranchCode) Then Exit Function
            vSubPatNo = 0
            ' The charge's group code picks which of the account's per-charge sub-pattern fields
            ' applies; a null group code uses the default master sub-pattern, and a code outside 1
            ' to 10 leaves the value at 0.
            If IsDBNull(cChgMas.GroupCode) Then 'Done Since Group Code Defined
                vSubPatNo = vcDefMstSubPatNo
            Else
                If cChgMas.GroupCode = 1 Then
                    vSubPatNo = cAc.ClosingCharges
                ElseIf cChgMas.GroupCode = 2 Then
                    vSubPatNo = cAc.StopPaymentCharges
                ElseIf cChgMas.GroupCode = 3 Then
                    vSubPatNo = cAc.DDIssueCharges
                ElseIf cChgMas.GroupCode = 4 Then
                    vSubPatNo = cAc.OCCCharges
                ElseIf cChgMas.GroupCode = 5 Then
                    vSubPatNo = cAc.ClgReturnCharges
                ElseIf cChgMas.GroupCode = 6 Then
                    vSubPatNo = cAc.ChequeBookIssueCharges
                ElseIf cChgMas.GroupCode = 7 Then
                    vSubPatNo = cAc.StatementCharges
                ElseIf cChgMas.GroupCode = 8 Then
                    vSubPatNo = cAc.BCIssueCharges
                ElseIf cChgMas.GroupCode = 9 Then
                    vSubPatNo = cAc.OBCCharges
                ElseIf cChgMas.GroupCode = 10 Then
                    vSubPatNo = cAc.FolioCharges
                End If
            End If
            ' An empty choice falls back to the caller's pSubPatNo, or to the default when that is
            ' blank; e.g. group code 11 leaves 0, Trim gives "0", and with pSubPatNo blank
            ' vcDefMstSubPatNo is used.
            If IsDBNull(vSubPatNo) OrElse Trim(vSubPatNo) = "" OrElse vSubPatNo = "0" Then
                If Trim(pSubPatNo) = "" Then
                    vSubPatNo = vcDefMstSubPatNo
                Else
                    vSubPatNo = pSubPatNo
                End If
            End If
            pSubPatNo = IIf(IsDBNull(vSubPatNo), "", vSubPatNo)
            ' A null PLAcNo is returned as 0.
            pPLAcno = IIf(IsDBNull(rsAcnoBrGradeAcTypeChg.Rows(0).Item("PLAcNo")), 0, rsAcnoBrGradeAcTypeChg.Rows(0).Item("PLAcNo"))
            ' Fills lPatTypeApplyAmtType and lPatTypeBaseType by reference; no rule row gives
            ' chrImpossible with no message set.
            rsPatType = cChargeCalc.GetPatSubPatTypeRule(bPatTypeAmt, vSubPatNo, lngCalcBasis, lngSinglePeriodOfflineDebitAmount, lPatTypeApplyAmtType, lPatTypeBaseType)
            If rsPatType Is Nothing Then
                GetFunctionType = ChgCalFunction.chrImpossible
                Exit Function
            ElseIf rsPatType.Rows.Count = 0 Then
                GetFunctionType = ChgCalFunction.chrImpossible
                Exit Function
            End If
            pRefApplyAmtType = lPatTypeApplyAmtType
            pRefBaseType = lPatTypeBaseType
            pPatNo = CStr(rsAcnoBrGradeAcTypeChg.Rows(0).Item("PatternNo"))
            ' Apply-amount types 1, 5 and 6 count as application-amount based. Type 7 returns
            ' chrNoOfDebits at once, skipping the base-type and periodical checks. Any other type
            ' counts as not based on the application amount.
            If rsPatType.Rows(0).Item("ApplyAmtType") = 1 Then
                lngIsApplicationAmtType = True
            ElseIf rsPatType.Rows(0).Item("ApplyAmtType") = 5 Then
                lngIsApplicationAmtType = True
            ElseIf rsPatType.Rows(0).Item("ApplyAmtType") = 6 Then

                lngIsApplicationAmtType = True
            ElseIf rsPatType.Rows(0).Item("ApplyAmtType") = 7 Then
                lngIsApplicationAmtType = False
                lngIsBaseType = False
                If pSubPatNo = "" Then pSubPatNo = vcDefMstSubPatNo
                pPatNo = rsAcnoBrGradeAcTypeChg.Rows(0).Item("PatternNo")
                GetFunctionType = ChgCalFunction.chrNoOfDebits
                Exit Function
            Else
                lngIsApplicationAmtType = False
            End If
            'adding value for grouped charges
            If rsPatType.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.chrNoOfDebitsNOrLEQVE Then
                ' Only chrDOrSPLedgerType1_2 and chrOverdrawnAmount mark the pattern as base-type
                ' driven; every other listed value, and any unlisted one, leaves lngIsBaseType
                ' False.
                lngIsBaseType = False
            ElseIf rsPatType.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.chrNoOfCreditsNOrGEQVE Then
                lngIsBaseType = False
            ElseIf rsPatType.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.chrDOrSPLedgerType1_2 Then
                lngIsBaseType = True
            ElseIf rsPatType.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.chrFOrSPLedgerType4_1 Then
                lngIsBaseType = False
            ElseIf rsPatType.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.chrFOrSPLedgerType4_2 Then
                lngIsBaseType = False
            ElseIf rsPatType.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.chrFOrSPLedgerType4_3 Then
                lngIsBaseType = False
            ElseIf rsPatType.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.chrFOrSPLedgerType4_4 Then
                lngIsBaseType = False
            ElseIf rsPatType.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.chrAddressChngOrChqRet Then
                lngIsBaseType = False
            ElseIf rsPatType.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.chrIndividualType Then
                lngIsBaseType = False
            ElseIf rsPatType.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.chrCapLimitExcessAmt Then
                lngIsBaseType = False
            ElseIf rsPatType.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.chrCapLimitExcessCr Then
                lngIsBaseType = False
            ElseIf rsPatType.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.chrNoOfChgTransactions Then
                lngIsBaseType = False
            ElseIf rsPatType.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.chrNoOfOvrLimitNOrGEQVE Then
                lngIsBaseType = False
            ElseIf rsPatType.Rows(0).Item("BaseType") = ChgCalBaseTypeEnum.chrOverdrawnAmount Then
                lngIsBaseType = True
            End If

            ' A periodical charge takes precedence over the two flags; otherwise the pair picks
            ' one of four functions, e.g. apply-amount type 5 with base type chrOverdrawnAmount on
            ' a non-periodical charge gives chrFlatAndADP, while type 2 with the same base type
            ' gives chrFlatAndF.
            If cChgMas.IsPeriodical = "1" Then
                GetFunctionType = ChgCalFunction.PeriodicalCharge
            ElseIf lngIsBaseType And lngIsApplicationAmtType Then
                GetFunctionType = ChgCalFunction.chrFlatAndADP
            ElseIf lngIsBaseType And Not lngIsApplicationAmtType Then
                GetFunctionType = ChgCalFunction.chrFlatAndF
            ElseIf Not lngIsBaseType And lngIsApplicationAmtType Then
                GetFunctionType = ChgCalFunction.chrADPAndLeaveFlat
            ElseIf Not lngIsBaseType And Not lngIsApplicationAmtType Then
                GetFunctionType = ChgCalFunction.chrLeaveFlat
            End If

            ' Applied last, so an apply-amount type whose value equals chrNoOfDebits overrides
            ' every result above, the periodical one included.
            If rsPatType.Rows(0).Item("ApplyAmtType") = ChgCalFunction.chrNoOfDebits Then
                GetFunctionType = ChgCalFunction.chrNoOfDebits
            End If

            GetBaseTypeForPatSubPat(pPatNo, pSubPatNo)

            Exit Function
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetFunctionType", gModuleName)
        Finally
            cAc = Nothing
            cChgMas = Nothing
            cBr = Nothing
            cChargeCalc = Nothing
        End Try
    End Function

End Class
