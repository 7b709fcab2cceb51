' Validates a limit request against the account, its branch and the customer's credit line, and
' moves credit line usage when limits are saved or authorised. Validation methods read shared
' class state such as Acno, Amount, CustCreditLineNo, PurposeId, IndustryID and SchemeID. They
' report failures by appending resource messages, each followed by "|", to ErrorStr, so one call
' can return several reasons. IsValidAccount fills DispAcCurrency, which isCustCrLineExists and
' isValidCustomerCreditLine then use, so the account must be validated before the credit line
' checks. Unauthorised amounts are held in ShadowUsedAmt; pass or reject takes them out of it
' again, and a pass also adds them to UsedAmount.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc.basGen
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions

Partial Public Class bLimitAccount
    Inherits BusinessCommon

#Region "Used for UI Purpose only"

#End Region

    ''' <summary>
    ''' Checks the limit in Amount against the customer credit line CustCreditLineNo: currency,
    ''' remaining unused amount, and the purpose, industry and scheme ranges. After the currency
    ''' checks, later failures do not stop the remaining checks, so every failed rule adds its own
    ''' message.
    ''' </summary>
    Private Function isValidCustomerCreditLine() As Boolean
        Dim objBankPara As bBankParameters
        Dim dbBankCreditLine As dBankCreditLine
        Dim dbCustomerCreditLine As dCustomerCreditLine
        Dim dtCustomerCreditLine, dtBankCreditLine As DataTable
        Dim decUnusedAmt As Decimal
        Dim decNewUsedLimitAmt As Decimal
        Dim lgCustNo As Integer
        Try
            objBankPara = New bBankParameters
            ' The result stays True when the bank does not use customer credit lines, or when no
            ' customer number is found for Acno.
            isValidCustomerCreditLine = True
            If objBankPara.CustomerCreditLineYesNo Then
                lgCustNo = gCustomerID(Acno)
                ' Fills the account currency only when an earlier step such as IsValidAccount has
                ' not already set it.
                If DispAcCurrency = "" Then
                    DispAcCurrency = gAcCurrency(Acno)
                End If
                If lgCustNo > 0 Then
                    dbCustomerCreditLine = New dCustomerCreditLine
                    dtCustomerCreditLine = dbCustomerCreditLine.GetRecord(CustCreditLineNo, lgCustNo)
                    If dtCustomerCreditLine.Rows.Count = 0 Then
                        isValidCustomerCreditLine = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0982") & "|"
                        GoTo Exit_Part
                    Else


                        ' BankCreditLineCurrency is reused when already set; otherwise it is read
                        ' from the bank credit line that the customer line points to through
                        ' BankCrLineNo. If that bank line is missing, the currency stays empty and
                        ' the next check fails with Msg0994.
                        If Trim(BankCreditLineCurrency) = "" Then
                            dbBankCreditLine = New dBankCreditLine()
                            dtBankCreditLine = dbBankCreditLine.GetRecord(CInt(dtCustomerCreditLine.Rows(0)("BankCrLineNo")))
                            If dtBankCreditLine.Rows.Count > 0 Then
                                BankCreditLineCurrency = IIf(IsDBNull(dtBankCreditLine.Rows(0)("CurrencyCode")), "", dtBankCreditLine.Rows(0)("CurrencyCode"))
                            End If
                        End If

                        If BankCreditLineCurrency = "" Then
                            isValidCustomerCreditLine = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0994"), DispAcCurrency) & "|"
                            GoTo Exit_Part
                        ElseIf BankCreditLineCurrency <> DispAcCurrency Then
                            isValidCustomerCreditLine = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0995"), BankCreditLineCurrency) & "|"
                            GoTo Exit_Part
                        Else
                            ' Unused amount is the line's Amount minus UsedAmount, with a null
                            ' UsedAmount counted as 0. Example: Amount 200000 and UsedAmount
                            ' 120000 give 80000.
                            decUnusedAmt = dtCustomerCreditLine.Rows(0)("Amount") - IIf(IsDBNull(dtCustomerCreditLine.Rows(0)("UsedAmount")), 0, dtCustomerCreditLine.Rows(0)("UsedAmount"))
                            decNewUsedLimitAmt = Amount
                            ' When Authorised is 2, only the increase over crOldLmtAmount is
                            ' charged to the line. Example: new Amount 50000 and old 40000 give
                            ' 10000, which fits in 80000 unused, although 50000 would fit too.
                            If Authorised = 2 Then
                                decNewUsedLimitAmt = Amount - crOldLmtAmount
                            End If
                            If decNewUsedLimitAmt > decUnusedAmt Then
                                isValidCustomerCreditLine = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0983") & "|"
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0996"), decUnusedAmt) & "|"
                            End If
                            If PurposeId > 0 Then
                                ' Concatenating "" before Val turns a null range bound into 0. A
                                ' nonzero id passes if it lies inclusively inside any one of the
                                ' three From–To ranges.
                                If (PurposeId >= Val(dtCustomerCreditLine.Rows(0)("Purpose1From") & "") And PurposeId <= Val(dtCustomerCreditLine.Rows(0)("Purpose1To") & "")) Or (PurposeId >= Val(dtCustomerCreditLine.Rows(0)("Purpose2From") & "") And PurposeId <= Val(dtCustomerCreditLine.Rows(0)("Purpose2To") & "")) Or (PurposeId >= Val(dtCustomerCreditLine.Rows(0)("Purpose3From") & "") And PurposeId <= Val(dtCustomerCreditLine.Rows(0)("Purpose3To") & "")) Then

                                Else
                                    isValidCustomerCreditLine = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0985") & "|"
                                End If
                            Else
                                ' With no purpose given, the line must not define a complete
                                ' range: each of the three pairs needs at least one bound equal to
                                ' 0, or Msg0997 is raised.
                                If (Val(dtCustomerCreditLine.Rows(0)("Purpose1From") & "") = 0 Or Val(dtCustomerCreditLine.Rows(0)("Purpose1To") & "") = 0) And (Val(dtCustomerCreditLine.Rows(0)("Purpose2From") & "") = 0 Or Val(dtCustomerCreditLine.Rows(0)("Purpose2To") & "") = 0) And (Val(dtCustomerCreditLine.Rows(0)("Purpose3From") & "") = 0 Or Val(dtCustomerCreditLine.Rows(0)("Purpose3To") & "") = 0) Then

                                Else
                                    isValidCustomerCreditLine = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0997") & "|"
                                End If
                            End If

                            ' Same range rule as for purpose, applied to the Industry1–3 columns.
                            If IndustryID > 0 Then
                                If (IndustryID >= Val(dtCustomerCreditLine.Rows(0)("Industry1From") & "") And IndustryID <= Val(dtCustomerCreditLine.Rows(0)("Industry1To") & "")) Or (IndustryID >= Val(dtCustomerCreditLine.Rows(0)("Industry2From") & "") And IndustryID <= Val(dtCustomerCreditLine.Rows(0)("Industry2To") & "")) Or (IndustryID >= Val(dtCustomerCreditLine.Rows(0)("Industry3From") & "") And IndustryID <= Val(dtCustomerCreditLine.Rows(0)("Industry3To") & "")) Then

                                Else
                                    isValidCustomerCreditLine = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0986") & "|"
                                End If
                            Else
                                If (Val(dtCustomerCreditLine.Rows(0)("Industry1From") & "") = 0 Or Val(dtCustomerCreditLine.Rows(0)("Industry1To") & "") = 0) And (Val(dtCustomerCreditLine.Rows(0)("Industry2From") & "") = 0 Or Val(dtCustomerCreditLine.Rows(0)("Industry2To") & "") = 0) And (Val(dtCustomerCreditLine.Rows(0)("Industry3From") & "") = 0 Or Val(dtCustomerCreditLine.Rows(0)("Industry3To") & "") = 0) Then

                                Else
                                    isValidCustomerCreditLine = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0998") & "|"
                                End If
                            End If

                            ' Same range rule again, applied to the Scheme1–3 columns.
                            If SchemeID > 0 Then
                                If (SchemeID >= Val(dtCustomerCreditLine.Rows(0)("Scheme1From") & "") And SchemeID <= Val(dtCustomerCreditLine.Rows(0)("Scheme1To") & "")) Or (SchemeID >= Val(dtCustomerCreditLine.Rows(0)("Scheme2From") & "") And SchemeID <= Val(dtCustomerCreditLine.Rows(0)("Scheme2To") & "")) Or (SchemeID >= Val(dtCustomerCreditLine.Rows(0)("Scheme3From") & "") And SchemeID <= Val(dtCustomerCreditLine.Rows(0)("Scheme3To") & "")) Then

                                Else
                                    isValidCustomerCreditLine = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0987") & "|"
                                End If
                            Else
                                If (Val(dtCustomerCreditLine.Rows(0)("Scheme1From") & "") = 0 Or Val(dtCustomerCreditLine.Rows(0)("Scheme1To") & "") = 0) And (Val(dtCustomerCreditLine.Rows(0)("Scheme2From") & "") = 0 Or Val(dtCustomerCreditLine.Rows(0)("Scheme2To") & "") = 0) And (Val(dtCustomerCreditLine.Rows(0)("Scheme3From") & "") = 0 Or Val(dtCustomerCreditLine.Rows(0)("Scheme3To") & "") = 0) Then


                                Else
                                    isValidCustomerCreditLine = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0999") & "|"
                                End If
                            End If
                        End If
                    End If

                End If
            End If
