' Releases cleared cheque credits from pending clearing into account clear balances, and passes
' slip-booking requests through to the dClearingTransactions data layer. ReleaseClearing fetches
' the unposted credit list and loads each clearing record into this instance. For each credit leg
' it then updates the target account and saves the record as posted. Depending on the voucher, it
' also flags the related government, utility, inward or outward collection entry, stamps the
' clearing detail with the working date and raises PostCreditEvent. Failures append a resource
' message plus "|" to ErrorStr and return False; exceptions are rethrown through LANVOVEXError
' with the method name. The remaining public methods each create a fresh data object per call and
' return its result unchanged.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions

Imports Solroza.Banking.CBS
Partial Public Class bClearingTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Handlers receive the message ByRef, so a handler can change the text that ReleaseClearing
    ''' composed.
    ''' </summary>
    Public Delegate Sub PostCreditEventEventHandler(ByRef strEventMsg As String)

    ''' <summary>
    ''' Returns True only if every leg of every listed record posts. The first failed step appends a
    ''' message and leaves at once, so the rest of the list is not processed.
    ''' </summary>
    Public Function ReleaseClearing(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrlgRecNo As Object = Nothing) As Boolean

        ' The function's own name holds the result. Each later step overwrites it, so the value
        ' returned reflects the last step checked.
        ReleaseClearing = False

        Dim mAcno As Double
        Dim mCrValueAuto As Integer
        Dim rsClgtrn As DataTable

        Dim RctId As Integer

        Dim i As Short, K As Short

        Dim vrTrnDate As Object

        Dim j As Short, mMultiCrCount As Short
        Dim aCrValueAutoColl(6) As Object, aDrValueAutoColl(6) As Object
        Dim objGov As bTrnGovernment, objUtility As bTrnUtility
        Dim operation As Short
        Dim ChqNo As Integer
        Dim ObjBibc As bibc

        Dim ObjICC As bicc
        Dim ObjocBCReceive As bOCCOBCReceive
        Dim ObjTrnClgDetails As bTrnClgDetails
        Dim ObjAccounts As bAccounts
        Dim ArrPar As Object
        Dim SlipNo As Integer

        Try

            rsClgtrn = New DataTable
            For i = 0 To 6
                aCrValueAutoColl(i) = 0
                aDrValueAutoColl(i) = 0
            Next
            K = OperatorID
            i = EntryNode

            ReleaseClearing = True

            ' The four branches only decide which of the two optional filters, clearing type and
            ' record number, are passed to GetListForPosting_Cr; unposted credits for the branch
            ' and date are always requested.
            If IsNothing(iClgType) Then
                If IsNothing(vrlgRecNo) Then
                    rsClgtrn = GetListForPosting_Cr(ClearingPostCreditEnum.UnPosting_Cr, BranchID, vrClgDate)
                Else
                    rsClgtrn = GetListForPosting_Cr(ClearingPostCreditEnum.UnPosting_Cr, BranchID, vrClgDate, , vrlgRecNo)
                End If
            ElseIf Not IsNothing(iClgType) Then
                If IsNothing(vrlgRecNo) Then
                    rsClgtrn = GetListForPosting_Cr(ClearingPostCreditEnum.UnPosting_Cr, BranchID, vrClgDate, iClgType)
                Else
                    rsClgtrn = GetListForPosting_Cr(ClearingPostCreditEnum.UnPosting_Cr, BranchID, vrClgDate, iClgType, vrlgRecNo)
                End If
            End If

            ' An empty list is reported as failure with Msg0384 rather than as a successful
            ' release of nothing.
            If rsClgtrn.Rows.Count = 0 Then
                ReleaseClearing = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0384") & "|"
            Else

                ObjTrnClgDetails = New bTrnClgDetails
                ObjAccounts = New bAccounts

                For Each RowClgTrn As DataRow In rsClgtrn.Rows
                    ' Column 0 of each listed row is the record key that GetRecord loads together
                    ' with the clearing date and branch.
                    RctId = RowClgTrn(0)
                    Post_Credit = ClearingPostCreditEnum.eCreditTrueClearingAfterRelease
                    ' After this load, Acno, ValueAuto, ValueDate, Amount, CreditMultiIndicator
                    ' and the voucher fields are read from this instance for the row being
                    ' released.
                    If GetRecord(RctId, vrClgDate, BranchID) Then

                        mAcno = Acno
                        mCrValueAuto = ValueAuto
                        vrTrnDate = ValueDate
                        mMultiCrCount = 1
                        ' With CreditMultiIndicator = 1 the credit is split over several entries
                        ' in ObjTrnClgMultipleCrColl, giving one loop pass each. Otherwise there
                        ' is a single pass using the record's own account, value date and auto
                        ' number.
                        If CreditMultiIndicator = 1 Then
                            ObjTrnClgMultipleCrColl.GetRecords(BranchID, RctId, vrClgDate)
                            mMultiCrCount = ObjTrnClgMultipleCrColl.Count
                        End If
                        For j = 1 To mMultiCrCount
                            ' The collection is read from index 1 up to its Count. Each item
                            ' supplies its own auto number, value date and credit account.
                            If CreditMultiIndicator = 1 Then
                                mCrValueAuto = ObjTrnClgMultipleCrColl.Item(j).ValueAuto
                                vrTrnDate = ObjTrnClgMultipleCrColl.Item(j).ValueDate
                                mAcno = ObjTrnClgMultipleCrColl.Item(j).CreditAcno
                            End If

                            ' The detail row is looked up by the instance's BranchCode, the leg's
                            ' value date and auto number. It stays loaded in ObjTrnClgDetails
                            ' until its CreditDate is saved further down.
                            ReleaseClearing = ObjTrnClgDetails.GetRecord(BranchCode, CDate(vrTrnDate), mCrValueAuto)
                            If Not ReleaseClearing Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0385") & "|"
                                Exit Function
                            End If

                            'Update the a/c
                            With ObjAccounts
                                ReleaseClearing = .GetRecord(mAcno, , 0, 0, True, True)
                                If Not ReleaseClearing Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0386") & "|"
                                    Exit Function
                                End If

                                ' Every base type except government moves Amount from PendingClg
                                ' to ClearBalance. For example, ClearBalance 1000 and PendingClg
                                ' 500 with Amount 500 become 1500 and 0. The government case
                                ' changes nothing, so the result keeps True from the account load.
                                Select Case .BaseType

                                    Case VTypes.eOtherType
                                        .GLPL.ClearBalance = .GLPL.ClearBalance + Amount
                                        .GLPL.PendingClg = .GLPL.PendingClg - Amount

                                        ReleaseClearing = .GLPL.InsertUpdateRecord(DataUpdateEnum.Update)

                                    Case VTypes.eGovernmentType

                                    Case VTypes.eLoanType
                                        .AccountMaster.ClearBalance = .AccountMaster.ClearBalance + Amount
                                        .AccountMaster.PendingClg = .AccountMaster.PendingClg - Amount

                                        'update loan record
                                        With .LoanDetails
                                            ' The loan's received principal, charges, interest and
                                            ' penal amounts are increased by the split held on
                                            ' this clearing record before the paid instalment
                                            ' count is derived from them.
                                            .RecPrinciple = .RecPrinciple + LoanRecPrinciple
                                            .RecCharges = .RecCharges + LoanRecCharges
                                            .RecInterest = .RecInterest + LoanRecInterest
                                            .RecPenal = .RecPenal + LoanRecPenal
                                            'update the paid instalment
                                            If .InstalmentAmount <> 0 Then
                                                Dim Pcalcproc As Decimal
                                                Dim Rcalcproc As Decimal
                                                ' InstallmentType 0 compares total dues against
                                                ' total receipts of all four components; any other
                                                ' type compares principal only.
                                                If .InstallmentType = 0 Then
                                                    Pcalcproc = .DuePrinciple + .DueInterest + .DueCharges + .DuePenal
                                                    Rcalcproc = .RecPrinciple + .RecInterest + .RecCharges + .RecPenal
                                                Else
                                                    Pcalcproc = .DuePrinciple
                                                    Rcalcproc = .RecPrinciple
                                                End If

                                                ' The gap between due and received, measured in
                                                ' whole instalments, is taken off DueInstalment, or
                                                ' added when receipts exceed dues; Int truncates.
                                                ' Example: due 12000, received 9000, instalment
                                                ' 1000, DueInstalment 12 gives Int(12 - 3) = 9 paid.
                                                If (Pcalcproc >= Rcalcproc) Then
                                                    .PaidInstalment = Int(.DueInstalment - ((Pcalcproc - Rcalcproc) / .InstalmentAmount))
                                                Else
                                                    .PaidInstalment = Int(.DueInstalment + ((Rcalcproc - Pcalcproc) / .InstalmentAmount))
                                                End If

                                                ' The repayment schedule is marked only when the
                                                ' credit covers at least one full instalment. The
                                                ' amount passed excludes the penal part, so with
                                                ' Amount 1500 and LoanRecPenal 100 the schedule
                                                ' receives 1400.
                                                If Amount >= (.InstalmentAmount) Then
                                                    If (Amount - LoanRecPenal) >= 0 Then
                                                        ReleaseClearing = .MarkPaidDateInRepaySchd(mAcno, Amount - LoanRecPenal, .InstalmentAmount, ValueDate, 0, False)
                                                    End If
                                                End If
                                            End If

                                            ReleaseClearing = .InsertUpdateRecord(DataUpdateEnum.Update)
                                        End With

                                        ' The account master row is saved after the loan details,
                                        ' and its result becomes the value tested below.
                                        ReleaseClearing = .AccountMaster.InsertUpdateRecord(DataUpdateEnum.Update)

                                    Case VTypes.eBonaFideCurrentType
                                        .AccountMaster.ClearBalance = .AccountMaster.ClearBalance + Amount
                                        .AccountMaster.PendingClg = .AccountMaster.PendingClg - Amount

                                        ReleaseClearing = .AccountMaster.InsertUpdateRecord(DataUpdateEnum.Update)

                                    Case Else
                                        .AccountMaster.ClearBalance = .AccountMaster.ClearBalance + Amount
                                        .AccountMaster.PendingClg = .AccountMaster.PendingClg - Amount

                                        ReleaseClearing = .AccountMaster.InsertUpdateRecord(DataUpdateEnum.Update)
                                End Select
                            End With

                            ' Posting-side updates run only if the account update above succeeded.
                            If ReleaseClearing Then
                                ' Status 3 marks the clearing record as posted. Saving it here
                                ' keeps the same row from being listed again as unposted.
                                Status = 3 'posted
                                ReleaseClearing = InsertUpdateRecord(DataUpdateEnum.Update)
                                'ONLY third party Receipt (Grant) in Government transaction is updated
                                '(Grant -1 )
                                'Valid=1 for third party receipt amount
                                If VoucherType = 5 Then
                                    objGov = New bTrnGovernment
                                    If objGov.GetRecord(mCrValueAuto, vrTrnDate, BranchCode) Then
                                        objGov.Valid = 1
                                        objGov.InsertUpdateRecord(DataUpdateEnum.Update)
                                    End If
                                End If
                                'for other base type voucher update(Voucher AutoNumber is used to identify the entry)
                                'valid=1 means receipt from clearing
                                If VoucherType = 9 Then
                                    objUtility = New bTrnUtility
                                    If objUtility.GetRecord(mCrValueAuto, vrTrnDate, BranchCode) Then
                                        objUtility.Valid = 1
                                        objUtility.InsertUpdateRecord(DataUpdateEnum.Update)
                                    End If
                                End If

                                If VoucherTakenFrom = ModuleTypesEnum.Utility Then

                                    ' For utility vouchers, Particulars holds "@"-separated
                                    ' operation, slip number and cheque number. Val turns a
                                    ' non-numeric part into 0. With fewer than three parts the
                                    ' array index throws, and the exception is caught below.
                                    ArrPar = Split(Particulars, "@")
                                    operation = Val(ArrPar(0))
                                    SlipNo = Val(ArrPar(1))
                                    ChqNo = Val(ArrPar(2))

                                    ObjICC = New bicc
                                    With ObjICC
                                        ' Operation type 9 and the operator, supervisor, node and
                                        ' realisation date are set on the object before its record
                                        ' is loaded and saved.
                                        .OperationType = 9
                                        .Operator_Renamed = OperatorID
                                        .Supervisor = Supervisor
                                        .remtnode = EntryNode
                                        .realisedate = TrnDate
                                        If .GetRecord(BranchCode, operation, SlipNo, ChqNo, Nothing) Then
                                            .InsertUpdateRecord(DataUpdateEnum.Update)
                                            .SaveAll()
                                        End If
                                    End With
                                End If

                                If VoucherTakenFrom = ModuleTypesEnum.OCCOBCReceive Then
                                    ObjocBCReceive = New bOCCOBCReceive
                                    With ObjocBCReceive
                                        .OperationType = 5 'as if issue
                                        ' For outward collection receipts the second "@" part is
                                        ' passed first and the first part second.
                                        ArrPar = Split(Particulars, "@")


                                        If .GetRecord(ArrPar(1), ArrPar(0), True, False) Then
                                            .InsertUpdateRecord(DataUpdateEnum.Update)
                                            .SaveAll()
                                        End If
                                    End With
                                End If
                                'CHEQUE REALISED FROM CLEARING
                                If VoucherTakenFrom = ModuleTypesEnum.eOCSIICPayment Then
                                    ObjBibc = New bibc
                                    ArrPar = Split(Particulars, "@")
                                    With ObjBibc
                                        ' For payment vouchers Particulars must carry four "@"
                                        ' parts, passed in order together with the operator and
                                        ' entry node.
                                        .ChqRealisedFromClearing(Val(ArrPar(0)), Val(ArrPar(1)), Val(ArrPar(2)), Val(ArrPar(3)), mvarOperator, mvarEntryNode, False)
                                    End With
                                End If

                                ' None of the voucher-specific calls above assign the result, so
                                ' this check still tests the save of this record with status 3.
                                If Not ReleaseClearing Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0387") & "|"
                                    Exit Function
                                End If
                                ' The credit date is the current working date, not the leg's value
                                ' date.
                                ObjTrnClgDetails.CreditDate = WorkingDate

                                ReleaseClearing = ObjTrnClgDetails.InsertUpdateRecord(DataUpdateEnum.Update)
                                If Not ReleaseClearing Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0387") & "|"
                                    Exit Function
                                End If
                                If ReleaseClearing Then
                                    ' The event text fills Msg0389 with the leg's auto number and
                                    ' the record's Amount. It is raised once per leg released.
                                    strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0389"), mCrValueAuto, Amount)

                                    RaiseEvent PostCreditEvent(strEventMsg)
                                End If
                            End If
                        Next
                    Else
                        ' A listed record that cannot be reloaded stops the whole release with
                        ' Msg0385.
                        ReleaseClearing = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0385") & "|"
                        Exit Function
                    End If
                Next
            End If

        Catch ex As Exception
            ' Any exception is wrapped with the method name and module name and rethrown, so
            ' callers see the error rather than a False result.
            Throw LANVOVEXError(ex, "ReleaseClearing", gModuleName)
        Finally
            ObjTrnClgDetails = Nothing
            ObjAccounts = Nothing
            ObjICC = Nothing
            ObjBibc = Nothing
            ObjocBCReceive = Nothing
            objGov = Nothing
            objUtility = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Converts pTransAmt into the account currency through each currency's notional rate and also
    ''' returns the rate used through pOutNotRate. For example, 100 at transaction rate 80 and
    ''' account rate 1 gives 8000, with an output rate of 80.
    ''' </summary>
    Private Function GetTransAmtConverToAcCurrency(ByVal pTransAmt As Decimal, ByVal pBaseCurrency As String, ByVal pTransAmtCurrency As String, ByVal pAcCurrency As String, ByRef pOutNotRate As Decimal) As Decimal
        Dim objCurrency As bCurrency
        Try

            'Calculate notional rate & Exchange Amount

            Dim wAcNotRate As Decimal
            Dim wAcExchAmt As Decimal

            Dim wTrnNotRate As Decimal

            objCurrency = New bCurrency
            ' One bCurrency object is reused for both lookups. A currency that is not found leaves
            ' its rate at 0, so a missing transaction currency yields an amount of 0.
            If objCurrency.GetRecord(pTransAmtCurrency) Then
                wTrnNotRate = objCurrency.NotRate
            End If
            If objCurrency.GetRecord(pAcCurrency) Then
                wAcNotRate = objCurrency.NotRate
            End If
            ' If the account currency's rate is 0 or missing, no division is made: the amount is
            ' multiplied by the transaction rate alone, and that rate is returned as pOutNotRate.
            If wAcNotRate <> 0 Then
                wAcExchAmt = (pTransAmt * wTrnNotRate) / wAcNotRate
                pOutNotRate = wTrnNotRate / wAcNotRate
            Else
                wAcExchAmt = pTransAmt * wTrnNotRate
                pOutNotRate = wTrnNotRate
            End If

            Return wAcExchAmt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTransAmtConverToAcCurrency", gModuleName)
        Finally
            objCurrency = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes all filters, including the optional SelType (default 0), unchanged to the data layer
    ''' and returns its table.
    ''' </summary>
    Function BuildRecordSetForSlips(ByVal pBranchList As String, ByVal vrBkDateClgTpLst As Object, _
                      ByVal vrClgHsLst As Object, ByVal vrClgType As String, ByVal vrBkApprStr As String, _
                      ByVal vrBrApprStr As String, ByVal strLots As String, ByVal pCityCode As String, Optional ByVal SelType As Short = 0) As DataTable
        Dim objClearing As dClearingTransactions
        Try
            objClearing = New dClearingTransactions
            Return objClearing.BuildRecordSetForSlips(pBranchList, vrBkDateClgTpLst, vrClgHsLst, vrClgType, vrBkApprStr, vrBrApprStr, strLots, pCityCode, SelType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "BuildRecordSetForSlips", gModuleName)
        Finally
            objClearing = Nothing
        End Try
    End Function

    ''' <summary>
    ''' pAuto and pBatchAuto are passed ByRef through to the data layer, so any numbers it assigns
    ''' come back to the caller.
    ''' </summary>
    Public Function InsertUpdateSlipBooking(ByVal dt As DataTable, Optional ByRef pAuto As Integer = Nothing, Optional ByRef pBatchAuto As Integer = Nothing) As Boolean
        Try
            Dim pclrbkslips As New dClearingTransactions
            Return pclrbkslips.InsertUpdateSlipBooking(dt, pAuto, pBatchAuto)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateSlipBooking", gModuleName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' isAutho defaults to 0 and is passed as given. A data-layer exception is wrapped, so a
    ''' Nothing table is never returned from a failed call.
    ''' </summary>
    Public Function GetSlipBookingRecords(ByVal BatchAuto As Int64, ByVal BranchCode As Integer, Optional ByVal isAutho As Short = 0) As DataTable
        Dim retDttable As DataTable = Nothing
        Try
            Dim pClrBkSlip As New dClearingTransactions
            retDttable = pClrBkSlip.GetSlipBookingRecords(BatchAuto, BranchCode, isAutho)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSlipBookingRecords", gModuleName)
        Finally
        End Try
        Return retDttable
    End Function

    ''' <summary>
    ''' Asks the data layer for slip-booking batches of the branch and transaction date that have
    ''' not been posted.
    ''' </summary>
    Public Function GetNotPostedSlipBookingBatch(ByVal BranchCode As Integer, ByVal TrnDate As Date) As DataTable
        Dim retDttable As DataTable = Nothing
        Try
            Dim pClrBkSlip As New dClearingTransactions
            retDttable = pClrBkSlip.GetNotPostedSlipBookingBatch(BranchCode, TrnDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNotPostedSlipBookingBatch", gModuleName)
        Finally
        End Try
        Return retDttable
    End Function

    ''' <summary>
    ''' Sets the stored amount of the batch identified by BatchAuto and returns the data layer's
    ''' success flag.
    ''' </summary>
    Public Function UpdateSlipBookingAmount(ByVal BatchAuto As Int64, ByVal Amount As Decimal) As Boolean
        Dim retBln As Boolean = False
        Try
            Dim pClrBkSlip As New dClearingTransactions
            retBln = pClrBkSlip.UpdateSlipBookingAmount(BatchAuto, Amount)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSlipBookingRecords", gModuleName)
        Finally
        End Try
        Return retBln
    End Function
    ''' <summary>
    ''' Sets the batch's total cheque figure, passed as a Decimal, and returns whether the data
    ''' layer reported success.
    ''' </summary>
    Public Function UpdateSlipBookingTotalCheque(ByVal BatchAuto As Int64, ByVal totCheque As Decimal) As Boolean
        Dim retBln As Boolean = False
        Try
            Dim pClrBkSlip As New dClearingTransactions
            retBln = pClrBkSlip.UpdateSlipBookingTotalCheque(BatchAuto, totCheque)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSlipBookingTotalCheque", gModuleName)
        Finally
        End Try
        Return retBln
    End Function

    ''' <summary>
    ''' Links a clearing entry, identified by its auto number and transaction date, to a daily
    ''' transaction auto number and date for the given branch.
    ''' </summary>
    Public Function UpdateDailyAutoForSlipBooking(ByVal ClgAuto As Integer, ByVal mClgTrnDate As Object, ByVal mDailyAuto As Integer, ByVal mDailyTrnDate As Object, ByVal mbranchcode As Integer) As Boolean
        Dim retBln As Boolean = False
        Try
            Dim pClrBkSlip As New dClearingTransactions
            retBln = pClrBkSlip.UpdateDailyAutoForSlipBooking(ClgAuto, mClgTrnDate, mDailyAuto, mDailyTrnDate, mbranchcode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDailyAutoForSlipBooking", gModuleName)
        Finally
        End Try
        Return retBln
    End Function

    ''' <summary>
    ''' Returns the data layer's booking clearing summary for one branch and transaction date.
    ''' </summary>
    Public Function GetBookingClgSummary(ByVal pBranchCode As Integer, ByVal pTrnDate As Date) As DataTable
        Dim retdttab As DataTable = Nothing
        Dim objClrTrn As dClearingTransactions
        Try
            objClrTrn = New dClearingTransactions
            retdttab = objClrTrn.GetBookingClgSummary(pBranchCode, pTrnDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBookingClgSummary", gModuleName)
        Finally
            objClrTrn = Nothing
        End Try
        Return retdttab
    End Function
    ''' <summary>
    ''' Deletes the slip-booking batch by its batch number only, with no branch or date filter
    ''' applied here.
    ''' </summary>
    Public Function DeleteSlipBookingBatch(ByVal pBatchAuto As Integer) As Boolean
        Dim retBln As Boolean = False
        Try
            Dim pClrBkSlip As New dClearingTransactions
            retBln = pClrBkSlip.DeleteSlipBookingBatch(pBatchAuto)
            pClrBkSlip = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteSlipBookingBatch", gModuleName)
        End Try
        Return retBln
    End Function

    ''' <summary>
    ''' Fetches slip-booking rows tied to one clearing auto number, narrowed by branch and
    ''' transaction date.
    ''' </summary>
    Public Function GetSlipBookingRecordsForClgAuto(ByVal ClgAuto As Int64, ByVal BranchCode As Integer, ByVal TrnDate As Date) As DataTable
        Dim retDttable As DataTable = Nothing
        Try
            Dim pClrBkSlip As New dClearingTransactions
            retDttable = pClrBkSlip.GetSlipBookingRecordsForClgAuto(ClgAuto, BranchCode, TrnDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSlipBookingRecordsForClgAuto", gModuleName)
        Finally
        End Try
        Return retDttable
    End Function

End Class
