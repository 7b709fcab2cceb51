' Posts day-end accounting vouchers for inter-branch balances and for realized and unrealized
' forex gains and losses, and passes two forex queue steps straight through to the dFriTrans data
' layer. Each voucher leg is posted by filling the shared transaction fields (BranchCode, Acno,
' TrnType, CreditDebit, Amount, Particulars, FriTrnID) and then calling DailyTransaction. Legs
' come in pairs: after the first call only Acno and CreditDebit are changed before the second
' call, so branch, type, amount and narration carry over from the first. Exceptions are not
' returned as False but rethrown through LANVOVEXError with the method name and g_modName.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSResp
Imports Solroza.Banking.CBS.Enums
Partial Public Class bFriTrans
    Inherits BusinessCommon

    ''' <summary>
    ''' For each branch row from GetHOBranchAcccountList, reads the inter-branch balances and posts
    ''' a balancing pair between the branch's HO account and its hoacforinterbranch account. Unless
    ''' GetBankNature is 12, 19 or 15, it also posts a mirror pair in the head-office branch between
    ''' the branch's BranchGLAcNo and the head office's BranchGLAcNo.
    ''' </summary>
    Public Function GenerateInterBranchTransactionInHOAtDayEnd() As Boolean
        Dim FriTrans As dFriTrans
        Dim resp As Boolean
        Dim dt, dt1, dtHOAcNumber As DataTable
        Try
            FriTrans = New dFriTrans
            ' If GetHOAccount returns no rows, nothing is posted and the method still returns
            ' True. Otherwise its first row supplies the head-office branch code and GL account
            ' for every mirror pair.
            dtHOAcNumber = FriTrans.GetHOAccount
            If dtHOAcNumber.Rows.Count > 0 Then
                dt = FriTrans.GetHOBranchAcccountList()
                For Each dr As DataRow In dt.Rows
                    dt1 = Nothing
                    dt1 = New DataTable
                    dt1 = FriTrans.GetBalanceForInterBranchVoucher(dr("HOAccountnumber"), dr("BranchCode"))
                    For Each dr1 As DataRow In dt1.Rows
                        ' FriTrnID is reset to 0 for every balance row, so each row's legs start
                        ' from the same value.
                        FriTrnID = 0
                        ' Concatenating with "" turns a DBNull balance into an empty string, which
                        ' Val reads as 0, so null balances are skipped like zero ones.
                        If Val(dr1("Balance") & "") <> 0 Then
                            ' The sign of the balance sets the direction. For 1500.5, the HO
                            ' account is credited 1500.50 and hoacforinterbranch is debited. For
                            ' -200, the negative branch below credits hoacforinterbranch 200.00
                            ' and debits the HO account.
                            If Val(dr1("Balance") & "") > 0 Then
                                BranchCode = dr("BranchCode")
                                Acno = dr("HOAccountnumber")
                                TrnType = 3
                                CreditDebit = EnumClass.TransactionNatureEnum.Credit
                                ' Format rounds to two decimals, so 1234.567 is posted as 1234.57.
                                Amount = Format(dr1("Balance"), "0.00")
                                Particulars = "Inter Branch GL A/c " & dr("HOAccountnumber") & " Transfer to " & dr("hoacforinterbranch") & " For Branch " & BranchCode
                                DailyTransaction()
                                Acno = dr("hoacforinterbranch")
                                CreditDebit = EnumClass.TransactionNatureEnum.Debit
                                ' The debit leg reuses BranchCode, TrnType, Amount and Particulars
                                ' set for the credit leg just above.
                                DailyTransaction()
                                ' The mirror pair switches BranchCode to the head-office branch,
                                ' so its narration names that branch rather than the branch being
                                ' settled.
                                If Not (GetBankNature = 12) And Not (GetBankNature = 19) And Not (GetBankNature = 15) Then
                                    BranchCode = dtHOAcNumber.Rows(0)("BranchCode")
                                    Acno = dr("BranchGLAcNo")
                                    TrnType = 3
                                    CreditDebit = EnumClass.TransactionNatureEnum.Credit
                                    Amount = Format(dr1("Balance"), "0.00")
                                    Particulars = "Inter Branch GL A/c " & dr("BranchGLAcNo") & " Transfer to " & dtHOAcNumber.Rows(0)("BranchGLAcNo") & " For Branch " & BranchCode
                                    DailyTransaction()
                                    Acno = dtHOAcNumber.Rows(0)("BranchGLAcNo")
                                    CreditDebit = EnumClass.TransactionNatureEnum.Debit
                                    DailyTransaction()
                                End If
                            Else
                                ' Mirrors the positive case with credit and debit swapped.
                                ' Math.Abs keeps the posted amount positive.
                                BranchCode = dr("BranchCode")
                                Acno = dr("Hoacforinterbranch")
                                TrnType = 3
                                CreditDebit = EnumClass.TransactionNatureEnum.Credit
                                Amount = Format(Math.Abs(dr1("Balance")), "0.00")
                                Particulars = "Inter Branch GL A/c " & dr("Hoacforinterbranch") & " Transfer to " & dr("HOAccountnumber") & " For Branch " & BranchCode
                                DailyTransaction()
                                Acno = dr("HOAccountnumber")
                                CreditDebit = EnumClass.TransactionNatureEnum.Debit
                                DailyTransaction()
                                ' Same bank-nature exclusion as the positive case. Here the
                                ' head-office BranchGLAcNo is credited and the branch's
                                ' BranchGLAcNo is debited.
                                If Not (GetBankNature = 12) And Not (GetBankNature = 19) And Not (GetBankNature = 15) Then
                                    BranchCode = dtHOAcNumber.Rows(0)("BranchCode")
                                    Acno = dtHOAcNumber.Rows(0)("BranchGLAcNo")
                                    TrnType = 3
                                    CreditDebit = EnumClass.TransactionNatureEnum.Credit
                                    Amount = Format(Math.Abs(dr1("Balance")), "0.00")
                                    Particulars = "Inter Branch GL A/c " & dtHOAcNumber.Rows(0)("BranchGLAcNo") & " Transfer to " & dr("BranchGLAcNo") & " For Branch " & BranchCode
                                    DailyTransaction()
                                    Acno = dr("BranchGLAcNo")
                                    CreditDebit = EnumClass.TransactionNatureEnum.Debit
                                    DailyTransaction()
                                End If
                            End If
                        End If
                    Next
                Next
            End If
            ' Failures surface only as exceptions wrapped by LANVOVEXError, never as False.
            resp = True
            Return resp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateInterBranchTransactionInHOAtDayEnd", g_modName)
        Finally
            FriTrans = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever the data layer returns. objErrorMessage is passed ByRef, so any message the
    ''' data layer sets reaches the caller.
    ''' </summary>
    Public Function GetPurcahseSalesQueue(ByVal pWorkingDate As Date, ByRef objErrorMessage As String) As Boolean
        Dim FriTrans As dFriTrans
        Dim resp As Boolean
        Try
            FriTrans = New dFriTrans
            resp = FriTrans.GetPurcahseSalesQueue(pWorkingDate, objErrorMessage)
            Return resp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPurcahseSalesQueue", g_modName)
        Finally
            FriTrans = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pass-through shape as GetPurcahseSalesQueue, calling the data layer's realized
    ''' gain/loss step for the working date.
    ''' </summary>
    Public Function GetRealisedGainLoss(ByVal pWorkingDate As Date, ByRef objErrorMessage As String) As Boolean
        Dim FriTrans As dFriTrans
        Dim resp As Boolean
        Try
            FriTrans = New dFriTrans
            resp = FriTrans.GetRealisedGainLoss(pWorkingDate, objErrorMessage)
            Return resp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRealisedGainLoss", g_modName)
        Finally
            FriTrans = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the unrealized forex balances and logs the row count. Vouchers are posted only when
    ''' pGenVoucher is True; when it is False the method just logs and returns True.
    ''' </summary>
    Public Function GenerateUnRealizedForexVouchers(ByVal pGenVoucher As Boolean) As Boolean
        Dim dt As DataTable
        Dim resp As Boolean = False
        Dim FriTrans As dFriTrans
        Dim BranchMaster As bBranchMaster
        Dim Currency As bCurrency
        Dim Accounts As bAccounts
        Dim BaseCurrency As String
        Dim BaseNostroAccount As Long
        Dim UnRealizedGainPLAC As Long
        Dim UnRealizedLossPLAC As Long
        Dim dr As DataRow
        Dim intBranchCode As Integer
        Try
            FriTrans = New dFriTrans
            SaveFriTransErrorLog("Start UnRealized Gain Loss Voucher")
            dt = FriTrans.GetUnrealizedForexBalance
            SaveFriTransErrorLog("No of Records : " & dt.Rows.Count.ToString)
            If pGenVoucher Then
                If dt Is Nothing Then resp = True : Exit Function
                If dt.Rows.Count = 0 Then resp = True : Exit Function
                ' FriTrnID is set once before the loop, not per row as in the inter-branch method.
                FriTrnID = 0
                'UnRealized Gain Loss Voucher
                BranchMaster = New bBranchMaster
                Currency = New bCurrency
                Accounts = New bAccounts
                For Each dr In dt.Rows
                    ' A null branch code becomes 0, so that row relies on
                    ' BranchMaster.GetRecord(0) succeeding.
                    intBranchCode = IIf(IsDBNull(dr.Item("branchcode")), 0, dr.Item("branchcode"))
                    Dim decBaseBalance As Decimal = dr.Item("basebalance")
                    If decBaseBalance = 0 Then Continue For
                    ' Any failed lookup, blank branch currency or zero account number skips the
                    ' row silently. No error is raised and the return value is unaffected.
                    resp = BranchMaster.GetRecord(intBranchCode)
                    If resp = False Then Continue For
                    BaseCurrency = BranchMaster.CurrencyCode.ToString.Trim
                    If BaseCurrency = "" Then Continue For
                    resp = Currency.GetRecord(BaseCurrency)
                    If resp = False Then Continue For
                    ' Only rows whose branch currency is flagged IsBaseCurrency = 1 are posted.
                    ' The nostro, gain and loss accounts must all be non-zero and found by
                    ' GetOnlyAccountsRecord, which is used here only as an existence check.
                    If Currency.IsBaseCurrency = 1 Then
                        BaseNostroAccount = Currency.NostroGLAcno
                        UnRealizedGainPLAC = Currency.UnRealizedGainPLAC
                        UnRealizedLossPLAC = Currency.UnRealizedLossPLAC
                        If BaseNostroAccount = 0 Or UnRealizedGainPLAC = 0 Or UnRealizedLossPLAC = 0 Then Continue For
                        resp = Accounts.GetOnlyAccountsRecord(BaseNostroAccount)
                        If resp = False Then Continue For
                        resp = Accounts.GetOnlyAccountsRecord(UnRealizedGainPLAC)
                        If resp = False Then Continue For
                        resp = Accounts.GetOnlyAccountsRecord(UnRealizedLossPLAC)
                        If resp = False Then Continue For
                        SaveFriTransErrorLog("Start First Voucher")
                        BranchCode = intBranchCode
                        Acno = BaseNostroAccount
                        TrnType = 3
                        ' For a basebalance of 250, the nostro account is credited 250 and the
                        ' gain account debited, both narrated GAIN. For -80, the nostro account is
                        ' debited 80 and the loss account credited, both narrated LOSS.
                        CreditDebit = IIf(decBaseBalance > 0, EnumClass.TransactionNatureEnum.Credit, EnumClass.TransactionNatureEnum.Debit)
                        Amount = Math.Abs(decBaseBalance)
                        Particulars = "FX Unrealized " & IIf(decBaseBalance > 0, " GAIN ", " LOSS ") & " For Branch " & BranchCode
                        DailyTransaction()
                        SaveFriTransErrorLog("Complete First Voucher")
                        SaveFriTransErrorLog("Start Second Voucher")
                        ' The second leg keeps the BranchCode, TrnType and Amount from the first
                        ' leg and only swaps the account and side.
                        Acno = IIf(decBaseBalance > 0, UnRealizedGainPLAC, UnRealizedLossPLAC)
                        CreditDebit = IIf(decBaseBalance > 0, EnumClass.TransactionNatureEnum.Debit, EnumClass.TransactionNatureEnum.Credit)
                        Particulars = "FX Unrealized " & IIf(decBaseBalance > 0, " GAIN ", " LOSS ") & " For Branch " & BranchCode
                        DailyTransaction()
                        SaveFriTransErrorLog("Complete Second Voucher")
                    End If
                Next
            End If
            SaveFriTransErrorLog("Complete UnRealized Gain Loss Voucher")
            ' Returns True even when every row was skipped.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateUnRealizedForexVouchers", g_modName)
        Finally
            FriTrans = Nothing
            ' The business objects exist only if the voucher path reached their creation, hence
            ' the Nothing checks before Dispose.
            If Not BranchMaster Is Nothing Then BranchMaster.Dispose()
            BranchMaster = Nothing
            If Not Currency Is Nothing Then Currency.Dispose()
            Currency = Nothing
            If Not Accounts Is Nothing Then Accounts.Dispose()
            Accounts = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posts one gain/loss voucher pair per non-zero ProfitLoss row returned by
    ''' GetrealizedForexBalance, then records the rows as posted. Rows are flagged either by saving
    ''' the edited table or by running SQL updates on CurrencyPurchase and CurrencySales.
    ''' </summary>
    Public Function GenerateRealizedForexVouchers() As Boolean
        Dim resp As Boolean = False
        Dim dt As DataTable
        Dim FriTrans As dFriTrans
        Dim BranchMaster As bBranchMaster
        Dim Currency As bCurrency
        Dim Accounts As bAccounts
        Dim BaseCurrency As String
        Dim BaseNostroAccount As Long
        Dim RealizedGainPLAC As Long
        Dim RealizedLossPLAC As Long
        Dim dr As DataRow
        Dim intBranchCode As Integer
        Dim strSalesIds As String = ""
        Dim strPurchaseIds As String = ""
        Dim decProfitloss As Decimal
        Dim strSql As String = ""
        Dim vType As Integer = 0
        Dim vParticular As String = ""
        Try
            FriTrans = New dFriTrans
            ' vType is handed to the data call and afterwards only compared with 2. A value of 2
            ' selects the scroll/batch and per-type narration handling below.
            dt = FriTrans.GetrealizedForexBalance(vType)
            If dt Is Nothing Then resp = True : Exit Function
            If dt.Rows.Count = 0 Then resp = True : Exit Function
            ' FriTrnID is set once to 1 for all realized legs, unlike the 0 used by the other
            ' posting methods.
            FriTrnID = 1
            'Realized Gain Loss Voucher
            BranchMaster = New bBranchMaster
            Currency = New bCurrency
            Accounts = New bAccounts
            For Each dr In dt.Rows
                intBranchCode = IIf(IsDBNull(dr.Item("branchcode")), 0, dr.Item("branchcode"))
                decProfitloss = dr.Item("ProfitLoss")
                If decProfitloss = 0 Then Continue For
                ' The same skip rules as the unrealized method apply: failed lookups, a blank
                ' currency, a non-base currency or a zero account number skip the row.
                resp = BranchMaster.GetRecord(intBranchCode)
                If resp = False Then Continue For
                BaseCurrency = BranchMaster.CurrencyCode.ToString.Trim
                If BaseCurrency = "" Then Continue For
                resp = Currency.GetRecord(BaseCurrency)
                If resp = False Then Continue For
                If Currency.IsBaseCurrency = 1 Then
                    BaseNostroAccount = Currency.NostroGLAcno
                    RealizedGainPLAC = Currency.RealizedGainPLAC
                    RealizedLossPLAC = Currency.RealizedLossPLAC
                    If BaseNostroAccount = 0 Or RealizedGainPLAC = 0 Or RealizedLossPLAC = 0 Then Continue For
                    resp = Accounts.GetOnlyAccountsRecord(BaseNostroAccount)
                    If resp = False Then Continue For
                    resp = Accounts.GetOnlyAccountsRecord(RealizedGainPLAC)
                    If resp = False Then Continue For
                    resp = Accounts.GetOnlyAccountsRecord(RealizedLossPLAC)
                    If resp = False Then Continue For
                    If vType = 2 Then
                        ' Non-numeric ScrollId or TDBatchNumber values become 0. These fields are
                        ' set only when vType is 2, so otherwise they keep whatever value they
                        ' already held.
                        ScrollId = IIf(Not IsNumeric(dr.Item("ScrollId")), 0, dr.Item("ScrollId"))
                        FritransBatch = IIf(Not IsNumeric(dr.Item("TDBatchNumber")), 0, dr.Item("TDBatchNumber"))
                    End If
                    BranchCode = intBranchCode
                    Acno = BaseNostroAccount
                    TrnType = 3
                    CreditDebit = IIf(decProfitloss > 0, EnumClass.TransactionNatureEnum.Credit, EnumClass.TransactionNatureEnum.Debit)
                    Amount = Math.Abs(decProfitloss)
                    ' Outside vType 2, the narration ends with the row's Auto reference, e.g. "FX
                    ' Realized  GAIN  For Branch 5 For Ref No : 42".
                    If vType <> 2 Then
                        vParticular = " For Ref No : " & dr.Item("Auto").ToString
                        Particulars = "FX Realized " & IIf(decProfitloss > 0, " GAIN ", " LOSS ") & " For Branch " & BranchCode & vParticular
                    Else
                        If dr.Table.Columns.Contains("FxPolicyType") Then
                            ' For FxPolicyType 2 rows, the Auto id is collected as text into the
                            ' purchase list (Type 1) or the sales list (Type 2), ending with a
                            ' comma. Rows with any other Type are not collected.
                            If IIf(Not IsNumeric(dr.Item("FxPolicyType")), 0, dr.Item("FxPolicyType")) = 2 Then
                                'unrealized 
                                If IIf(Not IsNumeric(dr.Item("Type")), 0, dr.Item("Type")) = 1 Then
                                    vParticular = " For Purchase Ref No : "
                                    If IsNumeric(dr.Item("Auto")) Then strPurchaseIds = strPurchaseIds & CLng(dr.Item("Auto")).ToString & ","
                                ElseIf IIf(Not IsNumeric(dr.Item("Type")), 0, dr.Item("Type")) = 2 Then
                                    vParticular = " For Sales Ref No : "
                                    If IsNumeric(dr.Item("Auto")) Then strSalesIds = strSalesIds & CLng(dr.Item("Auto")).ToString & ","
                                End If
                            Else
                                vParticular += dr.Item("Auto").ToString()
                            End If
                        Else
                            vParticular += dr.Item("Auto").ToString()
                        End If
                        ' FormatNumber adds group separators, which Replace then strips, so an
                        ' amount of 12345.6 appears as 12345.60 and the rate as four decimals. Any
                        ' Type other than 1, including a non-numeric Type read as 0, is labelled
                        ' Sales.
                        Particulars = "FX Realized  " & IIf(decProfitloss > 0, " GAIN ", " LOSS ") & " - Branch : " & BranchCode & " - " & IIf(IIf(Not IsNumeric(dr.Item("Type")), 0, dr.Item("Type")) = 1, "Purchase", "Sales") & " Amount : " & FormatNumber(IIf(Not IsNumeric(dr.Item("Amount")), 0, dr.Item("Amount")), 2).Replace(",", "") & " @ " & FormatNumber(IIf(Not IsNumeric(dr.Item("Rate")), 0, dr.Item("Rate")), 4).Replace(",", "") & " - Base Rate " & IIf(Not IsNumeric(dr.Item("NotRate")), 0, dr.Item("NotRate"))
                    End If
                    DailyTransaction()
                    ' The offsetting leg goes to the gain account when profit is positive and to
                    ' the loss account otherwise, on the side opposite the nostro leg.
                    Acno = IIf(decProfitloss > 0, RealizedGainPLAC, RealizedLossPLAC)
                    CreditDebit = IIf(decProfitloss > 0, EnumClass.TransactionNatureEnum.Debit, EnumClass.TransactionNatureEnum.Credit)
                    DailyTransaction()
                    ' FxPolicyType 2 rows are not marked in the table, because they are flagged
                    ' through the collected id lists instead.
                    If dr.Table.Columns.Contains("FxPolicyType") AndAlso IIf(Not IsNumeric(dr.Item("FxPolicyType")), 0, dr.Item("FxPolicyType")) = 2 Then
                        Continue For
                    End If
                    ' The VoucherPosting flag is set on the in-memory row and is written only if
                    ' UpdateRecordSet runs below.
                    dr.BeginEdit()
                    dr("VoucherPosting") = True
                    dr.EndEdit()
                End If
            Next
            ' The table is named currencysales before it is handed to UpdateRecordSet.
            dt.TableName = "currencysales"
            ' Exactly one of two paths runs. If no ids were collected, the marked table is saved.
            ' If any ids were collected, only the SQL updates run, and rows marked in the table
            ' are not saved.
            If strPurchaseIds.Trim = "" AndAlso strSalesIds.Trim = "" Then
                FriTrans.UpdateRecordSet(dt)
            Else
                If strPurchaseIds.Trim <> "" Then
                    ' Drops the trailing comma, so "12,15," becomes "12,15" and the update reads
                    ' "in (12,15)". The ids came through CLng, so the list holds only whole
                    ' numbers.
                    strPurchaseIds = Left(strPurchaseIds, strPurchaseIds.Length - 1)
                    strSql = "update CurrencyPurchase set VoucherPosting = 1 where auto in (" & strPurchaseIds & ")"
                    FriTrans.UpdateSalesPurchaseVouchFlag(strSql)
                End If

                If strSalesIds.Trim <> "" Then
                    strSalesIds = Left(strSalesIds, strSalesIds.Length - 1)
                    strSql = "update CurrencySales set VoucherPosting = 1 where auto in (" & strSalesIds & ")"
                    FriTrans.UpdateSalesPurchaseVouchFlag(strSql)
                End If
            End If

            ' Returns True once posting and flagging finish, including when rows were skipped.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateRealizedForexVouchers", g_modName)
        Finally
            FriTrans = Nothing
            ' Disposal is guarded because the early exits for a missing or empty table leave these
            ' objects as Nothing.
            If Not BranchMaster Is Nothing Then BranchMaster.Dispose()
            BranchMaster = Nothing
            If Not Currency Is Nothing Then Currency.Dispose()
            Currency = Nothing
            If Not Accounts Is Nothing Then Accounts.Dispose()
            Accounts = Nothing
        End Try
    End Function

End Class