' Reached both by normal completion and by the GoTo jumps after an early failure.
Exit_Part:
            objBankPara = Nothing
            dbCustomerCreditLine = Nothing
            dtCustomerCreditLine = Nothing
        Catch ex As Exception
            ' Any exception is wrapped with the method name and module name and rethrown, so
            ' callers never get False for an unexpected error.
            Throw LANVOVEXError(ex, "isValidCustomerCreditLine", g_modName)
        Finally
            dbCustomerCreditLine = Nothing
            dbBankCreditLine = Nothing
            dtBankCreditLine = Nothing
            dtCustomerCreditLine = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks that the account is valid and belongs to pBranchCode. For a new limit it also
    ''' requires available customer credit line funds and returns the next limit number. The ByRef
    ''' outputs are set only when both the account and the branch checks pass.
    ''' </summary>
    Public Function IsValidBranchAccount(ByVal pAcNo As Double, ByVal pBranchCode As Integer, _
            ByVal IsNewLimit As Boolean, ByVal pLimitNature As Short, _
            ByVal pSecNature As Short, ByRef sRtnAcName As String, _
            ByRef bRtnCustCrLine As Boolean, ByRef lgRtnCustNo As Integer, _
            ByRef intRtnNextLimitNo As Short) As Boolean
        Dim sAcName As String = ""
        Dim lgCustNo As Integer
        Dim WorkingDate As Object
        Try
            IsValidBranchAccount = True
            ' IsValidAccount sets DispAcCurrency here, which isCustCrLineExists below depends on.
            If (IsValidAccount(pAcNo, sAcName, lgCustNo) = False) Then
                IsValidBranchAccount = False
            Else
                If pBranchCode <> gBranchCode(pAcNo) Then
                    IsValidBranchAccount = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1000") & "|"
                Else
                    WorkingDate = FetchWorkingDate(pBranchCode)

                    ' bRtnCustCrLine starts True and is cleared only when the credit line check
                    ' for a new limit fails, letting the caller tell that failure apart from
                    ' account or branch errors.
                    bRtnCustCrLine = True
                    sRtnAcName = sAcName
                    lgRtnCustNo = lgCustNo

                    If IsNewLimit = True Then

                        ' A new limit is refused when the customer has no credit line in the
                        ' account currency or no positive amount left on it.
                        If isCustCrLineExists(lgRtnCustNo) = False Then
                            bRtnCustCrLine = False
                            IsValidBranchAccount = False
                        Else
                            objDTrans = New dLimitAccount
                            ' The next limit number is fetched only for a new limit and only after
                            ' the credit line check passes; otherwise intRtnNextLimitNo keeps the
                            ' caller's value.
                            intRtnNextLimitNo = objDTrans.GetNextLimitNo(pAcNo)
                            objDTrans = Nothing
                        End If

                    End If
                End If
            End If

            lgCustNo = 0
            sAcName = ""
            WorkingDate = DBNull.Value
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidBranchAccount", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads the account and accepts it only for base types 3, 4 and 5, or base type 2 when the
    ''' bank nature is CommercialBank. On success it returns the account name and customer number.
    ''' </summary>
    Private Function IsValidAccount(ByVal pAcNo As Double, ByRef sRtnAcName As String, ByRef lgRtnCustNo As Integer) As Boolean
        Dim objACNew As bAccounts

        Try
            IsValidAccount = True
            objACNew = New bAccounts
            ' DispAcAlpha and DispAcCurrency are set as soon as the record loads, even if the base
            ' type check then fails.
            If objACNew.GetRecord(pAcNo, Nothing, 0, 0.0F, True, True) Then
                DispAcAlpha = objACNew.AccountType.AlphaCode
                DispAcCurrency = objACNew.CurrencyCode
                If Not ((objACNew.BaseType = 2 And getBankNature = Enums.EnumClass.BankNatureEnum.CommercialBank) Or objACNew.BaseType = 3 Or objACNew.BaseType = 4 Or objACNew.BaseType = 5) Then
                    IsValidAccount = False
                    ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0992") & "|"
                Else
                    If objACNew.IsValidAccount Then
                        sRtnAcName = objACNew.Name
                        lgRtnCustNo = objACNew.CustomerNumber
                    Else
                        IsValidAccount = False
                        ' Here ErrorStr is replaced by the account object's messages rather than
                        ' appended to, so earlier messages are lost.
                        ErrorStr = objACNew.ErrorStr
                    End If
                End If

            Else
                IsValidAccount = False
                ' A missing account also replaces ErrorStr instead of appending.
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0171") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", g_modName)
        Finally
            objACNew = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Decides whether the customer has credit line funds left in DispAcCurrency, so DispAcCurrency
    ''' must be set first. It returns True without checking when the bank does not use customer
    ''' credit lines.
    ''' </summary>
    Private Function isCustCrLineExists(ByVal pCustNo As Integer) As Boolean
        Dim objBankPara As bBankParameters
        Dim dbCustomerCreditLine As dCustomerCreditLine
        Dim dt As DataTable
        Dim lmtRow As DataRow
        Dim lmtTotalAmtAvailable As Decimal
        Try
            objBankPara = New bBankParameters
            isCustCrLineExists = True
            If objBankPara.CustomerCreditLineYesNo Then
                dbCustomerCreditLine = New dCustomerCreditLine
                dt = dbCustomerCreditLine.GetListByCustNo(pCustNo, DispAcCurrency)

                If dt.Rows.Count = 0 Then
                    isCustCrLineExists = False
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1001"), DispAcCurrency, pCustNo) & "|"
                    GoTo Exit_Part
                End If

                ' Only rows whose Authorised is 0 and whose Status is not 9 are summed, each
                ' adding Amount minus UsedAmount (null as 0). Example: lines of 100000 with 30000
                ' used and 50000 with 50000 used give 70000.
                For Each lmtRow In dt.Rows
                    If lmtRow("Authorised") = 0 And lmtRow("Status") <> 9 Then
                        lmtTotalAmtAvailable = lmtTotalAmtAvailable + lmtRow("Amount") - IIf(IsDBNull(lmtRow("UsedAmount")), 0, lmtRow("UsedAmount"))
                    End If
                Next

                ' A total of zero or less fails, including when every row was skipped by the
                ' filter above.
                If lmtTotalAmtAvailable <= 0 Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1002"), pCustNo, DispAcCurrency) & "|"
                    isCustCrLineExists = False
                End If

            End If
