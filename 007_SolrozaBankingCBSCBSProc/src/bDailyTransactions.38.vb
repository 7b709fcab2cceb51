' Business-layer part of the daily transactions class. It wraps data-layer reads and updates for
' transaction lists, supervisor marking and particulars changes. It also validates inter-branch
' GL/PL use, passing limits and foreign-currency postings, writes system-generated voucher pairs
' with a tax record, and decides whether a loaded transaction may be passed. Validation helpers do
' not throw on a failed rule: they append pipe-terminated text to the shared ErrorStr,
' WarningMessages, PassingMessages and PassTrnMessages strings and return False. Many methods read
' or overwrite the instance's mvar fields, so they rely on GetRecord, FillProperties or earlier
' property setup having loaded the transaction and its accounts. Data-access exceptions are
' rethrown through LANVOVEXError with the method name.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions
Partial Public Class bDailyTransactions
    Inherits BusinessCommon











    ''' <summary>
    ''' Lists the transactions of one TD batch for viewing, with the scroll and untallied filters
    ''' passed straight to the data layer.
    ''' </summary>
    Public Function GetTransListByTDBatchNoForView(ByVal pBranchCode As Integer, ByVal pTDBatchNo As Integer, ByVal pTrnDate As Object, ByVal pWorkingDate As Object, Optional ByVal pScrollid As Integer = 0, Optional ByVal pUnTallyView As Short = 0) As DataTable

        Dim rsInfo As New DataTable, ds As dDailytransactions
        Try
            ds = New dDailytransactions()

            rsInfo = ds.GetTransListByTDBatchNoForView(pBranchCode, pTDBatchNo, pTrnDate, pWorkingDate, pScrollid, pUnTallyView)

            ' A Nothing result and an empty table are both returned as Nothing, so callers test
            ' for Nothing rather than for a row count.
            If Not (rsInfo Is Nothing) AndAlso rsInfo.Rows.Count <> 0 Then
                Return rsInfo
            End If
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTransListByTDBatchNoForView", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Confirms that head-office accounts exist for a transaction posted at one branch against an
    ''' account hosted at another. The first missing piece is reported, as a currency-formatted
    ''' message appended to ErrorStr, and the result is False.
    ''' </summary>
    Private Function CheckInterBrAcExists(ByVal pCurrencyCode As String, ByVal pTrnHostBr As Integer, ByVal pAcHostBr As Integer) As Boolean
        Dim blnRet, bResult As Boolean, lngGLCode As Double, lngGLCodeR As Double, lngNOSCode As Double, lngNOSCodeR As Double, iHostBranch As Integer
        Dim iType As Short
        Dim bHOBrAcc As bBranchHOAccounts
        Try
            bHOBrAcc = New bBranchHOAccounts()
            blnRet = True

            ' Lookup type 1 is the default; vouchers taken from host-to-host transactions use
            ' lookup type 2 instead.
            iType = 1
            If mvarVoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.H2H_TRANSACTIONS Then
                iType = 2
            End If

            bResult = bHOBrAcc.GetBranchHOAccountsForInterBranch(iType, pTrnHostBr, pAcHostBr,
                                        pCurrencyCode, lngGLCode, lngGLCodeR, lngNOSCode, lngNOSCodeR, iHostBranch)
            ' The checks run in order (lookup failure, zero GL code for the transaction branch,
            ' zero reverse GL code for the account branch), and the ElseIf chain reports only the
            ' first one that fails.
            If Not bResult Then
                blnRet = False
                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0460"), pCurrencyCode) & "|"

            ElseIf lngGLCode = 0 Then
                blnRet = False
                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0461"), pCurrencyCode, pTrnHostBr) & "|"

            ElseIf lngGLCodeR = 0 Then
                blnRet = False
                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0462"), pCurrencyCode, pAcHostBr) & "|"

            End If

            bHOBrAcc = Nothing

            Return blnRet
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckInterBrAcExists", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when the GL/PL account is operated by a non-zero branch that differs from
    ''' the transaction branch and inter-branch posting is allowed; the operating branch is then
    ''' returned through pOutOperatingBrCode. For example, transaction branch 12 with operating
    ''' branch 30 and flag 1 gives True with 30; operating branch 12 or 0 gives False with no
    ''' message.
    ''' </summary>
    Private Function isGLPLInterBranchAc(ByVal pTrnBrCode As Integer, ByVal pAcno As Double, Optional ByRef pOutOperatingBrCode As Integer = 0) As Boolean
        Dim lngResult As Boolean = False
        Dim objGLPL As dGLPL
        Dim rsInfo As DataTable
        Dim lngBranchCode As Integer
        Dim byteIBTransAllowedFlag As Byte
        Try
            objGLPL = New dGLPL()
            rsInfo = objGLPL.getIsGLPLInterBranchAc(pAcno)

            ' With no row for the account, the result stays False and no message is added.
            If rsInfo.Rows.Count > 0 Then
                lngBranchCode = GetIntegerValue(rsInfo.Rows(0)("OperatedByBranchCode"))
                byteIBTransAllowedFlag = CByte(GetShortValue(rsInfo.Rows(0)("InterBranchAllowed")))

                If lngBranchCode = 0 Then
                    Exit Function
                End If
                If lngBranchCode = pTrnBrCode Then
                    Exit Function
                End If

                ' Only the disallowed inter-branch case adds an error; the zero-branch and
                ' same-branch exits return False silently.
                If byteIBTransAllowedFlag = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0463") & "|"
                    Exit Function
                End If
                lngResult = True
                pOutOperatingBrCode = lngBranchCode

            End If
            Return lngResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isGLPLInterBranchAc", g_modName)
        Finally
            objGLPL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Starts from True and turns False only when the account is operated by another branch and
    ''' either inter-branch posting is barred for it or the current user may not make inter-branch
    ''' entries. A missing GL/PL record leaves the result True.
    ''' </summary>
    Private Function isValidGLPLAcForTrans(ByVal pTrnBrCode As Integer, ByVal pAcno As Double, Optional ByRef pOutOperatingBrCode As Integer = 0) As Boolean
        Dim objGLPL As New bGLPL()

        Try
            objGLPL = New bGLPL()
            isValidGLPLAcForTrans = True

            If objGLPL.GetRecord(pAcno, Nothing) Then

                If objGLPL.OperatedByBranchCode <> 0 AndAlso objGLPL.OperatedByBranchCode <> pTrnBrCode Then

                    If objGLPL.InterBranchAllowed = 0 Then
                        isValidGLPLAcForTrans = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0463") & "|"
                    Else

                        If IBEntryAllowedForUser() Then
                            ' Digits five to seven of the account number's text pick the warning.
                            ' For example, 123400156 gives Mid = "001", so Val = 1 and Trn0464 is
                            ' added; any other value adds Trn0465. Either way the account is still
                            ' valid.
                            If Val(Mid(pAcno, 5, 3)) = 1 Then
                                WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0464") & "|"
                            Else
                                WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0465") & "|"
                            End If
                        Else
                            ' This exit happens before the operating branch is returned, so
                            ' pOutOperatingBrCode keeps its incoming value on this path.
                            isValidGLPLAcForTrans = False
                            ErrorStr = ErrorStr & "Inter Branch Transactions Not Allowed For Login User" & "|"
                            Exit Function
                        End If
                        pOutOperatingBrCode = objGLPL.OperatedByBranchCode
                    End If
                End If
            End If
            objGLPL = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidGLPLAcForTrans", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Compares the amount with the GL/PL passing limit that the data layer returns for this user,
    ''' account, currency, nature and inter-branch flag. No return type is declared, so True or
    ''' False comes back as Object.
    ''' </summary>
    Private Function isValidForGLPLPassingLimit(ByVal pAcNo As Long, ByVal pCurrencyCode As String, ByVal pOperatorId As Integer, ByVal pCrDr As Short, _
                                                ByVal pTransAmount As Decimal, ByVal pIsInterbranch As Boolean)
        Dim ds As dGLPLPassingLevels
        Dim decGLPLLimit As Decimal
        Try
            ' For this program id with the BankShortName setting "PB", the limit lookup is
            ' skipped. Appending "" turns a missing setting into an empty string, so the
            ' comparison still works.
            If lngProgid = 79762 And (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "") = "PB" Then Return True
            ds = New dGLPLPassingLevels()

            decGLPLLimit = ds.GetGLPLPassingLimitForUser(pAcNo, pCurrencyCode, pOperatorId, pCrDr, pIsInterbranch)

            ' Only an amount strictly above the limit fails. With a limit of 50000, an amount of
            ' 50000 passes and 50000.01 adds Msg0163 and returns False.
            If pTransAmount > decGLPLLimit Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0163") & "|"
                Return False
            End If

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidForGLPLPassingLimit", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Validates a foreign-currency posting on myAccount using the instance's amount, currency and
    ''' rate fields. Warnings added here never change the result; only the balance-short and
    ''' inter-branch checks can set False.
    ''' </summary>
    Private Function isValidForForex() As Boolean

        Dim curAmount As Decimal
        Try
            isValidForForex = True

            With myAccount
                ' The balance-short check applies only to natures above eFlg_BR on the four
                ' balance-sheet base types. A failure marks the result False but does not stop the
                ' later checks.
                If mvarCrDr > Enums.EnumClass.TransactionNatureEnum.eFlg_BR Then
                    If .BaseType = BalanceSheetEnum.Liability Or _
                            .BaseType = BalanceSheetEnum.Income Or _
                            .BaseType = BalanceSheetEnum.Asset Or _
                            .BaseType = BalanceSheetEnum.Expenditure Then
                        If Not IsValidForBalanceShort() Then
                            isValidForForex = False
                        End If
                    End If
                End If
            End With

            ' Non-asset accounts hosted at another branch need head-office accounts. A failure
            ' exits at once, so the currency-conversion warnings are not added.
            If myAccount.BaseType <> BalanceSheetEnum.Asset Then
                If (gBranchCode(mvarAcNo) <> mvarBranchCode) Then
                    If Not CheckInterBrAcExists(mvarCurrencyCode, mvarBranchCode, CInt(gBranchCode(mvarAcNo))) Then
                        isValidForForex = False
                        Exit Function
                    End If
                End If
            End If


            ' When the transaction currency differs from the account currency, the amount is
            ' converted using the buying or selling rate for this nature and shown to four
            ' decimals as a warning.
            If mvarCurrencyCode <> sAccountCurrency Then

                WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0066") & "|"
                curAmount = GetTransAmtConverToAcCurrency(mvarCurrencyAmount, sAccountCurrency, mvarCurrencyCode, _
                    sAccountCurrency, mvarCurrencyRate, mvarCrDr, mvarCurrencyBuyingRate, mvarCurrencySellingRate)
                WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0067"), Format(curAmount, "0.0000"), Format(mvarCurrencyBuyingRate, "0.0000"), Format(mvarCurrencySellingRate, "0.0000")) & "|"
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidForForex", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Returns the transactions of a branch and date that may be marked by a supervisor, optionally
    ''' filtered by terminal and currency; 0 is always passed as the last data-layer argument. An
    ''' empty result comes back as Nothing.
    ''' </summary>
    Public Function GetValidTransListForSprMarking(ByVal pBranchId As Integer, ByVal pTrnDate As Object, Optional ByVal pTerminalID As Integer = 0, Optional ByVal pCurrencyCode As String = "") As DataTable

        Dim rsInfo As New DataTable, ds As dDailytransactions
        Try
            ds = New dDailytransactions()

            rsInfo = ds.GetValidTransListForSprMarking(pBranchId, pTrnDate, pTerminalID, pCurrencyCode, 0)

            If Not (rsInfo Is Nothing) AndAlso rsInfo.Rows.Count <> 0 Then
                Return rsInfo
            End If
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidTransListForSprMarking", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' The result is whatever the data layer returns. If the loaded voucher is a pay order, its pay
    ''' order record is also given the supervisor and updated, whatever that result was.
    ''' </summary>
    Public Function UpdateSprDetailsForValidTrn(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Dim ds As dDailytransactions
        Try
            ds = New dDailytransactions()
            UpdateSprDetailsForValidTrn = ds.UpdateSprDetailsForValidTrn(pBranchId, pTrnDate, pAutoNo, pSpr, pAuthoNode)
            If VoucherType = Enums.EnumClass.VoucherTypesEnum.PayOrder Then
                PayOrderDetails.Supervisor = pSpr
                PayOrderDetails.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
            End If
            ds = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSprDetailsForValidTrn", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Same as UpdateSprDetailsForValidTrn, but the data layer is also given the TD batch number to
    ''' match.
    ''' </summary>
    Public Function UpdateSprDetailsForValidTrnWithTD(ByVal pBranchId As Integer, ByVal pTrnDate As Object, _
                                                      ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer, _
                                                      ByVal lngTDbatchnumber As Long) As Boolean
        Dim ds As dDailytransactions
        Try
            ds = New dDailytransactions()
            UpdateSprDetailsForValidTrnWithTD = ds.UpdateSprDetailsForValidTrnWithTD(pBranchId, pTrnDate, pAutoNo, pSpr, pAuthoNode, lngTDbatchnumber)
            If VoucherType = Enums.EnumClass.VoucherTypesEnum.PayOrder Then
                PayOrderDetails.Supervisor = pSpr
                PayOrderDetails.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
            End If
            ds = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSprDetailsForValidTrnWithTD", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Loads the transaction by branch, date and auto number. It is refused when no record is
    ''' found, when the supervisor is its own operator, or when the supervisor's passing level is
    ''' numerically greater than the operator's. For example, operator level 2 with supervisor level
    ''' 3 is refused; supervisor level 1 is allowed.
    ''' </summary>
    Public Function IsPassingForValidTrn(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean

        Dim myOprPL As Short, mySprPL As Short
        Dim objUser As New bUsers()
        Try
            IsPassingForValidTrn = True
            If GetRecord(pBranchId, pTrnDate, pAutoNo, Nothing, Nothing) Then
                If OperatorID = pSpr Then
                    IsPassingForValidTrn = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0225") & "|"
                    Exit Function
                End If

                ' OperatorID used below was filled by the GetRecord call above.
                objUser = New bUsers()

                If objUser.GetRecord(OperatorID) Then
                    myOprPL = objUser.PassingLevel
                End If

                ' A user record that is not found leaves that level at 0. A missing supervisor
                ' therefore never exceeds the operator, and a missing operator is exceeded by any
                ' positive supervisor level.
                If objUser.GetRecord(pSpr) Then mySprPL = objUser.PassingLevel

                If mySprPL > myOprPL Then
                    IsPassingForValidTrn = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0302") & "|"  ' Passing Level Down
                    Exit Function
                End If

            Else
                IsPassingForValidTrn = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0222") & "|"
                Exit Function
            End If
            objUser = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsPassingForValidTrn", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Before the particulars are changed, the old and new text, the account and the entry node and
    ''' operator are logged in the particulars change log. The log's auto number is then handed to
    ''' the update so the transaction can refer to its log entry.
    ''' </summary>
    Public Function UpdateParticularsForSpAuto(ByVal pAutoNo As Long, ByVal pTrnDate As Object, ByVal pBranchCode As Long, ByVal pNewParticulars As String, ByVal pNode As Integer, ByVal pOpr As Integer, ByVal pWorkigDate As Date) As Boolean
        Dim ds As dDailytransactions, rs As DataTable, lngID As Integer
        Dim bParCLog As bParticularChangeLog
        Try
            ds = New dDailytransactions()

            rs = ds.GetRecordForView(pBranchCode, pTrnDate, pAutoNo, pWorkigDate)
            ' When the transaction is not found, no log is written and lngID stays 0, but the
            ' update below is still called.
            If Not rs Is Nothing AndAlso rs.Rows.Count > 0 Then

                bParCLog = New bParticularChangeLog()

                bParCLog.TrnAuto = pAutoNo
                bParCLog.BranchCode = pBranchCode
                bParCLog.TrnDate = pTrnDate
                bParCLog.EntryDateTime = Date.Now
                bParCLog.EntryNode = pNode
                bParCLog.EntryOperator = pOpr
                bParCLog.Particulars = rs.Rows(0)("Particulars").ToString
                bParCLog.AcNo = CLng(rs.Rows(0)("AcNo"))
                bParCLog.NewParticulars = pNewParticulars
                bParCLog.InsertUpdateRecord(DataUpdateEnum.Insert)
                lngID = bParCLog.AutoNo
                bParCLog = Nothing
            End If
            UpdateParticularsForSpAuto = ds.UpdateParticularsForSpAuto(pAutoNo, pTrnDate, pBranchCode, pNewParticulars, lngID)

            ds = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateParticularsForSpAuto", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads a transaction through the multi-authorisation query into rsMain and fills the instance
    ''' properties from it. It also flags the instance as valid for cashier correction. With no
    ''' rows, it returns False and leaves the properties as they were.
    ''' </summary>
    Public Function GetMultiAutho(ByVal BranchID As Integer, ByVal TDate As Object, ByVal AutoID As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim bResult As Boolean
        Dim clsds As New dDailytransactions()

        Try
            rsMain = clsds.GetMultiAutho(BranchID, TDate, AutoID, Nothing)

            If rsMain.Rows.Count <> 0 Then
                mvarValidForCashierCorrTrn = True
                FillProperties()
                bResult = True
                Return bResult
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMultiAutho", g_modName)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Writes a system-generated pair of transfer vouchers for the same amount: a credit to pAcno
    ''' and a debit of the TD-interest-payable type to pPayableAcno. It then records a BCTT tax row
    ''' linking the two accounts. This overwrites the instance's transaction fields, so the
    ''' previously loaded transaction's values are lost.
    ''' </summary>
    Private Function GenerateBCTTVouchers(ByVal pIsAuthorised As Boolean, ByVal pAcno As Double, ByVal pTrnDate As Object, _
                                ByVal pCurrencyCode As String, ByVal pAmount As Decimal, ByVal pintOrgCrDr As Integer, _
                                ByVal plgScrollID As Long, ByVal pTDBatchNo As Long, ByVal pParticulars As String, _
                                ByVal pOpr As Long, ByVal pSpr As Long, ByVal pEntryNode As Long, ByVal pAuthoNode As Long, _
                                ByVal plgOrgAutoNo As Double, ByVal pOrgVchType As Integer, ByVal pOrgVchTakenFrom As Integer, _
                                ByVal pPayableAcno As Double, ByVal AmountForTax As Decimal, ByVal TaxRate As Single) As Boolean
        Dim objBCTTTrans As bBCTTTransactions
        Try
            ' The flag is raised for the duration of the inserts and always lowered in Finally, so
            ' InsertUpdateRecord can tell it is running on behalf of this method.
            IsCalledFromBCTTTransactions = True
            GenerateBCTTVouchers = True
            ' Nothing is written unless both accounts and the amount are positive, and in that
            ' case the method still returns True.
            If CDbl(pAcno) > 0 And CDbl(pPayableAcno) > 0 And CDec(pAmount) > 0 Then
                mvarTrnDate = pTrnDate
                mvarAcNo = pAcno
                mvarAmount = pAmount
                mvarTrnType = 3
                mvarParticulars = pParticulars & GetBusinessMessage(BusinessResource.TransResource, "Trn0466")
                mvarVoucherType = Enums.EnumClass.VoucherTypesEnum.TransferVoucher
                mvarVoucherTakenFrom = pOrgVchTakenFrom
                mvarCrDr = Enums.EnumClass.TransactionNatureEnum.Credit
                mvarScrollID = plgScrollID
                mvarTDBatchNumber = pTDBatchNo
                mvarSystemGenerated = 1
                mvarStatus = Enums.EnumClass.StatusTypeEnum.Normal
                mvarAuthorised = Enums.EnumClass.AuthorisedEnum.UnAuthorised
                TrnProcessType = Enums.EnumClass.TransProcessEnum.eInsertTransaction
                ' Authorised vouchers are processed as updates of an authorised transaction;
                ' otherwise they are inserted as unauthorised.
                If pIsAuthorised Then
                    mvarAuthorised = Enums.EnumClass.AuthorisedEnum.Authorised
                    TrnProcessType = Enums.EnumClass.TransProcessEnum.eUpdateTransaction
                End If
                mvarCurrencyCode = pCurrencyCode
                mvarCurrencyAmount = pAmount
                mvarCurrencyRate = Decimal.One  ' 1
                mvarOperator = pOpr
                ' A zero supervisor falls back to the operator.
                mvarSupervisor = IIf(pSpr = 0, pOpr, pSpr)
                mvarEntryNode = pEntryNode
                mvarAuthorisationNode = pAuthoNode
                ' The debit voucher is written only after the credit succeeds. It reuses every
                ' field set above except the account, voucher type, nature and particulars, whose
                ' text gains the original account number.
                If InsertUpdateRecord(DataUpdateEnum.Insert) Then
                    mvarAcNo = pPayableAcno
                    mvarTrnType = 3
                    mvarVoucherType = Enums.EnumClass.VoucherTypesEnum.eTDInterestPayable
                    mvarCrDr = Enums.EnumClass.TransactionNatureEnum.Debit   ' Debit
                    mvarParticulars = mvarParticulars & " " & pAcno
                    If InsertUpdateRecord(DataUpdateEnum.Insert) Then

                        objBCTTTrans = New bBCTTTransactions()
                        With objBCTTTrans

                            .Acno = pAcno
                            .Amount = AmountForTax
                            ' mvarAuto and mvarAmount are read after both inserts. The tax row
                            ' stores the voucher amount as TaxAmount and AmountForTax as the base
                            ' amount.
                            .Auto_Renamed = mvarAuto
                            .BranchCode = mvarBranchCode
                            .DepositNumber = mvarDepositNumber
                            .GLACNO = pPayableAcno
                            .Particulars = GetBusinessMessage(BusinessResource.TransResource, "Trn0466")
                            .TaxAmount = mvarAmount
                            .TaxPercent = TaxRate
                            .TrnDate = mvarTrnDate
                            GenerateBCTTVouchers = .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End With
                        objBCTTTrans = Nothing

                    Else
                        GenerateBCTTVouchers = False
                    End If
                Else
                    GenerateBCTTVouchers = False
                End If
            End If
        Catch ex As Exception
            ' Any exception is absorbed here, so the caller sees only False and no error text.
            GenerateBCTTVouchers = False
        Finally
            objBCTTTrans = Nothing
            IsCalledFromBCTTTransactions = False
        End Try
    End Function

    ''' <summary>
    ''' Fills the display fields with the account number, name and alpha code of the originating
    ''' account of an inter-branch entry. It returns True on every path that does not throw.
    ''' </summary>
    Private Function SetInterBrOrgAcDetails() As Boolean
        Dim ds As dDailytransactions, dTable As DataTable
        Try
            ' Cleared first so values from an earlier transaction never remain when no details are
            ' found.
            DispInterBrOrgAcNo = 0
            DispInterBrOrgAcName = ""
            DispInterBrOrgAcAlpha = ""

            ' Only entries whose account type is a bank code have an originating account to look
            ' up.
            If mvarAcType <> Enums.EnumClass.TransactionNatureEnum.eACTypeBankCode Then
                SetInterBrOrgAcDetails = True
                Exit Function
            End If

            ds = New dDailytransactions()

            dTable = ds.GetInterBrAccountDetails(mvarTrnDate, mvarBranchCode, mvarAcNo, mvarTDBatchNumber, mvarCrDr)
            If dTable Is Nothing Then
                SetInterBrOrgAcDetails = True
                Exit Function
            End If
            If dTable.Rows.Count = 0 Then
                SetInterBrOrgAcDetails = True
                Exit Function
            End If
            With dTable
                ' Only the first matching row is used; null name and alpha code become empty
                ' strings.
                DispInterBrOrgAcNo = CDbl(.Rows(0).Item("Acno"))
                DispInterBrOrgAcName = If(IsDBNull(dTable.Rows(0).Item("Name")) = True, "", Trim(.Rows(0).Item("Name")))
                DispInterBrOrgAcAlpha = If(IsDBNull(dTable.Rows(0).Item("AlphaCode")) = True, "", Trim(.Rows(0).Item("AlphaCode")))
            End With

            dTable = Nothing
            SetInterBrOrgAcDetails = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetInterBrOrgAcDetails", "bDailyTransactions")
        End Try
    End Function


#Region "Function to Check the passing of the transaction"

    ''' <summary>
    ''' Decides whether the loaded transaction can be passed by user pUserID and returns that
    ''' decision. pReason is set to 0, 1 or 6, PassingMessages is rebuilt as pipe-separated text,
    ''' and status codes are appended to PassTrnMessages. Checks run in a fixed order: positive
    ''' amount, user known, user level not above the operator's, the bank's level-1 limit, the
    ''' user's own limit, account base type, account status warnings, credits, then the balance,
    ''' limit, clearing and passing-indicator cascade.
    ''' </summary>
    Public Function IsPassing(ByRef pReason As Short, ByVal pUserID As Integer, Optional ByRef vrFundsTrfAcnos_Amt As String = "") As Boolean
        Try
            Dim PassingLevel As New bPassingLevel
            Dim Users As New bUsers
            Dim OperationMode As New bOperationMode
            Dim ChequeBook As New bChequeBook
            Dim rsChequeBook As New DataTable
            Dim PassingIndicator As PassingIndicatorEnum
            Dim WithdrawalPassing As PassingIndicatorEnum
            Dim BankPassAmt, OperatorPassAmt, AcPassingAmount, OverDraw, AgainstClearing As Decimal
            Dim diff As Integer
            Dim UserPassLevel As Short
            Dim rsFunc As Boolean
            Dim BranchGrade As Integer
            Dim ACTotalLimit As Decimal
            Dim flg As Boolean
            Dim CappedAgnstClrMinAmt As Decimal
            Dim AdjVal As Decimal

            flg = False
            PassingMessages = ""
            pReason = 0 : Dim strpassing As String

            strpassing = ""
            'If the amount of the transaction is negative or zero, the
            'Rs.0.00 amount transaction cannot be passed. If the user has
            'the option of 'Force Pass', he can then pass the transaction.
            If mvarAmount <= 0 Then
                ' Zero and negative amounts are refused with reason 1.
                pReason = 1
                PassingMessages &= GetBusinessMessage(BusinessResource.TransResource, "Trn0300") & "|"
                flg = False
                GoTo IsPassing

            End If

            Users = New bUsers
            rsFunc = Users.GetRecord(pUserID)
            If rsFunc = False Then
                pReason = 1
                PassingMessages &= GetBusinessMessage(BusinessResource.TransResource, "Trn0301") & "|"
                flg = False
                GoTo IsPassing
            End If
            UserPassLevel = Users.PassingLevel

            rsFunc = Users.GetRecord(mvarOperator)
            If rsFunc = True Then
                ' A user whose passing level is numerically greater than the entering operator's
                ' cannot pass the transaction. For example, user level 3 against operator level 2
                ' is refused.
                If UserPassLevel > Users.PassingLevel Then
                    pReason = 1
                    PassingMessages &= GetBusinessMessage(BusinessResource.TransResource, "Trn0302") & "|"
                    flg = False
                    GoTo IsPassing

                End If
            End If
            Users = Nothing

            PassingLevel = New bPassingLevel
            ' Limits depend on the branch grade and currency. Item(mvarCrDr) picks the limit for
            ' this transaction nature, so debits and credits can have different ceilings.
            BranchGrade = New dBranchMaster().GetBranchGrade(mvarBranchCode)
            rsFunc = PassingLevel.GetRecord(1, BranchGrade, mvarCurrencyCode)

            If rsFunc = True Then
                If mvarAmount > PassingLevel.Item(mvarCrDr) Then
                    pReason = 1
                    flg = False
                    PassingMessages &= String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0303"), PassingLevel.Item(mvarCrDr)) & "|"
                    flg = False
                    GoTo IsPassing
                End If
            End If
            ' PassingLevel is reloaded for the user's own level; its AgainstClearing and OverDrawn
            ' values are used much later in the cascade.
            rsFunc = PassingLevel.GetRecord(UserPassLevel, BranchGrade, mvarCurrencyCode)

            Dim BankPassAmtBasedOnTrnNature As Decimal
            BankPassAmtBasedOnTrnNature = PassingLevel.Item(mvarCrDr)
            ' The same program id and "PB" setting that bypass the GL/PL limit also bypass the
            ' user's level limit here.
            If (lngProgid = 79762 And System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "" = "PB") Then
                ''nothing to do here
            Else
                If mvarAmount > BankPassAmtBasedOnTrnNature Then
                    PassingMessages = Me.PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0511") & "|" & GetBusinessMessage(BusinessResource.TransResource, "Trn0512") & "|"
                    pReason = 1
                    flg = False
                    GoTo IsPassing

                End If
            End If

            ' Base types outside the Limit-to-RecurringDeposits range pass at once with reason 0,
            ' without any balance check.
            If Not Accounts.BaseType >= AccountBaseTypeEnum.AccountBaseTypeLimit Or Not Accounts.BaseType <= AccountBaseTypeEnum.AccountBaseTypeRecurringDeposits Then
                pReason = 0
                flg = True
                GoTo IsPassing
            End If


            ' Account status warnings apply only to base types strictly between LoanAccount and
            ' RecurringDeposits. For example, an account opened 10 days before the transaction
            ' with a 30-day new-account period gets the Trn0053 warning.
            If Accounts.BaseType > AccountBaseTypeEnum.AccountBaseTypeLoanAccount And Accounts.BaseType < AccountBaseTypeEnum.AccountBaseTypeRecurringDeposits Then
                If Not IsDBNull(Accounts.OpeningDate) Then
                    diff = DateDiff(DateInterval.Day, CDate(Accounts.OpeningDate), CDate(mvarTrnDate))
                    If diff <= Accounts.AccountType.NewAccountPeriod Then
                        PassingMessages &= GetBusinessMessage(BusinessResource.TransResource, "Trn0053") & "|"
                        PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusNotAvailable) & "|"
                    End If
                End If

                ' diff is recomputed from the last operation date only when that date is not
                ' before the opening date; otherwise it keeps the opening-based count, or 0 if
                ' there was no opening date.
                If Not IsDBNull(Accounts.AccountMaster.LastOperationDate) Then
                    If Accounts.OpeningDate <= Accounts.AccountMaster.LastOperationDate Then
                        diff = DateDiff(DateInterval.Day, Accounts.AccountMaster.LastOperationDate, CDate(mvarTrnDate))
                    End If
                End If

                Dim clsBP As New dBankParameters
                ' When the bank disallows dormant operation, a dormant account is refused unless
                ' the transaction type is 15 or 21, and an inoperative account only warns.
                ' Otherwise both cases only warn, either by status or when diff exceeds the
                ' account type's period.
                If clsBP.IsDormantOprationNotAllowed() = 1 Then
                    If Accounts.Status = AccountStatusEnum.InOperativeAccount Then
                        PassingMessages &= GetBusinessMessage(BusinessResource.TransResource, "Trn0054") & "|"
                        PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.InOperativeAccount) & "|"
                    ElseIf Accounts.Status = AccountStatusEnum.dormantAccounts Then
                        If mvarTrnType <> 15 And mvarTrnType <> 21 Then
                            PassingMessages &= GetBusinessMessage(BusinessResource.TransResource, "Trn0055") & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.dormantAccounts) & "|"
                            flg = False
                            GoTo IsPassing

                        End If
                    End If
                Else
                    If (Accounts.Status = AccountStatusEnum.InOperativeAccount) Or (diff > Accounts.AccountType.InoperativePeriod) Then
                        PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0054") & "|"
                        PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.InOperativeAccount) & "|"
                    End If
                    If (Accounts.Status = AccountStatusEnum.dormantAccounts) Or (diff > Accounts.AccountType.DormentPeriod) Then
                        PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0055") & "|"
                        PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.dormantAccounts) & "|"
                    End If
                End If


                OperationMode = New bOperationMode
                rsFunc = OperationMode.GetRecord(Accounts.OperationMode)
                If rsFunc = True Then
                    ' Minor accounts always warn, but only debit-side natures also record the
                    ' minor status code.
                    If OperationMode.Minor = 1 Then
                        PassingMessages &= GetBusinessMessage(BusinessResource.TransResource, "Trn0056") & "|"
                        If mvarCrDr > TransactionNatureEnum.Credit Then
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusMinorStd) & "|"
                        End If
                    End If
                End If
                OperationMode = Nothing

                ' A debit with no cheque number warns that no book was handed over. This applies
                ' to a limit account that has a valid cheque book, and to any base type strictly
                ' between Limit and RecurringDeposits.
                If mvarCrDr > TransactionNatureEnum.Credit Then
                    If ChequeNumber = 0 Then
                        ChequeBook = New bChequeBook
                        rsChequeBook = ChequeBook.GetValidChequeBookList(mvarAcNo)
                        ChequeBook = Nothing
                        If (Accounts.BaseType = AccountBaseTypeEnum.AccountBaseTypeLimit And rsChequeBook.Rows.Count <> 0) _
                            Or (Accounts.BaseType > AccountBaseTypeEnum.AccountBaseTypeLimit And Accounts.BaseType < AccountBaseTypeEnum.AccountBaseTypeRecurringDeposits) Then
                            PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0114") & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusBookNotHanded) & "|"
                        End If
                    End If
                End If
            End If


            ' Credits pass here with reason 0; warnings already gathered above remain in the
            ' messages.
            If mvarCrDr < TransactionNatureEnum.Debit Then
                'The credit transaction will be passed.
                flg = True
                pReason = 0
                GoTo IsPassing
            End If

            'Allow loan amort.schedule in FC account
            If (GetBankNature() = BankNatureEnum.FC AndAlso (mvarTrnType = TransactionTypeEnum.TransactionLoanScheduleChequeDeposit Or mvarTrnType = TransactionTypeEnum.LoanRecoveryThroughTransfer)) Then

                flg = True
                pReason = 0
                GoTo IsPassing
            End If

            ' Accounts restricted to non-cash transactions warn, and they are refused with reason
            ' 6 unless the user's passing level is 1.
            If Accounts.StatisticsCodes.PassingIndicator = PassingIndicatorEnum.PassingIndicatorAllowOnlyNonCashTransaction Then
                PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0305") & "|"

                PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusOnlyNonCashTrn) & "|"

                If UserPassLevel <> 1 Then
                    pReason = 6
                    flg = False
                    GoTo IsPassing

                End If
            End If

            With Accounts.AccountMaster
                'Calculation of actual balance
                AcPassingAmount = .ClearBalance - .FreezingAmount - mvarAmount
                ' Available balance is clear balance minus frozen amount minus this amount, plus
                ' the flexi balance. For example, 10000 - 2000 - 9000 + 500 = -500.
                AcPassingAmount = AcPassingAmount + .FlexiBalance

                ' Meeting the withdrawal balance limit passes; flg is set and control falls
                ' through the Else to the exit label.
                If AcPassingAmount >= .WithBalLimit Then
                    flg = True

                Else
                    ' -0.001 is the rounding tolerance. A balance at or above zero but below the
                    ' withdrawal limit passes, with a warning when there is no drawing power.
                    If AcPassingAmount >= -0.001 And .DrawingPower = 0 Then
                        PassingMessages = PassingMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0306"), Microsoft.VisualBasic.Compatibility.VB6.Format(.WithBalLimit, "#####0.00")) & "|"

                        PassTrnMessages = PassTrnMessages & CStr(4) & "|"

                    End If
                    If AcPassingAmount >= -0.001 Then
                        flg = True
                        GoTo IsPassing
                    End If

                    ' Foreign-currency debits use the account's total limit for the transaction
                    ' date; every other case uses the drawing power.
                    If Me.CrDr = TransactionNatureEnum.Debit AndAlso GetBankNature() = BankNatureEnum.FC Then


                        ACTotalLimit = New dLimitAccount().getAcTotalLimit(mvarAcNo, mvarTrnDate, False)

                    Else
                        ACTotalLimit = .DrawingPower
                    End If
                    ' Expired limit, document, stock or insurance dates only add warnings; they
                    ' never refuse the transaction.
                    If Not IsDBNull(.LimitRenewalDate) Then
                        If .LimitRenewalDate <= mvarTrnDate Then
                            PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0307") & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusRenewal) & "|"
                        End If

                    End If
                    If Not IsDBNull(.DocumentRenewalDate) Then
                        If .DocumentRenewalDate <= mvarTrnDate Then
                            PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0308") & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusSanctionRen) & "|"
                        End If
                    End If
                    If Not IsDBNull(.StockDueDate) Then
                        If .StockDueDate <= mvarTrnDate Then
                            PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0309") & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusStockDue) & "|"
                        End If
                    End If
                    If Not IsDBNull(.InsuranceDueDate) Then
                        If .InsuranceDueDate <= mvarTrnDate Then
                            PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0310") & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusInsuranceDue) & "|"
                        End If
                    End If
                    'Calculation of actual balance with Drawing Power
                    AcPassingAmount = AcPassingAmount + ACTotalLimit
                    ' Passes when the limit covers the shortfall.
                    If AcPassingAmount >= -0.001 Then
                        flg = True
                        GoTo IsPassing

                    End If
                    'Final cut-off for against clearing limit
                    Dim PCA As Boolean
                    ' The against-clearing cushion applies only when both pending clearing and the
                    ' limit are positive and the limit's renewal date is set and not before the
                    ' transaction date. For example, a balance of -3000 with pending 2000 and
                    ' limit 5000 caps at 2000, leaving -1000, so it does not pass here; with
                    ' pending 4000 the result is 1000 and it passes.
                    PCA = .PendingClg > 0 And .AgainstClgLimit > 0
                    Dim NotExp As Integer
                    If (IsDateNull(.AgainstClgLmtRenewDate)) OrElse (.AgainstClgLmtRenewDate < CDate(mvarTrnDate)) Then
                        NotExp = 0
                    Else
                        NotExp = 1
                    End If
                    If PCA And NotExp Then
                        CappedAgnstClrMinAmt = IIf(.AgainstClgLimit > .PendingClg, .PendingClg, .AgainstClgLimit)
                        If AcPassingAmount + CappedAgnstClrMinAmt > -0.001 Then
                            PassingMessages = PassingMessages & "Passing With Against Clearing Limit: " & Trim(Microsoft.VisualBasic.Compatibility.VB6.Format(.AgainstClgLimit, "#########0.00")) & " Pending Clg: " & Trim(Microsoft.VisualBasic.Compatibility.VB6.Format(.PendingClg, "#########0.00")) & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountPassingWithAgainstClearing) & "|"
                            flg = True
                            GoTo IsPassing
                        End If
                    End If

                    ' A shortfall no larger than the frozen amount sets reason 1 and a warning,
                    ' but the cascade continues.
                    If AcPassingAmount + .FreezingAmount >= 0 Then
                        PassingMessages = PassingMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0311"), Trim(Microsoft.VisualBasic.Compatibility.VB6.Format(.FreezingAmount, "#########0.00"))) & "|"
                        PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusDebit) & "|"
                        pReason = 1
                    End If


                    'Calculation of Balance Short
                    AcPassingAmount = .ClearBalance - mvarAmount - .FreezingAmount + ACTotalLimit
                    AcPassingAmount = AcPassingAmount + .FlexiBalance
                    ' The absolute shortfall is stored in BalanceShortAmt and marked on the
                    ' instance for later callers.
                    mvarIsBalanceShort = True
                    PassingMessages = PassingMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0312"), Trim(Microsoft.VisualBasic.Compatibility.VB6.Format(Math.Abs(AcPassingAmount), "##########0.00"))) & "|"


                    BalanceShortAmt = Math.Abs(AcPassingAmount)

                    ' On failure, the offline warnings are moved into PassingMessages and
                    ' WarningMessages is emptied before refusing.
                    ' The off-line check reads myAccount, which this passing path has not loaded.
                    If myAccount Is Nothing Then myAccount = Accounts
                    If IsValidForOffLine() = False Then
                        PassingMessages = PassingMessages & WarningMessages

                        WarningMessages = ""
                        flg = False
                        GoTo IsPassing

                    End If

                    ' For entries that are not offline, getFundsForVchPassing may cover the
                    ' shortfall from other accounts. The chosen accounts and amounts come back to
                    ' the caller through vrFundsTrfAcnos_Amt, and the entry passes.
                    If mvarOffLineInd <> 1 Then
                        If getFundsForVchPassing(Me.AcNo, Me.BranchCode, Math.Abs(AcPassingAmount), TrnDate, vrFundsTrfAcnos_Amt) = True Then
                            flg = True
                            PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0313") & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusVoucherGen) & "|"
                            GoTo IsPassing

                        End If
                    End If

                    If .FreezingAmount <> 0 Then
                        PassingMessages = PassingMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0314"), Trim(Microsoft.VisualBasic.Compatibility.VB6.Format(.FreezingAmount, "##########0.00"))) & "|"
                    End If
                    'Now check the account passing indicator
                    PassingIndicator = Accounts.StatisticsCodes.PassingIndicator
                    ' A stop-payment indicator is refused with no further message.
                    If PassingIndicator = PassingIndicatorEnum.PassingIndicatorStopPayment Then
                        flg = False
                        GoTo IsPassing
                    End If

                    WithdrawalPassing = Accounts.AccountTypeBranch.WithdrawalPassing
                    ' An account indicator and a withdrawal passing setting that both equal
                    ' TPAnyAmount are refused.
                    Select Case CInt(PassingIndicator)

                        Case PassingIndicatorEnum.PassingIndicatorTPAnyAmount, PassingIndicatorEnum.PassingIndicatorNonTPLimitedAmount
                            If WithdrawalPassing = PassingIndicatorEnum.PassingIndicatorTPAnyAmount And _
                                  PassingIndicator = PassingIndicatorEnum.PassingIndicatorTPAnyAmount Then
                                flg = False
                                GoTo IsPassing

                            End If

                    End Select

                    PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusPassingIndRestrict) & "|"


                    ' Pending clearing is kept in AdjVal for the messages after MakeDecision.
                    AdjVal = .PendingClg

                    ' When the user's level allows enough against-clearing to cover the shortfall,
                    ' a NonTPLimitedAmount setting passes with reason 1, provided pending clearing
                    ' alone also covers it.
                    If AcPassingAmount + PassingLevel.AgainstClearing > 0.001 Then

                        If (WithdrawalPassing = PassingIndicatorEnum.PassingIndicatorNonTPLimitedAmount Or PassingIndicator = PassingIndicatorEnum.PassingIndicatorNonTPLimitedAmount) And AcPassingAmount + .PendingClg >= 0 Then
                            PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0315") & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusPendingClearing) & "|"
                            pReason = 1
                            flg = True
                            GoTo IsPassing

                        End If

                    Else

                        ' If neither the withdrawal passing setting nor the account indicator
                        ' equals 3, the transaction is refused.
                        If WithdrawalPassing <> 3 And _
                        PassingIndicator <> 3 Then
                            flg = False
                            GoTo IsPassing

                        Else

                            ' With indicator 3, a shortfall covered by pending clearing but not by
                            ' the user's against-clearing allowance jumps straight to the final
                            ' indicator test with reason 1.
                            If AcPassingAmount + .PendingClg >= 0 And AcPassingAmount + PassingLevel.AgainstClearing < -0.001 And PassingLevel.AgainstClearing > 0 Then
                                PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0317") & "|"
                                pReason = 1
                                GoTo ValidateBalanceshort
                            End If

                        End If
                    End If
