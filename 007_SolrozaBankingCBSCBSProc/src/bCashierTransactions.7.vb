' Validates cashier cash transactions and wraps a few lookups for bCashierTransactions.
' IsValidForRejection checks, row by row, that a teller's denomination counts and balances can
' take the rejection of a transaction. IsValidForGovt checks the details held by the daily
' transaction's GovtDetailsObj. IsValidAccount loads an account, checks it for a cash deposit or
' withdrawal, and fills the party fields and mvarVchTp. The validators report through the shared
' ErrorStr field, many messages ending in "|", and IsValidAccount reads TrnSubOption and
' mvarBranchCode, so those must hold the current transaction's values before it is called. The
' other methods hand straight through to data or business objects, and every method rethrows
' failures through LANVOVEXError with its own name and gModuleName.
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Partial Public Class bCashierTransactions
    Inherits BusinessCommon
    ' Cash options and account base types read by IsValidAccount. Option 1 is the cash deposit
    ' and option 2 the withdrawal (see IsValidTeller). Base types 1-6 are those of Accounts:
    ' 1 GL/PL, 2 savings, 3 current, 4 advances (the other operative accounts), 5 loan,
    ' 6 deposit (recurring when SchemeNature is R). A deposit closed on maturity has status 9.
    Private Const gConDeposit As Short = 1
    Private Const gConWithdrawal As Short = 2
    Private Const ConAccTypeGLPL As Short = 1
    Private Const ConAccTypeSB As Short = 2
    Private Const ConAccTypeCA As Short = 3
    Private Const ConAccTypeOther As Short = 4
    Private Const ConAccTypeLoan As Short = 5
    Private Const ConAccTypeRD As Short = 6
    Private Const ConStatusMaturedClosed As Short = 9
    ' The code tells no value for these older base types; they only take an empty withdrawal
    ' Case, so they are kept apart from 1-6 (guessed).
    Private Const ConAccTypeGL As Short = 101
    Private Const ConAccTypeOP As Short = 102
    Private Const ConAccTypePL As Short = 103
    Private Const ConAccTypeSS As Short = 104
    Private Const ConAccTypeGSS As Short = 105

    'Output Parameters

    Private Function IsValidForRejection(ByVal vTrnDate As Date, ByVal lgBranchId As Integer, ByVal intCashierAuto As Integer) As Boolean
        ' Set once any denomination in a row is short and never cleared. The method returns as
        ' soon as a row ends with it set, so it never carries into a later row, and vStr likewise
        ' only ever holds the labels of the row that fails.
        Dim intCount As Boolean
        Dim vStr As New System.Text.StringBuilder
        Try
            Dim objData As New dCashierTransactions
            Dim dtblTellerCashBalance As DataTable
            Dim drow As DataRow

            ' For each denomination, a row carries a c-prefixed count and a ct-prefixed count,
            ' plus Closingbalance, Clearbalance, Amount and identifying columns. Rows are checked
            ' in order, and the first failing row decides the message. An empty table passes, and
            ' the method returns True.
            dtblTellerCashBalance = objData.GetTellerBalanceAfterRejection(vTrnDate, lgBranchId, intCashierAuto)
            For Each drow In dtblTellerCashBalance.Rows
                ' A denomination is short when its ct count is positive and larger than its c
                ' count. For example, ctC100 = 5 and cC100 = 3 gives 3 - 5 = -2, so "100," is
                ' appended. Val reads a blank or non-numeric cell as 0, so a missing ct count
                ' never flags.
                If Val(drow("ctC1").ToString()) > 0 And Val(drow("cC1").ToString()) - Val(drow("ctC1").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("1,")
                End If
                ' The same test repeats for each denomination column, each with its own label. The
                ' labels appear in the order of these blocks, not in order of face value.
                If Val(drow("ctC10").ToString()) > 0 And Val(drow("cC10").ToString()) - Val(drow("ctC10").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("10,")
                End If
                If Val(drow("ctC100").ToString()) > 0 And Val(drow("cC100").ToString()) - Val(drow("ctC100").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("100,")
                End If
                If Val(drow("ctC1000").ToString()) > 0 And Val(drow("cC1000").ToString()) - Val(drow("ctC1000").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("1000,")
                End If
                If Val(drow("ctC10000").ToString()) > 0 And Val(drow("cC10000").ToString()) - Val(drow("ctC10000").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("10000,")
                End If
                If Val(drow("ctC2").ToString()) > 0 And Val(drow("cC2").ToString()) - Val(drow("ctC2").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("2,")
                End If
                If Val(drow("ctC20").ToString()) > 0 And Val(drow("cC20").ToString()) - Val(drow("ctC20").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("20,")
                End If
                If Val(drow("ctC25").ToString()) > 0 And Val(drow("cC25").ToString()) - Val(drow("ctC25").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("25,")
                End If
                If Val(drow("ctC200").ToString()) > 0 And Val(drow("cC200").ToString()) - Val(drow("ctC200").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("200,")
                End If
                If Val(drow("ctC2000").ToString()) > 0 And Val(drow("cC2000").ToString()) - Val(drow("ctC2000").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("2000,")
                End If
                If Val(drow("ctC5").ToString()) > 0 And Val(drow("cC5").ToString()) - Val(drow("ctC5").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("5,")
                End If
                If Val(drow("ctC50").ToString()) > 0 And Val(drow("cC50").ToString()) - Val(drow("ctC50").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("50,")
                End If
                If Val(drow("ctC500").ToString()) > 0 And Val(drow("cC500").ToString()) - Val(drow("ctC500").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("500,")
                End If
                If Val(drow("ctC5000").ToString()) > 0 And Val(drow("cC5000").ToString()) - Val(drow("ctC5000").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("5000,")
                End If
                If Val(drow("ctCoins").ToString()) > 0 And Val(drow("cCoins").ToString()) - Val(drow("ctCoins").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("Coins,")
                End If
                If Val(drow("ctC250").ToString()) > 0 And Val(drow("cC250").ToString()) - Val(drow("ctC250").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("250,")
                End If
                If Val(drow("ctCoin1").ToString()) > 0 And Val(drow("cCoin1").ToString()) - Val(drow("ctCoin1").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("Coin 1,")
                End If
                If Val(drow("ctCoin2").ToString()) > 0 And Val(drow("cCoin2").ToString()) - Val(drow("ctCoin2").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("Coin 2,")
                End If
                If Val(drow("ctCoin5").ToString()) > 0 And Val(drow("cCoin5").ToString()) - Val(drow("ctCoin5").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("Coin 5,")
                End If
                If Val(drow("ctCoin10").ToString()) > 0 And Val(drow("cCoin10").ToString()) - Val(drow("ctCoin10").ToString()) < 0 Then
                    intCount = True
                    vStr.Append("Coin 10,")
                End If
                ' All shortages of the row are reported together. For example, short 100 and Coin
                ' 1 gives "Denominations:100,Coin 1" once the trailing comma is trimmed.
                If intCount = True Then
                    ErrorStr = "Denomination Short For Rejection " & drow("AlphaCode") & " " & drow("currencycode") & " Denominations:" & vStr.ToString.TrimEnd(","c) & "|"
                    Return False
                End If
                ' Reached only when no denomination is short. The row fails when Amount exceeds
                ' Closingbalance, for example 500 - 800 = -300.
                If Val(drow("Closingbalance").ToString()) - Val(drow("Amount").ToString()) < 0 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0659") & ": " & drow("AlphaCode") & " " & drow("currencycode") & "|"
                    Return False
                End If
                ' Fails when Clearbalance plus Amount is above zero. For example, Clearbalance
                ' -1000 and Amount 1200 give 200 and fail, so a row passes only while Clearbalance
                ' is at most minus Amount. This message also names TellerGLAcNo.
                If Val(drow("Clearbalance").ToString()) + Val(drow("Amount").ToString()) > 0 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0660") & ": " & drow("AlphaCode") & " " & drow("currencycode") & " " & drow("TellerGLAcNo") & "|"
                    Return False
                End If
            Next
            ' Reached only when every row passed all three tests, including when no rows came
            ' back.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForRejection", gModuleName)
        End Try
    End Function

    Public Function IsValidForGovt() As Boolean
        ' Starts valid and clears both description fields. Each missing detail below appends its
        ' own message and turns the result False without stopping, so all missing fields are
        ' reported in one call. ErrorStr is appended to, not cleared, so any text already in it
        ' stays in front.
        IsValidForGovt = True
        mvarGovtHeadDesc = ""
        mvarGovtSubHeadDesc = ""
        Try
            Dim objDailyTrn As bDailyTransactions
            Dim objGovtDetails As bTrnGovernment
            objDailyTrn = MyDailyTrn
            ' A missing details object makes the property reads below throw, and that exception is
            ' rethrown through LANVOVEXError.
            objGovtDetails = objDailyTrn.GovtDetailsObj
            ' Head and SubHead count as missing when zero. The three text fields count as missing
            ' when they compare equal to "", and VB string comparison treats Nothing as equal to
            ' "", so an unset field is reported too.
            If objGovtDetails.Head = 0 Then
                ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0166")
                IsValidForGovt = False
            End If
            If objGovtDetails.SubHead = 0 Then
                ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0167")
                IsValidForGovt = False
            End If
            If objGovtDetails.PartyName = "" Then
                ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0168")
                IsValidForGovt = False
            End If
            If objGovtDetails.RefNo = "" Then
                ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0169")
                IsValidForGovt = False
            End If
            If objGovtDetails.RefDescr = "" Then
                ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0170")
                IsValidForGovt = False
            End If
            objGovtDetails = Nothing
            objDailyTrn = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForGovt", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the result of bTokenMaster.ReleaseToken, and any exception is rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Private Function ReleaseToken(ByVal iBranchId As Integer, ByVal sTokenId As String) As Boolean
        Dim objTokenMaster As bTokenMaster
        Try
            objTokenMaster = New bTokenMaster
            Return objTokenMaster.ReleaseToken(iBranchId, sTokenId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReleaseToken", gModuleName)
        Finally
            objTokenMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever dTerminals.GetCashierTypeByCashierNo gives for the branch and cashier
    ''' number, unchanged.
    ''' </summary>
    Public Function GetCashierType(ByVal iBranchId As Integer, ByVal lgCashierNo As Integer) As Short
        Dim objData As dTerminals
        Try
            objData = New dTerminals

            Return objData.GetCashierTypeByCashierNo(iBranchId, lgCashierNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashierType", gModuleName)
        Finally
            objData = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns the table from dCashierTransactions.GetListForDeletion as it comes, for the given
    ''' branch and cashier. Nothing here filters or checks its rows.
    ''' </summary>
    Public Function GetListForDeletion(ByVal lgBranchId As Integer, ByVal lgCashierNo As Integer) As DataTable
        Dim objData As dCashierTransactions
        Dim dtblDelTrns As DataTable
        Try

            objData = New dCashierTransactions

            dtblDelTrns = objData.GetListForDeletion(lgBranchId, lgCashierNo)

            GetListForDeletion = dtblDelTrns

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDeletion", gModuleName)
        Finally
            objData = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns the name that gAccountName gives for the account number.
    ''' </summary>
    Public Function GetAcName(ByRef dblAcNo As Double) As String
        Try
            Return Me.gAccountName(dblAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcName", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Loads the account through bAccounts. When found, it copies the customer, name, currency and
    ''' type code into the party fields, runs the account's own validity check and fills the balance
    ''' fields. Then, by cash option and TrnSubOption, it checks that the account may take the
    ''' deposit or withdrawal and sets mvarVchTp. A cshOptionID other than 1 or 2 skips both option
    ''' checks.
    ''' </summary>
    Public Function IsValidAccount(ByVal AcNo As Double, ByVal cshOptionID As Object, Optional ByRef SerialNumber As Object = Nothing, Optional ByVal pIsFromTokenId As Boolean = False) As Boolean
        ' Cleared first so that a failed lookup does not leave the previous account's name or
        ' message behind.
        mvarAcName = ""
        ErrorStr = ""
        Dim objAccount As bAccounts
        IsValidAccount = True
        Dim Serial As Short
        Try
            objAccount = New bAccounts
            With objAccount
                If Not IsNothing(SerialNumber) Then
                    ' Serial stays 0 when no serial is passed, and Val turns non-numeric text into
                    ' 0. CShort throws for values beyond the Short range, and that exception is
                    ' rethrown through LANVOVEXError.
                    Serial = CShort(Val(SerialNumber))
                End If
                ' A False result ends the call with Msg0171. In that case the other party fields
                ' keep the values of the previous call, and only mvarAcName is reset.
                If .GetRecord(AcNo, Serial, 0, 0.0F, True, True) Then

                    CustomerNumber = .CustomerNumber
                    mvarAcName = .Name
                    PartyAcCurrency = .CurrencyCode
                    ' PartyAcType keeps its earlier value when the account has no type object.
                    If .AccountType IsNot Nothing Then
                        PartyAcType = .AccountType.AlphaCode
                    End If
                    ' A withdrawal started from a token skips the account's own validity check,
                    ' and every other case runs it. A deposit first sets CreditEntry so the check
                    ' is made for a credit. On failure the account's ErrorStr is copied and the
                    ' method stops.
                    If Not (pIsFromTokenId And cshOptionID = gConWithdrawal) Then
                        If cshOptionID = gConDeposit Then
                            .CreditEntry = True
                        End If
                        If Not .IsValidAccount() Then
                            IsValidAccount = False
                            ErrorStr = .ErrorStr
                            Exit Function
                        End If
                    End If

                    ' Savings, current, advances and loan accounts take both balances from
                    ' AccountMaster. Recurring deposit and GL/PL accounts do not, so for a
                    ' recurring deposit the two party balance fields keep whatever they held
                    ' before the call.
                    If .BaseType <> ConAccTypeRD And .BaseType <> ConAccTypeGLPL Then
                        PartyWithDrawalFund = .AccountMaster.WithdrawableFund
                        PartyClearBalance = .AccountMaster.ClearBalance
                    End If
                    ' A GL/PL balance is read per branch from bBranchGLPL, using the operating
                    ' branch when OperatedByBranchCode is set and mvarBranchCode otherwise.
                    ' ClosingBalance then feeds both party fields. For example,
                    ' OperatedByBranchCode 0 with mvarBranchCode 12 reads branch 12's record. If
                    ' no branch record exists, both fields stay as they were.
                    If .BaseType = ConAccTypeGLPL Then
                        If objAccount.GLPL.OperatedByBranchCode <> 0 Then
                            AccountOprBranchCode = .GLPL.OperatedByBranchCode
                        End If
                        Dim objBranchGLPL As New bBranchGLPL
                        Dim lgBranchCode As Long = mvarBranchCode
                        If objAccount.GLPL.OperatedByBranchCode <> 0 Then
                            lgBranchCode = objAccount.GLPL.OperatedByBranchCode
                        End If

                        If objBranchGLPL.GetRecord(CInt(lgBranchCode), AcNo) Then
                            PartyWithDrawalFund = objBranchGLPL.ClosingBalance
                            PartyClearBalance = objBranchGLPL.ClosingBalance
                        End If
                        objBranchGLPL = Nothing
                    End If
                Else
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0171")
                    IsValidAccount = False
                    Exit Function
                End If

                ' Deposit rules: the base type decides which TrnSubOption values are allowed and
                ' which mvarVchTp value is set.
                If cshOptionID = gConDeposit Then
                    Select Case .BaseType
                        Case ConAccTypeGLPL
                            ' Each sub-option test below is a separate If, and since TrnSubOption
                            ' holds one value, at most one applies. A sub-option that none of them
                            ' names leaves a GL/PL deposit valid with mvarVchTp unchanged.
                            If TrnSubOption = CashierTrnSubOptionEnum.cshCrGeneral Then
                                ' In this nature range a general credit is refused with Msg0172
                                ' unless the account is teller type, a branch transaction GL/PL,
                                ' or operated by a branch other than this one. For example, an
                                ' account of another nature operated by branch 0 or by
                                ' mvarBranchCode fails.
                                If .GLPL.AccountNature > eAccountNature.ccOtherLiability And .GLPL.AccountNature <= eAccountNature.ccPurseFunds Then
                                    If (Not (.GLPL.AccountNature = eAccountNature.ccTellerType) And Not (.GLPL.AccountNature = eAccountNature.ccBranchTransactionGLPL)) AndAlso (.GLPL.OperatedByBranchCode = 0 Or .GLPL.OperatedByBranchCode = mvarBranchCode) Then
                                        IsValidAccount = False
                                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0172")
                                        Exit Function
                                    End If
                                    ' Whenever the account names an operating branch, including
                                    ' this branch itself, that code and its name are kept in
                                    ' PointerOppBrCode and PointerOppBrName.
                                    If .GLPL.OperatedByBranchCode > 0 Then
                                        PointerOppBrCode = .GLPL.OperatedByBranchCode
                                        PointerOppBrName = gBranchName(CInt(PointerOppBrCode))
                                    End If
                                    mvarVchTp = 1039
                                ' The ranges rely on the numeric order of eAccountNature. A nature
                                ' above ccPurseFunds up to ccDeficit sets 1040, the cash, treasury
                                ' and coin natures set 1, and any other nature is refused with
                                ' Msg0173.
                                ElseIf .GLPL.AccountNature > eAccountNature.ccPurseFunds And .GLPL.AccountNature <= eAccountNature.ccDeficit Then
                                    mvarVchTp = 1040
                                ElseIf .GLPL.AccountNature = eAccountNature.ccCashGLPL OrElse .GLPL.AccountNature = eAccountNature.ccTreasuryGLPL OrElse .GLPL.AccountNature = eAccountNature.ccCoinGLPL Then
                                    mvarVchTp = 1
                                Else
                                    IsValidAccount = False
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0173") & "|"
                                    Exit Function
                                End If
                            End If
                            ' Drafts, pay orders, government and utility credits each require the
                            ' matching GL/PL nature and set mvarVchTp to 2, 3, 5 or 9
                            ' respectively.
                            If TrnSubOption = CashierTrnSubOptionEnum.cshCrDrafts Then
                                If .GLPL.AccountNature <> eAccountNature.ccDraftsGLPL Then
                                    IsValidAccount = False
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0174") & "|"
                                    Exit Function
                                Else
                                    mvarVchTp = 2
                                End If
                            End If
                            If TrnSubOption = CashierTrnSubOptionEnum.cshCrPayOrder Then
                                If .GLPL.AccountNature <> eAccountNature.ccPayOrdersGLPL Then
                                    IsValidAccount = False
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0175") & "|"
                                    Exit Function
                                Else
                                    mvarVchTp = 3
                                End If
                            End If
                            If TrnSubOption = CashierTrnSubOptionEnum.cshCrGovt Then
                                If .GLPL.AccountNature <> eAccountNature.ccGovtGLPL Then
                                    IsValidAccount = False
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0176") & "|"
                                    Exit Function
                                Else
                                    mvarVchTp = 5
                                End If
                            End If
                            If TrnSubOption = CashierTrnSubOptionEnum.cshCrUtility Then
                                If .GLPL.AccountNature <> eAccountNature.ccUtilityGLPL Then
                                    IsValidAccount = False
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0177") & "|"
                                    Exit Function
                                Else
                                    mvarVchTp = 9
                                End If
                            End If
                        ' Savings, current, loan and base type 4 accounts accept only the general
                        ' credit. Base type 4 sets mvarVchTp to 32 and the others set 1.
                        Case ConAccTypeCA, ConAccTypeSB, ConAccTypeLoan, ConAccTypeOther
                            If TrnSubOption <> CashierTrnSubOptionEnum.cshCrGeneral Then
                                IsValidAccount = False
                                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0178") & "|"
                                Exit Function
                            End If
                            If .BaseType = ConAccTypeOther Then
                                mvarVchTp = 32
                            Else
                                mvarVchTp = 1
                            End If
                        Case ConAccTypeRD
                            ' A recurring deposit needs the instalment sub-option and a nonzero
                            ' serial. Serial is 0 when SerialNumber was omitted or not numeric, so
                            ' such a call fails here with Msg0180.
                            If TrnSubOption <> CashierTrnSubOptionEnum.cshCrRDInst Then
                                IsValidAccount = False
                                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0179") & "|"
                                Exit Function
                            ElseIf Serial = 0 Then
                                IsValidAccount = False
                                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0180") & "|"
                                Exit Function
                            End If
                            If .SchemeNature <> "R" Then
                                IsValidAccount = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0181") & "|"
                                Exit Function
                            End If
                            ' Unlike the checks above, these two failures do not exit. No later
                            ' code applies to a deposit, though, so the method still returns False
                            ' with the message appended. Only an open recurring scheme that passes
                            ' IsValidForRecurringInstalment gets mvarVchTp 52.
                            If .DepositMaster.Status = ConStatusMaturedClosed Then
                                IsValidAccount = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0182") & "|"
                            ElseIf .DepositMaster.IsValidForRecurringInstalment() Then
                                mvarVchTp = 52
                            Else
                                IsValidAccount = False
                                ErrorStr = ErrorStr & .DepositMaster.ErrorStr
                            End If

                    End Select
                End If
                ' Withdrawal rules. A base type listed in no Case, like the types with the empty
                ' Case, passes with mvarVchTp unchanged.
                If cshOptionID = gConWithdrawal Then
                    Select Case .BaseType
                        Case ConAccTypeGL, ConAccTypeOP, ConAccTypePL, ConAccTypeSS, ConAccTypeGSS
                        Case ConAccTypeGLPL
                            ' These Ifs run in sequence, so when a nature falls in a range and
                            ' also equals drafts, pay orders or cash, the later specific test
                            ' decides mvarVchTp. Government, utility and cancelled-draft natures
                            ' fail with their own messages without exiting; nothing follows them,
                            ' so the method returns False.
                            If .GLPL.AccountNature > eAccountNature.ccOtherLiability And .GLPL.AccountNature <= eAccountNature.ccPurseFunds Then
                                mvarVchTp = 1039
                            ElseIf .GLPL.AccountNature > eAccountNature.ccPurseFunds And .GLPL.AccountNature <= eAccountNature.ccDeficit Then
                                mvarVchTp = 1040
                            End If
                            If .GLPL.AccountNature = eAccountNature.ccDraftsGLPL Then
                                mvarVchTp = 2
                            End If
                            If .GLPL.AccountNature = eAccountNature.ccPayOrdersGLPL Then
                                mvarVchTp = 3
                            End If
                            If .GLPL.AccountNature = eAccountNature.ccCashGLPL Then
                                mvarVchTp = 1
                            End If
                            If .GLPL.AccountNature = eAccountNature.ccGovtGLPL Then
                                IsValidAccount = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0183") & "|"
                            End If
                            If .GLPL.AccountNature = eAccountNature.ccUtilityGLPL Then
                                IsValidAccount = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0184") & "|"
                            End If
                            If .GLPL.AccountNature = eAccountNature.ccDraftsCancelledGLPL Then
                                IsValidAccount = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0185") & "|"
                            End If

                        Case ConAccTypeCA, ConAccTypeSB, ConAccTypeLoan, ConAccTypeOther
                            ' POAExists is refreshed only for these account types, so for others
                            ' it keeps its value from an earlier call. CLng rounds the Double
                            ' account number to a whole number for the lookup.
                            POAExists = IsAccountHavingPOA(CLng(AcNo))
                            mvarVchTp = 1
                        Case ConAccTypeRD
                            ' A recurring deposit can be withdrawn only on a call from a token.
                            ' That path also skipped the account validity check above, and it sets
                            ' no mvarVchTp here.
                            If Not pIsFromTokenId Then
                                IsValidAccount = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0187") & "|"
                                Exit Function
                            End If
                    End Select
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", gModuleName)
        Finally
            objAccount = Nothing
        End Try
    End Function
End Class
