' Loads, saves, validates and authorises one security detail record, keyed either by account,
' limit and serial number or by a customer security line, by wrapping the dSecurityDetails data
' layer. GetRecord fetches a DataTable into rsMain, and FillProperties copies its first row into
' the property fields, turning database nulls into 0, empty strings or DBNull.Value; GetRecord
' then loads the related insurance records into InsuranceMst. InsertUpdateRecord works the other
' way: it makes sure rsMain holds a table with a row, FillRs copies the fields into row 0 (turning
' 0 and blank values into nulls), the data layer saves the table, and FillProperties re-reads the
' row. rsMain and dr are shared between these steps, so FillRs and FillProperties rely on
' GetRecord or InsertUpdateRecord having filled rsMain first. IsValid, Pass and Reject stand
' apart: IsValid checks the properties, and Pass and Reject forward authorisation calls built only
' from their arguments.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' The methods below catch exceptions and rethrow them through LANVOVEXError, so data layer
''' failures surface as exceptions; GetRecord and GetList report a missing record through their
''' return value instead.
''' </summary>
Public Class bSecurityDetails
    Inherits BusinessCommon
    ''' <summary>
    ''' Every method passes this to LANVOVEXError with its own name, so a wrapped exception shows which
    ''' class and method raised it.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSecurityDetails"
    '/ Local variable(s) to hold property value(s)
    Private mvarAcno As Double
    Private mvarRefAcNo As Double   'local copy
    ''' <summary>
    ''' BranchCode, LimitNo, Code, BaseType and SerialNo, like Acno and SecurityType, are written by
    ''' FillRs exactly as held, so a 0 here reaches the database as 0 rather than as null.
    ''' </summary>
    Private mvarBranchCode As Integer
    Private mvarLimitNo As Short
    Private mvarCode As Short
    Private mvarBaseType As Short
    ''' <summary>
    ''' The account-based GetRecord and InsertUpdateRecord calls pass this as the third key, after
    ''' Acno and LimitNo.
    ''' </summary>
    Private mvarSerialNo As Short
    ''' <summary>
    ''' IsValid rejects a zero stock value, and FillRs stores zero as null; a null column is read
    ''' back as 0, so the two cannot be told apart after a round trip.
    ''' </summary>
    Private mvarStockValue As Decimal 'local copy
    Private mvarSecRateMstCode As Integer 'local copy
    Private mvarMarginPercentage As Decimal 'local copy
    Private mvarMarginValue As Decimal
    Private mvarMortgage As Short 'local copy
    Private mvarStockFreq As Short 'local copy
    ''' <summary>
    ''' Date fields are typed Object so they can hold either a date or DBNull.Value; FillProperties
    ''' leaves a null column as DBNull.Value rather than converting it.
    ''' </summary>
    Private mvarStockDate As Object 'local copy
    Private mvarStockEffectiveDate As Object 'local copy
    Private mvarStockRenewalDate As Object 'local copy
    Private mvarInspFreq As Short '  local copy
    Private mvarInspBy As String '  local copy
    Private mvarInspDate As Object '  local copy
    Private mvarInspRenewalDate As Object '  local copy
    Private mvarTotalItems As Integer 'local copy
    Private mvarInstrumentNo As String 'local copy
    Private mvarDurationType As Short 'local copy
    Private mvarDepositType As Short 'local copy
    Private mvarSecurityType As Short 'local copy
    Private mvarIntRate As Double   'local copy
    Private mvarStockValidityDate As Object 'local copy
    Private mvarDuration As Short 'local copy
    Private mvarMarketValue As Decimal 'local copy
    Private mvarTotalValue As Decimal 'local copy
    Private mvarPaidValue As Decimal 'local copy
    Private mvarResetValue As Decimal 'local copy
    Private mvarInstallmentValue As Decimal 'local copy
    Private mvarBonusValue As Decimal 'local copy
    Private mvarInstrumentDate As Object 'local copy
    Private mvarDueDate As Object 'local copy
    Private mvarExpiryDate As Object 'local copy
    Private mvarRegistrationNo As String 'local copy
    Private mvarChasisNo As String 'local copy
    Private mvarModelNo As String 'local copy
    Private mvarEngineNo As String 'local copy
    Private mvarManufactureYr As Short 'local copy
    Private mvarItemNature As String 'local copy
    Private mvarItemDetails As String 'local copy
    Private mvarAreaofPremises As String 'local copy
    Private mvarPersonName As String 'local copy
    Private mvarAgentCode As String 'local copy
    Private mvarBillsRate As Decimal 'local copy
    Private mvarFavouring As String 'local copy
    Private mvarChargesDetails As String 'local copy
    Private mvarPurchaseDetails As String 'local copy
    Private mvarDiscountDetails As String 'local copy
    Private mvarModeofPayment As String 'local copy
    Private mvarWeight As Decimal 'local copy
    Private mvarCategory As String 'local copy
    Private mvarParticulars As String 'local copy
    Private mvarAdd1 As String 'local copy
    Private mvarAdd2 As String 'local copy
    Private mvarAdd3 As String 'local copy
    Private mvarCity As String 'local copy
    Private mvarPinCode As String 'local copy
    ''' <summary>
    ''' DistinctiveFrom and DistinctiveTo live only in these fields; FillProperties and FillRs map
    ''' no column to them, so GetRecord does not load them and InsertUpdateRecord does not save
    ''' them.
    ''' </summary>
    Private mvarDistNoFrom As String
    Private mvarDistNoTo As String
    ''' <summary>
    ''' Status, like Authorised, is written by FillRs as held, so 0 reaches the database as 0
    ''' instead of null.
    ''' </summary>
    Private mvarStatus As Short 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarCreatedOn As Object 'local copy
    Private mvarModifiedOn As Object 'local copy
    Private mvarFlag As Short 'local copy
    ''' <summary>
    ''' Read from and written to the DummyNode column; GetRecord also reads it before loading, to
    ''' restore it on an update load and to pass it to InsuranceMst.
    ''' </summary>
    Private mvarDummyNodeId As Short
    ''' <summary>
    ''' Held as Integer, although the CustNo property takes and returns Object; a value assigned
    ''' through the property is converted to Integer on assignment, and FillRs writes it as held,
    ''' even when 0.
    ''' </summary>
    Private mvarCustNo As Integer
    ''' <summary>
    ''' In customer form, the update path of InsertUpdateRecord uses this as the second key unless
    ''' IsNewCustSecLine is set, in which case Code is used instead.
    ''' </summary>
    Private mvarCustSecLineNo As Integer 'local copy
    Private mvarFiller1 As String
    Private mvarFiller2 As String 'local copy
    Private mvarFiller3 As String 'local copy
    Private mvarFiller4 As String
    Private mvarFiller5 As String
    ''' <summary>
    ''' Table returned by the data layer; row 0 is the record that FillProperties reads and FillRs
    ''' writes, and InsertUpdateRecord hands the whole table back to be saved.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row shared by FillProperties and FillRs; each reassigns it to row 0 before use, so its value
    ''' between calls is not relied on.
    ''' </summary>
    Private dr As DataRow

    ''' <summary>
    ''' Created by GetRecord on the first successful load if still Nothing, then reused and refilled
    ''' with the insurance records for the same account or customer.
    ''' </summary>
    Public InsuranceMst As bInsuranceMaster
    ''' <summary>
    ''' Set by IsValid to its validation messages, one per line, or to an empty string when every
    ''' check passes.
    ''' </summary>
    Public ErrorStr As String


    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal vData As Double)
            mvarAcno = vData
        End Set
    End Property
    Public Property DistinctiveFrom() As String
        Get
            DistinctiveFrom = mvarDistNoFrom
        End Get
        Set(ByVal value As String)
            mvarDistNoFrom = value
        End Set
    End Property
    Public Property DistinctiveTo() As String
        Get
            DistinctiveTo = mvarDistNoTo
        End Get
        Set(ByVal value As String)
            mvarDistNoTo = value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal vData As Integer)
            mvarBranchCode = vData
        End Set
    End Property
    Public Property LimitNo() As Short
        Get
            LimitNo = mvarLimitNo
        End Get
        Set(ByVal vData As Short)
            mvarLimitNo = vData
        End Set
    End Property

    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal vData As Short)
            mvarCode = vData
        End Set
    End Property
    Public Property BaseType() As Short
        Get
            BaseType = mvarBaseType
        End Get
        Set(ByVal vData As Short)
            mvarBaseType = vData
        End Set
    End Property
    Public Property SerialNo() As Short
        Get
            SerialNo = mvarSerialNo
        End Get
        Set(ByVal vData As Short)
            mvarSerialNo = vData
        End Set
    End Property
    Public Property SecRateMstCode() As Integer
        Get
            SecRateMstCode = mvarSecRateMstCode
        End Get
        Set(ByVal vData As Integer)
            mvarSecRateMstCode = vData
        End Set
    End Property
    ''' <summary>
    ''' IsValid requires a non-zero margin percentage; FillRs stores 0 as null.
    ''' </summary>
    Public Property MarginPercentage() As Decimal
        Get
            MarginPercentage = mvarMarginPercentage
        End Get
        Set(ByVal vData As Decimal)

            mvarMarginPercentage = vData
        End Set
    End Property
    Public Property MarginValue() As Decimal
        Get
            MarginValue = mvarMarginValue
        End Get
        Set(ByVal vData As Decimal)
            mvarMarginValue = vData
        End Set
    End Property
    Public Property Mortgage() As Short
        Get
            Mortgage = mvarMortgage
        End Get
        Set(ByVal vData As Short)
            mvarMortgage = vData
        End Set
    End Property
    Public Property StockFreq() As Short
        Get
            StockFreq = mvarStockFreq
        End Get
        Set(ByVal vData As Short)
            mvarStockFreq = vData
        End Set
    End Property
    Public Property StockDate() As Object
        Get
            StockDate = mvarStockDate
        End Get
        Set(ByVal vData As Object)
            mvarStockDate = vData
        End Set
    End Property
    Public Property StockEffectiveDate() As Object
        Get
            StockEffectiveDate = mvarStockEffectiveDate
        End Get
        Set(ByVal vData As Object)
            mvarStockEffectiveDate = vData
        End Set
    End Property
    Public Property StockRenewalDate() As Object
        Get
            StockRenewalDate = mvarStockRenewalDate
        End Get
        Set(ByVal vData As Object)
            mvarStockRenewalDate = vData
        End Set
    End Property
    Public Property InspFreq() As Short
        Get
            InspFreq = mvarInspFreq
        End Get
        Set(ByVal vData As Short)
            mvarInspFreq = vData
        End Set
    End Property
    Public Property InspBy() As String
        Get
            InspBy = mvarInspBy
        End Get
        Set(ByVal vData As String)
            mvarInspBy = vData
        End Set
    End Property
    Public Property InspDate() As Object
        Get
            InspDate = mvarInspDate
        End Get
        Set(ByVal vData As Object)
            mvarInspDate = vData
        End Set
    End Property
    Public Property InspRenewalDate() As Object
        Get
            InspRenewalDate = mvarInspRenewalDate
        End Get
        Set(ByVal vData As Object)
            mvarInspRenewalDate = vData
        End Set
    End Property
    Public Property TotalItems() As Integer
        Get
            TotalItems = mvarTotalItems
        End Get
        Set(ByVal vData As Integer)
            mvarTotalItems = vData
        End Set
    End Property
    Public Property InstrumentNo() As String
        Get
            InstrumentNo = mvarInstrumentNo
        End Get
        Set(ByVal vData As String)
            mvarInstrumentNo = vData
        End Set
    End Property
    Public Property DurationType() As Short
        Get
            DurationType = mvarDurationType
        End Get
        Set(ByVal vData As Short)
            mvarDurationType = vData
        End Set
    End Property
    Public Property StockValidityDate() As Object
        Get
            StockValidityDate = mvarStockValidityDate
        End Get
        Set(ByVal vData As Object)
            mvarStockValidityDate = vData
        End Set
    End Property
    Public Property Duration() As Short
        Get
            Duration = mvarDuration
        End Get
        Set(ByVal vData As Short)
            mvarDuration = vData
        End Set
    End Property
    Public Property MarketValue() As Decimal
        Get
            MarketValue = mvarMarketValue
        End Get
        Set(ByVal vData As Decimal)
            mvarMarketValue = vData
        End Set
    End Property
    ''' <summary>
    ''' IsValid requires a non-zero total value; FillRs stores 0 as null.
    ''' </summary>
    Public Property TotalValue() As Decimal
        Get
            TotalValue = mvarTotalValue
        End Get
        Set(ByVal vData As Decimal)
            mvarTotalValue = vData
        End Set
    End Property
    Public Property PaidValue() As Decimal
        Get
            PaidValue = mvarPaidValue
        End Get
        Set(ByVal vData As Decimal)
            mvarPaidValue = vData
        End Set
    End Property
    Public Property ResetValue() As Decimal
        Get
            ResetValue = mvarResetValue
        End Get
        Set(ByVal vData As Decimal)
            mvarResetValue = vData
        End Set
    End Property
    Public Property InstallmentValue() As Decimal
        Get
            InstallmentValue = mvarInstallmentValue
        End Get
        Set(ByVal vData As Decimal)
            mvarInstallmentValue = vData
        End Set
    End Property
    Public Property BonusValue() As Decimal
        Get
            BonusValue = mvarBonusValue
        End Get
        Set(ByVal vData As Decimal)
            mvarBonusValue = vData
        End Set
    End Property
    Public Property InstrumentDate() As Object
        Get
            InstrumentDate = mvarInstrumentDate
        End Get
        Set(ByVal vData As Object)
            mvarInstrumentDate = vData
        End Set
    End Property
    Public Property DueDate() As Object
        Get
            DueDate = mvarDueDate
        End Get
        Set(ByVal vData As Object)
            mvarDueDate = vData
        End Set
    End Property
    Public Property ExpiryDate() As Object
        Get
            ExpiryDate = mvarExpiryDate
        End Get
        Set(ByVal vData As Object)
            mvarExpiryDate = vData
        End Set
    End Property
    Public Property RegistrationNo() As String
        Get
            RegistrationNo = mvarRegistrationNo
        End Get
        Set(ByVal vData As String)
            mvarRegistrationNo = vData
        End Set
    End Property
    Public Property ChasisNo() As String
        Get
            ChasisNo = mvarChasisNo
        End Get
        Set(ByVal vData As String)
            mvarChasisNo = vData
        End Set
    End Property
    Public Property ModelNo() As String
        Get
            ModelNo = mvarModelNo
        End Get
        Set(ByVal vData As String)
            mvarModelNo = vData
        End Set
    End Property
    Public Property EngineNo() As String
        Get
            EngineNo = mvarEngineNo
        End Get
        Set(ByVal vData As String)
            mvarEngineNo = vData
        End Set
    End Property
    Public Property ManufactureYr() As Short
        Get
            ManufactureYr = mvarManufactureYr
        End Get
        Set(ByVal vData As Short)
            mvarManufactureYr = vData
        End Set
    End Property
    Public Property ItemNature() As String
        Get
            ItemNature = mvarItemNature
        End Get
        Set(ByVal vData As String)
            mvarItemNature = vData
        End Set
    End Property
    Public Property ItemDetails() As String
        Get
            ItemDetails = mvarItemDetails
        End Get
        Set(ByVal vData As String)
            mvarItemDetails = vData
        End Set
    End Property
    Public Property AreaofPremises() As String
        Get
            AreaofPremises = mvarAreaofPremises
        End Get
        Set(ByVal vData As String)
            mvarAreaofPremises = vData
        End Set
    End Property
    Public Property PersonName() As String
        Get
            PersonName = mvarPersonName
        End Get
        Set(ByVal vData As String)
            mvarPersonName = vData
        End Set
    End Property
    Public Property AgentCode() As String
        Get
            AgentCode = mvarAgentCode
        End Get
        Set(ByVal vData As String)
            mvarAgentCode = vData
        End Set
    End Property
    Public Property BillsRate() As Decimal
        Get
            BillsRate = mvarBillsRate
        End Get
        Set(ByVal vData As Decimal)
            mvarBillsRate = vData
        End Set
    End Property
    Public Property Favouring() As String
        Get
            Favouring = mvarFavouring
        End Get
        Set(ByVal vData As String)
            mvarFavouring = vData
        End Set
    End Property
    Public Property ChargesDetails() As String
        Get
            ChargesDetails = mvarChargesDetails
        End Get
        Set(ByVal vData As String)
            mvarChargesDetails = vData
        End Set
    End Property
    Public Property PurchaseDetails() As String
        Get
            PurchaseDetails = mvarPurchaseDetails
        End Get
        Set(ByVal vData As String)
            mvarPurchaseDetails = vData
        End Set
    End Property
    Public Property DiscountDetails() As String
        Get
            DiscountDetails = mvarDiscountDetails
        End Get
        Set(ByVal vData As String)
            mvarDiscountDetails = vData
        End Set
    End Property
    Public Property ModeofPayment() As String
        Get
            ModeofPayment = mvarModeofPayment
        End Get
        Set(ByVal vData As String)
            mvarModeofPayment = vData
        End Set
    End Property
    Public Property Weight() As Decimal
        Get
            Weight = mvarWeight
        End Get
        Set(ByVal vData As Decimal)
            mvarWeight = vData
        End Set
    End Property
    Public Property Category() As String
        Get
            Category = mvarCategory
        End Get
        Set(ByVal vData As String)
            mvarCategory = vData
        End Set
    End Property
    Public Property RefAcNo() As Double
        Get
            RefAcNo = mvarRefAcNo
        End Get
        Set(ByVal vData As Double)
            mvarRefAcNo = vData
        End Set
    End Property
    Public Property DepositType() As Short
        Get
            DepositType = mvarDepositType
        End Get
        Set(ByVal vData As Short)
            mvarDepositType = vData
        End Set
    End Property
    Public Property SecurityType() As Short
        Get
            SecurityType = mvarSecurityType
        End Get
        Set(ByVal vData As Short)
            mvarSecurityType = vData
        End Set
    End Property
    Public Property IntRate() As Double
        Get
            IntRate = mvarIntRate
        End Get
        Set(ByVal vData As Double)
            mvarIntRate = vData
        End Set
    End Property
    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal vData As String)
            mvarParticulars = vData
        End Set
    End Property
    Public Property Add1() As String
        Get
            Add1 = mvarAdd1
        End Get
        Set(ByVal vData As String)
            mvarAdd1 = vData
        End Set
    End Property
    Public Property Add2() As String
        Get
            Add2 = mvarAdd2
        End Get
        Set(ByVal vData As String)
            mvarAdd2 = vData
        End Set
    End Property
    Public Property Add3() As String
        Get
            Add3 = mvarAdd3
        End Get
        Set(ByVal vData As String)
            mvarAdd3 = vData
        End Set
    End Property
    Public Property City() As String
        Get
            City = mvarCity
        End Get
        Set(ByVal vData As String)
            mvarCity = vData
        End Set
    End Property
    Public Property PinCode() As String
        Get
            PinCode = mvarPinCode
        End Get
        Set(ByVal vData As String)
            mvarPinCode = vData
        End Set
    End Property
    Public Property StockValue() As Decimal
        Get
            StockValue = mvarStockValue
        End Get
        Set(ByVal vData As Decimal)
            mvarStockValue = vData
        End Set
    End Property
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal vData As Short)
            mvarStatus = vData
        End Set
    End Property
    Public Property ModifiedOn() As Object
        Get
            ModifiedOn = mvarModifiedOn
        End Get
        Set(ByVal vData As Object)
            mvarModifiedOn = vData
        End Set
    End Property
    Public Property Flag() As Short
        Get
            Flag = mvarFlag
        End Get
        Set(ByVal vData As Short)
            mvarFlag = vData
        End Set
    End Property
    Public Property CreatedOn() As Object
        Get
            CreatedOn = mvarCreatedOn
        End Get
        Set(ByVal vData As Object)
            mvarCreatedOn = vData
        End Set
    End Property
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal vData As Short)
            mvarAuthorised = vData
        End Set
    End Property
    ''' <summary>
    ''' Backed by mvarOperator and mapped to the Operator column; FillRs stores 0 as null.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal vData As Integer)
            mvarOperator = vData
        End Set
    End Property
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal vData As Integer)
            mvarSupervisor = vData
        End Set
    End Property
    Public Property Filler1() As String
        Get
            Filler1 = mvarFiller1
        End Get
        Set(ByVal vData As String)
            mvarFiller1 = vData
        End Set
    End Property
    Public Property Filler2() As String
        Get
            Filler2 = mvarFiller2
        End Get
        Set(ByVal vData As String)
            mvarFiller2 = vData
        End Set
    End Property
    Public Property Filler3() As String
        Get
            Filler3 = mvarFiller3
        End Get
        Set(ByVal vData As String)
            mvarFiller3 = vData
        End Set
    End Property
    Public Property Filler4() As String
        Get
            Filler4 = mvarFiller4
        End Get
        Set(ByVal vData As String)
            mvarFiller4 = vData
        End Set
    End Property
    Public Property Filler5() As String
        Get
            Filler5 = mvarFiller5
        End Get
        Set(ByVal vData As String)
            mvarFiller5 = vData
        End Set
    End Property
    Public Property DummyNodeId() As Short
        Get
            DummyNodeId = mvarDummyNodeId
        End Get
        Set(ByVal vData As Short)
            mvarDummyNodeId = vData
        End Set
    End Property
    Public Property CustNo() As Object
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal vData As Object)
            mvarCustNo = vData
        End Set
    End Property
    Public Property CustSecLineNo() As Integer
        Get
            CustSecLineNo = mvarCustSecLineNo
        End Get
        Set(ByVal vData As Integer)
            mvarCustSecLineNo = vData
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. Each null column becomes 0 for numbers, an empty
    ''' string for text and DBNull.Value for dates, so a later FillRs turns the 0s and empty strings
    ''' back into nulls. Values are converted to each property's type on assignment, so a column
    ''' value that does not convert raises an exception, which is wrapped and rethrown. rsMain must
    ''' already hold at least one row, or Rows(0) throws.
    ''' </summary>
    Private Sub FillProperties()

        Try

            dr = rsMain.Rows(0)

            ' IIf evaluates both branches, so dr(column) is read even when the column is null; a
            ' column missing from the table throws here whichever way the test goes.
            Acno = IIf(IsDBNull(dr("Acno")), 0, dr("Acno"))
            BranchCode = IIf(IsDBNull(dr("BranchCode")), 0, dr("BranchCode"))
            LimitNo = IIf(IsDBNull(dr("LimitNo")), 0, dr("LimitNo"))
            Code = IIf(IsDBNull(dr("Code")), 0, dr("Code"))
            BaseType = IIf(IsDBNull(dr("BaseType")), 0, dr("BaseType"))
            SerialNo = IIf(IsDBNull(dr("SerialNo")), 0, dr("SerialNo"))
            SecurityType = IIf(IsDBNull(dr("SecurityType")), 0, dr("SecurityType"))
            ' Column names do not always match the property names: RefAcno, InterestRate, Operator
            ' and DummyNode feed RefAcNo, IntRate, Operator_Renamed and DummyNodeId.
            RefAcNo = IIf(IsDBNull(dr("RefAcno")), 0, dr("RefAcno"))
            DepositType = IIf(IsDBNull(dr("DepositType")), 0, dr("DepositType"))
            IntRate = IIf(IsDBNull(dr("InterestRate")), 0, dr("InterestRate"))
            SecRateMstCode = IIf(IsDBNull(dr("SecRateMstCode")), 0, dr("SecRateMstCode"))
            MarginPercentage = IIf(IsDBNull(dr("MarginPercentage")), 0, dr("MarginPercentage"))
            MarginValue = IIf(IsDBNull(dr("MarginValue")), 0, dr("MarginValue"))
            Mortgage = IIf(IsDBNull(dr("Mortgage")), 0, dr("Mortgage"))
            StockValue = IIf(IsDBNull(dr("StockValue")), 0, dr("StockValue"))
            StockFreq = IIf(IsDBNull(dr("StockFreq")), 0, dr("StockFreq"))
            ' A null date stays DBNull.Value, not Nothing, which IsValid's IsDateNull tests and
            ' FillRs writes back as null.
            StockDate = IIf(IsDBNull(dr("StockDate")), DBNull.Value, dr("StockDate"))
            StockEffectiveDate = IIf(IsDBNull(dr("StockEffectiveDate")), DBNull.Value, dr("StockEffectiveDate"))
            StockRenewalDate = IIf(IsDBNull(dr("StockRenewalDate")), DBNull.Value, dr("StockRenewalDate"))
            InspFreq = IIf(IsDBNull(dr("InspFreq")), 0, dr("InspFreq"))
            InspBy = IIf(IsDBNull(dr("InspBy")), "", dr("InspBy"))
            InspDate = IIf(IsDBNull(dr("InspDate")), DBNull.Value, dr("InspDate"))
            InspRenewalDate = IIf(IsDBNull(dr("InspRenewalDate")), DBNull.Value, dr("InspRenewalDate"))
            TotalItems = IIf(IsDBNull(dr("TotalItems")), 0, dr("TotalItems"))
            InstrumentNo = IIf(IsDBNull(dr("InstrumentNo")), "", dr("InstrumentNo"))
            DurationType = IIf(IsDBNull(dr("DurationType")), 0, dr("DurationType"))
            StockValidityDate = IIf(IsDBNull(dr("StockValidityDate")), DBNull.Value, dr("StockValidityDate"))
            Duration = IIf(IsDBNull(dr("Duration")), 0, dr("Duration"))
            MarketValue = IIf(IsDBNull(dr("MarketValue")), 0, dr("MarketValue"))
            TotalValue = IIf(IsDBNull(dr("TotalValue")), 0, dr("TotalValue"))
            PaidValue = IIf(IsDBNull(dr("PaidValue")), 0, dr("PaidValue"))
            ResetValue = IIf(IsDBNull(dr("ResetValue")), 0, dr("ResetValue"))
            InstallmentValue = IIf(IsDBNull(dr("InstallmentValue")), 0, dr("InstallmentValue"))
            BonusValue = IIf(IsDBNull(dr("BonusValue")), 0, dr("BonusValue"))
            InstrumentDate = IIf(IsDBNull(dr("InstrumentDate")), DBNull.Value, dr("InstrumentDate"))
            DueDate = IIf(IsDBNull(dr("DueDate")), DBNull.Value, dr("DueDate"))
            ExpiryDate = IIf(IsDBNull(dr("ExpiryDate")), DBNull.Value, dr("ExpiryDate"))
            RegistrationNo = IIf(IsDBNull(dr("RegistrationNo")), "", dr("RegistrationNo"))
            ChasisNo = IIf(IsDBNull(dr("ChasisNo")), "", dr("ChasisNo"))
            ModelNo = IIf(IsDBNull(dr("ModelNo")), "", dr("ModelNo"))
            EngineNo = IIf(IsDBNull(dr("EngineNo")), "", dr("EngineNo"))
            ManufactureYr = IIf(IsDBNull(dr("ManufactureYr")), 0, dr("ManufactureYr"))
            ItemNature = IIf(IsDBNull(dr("ItemNature")), "", dr("ItemNature"))
            ItemDetails = IIf(IsDBNull(dr("ItemDetails")), "", dr("ItemDetails"))
            AreaofPremises = IIf(IsDBNull(dr("AreaofPremises")), "", dr("AreaofPremises"))
            PersonName = IIf(IsDBNull(dr("PersonName")), "", dr("PersonName"))
            AgentCode = IIf(IsDBNull(dr("AgentCode")), "", dr("AgentCode"))
            BillsRate = IIf(IsDBNull(dr("BillsRate")), 0, dr("BillsRate"))
            Favouring = IIf(IsDBNull(dr("Favouring")), "", dr("Favouring"))
            ChargesDetails = IIf(IsDBNull(dr("ChargesDetails")), "", dr("ChargesDetails"))
            PurchaseDetails = IIf(IsDBNull(dr("PurchaseDetails")), "", dr("PurchaseDetails"))
            DiscountDetails = IIf(IsDBNull(dr("DiscountDetails")), "", dr("DiscountDetails"))
            ModeofPayment = IIf(IsDBNull(dr("ModeofPayment")), "", dr("ModeofPayment"))
            Weight = IIf(IsDBNull(dr("Weight")), 0, dr("Weight"))
            Category = IIf(IsDBNull(dr("Category")), "", dr("Category"))
            Particulars = IIf(IsDBNull(dr("Particulars")), "", dr("Particulars"))
            Add1 = IIf(IsDBNull(dr("Add1")), "", dr("Add1"))
            Add2 = IIf(IsDBNull(dr("Add2")), "", dr("Add2"))
            Add3 = IIf(IsDBNull(dr("Add3")), "", dr("Add3"))
            City = IIf(IsDBNull(dr("City")), "", dr("City"))
            PinCode = IIf(IsDBNull(dr("PinCode")), "", dr("PinCode"))
            Filler1 = IIf(IsDBNull(dr("Filler1")), "", dr("Filler1"))
            Filler2 = IIf(IsDBNull(dr("Filler2")), "", dr("Filler2"))
            Filler3 = IIf(IsDBNull(dr("Filler3")), "", dr("Filler3"))
            Filler4 = IIf(IsDBNull(dr("Filler4")), "", dr("Filler4"))
            Filler5 = IIf(IsDBNull(dr("Filler5")), "", dr("Filler5"))
            Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))
            Operator_Renamed = IIf(IsDBNull(dr("Operator")), 0, dr("Operator"))
            Supervisor = IIf(IsDBNull(dr("Supervisor")), 0, dr("Supervisor"))
            Authorised = IIf(IsDBNull(dr("Authorised")), 0, dr("Authorised"))
            ' CreatedOn and ModifiedOn are copied without a null test, so they can hold
            ' DBNull.Value; FillRs passes that back unchanged because DBNull.Value is not Nothing.
            CreatedOn = dr("CreatedOn")
            ModifiedOn = dr("ModifiedOn")
            Flag = IIf(IsDBNull(dr("Flag")), 0, dr("Flag"))
            ' This overwrites any DummyNodeId the caller set before GetRecord; GetRecord saves the
            ' earlier value first and can restore it afterwards.
            DummyNodeId = IIf(IsDBNull(dr("DummyNode")), 0, dr("DummyNode"))
            CustNo = IIf(IsDBNull(dr("CustNo")), 0, dr("CustNo"))
            CustSecLineNo = IIf(IsDBNull(dr("CustSecLineNo")), 0, dr("CustSecLineNo"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain, the reverse of FillProperties. Key fields,
    ''' Status, Authorised, DummyNode, CustNo and CustSecLineNo are written as held; every other
    ''' numeric field goes in as null when 0, text fields as null when empty, and dates as null when
    ''' Nothing. For example, a MarginValue of 0 is stored as null and, after FillProperties, reads
    ''' back as 0 again. rsMain must already have a row 0.
    ''' </summary>
    Private Sub FillRs()

        Try

            dr = rsMain.Rows(0)

            ' The key columns are taken from the backing fields directly; the result matches the
            ' properties because their getters only return these fields.
            dr("Acno") = mvarAcno
            dr("BranchCode") = mvarBranchCode
            dr("LimitNo") = mvarLimitNo
            dr("Code") = mvarCode
            dr("BaseType") = mvarBaseType
            dr("SerialNo") = mvarSerialNo
            dr("SecurityType") = mvarSecurityType

            ' From here on, zero becomes null, so once saved a genuine zero and a missing value
            ' cannot be told apart.
            dr("RefAcno") = IIf(RefAcNo = 0, DBNull.Value, RefAcNo)
            dr("DepositType") = IIf(DepositType = 0, DBNull.Value, DepositType)
            dr("InterestRate") = IIf(IntRate = 0, DBNull.Value, IntRate)
            dr("SecRateMstCode") = IIf(SecRateMstCode = 0, DBNull.Value, SecRateMstCode)
            dr("MarginPercentage") = IIf(MarginPercentage = 0, DBNull.Value, MarginPercentage)
            dr("MarginValue") = IIf(MarginValue = 0, DBNull.Value, MarginValue)
            dr("Mortgage") = IIf(Mortgage = 0, DBNull.Value, Mortgage)
            dr("StockValue") = IIf(StockValue = 0, DBNull.Value, StockValue)
            dr("StockFreq") = IIf(StockFreq = 0, DBNull.Value, StockFreq)
            ' IsNothing is true only for Nothing; a DBNull.Value left by FillProperties is not
            ' Nothing and is written through unchanged, which also stores null.
            dr("StockDate") = IIf(IsNothing(StockDate), DBNull.Value, StockDate)
            dr("StockEffectiveDate") = IIf(IsNothing(StockEffectiveDate), DBNull.Value, StockEffectiveDate)
            dr("StockRenewalDate") = IIf(IsNothing(StockRenewalDate), DBNull.Value, StockRenewalDate)
            dr("InspFreq") = IIf(InspFreq = 0, DBNull.Value, InspFreq)
            ' Text fields in this block are compared without trimming, so a value made only of
            ' spaces is stored as is; from Particulars onward, Trim is applied to the test.
            dr("InspBy") = IIf(InspBy = "", DBNull.Value, InspBy)
            dr("InspDate") = IIf(IsNothing(InspDate), DBNull.Value, InspDate)
            dr("InspRenewalDate") = IIf(IsNothing(InspRenewalDate), DBNull.Value, InspRenewalDate)
            dr("TotalItems") = IIf(TotalItems = 0, DBNull.Value, TotalItems)
            dr("InstrumentNo") = IIf(InstrumentNo = "", DBNull.Value, InstrumentNo)
            dr("DurationType") = IIf(DurationType = 0, DBNull.Value, DurationType)
            dr("StockValidityDate") = IIf(IsNothing(StockValidityDate), DBNull.Value, StockValidityDate)
            dr("Duration") = IIf(Duration = 0, DBNull.Value, Duration)
            dr("MarketValue") = IIf(MarketValue = 0, DBNull.Value, MarketValue)
            dr("TotalValue") = IIf(TotalValue = 0, DBNull.Value, TotalValue)
            dr("PaidValue") = IIf(PaidValue = 0, DBNull.Value, PaidValue)
            dr("ResetValue") = IIf(ResetValue = 0, DBNull.Value, ResetValue)
            dr("InstallmentValue") = IIf(InstallmentValue = 0, DBNull.Value, InstallmentValue)
            dr("BonusValue") = IIf(BonusValue = 0, DBNull.Value, BonusValue)
            dr("InstrumentDate") = IIf(IsNothing(InstrumentDate), DBNull.Value, InstrumentDate)
            dr("DueDate") = IIf(IsNothing(DueDate), DBNull.Value, DueDate)
            dr("ExpiryDate") = IIf(IsNothing(ExpiryDate), DBNull.Value, ExpiryDate)
            dr("RegistrationNo") = IIf(RegistrationNo = "", DBNull.Value, RegistrationNo)
            dr("ChasisNo") = IIf(ChasisNo = "", DBNull.Value, ChasisNo)
            dr("ModelNo") = IIf(ModelNo = "", DBNull.Value, ModelNo)
            dr("EngineNo") = IIf(EngineNo = "", DBNull.Value, EngineNo)
            dr("ManufactureYr") = IIf(ManufactureYr = 0, DBNull.Value, ManufactureYr)
            dr("ItemNature") = IIf(ItemNature = "", DBNull.Value, ItemNature)
            dr("ItemDetails") = IIf(ItemDetails = "", DBNull.Value, ItemDetails)
            dr("AreaofPremises") = IIf(AreaofPremises = "", DBNull.Value, AreaofPremises)
            dr("PersonName") = IIf(PersonName = "", DBNull.Value, PersonName)
            dr("AgentCode") = IIf(AgentCode = "", DBNull.Value, AgentCode)
            dr("BillsRate") = IIf(BillsRate = 0, DBNull.Value, BillsRate)
            dr("Favouring") = IIf(Favouring = "", DBNull.Value, Favouring)
            dr("ChargesDetails") = IIf(ChargesDetails = "", DBNull.Value, ChargesDetails)
            dr("PurchaseDetails") = IIf(PurchaseDetails = "", DBNull.Value, PurchaseDetails)
            dr("DiscountDetails") = IIf(DiscountDetails = "", DBNull.Value, DiscountDetails)
            dr("ModeofPayment") = IIf(ModeofPayment = "", DBNull.Value, ModeofPayment)
            dr("Weight") = IIf(Weight = 0, DBNull.Value, Weight)
            dr("Category") = IIf(Category = "", DBNull.Value, Category)
            ' Trim is used only in the test: a value of spaces alone becomes null, but a value
            ' such as " A " is stored with its spaces kept.
            dr("Particulars") = IIf(Trim(Particulars) = "", DBNull.Value, Particulars)
            dr("Add1") = IIf(Trim(Add1) = "", DBNull.Value, Add1)
            dr("Add2") = IIf(Trim(Add2) = "", DBNull.Value, Add2)
            dr("Add3") = IIf(Trim(Add3) = "", DBNull.Value, Add3)
            dr("City") = IIf(Trim(City) = "", DBNull.Value, City)
            dr("PinCode") = IIf(Trim(PinCode) = "", DBNull.Value, PinCode)
            dr("Filler1") = IIf(Trim(Filler1) = "", DBNull.Value, Filler1)
            dr("Filler2") = IIf(Trim(Filler2) = "", DBNull.Value, Filler2)
            dr("Filler3") = IIf(Trim(Filler3) = "", DBNull.Value, Filler3)
            dr("Filler4") = IIf(Trim(Filler4) = "", DBNull.Value, Filler4)
            dr("Filler5") = IIf(Trim(Filler5) = "", DBNull.Value, Filler5)
            dr("Status") = Status
            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr("Authorised") = Authorised
            dr("CreatedOn") = IIf(IsNothing(CreatedOn), DBNull.Value, CreatedOn)
            dr("ModifiedOn") = IIf(IsNothing(ModifiedOn), DBNull.Value, ModifiedOn)
            dr("Flag") = IIf(Flag = 0, DBNull.Value, Flag)
            ' DummyNode, CustNo and CustSecLineNo are written even when 0, so the row always
            ' carries a value for them.
            dr("DummyNode") = DummyNodeId
            dr("CustNo") = mvarCustNo
            dr("CustSecLineNo") = mvarCustSecLineNo

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Loads one security detail record and its insurance records. With blnByCustNo omitted or
    ''' False, the key is account, limit and serial number; with it True, the first two arguments
    ''' are treated as customer number and security id, and the customer overload of the data layer
    ''' is used. Returns True when a row is found. With no row it returns False and leaves the
    ''' properties and InsuranceMst untouched, but rsMain is still replaced by the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal Acno_CustNo As Double, ByVal LimitNo_SecId As Short, ByVal SrNo As Short, ByRef IsDummy As Boolean, Optional ByRef blnByCustNo As Object = Nothing, Optional ByRef blnForUpdate As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objDSecurityDetails As dSecurityDetails
        Dim iDummyNode As Short
        Dim blnByCustNoLocal, blnForUpdateLocal, IsNewCustSecLineLocal As Boolean
        Try
            objDSecurityDetails = New dSecurityDetails
            ' Saved before FillProperties overwrites DummyNodeId from the row.
            iDummyNode = DummyNodeId

            ' Each optional Object flag defaults to False when omitted; a supplied value is
            ' converted to Boolean here, and one that does not convert throws.
            IsNewCustSecLineLocal = IIf(IsNothing(IsNewCustSecLine), False, IsNewCustSecLine)

            blnForUpdateLocal = IIf(IsNothing(blnForUpdate), False, blnForUpdate)
            blnByCustNoLocal = IIf(IsNothing(blnByCustNo), False, blnByCustNo)
            ' Passing blnByCustNo as False behaves the same as omitting it, and only the customer
            ' call forwards IsNewCustSecLine.
            If blnByCustNoLocal = False Then
                rsMain = objDSecurityDetails.GetRecord(Acno_CustNo, LimitNo_SecId, SrNo, IsDummy)
            Else
                rsMain = objDSecurityDetails.GetRecord(Acno_CustNo, LimitNo_SecId, SrNo, IsDummy, blnByCustNoLocal, IsNewCustSecLineLocal)
            End If

            ' Only a non-empty result is copied into the properties, because FillProperties reads
            ' Rows(0) unconditionally.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                ' On a non-dummy load for update, the caller's DummyNodeId replaces the one just
                ' read, so a later FillRs writes the caller's node. For example, if the caller set
                ' 3 and the row holds 0, DummyNodeId is 3 again after this line.
                If blnForUpdateLocal And IsDummy = False Then DummyNodeId = iDummyNode
                ' InsuranceMst is created once and reused on later loads, and it receives the same
                ' DummyNodeId before its own GetRecordAll runs.
                If InsuranceMst Is Nothing Then InsuranceMst = New bInsuranceMaster
                InsuranceMst.DummyNodeId = DummyNodeId
                If blnByCustNoLocal = False Then
                    InsuranceMst.GetRecordAll(Acno_CustNo, LimitNo_SecId, SrNo, blnForUpdateLocal, IsDummy)
                Else 'case of group of companies has comman security and relating insurace
                    ' In customer form, the insurance lookup uses Code, just read from the row by
                    ' FillProperties, instead of the LimitNo_SecId argument, so it depends on
                    ' FillProperties having run first.
                    InsuranceMst.GetRecordAll(Acno_CustNo, Code, SrNo, blnForUpdateLocal, IsDummy, blnByCustNoLocal, IsNewCustSecLineLocal)
                End If

            End If
            objDSecurityDetails = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns all security detail rows for an account and limit, or for a customer and security id
    ''' when blnByCustNo is supplied. When there are no rows it returns Nothing, not an empty table,
    ''' so callers must test for Nothing before using Rows. Unlike GetRecord, it leaves rsMain and
    ''' the properties alone.
    ''' </summary>
    Public Function GetList(ByVal Acno_CustNo As Double, ByVal LimitNo_SecId As Short, ByVal IsDummy As Boolean, Optional ByRef blnByCustNo As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing) As DataTable
        Dim objDSecurityDetails As dSecurityDetails
        Dim rsTmp As DataTable
        Dim IsNewCustSecLineLocal As Boolean
        Try
            objDSecurityDetails = New dSecurityDetails
            If IsNothing(IsNewCustSecLine) = False Then
                IsNewCustSecLineLocal = IsNewCustSecLine
            End If
            ' Here only whether blnByCustNo is supplied matters: passing False still selects the
            ' customer overload, with the flag forwarded as given, unlike GetRecord, which treats
            ' False as omitted.
            If IsNothing(blnByCustNo) Then
                rsTmp = objDSecurityDetails.GetList(Acno_CustNo, LimitNo_SecId, IsDummy)
            Else
                rsTmp = objDSecurityDetails.GetList(Acno_CustNo, LimitNo_SecId, IsDummy, blnByCustNo, IsNewCustSecLineLocal)
            End If


            If rsTmp.Rows.Count <> 0 Then
                GetList = rsTmp
            Else
                GetList = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Saves the current property values as a security detail record. It makes sure rsMain holds a
    ''' table for the record, copies the properties into row 0 with FillRs, hands the table to the
    ''' data layer, and then re-reads row 0 into the properties. When blnCstSecurityLine is
    ''' supplied, every call uses the customer security line form; IsNewCustSecLine picks Code over
    ''' CustSecLineNo as the key in that form. Returns the data layer's result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum, ByVal IsDummy As Boolean, Optional ByRef blnCstSecurityLine As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing) As Boolean
        Dim IsOk As Boolean
        Dim objDSecurityDetails As dSecurityDetails
        Dim IsNewCustSecLineLocal As Boolean
        Try
            If IsNothing(IsNewCustSecLine) = False Then
                IsNewCustSecLineLocal = IsNewCustSecLine
            End If
            objDSecurityDetails = New dSecurityDetails
            ' A table is fetched through GetRecord, and a new row appended, when nothing has been
            ' loaded yet or when an insert is requested.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                If IsDummy Then
                    If IsNothing(blnCstSecurityLine) Then
                        GetRecord(Acno, LimitNo, SerialNo, IsDummy)
                    Else
                        ' In customer form, GetRecord is called with CustNo and zero for both the
                        ' security id and the serial number.
                        GetRecord(CustNo, 0, 0, IsDummy, blnCstSecurityLine)
                    End If
                Else
                    If IsNothing(blnCstSecurityLine) Then
                        GetRecord(Acno, LimitNo, SerialNo, IsDummy)
                    Else
                        GetRecord(CustNo, 0, 0, IsDummy, blnCstSecurityLine)
                    End If
                End If
                ' NewRow gives a row with the table's schema, so GetRecord must have left rsMain
                ' set even when it found no record; in that case this new row becomes row 0, the
                ' one FillRs fills.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                ' On update, the table is fetched again straight from the data layer rather than
                ' through GetRecord, so the properties set by the caller are not overwritten
                ' before FillRs copies them.
                dr = rsMain.Rows(0)
                If IsNothing(blnCstSecurityLine) Then
                    rsMain = objDSecurityDetails.GetRecord(Acno, LimitNo, SerialNo, IsDummy)
                Else
                    ' The security id key is Code for a new customer security line and
                    ' CustSecLineNo otherwise; IIf returns Object, so the chosen value reaches the
                    ' data layer through implicit conversion.
                    rsMain = objDSecurityDetails.GetRecord(CustNo, IIf(IsNewCustSecLineLocal, Code, CustSecLineNo), SerialNo, IsDummy, blnCstSecurityLine, IsNewCustSecLineLocal)

                End If
            End If
            ' FillRs runs after rsMain is settled in either branch, so row 0 of the table handed
            ' to the data layer carries the caller's values.
            FillRs()
            If IsNothing(blnCstSecurityLine) Then
                IsOk = objDSecurityDetails.InsertUpdateRecord(rsMain, IsDummy)
            Else

                IsOk = objDSecurityDetails.InsertUpdateRecord(rsMain, IsDummy, blnCstSecurityLine)
            End If
            ' Re-reading row 0 after the save brings any values the save left in the table back
            ' into the properties, and turns the nulls FillRs wrote back into 0s and empty
            ' strings.
            FillProperties()

            objDSecurityDetails = Nothing
            If IsOk = True Then
            End If

            InsertUpdateRecord = IsOk

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Asks dLimit whether Acno is in the pool for the given dummy node and returns its answer
    ''' unchanged; Acno is passed ByRef through to that call.
    ''' </summary>
    Private Function foundInPool(ByRef Acno As Double, ByVal iDummyNode As Short) As Boolean
        Dim objDSecurityDetails As dLimit
        Try
            objDSecurityDetails = New dLimit
            foundInPool = objDSecurityDetails.foundInPool(Acno, iDummyNode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "foundInPool", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Checks that the stock date, effective date and renewal date are set and that StockValue,
    ''' TotalValue and MarginPercentage are non-zero. Every check runs, so all failures are reported
    ''' together: with StockValue 0, MarginPercentage 0 and the rest set, ErrorStr gets two
    ''' messages, each ending in a line break, and the result is False. It reads only the
    ''' properties, so it can run before InsertUpdateRecord.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            IsValid = True
            ErrorStr = ""
            ' What counts as a null date is decided by IsDateNull; after a load, a null date
            ' column arrives here as DBNull.Value.
            If IsDateNull(StockDate) = True Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1328") & vbCrLf
                IsValid = False
            End If
            If IsDateNull(StockEffectiveDate) = True Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1329") & vbCrLf
                IsValid = False
            End If
            If IsDateNull(StockRenewalDate) = True Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1330") & vbCrLf
                IsValid = False
            End If
            If StockValue = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1331") & vbCrLf
                IsValid = False
            End If
            If TotalValue = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1332") & vbCrLf
                IsValid = False
            End If
            If MarginPercentage = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1333") & vbCrLf
                IsValid = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Forwards an authorisation pass to the data layer for the given branch, account, limit and
    ''' customer security line, with iSpr last, and returns its result. It works from its arguments
    ''' only, not from the loaded properties.
    ''' </summary>
    Public Function Pass(ByRef AuthoId As Enums.EnumClass.AuthoIDEnum, ByVal iBranchId As Integer, ByVal Acno As Double, ByVal iLmtNo As Short, ByVal lgCstSecLineNo As Integer, ByVal iSpr As Integer) As Boolean
        Dim objDSecurityDetails As New dSecurityDetails
        objDSecurityDetails = New dSecurityDetails
        Try

            ' The customer security line number goes before the limit number in this call, the
            ' reverse of this method's own parameter order, so keep the two orders matched when
            ' changing either signature.
            Pass = objDSecurityDetails.Pass(AuthoId, iBranchId, Acno, lgCstSecLineNo, iLmtNo, iSpr)
            objDSecurityDetails = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Forwards a rejection with the same keys as Pass except the customer security line number,
    ''' and returns the data layer's result; like Pass, it ignores the loaded properties.
    ''' </summary>
    Public Function Reject(ByRef AuthoId As Enums.EnumClass.AuthoIDEnum, ByVal iBranchId As Integer, ByVal Acno As Double, ByVal iLmtNo As Short, ByVal iSpr As Integer) As Boolean

        Try
            Dim ObjDSecurityDetails As New dSecurityDetails
            Reject = ObjDSecurityDetails.Reject(AuthoId, iBranchId, Acno, iLmtNo, iSpr)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try
    End Function

End Class
