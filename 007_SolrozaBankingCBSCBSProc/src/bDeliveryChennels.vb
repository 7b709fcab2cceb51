' Serves delivery-channel queries: ATM and phone-banking lists, forex rates, balances, statements,
' cheque and bill status, deposit, interest and standing-instruction details, and stop-payment
' requests. It does this by calling data-layer and business objects and shaping their results into
' DataTables, Boolean flags or delimited strings. Rights-checked operations first call
' bDeliveryChannelRights.GetLimits and compare the caller's user level with the returned option
' level before they read or change account data. Methods share state only through the public
' ErrorStr field. GetGroupBalance depends on the pipe-terminated account list that
' GetGroupAccountsForMobileBank builds. Most string results put "^" between fields and "|" after
' each record, while the two by-date statements put tabs between fields.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Business layer for the delivery channels. Most methods create a data or business object,
''' forward the call and wrap any exception with LANVOVEXError, passing the method name and
''' g_modName. Failures that are not exceptions come back as False or Nothing, with the reason
''' in ErrorStr.
''' </summary>
Public Class bDeliveryChennels
    Inherits BusinessCommon

    ''' <summary>
    ''' A literal string, so renaming or moving the class does not change the module name reported
    ''' in wrapped errors.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDeliveryChennels"

    ''' <summary>
    ''' Set just before a method returns False, Nothing or an empty result, to a business message or
    ''' a rights-layer error; for level refusals it is the message, a "|" and the rights warning
    ''' text. No method here clears it on success, so read it only right after a call that failed.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Passed unchanged to the data layer to filter statement and last-transaction rows; All (3) is
    ''' the default wherever the parameter is optional.
    ''' </summary>
    Public Enum CRDRType
        Credit = 1
        Debit = 2
        All = 3
    End Enum

    ''' <summary>
    ''' Returns the full city list from bCities in the byCode list option, the same for every
    ''' channel; the table is passed back as is, so an empty list comes back as an empty table, not
    ''' Nothing.
    ''' </summary>
    Public Function GetCityList(ByVal pChannelID As eDeliveryChannels) As DataTable
        Try
            Dim l_bCities As bCities
            l_bCities = New bCities
            l_bCities = New bCities
            GetCityList = l_bCities.GetList(myListOptions.byCode)
            l_bCities = Nothing

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetCityList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the channel's ATM rows, optionally for one city; unlike GetCityList, a query with no
    ''' rows gives Nothing, so callers must test for Nothing before reading Rows.
    ''' </summary>
    Public Function GetATMList(ByVal pChannelID As eDeliveryChannels, Optional ByVal pCityID As Object = Nothing) As DataTable
        Try
            Dim l_dDeliveryChennels As Solroza.Banking.CBS.CBSData.dDeliveryChennels
            Dim l_rsQueue As DataTable
            l_dDeliveryChennels = New Solroza.Banking.CBS.CBSData.dDeliveryChennels
            l_rsQueue = New DataTable
            l_dDeliveryChennels = New Solroza.Banking.CBS.CBSData.dDeliveryChennels

            ' An omitted city reaches the data layer as an empty string; a supplied value of any
            ' type is converted with CStr first, so a numeric city id 12 is sent as "12".
            If IsNothing(pCityID) Then
                l_rsQueue = l_dDeliveryChennels.GetATMList(pChannelID, "", Nothing)
            Else
                l_rsQueue = l_dDeliveryChennels.GetATMList(pChannelID, CStr(pCityID), Nothing)
            End If
            ' An empty result is turned into Nothing here; this mapping is the only difference
            ' between this method's result and the raw data-layer table.
            If l_rsQueue.Rows.Count <> 0 Then
                GetATMList = l_rsQueue
            Else
                GetATMList = Nothing
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetATMList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as GetATMList, but the city goes through CStr directly with no Nothing test, so
    ''' an omitted city is not swapped for an explicit empty string here.
    ''' </summary>
    Public Function GetPhoneMobileBankNos(ByVal pChannelID As eDeliveryChannels, Optional ByVal pCityID As Object = Nothing) As DataTable
        Try
            Dim l_dDeliveryChennels As Solroza.Banking.CBS.CBSData.dDeliveryChennels
            Dim l_rsQueue As DataTable
            l_dDeliveryChennels = New Solroza.Banking.CBS.CBSData.dDeliveryChennels
            l_rsQueue = New DataTable
            l_dDeliveryChennels = New Solroza.Banking.CBS.CBSData.dDeliveryChennels

            l_rsQueue = l_dDeliveryChennels.GetPhoneMobileBankNos(pChannelID, CStr(pCityID), Nothing)
            ' No rows gives Nothing rather than an empty table.
            If l_rsQueue.Rows.Count <> 0 Then
                GetPhoneMobileBankNos = l_rsQueue
            Else
                GetPhoneMobileBankNos = Nothing
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetPhoneMobileBankNos", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Margins come straight from the data layer for the channel; an empty result is returned as
    ''' Nothing.
    ''' </summary>
    Public Function GetSecuritywiseMargins(ByVal pChannelID As eDeliveryChannels) As DataTable
        Try
            Dim l_dDeliveryChennels As Solroza.Banking.CBS.CBSData.dDeliveryChennels
            Dim l_rsQueue As DataTable
            l_rsQueue = New DataTable
            l_dDeliveryChennels = New Solroza.Banking.CBS.CBSData.dDeliveryChennels

            l_rsQueue = l_dDeliveryChennels.GetSecuritywiseMargins(pChannelID)
            If l_rsQueue.Rows.Count <> 0 Then
                GetSecuritywiseMargins = l_rsQueue
            Else
                GetSecuritywiseMargins = Nothing
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetSecuritywiseMargins", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loan purposes for the channel from the data layer; no rows gives Nothing, otherwise the
    ''' table as returned.
    ''' </summary>
    Public Function GetLoanPurposeList(ByVal pChannelID As eDeliveryChannels) As DataTable
        Try
            Dim l_dDeliveryChennels As Solroza.Banking.CBS.CBSData.dDeliveryChennels
            Dim l_rsQueue As DataTable
            l_dDeliveryChennels = New Solroza.Banking.CBS.CBSData.dDeliveryChennels
            l_rsQueue = New DataTable
            l_dDeliveryChennels = New Solroza.Banking.CBS.CBSData.dDeliveryChennels

            l_rsQueue = l_dDeliveryChennels.GetLoanPurposeList(pChannelID)
            If l_rsQueue.Rows.Count <> 0 Then
                GetLoanPurposeList = l_rsQueue
            Else
                GetLoanPurposeList = Nothing
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetLoanPurposeList", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Forex rates for the channel, optionally for one currency code; an omitted code is sent as an
    ''' empty string.
    ''' </summary>
    Public Function GetForexRates(ByVal pChannelID As eDeliveryChannels, Optional ByVal pCurrCode As Object = Nothing) As DataTable
        Try
            Dim l_dDeliveryChennels As Solroza.Banking.CBS.CBSData.dDeliveryChennels
            Dim l_rsQueue As DataTable
            l_dDeliveryChennels = New Solroza.Banking.CBS.CBSData.dDeliveryChennels
            l_rsQueue = New DataTable
            l_dDeliveryChennels = New Solroza.Banking.CBS.CBSData.dDeliveryChennels
            If IsNothing(pCurrCode) Then
                l_rsQueue = l_dDeliveryChennels.GetForexRates(pChannelID, "", Nothing)
            Else
                l_rsQueue = l_dDeliveryChennels.GetForexRates(pChannelID, CStr(pCurrCode), Nothing)
            End If
            ' As in the other list methods, zero rows gives Nothing.
            If l_rsQueue.Rows.Count <> 0 Then
                GetForexRates = l_rsQueue
            Else
                GetForexRates = Nothing
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetForexRates", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Builds a pipe-terminated list of the customer's account numbers, keeping rows whose Status
    ''' is not 9 and whose BaseType is above 1. Example: rows Acno 101 (Status 1, BaseType 2), 102
    ''' (Status 9, BaseType 3) and 103 (Status 1, BaseType 1) give "101|". The result starts as
    ''' Nothing and concatenation treats it as empty, so a customer with no qualifying accounts gets
    ''' Nothing, not "".
    ''' </summary>
    Public Function GetGroupAccounts(ByVal pCustId As Integer) As String
        Try
            Dim l_rowChilds As DataRow
            Dim l_dAcc As Solroza.Banking.CBS.CBSData.dAccounts
            Dim l_rsQueue As DataTable
            l_dAcc = New Solroza.Banking.CBS.CBSData.dAccounts
            l_rsQueue = New DataTable
            l_dAcc = New Solroza.Banking.CBS.CBSData.dAccounts
            l_rsQueue = New DataTable
            ' The second argument, 0, is passed unchanged to the data layer lookup by customer id.
            l_rsQueue = l_dAcc.GetListByCustomerID(pCustId, 0)
            With l_rsQueue
                For Each l_rowChilds In l_rsQueue.Rows
                    ' VB "And" does not short-circuit, so both Status and BaseType are read for
                    ' every row; with Option Strict Off the comparisons are late-bound on the
                    ' column values.
                    If l_rowChilds("Status") <> 9 _
                        And l_rowChilds("BaseType") > 1 Then
                        GetGroupAccounts = GetGroupAccounts & l_rowChilds("Acno") & "|"
                    End If
                Next
            End With
            l_rsQueue = Nothing
            l_dAcc = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetGroupAccounts", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Same list format as GetGroupAccounts with a narrower filter: Status not 9, BaseType from 2
    ''' through 6, and Authorised not 1. Example: an account with BaseType 7 or Authorised 1 is left
    ''' out. GetGroupBalance splits this string and relies on each number ending in "|".
    ''' </summary>
    Public Function GetGroupAccountsForMobileBank(ByVal pCustId As Integer) As String
        Try
            Dim l_rowChilds As DataRow
            Dim l_dAcc As Solroza.Banking.CBS.CBSData.dAccounts
            Dim l_rsQueue As DataTable
            l_dAcc = New Solroza.Banking.CBS.CBSData.dAccounts
            l_rsQueue = New DataTable
            l_dAcc = New Solroza.Banking.CBS.CBSData.dAccounts
            l_rsQueue = New DataTable
            l_rsQueue = l_dAcc.GetListByCustomerID(pCustId, 0)
            With l_rsQueue
                For Each l_rowChilds In l_rsQueue.Rows
                    ' All three conditions are evaluated for every row because "And" is not
                    ' short-circuiting; BaseType must satisfy 1 < BaseType < 7.
                    If l_rowChilds("Status") <> 9 _
                        And l_rowChilds("BaseType") > 1 And l_rowChilds("BaseType") < 7 _
                        And l_rowChilds("Authorised") <> 1 Then
                        GetGroupAccountsForMobileBank = GetGroupAccountsForMobileBank & l_rowChilds("Acno") & "|"
                    End If
                Next
            End With
            l_rsQueue = Nothing
            l_dAcc = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetGroupAccountsForMobileBank", g_modName)
        End Try
    End Function

    Public Function GetGovtUtilAcList(ByVal pGovt_Util As eGovtUtil) As DataTable
        Try
            Dim l_dDeliveryChannels As Solroza.Banking.CBS.CBSData.dDeliveryChennels
            Dim l_rsQueue As DataTable
            l_dDeliveryChannels = New Solroza.Banking.CBS.CBSData.dDeliveryChennels
            l_rsQueue = New DataTable

            Return Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetGovtUtilAcList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Fills the ByRef balance fields for one account after a rights check on OptBLRights and
    ''' returns True on success. On refusal, a missing account or a rights failure it returns False
    ''' with ErrorStr set, and the ByRef values keep whatever the caller passed in. Accounts with
    ''' BaseType 6 are totalled from their deposit list; every other base type is read from the
    ''' account master.
    ''' </summary>
    Public Function GetBalance(ByVal pChannelID As eDeliveryChannels _
                                , ByVal pUserLevel As Short _
                                , ByVal pAcno As Double _
                                , ByRef rpClearBal As Decimal _
                                , ByRef rpClearing As Decimal _
                                , ByRef rpDP As Decimal _
                                , ByRef rpShadowCr As Decimal _
                                , ByRef rpShadowDr As Decimal _
                                , ByRef rpWFund As Decimal _
                                , ByRef rpNetBal As Decimal _
                                , ByRef rpLimit As Decimal _
                                , ByRef rpLSancDate As Object _
                                , ByRef rpLRenDate As Object _
                                , ByRef rpName As Object) As Boolean
        Try
            Dim lRs As DataTable
            Dim l_bDeliveryChannelRights As bDeliveryChannelRights
            Dim l_bAccounts As bAccounts
            Dim l_bAccountMaster As bAccountMaster
            Dim l_bDepositMaster As bDepositMaster
            Dim l_MaxAmt As Decimal
            Dim l_OptLevel As Short
            Dim lChildAcDetails As Object
            lRs = New DataTable
            l_bDeliveryChannelRights = New bDeliveryChannelRights
            l_bAccounts = New bAccounts
            l_bAccountMaster = New bAccountMaster

            l_bDepositMaster = New bDepositMaster
            l_bDeliveryChannelRights = New bDeliveryChannelRights
            l_bAccounts = New bAccounts
            l_bAccountMaster = New bAccountMaster

            l_bDepositMaster = New bDepositMaster
            ' GetLimits fills l_MaxAmt and l_OptLevel by reference; only l_OptLevel is used here.
            ' When GetLimits itself fails, its own ErrorStr is copied in the Else branch.
            If l_bDeliveryChannelRights.GetLimits(pChannelID, eDeliveryChnlOpts.OptBLRights, _
                                                        pAcno, pUserLevel, l_MaxAmt, l_OptLevel) Then
                ' The caller's level must not exceed the option level. Example: pUserLevel 3
                ' against l_OptLevel 2 is refused with Msg0478, while 2 against 2 passes.
                If pUserLevel > l_OptLevel Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0478") & "|" & Trim(l_bDeliveryChannelRights.WarningStr)
                    GoTo ExitProc
                End If
                With l_bAccounts
                    ' Loads the account with no deposit number and both trailing flags True; a
                    ' failed load gives Msg0469 and False.
                    If Not .GetRecord(pAcno, Nothing, 0, 0.0F, True, True) Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0469")
                        GoTo ExitProc
                    End If
                    ' The branch is chosen on BaseType: 6 takes the deposit-list path, and any
                    ' other value reads the AccountMaster object cast to bAccountMaster.
                    If l_bAccounts.BaseType <> 6 Then
                        With CType(l_bAccounts.AccountMaster, bAccountMaster)
                            rpClearBal = .ClearBalance
                            rpName = l_bAccounts.Name
                            rpClearing = .PendingClg
                            rpDP = .DrawingPower
                            rpShadowCr = .ShadowCr
                            rpShadowDr = .ShadowDr
                            ' Working funds: clear balance plus drawing power plus shadow credits,
                            ' less shadow debits and the frozen amount. Example: 1000 + 500 + 200
                            ' - (300 + 100) = 1300.
                            rpWFund = .ClearBalance + .DrawingPower + .ShadowCr - (.ShadowDr + .FreezingAmount)
                            ' Net balance adds pending clearing and accumulated interest to the
                            ' clear balance. Example: 1000 + 50 + 20 = 1070.
                            rpNetBal = .ClearBalance + .PendingClg + .AccumulatedInt
                            rpLimit = .Limit
                            ' IIf evaluates both of its branches, and a missing sanction or
                            ' renewal date is returned as an empty string rather than Nothing.
                            rpLSancDate = IIf(IsNothing(.LimitSanctionedDate), "", .LimitSanctionedDate)
                            rpLRenDate = IIf(IsNothing(.LimitRenewalDate), "", .LimitRenewalDate)
                        End With
                    Else
                        ' All three flags are passed as False to the deposit list query for this
                        ' account.
                        lRs = l_bDepositMaster.GetList(pAcno, False, False, False)
                        ' A row count always converts to at least one digit, so this test passes
                        ' for every table; an empty table simply skips the loop and leaves
                        ' rpClearBal unchanged.
                        If Trim(CStr(lRs.Rows.Count)) <> "" Then
                            ' Each deposit adds its amount and interest, less part withdrawals, interest
                            ' paid and tax; an empty column counts as 0.
                            For Each lChildAcDetails In lRs.Rows
                                ' The total is added to the caller's rpClearBal rather than
                                ' replacing it, so callers must pass 0 to get only the deposit
                                ' total. Example row: columns 1 = 10000, 8 = 800, 9 = 0, 10 = 300,
                                ' 11 = 50 add 10000 + 800 - 350 = 10450.
                                rpClearBal = CDec(rpClearBal + (Val(lChildAcDetails(1) & "") + _
                                                Val(lChildAcDetails(8) & "")) - (Val(lChildAcDetails(9) & "") + _
                                                Val(lChildAcDetails(10) & "") + Val(lChildAcDetails(11) & "")))
                                rpName = l_bAccounts.Name
                            Next
                        End If
                    End If '<> BDS_TYPE
                End With
            Else
                ErrorStr = l_bDeliveryChannelRights.ErrorStr
                GoTo ExitProc
            End If
            ' Only the fall-through success path sets True; every GoTo ExitProc leaves the Boolean
            ' default of False.
            GetBalance = True
            Exit Function
' Reached only from refusal paths, because success exits just above; the references are released
' and the function returns False.
ExitProc:
            l_bDeliveryChannelRights = Nothing
            l_bAccountMaster = Nothing
            l_bAccounts = Nothing
            l_bDepositMaster = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBalance", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Builds one "^"-separated record per mobile-eligible account of the customer: branch name,
    ''' account number, clear balance, drawing power, available amount, currency, status and base
    ''' type, each record ending in "|". Returns False with Msg0481 when the customer has no such
    ''' accounts. Accounts whose record fails to load are skipped without an error.
    ''' </summary>
    Public Function GetGroupBalance(ByVal pChannelID As eDeliveryChannels, ByVal pUserLevel As Short, ByVal pCustId As Integer, _
                                    ByRef strResult As String) As Boolean
        ' These objects are created at declaration and again at the start of the Try block.
        Dim l_bDeliveryChannelRights As New bDeliveryChannelRights
        Dim l_bAccounts As New bAccounts
        Dim l_bBranchMaster As New bBranchMaster
        Try
            Dim l_ChildAccounts As Object
            Dim i As Short
            Dim l_sChildAcNos As String

            l_bDeliveryChannelRights = New bDeliveryChannelRights
            l_bAccounts = New bAccounts
            l_bBranchMaster = New bBranchMaster
            ' Cleared first, so on the no-accounts path the caller gets an empty string, not stale
            ' data.
            strResult = ""
            l_sChildAcNos = GetGroupAccountsForMobileBank(pCustId)
            If Trim(l_sChildAcNos) <> "" Then
                l_ChildAccounts = Split(l_sChildAcNos, "|")
                ' The trailing "|" leaves an empty last element, which the loop skips. Example:
                ' "101|102|" splits to {"101","102",""}, UBound is 2 and i runs 0 to 1.
                For i = 0 To UBound(l_ChildAccounts) - 1
                    With l_bAccounts
                        ' Val turns the account-number text into a Double; a text that does not
                        ' parse gives 0.
                        If .GetRecord(Val(l_ChildAccounts(i)), Nothing, 0, 0.0F, True, True) Then
                            ' The branch is looked up per account only to supply the branch name
                            ' for the record's first field.
                            l_bBranchMaster.GetRecord(.BranchCode)
                            If l_bAccounts.BaseType <> 6 Then
                                ' Available amount = (ClearBalance + DrawingPower +
                                ' AccumulatedInt) - FreezingAmount. Example: (1000 + 500 + 20) -
                                ' 100 = 1420.
                                strResult = strResult _
                                  & l_bBranchMaster.Name & "^" _
                                  & .AcNo & "^" _
                                  & .AccountMaster.ClearBalance & "^" _
                                  & .AccountMaster.DrawingPower & "^" _
                                  & ((.AccountMaster.ClearBalance + .AccountMaster.DrawingPower + .AccountMaster.AccumulatedInt) - .AccountMaster.FreezingAmount) & "^" _
                                  & .CurrencyCode & "^" _
                                  & CStr(.Status) & "^" _
                                  & .BaseType & "|"
                            Else
                                ' For BaseType 6 accounts the three amount fields are written as
                                ' 0, so the record keeps all eight fields.
                                strResult = strResult _
                                  & l_bBranchMaster.Name & "^" _
                                  & .AcNo & "^" _
                                  & CStr(0) & "^" _
                                  & CStr(0) & "^" _
                                  & CStr(0) & "^" _
                                  & .CurrencyCode & "^" _
                                  & CStr(.Status) & "^" _
                                  & .BaseType & "|"
                            End If
                        End If
                    End With
                Next 'i
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0481")
                GoTo ExitProc
            End If
            ' True even if some accounts failed to load; strResult then simply has fewer records.
            GetGroupBalance = True
            Exit Function
ExitProc:
            l_bDeliveryChannelRights = Nothing
            l_bAccounts = Nothing
            l_bBranchMaster = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetGroupBalance", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Forwards to the data layer with defaults of 5 transactions, both credit and debit, over the
    ''' last 6 months. CLng rounds the Double account number to the nearest whole number, with ties
    ''' going to the even value, and throws for values beyond the Long range; LANVOVEXError then
    ''' wraps that exception.
    ''' </summary>
    Public Function GetLastFiveTrn(ByVal pChannelID As eDeliveryChannels, ByVal pAcno As Double, Optional ByVal NumberOfTransactions As Short = 5, Optional ByVal bytCRDR As CRDRType = CRDRType.All, Optional ByVal pLastMonths As Short = 6) As String
        Try
            Dim l_dDeliveryChannels As CBSData.dDeliveryChennels
            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            GetLastFiveTrn = l_dDeliveryChannels.GetLastFiveTrn(pChannelID, CLng(pAcno), NumberOfTransactions, bytCRDR, pLastMonths)
            l_dDeliveryChannels = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetLastFiveTrn", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns a statement for the date range after a rights check on PARTYSTMT. The Summary format
    ''' is a fixed-width text report with a running balance; any other format is a "^"/"|" delimited
    ''' dump of the raw rows. On refusal or when there are no rows it returns Nothing and sets
    ''' ErrorStr.
    ''' </summary>
    Public Function GetPartyStatement(ByVal pChannelID As eDeliveryChannels _
                                , ByVal pUserLevel As Short _
                                , ByVal pAcno As Double _
                                , ByVal pSDate As Date _
                                , ByVal pEDate As Date _
                                , ByVal pFormat As eStatementFormat) As String
        Try
            Dim l_dDeliveryChannels As CBSData.dDeliveryChennels
            Dim l_bBalances As bBalances
            Dim l_bDeliveryChannelRights As bDeliveryChannelRights
            Dim l_rsQueue As DataTable
            Dim l_MaxAmt As Decimal
            Dim l_OptLevel As Short
            Dim l_rowRepayment As DataRow
            Dim lStrParticulars As String
            Dim lOpeningBalance As Decimal
            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            l_bBalances = New bBalances
            l_rsQueue = New DataTable
            l_bDeliveryChannelRights = New bDeliveryChannelRights

            l_bDeliveryChannelRights = New bDeliveryChannelRights
            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            l_bBalances = New bBalances
            l_rsQueue = New DataTable
            With l_bDeliveryChannelRights
                If .GetLimits(pChannelID, eDeliveryChnlOpts.PARTYSTMT, _
                              pAcno, pUserLevel, l_MaxAmt, l_OptLevel) Then
                    If pUserLevel > l_OptLevel Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0478") & "|" & Trim(l_bDeliveryChannelRights.WarningStr)
                        GoTo ExitProc
                    End If
                    ' Always asks for both credit and debit rows and passes False as the last
                    ' flag; the GetPartyStatementByDateNew variant passes True.
                    l_rsQueue = l_dDeliveryChannels.GetPartyStatement(pChannelID, pAcno, pSDate, pEDate, CRDRType.All, False)
                    With l_rsQueue
                        If .Rows.Count = 0 Then
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0482")
                            GoTo ExitProc
                        End If

                        ' Both date arguments are the start date; lOpeningBalance is filled by
                        ' reference and is the base for the running balance.
                        l_bBalances.GetOpeningBalForSpecificDates(pAcno, _
                        pSDate, pSDate, lOpeningBalance)

                        If pFormat = eStatementFormat.Summary Then
                            ' The header lays out the columns that the rows below fill: date 10
                            ' characters, particulars 25, two spaces, cheque number 8, withdrawal
                            ' 13, deposit 13 and balance 15, so the balance column starts at
                            ' position 71.
                            GetPartyStatement = "Date" & Space(6) & "Particulars" & Space(14) & " CheqNo" & Space(2) _
                                                & "    Withdrawal" & Space(3) & "   Deposit" & Space(6) _
                                                & " Balance" & Space(8) & vbCrLf
                            GetPartyStatement = GetPartyStatement & New String("-"c, 87) & vbCrLf
                            ' "Opening Balance" is 15 characters plus 56 spaces, which puts its
                            ' amount at position 71, the same column as each row's running
                            ' balance.
                            GetPartyStatement = GetPartyStatement & "Opening Balance" & Space(56) & AmtFmtC(lOpeningBalance, 15) & vbCrLf
                            For Each l_rowRepayment In l_rsQueue.Rows
                                ' Particulars are cut to 25 characters, then padded back to 25
                                ' after trimming, so a 10-character text gets 15 spaces.
                                lStrParticulars = Left(l_rowRepayment("ToBy"), 25)
                                ' The cheque field is always 8 characters: a number padded to 8,
                                ' or for a zero or DBNull cheque a single space plus 7 spaces of
                                ' padding.
                                GetPartyStatement = GetPartyStatement _
                                            & VB6.Format(l_rowRepayment("TrnDate"), "DD-MM-YY") & Space(2) _
                                            & Trim(lStrParticulars) & Space(25 - Len(Trim(lStrParticulars))) _
                                            & Space(2) _
                                            & IIf(IsDBNull(l_rowRepayment!ChequeNumber) Or l_rowRepayment("ChequeNumber") = 0, " ", l_rowRepayment("ChequeNumber")) _
                                            & Space(8 - Len(IIf(IsDBNull(l_rowRepayment!ChequeNumber), 0, l_rowRepayment("ChequeNumber"))))
                                ' Rows with CrDr above 4 reduce the balance and go in the
                                ' withdrawal column; all others increase it and go in the deposit
                                ' column. Example: opening 1000, a CrDr 5 row of 200 gives 800,
                                ' then a CrDr 1 row of 50 gives 850.
                                If l_rowRepayment!CrDr > 4 Then
                                    lOpeningBalance = lOpeningBalance - l_rowRepayment("Amount")
                                    GetPartyStatement = GetPartyStatement & AmtFmt(l_rowRepayment("Amount"), 13)
                                    GetPartyStatement = GetPartyStatement & Space(13) & AmtFmtC(lOpeningBalance, 15) & vbCrLf
                                Else
                                    lOpeningBalance = lOpeningBalance + l_rowRepayment("Amount")
                                    GetPartyStatement = GetPartyStatement & Space(13) & AmtFmt(l_rowRepayment("Amount"), 13)
                                    GetPartyStatement = GetPartyStatement & AmtFmtC(lOpeningBalance, 15) & vbCrLf
                                End If
                            Next
                            ' The closing line reuses the opening-line layout and shows the final
                            ' running balance; it has no trailing line break.
                            GetPartyStatement = GetPartyStatement & "Closing Balance" & Space(56) & AmtFmtC(lOpeningBalance, 15)
                        Else
                            ' Non-summary output is the raw rows through GetStrings, with "^"
                            ' between fields and "|" between records; the opening balance is
                            ' fetched but not included in this form.
                            GetPartyStatement = GetStrings(l_rsQueue, "^", "|")
                            Exit Function
                        End If
                    End With
                Else
                    ErrorStr = l_bDeliveryChannelRights.ErrorStr
                    GoTo ExitProc
                End If
            End With
            ' The success exit for the Summary format, skipping the cleanup that would reset the
            ' result to Nothing.
            Exit Function
ExitProc:
            l_rsQueue = Nothing
            l_bBalances = Nothing
            l_dDeliveryChannels = Nothing
            l_bDeliveryChannelRights = Nothing
            ' Every path that reaches this label returns Nothing, and ErrorStr holds the reason.
            GetPartyStatement = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetPartyStatement", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' No rights check; the account and cheque numbers are rounded to Long with CLng, and the data
    ''' layer's status string is returned unchanged.
    ''' </summary>
    Public Function GetChequeStatus(ByVal pChannelID As eDeliveryChannels _
                                , ByVal pAcno As Double _
                                , ByVal pChqNo As Double) As String
        Try
            Dim l_dDeliveryChannels As CBSData.dDeliveryChennels
            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            GetChequeStatus = l_dDeliveryChannels.GetChequeStatus(pChannelID, CLng(pAcno), CLng(pChqNo))

            l_dDeliveryChannels = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetChequeStatus", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Registers a stop-payment for one cheque after a rights check on STOPPAYMENT. It returns True
    ''' only when the data layer reports success; a refusal, a rights failure or a failed stop gives
    ''' False with ErrorStr set. The limit amount from GetLimits is not compared with pAmt here.
    ''' </summary>
    Public Function StopPayCheque(ByVal pChannelID As eDeliveryChannels _
                                , ByVal pUserLevel As Short _
                                , ByVal pAcno As Double _
                                , ByVal pChqNo As Double _
                                , ByVal pAmt As Decimal _
                                , ByVal pParticulars As String) As Boolean
        Try
            Dim l_dDeliveryChannels As CBSData.dDeliveryChennels
            Dim l_bDeliveryChannelRights As bDeliveryChannelRights
            Dim l_MaxAmt As Decimal
            Dim l_OptLevel As Short
            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            l_bDeliveryChannelRights = New bDeliveryChannelRights
            l_bDeliveryChannelRights = New bDeliveryChannelRights
            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            With l_bDeliveryChannelRights
                If .GetLimits(pChannelID, eDeliveryChnlOpts.STOPPAYMENT, _
                              pAcno, pUserLevel, l_MaxAmt, l_OptLevel) Then
                    If pUserLevel > l_OptLevel Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0478") & "|" & Trim(l_bDeliveryChannelRights.WarningStr)
                        GoTo ExitProc
                    End If
                    ' The data-layer Boolean is written straight into the return value; on False
                    ' the method sets Msg0483 and leaves that False in place.
                    StopPayCheque = l_dDeliveryChannels.StopPayCheque(pChannelID, CLng(pAcno), _
                                                CLng(pChqNo), pAmt, pParticulars)

                    If Not StopPayCheque Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0483")
                        GoTo ExitProc
                    End If
                Else
                    ErrorStr = l_bDeliveryChannelRights.ErrorStr
                    GoTo ExitProc
                End If
            End With
            StopPayCheque = True
            Exit Function
