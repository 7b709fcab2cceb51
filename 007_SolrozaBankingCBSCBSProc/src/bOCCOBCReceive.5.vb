' Provides three helpers for receiving outward clearing items: recording a pending charge, posting
' one authorised clearing transaction against the general ledger account named by bills control,
' and checking that a batch can still be realised. The posting and validation methods report
' failure by returning False and appending messages to the shared ErrorStr, which callers read
' afterwards. Posting also reads class-level state (BillType, BatchNo, BranchCode, ReceiveYear,
' ReceiveBy, clearing bank and cheque fields, ReceiveAmount), so these must be set before it is
' called. Unexpected exceptions are rethrown wrapped by LANVOVEXError with the method and module
' names.
#Region "Imports"
Imports System.Data
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
#End Region
Partial Public Class bOCCOBCReceive
    Inherits BusinessCommon
#Region "Methods"

    ''' <summary>
    ''' Inserts one pending charge row with Amount and PendingAmount both set to the full charge and
    ''' CollectedAmount zero, so the whole charge starts outstanding; for example, 150 gives Amount
    ''' 150, PendingAmount 150 and Collected 0. The result is the insert's own success flag.
    ''' </summary>
    Private Function AddRecToPendingCharges(ByVal pAcNo As Long, ByVal mPendingChg As Decimal, ByVal mChargesNo As Integer, ByVal mChargesPlAcNo As Double, ByVal pWorkingDate As DateTime) As Boolean
        Try
            Dim bPendingChargesObj As New bPendingCharges
            With bPendingChargesObj
                .Acno = pAcNo
                .ChargesDate = pWorkingDate
                .Amount = mPendingChg
                .PendingAmount = mPendingChg
                .ChargesNo = mChargesNo
                .OperatorID = Me.Operator_Renamed
                .Supervisor = Me.Supervisor
                .EntryNode = Me.EntryNode
                .PLAcNo = mChargesPlAcNo
                .BranchCode = Me.BranchCode
                .CollectedAmount = 0
                Return .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddRecToPendingCharges", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' pWorkingDate is only read here, becoming the transaction date.
    ''' </summary>
    Private Function fPostAcEntriesForDDClr(ByRef pWorkingDate As Object) As Boolean
        Dim bAccountsObj As bAccounts
        Dim bClearingTransactionsObj As bClearingTransactions
        Dim dRunningNumbersObj As dRunningNumbers
        Dim bBankParametersObj As bBankParameters
        Dim bBillsControlObj As bBillsControl
        Try
            bAccountsObj = New bAccounts
            bClearingTransactionsObj = New bClearingTransactions
            dRunningNumbersObj = New dRunningNumbers
            bBankParametersObj = New bBankParameters
            bBillsControlObj = New bBillsControl
            Dim Code As Double

            ' The posting account comes from the bills control record for BillType; a missing
            ' record and a zero GlNo both append the same message and return False before anything
            ' is posted.
            If bBillsControlObj.GetRecord(CType(BillType, Int16)) = True Then
                If bBillsControlObj.GlNo = 0 Then
                    fPostAcEntriesForDDClr = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0826") & vbCrLf
                    Exit Function
                Else
                    Code = bBillsControlObj.GlNo
                End If
            Else
                fPostAcEntriesForDDClr = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0826") & vbCrLf
                Exit Function
            End If
            ' Looking the code up in accounts confirms it exists and supplies the Ledger used for
            ' the transaction.
            With bAccountsObj
                If .GetRecord(Code) = True Then
                Else
                    fPostAcEntriesForDDClr = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0827") & vbCrLf
                    Exit Function
                End If
            End With
            'Now Post Entries for Clearing Transaction
            With bClearingTransactionsObj
                .BranchCode = BranchCode
                .TrnDate = pWorkingDate
                .TrnType = 2
                .RefNo = BatchNo
                .CrDr = 2
                ' Particulars joins batch, branch and year with "@", so batch 15, branch 3 and
                ' year 7 give "15@3@7".
                .Particulars = BatchNo & "@" & BranchCode & "@" & ReceiveYear
                .LedgerNumber = bAccountsObj.Ledger
                .OperatorID = Me.Operator_Renamed
                .Supervisor = Me.Operator_Renamed
                .BranchCode = Me.BranchCode
                ' ReceiveBy zero produces a credit voucher and any other value a debit voucher;
                ' the source module is OutwardClearing in both cases.
                If ReceiveBy = 0 Then
                    .VoucherTakenFrom = ModuleTypesEnum.OutwardClearing
                    .VoucherType = VoucherTypesEnum.CreditVoucher
                Else
                    .VoucherTakenFrom = ModuleTypesEnum.OutwardClearing
                    .VoucherType = VoucherTypesEnum.DebitVoucher
                End If

                ' The scroll number is requested from the running numbers counter before
                ' validation and insert take place.
                .ScrollID = dRunningNumbersObj.NextNumber(RunningNumbersEnum.ScrollID)
                .EntryTime = TimeOfDay
                .AuthorisationTime = Now()
                .AuthorisationNode = Me.EntryNode
                ' The entry is written as already authorised, stamped with the current time and
                ' this entry node.
                .Authorised = 1
                .BankCode = ClgBankCode
                .ClgBranch = ClgBranchCode
                .BranchCode = BranchCode
                .ChequeNumber = ChequeNumber
                .ChequeAlpha = ""
                .ChequeDate = ChequeDate
                .ClgType = CType(ClearingType, Short)
                .EntryNode = Me.EntryNode

                .Acno = Code
                .Amount = ReceiveAmount
                ' The result is True only when both validation and insert succeed; otherwise the
                ' transaction's own ErrorStr is appended to this object's and False is returned.
                If .IsValid Then
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                        fPostAcEntriesForDDClr = True
                    Else
                        ErrorStr = ErrorStr & .ErrorStr
                        fPostAcEntriesForDDClr = False
                    End If
                Else
                    ErrorStr = ErrorStr & .ErrorStr
                    fPostAcEntriesForDDClr = False
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fPostAcEntriesForDDclr", g_modName)

        Finally
            bAccountsObj = Nothing
            bClearingTransactionsObj = Nothing
            dRunningNumbersObj = Nothing
            bBankParametersObj = Nothing
            bBillsControlObj = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Checks run in order: branch non-zero, branch exists, batch non-zero, batch record found, not
    ''' yet realised. The result starts True and each failing check sets it False and appends its
    ''' message; a zero batch skips the lookup and falls through rather than exiting.
    ''' </summary>
    Public Function fIsValidForRealise(ByVal pBranchCode As Integer, ByVal pBatchNo As Integer) As Boolean
        Dim dOCCOBCReceiveObj As dOCCOBCReceive
        Dim bBranchMasterObj As bBranchMaster
        Dim dtData As DataTable
        Try
            fIsValidForRealise = True
            If pBranchCode = 0 Then
                fIsValidForRealise = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1228") & vbCrLf
                Exit Function
            End If
            bBranchMasterObj = New bBranchMaster
            If bBranchMasterObj.GetRecord(pBranchCode) = False Then
                fIsValidForRealise = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0274") & vbCrLf
                Exit Function
            End If

            If pBatchNo = 0 Then
                fIsValidForRealise = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1230") & vbCrLf
            Else
                dOCCOBCReceiveObj = New dOCCOBCReceive
                ' Only the first returned row is examined.
                dtData = dOCCOBCReceiveObj.GetRecord(pBranchCode, pBatchNo)
                If dtData.Rows.Count = 0 Then
                    fIsValidForRealise = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0032") & vbCrLf
                    Exit Function
                End If
                ' A batch is rejected only when its realised column equals 1; any other value
                ' passes.
                If dtData.Rows(0)("realised") = CByte(1) Then
                    fIsValidForRealise = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1231") & vbCrLf
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsValidForRealise ", g_modName)
        Finally
            ' The references are released on every exit path, including the early exits.
            dOCCOBCReceiveObj = Nothing
            bBranchMasterObj = Nothing
            dtData = Nothing
        End Try
    End Function

#End Region
End Class
