' Business-layer routines for daily transactions: posting a back-dated transfer, building
' multi-account statements with running balances, reversing a daily-deposit agent's commission,
' and saving MOF and purpose details attached to a transaction. The instance methods read state
' already loaded on the object, such as mvarBranchCode, mvarTrnDate, mvarAuto, mvarScrollID,
' mvarTDBatchNumber, VoucherType, Accounts.DepositMaster and MySplTrnObj, so that state must be
' filled before they are called. Business-rule failures return False with the reason in ErrorStr.
' Unexpected exceptions are wrapped by LANVOVEXError and rethrown. The actual database work is
' handed to the CBSData classes dDailytransactions and dTrnSpl.
Imports System.Data.SqlClient
Imports System.Configuration
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Checks the date, both accounts, their currencies and branches, and for branch vouchers runs
    ''' IsValid on a debit leg and a credit leg without saving either. Only then does it hand the
    ''' posting to the data layer, passing blnValidateOnly through. Any failed check returns False
    ''' with ErrorStr set, and the data layer is not called.
    ''' </summary>
    Public Function InsertUpdateBackDatedTrn(ByVal pBranchCode As Integer, ByVal pTrnDate As DateTime, ByVal pAmount As Decimal, ByVal pDebitAcNo As Long, _
     ByVal pDebitPart As String, ByVal pCreditAcNo As Long, ByVal pCreditPart As String, _
     ByVal pNode As Integer, ByVal pOpr As Integer, ByVal pWorkingDate As DateTime, _
     ByVal pVoucherTakenFrom As ModuleTypesEnum, ByVal blnValidateOnly As Boolean, _
     ByVal pSpr As Integer) As Boolean
        Dim blnSuccess As Boolean = False
        Dim intNextScrollID As Integer
        Dim ErrorString As String
        Dim objAccount As bAccounts
        Dim objTransactions As bDailyTransactions
        Dim objDailyTrn As Solroza.Banking.CBS.CBSData.dDailytransactions
        Dim strCreditCurrencyCode As String = ""

        Dim strDebitCurrencyCode As String = ""
        Dim pCreditBaseType As Integer
        Dim pCreditAcType As Integer
        Dim pCreditBranch As Integer
        Dim pDebitBaseType As Integer
        Dim pDebitAcType As Integer
        Dim pDebitBranch As Integer
        ErrorString = ""

        Try
            ' Rejects an unset DateTime. The transaction date must be strictly earlier than the
            ' working date, so a date equal to the working date fails with the second message.
            If IsNothing(pTrnDate) OrElse pTrnDate = Nothing Then
                ErrorStr = "Please enter transaction date"
                Return False
            ElseIf pTrnDate >= pWorkingDate Then
                ErrorStr = "Transaction date must be less than working date"
                Return False
            End If

            'START : to validate Debit Account ---------------------------------------------

            objAccount = New bAccounts

            ' GetRecord fills objAccount with the debit account. On failure the account number is
            ' prefixed to the loader's own error text.
            If objAccount.GetRecord(pDebitAcNo) = False Then
                ErrorStr = pDebitAcNo & objAccount.ErrorStr
                Return False
            End If

            pDebitBranch = objAccount.BranchCode

            ' Base types 1, 2 and 3 always pass. Base type 4 passes on the debit side only under
            ' DDCC, NakkasiWala, AutoSansthaNationalised or Coop bank natures; for example, base
            ' type 4 under Coop passes, while base type 5 under any nature fails with Trn0636.
            If objAccount.BaseType <> 1 AndAlso objAccount.BaseType <> 2 AndAlso objAccount.BaseType <> 3 Then
                If (_BankNature = BankNatureEnum.DDCC Or _BankNature = BankNatureEnum.NakkasiWala Or _
                _BankNature = BankNatureEnum.AutoSansthaNationalised Or _BankNature = BankNatureEnum.Coop) _
                 And objAccount.BaseType = 4 Then

                Else
                    ErrorStr = pDebitAcNo & " - " & GetBusinessMessage(BusinessResource.TransResource, "Trn0636")
                    Return False
                End If
            End If

            If objAccount.Status = AccountStatusEnum.AccountClosed Then
                ErrorStr = pDebitAcNo & " - " & GetBusinessMessage(BusinessResource.TransResource, "Trn0022")
                Return False
            End If

            ' Type, base type and currency are captured now because objAccount is replaced by a
            ' new instance for the credit account below.
            pDebitAcType = objAccount.AcType
            strDebitCurrencyCode = objAccount.CurrencyCode.Trim.ToUpper

            pDebitBaseType = objAccount.BaseType

            'START : to validate Credit Account ---------------------------------------------
            objAccount = New bAccounts

            If objAccount.GetRecord(pCreditAcNo) = False Then
                ErrorStr = pCreditAcNo & objAccount.ErrorStr
                Return False
            End If

            pCreditBranch = objAccount.BranchCode
            If objAccount.BaseType <> 1 AndAlso objAccount.BaseType <> 2 AndAlso objAccount.BaseType <> 3 Then
                ' The credit side is stricter than the debit side: base type 4 is accepted only
                ' when the bank nature is DDCC.
                If (_BankNature = BankNatureEnum.DDCC) And objAccount.BaseType = 4 Then

                Else
                    ErrorStr = pCreditAcNo & " - " & GetBusinessMessage(BusinessResource.TransResource, "Trn0636")
                    Return False
                End If
            End If
            If objAccount.Status = AccountStatusEnum.AccountClosed Then
                ErrorStr = pCreditAcNo & " - " & GetBusinessMessage(BusinessResource.TransResource, "Trn0022")
                Return False
            End If

            strCreditCurrencyCode = objAccount.CurrencyCode.Trim.ToUpper
            pCreditAcType = objAccount.AcType


            pCreditBaseType = objAccount.BaseType

            ' Both codes were trimmed and upper-cased when read, so only a real difference in
            ' currency fails here.
            If strDebitCurrencyCode <> strCreditCurrencyCode Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0637")
                Return False
            End If

            ' An account whose branch is 9999 skips the branch test. Otherwise it must belong to
            ' pBranchCode; for example, a debit account of branch 12 posted from branch 15 fails
            ' with Msg1361.
            If Not (pDebitBranch = 9999) And pDebitBranch <> pBranchCode Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1361") & " " & pDebitAcNo
                Return False
            End If

            If Not (pCreditBranch = 9999) And pCreditBranch <> pBranchCode Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1000") & " " & pCreditAcNo
                Return False
            End If

            'End of validation for CA a/c ---------------------------------------------------

            'End of validation for branch to be accessed -----------------------------------

            If pCreditAcNo = pDebitAcNo Then
                ' Debiting and crediting the same account number is refused.
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0638")
                Return False
            End If

            ' Only vouchers from the Branch module get this extra check. One temporary object is
            ' validated first as the debit leg and then, after changing only AcNo and CrDr, as the
            ' credit leg. Its TrnDate is the working date, not pTrnDate, and nothing is inserted
            ' here.
            If pVoucherTakenFrom = ModuleTypesEnum.Branch Then
                objTransactions = New bDailyTransactions
                With objTransactions
                    .BranchCode = pBranchCode
                    .TrnDate = pWorkingDate
                    .Amount = pAmount
                    .AcNo = pDebitAcNo
                    .CrDr = TransactionNatureEnum.Debit
                    .TrnType = TransactionTypeEnum.BankLeadger
                    .TrnProcessType = TransProcessEnum.BackDated
                    .VoucherTakenFrom = pVoucherTakenFrom
                    .VoucherType = VoucherTypesEnum.BackDatedVoucherType
                    .EntryNode = pNode
                    .EntryTime = Date.Now()
                    .OperatorID = pOpr
                    .AuthorisationNode = pNode
                    .AuthorisationTime = Date.Now()
                    .Supervisor = pSpr
                    .ChequeDate = pWorkingDate
                    If Not .IsValid() Then
                        ErrorStr = objTransactions.ErrorStr
                        Return False
                    End If
                    .AcNo = pCreditAcNo
                    .CrDr = TransactionNatureEnum.Credit
                    If Not .IsValid() Then
                        ErrorStr = objTransactions.ErrorStr
                        Return False
                    End If
                End With
            End If

            objDailyTrn = New Solroza.Banking.CBS.CBSData.dDailytransactions

            ' The data layer receives the resolved account types, base types and currency codes,
            ' so it does not reload the accounts.
            blnSuccess = objDailyTrn.InsertUpdateBackDatedTrn(pBranchCode, pTrnDate, pAmount, pDebitAcNo, pDebitAcType, _
               pDebitBaseType, strDebitCurrencyCode, pDebitPart, pCreditAcNo, pCreditAcType, _
               pCreditBaseType, strCreditCurrencyCode, pCreditPart, pNode, pOpr, pWorkingDate, _
               ErrorString, intNextScrollID, pVoucherTakenFrom, blnValidateOnly, pSpr, mvarTDBatchNumber)

            ' On failure, the text the data layer left in ErrorString becomes this object's
            ' ErrorStr.
            If blnSuccess = False Then
                ErrorStr = ErrorString
            End If

        Catch ex As Exception : Throw LANVOVEXError(ex, "InsertUpdateBackDatedTrn", g_modName)
        Finally : objTransactions = Nothing
        End Try

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Fetches statement rows for an account range and then fills Balance and Particulars in place.
    ''' The running balance restarts whenever AcNo changes between consecutive rows, so it depends
    ''' on the rows arriving grouped by account.
    ''' </summary>
    Public Function GetStatementListForMultipleAcForBalGroup(ByVal pBranchCode As Integer, ByVal pWorkingDate As Object, _
                   ByVal pFromAc As Double, ByVal pToAc As Double, _
                   ByVal pFromDate As Object, ByVal pToDate As Object, _
                   ByVal pCloseInd As Int16, ByVal pOnlyNillTrnAc As Boolean, _
                   ByVal pSubGrp As Integer, ByVal pHeadGrp As Integer, _
                   ByVal pTerminalID As Integer, ByVal pUserID As String, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Dim objDailyTrn As Solroza.Banking.CBS.CBSData.dDailytransactions
        Dim objDataTable As DataTable
        Dim dr As DataRow
        Dim opBal As Decimal
        Dim prevAcNo As Double

        Try
            objDailyTrn = New Solroza.Banking.CBS.CBSData.dDailytransactions

            objDataTable = objDailyTrn.GetStatementListForMultipleAcForBalGroup(pBranchCode, pWorkingDate, _
                                    pFromAc, pToAc, pFromDate, pToDate, pCloseInd, pOnlyNillTrnAc, pSubGrp, _
                                    pHeadGrp, pTerminalID, pUserID, mShowSecondDate)


            ' An empty or missing table is returned as is. When only nil-transaction accounts are
            ' asked for, rows are returned without balances.
            If Not objDataTable Is Nothing AndAlso objDataTable.Rows.Count <> 0 Then
                If pOnlyNillTrnAc = True Then Return objDataTable

                For Each dr In objDataTable.Rows
                    'if blank then assign it to prev acno
                    If prevAcNo = 0 Or prevAcNo <> dr("AcNo") Then
                        opBal = Nothing
                        opBal = IIf(IsDBNull(dr("opbal")) = True, 0, dr("opbal"))
                    End If

                    ' CrDr codes below 4 add the amount and codes from 4 upward subtract it.
                    opBal += IIf(dr("CrDr") < 4, dr("Amount"), -dr("Amount"))
                    dr("Balance") = opBal

                    ' Credit-side rows get a "By - " prefix and debit-side rows a "To - " prefix,
                    ' each followed by the transaction type, and the result is cut to 100
                    ' characters.
                    If dr("crdr") < 4 Then
                        dr("Particulars") = Left("By - " & IIf(IsDBNull(dr("TrnType")) = True, "", dr("TrnType")) & " " _
                                                         & dr("Particulars"), 100)
                    ElseIf dr("crdr") > 3 Then
                        dr("Particulars") = Left("To - " & IIf(IsDBNull(dr("TrnType")) = True, "", dr("TrnType")) & " " _
                                                         & dr("Particulars"), 100)
                    End If

                    prevAcNo = dr("AcNo")
                Next
            End If

        Catch ex As Exception : Throw LANVOVEXError(ex, "GetStatementListForMultipleAcForBalGroup", g_modName)
        Finally : objDailyTrn = Nothing
        End Try

        Return objDataTable
    End Function
    ''' <summary>
    ''' Reverses an agent's commission on a daily-deposit payment by computing the commission on the
    ''' deposit's net payable, then inserting a debit leg and a credit leg to the premature-receipt
    ''' PL account. With blnOnlyCalcComm the amount is returned through poutComm and nothing is
    ''' posted. True is also returned whenever there is nothing to reverse.
    ''' </summary>
    Public Function GenerateDailyDepoPaymentCommVouchers(Optional ByVal blnOnlyCalcComm As Boolean = False, Optional ByRef poutComm As Decimal = 0) As Boolean
        Dim objDailyAgent As bDailyAgent
        Dim dcmComm As Decimal = 0
        Dim dcmAmount As Decimal
        Dim lngMainAcNo As Double
        Dim objTransaction As bDailyTransactions
        Dim chgsubpattern As bChargesSubPattern
        Dim objChgCalc As bChargeCalc
        Dim objDailyDeposBookingRules As bDailyDepositControl
        Dim blnLien As Boolean = False

        Try
            poutComm = 0

            ' Only daily-deposit-purpose vouchers are processed; any other voucher type succeeds
            ' with no action.
            If VoucherType <> VoucherTypesEnum.DailyDepositPurpose Then Return True

            objDailyDeposBookingRules = New bDailyDepositControl

            objDailyDeposBookingRules.GetRecordByAccountType(Accounts.DepositMaster.AccountType, _
                                GetRecordConditionEnum.None, GetRecordReasonEnum.None, Nothing)

            ' The deposit control for this account type decides whether reversal applies at all; 0
            ' means skip.
            If objDailyDeposBookingRules.ReverseAgentCommOnPremature = 0 Then Return True

            ' The credit leg needs this PL account, so its absence is an error rather than a skip.
            If objDailyDeposBookingRules.PremPtyRecPLAc = 0 Then
                ErrorStr = "Premature party receive PL account not set in daily deposit control"
                Return False
            End If

            objDailyAgent = New bDailyAgent
            'for getting commission pattern

            If objDailyAgent.GetRecord(mvarBranchCode, Accounts.DepositMaster.Agent, GetRecordConditionEnum.Active, _
                                GetRecordReasonEnum.None, Nothing) = False Then
                ErrorStr = "Daily Deposit Agent Not Found"
                Return False
            End If

            ' Commission is charged on the deposit's net payable, which is passed as both amount
            ' arguments.
            dcmAmount = Accounts.DepositMaster.NetPayable

            'validation part
            objChgCalc = New bChargeCalc

            ' The lien commission pattern is used only for NakkasiWala deposits under lien where
            ' the agent has both lien pattern fields set. Every other case uses the agent's normal
            ' pattern.
            If _BankNature = BankNatureEnum.NakkasiWala And Accounts.DepositMaster.Lien = 1 _
                    And objDailyAgent.CommPatternForLien <> "" And objDailyAgent.CommSubPatternNoForLien <> "" Then
                blnLien = True
                dcmComm = objChgCalc.GetRunTimeChgForPatternSubPattern(objDailyAgent.CollectionAccount, _
                            211, objDailyAgent.CommPatternForLien, objDailyAgent.CommSubPatternNoForLien, _
                            0, dcmAmount, dcmAmount, objDailyAgent.BranchCode, False, False, 0, 0, "", "", 0, False, 0, 0)
            Else
                dcmComm = objChgCalc.GetRunTimeChgForPatternSubPattern(objDailyAgent.CollectionAccount, _
                        211, objDailyAgent.CommPattern, objDailyAgent.CommSubPatternNo, _
                        0, dcmAmount, dcmAmount, objDailyAgent.BranchCode, False, False, 0, 0, "", "", 0, False, 0, 0)
            End If
            chgsubpattern = New bChargesSubPattern
            ' The sub-pattern is looked up with the same lien or normal choice. Its RoundOff1 is
            ' applied only when the lookup succeeds and the value is positive.
            If chgsubpattern.GetRecord(IIf(blnLien, objDailyAgent.CommPatternForLien, objDailyAgent.CommPattern), _
                    IIf(blnLien, objDailyAgent.CommSubPatternNoForLien, objDailyAgent.CommSubPatternNo), Nothing) = True AndAlso chgsubpattern.RoundOff1 > 0 Then
                dcmComm = AmountRoundOff(dcmComm, chgsubpattern.RoundOff1, False)
            End If

            ' A zero or negative commission leaves nothing to reverse.
            If dcmComm <= 0 Then Return True

            If blnOnlyCalcComm Then
                poutComm = dcmComm
                Return True
            End If


            ' The debit normally falls on this transaction's account. Under CoopBankNewYML, a
            ' control with PrdInMonth 0 skips posting, and RevFromAgent = 1 moves the debit to the
            ' agent's own account.
            lngMainAcNo = mvarAcNo
            If getBankNature() = BankNatureEnum.CoopBankNewYML Then
                If objDailyDeposBookingRules.PrdInMonth = 0 Then
                    Return True
                End If
                If objDailyDeposBookingRules.RevFromAgent = 1 Then
                    lngMainAcNo = objDailyAgent.AccountCode
                Else
                    lngMainAcNo = mvarAcNo
                End If

            End If

            ' Both legs carry this object's date, scroll ID and TD batch number, tying them to the
            ' current scroll. The supervisor is recorded as both operator and supervisor.
            objTransaction = New bDailyTransactions
            With objTransaction
                .BranchCode = mvarBranchCode
                .TrnDate = mvarTrnDate
                .Amount = dcmComm
                .AcNo = lngMainAcNo
                .DepositNumber = Accounts.DepositMaster.DepositNumber
                .CrDr = TransactionNatureEnum.Debit
                .TrnType = TransactionTypeEnum.BankLeadger
                .TrnProcessType = TransProcessEnum.BackDated
                .VoucherTakenFrom = ModuleTypesEnum.Branch
                .VoucherType = VoucherTypesEnum.DailyDepositIntRevBackDated
                .EntryNode = mvarAuthorisationNode
                .EntryTime = Date.Now()
                .OperatorID = mvarSupervisor
                .AuthorisationNode = mvarAuthorisationNode
                .AuthorisationTime = Date.Now()
                .Supervisor = mvarSupervisor
                .ChequeDate = mvarTrnDate
                .Particulars = "Daily Deposit Agent Commission Reverse"
                .SystemGenerated = 1
                .ScrollID = mvarScrollID
                .TDBatchNumber = mvarTDBatchNumber

                ' The debit leg is validated and inserted before the credit leg is prepared.
                If Not .IsValid() Then
                    ErrorStr = objTransaction.ErrorStr
                    Return False
                End If
                .InsertUpdateRecord(DataUpdateEnum.Insert)

                'credit PL account
                .AcNo = objDailyDeposBookingRules.PremPtyRecPLAc
                ' The same object is reused for the credit leg: the account becomes the PL
                ' account, the deposit number is cleared, and the particulars name the deposit
                ' account and number.
                .CrDr = TransactionNatureEnum.Credit
                .DepositNumber = 0
                .Particulars = "Daily Deposit Agent Commission Reverse " & _
                             Accounts.DepositMaster.Acno & "/" & Accounts.DepositMaster.DepositNumber

                If Not .IsValid() Then

                    ErrorStr = objTransaction.ErrorStr
                    Return False
                End If

                .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With


            Return True
        Catch ex As Exception : Throw LANVOVEXError(ex, "GenerateDailyDepoPaymentCommVouchers", g_modName)
        Finally
            objDailyAgent = Nothing
            objDailyDeposBookingRules = Nothing
            objTransaction = Nothing
            objChgCalc = Nothing
            chgsubpattern = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Keeps the MOF side record in step with this transaction for Coop or SrnaEmployees banks, or
    ''' when the BankShortName setting is YLNS; all others return True at once. A correction-entry
    ''' update rewrites the existing record from MySplTrnObj. An insert of a back-dated, authorised
    ''' or remittance transaction creates a new record keyed by mvarAuto, date and branch. Any other
    ''' combination reaches the end of the function and returns the Boolean default, False.
    ''' </summary>
    Public Function UpdateTrnSplForMOF(ByVal pUpdateMode As DataUpdateEnum) As Boolean
        Dim objTrnSpl As bTrnSpl
        Dim objTempTrnSpl As bTrnSpl
        Dim varGetRecord As Object
        Try
            ' Concatenating with "" turns a missing setting into an empty string before ToUpper.
            If _BankNature <> BankNatureEnum.Coop And _BankNature <> BankNatureEnum.SrnaEmployees And _
                (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper <> "YLNS" Then Return True

            If pUpdateMode = DataUpdateEnum.Update And TrnProcessType = TransProcessEnum.CorrectionEntry Then
                ' SrnaEmployees banks rewrite MOF details on correction only for MOFJV vouchers.
                If _BankNature = BankNatureEnum.SrnaEmployees AndAlso VoucherType <> VoucherTypesEnum.MOFJV Then Return True
                objTempTrnSpl = New bTrnSpl

                ' For Coop banks only accounts that IsAccountMOf accepts carry MOF details.
                If _BankNature = BankNatureEnum.Coop Then
                    If objTempTrnSpl.IsAccountMOf(AcNo) = False Then
                        Return True
                    End If
                End If

                ' When no record exists for this transaction number, control falls through; the
                ' insert branch then does not match because the mode is Update.
                If objTempTrnSpl.GetRecord(mvarAuto, mvarTrnDate, mvarBranchCode, varGetRecord) = True Then
                    ' Without MySplTrnObj the found record is written back with its values
                    ' unchanged.
                    If Not MySplTrnObj Is Nothing Then
                        With objTempTrnSpl
                            .CorrAcNo = MySplTrnObj.CorrAcNo
                            .CorrAcName = MySplTrnObj.CorrAcName
                            .MOFParticulars = MySplTrnObj.MOFParticulars
                            .CorrBranchCode = MySplTrnObj.CorrBranchCode
                            .CorrBranchName = MySplTrnObj.CorrBranchName
                            .ChequeNo = MySplTrnObj.ChequeNo
                            .MOFCurrencyCode = MySplTrnObj.MOFCurrencyCode
                            .MOFAmount = MySplTrnObj.MOFAmount
                            .MOFDiffAmt = MySplTrnObj.MOFDiffAmt
                            .Particulars = MySplTrnObj.Particulars
                        End With
                    End If
                    objTempTrnSpl.InsertUpdateRecord(DataUpdateEnum.Update)
                    Return True
                End If

            End If

            If pUpdateMode = DataUpdateEnum.Insert And _
             (TrnProcessType = TransProcessEnum.BackDated Or mvarAuthorised = 1 Or TrnProcessType = TransProcessEnum.Remittance) Then
                ' There is nothing to insert unless MySplTrnObj has been set.
                If MySplTrnObj Is Nothing Then Return True

                ' Skips the insert for SrnaEmployees banks when the short name is not YLNS and the
                ' voucher is not MOFJV.
                If _BankNature <> BankNatureEnum.Coop And _BankNature = BankNatureEnum.SrnaEmployees And _
                    (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper <> "YLNS" And VoucherType <> VoucherTypesEnum.MOFJV Then Return True

                objTrnSpl = New bTrnSpl

                If _BankNature = BankNatureEnum.Coop Then
                    If objTrnSpl.IsAccountMOf(AcNo) = False Then
                        Return True
                    End If
                End If

                ' The new record takes TrnNo from mvarAuto, so it links to whatever transaction
                ' number that field holds at this point.
                With objTrnSpl
                    .TrnNo = mvarAuto
                    .BranchCode = mvarBranchCode
                    .TrnDate = mvarTrnDate
                    .CorrAcNo = MySplTrnObj.CorrAcNo
                    .CorrAcName = MySplTrnObj.CorrAcName
                    .MOFParticulars = MySplTrnObj.MOFParticulars
                    .CorrBranchCode = MySplTrnObj.CorrBranchCode
                    .CorrBranchName = MySplTrnObj.CorrBranchName
                    .MOFCurrencyCode = MySplTrnObj.MOFCurrencyCode
                    .MOFAmount = MySplTrnObj.MOFAmount
                    .MOFDiffAmt = MySplTrnObj.MOFDiffAmt
                    .ScrollID = mvarScrollID
                    .ChequeNo = MySplTrnObj.ChequeNo
                    .Particulars = MySplTrnObj.Particulars
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With

                Return True
            End If

        Catch ex As Exception : Throw LANVOVEXError(ex, "UpdateTrnSplForMOF", g_modName)
        End Try

    End Function


    ''' <summary>
    ''' Saves the purpose code and bank reference for this transaction through the data layer. An
    ''' insert with both values zero is skipped and returns True. Updates are always passed on, even
    ''' with zeros, so existing details can be rewritten.
    ''' </summary>
    Private Function UpdateTrnPurposeDetails(ByVal pUpdateMode As DataUpdateEnum) As Boolean
        Dim objTrnSpl As Solroza.Banking.CBS.CBSData.dTrnSpl
        Try
            If PurposeCode = 0 And BankRefNo = 0 And pUpdateMode = DataUpdateEnum.Insert Then Return True

            objTrnSpl = New Solroza.Banking.CBS.CBSData.dTrnSpl
            Return objTrnSpl.InsertUpdateTrnPurposeDetails(pUpdateMode, mvarAuto, mvarTrnDate, _
                                mvarBranchCode, PurposeCode, BankRefNo, mvarTDBatchNumber, mvarScrollID)

        Catch ex As Exception : Throw LANVOVEXError(ex, "UpdateTrnPurposeDetails", g_modName)
        End Try
    End Function

End Class
