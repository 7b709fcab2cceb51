' Business-layer routines for daily-transaction vouchers: checking a loan account before a
' reversal, posting system-generated vouchers (clearing differences, loan debit charges, TDS
' credits), filling loan disbursement schedules, writing special-transaction records, and
' completing offline-entered vouchers. Most posting methods set this instance's own voucher
' properties (AcNo, Amount, CrDr, TrnType, voucher type and so on) and then call
' InsertUpdateRecord, so the instance's current state is the record that gets written. Failures
' are reported through ErrorStr as messages ending in "|", and NotifyEventMsg events announce the
' voucher numbers created. Lookups are delegated to dDailytransactions, dDisbursementSchedule and
' other business objects. Every method rethrows exceptions wrapped by LANVOVEXError with its own
' name.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Checks whether an account can take a new loan reversal. It returns False and adds a
    ''' "|"-terminated message to ErrorStr for each failed rule: account not found, not a loan
    ''' account, not authorised, closed, written off, process not over, or a customer whose
    ''' authority to operate is MinOption_given_out_of_more_than_1 with the death flag set.
    ''' sRtnAcName is filled whenever the account record loads, even if a later rule fails.
    ''' </summary>
    Public Function IsValidNewLoanReversalAc(ByVal dblLoanAcno As Double, ByRef sRtnAcName As String) As Boolean
        Dim bFound As Boolean
        Dim myCustObj As New bCustomer
        Try
            bFound = True
            IsValidNewLoanReversalAc = True
            ' myAccount is created only on first use and is then reused across calls on this
            ' instance, so the loaded account stays in that shared field afterwards.
            If myAccount Is Nothing Then
                myAccount = New bAccounts
            End If
            myCustObj = New bCustomer
            If myAccount.GetRecord(dblLoanAcno, Nothing, 0, 0.0F, True, True) Then
                sRtnAcName = myAccount.Name
                If myAccount.BaseType <> BaseTypeEnum.LoanAccounts Then
                    IsValidNewLoanReversalAc = False
                    ' This first message is assigned rather than appended, so it replaces any
                    ' earlier ErrorStr content; the checks that follow append after it.
                    ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0399") & "|"
                End If
                With myAccount
                    If .Authorised <> AuthorisedEnum.Authorised Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0028") & "|"
                        IsValidNewLoanReversalAc = False
                    End If
                    ' Only closed and written-off statuses reject the account; any other status
                    ' passes this step.
                    Select Case .Status
                        Case AccountStatusEnum.AccountClosed
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0022") & "|"
                            IsValidNewLoanReversalAc = False
                        Case AccountStatusEnum.Written_off
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0400") & "|"
                            IsValidNewLoanReversalAc = False
                    End Select
                    ' The customer death check runs only when this process check passes, so a
                    ' process failure hides any death-flag failure in the same call.
                    If .BaseType <> BaseTypeEnum.All_Transaction AndAlso .ProcessOver = 0 Then
                        IsValidNewLoanReversalAc = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0029") & "|"
                    Else
                        ' If the customer record cannot be loaded, the death check is skipped and
                        ' the result is left as it is.
                        If myCustObj.GetRecord(myAccount.CustomerNumber) Then
                            If myCustObj.AuthorityToOperate = AuthToOperateEnum.MinOption_given_out_of_more_than_1 AndAlso myCustObj.Death = DeathEnum.Death_for_Account_Holder Then
                                IsValidNewLoanReversalAc = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0341") & "|"
                            End If
                        End If
                    End If
                End With
            Else
                IsValidNewLoanReversalAc = False
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0401") & "|"
            End If
            bFound = IsValidNewLoanReversalAc
            myCustObj = Nothing
            Return bFound
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidNewLoanReversalAc", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Writes the special-transaction record keyed by this voucher's branch, date and TrnAuto, so
    ''' it must run after the main voucher has been inserted and TrnAuto assigned. Other fields on
    ''' MySplTrnObj keep whatever the caller set earlier. The function returns True whenever no
    ''' exception is raised.
    ''' </summary>
    Public Function UpdateSpecialTransaction(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Try
            UpdateSpecialTransaction = True
            If MySplTrnObj Is Nothing Then
                MySplTrnObj = New bTrnSpl
            End If
            With MySplTrnObj
                .BranchCode = BranchCode
                .TrnDate = TrnDate
                .TrnNo = TrnAuto
                .InsertUpdateRecord(UpdateMode)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSpecialTransaction", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Fills the ByRef counts and amounts for all, unauthorised, authorised and returned
    ''' inward-clearing cheques of a branch and clearing type from the data layer. The function
    ''' value is always Nothing, so callers read only the ByRef arguments.
    ''' </summary>
    Public Function GetListToMarkInwardClgOver(ByVal lgBranchId As Integer, ByVal intClgTp As Short, ByVal vrTrnDate As Object, ByVal vrWorkingDate As Object, ByRef lgRtnTotChqs As Integer, ByRef cRtnTotAmt As Decimal, _
                ByRef lgRtnTotUnAuthoChqs As Integer, ByRef cRtnTotUnAuthoAmt As Decimal, ByRef lgRtnTotAuthoChqs As Integer, ByRef cRtnTotAuthoAmt As Decimal, ByRef lgRtnTotReturnChqs As Integer, ByRef cRtnTotReturnAmt As Decimal) As Object
        Dim myData As New dDailytransactions
        Try
            myData = New dDailytransactions
            myData.GetListToMarkInwardClgOver(lgBranchId, intClgTp, vrTrnDate, vrWorkingDate, lgRtnTotChqs, cRtnTotAmt, lgRtnTotUnAuthoChqs, cRtnTotUnAuthoAmt, lgRtnTotAuthoChqs, cRtnTotAuthoAmt, lgRtnTotReturnChqs, cRtnTotReturnAmt)
            myData = Nothing
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkInwardClgOver", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Posts the inward-clearing difference to the city's clearing suspense GL, using this
    ''' instance's voucher fields as the record to insert. The sign picks the nature and the
    ''' absolute value becomes the amount: -250 posts a ClearingDebit of 250, +250 a ClearingCredit
    ''' of 250, and 0 a ClearingCredit of 0.
    ''' </summary>
    Public Function GenerateInwardClgOverDiffEntry(ByVal intCityCd As Short, ByVal lgBranchId As Integer, ByVal crTrnDiffAmt As Decimal, ByVal lgOpr As Integer, ByVal lgEntryNode As Integer) As Boolean
        Dim dblClgSuspAc As Double
        Dim myCityData As New bCities
        Try
            myCityData = New bCities
            If myCityData.GetRecord(intCityCd) Then
                dblClgSuspAc = myCityData.ClgSuspenseGLAc
            End If
            myCityData = Nothing
            ' If the city is missing or has no suspense account, dblClgSuspAc stays at 0. The
            ' function then sets the error message and returns its default False without inserting
            ' anything.
            If dblClgSuspAc > 0 Then
                AcNo = dblClgSuspAc
                BranchCode = lgBranchId
                CrDr = IIf(crTrnDiffAmt < 0, TransactionNatureEnum.ClearingDebit, TransactionNatureEnum.ClearingCredit)
                TrnType = 15

                Amount = Math.Abs(crTrnDiffAmt)
                EntryNode = lgEntryNode
                OperatorID = lgOpr

                SystemGenerated = 1
                VoucherType = VoucherTypesEnum.Inter_Branch_Clearning
                VoucherTakenFrom = ModuleTypesEnum.TRANSACTIONMODULE
                TrnProcessType = TransProcessEnum.Cheque_Clearing
                Particulars = GetBusinessMessage(BusinessResource.TransResource, "Trn0402")
                ' Fields not set here, such as TrnDate and ScrollID, keep the values already on
                ' this instance when the record is inserted.
                GenerateInwardClgOverDiffEntry = InsertUpdateRecord(DataUpdateEnum.Insert)

            Else
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0403") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateInwardClgOverDiffEntry", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the interest, penal and charge rows for reversing the original account and date. An
    ''' empty table is turned into Nothing, so callers need only test for Nothing.
    ''' </summary>
    Public Function GetLoanInt_Pen_ChgListForReversal(intLoanInd As Int16, ByVal lgBranchId As Integer, dblOrgAcno As Double, vrOrgTrnDate As Object) As System.Data.DataTable
        Dim myData As New dDailytransactions
        Dim myDataTb As New Data.DataTable
        Try
            myData = New dDailytransactions
            myDataTb = myData.GetLoanInt_Pen_ChgListForReversal(intLoanInd, lgBranchId, dblOrgAcno, vrOrgTrnDate)
            If myDataTb Is Nothing Then
                Return Nothing
            Else
                If myDataTb.Rows.Count <> 0 Then
                    Return myDataTb
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanInt_Pen_ChgListForReversal", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's value for the account and date unchanged.
    ''' </summary>
    Public Function GetMaxLoanDisbAmtForAllotment(ByVal dblAcNo As Int64, ByVal vrTrnDate As Object) As Decimal
        Dim myData As New dDailytransactions
        Try
            myData = New dDailytransactions
            GetMaxLoanDisbAmtForAllotment = myData.GetMaxLoanDisbAmtForAllotment(dblAcNo, vrTrnDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMaxLoanDisbAmtForAllotment", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Spreads this voucher's Amount over the disbursement-schedule rows selected for AcNo and
    ''' TrnDate, taking rows in table order and filling each ActualAmount up to its DisbAmount until
    ''' the amount runs out, then saves the table. With Amount 1000 and rows (600 disbursed, 200
    ''' actual), (500, 0), (300, 0): the first row needs 400 and is filled, leaving 600; the second
    ''' takes 500, leaving 100; the third gets 100 as a part amount.
    ''' </summary>
    Public Function UpdateDisbursementSchedule() As Boolean
        Dim MaxDisAmt, ActualAmt, DisburseForAllotment As Decimal
        Dim myData As New dDisbursementSchedule
        Dim myDataTb As New Data.DataTable
        Try
            myData = New dDisbursementSchedule
            myDataTb = myData.GetRecordsForLoanDisbAllotment(AcNo, TrnDate, Nothing)
            ' When there are no schedule rows, nothing is saved and the function returns its
            ' default False.
            If myDataTb.Rows.Count <> 0 Then
                DisburseForAllotment = Amount
                For Each dr As Data.DataRow In myDataTb.Rows
                    'Check Disbursement Amount and Monthly Actual Amount
                    If DisburseForAllotment > 0 Then
                        ' DBNull amounts count as 0, so an empty ActualAmount means the whole
                        ' DisbAmount is still open.
                        MaxDisAmt = IIf(IsDBNull(dr("DisbAmount")), 0, dr("DisbAmount"))
                        ActualAmt = IIf(IsDBNull(dr("ActualAmount")), 0, dr("ActualAmount"))
                        ' When the remaining amount exactly equals what the row still needs, this
                        ' branch closes the row and leaves 0 for later rows. Once the remaining
                        ' amount reaches 0, later rows are not changed.
                        If DisburseForAllotment >= MaxDisAmt - ActualAmt Then
                            dr("ActualAmount") = dr("DisbAmount")
                            dr("ActualDate") = TrnDate
                            DisburseForAllotment = DisburseForAllotment - (MaxDisAmt - ActualAmt)
                        Else
                            dr("ActualAmount") = ActualAmt + DisburseForAllotment
                            dr("ActualDate") = TrnDate
                            DisburseForAllotment = 0
                        End If
                    End If
                Next
                ' Saves the whole modified table in one call, and that call's result becomes the
                ' function's result.
                UpdateDisbursementSchedule = myData.InsertUpdateRecord(myDataTb)
            Else
                myData = Nothing
                myDataTb = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDisbursementSchedule", g_modName)
        End Try
    End Function

    Public Function IsValidForLoanDrChargesMain(dblLoanAcno As Long, strRtnAcName As String) As Boolean
        Try
            IsValidForLoanDrChargesMain = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForLoanDrChargesMain", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Raises a loan debit charge as a two-leg transfer. First a TransferDebit for the charge is
    ''' posted to the loan account, then a system-generated TransferCredit for the same amount goes
    ''' to the account returned by GetAmountForChargesGeneration. Both legs reuse this instance, so
    ''' the credit keeps Amount, BranchCode, TrnDate, ChequeDate, TrnType and the operator fields
    ''' from the debit. If GetAmountForChargesGeneration returns False, the function returns False
    ''' without a message of its own.
    ''' </summary>
    Public Function MarkLoanCharges(ByVal intChgType As ChgApplyAmtTypeEnum, ByVal dblAcNo As Int64, ByVal lgBranchCode As Integer, ByVal intMainChgNo As Short, ByVal strPatNo As String, ByVal strSubPatNo As String, ByVal vrTrnDate As Object, ByVal lgOpr As Integer, ByVal lgNodeId As Integer, ByVal crChgEntered As Decimal) As Boolean
        Dim MyDrChgObj As New bLoanDetails
        Dim crChgCalc As Decimal
        Dim dblReturnAcno As Double
        Dim strAlert As String = ""
        Try
            MyDrChgObj = New bLoanDetails
            If MyDrChgObj.GetAmountForChargesGeneration(intChgType, dblAcNo, lgBranchCode, intMainChgNo, strPatNo, strSubPatNo, vrTrnDate, dblReturnAcno, crChgCalc, strAlert) Then
                ' There is nothing to post when both the calculated and the entered amounts are
                ' zero. An entered amount of 200 overrides a calculated 150; an entered 0 with a
                ' calculated 150 posts 150.
                If crChgCalc = 0 And crChgEntered = 0 Then
                    MarkLoanCharges = False
                    ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0405") & "|"
                ElseIf dblReturnAcno > 0 And (crChgCalc > 0 Or crChgEntered > 0) Then
                    AcNo = dblAcNo
                    BranchCode = lgBranchCode
                    TrnDate = vrTrnDate
                    ChequeDate = vrTrnDate

                    'Take the default charge amount if the entered amount is zero.

                    Amount = IIf(crChgEntered = 0, crChgCalc, crChgEntered)
                    TrnType = 15
                    CrDr = TransactionNatureEnum.TransferDebit
                    VoucherType = VoucherTypesEnum.Account_DR_Charges
                    VoucherTakenFrom = ModuleTypesEnum.Dr_Charges
                    OperatorID = lgOpr
                    EntryNode = lgNodeId
                    TrnProcessType = TransProcessEnum.Normal

                    ' If IsValid rejects the voucher built above, the function returns False
                    ' without adding a message of its own.
                    If IsValid() = False Then
                        MarkLoanCharges = False
                    Else
                        If InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0406"), TrnAuto))
                            ' The credit leg's Particulars quote the debit voucher number, so this
                            ' line must come before TrnAuto is cleared.
                            Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0407"), TrnAuto)
                            ' TrnAuto is reset to 0 before the credit leg's insert, after the
                            ' debit's number has been used in the event message and in
                            ' Particulars.
                            TrnAuto = 0
                            AcNo = dblReturnAcno
                            CrDr = TransactionNatureEnum.TransferCredit
                            VoucherType = VoucherTypesEnum.TransferVoucher
                            SystemGenerated = 1
                            TrnProcessType = TransProcessEnum.Normal

                            If IsValid() = False Then
                                MarkLoanCharges = False
                            Else
                                If InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0408"), TrnAuto))
                                    ' ScrollID is reported only after both legs have been
                                    ' inserted.
                                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0359"), ScrollID))
                                    MarkLoanCharges = True
                                Else
                                    MarkLoanCharges = False
                                    ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0409") & "|"
                                End If
                            End If
                        Else
                            MarkLoanCharges = False
                            ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0410") & "|"
                        End If
                    End If
                Else
                    ' If strAlert has text, it is the only message. Otherwise a zero return
                    ' account and a zero calculated charge are checked in turn, and when both
                    ' hold, the second message replaces the first.
                    MarkLoanCharges = False
                    If strAlert <> "" Then
                        ErrorStr = strAlert & "|"
                    Else
                        If dblReturnAcno = 0 Then
                            ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0411") & "|"
                        End If
                        If crChgCalc = 0 Then
                            ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0412") & "|"
                        End If
                    End If
                End If
            End If
            MyDrChgObj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkLoanCharges", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Works out the charge for charge code 801 on an amount. GetFunctionType chooses the
    ''' calculation method and supplies the GL code and return account, and that return account is
    ''' copied to dblReturnPLAc before the charge is computed.
    ''' </summary>
    Private Function getFundsSweepChgs(ByVal dblAcNo As Double, ByVal lgBranchId As Integer, ByVal vTrnDate As Object, ByVal crTrnAmount As Object, ByRef dblReturnPLAc As Object) As Decimal
        '*** Following variables are used for getting the charges from charges master
        Dim MyChgCalc As New bChargeCalc
        Dim crRtnCharges As Decimal
        Dim strChgSubGLCd As String = ""
        Dim strRtnGLCode As String = ""
        Dim dblRtnAcno As Double

        Dim intChgFunType As ChgCalFunction

        Try
            MyChgCalc = New bChargeCalc
            intChgFunType = MyChgCalc.GetFunctionType(dblAcNo, 801, lgBranchId, strChgSubGLCd, strRtnGLCode, dblRtnAcno, 0, 0)
            dblReturnPLAc = dblRtnAcno
            ' Function types that have no case here, including 4 and 5, leave the charge at 0
            ' without a message. Type 7 copies the calculator's ErrorStr instead.
            Select Case intChgFunType
                Case 1  'ChgCalFunction.TrnCustTypeBTypeAmt
                    ' This calculation receives the transaction amount in both of its amount
                    ' positions.
                    crRtnCharges = MyChgCalc.TrnChgForAmtnBT(dblAcNo, lgBranchId, strRtnGLCode, 801, crTrnAmount, crTrnAmount, vTrnDate, dblRtnAcno)
                Case 2 ' ChgCalFunction.TrnCustTypeAmt
                    crRtnCharges = MyChgCalc.TrnChgForAmtTypeOnly(dblAcNo, lgBranchId, strRtnGLCode, 801, crTrnAmount, vTrnDate, dblRtnAcno)
                Case 3 ' ChgCalFunction.TrnCustTypeBType
                    crRtnCharges = MyChgCalc.TrnChgForBaseTypeOnly(dblAcNo, lgBranchId, strRtnGLCode, 801, crTrnAmount, vTrnDate, dblRtnAcno)
                Case 6
                    crRtnCharges = MyChgCalc.TrnChgForFlat(dblAcNo, lgBranchId, strRtnGLCode, 801, vTrnDate, dblRtnAcno, 0, "", "")
                Case 7
                    '*** Some error
                    ErrorStr = MyChgCalc.ErrorStr
                    crRtnCharges = 0
            End Select
            MyChgCalc = Nothing
            Return crRtnCharges
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getFundsSweepChgs", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Looks up a bConstituentDDChq instrument by this voucher's ChequeNumber. It then inserts a
    ''' special-transaction row with status 1, keyed by this voucher's TrnAuto, TrnDate, BranchCode
    ''' and ScrollID, and records whether the instrument was found.
    ''' </summary>
    Private Function UpdateTrnSplForConstBankDDChq() As Boolean
        Dim myObj As bConstituentDDChq

        Try
            myObj = New bConstituentDDChq
            myObj = New bConstituentDDChq
            If myObj.GetRecordByInstrumentNumber(Me.ChequeNumber) Then
                MySplTrnObj = New bTrnSpl
                With MySplTrnObj
                    .TrnNo = TrnAuto
                    .TrnDate = TrnDate
                    .BranchCode = BranchCode
                    .ScrollID = ScrollID

                    ' Particulars hold four fields separated by Chr(28): "1", the lookup outcome,
                    ' the instrument amount and this voucher's amount. For example, an instrument
                    ' of 5000 against a voucher of 4800 gives 1, Found, 5000, 4800.
                    .Particulars = "1" & Chr(28) & "Found" & Chr(28) & myObj.InstrumentAmount & Chr(28) & Me.Amount

                    .Status = 1
                End With
            Else
                MySplTrnObj = New bTrnSpl
                With MySplTrnObj
                    .TrnNo = TrnAuto
                    .TrnDate = TrnDate
                    .BranchCode = BranchCode
                    .ScrollID = ScrollID

                    ' When no instrument matches, the outcome field is NotFound and the instrument
                    ' amount is written as 0.
                    .Particulars = "1" & Chr(28) & "NotFound" & Chr(28) & 0 & Chr(28) & Me.Amount

                    .Status = 1
                End With
            End If
            ' MySplTrnObj is replaced by a new object on each call, so nothing from an earlier
            ' special record carries over into this insert.
            MySplTrnObj.InsertUpdateRecord(DataUpdateEnum.Insert)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateTrnSplForConstBankDDChq", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Posts or corrects the TDS credit for an other-payment voucher, using this instance. With
    ''' IsUpdateForCorrection False, it turns the current voucher into a new system-generated
    ''' TransferCredit to the account named by the bOthPayGLPLMaster record for pAcno. With True, it
    ''' reloads voucher pTaxVchAuto for the current BranchCode and TrnDate and rewrites only its
    ''' Amount. Only the insert path sets a True result or raises an event.
    ''' </summary>
    Private Function PostOthPayTDSVoucher(ByVal pAcno As Double, ByVal pTDSAmount As Decimal, Optional ByRef IsUpdateForCorrection As Boolean = False, Optional ByRef pTaxVchAuto As Integer = 0) As Boolean

        Dim objOtherPayVch As bOthPayGLPLMaster
        Dim dblTDSAcno As Double
        Try
            objOtherPayVch = New bOthPayGLPLMaster
            'Fetch the TDS AC No
            If objOtherPayVch.GetRecord(pAcno) Then
                dblTDSAcno = objOtherPayVch.AcNoForCredit
            End If
            If IsUpdateForCorrection Then
                If Me.GetRecord(BranchCode, TrnDate, pTaxVchAuto, Nothing, Nothing) Then
                    Me.Amount = pTDSAmount
                    If Me.InsertUpdateRecord(DataUpdateEnum.Update) Then
                    End If
                End If
            Else
                ' These resets clear the cheque, cashier, correction, deposit and passbook details
                ' left from the voucher this instance last held, so the TDS credit does not
                ' inherit them. BranchCode, TrnDate and ScrollID are not touched and carry over.
                Me.TrnAuto = 0
                Me.AdviceFlag = 0
                Me.CashierAuto = 0
                Me.CashierOption = 0
                Me.ChequeAlpha = ""
                Me.ChequeDate = System.DBNull.Value
                Me.ChequeNumber = 0
                Me.CorrectionAuthoriser = 0
                Me.CorrectionInd = 0
                Me.CorrectionNode = 0
                Me.CorrectionOperator = 0
                Me.DenominationFlag = 1
                Me.DepositNumber = 0
                Me.LedgerNumber = 0
                Me.LoanAdjIndicator = 0
                Me.PrintedInPassBook = 0
                Me.TDBatchNumber = 0
                Me.TokenID = 0
                Me.ValueDate = System.DBNull.Value

                Me.AcNo = dblTDSAcno
                Me.Amount = pTDSAmount
                Me.Particulars = GetBusinessMessage(BusinessResource.TransResource, "Trn0413")
                Me.VoucherType = VoucherTypesEnum.TransferVoucher
                Me.VoucherTakenFrom = ModuleTypesEnum.OtherPayment
                Me.TrnProcessType = TransProcessEnum.Cheque_Clearing
                Me.Status = 0
                Me.CrDr = TransactionNatureEnum.TransferCredit
                Me.DenominationFlag = 1
                Me.SystemGenerated = 1
                Me.TrnProcessType = TransProcessEnum.Normal
                If Me.InsertUpdateRecord(DataUpdateEnum.Insert) = False Then
                    PostOthPayTDSVoucher = False
                    Exit Function
                Else
                    PostOthPayTDSVoucher = True
                    ' strEventMsg is appended to rather than replaced, so the raised message also
                    ' carries any text gathered earlier on this instance.
                    strEventMsg = strEventMsg & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0414"), Me.TrnAuto)
                    RaiseEvent NotifyEventMsg(strEventMsg)
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostOthPayTDSVoucher", g_modName)
        Finally
            objOtherPayVch = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Completes an offline-entered voucher. It loads record RecordNo for the branch's current
    ''' working date and accepts it only if it is unauthorised and still marked
    ''' Offline_DataEntry_PostPending. It then flips the record to Online_DataEntry_PostDone, saves
    ''' it, and runs the follow-on deposit and loan updates for its voucher type and nature.
    ''' </summary>
    Public Function UpdateOffLineTransaction(ByVal BranchID As Int32, ByVal RecordNo As Int32) As Boolean
        Dim blnUpdated As Boolean
        Dim WorkingDate As Object
        Try
            ErrorStr = ""
            WorkingDate = FetchWorkingDate(BranchID)
            ' A DBNull working date makes the function exit at once with its default False and no
            ' message.
            If IsDBNull(WorkingDate) Then
                Exit Function
            End If
            ' PostOffLine is True only around the update and the follow-on postings below. On the
            ' normal path it is set back to False before the function returns.
            PostOffLine = False
            blnUpdated = Me.GetRecord(BranchID, WorkingDate, RecordNo, Nothing, Nothing)
            If blnUpdated = False Then
                UpdateOffLineTransaction = False
            ElseIf mvarStatus = StatusEnum.Authorised Then
                UpdateOffLineTransaction = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0223") & "|"
            ElseIf mvarOffLineInd = OffLineIndEnum.Online_DataEntry_PostDone Then
                UpdateOffLineTransaction = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0415") & "|"
            ElseIf mvarOffLineInd <> OffLineIndEnum.Offline_DataEntry_PostPending Then
                UpdateOffLineTransaction = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0416") & "|"
            Else
                If ChequeBook Is Nothing Then
                    ChequeBook = New bChequeBook
                End If
                mvarOffLineInd = OffLineIndEnum.Online_DataEntry_PostDone
                PostOffLine = True
                blnUpdated = Me.InsertUpdateRecord(DataUpdateEnum.Update)
                If blnUpdated = False Then
                    UpdateOffLineTransaction = False
                Else
                    If mvarVoucherType = VoucherTypesEnum.Deposit_Voucher Then
                        SaveDepositTransaction(0, False, 0)
                    End If

                    ' Credit and debit natures are routed the same way. On loan accounts, a
                    ' Loan_Amout_withdrawal_Reversal goes to UpdateLoanReversalTransactions and
                    ' any other type goes to UpdateLoanTranasaction. Non-loan accounts, and
                    ' natures not listed in either case, get no loan follow-on.
                    Select Case CrDr
                        Case TransactionNatureEnum.CashCredit, TransactionNatureEnum.TransferCredit
                            If myAccount.BaseType = BaseTypeEnum.LoanAccounts And TrnType <> TransactionTypeEnum.Loan_Amout_withdrawal_Reversal Then
                                UpdateLoanTranasaction()
                            End If
                            If myAccount.BaseType = BaseTypeEnum.LoanAccounts And TrnType = TransactionTypeEnum.Loan_Amout_withdrawal_Reversal Then
                                UpdateLoanReversalTransactions()
                            End If
                        Case TransactionNatureEnum.CashDebit, TransactionNatureEnum.ClearingDebit, TransactionNatureEnum.TransferDebit
                            If myAccount.BaseType = BaseTypeEnum.LoanAccounts And TrnType <> TransactionTypeEnum.Loan_Amout_withdrawal_Reversal Then
                                UpdateLoanTranasaction()
                            End If
                            If myAccount.BaseType = BaseTypeEnum.LoanAccounts And TrnType = TransactionTypeEnum.Loan_Amout_withdrawal_Reversal Then
                                UpdateLoanReversalTransactions()
                            End If
                    End Select

                    UpdateOffLineTransaction = True
                End If
            End If
            PostOffLine = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateOffLineTransaction", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Compares the city of the originating branch with the city of the branch taken from the first
    ''' four digits of the account number; for example, account 123456789 maps to branch 1234. If
    ''' both cities match, the function keeps its default False.
    ''' </summary>
    Private Function IsTrnOfOtherCity(ByVal pAcno As Int64, ByVal pBranchId As Int32) As Boolean
        Dim oriBrnCity As Int16
        Dim accountBrnCity As Int16

        Try
            oriBrnCity = CShort(getBranchCityId(pBranchId))
            accountBrnCity = CShort(getBranchCityId(Val(Mid(CStr(pAcno), 1, 4))))

            If oriBrnCity <> accountBrnCity Then
                IsTrnOfOtherCity = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsTrnOfOtherCity", g_modName)
        End Try
    End Function


End Class
