#Region "Imports"
Imports System.Data.SqlClient
Imports System.Math
Imports Solroza.Banking.CBS.CBSProc.BusinessCommon.Resources
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
#End Region

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

#Region " Class Name and Other  Constants Declaration "
    ' Used for raising common error handler whose declaration is placed in basGen module
#End Region

#Region "Enums declarations"
#End Region

#Region "Internal Varibles For Public Properties"
#End Region

#Region "Internal Error Strings"
#End Region

#Region "Internal Variables for Handling Passing Msgs"
#End Region

#Region "Variable Deceleratin for Other Objects"
#End Region

#Region "Events Decleration"
    'The Below Event is useful to display the status of the Process
    'This will be thrown from NotifyEventMsg() for
    'STATIC, SAVINGS, PASSBOOK Printing, Inserts,
    'Update routines.
#End Region

#Region " Public Methods & Functions For Daily Transaction Entry"
    ''' <summary>
    ''' Following function is for posting Tax Deducted at source in other payments head
    ''' IsUpdateForCorrection will be true when function is called for updating tds entries because of
    ''' a correction entry eventually being made
    ''' </summary>
    Private Function PostOthPayTDSVoucher(ByVal pAcno As Double, ByVal pTDSAmount As Decimal, Optional ByRef IsUpdateForCorrection As Boolean = False, Optional ByRef pTaxVchAuto As Integer = 0) As Boolean
        Const wClassName As String = "PostTDSVoucher"


        Try
            Dim obj As New bOthPayGLPLMaster
            Dim OthPayTDSAcno As Double

            obj = New bOthPayGLPLMaster
            ' If pAcno has no master record, OthPayTDSAcno stays 0 and the voucher is posted to
            ' account 0.
            If obj.GetRecord(pAcno) Then   'if account exists then retrieve all information
                OthPayTDSAcno = obj.AcNoForCredit 'Account Number on which tax is being deposited
            End If

            If IsUpdateForCorrection Then
                ' A correction re-reads the existing tax voucher by branch, TrnDate and
                ' pTaxVchAuto and changes only its Amount. If no record is found, nothing is
                ' written.
                If GetRecord(BranchCode, CDate(TrnDate), pTaxVchAuto, Nothing) Then
                    Amount = pTDSAmount
                    If InsertUpdateRecord(DataUpdateEnum.Update) Then

                    End If
                End If
            Else
                '=========VARIABLE INITIALISATION BEGINS=====================
                Auto_Renamed = 0 'Primary Key
                ' Every field is reset so the Add does not carry values left from a record loaded
                ' earlier into this instance.
                AdviceFlag = 0
                CashierAuto = 0
                CashierOption = 0
                ChequeAlpha = ""     ''No Need for off line Data entry in case of Residual
                ChequeDate = DBNull.Value   ''Transaction Cheque Date
                ChequeNumber = 0 'Transaction Cheque Number
                CorrectionAuthoriser = 0 'Transaction Correction Authoriser
                CorrectionInd = 0 'Not Applicaable for transaction deletion
                CorrectionNode = 0 'Not Applicaable for transaction deletion
                CorrectionOperator = 0 'Transaction Correction Operator
                DenominationFlag = 1
                DepositNumber = 0 'Transaction Deposit Account Number
                LedgerNumber = 0 'Transaction Ledger Number
                LoanAdjIndicator = 0 'Loan Adjustment Indicator
                PrintedInPassBook = 0 'Transaction Printed In Passbook
                TDBatchNumber = 0 'Transaction Term Deposit Batch No
                TokenID = 0
                ValueDate = DBNull.Value  ''Transaction Value Date
                '=========VARIABLE INITIALISATION ENDS=======================
                AcNo = OthPayTDSAcno ' Account Number
                Amount = pTDSAmount 'Transaction Amount
                Particulars = "TDS on other payments" 'Transaction Narration 
                VoucherType = VoucherTypesEnum.GenDebit
                VoucherTakenFrom = ModuleTypesEnum.CodeDetails
                TrnProcessType = TransProcessEnum.GenTransferEntries
                Status = 0 'Transaction Status Entered
                CrDr = TransactionNatureEnum.GLCredit 'Transaction Nature
                DenominationFlag = 1
                SystemGenerated = 1
                ' This second assignment is the one the insert sees, so the voucher is posted as
                ' PrimaryTransactions.
                TrnProcessType = TransProcessEnum.PrimaryTransactions


                If Not InsertUpdateRecord(DataUpdateEnum.Insert) Then
                    PostOthPayTDSVoucher = False
                Else
                    PostOthPayTDSVoucher = True
                    ' strEventMsg is a class field and keeps growing. Each notification carries
                    ' every earlier message from this instance.
                    strEventMsg = strEventMsg & _
                            String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0414"), Auto_Renamed)
                    RaiseEvent NotifyEventMsg(strEventMsg)
                End If
            End If

            obj = Nothing
        Catch ex As Exception
        End Try
    End Function


    Public Function UpdateOffLineTransaction(ByVal BranchID As Integer, ByVal RecordNo As Integer) As Boolean
        Const wClassName As String = "UpdateOfflineTransaction"
        Dim RstFetch As Boolean    'UsedFor Fetching Data
        Dim mCurDate As Object     'Used inside the constructor to store current working app date
        Dim reloadStatus As String
        mCurDate = Nothing

        reloadStatus = ""

        Dim TDSVoucherNumber As Decimal = Decimal.Zero   'Used to hold tds voucherNumber for given transaction
        Dim vATVoucherNumber As Decimal = Decimal.Zero   'Used to hold vAT voucherNumber for given transaction
        ''Variable Initialisation
        Try
            ErrorStr = ""

            ' The record is read for the branch's current working date, so only transactions on
            ' that date can be converted. A DBNull date returns False with ErrorStr left empty.
            mCurDate = FetchWorkingDate(BranchID)


            If IsDBNull(mCurDate) Then      ''if no working date found then do nothing
                Exit Function
            Else
                PostOffLine = False
                RstFetch = GetRecord(BranchID, CDate(mCurDate), RecordNo, Nothing)

                'RECORD SHOULD EXIST
                If RstFetch = False Then
                    UpdateOffLineTransaction = False
                ElseIf mvarStatus = ReversalTypeEnum.Reversal Then   'transaction should not be reversed
                    UpdateOffLineTransaction = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0223") & "|"
                    ''This Transaction Already Reversed.Try Another transaction.|
                ElseIf mvarOffLineInd = OffLineIndEnum.OnLine Then   'check for offline transaction
                    UpdateOffLineTransaction = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0415") & "|"
                    ''This is a online transaction.Update will not go through.|
                ElseIf mvarOffLineInd <> OffLineIndEnum.OffLine Then
                    UpdateOffLineTransaction = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0416") & "|"
                    ''This transaction is already updated. This cannot be modified|
                Else

                    If ChequeBook Is Nothing Then ChequeBook = New bChequeBook

                    ' The indicator is switched in memory before the Modify so that the update
                    ' writes the record as online. PostOffLine stays True for the duration of that
                    ' write.
                    mvarOffLineInd = OffLineIndEnum.OnLine
                    PostOffLine = True
                    RstFetch = InsertUpdateRecord(DataUpdateEnum.Update)

                    ''WHEN PROBLEM IN INSERTING RECORD
                    If RstFetch = False Then
                        UpdateOffLineTransaction = False
                    Else
                        ' The deposit-side entry is made only after the Modify has succeeded, and
                        ' only for SystemFD vouchers.
                        If mvarVoucherType = VoucherTypesEnum.SystemFD Then
                            SaveDepositTransaction(0, 0, 0, 0)
                        End If

                        ' Loan follow-ups run only when Accounts.BaseType is 5. LoanDisbReversal
                        ' goes to the reversal routine and every other TrnType goes to
                        ' UpdateLoanTranasaction. Credit and debit natures are handled the same
                        ' way.
                        Select Case CrDr
                            Case TransactionNatureEnum.Credit, TransactionNatureEnum.GLCredit
                                If Accounts.BaseType = 5 And TrnType <> TransactionTypeEnum.Loan_Amout_withdrawal_Reversal Then ''Update Loan Transactions
                                    UpdateLoanTranasaction()
                                End If

                                If Accounts.BaseType = 5 And TrnType = TransactionTypeEnum.Loan_Amout_withdrawal_Reversal Then ''Update Loan Transactions
                                    UpdateLoanReversalTransactions()
                                End If

                            Case TransactionNatureEnum.Debit, TransactionNatureEnum.LoanRecovery, TransactionNatureEnum.GLDebit
                                If Accounts.BaseType = 5 And TrnType <> TransactionTypeEnum.Loan_Amout_withdrawal_Reversal Then ''Update Loan Transactions
                                    UpdateLoanTranasaction()
                                End If

                                'Reverse Loan Recovery
                                If Accounts.BaseType = 5 And TrnType = TransactionTypeEnum.Loan_Amout_withdrawal_Reversal Then ''Update Loan Transactions
                                    UpdateLoanReversalTransactions()
                                End If
                        End Select

                        UpdateOffLineTransaction = True
                        Exit Function

                    End If   ''If RstFetch = False Then
                End If   ''If Not RstFetch Then
            End If ''IF ISDBNUL(MCURDATE)
            ' Only the paths that did not convert reach this line. The success path leaves through
            ' Exit Function with PostOffLine still True.
            PostOffLine = False
        Catch ex As Exception
        End Try
    End Function

    Private Function IsTrnOfOtherCity(ByVal pAcno As Double, ByVal pBranchId As Integer) As Boolean
        Try
            Dim pCityId As Short = getBranchCityId(pBranchId)
            ' The first four characters of the account number are read as the account's branch id.
            ' For example, account 123400000567 gives branch 1234. The result is False when both
            ' cities match or when the lookup throws.
            Dim pAcCityId As Short = getBranchCityId(Val(Mid(pAcno, 1, 4)))
            If pCityId <> pAcCityId Then Return True
        Catch ex As Exception

        End Try
    End Function

    Private Sub UpdatePassingTrnIndicators(ByRef UpdateMode As DataUpdateEnum)
        Const wClassName As String = "UpdatePassingTrnIndicators"

        'If the Trn ie from Clearing or Inwrad , then Mark it as Passed
        Dim ObjPassInd As New bTrnPassingInd
        Dim RstAdd As Boolean

        Try
            ' Indicators are written only for ControlledTransactions that have non-blank
            ' PassTrnMessages. Otherwise nothing is recorded.
            If TrnProcessType = TransProcessEnum.ControlledTransactions And Trim(PassTrnMessages) <> "" Then

                ObjPassInd = New bTrnPassingInd
                'Insert Indicator for each records
                RstAdd = ObjPassInd.GeneratePassIndEntries(PassTrnMessages, mvarAuto, mvarBranchCode, mvarTrnDate, "")

                ObjPassInd = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Function CalculateCommission_Exchange(ByVal pCommExchType As Short, ByVal pRType As EnumClass.RemittanceParam, ByVal pAcno As Double, ByVal pPatNo As String, ByVal pSubPatNo As String, ByVal pAmt As Decimal) As Decimal
        Const wClassName As String = "CalculateCommission_Exchange"
        'Calculate commission and exchange in case of Cheque Return if applicable

        Dim obj As New bChargeCalc
        Dim pTrnCodeId As Integer
        Dim pPLAcno As Double

        Try
            obj = New bChargeCalc

            ' Type 1 is exchange and type 2 is commission. Any other value returns 0.
            If pCommExchType = 1 Then       'Exchange
                If pRType = EnumClass.RemittanceParam.DemandDraft Then
                    pTrnCodeId = 31

                ElseIf pRType = EnumClass.RemittanceParam.PayOrder Then
                    pTrnCodeId = 35
                End If
                ' This check comes after the If block, so TT credit transfers and own-cheque
                ' credits always use code 39. Remittance types not listed leave pTrnCodeId at 0.
                If pRType = EnumClass.RemittanceParam.TT_Credit_Transfer Or pRType = EnumClass.RemittanceParam.Own_Cheque_Credit Then pTrnCodeId = 39
                ' pPLAcno receives the credit account from the charge calculation, but it is local
                ' and is not passed back to the caller.
                Return obj.GetRunTimeChgForPatternSubPattern(pAcno, pTrnCodeId, pPatNo, pSubPatNo, pPLAcno, pAmt, pAmt, False, False, False, 0, 0, "", "", 0, False, 0, 0)
            ElseIf pCommExchType = 2 Then   'Commission
                If pRType = EnumClass.RemittanceParam.DemandDraft Then
                    pTrnCodeId = 175
                ElseIf pRType = EnumClass.RemittanceParam.PayOrder Then
                    pTrnCodeId = 175
                End If

                Return obj.GetRunTimeChgForPatternSubPattern(pAcno, pTrnCodeId, pPatNo, pSubPatNo, pPLAcno, pAmt, pAmt, False, False, False, 0, 0, "", "", 0, False, 0, 0)
            End If
            obj = Nothing
        Catch ex As Exception
        End Try
    End Function


    'Input 
    'pAcno              =>      AccountNumber GoingTobe Charged
    'pPattern           =>      Pattern of Service Charges
    'pSubPattern        =>      Sub Pattern 

    'OutPut
    'Ref Param . Functions Output Parameters
    'poutPLAcno         =>      OutPur Param That Returns The CR Account as set in Service Charge Definition

    Private Function GetInwdRetChg(ByVal pAcno As Double, ByVal pPattern As String, ByVal pSubPattern As String, ByRef poutPLAcno As Double, ByVal pTrnAmt As Decimal, ByRef pOutServiceTax As Decimal, ByRef pOutServiceTaxInfo As String, ByRef pOutServiceTaxVouchInfo As String) As Decimal
        Const wClassName As String = "GetInwdRetChg"
        'Get Transaction Charge for Cheque Return
        Dim obj As New bChargeCalc
        Dim pTChg As Decimal

        Try
            obj = New bChargeCalc
            ' Charge code 10 is used for the inward return charge. The service tax outputs flow
            ' straight into the caller's ByRef parameters. An exception returns 0.
            pTChg = obj.GetRunTimeChgForPatternSubPattern(pAcno, 10, pPattern, pSubPattern, poutPLAcno, pTrnAmt, pTrnAmt, 0, False, False, 0, pOutServiceTax, pOutServiceTaxInfo, pOutServiceTaxVouchInfo, 0, False, 0, 0)
            GetInwdRetChg = pTChg
            obj = Nothing
        Catch ex As Exception
        End Try
    End Function


    ''Make Disbursement Scheduled amount Deduction entry in the Account Disbursement
    ''Schedule Master. This function will be called by SaveTransaction and will need
    ''only Account No and Disbursement Amount to be deducted in call parameters
    Private Function MarkUsedAmountInDisbSchd() As Boolean
        Const wClassName As String = "MarkUsedAmountInDisbSchd"
        Dim obj As New bDisbursementSchedule

        Try
            obj = New bDisbursementSchedule
            ' AcNo, TrnDate and Amount must already hold the disbursement being posted, because
            ' they are read from this instance.
            MarkUsedAmountInDisbSchd = obj.UpdateUsedAmountInSchd(Me.AcNo, Me.TrnDate, Me.Amount)
            obj = Nothing
        Catch ex As Exception
        End Try
    End Function

    Private Function isDisbAmountAvail(ByVal dblAcNo As Double, ByVal crDisbRevAmt As Decimal) As Boolean
        Const wClassName As String = "isDisbAmountAvail"
        'Check whether Disbursement Amount is available to be reversed
        Dim d As New Solroza.Banking.CBS.CBSData.dDisbursementSchedule
        Dim dtSchdEffects As New DataTable
        Dim drSchdEffect As DataRow
        Dim totSchdEffect As Decimal = 0

        Try
            'If bank system is of Tiny nature then there is no checking for Disbursement Amount
            If GetBankNature() = 10 And VoucherTakenFrom = EnumClass.ModuleTypesEnum.LoanAccountTiny Then
                isDisbAmountAvail = True
                Exit Function
            End If

            d = New Solroza.Banking.CBS.CBSData.dDisbursementSchedule
            dtSchdEffects = d.GetRecForDisbReversalEffects(dblAcNo, Nothing)
            isDisbAmountAvail = False
            ' When the account has no schedule rows, the result is False, even for a zero amount.
            If dtSchdEffects.Rows.Count() <> 0 Then
                For Each drSchdEffect In dtSchdEffects.Rows
                    ' A DBNull ActualAmount counts as 0. For example, rows of 5000, null and 3000
                    ' total 8000, so a reversal of 8000 passes and 8001 fails.
                    totSchdEffect = totSchdEffect + IIf(IsDBNull(drSchdEffect.Item("ActualAmount")), 0, drSchdEffect.Item("ActualAmount"))
                Next
                If totSchdEffect >= crDisbRevAmt Then
                    isDisbAmountAvail = True
                    'Schd Amount is available to be reverted in Disbencement Schedule
                End If
            End If
            d = Nothing
            dtSchdEffects = Nothing
        Catch ex As Exception
        End Try
    End Function


    ''Reverse Disbursement amount From the disbursement schedule Master in case of
    ''Credit Loan Disbursement Reversal
    Private Function ReverseDisbEffectsInSchd(ByVal dblAcNo As Double, ByVal crRevAmt As Decimal) As Object
        Const wClassName As String = "ReverseDisbEffectsInSchd"
        Dim obj As New bDisbursementSchedule
        Try
            obj = New bDisbursementSchedule
            obj.ReverseDisbAmountInSchd(dblAcNo, crRevAmt)
            Return Nothing
        Catch ex As Exception
            ' Errors here are rethrown through LANVOVEXError instead of being absorbed.
            Throw LANVOVEXError(ex, wClassName, g_modName)
        Finally
            obj = Nothing
        End Try
    End Function


#End Region

    Public Function GetListForTrnCorrection_Deletion(ByVal iInd As Short, ByVal pBranchId As Integer, ByVal pSelOption As Short, ByVal pFromNode As Integer, ByVal pToNode As Integer, ByVal pFromRecNo As Integer, ByVal pToRecNo As Integer, ByVal pFromAmt As Decimal, ByVal pToAmt As Decimal) As DataTable
        Const wClassName As String = "GetListForTrnCorrection_Deletion"
        Dim dTrn As New Solroza.Banking.CBS.CBSData.dDailytransactions
        Dim dt As New DataTable

        Try
            dTrn = New Solroza.Banking.CBS.CBSData.dDailytransactions
            dt = dTrn.GetListForTrnCorrection_Deletion(iInd, pBranchId, pSelOption, pFromNode, pToNode, pFromRecNo, pToRecNo, pFromAmt, pToAmt, False)
            ' An empty result comes back as Nothing rather than an empty table, so callers must
            ' test for Nothing.
            If dt.Rows.Count = 0 Then Return Nothing
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, wClassName, g_modName)
        End Try
    End Function


End Class
