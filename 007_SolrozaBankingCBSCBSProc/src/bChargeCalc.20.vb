' Part of the charge calculation class: it works out the charge for a pattern and sub-pattern from
' its rule row and slab rows, then adds service tax. It also posts a party-statement charge to the
' party and profit-and-loss accounts, or queues it as a pending charge, and checks deposit
' balances for minimum-balance charges. It records accounts whose clear balance falls to zero
' after a charge and passes period queries through to CBSData.dChargeCalc. The posting method
' shares class-level state: rsFinalOutPut gets one row per call, rsPendingChg collects pending
' entries, and vlngPendingAuto holds the next pending-charge number.
Imports System
Imports System.Data
Imports System.Math
Partial Public Class bChargeCalc
    Inherits BusinessCommon
#Region "Class Level Variable Declaration"
#End Region

#Region "Actuall Business Function"
    'Function Name      : GetChgForPatSubPat_ValueFinder
    'Return Type        : Decimal
    Public Function GetChgForPatSubPat_ValueFinder(ByVal pChargesNo As Integer, ByVal pPatternNo As String, _
   ByVal pSubPatternNo As String, ByRef pRetPLAcno As Double, Optional ByRef pSlabValue As Object = 0, _
 Optional ByRef pBlockValue As Object = 0, Optional ByRef pBranchCode As Integer = 0, Optional ByRef pGetFixednFlatOnly As Boolean = False, Optional ByRef pGetForAcTypeZero As Boolean = False, Optional ByRef pDefChg_CommAmt As Decimal = 0, Optional ByRef pOutServiceTax As Decimal = 0, Optional ByRef pOutServiceTaxInfo As String = "", Optional ByRef pOutServiceTaxVouchInfo As String = "", _
  Optional ByRef StopCharges As Decimal = 0, Optional ByRef pServiceTaxApplicable As Boolean = False, Optional ByVal pNoofBook As Integer = Nothing) As Decimal
        ' Returns the charge plus service tax. The rule row decides exemption and slab handling,
        ' the slab row picked by pSlabValue supplies flat, per-unit, block, percentage, fixed,
        ' minimum and maximum figures, and several ByRef arguments carry tax details and
        ' StopCharges back to the caller.
        Dim mChgAmt As Decimal
        Dim rPatSubPat As DataTable
        Dim rSlab As DataRow
        Dim rRuleSet As DataTable
        Dim fyslab As Short, TYSlab As Short
        Dim mSlabOrBlock As Enums.EnumClass.ChgCalcBasisEnum
        Dim mRSCount As Integer
        Dim mSlabCount As Short
        Dim mSlabFree As Single
        Dim mCalcAmt As Object
        Dim ServTax As Decimal

        Dim mSlabFinalValue As Object
        Dim mCurrDate As Object
        Dim mApplySlabRate As Boolean = False
        Dim mFixedCalc As Boolean
        Dim dchgcalc As CBSData.dChargeCalc
        Try
            ' The working date is used twice: fFindSlabOnAmt gets it as its second argument, and
            ' the service tax lookup gets it as the charge date.
            mCurrDate = FetchWorkingDate(0)
            mSlabFinalValue = mCurrDate
            dchgcalc = New CBSData.dChargeCalc

            rRuleSet = dchgcalc.GetPatSubPatTypeRule(pPatternNo, pSubPatternNo, mSlabOrBlock, mSlabFree, fyslab, TYSlab)

            ' When no rule exists, the error text goes into ErrorStr and 0 is returned, so callers
            ' cannot tell a missing rule from a zero charge without checking ErrorStr.
            If rRuleSet Is Nothing OrElse rRuleSet.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0209")
                Return 0
            Else
                ' An exempted pattern returns 0 at once, before slabs or service tax are looked
                ' at.
                If Not IsDBNull(rRuleSet.Rows(0).Item("Exempted")) Then
                    If rRuleSet.Rows(0).Item("Exempted") = 1 Then Return 0
                End If

            End If

            rPatSubPat = dchgcalc.GetPatSubPatSlabs(pPatternNo, pSubPatternNo)
            If rPatSubPat Is Nothing OrElse rPatSubPat.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0210")
                Return 0
            End If
            ' ApplyAmtType 1 or 5 sets mApplySlabRate, which skips the slab lookup and block count
            ' below. mSlabCount then stays 0, so the amount can only come from pDefChg_CommAmt.
            ' Types 6, 7 and any other value go through slab selection.
            If rRuleSet.Rows(0).Item("ApplyAmtType") = 1 Then
                mApplySlabRate = True
            ElseIf rRuleSet.Rows(0).Item("ApplyAmtType") = 5 Then
                mApplySlabRate = True
            ElseIf rRuleSet.Rows(0).Item("ApplyAmtType") = 6 Then
                mApplySlabRate = False
            ElseIf rRuleSet.Rows(0).Item("ApplyAmtType") = 7 Then
                mApplySlabRate = False
                mFixedCalc = False
                mSlabCount = fFindSlabOnAmt(pSlabValue, mSlabFinalValue, rPatSubPat, True)
            Else
                mApplySlabRate = False
            End If
            ' fFindSlabOnAmt returns a 1-based slab position. A result of -1 jumps straight to
            ' rounding and service tax with a charge of 0.
            If Not mApplySlabRate AndAlso Not IsNothing(pSlabValue) Then
                mSlabCount = fFindSlabOnAmt(pSlabValue, mSlabFinalValue, rPatSubPat, True)
                If mSlabCount = -1 Then GoTo A
                rSlab = rPatSubPat.Rows(mSlabCount - 1)
            End If
            ' With no separate block value, the slab value itself is used as the count of units or
            ' blocks.
            If Not mApplySlabRate Then
                If pBlockValue = 0 Then pBlockValue = pSlabValue
                mRSCount = pBlockValue
            End If
            If mSlabCount > 0 Then

                rSlab = rPatSubPat.Rows(mSlabCount - 1)
                ' A positive Flat amount wins over every other slab setting. When pNoofBook is
                ' non-zero it is multiplied in, so Flat 50 with 3 books gives 150.
                If Not IsDBNull(rSlab.Item("Flat")) AndAlso rSlab.Item("Flat") > 0 Then 'if type of charges is flat
                    If pNoofBook <> Nothing Then
                        mChgAmt = pNoofBook * rSlab.Item("Flat")
                    Else
                        mChgAmt = rSlab.Item("Flat")
                    End If

                Else
                    'If charges is not flat....
                    If rSlab.Item("BlockNo") > 0 Then 'if no.of blocks exists
                        ' Block count less free blocks. For example, 25 units with BlockNo 10 and
                        ' Free 1 gives 2.5 - 1 = 1.5 chargeable blocks.
                        mCalcAmt = (mRSCount / rSlab.Item("BlockNo")) - IIf(IsDBNull(rSlab.Item("Free")), 0, rSlab.Item("Free"))
                        'No free units for every block
                        'Add Free Unit for free initial blocks
                    Else
                        mCalcAmt = mRSCount
                        mCalcAmt = mCalcAmt - IIf(IsDBNull(rSlab.Item("Free")), 0, rSlab.Item("Free"))
                    End If
                    ' The per-unit amount uses the raw count, not the count less free units. It
                    ' can still be replaced by the block or percentage result below when mCalcAmt
                    ' is positive.
                    If rSlab.Item("PerUnitCharge") > 0 Then  'If charges is per Unit then
                        If pNoofBook <> Nothing Then
                            mChgAmt = pNoofBook * mRSCount * IIf(IsDBNull(rSlab.Item("PerUnitCharge")), 0, rSlab.Item("PerUnitCharge"))
                        Else
                            mChgAmt = mRSCount * IIf(IsDBNull(rSlab.Item("PerUnitCharge")), 0, rSlab.Item("PerUnitCharge"))
                        End If

                    End If
                    ' Fixed, minimum and maximum are applied only when something is left after
                    ' free units, unless the caller forces it with pGetFixednFlatOnly.
                    If mCalcAmt > 0 Or pGetFixednFlatOnly Then 'If charges is fixed and flat
                        If IsDBNull(rSlab.Item("Percentage")) OrElse rSlab.Item("Percentage") <= 0 Then
                            If rSlab.Item("BlockNo") > 0 Then
                                mChgAmt = mCalcAmt * IIf(IsDBNull(rSlab.Item("BlockCharge")), 0, rSlab.Item("BlockCharge"))
                            End If
                        Else
                            ' Percentage of the chargeable amount. For example, 10000 with no
                            ' blocks, no free units and 2 percent gives 200; a Maximum of 150 then
                            ' caps it at 150.
                            mChgAmt = (mCalcAmt * rSlab.Item("Percentage")) / 100
                        End If
                        mChgAmt = mChgAmt + rSlab.Item("Fixed")
                        ' A zero Minimum or Maximum means no limit. Only one of the two limits is
                        ' checked, because the maximum sits in the ElseIf.
                        If mChgAmt < rSlab.Item("Minimum") Then
                            If rSlab.Item("Minimum") > 0 Then mChgAmt = rSlab.Item("Minimum")
                        ElseIf mChgAmt > rSlab.Item("Maximum") Then
                            If rSlab.Item("Maximum") > 0 Then mChgAmt = rSlab.Item("Maximum")
                        End If
                    End If
                End If
            End If
