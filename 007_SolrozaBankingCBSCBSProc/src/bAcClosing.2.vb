' Closes a customer account in two stages. IsAcClosable checks the account before closing, and
' MarkAcAsClose performs the close. MarkAcAsClose runs its own checks and collects every message
' in ErrorStr, separated by "|". It then optionally inserts the DDPO and cashier transactions,
' stamps the account rows and finally inserts the closing record from the class's own properties.
' Both methods read shared state such as Acno, CloseDate, ClosingCharges, DailyTrans and
' CashierTrn, so those must be set beforehand. Small wrappers expose the unauthorised-close list,
' the voucher string and the live-deposit lookup.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bAcClosing
    Inherits BusinessCommon



    ''' <summary>
    ''' Returns True only when every check passes and every write completes. Any failed check leaves
    ''' the function result at its default of False, and the caller must read ErrorStr for the
    ''' reasons. pCrDr decides the payment mode: the values 3 and 6 require a transfer account, and
    ''' 6 also checks that the transfer account can take the credit. pTrntype is stored only when a
    ''' transfer account is given.
    ''' </summary>
    Public Function MarkAcAsClose(ByVal pBranchCode As Integer, ByVal pCrDr As EnumClass.TransactionNatureEnum, ByVal pTrsfAc As Double, ByVal pAmount As Decimal, ByVal pChqNo As Integer, ByVal pChqDt As Date, ByVal pOpr As Short, ByVal pIsByDDPO As Boolean, ByVal intOptionaType As Integer, ByVal pTokenID As Integer, ByVal pIsCashierTrn As Boolean, ByVal pChequeAlpha As String, Optional ByVal pTrntype As Short = 0) As Boolean


        Dim dbAcclosing As New dAccounts
        Dim dailytransaction As New bDailyTransactions
        Dim IsValid As Boolean
        Dim DDPOAuto As Integer

        Dim dtAcMaster As New dAccountMaster
        Dim lastStatus As Short

        Try
            ' IsValid is never reset to True, so failures from later checks add to earlier ones
            ' instead of hiding them. Only one exit after the checks acts on the combined result.
            IsValid = True
            'Prevent closing of an account with an amount but without a transaction type
            If pAmount <> 0 And (intOptionaType = 0 Or pCrDr = 0) Then
                ErrorStr = ErrorStr & "Transaction Type is Not Set" & "|"
                MarkAcAsClose = False
                IsValid = False
            End If
            ' The transfer-account checks run only for pCrDr 3 or 6, and only when the closing
            ' amount plus charges is non-zero. For example, a zero balance with ClosingCharges of
            ' 0 skips them entirely.
            If (pCrDr = 3 Or pCrDr = 6) Then
                If (pAmount + ClosingCharges) <> 0 Then 'Adding charges with the closing amount for user validation
                    If pTrsfAc = 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0131") & "|"
                        MarkAcAsClose = False
                        IsValid = False
                    ElseIf pTrsfAc = Acno Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0132") & "|"
                        MarkAcAsClose = False
                        IsValid = False
                    Else

                        ' Loading the transfer account into dailytransaction.Accounts lets its
                        ' branch and base type drive the staged credit below.
                        If dailytransaction.Accounts.GetRecord(pTrsfAc, Nothing, 0, 0, True, True) Then
                            If dailytransaction.Accounts.IsValidAccount Then
                                ' Only transfer accounts with base type 1 to 4 are accepted. For
                                ' pCrDr 6, a base type 1 account skips the balance check.
                                If dailytransaction.Accounts.BaseType = 2 Or dailytransaction.Accounts.BaseType = 3 Or dailytransaction.Accounts.BaseType = 4 Or dailytransaction.Accounts.BaseType = 1 Then
                                    If pCrDr = 6 Then
                                        If dailytransaction.Accounts.BaseType <> 1 Then
                                            With dailytransaction
                                                .BranchCode = .Accounts.BranchCode
                                                .AcNo = pTrsfAc
                                                .TrnDate = CloseDate
                                                ' The credit is the absolute closing amount plus
                                                ' charges. For example, pAmount -500 with
                                                ' ClosingCharges 20 gives 520.
                                                .Amount = Math.Abs(pAmount) + ClosingCharges
                                                .CrDr = EnumClass.TransactionNatureEnum.Credit
                                                .Particulars = ""
                                                .TrnType = EnumClass.TransactionTypeEnum.ClearingTransfer
                                                .OperatorID = pOpr
                                                .Supervisor = pOpr
                                                .EntryTime = TimeOfDay
                                                ' ClosingCrDr is the value already held on this
                                                ' object, not pCrDr, so the cheque number is carried
                                                ' only when that earlier value was 6.
                                                If ClosingCrDr = 6 Then
                                                    .ChequeNumber = pChqNo
                                                Else
                                                    .ChequeNumber = 0
                                                End If
                                                .ChequeDate = CloseDate
                                                .Authorised = 1
                                                .SystemGenerated = 1
                                                .EntryNode = 1
                                                .AuthorisationTime = Now
                                                .AuthorisationNode = 1
                                                .DenominationFlag = 1
                                                .TrnProcessType = EnumClass.TransProcessEnum.EntryfromFront
                                                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.DailyTransactions
                                                .VoucherType = EnumClass.VoucherTypesEnum.PaymentVoucher

                                                ' This only validates the staged credit against the
                                                ' transfer account's balance rules. No insert of the
                                                ' credit happens in this method.
                                                If Not dailytransaction.IsValidForBalanceShort Then
                                                    ErrorStr = ErrorStr & "Transfer A/c No : " & dailytransaction.ErrorStr & dailytransaction.WarningMessages
                                                    IsValid = False
                                                    MarkAcAsClose = False
                                                End If
                                            End With
                                        End If
                                    End If
                                Else
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0133") & "|"
                                    IsValid = False
                                    MarkAcAsClose = False
                                End If
                            Else
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0131") & dailytransaction.Accounts.ErrorStr & "|"
                                MarkAcAsClose = False
                                IsValid = False
                            End If
                        Else
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0131") & "|"
                            MarkAcAsClose = False
                            IsValid = False
                        End If
                    End If
                End If
            End If


            ' Cleared on each call, so GetVoucherStr returns an empty string after a close unless
            ' something else sets it.
            strVoucherStr = ""

            ' Reloads dailytransaction.Accounts with the closing account, replacing the transfer
            ' account loaded above. The BaseType tested here and at the master-table update
            ' therefore belongs to the account being closed.
            dailytransaction.Accounts.GetRecord(Acno, Nothing, 0, 0, True, True)
            If dailytransaction.Accounts.BaseType = EnumClass.BaseTypeEnum.Deposit Then
                ' For a deposit account closed with pCrDr below 4, an existing cheque book only
                ' raises a warning and does not block the close.
                If pCrDr < 4 Then
                    If Not GetChqBookList Is Nothing Then
                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.AccountResource, "Msg0134")
                    End If
                End If
            End If

            If (pCrDr = 6 Or pCrDr = 3) AndAlso pChqNo <> 0 Then
                If pChqNo <> 0 Then
                    ' For pCrDr 6 the cheque is checked against the transfer account, and for
                    ' pCrDr 3 against the closing account.
                    If Not IsValidChequeNumber(IIf(pCrDr > 3, pTrsfAc, Acno), pChqNo, pBranchCode, pChequeAlpha) Then
                        MarkAcAsClose = False
                        IsValid = False
                    End If
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0135") & "|"
                    MarkAcAsClose = False
                    IsValid = False
                End If

                ' A cheque-based close also needs a cheque date.
                If IsDateNull(pChqDt) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0136") & "|"
                    MarkAcAsClose = False
                    IsValid = False
                End If
            End If

            ' This single exit stops all writes if any check above failed. Exit Try still runs the
            ' Finally block.
            If Not IsValid Then
                Exit Try
            End If

            ' The DDPO daily transaction is inserted before any account row changes. Its generated
            ' TrnAuto is kept so the closing record can point to it.
            If pIsByDDPO = True Then
                'Inserting DDPO status

                If DailyTrans.IsValid Then
                    If DailyTrans.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                        DDPOAuto = DailyTrans.TrnAuto
                    Else

                        MarkAcAsClose = False
                        IsValid = False
                        ErrorStr = ErrorStr & DailyTrans.ErrorStr & "|"
                        ErrorStr = ErrorStr & "|"

                        Exit Try
                    End If
                Else
                    ErrorStr = ErrorStr & DailyTrans.ErrorStr & "|"
                    MarkAcAsClose = False
                    IsValid = False
                    Exit Try
                End If
            End If

            ' A cashier close needs CashierTrn to be set, valid and inserted. If any of these is
            ' missing, the method exits before the account is touched.
            If pIsCashierTrn Then
                If Not CashierTrn Is Nothing Then
                    If Not CashierTrn.IsValid Then
                        ErrorStr = ErrorStr & CashierTrn.ErrorStr & "|"
                        MarkAcAsClose = False
                        IsValid = False
                        Exit Try
                    Else
                        If Not CashierTrn.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert, False, 0) Then
                            ErrorStr = ErrorStr & CashierTrn.ErrorStr & "|"
                            MarkAcAsClose = False
                            IsValid = False
                            Exit Try
                        End If
                    End If
                Else
                    ErrorStr = ErrorStr & "Denomination Details not found" & "|"
                    MarkAcAsClose = False
                    IsValid = False
                    Exit Try
                End If
            End If

            ' The sign is dropped here, so ClosingAmount is always stored as a positive value.
            pAmount = Math.Abs(pAmount)

            rsMain = dbAcclosing.GetRecord(Acno, "")

            ' The current status is copied to OldStatus before being overwritten with 9, so the
            ' previous status survives in the row and in lastStatus.
            rsMain.Rows(0)("OldStatus") = rsMain.Rows(0)("Status")
            lastStatus = rsMain.Rows(0)("OldStatus")

            rsMain.Rows(0)("Status") = 9
            rsMain.Rows(0)("ClosingOperator") = pOpr
            rsMain.Rows(0)("ClosingAmount") = pAmount
            rsMain.Rows(0)("ClosingChequeNo") = pChqNo
            rsMain.Rows(0)("ClosingCrDr") = pCrDr
            rsMain.Rows(0)("ClosingChequeDate") = GetDateForDB(pChqDt)
            rsMain.Rows(0)("ClosingDate") = GetDateForDB(CloseDate)
            rsMain.Rows(0)("ClosingBranch") = pBranchCode
            rsMain.Rows(0)("ClosingBranch") = pBranchCode
            rsMain.Rows(0)("closingReason") = closereason
            dbAcclosing.InsertUpdateRecord(rsMain)
            ' Interest and charge figures computed elsewhere on this object are written to the
            ' account master, except for base type 6 accounts.
            If dailytransaction.Accounts.BaseType <> 6 Then
                rsMain = dtAcMaster.GetRecord(CLng(Acno), "")
                rsMain.Rows(0)("CrInterest") = CrInterest
                rsMain.Rows(0)("DrInterest") = DrInterest
                rsMain.Rows(0)("ClosingPeriodChg") = FolioCharges
                rsMain.Rows(0)("LastChgApplDate") = GetDateForDB(CloseDate)
                rsMain.Rows(0)("PenalInterest") = PnlInterest
                rsMain.Rows(0)("InterestInd7") = Ind7Int
                rsMain.Rows(0)("TaxOnCrInt") = TaxOnCrInt
                dtAcMaster.InsertUpdateRecord(rsMain)
            End If
            ' These properties feed the closing record inserted below. Status here is 1, while the
            ' account row itself was set to 9.
            OldStatus = lastStatus
            Status = 1
            ClosingOperator = pOpr
            ClosingAmount = pAmount
            ClosingChequeNo = pChqNo
            ClosingChequeAlpha = pChequeAlpha
            OptionType = intOptionaType
            ClosingCrDr = pCrDr
            ClosingChequeDate = pChqDt
            ClosingDate = CloseDate
            ClosingBranch = pBranchCode
            ClosingPeriodChg = FolioCharges
            ClosingCharges = ClosingCharges
            Particulars = mvarParticulars
            ClosingTrsfAcNo = pTrsfAc
            ClosingOperator = pOpr
            TokenNo = pTokenID

            'Store the transaction type as mode of payment
            If pTrsfAc <> 0 Then
                TrnType = pTrntype
            Else
                TrnType = 0
            End If

            ' For a DDPO close, the closing record links to the DDPO transaction number, and the
            ' DDPO account replaces pTrsfAc as the transfer account.
            If pIsByDDPO = True Then
                DailyTrnNo = DDPOAuto
                IsBCPO = 1
                ClosingTrsfAcNo = DailyTrans.AcNo
            End If
            ' CashierAuto is copied whenever CashierTrn exists, even when pIsCashierTrn was False.
            If Not CashierTrn Is Nothing Then
                CashierAuto = CashierTrn.Auto
            End If
            ' The closing record is inserted last, after the account and master rows have been
            ' written.
            InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

            MarkAcAsClose = True
        Catch ex As Exception
            ' Exceptions are not reported through ErrorStr. They are wrapped with the method name
            ' and rethrown, and the writes made before the failure are not undone here.
            Throw LANVOVEXError(ex, "MarkAcAsClose", gModuleName)
        Finally
            dailytransaction = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the data layer, passing the branch code and the pSpr value unchanged, and
    ''' returns its table.
    ''' </summary>
    Public Function GetUnAuthoListForAcClose(ByVal pBranachCode As Integer, ByVal pSpr As Short) As DataTable
        Try
            Dim dbClosing As New dAcClosing
            GetUnAuthoListForAcClose = dbClosing.GetUnAuthoListForAcClose(pBranachCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoListForAcClose", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the voucher string that MarkAcAsClose resets to empty.
    ''' </summary>
    Public Function GetVoucherStr() As String
        Return strVoucherStr
    End Function


    ''' <summary>
    ''' Clears ErrorStr and then runs every check rather than stopping at the first one. Some checks
    ''' set the result to False directly, while others only add a message. Any message at all still
    ''' makes the result False at the end.
    ''' </summary>
    Public Function IsAcClosable() As Boolean
        Dim dbAccount As New dAccounts

        Dim balActual As Decimal
        Dim balShadow As Decimal

        Dim bclsAccount As New bAccounts

        ErrorStr = ""
        Try
            IsAcClosable = True
            rsMain = dbAccount.GetRecord(Acno, "")
            ' A pending loan is checked only when the account's base type is OtherAccount.
            If rsMain.Rows(0)("BaseType") = EnumClass.BaseTypeEnum.OtherAccount Then
                If IsLoanPending(Acno) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0137") & "|"
                End If
            End If
            rsMain = Nothing
            If FindAgClgBalance() <> 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0138") & "|"
            End If
            If FindIfChqInBooking() Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0139") & "|"
            End If

            'validations for authorised cheque for A/C close
            If (New dAcClosing).FindIfChqIssueUnauthorised(Acno) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0162") & "|"
                IsAcClosable = False
            End If

            Dim Msg As String = ""
            ' Msg is cleared before each pending-collection check, so the text formatted into
            ' Msg0140 and Msg0141 comes only from its own check.
            If IsOCCPending(Acno, CloseDate, Msg) Then
                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.AccountResource, "Msg0140"), Msg) & "|"
            End If
            Msg = ""
            If IsOBCPending(Acno, CloseDate, Msg) Then
                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.AccountResource, "Msg0141"), Msg) & "|"
            End If

            If IsLiveDeposit(Acno) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0142") & "|"
                IsAcClosable = False
            End If
            ' The stored transfer account is validated only when it holds a non-zero number. The
            ' data-layer error text is appended without a "|" separator.
            If IsDBNull(ClosingTrsfAcNo) = False And Val(ClosingTrsfAcNo) <> 0 Then
                If bclsAccount.GetRecord(ClosingTrsfAcNo, Nothing, 0, 0, True, True) Then
                    If Not bclsAccount.IsValidAccount Then
                        ErrorStr = ErrorStr & bclsAccount.ErrorStr
                        IsAcClosable = False
                    End If
                Else
                    ErrorStr = ErrorStr & bclsAccount.ErrorStr
                    IsAcClosable = False
                End If
            End If

            ' Both balances start at zero and are compared after being handed to
            ' FindShadowBalance. Either one being non-zero blocks the close.
            FindShadowBalance(True, True, balShadow, balActual)

            If balShadow <> 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0143") & "|"
                IsAcClosable = False
            End If
            If balActual <> 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0144") & "|"
                IsAcClosable = False
            End If

            If FindSIEntriesPending() Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0145") & "|"
                IsAcClosable = False
            End If
            ' Msg0146 is appended as a closing note whenever any message was gathered. For
            ' example, a single Msg0138 from an outstanding clearing balance still yields False
            ' with two messages.
            If ErrorStr <> "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0146") & "|"
                IsAcClosable = False
                Exit Function
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsAcClosable", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the account number straight to the deposit data layer and wraps any exception the
    ''' same way as the other methods.
    ''' </summary>
    Public Function IsLiveDeposit(ByVal pAcNo As Double) As Boolean
        Try
            Dim dbDeposit As New dDepositmaster
            Return dbDeposit.IsLiveDeposit(pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsLiveDeposit", gModuleName)
        End Try
    End Function


End Class
