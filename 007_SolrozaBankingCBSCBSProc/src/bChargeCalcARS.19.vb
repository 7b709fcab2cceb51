' Computes the charge amount for a charge pattern and sub-pattern from its slab table, posts a
' charge to a party account, and logs accounts that a charge drives to a near-zero balance. Most
' data access goes through dChargeCalc and other data classes, and each method rethrows errors
' through LANVOVEXError with its own name and gModuleName. The posting method depends on
' class-level state shared across the partial class. rsFinalOutPut must already exist before the
' method adds its row, and the method sets rsPendingChg and vlngPendingAuto before any
' AddRecToPendingCharges call. Thin wrappers return agent collections, brokerage, government bond
' deposits and cheque deposit counts for a period.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Imports Solroza.Banking.CBS.CBSData


Partial Public Class bChargeCalcARS
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns the charge for one slab value under a pattern and sub-pattern, with service tax
    ''' added. Service tax also comes back through pOutServiceTax and its info strings, and
    ''' StopCharges is set to the rounded total times pSlabValue. A missing rule or slab table
    ''' returns 0 and sets ErrorStr. An exempted rule returns 0 without setting ErrorStr. Both of
    ''' these exits skip the service tax step.
    ''' </summary>
    Public Function GetChgForPatSubPat_ValueFinder(ByVal pChargesNo As Integer, ByVal pPatternNo As String, ByVal pSubPatternNo As String, ByRef pRetPLAcno As Double, Optional ByRef pSlabValue As Object = 0, Optional ByRef pBlockValue As Object = 0, Optional ByRef pBranchCode As Integer = 0, Optional ByRef pGetFixednFlatOnly As Boolean = False, Optional ByRef pGetForAcTypeZero As Boolean = False, Optional ByRef pDefChg_CommAmt As Decimal = 0, Optional ByRef pOutServiceTax As Decimal = 0, Optional ByRef pOutServiceTaxInfo As String = "", Optional ByRef pOutServiceTaxVouchInfo As String = "", Optional ByRef StopCharges As Decimal = 0, Optional ByRef pServiceTaxApplicable As Boolean = False, Optional ByVal pNoofBook As Integer = 0) As Decimal

        Dim dChgCalc As dChargeCalc

        Dim rsSubPat As DataTable
        Dim rsSlabs As DataTable
        Dim rsChgAcList As DataTable

        Dim lvarChgRate As Single
        Dim lvarOperator1 As Short
        Dim lvarOperator2 As Short

        Dim lvarLastTransDate As Object
        Dim lvarLimitDate As Object
        Dim lvarBlockValue As Integer
        Dim lSlabNo As Short

        Dim lvarChgAmount As Decimal
        Dim lvarNoOfBooks As Object

        Dim lvarPatSubPatTypeRuleSelected As Boolean = False
        Dim lvarProgWOffSelected As Boolean
        Dim lvarSP As Object
        Dim lvarSubP As Object

        Dim DrSlab As DataRow

        Dim lvarChgTypeBasis As ChgCalcBasisEnum

        Try
            lvarSP = pPatternNo
            lvarSubP = pSubPatternNo
            ' The working date serves both as the limit date for slab lookup and as the
            ' transaction date passed to the service tax calculation.
            lvarLastTransDate = FetchWorkingDate(0)
            lvarLimitDate = lvarLastTransDate
            dChgCalc = New dChargeCalc()

            rsSubPat = dChgCalc.GetPatSubPatTypeRule(lvarSP, CStr(lvarSubP), lvarChgTypeBasis, lvarChgRate, lvarOperator1, lvarOperator2)

            If rsSubPat Is Nothing OrElse rsSubPat.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0209")
                GetChgForPatSubPat_ValueFinder = 0
                Exit Function
            End If

            ' An Exempted value of 1 ends the call with 0 before the slabs are read; a null
            ' Exempted value means the rule is not exempt.
            If IsDBNull(rsSubPat.Rows(0).Item("Exempted")) = False Then
                If rsSubPat.Rows(0).Item("Exempted") = 1 Then
                    GetChgForPatSubPat_ValueFinder = 0
                    Exit Function
                End If
            End If
            rsSlabs = dChgCalc.GetPatSubPatSlabs(lvarSP, pSubPatternNo)
            If rsSlabs Is Nothing OrElse rsSlabs.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0210")
                GetChgForPatSubPat_ValueFinder = 0
                Exit Function
            End If


            ' The two fixed-amount types mark the rule as selected, so no slab is looked up and
            ' lSlabNo stays 0. Slab types and unknown types leave it unselected.
            If rsSubPat.Rows(0).Item("ApplyAmtType") = ChgApplyAmtTypeEnum.FixedAmount Then
                lvarPatSubPatTypeRuleSelected = True
            ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = ChgApplyAmtTypeEnum.FixedAmtWithTurnOver Then
                lvarPatSubPatTypeRuleSelected = True '13-06-2014
            ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = ChgApplyAmtTypeEnum.Slab Then
                lvarPatSubPatTypeRuleSelected = False
            ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = ChgApplyAmtTypeEnum.SlabWithProgWOff Then
                lvarPatSubPatTypeRuleSelected = False
                lvarProgWOffSelected = False
                lSlabNo = fFindSlabOnAmt(pSlabValue, lvarLimitDate, rsSlabs, True)
            Else
                lvarPatSubPatTypeRuleSelected = False
            End If


            '23-12-2013
            If lvarPatSubPatTypeRuleSelected = False Then
                ' fFindSlabOnAmt returns a 1-based slab number or -1. On -1 the jump to getdef
                ' leaves the result at 0, so only pDefChg_CommAmt or service tax can make it
                ' non-zero.
                If Not Information.IsNothing(pSlabValue) Then
                    lSlabNo = fFindSlabOnAmt(pSlabValue, lvarLimitDate, rsSlabs, True)
                    If lSlabNo = -1 Then
                        GoTo getdef
                    End If
                    DrSlab = rsSlabs.Rows(lSlabNo - 1)
                End If
            End If
            If lvarPatSubPatTypeRuleSelected = False Then
                ' A zero block value falls back to the slab value, so callers that pass only
                ' pSlabValue still get unit counts.
                If pBlockValue = 0 Then pBlockValue = pSlabValue
                lvarBlockValue = pBlockValue
            End If

            ' This block runs only when a slab was found; for the fixed-amount types lSlabNo is 0
            ' and it is skipped.
            If lSlabNo > 0 Then
                DrSlab = rsSlabs.Rows(lSlabNo - 1)
                ' A positive Flat amount wins over every other column and skips Fixed, Minimum and
                ' Maximum. Example: Flat 15 with pNoofBook 3 gives 45.
                If IsDBNull(DrSlab("Flat")) = False AndAlso DrSlab("Flat") > 0 Then
                    If pNoofBook Then
                        GetChgForPatSubPat_ValueFinder = pNoofBook * DrSlab("Flat")
                    Else
                        GetChgForPatSubPat_ValueFinder = DrSlab("Flat")
                    End If
                Else
                    ' Chargeable units are the block value divided by BlockNo, less the Free
                    ' units. Example: block value 25, BlockNo 10, Free 1 gives 2.5 - 1 = 1.5. With
                    ' BlockNo 0 the block value itself is used, less Free.
                    If DrSlab("BlockNo") > 0 Then
                        lvarNoOfBooks = lvarBlockValue / DrSlab("BlockNo")
                        lvarNoOfBooks = lvarNoOfBooks - IIf(IsDBNull(DrSlab("Free")), 0, DrSlab("Free"))
                    Else
                        lvarNoOfBooks = lvarBlockValue
                        lvarNoOfBooks = lvarNoOfBooks - IIf(IsDBNull(DrSlab("Free")), 0, DrSlab("Free"))
                    End If

                    ' A per-unit charge is taken on the full block value, so free units are not
                    ' deducted from it. Example: value 10 at 5 per unit gives 50, times
                    ' pNoofBook when that is non-zero.
                    If DrSlab("PerUnitCharge") > 0 Then
                        If pNoofBook Then
                            GetChgForPatSubPat_ValueFinder = pNoofBook * lvarBlockValue * IIf(IsDBNull(DrSlab("PerUnitCharge")), 0, DrSlab("PerUnitCharge"))
                        Else
                            GetChgForPatSubPat_ValueFinder = lvarBlockValue * IIf(IsDBNull(DrSlab("PerUnitCharge")), 0, DrSlab("PerUnitCharge"))
                        End If
                    End If

                    ' pGetFixednFlatOnly enters this step even when no units remain, so Fixed and
                    ' the Minimum still apply to a zero or negative count.
                    If lvarNoOfBooks > 0 Or pGetFixednFlatOnly Then

                        ' With no positive percentage, BlockCharge per unit replaces any per-unit
                        ' result when BlockNo is positive. Otherwise the per-unit result is kept
                        ' and only Fixed and the limits are applied to it.
                        If IsDBNull(DrSlab("Percentage")) = True OrElse DrSlab("Percentage") <= 0 Then
                            If DrSlab("BlockNo") > 0 Then
                                GetChgForPatSubPat_ValueFinder = lvarNoOfBooks * IIf(IsDBNull(DrSlab("BlockCharge")), 0, DrSlab("BlockCharge"))
                            End If
                        Else
                            ' Percentage is taken on the unit count. Example: block value 10000,
                            ' BlockNo 0, Free 0, Percentage 2 gives 200.
                            GetChgForPatSubPat_ValueFinder = (lvarNoOfBooks * DrSlab("Percentage")) / 100
                        End If
                        GetChgForPatSubPat_ValueFinder = GetChgForPatSubPat_ValueFinder + DrSlab("Fixed")
                        ' A Minimum or Maximum of zero or less means no limit on that side.
                        ' Example: 1.5 units at BlockCharge 20 plus Fixed 5 gives 35, which a
                        ' Minimum of 50 raises to 50.
                        If GetChgForPatSubPat_ValueFinder < DrSlab("Minimum") Then
                            If DrSlab("Minimum") > 0 Then GetChgForPatSubPat_ValueFinder = DrSlab("Minimum")
                        ElseIf GetChgForPatSubPat_ValueFinder > DrSlab("Maximum") Then
                            If DrSlab("Maximum") > 0 Then GetChgForPatSubPat_ValueFinder = DrSlab("Maximum")
                        End If
                    End If

                End If

            End If
getdef:
            ' Only positive amounts are rounded, so a zero result from any earlier exit stays
            ' zero.
            If GetChgForPatSubPat_ValueFinder > 0 Then
                GetChgForPatSubPat_ValueFinder = AmountRoundOff(GetChgForPatSubPat_ValueFinder, 1, False)
            End If


            ' A positive pDefChg_CommAmt replaces whatever the slabs produced, including a zero
            ' from a missing slab.
            If pDefChg_CommAmt > 0 Then GetChgForPatSubPat_ValueFinder = pDefChg_CommAmt

            '******SERVICE TAX ADDED
            '31-01-2011
            pOutServiceTax = GetServiceTaxApplicable(pChargesNo, pRetPLAcno, pPatternNo, pSubPatternNo, lvarLastTransDate, GetChgForPatSubPat_ValueFinder, 0, pOutServiceTaxInfo, pOutServiceTaxVouchInfo, pServiceTaxApplicable, 0, 0)
            ' Service tax is computed on the rounded or overridden charge, then added to it. The
            ' sum is rounded again only for StopCharges; the returned value is not rounded a
            ' second time.
            GetChgForPatSubPat_ValueFinder = GetChgForPatSubPat_ValueFinder + pOutServiceTax
            If GetChgForPatSubPat_ValueFinder > 0 Then
                lvarChgAmount = AmountRoundOff(GetChgForPatSubPat_ValueFinder, 1, False)
                StopCharges = lvarChgAmount * pSlabValue
            End If

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetChgForPatSubPat_ValueFinder", gModuleName)
        Finally
            ' Runs on every exit, including the early Exit Function paths, since those lie inside
            ' the Try.
            dChgCalc = Nothing

            rsSubPat = Nothing
            rsSlabs = Nothing
            rsChgAcList = Nothing
        End Try

    End Function

    Private Sub AddToLog(ByVal pFunctionName As String, ByVal pQuery As String)
        Try
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "AddToLog", gModuleName)
        End Try

    End Sub

    Private Function CheckFDBalanceForMinimumBalanceCharges(ByVal mAcno As Double) As Boolean
        ' If Minimum balance charges is effected form the fixed Deposit Only

        Dim lintAcTypeCount As Short
        Dim TDrecord As DataTable
        Dim lintBranchCode As Integer
        Dim lstrCurr As String
        Dim lintCustomerID As Integer

        Dim objaccounttypebr As New bAccountTypeBr()
        Dim Obj As DataCommon

        Try
            ' Branch, currency and account type of the account select the account type record
            ' whose settings decide the check.
            lintBranchCode = gBranchCode(mAcno)
            lstrCurr = gAcCurrency(mAcno)
            lintAcTypeCount = gAccountType(mAcno)

            ' If the account type record is not found or its CheckTDBalForChg flag is off, control
            ' falls through and the function returns False.
            If (objaccounttypebr.GetRecord(lintAcTypeCount, lintBranchCode, lstrCurr, True)) Then
                If objaccounttypebr.CheckTDBalForChg Then
                    Obj = New DataCommon()
                    lintCustomerID = gCustomerID(mAcno)
                    ' Looks for any account of the same customer with a deposit whose amount, less
                    ' part withdrawals, exceeds the account type's TDBalanceForMinBal. One such
                    ' row is enough to return True.
                    TDrecord = Obj.OpenDataTable("select " & DBHelper.GetFieldNames("accounts", "a") & " from depositmaster d,accounts a where a.acno = d.acno and (d.Depositamount - d.partwithdrawal)> " & objaccounttypebr.TDBalanceForMinBal & " and a.customernumber = " & lintCustomerID, TDrecord, "", True)
                    If (TDrecord.Rows.Count > 0) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "CheckFDBalanceForMinimumBalanceCharges", gModuleName)
        Finally
            objaccounttypebr = Nothing
            Obj = Nothing
            TDrecord = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Posts a charge to the party account and, when pPLAcNo is positive, the matching
    ''' profit-and-loss entry. A charge that cannot be posted is queued as pending, and the pending
    ''' table is saved at the end. Returns False only when the profit-and-loss posting fails.
    ''' </summary>
    Public Function ApplyChargesForPartystatement(ByVal pBranchCode As Integer, ByVal pPartyAcNo As Double, ByVal pPLAcNo As Double, ByVal pChgAmt As Decimal, ByVal pChargeNo As Integer, ByVal pChargeDesc As String, Optional ByVal pCheckBalance As Boolean = False) As Boolean

        Dim StrChgDesc As String
        Dim LvbAbort1 As Boolean
        Dim LvrowAbort As Integer
        Dim LvIntTrnSrNo As Integer
        Dim LvnTranNo As Long
        Dim LvNewRow As DataRow
        Dim LvIntBrCode As Integer

        Dim LvCls As dChargeCalc
        Dim lvobjpdchrgs As dPendingCharges

        Try
            ApplyChargesForPartystatement = True
            vlngPendingAuto = 0
            lvobjpdchrgs = New dPendingCharges

            ' The next pending-charges number is fetched before any posting, so it is set even
            ' when nothing ends up pending.
            vlngPendingAuto = lvobjpdchrgs.GetNextAutoForPendingCharges()

            lvobjpdchrgs = Nothing

            LvCls = New dChargeCalc
            rsPendingChg = LvCls.GetPendingRs()
            ' The row is added to the shared rsFinalOutPut table before posting and stays there
            ' whether the charge is posted, queued or fails.
            LvNewRow = rsFinalOutPut.NewRow
            LvNewRow.Item("Acno") = pPartyAcNo
            LvNewRow.Item("FinalApplChg") = pChgAmt
            LvNewRow.Item("ChargesNo") = pChargeNo
            LvNewRow.Item("PLAcNo") = pPLAcNo
            rsFinalOutPut.Rows.Add(LvNewRow)

            ' The party entry description is cut to 100 characters. The profit-and-loss
            ' description is built from the full text with the account number appended.
            StrChgDesc = Left(pChargeDesc, 100)
            LvIntBrCode = pBranchCode
            If pCheckBalance = True Then
                ' The charge must be strictly below the balance. Example: balance 100 and charge
                ' 100 go to pending charges instead of being posted.
                If pChgAmt < GetAccountBalance(LvNewRow.Item("AcNo")) Then

                    If sSaveDailyTrn(pChgAmt, DailyTrnTypeEnum.Charges, StrChgDesc, pPartyAcNo, ModuleIDEnum.atClearBalance, LvIntBrCode, LvbAbort1, LvrowAbort, LvIntTrnSrNo, LvnTranNo, "", 0) = True Then
                        If pPLAcNo > 0 Then
                            StrChgDesc = pChargeDesc & " For A/c " & pPartyAcNo
                            If sSaveDailyTrn(pChgAmt, DailyTrnTypeEnum.PLEntry, StrChgDesc, pPLAcNo, ModuleIDEnum.atClearBalance, LvIntBrCode, LvbAbort1, LvrowAbort, LvIntTrnSrNo, 0, "", 0) = True Then
                            Else
                                ' This early exit skips the save of rsPendingChg below, so rows
                                ' queued earlier in the same call are not written.
                                ApplyChargesForPartystatement = False
                                Exit Function

                            End If
                        End If
                    ElseIf LvbAbort1 Then
                        ' A party posting that fails without the abort flag is neither posted nor
                        ' queued.
                        AddRecToPendingCharges(LvIntBrCode, LvNewRow)
                    End If
                Else
                    AddRecToPendingCharges(LvIntBrCode, LvNewRow)
                End If
            Else
                ' Without the balance check the party posting is attempted directly, using the
                ' values just stored in the output row.
                If sSaveDailyTrn(LvNewRow.Item("FinalApplChg"), DailyTrnTypeEnum.Charges, StrChgDesc, LvNewRow.Item("Acno"), ModuleIDEnum.atClearBalance, LvIntBrCode, LvbAbort1, LvrowAbort, LvIntTrnSrNo, 0, "", 0) = True Then
                    If LvNewRow.Item("PLAcNo") > 0 Then
                        StrChgDesc = pChargeDesc & " For A/c " & pPartyAcNo
                        If sSaveDailyTrn(LvNewRow.Item("FinalApplChg"), DailyTrnTypeEnum.PLEntry, StrChgDesc, LvNewRow.Item("PLAcNo"), ModuleIDEnum.atClearBalance, LvIntBrCode, LvbAbort1, LvrowAbort, LvIntTrnSrNo, 0, "", 0) = True Then
                        Else
                            ApplyChargesForPartystatement = False
                            Exit Function

                        End If
                    End If
                ElseIf LvbAbort1 Then
                    AddRecToPendingCharges(LvIntBrCode, LvNewRow)
                End If
            End If

            ' Saves the pending-charges table that AddRecToPendingCharges may have added rows to.
            Call LvCls.InsertUpdateRecord(rsPendingChg)

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "ApplyChargesForPartystatement", gModuleName)
        Finally
            lvobjpdchrgs = Nothing
            LvCls = Nothing
        End Try

    End Function
    ' Purpos of the code is to get the agent wise collection fo the given period 
    Public Function GetAgentWiseCollectionForPeriod(ByVal pAgent As Integer, ByVal pBranchCode As Integer, ByVal pfromDate As Object, ByVal pToDate As Object) As DataTable
        Try
            Dim objchgcal As New dChargeCalc
            Return objchgcal.GetAgentWiseCollectionForPeriod(pAgent, pBranchCode, pfromDate, pToDate)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetAgentWiseCollectionForPeriod", gModuleName)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the brokerage rows for an agent and branch between the two dates, as loaded by
    ''' dChargeCalc.
    ''' </summary>
    Public Function GetBrokerageForPeriod(ByVal pAgent As Integer, ByVal pBranchCode As Integer, ByVal pfromDate As Object, ByVal pToDate As Object) As DataTable
        Dim mClass As dChargeCalc
        Try

            mClass = New dChargeCalc
            GetBrokerageForPeriod = mClass.GetBrokerageForPeriod(pAgent, pBranchCode, pfromDate, pToDate)

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetBrokerageForPeriod", gModuleName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the government bond deposit rows for a branch between the two dates, as loaded by
    ''' dChargeCalc.
    ''' </summary>
    Public Function GetGovtBondDepositForPeriod(ByVal pBranchCode As Integer, ByVal pfromDate As Object, ByVal pToDate As Object) As DataTable
        Dim mClass As dChargeCalc
        Try

            mClass = New dChargeCalc
            GetGovtBondDepositForPeriod = mClass.GetGovtBondDepositForPeriod(pBranchCode, pfromDate, pToDate)

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetGovtBondDepositForPeriod", gModuleName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Records a charge that took the account from a positive clear balance to one below 0.1, using
    ''' the charge configuration for the pattern number. Gold base-type accounts are skipped through
    ''' the jump to blankproc.
    ''' </summary>
    Private Function sChargesApplayAcWithZeroBal(ByVal pAcno As Double, ByVal pChargeNo As Integer, ByVal pChargeAmt As Decimal, ByVal pOldClearBal As Decimal) As Boolean
        Dim objChgAppAcWithZeroBal As bChgAppAcWithZeroBal
        Dim objChgCalc As dChargeCalc
        Dim objAccountMaster As dAccountMaster
        Dim objAccounts As dAccounts
        Dim MMERs As DataTable
        Dim MeMSAccRs As DataTable
        Dim rs1 As DataTable
        Try

            objChgAppAcWithZeroBal = New bChgAppAcWithZeroBal
            objChgCalc = New dChargeCalc
            objAccountMaster = New dAccountMaster
            objAccounts = New dAccounts

            rs1 = objChgCalc.GetAcNoBrGradeAcTypeChg(pAcno, pChargeNo, 0, 0, 0)
            MeMSAccRs = objAccountMaster.GetRecord(pAcno, "")
            MMERs = objAccounts.GetRecord(pAcno, "")

            If (MMERs.Rows.Count > 0 Or Not MMERs Is Nothing) AndAlso MMERs.Rows(0).Item("BaseType") = BaseTypeEnum.Gold Then GoTo blankproc

            If MeMSAccRs.Rows.Count > 0 Then
                ' Both limits use 0.1, so tiny residues count as zero. Example: old clear balance
                ' 50 and current 0.05 is recorded, but an old balance of 0.05 is not.
                If MeMSAccRs.Rows(0).Item("ClearBalance") < 0.1 And Convert.ToDouble(pOldClearBal) > 0.1 Then
                    With objChgAppAcWithZeroBal
                        .Acno = pAcno
                        .ChargesAmount = pChargeAmt
                        .ChargesNo = pChargeNo
                        ' The pattern number is taken from the first configuration row, with a
                        ' null value read as 0. When no row exists the pattern is not set.
                        If rs1.Rows.Count > 0 Then .ChargesPattern = CInt(IIf(IsDBNull(rs1.Rows(0).Item("PatternNo")) = True, "0", rs1.Rows(0).Item("PatternNo")))
                        .ChargesApplyDate = ApplyDate
                        .OPR = Operator1
                        .EntryNode = NodeID
                        .EntryDate = Now
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                        sChargesApplayAcWithZeroBal = False
                    End With
                End If
            End If


        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "sChargesApplayAcWithZeroBal", gModuleName)
        End Try
blankproc:

    End Function
    ''' <summary>
    ''' Counts the cheque deposits of the account between the start and end dates, as counted by
    ''' dChargeCalc.
    ''' </summary>
    Private Function FindNoOfChequeDeposit(ByVal pAcNo As Double, ByVal pStDt As Object, ByVal pEndDt As Object) As Integer

        Dim objChgClac As dChargeCalc

        Try
            objChgClac = New dChargeCalc
            Dim lintNoOfChq As Integer
            lintNoOfChq = objChgClac.FindNoOfChequeDeposit(pAcNo, pStDt, pEndDt)

            Return lintNoOfChq
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "FindNoOfChequeDeposit", gModuleName)

        Finally
            objChgClac = Nothing
        End Try

    End Function


End Class
