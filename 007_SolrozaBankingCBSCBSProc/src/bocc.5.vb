' Validates an OCC entry before it is saved or processed, checks a customer's bills limit for a
' new purchase amount, and supplies the branch, bank and base-type lists used when filling in an
' entry. IsValid reads the instance's properties and sends receive, receive-authorisation and
' due-date-change operations to their own short checks. Other operations go through a long run of
' field and master-data lookups in which each failure appends a message to ErrorStr. The final
' result is decided only by whether ErrorStr is empty. For banker's cheques that pass, clearing
' and receive transactions are built as the last step. ValidLimit returns its findings as a
' pipe-separated message string, and an empty string means no limit problem.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bocc
    Inherits BusinessCommon

#Region "Public Methods"
    Public Function IsValid() As Boolean
        Dim lBankMaster As bBankMaster
        Dim lBillsControl As bBillsControl
        Dim lBillsControlBranch As bBillsControlBranch
        Dim lBankParam As bBankParameters
        Dim lBranchMaster As bBranchMaster
        Dim lClearingBank As bClearingBanks
        Dim lClearingBranch As bClearingBranches
        Dim lConstituentBank As bConstituentBank
        Dim lOBCBankMaster As bOCCBankMaster
        Try
            ' Every check below appends to ErrorStr, and the result near the end depends only on
            ' whether it is empty, so it must be cleared first or messages from an earlier call
            ' would fail this one.
            ErrorStr = ""
            lBillsControl = New bBillsControl
            lBillsControlBranch = New bBillsControlBranch
            lClearingBank = New bClearingBanks
            lClearingBranch = New bClearingBranches
            lBranchMaster = New bBranchMaster
            lBankMaster = New bBankMaster
            lBankParam = New bBankParameters
            lOBCBankMaster = New bOCCBankMaster

            IsValid = False

            ' AddNew and Authorisation fall through to the full entry checks. Receive and
            ' receive-authorisation return from their own check and skip everything below.
            If OperationType = EnumClass.EnOCCOperationType.AddNew Or OperationType = EnumClass.EnOCCOperationType.Authorisation Then

            Else


                If OperationType = EnumClass.EnOCCOperationType.ReceiveOCC Then

                    ' When AllowReceipt is off, a ReceiveOCC operation does not return here and
                    ' runs through the full entry checks instead.
                    If Not (AllowReceipt) Then

                    Else
                        IsValid = fValidateReceive
                        Exit Try
                    End If

                ElseIf OperationType = EnumClass.EnOCCOperationType.ReceiveOCCAuthorisation Then

                    IsValid = fValidateRecAutho
                    Exit Try
                End If

            End If

            If OperationType = EnumClass.EnOCCOperationType.DueDateChange Then

                ' A due-date change is judged only by IsValidDueDtChange and skips every other
                ' check.
                IsValid = IsValidDueDtChange()

                Exit Try
            End If
            ' In VB, And binds tighter than Or, so this reads as (AddNew with a banker's cheque)
            ' Or any BankGuarantee operation.
            If OperationType = EnumClass.EnOCCOperationType.AddNew And BaseType = EnumClass.EnOCCType.BankersCheque Or OperationType = EnumClass.EnOCCOperationType.BankGuarantee Then

                lBankParam.GetRecord()

                ' The purchase date must lie between the bank's working date and its year-end
                ' date, both inclusive. Only one of the two messages can be added.
                If CDate(purchasedate) > CDate(lBankParam.YearEndDate) Then

                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1163")
                    IsValid = False
                ElseIf CDate(purchasedate) < CDate(lBankParam.WorkingDate) Then

                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1164")
                    IsValid = False

                End If
            End If

            'Validations for Base Type Bank Gurantee
            If OperationType = EnumClass.EnOCCOperationType.BankGuarantee Then

                ' For a guarantee the purchase amount must be positive, must not exceed the OCC
                ' amount, and the entry must not already be received.
                If (purchaseamount <= 0) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1165")
                    IsValid = False
                End If
                If purchaseamount > occamount Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1166")
                    IsValid = False
                End If

                If Received = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1167")
                    IsValid = False
                End If
                ' ErrorStr here can also hold the purchase-date messages from the block above. A
                ' guarantee that passes returns True at once and skips every check below.
                If ErrorStr <> "" Then
                    Exit Try
                Else
                    Return True
                End If
            End If
            ' BaseType is overwritten with the value stored on the bills-control record, so the
            ' base-type branches below follow that record, not the value the caller set.
            With mBillsControl
                If .GetRecord(BillCtrlType) Then

                    BaseType = .BaseType
                Else

                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1168") & vbCrLf
                    IsValid = False
                End If
            End With

            ' The branch working date is fetched once and reused for the cheque-age check and the
            ' transactions created at the end.
            Dim lWorkingDate As Object = FetchWorkingDate(BranchCode)

            If CDate(lWorkingDate) <> CDate(occdate) Then
            End If

            ' fIsAcNoValid appends its own messages on failure, including when the account's
            ' base type is outside 1 to 5.
            If Acno <= 0 Then

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1108") & vbCrLf
            ElseIf fIsAcNoValid(Acno, False) Then
            Else

                ErrorStr = ErrorStr
            End If


            ' With no drawee bank code, a free-text drawee bank name is needed instead. A code
            ' that is given must exist in the OCC bank master, or Msg1172 is added.
            If draweebankcode <= 0 Then

                If String.IsNullOrEmpty(draweebank) OrElse draweebank.Trim = "" Then

                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1169") & vbCrLf
                End If
            ElseIf lOBCBankMaster.GetRecord(draweebankcode) Then
                ' A banker's cheque needs a drawee branch code that is a known clearing branch of
                ' that bank in the city of this branch. Other base types only need a drawee branch
                ' name.
                If BaseType = EnumClass.EnOCCType.BankersCheque Then

                    If draweebranchcode <= 0 Then

                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1170") & vbCrLf
                    ElseIf Not lClearingBranch.GetRecord(getBranchCityId(mvarBranchCode), draweebankcode, draweebranchcode) Then

                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1171") & vbCrLf
                    End If
                Else

                    If String.IsNullOrEmpty(draweebranch) OrElse draweebranch.Trim = "" Then

                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1170") & vbCrLf
                    End If
                End If
            Else

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1172") & vbCrLf
            End If

            If String.IsNullOrEmpty(drawername) OrElse drawername.Trim = "" Then

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1173") & vbCrLf
            End If
            If occamount <= 0 Then

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1174") & vbCrLf
            End If

            If String.IsNullOrEmpty(bywhom) OrElse bywhom.Trim = "" Then

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1116") & vbCrLf
            End If

            If String.IsNullOrEmpty(chqddno) OrElse chqddno.Trim = "" Then

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1175") & vbCrLf
            End If
            If Not IsDateNull(chqdddate) Then
                ' The cheque date may be at most 180 days before the working date, and the
                ' comparison is strict. A cheque dated 180 days earlier passes, and one dated 181
                ' days earlier fails. An empty cheque date skips this check.
                If CDate(chqdddate) < DateTime.FromOADate(CDate(lWorkingDate).ToOADate - 180) Then

                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1176"), 180) & vbCrLf
                End If
            End If
            ' Commission and adjustment are each checked against the OCC amount on their own, not
            ' as a sum.
            If Commission > occamount Then

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1177") & vbCrLf
            End If
            If adjustmentamt > occamount Then

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1118") & vbCrLf
            End If
            If Operator_Renamed <= 0 Then

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1119") & vbCrLf
            End If


            ' This second bills-control lookup fills the local instance, whose Controltype decides
            ' below which bank master a sending bank code is checked against.
            If lBillsControl.GetRecord(BillCtrlType) Then

            Else

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1178") & vbCrLf
            End If

            ' Base type 3 skips the own-bank sending-branch checks. For the own bank, the sending
            ' branch must be positive, differ from the entry's branch and exist in the branch
            ' master.
            If BaseType = 3 Then

            ElseIf sendbankcode = vcOwnBank Then

                If sendbranchcode <= 0 Then

                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0804") & vbCrLf
                    IsValid = False

                ElseIf sendbranchcode = BranchCode Then

                    ' This message ends with "|" rather than a line break, unlike the messages
                    ' around it.
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1123") & "|"
                    IsValid = False

                ElseIf Not lBranchMaster.GetRecord(sendbranchcode) Then

                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0805") & vbCrLf
                    IsValid = False

                End If

            End If

            ' A sending bank that is neither the own-bank nor the other-bank code must be a
            ' positive code. The master lookup below still runs when the code is not positive.
            If sendbankcode = vcOtherBank OrElse sendbankcode = vcOwnBank Then

            Else
                If sendbankcode <= 0 Then

                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0804") & vbCrLf
                    IsValid = False

                End If
                ' Under NPC control the code is looked up in the bank master, and otherwise in the
                ' constituent-bank list. Both failures give Msg1179.
                If lBillsControl.Controltype = EnumClass.EnLocationType.NPC Then

                    If Not lBankMaster.GetRecord(CInt(sendbankcode)) Then

                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1179") & vbCrLf
                        IsValid = False

                    End If

                Else
                    lConstituentBank = New bConstituentBank
                    If Not lConstituentBank.GetRecord(sendbankcode) Then

                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1179") & vbCrLf
                        IsValid = False
                    End If
                End If

            End If


            ' The branch must be linked to this bills control type.
            If Not lBillsControlBranch.GetRecord(BranchCode, BillCtrlType) Then

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1122") & vbCrLf
            End If


            ' The helpers' return values are assigned here but replaced by the ErrorStr test
            ' below. They affect the result only through the messages they append.
            If BaseType = EnumClass.EnOCCType.BillToCollect Then

                IsValid = fValidateForBaseType1()

            ElseIf BaseType = EnumClass.EnOCCType.BillOnCollection OrElse BaseType = EnumClass.EnOCCType.BankersCheque Then

                IsValid = fValidateForBaseType2()

            Else

            End If
            ' Every earlier IsValid = False is overridden here. A result is False exactly when
            ' some message was appended, including messages from fIsAcNoValid and the base-type
            ' helpers.
            If String.IsNullOrEmpty(ErrorStr) OrElse ErrorStr.Trim = "" Then
                IsValid = True
            Else
                IsValid = False
            End If

            If IsValid AndAlso BaseType = EnumClass.EnOCCType.BankersCheque Then

                ' Both transaction builders are always called, even when the clearing one returns
                ' False. The result is True only if both succeed.
                IsValid = fCreateClearingTransaction(lWorkingDate, False)
                If Not fCreateReceiveTransaction(lWorkingDate, False) Then
                    IsValid = False
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        Finally
            lBillsControlBranch = Nothing
            lBillsControl = Nothing
            lClearingBank = Nothing
            lClearingBranch = Nothing
            lBranchMaster = Nothing
            lBankMaster = Nothing
            lBankParam = Nothing
            ' The shared mAccounts field is cleared as well, so after IsValid returns it no longer
            ' refers to an accounts object.
            mAccounts = Nothing
            lConstituentBank = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns "" when the purchase fits the limit. A missing limit record or an expired renewal
    ''' gives one message with no pipe. Otherwise the messages are joined and each ends with "|".
    ''' Base types other than OCC, Batch and Purchase are not checked and return "".
    ''' </summary>
    Public Function ValidLimit(ByVal pAcNo As Double, ByVal pCurPurAmt As Decimal, Optional ByVal pBaseType As EnumClass.EnOCCOBCBaseType = 0) As String

        Try
            ValidLimit = ""

            ' OCC and Batch both use the OCC limit of the account at this branch. Purchase uses
            ' the Purchase limit. The record stays in mbillsLimit after the call.
            If pBaseType = EnumClass.EnOCCOBCBaseType.OCC Or pBaseType = EnumClass.EnOCCOBCBaseType.Batch Then
                If mbillsLimit.GetRecord(pAcNo, EnumClass.BillLimitType.OCC, BranchCode) Then

                    ' A renewal date before the purchase date stops the check with only the expiry
                    ' message, so the amount is not tested.
                    If CDate(mbillsLimit.RenewalDate) < CDate(purchasedate) Then

                        ValidLimit = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1142"), CDate(mbillsLimit.RenewalDate))

                        Exit Function
                    ElseIf CDate(mbillsLimit.RenewalDate) < DateTime.FromOADate(CDate(purchasedate).ToOADate + 10) Then

                        ' A renewal date less than 10 days after the purchase date only adds a
                        ' warning, and the amount check still runs. For example, a renewal 5 days
                        ' after purchase warns, and one 10 days after does not.
                        ValidLimit = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1148"), CDate(mbillsLimit.RenewalDate)) & "|"
                    End If
                    ' For example, with a sanction of 100000, used 80000 and a current purchase of
                    ' 30000, the total is 110000. The messages then report 20000 available, the
                    ' sanction, the used amount and an excess of 10000.
                    If mbillsLimit.usedlimit + pCurPurAmt > mbillsLimit.sanctionlimit Then

                        ValidLimit = ValidLimit & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1144"), mbillsLimit.sanctionlimit - mbillsLimit.usedlimit) & "|"

                        ValidLimit = ValidLimit & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1145"), CStr(mbillsLimit.sanctionlimit)) & "|"

                        ValidLimit = ValidLimit & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1146"), CStr(mbillsLimit.usedlimit)) & "|"

                        ValidLimit = ValidLimit & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1147"), CStr(mbillsLimit.usedlimit + pCurPurAmt - mbillsLimit.sanctionlimit)) & "|"

                    End If

                Else
                    ' With no OCC limit record for the account and branch, only Msg1143 is
                    ' returned.
                    ValidLimit = GetBusinessMessage(BusinessResource.CommonResource, "Msg1143")

                End If

            Else

                ' The purchase branch repeats the OCC logic against the Purchase limit type, with
                ' the same 10-day warning and the same four excess messages.
                If pBaseType = EnumClass.EnOCCOBCBaseType.Purchase Then
                    If mbillsLimit.GetRecord(pAcNo, EnumClass.BillLimitType.Purchase, BranchCode) Then

                        If CDate(mbillsLimit.RenewalDate) < CDate(purchasedate) Then

                            ValidLimit = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1142"), CDate(mbillsLimit.RenewalDate))
                            Exit Function
                        ElseIf CDate(mbillsLimit.RenewalDate) < DateTime.FromOADate(CDate(purchasedate).ToOADate + 10) Then

                            ValidLimit = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1148"), CDate(mbillsLimit.RenewalDate)) & "|"
                        End If
                        If mbillsLimit.usedlimit + pCurPurAmt > mbillsLimit.sanctionlimit Then

                            ValidLimit = ValidLimit & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1144"), mbillsLimit.sanctionlimit - mbillsLimit.usedlimit) & "|"
                            ValidLimit = ValidLimit & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1145"), CStr(mbillsLimit.sanctionlimit)) & "|"
                            ValidLimit = ValidLimit & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1146"), CStr(mbillsLimit.usedlimit)) & "|"

                            ValidLimit = ValidLimit & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1147"), CStr(mbillsLimit.usedlimit + pCurPurAmt - mbillsLimit.sanctionlimit)) & "|"

                        End If

                    Else
                        ValidLimit = GetBusinessMessage(BusinessResource.CommonResource, "Msg1143")

                    End If

                End If
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidLimit", g_modName)
        End Try

    End Function
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Receive authorisation is allowed only once the entry is received, meaning Received is 1.
    ''' </summary>
    Private Function fValidateRecAutho() As Boolean
        Try
            fValidateRecAutho = True
            If Received <> 1 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1180") & vbCrLf
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fValidateRecAutho", g_modName)
        End Try
    End Function
    Private Function fValidateReceive() As Boolean
        Try
            fValidateReceive = True
            ' A received entry fails only if its receipt is already authorised. An entry that is
            ' not yet received can be received only after it has been despatched.
            If Received = 1 Then
                If receiveauthorised = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1181") & vbCrLf
                    Return False
                End If
            Else
                If despatched <> 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1182") & vbCrLf
                    Return False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fValidateReceive", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the active branches. The empty string and 0 are passed through to GetList unchanged.
    ''' </summary>
    Public Function fGetOwnBranchList() As DataTable
        Dim lBranchMaster As bBranchMaster
        Try
            lBranchMaster = New bBranchMaster

            fGetOwnBranchList = lBranchMaster.GetList(EnumClass.myListOptions.Active, "", 0)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetOwnBranchList", g_modName)
        Finally
            lBranchMaster = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the active banks from the bank master.
    ''' </summary>
    Public Function fGetBankList() As DataTable
        Dim lBankMaster As bBankMaster
        Try
            lBankMaster = New bBankMaster

            fGetBankList = lBankMaster.GetList(EnumClass.myListOptions.Active)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetBankList", g_modName)
        Finally
            lBankMaster = Nothing
        End Try
    End Function
    Public Function fGetOCCBaseTypeList() As DataTable
        Dim lBillsControl As bBillsControl
        Try
            lBillsControl = New bBillsControl

            ' Returns the base types configured for the Occ bills module.
            fGetOCCBaseTypeList = lBillsControl.fGetBaseTypeList(EnumClass.EnBillsModule.Occ, 0)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetOCCBaseTypeList", g_modName)
        Finally
            lBillsControl = Nothing
        End Try
    End Function
    Private Function fIsBranchValid(ByVal pBranchCode As Integer) As Boolean
        Try
            fIsBranchValid = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsBranchValid", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Non-positive numbers are valid only when pNullAsValid is set. Existing valid accounts pass
    ''' only for base types 1 to 5, and other types get a message.
    ''' </summary>
    Private Function fIsAcNoValid(ByVal pAcNo As Double, Optional ByRef pNullAsValid As Boolean = False) As Boolean
        Dim lAccounts As bAccounts
        Try
            If pAcNo <= 0 Then
                If pNullAsValid = True Then
                    fIsAcNoValid = True
                    Exit Function
                Else
                    fIsAcNoValid = False
                    Exit Function
                End If
            End If

            lAccounts = New bAccounts
            With lAccounts
                ' The account is loaded through the bAccounts record, and a missing record gives
                ' Msg1109 below.
                fIsAcNoValid = .GetRecord(pAcNo, Nothing, 0, 0, True, True)
                If fIsAcNoValid Then
                    If .IsValidAccount Then

                        Select Case .BaseType
                            Case 1, 2, 3, 4, 5
                                fIsAcNoValid = True

                            Case Else
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1109") & vbCrLf
                                fIsAcNoValid = False

                        End Select
                    Else
                        ' A record that exists but fails IsValidAccount passes on the account
                        ' object's own ErrorStr in place of a message from here.
                        ErrorStr = ErrorStr & .ErrorStr
                        fIsAcNoValid = False
                    End If

                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1109") & vbCrLf
                    fIsAcNoValid = False
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsAcNoValid", g_modName)
        Finally
            lAccounts = Nothing
        End Try
    End Function
    Private Function fIsInstrumentNoValid(ByVal pAcNo As Double, ByVal pInstNo As String) As Boolean
        Try
            fIsInstrumentNoValid = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsInstrumentNoValid", g_modName)
        End Try
    End Function
    Private Function fValidateForBaseType1() As Boolean
        Try
            fValidateForBaseType1 = True

            ' The sending bank code and the branch code must be positive only when sending to the
            ' entry's own branch. Sending bank and branch names are always required.
            If sendtoselfbranch = EnumClass.YesNoEnum.Yes Then

                If sendbankcode <= 0 Then

                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1183") & vbCrLf
                    fValidateForBaseType1 = False
                End If
                If BranchCode <= 0 Then

                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1184") & vbCrLf
                    fValidateForBaseType1 = False
                End If
            End If

            If String.IsNullOrEmpty(sendbankname) OrElse sendbankname.Trim = "" Then

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1185") & vbCrLf
                fValidateForBaseType1 = False
            End If

            If String.IsNullOrEmpty(sendbranchname) OrElse sendbranchname.Trim = "" Then

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1186") & vbCrLf

                fValidateForBaseType1 = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fValidateForBaseType1", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Handles the bill-on-collection and banker's-cheque base types. It appends a message for each
    ''' failure and returns False if any check failed.
    ''' </summary>
    Private Function fValidateForBaseType2() As Boolean
        Dim lClearingBank As bClearingBanks
        Dim lClearingBranch As bClearingBranches
        Dim lBankMaster As bBankMaster
        Dim lBranchMaK As bBranchMaster
        Dim lOCC As docc
        Dim lRes As DataTable
        Try
            lClearingBank = New bClearingBanks
            lClearingBranch = New bClearingBranches
            lBankMaster = New bBankMaster
            lBranchMaK = New bBranchMaster
            lOCC = New docc
            fValidateForBaseType2 = True

            ' Loads any entry already stored under this branch, control type, number and year.
            ' When no row exists, the entry is new and its status checks are skipped.
            lRes = lOCC.GetRecord(BranchCode, BillCtrlType, Number, OCCYear, Nothing)
            If Not (lRes.Rows.Count <= 0) Then
                If OperationType = EnumClass.EnOCCOperationType.Authorisation Then
                    ' AndAlso keeps the comparison from running on a DBNull value. In
                    ' Authorisation, an entry that is already authorised fails. In every other
                    ' operation, an entry that is already purchased fails.
                    If Not IsDBNull(lRes.Rows(0)("entryauthorised")) AndAlso lRes.Rows(0)("entryauthorised") = 1 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1187") & vbCrLf

                        fValidateForBaseType2 = False
                    End If
                Else
                    If Not IsDBNull(lRes.Rows(0)("ispurchased")) AndAlso lRes.Rows(0)("ispurchased") = 1 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1188") & vbCrLf

                        fValidateForBaseType2 = False
                    End If
                End If

            End If

            ' A positive purchase amount is required for both base types handled here.
            If purchaseamount <= 0 Then

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1165") & vbCrLf
                fValidateForBaseType2 = False
            End If
            If BaseType = EnumClass.EnOCCType.BankersCheque Then

                ' A banker's cheque needs a drawee bank code that is a clearing bank in this
                ' branch's city. A missing code and an unknown code both give Msg0814.
                If draweebankcode <= 0 Then
                    fValidateForBaseType2 = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0814") & vbCrLf

                ElseIf Not lClearingBank.GetRecord(getBranchCityId(mvarBranchCode), draweebankcode) Then
                    fValidateForBaseType2 = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0814") & vbCrLf

                End If
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "fValidateForBaseType2", g_modName)
        Finally
            lClearingBank = Nothing
            lClearingBranch = Nothing
            lBankMaster = Nothing
            lBranchMaK = Nothing
            lOCC = Nothing
            lRes = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the charge patterns of the given type from bCommission.
    ''' </summary>
    Private Function fGetCommiPostReturnList(ByVal pValueType As EnumClass.ChargesPatternIdEnum) As DataTable
        Dim lChargesPattern As bCommission
        Try
            lChargesPattern = New bCommission
            fGetCommiPostReturnList = lChargesPattern.GetPatternList(pValueType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetCommiPostReturnList", g_modName)
        Finally
            lChargesPattern = Nothing
        End Try
    End Function
    Private Function fGetCommiPostReturnAmt(ByVal pValueType As EnumClass.ChargesPatternIdEnum, ByVal pBranchCode As Double, ByVal pBillType As Integer) As Double
        Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetCommiPostReturnAmt", g_modName)
        Finally
        End Try
    End Function
    Private Sub sPostAccountingEntries()
        Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "sPostAccountingEntries", g_modName)
        End Try
    End Sub

#End Region

End Class
