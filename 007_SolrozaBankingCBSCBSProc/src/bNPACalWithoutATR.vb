' Decides whether one account is NPA under the parameter rows set for its account type, and
' records the outcome. After reading the account row and any current NPA master entry, each
' enabled reason turns an age into 30-day months and looks for a parameter row whose range holds
' it. All reasons share one chosen row code and its provision rates, so a later reason can raise
' what an earlier one picked. List-only mode appends a summary row and writes nothing. Otherwise a
' match updates the NPA master, provisions and account marking, and no match reverses them and
' unmarks the account.
#Region "Imports"

Imports Solroza.Banking.CBS.Enums


Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSPostMaster
Imports Solroza.Banking.CBS.CBSData


Imports System.Transactions
Imports System.Configuration
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols

#End Region


Partial Public Class bNpaCal : Inherits BusinessCommon

    ''' <summary>
    ''' Returns True once the account has been classified, listed or returned to normal. Early
    ''' rejections return False with a pipe-terminated message in pOutError: invalid base type, no
    ''' NPA master entry, no account row, zero NPA sub code, or no parameter rows. Two other False
    ''' results leave pOutError untouched: an account type with no NPA indicator record, and a
    ''' downgrade blocked near the end. A pBaseType of 0 means the base type is looked up from the
    ''' account. With blnForOnlyCalculation set, a matched account is only appended to dtNPAList.
    ''' </summary>
    Public Function NPAIdentificationForNPAWithAcType(ByVal pAcno As Double, ByVal pBaseType As Integer, _
                                                      ByVal pWorkingDate As Date, ByVal pBranchCode As Long, _
                                                      ByVal pOpr As Long, ByVal pEntryNode As Long, _
                                                      ByVal pGenProvisionVch As Boolean, ByVal pFromDayEnd As Boolean, _
                                                      ByRef pOutError As String, ByVal pCurrencyCode As String, Optional ByVal blnForOnlyCalculation As Boolean = False, Optional ByRef dtNPAList As DataTable = Nothing) As Boolean
        'This function is used for marking certain accounts as NPA under specified Acct types
        Dim blnProvDateInDays As Boolean = False
        Dim intCustNPACode, intCurrRunBaseType, intNPAType, intNPACurrCode As Integer
        Dim intBankNature As Byte
        Dim intNpaSubCode As Integer

        Dim dblIntRate, dblIntArrears, dblClrBalance As Double
        Dim dtmDueDate, dtmWorkingDate, dtmLastInterestDate, dtmFirstInstallDate, dtmReasonDate, dtmOpenDate As Date
        Dim dtmStartDateForIntProv, dtmTODDate As Date
        Dim blnNPA, blnReasonDoc, blnReasonLimit, blnReasonInst, blnReasonInt, blnReasonExcessDPrin, blnReasonStkonHand, blnReasonNPADate As Boolean
        Dim ClosingBalance3 As Double
        Dim dAcMast As Solroza.Banking.CBS.CBSData.dAccountMaster
        Dim objAcNPA As biNPAAcMaster
        Dim dGetAcMast As Solroza.Banking.CBS.CBSData.dNpaCal
        Dim objNPAParamMast As Solroza.Banking.CBS.CBSData.diNPAParameter
        Dim dtGetAcMast, dtNPARec As DataTable

        Dim objindNPAParam As biNPAParameter
        Dim objNPAProvMast As biNPAProvisionMaster
        Dim dNPAProvMast As Solroza.Banking.CBS.CBSData.diNPAProvisionMaster
        Dim objIntMast As Solroza.Banking.CBS.CBSData.dInterestMaster
        Dim dblTotProvGenAmt, dblTotProvGenRate As Double
        Dim dblTotIntPrinToProv As Double
        Dim intSlabCode As Long

        Dim dtmProvGenStartDate As Date
        Dim intCounter As Integer
        Dim ltmpCurrentProvAmt As Double

        ' NPA code the account holds before this run. It comes from the NPA master entry when one
        ' exists, otherwise from the NPACode column of the account row.
        Dim intNPACurrentCode As Integer
        Dim objNPAReason As biNPAReason
        Dim objNPAIndAcMast As biNPAINTIndicator
        ' Principal and interest provision rates of the row chosen so far. Each reason compares
        ' its own row's rates against these before adopting that row.
        Dim dblAmtProRate, dblIntProRate As Double
        ' Holds a day count first and then the same age in 30-day months; every reason reuses it,
        ' resetting it per parameter row.
        Dim intCheckPeriod As Integer
        Dim dblNPARsnAmtProRate, dblNPARsnIntProRate As Double
        Dim intNPARsnPrinProvReqd As Integer
        ' Code of the parameter row chosen so far. It starts at 0, so the first reason to match
        ' always sets it, and later reasons can only replace it with a higher code.
        Dim intNPARsnMarkNPA, intNPARsnDrIntInd, intNPARsnCode As Integer

        Dim intNPARsnStartRangeDrI As Long
        Dim intNPARsnEndRangeDrI As Long
        Dim intNPARsnStartRangeDr As Long
        Dim intNPARsnEndRangeDr As Long
        Dim intNPARangeStdAsset As Integer
        Dim intNPARsnStartPeriod As Long
        Dim intNPARsnEndPeriod As Long
        Dim blnIsDateValid As Boolean = False
        Dim intInstallmentFreq As Integer
        Dim lngNPARsnDueInstallment, lngNPARsnPaidInstallment As Long

        Try
            ' A zero base type asks the account itself; any other value is used exactly as passed.
            If pBaseType = 0 Then
                intCurrRunBaseType = Me.gBaseType(pAcno)
            Else
                intCurrRunBaseType = pBaseType
            End If

            'Added for checking whether the account is valid
            If intCurrRunBaseType <> 4 And intCurrRunBaseType <> 5 Then
                ' Only base types 4 and 5 get past this point. Every reason below therefore takes
                ' either the base-type-4 path, which depends on the reason's AdvApply flag, or the
                ' base-type-5 path, which depends on LoanApply.
                pOutError = GetBusinessMessage(BusinessResource.CommonResource, "Msg1075") & "|"
                Return False
            End If

            ' Bank nature is kept as a Byte for the downgrade rule at the end. The other
            ' bank-nature tests call GetBankNature again at the point of use.
            intBankNature = CByte(GetBankNature())
            intNPAType = Me.gAccountType(pAcno)
            objNPAIndAcMast = New biNPAINTIndicator
            Dim blnIsAcTypeApplicableForNPA As Boolean
            ' The account type selects the NPA indicator record, and its Reason flags decide which
            ' reasons are checked. Without such a record the account is left alone and no error
            ' message is set.
            blnIsAcTypeApplicableForNPA = objNPAIndAcMast.GetRecord(CShort(intNPAType), Nothing)

            If blnIsAcTypeApplicableForNPA = False Then
                Return False
            End If

            objAcNPA = New biNPAAcMaster

            ' An existing NPA master entry supplies the account's current NPA code. Without one,
            ' only the bank short name tested next lets the run continue, treating the account as
            ' not yet NPA; every other configuration stops with Msg1078.
            If objAcNPA.GetCurrentNPAAcDetails(pAcno) Then
                With objAcNPA
                    blnReasonDoc = IIf(.NpaReasion1 = 0, False, True)
                    blnReasonLimit = IIf(.NpaReasion2 = 0, False, True)
                    blnReasonInst = IIf(.NpaReasion3 = 0, False, True)
                    blnReasonInt = IIf(.NpaReasion4 = 0, False, True)
                    blnReasonExcessDPrin = IIf(.NpaReasion5 = 0, False, True)
                    blnReasonStkonHand = IIf(.NpaReasion7 = 0, False, True)
                    intNPACurrentCode = .NPACode
                End With
                ' blnNPA later decides where the current code comes from, and whether a fresh
                ' master entry must be inserted even when the code is unchanged.
                blnNPA = True
            ElseIf (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "VSB" Then
                ''Added on 30/08/2014
                blnNPA = False
            Else
                pOutError = GetBusinessMessage(BusinessResource.CommonResource, "Msg1078") & "|"
                Return False
            End If
            ' NPA MASTER is checked for the account number 
            ' if present then NPA Reason will be checked else
            ' there will be NPA Reason dependent on interest indicator and clear balance 
            dGetAcMast = New Solroza.Banking.CBS.CBSData.dNpaCal
            ' The account number is passed as both bounds of the range. Only the first returned
            ' row is read from here on.
            dtGetAcMast = dGetAcMast.GetAccountDetail(CShort(intNPAType), pAcno, pAcno)
            If dtGetAcMast.Rows.Count = 0 Then
                pOutError = GetBusinessMessage(BusinessResource.CommonResource, "Msg1077") & "|"
                Return False
            End If
            If blnNPA Then
            Else
                ' Without a master entry the current code is read from the account row. A null
                ' NPACode becomes an empty string, which Val turns into 0.
                intNPACurrentCode = Val(dtGetAcMast.Rows(0)("NPACode").ToString())
            End If
            ' Getting NPA Parameters of the account based on Actype (codewise)
            objNPAParamMast = New Solroza.Banking.CBS.CBSData.diNPAParameter
            ' Under bank nature 11, parameters are fetched by account type and the account's NPA
            ' sub code, and a zero sub code is rejected. Other banks fetch by account type only,
            ' leaving intNpaSubCode at 0, yet that 0 is still written to the list row, the master
            ' entry and the provisions.
            If GetBankNature() = 11 Then
                ' A null NpaSubCode fails this conversion and surfaces through the catch block
                ' rather than through the zero test.
                intNpaSubCode = dtGetAcMast.Rows(0)("NpaSubCode")
                If intNpaSubCode = 0 Then
                    pOutError = "NPA Sub code not found|"
                    Return False
                End If

                dtNPARec = objNPAParamMast.GetListSubCodeWise(intNPAType, intNpaSubCode)
            Else
                dtNPARec = objNPAParamMast.GetList(intNPAType)
            End If
            ' Every reason loop walks these rows in the order returned. Where ranges overlap, that
            ' order decides which row is chosen.
            If dtNPARec.Rows.Count = 0 Then
                pOutError = GetBusinessMessage(BusinessResource.CommonResource, "Msg1076") & "|"
                Return False
            End If

            ' Null amounts and codes read as 0. A null opening date reads as the working date, and
            ' a null TOD date reads as Date.MinValue, which the excess DP check treats as absent.
            dblIntArrears = CDbl(IIf(IsDBNull(dtGetAcMast.Rows(0)("InterestInd7")), 0, dtGetAcMast.Rows(0)("InterestInd7")))
            dblClrBalance = CDbl(IIf(IsDBNull(dtGetAcMast.Rows(0)("ClearBalance")), 0, dtGetAcMast.Rows(0)("ClearBalance")))

            dtmOpenDate = CDate(IIf(IsDBNull(dtGetAcMast.Rows(0)("OpeningDate")), pWorkingDate, dtGetAcMast.Rows(0)("OpeningDate")))
            dtmTODDate = CDate(IIf(IsDBNull(dtGetAcMast.Rows(0)("TODDate")), Date.MinValue, dtGetAcMast.Rows(0)("TODDate")))
            intCustNPACode = CInt(IIf(IsDBNull(dtGetAcMast.Rows(0)("CustNPACode")), 0, dtGetAcMast.Rows(0)("CustNPACode")))

            ' The NPAInterest amount matters only as the gate and the amount for the indicator-3
            ' vouchers posted on a code change or on return to normal.
            dblIntRate = CDbl(IIf(IsDBNull(dtGetAcMast.Rows(0)("NPAInterest")), 0, dtGetAcMast.Rows(0)("NPAInterest")))

            ' The InterestIndDr value of 2 or 3 decides which voucher routine runs when the code
            ' changes or when the account returns to normal.
            intNPACurrCode = CInt(IIf(IsDBNull(dtGetAcMast.Rows(0)("InterestIndDr")), 0, dtGetAcMast.Rows(0)("InterestIndDr")))
            dtmWorkingDate = pWorkingDate

            ' A null last receivable date falls back to the working date. That gives a zero-day
            ' age in the receivable recovery check.
            dtmDueDate = CDate(IIf(IsDBNull(dtGetAcMast.Rows(0)("LastReceivableRecDate")), pWorkingDate, dtGetAcMast.Rows(0)("LastReceivableRecDate")))

            objIntMast = New Solroza.Banking.CBS.CBSData.dInterestMaster
            ' The start of pending interest is read first, and then the pending total from that
            ' start. The Date.MinValue fallback below runs after both calls, so only the later
            ' reason checks see the working-date substitute.
            objIntMast.GetStartDateSinceIntPending(pAcno, dtmStartDateForIntProv)

            ' The pending total is the base of the interest provision and is subtracted from the
            ' balance for the principal provision.
            objIntMast.GetTotInterestPendingSince(pAcno, dtmStartDateForIntProv, dblTotIntPrinToProv)

            If dtmStartDateForIntProv = Date.MinValue Then
                dtmStartDateForIntProv = pWorkingDate
            End If

            ' Chosen rates, provision amounts and every reason flag are cleared before any check.
            ' The flags are not locals of this method, so without this reset an account could
            ' inherit a flag from the previous one.
            dblIntProRate = 0
            dblAmtProRate = 0
            ltmpCurrentProvAmt = 0
            ClosingBalance3 = 0
            blnDocRenewalDate = False
            blnLmtRenewalDate = False
            blnOverDueInstallment = False
            blnOverDueInterest = False
            blnExcessDP = False
            blnStockRenDate = False
            blnCreditTrn = False
            blnDueInterestChgRec = False
            blnNPADATE = False

            ' One reason object is reloaded for each reason with GetRecord. Its AdvApply and
            ' LoanApply flags decide whether that reason applies to base types 3 and 4 or to base
            ' type 5.
            objNPAReason = New biNPAReason

            '************************************1. Documentation renewal date********************************
            If objNPAReason.GetRecord(1) = True And objNPAIndAcMast.Reason1 = -1 Then
                ' A reason is checked only when its reason record loads and the indicator's
                ' matching flag equals -1. Rows are then tried in table order.
                For intCounter = 0 To dtNPARec.Rows.Count - 1
                    ' Rows with a non-zero StdAssets value are skipped here and in every other
                    ' reason loop, so they never classify an account.
                    intNPARangeStdAsset = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StdAssets")), 0, dtNPARec.Rows(intCounter)("StdAssets"))

                    If intNPARangeStdAsset = 0 Then
                        ' StartRangeInstallment and EndRangeInstallment form the inclusive month
                        ' range for the renewal, instalment, interest, excess DP, stock and
                        ' NPA-date reasons. The receivable reason uses its own range columns.
                        intNPARsnStartPeriod = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StartRangeInstallment")), 0, dtNPARec.Rows(intCounter)("StartRangeInstallment"))
                        intNPARsnEndPeriod = IIf(IsDBNull(dtNPARec.Rows(intCounter)("EndRangeInstallment")), 0, dtNPARec.Rows(intCounter)("EndRangeInstallment"))
                        intNPARsnStartRangeDr = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StartRangeInterest")), 0, dtNPARec.Rows(intCounter)("StartRangeInterest"))
                        intNPARsnEndRangeDr = IIf(IsDBNull(dtNPARec.Rows(intCounter)("EndRangeInterest")), 0, dtNPARec.Rows(intCounter)("EndRangeInterest"))
                        dblNPARsnAmtProRate = IIf(IsDBNull(dtNPARec.Rows(intCounter)("AmtProRate")), 0, dtNPARec.Rows(intCounter)("AmtProRate"))
                        dblNPARsnIntProRate = IIf(IsDBNull(dtNPARec.Rows(intCounter)("IntProRate")), 0, dtNPARec.Rows(intCounter)("IntProRate"))
                        ' A PrinProvReqd of 0 later clears the principal rate, even when
                        ' AmtProRate is set on the row.
                        intNPARsnPrinProvReqd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("PrinProvReqd")), 0, dtNPARec.Rows(intCounter)("PrinProvReqd"))
                        ' blnIsDateValid is reset per reason, not per row. The base-type test
                        ' gives the same answer for every row, so this is enough.
                        intCheckPeriod = 0

                        If (intCurrRunBaseType = 3 Or intCurrRunBaseType = 4) And objNPAReason.AdvApply = 1 Then
                            ' Age runs from the documentation renewal date, or from the opening
                            ' date when that is null.
                            dtmReasonDate = CDate(IIf(IsDBNull(dtGetAcMast.Rows(0)("DocRenDate")), dtmOpenDate, dtGetAcMast.Rows(0)("DocRenDate")))
                            intCheckPeriod = DateDiff("d", dtmReasonDate, dtmWorkingDate)
                            blnIsDateValid = True

                        ElseIf intCurrRunBaseType = 5 And objNPAReason.LoanApply = 1 Then
                            dtmReasonDate = CDate(IIf(IsDBNull(dtGetAcMast.Rows(0)("DocRenDate")), dtmOpenDate, dtGetAcMast.Rows(0)("DocRenDate")))
                            intCheckPeriod = DateDiff("d", dtmReasonDate, dtmWorkingDate)
                            blnIsDateValid = True

                        End If

                        ' Days become months by rounding up, but only from 30 days on. For
                        ' example, 95 days is 3 whole months plus a remainder, so 4; 90 days is
                        ' exactly 3; 29 days gives 0. A reason date later than the working date
                        ' gives a negative count and also 0.
                        If Int(intCheckPeriod / 30) > 0 Then
                            If (intCheckPeriod Mod 30) > 0 Then
                                intCheckPeriod = Int(intCheckPeriod / 30) + 1
                            Else
                                intCheckPeriod = Int(intCheckPeriod / 30)
                            End If
                        Else
                            intCheckPeriod = 0
                        End If

                        ' Documentation renewal is the first reason, so a match takes the row
                        ' outright. Its code, MarkAcAsNPA, DrIntIndicator and both rates become
                        ' the current choice without any comparison.
                        If intCheckPeriod >= intNPARsnStartPeriod And intCheckPeriod <= intNPARsnEndPeriod And blnIsDateValid = True Then
                            intNPARsnMarkNPA = IIf(IsDBNull(dtNPARec.Rows(intCounter)("MarkAcAsNPA")), 0, dtNPARec.Rows(intCounter)("MarkAcAsNPA"))
                            intNPARsnDrIntInd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("DrIntIndicator")), 0, dtNPARec.Rows(intCounter)("DrIntIndicator"))
                            intNPARsnCode = dtNPARec.Rows(intCounter)("Code")

                            blnDocRenewalDate = True
                            intDocRenewalPrd = intCheckPeriod

                            dblAmtProRate = dblNPARsnAmtProRate
                            dblIntProRate = dblNPARsnIntProRate

                            ' With PrinProvReqd 0 the principal rate is cleared. The balance-based
                            ' provision then computes 0 and no row for it is inserted.
                            If intNPARsnPrinProvReqd = 0 Then
                                dblAmtProRate = 0
                            End If
                            If blnProvDateInDays = False Then
                                If dtmReasonDate.AddMonths(intNPARsnStartPeriod) < dtmProvGenStartDate Then
                                    If intNPARsnStartPeriod > 1 Then
                                        dtmProvGenStartDate = dtmReasonDate.AddMonths(intNPARsnStartPeriod - 1)
                                        dtmProvGenStartDate = dtmProvGenStartDate.AddDays(1)
                                    Else
                                        dtmProvGenStartDate = dtmReasonDate.AddMonths(intNPARsnStartPeriod)

                                    End If
                                End If
                            Else
                                If (dtmReasonDate.AddDays(intNPARsnStartPeriod) < dtmProvGenStartDate) OrElse dtmProvGenStartDate = Date.MinValue Then
                                    dtmProvGenStartDate = dtmReasonDate.AddDays(intNPARsnStartPeriod)
                                End If
                            End If
                            ' Leaving the loop keeps the first matching row; a later row with an
                            ' overlapping range is never considered for this reason.
                            Exit For
                        End If
                    End If
                Next
            End If
            '' END 1. Documentation renewal date

            '************************************2. Limit Renewal date********************************
            blnIsDateValid = False
            ' Limit renewal follows the same pattern as documentation renewal, but a match must
            ' beat the code already chosen before it can change anything.
            If objNPAReason.GetRecord(2) = True And objNPAIndAcMast.Reason2 = -1 Then
                For intCounter = 0 To dtNPARec.Rows.Count - 1
                    intNPARangeStdAsset = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StdAssets")), 0, dtNPARec.Rows(intCounter)("StdAssets"))

                    If intNPARangeStdAsset = 0 Then
                        intNPARsnStartPeriod = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StartRangeInstallment")), 0, dtNPARec.Rows(intCounter)("StartRangeInstallment"))
                        intNPARsnEndPeriod = IIf(IsDBNull(dtNPARec.Rows(intCounter)("EndRangeInstallment")), 0, dtNPARec.Rows(intCounter)("EndRangeInstallment"))
                        intNPARsnStartRangeDr = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StartRangeInterest")), 0, dtNPARec.Rows(intCounter)("StartRangeInterest"))
                        intNPARsnEndRangeDr = IIf(IsDBNull(dtNPARec.Rows(intCounter)("EndRangeInterest")), 0, dtNPARec.Rows(intCounter)("EndRangeInterest"))
                        dblNPARsnAmtProRate = IIf(IsDBNull(dtNPARec.Rows(intCounter)("AmtProRate")), 0, dtNPARec.Rows(intCounter)("AmtProRate"))
                        dblNPARsnIntProRate = IIf(IsDBNull(dtNPARec.Rows(intCounter)("IntProRate")), 0, dtNPARec.Rows(intCounter)("IntProRate"))
                        intNPARsnPrinProvReqd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("PrinProvReqd")), 0, dtNPARec.Rows(intCounter)("PrinProvReqd"))
                        intCheckPeriod = 0

                        If (intCurrRunBaseType = 3 Or intCurrRunBaseType = 4) And objNPAReason.AdvApply = 1 Then
                            ' Age runs from LimitRenDate, or from the opening date when that is
                            ' null.
                            dtmReasonDate = CDate(IIf(IsDBNull(dtGetAcMast.Rows(0)("LimitRenDate")), dtmOpenDate, dtGetAcMast.Rows(0)("LimitRenDate")))
                            intCheckPeriod = DateDiff("d", dtmReasonDate, dtmWorkingDate)
                            blnIsDateValid = True
                        ElseIf intCurrRunBaseType = 5 And objNPAReason.LoanApply = 1 Then
                            dtmReasonDate = CDate(IIf(IsDBNull(dtGetAcMast.Rows(0)("LimitRenDate")), dtmOpenDate, dtGetAcMast.Rows(0)("LimitRenDate")))
                            intCheckPeriod = DateDiff("d", dtmReasonDate, dtmWorkingDate)
                            blnIsDateValid = True

                        End If
                        ' Same 30-day rounding as before: 45 days gives 2 months and 60 days gives
                        ' exactly 2.
                        If Int(intCheckPeriod / 30) > 0 Then
                            If (intCheckPeriod Mod 30) > 0 Then
                                intCheckPeriod = Int(intCheckPeriod / 30) + 1
                            Else
                                intCheckPeriod = Int(intCheckPeriod / 30)
                            End If
                        Else
                            intCheckPeriod = 0
                        End If
                        ' Any row whose range holds the age sets the flag and the period, even
                        ' when that row cannot change the chosen code. In that case the loop
                        ' carries on to later rows.
                        If intCheckPeriod >= intNPARsnStartPeriod And intCheckPeriod <= intNPARsnEndPeriod And blnIsDateValid = True Then
                            blnLmtRenewalDate = True
                            intLmtRenewalPrd = intCheckPeriod

                        End If


                        ' A row can change the choice only if its code is higher than the one
                        ' picked by an earlier reason. The first such row ends the loop whether or
                        ' not its rates win below.
                        If intCheckPeriod >= intNPARsnStartPeriod And intCheckPeriod <= intNPARsnEndPeriod And blnIsDateValid = True And dtNPARec.Rows(intCounter)("Code") > intNPARsnCode Then
                            blnLmtRenewalDate = True

                            ' The row is adopted if either of its rates is at least the current
                            ' one. For example, with code 2 chosen at rates 10 and 100, a code-3
                            ' row with 25 and 100 is taken, while one with 5 and 50 is not. Code 2
                            ' then stays, although the loop still exits.
                            If dblNPARsnAmtProRate >= dblAmtProRate Then
                                intNPARsnMarkNPA = IIf(IsDBNull(dtNPARec.Rows(intCounter)("MarkAcAsNPA")), 0, dtNPARec.Rows(intCounter)("MarkAcAsNPA"))
                                intNPARsnDrIntInd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("DrIntIndicator")), 0, dtNPARec.Rows(intCounter)("DrIntIndicator"))
                                dblAmtProRate = dblNPARsnAmtProRate
                                dblIntProRate = dblNPARsnIntProRate
                                intNPARsnCode = dtNPARec.Rows(intCounter)("Code")
                            End If

                            ' This test runs even when the first one has already taken the row,
                            ' and it reads the same row, so the result is that row either way. It
                            ' decides only when the row's principal rate is lower.
                            If dblNPARsnIntProRate >= dblIntProRate Then
                                intNPARsnMarkNPA = IIf(IsDBNull(dtNPARec.Rows(intCounter)("MarkAcAsNPA")), 0, dtNPARec.Rows(intCounter)("MarkAcAsNPA"))
                                intNPARsnDrIntInd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("DrIntIndicator")), 0, dtNPARec.Rows(intCounter)("DrIntIndicator"))
                                dblIntProRate = dblNPARsnIntProRate
                                dblAmtProRate = dblNPARsnAmtProRate
                                intNPARsnCode = dtNPARec.Rows(intCounter)("Code")
                            End If

                            ' The clearing uses this row's PrinProvReqd even when neither test
                            ' adopted the row. Rates kept from an earlier reason can therefore
                            ' lose their principal part here.
                            If intNPARsnPrinProvReqd = 0 Then
                                dblAmtProRate = 0
                            End If
                            If blnProvDateInDays = False Then
                                If dtmReasonDate.AddMonths(intNPARsnStartPeriod) < dtmProvGenStartDate Then
                                    If intNPARsnStartPeriod > 1 Then
                                        dtmProvGenStartDate = dtmReasonDate.AddMonths(intNPARsnStartPeriod - 1)
                                        dtmProvGenStartDate = dtmProvGenStartDate.AddDays(1)
                                    Else
                                        dtmProvGenStartDate = dtmReasonDate.AddMonths(intNPARsnStartPeriod)

                                    End If

                                End If
                            Else
                                If (dtmReasonDate.AddDays(intNPARsnStartPeriod) < dtmProvGenStartDate) OrElse dtmProvGenStartDate = Date.MinValue Then
                                    dtmProvGenStartDate = dtmReasonDate.AddDays(intNPARsnStartPeriod)
                                End If

                            End If
                            ' Exit happens even when neither rate test adopted this row, so later
                            ' rows with higher codes are not tried.
                            Exit For

                        End If
                    End If
                Next
            End If
            ' End of 2. Limit renewal date

            '************************************3. Overdue Instalment********************************
            blnIsDateValid = False
            If objNPAReason.GetRecord(3) = True And objNPAIndAcMast.Reason3 = -1 Then
                For intCounter = 0 To dtNPARec.Rows.Count - 1
                    intNPARangeStdAsset = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StdAssets")), 0, dtNPARec.Rows(intCounter)("StdAssets"))

                    If intNPARangeStdAsset = 0 Then
                        intNPARsnStartPeriod = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StartRangeInstallment")), 0, dtNPARec.Rows(intCounter)("StartRangeInstallment"))
                        intNPARsnEndPeriod = IIf(IsDBNull(dtNPARec.Rows(intCounter)("EndRangeInstallment")), 0, dtNPARec.Rows(intCounter)("EndRangeInstallment"))
                        intNPARsnStartRangeDr = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StartRangeInterest")), 0, dtNPARec.Rows(intCounter)("StartRangeInterest"))
                        intNPARsnEndRangeDr = IIf(IsDBNull(dtNPARec.Rows(intCounter)("EndRangeInterest")), 0, dtNPARec.Rows(intCounter)("EndRangeInterest"))
                        dblNPARsnAmtProRate = IIf(IsDBNull(dtNPARec.Rows(intCounter)("AmtProRate")), 0, dtNPARec.Rows(intCounter)("AmtProRate"))
                        dblNPARsnIntProRate = IIf(IsDBNull(dtNPARec.Rows(intCounter)("IntProRate")), 0, dtNPARec.Rows(intCounter)("IntProRate"))
                        intNPARsnPrinProvReqd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("PrinProvReqd")), 0, dtNPARec.Rows(intCounter)("PrinProvReqd"))
                        intCheckPeriod = 0
                        ' For base types 3 and 4 this reason never matches: the age ends at 0 and
                        ' blnIsDateValid stays False.
                        If (intCurrRunBaseType = 3 Or intCurrRunBaseType = 4) And objNPAReason.AdvApply = 1 Then
                            intCheckPeriod = DateDiff("m", dtmStartDateForIntProv, dtmWorkingDate)
                            intCheckPeriod = 0

                            blnIsDateValid = False
                        ElseIf intCurrRunBaseType = 5 And objNPAReason.LoanApply = 1 Then
                            ' A null first instalment date falls back to the opening date. The
                            ' first instalment date and frequency read here are also used by the
                            ' overdue interest check that follows.
                            dtmFirstInstallDate = CDate(IIf(IsDBNull(dtGetAcMast.Rows(0)("FirstInstDate")), dtmOpenDate, dtGetAcMast.Rows(0)("FirstInstDate")))
                            intInstallmentFreq = CInt(IIf(IsDBNull(dtGetAcMast.Rows(0)("InstFrequency")), 0, dtGetAcMast.Rows(0)("InstFrequency")))
                            lngNPARsnDueInstallment = CLng(IIf(IsDBNull(dtGetAcMast.Rows(0)("DueInstalment")), 0, dtGetAcMast.Rows(0)("DueInstalment")))
                            lngNPARsnPaidInstallment = CLng(IIf(IsDBNull(dtGetAcMast.Rows(0)("PaidInstalment")), 0, dtGetAcMast.Rows(0)("PaidInstalment")))

                            ' Zero paid instalments are treated as one, so the reason date becomes
                            ' the first instalment date itself.
                            If lngNPARsnPaidInstallment = 0 Then
                                lngNPARsnPaidInstallment = 1
                            End If
                            ' The reason date moves forward by paid instalments minus one, in
                            ' calendar months for frequency 30 or 31 and in frequency days
                            ' otherwise. For example, 4 paid monthly gives three months after the
                            ' first instalment, and 4 paid every 7 days gives 21 days after.
                            If intInstallmentFreq = 30 Or intInstallmentFreq = 31 Then
                                dtmReasonDate = DateAdd("m", lngNPARsnPaidInstallment - 1, dtmFirstInstallDate)
                            Else
                                dtmReasonDate = DateAdd("d", (lngNPARsnPaidInstallment - 1) * intInstallmentFreq, dtmFirstInstallDate)
                            End If
                            blnIsDateValid = True

                            intCheckPeriod = DateDiff("d", dtmReasonDate, dtmWorkingDate)

                            ' The gate divides by the instalment frequency, but the conversion
                            ' still uses 30 days. With frequency 7 and 20 days late, 20/7 passes
                            ' and the 20 days become 1 month. With frequency 30, the same 20 days
                            ' fail the gate and give 0.
                            If Int(intCheckPeriod / intInstallmentFreq) > 0 Then
                                If (intCheckPeriod Mod 30) > 0 Then
                                    intCheckPeriod = Int(intCheckPeriod / 30) + 1
                                Else
                                    intCheckPeriod = Int(intCheckPeriod / 30)
                                End If
                            Else
                                intCheckPeriod = 0
                            End If
                        End If
                        ' The flag and period record the first in-range row, whether or not the
                        ' code test below succeeds for it.
                        If intCheckPeriod >= intNPARsnStartPeriod And intCheckPeriod <= intNPARsnEndPeriod And blnIsDateValid = True Then
                            blnOverDueInstallment = True
                            intOverDueInstallmentPrd = intCheckPeriod
                        End If

                        ' As with limit renewal, only a higher code than the current choice can
                        ' replace it, and the first such row ends the loop.
                        If intCheckPeriod >= intNPARsnStartPeriod And intCheckPeriod <= intNPARsnEndPeriod And blnIsDateValid = True And dtNPARec.Rows(intCounter)("Code") > intNPARsnCode Then
                            blnOverDueInstallment = True

                            If dblNPARsnAmtProRate >= dblAmtProRate Then
                                intNPARsnMarkNPA = IIf(IsDBNull(dtNPARec.Rows(intCounter)("MarkAcAsNPA")), 0, dtNPARec.Rows(intCounter)("MarkAcAsNPA"))
                                intNPARsnDrIntInd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("DrIntIndicator")), 0, dtNPARec.Rows(intCounter)("DrIntIndicator"))
                                dblAmtProRate = dblNPARsnAmtProRate
                                dblIntProRate = dblNPARsnIntProRate
                                intNPARsnCode = dtNPARec.Rows(intCounter)("Code")
                            End If

                            If dblNPARsnIntProRate >= dblIntProRate Then
                                intNPARsnMarkNPA = IIf(IsDBNull(dtNPARec.Rows(intCounter)("MarkAcAsNPA")), 0, dtNPARec.Rows(intCounter)("MarkAcAsNPA"))
                                intNPARsnDrIntInd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("DrIntIndicator")), 0, dtNPARec.Rows(intCounter)("DrIntIndicator"))
                                dblIntProRate = dblNPARsnIntProRate
                                dblAmtProRate = dblNPARsnAmtProRate
                                intNPARsnCode = dtNPARec.Rows(intCounter)("Code")
                            End If

                            ' The clearing again follows this row's PrinProvReqd, not that of the
                            ' row finally chosen.
                            If intNPARsnPrinProvReqd = 0 Then
                                dblAmtProRate = 0
                            End If
                            If blnProvDateInDays = False Then
                                If dtmReasonDate.AddMonths(intNPARsnStartPeriod) < dtmProvGenStartDate Then
                                    If intNPARsnStartPeriod > 1 Then
                                        dtmProvGenStartDate = dtmReasonDate.AddMonths(intNPARsnStartPeriod - 1)
                                        dtmProvGenStartDate = dtmProvGenStartDate.AddDays(1)
                                    Else
                                        dtmProvGenStartDate = dtmReasonDate.AddMonths(intNPARsnStartPeriod)

                                    End If

                                End If
                            Else
                                If (dtmReasonDate.AddDays(intNPARsnStartPeriod) < dtmProvGenStartDate) OrElse dtmProvGenStartDate = Date.MinValue Then
                                    dtmProvGenStartDate = dtmReasonDate.AddDays(intNPARsnStartPeriod)
                                End If

                            End If
                            Exit For
                        End If
                    End If
                Next
            End If
            ' End of 3. Overdue Instalment

            '************************************4. Overdue Interest********************************
            blnIsDateValid = False
            ' Overdue interest can be skipped entirely for one configured bank before any row is
            ' tried, and the jump leaves earlier choices untouched.
            If objNPAReason.GetRecord(4) = True And objNPAIndAcMast.Reason4 = -1 Then
                If (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper = "SSBL" Then
                    ' The skip happens when getOverdueDays returns under 3 for the Overdue5 and
                    ' instalment amounts. intInstallmentFreq is the value read by the overdue
                    ' instalment check, or 0 when that check did not read it.
                    If getOverdueDays(basGen.GetDecimalValue(dtGetAcMast.Rows(0)("Overdue5")), intInstallmentFreq, basGen.GetDecimalValue(dtGetAcMast.Rows(0)("InstalmentAmount")), True) < 3 Then
                        GoTo SkipOverDueInterest
                    End If
                End If
                ' The paid-versus-due comparison is evaluated for every bank, but only the same
                ' configured bank jumps past the reason when paid instalments exceed due ones.
                If IIf(IsDBNull(dtGetAcMast.Rows(0)("PaidInstalment")), 0, dtGetAcMast.Rows(0)("PaidInstalment")) > basGen.GetIntegerValue(IIf(IsDBNull(dtGetAcMast.Rows(0)("DueInstalment")), 0, dtGetAcMast.Rows(0)("DueInstalment"))) Then
                    If (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper = "SSBL" Then
                        GoTo SkipOverDueInterest
                    End If
                End If
                For intCounter = 0 To dtNPARec.Rows.Count - 1
                    intNPARangeStdAsset = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StdAssets")), 0, dtNPARec.Rows(intCounter)("StdAssets"))

                    If intNPARangeStdAsset = 0 Then
                        intNPARsnStartPeriod = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StartRangeInstallment")), 0, dtNPARec.Rows(intCounter)("StartRangeInstallment"))
                        intNPARsnEndPeriod = IIf(IsDBNull(dtNPARec.Rows(intCounter)("EndRangeInstallment")), 0, dtNPARec.Rows(intCounter)("EndRangeInstallment"))
                        intNPARsnStartRangeDr = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StartRangeInterest")), 0, dtNPARec.Rows(intCounter)("StartRangeInterest"))
                        intNPARsnEndRangeDr = IIf(IsDBNull(dtNPARec.Rows(intCounter)("EndRangeInterest")), 0, dtNPARec.Rows(intCounter)("EndRangeInterest"))
                        dblNPARsnAmtProRate = IIf(IsDBNull(dtNPARec.Rows(intCounter)("AmtProRate")), 0, dtNPARec.Rows(intCounter)("AmtProRate"))
                        dblNPARsnIntProRate = IIf(IsDBNull(dtNPARec.Rows(intCounter)("IntProRate")), 0, dtNPARec.Rows(intCounter)("IntProRate"))
                        intNPARsnPrinProvReqd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("PrinProvReqd")), 0, dtNPARec.Rows(intCounter)("PrinProvReqd"))
                        intCheckPeriod = 0
                        If (intCurrRunBaseType = 3 Or intCurrRunBaseType = 4) And objNPAReason.AdvApply = 1 Then
                            ' For base types 3 and 4, age runs from the start of pending interest,
                            ' which has already been defaulted to the working date when none was
                            ' found.
                            intCheckPeriod = DateDiff("d", dtmStartDateForIntProv, dtmWorkingDate)
                            blnIsDateValid = True

                        ElseIf intCurrRunBaseType = 5 And objNPAReason.LoanApply = 1 Then
                            ' For base type 5, age runs from the later of the pending-interest
                            ' start and the first instalment date, capped at the working date. For
                            ' example, pending since 100 days back and a first instalment 40 days
                            ' back give 40 days, which is 2 months.
                            dtmLastInterestDate = dtmStartDateForIntProv
                            If IsDate(dtmStartDateForIntProv) And IsDate(dtmFirstInstallDate) Then
                                ' dtmFirstInstallDate is set only by the base-type-5 overdue
                                ' instalment check. When that check did not run it is
                                ' Date.MinValue, and the pending-interest start is used instead.
                                If Not dtmStartDateForIntProv = Date.MinValue And Not dtmFirstInstallDate = Date.MinValue Then
                                    If dtmFirstInstallDate > dtmStartDateForIntProv Then
                                        dtmLastInterestDate = dtmFirstInstallDate
                                        If dtmLastInterestDate > dtmWorkingDate Then
                                            dtmLastInterestDate = dtmWorkingDate
                                        End If

                                    End If
                                End If

                            End If
                            intCheckPeriod = DateDiff("d", dtmLastInterestDate, dtmWorkingDate)
                            blnIsDateValid = True
                        End If
                        ' 61 days becomes 3 months, because the 1-day remainder rounds up.
                        If Int(intCheckPeriod / 30) > 0 Then
                            If (intCheckPeriod Mod 30) > 0 Then
                                intCheckPeriod = Int(intCheckPeriod / 30) + 1
                            Else
                                intCheckPeriod = Int(intCheckPeriod / 30)
                            End If
                        Else
                            intCheckPeriod = 0
                        End If
                        If intCheckPeriod >= intNPARsnStartPeriod And intCheckPeriod <= intNPARsnEndPeriod And blnIsDateValid = True Then
                            blnOverDueInterest = True
                            intOverDueInterestPrd = intCheckPeriod
                        End If
                        ' The code and rate rules match the earlier reasons; a higher code is
                        ' required, and either rate at or above the current one adopts the row.
                        If intCheckPeriod >= intNPARsnStartPeriod And intCheckPeriod <= intNPARsnEndPeriod And blnIsDateValid = True And dtNPARec.Rows(intCounter)("Code") > intNPARsnCode Then
                            blnOverDueInterest = True

                            If dblNPARsnAmtProRate >= dblAmtProRate Then
                                intNPARsnMarkNPA = IIf(IsDBNull(dtNPARec.Rows(intCounter)("MarkAcAsNPA")), 0, dtNPARec.Rows(intCounter)("MarkAcAsNPA"))
                                intNPARsnDrIntInd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("DrIntIndicator")), 0, dtNPARec.Rows(intCounter)("DrIntIndicator"))
                                dblAmtProRate = dblNPARsnAmtProRate
                                dblIntProRate = dblNPARsnIntProRate
                                intNPARsnCode = dtNPARec.Rows(intCounter)("Code")
                            End If

                            If dblNPARsnIntProRate >= dblIntProRate Then
                                intNPARsnMarkNPA = IIf(IsDBNull(dtNPARec.Rows(intCounter)("MarkAcAsNPA")), 0, dtNPARec.Rows(intCounter)("MarkAcAsNPA"))
                                intNPARsnDrIntInd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("DrIntIndicator")), 0, dtNPARec.Rows(intCounter)("DrIntIndicator"))
                                dblIntProRate = dblNPARsnIntProRate
                                dblAmtProRate = dblNPARsnAmtProRate
                                intNPARsnCode = dtNPARec.Rows(intCounter)("Code")
                            End If

                            If intNPARsnPrinProvReqd = 0 Then
                                dblAmtProRate = 0
                            End If
                            If blnProvDateInDays = False Then
                                If dtmReasonDate.AddMonths(intNPARsnStartPeriod) < dtmProvGenStartDate Then
                                    If intNPARsnStartPeriod > 1 Then
                                        dtmProvGenStartDate = dtmReasonDate.AddMonths(intNPARsnStartPeriod - 1)
                                        dtmProvGenStartDate = dtmProvGenStartDate.AddDays(1)
                                    Else
                                        dtmProvGenStartDate = dtmReasonDate.AddMonths(intNPARsnStartPeriod)

                                    End If

                                End If
                            Else
                                If (dtmReasonDate.AddDays(intNPARsnStartPeriod) < dtmProvGenStartDate) OrElse dtmProvGenStartDate = Date.MinValue Then
                                    dtmProvGenStartDate = dtmReasonDate.AddDays(intNPARsnStartPeriod)
                                End If

                            End If
                            Exit For
                        End If
                    End If
                Next
            End If
