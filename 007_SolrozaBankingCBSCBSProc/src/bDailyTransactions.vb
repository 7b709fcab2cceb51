Option Strict Off
Option Explicit On


Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.DBConnectionDef

Partial Public Class bDailyTransactions : Inherits BusinessCommon : Implements IDisposable
    ''' <summary>
    ''' The module name is a string literal, so it does not follow the class if the class is renamed
    ''' or moved to another namespace. Keep it in step with the Namespace and Class lines by hand.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDailyTransactions"
    ''' <summary>
    ''' This flag makes Dispose safe to call more than once; it is set on the first call.
    ''' </summary>
    Private disposed As Boolean = False 'To check if the object is disposed


    ''' <summary>
    ''' TRNDELETIONTYPE shares the Short type with the code constants below. Its value is distinct
    ''' from 1 to 5.
    ''' </summary>
    Const TRNDELETIONTYPE As Short = 51

    ''' <summary>
    ''' These five codes are distinct values from 1 to 5. A new code must not reuse one of them.
    ''' </summary>
    Const TDSTMT As Short = 1
    Const FRMLSTPRNDT As Short = 2
    Const FORCRMTH As Short = 3
    Const FORPRTDT As Short = 4
    Const FRMACOPENDT As Short = 5

    ''' <summary>
    ''' The two distribution checks use distinct Byte codes, 1 and 2.
    ''' </summary>
    Const vcChkForIntDist As Byte = 1
    Const vcChkForMatDist As Byte = 2

    Public TrnProcessType As EnumClass.TransProcessEnum

    'local variable(s) to hold property value(s)
    Private mvarAuto As Integer 'local copy
    ''' <summary>
    ''' The date and time fields below are Object rather than Date, so they can hold Nothing, DBNull
    ''' or a string as well as a Date. Readers must allow for each.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer 'local copy
    ''' <summary>
    ''' Account numbers are held as Double. Whole numbers are exact only up to 2^53, which is
    ''' 9,007,199,254,740,992, so any account number of up to 15 digits round-trips unchanged.
    ''' </summary>
    Private mvarAcNo As Double
    ''' <summary>
    ''' A Short deposit number runs from -32,768 to 32,767. Assigning a larger value throws
    ''' OverflowException.
    ''' </summary>
    Private mvarDepositNumber As Short
    Private mvarStatus As Short
    Private mvarTrnType As Short
    Private mvarCrDr As EnumClass.TransactionNatureEnum
    ''' <summary>
    ''' Amounts use Decimal, so sums such as 0.1 + 0.2 give exactly 0.3. Use Decimal for any amount
    ''' added later to avoid rounding drift.
    ''' </summary>
    Private mvarAmount As Decimal
    Private mvarParticulars As String
    Private mvarAcType As Short
    Private mvarLedgerNumber As Short
    Private mvarChequeNumber As Integer
    Private mvarPayOrderType As Integer
    Private mvarChequeAlpha As String
    Private mvarChequeDate As Object
    Private mvarPassingIndicator As Short
    Private mvarLoanAdjIndicator As Short
    Private mvarFriTransIndicator As Short
    Private mvarVoucherNumber As Integer
    Private mvarVoucherTakenFrom As EnumClass.ModuleTypesEnum
    Private mvarVoucherType As EnumClass.VoucherTypesEnum
    Private mvarScrollID As Integer
    Private mvarTDBatchNumber As Integer
    Private mvarAdviceFlag As Short
    Private mvarSystemGenerated As Short
    Private mvarCorrectionInd As Short
    Private mvarCorrectionTime As Object
    Private mvarCorrectionOperator As Integer
    Private mvarCorrectionAuthoriser As Integer
    Private mvarCorrectionNode As Short
    Private mvarValueDate As Object
    Private mvarPrintedInPassBook As Short
    Private mvarEntryTime As Object
    Private mvarEntryNode As Short
    Private mvarAuthorisationTime As Object
    Private mvarAuthorisationNode As Short
    Private mvarOperator As Integer
    Private mvarOrgEntryOperator As Integer
    Private mvarOrgEntryNode As Integer
    Private mvarOrgEntryTime As Object
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    Private mvarTokenID As String
    Private mvarCashierOption As Short

    Private mvarDenominationFlag As Short
    ''' <summary>
    ''' This is Boolean while most indicator fields here are Short, so it carries only two states.
    ''' </summary>
    Private mvarValidForCashierCorrTrn As Boolean
    Private mvarCashierAuto As Integer
    Private mvarChannelID As Short
    Private mvarChannelSubID As Short
    Private mvarPrintAdvice As Short
    Private mvarPrintVoucher As Short
    Private mvarPrintReceipt As Short
    Private mvarPrintImmediate As Short
    Private mvarTransactionCode As Integer

    Private mvarblnMakeEntryInIR As Boolean


    Private mvarWorkingBalance As Decimal
    Private mvarOldWorkingBalance As Decimal

    Private mvarRejectCode As Short
    Private mvarActualCharge As Decimal

    Private mvarOffLineInd As EnumClass.OffLineIndEnum
    Private BranchInCoreBank As Boolean
    Private mvarFundsTrf As Short
    Private mvarMultiCashTrn As Boolean
    ''' <summary>
    ''' Booleans start False, so scroll incrementing is off until it is set.
    ''' </summary>
    Private mvarIncrementScroll As Boolean
    ''' <summary>
    ''' PostOffLine is set False both at construction and on Dispose.
    ''' </summary>
    Private PostOffLine As Boolean

    'Properties for the Temporary Purpose
    Private OldTrnAmount As Decimal
    ''' <summary>
    ''' OldChequeNumber is Decimal while ChequeNumber is Integer. Comparing the two widens the
    ''' Integer to Decimal.
    ''' </summary>
    Private OldChequeNumber As Decimal
    Private OldTokenNumber As String
    'Property over

    Public ErrorStr As String
    Public WarningMessages As String
    Public PassingMessages As String
    Public IsPANNoReqd As Boolean
    Public CustomerPANNo As String

    Private BalanceShortAmt As Decimal
    Public PassTrnMessages As String

    Dim mvarDeleteFlag As Short
    Dim mvarGovtHeadDesc As String
    Dim mvarGovtSubHeadDesc As String
    Dim mvarUtilServiceTypeDesc As String
    Dim mvarExchPatternDesc As String
    Dim mvarCommPatternDesc As String
    Dim mvarAutho1Name As String
    Dim mvarAutho2Name As String
    Dim mvarRefBranchName As String
    Dim mvarTrnTypeDesc As String
    Dim mvarAmountDebitCredit As Decimal
    Dim mvarInterestCreditToAccount As Decimal
    Dim mvarInterestDebitToAccount As Decimal
    Dim mvarInterestCreditToPL As Decimal
    Dim mvarInterestDebitToPL As Decimal
    Dim mvarInterestCreditToPayable As Decimal
    Dim mvarInterestDebitToPayable As Decimal
    Dim mvarInterestProvisionCreditToPayable As Decimal
    Dim mvarInterestProvisionDebitToPayable As Decimal
    Dim mvarInterestProvisionCreditToPL As Decimal
    Dim mvarInterestProvisionDebitToPL As Decimal
    Dim mvarExcessInterestCreditToAccount As Decimal
    Dim mvarExcessInterestDebitToPL As Decimal
    Dim mvarExcessInterestCreditToPayable As Decimal
    Dim mvarExcessInterestDebitToPayable As Decimal
    Dim mvarInterestCreditToOverdueAccount As Decimal
    Dim mvarInterestDebitToOverdueAccount As Decimal
    Dim mvarAmountCreditToOverdueAccount As Decimal
    Dim mvarAmountDebitToOverDueAccount As Decimal
    Dim mvarAmountCreditToAccount As Decimal
    Dim mvarAmountDebitToAccount As Decimal
    Dim mvarTDSDebitToAccount As Decimal
    Dim mvarTDSDebitToPayable As Decimal
    Dim mvarTDSCreditToTDSGL As Decimal

    Dim mvarTaxAmount As Decimal

    'added to check when a new account period is created  - if the trn date is > the previous day

    Dim blnNewAcPeriod As Boolean

    Dim mvarCrRemmitBrDDIssueLmt As Decimal
    Public WaivedCommAmount As Decimal
    Public WaivedExchangeAmount As Decimal
    ''' <summary>
    ''' A Short return count overflows past 32,767.
    ''' </summary>
    Public NoofTimesChequeReturned As Short

    Public MaxLoanDisbAmtAvailable As Decimal
    Public ClearingDetails As bTrnClgDetails
    Public RemitDetails As bTrnRemitDetails
    Public PayOrderDetails As bPayOrderTransactions
    Public IBIT As bibit
    Public Accounts As bAccounts
    Public CashierTrn As bCashierTransactions 'Object of Cashier class
    Public LockerDetails As bTrnLocker
    Public InwardReturnTrn As bInwardReturn
    Public GovtDetailsObj As bTrnGovernment
    Public UtilityDetailsObj As bTrnUtility
    Public MySplTrnObj As bTrnSpl
    Public ThirdPartyProdTrn As bTrnThirdPartyProduct
    Private myAccount As bAccounts
    Private BranchMaster As bBranchMaster
    Private ChequeBook As bChequeBook
    Private objTrans As dDailytransactions
    Private AccountType As bAccountType
    Public OtherPayment As bTrnOthPayment
    Private TrnPassIndObj As bTrnPassingInd
    Private strEventMsg As String
    Public MyMultipleCashWithDr As bMultipleCashColl
    Public PointerTrans As bPointerTransactions
    Public TrnCashInTransit As bTrnCashInTransit
    Public NRDTransactions As bTrnNRD
    Public PensionPayment As bTrnPensionPayment

    Dim mvarConvMaturityAmount As Decimal
    Dim mvarAutoRenewal As Short
    Dim mvarConvToAcNo As Double
    Dim mvarScheme As Short
    Dim mvarNoOfRenewal As Short
    Dim mvarTotalRenewal As Short
    Dim mvarRatePattern As Short
    Dim mvarInterestRate As Decimal
    Dim mvarConvFromAcNo As Double
    Dim mvarNewInterestFrequency As Short
    Dim mvarIsFwdChqIssued As Byte
    Dim mvarNewReceiptNumber As String
    Dim mvarIntPaymentAcNo As Double
    Dim mvarTDSAcNo As Double
    Dim mvarMaturityAcNo As Double
    Dim mvarLoanRecPrinciple As Decimal
    Dim mvarLoanRecInterest As Decimal
    Dim mvarLoanRecCharges As Decimal
    Dim mvarLoanRecPenal As Decimal

    Dim mvarLoanDuePrinciple As Decimal
    Dim mvarLoanDueInterest As Decimal
    Dim mvarLoanDueCharges As Decimal
    Dim mvarLoanDuePenal As Decimal

    ''''Loan properties for Silent Rec
    Dim mvarLoanDueSilentCharges As Decimal
    Dim mvarLoanDueSilentInterest As Decimal
    Dim mvarLoanDueSilentPenal As Decimal

    Dim mvarInsuranceChg As Decimal
    Dim mvarTDRenewRatePattern As Short
    Dim mvarTDRenewPeriodMonths As Short
    Dim mvarTDRenewPeriodDays As Short

    ''' <summary>
    ''' RaiseEvent with no handler attached does nothing, so raising either event is harmless when
    ''' no listener is registered.
    ''' </summary>
    Public Event NotifyEventMsg As NotifyEventMsgEventHandler
    Public Event DeleteTransaction As DeleteTransactionEventHandler

    Dim mvarIsChqOfConstituentBank As Byte
    ''' <summary>
    ''' The delimiter is control character 28, a non-printing character. Fields joined with it do
    ''' not split on any ordinary printable character typed into the text.
    ''' </summary>
    Private Const vcTrnSplDelimiter As String = Chr(28)

    ''''''''''''''''''''''''''''''''''''
    'Auto number for Other Payment

    Dim mvarOthPayDrAuto As Integer
    Dim mvarOthPayCrAuto As Integer
    Dim mvarTDIntDistributionStr As String
    Dim mvarTDMatDistributionStr As String
    Dim mvarTDIntDistributionAcNoStr As String
    Dim mvarTDMatDistributionAcNoStr As String
    ''''''''''''''''''''''''''''''''''
    Dim mvarModuleCode As Integer

    Dim MaxPANAmtForCashDeposit As Decimal
    Private mvarExcessInterest As Decimal
    Private mvarRemainAmtAcNo As Double
    Private mvarRemainAmtPayMode As Short
    Private mvarRenewMode As Byte
    Private mvarRemainAmt As Decimal
    Private mvarRenewAmtOverMat As Decimal
    Private mvarEffRenewalDate As Object

    Private mvarInwdClgThruFloppy As Boolean
    Private BranchCityCode As Short

    Dim IsCalledFromPassing As Boolean

    Public ServiceTaxVoucherInfo As String
    Public CalcServiceTaxInfoDisp As String

    Private mvarCurrencyCode As String
    Private mvarCurrencyRate As Decimal
    Private mvarCurrencyAmount As Decimal
    Private sAccountCurrency As String
    Private sBrBaseCurrency As String
    Private crCrossCurrNotRate As Decimal
    Private intOtherCurrAcAccessOnTerminal As Short

    Public TrfDrCurrencyCode As String
    Public DispAcAlpha As String
    Public DispAcName As String
    Public DispAcCurrency As String
    Public IsDenoEntryFromCashier As Boolean
    Private blnDelFromTrfBatch As Boolean
    Public DispInterBrOrgAcNo As Double
    Public DispInterBrOrgAcName As String
    Public DispInterBrOrgAcAlpha As String
    Private IsCalledFromBCTTTransactions As Boolean
    Private InterestPayble As Boolean
    Private curConverAmt As Decimal
    ''' <summary>
    ''' This is one of the few fields with a non-default starting value. Cross-currency checking is
    ''' on for every new instance until it is turned off.
    ''' </summary>
    Private blnCheckForCrossCCy As Boolean = True

    Dim mvarNewDepositNumber As Short

    ''' <summary>
    ''' mvarPrematureIntRate is Short, so it holds whole numbers only. A rate with a fractional part
    ''' cannot be kept here without rounding.
    ''' </summary>
    Private mvarPrematureIntRate As Short
    ''' <summary>
    ''' Single keeps about 7 significant digits and stores most decimal fractions approximately; for
    ''' example, 7.1 is held as about 7.0999999.
    ''' </summary>
    Private mvarPreMatRate As Single
    Private mvarTotalCashForTD As Decimal

    Dim mRenewToken As String
    Dim mvarRenewToOtherScheme As Boolean

    Dim mvarLateIntRec As Decimal
    Dim mvarLateIntDue As Decimal

    'Variables for buying and selling Rate.
    'changed from single to decimal
    Dim mvarCurrencyBuyingRate As Decimal
    Dim mvarCurrencySellingRate As Decimal
    Private mvarTrnFromSociety As Boolean


    Private mvarIsBalanceShort As Boolean
    ''' <summary>
    ''' A fresh DataTable is created with each instance, so rsMain is never Nothing before Dispose.
    ''' </summary>
    Private rsMain As New DataTable

    Public CustPISTrans As bCustPISTransaction
    Public CPCSTrn As bTrnCPCS
    Private mvarOrigCurrencyBuyingRate As Decimal
    Private mvarOrigCurrencySellingRate As Decimal
    Private mvarOrigAmount As Decimal
    Private mvarSpecialChqAmount As Decimal
    Private mvarPenaltyCharges As Decimal 'Maharashta Module
    Private mvarStationaryCharges As Decimal 'Maharashta Module
    Private mvarPartWithInttoPay As Decimal 'NS Module
    Dim mvarDailyDepPayment As Boolean 'NS Module
    Private mvarNewPenalAmount As Decimal 'NS Module
    Private blnIsReceivableAccounting As Boolean
    Private mvarRenewalDiffRate As Decimal
    Private _BankNature As EnumClass.BankNatureEnum  'NS Changes (26/2/2009)
    Private blnRemitBranchInCoreBank As Boolean
    Private mvarLoanRepayWithBreakup As Boolean 'NS Module for NPA Changes(22/6/2009)
    Private blnIsGenCrossCurrency As Boolean
    Private mvarLoanRecRevInt As Decimal 'for Loan Reversal Transactions


    Public blnChargesAtDayEndTime As Boolean

    Dim mDirectAcOpen As Boolean

    Dim vsCharges3 As Decimal
    Dim vsInterest3 As Decimal 'Interest to be charged
    Dim vsPenal3 As Decimal 'Penal Interest to be charged
    Dim vsPrincipal3 As Decimal 'Total Principal

    Private vsReceivableNPAInt As Decimal
    Dim decRecOthChg As Decimal
    Dim decRecInsuChg As Decimal
    Dim decRecExtraInt As Decimal
    Dim decRecInt As Decimal
    Dim decRecNPAInt As Decimal
    Dim decRecExtraCurInt As Decimal
    Dim decRecCurInt As Decimal
    Dim decRecPrincipal As Decimal
    Dim decrecRevRec As Decimal
    Dim decRecAprisalChg As Decimal
    Dim decReceivedLoanRebat As Decimal

    ''' <summary>
    ''' The pipe is an ordinary printable character. A value that itself contains "|" will split as
    ''' an extra row.
    ''' </summary>
    Private ROWDELIMINATOR As String = "|"
    Public blnFromDayBegin As Boolean
    Private mTurnOver As Decimal
    ''' <summary>
    ''' In VB.NET, Long is 64-bit.
    ''' </summary>
    Public lngProgid As Long
    Public isForSafixReversal As Boolean
    Private mVarRTGSMsg As String
    Public blnCheckForDiscriationLimit As Boolean
    Public ForceDeleteEntry As Boolean

    Public PurposeCode As Short
    ''' <summary>
    ''' An Int32 bank reference holds at most 2,147,483,647. A longer reference throws
    ''' OverflowException on assignment.
    ''' </summary>
    Public BankRefNo As Int32


    ''''''''''''''''''''''''''''''''''''''
    Public Sub New()
        ' The parameterless constructor creates most public sub-objects up front so callers can
        ' fill them without a Nothing check. CashierTrn, MySplTrnObj, TrnCashInTransit and
        ' CustPISTrans are not created here and start as Nothing.
        ClearingDetails = New bTrnClgDetails
        RemitDetails = New bTrnRemitDetails
        PayOrderDetails = New bPayOrderTransactions
        IBIT = New bibit
        Accounts = New bAccounts
        MyMultipleCashWithDr = New bMultipleCashColl
        LockerDetails = New bTrnLocker
        InwardReturnTrn = New bInwardReturn
        GovtDetailsObj = New bTrnGovernment
        OtherPayment = New bTrnOthPayment
        UtilityDetailsObj = New bTrnUtility
        ThirdPartyProdTrn = New bTrnThirdPartyProduct
        PointerTrans = New bPointerTransactions
        PostOffLine = False
        IsCalledFromBCTTTransactions = False
        NRDTransactions = New bTrnNRD
        PensionPayment = New bTrnPensionPayment
        CPCSTrn = New bTrnCPCS
        ' The bank nature is read once per instance. A later change to the value returned by
        ' GetBankNature is not seen by an existing object.
        _BankNature = getBankNature()
    End Sub
    ''' <summary>
    ''' This overload only reads the bank nature. No sub-objects are created, whatever
    ''' LoadSubObjects holds, so every sub-object field stays Nothing until a caller assigns it.
    ''' Code reached through this overload must check for Nothing before use.
    ''' </summary>
    Public Sub New(ByVal LoadSubObjects As Boolean)
        _BankNature = getBankNature()
    End Sub

    ''' <summary>
    ''' GC.SuppressFinalize runs after cleanup so the finalizer queue does not process this object
    ''' again once its sub-objects are released.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Dispose(True) is the only call shown, so sub-objects are always disposed here. The disposed
    ''' flag turns a second call into a no-op. Fields are still cleared when disposing is False.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' Insert code to free unmanaged resources.
                If Not (Accounts Is Nothing) Then
                    Accounts.Dispose()
                End If
                If Not (myAccount Is Nothing) Then
                    myAccount.Dispose()
                End If
                If Not (ClearingDetails Is Nothing) Then
                    ClearingDetails.Dispose()
                End If
                If Not (RemitDetails Is Nothing) Then
                    RemitDetails.Dispose()
                End If
                If Not (BranchMaster Is Nothing) Then
                    BranchMaster.Dispose()
                End If
                If Not (ChequeBook Is Nothing) Then
                    ChequeBook.Dispose()
                End If
                If Not (MyMultipleCashWithDr Is Nothing) Then
                    MyMultipleCashWithDr.Dispose()
                End If
                If Not (PayOrderDetails Is Nothing) Then
                    PayOrderDetails.Dispose()
                End If
                If Not (IBIT Is Nothing) Then
                    IBIT.Dispose()
                End If
                If Not (GovtDetailsObj Is Nothing) Then
                    GovtDetailsObj.Dispose()
                End If
                If Not (OtherPayment Is Nothing) Then
                    OtherPayment.Dispose()
                End If
                If Not (UtilityDetailsObj Is Nothing) Then
                    UtilityDetailsObj.Dispose()
                End If
                If Not (ThirdPartyProdTrn Is Nothing) Then
                    ThirdPartyProdTrn.Dispose()
                End If
                If Not (CPCSTrn Is Nothing) Then
                    CPCSTrn.Dispose()
                End If
                If Not (LockerDetails Is Nothing) Then
                    LockerDetails.Dispose()
                End If
                If Not (InwardReturnTrn Is Nothing) Then
                    InwardReturnTrn.Dispose()
                End If
                If Not (PointerTrans Is Nothing) Then
                    PointerTrans.Dispose()
                End If
                If Not (NRDTransactions Is Nothing) Then
                    NRDTransactions.Dispose()
                End If
                If Not (PensionPayment Is Nothing) Then
                    PensionPayment.Dispose()
                End If
                If Not (AccountType Is Nothing) Then
                    AccountType.Dispose()
                End If
                If Not (TrnPassIndObj Is Nothing) Then
                    TrnPassIndObj.Dispose()
                End If

                If Not (TrnCashInTransit Is Nothing) Then
                    TrnCashInTransit.Dispose()
                End If

                If Not (CustPISTrans Is Nothing) Then
                    CustPISTrans.Dispose()
                End If

            End If
            ' Make sure properties contain null references to protected managed resources
            disposed = True
            ' References are dropped after disposal so later access fails on Nothing instead of
            ' reaching a disposed object. CashierTrn and MySplTrnObj are neither disposed nor
            ' cleared here, so whoever assigns them must release them.
            Accounts = Nothing
            myAccount = Nothing
            ClearingDetails = Nothing
            RemitDetails = Nothing
            BranchMaster = Nothing
            ChequeBook = Nothing
            MyMultipleCashWithDr = Nothing
            PayOrderDetails = Nothing
            IBIT = Nothing
            GovtDetailsObj = Nothing
            OtherPayment = Nothing
            UtilityDetailsObj = Nothing
            ThirdPartyProdTrn = Nothing
            CPCSTrn = Nothing
            LockerDetails = Nothing
            InwardReturnTrn = Nothing
            PointerTrans = Nothing
            NRDTransactions = Nothing
            PensionPayment = Nothing
            objTrans = Nothing
            AccountType = Nothing
            TrnPassIndObj = Nothing
            TrnCashInTransit = Nothing
            CustPISTrans = Nothing
            ' rsMain is created at field initialisation, so it is only Nothing after this block
            ' has run once. Its rows are cleared before the table is disposed, and any member
            ' reading rsMain must not run after Dispose.
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing
            ' PostOffLine is reset even after cleanup, so a disposed instance always reports
            ' False.
            PostOffLine = False
        End If
    End Sub
    Public Property LoanRecRevInt() As Decimal
        Get
            Return mvarLoanRecRevInt
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanRecRevInt = Value
        End Set
    End Property

    ''' <summary>
    ''' The effective renewal date is an Object and is stored unchecked, like the other date fields.
    ''' </summary>
    Public Property EffRenewalDate() As Object
        Get
            Return mvarEffRenewalDate
        End Get
        Set(ByVal Value As Object)

            mvarEffRenewalDate = Value
        End Set
    End Property

    ''' <summary>
    ''' RenewMode is a Byte. Assigning a value above 255 or below 0 throws OverflowException.
    ''' </summary>
    Public Property RenewMode() As Byte
        Get
            Return mvarRenewMode
        End Get
        Set(ByVal Value As Byte)

            mvarRenewMode = Value
        End Set
    End Property

    Public Property ExcessInterest() As Decimal
        Get
            Return mvarExcessInterest
        End Get
        Set(ByVal Value As Decimal)

            mvarExcessInterest = Value
        End Set
    End Property


    Public Property RemainAmtAcNo() As Double
        Get
            Return mvarRemainAmtAcNo
        End Get
        Set(ByVal Value As Double)

            mvarRemainAmtAcNo = Value
        End Set
    End Property

    Public Property RemainAmtPayMode() As Short
        Get
            Return mvarRemainAmtPayMode
        End Get
        Set(ByVal Value As Short)

            mvarRemainAmtPayMode = Value
        End Set
    End Property


    Public Property RenewAmtOverMat() As Decimal
        Get
            Return mvarRenewAmtOverMat
        End Get
        Set(ByVal Value As Decimal)

            mvarRenewAmtOverMat = Value
        End Set
    End Property
    Public Property RemainAmt() As Decimal
        Get
            Return mvarRemainAmt
        End Get
        Set(ByVal Value As Decimal)

            mvarRemainAmt = Value
        End Set
    End Property

    ''' <summary>
    ''' TrnAuto is backed by mvarAuto.
    ''' </summary>
    Public Property TrnAuto() As Integer
        Get
            TrnAuto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.TrnAuto = 5

            mvarAuto = Value
        End Set
    End Property


    ''' <summary>
    ''' TrnDate is Object, so the setter takes any value with no conversion or check. Under Option
    ''' Strict Off, conversion to a date happens late, at the point of use.
    ''' </summary>
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.TrnDate = 5

            mvarTrnDate = Value
        End Set
    End Property


    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.BranchCode = 5

            mvarBranchCode = Value
        End Set
    End Property


    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AcNo = 5

            mvarAcNo = Value
        End Set
    End Property


    Public Property DepositNumber() As Short
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.DepositNumber = 5

            mvarDepositNumber = Value
        End Set
    End Property


    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Status = 5

            mvarStatus = Value
        End Set
    End Property


    Public Property TrnType() As Short
        Get
            TrnType = mvarTrnType
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.TrnType = 5

            mvarTrnType = Value
        End Set
    End Property


    ''' <summary>
    ''' CrDr accepts any value of the underlying type, not only named members of
    ''' TransactionNatureEnum.
    ''' </summary>
    Public Property CrDr() As EnumClass.TransactionNatureEnum
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal Value As EnumClass.TransactionNatureEnum)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CrDr = 5

            mvarCrDr = Value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Amount = 5

            mvarAmount = Value
        End Set
    End Property


    ''' <summary>
    ''' Particulars is stored without trimming or a length check.
    ''' </summary>
    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Particulars = 5

            mvarParticulars = Value
        End Set
    End Property


    Public Property AcType() As Short
        Get
            AcType = mvarAcType
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AcType = 5

            mvarAcType = Value
        End Set
    End Property


    Public Property LedgerNumber() As Short
        Get
            LedgerNumber = mvarLedgerNumber
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LedgerNumber = 5

            mvarLedgerNumber = Value
        End Set
    End Property


    Public Property ChequeNumber() As Integer
        Get
            ChequeNumber = mvarChequeNumber
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ChequeNumber = 5

            mvarChequeNumber = Value
        End Set
    End Property
    ''' <summary>
    ''' ChequeAlpha is stored as given, with no case or length normalisation.
    ''' </summary>
    Public Property ChequeAlpha() As String
        Get
            ChequeAlpha = mvarChequeAlpha
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ChequeAlpha = 5

            mvarChequeAlpha = Value
        End Set
    End Property

    ''' <summary>
    ''' ChequeDate accepts any object unchanged; nothing here checks it against TrnDate.
    ''' </summary>
    Public Property ChequeDate() As Object
        Get
            ChequeDate = mvarChequeDate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ChequeDate = 5

            mvarChequeDate = Value
        End Set
    End Property


    Public Property PassingIndicator() As Short
        Get
            PassingIndicator = mvarPassingIndicator
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.PassingIndicator = 5

            mvarPassingIndicator = Value
        End Set
    End Property


    Public Property LoanAdjIndicator() As Short
        Get
            LoanAdjIndicator = mvarLoanAdjIndicator
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LoanAdjIndicator = 5

            mvarLoanAdjIndicator = Value
        End Set
    End Property


    Public Property FriTransIndicator() As Short
        Get
            FriTransIndicator = mvarFriTransIndicator
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.FriTransIndicator = 5

            mvarFriTransIndicator = Value
        End Set
    End Property


    Public Property VoucherNumber() As Integer
        Get
            VoucherNumber = mvarVoucherNumber
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.VoucherNumber = 5

            mvarVoucherNumber = Value
        End Set
    End Property


    ''' <summary>
    ''' The CType calls convert the enum to its own type, so the value passes through unchanged in
    ''' both directions.
    ''' </summary>
    Public Property VoucherTakenFrom() As EnumClass.ModuleTypesEnum
        Get
            VoucherTakenFrom = CType(mvarVoucherTakenFrom, EnumClass.ModuleTypesEnum)
        End Get
        Set(ByVal Value As EnumClass.ModuleTypesEnum)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.VoucherTakenFrom = 5

            mvarVoucherTakenFrom = CType(Value, EnumClass.ModuleTypesEnum)
        End Set
    End Property


    ''' <summary>
    ''' VoucherType is stored as given; an enum property accepts any underlying number, including
    ''' ones the enum does not name.
    ''' </summary>
    Public Property VoucherType() As EnumClass.VoucherTypesEnum
        Get
            VoucherType = mvarVoucherType
        End Get
        Set(ByVal Value As EnumClass.VoucherTypesEnum)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.VoucherType = 5

            mvarVoucherType = Value
        End Set
    End Property


    Public Property ScrollID() As Integer
        Get
            ScrollID = mvarScrollID
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ScrollID = 5

            mvarScrollID = Value
        End Set
    End Property


    Public Property TDBatchNumber() As Integer
        Get
            TDBatchNumber = mvarTDBatchNumber
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.TDBatchNumber = 5

            mvarTDBatchNumber = Value
        End Set
    End Property


    Public Property AdviceFlag() As Short
        Get
            AdviceFlag = mvarAdviceFlag
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AdviceFlag = 5

            mvarAdviceFlag = Value
        End Set
    End Property


    Public Property SystemGenerated() As Short
        Get
            SystemGenerated = mvarSystemGenerated
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.SystemGenerated = 5

            mvarSystemGenerated = Value
        End Set
    End Property


    Public Property CorrectionInd() As Short
        Get
            CorrectionInd = mvarCorrectionInd
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CorrectionInd = 5

            mvarCorrectionInd = Value
        End Set
    End Property


    Public Property CorrectionTime() As Object
        Get
            CorrectionTime = mvarCorrectionTime
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CorrectionTime = 5

            mvarCorrectionTime = Value
        End Set
    End Property


    Public Property CorrectionOperator() As Integer
        Get
            CorrectionOperator = mvarCorrectionOperator
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CorrectionOperator = 5

            mvarCorrectionOperator = Value
        End Set
    End Property


    Public Property CorrectionAuthoriser() As Integer
        Get
            CorrectionAuthoriser = mvarCorrectionAuthoriser
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CorrectionAuthoriser = 5

            mvarCorrectionAuthoriser = Value
        End Set
    End Property

    Public Property CorrectionNode() As Short
        Get
            CorrectionNode = mvarCorrectionNode
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CorrectionNode = 5

            mvarCorrectionNode = Value
        End Set
    End Property


    ''' <summary>
    ''' ValueDate is stored as given, with no relation to TrnDate enforced.
    ''' </summary>
    Public Property ValueDate() As Object
        Get
            ValueDate = mvarValueDate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ValueDate = 5

            mvarValueDate = Value
        End Set
    End Property


    Public Property PrintedInPassBook() As Short
        Get
            PrintedInPassBook = mvarPrintedInPassBook
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.PrintedInPassBook = 5

            mvarPrintedInPassBook = Value
        End Set
    End Property


    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.EntryTime = 5

            mvarEntryTime = Value
        End Set
    End Property

    Public Property OrgEntryTime() As Object
        Get
            OrgEntryTime = mvarOrgEntryTime
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.OrgEntryTime = 5

            mvarOrgEntryTime = Value
        End Set
    End Property


    Public Property EntryNode() As Short
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.EntryNode = 5

            mvarEntryNode = Value
        End Set
    End Property


    Public Property AuthorisationTime() As Object
        Get
            AuthorisationTime = mvarAuthorisationTime
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AuthorisationTime = 5

            mvarAuthorisationTime = Value
        End Set
    End Property


    Public Property AuthorisationNode() As Short
        Get
            AuthorisationNode = mvarAuthorisationNode
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AuthorisationNode = 5

            mvarAuthorisationNode = Value
        End Set
    End Property


    ''' <summary>
    ''' OperatorID is backed by mvarOperator, not by a field of the same name.
    ''' </summary>
    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.OperatorID = 5

            mvarOperator = Value
        End Set
    End Property


    Public Property OrgEntryOperator() As Integer
        Get
            OrgEntryOperator = mvarOrgEntryOperator
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.OrgEntryOperator = 5

            mvarOrgEntryOperator = Value
        End Set
    End Property
    Public Property OrgEntryNode() As Integer
        Get
            OrgEntryNode = mvarOrgEntryNode
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.OrgEntryNode = 5

            mvarOrgEntryNode = Value
        End Set
    End Property


    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Supervisor = 5

            mvarSupervisor = Value
        End Set
    End Property


    ''' <summary>
    ''' Authorised is a Short, so more than two states can be stored.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Authorised = 5

            mvarAuthorised = Value
        End Set
    End Property


    Public Property ChannelID() As Short
        Get
            ChannelID = mvarChannelID
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ChannelID = 5

            mvarChannelID = Value
        End Set
    End Property


    Public Property ChannelSubID() As Short
        Get
            ChannelSubID = mvarChannelSubID
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ChannelSubID = 5

            mvarChannelSubID = Value
        End Set
    End Property


    Public Property PrintAdvice() As Short
        Get
            PrintAdvice = mvarPrintAdvice
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.PrintAdvice = 5

            mvarPrintAdvice = Value
        End Set
    End Property


    Public Property PrintVoucher() As Short
        Get
            PrintVoucher = mvarPrintVoucher
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.PrintVoucher = 5

            mvarPrintVoucher = Value
        End Set
    End Property


    Public Property PrintReceipt() As Short
        Get
            PrintReceipt = mvarPrintReceipt
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.PrintReceipt = 5

            mvarPrintReceipt = Value
        End Set
    End Property


    Public Property PrintImmediate() As Short
        Get
            PrintImmediate = mvarPrintImmediate
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.PrintImmediate = 5

            mvarPrintImmediate = Value
        End Set
    End Property


    Public Property TransactionCode() As Integer
        Get
            TransactionCode = mvarTransactionCode
        End Get
        Set(ByVal Value As Integer)
            mvarTransactionCode = Value
        End Set
    End Property

    ''' <summary>
    ''' The conversion maturity amount is stored as given, with no link enforced to Amount.
    ''' </summary>
    Public Property ConvMaturityAmount() As Decimal
        Get
            ConvMaturityAmount = mvarConvMaturityAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarConvMaturityAmount = Value
        End Set
    End Property

    Public Property IntPaymentAcNo() As Double
        Get
            IntPaymentAcNo = mvarIntPaymentAcNo
        End Get
        Set(ByVal Value As Double)
            mvarIntPaymentAcNo = Value
        End Set
    End Property

    ''' <summary>
    ''' NewTDSAcNo reads and writes mvarTDSAcNo; the field name has no "New" prefix.
    ''' </summary>
    Public Property NewTDSAcNo() As Double
        Get
            NewTDSAcNo = mvarTDSAcNo
        End Get
        Set(ByVal Value As Double)

            mvarTDSAcNo = Value
        End Set
    End Property
    ''' <summary>
    ''' NewMaturityAcNo is backed by mvarMaturityAcNo.
    ''' </summary>
    Public Property NewMaturityAcNo() As Double
        Get
            NewMaturityAcNo = mvarMaturityAcNo
        End Get
        Set(ByVal Value As Double)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.NewMaturityAcNo = 5

            mvarMaturityAcNo = Value
        End Set
    End Property
    Public Property ConvToAcNo() As Double
        Get
            ConvToAcNo = mvarConvToAcNo
        End Get
        Set(ByVal Value As Double)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ConvToAcNo = 5

            mvarConvToAcNo = Value
        End Set
    End Property


    Public Property ConvFromAcNo() As Double
        Get
            ConvFromAcNo = mvarConvFromAcNo

        End Get
        Set(ByVal Value As Double)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ConvFromAcNo = 5
            mvarConvFromAcNo = Value
        End Set
    End Property

    Public Property NewInterestFrequency() As Short
        Get
            NewInterestFrequency = mvarNewInterestFrequency
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.NewInterestFrequency = 5

            mvarNewInterestFrequency = Value
        End Set
    End Property


    Public Property NewReceiptNumber() As String
        Get
            NewReceiptNumber = mvarNewReceiptNumber
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.NewReceiptNumber = 5

            mvarNewReceiptNumber = Value
        End Set
    End Property
    ''' <summary>
    ''' IsFwdChqIssued is a Byte, so it holds 0 to 255 and not only 0 or 1.
    ''' </summary>
    Public Property IsFwdChqIssued() As Byte
        Get
            IsFwdChqIssued = mvarIsFwdChqIssued
        End Get
        Set(ByVal Value As Byte)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.IsFwdChqIssued = 5

            mvarIsFwdChqIssued = Value
        End Set
    End Property


    Public Property NoOfRenewal() As Short
        Get
            NoOfRenewal = mvarNoOfRenewal
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.NoOfRenewal = 5

            mvarNoOfRenewal = Value
        End Set
    End Property


    Public Property TotalRenewal() As Short
        Get
            TotalRenewal = mvarTotalRenewal
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.TotalRenewal = 5

            mvarTotalRenewal = Value
        End Set
    End Property


    Public Property RatePattern() As Short
        Get
            RatePattern = mvarRatePattern
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.RatePattern = 5

            mvarRatePattern = Value
        End Set
    End Property


    Public Property Scheme() As Short
        Get
            Scheme = mvarScheme
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Scheme = 5

            mvarScheme = Value
        End Set
    End Property


    Public Property InterestRate() As Decimal
        Get
            InterestRate = mvarInterestRate
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.InterestRate = 5

            mvarInterestRate = Value
        End Set
    End Property

    ''' <summary>
    ''' The recovered loan components are separate values. Nothing here requires them to sum to
    ''' Amount.
    ''' </summary>
    Public Property LoanRecPrinciple() As Decimal
        Get
            LoanRecPrinciple = mvarLoanRecPrinciple
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LoanRecPrinciple = 5

            mvarLoanRecPrinciple = Value
        End Set
    End Property

    Public Property LoanRecInterest() As Decimal
        Get
            LoanRecInterest = mvarLoanRecInterest
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LoanRecInterest = 5

            mvarLoanRecInterest = Value
        End Set
    End Property

    Public Property LoanRecCharges() As Decimal
        Get
            LoanRecCharges = mvarLoanRecCharges
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LoanRecCharges = 5

            mvarLoanRecCharges = Value
        End Set
    End Property

    Public Property LoanRecPenal() As Decimal
        Get
            LoanRecPenal = mvarLoanRecPenal
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LoanRecPenal = 5

            mvarLoanRecPenal = Value
        End Set
    End Property

    ''' <summary>
    ''' LoanDuePrinciple, LoanDueInterest and LoanDuePenal are write-only. Callers can set them but
    ''' never read them back, and only code inside this class sees the values. LoanDueCharges, by
    ''' contrast, is read/write.
    ''' </summary>
    Public WriteOnly Property LoanDuePrinciple() As Decimal
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LoanDuePrinciple = 5

            mvarLoanDuePrinciple = Value
        End Set
    End Property
    Public WriteOnly Property LoanDueInterest() As Decimal
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LoanDueInterest = 5

            mvarLoanDueInterest = Value
        End Set
    End Property
    Public Property LoanDueCharges() As Decimal
        Get
            LoanDueCharges = mvarLoanDueCharges
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LoanDueCharges = 5

            mvarLoanDueCharges = Value
        End Set
    End Property
    Public WriteOnly Property LoanDuePenal() As Decimal
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LoanDuePenal = 5

            mvarLoanDuePenal = Value
        End Set
    End Property
    ''' <summary>
    ''' Silent interest and penal can be read back; silent charges cannot.
    ''' </summary>
    Public Property LoanDueSilentInterest() As Decimal
        Get
            LoanDueSilentInterest = mvarLoanDueSilentInterest
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LoanDueSilentInterest = 5

            mvarLoanDueSilentInterest = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only like the other due amounts, except that LoanDueSilentInterest and
    ''' LoanDueSilentPenal can be read back while this one cannot.
    ''' </summary>
    Public WriteOnly Property LoanDueSilentCharges() As Decimal
        Set(ByVal Value As Decimal)
            mvarLoanDueSilentCharges = Value
        End Set
    End Property
    Public Property LoanDueSilentPenal() As Decimal
        Get
            LoanDueSilentPenal = mvarLoanDueSilentPenal
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LoanDueSilentPenal = 5

            mvarLoanDueSilentPenal = Value
        End Set
    End Property

    Public Property InsuranceChg() As Decimal
        Get
            InsuranceChg = mvarInsuranceChg
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.InsuranceChg = 5

            mvarInsuranceChg = Value
        End Set
    End Property
    ''' <summary>
    ''' The TD renewal rate pattern, months and days are write-only. A caller that needs the values
    ''' afterwards has to keep its own copy.
    ''' </summary>
    Public WriteOnly Property TDRenewRatePattern() As Short
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.TDRenewRatePattern = 5

            mvarTDRenewRatePattern = Value
        End Set
    End Property
    Public WriteOnly Property TDRenewPeriodMonths() As Short
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.TDRenewPeriodMonths = 5

            mvarTDRenewPeriodMonths = Value
        End Set
    End Property
    Public WriteOnly Property TDRenewPeriodDays() As Short
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.TDRenewPeriodDays = 5

            mvarTDRenewPeriodDays = Value
        End Set
    End Property
    Public Property OthPayDrAuto() As Integer
        Get
            Return mvarOthPayDrAuto
        End Get
        Set(ByVal Value As Integer)
            mvarOthPayDrAuto = Value
        End Set
    End Property

    Public Property OthPayCrAuto() As Integer
        Get
            Return mvarOthPayCrAuto
        End Get
        Set(ByVal Value As Integer)
            mvarOthPayCrAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' The distribution strings are stored as given; their format is not checked on assignment.
    ''' </summary>
    Public Property TDIntDistributionStr() As String
        Get
            Return mvarTDIntDistributionStr
        End Get
        Set(ByVal Value As String)
            mvarTDIntDistributionStr = Value
        End Set
    End Property
    Public Property TDMatDistributionStr() As String
        Get
            Return mvarTDMatDistributionStr
        End Get
        Set(ByVal Value As String)
            mvarTDMatDistributionStr = Value
        End Set
    End Property

    Public Property ModuleCode() As Integer
        Get
            Return mvarModuleCode
        End Get
        Set(ByVal Value As Integer)
            mvarModuleCode = Value
        End Set
    End Property


    ''' <summary>
    ''' TokenID is stored as given. Nothing and an empty string are kept as distinct values.
    ''' </summary>
    Public Property TokenID() As String
        Get
            TokenID = mvarTokenID
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.TokenID = 5

            mvarTokenID = Value
        End Set
    End Property

    Public Property CashierOption() As Short
        Get
            CashierOption = mvarCashierOption
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CashierOption = 5

            mvarCashierOption = Value
        End Set
    End Property


    ''' <summary>
    ''' DenominationFlag is stored as given; its allowed values are not checked here.
    ''' </summary>
    Public Property DenominationFlag() As Short
        Get
            DenominationFlag = mvarDenominationFlag
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.DenominationFlag = 5

            mvarDenominationFlag = Value
        End Set
    End Property

    ''' <summary>
    ''' CashierAuto defaults to 0 until assigned.
    ''' </summary>
    Public Property CashierAuto() As Integer
        Get
            CashierAuto = mvarCashierAuto
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CashierAuto = 5

            mvarCashierAuto = Value
        End Set
    End Property


End Class
