' Builds and runs report queries over bills-collection records and other-payment transactions,
' each function building one SELECT string and returning the DataTable that OpenDataTable gives
' back for it under the inherited TableName. The two reminder queries join a collection record
' (alias a) to BillsControl (b) on a.type = b.code and to Accounts (AC) on the account number to
' add CurrencyCode, then narrow the rows with inclusive BETWEEN ranges, a send-branch mode and a
' purchase-status mode. OCcAckno fetches the OCC rows for one type, year and number, and
' OtherPaymentPRTRs lists authorised daily transactions linked to other payments for one tax
' pattern, GL account, branch and date range. Parameter values are concatenated straight into the
' SQL text, with dates converted through GetDateStringForSQL and wrapped in quotes. No state
' passes from one call to the next, and every method rethrows any exception through
' basGen.LANVOVEXError with its own name and gModuleName.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

Partial Public Class dPRTProcess
    Inherits clsCommon


#Region "OCC Cash/PO/DDs/on Banks Pending for Acknowledgement"


    ''' <summary>
    ''' Returns despatched OCC records whose realisation is not yet authorised, for the reminder
    ''' print. myOwnOtherBr chooses how the sending side is matched: 1 matches self-branch records
    ''' by send branch code, 2 matches records sent to another bank by send bank code, and 3 matches
    ''' records with no self-branch flag and send bank code 999999. myPurNon chooses the
    ''' purchase-status filter. Every range pair is inclusive on both ends, so passing equal start
    ''' and end values, such as mystType = 4 and myenType = 4, selects exactly that one value.
    ''' </summary>
    Public Function OCCReminderPRt(ByVal myOwnOtherBr As Int16, ByVal mystBk As Integer, ByVal myENBk As Integer, _
                           ByVal mystType As Integer, ByVal myenType As Integer, ByVal mystYear As Integer, _
                           ByVal myenYear As Integer, ByVal mystNo As Integer, ByVal myEnNo As Integer, _
                           ByVal myStDt As Object, ByVal myenDt As Object, ByVal mystDesDt As Object, _
                           ByVal myenDesDt As Object, ByVal mystAmt As Double, ByVal myenAmt As Double, _
                           ByVal myPurNon As Int16, ByRef WorkingDate As Object) As DataTable
        Dim myrs As DataTable
        Dim myStr As String
        Try

            ' Each OCC and BillsControl column comes back under an M-prefixed alias, while
            ' AC.CurrencyCode keeps its own name. The list ends with a trailing space and no FROM,
            ' so one of the branches below must add the FROM clause that defines the aliases a, b
            ' and AC.
            myStr = " Select a.branchcode As  Mbrcode,a.type As  Mtype,a.year As  Myear,a.OccNo As " _
            & "Mnumber,a.occdate  As  Moccdate, a.indicator As  Mindicator, a.status As Mstatus,a.acno As " _
            & " Macno,a.draweebank   As  Mdraweebank, a.draweebankcode As " _
            & "Mdraweebankcode, a.draweebranch As  Mdraweebranch,a.bywhom   As  Mbywhom, " _
            & " a.sendtoselfbranch As  Msendtoselfbranch,a.sendbankcode As " _
            & " Msendbankcode,a.sendbranchcode   As  Msendbranchcode, " _
            & " a.abankcode As  Mabankcode,a.sendbankname As  Msendbankname,a.sendbranchname   As  Msendbranchname, " _
            & " a.sendaddress1 As  Msendaddress1,a.sendaddress2 As  Msendaddress2,a.sendaddress3 As  Msendaddress3, " _
            & " a.sendcity As  Msendcity,a.sendpin  As  " _
            & "Msendpin,a.chqddind As  Mchqddind, " _
            & " a.chqddno  As  Mchqddno,a.chqdddate As  Mchqdddate,a.commission   As  Mcommission, " _
            & " a.postage  As  Mpostage,a.commissionpattern As  " _
            & "Mcommissionpattern,a.postagepattern   As  Mpostagepattern, " _
            & " a.adjustmentamt As  Madjustmentamt,a.occamount As  Moccamount,a.drawername   As  Mdrawername, " _
            & " a.supervisor   As  Msupervisor,a.operator As  Moperator,a.remark   As  Mremark, " _
            & " a.partyremark  As  Mpartyremark,a.yourref  As  Myourref,a.nodenumber   As  Mnodenumber, " _
            & " a.despatched   As  Mdespatched,a.despatchdate As " _
            & " Mdespatchdate,a.despatchoperator As  Mdespatchoperator, " _
            & " a.despatchsupervisor as Mdespatchsupervisor,a.despatchnode As  Mdespatchnode,a.recfrombank  As  Mrecfrombank,  a.recfrombranch As " _
            & " Mrecfrombranch,a.recchqddind  As  Mrecchqddind,a.recchqddno   As  Mrecchqddno, " _
            & " a.recchqdddate As  Mrecchqdddate,a.sendcommission   As " _
            & " Msendcommission,a.sendpostage  As  Msendpostage, " _
            & " a.sendadjustment   As  Msendadjustment,a.sendamount   As  Msendamount,a.received As  Mreceived, " _
            & " a.recdate  As  Mrecdate,a.recsupervisor As  " _
            & "Mrecsupervisor,a.recoperator  As  Mrecoperator, " _
            & " a.recremark As  Mrecremark,a.recnode  As  Mrecnode,a.realised As  Mrealised, " _
            & " a.realiseamount As  Mrealiseamount,a.realisedate  As  Mrealisedate,a.realiseoperator  As  Mrealiseoperator, " _
            & " a.realisesupervisor As  Mrealisesupervisor,a.realisenode  As  Mrealisenode,a.cancelsupervisor As " _
            & " Mcancelsupervisor,  a.canceloperator   As  Mcanceloperator,a.cancelnode   As  Mcancelnode,a.canceldate   As  Mcanceldate, " _
            & " a.returned As  Mreturned,a.returnreason As  " _
            & "Mreturnreason,a.voucherno As  Mvoucherno,  a.ispurchased  As " _
            & " Mispurchased,a.purchasedate As " _
            & " Mpurchasedate,a.purchaseamount   As  Mpurchaseamount, a.purchaseoperator As  Mpurchaseoperator,a.purchasesupervisor   As " _
            & " Mpurchasesupervisor,  a.purchasenode As  Mpurchasenode,a.days As  " _
            & "Mdays,a.maxdays  As  Mmaxdays,a.rate As  Mrate, " _
            & " a.overduerate  As  Moverduerate,a.tokenno  As  Mtokenno,a.interest As  Minterest,a.overedueinterest As  Moveredueinterest, " _
            & " a.schedulealpha As  Mschedulealpha,a.schedulenumber   As " _
            & " Mschedulenumber,a.reminderdate As  Mreminderdate, " _
            & " a.reminderindicator As  Mreminderindicator,a.remindercharges  As  Mremindercharges,a.reminderoperator As  Mreminderoperator, " _
            & " a.remindersupervisor   As  Mremindersupervisor,a.remindernode As  Mremindernode,a.crintparty As  Mcrintparty, " _
            & " a.clearingtype As " _
            & " Mclearingtype,a.entryauthorised As " _
            & " Mentryauthorised,a.purchaseauthorised As  Mpurchaseauthorised, " _
            & " a.receiveauthorised As  Mreceiveauthorised,a.realiseauthorise As " _
            & " Mrealiseauthorise,a.cancelauthorise  As  Mcancelauthorise, " _
            & " a.basetype As  Mbasetype,a.returndate   As  Mreturndate,a.draweebranchcode As  Mdraweebranchcode, " _
            & " a.OrgDueDate As " _
            & " MOrgDueDate,a.ExtendedDays As  MExtendedDays,a.DueDtOperator As  MDueDtOperator, " _
            & " a.IsDueDtAuthorised As  MIsDueDtAuthorised,a.DueDtSupervisor  As  MDueDtSupervisor,a.DueDtChangeDt As  MDueDtChangeDt, " _
            & " a.DueDtChangeNode As  MDueDtChangeNode,a.DueDtAuthoNode   As  MDueDtAuthoNode,a.AppliedInterest  As  MAppliedInterest, " _
            & " a.LastIntApplDate As  MLastIntApplDate,a.NextIntApplDate  As  MNextIntApplDate,a.InterestPrd  As  MInterestPrd, " _
            & " a.NPA  As  MNPA,a.LastIntApplFromDate  As  MLastIntApplFromDate,a.NoOfDays As  MNoOfDays, " _
            & " a.LastIntApplAmt As  MLastIntApplAmt,a.IsReserveForNxtYear  As  MIsReserveForNxtYear,a.IntReserveForNxtYear As  MIntReserveForNxtYear,  a.iccreceived As " _
            & " Miccreceived,a.iccreceivedate   As  Miccreceivedate,b.code As  Mcode, " _
            & " b.description As  Mdescription,b.callingCode  As  McallingCode,b.basetype As  Mbasetype, " _
            & " b.commincomeplac As  Mcommincomeplac,b.commpaidplac As  " _
            & "Mcommpaidplac,b.postageincomeplac As  Mpostageincomeplac, " _
            & " b.postagepaidplac As  Mpostagepaidplac,b.miscincomeplac   As  Mmiscincomeplac,b.miscpaidplac As  Mmiscpaidplac, " _
            & " b.interestrecplac As  Minterestrecplac,b.odintrecvplac As " _
            & " Modintrecvplac,b.marginglac   As  Mmarginglac, " _
            & " b.rebateexpplac As  Mrebateexpplac,b.discountglac As  Mdiscountglac,b.purchaseglac As  Mpurchaseglac, " _
            & " b.negochgplac As  Mnegochgplac,b.obcadvglac   As  Mobcadvglac,b.status   As  Mstatus, " _
            & " b.chqreturnchrgplac As  Mchqreturnchrgplac,b.GLNo As " _
            & " MGLNo,b.BCPOIssueGLAc As  MBCPOIssueGLAc, " _
            & " b.OthBankDDIssueGLAc   As  MOthBankDDIssueGLAc,b.SelfBrAdvGLAc As  MSelfBrAdvGLAc,b.SelfBrDDIssueGLAc As  MSelfBrDDIssueGLAc, " _
            & " b.MaxExtDays As  MMaxExtDays,b.RefundInterest   As  MRefundInterest,b.InterestPeriod   As  MInterestPeriod," _
            & "b.IntReceivable As  MIntReceivable, AC.CurrencyCode "

            ' In mode 1, BranchMaster c is joined on a.branchcode, so a record whose branch code
            ' has no BranchMaster row is dropped. A null send branch code counts as 0, so with
            ' mystBk = 0 and myENBk = 5 those records are included, but with mystBk = 1 they are
            ' not. The fragment ends in "and " so that the shared range filters can follow
            ' directly.
            If myOwnOtherBr = 1 Then
                myStr = myStr & " From OCC a,billsControl b,BranchMaster c, Accounts AC" _
                 & " Where AC.AcNo = A.AcNo and a.sendtoselfbranch = 1 And a.type=b.code and  a.branchcode = c.Code and " _
                 & GetIsNullForSQL() & "(a.sendbranchcode,0) between " & mystBk & "  and " & myENBk & " and "
            ElseIf myOwnOtherBr = 2 Then
                ' Mode 2 tests the bank range against a.sendbankcode, not the branch code. The
                ' a.type = b.code join is not repeated here because the WHERE tail added further
                ' down supplies it for every mode.
                myStr = myStr & " From Occ a,BillsControl b,Accounts AC where AC.AcNo = A.AcNo and a.sendtoselfbranch=2" _
                          & " and a.sendbankcode between " & mystBk & " and " & myENBk & " and "
            ElseIf myOwnOtherBr = 3 Then
                ' Mode 3 treats a null sendtoselfbranch as 0 and fixes the send bank code at
                ' 999999, so mystBk and myENBk have no effect in this mode.
                myStr = myStr & " From Occ a,BillsControl b,Accounts AC where AC.AcNo = A.AcNo and " & GetIsNullForSQL() & "(a.sendtoselfbranch,0)=0" _
                 & " and a.sendbankcode = 999999 and "
            End If

            ' These filters are shared by all modes: type, year, number, OCC date, amount and
            ' despatch date. Each date passes through GetDateStringForSQL with False and is placed
            ' inside single quotes. The amounts go into the text as the Double's string form.
            myStr = myStr & " a.type between " & mystType & " And " & myenType & "  And  a.year between " & mystYear & "  And " _
             & myenYear & " And a.OccNo between " & mystNo & " And " & myEnNo _
             & " And  a.occdate between '" & GetDateStringForSQL(myStDt, False) & "' And '" & GetDateStringForSQL(myenDt, False) _
             & "' and a.occamount between " & mystAmt & "  And " & myenAmt _
             & " And A.despatchdate between '" & GetDateStringForSQL(mystDesDt, False) & "' And '" & GetDateStringForSQL(myenDesDt, False) & "'"

            ' Mode 1 keeps purchased records whose purchase is authorised, and a null in either
            ' flag counts as 0.
            If myPurNon = 1 Then
                myStr = myStr & " and " & GetIsNullForSQL() & "(a.IsPurchased,0)=1 " _
                & " and " & GetIsNullForSQL() & "(a.purchaseauthorised,0)=1 "

            ElseIf myPurNon = 2 Then
                ' Mode 2 keeps records with neither the purchased flag nor the purchase-authorised
                ' flag set, with nulls read as 0.
                myStr = myStr & " and " & GetIsNullForSQL() & "(a.IsPurchased,0)=0 AND " _
                & GetIsNullForSQL() & "(a.purchaseauthorised,0)=0 "
            ElseIf myPurNon = 3 Then
                ' Mode 3 keeps both of those groups together. A record that is purchased but not
                ' yet authorised (IsPurchased = 1, purchaseauthorised = 0) fails all three modes.
                ' Any other myPurNon value adds no purchase filter.
                myStr = myStr & " and ((" & GetIsNullForSQL() & "(a.IsPurchased,0)=0 AND " _
                        & GetIsNullForSQL() & "(a.purchaseauthorised,0)=0) or ((" & GetIsNullForSQL() & "(a.IsPurchased,0)=1 AND " _
                        & GetIsNullForSQL() & "(a.purchaseauthorised,0)=1)))"
            End If
            ' The query excludes records whose realisation is authorised and keeps only despatched
            ' ones. This line also supplies the BillsControl join for modes 2 and 3, which leave
            ' it out of their own FROM fragments.
            myStr = myStr & " and a.realiseauthorise=0 and a.type = b.code and a.despatchdate is not null "
            ' Rows are grouped by sending branch first, then by type, number and OCC date within
            ' each branch.
            myStr = myStr & " Order by a.sendbranchcode,A.TYPE,A.OccNo,A.Occdate"

            ' Because Accounts is joined with a plain equality, an OCC record whose acno has no
            ' Accounts row never appears in the result.
            myrs = OpenDataTable(myStr, TableName, True)
            Return myrs

        Catch ex As Exception
            ' Any failure, including an error from the database, reaches the caller as the
            ' exception built by LANVOVEXError, tagged with this method name.
            Throw basGen.LANVOVEXError(ex, "OCCReminderPRt", gModuleName, True)

        End Try
    End Function

