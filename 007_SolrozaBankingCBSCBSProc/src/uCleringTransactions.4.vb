' Validates a clearing transaction and stores or fetches its related data, as one part of the
' uCleringTransactions class. isValidGeneral checks the transaction's properties against the
' branch, clearing bank and branch, voucher, cheque and government-head records, and fills name
' fields for display. IsValidAccount checks the account being booked and picks the voucher type
' from the transaction option. IsValidMultipleCredit and AddMultipleCrTrns check and then save the
' items in ObjTrnClgMultipleCrColl. The validators add messages to the shared ErrorStr, separated
' by "|", and the last two methods hand their work to dClearingTransactions.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions

Partial Public Class uCleringTransactions
    Inherits BusinessCommon


#Region " Isvalid General "
    ''' <summary>
    ''' Starts with a True result and clears it at each failed rule. Most rules keep going, so one
    ''' call can collect several messages. The GoTo ExitLine jumps skip the remaining checks.
    ''' </summary>
    Private Function isValidGeneral() As Boolean
        ' PURPOSE:  This function validates the public properties set for this class.

        ' Return   : Value 
        '            True      
        '            False     

        '---------------------------------------------------------------------------------------------

        Dim Obj As New bBranchMaster
        Dim objBnk As New bClearingBanks
        Dim objBrn As New bClearingBranches
        Dim objGHd As New bGovernmentHead
        Dim objGSHd As New bGovernmentSubHead
        Dim decMyHighValueClgAmount As Decimal
        Dim bytMyCityCode As Short
        Dim dtmClgPresentationDt As Object
        Dim bytMySelfBankCode As Short
        Dim strWarning As String

        Try

            isValidGeneral = True
            ' Clears the looked-up names so a failed run does not leave names from an earlier
            ' validation.
            mvarBankName = ""
            mvarClgBrName = ""
            mvarGovtHdName = ""
            mvarGovtSubHdName = ""

            ErrorStr = ""
            strWarning = ""

            If Me.BranchCode = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0216") & "|"
                isValidGeneral = False
            End If
            If Me.BranchCode > 0 Then
                ' The working date is kept for the stale-cheque check further down. It is fetched
                ' only when a branch code is given.
                WorkingDate = Me.FetchWorkingDate(Me.BranchCode)
                If IsDBNull(WorkingDate) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0215") & "|"
                    isValidGeneral = False
                End If
            End If

            If Me.AcNo = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0217") & "|"
                isValidGeneral = False
            End If

            If Me.Amount = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0218") & "|"
                isValidGeneral = False
            End If

            ' CrDr is accepted only from 1 to 6 inclusive. A value of 0 or 7 adds Msg0219.
            If Me.CrDr < 1 Or Me.CrDr > 6 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0219") & "|"
                isValidGeneral = False
            End If

            Obj = New bBranchMaster()
            With Obj
                If Me.BranchCode > 0 Then
                    If Not .GetRecord(Me.BranchCode) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0220") & "|"
                        isValidGeneral = False
                    Else
                        ' These branch values drive the later bank-lookup, cheque-date and
                        ' high-value checks. If the branch is missing or not found, they keep
                        ' their defaults: city 0, threshold 0 and an empty presentation date. The
                        ' empty date later produces Msg0236 for any valid cheque date.
                        bytMyCityCode = .CityCode
                        dtmClgPresentationDt = .ClgPresentationDt
                        decMyHighValueClgAmount = .HighValueClgAmount

                        ' A locked branch, or one in maintenance mode, ends validation at once, so
                        ' only the messages gathered so far are returned.
                        If .SystemLock <> 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0221") & "|"
                            isValidGeneral = False
                            GoTo ExitLine
                        End If
                        If .MaintainanceMode <> 0 Then

                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0222") & "|"
                            isValidGeneral = False
                            GoTo ExitLine
                        End If
                    End If
                End If
            End With

            If Me.ClgType = 0 Then
                isValidGeneral = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0223") & "|"
            ElseIf Me.ClgType = 3 Then
                ' For ClgType 3 the amount must reach the branch's high-value threshold. With a
                ' threshold of 100000, an amount of 50000 fails with Msg0224, while 100000 passes.
                ' A threshold of 0 turns the check off.
                If CDec(Me.Amount) < (decMyHighValueClgAmount) And decMyHighValueClgAmount > 0 Then
                    isValidGeneral = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0224") & "|"
                End If
            Else
                ' For other clearing types, an amount at or above the threshold only sets
                ' WarningMsg and does not fail validation.
                If CDec(Me.Amount) >= (decMyHighValueClgAmount) And decMyHighValueClgAmount > 0 Then
                    WarningMsg = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0225")
                End If
            End If

            ' Val turns non-numeric text into 0, so a blank or non-numeric bank code is reported
            ' as missing.
            If Val(CStr(Me.BankCode)) = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0226") & "|"
                isValidGeneral = False
            End If
            ' The branch code is required here because the city used for the bank lookup comes
            ' from the branch record.
            If Val(CStr(Me.BankCode)) > 0 AndAlso Me.BranchCode > 0 Then

                objBnk = New bClearingBanks
                If Not objBnk.GetRecordByCity_BankCode(bytMyCityCode, CShort(Me.BankCode)) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0227") & "|"
                    isValidGeneral = False
                Else
                    mvarBankName = Trim(objBnk.Name)
                    ' A clearing bank that matches the city's own bank code is rejected. A
                    ' self-bank code of 0 skips this test.
                    bytMySelfBankCode = getSelfBankCode(bytMyCityCode)
                    If bytMySelfBankCode > 0 AndAlso Me.BankCode = bytMySelfBankCode Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0228") & "|"
                        isValidGeneral = False
                    End If  'mymyselfbankcode
                End If  'dbnnk
            End If
            If Val(CStr(Me.BankCode)) > 0 Then

                objBrn = New bClearingBranches
                ' This lookup runs whenever the bank code is positive, using bytMyCityCode even if
                ' it is still 0.
                If Not objBrn.GetRecordByCity_Bank_BrCode(bytMyCityCode, CShort(Me.BankCode), CShort(Me.ClgBranch)) Then
                    isValidGeneral = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0230") & "|"
                Else
                    mvarClgBrName = objBrn.Name
                    If Me.ClgType <> ClrTypesEnum.utilityService Then
                        ' ClearingApplicable is read one character per clearing type. For ClgType
                        ' 2 the second character is read, and "0" or a non-digit rejects that
                        ' type. The utility-service type skips this test.
                        If Val(Mid(objBrn.ClearingApplicable, CInt(Me.ClgType), 1)) = 0 Then
                            isValidGeneral = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0231") & "|"
                        End If
                    End If
                End If
            End If


            If Me.VoucherType = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0232") & "|"
                isValidGeneral = False
            ElseIf Me.VoucherTakenFrom = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0233") & "|"
                isValidGeneral = False
            Else
                ' When the voucher type is 1036 and the voucher comes from the scroll voucher
                ' module, the cheque-number and cheque-date requirements are skipped. Other
                ' vouchers need both.
                If Me.VoucherType = 1036 And Me.VoucherTakenFrom = ModuleTypesEnum.scrollVoucherModule Then
                ElseIf Val(CStr(Me.ChequeNumber)) = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0234") & "|"
                    isValidGeneral = False
                End If

                If Me.VoucherType = 1036 And Me.VoucherTakenFrom = ModuleTypesEnum.scrollVoucherModule Then
                ElseIf IsDBNull(Me.ChequeDate) OrElse IsDate(Me.ChequeDate) = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0235") & "|"
                    isValidGeneral = False
                End If

                ' A cheque may not be dated after the presentation date. It is also stale once six
                ' months have passed: a cheque dated 10 Jan fails with a working date of 10 Jul,
                ' because 10 Jan plus 6 months is not after 10 Jul, but passes on 9 Jul.
                If IsDate(Me.ChequeDate) Then
                    If IsDBNull(dtmClgPresentationDt) OrElse Not IsDate(dtmClgPresentationDt) Then
                        isValidGeneral = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0236") & "|"
                    ElseIf CDate(Me.ChequeDate) > CDate(dtmClgPresentationDt) Then
                        isValidGeneral = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0237") & "|"
                    ElseIf ((DateAdd(Microsoft.VisualBasic.DateInterval.Month, 6, CDate(Me.ChequeDate))) <= CDate(WorkingDate)) Then
                        isValidGeneral = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0238") & "|"
                        ' A stale cheque stops validation, so the entry-node and GL checks below
                        ' are not run.
                        GoTo ExitLine
                    End If
                End If

                If Val(CStr(Me.EntryNode)) = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0239") & "|"
                    isValidGeneral = False
                End If

                ' GL credits need a government head, a sub-head and RefDesc. Both GL voucher types
                ' need RefNo and PartyName, and GL debits also need a utility service type. Found
                ' head and sub-head names are trimmed into the name fields.
                If VoucherType = VoucherTypesEnum.GLCredit Or VoucherType = VoucherTypesEnum.GLDebit Then
                    If VoucherType = VoucherTypesEnum.GLCredit Then
                        If Val(CStr(Me.GovtHead)) = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0240") & "|"
                            isValidGeneral = False
                        End If
                        If Val(CStr(Me.GovtHead)) > 0 Then
                            objGHd = New bGovernmentHead

                            If objGHd.GetRecord(GovtHead, Nothing) Then
                                mvarGovtHdName = Trim(objGHd.Discription)
                            Else
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0241") & "|"
                                isValidGeneral = False
                            End If
                        End If
                        If Val(CStr(Me.GovtSubHead)) = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0242") & "|"
                            isValidGeneral = False
                        End If
                        If Val(CStr(Me.GovtSubHead)) > 0 Then
                            objGSHd = New bGovernmentSubHead
                            If objGSHd.GetRecord(GovtSubHead, Nothing) Then
                                mvarGovtSubHdName = Trim(objGSHd.Descr)
                            Else
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0243") & "|"
                                isValidGeneral = False
                            End If
                        End If
                        If Me.RefDesc = "" Then
                            isValidGeneral = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0244") & "|"
                        End If
                    End If
                    If Me.RefNo = "" Then
                        isValidGeneral = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0245") & "|"
                    End If
                    If Me.PartyName = "" Then
                        isValidGeneral = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0246") & "|"
                    End If

                    If VoucherType = VoucherTypesEnum.GLDebit Then
                        If Me.UtilServiceType = 0 Then
                            isValidGeneral = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0247") & "|"
                        Else
                            ' Stores the description of the chosen utility service type from the
                            ' utility-bills statistics list.
                            mvarUtilServiceTypeDescr = gStatisticsDescr(Enums.iEnumClass.spStatictics.utilityBills, Me.UtilServiceType)
                        End If

                    End If

                End If
            End If
