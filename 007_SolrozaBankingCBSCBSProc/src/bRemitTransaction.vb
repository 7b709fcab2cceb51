' Keeps one remittance transaction record as properties over private backing fields, and copies
' the first row of the rsMain table into them through FillProperties. After that copy, a NULL
' column leaves 0 or an empty string, except the two dates, which keep DBNull.Value. rsMain must
' hold at least one row before FillProperties runs, and any failure during the copy is rethrown
' through LANVOVEXError. Option Strict Off lets the Object values from IIf and the enum-typed
' DDBCType property narrow implicitly to Short, Integer, Double and Decimal.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bRemitTransaction
    Inherits BusinessCommon

    ''' <summary>
    ''' Backing fields for the public properties below. After FillProperties, a zero or empty value
    ''' here can mean either a stored zero or a NULL column, because both end up the same.
    ''' </summary>
    Private mvarBranchCode As Integer
    Private mvarInstrumentAlpha As String
    Private mvarInstrumentNumber As Integer
    ''' <summary>
    ''' Typed Object rather than Date so it can hold DBNull.Value when the column is NULL, and
    ''' mvarTrnDate does the same. Callers must test with IsDBNull before treating either one as a
    ''' Date.
    ''' </summary>
    Private mvarInstrumentDate As Object
    ''' <summary>
    ''' Exposed as InstrumentStatus and loaded from the instrumentstatus column.
    ''' </summary>
    Private mvarIndicator As Short
    Private mvarBatchNo As Integer
    Private mvarTrnType As Short
    Private mvarDDBC As String
    ''' <summary>
    ''' Draft codes and the account numbers in mvarDebitAcno and mvarDDAcNo are held as Double. A
    ''' Double stores whole numbers exactly only up to 2^53 (9,007,199,254,740,992), so larger codes
    ''' lose digits.
    ''' </summary>
    Private mvarDraftCode As Double
    Private mvarNewDraftCode As Double
    Private mvarDraftCodeDesc As String
    Private mvarCrossing As Short
    Private mvarSign1 As String
    Private mvarSign2 As String
    Private mvarDrSchNo As String
    Private mvarCrSchNo As String
    Private mvarChargeAmount As Decimal
    Private mvarChargeDebitBy As Short
    Private mvarDebitAcno As Double
    Private mvarTokenNo As String
    Private mvarNoOfPages As Short
    Private mvarParticulars As String
    Private mvarTrnDate As Object
    Private mvarFromTable As String
    Private mvarAmount As Decimal
    ''' <summary>
    ''' Exposed as OperatorID, and FillProperties loads it from the column named Operator.
    ''' </summary>
    Private mvarOpr As Integer
    Private mvarSpr As Integer
    ''' <summary>
    ''' OperationType, RejectEntry, DDBCType, Favouring and mvarDDAcNo are not read from rsMain by
    ''' FillProperties, so they keep whatever the caller last set.
    ''' </summary>
    Private mvarOprType As RemitTransOperationType
    Private mvarDDAcNo As Double
    Private mvarFavouring As String
    Private mvarIsCancelAuthorised As Short
    Private mvarIsRevalidationAuthorised As Short
    Private mvarIsDuplicateAuthorised As Short
    Private mvarIsLostAuthorised As Short
    ''' <summary>
    ''' Declared as Short, so a stored LostBranchCode above 32767 overflows during the conversion in
    ''' FillProperties, and the whole load fails.
    ''' </summary>
    Private mvarLostBranchCode As Short
    ''' <summary>
    ''' Backs DDBCType, whose property type is RemittanceParam rather than Short.
    ''' </summary>
    Private mvarDDBCType As Short


    ''' <summary>
    ''' The BC and DD revalue names below both equal 2, and the rel and DD cancel names both equal
    ''' 1. Comparing TrnType against either name of a pair therefore gives the same result.
    ''' </summary>
    Private Const vcYesFlag As Short = 1
    Private Const vcTrnTypeBCReValue As Short = 2
    Private Const vcTrnTyperel As Short = 1
    Private Const vcTrnTypeDDReValue As Short = 2
    Private Const vcTrnTypeDDCancel As Short = 1


    Private mvarRejectEntry As Boolean
    Public Property OperationType() As RemitTransOperationType
        Get
            OperationType = mvarOprType
        End Get

        Set(ByVal Value As RemitTransOperationType)
            mvarOprType = Value
        End Set
    End Property

    Public Property RejectEntry() As Boolean
        Get
            RejectEntry = mvarRejectEntry
        End Get

        Set(ByVal Value As Boolean)
            mvarRejectEntry = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter and setter convert between RemittanceParam and the Short field implicitly, which
    ''' compiles only because Option Strict is Off. A RemittanceParam value outside the Short range
    ''' would overflow on assignment.
    ''' </summary>
    Public Property DDBCType() As RemittanceParam
        Get
            DDBCType = mvarDDBCType
        End Get

        Set(ByVal Value As RemittanceParam)
            mvarDDBCType = Value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get

        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    Public Property InstrumentAlpha() As String
        Get
            ' Concatenating with an empty string turns an unset (Nothing) field into "", so this
            ' getter never returns Nothing. The other string properties return Nothing until they
            ' are set.
            InstrumentAlpha = mvarInstrumentAlpha & ""
        End Get

        Set(ByVal Value As String)
            mvarInstrumentAlpha = Value
        End Set
    End Property
    Public Property InstrumentNumber() As Integer
        Get
            InstrumentNumber = mvarInstrumentNumber
        End Get

        Set(ByVal Value As Integer)
            mvarInstrumentNumber = Value
        End Set
    End Property
    Public Property InstrumentDate() As Object
        Get
            InstrumentDate = mvarInstrumentDate
        End Get

        Set(ByVal Value As Object)
            mvarInstrumentDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes mvarIndicator, so the property name and the field name differ.
    ''' </summary>
    Public Property InstrumentStatus() As Short
        Get
            InstrumentStatus = mvarIndicator
        End Get

        Set(ByVal Value As Short)
            mvarIndicator = Value
        End Set
    End Property
    Public Property BatchNo() As Integer
        Get
            BatchNo = mvarBatchNo
        End Get

        Set(ByVal Value As Integer)
            mvarBatchNo = Value
        End Set
    End Property
    Public Property TrnType() As Short
        Get
            TrnType = mvarTrnType
        End Get

        Set(ByVal Value As Short)
            mvarTrnType = Value
        End Set
    End Property
    Public Property DDBC() As String
        Get
            DDBC = mvarDDBC
        End Get

        Set(ByVal Value As String)
            mvarDDBC = Value
        End Set
    End Property
    Public Property DraftCode() As Double
        Get
            DraftCode = mvarDraftCode
        End Get

        Set(ByVal Value As Double)
            mvarDraftCode = Value
        End Set
    End Property
    Public Property NewDraftCode() As Double
        Get
            NewDraftCode = mvarNewDraftCode
        End Get

        Set(ByVal Value As Double)
            mvarNewDraftCode = Value
        End Set
    End Property
    Public Property DraftCodeDesc() As String
        Get
            DraftCodeDesc = mvarDraftCodeDesc
        End Get

        Set(ByVal Value As String)
            mvarDraftCodeDesc = Value
        End Set
    End Property
    Public Property Crossing() As Short
        Get
            Crossing = mvarCrossing
        End Get

        Set(ByVal Value As Short)
            mvarCrossing = Value
        End Set
    End Property
    Public Property Sign1() As String
        Get
            Sign1 = mvarSign1
        End Get

        Set(ByVal Value As String)
            mvarSign1 = Value
        End Set
    End Property
    Public Property Sign2() As String
        Get
            Sign2 = mvarSign2
        End Get

        Set(ByVal Value As String)
            mvarSign2 = Value
        End Set
    End Property
    Public Property DrSchNo() As String
        Get
            DrSchNo = mvarDrSchNo
        End Get

        Set(ByVal Value As String)
            mvarDrSchNo = Value
        End Set
    End Property
    Public Property CrSchNo() As String
        Get
            CrSchNo = mvarCrSchNo
        End Get

        Set(ByVal Value As String)
            mvarCrSchNo = Value
        End Set
    End Property
    Public Property ChargeAmount() As Decimal
        Get
            ChargeAmount = mvarChargeAmount
        End Get

        Set(ByVal Value As Decimal)
            mvarChargeAmount = Value
        End Set
    End Property
    Public Property ChargeDebitBy() As Short
        Get
            ChargeDebitBy = mvarChargeDebitBy
        End Get

        Set(ByVal Value As Short)
            mvarChargeDebitBy = Value
        End Set
    End Property
    Public Property DebitAcno() As Double
        Get
            DebitAcno = mvarDebitAcno
        End Get

        Set(ByVal Value As Double)
            mvarDebitAcno = Value
        End Set
    End Property
    Public Property TokenNo() As String
        Get
            TokenNo = mvarTokenNo
        End Get

        Set(ByVal Value As String)
            mvarTokenNo = Value
        End Set
    End Property
    Public Property NoOfPages() As Short
        Get
            NoOfPages = mvarNoOfPages
        End Get

        Set(ByVal Value As Short)
            mvarNoOfPages = Value
        End Set
    End Property
    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get

        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get

        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property
    Public Property FromTable() As String
        Get
            FromTable = mvarFromTable
        End Get

        Set(ByVal Value As String)
            mvarFromTable = Value
        End Set
    End Property
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get

        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes mvarOpr, which FillProperties fills from the Operator column.
    ''' </summary>
    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOpr
        End Get

        Set(ByVal Value As Integer)
            mvarOpr = Value
        End Set
    End Property
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSpr
        End Get

        Set(ByVal Value As Integer)
            mvarSpr = Value
        End Set
    End Property
    Public Property Favouring() As String
        Get
            Favouring = mvarFavouring
        End Get

        Set(ByVal Value As String)
            mvarFavouring = Value
        End Set
    End Property
    Public Property IsCancelAuthorised() As Short
        Get
            IsCancelAuthorised = mvarIsCancelAuthorised
        End Get

        Set(ByVal Value As Short)
            mvarIsCancelAuthorised = Value
        End Set
    End Property
    Public Property IsDuplicateAuthorised() As Short
        Get
            IsDuplicateAuthorised = mvarIsDuplicateAuthorised
        End Get

        Set(ByVal Value As Short)
            mvarIsDuplicateAuthorised = Value
        End Set
    End Property
    Public Property IsLostAuthorised() As Short
        Get
            IsLostAuthorised = mvarIsLostAuthorised
        End Get

        Set(ByVal Value As Short)
            mvarIsLostAuthorised = Value
        End Set
    End Property
    Public Property IsRevalidationAuthorised() As Short
        Get
            IsRevalidationAuthorised = mvarIsRevalidationAuthorised
        End Get

        Set(ByVal Value As Short)
            mvarIsRevalidationAuthorised = Value
        End Set
    End Property
    Public Property LostBranchCode() As Short
        Get
            LostBranchCode = mvarLostBranchCode
        End Get

        Set(ByVal Value As Short)
            mvarLostBranchCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Loaded with the rest of the record from the SysCalculatedCharges, SysPattern and
    ''' SysSubPattern columns, where NULL becomes 0 or "".
    ''' </summary>
    Private mvarSysCalculatedCharges As Decimal
    Private mvarSysSubPattern As String
    Private mvarSysPattern As String
    Public Property SysCalculatedCharges() As Decimal
        Get
            SysCalculatedCharges = mvarSysCalculatedCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarSysCalculatedCharges = Value
        End Set
    End Property

    Public Property SysPattern() As String
        Get
            SysPattern = mvarSysPattern
        End Get
        Set(ByVal Value As String)
            mvarSysPattern = Value
        End Set
    End Property
    Public Property SysSubPattern() As String
        Get
            SysSubPattern = mvarSysSubPattern
        End Get
        Set(ByVal Value As String)
            mvarSysSubPattern = Value
        End Set
    End Property
    Private strVoucherStr As String

    Public ErrorStr As String
    Public mChargesCal As bChargeCalc
    Private vWorkingDate As Date
    ''' <summary>
    ''' Source table for FillProperties, which reads only Rows(0) and ignores any further rows. It
    ''' has to be loaded with the wanted record before that call.
    ''' </summary>
    Private rsMain As DataTable '/// Main Recordset
    ''' <summary>
    ''' Holds the row last read by FillProperties and stays set after the method returns.
    ''' </summary>
    Private dr As DataRow
    Public CalculatedServiceTaxComm As Decimal
    Public CalcServiceTaxCommInfo As String
    Public CalcServiceTaxVchInfo As String

    Private mvarCurrencyCode As String
    Private mvarCurrencyRate As Decimal
    Private mvarCurrencyAmount As Decimal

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

    Private mvarCashierAuto As Integer

    Public Property CashierAuto() As Integer
        Get
            CashierAuto = mvarCashierAuto
        End Get
        Set(ByVal Value As Integer)
            mvarCashierAuto = Value
        End Set
    End Property
    Public CashierTrn As bCashierTransactions
    Public blnUpdateCashier As Boolean
    ''' <summary>
    ''' Copies Rows(0) of rsMain into the properties one column at a time. IIf evaluates both
    ''' arguments and returns Object, and the chosen value is then narrowed to each property's type
    ''' on assignment. For example, a Crossing value of 40000 raises OverflowException, because
    ''' Crossing is a Short.
    ''' </summary>
    Private Sub FillProperties()

        Try
            ' Rows(0) throws when rsMain is empty, and the access throws when rsMain is Nothing.
            ' Both cases reach the Catch, so a missing record surfaces as an exception rather than
            ' as default values.
            dr = rsMain.Rows(0)
            LostBranchCode = IIf(IsDBNull(dr("LostBranchCode")) = True, 0, dr("LostBranchCode"))
            BranchCode = IIf(IsDBNull(dr("BranchCode")) = True, 0, dr("BranchCode"))
            InstrumentAlpha = IIf(IsDBNull(dr("InstrumentAlpha")) = True, "", dr("InstrumentAlpha"))
            InstrumentNumber = IIf(IsDBNull(dr("InstrumentNumber")) = True, 0, dr("InstrumentNumber"))
            ' A NULL InstrumentDate stays DBNull.Value instead of taking a default Date. TrnDate
            ' is handled the same way further down.
            InstrumentDate = IIf(IsDBNull(dr("InstrumentDate")) = True, System.DBNull.Value, dr("InstrumentDate"))
            ' DataRow looks up column names case-insensitively when only one column matches, so
            ' the lowercase instrumentstatus and noofpages still find their columns.
            InstrumentStatus = IIf(IsDBNull(dr("instrumentstatus")) = True, 0, dr("instrumentstatus"))
            NoOfPages = IIf(IsDBNull(dr("noofpages")) = True, 0, dr("noofpages"))
            BatchNo = IIf(IsDBNull(dr("BatchNo")) = True, 0, dr("BatchNo"))
            TrnType = IIf(IsDBNull(dr("TrnType")) = True, 0, dr("TrnType"))
            DDBC = IIf(IsDBNull(dr("DDBC")) = True, "", dr("DDBC"))
            DraftCode = IIf(IsDBNull(dr("DraftCode")) = True, 0, dr("DraftCode"))
            NewDraftCode = IIf(IsDBNull(dr("NewDraftCode")) = True, 0, dr("NewDraftCode"))
            DraftCodeDesc = IIf(IsDBNull(dr("DraftCodeDesc")) = True, "", dr("DraftCodeDesc"))
            Crossing = IIf(IsDBNull(dr("Crossing")) = True, 0, dr("Crossing"))
            Sign1 = IIf(IsDBNull(dr("Sign1")) = True, "", dr("Sign1"))
            Sign2 = IIf(IsDBNull(dr("Sign2")) = True, "", dr("Sign2"))
            DrSchNo = IIf(IsDBNull(dr("DrSchNo")) = True, "", dr("DrSchNo"))
            CrSchNo = IIf(IsDBNull(dr("CrSchNo")) = True, "", dr("CrSchNo"))
            ' A NULL ChargeAmount gives 0, the same as a stored charge of zero, so the two cases
            ' cannot be told apart afterwards.
            ChargeAmount = IIf(IsDBNull(dr("ChargeAmount")) = True, 0, dr("ChargeAmount"))
            ChargeDebitBy = IIf(IsDBNull(dr("ChargeDebitBy")) = True, 0, dr("ChargeDebitBy"))
            DebitAcno = IIf(IsDBNull(dr("DebitAcno")) = True, 0, dr("DebitAcno"))
            TokenNo = IIf(IsDBNull(dr("TokenNo")) = True, "", dr("TokenNo"))
            Particulars = IIf(IsDBNull(dr("Particulars")) = True, "", dr("Particulars"))
            TrnDate = IIf(IsDBNull(dr("TrnDate")) = True, DBNull.Value, dr("TrnDate"))
            FromTable = IIf(IsDBNull(dr("FromTable")) = True, "", dr("FromTable"))
            Amount = IIf(IsDBNull(dr("Amount")) = True, 0, dr("Amount"))
            ' OperatorID is filled from the Operator column, not from a column named OperatorID.
            OperatorID = IIf(IsDBNull(dr("Operator")) = True, 0, dr("Operator"))
            Supervisor = IIf(IsDBNull(dr("Supervisor")) = True, 0, dr("Supervisor"))
            IsCancelAuthorised = IIf(IsDBNull(dr("IsCancelAuthorised")) = True, 0, dr("IsCancelAuthorised"))
            IsRevalidationAuthorised = IIf(IsDBNull(dr("IsRevalidationAuthorised")) = True, 0, dr("IsRevalidationAuthorised"))
            IsDuplicateAuthorised = IIf(IsDBNull(dr("IsDuplicateAuthorised")) = True, 0, dr("IsDuplicateAuthorised"))
            IsLostAuthorised = IIf(IsDBNull(dr("IsLostAuthorised")) = True, 0, dr("IsLostAuthorised"))
            SysCalculatedCharges = IIf(IsDBNull(dr("SysCalculatedCharges")) = True, 0, dr("SysCalculatedCharges"))
            SysPattern = IIf(IsDBNull(dr("SysPattern")) = True, "", dr("SysPattern"))
            SysSubPattern = IIf(IsDBNull(dr("SysSubPattern")) = True, "", dr("SysSubPattern"))
            ' The currency values and CashierAuto are written to their backing fields directly.
            ' Because the setters above only store the value, this has the same effect as
            ' assigning the properties.
            mvarCurrencyCode = IIf(IsDBNull(dr("CurrencyCode")) = True, "", dr("CurrencyCode"))
            mvarCurrencyRate = IIf(IsDBNull(dr("CurrencyRate")) = True, 0, dr("CurrencyRate"))
            mvarCurrencyAmount = IIf(IsDBNull(dr("CurrencyAmount")) = True, 0, dr("CurrencyAmount"))
            mvarCashierAuto = IIf(IsDBNull(dr("CashierAuto")) = True, 0, dr("CashierAuto"))
        Catch ex As Exception
            ' Any failure in the copy, such as an empty table, a missing column or an overflow, is
            ' wrapped by LANVOVEXError under the label GetRecord with gModuleName and then
            ' rethrown. Properties assigned before the failing column already hold this row's
            ' values, while the rest keep their earlier values.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try


    End Sub

End Class