Exit_Part:
            objBankPara = Nothing
            dbCustomerCreditLine = Nothing
            dt = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isCustCrLineExists", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the security nature code pSecCode and reports through bInsuranceReqd whether its
    ''' InsuranceReqd value is 1. It returns True only when the code's base code is Clean.
    ''' </summary>
    Private Function IsCleanSecurity(ByVal pSecCode As Short, ByRef bInsuranceReqd As Boolean) As Boolean
        Dim dbStatistics As bStatistics
        Try
            dbStatistics = New bStatistics
            ' When no record is found, bInsuranceReqd keeps the caller's value and the function
            ' returns its default False.
            If dbStatistics.GetRecord(Enums.iEnumClass.spStatictics.SecurityNature, pSecCode, Nothing, "") Then
                If dbStatistics.InsuranceReqd = 1 Then
                    bInsuranceReqd = True
                Else
                    bInsuranceReqd = False
                End If
                If dbStatistics.BaseCode = EnumClass.enumBaseRBI.Clean Then
                    IsCleanSecurity = True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsCleanSecurity", g_modName)
        Finally
            dbStatistics = Nothing
        End Try
    End Function

#Region "Used for UI Purpose only"

    ''' <summary>
    ''' Reserves pAmount for an unauthorised new limit by adding it to the credit line's
    ''' ShadowUsedAmt, leaving UsedAmount alone. The result stays True with nothing written if the
    ''' credit line is not found.
    ''' </summary>
    Private Function UpdateCustCrLineNewLimitUnAutho(ByVal pAcNo As Double, ByVal pCustCrLineNo As Integer, ByVal pAmount As Decimal) As Boolean
        Dim objBCustCreditLine As bCustomerCreditLine
        Dim lgCustNo As Integer
        Try
            UpdateCustCrLineNewLimitUnAutho = True
            lgCustNo = gCustomerID(pAcNo)
            objBCustCreditLine = New bCustomerCreditLine

            If objBCustCreditLine.GetRecord(pCustCrLineNo, lgCustNo, 0) Then
                objBCustCreditLine.ShadowUsedAmt = objBCustCreditLine.ShadowUsedAmt + pAmount
                UpdateCustCrLineNewLimitUnAutho = objBCustCreditLine.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustCrLineNewLimitUnAutho ", g_modName)
        Finally
            objBCustCreditLine = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Settles shadow amounts when a limit entry is passed or rejected. Either way the pending
    ''' amount is taken out of ShadowUsedAmt, and only a pass adds it to UsedAmount. For Limit_Acc
    ''' the amount is the full Amount; for LimitModification it is the change recorded in the change
    ''' history.
    ''' </summary>
    Private Function UpdateCustCreditLine_PassRejEntry(ByVal pOption As Enums.EnumClass.AuthoIDEnum, ByVal intPassRej As Enums.EnumClass.TransactionPassRejectEnum, ByVal pCustNo As Integer) As Boolean
        Dim dbCustomerCreditLine As dCustomerCreditLine
        Dim dbChangeHistory As dChangeHistory
        Dim dt As DataTable
        Dim dtCustLine As DataTable
        Dim decAddtionalUsedAmt As Decimal
        Dim intFieldCode As Short
        Dim lmtPassRejectRow As DataRow
        Dim blnFieldFound As Boolean
        Try
            UpdateCustCreditLine_PassRejEntry = True

            dbCustomerCreditLine = New dCustomerCreditLine
            dbChangeHistory = New dChangeHistory
            dt = dbCustomerCreditLine.GetRecord(CustCreditLineNo, pCustNo)
            ' When the credit line record is missing, or pOption is neither option, nothing is
            ' written and the result stays True.
            If dt.Rows.Count > 0 Then
                If pOption = Enums.EnumClass.AuthoIDEnum.Limit_Acc Then
                    If intPassRej = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                        ' A null UsedAmount is replaced outright by Amount; otherwise Amount is
                        ' added.
                        If IsDBNull(dt.Rows(0)("UsedAmount")) Then
                            dt.Rows(0)("UsedAmount") = Amount
                        Else
                            dt.Rows(0)("UsedAmount") = IIf(IsDBNull(dt.Rows(0)("UsedAmount")), 0, dt.Rows(0)("UsedAmount")) + Amount
                        End If
                    End If
                    ' Runs for both pass and reject, releasing the reservation made by
                    ' UpdateCustCrLineNewLimitUnAutho.
                    dt.Rows(0)("ShadowUsedAmt") = IIf(IsDBNull(dt.Rows(0)("ShadowUsedAmt")), 0, dt.Rows(0)("ShadowUsedAmt")) - Amount
                    UpdateCustCreditLine_PassRejEntry = dbCustomerCreditLine.InsertUpdateRecord(dt)
                End If

                ' For a modification only the difference from the old limit amount moves, taken
                ' from the LimitAccount.Amount entry logged under BatchIdForPassReject.
                If pOption = Enums.EnumClass.AuthoIDEnum.LimitModification Then
                    'Get Detail of updated value From Change History
                    dtCustLine = dbChangeHistory.GetListByBatchId(BatchIdForPassReject, BranchCode, Acno, LimitNumber)
                    If dtCustLine.Rows.Count > 0 Then
                        intFieldCode = dbChangeHistory.GetFieldCode("LimitAccount", "Amount")
                        For Each lmtPassRejectRow In dtCustLine.Rows
                            If intFieldCode = lmtPassRejectRow("FieldCode") Then
                                ' Example: OldValue 40000 and new Amount 55000 give 15000. A
                                ' decrease gives a negative delta, which lowers UsedAmount on pass
                                ' and raises ShadowUsedAmt.
                                decAddtionalUsedAmt = Amount - Val(lmtPassRejectRow("OldValue"))
                                If intPassRej = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                                    dt.Rows(0)("UsedAmount") = IIf(IsDBNull(dt.Rows(0)("UsedAmount")), 0, dt.Rows(0)("UsedAmount")) + decAddtionalUsedAmt
                                End If
                                dt.Rows(0)("ShadowUsedAmt") = IIf(IsDBNull(dt.Rows(0)("ShadowUsedAmt")), 0, dt.Rows(0)("ShadowUsedAmt")) - decAddtionalUsedAmt
                                blnFieldFound = True
                                ' Only the first matching change history row is applied.
                                Exit For
                            End If
                        Next
                    End If
                    ' When no Amount change was logged, the record is left untouched and the
                    ' result stays True.
                    If blnFieldFound Then
                        UpdateCustCreditLine_PassRejEntry = dbCustomerCreditLine.InsertUpdateRecord(dt)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustCreditLine_PassRejEntry", g_modName)
        Finally
            dbCustomerCreditLine = Nothing
            dbChangeHistory = Nothing
            dt = Nothing
            dtCustLine = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Charges pAmount straight to the credit line's UsedAmount, without going through
    ''' ShadowUsedAmt. The result stays True with nothing written if the credit line is not found.
    ''' </summary>
    Private Function UpdateCustCrLineNewLimitAutho(ByVal pAcNo As Double, ByVal pCustCrLineNo As Integer, ByVal pAmount As Decimal) As Boolean
        Dim objBCustCreditLine As bCustomerCreditLine
        Dim lgCustNo As Integer
        Try
            UpdateCustCrLineNewLimitAutho = True
            lgCustNo = gCustomerID(pAcNo)
            objBCustCreditLine = New bCustomerCreditLine

            If objBCustCreditLine.GetRecord(pCustCrLineNo, lgCustNo, 0) Then
                objBCustCreditLine.UsedAmount = objBCustCreditLine.UsedAmount + pAmount
                ' Set before InsertUpdateRecord here, whereas UpdateCustCrLineNewLimitUnAutho does
                ' not set this flag.
                objBCustCreditLine.pblToUpdateBankCrLine = True
                UpdateCustCrLineNewLimitAutho = objBCustCreditLine.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCustCrLineNewLimitAutho", g_modName)
        Finally
            objBCustCreditLine = Nothing
        End Try
    End Function

#End Region
End Class
