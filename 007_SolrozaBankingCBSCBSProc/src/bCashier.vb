' Manages the cashier balance record for one branch, cashier code and currency, held as a single
' working row in the DataTable rsMain. GetRecordByCurrCode loads that row and FillProperties
' copies its columns into the properties. FillRs copies the properties back, and
' InsertUpdateRecord hands the table to dCashier to store. IsValidCashier runs an ordered chain of
' checks for the current user and terminal, creating the cashier record when it is missing, and on
' success leaves cashier number, type, limits and teller GL account details in public fields. Each
' failed check appends a message ending in "|" to ErrorStr and returns False; unexpected
' exceptions are rethrown through LANVOVEXError.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bCashier
    Inherits BusinessCommon
    ''' <summary>
    ''' CrDr, VchTp, AcName and AcBaseTp back public properties only; FillProperties and FillRs
    ''' never read or write them, so they keep whatever a caller assigns.
    ''' </summary>
    Private mvarCrDr As Short 'local copy
    Private mvarVchTp As Short 'local copy
    Private mvarAcName As String 'local copy
    ''' <summary>
    ''' From here the fields mirror rsMain columns of the same stem: FillProperties loads them from
    ''' Rows(0) and FillRs writes them back.
    ''' </summary>
    Private mvarBranchCode As Integer 'local copy
    Private mvarCode As Short 'local copy
    ''' <summary>
    ''' Typed Object so it can hold either DBNull.Value, when the column is null, or the date that
    ''' InsertUpdateRecord takes from FetchWorkingDate.
    ''' </summary>
    Private mvarBalanceDate As Object 'local copy
    Private mvarOpeningBalance As Decimal 'local copy
    ''' <summary>
    ''' Receipt and Payment are Integer while Credit and Debit are Decimal; FillRs stores a zero
    ''' Receipt or Payment as a null column, but always writes Credit and Debit as they are.
    ''' </summary>
    Private mvarReceipt As Integer 'local copy
    Private mvarCredit As Decimal 'local copy
    Private mvarPayment As Integer 'local copy
    Private mvarDebit As Decimal 'local copy
    Private mvarClosingBalance As Decimal 'local copy
    ''' <summary>
    ''' Integer count columns: a null column loads as 0 and a 0 is stored back as null, so an empty
    ''' column survives a load-and-save round trip unchanged.
    ''' </summary>
    Private mvarC10000 As Integer
    Private mvarC5000 As Integer
    Private mvarC2000 As Integer
    Private mvarC1000 As Integer 'local copy
    Private mvarC500 As Integer 'local copy
    Private mvarC200 As Integer
    Private mvarC100 As Integer 'local copy
    Private mvarC50 As Integer 'local copy
    Private mvarC25 As Integer
    Private mvarC20 As Integer 'local copy
    Private mvarC10 As Integer 'local copy
    Private mvarC5 As Integer 'local copy
    Private mvarC2 As Integer 'local copy
    Private mvarC1 As Integer 'local copy
    Private mvarCoins As Decimal 'local copy
    ''' <summary>
    ''' The P-prefixed balances are always written as they are, while the P-prefixed counts follow
    ''' the same zero-to-null rule as the C-prefixed ones.
    ''' </summary>
    Private mvarPOpeningBalance As Decimal 'local copy
    Private mvarPClosingBalance As Decimal 'local copy
    ''' <summary>
    ''' Like mvarBalanceDate, holds DBNull.Value or a date, and is set to the working date together
    ''' with it when a new row is inserted.
    ''' </summary>
    Private mvarPDate As Object 'local copy
    Private mvarP10000 As Integer
    Private mvarP5000 As Integer
    Private mvarP2000 As Integer
    Private mvarP1000 As Integer 'local copy
    Private mvarP500 As Integer 'local copy
    Private mvarP200 As Integer
    Private mvarP100 As Integer 'local copy
    Private mvarP50 As Integer 'local copy
    Private mvarP25 As Integer
    Private mvarP20 As Integer 'local copy
    Private mvarP10 As Integer 'local copy
    Private mvarP5 As Integer 'local copy
    Private mvarP2 As Integer 'local copy
    Private mvarP1 As Integer 'local copy
    Private mvarPcoins As Decimal 'local copy
    Private mvarC250 As Integer
    Private mvarCoin1 As Integer
    Private mvarCoin2 As Integer
    Private mvarCoin5 As Integer
    Private mvarCoin10 As Integer
    Private mvarP250 As Integer
    Private mvarPCoin1 As Integer
    Private mvarPCoin2 As Integer
    Private mvarPCoin3 As Integer
    Private mvarPCoin5 As Integer
    Private mvarPCoin10 As Integer
    ''' <summary>
    ''' Set only inside IsValidCashier, from the user record, after being reset to 0 at the start of
    ''' each call; a failed call leaves 0 or the value reached before the failing check.
    ''' </summary>
    Private mvarTCashierType As Short
    Private mvarTCashierNo As Integer
    Private mvarAcBaseTp As Short 'local copy
    ''' <summary>
    ''' Passed by IsValidCashier to dBranchMaster.GetRecordForCashier together with intCashierOption
    ''' and TLevel.
    ''' </summary>
    Public TellerLimit As Decimal
    ''' <summary>
    ''' Collects validation messages, each ending in "|", so several messages can be split by the
    ''' caller; IsValidCashier clears it at the start.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Must be set before IsValidCashier; it selects the teller account, the user record and the
    ''' passing-level limits, and GetRecordByCurrCode checks it for a value above 0.
    ''' </summary>
    Public UserId As Integer
    ''' <summary>
    ''' Compared with CashierWindowEnumClass values; it is read in IsValidCashier right after
    ''' GetRecordForCashier and also set by LiveCashierWindow.
    ''' </summary>
    Private intCashierOption As Short
    ''' <summary>
    ''' Both cash limits are loaded by IsValidCashier from dPassingLevel for UserId at the branch's
    ''' TLevel, and only once the earlier checks have passed.
    ''' </summary>
    Public DebitCashLimit As Decimal
    Public CreditCashLimit As Decimal
    ''' <summary>
    ''' TellerGLBalance and strTellerGLAcName are both passed to dUsers.GetTellerGlBalance for the
    ''' teller GL account number.
    ''' </summary>
    Public TellerGLBalance As Decimal
    Public TellerGLAcName As Decimal
    Public strTellerGLAcName As String
    Public TellerCurrency As String
    ''' <summary>
    ''' 0 skips the pointer-account checks. 1 requires the pointer account's AccountNature to lie in
    ''' 12 to 21. 2 requires the same range plus a nonzero contra account, and copies that contra
    ''' account into the PointerGty fields.
    ''' </summary>
    Public PointerOption As Integer
    ''' <summary>
    ''' Checked for a value above 0 in both the cash-in-transit and the pointer-option checks; the
    ''' account name and alpha code are copied back from the loaded account.
    ''' </summary>
    Public PointerAcno As Double
    Public PointerAcName As String
    Public PointerAcAlpha As String
    Public PointerGtyAcno As Double
    Public PointerGtyAcName As String
    Public PointerGtyAcAlpha As String

    ''' <summary>
    ''' When True and PointerAcno is above 0, IsValidCashier requires the pointer account to have
    ''' AcType 1 and AccountNature 35, and takes TellerCurrency from it.
    ''' </summary>
    Public IsCashInTransit As Boolean
    ''' <summary>
    ''' Copied from the teller account's TellerGLAcNo when IsValidCashier accepts one of the options
    ''' that need a teller GL account.
    ''' </summary>
    Public TellerGLAcno As Double

    ''' <summary>
    ''' Filled only under PointerOption 2, from the pointer account's OperatedByBranchCode.
    ''' </summary>
    Private mvarAcOprBranchCode As Long
    Private mvarCurrencyCode As String

    ''' <summary>
    ''' Working table whose first row every fill method uses; GetRecordByCurrCode replaces it
    ''' entirely, so FillProperties and FillRs need at least one row and every named column.
    ''' </summary>
    Private rsMain As New DataTable
    ''' <summary>
    ''' Passed to LANVOVEXError as the module name so a wrapped exception carries its origin.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bCashier"

    ''' <summary>
    ''' Assigned by FillProperties and by IsValidCashier before it creates a missing record; always
    ''' written by FillRs.
    ''' </summary>
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Cashier number; IsValidCashier sets it from the user's code before creating a record, and
    ''' InsertHeadCashier sets its field to consecutive head cashier codes.
    ''' </summary>
    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property
    ''' <summary>
    ''' When it is Nothing, FillRs writes DBNull; a DBNull value already loaded from the row is not
    ''' Nothing and is written back unchanged.
    ''' </summary>
    Public Property BalanceDate() As Object
        Get
            BalanceDate = mvarBalanceDate
        End Get
        Set(ByVal Value As Object)
            mvarBalanceDate = Value
        End Set
    End Property
    Public Property OpeningBalance() As Decimal
        Get
            OpeningBalance = mvarOpeningBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarOpeningBalance = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored as a null column when 0, so a record cannot tell a zero receipt from a missing one.
    ''' </summary>
    Public Property Receipt() As Integer
        Get
            Receipt = mvarReceipt
        End Get
        Set(ByVal Value As Integer)
            mvarReceipt = Value
        End Set
    End Property
    Public Property Credit() As Decimal
        Get
            Credit = mvarCredit
        End Get
        Set(ByVal Value As Decimal)
            mvarCredit = Value
        End Set
    End Property
    Public Property Payment() As Integer
        Get
            Payment = mvarPayment
        End Get
        Set(ByVal Value As Integer)
            mvarPayment = Value
        End Set
    End Property
    Public Property Debit() As Decimal
        Get
            Debit = mvarDebit
        End Get
        Set(ByVal Value As Decimal)
            mvarDebit = Value
        End Set
    End Property
    ''' <summary>
    ''' Written by FillRs as it is, including zero, unlike the count columns.
    ''' </summary>
    Public Property ClosingBalance() As Decimal
        Get
            ClosingBalance = mvarClosingBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarClosingBalance = Value
        End Set
    End Property
    Public Property C1000() As Integer
        Get
            C1000 = mvarC1000
        End Get
        Set(ByVal Value As Integer)
            mvarC1000 = Value
        End Set
    End Property
    Public Property C500() As Integer
        Get
            C500 = mvarC500
        End Get
        Set(ByVal Value As Integer)
            mvarC500 = Value
        End Set
    End Property
    Public Property C100() As Integer
        Get
            C100 = mvarC100
        End Get
        Set(ByVal Value As Integer)
            mvarC100 = Value
        End Set
    End Property
    Public Property C50() As Integer
        Get
            C50 = mvarC50
        End Get
        Set(ByVal Value As Integer)
            mvarC50 = Value
        End Set
    End Property
    Public Property C20() As Integer
        Get
            C20 = mvarC20
        End Get
        Set(ByVal Value As Integer)
            mvarC20 = Value
        End Set
    End Property
    Public Property C10() As Integer
        Get
            C10 = mvarC10
        End Get
        Set(ByVal Value As Integer)
            mvarC10 = Value
        End Set
    End Property
    Public Property C5() As Integer
        Get
            C5 = mvarC5
        End Get
        Set(ByVal Value As Integer)
            mvarC5 = Value
        End Set
    End Property
    Public Property C2() As Integer
        Get
            C2 = mvarC2
        End Get
        Set(ByVal Value As Integer)
            mvarC2 = Value
        End Set
    End Property
    Public Property C1() As Integer
        Get
            C1 = mvarC1
        End Get
        Set(ByVal Value As Integer)
            mvarC1 = Value
        End Set
    End Property
    ''' <summary>
    ''' Decimal total, unlike the Integer counts, but still stored as null when it is zero.
    ''' </summary>
    Public Property Coins() As Decimal
        Get
            Coins = mvarCoins
        End Get
        Set(ByVal Value As Decimal)
            mvarCoins = Value
        End Set
    End Property
    ''' <summary>
    ''' Written unconditionally by FillRs, so a zero stays 0 in the row instead of becoming null.
    ''' </summary>
    Public Property POpeningBalance() As Decimal
        Get
            POpeningBalance = mvarPOpeningBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarPOpeningBalance = Value
        End Set
    End Property
    Public Property PClosingBalance() As Decimal
        Get
            PClosingBalance = mvarPClosingBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarPClosingBalance = Value
        End Set
    End Property
    ''' <summary>
    ''' Same Nothing-to-DBNull handling as BalanceDate, and set from the working date together with
    ''' it on insert.
    ''' </summary>
    Public Property PDate() As Object
        Get
            PDate = mvarPDate
        End Get
        Set(ByVal Value As Object)
            mvarPDate = Value
        End Set
    End Property
    Public Property P1000() As Integer
        Get
            P1000 = mvarP1000
        End Get
        Set(ByVal Value As Integer)
            mvarP1000 = Value
        End Set
    End Property
    Public Property P500() As Integer
        Get
            P500 = mvarP500
        End Get
        Set(ByVal Value As Integer)
            mvarP500 = Value
        End Set
    End Property
    Public Property P100() As Integer
        Get
            P100 = mvarP100
        End Get
        Set(ByVal Value As Integer)
            mvarP100 = Value
        End Set
    End Property
    Public Property P50() As Integer
        Get
            P50 = mvarP50
        End Get
        Set(ByVal Value As Integer)
            mvarP50 = Value
        End Set
    End Property
    Public Property P20() As Integer
        Get
            P20 = mvarP20
        End Get
        Set(ByVal Value As Integer)
            mvarP20 = Value
        End Set
    End Property
    Public Property P10() As Integer
        Get
            P10 = mvarP10
        End Get
        Set(ByVal Value As Integer)
            mvarP10 = Value
        End Set
    End Property
    Public Property P5() As Integer
        Get
            P5 = mvarP5
        End Get
        Set(ByVal Value As Integer)
            mvarP5 = Value
        End Set
    End Property
    Public Property P2() As Integer
        Get
            P2 = mvarP2
        End Get
        Set(ByVal Value As Integer)
            mvarP2 = Value
        End Set
    End Property
    Public Property P1() As Integer
        Get
            P1 = mvarP1
        End Get
        Set(ByVal Value As Integer)
            mvarP1 = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by mvarPcoins and mapped to the "Pcoins" column in both directions.
    ''' </summary>
    Public Property pCoins() As Decimal
        Get
            pCoins = mvarPcoins
        End Get
        Set(ByVal Value As Decimal)
            mvarPcoins = Value
        End Set
    End Property
    Public Property C250() As Integer
        Get
            C250 = mvarC250
        End Get
        Set(ByVal Value As Integer)
            mvarC250 = Value
        End Set
    End Property
    Public Property Coin1() As Integer
        Get
            Coin1 = mvarCoin1
        End Get
        Set(ByVal Value As Integer)
            mvarCoin1 = Value
        End Set
    End Property
    Public Property Coin2() As Integer
        Get
            Coin2 = mvarCoin2
        End Get
        Set(ByVal Value As Integer)
            mvarCoin2 = Value
        End Set
    End Property
    Public Property Coin5() As Integer
        Get
            Coin5 = mvarCoin5
        End Get
        Set(ByVal Value As Integer)
            mvarCoin5 = Value
        End Set
    End Property
    Public Property Coin10() As Integer
        Get
            Coin10 = mvarCoin10
        End Get
        Set(ByVal Value As Integer)
            mvarCoin10 = Value
        End Set
    End Property
    Public Property P250() As Integer
        Get
            P250 = mvarP250
        End Get
        Set(ByVal Value As Integer)
            mvarP250 = Value
        End Set
    End Property
    Public Property PCoin1() As Integer
        Get
            PCoin1 = mvarPCoin1
        End Get
        Set(ByVal Value As Integer)
            mvarPCoin1 = Value
        End Set
    End Property
    Public Property PCoin2() As Integer
        Get
            PCoin2 = mvarPCoin2
        End Get
        Set(ByVal Value As Integer)
            mvarPCoin2 = Value
        End Set
    End Property
    Public Property PCoin5() As Integer
        Get
            PCoin5 = mvarPCoin5
        End Get
        Set(ByVal Value As Integer)
            mvarPCoin5 = Value
        End Set
    End Property
    Public Property PCoin10() As Integer
        Get
            PCoin10 = mvarPCoin10
        End Get
        Set(ByVal Value As Integer)
            mvarPCoin10 = Value
        End Set
    End Property
    ''' <summary>
    ''' Kept only in memory; it has no column in rsMain.
    ''' </summary>
    Public Property AccountName() As String
        Get
            AccountName = mvarAcName
        End Get
        Set(ByVal Value As String)
            mvarAcName = Value
        End Set
    End Property
    Public Property VoucherType() As Short
        Get
            VoucherType = mvarVchTp
        End Get
        Set(ByVal Value As Short)
            mvarVchTp = Value
        End Set
    End Property
    Public Property CrDr() As Short
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal Value As Short)
            mvarCrDr = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-only; the Short field is returned as CashierTypeEnum, and only IsValidCashier assigns
    ''' it.
    ''' </summary>
    Public ReadOnly Property TCashierType() As CashierTypeEnum
        Get
            TCashierType = mvarTCashierType
        End Get
    End Property
    ''' <summary>
    ''' Read-only; it holds the user's code, which IsValidCashier also uses as the cashier record
    ''' code.
    ''' </summary>
    Public ReadOnly Property TCashierNumber() As Integer
        Get
            TCashierNumber = mvarTCashierNo
        End Get
    End Property
    Public Property AcBaseTp() As Short
        Get
            AcBaseTp = mvarAcBaseTp
        End Get
        Set(ByVal Value As Short)
            mvarAcBaseTp = Value
        End Set
    End Property
    ''' <summary>
    ''' FillProperties writes the field directly, turning a null column into ""; FillRs turns ""
    ''' back into null.
    ''' </summary>
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property
    Public Property C10000() As Integer
        Get
            C10000 = mvarC10000
        End Get
        Set(ByVal Value As Integer)
            mvarC10000 = Value
        End Set
    End Property
    Public Property C5000() As Integer
        Get
            C5000 = mvarC5000
        End Get
        Set(ByVal Value As Integer)
            mvarC5000 = Value
        End Set
    End Property
    Public Property C2000() As Integer
        Get
            C2000 = mvarC2000
        End Get
        Set(ByVal Value As Integer)
            mvarC2000 = Value
        End Set
    End Property
    Public Property C200() As Integer
        Get
            C200 = mvarC200
        End Get
        Set(ByVal Value As Integer)
            mvarC200 = Value
        End Set
    End Property
    Public Property C25() As Integer
        Get
            C25 = mvarC25
        End Get
        Set(ByVal Value As Integer)
            mvarC25 = Value
        End Set
    End Property
    Public Property P10000() As Integer
        Get
            P10000 = mvarP10000
        End Get
        Set(ByVal Value As Integer)
            mvarP10000 = Value
        End Set
    End Property
    Public Property P5000() As Integer
        Get
            P5000 = mvarP5000
        End Get
        Set(ByVal Value As Integer)
            mvarP5000 = Value
        End Set
    End Property
    Public Property P2000() As Integer
        Get
            P2000 = mvarP2000
        End Get
        Set(ByVal Value As Integer)
            mvarP2000 = Value
        End Set
    End Property
    Public Property P200() As Integer
        Get
            P200 = mvarP200
        End Get
        Set(ByVal Value As Integer)
            mvarP200 = Value
        End Set
    End Property
    Public Property P25() As Integer
        Get
            P25 = mvarP25
        End Get
        Set(ByVal Value As Integer)
            mvarP25 = Value
        End Set
    End Property

    ''' <summary>
    ''' Set from the pointer account's GLPL record when IsValidCashier accepts PointerOption 2.
    ''' </summary>
    Public Property AccountOprBranchCode() As Long
        Get
            AccountOprBranchCode = mvarAcOprBranchCode
        End Get
        Set(ByVal Value As Long)
            mvarAcOprBranchCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies Rows(0) of rsMain into the properties. A null numeric column becomes 0, a null date
    ''' stays DBNull.Value and a null currency becomes "". For example, a null C500 gives C500 = 0,
    ''' and FillRs later writes that 0 back as null. Any missing column makes Item throw, so the
    ''' table must come from dCashier with the full column set.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            ' IIf evaluates both branches, which is harmless here because Item returns DBNull
            ' rather than throwing; under Option Strict Off the Object result converts implicitly
            ' to each property type.
            BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
            Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
            BalanceDate = IIf(IsDBNull(.Rows(0).Item("BalanceDate")), DBNull.Value, .Rows(0).Item("BalanceDate"))
            OpeningBalance = IIf(IsDBNull(.Rows(0).Item("OpeningBalance")), 0, .Rows(0).Item("OpeningBalance"))
            Receipt = IIf(IsDBNull(.Rows(0).Item("Receipt")), 0, .Rows(0).Item("Receipt"))
            Credit = IIf(IsDBNull(.Rows(0).Item("Credit")), 0, .Rows(0).Item("Credit"))
            Payment = IIf(IsDBNull(.Rows(0).Item("Payment")), 0, .Rows(0).Item("Payment"))
            Debit = IIf(IsDBNull(.Rows(0).Item("Debit")), 0, .Rows(0).Item("Debit"))
            ClosingBalance = IIf(IsDBNull(.Rows(0).Item("ClosingBalance")), 0, .Rows(0).Item("ClosingBalance"))
            '10000,5000,2000 added on 15/1/2013 at 11:38
            C10000 = IIf(IsDBNull(.Rows(0).Item("C10000")), 0, .Rows(0).Item("C10000"))
            C5000 = IIf(IsDBNull(.Rows(0).Item("C5000")), 0, .Rows(0).Item("C5000"))
            C2000 = IIf(IsDBNull(.Rows(0).Item("C2000")), 0, .Rows(0).Item("C2000"))
            C1000 = IIf(IsDBNull(.Rows(0).Item("C1000")), 0, .Rows(0).Item("C1000"))
            C500 = IIf(IsDBNull(.Rows(0).Item("C500")), 0, .Rows(0).Item("C500"))
            C200 = IIf(IsDBNull(.Rows(0).Item("C200")), 0, .Rows(0).Item("C200"))
            C100 = IIf(IsDBNull(.Rows(0).Item("C100")), 0, .Rows(0).Item("C100"))
            C50 = IIf(IsDBNull(.Rows(0).Item("C50")), 0, .Rows(0).Item("C50"))
            C25 = IIf(IsDBNull(.Rows(0).Item("C25")), 0, .Rows(0).Item("C25"))
            C20 = IIf(IsDBNull(.Rows(0).Item("C20")), 0, .Rows(0).Item("C20"))
            C10 = IIf(IsDBNull(.Rows(0).Item("C10")), 0, .Rows(0).Item("C10"))
            C5 = IIf(IsDBNull(.Rows(0).Item("C5")), 0, .Rows(0).Item("C5"))
            C2 = IIf(IsDBNull(.Rows(0).Item("C2")), 0, .Rows(0).Item("C2"))
            C1 = IIf(IsDBNull(.Rows(0).Item("C1")), 0, .Rows(0).Item("C1"))
            Coins = IIf(IsDBNull(.Rows(0).Item("Coins")), 0, .Rows(0).Item("Coins"))
            ' Unlike the counts, these balances are written back as they are, so a 0 loaded from
            ' null returns as 0.
            POpeningBalance = IIf(IsDBNull(.Rows(0).Item("POpeningBalance")), 0, .Rows(0).Item("POpeningBalance"))
            PClosingBalance = IIf(IsDBNull(.Rows(0).Item("PClosingBalance")), 0, .Rows(0).Item("PClosingBalance"))
            PDate = IIf(IsDBNull(.Rows(0).Item("PDate")), DBNull.Value, .Rows(0).Item("PDate"))
            'P5000/P10000/P2000 added on 15/1/2013 at 11.40
            P10000 = IIf(IsDBNull(.Rows(0).Item("P10000")), 0, .Rows(0).Item("P10000"))
            P5000 = IIf(IsDBNull(.Rows(0).Item("P5000")), 0, .Rows(0).Item("P5000"))
            P2000 = IIf(IsDBNull(.Rows(0).Item("P2000")), 0, .Rows(0).Item("P2000"))
            P1000 = IIf(IsDBNull(.Rows(0).Item("P1000")), 0, .Rows(0).Item("P1000"))
            P500 = IIf(IsDBNull(.Rows(0).Item("P500")), 0, .Rows(0).Item("P500"))
            P200 = IIf(IsDBNull(.Rows(0).Item("P200")), 0, .Rows(0).Item("P200"))
            P100 = IIf(IsDBNull(.Rows(0).Item("P100")), 0, .Rows(0).Item("P100"))
            P50 = IIf(IsDBNull(.Rows(0).Item("P50")), 0, .Rows(0).Item("P50"))
            P25 = IIf(IsDBNull(.Rows(0).Item("P25")), 0, .Rows(0).Item("P25"))
            P20 = IIf(IsDBNull(.Rows(0).Item("P20")), 0, .Rows(0).Item("P20"))
            P10 = IIf(IsDBNull(.Rows(0).Item("P10")), 0, .Rows(0).Item("P10"))
            P5 = IIf(IsDBNull(.Rows(0).Item("P5")), 0, .Rows(0).Item("P5"))
            P2 = IIf(IsDBNull(.Rows(0).Item("P2")), 0, .Rows(0).Item("P2"))
            P1 = IIf(IsDBNull(.Rows(0).Item("P1")), 0, .Rows(0).Item("P1"))
            pCoins = IIf(IsDBNull(.Rows(0).Item("Pcoins")), 0, .Rows(0).Item("Pcoins"))
            C250 = IIf(IsDBNull(.Rows(0).Item("C250")), 0, .Rows(0).Item("C250"))
            Coin1 = IIf(IsDBNull(.Rows(0).Item("Coin1")), 0, .Rows(0).Item("Coin1"))
            Coin2 = IIf(IsDBNull(.Rows(0).Item("Coin2")), 0, .Rows(0).Item("Coin2"))
            Coin5 = IIf(IsDBNull(.Rows(0).Item("Coin5")), 0, .Rows(0).Item("Coin5"))
            Coin10 = IIf(IsDBNull(.Rows(0).Item("Coin10")), 0, .Rows(0).Item("Coin10"))
            P250 = IIf(IsDBNull(.Rows(0).Item("P250")), 0, .Rows(0).Item("P250"))
            PCoin1 = IIf(IsDBNull(.Rows(0).Item("PCoin1")), 0, .Rows(0).Item("PCoin1"))
            PCoin2 = IIf(IsDBNull(.Rows(0).Item("PCoin2")), 0, .Rows(0).Item("PCoin2"))
            PCoin5 = IIf(IsDBNull(.Rows(0).Item("PCoin5")), 0, .Rows(0).Item("PCoin5"))
            PCoin10 = IIf(IsDBNull(.Rows(0).Item("PCoin10")), 0, .Rows(0).Item("PCoin10"))
            ' Assigns the field rather than the property; both hold the same value, and FillRs
            ' reads the field.
            mvarCurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
        End With
    End Sub
    ''' <summary>
    ''' Inverse of FillProperties, writing the properties into Rows(0). Keys, balances, Credit and
    ''' Debit are written as they are; Receipt, Payment, every count and both coin totals become
    ''' DBNull when they are zero. For example C100 = 3 stores 3, while C100 = 0 stores null.
    ''' Rows(0) must exist, so a record must be loaded or an insert row added first.
    ''' </summary>
    Private Sub FillRs()
        With rsMain.Rows(0)

            .Item("BranchCode") = BranchCode
            .Item("Code") = Code
            ' IsNothing is False for DBNull.Value, so a date loaded as DBNull passes through and
            ' is still stored as null.
            .Item("BalanceDate") = IIf(IsNothing(BalanceDate), DBNull.Value, BalanceDate)
            .Item("OpeningBalance") = OpeningBalance
            .Item("Receipt") = IIf(Receipt = 0, DBNull.Value, Receipt)
            .Item("Credit") = Credit
            .Item("Payment") = IIf(Payment = 0, DBNull.Value, Payment)
            .Item("Debit") = Debit
            .Item("ClosingBalance") = ClosingBalance
            '10000,5000,2000,250 added on 15/1/2013 at 11:43
            .Item("C10000") = IIf(C10000 = 0, DBNull.Value, C10000)
            .Item("C5000") = IIf(C5000 = 0, DBNull.Value, C5000)
            .Item("C2000") = IIf(C2000 = 0, DBNull.Value, C2000)
            .Item("C1000") = IIf(C1000 = 0, DBNull.Value, C1000)
            .Item("C500") = IIf(C500 = 0, DBNull.Value, C500)
            .Item("C200") = IIf(C200 = 0, DBNull.Value, C200)
            .Item("C100") = IIf(C100 = 0, DBNull.Value, C100)
            .Item("C50") = IIf(C50 = 0, DBNull.Value, C50)
            .Item("C25") = IIf(C25 = 0, DBNull.Value, C25)
            .Item("C20") = IIf(C20 = 0, DBNull.Value, C20)
            .Item("C10") = IIf(C10 = 0, DBNull.Value, C10)
            .Item("C5") = IIf(C5 = 0, DBNull.Value, C5)
            .Item("C2") = IIf(C2 = 0, DBNull.Value, C2)
            .Item("C1") = IIf(C1 = 0, DBNull.Value, C1)

            .Item("Coins") = IIf(Coins = 0, DBNull.Value, Coins)
            .Item("POpeningBalance") = POpeningBalance
            .Item("PClosingBalance") = PClosingBalance
            ' Same Nothing check as for BalanceDate.
            .Item("PDate") = IIf(IsNothing(PDate), DBNull.Value, PDate)
            .Item("P10000") = IIf(P10000 = 0, DBNull.Value, P10000)
            .Item("P5000") = IIf(P5000 = 0, DBNull.Value, P5000)
            .Item("P2000") = IIf(P2000 = 0, DBNull.Value, P2000)
            .Item("P1000") = IIf(P1000 = 0, DBNull.Value, P1000)
            .Item("P500") = IIf(P500 = 0, DBNull.Value, P500)
            .Item("P200") = IIf(P200 = 0, DBNull.Value, P200)
            .Item("P100") = IIf(P100 = 0, DBNull.Value, P100)
            .Item("P50") = IIf(P50 = 0, DBNull.Value, P50)
            .Item("P25") = IIf(P25 = 0, DBNull.Value, P25)
            .Item("P20") = IIf(P20 = 0, DBNull.Value, P20)
            .Item("P10") = IIf(P10 = 0, DBNull.Value, P10)
            .Item("P5") = IIf(P5 = 0, DBNull.Value, P5)
            .Item("P2") = IIf(P2 = 0, DBNull.Value, P2)
            .Item("P1") = IIf(P1 = 0, DBNull.Value, P1)
            .Item("Pcoins") = IIf(pCoins = 0, DBNull.Value, pCoins)
            .Item("C250") = IIf(C250 = 0, DBNull.Value, C250)
            .Item("Coin1") = IIf(Coin1 = 0, DBNull.Value, Coin1)
            .Item("Coin2") = IIf(Coin2 = 0, DBNull.Value, Coin2)
            .Item("Coin5") = IIf(Coin5 = 0, DBNull.Value, Coin5)
            .Item("Coin10") = IIf(Coin10 = 0, DBNull.Value, Coin10)
            .Item("P250") = IIf(P250 = 0, DBNull.Value, P250)
            .Item("PCoin1") = IIf(PCoin1 = 0, DBNull.Value, PCoin1)
            .Item("PCoin2") = IIf(PCoin2 = 0, DBNull.Value, PCoin2)
            .Item("PCoin5") = IIf(PCoin5 = 0, DBNull.Value, PCoin5)
            .Item("PCoin10") = IIf(PCoin10 = 0, DBNull.Value, PCoin10)
            ' An empty currency code is stored as null, the reverse of FillProperties.
            .Item("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)

        End With
    End Sub
    ''' <summary>
    ''' Saves the current properties through dCashier. In Insert mode, or when rsMain is Nothing, it
    ''' first rebuilds rsMain, appends a new row and stamps both dates with the branch working date.
    ''' In Update mode it writes into the row already loaded by GetRecordByCurrCode. The result is
    ''' whatever dCashier.InsertUpdateRecord returns; any exception is rethrown wrapped.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim bResult As Boolean
        Dim objDCashier As New dCashier
        Dim aRow As DataRow
        Dim dtObj As Object

        Try
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' Replaced straight away by the table GetRecordByCurrCode loads for this branch
                ' with an empty currency and code 0; the new row is added to that table.
                rsMain = New DataTable
                GetRecordByCurrCode(mvarBranchCode, "", 0)
                aRow = rsMain.NewRow
                rsMain.Rows.Add(aRow)
                ' One working-date value feeds both date fields, so the two dates of a new record
                ' always match.
                dtObj = FetchWorkingDate(mvarBranchCode)
                mvarBalanceDate = dtObj
                mvarPDate = dtObj
            End If

            ' Must run after the row setup above so the row it writes to exists.
            FillRs()
            bResult = objDCashier.InsertUpdateRecord(rsMain)
            InsertUpdateRecord = bResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            ' Releases the data object whether the save succeeded or threw.
            objDCashier = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checking if current terminal have valid Teller No along with Currency
    ''' This function is modified on 8/11/2012
    ''' Code is changed in such a way that if Teller is not available in Cashier Table, then create automatically on demand
    ''' For this, one additional argument need to pass (CurrencyCode)
    ''' </summary>
    Public Function IsValidCashier(ByVal BranchID As Integer, ByVal TerminalId As Short, ByVal OptionId As Short, ByVal IsLooseChq As Boolean, ByVal pCurrencyCode As String) As Boolean
        ' The checks run in a fixed order and stop at the first failure: currency supplied, teller
        ' account, terminal, branch cashier option, user and cashier type, other-currency deposit,
        ' pointer accounts, teller currency, cashier record (created if absent), option against
        ' cashier type, then the teller GL account. The order matters because bCA and bUser are
        ' loaded early and read in later steps.
        Dim CashierObj As New dTerminals
        Dim TLevel As Byte
        Dim bParameters As bBankParameters
        Dim bAcc As New bAccounts
        Dim vard As Double
        Dim rspricurr As String
        Dim pBranchMasterColl As dBranchMaster
        Dim currcode As String
        Dim bCA As bCashierAccounts
        Dim bUser As bUsers
        Dim udala As dUsers
        Dim udalb As dPassingLevel
        Dim isTellerGL As Boolean


        Try
            ' Starts at True; every failure path sets it to False and exits, so True means every
            ' applicable check passed.
            IsValidCashier = True
            ErrorStr = ""
            ' Cleared so that an earlier successful call cannot leave its cashier number or type
            ' behind.
            Me.mvarTCashierNo = 0
            Me.mvarTCashierType = 0

            ' Appending "" turns a Nothing argument into "", so Trim below cannot fail on it.
            pCurrencyCode = pCurrencyCode & ""
            If pCurrencyCode.Trim = "" Then
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0135") & "|"
                IsValidCashier = False
                Exit Function
            End If

            bCA = New bCashierAccounts
            ' Looks up the teller account for branch, UserId and currency; bCA is kept for the
            ' teller GL account and currency comparison near the end.
            If Not bCA.GetRecord(BranchID, UserId, pCurrencyCode) Then
                ' Assigns rather than appends; ErrorStr was just cleared, so the result is the
                ' same.
                Me.ErrorStr = "Teller Account Not found For Currency " & pCurrencyCode & "|"
                IsValidCashier = False
                Exit Function
            End If


            If CashierObj.IsTerminalExists(TerminalId) = False Then
                'Check Whether the Current Terminal is Valid
                Me.ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0124") & "|"
                IsValidCashier = False
                Exit Function
            End If
            CashierObj = Nothing

            pBranchMasterColl = New dBranchMaster
            ' Loads the branch's cashier option, the level TLevel later used for cash limits, and
            ' TellerLimit.
            pBranchMasterColl.GetRecordForCashier(BranchID, intCashierOption, TLevel, TellerLimit)

            ' NotLive rejects every option; LivewithoutcashReg accepts only
            ' TransTypeEnum.UnderTakings, so an OptionId of 1 under that setting fails with
            ' Msg0126.
            If intCashierOption = CashierWindowEnumClass.NotLive Then
                'Checking Teller is Live or Not
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0125") & "|"
                IsValidCashier = False
                Exit Function
            ElseIf intCashierOption = CashierWindowEnumClass.LivewithoutcashReg And OptionId <> TransTypeEnum.UnderTakings Then
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0126") & "|"
                IsValidCashier = False
                Exit Function
            End If

            bUser = New bUsers
            With bUser
                If Not .GetRecord(UserId) Then
                    'Checking Whether I am the valid User or Not
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0127") & "|"
                    IsValidCashier = False
                    Exit Function
                End If
                ' The user's code becomes the cashier number used below to find or create the
                ' cashier record.
                Me.mvarTCashierNo = .code
                Me.mvarTCashierType = .CashierType
                If Me.mvarTCashierType = CashierTypeEnum.None Then
                    'Checking If I am the Cashier (or) Not (or) If Both
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0128") & "|"
                    IsValidCashier = False
                    Exit Function
                End If

                ' Only the other-currency deposit option needs this check; the helper appends its
                ' own message to ErrorStr.
                If OptionId = TransTypeEnum.CashDepositToOtherCurrency Then
                    If Not isValidOtherCurrencyDeposit(BranchID, pCurrencyCode) Then
                        IsValidCashier = False
                        Exit Function
                    End If
                End If
            End With
            'IsCashInTransit modified on 8/September/2011
            If IsCashInTransit And PointerAcno > 0 Then
                bAcc = New bAccounts
                If bAcc.GetRecord(PointerAcno, Nothing, 0, 0, True, True) Then
                    PointerAcName = bAcc.Name.Trim
                    PointerAcAlpha = bAcc.AccountType.AlphaCode.Trim
                    If bAcc.AcType <> 1 Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0129") & "|"
                        IsValidCashier = False
                        Exit Function
                    End If
                    ' The pointer account must have AcType 1 and AccountNature 35; each value
                    ' failing gives its own message.
                    If bAcc.GLPL.AccountNature <> 35 Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0130") & "|"
                        IsValidCashier = False
                        Exit Function
                    End If
                    TellerCurrency = bAcc.CurrencyCode.Trim
                End If
            End If
            ' A pointer account that cannot be loaded fails here with Msg0134, unlike the
            ' cash-in-transit block above.
            If PointerOption > 0 And PointerAcno > 0 Then
                bAcc = New bAccounts
                If bAcc.GetRecord(PointerAcno, Nothing, 0, 0, True, True) Then
                    PointerAcName = bAcc.Name.Trim
                    PointerAcAlpha = bAcc.AccountType.AlphaCode.Trim
                    If bAcc.AcType <> 1 Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0131") & "|"
                        IsValidCashier = False
                        Exit Function
                    End If
                    If PointerOption = 1 Then
                        ' Range test 11 < nature <= 21: a nature of 12 or 21 passes, while 11 or
                        ' 22 fails with Msg0132.
                        If (bAcc.GLPL.AccountNature > 11 And bAcc.GLPL.AccountNature <= 21) = False Then
                            Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0132") & "|"
                            IsValidCashier = False
                            Exit Function
                        End If
                    End If
                    If PointerOption = 2 Then
                        If bAcc.GLPL.AccountNature > 11 And bAcc.GLPL.AccountNature <= 21 Then
                            ' A contra account number of 0 is rejected before any PointerGty field
                            ' is filled.
                            If bAcc.GLPL.contraacno = 0 Then
                                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0133") & "|"
                                IsValidCashier = False
                                Exit Function
                            End If
                            With bAcc.GLPL
                                Me.AccountOprBranchCode = .OperatedByBranchCode
                                Me.PointerGtyAcno = .contraacno
                                Me.PointerGtyAcName = .DispContraAcnoName
                                Me.PointerGtyAcAlpha = .DispContraAcnoAlpha
                            End With
                        Else
                            Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0132") & "|"
                            IsValidCashier = False
                            Exit Function
                        End If
                    End If
                    ' TellerCurrency comes from the pointer account; the option list below may
                    ' overwrite it with the passed currency.
                    TellerCurrency = bAcc.CurrencyCode.Trim

                Else
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0134") & "|"
                    IsValidCashier = False
                    Exit Function
                End If
            End If

            bParameters = New bBankParameters
            If bParameters.GetRecord() Then
                'Checking whether teller GL entry is required
                isTellerGL = CBool(IIf(bParameters.TellerGLAcEntryReqd = 1, True, False))
            End If
            bParameters = Nothing

            ' For these options the teller currency is the one passed in. For any other option
            ' TellerCurrency keeps the pointer account's value or whatever the public field
            ' already held.
            If OptionId = 5 Or OptionId = 8 Or OptionId = 12 Or OptionId = 13 Or OptionId = 4 Or OptionId = 3 _
            Or OptionId = 14 Or OptionId = 15 Or OptionId = 16 Or OptionId = 17 Or OptionId = 9 Or OptionId = 10 _
            Or OptionId = 22 Or OptionId = 23 Then
                TellerCurrency = pCurrencyCode
            End If

            ' A blank teller currency is rejected only when teller GL entries are required.
            If isTellerGL And Trim(Me.TellerCurrency) = "" Then
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0135") & "|"
                IsValidCashier = False
                Exit Function
            End If

            ' Looks for the cashier record of this branch, currency and cashier number. If none
            ' exists, it sets the key properties that FillRs reads, inserts a new record, then
            ' reads it back so rsMain and the properties hold the stored row.
            If Not GetRecordByCurrCode(BranchID, TellerCurrency, Me.mvarTCashierNo) Then
                'Here we are creating automatically teller no which are not in the cashier table
                Me.BranchCode = BranchID
                Me.Code = Me.mvarTCashierNo
                Me.CurrencyCode = TellerCurrency
                If InsertUpdateRecord(DataUpdateEnum.Insert) = False Then
                    Me.ErrorStr = Me.ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0136"), TellerCurrency) & "|"
                    IsValidCashier = False
                    Exit Function
                Else
                    If Not GetRecordByCurrCode(BranchID, TellerCurrency, Me.mvarTCashierNo) Then
                        Me.ErrorStr = Me.ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0137"), TellerCurrency) & "|"
                        IsValidCashier = False
                        Exit Function
                    End If
                End If
            End If
            ' Kept for the comparison with the teller account's currency below.
            currcode = TellerCurrency
            ' Options 1, 9, 14 and 16 are refused to a user whose CashierType is CashPayment;
            ' options 2, 10, 15 and 17 to one whose CashierType is CashReceipt. Other options are
            ' not checked here.
            Select Case OptionId
                Case 1, 9, 14, 16
                    If bUser.CashierType = CashierTypeEnum.CashPayment Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0138") & "|"
                        IsValidCashier = False
                        Exit Function
                    End If
                Case 2, 10, 15, 17
                    If bUser.CashierType = CashierTypeEnum.CashReceipt Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0139") & "|"
                        IsValidCashier = False
                        Exit Function
                    End If
            End Select

            udalb = New dPassingLevel
            ' The limits depend on the user and on TLevel from the branch record loaded earlier.
            Me.CreditCashLimit = udalb.GetUserslevelLimit(UserId, TLevel, TransLevelLimitList.CreditCash)
            Me.DebitCashLimit = udalb.GetUserslevelLimit(UserId, TLevel, TransLevelLimitList.DebitCash)


            ' For these options a teller GL account is required: it must be nonzero, its currency
            ' must match the teller currency, and its balance must be readable.
            If OptionId = 1 Or OptionId = 2 Or OptionId = 5 Or OptionId = 8 Or OptionId = 12 Or OptionId = 13 _
                Or OptionId = 6 Or OptionId = 4 Or OptionId = 3 Or OptionId = 14 Or OptionId = 15 Or OptionId = 16 _
                Or OptionId = 17 Or OptionId = 9 Or OptionId = 10 Or OptionId = 21 Or OptionId = 22 Or OptionId = 23 Then
                vard = CDbl(bCA.TellerGLAcNo)
                If vard = 0 Then
                    IsValidCashier = False
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0141") & "|"
                    Exit Function
                End If
                TellerGLAcno = vard
                rspricurr = bCA.CurrencyCode
                ' The comparison ignores case and surrounding spaces, so "abc " matches "ABC".
                If UCase(Trim(rspricurr)) <> UCase(Trim(currcode)) Then
                    IsValidCashier = False
                    Me.ErrorStr = Me.ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0142"), currcode, rspricurr) & "|"
                    Exit Function
                End If
                udala = New dUsers
                ' A False return fails the check; on success TellerGLBalance and strTellerGLAcName
                ' carry the loaded values.
                If udala.GetTellerGlBalance(vard, TellerGLBalance, strTellerGLAcName) = False Then
                    IsValidCashier = False
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0143") & "|"
                    Exit Function
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidCashier", g_modName)
        Finally
            ' Releases every object reference on all exits, including the early Exit Function
            ' paths.
            CashierObj = Nothing
            bParameters = Nothing
            bAcc = Nothing
            bUser = Nothing
            udalb = Nothing
            pBranchMasterColl = Nothing
            udala = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the branch's CashierWindowOption into intCashierOption and returns True only for
    ''' LivewithCashReg. When the branch is not found it returns False and leaves intCashierOption
    ''' as it was.
    ''' </summary>
    Private Function LiveCashierWindow(ByVal iBranchId As Integer) As Boolean
        Dim BranchObj As New bBranchMaster
        Try
            With BranchObj
                If .GetRecord(iBranchId) Then
                    intCashierOption = .CashierWindowOption
                    If intCashierOption = CashierWindowEnumClass.LivewithCashReg Then
                        LiveCashierWindow = True
                    Else
                        LiveCashierWindow = False
                    End If
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "LiveCashierWindow", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the branch's TellerLimit, or 0 when the branch record is not found; exceptions are
    ''' not wrapped here.
    ''' </summary>
    Public Function GetTellerLimit(ByVal iBranchId As Integer) As Decimal
        Dim BranchObj As New bBranchMaster
        GetTellerLimit = 0
        If BranchObj.GetRecord(iBranchId) Then
            GetTellerLimit = BranchObj.TellerLimit
        End If
    End Function
    ''' <summary>
    ''' Passes the branch balances straight through from dCashier.
    ''' </summary>
    Public Function GetBalanceForAll(ByVal lgBranchId As Integer) As DataTable
        Dim objCashier As New dCashier
        Try
            GetBalanceForAll = objCashier.GetBalanceForAll(lgBranchId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBalanceForAll", g_modName)
        Finally
            objCashier = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing instead of an empty table when no rows match, so callers must test for
    ''' Nothing before using Rows.
    ''' </summary>
    Public Function GetCashierNoList(ByVal lgBranchId As Integer, Optional ByVal pCode As Integer = 0) As DataTable
        Dim objCashier As New dCashier
        Dim rs As New DataTable
        Try
            rs = objCashier.GetCashierNoList(lgBranchId, pCode)
            If rs.Rows.Count > 0 Then
                GetCashierNoList = rs

            Else
                GetCashierNoList = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashierNoList", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the terminal's CashierType when it is above 0; otherwise the result stays at the
    ''' enum default of 0, including when the terminal is not found.
    ''' </summary>
    Public Function GetCashierType(ByVal pTerminalNo As Short) As CashierTypeEnum
        Dim bTerminals As New bTerminals
        Try
            If bTerminals.GetRecord(pTerminalNo, False) Then
                If bTerminals.CashierType > 0 Then
                    GetCashierType = bTerminals.CashierType
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashierType", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Creates one cashier record per currency returned by dCurrency.GetList, giving them
    ''' consecutive codes that start at the branch's initial head cashier code. With a start of 901
    ''' and three currencies, codes 901, 902 and 903 are used, and sOutHDCashNos becomes
    ''' "901,902,903" if all three inserts succeed. The return value reflects only the last insert;
    ''' with no currencies it stays False.
    ''' </summary>
    Public Function InsertHeadCashier(ByVal pBranchCode As Integer, ByVal pUpdateMode As DataUpdateEnum, ByRef poutFstCashierCode As Integer, ByRef sOutHDCashNos As String) As Boolean
        Dim i As Short
        Dim bIsSuccess As Boolean
        Dim HeadCashierCode As Integer
        Dim objDCashier As New dCashier
        Dim objDCurrency As New dCurrency
        Dim rs As New DataTable
        Try
            ' The starting code is read for the branch passed in pBranchCode; BranchCode is
            ' assigned only inside the loop.
            HeadCashierCode = objDCashier.GetInitHeadCashierCode(pBranchCode)

            ' Reported even if no currency exists or no insert succeeds.
            poutFstCashierCode = HeadCashierCode

            rs = objDCurrency.GetList(False, False)
            If rs.Rows.Count > 0 Then
                For i = 0 To rs.Rows.Count - 1
                    ' The three keys are set on every pass before the insert, because FillRs reads
                    ' them when InsertUpdateRecord writes the row.
                    mvarBranchCode = pBranchCode
                    mvarCode = HeadCashierCode
                    mvarCurrencyCode = Trim(rs.Rows(i).Item("Code"))
                    bIsSuccess = InsertUpdateRecord(DataUpdateEnum.Insert)
                    If bIsSuccess = True Then
                        ' Appended to the incoming string, so a caller wanting only this run's
                        ' codes must pass it empty.
                        sOutHDCashNos = sOutHDCashNos & CStr(HeadCashierCode) & ","
                    End If
                    ' Incremented even after a failed insert, so a failure leaves a gap in the
                    ' reported list.
                    HeadCashierCode = HeadCashierCode + 1
                Next
                If sOutHDCashNos <> "" Then
                    ' Drops the trailing comma left by the last append.
                    sOutHDCashNos = Left(sOutHDCashNos, Len(sOutHDCashNos) - 1)
                End If
                InsertHeadCashier = bIsSuccess
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertHeadCashier", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Replaces rsMain with dCashier's rows for branch, currency and cashier code. When rows are
    ''' found it loads the first one into the properties and returns True. When none are found it
    ''' returns False, rsMain is left empty and the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecordByCurrCode(ByVal pBranchId As Integer, ByVal pCurrencyCode As String, ByVal pCashierCode As Integer) As Boolean
        Dim objDCashier As New dCashier
        Dim bBranchMaster As bBranchMaster
        Try
            rsMain = objDCashier.GetRecordByCurrCode(pBranchId, pCurrencyCode, pCashierCode)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByCurrCode = True
                If UserId > 0 Then
                    bBranchMaster = New bBranchMaster
                    bBranchMaster.GetRecord(pBranchId)
                End If
            End If
            bBranchMaster = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCurrCode", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Accepts at once when teller GL entries are not required (TellerGLAcEntryReqd = 0). Otherwise
    ''' the branch's BaseCCyForOthCCy must be non-blank and equal the teller currency, ignoring case
    ''' and surrounding spaces. A branch that cannot be loaded returns False without adding a
    ''' message.
    ''' </summary>
    Private Function isValidOtherCurrencyDeposit(ByVal pBranchCode As Integer, ByVal pTellerCurrency As String) As Boolean
        Dim bParameters As New bBankParameters
        Dim bBranchMaster As bBranchMaster
        Try
            ' If the parameters record cannot be read, the branch currency check below still runs.
            If bParameters.GetRecord Then
                If bParameters.TellerGLAcEntryReqd = 0 Then
                    isValidOtherCurrencyDeposit = True
                    Exit Function
                End If
            End If
            bBranchMaster = New bBranchMaster
            If bBranchMaster.GetRecord(pBranchCode) Then
                If Trim(bBranchMaster.BaseCCyForOthCCy) = "" Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0144") & "|"
                    isValidOtherCurrencyDeposit = False
                    Exit Function
                End If
                If UCase(Trim(bBranchMaster.BaseCCyForOthCCy)) <> UCase(Trim(pTellerCurrency)) Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0145"), bBranchMaster.BaseCCyForOthCCy, pTellerCurrency) & "|"
                    isValidOtherCurrencyDeposit = False
                    Exit Function
                End If
                isValidOtherCurrencyDeposit = True
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidOtherCurrencyDeposit", "bcashier.vb")
        Finally
            bBranchMaster = Nothing
            bParameters = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes dCashier's rows for the branch and currency straight through; the method name is kept
    ''' as it stands.
    ''' </summary>
    Public Function GetListByCurruency(ByVal pBranchId As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim objDcashier As dCashier
        Try
            objDcashier = New dCashier
            GetListByCurruency = objDcashier.GetListByCurruency(pBranchId, pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCurruency", "bCashier.vb")
        Finally
            objDcashier = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns True whenever the dCashier call completes; any failure surfaces as a wrapped
    ''' exception, not as False.
    ''' </summary>
    Public Function ChangeBrCodeForUser(ByVal pCode As Integer, ByVal pBranchId As Integer, ByVal pTBranchId As Integer) As Boolean
        Dim objDCasier As dCashier
        Try
            objDCasier = New dCashier
            objDCasier.ChangeBrCodeForUser(pCode, pBranchId, pTBranchId)
            ChangeBrCodeForUser = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChangeBrCodeForUser", "bCashier.vb")
        Finally
            objDCasier = Nothing
        End Try
    End Function


End Class