A:
            ' Rounding happens before the override, so a positive pDefChg_CommAmt replaces the
            ' calculated charge unrounded.
            If mChgAmt > 0 Then mChgAmt = AmountRoundOff(mChgAmt, 1, False)
            If pDefChg_CommAmt > 0 Then mChgAmt = pDefChg_CommAmt
            'Service Tax calculation
            ServTax = GetServiceTaxApplicable(pChargesNo, pRetPLAcno, pPatternNo, pSubPatternNo, mCurrDate, mChgAmt, 0, pOutServiceTaxInfo, pOutServiceTaxVouchInfo, pServiceTaxApplicable, 0, 0)
            pOutServiceTax = ServTax
            'Service Tax Applicable calculation finish here
            mChgAmt = mChgAmt + ServTax
            If mChgAmt > 0 Then
                Dim roundChgAmount As Decimal = AmountRoundOff(mChgAmt, 1, False)
                ' StopCharges is the rounded total including tax, multiplied by pSlabValue.
                StopCharges = roundChgAmount * pSlabValue
            End If
        Catch ex As Exception
            ' Every failure is rethrown wrapped by LANVOVEXError with the method name, so ErrorStr
            ' is set only for the missing rule and missing slab cases.
            Throw LANVOVEXError(ex, "GetChgForPatSubPat_ValueFinder", gModuleName)
        Finally
            dchgcalc = Nothing
            rPatSubPat = Nothing
            rSlab = Nothing
            rRuleSet = Nothing
        End Try
        Return mChgAmt
    End Function
    'end of function GetChgForPatSubPat_ValueFinder
    Private Sub AddToLog(ByVal pFunctionName As String, ByVal pQuery As String)
        Try
            Exit Sub

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddToLog", gModuleName)
        End Try
    End Sub

    'Function Name      : CheckFDBalanceForMinimumBalanceCharges
    'Arguments          : Account Number
    'Return Type        : Boolean
    Private Function CheckFDBalanceForMinimumBalanceCharges(ByVal mAcno As Double) As Boolean
        Try
            ' We need to check whether bank deduct balance charges from Saving Account. If yes, then we need to 
            ' just find out whether customer has any FD. Only thing we are checking is that 
            ' Whether Customer has any FD which is atleast more than charges. If yes, then we will not deduct
            ' charges for account which is below the recquired balance.
            Dim DBAcCmn As CBSData.DataCommon
            Dim DBAccType As CBSData.dAccountTypeBr
            Dim vBranchCode As Integer
            Dim vCurrency As String
            Dim vAcType As Short
            Dim bAccountTypeBr As New bAccountTypeBr
            Dim rs As DataTable
            Dim vCustomerNumber As Integer

            ' Branch, currency and account type come from the account number and pick the account
            ' type's branch-level settings.
            vBranchCode = gBranchCode(mAcno)
            vCurrency = gAcCurrency(mAcno)
            vAcType = Me(mAcno)

            ' If the settings record is missing or CheckTDBalForChg is off, control reaches End
            ' Function and the function returns False.
            If bAccountTypeBr.GetRecord(vAcType, vBranchCode, vCurrency, True) Then
                If bAccountTypeBr.CheckTDBalForChg = True Then
                    ' Get Customer Number
                    DBAcCmn = New CBSData.DataCommon
                    vCustomerNumber = gCustomerID(mAcno)
                    ' Looks for any deposit of the customer whose remaining amount (deposit amount
                    ' less part withdrawals) is above TDBalanceForMinBal. One such deposit is
                    ' enough to return True.
                    rs = DBAcCmn.OpenDataTable("select " & CBSData.dbHelper.GetFieldNames("accounts", "a") & " from depositmaster d,accounts a where a.acno = d.acno and (d.Depositamount - d.partwithdrawal)> " & bAccountTypeBr.TDBalanceForMinBal & " and a.customernumber = " & vCustomerNumber, rs, "", True)
                    ' Check Whether Any Entry Exists in DepositMaster where the balance is more than the 
                    ' Sufficient amount,
                    If rs.Rows.Count > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckFDBalanceForMinimumBalanceCharges", gModuleName)
        End Try

    End Function


    'Function Name      : ApplyChargesForPartystatement
    'Arguments          : Branchcode, PartyAcNo, PL_AcNo, ChgAmt, ChargeNo, ChargeDesc
    'Return Type        : Boolean
    Public Function ApplyChargesForPartystatement(ByVal pBranchCode As Integer, ByVal pPartyAcNo As Double, ByVal pPLAcNo As Double, _
                                              ByVal pChgAmt As Decimal, ByVal pChargeNo As Integer, _
                                              ByVal pChargeDesc As String, Optional ByVal pCheckBalance As Boolean = False) As Boolean
        Dim pendingcharges As CBSData.dPendingCharges
        Dim chgcalc As CBSData.dChargeCalc
        Try
            Dim mvarSUCCESS As Boolean
            Dim mvarCOMMENT As String
            Dim mvarENT_SER, mvarBRANCH_CODE As Integer
            Dim mvartranno As Long
            Dim mvarCONTROL_AC_TYPE As Integer

            ' The result starts as True and becomes False only when the profit-and-loss posting
            ' fails.
            ApplyChargesForPartystatement = True
            vlngPendingAuto = 0

            pendingcharges = New CBSData.dPendingCharges
            ' The next pending-charge number is taken before any posting, so it is set even when
            ' the charge posts directly.
            vlngPendingAuto = pendingcharges.GetNextAutoForPendingCharges()
            pendingcharges = Nothing

            chgcalc = New CBSData.dChargeCalc
            ' rsPendingChg is reloaded on each call. AddRecToPendingCharges adds to it, and it is
            ' saved at the end of this method.
            rsPendingChg = chgcalc.GetPendingRs

            ' The charge is also added as a row to the class-level rsFinalOutPut table, whatever
            ' happens to the posting.
            Dim rsRowToInsert As DataRow = rsFinalOutPut.NewRow
            rsRowToInsert("Acno") = pPartyAcNo
            rsRowToInsert("FinalApplChg") = pChgAmt
            rsRowToInsert("ChargesNo") = pChargeNo
            rsRowToInsert("PLAcNo") = pPLAcNo

            rsFinalOutPut.Rows.Add(rsRowToInsert)

            ' The party-side narration is cut to 100 characters. The PL-side narration below uses
            ' the full description plus the party account.
            mvarCOMMENT = Left(pChargeDesc, 100)
            mvarBRANCH_CODE = pBranchCode
            If pCheckBalance Then   'Check for Insufficient Balance only for Charges
                ' The comparison is strict: a charge equal to the balance is not posted now and
                ' goes to pending charges.
                If pChgAmt < GetAccountBalance(rsRowToInsert("AcNo")) Then
                    ' The party account gets transaction type 6 first. Only if that succeeds does
                    ' the PL account get type 3 for the same amount.
                    If sSaveDailyTrn(pChgAmt, 6, mvarCOMMENT, pPartyAcNo, 15, mvarBRANCH_CODE, _
                                       mvarSUCCESS, mvarENT_SER, mvarCONTROL_AC_TYPE, mvartranno, "", 0) Then
                        If pPLAcNo > 0 Then 'If control account is found for the account
                            mvarCOMMENT = pChargeDesc & " For A/c " & pPartyAcNo
                            If sSaveDailyTrn(pChgAmt, 3, mvarCOMMENT, pPLAcNo, 15, _
                                        mvarBRANCH_CODE, mvarSUCCESS, mvarENT_SER, mvarCONTROL_AC_TYPE, 0, "", 0) Then
                            Else
                                ' When the PL posting fails, the method exits before
                                ' InsertUpdateRecord, so pending rows added in this call are not
                                ' saved.
                                ApplyChargesForPartystatement = False
                                Exit Function
                            End If
                        End If
                    Else
                        ' A failed party posting is queued as pending only when sSaveDailyTrn
                        ' still reported mvarSUCCESS. Otherwise the charge is neither posted nor
                        ' queued.
                        If mvarSUCCESS = True Then
                            AddRecToPendingCharges(mvarBRANCH_CODE, rsRowToInsert)
                        End If
                    End If
                Else
                    AddRecToPendingCharges(mvarBRANCH_CODE, rsRowToInsert)
                End If
            Else
                ' Without the balance check the same two postings are made from the row's values,
                ' and 0 is passed where the checked branch passes mvartranno.
                If sSaveDailyTrn(rsRowToInsert("FinalApplChg"), 6, mvarCOMMENT, rsRowToInsert("Acno"), 15, mvarBRANCH_CODE, _
                                   mvarSUCCESS, mvarENT_SER, mvarCONTROL_AC_TYPE, 0, "", 0) Then
                    If rsRowToInsert("PLAcNo") > 0 Then 'If control account is found for the account
                        mvarCOMMENT = pChargeDesc & " For A/c " & pPartyAcNo
                        If sSaveDailyTrn(rsRowToInsert("FinalApplChg"), 3, mvarCOMMENT, rsRowToInsert("PLAcNo"), 15, _
                                    mvarBRANCH_CODE, mvarSUCCESS, mvarENT_SER, mvarCONTROL_AC_TYPE, 0, "", 0) Then
                        Else
                            ApplyChargesForPartystatement = False
                            Exit Function
                        End If
                    End If
                Else
                    If mvarSUCCESS = True Then
                        AddRecToPendingCharges(mvarBRANCH_CODE, rsRowToInsert)
                    End If
                End If
            End If


            ' Saves the pending-charges table, including any row added above.
            chgcalc.InsertUpdateRecord(rsPendingChg)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyChargesForPartystatement", gModuleName)
        Finally
            pendingcharges = Nothing
            chgcalc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Thin wrapper around the data-layer query, rethrowing errors through LANVOVEXError.
    ''' GetBrokerageForPeriod and GetGovtBondDepositForPeriod below follow the same pattern.
    ''' </summary>
    Public Function GetAgentWiseCollectionForPeriod(ByVal pAgent As Integer, ByVal pBranchCode As Integer, ByVal pfromDate As Object, ByVal pToDate As Object) As DataTable
        Try
            Dim chgcalc As New CBSData.dChargeCalc
            GetAgentWiseCollectionForPeriod = chgcalc.GetAgentWiseCollectionForPeriod(pAgent, pBranchCode, pfromDate, pToDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAgentWiseCollectionForPeriod", gModuleName)
        Finally
        End Try
    End Function

    Public Function GetBrokerageForPeriod(ByVal pAgent As Integer, ByVal pBranchCode As Integer, ByVal pfromDate As Object, ByVal pToDate As Object) As DataTable
        Try
            Dim chgcalc As New CBSData.dChargeCalc
            GetBrokerageForPeriod = chgcalc.GetBrokerageForPeriod(pAgent, pBranchCode, pfromDate, pToDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBrokerageForPeriod", gModuleName)
        Finally
        End Try
    End Function
    Public Function GetGovtBondDepositForPeriod(ByVal pBranchCode As Integer, ByVal pfromDate As Object, ByVal pToDate As Object) As DataTable
        Try
            Dim chgcalc As New CBSData.dChargeCalc
            GetGovtBondDepositForPeriod = chgcalc.GetGovtBondDepositForPeriod(pBranchCode, pfromDate, pToDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGovtBondDepositForPeriod", gModuleName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Records a charge that brought the account's clear balance from above 0.1 down below 0.1, so
    ''' it can be followed up later. Every path that does not throw returns False.
    ''' </summary>
    Private Function sChargesApplayAcWithZeroBal(ByVal pAcno As Double, ByVal pChargeNo As Integer, ByVal pChargeAmt As Decimal, ByVal pOldClearBal As Decimal) As Boolean
        Try
            Dim mAcno As Long
            Dim ChgZeroBal As New bChgAppAcWithZeroBal
            Dim acnobrgradeactchg As CBSData.dChargeCalc
            Dim acmst As CBSData.dAccountMaster
            Dim acSource As CBSData.dAccounts
            Dim rsAC, rs1, rssource As DataTable

            acnobrgradeactchg = New CBSData.dChargeCalc
            acmst = New CBSData.dAccountMaster
            acSource = New CBSData.dAccounts

            ' The charge setup row for this account and charge gives the pattern number stored
            ' with the record.
            rs1 = acnobrgradeactchg.GetAcNoBrGradeAcTypeChg(pAcno, pChargeNo, 0, 0, 0)
            ' The account number is converted to Long before the record lookups and copied back,
            ' so pAcno holds the whole-number value from here on.
            mAcno = pAcno
            rsAC = acmst.GetRecord(mAcno, "")
            pAcno = mAcno
            rssource = acSource.GetRecord(mAcno, "")
            ' Accounts whose source record has BaseType 4 are left out; the function exits with
            ' False.
            If Not rssource Is Nothing AndAlso rssource.Rows.Count > 0 Then
                If rssource.Rows(0).Item("BaseType") = 4 Then Exit Function
            End If
            If rsAC.Rows.Count > 0 Then
                ' pOldClearBal is the balance before the charge and ClearBalance the balance now.
                ' For example, an old balance of 40 and a new one of 0 is recorded; an old balance
                ' of 0 is not.
                If rsAC.Rows(0).Item("ClearBalance") < 0.1 And Convert.ToDouble(pOldClearBal) > 0.1 Then
                    With ChgZeroBal
                        .Acno = pAcno
                        .ChargesAmount = pChargeAmt
                        .ChargesNo = pChargeNo
                        If rs1.Rows.Count > 0 Then
                            ' A null pattern is stored as "0". When there is no setup row,
                            ' ChargesPattern is not set here.
                            .ChargesPattern = IIf(IsDBNull(rs1.Rows(0).Item("PatternNo")), "0", rs1.Rows(0).Item("PatternNo"))
                        End If
                        .ChargesApplyDate = ApplyDate
                        .OPR = Operator1
                        .EntryNode = NodeID
                        .EntryDate = Now
                        .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                        sChargesApplayAcWithZeroBal = False
                    End With

                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sChargesApplayAcWithZeroBal", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Counts cheque deposits on the account between the two dates through the data layer,
    ''' rethrowing errors through LANVOVEXError.
    ''' </summary>
    Private Function FindNoOfChequeDeposit(ByVal pAcNo As Double, ByVal pStDt As Object, ByVal pEndDt As Object) As Integer
        Dim dChgCalc As CBSData.dChargeCalc
        Try
            dChgCalc = New CBSData.dChargeCalc
            FindNoOfChequeDeposit = dChgCalc.FindNoOfChequeDeposit(pAcNo, pStDt, pEndDt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindNoOfChequeDeposit", gModuleName)
        Finally
            dChgCalc = Nothing
        End Try
    End Function

#End Region


End Class
