' Loads, checks and saves a bill-collection record for one branch, bill-control type, number and
' year, and adjusts helper records that depend on it. GetRecord reads a DataTable through dIBC
' into rsMain and sets permission flags according to OperationType. IsValid sends each operation
' type to its own validator. InsertUpdateRecord reads the branch working date, runs checks for the
' operation type, and on insert takes the next number from the branch control record. It then
' saves rsMain and, depending on the operation, posts entries, links the record to an OBC record
' and updates the LC balance. All of these rely on OperationType and the record properties being
' set beforehand, and they report problems through ErrorStr, where messages are joined with "|".
#Region "Imports"

Imports Solroza.Banking.CBS.Enums

#End Region

Partial Public Class bibc
    Inherits BusinessCommon
    
#Region "Variable Declaration"

    ''' <summary>
    ''' Every Catch block in this file passes this module name and its routine name to
    ''' LANVOVEXError, and that wrapped exception is what reaches the caller.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bibc"
    ''' <summary>
    ''' Holds the current record's rows. GetRecord replaces it, an insert appends a row to it, and
    ''' the data layer saves it, so a save writes whatever table the most recent load or insert left
    ''' here.
    ''' </summary>
    Private rsMain As New DataTable
    ''' <summary>
    ''' These public helper objects are loaded as a side effect of GetRecord, InsertUpdateRecord and
    ''' BookingEntryValidate, so a caller that reads them afterwards sees the records from the last
    ''' call.
    ''' </summary>
    Public mAccounts As New bAccounts
    Public mCommission As New bCommission
    Public mBillsControlBranch As New bBillsControlBranch
    Public mBillsControl As New bBillsControl
    Public mClearingBanks As New bClearingBanks
    Public mClearingBranch As New bClearingBranches
    Public mBuyerMaster As New bBuyerMaster
    Public mTransportMaster As New bTransportMaster
    Public mBankMaster As New bBankMaster
    Public mBranchMaster As New bBranchMaster
    Public mBankParameters As New bBankParameters

#End Region

#Region "Standard Functions"

    ''' <summary>
    ''' Replaces every helper created by the field initialisers with a new instance, so each bibc
    ''' starts with its own unloaded helpers. A constructor failure comes out as a LANVOVEXError
    ''' exception.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Try
            mAccounts = New bAccounts
            mCommission = New bCommission
            mBillsControlBranch = New bBillsControlBranch
            mBillsControl = New bBillsControl
            mClearingBanks = New bClearingBanks
            mClearingBranch = New bClearingBranches
            mBuyerMaster = New bBuyerMaster
            mTransportMaster = New bTransportMaster
            mBankMaster = New bBankMaster
            mBranchMaster = New bBranchMaster
            mBankParameters = New bBankParameters
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Class_Initialize_Renamed", g_modName)
        End Try
    End Sub

    Sub New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Sets every helper reference to Nothing. Any member that uses a helper after this runs would
    ''' hit a null reference until the helpers are created again.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        mAccounts = Nothing
        mCommission = Nothing
        mBillsControlBranch = Nothing
        mBillsControl = Nothing
        mClearingBanks = Nothing
        mClearingBranch = Nothing
        mBuyerMaster = Nothing
        mTransportMaster = Nothing
        mBankMaster = Nothing
        mBranchMaster = Nothing
        mBankParameters = Nothing
    End Sub

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Returns True only when dIBC finds at least one row for the four key values. The same call
    ''' also loads the matching bill-control branch and bill-control records and recomputes the edit
    ''' and remittance flags.
    ''' </summary>
    Public Function GetRecord(pBranchCode As Int32, pBillCtrlCode As Int16, ibcnumber As Int32, pyear As Int32,
                              Optional dt As DataTable = Nothing) As Boolean
        Try
            Dim rs As New Solroza.Banking.CBS.CBSData.dIBC
            ErrorStr = ""
            rs = New Solroza.Banking.CBS.CBSData.dIBC
            rsMain = rs.GetRecord(pBranchCode, pBillCtrlCode, ibcnumber, pyear, Nothing)

            ' When no row comes back, FillProperties is skipped and the function keeps its default
            ' value of False.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If

            If GetRecord Then
                mBillsControlBranch.GetRecord(pBranchCode, pBillCtrlCode)
                mBillsControl.GetRecord(pBillCtrlCode)
            End If

            ' Edit and delete are always switched off here. The permission checks below then run
            ' even when no row was found, so they use whatever property values the object already
            ' held.
            AllowEdit = False
            AllowDelete = False
            If OperationType = EnumClass.EnIBcOperationType.BookingAuthorisation Then
                If isBookingAuthorised = 1 Then ' Since this field is common with Remittance Status
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0776")
                    AllowEdit = False
                    AllowDelete = False
                End If
            ElseIf OperationType = EnumClass.EnIBcOperationType.RemitGenerate Or OperationType = EnumClass.EnIBcOperationType.RemitCancel Then
                'Do Nothing - this is handled in the functions they call

            ElseIf OperationType = EnumClass.EnIBcOperationType.ChqRemittance Then
                ' Under bank nature 20, remittance needs both an authorised cheque receipt and a
                ' record not yet remitted. Under any other nature, only the not-yet-remitted test
                ' applies.
                If GetBankNature() = 20 Then
                    If IsChqReceivedAuthorised = 1 And isChqRemitted <> 1 Then
                        'receipt is authorised
                        AllowRemittance = True
                    Else
                        ' The message is appended with a trailing "|" so that it can sit alongside
                        ' earlier messages in ErrorStr.
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0777") & "|"
                        AllowRemittance = False
                    End If
                Else
                    If isChqRemitted <> 1 Then
                        AllowRemittance = True
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0777") & "|"
                        AllowRemittance = False
                    End If
                End If
            ElseIf OperationType = EnumClass.EnIBcOperationType.ChqRemittanceAuth Then
                ' Remittance authorisation is allowed only when Status is exactly 12. Any other
                ' status adds a message and clears the flag.
                If Status = 12 Then
                    AllowRemittanceAuthorise = True
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0777") & "|"
                    AllowRemittanceAuthorise = False
                End If

            End If

            rs = Nothing
            Return GetRecord
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns False as soon as the branch lookup, the operation checks or the numbering fails.
    ''' Otherwise the result comes from the posting and save steps, and it is overwritten by the LC
    ''' update result when LcNo is positive and the operation is one of the LC cases below.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum, Optional pBranchId As Int32 = 0,
                                       Optional pTerminalId As Int32 = 0) As Boolean
        Dim rs As New CBSData.dIBC
        Dim lamount As Double
        Dim camount As Double
        Dim davail As Object
        Dim Result As Boolean
        Try
            ErrorStr = ""


            ' The branch working date is read first because the posting, charges and return-charge
            ' routines below all take it as davail. An unknown branch stops the method before
            ' anything is written.
            With mBranchMaster
                If .GetRecord(BranchCode) = True Then
                    davail = .WorkingDate
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0778") & "|"
                    Return 0
                End If
            End With

            ' Each operation-specific check here only appends to ErrorStr. All of them are judged
            ' together by the single ErrorStr test that follows.
            If OperationType = EnumClass.EnIBcOperationType.BookingAuthorisation Then
                If isBookingAuthorised = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0779") & "|" ' ZERO(Active) means not authorized. 1 is authorized
                End If
            ElseIf OperationType = EnumClass.EnIBcOperationType.RemitEntry Then
                If isBookingAuthorised = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0780") & "|"
                End If
            ElseIf OperationType = EnumClass.EnIBcOperationType.ChqReceived Then
                ' For any receipt mode other than 3, the account number is replaced by the GL
                ' number of the bill-control record for BaseType.
                If recchequeby <> 3 Then  ' if check by is not own bank then base the offset entry on the control record
                    mBillsControl.GetRecord(Me.BaseType)
                    Me.Acno = mBillsControl.GlNo
                End If
            ElseIf OperationType = EnumClass.EnIBcOperationType.ChqreceivedAuth Then
                ' Cheque-receipt authorisation requires the bill-control to be set up for ibctype,
                ' and otherwise copies that helper's error text. With receipt mode 3, the cheque
                ' is also marked paid on Acno.
                If Not mBillsControl.fIsControlSetForType((Me.ibctype)) Then
                    ErrorStr = ErrorStr & mBillsControl.ErrorStr
                Else
                    If recchequeby = 3 Then
                        MarkChqPaid(Me.Acno, Me.recchqddnumber)
                    End If
                End If

            End If

            ' Any message gathered so far, including one caused only by the lookups above, stops
            ' the save and returns False.
            If ErrorStr <> "" Then
                Return 0
            End If

            rs = New CBSData.dIBC

            If (rsMain Is Nothing) Then rsMain = New DataTable

            ' On insert, the table is loaded for the current keys and a new empty row is appended
            ' to it. That row is what is saved further down.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = rs.GetRecord(BranchCode, ibctype, ibcnumber, ibcyear, Nothing)
                rsMain.Rows.Add(rsMain.NewRow())
            End If

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                mBillsControl.GetRecord(ibctype)
                ' The next number is taken only when a branch control row exists for this base
                ' type and calling code. That number is written back as lastrunningNo so that the
                ' following insert gets a higher number.
                If (mBillsControlBranch.GetRecForBasenCallCode((BaseType), mBillsControl.callingCode, (BranchCode))) Then
                    lamount = mBillsControlBranch.fGetNextOCCOBCNumber(BranchCode, ibctype)
                    mBillsControlBranch.lastrunningNo = CInt(lamount)
                    With mBillsControl
                        mBillsControlBranch.BaseType = mBillsControl.BaseType
                        mBillsControlBranch.callingCode = mBillsControl.callingCode
                        mBillsControlBranch.lastrunningNo = CInt(lamount)
                        Result = mBillsControlBranch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    End With
                End If

                ' The number is zero when no branch control row was found or when the generator
                ' returned 0, and the insert is then refused. Example: a generator result of 57
                ' makes ibcnumber 57.
                If lamount = 0 Then
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0781") & "|"
                    Return 0
                Else
                    ibcnumber = CInt(lamount)
                End If
            Else : Result = True
            End If

            ' For cheque-receipt authorisation, the result of posting entries on the working date
            ' decides whether the record is saved at all.
            If OperationType = EnumClass.EnIBcOperationType.ChqreceivedAuth Then
                Result = fPostAcEntriesForIBC(davail)

                'this can be made better. We can call it once when booking is done, and then the another entry which has to be created before authorization
                If recchequeby <> 2 Then
                    ' An OBC link is processed only when OBCNumber is non-zero. When the receiving
                    ' bank is the own bank, that OBC is also marked as remitted.
                    If OBCNumber <> 0 Then
                        fAddInOBCRecTable()
                        If recchequeby <> 2 Then
                            If recbank = vcOwnBank Then
                                MarkOBCAsRemitted(BranchCode, OBCType, OBCNumber, CShort(OBCYear))
                            End If
                        End If
                    End If
                End If

            End If


            ' camount takes a copy of billamount just before the save. The booking-authorisation
            ' LC update later passes billamount minus this copy, for example 1000 − 1000 = 0 when
            ' nothing changes billamount in between, or the full amount when this save step was
            ' skipped.
            If Result = True Then
                camount = CDbl(billamount)
                FillRs()
                Result = rs.InsertUpdateRecord(rsMain)
            End If
            ' Remittance authorisation can post charge vouchers using the commission and postage
            ' income accounts of whichever bill-control record was loaded last.
            If OperationType = EnumClass.EnIBcOperationType.RemittAuth Then
                'besides updating the record, also do accounting entries
                If recchequeby = 2 Then
                    If isChqReturned = 0 Then
                        If GetBankNature() = 20 Then

                            Call GenerateChargesVouchers(CLng(Acno), CLng(mBillsControl.commincomeplac), CLng(mBillsControl.postageincomeplac), davail, 0, 0)
                        End If
                    End If
                End If
                ' For the own bank, the record is reloaded through GetRecord, which replaces
                ' rsMain and the properties and resets ErrorStr. The remittance fields are then
                ' filled in and the record is saved a second time.
                If recbank = vcOwnBank Then
                    MarkOBCAsRemitted(BranchCode, OBCType, OBCNumber, CShort(OBCYear))
                    If OBCNumber <> 0 Then
                        fAddInOBCRecTable()
                    End If
                    If Result Then
                        GetRecord((BranchCode), (ibctype), (ibcnumber), (ibcyear))
                        UpdateRemitDetails()
                        FillRs()
                        Result = rs.InsertUpdateRecord(rsMain)
                    End If
                End If
            End If

            If OperationType = EnumClass.EnIBcOperationType.BookingModify Then
                If Result Then
                    fMarkAsIBCRecInOBC()
                End If
            End If

            ' A cancelled bill with Status 6 marks its OBC as remitted and records the link in
            ' both directions.
            If OperationType = EnumClass.EnIBcOperationType.BillCancel Then
                If Status = 6 Then
                    'Mark the OBC as Remitted so that it is not used in future
                    MarkOBCAsRemitted(BranchCode, OBCType, OBCNumber, CShort(OBCYear))
                    fAddInOBCRecTable()
                    fMarkAsIBCRecInOBC()
                End If
            ElseIf OperationType = EnumClass.EnIBcOperationType.ChequeReturnReq Then
                ' Return charges are generated only when ReturnChgReq is 1. They are debited from
                ' ChgFromAcNo on the working date.
                If ReturnChgReq = 1 Then
                    'update from the chgacno the postage charges which we are charging from customer
                    GenerateIBCReturnCharges(CLng(ChgFromAcNo), davail)
                End If
            End If

            rs = Nothing

            ' After a successful insert, the number is read back from the first row of rsMain so
            ' that the caller sees the stored value.
            If Result = True AndAlso UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ibcnumber = rsMain.Rows(0)("ibcnumber")
            End If

            InsertUpdateRecord = Result

            'update lc balance
            rs = New CBSData.dIBC
            ' The LC balance is touched only for a positive LcNo and only for the five operation
            ' types listed. Any other type keeps the save result.
            If LcNo > 0 Then
                If OperationType() = EnumClass.EnIBcOperationType.BookingModify Then
                    InsertUpdateRecord = CBool(LcReverSalVoucher(pBranchId, pTerminalId))
                ElseIf OperationType = EnumClass.EnIBcOperationType.BillReject Then
                    InsertUpdateRecord = rs.RejUpdateLCRemAmount(CInt(LcNo), CDbl(billamount))
                ElseIf OperationType = EnumClass.EnIBcOperationType.BillCancelAuth Then
                    InsertUpdateRecord = CBool(LcCancellationVoucher(pBranchId, pTerminalId))
                ElseIf OperationType = EnumClass.EnIBcOperationType.BookingEntry Then
                    InsertUpdateRecord = rs.UpdateLCUseAmount(CInt(LcNo), CDbl(billamount))

                ElseIf OperationType = EnumClass.EnIBcOperationType.BookingAuthorisation Then
                    InsertUpdateRecord = rs.UpdateLCUseAmount(CInt(LcNo), CDbl(billamount) - camount)
                End If
            End If

            rs = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Sets the remitted amount to the bill amount minus postage and adjustment, for example 10000
    ''' − 50 − 200 = 9750, and stamps the operator and supervisor. The GL account is set only when
    ''' the bill-control record for ibctype is found. The function returns True unless an exception
    ''' is raised.
    ''' </summary>
    Private Function UpdateRemitDetails() As Boolean
        Try
            Dim mbills As New bBillsControl
            UpdateRemitDetails = True
            mbills = New bBillsControl
            Me.remtamount = (Me.billamount - Me.recpostage - Me.recadjustment)
            Me.remtoperator = Operator_Renamed
            Me.remtsupervisor = Supervisor

            If mbills.GetRecord(ibctype) Then remtglno = mbills.SelfBrAdvGLAc
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateRemitDetails", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Bill cancellation is checked only by IsValidReturn. Booking entry and booking authorisation
    ''' go to BookingEntryValidate, and cheque receipt goes to ChqRecValidate. Every other operation
    ''' type passes.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim bFlag As Boolean
        Try
            ErrorStr = ""
            bFlag = True

            If OperationType = EnumClass.EnIBcOperationType.BillCancel Then
                IsValid = IsValidReturn()
                Exit Function
            End If

            If OperationType = EnumClass.EnIBcOperationType.BookingEntry Or OperationType = EnumClass.EnIBcOperationType.BookingAuthorisation Then
                bFlag = BookingEntryValidate()
            ElseIf OperationType = EnumClass.EnIBcOperationType.ChqReceived Then
                bFlag = ChqRecValidate()
            End If

            IsValid = bFlag

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Stops at the first failing check and returns False. The first checks replace ErrorStr, while
    ''' later ones append to it, so earlier text survives only from the checks that append.
    ''' </summary>
    Private Function BookingEntryValidate() As Boolean
        Dim findResult As Boolean
        Dim davail As Object
        Try
            BookingEntryValidate = True
            If BranchCode = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0602") & "|"
                Return False
            End If

            If ibctype = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0782") & "|"
                Return False
            End If

            If ibcnumber = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0783") & "|"
                Return False
            End If

            ' Appending "" turns a missing setting into an empty string before ToUpper is applied.
            ' The comparison reads as (upper value = literal) = False, so this block runs only
            ' when the configured short name differs from the literal.
            If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "LANVIRIX" = False Then
                ' A party name is required unless both the bank nature is 20 and frombank is 4.
                If GetBankNature() <> 20 Or frombank <> 4 Then
                    If String.IsNullOrEmpty(PartyName) OrElse PartyName.Trim = "" Then
                        ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0784") & "|"
                        Return False
                    End If
                End If
            End If

            If String.IsNullOrEmpty(billnumber) OrElse billnumber.Trim = "" Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0785") & "|"
                Return False
            End If

            If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "LANVIRIX" = False Then
                If String.IsNullOrEmpty(lrnumber) OrElse lrnumber.Trim = "" Then
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0786") & "|"
                    Return False
                End If
            End If

            If goodsvalue = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0787") & "|"
                Return False
            End If

            If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "LANVIRIX" = False Then
                If String.IsNullOrEmpty(transportname) OrElse transportname.Trim = "" Then
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0788") & "|"
                    Return False
                End If
            End If

            If BaseType = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0789") & "|"
                Return False
            End If

            ' A new branch object is created here. Later it is reloaded with recbranch, so the
            ' CoreBankingStatus checked further down belongs to the receiving branch, not the
            ' booking branch.
            mBranchMaster = New bBranchMaster
            With mBranchMaster
                findResult = .GetRecord(BranchCode)
                If findResult = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0274") & "|"
                    Return False
                Else
                    davail = .WorkingDate
                    ' A system lock returns at once. Maintenance mode only sets the result to
                    ' False and lets the checks continue, so the function still ends as False.
                    If .SystemLock <> 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0301") & "|"
                        Return False
                    ElseIf .MaintainanceMode <> 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0302") & "|"
                        BookingEntryValidate = False
                    Else
                        'Added on 20/02/2007 from here
                        If Not IsDateNull(ibcdate) Then
                            If Not IsDateNull(.WorkingDate) Then
                                If CDate(.WorkingDate) <> CDate(ibcdate) Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0790") & "|"
                                    Return False
                                End If
                            End If
                        End If
                        'End  Of 20/02/2007
                    End If
                End If
            End With

            If nodenumber = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0791") & "|"
                Return False
            End If

            If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "LANVIRIX" = False Then
                If String.IsNullOrEmpty(lrnumber) OrElse lrnumber.Trim = "" Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0792") & "|"
                    Return False
                End If

                If IsDateNull(lrdate) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0793") & "|"
                    Return False
                End If

                If String.IsNullOrEmpty(transportname) OrElse transportname.Trim = "" Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0794") & "|"
                    Return False
                End If
            End If

            If goodsvalue = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0795") & "|"
                Return False
            End If

            If String.IsNullOrEmpty(billnumber) OrElse Trim(billnumber) = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0796") & "|"
                Return False
            End If

            ' The bill amount must be positive, and commission and adjustment may each be at most
            ' that amount. For example, a bill of 500 with a commission of 600 fails.
            If billamount <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0797") & "|"
                Return False
            End If

            If reccommission > billamount Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0798") & "|"
                Return False
            End If

            If recadjustment > billamount Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0799") & "|"
                Return False
            End If

            ' The reference number may be blank only under bank nature 20.
            If String.IsNullOrEmpty(yourreference) OrElse yourreference.Trim = "" Then
                If GetBankNature() <> 20 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0800") & "|"
                    Return False
                End If
            End If

            If String.IsNullOrEmpty(draweename) OrElse draweename.Trim = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0801") & "|"
                Return False
            End If

            If String.IsNullOrEmpty(acceptorname) OrElse acceptorname.Trim = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0802") & "|"
                Return False
            End If

            If recbank = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0803") & "|"
                Return False
            End If

            ' For the own bank, the receiving branch must be given and must exist. A new booking
            ' must also not reuse an OBC that is already held by another bill record.
            If recbank = vcOwnBank Then
                If recbranch = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0804") & "|"
                    Return False
                End If
                If mBranchMaster.GetRecord((recbranch)) = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0805") & "|"
                    Return False
                End If

                If OperationType = EnumClass.EnIBcOperationType.BookingEntry Then
                    If (fIsOBCInIBC(recbranch, OBCNumber, OBCYear, OBCType)) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0806") & "|"
                        Return False
                    End If
                End If

                ' When the receiving branch has CoreBankingStatus 1, the OBC must exist there.
                ' When it does, the function exits with its current result, which is True unless
                ' maintenance mode set it to False.
                If mBranchMaster.CoreBankingStatus = 1 Then
                    If (fIsOBCInOBC(recbranch, OBCNumber, OBCYear, OBCType)) Then
                        Exit Function
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0807") & "|"
                        Return False
                    End If
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "BookingEntryValidate", g_modName)
        End Try
    End Function

#End Region

End Class