ExitProc:
            l_dDeliveryChannels = Nothing
            l_bDeliveryChannelRights = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "StopPayCheque", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Reports a bill's progress as a pipe-separated string in rStatus. The calling code is first
    ''' resolved through bBillsControl to a bill code and base type; base types below 4 are read
    ''' through bocc and the rest through bobc. A normal record has nine fields: amount, bill date,
    ''' despatch date, then status, amount and date for purchase or discount, and again for
    ''' realisation or receipt. Returns False only when the calling code is unknown.
    ''' </summary>
    Public Function GetBillsStatus(ByVal pChannelID As eDeliveryChannels, ByVal pBranchId As Integer, ByVal pBillsCallingCode As String, ByVal pBillNo As Short, ByVal pBillYear As Short, ByRef rStatus As String) As Boolean
        Try
            Dim l_ocBillBaseType As Short
            Dim l_ocBillCode As Short
            Dim lBills As bBillsControl
            Dim l_obocc As bocc
            Dim l_oboocc As bobc
            l_obocc = New bocc
            l_oboocc = New bobc
            lBills = New bBillsControl
            lBills = New bBillsControl
            ' An unknown calling code gives Msg0484 and False, and rStatus is left as the caller
            ' passed it.
            If lBills.GetRecord(pBillsCallingCode) Then
                l_ocBillCode = lBills.Code
                l_ocBillBaseType = lBills.BaseType
                lBills = Nothing
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0484")
                GoTo exitproc
            End If
            ' The base type picks which bill object is read; the two objects use different flag
            ' types: Boolean properties on bocc and comparisons with 1 on bobc.
            If (l_ocBillBaseType < 4) Then
                l_obocc = New bocc
                With l_obocc
                    If .GetRecord(pBranchId, l_ocBillCode, pBillNo, pBillYear) Then
                        ' rStatus is overwritten here, so previous content is dropped once the
                        ' bill is found.
                        rStatus = .occamount & "|" & .occdate & "|"
                        ' An undespatched bill stops after the first two fields, and the text
                        ' lands in the tenth field: "amt|date" plus seven empty fields, then "Not
                        ' Despatched". The method still returns True.
                        If .despatched = 0 Then
                            rStatus = rStatus & "|||||||Not Despatched"
                            GetBillsStatus = True
                            Exit Function
                        Else
                            rStatus = rStatus & VB6.Format(.despatchdate, "dd-MMM-yyyy") & "|"
                        End If
                        ' A purchase is shown only when it is both marked and authorised;
                        ' otherwise three empty fields keep the positions.
                        If .ispurchased And .purchaseauthorised Then
                            rStatus = rStatus & "Purchased |" & .purchaseamount & "|" & VB6.Format(.purchasedate, "dd-MMM-yyyy") & "|"
                        Else
                            rStatus = rStatus & "|||"
                        End If
                        ' A realisation, when marked and authorised, wins over a receipt; three
                        ' empty fields are written when neither applies.
                        If .realised And .realiseauthorise Then
                            rStatus = rStatus & "Realised |" & .realiseamount & "|" & VB6.Format(.realisedate, "dd-MMM-yyyy") & "|"
                        ElseIf .Received And .receiveauthorised Then
                            rStatus = rStatus & "Received |" & .realiseamount & "|" & VB6.Format(.RecDate, "dd-MMM-yyyy") & "|"
                        Else
                            rStatus = rStatus & "|||"
                        End If
                    Else
                        ' A bill that is not found still returns True; the reason goes in the
                        ' tenth field after nine pipes and ErrorStr is not set, so callers must
                        ' read rStatus. The text is appended to the rStatus the caller passed in.
                        If .ErrorStr = "" Then
                            rStatus = rStatus & "|||||||||Bill not found"
                        Else
                            rStatus = rStatus & "|||||||||" & .ErrorStr
                        End If
                    End If
                End With
            Else
                l_oboocc = New bobc
                With l_oboocc
                    ' Same layout as the bocc branch, with flags tested against 1.
                    If .GetRecord(pBranchId, l_ocBillCode, pBillNo, pBillYear) Then
                        rStatus = .billamount & "|" & .BillDate & "|"
                        ' This branch also returns True for undespatched bills, through the
                        ' cleanup label rather than Exit Function.
                        If .isdespatched = 0 Then
                            rStatus = rStatus & "|||||||Not Despatched"
                            GetBillsStatus = True
                            GoTo exitproc
                        Else
                            rStatus = rStatus & VB6.Format(.despatchdate, "dd-MMM-yyyy") & "|"
                        End If
                        ' A purchase is checked before a discount, so a bill marked both shows
                        ' only "Purchased".
                        If .ispurchased = 1 And .purchaseauthorised = 1 Then
                            rStatus = rStatus & "Purchased |" & .purchaseamount & "|" & VB6.Format(.purchasedate, "dd-MMM-yyyy") & "|"
                        ElseIf .isdiscounted = 1 And .discountauthorised = 1 Then
                            rStatus = rStatus & "Discounted |" & .discountamount & "|" & VB6.Format(.discountdate, "dd-MMM-yyyy") & "|"
                        Else
                            rStatus = rStatus & "|||"
                        End If
                        ' A realisation takes precedence over a receipt; a receipt reports
                        ' recamount and RecDate.
                        If .isrealised = 1 And .realiseauthorised = 1 Then
                            rStatus = rStatus & "Realised |" & .realiseamount & "|" & VB6.Format(.realisedate, "dd-MMM-yyyy") & "|"
                        ElseIf .isreceived = 1 And .receiveauthorised = 1 Then
                            rStatus = rStatus & "Received |" & .recamount & "|" & VB6.Format(.RecDate, "dd-MMM-yyyy") & "|"
                        Else
                            rStatus = rStatus & "|||"
                        End If
                    Else
                        ' As in the bocc branch, a missing bill is reported inside rStatus while
                        ' the method returns True.
                        If .ErrorStr = "" Then
                            rStatus = rStatus & "|||||||||Bill not found"
                        Else
                            rStatus = rStatus & "|||||||||" & .ErrorStr
                        End If
                    End If
                End With
            End If
            GetBillsStatus = True
            Exit Function
exitproc:
            l_obocc = Nothing
            l_oboocc = Nothing
            lBills = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBillsStatus", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table unchanged; unlike the list methods above, an empty result
    ''' stays an empty table, not Nothing.
    ''' </summary>
    Public Function GetBillsLimitList(ByVal pChannelID As eDeliveryChannels, ByVal pAcno As Double) As DataTable
        Try
            Dim l_dBLimit As CBSData.dBillsLimit
            l_dBLimit = New CBSData.dBillsLimit
            l_dBLimit = New CBSData.dBillsLimit
            GetBillsLimitList = l_dBLimit.GetBillsLimitList(pAcno)

            l_dBLimit = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetBillsLimitList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' pAcno is converted to a Long, passed to the data layer and written back, so the caller's
    ''' variable ends up holding the rounded number. Example: 12345.6 becomes 12346. Returns True
    ''' when at least one deposit row comes back; rsDep is assigned in either case.
    ''' </summary>
    Public Function GetLastDepDetails(ByRef pAcno As Double, _
                                      ByRef rsDep As DataTable) As Boolean
        Try
            Dim l_dDeliveryChannels As CBSData.dDeliveryChennels
            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            Dim l_Acno As Long
            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            With l_dDeliveryChannels
                l_Acno = pAcno
                rsDep = .GetLastDepDetails(l_Acno)
                pAcno = l_Acno
            End With
            GetLastDepDetails = rsDep.Rows.Count <> 0
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetLastDepDetails", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Reads one deposit of an account through bAccounts and derives the due and remaining amounts.
    ''' Example: installment 500, 2 installments due, period 24 months and 10 paid give rpDueAmt
    ''' 1000 and rpMaxAmtAllow (24 - 10) * 500 = 7000. No rights check is made; a failed load copies
    ''' the account object's ErrorStr and returns False.
    ''' </summary>
    Public Function GetRDAcDetails(ByVal pChannelID As eDeliveryChannels _
                                   , ByVal pAcno As Double _
                                   , ByVal pDepNo As Short _
                                   , ByRef rpBalance As Decimal _
                                   , ByRef rpMatDate As Object _
                                   , ByRef rpInstAmt As Decimal _
                                   , ByRef rpDueAmt As Decimal _
                                   , ByRef rpMaxAmtAllow As Decimal) As Boolean
        Try
            Dim l_bAccounts As bAccounts
            Dim lDepositMaster As bDepositMaster
            l_bAccounts = New bAccounts
            l_bAccounts = New bAccounts
            With l_bAccounts
                If .GetRecord(pAcno, pDepNo, 0, 0.0F, True, True) Then
                    lDepositMaster = .DepositMaster
                    rpBalance = lDepositMaster.DepositAmount
                    rpMatDate = lDepositMaster.MaturityDate
                    rpInstAmt = lDepositMaster.InstallmentAmount
                    ' The due amount is the count of due installments times the installment
                    ' amount.
                    rpDueAmt = lDepositMaster.DueInstallament * lDepositMaster.InstallmentAmount
                    ' The most that may still be paid in is the unpaid months of the period times
                    ' the installment amount.
                    rpMaxAmtAllow = (lDepositMaster.PeriodMonth - lDepositMaster.PaidInstallment) * lDepositMaster.InstallmentAmount
                    lDepositMaster = Nothing
                Else
                    ErrorStr = .ErrorStr
                    GoTo ExitProc
                End If
            End With
            GetRDAcDetails = True
            Exit Function
