' Copies the object's property values into the first row of the rsMain table, choosing which
' columns to write by the current OperationType. Each operation writes only the columns of its own
' stage. Flag columns are then normalised so they never stay DBNull. A final Select Case decides
' the stored status. The object's properties must be set, and rsMain must hold the row to change,
' before FillRs runs. FillRs itself does no database I/O apart from FetchWorkingDate and
' mBankParameters.GetRecord.
Imports System.Data.SqlClient
Imports System.Transactions
Imports System.Math

Imports CrystalDecisions.CrystalReports.Engine
Imports System.Transactions.TransactionScopeOption

Imports Solroza.Banking.CBS.Enums
Imports iCBSData.ges_common
Imports System.Resources
Imports Solroza.Banking.CBS.Functions.clsGeneralFunctions

Partial Public Class bobc
    Inherits BusinessCommon

#Region "Fill Recordset"
    ''' <summary>
    ''' Builds the row in three phases: per-operation blocks write stage columns, then common
    ''' normalisation runs, then status is assigned last. Most properties follow one convention: 0
    ''' or an empty string is stored as DBNull, so leaving a property unset clears its column for
    ''' that operation. IIf evaluates both branches and returns Object, so each value reaches the
    ''' column as the property's own type.
    ''' </summary>
    Private Sub FillRs()
        Try
            ' dr and rsMain.Rows(0) refer to the same row, so the writes on the next lines,
            ' whichever name they use, change one record. An empty rsMain makes Rows(0) throw, and
            ' that error leaves through the Catch below.
            dr = rsMain.Rows(0)
            ' Insert and Recovery both write the full header and party details. Only Insert also
            ' stamps the year.
            If OperationType = EnumClass.EnOBCOperationType.Insert Or OperationType = EnumClass.EnOBCOperationType.Recovery Then
                rsMain.Rows(0)("branchcode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                rsMain.Rows(0)("type") = IIf(BillCtrlType = 0, DBNull.Value, BillCtrlType)
                If OperationType = EnumClass.EnOBCOperationType.Insert Then
                    ' GetRecord is called just before YearEndDate is read, so the year comes from
                    ' freshly loaded bank parameters. Recovery skips this and keeps the row's
                    ' existing year.
                    mBankParameters.GetRecord()
                    dr("year") = Year(CDate(mBankParameters.YearEndDate))
                End If
                dr("ObcNo") = IIf(Number = 0, DBNull.Value, Number)
                dr("ObcDate") = IIf(IsDateNull(OBCdate), DBNull.Value, OBCdate)
                dr("status") = EnumClass.EnBillCollectionStatus.Initial
                ' Indicator defaults to 1 instead of DBNull when 0, so the column always gets a
                ' value on Insert or Recovery.
                dr("indicator") = IIf(Indicator = 0, 1, Indicator)
                dr("bywhom") = IIf(bywhom = "", DBNull.Value, bywhom)
                dr("acno") = IIf(Acno = 0, DBNull.Value, Acno)
                dr("billnumber") = IIf(billnumber = "", DBNull.Value, billnumber)
                dr("billdate") = IIf(IsDateNull(BillDate), DBNull.Value, BillDate)
                dr("lrnumber") = IIf(lrnumber = "", DBNull.Value, lrnumber)
                ' lrdate is written as is, with no IsDateNull check, so whatever value it holds
                ' goes straight into the column.
                dr("lrdate") = lrdate
                dr("goodsdetail") = IIf(goodsdetail = "", DBNull.Value, goodsdetail)
                dr("goodsvalue") = IIf(goodsvalue = 0, DBNull.Value, goodsvalue)
                dr("hundi") = IIf(hundi = "", DBNull.Value, hundi)
                dr("hundidate") = IIf(IsDateNull(hundidate), DBNull.Value, hundidate)
                dr("actname") = IIf(actname = "", DBNull.Value, actname)
                dr("actaddress1") = IIf(actaddress1 = "", DBNull.Value, actaddress1)
                dr("actaddress2") = IIf(actaddress2 = "", DBNull.Value, actaddress2)
                dr("actaddress3") = IIf(actaddress3 = "", DBNull.Value, actaddress3)
                dr("actcity") = IIf(actcity = "", DBNull.Value, actcity)
                ' A zero sendtoselfbranch becomes EnSendToSelfBranch.No, not DBNull, so this
                ' column is never left empty on Insert or Recovery.
                dr("sendtoselfbranch") = IIf(sendtoselfbranch = 0, EnumClass.EnSendToSelfBranch.No, sendtoselfbranch)
                dr("sendbankcode") = IIf(sendbankcode = 0, DBNull.Value, sendbankcode)
                dr("sendbranchcode") = IIf(sendbranchcode = 0, DBNull.Value, sendbranchcode)
                dr("sendbankname") = IIf(sendbank = "", DBNull.Value, sendbank)
                dr("sendbranchname") = IIf(sendbranch = "", DBNull.Value, sendbranch)
                dr("sendname") = IIf(sendname = "", DBNull.Value, sendname)
                dr("sendaddress1") = IIf(sendaddress1 = "", DBNull.Value, sendaddress1)
                dr("sendaddress2") = IIf(sendaddress2 = "", DBNull.Value, sendaddress2)
                dr("sendaddress3") = IIf(sendaddress3 = "", DBNull.Value, sendaddress3)
                dr("sendcity") = IIf(sendcity = "", DBNull.Value, sendcity)
                dr("sendpincode") = IIf(sendpincode = 0, DBNull.Value, sendpincode)
                dr("sbassbank") = IIf(sbassbank = 0, DBNull.Value, sbassbank)
                dr("whopay") = IIf(whopay = "", DBNull.Value, whopay)
                dr("transportcode") = IIf(transportcode = 0, DBNull.Value, transportcode)
                dr("transportname") = IIf(transportname = "", DBNull.Value, transportname)
                dr("billremark") = IIf(billremark = "", DBNull.Value, billremark)
                dr("duedays") = IIf(duedays = 0, DBNull.Value, duedays)
                dr("duedaysfrom") = IIf(duedaysfrom = 0, DBNull.Value, duedaysfrom)
                dr("duedate") = IIf(IsDateNull(DueDate), DBNull.Value, DueDate)
                dr("billamount") = IIf(billamount = 0, DBNull.Value, billamount)
                dr("negotiablecharges") = IIf(negotiablecharges = 0, DBNull.Value, negotiablecharges)
                dr("commission") = IIf(Commission = 0, DBNull.Value, Commission)
                dr("SysCalcCommission") = IIf(SysCalcCommission = 0, DBNull.Value, SysCalcCommission)
                dr("postage") = IIf(Postage = 0, DBNull.Value, Postage)
                dr("SysCalcPostage") = IIf(SysCalcPostage = 0, DBNull.Value, SysCalcPostage)
                dr("commissionpattern") = IIf(CommissionPattern = 0, DBNull.Value, CommissionPattern)
                dr("postagepattern") = IIf(PostagePattern = 0, DBNull.Value, PostagePattern)
                dr("adjustment") = IIf(adjustment = 0, DBNull.Value, adjustment)
                dr("chargesfrompayee") = IIf(chargesfrompayee = 0, DBNull.Value, chargesfrompayee)
                dr("schedulealpha") = IIf(schedulealpha = "", DBNull.Value, schedulealpha)
                dr("schedulenumber") = IIf(schedulenumber = 0, DBNull.Value, schedulenumber)
                dr("basetype") = IIf(BaseType = 0, DBNull.Value, BaseType)
                dr("operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                dr("nodenumber") = IIf(nodenumber = 0, DBNull.Value, nodenumber)
                dr("InterestPrd") = IIf(InterestPrd = 0, DBNull.Value, InterestPrd)
                dr("PostageSubPattern") = IIf(PostageSubPattern = "", DBNull.Value, PostageSubPattern)
                dr("CommSubPattern") = IIf(CommSubPattern = "", DBNull.Value, CommSubPattern)

                ' String.IsNullOrEmpty has the same effect as the = "" tests above, because VB
                ' string equality also treats Nothing as empty. Either way, Nothing and "" both
                ' become DBNull.
                dr("STCommissionVoucherInfo") = IIf(String.IsNullOrEmpty(STCommissionVoucherInfo), DBNull.Value, STCommissionVoucherInfo)
                dr("STPostageVoucherInfo") = IIf(String.IsNullOrEmpty(STPostageVoucherInfo), DBNull.Value, STPostageVoucherInfo)

            End If


            ' Within this block status is written up to three times. The Select Case at the end
            ' still stores Verified for this operation whatever BaseType chose here. The
            ' supervisor, entryauthorised and discount or purchase authorisation columns written
            ' here are kept.
            If OperationType = EnumClass.EnOBCOperationType.Verfication Then
                dr("status") = EnumClass.EnBillCollectionStatus.Verified
                dr("supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                dr("status") = 1
                dr("entryauthorised") = 1S
                ' For Sale bills this records the discount authorisation, and for Purchase bills
                ' it marks the purchase authorised. Other base types get only the supervisor and
                ' entry authorisation.
                If BaseType = EnumClass.EnBillCollBaseType.Sale Then
                    dr("status") = EnumClass.EnBillCollectionStatus.Discount
                    dr("discountauthorised") = IIf(discountauthorised = 0, DBNull.Value, discountauthorised)
                ElseIf BaseType = EnumClass.EnBillCollBaseType.Purchase Then
                    dr("status") = EnumClass.EnBillCollectionStatus.Purchase
                    dr("purchaseauthorised") = EnumClass.EnPurchaseAuthorised.Yes
                End If
            End If

            ' VB And binds tighter than Or, so this reads as ((Insert Or Recovery) And Sale) Or
            ' Reset. Sale-based inserts and recoveries get the discount columns, and every Reset
            ' gets them whatever its BaseType.
            If (OperationType = EnumClass.EnOBCOperationType.Insert Or OperationType = EnumClass.EnOBCOperationType.Recovery) And BaseType = EnumClass.EnBillCollBaseType.Sale Or OperationType = EnumClass.EnOBCOperationType.Reset Then

                ' Only Reset marks the bill as discounted and dates it with the branch's working
                ' date from FetchWorkingDate. Insert and Recovery leave isdiscounted to the
                ' normalisation step, which sets it to 0 when it is DBNull.
                If OperationType = EnumClass.EnOBCOperationType.Reset Then
                    dr("isdiscounted") = EnumClass.EnIsDiscounted.Yes
                    dr("discountdate") = FetchWorkingDate(BranchCode)
                End If
                dr("purchasedays") = IIf(purchasedays = 0, DBNull.Value, purchasedays)
                dr("sanctionedamount") = IIf(sanctionedamount = 0, DBNull.Value, sanctionedamount)
                dr("marginpercentage") = IIf(MarginPercentage = 0, DBNull.Value, MarginPercentage)
                dr("marginamount") = IIf(marginamount = 0, DBNull.Value, marginamount)
                dr("discountamount") = IIf(discountamount = 0, DBNull.Value, discountamount)
                dr("discountremark") = IIf(discountremark = "", DBNull.Value, discountremark)
                dr("discountoperator") = IIf(discountoperator = 0, DBNull.Value, discountoperator)
                dr("discountsupervisor") = IIf(discountsupervisor = 0, DBNull.Value, discountsupervisor)
                dr("discountnode") = IIf(discountnode = 0, DBNull.Value, discountnode)
                dr("interestrate") = IIf(InterestRate = 0, DBNull.Value, InterestRate)
                dr("interestamount") = IIf(InterestAmount = 0, DBNull.Value, InterestAmount)
                dr("InterestPrd") = IIf(InterestPrd = 0, DBNull.Value, InterestPrd)
            End If
            ' DiscountAuth sets the Discount status here, and the Select Case below sets the same
            ' value again. The due-date block further down also runs for this operation.
            If OperationType = EnumClass.EnOBCOperationType.DiscountAuth Then
                dr("status") = EnumClass.EnBillCollectionStatus.Discount
                dr("discountauthorised") = IIf(discountauthorised = 0, DBNull.Value, discountauthorised)
            End If
            ' ResetAuth undoes a Reset by writing 0 or "" into the discount columns instead of
            ' DBNull. Only discountdate becomes DBNull. isdiscounted = 0 here also satisfies the
            ' normalisation below.
            If OperationType = EnumClass.EnOBCOperationType.ResetAuth Then
                dr("isdiscounted") = 0
                dr("purchasedays") = 0
                dr("sanctionedamount") = 0
                dr("marginpercentage") = 0
                dr("marginamount") = 0
                dr("discountamount") = 0
                dr("discountdate") = DBNull.Value
                dr("discountremark") = ""
                dr("discountoperator") = 0
                dr("discountsupervisor") = 0
                dr("discountnode") = 0
                dr("interestrate") = 0
                dr("interestamount") = 0
            End If

            ' By the same precedence this reads as ((Insert Or Recovery) And (Sale Or Purchase))
            ' Or Purchase Or PurchaseRest. A Sale-based insert therefore also gets ispurchased =
            ' Yes. purchasedays, interestrate and interestamount are written again from the same
            ' properties, so their values match the discount block.
            If (OperationType = EnumClass.EnOBCOperationType.Insert Or OperationType = EnumClass.EnOBCOperationType.Recovery) And (BaseType = EnumClass.EnBillCollBaseType.Sale Or BaseType = EnumClass.EnBillCollBaseType.Purchase) Or OperationType = EnumClass.EnOBCOperationType.Purchase Or OperationType = EnumClass.EnOBCOperationType.PurchaseRest Then
                dr("ispurchased") = EnumClass.EnIsPurchased.Yes
                dr("purchaseamount") = IIf(purchaseamount = 0, DBNull.Value, purchaseamount)
                dr("purchasedate") = IIf(IsDateNull(purchasedate), DBNull.Value, purchasedate)
                dr("purchasedays") = IIf(purchasedays = 0, DBNull.Value, purchasedays)
                dr("purchaseremark") = IIf(purchaseremark = "", DBNull.Value, purchaseremark)
                dr("purchaseoperator") = IIf(purchaseoperator = 0, DBNull.Value, purchaseoperator)
                dr("purchasenode") = IIf(purchasenode = 0, DBNull.Value, purchasenode)
                dr("interestrate") = IIf(InterestRate = 0, DBNull.Value, InterestRate)
                dr("interestamount") = IIf(InterestAmount = 0, DBNull.Value, InterestAmount)
                dr("overdueintrate") = IIf(overdueintrate = 0, DBNull.Value, overdueintrate)
                dr("PurchaseCharge") = IIf(PurchaseCharge = 0, DBNull.Value, PurchaseCharge)
                dr("SysCalcPurchaseCharge") = IIf(SysCalcPurchaseCharge = 0, DBNull.Value, SysCalcPurchaseCharge)
                dr("PurchaseChargePattern") = IIf(PurchaseChargePattern = 0, DBNull.Value, PurchaseChargePattern)
                dr("PurchaseChargeSubPattern") = IIf(PurchaseChargeSubPattern = 0, DBNull.Value, PurchaseChargeSubPattern)


                dr("STPurchaseVoucherInfo") = IIf(String.IsNullOrEmpty(STPurchaseVoucherInfo), DBNull.Value, STPurchaseVoucherInfo)
            End If

            ' purchasesupervisor is stored as is, with no zero-to-DBNull step, so a 0 is written
            ' as 0.
            If OperationType = EnumClass.EnOBCOperationType.PurchaseAuth Then
                dr("status") = EnumClass.EnBillCollectionStatus.Purchase
                dr("purchaseauthorised") = EnumClass.EnPurchaseAuthorised.Yes
                dr("purchasesupervisor") = purchasesupervisor
            End If

            ' PurchaseRes clears the purchase columns. Operator and supervisor become DBNull while
            ' amounts, days, node and rates become 0. purchasedays and the rates are shared with
            ' the discount columns, so this also zeroes those.
            If OperationType = EnumClass.EnOBCOperationType.PurchaseRes Then
                dr("ispurchased") = 0
                dr("purchaseamount") = 0
                dr("purchasedate") = DBNull.Value
                dr("purchasedays") = 0
                dr("purchaseremark") = ""
                dr("purchaseoperator") = DBNull.Value
                dr("purchasesupervisor") = DBNull.Value
                dr("purchasenode") = 0
                dr("interestrate") = 0
                dr("interestamount") = 0
            End If

            ' despatchdate is written without an IsDateNull check, unlike the other despatch
            ' columns.
            If OperationType = EnumClass.EnOBCOperationType.Despatch Then
                dr("isdespatched") = EnumClass.EnIsDespatched.Yes
                dr("despatchdate") = despatchdate
                dr("despatchremark") = IIf(despatchremark = "", DBNull.Value, despatchremark)
                dr("despatchoperator") = IIf(despatchoperator = 0, DBNull.Value, despatchoperator)
                dr("despatchsupervisor") = IIf(despatchsupervisor = 0, DBNull.Value, despatchsupervisor)
                dr("despatchnode") = IIf(despatchnode = 0, DBNull.Value, despatchnode)
            End If

            ' Receipt records payment details and, in the same step, any return details
            ' (isreturned, returnreason, returndate). All of these follow the
            ' zero-or-empty-to-DBNull rule.
            If OperationType = EnumClass.EnOBCOperationType.Receipt Then
                dr("recbank") = IIf(recbank = 0, DBNull.Value, recbank)
                dr("recbranch") = IIf(recbranch = "", DBNull.Value, recbranch)
                dr("chqddindicator") = IIf(chqddindicator = 0, DBNull.Value, chqddindicator)
                dr("chqddno") = IIf(chqddno = "", DBNull.Value, chqddno)
                dr("chqdddate") = chqdddate
                dr("isreceived") = IIf(isreceived = 0, DBNull.Value, isreceived)
                dr("recamount") = IIf(recamount = 0, DBNull.Value, recamount)
                dr("reccommission") = IIf(reccommission = 0, DBNull.Value, reccommission)
                dr("recpostage") = IIf(recpostage = 0, DBNull.Value, recpostage)
                dr("rebateamount") = IIf(rebateamount = 0, DBNull.Value, rebateamount)
                dr("recadjustment") = IIf(recadjustment = 0, DBNull.Value, recadjustment)
                dr("recdate") = IIf(IsDateNull(RecDate), DBNull.Value, RecDate)
                dr("recremark") = IIf(recremark = "", DBNull.Value, recremark)
                dr("recoperator") = IIf(recoperator = 0, DBNull.Value, recoperator)
                dr("recsupervisor") = IIf(recsupervisor = 0, DBNull.Value, recsupervisor)
                dr("recnode") = IIf(recnode = 0, DBNull.Value, recnode)
                dr("isreturned") = IIf(isreturned = 0, DBNull.Value, isreturned)
                dr("returnreason") = IIf(ReturnReason = "", DBNull.Value, ReturnReason)
                dr("returndate") = IIf(IsDateNull(ReturnDate), DBNull.Value, ReturnDate)
            End If

            ' When isrealised is 1, receipt authorisation also completes realisation in one step,
            ' writing the realise columns and realiseauthorised = Yes. The Select Case then stores
            ' RealisedFully. When isrealised is anything else, only receiveauthorised changes and
            ' the status becomes ReceiptAuthorization.
            If OperationType = EnumClass.EnOBCOperationType.ReceiveAuth Then
                dr("receiveauthorised") = IIf(receiveauthorised = 0, DBNull.Value, receiveauthorised)
                If isrealised = 1 Then
                    ' This line only runs inside isrealised = 1, so it always writes 1.
                    dr("isrealised") = IIf(isrealised = 0, DBNull.Value, isrealised)
                    dr("realiseamount") = IIf(realiseamount = 0, DBNull.Value, realiseamount)
                    dr("realisedate") = realisedate
                    dr("realiseoperator") = IIf(RealiseOperator = 0, DBNull.Value, RealiseOperator)
                    dr("realisenode") = IIf(RealiseNode = 0, DBNull.Value, RealiseNode)
                    dr("realisesupervisor") = IIf(realisesupervisor = 0, DBNull.Value, realisesupervisor)
                    dr("realiseauthorised") = EnumClass.EnIsRealiseAuthorised.Yes
                End If
            End If

            ' Realise records realisation but leaves it unauthorised: the status becomes
            ' RealiseAuthorization, and a later RealiseAuth sets realiseauthorised and
            ' RealisedFully.
            If OperationType = EnumClass.EnOBCOperationType.Realise Then
                dr("isrealised") = IIf(isrealised = 0, DBNull.Value, isrealised)
                dr("realiseamount") = IIf(realiseamount = 0, DBNull.Value, realiseamount)
                dr("realisedate") = IIf(IsDateNull(realisedate), DBNull.Value, realisedate)
                dr("realiseoperator") = IIf(RealiseOperator = 0, DBNull.Value, RealiseOperator)
                dr("realisenode") = IIf(RealiseNode = 0, DBNull.Value, RealiseNode)
            End If


            If OperationType = EnumClass.EnOBCOperationType.RealiseAuth Then
                dr("realisesupervisor") = IIf(realisesupervisor = 0, DBNull.Value, realisesupervisor)
                dr("realiseauthorised") = EnumClass.EnIsRealiseAuthorised.Yes
            End If

            If OperationType = EnumClass.EnOBCOperationType.Reminder Then
                dr("reminderdate") = IIf(IsDateNull(reminderdate), DBNull.Value, reminderdate)
                dr("reminderindicator") = IIf(reminderindicator = 0, DBNull.Value, reminderindicator)
                dr("remindercharges") = IIf(remindercharges = 0, DBNull.Value, remindercharges)
                dr("reminderoperator") = IIf(reminderoperator = 0, DBNull.Value, reminderoperator)
                dr("remindersupervisor") = IIf(remindersupervisor = 0, DBNull.Value, remindersupervisor)
                dr("remindernode") = IIf(remindernode = 0, DBNull.Value, remindernode)
            End If

            ' canceldate is not taken from a property. It is always the branch's current working
            ' date from FetchWorkingDate(BranchCode).
            If OperationType = EnumClass.EnOBCOperationType.Cancellation Then
                dr("cancelsupervisor") = IIf(CancelSupervisor = 0, DBNull.Value, CancelSupervisor)
                dr("canceloperator") = IIf(CancelOperator = 0, DBNull.Value, CancelOperator)
                dr("cancelnode") = IIf(cancelnode = 0, DBNull.Value, cancelnode)
                dr("canceldate") = FetchWorkingDate(BranchCode)
            End If

            ' cancelauthorised is set from the EnPurchaseAuthorised.Yes member, and the Select
            ' Case leaves status unchanged for CancelAuth.
            If OperationType = EnumClass.EnOBCOperationType.CancelAuth Then
                dr("cancelsupervisor") = IIf(CancelSupervisor = 0, DBNull.Value, CancelSupervisor)
                dr("cancelauthorised") = EnumClass.EnPurchaseAuthorised.Yes
            End If

            ' A due-date change, or a discount authorisation, records the new due-date details and
            ' resets all three due-date authorisation columns to 0. A later CancelAuth writes the
            ' authorisation values in the ElseIf branch.
            If OperationType = EnumClass.EnOBCOperationType.DiscountAuth Or OperationType = EnumClass.EnOBCOperationType.DueDateChange Then
                dr("OrgDueDate") = IIf(IsDateNull(OrgDueDate), DBNull.Value, OrgDueDate)
                dr("ExtendedDays") = IIf(ExtendedDays = 0, DBNull.Value, ExtendedDays)
                dr("DueDtOperator") = IIf(DueDtOperator = 0, DBNull.Value, DueDtOperator)
                dr("DueDtChangeDt") = IIf(IsDateNull(DueDtChangeDt), DBNull.Value, DueDtChangeDt)
                dr("DueDtChangeNode") = IIf(DueDtChangeNode = 0, DBNull.Value, DueDtChangeNode)
                dr("IsDueDtAuthorised") = 0
                dr("DueDtSupervisor") = 0
                dr("DueDtAuthoNode") = 0
            ElseIf OperationType = EnumClass.EnOBCOperationType.CancelAuth Then
                dr("IsDueDtAuthorised") = IIf(IsDueDtAuthorised = 0, DBNull.Value, IsDueDtAuthorised)
                dr("DueDtSupervisor") = IIf(DueDtSupervisor = 0, DBNull.Value, DueDtSupervisor)
                dr("DueDtAuthoNode") = IIf(DueDtAuthoNode = 0, DBNull.Value, DueDtAuthoNode)
            End If

            ' Runs for every operation: any flag column still DBNull becomes 0, so these flags are
            ' stored as 0 or a value, never null. An operation that set a flag above keeps its
            ' value. Because IIf evaluates both arguments, dr("...") is read even when it is
            ' DBNull, which only yields the object that the condition then discards.
            dr("entryauthorised") = IIf(IsDBNull(dr("entryauthorised")) = True, 0, dr("entryauthorised"))
            dr("ispurchased") = IIf(IsDBNull(dr("ispurchased")) = True, 0, dr("ispurchased"))
            dr("purchaseauthorised") = IIf(IsDBNull(dr("purchaseauthorised")) = True, 0, dr("purchaseauthorised"))
            dr("isdiscounted") = IIf(IsDBNull(dr("isdiscounted")) = True, 0, dr("isdiscounted"))
            dr("discountauthorised") = IIf(IsDBNull(dr("discountauthorised")) = True, 0, dr("discountauthorised"))
            dr("isdespatched") = IIf(IsDBNull(dr("isdespatched")) = True, 0, dr("isdespatched"))
            dr("isreceived") = IIf(IsDBNull(dr("isreceived")) = True, 0, dr("isreceived"))
            dr("receiveauthorised") = IIf(IsDBNull(dr("receiveauthorised")) = True, 0, dr("receiveauthorised"))
            dr("isrealised") = IIf(IsDBNull(dr("isrealised")) = True, 0, dr("isrealised"))
            dr("realiseauthorised") = IIf(IsDBNull(dr("realiseauthorised")) = True, 0, dr("realiseauthorised"))
            dr("isreturned") = IIf(IsDBNull(dr("isreturned")) = True, 0, dr("isreturned"))
            dr("cancelauthorised") = IIf(IsDBNull(dr("cancelauthorised")) = True, 0, dr("cancelauthorised"))
            ' BuyerLimitno is written on every operation, not just Insert, so calling FillRs with
            ' BuyerLimitno = 0 clears the stored value to DBNull.
            dr("BuyerLimitno") = IIf(BuyerLimitno = 0, DBNull.Value, BuyerLimitno)

            Select Case OperationType
                Case EnumClass.EnOBCOperationType.Insert
                    dr("status") = EnumClass.EnBillCollectionStatus.Initial
                Case EnumClass.EnOBCOperationType.Verfication
                    dr("status") = EnumClass.EnBillCollectionStatus.Verified
                Case EnumClass.EnOBCOperationType.Purchase
                    dr("status") = EnumClass.EnBillCollectionStatus.PurchaseEntry
                Case EnumClass.EnOBCOperationType.PurchaseAuth
                    dr("status") = EnumClass.EnBillCollectionStatus.Purchase
                Case EnumClass.EnOBCOperationType.DiscountAuth
                    dr("status") = EnumClass.EnBillCollectionStatus.Discount
                Case EnumClass.EnOBCOperationType.Despatch
                    dr("status") = EnumClass.EnBillCollectionStatus.Despatch
                Case EnumClass.EnOBCOperationType.Receipt
                    dr("status") = EnumClass.EnBillCollectionStatus.Receipt
                Case EnumClass.EnOBCOperationType.ReceiveAuth
                    dr("status") = EnumClass.EnBillCollectionStatus.ReceiptAuthorization
                    If isrealised = 1 Then
                        dr("status") = EnumClass.EnBillCollectionStatus.RealisedFully
                    End If
                Case EnumClass.EnOBCOperationType.Realise
                    dr("status") = EnumClass.EnBillCollectionStatus.RealiseAuthorization
                Case EnumClass.EnOBCOperationType.RealiseAuth
                    dr("status") = EnumClass.EnBillCollectionStatus.RealisedFully
                Case EnumClass.EnOBCOperationType.Reset
                    dr("status") = EnumClass.EnBillCollectionStatus.ReSet
                Case EnumClass.EnOBCOperationType.Cancellation
                    dr("status") = EnumClass.EnBillCollectionStatus.Cancellation
                Case EnumClass.EnOBCOperationType.ModifyBill
                    dr("status") = EnumClass.EnBillCollectionStatus.Modified
                ' These operations have no body, so status keeps whatever it already holds. For
                ' Recovery that is Initial from the header block. For the others it is the row's
                ' existing status, or the value their own block set, such as Purchase for
                ' PurchaseAuth.
                Case EnumClass.EnOBCOperationType.Reminder, EnumClass.EnOBCOperationType.DueDateChange,
                    EnumClass.EnOBCOperationType.PurchaseRest,
                    EnumClass.EnOBCOperationType.CancelAuth, EnumClass.EnOBCOperationType.PurchaseRes, EnumClass.EnOBCOperationType.ReSetAuth,
                    EnumClass.EnOBCOperationType.Recovery
            End Select
        Catch ex As Exception
            ' Every exception above, including a missing row or a failed GetRecord or
            ' FetchWorkingDate, is passed to LANVOVEXError with the name "FillRs" and g_modName,
            ' and the result is thrown. The row may then be partly filled.
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub
#End Region

End Class