#End Region
#Region "OBC Pending for Acknowledgement"

    ''' <summary>
    ''' Returns despatched OBC records whose realisation is not yet authorised, for the reminder
    ''' print, following the same pattern as OCCReminderPRt. Here the bank bounds arrive as strings
    ''' and pass through Val, so "12abc" becomes 12 and non-numeric text becomes 0. Type, year and
    ''' number are Short, so each is limited to the range -32768 to 32767.
    ''' </summary>
    Public Function OBCReminderPRt(ByVal myOwnOtherBr As Int16, ByVal mystBk As String, ByVal myENBk As String, _
                          ByVal mystType As Short, ByVal myenType As Short, ByVal mystYear As Short, _
                          ByVal myenYear As Short, ByVal mystNo As Short, ByVal myEnNo As Short, _
                          ByVal myStDt As Object, ByVal myenDt As Object, ByVal mystDesDt As Object, _
                          ByVal myenDesDt As Object, ByVal mystAmt As Double, ByVal myenAmt As Double, _
                          ByVal myPurNon As Int16, ByRef WorkingDate As Object) As DataTable

        Dim myrs As DataTable
        Dim myStr As String
        Try

            ' The select list matches the OCC one column for column, except that a.ObcNo is
            ' returned as Mnumber, so code that reads the M-prefixed fields can handle rows from
            ' either query.
            myStr = " Select a.branchcode As Mbrcode,a.type As  Mtype,a.year As  Myear, " _
                    & " a.ObcNo As Mnumber,a.occdate  As  Moccdate,a.indicator As Mindicator, " _
                    & " a.status As Mstatus,a.acno As  Macno,a.draweebank As Mdraweebank, " _
                    & " a.draweebankcode As Mdraweebankcode,a.draweebranch As  Mdraweebranch,a.bywhom As Mbywhom, " _
                    & " a.sendtoselfbranch As Msendtoselfbranch,a.sendbankcode As " _
                    & " Msendbankcode,a.sendbranchcode As Msendbranchcode, " _
                    & " a.abankcode As  Mabankcode,a.sendbankname As  Msendbankname,a.sendbranchname As Msendbranchname, " _
                    & " a.sendaddress1 As Msendaddress1,a.sendaddress2 As  Msendaddress2,a.sendaddress3 As Msendaddress3, " _
                    & " a.sendcity As Msendcity,a.sendpin As Msendpin,a.chqddind As Mchqddind, " _
                    & " a.chqddno As Mchqddno,a.chqdddate As Mchqdddate,a.commission As Mcommission, " _
                    & " a.postage As Mpostage,a.commissionpattern As  Mcommissionpattern,a.postagepattern As Mpostagepattern, " _
                    & " a.adjustmentamt As Madjustmentamt,a.occamount As Moccamount,a.drawername As Mdrawername, " _
                    & " a.supervisor As Msupervisor,a.operator As Moperator,a.remark As Mremark, " _
                    & " a.partyremark As Mpartyremark,a.yourref As Myourref,a.nodenumber As Mnodenumber, " _
                    & " a.despatched As Mdespatched,a.despatchdate As Mdespatchdate,a.despatchoperator As Mdespatchoperator, " _
                    & " a.despatchsupervisor as Mdespatchsupervisor,a.despatchnode As " _
                    & " Mdespatchnode,a.recfrombank As Mrecfrombank, " _
                    & " a.recfrombranch As Mrecfrombranch,a.recchqddind As Mrecchqddind,a.recchqddno As Mrecchqddno, " _
                    & " a.recchqdddate As Mrecchqdddate,a.sendcommission As" _
                    & " Msendcommission,a.sendpostage  As  Msendpostage, " _
                    & " a.sendadjustment As Msendadjustment,a.sendamount As Msendamount,a.received As Mreceived, " _
                    & " a.recdate As Mrecdate,a.recsupervisor As " _
                    & " Mrecsupervisor,a.recoperator As Mrecoperator, " _
                    & " a.recremark As Mrecremark,a.recnode  As  Mrecnode,a.realised As  Mrealised, " _
                    & " a.realiseamount As Mrealiseamount,a.realisedate As Mrealisedate,a.realiseoperator As Mrealiseoperator, " _
                    & " a.realisesupervisor As Mrealisesupervisor,a.realisenode  As  Mrealisenode,a.cancelsupervisor As" _
                    & " Mcancelsupervisor, " _
                    & " a.canceloperator As Mcanceloperator,a.cancelnode   As  Mcancelnode,a.canceldate As Mcanceldate, " _
                    & " a.returned As Mreturned,a.returnreason As  Mreturnreason,a.voucherno As Mvoucherno, " _
                    & " a.ispurchased As Mispurchased,a.purchasedate As  Mpurchasedate,a.purchaseamount As Mpurchaseamount, " _
                    & " a.purchaseoperator As Mpurchaseoperator,a.purchasesupervisor   As  Mpurchasesupervisor, " _
                    & " a.purchasenode As Mpurchasenode,a.days As  Mdays,a.maxdays  As  Mmaxdays,a.rate As  Mrate, " _
                    & " a.overduerate As Moverduerate,a.tokenno  As  Mtokenno,a.interest As  Minterest,a.overedueinterest As  Moveredueinterest, " _
                    & " a.schedulealpha As Mschedulealpha,a.schedulenumber   As  Mschedulenumber,a.reminderdate As  Mreminderdate, " _
                    & " a.reminderindicator As Mreminderindicator,a.remindercharges  As  Mremindercharges,a.reminderoperator As  Mreminderoperator, " _
                    & " a.remindersupervisor As Mremindersupervisor,a.remindernode As  Mremindernode,a.crintparty As  Mcrintparty, " _
                    & " a.clearingtype As Mclearingtype,a.entryauthorisedAs  Mentryauthorised,a.purchaseauthorised As  Mpurchaseauthorised, " _
                    & " a.receiveauthorised As Mreceiveauthorised,a.realiseauthorise As  Mrealiseauthorise,a.cancelauthorise  As  Mcancelauthorise, " _
                    & " a.basetype As Mbasetype,a.returndate   As  Mreturndate,a.draweebranchcode As  Mdraweebranchcode, " _
                    & " a.OrgDueDate As MOrgDueDate,a.ExtendedDays As  MExtendedDays,a.DueDtOperator As  MDueDtOperator, " _
                    & " a.IsDueDtAuthorised As  MIsDueDtAuthorised,a.DueDtSupervisor  As  MDueDtSupervisor,a.DueDtChangeDt As  MDueDtChangeDt, " _
                    & " a.DueDtChangeNode As MDueDtChangeNode,a.DueDtAuthoNode   As  MDueDtAuthoNode,a.AppliedInterest  As  MAppliedInterest, " _
                    & " a.LastIntApplDate As MLastIntApplDate,a.NextIntApplDate  As  MNextIntApplDate,a.InterestPrd  As  MInterestPrd, " _
                    & " a.NPA As MNPA,a.LastIntApplFromDate As MLastIntApplFromDate,a.NoOfDays As  MNoOfDays, " _
                    & " a.LastIntApplAmt As MLastIntApplAmt,a.IsReserveForNxtYear  As  MIsReserveForNxtYear,a.IntReserveForNxtYear As  MIntReserveForNxtYear, " _
                    & " a.iccreceived As Miccreceived,a.iccreceivedate As Miccreceivedate,b.code As  Mcode, " _
                    & " b.description As Mdescription,b.callingCode As McallingCode,b.basetype As  Mbasetype, " _
                    & " b.commincomeplac As Mcommincomeplac,b.commpaidplac As Mcommpaidplac,b.postageincomeplac As  Mpostageincomeplac, " _
                    & " b.postagepaidplac As Mpostagepaidplac,b.miscincomeplac As Mmiscincomeplac,b.miscpaidplac As  Mmiscpaidplac, " _
                    & " b.interestrecplac As Minterestrecplac,b.odintrecvplac As Modintrecvplac,b.marginglac   As  Mmarginglac, " _
                    & " b.rebateexpplac As Mrebateexpplac,b.discountglac As Mdiscountglac,b.purchaseglac As  Mpurchaseglac, " _
                    & " b.negochgplac As Mnegochgplac,b.obcadvglac As Mobcadvglac,b.status   As  Mstatus, " _
                    & " b.chqreturnchrgplac As Mchqreturnchrgplac,b.GLNo As  MGLNo,b.BCPOIssueGLAc As  MBCPOIssueGLAc, " _
                    & " b.OthBankDDIssueGLAc As MOthBankDDIssueGLAc,b.SelfBrAdvGLAc As  MSelfBrAdvGLAc,b.SelfBrDDIssueGLAc As  MSelfBrDDIssueGLAc, " _
                    & " b.MaxExtDays As MMaxExtDays,b.RefundInterest As MRefundInterest,b.InterestPeriod   As  MInterestPeriod," _
                    & "b.IntReceivable As  MIntReceivable, AC.CurrencyCode "



            ' Mode 1 matches self-branch records on a.branchcode, the originating branch, and
            ' requires a BranchMaster row for that branch.
            If myOwnOtherBr = 1 Then
                myStr = myStr & " From OBC a,billsControl b,BranchMaster c, Accounts AC " _
                        & " Where AC.AcNo = A.AcNo and a.sendtoselfbranch = 1 And a.type=b.code and  a.branchcode = c.Code " _
                        & " and a.branchcode between " & Val(mystBk) & "  and " & Val(myENBk) & " and "
            Else
                ' Every other myOwnOtherBr value, not only 2, takes this path. It joins Bankmaster
                ' on a.sendbranchcode and requires sendtoselfbranch = 0 without null substitution,
                ' so a record with a null flag is not returned in either mode.
                myStr = myStr & " From OBc a,BillsControl b,Bankmaster c, Accounts AC " _
                        & " where AC.AcNo = A.AcNo" _
                        & " and a.sendbranchcode=c.code and a.sendtoselfbranch=0 " _
                        & " and a.sendbranchcode between " & Val(mystBk) & " and " & Val(myENBk) & " and "
            End If

            ' In this query the date and amount ranges test a.date and a.Billamount. The type,
            ' year, number and despatch-date ranges are inclusive, just as in the OCC query.
            myStr = myStr & " a.type between " & mystType & " And " & myenType & "  And  a.year between " & mystYear & "  And " _
                    & myenYear & " And  a.ObcNo between " & mystNo & " And " & myEnNo _
                    & " And  a.date between '" & GetDateStringForSQL(myStDt, False) & "' And '" & GetDateStringForSQL(myenDt, False) _
                    & "' and a.Billamount between " & mystAmt & "  And " & myenAmt _
                    & " And A.despatchdate between '" & GetDateStringForSQL(mystDesDt, False) & "' And '" & GetDateStringForSQL(myenDesDt, False) & "'"
            ' When myPurNon is 1, only purchase-authorised bills are kept. Any other value keeps
            ' rows where purchaseauthorised <> 1, and since that comparison is unknown for a null,
            ' rows with a null flag are dropped. Both paths require realiseauthorised = 0.
            If myPurNon = 1 Then
                myStr = myStr & " and a.purchaseauthorised=1 " _
                                & " and a.realiseauthorised=0 "
            Else
                myStr = myStr & " and a.purchaseauthorised<>1 " _
                                & " and a.realiseauthorised=0 "
            End If
            ' The BETWEEN on despatchdate above already leaves out null dates; this line states
            ' the same rule explicitly.
            myStr = myStr & " and a.despatchdate is not null"
            myStr = myStr & " Order by a.sendbranchcode,A.TYPE,A.ObcNumber,A.date"

            myrs = OpenDataTable(myStr, TableName, True)
            Return myrs

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "OBCReminderPRt", gModuleName, True)
        End Try
    End Function

