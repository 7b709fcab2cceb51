Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSProc.basGen
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums.EnumCharges

Partial Public Class bChargeCalcARS
    Inherits BusinessCommon


    '//CALLED FROM BILL SIHIL FOR PRE MATURE CALCULATIONS
    Public Function GetPlAcNoForChg(ByVal pChargeNo As Solroza.Banking.CBS.Enums.EnumCharges.ChargesEnum, ByVal pAcNo As Double, _
    Optional ByVal pBranchCode As Integer = 0) As Double


        Dim mBrMaster As bBranchMaster
        Dim mData As CBSData.dChargeCalc
        Dim mCurrency As String = ""
        Dim iBrCode As Integer
        Dim iBrGrade As Short
        Dim iAcType As Short

        Try
            mBrMaster = New bBranchMaster
            mData = New CBSData.dChargeCalc

            ' An account number of zero means no account is known. The branch then comes from
            ' pBranchCode, the account type is taken as 0 and the currency stays empty.
            If pAcNo = 0 Then
                iBrCode = pBranchCode
                iAcType = 0
            Else
                ' The account number is read as decimal digits: the first four give the branch
                ' code and the next three the account type. For example, 12340050001 gives
                ' branch 1234 and type 5.
                iBrCode = Left(pAcNo, 4)
                iAcType = Mid(pAcNo, 5, 3)
                mCurrency = gAcCurrency(pAcNo)
            End If

            If mBrMaster.GetRecord(iBrCode) Then
                iBrGrade = mBrMaster.BranchGrade
            Else
                ' Without a branch master record there is no grade to look up by, so 0 is
                ' returned as the ledger account.
                Return 0
            End If


            Return mData.GetPlAcNoForChg(pChargeNo, iAcType, iBrGrade, mCurrency)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPlAcNoForChg", gModuleName)
        Finally
            mBrMaster = Nothing
            mData = Nothing
        End Try

    End Function


    '--------------------------------------------------------------------------------------------------------
    'GETS COMMISSION ON CURR DAY FROM MEMORY for daily DEPOSIT scheme HOLDER 
    'Called from bill sihil (pre mature)
    '--------------------------------------------------------------------------------------------------------
    Public Function GetReverseCommOnDailyDeposit(ByVal pPatternNo As String, ByVal pSubPatternNo As String, ByVal pCurPreMatureAmt As Decimal) As Decimal

        Dim mSearchDate As Object
        Dim mData As CBSData.dChargesSubPatternSlab
        Dim mDBData As DataTable
        Dim mCommSlab As Integer
        Dim mCommToPayFix As Decimal

        Dim GrandTotal As Decimal
        Dim mTotalCount As Short

        Try

            mData = New CBSData.dChargesSubPatternSlab
            ' This starting value stays as the commission whenever no rate rule below replaces
            ' it.
            mCommToPayFix = mData.GetMinSlabForDailyDepPreMat(pPatternNo, pSubPatternNo)
            mDBData = mData.GetRecord(pPatternNo, pSubPatternNo, "")

            ' No slab definition means no commission. Leaving here returns 0, the default of
            ' the function's return value.
            If mDBData Is Nothing Then
                mCommToPayFix = 0
                Exit Function
            End If

            If mDBData.Rows.Count = 0 Then
                mCommToPayFix = 0
                Exit Function
            End If

            GrandTotal = 0

            mTotalCount = mTotalCount + 1 'Applying Daily Deposite Slab wise. Actually its the amt or slab

            ' Assigning the Decimal amount to an Integer rounds it to a whole number, with
            ' ties going to the even number: 10.5 becomes 10 and 11.5 becomes 12.
            mCommSlab = pCurPreMatureAmt

            ' Only the first slab row is read, so the premature reversal is charged as a
            ' single slab.
            If mDBData.Rows(0).Item("BlockNo") > 0 Then
                ' Units are the amount divided by BlockNo, less the free units. For example,
                ' 1000 with BlockNo 100 and Free 2 gives 10 - 2 = 8 chargeable units. With
                ' BlockNo 0 the amount itself is the unit count.
                mSearchDate = mCommSlab / mDBData.Rows(0).Item("BlockNo")
                mSearchDate = mSearchDate - IIf(IsDBNull(mDBData.Rows(0).Item("Free")), 0, mDBData.Rows(0).Item("Free"))
            Else
                mSearchDate = mCommSlab
                mSearchDate = mSearchDate - IIf(IsDBNull(mDBData.Rows(0).Item("Free")), 0, mDBData.Rows(0).Item("Free"))
            End If

            '****** SLAB BASED COMM ******
            'SLAB WISE COMM IS NOT CALC HERE

            '****** SLAB DEPENDENT COMMISSION ******
            If mDBData.Rows(0).Item("PerUnitCharge") > 0 Then
                ' Per-unit charging is taken on the whole amount, so blocks and free units
                ' are ignored: 1000 at 0.01 per unit gives 10. A percentage or block
                ' charge below still replaces this when units are positive.
                mCommToPayFix = mCommSlab * IIf(IsDBNull(mDBData.Rows(0).Item("PerUnitCharge")), 0, mDBData.Rows(0).Item("PerUnitCharge"))
            End If

            ' The rate, the fixed charge and the limits apply only while chargeable units
            ' remain. When free units cover the whole amount, the value computed so far is
            ' returned unchanged.
            If mSearchDate > 0 Then

                If IsDBNull(mDBData.Rows(0).Item("Percentage")) OrElse mDBData.Rows(0).Item("Percentage") <= 0 Then
                    If mDBData.Rows(0).Item("BlockNo") > 0 Then
                        '//If percentage plan
                        '//Get per unit charge
                        '//Uptill the block limit
                        mCommToPayFix = mSearchDate * IIf(IsDBNull(mDBData.Rows(0).Item("BlockCharge")), 0, mDBData.Rows(0).Item("BlockCharge"))
                    End If
                Else
                    '//If percentage plan
                    '//Get per unit charge
                    '//Uptill the block limit
                    mCommToPayFix = mSearchDate * mDBData.Rows(0).Item("Percentage") / 100
                End If

                'COMMON
                '** ADD FIXED AMOUNT WHICH WILL BE APPLIED ON EVERY SLAB
                '***** ADD FIXED CHARGE *****
                mCommToPayFix = mCommToPayFix + mDBData.Rows(0).Item("Fixed")

                '** CHECK FOR THE MIN LIMIT
                '   IF COMM LESS THAN MIN THEN MIN OF THAT SLAB
                If mCommToPayFix < mDBData.Rows(0).Item("Minimum") Then
                    ' A minimum or maximum of 0 or less means no limit. The maximum is tested
                    ' only when the total is not below the minimum, so a minimum set above the
                    ' maximum wins.
                    If mDBData.Rows(0).Item("Minimum") > 0 Then
                        mCommToPayFix = mDBData.Rows(0).Item("Minimum")
                    End If
                Else
                    '** CHECK FOR THE MAX LIMIT
                    '   IF COMM MORE THAN MAX THEN MAX OF THAT SLAB
                    If mCommToPayFix > mDBData.Rows(0).Item("Maximum") Then
                        If mDBData.Rows(0).Item("Maximum") > 0 Then
                            mCommToPayFix = mDBData.Rows(0).Item("Maximum")
                        End If
                    End If
                End If

            End If

            '** ADD COMM OF THIS SLAB IN GRAND TOTAL
            GrandTotal = GrandTotal + mCommToPayFix
            ' The function name is assigned only here, so every early exit above returns 0.
            GetReverseCommOnDailyDeposit = GrandTotal

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReverseCommOnDailyDeposit", gModuleName)
        Finally
            mData = Nothing
        End Try

    End Function

    'Returns the RunTime Commission Amt for DailyDeposit
    Public Function GetRunTimeCommForDailyDep(ByVal pAcNo As Double, _
                                              ByVal pChargesNo As Integer, _
                                              ByVal pPatternNo As String, _
                                              ByVal pSubPatternNo As String, _
                                              ByRef pRetPLAcno As Double, _
                                              Optional ByRef pSlabValue As Object = Nothing, _
                                              Optional ByRef pBlockValue As Object = Nothing, _
                                              Optional ByRef pBranchCode As Integer = 0) As Decimal

        Dim mPtnNo As Object
        Dim mSubPtnNo As Object
        Dim mSearchDate As Object
        Dim mFromAmount As Object
        Dim mData As CBSData.dChargeCalc
        Dim mPatSubPatSlabs As DataTable
        Dim mPatSubType As DataTable
        Dim mAcNoBrGradeAcTypeChg As DataTable
        Dim mCalcBasis As ChgCalcBasisEnum
        Dim mChgApplyDate As Object
        Dim mSlabValue As Double
        Dim bApplyDeposit As Boolean
        Dim bApplyBalance As Boolean
        Dim mCommSlab As Integer
        Dim RetRow As Short
        Dim mCommToPayFix As Decimal
        Dim mGrandTotalComm As Decimal
        Dim mSlabStart As Short
        Dim mSlabExempt As Short
        Dim mAdjInterest As Single


        Try

            mPtnNo = pPatternNo
            mSubPtnNo = pSubPatternNo

            ' The slab lookup is keyed on the current working date.
            mChgApplyDate = FetchWorkingDate(0)

            '*****For Calculating Commission on Current Month*******
            'start
            mSearchDate = mChgApplyDate
            '******For Calculating Commission on Current Month*******
            'end

            mSlabValue = pSlabValue
            ' pSlabValue is converted to Double. An omitted value becomes 0, so a first slab
            ' starting at 1 counts no units.
            GetRunTimeCommForDailyDep = 0
            mGrandTotalComm = 0

            mData = New CBSData.dChargeCalc


            mPatSubType = mData.GetPatSubPatTypeRule(mPtnNo, mSubPtnNo, mCalcBasis, mAdjInterest, mSlabStart, mSlabExempt)

            'If any slab is exempted in that pattern
            If Not mPatSubType Is Nothing Then
                If mPatSubType.Rows.Count <> 0 AndAlso Not (IsDBNull(mPatSubType.Rows(0).Item("Exempted"))) AndAlso mPatSubType.Rows(0).Item("Exempted") = 1 Then
                    GetRunTimeCommForDailyDep = 0
                    Exit Function
                End If
            End If

            mPatSubPatSlabs = mData.GetPatSubPatSlabs(mPtnNo, pSubPatternNo)
            mAcNoBrGradeAcTypeChg = mData.GetAcNoBrGradeAcTypeChg(pAcNo, _
                                                                  pChargesNo, _
                                                                  pBranchCode, 0, 0)

            ' A missing pattern rule or missing slabs give 0, with the message left in
            ' ErrorStr. This method never clears ErrorStr on the other paths.
            If mPatSubType Is Nothing Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0209")
                GetRunTimeCommForDailyDep = 0
                Exit Function
            End If
            If mPatSubType.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0209")
                GetRunTimeCommForDailyDep = 0
                Exit Function
            End If

            If mPatSubPatSlabs Is Nothing Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0210")
                GetRunTimeCommForDailyDep = 0
                Exit Function
            End If
            If mPatSubPatSlabs.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0210")
                GetRunTimeCommForDailyDep = 0
                Exit Function
            End If

            Select Case mPatSubType.Rows(0).Item("ApplyAmtType")

                ' Deposit-based types skip the slab lookup below. RetRow then stays 0, so the
                ' commission is still computed.
                Case ChgApplyAmtTypeEnum.atDeposit
                    bApplyDeposit = True
                Case ChgApplyAmtTypeEnum.atBalOrDeposit
                    bApplyDeposit = True
                Case ChgApplyAmtTypeEnum.AccountBalance
                    bApplyDeposit = False
                Case ChgApplyAmtTypeEnum.atCalculatedComm
                    bApplyDeposit = False
                    bApplyBalance = False
                    RetRow = fFindSlabOnAmt(pSlabValue, mSearchDate, _
                                                 mPatSubPatSlabs, True)

                    GetRunTimeCommForDailyDep = 0

                Case Else
                    bApplyDeposit = False
            End Select

            If Not (bApplyDeposit) AndAlso Not IsNothing(pSlabValue) Then
                RetRow = fFindSlabOnAmt(pSlabValue, mSearchDate, _
                                             mPatSubPatSlabs, True)
                ' A result of -1 from fFindSlabOnAmt ends the method before the ledger account
                ' is looked up, so pRetPLAcno keeps whatever the caller passed.
                If RetRow = -1 Then
                    Exit Function
                End If
            End If

            'CHANGE THE LEDGER ACNO TO LAST SAVED ACNO AS IF RATE OF COMM CHANGES
            'LEDGER A/C ALWAYS REMAINS THE SAME
            'IF any A/C commission should go to new PL ACNO
            pRetPLAcno = GetPlAcNoForChg(pChargesNo, pAcNo, pBranchCode)

            If Not (bApplyDeposit) AndAlso Not IsNothing(pSlabValue) Then
                mCommSlab = pBlockValue
            End If

            If Not (RetRow = -1) Then

                ' A positive Flat on the first slab row replaces the whole slab calculation
                ' with that one amount, however many slabs there are.
                If Not (IsDBNull(mPatSubPatSlabs.Rows(0).Item("Flat"))) AndAlso mPatSubPatSlabs.Rows(0).Item("Flat") > 0 Then
                    'WHETHER FLAT AMT/PERCENTILE
                    'NOT USING row.Item("Field") in comparision since it will compare the value not the field
                    mCommToPayFix = mPatSubPatSlabs.Rows(0).Item("Flat")
                    mGrandTotalComm = mGrandTotalComm + mCommToPayFix
                Else
                    ' mSlabStart is reused as a row counter here, and the value returned by
                    ' GetPatSubPatTypeRule is overwritten.
                    mSlabStart = 0
                    For Each mRowSlab As DataRow In mPatSubPatSlabs.Rows
                        mSlabStart = mSlabStart + 1
                        mCommToPayFix = 0

                        'If Above the Slab，then the Commission value should be equal the field "mCommSlab",this may be less than "SlabHigh"
                        If mSlabValue > mRowSlab("SlabTo") Then
                            ' Each slab counts only the units that fall inside it: its full
                            ' width when the value passes SlabTo, otherwise up to the value.
                            ' Slabs 1-100 and 101-500 with a value of 250 count 100 and 150
                            ' units.
                            mCommSlab = (mRowSlab("SlabTo") - mRowSlab("SlabFrom")) + 1
                        Else
                            mCommSlab = (mSlabValue - mRowSlab("SlabFrom")) + 1
                        End If
                        If mCommSlab < 0 Then
                            mCommSlab = 0
                        End If

                        '****** SLAB BASED COMM ******
                        'SLAB WISE COMM IS NOT CALC HERE

                        '****** SLAB DEPENDENT COMMISSION ******

                        If mRowSlab("BlockNo") > 0 Then
                            ' The same unit rule as the reversal applies: the count divided by
                            ' BlockNo less the free units, or the count itself when BlockNo is
                            ' 0.
                            mFromAmount = mCommSlab / mRowSlab("BlockNo")
                            mFromAmount = mFromAmount - IIf(IsDBNull(mRowSlab("Free")), 0, mRowSlab("Free"))
                        Else
                            mFromAmount = mCommSlab
                            mFromAmount = mFromAmount - IIf(IsDBNull(mRowSlab("Free")), 0, mRowSlab("Free"))
                        End If

                        'IF PER UNIT CHARGE IS NOT 0 THEN CHARGE ON EVERY SLAB
                        If mRowSlab("PerUnitCharge") > 0 Then
                            ' Per-unit charging uses the slab's whole unit count, ignoring
                            ' blocks and free units.
                            mCommToPayFix = mCommSlab * IIf(IsDBNull(mRowSlab("PerUnitCharge")), 0, mRowSlab("PerUnitCharge"))
                        End If

                        ' For a slab that starts above the value, the count is zero or less,
                        ' so the rate and limit steps are skipped for it.
                        If mFromAmount > 0 Then


                            If IsDBNull(mRowSlab("Percentage")) OrElse mRowSlab("Percentage") <= 0 Then
                                If mRowSlab("BlockNo") > 0 Then
                                    '//If percentage plan
                                    '//Get per unit charge
                                    '//Uptill the block limit
                                    mCommToPayFix = mFromAmount * IIf(IsDBNull(mRowSlab("BlockCharge")), 0, mRowSlab("BlockCharge"))
                                End If
                            Else
                                '//If percentage plan
                                '//Get per unit charge
                                '//Uptill the block limit
                                mCommToPayFix = mFromAmount * mRowSlab("Percentage") / 100
                            End If

                            'COMMON
                            '** ADD FIXED AMOUNT WHICH WILL BE APPLIED ON EVERY SLAB
                            '***** ADD FIXED CHARGE *****
                            mCommToPayFix = mCommToPayFix + mRowSlab("Fixed")

                            '** CHECK FOR THE MIN LIMIT
                            '   IF COMM LESS THAN MIN THEN MIN OF THAT SLAB
                            If mCommToPayFix < mRowSlab("Minimum") Then
                                ' The same limit rule applies here: a limit of 0 or less is
                                ' ignored, and the maximum is tested only when the minimum is
                                ' not applied.
                                If mRowSlab("Minimum") > 0 Then
                                    mCommToPayFix = mRowSlab("Minimum")
                                End If
                            Else
                                '** CHECK FOR THE MAX LIMIT
                                '   IF COMM MORE THAN MAX THEN MAX OF THAT SLAB
                                If mCommToPayFix > mRowSlab("Maximum") Then
                                    If mRowSlab("Maximum") > 0 Then
                                        mCommToPayFix = mRowSlab("Maximum")
                                    End If
                                End If
                            End If


                        End If

                        '** ADD COMM OF THIS SLAB IN GRAND TOTAL
                        mGrandTotalComm = mGrandTotalComm + mCommToPayFix

                    Next mRowSlab

                End If

            End If

            ' The summed commission of all slabs is passed to RoundOff with a 0.05 step before
            ' it is returned.
            GetRunTimeCommForDailyDep = RoundOff(mGrandTotalComm, 0.05D)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRunTimeCommForDailyDep", gModuleName)
        Finally
            mData = Nothing
            mPatSubType = Nothing
            mPatSubPatSlabs = Nothing
            mAcNoBrGradeAcTypeChg = Nothing
        End Try

    End Function

End Class
