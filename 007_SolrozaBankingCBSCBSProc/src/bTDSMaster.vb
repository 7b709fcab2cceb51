' Loads, validates, saves and authorises TDS master entries for deposit accounts, and posts the
' matching daily vouchers. GetRecord fills the properties from the first row of rsMain, and FillRs
' with InsertUpdateRecord writes them back, so an update needs a successful GetRecord first.
' IsValidAccount loads myAcObj and caches the last transaction and provision dates, and
' IsValidForOperations then compares against them. PassReject carries out a supervisor's pass or
' reject, calling the private posting and deposit-master helpers through DailyTrans;
' InsUpdPayToGov posts the government payment voucher before recording it. Messages collect in
' ErrorStr, each ended by a pipe.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData.dTDSMaster
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bTDSMaster
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    ''' <summary>
    ''' Passed with each method's pModule to LANVOVEXError, so a wrapped exception names this class
    ''' and the method it came from. Several methods pass a pModule text that differs from their own
    ''' name.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTDSMaster"

    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarAcNo As Double
    Private mvarDepositNumber As Short
    ''' <summary>
    ''' Dates are held as Object so they can carry DBNull.Value: FillProperties stores DBNull for a
    ''' null column, and the validation code tests the LastValid dates with IsDBNull before
    ''' converting with CDate. The other date fields below work the same way.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarProvisionDate As Object
    Private mvarDepositAmount As Decimal
    Private mvarDepositDate As Object
    Private mvarInterestRate As Decimal
    Private mvarInterestAmount As Decimal
    Private mvarITCode As Short
    Private mvarTaxRate As Decimal
    Private mvarTDSAmount As Decimal
    Private mvarTDSMaturityAmount As Decimal
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarPaymentDate As Object
    Private mvarPaymentBank As String
    Private mvarPaymentBranch As String
    Private mvarPaymentRemark As String
    Private mvarPaymentOperator As Integer
    Private mvarPaymentSupervisor As Integer
    Private mvarReversalDate As Object
    Private mvarReversalAcno As Double
    Private mvarReversalRemark As String
    Private mvarReversalOperator As Integer
    Private mvarReversalSupervisor As Integer
    Private mvarReversalInd As Short
    Private mvarReversalTRNType As Short
    Private mvarCustNo As Integer
    Private mvarAccounting As Short
    Private mvarAuthorised As Short
    ''' <summary>
    ''' Set by the caller before IsValidForOperations; its value picks which group of checks that
    ''' method runs.
    ''' </summary>
    Private mvarTDSOperationsType As TDSOperationsEnum
    ''' <summary>
    ''' Refreshed from FetchWorkingDate(mvarBranchCode) by IsValidForOperations and
    ''' GetFinancialYear, so BranchCode must be set before either runs. It is the upper limit for
    ''' transaction, reversal and payment dates.
    ''' </summary>
    Private WorkingDate As Object
    ''' <summary>
    ''' Filled only by GetLastTrnProvDate, which IsValidAccount calls at its end. When
    ''' IsValidAccount returns early, the value from the previous call stays in place.
    ''' </summary>
    Private mvarLastValidTrnDate As Object
    Private mvarLastValidProvDate As Object
    ''' <summary>
    ''' Set to the TrnAuto of the voucher posted last by PostAcEntryforTDSGovPay or
    ''' PostReversalAcEntry, and handed on to InsUpdForGov. FillRs writes 0 as DBNull.
    ''' </summary>
    Private mvarDailyAuto As Integer
    Private mvarGovPayNode As Short
    Private mvarPaymentMode As Short
#Region "Old reversal indicator"
    ''' <summary>
    ''' On a supervisor reject, PassReject copies the stored OldReversalInd column back into
    ''' ReversalInd, so this value is what the entry returns to.
    ''' </summary>
    Private mvarOldReversalInd As Short
#End Region

#Region "Currency"
    Private mvarCurrencyAmount As Decimal
    Private mvarCurrencyRate As Decimal
    Private mvarCurrencyCode As String
#End Region
    Private mvarAuthorisationNode As Short

    Public blnPass As Boolean
    Public blnReject As Boolean
    ''' <summary>
    ''' Each message ends with a pipe so callers can split them. IsValidAccount and some failure
    ''' paths replace the text, while IsValidForOperations and the reversal leg failures append to
    ''' it. Text from earlier calls can therefore remain until IsValidAccount runs again.
    ''' </summary>
    Public ErrorStr As String
    Private mvarIsEntryFromIntApply As Boolean
    Private mvarIsEntryFromSBIntApply As Boolean
    ''' <summary>
    ''' Set by IsValidAccount and read by IsValidForOperations for the deposit's dates, so
    ''' IsValidAccount must run first. The voucher helpers create it when it is Nothing and reload
    ''' it for the current account.
    ''' </summary>
    Private myAcObj As bAccounts
    ''' <summary>
    ''' Created in New, replaced by a fresh instance inside PostAcEntryforTDSGovPay, and reused by
    ''' PassReject and the posting helpers. Fields set for one posting carry into the next unless
    ''' they are overwritten.
    ''' </summary>
    Public DailyTrans As bDailyTransactions
    ''' <summary>
    ''' Holds the table last loaded by GetRecord or prepared by InsertUpdateRecord. FillProperties,
    ''' FillRs and isRecordChanged all work on its first row only.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow
#Region "Public Proerties"
    Public Property IsEntryFromIntApply() As Boolean
        Get
            IsEntryFromIntApply = mvarIsEntryFromIntApply
        End Get
        Set(ByVal value As Boolean)
            mvarIsEntryFromIntApply = value
        End Set
    End Property
    Public Property IsEntryFromSBIntApply() As Boolean
        Get
            IsEntryFromSBIntApply = mvarIsEntryFromSBIntApply
        End Get
        Set(ByVal value As Boolean)
            mvarIsEntryFromSBIntApply = value
        End Set
    End Property
    Public Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter narrows the Integer to a Short field, so a value outside the Short range raises
    ''' an overflow.
    ''' </summary>
    Public Property GovPayNode() As Integer
        Get
            GovPayNode = mvarGovPayNode
        End Get
        Set(ByVal Value As Integer)
            mvarGovPayNode = Value
        End Set
    End Property

    ''' <summary>
    ''' InsUpdPayToGov treats 2 as the BCPO posting mode. FillRs stores 0 as DBNull.
    ''' </summary>
    Public Property PaymentMode() As Short
        Get
            PaymentMode = mvarPaymentMode
        End Get
        Set(ByVal Value As Short)
            mvarPaymentMode = Value
        End Set
    End Property
    ''' <summary>
    ''' Maps to the Auto column. FillRs never writes it, so a save keeps the row's key as loaded.
    ''' PassReject uses it to find the matching correction queue entry, and RecordChanges copies it
    ''' as TDSOrgAutoNo.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' Feeds FetchWorkingDate in validation, in the voucher postings and in GetFinancialYear, and
    ''' is stamped on every posted leg.
    ''' </summary>
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property

    Public Property DepositNumber() As Short
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal Value As Short)
            mvarDepositNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' FillRs stores this value unchanged. For ProvisionDate, DepositDate and the other dates,
    ''' FillRs turns Nothing into DBNull instead.
    ''' </summary>
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property ProvisionDate() As Object
        Get
            ProvisionDate = mvarProvisionDate
        End Get
        Set(ByVal Value As Object)
            mvarProvisionDate = Value
        End Set
    End Property

    Public Property DepositAmount() As Decimal
        Get
            DepositAmount = mvarDepositAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarDepositAmount = Value
        End Set
    End Property

    Public Property DepositDate() As Object
        Get
            DepositDate = mvarDepositDate
        End Get
        Set(ByVal Value As Object)
            mvarDepositDate = Value
        End Set
    End Property

    Public Property InterestRate() As Decimal
        Get
            InterestRate = mvarInterestRate
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestRate = Value
        End Set
    End Property

    Public Property InterestAmount() As Decimal
        Get
            InterestAmount = mvarInterestAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestAmount = Value
        End Set
    End Property

    Public Property ITCode() As Short
        Get
            ITCode = mvarITCode
        End Get
        Set(ByVal Value As Short)
            mvarITCode = Value
        End Set
    End Property

    Public Property TaxRate() As Decimal
        Get
            TaxRate = mvarTaxRate
        End Get
        Set(ByVal Value As Decimal)
            mvarTaxRate = Value
        End Set
    End Property

    ''' <summary>
    ''' Supplies the voucher amount in PostAcEntryforTDSGovPay and PostReversalAcEntry and the
    ''' change to the deposit totals. PassReject refreshes it from the saved row only for an add.
    ''' </summary>
    Public Property TDSAmount() As Decimal
        Get
            TDSAmount = mvarTDSAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarTDSAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Added to the deposit's TdsMaturity by UpdateDepositMaster and subtracted, floored at 0, by
    ''' PostReversalAcEntry.
    ''' </summary>
    Public Property TDSMaturityAmount() As Decimal
        Get
            TDSMaturityAmount = mvarTDSMaturityAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarTDSMaturityAmount = Value
        End Set
    End Property

    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property PaymentDate() As Object
        Get
            PaymentDate = mvarPaymentDate
        End Get
        Set(ByVal Value As Object)
            mvarPaymentDate = Value
        End Set
    End Property

    Public Property PaymentBank() As String
        Get
            PaymentBank = mvarPaymentBank
        End Get
        Set(ByVal Value As String)
            mvarPaymentBank = Value
        End Set
    End Property

    Public Property PaymentBranch() As String
        Get
            PaymentBranch = mvarPaymentBranch
        End Get
        Set(ByVal Value As String)
            mvarPaymentBranch = Value
        End Set
    End Property

    Public Property PaymentRemark() As String
        Get
            PaymentRemark = mvarPaymentRemark
        End Get
        Set(ByVal Value As String)
            mvarPaymentRemark = Value
        End Set
    End Property

    Public Property PaymentOperator() As Integer
        Get
            PaymentOperator = mvarPaymentOperator
        End Get
        Set(ByVal Value As Integer)
            mvarPaymentOperator = Value
        End Set
    End Property

    Public Property PaymentSupervisor() As Integer
        Get
            PaymentSupervisor = mvarPaymentSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarPaymentSupervisor = Value
        End Set
    End Property

    Public Property ReversalDate() As Object
        Get
            ReversalDate = mvarReversalDate
        End Get
        Set(ByVal Value As Object)
            mvarReversalDate = Value
        End Set
    End Property

    Public Property ReversalAcno() As Double
        Get
            ReversalAcno = mvarReversalAcno
        End Get
        Set(ByVal Value As Double)
            mvarReversalAcno = Value
        End Set
    End Property

    Public Property ReversalRemark() As String
        Get
            ReversalRemark = mvarReversalRemark
        End Get
        Set(ByVal Value As String)
            mvarReversalRemark = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be nonzero for a reversal to pass IsValidForOperations. It also becomes the OperatorID
    ''' on both reversal legs.
    ''' </summary>
    Public Property ReversalOperator() As Integer
        Get
            ReversalOperator = mvarReversalOperator
        End Get
        Set(ByVal Value As Integer)
            mvarReversalOperator = Value
        End Set
    End Property

    Public Property ReversalSupervisor() As Integer
        Get
            ReversalSupervisor = mvarReversalSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarReversalSupervisor = Value
        End Set
    End Property

    ''' <summary>
    ''' After a pass, PassReject sets it to the TDSOperationsEnum value of the operation.
    ''' GetListForOperations labels 0 as New or Modified, depending on Authorised, and TDSReversed
    ''' as Reversed.
    ''' </summary>
    Public Property ReversalInd() As Short
        Get
            ReversalInd = mvarReversalInd
        End Get
        Set(ByVal Value As Short)
            mvarReversalInd = Value
        End Set
    End Property

#Region "Old reversal indicator"
    Public Property OldReversalInd() As Short
        Get
            OldReversalInd = mvarOldReversalInd
        End Get
        Set(ByVal Value As Short)
            mvarOldReversalInd = Value
        End Set
    End Property
#End Region

    Public Property ReversalTRNType() As Short
        Get
            ReversalTRNType = mvarReversalTRNType
        End Get
        Set(ByVal Value As Short)
            mvarReversalTRNType = Value
        End Set
    End Property

    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property

    ''' <summary>
    ''' PassReject posts the difference vouchers and adjusts the deposit master for a modification
    ''' only when this field equals 1.
    ''' </summary>
    Public Property Accounting() As Short
        Get
            Accounting = mvarAccounting
        End Get
        Set(ByVal Value As Short)
            mvarAccounting = Value
        End Set
    End Property

    ''' <summary>
    ''' 0 marks an authorised entry. GetListForOperations shows any other value as unauthorised, 1
    ''' as new and 2 as modified, and PassReject treats 2 as a modification.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