#End Region

#Region "Ocr Ackn"

    ''' <summary>
    ''' Returns the OCC record or records matching one type, year and number, together with the
    ''' account's CurrencyCode, for the acknowledgement print. There is no branch filter, so if
    ''' several branches hold the same type, year and number, all of those rows come back. No
    ''' BillsControl columns are selected, unlike the reminder query.
    ''' </summary>
    Public Function OCcAckno(ByVal myOccType As Int16, ByVal myYear As Int16, _
                             ByVal mynumber As Int16, ByRef WorkingDate As Object) As DataTable
        Dim myrs As DataTable
        Dim myStr As String

        Try
            ' The select list uses the same a.* columns and M-prefixed aliases as OCCReminderPRt.
            ' The equality join with Accounts means an OCC record without a matching account
            ' returns no rows.
            myStr = " Select a.branchcode As  Mbrcode,a.type As  Mtype,a.year As  Myear, " _
            & " a.OccNo   As  Mnumber,a.occdate  As  Moccdate,a.indicator As  Mindicator, " _
            & " a.status   As  Mstatus,a.acno As  Macno,a.draweebank   As  Mdraweebank, " _
            & " a.draweebankcode   As  Mdraweebankcode,a.draweebranch As  Mdraweebranch,a.bywhom   As  Mbywhom, " _
            & " a.sendtoselfbranch As  Msendtoselfbranch,a.sendbankcode As " _
            & " Msendbankcode,a.sendbranchcode   As  Msendbranchcode, " _
            & " a.abankcode As  Mabankcode,a.sendbankname As  Msendbankname,a.sendbranchname   As  Msendbranchname, " _
            & " a.sendaddress1 As  Msendaddress1,a.sendaddress2 As  Msendaddress2,a.sendaddress3 As  Msendaddress3, " _
            & " a.sendcity As  Msendcity,a.sendpin  As  Msendpin,a.chqddind As  Mchqddind, " _
            & " a.chqddno  As  Mchqddno,a.chqdddate As  Mchqdddate,a.commission   As  Mcommission, " _
            & " a.postage  As  Mpostage,a.commissionpattern As  Mcommissionpattern,a.postagepattern   As  Mpostagepattern, " _
            & " a.adjustmentamt As  Madjustmentamt,a.occamount As  Moccamount,a.drawername   As  Mdrawername, " _
            & " a.supervisor   As  Msupervisor,a.operator As  Moperator,a.remark   As  Mremark, " _
            & " a.partyremark  As  Mpartyremark,a.yourref  As  Myourref,a.nodenumber   As  Mnodenumber, " _
            & " a.despatched   As  Mdespatched,a.despatchdate As  Mdespatchdate,a.despatchoperator As  Mdespatchoperator, " _
            & " a.despatchsupervisor as Mdespatchsupervisor,a.despatchnode As " _
            & " Mdespatchnode,a.recfrombank  As  Mrecfrombank, " _
            & " a.recfrombranch As  Mrecfrombranch,a.recchqddind  As  Mrecchqddind,a.recchqddno   As  Mrecchqddno, " _
            & " a.recchqdddate As  Mrecchqdddate,a.sendcommission   As  Msendcommission,a.sendpostage  As  Msendpostage, " _
            & " a.sendadjustment   As  Msendadjustment,a.sendamount   As  Msendamount,a.received As  Mreceived, " _
            & " a.recdate  As  Mrecdate,a.recsupervisor As  Mrecsupervisor,a.recoperator  As  Mrecoperator, " _
            & " a.recremark As  Mrecremark,a.recnode  As  Mrecnode,a.realised As  Mrealised, " _
            & " a.realiseamount As  Mrealiseamount,a.realisedate  As  Mrealisedate,a.realiseoperator  As  Mrealiseoperator, " _
            & " a.realisesupervisor As  Mrealisesupervisor,a.realisenode  As  Mrealisenode,a.cancelsupervisor As  Mcancelsupervisor, " _
            & " a.canceloperator   As  Mcanceloperator,a.cancelnode   As  Mcancelnode,a.canceldate   As  Mcanceldate, " _
            & " a.returned As  Mreturned,a.returnreason As  Mreturnreason,a.voucherno As  Mvoucherno, " _
            & " a.ispurchased  As  Mispurchased,a.purchasedate As  Mpurchasedate,a.purchaseamount   As  Mpurchaseamount, " _
            & " a.purchaseoperator As  Mpurchaseoperator,a.purchasesupervisor   As  Mpurchasesupervisor, " _
            & " a.purchasenode As  Mpurchasenode,a.days As  Mdays,a.maxdays  As  Mmaxdays,a.rate As  Mrate, " _
            & " a.overduerate  As  Moverduerate,a.tokenno  As  Mtokenno,a.interest As  Minterest,a.overedueinterest As  Moveredueinterest, " _
            & " a.schedulealpha As  Mschedulealpha,a.schedulenumber   As  Mschedulenumber,a.reminderdate As  Mreminderdate, " _
            & " a.reminderindicator As  Mreminderindicator,a.remindercharges  As  Mremindercharges,a.reminderoperator As  Mreminderoperator, " _
            & " a.remindersupervisor   As  Mremindersupervisor,a.remindernode As  Mremindernode,a.crintparty As  Mcrintparty, " _
            & " a.clearingtype As  Mclearingtype,a.entryauthorised As  Mentryauthorised,a.purchaseauthorised As  Mpurchaseauthorised, " _
            & " a.receiveauthorised As Mreceiveauthorised,a.realiseauthorise As  Mrealiseauthorise,a.cancelauthorise  As  Mcancelauthorise, " _
            & " a.basetype As  Mbasetype,a.returndate   As  Mreturndate,a.draweebranchcode As  Mdraweebranchcode, " _
            & " a.OrgDueDate As  MOrgDueDate,a.ExtendedDays As  MExtendedDays,a.DueDtOperator As  MDueDtOperator, " _
            & " a.IsDueDtAuthorised As  MIsDueDtAuthorised,a.DueDtSupervisor  As  MDueDtSupervisor,a.DueDtChangeDt As  MDueDtChangeDt, " _
            & " a.DueDtChangeNode As  MDueDtChangeNode,a.DueDtAuthoNode   As  MDueDtAuthoNode,a.AppliedInterest  As  MAppliedInterest, " _
            & " a.LastIntApplDate As  MLastIntApplDate,a.NextIntApplDate  As  MNextIntApplDate,a.InterestPrd  As  MInterestPrd, " _
            & " a.NPA  As  MNPA,a.LastIntApplFromDate  As  MLastIntApplFromDate,a.NoOfDays As  MNoOfDays, " _
            & " a.LastIntApplAmt As  MLastIntApplAmt,a.IsReserveForNxtYear  As  MIsReserveForNxtYear,a.IntReserveForNxtYear As  MIntReserveForNxtYear, " _
            & " a.iccreceived As  Miccreceived,a.iccreceivedate   As  Miccreceivedate, AC.CurrencyCode " _
            & " From OCC a, Accounts AC where AC.AcNo = A.AcNo and a.type=" & myOccType & " And  a.year=" & myYear & " And a.OccNo=" & mynumber

            ' The three key values are concatenated as plain integers, so the WHERE clause
            ' compares numeric columns against numeric literals.
            myrs = OpenDataTable(myStr, TableName, True)
            Return myrs

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "OCcAckno ", gModuleName, True)
        End Try
    End Function

