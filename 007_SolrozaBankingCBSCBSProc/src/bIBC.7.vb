' Posts and checks the accounting side of the bill records this class holds, and answers status
' queries about them. fPostAcEntriesForChqByClr inserts one clearing transaction against the
' bills-receivable GL account taken from bank parameters. The LC reversal and cancellation methods
' follow a fixed order: validate two GL legs, update the LC master, then insert the same two legs
' through VoucherGeneration. The legs share a batch number and scroll ID by reference. Failures
' are appended to the shared ErrorStr, and fGetQueryStatus builds a "|"-separated stage trail. The
' remaining public methods are thin lookups and writes over dIBC.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient

Partial Public Class bibc
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

    ''' <summary>
    ''' Builds a single clearing transaction for the cheque amount (chqddamount), posted to the
    ''' bills-receivable GL account. It returns True only when the bank-parameter check, the account
    ''' lookup, IsValid and the insert all succeed. Every other path returns False with a message
    ''' appended to ErrorStr.
    ''' </summary>
    Private Function fPostAcEntriesForChqByClr(ByRef pWorkingDate As Object) As Boolean
        Dim objTransactions As bClearingTransactions
        Dim objCtrl As bClearingControl
        Dim objChequeBook As bAccounts
        Dim BillsRecAcNo As Double
        Dim objRunningNumbers As dRunningNumbers
        Dim objBankParameters As bBankParameters
        Try
            objTransactions = New bClearingTransactions
            objCtrl = New bClearingControl
            objChequeBook = New bAccounts
            objRunningNumbers = New dRunningNumbers
            objBankParameters = New bBankParameters
            objChequeBook = New bAccounts
            objCtrl = New bClearingControl
            objTransactions = New bClearingTransactions
            objRunningNumbers = New dRunningNumbers
            objBankParameters = New bBankParameters
            ' A missing bank-parameter record and a zero bills-receivable account both append the
            ' same Msg0826, so ErrorStr cannot tell the two cases apart.
            If objBankParameters.GetRecord() Then
                If objBankParameters.billsrecvglac = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0826") & "|"
                    Return False
                Else
                    BillsRecAcNo = objBankParameters.billsrecvglac
                End If
            Else
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0826") & "|"
                Return False
            End If
            ' Only success matters here, plus the Ledger it loads, which is copied into
            ' LedgerNumber below. This failure message ends in vbNewLine, while the Msg0826
            ' messages end in "|".
            If objChequeBook.GetRecord(BillsRecAcNo, Nothing, 0, 0, True, True) Then
            Else
                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg0827") & vbNewLine
                Return False
            End If
            '----objTransactions Saving----
            With objTransactions
                .BranchCode = BranchCode
                .TrnDate = pWorkingDate
                .TrnType = TransactionTypeEnum.BookTransfer
                .RefNo = ibcnumber
                .CrDr = 2
                ' Particulars join number, branch and year with "@"; for example, number 15,
                ' branch 3 and year 24 give "15@3@24".
                .Particulars = ibcnumber & "@" & BranchCode & "@" & ibcyear
                .LedgerNumber = objChequeBook.Ledger
                .OperatorID = Operator_Renamed
                .Supervisor = Operator_Renamed
                .BranchCode = BranchCode
                .RefNo = ibcnumber
                .VoucherTakenFrom = ModuleTypesEnum.enuIBC
                .VoucherType = VoucherTypesEnum.VTIBCRealisation
                ' The scroll ID is taken from the TokenNumber running sequence before IsValid
                ' runs.
                .ScrollID = objRunningNumbers.NextNumber(RunningNumbersEnum.TokenNumber)
                .EntryTime = TimeOfDay
                .AuthorisationTime = Now
                .AuthorisationNode = nodenumber
                ' The row is written already authorised, with the operator recorded as its own
                ' supervisor and the entry node reused as the authorisation node.
                .Authorised = 1
                .BankCode = draweebankcode
                .ClgBranch = draweebranchcode
                .BranchCode = BranchCode
                .ChequeNumber = chqddnumber
                .ChequeAlpha = ""
                .ChequeDate = recchqdate
                .ClgType = ClearingType
                .EntryNode = nodenumber
                .Acno = BillsRecAcNo
                .Amount = chqddamount
                ' The transaction's own ErrorStr is appended on both a validation failure and an
                ' insert failure, so the caller sees one combined message string.
                If .IsValid(Nothing) Then
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        Return True
                    Else
                        ErrorStr = ErrorStr & objTransactions.ErrorStr
                        Return False
                    End If
                Else
                    ErrorStr = ErrorStr & objTransactions.ErrorStr
                    Return False
                End If
            End With
        Catch ex As Exception
            ' Any exception is rethrown wrapped with the method name and g_modName, not turned
            ' into False.
            Throw LANVOVEXError(ex, "fPostAcEntriesForChqByClr", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The default result is True, and the checks run in a fixed order. The first one that fails
    ''' appends exactly one message and returns False. A Dishonoured or Transfer status is reported
    ''' before the realised and returned flags. Unlike most messages in this class, these have no
    ''' "|" separator.
    ''' </summary>
    Private Function IsValidReturn() As Boolean
        Try
            IsValidReturn = True
            If Status = IBCStatusEnum.Dishonoured Or Status = IBCStatusEnum.Transfer Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0828")
                Return False
            ElseIf isChqRealised = 1 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0829")
                Return False
            ElseIf isChqReturned = 1 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0830")
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidReturn", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' No return type is declared, so under Option Strict Off the function returns Object, holding
    ''' the Boolean values below. The LC currency is looked up separately for the validate pass and
    ''' for the insert pass.
    ''' </summary>
    Private Function LcCancellationVoucher(ByVal pBranchId As Integer, ByVal pTerminalId As Integer)
        Dim objLcMasterData As New dIBC
        Try
            ' A validate-only pass runs first (mOnlyValidate True), so both legs are checked
            ' by IsValid before the LC master is touched. Only after
            ' UpdateLCRemAmountForCancellation succeeds are the same two legs inserted.
            ' A pass that fails appends its messages to ErrorStr.
            Dim pRemarks As String = "Lc Reversal Voucher Against Bill Cancellation For Bill Type :" & ibctypeName & " Bill No : " & billnumber & " Bill Year : " & ibcyear
            'Generating Reversal Voucher
            If CncellationVoucherPosting(pBranchId, CDbl(billamount), pRemarks, objLcMasterData.GetLCCurrency(LcNo), True, Supervisor, pTerminalId, ErrorStr) Then
                'updating LcMaster Table For Total,Rem And Line Amt
                If Not objLcMasterData.UpdateLCRemAmountForCancellation(LcNo, billamount) Then
                    ' A False from the master update returns without adding a message here, so
                    ' ErrorStr holds only what the data layer or earlier passes added.
                    Return False
                End If
                'Reversal Validation Completed
                If Not CncellationVoucherPosting(pBranchId, CDbl(billamount), pRemarks, objLcMasterData.GetLCCurrency(LcNo), False, Supervisor, pTerminalId, ErrorStr) Then
                    Return False
                End If
            Else
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "LcCancellationVoucher", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Writes a two-leg voucher for pAmount from the first LC control row for the currency: a debit
    ''' to the asset contra GL and a credit to the liability contra GL. Both legs reuse objLCTran,
    ''' mTDBatchNumber and mScrollID, so on an insert pass the second leg picks up the batch and
    ''' scroll filled in by the first.
    ''' </summary>
    Private Function CncellationVoucherPosting(ByVal pBranchId As Long, ByVal pAmount As Double, ByVal pRemarks As String, ByVal pCurrencyCode As String, ByVal mOnlyValidate As Boolean, ByVal mOperatorId As Integer, ByVal mTerminalId As Integer, ByRef mErrorStr As String) As Boolean
        Dim objLCTran As New bDailyTransactions
        Dim objLCMasterData As New dLCMaster
        Dim mLcControlTable As New DataTable
        Dim mGlAcNumber As Double = 0 : Dim mGlLedger As Integer = 0 : Dim mGlAcType As Integer = 0
        Dim mGlAmt As Double = 0 : Dim mRemarks As String = ""
        Dim mTransactionType As TransactionNatureEnum
        Dim mTDBatchNumber As Integer
        Dim mScrollID As Integer
        Try
            ' Rows(0) needs GetLcControl to return at least one row for the currency. An empty
            ' table throws here, and the exception is rethrown through LANVOVEXError. A DBNull in
            ' any GL column becomes 0.
            mLcControlTable = objLCMasterData.GetLcControl(pCurrencyCode)
            ' Column names such as "ContralAssetGLAcNo" must match the GetLcControl result exactly
            ' as spelled.
            mGlAcNumber = IIf(IsDBNull(mLcControlTable.Rows(0)("ContralAssetGLAcNo")), 0, mLcControlTable.Rows(0)("ContralAssetGLAcNo"))
            mGlAcType = IIf(IsDBNull(mLcControlTable.Rows(0)("AssetType")), 0, mLcControlTable.Rows(0)("AssetType"))
            mGlLedger = IIf(IsDBNull(mLcControlTable.Rows(0)("AssetLedger")), 0, mLcControlTable.Rows(0)("AssetLedger"))
            ' A Double can never be DBNull, so mGlAmt always equals pAmount.
            mGlAmt = IIf(IsDBNull(pAmount), 0, pAmount)
            mTransactionType = TransactionNatureEnum.Debit
            mRemarks = pRemarks
            ' In validate-only mode VoucherGeneration inserts nothing, so mTDBatchNumber and
            ' mScrollID stay 0 for the second leg. In insert mode the first leg fills them.
            If Not VoucherGeneration(objLCTran, pBranchId, mGlAcNumber, mGlAcType, mGlLedger, mGlAmt, mTransactionType, mRemarks, mOperatorId, mTerminalId, mErrorStr, mTDBatchNumber, mScrollID, mOnlyValidate) Then
                Return False
            End If
            'Posting Credit Entry
            mGlAcNumber = IIf(IsDBNull(mLcControlTable.Rows(0)("ContraLiabilityGLAcNo")), 0, mLcControlTable.Rows(0)("ContraLiabilityGLAcNo"))
            mGlAcType = IIf(IsDBNull(mLcControlTable.Rows(0)("LiabilityType")), 0, mLcControlTable.Rows(0)("LiabilityType"))
            mGlLedger = IIf(IsDBNull(mLcControlTable.Rows(0)("LiabilityLedger")), 0, mLcControlTable.Rows(0)("LiabilityLedger"))
            mGlAmt = IIf(IsDBNull(pAmount), 0, pAmount)
            mTransactionType = TransactionNatureEnum.Credit
            mRemarks = pRemarks
            If Not VoucherGeneration(objLCTran, pBranchId, mGlAcNumber, mGlAcType, mGlLedger, mGlAmt, mTransactionType, mRemarks, mOperatorId, mTerminalId, mErrorStr, mTDBatchNumber, mScrollID, mOnlyValidate) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CncellationVoucherPosting", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Same three steps as LcCancellationVoucher, but it uses VoucherPosting, whose leg directions
    ''' are swapped, and the master update is UpdateLCRemAmount. The remarks omit the words "For
    ''' Bill Cancellation" that the cancellation voucher's remarks include.
    ''' </summary>
    Private Function LcReverSalVoucher(ByVal pBranchId As Integer, ByVal pTerminalId As Integer)
        Dim objLCData1 As New dIBC
        Try
            Dim pRemarks As String = "Lc Reversal Voucher Against Bill Type :" & ibctypeName & " Bill No : " & billnumber & " Bill Year : " & ibcyear
            'Generating Reversal Voucher
            If VoucherPosting(pBranchId, CDbl(billamount), pRemarks, objLCData1.GetLCCurrency(LcNo), True, Supervisor, pTerminalId, ErrorStr) Then
                'updating LcMaster Table For Total,Rem And Line Amt
                If Not objLCData1.UpdateLCRemAmount(LcNo, billamount) Then
                    ' As in the cancellation path, a False master update adds no message of its
                    ' own.
                    Return False
                End If
                'Reversal Validation Completed
                If Not VoucherPosting(pBranchId, CDbl(billamount), pRemarks, objLCData1.GetLCCurrency(LcNo), False, Supervisor, pTerminalId, ErrorStr) Then
                    Return False
                End If
            Else
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "LcReverSalVoucher", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Mirror of CncellationVoucherPosting with the directions swapped: the asset contra GL is
    ''' credited and the liability contra GL is debited, for the same amount. It also reads Rows(0)
    ''' directly, so an empty control table for the currency throws and is rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Private Function VoucherPosting(ByVal pBranchId As Long, ByVal pAmount As Double, ByVal pRemarks As String, ByVal pCurrencyCode As String, ByVal mOnlyValidate As Boolean, ByVal mOperatorId As Integer, ByVal mTerminalId As Integer, ByRef mErrorStr As String) As Boolean
        Dim objLCTran As New bDailyTransactions
        Dim objLCMasterData As New dLCMaster
        Dim mLcControlTable As New DataTable
        Dim mGlAcNumber As Double = 0 : Dim mGlLedger As Integer = 0 : Dim mGlAcType As Integer = 0
        Dim mGlAmt As Double = 0 : Dim mRemarks As String = ""
        Dim mTransactionType As TransactionNatureEnum
        Dim mTDBatchNumber As Integer
        Dim mScrollID As Integer
        Try
            mLcControlTable = objLCMasterData.GetLcControl(pCurrencyCode)
            mGlAcNumber = IIf(IsDBNull(mLcControlTable.Rows(0)("ContralAssetGLAcNo")), 0, mLcControlTable.Rows(0)("ContralAssetGLAcNo"))
            mGlAcType = IIf(IsDBNull(mLcControlTable.Rows(0)("AssetType")), 0, mLcControlTable.Rows(0)("AssetType"))
            mGlLedger = IIf(IsDBNull(mLcControlTable.Rows(0)("AssetLedger")), 0, mLcControlTable.Rows(0)("AssetLedger"))
            mGlAmt = IIf(IsDBNull(pAmount), 0, pAmount)
            ' Credit on the asset leg is the opposite of the cancellation voucher's debit.
            mTransactionType = TransactionNatureEnum.Credit
            mRemarks = pRemarks
            If Not VoucherGeneration(objLCTran, pBranchId, mGlAcNumber, mGlAcType, mGlLedger, mGlAmt, mTransactionType, mRemarks, mOperatorId, mTerminalId, mErrorStr, mTDBatchNumber, mScrollID, mOnlyValidate) Then
                Return False
            End If
            'Posting Credit Entry
            mGlAcNumber = IIf(IsDBNull(mLcControlTable.Rows(0)("ContraLiabilityGLAcNo")), 0, mLcControlTable.Rows(0)("ContraLiabilityGLAcNo"))
            mGlAcType = IIf(IsDBNull(mLcControlTable.Rows(0)("LiabilityType")), 0, mLcControlTable.Rows(0)("LiabilityType"))
            mGlLedger = IIf(IsDBNull(mLcControlTable.Rows(0)("LiabilityLedger")), 0, mLcControlTable.Rows(0)("LiabilityLedger"))
            mGlAmt = IIf(IsDBNull(pAmount), 0, pAmount)
            ' The liability leg is debited here, where the cancellation path credits it.
            mTransactionType = TransactionNatureEnum.Debit
            mRemarks = pRemarks
            If Not VoucherGeneration(objLCTran, pBranchId, mGlAcNumber, mGlAcType, mGlLedger, mGlAmt, mTransactionType, mRemarks, mOperatorId, mTerminalId, mErrorStr, mTDBatchNumber, mScrollID, mOnlyValidate) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "VoucherPosting", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Fills one daily transaction after InitTrn and marks it authorised, system generated, batch
    ''' processed and letter-of-credit cancel type. The operator is recorded as supervisor. It
    ''' validates the transaction and inserts it only when mOnlyValidate is False. The batch number
    ''' and scroll ID go in and out by reference, so successive calls in one voucher share them.
    ''' </summary>
    Private Function VoucherGeneration(ByRef objDaily As bDailyTransactions, ByVal pBranchId As Integer, ByVal mAcNo As Double, ByVal mAcType As Integer, ByVal mLedger As Integer, ByVal mAmout As Double, ByVal mCrDrType As TransactionNatureEnum, ByVal mParticulars As String, ByVal mOperatorId As Integer, ByVal mTerminalId As Integer, ByRef mErrorStr As String, ByRef mTDBatchNumber As Integer, ByRef mScrollID As Integer, ByVal mOnlyValidate As Boolean) As Boolean
        Try
            With objDaily
                .InitTrn()
                .AcNo = mAcNo
                .Amount = mAmout
                .BranchCode = pBranchId
                .CrDr = mCrDrType
                .AcType = mAcType
                .TrnType = TransactionTypeEnum.BookTransfer
                .Particulars = mParticulars
                .EntryNode = mTerminalId
                .Authorised = 1
                .OperatorID = mOperatorId
                .Supervisor = mOperatorId
                .AuthorisationNode = mTerminalId
                .AuthorisationTime = Now
                .LedgerNumber = mLedger
                .VoucherNumber = 1
                .VoucherTakenFrom = ModuleTypesEnum.Accounts
                .VoucherType = VoucherTypesEnum.VTLetterOfCreditAcCancel
                .TrnProcessType = TransProcessEnum.BatchProcessing
                .DepositNumber = 0
                .SystemGenerated = 1
                ' Zero means "not yet known". For example, the first leg passes 0 and the object
                ' keeps its own value. If the insert leaves TDBatchNumber at 512, that value is
                ' copied out below, and the second leg passes 512 and sets it explicitly.
                If mTDBatchNumber > 0 Then
                    .TDBatchNumber = mTDBatchNumber
                End If
                If mScrollID > 0 Then
                    .ScrollID = mScrollID
                End If
                If .IsValid() Then
                    If Not mOnlyValidate Then
                        If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            mErrorStr = mErrorStr + .ErrorStr
                            Return False
                        End If
                        ' Values are copied back only when they were 0, so numbers supplied by an
                        ' earlier leg are never overwritten.
                        If mTDBatchNumber = 0 Then
                            mTDBatchNumber = .TDBatchNumber
                        End If
                        If mScrollID = 0 Then
                            mScrollID = .ScrollID
                        End If
                    End If
                    Return True
                Else
                    mErrorStr = mErrorStr + .ErrorStr
                    ' objDaily is ByRef, so the caller's variable becomes Nothing. Both callers
                    ' return False right after, so neither uses it again.
                    objDaily = Nothing
                    Return False
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "VoucherGeneration", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads the bill with GetRecord, then walks the stages in order: booking authorised, cheque
    ''' received, receipt authorised, accepted, not cancelled, returned, return authorised,
    ''' realised, realisation authorised, remitted and remitted status. Each reached stage appends
    ''' its message and "|". The first stage not reached appends its negative message and returns,
    ''' so the trail ends at the first gap. For example, an authorised booking whose cheque is not
    ''' yet received gives "Msg0896 text|Msg1414 text|".
    ''' </summary>
    Public Function fGetQueryStatus(ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Byte, ByVal pOCCNo As String, ByVal pOCCYear As Integer) As String
        Dim objData As dIBC
        Dim objRs As DataTable
        Dim pStr As String
        pStr = ""
        Try
            If GetRecord(pBranchCode, pBillCtrlCode, pOCCNo, pOCCYear, Nothing) Then
                If Me.isBookingAuthorised = 1 Then
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0896") & "|"
                Else
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0897") & "|"
                    Return pStr
                End If

                If Me.isChqReceived = True Then
                    ' The receipt date follows " - " in the same entry.
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1413") & " - " & Me.RecDate & "|"
                Else
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1414") & "|"
                    Return pStr
                End If

                If Me.IsChqReceivedAuthorised = 1 Then
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1415") & "|"
                Else
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1416") & "|"
                    Return pStr
                End If

                If Me.Status = IBCStatusEnum.IBCAccepted Then
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1419") & " - " & Me.acceptancedate & "|"
                Else
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1420") & "|"
                    Return pStr
                End If

                If Me.Status = IBCStatusEnum.Cancelled Then
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1421") & "|"
                    Return pStr
                Else
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1422") & "|"
                End If

                If Me.isChqReturned = 1 Then
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1417") & "|"
                Else
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1418") & "|"
                    Return pStr
                End If

                ' Used directly as a condition, so under Option Strict Off any nonzero value
                ' counts as authorised.
                If Me.isChqReturnAuthorised Then
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1423") & "|"
                Else
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1424") & "|"
                    Return pStr
                End If

                ' The cancelled-cheque entry is optional and never ends the walk. Msg0903 and,
                ' when authorised, Msg0904 are joined without a separator before a single "|".
                If Me.isChqCanceled Then
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0903")
                    If Me.isChqCanceledAuthorised = 1 Then
                        pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0904")
                    End If
                    pStr = pStr & "|"
                End If

                If Me.isChqRealised = 1 Then
                    ' The realisation date follows " - ", and the entry ends in "|" like the
                    ' others.
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1425") & " - " & Me.realisedate & "|"
                Else
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1426") & "|"
                    Return pStr
                End If

                If Me.isChqRealisedAuthorised = 1 Then
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1427") & "|"
                Else
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1428") & "|"
                    Return pStr
                End If

                If Me.isChqRemitted = 1 Then
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1429") & "|"
                Else
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1430") & "|"
                    Return pStr
                End If

                If Me.Status = IBCStatusEnum.IBCChqRemitted Then
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1431") & "|"
                Else
                    pStr = pStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1432") & "|"
                    Return pStr
                End If
            Else
                ' When no record is found, pStr is replaced rather than appended to, so the result
                ' holds only Msg0905 and "|".
                pStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0905") & "|"
                Return pStr
            End If
            Return pStr
        Catch ex As Exception
            ' The exception is rethrown under the label "fGetIntAmt", so logs show that name for
            ' this method.
            Throw LANVOVEXError(ex, "fGetIntAmt", g_modName)
        Finally
            objData = Nothing
            objRs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Any exception from the data layer is swallowed and the result is Nothing, so callers must
    ''' test for Nothing rather than catch.
    ''' </summary>
    Public Function GetAccepertAddress(ByVal AccepterName As String) As DataTable
        Dim objDataIBC As dIBC
        Try
            objDataIBC = New dIBC
            GetAccepertAddress = objDataIBC.GetAccepertAddress(AccepterName)
        Catch ex As Exception
            GetAccepertAddress = Nothing
        Finally
            objDataIBC = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the acceptor lookup: a failure yields Nothing with no message in ErrorStr.
    ''' </summary>
    Public Function GetDraweeAddress(ByVal DraeweeName As String) As DataTable
        Dim objDataIBC As dIBC
        Try
            objDataIBC = New dIBC
            GetDraweeAddress = objDataIBC.GetDraweeAddress(DraeweeName)
        Catch ex As Exception
            GetDraweeAddress = Nothing
        Finally
            objDataIBC = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike the lookup methods in this class, an exception here is rethrown through LANVOVEXError
    ''' rather than turned into a return value.
    ''' </summary>
    Public Function InsertIntoDrawerAcceptorTable(ByVal iCode As Integer, ByVal iName As String, ByVal iAddress1 As String, ByVal iAddress2 As String, ByVal iAddress3 As String, ByVal iDrawerAcceptor As Short, ByVal iAddEdit As Short) As Boolean
        Try
            Dim objData As New dIBC
            ' The dIBC Boolean result is returned unchanged, and all arguments are passed straight
            ' through.
            Return objData.InsertIntoDrawerAcceptorTable(iCode, iName, iAddress1, iAddress2, iAddress3, iDrawerAcceptor, iAddEdit)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertIntoDrawerAcceptorTable", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Both filters default to 0 and are passed as given to dIBC. On any exception the result is
    ''' Nothing.
    ''' </summary>
    Public Function GetDrawerAcceptorList(Optional ByVal iCode As Integer = 0, Optional ByVal iDrawerAcceptor As Short = 0) As DataTable
        Dim objDataIBC As dIBC
        Try
            objDataIBC = New dIBC
            GetDrawerAcceptorList = objDataIBC.GetDrawerAcceptorList(iCode, iDrawerAcceptor)
        Catch ex As Exception
            GetDrawerAcceptorList = Nothing
        Finally
            objDataIBC = Nothing
        End Try
    End Function

End Class
