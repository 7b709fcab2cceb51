Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bDailyTransactions
    Inherits BusinessCommon
#Region "        Common Declaration and variables..."

#End Region

#Region "        Revese functions..."
    ''' <summary>
    ''' Dt:11/05/2005
    ''' Comm:Narration Changed in special Trans Narration "Loan Int Credited for RecNo" in deposit accounts
    '''      Filter chnaged in basNarration output
    ''' Dt:15/09/2005
    ''' Comm:Call to FetchViewDate() replaced by FetchWorkingDate()
    '''      The date is used as trndate by inherited obj in Development Control
    '''      Instead we need value based on the ViewDate value.
    ''' </summary>
    ''' <param name="intLoanInd">1-Softloan;2-CC Account;3-HPloan</param>
    ''' <param name="lgBranchId"></param>
    ''' <param name="dblAcNo">Account No in which interest got credited</param>
    ''' <param name="lgOrgRecNo">ReNo for which int got credited</param>
    ''' <param name="vrOrgTrnDate">Value days of loan rep where int got credited</param>
    ''' <param name="crTrnAmt">Transaction amount debited</param>
    ''' <param name="lgOpr"></param>
    ''' <param name="lgEntryNode"></param>
    Public Function MarkLoanInt_Pen_ChgReversal(ByVal intLoanInd As Short, ByVal lgBranchId As Integer, ByVal dblAcNo As Double, _
                                                ByVal lgOrgRecNo As Integer, ByVal vrOrgTrnDate As Object, ByVal crTrnAmt As Decimal, _
                                                ByVal lgOpr As Integer, ByVal lgEntryNode As Integer) As Boolean
        '-- To update the special transaction table to mark int is reversed for the given rep no
        Dim objRep As New bTrnLoanDetails
        ' Posts a two-legged interest, penal or charge reversal for one repayment. The first leg
        ' goes to dblAcNo and the opposite leg goes to the account credited for that repayment. It
        ' also logs the repayment details in the special transaction table and marks the repayment
        ' Reversed.
        Dim loanAcno As Double
        Dim vrWorkDate As Object
        Dim crDrFlag As Short
        Dim bankAc As New bAccountType
        Dim booRetVal As Boolean
        Dim LgTrnScroll As Integer
        Dim lgTrnAuto As Integer

        Try
            objRep = New bTrnLoanDetails
            MySplTrnObj = New bTrnSpl
            bankAc = New bAccountType

            If (objTrans Is Nothing) Then
                objTrans = New dDailytransactions
            End If

            'Get Loan Ac which is credited for the value days of the given repayment
            loanAcno = objTrans.GetCrAcnoForLoan_Int_Chg_PenalReversal(lgBranchId, vrOrgTrnDate, lgOrgRecNo)
            ' A zero account number means no credited account was found. The method returns False
            ' here with ErrorStr set, before anything is posted.
            If loanAcno = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0388") 'Error in fetching GL Ac no 
                MarkLoanInt_Pen_ChgReversal = False
                Exit Function
            Else
                bankAc.GetRecord(Me(dblAcNo), gAcCurrency(dblAcNo))
            End If
            ' Both legs and their cheque date use the branch working date, not the original
            ' repayment date. The original date appears only in the narration and the special row.
            vrWorkDate = FetchWorkingDate(lgBranchId)
            ' This early True is overwritten at the end by booRetVal. If the repayment record is
            ' not found, nothing is posted and the method returns False.
            MarkLoanInt_Pen_ChgReversal = True

            ' The sign of crTrnAmt sets the direction of both legs; only its absolute value is
            ' posted. For example, -250 posts a 250 debit on dblAcNo and a 250 credit on loanAcno.
            ' +250 posts a 250 credit on dblAcNo and a 250 debit on loanAcno.
            If (crTrnAmt < 0) Then
                crDrFlag = 1 ' cr tran amt represent as -ve value in case of cross entry
            Else
                crDrFlag = 0 'Amount passed is a positive value always
            End If

            If (objRep.GetRecord(vrOrgTrnDate, lgOrgRecNo, lgBranchId) = True) Then
                'Perform an int skip on the loan ac 
                AcNo = dblAcNo
                Me.BranchCode = lgBranchId
                CurrencyCode = gAcCurrency(dblAcNo)
                Me.TrnDate = vrWorkDate
                ' The first leg takes the opposite nature to the second leg at the bottom, so the
                ' two rows balance.
                Me.CrDr = IIf(crDrFlag = 1, EnumClass.TransactionNatureEnum.DEBIT, EnumClass.TransactionNatureEnum.CREDIT)
                Me.TrnType = EnumClass.TransactionTypeEnum.INTEREST_SKIPING_AMOUNT
                Me.Amount = Math.Abs(crTrnAmt)
                Me.OperatorID = lgOpr
                Me.EntryNode = lgEntryNode
                Me.TrnProcessType = EnumClass.TransProcessEnum.DEALING
                'For softloan and CC account Int skip is done in Principle head
                'For HP Loan Int Skip is done in Interest Head
                If (intLoanInd = CBS.Enums.EnumClass.LoanTypeEnum.SOFT_LOAN) Then
                    Me.VoucherType = EnumClass.VoucherTypesEnum.ROI_PRINCIPAL
                    Me.Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0389"), lgOrgRecNo, CDate(vrOrgTrnDate).ToString("dd/MMM/yyyy"))
                ElseIf (intLoanInd = CBS.Enums.EnumClass.LoanTypeEnum.CC_ACCOUNT) Then
                    Me.VoucherType = EnumClass.VoucherTypesEnum.BAI_PRINCIPAL
                    Me.Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0390"), lgOrgRecNo, CDate(vrOrgTrnDate).ToString("dd/MMM/yyyy"))
                ElseIf (intLoanInd = CBS.Enums.EnumClass.LoanTypeEnum.HP_LOAN) Then
                    Me.VoucherType = EnumClass.VoucherTypesEnum.HP_PRINCIPAL
                    Me.Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0391"), lgOrgRecNo, CDate(vrOrgTrnDate).ToString("dd/MMM/yyyy"))
                End If
                Me.VoucherTakenFrom = EnumClass.ModuleTypesEnum.TERM_LOANS
                Me.ChequeDate = vrWorkDate
                booRetVal = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                If booRetVal = True Then
                    'Notify the insertion success
                    LgTrnScroll = Me.TrnAuto 'Store scroll no and reuse the member variable
                    lgTrnAuto = ScrollID
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0384"), Me.TrnAuto))
                Else
                    MarkLoanInt_Pen_ChgReversal = False
                    RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0357")) 'Error in transaction
                    Exit Function
                End If

                'Mark the special transaction table
                With MySplTrnObj
                    ' The field order is fixed and separated by Chr(28): original date, repayment
                    ' number, absolute amount, then due principal, charges, penal and interest.
                    ' For example, repayment 12 reversed for -250 stores 12 and 250 as the second
                    ' and third fields.
                    .Particulars = vrOrgTrnDate & Chr(28) & lgOrgRecNo & Chr(28) & _
                                    Math.Abs(crTrnAmt) & Chr(28) & objRep.DuePrinciple & _
                                    Chr(28) & objRep.DueCharges & Chr(28) & _
                                    objRep.DuePenal & Chr(28) & objRep.DueInterest
                    .ScrollID = ScrollID
                    .Status = EnumClass.TransactionStatusEnum.Reversed
                End With
                UpdateSpecialTransaction(EnumClass.DataUpdateEnum.Insert)

                If (loanAcno > 0) Then
                    ' TrnAuto is cleared so the second leg does not carry the first leg's number,
                    ' which is already saved in LgTrnScroll.
                    TrnAuto = 0
                    'Post the other half of the transaction
                    AcNo = loanAcno
                    ' Every property the second leg relies on is set again here, because the
                    ' object still holds the first leg's values.
                    Me.BranchCode = lgBranchId
                    CurrencyCode = gAcCurrency(loanAcno)
                    Me.TrnDate = vrWorkDate
                    Me.VoucherType = EnumClass.VoucherTypesEnum.TransferVoucher
                    Me.VoucherTakenFrom = EnumClass.ModuleTypesEnum.TERM_LOANS
                    Me.CrDr = IIf(crDrFlag = 1, EnumClass.TransactionNatureEnum.CREDIT, EnumClass.TransactionNatureEnum.DEBIT)
                    Me.Amount = Math.Abs(crTrnAmt)
                    Me.ScrollID = lgTrnAuto
                    Me.ChequeDate = vrWorkDate
                    Me.TrnProcessType = EnumClass.TransProcessEnum.DEALING
                    If intLoanInd = 1 Then
                        Me.Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0392"), LgTrnScroll)
                    ElseIf intLoanInd = 2 Then
                        Me.Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0393"), LgTrnScroll)
                    ElseIf intLoanInd = 3 Then
                        Me.Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0394"), LgTrnScroll)
                    End If

                    booRetVal = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    ' From here booRetVal holds only the second leg's result. That result decides
                    ' the status update below and the return value.
                    If booRetVal = True Then
                        'Notify the success
                        RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0395"), TrnAuto))
                        RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0359"), lgTrnAuto)) 'Transaction Reversed
                    End If
                End If

                ' The repayment row is flagged Reversed only after the balancing leg has been
                ' posted.
                If booRetVal = True Then
                    'Mark the loan detail table for the given rep no and date
                    objRep.Status = EnumClass.TransactionStatusEnum.Reversed
                    objRep.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                End If
            End If
            MarkLoanInt_Pen_ChgReversal = booRetVal
            objRep = Nothing
            bankAc = Nothing
            'Create the special tran row with particulars field contains repaydet
            'bTrnSpl with narration,all four ams for the rep no and date can be stored with a scroll no
            'this value will be used while reinserting the special trans on confirmation
            '--Mark the loan detail status to reversal 

        Catch ex As Exception
            ' Every exception is rethrown wrapped with this method's name, so callers never
            ' receive a raw exception from here.
            Throw LANVOVEXError(ex, "MarkLoanInt_Pen_ChgReversal", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Dt:19/06/2005
    ''' Comm:In the previous,the ac no updated in transaction table for VT 33 is the loan ac
    '''      This is incorrect as the first leg of the transaction is done in PL account for the 
    '''      same amount
    '''      Now changed to convey separate voucher types used.Value type is included in the paticulars field
    ''' </summary>
    ''' <param name="intLoanInd">1-Softloan,2-HPLoan,3-Hypo Loan,4-CC Loan</param>
    ''' <param name="lgBranchId">branch id</param>
    ''' <param name="dblAcNo">Loan Ac No</param>
    ''' <param name="lgOrgRecNo">rep no</param>
    ''' <param name="vrOrgTrnDate">Value days of the rep nop</param>
    ''' <param name="crTrnAmt">tran amt</param>
    ''' <param name="lgOpr">Opr code</param>
    ''' <param name="lgEntryNode">Terminal id</param>
    Public Function MarkLoanIntReversal_forRecvPay(ByVal intLoanInd As Short, ByVal lgBranchId As Integer, ByVal dblAcNo As Double, _
                    ByVal lgOrgRecNo As Integer, ByVal vrOrgTrnDate As Object, ByVal crTrnAmt As Decimal, _
                    ByVal lgOpr As Integer, ByVal lgEntryNode As Integer, ByVal lgSpr As Integer, ByVal lgAuthoNode As Integer) As Boolean
        '-- To update the special transaction table to mark int is reversed for the given rep no

        ' to :1.Pass a value trn in loan Ac, on loan ac type1
        ' ie drn int receivable GL and crn int u/c interest for amt,acno ,valuedate
        '    2.Rectify spl tran table and paid loan det table by resetting the status
        '    3.Reinsert spl tran with status1, create second part of trnscn
        '        ie to la ac int paid on loan ac+ interest u/c int an GL tran


        Dim objRep As New bTrnLoanDetails 'Data Contract of Loan details
        ' Reverses interest for receivable and payable accounts. The receivable GL account is
        ' debited, the loan account gets an interest-paid row, and the interest paid account is
        ' credited. All rows are posted as authorised and system generated.
        Dim intPaidAcno As Double
        Dim vrWorkDate As Object
        Dim crDrFlag As Short
        Dim bankAc As New bAccountType
        Dim NoErr As Boolean
        Dim LiIntUcAcno As Double
        Dim LgTrnScroll As Integer
        Dim lgTrnAuto As Integer

        Try
            objRep = New bTrnLoanDetails
            MySplTrnObj = New bTrnSpl 'update the spl tran table to mark it reversed
            bankAc = New bAccountType

            ' If the account type record is not found, both GL numbers stay 0. In that case the
            ' credit leg to the interest paid account is skipped below.
            If (bankAc.GetRecord(Me(dblAcNo), gAcCurrency(dblAcNo))) Then
                'NOTE:For the first part of trns the int pay a/c and int u/c on a/c is used
                'for the second part the int paid and u/c entry is got from loan det table
                intPaidAcno = bankAc.InterestPaidAccount
                LiIntUcAcno = bankAc.InterestReceivableGLAcno
            End If
            vrWorkDate = FetchWorkingDate(lgBranchId)
            MarkLoanIntReversal_forRecvPay = True

            If (crTrnAmt < 0) Then
                crDrFlag = 1 ' cr tran amt represent as -ve value in case of cross entry
            Else
                crDrFlag = 0 'Amount passed is a positive value always
            End If

            '-- Post the reversal entries of heads for the given rep no & gen trandate
            AcNo = LiIntUcAcno
            BranchCode = lgBranchId
            TrnDate = vrWorkDate
            CrDr = CBS.Enums.EnumClass.TransactionNatureEnum.DEBIT
            TrnType = CBS.Enums.EnumClass.TransactionTypeEnum.INTEREST_SKIPING_AMOUNT

            Amount = Math.Abs(crTrnAmt)
            OperatorID = lgOpr
            EntryNode = lgEntryNode
            ' Unlike the other two methods, these rows go in as AUTHORISATION, carrying the
            ' supervisor and authorisation node.
            TrnProcessType = CBS.Enums.EnumClass.TransProcessEnum.AUTHORISATION
            Supervisor = lgSpr
            AuthorisationNode = lgAuthoNode
            Authorised = CBS.Enums.EnumClass.AuthorisedEnum.Authorised
            SystemGenerated = CBS.Enums.EnumClass.SystemGeneratedEnum.SystemGenerated

            ' Codes here follow this method's own numbering: 1 and 4 share the soft and CC flow, 2
            ' is BAI and 3 is HP. Any other value keeps the VoucherType and Particulars already on
            ' the object.
            If (intLoanInd = 1 Or intLoanInd = 4) Then 'Soft loan or CC loan--same flow
                Me.VoucherType = CBS.Enums.EnumClass.VoucherTypesEnum.TransferVoucher
                'Store rep no and value days in the particulars field
                'Now store scroll nos for trsn1 and trsn2 in the paticulars field

                Me.Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0389"), lgOrgRecNo, CDate(vrOrgTrnDate).ToString("dd/MMM/yyyy")) & " for A/c " & CStr(dblAcNo)
            ElseIf (intLoanInd = 2) Then
                Me.VoucherType = CBS.Enums.EnumClass.VoucherTypesEnum.BAI_PRINCIPAL
                Me.Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0390"), lgOrgRecNo, CDate(vrOrgTrnDate).ToString("dd/MMM/yyyy"))
            ElseIf (intLoanInd = 3) Then
                Me.VoucherType = CBS.Enums.EnumClass.VoucherTypesEnum.HP_PRINCIPAL
                Me.Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0391"), lgOrgRecNo, CDate(vrOrgTrnDate).ToString("dd/MMM/yyyy"))
            End If
            Me.VoucherTakenFrom = CBS.Enums.EnumClass.ModuleTypesEnum.TERM_LOANS
            Me.ChequeDate = vrWorkDate
            NoErr = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
            If NoErr = True Then
                'Notify the insertion success
                LgTrnScroll = Me.TrnAuto 'Store scroll no and reuse the member variable
                lgTrnAuto = ScrollID

                RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0384"), TrnAuto))
            Else
                MarkLoanIntReversal_forRecvPay = False
                RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0357")) 'Error in transaction
                Exit Function
            End If

            '---Insert records 1) int ac paid for the loan ac debit    crn=loan ac
            '                 2) Interest received on Loan Ac credit        crn= loan ac
            AcNo = dblAcNo
            BranchCode = lgBranchId
            TrnDate = vrWorkDate
            VoucherType = CBS.Enums.EnumClass.VoucherTypesEnum.ROI_PRINCIPAL
            CrDr = CBS.Enums.EnumClass.TransactionNatureEnum.DEBIT
            TrnType = CBS.Enums.EnumClass.TransactionTypeEnum.INTEREST_PAID_AMOUNT
            Authorised = CBS.Enums.EnumClass.AuthorisedEnum.Authorised
            SystemGenerated = CBS.Enums.EnumClass.SystemGeneratedEnum.SystemGenerated
            TrnProcessType = CBS.Enums.EnumClass.TransProcessEnum.AUTHORISATION


            NoErr = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
            If NoErr = True Then
                'Notify the insertion success
                LgTrnScroll = Me.TrnAuto 'Store scroll no and reuse the member variable
                lgTrnAuto = ScrollID
                RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0384"), TrnAuto))
            Else
                MarkLoanIntReversal_forRecvPay = False
                RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0357")) 'Error in transaction
                Exit Function
            End If


            '-- Mark the update in spl tran table in VO part
            With MySplTrnObj
                .Particulars = vrOrgTrnDate & Chr(28) & lgOrgRecNo & Chr(28) & _
                                Math.Abs(crTrnAmt) & Chr(28) & objRep.DuePrinciple & _
                                Chr(28) & objRep.DueCharges & Chr(28) & _
                                objRep.DuePenal & Chr(28) & objRep.DueInterest
                .ScrollID = ScrollID

                .Status = EnumClass.TransactionStatusEnum.Reversed
            End With
            UpdateSpecialTransaction(EnumClass.DataUpdateEnum.Insert)

            '----Reinsert the record with type  -type 1
            ' with status (spl tran table)-1

            TrnType = CBS.Enums.EnumClass.TransactionTypeEnum.INTEREST_SKIPING_AMOUNT 'type1

            ' The credit leg is posted only when an interest paid account was found.
            If (intPaidAcno > 0) Then
                TrnAuto = 0
                'Post the other half of the transaction
                AcNo = intPaidAcno
                BranchCode = lgBranchId
                TrnDate = vrWorkDate 'System proeccing date first then working date
                VoucherType = EnumClass.VoucherTypesEnum.TransferVoucher
                VoucherTakenFrom = EnumClass.ModuleTypesEnum.TERM_LOANS
                CrDr = EnumClass.TransactionNatureEnum.CREDIT
                Amount = Math.Abs(crTrnAmt)
                ScrollID = lgTrnAuto
                ChequeDate = vrWorkDate
                TrnProcessType = CBS.Enums.EnumClass.TransProcessEnum.AUTHORISATION
                If (intLoanInd = 1 Or intLoanInd = 4) Then 'Soft loan or CC loan--same flow
                    'Now store scroll nos for trsn1 and trsn2 in the paticulars field

                    Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0392"), LgTrnScroll) & " for A/c " & CStr(dblAcNo)
                ElseIf (intLoanInd = 2) Then
                    Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0393"), LgTrnScroll)
                ElseIf (intLoanInd = 3) Then
                    Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0394"), LgTrnScroll)
                End If
                NoErr = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                If NoErr = True Then
                    'Notify the success
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0395"), TrnAuto))
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0359"), lgTrnAuto)) 'Transaction Reversed
                End If
            End If

            ' The result is that of the last insert attempted. If no interest paid account exists,
            ' that is the loan account row.
            MarkLoanIntReversal_forRecvPay = NoErr
            objRep = Nothing
            bankAc = Nothing
            'Create the special tran row with particulars field contains repaydet
            'bTrnSpl with narration,all four ams for the rep no and date can be stored with a scroll no
            'this value will be used while reinserting the special trans on confirmation

        Catch ex As Exception
            ' Exceptions are wrapped with this method's name and rethrown.
            Throw LANVOVEXError(ex, "MarkLoanIntReversal_forRecvPay", g_modName)
        End Try
    End Function

    Public Function MarkLoanPrincipleReversal(ByVal lgBranchId As Integer, ByVal dblOrgAcno As Double, ByVal dblNewAcno As Double, _
                                    ByVal lgOrgRecNo As Integer, ByVal vrOrgTrnDate As Object, ByVal crTrnAmt As Decimal, _
                                    ByVal lgOpr As Integer, ByVal lgEntryNode As Integer) As Boolean
        'To update the special trans table to mark principle is reversed for the given rep no.
        '---1)- reverse the disburse a/c   -dr new a/c  2) Reset the repay det status
        '---3)-reinsert disburse record as type 1 -cr the disburse a/c-   -0
        '----4) insert another record as type0 -dr the disburse a/c    (crn a/c is the loan ac)on the date of transaction

        Dim objRep As New bTrnLoanDetails
        ' Reverses a principal disbursement. The original loan account is debited, the new account
        ' is credited, both legs are logged in the special transaction table, and the repayment is
        ' marked Reversed.
        Dim vrWorkDate As Object
        Dim booRetVal As Boolean

        Try
            objRep = New bTrnLoanDetails
            MySplTrnObj = New bTrnSpl 'update the spl tran table to mark it reversed

            vrWorkDate = FetchWorkingDate(lgBranchId)

            ' Returns False with the message ending in "|" before any posting when the original
            ' account cannot cover crTrnAmt.
            If (IsDisbAmountAvail(dblOrgAcno, crTrnAmt) = False) Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0396") & "|"
                Exit Function
            End If

            ' isValidLoanDisbAmount takes no arguments, so it works from the AcNo, TrnDate and
            ' Amount set just above. These must be assigned before the call.
            AcNo = dblNewAcno
            Me.TrnDate = vrWorkDate
            ' In this method crTrnAmt is posted as passed, with no sign handling. The original
            ' account is always debited and the new account always credited.
            Me.Amount = crTrnAmt
            'Fetch the valid disb amount
            If isValidLoanDisbAmount() = False Then
                'Message has already been thrown
                MarkLoanPrincipleReversal = False
                Exit Function
            End If

            ' After this point the flag only turns False, when the repayment record is not found or
            ' at either failed insert. Both inserts must succeed before the repayment status changes.
            MarkLoanPrincipleReversal = True
            ' Get the original amount and value days of the given reno which has to be reversed
            If (objRep.GetRecord(vrOrgTrnDate, lgOrgRecNo, lgBranchId) = True) Then
                ''====================================Dt:28/03/2013============================================================================================
                ''In some cases people will make mistake and amount will be more than disbursement amount. Edit chcek is not avilable in Reversal form
                ''Now ignore the process of gross pricinciple reversal
                ''====================================Dt:28/03/2013============================================================================================
                '' 1) Rev. the disb a/c -cr real a/c crn a/c is orginal loan Ac
                '' 2) Reset the rep det table to success
                '' 3) reinsert a disb record for vt31  -Dr real loan A/c crn the loan a/c number
                '' 4) insert another record vt 33-cr loan A/c -Dr newly disbursed loan A/c
                AcNo = dblOrgAcno
                Me.BranchCode = lgBranchId
                Me.TrnDate = vrWorkDate
                Me.CrDr = CBS.Enums.EnumClass.TransactionNatureEnum.DEBIT
                Me.TrnType = CBS.Enums.EnumClass.TransactionTypeEnum.INTEREST_SKIPING_AMOUNT
                Me.Amount = crTrnAmt
                Me.OperatorID = lgOpr
                Me.EntryNode = lgEntryNode
                Me.VoucherType = CBS.Enums.EnumClass.VoucherTypesEnum.PRINCIPAL_DISBURSEMENT
                Me.VoucherTakenFrom = CBS.Enums.EnumClass.ModuleTypesEnum.TERM_LOANS
                'Store rep no and value days in the particulars field
                Me.Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0397"), lgOrgRecNo) & "|"
                Me.ChequeDate = vrWorkDate
                Me.TrnProcessType = CBS.Enums.EnumClass.TransProcessEnum.DEALING
                booRetVal = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                If booRetVal = True Then
                    'Notify the insertion success
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0384"), TrnAuto))
                Else
                    MarkLoanPrincipleReversal = False
                    RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0357")) 'Error in transaction
                    Exit Function
                End If

                '-- Mark the update in spl tran table in VO part
                With MySplTrnObj
                    ' This log uses the received amounts, not the due amounts that the interest
                    ' reversals store. The field order and Chr(28) separator are the same.
                    .Particulars = vrOrgTrnDate & Chr(28) & lgOrgRecNo & Chr(28) & _
                                    crTrnAmt & Chr(28) & objRep.RecPrinciple & _
                                    Chr(28) & objRep.RecCharges & Chr(28) & _
                                    objRep.RecPenal & Chr(28) & objRep.RecInterest
                    .Status = EnumClass.TransactionStatusEnum.Reversed
                    .ScrollID = ScrollID
                End With
                UpdateSpecialTransaction(EnumClass.DataUpdateEnum.Insert)

                'cr the newly disburse loan acno and dr the original disb. ac. number
                TrnAuto = 0
                AcNo = dblNewAcno
                Me.Amount = crTrnAmt
                Me.CrDr = EnumClass.TransactionNatureEnum.CREDIT
                Me.VoucherType = CBS.Enums.EnumClass.VoucherTypesEnum.DISBURSEMENT_CHARGES
                Me.Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0398"), lgOrgRecNo, dblOrgAcno)
                Me.TrnProcessType = EnumClass.TransProcessEnum.DEALING
                booRetVal = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                'Raise the insertion success
                If booRetVal = True Then
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0387"), TrnAuto))
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0359"), ScrollID)) 'Transaction Reversed

                    'Mark the update in spl tran table in VO part
                    With MySplTrnObj
                        ' A second special row is written for the credit leg, with the same
                        ' particulars and the ScrollID current after that insert.
                        .Particulars = vrOrgTrnDate & Chr(28) & lgOrgRecNo & Chr(28) & _
                                        crTrnAmt & Chr(28) & objRep.RecPrinciple & _
                                        Chr(28) & objRep.RecCharges & Chr(28) & _
                                        objRep.RecPenal & Chr(28) & objRep.RecInterest
                        .Status = EnumClass.TransactionStatusEnum.Reversed
                        .ScrollID = ScrollID
                    End With
                    UpdateSpecialTransaction(EnumClass.DataUpdateEnum.Insert)
                Else
                    MarkLoanPrincipleReversal = False
                    RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0357")) 'Error in transaction
                End If

                'Mark the loan detail table
                If (MarkLoanPrincipleReversal = True) Then
                    objRep.Status = EnumClass.TransactionStatusEnum.Reversed
                    objRep.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                End If
            Else
                MarkLoanPrincipleReversal = False
            End If  'If (objRep.GetRecord(vrOrgTrnDate, lgOrgRecNo, lgBranchId) = True) Then
            'Create the special tran row with particulars field contains repaydet
            'bTrnSpl with narration,all four ams for the rep no and date can be stored with a scroll no
            'this value will be used while reinserting the special trans on confirmation
            'mark the rep det table as rev


        Catch ex As Exception
            ' Exceptions are wrapped with this method's name and rethrown.
            Throw LANVOVEXError(ex, "MarkLoanPrincipleReversal", g_modName)
        End Try
    End Function
#End Region

End Class
