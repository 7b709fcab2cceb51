' Handles authorising or rejecting fixed deposit conversion and interest-payment reversal
' transactions, and checks renewal, conversion and reversal entries before they are saved. The
' pass/reject routines load the pending row by its auto number and stamp the supervisor and a
' status flag: 1 on pass, 9 on reject. They then write the row back and log the outcome in change
' history. A passed conversion then closes the old deposit through a system-generated
' transfer-debit voucher, and a passed reversal posts its voucher and updates the deposit master.
' The validation routines do not stop at the first failed rule: most add a resource message ending
' in a pipe to ErrorStr and clear the Boolean result, so the caller receives every error together.
' All of them read and write the object's own properties, so the record must be loaded or filled
' in before a routine is called.
Imports CBSData = Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Menus.clsWorkingDate

Partial Public Class bTrnFixedDeposit
    Inherits BusinessCommon
#Region " Public Variables "
#End Region

#Region " Private Variables "

    '##ModelId=487555100289

#End Region

#Region " Public Function PassRejectConversion "
    ''' ####################################################################
    ''' FUNCTION   : PassRejectConversion
    ''' PURPOSE    : Passes or Rejects the FD Conversion Transaction.
    ''' NOTES      : ACCESS= PUBLIC
    ''' TRIGGERS   : 
    ''' ####################################################################
    Public Function PassRejectConversion(ByVal pnSpr As Integer, ByVal pnAuto As Integer, ByVal pntPassReject As TransactionPassRejectEnum) As Boolean
        Const conRoutine As String = "PassRejectConversion "
        Dim dteWrkDate As Object
        Try
            dteWrkDate = gWorkingDateOfHO
            PassRejectConversion = False
            ' GetRecordByAuto fills this object's properties from the pending row. If it returns
            ' False, nothing is written and the function returns False.
            If GetRecordByAuto(pnAuto, Nothing) Then
                ' These are set before the branch so that both pass and reject record the
                ' supervisor. The reject branch then overrides the flag with 9.
                ConvAuthorised = 1
                ConvSupervisor = pnSpr
                If pntPassReject = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                    ' History is logged and the old deposit is closed only after the write
                    ' succeeds, so a failed write leaves the existing deposit untouched.
                    If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update, Enums.EnumClass.TransactionPassRejectEnum.Pass) Then
                        UpdateChangeHistory(BranchCode, "TRNFIXEDDEPOSIT", Me.Acno, pnSpr, Enums.EnumClass.ChangeHistoryEnum.Authorised, AuthorisationNode, pnAuto, 0, Nothing)
                        ' Runs after the history entry, so the conversion row is already stored as
                        ' authorised when the voucher that closes the old deposit is inserted and
                        ' passed.
                        CloseDepositOnSchemeChange()
                        PassRejectConversion = True
                        ' Reloads the deposit master after the closing voucher has been passed, so
                        ' the receipt number handed to the print queue is read from the current
                        ' master row.
                        DepositMaster.GetRecord(Acno, DepositNumber, Nothing, Nothing, 0, 0)
                        ' Queues a receipt print under the renewal-name option, with the receipt
                        ' number from the master and the new receipt number entered on this
                        ' transaction.
                        If AddInPrintQueue(Acno, DepositNumber, Enums.EnumClass.TrnFDOptionEnum.RenewalName, DepositMaster.ReceiptNumber, NewReceiptNumber, ExtensionOperator) Then

                        End If
                    End If
                ElseIf pntPassReject = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                    ' On reject, the row keeps the supervisor but is marked 9. It stays on record
                    ' and is logged as unauthorised, and no voucher is posted or deposit closed.
                    ConvAuthorised = 9
                    If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update, Enums.EnumClass.TransactionPassRejectEnum.Pass) Then
                        UpdateChangeHistory(BranchCode, "TRNFIXEDDEPOSIT", Me.Acno, pnSpr, Enums.EnumClass.ChangeHistoryEnum.Unauthorised, AuthorisationNode, pnAuto, 0, Nothing)
                        PassRejectConversion = True
                    End If
                End If
            End If

        Catch ex As Exception
            ' Wraps any failure with the routine name and module name before passing it up to the
            ' caller.
            Throw LANVOVEXError(ex, conRoutine, g_modName)

        Finally

        End Try
    End Function
