' Holds one account-opening application in private fields and moves it to and from the first row
' of a DataTable supplied by dAccountOpening. GetRecordByAuto loads the table for a key. When a
' row comes back, FillProperties copies each column into its field, turning DBNull into an empty
' string or zero. InsertUpdateRecord goes the other way: it makes sure a row exists, FillRS writes
' the fields into it with empty strings and zeros turned back into DBNull, the data layer saves
' the table, and FillProperties reloads the fields from that row. rsMain is the state these steps
' share, so an update relies on an earlier load by the same object, while an insert builds a new
' row. GetAcTypeAccountOpeningMapping is a separate lookup that touches none of this state.
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Public Class bAccountOpening
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError along with each method name, so a wrapped error shows which method of
    ''' this class raised it.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAccountOpening"
    ''' <summary>
    ''' Record key passed around by GetRecordByAuto. Unlike the other fields, it is copied to and
    ''' from the row with no DBNull mapping. The Auto column must therefore hold a value when
    ''' loaded, and a 0 here is written as 0, not as NULL.
    ''' </summary>
    Dim mvarAuto As Integer
    Dim mvarName As String
    Dim mvarTaxID As String
    Dim mvarTradeName As String
    Dim mvarOwnershipType As String
    Dim mvarAddress1 As String
    Dim mvarAddress2 As String
    Dim mvarAddress3 As String
    Dim mvarCountryCode As Integer
    Dim mvarStateCode As Integer
    Dim mvarCityCode As Integer
    ''' <summary>
    ''' Held as Long. Like every numeric field except mvarAuto, FillRS saves a 0 as NULL and
    ''' FillProperties reads a NULL back as 0, so 0 doubles as "not given".
    ''' </summary>
    Dim mvarPinCode As Long
    Dim mvarBusinessPhone As String
    Dim mvarFAX As String
    Dim mvarWebsite As String
    Dim mvarPrimaryBusinessContact As String
    Dim mvarPrimaryContactPhone As String
    Dim mvarPrimaryContactPhoneExt As String
    Dim mvarPrimaryContactEmail As String
    ''' <summary>
    ''' Dates go through GetDateForDB and GetDateFromDB instead of the empty-or-zero mapping used
    ''' for the other columns, so those helpers alone decide how an unset date is stored.
    ''' </summary>
    Dim mvarPrimaryContactDateOfBirth As Date
    Dim mvarTypeOfBusiness As String
    Dim mvarNumberOfEmployees As Long
    Dim mvarEstimatedAnnualRevenue As Decimal
    Dim mvarPrinciple1 As String
    Dim mvarPrinciple1PassportNo As String
    Dim mvarPrinciple2 As String
    Dim mvarPrinciple2PassportNo As String
    ''' <summary>
    ''' Start of a run of Short product selections. Each one is written as NULL when 0, so a stored
    ''' NULL and a stored 0 look the same to callers after a load.
    ''' </summary>
    Dim mvarBusinessTreasury As Short
    Dim mvarInstitutionalTreasury As Short
    Dim mvarEFunds As Short
    Dim mvarTotalCashManager As Short
    Dim mvarBusinessMoneyMarket As Short
    Dim mvarBusinessTimeDeposit As Short
    Dim mvarLetterOfCreditGuarantee As Short
    Dim mvarTotalBanking As Short
    Dim mvarTotalCard As Short
    Dim mvarTotalInsurance As Short
    Dim mvarTotalWealth As Short
    Dim mvarBlueCard As Short
    Dim mvarBlueCardPinNo As String
    Dim mvarCardIssueToMembers As Short
    Dim mvarNoOfCardsIssueToMembers As Integer
    Dim mvarOrderOfChecks As Short
    Dim mvarMarketingCode As String
    Dim mvarBrokerCode As String
    Dim mvarNumberOfSigners As Short
    ''' <summary>
    ''' Second address block with its own country, state, city and pin codes. This class never
    ''' copies one address block into the other; each is saved exactly as set.
    ''' </summary>
    Dim mvarRegisteredAddress1 As String
    Dim mvarRegisteredAddress2 As String
    Dim mvarRegisteredAddress3 As String
    Dim mvarRegisteredCountryCode As Integer
    Dim mvarRegisteredStateCode As Integer
    Dim mvarRegisteredCityCode As Integer
    Dim mvarRegisteredPinCode As Long
    Dim mvarSolicitors As String
    Dim mvarAccountants As String
    Dim mvarNatureOfBusiness As String
