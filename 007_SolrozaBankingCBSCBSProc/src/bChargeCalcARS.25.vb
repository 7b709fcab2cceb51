' Decides whether a daily transaction may have charges posted against it, and averages an account
' balance for the ARS charge calculation. IsValidForChargesNew checks the transaction in a fixed
' order: transaction fields, bank and branch state, then the account record. It appends a
' localized reason to objDaily.ErrorStr and stops at the first failure. It shares the class-level
' BankParamters, BranchMaster and ErrorStr with the rest of the class and calls the two helpers
' for inter-branch rules. GetAvgBalanceARS divides a summed balance by the length of the period.
Imports Solroza.Banking.CBS.Common
Imports Solroza.Banking.CBS.Common.Utilities
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Imports Solroza.Banking.Localization

Partial Public Class bChargeCalcARS
    Inherits BusinessCommon


#Region "Validated the Charge Transaction "

    '16 Feb 2006
    Private Function IsValidForChargesNew(ByRef objDaily As bDailyTransactions, ByVal pPassingLevel As Integer, ByRef pRefIsBalShort As Boolean) As Boolean
        Dim lDt As DataTable
        Dim objchargecalc As dChargeCalc
        Dim mblnSkipBranchStatusCheck As Boolean
        Try
            ' Both message buffers are reset, so only this run's reasons are left. Each failure
            ' appends "reason|" and exits. Most checks therefore leave one reason; the WAN check
            ' leaves two.
            objDaily.ErrorStr = ""
            objDaily.WarningMessages = ""
            IsValidForChargesNew = True
            ' pRefIsBalShort becomes True only at the balance-shortage check near the end. A
            ' caller can use it to tell a shortage apart from other rejections.
            pRefIsBalShort = False
            If objDaily.TrnProcessType = TransProcessEnum.NotSet Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0002") & "|"
                IsValidForChargesNew = False
                Exit Function
            End If

            If objDaily.BranchCode <= 0 Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0003") & "|"
                IsValidForChargesNew = False
                Exit Function
            End If

            If objDaily.AcNo <= 0 Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0004") & "|"
                IsValidForChargesNew = False
                Exit Function
            End If

            ' A zero or negative amount is rejected, because anything below 0.01 fails. For
            ' example, an amount of 0.004 is rejected.
            If CDbl(objDaily.Amount) < 0.01 Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0005") & "|"
                IsValidForChargesNew = False
                Exit Function
            End If

            ' This range test relies on the numeric order of TransactionNatureEnum. Any nature
            ' valued below Credit or above OtherDebit is rejected.
            If objDaily.CrDr < TransactionNatureEnum.Credit Or objDaily.CrDr > TransactionNatureEnum.OtherDebit Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0006") & "|"
                IsValidForChargesNew = False
                Exit Function
            End If

            If objDaily.TrnType = 0 Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0007") & "|"
                IsValidForChargesNew = False
                Exit Function
            End If

            If objDaily.VoucherTakenFrom = ModuleTypesEnum.NotSet Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0008") & "|"
                IsValidForChargesNew = False
                Exit Function
            End If

            If objDaily.VoucherType = VoucherTypesEnum.NotSet Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0009") & "|"
                IsValidForChargesNew = False
                Exit Function
            End If

            ' Bank parameters are loaded the first time only and then reused through the shared
            ' field by later calls.
            If BankParamters Is Nothing Then
                BankParamters = New bBankParameters
                BankParamters.GetRecord()
            End If

            If BankParamters.SystemLock = 1 Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0013") & "|"
                IsValidForChargesNew = False
                Exit Function
            End If

            If BranchMaster Is Nothing Then
                BranchMaster = New bBranchMaster
            End If

            Dim mblnFlag As Boolean
            ' The cached branch record is reloaded only when it is empty or belongs to another
            ' branch. Repeated calls for one branch skip the lookup.
            If BranchMaster.Code = 0 Or BranchMaster.Code <> objDaily.BranchCode Then
                mblnFlag = BranchMaster.GetRecord(objDaily.BranchCode)
            Else
                mblnFlag = True
            End If

            With BranchMaster
                If mblnFlag = False Then
                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0014") & "|"
                    IsValidForChargesNew = False
                    Exit Function
                End If

                If .SystemLock Then
                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0015") & "|"
                    IsValidForChargesNew = False
                    Exit Function
                End If

                If .MaintainanceMode Then
                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0016") & "|"
                    IsValidForChargesNew = False
                    Exit Function
                End If

                ' The transaction date must equal the branch's current working date. A transaction
                ' dated the previous day is rejected.
                If CDate(.WorkingDate) <> CDate(objDaily.TrnDate) Then
                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0017") & "|"
                    IsValidForChargesNew = False
                    Exit Function
                End If

                If .AllowPostingAtBranch = PostingStatusEnum.NotSet Then
                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0018") & "|"
                    IsValidForChargesNew = False
                    Exit Function
                End If

                ' A branch that is online at HO and allowed to post at HO is rejected while its
                ' WAN is disconnected. Both related messages are appended in that case.
                If .HODesignatedStatus = BranchStatusEnum.BankingOnline And _
                .AllowPostingAtHO = PostingStatusEnum.Allow And _
                .WANConnected = WanConnectionEnum.Disconnected Then
                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0019") & "|"
                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0020") & "|"
                    IsValidForChargesNew = False
                    Exit Function
                End If
            End With

            'Account Checks For loan Issue and Loan Receipt
            objchargecalc = New dChargeCalc
            lDt = objchargecalc.GetAccountDetails(objDaily.AcNo)

            If lDt.Rows.Count = 0 Then
                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0021") & "|"
                IsValidForChargesNew = False
                Exit Function
            Else
                With lDt.Rows(0)
                    ' Concatenating with "" turns DBNull column values into empty strings instead
                    ' of failing on assignment.
                    objDaily.DispAcCurrency = lDt.Rows(0)("CurrencyCode") & ""
                    objDaily.DispAcAlpha = lDt.Rows(0)("AcTypeAlpha") & ""
                    objDaily.DispAcName = lDt.Rows(0)("AcName") & ""
                    ' The account's currency overwrites whatever currency the transaction carried.
                    ' Later inter-branch checks use this value.
                    objDaily.CurrencyCode = lDt.Rows(0)("CurrencyCode") & ""

                    If .IsNull("Status") = False Then
                        ' Closed and inoperative accounts are always rejected. Incomplete
                        ' applications are allowed only under the BankNature and
                        ' configured-short-name exceptions checked below.
                        Select Case .Item("Status")
                            Case AccountStatusEnum.AccountClosed
                                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0022") & "|"
                                IsValidForChargesNew = False
                                Exit Function
                            Case AccountStatusEnum.InOperativeAccount
                                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0023") & "|"
                                IsValidForChargesNew = False
                                Exit Function
                            Case AccountStatusEnum.InCompleteApplication
                                If BankParamters.BankNature <> 11 Then
                                    ' The short name comes from application settings; a missing
                                    ' setting becomes "" before the upper-case comparison.
                                    If Not (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "SSBL" Then
                                        objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0658") & "|"
                                        IsValidForChargesNew = False
                                        Exit Function
                                    End If
                                End If
                        End Select
                    End If

                    If (.Item("BaseType") = BaseTypeEnum.LoanAccounts Or .Item("BaseType") = BaseTypeEnum.SundryCreditors) Then
                        ' Comparing with >= covers PVPCredit and every nature valued above it.
                        ' Call-back status then blocks those transactions on loan and
                        ' sundry-creditor accounts.
                        If objDaily.CrDr >= TransactionNatureEnum.PVPCredit Then
                            If .IsNull("CallBackStatus") = False Then
                                If .Item("CallBackStatus") = 1 Then
                                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0025") & "|"
                                    IsValidForChargesNew = False
                                    Exit Function
                                End If
                            End If
                        End If
                    End If


                    ' A null Authorised value skips this check. Only a present value other than
                    ' Authorized rejects.
                    If .IsNull("Authorised") = False Then
                        If .Item("Authorised") <> ApprovalStatusEnum.Authorized Then
                            objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0028") & "|"
                            IsValidForChargesNew = False
                            Exit Function
                        End If
                    End If

                    ' GL accounts skip the owner-branch, processing, customer and authority checks
                    ' below.
                    If .Item("BaseType") <> BaseTypeEnum.GeneralLedgerAccount Then
                        ' A null or zero access flag means the account may be used only from its
                        ' own branch, which gBranchCode derives from the account number.
                        If .IsNull("AllowAccessFromOtherBranch") OrElse .Item("AllowAccessFromOtherBranch") = 0 Then
                            If gBranchCode(objDaily.AcNo) <> objDaily.BranchCode Then
                                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0026") & "|"
                                IsValidForChargesNew = False
                                Exit Function
                            End If
                        End If

                        If .IsNull("ProcessOver") OrElse .Item("ProcessOver") = 0 Then
                            objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0029") & "|"
                            IsValidForChargesNew = False
                            Exit Function
                        End If

                        If .IsNull("CustomerNumber") OrElse .Item("CustomerNumber") = 0 Then
                            objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0339") & "|"
                            IsValidForChargesNew = False
                            Exit Function
                        End If

                        ' The death, NPA and insolvency checks apply only when the authority to
                        ' operate is Others.
                        If .IsNull("AuthorityToOperate") = False Then
                            If .Item("AuthorityToOperate") = AuthorityToOperateEnum.Others Then
                                If .IsNull("Death") = False Then
                                    If .Item("Death") = 1 Then
                                        objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0341") & "|"
                                        IsValidForChargesNew = False
                                        Exit Function
                                    End If
                                End If
                                If objDaily.CrDr >= TransactionNatureEnum.PVPCredit Then
                                    If .IsNull("IsNPA") = False Then
                                        If .Item("IsNPA") = 1 Then
                                            ' VB's And binds tighter than Or, so this reads as
                                            ' (inclination debit with NEFT) or RTGS or
                                            ' cheque-module voucher or (other debit with ARS
                                            ' inward cheque return). Those cases fall into the
                                            ' empty branch and pass. Any other transaction on an
                                            ' NPA account is rejected.
                                            If objDaily.CrDr = TransactionNatureEnum.InclinationDebit And objDaily.VoucherType = VoucherTypesEnum.NEFT Or _
                                                objDaily.VoucherType = VoucherTypesEnum.RTGS Or _
                                                objDaily.VoucherTakenFrom = ModuleTypesEnum.CHequeTransaction Or _
                                                objDaily.CrDr = TransactionNatureEnum.OtherDebit And objDaily.TrnType = TransactionTypeEnum.ARSInwardCHQReturn Then
                                            Else
                                                objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0342") & "|"
                                                IsValidForChargesNew = False
                                                Exit Function
                                            End If
                                        End If
                                    End If
                                    If .IsNull("InSolvent") = False Then
                                        If .Item("InSolvent") = 1 Then
                                            objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0343") & "|"
                                            IsValidForChargesNew = False
                                            Exit Function
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If objDaily.TrnProcessType = TransProcessEnum.Supervisor Then
                        If gBranchCode(objDaily.AcNo) <> objDaily.BranchCode Then
                            If BranchMaster.AllowPostingAtHO <> PostingStatusEnum.Allow Then
                                ' The message is filled with an empty first argument and the
                                ' account's home branch as the second.
                                objDaily.ErrorStr = objDaily.ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0030"), "", gBranchCode(objDaily.AcNo)) & "|"
                                IsValidForChargesNew = False
                                Exit Function
                            End If
                        End If
                    End If

                    ' Non-GL accounts used from another branch need the user's passing level to
                    ' permit inter-branch entry. GL accounts instead follow the operating-branch
                    ' rule in the ElseIf.
                    If .Item("BaseType") <> BaseTypeEnum.GeneralLedgerAccount Then
                        If gBranchCode(objDaily.AcNo) <> objDaily.BranchCode Then
                            If IBEntryAllowedForUser(objDaily.CurrencyCode, objDaily.BranchCode, Supervisor, pPassingLevel, BranchMaster.BranchGrade, objDaily.AcNo) = False Then
                                objDaily.ErrorStr = objDaily.ErrorStr & "Inter Branch Transactions Not Allowed For Login User" & "|"
                                IsValidForChargesNew = False
                                Exit Function
                            End If
                        End If

                    ' A GL account with a non-zero operating branch other than the transaction
                    ' branch needs both its InterBranchAllowed flag and the passing-level
                    ' permission.
                    ElseIf .IsNull("OperatedByBranchCode") = False Then
                        If .Item("OperatedByBranchCode") <> 0 Then
                            If .Item("OperatedByBranchCode") <> objDaily.BranchCode Then
                                If .IsNull("InterBranchAllowed") = True OrElse .Item("InterBranchAllowed") = 0 Then
                                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0463") & "|"
                                    IsValidForChargesNew = False
                                    Exit Function
                                End If
                                If IBEntryAllowedForUser(objDaily.CurrencyCode, objDaily.BranchCode, objDaily.OperatorID, pPassingLevel, BranchMaster.BranchGrade, objDaily.AcNo) = False Then
                                    objDaily.ErrorStr = objDaily.ErrorStr & "Inter Branch Transactions Not Allowed For Login User" & "|"
                                    IsValidForChargesNew = False
                                    Exit Function
                                End If
                            End If
                        End If
                    End If

                    ' Only bank, suspense, loan and sundry-creditor accounts go through the
                    ' offline-branch check. Every other base type skips it.
                    Select Case lDt.Rows(0).Item("BaseType")
                        Case BaseTypeEnum.BankAccounts, _
                             BaseTypeEnum.Suspense, _
                             BaseTypeEnum.LoanAccounts, _
                             BaseTypeEnum.SundryCreditors

                            mblnSkipBranchStatusCheck = False

                        Case Else
                            mblnSkipBranchStatusCheck = True

                    End Select

                    If mblnSkipBranchStatusCheck = False Then
                        If BranchMaster.HODesignatedStatus = BranchStatusEnum.Off_Line Then
                            ' IsValidForOffLine supplies its own failure handling, so no message
                            ' is added here.
                            If objDaily.IsValidForOffLine() = False Then
                                IsValidForChargesNew = False
                                Exit Function
                            End If
                        End If
                    End If


                End With
            End If

            ' This runs outside the With block but still uses row 0. The row count was already
            ' proved non-zero, since an empty table exits earlier.
            If lDt.Rows(0).Item("BaseType") <> BaseTypeEnum.GeneralLedgerAccount Then
                If gBranchCode(objDaily.AcNo) <> objDaily.BranchCode Then
                    ' On failure this helper appends its message to the class's ErrorStr; the
                    ' message is moved to objDaily.ErrorStr, where the other reasons go.
                    Dim lErrLen As Integer = Len(ErrorStr)
                    If CheckInterBrAcExists(objDaily.CurrencyCode, objDaily.BranchCode, gBranchCode(objDaily.AcNo)) = False Then
                        objDaily.ErrorStr = objDaily.ErrorStr & Mid(ErrorStr, lErrLen + 1)
                        ErrorStr = Left(ErrorStr, lErrLen)
                        IsValidForChargesNew = False
                        Exit Function
                    End If

                End If
            End If


            ' For cash, credit and debit natures, clearing vouchers must target sundry creditors
            ' and NEFT vouchers must not. Other voucher types pass here.
            Select Case objDaily.CrDr
                Case TransactionNatureEnum.CASH, TransactionNatureEnum.Credit, TransactionNatureEnum.Debit
                    Select Case objDaily.VoucherType
                        Case VoucherTypesEnum.ClearingVoucher
                            If lDt.Rows(0).Item("BaseType") <> BaseTypeEnum.SundryCreditors Then
                                objDaily.ErrorStr = objDaily.ErrorStr & (GetBusinessMessage(BusinessResource.TransResource, "Trn0127") & "|")
                                IsValidForChargesNew = False
                                Exit Function
                            End If

                        Case VoucherTypesEnum.NEFT
                            If lDt.Rows(0).Item("BaseType") = BaseTypeEnum.SundryCreditors Then
                                objDaily.ErrorStr = objDaily.ErrorStr & (GetBusinessMessage(BusinessResource.TransResource, "Trn0102") & "|")
                                IsValidForChargesNew = False
                                Exit Function

                            End If

                    End Select

                ' This applies to loan accounts whose flag for debits after expiry is null or
                ' zero. A transaction dated after the last instalment date is refused.
                Case TransactionNatureEnum.PVPCredit, TransactionNatureEnum.InclinationDebit, TransactionNatureEnum.OtherDebit
                    ''Restricting the account to debited after instalement expired

                    If lDt.Rows(0).Item("BaseType") = BaseTypeEnum.LoanAccounts AndAlso _
                        (lDt.Rows(0).IsNull("DrAllowedAfterInsExpired") OrElse _
                        lDt.Rows(0).Item("DrAllowedAfterInsExpired") = 0) Then
                        Dim mLimitDetails As String
                        Dim mLastInstDate As Object
                        mLimitDetails = ""
                        mLastInstDate = Nothing
                        Dim linfo As New dLimitAccount


                        ' The limit details come back as one caret-separated string. An empty
                        ' result means no limit record, so the date check is skipped.
                        mLimitDetails = linfo.GetLimitDetailsList(objDaily.AcNo, objDaily.BranchCode, objDaily.TrnDate, False, False, False)
                        If mLimitDetails = "" Then
                        Else
                            Dim lArr() As String
                            lArr = Split(mLimitDetails, "^")

                            'LastInstlmentDate
                            mLastInstDate = lArr(9)

                            If IsDateNull(mLastInstDate) = False Then
                                ' Only a strictly later date fails. A transaction on the last
                                ' instalment date itself is allowed.
                                If CDate(objDaily.TrnDate) > CDate(mLastInstDate) Then
                                    objDaily.ErrorStr = objDaily.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0352") & "|"
                                    IsValidForChargesNew = False
                                    Exit Function
                                End If
                            End If
                        End If

                    End If
            End Select

            ' Bank, suspense and expense accounts get the balance check. Failing it sets the
            ' shortage flag instead of adding a message here.
            If lDt.Rows(0).Item("BaseType") = BaseTypeEnum.BankAccounts Or _
                lDt.Rows(0).Item("BaseType") = BaseTypeEnum.Suspense Or _
                    lDt.Rows(0).Item("BaseType") = BaseTypeEnum.Expense Then
                If objDaily.IsValidForBalanceShort = False Then
                    pRefIsBalShort = True
                    IsValidForChargesNew = False
                    Exit Function
                End If
            End If
            ' Reaching here means every applicable check passed.
            IsValidForChargesNew = True
        Catch ex As Exception
            ' Any exception is wrapped with the method name and module and rethrown. The result is
            ' never silently False on an error.
            Throw LANVOVEXError(ex, "IsValidForChargesNew", gModuleName)
        Finally
            ' Finally also runs after each Exit Function inside Try, so the account table is
            ' cleared and disposed on every path.
            objchargecalc = Nothing
            If Not lDt Is Nothing Then
                lDt.Rows.Clear()
                lDt.Clear()
                lDt.Dispose()
                lDt = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' Looks up the inter-branch permission for a passing level, branch grade and currency. It
    ''' returns True only when a record exists with IBEntryAllowed non-zero. With no matching record
    ''' the function ends without Return, so it yields False.
    ''' </summary>
    Private Function IBEntryAllowedForUser(ByRef pCurrencyCode As String, ByVal pBranchCode As Integer, ByVal pOpr As Integer, ByVal pPasingLevel As Integer, ByVal pBranchGrade As Integer, ByVal pAcNo As Double) As Boolean
        Dim lPassingLevel As bPassingLevel
        Try
            lPassingLevel = New bPassingLevel
            ' A blank currency is filled from the account. Because the parameter is ByRef, a
            ' caller passing objDaily.CurrencyCode gets the filled value copied back.
            If pCurrencyCode Is Nothing OrElse String.IsNullOrEmpty(pCurrencyCode) OrElse pCurrencyCode.Trim = "" Then
                pCurrencyCode = gAcCurrency(pAcNo)
            End If
            ' The levels are narrowed with CShort. A value outside the Short range throws, and the
            ' exception is wrapped below.
            If lPassingLevel.GetRecord(CShort(pPasingLevel), CShort(pBranchGrade), pCurrencyCode) Then
                If lPassingLevel.IBEntryAllowed = 0 Then
                    Return False
                Else
                    Return True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IBEntryAllowedForUser", gModuleName)
        Finally
            lPassingLevel = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Checks that the inter-branch HO accounts exist between the transaction branch and the
    ''' account's home branch. It returns False with a message appended to the class ErrorStr, not
    ''' to objDaily. The caller then moves that message.
    ''' </summary>
    Private Function CheckInterBrAcExists(ByVal pCurrencyCode As String, ByVal pTrnHostBr As Integer, ByVal pAcHostBr As Integer) As Boolean
        Try
            'Checking Branch HO Accounts Exists for InterBranch
            Dim mIntSundriesAcNo, mIntProfitlossAcNo, mIntInOperativeAcNo, mIntOverDueAcNo As Double
            Dim mIntOperatingBranch As Integer
            With New bBranchHOAccounts()
                ' The result starts as True. Only the lookup failure or a zero sundries or
                ' profit-and-loss account number turns it False.
                CheckInterBrAcExists = True

                ' Account numbers come back through ByRef arguments. Only the sundries and
                ' profit-and-loss numbers are checked; the inoperative, overdue and
                ' operating-branch outputs are not used here.
                If .GetBranchHOAccountsForInterBranch(1, pTrnHostBr, pAcHostBr, pCurrencyCode, mIntSundriesAcNo, _
                mIntProfitlossAcNo, mIntInOperativeAcNo, mIntOverDueAcNo, mIntOperatingBranch) = False Then
                    CheckInterBrAcExists = False
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0460"), pCurrencyCode) & "|"
                Else
                    ' Sundries is tested first, so when both numbers are zero only the sundries
                    ' message is appended.
                    If mIntSundriesAcNo = 0 Then
                        CheckInterBrAcExists = False
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0461"), pCurrencyCode, pTrnHostBr) & "|"
                    ElseIf mIntProfitlossAcNo = 0 Then
                        CheckInterBrAcExists = False
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0462"), pCurrencyCode, pAcHostBr) & "|"
                    End If
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckInterBrAcExists", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Turns a summed balance into a per-day average over the period. The sum comes from the data
    ''' layer using the account and the class's temporary table name. The dates only set the
    ''' divisor.
    ''' </summary>
    Public Function GetAvgBalanceARS(ByVal pAcNo As Double, ByVal pStartDate As Object, ByVal pEndDate As Object) As Decimal
        Dim lChrgCalcData As CBSData.dChargeCalc
        Dim mDtable As New DataTable
        Try
            lChrgCalcData = New CBSData.dChargeCalc

            ' CDec converts the returned sum. A DBNull or non-numeric result throws, and the
            ' exception is wrapped and rethrown.
            Dim mAvgBalance As Decimal = CDec(lChrgCalcData.GetAvgBalForAc(pAcNo, mStrTmptable))

            'if enddate is beyond startdate then divide value with days
            If DateDiff(DateInterval.Day, pStartDate, pEndDate) > 0 Then
                ' For example, a sum of 50,000 with the end date ten days after the start gives
                ' 5,000.
                mAvgBalance = mAvgBalance / DateDiff(DateInterval.Day, pStartDate, pEndDate)
            Else
                ' When the end date is on or before the start date, the sum is returned undivided.
                ' This avoids dividing by zero or by a negative count.
                mAvgBalance = mAvgBalance
            End If

            GetAvgBalanceARS = mAvgBalance
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvgBalanceARS", gModuleName)
        Finally
            ' Only the reference is dropped here; the data object is not disposed.
            lChrgCalcData = Nothing
        End Try
    End Function

#End Region

End Class
