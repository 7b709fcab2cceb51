' Holds three parts of the shared banking business layer. The first tests whether a date is the
' first day of a quarter. The second turns one remitted transaction into four system-generated,
' pre-authorised head-office voucher rows. The other two calculate and post debit and penal
' interest for a single loan or overdraft account up to the day before the working date. The
' remittance routine reads branch remittance parameters and branch head-office accounts, then
' reuses one transaction object for all four inserts. The interest routines pass one account
' number as both ends of every range, so the range-based calculators and the applier act on that
' account alone.
#Region "Imports"

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Presentation

#End Region

Partial Public Class BusinessCommon

#Region "Functions/SubRoutines"

    ''' <summary>
    ''' Reads only the day and month of the date, so neither the year nor the time of day changes
    ''' the result; 1 July of any year returns True.
    ''' </summary>
    Protected Function IsQuarterStartDate(ByVal dtTrndate As Date) As Boolean

        Try

            Dim bytDay As Byte = CByte(dtTrndate.Day)
            Dim bytMonth As Byte = CByte(dtTrndate.Month)

            ' And binds tighter than Or, so this is four day-and-month pairs: true only on 1
            ' January, 1 April, 1 July and 1 October. Any other day, including 1 March,
            ' gives false.
            If bytDay = 1 And bytMonth = 1 Or bytDay = 1 And bytMonth = 4 Or bytDay = 1 And bytMonth = 7 Or bytDay = 1 And bytMonth = 10 Then
                Return True
            End If

            Return False

        Catch ex As Exception

            Throw LANVOVEXError(ex, "IsQuarterEndDate", "BusinessCommon")

        End Try

    End Function


