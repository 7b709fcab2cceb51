' Provides the account business-layer operations used for internet banking setup, account
' statement lists, cash-on-hand lookup and choosing accounts to modify. Most methods create a
' dAccounts data object, forward their arguments and return its result. Every method rethrows
' failures through LANVOVEXError, tagged with a method name and gModuleName.
' UpdateInternetBankingDetails does most of the work. It reads the customer, creates or reuses one
' internet-banking user, writes menu rights and transaction-limit rows for each listed account,
' and then saves the customer's preferences. It records change-history rows under one shared batch
' number.
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bAccounts
    Inherits BusinessCommon
    Implements IDisposable

    'local variable(s) to hold property value(s)


    Function UpdateInternetBankingDetails(ByVal iCustomerNumber As Integer, ByVal iOpr As Integer, ByVal iSpr As Integer, ByRef pAcnoNos As String, Optional ByRef bFromActivationMDL As Boolean = False, Optional ByVal pCustEMail As String = "", Optional ByVal pTransEMail As String = "", Optional ByVal bEmailPwdRequired As Short = -1, Optional ByVal pMobNo As String = "", Optional ByVal pProviderId As Short = 0, Optional ByVal pSMSPwdRequired As Short = 0, Optional ByVal pEBankAllowed As Short = 0, Optional ByVal pThumbImpressionReq As Short = -1, Optional ByVal pSecurityQuestionReq As Short = -1, Optional ByVal pImageCaptchaReq As Short = -1, Optional ByVal pAllowAddressType As Short = 0) As Boolean
        'bFromActivationMDL should be True
        'when called from Account EBanking Activation Form

        Dim iUsr As bIBUserMaster = Nothing
        ' Creates or reuses the customer's internet-banking user and sets menu rights and limits
        ' for each account in pAcnoNos. It then saves the preferences and logs the changed fields.
        ' It returns True when it finishes. It returns False with nothing written when the
        ' customer is not found, or, outside the activation form, when the preferred user ID is
        ' blank.
        Dim iMnuRts As bIBMenuRights = Nothing
        Dim lIBTrnLmt As bIBTrnLmtMaster = Nothing
        Dim lCust As bCustomer = Nothing
        Dim n As Short
        ' Holds the array from splitting pAcnoNos on "|"; lAccountNos holds one entry split on
        ' "^".
        Dim lAcnoNos As Object
        Dim lAccountNos As Object
        Dim lAcno As Double
        Dim lBaseType As Short
        ' Reused for two results: first whether the customer was found, later whether a
        ' menu-rights row already exists for the account.
        Dim iActiveStatus As Boolean
        ' Once True, the user-master insert is skipped for every remaining account, so a customer
        ' gets at most one new user row per call.
        Dim lUseAcnoAsPrefUserID As Boolean
        Dim lUpdIBPrefID As Boolean
        Dim lNumUserId As Integer
        Dim lInternetAccNo As String = ""
        Dim lUserId As String
        Dim lMnuAccessRights As Boolean
        Dim lMnuTrnLmt As Boolean
        ' The user ID that menu-rights and limit rows are keyed on. CheckCustIDExists fills it for
        ' an existing user, and the insert branch fills it for a new one.
        Dim lAuthorisedIBAcNo As String = ""
        Dim lIBRec As Boolean
        Dim lResult As Boolean
        Dim lAccounts As dAccounts
        ' Starts as the default Date, so the IsDateNull checks load it once and every later
        ' account and change-log row reuses it.
        Dim lActDate As Date
        Dim lCardRecord As dCustomerCards
        Dim lAlertRecord As dCustomerAlerts
        Dim lIBSts As Short
        ' Zero means no change-history batch number has been taken yet.
        Dim lChangeCtr As Integer

        Try
            lCust = New bCustomer
            iActiveStatus = lCust.GetRecord(iCustomerNumber)
            ' Jumps to the label after Return True, leaving the Try block, so the function ends
            ' returning the default False.
            If Not iActiveStatus Then GoTo Err_Handler
            If bFromActivationMDL = False Then
                ' Outside the activation form the stored preferred ID must be non-blank; in
                ' activation mode CustIBPrefUserID is used as it already stands.
                If Trim(lCust.PrefIBUserID) = "" Then GoTo Err_Handler
                CustIBPrefUserID = lCust.PrefIBUserID
            End If

            iUsr = New bIBUserMaster()
            If iUsr IsNot Nothing Then

                ' Fills lInternetAccNo and lAuthorisedIBAcNo by reference when the customer
                ' already has a user.
                lIBRec = iUsr.CheckCustIDExists(iCustomerNumber, lInternetAccNo, lAuthorisedIBAcNo)

                If lIBRec = True Then
                    lUseAcnoAsPrefUserID = True
                    lUpdIBPrefID = True
                Else
                    lUpdIBPrefID = True
                    ' A customer with no user gets the next free numeric suffix for the preferred
                    ' ID; this becomes the first account's NumUserId.
                    lNumUserId = iUsr.GetNextMemberID(CustIBPrefUserID)
                End If
                lAcnoNos = Split(pAcnoNos, "|")
                ' The loop stops one short of UBound, so the last split element is ignored and the
                ' string must end with "|". For example, "100200000123^0^1^1|" splits into two
                ' elements and only the first is processed.
                For n = 0 To UBound(lAcnoNos) - 1
                    If n > 0 Then
                        ' Every account after the first takes the next suffix, e.g. 3, 4, 5,
                        ' though only an insert that is actually attempted uses it.
                        lNumUserId = lNumUserId + 1
                    End If
                    lAccountNos = Split(lAcnoNos(n), "^")
                    ' Each entry is account^baseType^rightsFlag^limitFlag. Val turns missing or
                    ' non-numeric parts into 0, so a flag is on only when its part is a non-zero
                    ' number.
                    lAcno = Val(lAccountNos(0))
                    lBaseType = Val(lAccountNos(1))
                    lMnuAccessRights = (Val(lAccountNos(2)) <> 0)
                    lMnuTrnLmt = (Val(lAccountNos(3)) <> 0)
                    ' A base type of 0 means "not given", and it is looked up from the account
                    ' number instead.
                    If lBaseType = 0 Then lBaseType = gBaseType(lAcno)

                    ' An existing user, or one inserted for an earlier account, needs no
                    ' user-master write.
                    If lUseAcnoAsPrefUserID = True Then
                    Else
                        With iUsr
                            .AcNo = lAcno
                            .Name = Trim(lCust.Name)
                            ' The branch code is the first four digits of the account number, e.g.
                            ' 100200000123 gives 1002.
                            .BranchCode = Val(Left(lAcno, 4))
                            .AlphaUserId = CustIBPrefUserID
                            .NumUserId = lNumUserId
                            ' Suffix 0 leaves the alpha ID as the user ID; suffix 3 with alpha ID
                            ' "ABC" gives "ABC3".
                            If lNumUserId = 0 Then
                                .UserId = .AlphaUserId
                            Else
                                .UserId = .AlphaUserId & lNumUserId
                            End If
                            .CustID = iCustomerNumber
                            .House = Trim(lCust.ResAddress1)
                            .Street = Trim(lCust.ResAddress2)
                            .Area = Trim(lCust.ResAddress3)
                            .City = Trim(lCust.ResCity)
                            .PinCode = lCust.ResPin
                            .Mobile = lCust.CellNo1
                            .CellProviderId = lCust.CellProvider1
                            .SMSPwdRequired = pSMSPwdRequired
                            ' Negative arguments leave these three settings as the object already
                            ' holds them.
                            If pThumbImpressionReq >= 0 Then .ThumbImpressionReq = pThumbImpressionReq
                            If pSecurityQuestionReq >= 0 Then .SecurityQuestionReq = pSecurityQuestionReq
                            If pImageCaptchaReq >= 0 Then .ImageCaptchaReq = pImageCaptchaReq
                            .AddressType = pAllowAddressType
                            .email = lCust.EmailID
                            .UsrType = "P"
                            .IsActive = 1
                            .EntryOperator = iOpr
                            .AuthOperator = iSpr
                            .IsPinGenerated = 0
                            .IsPinPrinted = 0
                            .Status = 0
                            .Authorised = 1
                            .EmailPwdRequired = bEmailPwdRequired
                            .OldUserId = lAcno
                            ' Set before the insert, so the rights and limit rows below use this
                            ' ID even if the insert fails.
                            lAuthorisedIBAcNo = .UserId 'Assign Authorised UserID
                            lResult = .InsertUpdateRecord(DataUpdateEnum.Insert)
                            ' Only a successful insert stops later inserts; after a failure the
                            ' next account tries again with the next suffix.
                            If lResult Then lUseAcnoAsPrefUserID = True
                        End With
                    End If
                    If lMnuAccessRights Then
                        lUserId = lAcno
                        iMnuRts = New bIBMenuRights
                        ' The found/not-found result picks Update or Insert further down.
                        iActiveStatus = iMnuRts.GetRecord(lAuthorisedIBAcNo, lAcno)

                        With iMnuRts
                            .UserId = lAuthorisedIBAcNo
                            .AcNo = lAcno
                            ' Base types not listed here keep whatever AccessRights the object
                            ' already held, whether loaded by GetRecord or set as defaults. The
                            ' limit flag replaces the base string with a second one.
                            Select Case lBaseType
                                Case 2, 3, 4
                                    'Loan, Cash Credit, Term Deposits, HirePurchase Etc.
                                    .AccessRights = "1101011111000000000000000011111111101"
                                    If lMnuTrnLmt = True Then .AccessRights = "1101011111110010011111111111111111111"
                                Case 5
                                    'Deposit Ac Rights
                                    .AccessRights = "1101100000000000000000000011111111101"
                                    If lMnuTrnLmt = True Then .AccessRights = "1101100000000001001111000011111111111"
                                    'Deposit A/c can be debited by TDS
                                Case 6
                                    'Deposit Ac Rights
                                    .AccessRights = "1111000100000000000000000011111111101"
                                    If lMnuTrnLmt = True Then .AccessRights = "1111000100001110001111000011111111111"
                                Case 11
                                    'Deposit Ac Rights
                                    .AccessRights = "1101100000000000000000000011111111101"
                                    If lMnuTrnLmt = True Then .AccessRights = "1101100000000000101111000011111111111"
                            End Select
                            If iActiveStatus = True Then
                                .InsertUpdateRecord(DataUpdateEnum.Update)
                            Else
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                        End With

                        Dim IBTrnLmtRec As Boolean
                        lIBTrnLmt = New bIBTrnLmtMaster
                        ' An existing limit row is left unchanged; only a missing row gets a new
                        ' default one.
                        IBTrnLmtRec = lIBTrnLmt.GetRecord(lAuthorisedIBAcNo, lAcno)
                        If IBTrnLmtRec Then GoTo SkipIBTrnLmtRec
                        With lIBTrnLmt
                            .UserId = lAuthorisedIBAcNo
                            .AcNo = lAcno
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End With
SkipIBTrnLmtRec:
                    Else
                        ' When the rights flag is off, both rows for the account and user are
                        ' deleted. Quotes in the user ID are doubled to keep the SQL string
                        ' literal intact.
                        iUsr.UpdateByExecuteCmd("Delete from IBMenuRights where AcNo = " & lAcno & " and UserId = '" & Replace(lAuthorisedIBAcNo, "'", "''") & "' ", 0, 0, Nothing)
                        iUsr.UpdateByExecuteCmd("Delete from IBTrnLmtMaster where AcNo = " & lAcno & " and UserId = '" & Replace(lAuthorisedIBAcNo, "'", "''") & "' ", 0, 0, Nothing)
                    End If

                    ' Activation-form bookkeeping runs per account: it records the activation
                    ' date, logs status changes with alerts, and sets the account's net-banking
                    ' flags.
                    If bFromActivationMDL Then
                        lInternetAccNo = lAcno

                        If lCardRecord Is Nothing Then lCardRecord = New dCustomerCards
                        ' The bank working date is read once and reused for every later account
                        ' and for the change log.
                        If IsDateNull(lActDate) Then lActDate = lCardRecord.getBankWorkingDate
                        If lMnuAccessRights Then lCardRecord.UpdateNetBankingActDate(CLng(lAcno), lActDate, iOpr, 0)
                        lIBSts = lCardRecord.GetAccountNetBankStatus(CLng(lAcno))
                        ' Only a real transition is logged and alerted. Stored status 0 with
                        ' rights granted becomes 1, and stored 1 with rights removed becomes 0.
                        ' Status 1 with rights still granted does nothing.
                        If (lIBSts = 0 And lMnuAccessRights) Or _
                             (lIBSts = 1 And lMnuAccessRights = False) Then
                            lCardRecord.UpdateNetBankingActDateLastModify(CLng(lAcno), lIBSts, IIf(lMnuAccessRights, 1, 0), lActDate, iOpr, 0)
                            If lAlertRecord Is Nothing Then lAlertRecord = New dCustomerAlerts
                            lAlertRecord.GenerateNetBankingStatusAlerts(CLng(lAcno), IIf(lMnuAccessRights, 1, 0), 0, iSpr)
                        End If
                        lAccounts = New dAccounts
                        ' Stores the rights and limit flags on the account as 1 or 0.
                        lAccounts.UpdateNetBankingStatus(lInternetAccNo, IIf(lMnuAccessRights, 1, 0), IIf(lMnuTrnLmt, 1, 0))
                    End If
                Next

                ' lUpdIBPrefID is set True on both branches above, so preferences are saved on
                ' every call that reaches this point.
                If lUpdIBPrefID = True Then
                    If bFromActivationMDL = False Then
                        ' Outside the activation form, the arguments are replaced with the
                        ' customer's stored contacts and fixed settings. pEBankAllowed becomes 1,
                        ' so the change log below records a customer whose stored flag was not 1.
                        pCustEMail = lCust.EmailID
                        pTransEMail = lCust.TransEmailID
                        bEmailPwdRequired = -1
                        pMobNo = lCust.CellNo1
                        pProviderId = lCust.CellProvider1
                        pSMSPwdRequired = -1
                        pEBankAllowed = 1
                    End If
                    iUsr.UpdateCustIBPrefID(iCustomerNumber, CustIBPrefUserID, pCustEMail, _
                                              pTransEMail, bEmailPwdRequired,
                                              pMobNo, pProviderId, pSMSPwdRequired, pEBankAllowed,
                                              pThumbImpressionReq, pSecurityQuestionReq, pImageCaptchaReq, pAllowAddressType)
                End If

                'Make an entry in CustChangeLog.
                If lCust.EBankAllowed <> pEBankAllowed Then
                    ' The batch number is taken once, when the first change is found, so all
                    ' change rows from this call share one batch. The date falls back to the
                    ' head-office working date when activation did not load one.
                    If lChangeCtr = 0 Then lChangeCtr = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
                    If IsDateNull(lActDate) Then lActDate = lCust.gWorkingDateOfHO()
                    Call New bChangeHistory().AddChanges(lCust.BranchCode, lChangeCtr, "Customer", "EBankAllowed", lCust.EBankAllowed, _
                                        "Old Status : " & IIf(lCust.EBankAllowed = 1, "Active ", "In Active"), pEBankAllowed, "New Status : " & IIf(pEBankAllowed = 1, "Active ", "In Active"), _
                                        lCust.Code, 0, lActDate, iOpr, iSpr, 1, 0, DBNull.Value, lCust.Code, 0, Nothing, Nothing)
                End If
                If bFromActivationMDL Then  'Make Entry in Customer-Changes Log table.
                    ' The comparison uses the customer record loaded at the start, so the old
                    ' values come from before this call's updates.
                    If pCustEMail <> lCust.EmailID Then
                        If lChangeCtr = 0 Then lChangeCtr = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
                        If IsDateNull(lActDate) Then lActDate = lCust.gWorkingDateOfHO()
                        Call New bChangeHistory().AddChanges(lCust.BranchCode, lChangeCtr, "Customer", "EmailID", lCust.EmailID, _
                                         "Old EmailID : " & lCust.EmailID, pCustEMail, "New EmailID : " & pCustEMail, _
                                        lCust.Code, 0, lActDate, iOpr, iSpr, 1, 0, DBNull.Value, lCust.Code, 0, Nothing, Nothing)
                    End If

                    If pTransEMail <> lCust.TransEmailID Then
                        If lChangeCtr = 0 Then lChangeCtr = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
                        If IsDateNull(lActDate) Then lActDate = lCust.gWorkingDateOfHO()
                        Call New bChangeHistory().AddChanges(lCust.BranchCode, lChangeCtr, "Customer", "TransEmailID", lCust.TransEmailID, _
                                         "Old TransEmailID : " & lCust.TransEmailID, pTransEMail, "New TransEmailID : " & pTransEMail, _
                                        lCust.Code, 0, lActDate, iOpr, iSpr, 1, 0, DBNull.Value, lCust.Code, 0, Nothing, Nothing)
                    End If

                    ' The comparison is numeric, so "0987" equals 987 and an empty string counts
                    ' as 0.
                    If Val(pMobNo) <> lCust.CellNo1 Then
                        If lChangeCtr = 0 Then lChangeCtr = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
                        If IsDateNull(lActDate) Then lActDate = lCust.gWorkingDateOfHO()
                        Call New bChangeHistory().AddChanges(lCust.BranchCode, lChangeCtr, "Customer", "CellNo1", lCust.CellNo1, _
                                         "Old CellNo1 : " & lCust.CellNo1, Val(pMobNo), "New CellNo1 : " & Val(pMobNo), _
                                        lCust.Code, 0, lActDate, iOpr, iSpr, 1, 0, DBNull.Value, lCust.Code, 0, Nothing, Nothing)
                    End If

                    If pProviderId <> lCust.CellProvider1 Then
                        If lChangeCtr = 0 Then lChangeCtr = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
                        If IsDateNull(lActDate) Then lActDate = lCust.gWorkingDateOfHO()
                        Call New bChangeHistory().AddChanges(lCust.BranchCode, lChangeCtr, "Customer", "CellProvider1", lCust.CellProvider1, _
                                         "Old CellProvider1 : " & lCust.CellProvider1, pProviderId, "New CellProvider1 : " & pProviderId, _
                                        lCust.Code, 0, lActDate, iOpr, iSpr, 1, 0, DBNull.Value, lCust.Code, 0, Nothing, Nothing)
                    End If
                End If
            End If
            Return True