#End Region

#Region "Method Declarations for Renewal"
#Region " Public Function IsValidForRenewal"
    ''' ####################################################################
    ''' FUNCTION   : IsValidForRenewal
    ''' PURPOSE    : Checks for Validity of FD Renewal Transaction.
    ''' ERROR MSGS : No
    ''' ERROR NOS  : CBS-BO-1020-OO0 to OO0
    ''' NOTES      : ACCESS= PUBLIC
    ''' TRIGGERS   : 
    ''' ####################################################################
    Public Function IsValidForRenewal(Optional ByVal mCurrencycode As String = "", Optional ByRef mAcName As String = "") As Boolean
        Const conRoutine As String = "IsValidForRenewal"
        Dim ObjDepRec As CBSData.dTrnFixedDeposit
        Dim objAccount As bAccounts
        Dim dtDepRec As DataTable
        Try
            ' The result starts True and is only ever cleared, so every failing rule below gets
            ' reported in a single call.
            IsValidForRenewal = True
            ObjDepRec = New CBSData.dTrnFixedDeposit
            objAccount = New bAccounts
            ' Looks up an earlier transaction for the same account and deposit number. When no row
            ' is found, no earlier option blocks the renewal.
            dtDepRec = ObjDepRec.GetRecordByAcNoDepNo(Acno, DepositNumber)

            If dtDepRec.Rows.Count = 0 Then
            Else
                ' Only the first row's option type is examined. A broken, renewal-by-name, renewal
                ' or cumulative/non-cumulative entry each blocks renewal with its own message.
                If dtDepRec.Rows(0)("OptionType") = Enums.EnumClass.TrnFDOptionEnum.Broken Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0079") & "|"
                    IsValidForRenewal = False
                ElseIf dtDepRec.Rows(0)("OptionType") = Enums.EnumClass.TrnFDOptionEnum.RenewalName Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0080") & "|"
                    IsValidForRenewal = False
                ElseIf dtDepRec.Rows(0)("OptionType") = Enums.EnumClass.TrnFDOptionEnum.Renewal Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0081") & "|"
                    IsValidForRenewal = False
                ElseIf dtDepRec.Rows(0)("OptionType") = Enums.EnumClass.TrnFDOptionEnum.CumulativeNonCumulative Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0082") & "|"
                    IsValidForRenewal = False
                End If
            End If

            ' A target account is required only when the remaining amount is settled in cheque
            ' mode and is non-zero.
            If RemainingAmountMode = Enums.EnumClass.TrnFDPayRecModeEnum.Cheque Then
                If RemainingAmount <> 0 Then
                    If RemainingAmountAcno = 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0083") & "|"
                        IsValidForRenewal = False
                    Else
                        ' mAcName is ByRef, so the caller receives the account name as soon as the
                        ' account is found, even if later rules fail.
                        If objAccount.GetRecord(RemainingAmountAcno, Nothing, 0, 0, True, True) Then
                            mAcName = objAccount.Name
                            ' The account is accepted when its base type is 2 to 5, or its account
                            ' type is 1 and the bank nature is 11. Otherwise two messages are
                            ' added together.
                            If (objAccount.BaseType = 2 Or objAccount.BaseType = 3 Or objAccount.BaseType = 4 Or objAccount.BaseType = 5) OrElse (objAccount.AcType = 1 AndAlso GetBankNature() = 11) Then
                                ' Currency is compared only when the caller supplies a code; the
                                ' optional default skips this comparison.
                                If objAccount.CurrencyCode <> mCurrencycode And mCurrencycode <> "" Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0084") & "|"
                                    IsValidForRenewal = False
                                ElseIf objAccount.Status = Enums.EnumClass.AccountStatusEnum.AccountClosed Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0004") & "|"
                                    IsValidForRenewal = False
                                End If
                            Else
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0085") & "|"
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0086") & "|"
                                IsValidForRenewal = False
                            End If

                        Else
                            ' Blanks the ByRef name so the caller does not keep showing a name for
                            ' an account that could not be loaded.
                            mAcName = ""
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0087") & "|"
                            IsValidForRenewal = False
                        End If
                    End If
                End If
            End If

            ' A cheque number is demanded only when something is payable and the cheque mode
            ' applies.
            If NetPayable <> 0 Then
                If RemainingAmountMode = Enums.EnumClass.TrnFDPayRecModeEnum.Cheque Then
                    If Trim(ChequeNumber) = "" Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0088") & "|"
                        IsValidForRenewal = False
                    End If
                End If
            End If

            ' Fails only when both period parts are zero or negative. One positive part is enough:
            ' for example, 0 days and 12 months passes.
            If NewPeriodDays <= 0 And NewPeriodMonths <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0089") & "|"
                IsValidForRenewal = False
            End If
            'Check for Agreement date If Effdate is prior to maturity date
            If EffDate >= CDate(DepositMaster.MaturityDate) And EffDate <= CDate(FetchWorkingDate(gBranchCode(Acno))) Then
            Else
                ' The effective date must fall between the maturity date and the branch working
                ' date, both inclusive. The message shows both dates as dd/MM/yyyy. For example,
                ' maturity 10/05 with working date 20/05 accepts any date from 10/05 to 20/05.
                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0090"), CDate(DepositMaster.MaturityDate).ToString("dd/MM/yyyy"), CDate(FetchWorkingDate(gBranchCode(Acno))).ToString("dd/MM/yyyy")) & "|"
                IsValidForRenewal = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        Finally
            ' Drops the references created at the top, whether or not the checks threw.
            objAccount = Nothing
            ObjDepRec = Nothing
            dtDepRec = Nothing
        End Try
    End Function