' Reached by falling through or by any early GoTo. It drops the lookup objects either way.
ExitLine:
            Obj = Nothing
            objBnk = Nothing
            objGHd = Nothing
            objGSHd = Nothing
            objBrn = Nothing


        Catch ex As System.Exception
            ' Any exception is passed to LANVOVEXError, and its result is thrown with the method
            ' name and module.
            Throw LANVOVEXError(ex, "isValidGeneral", g_modName)
        End Try
    End Function
#End Region

#Region " Isvalid multiple credit "
    ''' <summary>
    ''' Checks each item in ObjTrnClgMultipleCrColl in order, from 1 to Count. The first invalid
    ''' item stops the loop, and its own ErrorStr is added between "|" separators.
    ''' </summary>
    Private Function IsValidMultipleCredit(Optional ByRef ChkMultipleCr As Object = Nothing) As Boolean


        Dim decMyTotalAmount As Decimal
        Dim bytMyCount As Short

        Try

            IsValidMultipleCredit = True

            decMyTotalAmount = 0
            With ObjTrnClgMultipleCrColl
                For bytMyCount = 1 To .Count
                    If .Item(bytMyCount).IsValid = False Then
                        Me.ErrorStr = Me.ErrorStr & "|" & (.Item(bytMyCount).ErrorStr) & "|"
                        Return (False)
                    Else
                        ' Each item's amount goes through Val(CStr(...)), so an amount that cannot
                        ' be read as a number counts as 0 in the total.
                        decMyTotalAmount = decMyTotalAmount + Val(CStr(.Item(bytMyCount).Amount))
                    End If
                Next
            End With

            ' The total is compared only when a ChkMultipleCr value is passed, whatever that value
            ' is. Items of 600 and 400 against an amount of 1000 pass; 600 and 300 fail. An empty
            ' collection totals 0. This message is appended to ErrorStr.
            If Not IsNothing((ChkMultipleCr)) Then
                If decMyTotalAmount <> CDec((Me.Amount)) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0251")
                    Return False
                End If
            End If


        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "IsValidMultipleCredit", g_modName)
        End Try
    End Function
