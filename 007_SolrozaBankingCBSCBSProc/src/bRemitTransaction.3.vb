' Handles saving of remittance instruments, meaning demand drafts ("DD") and BC/PO instruments,
' after they are loaded by batch. InsertUpdateRecord sends each operation type down one of three
' routes: a duplicate route, a lost/stop-pay route, or an inline route for issue, cancellation,
' revalidation and paid-revalue. Each route follows the same order. It loads the existing record
' into the shared rsMain, adds a new row, takes a batch number, derives DDBC, fills and saves the
' row, then updates the instrument's status. The methods share instance state (rsMain, dr,
' BatchNo, DDBC, ErrorStr, vWorkingDate, OperationType, RejectEntry), so the call order matters.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bRemitTransaction
    Inherits BusinessCommon

    ''' <summary>
    ''' Loads the remittance row for a branch and batch into rsMain, fills the object's properties
    ''' from it, then fetches the draft or BC details. Returns False and appends Msg0639 when the
    ''' batch has no row. vWorkingDate is set here and read later by fMarkDDLost and
    ''' fMarkPOCancelRevalAutho.
    ''' </summary>
    Public Function GetRecordOnBatch(ByVal pBranchCode As Integer, ByVal pBatchNo As Integer, ByVal pDDBCType As EnumClass.RemittanceParam) As Boolean
        Try
            vWorkingDate = FetchWorkingDate(pBranchCode)
            rsMain = New dRemitTransaction().GetRecordOnBatch(pBranchCode, pBatchNo, pDDBCType, "")
            If rsMain.Rows.Count = 0 Then
                ' Messages are appended with a "|" separator, so earlier text in ErrorStr is kept.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0639") & "|"
                GetRecordOnBatch = False
            Else
                ' The type branch below tests DDBCType() after FillProperties has run, but the
                ' fetch calls pass the caller's pDDBCType.
                FillProperties()
                GetRecordOnBatch = True
                If DDBCType() = EnumClass.RemittanceParam.DemandDraft Then
                    FetchDdDetails(BranchCode, InstrumentAlpha, InstrumentNumber, InstrumentDate, pDDBCType)
                ElseIf DDBCType() = EnumClass.RemittanceParam.BC Then
                    ' BC details are keyed by DraftCode, while demand drafts use InstrumentAlpha.
                    FetchBCDetails(BranchCode, DraftCode, InstrumentNumber, InstrumentDate, pDDBCType)
                End If
                GetRecordOnBatch = True
            End If
        Catch ex As Exception
            ' Every exception is wrapped with the method name and module, then rethrown, so
            ' callers never receive a plain False for a failure.
            Throw LANVOVEXError(ex, "GetRecordOnBatch", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Dispatches on OperationType. Copy entries and duplicate letters go to DuplicateInsUpdRec,
    ''' the lost/found/paid/stop-pay family goes to LostInsUpdRec, and every other type is saved
    ''' inline here. In each route the service-tax log is written only on Insert with non-empty
    ''' CalcServiceTaxVchInfo, and only after the save. The return value is the save result alone,
    ''' so ErrorStr may hold messages even when it is True.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try

            If OperationType = EnumClass.RemitTransOperationType.DDCopyEntry Or OperationType = EnumClass.RemitTransOperationType.DDDuplicateLetter Then
                InsertUpdateRecord = DuplicateInsUpdRec(UpdateMode)
                If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                    ' Updates never write a service-tax log entry.
                    If CalcServiceTaxVchInfo <> "" Then
                        ApplyServiceTaxLog(EnumClass.DataUpdateEnum.Insert)
                    End If
                End If
            ElseIf OperationType = EnumClass.RemitTransOperationType.DDLost Or OperationType = EnumClass.RemitTransOperationType.DDFoundInventory Or _
                OperationType = EnumClass.RemitTransOperationType.DDPaidInventory Or OperationType = EnumClass.RemitTransOperationType.DDPaidLost Or _
                OperationType = EnumClass.RemitTransOperationType.BCPOStopPay Or OperationType = EnumClass.RemitTransOperationType.BCPOFoundInventory Or _
                OperationType = EnumClass.RemitTransOperationType.BCPOPaidInventory Or OperationType = EnumClass.RemitTransOperationType.BCPOPaidLost Then
                InsertUpdateRecord = LostInsUpdRec(UpdateMode)
                If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                    If CalcServiceTaxVchInfo <> "" Then
                        ApplyServiceTaxLog(EnumClass.DataUpdateEnum.Insert)
                    End If
                End If
            Else
                Dim blnResult As Boolean
                Dim objData As New dRemitTransaction
                ' These duplicate-request checks run before any row is created. Here ErrorStr is
                ' replaced rather than appended, and the call returns False.
                If OperationType = EnumClass.RemitTransOperationType.Cancellation Then
                    If IsCancelAuthorised = 1 Then  'If cancel request is already made for the same DD/BC the return with error message.
                        InsertUpdateRecord = False
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1279") & vbCrLf
                        Exit Function
                    End If
                ElseIf OperationType = EnumClass.RemitTransOperationType.Revalidation Then
                    If IsRevalidationAuthorised = 1 Then ''If Revalidation request is already made for the same DD/BC the return with error message.
                        InsertUpdateRecord = False
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1280") & vbCrLf
                        Exit Function
                    End If
                End If
                ' On insert, the existing record is loaded into rsMain and a blank row is added.
                ' FillRs runs only after this row exists and BatchNo is assigned.
                If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                    GetRecord(BranchCode, InstrumentNumber, InstrumentDate, EnumClass.RemittanceParam.BC, "", "")
                    If DDBCType = EnumClass.RemittanceParam.BC Then
                    ElseIf DDBCType = EnumClass.RemittanceParam.DemandDraft Then
                        ' The draft details are fetched with a trimmed alpha series.
                        FetchDdDetails(BranchCode, Trim(InstrumentAlpha), InstrumentNumber, InstrumentDate, EnumClass.RemittanceParam.DemandDraft)
                    End If
                    dr = rsMain.NewRow
                    rsMain.Rows.Add(dr)
                    BatchNo = fGetLastRemitTransNo(BranchCode)
                    ' A -1 from fGetLastRemitTransNo ends the call with the default return of
                    ' False. Nothing is saved and no message is added.
                    If BatchNo = -1 Then Exit Function
                End If
                ' DDBC carries the type as "BC" or "DD" for the branches below. If DDBCType is
                ' neither, DDBC keeps its previous value.
                If DDBCType = EnumClass.RemittanceParam.BC Then
                    DDBC = "BC"
                ElseIf DDBCType = EnumClass.RemittanceParam.DemandDraft Then
                    DDBC = "DD"
                End If
                FillRs()
                blnResult = objData.InsertUpdateRecord(rsMain)
                ' The IsNothing guard keeps TokenNo.Trim from failing on Nothing. The token is
                ' updated before blnResult is checked, so this happens whatever the save returned.
                ' Only issue and cancellation touch the token.
                If Not IsNothing(TokenNo) Then
                    If TokenNo.Trim.ToString <> "" AndAlso OperationType = EnumClass.RemitTransOperationType.IssueEntry Then
                        Dim objToken As New bTokenMaster
                        If objToken.GetRecord(BranchCode, TokenNo) = True Then
                            objToken.Status = 1 'Used
                            objToken.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                        End If
                    ElseIf TokenNo.Trim.ToString <> "" AndAlso OperationType = EnumClass.RemitTransOperationType.Cancellation Then
                        Dim objToken As New bTokenMaster
                        If objToken.GetRecord(BranchCode, TokenNo) = True Then
                            objToken.Status = 0 'NotYet Used
                            objToken.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                        End If
                    End If
                End If
                ' Status work after a successful save. Failures here append to ErrorStr but never
                ' change the returned blnResult.
                If blnResult = True Then
                    If OperationType = EnumClass.RemitTransOperationType.Cancellation Then
                        ' For example, an accepted BC cancellation posts account entries first.
                        ' Only if posting returns True does fMarkPOCancelRevalAutho set the PO to
                        ' Issuedinbalance with PaidOperator, PaidSupervisor and PaymentDate =
                        ' vWorkingDate, and then report Issuedinbalance to fMarkDDCanceledRevalue.
                        If RejectEntry = False Then
                            If fPostAcEntriesForCancel() = True Then
                                If DDBC = "DD" Then
                                    If mTrnDailyMtlyTrans.fMarkDDCanceledRevalue(BranchCode, InstrumentAlpha, InstrumentNumber, InstrumentDate, EnumClass.BCPOStatusEnum.Issuedinbalance, 0, "", EnumClass.RemittanceParam.DemandDraft, 0) = False Then
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0600")
                                    End If
                                ElseIf DDBC = "BC" Then
                                    Dim bln As Boolean = fMarkPOCancelRevalAutho()
                                    If bln = True Then
                                    Else
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0601")
                                    End If
                                End If
                            End If 'Post Account Entries for Cancel
                        ElseIf RejectEntry = True Then
                            ' A rejected cancellation posts no entries. For BC,
                            ' fMarkPOCancelRevalAutho puts the PO back to Ready and skips the
                            ' daily/monthly call. A DD's status is not changed here.
                            If DDBC = "BC" Then
                                Dim bln As Boolean = fMarkPOCancelRevalAutho()
                                If bln = True Then
                                Else
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0601")
                                End If
                            End If
                            ' The cashier denomination entry is rejected only when cashier
                            ' updating is on and CashierAuto is positive. CashierTrn is created on
                            ' first use and reused after that.
                            If blnUpdateCashier = True And CashierAuto > 0 Then
                                If CashierTrn Is Nothing Then CashierTrn = New bCashierTransactions
                                CashierTrn.OnlyDenominationEntry = True
                                CashierTrn.Reject(BranchCode, TrnDate, 0, CashierAuto, Supervisor, 0)
                            End If
                        End If
                    ElseIf OperationType = EnumClass.RemitTransOperationType.IssueEntry Then
                        ' For issue entry, only BC touches the PO record. fMarkPOCancelRevalAutho
                        ' sets Status to 2 and skips the daily/monthly call for this type.
                        If DDBC = "BC" Then
                            Dim bln As Boolean = fMarkPOCancelRevalAutho()
                            If bln = True Then
                            Else
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0601")
                            End If
                        End If
                    ElseIf OperationType = EnumClass.RemitTransOperationType.Revalidation Then
                        If RejectEntry = False Then
                            ' Revalidation also posts entries before marking. This branch tests
                            ' DDBCType while the others test DDBC; both agree whenever DDBC was
                            ' set above. The DD result from fMarkDDCanceledRevalue is not checked.
                            If fPostAcEntriesForRevalidate() = True Then
                                If DDBCType = EnumClass.RemittanceParam.BC Then
                                    Dim bln As Boolean = fMarkPOCancelRevalAutho()
                                    If bln = True Then
                                    Else
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0601")
                                    End If
                                Else
                                    If mTrnDailyMtlyTrans.fMarkDDCanceledRevalue(BranchCode, InstrumentAlpha, InstrumentNumber, InstrumentDate, EnumClass.BCPOStatusEnum.Revalidated, 0, "", EnumClass.RemittanceParam.DemandDraft, 0) = True Then
                                    End If
                                End If
                            End If
                        ElseIf RejectEntry = True Then
                            ' A rejected revalidation undoes the BC mark and the cashier entry,
                            ' mirroring a rejected cancellation.
                            If DDBC = "BC" Then
                                Dim bln As Boolean = fMarkPOCancelRevalAutho()
                                If bln = True Then
                                Else
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0601")
                                End If
                            End If
                            If blnUpdateCashier = True And CashierAuto > 0 Then
                                If CashierTrn Is Nothing Then CashierTrn = New bCashierTransactions
                                CashierTrn.OnlyDenominationEntry = True
                                CashierTrn.Reject(BranchCode, TrnDate, 0, CashierAuto, Supervisor, 0)
                            End If
                        End If
                    ElseIf OperationType = EnumClass.RemitTransOperationType.DDPaidRevalue Then
                        ' Paid-revalue only affects BC. fMarkPOCancelRevalAutho clears the paid
                        ' fields and sets Revalidated without calling fMarkDDCanceledRevalue.
                        If DDBC = "BC" Then
                            Dim bln As Boolean = fMarkPOCancelRevalAutho()
                            If bln = True Then
                            Else
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0601")
                            End If
                        End If
                    End If
                End If
                If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                    If CalcServiceTaxVchInfo <> "" Then
                        ApplyServiceTaxLog(EnumClass.DataUpdateEnum.Insert)
                    End If
                End If
                InsertUpdateRecord = blnResult
                objData = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves copy entries and duplicate letters. It prepares rsMain as the inline route does,
    ''' except that GetRecord gets the real type and, for DD, the alpha series. The row is filled
    ''' with FillRsForDDDuplicate. Copy entries are only saved; duplicate letters also mark the
    ''' instrument and post entries.
    ''' </summary>
    Private Function DuplicateInsUpdRec(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim objRemitData As dRemitTransaction
            Dim WorkingDate As Date = FetchWorkingDate(BranchCode)
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                If DDBCType = EnumClass.RemittanceParam.BC Then
                    GetRecord(BranchCode, InstrumentNumber, InstrumentDate, EnumClass.RemittanceParam.BC, "", "")
                ElseIf DDBCType = EnumClass.RemittanceParam.DemandDraft Then
                    GetRecord(BranchCode, InstrumentNumber, InstrumentDate, EnumClass.RemittanceParam.DemandDraft, InstrumentAlpha, "")
                End If
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                BatchNo = fGetLastRemitTransNo(BranchCode)
                ' A -1 batch number exits with the default False and nothing is saved.
                If BatchNo = -1 Then Exit Function
            End If
            If DDBCType = EnumClass.RemittanceParam.BC Then
                DDBC = "BC"
            ElseIf DDBCType = EnumClass.RemittanceParam.DemandDraft Then
                DDBC = "DD"
            End If
            FillRsForDDDuplicate()
            objRemitData = New dRemitTransaction
            Dim blnResult = objRemitData.InsertUpdateRecord(rsMain)
            objRemitData = Nothing
            ' The return value is fixed here, before status marking, so later failures only add
            ' text to ErrorStr.
            DuplicateInsUpdRec = blnResult

            If OperationType = EnumClass.RemitTransOperationType.DDDuplicateLetter Then
                ' An accepted duplicate letter marks a DD as CopyIssued, or lets
                ' fMarkPOCancelRevalAutho set a BC to CopyIssued with a DuplicateDate. Unlike
                ' cancellation, account entries are posted after marking, whatever the marking
                ' returned, and their result is ignored.
                If RejectEntry = False Then
                    If DDBC = "DD" Then
                        If mTrnDailyMtlyTrans.fMarkDDCanceledRevalue(BranchCode, InstrumentAlpha, InstrumentNumber, InstrumentDate, EnumClass.BCPOStatusEnum.CopyIssued, 0, "", EnumClass.RemittanceParam.DemandDraft, 0) = False Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1281")
                        End If
                    ElseIf DDBC = "BC" Then
                        Dim bln As Boolean = fMarkPOCancelRevalAutho()
                        If bln = True Then
                        Else
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0601")
                        End If
                    End If
                    If fPostAcEntriesForDupIssue() = True Then
                    End If
                ElseIf RejectEntry = True Then
                    ' A rejected duplicate letter only reverses the cashier entry. The instrument
                    ' status is not touched in this method.
                    If blnUpdateCashier = True And CashierAuto > 0 Then
                        If CashierTrn Is Nothing Then CashierTrn = New bCashierTransactions
                        CashierTrn.OnlyDenominationEntry = True
                        CashierTrn.Reject(BranchCode, TrnDate, 0, CashierAuto, Supervisor, 0)
                    End If
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Prepares rsMain like the other routes, but the result comes from fMarkDDLost, which writes
    ''' through bDraftLost, rather than from a dRemitTransaction save.
    ''' </summary>
    Private Function LostInsUpdRec(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim blnResult As Boolean
            Dim objData As New dRemitTransaction
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                If DDBCType = EnumClass.RemittanceParam.BC Then
                    GetRecord(BranchCode, InstrumentNumber, InstrumentDate, EnumClass.RemittanceParam.BC, "", "")
                ElseIf DDBCType = EnumClass.RemittanceParam.DemandDraft Then
                    GetRecord(BranchCode, InstrumentNumber, InstrumentDate, EnumClass.RemittanceParam.DemandDraft, InstrumentAlpha, "")
                End If
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                BatchNo = fGetLastRemitTransNo(BranchCode)
                ' A -1 batch number exits with the default False before any lost record is
                ' written.
                If BatchNo = -1 Then Exit Function
            End If
            If DDBCType = EnumClass.RemittanceParam.BC Then
                DDBC = "BC"
            ElseIf DDBCType = EnumClass.RemittanceParam.DemandDraft Then
                DDBC = "DD"
            End If
            ' Any type other than DemandDraft, including BC, takes the stop-pay fill.
            If DDBCType = EnumClass.RemittanceParam.DemandDraft Then
                FillRsForDDLost()
            Else
                FillRsForBCPOStopPay()
            End If
            blnResult = fMarkDDLost(False)
            LostInsUpdRec = blnResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "LostInsUpdRec", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Builds a bDraftLost record. DDLost and BCPOStopPay create a new record by Insert. The other
    ''' lost-family operations first load the existing record by alpha series, number and type, then
    ''' Update it. The function returns True unless loading, validation or saving fails.
    ''' </summary>
    Private Function fMarkDDLost(Optional ByVal pMarkReverse As Boolean = False) As Boolean
        Try
            fMarkDDLost = True
            Dim SetUpdateMode As Boolean
            Dim objDraftLost As New bDraftLost
            With objDraftLost
                If OperationType = EnumClass.RemitTransOperationType.DDLost Or OperationType = EnumClass.RemitTransOperationType.BCPOStopPay Then
                    SetUpdateMode = True
                Else
                    SetUpdateMode = False
                    ' If no existing lost record is found, Msg1282 is appended and False is
                    ' returned before any field is set.
                    If .GetRecord(InstrumentAlpha, InstrumentNumber, DDBCType, Nothing) = True Then
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1282")
                        fMarkDDLost = False
                        Exit Function
                    End If
                    ' Status is reset to 0 before reject handling. A rejected paid-inventory
                    ' operation sets it to 9, and a rejected paid-lost operation clears
                    ' IsReversed.
                    .Status = 0
                    If RejectEntry = True Then
                        If OperationType = EnumClass.RemitTransOperationType.DDPaidInventory Or OperationType = EnumClass.RemitTransOperationType.BCPOPaidInventory Then
                            .Status = 9
                        ElseIf OperationType = EnumClass.RemitTransOperationType.DDPaidLost Or OperationType = EnumClass.RemitTransOperationType.BCPOPaidLost Then
                            .IsReversed = 0
                        End If
                        ' The cashier entry is rejected only on the update path for rejected
                        ' entries, with the same guard as in InsertUpdateRecord.
                        If blnUpdateCashier = True And CashierAuto > 0 Then
                            If CashierTrn Is Nothing Then CashierTrn = New bCashierTransactions
                            CashierTrn.OnlyDenominationEntry = True
                            CashierTrn.Reject(BranchCode, TrnDate, 0, CashierAuto, Supervisor, 0)
                        End If
                    End If
                End If
                ' These common fields come from this object. TransactionDate starts as
                ' vWorkingDate, and the stop-pay/lost branch below replaces it with TrnDate.
                .OperationType = OperationType
                .LostBranchCode = LostBranchCode
                .DDMTTT = DDBC 'Parameter
                .TransactionDate = vWorkingDate
                .IssueDate = InstrumentDate
                .alphaseries = Me.InstrumentAlpha
                .InstrumentNumber = Me.InstrumentNumber
                .Amount = Amount
                .NoOfPages = 1
                .SUBTRCODE = DDBC
                .Favouring = Me.Favouring
                .BranchCode = Me.BranchCode
                .Remark1 = ""
                .Remark2 = ""
                ' Found-inventory records the supervisor as reversal supervisor. Paid-inventory
                ' sets Supervisor. Paid-lost records the reversal operator, flag and date.
                ' Stop-pay/lost records the operator.
                If OperationType = EnumClass.RemitTransOperationType.BCPOFoundInventory Or OperationType = EnumClass.RemitTransOperationType.DDFoundInventory Then
                    objDraftLost.ReversalSupervisor = Supervisor
                ElseIf OperationType = EnumClass.RemitTransOperationType.BCPOPaidInventory Or OperationType = EnumClass.RemitTransOperationType.DDPaidInventory Then
                    .Supervisor = Me.Supervisor
                ElseIf OperationType = EnumClass.RemitTransOperationType.BCPOPaidLost Or OperationType = EnumClass.RemitTransOperationType.DDPaidLost Then
                    .ReversalOperator = Me.OperatorID
                    .IsReversed = 1
                    .ReversalDate = TrnDate
                ElseIf OperationType = EnumClass.RemitTransOperationType.BCPOStopPay Or OperationType = EnumClass.RemitTransOperationType.DDLost Then
                    .Operator_Renamed = Me.OperatorID
                    .TransactionDate = TrnDate
                End If
                ' If validation fails, bDraftLost's own messages are appended and nothing is
                ' saved.
                If .IsValid(False, 0, 0) = False Then
                    ErrorStr = ErrorStr & .ErrorStr
                    fMarkDDLost = False
                    Exit Function
                Else
                    If SetUpdateMode = True Then
                        If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) = False Then
                            ' On save failure ErrorStr is replaced, not appended, with Msg1283.
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1283")
                            fMarkDDLost = False
                            Exit Function
                        End If
                    Else
                        ' The record loaded above is updated with the values set here. Loading it
                        ' again, now under the new OperationType, would lose them.
                        If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) = False Then
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1283")
                            fMarkDDLost = False
                            Exit Function
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fMarkDDLost(", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Updates the PO transaction found by branch, draft code, date and number. If no record is
    ''' found it returns True with no change and no message. On a successful update of an accepted
    ''' cancellation, revalidation or duplicate letter, it also calls fMarkDDCanceledRevalue with
    ''' the record's TrnDate, final Status and Auto_Renamed.
    ''' </summary>
    Private Function fMarkPOCancelRevalAutho() As Boolean
        Try
            fMarkPOCancelRevalAutho = True
            If mPOTrans.GetRecordForTrans(BranchCode, DraftCode, InstrumentDate, InstrumentNumber) = True Then
                With mPOTrans
                    ' Cancellation ends at Issuedinbalance, or Ready when rejected. Issue entry
                    ' ends at Status 2.
                    If OperationType = EnumClass.RemitTransOperationType.Cancellation Or OperationType = EnumClass.RemitTransOperationType.IssueEntry Then
                        .Status = 2
                        If OperationType = EnumClass.RemitTransOperationType.Cancellation Then
                            .PaidOperator = OperatorID
                            .PaidSupervisor = Supervisor
                            .PaymentDate = vWorkingDate
                            .Status = EnumClass.BCPOStatusEnum.Issuedinbalance ' Paid
                            If RejectEntry = True Then
                                .Status = EnumClass.BCPOStatusEnum.Ready
                            End If
                        End If
                    ElseIf OperationType = EnumClass.RemitTransOperationType.Revalidation Or OperationType = EnumClass.RemitTransOperationType.DDPaidRevalue Then
                        ' Revalidation and paid-revalue clear the paid operator, supervisor and
                        ' payment date (DBNull.Value), and end at Revalidated.
                        .Status = EnumClass.BCPOStatusEnum.Ready
                        .PaidOperator = Nothing
                        .PaidSupervisor = Nothing
                        .PaymentDate = DBNull.Value
                        .Status = EnumClass.BCPOStatusEnum.Revalidated
                    ElseIf OperationType = EnumClass.RemitTransOperationType.DDDuplicateLetter Or OperationType = EnumClass.RemitTransOperationType.DDCopyEntry Then
                        ' Copy entries and duplicate letters become CopyIssued. A rejected
                        ' duplicate letter goes back to Ready, and an accepted one gets a
                        ' DuplicateDate.
                        .Status = EnumClass.BCPOStatusEnum.CopyIssued
                        If OperationType = EnumClass.RemitTransOperationType.DDDuplicateLetter Then
                            If RejectEntry = True Then
                                .Status = EnumClass.BCPOStatusEnum.Ready
                            Else
                                .DuplicateDate = FetchWorkingDate(9999)
                            End If
                        End If
                    End If
                    ' Only a failed update returns False, with Msg1285 appended.
                    If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) = True Then
                        If RejectEntry = True Then
                        Else
                            ' Issue entry, paid-revalue and copy entry skip the daily/monthly
                            ' status call. The result of that call is not checked for the other
                            ' types.
                            If OperationType = EnumClass.RemitTransOperationType.IssueEntry Or OperationType = EnumClass.RemitTransOperationType.DDPaidRevalue Or OperationType = EnumClass.RemitTransOperationType.DDCopyEntry Then
                            Else
                                mTrnDailyMtlyTrans.fMarkDDCanceledRevalue(BranchCode, "", InstrumentNumber, .TrnDate, .Status, 0, "", EnumClass.RemittanceParam.BC, .Auto_Renamed)
                            End If
                        End If
                    Else
                        fMarkPOCancelRevalAutho = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1285")
                    End If
                End With
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fMarkPOCancelRevalAutho", gModuleName)
        End Try
    End Function

End Class
