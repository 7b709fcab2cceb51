' Posts the general-ledger entries for receiving one OCC or OBC bill, choosing the bocc or bobc
' record by the item's BaseType and sending every leg through fPostDailyTransaction, which wraps
' bBillsCommon.PostDailyTrans. fPostAcEntries works in stages that each reload the bill by branch,
' bill type, number and receive year, and it reads account numbers from the bill-control, branch
' bill-control and general bill-control components. Class state links the calls: ErrorStr collects
' messages from both methods, ChequeNumber and ChequeDate are swapped briefly for the party leg,
' and BranchCode, Supervisor and EntryNode reach the poster.
Imports Solroza.Banking.CBS.Data
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bOCCOBCReceive
    Inherits BusinessCommon

#Region "Block for General Functions for OCC/OBC Receieve"

    ''' <summary>
    ''' Runs the receipt postings for one bill in a fixed order: principal legs, other-party
    ''' charges, overdue interest or its refund on purchased or discounted bills, purchase reversal
    ''' on a returned OCC, the party's own charges with their income legs or pending-charge records,
    ''' and late-receipt credit interest. BranchCode and OperationType must both be positive before
    ''' any of these stages runs.
    ''' </summary>
    Public Function fPostAcEntries(ByRef pWorkingDate As Object, ByRef pBillItem As Solroza.Banking.CBS.Enums.iOCCOBCRecDtl) As Boolean
        '=================================================================================
        'Objective: To post account entries for OCC/OBC Receieve
        'Inputs: pWorkingDate, pBillItem
        'Outputs: True on successful execution and false otherwise'
        'Date: 06-04-2004
        '=================================================================================
        Dim lvTempStr As Object = ""
        Dim lvBillCtrl As bBillsControl
        Dim lvBillCtrlBranch As bBillsControlBranch
        Dim lvBillGenCtrl As bBillsGenCtrl
        Dim lvOccObcData As bocc
        Dim lvOccObcPayData As bobc
        Dim lvSuccess As Boolean
        Dim lvTempFlag As Boolean
        Dim lvChargesPosted As Boolean
        Dim lvLekageCount As Short
        Dim lvIncomePlac As Double
        Dim lvPaidPlac As Double
        Dim lvCommission As Double
        Dim lvCommPlac As Double
        Dim lvPostage As Double
        Dim lvPostagePlac As Double
        Dim lvMisc As Double
        Dim lvMiscPlac As Double
        Dim lvODInterest As Double
        Dim lvODChargedAmount As Double
        Dim lvODRate As Double
        Dim lvODBeyondRate As Double
        Dim lvODRateinRs As Double
        Dim lvODRateinRsInit As Double
        Dim lvODMinimumInt As Double
        Dim lvODMaxDays As Short
        Dim lvODDays As Short
        Dim lvDueDays As Short
        Dim lvDaysOD As Short
        Dim lvDbBalance As Boolean
        Dim lvFeeAmount As Decimal
        Dim lvChargeAmount As Double
        Dim lvChequeNumber As Integer
        Dim lvChequeDate As Object
        Dim lvBookID As Long
        Dim lvBillPayType As Byte
        ' The result turns False only on the two key checks or a missing bill-control record. The
        ' Booleans returned by the individual postings are not folded into it; the one exception
        ' is the charge total, whose result is kept in lvChargesPosted.
        Try
            lvSuccess = True
            '=======================================================================================
            'To check fields sent for fetching Bill details'======================================
            '=======================================================================================
            If BranchCode <= 0 Then
                lvSuccess = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1225") & vbCrLf
            End If
            If OperationType <= 0 Then
                lvSuccess = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1226") & vbCrLf
            End If
            If Not lvSuccess Then Exit Try
            '=======================================================================================
            'Instantiating Business Components'======================================
            '=======================================================================================
            lvBillCtrl = New bBillsControl
            lvBillCtrlBranch = New bBillsControlBranch
            lvBillGenCtrl = New bBillsGenCtrl
            Supervisor = Supervisor
            receiveauthorised = 1
            '=======================================================================================
            'Instantiating Data Components'======================================
            '=======================================================================================
            lvOccObcData = New bocc
            lvOccObcPayData = New bobc
            lvLekageCount = 0
            ' BaseType 1 to 3 selects the OCC record with pay type 1, and 4 to 6 selects the OBC
            ' record with pay type 2. Pay type then decides between field names that differ
            ' between the two records: Days versus duedays, returned versus isreturned, and
            ' adjustmentamt versus adjustment.
            Select Case pBillItem.BaseType
                Case 1, 2, 3
                    lvTempStr = lvOccObcData : lvBillPayType = 1
                Case 4, 5, 6
                    lvTempStr = lvOccObcPayData : lvBillPayType = 2
            End Select

            ' Inside this With, a leading dot means the bill record. In the nested With lvBillCtrl
            ' below, the dot switches to the bill control until that block's End With.
            With lvTempStr
                lvTempFlag = .GetRecord(BranchCode, pBillItem.billtype, pBillItem.number, pBillItem.receiveyear) = True

                If lvTempFlag Then
                    With lvBillCtrl
                        ' BillCtrlType on the bill links it to its bill-control row, which
                        ' supplies the GL and income accounts used by every leg below. Without
                        ' that row the method records Msg1227 and stops before any later stage.
                        If .GetRecord(lvTempStr.BillCtrlType) = True Then
                            ' A returned bill posts only the return charge: a code 6 leg on the
                            ' party account, balanced by a code 3 leg on chqreturnchrgplac. When
                            ' bank nature is 10 it also posts the return postage pair. No
                            ' principal is posted.
                            If pBillItem.Returned = 1 Then
                                '========================================================================================
                                'Occ/Obc is Returned As Code change For Charges Account Entries
                                '========================================================================================
                                'Returned Charges
                                fPostDailyTransaction(pBillItem.ReturnCharges, 6, "OCC/OBC Retn Chrg " & pBillItem.number, lvTempStr.Acno, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 15, 0)
                                fPostDailyTransaction(pBillItem.ReturnCharges, 3, "OCC/OBC Retn Chrg " & pBillItem.number, .chqreturnchrgplac, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 15, 0)
                                If GetBankNature() = 10 Then
                                    'Postage
                                    fPostDailyTransaction(pBillItem.ReturnPostage, 6, "OCC/OBC Retn Postage " & pBillItem.number, lvTempStr.Acno, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 15, 0)
                                    fPostDailyTransaction(pBillItem.ReturnPostage, 3, "OCC/OBC Retn Postage " & pBillItem.number, .postageincomeplac, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 15, 0)
                                End If
                            Else
                                ' ChequeNumber and ChequeDate are class state. The caller's values
                                ' are saved here, replaced by the bill's cheque or draft details
                                ' for the party leg only, and restored straight after that leg, so
                                ' later legs carry the caller's values again.
                                lvChequeNumber = ChequeNumber
                                lvChequeDate = ChequeDate
                                If lvBillPayType = 1 Then
                                    ChequeNumber = CInt(Val(lvTempStr.chqddno))
                                    ChequeDate = lvTempStr.chqdddate
                                    If GetBankNature() = 10 Then
                                        ' Only the net OCC amount reaches the party account; the
                                        ' purchased part goes to purchaseglac below, so the two
                                        ' legs add back up to occamount. Bank nature changes the
                                        ' particulars, and only nature 10 passes 0 as the
                                        ' originating branch where the others pass mOrgBranchCode.
                                        fPostDailyTransaction(lvTempStr.occamount - lvTempStr.purchaseamount, 3, lvTempStr.remark & " OCC / OBC Rec " & pBillItem.number, lvTempStr.Acno, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.TransferLedger, True, True, "", 0, 0, 0)
                                    ElseIf GetBankNature() = 17 Then
                                        fPostDailyTransaction(lvTempStr.occamount - lvTempStr.purchaseamount, 3, "OCC / OBC Rec. OCC No " & pBillItem.number & " " & CStr(lvTempStr.partyremark) & " " & CStr(lvTempStr.Remark) & "", lvTempStr.Acno, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.TransferLedger, True, True, "", 0, 0, mOrgBranchCode)
                                    Else
                                        fPostDailyTransaction(lvTempStr.occamount - lvTempStr.purchaseamount, 3, "OCC / OBC Rec " & pBillItem.number, lvTempStr.Acno, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.TransferLedger, True, True, "", 0, 0, mOrgBranchCode)
                                    End If
                                    ChequeNumber = lvChequeNumber
                                    ChequeDate = lvChequeDate
                                    If lvTempStr.purchaseamount > 0 Then
                                        fPostDailyTransaction(lvTempStr.purchaseamount, 3, "OCC / OBC Rec " & pBillItem.number, lvBillCtrl.purchaseglac, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.TransferLedger, True, True, "", 0, 0, 0)
                                    End If
                                Else
                                    ChequeNumber = CInt(Val(lvTempStr.chqddno))
                                    ChequeDate = lvTempStr.chqdddate
                                    ' For an OBC the party gets billamount less both purchase and
                                    ' discount. Because of the ElseIf below, only one of those two
                                    ' is posted to its GL. For example, billamount 10000 with
                                    ' purchase 0 and discount 2000 gives 8000 to the party and
                                    ' 2000 to discountglac.
                                    fPostDailyTransaction(lvTempStr.billamount - lvTempStr.purchaseamount - lvTempStr.discountamount, 3, "OCC / OBC Rec " & pBillItem.number, lvTempStr.Acno, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.TransferLedger, True, True, "", 0, 0, 0)
                                    ChequeNumber = lvChequeNumber
                                    ChequeDate = lvChequeDate
                                    If lvTempStr.purchaseamount > 0 Then
                                        fPostDailyTransaction(lvTempStr.purchaseamount, 3, "OCC / OBC Rec " & pBillItem.number, lvBillCtrl.purchaseglac, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.TransferLedger, True, True, "", 0, 0, 0)
                                    ElseIf lvTempStr.discountamount > 0 Then
                                        fPostDailyTransaction(lvTempStr.discountamount, 3, "OCC / OBC Rec " & pBillItem.number, lvBillCtrl.discountglac, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.TransferLedger, True, True, "", 0, 0, 0)
                                    End If
                                End If
                            End If

                            '###########################################################
                            'Posting Commision charges if Commision income Plac is not equaled to Commision Paid plac
                            lvIncomePlac = .commincomeplac
                            lvPaidPlac = .commpaidplac
                            If lvIncomePlac <> lvPaidPlac Then
                                If GetBankNature() = 20 Then
                                    fPostDailyTransaction(pBillItem.Commission, 3, "Other Party OCC/OBC Commission Chrg " & pBillItem.number, lvPaidPlac, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 15, 0)
                                    fPostDailyTransaction(pBillItem.Commission, 6, "Other Party OCC/OBC Commission Chrg " & pBillItem.number, lvPaidPlac, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 15, 0)
                                Else
                                    fPostDailyTransaction(pBillItem.Commission, 3, "Other Party OCC/OBC Commission Chrg " & pBillItem.number, lvPaidPlac, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 15, 0)
                                    fPostDailyTransaction(pBillItem.Commission, 6, "Other Party OCC/OBC Commission Chrg " & pBillItem.number, lvIncomePlac, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 15, 0)
                                End If
                            End If
                            '#############################################################
                            'Posting post charges if Post income Plac is not equaled to Post Paid plac

                            lvIncomePlac = .postageincomeplac
                            lvPaidPlac = .postagepaidplac

                            If lvIncomePlac <> lvPaidPlac Then
                                fPostDailyTransaction(pBillItem.Postage, 3, "Other Party OCC/OBC Postage Chrg " & pBillItem.number, lvPaidPlac, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 15, 0)
                                fPostDailyTransaction(pBillItem.Postage, 6, "Other Party OCC/OBC Postage Chrg " & pBillItem.number, lvIncomePlac, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 15, 0)
                            End If
                            '#############################################################
                            'Posting Exchange if Misc income Plac is not equaled to Misc  Paid plac

                            lvIncomePlac = .miscincomeplac
                            lvPaidPlac = .miscpaidplac

                            If lvIncomePlac <> lvPaidPlac Then
                                fPostDailyTransaction(pBillItem.Exchange, 3, "Other Party OCC/OBC Exchange Chrg " & pBillItem.number, lvPaidPlac, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 15, 0)
                                fPostDailyTransaction(pBillItem.Exchange, 6, "Other Party OCC/OBC Exchange Chrg " & pBillItem.number, lvIncomePlac, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 15, 0)
                            End If
                        Else
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1227") & vbCrLf
                            lvSuccess = False : Exit Try
                        End If
                    End With
                    '#############################################################
                    'Posting Various Charges and Interests 
                    '#############################################################
                    lvChargeAmount = pBillItem.Commission + pBillItem.Postage + pBillItem.Exchange + pBillItem.Rebate
                    fPostDailyTransaction(lvChargeAmount, 6, " Other Party  Post./Comm/Exch.", .Acno, .Number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 15, 0)
                    lvChargeAmount = pBillItem.ODInterest
                    fPostDailyTransaction(lvChargeAmount, 6, "OD Interest.", .Acno, .Number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 15, 0)
                End If
            End With

            With lvBillCtrl
                ' The bill is reloaded so this stage reads fresh fields. Interest can then apply
                ' only to a bill that is purchased, or discounted for an OBC only, whose purchase
                ' or discount is authorised and which is not marked returned.
                lvTempFlag = lvTempStr.GetRecord(BranchCode, pBillItem.billtype, pBillItem.number, pBillItem.receiveyear) = True
                If lvTempFlag Then
                    lvTempFlag = False
                    If lvBillPayType = 2 Then
                        If lvTempStr.ispurchased = CByte(1) And lvTempStr.purchaseauthorised = CByte(1) And lvTempStr.isreturned <> CByte(1) Then
                            lvTempFlag = True
                        End If
                    Else
                        If lvTempStr.ispurchased = CByte(1) And lvTempStr.purchaseauthorised = CByte(1) And lvTempStr.returned <> CByte(1) Then
                            lvTempFlag = True
                        End If
                    End If

                    If lvBillPayType = 2 Then
                        If lvTempStr.isdiscounted = CByte(1) And lvTempStr.discountauthorised = CByte(1) And lvTempStr.isreturned <> CByte(1) Then
                            lvTempFlag = True
                        End If
                    End If

                    If lvTempFlag Then
                        If lvBillPayType = 2 Then
                            ' The grace period is the bill's own day count (duedays for an OBC,
                            ' Days for an OCC) plus ExtendedDays; for example, 10 + 5 gives 15.
                            lvDueDays = lvTempStr.duedays
                        Else
                            lvDueDays = lvTempStr.Days
                        End If
                        lvDueDays = lvDueDays + lvTempStr.ExtendedDays
                        If .GetRecord(lvTempStr.BillCtrlType) = True Then
                            ' Rates, the day limit and the minimum come from this branch's
                            ' bill-control row. If that row is missing, no interest is charged or
                            ' refunded.
                            If lvBillCtrlBranch.GetRecord(BranchCode, lvTempStr.BillCtrlType) = True Then
                                '###############################(Recv branch is also conducting )################################################
                                'Checking for Interest
                                lvODMaxDays = lvBillCtrlBranch.maxdayslimitchqpur
                                lvODRate = CDbl(lvBillCtrlBranch.overdueintratechqpur)
                                lvODBeyondRate = CDbl(lvBillCtrlBranch.intratebeyondmaxdays)
                                lvODInterest = lvBillCtrl.interestrecplac
                                lvODMinimumInt = CDbl(lvBillCtrlBranch.minintchqpur)
                                ' Days overdue are counted from the purchase date to the working
                                ' date. A null purchase date leaves the count at zero.
                                If IsDateNull(lvTempStr.purchasedate) = False Then
                                    lvDaysOD = (CDate(pWorkingDate) - CDate(lvTempStr.purchasedate)).Days
                                End If
                                ' Within the day limit, interest covers only the days past the
                                ' grace period. It is charged on the discount amount for a
                                ' discounted OBC and on the purchase amount otherwise, at a
                                ' percent rate over a 365-day year: 50000 at 12 for 25 days with
                                ' 10 due days gives 50000*12*15/36500 = 246.58.
                                If lvDaysOD > lvDueDays And lvDaysOD <= lvODMaxDays Then
                                    If lvBillPayType = 2 Then
                                        If lvTempStr.isdiscounted = CByte(1) Then
                                            lvODChargedAmount = Math.Round((lvTempStr.discountamount * lvODRate * (lvDaysOD - lvDueDays)) / 36500, 2)
                                        Else
                                            lvODChargedAmount = Math.Round((lvTempStr.purchaseamount * lvODRate * (lvDaysOD - lvDueDays)) / 36500, 2)
                                        End If
                                    Else
                                        lvODChargedAmount = Math.Round((lvTempStr.purchaseamount * lvODRate * (lvDaysOD - lvDueDays)) / 36500, 2)
                                    End If
                                    lvDbBalance = True
                                End If

                                ' Past the day limit, the normal rate covers the days from the
                                ' grace period up to the limit and the beyond rate covers the
                                ' rest. With limit 30, 40 days, 10 due days and rates of 12 and 15
                                ' on 50000, that is 328.77 + 205.48 = 534.25.
                                If lvDaysOD > lvODMaxDays Then
                                    If lvBillPayType = 2 Then
                                        If lvTempStr.isdiscounted = CByte(1) Then
                                            lvODRateinRsInit = Math.Round((lvTempStr.discountamount * lvODRate * (lvODMaxDays - lvDueDays)) / 36500, 2)
                                            lvODRateinRs = Math.Round((lvTempStr.discountamount * lvODBeyondRate * (lvDaysOD - lvODMaxDays)) / 36500, 2)
                                        Else
                                            lvODRateinRsInit = Math.Round((lvTempStr.purchaseamount * lvODRate * (lvODMaxDays - lvDueDays)) / 36500, 2)
                                            lvODRateinRs = Math.Round((lvTempStr.purchaseamount * lvODBeyondRate * (lvDaysOD - lvODMaxDays)) / 36500, 2)
                                        End If
                                    Else
                                        lvODRateinRsInit = Math.Round((lvTempStr.purchaseamount * lvODRate * (lvODMaxDays - lvDueDays)) / 36500, 2)
                                        lvODRateinRs = Math.Round((lvTempStr.purchaseamount * lvODBeyondRate * (lvDaysOD - lvODMaxDays)) / 36500, 2)
                                    End If
                                    lvODChargedAmount = lvODRateinRsInit + lvODRateinRs
                                    lvDbBalance = True
                                End If
                                ' Any charged interest is raised to at least the branch minimum,
                                ' then posted code 6 on the party account and code 3 on
                                ' interestrecplac.
                                If lvDbBalance = True Then
                                    If lvODChargedAmount < lvODMinimumInt Then
                                        lvODChargedAmount = lvODMinimumInt
                                    End If
                                    fPostDailyTransaction(lvODChargedAmount, 6, "OCC/OBC OD Interest " & pBillItem.number, lvTempStr.Acno, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 0, 0)
                                    fPostDailyTransaction(lvODChargedAmount, 3, "OCC/OBC OD Interest " & pBillItem.number, lvODInterest, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 0, 0)
                                ElseIf lvDaysOD < lvDueDays Then
                                    If .RefundInterest = 1 Then
                                        lvODChargedAmount = Math.Round((lvTempStr.purchaseamount * lvODRate * (lvDueDays - lvDaysOD)) / 36500, 2)
                                        fPostDailyTransaction(lvODChargedAmount, 6, "OCC/OBC OD Interest " & pBillItem.number, lvODInterest, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 0, 0)
                                        fPostDailyTransaction(lvODChargedAmount, 3, "OCC/OBC OD Interest " & pBillItem.number, lvTempStr.Acno, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 0, 0)
                                    End If

                                End If

                            End If
                        End If
                    End If
                End If
            End With

            With lvBillCtrl
                ' This is the third reload. lvTempFlag keeps this GetRecord result, and that
                ' result, not the purchase test, is what gates the charge stage after this block.
                lvTempFlag = lvTempStr.GetRecord(BranchCode, pBillItem.billtype, pBillItem.number, pBillItem.receiveyear) = True
                If lvTempFlag Then
                    If lvTempStr.ispurchased And lvTempStr.purchaseauthorised Then
                        If lvBillPayType = 2 Then
                            lvDueDays = lvTempStr.duedays
                        Else
                            lvDueDays = lvTempStr.Days
                        End If

                        If .GetRecord(lvTempStr.BillCtrlType) = True Then
                            If lvTempStr.ispurchased And lvTempStr.purchaseauthorised Then
                                ' Only a returned OCC that was purchased reverses its purchase:
                                ' purchaseamount posts code 3 to purchaseglac and code 6 to the
                                ' party account, the latter as a correction voucher.
                                If lvBillPayType = 1 AndAlso pBillItem.Returned = 1 Then
                                    'Updating Directly
                                    fPostDailyTransaction(lvTempStr.purchaseamount, 3, "By OBC/OCC Recv. Disc. . " & pBillItem.number, lvBillCtrl.purchaseglac, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 0, 0)
                                    fPostDailyTransaction(lvTempStr.purchaseamount, 6, " By OBC/OCC Recv. Purc. Rev.  " & pBillItem.number, lvTempStr.Acno, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CorrectnCtrlLdgr, True, True, "", 0, 0, 0)
                                End If
                            End If
                        End If
                    End If
                End If
            End With

            ' The party's own charges are summed into one code 6 leg: commission (zero for a
            ' returned bill), postage and the adjustment, for example 50 + 20 + 5 = 75. The
            ' success of this leg decides below whether the income accounts are credited now or
            ' pending charges are recorded.
            If lvTempFlag Then
                lvCommission = lvTempStr.Commission
                lvPostage = lvTempStr.Postage
                If lvBillPayType = 1 Then
                    lvMisc = lvTempStr.adjustmentamt
                Else
                    lvMisc = lvTempStr.adjustment
                End If
                If pBillItem.Returned = 1 Then
                    lvCommission = 0
                End If
                lvChargeAmount = lvCommission + lvPostage + lvMisc
                If lvBillPayType = 1 AndAlso GetBankNature() = 17 Then
                    lvChargesPosted = fPostDailyTransaction(lvChargeAmount, 6, "By OBC/OCC Recv. OCC No " & pBillItem.number & " " & CStr(lvTempStr.partyremark) & " " & CStr(lvTempStr.Remark) & "", lvTempStr.Acno, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 15, 0)
                Else
                    lvChargesPosted = fPostDailyTransaction(lvChargeAmount, 6, "By OBC/OCC Recv. " & pBillItem.number, lvTempStr.Acno, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 15, 0)
                End If
            End If

            With lvBillCtrl
                ' Each charge goes to its income account only if the combined debit succeeded.
                ' Otherwise each is queued with AddRecToPendingCharges (commission as 71, postage
                ' as 72, exchange also as 71), so no amount is both queued and credited. If the
                ' bill was not found in the previous stage, lvChargesPosted stays False and this
                ' block takes the pending path.
                If .GetRecord(lvTempStr.BillCtrlType) = True Then

                    lvCommPlac = .commincomeplac
                    lvPostagePlac = .postageincomeplac
                    lvMiscPlac = .miscincomeplac
                    lvCommission = lvTempStr.Commission
                    lvPostage = lvTempStr.Postage
                    If lvBillPayType = 1 Then
                        lvMisc = lvTempStr.adjustmentamt
                        ' lvFeeAmount is the bill's face amount, occamount or billamount, and is
                        ' recorded with the leakage rows.
                        lvFeeAmount = lvTempStr.occamount
                    Else
                        lvMisc = lvTempStr.adjustment
                        lvFeeAmount = lvTempStr.billamount
                    End If
                    If pBillItem.Returned = 1 Then
                        lvCommission = 0
                    End If

                    ' lvBookID is reset before each leg and filled by the poster through
                    ' pReturnTrnAuto. Only a positive value leads to a leakage row comparing the
                    ' system-calculated charge with the amount actually charged.
                    lvBookID = 0
                    If Not lvChargesPosted Then
                        Call AddRecToPendingCharges(lvTempStr.Acno, lvCommission, 71, lvCommPlac, pWorkingDate)
                    Else
                        fPostDailyTransaction(lvCommission, 3, "By OBC/OCC Recv. Commission " & pBillItem.number, lvCommPlac, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, lvTempStr.STCommissionVoucherInfo, lvBookID, 15, 0)
                    End If
                    If lvBookID > 0 Then
                        Call AddRecToIncomeLekage(1, BranchCode, pWorkingDate, lvBookID, lvTempStr.AcNo, lvCommPlac, TransactionNatureEnum.Transfer, "By OBC/OCC Recv. Commission " & pBillItem.number, 71, lvTempStr.CommissionPattern, lvTempStr.CommSubPattern, lvTempStr.SysCalcCommission, lvTempStr.Commission, lvFeeAmount, 0)
                    End If
                    'Posting Postage Charges
                    lvBookID = 0
                    If Not lvChargesPosted Then
                        Call AddRecToPendingCharges(lvTempStr.Acno, lvPostage, 72, lvPostagePlac, pWorkingDate)
                    Else
                        fPostDailyTransaction(lvPostage, 3, "By OBC/OCC Recv. Postage " & pBillItem.number, lvPostagePlac, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, lvTempStr.STPostageVoucherInfo, lvBookID, 15, 0)
                    End If
                    If lvBookID > 0 Then
                        ' Postage leakage uses kind 3 where commission uses 1. The exchange leg
                        ' below passes no voucher info and no book ID, so it never gets a leakage
                        ' row.
                        Call AddRecToIncomeLekage(3, BranchCode, pWorkingDate, lvBookID, lvTempStr.AcNo, lvPostagePlac, TransactionNatureEnum.Transfer, "By OBC/OCC Recv. Postage " & pBillItem.number, 72, lvTempStr.PostagePattern, lvTempStr.PostageSubPattern, lvTempStr.SysCalcPostage, lvTempStr.Postage, lvFeeAmount, 0)
                    End If
                    'Posting Exchange
                    If Not lvChargesPosted Then
                        Call AddRecToPendingCharges(lvTempStr.Acno, lvMisc, 71, lvMiscPlac, pWorkingDate)
                    Else
                        fPostDailyTransaction(lvMisc, 3, "By OBC/OCC Recv. Exchange " & pBillItem.number, lvMiscPlac, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 15, 0)
                    End If
                End If
            End With

            'lvBillPayType = 1 For OCC , 2 For OBC
            lvTempFlag = lvTempStr.GetRecord(BranchCode, pBillItem.billtype, pBillItem.number, pBillItem.receiveyear) = True
            ' Late-receipt credit interest applies when the general control enables it and the
            ' bill is not returned. Days from the OCC or OBC date beyond CreditIntAfterDays earn
            ' CreditIntRate simple interest: 20000 at 6 for 25 days with 15 free gives
            ' 20000*6*10/36500 = 32.876..., not rounded here, unlike the overdue interest.
            If lvTempFlag Then
                If lvBillGenCtrl.CreditIntOCCReceiveLate And (Not pBillItem.Returned = 1) Then
                    If lvBillPayType = 1 Then
                        lvODDays = (CDate(pWorkingDate) - CDate(lvTempStr.occdate)).Days
                    Else
                        lvODDays = (CDate(pWorkingDate) - CDate(lvTempStr.OBCdate)).Days
                    End If
                    If lvODDays > lvBillGenCtrl.CreditIntAfterDays Then
                        If lvBillPayType = 1 Then
                            lvChargeAmount = (lvTempStr.occamount * lvBillGenCtrl.CreditIntRate * (lvODDays - lvBillGenCtrl.CreditIntAfterDays)) / 36500
                        Else
                            lvChargeAmount = (lvTempStr.billamount * lvBillGenCtrl.CreditIntRate * (lvODDays - lvBillGenCtrl.CreditIntAfterDays)) / 36500
                        End If
                        ' The credit interest posts code 3 to the party account and code 6 to
                        ' CreditPLAcno.
                        fPostDailyTransaction(lvChargeAmount, 3, "By OBC/OCC Cr Int. " & pBillItem.number, lvTempStr.Acno, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 0, 0)
                        fPostDailyTransaction(lvChargeAmount, 6, "By OBC/OCC Cr Int. " & pBillItem.number, lvBillGenCtrl.CreditPLAcno, pBillItem.number, pWorkingDate, 1, VoucherTypesEnum.CashLedger, True, True, "", 0, 0, 0)
                    End If
                End If
            End If
            lvLekageCount = lvLekageCount + 1
        Catch exp As Exception
            ' Any exception, including one from late-bound access to a bill field, is rethrown
            ' wrapped by LANVOVEXError with the method label and g_modName. The caller therefore
            ' sees an exception rather than a False result.
            Throw LANVOVEXError(exp, "fPstAcEntries", g_modName)
        Finally
            lvOccObcData = Nothing : lvOccObcPayData = Nothing : lvTempStr = Nothing : lvBillCtrl = Nothing : lvBillCtrlBranch = Nothing : lvBillGenCtrl = Nothing
        End Try
        Return lvSuccess
    End Function
    ''' <summary>
    ''' Posts one ledger entry of an OCC/OBC receipt (CrDr code 3 or 6 as the callers pass it) through
    ''' bBillsCommon.PostDailyTrans, as the OCC postings of bocc do; the new transaction number comes
    ''' back in pReturnTrnAuto. On failure the poster's ErrorStr is appended to ErrorStr. A leg given no
    ''' transaction type (0) posts as a transfer (3), as bocc's bill postings do.
    ''' </summary>
    Public Function fPostDailyTransaction(ByVal pAmount As Double, ByVal pCrDr As Short, ByVal pParticulars As String, _
                                          ByVal pAcNo As Double, ByVal pBillNo As Integer, ByVal pWorkingDate As Object, _
                                          ByVal pByAdvOrCHQ As Byte, ByVal pVoucherType As Int16, ByVal pIsByAdvise As Boolean, _
                                          ByVal pIsByRecModule As Boolean, ByVal pServiceTaxVoucherInfo As String, _
                                          ByRef pReturnTrnAuto As Long, ByVal pTrnType As Byte, ByVal pOrgBranchCode As Integer) As Boolean
        Dim objBillsCommon As New bBillsCommon
        ' The poster also receives class state as it stands at call time (EntryNode, BranchCode,
        ' Supervisor and Operator_Renamed) along with fixed values such as 101. Charge legs in
        ' fPostAcEntries pass type 15, while the principal and interest legs rely on the 0
        ' default.
        fPostDailyTransaction = objBillsCommon.PostDailyTrans(EntryNode, pAmount, pCrDr, pParticulars, pAcNo, pBillNo, pWorkingDate, _
                                    pByAdvOrCHQ, IIf(pTrnType = 0, EnumClass.TransactionTypeEnum.Transfer, pTrnType), pVoucherType, 101, 0, BranchCode, Supervisor, Operator_Renamed, 1, "", 0, Nothing, _
                                    pIsByAdvise, pIsByRecModule, False, True, False, pServiceTaxVoucherInfo, pReturnTrnAuto, Nothing, pOrgBranchCode)
        ' The poster's message is appended as it comes, without the vbCrLf that fPostAcEntries
        ' adds after its own messages.
        If Not fPostDailyTransaction Then ErrorStr = ErrorStr & objBillsCommon.ErrorStr
    End Function

#End Region

End Class
