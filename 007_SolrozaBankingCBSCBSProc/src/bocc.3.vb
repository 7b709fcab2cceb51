' Copies the object's field values into the first row of rsMain, choosing which columns to write
' from OperationType. Zero numbers and empty strings are stored as DBNull, so unset fields become
' nulls rather than zeros. One call can pass through several OperationType blocks. For example,
' type 1 runs the entry, send-address, reminder-date and, when BaseType is not 1, purchase blocks.
' After the per-type blocks, flag columns still null are set to 0, and a closing Select Case
' writes the final status, overriding earlier status writes. The changes stay in the DataTable
' row; nothing here saves them.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.DBProcess.Common

Partial Public Class bocc
    Inherits BusinessCommon

#Region "Methods"

    ''' <summary>
    ''' Builds no new row; it edits rsMain.Rows(0) in place, so columns this call does not touch
    ''' keep whatever value the row already held.
    ''' </summary>
    Private Sub FillRs()
        Try

            ' Only the first row of rsMain is filled, so the table must hold at least one row. An
            ' empty table fails here and is rethrown through LANVOVEXError.
            dr = rsMain.Rows(0)

            ' Entry block for types 1, 15, 9, 16 and 14; type 14 gets these columns but not the
            ' send-address block below, which leaves it out.
            If OperationType = 1 Or OperationType = 15 Or OperationType = 9 Or OperationType = 16 Or OperationType = 14 Then

                ' Each IIf evaluates both of its branches before choosing, which is harmless here
                ' because every branch is a plain value.
                dr("branchcode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                dr("type") = IIf(BillCtrlType = 0, DBNull.Value, BillCtrlType)
                If OperationType = 1 Then
                    ' GetRecord has to run before YearEndDate is read. The year column is filled
                    ' only for type 1, so other types keep the year already in the row.
                    mBankParameters.GetRecord()
                    dr("year") = Year(mBankParameters.YearEndDate)

                End If
                dr("OccNo") = IIf(Number = 0, DBNull.Value, Number)
                ' occdate is written as is, with no DBNull conversion, so the caller must supply a
                ' value the column accepts.
                dr("occdate") = occdate
                ' Both branches give the same result, so status is stored as Status itself (0
                ' stays 0, not null). The Select Case at the end may still replace it.
                dr("status") = IIf(Status = 0, 0, Status)
                dr("acno") = IIf(Acno = 0, DBNull.Value, Acno)
                dr("draweebank") = IIf(draweebank = "", DBNull.Value, draweebank)
                dr("draweebankcode") = IIf(draweebankcode = 0, DBNull.Value, draweebankcode)
                ' The branch name is trimmed before the test, so a name made only of spaces is
                ' stored as null.
                dr("draweebranch") = IIf(Trim(draweebranch) = "", DBNull.Value, Trim(draweebranch))
                dr("draweebranchcode") = IIf(draweebranchcode = 0, DBNull.Value, draweebranchcode)
                dr("bywhom") = IIf(bywhom = "", DBNull.Value, bywhom)
                dr("chqddind") = IIf(chqddind = 0, DBNull.Value, chqddind)
                dr("chqddno") = IIf(chqddno = "", DBNull.Value, chqddno)
                ' chqdddate is written as is, unlike the other dates in this block, which are
                ' checked with IsDate.
                dr("chqdddate") = chqdddate
                dr("commission") = IIf(Commission = 0, DBNull.Value, Commission)
                dr("SysCalcCommission") = IIf(SysCalcCommission = 0, DBNull.Value, SysCalcCommission)
                dr("postage") = IIf(Postage = 0, DBNull.Value, Postage)
                dr("SysCalcPostage") = IIf(SysCalcPostage = 0, DBNull.Value, SysCalcPostage)
                dr("commissionpattern") = IIf(CommissionPattern = 0, DBNull.Value, CommissionPattern)
                dr("postagepattern") = IIf(PostagePattern = 0, DBNull.Value, PostagePattern)
                dr("adjustmentamt") = IIf(adjustmentamt = 0, DBNull.Value, adjustmentamt)
                dr("occamount") = IIf(occamount = 0, DBNull.Value, occamount)
                dr("drawername") = IIf(drawername = "", DBNull.Value, drawername)
                dr("operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                dr("remark") = IIf(Remark = "", DBNull.Value, Remark)
                dr("partyremark") = IIf(partyremark = "", DBNull.Value, partyremark)
                dr("yourref") = IIf(yourref = "", DBNull.Value, yourref)
                dr("nodenumber") = IIf(nodenumber = 0, DBNull.Value, nodenumber)
                dr("days") = IIf(Days = 0, DBNull.Value, Days)
                dr("basetype") = IIf(BaseType = 0, DBNull.Value, BaseType)
                ' Any value IsDate rejects becomes null instead of raising a conversion error.
                dr("OrgDueDate") = IIf(IsDate(OrgDueDate) = False, DBNull.Value, OrgDueDate)
                ' Purchase sub-block: bills with BaseType 2 or 3, and purchase operations 9 and
                ' 16. Type 14 reaches it only through BaseType.
                If BaseType = 2 Or BaseType = 3 Or OperationType = 9 Or OperationType = 16 Then

                    dr("ispurchased") = 1
                    dr("purchaseoperator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                    ' Repeats the operator write above with the same value. The purchase block
                    ' further down can overwrite purchaseoperator with the separate
                    ' purchaseoperator field.
                    dr("operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                    dr("InterestPrd") = IIf(InterestPrd = 0, DBNull.Value, InterestPrd)
                    If BaseType = 3 Then
                        ' clearingtype is written here only when BaseType is 3. Type 7 writes it
                        ' independently below.
                        dr("clearingtype") = IIf(ClearingType = 0, DBNull.Value, ClearingType)
                    End If
                    dr("PurchaseCharge") = IIf(PurchaseCharge = 0, DBNull.Value, PurchaseCharge)
                    dr("SysCalcPurchaseCharge") = IIf(SysCalcPurchaseCharge = 0, DBNull.Value, SysCalcPurchaseCharge)
                    dr("PurchaseChargePattern") = IIf(PurchaseChargePattern = 0, DBNull.Value, PurchaseChargePattern)
                    dr("PurchaseChargeSubPattern") = IIf(PurchaseChargeSubPattern = 0, DBNull.Value, PurchaseChargeSubPattern)  '' 20080914
                    ' String.IsNullOrEmpty treats Nothing and "" alike. The sub-pattern tests
                    ' below rely on VB's = operator, which also treats Nothing as equal to "".
                    dr("STPurchaseVoucherInfo") = IIf(String.IsNullOrEmpty(STPurchaseVoucherInfo), DBNull.Value, STPurchaseVoucherInfo)
                End If
                dr("PostageSubPattern") = IIf(PostageSubPattern = "", DBNull.Value, PostageSubPattern) '' 20080914
                dr("CommSubPattern") = IIf(CommSubPattern = "", DBNull.Value, CommSubPattern) '' 20080914
                dr("STCommissionVoucherInfo") = IIf(String.IsNullOrEmpty(STCommissionVoucherInfo), DBNull.Value, STCommissionVoucherInfo)
                dr("STPostageVoucherInfo") = IIf(String.IsNullOrEmpty(STPostageVoucherInfo), DBNull.Value, STPostageVoucherInfo)


            End If

            ' Send-address block for types 1, 15, 9 and 16.
            If OperationType = 1 Or OperationType = 15 Or OperationType = 9 Or OperationType = 16 Then
                dr("sendtoselfbranch") = IIf(sendtoselfbranch = 0, DBNull.Value, sendtoselfbranch)
                dr("sendbankcode") = IIf(sendbankcode = 0, DBNull.Value, sendbankcode)
                dr("sendbranchcode") = IIf(sendbranchcode = 0, DBNull.Value, sendbranchcode)
                dr("abankcode") = IIf(abankcode = 0, DBNull.Value, abankcode)
                dr("sendbankname") = IIf(sendbankname = "", DBNull.Value, sendbankname)
                dr("sendbranchname") = IIf(sendbranchname = "", DBNull.Value, sendbranchname)
                dr("sendaddress1") = IIf(sendaddress1 = "", DBNull.Value, sendaddress1)
                dr("sendaddress2") = IIf(sendaddress2 = "", DBNull.Value, sendaddress2)
                dr("sendaddress3") = IIf(sendaddress3 = "", DBNull.Value, sendaddress3)
                dr("sendcity") = IIf(sendcity = "", DBNull.Value, sendcity)
                dr("sendpin") = IIf(sendpin = 0, DBNull.Value, sendpin)

                ' InterestPrd is written here for all four types, including BaseType 1 entries
                ' that skipped the purchase sub-block.
                dr("InterestPrd") = IIf(InterestPrd = 0, DBNull.Value, InterestPrd)
            End If

            If OperationType = 1 Or OperationType = 15 Then
                ' For types 1 and 15 the reminder date goes through GetDateForDB. Type 4 below
                ' assigns reminderdate directly.
                dr("reminderdate") = GetDateForDB(reminderdate)
            End If

            ' Entry authorisation. Traced for type 2 with BaseType 2: this block sets status 1,
            ' the purchase-authorise block sets status 3 and purchaseauthorised 1, then the
            ' closing Select sets status back to 1.
            If OperationType = 2 Then
                dr("supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                dr("status") = 1
                dr("entryauthorised") = 1
            End If
            ' Type 23 has no case in the closing Select, so status 9 is the value left in the row.
            If OperationType = 23 Then '' UnAuthorise case update supervisor and status
                dr("supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                dr("status") = 9

                dr("entryauthorised") = 1
            End If
            ' Despatch marks the bill sent. The closing Select then sets status 11.
            If OperationType = 3 Then
                dr("despatched") = 1
                dr("despatchdate") = IIf(IsDate(despatchdate) = False, DBNull.Value, despatchdate)
                dr("despatchoperator") = IIf(despatchoperator = 0, DBNull.Value, despatchoperator)
                dr("despatchsupervisor") = IIf(despatchsupervisor = 0, DBNull.Value, despatchsupervisor)
                dr("despatchnode") = IIf(despatchnode = 0, DBNull.Value, despatchnode)
            End If

            ' The cancel date is the branch's working date from FetchWorkingDate, not a field of
            ' this object. cancelauthorise is cleared so that type 25 can set it later. The
            ' closing Select sets status 8.
            If OperationType = 13 Then
                dr("canceloperator") = IIf(CancelOperator = 0, DBNull.Value, CancelOperator)
                dr("cancelnode") = IIf(cancelnode = 0, DBNull.Value, cancelnode)
                dr("CancelDate") = FetchWorkingDate(BranchCode)
                dr("cancelauthorise") = DBNull.Value
                dr("CancelReason") = IIf(CancelReason = "", DBNull.Value, CancelReason)
            End If

            ' Type 24 nulls every cancellation column, and the closing Select returns status to 1.
            If OperationType = 24 Then
                dr("cancelsupervisor") = DBNull.Value
                dr("canceloperator") = DBNull.Value
                dr("cancelnode") = DBNull.Value
                dr("CancelDate") = DBNull.Value
                dr("cancelauthorise") = DBNull.Value
                dr("CancelReason") = DBNull.Value
            End If

            ' Cancel authorisation has no case in the closing Select, so the status column keeps
            ' the value already in the row.
            If OperationType = 25 Then
                dr("cancelsupervisor") = IIf(CancelSupervisor = 0, DBNull.Value, CancelSupervisor)
                dr("cancelauthorise") = 1
            End If


            ' Marks the bill returned. realisedate comes from the branch working date and
            ' returndate from FormatDateForDB(ReturnDate). The closing Select sets status 10.
            If OperationType = 11 Then
                dr("returned") = 1

                dr("returnreason") = IIf(ReturnReason = "", DBNull.Value, ReturnReason)
                dr("voucherno") = IIf(VoucherNo = 0, DBNull.Value, VoucherNo)

                dr("realisedate") = FetchWorkingDate(BranchCode)
                dr("returndate") = FormatDateForDB(ReturnDate)
            End If


            ' And binds only inside the parentheses. A type 1 entry is therefore marked purchased
            ' for any BaseType other than 1, including 0, which the entry block stores as a null
            ' basetype.
            If OperationType = 9 Or OperationType = 14 Or OperationType = 16 Or (OperationType = 1 And BaseType <> 1) Then
                dr("ispurchased") = 1
                dr("purchasedate") = IIf(IsDate(purchasedate) = False, DBNull.Value, purchasedate)

                dr("purchaseamount") = IIf(purchaseamount = 0, DBNull.Value, purchaseamount)
                ' For types 9 and 16 this replaces the purchaseoperator written from
                ' Operator_Renamed in the entry block. The later value wins.
                dr("purchaseoperator") = IIf(purchaseoperator = 0, DBNull.Value, purchaseoperator)
                dr("purchasenode") = IIf(purchasenode = 0, DBNull.Value, purchasenode)
                ' Writes days again with the same value as the entry block, so types 9, 14 and 16
                ' get the same result.
                dr("days") = IIf(Days = 0, DBNull.Value, Days)
                dr("NoOfDays") = IIf(NoOfDays = 0, DBNull.Value, NoOfDays)
                dr("rate") = IIf(Rate_Renamed = 0, DBNull.Value, Rate_Renamed)
                dr("interest") = IIf(interest = 0, DBNull.Value, interest)
                ' purchasenode is written a second time with the same expression, so the earlier
                ' write decides nothing.
                dr("purchasenode") = IIf(purchasenode = 0, DBNull.Value, purchasenode)
            End If
            ' Purchase authorisation also runs for type 2 when BaseType is 2, so one entry
            ' authorisation can authorise the purchase as well.
            If OperationType = 10 Or (OperationType = 2 And BaseType = 2) Then

                dr("purchasesupervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                dr("status") = 3
                dr("purchaseauthorised") = 1
            End If
            ' Receipt flag only; the closing Select sets status 4.
            If OperationType = 5 Then
                dr("received") = 1
            End If

            ' Receipt with its details and authorisation. When realised is 1 the bill is realised
            ' in the same call, and the closing Select gives status 7 instead of 5.
            If OperationType = 6 Then
                dr("recfrombank") = IIf(recfrombank = 0, DBNull.Value, recfrombank)
                dr("recfrombranch") = IIf(recfrombranch = "", DBNull.Value, recfrombranch)
                dr("recchqddind") = IIf(recchqddind = 0, DBNull.Value, recchqddind)
                dr("recchqddno") = IIf(recchqddno = "", DBNull.Value, recchqddno)
                dr("recchqdddate") = recchqdddate
                dr("sendcommission") = IIf(sendcommission = 0, DBNull.Value, sendcommission)
                dr("sendpostage") = IIf(sendpostage = 0, DBNull.Value, sendpostage)
                dr("sendadjustment") = IIf(sendadjustment = 0, DBNull.Value, sendadjustment)
                dr("sendamount") = IIf(sendamount = 0, DBNull.Value, sendamount)

                dr("received") = 1
                dr("recdate") = IIf(IsDate(RecDate) = False, DBNull.Value, RecDate)
                dr("recsupervisor") = IIf(recsupervisor = 0, DBNull.Value, recsupervisor)
                dr("recoperator") = IIf(recoperator = 0, DBNull.Value, recoperator)
                dr("recremark") = IIf(recremark = "", DBNull.Value, recremark)
                dr("recnode") = IIf(recnode = 0, DBNull.Value, recnode)
                dr("receiveauthorised") = 1
                dr("schedulealpha") = IIf(schedulealpha = "", DBNull.Value, schedulealpha)
                dr("schedulenumber") = IIf(schedulenumber = "", DBNull.Value, schedulenumber)


                If realised = 1 Then
                    dr("realised") = 1
                    dr("realiseamount") = IIf(realiseamount = 0, DBNull.Value, realiseamount)
                    dr("realisedate") = IIf(IsDate(realisedate) = False, DBNull.Value, realisedate)
                    dr("realiseoperator") = IIf(RealiseOperator = 0, DBNull.Value, RealiseOperator)
                    dr("realisesupervisor") = IIf(realisesupervisor = 0, DBNull.Value, realisesupervisor)
                    dr("realisenode") = IIf(RealiseNode = 0, DBNull.Value, RealiseNode)
                    ' 01 is just the integer 1.
                    dr("realiseauthorise") = 01
                End If
            End If
            ' Reminder entry; reminderdate is assigned without GetDateForDB or an IsDate check.
            If OperationType = 4 Then
                dr("reminderdate") = (reminderdate)
                dr("reminderindicator") = IIf(reminderindicator = 0, DBNull.Value, reminderindicator)
                dr("remindercharges") = IIf(remindercharges = 0, DBNull.Value, remindercharges)
                dr("reminderoperator") = IIf(reminderoperator = 0, DBNull.Value, reminderoperator)
                dr("remindersupervisor") = IIf(remindersupervisor = 0, DBNull.Value, remindersupervisor)
                dr("remindernode") = IIf(remindernode = 0, DBNull.Value, remindernode)
            End If
            ' Realisation. Status 7 set here matches what the closing Select writes for type 7.
            If OperationType = 7 Then
                dr("status") = 7
                dr("maxdays") = IIf(maxdays = 0, DBNull.Value, maxdays)
                dr("overduerate") = IIf(overduerate = 0, DBNull.Value, overduerate)
                dr("tokenno") = IIf(TokenNo = "", DBNull.Value, TokenNo)
                dr("overedueinterest") = IIf(overedueinterest = 0, DBNull.Value, overedueinterest)
                dr("clearingtype") = IIf(ClearingType = 0, DBNull.Value, ClearingType)
                dr("realised") = 1
                dr("realiseamount") = IIf(realiseamount = 0, DBNull.Value, realiseamount)
                dr("realisedate") = IIf(IsDate(realisedate) = False, DBNull.Value, realisedate)
                dr("realiseoperator") = IIf(RealiseOperator = 0, DBNull.Value, RealiseOperator)
                dr("realisesupervisor") = IIf(realisesupervisor = 0, DBNull.Value, realisesupervisor)
                dr("realisenode") = IIf(RealiseNode = 0, DBNull.Value, RealiseNode)
                dr("realiseauthorise") = 01
            End If

            ' Undoing a purchase zeroes the amount, rate, interest, node and day columns instead
            ' of nulling them. purchasesupervisor is written without DBNull conversion. The
            ' object's own ispurchased and purchaseauthorised fields are also changed, so later
            ' use of this instance sees them. The closing Select sets status 1.
            If OperationType = 18 Then ' undo purchase operation

                dr("purchaseamount") = 0
                dr("PurchaseDate") = DBNull.Value
                dr("rate") = 0
                dr("interest") = 0
                dr("purchaseoperator") = DBNull.Value
                dr("purchasesupervisor") = purchasesupervisor
                '8/5/2009
                dr("ispurchased") = 0
                dr("purchasenode") = 0
                dr("NoOfDays") = 0

                ispurchased = 0
                purchaseauthorised = 1
            End If

            'case of modify due date
            If OperationType = 19 Or OperationType = 21 Then
                ' Types 19 and 21 store the new due date and reset the three authorisation columns
                ' to 0, so the change waits for a type 20 call to authorise it.
                dr("OrgDueDate") = IIf(IsDate(OrgDueDate) = False, DBNull.Value, OrgDueDate)
                '' 20080823
                dr("ExtendedDays") = IIf(ExtendedDays = 0, DBNull.Value, ExtendedDays)
                dr("DueDtOperator") = IIf(DueDtOperator = 0, DBNull.Value, DueDtOperator)
                dr("DueDtChangeDt") = IIf(IsDate(DueDtChangeDt) = False, DBNull.Value, DueDtChangeDt)
                dr("DueDtChangeNode") = IIf(DueDtChangeNode = 0, DBNull.Value, DueDtChangeNode)
                dr("IsDueDtAuthorised") = 0
                dr("DueDtSupervisor") = 0
                dr("DueDtAuthoNode") = 0
            ElseIf OperationType = 20 Then  '' due date authorize operation
                dr("IsDueDtAuthorised") = 1
                dr("DueDtSupervisor") = IIf(DueDtSupervisor = 0, DBNull.Value, DueDtSupervisor)
                dr("DueDtAuthoNode") = IIf(DueDtAuthoNode = 0, DBNull.Value, DueDtAuthoNode)
                dr("OrgDueDate") = IIf(IsDate(OrgDueDate) = False, DBNull.Value, OrgDueDate)
                dr("NextIntApplDate") = IIf(IsDate(NextIntDate) = False, DBNull.Value, NextIntDate)
            End If

            ' From here on, flag columns that are still null become 0 and existing values are
            ' kept. This runs after the per-type blocks, so values they set, such as the 0 written
            ' by type 18, survive.
            dr("IccReceived") = IIf(IsDBNull(dr("IccReceived")), 0, dr("IccReceived"))
            dr("IccReceiveDate") = dr("IccReceiveDate")

            ' ''26/5/2008
            dr("entryauthorised") = IIf(IsDBNull(dr("entryauthorised")), 0, dr("entryauthorised"))
            dr("ispurchased") = IIf(IsDBNull(dr("ispurchased")), 0, dr("ispurchased"))
            dr("purchaseauthorised") = IIf(IsDBNull(dr("purchaseauthorised")), 0, dr("purchaseauthorised"))
            dr("despatched") = IIf(IsDBNull(dr("despatched")), 0, dr("despatched"))
            dr("received") = IIf(IsDBNull(dr("received")), 0, dr("received"))
            dr("receiveauthorised") = IIf(IsDBNull(dr("receiveauthorised")), 0, dr("receiveauthorised"))
            dr("realised") = IIf(IsDBNull(dr("realised")), 0, dr("realised"))
            dr("realiseauthorise") = IIf(IsDBNull(dr("realiseauthorise")), 0, dr("realiseauthorise"))
            dr("returned") = IIf(IsDBNull(dr("returned")), 0, dr("returned"))


            ' Year-end reserve columns get the same null-to-0 treatment, although no operation in
            ' this method sets them.
            dr("IsReserveForNxtYear") = IIf(IsDBNull(dr("IsReserveForNxtYear")), 0, dr("IsReserveForNxtYear"))
            dr("IntReserveForNxtYear") = IIf(IsDBNull(dr("IntReserveForNxtYear")), 0, dr("IntReserveForNxtYear"))

            ' Final status by operation. Types with no case here (for example 4, 14, 15, 16, 19,
            ' 20, 21, 23 and 25) keep the status written earlier in this method or already in the
            ' row. Type 15, for instance, ends with the object's Status value from the entry
            ' block.
            Select Case OperationType
                Case 1
                    dr("status") = 0
                Case 2
                    dr("status") = 1
                Case 9
                    dr("status") = 2
                Case 10
                    dr("status") = 3
                Case 3
                    dr("status") = 11
                Case 5
                    dr("status") = 4
                Case 6
                    dr("status") = 5
                    ' A receipt that also realised the bill moves straight to 7, the same status
                    ' types 7 and 8 produce.
                    If realised = 1 Then
                        dr("status") = 7
                    End If
                Case 7
                    dr("status") = 7
                Case 8
                    dr("status") = 7
                Case 13
                    dr("status") = 8
                Case 24
                    dr("status") = 1
                Case 11
                    dr("status") = 10
                ' Type 17 returns the bill to status 11, the value despatch gives, and clears both
                ' receipt flags, reversing what type 6 set.
                Case 17
                    dr("status") = 11
                    dr("received") = 0
                    dr("receiveauthorised") = 0
                ' After an undone purchase the status goes back to 1, the value entry
                ' authorisation gives.
                Case 18
                    dr("status") = 1
            End Select


        Catch exc As Exception
            ' Any failure is rethrown through LANVOVEXError, tagged with this method's name and
            ' g_modName.
            Throw LANVOVEXError(exc, "FillRs", g_modName)
        End Try
    End Sub

#End Region
End Class
