' Loads, checks and saves bill records (OCC) for a branch, and works out the purchase limit still
' available on an account. GetRecord reads a record by branch, bill control code, number and year
' into rsMain. It fills the properties, then sets ErrorStr and the Allow flags according to
' OperationType. InsertUpdateRecord runs the checks for the current OperationType, takes a new
' running number on insert and writes rsMain. It then posts limit and accounting entries for
' purchase and receipt operations. Due-date operations go to InsUpdDueDtChange. All methods share
' rsMain, ErrorStr, OperationType and the filled properties, so an update relies on an earlier
' GetRecord having loaded the row and the bills control records.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bocc
    Inherits BusinessCommon
    '-------------------------------------------------------- Variable & Property Declaration ----------------------------------------------------'

    Public mAccounts As New bAccounts
    Public mCommission As New bCommission
    ''' <summary>
    ''' Loaded by GetRecord and used by InsertUpdateRecord to allocate the next running number; it
    ''' is saved back after each successful write of the bill row.
    ''' </summary>
    Public mBillsControlBranch As New bBillsControlBranch
    ''' <summary>
    ''' Loaded by GetRecord; on insert its callingCode and BaseType select and stamp the branch
    ''' control record that supplies the new number.
    ''' </summary>
    Public mBillsControl As New bBillsControl

    Public mClearingBanks As New bClearingBanks
    Public mClearingBranch As New bClearingBranches
    Public mBankParameters As New bBankParameters

    ''' <summary>
    ''' fGetCPLimit declares a local of the same name, so this field is not the object it reads or
    ''' changes.
    ''' </summary>
    Public mbillsLimit As New bBillsLimit

    ''' <summary>
    ''' Returns sanction minus used limit from the first limit record found; a zero account or
    ''' branch argument falls back to Acno or BranchCode. A cash limit record always takes
    ''' precedence; only when it is absent does the base type choose a cheque or pay-order limit.
    ''' For example, sanction 50000 and used 12000 give 38000; nothing stops the result from going
    ''' negative.
    ''' </summary>
    Public Function fGetCPLimit(Optional ByVal pAcNo As Double = 0, Optional ByVal pBaseType As EnOCCOBCBaseType = 0, Optional ByVal pBranchCode As Integer = 0, Optional ByVal pViewCombinedValue As Boolean = False) As Double
        Dim mbillsLimit As bBillsLimit
        Dim lBillLimitType As BillLimitType

        Try
            If pAcNo = 0 Then pAcNo = Acno
            If pBranchCode = 0 Then pBranchCode = BranchCode

            ' The default stays CashLimit for base types the Select does not list, so the second
            ' lookup repeats the cash-limit lookup that already failed and the result is 0.
            lBillLimitType = BillLimitType.CashLimit

            mbillsLimit = New bBillsLimit
            With mbillsLimit
                If .GetRecord(pAcNo, BillLimitType.CashLimit, pBranchCode) Then
                    '' if cashLimit is present then avl limit = cashLimit
                    fGetCPLimit = CDbl(.sanctionlimit - .usedlimit)
                Else
                    fGetCPLimit = 0
                    '----- Get LimitType according to Base Type ------'
                    Select Case pBaseType
                        Case EnOCCOBCBaseType.Bill, EnOCCOBCBaseType.Cheque
                            lBillLimitType = BillLimitType.ChequeLimit
                        Case EnOCCOBCBaseType.PayOrder_DemandDraft
                            lBillLimitType = BillLimitType.PayOrderLimit

                    End Select
                    '-----------------------------------------------'
                    If .GetRecord(pAcNo, lBillLimitType, pBranchCode) Then
                        fGetCPLimit = CDbl(.sanctionlimit - .usedlimit)
                    Else
                        '' if no limit found then Avl limit = 0
                        fGetCPLimit = 0
                    End If
                End If

            End With
        Catch ex As Exception
            ' Any failure is rethrown wrapped with the method name and g_modName.
            Throw LANVOVEXError(ex, "fGetCPLimit", g_modName)
        Finally
            mbillsLimit = Nothing
            lBillLimitType = 0
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when a row exists and passes the status checks; the Allow flags and
    ''' ErrorStr are how callers learn whether the chosen operation may proceed on the record.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Short, ByVal OCCNumber As Integer, ByVal pyear As Integer) As Boolean
        Dim docc As CBSData.docc

        Try
            ErrorStr = ""
            docc = New CBSData.docc

            ' The status checks below read the raw row before FillProperties, so a rejected record
            ' leaves the object's properties as they were before the call.
            rsMain = docc.GetRecord(pBranchCode, pBillCtrlCode, OCCNumber, pyear, Nothing)

            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then

                    ' A Lost record is refused for every operation. A Closed record is refused
                    ' unless the operation is SetCPStatus or SetAcno.
                    If rsMain.Rows(0).Item("status") = EnOCCStatus.Lost Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1081")
                        GetRecord = False
                        Exit Function
                    ElseIf rsMain.Rows(0).Item("status") = EnOCCStatus.Closed AndAlso OperationType <> EnOCCOperationType.SetCPStatus AndAlso OperationType <> EnOCCOperationType.SetAcno Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0875")
                        GetRecord = False
                        Exit Function
                    End If
                End If
            End If

            ' A missing table or an empty result returns False without setting any message.
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                Else
                    GetRecord = False
                    Exit Function
                End If
            Else
                GetRecord = False
                Exit Function
            End If


            ' With Status 8, every operation except SetAcno stops here with edit, delete and
            ' purchase blocked. The method still returns True, but the bills control records are
            ' not loaded.
            If Status = 8 AndAlso OperationType <> EnOCCOperationType.SetAcno Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1150")
                AllowPurchase = False
                AllowEdit = False
                AllowDelete = False
                Exit Function
            End If

            If GetRecord Then
                ' Return values are ignored; InsertUpdateRecord later relies on these objects
                ' holding the matching control records.
                mBillsControlBranch.GetRecord(pBranchCode, pBillCtrlCode)
                mBillsControl.GetRecord(pBillCtrlCode)
            End If

            ' Each branch only adjusts flags for its own OperationType; flags a branch does not
            ' touch keep whatever values they held before.
            If OperationType = EnOCCOperationType.AmendOCC Then
                If EntryAuthorised = 1 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0776") ' "Amendment is not Alowed as the Bill is already authorised - to allow amendment revert the autorisation"
                    AllowEdit = False
                    AllowDelete = False
                Else
                    AllowEdit = True
                    AllowDelete = True
                End If
            ElseIf OperationType = EnOCCOperationType.DeleteOCC Then
                ' Only a purchase-authorised bill is blocked here; otherwise AllowEdit and
                ' AllowDelete are left unchanged.
                If purchaseauthorised = 1 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1151") '"Bill is already Purchased - Cannot Amend or Delete the bill!!!"
                    AllowEdit = False
                    AllowDelete = False
                End If
            ElseIf OperationType = EnOCCOperationType.Purchase_DiscountOCCAuthorisation Then
                ' Conditions are tested in order and the first match wins, so a bill that is not
                ' entry-authorised is reported before its purchased state is checked.
                If Status = 8 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1152") & vbNewLine '"Purchased Amount is Disbursed, therefore Cannot Authorise"
                    AllowPurchase = False
                    AllowEdit = False
                    AllowDelete = False
                ElseIf EntryAuthorised <> 1 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1153") '"Only Authorised OCC Can be Purchased or Discounted"
                    AllowPurchase = False
                    AllowEdit = False
                    AllowDelete = False
                ElseIf ispurchased = 1 Or Status = 8 Then
                    AllowPurchase = False
                    AllowEdit = False
                    AllowDelete = False
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1154") & vbNewLine
                Else
                    AllowPurchase = True
                    AllowEdit = True
                    AllowDelete = True
                End If
            ElseIf OperationType = EnOCCOperationType.PurchaseDiscountOCCAuthorise Then
                ' Messages here and in Dispatch are appended with &=, building on the ErrorStr
                ' cleared at the start of the call.
                If ispurchased = 1 Then
                    If purchaseauthorised = 1 Then
                        ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1155") & vbNewLine 'i.e Purchase Is Already Authorised"
                        AllowPurchaseAuthorise = False
                    Else
                        AllowPurchaseAuthorise = True
                    End If
                Else
                    AllowPurchaseAuthorise = False
                    ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1156") & vbNewLine '"Bill is not Purchased - No Authorisation Can be Done"
                End If
            ElseIf OperationType = EnOCCOperationType.Dispatch Then ' Dispatch

                ' A bill can be dispatched only once, and only after entry authorisation; a repeat
                ' dispatch also blocks edit and delete.
                If despatched <> 1 Then

                    If EntryAuthorised <> 1 Then
                        ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1157") & vbNewLine '"Bill is not Entry Authorised!!!"
                        AllowDispatch = False
                        AllowEdit = False
                        AllowDelete = False
                    Else
                        AllowDispatch = True
                    End If
                Else
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1158") & vbNewLine '"Bill is already Dispatched!!!"
                    AllowDispatch = False
                    AllowEdit = False
                    AllowDelete = False
                End If

            ElseIf OperationType = EnOCCOperationType.ReceiveOCC Then ' Receive

                ' Receipt needs all four conditions: dispatched, not yet received, and neither
                ' Closed nor Returned.
                If despatched = 1 And Received <> 1 And Status <> EnOCCStatus.Closed And Status <> EnOCCStatus.Returned Then
                    AllowReceipt = True
                Else
                    If despatched <> 1 Then
                        AllowReceipt = False
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1094") & vbNewLine '"Bill is not dispatched!!!, Receipt not allowed"
                    Else
                        ' An already-returned bill gets its own fixed text; any other dispatched
                        ' case gets the general refusal message.
                        If returned = 1 Then
                            ErrorStr = "Selected Bill is Already Returned!!" & vbNewLine
                        Else
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1095") & vbNewLine
                        End If
                    End If
                    AllowReceipt = False
                    AllowEdit = False
                    AllowDelete = False
                End If

            ElseIf OperationType = EnOCCOperationType.ReceiveOCCAuthorisation Then ' Receive Autho

                ' This branch only ever clears AllowReceiptAutho; it never sets it to True.
                If receiveauthorised <> 1 Or Status = EnOCCStatus.Closed Then
                    AllowReceiptAutho = False
                    AllowEdit = False
                    AllowDelete = False
                End If
            ElseIf OperationType = EnOCCOperationType.LostOCC Then ' Lost
                ' In the Lost and Returned branches the properties are already filled, but
                ' GetRecord is turned to False and messages are joined with "|".
                If Status = 11 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1159") & "|" '"Selected OCC is already Lost!!"
                    GetRecord = False
                ElseIf rsMain.Rows(0).Item("IccReceived") = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1160") & "|" '"Selected OCC is already Returned!!"
                    GetRecord = False
                ElseIf ispurchased = 1 And purchaseauthorised = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1161") & "|" '"Selected OCC is already purchased and authorised cannot be marked as lost!!"
                    GetRecord = False
                End If
            ElseIf OperationType = EnOCCOperationType.MarkAsReturned Then ' Return

                If Status = EnOCCStatus.Returned Then
                    ErrorStr = ErrorStr & " Selected Bill is already Returned - cannot be marked as Returned again!|"
                    GetRecord = False
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            docc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks run per OperationType and collect messages in ErrorStr; any message stops the save
    ''' before anything is written. After the row is stored, purchase and receipt operations go on
    ''' to limit and accounting postings.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim updated As Boolean
        Dim NewNumber As Double
        Dim docc As CBSData.docc

        Try

            ' Due-date operations skip everything below, including UpdateMode.
            If OperationType = EnOCCOperationType.SetCPDueDt Or OperationType = EnOCCOperationType.SetDueDateAuthorisation Or OperationType = EnOCCOperationType.SetDueDateRejection Then
                InsertUpdateRecord = InsUpdDueDtChange()
                Exit Function
            End If

            If OperationType = EnOCCOperationType.AmendOCC Then
                ' IsValid clears ErrorStr on success, so later messages start from an empty
                ' string.
                If IsValid() = False Then 'successfull validation will clear errorstr
                    InsertUpdateRecord = False
                    Exit Function
                End If
                ' A locked record only adds a message here; the ErrorStr check further down is
                ' what actually blocks the save.
                If AllowEdit = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0779") & "|" & GetBusinessMessage(BusinessResource.CommonResource, "Msg0876") & "|"
                End If
            ElseIf OperationType = EnOCCOperationType.Purchase_DiscountOCCAuthorisation Then
                If IsValid() = False Then 'successfull validation will clear errorstr
                    InsertUpdateRecord = False
                    Exit Function
                End If
                If ispurchased = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1162") & vbNewLine '"Bill is already Purchased - Cannot Purchase the bill!!!"
                End If
                ' The due date is the purchase date moved forward by Days; for example, Days = 45
                ' gives a date 45 days after purchasedate.
                OrgDueDate = DateAdd(DateInterval.Day, Days, purchasedate)
            ElseIf OperationType = EnOCCOperationType.PurchaseDiscountOCCAuthorise Then
                If purchaseauthorised = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1098") & vbNewLine '"Bill is already Authorised - Cannot Amend or Delete the bill!!!"
                End If

            ElseIf OperationType = EnOCCOperationType.ReceiveOCC Then
                fValidateReceive()
            ElseIf OperationType = EnOCCOperationType.ReceiveOCCAuthorisation Then
                fValidateRecAutho()
            End If

            ' A non-empty ErrorStr from any branch above, including fValidateReceive and
            ' fValidateRecAutho, aborts with False.
            If ErrorStr <> "" Then
                InsertUpdateRecord = False
                Exit Function
            End If
            ' Fetched before the write but used only for the reserve entry on receipt
            ' authorisation.
            Dim mWorkingDate = FetchWorkingDate(BranchCode)

            docc = New CBSData.docc
            ' When no record is loaded, or on insert, a table is fetched with zero keys and a
            ' fresh row is added for FillRs to populate.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = docc.GetRecord(0, 0, 0, 0, Nothing)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then

                ' A number is allocated only when a branch control record matches BaseType and the
                ' calling code loaded into mBillsControl; otherwise NewNumber stays 0 and the
                ' insert is refused below.
                If mBillsControlBranch.GetRecForBasenCallCode(BaseType, mBillsControl.callingCode, BranchCode) Then

                    NewNumber = mBillsControlBranch.fGetNextOCCOBCNumber(BranchCode, BillCtrlType)

                    mBillsControlBranch.lastrunningNo = NewNumber

                    ' The allocated number and the control keys are copied onto
                    ' mBillsControlBranch so that its later save records the number as used.
                    With mBillsControl
                        mBillsControlBranch.BaseType = mBillsControl.BaseType
                        mBillsControlBranch.callingCode = mBillsControl.callingCode
                        mBillsControlBranch.lastrunningNo = NewNumber
                    End With

                End If

                ' Covers both a missing branch control record and a zero number returned by the
                ' allocator.
                If Val(NewNumber) = 0 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0781") & vbNewLine
                    InsertUpdateRecord = False
                    Exit Function
                End If
                updated = True
                Number = NewNumber
            Else
                updated = True
            End If

            If updated Then
                ' Exits without assigning the result, so the function returns False.
                If CheckOprSprLevels() = False Then
                    updated = False
                    Exit Function
                End If

                FillRs()

                updated = docc.InsertUpdateRecord(rsMain)
                If updated Then
                    ' The branch control record, with its new last running number, is saved only
                    ' after the bill row has been written; its result is not checked.
                    mBillsControlBranch.InsertUpdateRecord(DataUpdateEnum.Update)
                End If


            End If


            ' This is the direct purchase operation, separate from the
            ' Purchase_DiscountOCCAuthorisation checked above. Pay orders and demand drafts create
            ' clearing and receive transactions dated occdate.
            If OperationType = EnOCCOperationType.Purchase_DiscountOCC And updated = True Then

                If BaseType = EnOCCOBCBaseType.PayOrder_DemandDraft Then
                    updated = fCreateClearingTransaction(occdate, True)
                    If updated Then updated = fCreateReceiveTransaction(occdate, True)

                    updated = True

                ElseIf BaseType = EnOCCOBCBaseType.Cheque Then
                    'cheque purchase
                    updated = fUpdateCPLimit(purchaseamount, False)

                    ' For cheques, the purchase amount is applied to the limit first, and the
                    ' accounting entries are posted only when that succeeds.
                    If updated Then
                        updated = fAcEntriesOnChqPurchase()
                        updated = True
                    End If
                End If
            End If

            ' Authorising a purchase applies the limit change and posts the cheque purchase
            ' entries, each step only if the previous one succeeded.
            If OperationType = EnOCCOperationType.PurchaseDiscountOCCAuthorise And updated = True Then

                updated = fUpdateCPLimit(purchaseamount, False)

                If updated Then updated = fAcEntriesOnChqPurchase()

            End If

            ' Receipt authorisation of a purchased bill calls fUpdateCPLimit with True, where the
            ' purchase paths pass False. It then posts the reserve entry dated with the branch
            ' working date.
            If OperationType = EnOCCOperationType.ReceiveOCCAuthorisation AndAlso ispurchased = 1 Then
                updated = fUpdateCPLimit(purchaseamount, True)
                If updated Then updated = fBringBackReserveEntry(mWorkingDate)
            End If

            docc = Nothing

            If UpdateMode = DataUpdateEnum.Insert Then
                ' On insert, Number is taken from the saved row's OccNo column rather than from
                ' NewNumber.
                If updated Then Number = rsMain.Rows(0)("OccNo")
            End If

            InsertUpdateRecord = updated

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            docc = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Handles due-date operations: rejection restores values from history, setting saves a history
    ''' copy and then the change, and authorisation applies the extension. Every path needs IsValid
    ''' to pass first.
    ''' </summary>
    Public Function InsUpdDueDtChange() As Boolean
        Dim updated As Boolean
        Dim dOcc As CBSData.docc
        Dim rsHist As DataTable
        Try
            If IsValid() = False Then
                InsUpdDueDtChange = False
                Exit Function
            End If

            dOcc = New CBSData.docc
            ' The due-date fields come back from the history row, with DBNull turned into Nothing,
            ' 0 or an empty string. Supervisor and authorisation node are zeroed. If no history
            ' row exists, the current properties are written unchanged.
            If OperationType = EnOCCOperationType.SetDueDateRejection Then
                rsHist = dOcc.GetHistRec(BranchCode, BillCtrlType, Number, OCCYear)
                If Not rsHist Is Nothing Then
                    If rsHist.Rows.Count > 0 Then
                        With rsHist
                            OrgDueDate = IIf(IsDBNull(.Rows(0)("OrgDueDate")), Nothing, .Rows(0)("OrgDueDate"))
                            ExtendedDays = IIf(IsDBNull(.Rows(0)("ExtendedDays")), 0, .Rows(0)("ExtendedDays"))
                            DueDtOperator = IIf(IsDBNull(.Rows(0)("DueDtOperator")), 0, .Rows(0)("DueDtOperator"))
                            IsDueDtAuthorised = IIf(IsDBNull(.Rows(0)("IsDueDtAuthorised")), 0, .Rows(0)("IsDueDtAuthorised"))
                            DueDtSupervisor = 0
                            DueDtChangeDt = IIf(IsDBNull(.Rows(0)("DueDtChangeDt")), "", .Rows(0)("DueDtChangeDt"))
                            DueDtChangeNode = IIf(IsDBNull(.Rows(0)("DueDtChangeNode")), 0, .Rows(0)("DueDtChangeNode"))
                            DueDtAuthoNode = 0
                            Days = IIf(IsDBNull(.Rows(0)("Days")), 0, .Rows(0)("Days"))
                        End With
                    End If
                End If
                FillRs()
                updated = dOcc.InsertUpdateRecord(rsMain)
            Else
                'Set Due Date

                If OperationType = EnOCCOperationType.SetDueDateAuthorisation Then
                    'Due change is authorised
                    If (IsDateNull(OrgDueDate)) Then OrgDueDate = purchasedate
                    ' With no original due date, the purchase date is used; an ExtendedDays of 15
                    ' then moves it 15 days later.
                    OrgDueDate = DateAdd(DateInterval.Day, ExtendedDays, OrgDueDate)
                    IsDueDtAuthorised = 1
                    ' The extended due date becomes the next interest date for last-day-of-month
                    ' periods, or the last interest date for first-day-of-month periods.
                    If InterestPrd = OCCOBCIntPrd.IPLastDateofMonth Then
                        NextIntDate = OrgDueDate
                    ElseIf InterestPrd = OCCOBCIntPrd.IPFirstDateofMonth Then
                        LastIntDate = OrgDueDate
                    Else
                        'Do Nothing
                    End If
                End If
                FillRs()

                ' The history row is written before the update so that a rejection can later
                ' restore it. The authorisation fields are reset only after FillRs, so they do not
                ' reach this write.
                If OperationType = EnOCCOperationType.SetCPDueDt Then
                    updated = dOcc.InsRecInHistory(BranchCode, BillCtrlType, Number, OCCYear)
                    updated = dOcc.InsertUpdateRecord(rsMain)
                    IsDueDtAuthorised = 0
                    DueDtSupervisor = 0
                    DueDtAuthoNode = 0
                End If

                If OperationType = EnOCCOperationType.SetDueDateAuthorisation Then
                    updated = dOcc.InsertUpdateRecord(rsMain)
                    ' The result of fPostDiffVoucher does not affect the value returned; only the
                    ' record update decides it.
                    If IsDBNull(InterestPrd) Or InterestPrd = OCCOBCIntPrd.IPFirstDateofMonth Then
                        ''Set Due date
                        If (fPostDiffVoucher(ExtendedDays)) Then
                        Else
                            'Move to next code part
                        End If
                    ElseIf InterestPrd = OCCOBCIntPrd.IPLastDateofMonth Then
                        ''Set Due Date
                    End If
                End If
            End If

            InsUpdDueDtChange = updated
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsUpdDueDtChange ", g_modName)
        Finally
            dOcc = Nothing
            rsHist = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The body is empty, so calling it returns Nothing and changes nothing.
    ''' </summary>
    Public Function SaveAll()

    End Function

    ''' <summary>
    ''' The body is empty, so calling it returns Nothing and changes nothing.
    ''' </summary>
    Public Function AbortAll()

    End Function


End Class