#Region "Generate Remittance Payble Voucher"

    ''' <summary>
    ''' Returns True only after all four voucher rows are inserted. False means one of three things:
    ''' the remittance branch is not on core banking (no error text added), no GL payable account
    ''' was found, or an insert failed. strError and strMsg are ByRef accumulators with pipe
    ''' separators. pObjDailyTrn is late-bound, so RemitDetails, VoucherType, BranchCode, AcNo,
    ''' Amount and its other members are resolved only at run time.
    ''' </summary>
    Public Function GenerateRemitPaybleVoucher(ByVal pObjDailyTrn As Object, ByVal intOpr As Integer, ByVal dblTrnAuto As Double, ByRef strError As String, ByRef strMsg As String) As Boolean


        Dim dblGLPayableAcno As Double
        Dim dblHOIntraBank As Double
        Dim dblIntraPayable As Double
        Dim intHOIntraBranchCode As Integer
        Dim clsBranchRemitCtrl As dRemitBrParameters
        Dim objDailyTrn As bDailyTransactions

        Try

            Dim Ldr As New dBranchMaster

            ' A zero core-banking status for the remittance branch ends the method before any
            ' lookup or posting, leaving strError and strMsg untouched.
            If Ldr.GetBranchCoreBankingStatus(pObjDailyTrn.RemitDetails.RemBranchCode) = 0 Then Return False

            clsBranchRemitCtrl = New dRemitBrParameters

            With clsBranchRemitCtrl

                'Choose the GL Payable for voucher based on remittance instr.
                Select Case pObjDailyTrn.VoucherType
                    ' Only the credit voucher, received cheque and received draft types pick an
                    ' account. Any other type, including a receipt voucher, leaves
                    ' dblGLPayableAcno at 0 and is stopped by the check below.
                    Case EnumClass.VoucherTypesEnum.CreditVoucher, EnumClass.VoucherTypesEnum.ReceiptVoucher, EnumClass.VoucherTypesEnum.ReceivedCheque, EnumClass.VoucherTypesEnum.ReceivedDraft
                        If pObjDailyTrn.VoucherType = EnumClass.VoucherTypesEnum.CreditVoucher Then
                            dblGLPayableAcno = .GetGlPayableAcno(pObjDailyTrn.BranchCode, EnumClass.RemittanceParam.CashPayable, pObjDailyTrn.AcNo)

                        ElseIf pObjDailyTrn.VoucherType = EnumClass.VoucherTypesEnum.ReceivedCheque Then

                            dblGLPayableAcno = .GetGlPayableAcno(pObjDailyTrn.BranchCode, EnumClass.RemittanceParam.ClearingPayable, pObjDailyTrn.AcNo)

                        ElseIf pObjDailyTrn.VoucherType = EnumClass.VoucherTypesEnum.ReceivedDraft Then

                            dblGLPayableAcno = .GetGlPayableAcno(pObjDailyTrn.BranchCode, EnumClass.RemittanceParam.DraftPayable, pObjDailyTrn.AcNo)

                        End If

                End Select

            End With

            ' Zero is the not-found value for the GL payable lookup; the text is appended with a
            ' pipe so several errors can share one string.
            If dblGLPayableAcno = 0 Then

                strError = strError & "GL Payable A/c not found in Branch Remmit Control|"

                Return False

            End If

            Dim clsBr As New dBranchHOAccounts

            ' The three locals passed here are the only source of the head-office branch code and
            ' the two accounts used in the third and fourth postings, and they are not checked for
            ' zero.
            clsBr.GetBranchHOAccount(CInt(pObjDailyTrn.BranchCode), CInt(pObjDailyTrn.RemitDetails.RemBranchCode), dblIntraPayable, dblHOIntraBank, intHOIntraBranchCode)

            clsBr = Nothing

            ' One transaction object carries all four rows. Fields set before the first insert
            ' carry over: amount, particulars, scroll, batch, operator, authorisation and status
            ' flags. Each later step changes only branch, account, transaction type and
            ' debit/credit side.
            objDailyTrn = New bDailyTransactions


            With objDailyTrn


                'Debit the Credit HeadOffice Control of Remittance Branch
                .BranchCode = pObjDailyTrn.RemitDetails.RemBranchCode
                .TrnType = EnumClass.TransactionTypeEnum.HO
                ' The debit goes to the head-office control account of the remittance branch,
                ' looked up by that branch code alone.
                .AcNo = New dBranchHOAccounts().GetHoAcForinterbranch(pObjDailyTrn.RemitDetails.RemBranchCode)


                .Amount = pObjDailyTrn.Amount
                .CrDr = EnumClass.TransactionNatureEnum.Debit
                ' TransactionCode holds the originating branch code, tying each system row back to
                ' the branch that raised the remittance.
                .TransactionCode = pObjDailyTrn.BranchCode
                ' Example: particulars "DD issue" with dblTrnAuto 1045 give "DD issue,against
                ' Trans# 1045".
                .Particulars = pObjDailyTrn.Particulars & ",against Trans# " & dblTrnAuto
                .VoucherType = EnumClass.VoucherTypesEnum.Voucher
                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.Vouchers
                .TDBatchNumber = pObjDailyTrn.TDBatchNumber
                .ScrollID = pObjDailyTrn.ScrollID
                .Authorised = 1
                .TrnProcessType = EnumClass.TransProcessEnum.Remittance
                .Status = 0
                .SystemGenerated = 1
                .AuthorisationNode = pObjDailyTrn.EntryNode
                .AuthorisationTime = Now
                .EntryTime = Now
                .EntryNode = pObjDailyTrn.EntryNode
                .Supervisor = intOpr
                .OperatorID = intOpr


                ' On a failed insert strError is overwritten rather than appended, and rows
                ' already inserted by earlier steps are not undone in this method.
                If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) = False Then

                    strError = "Error While Insert Voucher"
                    Return False

                Else

                    ' Formatted with the row's TrnAuto and amount; after a full run strMsg has
                    ' gained four such entries, each ending with a pipe.
                    strMsg = strMsg & String.Format(.GetBusinessMessage(BusinessResource.TransResource, "Trn0503"), .TrnAuto, .Amount) & "|"

                End If


                'Credit the GL A/C Debited in the Remitting Branch
                .BranchCode = pObjDailyTrn.RemitDetails.RemBranchCode
                ' The second row credits, in the same remittance branch and for the same amount,
                ' the GL payable account chosen from the voucher type.
                .AcNo = dblGLPayableAcno
                .TrnType = EnumClass.TransactionTypeEnum.HO
                .CrDr = EnumClass.TransactionNatureEnum.Credit
                If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) = False Then

                    strError = "Error While Insert Voucher"
                    Return False

                Else
                    strMsg = strMsg & String.Format(.GetBusinessMessage(BusinessResource.TransResource, "Trn0503"), .TrnAuto, .Amount) & "|"


                End If

                'Debit the L.G Intersol Payable Account in the HeadOffice
                .BranchCode = intHOIntraBranchCode
                ' The third and fourth rows move to the head-office branch returned by
                ' GetBranchHOAccount: a debit to the intra payable account, then a credit to the
                ' head-office intra bank account. Each of the two branches thus gets one debit and
                ' one credit of equal amount.
                .TrnType = EnumClass.TransactionTypeEnum.HO
                .CrDr = EnumClass.TransactionNatureEnum.Debit
                .AcNo = dblIntraPayable
                If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) = False Then

                    strError = "Error While Insert Voucher"
                    Return False

                Else

                    strMsg = strMsg & String.Format(.GetBusinessMessage(BusinessResource.TransResource, "Trn0503"), .TrnAuto, .Amount) & "|"

                End If

                'Credit the L.G HeadOffice Control Account in the HeadOffice
                .BranchCode = intHOIntraBranchCode
                .TrnType = EnumClass.TransactionTypeEnum.HO
                .CrDr = EnumClass.TransactionNatureEnum.Credit
                .AcNo = dblHOIntraBank
                If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) = False Then

                    strError = "Error While Insert Voucher"
                    Return False

                Else

                    strMsg = strMsg & String.Format(.GetBusinessMessage(BusinessResource.TransResource, "Trn0503"), .TrnAuto, .Amount) & "|"

                End If

                ' Returning inside the Try still runs the Finally block, which releases both
                ' objects.
                Return True

            End With

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GenerateRemitPaybleVoucher", "BusinessCommon")

        Finally

            clsBranchRemitCtrl = Nothing
            objDailyTrn = Nothing

        End Try


    End Function


    ''' <summary>
    ''' Computes debit and penal interest for one account into the ByRef outputs. When blnIntApply
    ''' is True it then posts with an apply date of the day before dtWorkingDate. Only loan and
    ''' overdraft base types are calculated; for any other base type the outputs keep the caller's
    ''' values, yet the posting step still runs.
    ''' </summary>
    Public Sub ApplyDebitInterestTillDate(ByVal dblAcno As Double, ByVal bytBaseType As Byte, ByVal dtWorkingDate As Date, ByRef decDebitInterest As Decimal, ByRef decPenalInterest As Decimal, Optional ByVal intOprId As Integer = 0, Optional ByVal intEntryNode As Integer = 0, Optional ByVal blnIntApply As Boolean = True, Optional ByVal dblTDbatchnumber As Double = 0, Optional ByVal dblscrollId As Double = 0, Optional ByVal IsForAcClose As Short = 0, Optional ByVal blnPenalapply As Boolean = False, Optional ByVal IsForNPAProj As Boolean = False)

        Dim objIntApply As New bIntApply
        Dim ObjAccounts As dAccounts
        Dim objCCODIntCal As New bCCODIntCal
        Dim objLoanIntCal As bLoanIntCal
        Dim drLoan As Data.DataRow
        Dim drAdvInt As Data.DataRow
        Dim bytProductNature As Byte
        Dim shtNoOfDaysComputed As Short
        Dim dtininterest As Object


        Try

            If bytBaseType = EnumClass.BaseTypeEnum.LoanAccounts Then

                objLoanIntCal = New bLoanIntCal

                With objLoanIntCal

                    ' Calculation ends the day before the working date. For a working date of 15
                    ' March, EndDate and UserEndDate become 14 March unless the rules below move
                    ' them.
                    .EndDate = DateAdd(DateInterval.Day, -1, dtWorkingDate)
                    .EndNo = dblAcno
                    .AllowPrinting = 0
                    .UserEndDate = DateAdd(DateInterval.Day, -1, dtWorkingDate)
                    ' The product nature comes from getBankNature, not from this account, and is
                    ' compared with the term-loan value in both branches below.
                    bytProductNature = getBankNature()

                    If IsForAcClose = 1 Then
                        Dim objLAccTP As New dLoanAccountTypePara
                        ObjAccounts = New dAccounts
                        dtininterest = ObjAccounts.GetAcOpeningDate(dblAcno)

                        shtNoOfDaysComputed = objLAccTP.DRIntPeriod(Me.gAccountType(dblAcno), Me.gAcCurrency(dblAcno))

                        ' A zero period from the parameter table is raised to 1, so the comparison
                        ' below always has a positive window.
                        If shtNoOfDaysComputed = 0 Then shtNoOfDaysComputed = 1

                        If objLAccTP.IsGoldMaxplus(Me.gAccountType(dblAcno), Me.gAcCurrency(dblAcno)) Then

                            If bytProductNature = EnumClass.AccountTypeEnum.TermLoan Then
                                ' For a gold product at a term-loan bank, an account younger than
                                ' the period is charged for the whole first period. Example:
                                ' opened 1 March, period 30 days, working date 10 March gives 9 <
                                ' 30, so UserEndDate becomes 30 March (1 March plus 29) and
                                ' EndDate becomes 1 March.
                                If DateDiff(DateInterval.Day, CDate(dtininterest), dtWorkingDate) < shtNoOfDaysComputed Then
                                    .UserEndDate = DateAdd(DateInterval.Day, shtNoOfDaysComputed - 1, CDate(dtininterest))
                                    .EndDate = CDate(dtininterest)
                                End If
                            End If
                        End If

                        objLAccTP = Nothing
                        ObjAccounts = Nothing

                    ElseIf bytProductNature = EnumClass.AccountTypeEnum.TermLoan Then

                        ObjAccounts = New dAccounts

                        dtininterest = ObjAccounts.GetAcOpeningDate(dblAcno)

                        ' Outside account closing, a term-loan account opened exactly one day
                        ' before the working date has UserEndDate moved to the working date
                        ' itself. Any other age keeps the day-before end date.
                        If DateDiff(DateInterval.Day, CDate(dtininterest), dtWorkingDate) = 1 Then

                            .UserEndDate = CDate(dtWorkingDate)

                        End If
                    End If

                    .UserEndNo = dblAcno
                    ' Loans start the user range on the working date, while the overdraft branch
                    ' below starts it on the day before.
                    .UserStartDate = dtWorkingDate
                    .UserStartNo = dblAcno
                    ' NPA projection runs with PartyEffect 0; a normal run uses 1.
                    If IsForNPAProj Then
                        .PartyEffect = 0
                    Else
                        .PartyEffect = 1
                    End If
                    .PrintCombinedInt = 0
                    .CreateProdTable = 0
                    .ChkValueDate = False
                    .AllowPrinting = 0
                    .ChkDebit = 1

                    ' Branch, account number and account type are each passed as both start and
                    ' end of the range, so the row describes this one account.
                    drLoan = .sSetdataRowForLoanInt(dtWorkingDate, Me.gBranchCode(dblAcno), Me.gBranchCode(dblAcno), basGen.GetDoubleValue(dblAcno), basGen.GetDoubleValue(dblAcno), Me.gAccountType(dblAcno), Me.gAccountType(dblAcno), False, False, 1, False)

                    .drLoan = drLoan
                    .fFindLoanInt(dblAcno, False)

                    ' fFindLoanInt must run before these reads; its net debit and penal figures
                    ' are converted with CDec into the ByRef outputs.
                    decDebitInterest = CDec(.NetDrIntCalculated)
                    decPenalInterest = CDec(.NetPnlIntCalculated)

                End With


            ElseIf bytBaseType = EnumClass.BaseTypeEnum.eODAccount Then


                ' A fresh calculator replaces the one created at declaration. Unlike the loan
                ' path, all three dates here are the day before the working date, and the NPA flag
                ' is also passed to the calculator.
                objCCODIntCal = New bCCODIntCal

                With objCCODIntCal
                    .EndDate = DateAdd(DateInterval.Day, -1, dtWorkingDate)
                    .EndNo = dblAcno
                    .AllowPrinting = 0

                    .UserEndDate = DateAdd(DateInterval.Day, -1, dtWorkingDate)
                    .UserEndNo = dblAcno

                    .UserStartDate = DateAdd(DateInterval.Day, -1, dtWorkingDate)
                    .UserStartNo = dblAcno

                    If IsForNPAProj Then
                        .PartyEffect = 0
                        .IsForNPAProj = IsForNPAProj
                    Else
                        .PartyEffect = 1
                    End If

                    .PrintCombinedInt = 0
                    .CreateProdTable = 0
                    .ChkValueDate = False
                    .AllowPrinting = 0
                    .ChkDebit = 1
                    ' The row comes from sSetdataRowForAdvInt with a final argument of 2, against
                    ' 1 in the loan call, but it is still stored in drLoan and run through
                    ' fFindLoanInt.
                    drAdvInt = .sSetdataRowForAdvInt(dtWorkingDate, Me.gBranchCode(dblAcno), Me.gBranchCode(dblAcno), basGen.GetDoubleValue(dblAcno), basGen.GetDoubleValue(dblAcno), Me.gAccountType(dblAcno), Me.gAccountType(dblAcno), False, False, 2)

                    .drLoan = drAdvInt
                    .fFindLoanInt(dblAcno, False)

                    decDebitInterest = CDec(.NetDrIntCalculated)
                    decPenalInterest = CDec(.NetPnlIntCalculated)

                End With
            End If

            ' The posting step is not given decDebitInterest or decPenalInterest; bIntApply works
            ' from its own account range and apply date.
            If blnIntApply Then

                With objIntApply
                    .txtFromBr = Me.gBranchCode(dblAcno)
                    .txtToBr = Me.gBranchCode(dblAcno)
                    .txtFromAcNo = dblAcno
                    .txtToAcNo = dblAcno
                    .ApplyDate = DateAdd(DateInterval.Day, -1, dtWorkingDate)
                    .OperatorID = intOprId
                    .EntryNode = intEntryNode
                    .ConsiderRange = True
                    ' Debit interest is always flagged for posting; penal interest is flagged only
                    ' when blnPenalapply is True.
                    .ChkApplyDrInt = 1
                    .mvarBasetype = bytBaseType
                    .mVarWorkingDate = dtWorkingDate
                    If blnPenalapply = True Then
                        .ChkApplyPnlInt = 1
                    End If
                    .dblTDBatchNumber = dblTDbatchnumber
                    .dblscrollId = dblscrollId
                    ' The account type is given as both ends of the type range, with an empty
                    ' string, False and Date.MinValue for the remaining arguments.
                    .fBrAcTypeWise(Me.gAccountType(dblAcno), Me.gAccountType(dblAcno), "", False, Date.MinValue, Date.MinValue)
                End With

            End If

        Catch ex As Exception

            Throw LANVOVEXError(ex, "ApplyDebitInterestTillDate", "BusinessCommon")

        Finally

            objCCODIntCal = Nothing
            objLoanIntCal = Nothing
            objIntApply = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Posts interest for one account without calculating it first, so decDebitInterest and
    ''' decPenalInterest are never assigned and return whatever the caller passed in. Unlike
    ''' ApplyDebitInterestTillDate, it sets only the penal-interest flag, never the debit flag. It
    ''' does nothing when blnIntApply is False.
    ''' </summary>
    Public Sub ApplyDebitInterestTillDateFORBMA(ByVal dblAcno As Double, ByVal bytBaseType As Byte, ByVal dtWorkingDate As Date, ByRef decDebitInterest As Decimal, ByRef decPenalInterest As Decimal, Optional ByVal intOprId As Integer = 0, Optional ByVal intEntryNode As Integer = 0, Optional ByVal blnIntApply As Boolean = True, Optional ByVal dblTDbatchnumber As Double = 0, Optional ByVal dblscrollId As Double = 0)

        Dim objIntApply As New bIntApply
        Dim objCCODIntCal As New bCCODIntCal
        Dim objLoanIntCal As bLoanIntCal

        Try

            If blnIntApply Then

                ' Uses the same single-account branch and account range, and the same apply date
                ' of the day before the working date, as the posting step in
                ' ApplyDebitInterestTillDate.
                With objIntApply
                    .txtFromBr = Me.gBranchCode(dblAcno)
                    .txtToBr = Me.gBranchCode(dblAcno)
                    .txtFromAcNo = dblAcno
                    .txtToAcNo = dblAcno
                    .ApplyDate = DateAdd(DateInterval.Day, -1, dtWorkingDate)
                    .OperatorID = intOprId
                    .EntryNode = intEntryNode
                    .ConsiderRange = True
                    .ChkApplyPnlInt = 1
                    .dblTDBatchNumber = dblTDbatchnumber
                    .dblscrollId = dblscrollId
                    .mvarBasetype = bytBaseType
                    .mVarWorkingDate = dtWorkingDate
                    .fBrAcTypeWise(Me.gAccountType(dblAcno), Me.gAccountType(dblAcno), "", False, Date.MinValue, Date.MinValue)
                End With

            End If

        Catch ex As Exception

            Throw LANVOVEXError(ex, "ApplyDebitInterestTillDateFORBMA", "BusinessCommon")

        Finally

            objCCODIntCal = Nothing
            objLoanIntCal = Nothing
            objIntApply = Nothing

        End Try

    End Sub
#End Region


#End Region

End Class
