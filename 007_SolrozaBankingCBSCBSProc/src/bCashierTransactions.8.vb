' Partial business logic for cashier transactions: tracking denomination counts, deciding whether
' a teller entry must be diverted for authorisation, filtering diverted entries by user level, and
' marking transfers as received by a cashier. Many methods read or overwrite shared instance state
' (AcNo, OptionId, TrnSubOption, Amount, CashierID, the mvar denomination fields and rsMain), so
' calling one can change the values another sees afterwards. Data-layer work goes through
' dCashierTransactions, and lookups use helper business objects such as bCurrency, bUsers and
' bBranchMaster. Most methods catch any exception and rethrow it through LANVOVEXError with their
' own name and gModuleName.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc.bMisc
Imports Solroza.Banking.CBS.CBSProc.dorroVanChartMaster
Imports Solroza.Banking.CBS.CBSProc.BusinessCommon
Imports Solroza.Banking.CBS.CBSProc.bCashier
Imports Solroza.Banking.CBS.CBSEnums.EnumTransactionModules
Imports Solroza.Banking.CBS.Common

Partial Public Class bCashierTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Sets the dnUpdate denomination counts from the entered mvar counts. When OptionId is 7, each
    ''' entered count adjusts the running total instead of replacing it: CrDr = 1 subtracts and any
    ''' other CrDr adds. For example, dnUpdateC500 = 10 with mvarC500 = 3 gives 7 when CrDr is 1 and
    ''' 13 otherwise. A zero entered count leaves the total as it was.
    ''' </summary>
    Public Sub FillDenominationValues()
        Try
            If mvarOptionID = 7 Then
                ' IIf evaluates both branches before choosing one, so both the subtraction and the
                ' addition are always computed. Only the result picked by CrDr is stored.
                dnUpdateC10000 = IIf(mvarC10000 <> 0, IIf(mvarCrDr = 1, dnUpdateC10000 - mvarC10000, dnUpdateC10000 + mvarC10000), dnUpdateC10000)
                dnUpdateC5000 = IIf(mvarC5000 <> 0, IIf(mvarCrDr = 1, dnUpdateC5000 - mvarC5000, dnUpdateC5000 + mvarC5000), dnUpdateC5000)
                dnUpdateC2000 = IIf(mvarC2000 <> 0, IIf(mvarCrDr = 1, dnUpdateC2000 - mvarC2000, dnUpdateC2000 + mvarC2000), dnUpdateC2000)
                dnUpdateC1000 = IIf(mvarC1000 <> 0, IIf(mvarCrDr = 1, dnUpdateC1000 - mvarC1000, dnUpdateC1000 + mvarC1000), dnUpdateC1000)
                dnUpdateC500 = IIf(mvarC500 <> 0, IIf(mvarCrDr = 1, dnUpdateC500 - mvarC500, dnUpdateC500 + mvarC500), dnUpdateC500)
                dnUpdateC200 = IIf(mvarC200 <> 0, IIf(mvarCrDr = 1, dnUpdateC200 - mvarC200, dnUpdateC200 + mvarC200), dnUpdateC200)
                dnUpdateC100 = IIf(mvarC100 <> 0, IIf(mvarCrDr = 1, dnUpdateC100 - mvarC100, dnUpdateC100 + mvarC100), dnUpdateC100)
                dnUpdateC50 = IIf(mvarC50 <> 0, IIf(mvarCrDr = 1, dnUpdateC50 - mvarC50, dnUpdateC50 + mvarC50), dnUpdateC50)
                dnUpdateC25 = IIf(mvarC25 <> 0, IIf(mvarCrDr = 1, dnUpdateC25 - mvarC25, dnUpdateC25 + mvarC25), dnUpdateC25)
                dnUpdateC20 = IIf(mvarC20 <> 0, IIf(mvarCrDr = 1, dnUpdateC20 - mvarC20, dnUpdateC20 + mvarC20), dnUpdateC20)
                dnUpdateC10 = IIf(mvarC10 <> 0, IIf(mvarCrDr = 1, dnUpdateC10 - mvarC10, dnUpdateC10 + mvarC10), dnUpdateC10)
                dnUpdateC5 = IIf(mvarC5 <> 0, IIf(mvarCrDr = 1, dnUpdateC5 - mvarC5, dnUpdateC5 + mvarC5), dnUpdateC5)
                dnUpdateC2 = IIf(mvarC2 <> 0, IIf(mvarCrDr = 1, dnUpdateC2 - mvarC2, dnUpdateC2 + mvarC2), dnUpdateC2)
                dnUpdateC1 = IIf(mvarC1 <> 0, IIf(mvarCrDr = 1, dnUpdateC1 - mvarC1, dnUpdateC1 + mvarC1), dnUpdateC1)
                dnUpdateCoins = IIf(mvarCoins <> 0, IIf(mvarCrDr = 1, dnUpdateCoins - mvarCoins, dnUpdateCoins + mvarCoins), dnUpdateCoins)
                dnUpdateC250 = IIf(mvarC250 <> 0, IIf(mvarCrDr = 1, dnUpdateC250 - mvarC250, dnUpdateC250 + mvarC250), dnUpdateC250)
                dnUpdateCoin1 = IIf(mvarCoin1 <> 0, IIf(mvarCrDr = 1, dnUpdateCoin1 - mvarCoin1, dnUpdateCoin1 + mvarCoin1), dnUpdateCoin1)
                dnUpdateCoin2 = IIf(mvarCoin2 <> 0, IIf(mvarCrDr = 1, dnUpdateCoin2 - mvarCoin2, dnUpdateCoin2 + mvarCoin2), dnUpdateCoin2)
                dnUpdateCoin5 = IIf(mvarCoin5 <> 0, IIf(mvarCrDr = 1, dnUpdateCoin5 - mvarCoin5, dnUpdateCoin5 + mvarCoin5), dnUpdateCoin5)
                dnUpdateCoin10 = IIf(mvarCoin10 <> 0, IIf(mvarCrDr = 1, dnUpdateCoin10 - mvarCoin10, dnUpdateCoin10 + mvarCoin10), dnUpdateCoin10)

            Else
                ' For any option other than 7, each count is overwritten with the entered value,
                ' so earlier totals are discarded.
                dnUpdateC10000 = mvarC10000
                dnUpdateC5000 = mvarC5000
                dnUpdateC2000 = mvarC2000
                dnUpdateC1000 = mvarC1000
                dnUpdateC500 = mvarC500
                dnUpdateC200 = mvarC200
                dnUpdateC100 = mvarC100
                dnUpdateC50 = mvarC50
                dnUpdateC25 = mvarC25
                dnUpdateC20 = mvarC20
                dnUpdateC10 = mvarC10
                dnUpdateC5 = mvarC5
                dnUpdateC2 = mvarC2
                dnUpdateC1 = mvarC1
                dnUpdateCoins = mvarCoins
                dnUpdateC250 = mvarC250
                dnUpdateCoin1 = mvarCoin1
                dnUpdateCoin2 = mvarCoin2
                dnUpdateCoin5 = mvarCoin5
                dnUpdateCoin10 = mvarCoin10
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillDenominationValues", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only when Amount is zero, and then puts message Msg0188 in ErrorStr. Any other
    ''' amount returns True. Whether the entry must wait for authorisation is reported through
    ''' blnToDivert, which starts as False.
    ''' </summary>
    Public Function IsValidTeller(ByRef blnToDivert As Boolean, ByVal BranchGrade As Integer) As Boolean
        Dim LimitAmount As Decimal
        IsValidTeller = True
        blnToDivert = False
        Try
            If Amount = 0 Then
                IsValidTeller = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0188") & "|"
                Exit Function
            End If
            ' A zero TrnSubOption is derived from the account first, because the OptionId 1 check
            ' below depends on it.
            If TrnSubOption = 0 Then
                Call SetTrnSubOption()
            End If

            If OptionId = 1 Then
                ' Under OptionId 1, only the general credit sub-option is compared against the
                ' limit. Every other sub-option is diverted whatever the amount.
                If TrnSubOption = CashierTrnSubOptionEnum.cshCrGeneral Then
                    LimitAmount = GetLevelLimit(CashierID, TransLevelLimitList.mCash, BranchGrade, mvarCurrencyCode)
                    ' The limit comes from GetLevelLimit for this cashier, branch grade and
                    ' currency. For example, with a limit of 50000, an amount of 60000 diverts and
                    ' 50000 does not, because the test is strictly greater than.
                    If Amount > LimitAmount Then
                        blnToDivert = True
                    End If
                Else
                    blnToDivert = True
                End If
            End If

            ' OptionId 2 checks the amount against its own limit type, regardless of TrnSubOption.
            If OptionId = 2 Then
                LimitAmount = GetLevelLimit(CashierID, TransLevelLimitList.cCash, BranchGrade, mvarCurrencyCode)
                If Amount > LimitAmount Then
                    blnToDivert = True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidTeller", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Sets TrnSubOption from the account's base type, and only when OptionId is 1. GLPL accounts
    ''' map by account nature; a GLPL nature not listed leaves TrnSubOption unchanged. RD accounts
    ''' become the RD instalment sub-option, and every other base type becomes the general credit
    ''' sub-option.
    ''' </summary>
    Private Sub SetTrnSubOption()
        Try
            If OptionId = 1 Then
                Select Case gBaseType(AcNo)
                    Case EnumAccountsLedgerBaseType.GLPL
                        Select Case gAccountNature(AcNo)
                            Case GLPLAccountNatureEnum.gDraftsPOs
                                TrnSubOption = CashierTrnSubOptionEnum.cshCrDrafts
                            Case GLPLAccountNatureEnum.gDDPOs
                                TrnSubOption = CashierTrnSubOptionEnum.cshCrPayOrder
                            Case GLPLAccountNatureEnum.gGovernmentDues
                                TrnSubOption = CashierTrnSubOptionEnum.cshCrGovt
                            Case GLPLAccountNatureEnum.gUtilityPayments
                                TrnSubOption = CashierTrnSubOptionEnum.cshCrUtility
                            Case Else
                        End Select
                    Case EnumAccountsLedgerBaseType.RDAccount
                        TrnSubOption = CashierTrnSubOptionEnum.cshCrRDInst
                    Case Else
                        TrnSubOption = CashierTrnSubOptionEnum.cshCrGeneral
                End Select
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetTrnSubOption", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the diverted entries for the branch, minus the rows that pUserID may not authorise.
    ''' For each row, the operator's and this user's levels are fetched, and the row is deleted when
    ''' the operator's level is greater than or equal to the user's.
    ''' </summary>
    Public Function GetListToAuthoriseDivertedTrn(ByVal pBranchId As Integer, ByVal pUserID As Integer) As DataTable
        Dim rsTemp As DataTable
        Dim objDCashier As dCashierTransactions
        Dim SOperatorLevel As Short
        Dim SSuperVisorLevel As Short
        Dim rr As DataRow
        Try
            objDCashier = New dCashierTransactions
            rsTemp = objDCashier.GetListToAuthoriseDivertedTrn(pBranchId)
            If rsTemp.Rows.Count <> 0 Then
                For Each rr In rsTemp.Rows
                    ' AcNo, OptionId and TrnSubOption are instance fields. After the loop they
                    ' hold the values from the last row processed.
                    AcNo = rr.Item("AcNo")
                    OptionId = rr.Item("OptionId")
                    Call SetTrnSubOption()
                    ' Both levels are reset before each lookup so that values from the previous
                    ' row cannot carry over if FetchLevels does not set them.
                    SOperatorLevel = 0
                    SSuperVisorLevel = 0
                    Call FetchLevels(rr.Item("Operator"), pUserID, SOperatorLevel, SSuperVisorLevel)
                    If SOperatorLevel >= SSuperVisorLevel Then
                        ' DataRow.Delete on a row loaded from the database marks it as Deleted
                        ' rather than removing it. The returned table still contains such rows
                        ' until AcceptChanges is called.
                        rr.Delete()
                    End If
                Next
            End If
            GetListToAuthoriseDivertedTrn = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToAuthoriseDivertedTrn", gModuleName)
        Finally
            objDCashier = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The levels come back only through the ByRef arguments. The Boolean result of CheckLevels is
    ''' not used, and empty strings are passed in place of the two string arguments.
    ''' </summary>
    Private Sub FetchLevels(ByVal pOperator As Integer, ByVal pSprId As Integer, ByRef retOprLvl As Short, _
                            ByRef retSprLvl As Short)
        Dim blnResult As Boolean
        Dim objUsers As bUsers
        Try
            objUsers = New bUsers()
            blnResult = objUsers.CheckLevels(retOprLvl, retSprLvl, pOperator, "", pSprId, "")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FetchLevels", gModuleName)
        Finally
            objUsers = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Thin wrapper that returns the data layer's list for the branch unchanged.
    ''' </summary>
    Public Function GetListForOnlyDenominationEntry(ByVal pBranchId As Integer) As DataTable
        Dim objDCashier As dCashierTransactions
        Try
            objDCashier = New dCashierTransactions
            GetListForOnlyDenominationEntry = objDCashier.GetListForOnlyDenominationEntry(pBranchId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForOnlyDenominationEntry", gModuleName)
        Finally
            objDCashier = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inserts one bulletin-board message (MessageID 2) saying that the current voucher, DailyAuto,
    ''' was authorised for denomination entry. It expires one day after TrnDate, and MaxCount is 1.
    ''' The result is the insert's success flag.
    ''' </summary>
    Private Function SendToBulletinBoard() As Boolean
        Dim objBulletin As bBulletinBoard
        Try
            objBulletin = New bBulletinBoard
            With objBulletin
                .BranchCode = BranchCode
                .DailyAuto = DailyAuto
                .TrnDate = TrnDate
                .UserId = CashierID
                .NodeID = EntryNode
                .MessageID = 2
                .LevelID = GetUserLevel(CashierID)
                .Particulars = "Cashier Voucher No:" & DailyAuto & " authorised for denomination entry"
                .Expired = 0
                .MaxCount = 1
                .ExpiryDate = DateAdd(DateInterval.Day, 1, TrnDate)
                SendToBulletinBoard = .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SendToBulletinBoard", gModuleName)
        Finally
            objBulletin = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the passing level from gPassingLevel. If that lookup throws, 99 is returned instead
    ''' of raising an error.
    ''' </summary>
    Private Function GetUserLevel(ByVal pUserID As Integer) As Short
        Try
            GetUserLevel = gPassingLevel(pUserID)
        Catch ex As Exception
            GetUserLevel = 99
        Finally
        End Try
    End Function
    ''' <summary>
    ''' True when the power-of-attorney list for the account has at least one row. Any exception is
    ''' swallowed and gives False.
    ''' </summary>
    Private Function IsAccountHavingPOA(ByVal pAcno As Long) As Boolean
        Dim rsTemp As DataTable
        Dim objBPA As bPowerOfAttorney
        Try
            objBPA = New bPowerOfAttorney()
            rsTemp = objBPA.GetList(pAcno)
            IsAccountHavingPOA = False
            If rsTemp.Rows.Count > 0 Then IsAccountHavingPOA = True
        Catch exp As Exception
            IsAccountHavingPOA = False
        Finally
            objBPA = Nothing
        End Try
    End Function

    Public Function MarkFundsTrfRecdByCashier(ByVal pPassInd As TransactionPassRejectEnum, ByVal pAutoNo As Integer, _
                  ByVal pCashierNo As Integer, ByVal pTrnDate As Object, ByVal pBranchId As Integer, ByVal pUserID As Integer, ByVal pNodeId As Integer) As Boolean

    End Function

    ''' <summary>
    ''' For a reject, the stored entry is marked Rejected and updated in place, with blnReject set.
    ''' Otherwise the loaded entry is reused as a template and inserted as a new received entry
    ''' (OptionId 5, CrDr 1, authorised, Status 0). The original entry is then re-read and saved
    ''' with RecdByCashier set to 1.
    ''' </summary>
    Public Function MarkAsRecdByCashier(ByVal pPassInd As TransactionPassRejectEnum, ByVal pAutoNo As Integer, _
                     ByVal pCashierNo As Integer, ByVal pTrnDate As Object, ByVal pBranchId As Integer, ByVal pUserID As Integer, ByVal pNodeId As Integer) As Boolean
        Dim blnResult As Boolean
        Try
            ' AndAlso means GetRecord runs here only on a reject. If a reject's record is not
            ' found, execution falls through and GetRecord is called again below.
            If pPassInd = TransactionPassRejectEnum.Reject AndAlso Me.GetRecord(pAutoNo, pTrnDate, pBranchId) Then
                Me.Status = TransactionStatusEnum.Rejected
                blnReject = True
                Return Me.InsertUpdateRecord(DataUpdateEnum.Update, False, 0)
            End If
            ' When no record is found, the function result is never assigned, so it returns False.
            If Me.GetRecord(pAutoNo, pTrnDate, pBranchId) Then
                With Me
                    ' Auto is cleared, and the date, branch, cashier, node and user are
                    ' overwritten from the arguments. This way the insert writes a new row rather
                    ' than altering the loaded one.
                    Auto = 0
                    TrnDate = pTrnDate
                    BranchCode = pBranchId
                    CashierNumber = pCashierNo
                    EntryNode = pNodeId
                    Authorised = 1
                    Status = 0
                    CashierID = pUserID
                    ToCashierNo = 0
                    RecdByCashier = 1
                    OptionId = 5
                    CrDr = 1
                    blnResult = Me.InsertUpdateRecord(DataUpdateEnum.Insert, False, 0)
                    If blnResult = True Then
                        ' objDCashier here is the instance field, not a local. It is created only
                        ' when it has not been set yet.
                        If objDCashier Is Nothing Then
                            objDCashier = New dCashierTransactions
                        End If
                        ' The original entry is re-read into rsMain after the insert.
                        ' FillProperties and FillRs then round-trip it through the object's
                        ' properties, so that only RecdByCashier changes before the data layer
                        ' saves it. This also leaves the object's properties describing the
                        ' original entry.
                        rsMain = objDCashier.GetRecord(pAutoNo, pTrnDate, pBranchId, "")
                        If rsMain.Rows.Count > 0 Then
                            Call FillProperties()
                            RecdByCashier = 1
                            Call FillRs()
                            blnResult = objDCashier.InsertUpdateRecord(rsMain)
                        End If
                    End If
                    MarkAsRecdByCashier = blnResult
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAsRecdByCashier", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Thin wrapper that returns the data layer's list for the terminal and branch.
    ''' </summary>
    Public Function GetListToMarkAsRecdByCashier(ByVal pTerminalNo As Integer, ByVal pBranchId As Integer) As DataTable
        Dim objDCashier As dCashierTransactions
        Try
            objDCashier = New dCashierTransactions
            GetListToMarkAsRecdByCashier = objDCashier.GetListToMarkAsRecdByCashier(pTerminalNo, pBranchId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkAsRecdByCashier", gModuleName)
        Finally
            objDCashier = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Checks that the target branch exists and is in the same city as pCityID, filling
    ''' strBranchName when it is found. Both failure paths set ErrorStr (Msg0189 for a different
    ''' city, Msg0190 for an unknown branch). They then leave through Exit Function, which returns
    ''' the default False because pReturnValue is not returned on those paths.
    ''' </summary>
    Public Function IsValidForFundsTrf(ByVal pCityID As Short, ByVal pToBranchId As Integer, ByRef strBranchName As String) As Boolean
        Dim pReturnValue As Boolean = True
        Dim objBranch As bBranchMaster
        Try
            objBranch = New bBranchMaster()
            If objBranch.GetRecord(pToBranchId) = True Then
                strBranchName = objBranch.Name
                If objBranch.CityCode <> pCityID Then
                    pReturnValue = False
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0189") & "|"
                    Exit Function
                End If
            Else
                pReturnValue = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0190") & "|"
                Exit Function
            End If

            Return pReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForFundsTrf", gModuleName)
        Finally
            objBranch = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when a cashier-account record exists for the current branch, pUserID and
    ''' currency. In that case poutTellerAcno holds its teller GL account. poutTellerGLAcEntryReqd
    ''' is set only when the bank parameters load; otherwise it keeps the caller's value.
    ''' </summary>
    Private Function GetTellerGLAcno(ByVal pUserID As Integer, _
                                  ByRef poutTellerAcno As Double, Optional ByRef sMsg As String = "", _
                                  Optional ByRef poutTellerGLAcEntryReqd As Boolean = False) As Boolean
        Dim objBankPara As bBankParameters
        Dim objCashierAccounts As bCashierAccounts

        Try

            ' The outputs are cleared first, so a missing cashier account leaves poutTellerAcno at
            ' 0.
            poutTellerAcno = 0
            sMsg = ""

            objBankPara = New bBankParameters()
            If objBankPara.GetRecord() = True Then
                If objBankPara.TellerGLAcEntryReqd = 0 Then
                    poutTellerGLAcEntryReqd = False
                Else
                    poutTellerGLAcEntryReqd = True
                End If
            End If

            objCashierAccounts = New bCashierAccounts()
            If objCashierAccounts.GetRecord(mvarBranchCode, pUserID, mvarCurrencyCode) Then
                poutTellerAcno = objCashierAccounts.TellerGLAcNo
                GetTellerGLAcno = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTellerGLAcno", gModuleName)
        Finally
            objBankPara = Nothing
            objCashierAccounts = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Appends each event message to NotifyEventMsg followed by a "|" separator. For example, "A"
    ''' and then "B" produce "A|B|".
    ''' </summary>
    Private Sub MyDailyTrn_NotifyEventMsg(ByRef strEventMsg As String) Handles MyDailyTrn.NotifyEventMsg
        NotifyEventMsg = NotifyEventMsg & strEventMsg & "|"
    End Sub
    Private Sub PostDailyTrn_NotifyEventMsg(ByRef strEventMsg As String) Handles PostDailyTrn.NotifyEventMsg
        NotifyEventMsg = NotifyEventMsg & strEventMsg & "|"
    End Sub
    Property C99() As Integer
        Get
            C99 = mvarC99
        End Get
        Set(ByVal Value As Integer)
            mvarC99 = Value
        End Set
    End Property
    ''' <summary>
    ''' Resets every denomination count, the previous-day (P-prefixed) counts, the balances and the
    ''' totals on the passed cashier object to zero. The two dates become DBNull and the currency
    ''' becomes an empty string.
    ''' </summary>
    Private Function InitCashierObj(ByRef CashierObj As bCashier) As Boolean
        Try
            With CashierObj
                .C1 = 0
                .C10 = 0
                .C100 = 0
                .C1000 = 0
                .C10000 = 0
                .C2 = 0
                .C20 = 0
                .C25 = 0
                .C200 = 0
                .C2000 = 0
                .C5 = 0
                .C50 = 0
                .C500 = 0
                .C5000 = 0
                .Coins = 0
                .P1 = 0
                .P10 = 0
                .P100 = 0
                .P1000 = 0
                .P10000 = 0
                .P2 = 0
                .P20 = 0
                .P25 = 0
                .P200 = 0
                .P2000 = 0
                .P5 = 0
                .P50 = 0
                .P500 = 0
                .P5000 = 0
                .pCoins = 0
                .C250 = 0
                .Coin1 = 0
                .Coin2 = 0
                .Coin5 = 0
                .Coin10 = 0
                .P250 = 0
                .PCoin1 = 0
                .PCoin2 = 0
                .PCoin5 = 0
                .PCoin10 = 0
                .OpeningBalance = 0
                .ClosingBalance = 0
                .Receipt = 0
                .Payment = 0
                .POpeningBalance = 0
                .PClosingBalance = 0
                .BalanceDate = System.DBNull.Value
                .PDate = System.DBNull.Value
                .Credit = 0
                .Debit = 0
                .CurrencyCode = ""
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InitCashierObj", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the currency's nostro GL account and fills the income and exchange accounts through
    ''' the ByRef arguments. If the currency is not found, the result is 0 and the ByRef arguments
    ''' keep the caller's values.
    ''' </summary>
    Public Function GetNOSTROGLAcno(ByVal pCurrencyCode As String, _
                                  ByRef poutIncomeGLAcno As Double, ByRef poutExchangeAcno As Double) As Double
        Dim objCurrency As New bCurrency

        Try
            If objCurrency.GetRecord(pCurrencyCode) Then
                GetNOSTROGLAcno = objCurrency.NostroGLAcno
                poutIncomeGLAcno = objCurrency.IncomeGLAcno
                poutExchangeAcno = objCurrency.ExchangeAcno
            End If
            objCurrency = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNOSTROGLAcno", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the currency's auction GL account, or 0 when the currency record is not found.
    ''' </summary>
    Private Function GetAuctionGLAcno(ByVal pCurrencyCode As String) As Double
        Dim objCurrency As New bCurrency

        Try
            If objCurrency.GetRecord(pCurrencyCode) Then
                GetAuctionGLAcno = objCurrency.AuctionGLAcNo
            End If
            objCurrency = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuctionGLAcno", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the currency's pointer-commission P&amp;L account, or 0 when the currency record is
    ''' not found.
    ''' </summary>
    Private Function GetCommissionPLAcno(ByVal pCurrencyCode As String) As Double
        Dim objCurrency As New bCurrency

        Try
            If objCurrency.GetRecord(pCurrencyCode) Then
                GetCommissionPLAcno = objCurrency.PointerCommPLAcno
            End If
            objCurrency = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCommissionPLAcno", gModuleName)
        End Try
    End Function
End Class