' Both skips for the configured bank land here, so the flags and rates stay as the earlier reasons
' left them.
SkipOverDueInterest:
            ' End of 4. Overdue Interest

            '************************************5. Excess DP********************************
            blnIsDateValid = False
            If objNPAReason.GetRecord(5) = True And objNPAIndAcMast.Reason5 = -1 Then
                For intCounter = 0 To dtNPARec.Rows.Count - 1
                    intNPARangeStdAsset = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StdAssets")), 0, dtNPARec.Rows(intCounter)("StdAssets"))

                    If intNPARangeStdAsset = 0 Then
                        intNPARsnStartPeriod = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StartRangeInstallment")), 0, dtNPARec.Rows(intCounter)("StartRangeInstallment"))
                        intNPARsnEndPeriod = IIf(IsDBNull(dtNPARec.Rows(intCounter)("EndRangeInstallment")), 0, dtNPARec.Rows(intCounter)("EndRangeInstallment"))
                        intNPARsnStartRangeDr = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StartRangeInterest")), 0, dtNPARec.Rows(intCounter)("StartRangeInterest"))
                        intNPARsnEndRangeDr = IIf(IsDBNull(dtNPARec.Rows(intCounter)("EndRangeInterest")), 0, dtNPARec.Rows(intCounter)("EndRangeInterest"))
                        dblNPARsnAmtProRate = IIf(IsDBNull(dtNPARec.Rows(intCounter)("AmtProRate")), 0, dtNPARec.Rows(intCounter)("AmtProRate"))
                        dblNPARsnIntProRate = IIf(IsDBNull(dtNPARec.Rows(intCounter)("IntProRate")), 0, dtNPARec.Rows(intCounter)("IntProRate"))
                        intNPARsnPrinProvReqd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("PrinProvReqd")), 0, dtNPARec.Rows(intCounter)("PrinProvReqd"))
                        intCheckPeriod = 0

                        ' For base types 3 and 4, age runs from the TOD date. When that date is
                        ' Date.MinValue the age stays 0 but the check is still valid, so a row
                        ' whose range starts at 0 can match.
                        If (intCurrRunBaseType = 3 Or intCurrRunBaseType = 4) And objNPAReason.AdvApply = 1 Then
                            If IsDate(dtmTODDate) And Not dtmTODDate = Date.MinValue Then
                                intCheckPeriod = DateDiff("d", dtmTODDate, dtmWorkingDate)
                            End If
                            blnIsDateValid = True

                        ElseIf intCurrRunBaseType = 5 And objNPAReason.LoanApply = 1 Then
                            ' Base type 5 never matches excess DP.
                            intCheckPeriod = 0
                            blnIsDateValid = False
                        End If
                        ' A TOD date 31 days back gives 2 months; 30 days back gives exactly 1.
                        If Int(intCheckPeriod / 30) > 0 Then
                            If (intCheckPeriod Mod 30) > 0 Then
                                intCheckPeriod = Int(intCheckPeriod / 30) + 1
                            Else
                                intCheckPeriod = Int(intCheckPeriod / 30)
                            End If
                        Else
                            intCheckPeriod = 0
                        End If
                        If intCheckPeriod >= intNPARsnStartPeriod And intCheckPeriod <= intNPARsnEndPeriod And blnIsDateValid = True Then
                            blnExcessDP = True
                            intExcessDPPrd = intCheckPeriod
                        End If

                        ' A higher-coded in-range row replaces the choice under the same two rate
                        ' tests, then ends the loop.
                        If intCheckPeriod >= intNPARsnStartPeriod And intCheckPeriod <= intNPARsnEndPeriod And blnIsDateValid = True And dtNPARec.Rows(intCounter)("Code") > intNPARsnCode Then
                            blnExcessDP = True

                            If dblNPARsnAmtProRate >= dblAmtProRate Then
                                intNPARsnMarkNPA = IIf(IsDBNull(dtNPARec.Rows(intCounter)("MarkAcAsNPA")), 0, dtNPARec.Rows(intCounter)("MarkAcAsNPA"))
                                intNPARsnDrIntInd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("DrIntIndicator")), 0, dtNPARec.Rows(intCounter)("DrIntIndicator"))
                                dblAmtProRate = dblNPARsnAmtProRate
                                dblIntProRate = dblNPARsnIntProRate
                                intNPARsnCode = dtNPARec.Rows(intCounter)("Code")
                            End If

                            If dblNPARsnIntProRate >= dblIntProRate Then
                                intNPARsnMarkNPA = IIf(IsDBNull(dtNPARec.Rows(intCounter)("MarkAcAsNPA")), 0, dtNPARec.Rows(intCounter)("MarkAcAsNPA"))
                                intNPARsnDrIntInd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("DrIntIndicator")), 0, dtNPARec.Rows(intCounter)("DrIntIndicator"))
                                dblIntProRate = dblNPARsnIntProRate
                                dblAmtProRate = dblNPARsnAmtProRate
                                intNPARsnCode = dtNPARec.Rows(intCounter)("Code")
                            End If

                            If intNPARsnPrinProvReqd = 0 Then
                                dblAmtProRate = 0
                            End If

                            If blnProvDateInDays = False Then
                                If dtmReasonDate.AddMonths(intNPARsnStartPeriod) < dtmProvGenStartDate Then
                                    If intNPARsnStartPeriod > 1 Then
                                        dtmProvGenStartDate = dtmReasonDate.AddMonths(intNPARsnStartPeriod - 1)
                                        dtmProvGenStartDate = dtmProvGenStartDate.AddDays(1)
                                    Else
                                        dtmProvGenStartDate = dtmReasonDate.AddMonths(intNPARsnStartPeriod)

                                    End If

                                End If
                            Else
                                If (dtmReasonDate.AddDays(intNPARsnStartPeriod) < dtmProvGenStartDate) OrElse dtmProvGenStartDate = Date.MinValue Then
                                    dtmProvGenStartDate = dtmReasonDate.AddDays(intNPARsnStartPeriod)
                                End If

                            End If
                            Exit For
                        End If
                    End If
                Next
            End If
            ' End of 5. Excess DP

            '************************************7. Stock renewal date********************************
            blnIsDateValid = False
            ' Stock renewal is checked only when the account row has a stockrendate. Unlike the
            ' other date reasons there is no fallback to the opening date, so a null date leaves
            ' every row invalid.
            If objNPAReason.GetRecord(7) = True And objNPAIndAcMast.Reason6 = -1 Then
                For intCounter = 0 To dtNPARec.Rows.Count - 1
                    intNPARangeStdAsset = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StdAssets")), 0, dtNPARec.Rows(intCounter)("StdAssets"))

                    If intNPARangeStdAsset = 0 Then
                        intNPARsnStartPeriod = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StartRangeInstallment")), 0, dtNPARec.Rows(intCounter)("StartRangeInstallment"))
                        intNPARsnEndPeriod = IIf(IsDBNull(dtNPARec.Rows(intCounter)("EndRangeInstallment")), 0, dtNPARec.Rows(intCounter)("EndRangeInstallment"))
                        intNPARsnStartRangeDr = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StartRangeInterest")), 0, dtNPARec.Rows(intCounter)("StartRangeInterest"))
                        intNPARsnEndRangeDr = IIf(IsDBNull(dtNPARec.Rows(intCounter)("EndRangeInterest")), 0, dtNPARec.Rows(intCounter)("EndRangeInterest"))
                        dblNPARsnAmtProRate = IIf(IsDBNull(dtNPARec.Rows(intCounter)("AmtProRate")), 0, dtNPARec.Rows(intCounter)("AmtProRate"))
                        dblNPARsnIntProRate = IIf(IsDBNull(dtNPARec.Rows(intCounter)("IntProRate")), 0, dtNPARec.Rows(intCounter)("IntProRate"))
                        intNPARsnPrinProvReqd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("PrinProvReqd")), 0, dtNPARec.Rows(intCounter)("PrinProvReqd"))
                        intCheckPeriod = 0

                        If (intCurrRunBaseType = 3 Or intCurrRunBaseType = 4) And objNPAReason.AdvApply = 1 And IsDBNull(dtGetAcMast.Rows(0)("stockrendate")) = False Then
                            dtmReasonDate = dtGetAcMast.Rows(0)("stockrendate")
                            intCheckPeriod = DateDiff("d", dtmReasonDate, dtmWorkingDate)
                            blnIsDateValid = True

                        ElseIf intCurrRunBaseType = 5 And objNPAReason.LoanApply = 1 And IsDBNull(dtGetAcMast.Rows(0)("stockrendate")) = False Then
                            dtmReasonDate = dtGetAcMast.Rows(0)("stockrendate")
                            intCheckPeriod = DateDiff("d", dtmReasonDate, dtmWorkingDate)
                            blnIsDateValid = True

                        End If
                        ' 150 days gives exactly 5 months; 151 days gives 6.
                        If Int(intCheckPeriod / 30) > 0 Then
                            If (intCheckPeriod Mod 30) > 0 Then
                                intCheckPeriod = Int(intCheckPeriod / 30) + 1
                            Else
                                intCheckPeriod = Int(intCheckPeriod / 30)
                            End If
                        Else
                            intCheckPeriod = 0
                        End If

                        If intCheckPeriod >= intNPARsnStartPeriod And intCheckPeriod <= intNPARsnEndPeriod And blnIsDateValid = True Then
                            blnStockRenDate = True
                            intStockRenPrd = intCheckPeriod

                        End If
                        ' An in-range row with a higher code competes on rates exactly as in the
                        ' earlier reasons.
                        If intCheckPeriod >= intNPARsnStartPeriod And intCheckPeriod <= intNPARsnEndPeriod And blnIsDateValid = True And dtNPARec.Rows(intCounter)("Code") > intNPARsnCode Then
                            blnStockRenDate = True

                            If dblNPARsnAmtProRate >= dblAmtProRate Then
                                intNPARsnMarkNPA = IIf(IsDBNull(dtNPARec.Rows(intCounter)("MarkAcAsNPA")), 0, dtNPARec.Rows(intCounter)("MarkAcAsNPA"))
                                intNPARsnDrIntInd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("DrIntIndicator")), 0, dtNPARec.Rows(intCounter)("DrIntIndicator"))
                                dblAmtProRate = dblNPARsnAmtProRate
                                dblIntProRate = dblNPARsnIntProRate
                                intNPARsnCode = dtNPARec.Rows(intCounter)("Code")
                            End If

                            If dblNPARsnIntProRate >= dblIntProRate Then
                                intNPARsnMarkNPA = IIf(IsDBNull(dtNPARec.Rows(intCounter)("MarkAcAsNPA")), 0, dtNPARec.Rows(intCounter)("MarkAcAsNPA"))
                                intNPARsnDrIntInd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("DrIntIndicator")), 0, dtNPARec.Rows(intCounter)("DrIntIndicator"))
                                dblIntProRate = dblNPARsnIntProRate
                                dblAmtProRate = dblNPARsnAmtProRate
                                intNPARsnCode = dtNPARec.Rows(intCounter)("Code")
                            End If

                            If intNPARsnPrinProvReqd = 0 Then
                                dblAmtProRate = 0
                            End If
                            If blnProvDateInDays = False Then
                                If dtmReasonDate.AddMonths(intNPARsnStartPeriod) < dtmProvGenStartDate Then
                                    If intNPARsnStartPeriod > 1 Then
                                        dtmProvGenStartDate = dtmReasonDate.AddMonths(intNPARsnStartPeriod - 1)
                                        dtmProvGenStartDate = dtmProvGenStartDate.AddDays(1)
                                    Else
                                        dtmProvGenStartDate = dtmReasonDate.AddMonths(intNPARsnStartPeriod)

                                    End If

                                End If
                            Else
                                If (dtmReasonDate.AddDays(intNPARsnStartPeriod) < dtmProvGenStartDate) OrElse dtmProvGenStartDate = Date.MinValue Then
                                    dtmProvGenStartDate = dtmReasonDate.AddDays(intNPARsnStartPeriod)
                                End If

                            End If
                            Exit For
                        End If
                    End If
                Next
            End If
            '-- End of 7. Stock Renewal Date

            '************************************Due Interest recovery pending********************************
            blnIsDateValid = False
            ' Receivable recovery applies to both base-type paths and measures from the last
            ' receivable date.
            If objNPAReason.GetRecord(10) = True And objNPAIndAcMast.Reason10 = -1 Then
                For intCounter = 0 To dtNPARec.Rows.Count - 1
                    intNPARangeStdAsset = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StdAssets")), 0, dtNPARec.Rows(intCounter)("StdAssets"))

                    If intNPARangeStdAsset = 0 Then
                        ' This reason uses StartRangeReceivable and EndRangeReceivable instead of
                        ' the instalment range columns.
                        intNPARsnStartRangeDrI = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StartRangeReceivable")), 0, dtNPARec.Rows(intCounter)("StartRangeReceivable"))
                        intNPARsnEndRangeDrI = IIf(IsDBNull(dtNPARec.Rows(intCounter)("EndRangeReceivable")), 0, dtNPARec.Rows(intCounter)("EndRangeReceivable"))
                        dblNPARsnAmtProRate = IIf(IsDBNull(dtNPARec.Rows(intCounter)("AmtProRate")), 0, dtNPARec.Rows(intCounter)("AmtProRate"))
                        dblNPARsnIntProRate = IIf(IsDBNull(dtNPARec.Rows(intCounter)("IntProRate")), 0, dtNPARec.Rows(intCounter)("IntProRate"))
                        intNPARsnPrinProvReqd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("PrinProvReqd")), 0, dtNPARec.Rows(intCounter)("PrinProvReqd"))
                        intCheckPeriod = 0

                        If (intCurrRunBaseType = 3 Or intCurrRunBaseType = 4) And objNPAReason.AdvApply = 1 Then
                            ' Age for this reason always comes from dtmDueDate. A null receivable
                            ' date makes it 0 days.
                            intCheckPeriod = DateDiff("d", dtmDueDate, dtmWorkingDate)
                            blnIsDateValid = True

                        ElseIf intCurrRunBaseType = 5 And objNPAReason.LoanApply = 1 Then
                            intCheckPeriod = DateDiff("d", dtmDueDate, dtmWorkingDate)
                            blnIsDateValid = True
                            blnIsDateValid = True

                        End If
                        ' A receivable date 10 days back gives 0 months, so only rows whose
                        ' receivable range starts at 0 can match.
                        If Int(intCheckPeriod / 30) > 0 Then
                            If (intCheckPeriod Mod 30) > 0 Then
                                intCheckPeriod = Int(intCheckPeriod / 30) + 1
                            Else
                                intCheckPeriod = Int(intCheckPeriod / 30)
                            End If
                        Else
                            intCheckPeriod = 0
                        End If

                        If intCheckPeriod >= intNPARsnStartRangeDrI And intCheckPeriod <= intNPARsnEndRangeDrI And blnIsDateValid = True Then
                            blnDueInterestChgRec = True
                            intDueInterestChgRecPrd = intCheckPeriod

                        End If
                        ' A higher-coded row in the receivable range replaces the choice under the
                        ' usual rate tests and ends the loop.
                        If intCheckPeriod >= intNPARsnStartRangeDrI And intCheckPeriod <= intNPARsnEndRangeDrI And blnIsDateValid = True And dtNPARec.Rows(intCounter)("Code") > intNPARsnCode Then
                            blnDueInterestChgRec = True

                            If dblNPARsnAmtProRate >= dblAmtProRate Then
                                intNPARsnMarkNPA = IIf(IsDBNull(dtNPARec.Rows(intCounter)("MarkAcAsNPA")), 0, dtNPARec.Rows(intCounter)("MarkAcAsNPA"))
                                intNPARsnDrIntInd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("DrIntIndicator")), 0, dtNPARec.Rows(intCounter)("DrIntIndicator"))
                                dblAmtProRate = dblNPARsnAmtProRate
                                dblIntProRate = dblNPARsnIntProRate
                                intNPARsnCode = dtNPARec.Rows(intCounter)("Code")
                            End If

                            If dblNPARsnIntProRate >= dblIntProRate Then
                                intNPARsnMarkNPA = IIf(IsDBNull(dtNPARec.Rows(intCounter)("MarkAcAsNPA")), 0, dtNPARec.Rows(intCounter)("MarkAcAsNPA"))
                                intNPARsnDrIntInd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("DrIntIndicator")), 0, dtNPARec.Rows(intCounter)("DrIntIndicator"))
                                dblIntProRate = dblNPARsnIntProRate
                                dblAmtProRate = dblNPARsnAmtProRate
                                intNPARsnCode = dtNPARec.Rows(intCounter)("Code")
                            End If

                            If intNPARsnPrinProvReqd = 0 Then
                                dblAmtProRate = 0
                            End If
                            If blnProvDateInDays = False Then
                                If dtmReasonDate.AddMonths(intNPARsnStartPeriod) < dtmProvGenStartDate Then
                                    If intNPARsnStartRangeDrI > 1 Then
                                        dtmProvGenStartDate = dtmReasonDate.AddMonths(intNPARsnStartRangeDrI - 1)
                                        dtmProvGenStartDate = dtmProvGenStartDate.AddDays(1)
                                    Else
                                        dtmProvGenStartDate = dtmReasonDate.AddMonths(intNPARsnStartRangeDrI)

                                    End If

                                End If
                            Else
                                If (dtmReasonDate.AddDays(intNPARsnStartRangeDrI) < dtmProvGenStartDate) OrElse dtmProvGenStartDate = Date.MinValue Then
                                    dtmProvGenStartDate = dtmReasonDate.AddDays(intNPARsnStartRangeDrI)
                                End If

                            End If
                            Exit For

                        End If
                    End If
                Next
            End If
            '-- End of Due Interest recovery pending

            '************************************9. NPA Date********************************
            blnIsDateValid = False
            ' The NPA date reason runs only for the bank short name tested here or under bank
            ' nature 20.
            If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "VSB" OrElse GetBankNature() = 20 Then

                If objNPAReason.GetRecord(9) = True And objNPAIndAcMast.Reason9 = -1 Then
                    For intCounter = 0 To dtNPARec.Rows.Count - 1
                        If intCounter = 0 Then
                            ' intSlabCode is the first row's end range, taken even when that row
                            ' is then skipped as a StdAssets row.
                            intSlabCode = IIf(IsDBNull(dtNPARec.Rows(intCounter)("EndRangeInstallment")), 0, dtNPARec.Rows(intCounter)("EndRangeInstallment"))
                        End If
                        intNPARangeStdAsset = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StdAssets")), 0, dtNPARec.Rows(intCounter)("StdAssets"))

                        If intNPARangeStdAsset = 0 Then
                            intNPARsnStartPeriod = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StartRangeInstallment")), 0, dtNPARec.Rows(intCounter)("StartRangeInstallment"))
                            intNPARsnEndPeriod = IIf(IsDBNull(dtNPARec.Rows(intCounter)("EndRangeInstallment")), 0, dtNPARec.Rows(intCounter)("EndRangeInstallment"))
                            intNPARsnStartRangeDr = IIf(IsDBNull(dtNPARec.Rows(intCounter)("StartRangeInterest")), 0, dtNPARec.Rows(intCounter)("StartRangeInterest"))
                            intNPARsnEndRangeDr = IIf(IsDBNull(dtNPARec.Rows(intCounter)("EndRangeInterest")), 0, dtNPARec.Rows(intCounter)("EndRangeInterest"))
                            dblNPARsnAmtProRate = IIf(IsDBNull(dtNPARec.Rows(intCounter)("AmtProRate")), 0, dtNPARec.Rows(intCounter)("AmtProRate"))
                            dblNPARsnIntProRate = IIf(IsDBNull(dtNPARec.Rows(intCounter)("IntProRate")), 0, dtNPARec.Rows(intCounter)("IntProRate"))
                            intNPARsnPrinProvReqd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("PrinProvReqd")), 0, dtNPARec.Rows(intCounter)("PrinProvReqd"))
                            intCheckPeriod = 0

                            If (intCurrRunBaseType = 3 Or intCurrRunBaseType = 4) And objNPAReason.AdvApply = 1 Then
                                ' Age runs from the account's NPADAte, or from the opening date
                                ' when that is null.
                                dtmReasonDate = CDate(IIf(IsDBNull(dtGetAcMast.Rows(0)("NPADAte")), dtmOpenDate, dtGetAcMast.Rows(0)("NPADAte")))
                                intCheckPeriod = DateDiff("d", dtmReasonDate, dtmWorkingDate)
                                blnIsDateValid = True

                            ElseIf intCurrRunBaseType = 5 And objNPAReason.LoanApply = 1 Then
                                dtmReasonDate = CDate(IIf(IsDBNull(dtGetAcMast.Rows(0)("NPADAte")), dtmOpenDate, dtGetAcMast.Rows(0)("NPADAte")))
                                intCheckPeriod = DateDiff("d", dtmReasonDate, dtmWorkingDate)
                                blnIsDateValid = True

                            End If
                            ' 365 days gives 13 months: 12 whole months plus a 5-day remainder.
                            If Int(intCheckPeriod / 30) > 0 Then
                                If (intCheckPeriod Mod 30) > 0 Then
                                    intCheckPeriod = Int(intCheckPeriod / 30) + 1
                                Else
                                    intCheckPeriod = Int(intCheckPeriod / 30)
                                End If
                            Else
                                intCheckPeriod = 0
                            End If

                            ' Later rows whose bounds reach the first row's end are shifted down
                            ' by it, so they measure months beyond the first slab. For example,
                            ' with a first row of 0 to 12, a second row of 13 to 24 becomes 1 to
                            ' 12. An account 5 months past its NPA date then fits both, and the
                            ' first row whose code beats the current choice wins.
                            If intCounter > 0 And intNPARsnStartPeriod >= intSlabCode Then
                                intNPARsnStartPeriod = intNPARsnStartPeriod - intSlabCode
                            End If

                            If intCounter > 0 And intNPARsnEndPeriod >= intSlabCode Then
                                intNPARsnEndPeriod = intNPARsnEndPeriod - intSlabCode
                            End If

                            ' Unlike the earlier reasons, a match here takes the row's rates
                            ' without comparing them, so it can lower rates chosen before. It
                            ' records no period, and blnNPADATE is not written to the list row or
                            ' the master entry.
                            If intCheckPeriod >= intNPARsnStartPeriod And intCheckPeriod <= intNPARsnEndPeriod And blnIsDateValid = True And dtNPARec.Rows(intCounter)("Code") > intNPARsnCode Then

                                intNPARsnMarkNPA = IIf(IsDBNull(dtNPARec.Rows(intCounter)("MarkAcAsNPA")), 0, dtNPARec.Rows(intCounter)("MarkAcAsNPA"))
                                intNPARsnDrIntInd = IIf(IsDBNull(dtNPARec.Rows(intCounter)("DrIntIndicator")), 0, dtNPARec.Rows(intCounter)("DrIntIndicator"))
                                intNPARsnCode = dtNPARec.Rows(intCounter)("Code")

                                blnNPADATE = True

                                dblAmtProRate = dblNPARsnAmtProRate
                                dblIntProRate = dblNPARsnIntProRate

                                If intNPARsnPrinProvReqd = 0 Then
                                    dblAmtProRate = 0
                                End If

                                Exit For

                            End If
                        End If
                    Next
                End If
            End If
            '-- End of 9. NPA Date

            If (blnDocRenewalDate Or blnLmtRenewalDate Or blnOverDueInstallment Or blnOverDueInterest Or blnExcessDP Or blnStockRenDate Or blnDueInterestChgRec Or blnNPADATE) And blnForOnlyCalculation = True Then
                ' List-only mode appends one row and returns True before any NPA master,
                ' provision, voucher or account marking is written. dtNPAList must then be
                ' supplied and carry these columns. When no reason matched, list-only mode
                ' does not return here, skips the branch at the end that reverses the NPA
                ' master and provisions, and returns True without writing.
                Dim dtrNPAList As DataRow
                dtrNPAList = dtNPAList.NewRow
                dtrNPAList("Acno") = pAcno
                ' Branch code is the first four digits of the account number's text; for example,
                ' account 123400000789 gives 1234.
                dtrNPAList("BranchCode") = Val(Mid(CStr(pAcno), 1, 4))
                dtrNPAList("DateofCal") = pWorkingDate
                dtrNPAList("EffDate") = pWorkingDate
                ' The listed code is the one picked by the reason checks, before the downgrade
                ' rule near the end can replace it with the current code.
                dtrNPAList("NPACode") = intNPARsnCode
                dtrNPAList("NPASubCode") = intNpaSubCode
                dtrNPAList("NPAReason1") = IIf(blnDocRenewalDate = True, 1, 0)
                dtrNPAList("NPAReason2") = IIf(blnLmtRenewalDate = True, 1, 0)
                dtrNPAList("NPAReason3") = IIf(blnOverDueInstallment = True, 1, 0)
                dtrNPAList("NPAReason4") = IIf(blnOverDueInterest = True, 1, 0)
                dtrNPAList("NPAReason5") = IIf(blnExcessDP = True, 1, 0)
                dtrNPAList("NPAReason7") = IIf(blnStockRenDate = True, 1, 0)
                dtrNPAList("NPAReason10") = IIf(blnDueInterestChgRec = True, 1, 0)
                dtrNPAList("OperatorID") = pOpr

                dtNPAList.Rows.Add(dtrNPAList)

                Return True
            End If

            ' From here on the run writes. Any matched reason, including the NPA date reason,
            ' takes this path, and the reason flags decide which NpaReasion fields are set to 1.
            If blnDocRenewalDate Or blnLmtRenewalDate Or blnOverDueInstallment Or blnOverDueInterest Or blnExcessDP Or blnStockRenDate Or blnDueInterestChgRec Or blnNPADATE Then
                If intNPACurrentCode <> intNPARsnCode Then

                    dAcMast = New Solroza.Banking.CBS.CBSData.dAccountMaster
                    If dAcMast.GetNPAAccountCount(pAcno) = 0 Then
                        blnReasonNPADate = True
                    End If

                End If

                ' A changed code, or an account with no master entry yet, reverses the current
                ' entry and inserts a new one with Status 2. An unchanged code refreshes the
                ' existing entry in place with Status 1.
                If intNPARsnCode <> intNPACurrentCode Or Not blnNPA Then
                    ' The entry is reloaded before being marked reversed, so an account that has
                    ' no entry simply skips the reversal.
                    If objAcNPA.GetCurrentNPAAcDetails(pAcno) Then
                        objAcNPA.IsReversed = 1
                        objAcNPA.InsertUpdateRecord(Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Update)
                    End If

                    ' A new object is used for the insert, so values loaded for the reversed entry
                    ' are not reused.
                    objAcNPA = New biNPAAcMaster

                    With objAcNPA
                        .Acno = pAcno
                        .BranchCode = Val(Mid(CStr(pAcno), 1, 4))
                        .DateofCal = pWorkingDate
                        .EffDate = pWorkingDate
                        .NPACode = intNPARsnCode
                        .NPASubCode = intNpaSubCode
                        .NpaReasion1 = IIf(blnDocRenewalDate = True, 1, 0)
                        .NpaReasion2 = IIf(blnLmtRenewalDate = True, 1, 0)
                        .NpaReasion3 = IIf(blnOverDueInstallment = True, 1, 0)
                        .NpaReasion4 = IIf(blnOverDueInterest = True, 1, 0)
                        .NpaReasion5 = IIf(blnExcessDP = True, 1, 0)
                        .NpaReasion7 = IIf(blnStockRenDate = True, 1, 0)
                        .NpaReasion10 = IIf(blnDueInterestChgRec = True, 1, 0)
                        .OperatorID = pOpr
                        .Status = 2
                        .IsReversed = 0
                        .InsertUpdateRecord(Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert)
                    End With

                Else
                    'updating npadate in case of same npacode
                    If objAcNPA.GetCurrentNPAAcDetails(pAcno) Then
                        ' For an unchanged code the loaded entry keeps its calculation and
                        ' effective dates; only the codes, reasons, operator and status are
                        ' updated.
                        With objAcNPA
                            .NPACode = intNPARsnCode
                            .NPASubCode = intNpaSubCode
                            .NpaReasion1 = IIf(blnDocRenewalDate = True, 1, 0)
                            .NpaReasion2 = IIf(blnLmtRenewalDate = True, 1, 0)
                            .NpaReasion3 = IIf(blnOverDueInstallment = True, 1, 0)
                            .NpaReasion4 = IIf(blnOverDueInterest = True, 1, 0)
                            .NpaReasion5 = IIf(blnExcessDP = True, 1, 0)
                            .NpaReasion7 = IIf(blnStockRenDate = True, 1, 0)
                            .NpaReasion10 = IIf(blnDueInterestChgRec = True, 1, 0)
                            .OperatorID = pOpr
                            .Status = 1
                            .InsertUpdateRecord(Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Update)
                        End With
                    End If
                End If

                ' Provisions are rebuilt only when the code changes. With an unchanged code the
                ' existing provision rows stay as they are.
                objNPAProvMast = New biNPAProvisionMaster

                dblTotProvGenAmt = 0
                dblTotProvGenRate = 0
                If intNPACurrentCode <> intNPARsnCode Then
                    dNPAProvMast = New Solroza.Banking.CBS.CBSData.diNPAProvisionMaster
                    dAcMast = New Solroza.Banking.CBS.CBSData.dAccountMaster
                    ' Provisions under the old code are reversed as of the working date. The
                    ' amount and rate the call reports back are discarded by the reset that
                    ' follows.
                    Call dNPAProvMast.GetReverseInt_PrinProvAmt(pAcno, CShort(intNPACurrentCode), pWorkingDate, dblTotProvGenAmt, dblTotProvGenRate, "", 0)
                    dblTotProvGenAmt = 0
                    dblTotProvGenRate = 0
                    Call dNPAProvMast.UpdateStatusWhenReversed(pAcno, CShort(intNPACurrentCode), CType(pBranchCode, Integer), pWorkingDate)
                    ' For an indicator-3 account with a positive NPAInterest amount, vouchers are
                    ' generated, and the account is marked with the new code and 0 in the position
                    ' the final marking fills with the debit interest indicator. Its interest
                    ' master then moves from type 3 to 1 as of the working date.
                    If dblIntRate > 0 And intNPACurrCode = 3 Then
                        Me.GenerateIndInd3Vouchers(pAcno, intCurrRunBaseType, dblIntRate, pBranchCode, pWorkingDate, pOpr, pEntryNode, "", pCurrencyCode)
                        dAcMast.MarkAccountNPA(pAcno, intNPARsnCode, pWorkingDate, 0, 0, intNpaSubCode)

                        'here the int_rate_dr in int_mast_xx should be made to 1 from 3
                        objIntMast.UpdateInterestType3To1(pAcno, pWorkingDate)
                    End If
                    ' Arrears vouchers run for indicator-2 accounts with positive arrears, except
                    ' under bank natures 14 and 15.
                    If GetBankNature() <> 15 AndAlso GetBankNature() <> 14 AndAlso (intNPACurrCode = 2 And dblIntArrears > 0) Then
                        Me.GenerateIntInd7Vouchers(pAcno, intCurrRunBaseType, dblIntArrears, pBranchCode, pWorkingDate, pOpr, pEntryNode, "", pCurrencyCode)
                    End If
                    ' The interest provision is pending interest times the chosen interest rate,
                    ' formatted to two decimals. For example, 12,000 pending at rate 10 gives
                    ' 1,200.00. Nothing is inserted unless the chosen row has MarkAcAsNPA 1 and
                    ' the product is positive.
                    If dblTotIntPrinToProv * dblIntProRate / 100 > 0 And intNPARsnMarkNPA = 1 Then
                        With objNPAProvMast
                            .Acno = pAcno
                            .DateofCalculation = pWorkingDate
                            .NPACode = intNPARsnCode
                            .NPASubCode = intNpaSubCode
                            .BaseAmount = CDec(dblTotIntPrinToProv)
                            .ProvisionRate = CDec(dblIntProRate)
                            .Provision = CDec(Format(dblTotIntPrinToProv * dblIntProRate / 100, "0.00"))
                            .NpaNature = 1
                            .NetAmount = .Provision
                            .OperatorID = pOpr
                            .Status = 2
                            .IsReversed = 0
                            .ToGenerateVoucher = 1
                            ltmpCurrentProvAmt = CDbl(.Provision)
                            .InsertUpdateRecord(Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert)
                        End With
                    End If
                    ' The principal provision is the absolute clear balance less pending interest,
                    ' times the principal rate. For example, a balance of -250,000 with 12,000
                    ' pending at rate 25 gives 238,000 × 25 / 100 = 59,500.00. If pending interest
                    ' exceeds the balance the product is negative and no row is written.
                    If (Math.Abs(dblClrBalance) - dblTotIntPrinToProv) * dblAmtProRate / 100 > 0 And intNPARsnMarkNPA = 1 Then
                        ' The same provision object is refilled for this second insert, so each
                        ' field set for the interest row is set again here. The base amount stored
                        ' is the signed balance, not the reduced base.
                        With objNPAProvMast
                            .Acno = pAcno
                            .DateofCalculation = pWorkingDate
                            .NPACode = intNPARsnCode
                            .NPASubCode = intNpaSubCode
                            .BaseAmount = CDec(dblClrBalance)
                            .ProvisionRate = CDec(dblAmtProRate)
                            .Provision = CDec(Format((Math.Abs(dblClrBalance) - dblTotIntPrinToProv) * dblAmtProRate / 100, "0.00"))
                            .NpaNature = 2
                            .NetAmount = .Provision
                            .OperatorID = pOpr
                            .Status = 2
                            .IsReversed = 0
                            .ToGenerateVoucher = 1

                            ClosingBalance3 = CDbl(.Provision)
                            .InsertUpdateRecord(Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert)

                        End With
                    End If

                End If

                ' An account whose chosen row marks it as NPA gets debit interest indicator 3,
                ' whatever DrIntIndicator that row carried.
                If intNPARsnMarkNPA = 1 Then
                    intNPARsnDrIntInd = 3
                End If
                dAcMast = New Solroza.Banking.CBS.CBSData.dAccountMaster
                ' When the new code is lower than the current one, the current code's parameter
                ' can block the move. For example, with current code 4 and new code 2 under bank
                ' nature 20 and ReverseNotRequired 1, the method leaves with the default False.
                ' The master and provision writes above stay, and the final marking is skipped.
                If intNPACurrentCode > intNPARsnCode Then
                    objindNPAParam = New biNPAParameter
                    If objindNPAParam.GetRecordByCode(CType(intNPACurrentCode, Short)) = True Then
                        If intBankNature = 20 Then
                            If objindNPAParam.ReverseNotRequired = 1 And intNPARsnCode > 1 Then
                                Exit Function
                            End If
                        Else
                            ' Outside bank nature 20, ReverseNotRequired 1 keeps the current
                            ' higher code for the account marking, although the master entry and
                            ' provisions already carry the new code.
                            If objindNPAParam.ReverseNotRequired = 1 Then
                                intNPARsnCode = intNPACurrentCode
                            End If
                        End If
                    End If
                End If

                dAcMast = New Solroza.Banking.CBS.CBSData.dAccountMaster
                ' The account row finally receives the chosen or retained code, the debit interest
                ' indicator and the sub code.
                dAcMast.MarkAccountNPA(pAcno, intNPARsnCode, pWorkingDate, 0, intNPARsnDrIntInd, intNpaSubCode)
                dAcMast = Nothing

            ElseIf blnNPADATE = False And blnForOnlyCalculation = False Then
                ' This branch is reached only outside list-only mode when no reason matched. The
                ' master entry is reversed with the working date as its NormalDate, provisions
                ' under the current code are reversed, and the account is unmarked.
                With objAcNPA
                    If .GetCurrentNPAAcDetails(pAcno) Then
                        .IsReversed = 1
                        .NormalDate = pWorkingDate
                        .InsertUpdateRecord(Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Update)
                    End If
                End With

                dblTotProvGenAmt = 0
                dblTotProvGenRate = 0

                dNPAProvMast = New Solroza.Banking.CBS.CBSData.diNPAProvisionMaster
                Call dNPAProvMast.GetReverseInt_PrinProvAmt(pAcno, CShort(intNPACurrentCode), pWorkingDate, dblTotProvGenAmt, dblTotProvGenRate, "", 0)
                Call dNPAProvMast.UpdateStatusWhenReversed(pAcno, CShort(intNPACurrentCode), CType(pBranchCode, Integer), pWorkingDate)
                dblTotProvGenAmt = 0
                dblTotProvGenRate = 0

                If dAcMast Is Nothing Then dAcMast = New Solroza.Banking.CBS.CBSData.dAccountMaster
                dAcMast.UnMarkAccountNPA(pAcno, True, True, pWorkingDate)

                ' The arrears and indicator-3 vouchers run under the same conditions as on a code
                ' change, but here arrears come first.
                If GetBankNature() <> 15 AndAlso GetBankNature() <> 14 AndAlso (dblIntArrears > 0 And intNPACurrCode = 2) Then
                    Me.GenerateIntInd7Vouchers(pAcno, intCurrRunBaseType, dblIntArrears, pBranchCode, pWorkingDate, pOpr, pEntryNode, "", pCurrencyCode)
                End If

                If dblIntRate > 0 And intNPACurrCode = 3 Then
                    Me.GenerateIndInd3Vouchers(pAcno, intCurrRunBaseType, dblIntRate, pBranchCode, pWorkingDate, pOpr, pEntryNode, "", pCurrencyCode)
                End If
                dblIntArrears = 0
            End If
            ' The writing path, the return-to-normal path and list-only mode with no match all end
            ' here with True.
            Return True
        Catch ex As Exception
            ' Every failure, including a missing dtNPAList in list-only mode, is rethrown
            ' through LANVOVEXError with this method's name.
            Throw LANVOVEXError(ex, "NPAIdentificationForNPAWithAcType", g_modName)
        End Try
    End Function

End Class