ExitProc:
            l_bAccounts = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRDAcDetails", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Checks that interest on one deposit can be paid through the channel and works out the
    ''' payable amount and commission. The steps run in order: rights on OptIntPayment, the user
    ''' level, the channel parameters record, the deposit record, then the deposit's own validity
    ''' test. The first failing step sets ErrorStr and returns False.
    ''' </summary>
    Public Function IntPaymentAllowed(ByVal pChannelID As eDeliveryChannels, ByVal pUserLevel As Short, _
                                      ByVal pTDAcNo As Double, _
                                      ByVal pDepNo As Short, _
                                      ByRef rpIntAmount As Decimal, _
                                      ByRef rpPOComm As Decimal) As Boolean
        Try
            Dim l_MaxAmt As Decimal
            Dim l_OptLevel As Short
            Dim l_bDeliveryChannelRights As bDeliveryChannelRights
            Dim l_bCommission As bCommission
            Dim lDepositMaster As bDepositMaster
            Dim l_bDelChnlParameters As bDelChnlParameters

            l_bDeliveryChannelRights = New bDeliveryChannelRights
            l_bDelChnlParameters = New bDelChnlParameters
            lDepositMaster = New bDepositMaster
            l_bCommission = New bCommission
            l_bCommission = New bCommission
            l_bDelChnlParameters = New bDelChnlParameters
            l_bDeliveryChannelRights = New bDeliveryChannelRights
            With l_bDeliveryChannelRights
                If .GetLimits(pChannelID, eDeliveryChnlOpts.OptIntPayment, _
                              pTDAcNo, pUserLevel, l_MaxAmt, l_OptLevel) Then
                    ' Unlike the other rights checks in this class, the refusal message here
                    ' carries no "|" and warning text.
                    If pUserLevel > l_OptLevel Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0478")
                        GoTo ExitProc
                    End If

                    ' The channel parameters must load, because the commission pattern below is
                    ' read from them; otherwise Msg0490 is returned.
                    If Not l_bDelChnlParameters.GetRecord(Nothing) Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0490")
                        GoTo ExitProc
                    End If
                    lDepositMaster = New bDepositMaster
                    With lDepositMaster
                        ' A deposit that cannot be loaded gives Msg0501, and one that fails the
                        ' interest-payment test gives Msg0500.
                        If .GetRecord(pTDAcNo, pDepNo, 0, Nothing, 0, 0.0F) Then
                            If .IsValidForInterestPayment(Nothing) Then
                                ' Payable interest is the interest amount less interest already
                                ' paid and cumulative tax. Example: 1200 - (400 + 100) = 700.
                                rpIntAmount = .InterestAmount - (.InterestPaid + .CummulativeTax)
                                ' The pattern value is used as a condition under Option Strict
                                ' Off, so any non-zero pattern computes a commission on
                                ' rpIntAmount, and 0 means no commission.
                                If l_bDelChnlParameters.POCommPattern Then
                                    rpPOComm = l_bCommission.GetChargesAmount(ChargesPatternIdEnum.IntrstPymntCmsn, l_bDelChnlParameters.POCommPattern, rpIntAmount)
                                Else
                                    rpPOComm = 0
                                End If
                            Else
                                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0500")
                                GoTo ExitProc
                            End If
                        Else
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0501")
                            GoTo ExitProc
                        End If
                    End With

                Else
                    ErrorStr = l_bDeliveryChannelRights.ErrorStr
                    GoTo ExitProc
                End If
            End With
            IntPaymentAllowed = True
            Exit Function
