' Posts or releases a list of clearing entries, then builds GL vouchers from per-type totals. It
' also lists an account's booked and pending clearing transactions with readable type and
' authorisation labels, fetches items that can be marked returned, and marks selected entries as
' returned. Return marking loads each entry into the class's own properties with GetRecord and
' updates it. It then posts party debit and charge rows through DailyInsForPartyDrClgAmt_Return
' and related methods, reverses loan, RD or instrument effects by source, inserts an outward
' return row, and posts one GL credit for the total. Class-level state is shared across these
' calls: the per-type total arrays, the transfer batch number, ErrorStr and strEventMsg, with
' progress and failures raised through PostCreditEvent.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Math
Partial Public Class bClearingTransactions
    Inherits BusinessCommon

#Region "Release Clearing"

    ''***************************************************************
    'Purpose: Post Release on Dates Clearing Transaction
    'Accepts: Posting Dr/Cr
    ' And Parameter String; Format " BranchCode^ClearingType^TrnAuto|BranchCode^ClearingType^TrnAuto|..."
    'Returns: True if succeed false for failure
    ''***************************************************************
    Public Function Post_ReleaseIndividualClearing(ByVal Posting_Cr As ClearingPostCreditEnum, ByVal vrPostingTrnLst As Object) As Boolean
        Try

            Dim strPostingTrnLst As Object
            Dim i As Integer
            Dim strPostingdetails As Object
            Dim lngBranch As Integer
            Dim lngTrnAuto As Integer
            Dim vrClearingType As Object
            Dim intCounter As Short

            ' Each entry is "BranchCode^ClearingType^TrnAuto" and the list ends with "|". For
            ' example, "1^2^5|1^2^6|" splits into three elements, the last one empty.
            strPostingTrnLst = Split(vrPostingTrnLst, "|")
            Post_ReleaseIndividualClearing = True

            ' A list with no "|" at all gives UBound 0 and is rejected with Msg0351 before any
            ' state is touched. A single entry must therefore still end with "|".
            If UBound(strPostingTrnLst) < 1 Then
                Post_ReleaseIndividualClearing = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0351")
                Exit Function
            End If


            ' The class-level per-type total arrays, slots 0 to 6, are zeroed so that amounts left
            ' from an earlier call do not reach Generate_GL_Voucher at the end of this one.
            For intCounter = 0 To 6
                vrTotClgTpAmt(intCounter) = 0
                vrTotClgTpChq(intCounter) = 0
            Next intCounter

            ' With the trailing "|" convention, UBound equals the number of real entries. For
            ' "1^2^5|1^2^6|" it is 2.
            lngTotVch = UBound(strPostingTrnLst)
            flgCtrVchPost = 10

            ''***********************************************************************
            ' If post credit else release on dates Clearing Transaction
            ''***********************************************************************
            For i = 0 To UBound(strPostingTrnLst) - 1
                ' The loop stops one short of UBound, which skips the empty element after the
                ' final "|". The parts of each entry are converted implicitly to Integer for
                ' branch and TrnAuto.
                strPostingdetails = Split(strPostingTrnLst(i), "^")
                lngBranch = strPostingdetails(0)
                vrClearingType = strPostingdetails(1)
                lngTrnAuto = strPostingdetails(2)

                ''Post Debit Transaction
                If Posting_Cr = ClearingPostCreditEnum.PostClearing Then
                    ' A failed entry does not stop the loop. The function result becomes False and
                    ' an event names the TrnAuto, and the remaining entries are still processed.
                    If Not PostClearing(lngBranch, vrClearingType, , lngTrnAuto) Then
                        Post_ReleaseIndividualClearing = False
                        strEventMsg = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0352"), lngTrnAuto)
                        RaiseEvent PostCreditEvent(strEventMsg)
                    End If

                ''Release Transaction
                ElseIf Posting_Cr = ClearingPostCreditEnum.ReleaseClearing Then
                    If Not ReleaseClearing(lngBranch, vrClearingType, , lngTrnAuto) Then
                        Post_ReleaseIndividualClearing = False
                        strEventMsg = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0353"), lngTrnAuto)
                        RaiseEvent PostCreditEvent(strEventMsg)
                    End If
                End If

            Next

            'Generate Transaction
            If Posting_Cr = ClearingPostCreditEnum.PostClearing Then
                ' GL vouchers are generated only in post mode, from whatever totals the arrays
                ' hold, even when some entries above failed.
                If Not Generate_GL_Voucher(vrTotClgTpChq, vrTotClgTpAmt) Then
                    Post_ReleaseIndividualClearing = False
                    strEventMsg = ErrorStr & " Error while generating GL Vouchers"
                    strEventMsg = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0354")
                    RaiseEvent PostCreditEvent(strEventMsg)
                End If
            End If

        Catch ex As Exception
            ' Exceptions are wrapped and rethrown rather than turned into a False result, so
            ' callers must handle both.
            Throw LANVOVEXError(ex, "Post_ReleaseIndividualClearing", gModuleName)
        End Try

    End Function


