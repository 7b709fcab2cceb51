' Loads one bill record through the dobc data class into rsMain and works out which actions the
' current OperationType may take, such as edit, delete, purchase, discount, authorisation or
' receipt. Refusal messages are collected in ErrorStr. InsertUpdateRecord is the save path: it
' hands due-date operations to NewInsUpdDueDtChange, or checks the bill's flags for the operation,
' allocates a number from the branch bills control on insert, and writes rsMain through FillRs and
' dobc. After the write it posts account entries and limit updates for financing, authorisation
' and realisation. The methods share state through rsMain and the inherited properties, so those
' properties must reflect the record before a save; GetRecord fills them through FillProperties.
Imports System.Data.OleDb
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bobc
    Inherits BusinessCommon

    ''' <summary>
    ''' Creates the helper business objects for the partial class. In this code, mBillsControlBranch
    ''' supplies and stores the running bill number on insert, and mBillsControl provides the
    ''' BaseType and callingCode that are copied onto it.
    ''' </summary>
    Public Sub New()
        mBillsControlBranch = New bBillsControlBranch
        mBillsControl = New bBillsControl
        mCommission = New bCommission
        mAccounts = New bAccounts
        mBranchMaster = New bBranchMaster
        mClearingBanks = New bClearingBanks
        mClearingBranch = New bClearingBranches
        mBuyerMaster = New bBuyerMaster
        mTransportMaster = New bTransportMaster
        mBankParameters = New bBankParameters

        mbillsLimit = New bBillsLimit
    End Sub

    ''' <summary>
    ''' Returns True only when the row exists and its status allows this OperationType. The
    ''' permission flags (AllowEdit, AllowPurchase and so on) and the ErrorStr messages are set
    ''' afterwards, by the branch that matches OperationType.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Short, ByVal OBCNumber As Integer, ByVal pyear As Integer) As Boolean
        Dim obj As dobc
        Try
            ' Starts as True; each failure path below resets it to False before leaving.
            GetRecord = True
            obj = New dobc
            rsMain = obj.GetRecord(pBranchCode, pBillCtrlCode, OBCNumber, pyear, Nothing)
            ' A missing table or an empty one returns False without calling FillProperties, so the
            ' properties keep whatever they held before.
            If IsNothing(rsMain) Then
                obj = Nothing
                GetRecord = False
                Exit Function
            End If
            If rsMain.Rows.Count = 0 Then
                obj = Nothing
                GetRecord = False
                Exit Function
            ElseIf rsMain.Rows.Count <> 0 Then
                ' Status is read from the raw row before FillProperties, so a refused record never
                ' reaches the properties. Closed bills are always refused. Transferred and
                ' realised bills load only when OperationType is Transfer.
                If rsMain.Rows(0)("status") = OBCStatus.OBCStatusClosed Then
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1081")
                    GetRecord = False
                    Exit Function
                ElseIf rsMain.Rows(0)("status") = OBCStatus.OBCStatusTranferred Then
                    If OperationType <> EnOBCOperationType.EnOBCOperationType_Transfer Then
                        ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0875")
                        GetRecord = False
                        Exit Function
                    End If
                ElseIf rsMain.Rows(0)("Status") = OBCStatus.OBCStatusRealised Then
                    If OperationType <> EnOBCOperationType.EnOBCOperationType_Transfer Then
                        ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1433")
                        GetRecord = False
                        Exit Function
                    End If
                End If
            End If
            If rsMain.Rows.Count <> 0 Then
                ' FillProperties copies the row into the properties. Every permission check below
                ' reads those properties (EntryAuthorised, ispurchased, isdiscounted, Status and
                ' so on), not rsMain.
                FillProperties()
                GetRecord = True
            End If
            obj = Nothing
            If OperationType = EnOBCOperationType.EnOBCOperationType_EditingOBC Then
                ' Once the entry is authorised, editing and deleting are both disabled and a
                ' message is set. Otherwise both are enabled.
                If EntryAuthorised = 1 Then
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0776")
                    AllowEdit = False
                    AllowDelete = False
                Else
                    AllowEdit = True
                    AllowDelete = True
                End If
            ElseIf OperationType = EnOBCOperationType.EnOBCOperationType_Purchase_Modify Then
                ' Purchase modification is blocked only when the bill is purchased and that
                ' purchase is already authorised. A bill that is not purchased passes.
                If ispurchased = 1 Then
                    If purchaseauthorised = 1 Then
                        AllowPurchase = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1082") & vbNewLine
                    Else
                        AllowPurchase = True
                    End If
                Else
                    AllowPurchase = True
                End If
            ElseIf OperationType = EnOBCOperationType.Purchase Then
                ' Purchase needs an authorised entry. Example: with EntryAuthorised = 1,
                ' ispurchased = 0 and isdiscounted = 1, the second branch runs, so AllowPurchase
                ' is False and Msg1084 is appended.
                If EntryAuthorised = 1 Then
                    If ispurchased = 1 Then
                        AllowPurchase = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1083") & vbNewLine
                    ElseIf isdiscounted = 1 Or Status = OBCStatus.OBCStatusTranferred Then
                        AllowPurchase = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1084") & vbNewLine
                    Else
                        AllowPurchase = True
                    End If
                Else
                    AllowPurchase = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1085") & vbNewLine
                End If
            ElseIf OperationType = EnOBCOperationType.EnOBCOperationType_Discount Then
                ' Discount is blocked only when ispurchased and discountauthorised are both 1.
                ' Every other combination sets AllowDiscount to True.
                If ispurchased = 1 Then
                    If discountauthorised = 1 Then
                        AllowDiscount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1086") & vbNewLine
                    Else
                        AllowDiscount = True
                    End If
                Else
                    AllowDiscount = True
                End If
            ElseIf OperationType = EnOBCOperationType.Cancellation Then
                ' The Cancellation result is reported through AllowDiscount. It is True only when
                ' the entry is authorised and the bill is neither discounted nor purchased.
                ' Discounted is tested first, so a bill that is both gets Msg1087.
                If EntryAuthorised = 1 Then
                    If isdiscounted = 1 Then
                        AllowDiscount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1087") & vbNewLine
                    ElseIf ispurchased = 1 Then
                        AllowDiscount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1088") & vbNewLine
                    Else
                        AllowDiscount = True
                    End If
                Else
                    AllowDiscount = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1089")
                End If
            ElseIf OperationType = EnOBCOperationType.PurchaseAuth Then
                ' Purchase authorisation is allowed only for a purchased bill whose purchase is
                ' not yet authorised.
                If ispurchased = 1 Then
                    If purchaseauthorised = 1 Then
                        AllowPurchaseAuthorise = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1090") & vbNewLine
                    Else
                        AllowPurchaseAuthorise = True
                    End If
                Else
                    AllowPurchaseAuthorise = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1091") & vbNewLine
                End If
            ElseIf OperationType = EnOBCOperationType.DiscountAuth Then
                ' Discount authorisation follows the same rule, using isdiscounted and
                ' discountauthorised.
                If isdiscounted = 1 Then
                    If discountauthorised = 1 Then
                        AllowDiscountAuthorise = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1092") & vbNewLine
                    Else
                        AllowDiscountAuthorise = True
                    End If
                Else
                    AllowDiscountAuthorise = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1093") & vbNewLine
                End If
            ElseIf OperationType = EnOBCOperationType.Receipt Then
                ' Receipt needs a despatched bill that is not yet received and whose status is
                ' neither transferred nor realised. Every other case also disables edit and
                ' delete.
                If isdespatched = 1 And isreceived <> 1 And Status <> OBCStatus.OBCStatusTranferred And Status <> OBCStatus.OBCStatusRealised Then
                    AllowReceipt = True
                Else
                    ' The message is chosen in this order: not despatched, then already returned,
                    ' then a general refusal.
                    If isdespatched <> 1 Then
                        AllowReceipt = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1094") & vbNewLine
                    Else
                        If isreturned = 1 Then
                            ' This assignment replaces any text already in ErrorStr instead of
                            ' appending to it.
                            ErrorStr = "Selected Bill is Already Returned!" & vbNewLine
                        Else
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1095") & vbNewLine
                        End If
                    End If
                    AllowReceipt = False
                    AllowEdit = False
                    AllowDelete = False
                End If
            End If
        Catch ex As Exception
            ' Every exception is rethrown through LANVOVEXError, tagged with the method name and
            ' g_modName.
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Handles the three due-date operations: revert from history, change, and authorise. It is
    ''' reached only through InsertUpdateRecord's routing, and IsValid must pass first.
    ''' </summary>
    Public Function NewInsUpdDueDtChange() As Boolean
        Dim obj As dobc
        Try

            Dim rsHist As DataTable
            Dim blnFlag As Boolean
            If IsValid() = False Then
                NewInsUpdDueDtChange = False
                Exit Function
            End If
            NewInsUpdDueDtChange = True
            obj = New dobc
            ' Revert restores the due-date fields from the history row returned by GetHistRec and
            ' saves them. If there is no history row, the current property values are saved
            ' unchanged.
            If OperationType = EnOBCOperationType.EnOBCOperationType_ChangeDueDate_Revert Then
                rsHist = obj.GetHistRec(BranchCode, BillCtrlType, Number, OBCYear)
                If rsHist.Rows.Count > 0 Then
                    With rsHist
                        OrgDueDate = IIf(IsDBNull(.Rows(0)("OrgDueDate")), "", .Rows(0)("OrgDueDate"))
                        ExtendedDays = IIf(IsDBNull(.Rows(0)("ExtendedDays")), 0, .Rows(0)("ExtendedDays"))
                        DueDtOperator = IIf(IsDBNull(.Rows(0)("DueDtOperator")), 0, .Rows(0)("DueDtOperator"))
                        IsDueDtAuthorised = IIf(IsDBNull(.Rows(0)("IsDueDtAuthorised")), 0, .Rows(0)("IsDueDtAuthorised"))
                        ' The supervisor and authorisation node are zeroed rather than restored,
                        ' so the reverted record is left without a due-date authorisation.
                        DueDtSupervisor = 0
                        DueDtChangeDt = IIf(IsDBNull(.Rows(0)("DueDtChangeDt")), "", .Rows(0)("DueDtChangeDt"))
                        DueDtChangeNode = IIf(IsDBNull(.Rows(0)("DueDtChangeNode")), 0, .Rows(0)("DueDtChangeNode"))
                        DueDtAuthoNode = 0
                        duedays = IIf(IsDBNull(.Rows(0)("DueDays")), 0, .Rows(0)("DueDays"))
                    End With
                End If
                FillRs()
                blnFlag = obj.InsertUpdateRecord(rsMain)
            Else
                ' Authorising moves the original due date forward by ExtendedDays. If OrgDueDate
                ' is not a valid date, purchasedate is used as the base. For example, a base date
                ' D with ExtendedDays = 15 becomes D + 15 days and IsDueDtAuthorised becomes 1.
                If OperationType = EnOBCOperationType.AuthorizeChangeDueDate Then
                    If IsDate(OrgDueDate) = False Then
                        OrgDueDate = purchasedate
                    End If
                    OrgDueDate = DateAdd(Microsoft.VisualBasic.DateInterval.Day, ExtendedDays, CDate(OrgDueDate))
                    IsDueDtAuthorised = 1

                    ' The new due date becomes NextIntDate for monthly interest or LastIntDate for
                    ' daily interest, so the interest schedule follows the extension.
                    If InterestPrd = OCCOBCIntPrd.OCCOBCIntPrd_Monthly Then
                        NextIntDate = OrgDueDate
                    ElseIf InterestPrd = OCCOBCIntPrd.OCCOBCIntPrd_Daily Then
                        LastIntDate = OrgDueDate
                    End If

                End If

                ' FillRs runs after the authorise adjustments, so the row that is saved carries
                ' the new due date and interest dates.
                FillRs()
                If OperationType = EnOBCOperationType.DueDateChange Then
                    ' A change first copies the current record into history, which a later revert
                    ' reads back, and then saves the new values.
                    blnFlag = obj.InsRecInHistory(BranchCode, BillCtrlType, Number, OBCYear)
                    blnFlag = obj.InsertUpdateRecord(rsMain)
                    ' These resets run after FillRs and the save, so only later use of the
                    ' properties sees zero.
                    IsDueDtAuthorised = 0
                    DueDtSupervisor = 0
                    DueDtAuthoNode = 0
                End If

                If OperationType = EnOBCOperationType.AuthorizeChangeDueDate Then
                    blnFlag = obj.InsertUpdateRecord(rsMain)
                    ' For daily interest, or a null interest period, the extension is followed by
                    ' a voucher posting based on ExtendedDays.
                    If IsDBNull(InterestPrd) Or InterestPrd = OCCOBCIntPrd.OCCOBCIntPrd_Daily Then
                        If fPostDiffVoucher(ExtendedDays) = True Then
                        End If
                    ElseIf InterestPrd = OCCOBCIntPrd.OCCOBCIntPrd_Monthly Then

                    End If
                End If
            End If
            ' The result is the last assigned blnFlag, which comes from a dobc save call.
            NewInsUpdDueDtChange = blnFlag
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "NewInsUpdDueDtChange", g_modName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Main save entry point. The operation checks must all pass before anything is written. On
    ''' insert, the allocated bill number is written back into Number.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim obj As dobc
        Try

            Dim blnFlag As Boolean
            Dim CheckNo As Double

            ' ErrorStr is cleared so that only messages from this call decide the abort check
            ' further down.
            ErrorStr = ""

            ' Due-date operations skip the checks below and are handled entirely by
            ' NewInsUpdDueDtChange.
            If OperationType = EnOBCOperationType.AuthorizeChangeDueDate _
                 Or OperationType = EnOBCOperationType.EnOBCOperationType_ChangeDueDate_Revert _
                 Or OperationType = EnOBCOperationType.DueDateChange Then
                InsertUpdateRecord = NewInsUpdDueDtChange()
                Exit Function
            End If
            ' Editing runs IsValid and refuses an authorised entry. The refusal takes effect
            ' through the ErrorStr check further down.
            If OperationType = EnOBCOperationType.EnOBCOperationType_EditingOBC Then
                If IsValid() = False Then
                    InsertUpdateRecord = False
                    Exit Function
                End If
                If EntryAuthorised = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0779") & vbNewLine
                End If
            ElseIf OperationType = EnOBCOperationType.Purchase Then
                If ispurchased = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1096") & vbNewLine
                ElseIf isdiscounted = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1087") & vbNewLine
                ElseIf EntryAuthorised <> OBCAuthoType.OBCAuthoType_Supervised Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1097") & vbNewLine
                End If
            ElseIf OperationType = EnOBCOperationType.EnOBCOperationType_Purchase_Modify Then
                If purchaseauthorised = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1098") & vbNewLine
                ElseIf isdiscounted = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1087") & vbNewLine
                ElseIf ispurchased <> 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1099") & vbNewLine
                End If
            ElseIf OperationType = EnOBCOperationType.PurchaseAuth Then
                ' Purchase authorisation and financing authorisation share one rule: the bill must
                ' be purchased, not transferred, and not yet purchase-authorised.
                If ispurchased <> 1 Or Status = OBCStatus.OBCStatusTranferred Or purchaseauthorised = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1100") & vbNewLine
                End If
            ElseIf OperationType = EnOBCOperationType.EnOBCOperationType_Finacing_Authorisation Then
                If ispurchased <> 1 Or Status = OBCStatus.OBCStatusTranferred Or purchaseauthorised = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1100") & vbNewLine
                End If

            ElseIf OperationType = EnOBCOperationType.Cancellation Then
                If EntryAuthorised <> OBCAuthoType.OBCAuthoType_Supervised Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1101") & vbNewLine
                ElseIf ispurchased = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1083") & vbNewLine
                ElseIf isdiscounted = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1087") & vbNewLine
                ElseIf discountauthorised = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1102") & vbNewLine
                End If
            ElseIf OperationType = EnOBCOperationType.EnOBCOperationType_Discount Then
                ' Discount saving needs isdiscounted = 1 with the discount not yet authorised.
                If isdiscounted <> 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1103") & vbNewLine
                ElseIf discountauthorised = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1104")
                End If
            ElseIf OperationType = EnOBCOperationType.DiscountAuth Then
                If isdiscounted <> 1 Or Status = OBCStatus.OBCStatusTranferred Or discountauthorised = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1105") & vbNewLine
                End If
            ElseIf OperationType = EnOBCOperationType.EnOBCOperationtype_sendToCollection Then
                ' Sending to collection passes only for a discounted bill whose discount is not
                ' authorised and whose status is not closed.
                If isdiscounted = 1 And discountauthorised <> 1 And Status <> OBCStatus.OBCStatusClosed Then
                    'Passed
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1106") & vbNewLine
                End If

            End If

            ' Any message collected above aborts the save before any row or counter is touched.
            If ErrorStr <> "" Then
                InsertUpdateRecord = False
                Exit Function
            End If

            obj = New dobc

            ' When no table is loaded, or on insert, the record is reloaded and a blank row is
            ' appended for FillRs to fill.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(BranchCode, BaseType, Number, OBCYear)
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' A new number comes from the branch bills control. It is stored as lastrunningNo
                ' and the branch counter is saved, along with BaseType and callingCode copied from
                ' mBillsControl, before the bill row itself is written.
                If mBillsControlBranch.GetRecord(BranchCode, BillCtrlType) = True Then
                    CheckNo = mBillsControlBranch.fGetNextOCCOBCNumber(BranchCode, BillCtrlType)
                    mBillsControlBranch.lastrunningNo = CheckNo
                    With mBillsControl
                        mBillsControlBranch.BaseType = mBillsControl.BaseType
                        mBillsControlBranch.callingCode = mBillsControl.callingCode
                        blnFlag = mBillsControlBranch.InsertUpdateRecord(DataUpdateEnum.Update)
                    End With
                End If
                ' CheckNo stays 0 when the branch control record cannot be loaded or the number
                ' function returns 0. In either case the insert stops with Msg0781.
                If CheckNo = 0 Then
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0781") & vbNewLine
                    InsertUpdateRecord = False
                    Exit Function
                End If
                Number = CheckNo
            Else
                ' Updates reuse the existing number and go straight on to the write.
                blnFlag = True
            End If

            ' Discount authorisation, and financing with BaseType 6, set discountauthorised before
            ' FillRs so the flag is saved with the row.
            If OperationType = EnOBCOperationType.DiscountAuth Or (OperationType = EnOBCOperationType.EnOBCOperationtype_Finacing And BaseType = 6) Then discountauthorised = 1

            If blnFlag = True Then
                ' If the operator or supervisor level check fails, the method returns here without
                ' writing the row.
                If CheckOprSprLevels() = False Then
                    blnFlag = False
                    Exit Function
                End If
                FillRs()
                blnFlag = obj.InsertUpdateRecord(rsMain)
            End If
            obj = Nothing

            ' After a financing save, BP posts purchase entries and updates the limit by
            ' purchaseamount, and BD does the same with discount entries and discountamount. The
            ' limit is updated only if the entries succeed.
            If OperationType = EnOBCOperationType.EnOBCOperationtype_Finacing Then
                If BaseType = EnOCCOBCBaseType.BP Then
                    blnFlag = fAcEntriesOnBDAndBP(enOBCAccounts.OBCAccountsBillPurchase)
                    If blnFlag = True Then blnFlag = fUpdateBPBDLimit(purchaseamount, Acno, BaseType, False, 0)
                ElseIf BaseType = EnOCCOBCBaseType.BD Then
                    blnFlag = fAcEntriesOnBDAndBP(enOBCAccounts.OBCAccountsBillDiscount)
                    If blnFlag = True Then blnFlag = fUpdateBPBDLimit(discountamount, Acno, BaseType, False, 0)
                End If

            End If
            ' Purchase authorisation posts the purchase entries and updates the limit, following
            ' the same pattern as BP financing.
            If OperationType = EnOBCOperationType.PurchaseAuth Then
                blnFlag = fAcEntriesOnBDAndBP(enOBCAccounts.OBCAccountsBillPurchase)
                If blnFlag = True Then blnFlag = fUpdateBPBDLimit(purchaseamount, Acno, BaseType, False, 0)
            End If
            If OperationType = EnOBCOperationType.DiscountAuth Then
                blnFlag = fAcEntriesOnBDAndBP(enOBCAccounts.OBCAccountsBillDiscount)
                If blnFlag = True Then blnFlag = fUpdateBPBDLimit(discountamount, Acno, BaseType, False, 0)
            End If
            ' Realisation calls fUpdateBPBDLimit with True for each amount whose flag is set. When
            ' both flags are 1, both calls run and blnFlag keeps the purchase call's result.
            If OperationType = EnOBCOperationType.Realise Then
                If (isdiscounted = 1) Then
                    blnFlag = fUpdateBPBDLimit(discountamount, Acno, BaseType, True, 0)
                End If
                If (ispurchased = 1) Then
                    blnFlag = fUpdateBPBDLimit(purchaseamount, Acno, BaseType, True, 0)
                End If
            End If

            If blnFlag = True Then

                If UpdateMode = DataUpdateEnum.Insert Then
                    ' After a successful insert, Number is read back from the ObcNo column of the
                    ' first row in rsMain.
                    Number = rsMain.Rows(0).Item("ObcNo")
                End If

            End If

            InsertUpdateRecord = blnFlag

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            obj = Nothing
        End Try
    End Function


End Class
