' Holds the state of one transaction as public fields, with no methods of its own. Callers fill
' the fields and read them back, and the DataCommon base supplies data access. The fields fall
' into groups by prefix: C-prefixed counts paired with dnUpdate-prefixed counterparts,
' dly-prefixed values, ATM_-prefixed values and an MOF structure. Nothing here enforces an order
' of assignment or validates values, so keeping the groups consistent is left to the code that
' uses the class.
Imports System.Data.Common
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dTransactions
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    Public CashierAuto As Integer
    Public TrnDate As Date
    Public BranchCode As Integer
    Public Acno As Double
    Public DepositNumber As Short
    Public CashierNumber As Short
    Public ScrollID As Integer
    Public CashierID As Short
    Public TokenID As String
    ''' <summary>
    ''' Each Integer count here has a dnUpdate field with the same suffix further down, so adding a
    ''' suffix means adding both. In the later pairs, C250 pairs with dnUpdate250 without the C, and
    ''' Coin1 pairs with dnUpdateCoin1.
    ''' </summary>
    Public C10000 As Integer
    Public C5000 As Integer
    Public C2000 As Integer
    Public C1000 As Integer
    Public C500 As Integer
    Public C200 As Integer
    Public C100 As Integer
    Public C50 As Integer
    Public C25 As Integer
    Public C20 As Integer
    Public C10 As Integer
    Public C5 As Integer
    Public C2 As Integer
    Public C1 As Integer
    Public Coins As Decimal
    Public dnUpdateC10000 As Integer
    Public dnUpdateC5000 As Integer
    Public dnUpdateC2000 As Integer
    Public dnUpdateC1000 As Integer
    Public dnUpdateC500 As Integer
    Public dnUpdateC200 As Integer
    Public dnUpdateC100 As Integer
    Public dnUpdateC50 As Integer
    Public dnUpdateC25 As Integer
    Public dnUpdateC20 As Integer
    Public dnUpdateC10 As Integer
    Public dnUpdateC5 As Integer
    Public dnUpdateC2 As Integer
    Public dnUpdateC1 As Integer
    Public dnUpdateCoins As Decimal

    Public C250 As Integer
    Public Coin1 As Integer
    Public Coin2 As Integer
    Public Coin5 As Integer
    Public Coin10 As Integer
    Public dnUpdate250 As Integer
    Public dnUpdateCoin1 As Integer
    Public dnUpdateCoin2 As Integer
    Public dnUpdateCoin5 As Integer
    Public dnUpdateCoin10 As Integer

    Public OptionID As Short
    Public DailyAuto As Integer
    Public Amount As Decimal
    Public CrDr As Short
    Public Status As Short
    Public Authorised As Short
    Public EntryNode As Short
    Public blnPass As Boolean
    Public blnReject As Boolean

    Public OldOptionId As Short
    Public AcName As String
    Public VchTp As Short
    Public ToCashierNo As Integer
    Public RecdByCashier As Short
    Public LoanRecPrinciple As Decimal
    Public LoanRecInterest As Decimal
    Public LoanRecCharges As Decimal
    Public LoanRecPenal As Decimal
    Public DivertForAutho As Boolean
    Public OnlyDenominationEntry As Boolean
    Public POAExists As Boolean

    Public PartyWithDrawalFund As Decimal
    Public PartyClearBalance As Decimal

    Public PartyAcCurrency As String
    Public PartyAcType As String
    Public CustomerNumber As Integer
    ''' <summary>
    ''' Members start at 1, so TrnSubOption, which stays 0 until it is assigned, matches none of
    ''' them. Code that reads it sees 0 as a value with no named member.
    ''' </summary>
    Public Enum CashierTrnSubOptionEnum
        cshCrGeneral = 1 ' for general deposit 
        cshCrGovt = 2 'for Govt 
        cshCrUtility = 3 ' for utility
        cshCrDrafts = 4 ' for pay of draft
        cshCrPayOrder = 5 ' for pay of POs
        cshCrRDInst = 6 ' for st, pos for various RD Accounts
        cshLooseChq = 7 ' to pay Loose cheque 
    End Enum
    Public TrnSubOption As CashierTrnSubOptionEnum
    Public CashierType As Short
    Public GovtHeadDesc As String
    Public GovtSubHeadDesc As String

    Public CurrencyCode As String
    Public CurrencyRate As Decimal
    Public CurrencyAmount As Decimal
    Public IsHeadCashierTrn As Boolean
    Public PointerOppBrCode As Integer
    Public PointerOppBrName As String
    Public C99 As Integer

    Public ErrorStr As String
    Public ATMAccountNumber As Double
    Public dblFundsTrfDebitAcno As Double
    Public intCreditTrnno As Integer

    Public dlyAuto As Integer
    Public dlyAcno As Double
    Public dlyTrnDate As Date
    Public dlyBranchCode As Short
    Public dlyTrnAmount As Decimal
    Public dlyDepositNumber As Short
    Public dlyTrnType As Short
    Public dlyCrDr As Short
    Public dlyParticulars As String
    Public dlyChequeNo As Integer
    Public dlyChequeDate As Date
    ''' <summary>
    ''' These two fields take their types from the EnumClass enums imported at the top, which is why
    ''' that Imports line is needed.
    ''' </summary>
    Public dlyVoucherType As VoucherTypesEnum
    Public dlyVoucherTakenFrom As ModuleTypesEnum
    Public dlyScrollID As Integer
    Public dlyTDBatchNo As Integer
    Public dlyOperator As Short
    Public dlySupervisor As Short
    Public dlyEntryNode As Short
    Public dlyAuthoNode As Short
    Public dlyStatus As Short
    Public dlyAuthorised As Short
    Public dlyValueDate As Date
    Public dlySystemGenerated As Short
    Public dlyDenominationFlag As Short
    Public dlyTransactionCode As Short
    Public dlyActualChg As Decimal
    Public dlyFundsTrf As Short
    Public dlyCurrencyAmt As Decimal
    Public dlyCurrencyCode As String
    Public dlyCurrencyRate As Decimal
    Public dlyTrnProcessType As TransProcessEnum
    Public dlyPtrRefNo As Integer
    Public dlyRemmiterName As String
    Public dlyBeneficiary As String
    Public dlyPtrParticulars As String
    Public dlyCommission As Decimal
    Public dlySubTrfCode As String
    Public dlyPtrRemAdd1 As String
    Public dlyPtrRemAdd2 As String
    Public dlyPtrRemAdd3 As String
    Public dlyRemCellPhoneNo As String
    Public dlyRemOccupation As String
    Public dlyRemIdentityNo As String
    Public dlyBenfAdd1 As String
    Public dlyBenfAdd2 As String
    Public dlyBenfAdd3 As String
    Public dlyBenfCellPhoneNo As String
    Public dlyBenfOccupation As String
    Public dlyBenfIdentityNo As String
    Public dlyLoanAdjIndicator As Short
    Public IsReversed As Short
    Public IsOfflineToOnline As Short
    Public dlyOfflineAuto As Long
    ''' <summary>
    ''' Declared as Object rather than Date, unlike the other date fields, so it can also hold
    ''' Nothing or DBNull when there is no offline date.
    ''' </summary>
    Public dlyOfflineTrnDate As Object
    Public dlyOfflineBrCode As Short
    Public isForStaffSalAutho As Short
    Public dlyStaffSalAuto As Long
    ''' <summary>
    ''' This is a value type, so assigning MOF to another variable copies all six members, and
    ''' changes to the copy do not reach this field. Until set, its members default to False, zero
    ''' and Nothing.
    ''' </summary>
    Public Structure MOFStructure
        Dim IsVoucherOfMOF As Boolean
        Dim Particulars As String
        Dim ChequeNo As Long
        Dim CurrencyCode As String
        Dim Amount As Decimal
        Dim DiffAmount As Decimal
    End Structure
    Public MOF As MOFStructure
    ''' <summary>
    ''' Starts as an empty string while the other String fields start as Nothing, so string methods
    ''' can be called on it before any assignment.
    ''' </summary>
    Public ACSSUniqueID As String = ""  '14.12.2010
    Public ATM_CardNo As Decimal
    ''' <summary>
    ''' One declaration makes both ATM_ID and ATM_Location strings.
    ''' </summary>
    Public ATM_ID, ATM_Location As String
    Public ATM_PL_Amount As Decimal
    Public ATM_PL_Account_Number As Double
    Public ATM_PL_Particulars As String
    
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTransactions"


End Class
