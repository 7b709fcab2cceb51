Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions
Partial Public Class bDailyTransactions
    Inherits BusinessCommon











    Public Function GetTransListByTDBatchNoForView(ByVal pBranchCode As Integer, ByVal pTDBatchNo As Integer, ByVal pTrnDate As Object, ByVal pWorkingDate As Object, Optional ByVal pScrollid As Integer = 0, Optional ByVal pUnTallyView As Short = 0) As DataTable

        Dim rsInfo As New DataTable, ds As dDailytransactions
        Try
            ds = New dDailytransactions()

            rsInfo = ds.GetTransListByTDBatchNoForView(pBranchCode, pTDBatchNo, pTrnDate, pWorkingDate, pScrollid, pUnTallyView)

            ' Returns Nothing rather than an empty table when no rows match, so callers must test
            ' for Nothing.
            If Not (rsInfo Is Nothing) AndAlso rsInfo.Rows.Count <> 0 Then
                Return rsInfo
            End If
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTransListByTDBatchNoForView", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Checks that inter-branch GL accounts exist for the currency between the transaction branch
    ''' and the account's branch. The checks stop at the first failure, so one call adds at most one
    ''' message.
    ''' </summary>
    Private Function CheckInterBrAcExists(ByVal pCurrencyCode As String, ByVal pTrnHostBr As Integer, ByVal pAcHostBr As Integer) As Boolean
        Dim blnRet, bResult As Boolean, lngGLCode As Double, lngGLCodeR As Double, lngNOSCode As Double, lngNOSCodeR As Double, iHostBranch As Integer
        Dim iType As Short
        Dim bHOBrAcc As bBranchHOAccounts
        Try
            bHOBrAcc = New bBranchHOAccounts()
            blnRet = True

            iType = 1
            ' H2H transactions look up with type 2, everything else with type 1.
            If mvarVoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.H2H_TRANSACTIONS Then
                iType = 2
            End If

            bResult = bHOBrAcc.GetBranchHOAccountsForInterBranch(iType, pTrnHostBr, pAcHostBr,
                                        pCurrencyCode, lngGLCode, lngGLCodeR, lngNOSCode, lngNOSCodeR, iHostBranch)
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
    ''' Returns True only for an account operated by another branch that allows inter-branch use. No
    ''' row, no operating branch or the same branch returns False without a message, so False alone
    ''' does not mean an error.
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

            If rsInfo.Rows.Count > 0 Then
                lngBranchCode = GetIntegerValue(rsInfo.Rows(0)("OperatedByBranchCode"))
                byteIBTransAllowedFlag = CByte(GetShortValue(rsInfo.Rows(0)("InterBranchAllowed")))

                If lngBranchCode = 0 Then
                    Exit Function
                End If
                If lngBranchCode = pTrnBrCode Then
                    Exit Function
                End If

                If byteIBTransAllowedFlag = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0463") & "|"
                    Exit Function
                End If
                lngResult = True
                ' pOutOperatingBrCode is set only when the result is True.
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
    ''' An account that is not found, has no operating branch, or is operated by the transaction
    ''' branch is valid. Only an account run by another branch is checked. Inter-branch use must
    ''' then be allowed both on the account and for the login user.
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
                            ' Characters five to seven of the account number pick the warning. For
                            ' example, account 123400156 gives "001", which Val turns into 1.
                            If Val(Mid(pAcno, 5, 3)) = 1 Then
                                WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0464") & "|"
                            Else
                                WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0465") & "|"
                            End If
                        Else
                            isValidGLPLAcForTrans = False
                            ErrorStr = ErrorStr & "Inter Branch Transactions Not Allowed For Login User" & "|"
                            Exit Function
                        End If
                        ' The operating branch is returned only on the allowed path; the refused
                        ' paths leave the ByRef argument unchanged.
                        pOutOperatingBrCode = objGLPL.OperatedByBranchCode
                    End If
                End If
            End If
            objGLPL = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidGLPLAcForTrans", g_modName)
        End Try

    End Function
    Private Function isValidForGLPLPassingLimit(ByVal pAcNo As Long, ByVal pCurrencyCode As String, ByVal pOperatorId As Integer, ByVal pCrDr As Short, _
                                                ByVal pTransAmount As Decimal, ByVal pIsInterbranch As Boolean)
        Dim ds As dGLPLPassingLevels
        Dim decGLPLLimit As Decimal
        Try
            ' For this program id and bank short name the limit check is skipped and no message is
            ' added. A missing setting compares as an empty string.
            If lngProgid = 79762 And (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "") = "PB" Then Return True
            ds = New dGLPLPassingLevels()

            decGLPLLimit = ds.GetGLPLPassingLimitForUser(pAcNo, pCurrencyCode, pOperatorId, pCrDr, pIsInterbranch)

            ' An amount equal to the limit passes; only a larger amount fails.
            If pTransAmount > decGLPLLimit Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0163") & "|"
                Return False
            End If

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidForGLPLPassingLimit", g_modName)
        End Try
    End Function
    Private Function isValidForForex() As Boolean

        Dim curAmount As Decimal
        Try
            isValidForForex = True

            With myAccount
                If mvarCrDr > Enums.EnumClass.TransactionNatureEnum.eFlg_BR Then
                    If .BaseType = enmAccounts.liabilities Or _
                            .BaseType = enmAccounts.income Or _
                            .BaseType = enmAccounts.assets Or _
                            .BaseType = enmAccounts.Expense Then
                        ' A balance shortfall marks the result False but does not exit, so the
                        ' inter-branch check below can still add its own errors.
                        If Not IsValidForBalanceShort() Then
                            isValidForForex = False
                        End If
                    End If
                End If
            End With

            ' Asset accounts skip the inter-branch check. Any other account whose branch, taken
            ' from the account number, differs from the transaction branch needs inter-branch GL
            ' accounts for this currency.
            If myAccount.BaseType <> enmAccounts.assets Then
                If (gBranchCode(mvarAcNo) <> mvarBranchCode) Then
                    If Not CheckInterBrAcExists(mvarCurrencyCode, mvarBranchCode, CInt(gBranchCode(mvarAcNo))) Then
                        isValidForForex = False
                        ' Exiting here also skips the currency conversion warnings.
                        Exit Function
                    End If
                End If
            End If


            ' A currency that differs from the account currency only adds warnings. The converted
            ' amount and the buying and selling rates, as they stand after the conversion call,
            ' are shown to four decimals.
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
    Public Function GetValidTransListForSprMarking(ByVal pBranchId As Integer, ByVal pTrnDate As Object, Optional ByVal pTerminalID As Integer = 0, Optional ByVal pCurrencyCode As String = "") As DataTable

        Dim rsInfo As New DataTable, ds As dDailytransactions
        Try
            ds = New dDailytransactions()

            rsInfo = ds.GetValidTransListForSprMarking(pBranchId, pTrnDate, pTerminalID, pCurrencyCode, 0)

            ' Returns Nothing rather than an empty table when no rows match.
            If Not (rsInfo Is Nothing) AndAlso rsInfo.Rows.Count <> 0 Then
                Return rsInfo
            End If
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidTransListForSprMarking", g_modName)
        End Try
    End Function
    Public Function UpdateSprDetailsForValidTrn(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Dim ds As dDailytransactions
        Try
            ds = New dDailytransactions()
            UpdateSprDetailsForValidTrn = ds.UpdateSprDetailsForValidTrn(pBranchId, pTrnDate, pAutoNo, pSpr, pAuthoNode)
            ' For a pay order voucher, PayOrderDetails must already be set. The supervisor is
            ' copied to it and saved whatever the update above returned.
            If VoucherType = Enums.EnumClass.VoucherTypesEnum.ePayOrder Then
                PayOrderDetails.Supervisor = pSpr
                PayOrderDetails.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
            End If
            ds = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSprDetailsForValidTrn", g_modName)
        End Try
    End Function
    Public Function UpdateSprDetailsForValidTrnWithTD(ByVal pBranchId As Integer, ByVal pTrnDate As Object, _
                                                      ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer, _
                                                      ByVal lngTDbatchnumber As Long) As Boolean
        Dim ds As dDailytransactions
        Try
            ds = New dDailytransactions()
            UpdateSprDetailsForValidTrnWithTD = ds.UpdateSprDetailsForValidTrnWithTD(pBranchId, pTrnDate, pAutoNo, pSpr, pAuthoNode, lngTDbatchnumber)
            ' The same pay order rule applies as in UpdateSprDetailsForValidTrn.
            If VoucherType = Enums.EnumClass.VoucherTypesEnum.ePayOrder Then
                PayOrderDetails.Supervisor = pSpr
                PayOrderDetails.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
            End If
            ds = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSprDetailsForValidTrnWithTD", g_modName)
        End Try
    End Function
    Public Function IsPassingForValidTrn(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean

        Dim myOprPL As Short, mySprPL As Short
        Dim objUser As New bUsers()
        Try
            IsPassingForValidTrn = True
            If GetRecord(pBranchId, pTrnDate, pAutoNo, Nothing, Nothing) Then
                ' A transaction cannot be passed by the same user id that entered it.
                If OperatorID = pSpr Then
                    IsPassingForValidTrn = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0225") & "|"
                    Exit Function
                End If

                objUser = New bUsers()

                If objUser.GetRecord(OperatorID) Then
                    myOprPL = objUser.PassingLevel
                End If

                ' A user that cannot be read keeps level 0. For example, an unknown operator
                ' leaves myOprPL at 0, so any supervisor with a level above 0 is refused.
                If objUser.GetRecord(pSpr) Then mySprPL = objUser.PassingLevel

                ' Equal levels pass; only a numerically higher supervisor level is refused.
                If mySprPL > myOprPL Then
                    IsPassingForValidTrn = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0302") & "|"  ' Passing Level Down
                    Exit Function
                End If

            Else
                ' A transaction that cannot be loaded fails with Trn0222 before any user check.
                IsPassingForValidTrn = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0222") & "|"
                Exit Function
            End If
            objUser = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsPassingForValidTrn", g_modName)
        End Try
    End Function
    Public Function UpdateParticularsForSpAuto(ByVal pAutoNo As Long, ByVal pTrnDate As Object, ByVal pBranchCode As Long, ByVal pNewParticulars As String, ByVal pNode As Integer, ByVal pOpr As Integer, ByVal pWorkigDate As Date) As Boolean
        Dim ds As dDailytransactions, rs As DataTable, lngID As Integer
        Dim bParCLog As bParticularChangeLog
        Try
            ds = New dDailytransactions()

            rs = ds.GetRecordForView(pBranchCode, pTrnDate, pAutoNo, pWorkigDate)
            If Not rs Is Nothing AndAlso rs.Rows.Count > 0 Then

                ' The old narration is logged from the row read before the update, so the log must
                ' be written before UpdateParticularsForSpAuto overwrites it.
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
            ' lngID links the update to the log entry. If the transaction row was not found it
            ' stays 0 and the update still runs.
            UpdateParticularsForSpAuto = ds.UpdateParticularsForSpAuto(pAutoNo, pTrnDate, pBranchCode, pNewParticulars, lngID)

            ds = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateParticularsForSpAuto", g_modName)
        End Try
    End Function

    Public Function GetMultiAutho(ByVal BranchID As Integer, ByVal TDate As Object, ByVal AutoID As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim bResult As Boolean
        Dim clsds As New dDailytransactions()

        Try
            rsMain = clsds.GetMultiAutho(BranchID, TDate, AutoID, Nothing)

            ' Only a found row marks the record valid for cashier correction and fills the
            ' properties. With no row the flag keeps its earlier value and False is returned.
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
    ''' Posts a paired voucher, a credit to the deposit account and a debit to the payable GL
    ''' account, then records the tax details for the pair.
    ''' </summary>
    Private Function GenerateBCTTVouchers(ByVal pIsAuthorised As Boolean, ByVal pAcno As Double, ByVal pTrnDate As Object, _
                                ByVal pCurrencyCode As String, ByVal pAmount As Decimal, ByVal pintOrgCrDr As Integer, _
                                ByVal plgScrollID As Long, ByVal pTDBatchNo As Long, ByVal pParticulars As String, _
                                ByVal pOpr As Long, ByVal pSpr As Long, ByVal pEntryNode As Long, ByVal pAuthoNode As Long, _
                                ByVal plgOrgAutoNo As Double, ByVal pOrgVchType As Integer, ByVal pOrgVchTakenFrom As Integer, _
                                ByVal pPayableAcno As Double, ByVal AmountForTax As Decimal, ByVal TaxRate As Single) As Boolean
        Dim objBCTTTrans As bBCTTTransactions
        Try
            IsCalledFromBCTTTransactions = True
            ' Nothing is posted unless the account, the payable account and the amount are all
            ' positive.
            If CDbl(pAcno) > 0 And CDbl(pPayableAcno) > 0 And CDec(pAmount) > 0 Then
                mvarTrnDate = pTrnDate
                mvarAcNo = pAcno
                mvarAmount = pAmount
                mvarTrnType = 3
                mvarParticulars = pParticulars & GetBusinessMessage(BusinessResource.TransResource, "Trn0466")
                mvarVoucherType = Enums.EnumClass.VoucherTypesEnum.eTransfer
                mvarVoucherTakenFrom = pOrgVchTakenFrom
                mvarCrDr = Enums.EnumClass.TransactionNatureEnum.eFlg_Cr
                mvarScrollID = plgScrollID
                mvarTDBatchNumber = pTDBatchNo
                mvarSystemGenerated = 1
                mvarStatus = Enums.EnumClass.TransStatusEnum.eTrnStatus_Auth
                mvarAuthorised = Enums.EnumClass.AuthorisationFlag.eNotAuthorised
                TrnProcessType = Enums.EnumClass.TransProcessEnum.eInsertTransaction
                ' An already authorised original makes this voucher authorised as well and
                ' switches the process type to update.
                If pIsAuthorised Then
                    mvarAuthorised = Enums.EnumClass.AuthorisationFlag.eAuthorised
                    TrnProcessType = Enums.EnumClass.TransProcessEnum.eUpdateTransaction
                End If
                mvarCurrencyCode = pCurrencyCode
                mvarCurrencyAmount = pAmount
                mvarCurrencyRate = Decimal.One  ' 1
                mvarOperator = pOpr
                ' A supervisor id of 0 falls back to the operator.
                mvarSupervisor = IIf(pSpr = 0, pOpr, pSpr)
                mvarEntryNode = pEntryNode
                mvarAuthorisationNode = pAuthoNode
                ' The debit leg reuses every field set for the credit leg and changes only the
                ' account, type, voucher type, side and narration. Both legs therefore carry the
                ' same amount, currency, rate, scroll and batch numbers.
                If InsertUpdateRecord(DataUpdateEnum.Insert) Then
                    mvarAcNo = pPayableAcno
                    mvarTrnType = 3
                    mvarVoucherType = Enums.EnumClass.VoucherTypesEnum.eTDInterestPayable
                    mvarCrDr = Enums.EnumClass.TransactionNatureEnum.eFlg_Dr   ' Debit
                    ' The debit narration ends with the credited account number.
                    mvarParticulars = mvarParticulars & " " & pAcno
                    If InsertUpdateRecord(DataUpdateEnum.Insert) Then

                        objBCTTTrans = New bBCTTTransactions()
                        With objBCTTTrans

                            .Acno = pAcno
                            .Amount = AmountForTax
                            .Auto_Renamed = mvarAuto
                            .BranchCode = mvarBranchCode
                            .DepositNumber = mvarDepositNumber
                            .GLACNO = pPayableAcno
                            .Particulars = GetBusinessMessage(BusinessResource.TransResource, "Trn0466")
                            ' The amount posted in both legs is stored as the tax amount, while
                            ' AmountForTax is stored as the record's base Amount.
                            .TaxAmount = mvarAmount
                            .TaxPercent = TaxRate
                            .TrnDate = mvarTrnDate
                            GenerateBCTTVouchers = .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End With
                        objBCTTTrans = Nothing

                    End If
                End If
            End If
            GenerateBCTTVouchers = True
        Catch ex As Exception
            ' Exceptions are not rethrown from this method; any failure comes back as a False
            ' result.
            GenerateBCTTVouchers = False
        Finally
            objBCTTTrans = Nothing
            ' Clearing the flag in Finally resets it on every exit, including an insert that
            ' throws.
            IsCalledFromBCTTTransactions = False
        End Try
    End Function

    Private Function SetInterBrOrgAcDetails() As Boolean
        Dim ds As dDailytransactions, dTable As DataTable
        Try
            ' The display fields are cleared first so values from an earlier transaction never
            ' remain when no details are found.
            DispInterBrOrgAcNo = 0
            DispInterBrOrgAcName = ""
            DispInterBrOrgAcAlpha = ""

            ' Only bank-code account types look up originating account details; every path that
            ' does not throw returns True.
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
                DispInterBrOrgAcNo = CDbl(.Rows(0).Item("Acno"))
                ' A DBNull name or alpha code is shown as an empty string.
                DispInterBrOrgAcName = If(IsDBNull(dTable.Rows(0).Item("Name")) = True, "", Trim(.Rows(0).Item("Name")))
                DispInterBrOrgAcAlpha = If(IsDBNull(dTable.Rows(0).Item("AlphaCode")) = True, "", Trim(.Rows(0).Item("AlphaCode")))
            End With

            dTable = Nothing
            SetInterBrOrgAcDetails = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetInterBrOrgAcDetails", "bDailyTransactions")
        End Try
    End Function


End Class