ExitProc:
            l_bDelChnlParameters = Nothing
            l_bCommission = Nothing
            lDepositMaster = Nothing
            l_bDeliveryChannelRights = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "IntPaymentAllowed", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Lists the account's standing instructions as one record per instruction, 18 fields joined by
    ''' "^", each record ending in " |". No records gives an empty string, with Msg0508 in ErrorStr.
    ''' </summary>
    Public Function SIQuery(ByVal pChannelID As eDeliveryChannels, _
                              ByVal pAcno As Double) As String
        Try
            Dim l_rowChilds As DataRow
            Dim l_dDeliveryChannels As CBSData.dDeliveryChennels
            Dim l_rsQueue As DataTable
            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            With l_dDeliveryChannels
                l_rsQueue = .GetSIRecords(pAcno)
            End With

            With l_rsQueue
                ' Set before the row check, so the no-record path returns "" rather than Nothing.
                SIQuery = ""
                If l_rsQueue.Rows.Count = 0 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0508")
                    GoTo ExitProc
                End If
                For Each l_rowChilds In l_rsQueue.Rows
                    With l_rowChilds
                        ' The parentheses make each group join with & first; the + then
                        ' concatenates strings.
                        SIQuery = SIQuery + (.Item("Code") & "^" & .Item("SIdate") & "^")
                        ' A FixedVariable value of 1 prints "Fixed", and any other value prints
                        ' "Variable".
                        SIQuery = SIQuery + (IIf(.Item("FixedVariable") = 1, "Fixed", "Variable") & "^" & .Item("Period") & "^" & .Item("GracePeriod") & "^")
                        SIQuery = SIQuery & VB6.Format(.Item("NextMaturityDate"), "dd-MMM-YYYY") & "^" & VB6.Format(.Item("ExpiryDate"), "dd-MMM-YYYY") & "^"
                        ' The transaction type goes out as a description from gTrnTypeDesc, not as
                        ' the raw code.
                        SIQuery = SIQuery & VB6.Format(.Item("LastExecutedOn"), "dd-MMM-YYYY") & "^" & gTrnTypeDesc(.Item("TrnType")) & "^"
                        SIQuery = SIQuery + (.Item("Amount") & "^" & .Item("Commission") & "^" & .Item("TTcharges") & "^" & .Item("Exchange") & "^" & .Item("Postage") & "^" & .Item("SIcharges") & "^")
                        SIQuery = SIQuery + (.Item("Minbalance") & "^" & .Item("MultipleOf") & "^")
                        ' The last field is the credit account number with its name in brackets
                        ' from gAccountName, followed by the record terminator " |".
                        SIQuery = SIQuery & .Item("CreditAcno") & "(" & gAccountName(.Item("CreditAcno")) & ") |"
                    End With
                Next
            End With