#Region "Currency properties"

    ''' <summary>
    ''' PostDlyVchForTDSAdd puts this code on its debit leg. FillRs stores an empty code as DBNull.
    ''' </summary>
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property
    Public Property CurrencyRate() As Decimal
        Get
            CurrencyRate = mvarCurrencyRate
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyRate = Value
        End Set
    End Property
    Public Property CurrencyAmount() As Decimal
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyAmount = Value
        End Set
    End Property

#End Region

    Public Property TDSOperationsType() As TDSOperationsEnum
        Get
            TDSOperationsType = mvarTDSOperationsType
        End Get
        Set(ByVal Value As TDSOperationsEnum)
            mvarTDSOperationsType = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-only, because only IsValidAccount fills it through GetLastTrnProvDate.
    ''' IsValidForOperations requires a strictly later date, so a TrnDate equal to this value fails.
    ''' </summary>
    Public ReadOnly Property LastValidTrnDate() As Object
        Get
            Return mvarLastValidTrnDate
        End Get
    End Property
    Public ReadOnly Property LastValidProvDate() As Object
        Get
            Return mvarLastValidProvDate
        End Get
    End Property
    ''' <summary>
    ''' PassReject sets it from pAuthoNode before PostReversalAcEntry, which uses it as both the
    ''' entry node and the authorisation node of each leg.
    ''' </summary>
    Public Property AuthorisationNode() As Short
        Get
            Return mvarAuthorisationNode
        End Get
        Set(ByVal Value As Short)
            mvarAuthorisationNode = Value
        End Set
    End Property
#End Region
#Region "Methods"

    '------------------------------------------------------------
    ' Fill the Object (Class) Properties with Values from RecordSet.
    '------------------------------------------------------------
    Private Sub FillProperties()
        ' Copies the first row of rsMain into the properties. Null numeric columns become 0, null
        ' text columns become an empty string and null dates stay DBNull.Value, so FillRs can
        ' later turn the same values back into DBNull. rsMain must hold at least one row, which is
        ' why GetRecord checks the row count before calling this. Option Strict Off lets each
        ' Object result of IIf convert to the property's type.
        Const pModule As String = "FillProperties"
        Try
            ' Example: a null Auto column gives Auto_Renamed 0, and a value of 42 is copied as 42.
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            AcNo = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            DepositNumber = IIf(IsDBNull(rsMain.Rows(0).Item("DepositNumber")), 0, rsMain.Rows(0).Item("DepositNumber"))
            ' A missing date stays DBNull and never becomes a default date, so CDate on it in
            ' IsValidForOperations raises an error instead of comparing a made-up value.
            TrnDate = IIf(IsDBNull(rsMain.Rows(0).Item("TrnDate")), System.DBNull.Value, rsMain.Rows(0).Item("TrnDate"))
            ProvisionDate = IIf(IsDBNull(rsMain.Rows(0).Item("ProvisionDate")), System.DBNull.Value, rsMain.Rows(0).Item("ProvisionDate"))
            DepositAmount = IIf(IsDBNull(rsMain.Rows(0).Item("DepositAmount")), 0, rsMain.Rows(0).Item("DepositAmount"))
            DepositDate = IIf(IsDBNull(rsMain.Rows(0).Item("DepositDate")), System.DBNull.Value, rsMain.Rows(0).Item("DepositDate"))
            InterestRate = IIf(IsDBNull(rsMain.Rows(0).Item("InterestRate")), 0, rsMain.Rows(0).Item("InterestRate"))
            InterestAmount = IIf(IsDBNull(rsMain.Rows(0).Item("InterestAmount")), 0, rsMain.Rows(0).Item("InterestAmount"))
            ITCode = IIf(IsDBNull(rsMain.Rows(0).Item("ITCode")), 0, rsMain.Rows(0).Item("ITCode"))
            TaxRate = IIf(IsDBNull(rsMain.Rows(0).Item("TaxRate")), 0, rsMain.Rows(0).Item("TaxRate"))
            TDSAmount = IIf(IsDBNull(rsMain.Rows(0).Item("TDSAmount")), 0, rsMain.Rows(0).Item("TDSAmount"))
            TDSMaturityAmount = IIf(IsDBNull(rsMain.Rows(0).Item("TDSMaturityAmount")), 0, rsMain.Rows(0).Item("TDSMaturityAmount"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
            PaymentDate = IIf(IsDBNull(rsMain.Rows(0).Item("PaymentDate")), System.DBNull.Value, rsMain.Rows(0).Item("PaymentDate"))
            PaymentBank = IIf(IsDBNull(rsMain.Rows(0).Item("PaymentBank")), "", rsMain.Rows(0).Item("PaymentBank"))
            PaymentBranch = IIf(IsDBNull(rsMain.Rows(0).Item("PaymentBranch")), "", rsMain.Rows(0).Item("PaymentBranch"))
            PaymentRemark = IIf(IsDBNull(rsMain.Rows(0).Item("PaymentRemark")), "", rsMain.Rows(0).Item("PaymentRemark"))
            PaymentOperator = IIf(IsDBNull(rsMain.Rows(0).Item("PaymentOperator")), 0, rsMain.Rows(0).Item("PaymentOperator"))
            PaymentSupervisor = IIf(IsDBNull(rsMain.Rows(0).Item("PaymentSupervisor")), 0, rsMain.Rows(0).Item("PaymentSupervisor"))
            ReversalDate = IIf(IsDBNull(rsMain.Rows(0).Item("ReversalDate")), System.DBNull.Value, rsMain.Rows(0).Item("ReversalDate"))
            ReversalAcno = IIf(IsDBNull(rsMain.Rows(0).Item("ReversalAcno")), 0, rsMain.Rows(0).Item("ReversalAcno"))
            ReversalRemark = IIf(IsDBNull(rsMain.Rows(0).Item("ReversalRemark")), "", rsMain.Rows(0).Item("ReversalRemark"))
            ReversalOperator = IIf(IsDBNull(rsMain.Rows(0).Item("ReversalOperator")), 0, rsMain.Rows(0).Item("ReversalOperator"))
            ReversalSupervisor = IIf(IsDBNull(rsMain.Rows(0).Item("ReversalSupervisor")), 0, rsMain.Rows(0).Item("ReversalSupervisor"))
            ReversalInd = IIf(IsDBNull(rsMain.Rows(0).Item("ReversalInd")), 0, rsMain.Rows(0).Item("ReversalInd"))
            ' The column is named oldReversalInd here. A DataTable finds a column by name without
            ' regard to case when only one column matches.
            OldReversalInd = IIf(IsDBNull(rsMain.Rows(0).Item("oldReversalInd")), 0, rsMain.Rows(0).Item("oldReversalInd"))
            ReversalTRNType = IIf(IsDBNull(rsMain.Rows(0).Item("ReversalTRNType")), 0, rsMain.Rows(0).Item("ReversalTRNType"))
            CustNo = IIf(IsDBNull(rsMain.Rows(0).Item("CustNo")), 0, rsMain.Rows(0).Item("CustNo"))
            Accounting = IIf(IsDBNull(rsMain.Rows(0).Item("Accounting")), 0, rsMain.Rows(0).Item("Accounting"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised"))
            DailyAuto = IIf(IsDBNull(rsMain.Rows(0).Item("DailyAuto")), 0, rsMain.Rows(0).Item("DailyAuto"))
            GovPayNode = IIf(IsDBNull(rsMain.Rows(0).Item("GovPayNode")), 0, rsMain.Rows(0).Item("GovPayNode"))
            PaymentMode = IIf(IsDBNull(rsMain.Rows(0).Item("PaymentMode")), 0, rsMain.Rows(0).Item("PaymentMode"))

            ' The currency fields follow the same null rules: an empty code, a zero amount and a
            ' zero rate.
            CurrencyCode = IIf(IsDBNull(rsMain.Rows(0).Item("CurrencyCode")), "", rsMain.Rows(0).Item("CurrencyCode"))
            CurrencyAmount = IIf(IsDBNull(rsMain.Rows(0).Item("CurrencyAmount")), 0, rsMain.Rows(0).Item("CurrencyAmount"))
            CurrencyRate = IIf(IsDBNull(rsMain.Rows(0).Item("CurrencyRate")), 0, rsMain.Rows(0).Item("CurrencyRate"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        End Try
    End Sub

    '------------------------------------------------------------
    ' Fill the Recordset with Values from Object Properties.
    '------------------------------------------------------------
    Private Sub FillRs()
        ' Writes the properties into the first row of rsMain, so rsMain must already hold a row:
        ' either the one GetRecord loaded or the blank one InsertUpdateRecord inserts. Optional
        ' columns get DBNull when the property holds 0 or an empty string, which mirrors
        ' FillProperties. Amounts, rates, ReversalInd, ReversalTRNType and Authorised are written
        ' as numbers even when they are zero. The Auto column is not touched.
        Const pModule As String = "FillRs"
        Try
            dr = rsMain.Rows(0)
            dr.Item("BranchCode") = BranchCode
            dr.Item("Acno") = AcNo
            dr.Item("DepositNumber") = DepositNumber
            dr.Item("TrnDate") = TrnDate
            ' A date left as Nothing is stored as DBNull, and a date read as DBNull.Value passes
            ' through unchanged, so both end as a null column.
            dr.Item("ProvisionDate") = IIf(IsNothing(ProvisionDate), System.DBNull.Value, ProvisionDate)
            dr.Item("DepositAmount") = DepositAmount
            dr.Item("DepositDate") = IIf(IsNothing(DepositDate), System.DBNull.Value, DepositDate)
            dr.Item("InterestRate") = InterestRate
            dr.Item("InterestAmount") = InterestAmount
            ' Example: ITCode 0 stores DBNull and ITCode 5 stores 5. The operator, supervisor and
            ' reversal fields below follow the same zero-to-null rule.
            dr.Item("ITCode") = IIf(ITCode = 0, System.DBNull.Value, ITCode)
            dr.Item("TaxRate") = TaxRate
            dr.Item("TDSAmount") = TDSAmount
            dr.Item("TDSMaturityAmount") = TDSMaturityAmount
            dr.Item("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
            dr.Item("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
            dr.Item("PaymentDate") = IIf(IsNothing(PaymentDate), System.DBNull.Value, PaymentDate)
            ' An empty PaymentBank, which FillProperties gives for a null column, goes back as
            ' DBNull, so loading and then saving keeps nulls null.
            dr.Item("PaymentBank") = IIf(PaymentBank = "", System.DBNull.Value, PaymentBank)
            dr.Item("PaymentBranch") = IIf(PaymentBranch = "", System.DBNull.Value, PaymentBranch)
            dr.Item("PaymentRemark") = IIf(PaymentRemark = "", System.DBNull.Value, PaymentRemark)
            dr.Item("PaymentOperator") = IIf(PaymentOperator = 0, System.DBNull.Value, PaymentOperator)
            dr.Item("PaymentSupervisor") = IIf(PaymentSupervisor = 0, System.DBNull.Value, PaymentSupervisor)
            dr.Item("ReversalDate") = IIf(IsNothing(ReversalDate), System.DBNull.Value, ReversalDate)
            dr.Item("ReversalAcno") = IIf(ReversalAcno = 0, System.DBNull.Value, ReversalAcno)
            dr.Item("ReversalRemark") = IIf(ReversalRemark = "", System.DBNull.Value, ReversalRemark)
            dr.Item("ReversalOperator") = IIf(ReversalOperator = 0, System.DBNull.Value, ReversalOperator)
            dr.Item("ReversalSupervisor") = IIf(ReversalSupervisor = 0, System.DBNull.Value, ReversalSupervisor)
            dr.Item("OldReversalInd") = mvarOldReversalInd
            ' Both IIf branches give the same number, so ReversalInd is written as 0 rather than
            ' DBNull when unset. ReversalTRNType below behaves the same way.
            dr.Item("ReversalInd") = IIf(ReversalInd = 0, 0, ReversalInd)
            dr.Item("ReversalTRNType") = IIf(ReversalTRNType = 0, 0, ReversalTRNType)
            dr.Item("CustNo") = IIf(CustNo = 0, System.DBNull.Value, CustNo)
            dr.Item("Accounting") = IIf(Accounting = 0, System.DBNull.Value, Accounting)
            dr.Item("Authorised") = Authorised
            dr.Item("DailyAuto") = IIf(DailyAuto = 0, System.DBNull.Value, DailyAuto)
            dr.Item("GovPayNode") = IIf(GovPayNode = 0, System.DBNull.Value, GovPayNode)
            dr.Item("PaymentMode") = IIf(PaymentMode = 0, System.DBNull.Value, PaymentMode)

            dr.Item("CurrencyCode") = IIf(CurrencyCode = "", System.DBNull.Value, CurrencyCode)
            dr.Item("CurrencyAmount") = CurrencyAmount
            dr.Item("CurrencyRate") = CurrencyRate
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        End Try
    End Sub
    Public Sub New()
        ' DailyTrans is created up front because PassReject uses it for the government payment
        ' batch without checking for Nothing.
        DailyTrans = New bDailyTransactions
    End Sub

    '------------------------------------------------------------
    ' Save Properties from Form to Object (Class) and from Object to Database.
    '------------------------------------------------------------
    Private Sub SaveAll()

    End Sub

    'Get record for the selected Auto Number.
    '
    Public Function GetRecord(ByVal lgAutoNo As Integer) As Boolean
        ' Replaces rsMain with the data layer's table for the given Auto number and fills the
        ' properties when the table has rows. With zero rows the result stays False and the
        ' properties keep their old values, but rsMain now holds the empty table. A following
        ' InsertUpdateRecord in update mode would then fail on Rows(0).
        Const pModule As String = "GetRecord"
        Dim objData As dTDSMaster
        Try
            objData = New dTDSMaster
            rsMain = objData.GetRecord(lgAutoNo)
            ' Option Strict Off turns the row count into a Boolean, so any nonzero count counts as
            ' True.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the TDS row. On Insert, or when nothing is loaded, a new row is added to the table
    ''' that GetRecord(0) gives; otherwise the loaded row is written over.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Const pModule As String = "InsertUpdateRecord"
        Dim objData As New dTDSMaster
        Try
            If rsMain Is Nothing OrElse UpdateMode = DataUpdateEnum.Insert Then
                ' GetRecord(0) is used only to get a table with the right columns. The new row
                ' goes in at index 0 so that FillRs, which writes Rows(0), fills it rather than
                ' any row the lookup returned.
                rsMain = objData.GetRecord(0)
                rsMain.Rows.InsertAt(rsMain.NewRow, 0)
            End If
            FillRs()
            ' The Boolean result comes straight from the data layer's save of the whole table.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts an amount from one currency to the branch currency through their NotRate values and
    ''' returns it rounded to the branch's RateRoundOff digits; pOutNotRate receives the cross rate.
    ''' Example: 100 with a transaction NotRate of 80, a branch NotRate of 1 and RateRoundOff 2
    ''' gives 8000.00 and a rate of 80. If the branch currency is not found its NotRate stays 0, and
    ''' the Decimal division raises DivideByZeroException, which is wrapped.
    ''' </summary>
    Private Function GetTransAmtConverToBRCurrency(ByVal pTransAmt As Decimal, ByVal pTransAmtCurrency As String, ByVal pBrCurrency As String, ByRef pOutNotRate As Decimal) As Decimal

        Const pModule As String = "GetTransAmtConverToBRCurrency"
        Dim pTransAmtNotRate As Decimal
        Dim pBrNotRate As Decimal
        Dim pAmtInBrCurrency As Decimal
        Dim pCurRateRoff As Integer
        Dim objCurrency As bCurrency

        Try
            objCurrency = New bCurrency

            ' One bCurrency object serves both lookups, so RateRoundOff is read from the branch
            ' currency record right after the second lookup.
            If objCurrency.GetRecord(pTransAmtCurrency) Then
                pTransAmtNotRate = objCurrency.NotRate
            End If

            If objCurrency.GetRecord(pBrCurrency) Then
                pBrNotRate = objCurrency.NotRate
                pCurRateRoff = CType(objCurrency.RateRoundOff, Integer)
            End If

            'Amount in Branch Currency.
            pAmtInBrCurrency = (pTransAmt * pTransAmtNotRate) / pBrNotRate
            'Round upto Branch Currency.
            pAmtInBrCurrency = Math.Round(pAmtInBrCurrency, pCurRateRoff)

            'now find the Transaction Currency Rate based on Branch Rate.
            pOutNotRate = pTransAmtNotRate / pBrNotRate
            ' Math.Round on a Decimal rounds a midpoint to the even digit, so 2.345 rounded to two
            ' digits gives 2.34.
            GetTransAmtConverToBRCurrency = pAmtInBrCurrency

        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objCurrency = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the entries for one account and deposit with two display columns filled, tdsstatus
    ''' and authostat, so the table must already have those columns. A Nothing or empty table gives
    ''' Nothing, so callers only need to test for Nothing. The labels are set on the returned
    ''' DataTable only and are not saved.
    ''' </summary>
    Public Function GetListForOperations(ByVal dblAcNo As Double, ByVal pDepositNo As Short) As DataTable
        Const pModule As String = "GetListForOperations"
        Dim objData As dTDSMaster
        Dim rsTemp As DataTable
        Dim dtRow As DataRow
        Try
            objData = New dTDSMaster
            rsTemp = objData.GetListForOperations(dblAcNo, pDepositNo)

            If Not (rsTemp Is Nothing) Then
                If rsTemp.Rows.Count > 0 Then

                    For Each dtRow In rsTemp.Rows
                        ' Status label: ReversalInd 0 with Authorised 1 is New, ReversalInd 0 with
                        ' Authorised 2 is Modified, and ReversalInd equal to TDSReversed is
                        ' Reversed. Any other combination keeps whatever tdsstatus the data layer
                        ' returned.
                        If dtRow("ReversalInd") = 0 And dtRow("Authorised") = 1 Then
                            dtRow("tdsstatus") = "New"
                        ElseIf dtRow("ReversalInd") = 0 And dtRow("Authorised") = 2 Then
                            dtRow("tdsstatus") = "Modified"
                        ElseIf dtRow("ReversalInd") = TDSOperationsEnum.TDSReversed Then
                            dtRow("tdsstatus") = "Reversed"
                        End If

                        ' Authorised 0 means authorised. Every other value, for example 1 or 2, is
                        ' shown as Un-Autho.
                        If dtRow("Authorised") = 0 Then
                            dtRow("authostat") = "Autho"
                        ElseIf dtRow("Authorised") <> 0 Then
                            dtRow("authostat") = "Un-Autho"
                        End If
                    Next
                    GetListForOperations = rsTemp
                Else
                    GetListForOperations = Nothing
                End If

            Else
                GetListForOperations = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            dtRow = Nothing
            rsTemp = Nothing
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as GetListForOperations for entries already paid, filling only the
    ''' authostat column. A Nothing or empty result gives Nothing.
    ''' </summary>
    Public Function GetAllReadyPaidList(ByVal dblAcNo As Double, ByVal pDepositNo As Short) As DataTable
        Const pModule As String = "GetAllReadyPaidList"
        Dim objData As dTDSMaster
        Dim rsTemp As DataTable
        Dim dtRow As DataRow
        Try
            objData = New dTDSMaster
            rsTemp = objData.GetAllReadyPaidList(dblAcNo, pDepositNo)

            If Not (rsTemp Is Nothing) Then
                If rsTemp.Rows.Count > 0 Then
                    For Each dtRow In rsTemp.Rows
                        If dtRow("Authorised") = 0 Then
                            dtRow("authostat") = "Autho"
                        ElseIf dtRow("Authorised") <> 0 Then
                            dtRow("authostat") = "Un-Autho"
                        End If
                    Next
                    GetAllReadyPaidList = rsTemp
                Else
                    GetAllReadyPaidList = Nothing
                End If

            Else
                GetAllReadyPaidList = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            dtRow = Nothing
            rsTemp = Nothing
            objData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Checks in order that the account exists, has base type 6, passes bAccounts' own validity
    ''' test, calculates TDS, is not closed and has an interest amount. The existence, type,
    ''' validity and closed checks return at once; the TDS and interest checks only mark failure and
    ''' carry on, so a later message replaces theirs. Example: CalculateTDS 0 with InterestAmount 0
    ''' leaves only Msg0165 in ErrorStr. The last dates are cached only when no early return
    ''' happens.
    ''' </summary>
    Public Function IsValidAccount(ByVal dblAcNo As Double, ByVal intDepNo As Short) As Boolean
        Const pModule As String = "IsValidAccount"
        Dim blnValid As Boolean

        Try
            blnValid = True
            ' A new bAccounts replaces myAcObj on each call, so IsValidForOperations reads the
            ' deposit loaded for exactly these arguments.
            myAcObj = New bAccounts
            With myAcObj
                'Check whether A/C no validate the system.
                IsValidAccount = .GetRecord(dblAcNo, intDepNo)
                If Not (IsValidAccount) Then
                    blnValid = False
                    ' ErrorStr is assigned here rather than appended, which clears any text left
                    ' from earlier calls before IsValidForOperations appends its own messages.
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0161") & "|"
                    Return blnValid
                End If
                'Check BankTypeisDeposit or Not.
                If .BaseType <> 6 Then
                    blnValid = False
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0162") & "|"
                    Return blnValid
                End If
                IsValidAccount = .IsValidAccount()
                If Not (IsValidAccount) Then
                    blnValid = False
                    ErrorStr = .ErrorStr & "|"
                    Return blnValid
                End If

                ' A failure here does not return, so the closed and interest checks still run and
                ' may overwrite this message.
                If .AccountType.CalculateTDS = 0 Then
                    blnValid = False
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0163") & "|"
                End If
                If .DepositMaster.Status = 9 Then  'Closed
                    blnValid = False
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0164") & "|"
                    Return blnValid
                End If
                If .DepositMaster.InterestAmount = 0 Then
                    blnValid = False
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0165") & "|"
                End If

                'get last TRnsaction date.
                GetLastTrnProvDate(dblAcNo, 1)
                'get last provision date.
                GetLastTrnProvDate(dblAcNo, 2)
            End With

            ' Reached only when none of the early returns fired. By then LastValidTrnDate and
            ' LastValidProvDate hold the data layer's answers for dblAcNo.
            Return blnValid
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Validates the loaded entry for the operation in TDSOperationsType. IsValidAccount runs
    ''' first, which resets ErrorStr and caches the last dates. Within the chosen case every check
    ''' runs and appends, so ErrorStr lists all failing rules at once. The status checks read the
    ''' fields GetRecord filled, so the entry should be loaded first. Operations not listed in the
    ''' Select pass without any checks.
    ''' </summary>
    Public Function IsValidForOperations() As Boolean
        Const pModule As String = "IsValidForOperations"
        Dim blnValid As Boolean

        Try
            ' BranchCode must be set before this call, because the working date is the upper bound
            ' for every date checked below.
            WorkingDate = FetchWorkingDate(mvarBranchCode)
            blnValid = True

            If Not (IsValidAccount(mvarAcNo, mvarDepositNumber)) Then
                blnValid = False
                IsValidForOperations = blnValid
                Exit Function
            End If
            Select Case mvarTDSOperationsType
                ' For add and modify, TrnDate must fall on or after the deposit date, on or before
                ' the working date and strictly after the last transaction date. ProvisionDate
                ' must fall between the deposit and maturity dates and strictly after the last
                ' provision date. Example: with a deposit date of day 1, a working date of day 70
                ' and a last transaction on day 60, a TrnDate of day 60 fails and day 61 passes.
                Case TDSOperationsEnum.TDSAdd, TDSOperationsEnum.TDSModify
                    'Check trn Date> Deposit Date
                    If CDate(mvarTrnDate) < CDate(myAcObj.DepositMaster.DepositDate) Then
                        blnValid = False
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0166") & "|"
                    End If
                    'Check trn Date>= systemdate.
                    If CDate(mvarTrnDate) > CDate(WorkingDate) Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0167") & "|"
                    End If
                    'Check Trn Date> Last Trn date if any
                    If Not (IsDBNull(LastValidTrnDate)) Then
                        ' CDate raises an error for a DBNull or non-date TrnDate, and the Catch
                        ' wraps it. The IsDBNull guard above covers only the cached date.
                        If CDate(mvarTrnDate) <= CDate(LastValidTrnDate) Then
                            blnValid = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0168") & "|"
                        End If
                    End If
                    'check prov > deposit date.
                    If CDate(mvarProvisionDate) < CDate(myAcObj.DepositMaster.DepositDate) Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0169") & "|"
                    End If
                    'check if prov >= Matuarity Date..
                    If CDate(mvarProvisionDate) > CDate(myAcObj.DepositMaster.MaturityDate) Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0170") & "|"
                    End If
                    'check if prov >= last provision date.
                    If Not (IsDBNull(LastValidProvDate)) Then
                        If CDate(mvarProvisionDate) <= CDate(LastValidProvDate) Then
                            blnValid = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0171") & "|"
                        End If
                    End If

                ' Delete needs an entry with no recorded operation (ReversalInd 0) that is already
                ' authorised (Authorised 0).
                Case TDSOperationsEnum.TDSDelete
                    If mvarReversalInd <> 0 Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0172") & "|"
                    End If
                    If mvarAuthorised <> 0 Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0173") & "|"
                    End If

                ' Viewing has no rules, so blnValid stays True once the account checks pass.
                Case TDSOperationsEnum.TDSView

                ' Reversal needs an authorised entry that is not already deleted, reversed or paid
                ' to the government. It also needs a ReversalDate from TrnDate up to the working
                ' date, and a nonzero ReversalOperator.
                Case TDSOperationsEnum.TDSReversed
                    If mvarAuthorised <> 0 Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0173") & "|"
                    End If
                    If mvarReversalInd = TDSOperationsEnum.TDSDelete Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0174") & "|"
                    End If
                    If mvarReversalInd = TDSOperationsEnum.TDSReversed Then
                        blnValid = False
                        ' This message is a fixed text, not a resource lookup.
                        ErrorStr = ErrorStr & "Given TDS Entry is already Reversed, Reversal not possible|"
                    End If
                    If mvarReversalInd = TDSOperationsEnum.TDSPayToGov Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0175") & "|"
                    End If
                    'check if reversaldate < trndate.
                    If CDate(mvarReversalDate) < CDate(mvarTrnDate) Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0176") & "|"
                    End If
                    If CDate(mvarReversalDate) > CDate(WorkingDate) Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0177") & "|"
                    End If
                    'check if Valid Operator..

                    If mvarReversalOperator = 0 Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0178") & "|"
                    End If

                ' Payment to the government uses the same status rules as reversal. It then needs
                ' a PaymentDate from TrnDate up to the working date, a bank and branch that are
                ' not blank after Trim, and a nonzero PaymentOperator.
                Case TDSOperationsEnum.TDSPayToGov
                    If mvarAuthorised <> 0 Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0173") & "|"
                    End If
                    If mvarReversalInd = TDSOperationsEnum.TDSDelete Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0179") & "|"
                    End If
                    If mvarReversalInd = TDSOperationsEnum.TDSReversed Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0180") & "|"
                    End If
                    If mvarReversalInd = TDSOperationsEnum.TDSPayToGov Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0181") & "|"
                    End If

                    If CDate(mvarPaymentDate) < CDate(mvarTrnDate) Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0182") & "|"
                    End If
                    If CDate(mvarPaymentDate) > CDate(WorkingDate) Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0183") & "|"
                    End If
                    ' Trim makes a bank name made only of spaces count as blank. Trim of Nothing
                    ' also gives an empty string.
                    If Trim(mvarPaymentBank) = "" Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0184") & "|"
                    End If
                    If Trim(mvarPaymentBranch) = "" Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0185") & "|"
                    End If
                    If mvarPaymentOperator = 0 Then
                        blnValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0186") & "|"
                    End If

            End Select

            IsValidForOperations = blnValid
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        End Try
    End Function

    'Get the Last Transaction Date.
    '
    Private Sub GetLastTrnProvDate(ByVal dblAcNo As Double, Optional ByVal intTrnDate As Short = 1)
        ' Selector 1 fills mvarLastValidTrnDate. Any other value fills mvarLastValidProvDate, and
        ' that lookup asks the data layer with selector 2. The value is stored as returned, and
        ' its readers test it with IsDBNull before use.
        Const pModule As String = "GetLastTrnProvDate"
        Dim objData As dTDSMaster

        Try
            objData = New dTDSMaster
            If intTrnDate = 1 Then
                mvarLastValidTrnDate = objData.GetLastTrnProvDate(dblAcNo, 1)
            Else
                mvarLastValidProvDate = objData.GetLastTrnProvDate(dblAcNo, 2)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objData = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns the entries for the branch and period, or Nothing when the data layer gives Nothing
    ''' or an empty table.
    ''' </summary>
    Public Function GetListForPayment(ByVal lgBranchCode As Integer, ByVal pStartDate As Object, ByVal pEndDate As Object) As DataTable
        Const pModule As String = "GetListForPayment"
        Dim objData As dTDSMaster
        Dim rsTemp As DataTable

        Try
            objData = New dTDSMaster
            'Getting the TRn and provision date for the selected A/c and Dep No
            rsTemp = objData.GetListForPayment(lgBranchCode, pStartDate, pEndDate)
            If rsTemp Is Nothing Then
                GetListForPayment = Nothing
                Exit Function
            ElseIf rsTemp.Rows.Count = 0 Then
                GetListForPayment = Nothing
                Exit Function
            Else
                GetListForPayment = rsTemp
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' PaymentMode, PaymentDate, PaymentBank, PaymentBranch, PaymentRemark, PaymentOperator,
    ''' GovPayNode, BranchCode and TDSAmount must be set on this object first. The period and branch
    ''' arguments go to the data layer unchanged. Errors raised here are reported under the module
    ''' name GetListForPayment.
    ''' </summary>
    Public Function InsUpdPayToGov(ByVal pStartDate As Object, ByVal pEndDate As Object, ByVal branchCode As Integer) As Boolean
        Const pModule As String = "GetListForPayment"
        Dim objData As dTDSMaster
        Try
            objData = New dTDSMaster
            ' PaymentMode 2 selects the bank cheque posting path. The posting runs before
            ' InsUpdForGov so DailyAuto already holds the new voucher number when the master rows
            ' are updated. When the posting fails, nothing is recorded.
            If Not PostAcEntryforTDSGovPay(PaymentMode = 2) Then Return False
            ' The returned Boolean is the data layer's result. DailyAuto passed here is the credit
            ' leg's TrnAuto, set at the end of PostAcEntryforTDSGovPay.
            InsUpdPayToGov = objData.InsUpdForGov(pStartDate, pEndDate, PaymentDate, PaymentBank, PaymentBranch, _
                                                  PaymentRemark, PaymentOperator, DailyAuto, GovPayNode, PaymentMode, branchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

#End Region

    ' Reversal Pass Reject Function.

    Public Function PassReject(ByVal pTrnType As TDSOperationsEnum, ByVal pAuto As Integer, ByVal pSpr As Integer, ByVal PDate As Object, ByVal pAuthoNode As Short, ByVal pntPassReject As TransactionPassRejectEnum, Optional ByVal pGovPayDate As Object = Nothing, Optional ByVal pGovPayBank As String = "", Optional ByVal pGovPayBranch As String = "", Optional ByVal pGovPayOpr As String = "", Optional ByVal pBranchCode As Integer = 0) As Boolean
        ' Applies a supervisor's pass or reject to a pending entry. Government payments go through
        ' AuthoriseGovPayment and the matching daily transfer batch, then exit. Other operations
        ' load the entry by pAuto and refuse it when a reversal supervisor is already recorded. On
        ' pass they stamp the supervisor, set Authorised to 0 and ReversalInd to the operation,
        ' save, then post vouchers for an add or a reversal. A reject restores ReversalInd from
        ' OldReversalInd. Several steps read this object's own properties, so it should be loaded
        ' with the same entry first.
        Const pModule As String = "PassReject"
        Dim objData As dTDSMaster
        Dim rsTemp As DataTable
        Dim objTDSCorrection As bTDSCorrectionQueue
        Dim pWorkingDate As Object
        Dim dblTDSDiff As Decimal
        Dim dblTDSMatDiff As Decimal
        Dim datatablerecord As Integer
        Dim datatablerecords As Integer

        Try
            objData = New dTDSMaster
            rsTemp = Nothing
            objTDSCorrection = Nothing

            ' Me.BranchCode supplies the branch here and for the daily transaction lookups below,
            ' so the property must be set before calling.
            pWorkingDate = FetchWorkingDate(Me.BranchCode)

            'Supervisor Pass record
            If pTrnType = TDSOperationsEnum.TDSPayToGov Then
                If pntPassReject = TransactionPassRejectEnum.Pass Then

                    ' On pass, the payment is authorised first and the voucher number is looked up
                    ' afterwards. The result is this call's value unless the batch pass below
                    ' succeeds.
                    PassReject = objData.AuthoriseGovPayment(pSpr, pGovPayDate, pGovPayBank, pGovPayBranch, pGovPayOpr, True)
                    datatablerecord = objData.GetDailyAutoForGovPay(pSpr, pGovPayDate, pGovPayBank, pGovPayBranch, pGovPayOpr)

                    With DailyTrans
                        ' The voucher is found by branch, PDate and the looked-up number, and its
                        ' ScrollID identifies the batch that PassTransferBatch passes or rejects.
                        ' If the voucher is not found, no batch action happens and the result from
                        ' AuthoriseGovPayment stands.
                        If .GetRecord(BranchCode, PDate, datatablerecord) Then

                            datatablerecords = .ScrollID
                            .Supervisor = pSpr
                            .AuthorisationNode = pAuthoNode
                            If .PassTransferBatch(TransactionPassRejectEnum.Pass, datatablerecords, BranchCode) Then
                                PassReject = True
                            End If

                        End If
                    End With

                Else
                    ' On reject, the voucher number is looked up before AuthoriseGovPayment runs,
                    ' and the batch is then rejected the same way.
                    datatablerecord = objData.GetDailyAutoForGovPay(pSpr, pGovPayDate, pGovPayBank, pGovPayBranch, pGovPayOpr)

                    PassReject = objData.AuthoriseGovPayment(pSpr, pGovPayDate, pGovPayBank, pGovPayBranch, pGovPayOpr, True)

                    With DailyTrans
                        If .GetRecord(BranchCode, PDate, datatablerecord) Then

                            datatablerecords = .ScrollID
                            .Supervisor = pSpr
                            .AuthorisationNode = pAuthoNode
                            If .PassTransferBatch(TransactionPassRejectEnum.Reject, datatablerecords, BranchCode) Then
                                PassReject = True
                            End If

                        End If
                    End With

                End If
                ' The government payment path never reaches the single-entry logic below.
                GoTo ProcExit
            End If

            'Get the record to be Passed/Rejected.
            rsTemp = objData.GetRecord(pAuto)

            ' A Nothing table skips everything and leaves the result False. Val of the reversal
            ' supervisor joined with an empty string treats a null column as 0, so only a stored
            ' nonzero value blocks the action.
            If Not (rsTemp Is Nothing) Then
                'Retrieving the record set.Stop execution if supervisor infomation available.

                If Val(rsTemp.Rows(0).Item("ReversalSupervisor") & "") <> 0 Then
                    ErrorStr = "Record Already Authorised "
                    PassReject = False
                    GoTo ProcExit
                End If

                If pntPassReject = TransactionPassRejectEnum.Pass Then
                    'if REJECTE INFO.
                    If Authorised = 2 Then
                        ' Authorised here is this object's property, not the loaded row, so a
                        ' modification is detected only when GetRecord loaded the same entry. The
                        ' entry then takes the modify branch whatever pTrnType was.
                        pTrnType = TDSOperationsEnum.TDSModify
                    End If
                    If pTrnType = TDSOperationsEnum.TDSAdd Then
                        ' An add only stamps the supervisor here. Its voucher is posted after the
                        ' row is saved.
                        rsTemp.Rows(0).Item("Supervisor") = pSpr

                    ElseIf pTrnType = TDSOperationsEnum.TDSModify Then
                        rsTemp.Rows(0).Item("Supervisor") = pSpr
                        objTDSCorrection = New bTDSCorrectionQueue
                        With objTDSCorrection
                            ' The correction entry is looked up by this object's Auto_Renamed.
                            ' Differences are correction minus current: with TDSAmount 500 here
                            ' and 650 in the queue, dblTDSDiff is 150. The corrected interest,
                            ' rate and amounts are copied into the row, and the queue entry is
                            ' marked authorised by pSpr.
                            If .GetRecordByTDSAuto(Auto_Renamed) Then
                                dblTDSDiff = .TDSAmount - TDSAmount
                                dblTDSMatDiff = .TDSMaturityAmount - TDSMaturityAmount
                                rsTemp.Rows(0).Item("InterestAmount") = .InterestAmount
                                rsTemp.Rows(0).Item("TaxRate") = .TaxRate
                                rsTemp.Rows(0).Item("TDSAmount") = .TDSAmount
                                rsTemp.Rows(0).Item("TDSMaturityAmount") = .TDSMaturityAmount
                                .Authorised = 1
                                .Supervisor = pSpr
                                .InsertUpdateRecord(DataUpdateEnum.Update)

                                ' Postings and deposit total adjustments happen only for entries
                                ' with Accounting 1. Other entries get only the row update.
                                If mvarAccounting = 1 Then
                                    PostDlyDiffEntriesForTDSMod(dblTDSDiff, AcNo, DepositNumber, pWorkingDate)
                                    UpdateDepMastDiffAmt(dblTDSDiff, dblTDSMatDiff)
                                End If
                            End If
                        End With

                    ElseIf pTrnType = TDSOperationsEnum.TDSReversed Then
                        ' A reversal stamps ReversalSupervisor, which makes the Already Authorised
                        ' check refuse any later pass or reject of this entry.
                        rsTemp.Rows(0).Item("ReversalSupervisor") = pSpr

                    ElseIf pTrnType = TDSOperationsEnum.TDSDelete Then
                        ' ReversalInd is set to TDSDelete here and again below from pTrnType,
                        ' which holds the same value.
                        rsTemp.Rows(0).Item("ReversalInd") = TDSOperationsEnum.TDSDelete
                        rsTemp.Rows(0).Item("ReversalSupervisor") = pSpr
                    End If

                    ' Every passed operation ends with Authorised 0 and ReversalInd equal to the
                    ' operation, so an add leaves ReversalInd as TDSAdd.
                    rsTemp.Rows(0).Item("Authorised") = 0
                    rsTemp.Rows(0).Item("ReversalInd") = pTrnType
                    PassReject = objData.InsertUpdateRecord(rsTemp)
                    'call TDS voucheris created
                    If pTrnType = TDSOperationsEnum.TDSAdd Then
                        ' The account, amount and deposit number are copied from the saved row
                        ' into this object because PostDlyVchForTDSAdd and UpdateDepositMaster
                        ' read Me.AcNo, Me.DepositNumber and Me.TDSAmount. TDSMaturityAmount and
                        ' ProvisionDate still come from this object's loaded values.
                        Me.AcNo = rsTemp.Rows(0).Item("AcNo")
                        Me.TDSAmount = rsTemp.Rows(0).Item("TDSAmount")
                        Me.DepositNumber = rsTemp.Rows(0).Item("DepositNumber")
                        PostDlyVchForTDSAdd(rsTemp.Rows(0).Item("TDSAmount"), Me.AcNo, Me.DepositNumber, pSpr)
                        UpdateDepositMaster()
                    End If
                    'post the entry
                    If pTrnType = TDSOperationsEnum.TDSReversed Then
                        ' PostReversalAcEntry reads the reversal supervisor and authorisation node
                        ' from this object. The row was already saved above, so a failed posting
                        ' returns False after that save.
                        Me.ReversalSupervisor = pSpr
                        Me.AuthorisationNode = pAuthoNode
                        If Me.PostReversalAcEntry() Then
                        Else
                            PassReject = False
                            Exit Function
                        End If
                    End If

                Else
                    ' A reject puts back the indicator held before the request and clears the
                    ' pending flag, without stamping any supervisor.
                    rsTemp.Rows(0).Item("ReversalInd") = rsTemp.Rows(0).Item("OldReversalInd")
                    rsTemp.Rows(0).Item("Authorised") = 0
                    PassReject = objData.InsertUpdateRecord(rsTemp)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objData = Nothing
            objTDSCorrection = Nothing
            rsTemp = Nothing
        End Try

' Both GoTo ProcExit jumps land here after the Try block, so the Finally cleanup has already run.
ProcExit:
        Exit Function
    End Function

    'Get the list of All records but not Authorised..
    Public Function GetListForAddAutho(Optional ByVal pBranchId As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable
        ' Passes the optional branch and supervisor, both defaulting to 0, to the data layer
        ' unchanged and returns its table as is, including Nothing or an empty table.
        Const pModule As String = "GetListForAddAutho"
        Dim objData As dTDSMaster
        Try
            objData = New dTDSMaster
            GetListForAddAutho = objData.GetListForAddAutho(pBranchId, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function GetListForPayByPartyAutho(Optional ByVal pBranchId As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable
        ' Follows the same pass-through pattern as GetListForAddAutho, for payments by party.
        Const pModule As String = "GetListForPayByPartyAutho"
        Dim objData As dTDSMaster

        Try
            objData = New dTDSMaster
            GetListForPayByPartyAutho = objData.GetListForPayByPartyAutho(pBranchId, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function GetListForDeleteAutho() As DataTable
        ' Takes no filter and returns the data layer's list as is.
        Const pModule As String = "GetListForDeleteAutho"
        Dim objData As dTDSMaster
        Try
            objData = New dTDSMaster
            GetListForDeleteAutho = objData.GetListForDeleteAutho
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function GetListForPayToGovAuto(Optional ByVal pBranchId As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable
        ' Follows the same pass-through pattern for government payment entries awaiting
        ' authorisation.
        Const pModule As String = "GetListForPayToGovAuto"
        Dim objData As dTDSMaster
        Try
            objData = New dTDSMaster
            GetListForPayToGovAuto = objData.GetListForPayToGovAuto(pBranchId, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function TDSPartySumary(ByVal pStDt As Object, ByVal pEndDt As Object, ByVal pStAcNo As Double, ByVal pEndAcNo As Double) As DataTable
        ' Returns the data layer's table as is, even when empty, whereas the list methods turn an
        ' empty result into Nothing. Errors are reported as TDSPartySummary.
        Const pModule As String = "TDSPartySummary"
        Dim objData As dTDSMaster
        Dim rsTemp As DataTable

        Try
            objData = New dTDSMaster
            rsTemp = objData.TDSPartySummary(pStDt, pEndDt, pStAcNo, pEndAcNo)
            Return rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            rsTemp = Nothing
        End Try
    End Function

    Public Function GetTDSPaymentSummary(ByVal pStDt As Object, ByVal pEndDt As Object) As DataTable
        ' Returns the payment summary for the given period directly, in the same way.
        Const pModule As String = "GetTDSPaymentSummary"
        Dim rssumm As DataTable
        Dim objData As dTDSMaster

        Try
            objData = New dTDSMaster
            rssumm = objData.GetTDSPaymentSummary(pStDt, pEndDt)
            GetTDSPaymentSummary = rssumm
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            rssumm = Nothing
            objData = Nothing
        End Try
    End Function

    ' Get value from MaturitySchedule Table for particulars deposit number
    Private Function UpdateDepositMaster() As Boolean
        ' Adds this object's TDS to the deposit master for Me.AcNo and Me.DepositNumber. TDSAmount
        ' always goes into CummulativeTax and TDSReceived, and into YearlyTax only when
        ' ProvisionDate lies in the current financial year. TDSMaturityAmount goes into
        ' TdsMaturity, and the TDS flag is set to 1. Nothing changes when the deposit is not
        ' found. Example: a working date in month 5 of year Y gives financial year Y+1, so the
        ' window runs from 1 April of Y to 31 March of Y+1.
        Const pModule As String = "UpdateDepositMaster"
        Dim lngOpYr As Integer
        Dim dtMaturityDate As Date
        Dim dtOpeningDate As Date
        Dim objDepositMast As bDepositMaster
        Try
            objDepositMast = New bDepositMaster
            With objDepositMast
                If .GetRecord(Me.AcNo, Me.DepositNumber) Then
                    lngOpYr = GetFinancialYear()
                    dtOpeningDate = DateSerial(lngOpYr - 1, 4, 1)
                    dtMaturityDate = DateSerial(lngOpYr, 3, 31)
                    ' mvarProvisionDate is an Object, so this comparison with the two Date bounds
                    ' is late bound. Both ends of the window are inclusive.
                    If mvarProvisionDate >= dtOpeningDate And mvarProvisionDate <= dtMaturityDate Then
                        .YearlyTax = .YearlyTax + Me.TDSAmount
                    End If
                    .CummulativeTax = .CummulativeTax + Me.TDSAmount
                    .TDSReceived = .TDSReceived + Me.TDSAmount
                    .TdsMaturity = .TdsMaturity + Me.TDSMaturityAmount
                    .TDS = 1
                    .InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objDepositMast = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing or empty result, and the table otherwise.
    ''' </summary>
    Public Function GetListForTDSQry(ByVal pAcno As Double, ByVal pDepositNo As Short) As DataTable
        Const pModule As String = "GetListForTDSQry"
        Dim objGrid As DataTable
        Dim objData As dTDSMaster
        Try
            objData = New dTDSMaster
            objGrid = objData.GetListForTDSQry(pAcno, pDepositNo)
            If objGrid Is Nothing Then
                GetListForTDSQry = Nothing
                Exit Function
            ElseIf objGrid.Rows.Count = 0 Then
                GetListForTDSQry = Nothing
                Exit Function
            Else
                GetListForTDSQry = objGrid
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objGrid = Nothing
        End Try
    End Function
    Public Function GetTDSAcList(Optional ByVal pIsAcNoOnly As Boolean = False) As DataTable
        ' Errors here are reported under the GetDataForTDSTallyRep name. pIsAcNoOnly goes to the
        ' data layer unchanged, and an empty result becomes Nothing.
        Const pModule As String = "GetDataForTDSTallyRep"
        Dim objData As dTDSMaster
        Dim objGrid As DataTable
        Try
            objData = New dTDSMaster

            objGrid = objData.GetTDSAcList(pIsAcNoOnly)
            If objGrid Is Nothing Then
                GetTDSAcList = Nothing
                Exit Function
            ElseIf objGrid.Rows.Count = 0 Then
                GetTDSAcList = Nothing
                Exit Function
            Else
                GetTDSAcList = objGrid
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objData = Nothing
            objGrid = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Joins the ParamArray of GL accounts into one comma-separated text for the data layer.
    ''' Example: 101, 205 and 330 give "101,205,330". With no arguments UBound is -1, so an empty
    ''' string is passed.
    ''' </summary>
    Public Function GetDataForTDSTallyRep(ByVal ParamArray TDSGLAc() As Object) As DataTable
        Const pModule As String = "GetDataForTDSTallyRep"
        Dim objData As dTDSMaster
        Dim GLACStr As String
        Dim I As Integer
        Try
            objData = New dTDSMaster
            GLACStr = ""
            If UBound(TDSGLAc) >= 0 Then
                For I = 0 To UBound(TDSGLAc)
                    If I = 0 Then
                        GLACStr = TDSGLAc(I) & ","
                    Else
                        GLACStr = GLACStr & TDSGLAc(I) & ","
                    End If
                Next I
                ' The loop leaves a comma after every item, and Left drops the last one.
                GLACStr = Left(GLACStr, Len(GLACStr) - 1)
            End If

            GetDataForTDSTallyRep = objData.GetDataForTDSTallyRep(GLACStr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    'This function will handle the Postings for the TDS Cheque Generation
    '
    Private Function PostAcEntryforTDSGovPay(ByVal pIsPayByBCPO As Boolean) As Boolean
        ' Posts the government payment vouchers through DailyTrans. In the BCPO mode it first
        ' inserts a debit leg, using whatever account and amount the caller set on DailyTrans, and
        ' keeps that leg's scroll and batch numbers. It then reads the TDS account list, replaces
        ' DailyTrans with a new object and inserts the credit leg for Me.TDSAmount, linked by that
        ' scroll and batch. Returns False when a leg fails or the account list is empty.
        Const pModule As String = "PostAcEntryforTDSGovPay"
        Dim pAuto As Integer, pScrollID As Integer
        Dim objData As dTDSMaster
        Dim pWorkingDate As Object
        Dim rsTemp As DataTable
        Dim pCount As Integer
        Dim pAcnoDep()
        Dim pMasterAcnoDep As String
        Dim pRecAcnoDep()

        Dim objAcTypes As bAccountType

        Try
            objData = New dTDSMaster
            objAcTypes = New bAccountType
            ' DailyTrans is public and may have been cleared by a caller, so a fresh one is made
            ' when it is Nothing.
            If DailyTrans Is Nothing Then
                DailyTrans = New bDailyTransactions
            End If
            pWorkingDate = FetchWorkingDate(BranchCode)

            rsTemp = Nothing

            'Posting an Entry in Daily Vouchers
            If pIsPayByBCPO Then
                With DailyTrans
                    .VoucherTakenFrom = ModuleTypesEnum.TDB
                    .ScrollID = 0
                    If pIsPayByBCPO Then
                        .CrDr = TransactionNatureEnum.DebitByBCPO
                    Else
                        .CrDr = TransactionNatureEnum.Contra '1
                    End If

                    ' When IsValid is False nothing is inserted and the function returns False
                    ' before the credit leg.
                    If .IsValid AndAlso .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        ' The debit leg's scroll ID and batch number are kept so the credit leg
                        ' below joins the same batch. Outside the BCPO mode both stay 0.
                        pAuto = .TrnAuto
                        DailyAuto = .TrnAuto
                        pScrollID = .ScrollID
                        pCount = .TDBatchNumber
                    Else
                        PostAcEntryforTDSGovPay = False
                        Exit Function
                    End If
                End With
            End If

            'Post Entries for each TDS deduction
            rsTemp = objData.GetTDSAcList()

            If rsTemp Is Nothing Then
                pMasterAcnoDep = ""
            ElseIf rsTemp.Rows.Count = 0 Then
                pMasterAcnoDep = ""
            Else
                ' The list is flattened by GetStrings with ^ and | as separators. The result is
                ' split on | and element 1 is used, so the text must yield at least two elements
                ' or the index raises an error.
                pMasterAcnoDep = GetStrings(rsTemp, "^", "|")
            End If
            rsTemp = Nothing
            If Trim(pMasterAcnoDep) = "" Then
                PostAcEntryforTDSGovPay = False
                Exit Function
            End If
            pRecAcnoDep = Split(pMasterAcnoDep, "|")
            pAcnoDep = Split(pRecAcnoDep(1), "^")
            ' DailyTrans is replaced here, so later users of DailyTrans, such as PassReject, see
            ' the credit leg's object and not the debit leg's.
            DailyTrans = New bDailyTransactions

            With DailyTrans
                ' The credit account is the first ^ field of that element.
                .AcNo = pAcnoDep(0)
                .AcType = gAccountType(.AcNo)
                objAcTypes.GetRecord(.AcType, gAcCurrency(.AcNo))
                ' The credit amount is this object's TDSAmount in both modes.
                .Amount = Me.TDSAmount
                ' The credit nature and TrnType follow the mode: CreditByBCP with CASH for BCPO,
                ' CreditByLocalClearing with Transfer otherwise.
                If pIsPayByBCPO Then
                    .Amount = DailyTrans.Amount
                    .CrDr = TransactionNatureEnum.CreditByBCP

                Else
                    .CrDr = TransactionNatureEnum.CreditByLocalClearing
                End If

                ' pScrollID and pCount are 0 when no debit leg was posted.
                .ScrollID = pScrollID
                .TDBatchNumber = pCount
                .VoucherType = VoucherTypesEnum.TDSDiffVch
                .VoucherTakenFrom = ModuleTypesEnum.TDB
                .BranchCode = Me.BranchCode
                .EntryNode = Me.GovPayNode
                .EntryTime = Now
                .OperatorID = Me.PaymentOperator
                .Particulars = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0188")
                .TrnDate = pWorkingDate
                .ValueDate = pWorkingDate
                .BranchCode = Me.BranchCode
                If pIsPayByBCPO Then
                    .TrnType = TransactionTypeEnum.CASH
                Else
                    .TrnType = TransactionTypeEnum.Transfer
                End If

                .TrnProcessType = TransProcessEnum.AutomaticTransaction
                If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                    .SaveAll()
                    ' DailyAuto ends as the credit leg's TrnAuto, replacing the debit leg's value
                    ' set earlier. InsUpdPayToGov stores this one.
                    Me.DailyAuto = DailyTrans.TrnAuto
                    PostAcEntryforTDSGovPay = True
                Else
                    PostAcEntryforTDSGovPay = False
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    'This will Handle the Acc Postings of Pass Reject TDS Reversal

    Private Function PostReversalAcEntry() As Boolean
        ' Undoes an authorised TDS entry in the deposit master and posts the reversal vouchers.
        ' The deposit's tax totals drop by this object's amounts, floored at 0 except for
        ' TaxAmount. The debit leg goes to the party or to an interest or overdue GL, depending on
        ' the scheme's accounts and whether the deposit is overdue, and the credit leg goes to the
        ' TDS payable GL; both are dated ReversalDate. Returns False with Msg0187 or Msg0191 in
        ' ErrorStr when a load, save or leg fails.
        Const pModule As String = "PostReversalAcEntry"
        Dim objTDSData As dTDSMaster
        Dim blnOverDue As Boolean
        Dim dblIntPayableAc As Double
        Dim dblTDSPayableAc As Double
        Dim dblGLAccNumber As Double
        Dim dblOverduglAcno As Double
        Dim dblOverdueIntglAcNo As Double
        Dim strSql As String = ""
        Dim strSql2 As String = ""

        Dim objRsAccount As bAccounts
        Dim objRsDepMast As bDepositMaster
        Dim objRsAcTypes As bAccountType
        Dim pMagneticAc As Double
        Dim pAuto As Integer, pScrollID As Integer
        Dim DepositWisePay As Boolean

        Dim pFinYear As Integer
        Dim pFinYearStDt As Date
        Dim pFinYearEndDt As Date
        Try
            PostReversalAcEntry = True

            objRsAccount = New bAccounts
            objRsDepMast = New bDepositMaster
            objRsAcTypes = New bAccountType

            'retrieving the Deposit Record..
            With objRsDepMast
                If .GetRecord(Me.AcNo, Me.DepositNumber, 0) Then
                    ' The overdue state is taken before any change and later selects the debit
                    ' account.
                    blnOverDue = .IsOverdue
                    'Reverse the amount on overall accGrid
                    .TaxAmount = .TaxAmount - TDSAmount
                    ' These totals never go negative: with TDSAmount 500, a CummulativeTax of 300
                    ' becomes 0 and one of 800 becomes 300. TaxAmount, just above, is reduced
                    ' without this floor.
                    If (.CummulativeTax - TDSAmount) <= 0 Then
                        .CummulativeTax = 0
                    Else
                        .CummulativeTax = .CummulativeTax - TDSAmount
                    End If
                    'A/C Cob YearlyTax, TDSReceived, YearlyTax, TdsMaturity, CummulativeTax
                    pFinYear = GetFinancialYear()
                    pFinYearStDt = DateSerial(pFinYear - 1, 4, 1)
                    pFinYearEndDt = DateSerial(pFinYear, 3, 31)

                    ' YearlyTax is reduced only when the provision date lies in the current
                    ' financial year from GetFinancialYear, 1 April to 31 March inclusive.
                    If mvarProvisionDate >= pFinYearStDt And mvarProvisionDate <= pFinYearEndDt Then
                        If (.YearlyTax - TDSAmount) <= 0 Then
                            .YearlyTax = 0
                        Else
                            .YearlyTax = .YearlyTax - TDSAmount
                        End If

                        objTDSData = New dTDSMaster
                        ' Builds two statements for closed deposits (status 9) linked through
                        ' tdsreceivable by PayAcNo, paydepno and the same TDS amount. The first
                        ' lowers YearlyTax by TDSAmount and the second resets any negative
                        ' YearlyTax to 0. GetIsNullForSQL supplies the function name applied to
                        ' (YearlyTax,0). The statements run only after the deposit master save
                        ' succeeds.
                        strSql = "update d set YearlyTax = " + CType(objTDSData, DataCommon).GetIsNullForSQL() + "(YearlyTax,0) - " & TDSAmount & " from depositmaster d , tdsreceivable t where  d.acno=t.acno and d.depositnumber = t.depositno and   t.PayAcNo = " & AcNo & " and paydepno= " & DepositNumber & " and TDSAmt = " & TDSAmount & "  and d.status = 9 "

                        strSql2 = "update d set YearlyTax = 0  from depositmaster d , tdsreceivable t where  d.acno=t.acno and d.depositnumber = t.depositno and   t.PayAcNo = " & AcNo & " and paydepno= " & DepositNumber & " and TDSAmt = " & TDSAmount & " and d.YearlyTax < 0  and d.status = 9 "

                    End If
                    'A/C Cob TdsMaturity
                    If (.TdsMaturity - TDSMaturityAmount) <= 0 Then
                        .TdsMaturity = 0
                    Else
                        .TdsMaturity = .TdsMaturity - TDSMaturityAmount
                    End If
                    'Me.AcNo is always related to AcNo used for Posting
                    If IsDBNull(.TDSFromAcNo) Or .TDSFromAcNo = 0 Then
                        pMagneticAc = AcNo
                    Else
                        pMagneticAc = .TDSFromAcNo
                    End If
                    If objRsAccount.GetRecord(pMagneticAc, Nothing, 0) Then
                        If objRsAccount.IsValidAccount Then

                        Else
                            pMagneticAc = AcNo
                        End If
                    Else
                        pMagneticAc = AcNo
                    End If
                    If .InsertUpdateRecord(DataUpdateEnum.Update) Then
                        ' strSql is empty when the provision date lies outside the financial year,
                        ' and the closed-deposit updates are then skipped.
                        If strSql.ToString = "" Then
                            GoTo DepWiseReversal
                        End If
                        If IsNothing(objTDSData) Then
                            objTDSData = New dTDSMaster
                        End If
                        objTDSData.executeQueryNew(strSql)
                        objTDSData.executeQueryNew(strSql2)

                        GoTo DepWiseReversal
                    Else
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0187") & "|"
                        PostReversalAcEntry = False
                        GoTo ProcExit
                    End If
                Else
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0187") & "|"
                    PostReversalAcEntry = False
                    GoTo ProcExit
                End If
DepWiseReversal:
            End With
            With objRsAcTypes
                .GetRecord(objRsDepMast.Scheme, gAcCurrency(AcNo))
                ' For bank nature 11, a nonzero tdspaybleglreverse replaces TDSPayableGLAccount as
                ' the credit account. Otherwise the standard TDS payable GL is used.
                If GetBankNature() = 11 Then
                    If .tdspaybleglreverse <> 0 Then
                        dblTDSPayableAc = .tdspaybleglreverse
                    Else
                        dblTDSPayableAc = .TDSPayableGLAccount
                    End If
                Else
                    dblTDSPayableAc = .TDSPayableGLAccount
                End If

                dblIntPayableAc = .InterestPayableAccount
                dblGLAccNumber = .GLAccountNumber
                dblOverduglAcno = .OverdueGLAccount
                dblOverdueIntglAcNo = .OverdueIntGLAccount
                If blnOverDue Then
                    ' And binds tighter than Or, so the test reads: interest GL set and equal to
                    ' the deposit GL, or interest GL unset. Whichever branch runs, the overdue
                    ' interest GL ends as OverdueIntGLAccount, or as OverdueGLAccount when that is
                    ' 0.
                    If dblIntPayableAc <> 0 And dblIntPayableAc = dblGLAccNumber Or dblIntPayableAc = 0 Then
                        If .OverdueIntGLAccount = 0 Then
                            dblOverdueIntglAcNo = .OverdueGLAccount
                        Else
                            dblOverdueIntglAcNo = .OverdueIntGLAccount
                        End If
                    Else
                        If .OverdueIntGLAccount = 0 Then
                            dblOverdueIntglAcNo = .OverdueGLAccount
                        Else
                            dblOverdueIntglAcNo = .OverdueIntGLAccount
                        End If
                    End If
                End If
            End With
            '
            'TDS Payable Account Dly Entry.
            '
            With DailyTrans
                ' Overdue deposits debit the overdue interest GL when a separate interest payable
                ' GL exists, or else the overdue GL with deposit 0. Current deposits debit the
                ' separate interest payable GL if there is one, or else the party account and
                ' deposit. Every GL choice sets DepositWisePay, which adds a TrnType 26 entry on
                ' the party account.
                DepositWisePay = False
                If blnOverDue Then
                    If dblIntPayableAc <> 0 And dblIntPayableAc <> dblGLAccNumber Then
                        .AcNo = dblOverdueIntglAcNo
                    Else
                        .AcNo = dblOverduglAcno
                        .DepositNumber = 0
                    End If
                    DepositWisePay = True
                Else
                    If dblIntPayableAc <> 0 And dblIntPayableAc <> dblGLAccNumber Then
                        .AcNo = dblIntPayableAc
                        DepositWisePay = True
                    Else
                        .AcNo = pMagneticAc
                        .DepositNumber = objRsDepMast.DepositNumber
                    End If
                End If

                .VoucherTakenFrom = ModuleTypesEnum.TDB
                .VoucherType = VoucherTypesEnum.TDSReversalVch
                .ScrollID = 0
                .CrDr = TransactionNatureEnum.DebitByBCPO
                ' pScrollID is still 0 at this point. The ScrollID read back after the insert
                ' links the credit leg.
                .ScrollID = pScrollID
                .EntryNode = Me.AuthorisationNode
                .EntryTime = Now
                .AuthorisationNode = Me.AuthorisationNode
                .OperatorID = Me.ReversalOperator
                .Supervisor = Me.ReversalSupervisor
                .Particulars = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0189"), CStr(dblTDSPayableAc))
                .TrnDate = Me.ReversalDate
                .TrnType = TransactionTypeEnum.CASH  '3
                .BranchCode = Me.BranchCode
                .Amount = Me.TDSAmount
                .Authorised = 1
                .TrnProcessType = TransProcessEnum.AutomaticTransaction '5
                If .IsValid Then
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        'INsert Entry for this A/c nO so that IT does not find it Tallying
                        If DepositWisePay Then
                            ' A failure of this extra party entry only adds a message. Posting
                            ' continues, and the result can still be True.
                            .AcNo = pMagneticAc
                            .DepositNumber = objRsDepMast.DepositNumber
                            .TrnType = 26
                            If .IsValid Then
                                If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0191") & "|" & .ErrorStr
                                End If
                            Else
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0191") & "|" & .ErrorStr
                            End If
                        End If

                        ' TrnAuto and ScrollID are read after the optional extra entry, so
                        ' DailyAuto holds the last insert made so far.
                        pAuto = .TrnAuto
                        DailyAuto = .TrnAuto
                        pScrollID = .ScrollID
                        ' The credit leg reuses DailyTrans with the TDS payable GL and the same
                        ' ScrollID, so both legs share one scroll.
                        .AcNo = dblTDSPayableAc       'TdsPaymentAc
                        .BranchCode = Me.BranchCode
                        .Amount = Me.TDSAmount
                        .VoucherTakenFrom = ModuleTypesEnum.TDB
                        .VoucherType = VoucherTypesEnum.TDSReversalVch
                        .CrDr = TransactionNatureEnum.CreditByBCP
                        .ScrollID = pScrollID
                        .EntryNode = Me.AuthorisationNode
                        .EntryTime = Now
                        .AuthorisationNode = Me.AuthorisationNode
                        .OperatorID = Me.ReversalOperator
                        .Supervisor = Me.ReversalSupervisor
                        .Particulars = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0190"), CStr(pMagneticAc), CStr(objRsDepMast.DepositNumber))
                        .TrnDate = Me.ReversalDate
                        .TrnType = TransactionTypeEnum.CASH
                        .DenominationFlag = 0
                        .Authorised = 1
                        .TrnProcessType = TransProcessEnum.AutomaticTransaction  '5
                        If .IsValid Then
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then

                            Else
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0191") & "|" & .ErrorStr
                                PostReversalAcEntry = False
                                GoTo ProcExit
                            End If
                        Else
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0191") & "|" & .ErrorStr
                            PostReversalAcEntry = False
                            GoTo ProcExit
                        End If
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0191") & "|"
                        PostReversalAcEntry = False
                        GoTo ProcExit
                    End If
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0191") & "|" & .ErrorStr
                    PostReversalAcEntry = False
                    GoTo ProcExit
                End If
            End With

' Failure paths jump here with the result already False. Success falls through with the True set
' at the start.
ProcExit:
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objRsDepMast = Nothing
            objRsAccount = Nothing
            objRsAcTypes = Nothing
            objTDSData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Posts an authorised TDS addition: a debit of pCurTDSAmt to the scheme's TDS payable GL, then
    ''' a credit to the party deposit or to an interest or overdue GL. Both legs are dated the
    ''' branch working date and linked by ScrollID. The deposit is loaded from Me.AcNo and
    ''' Me.DepositNumber, so PassReject sets those before calling. Returns True only when the
    ''' account type, the GL account and each required insert succeed.
    ''' </summary>
    Private Function PostDlyVchForTDSAdd(ByVal pCurTDSAmt As Decimal, ByVal pPartyAcNo As Double, ByVal pDepositNo As Short, ByVal intSpr As Integer) As Boolean
        Const pModule As String = "PostDlyVchForTDSAdd"
        Dim dblTDSPayableAc As Double
        Dim dblIntPayableAc As Double
        Dim dblOverdueIntglAcNo As Double
        Dim dblOverduglAcno As Double
        Dim dblGLAccNumber As Double
        Dim auto As Integer
        Dim objAcTypes As bAccountType
        Dim pScheme As Short
        Dim pWorkingDate As Object
        Dim DepositwisePay As Boolean
        Dim blnPostSuccess As Boolean ' This Flag is to check whether  dailytransaction entry is posted or not

        Try
            If myAcObj Is Nothing Then
                myAcObj = New bAccounts
            End If

            With myAcObj.DepositMaster
                ' The account is loaded first so that CurrencyCode is available for the account
                ' type lookup. Its deposit is then loaded and must exist.
                myAcObj.GetRecord(AcNo, DepositNumber)
                If myAcObj.DepositMaster.GetRecord(AcNo, DepositNumber) Then
                    pScheme = myAcObj.DepositMaster.Scheme
                Else
                    blnPostSuccess = False
                    GoTo ProcExit
                End If
            End With

            objAcTypes = New bAccountType
            ' If the account type is not found, the payable GL stays 0, and the GL lookup below
            ' decides the outcome.
            blnPostSuccess = objAcTypes.GetRecord(pScheme, myAcObj.CurrencyCode)
            If blnPostSuccess Then
                dblTDSPayableAc = objAcTypes.TDSPayableGLAccount

                With objAcTypes
                    dblIntPayableAc = .InterestPayableAccount
                    dblGLAccNumber = .GLAccountNumber
                    dblOverduglAcno = .OverdueGLAccount
                    dblOverdueIntglAcNo = .OverdueIntGLAccount
                    ' Uses the same And-before-Or test as PostReversalAcEntry. The overdue
                    ' interest GL ends as OverdueIntGLAccount, or as OverdueGLAccount when that is
                    ' 0.
                    If myAcObj.DepositMaster.IsOverdue Then
                        If dblIntPayableAc <> 0 And dblIntPayableAc = dblGLAccNumber Or dblIntPayableAc = 0 Then
                            If .OverdueIntGLAccount = 0 Then
                                dblOverdueIntglAcNo = .OverdueGLAccount
                            Else
                                dblOverdueIntglAcNo = .OverdueIntGLAccount
                            End If
                        Else
                            If .OverdueIntGLAccount = 0 Then
                                dblOverdueIntglAcNo = .OverdueGLAccount
                            Else
                                dblOverdueIntglAcNo = .OverdueIntGLAccount
                            End If
                        End If
                    End If
                End With
            Else
                dblTDSPayableAc = 0
            End If
            objAcTypes = Nothing

            pWorkingDate = FetchWorkingDate(Me.BranchCode)
            'Posting into DailyVch.
            blnPostSuccess = myAcObj.GetRecord(dblTDSPayableAc, Nothing, 0)
            ' myAcObj is reloaded with the TDS payable GL account, which must exist and pass
            ' IsValidAccount before anything is posted.
            If blnPostSuccess Then
                With myAcObj
                    If .IsValidAccount() Then
                    Else
                        blnPostSuccess = False
                        GoTo ProcExit
                    End If
                End With
                With DailyTrans
                    .AcNo = dblTDSPayableAc         'TdsPaymentAc
                    .CrDr = TransactionNatureEnum.DebitByBCPO
                    .Particulars = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0192"), pPartyAcNo, CStr(pDepositNo))
                    .Amount = pCurTDSAmt
                    .CurrencyCode = Me.CurrencyCode
                    .TrnDate = pWorkingDate
                    .ValueDate = pWorkingDate
                    .TrnType = TransactionTypeEnum.CASH
                    .VoucherTakenFrom = ModuleTypesEnum.TDB
                    .VoucherType = VoucherTypesEnum.TDSDiffVch
                    .BranchCode = Me.BranchCode
                    .Supervisor = intSpr
                    .OperatorID = Me.Operator_Renamed
                    .AuthorisationTime = Now
                    .Authorised = 1
                    .SystemGenerated = 1
                    .DenominationFlag = 1
                    .TrnProcessType = TransProcessEnum.AutomaticTransaction '5

                    If .IsValid Then
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            ' The debit leg's ScrollID is kept in auto so the credit leg joins the
                            ' same scroll.
                            auto = .ScrollID
                        Else
                            blnPostSuccess = False
                            GoTo ProcExit
                        End If
                    Else
                        blnPostSuccess = False
                    End If
                End With
                'Posting into Daily Voucher
                If Not blnPostSuccess Then
                    GoTo ProcExit
                End If
                With DailyTrans
                    ' Unlike the reversal path, DepositwisePay is set only for a current deposit
                    ' with a separate interest payable GL, so an overdue deposit gets no extra
                    ' party entry.
                    DepositwisePay = False
                    If myAcObj.DepositMaster.IsOverdue Then
                        If dblIntPayableAc <> 0 And dblIntPayableAc <> dblGLAccNumber Then
                            .AcNo = dblOverdueIntglAcNo
                        Else
                            .AcNo = dblOverduglAcno
                            .DepositNumber = 0
                        End If
                    Else
                        If dblIntPayableAc <> 0 And dblIntPayableAc <> dblGLAccNumber Then
                            .AcNo = dblIntPayableAc
                            DepositwisePay = True
                        Else
                            .AcNo = pPartyAcNo
                            .DepositNumber = pDepositNo
                        End If
                    End If
                    .CrDr = TransactionNatureEnum.CreditByBCP
                    .ScrollID = auto
                    .Particulars = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0193"), CStr(dblTDSPayableAc))
                    .Amount = pCurTDSAmt
                    .TrnDate = pWorkingDate
                    .ValueDate = pWorkingDate
                    .TrnType = TransactionTypeEnum.CASH
                    .VoucherTakenFrom = ModuleTypesEnum.TDB
                    .VoucherType = VoucherTypesEnum.TDSDiffVch
                    .BranchCode = Me.BranchCode
                    .Supervisor = intSpr
                    .EntryTime = TimeOfDay
                    .AuthorisationTime = Now
                    .Authorised = 1
                    .SystemGenerated = 1
                    .DenominationFlag = 1
                    .TrnProcessType = TransProcessEnum.AutomaticTransaction '5
                    If .IsValid Then
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            auto = .ScrollID
                        Else
                            blnPostSuccess = False
                            GoTo ProcExit
                        End If
                    Else
                        blnPostSuccess = False
                    End If
                    'Posting an other Entry in Daily Vch for Overdue int Account.
                    If DepositwisePay Then
                        ' The extra entry on the party deposit uses TrnType 26 and reuses the
                        ' credit leg's other settings.
                        .AcNo = pPartyAcNo
                        .DepositNumber = pDepositNo
                        .TrnType = 26
                        If .IsValid Then
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                auto = .ScrollID
                            Else
                                blnPostSuccess = False
                                GoTo ProcExit
                            End If
                        Else
                            blnPostSuccess = False
                        End If
                    End If
                End With
            End If
ProcExit:
            ' Every path, including the early jumps, returns the flag set here. A failed IsValid
            ' on the credit leg leaves it False even if the extra entry succeeds.
            PostDlyVchForTDSAdd = blnPostSuccess

        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objAcTypes = Nothing
        End Try
    End Function

    'This function will populates all Old TDS Correction record and Insert Update
    Private Function RecordChanges() As Boolean
        ' Copies every property of this entry into a new correction queue entry and inserts it,
        ' with TDSOrgAutoNo set to Auto_Renamed. PassReject later looks up a correction entry
        ' through GetRecordByTDSAuto using that same number. The result of the insert is not
        ' checked.
        Const pModule As String = "RecordChanges"

        Dim objTDSCorrection As bTDSCorrectionQueue
        Try
            objTDSCorrection = New bTDSCorrectionQueue
            With objTDSCorrection
                .BranchCode = Me.BranchCode
                .TrnDate = Me.TrnDate
                .Acno = Me.AcNo
                .CustNo = Me.CustNo
                .DailyAuto = Me.DailyAuto
                .DepositAmount = Me.DepositAmount
                .DepositDate = Me.DepositDate
                .DepositNumber = Me.DepositNumber
                .GovPayNode = Me.GovPayNode
                .InterestAmount = Me.InterestAmount
                .InterestRate = Me.InterestRate
                .ITCode = Me.ITCode
                .OldReversalInd = Me.OldReversalInd
                .Operator_Renamed = Me.Operator_Renamed
                .PaymentBank = Me.PaymentBank
                .PaymentBranch = Me.PaymentBranch
                .PaymentDate = Me.PaymentDate
                .PaymentMode = Me.PaymentMode
                .PaymentOperator = Me.PaymentOperator
                .PaymentRemark = Me.PaymentRemark
                .PaymentSupervisor = Me.PaymentSupervisor
                .ProvisionDate = Me.ProvisionDate
                .ReversalAcno = Me.ReversalAcno
                .ReversalDate = Me.ReversalDate
                .ReversalInd = Me.ReversalInd
                .ReversalOperator = Me.ReversalOperator
                .ReversalRemark = Me.ReversalRemark
                .ReversalSupervisor = Me.ReversalSupervisor
                .ReversalTRNType = Me.ReversalTRNType
                .Supervisor = Me.Supervisor
                .TaxRate = Me.TaxRate
                .TDSAmount = Me.TDSAmount
                .TDSMaturityAmount = Me.TDSMaturityAmount
                .TDSOrgAutoNo = Me.Auto_Renamed
                .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objTDSCorrection = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Compares the loaded row in rsMain with the current InterestAmount, TDSAmount, TaxRate and
    ''' TDSMaturityAmount. It returns True at the first difference and False when all four match,
    ''' and null columns count as 0. rsMain must hold the loaded row.
    ''' </summary>
    Private Function isRecordChanged() As Boolean
        Const pModule As String = "isRecordChanged"
        Dim pOldInterestAmt As Decimal
        Dim pOldTDSAmt As Decimal
        Dim pOldTaxRate As Single
        Dim pOldTDSMatAmt As Decimal
        Try
            With rsMain
                pOldInterestAmt = IIf(IsDBNull(.Rows(0).Item("InterestAmount")), 0, .Rows(0).Item("InterestAmount"))
                pOldTDSAmt = IIf(IsDBNull(.Rows(0).Item("TDSAmount")), 0, .Rows(0).Item("TDSAmount"))
                ' The old rate is held as a Single, so its comparison with the Decimal TaxRate
                ' runs in Single precision.
                pOldTaxRate = IIf(IsDBNull(.Rows(0).Item("TaxRate")), 0, .Rows(0).Item("TaxRate"))
                pOldTDSMatAmt = IIf(IsDBNull(.Rows(0).Item("TDSMaturityAmount")), 0, .Rows(0).Item("TDSMaturityAmount"))

                If pOldInterestAmt <> InterestAmount Then
                    isRecordChanged = True
                    Exit Function
                End If
                If pOldTDSAmt <> TDSAmount Then
                    isRecordChanged = True
                    Exit Function
                End If
                If pOldTaxRate <> TaxRate Then
                    isRecordChanged = True
                    Exit Function
                End If

                If pOldTDSMatAmt <> TDSMaturityAmount Then
                    isRecordChanged = True
                    Exit Function
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        End Try
    End Function

    'This will Handle the Acc Postings uf UPDATE in TDS Reversal

    Private Function PostDlyDiffEntriesForTDSMod(ByVal pCurTDSAmt As Decimal, ByVal pPartyAcNo As Double, ByVal pDepositNo As Short, ByVal pWorkingDate As Object) As Boolean
        ' Posts the change in TDS from a modification as two linked entries between the scheme's
        ' TDS payable GL and the party deposit. The sign of pCurTDSAmt picks the direction and its
        ' absolute value is the amount. For example, 150 debits the payable GL and credits the
        ' party by 150, while -40 credits the payable GL and debits the party by 40. The entries
        ' are dated pWorkingDate, and the deposit is found from Me.AcNo and Me.DepositNumber.
        Const pModule As String = "PostDlyDiffEntriesForTDSMod"

        Dim dblTDSPayableAc As Double
        Dim auto As Integer
        Dim objAcTypes As bAccountType
        Dim pScheme As Short
        Dim pBrWorkingDate As Object
        Dim blnPostSuccess As Boolean ' This Flag Is to check whether  dailytransaction entry is posted or not

        Try
            If myAcObj Is Nothing Then
                myAcObj = New bAccounts
            End If

            With myAcObj.DepositMaster
                myAcObj.GetRecord(AcNo, DepositNumber)
                If myAcObj.DepositMaster.GetRecord(AcNo, DepositNumber) Then
                    pScheme = myAcObj.DepositMaster.Scheme
                Else
                    blnPostSuccess = False
                    GoTo ProcExit
                End If
            End With

            objAcTypes = New bAccountType
            ' If the account type is not found, the GL stays 0, and the GL account must still load
            ' and be valid before anything is posted.
            blnPostSuccess = objAcTypes.GetRecord(pScheme, myAcObj.CurrencyCode)
            If blnPostSuccess Then
                dblTDSPayableAc = objAcTypes.TDSPayableGLAccount
            Else
                dblTDSPayableAc = 0
            End If
            objAcTypes = Nothing

            pBrWorkingDate = FetchWorkingDate(Me.BranchCode)

            'Posting into DailyVch.
            blnPostSuccess = myAcObj.GetRecord(dblTDSPayableAc, Nothing, 0)
            If blnPostSuccess Then
                With myAcObj
                    If .IsValidAccount() Then
                    Else
                        blnPostSuccess = False
                        GoTo ProcExit
                    End If
                End With
                With DailyTrans
                    .AcNo = dblTDSPayableAc         'TdsPaymentAc
                    .CrDr = TransactionNatureEnum.DebitByBCPO
                    .Particulars = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0194"), pPartyAcNo, CStr(pDepositNo))
                    If pCurTDSAmt < 0 Then
                        .CrDr = TransactionNatureEnum.CreditByBCP
                        .Particulars = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0194"), pPartyAcNo, CStr(pDepositNo))
                    End If
                    .Amount = Math.Abs(pCurTDSAmt)
                    .TrnDate = pWorkingDate
                    .ValueDate = pWorkingDate
                    .TrnType = TransactionTypeEnum.CASH
                    .VoucherTakenFrom = ModuleTypesEnum.TDB
                    .VoucherType = VoucherTypesEnum.TDSDiffVch
                    .BranchCode = Me.BranchCode
                    ' The supervisor and operator come from this object's loaded properties.
                    .Supervisor = Me.Supervisor
                    .OperatorID = Me.Operator_Renamed
                    .AuthorisationTime = Now
                    .Authorised = 1
                    .SystemGenerated = 1
                    .DenominationFlag = 1
                    .TrnProcessType = TransProcessEnum.AutomaticTransaction '5

                    If .IsValid Then
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            ' The first leg's ScrollID links the second leg.
                            auto = .ScrollID
                        Else
                            blnPostSuccess = False
                            GoTo ProcExit
                        End If
                    Else
                        blnPostSuccess = False
                    End If
                End With
                'Posting into Daily Voucher
                If Not blnPostSuccess Then
                    GoTo ProcExit
                End If
                With DailyTrans
                    ' The second leg always goes to the party deposit, whereas PostDlyVchForTDSAdd
                    ' can choose an interest or overdue GL.
                    .AcNo = pPartyAcNo
                    .DepositNumber = pDepositNo
                    .CrDr = TransactionNatureEnum.CreditByBCP
                    .Particulars = "TDS Diff Voucher against  " & dblTDSPayableAc      'TdsPaymentAc
                    If pCurTDSAmt < 0 Then
                        .CrDr = TransactionNatureEnum.DebitByBCPO
                    End If
                    .ScrollID = auto
                    .Amount = Math.Abs(pCurTDSAmt)
                    .TrnDate = pWorkingDate
                    .ValueDate = pWorkingDate
                    .TrnType = TransactionTypeEnum.CASH
                    .VoucherTakenFrom = ModuleTypesEnum.TDB
                    .VoucherType = VoucherTypesEnum.TDSDiffVch
                    .BranchCode = Me.BranchCode
                    .Supervisor = Me.Supervisor
                    .EntryTime = TimeOfDay
                    .AuthorisationTime = Now
                    .Authorised = 1
                    .SystemGenerated = 1
                    .DenominationFlag = 1
                    .TrnProcessType = TransProcessEnum.AutomaticTransaction '5

                    If .IsValid Then
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            auto = .ScrollID
                        Else
                            blnPostSuccess = False
                            GoTo ProcExit
                        End If
                    Else
                        blnPostSuccess = False
                    End If
                End With
            End If
ProcExit:
            ' A failed IsValid on either leg leaves the result False, and a failure on the first
            ' leg stops before the second.
            PostDlyDiffEntriesForTDSMod = blnPostSuccess

        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objAcTypes = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Adds signed differences to the deposit master for Me.AcNo and Me.DepositNumber: the TDS
    ''' difference goes to YearlyTax, CummulativeTax and TDSReceived, the maturity difference to
    ''' TdsMaturity, and TDS is set to 1. Example: a difference of -100 lowers each of the three
    ''' totals by 100. There is no financial-year test and no floor at 0, unlike
    ''' PostReversalAcEntry. A missing deposit leaves everything unchanged.
    ''' </summary>
    Private Function UpdateDepMastDiffAmt(ByVal pTDSDiffAmt As Decimal, ByVal pTDSMatDiffAmt As Decimal) As Boolean
        Const pModule As String = "UpdateDepMastDiffAmt"
        Dim objDepositMast As bDepositMaster
        Try
            objDepositMast = New bDepositMaster
            With objDepositMast
                If .GetRecord(Me.AcNo, Me.DepositNumber) Then
                    .YearlyTax = .YearlyTax + pTDSDiffAmt
                    .CummulativeTax = .CummulativeTax + pTDSDiffAmt
                    .TDSReceived = .TDSReceived + pTDSDiffAmt
                    .TdsMaturity = .TdsMaturity + pTDSMatDiffAmt
                    .TDS = 1
                    .InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, pModule, g_modName)
        Finally
            objDepositMast = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the financial year number: January to March belong to the current calendar year, and
    ''' April to December to the next. Example: a working date in month 3 of year Y gives Y, and one
    ''' in month 4 gives Y+1. Callers build the window from 1 April of the result minus one to 31
    ''' March of the result. The method also refreshes WorkingDate from BranchCode.
    ''' </summary>
    Public Function GetFinancialYear() As Integer
        Dim pFinYear As Integer
        WorkingDate = FetchWorkingDate(mvarBranchCode)

        Select Case Month(WorkingDate)
            Case 1, 2, 3
                pFinYear = Year(WorkingDate)
            Case Else
                pFinYear = Year(WorkingDate) + 1
        End Select
        GetFinancialYear = pFinYear
    End Function


End Class