#End Region
#End Region

#Region " Public Function IsValidConversion "
    ''' ###################################################################################
    ''' FUNCTION   : IsValidConversion
    ''' PURPOSE    : Checks for the Validity of FD Conversion
    ''' NOTES      : ACCESS= PUBLIC
    ''' TRIGGERS   : 
    ''' ####################################################################
    Public Function IsValidConversion() As Boolean
        Const ConRoutine As String = "IsValidConversion"
        Dim IntClosedate As Object
        Dim mEffDate As Object
        Dim mSchemeLocal As Short
        Dim objAcType As bAccountType
        Dim obj As bAccounts
        Dim mFDRecord As bDepositMaster
        Dim objFD As CBSData.dTrnFixedDeposit
        Dim dtFD As DataTable

        Try
            ' If the deposit master lookup below finds nothing, this stays DBNull, and the later
            ' CDate conversions of it raise an exception that the catch block rewraps.
            IntClosedate = DBNull.Value
            IsValidConversion = True
            objAcType = New bAccountType
            obj = New bAccounts
            mFDRecord = New bDepositMaster
            objFD = New CBSData.dTrnFixedDeposit
            dtFD = objFD.GetRecordByAcNoDepNo(Acno, DepositNumber)

            If dtFD.Rows.Count = 0 Then
            Else
                ' These are the same earlier-option rules as in renewal: an earlier broken,
                ' renewal, renewal-by-name or cumulative/non-cumulative entry blocks conversion.
                If dtFD.Rows(0)("OptionType") = Enums.EnumClass.TrnFDOptionEnum.Broken Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0079") & "|"
                    IsValidConversion = False
                ElseIf dtFD.Rows(0)("OptionType") = Enums.EnumClass.TrnFDOptionEnum.RenewalName Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0080") & "|"
                    IsValidConversion = False
                ElseIf dtFD.Rows(0)("OptionType") = Enums.EnumClass.TrnFDOptionEnum.Renewal Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0081") & "|"
                    IsValidConversion = False
                ElseIf dtFD.Rows(0)("OptionType") = Enums.EnumClass.TrnFDOptionEnum.CumulativeNonCumulative Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0082") & "|"
                    IsValidConversion = False
                End If
            End If
            ' First checks the source scheme. The account's type and currency select the
            ' account-type row, and its ConversionAllows must be neither null nor zero.
            If obj.GetRecord(Acno, Nothing, 0, 0, True, True) Then
                mSchemeLocal = obj.AcType
            End If
            If objAcType.GetRecord(mSchemeLocal, obj.CurrencyCode) Then
                If IsDBNull(objAcType.ConversionAllows) Or objAcType.ConversionAllows = 0 Then
                    IsValidConversion = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0091") & "|"
                End If
            End If
            ' obj is reloaded with the target account. From here on, mSchemeLocal and
            ' obj.CurrencyCode describe the conversion target, and mSchemeLocal keeps the source
            ' scheme if this lookup fails.
            If obj.GetRecord(ConvToAcNo, Nothing, 0, 0, True, True) Then
                mSchemeLocal = obj.AcType
            End If
            If mFDRecord.GetRecord(Acno, DepositNumber, Nothing, Nothing, 0, 0) Then
                ' The original deposit date is the base for the new maturity date and for the
                ' minimum-period check below.
                IntClosedate = CDate(mFDRecord.DepositDate)
            End If
            mFDRecord = Nothing
            ' After this call, objAcType holds the target scheme row. Its conversion flag, amount
            ' limits, period unit and interest rest drive the checks that follow.
            If objAcType.GetRecord(mSchemeLocal, obj.CurrencyCode) Then
                If IsDBNull(objAcType.ConversionAllows) Or objAcType.ConversionAllows = 0 Then
                    IsValidConversion = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0092") & "|"
                End If
            End If
            ' When the target scheme's CummulativeNoncummulative flag is 1, the frequency is taken
            ' from its InterestRest, overwriting whatever was entered. Otherwise a non-zero
            ' frequency must already be set.
            If objAcType.CummulativeNoncummulative = 1 Then
                NewInterestFrequency = objAcType.InterestRest
            Else
                If NewInterestFrequency = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0093") & "|"
                    IsValidConversion = False
                End If
            End If
            ' The maturity amount must lie within the target scheme's bounds, inclusive. Each
            ' bound that fails adds its own message quoting that bound.
            If ConvMaturityAmount > objAcType.MaximumAmount Then
                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0094"), CStr(objAcType.MaximumAmount)) & "|"
                IsValidConversion = False
            End If
            If ConvMaturityAmount < objAcType.MinimumAmount Then
                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0095"), CStr(objAcType.MinimumAmount)) & "|"
                IsValidConversion = False
            End If

            ' The new maturity date is counted from the original deposit date. When months are
            ' given they are added on top of the days.
            ' For example, deposit date 01/01 with 10 days and 2 months gives 11/03.
            If IsDBNull(NewPeriodDays) Or NewPeriodDays <= 0 Then
                mEffDate = CDate(IntClosedate)
            Else
                mEffDate = DateAdd(DateInterval.Day, NewPeriodDays, CDate(IntClosedate))
            End If
            If IsDBNull(NewPeriodMonths) Or NewPeriodMonths <= 0 Then
            Else
                mEffDate = DateAdd(DateInterval.Month, NewPeriodMonths, CDate(mEffDate))
            End If

            ' The minimum period is counted from the same deposit date in the scheme's unit. For
            ' example, unit M with a minimum of 6 and deposit date 01/01 needs a new maturity on
            ' or after 01/07. Any unit other than D or M skips this check.
            If objAcType.DepositPeriodUnit = "D" Then
                If CDate(mEffDate) < DateAdd(DateInterval.Day, objAcType.MinimumPeriod, CDate(IntClosedate)) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0096") & "|"
                    IsValidConversion = False
                End If
            ElseIf objAcType.DepositPeriodUnit = "M" Then
                If CDate(mEffDate) < DateAdd(DateInterval.Month, objAcType.MinimumPeriod, CDate(IntClosedate)) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0096") & "|"
                    IsValidConversion = False
                End If
            End If

            ' The interest payment account is checked only when one is given. Base types 6 and 1
            ' are refused, each with its own message.
            If IntPaymentAcNo <> 0 Then
                obj = New bAccounts
                If obj.GetRecord(IntPaymentAcNo, Nothing, 0, 0, True, True) Then
                    If obj.BaseType = 6 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0097") & "|"
                        IsValidConversion = False
                    ElseIf obj.BaseType = 1 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0098") & "|"
                        IsValidConversion = False
                    End If
                End If
                ' IsValidAccount runs only while the result is still True, counting every earlier
                ' rule in this routine. Its messages are taken from obj.ErrorStr.
                If IsValidConversion = True Then
                    If obj.IsValidAccount() Then
                    Else
                        ErrorStr = ErrorStr & obj.ErrorStr
                        IsValidConversion = False
                    End If
                End If
            End If

            ' The credit-interest, TDS and maturity account checks are delegated. A failure there
            ' clears the result here without adding a message in this routine.
            If IsValidCrIntTDSMatAcNoCorrection() Then
            Else
                IsValidConversion = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, ConRoutine, g_modName)

        Finally
            objAcType = Nothing
            obj = Nothing
            mFDRecord = Nothing
            objFD = Nothing
            dtFD = Nothing
        End Try

    End Function