#End Region

''' <summary>
''' Clears AcType and the account name first, so a failed lookup leaves them empty. A successful
''' lookup sets mvarVoucherType according to MyTrnOption. One account can meet several option
''' blocks, and each failed block adds its own message.
''' </summary>
Public Function IsValidAccount(ByVal dblAcNo As Double, Optional ByRef SerialNumber As Object = Nothing) As Boolean
        ' PURPOSE: This function validates the account for the clearing transaction
        ' Incoming : dblAcNo - Account number of the account to be validated
        '            Optional SerialNumber - Serial number of deposit accounts

        ' Return   : Value 
        '            True            : Successful
        '            False           : Failure

        '-----------------------------------------------------------------------
        Dim objMyAc As New bAccounts
        Dim blnIsValid As Boolean
        Dim dblValue As Double
        Dim objBankParam As New bBankParameters
        Dim shtSerialNumber As Short

        Try
        Me.AcType = 0 'set to withour value
        Me.mvarAcName = "" 'set to withour value

        IsValidAccount = True
        objMyAc = New bAccounts()

        objBankParam = New bBankParameters
        dblValue = 0
        ' And, not AndAlso, is used, so the bank parameters are read on every call. For
        ' multiple-credit booking, the passed account number is replaced by the bank's
        ' multiple-credit GL account, and AcNo is updated to match.
        If objBankParam.GetRecord() = True And Me.MyTrnOption = BookingClgTrnOption.MulipleCreditAcBookingClearing Then 'set in case When trncomponents is MultipleCrColl
            dblAcNo = objBankParam.MutipleCreditGLAcForClg
            Me.AcNo = dblAcNo
        End If
        objBankParam = Nothing

        With objMyAc
            If IsNothing(SerialNumber) = True Then
                shtSerialNumber = 0
            Else
                ' A non-numeric serial number becomes 0 and is then treated as a plain account.
                ' Values beyond the Short range throw and surface through LANVOVEXError.
                shtSerialNumber = CShort(Val(SerialNumber))
            End If
            ' A serial number greater than 0 means a deposit sub-account is looked up. It also
            ' decides below which not-found message is used.
            blnIsValid = .GetRecord(dblAcNo, shtSerialNumber, 0, 0, True, True)
            If blnIsValid = False Then
                IsValidAccount = False
                If shtSerialNumber > 0 Then 'SerialNumber = dept sub acno not validated 
                    ' When the lookup fails, ErrorStr is replaced rather than appended to, so
                    ' earlier messages are lost. Only the multiple-credit message ends with "|".
                    Me.ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0161")
                Else
                    If Me.MyTrnOption <> BookingClgTrnOption.MulipleCreditAcBookingClearing Then
                        Me.ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0252")
                    Else
                        Me.ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0253") & "|"
                    End If
                End If
            Else
                If .BaseType = AccountBaseEnum.LoanAc Then
                    ' The repayment pattern is kept only for loan accounts and is left as it was
                    ' for other base types.
                    LoanRepPattern = .LoanDetails.LoanRepPattern
                End If

                mvarAcName = Trim(.Name)
                AcType = .AcType

                ' The account's own validation runs first. If it fails, none of the
                ' option-specific checks or voucher-type choices below are made.
                If .IsValidAccount() = False Then
                    IsValidAccount = False
                    Me.ErrorStr = Me.ErrorStr & .ErrorStr
                Else
                    ' For these three options, savings, current, deposit, loan and GL group
                    ' accounts are accepted. Loans get LnAccountCr and the others get
                    ' CashCrAsBankOrCustUI. With CollDeptCrParkingGL the later block still
                    ' applies, so a loan or GL account is accepted here but then rejected there.
                    If Me.MyTrnOption = BookingClgTrnOption.Clearing Or Me.MyTrnOption = BookingClgTrnOption.CollDeptCrParkingGL Or Me.MyTrnOption = BookingClgTrnOption.MulipleCreditAcBookingClearing Then
                        If .BaseType = AccountBaseEnum.SBGroupAc Or .BaseType = AccountBaseEnum.CurrntDepGroupAc Or .BaseType = AccountBaseEnum.DeptGrpAc Or .BaseType = AccountBaseEnum.LoanAc Or .BaseType = AccountBaseEnum.GLAc Then
                            Me.mvarVoucherType = VoucherTypesEnum.CashCrAsBankOrCustUI
                            If .BaseType = AccountBaseEnum.LoanAc Then
                                Me.mvarVoucherType = VoucherTypesEnum.LnAccountCr
                            End If
                        Else
                            IsValidAccount = False
                            Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0145") & "|"
                        End If

                    End If
                    ' A GL credit needs a GL base account of GL type whose nature is Revenue. Any
                    ' other case adds Msg0254.
                    If Me.MyTrnOption = BookingClgTrnOption.GLCredit Then
                        If .BaseType <> AccountBaseEnum.GLAc Then
                            IsValidAccount = False
                            Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0254") & "|"
                        Else
                            If .AcType = ACTypeEnum.GL Then
                                If .GLPL.AccountNature <> NatureEnum.Revenue Then
                                    IsValidAccount = False
                                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0254") & "|"
                                Else
                                    Me.mvarVoucherType = VoucherTypesEnum.GLCredit
                                End If

                            Else
                                IsValidAccount = False
                                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0254") & "|"
                            End If
                        End If
                    End If
                    ' A GL debit accepts a GL account of GL type with Expenditure nature, or any
                    ' current-deposit group account without a nature check. Both get the GLDebit
                    ' voucher type.
                    If Me.MyTrnOption = BookingClgTrnOption.GLDebit Then
                        If .BaseType <> AccountBaseEnum.GLAc AndAlso .BaseType <> AccountBaseEnum.CurrntDepGroupAc Then
                            IsValidAccount = False
                            Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0255") & "|"
                        Else
                            If .BaseType = AccountBaseEnum.GLAc Then
                                If .AcType = ACTypeEnum.GL Then
                                    If .GLPL.AccountNature <> NatureEnum.Expenditure Then
                                        IsValidAccount = False
                                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0255") & "|"
                                    Else
                                        Me.mvarVoucherType = VoucherTypesEnum.GLDebit
                                    End If

                                Else
                                    IsValidAccount = False
                                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0255") & "|"
                                End If
                            Else
                                Me.mvarVoucherType = VoucherTypesEnum.GLDebit

                            End If
                        End If
                    End If
                    ' Instalment collection needs a deposit sub-account (serial number above 0)
                    ' whose scheme nature is "R". It also needs a deposit status other than 9 and
                    ' must pass the deposit's own recurring-instalment check. The last two
                    ' failures jump to errhand.
                    If Me.MyTrnOption = BookingClgTrnOption.CreditInstalmentCollection Then
                        If shtSerialNumber > 0 Then
                            If .SchemeNature <> "R" Then
                                IsValidAccount = False
                                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0256") & "|"
                            Else
                                If .DepositMaster.Status = 9 Then
                                    IsValidAccount = False
                                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0164") & "|" 'Only instalment amount can be collected
                                    GoTo errhand
                                End If
                                If .DepositMaster.IsValidForRecurringInstalment() = False Then
                                    IsValidAccount = False
                                    Me.ErrorStr = Me.ErrorStr & .DepositMaster.ErrorStr
                                    GoTo errhand
                                End If
                                Me.mvarVoucherType = VoucherTypesEnum.RDInstalmentCollection
                            End If
                        Else
                            IsValidAccount = False
                            Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0257") & "|"
                        End If
                    End If
                    '*****updated on 24/07/2006****
                    If Me.MyTrnOption = BookingClgTrnOption.CollDeptCrParkingGL Then

                        ' This block narrows the earlier Clearing check for the parking option to
                        ' savings, deposit and current group accounts.
                        If .BaseType = AccountBaseEnum.SBGroupAc Or .BaseType = AccountBaseEnum.DeptGrpAc Or .BaseType = AccountBaseEnum.CurrntDepGroupAc Then
                            Me.mvarVoucherType = VoucherTypesEnum.CashCrAsBankOrCustUI
                        Else
                            IsValidAccount = False
                            Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0145") & "|" 'Transaction on this type of account is not allowed
                        End If
                    End If
                    '----------------------------

                End If
                '-------------------------------------------
            End If
' Reached by falling through or from the instalment failures, so the account object is always
' released before the method returns.
errhand:
            objMyAc = Nothing
        End With

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "IsValidAccount", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Reuses one bTrnClgMultipleCredit object for every item. The account number, branch,
    ''' Auto_Renamed value and transaction date come from this transaction, and the credit fields
    ''' come from the item. Each record is validated and then saved with UpdateMode. An empty
    ''' collection returns True without saving anything.
    ''' </summary>
    Private Function AddMultipleCrTrns(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim MyTrnMultipleCrObj As New bTrnClgMultipleCredit
        Dim Count As Short

        Try
            AddMultipleCrTrns = True
            With ObjTrnClgMultipleCrColl
                MyTrnMultipleCrObj = New bTrnClgMultipleCredit

                For Count = 1 To .Count
                    With MyTrnMultipleCrObj
                        .Acno = Me.AcNo
                        .BranchCode = Me.BranchCode
                        .Auto_Renamed = Me.Auto_Renamed
                        .TrnDate = Me.TrnDate
                    End With
                    MyTrnMultipleCrObj.CreditAcno = .Item(Count).CreditAcno
                    MyTrnMultipleCrObj.Amount = .Item(Count).Amount
                    MyTrnMultipleCrObj.CreditDate = .Item(Count).CreditDate
                    MyTrnMultipleCrObj.CreditVoucherNature = .Item(Count).CreditVoucherNature
                    MyTrnMultipleCrObj.Particulars = .Item(Count).Particulars
                    With MyTrnMultipleCrObj
                        If .IsValid Then
                            If .InsertUpdateRecord(UpdateMode) Then
                                'ok
                            Else
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0258") & "|"
                                AddMultipleCrTrns = False
                                ' Saving stops at the first failed insert or failed validation.
                                ' Records saved earlier in the loop are not undone here.
                                Exit Function
                            End If
                        Else
                            AddMultipleCrTrns = False
                            ErrorStr = ErrorStr & .ErrorStr & "|"
                            Exit Function
                        End If

                    End With

                Next
            End With

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "AddMultipleCrTrns", g_modName)
        End Try
    End Function
    Function MarkSetComplete() As Boolean
        '------------------------------------
        Try
            Exit Function
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "MarkSetComplete", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Passes the lock or unlock request to dClearingTransactions. When no clearing branch is
    ''' given, Nothing is passed, and EnForPostCr is passed on by reference.
    ''' </summary>
    Public Function Lock_UnLockBankBranch(ByVal blnLock As Boolean, ByRef EnForPostCr As ClearingPostCreditEnum, ByVal BranchID As Integer, ByVal ClgBank As Integer, Optional ByRef ClgBranch As Object = Nothing) As Boolean
        Dim obj As New dClearingTransactions
        Try
            obj = New dClearingTransactions()
            Lock_UnLockBankBranch = False
            If IsNothing(ClgBranch) = True Then
                Lock_UnLockBankBranch = obj.Lock_UnLockBankBranch(blnLock, EnForPostCr, BranchID, ClgBank, Nothing)
            Else
                Lock_UnLockBankBranch = obj.Lock_UnLockBankBranch(blnLock, EnForPostCr, BranchID, ClgBank, ClgBranch)
            End If

            obj = Nothing
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "Lock_UnLockBankBranch", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Asks the data layer for the branch's normal clearing list with fixed arguments 0 and False.
    ''' An empty result comes back as Nothing rather than an empty table, so callers must check for
    ''' Nothing.
    ''' </summary>
    Public Function GetNormalClearingList(ByVal BranchID As Integer, ByRef EnForPosting_Cr As ClearingPostCreditEnum) As DataTable
        Dim DTClTrans As New DataTable

        Dim Obj As New dClearingTransactions

        Try
            Obj = New dClearingTransactions
            DTClTrans = Obj.GetNormalClearingList(BranchID, EnForPosting_Cr, 0, False)

            If DTClTrans.Rows.Count <> 0 Then
                GetNormalClearingList = DTClTrans
            Else
                GetNormalClearingList = Nothing
            End If


        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetNormalClearingList", g_modName)
        End Try

    End Function

End Class
