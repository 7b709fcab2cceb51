' Copies the first row of the shared rsMain table into the bobc object's properties, one column
' per property, so the rest of the class can work with typed values instead of raw DataRow items.
' FillProperties is private, so it can only be called from inside bobc, and it needs rsMain to
' already hold at least one row that carries every column named here. Each column is tested with
' IsDBNull, given a fallback, then converted with a Visual Basic conversion function. Nulls become
' 0, an empty string or DBNull.Value, depending on the line. Any failure is wrapped and rethrown
' through basGen.LANVOVEXError.
Imports System.Data.SqlClient
Imports Solroza.Banking.DataAccess.dbOps
Imports Solroza.Banking.CBS.Enums.CBSEnumerations
Imports Solroza.Banking.CBS.Common
Imports System.Transactions

Partial Public Class bobc
    Inherits BusinessCommon

    ''' <summary>
    ''' Reads only rsMain.Rows(0) and ignores any further rows, so whoever loads rsMain decides
    ''' which record this object describes. The method returns nothing and only sets properties, so
    ''' it must run after rsMain is filled and before any code reads those properties.
    ''' </summary>
    Private Sub FillProperties()
        ' The assignments run top to bottom. If one fails, the properties above it already hold
        ' this row's values and the ones below keep whatever they held before the call.
        Try
            ' Every line has the same shape: read a column of row 0, test it for DBNull,
            ' substitute a fallback, then convert. IIf is an ordinary function, so both the
            ' fallback and the column value are evaluated before the choice is made. That is
            ' harmless here because reading an Item has no side effects. IIf returns Object, which
            ' is why each result is wrapped in CInt, CStr, CDec and similar functions.
            Me.BranchCode = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("branchcode")), 0, rsMain.Rows(0).Item("branchcode")))
            ' A null type becomes 0. CInt also accepts a decimal or numeric-string column and
            ' rounds fractions to the nearest integer, with halves going to the even neighbour:
            ' 2.5 gives 2 and 3.5 gives 4.
            Me.BillCtrlType = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("type")), 0, rsMain.Rows(0).Item("type")))
            ' CShort holds -32768 to 32767. A value outside that range raises an
            ' OverflowException, which the Catch below wraps.
            Me.OBCYear = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("year")), 0, rsMain.Rows(0).Item("year")))
            ' The property and column names differ here (Number and ObcNo), so renaming either one
            ' means changing this string as well.
            Me.Number = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("ObcNo")), 0, rsMain.Rows(0).Item("ObcNo")))
            ' Date columns are passed through without any conversion. The property receives either
            ' the stored value or DBNull.Value itself, so code that reads OBCdate must test for
            ' DBNull before treating it as a date.
            Me.OBCdate = IIf(IsDBNull(rsMain.Rows(0).Item("ObcDate")), DBNull.Value, rsMain.Rows(0).Item("ObcDate"))
            Me.Status = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("status")), 0, rsMain.Rows(0).Item("status")))
            Me.Indicator = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("indicator")), 0, rsMain.Rows(0).Item("indicator")))
            ' Unlike the other text columns, the fallback here is the number 0. CStr turns that
            ' into the string "0", so a null bywhom reads as "0", not as an empty string.
            Me.bywhom = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("bywhom")), 0, rsMain.Rows(0).Item("bywhom")))
            ' Acno is converted with CDbl, so a null account number becomes 0.0.
            Me.Acno = CDbl(IIf(IsDBNull(rsMain.Rows(0).Item("acno")), 0, rsMain.Rows(0).Item("acno")))
            Me.billnumber = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("billnumber")), "", rsMain.Rows(0).Item("billnumber")))
            Me.BillDate = IIf(IsDBNull(rsMain.Rows(0).Item("billdate")), DBNull.Value, rsMain.Rows(0).Item("billdate"))
            Me.lrnumber = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("lrnumber")), "", rsMain.Rows(0).Item("lrnumber")))
            Me.lrdate = IIf(IsDBNull(rsMain.Rows(0).Item("lrdate")), DBNull.Value, rsMain.Rows(0).Item("lrdate"))
            Me.goodsdetail = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("goodsdetail")), "", rsMain.Rows(0).Item("goodsdetail")))
            ' Amounts go through CDec, which keeps their decimal digits exactly. Because a null
            ' becomes 0, code after this point cannot tell a missing amount from a real zero.
            Me.goodsvalue = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("goodsvalue")), 0, rsMain.Rows(0).Item("goodsvalue")))
            Me.hundi = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("hundi")), "", rsMain.Rows(0).Item("hundi")))
            Me.hundidate = IIf(IsDBNull(rsMain.Rows(0).Item("hundidate")), DBNull.Value, rsMain.Rows(0).Item("hundidate"))
            Me.actname = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("actname")), "", rsMain.Rows(0).Item("actname")))
            Me.actaddress1 = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("actaddress1")), "", rsMain.Rows(0).Item("actaddress1")))
            Me.actaddress2 = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("actaddress2")), "", rsMain.Rows(0).Item("actaddress2")))
            Me.actaddress3 = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("actaddress3")), "", rsMain.Rows(0).Item("actaddress3")))
            Me.actcity = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("actcity")), "", rsMain.Rows(0).Item("actcity")))
            ' Flag-style columns such as this one are stored as Short, and a null reads as 0, the
            ' same as an explicit 0.
            Me.sendtoselfbranch = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("sendtoselfbranch")), 0, rsMain.Rows(0).Item("sendtoselfbranch")))
            Me.sendbankcode = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("sendbankcode")), 0, rsMain.Rows(0).Item("sendbankcode")))
            Me.sendbranchcode = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("sendbranchcode")), 0, rsMain.Rows(0).Item("sendbranchcode")))
            ' The property sendbank is filled from the column sendbankname, and sendbranch from
            ' sendbranchname. The property names alone do not match the query's column names.
            Me.sendbank = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("sendbankname")), "", rsMain.Rows(0).Item("sendbankname")))
            Me.sendbranch = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("sendbranchname")), "", rsMain.Rows(0).Item("sendbranchname")))
            Me.sendname = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("sendname")), "", rsMain.Rows(0).Item("sendname")))
            Me.sendaddress1 = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("sendaddress1")), "", rsMain.Rows(0).Item("sendaddress1")))
            Me.sendaddress2 = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("sendaddress2")), "", rsMain.Rows(0).Item("sendaddress2")))
            Me.sendaddress3 = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("sendaddress3")), "", rsMain.Rows(0).Item("sendaddress3")))
            Me.sendcity = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("sendcity")), "", rsMain.Rows(0).Item("sendcity")))
            ' A null pincode becomes 0. A text column holding anything other than digits would
            ' make CInt throw an InvalidCastException.
            Me.sendpincode = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("sendpincode")), 0, rsMain.Rows(0).Item("sendpincode")))
            Me.sbassbank = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("sbassbank")), 0, rsMain.Rows(0).Item("sbassbank")))
            Me.whopay = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("whopay")), "", rsMain.Rows(0).Item("whopay")))
            Me.transportcode = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("transportcode")), 0, rsMain.Rows(0).Item("transportcode")))
            Me.transportname = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("transportname")), "", rsMain.Rows(0).Item("transportname")))
            Me.billremark = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("billremark")), "", rsMain.Rows(0).Item("billremark")))
            Me.duedays = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("duedays")), 0, rsMain.Rows(0).Item("duedays")))
            Me.duedaysfrom = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("duedaysfrom")), 0, rsMain.Rows(0).Item("duedaysfrom")))
            ' DueDate is passed through raw, as the other date columns are. OrgDueDate further
            ' down falls back to an empty string instead of DBNull.
            Me.DueDate = IIf(IsDBNull(rsMain.Rows(0).Item("duedate")), DBNull.Value, rsMain.Rows(0).Item("duedate"))
            ' The property Rate_Renamed is filled from the column rate, and Operator_Renamed from
            ' the column operator.
            Me.Rate_Renamed = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("rate")), 0, rsMain.Rows(0).Item("rate")))
            Me.penelrate = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("penelrate")), 0, rsMain.Rows(0).Item("penelrate")))
            Me.billamount = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("billamount")), 0, rsMain.Rows(0).Item("billamount")))
            Me.negotiablecharges = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("negotiablecharges")), 0, rsMain.Rows(0).Item("negotiablecharges")))
            Me.Commission = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("commission")), 0, rsMain.Rows(0).Item("commission")))
            Me.Postage = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("postage")), 0, rsMain.Rows(0).Item("postage")))
            ' The two pattern columns are read as Integer. Their sub-pattern columns are read
            ' later, partly as strings and partly as integers.
            Me.CommissionPattern = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("commissionpattern")), 0, rsMain.Rows(0).Item("commissionpattern")))
            Me.PostagePattern = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("postagepattern")), 0, rsMain.Rows(0).Item("postagepattern")))
            Me.interestdue = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("interestdue")), 0, rsMain.Rows(0).Item("interestdue")))
            Me.overdueintrate = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("overdueintrate")), 0, rsMain.Rows(0).Item("overdueintrate")))
            Me.overdueinterest = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("overdueinterest")), 0, rsMain.Rows(0).Item("overdueinterest")))
            Me.adjustment = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("adjustment")), 0, rsMain.Rows(0).Item("adjustment")))
            ' From here on, each stage (discount, despatch, receive, realise, purchase, cancel,
            ' reminder) stores its user columns as Integer and its node column as Short.
            Me.Operator_Renamed = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("operator")), 0, rsMain.Rows(0).Item("operator")))
            Me.Supervisor = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("supervisor")), 0, rsMain.Rows(0).Item("supervisor")))
            Me.nodenumber = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("nodenumber")), 0, rsMain.Rows(0).Item("nodenumber")))
            Me.isdiscounted = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("isdiscounted")), 0, rsMain.Rows(0).Item("isdiscounted")))
            Me.sanctionedamount = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("sanctionedamount")), 0, rsMain.Rows(0).Item("sanctionedamount")))
            Me.MarginPercentage = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("marginpercentage")), 0, rsMain.Rows(0).Item("marginpercentage")))
            Me.marginamount = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("marginamount")), 0, rsMain.Rows(0).Item("marginamount")))
            Me.discountamount = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("discountamount")), 0, rsMain.Rows(0).Item("discountamount")))
            ' Discount columns: the amount goes through CDec, the date is passed through raw, and
            ' the remark falls back to an empty string.
            Me.discountdate = IIf(IsDBNull(rsMain.Rows(0).Item("discountdate")), DBNull.Value, rsMain.Rows(0).Item("discountdate"))
            Me.discountremark = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("discountremark")), "", rsMain.Rows(0).Item("discountremark")))
            Me.discountoperator = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("discountoperator")), 0, rsMain.Rows(0).Item("discountoperator")))
            Me.discountsupervisor = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("discountsupervisor")), 0, rsMain.Rows(0).Item("discountsupervisor")))
            Me.discountnode = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("discountnode")), 0, rsMain.Rows(0).Item("discountnode")))
            ' Despatch columns follow the same layout as the discount group: a Short flag, a raw
            ' date, a remark, two Integer user ids and a Short node.
            Me.isdespatched = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("isdespatched")), 0, rsMain.Rows(0).Item("isdespatched")))
            Me.despatchdate = IIf(IsDBNull(rsMain.Rows(0).Item("despatchdate")), DBNull.Value, rsMain.Rows(0).Item("despatchdate"))
            Me.despatchremark = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("despatchremark")), "", rsMain.Rows(0).Item("despatchremark")))
            Me.despatchoperator = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("despatchoperator")), 0, rsMain.Rows(0).Item("despatchoperator")))
            Me.despatchsupervisor = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("despatchsupervisor")), 0, rsMain.Rows(0).Item("despatchsupervisor")))
            Me.despatchnode = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("despatchnode")), 0, rsMain.Rows(0).Item("despatchnode")))
            ' recbank is converted with CLng (64-bit), while sendbankcode above uses CInt. A
            ' recbank value above 2,147,483,647 still fits here.
            Me.recbank = CLng(IIf(IsDBNull(rsMain.Rows(0).Item("recbank")), 0, rsMain.Rows(0).Item("recbank")))
            Me.recbranch = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("recbranch")), "", rsMain.Rows(0).Item("recbranch")))
            Me.chqddindicator = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("chqddindicator")), 0, rsMain.Rows(0).Item("chqddindicator")))
            Me.chqddno = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("chqddno")), "", rsMain.Rows(0).Item("chqddno")))
            Me.chqdddate = IIf(IsDBNull(rsMain.Rows(0).Item("chqdddate")), DBNull.Value, rsMain.Rows(0).Item("chqdddate"))
            ' Receive columns: a Short flag, several CDec amounts and a raw date in RecDate.
            Me.isreceived = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("isreceived")), 0, rsMain.Rows(0).Item("isreceived")))
            Me.recamount = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("recamount")), 0, rsMain.Rows(0).Item("recamount")))
            Me.reccommission = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("reccommission")), 0, rsMain.Rows(0).Item("reccommission")))
            Me.recpostage = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("recpostage")), 0, rsMain.Rows(0).Item("recpostage")))
            Me.rebateamount = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("rebateamount")), 0, rsMain.Rows(0).Item("rebateamount")))
            Me.recadjustment = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("recadjustment")), 0, rsMain.Rows(0).Item("recadjustment")))
            Me.RecDate = IIf(IsDBNull(rsMain.Rows(0).Item("recdate")), DBNull.Value, rsMain.Rows(0).Item("recdate"))
            Me.recremark = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("recremark")), "", rsMain.Rows(0).Item("recremark")))
            Me.recoperator = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("recoperator")), 0, rsMain.Rows(0).Item("recoperator")))
            Me.recsupervisor = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("recsupervisor")), 0, rsMain.Rows(0).Item("recsupervisor")))
            Me.recnode = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("recnode")), 0, rsMain.Rows(0).Item("recnode")))
            ' Realise columns follow the same flag, amount, date, users and node layout as the
            ' stages before them.
            Me.isrealised = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("isrealised")), 0, rsMain.Rows(0).Item("isrealised")))
            Me.realiseamount = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("realiseamount")), 0, rsMain.Rows(0).Item("realiseamount")))
            Me.realisedate = IIf(IsDBNull(rsMain.Rows(0).Item("realisedate")), DBNull.Value, rsMain.Rows(0).Item("realisedate"))
            Me.RealiseOperator = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("realiseoperator")), 0, rsMain.Rows(0).Item("realiseoperator")))
            Me.realisesupervisor = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("realisesupervisor")), 0, rsMain.Rows(0).Item("realisesupervisor")))
            Me.RealiseNode = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("realisenode")), 0, rsMain.Rows(0).Item("realisenode")))
            ' Purchase columns. ispurchased and chargesfrompayee are Short flags, and purchasedays
            ' is a Short day count that falls back to 0.
            Me.ispurchased = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("ispurchased")), 0, rsMain.Rows(0).Item("ispurchased")))
            Me.chargesfrompayee = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("chargesfrompayee")), 0, rsMain.Rows(0).Item("chargesfrompayee")))
            Me.purchaseamount = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("purchaseamount")), 0, rsMain.Rows(0).Item("purchaseamount")))
            Me.purchasedate = IIf(IsDBNull(rsMain.Rows(0).Item("purchasedate")), DBNull.Value, rsMain.Rows(0).Item("purchasedate"))
            Me.purchasedays = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("purchasedays")), 0, rsMain.Rows(0).Item("purchasedays")))
            Me.purchaseremark = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("purchaseremark")), "", rsMain.Rows(0).Item("purchaseremark")))
            ' InterestRate goes through CShort, so a fractional column value is rounded to a whole
            ' number, with halves going to even: 12.5 gives 12 and 13.5 gives 14.
            Me.InterestRate = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("interestrate")), 0, rsMain.Rows(0).Item("interestrate")))
            Me.InterestAmount = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("interestamount")), 0, rsMain.Rows(0).Item("interestamount")))
            Me.purchaseoperator = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("purchaseoperator")), 0, rsMain.Rows(0).Item("purchaseoperator")))
            Me.purchasesupervisor = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("purchasesupervisor")), 0, rsMain.Rows(0).Item("purchasesupervisor")))
            Me.purchasenode = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("purchasenode")), 0, rsMain.Rows(0).Item("purchasenode")))
            ' Return and cancel columns. The reason is text that falls back to an empty string,
            ' and CancelDate is passed through raw.
            Me.isreturned = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("isreturned")), 0, rsMain.Rows(0).Item("isreturned")))
            Me.ReturnReason = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("returnreason")), "", rsMain.Rows(0).Item("returnreason")))
            Me.CancelOperator = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("canceloperator")), 0, rsMain.Rows(0).Item("canceloperator")))
            Me.CancelSupervisor = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("cancelsupervisor")), 0, rsMain.Rows(0).Item("cancelsupervisor")))
            Me.cancelnode = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("cancelnode")), 0, rsMain.Rows(0).Item("cancelnode")))
            Me.CancelDate = IIf(IsDBNull(rsMain.Rows(0).Item("canceldate")), DBNull.Value, rsMain.Rows(0).Item("canceldate"))
            Me.yourreference = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("yourreference")), "", rsMain.Rows(0).Item("yourreference")))
            Me.VoucherNo = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("voucherno")), 0, rsMain.Rows(0).Item("voucherno")))
            Me.dind = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("dind")), 0, rsMain.Rows(0).Item("dind")))
            Me.schedulealpha = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("schedulealpha")), "", rsMain.Rows(0).Item("schedulealpha")))
            Me.schedulenumber = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("schedulenumber")), 0, rsMain.Rows(0).Item("schedulenumber")))
            Me.odid = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("odid")), 0, rsMain.Rows(0).Item("odid")))
            ' Reminder columns: a raw date, a Short indicator, a CDec charge, and the usual user
            ' and node columns.
            Me.reminderdate = IIf(IsDBNull(rsMain.Rows(0).Item("reminderdate")), DBNull.Value, rsMain.Rows(0).Item("reminderdate"))
            Me.reminderindicator = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("reminderindicator")), 0, rsMain.Rows(0).Item("reminderindicator")))
            Me.remindercharges = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("remindercharges")), 0, rsMain.Rows(0).Item("remindercharges")))
            Me.reminderoperator = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("reminderoperator")), 0, rsMain.Rows(0).Item("reminderoperator")))
            Me.remindersupervisor = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("remindersupervisor")), 0, rsMain.Rows(0).Item("remindersupervisor")))
            Me.remindernode = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("remindernode")), 0, rsMain.Rows(0).Item("remindernode")))
            Me.interestentry = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("interestentry")), 0, rsMain.Rows(0).Item("interestentry")))
            Me.IsOverdue = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("isoverdue")), 0, rsMain.Rows(0).Item("isoverdue")))
            Me.overduedate = IIf(IsDBNull(rsMain.Rows(0).Item("overduedate")), DBNull.Value, rsMain.Rows(0).Item("overduedate"))
            ' The authorisation flags are each read as Short, with a null treated as 0.
            Me.EntryAuthorised = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("entryauthorised")), 0, rsMain.Rows(0).Item("entryauthorised")))
            Me.purchaseauthorised = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("purchaseauthorised")), 0, rsMain.Rows(0).Item("purchaseauthorised")))
            Me.discountauthorised = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("discountauthorised")), 0, rsMain.Rows(0).Item("discountauthorised")))
            Me.receiveauthorised = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("receiveauthorised")), 0, rsMain.Rows(0).Item("receiveauthorised")))
            Me.realiseauthorised = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("realiseauthorised")), 0, rsMain.Rows(0).Item("realiseauthorised")))
            Me.CancelAuthorised = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("cancelauthorised")), 0, rsMain.Rows(0).Item("cancelauthorised")))
            Me.BaseType = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("basetype")), 0, rsMain.Rows(0).Item("basetype")))
            Me.ReturnDate = IIf(IsDBNull(rsMain.Rows(0).Item("returndate")), DBNull.Value, rsMain.Rows(0).Item("returndate"))
            ' OrgDueDate falls back to an empty string rather than DBNull.Value, and the value is
            ' not converted. A null original due date therefore arrives as "", and code reading it
            ' must check for "", not for DBNull.
            Me.OrgDueDate = IIf(IsDBNull(rsMain.Rows(0).Item("orgduedate")), "", rsMain.Rows(0).Item("orgduedate"))
            ' The column names mix cases, such as ExtendedDays next to all-lowercase names.
            ' Item(String) still finds them because DataColumnCollection falls back to a
            ' case-insensitive match when there is no exact one.
            Me.ExtendedDays = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("ExtendedDays")), 0, rsMain.Rows(0).Item("ExtendedDays")))
            ' DueDtOperator and DueDtSupervisor are converted with CShort. The user columns of the
            ' other stages use CInt, so a user id above 32767 would overflow on these two lines
            ' only.
            Me.DueDtOperator = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("DueDtOperator")), 0, rsMain.Rows(0).Item("DueDtOperator")))
            Me.IsDueDtAuthorised = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("IsDueDtAuthorised")), 0, rsMain.Rows(0).Item("IsDueDtAuthorised")))
            Me.DueDtSupervisor = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("DueDtSupervisor")), 0, rsMain.Rows(0).Item("DueDtSupervisor")))
            ' DueDtChangeDt, like OrgDueDate, falls back to "" and is passed through unconverted.
            Me.DueDtChangeDt = IIf(IsDBNull(rsMain.Rows(0).Item("DueDtChangeDt")), "", rsMain.Rows(0).Item("DueDtChangeDt"))
            ' This line has no explicit conversion. Either the column value or the Integer 0 is
            ' handed to InterestPrd as is, and any conversion then follows that property's own
            ' type.
            Me.InterestPrd = IIf(IsDBNull(rsMain.Rows(0).Item("InterestPrd")), 0, rsMain.Rows(0).Item("InterestPrd"))
            ' PostageSubPattern and CommSubPattern are read as strings with an empty fallback,
            ' while PurchaseChargeSubPattern below goes through CInt. A non-numeric value there
            ' would throw.
            Me.PostageSubPattern = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("PostageSubPattern")), "", rsMain.Rows(0).Item("PostageSubPattern")))
            Me.CommSubPattern = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("CommSubPattern")), "", rsMain.Rows(0).Item("CommSubPattern")))
            Me.PurchaseCharge = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("PurchaseCharge")), 0, rsMain.Rows(0).Item("PurchaseCharge")))
            Me.PurchaseChargePattern = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("PurchaseChargePattern")), 0, rsMain.Rows(0).Item("PurchaseChargePattern")))
            Me.PurchaseChargeSubPattern = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("PurchaseChargeSubPattern")), 0, rsMain.Rows(0).Item("PurchaseChargeSubPattern")))
            ' The three voucher-info columns are plain text. A null becomes an empty string, so an
            ' empty value and a missing one look the same afterwards.
            Me.STCommissionVoucherInfo = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("STCommissionVoucherInfo")), "", rsMain.Rows(0).Item("STCommissionVoucherInfo")))
            Me.STPostageVoucherInfo = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("STPostageVoucherInfo")), "", rsMain.Rows(0).Item("STPostageVoucherInfo")))
            Me.STPurchaseVoucherInfo = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("STPurchaseVoucherInfo")), "", rsMain.Rows(0).Item("STPurchaseVoucherInfo")))
            ' The SysCalc amounts go through CDec like the other money columns, and a null reads
            ' as 0.
            Me.SysCalcCommission = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("SysCalcCommission")), 0, rsMain.Rows(0).Item("SysCalcCommission")))
            Me.SysCalcPostage = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("SysCalcPostage")), 0, rsMain.Rows(0).Item("SysCalcPostage")))
            Me.SysCalcPurchaseCharge = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("SysCalcPurchaseCharge")), 0, rsMain.Rows(0).Item("SysCalcPurchaseCharge")))
            ' This is the last column read. Once it is assigned without error, every property in
            ' this list reflects row 0 of rsMain.
            Me.BuyerLimitno = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("BuyerLimitno")), 0, rsMain.Rows(0).Item("BuyerLimitno")))

        Catch ex As Exception
            ' Every failure leaves through this line, tagged with "FillProperties" and g_modName.
            ' That includes an empty rsMain, a missing column, or a value that does not fit its
            ' target type. The original exception is passed to basGen.LANVOVEXError rather than
            ' rethrown directly.
            Throw (basGen.LANVOVEXError(ex, "FillProperties", g_modName))
        End Try
    End Sub

End Class