#End Region


#Region " Public Function GetUnAuthorisedFDIntReversal "
    ''' ###################################################################################
    ''' FUNCTION Name :   GetUnAuthorisedFDIntReversal
    ''' PURPOSE       :   Retrieves Uauthorised Fixed Deposit Interest Payment Reversal records
    ''' NOTES         :   ACCESS= PUBLIC
    ''' TRIGGERS      :   
    ''' Error Code    : 
    ''' ####################################################################
    Public Function GetUnAuthorisedFDIntReversal(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Const conRoutine As String = "GetUnAuthorisedFDIntReversal"
        Dim obj As CBSData.dTrnFixedDeposit

        Try
            obj = New CBSData.dTrnFixedDeposit
            ' Passes straight through to the data layer, forwarding the branch and a supervisor
            ' filter that defaults to 0.
            GetUnAuthorisedFDIntReversal = obj.GetUnAuthorisedFDIntReversal(pBranchCode, pSpr)

        Catch ex As Exception
            Throw (LANVOVEXError(ex, conRoutine, g_modName))

        Finally
            obj = Nothing
        End Try
    End Function
#End Region

#Region " Public Function IsValidFDIntReversal() "
    ''' ####################################################################
    ''' FUNCTION        : IsValidFDIntReversal 
    ''' PURPOSE         : Checks for the Validity of Fixed Deposit Int Payment Reversal trn.
    ''' NOTES           : ACCESS= PUBLIC
    ''' TRIGGERS        : 
    ''' ####################################################################
    Public Function IsValidFDIntReversal(ByVal pAcNo As Double, _
                                        ByVal pDepositNo As Short, _
                                        ByVal pEffTrnDate As Object, _
                                        ByVal pAmount As Decimal, _
                                        ByVal pToAcNo As Double, _
                                        ByVal pToDepositNo As Short, _
                                        ByVal pScrollId As Integer) As Boolean

        Const conRoutine As String = "IsValidFDIntReversal"
        Dim dtParticulars As DataTable
        Dim mParticulars As String
        Dim objDaily As CBSData.dDailytransactions
        Dim objDepMst As bDepositMaster
        Dim objTrnSpl As CBSData.dTrnSpl

        Try
            IsValidFDIntReversal = True
            objDaily = New CBSData.dDailytransactions
            objDepMst = New bDepositMaster
            objTrnSpl = New CBSData.dTrnSpl
            ' Builds the particulars text a reversal voucher for these inputs would carry. It
            ' joins voucher type, account, deposit, effective date, scroll id and amount with
            ' FldDelim and ends with %.
            mParticulars = Enums.EnumClass.VoucherTypesEnum.FdIntPaymentReversal & ChrW(FldDelim) & pAcNo & ChrW(FldDelim) & pDepositNo & ChrW(FldDelim) & pEffTrnDate & ChrW(FldDelim) & pScrollId & ChrW(FldDelim) & pAmount & ChrW(FldDelim) & "%"
            ''Check for the double Entry
            'Check in TRNSPL and DAILY for entry in FD no and Particulars...
            dtParticulars = objTrnSpl.GetRecordByParticulars(mParticulars, Nothing)
            ' A Nothing result and an empty table both mean no earlier entry. Any row found means
            ' this reversal has already been entered.
            If dtParticulars Is Nothing Then
                'NO Record
            Else
                If dtParticulars.Rows.Count <> 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0075") & "|"
                    IsValidFDIntReversal = False
                End If
            End If
            ' Uses the object's own Acno and DepositNumber rather than the pAcNo and pDepositNo
            ' parameters. Any interest payment voucher found in daily transactions blocks the
            ' reversal with two messages.
            If objDaily.GetRecordByVchTypeAcNoDepNo(Acno, DepositNumber, Enums.EnumClass.VoucherTypesEnum.FdIntPayment) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0076") & "|"
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0077") & "|"
                IsValidFDIntReversal = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)

        Finally
            dtParticulars = Nothing
            objDaily = Nothing
            objDepMst = Nothing
            objTrnSpl = Nothing
        End Try
    End Function
#End Region


#Region " Public Function PassRejectFdIntPaymentRev "
    ''' <summary>
    ''' Follows the same pass/reject flow as PassRejectConversion, but on the main Authorised and
    ''' Supervisor fields. A pass also posts the reversal voucher and then updates the deposit
    ''' master.
    ''' </summary>
    Public Function PassRejectFdIntPaymentRev(ByVal pnSpr As Integer, ByVal pnAuto As Integer, ByVal pntPassReject As TransactionPassRejectEnum) As Boolean
        Const conRoutine As String = "PassRejectFdIntPaymentRev "
        Dim dteWrkDate As Object
        Try
            dteWrkDate = gWorkingDateOfHO
            PassRejectFdIntPaymentRev = False
            If GetRecordByAuto(pnAuto, Nothing) Then
                Authorised = 1
                Supervisor = pnSpr
                If pntPassReject = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                    If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update, Enums.EnumClass.TransactionPassRejectEnum.Pass) Then 'Later change it to insertupdate
                        UpdateChangeHistory(BranchCode, "TRNFIXEDDEPOSIT", Me.Acno, pnSpr, Enums.EnumClass.ChangeHistoryEnum.Authorised, AuthorisationNode, pnAuto, 0, Nothing)
                        ' The deposit master is updated only after the voucher posts. The function
                        ' returns True once the record is written, whatever these two calls
                        ' return.
                        If PostVoucherForFDIntPayReversal() Then
                            If UpdateDepMstForFDIntRev() Then

                            End If
                        End If
                        PassRejectFdIntPaymentRev = True
                    End If
                ElseIf pntPassReject = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                    ' On reject, the row is marked 9 and logged as unauthorised. No voucher is
                    ' posted and the deposit master is left as it is.
                    Authorised = 9
                    If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update, Enums.EnumClass.TransactionPassRejectEnum.Pass) Then 'Later change it to insertupdate
                        UpdateChangeHistory(BranchCode, "TRNFIXEDDEPOSIT", Me.Acno, pnSpr, Enums.EnumClass.ChangeHistoryEnum.Unauthorised, AuthorisationNode, pnAuto, 0, Nothing)
                        PassRejectFdIntPaymentRev = True
                    End If
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)

        Finally

        End Try
    End Function