#End Region

#Region "Return Marking"
    '**********************************************************************************
    'Purpose: Get the list of transactions against Acno to be Marked Return.
    'Inputs : Dblacno - Acno,
    'ADODB.Recordset    : 1 for Bookings and 2 for Pending
    'Return : List of transactions for the specified account to be queried.
    '**********************************************************************************
    Public Function GetTransactionListForQry(ByVal dblAcNo As Double, _
                                            ByRef sRetBookingList As DataTable, _
                                            ByRef sRetPendingList As DataTable, _
                                            Optional ByVal returnClgType As Boolean = False, _
                                            Optional ByVal fromDate As Object = Nothing, _
                                            Optional ByVal toDate As Object = Nothing) As Object
        Try
            Dim dRet As New dClearingTransactions

            Dim dt As DataTable
            Dim row As DataRow
            Dim i As Short

            ' Pass 1 fills the bookings table and pass 2 the pending table, as the data layer is
            ' called with i as its list selector.
            For i = 1 To 2
                dt = dRet.GetTransactionListForQry(dblAcNo, i, returnClgType, fromDate, toDate)
                If dt.Rows.Count > 0 Then
                    For Each row In dt.Rows
                        ' Codes 1 to 6 get a description. Any other ClgType leaves clgtypedesc as
                        ' the data layer returned it.
                        Select Case Val(row("ClgType"))
                            Case 1
                                row("clgtypedesc") = "Normal Clearing"
                            Case 2
                                row("clgtypedesc") = "Second Clearing"
                            Case 3
                                row("clgtypedesc") = "High Value"
                            Case 4
                                row("clgtypedesc") = "Instrument"
                            Case 5
                                row("clgtypedesc") = "Special"
                            Case 6
                                row("clgtypedesc") = "Return"
                        End Select
                        ' Only a value of exactly 1 counts as authorised; every other value is
                        ' labelled Un-Authorised.
                        If row("Authorised") = 1 Then
                            row("authodesc") = "Authorised"
                        Else
                            row("authodesc") = "Un-Authorised"
                        End If
                    Next
                    ' An empty result is never assigned, so the matching ByRef table keeps
                    ' whatever the caller passed in.
                    If i = 1 Then
                        sRetBookingList = dt
                    ElseIf i = 2 Then
                        sRetPendingList = dt
                    End If
                End If
            Next
            ' The function's own return value is always Nothing; the results come back only
            ' through the two ByRef tables.
            GetTransactionListForQry = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTransactionListForQry", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' This wrapper and the three below pass straight through to dClearingTransactions and wrap any
    ''' error with LANVOVEXError.
    ''' </summary>
    Public Function GetListToMarkReturn(ByVal iBranchId As Integer, ByVal vrClgDate As Object, ByVal iClgTp As Short, ByVal lgClgBank As Integer, ByVal pChequeNo As Integer) As DataTable
        Dim obj As dClearingTransactions
        Try
            obj = New dClearingTransactions
            GetListToMarkReturn = obj.GetListToMarkReturn(iBranchId, vrClgDate, iClgTp, lgClgBank, pChequeNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkReturn", gModuleName)
        Finally
            ' The reference is cleared in Finally, so it is dropped on both success and error.
            obj = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Takes the same arguments as GetListToMarkReturn but calls the data layer's CTS query.
    ''' </summary>
    Public Function GetListToMarkReturnCTS(ByVal iBranchId As Integer, ByVal vrClgDate As Object, ByVal iClgTp As Short, ByVal lgClgBank As Integer, ByVal pChequeNo As Integer) As DataTable
        Dim obj As dClearingTransactions
        Try
            obj = New dClearingTransactions
            GetListToMarkReturnCTS = obj.GetListToMarkReturnCTS(iBranchId, vrClgDate, iClgTp, lgClgBank, pChequeNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkReturnCTS", gModuleName)
        Finally
            obj = Nothing
        End Try

    End Function
    ''' <summary>
    ''' The group variants take only the branch id, unlike the per-cheque list queries above.
    ''' </summary>
    Public Function GetListToMarkReturnGroupCTS(ByVal iBranchId As Integer) As DataTable
        Dim obj As dClearingTransactions
        Try
            obj = New dClearingTransactions
            GetListToMarkReturnGroupCTS = obj.GetListToMarkReturnGroupCTS(iBranchId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkReturnGroupCTS", gModuleName)
        Finally
            obj = Nothing
        End Try

    End Function
    Public Function GetListToMarkReturnGroup(ByVal iBranchId As Integer) As DataTable
        Dim obj As dClearingTransactions
        Try
            obj = New dClearingTransactions
            GetListToMarkReturnGroup = obj.GetListToMarkReturnGroup(iBranchId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkReturnGroup", gModuleName)
        Finally
            obj = Nothing
        End Try

    End Function
    'Run Time of Return Marking
    Public Function PostReturnMarking(ByVal vrTrnInfo As Object, Optional ByRef lgCrBranchId As Object = Nothing) As Boolean
        Dim vrSelTrnInfo As Object
        Dim vrRecInfo As Object
        Dim lngReturnBranchCode As Integer
        Dim dblReturnAcno As Integer
        Dim lngCtr As Integer
        Dim vrInstInfo As Object
        Dim objChqIssBook As bibc
        Dim objBBookChq As bicc
        Dim objOCCOBCReceive As bOCCOBCReceive
        Dim objRet As bOutwardReturn
        Dim objRunNum As bRunningNumbers
        Dim lngReasonCode As Short
        Dim decTotalAmt As Decimal
        Dim decChargeAmt As Decimal
        Dim strReturnpattern As String
        Dim strReturnSubPattern As String
        Dim dblTempBCCPrtAmt As Double

        Dim flgRetVal As Boolean = True
        PostReturnMarking = True

        '***************************************************************************************************************************************************************
        ' Convert string to Array || Input parameter format
        ' BranchCode^ClgType^Acno^ReasonCode|BranchCode^ClgType^Acno^ReasonCode| ..............
        '***************************************************************************************************************************************************************
        vrSelTrnInfo = Split(vrTrnInfo, "|")
        decTotalAmt = 0
        decChargeAmt = 0
        Try

            Dim vrAddId As Object

            objRunNum = New bRunningNumbers
            objRet = New bOutwardReturn

            ' A single transfer batch number is drawn per call, before any entry is processed, and
            ' kept in the class-level dblTrfBatchNo.
            dblTrfBatchNo = objRunNum.NextNumber(RunningNumbersEnum.TrfBatchNo)
            If Not IsNothing(lgCrBranchId) Then _
                   vrAddId = FetchWorkingDate(Val(lgCrBranchId))

            ' The return pattern and sub-pattern set by the caller are captured before the loop.
            ' They are reassigned after each GetRecord and passed to GetReturnCharges, so every
            ' entry uses the same pattern.
            strReturnpattern = ReturnPattern
            strReturnSubPattern = ReturnSubPattern

            For lngCtr = 0 To UBound(vrSelTrnInfo) - 1
                vrRecInfo = Split(vrSelTrnInfo(lngCtr), "^")
                lngReturnBranchCode = Val(vrRecInfo(0))
                vrInstInfo = vrRecInfo(1)
                dblReturnAcno = Val(vrRecInfo(2))
                lngReasonCode = Val(vrRecInfo(3))
                ' An entry whose record cannot be loaded is skipped entirely. It gets no update,
                ' no outward return row, and no change to the result flag.
                If GetRecord(dblReturnAcno, vrInstInfo, lngReturnBranchCode) Then
                    ReasonCode = lngReasonCode
                    ''Send Instruction to Bank
                    ReturnIndicator = 1
                    ReturnPattern = strReturnpattern
                    ReturnSubPattern = strReturnSubPattern

                    ' Transfer and disbursement vouchers get no charge calculation here, so
                    ' ReturnCharges is not recomputed for them.
                    If VoucherType = VoucherTypesEnum.Clg_Transfer Or VoucherType = VoucherTypesEnum.ClgDisb Then
                    Else
                        ReturnCharges = GetReturnCharges(Acno, BranchCode, Amount, dblTempBCCPrtAmt, strReturnpattern, strReturnSubPattern)
                        ' A computed charge of 0 is replaced by 10. For example, GetReturnCharges
                        ' returning 0 leaves ReturnCharges = 10 for this entry's debit and outward
                        ' return row.
                        If ReturnCharges = 0 Then ReturnCharges = 10
                    End If
                    If InsertUpdateRecord(DataUpdateEnum.Update) Then
                        ' Only entries whose update succeeded add their Amount to decTotalAmt,
                        ' which becomes the single GL credit posted after the last entry.
                        decTotalAmt = decTotalAmt + Amount
                        If VoucherType = VoucherTypesEnum.Clg_Transfer Or VoucherType = VoucherTypesEnum.ClgDisb Then
                        Else
                            decChargeAmt = decChargeAmt + ReturnCharges
                        End If
                        '' updating the daily inserted record
                        flgRetVal = DailyInsForPartyDrClgAmt_Return() And flgRetVal


                        ' No charge debit is posted for transfer, disbursement or RD installment
                        ' vouchers. RD installments still had a charge computed above, and it is
                        ' recorded on the outward return row.
                        If VoucherType = VoucherTypesEnum.Clg_Transfer Or _
                           VoucherType = VoucherTypesEnum.ClgDisb Or _
                          VoucherType = VoucherTypesEnum.RDInstallment Then

                        Else
                            flgRetVal = DailyInsForPartyDrChgAmt_Return(dblTempBCCPrtAmt) And flgRetVal
                        End If

                        ''Check if was taken from Loans
                        If VoucherType = VoucherTypesEnum.LoanClgAchq Then
                            'Reversal of Loan Entries
                            flgRetVal = LoanReturnEffects() And flgRetVal
                            ''Mark Used amount in disb schedule
                            flgRetVal = MarkUsedAmountInDisbSchd(2) And flgRetVal
                        End If

                        ' RD installment entries get their installment effects reversed as an
                        ' extra step.
                        If VoucherType = VoucherTypesEnum.RDInstallment Then
                            flgRetVal = ReverseRDInstlEffects() And flgRetVal
                        End If

                        ''check for int Transfer
                        If mvarVoucherTakenFrom = EnumClass.ModuleTypesEnum.ICBInwardTransfer Then
                            Dim vrInstrumentInfo As Object
                            Dim intClgtype As Short
                            Dim lngInstrumentBankCode As Integer
                            Dim lngInstrumentBranchCode As Integer

                            ' For inward inter-branch transfers, Particulars holds
                            ' "ClgType@BankCode@BranchCode". For example, "1@20@30" looks up the
                            ' bicc record for clearing type 1, bank 20, branch 30.
                            vrInstrumentInfo = Split(Particulars, "@")
                            intClgtype = Val(vrInstrumentInfo(0))
                            lngInstrumentBankCode = Val(vrInstrumentInfo(1))
                            lngInstrumentBranchCode = Val(vrInstrumentInfo(2))

                            objBBookChq = New bicc
                            With objBBookChq

                                .OperationType = EnICCOperationType.Interbank_Return
                                ' When that record is found it is stamped with the branch's
                                ' working date, operator and node. The result of its update does
                                ' not feed flgRetVal.
                                If .GetRecord(BranchCode, intClgtype, lngInstrumentBankCode, lngInstrumentBranchCode) Then
                                    .ReturnDate = FetchWorkingDate(BranchCode)
                                    .returnoperator = OperatorID
                                    .returnnode = EntryNode
                                    .InsertUpdateRecord(DataUpdateEnum.Update)
                                End If
                            End With
                        End If

                        If mvarVoucherTakenFrom = EnumClass.ModuleTypesEnum.ICBOutwardTransfer Then
                            Dim vrInstrumentInfo As Object
                            Dim lngInstrumentChqAcno As Integer
                            Dim shtInstrumentIssueLeafNo As Short
                            Dim lngInstrumentChqBranch As Integer


                            objChqIssBook = New bibc

                            With objChqIssBook
                                ' For outward inter-branch transfers, Particulars holds the cheque
                                ' account, leaf number, branch and a fourth value, all passed to
                                ' ChqReturnedFromClearing.
                                vrInstrumentInfo = Split(Particulars, "@")
                                lngInstrumentChqAcno = Val(vrInstrumentInfo(0))
                                shtInstrumentIssueLeafNo = Val(vrInstrumentInfo(1))
                                lngInstrumentChqBranch = Val(vrInstrumentInfo(2))

                                .ChqReturnedFromClearing(lngInstrumentChqAcno, shtInstrumentIssueLeafNo, lngInstrumentChqBranch, _
                                                         Val(vrInstrumentInfo(3)), mvarOperator, mvarEntryNode)
                            End With
                        End If

                        ''check for OCC/OBC/Receive
                        If VoucherTakenFrom = EnumClass.ModuleTypesEnum.OCCOBCReceive And VoucherType = EnumClass.VoucherTypesEnum.BCC_CR Then
                            Dim vrIntRecId As Object


                            objOCCOBCReceive = New bOCCOBCReceive

                            With objOCCOBCReceive
                                .OperationType = OCCOBCReceiveOperations.ReturnOperation
                                .ReturnCode = ReasonCode
                                .returned = 1
                                vrIntRecId = Split(Particulars, "@")
                                ' The second "@" part is passed as GetRecord's first argument and
                                ' the first part as its second.
                                If .GetRecord(CInt(vrIntRecId(1)), CInt(vrIntRecId(0)), True) Then

                                    ' The return operation, reason code and returned flag are set
                                    ' again after GetRecord, so they are in place for the update
                                    ' and SaveAll whatever the load left in them.
                                    .OperationType = OCCOBCReceiveOperations.ReturnOperation
                                    .ReturnCode = ReasonCode
                                    .returned = 1
                                    .InsertUpdateRecord(DataUpdateEnum.Update)
                                    .SaveAll()
                                End If
                            End With
                        End If
                    End If
                    ' One bOutwardReturn object is reused for every entry. Each pass overwrites
                    ' all the listed fields before inserting. The row is inserted whenever the
                    ' record was found, whether or not the update at the top succeeded.
                    With objRet
                        .Auto_Renamed = TrnAuto
                        .BranchCode = BranchCode
                        ' TrnDate is today's working date for the branch, while ClgDate keeps the
                        ' clearing record's original transaction date.
                        .TrnDate = FetchWorkingDate(BranchCode)
                        .Acno = Acno
                        .ClgDate = TrnDate
                        .ClgBranchCode = ClgBranch
                        .BankCode = BankCode
                        .Amount = Amount
                        .ChequeDate = ChequeDate
                        .ChequeNo = ChequeNumber
                        .Operator_Renamed = OperatorID
                        .Supervisor = Supervisor
                        .Reason1 = ReasonCode
                        .Authorised = 1
                        .ReturnCharges = ReturnCharges
                        .ReturnPattern = ReturnPattern
                        .ReturnSubPattern = ReturnSubPattern
                        .CurrencyCode = CurrencyCode
                        .CurrencyAmount = CurrencyAmount
                        .CurrencyRate = CurrencyRate

                        .InsertUpdateRecord((DataUpdateEnum.Insert))
                    End With
                End If

                ' The GL credit is posted once, on the last loop pass, even if that last entry
                ' itself was not found. For example, updated amounts of 500 and 300 give one
                ' credit of 800.
                If lngCtr = UBound(vrSelTrnInfo) - 1 Then
                    flgRetVal = DailyInsForGLCrTotalClgAmt_Return(decTotalAmt) And flgRetVal
                End If
            Next


            ' False means at least one tracked posting step failed. Exceptions are rethrown
            ' instead.
            PostReturnMarking = flgRetVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostReturnMarking", gModuleName)

        Finally
            ' Only the running-number and cheque helper references are cleared here.
            objRunNum = Nothing
            objBBookChq = Nothing
            objChqIssBook = Nothing
        End Try
    End Function
    'Required for Clearing Return
    Public Function DailyInsForPartyDrClgAmt_Return() As Boolean
        Dim objDailyTransactions As bDailyTransactions
        Dim objMultipleCrColl As bTrnClgMultipleCreditColl
        Dim dblTempBCCPrtAmt As Double

        DailyInsForPartyDrClgAmt_Return = True

        'Single Credit or Multiple Credit from
        Dim intCtr As Integer = 1
        Dim iCount As Integer = 1
        Try

            'Debit Individual amounts to each account
            If CreditMultiIndicator = 1 Then
                ObjTrnClgMultipleCrColl = New bTrnClgMultipleCreditColl
                objMultipleCrColl = ObjTrnClgMultipleCrColl
                'only for storing the data to clear clg dues
                objMultipleCrColl.GetRecords(BranchCode, TrnAuto, TrnDate)
                iCount = objMultipleCrColl.Count
                ' Only the local alias is cleared. ObjTrnClgMultipleCrColl stays loaded and is
                ' read by item, starting at 1, inside the loop.
                objMultipleCrColl = Nothing
            End If

            For intCtr = 1 To iCount
                objDailyTransactions = New bDailyTransactions
                With objDailyTransactions
                    .BranchCode = BranchCode

                    If CreditMultiIndicator = 0 Then
                        .AcNo = Acno
                        .Amount = Amount
                    ElseIf CreditMultiIndicator = 1 Then
                        .AcNo = ObjTrnClgMultipleCrColl.Item(intCtr).CreditAcno
                        .Amount = ObjTrnClgMultipleCrColl.Item(intCtr).Amount
                    End If
                    .VoucherType = VoucherType
                    ' Loan and RD installment vouchers are debited under their reversal voucher
                    ' types. Every other type keeps its original voucher type.
                    If VoucherType = VoucherTypesEnum.LoanClgAchq Then
                        .VoucherType = VoucherTypesEnum.LoanClgReversal
                    ElseIf VoucherType = VoucherTypesEnum.RDInstallment Then
                        .VoucherType = VoucherTypesEnum.RDInstlReversal
                    End If
                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.ClearingReturn
                    .TrnType = TransactionTypeEnum.Cr_Return
                    .CrDr = TransactionNatureEnum.Debit
                    .ChequeDate = ChequeDate
                    .ChequeNumber = ChequeNumber
                    .OperatorID = OperatorID
                    .Supervisor = Supervisor
                    .EntryNode = EntryNode
                    .EntryTime = EntryTime
                    .AuthorisationTime = Now
                    .Particulars = "Clg Return For Clg Type:" & GetClearingTypeDescr(ClgType)
                    .SystemGenerated = 1
                    .ValueDate = ValueDate
                    .DenominationFlag = 1
                    .ScrollID = ScrollID
                    .TrnProcessType = TransProcessEnum.FinancialTransaction
                    ' Copy to Clg table
                    .ClearingDetails.Acno = .AcNo
                    .ClearingDetails.BranchCode = BranchCode
                    .ClearingDetails.BankCode = BankCode
                    .ClearingDetails.Branch = ClgBranch
                    .ClearingDetails.ClearingType = ClgType
                    .ClearingDetails.CreditMultiIndicator = CreditMultiIndicator
                    .ClearingDetails.ReturnIndicator = 1

                    If CreditMultiIndicator = 0 Then
                        ' A single credit reuses the charge already computed in PostReturnMarking.
                        ' Each multiple-credit leg gets its charge recomputed from that leg's
                        ' account and amount.
                        .ClearingDetails.ReturnCharges = ReturnCharges '' get the charges for Maximum charges
                    ElseIf CreditMultiIndicator = 1 Then
                        .ClearingDetails.ReturnCharges = GetReturnCharges(ObjTrnClgMultipleCrColl.Item(intCtr).CreditAcno, BranchCode, ObjTrnClgMultipleCrColl.Item(intCtr).Amount, dblTempBCCPrtAmt, ReturnPattern, ReturnSubPattern)
                    End If

                    ' The first failed insert ends the method with False. Rows already inserted
                    ' for earlier legs in this call are not undone here.
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) = False Then
                        DailyInsForPartyDrClgAmt_Return = False
                        Exit Function
                    End If


                    ' One event is raised per debited account, giving its number, amount and
                    ' clearing type.
                    strEventMsg = "A/c :" & objDailyTransactions.AcNo & " Dr.Return Amount:" & objDailyTransactions.Amount & " Clearing Type:" & ClgType & " Marked As Returned"
                    RaiseEvent PostCreditEvent(strEventMsg)

                End With
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DailyInsForPartyDrClgAmt_Return", gModuleName)

        Finally
            objDailyTransactions = Nothing
        End Try
    End Function

#End Region


End Class