#Region "Customer Preferences"
    ''' <summary>
    ''' Each account preference is a pair: the choice and an Other text. Both are plain strings
    ''' mapped empty-to-NULL, and nothing in this class checks that the Other text is filled only
    ''' when the choice calls for it.
    ''' </summary>
    Dim mvarTreasuryAccount As String
    Dim mvarTreasuryAccountOther As String
    Dim mvarCurrentAccount As String
    Dim mvarCurrentAccountOther As String
    Dim mvarSavingsAccount As String
    Dim mvarSavingsAccountOther As String
    Dim mvarBullionAccount As String
    Dim mvarBullionAccountOther As String
    Dim mvarMerchantAccount As String
    Dim mvarMerchantAccountOther As String
#End Region
    Dim mvarNumberOfPartners As Short
    Dim mvarAnnualTurnover As Decimal
    ''' <summary>
    ''' Decimal amount. As with AnnualTurnover, a 0 is saved as NULL and a NULL loads as 0, so a
    ''' real zero amount survives a round trip only because of that mapping.
    ''' </summary>
    Dim mvarMonthPayintoyourAccount As Decimal
    Dim mvarNextFinancialYearEnd As Date
    Dim mvarFuturePaymentMode As String
    Dim mvarSourceOfFund As String
    Dim mvarSourceOfFundOther As String
    Dim mvarAccessCode As String
    ''' <summary>
    ''' Entry metadata about the session that created the record. This class only carries these
    ''' values between the caller and the row and assigns none of them itself.
    ''' </summary>
    Dim mvarEntryTime As Date
    Dim mvarClientIP As String
    Dim mvarMacAuto As Integer
    Dim mvarAppServerName As String
    ''' <summary>
    ''' ReviewStatus starts the fields for the first approval step. Like the Authorise fields below,
    ''' it keeps date and time in two separate Date fields, each converted through GetDateForDB and
    ''' GetDateFromDB.
    ''' </summary>
    Dim mvarReviewStatus As Short
    Dim mvarReviewRemarks As String
    Dim mvarReviewOpr As Integer
    Dim mvarReviewDate As Date
    Dim mvarReviewTime As Date
    Dim mvarReviewNode As Integer
    Dim mvarBranchCode As Integer
    Dim mvarAuthoriseRemarks As String
    Dim mvarAuthoriseOpr As Integer
    Dim mvarAuthoriseDate As Date
    Dim mvarAuthoriseTime As Date
    Dim mvarAuthoriseNode As Integer
    ''' <summary>
    ''' A 0 means no customer number: FillRS writes it as NULL and FillProperties reads a NULL back
    ''' as 0.
    ''' </summary>
    Dim mvarCustNo As Integer
    ''' <summary>
    ''' A single string, not a collection. This class neither splits nor checks its contents; an
    ''' empty value is stored as NULL.
    ''' </summary>
    Dim mvarAcNoList As String
    Dim mvarRegionCode As Short
    ''' <summary>
    ''' The table holding the record's row. Only Rows(0) is ever read or written. GetRecordByAuto
    ''' sets it and InsertUpdateRecord reuses it, so it is the link between a load and a later
    ''' update of the same object.
    ''' </summary>
    Dim rsMain As DataTable
    
#Region "Public Proerties"
    ''' <summary>
    ''' The properties are plain wrappers over the fields. Setting one changes only the field, and
    ''' nothing reaches rsMain until InsertUpdateRecord calls FillRS.
    ''' </summary>
    Public Property Auto As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property
    Public Property Name As String
        Get
            Return mvarName
        End Get
        Set(ByVal value As String)
            mvarName = value
        End Set
    End Property
    Public Property TaxID As String
        Get
            Return mvarTaxID
        End Get
        Set(ByVal value As String)
            mvarTaxID = value
        End Set
    End Property
    Public Property TradeName As String
        Get
            Return mvarTradeName
        End Get
        Set(ByVal value As String)
            mvarTradeName = value
        End Set
    End Property
    Public Property OwnershipType As String
        Get
            Return mvarOwnershipType
        End Get
        Set(ByVal value As String)
            mvarOwnershipType = value
        End Set
    End Property
    Public Property Address1 As String
        Get
            Return mvarAddress1
        End Get
        Set(ByVal value As String)
            mvarAddress1 = value
        End Set
    End Property
    Public Property Address2 As String
        Get
            Return mvarAddress2
        End Get
        Set(ByVal value As String)
            mvarAddress2 = value
        End Set
    End Property
    Public Property Address3 As String
        Get
            Return mvarAddress3
        End Get
        Set(ByVal value As String)
            mvarAddress3 = value
        End Set
    End Property
    Public Property CountryCode As Integer
        Get
            Return mvarCountryCode
        End Get
        Set(ByVal value As Integer)
            mvarCountryCode = value
        End Set
    End Property
    Public Property StateCode As Integer
        Get
            Return mvarStateCode
        End Get
        Set(ByVal value As Integer)
            mvarStateCode = value
        End Set
    End Property
    Public Property CityCode As Integer
        Get
            Return mvarCityCode
        End Get
        Set(ByVal value As Integer)
            mvarCityCode = value
        End Set
    End Property
    Public Property PinCode As Long
        Get
            Return mvarPinCode
        End Get
        Set(ByVal value As Long)
            mvarPinCode = value
        End Set
    End Property
    Public Property BusinessPhone As String
        Get
            Return mvarBusinessPhone
        End Get
        Set(ByVal value As String)
            mvarBusinessPhone = value
        End Set
    End Property
    Public Property FAX As String
        Get
            Return mvarFAX
        End Get
        Set(ByVal value As String)
            mvarFAX = value
        End Set
    End Property
    Public Property Website As String
        Get
            Return mvarWebsite
        End Get
        Set(ByVal value As String)
            mvarWebsite = value
        End Set
    End Property
    Public Property PrimaryBusinessContact As String
        Get
            Return mvarPrimaryBusinessContact
        End Get
        Set(ByVal value As String)
            mvarPrimaryBusinessContact = value
        End Set
    End Property
    Public Property PrimaryContactPhone As String
        Get
            Return mvarPrimaryContactPhone
        End Get
        Set(ByVal value As String)
            mvarPrimaryContactPhone = value
        End Set
    End Property
    Public Property PrimaryContactPhoneExt As String
        Get
            Return mvarPrimaryContactPhoneExt
        End Get
        Set(ByVal value As String)
            mvarPrimaryContactPhoneExt = value
        End Set
    End Property
    Public Property PrimaryContactEmail As String
        Get
            Return mvarPrimaryContactEmail
        End Get
        Set(ByVal value As String)
            mvarPrimaryContactEmail = value
        End Set
    End Property
    Public Property PrimaryContactDateOfBirth As Date
        Get
            Return mvarPrimaryContactDateOfBirth
        End Get
        Set(ByVal value As Date)
            mvarPrimaryContactDateOfBirth = value
        End Set
    End Property
    Public Property TypeOfBusiness As String
        Get
            Return mvarTypeOfBusiness
        End Get
        Set(ByVal value As String)
            mvarTypeOfBusiness = value
        End Set
    End Property
    Public Property NumberOfEmployees As Long
        Get
            Return mvarNumberOfEmployees
        End Get
        Set(ByVal value As Long)
            mvarNumberOfEmployees = value
        End Set
    End Property
    Public Property EstimatedAnnualRevenue As Decimal
        Get
            Return mvarEstimatedAnnualRevenue
        End Get
        Set(ByVal value As Decimal)
            mvarEstimatedAnnualRevenue = value
        End Set
    End Property
    Public Property Principle1 As String
        Get
            Return mvarPrinciple1
        End Get
        Set(ByVal value As String)
            mvarPrinciple1 = value
        End Set
    End Property
    Public Property Principle1PassportNo As String
        Get
            Return mvarPrinciple1PassportNo
        End Get
        Set(ByVal value As String)
            mvarPrinciple1PassportNo = value
        End Set
    End Property
    Public Property Principle2 As String
        Get
            Return mvarPrinciple2
        End Get
        Set(ByVal value As String)
            mvarPrinciple2 = value
        End Set
    End Property
    Public Property Principle2PassportNo As String
        Get
            Return mvarPrinciple2PassportNo
        End Get
        Set(ByVal value As String)
            mvarPrinciple2PassportNo = value
        End Set
    End Property
    ''' <summary>
    ''' These Short product flags accept any Short value with no range check. Only 0 is special,
    ''' because it is saved as NULL.
    ''' </summary>
    Public Property BusinessTreasury As Short
        Get
            Return mvarBusinessTreasury
        End Get
        Set(ByVal value As Short)
            mvarBusinessTreasury = value
        End Set
    End Property
    Public Property InstitutionalTreasury As Short
        Get
            Return mvarInstitutionalTreasury
        End Get
        Set(ByVal value As Short)
            mvarInstitutionalTreasury = value
        End Set
    End Property
    Public Property EFunds As Short
        Get
            Return mvarEFunds
        End Get
        Set(ByVal value As Short)
            mvarEFunds = value
        End Set
    End Property
    Public Property TotalCashManager As Short
        Get
            Return mvarTotalCashManager
        End Get
        Set(ByVal value As Short)
            mvarTotalCashManager = value
        End Set
    End Property
    Public Property BusinessMoneyMarket As Short
        Get
            Return mvarBusinessMoneyMarket
        End Get
        Set(ByVal value As Short)
            mvarBusinessMoneyMarket = value
        End Set
    End Property
    Public Property BusinessTimeDeposit As Short
        Get
            Return mvarBusinessTimeDeposit
        End Get
        Set(ByVal value As Short)
            mvarBusinessTimeDeposit = value
        End Set
    End Property
    Public Property LetterOfCreditGuarantee As Short
        Get
            Return mvarLetterOfCreditGuarantee
        End Get
        Set(ByVal value As Short)
            mvarLetterOfCreditGuarantee = value
        End Set
    End Property
    Public Property TotalBanking As Short
        Get
            Return mvarTotalBanking
        End Get
        Set(ByVal value As Short)
            mvarTotalBanking = value
        End Set
    End Property
    Public Property TotalCard As Short
        Get
            Return mvarTotalCard
        End Get
        Set(ByVal value As Short)
            mvarTotalCard = value
        End Set
    End Property
    Public Property TotalInsurance As Short
        Get
            Return mvarTotalInsurance
        End Get
        Set(ByVal value As Short)
            mvarTotalInsurance = value
        End Set
    End Property
    Public Property TotalWealth As Short
        Get
            Return mvarTotalWealth
        End Get
        Set(ByVal value As Short)
            mvarTotalWealth = value
        End Set
    End Property
    Public Property BlueCard As Short
        Get
            Return mvarBlueCard
        End Get
        Set(ByVal value As Short)
            mvarBlueCard = value
        End Set
    End Property
    Public Property BlueCardPinNo As String
        Get
            Return mvarBlueCardPinNo
        End Get
        Set(ByVal value As String)
            mvarBlueCardPinNo = value
        End Set
    End Property
    Public Property CardIssueToMembers As Short
        Get
            Return mvarCardIssueToMembers
        End Get
        Set(ByVal value As Short)
            mvarCardIssueToMembers = value
        End Set
    End Property
    Public Property NoOfCardsIssueToMembers As Integer
        Get
            Return mvarNoOfCardsIssueToMembers
        End Get
        Set(ByVal value As Integer)
            mvarNoOfCardsIssueToMembers = value
        End Set
    End Property
    Public Property OrderOfChecks As Short
        Get
            Return mvarOrderOfChecks
        End Get
        Set(ByVal value As Short)
            mvarOrderOfChecks = value
        End Set
    End Property
    Public Property MarketingCode As String
        Get
            Return mvarMarketingCode
        End Get
        Set(ByVal value As String)
            mvarMarketingCode = value
        End Set
    End Property
    Public Property BrokerCode As String
        Get
            Return mvarBrokerCode
        End Get
        Set(ByVal value As String)
            mvarBrokerCode = value
        End Set
    End Property
    Public Property NumberOfSigners As Short
        Get
            Return mvarNumberOfSigners
        End Get
        Set(ByVal value As Short)
            mvarNumberOfSigners = value
        End Set
    End Property
    Public Property RegisteredAddress1 As String
        Get
            Return mvarRegisteredAddress1
        End Get
        Set(ByVal value As String)
            mvarRegisteredAddress1 = value
        End Set
    End Property
    Public Property RegisteredAddress2 As String
        Get
            Return mvarRegisteredAddress2
        End Get
        Set(ByVal value As String)
            mvarRegisteredAddress2 = value
        End Set
    End Property
    Public Property RegisteredAddress3 As String
        Get
            Return mvarRegisteredAddress3
        End Get
        Set(ByVal value As String)
            mvarRegisteredAddress3 = value
        End Set
    End Property
    Public Property RegisteredCountryCode As Integer
        Get
            Return mvarRegisteredCountryCode
        End Get
        Set(ByVal value As Integer)
            mvarRegisteredCountryCode = value
        End Set
    End Property
    Public Property RegisteredStateCode As Integer
        Get
            Return mvarRegisteredStateCode
        End Get
        Set(ByVal value As Integer)
            mvarRegisteredStateCode = value
        End Set
    End Property
    Public Property RegisteredCityCode As Integer
        Get
            Return mvarRegisteredCityCode
        End Get
        Set(ByVal value As Integer)
            mvarRegisteredCityCode = value
        End Set
    End Property
    Public Property RegisteredPinCode As Long
        Get
            Return mvarRegisteredPinCode
        End Get
        Set(ByVal value As Long)
            mvarRegisteredPinCode = value
        End Set
    End Property
    Public Property Solicitors As String
        Get
            Return mvarSolicitors
        End Get
        Set(ByVal value As String)
            mvarSolicitors = value
        End Set
    End Property
    Public Property Accountants As String
        Get
            Return mvarAccountants
        End Get
        Set(ByVal value As String)
            mvarAccountants = value
        End Set
    End Property
    Public Property NatureOfBusiness As String
        Get
            Return mvarNatureOfBusiness
        End Get
        Set(ByVal value As String)
            mvarNatureOfBusiness = value
        End Set
    End Property
#Region "Customer Preference Accounts"
    Public Property TreasuryAccount As String
        Get
            Return mvarTreasuryAccount
        End Get
        Set(ByVal value As String)
            mvarTreasuryAccount = value
        End Set
    End Property
    Public Property TreasuryAccountOther As String
        Get
            Return mvarTreasuryAccountOther
        End Get
        Set(ByVal value As String)
            mvarTreasuryAccountOther = value
        End Set
    End Property
    Public Property CurrentAccount As String
        Get
            Return mvarCurrentAccount
        End Get
        Set(ByVal value As String)
            mvarCurrentAccount = value
        End Set
    End Property
    Public Property CurrentAccountOther As String
        Get
            Return mvarCurrentAccountOther
        End Get
        Set(ByVal value As String)
            mvarCurrentAccountOther = value
        End Set
    End Property
    Public Property SavingsAccount As String
        Get
            Return mvarSavingsAccount
        End Get
        Set(ByVal value As String)
            mvarSavingsAccount = value
        End Set
    End Property
    Public Property SavingsAccountOther As String
        Get
            Return mvarSavingsAccountOther
        End Get
        Set(ByVal value As String)
            mvarSavingsAccountOther = value
        End Set
    End Property
    Public Property BullionAccount As String
        Get
            Return mvarBullionAccount
        End Get
        Set(ByVal value As String)
            mvarBullionAccount = value
        End Set
    End Property
    Public Property BullionAccountOther As String
        Get
            Return mvarBullionAccountOther
        End Get
        Set(ByVal value As String)
            mvarBullionAccountOther = value
        End Set
    End Property
    Public Property MerchantAccount As String
        Get
            Return mvarMerchantAccount
        End Get
        Set(ByVal value As String)
            mvarMerchantAccount = value
        End Set
    End Property
    Public Property MerchantAccountOther As String
        Get
            Return mvarMerchantAccountOther
        End Get
        Set(ByVal value As String)
            mvarMerchantAccountOther = value
        End Set
    End Property
#End Region
    Public Property NumberOfPartners As Short
        Get
            Return mvarNumberOfPartners
        End Get
        Set(ByVal value As Short)
            mvarNumberOfPartners = value
        End Set
    End Property
    Public Property AnnualTurnover As Decimal
        Get
            Return mvarAnnualTurnover
        End Get
        Set(ByVal value As Decimal)
            mvarAnnualTurnover = value
        End Set
    End Property
    Public Property MonthPayintoyourAccount As Decimal
        Get
            Return mvarMonthPayintoyourAccount
        End Get
        Set(ByVal value As Decimal)
            mvarMonthPayintoyourAccount = value
        End Set
    End Property
    Public Property NextFinancialYearEnd As Date
        Get
            Return mvarNextFinancialYearEnd
        End Get
        Set(ByVal value As Date)
            mvarNextFinancialYearEnd = value
        End Set
    End Property
    Public Property FuturePaymentMode As String
        Get
            Return mvarFuturePaymentMode
        End Get
        Set(ByVal value As String)
            mvarFuturePaymentMode = value
        End Set
    End Property
    Public Property SourceOfFund As String
        Get
            Return mvarSourceOfFund
        End Get
        Set(ByVal value As String)
            mvarSourceOfFund = value
        End Set
    End Property
    Public Property SourceOfFundOther As String
        Get
            Return mvarSourceOfFundOther
        End Get
        Set(ByVal value As String)
            mvarSourceOfFundOther = value
        End Set
    End Property
    Public Property AccessCode As String
        Get
            Return mvarAccessCode
        End Get
        Set(ByVal value As String)
            mvarAccessCode = value
        End Set
    End Property
    Public Property EntryTime As Date
        Get
            Return mvarEntryTime
        End Get
        Set(ByVal value As Date)
            mvarEntryTime = value
        End Set
    End Property
    Public Property ClientIP As String
        Get
            Return mvarClientIP
        End Get
        Set(ByVal value As String)
            mvarClientIP = value
        End Set
    End Property
    Public Property MacAuto As Integer
        Get
            Return mvarMacAuto
        End Get
        Set(ByVal value As Integer)
            mvarMacAuto = value
        End Set
    End Property
    Public Property AppServerName As String
        Get
            Return mvarAppServerName
        End Get
        Set(ByVal value As String)
            mvarAppServerName = value
        End Set
    End Property
    ''' <summary>
    ''' No range check on the status value. Like the other Short fields, a 0 cannot be told apart
    ''' from an unset status after a save and reload.
    ''' </summary>
    Public Property ReviewStatus As Short
        Get
            Return mvarReviewStatus
        End Get
        Set(ByVal value As Short)
            mvarReviewStatus = value
        End Set
    End Property
    Public Property ReviewRemarks As String
        Get
            Return mvarReviewRemarks
        End Get
        Set(ByVal value As String)
            mvarReviewRemarks = value
        End Set
    End Property
    Public Property ReviewOpr As Integer
        Get
            Return mvarReviewOpr
        End Get
        Set(ByVal value As Integer)
            mvarReviewOpr = value
        End Set
    End Property
    Public Property ReviewDate As Date
        Get
            Return mvarReviewDate
        End Get
        Set(ByVal value As Date)
            mvarReviewDate = value
        End Set
    End Property
    Public Property ReviewTime As Date
        Get
            Return mvarReviewTime
        End Get
        Set(ByVal value As Date)
            mvarReviewTime = value
        End Set
    End Property
    Public Property ReviewNode As Integer
        Get
            Return mvarReviewNode
        End Get
        Set(ByVal value As Integer)
            mvarReviewNode = value
        End Set
    End Property
    Public Property BranchCode As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property
    Public Property AuthoriseRemarks As String
        Get
            Return mvarAuthoriseRemarks
        End Get
        Set(ByVal value As String)
            mvarAuthoriseRemarks = value
        End Set
    End Property
    Public Property AuthoriseOpr As Integer
        Get
            Return mvarAuthoriseOpr
        End Get
        Set(ByVal value As Integer)
            mvarAuthoriseOpr = value
        End Set
    End Property
    Public Property AuthoriseDate As Date
        Get
            Return mvarAuthoriseDate
        End Get
        Set(ByVal value As Date)
            mvarAuthoriseDate = value
        End Set
    End Property
    Public Property AuthoriseTime As Date
        Get
            Return mvarAuthoriseTime
        End Get
        Set(ByVal value As Date)
            mvarAuthoriseTime = value
        End Set
    End Property
    Public Property AuthoriseNode As Integer
        Get
            Return mvarAuthoriseNode
        End Get
        Set(ByVal value As Integer)
            mvarAuthoriseNode = value
        End Set
    End Property

    'Customer  and Account Created for CustomerApplication
    Public Property CustNo As Integer
        Get
            Return mvarCustNo
        End Get
        Set(value As Integer)
            mvarCustNo = value
        End Set
    End Property
    Public Property AcNoList As String
        Get
            ' Assigning to the property name sets the getter's return value, with the same effect
            ' as Return mvarAcNoList.
            AcNoList = mvarAcNoList
        End Get
        Set(value As String)
            mvarAcNoList = value
        End Set
    End Property
    Public Property RegionCode As Short
        Get
            ' Same return-by-name form as AcNoList, giving the field's current value.
            RegionCode = mvarRegionCode
        End Get
        Set(value As Short)
            mvarRegionCode = value
        End Set
    End Property

#End Region 'Public Proerties
    ''' <summary>
    ''' Copies the first row of rsMain into the fields. It assumes rsMain holds at least one row:
    ''' GetRecordByAuto calls it only then, and InsertUpdateRecord calls it after saving a row it
    ''' made sure exists. Each nullable column is read through IIf, which evaluates both arms, so
    ''' the column is read twice. The Object result is then converted to the field's type on
    ''' assignment, so a value that does not fit, such as a number beyond Short range for a Short
    ''' field, throws and is wrapped below.
    ''' </summary>
    Private Sub FillProperties()
        Try
            ' Rows(0) is read by position. An empty table throws here and the error is wrapped,
            ' and any rows after the first are ignored.
            With rsMain.Rows(0)
                ' No IsDBNull guard. The Auto column must hold a value, because DBNull cannot
                ' convert to Integer.
                mvarAuto = .Item("Auto")
                ' Example: a NULL Name becomes "", and FillRS turns that "" back into NULL, so
                ' string columns keep their nulls across a round trip.
                mvarName = IIf(IsDBNull(.Item("Name")), "", .Item("Name"))
                mvarTaxID = IIf(IsDBNull(.Item("TaxID")), "", .Item("TaxID"))
                mvarTradeName = IIf(IsDBNull(.Item("TradeName")), "", .Item("TradeName"))
                mvarOwnershipType = IIf(IsDBNull(.Item("OwnershipType")), "", .Item("OwnershipType"))
                mvarAddress1 = IIf(IsDBNull(.Item("Address1")), "", .Item("Address1"))
                mvarAddress2 = IIf(IsDBNull(.Item("Address2")), "", .Item("Address2"))
                mvarAddress3 = IIf(IsDBNull(.Item("Address3")), "", .Item("Address3"))
                ' Numeric NULLs become 0. A stored 0 also loads as 0, so after loading the two
                ' cases cannot be told apart.
                mvarCountryCode = IIf(IsDBNull(.Item("CountryCode")), 0, .Item("CountryCode"))
                mvarStateCode = IIf(IsDBNull(.Item("StateCode")), 0, .Item("StateCode"))
                mvarCityCode = IIf(IsDBNull(.Item("CityCode")), 0, .Item("CityCode"))
                mvarPinCode = IIf(IsDBNull(.Item("PinCode")), 0, .Item("PinCode"))
                mvarBusinessPhone = IIf(IsDBNull(.Item("BusinessPhone")), "", .Item("BusinessPhone"))
                mvarFAX = IIf(IsDBNull(.Item("FAX")), "", .Item("FAX"))
                mvarWebsite = IIf(IsDBNull(.Item("Website")), "", .Item("Website"))
                mvarPrimaryBusinessContact = IIf(IsDBNull(.Item("PrimaryBusinessContact")), "", .Item("PrimaryBusinessContact"))
                mvarPrimaryContactPhone = IIf(IsDBNull(.Item("PrimaryContactPhone")), "", .Item("PrimaryContactPhone"))
                mvarPrimaryContactPhoneExt = IIf(IsDBNull(.Item("PrimaryContactPhoneExt")), "", .Item("PrimaryContactPhoneExt"))
                mvarPrimaryContactEmail = IIf(IsDBNull(.Item("PrimaryContactEmail")), "", .Item("PrimaryContactEmail"))
                ' Dates skip the IIf pattern. GetDateFromDB receives the raw column value, DBNull
                ' included.
                mvarPrimaryContactDateOfBirth = GetDateFromDB(.Item("PrimaryContactDateOfBirth"))
                mvarTypeOfBusiness = IIf(IsDBNull(.Item("TypeOfBusiness")), "", .Item("TypeOfBusiness"))
                mvarNumberOfEmployees = IIf(IsDBNull(.Item("NumberOfEmployees")), 0, .Item("NumberOfEmployees"))
                mvarEstimatedAnnualRevenue = IIf(IsDBNull(.Item("EstimatedAnnualRevenue")), 0, .Item("EstimatedAnnualRevenue"))
                mvarPrinciple1 = IIf(IsDBNull(.Item("Principle1")), "", .Item("Principle1"))
                mvarPrinciple1PassportNo = IIf(IsDBNull(.Item("Principle1PassportNo")), "", .Item("Principle1PassportNo"))
                mvarPrinciple2 = IIf(IsDBNull(.Item("Principle2")), "", .Item("Principle2"))
                mvarPrinciple2PassportNo = IIf(IsDBNull(.Item("Principle2PassportNo")), "", .Item("Principle2PassportNo"))
                mvarBusinessTreasury = IIf(IsDBNull(.Item("BusinessTreasury")), 0, .Item("BusinessTreasury"))
                mvarInstitutionalTreasury = IIf(IsDBNull(.Item("InstitutionalTreasury")), 0, .Item("InstitutionalTreasury"))
                mvarEFunds = IIf(IsDBNull(.Item("EFunds")), 0, .Item("EFunds"))
                mvarTotalCashManager = IIf(IsDBNull(.Item("TotalCashManager")), 0, .Item("TotalCashManager"))
                mvarBusinessMoneyMarket = IIf(IsDBNull(.Item("BusinessMoneyMarket")), 0, .Item("BusinessMoneyMarket"))
                mvarBusinessTimeDeposit = IIf(IsDBNull(.Item("BusinessTimeDeposit")), 0, .Item("BusinessTimeDeposit"))
                mvarLetterOfCreditGuarantee = IIf(IsDBNull(.Item("LetterOfCreditGuarantee")), 0, .Item("LetterOfCreditGuarantee"))
                mvarTotalBanking = IIf(IsDBNull(.Item("TotalBanking")), 0, .Item("TotalBanking"))
                mvarTotalCard = IIf(IsDBNull(.Item("TotalCard")), 0, .Item("TotalCard"))
                mvarTotalInsurance = IIf(IsDBNull(.Item("TotalInsurance")), 0, .Item("TotalInsurance"))
                mvarTotalWealth = IIf(IsDBNull(.Item("TotalWealth")), 0, .Item("TotalWealth"))
                mvarBlueCard = IIf(IsDBNull(.Item("BlueCard")), 0, .Item("BlueCard"))
                mvarBlueCardPinNo = IIf(IsDBNull(.Item("BlueCardPinNo")), "", .Item("BlueCardPinNo"))
                mvarCardIssueToMembers = IIf(IsDBNull(.Item("CardIssueToMembers")), 0, .Item("CardIssueToMembers"))
                mvarNoOfCardsIssueToMembers = IIf(IsDBNull(.Item("NoOfCardsIssueToMembers")), 0, .Item("NoOfCardsIssueToMembers"))
                mvarOrderOfChecks = IIf(IsDBNull(.Item("OrderOfChecks")), 0, .Item("OrderOfChecks"))
                mvarMarketingCode = IIf(IsDBNull(.Item("MarketingCode")), "", .Item("MarketingCode"))
                mvarBrokerCode = IIf(IsDBNull(.Item("BrokerCode")), "", .Item("BrokerCode"))
                mvarNumberOfSigners = IIf(IsDBNull(.Item("NumberOfSigners")), 0, .Item("NumberOfSigners"))
                mvarRegisteredAddress1 = IIf(IsDBNull(.Item("RegisteredAddress1")), "", .Item("RegisteredAddress1"))
                mvarRegisteredAddress2 = IIf(IsDBNull(.Item("RegisteredAddress2")), "", .Item("RegisteredAddress2"))
                mvarRegisteredAddress3 = IIf(IsDBNull(.Item("RegisteredAddress3")), "", .Item("RegisteredAddress3"))
                mvarRegisteredCountryCode = IIf(IsDBNull(.Item("RegisteredCountryCode")), 0, .Item("RegisteredCountryCode"))
                mvarRegisteredStateCode = IIf(IsDBNull(.Item("RegisteredStateCode")), 0, .Item("RegisteredStateCode"))
                mvarRegisteredCityCode = IIf(IsDBNull(.Item("RegisteredCityCode")), 0, .Item("RegisteredCityCode"))
                mvarRegisteredPinCode = IIf(IsDBNull(.Item("RegisteredPinCode")), 0, .Item("RegisteredPinCode"))
                mvarSolicitors = IIf(IsDBNull(.Item("Solicitors")), "", .Item("Solicitors"))
                mvarAccountants = IIf(IsDBNull(.Item("Accountants")), "", .Item("Accountants"))
                mvarNatureOfBusiness = IIf(IsDBNull(.Item("NatureOfBusiness")), "", .Item("NatureOfBusiness"))
                mvarTreasuryAccount = IIf(IsDBNull(.Item("TreasuryAccount")), "", .Item("TreasuryAccount"))
                mvarTreasuryAccountOther = IIf(IsDBNull(.Item("TreasuryAccountOther")), "", .Item("TreasuryAccountOther"))
                mvarCurrentAccount = IIf(IsDBNull(.Item("CurrentAccount")), "", .Item("CurrentAccount"))
                mvarCurrentAccountOther = IIf(IsDBNull(.Item("CurrentAccountOther")), "", .Item("CurrentAccountOther"))
                mvarSavingsAccount = IIf(IsDBNull(.Item("SavingsAccount")), "", .Item("SavingsAccount"))
                mvarSavingsAccountOther = IIf(IsDBNull(.Item("SavingsAccountOther")), "", .Item("SavingsAccountOther"))
                mvarBullionAccount = IIf(IsDBNull(.Item("BullionAccount")), "", .Item("BullionAccount"))
                mvarBullionAccountOther = IIf(IsDBNull(.Item("BullionAccountOther")), "", .Item("BullionAccountOther"))
                mvarMerchantAccount = IIf(IsDBNull(.Item("MerchantAccount")), "", .Item("MerchantAccount"))
                mvarMerchantAccountOther = IIf(IsDBNull(.Item("MerchantAccountOther")), "", .Item("MerchantAccountOther"))
                mvarNumberOfPartners = IIf(IsDBNull(.Item("NumberOfPartners")), 0, .Item("NumberOfPartners"))
                mvarAnnualTurnover = IIf(IsDBNull(.Item("AnnualTurnover")), 0, .Item("AnnualTurnover"))
                mvarMonthPayintoyourAccount = IIf(IsDBNull(.Item("MonthPayintoyourAccount")), 0, .Item("MonthPayintoyourAccount"))
                mvarNextFinancialYearEnd = GetDateFromDB(.Item("NextFinancialYearEnd"))
                mvarFuturePaymentMode = IIf(IsDBNull(.Item("FuturePaymentMode")), "", .Item("FuturePaymentMode"))
                mvarSourceOfFund = IIf(IsDBNull(.Item("SourceOfFund")), "", .Item("SourceOfFund"))
                mvarSourceOfFundOther = IIf(IsDBNull(.Item("SourceOfFundOther")), "", .Item("SourceOfFundOther"))
                mvarAccessCode = IIf(IsDBNull(.Item("AccessCode")), "", .Item("AccessCode"))
                mvarEntryTime = GetDateFromDB(.Item("EntryTime"))
                mvarClientIP = IIf(IsDBNull(.Item("ClientIP")), "", .Item("ClientIP"))
                mvarMacAuto = IIf(IsDBNull(.Item("MacAuto")), 0, .Item("MacAuto"))
                mvarAppServerName = IIf(IsDBNull(.Item("AppServerName")), "", .Item("AppServerName"))
                mvarReviewStatus = IIf(IsDBNull(.Item("ReviewStatus")), 0, .Item("ReviewStatus"))
                mvarReviewRemarks = IIf(IsDBNull(.Item("ReviewRemarks")), "", .Item("ReviewRemarks"))
                mvarReviewOpr = IIf(IsDBNull(.Item("ReviewOpr")), 0, .Item("ReviewOpr"))
                mvarReviewDate = GetDateFromDB(.Item("ReviewDate"))
                mvarReviewTime = GetDateFromDB(.Item("ReviewTime"))
                mvarReviewNode = IIf(IsDBNull(.Item("ReviewNode")), 0, .Item("ReviewNode"))
                mvarBranchCode = IIf(IsDBNull(.Item("BranchCode")), 0, .Item("BranchCode"))
                mvarAuthoriseRemarks = IIf(IsDBNull(.Item("AuthoriseRemarks")), "", .Item("AuthoriseRemarks"))
                mvarAuthoriseOpr = IIf(IsDBNull(.Item("AuthoriseOpr")), 0, .Item("AuthoriseOpr"))
                mvarAuthoriseDate = GetDateFromDB(.Item("AuthoriseDate"))
                mvarAuthoriseTime = GetDateFromDB(.Item("AuthoriseTime"))
                mvarAuthoriseNode = IIf(IsDBNull(.Item("AuthoriseNode")), 0, .Item("AuthoriseNode"))
                ' CustNo and AcNoList are read back here as well, so after InsertUpdateRecord they
                ' show whatever the saved row holds.
                mvarCustNo = IIf(IsDBNull(.Item("CustNo")), 0, .Item("CustNo"))
                mvarAcNoList = IIf(IsDBNull(.Item("AcNoList")), "", .Item("AcNoList"))
                ' RegionCode is a Short, so a column value outside Short range fails at this
                ' assignment.
                mvarRegionCode = IIf(IsDBNull(.Item("RegionCode")), 0, .Item("RegionCode"))
            End With
        Catch ex As Exception
            ' Callers receive whatever LANVOVEXError returns, built from ex and tagged with the method
            ' name, rather than ex itself.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Copies every field into rsMain.Rows(0), column for column, mirroring FillProperties. rsMain
    ''' must already hold a row with all these columns; InsertUpdateRecord supplies either the row
    ''' from an earlier load or a freshly added one. Strings equal to "" and numbers equal to 0
    ''' become DBNull.Value. Because VB string comparison treats Nothing as equal to "", a string
    ''' field that was never set is also written as NULL.
    ''' </summary>
    Private Sub FillRS()
        Try
            With rsMain.Rows(0)
                ' Auto is written unchanged and gets no NULL mapping, so an insert carries
                ' whatever Auto the caller left, which is 0 by default.
                .Item("Auto") = mvarAuto
                .Item("Name") = IIf(mvarName = "", DBNull.Value, mvarName)
                .Item("TaxID") = IIf(mvarTaxID = "", DBNull.Value, mvarTaxID)
                .Item("TradeName") = IIf(mvarTradeName = "", DBNull.Value, mvarTradeName)
                .Item("OwnershipType") = IIf(mvarOwnershipType = "", DBNull.Value, mvarOwnershipType)
                .Item("Address1") = IIf(mvarAddress1 = "", DBNull.Value, mvarAddress1)
                .Item("Address2") = IIf(mvarAddress2 = "", DBNull.Value, mvarAddress2)
                .Item("Address3") = IIf(mvarAddress3 = "", DBNull.Value, mvarAddress3)
                ' Worked example: a CountryCode of 0 gives DBNull.Value and a CountryCode of 91
                ' gives 91. The same rule applies to every numeric column below.
                .Item("CountryCode") = IIf(mvarCountryCode = 0, DBNull.Value, mvarCountryCode)
                .Item("StateCode") = IIf(mvarStateCode = 0, DBNull.Value, mvarStateCode)
                .Item("CityCode") = IIf(mvarCityCode = 0, DBNull.Value, mvarCityCode)
                .Item("PinCode") = IIf(mvarPinCode = 0, DBNull.Value, mvarPinCode)
                .Item("BusinessPhone") = IIf(mvarBusinessPhone = "", DBNull.Value, mvarBusinessPhone)
                .Item("FAX") = IIf(mvarFAX = "", DBNull.Value, mvarFAX)
                .Item("Website") = IIf(mvarWebsite = "", DBNull.Value, mvarWebsite)
                .Item("PrimaryBusinessContact") = IIf(mvarPrimaryBusinessContact = "", DBNull.Value, mvarPrimaryBusinessContact)
                .Item("PrimaryContactPhone") = IIf(mvarPrimaryContactPhone = "", DBNull.Value, mvarPrimaryContactPhone)
                .Item("PrimaryContactPhoneExt") = IIf(mvarPrimaryContactPhoneExt = "", DBNull.Value, mvarPrimaryContactPhoneExt)
                .Item("PrimaryContactEmail") = IIf(mvarPrimaryContactEmail = "", DBNull.Value, mvarPrimaryContactEmail)
                ' GetDateForDB decides the stored form of each Date field; FillRS applies no check
                ' of its own to dates.
                .Item("PrimaryContactDateOfBirth") = GetDateForDB(mvarPrimaryContactDateOfBirth)
                .Item("TypeOfBusiness") = IIf(mvarTypeOfBusiness = "", DBNull.Value, mvarTypeOfBusiness)
                .Item("NumberOfEmployees") = IIf(mvarNumberOfEmployees = 0, DBNull.Value, mvarNumberOfEmployees)
                .Item("EstimatedAnnualRevenue") = IIf(mvarEstimatedAnnualRevenue = 0, DBNull.Value, mvarEstimatedAnnualRevenue)
                .Item("Principle1") = IIf(mvarPrinciple1 = "", DBNull.Value, mvarPrinciple1)
                .Item("Principle1PassportNo") = IIf(mvarPrinciple1PassportNo = "", DBNull.Value, mvarPrinciple1PassportNo)
                .Item("Principle2") = IIf(mvarPrinciple2 = "", DBNull.Value, mvarPrinciple2)
                .Item("Principle2PassportNo") = IIf(mvarPrinciple2PassportNo = "", DBNull.Value, mvarPrinciple2PassportNo)
                .Item("BusinessTreasury") = IIf(mvarBusinessTreasury = 0, DBNull.Value, mvarBusinessTreasury)
                .Item("InstitutionalTreasury") = IIf(mvarInstitutionalTreasury = 0, DBNull.Value, mvarInstitutionalTreasury)
                .Item("EFunds") = IIf(mvarEFunds = 0, DBNull.Value, mvarEFunds)
                .Item("TotalCashManager") = IIf(mvarTotalCashManager = 0, DBNull.Value, mvarTotalCashManager)
                .Item("BusinessMoneyMarket") = IIf(mvarBusinessMoneyMarket = 0, DBNull.Value, mvarBusinessMoneyMarket)
                .Item("BusinessTimeDeposit") = IIf(mvarBusinessTimeDeposit = 0, DBNull.Value, mvarBusinessTimeDeposit)
                .Item("LetterOfCreditGuarantee") = IIf(mvarLetterOfCreditGuarantee = 0, DBNull.Value, mvarLetterOfCreditGuarantee)
                .Item("TotalBanking") = IIf(mvarTotalBanking = 0, DBNull.Value, mvarTotalBanking)
                .Item("TotalCard") = IIf(mvarTotalCard = 0, DBNull.Value, mvarTotalCard)
                .Item("TotalInsurance") = IIf(mvarTotalInsurance = 0, DBNull.Value, mvarTotalInsurance)
                .Item("TotalWealth") = IIf(mvarTotalWealth = 0, DBNull.Value, mvarTotalWealth)
                .Item("BlueCard") = IIf(mvarBlueCard = 0, DBNull.Value, mvarBlueCard)
                .Item("BlueCardPinNo") = IIf(mvarBlueCardPinNo = "", DBNull.Value, mvarBlueCardPinNo)
                .Item("CardIssueToMembers") = IIf(mvarCardIssueToMembers = 0, DBNull.Value, mvarCardIssueToMembers)
                .Item("NoOfCardsIssueToMembers") = IIf(mvarNoOfCardsIssueToMembers = 0, DBNull.Value, mvarNoOfCardsIssueToMembers)
                .Item("OrderOfChecks") = IIf(mvarOrderOfChecks = 0, DBNull.Value, mvarOrderOfChecks)
                .Item("MarketingCode") = IIf(mvarMarketingCode = "", DBNull.Value, mvarMarketingCode)
                .Item("BrokerCode") = IIf(mvarBrokerCode = "", DBNull.Value, mvarBrokerCode)
                .Item("NumberOfSigners") = IIf(mvarNumberOfSigners = 0, DBNull.Value, mvarNumberOfSigners)
                .Item("RegisteredAddress1") = IIf(mvarRegisteredAddress1 = "", DBNull.Value, mvarRegisteredAddress1)
                .Item("RegisteredAddress2") = IIf(mvarRegisteredAddress2 = "", DBNull.Value, mvarRegisteredAddress2)
                .Item("RegisteredAddress3") = IIf(mvarRegisteredAddress3 = "", DBNull.Value, mvarRegisteredAddress3)
                .Item("RegisteredCountryCode") = IIf(mvarRegisteredCountryCode = 0, DBNull.Value, mvarRegisteredCountryCode)
                .Item("RegisteredStateCode") = IIf(mvarRegisteredStateCode = 0, DBNull.Value, mvarRegisteredStateCode)
                .Item("RegisteredCityCode") = IIf(mvarRegisteredCityCode = 0, DBNull.Value, mvarRegisteredCityCode)
                .Item("RegisteredPinCode") = IIf(mvarRegisteredPinCode = 0, DBNull.Value, mvarRegisteredPinCode)
                .Item("Solicitors") = IIf(mvarSolicitors = "", DBNull.Value, mvarSolicitors)
                .Item("Accountants") = IIf(mvarAccountants = "", DBNull.Value, mvarAccountants)
                .Item("NatureOfBusiness") = IIf(mvarNatureOfBusiness = "", DBNull.Value, mvarNatureOfBusiness)
                .Item("TreasuryAccount") = IIf(mvarTreasuryAccount = "", DBNull.Value, mvarTreasuryAccount)
                .Item("TreasuryAccountOther") = IIf(mvarTreasuryAccountOther = "", DBNull.Value, mvarTreasuryAccountOther)
                .Item("CurrentAccount") = IIf(mvarCurrentAccount = "", DBNull.Value, mvarCurrentAccount)
                .Item("CurrentAccountOther") = IIf(mvarCurrentAccountOther = "", DBNull.Value, mvarCurrentAccountOther)
                .Item("SavingsAccount") = IIf(mvarSavingsAccount = "", DBNull.Value, mvarSavingsAccount)
                .Item("SavingsAccountOther") = IIf(mvarSavingsAccountOther = "", DBNull.Value, mvarSavingsAccountOther)
                .Item("BullionAccount") = IIf(mvarBullionAccount = "", DBNull.Value, mvarBullionAccount)
                .Item("BullionAccountOther") = IIf(mvarBullionAccountOther = "", DBNull.Value, mvarBullionAccountOther)
                .Item("MerchantAccount") = IIf(mvarMerchantAccount = "", DBNull.Value, mvarMerchantAccount)
                .Item("MerchantAccountOther") = IIf(mvarMerchantAccountOther = "", DBNull.Value, mvarMerchantAccountOther)
                .Item("NumberOfPartners") = IIf(mvarNumberOfPartners = 0, DBNull.Value, mvarNumberOfPartners)
                .Item("AnnualTurnover") = IIf(mvarAnnualTurnover = 0, DBNull.Value, mvarAnnualTurnover)
                .Item("MonthPayintoyourAccount") = IIf(mvarMonthPayintoyourAccount = 0, DBNull.Value, mvarMonthPayintoyourAccount)
                .Item("NextFinancialYearEnd") = GetDateForDB(mvarNextFinancialYearEnd)
                .Item("FuturePaymentMode") = IIf(mvarFuturePaymentMode = "", DBNull.Value, mvarFuturePaymentMode)
                .Item("SourceOfFund") = IIf(mvarSourceOfFund = "", DBNull.Value, mvarSourceOfFund)
                .Item("SourceOfFundOther") = IIf(mvarSourceOfFundOther = "", DBNull.Value, mvarSourceOfFundOther)
                .Item("AccessCode") = IIf(mvarAccessCode = "", DBNull.Value, mvarAccessCode)
                .Item("EntryTime") = GetDateForDB(mvarEntryTime)
                .Item("ClientIP") = IIf(mvarClientIP = "", DBNull.Value, mvarClientIP)
                .Item("MacAuto") = IIf(mvarMacAuto = 0, DBNull.Value, mvarMacAuto)
                .Item("AppServerName") = IIf(mvarAppServerName = "", DBNull.Value, mvarAppServerName)
                .Item("ReviewStatus") = IIf(mvarReviewStatus = 0, DBNull.Value, mvarReviewStatus)
                .Item("ReviewRemarks") = IIf(mvarReviewRemarks = "", DBNull.Value, mvarReviewRemarks)
                .Item("ReviewOpr") = IIf(mvarReviewOpr = 0, DBNull.Value, mvarReviewOpr)
                .Item("ReviewDate") = GetDateForDB(mvarReviewDate)
                .Item("ReviewTime") = GetDateForDB(mvarReviewTime)
                .Item("ReviewNode") = IIf(mvarReviewNode = 0, DBNull.Value, mvarReviewNode)
                .Item("BranchCode") = IIf(mvarBranchCode = 0, DBNull.Value, mvarBranchCode)
                .Item("AuthoriseRemarks") = IIf(mvarAuthoriseRemarks = "", DBNull.Value, mvarAuthoriseRemarks)
                .Item("AuthoriseOpr") = IIf(mvarAuthoriseOpr = 0, DBNull.Value, mvarAuthoriseOpr)
                .Item("AuthoriseDate") = GetDateForDB(mvarAuthoriseDate)
                .Item("AuthoriseTime") = GetDateForDB(mvarAuthoriseTime)
                .Item("AuthoriseNode") = IIf(mvarAuthoriseNode = 0, DBNull.Value, mvarAuthoriseNode)
                .Item("CustNo") = IIf(mvarCustNo = 0, DBNull.Value, mvarCustNo)
                .Item("AcNoList") = IIf(mvarAcNoList = "", DBNull.Value, mvarAcNoList)
                .Item("RegionCode") = IIf(mvarRegionCode = 0, DBNull.Value, mvarRegionCode)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRS", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record whose key is pAutoNo and returns True only when at least one row comes
    ''' back. The data layer's table replaces rsMain in every case, even when it is empty, but only
    ''' a non-empty result is copied into the fields. On a miss, the fields therefore keep their
    ''' earlier values while rsMain no longer holds their row.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAutoNo As Integer) As Boolean
        ' Preset so that an empty result returns False without any further assignment.
        GetRecordByAuto = False
        Dim dAccountOpening As dAccountOpening
        Try
            ' A new data object is created on each call; rsMain is the only thing kept between
            ' calls.
            dAccountOpening = New dAccountOpening
            rsMain = dAccountOpening.GetRecordByAuto(pAutoNo)
            ' The row count decides the result. With 0 rows the return stays False; with 1 or
            ' more, Rows(0) is loaded into the fields.
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByAuto = True
            End If
        Catch ex As Exception
            ' Errors from the data call and from FillProperties both end up here. A FillProperties
            ' failure arrives already wrapped and passes through LANVOVEXError again under this
            ' method's name.
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        Finally
            ' Drops this method's reference to the data object on both the success and the error
            ' path.
            dAccountOpening = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the fields through dAccountOpening and returns that call's Boolean result. For an
    ''' update, the object must first be loaded with GetRecordByAuto so that rsMain holds the row to
    ''' overwrite. For an insert, or when nothing was ever loaded, the method builds a new row.
    ''' UpdateMode is ByRef but never assigned here, so the caller's value is unchanged.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim dAccountOpening As dAccountOpening
        Try
            dAccountOpening = New dAccountOpening
            ' The rsMain Is Nothing test treats an object that never loaded a record like an
            ' insert, whatever mode the caller passed, because FillRS needs a row to write into.
            If rsMain Is Nothing OrElse UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Calling GetRecordByAuto with -1 reloads rsMain from the data layer, which gives
                ' the table the column set that NewRow below needs. FillRS writes into Rows(0), so
                ' the added row is the one filled only when this lookup returns no rows. If it
                ' returned a row, that row would also be copied into the fields first, replacing
                ' values the caller had set.
                Call GetRecordByAuto(-1)
                ' NewRow creates a row with the table's columns and default values. It joins the
                ' table only through Rows.Add, which is what lets FillRS reach it as Rows(0).
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            ' Fields go into the row before the save. This order matters because FillProperties
            ' afterwards reads the same row back.
            FillRS()
            ' The whole table is handed to the data layer, not just the row, and its Boolean
            ' becomes this method's result.
            InsertUpdateRecord = dAccountOpening.InsertUpdateRecord(rsMain)
            ' Refreshes the fields from the row after saving, so any column the data layer set in
            ' the row, such as a new Auto value, becomes visible through the properties. If it
            ' changed nothing, this simply reloads what FillRS wrote, with NULLs coming back as ""
            ' and 0.
            FillProperties()
        Catch ex As Exception
            ' Failures from FillRS, FillProperties and the GetRecordByAuto call arrive already
            ' wrapped and pass through LANVOVEXError again under this method's name.
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dAccountOpening = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Names for base-type values passed to GetAcTypeAccountOpeningMapping. That method takes a
    ''' Short, so a member must be converted first; for example, Current becomes 3.
    ''' </summary>
    Public Enum enMappingBaseType
        Savings = 2
        Current = 3
        Treasury = 4
        BullionAccount = 5
    End Enum
    ''' <summary>
    ''' Asks dAccountOpening for the account type mapped to a base type and currency, and returns
    ''' its Integer unchanged. It reads and writes none of the fields or rsMain, so it can be called
    ''' at any point, whether a record is loaded or not.
    ''' </summary>
    Public Function GetAcTypeAccountOpeningMapping(ByVal pBaseType As Short, ByVal pCurrencyCode As String) As Integer
        Try
            ' Created inside the Try, so a failure while constructing the data object is also
            ' wrapped with this method's name.
            Dim mData As New dAccountOpening
            GetAcTypeAccountOpeningMapping = mData.GetAcTypeAccountOpeningMapping(pBaseType, pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcTypeAccountOpeningMapping", gModuleName)
        End Try
    End Function
End Class
