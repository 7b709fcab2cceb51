' Copies one database row held in rsMain into the many properties of bocc so the rest of the class
' can work with typed values. Every column goes through the same null check, so a NULL in the
' database becomes a fixed default on the object. The defaults are 0 for numeric and flag columns,
' "" for text, and DBNull.Value for most date columns. Only row 0 is read, so rsMain must already
' hold at least one row, with every named column present, before FillProperties is called. Any
' failure is passed to LANVOVEXError, and what that returns is thrown to the caller.
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bocc
    Inherits BusinessCommon

    ''' <summary>
    ''' Reads rsMain.Rows(0) once per column with the pattern IIf(IsDBNull(x), default, x). IIf
    ''' returns Object, so each value is converted to the target property's type on assignment, and
    ''' a value that cannot convert throws. The assignments run in order and are not rolled back. If
    ''' column 50 fails, the properties before it already hold the new row's values and the later
    ''' ones keep whatever they had before the call.
    ''' </summary>
    Private Sub FillProperties()
        ' One handler covers every assignment below. A missing row (an empty rsMain makes Rows(0)
        ' throw) and a column name absent from the table (the DataRow indexer throws) both end up
        ' in the same Catch.
        Try


            ' A NULL branchcode gives BranchCode = 0 and a stored 12 gives 12. Afterwards a NULL
            ' column and a stored zero cannot be told apart, which holds for every numeric default
            ' in this method.
            BranchCode = IIf(IsDBNull(rsMain.Rows(0)("branchcode")), 0, rsMain.Rows(0)("branchcode"))
            BillCtrlType = IIf(IsDBNull(rsMain.Rows(0)("type")), 0, rsMain.Rows(0)("type"))
            OCCYear = IIf(IsDBNull(rsMain.Rows(0)("year")), 0, rsMain.Rows(0)("year"))
            Number = IIf(IsDBNull(rsMain.Rows(0)("OccNo")), 0, rsMain.Rows(0)("OccNo"))
            ' A NULL date keeps DBNull.Value itself rather than a placeholder date, so code using
            ' occdate must test for DBNull before treating it as a date.
            occdate = IIf(IsDBNull(rsMain.Rows(0)("occdate")), System.DBNull.Value, rsMain.Rows(0)("occdate"))
            Indicator = IIf(IsDBNull(rsMain.Rows(0)("indicator")), 0, rsMain.Rows(0)("indicator"))
            Status = IIf(IsDBNull(rsMain.Rows(0)("status")), 0, rsMain.Rows(0)("status"))
            Acno = IIf(IsDBNull(rsMain.Rows(0)("acno")), 0, rsMain.Rows(0)("acno"))
            ' Text columns such as draweebank fall back to "", so an empty string here may mean
            ' either NULL or a stored empty value.
            draweebank = IIf(IsDBNull(rsMain.Rows(0)("draweebank")), "", rsMain.Rows(0)("draweebank"))
            draweebankcode = IIf(IsDBNull(rsMain.Rows(0)("draweebankcode")), 0, rsMain.Rows(0)("draweebankcode"))
            draweebranch = IIf(IsDBNull(rsMain.Rows(0)("draweebranch")), "", rsMain.Rows(0)("draweebranch"))
            draweebranchcode = IIf(IsDBNull(rsMain.Rows(0)("draweebranchcode")), 0, rsMain.Rows(0)("draweebranchcode"))
            bywhom = IIf(IsDBNull(rsMain.Rows(0)("bywhom")), "", rsMain.Rows(0)("bywhom"))
            ' Flag-like columns such as sendtoselfbranch read as 0 when NULL, the same as an
            ' explicit 0 in the table.
            sendtoselfbranch = IIf(IsDBNull(rsMain.Rows(0)("sendtoselfbranch")), 0, rsMain.Rows(0)("sendtoselfbranch"))
            sendbankcode = IIf(IsDBNull(rsMain.Rows(0)("sendbankcode")), 0, rsMain.Rows(0)("sendbankcode"))
            sendbranchcode = IIf(IsDBNull(rsMain.Rows(0)("sendbranchcode")), 0, rsMain.Rows(0)("sendbranchcode"))
            abankcode = IIf(IsDBNull(rsMain.Rows(0)("abankcode")), 0, rsMain.Rows(0)("abankcode"))
            sendbankname = IIf(IsDBNull(rsMain.Rows(0)("sendbankname")), "", rsMain.Rows(0)("sendbankname"))
            sendbranchname = IIf(IsDBNull(rsMain.Rows(0)("sendbranchname")), "", rsMain.Rows(0)("sendbranchname"))
            sendaddress1 = IIf(IsDBNull(rsMain.Rows(0)("sendaddress1")), "", rsMain.Rows(0)("sendaddress1"))
            sendaddress2 = IIf(IsDBNull(rsMain.Rows(0)("sendaddress2")), "", rsMain.Rows(0)("sendaddress2"))
            sendaddress3 = IIf(IsDBNull(rsMain.Rows(0)("sendaddress3")), "", rsMain.Rows(0)("sendaddress3"))
            sendcity = IIf(IsDBNull(rsMain.Rows(0)("sendcity")), "", rsMain.Rows(0)("sendcity"))
            ' sendpin falls back to 0, not "", even though the surrounding send address parts
            ' default to empty strings.
            sendpin = IIf(IsDBNull(rsMain.Rows(0)("sendpin")), 0, rsMain.Rows(0)("sendpin"))
            chqddind = IIf(IsDBNull(rsMain.Rows(0)("chqddind")), 0, rsMain.Rows(0)("chqddind"))
            chqddno = IIf(IsDBNull(rsMain.Rows(0)("chqddno")), "", rsMain.Rows(0)("chqddno"))
            ' chqdddate follows the same DBNull.Value rule as occdate, so a NULL cheque date is
            ' never turned into a real date value.
            chqdddate = IIf(IsDBNull(rsMain.Rows(0)("chqdddate")), System.DBNull.Value, rsMain.Rows(0)("chqdddate"))
            ' The money amounts Commission, Postage, adjustmentamt and occamount load as 0 when
            ' NULL. A sum of them over a half-filled row still works numerically, but it cannot
            ' show that a value was missing.
            Commission = IIf(IsDBNull(rsMain.Rows(0)("commission")), 0, rsMain.Rows(0)("commission"))
            Postage = IIf(IsDBNull(rsMain.Rows(0)("postage")), 0, rsMain.Rows(0)("postage"))
            CommissionPattern = IIf(IsDBNull(rsMain.Rows(0)("commissionpattern")), 0, rsMain.Rows(0)("commissionpattern"))
            PostagePattern = IIf(IsDBNull(rsMain.Rows(0)("postagepattern")), 0, rsMain.Rows(0)("postagepattern"))
            adjustmentamt = IIf(IsDBNull(rsMain.Rows(0)("adjustmentamt")), 0, rsMain.Rows(0)("adjustmentamt"))
            occamount = IIf(IsDBNull(rsMain.Rows(0)("occamount")), 0, rsMain.Rows(0)("occamount"))
            drawername = IIf(IsDBNull(rsMain.Rows(0)("drawername")), "", rsMain.Rows(0)("drawername"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0)("supervisor")), 0, rsMain.Rows(0)("supervisor"))
            ' The property Operator_Renamed is loaded from the column "operator". The property
            ' name and the column string differ, so a rename on either side must be matched by
            ' hand here.
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0)("operator")), 0, rsMain.Rows(0)("operator"))
            Remark = IIf(IsDBNull(rsMain.Rows(0)("remark")), "", rsMain.Rows(0)("remark"))
            partyremark = IIf(IsDBNull(rsMain.Rows(0)("partyremark")), "", rsMain.Rows(0)("partyremark"))
            yourref = IIf(IsDBNull(rsMain.Rows(0)("yourref")), "", rsMain.Rows(0)("yourref"))
            nodenumber = IIf(IsDBNull(rsMain.Rows(0)("nodenumber")), 0, rsMain.Rows(0)("nodenumber"))
            despatched = IIf(IsDBNull(rsMain.Rows(0)("despatched")), 0, rsMain.Rows(0)("despatched"))
            despatchdate = IIf(IsDBNull(rsMain.Rows(0)("despatchdate")), System.DBNull.Value, rsMain.Rows(0)("despatchdate"))
            despatchoperator = IIf(IsDBNull(rsMain.Rows(0)("despatchoperator")), 0, rsMain.Rows(0)("despatchoperator"))
            despatchsupervisor = IIf(IsDBNull(rsMain.Rows(0)("despatchsupervisor")), 0, rsMain.Rows(0)("despatchsupervisor"))
            despatchnode = IIf(IsDBNull(rsMain.Rows(0)("despatchnode")), 0, rsMain.Rows(0)("despatchnode"))
            recfrombank = IIf(IsDBNull(rsMain.Rows(0)("recfrombank")), 0, rsMain.Rows(0)("recfrombank"))
            recfrombranch = IIf(IsDBNull(rsMain.Rows(0)("recfrombranch")), "", rsMain.Rows(0)("recfrombranch"))
            recchqddind = IIf(IsDBNull(rsMain.Rows(0)("recchqddind")), 0, rsMain.Rows(0)("recchqddind"))
            recchqddno = IIf(IsDBNull(rsMain.Rows(0)("recchqddno")), "", rsMain.Rows(0)("recchqddno"))
            ' recchqdddate and the other receive-side dates use DBNull.Value without the System
            ' prefix. Both forms refer to the same value.
            recchqdddate = IIf(IsDBNull(rsMain.Rows(0)("recchqdddate")), DBNull.Value, rsMain.Rows(0)("recchqdddate"))
            sendcommission = IIf(IsDBNull(rsMain.Rows(0)("sendcommission")), 0, rsMain.Rows(0)("sendcommission"))
            sendpostage = IIf(IsDBNull(rsMain.Rows(0)("sendpostage")), 0, rsMain.Rows(0)("sendpostage"))
            sendadjustment = IIf(IsDBNull(rsMain.Rows(0)("sendadjustment")), 0, rsMain.Rows(0)("sendadjustment"))
            sendamount = IIf(IsDBNull(rsMain.Rows(0)("sendamount")), 0, rsMain.Rows(0)("sendamount"))
            ' The receive block (Received, RecDate, recsupervisor, recoperator, recremark,
            ' recnode) defaults numbers to 0, RecDate to DBNull.Value and the remark to "".
            Received = IIf(IsDBNull(rsMain.Rows(0)("received")), 0, rsMain.Rows(0)("received"))
            RecDate = IIf(IsDBNull(rsMain.Rows(0)("recdate")), DBNull.Value, rsMain.Rows(0)("recdate"))
            recsupervisor = IIf(IsDBNull(rsMain.Rows(0)("recsupervisor")), 0, rsMain.Rows(0)("recsupervisor"))
            recoperator = IIf(IsDBNull(rsMain.Rows(0)("recoperator")), 0, rsMain.Rows(0)("recoperator"))
            recremark = IIf(IsDBNull(rsMain.Rows(0)("recremark")), "", rsMain.Rows(0)("recremark"))
            recnode = IIf(IsDBNull(rsMain.Rows(0)("recnode")), 0, rsMain.Rows(0)("recnode"))
            realised = IIf(IsDBNull(rsMain.Rows(0)("realised")), 0, rsMain.Rows(0)("realised"))
            realiseamount = IIf(IsDBNull(rsMain.Rows(0)("realiseamount")), 0, rsMain.Rows(0)("realiseamount"))
            realisedate = IIf(IsDBNull(rsMain.Rows(0)("realisedate")), DBNull.Value, rsMain.Rows(0)("realisedate"))
            RealiseOperator = IIf(IsDBNull(rsMain.Rows(0)("realiseoperator")), 0, rsMain.Rows(0)("realiseoperator"))
            realisesupervisor = IIf(IsDBNull(rsMain.Rows(0)("realisesupervisor")), 0, rsMain.Rows(0)("realisesupervisor"))
            RealiseNode = IIf(IsDBNull(rsMain.Rows(0)("realisenode")), 0, rsMain.Rows(0)("realisenode"))
            CancelSupervisor = IIf(IsDBNull(rsMain.Rows(0)("cancelsupervisor")), 0, rsMain.Rows(0)("cancelsupervisor"))
            CancelOperator = IIf(IsDBNull(rsMain.Rows(0)("canceloperator")), 0, rsMain.Rows(0)("canceloperator"))
            cancelnode = IIf(IsDBNull(rsMain.Rows(0)("cancelnode")), 0, rsMain.Rows(0)("cancelnode"))
            ' Like the other dates here, a NULL CancelDate stays DBNull.Value.
            CancelDate = IIf(IsDBNull(rsMain.Rows(0)("CancelDate")), DBNull.Value, rsMain.Rows(0)("CancelDate"))
            returned = IIf(IsDBNull(rsMain.Rows(0)("returned")), 0, rsMain.Rows(0)("returned"))
            ReturnReason = IIf(IsDBNull(rsMain.Rows(0)("returnreason")), "", rsMain.Rows(0)("returnreason"))
            VoucherNo = IIf(IsDBNull(rsMain.Rows(0)("voucherno")), 0, rsMain.Rows(0)("voucherno"))
            ' ispurchased and the purchase operator, supervisor and node load as 0 on NULL, while
            ' purchasedate stays DBNull.Value.
            ispurchased = IIf(IsDBNull(rsMain.Rows(0)("ispurchased")), 0, rsMain.Rows(0)("ispurchased"))
            purchasedate = IIf(IsDBNull(rsMain.Rows(0)("purchasedate")), System.DBNull.Value, rsMain.Rows(0)("purchasedate"))
            purchaseamount = IIf(IsDBNull(rsMain.Rows(0)("purchaseamount")), 0, rsMain.Rows(0)("purchaseamount"))
            purchaseoperator = IIf(IsDBNull(rsMain.Rows(0)("purchaseoperator")), 0, rsMain.Rows(0)("purchaseoperator"))
            purchasesupervisor = IIf(IsDBNull(rsMain.Rows(0)("purchasesupervisor")), 0, rsMain.Rows(0)("purchasesupervisor"))
            purchasenode = IIf(IsDBNull(rsMain.Rows(0)("purchasenode")), 0, rsMain.Rows(0)("purchasenode"))
            Days = IIf(IsDBNull(rsMain.Rows(0)("days")), 0, rsMain.Rows(0)("days"))
            maxdays = IIf(IsDBNull(rsMain.Rows(0)("maxdays")), 0, rsMain.Rows(0)("maxdays"))
            ' Rate_Renamed reads the column "rate". Like Operator_Renamed, the column string must
            ' stay in step with the table independently of the property name.
            Rate_Renamed = IIf(IsDBNull(rsMain.Rows(0)("rate")), 0, rsMain.Rows(0)("rate"))
            overduerate = IIf(IsDBNull(rsMain.Rows(0)("overduerate")), 0, rsMain.Rows(0)("overduerate"))
            TokenNo = IIf(IsDBNull(rsMain.Rows(0)("tokenno")), "", rsMain.Rows(0)("tokenno"))
            interest = IIf(IsDBNull(rsMain.Rows(0)("interest")), 0, rsMain.Rows(0)("interest"))
            ' The column string "overedueinterest" must match the table's column name exactly as
            ' spelled, or the indexer throws and the whole load fails through the Catch.
            overedueinterest = IIf(IsDBNull(rsMain.Rows(0)("overedueinterest")), 0, rsMain.Rows(0)("overedueinterest"))
            schedulealpha = IIf(IsDBNull(rsMain.Rows(0)("schedulealpha")), "", rsMain.Rows(0)("schedulealpha"))
            schedulenumber = IIf(IsDBNull(rsMain.Rows(0)("schedulenumber")), "", rsMain.Rows(0)("schedulenumber"))
            reminderdate = IIf(IsDBNull(rsMain.Rows(0)("reminderdate")), System.DBNull.Value, rsMain.Rows(0)("reminderdate"))
            ' The reminder fields take the same defaults: reminderdate keeps DBNull.Value, and the
            ' indicator, charges, operator, supervisor and node become 0.
            reminderindicator = IIf(IsDBNull(rsMain.Rows(0)("reminderindicator")), 0, rsMain.Rows(0)("reminderindicator"))
            remindercharges = IIf(IsDBNull(rsMain.Rows(0)("remindercharges")), 0, rsMain.Rows(0)("remindercharges"))
            reminderoperator = IIf(IsDBNull(rsMain.Rows(0)("reminderoperator")), 0, rsMain.Rows(0)("reminderoperator"))
            remindersupervisor = IIf(IsDBNull(rsMain.Rows(0)("remindersupervisor")), 0, rsMain.Rows(0)("remindersupervisor"))
            remindernode = IIf(IsDBNull(rsMain.Rows(0)("remindernode")), 0, rsMain.Rows(0)("remindernode"))
            crintparty = IIf(IsDBNull(rsMain.Rows(0)("crintparty")), 0, rsMain.Rows(0)("crintparty"))
            ClearingType = IIf(IsDBNull(rsMain.Rows(0)("clearingtype")), 0, rsMain.Rows(0)("clearingtype"))
            ' The authorisation flags EntryAuthorised through cancelauthorise become 0 when NULL,
            ' so an unset flag is read exactly like a stored 0.
            EntryAuthorised = IIf(IsDBNull(rsMain.Rows(0)("entryauthorised")), 0, rsMain.Rows(0)("entryauthorised"))
            purchaseauthorised = IIf(IsDBNull(rsMain.Rows(0)("purchaseauthorised")), 0, rsMain.Rows(0)("purchaseauthorised"))
            receiveauthorised = IIf(IsDBNull(rsMain.Rows(0)("receiveauthorised")), 0, rsMain.Rows(0)("receiveauthorised"))
            realiseauthorise = IIf(IsDBNull(rsMain.Rows(0)("realiseauthorise")), 0, rsMain.Rows(0)("realiseauthorise"))
            cancelauthorise = IIf(IsDBNull(rsMain.Rows(0)("cancelauthorise")), 0, rsMain.Rows(0)("cancelauthorise"))
            BaseType = IIf(IsDBNull(rsMain.Rows(0)("basetype")), 0, rsMain.Rows(0)("basetype"))
            ReturnDate = IIf(IsDBNull(rsMain.Rows(0)("returndate")), System.DBNull.Value, rsMain.Rows(0)("returndate"))
            ' OrgDueDate falls back to "" rather than DBNull.Value. A caller checking it must test
            ' for an empty string, not DBNull, unlike occdate or ReturnDate.
            OrgDueDate = IIf(IsDBNull(rsMain.Rows(0)("orgduedate")), "", rsMain.Rows(0)("orgduedate"))
            ExtendedDays = IIf(IsDBNull(rsMain.Rows(0)("ExtendedDays")), 0, rsMain.Rows(0)("ExtendedDays"))
            DueDtOperator = IIf(IsDBNull(rsMain.Rows(0)("DueDtOperator")), 0, rsMain.Rows(0)("DueDtOperator"))
            IsDueDtAuthorised = IIf(IsDBNull(rsMain.Rows(0)("IsDueDtAuthorised")), 0, rsMain.Rows(0)("IsDueDtAuthorised"))
            DueDtSupervisor = IIf(IsDBNull(rsMain.Rows(0)("DueDtSupervisor")), 0, rsMain.Rows(0)("DueDtSupervisor"))
            ' DueDtChangeDt also defaults to "", matching OrgDueDate rather than the DBNull.Value
            ' used for the other dates.
            DueDtChangeDt = IIf(IsDBNull(rsMain.Rows(0)("DueDtChangeDt")), "", rsMain.Rows(0)("DueDtChangeDt"))
            DueDtAuthoNode = IIf(IsDBNull(rsMain.Rows(0)("DueDtAuthoNode")), 0, rsMain.Rows(0)("DueDtAuthoNode"))
            AppliedInterest = IIf(IsDBNull(rsMain.Rows(0)("AppliedInterest")), 0, rsMain.Rows(0)("AppliedInterest"))
            ' LastIntDate and NextIntDate come from the columns LastIntApplDate and
            ' NextIntApplDate and fall back to 0. That makes three different NULL markers for
            ' dates in this method: DBNull.Value, "" and 0.
            LastIntDate = IIf(IsDBNull(rsMain.Rows(0)("LastIntApplDate")), 0, rsMain.Rows(0)("LastIntApplDate"))
            NextIntDate = IIf(IsDBNull(rsMain.Rows(0)("NextIntApplDate")), 0, rsMain.Rows(0)("NextIntApplDate"))
            InterestPrd = IIf(IsDBNull(rsMain.Rows(0)("InterestPrd")), 0, rsMain.Rows(0)("InterestPrd"))
            ' IsReserveForNxtYear and IntReserveForNxtYear both read as 0 when NULL, so a missing
            ' reserve amount looks the same as a zero reserve.
            IsReserveForNxtYear = IIf(IsDBNull(rsMain.Rows(0)("IsReserveForNxtYear")), 0, rsMain.Rows(0)("IsReserveForNxtYear"))
            IntReserveForNxtYear = IIf(IsDBNull(rsMain.Rows(0)("IntReserveForNxtYear")), 0, rsMain.Rows(0)("IntReserveForNxtYear"))
            IccReceived = IIf(IsDBNull(rsMain.Rows(0)("IccReceived")), 0, rsMain.Rows(0)("IccReceived"))
            ' PostageSubPattern and CommSubPattern default to "", while PurchaseChargeSubPattern a
            ' few lines down defaults to 0. Each sub-pattern therefore needs its own empty check.
            PostageSubPattern = IIf(IsDBNull(rsMain.Rows(0)("PostageSubPattern")), "", rsMain.Rows(0)("PostageSubPattern"))
            CommSubPattern = IIf(IsDBNull(rsMain.Rows(0)("CommSubPattern")), "", rsMain.Rows(0)("CommSubPattern"))
            PurchaseCharge = IIf(IsDBNull(rsMain.Rows(0)("PurchaseCharge")), 0, rsMain.Rows(0)("PurchaseCharge"))
            PurchaseChargePattern = IIf(IsDBNull(rsMain.Rows(0)("PurchaseChargePattern")), 0, rsMain.Rows(0)("PurchaseChargePattern"))
            PurchaseChargeSubPattern = IIf(IsDBNull(rsMain.Rows(0)("PurchaseChargeSubPattern")), 0, rsMain.Rows(0)("PurchaseChargeSubPattern"))
            ' The three ST voucher info columns are text and load as "" when NULL.
            STCommissionVoucherInfo = IIf(IsDBNull(rsMain.Rows(0)("STCommissionVoucherInfo")), "", rsMain.Rows(0)("STCommissionVoucherInfo"))
            STPostageVoucherInfo = IIf(IsDBNull(rsMain.Rows(0)("STPostageVoucherInfo")), "", rsMain.Rows(0)("STPostageVoucherInfo"))
            STPurchaseVoucherInfo = IIf(IsDBNull(rsMain.Rows(0)("STPurchaseVoucherInfo")), "", rsMain.Rows(0)("STPurchaseVoucherInfo"))
            ' The SysCalc values sit beside the stored Commission, Postage and PurchaseCharge. All
            ' three load as 0 on NULL, so comparing a SysCalc value with its stored counterpart
            ' after a NULL load compares against 0.
            SysCalcCommission = IIf(IsDBNull(rsMain.Rows(0)("SysCalcCommission")), 0, rsMain.Rows(0)("SysCalcCommission"))
            SysCalcPostage = IIf(IsDBNull(rsMain.Rows(0)("SysCalcPostage")), 0, rsMain.Rows(0)("SysCalcPostage"))
            SysCalcPurchaseCharge = IIf(IsDBNull(rsMain.Rows(0)("SysCalcPurchaseCharge")), 0, rsMain.Rows(0)("SysCalcPurchaseCharge"))
            ' This is the last assignment. Once it completes, every property listed here reflects
            ' row 0 of rsMain.
            CancelReason = IIf(IsDBNull(rsMain.Rows(0)("CancelReason")), "", rsMain.Rows(0)("CancelReason"))

        Catch ex As Exception
            ' Passes the caught exception, the method name "FillProperties" and g_modName to
            ' LANVOVEXError and throws what it returns. Callers therefore see that object rather
            ' than the raw indexer or conversion exception.
            Throw LANVOVEXError(ex, "FillProperties", g_modName)

        End Try
    End Sub


End Class