#End Region

#Region " Other Payment PRT "
    ''' <summary>
    ''' Lists authorised daily transactions produced by other payments under one tax pattern,
    ''' restricted to one GL account, one branch and one inclusive transaction-date range. It
    ''' returns the party and tax details, the pattern rate, the transaction amount and a cash or
    ''' transfer label.
    ''' </summary>
    Public Function OtherPaymentPRTRs(ByVal Acno As Double, ByVal StDate As Object, ByVal Endate As Object, ByVal RPattern As Int16, ByVal BranchID As Integer) As DataTable
        Dim Rs As DataTable
        Dim SqlStr As String
        Try
            ' The joins run from the tax pattern (a) to the payment (b) on TDSTaxPatternNo, to the
            ' GL master (c) on TaxPatternNo, and to the daily transaction (d) through b.dailytrnno
            ' = d.auto; AC.CurrencyCode comes from the transaction's account. TrnType is 'CASH'
            ' when d.type is 1 and 'Transfer' when it is 3, and any other type yields NULL. c is
            ' joined only through the pattern and the glplacno match, so each matching c row
            ' repeats the payment row.
            SqlStr = "select a.rate as MRate,b.partyName as MPartyName,b.partyacno as MPartyAcno,b.taxpayacno as Mtaxpayacno,b.panno  as Mpanno,b.paymentBank as MpaymentBank," _
                                & " b.paymentBranch as paymentBranch,b.Particulars," _
                                & " b.trndate as Mtrndate,b.paymentAmount as MpaymentAmount,b.tdsamount as Mtdsamount," _
                                & " d.Amount as MAmount,case when d.type=1 then'CASH' when d.type=3 then 'Transfer' end as TrnType, AC.CurrencyCode " _
                                & " from othpaytaxpattern a,trnothpayment b,othpayglplmaster c,dailytransactions d, Accounts AC " _
                                        & " Where AC.AcNo = d.AcNo and a.PatternNo = b.TDSTaxPatternNo And a.PatternNo = c.TaxPatternNo" _
                                        & " and  b.dailytrnno=d.auto and d.authorised=1 and " _
                                        & " c.glplacno=" & Acno & " and b.trndate between '" & GetDateStringForSQL(StDate, False) & "' " _
                                        & "and '" & GetDateStringForSQL(Endate, False) & "'" _
                                        & " and b.tdstaxpatternNo=" & Val(RPattern) & " and b.branchcode=" & Val(BranchID)
            ' Only transactions with d.authorised = 1 can appear, so a payment whose daily
            ' transaction is still unauthorised is left out of the result.
            Rs = OpenDataTable(SqlStr, TableName, True)
            Return Rs
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "OtherPaymentPRTRs", gModuleName, True)
        End Try
    End Function
#End Region

End Class