' Reached by falling through the checks above.
MakeDecision:

                    ' The message shows how much pending clearing covers: the full shortfall, or
                    ' else the pending amount plus the part still uncovered.
                    If AdjVal > 0 Then
                        If AcPassingAmount + AdjVal >= -0.001 Then
                            PassingMessages = PassingMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0318"), Trim(Microsoft.VisualBasic.Compatibility.VB6.Format(Math.Abs(AcPassingAmount), "##########0.00"))) & "|"
                            pReason = 1
                        Else
                            PassingMessages = PassingMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0318"), Trim(Microsoft.VisualBasic.Compatibility.VB6.Format(AdjVal, "##########0.00"))) & "|"
                            PassingMessages = PassingMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0319"), Trim(Microsoft.VisualBasic.Compatibility.VB6.Format(Math.Abs(AcPassingAmount + AdjVal), "##########0.00"))) & "|"
                            pReason = 1
                        End If
                    End If

                    AgainstClearing = PassingLevel.AgainstClearing
                    ' The user's against-clearing allowance is capped at the account's pending
                    ' clearing. For example, an allowance of 10000 with pending 4000 counts as
                    ' 4000.
                    If (AgainstClearing <> 0) AndAlso (AgainstClearing > Accounts.AccountMaster.PendingClg) Then AgainstClearing = Accounts.AccountMaster.PendingClg

                    ' Refuses when the shortfall is larger than the overdrawn allowance plus the
                    ' capped clearing. For example, -6000 + 1000 + 4000 = -1000.
                    If AcPassingAmount + PassingLevel.OverDrawn + AgainstClearing < -0.001 Then
                        PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0320") & "|"
                        flg = False
                        GoTo IsPassing
                    Else
                        ' Base types 2 and 3 skip the pending-clearing and overdrawn messages and
                        ' go to the final indicator test.
                        If Accounts.BaseType = 2 Or Accounts.BaseType = 3 Then


                            GoTo ValidateBalanceshort

                        Else

                            If (Accounts.AccountMaster.PendingClg + AcPassingAmount > 0.001) Then
                                PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0321") & "|"
                                pReason = 1
                                PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusPendingClearing) & "|"

                            Else
                                PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0322") & "|"
                                PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusOverDrawn) & "|"
                                pReason = 1
                            End If
                        End If
                        'OverDrawn processing will involve the & (bitwise and) of balance short, overdraft passing indicator
                        'passing indicator and force pass. Note that, precedence is given to the pending clearing for all 
                        '(borrowing and deposit) accounts.
                        If PassingIndicator = 3 Then
                            flg = True
                            GoTo IsPassing
                        End If
ValidateBalanceshort:
                        ' Final rule: the transaction is refused only when both the withdrawal
                        ' passing setting and the account indicator are below 3.
                        If WithdrawalPassing < 3 And PassingIndicator < 3 Then
                            PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0323") & "|"
                            flg = False
                            GoTo IsPassing
                        Else
                            flg = True
                            GoTo IsPassing
                        End If
                    End If
                End If

            End With

' Every path sets flg before jumping here; the decision is returned as it stands.
IsPassing:
            PassingLevel = Nothing
            Users = Nothing
            OperationMode = Nothing
            ChequeBook = Nothing
            IsPassing = flg
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsPassing", g_modName)
        End Try
    End Function
#End Region

End Class
