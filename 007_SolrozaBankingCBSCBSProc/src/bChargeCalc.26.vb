' Validates whether a daily transaction may be charged and posted, and derives average balances
' for charge calculation. IsValidForChargesNew runs an ordered chain of checks on the
' bDailyTransactions object: request fields, bank and branch setup, the account row from
' dChargeCalc, inter-branch permissions, voucher and nature rules, and balance shortfall. The
' first failing check appends one "|"-terminated message to objDaily.ErrorStr and stops the chain.
' The bank-parameter and branch-master records are cached on the class between calls.
' IBEntryAllowedForUser and CheckInterBrAcExists are helpers for the inter-branch steps, and the
' average-balance functions pass their work to dChargeCalc.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports System.Configuration

Partial Public Class bChargeCalc
    Inherits BusinessCommon


#Region "To Char New"

    ''' <summary>
    ''' Returns True only when every check passes; otherwise returns False with a message in
    ''' objDaily.ErrorStr. The checks run in a fixed order, so the first failure decides the
    ''' message. pRefIsBalShort is reset to False and set True only by the final balance-short
    ''' check, which lets callers tell a shortfall from other rejections. Any exception is wrapped
    ''' and rethrown.
    ''' </summary>
    Private Function IsValidForChargesNew(ByRef objDaily As bDailyTransactions, ByVal pPassingLevel As Integer, ByRef pRefIsBalShort As Boolean) As Boolean
        Dim objData As dChargeCalc
        Dim dtAcDetails As DataTable = Nothing

        Try
            ' Both message strings are cleared first, so the messages appended below belong only
            ' to this call.
            objDaily.ErrorStr = ""
            objDaily.WarningMessages = ""
            Dim lReturn As Boolean = True

            pRefIsBalShort = False
            'Check For Entered TrnProcessType
            If objDaily.TrnProcessType = 0 Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0002") & "|"
                Return False
            End If

            'Check For Entered Branch
            If objDaily.BranchCode <= 0 Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0003") & "|"
                Return False
            End If

            'Check A/c Entered or Not
            If objDaily.AcNo <= 0 Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0004") & "|"
                Return False
            End If

            'Check Transaction Amount
            If objDaily.Amount < 0.01 Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0005") & "|"
                Return False
            End If

            'Check Cr./Dr. for Transaction
            If objDaily.CrDr < 1 Or objDaily.CrDr > 6 Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0006") & "|"
                Return False
            End If

            'Check For Transaction Type
            If objDaily.TrnType = 0 Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0007") & "|"
                Return False
            End If

            'Check For Transaction Taken From
            If objDaily.VoucherTakenFrom = 0 Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0008") & "|"
                Return False
            End If

            'Check For Transacton Type i.e Cash Transfer or Clearing
            If objDaily.VoucherType = 0 Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0009") & "|"
                Return False
            End If

            ' The bank parameters are loaded once and kept on the class, so later calls reuse the
            ' same record without reading it again.
            If BankParamters Is Nothing Then
                BankParamters = New bBankParameters
                BankParamters.GetRecord()
            End If

            'Check System lock Status
            If BankParamters.SystemLock = 1 Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0013") & "|"
                Return False
            End If

            Dim pblnStatus As Boolean

            ' The cached branch record is reloaded only when it is empty (Code 0) or holds a
            ' different branch. A branch switch from 5 to 7 triggers GetRecord(7), while a repeat
            ' call for branch 7 reuses the cache.
            If BranchMaster Is Nothing Then
                BranchMaster = New bBranchMaster
            End If

            If (BranchMaster.Code = 0) Or (BranchMaster.Code <> objDaily.BranchCode) Then
                pblnStatus = BranchMaster.GetRecord(objDaily.BranchCode)
            Else
                pblnStatus = True
            End If

            With BranchMaster
                'Get Branch Setup
                If Not pblnStatus Then
                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0014") & "|"
                    Return False
                End If

                'Check the systemlock status
                If .SystemLock Then
                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0015") & "|"
                    Return False
                End If

                'System Maintainence Mode
                If .MaintainanceMode Then
                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0016") & "|"
                    Return False
                End If

                'Check for Branch working Date
                If CDate(.WorkingDate) <> CDate(objDaily.TrnDate) Then
                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0017") & "|"
                    Return False
                End If

                'Check whether Local branch allow to do transactions or not
                If .AllowPostingAtBranch = PostingStatusEnum.BranchPostingNotAllowed Then
                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0018") & "|"
                    Return False
                End If

                'Check whether HO allow to do transactions or not
                If .HODesignatedStatus = BranchStatusEnum.HeadOffice And .AllowPostingAtHO = PostingStatusEnum.HOPostingAllowed And .WANConnected = WanConnectionEnum.WANNotConnected Then
                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0019") & "|"
                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0020") & "|"
                    Return False
                End If
            End With

            'Check for Entered A/c no Exits or Not
            objData = New dChargeCalc
            ' Account details come from the data layer. Only the first row is used below, and an
            ' empty table means the account does not exist.
            dtAcDetails = objData.GetAccountDetails(objDaily.AcNo)

            If dtAcDetails.Rows.Count = 0 Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0021") & "|"
                Return False
            End If

            With dtAcDetails.Rows(0)

                'Set the Values from Db
                objDaily.DispAcCurrency = dtAcDetails.Rows(0).Item("CurrencyCode") & ""
                objDaily.DispAcAlpha = dtAcDetails.Rows(0).Item("AcTypeAlpha") & ""
                objDaily.DispAcName = dtAcDetails.Rows(0).Item("AcName") & ""
                objDaily.CurrencyCode = dtAcDetails.Rows(0).Item("CurrencyCode") & ""

                'Check Account Status
                If .Item("Status") IsNot DBNull.Value Then
                    ' Closed and transferred accounts are always rejected. A suspense account is
                    ' rejected unless the bank nature is TransferSuspenceAC, or the BankShortName
                    ' setting, upper-cased, matches the value tested here.
                    Select Case .Item("Status")
                        Case AccountStatusEnum.AccountClosed
                            objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0022") & "|"
                            Return False
                        Case AccountStatusEnum.Transfered
                            objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0023") & "|"
                            Return False
                        Case AccountStatusEnum.Suspense
                            If BankParamters.BankNature <> BankNatureEnum.TransferSuspenceAC Then
                                If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "SSBL" Then
                                Else
                                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0658") & "|"
                                    Return False
                                End If
                            End If
                    End Select
                End If

                ' Recurring and term-deposit accounts with CallBackStatus 1 are blocked only for
                ' CrDr 4 to 6. CrDr 1 to 3 skips this check.
                If (.Item("BaseType") = BaseTypeEnum.Recurring Or .Item("BaseType") = BaseTypeEnum.Term_Deposits) And (objDaily.CrDr >= 4) Then
                    If .Item("CallBackStatus") IsNot DBNull.Value Then
                        If .Item("CallBackStatus") = 1 Then
                            objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0025") & "|"
                            Return False
                        End If
                    End If
                End If

                ' Any non-null, non-zero Authorised value blocks the transaction, so only a row
                ' with 0 or null passes.
                If .Item("Authorised") IsNot DBNull.Value Then
                    If .Item("Authorised") <> 0 Then
                        objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0028") & "|"
                        Return False
                    End If

                End If

                ' General-ledger accounts skip the branch ownership, day-over, customer and NPA
                ' checks in this block.
                If .Item("BaseType") <> BaseTypeEnum.GeneralLedgerAccount Then

                    ' When AllowAccessFromOtherBranch is null or 0, the branch from gBranchCode
                    ' for the account must equal the transaction branch.
                    If .Item("AllowAccessFromOtherBranch") Is DBNull.Value OrElse .Item("AllowAccessFromOtherBranch") = 0 Then
                        'Check For A/c belong to Login Branch
                        If gBranchCode(objDaily.AcNo) <> objDaily.BranchCode Then
                            objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0026") & "|"
                            Return False
                        End If
                    End If

                    'Check Day Over 
                    If IsDBNull(.Item("ProcessOver")) OrElse .Item("ProcessOver") = 0 Then
                        objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0029") & "|"
                        Return False
                    End If

                    If .Item("CustomerNumber") Is DBNull.Value OrElse .Item("CustomerNumber") = 0 Then
                        objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0339") & "|"
                        Return False
                    End If

                    ' The death flag is checked for every NPA-authority account. The IsNPA and
                    ' insolvency checks apply only to CrDr 4 to 6.
                    If .Item("AuthorityToOperate") IsNot DBNull.Value Then
                        If .Item("AuthorityToOperate") = AuthorityToOperateEnum.NPA Then

                            If Not .Item("Death") Is DBNull.Value Then
                                If .Item("Death") = 1 Then
                                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0341") & "|"
                                    Return False
                                End If
                            End If

                            If objDaily.CrDr >= 4 Then

                                If .Item("IsNPA") IsNot DBNull.Value Then
                                    If .Item("IsNPA") = 1 Then

                                        ' VB evaluates And before Or here. So the pass cases are:
                                        ' a Debit with a cash voucher; any OTHERSVOUCHER; any
                                        ' agent-originated entry; or a Refund_Debit with TrnType
                                        ' 15. For example, a Credit on an OTHERSVOUCHER passes,
                                        ' while a Debit on a transfer voucher from another module
                                        ' is rejected.
                                        If objDaily.CrDr = TransactionNatureEnum.Debit And objDaily.VoucherType = Enums.EnumClass.VoucherTypesEnum.CashVoucher Or objDaily.VoucherType = Enums.EnumClass.VoucherTypesEnum.OTHERSVOUCHER Or objDaily.VoucherTakenFrom = ModuleTypesEnum.Agent Or (objDaily.CrDr = TransactionNatureEnum.Refund_Debit And objDaily.TrnType = 15) Then
                                        Else
                                            objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0342") & "|"
                                            Return False
                                        End If
                                    End If

                                End If

                                If Not .Item("InSolvent") Is DBNull.Value Then
                                    If .Item("InSolvent") = 1 Then
                                        objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0343") & "|"
                                        Return False
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If

                'Check for Inter Branch Transaction Allowed or not
                If objDaily.TrnProcessType = TransProcessEnum.InterBranch And gBranchCode(objDaily.AcNo) <> objDaily.BranchCode AndAlso BranchMaster.AllowPostingAtHO <> PostingStatusEnum.HOPostingAllowed Then
                    objDaily.ErrorStr = objDaily.ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0030"), "", gBranchCode(objDaily.AcNo)) & "|"
                    Return False
                End If

                'Added to Check IBEntry Allowed Or Not



                If .Item("BaseType") <> BaseTypeEnum.GeneralLedgerAccount Then
                    If gBranchCode(objDaily.AcNo) <> objDaily.BranchCode Then

                        If IBEntryAllowedForUser(objDaily.CurrencyCode, objDaily.BranchCode, Supervisor, pPassingLevel, BranchMaster.BranchGrade, objDaily.AcNo) = False Then
                            objDaily.ErrorStr = objDaily.ErrorStr + "Inter Branch Transactions Not Allowed For Login User" & "|"
                            Return False
                        End If
                    End If
                Else
                    If Not .Item("OperatedByBranchCode") Is DBNull.Value Then
                        If .Item("OperatedByBranchCode") <> 0 Then
                            If .Item("OperatedByBranchCode") = objDaily.BranchCode Then
                                ' Do Nothing
                            Else
                                'Check Operated By Branch Code Interbranch Allowed 
                                If .Item("InterBranchAllowed") Is DBNull.Value OrElse .Item("InterBranchAllowed") = 0 Then
                                    objDaily.ErrorStr = objDaily.ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0463") & "|"
                                    Return False
                                Else
                                    'Check Operator in Operated By Branch
                                    If IBEntryAllowedForUser(objDaily.CurrencyCode, objDaily.BranchCode, objDaily.OperatorID, pPassingLevel, BranchMaster.BranchGrade, objDaily.AcNo) = False Then
                                        objDaily.ErrorStr = objDaily.ErrorStr + "Inter Branch Transactions Not Allowed For Login User" & "|"
                                        Return False
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' For loan, eOD, recurring and term-deposit accounts, the offline validation of
                ' the transaction runs only at a normal branch, not at a head office.
                Select Case .Item("BaseType")
                    Case BaseTypeEnum.LoanAccounts, BaseTypeEnum.eODAccount, BaseTypeEnum.Recurring, BaseTypeEnum.Term_Deposits
                        If BranchMaster.HODesignatedStatus = BranchStatusEnum.Normal_Branch Then
                            If Not objDaily.IsValidForOffLine() Then
                                Return False
                            End If
                        End If
                End Select
            End With

            If dtAcDetails.Rows(0).Item("BaseType") <> BaseTypeEnum.GeneralLedgerAccount Then


                ' A cross-branch non-GL transaction needs inter-branch clearing and HO accounts
                ' between the two branches in the account's currency.
                If gBranchCode(objDaily.AcNo) <> objDaily.BranchCode Then

                    'Check whether interbranch account exists or not

                    Dim lErrLen As Integer = Len(ErrorStr)
                    If Not CheckInterBrAcExists(objDaily.CurrencyCode, objDaily.BranchCode, gBranchCode(objDaily.AcNo)) Then
                        objDaily.ErrorStr = objDaily.ErrorStr & Mid(ErrorStr, lErrLen + 1)
                        ' ErrorStr is cut back to its earlier length, so the class string does not
                        ' keep this transaction's messages.
                        ErrorStr = Left(ErrorStr, lErrLen)
                        Return False
                    End If

                End If

            End If

            Select Case objDaily.CrDr
                Case TransactionNatureEnum.Credit, TransactionNatureEnum.Reversal_Credit, TransactionNatureEnum.Refund_Credit
                    Select Case objDaily.VoucherType
                        ' Credit-side PO vouchers are allowed only on term-deposit accounts, and
                        ' clearing vouchers are refused on term deposits.
                        Case Enums.EnumClass.VoucherTypesEnum.PO
                            If dtAcDetails.Rows(0).Item("BaseType") <> BaseTypeEnum.Term_Deposits Then
                                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0127") & "|"
                                Return False
                            End If
                        Case Enums.EnumClass.VoucherTypesEnum.ClearingCredit, Enums.EnumClass.VoucherTypesEnum.ClearingDebit
                            If dtAcDetails.Rows(0).Item("BaseType") = BaseTypeEnum.Term_Deposits Then
                                objDaily.ErrorStr = objDaily.ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0102") & "|"
                                Return False

                            End If
                    End Select

                Case TransactionNatureEnum.Reversal_Debit, TransactionNatureEnum.Debit, TransactionNatureEnum.Refund_Debit
                    ' For debit-side entries on a recurring account, when DrAllowedAfterInsExpired
                    ' is null or 0, the limit end date must not be earlier than the transaction
                    ' date.
                    If (dtAcDetails.Rows(0).Item("BaseType") = BaseTypeEnum.Recurring) And (dtAcDetails.Rows(0).IsNull("DrAllowedAfterInsExpired") OrElse dtAcDetails.Rows(0).Item("DrAllowedAfterInsExpired") = 0) Then
                        Dim lstrLimitStr As String = ""
                        Dim dtLimitDetails As Object = Nothing
                        Dim lobjLimitAccount As dLimitAccount = New dLimitAccount
                        Dim strDetailsDR As Object

                        lstrLimitStr = lobjLimitAccount.GetLimitDetailsList(objDaily.AcNo, objDaily.BranchCode, objDaily.TrnDate, False, False, False)
                        If lstrLimitStr <> "" Then

                            ' The limit details come back as one "^"-separated string. Index 9,
                            ' the tenth field, is read as a date; an empty string skips the check.
                            strDetailsDR = Split(lstrLimitStr, "^")

                            dtLimitDetails = strDetailsDR(9)

                            If IsDateNull(dtLimitDetails) = False Then
                                ' For example, a limit date field of 31-Mar with a transaction on
                                ' 1-Apr is rejected, while a transaction on 31-Mar passes.
                                If CDate(objDaily.TrnDate) > CDate(dtLimitDetails) Then
                                    objDaily.ErrorStr = objDaily.ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0352") & "|"
                                    Return False
                                End If
                            End If
                        End If
                    End If

            End Select

            ' The balance-short check runs last and only for loan, eOD and term-loan accounts. It
            ' is the only failure that sets pRefIsBalShort.
            If dtAcDetails.Rows(0).Item("BaseType") = BaseTypeEnum.LoanAccounts Or dtAcDetails.Rows(0).Item("BaseType") = BaseTypeEnum.eODAccount Or dtAcDetails.Rows(0).Item("BaseType") = BaseTypeEnum.TermLoanAc Then
                'Check for Balance Short
                If Not objDaily.IsValidForBalanceShort() Then
                    pRefIsBalShort = True
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForChargesNew", gModuleName)
        Finally
            objData = Nothing
            If Not dtAcDetails Is Nothing Then
                dtAcDetails.Rows.Clear()
                dtAcDetails.Clear()
                dtAcDetails.Dispose()
                dtAcDetails = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' Returns True only when a passing-level record is found for the passing level, branch grade
    ''' and currency, and its IBEntryAllowed is non-zero. If no record is found, the function ends
    ''' without a Return and yields the Boolean default, False.
    ''' </summary>
    Private Function IBEntryAllowedForUser(ByRef pCurrencyCode As String, ByVal pBranchCode As Integer, ByVal pOpr As Integer, ByVal pPasingLevel As Integer, ByVal pBranchGrade As Integer, ByVal pAcNo As Double) As Boolean

        Dim objPassingLevel As bPassingLevel
        Try

            objPassingLevel = New bPassingLevel

            ' A blank currency is filled from the account by gAcCurrency. Because the parameter is
            ' ByRef, the caller's currency argument receives this value too.
            If pCurrencyCode Is Nothing OrElse String.IsNullOrEmpty(pCurrencyCode) OrElse pCurrencyCode.Trim = "" Then
                pCurrencyCode = gAcCurrency(pAcNo)
            End If

            If objPassingLevel.GetRecord(pPasingLevel, pBranchGrade, pCurrencyCode) Then
                If objPassingLevel.IBEntryAllowed = 0 Then
                    Return False
                Else
                    Return True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IBEntryAllowedForUser", gModuleName)
        Finally
            objPassingLevel = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Returns False and appends one message to the class's ErrorStr when the inter-branch account
    ''' lookup fails, the clearing account is 0, or the HO account is 0. These are tested in that
    ''' order, so only the first problem is reported.
    ''' </summary>
    Private Function CheckInterBrAcExists(ByVal pCurrencyCode As String, ByVal pTrnHostBr As Integer, ByVal pAcHostBr As Integer) As Boolean

        Dim lBranchHoAccounts As bBranchHOAccounts
        Dim lClgAccount As Double, lHOAccount As Double, lHOSubAccount As Double, lClgSubAccount As Double, lStatus As Integer

        Try
            ' The result starts as True, so it stays True when the lookup succeeds and both
            ' accounts are non-zero.
            CheckInterBrAcExists = True
            lBranchHoAccounts = New bBranchHOAccounts

            ' The lookup is always made at level 1.
            Dim pLevel As Short = 1

            ' The lookup fills the clearing, HO and sub-account values through its arguments. Only
            ' the clearing and HO account numbers are tested below.
            If Not lBranchHoAccounts.GetBranchHOAccountsForInterBranch(pLevel, pTrnHostBr, pAcHostBr, pCurrencyCode, lClgAccount, lHOAccount, lClgSubAccount, lHOSubAccount, lStatus) Then
                CheckInterBrAcExists = False
                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0460"), pCurrencyCode) & "|"

            ElseIf lClgAccount = 0 Then
                CheckInterBrAcExists = False
                ' The clearing-account message names the transaction's branch, while the
                ' HO-account message below names the account's branch.
                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0461"), pCurrencyCode, pTrnHostBr) & "|"
            ElseIf lHOAccount = 0 Then
                CheckInterBrAcExists = False
                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0462"), pCurrencyCode, pAcHostBr) & "|"
            End If

            lBranchHoAccounts = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckInterBrAcExists", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' The value from GetAvgBalForAc is divided by the whole days between the two dates. For
    ''' example, 300000 over a 30-day period gives 10000. If the end date is not after the start
    ''' date, the value is returned undivided, which avoids a division by zero.
    ''' </summary>
    Public Function GetAvgBalanceARS(ByVal pAcNo As Double, ByVal pStartDate As Object, ByVal pEndDate As Object) As Decimal
        Dim objData As dChargeCalc
        Dim lAvgBal As Decimal
        Dim ltAcDetails As New DataTable
        Try
            objData = New dChargeCalc
            ' The dates do not reach the data layer. The figure depends only on the account and
            ' the mStrTmptable member, so that table must already match the period passed in.
            lAvgBal = objData.GetAvgBalForAc(pAcNo, mStrTmptable)

            If DateDiff(DateInterval.Day, pStartDate, pEndDate) > 0 Then
                lAvgBal = Decimal.Divide(lAvgBal, DateDiff(DateInterval.Day, pStartDate, pEndDate))
            Else
                lAvgBal = lAvgBal
            End If

            Return lAvgBal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvgBalanceARS", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the account and dates to the data layer's GetAvgBalForAcBRISAREL. Its result is held
    ''' as a Decimal and returned as a Double.
    ''' </summary>
    Public Function GetAvgBalForAcKUCB(ByVal pAcno As Double, ByVal pStartDate As DateTime, ByVal pEndDate As DateTime) As Double
        Dim objData As dChargeCalc
        Dim lAvgBal As Decimal
        Dim ltAcDetails As New DataTable
        Try
            objData = New dChargeCalc
            lAvgBal = objData.GetAvgBalForAcBRISAREL(pAcno, pStartDate, pEndDate)

            Return lAvgBal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvgBalanceARS", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Plain average of the account's closing balances between the two dates, from the data layer.
    ''' </summary>
    Public Function GetAvgBalForAcBRISAREL(ByVal pAcno As Double, ByVal pStartDate As Date, ByVal pEndDate As Date) As Double
        Try
            ' Errors from the data layer are wrapped with this method's name and rethrown, not
            ' swallowed.
            Return New dChargeCalc().GetAvgBalForAcBRISAREL(pAcno, pStartDate, pEndDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvgBalForAcBRISAREL", gModuleName)
        End Try
    End Function

#End Region


End Class