ExitProc:
            l_dDeliveryChannels = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "SIQuery", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the demand-draft commission for an amount using the DDCommPattern from the channel
    ''' parameters; if the parameters do not load it returns 0 without setting ErrorStr.
    ''' </summary>
    Public Function GetDDCommission(ByVal pAmount As Decimal) As Decimal
        Try
            Dim l_bDelChnlParameters As New bDelChnlParameters
            Dim l_bCommission As bCommission
            l_bCommission = New bCommission
            l_bCommission = New bCommission
            l_bDelChnlParameters = New bDelChnlParameters
            If l_bDelChnlParameters.GetRecord(Nothing) Then
                GetDDCommission = l_bCommission.GetChargesAmount(ChargesPatternIdEnum.DDcommission, l_bDelChnlParameters.DDCommPattern, pAmount)
            Else
                GetDDCommission = 0
            End If
            l_bDelChnlParameters = Nothing
            l_bCommission = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetDDCommission", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Despite its name, strResult is a DataTable filled with the customer's deposit accounts. It
    ''' is handed back even when empty; in that case the method sets Msg0509 and returns False,
    ''' otherwise True.
    ''' </summary>
    Public Function GetDepAccounts(ByVal pChannelID As eDeliveryChannels, ByVal pCustId As Integer, ByRef strResult As DataTable) As Boolean
        Try
            Dim l_dDeliveryChannels As CBSData.dDeliveryChennels
            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            strResult = l_dDeliveryChannels.GetDepAccounts(pCustId)

            If strResult.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0509")
                GoTo ExitProc
            End If
            ' The success path falls through the label below, so it needs no Exit Function.
            GetDepAccounts = True
ExitProc:
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetDepAccounts", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Forwards the account number to bLocker.GetList and returns its table unchanged.
    ''' </summary>
    Public Function GetLockerTypes(ByVal pChannelID As eDeliveryChannels, ByVal pAcno As Double) As DataTable
        Try
            Dim l_bLocker As bLocker
            l_bLocker = New bLocker
            l_bLocker = New bLocker
            GetLockerTypes = l_bLocker.GetList(pAcno)

            l_bLocker = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetLockerTypes", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Unlike GetChequeStatus, the customer id and cheque number are forwarded without CLng
    ''' rounding, and the data layer's string is returned as is.
    ''' </summary>
    Public Function GetChequeStatusByCustID(ByVal pChannelID As eDeliveryChannels, ByVal pCustNo As Integer, ByVal pChqNo As Double) As String
        Try
            Dim l_dDeliveryChannels As CBSData.dDeliveryChennels
            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            GetChequeStatusByCustID = l_dDeliveryChannels.GetChequeStatusByCustID(pChannelID, pCustNo, pChqNo)
            l_dDeliveryChannels = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetChequeStatusByCustID", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Always asks the data layer with the ATM channel, whatever channel the caller is using.
    ''' </summary>
    Public Function GetLastFiveTrnForATM(ByVal pAcno As Double) As String
        Try
            Dim l_dDeliveryChannels As CBSData.dDeliveryChennels
            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            GetLastFiveTrnForATM = l_dDeliveryChannels.GetLastFiveTrnForATM(eDeliveryChannels.DelChnlATM, pAcno)

            l_dDeliveryChannels = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetLastFiveTrnForATM", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns statement rows for the range with no rights check, filtered by bytCRDR. Each record
    ''' has seven tab-separated fields ending in "|": date, CRDR code (first two characters),
    ''' particulars, amount, cheque number, currency and running balance. No rows gives Nothing with
    ''' Msg0482 in ErrorStr.
    ''' </summary>
    Public Function GetPartyStatementByDate(ByVal pChannelID As eDeliveryChannels _
                                , ByVal pUserLevel As Short _
                                , ByVal pAcno As Double _
                                , ByVal pSDate As Date _
                                , ByVal pEDate As Date _
                                , ByVal pFormat As eStatementFormat _
                                , Optional ByVal bytCRDR As CRDRType = CRDRType.All) As String
        Try
            Dim l_dDeliveryChannels As CBSData.dDeliveryChennels
            Dim l_bBalances As bBalances
            Dim l_rsQueue As DataTable
            Dim l_sTmpStr As String
            Dim lStrParticulars As String
            Dim lOpeningBalance As Decimal
            Dim l_sRecSep As String
            Dim l_rowRepayment As DataRow

            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            l_bBalances = New bBalances
            l_rsQueue = New DataTable
            l_sRecSep = ""

            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            l_bBalances = New bBalances
            l_rsQueue = New DataTable
            l_rsQueue = l_dDeliveryChannels.GetPartyStatement(pChannelID, pAcno, pSDate, pEDate, bytCRDR, False)
            With l_rsQueue
                ' On the no-row path the code falls through to the cleanup label, which sets the
                ' result to Nothing.
                If .Rows.Count = 0 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0482")
                Else
                    ' The running balance starts from the opening balance at the start date, as in
                    ' GetPartyStatement.
                    l_bBalances.GetOpeningBalForSpecificDates(pAcno, _
                                pSDate, pSDate, lOpeningBalance)
                    For Each l_rowRepayment In l_rsQueue.Rows
                        lStrParticulars = Left(l_rowRepayment("ToBy"), 25)
                        ' A DBNull date becomes an empty field; otherwise it is formatted as day,
                        ' short month name and four-digit year.
                        l_sTmpStr = IIf(IsDBNull(l_rowRepayment!TrnDate), "", CDate(l_rowRepayment("TrnDate")).ToString("dd-MMM-yyyy")) : l_sRecSep = l_sRecSep & l_sTmpStr & Chr(9)
                        ' The CRDR column is cut to its first two characters; DBNull becomes an
                        ' empty field.
                        l_sTmpStr = Left(IIf(IsDBNull(l_rowRepayment!CRDR), "", l_rowRepayment("CRDR")), 2) : l_sRecSep = l_sRecSep & l_sTmpStr & Chr(9)
                        l_sTmpStr = Trim(lStrParticulars) : l_sRecSep = l_sRecSep & l_sTmpStr & Chr(9)
                        ' Amounts use two decimals with at least one integer digit, so 1234.5
                        ' becomes "1234.50"; DBNull gives "0".
                        l_sTmpStr = IIf(IsDBNull(l_rowRepayment!Amount), 0, CDec(l_rowRepayment("Amount")).ToString("#0.00")) : l_sRecSep = l_sRecSep & l_sTmpStr & Chr(9)
                        l_sTmpStr = IIf(IsDBNull(l_rowRepayment!chequenumber), 0, CDec(l_rowRepayment("chequenumber"))) : l_sRecSep = l_sRecSep & l_sTmpStr & Chr(9)
                        l_sTmpStr = IIf(IsDBNull(l_rowRepayment!currencycode), "", l_rowRepayment("currencycode")) : l_sRecSep = l_sRecSep & l_sTmpStr & Chr(9)

                        ' Same rule as the summary statement: CrDr above 4 subtracts. Example:
                        ' opening 1000 and a CrDr 6 row of 250 give 750. A DBNull Amount would
                        ' reach this arithmetic unguarded even though the field above shows it as
                        ' 0.
                        If l_rowRepayment!CrDr > 4 Then
                            lOpeningBalance = lOpeningBalance - l_rowRepayment("Amount")
                        Else
                            lOpeningBalance = lOpeningBalance + l_rowRepayment("Amount")
                        End If
                        ' The balance is formatted by AmtFmtC at width 15 and closes the record
                        ' with "|".
                        l_sTmpStr = AmtFmtC(lOpeningBalance, 15) : l_sRecSep = l_sRecSep & l_sTmpStr & "|"
                    Next
                    ' Success exits here so the cleanup label below cannot replace the result with
                    ' Nothing.
                    GetPartyStatementByDate = l_sRecSep
                    Exit Function
                End If
            End With
            GetPartyStatementByDate = vbNullString
exitproc:
            l_rsQueue = Nothing
            l_bBalances = Nothing
            l_dDeliveryChannels = Nothing
            GetPartyStatementByDate = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetPartyStatementByDate ", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' A variant of GetPartyStatementByDate with three differences. The data layer is asked with
    ''' True as the last flag. The running balance starts from the account's current clear balance
    ''' from dAccountMaster. Each record has an extra value-date field, giving eight fields before
    ''' "|". The sign rule is reversed: rows with CrDr above 4 add to the balance and the others
    ''' subtract.
    ''' </summary>
    Public Function GetPartyStatementByDateNew(ByVal pChannelID As eDeliveryChannels _
                                , ByVal pUserLevel As Short _
                                , ByVal pAcno As Double _
                                , ByVal pSDate As Date _
                                , ByVal pEDate As Date _
                                , ByVal pFormat As eStatementFormat _
                                , Optional ByVal bytCRDR As CRDRType = CRDRType.All) As String
        Try
            Dim l_dDeliveryChannels As CBSData.dDeliveryChennels
            Dim l_bBalances As bBalances
            Dim l_rsQueue As DataTable
            Dim l_sTmpStr As String
            Dim lStrParticulars As String
            Dim lOpeningBalance As Decimal
            Dim l_sRecSep As String
            Dim l_rowRepayment As DataRow
            Dim l_dAccountMaster As CBSData.dAccountMaster
            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            l_bBalances = New bBalances
            l_rsQueue = New DataTable
            l_sRecSep = ""

            l_dDeliveryChannels = New CBSData.dDeliveryChennels
            l_bBalances = New bBalances
            l_rsQueue = New DataTable
            ' bytCRDR filters the rows as in GetPartyStatementByDate; the True flag is the only
            ' change in this call.
            l_rsQueue = l_dDeliveryChannels.GetPartyStatement(pChannelID, pAcno, pSDate, pEDate, bytCRDR, True)
            With l_rsQueue
                If .Rows.Count = 0 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0482")
                Else
                    l_dAccountMaster = New CBSData.dAccountMaster
                    ' The starting figure is the current clear balance, not an opening balance for
                    ' pSDate.
                    lOpeningBalance = l_dAccountMaster.GetOnlyClearBalance(pAcno)
                    For Each l_rowRepayment In l_rsQueue.Rows
                        ' Here a DBNull ToBy is turned into an empty string before truncation to
                        ' 25 characters.
                        lStrParticulars = Left(IIf(IsDBNull(l_rowRepayment!ToBy), "", l_rowRepayment("ToBy")), 25)
                        l_sTmpStr = IIf(IsDBNull(l_rowRepayment!TrnDate), "", CDate(l_rowRepayment("TrnDate")).ToString("dd-MMM-yyyy")) : l_sRecSep = l_sRecSep & l_sTmpStr & Chr(9)
                        l_sTmpStr = Left(IIf(IsDBNull(l_rowRepayment!CRDR), "", l_rowRepayment("CRDR")), 2) : l_sRecSep = l_sRecSep & l_sTmpStr & Chr(9)
                        l_sTmpStr = Trim(lStrParticulars) : l_sRecSep = l_sRecSep & l_sTmpStr & Chr(9)
                        l_sTmpStr = IIf(IsDBNull(l_rowRepayment!Amount), 0, CDec(l_rowRepayment("Amount")).ToString("#0.00")) : l_sRecSep = l_sRecSep & l_sTmpStr & Chr(9)
                        l_sTmpStr = IIf(IsDBNull(l_rowRepayment!chequenumber), 0, CDec(l_rowRepayment("chequenumber"))) : l_sRecSep = l_sRecSep & l_sTmpStr & Chr(9)
                        l_sTmpStr = IIf(IsDBNull(l_rowRepayment!currencycode), "", l_rowRepayment("currencycode")) : l_sRecSep = l_sRecSep & l_sTmpStr & Chr(9)
                        ' The value date is formatted like the transaction date and sits just
                        ' before the balance field.
                        l_sTmpStr = IIf(IsDBNull(l_rowRepayment!valuedate), "", CDate(l_rowRepayment("valuedate")).ToString("dd-MMM-yyyy")) : l_sRecSep = l_sRecSep & l_sTmpStr & Chr(9)

                        ' Reversed relative to the other statements. Example: from a clear balance
                        ' of 5000, a CrDr 6 row of 200 gives 5200, then a CrDr 2 row of 300 gives
                        ' 4900.
                        If l_rowRepayment!CrDr > 4 Then
                            lOpeningBalance = lOpeningBalance + l_rowRepayment("Amount")
                        Else
                            lOpeningBalance = lOpeningBalance - l_rowRepayment("Amount")
                        End If
                        ' Running balance at width 15, then the record terminator "|".
                        l_sTmpStr = AmtFmtC(lOpeningBalance, 15) : l_sRecSep = l_sRecSep & l_sTmpStr & "|"
                    Next
                    GetPartyStatementByDateNew = l_sRecSep
                    Exit Function
                End If
            End With
            ' Only the no-row path gets here; the label below then sets the result to Nothing.
            GetPartyStatementByDateNew = vbNullString
exitproc:
            l_rsQueue = Nothing
            l_bBalances = Nothing
            l_dDeliveryChannels = Nothing
            GetPartyStatementByDateNew = Nothing
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetPartyStatementByDate ", g_modName)
        End Try
    End Function
End Class
