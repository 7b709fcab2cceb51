' Validates accounts and cheques for cashier transactions, looks up whether a cashier number
' already has transactions, and posts utility-charge credit vouchers. The account check works on
' MyMultipleCash.MyCashInfo and the cheque checks on MyDailyTrn. Each check keeps going or stops
' early, but all of them report problems by appending resource messages, each ending in "|", to an
' error string and returning False. IsValidChequeDetails clears ErrorStr first and calls
' IsValidChequeDate only for cheques whose status is not cancelled, available or stop-payment.
' Every method wraps unexpected exceptions with LANVOVEXError and rethrows them.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bCashierTransactions
    Inherits BusinessCommon
    Implements IDisposable

#Region "ObjectStates"
    ''' <summary>
    ''' Always reports success without touching any state.
    ''' </summary>
    Public Function SaveAll() As Boolean
        Return True
    End Function

#End Region
#Region "Helper Functions"

    ''' <summary>
    ''' Returns False and leaves pipe-separated reasons in MErrorStr when the account on
    ''' MyMultipleCash.MyCashInfo cannot take a multiple deposit; on success it also fills MAcName
    ''' with the trimmed account name.
    ''' </summary>
    Public Function IsValidAcForMultiDep() As Boolean

        Const ThisProcedure As String = "IsValidAcForMultiDep"
        Dim LAccounts As bAccounts
        Dim ValidBaseType As Boolean
        Dim bResult As Boolean = True
        Dim mDepNo As Short

        Try

            LAccounts = New bAccounts
            With MyMultipleCash.MyCashInfo
                ' A zero deposit number looks up the account by number alone, and a positive one
                ' looks up that specific deposit.
                mDepNo = .MDepNo
                ' A negative MDepNo runs neither lookup, so ValidBaseType stays False and the
                ' account is reported as not found.
                If mDepNo = 0 Then
                    ValidBaseType = LAccounts.GetRecord(.MAcno)
                ElseIf mDepNo > 0 Then
                    ValidBaseType = LAccounts.GetRecord(.MAcno, mDepNo)
                End If

                ' The checks below do not exit early, so one account can collect several reasons,
                ' for example both "not authorised" and "frozen".
                If ValidBaseType Then

                    .MAcName = Trim(LAccounts.Name)

                    ' Anything other than the Authorised state is rejected, including unauthorised
                    ' records.
                    If LAccounts.Authorised <> AuthorisedEnum.Authorised Then
                        .MErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0146") & "|"
                        'Account is not authorised
                        bResult = False
                    End If

                    Select Case LAccounts.Status
                        Case AccountStatusEnum.Frozen
                            .MErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0004") & "|"
                            'Account has been Frozen
                            bResult = False
                        Case AccountStatusEnum.dormantAccounts
                            .MErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0147") & "|"
                            'Account has been made Dormant
                            bResult = False
                        Case Else
                    End Select

                    ' Pay order, demand draft and loan accounts are all refused for this
                    ' operation.
                    If LAccounts.BaseType = ModuleTypesEnum.PAY_ORDER Then
                        .MErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0148") & "|"
                        'Account is a Pay Order Account so Operation is Rejected
                        bResult = False
                    End If

                    If LAccounts.BaseType = ModuleTypesEnum.Demanddraft Then
                        .MErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0149") & "|"
                        'Account is a Demand Draft Account so Operation is Rejected
                        bResult = False
                    End If
                    If LAccounts.BaseType = ModuleTypesEnum.LoanModule Then
                        bResult = False
                        .MErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0150") & "|"
                        'Account is a Loan Account so Operation is Rejected
                    End If
                Else
                    bResult = False
                    .MErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0151") & "|"
                    'Account Not Found
                End If
            End With 'MyMultipleCash.MyCashInfo
            IsValidAcForMultiDep = bResult
            Exit Function
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, ThisProcedure, gModuleName)
        Finally
            LAccounts = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Delegates the lookup to the data-layer dCashierTransactions for the given branch and cashier
    ''' number.
    ''' </summary>
    Public Function IsTrnExistsInCashierNo(ByVal iBranchId As Integer, ByVal iCashierNo As Integer) As Boolean
        Const ThisProcedure As String = "IsTrnExistsInCashierNo"
        Dim dCashierTrn As dCashierTransactions
        Try
            dCashierTrn = New Solroza.Banking.CBS.CBSData.dCashierTransactions
            IsTrnExistsInCashierNo = dCashierTrn.IsTrnExistsInCashierNo(iBranchId, iCashierNo)
            Exit Function
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "IsTrnExistsInCashierNo", gModuleName)
        Finally
            dCashierTrn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks MyDailyTrn.ChequeDate against the branch's working date and the given validity
    ''' setting, appending reasons to ErrorStr.
    ''' </summary>
    Private Function IsValidChequeDate(ByVal pChequeValidity As Integer) As Boolean

        Const ThisProcedure As String = "IsValidChequeDate"
        Dim TempStr As String = ""
        Dim bResult As Boolean = True
        Try
            ' The working date comes from the branch of the current transaction and is converted
            ' with CDate before the comparison.
            Dim CurrentDate As Object = FetchWorkingDate(MyDailyTrn.BranchCode)
            ' A missing cheque date appends two messages, a literal one and the resource one, and
            ' returns at once without checking the date itself.
            If IsDBNull(MyDailyTrn.ChequeDate) Or IsNothing(MyDailyTrn.ChequeDate) Then
                'Cheque Date can not be left blank
                ErrorStr &= " Cheque Date can not be blank|"
                ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0152") & "|"
                Return False
            End If

            ' When the date fails, the reason text that TempStr holds after IsDateValid is
            ' appended to ErrorStr.
            If Not IsDateValid(MyDailyTrn.ChequeDate, CDate(CurrentDate), TempStr, pChequeValidity) Then
                ErrorStr &= TempStr & "|"
                bResult = False
            End If
            IsValidChequeDate = bResult
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, ThisProcedure, gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Resets ErrorStr and then validates the cheque on MyDailyTrn; a ChequeNumber of 0 means there
    ''' is no cheque, so the result is True.
    ''' </summary>
    Public Function IsValidChequeDetails() As Boolean

        Const ThisProcedure As String = "IsValidChequeDetails"
        Dim MyChequeBook As bChequeBook
        ErrorStr = ""
        Dim bResult As Boolean = True
        Try
            If MyDailyTrn.ChequeNumber <> 0 Then
                MyChequeBook = New bChequeBook
                ' The cheque is looked up by branch, account, number and alpha prefix together.
                If Not MyChequeBook.GetRecordForTransaction(MyDailyTrn.BranchCode, MyDailyTrn.AcNo, _
                    MyDailyTrn.ChequeNumber, MyDailyTrn.ChequeAlpha) Then
                    ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0153") & "|"
                    'Cheque Number Not Defined
                    bResult = False
                    ' Each Exit Function in this method leaves the return value unset, so the
                    ' caller gets False, the default for Boolean.
                    Exit Function
                End If
                ' A cheque already marked as taken by cheque clearing gets two messages and is
                ' rejected before its status is examined.
                If MyChequeBook.Indicator = ChequeBookStatusEnum.IscFrTd Then
                    'Cheque has already been used for transaction through Cheque Clearing
                    bResult = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0154") & "|"
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0155") & "|"
                    Exit Function
                End If
                With MyChequeBook
                    ' Status is read for the cheque's own number on the loaded record; only
                    ' statuses outside the three rejected ones go on to the date check.
                    Select Case MyChequeBook.Status(MyChequeBook.ChequeNumber)
                        'Status Messages to be checked and Displayed
                        Case ChequeBookStatusEnum.Cancelled
                            'Cheque Has Been Already Cancelled
                            ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0156") & "|"
                            bResult = False
                            Exit Function
                        Case ChequeBookStatusEnum.Available
                            'Cheque Has Not been Issued
                            ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0157") & "|"
                            bResult = False
                            Exit Function
                        Case ChequeBookStatusEnum.StopPayment
                            'Stop Payment Has been marked for this Cheque Number
                            ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0158") & "|"
                            bResult = False
                            Exit Function
                        Case Else
                            ' The cheque book's validity setting is passed so the date check can
                            ' apply it.
                            If Not IsValidChequeDate(MyChequeBook.ChequeValidity) Then
                                bResult = False
                            End If
                    End Select
                End With

            End If
            ' Reached only on the no-cheque path or after the date check, so bResult reflects only
            ' the date result here.
            IsValidChequeDetails = bResult
            Exit Function

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, ThisProcedure, gModuleName)
        Finally
            If MyChequeBook IsNot Nothing Then MyChequeBook = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts one unauthorised credit voucher of pAmount to pAcNo for utility charges, dated with
    ''' this object's TrnDate and BranchCode, and references the transaction number pAuto in the
    ''' particulars.
    ''' </summary>
    Private Sub GenerateUtilityPLVoucher(ByVal pAcNo As Long, ByVal pAmount As Double, ByVal pSpr As Integer, ByVal pAuthoNode As Short _
    , ByVal pScrollID As Integer, ByVal pTDBatchNumber As Integer, ByVal pAuto As Integer)
        Const ThisProcedure As String = "GenerateUtilityPLVoucher"
        Dim MyDaily As bDailyTransactions
        Try
            MyDaily = New bDailyTransactions
            With MyDaily
                .TrnDate = TrnDate
                .BranchCode = BranchCode
                .AcNo = pAcNo
                .Amount = pAmount
                .CrDr = TransactionNatureEnum.Credit
                .VoucherTakenFrom = ModuleTypesEnum.DepositModule
                .TrnType = Enums.EnumClass.TransactionTypeEnum.Utility_Charges
                .Particulars = "Utility Charges Voucher Against Trans# " & pAuto
                .VoucherType = VoucherTypesEnum.OTHERSVOUCHER
                .TrnProcessType = TransProcessEnum.Operational
                .Authorised = AuthorisedEnum.UnAuthorised
                .DenominationFlag = DenominationFlagEnum.NotMatched
                .SystemGenerated = YesNoEnum.No
                ' The same pSpr is recorded as both operator and supervisor, and pAuthoNode as
                ' both entry and authorisation node, with both times set to now.
                .OperatorID = pSpr
                .Supervisor = pSpr
                .EntryNode = pAuthoNode
                .EntryTime = System.DateTime.Now
                .AuthorisationNode = pAuthoNode
                .AuthorisationTime = System.DateTime.Now
                .ScrollID = pScrollID
                .TDBatchNumber = pTDBatchNumber
                If .TrnType = TransactionTypeEnum.Cash_Deposit Then .ScrollID = 0
                ' Insert mode adds a new row rather than updating an existing one.
                .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, ThisProcedure, gModuleName)
        Finally
            ' The daily-transaction object is disposed whether or not the insert succeeded.
            If MyDaily IsNot Nothing Then
                MyDaily.Dispose()
                MyDaily = Nothing
            End If
        End Try
    End Sub
#End Region
End Class
