' Decides whether a currently performing loan or advance account should be classified as NPA on a
' working date, and books the matching provisions. The method loads the account's detail row and
' its NPA parameter rows. It then runs seven reason checks in a fixed order: document renewal,
' limit renewal, installment overdue, interest overdue, excess drawing power, stock statement and
' receivable. Each check turns an elapsed day count into rounded months and tests it against each
' parameter row's range. The checks share one running selection (NPA code, principal, interest and
' unsecured rates, mark and debit-interest indicators) that a later check can replace only with a
' row of higher code. If any reason matches, the NPA master history is updated, interest and
' principal provision rows are inserted, the account is marked NPA and True is returned; otherwise
' no record is inserted and False is returned.
Imports System.Data
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Configuration

Partial Public Class bNpaCal
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns False and appends a pipe-terminated message to pOutError when the base type is not 4
    ''' or 5, the account detail row is missing, a needed sub code is 0, or no parameter rows exist.
    ''' Returns False with pOutError untouched when no reason matches. Exceptions are wrapped and
    ''' rethrown rather than turned into False. pWorkingDate is the as-of date for every day count
    ''' and the date stamped on every inserted record.
    ''' </summary>
    Public Function NPAIdentificationForNonNPA(ByVal pAcno As Double, ByVal pBaseType As Integer, ByVal pWorkingDate As Date, ByVal pBranchCode As Long, ByVal pOpr As Long, ByVal pEntryNode As Long, ByVal pGenProvisionVch As Boolean, ByVal pFromDayEnd As Boolean, ByRef pOutError As String) As Boolean
        ' Date of the last receivable receipt; left as Nothing when the column is null, and the
        ' receivable check skips such accounts.
        Dim lastCrDate As Date
        Dim intBaseType, intTranCode As Integer
        Dim intNPACode As Integer
        Dim intNPASubCode As Integer
        Dim intRowLoop As Integer
        Dim intMsg As Integer
        Dim lngStartRange As Long
        Dim lngEndRange As Long
        Dim lngStartRangeInt As Long
        Dim lngEndRangeInt As Long
        Dim lngStartRangeReceivable As Long
        Dim lngEndRangeReceivable As Long
        Dim intDays As Integer
        Dim blnVal As Boolean
        ' Inside each loop dblTotPrinPending and dblProTotInt hold the current parameter row's
        ' AmtProRate and IntProRate percentages, not account amounts; dblIntPending and
        ' dblClearBal are the account amounts.
        Dim dblTotPrinPending, dblClearBal, dblProTotInt, dblIntPending As Double
        Dim intPrinProvReqd As Integer
        Dim intPrinProvOn As Short
        ' intPrinProvOn is the current row's PrinProvOn; intPrinProvOnSel is the value carried by
        ' the selection, and it decides which principal provision branch runs at the end.
        Dim intPrinProvOnSel As Short
        Dim dblUnSecProvRate As Double
        Dim intMarkAccNPA As Integer
        Dim intDrInt As Integer
        Dim dblProvAmt As Double
        Dim lngInstFreq As Integer
        Dim dblSecAdjustment, dblSecPending As Double
        Dim objAccountMaster As dAccountMaster
        Dim objNPAParam As diNPAParameter
        Dim objInterestMaster As dInterestMaster
        Dim objNPAAcMaster As biNPAAcMaster
        Dim dtNPA As DataTable
        Dim objNPAPara As dNpaCal
        Dim objNPAPiPM As biNPAParameter
        ' Holds the selected row's AmtProRate, the percentage applied to principal in the final
        ' provisions.
        Dim dblTotPrinDisbursed As Double
        Dim objNPAProv As biNPAProvisionMaster
        Dim objNPAReason As biNPAReason
        Dim dtNPAAcDetail As DataTable
        Dim lngDueInstallments, lngPaidInstallments As Long
        ' Reference date of whichever check is running: a renewal date, the installment due date
        ' or the stock renewal date.
        Dim lngdocRenDate As Date
        Dim dblUnSecTotPrinPending As Double
        ' Holds the selected UnSecAmtProvRate, the percentage applied to dblSecPending in the
        ' NpaNature 3 provision.
        Dim dblIntPendingTotPrinUnSec As Double
        ' Holds the selected IntProRate, the percentage applied to pending interest in the
        ' NpaNature 1 provision.
        Dim dblProvIntAmt As Double
        Dim dblIntProvision As Double
        ' Start of the pending-interest period; replaced by the working date when no date is
        ' found.
        Dim dtIntPendingDate As Date
        ' Only the loan branch of the installment check assigns this, so the interest check reads
        ' it as Nothing when that branch did not run.
        Dim dtFirstInstDate As Date

        Try

            ' A zero base type is looked up from the account number; any other value is used as
            ' given.
            If pBaseType = 0 Then
                intBaseType = Me.gBaseType(pAcno)
            Else
                intBaseType = pBaseType
            End If
            ' Only base types 4 and 5 go on, because every check compares 4 with the reason's
            ' AdvApply flag and 5 with LoanApply, and no other type could reach a branch.
            If intBaseType <> 4 And intBaseType <> 5 Then
                pOutError = GetBusinessMessage(BusinessResource.CommonResource, "Msg1075") & "|"
                NPAIdentificationForNonNPA = False
                Exit Function
            End If
            ' The account type code drives both the detail query and the parameter table lookup.
            intTranCode = Me.gAccountType(pAcno)

            objNPAPara = New dNpaCal
            ' The account number is passed as both bounds, and only row 0 of the result is read
            ' from here on.
            dtNPAAcDetail = objNPAPara.GetAccountDetail(intTranCode, pAcno, pAcno)
            If dtNPAAcDetail.Rows.Count = 0 Then
                pOutError = GetBusinessMessage(BusinessResource.CommonResource, "Msg1077") & "|"
                NPAIdentificationForNonNPA = False
                Exit Function
            End If

            objNPAParam = New diNPAParameter

            ' When GetBankNature returns 11, the parameter rows are narrowed to the account's NPA
            ' sub code and a zero sub code stops the run. For any other nature all rows for the
            ' account type are used and intNPASubCode stays 0, which is the sub code stored on
            ' every record written below.
            If GetBankNature() = 11 Then
                intNPASubCode = dtNPAAcDetail.Rows(0).Item("npasubcode")
                If intNPASubCode = 0 Then
                    pOutError = "NPA Sub code not found|"
                    NPAIdentificationForNonNPA = False
                    Exit Function
                End If
                dtNPA = objNPAParam.GetListSubCodeWise(intTranCode, intNPASubCode)
            Else
                dtNPA = objNPAParam.GetList(intTranCode)
            End If
            ' With no parameter rows no range could ever match, so the run ends with a message
            ' instead of a plain False.
            If dtNPA.Rows.Count = 0 Then
                pOutError = GetBusinessMessage(BusinessResource.CommonResource, "Msg1076") & "|"
                NPAIdentificationForNonNPA = False
                Exit Function
            End If

            ' A null clear balance counts as 0. The sign matters later: the secured split treats
            ' only a negative balance as debit outstanding.
            dblClearBal = IIf(IsDBNull(dtNPAAcDetail.Rows(0).Item("ClearBalance")), 0, dtNPAAcDetail.Rows(0).Item("ClearBalance"))
            Dim dtAcOpening As Date
            ' A missing opening date falls back to the working date, so renewal checks that fall
            ' back to the opening date then count 0 days.
            dtAcOpening = IIf(IsDBNull(dtNPAAcDetail.Rows(0).Item("OpeningDate")), pWorkingDate, dtNPAAcDetail.Rows(0).Item("OpeningDate"))
            Dim dtTODDate As Date
            ' Missing TOD and last receivable dates stay Nothing (the Date minimum). The excess
            ' drawing power and receivable checks test for Nothing before counting days.
            dtTODDate = IIf(IsDBNull(dtNPAAcDetail.Rows(0).Item("TODDate")), Nothing, dtNPAAcDetail.Rows(0).Item("TODDate"))
            lastCrDate = IIf(IsDBNull(dtNPAAcDetail.Rows(0).Item("LastReceivableRecDate")), Nothing, dtNPAAcDetail.Rows(0).Item("LastReceivableRecDate"))
            Dim dtWorkingDate As Date
            dtWorkingDate = pWorkingDate
            '' TotalPending Interest As On Working Date 
            objInterestMaster = New dInterestMaster
            ' The first call gives the date since which interest has been pending and the second
            ' totals interest from that date. dblIntPending is the base of the interest provision
            ' and is also subtracted from the balance in the principal provisions.
            objInterestMaster.GetStartDateSinceIntPending(pAcno, dtIntPendingDate)
            objInterestMaster.GetTotInterestPendingSince(pAcno, dtIntPendingDate, dblIntPending)

            ' Falling back to the working date makes the interest overdue check count 0 days for
            ' accounts with no pending interest.
            If dtIntPendingDate = Nothing Then
                dtIntPendingDate = pWorkingDate
            End If

            ' The running rates start at 0. Later checks replace a rate only with one at least as
            ' large, so the first row that matches a range and passes the code test always takes
            ' the selection.
            dblProvIntAmt = 0 : dblTotPrinDisbursed = 0 : dblIntProvision = 0 : dblProvAmt = 0
            ' The reason flags are cleared before any check runs, so only checks made in this call
            ' can set them. The final decision and the NpaReasion columns are built from these
            ' flags alone.
            blnDocRenewalDate = False : blnLmtRenewalDate = False : blnOverDueInstallment = False
            blnOverDueInterest = False : blnExcessDP = False : blnStockRenDate = False : blnDueInterestChgRec = False
            blnVal = False

            'NPA CODES
            '1   Advance/Clean                    Document Renewal Date
            '2   Advance/Cash Credit(l.p.a)        Limit renewal date
            '3   Term Advance                       Installment Over Due
            '4   Term Advance                       Interest Overdue
            '5   Advance/Overdraft                 Excessive Drawing Power
            '7   Advance                            Stock Statement
            '8   Treasury bills                     Out of Order
            '9   Investment in shares of Company   refer part I of the statement
            '10  Investiment in Govt. Securities   On due interest received on Treasury or Govt. security is not credited on due date by the Bank
            '11  Bills Purchased/Discounted        When the Overdue bill remains unpaid 



            ''************ Document Renewal Date 
            objNPAReason = New biNPAReason
            ' Document renewal: days since the document renewal date, or since the opening date
            ' when that is null. Because nothing is selected yet, the first non-standard row whose
            ' installment range covers the month count is taken outright, with no code comparison.
            If objNPAReason.GetRecord(1) Then             '' DOCUMENT DUE DATE
                For intRowLoop = 0 To dtNPA.Rows.Count - 1
                    ' A nonzero StdAssets value excludes the row from every check; rows with 0 or
                    ' null take part.
                    intMsg = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StdAssets")), 0, dtNPA.Rows(intRowLoop).Item("StdAssets"))
                    If intMsg = 0 Then
                        ' Every column is reloaded for each row, so the range test and any values
                        ' taken always belong to the current row.
                        lngStartRangeInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StartRangeInstallment")), 0, dtNPA.Rows(intRowLoop).Item("StartRangeInstallment"))
                        lngEndRangeInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("EndRangeInstallment")), 0, dtNPA.Rows(intRowLoop).Item("EndRangeInstallment"))
                        lngStartRange = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StartRangeInterest")), 0, dtNPA.Rows(intRowLoop).Item("StartRangeInterest"))
                        lngEndRange = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("EndRangeInterest")), 0, dtNPA.Rows(intRowLoop).Item("EndRangeInterest"))
                        dblTotPrinPending = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("AmtProRate")), 0, dtNPA.Rows(intRowLoop).Item("AmtProRate"))
                        dblProTotInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("IntProRate")), 0, dtNPA.Rows(intRowLoop).Item("IntProRate"))
                        intPrinProvReqd = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("PrinProvReqd")), 0, dtNPA.Rows(intRowLoop).Item("PrinProvReqd"))

                        intDays = 0
                        ' blnVal is set only when the reason applies to this base type, and it
                        ' stays set for the rest of the loop. Without it, the zero day count of an
                        ' account the reason does not apply to would still match a row whose range
                        ' starts at 0.
                        If intBaseType = 4 And objNPAReason.AdvApply = 1 Then    '' RENEWAL DATE
                            lngdocRenDate = IIf(IsDBNull(dtNPAAcDetail.Rows(0).Item("DocRenDate")), dtAcOpening, dtNPAAcDetail.Rows(0).Item("DocRenDate"))
                            ' A renewal date after the working date gives a negative day count,
                            ' which the rounding below turns into 0.
                            intDays = DateDiff("d", lngdocRenDate, dtWorkingDate)
                            blnVal = True
                        ElseIf intBaseType = 5 And objNPAReason.LoanApply = 1 Then
                            lngdocRenDate = IIf(IsDBNull(dtNPAAcDetail.Rows(0).Item("DocRenDate")), dtAcOpening, dtNPAAcDetail.Rows(0).Item("DocRenDate"))
                            intDays = DateDiff("d", lngdocRenDate, dtWorkingDate)
                            blnVal = True
                        End If
                        intPrinProvOn = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("PrinProvOn")), 0, dtNPA.Rows(intRowLoop).Item("PrinProvOn"))
                        dblUnSecProvRate = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("UnSecAmtProvRate")), 0, dtNPA.Rows(intRowLoop).Item("UnSecAmtProvRate"))

                        ' Days are rounded up to whole 30-day months: 61 days gives Int(61/30)=2
                        ' with remainder 1, so 3; 60 days gives exactly 2. Anything under 30 gives
                        ' 0, including negative counts, because Int rounds them down below 0.
                        If Int(intDays / 30) > 0 Then
                            If intDays Mod 30 > 0 Then
                                intDays = Int(intDays / 30) + 1
                            Else
                                intDays = Int(intDays / 30)
                            End If
                        Else
                            intDays = 0
                        End If

                        ' Ranges are inclusive at both ends and counted in months from the
                        ' installment columns. For example, 3 months matches a row with
                        ' StartRangeInstallment 3 and EndRangeInstallment 12.
                        If intDays >= lngStartRangeInt And intDays <= lngEndRangeInt And blnVal = True Then
                            intMarkAccNPA = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA")), 0, dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA"))
                            intDrInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("DrIntIndicator")), 0, dtNPA.Rows(intRowLoop).Item("DrIntIndicator"))
                            intNPACode = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("Code")), 0, dtNPA.Rows(intRowLoop).Item("Code"))
                            blnDocRenewalDate = True
                            intPrinProvOnSel = intPrinProvOn
                            dblTotPrinDisbursed = dblTotPrinPending
                            dblIntPendingTotPrinUnSec = dblUnSecProvRate ''dblUnSecProvRate changes only in unsecured table
                            dblProvIntAmt = dblProTotInt
                            ' Exit For makes the first matching row final for this reason. When
                            ' PrinProvReqd is 0, the principal and unsecured rates are zeroed, so
                            ' no principal provision comes from this row, while its interest rate
                            ' and code are kept.
                            If intPrinProvReqd <> 0 Then
                                Exit For
                            Else
                                dblTotPrinDisbursed = 0
                                dblIntPendingTotPrinUnSec = 0
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If

            ''Limit renewal date
            blnVal = False

            ' Limit renewal uses the same month rounding, measured from the limit renewal date or
            ' the opening date.
            If objNPAReason.GetRecord(2) Then
                For intRowLoop = 0 To dtNPA.Rows.Count - 1
                    intMsg = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StdAssets")), 0, dtNPA.Rows(intRowLoop).Item("StdAssets"))

                    If intMsg = 0 Then
                        lngStartRangeInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StartRangeInstallment")), 0, dtNPA.Rows(intRowLoop).Item("StartRangeInstallment"))
                        lngEndRangeInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("EndRangeInstallment")), 0, dtNPA.Rows(intRowLoop).Item("EndRangeInstallment"))
                        lngStartRange = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StartRangeInterest")), 0, dtNPA.Rows(intRowLoop).Item("StartRangeInterest"))
                        lngEndRange = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("EndRangeInterest")), 0, dtNPA.Rows(intRowLoop).Item("EndRangeInterest"))
                        dblTotPrinPending = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("AmtProRate")), 0, dtNPA.Rows(intRowLoop).Item("AmtProRate"))
                        dblProTotInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("IntProRate")), 0, dtNPA.Rows(intRowLoop).Item("IntProRate"))
                        intPrinProvReqd = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("PrinProvReqd")), 0, dtNPA.Rows(intRowLoop).Item("PrinProvReqd"))

                        intDays = 0
                        If intBaseType = 4 And objNPAReason.AdvApply = 1 Then
                            lngdocRenDate = IIf(IsDBNull(dtNPAAcDetail.Rows(0).Item("LimitRenDate")), dtAcOpening, dtNPAAcDetail.Rows(0).Item("LimitRenDate"))
                            intDays = DateDiff("d", lngdocRenDate, dtWorkingDate)
                            blnVal = True
                        ElseIf intBaseType = 5 And objNPAReason.LoanApply = 1 Then
                            lngdocRenDate = IIf(IsDBNull(dtNPAAcDetail.Rows(0).Item("LimitRenDate")), dtAcOpening, dtNPAAcDetail.Rows(0).Item("LimitRenDate"))
                            intDays = DateDiff("d", lngdocRenDate, dtWorkingDate)
                            blnVal = True
                        End If
                        intPrinProvOn = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("PrinProvOn")), 0, dtNPA.Rows(intRowLoop).Item("PrinProvOn"))
                        dblUnSecProvRate = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("UnSecAmtProvRate")), 0, dtNPA.Rows(intRowLoop).Item("UnSecAmtProvRate"))

                        If Int(intDays / 30) > 0 Then
                            If intDays Mod 30 > 0 Then
                                intDays = Int(intDays / 30) + 1
                            Else
                                intDays = Int(intDays / 30)
                            End If
                        Else
                            intDays = 0
                        End If

                        ' The reason flag is raised on any range match, even when the row cannot
                        ' replace the selection. The flag alone is enough for the account to be
                        ' classified below.
                        If intDays >= lngStartRangeInt And intDays <= lngEndRangeInt And blnVal = True Then blnLmtRenewalDate = True


                        ' A row can change the selection only if its Code exceeds the code chosen
                        ' so far, so the selected code never falls from one check to the next.
                        ' Example: document renewal picked code 2, and here codes 2 and 3 both
                        ' match in that row order; code 2 is passed over and code 3 is taken.
                        If intDays >= lngStartRangeInt And intDays <= lngEndRangeInt And blnVal = True And dtNPA.Rows(intRowLoop).Item("Code") > intNPACode Then
                            blnLmtRenewalDate = True
                            ' The PrinProvOn setting follows this row when the row offers at least
                            ' the current principal rate or at least the current interest rate.
                            If dblTotPrinPending >= dblTotPrinDisbursed Or dblProTotInt >= dblProvIntAmt Then intPrinProvOnSel = intPrinProvOn
                            ' When the row's principal rate is at least the current one, the row's
                            ' mark flag, debit-interest indicator, both rates and code are taken.
                            If dblTotPrinPending >= dblTotPrinDisbursed Then
                                intMarkAccNPA = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA")), 0, dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA"))
                                intDrInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("DrIntIndicator")), 0, dtNPA.Rows(intRowLoop).Item("DrIntIndicator"))
                                dblTotPrinDisbursed = dblTotPrinPending
                                dblProvIntAmt = dblProTotInt
                                intNPACode = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("Code")), 0, dtNPA.Rows(intRowLoop).Item("Code"))
                            End If

                            ' The unsecured rate only moves upward at this step, whatever the
                            ' other two comparisons decide.
                            If dblUnSecProvRate >= dblIntPendingTotPrinUnSec Then
                                dblIntPendingTotPrinUnSec = dblUnSecProvRate
                            End If


                            ' The interest comparison runs after the principal one, using the
                            ' possibly just updated interest rate. When it succeeds it overwrites
                            ' every selected value, including the unsecured rate, with this row's
                            ' values, so the unsecured rate can fall again here.
                            If dblProTotInt >= dblProvIntAmt Then
                                intMarkAccNPA = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA")), 0, dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA"))
                                intDrInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("DrIntIndicator")), 0, dtNPA.Rows(intRowLoop).Item("DrIntIndicator"))
                                dblProvIntAmt = dblProTotInt
                                dblIntPendingTotPrinUnSec = dblUnSecProvRate
                                dblTotPrinDisbursed = dblTotPrinPending
                                intNPACode = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("Code")), 0, dtNPA.Rows(intRowLoop).Item("Code"))
                            End If

                            ' As in the first check, the first row that changes the selection ends
                            ' the loop, and PrinProvReqd 0 clears the principal and unsecured
                            ' rates.
                            If intPrinProvReqd <> 0 Then
                                Exit For
                            Else
                                dblTotPrinDisbursed = 0
                                dblIntPendingTotPrinUnSec = 0
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If

            ''INSTALLMENT OVER DUE DATE
            blnVal = False

            ' Installment overdue: for loans the count runs from the due date of the next unpaid
            ' installment; for advances it ends at 0.
            If objNPAReason.GetRecord(3) Then
                For intRowLoop = 0 To dtNPA.Rows.Count - 1
                    intMsg = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StdAssets")), 0, dtNPA.Rows(intRowLoop).Item("StdAssets"))

                    If intMsg = 0 Then
                        lngStartRangeInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StartRangeInstallment")), 0, dtNPA.Rows(intRowLoop).Item("StartRangeInstallment"))
                        lngEndRangeInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("EndRangeInstallment")), 0, dtNPA.Rows(intRowLoop).Item("EndRangeInstallment"))
                        lngStartRange = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StartRangeInterest")), 0, dtNPA.Rows(intRowLoop).Item("StartRangeInterest"))
                        lngEndRange = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("EndRangeInterest")), 0, dtNPA.Rows(intRowLoop).Item("EndRangeInterest"))
                        dblTotPrinPending = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("AmtProRate")), 0, dtNPA.Rows(intRowLoop).Item("AmtProRate"))
                        dblProTotInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("IntProRate")), 0, dtNPA.Rows(intRowLoop).Item("IntProRate"))
                        intPrinProvReqd = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("PrinProvReqd")), 0, dtNPA.Rows(intRowLoop).Item("PrinProvReqd"))
                        intDays = 0
                        intPrinProvOn = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("PrinProvOn")), 0, dtNPA.Rows(intRowLoop).Item("PrinProvOn"))
                        dblUnSecProvRate = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("UnSecAmtProvRate")), 0, dtNPA.Rows(intRowLoop).Item("UnSecAmtProvRate"))

                        ' For advances the day count ends at 0, so this reason matches only rows
                        ' whose installment range includes 0.
                        If intBaseType = 4 And objNPAReason.AdvApply = 1 Then
                            intDays = DateDiff("m", dtIntPendingDate, dtWorkingDate) ''changed on 23/10/2007 
                            'OD 60 days
                            intDays = 0
                            blnVal = True
                        ElseIf intBaseType = 5 And objNPAReason.LoanApply = 1 Then
                            'OD 60 days
                            dtFirstInstDate = IIf(IsDBNull(dtNPAAcDetail.Rows(0).Item("FirstInstDate")), dtAcOpening, dtNPAAcDetail.Rows(0).Item("FirstInstDate"))

                            ' InstFrequency is the spacing between installments in days; 30 and 31
                            ' are handled as calendar months.
                            lngInstFreq = IIf(IsDBNull(dtNPAAcDetail.Rows(0).Item("InstFrequency")), 0, dtNPAAcDetail.Rows(0).Item("InstFrequency"))
                            '******************* START Changes to capture delinquent situation at time of day end (For delinquent account)
                            lngDueInstallments = IIf(IsDBNull(dtNPAAcDetail.Rows(0).Item("DueInstalment")), 0, dtNPAAcDetail.Rows(0).Item("DueInstalment"))
                            lngPaidInstallments = IIf(IsDBNull(dtNPAAcDetail.Rows(0).Item("PaidInstalment")), 0, dtNPAAcDetail.Rows(0).Item("PaidInstalment"))

                            ' A paid count of 0 is raised to 1, so the reference date is the first
                            ' installment date itself rather than one period before it.
                            If lngPaidInstallments = 0 Then lngPaidInstallments = 1
                            ' Reference date = first installment date plus (paid - 1) periods.
                            ' With 4 paid monthly installments it is the first date plus 3 months;
                            ' with 4 paid at frequency 15 it is 45 days after the first date.
                            If lngInstFreq = 30 Or lngInstFreq = 31 Then
                                lngdocRenDate = DateAdd("m", CDbl(lngPaidInstallments - 1), dtFirstInstDate) 'just to get exact DATE without Month and year
                            Else
                                lngdocRenDate = DateAdd("d", CDbl(((lngPaidInstallments - 1) * lngInstFreq)), dtFirstInstDate)
                            End If
                            '******************* END Changes to capture delinquent situation at time of day end (For delinquent account)

                            blnVal = True
                            intDays = DateDiff("d", lngdocRenDate, dtWorkingDate)
                            ' The test compares against one installment period, but the rounding
                            ' still uses 30-day months. With frequency 30 and 75 days,
                            ' Int(75/30)=2 passes and the remainder 15 gives 3 months. Fewer days
                            ' than one period give 0.
                            If Int(intDays / lngInstFreq) > 0 Then
                                If intDays Mod 30 > 0 Then
                                    intDays = Int(intDays / 30) + 1
                                Else
                                    intDays = Int(intDays / 30)
                                End If
                            Else
                                intDays = 0
                            End If
                        End If
                        If intDays >= lngStartRangeInt And intDays <= lngEndRangeInt And blnVal = True Then blnOverDueInstallment = True
                        ' The replacement rules are the same as in the limit renewal check: a
                        ' higher Code is needed, principal and interest rates are each taken when
                        ' at least the current one, and the unsecured rate is raised, then
                        ' overwritten by an interest win.
                        If intDays >= lngStartRangeInt And intDays <= lngEndRangeInt And blnVal = True And dtNPA.Rows(intRowLoop).Item("Code") > intNPACode Then
                            blnOverDueInstallment = True
                            If dblTotPrinPending >= dblTotPrinDisbursed Or dblProTotInt >= dblProvIntAmt Then intPrinProvOnSel = intPrinProvOn
                            If dblTotPrinPending >= dblTotPrinDisbursed Then
                                intMarkAccNPA = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA")), 0, dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA"))
                                intDrInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("DrIntIndicator")), 0, dtNPA.Rows(intRowLoop).Item("DrIntIndicator"))
                                dblTotPrinDisbursed = dblTotPrinPending
                                dblProvIntAmt = dblProTotInt
                                intNPACode = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("Code")), 0, dtNPA.Rows(intRowLoop).Item("Code"))
                            End If
                            If dblUnSecProvRate >= dblIntPendingTotPrinUnSec Then
                                dblIntPendingTotPrinUnSec = dblUnSecProvRate
                            End If
                            If dblProTotInt >= dblProvIntAmt Then
                                intMarkAccNPA = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA")), 0, dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA"))
                                intDrInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("DrIntIndicator")), 0, dtNPA.Rows(intRowLoop).Item("DrIntIndicator"))
                                dblProvIntAmt = dblProTotInt
                                dblIntPendingTotPrinUnSec = dblUnSecProvRate
                                dblTotPrinDisbursed = dblTotPrinPending
                                intNPACode = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("Code")), 0, dtNPA.Rows(intRowLoop).Item("Code"))
                            End If

                            ' The first replacing row ends the loop; PrinProvReqd 0 clears the
                            ' principal and unsecured rates.
                            If intPrinProvReqd <> 0 Then
                                Exit For
                            Else
                                dblTotPrinDisbursed = 0
                                dblIntPendingTotPrinUnSec = 0
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If

            ''Interest over due date
            blnVal = False
            ' Interest overdue: measured from the pending-interest start date, rounded to months
            ' like the other checks.
            If objNPAReason.GetRecord(4) Then
                For intRowLoop = 0 To dtNPA.Rows.Count - 1
                    intMsg = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StdAssets")), 0, dtNPA.Rows(intRowLoop).Item("StdAssets"))

                    If intMsg = 0 Then
                        lngStartRangeInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StartRangeInstallment")), 0, dtNPA.Rows(intRowLoop).Item("StartRangeInstallment"))
                        lngEndRangeInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("EndRangeInstallment")), 0, dtNPA.Rows(intRowLoop).Item("EndRangeInstallment"))
                        lngStartRange = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StartRangeInterest")), 0, dtNPA.Rows(intRowLoop).Item("StartRangeInterest"))
                        lngEndRange = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("EndRangeInterest")), 0, dtNPA.Rows(intRowLoop).Item("EndRangeInterest"))
                        dblTotPrinPending = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("AmtProRate")), 0, dtNPA.Rows(intRowLoop).Item("AmtProRate"))
                        dblProTotInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("IntProRate")), 0, dtNPA.Rows(intRowLoop).Item("IntProRate"))
                        intPrinProvReqd = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("PrinProvReqd")), 0, dtNPA.Rows(intRowLoop).Item("PrinProvReqd"))
                        intPrinProvOn = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("PrinProvOn")), 0, dtNPA.Rows(intRowLoop).Item("PrinProvOn"))
                        dblUnSecProvRate = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("UnSecAmtProvRate")), 0, dtNPA.Rows(intRowLoop).Item("UnSecAmtProvRate"))

                        intDays = 0
                        If intBaseType = 4 And objNPAReason.AdvApply = 1 Then
                            ' For advances the count starts at the pending-interest date, which is
                            ' the working date (0 days) when no pending interest was found.
                            intDays = DateDiff("d", dtIntPendingDate, dtWorkingDate)
                            blnVal = True
                        ElseIf intBaseType = 5 And objNPAReason.LoanApply = 1 Then

                            ' For loans the start is the later of the pending-interest date and
                            ' the first installment date, capped at the working date, so days
                            ' before the first installment are not counted. When the first
                            ' installment date is still Nothing, the pending-interest date is
                            ' used.
                            Dim Acst As Date = dtIntPendingDate
                            If IsDate(dtIntPendingDate) = True And IsDate(dtFirstInstDate) = True Then
                                If dtIntPendingDate <> Nothing And dtFirstInstDate <> Nothing Then
                                    If dtFirstInstDate > dtIntPendingDate Then
                                        Acst = dtFirstInstDate
                                        If Acst > dtWorkingDate Then Acst = dtWorkingDate
                                    End If
                                End If
                            End If
                            intDays = DateDiff("d", Acst, dtWorkingDate)
                            blnVal = True
                        End If

                        If Int(intDays / 30) > 0 Then
                            If intDays Mod 30 > 0 Then
                                intDays = Int(intDays / 30) + 1
                            Else
                                intDays = Int(intDays / 30)
                            End If
                        Else
                            intDays = 0
                        End If

                        ' Example: interest pending for 95 days rounds to 4 months and raises the
                        ' flag for a row with installment range 4 to 6.
                        If intDays >= lngStartRangeInt And intDays <= lngEndRangeInt And blnVal = True Then blnOverDueInterest = True

                        If intDays >= lngStartRangeInt And intDays <= lngEndRangeInt And blnVal = True And dtNPA.Rows(intRowLoop).Item("Code") > intNPACode Then
                            blnOverDueInterest = True
                            If dblTotPrinPending >= dblTotPrinDisbursed Or dblProTotInt >= dblProvIntAmt Then intPrinProvOnSel = intPrinProvOn
                            If dblTotPrinPending >= dblTotPrinDisbursed Then
                                intMarkAccNPA = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA")), 0, dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA"))
                                intDrInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("DrIntIndicator")), 0, dtNPA.Rows(intRowLoop).Item("DrIntIndicator"))
                                dblTotPrinDisbursed = dblTotPrinPending
                                dblProvIntAmt = dblProTotInt
                                intNPACode = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("Code")), 0, dtNPA.Rows(intRowLoop).Item("Code"))
                            End If

                            If dblUnSecProvRate >= dblIntPendingTotPrinUnSec Then
                                dblIntPendingTotPrinUnSec = dblUnSecProvRate
                            End If

                            ' An interest win overwrites all selected values with this row's
                            ' values, exactly as in the earlier checks.
                            If dblProTotInt >= dblProvIntAmt Then
                                intMarkAccNPA = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA")), 0, dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA"))
                                intDrInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("DrIntIndicator")), 0, dtNPA.Rows(intRowLoop).Item("DrIntIndicator"))

                                dblProvIntAmt = dblProTotInt
                                dblIntPendingTotPrinUnSec = dblUnSecProvRate
                                dblTotPrinDisbursed = dblTotPrinPending
                                intNPACode = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("Code")), 0, dtNPA.Rows(intRowLoop).Item("Code"))
                            End If

                            If intPrinProvReqd <> 0 Then
                                Exit For
                            Else
                                dblTotPrinDisbursed = 0
                                dblIntPendingTotPrinUnSec = 0
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If

            ''EXCESS DP

            blnVal = False
            ' Excess drawing power applies only to advances. The loan branch forces blnVal to
            ' False, so loans never match; advances count days from the TOD date.
            If objNPAReason.GetRecord(5) Then
                For intRowLoop = 0 To dtNPA.Rows.Count - 1
                    intMsg = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StdAssets")), 0, dtNPA.Rows(intRowLoop).Item("StdAssets"))

                    If intMsg = 0 Then
                        lngStartRangeInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StartRangeInstallment")), 0, dtNPA.Rows(intRowLoop).Item("StartRangeInstallment"))
                        lngEndRangeInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("EndRangeInstallment")), 0, dtNPA.Rows(intRowLoop).Item("EndRangeInstallment"))
                        lngStartRange = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StartRangeInterest")), 0, dtNPA.Rows(intRowLoop).Item("StartRangeInterest"))
                        lngEndRange = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("EndRangeInterest")), 0, dtNPA.Rows(intRowLoop).Item("EndRangeInterest"))
                        dblTotPrinPending = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("AmtProRate")), 0, dtNPA.Rows(intRowLoop).Item("AmtProRate"))
                        dblProTotInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("IntProRate")), 0, dtNPA.Rows(intRowLoop).Item("IntProRate"))
                        intPrinProvReqd = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("PrinProvReqd")), 0, dtNPA.Rows(intRowLoop).Item("PrinProvReqd"))
                        intPrinProvOn = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("PrinProvOn")), 0, dtNPA.Rows(intRowLoop).Item("PrinProvOn"))
                        dblUnSecProvRate = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("UnSecAmtProvRate")), 0, dtNPA.Rows(intRowLoop).Item("UnSecAmtProvRate"))


                        intDays = 0
                        If intBaseType = 4 And objNPAReason.AdvApply = 1 Then
                            ' With no TOD date the count stays 0 while blnVal is still True, so a
                            ' row whose range includes 0 can still match.
                            If IsDate(dtTODDate) And dtTODDate <> Nothing Then
                                intDays = DateDiff("d", dtTODDate, dtWorkingDate)
                            End If
                            blnVal = True
                        ElseIf intBaseType = 5 And objNPAReason.LoanApply = 1 Then
                            intDays = 0
                            blnVal = False
                        End If


                        If Int(intDays / 30) > 0 Then
                            If intDays Mod 30 > 0 Then
                                intDays = Int(intDays / 30) + 1
                            Else
                                intDays = Int(intDays / 30)
                            End If
                        Else
                            intDays = 0
                        End If


                        If intDays >= lngStartRangeInt And intDays <= lngEndRangeInt And blnVal = True Then blnExcessDP = True
                        ' Same code test and replacement order as in the earlier checks.
                        If intDays >= lngStartRangeInt And intDays <= lngEndRangeInt And blnVal = True And dtNPA.Rows(intRowLoop).Item("Code") > intNPACode Then
                            blnExcessDP = True
                            If dblTotPrinPending >= dblTotPrinDisbursed Or dblProTotInt >= dblProvIntAmt Then intPrinProvOnSel = intPrinProvOn
                            If dblTotPrinPending >= dblTotPrinDisbursed Then
                                intMarkAccNPA = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA")), 0, dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA"))
                                intDrInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("DrIntIndicator")), 0, dtNPA.Rows(intRowLoop).Item("DrIntIndicator"))
                                dblTotPrinDisbursed = dblTotPrinPending
                                dblProvIntAmt = dblProTotInt
                                intNPACode = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("Code")), 0, dtNPA.Rows(intRowLoop).Item("Code"))
                            End If

                            If dblUnSecProvRate >= dblIntPendingTotPrinUnSec Then
                                dblIntPendingTotPrinUnSec = dblUnSecProvRate
                            End If

                            If dblProTotInt >= dblProvIntAmt Then
                                intMarkAccNPA = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA")), 0, dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA"))
                                intDrInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("DrIntIndicator")), 0, dtNPA.Rows(intRowLoop).Item("DrIntIndicator"))

                                dblProvIntAmt = dblProTotInt
                                dblIntPendingTotPrinUnSec = dblUnSecProvRate
                                dblTotPrinDisbursed = dblTotPrinPending
                                intNPACode = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("Code")), 0, dtNPA.Rows(intRowLoop).Item("Code"))
                            End If

                            If intPrinProvReqd <> 0 Then
                                Exit For
                            Else
                                dblTotPrinDisbursed = 0
                                dblIntPendingTotPrinUnSec = 0
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If


            ' STOCK STATEMENT
            blnVal = False

            ' Stock statement: counted from stockrendate. When that column is null neither branch
            ' runs, blnVal stays False for every row, and the reason cannot match.
            If objNPAReason.GetRecord(7) Then
                For intRowLoop = 0 To dtNPA.Rows.Count - 1
                    intMsg = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StdAssets")), 0, dtNPA.Rows(intRowLoop).Item("StdAssets"))

                    If intMsg = 0 Then
                        lngStartRangeInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StartRangeInstallment")), 0, dtNPA.Rows(intRowLoop).Item("StartRangeInstallment"))
                        lngEndRangeInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("EndRangeInstallment")), 0, dtNPA.Rows(intRowLoop).Item("EndRangeInstallment"))
                        lngStartRange = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StartRangeInterest")), 0, dtNPA.Rows(intRowLoop).Item("StartRangeInterest"))
                        lngEndRange = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("EndRangeInterest")), 0, dtNPA.Rows(intRowLoop).Item("EndRangeInterest"))
                        dblTotPrinPending = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("AmtProRate")), 0, dtNPA.Rows(intRowLoop).Item("AmtProRate"))
                        dblProTotInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("IntProRate")), 0, dtNPA.Rows(intRowLoop).Item("IntProRate"))
                        intPrinProvReqd = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("PrinProvReqd")), 0, dtNPA.Rows(intRowLoop).Item("PrinProvReqd"))
                        intDays = 0
                        intPrinProvOn = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("PrinProvOn")), 0, dtNPA.Rows(intRowLoop).Item("PrinProvOn"))
                        dblUnSecProvRate = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("UnSecAmtProvRate")), 0, dtNPA.Rows(intRowLoop).Item("UnSecAmtProvRate"))

                        If intBaseType = 4 And objNPAReason.AdvApply = 1 And Not IsDBNull(dtNPAAcDetail.Rows(0).Item("stockrendate")) Then
                            If Not IsDBNull(dtNPAAcDetail.Rows(0).Item("stockrendate")) Then
                                lngdocRenDate = dtNPAAcDetail.Rows(0).Item("stockrendate")
                                intDays = DateDiff("d", lngdocRenDate, dtWorkingDate)
                            End If
                            blnVal = True
                        ElseIf intBaseType = 5 And objNPAReason.LoanApply = 1 And Not IsDBNull(dtNPAAcDetail.Rows(0).Item("stockrendate")) Then
                            If Not IsDBNull(dtNPAAcDetail.Rows(0).Item("stockrendate")) Then
                                lngdocRenDate = dtNPAAcDetail.Rows(0).Item("stockrendate")
                                intDays = DateDiff("d", lngdocRenDate, dtWorkingDate)
                            End If
                            blnVal = True
                        End If
                        If Int(intDays / 30) > 0 Then
                            If intDays Mod 30 > 0 Then
                                intDays = Int(intDays / 30) + 1
                            Else
                                intDays = Int(intDays / 30)
                            End If
                        Else
                            intDays = 0
                        End If

                        If intDays >= lngStartRangeInt And intDays <= lngEndRangeInt And blnVal = True Then blnStockRenDate = True
                        ' Same code test and replacement order; a match here can still raise the
                        ' selected code above the ones chosen by the earlier checks.
                        If intDays >= lngStartRangeInt And intDays <= lngEndRangeInt And blnVal = True And dtNPA.Rows(intRowLoop).Item("Code") > intNPACode Then
                            blnStockRenDate = True
                            If dblTotPrinPending >= dblTotPrinDisbursed Or dblProTotInt >= dblProvIntAmt Then intPrinProvOnSel = intPrinProvOn
                            If dblTotPrinPending >= dblTotPrinDisbursed Then
                                intMarkAccNPA = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA")), 0, dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA"))
                                intDrInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("DrIntIndicator")), 0, dtNPA.Rows(intRowLoop).Item("DrIntIndicator"))
                                dblTotPrinDisbursed = dblTotPrinPending
                                dblProvIntAmt = dblProTotInt
                                intNPACode = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("Code")), 0, dtNPA.Rows(intRowLoop).Item("Code"))
                            End If

                            If dblUnSecProvRate >= dblIntPendingTotPrinUnSec Then
                                dblIntPendingTotPrinUnSec = dblUnSecProvRate
                            End If

                            If dblProTotInt >= dblProvIntAmt Then
                                intMarkAccNPA = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA")), 0, dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA"))
                                intDrInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("DrIntIndicator")), 0, dtNPA.Rows(intRowLoop).Item("DrIntIndicator"))

                                dblProvIntAmt = dblProTotInt
                                dblIntPendingTotPrinUnSec = dblUnSecProvRate
                                dblTotPrinDisbursed = dblTotPrinPending
                                intNPACode = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("Code")), 0, dtNPA.Rows(intRowLoop).Item("Code"))
                            End If

                            If intPrinProvReqd <> 0 Then
                                Exit For
                            Else
                                dblTotPrinDisbursed = 0
                                dblIntPendingTotPrinUnSec = 0
                                Exit For
                            End If

                        End If

                    End If
                Next
            End If

            'Due Interest Charge Receivable
            blnVal = False
            ' Receivable: uses the StartRangeReceivable and EndRangeReceivable columns instead of
            ' the installment ranges, and counts days from the last receivable receipt. Accounts
            ' with no receipt date never match.
            If objNPAReason.GetRecord(10) Then
                For intRowLoop = 0 To dtNPA.Rows.Count - 1
                    intMsg = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StdAssets")), 0, dtNPA.Rows(intRowLoop).Item("StdAssets"))

                    If intMsg = 0 Then
                        lngStartRangeReceivable = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("StartRangeReceivable")), 0, dtNPA.Rows(intRowLoop).Item("StartRangeReceivable"))
                        lngEndRangeReceivable = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("EndRangeReceivable")), 0, dtNPA.Rows(intRowLoop).Item("EndRangeReceivable"))
                        dblTotPrinPending = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("AmtProRate")), 0, dtNPA.Rows(intRowLoop).Item("AmtProRate"))
                        dblProTotInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("IntProRate")), 0, dtNPA.Rows(intRowLoop).Item("IntProRate"))
                        ' This check reads no UnSecAmtProvRate and never changes the unsecured
                        ' rate, not even when PrinProvReqd is 0; only the principal rate is
                        ' cleared then.
                        intPrinProvReqd = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("PrinProvReqd")), 0, dtNPA.Rows(intRowLoop).Item("PrinProvReqd"))

                        intDays = 0
                        If intBaseType = 4 And objNPAReason.AdvApply = 1 And lastCrDate <> Nothing Then
                            intDays = DateDiff("d", lastCrDate, dtWorkingDate)
                            blnVal = True
                        ElseIf intBaseType = 5 And objNPAReason.LoanApply = 1 And lastCrDate <> Nothing Then
                            intDays = DateDiff("d", lastCrDate, dtWorkingDate)
                            blnVal = True
                            blnVal = True
                        End If

                        If Int(intDays / 30) > 0 Then
                            If intDays Mod 30 > 0 Then
                                intDays = Int(intDays / 30) + 1
                            Else
                                intDays = Int(intDays / 30)
                            End If
                        Else
                            intDays = 0
                        End If

                        If intDays >= lngStartRangeReceivable And intDays <= lngEndRangeReceivable And blnVal = True Then
                            blnDueInterestChgRec = True
                        End If
                        If intDays >= lngStartRangeReceivable And intDays <= lngEndRangeReceivable And blnVal = True And dtNPA.Rows(intRowLoop).Item("Code") > intNPACode Then
                            blnDueInterestChgRec = True
                            ' PrinProvOn is read straight from the row, because intPrinProvOn is
                            ' not reloaded in this loop and still holds a value from an earlier
                            ' check.
                            If dblTotPrinPending >= dblTotPrinDisbursed Or dblProTotInt >= dblProvIntAmt Then intPrinProvOnSel = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("PrinProvOn")), 0, dtNPA.Rows(intRowLoop).Item("PrinProvOn"))
                            If dblTotPrinPending >= dblTotPrinDisbursed Then
                                intMarkAccNPA = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA")), 0, dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA"))
                                intDrInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("DrIntIndicator")), 0, dtNPA.Rows(intRowLoop).Item("DrIntIndicator"))
                                dblTotPrinDisbursed = dblTotPrinPending
                                dblProvIntAmt = dblProTotInt
                                intNPACode = dtNPA.Rows(intRowLoop).Item("Code")
                            End If
                            If dblProTotInt >= dblProvIntAmt Then
                                intMarkAccNPA = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA")), 0, dtNPA.Rows(intRowLoop).Item("MarkAcAsNPA"))
                                intDrInt = IIf(IsDBNull(dtNPA.Rows(intRowLoop).Item("DrIntIndicator")), 0, dtNPA.Rows(intRowLoop).Item("DrIntIndicator"))
                                dblProvIntAmt = dblProTotInt
                                dblTotPrinDisbursed = dblTotPrinPending
                                intNPACode = dtNPA.Rows(intRowLoop).Item("Code")
                            End If
                            ' The first replacing row ends the loop.
                            If intPrinProvReqd <> 0 Then
                                Exit For
                            Else
                                dblTotPrinDisbursed = 0
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If


            '' MAKE NPACODE AS 99 IN PRIOR DAY RECORD IN NPAACMASTER WHEN THIS IS RECHECK CYCLE ONLY
            If (blnDocRenewalDate = True Or blnLmtRenewalDate = True Or blnOverDueInstallment = True Or blnOverDueInterest = True _
                Or blnExcessDP = True Or blnStockRenDate = True Or blnDueInterestChgRec = True) Then
                ' Any single reason flag leads to classification. An existing current NPA master
                ' record is first updated to status 9, and then the new status 1 record is
                ' inserted.
                objNPAAcMaster = New biNPAAcMaster
                If objNPAAcMaster.GetCurrentNPAAcDetails(pAcno) Then
                    objNPAAcMaster.Status = 9 '' MARK CURRENT RECORD AS DEAD DATA SO THAT MAKE NPACODE AS 99 IN PRIOR DAY RECORD 
                    objNPAAcMaster.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                End If
                ' A new object is created, so values loaded for the existing record are not
                ' carried into the insert.
                objNPAAcMaster = New biNPAAcMaster
                With objNPAAcMaster
                    .Acno = pAcno
                    ' The branch code is the number formed by the first four characters of the
                    ' account number's text, e.g. 1234000056 gives 1234.
                    .BranchCode = Val(Mid(pAcno, 1, 4))
                    .DateofCal = pWorkingDate
                    .EffDate = pWorkingDate
                    ' NPACode is the highest code selected by the checks. Each NpaReasion column
                    ' stores 1 for every reason whose range matched, even if that reason did not
                    ' set the code.
                    .NPACode = intNPACode
                    .NPASubCode = intNPASubCode
                    .NpaReasion1 = IIf(blnDocRenewalDate = True, 1, 0)
                    .NpaReasion2 = IIf(blnLmtRenewalDate = True, 1, 0)
                    .NpaReasion3 = IIf(blnOverDueInstallment = True, 1, 0)
                    .NpaReasion4 = IIf(blnOverDueInterest = True, 1, 0)
                    .NpaReasion5 = IIf(blnExcessDP = True, 1, 0)
                    .NpaReasion7 = IIf(blnStockRenDate = True, 1, 0)
                    .NpaReasion10 = IIf(blnDueInterestChgRec = True, 1, 0)
                    .OperatorID = pOpr
                    .Status = 1
                    .IsReversed = 0
                    .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                End With

                ' One provision object is reused for up to three inserts, and the same set of
                ' properties is assigned before each insert.
                objNPAProv = New biNPAProvisionMaster

                With objNPAProv
                    ' Interest provision, NpaNature 1: pending interest times the selected
                    ' IntProRate percent, formatted to two decimals. For example, 8,000 pending at
                    ' 10 gives 800.00. It is skipped when either factor is 0 or the product is not
                    ' positive.
                    If (dblIntPending * dblProvIntAmt / 100) > 0 Then  '' revised on 05/10/2007
                        .Acno = pAcno
                        .DateofCalculation = pWorkingDate
                        .NPACode = intNPACode
                        .NPASubCode = intNPASubCode
                        .BaseAmount = dblIntPending
                        .ProvisionRate = dblProvIntAmt
                        .Provision = Format(CDbl(dblIntPending * dblProvIntAmt / 100), "0.00")
                        .NpaNature = 1
                        .NetAmount = .Provision
                        .OperatorID = pOpr
                        .Status = 1
                        .IsReversed = 0
                        .ToGenerateVoucher = 1
                        dblIntProvision = .Provision
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End If
                End With

                ' When the selection's PrinProvOn is 1, the principal is split into
                ' secured-pending and unsecured parts. Otherwise one principal provision is made
                ' on the balance net of pending interest.
                If intPrinProvOnSel = 1 Then

                    ' Security value held against the account as of the working date.
                    dblSecAdjustment = objNPAPara.GetTotalSecurityAmount(pAcno, pWorkingDate)
                    ' Only a debit (negative) balance larger than the security gives a
                    ' secured-pending amount; otherwise dblSecPending keeps its initial 0.
                    If Math.Abs(dblClearBal) > Math.Abs(dblSecAdjustment) And dblClearBal < 0 Then
                        ' For one bankshortname setting, pending interest is not deducted here. A
                        ' missing setting becomes an empty string, and the comparison ignores
                        ' case.
                        If (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper = "MHC" Then
                            dblSecPending = Math.Abs(dblClearBal) - Math.Abs(dblSecAdjustment)
                        Else
                            dblSecPending = Math.Abs(dblClearBal) - Math.Abs(dblSecAdjustment) - dblIntPending
                        End If
                        If dblSecPending < 0 Then dblSecPending = 0
                    End If
                    ' Example for the deducting case: balance -100,000, security 60,000 and
                    ' pending interest 5,000 give dblSecPending 100,000 - 60,000 - 5,000 = 35,000
                    ' and dblUnSecTotPrinPending 100,000 - 35,000 - 5,000 = 60,000.
                    dblUnSecTotPrinPending = Math.Abs(dblClearBal) - dblSecPending - dblIntPending

                    With objNPAProv
                        ' NpaNature 2 provision: dblUnSecTotPrinPending at the selected AmtProRate
                        ' (held in dblTotPrinDisbursed). For example, 60,000 at 15 gives 9,000.00.
                        ' A rate cleared by PrinProvReqd 0 skips it.
                        If (dblUnSecTotPrinPending * dblTotPrinDisbursed / 100) > 0 Then   '' REVISE ON 05/10/2007
                            .Acno = pAcno
                            .DateofCalculation = pWorkingDate
                            .NPACode = intNPACode
                            .NPASubCode = intNPASubCode
                            .BaseAmount = dblUnSecTotPrinPending
                            .ProvisionRate = dblTotPrinDisbursed
                            .Provision = Format(CDbl((dblUnSecTotPrinPending) * dblTotPrinDisbursed / 100), "0.00")
                            .NpaNature = 2
                            .NetAmount = .Provision
                            .OperatorID = pOpr
                            .Status = 1
                            .IsReversed = 0
                            .ToGenerateVoucher = 1
                            dblProvAmt = .Provision
                            .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End If
                    End With

                    ' NpaNature 3 provision: dblSecPending at the selected unsecured rate, added
                    ' to dblProvAmt. For example, 35,000 at 20 gives 7,000.00.
                    If dblSecPending * dblIntPendingTotPrinUnSec / 100 > 0 Then

                        With objNPAProv
                            .Acno = pAcno
                            .DateofCalculation = pWorkingDate
                            .NPACode = intNPACode
                            .NPASubCode = intNPASubCode
                            .BaseAmount = dblSecPending
                            .ProvisionRate = dblIntPendingTotPrinUnSec
                            .Provision = Format(CDbl((dblSecPending) * dblIntPendingTotPrinUnSec / 100), "0.00")
                            .NpaNature = 3
                            .NetAmount = .Provision
                            .OperatorID = pOpr
                            .Status = 1
                            .IsReversed = 0
                            .ToGenerateVoucher = 1
                            dblProvAmt = dblProvAmt + .Provision
                            .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End With
                    End If
                Else
                    ' Single NpaNature 2 provision on the absolute balance less pending interest.
                    ' For example, balance -50,000 with 2,000 interest at rate 15 gives 48,000 ×
                    ' 15 / 100 = 7,200.00. BaseAmount stores the signed clear balance rather than
                    ' the 48,000 used.
                    If ((Math.Abs(dblClearBal) - dblIntPending) * dblTotPrinDisbursed / 100) > 0 Then ''revised on 30/11/2007 earlier it was in else part
                        With objNPAProv
                            .Acno = pAcno
                            .DateofCalculation = pWorkingDate
                            .NPACode = intNPACode
                            .NPASubCode = intNPASubCode
                            .BaseAmount = dblClearBal
                            .ProvisionRate = dblTotPrinDisbursed
                            .Provision = Format(CDbl(((Math.Abs(dblClearBal) - dblIntPending) * dblTotPrinDisbursed / 100)), "0.00")
                            .NpaNature = 2
                            .NetAmount = .Provision
                            .OperatorID = pOpr
                            .Status = 1
                            .IsReversed = 0
                            .ToGenerateVoucher = 1
                            dblProvAmt = .Provision
                            .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End With
                    End If
                End If

                objAccountMaster = New dAccountMaster
                ' A mark flag of 1 replaces the selected debit-interest indicator with 3 before
                ' the account is marked.
                If intMarkAccNPA = 1 Then
                    intDrInt = 3
                End If
                ' The account is marked with the selected code, sub code and working date, after
                ' the master and provision rows have been written.
                objAccountMaster.MarkAccountNPA(pAcno, intNPACode, pWorkingDate, 0, intDrInt, intNPASubCode)
                objAccountMaster = Nothing
                NPAIdentificationForNonNPA = True
            Else
                ' No reason matched, so no NPA or provision record is inserted and pOutError is
                ' left as passed in.
                NPAIdentificationForNonNPA = False
            End If

        Catch ex As Exception
            ' The error is wrapped with this method's name and the module name and rethrown to the
            ' caller.
            Throw LANVOVEXError(ex, "NPAIdentificationForNONNPA", g_modName)
        Finally
            ' References are released whether the run completes, returns early or throws.
            objNPAPiPM = Nothing : objNPAReason = Nothing : objNPAProv = Nothing : objNPAAcMaster = Nothing
            objInterestMaster = Nothing : objNPAPara = Nothing : objNPAParam = Nothing : objAccountMaster = Nothing
        End Try
    End Function

End Class
