' Validates and records cash transactions for one branch, and builds the rows for a party
' statement with a running balance, by driving the dDailytransactions data layer and related
' business objects. Most methods share state through inherited instance properties such as AcNo,
' CrDr, VoucherType, TokenID and ErrorStr, which are set here as a side effect before calling
' shared helpers like GetRecord, IsValidAccount, IsValidDebits and InsertUpdateRecord. Validation
' failures are added to ErrorStr as message texts ending in "|", and the method returns False.
' Unexpected exceptions are wrapped by LANVOVEXError with the method name.
' IsValidForMultipleWithDr and UpdateMultipleCashWithDrawal both read MyMultipleCashWithDr, and a
' successful update sets it to Nothing, so validation has to run while the collection is still
' filled.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Looks up the voucher behind a token and decides whether it can still be paid out. The token
    ''' row gives the party account, the cheque number and the transaction auto id, and GetRecord
    ''' then loads the full voucher into this object. Any lookup miss, wrong nature, unauthorised
    ''' voucher, voucher already taken by a cashier or voucher with denominations already set
    ''' returns False with a message in ErrorStr. The ByRef outputs are written before the later
    ''' checks run, so callers get them even when the result is False.
    ''' </summary>
    Public Function GetRecordByTokenId(ByVal iBranchId As Integer, ByVal vTrnDate As Object, ByVal sTokenId As String, Optional ByVal dt As DataTable = Nothing, Optional ByRef dblpartyacno As Double = Nothing, Optional ByRef intChequeNumber As Integer = Nothing) As Boolean

        Dim myDailyTransactions As New dDailytransactions
        Dim dt1 As New DataTable
        Dim myrow As DataRow
        Dim iTrnAuto As Integer = 0
        Dim iScrollId As Integer = 0
        Dim dTotal As Decimal = 0
        ' Starts as True. Each rejection sets it to False and leaves through Exit Function, and
        ' the Finally block still runs on those exits.
        GetRecordByTokenId = True
        Try
            myDailyTransactions = New dDailytransactions
            dt1 = myDailyTransactions.GetRecordByTokenId(iBranchId, vTrnDate, sTokenId, Nothing)
            If dt1.Rows.Count = 0 Then

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0248") & "|"
                GetRecordByTokenId = False
                Exit Function
            Else
                ' DBNull account or cheque values become 0. Option Strict Off lets the Object
                ' result of IIf be converted to Double and Integer without a cast.
                dblpartyacno = IIf(IsDBNull(dt1.Rows(0)("acno")), 0, dt1.Rows(0)("acno"))
                intChequeNumber = IIf(IsDBNull(dt1.Rows(0)("Chequenumber")), 0, dt1.Rows(0)("Chequenumber"))
                iTrnAuto = dt1.Rows(0)("Auto")
                iScrollId = dt1.Rows(0)("ScrollId")
                ' For vouchers from ATM, BC or BB, the batch rows that share this scroll id are
                ' summed into mvarTotalCashForTD. For example, batch amounts of 100 and 250 store
                ' 350. For every other source, mvarTotalCashForTD is not touched here.
                If dt1.Rows(0)("VoucherTakenFrom") = ModuleTypesEnum.ATM Or dt1.Rows(0)("VoucherTakenFrom") = ModuleTypesEnum.BC Or dt1.Rows(0)("VoucherTakenFrom") = ModuleTypesEnum.BB Then
                    dt1 = Nothing
                    dt1 = myDailyTransactions.GetRecordByTokenIdWithBatch(iBranchId, vTrnDate, sTokenId, iScrollId, Nothing)
                    For Each myrow In dt1.Rows()
                        dTotal = dTotal + myrow("Amount")
                    Next
                    mvarTotalCashForTD = dTotal
                End If
                dt1 = Nothing
                ' GetRecord fills CrDr, mvarVoucherType, Authorised, CashierAuto and
                ' DenominationFlag, which the checks below read. The order of those checks sets
                ' which single message the caller sees.
                If Me.GetRecord(iBranchId, vTrnDate, iTrnAuto, Nothing, Nothing) Then
                    ' A nature below Debit is rejected with Trn0249, and the bnException nature
                    ' with Trn0250. Only the remaining natures reach the remittance and
                    ' authorisation checks.
                    If CrDr < TransactionNatureEnum.Debit Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0249") & "|"
                        GetRecordByTokenId = False
                        Exit Function
                    ElseIf CrDr = TransactionNatureEnum.bnException Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0250") & "|"
                        GetRecordByTokenId = False
                        Exit Function
                    End If
                    If mvarVoucherType = VoucherTypesEnum.R Or mvarVoucherType = VoucherTypesEnum.Re Then
                        ' The remittance details are loaded into the caller's dt before the
                        ' authorisation checks run. A voucher that is rejected a moment later has
                        ' still had its remittance data fetched.
                        Call GetRemitDetails(dt)
                    End If

                    ' The checks go in this order: not authorised, then already assigned to a
                    ' cashier (CashierAuto > 0), then denominations already set (DenominationFlag
                    ' = 1). The first one that matches decides the message.
                    If Authorised = 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0251") & "|"
                        GetRecordByTokenId = False
                        Exit Function
                    ElseIf CashierAuto > 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0252") & "|"
                        GetRecordByTokenId = False
                        Exit Function
                    ElseIf DenominationFlag = 1 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0253") & "|"
                        GetRecordByTokenId = False
                        Exit Function
                    End If
                Else
                    ' The token resolved but GetRecord could not load the voucher, so the same
                    ' not-found message as an empty token lookup is used.
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0248") & "|"
                    GetRecordByTokenId = False
                    Exit Function
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByTokenId", g_modName)
        Finally
            myDailyTransactions = Nothing
            dt1 = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Takes a snapshot of the deposit's values before the update, but only for accounts of base
    ''' type 6 that are posted with the interest, TDS or BIW voucher types listed below. Every other
    ''' account or voucher type returns True without writing anything.
    ''' </summary>
    Private Function SaveDepositDetailsBeforeUpdation() As Boolean
        Try
            SaveDepositDetailsBeforeUpdation = True
            If gBaseType(AcNo) = 6 Then
                'For Deposit intrest deposit.
                If VoucherType = VoucherTypesEnum.I Or VoucherType = VoucherTypesEnum.Im Or VoucherType = VoucherTypesEnum.JintTds Or VoucherType = VoucherTypesEnum.CTds Or VoucherType = VoucherTypesEnum.TDTDS Or VoucherType = VoucherTypesEnum.BIWRUDep Or VoucherType = VoucherTypesEnum.BIWLUDep Then
                    ' The result of InsertDepositTransWithOldDepValues becomes the return value,
                    ' so a failed snapshot reports False to the caller.
                    SaveDepositDetailsBeforeUpdation = InsertDepositTransWithOldDepValues()
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveDepositDetailsBeforeUpdation", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the statement rows from the data layer with a prefixed Particulars text and a
    ''' runtimebalance column. crRetOpeningBal is filled ByRef by the data layer and used as the
    ''' starting balance, and the balance carries from row to row in the order the rows are
    ''' returned. For example, an opening balance of 1000 followed by a credit of 200 gives 1200,
    ''' and a following debit of 50 gives 1150.
    ''' </summary>
    Public Function GetListForPartyStatement(ByVal iBranchId As Integer, ByVal dblAcNo As Double, ByVal OptionId As Short, ByRef crRetOpeningBal As Decimal, Optional ByRef FromDate As Object = Nothing, Optional ByRef ToDate As Object = Nothing, Optional ByVal PWantTrnTypr As Integer = 0, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mBankNature As Boolean = False, Optional ByVal pNotDispIntProVch As Integer = 0, Optional ByVal TerminalId As Integer = 0) As DataTable

        Dim myDailyTransactions As New dDailytransactions
        Dim dt As New DataTable
        Dim myrow As DataRow
        Dim dOpnBalance As Decimal
        Dim bnNature As Byte
        ' This runs outside the Try, so a failure here is not wrapped by LANVOVEXError.
        bnNature = GetBankNature()
        Try
            myDailyTransactions = New dDailytransactions
            ' FromDate and ToDate are passed ByRef, so the data layer's values reach the caller.
            dt = myDailyTransactions.GetListForPartyStatement(iBranchId, dblAcNo, OptionId, crRetOpeningBal, FromDate, ToDate, PWantTrnTypr, mShowSecondDate, mBankNature, pNotDispIntProVch, TerminalId)
            dOpnBalance = crRetOpeningBal

            If dt Is Nothing = False Then
                If dt.Rows.Count = 0 Then
                    Return dt
                Else
                    For Each myrow In dt.Rows()

                        ' A DBNull ttype counts as 0, so only rows with ttype 26 take the special
                        ' balance rules below. All other rows take the plain add-credit,
                        ' subtract-debit rule.
                        If (IIf(IsDBNull(myrow("ttype")) = True, 0, myrow("ttype"))) = 26 Then
                            If myrow("crdr") < TransactionNatureEnum.Debit Then
                                If PWantTrnTypr = 1 Then
                                    ' The credit prefix from Trn0254 is placed before the text.
                                    ' When PWantTrnTypr is 1, the TrnType text and a space come
                                    ' next. Left cuts the result to 100 characters.
                                    myrow("Particulars") = Left(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0254") & IIf(IsDBNull(myrow("TrnType")), "", myrow("TrnType")) & " " & myrow("Particulars"), 100)
                                Else
                                    myrow("Particulars") = Left(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0254") & myrow("Particulars"), 100)
                                End If

                                ' For ttype 26 credits, only base type 6 rows add the amount.
                                ' Other base types repeat the previous balance, so the credit does
                                ' not move it.
                                If myrow("basetype") = 6 Then
                                    myrow("runtimebalance") = dOpnBalance + myrow("Amount")
                                Else
                                    myrow("runtimebalance") = dOpnBalance
                                End If
                            Else
                                If PWantTrnTypr = 1 Then
                                    myrow("Particulars") = Left(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0255") & IIf(IsDBNull(myrow("TrnType")), "", myrow("TrnType")) & " " & myrow("Particulars"), 100)
                                Else
                                    myrow("Particulars") = Left(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0255") & myrow("Particulars"), 100)
                                End If

                                If myrow("basetype") = 6 Then
                                    myrow("runtimebalance") = dOpnBalance - myrow("Amount")
                                ElseIf myrow("basetype") = 5 AndAlso bnNature = 14 Then
                                    'Clg A/c --> Manual credit cleared(credit)-> unclear (debit) from dzo clg-> asking for reprint but in loan cleared credit statement not display
                                    If myrow("basetype") = 5 AndAlso myrow("crdr") > 1 Then
                                    Else
                                        myrow("runtimebalance") = dOpnBalance - myrow("Amount")
                                    End If
                                ElseIf myrow("basetype") = 4 AndAlso bnNature = 14 Then
                                    If myrow("basetype") = 4 AndAlso myrow("crdr") > 1 Then
                                    Else
                                        myrow("runtimebalance") = dOpnBalance - myrow("Amount")
                                    End If
                                Else
                                    myrow("runtimebalance") = dOpnBalance
                                End If
                            End If
                        Else
                            If myrow("crdr") < TransactionNatureEnum.Debit Then
                                If PWantTrnTypr = 1 Then
                                    myrow("Particulars") = Left(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0254") & IIf(IsDBNull(myrow("TrnType")), "", myrow("TrnType")) & " " & myrow("Particulars"), 100)
                                Else
                                    myrow("Particulars") = Left(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0254") & myrow("Particulars"), 100)
                                End If

                                myrow("runtimebalance") = dOpnBalance + myrow("Amount")
                            Else
                                If PWantTrnTypr = 1 Then
                                    myrow("Particulars") = Left(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0255") & IIf(IsDBNull(myrow("TrnType")), "", myrow("TrnType")) & " " & myrow("Particulars"), 100)
                                Else
                                    myrow("Particulars") = Left(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0255") & myrow("Particulars"), 100)
                                End If

                                myrow("runtimebalance") = dOpnBalance - myrow("Amount")
                            End If
                        End If

                        ' Whatever the row now holds becomes the base for the next row, so one
                        ' wrong row shifts every balance after it.
                        dOpnBalance = myrow("runtimebalance")
                    Next myrow
                    Return dt
                End If
            Else
                If PWantTrnTypr = 1 Then
                    If Not dt Is Nothing Then
                        If dt.Rows.Count <> 0 Then
                            For Each myrow In dt.Rows()
                                If myrow("crdr") < TransactionNatureEnum.Debit Then
                                    myrow("Particulars") = Left(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0254") & IIf(IsDBNull(myrow("TrnType")), "", myrow("TrnType")) & " " & myrow("Particulars"), 100)
                                ElseIf myrow("crdr") > TransactionNatureEnum.Credit Then
                                    myrow("Particulars") = Left(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0255") & IIf(IsDBNull(myrow("TrnType")), "", myrow("TrnType")) & " " & myrow("Particulars"), 100)
                                End If
                            Next
                        End If
                    End If
                Else
                    If Not dt Is Nothing Then
                        If dt.Rows.Count <> 0 Then
                            For Each myrow In dt.Rows()
                                If myrow("crdr") < TransactionNatureEnum.Debit Then
                                    myrow("Particulars") = Left(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0254") & myrow("Particulars"), 100)
                                ElseIf myrow("crdr") > TransactionNatureEnum.Credit Then
                                    myrow("Particulars") = Left(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0255") & myrow("Particulars"), 100)
                                End If
                            Next myrow
                        End If
                    End If
                End If

                Return dt
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPartyStatement", g_modName)
        Finally
            myDailyTransactions = Nothing
            ' The Return statement has already taken the table reference, so clearing the local dt
            ' here does not empty what the caller receives.
            dt = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Passes the call and its filters straight to the data layer and returns its table, wrapping
    ''' any exception with the method name.
    ''' </summary>
    Public Function WorkingSummary(ByVal iBranchCode As Integer, ByVal UserWise As Boolean, ByVal workingDate As Date, ByVal fromDate As Date, ByVal toDate As Date, Optional ByVal groupNm As String = "", Optional ByVal subGroupNm As String = "") As DataTable

        Dim myDailyTransactions As New dDailytransactions
        Try
            myDailyTransactions = New dDailytransactions
            WorkingSummary = myDailyTransactions.WorkingSummary(iBranchCode, UserWise, workingDate, fromDate, toDate, groupNm, subGroupNm)
            myDailyTransactions = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "WorkingSummary", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Thin pass-through to the data layer's net passing summary for the branch, optionally per
    ''' user.
    ''' </summary>
    Public Function PassingSummaryNet(ByVal iBranchCode As Integer, ByVal UserWise As Boolean) As DataTable

        Dim myDailyTransactions As New dDailytransactions
        Try
            myDailyTransactions = New dDailytransactions
            PassingSummaryNet = myDailyTransactions.PassingSummaryNet(iBranchCode, UserWise)
            myDailyTransactions = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassingSummaryNet", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Pass-through to the data layer. iUserID is handed on ByRef, so any value the data layer
    ''' writes back reaches the caller.
    ''' </summary>
    Public Function PassingSummary(ByVal iBranchCode As Integer, ByRef iUserID As Integer) As DataTable

        Dim myDailyTransactions As New dDailytransactions
        Try
            myDailyTransactions = New dDailytransactions
            Return myDailyTransactions.PassingSummary(iBranchCode, iUserID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassingSummary", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Checks the header of a multiple cash withdrawal before anything is posted. The checks cover
    ''' the branch state, the token, the account and, if given, the cheque. On success it also fills
    ''' MAcName in MyMultipleCashWithDr.MyCashInfo and then clears the working properties it set. It
    ''' returns False with ErrorStr filled at the first failed check.
    ''' </summary>
    Public Function IsValidForMultipleWithDr() As Boolean
        Dim bRetByte As Boolean
        Dim strMsg As String = ""

        Try
            IsValidForMultipleWithDr = True

            ' VoucherType, VoucherTakenFrom and CrDr are set before any check, because
            ' IsValidAccount and IsValidDebits read them from the object.
            VoucherType = VoucherTypesEnum.Deposit_Voucher 'its required in checking validity of entered ac no is in BaseType
            'Its Compulary...used in finding BaseFlag
            VoucherTakenFrom = ModuleTypesEnum.Ledger
            'Transaction Nature Must have to set in object..
            CrDr = TransactionNatureEnum.Debit

            ' ErrorStr is cleared here, so messages left from earlier calls do not show up with
            ' this validation's messages.
            ErrorStr = ""

            BranchMaster = New bBranchMaster
            With BranchMaster
                ' The branch must exist, must not be system-locked and must not be in maintenance
                ' mode. Each case has its own message.
                bRetByte = .GetRecord(MyMultipleCashWithDr.MyCashInfo.MBranchCode)
                If bRetByte = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0014") & "|"
                    IsValidForMultipleWithDr = False
                    Exit Function
                ElseIf .SystemLock <> 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0015") & "|"
                    IsValidForMultipleWithDr = False
                    Exit Function
                ElseIf .MaintainanceMode <> 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0016") & "|"
                    IsValidForMultipleWithDr = False
                    Exit Function
                End If
            End With
            ' An empty token replaces ErrorStr instead of adding to it. Since ErrorStr was just
            ' cleared and only the branch checks come before this, nothing useful is lost.
            If TokenID = "" Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0098") & "|"
                IsValidForMultipleWithDr = False
                Exit Function
            End If
            'Checking validity of Token
            If TokenID <> "" Then
                ' strMsg is an empty string rather than Nothing, so IsValidTokenForTrn writes its
                ' message into it, and that message is added to ErrorStr.
                If Not IsValidTokenForTrn(MyMultipleCashWithDr.MyCashInfo.MBranchCode, TokenID, strMsg) Then
                    ErrorStr = ErrorStr & strMsg & "|"
                    IsValidForMultipleWithDr = False
                    Exit Function
                End If
            End If

            ' AcNo, BranchCode and TrnDate must be set before IsValidAccount, which checks the
            ' account for the branch's working date and loads myAccount.
            AcNo = MyMultipleCashWithDr.MyCashInfo.MAcno
            BranchCode = MyMultipleCashWithDr.MyCashInfo.MBranchCode

            TrnDate = FetchWorkingDate(MyMultipleCashWithDr.MyCashInfo.MBranchCode)

            If Not IsValidAccount() Then
                IsValidForMultipleWithDr = False
                Exit Function
            End If

            'Multiple Cash Withdraw only used in cliring and sysdrawing so its used for cash contending or
            'just taking cash or sysdrawing account to issue payment tokens
            MyMultipleCashWithDr.MyCashInfo.MAcName = Trim(myAccount.Name)

            ' Base type 6 accounts are not allowed for multiple withdrawals and are rejected with
            ' Trn0256.
            If myAccount.BaseType = 6 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0256") & "|"
                IsValidForMultipleWithDr = False
                Exit Function
            End If

            'Checking validity of cheque in case of clearing
            If MyMultipleCashWithDr.MyCashInfo.MCheqNo > 0 Then
                ChequeDate = MyMultipleCashWithDr.MyCashInfo.MCheqDate
                ChequeNumber = MyMultipleCashWithDr.MyCashInfo.MCheqNo
                If Not IsValidDebits() Then
                    IsValidForMultipleWithDr = False
                    Exit Function
                End If
            End If

            ' The working properties are reset only on the success path. Every early exit above
            ' leaves AcNo, CrDr, VoucherType, TrnDate and the cheque fields as they were set
            ' during the checks.
            BranchMaster = Nothing
            AcNo = 0
            ChequeDate = System.DBNull.Value
            ChequeNumber = 0
            CrDr = 0
            VoucherType = 0
            VoucherTakenFrom = 0
            TrnDate = System.DBNull.Value

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForMultipleWithDr", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Purpose : Updating record in dailytransaction
    ''' </summary>
    Public Function UpdateMultipleCashWithDrawal(Optional ByRef sRetVoucherNos As String = "") As Boolean
        ' Inserts one debit voucher per entry in MyMultipleCashWithDr. All entries share one token
        ' and one scroll id. It returns False at the first failed insert, and entries already
        ' inserted are not undone here.
        Dim sTmpStr As String
        Dim bTmpByte As Short
        Dim lScrollId As Integer

        Try
            UpdateMultipleCashWithDrawal = True

            sTmpStr = TokenID

            With MyMultipleCashWithDr
                ' A blank sRetVoucherNos is seeded with the Trn0257 header, and each inserted
                ' TrnAuto is then added after it with a "|". For example, three inserts with autos
                ' 501, 502 and 503 give the header followed by 501|502|503|.
                If sRetVoucherNos.Trim = "" Then
                    sRetVoucherNos = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0257") & "|"
                End If

                ' The items are 1-based. With a Count of 0, nothing is inserted and the result
                ' stays True.
                For bTmpByte = 1 To .Count
                    AcNo = .Item(bTmpByte).MAcno
                    TrnType = 18 'For Clearing and Sys draw Cash And Multiple dr payments DrwCd = 18
                    Amount = .Item(bTmpByte).MAmount
                    ' The token captured before the loop is assigned again for every item, so each
                    ' voucher carries the same token whatever the previous insert left in the
                    ' property.
                    TokenID = sTmpStr

                    ' The first insert is left to produce its own ScrollID. Later items reuse the
                    ' value captured after the previous insert, so all vouchers fall under one
                    ' scroll.
                    If bTmpByte > 1 Then
                        'Same scrollId for multiple
                        ScrollID = lScrollId
                    End If
                    BranchCode = .Item(bTmpByte).MBranchCode
                    ChequeDate = .Item(bTmpByte).MCheqDate
                    If .Item(bTmpByte).MCheqNo > 0 Then
                        ChequeNumber = .Item(bTmpByte).MCheqNo
                    Else
                        ChequeNumber = 0
                    End If
                    Particulars = .Item(bTmpByte).MParticulars
                    OperatorID = .Item(bTmpByte).MOpr
                    EntryNode = .Item(bTmpByte).MEntryNode

                    CrDr = TransactionNatureEnum.Debit
                    VoucherType = VoucherTypesEnum.Deposit_Voucher 'If CrDr=Dr them DrwCd should be equal to 18
                    'Its Compulary...used in finding BaseFlag
                    VoucherTakenFrom = ModuleTypesEnum.Ledger
                    ' MultiCashTrn is False only for the first voucher and True for the later
                    ' ones.
                    If bTmpByte = 1 Then
                        MultiCashTrn = False 'first time not added multicash and not multi then
                    Else
                        MultiCashTrn = True 'second time added MultiCash and Multi too
                    End If

                    TrnProcessType = TransProcessEnum.Process
                    ' If an insert fails, ErrorStr is replaced with Trn0258 and the jump to GoExit
                    ' skips the clearing of MyMultipleCashWithDr, so the collection stays filled.
                    If Not InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0258") & "|"
                        UpdateMultipleCashWithDrawal = False
                        GoTo GoExit
                    End If
                    If sRetVoucherNos.Trim <> "" Then
                        sRetVoucherNos = sRetVoucherNos & TrnAuto & "|"
                    End If
                    lScrollId = ScrollID
                    ' TrnAuto is reset after its value has been recorded, so the next item does
                    ' not carry this item's TrnAuto into its insert.
                    TrnAuto = 0
                Next

            End With
            ' The collection is cleared only after every insert has succeeded.
            MyMultipleCashWithDr = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateMultipleCashWithDrawal", g_modName)
        End Try

GoExit:

    End Function

    ''' <summary>
    ''' Purpose:Check Validity of token which has entered for transaction
    ''' </summary>
    Public Function IsValidTokenForTrn(ByVal iBranchId As Integer, ByVal strTokenID As String, Optional ByRef strMsg As Object = Nothing) As Boolean
        ' A token is valid only if it exists for the branch and its status is not NotClosed. The
        ' two failure cases return the messages Trn0099 and Trn0259 through strMsg, but only when
        ' the caller passes a value that is not Nothing.
        Dim myToken As bTokenMaster
        myToken = New bTokenMaster
        Try
            IsValidTokenForTrn = True
            myToken = New bTokenMaster
            If myToken.GetRecord(iBranchId, (strTokenID)) = True Then
                If myToken.Status = TokenStatusEnum.NotClosed Then
                    If Not IsNothing(strMsg) Then
                        strMsg = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0099") & "|"
                    End If
                    IsValidTokenForTrn = False
                    Exit Function
                End If
            Else
                If Not IsNothing(strMsg) Then
                    strMsg = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0259") & "|"
                End If
                IsValidTokenForTrn = False
                Exit Function
            End If
            myToken = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidTokenForTrn", g_modName)
        End Try
    End Function
End Class