#End Region

#Region " Private Function CloseDepositOnSchemeChange "
    ''' ####################################################################
    ''' FUNCTION   : CloseDepositOnSchemeChange
    ''' PURPOSE    : Closes the existing deposit through a system voucher on conversion.
    ''' NOTES      : ACCESS= PRIVATE
    ''' TRIGGERS   : 
    ''' ####################################################################
    Private Function CloseDepositOnSchemeChange() As Object
        Const conRoutine As String = "CloseDepositOnSchemeChange"
        Dim objAcType As bAccountType
        Dim objDailyTrn As bDailyTransactions
        Dim mTrnAuto As Integer
        Try
            objAcType = New bAccountType
            objDailyTrn = New bDailyTransactions
            ' Reloads the master so the debit below uses the current deposit amount.
            DepositMaster.GetRecord(Acno, DepositNumber, Nothing, Nothing, 0, 0)
            With objDailyTrn
                .ConvToAcNo = ConvToAcNo
                .ConvMaturityAmount = ConvMaturityAmount
                ' The target scheme is read from characters 5 to 7 of the target account number.
                ' For example, 100200312345 gives "003", which becomes 3. A number shorter than
                ' five digits yields an empty string, which CShort cannot convert.
                .Scheme = CShort(Mid(CStr(ConvToAcNo), 5, 3))
                .TotalRenewal = TotalRenewal
                .RatePattern = RatePattern
                .InterestRate = CDec(ExtFDRate)
                .ConvFromAcNo = Acno
                .DepositNumber = DepositNumber
                .IsFwdChqIssued = IsFwdChqIssued
                .NewInterestFrequency = NewInterestFrequency
                .IntPaymentAcNo = CrIntAcNo
                .NewTDSAcNo = TDSAcNo
                .NewMaturityAcNo = MaturityAcNo
                .AcNo = Acno
                ' Transfer debit on the old account for the full deposit amount. The conversion
                ' fields tell the daily-transaction layer the target account, scheme, rate,
                ' interest frequency and the accounts for the new deposit.
                .CrDr = Enums.EnumClass.TransactionNatureEnum.TransferDebit
                .Particulars = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0078"), CStr(ConvToAcNo))
                .Amount = DepositMaster.DepositAmount
                .TrnDate = FetchWorkingDate(BranchCode)
                .TrnType = 3
                .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.FdConversion
                .VoucherType = Enums.EnumClass.VoucherTypesEnum.FixedDepositConversion
                .BranchCode = BranchCode
                .OperatorID = ConvOperator
                .Supervisor = ConvSupervisor
                .EntryTime = TimeOfDay
                .EntryNode = ConvNode
                .AuthorisationTime = Now
                .AuthorisationNode = ConvNode
                ' The voucher is inserted unauthorised and system-generated, then passed straight
                ' away below under the conversion's operator, supervisor and node.
                .Authorised = 0
                .SystemGenerated = 1
                .DenominationFlag = 1
                If .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert) Then
                    mTrnAuto = .TrnAuto
                    ' mvarNewDepNo is reset before the pass, so it stays 0 unless PassTrn
                    ' succeeds. On success it takes the deposit number from the accounts object
                    ' that the pass loaded.
                    mvarNewDepNo = 0
                    If .PassTrn(BranchCode, mTrnAuto, Enums.EnumClass.AuthoIDEnum.FixedDeposit, 0, False) Then
                        mvarNewDepNo = .Accounts.DepositMaster.DepositNumber
                    End If
                End If
            End With

        Catch ex As Exception
            ' Failures from the insert or the pass are rewrapped here with this routine's name,
            ' and the exception reaches PassRejectConversion's catch block.
            Throw LANVOVEXError(ex, conRoutine, g_modName)

        Finally
            objAcType = Nothing
            objDailyTrn = Nothing
        End Try
    End Function
#End Region

#Region " Private Function OpenDepositOnSchemeChange "
    Private Function OpenDepositOnSchemeChange() As Object
        Const conRoutine As String = "OpenDepositOnSchemeChange"
        Try
            With DepositMaster
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)

        Finally

        End Try
    End Function
#End Region

End Class
