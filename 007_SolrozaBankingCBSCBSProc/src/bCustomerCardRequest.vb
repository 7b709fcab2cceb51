' Loads one card-request row into typed properties, lets callers change them, and writes them back
' through the data-access class dCustomerCardRequest. A set of pass-through methods forwards list
' and lookup queries to that same class. The three Get methods replace the shared rsMain table
' with a query result and, when it has a row, copy row 0 into the properties through
' FillProperties. InsertUpdateRecord works the other way: it makes sure rsMain holds a table, adds
' a row for inserts, copies the properties into row 0 through FillRs and hands the table to the
' data layer, so an update depends on an earlier Get having left the loaded row in rsMain. NULL
' columns load as 0, an empty string or whatever GetDateFromDB yields, many 0 or empty values save
' as NULL, and Option Strict Off lets the Object values from DataRow items and IIf be assigned to
' typed properties without casts.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' One customer card request. The properties mirror the columns of a single request row, and every
''' database call goes through dCustomerCardRequest. Each method rethrows failures through LANVOVEXError
''' with its own name.
''' </summary>
Public Class bCustomerCardRequest
	Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError by every method so that rethrown errors name this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerCardRequest"

    ''' <summary>
    ''' Key of the request row, read from and written to the column named Auto; InsertUpdateRecord
    ''' reloads it from the table after the data layer has saved it.
    ''' </summary>
    Private mvarAuto As Integer
	Private mvarBranchCode As Integer
	Private mvarCustNo As Integer
	''' <summary>
	''' Primary account number, always written as its value; the AcNo2 to AcNo6 slots further down
	''' are saved as NULL when left at 0.
	''' </summary>
	Private mvarAcNo As Long
	''' <summary>
	''' Date fields pass through GetDateFromDB on load and GetDateForDB on save, instead of the IIf
	''' null checks used for the other columns.
	''' </summary>
	Private mvarRecordDate As Date
	Private mvarInstitutionNumber As Long
	Private mvarEmbossLine1 As String
	Private mvarEmbossLine2 As String
	''' <summary>
	''' Held as a Double; FillRs saves 0 as NULL, and a NULL loads back as 0, so 0 and NULL cannot
	''' be told apart after a round trip.
	''' </summary>
	Private mvarIDNumber As Double
	Private mvarBirthPlace As String
	Private mvarClientLanguage As Integer
	Private mvarEmploymentStatus As Integer
	Private mvarServiceContactID As Integer
	Private mvarConditionSet As Integer
	''' <summary>
	''' Written to ClientLimit with no NULL mapping, so a limit loaded from NULL as 0 is saved back
	''' as 0.
	''' </summary>
	Private mvarClientLimit As Decimal
	Private mvarLimitCurrency As Integer
	Private mvarSettlementMethod As Integer
	Private mvarClientLevel As Integer
	Private mvarBillingLevel As Integer
	Private mvarParentApllNumber As Double
	Private mvarContractReference As String
	Private mvarInstitutionAccountOfficer As String
	Private mvarProviderAccountOfficer As String
	''' <summary>
	''' Card numbers are Decimal; CardNumber and NewCardNumber are both saved as NULL when 0.
	''' </summary>
	Private mvarCardNumber As Decimal
	Private mvarExpiryDate As Date
	Private mvarNewCardNumber As Decimal
	Private mvarNewExpiryDate As Date
	Private mvarCharge As String
	Private mvarCardProdStatus As Integer
	Private mvarNewEmbossName As String
	''' <summary>
	''' Backs the OperatorId property, which maps to the column named Operator.
	''' </summary>
	Private mvarOperator As Integer
	Private mvarEntryTime As DateTime
	Private mvarEntryNode As Integer
	''' <summary>
	''' Short flag; like Status it is saved as NULL when 0.
	''' </summary>
	Private mvarAuthorised As Short
	Private mvarSupervisor As Integer
	Private mvarAuthorisedTime As DateTime
	Private mvarAuthoNode As Integer
	Private mvarStatus As Short
	Private mvarResponseAuto As Integer
	Private mvarChannelID As Integer
	Private mvarCardCategory As Short
	Private mvarMotherMaidenName As String
	Private mvarResidentStatus As Integer
	Private mvarCompanyName As String
	Private mvarOccupation As Integer
	Private mvarTimeWithEmployer As Integer
	Private mvarIncome As Integer
	Private mvarDateOfApplication As Date
	Private mvarMemo As String
	Private mvarOtherAdr1 As String
	Private mvarOtherAdr2 As String
	Private mvarOtherAdr3 As String
	Private mvarOtherAdr4 As String
	Private mvarOtherAdr5 As String
	Private mvarOtherPostCode As String
	Private mvarOtherClientCity As String
	Private mvarOtherEmail As String
	Private mvarIsSupplementReq As Short
	Private mvarSupplementName As String
	Private mvarSupplementRelation As Integer
	Private mvarSupplementEmbossLine1 As String
	Private mvarSupplementEmbossLine2 As String
	''' <summary>
	''' Amount saved as NULL when 0 and loaded as 0 from NULL.
	''' </summary>
	Private mvarFreezeAmt As Decimal
	Private mvarAcNo2 As Long
	Private mvarAcNo3 As Long
	Private mvarAcNo4 As Long
	Private mvarAcNo5 As Long
	Private mvarAcNo6 As Long

    ''' <summary>
    ''' Table from the latest Get call or from InsertUpdateRecord, and the only state shared by the
    ''' load, save and fill routines. Only row 0 is ever read or written. It stays Nothing until the
    ''' first Get or save.
    ''' </summary>
    Private rsMain As DataTable


    ''' <summary>
    ''' Named Auto_Renamed, but FillProperties and FillRs map it to the Auto column.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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
	Public Property CustNo() As Integer
		Get
			CustNo = mvarCustNo
		End Get
		Set(ByVal Value As Integer)
			mvarCustNo = Value
		End Set
	End Property

    Public Property AcNo() As Long
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAcNo = Value
        End Set
    End Property

    Public Property RecordDate() As Date
        Get
            RecordDate = mvarRecordDate
        End Get
        Set(ByVal Value As Date)
            mvarRecordDate = Value
        End Set
    End Property
	Public Property InstitutionNumber() As Long
		Get
			InstitutionNumber = mvarInstitutionNumber
		End Get
		Set(ByVal Value As Long)
			mvarInstitutionNumber = Value
		End Set
	End Property
	Public Property EmbossLine1() As String
		Get
			EmbossLine1 = mvarEmbossLine1
		End Get
		Set(ByVal Value As String)
			mvarEmbossLine1 = Value
		End Set
	End Property
	Public Property EmbossLine2() As String
		Get
			EmbossLine2 = mvarEmbossLine2
		End Get
		Set(ByVal Value As String)
			mvarEmbossLine2 = Value
		End Set
	End Property
	Public Property IDNumber() As Double
		Get
			IDNumber = mvarIDNumber
		End Get
		Set(ByVal Value As Double)
			mvarIDNumber = Value
		End Set
	End Property
	Public Property BirthPlace() As String
		Get
			BirthPlace = mvarBirthPlace
		End Get
		Set(ByVal Value As String)
			mvarBirthPlace = Value
		End Set
	End Property
	Public Property ClientLanguage() As Integer
		Get
			ClientLanguage = mvarClientLanguage
		End Get
		Set(ByVal Value As Integer)
			mvarClientLanguage = Value
		End Set
	End Property
	Public Property EmploymentStatus() As Integer
		Get
			EmploymentStatus = mvarEmploymentStatus
		End Get
		Set(ByVal Value As Integer)
			mvarEmploymentStatus = Value
		End Set
	End Property
	Public Property ServiceContactID() As Integer
		Get
			ServiceContactID = mvarServiceContactID
		End Get
		Set(ByVal Value As Integer)
			mvarServiceContactID = Value
		End Set
	End Property
	Public Property ConditionSet() As Integer
		Get
			ConditionSet = mvarConditionSet
		End Get
		Set(ByVal Value As Integer)
			mvarConditionSet = Value
		End Set
	End Property
	Public Property ClientLimit() As Decimal
		Get
			ClientLimit = mvarClientLimit
		End Get
		Set(ByVal Value As Decimal)
			mvarClientLimit = Value
		End Set
	End Property
	Public Property LimitCurrency() As Integer
		Get
			LimitCurrency = mvarLimitCurrency
		End Get
		Set(ByVal Value As Integer)
			mvarLimitCurrency = Value
		End Set
	End Property
	Public Property SettlementMethod() As Integer
		Get
			SettlementMethod = mvarSettlementMethod
		End Get
		Set(ByVal Value As Integer)
			mvarSettlementMethod = Value
		End Set
	End Property
	Public Property ClientLevel() As Integer
		Get
			ClientLevel = mvarClientLevel
		End Get
		Set(ByVal Value As Integer)
			mvarClientLevel = Value
		End Set
	End Property
	Public Property BillingLevel() As Integer
		Get
			BillingLevel = mvarBillingLevel
		End Get
		Set(ByVal Value As Integer)
			mvarBillingLevel = Value
		End Set
	End Property
	Public Property ParentApllNumber() As Double
		Get
			ParentApllNumber = mvarParentApllNumber
		End Get
		Set(ByVal Value As Double)
			mvarParentApllNumber = Value
		End Set
	End Property
	Public Property ContractReference() As String
		Get
			ContractReference = mvarContractReference
		End Get
		Set(ByVal Value As String)
			mvarContractReference = Value
		End Set
	End Property
	Public Property InstitutionAccountOfficer() As String
		Get
			InstitutionAccountOfficer = mvarInstitutionAccountOfficer
		End Get
		Set(ByVal Value As String)
			mvarInstitutionAccountOfficer = Value
		End Set
	End Property
	Public Property ProviderAccountOfficer() As String
		Get
			ProviderAccountOfficer = mvarProviderAccountOfficer
		End Get
		Set(ByVal Value As String)
			mvarProviderAccountOfficer = Value
		End Set
	End Property
	Public Property CardNumber() As Decimal
		Get
			CardNumber = mvarCardNumber
		End Get
		Set(ByVal Value As Decimal)
			mvarCardNumber = Value
		End Set
	End Property
	Public Property ExpiryDate() As Date
		Get
			ExpiryDate = mvarExpiryDate
		End Get
		Set(ByVal Value As Date)
			mvarExpiryDate = Value
		End Set
	End Property
	Public Property NewCardNumber() As Decimal
		Get
			NewCardNumber = mvarNewCardNumber
		End Get
		Set(ByVal Value As Decimal)
			mvarNewCardNumber = Value
		End Set
	End Property

	Public Property NewExpiryDate() As Date
		Get
			NewExpiryDate = mvarNewExpiryDate
		End Get
		Set(ByVal Value As Date)
			mvarNewExpiryDate = Value
		End Set
	End Property
	Public Property Charge() As String
		Get
			Charge = mvarCharge
		End Get
		Set(ByVal Value As String)
			mvarCharge = Value
		End Set
	End Property
	Public Property CardProdStatus() As Integer
		Get
			CardProdStatus = mvarCardProdStatus
		End Get
		Set(ByVal Value As Integer)
			mvarCardProdStatus = Value
		End Set
	End Property
	Public Property NewEmbossName() As String
		Get
			NewEmbossName = mvarNewEmbossName
		End Get
		Set(ByVal Value As String)
			mvarNewEmbossName = Value
		End Set
	End Property
	''' <summary>
	''' A 0 here is written as NULL to the Operator column, and a NULL Operator loads as 0.
	''' </summary>
	Public Property OperatorId() As Integer
		Get
			OperatorId = mvarOperator
		End Get
		Set(ByVal Value As Integer)
			mvarOperator = Value
		End Set
	End Property
	Public Property EntryTime() As DateTime
		Get
			EntryTime = mvarEntryTime
		End Get
		Set(ByVal Value As DateTime)
			mvarEntryTime = Value
		End Set
	End Property
	Public Property EntryNode() As Integer
		Get
			EntryNode = mvarEntryNode
		End Get
		Set(ByVal Value As Integer)
			mvarEntryNode = Value
		End Set
	End Property
	Public Property Authorised() As Short
		Get
			Authorised = mvarAuthorised
		End Get
		Set(ByVal Value As Short)
			mvarAuthorised = Value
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
	Public Property AuthorisedTime() As DateTime
		Get
			AuthorisedTime = mvarAuthorisedTime
		End Get
		Set(ByVal Value As DateTime)
			mvarAuthorisedTime = Value
		End Set
	End Property
	Public Property AuthoNode() As Integer
		Get
			AuthoNode = mvarAuthoNode
		End Get
		Set(ByVal Value As Integer)
			mvarAuthoNode = Value
		End Set
	End Property
	Public Property Status() As Short
		Get
			Status = mvarStatus
		End Get
		Set(ByVal Value As Short)
			mvarStatus = Value
		End Set
	End Property
	Public Property ResponseAuto() As Integer
		Get
			ResponseAuto = mvarResponseAuto
		End Get
		Set(ByVal Value As Integer)
			mvarResponseAuto = Value
		End Set
	End Property
	Public Property ChannelID() As Integer
		Get
			ChannelID = mvarChannelID
		End Get
		Set(ByVal Value As Integer)
			mvarChannelID = Value
		End Set
	End Property
	Public Property CardCategory() As Short
		Get
			CardCategory = mvarCardCategory
		End Get
		Set(ByVal Value As Short)
			mvarCardCategory = Value
		End Set
	End Property
	Public Property MotherMaidenName() As String
		Get
			MotherMaidenName = mvarMotherMaidenName
		End Get
		Set(ByVal Value As String)
			mvarMotherMaidenName = Value
		End Set
	End Property
	Public Property ResidentStatus() As Integer
		Get
			ResidentStatus = mvarResidentStatus
		End Get
		Set(ByVal Value As Integer)
			mvarResidentStatus = Value
		End Set
	End Property
	Public Property CompanyName() As String
		Get
			CompanyName = mvarCompanyName
		End Get
		Set(ByVal Value As String)
			mvarCompanyName = Value
		End Set
	End Property
	Public Property Occupation() As Integer
		Get
			Occupation = mvarOccupation
		End Get
		Set(ByVal Value As Integer)
			mvarOccupation = Value
		End Set
	End Property
	Public Property TimeWithEmployer() As Integer
		Get
			TimeWithEmployer = mvarTimeWithEmployer
		End Get
		Set(ByVal Value As Integer)
			mvarTimeWithEmployer = Value
		End Set
	End Property
	Public Property Income() As Integer
		Get
			Income = mvarIncome
		End Get
		Set(ByVal Value As Integer)
			mvarIncome = Value
		End Set
	End Property
	Public Property DateOfApplication() As Date
		Get
			DateOfApplication = mvarDateOfApplication
		End Get
		Set(ByVal Value As Date)
			mvarDateOfApplication = Value
		End Set
	End Property
	Public Property Memo() As String
		Get
			Memo = mvarMemo
		End Get
		Set(ByVal Value As String)
			mvarMemo = Value
		End Set
	End Property
	Public Property OtherAdr1() As String
		Get
			OtherAdr1 = mvarOtherAdr1
		End Get
		Set(ByVal Value As String)
			mvarOtherAdr1 = Value
		End Set
	End Property
	Public Property OtherAdr2() As String
		Get
			OtherAdr2 = mvarOtherAdr2
		End Get
		Set(ByVal Value As String)
			mvarOtherAdr2 = Value
		End Set
	End Property
	Public Property OtherAdr3() As String
		Get
			OtherAdr3 = mvarOtherAdr3
		End Get
		Set(ByVal Value As String)
			mvarOtherAdr3 = Value
		End Set
	End Property
	Public Property OtherAdr4() As String
		Get
			OtherAdr4 = mvarOtherAdr4
		End Get
		Set(ByVal Value As String)
			mvarOtherAdr4 = Value
		End Set
	End Property
	Public Property OtherAdr5() As String
		Get
			OtherAdr5 = mvarOtherAdr5
		End Get
		Set(ByVal Value As String)
			mvarOtherAdr5 = Value
		End Set
	End Property
	Public Property OtherPostCode() As String
		Get
			OtherPostCode = mvarOtherPostCode
		End Get
		Set(ByVal Value As String)
			mvarOtherPostCode = Value
		End Set
	End Property
	Public Property OtherClientCity() As String
		Get
			OtherClientCity = mvarOtherClientCity
		End Get
		Set(ByVal Value As String)
			mvarOtherClientCity = Value
		End Set
	End Property
	Public Property OtherEmail() As String
		Get
			OtherEmail = mvarOtherEmail
		End Get
		Set(ByVal Value As String)
			mvarOtherEmail = Value
		End Set
	End Property
	''' <summary>
	''' A Short; 0 is saved as NULL, so only non-zero values ever reach the IsSupplementReq column.
	''' </summary>
	Public Property IsSupplementReq() As Short
		Get
			IsSupplementReq = mvarIsSupplementReq
		End Get
		Set(ByVal Value As Short)
			mvarIsSupplementReq = Value
		End Set
	End Property
	Public Property SupplementName() As String
		Get
			SupplementName = mvarSupplementName
		End Get
		Set(ByVal Value As String)
			mvarSupplementName = Value
		End Set
	End Property
	Public Property SupplementRelation() As Integer
		Get
			SupplementRelation = mvarSupplementRelation
		End Get
		Set(ByVal Value As Integer)
			mvarSupplementRelation = Value
		End Set
	End Property
	Public Property SupplementEmbossLine1() As String
		Get
			SupplementEmbossLine1 = mvarSupplementEmbossLine1
		End Get
		Set(ByVal Value As String)
			mvarSupplementEmbossLine1 = Value
		End Set
	End Property
	Public Property SupplementEmbossLine2() As String
		Get
			SupplementEmbossLine2 = mvarSupplementEmbossLine2
		End Get
		Set(ByVal Value As String)
			mvarSupplementEmbossLine2 = Value
		End Set
	End Property
	Public Property FreezeAmt() As Decimal
		Get
			FreezeAmt = mvarFreezeAmt
		End Get
		Set(ByVal Value As Decimal)
			mvarFreezeAmt = Value
		End Set
	End Property
	''' <summary>
	''' AcNo2 to AcNo6 load as 0 from NULL and save 0 as NULL, so an unused slot stays NULL across a
	''' round trip.
	''' </summary>
	Public Property AcNo2() As Long
		Get
			AcNo2 = mvarAcNo2
		End Get
		Set(ByVal Value As Long)
			mvarAcNo2 = Value
		End Set
	End Property
	Public Property AcNo3() As Long
		Get
			AcNo3 = mvarAcNo3
		End Get
		Set(ByVal Value As Long)
			mvarAcNo3 = Value
		End Set
	End Property
	Public Property AcNo4() As Long
		Get
			AcNo4 = mvarAcNo4
		End Get
		Set(ByVal Value As Long)
			mvarAcNo4 = Value
		End Set
	End Property
	Public Property AcNo5() As Long
        Get
            AcNo5 = mvarAcNo5
        End Get
        Set(ByVal Value As Long)
            mvarAcNo5 = Value
        End Set
	End Property
	Public Property AcNo6() As Long
        Get
            AcNo6 = mvarAcNo6
        End Get
        Set(ByVal Value As Long)
            mvarAcNo6 = Value
        End Set
	End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so the table must hold a row first, which the
    ''' three Get methods check. Auto, BranchCode, CustNo, AcNo and CardProdStatus are read without
    ''' a DBNull test, so the row must carry values in those columns or the implicit conversion
    ''' throws. Every other non-date column falls back to 0 or an empty string, and any rows after
    ''' the first are ignored.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            Auto_Renamed = .Rows(0).Item("Auto")
            BranchCode = .Rows(0).Item("BranchCode")
            CustNo = .Rows(0).Item("CustNo")
            AcNo = .Rows(0).Item("AcNo")
            ' GetDateFromDB receives the raw column value, DBNull included, and decides what date
            ' a NULL becomes.
            RecordDate = GetDateFromDB(.Rows(0).Item("RecordDate"))
            ' IIf evaluates both branches and returns Object, so the column is read twice and the
            ' result is converted to the property type on assignment. For example, a NULL
            ' InstitutionNumber becomes 0.
            InstitutionNumber = IIf(IsDBNull(.Rows(0).Item("InstitutionNumber")), 0, .Rows(0).Item("InstitutionNumber"))
            EmbossLine1 = IIf(IsDBNull(.Rows(0).Item("EmbossLine1")), "", .Rows(0).Item("EmbossLine1"))
            EmbossLine2 = IIf(IsDBNull(.Rows(0).Item("EmbossLine2")), "", .Rows(0).Item("EmbossLine2"))
            IDNumber = IIf(IsDBNull(.Rows(0).Item("IDNumber")), 0, .Rows(0).Item("IDNumber"))
            BirthPlace = IIf(IsDBNull(.Rows(0).Item("BirthPlace")), "", .Rows(0).Item("BirthPlace"))
            ClientLanguage = IIf(IsDBNull(.Rows(0).Item("ClientLanguage")), 0, .Rows(0).Item("ClientLanguage"))
            EmploymentStatus = IIf(IsDBNull(.Rows(0).Item("EmploymentStatus")), 0, .Rows(0).Item("EmploymentStatus"))
            ServiceContactID = IIf(IsDBNull(.Rows(0).Item("ServiceContactID")), 0, .Rows(0).Item("ServiceContactID"))
            ConditionSet = IIf(IsDBNull(.Rows(0).Item("ConditionSet")), 0, .Rows(0).Item("ConditionSet"))
            ClientLimit = IIf(IsDBNull(.Rows(0).Item("ClientLimit")), 0, .Rows(0).Item("ClientLimit"))
            LimitCurrency = IIf(IsDBNull(.Rows(0).Item("LimitCurrency")), 0, .Rows(0).Item("LimitCurrency"))
            SettlementMethod = IIf(IsDBNull(.Rows(0).Item("SettlementMethod")), 0, .Rows(0).Item("SettlementMethod"))
            ClientLevel = IIf(IsDBNull(.Rows(0).Item("ClientLevel")), 0, .Rows(0).Item("ClientLevel"))
            BillingLevel = IIf(IsDBNull(.Rows(0).Item("BillingLevel")), 0, .Rows(0).Item("BillingLevel"))
            ParentApllNumber = IIf(IsDBNull(.Rows(0).Item("ParentApllNumber")), 0, .Rows(0).Item("ParentApllNumber"))
            ContractReference = IIf(IsDBNull(.Rows(0).Item("ContractReference")), "", .Rows(0).Item("ContractReference"))
            InstitutionAccountOfficer = IIf(IsDBNull(.Rows(0).Item("InstitutionAccountOfficer")), "", .Rows(0).Item("InstitutionAccountOfficer"))
            ProviderAccountOfficer = IIf(IsDBNull(.Rows(0).Item("ProviderAccountOfficer")), "", .Rows(0).Item("ProviderAccountOfficer"))
            CardNumber = IIf(IsDBNull(.Rows(0).Item("CardNumber")), 0, .Rows(0).Item("CardNumber"))
            ExpiryDate = GetDateFromDB(.Rows(0).Item("ExpiryDate"))
            NewCardNumber = IIf(IsDBNull(.Rows(0).Item("NewCardNumber")), 0, .Rows(0).Item("NewCardNumber"))
            NewExpiryDate = GetDateFromDB(.Rows(0).Item("NewExpiryDate"))
            Charge = IIf(IsDBNull(.Rows(0).Item("Charge")), "", .Rows(0).Item("Charge"))
            ' Read without a NULL fallback, like the key columns at the top.
            CardProdStatus = .Rows(0).Item("CardProdStatus")
            NewEmbossName = IIf(IsDBNull(.Rows(0).Item("NewEmbossName")), "", .Rows(0).Item("NewEmbossName"))
            OperatorId = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
            EntryTime = GetDateFromDB(.Rows(0).Item("EntryTime"))
            EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
            Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
            Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
            AuthorisedTime = GetDateFromDB(.Rows(0).Item("AuthorisedTime"))
            AuthoNode = IIf(IsDBNull(.Rows(0).Item("AuthoNode")), 0, .Rows(0).Item("AuthoNode"))
            Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            ResponseAuto = IIf(IsDBNull(.Rows(0).Item("ResponseAuto")), 0, .Rows(0).Item("ResponseAuto"))
            ChannelID = IIf(IsDBNull(.Rows(0).Item("ChannelID")), 0, .Rows(0).Item("ChannelID"))
            CardCategory = IIf(IsDBNull(.Rows(0).Item("CardCategory")), 0, .Rows(0).Item("CardCategory"))
            MotherMaidenName = IIf(IsDBNull(.Rows(0).Item("MotherMaidenName")), "", .Rows(0).Item("MotherMaidenName"))
            ResidentStatus = IIf(IsDBNull(.Rows(0).Item("ResidentStatus")), 0, .Rows(0).Item("ResidentStatus"))
            CompanyName = IIf(IsDBNull(.Rows(0).Item("CompanyName")), "", .Rows(0).Item("CompanyName"))
            Occupation = IIf(IsDBNull(.Rows(0).Item("Occupation")), 0, .Rows(0).Item("Occupation"))
            TimeWithEmployer = IIf(IsDBNull(.Rows(0).Item("TimeWithEmployer")), 0, .Rows(0).Item("TimeWithEmployer"))
            Income = IIf(IsDBNull(.Rows(0).Item("Income")), 0, .Rows(0).Item("Income"))
            DateOfApplication = GetDateFromDB(.Rows(0).Item("DateOfApplication"))
            Memo = IIf(IsDBNull(.Rows(0).Item("Memo")), "", .Rows(0).Item("Memo"))
            OtherAdr1 = IIf(IsDBNull(.Rows(0).Item("OtherAdr1")), "", .Rows(0).Item("OtherAdr1"))
            OtherAdr2 = IIf(IsDBNull(.Rows(0).Item("OtherAdr2")), "", .Rows(0).Item("OtherAdr2"))
            OtherAdr3 = IIf(IsDBNull(.Rows(0).Item("OtherAdr3")), "", .Rows(0).Item("OtherAdr3"))
            OtherAdr4 = IIf(IsDBNull(.Rows(0).Item("OtherAdr4")), "", .Rows(0).Item("OtherAdr4"))
            OtherAdr5 = IIf(IsDBNull(.Rows(0).Item("OtherAdr5")), "", .Rows(0).Item("OtherAdr5"))
            OtherPostCode = IIf(IsDBNull(.Rows(0).Item("OtherPostCode")), "", .Rows(0).Item("OtherPostCode"))
            OtherClientCity = IIf(IsDBNull(.Rows(0).Item("OtherClientCity")), "", .Rows(0).Item("OtherClientCity"))
            OtherEmail = IIf(IsDBNull(.Rows(0).Item("OtherEmail")), "", .Rows(0).Item("OtherEmail"))
            IsSupplementReq = IIf(IsDBNull(.Rows(0).Item("IsSupplementReq")), 0, .Rows(0).Item("IsSupplementReq"))
            SupplementName = IIf(IsDBNull(.Rows(0).Item("SupplementName")), "", .Rows(0).Item("SupplementName"))
            SupplementRelation = IIf(IsDBNull(.Rows(0).Item("SupplementRelation")), 0, .Rows(0).Item("SupplementRelation"))
            SupplementEmbossLine1 = IIf(IsDBNull(.Rows(0).Item("SupplementEmbossLine1")), "", .Rows(0).Item("SupplementEmbossLine1"))
            SupplementEmbossLine2 = IIf(IsDBNull(.Rows(0).Item("SupplementEmbossLine2")), "", .Rows(0).Item("SupplementEmbossLine2"))
            FreezeAmt = IIf(IsDBNull(.Rows(0).Item("FreezeAmt")), 0, .Rows(0).Item("FreezeAmt"))
            AcNo2 = IIf(IsDBNull(.Rows(0).Item("AcNo2")), 0, .Rows(0).Item("AcNo2"))
            AcNo3 = IIf(IsDBNull(.Rows(0).Item("AcNo3")), 0, .Rows(0).Item("AcNo3"))
            AcNo4 = IIf(IsDBNull(.Rows(0).Item("AcNo4")), 0, .Rows(0).Item("AcNo4"))
            AcNo5 = IIf(IsDBNull(.Rows(0).Item("AcNo5")), 0, .Rows(0).Item("AcNo5"))
            AcNo6 = IIf(IsDBNull(.Rows(0).Item("AcNo6")), 0, .Rows(0).Item("AcNo6"))
        End With
    End Sub
    ''' <summary>
    ''' Copies every property into row 0 of rsMain, overwriting what is there, so rsMain must
    ''' already hold at least one row with all these columns, which InsertUpdateRecord arranges.
    ''' Columns written through IIf turn 0 or an empty string into DBNull. The others are written as
    ''' held, so for those columns a value loaded from NULL as 0 or an empty string goes back as 0
    ''' or an empty string.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("Auto") = Auto_Renamed
            .Rows(0).Item("BranchCode") = BranchCode
            .Rows(0).Item("CustNo") = CustNo
            .Rows(0).Item("AcNo") = AcNo
            .Rows(0).Item("RecordDate") = GetDateForDB(RecordDate)
            ' InstitutionNumber, EmbossLine1, the columns from ClientLanguage through BillingLevel
            ' and the two officer strings have no DBNull mapping. For example, a row loaded with a
            ' NULL InstitutionNumber reads as 0 and is saved here as 0.
            .Rows(0).Item("InstitutionNumber") = InstitutionNumber
            .Rows(0).Item("EmbossLine1") = EmbossLine1
            ' EmbossLine2 of an empty string is stored as NULL, while EmbossLine1 on the line
            ' above is stored as an empty string.
            .Rows(0).Item("EmbossLine2") = IIf(EmbossLine2 = "", DBNull.Value, EmbossLine2)
            ' IIf returns Object, so a non-zero IDNumber is stored as a boxed Double and 0 becomes
            ' DBNull.Value.
            .Rows(0).Item("IDNumber") = IIf(IDNumber = 0, DBNull.Value, IDNumber)
            .Rows(0).Item("BirthPlace") = IIf(BirthPlace = "", DBNull.Value, BirthPlace)
            .Rows(0).Item("ClientLanguage") = ClientLanguage
            .Rows(0).Item("EmploymentStatus") = EmploymentStatus
            .Rows(0).Item("ServiceContactID") = ServiceContactID
            .Rows(0).Item("ConditionSet") = ConditionSet
            .Rows(0).Item("ClientLimit") = ClientLimit
            .Rows(0).Item("LimitCurrency") = LimitCurrency
            .Rows(0).Item("SettlementMethod") = SettlementMethod
            .Rows(0).Item("ClientLevel") = ClientLevel
            .Rows(0).Item("BillingLevel") = BillingLevel
            .Rows(0).Item("ParentApllNumber") = IIf(ParentApllNumber = 0, DBNull.Value, ParentApllNumber)
            .Rows(0).Item("ContractReference") = IIf(ContractReference = "", DBNull.Value, ContractReference)
            .Rows(0).Item("InstitutionAccountOfficer") = InstitutionAccountOfficer
            .Rows(0).Item("ProviderAccountOfficer") = ProviderAccountOfficer
            .Rows(0).Item("CardNumber") = IIf(CardNumber = 0, DBNull.Value, CardNumber)
            .Rows(0).Item("ExpiryDate") = GetDateForDB(ExpiryDate)
            .Rows(0).Item("NewCardNumber") = IIf(NewCardNumber = 0, DBNull.Value, NewCardNumber)
            .Rows(0).Item("NewExpiryDate") = GetDateForDB(NewExpiryDate)
            .Rows(0).Item("Charge") = IIf(Charge = "", DBNull.Value, Charge)
            ' Always written as a number, matching its load without a NULL fallback.
            .Rows(0).Item("CardProdStatus") = CardProdStatus
            .Rows(0).Item("NewEmbossName") = IIf(NewEmbossName = "", DBNull.Value, NewEmbossName)
            .Rows(0).Item("Operator") = IIf(OperatorId = 0, DBNull.Value, OperatorId)
            .Rows(0).Item("EntryTime") = GetDateForDB(EntryTime)
            .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            ' An Authorised value of 0 saves as NULL and loads back as 0.
            .Rows(0).Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            .Rows(0).Item("AuthorisedTime") = GetDateForDB(AuthorisedTime)
            .Rows(0).Item("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
            .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
            .Rows(0).Item("ResponseAuto") = IIf(ResponseAuto = 0, DBNull.Value, ResponseAuto)
            .Rows(0).Item("ChannelID") = IIf(ChannelID = 0, DBNull.Value, ChannelID)
            .Rows(0).Item("CardCategory") = IIf(CardCategory = 0, DBNull.Value, CardCategory)
            .Rows(0).Item("MotherMaidenName") = IIf(MotherMaidenName = "", DBNull.Value, MotherMaidenName)
            .Rows(0).Item("ResidentStatus") = IIf(ResidentStatus = 0, DBNull.Value, ResidentStatus)
            .Rows(0).Item("CompanyName") = IIf(CompanyName = "", DBNull.Value, CompanyName)
            .Rows(0).Item("Occupation") = IIf(Occupation = 0, DBNull.Value, Occupation)
            .Rows(0).Item("TimeWithEmployer") = IIf(TimeWithEmployer = 0, DBNull.Value, TimeWithEmployer)
            .Rows(0).Item("Income") = IIf(Income = 0, DBNull.Value, Income)
            .Rows(0).Item("DateOfApplication") = GetDateForDB(DateOfApplication)
            .Rows(0).Item("Memo") = IIf(Memo = "", DBNull.Value, Memo)
            .Rows(0).Item("OtherAdr1") = IIf(OtherAdr1 = "", DBNull.Value, OtherAdr1)
            .Rows(0).Item("OtherAdr2") = IIf(OtherAdr2 = "", DBNull.Value, OtherAdr2)
            .Rows(0).Item("OtherAdr3") = IIf(OtherAdr3 = "", DBNull.Value, OtherAdr3)
            .Rows(0).Item("OtherAdr4") = IIf(OtherAdr4 = "", DBNull.Value, OtherAdr4)
            .Rows(0).Item("OtherAdr5") = IIf(OtherAdr5 = "", DBNull.Value, OtherAdr5)
            .Rows(0).Item("OtherPostCode") = IIf(OtherPostCode = "", DBNull.Value, OtherPostCode)
            .Rows(0).Item("OtherClientCity") = IIf(OtherClientCity = "", DBNull.Value, OtherClientCity)
            .Rows(0).Item("OtherEmail") = IIf(OtherEmail = "", DBNull.Value, OtherEmail)
            .Rows(0).Item("IsSupplementReq") = IIf(IsSupplementReq = 0, DBNull.Value, IsSupplementReq)
            .Rows(0).Item("SupplementName") = IIf(SupplementName = "", DBNull.Value, SupplementName)
            .Rows(0).Item("SupplementRelation") = IIf(SupplementRelation = 0, DBNull.Value, SupplementRelation)
            .Rows(0).Item("SupplementEmbossLine1") = IIf(SupplementEmbossLine1 = "", DBNull.Value, SupplementEmbossLine1)
            .Rows(0).Item("SupplementEmbossLine2") = IIf(SupplementEmbossLine2 = "", DBNull.Value, SupplementEmbossLine2)
            .Rows(0).Item("FreezeAmt") = IIf(FreezeAmt = 0, DBNull.Value, FreezeAmt)
            .Rows(0).Item("AcNo2") = IIf(AcNo2 = 0, DBNull.Value, AcNo2)
            .Rows(0).Item("AcNo3") = IIf(AcNo3 = 0, DBNull.Value, AcNo3)
            .Rows(0).Item("AcNo4") = IIf(AcNo4 = 0, DBNull.Value, AcNo4)
            .Rows(0).Item("AcNo5") = IIf(AcNo5 = 0, DBNull.Value, AcNo5)
            .Rows(0).Item("AcNo6") = IIf(AcNo6 = 0, DBNull.Value, AcNo6)
        End With
    End Sub
    ''' <summary>
    ''' Loads the request whose key is pAuto. When the result is Nothing or empty, the properties
    ''' keep their earlier values and the function returns its default of False. The data object
    ''' reference is cleared only when no exception occurs, because the catch block rethrows first.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Try
            Dim obj As New dCustomerCardRequest()
            ' The data layer's result becomes rsMain before it is checked, so a miss also discards
            ' any previously loaded row, and a later update-mode save then has no row 0 to write.
            rsMain = obj.GetRecord(pAuto)
            ' A Nothing or empty result skips FillProperties, which needs row 0.
            If rsMain IsNot Nothing AndAlso rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
            obj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as GetRecord, but the data layer selects by card number; if several rows come
    ''' back, only the first is loaded.
    ''' </summary>
    Public Function GetRecordForCardStatusChange(ByVal pCardNo As Decimal) As Boolean
        Try
            Dim obj As New dCustomerCardRequest()
            rsMain = obj.GetRecordForCardStatusChange(pCardNo)
            If rsMain IsNot Nothing AndAlso rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordForCardStatusChange = True
            End If
            obj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForCardStatusChange", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Same flow again, selecting by the ResponseAuto value.
    ''' </summary>
    Public Function GetRecordByResponseAuto(ByVal pRespAuto As Integer) As Boolean
        Try
            Dim obj As New dCustomerCardRequest()
            rsMain = obj.GetRecordByResponseAuto(pRespAuto)
            If rsMain IsNot Nothing AndAlso rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByResponseAuto = True
            End If
            obj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByResponseAuto", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Saves this object's values through a one-row table and returns the data layer's result.
    ''' UpdateMode is ByRef but is never changed here. A failure anywhere, including in FillRs, is
    ''' rethrown through LANVOVEXError.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim obj As dCustomerCardRequest

        Try
            obj = New dCustomerCardRequest()
            ' A fresh table is fetched when nothing is loaded yet or when inserting. The New
            ' DataTable is replaced at once by whatever GetRecord(0) assigns, so the columns come
            ' from the data layer's result for key 0. If that result has a row, FillProperties
            ' also replaces the caller's property values before FillRs reads them, so inserts rely
            ' on key 0 returning no row.
            If rsMain Is Nothing OrElse UpdateMode = EnumClass.DataUpdateEnum.InsertUpdate Then
                rsMain = New DataTable()
                GetRecord(0)
            End If
            ' For an insert a new row is added, and when key 0 returned no rows it becomes row 0,
            ' the row FillRs fills. In any other mode, row 0 of the previously loaded table is
            ' overwritten in place, so an update needs an earlier successful Get on this object.
            If UpdateMode = EnumClass.DataUpdateEnum.InsertUpdate Then rsMain.Rows.Add(rsMain.NewRow())
            FillRs()
            ' The data layer receives the whole table, and its Boolean result is returned
            ' unchanged.
            InsertUpdateRecord = obj.InsertUpdateRecord(rsMain)
            ' Auto is read back from row 0 after the save, so any key the data layer writes into
            ' the table replaces the value FillRs put there; otherwise it is unchanged. A DBNull
            ' here would make the conversion throw.
            Auto_Renamed = rsMain.Rows(0).Item("Auto")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            ' Runs on both success and failure, and only clears the local reference.
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Pass-through: the table from the data layer is returned as is and rsMain is left untouched,
    ''' so this and the other list or lookup methods never disturb a loaded record.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pBranchCode As Integer, ByVal blnForNewCard As Boolean) As DataTable
        Dim obj As dCustomerCardRequest

        Try
            obj = New dCustomerCardRequest()
            GetListForAuthorisation = obj.GetListForAuthorisation(pBranchCode, blnForNewCard)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns Object rather than DataTable, passing on whatever the data layer returns. The
    ''' optional branch bounds and switch type default to 0, 0 and -1 and are forwarded even when
    ''' omitted, so the data layer always receives all eleven values.
    ''' </summary>
    Public Function GetListForFileGenerate(ByVal pBranchCode As Integer, ByVal pFromDate As Date, ByVal pToDate As Date, _
                    ByVal pFromCustNo As Integer, ByVal pToCustNo As Integer, _
                    ByVal pFromReqNo As Integer, ByVal pToReqNo As Integer, _
                    ByVal pCardCategory As Short, Optional ByVal pFromBranch As Integer = 0, _
                    Optional ByVal pToBranch As Integer = 0, Optional ByVal pSwichType As Short = -1) As Object
        Dim obj As dCustomerCardRequest

        Try
            obj = New dCustomerCardRequest()
            GetListForFileGenerate = obj.GetListForFileGenerate(pBranchCode, pFromDate, pToDate, _
                                                pFromCustNo, pToCustNo, _
                                                pFromReqNo, pToReqNo, _
                                                pCardCategory, pFromBranch, pToBranch, pSwichType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForFileGenerate", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Takes the same arguments as GetListForFileGenerate except pSwichType and returns a
    ''' DataTable; the two branch bounds default to 0.
    ''' </summary>
    Public Function GetListForStatusChangeFile(ByVal pBranchCode As Integer, ByVal pFromDate As Date, _
                ByVal pToDate As Date, _
                ByVal pFromCustNo As Integer, ByVal pToCustNo As Integer, _
                ByVal pFromReqNo As Integer, ByVal pToReqNo As Integer, _
                ByVal pCardCategory As Short, Optional ByVal pFromBranch As Integer = 0, _
                Optional ByVal pToBranch As Integer = 0) As DataTable
        Dim obj As dCustomerCardRequest

        Try
            obj = New dCustomerCardRequest()
            GetListForStatusChangeFile = obj.GetListForStatusChangeFile(pBranchCode, pFromDate, pToDate, _
                                                pFromCustNo, pToCustNo, _
                                                pFromReqNo, pToReqNo, pCardCategory, _
                                                pFromBranch, pToBranch)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForStatusChangeFile", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The Return inside Try still runs the Finally block before the table reaches the caller.
    ''' </summary>
    Public Function GetTableFieldList() As DataTable
        Dim obj As dCustomerCardRequest

        Try
            obj = New dCustomerCardRequest()
            Return obj.GetTableFieldList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTableFieldList", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Forwards the customer, account and card numbers as given; the data layer decides what counts
    ''' as pending.
    ''' </summary>
    Public Function IsRequestPending(ByVal pCustNo As Integer, ByVal pAcNo As Long, ByVal pCardNo As Decimal) As Boolean
        Dim obj As dCustomerCardRequest

        Try
            obj = New dCustomerCardRequest()
            Return obj.IsRequestPending(pCustNo, pAcNo, pCardNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsRequestPending", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' pRefCardProdStatus is handed on by reference, so a value the data layer assigns reaches the
    ''' caller's variable. A caller that omits it gets a temporary set to 0.
    ''' </summary>
    Public Function IsStatusChangeRequestPending(ByVal pCardNumber As Decimal, Optional ByRef pRefCardProdStatus As Short = 0) As Boolean
        Dim obj As dCustomerCardRequest

        Try
            obj = New dCustomerCardRequest()
            Return obj.IsStatusChangeRequestPending(pCardNumber, pRefCardProdStatus)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsStatusChangeRequestPending", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the Decimal the data layer gives back; the arguments mirror IsRequestPending.
    ''' </summary>
    Public Function GetExistingCardNumber(ByVal pCustNo As Integer, ByVal pAcNo As Long, ByVal pCardNo As Decimal) As Decimal
        Dim obj As dCustomerCardRequest

        Try
            obj = New dCustomerCardRequest()
            Return obj.GetExistingCardNumber(pCustNo, pAcNo, pCardNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetExistingCardNumber", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Takes a Long while ParentApllNumber is a Double, so passing that property converts it
    ''' implicitly under Option Strict Off. Any fraction is rounded to the nearest whole number,
    ''' with ties going to the even value.
    ''' </summary>
    Public Function IsParentApplicationExist(ByVal pParentAppId As Long) As Boolean
        Dim obj As dCustomerCardRequest

        Try
            obj = New dCustomerCardRequest()
            Return obj.IsParentApplicationExist(pParentAppId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsParentApplicationExist", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
End Class