Err_Handler:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateInternetBankingDetails", gModuleName)
        Finally
            ' Runs on every exit, including the early GoTo, and releases the helper objects.
            iUsr = Nothing
            iMnuRts = Nothing
            lIBTrnLmt = Nothing
            lCust = Nothing
            lAccounts = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns the data layer's table of the customer's accounts for e-banking activation,
    ''' unchanged.
    ''' </summary>
    Public Function GetAcListToActivateEBankingByCustID(ByVal pCustomerNo As Integer) As DataTable
        Try
            Dim lAccounts As New dAccounts
            Return lAccounts.GetAcListToActivateEBankingByCustID(pCustomerNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcListToActivateEBankingByCustID", gModuleName)
        End Try
    End Function

    Public Function GetAcStmtListView(ByVal pFromAcType As Short, ByVal pToAcType As Short, ByVal pFromBrCode As Integer, ByVal pToBrCode As Integer, ByVal pOrderSel As Short) As DataTable
        Try
            Dim lAccounts As New dAccounts
            ' The extra parentheses pass a copy of pOrderSel, so the callee cannot change the
            ' caller's variable even through a ByRef parameter.
            Return lAccounts.GetAcStmtListView(pFromAcType, pToAcType, pFromBrCode, pToBrCode, (pOrderSel))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcStmtListView", gModuleName)
        End Try
    End Function

    Public Function GetAcStmtListViewByCurrencyCode(ByVal pFromAcType As Integer, _
                            ByVal pToAcType As Integer, _
                            ByVal pFromBrCode As Long, _
                            ByVal pToBrCode As Long, _
                            ByVal pOrderSel As Integer, _
                            ByVal pCurrencyCode As String, _
                            ByVal pTrnDate As Object, _
                            ByVal pWorkingDate As Object) As DataTable
        Dim LrdResultData As DataTable
        Dim LrdAcct As New dAccounts

        LrdAcct = New dAccounts
        Try
            ' Forwards the account-type, branch and currency ranges unchanged; the dates are
            ' Object, so the data layer decides how to read them.
            LrdResultData = LrdAcct.GetAcStmtListViewByCurrencyCode( _
                                        pFromAcType, _
                                        pToAcType, _
                                        pFromBrCode, _
                                        pToBrCode, _
                                        pOrderSel, _
                                        pCurrencyCode, _
                                        pTrnDate, _
                                        pWorkingDate)
            Return LrdResultData
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcStmtListViewByCurrencyCode", gModuleName)
        End Try
    End Function

    Public Function GetHOAcStmtListViewByCurrencyCode(ByRef blndata As Boolean, currency As String, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal userid As String, ByVal terminalid As Integer, ByVal pFromAcType As Integer, _
                            ByVal pToAcType As Integer, _
                            ByVal pFromBrCode As Long, _
                            ByVal pToBrCode As Long, _
                            ByVal pOrderSel As Integer, _
                            ByVal pCurrencyCode As String, _
                            ByVal pTrnDate As Object, _
                            ByVal pWorkingDate As Object, Optional ByVal pFromDataCtr As Boolean = False) As ReportDocument
        Dim LrdResultData As ReportDocument
        Dim LrdAcct As New dAccounts

        Try
            ' The data layer builds the Crystal report; blndata is passed by reference, so
            ' whatever the data layer sets it to reaches the caller.
            LrdResultData = LrdAcct.GetHOAcStmtListViewByCurrencyCode(blndata, currency, pblBankName, pblBranchName, pblCityName, userid, terminalid, _
                                        pFromAcType, _
                                        pToAcType, _
                                        pFromBrCode, _
                                        pToBrCode, _
                                       pOrderSel, _
                                        pCurrencyCode, _
                                        pTrnDate, _
                                        pWorkingDate, pFromDataCtr)
            Return LrdResultData
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcStmtListViewByCurrencyCode", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Creates a single-mode customer guarantee line tied to the first bank credit line found for
    ''' the currency and date.
    ''' </summary>
    Private Function CheckAndGenCustGuaranteeLine(ByVal pBranchCode As Integer, _
                                                    ByVal pCustNo As Integer, _
                                                    ByVal pAcno As Double, _
                                                    ByVal pAcDate As Object, _
                                                    ByVal pCurrencyCode As String, _
                                                    ByVal pOpr As Integer) As Boolean
        Dim LrsResult As New DataTable
        Dim lBankCreditLine As dBankCreditLine
        Dim lCustGuarantee As bCustomerCreditLine
        Dim LrcBankParam As bBankParameters
        Try
            LrcBankParam = New bBankParameters
            ' Nothing is checked or created when the bank parameters cannot be loaded.
            If LrcBankParam.GetRecord() Then
                lBankCreditLine = New dBankCreditLine
                LrsResult = lBankCreditLine.GetBankCrLineByCurrencyCode(pCurrencyCode, pAcDate)
                ' There is no bank credit line for this currency and date, so nothing can be
                ' linked to it.
                If LrsResult.Rows.Count = 0 Then Return False
                lCustGuarantee = New bCustomerCreditLine
                ' An existing customer line on the same bank line stops the insert, so duplicates
                ' are not created.
                If lCustGuarantee.CheckCustCrLineExists(pCustNo, LrsResult.Rows(0)("Auto"), True) Then Return False
                With lCustGuarantee
                    .BranchCode = pBranchCode
                    ' Only the first returned bank line is used; its end date also ends the
                    ' customer line.
                    .BankCrLineNo = LrsResult.Rows(0)("Auto")
                    .CustNo = pCustNo
                    .GuaranteeMode = bCustomerCreditLine.eGuaranteeMode.eSingle
                    .NonFundAmount = 9999999
                    .Authorised = 0
                    .Status = 0
                    ' Creation and start dates both take the account date.
                    .CreateDate = pAcDate
                    .Startdate = pAcDate
                    .EndDate = LrsResult.Rows(0)("EndDate")
                    .OperatorID = pOpr
                    .Supervisor = pOpr
                    ' The line is inserted unauthorised with status 0, with the same operator as
                    ' entry and supervisor.
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAndGenCustGuaranteeLine", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Resolves an account number or card number through the data layer and fills the account
    ''' number, base type, name, currency and customer number by reference.
    ''' </summary>
    Public Function GetAcnoDetailsByAcnoCardNo(ByVal pAcnoCardNo As String, _
                                               ByRef pAcno As Double, _
                                               Optional ByRef pBaseType As Short = 0, _
                                               Optional ByRef pAcnoName As String = "", _
                                               Optional ByRef pAcnoCurrency As String = "", _
                                               Optional ByRef pCustNo As Integer = 0) As Boolean
        Dim ldlResult As Boolean
        Dim lsdAccount As New dAccounts

        lsdAccount = New dAccounts
        Try
            ldlResult = lsdAccount.GetAcnoDetailsByAcnoCardNo(pAcnoCardNo, pAcno, pBaseType, pAcnoName, pAcnoCurrency, pCustNo)
            Return ldlResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcnoDetailsByAcnoCardNo", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Finds the branch's cash-on-hand account for a currency and returns its number, name, alpha
    ''' code and closing balance by reference.
    ''' </summary>
    Public Function GetCashOnHandDetails(ByVal pBranchCode As Int64, _
                                          ByVal pCurrencyCode As String, _
                                          ByRef rtnAcno As Double, _
                                          ByRef rtnAcnoName As String, _
                                          ByRef rtnAlphaCode As String, _
                                          ByRef rtnBalance As Decimal, _
                                          ByRef rtnErrMsg As String) As Boolean
        Dim lrdCOH As DataTable
        Dim lsdCOH As dAccounts
        Dim blnResult As Boolean

        Try
            blnResult = True
            lsdCOH = New dAccounts

            lrdCOH = lsdCOH.GetCashOnHandDetails(pBranchCode, pCurrencyCode)
            ' With no table or no rows, the result is False with a message, and the other outputs
            ' are left as the caller passed them.
            If lrdCOH Is Nothing OrElse lrdCOH.Rows.Count = 0 Then
                blnResult = False
                rtnErrMsg = "Cash On Hand A/c Not Found"
                GoTo Err_Handler
            Else
                rtnErrMsg = ""
            End If

            ' Only the first row is read; null name and alpha code become empty strings.
            rtnAcno = lrdCOH.Rows(0).Item("AcNo")
            rtnAcnoName = IIf(IsDBNull(lrdCOH.Rows(0).Item("Name")), "", lrdCOH.Rows(0).Item("Name"))
            rtnAlphaCode = IIf(IsDBNull(lrdCOH.Rows(0).Item("AlphaCode")), "", lrdCOH.Rows(0).Item("AlphaCode"))
            ' The balance goes through Val on its text form, e.g. "1500.50" gives 1500.5, and a
            ' null gives 0.
            rtnBalance = IIf(IsDBNull(lrdCOH.Rows(0).Item("ClosingBalance")), 0, Val(lrdCOH.Rows(0).Item("ClosingBalance") & ""))
' Reached both by the not-found jump and by normal fall-through, so both paths return blnResult.
Err_Handler:
            Return blnResult

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashOnHandDetails", gModuleName)
        Finally
            lrdCOH = Nothing
            lsdCOH = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the customer's accounts for modification, or Nothing with pOutError set. The
    ''' customer is either given directly or found from an account number.
    ''' </summary>
    Public Function CheckAndGetAcListByCustIDForModify(ByVal pAcno As Double, ByVal pCustNo As Long, ByRef pOutError As String) As DataTable
        Dim lrdThisCust As DataTable
        Dim lsdAccounts As New dAccounts
        Dim lCust As New bCustomer
        Dim lCustNo As Long

        Try
            lCustNo = pCustNo
            ' The account lookup runs only when an account number is given without a customer; a
            ' non-zero pCustNo makes pAcno ignored.
            If pAcno > 0 And pCustNo = 0 Then
                ' A successful lookup fills this object's account fields, which the checks below
                ' read.
                If GetOnlyAccountsRecord(pAcno) = True Then
                    lCustNo = mvarCustomerNumber
                    ' A closed account is reported before an unauthorised one, so only the first
                    ' failing check's message is returned.
                    If mvarStatus = AccountStatusEnum.AccountClosed Then
                        pOutError = GetBusinessMessage(BusinessResource.AccountResource, "Msg0093")
                        Return Nothing
                    ElseIf mvarAuthorised <> 0 Then
                        pOutError = GetBusinessMessage(BusinessResource.AccountResource, "Msg0094")
                        Return Nothing
                    End If
                Else
                    pOutError = GetBusinessMessage(BusinessResource.AccountResource, "Msg0072")
                    Return Nothing
                End If
            End If
            ' CInt throws an overflow for customer numbers outside the Integer range, and the
            ' error is rethrown through LANVOVEXError.
            If lCust.IsValidCustomer(CInt(lCustNo), 11, Nothing, False, False) = False Then
                pOutError = lCust.ErrorStr
                Return Nothing
            End If
            ' Zero rows counts as an error, so callers get either a non-empty table or Nothing.
            lrdThisCust = lsdAccounts.GetAcListByCustIDForModify(lCustNo)
            If lrdThisCust.Rows.Count = 0 Then
                pOutError = GetBusinessMessage(BusinessResource.AccountResource, "Msg0095")
                Return Nothing
            End If
            Return lrdThisCust
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAndGetAcListByCustIDForModify", gModuleName)
        Finally
            ' Clearing the local does not affect the table already handed back by Return.
            lrdThisCust = Nothing
            lsdAccounts = Nothing
        End Try
    End Function

End Class
