' Keeps one customer card record in memory, request-side and response-side columns alike, and
' moves it between a DataTable and typed properties. GetRecord asks dCustomerCards for the row
' matching a card number and account and copies row 0 into the properties through FillProperties.
' It then asks bCustomerCardRequest whether a status change is pending, so that CardProdStatus can
' report that status instead. InsertUpdateRecord runs the reverse path: FillRs copies the
' properties back into row 0 of the same table, which is then handed to dCustomerCards for saving.
' The remaining functions pass their arguments straight through to dCustomerCards, and Option
' Strict Off is what lets IIf's Object results be assigned to typed properties without casts.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.Infrastructure
Imports Solroza.Banking.utilility
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc.bCustomerCardRequest
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' An instance holds at most one card row at a time; rsMain and the fields below are overwritten on
''' every GetRecord call, so reusing an instance for a second card replaces the first card's values.
''' </summary>
Public Class bCustomerCards
	Inherits BusinessCommon

	''' <summary>
	''' Every method passes this name to LANVOVEXError with its own method name, so errors thrown from
	''' here carry both.
	''' </summary>
	Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerCards"
	
	''' <summary>
	''' Backing fields, one per column of the card row; the Req-prefixed and Resp-prefixed groups
	''' are read from and written to the same row, so both sides always travel together.
	''' </summary>
	Private mvarReqAuto As Integer
	Private mvarBranchCode As Integer
	Private mvarCustNo As Integer
	Private mvarAcNo As Long
	Private mvarReqRecordDate As Date
	Private mvarInstitutionNumber As Long
	Private mvarEmbossLine1 As String
	Private mvarEmbossLine2 As String
	Private mvarBirthPlace As String
	Private mvarClientLanguage As Integer
	Private mvarEmploymentStatus As Integer
	Private mvarServiceContactID As Integer
	Private mvarConditionSet As Integer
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
	''' Held as Decimal, matching pCardNo in GetRecord and UpdateStatusByCardNumber;
	''' GetCustomerCardDetailForATM takes its card number as Long instead.
	''' </summary>
	Private mvarCardNumber As Decimal
	Private mvarExpiryDate As Date
	Private mvarCardProdStatus As Integer
	Private mvarReqOperator As Integer
	Private mvarReqEntryTime As Date
	Private mvarReqEntryNode As Integer
	Private mvarReqAuthorised As Short
	Private mvarReqSupervisor As Integer
	Private mvarReqAuthorisedTime As Date
	Private mvarReqAuthoNode As Integer
	Private mvarReqStatus As Short
	Private mvarRespAuto As Integer
	Private mvarRespRecordDate As Date
	Private mvarRespAccountNumber As Double
	Private mvarRespEmbossLine1 As String
	Private mvarRespCardStatus As Integer
	Private mvarRespCardEvent As Integer
	Private mvarRespParentClientNo As Double
	Private mvarRespEventTime As Date
	Private mvarRespFiller As String
	Private mvarRespOperator As Integer
	Private mvarRespEntryTime As Date
	Private mvarRespEntryNode As Integer
	Private mvarRespAuthorised As Short
	Private mvarRespSupervisor As Integer
	Private mvarRespAuthorisedTime As Date
	Private mvarRespAuthoNode As Integer
	Private mvarRespStatus As Short
	Private mvarCardCategory As Short
	''' <summary>
	''' The DataTable last returned by dCustomerCards.GetRecord; FillProperties reads its row 0,
	''' FillRs writes it and InsertUpdateRecord sends it back, so it is the state linking load and
	''' save.
	''' </summary>
	Private rsMain As DataTable
	
	''' <summary>
	''' The properties from here on are plain wrappers over the backing fields with no validation;
	''' CardProdStatus is the only one whose getter has extra logic.
	''' </summary>
	Public Property ReqAuto() As Integer
		Get
			ReqAuto = mvarReqAuto
		End Get
		Set(value As Integer)
			mvarReqAuto = value
		End Set
	End Property
	Public Property BranchCode() As Integer
		Get
			BranchCode = mvarBranchCode
		End Get
		Set(value As Integer)
			mvarBranchCode = value
		End Set
	End Property
	Public Property CustNo() As Integer
		Get
			CustNo = mvarCustNo
		End Get
		Set(value As Integer)
			mvarCustNo = value
		End Set
	End Property
	Public Property AcNo() As Long
		Get
			AcNo = mvarAcNo
		End Get
		Set(value As Long)
			mvarAcNo = value
		End Set
	End Property
	Public Property ReqRecordDate() As Date
		Get
			ReqRecordDate = mvarReqRecordDate
		End Get
		Set(value As Date)
			mvarReqRecordDate = value
		End Set
	End Property
	Public Property InstitutionNumber() As Long
		Get
			InstitutionNumber = mvarInstitutionNumber
		End Get
		Set(value As Long)
			mvarInstitutionNumber = value
		End Set
	End Property
	Public Property EmbossLine1() As String
		Get
			EmbossLine1 = mvarEmbossLine1
		End Get
		Set(value As String)
			mvarEmbossLine1 = value
		End Set
	End Property
	Public Property EmbossLine2() As String
		Get
			EmbossLine2 = mvarEmbossLine2
		End Get
		Set(value As String)
			mvarEmbossLine2 = value
		End Set
	End Property
	Public Property BirthPlace() As String
		Get
			BirthPlace = mvarBirthPlace
		End Get
		Set(value As String)
			mvarBirthPlace = value
		End Set
	End Property
	Public Property ClientLanguage() As Integer
		Get
			ClientLanguage = mvarClientLanguage
		End Get
		Set(value As Integer)
			mvarClientLanguage = value
		End Set
	End Property
	Public Property EmploymentStatus() As Integer
		Get
			EmploymentStatus = mvarEmploymentStatus
		End Get
		Set(value As Integer)
			mvarEmploymentStatus = value
		End Set
	End Property
	Public Property ServiceContactID() As Integer
		Get
			ServiceContactID = mvarServiceContactID
		End Get
		Set(value As Integer)
			mvarServiceContactID = value
		End Set
	End Property
	Public Property ConditionSet() As Integer
		Get
			ConditionSet = mvarConditionSet
		End Get
		Set(value As Integer)
			mvarConditionSet = value
		End Set
	End Property
	Public Property ClientLimit() As Decimal
		Get
			ClientLimit = mvarClientLimit
		End Get
		Set(value As Decimal)
			mvarClientLimit = value
		End Set
	End Property
	Public Property LimitCurrency() As Integer
		Get
			LimitCurrency = mvarLimitCurrency
		End Get
		Set(value As Integer)
			mvarLimitCurrency = value
		End Set
	End Property
	Public Property SettlementMethod() As Integer
		Get
			SettlementMethod = mvarSettlementMethod
		End Get
		Set(value As Integer)
			mvarSettlementMethod = value
		End Set
	End Property
	Public Property ClientLevel() As Integer
		Get
			ClientLevel = mvarClientLevel
		End Get
		Set(value As Integer)
			mvarClientLevel = value
		End Set
	End Property
	Public Property BillingLevel() As Integer
		Get
			BillingLevel = mvarBillingLevel
		End Get
		Set(value As Integer)
			mvarBillingLevel = value
		End Set
	End Property
	Public Property ParentApllNumber() As Double
		Get
			ParentApllNumber = mvarParentApllNumber
		End Get
		Set(value As Double)
			mvarParentApllNumber = value
		End Set
	End Property
	Public Property ContractReference() As String
		Get
			ContractReference = mvarContractReference
		End Get
		Set(value As String)
			mvarContractReference = value
		End Set
	End Property
	Public Property InstitutionAccountOfficer() As String
		Get
			InstitutionAccountOfficer = mvarInstitutionAccountOfficer
		End Get
		Set(value As String)
			mvarInstitutionAccountOfficer = value
		End Set
	End Property
	Public Property ProviderAccountOfficer() As String
		Get
			ProviderAccountOfficer = mvarProviderAccountOfficer
		End Get
		Set(value As String)
			mvarProviderAccountOfficer = value
		End Set
	End Property
	Public Property CardNumber() As Decimal
		Get
			CardNumber = mvarCardNumber
		End Get
		Set(value As Decimal)
			mvarCardNumber = value
		End Set
	End Property
    Public Property ExpiryDate() As Date
        Get
            ExpiryDate = mvarExpiryDate
        End Get
        Set(value As Date)
            mvarExpiryDate = value
        End Set
    End Property

    ''' <summary>
    ''' Set by GetRecord when bCustomerCardRequest reports a pending status change for the loaded
    ''' card, and cleared at the start of every GetRecord call.
    ''' </summary>
    Dim blnCardProdStatus As Boolean
    ''' <summary>
    ''' Passed to IsStatusChangeRequestPending together with the card number; the CardProdStatus
    ''' getter reads it only while blnCardProdStatus is True.
    ''' </summary>
    Dim vReqCardProdStatus As Short
    ''' <summary>
    ''' Reads and writes are not symmetric: the setter always stores mvarCardProdStatus, but the
    ''' getter may return the pending request's status, so a value set and read back can differ
    ''' while a request is pending.
    ''' </summary>
    Public Property CardProdStatus() As Integer
        Get
            ' Example: the stored status is 1 and a pending request carries 3; after GetRecord the
            ' getter returns 3, while mvarCardProdStatus, and so the value FillRs saves, stays 1.
            If blnCardProdStatus = True Then
                CardProdStatus = vReqCardProdStatus
                Exit Property
            End If

            CardProdStatus = mvarCardProdStatus
        End Get
        Set(value As Integer)
            mvarCardProdStatus = value
        End Set
    End Property
    Public Property ReqOperator() As Integer
        Get
            ReqOperator = mvarReqOperator
        End Get
        Set(value As Integer)
            mvarReqOperator = value
        End Set
    End Property
    Public Property ReqEntryTime() As Date
        Get
            ReqEntryTime = mvarReqEntryTime
        End Get
        Set(value As Date)
            mvarReqEntryTime = value
        End Set
    End Property
    Public Property ReqEntryNode() As Integer
        Get
            ReqEntryNode = mvarReqEntryNode
        End Get
        Set(value As Integer)
            mvarReqEntryNode = value
        End Set
    End Property
    Public Property ReqAuthorised() As Short
        Get
            ReqAuthorised = mvarReqAuthorised
        End Get
        Set(value As Short)
            mvarReqAuthorised = value
        End Set
    End Property
    Public Property ReqSupervisor() As Integer
        Get
            ReqSupervisor = mvarReqSupervisor
        End Get
        Set(value As Integer)
            mvarReqSupervisor = value
        End Set
    End Property
    Public Property ReqAuthorisedTime() As Date
        Get
            ReqAuthorisedTime = mvarReqAuthorisedTime
        End Get
        Set(value As Date)
            mvarReqAuthorisedTime = value
        End Set
    End Property
    Public Property ReqAuthoNode() As Integer
        Get
            ReqAuthoNode = mvarReqAuthoNode
        End Get
        Set(value As Integer)
            mvarReqAuthoNode = value
        End Set
    End Property
    Public Property ReqStatus() As Short
        Get
            ReqStatus = mvarReqStatus
        End Get
        Set(value As Short)
            mvarReqStatus = value
        End Set
    End Property
    Public Property RespAuto() As Integer
        Get
            RespAuto = mvarRespAuto
        End Get
        Set(value As Integer)
            mvarRespAuto = value
        End Set
    End Property
    Public Property RespRecordDate() As Date
        Get
            RespRecordDate = mvarRespRecordDate
        End Get
        Set(value As Date)
            mvarRespRecordDate = value
        End Set
    End Property
    Public Property RespAccountNumber() As Double
        Get
            RespAccountNumber = mvarRespAccountNumber
        End Get
        Set(value As Double)
            mvarRespAccountNumber = value
        End Set
    End Property
    Public Property RespEmbossLine1() As String
        Get
            RespEmbossLine1 = mvarRespEmbossLine1
        End Get
        Set(value As String)
            mvarRespEmbossLine1 = value
        End Set
    End Property
    Public Property RespCardStatus() As Integer
        Get
            RespCardStatus = mvarRespCardStatus
        End Get
        Set(value As Integer)
            mvarRespCardStatus = value
        End Set
    End Property
    Public Property RespCardEvent() As Integer
        Get
            RespCardEvent = mvarRespCardEvent
        End Get
        Set(value As Integer)
            mvarRespCardEvent = value
        End Set
    End Property
    Public Property RespParentClientNo() As Double
        Get
            RespParentClientNo = mvarRespParentClientNo
        End Get
        Set(value As Double)
            mvarRespParentClientNo = value
        End Set
    End Property
    Public Property RespEventTime() As Date
        Get
            RespEventTime = mvarRespEventTime
        End Get
        Set(value As Date)
            mvarRespEventTime = value
        End Set
    End Property
    Public Property RespFiller() As String
        Get
            RespFiller = mvarRespFiller
        End Get
        Set(value As String)
            mvarRespFiller = value
        End Set
    End Property
    Public Property RespOperator() As Integer
        Get
            RespOperator = mvarRespOperator
        End Get
        Set(value As Integer)
            mvarRespOperator = value
        End Set
    End Property
    Public Property RespEntryTime() As Date
        Get
            RespEntryTime = mvarRespEntryTime
        End Get
        Set(value As Date)
            mvarRespEntryTime = value
        End Set
    End Property
    Public Property RespEntryNode() As Integer
        Get
            RespEntryNode = mvarRespEntryNode
        End Get
        Set(value As Integer)
            mvarRespEntryNode = value
        End Set
    End Property
    Public Property RespAuthorised() As Short
        Get
            RespAuthorised = mvarRespAuthorised
        End Get
        Set(value As Short)
            mvarRespAuthorised = value
        End Set
    End Property
    Public Property RespSupervisor() As Integer
        Get
            RespSupervisor = mvarRespSupervisor
        End Get
        Set(value As Integer)
            mvarRespSupervisor = value
        End Set
    End Property
    Public Property RespAuthorisedTime() As Date
        Get
            RespAuthorisedTime = mvarRespAuthorisedTime
        End Get
        Set(value As Date)
            mvarRespAuthorisedTime = value
        End Set
    End Property
    Public Property RespAuthoNode() As Integer
        Get
            RespAuthoNode = mvarRespAuthoNode
        End Get
        Set(value As Integer)
            mvarRespAuthoNode = value
        End Set
    End Property
    Public Property RespStatus() As Short
        Get
            RespStatus = mvarRespStatus
        End Get
        Set(value As Short)
            mvarRespStatus = value
        End Set
    End Property
    Public Property CardCategory() As Short
        Get
            CardCategory = mvarCardCategory
        End Get
        Set(value As Short)
            mvarCardCategory = value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so rsMain must hold at least one row first;
    ''' GetRecord calls this only after checking the row count. DB nulls become 0 for numeric
    ''' columns and an empty string for text columns.
    ''' </summary>
    Private Sub FillProperties()

        Const cFunctName As String = "FillProperties"
        Dim mvarrec As DataTable
        mvarrec = rsMain

        ' IIf evaluates both branches, which is harmless here because reading the item twice has
        ' no side effect; the Object result is converted to the property type on assignment, so a
        ' column value outside that type's range throws and surfaces through GetRecord's error
        ' wrapper.
        ReqAuto = IIf(IsDBNull(mvarrec.Rows(0).Item("ReqAuto")), 0, mvarrec.Rows(0).Item("ReqAuto"))
        BranchCode = IIf(IsDBNull(mvarrec.Rows(0).Item("BranchCode")), 0, mvarrec.Rows(0).Item("BranchCode"))
        CustNo = IIf(IsDBNull(mvarrec.Rows(0).Item("CustNo")), 0, mvarrec.Rows(0).Item("CustNo"))
        AcNo = IIf(IsDBNull(mvarrec.Rows(0).Item("AcNo")), 0, mvarrec.Rows(0).Item("AcNo"))
        ' GetDateFromDB receives the raw item, DB null included, so null dates are handled there
        ' rather than with IIf.
        ReqRecordDate = GetDateFromDB(mvarrec.Rows(0).Item("ReqRecordDate"))
        InstitutionNumber = IIf(IsDBNull(mvarrec.Rows(0).Item("InstitutionNumber")), 0, mvarrec.Rows(0).Item("InstitutionNumber"))
        ' Text columns default to an empty string rather than Nothing.
        EmbossLine1 = IIf(IsDBNull(mvarrec.Rows(0).Item("EmbossLine1")), "", mvarrec.Rows(0).Item("EmbossLine1"))
        EmbossLine2 = IIf(IsDBNull(mvarrec.Rows(0).Item("EmbossLine2")), "", mvarrec.Rows(0).Item("EmbossLine2"))
        BirthPlace = IIf(IsDBNull(mvarrec.Rows(0).Item("BirthPlace")), "", mvarrec.Rows(0).Item("BirthPlace"))
        ClientLanguage = IIf(IsDBNull(mvarrec.Rows(0).Item("ClientLanguage")), 0, mvarrec.Rows(0).Item("ClientLanguage"))
        EmploymentStatus = IIf(IsDBNull(mvarrec.Rows(0).Item("EmploymentStatus")), 0, mvarrec.Rows(0).Item("EmploymentStatus"))
        ServiceContactID = IIf(IsDBNull(mvarrec.Rows(0).Item("ServiceContactID")), 0, mvarrec.Rows(0).Item("ServiceContactID"))
        ConditionSet = IIf(IsDBNull(mvarrec.Rows(0).Item("ConditionSet")), 0, mvarrec.Rows(0).Item("ConditionSet"))
        ClientLimit = IIf(IsDBNull(mvarrec.Rows(0).Item("ClientLimit")), 0, mvarrec.Rows(0).Item("ClientLimit"))
        LimitCurrency = IIf(IsDBNull(mvarrec.Rows(0).Item("LimitCurrency")), 0, mvarrec.Rows(0).Item("LimitCurrency"))
        SettlementMethod = IIf(IsDBNull(mvarrec.Rows(0).Item("SettlementMethod")), 0, mvarrec.Rows(0).Item("SettlementMethod"))
        ClientLevel = IIf(IsDBNull(mvarrec.Rows(0).Item("ClientLevel")), 0, mvarrec.Rows(0).Item("ClientLevel"))
        BillingLevel = IIf(IsDBNull(mvarrec.Rows(0).Item("BillingLevel")), 0, mvarrec.Rows(0).Item("BillingLevel"))
        ParentApllNumber = IIf(IsDBNull(mvarrec.Rows(0).Item("ParentApllNumber")), 0, mvarrec.Rows(0).Item("ParentApllNumber"))
        ContractReference = IIf(IsDBNull(mvarrec.Rows(0).Item("ContractReference")), "", mvarrec.Rows(0).Item("ContractReference"))
        InstitutionAccountOfficer = IIf(IsDBNull(mvarrec.Rows(0).Item("InstitutionAccountOfficer")), "", mvarrec.Rows(0).Item("InstitutionAccountOfficer"))
        ProviderAccountOfficer = IIf(IsDBNull(mvarrec.Rows(0).Item("ProviderAccountOfficer")), "", mvarrec.Rows(0).Item("ProviderAccountOfficer"))
        CardNumber = IIf(IsDBNull(mvarrec.Rows(0).Item("CardNumber")), 0, mvarrec.Rows(0).Item("CardNumber"))
        ExpiryDate = GetDateFromDB(mvarrec.Rows(0).Item("ExpiryDate"))
        ' Goes through the setter and so fills mvarCardProdStatus; blnCardProdStatus is still
        ' False here because GetRecord resets it before loading and sets it only after this method
        ' returns.
        CardProdStatus = IIf(IsDBNull(mvarrec.Rows(0).Item("CardProdStatus")), 0, mvarrec.Rows(0).Item("CardProdStatus"))
        ReqOperator = IIf(IsDBNull(mvarrec.Rows(0).Item("ReqOperator")), 0, mvarrec.Rows(0).Item("ReqOperator"))
        ReqEntryTime = GetDateFromDB(mvarrec.Rows(0).Item("ReqEntryTime"))
        ReqEntryNode = IIf(IsDBNull(mvarrec.Rows(0).Item("ReqEntryNode")), 0, mvarrec.Rows(0).Item("ReqEntryNode"))
        ReqAuthorised = IIf(IsDBNull(mvarrec.Rows(0).Item("ReqAuthorised")), 0, mvarrec.Rows(0).Item("ReqAuthorised"))
        ReqSupervisor = IIf(IsDBNull(mvarrec.Rows(0).Item("ReqSupervisor")), 0, mvarrec.Rows(0).Item("ReqSupervisor"))
        ReqAuthorisedTime = GetDateFromDB(mvarrec.Rows(0).Item("ReqAuthorisedTime"))
        ReqAuthoNode = IIf(IsDBNull(mvarrec.Rows(0).Item("ReqAuthoNode")), 0, mvarrec.Rows(0).Item("ReqAuthoNode"))
        ReqStatus = IIf(IsDBNull(mvarrec.Rows(0).Item("ReqStatus")), 0, mvarrec.Rows(0).Item("ReqStatus"))
        RespAuto = IIf(IsDBNull(mvarrec.Rows(0).Item("RespAuto")), 0, mvarrec.Rows(0).Item("RespAuto"))
        RespRecordDate = GetDateFromDB(mvarrec.Rows(0).Item("RespRecordDate"))
        RespAccountNumber = IIf(IsDBNull(mvarrec.Rows(0).Item("RespAccountNumber")), 0, mvarrec.Rows(0).Item("RespAccountNumber"))
        RespEmbossLine1 = IIf(IsDBNull(mvarrec.Rows(0).Item("RespEmbossLine1")), "", mvarrec.Rows(0).Item("RespEmbossLine1"))
        RespCardStatus = IIf(IsDBNull(mvarrec.Rows(0).Item("RespCardStatus")), 0, mvarrec.Rows(0).Item("RespCardStatus"))
        RespCardEvent = IIf(IsDBNull(mvarrec.Rows(0).Item("RespCardEvent")), 0, mvarrec.Rows(0).Item("RespCardEvent"))
        RespParentClientNo = IIf(IsDBNull(mvarrec.Rows(0).Item("RespParentClientNo")), 0, mvarrec.Rows(0).Item("RespParentClientNo"))
        RespEventTime = GetDateFromDB(mvarrec.Rows(0).Item("RespEventTime"))
        RespFiller = IIf(IsDBNull(mvarrec.Rows(0).Item("RespFiller")), "", mvarrec.Rows(0).Item("RespFiller"))
        RespOperator = IIf(IsDBNull(mvarrec.Rows(0).Item("RespOperator")), 0, mvarrec.Rows(0).Item("RespOperator"))
        RespEntryTime = GetDateFromDB(mvarrec.Rows(0).Item("RespEntryTime"))
        RespEntryNode = IIf(IsDBNull(mvarrec.Rows(0).Item("RespEntryNode")), 0, mvarrec.Rows(0).Item("RespEntryNode"))
        RespAuthorised = IIf(IsDBNull(mvarrec.Rows(0).Item("RespAuthorised")), 0, mvarrec.Rows(0).Item("RespAuthorised"))
        RespSupervisor = IIf(IsDBNull(mvarrec.Rows(0).Item("RespSupervisor")), 0, mvarrec.Rows(0).Item("RespSupervisor"))
        RespAuthorisedTime = GetDateFromDB(mvarrec.Rows(0).Item("RespAuthorisedTime"))
        RespAuthoNode = IIf(IsDBNull(mvarrec.Rows(0).Item("RespAuthoNode")), 0, mvarrec.Rows(0).Item("RespAuthoNode"))
        RespStatus = IIf(IsDBNull(mvarrec.Rows(0).Item("RespStatus")), 0, mvarrec.Rows(0).Item("RespStatus"))
        CardCategory = IIf(IsDBNull(mvarrec.Rows(0).Item("CardCategory")), 0, mvarrec.Rows(0).Item("CardCategory"))
        ' Drops only the local reference; rsMain still points at the same table, which FillRs
        ' later writes into.
        mvarrec = Nothing
    End Sub
    ''' <summary>
    ''' Writes every property into row 0 of rsMain, changing only the in-memory row; saving happens
    ''' in dCustomerCards.InsertUpdateRecord. Null handling is column-specific: a ParentApllNumber
    ''' read as NULL becomes 0 in FillProperties and is written back as NULL, but an EmbossLine1
    ''' read as NULL becomes an empty string and is written back as that empty string.
    ''' </summary>
    Private Sub FillRs()
        Dim mvarRec As DataTable
        mvarRec = rsMain
        mvarRec.Rows(0).Item("ReqAuto") = ReqAuto
        mvarRec.Rows(0).Item("BranchCode") = BranchCode
        mvarRec.Rows(0).Item("CustNo") = CustNo
        mvarRec.Rows(0).Item("AcNo") = AcNo
        ' Dates go through GetDateForDB, the counterpart of GetDateFromDB used when loading.
        mvarRec.Rows(0).Item("ReqRecordDate") = GetDateForDB(ReqRecordDate)
        mvarRec.Rows(0).Item("InstitutionNumber") = InstitutionNumber
        mvarRec.Rows(0).Item("EmbossLine1") = EmbossLine1
        ' EmbossLine2 and BirthPlace map an empty string to null, unlike EmbossLine1 above.
        mvarRec.Rows(0).Item("EmbossLine2") = IIf(EmbossLine2 = "", System.DBNull.Value, EmbossLine2)
        mvarRec.Rows(0).Item("BirthPlace") = IIf(BirthPlace = "", System.DBNull.Value, BirthPlace)
        mvarRec.Rows(0).Item("ClientLanguage") = ClientLanguage
        mvarRec.Rows(0).Item("EmploymentStatus") = EmploymentStatus
        mvarRec.Rows(0).Item("ServiceContactID") = ServiceContactID
        mvarRec.Rows(0).Item("ConditionSet") = ConditionSet
        mvarRec.Rows(0).Item("ClientLimit") = ClientLimit
        mvarRec.Rows(0).Item("LimitCurrency") = LimitCurrency
        mvarRec.Rows(0).Item("SettlementMethod") = SettlementMethod
        mvarRec.Rows(0).Item("ClientLevel") = ClientLevel
        mvarRec.Rows(0).Item("BillingLevel") = BillingLevel
        mvarRec.Rows(0).Item("ParentApllNumber") = IIf(ParentApllNumber = 0, System.DBNull.Value, ParentApllNumber)
        mvarRec.Rows(0).Item("ContractReference") = IIf(ContractReference = "", System.DBNull.Value, ContractReference)
        mvarRec.Rows(0).Item("InstitutionAccountOfficer") = InstitutionAccountOfficer
        mvarRec.Rows(0).Item("ProviderAccountOfficer") = ProviderAccountOfficer
        mvarRec.Rows(0).Item("CardNumber") = CardNumber
        mvarRec.Rows(0).Item("ExpiryDate") = GetDateForDB(ExpiryDate)
        ' Writes the backing field rather than the CardProdStatus property, so a status reported
        ' from a pending request is never saved into this column; only the loaded or explicitly
        ' set value is stored.
        mvarRec.Rows(0).Item("CardProdStatus") = mvarCardProdStatus
        ' From here the request audit columns (operator, node, authorised flag, supervisor,
        ' status) treat 0 as unset and store null, so a real value of 0 cannot be saved for them.
        mvarRec.Rows(0).Item("ReqOperator") = IIf(ReqOperator = 0, System.DBNull.Value, ReqOperator)
        mvarRec.Rows(0).Item("ReqEntryTime") = GetDateForDB(ReqEntryTime)
        mvarRec.Rows(0).Item("ReqEntryNode") = IIf(ReqEntryNode = 0, System.DBNull.Value, ReqEntryNode)
        mvarRec.Rows(0).Item("ReqAuthorised") = IIf(ReqAuthorised = 0, System.DBNull.Value, ReqAuthorised)
        mvarRec.Rows(0).Item("ReqSupervisor") = IIf(ReqSupervisor = 0, System.DBNull.Value, ReqSupervisor)
        mvarRec.Rows(0).Item("ReqAuthorisedTime") = GetDateForDB(ReqAuthorisedTime)
        mvarRec.Rows(0).Item("ReqAuthoNode") = IIf(ReqAuthoNode = 0, System.DBNull.Value, ReqAuthoNode)
        mvarRec.Rows(0).Item("ReqStatus") = IIf(ReqStatus = 0, System.DBNull.Value, ReqStatus)
        ' RespAuto is written as is, 0 included, unlike most response columns that follow.
        mvarRec.Rows(0).Item("RespAuto") = RespAuto
        mvarRec.Rows(0).Item("RespRecordDate") = GetDateForDB(RespRecordDate)
        mvarRec.Rows(0).Item("RespAccountNumber") = IIf(RespAccountNumber = 0, System.DBNull.Value, RespAccountNumber)
        mvarRec.Rows(0).Item("RespEmbossLine1") = IIf(RespEmbossLine1 = "", System.DBNull.Value, RespEmbossLine1)
        mvarRec.Rows(0).Item("RespCardStatus") = IIf(RespCardStatus = 0, System.DBNull.Value, RespCardStatus)
        mvarRec.Rows(0).Item("RespCardEvent") = IIf(RespCardEvent = 0, System.DBNull.Value, RespCardEvent)
        mvarRec.Rows(0).Item("RespParentClientNo") = IIf(RespParentClientNo = 0, System.DBNull.Value, RespParentClientNo)
        mvarRec.Rows(0).Item("RespEventTime") = GetDateForDB(RespEventTime)
        mvarRec.Rows(0).Item("RespFiller") = IIf(RespFiller = "", System.DBNull.Value, RespFiller)
        mvarRec.Rows(0).Item("RespOperator") = IIf(RespOperator = 0, System.DBNull.Value, RespOperator)
        mvarRec.Rows(0).Item("RespEntryTime") = GetDateForDB(RespEntryTime)
        mvarRec.Rows(0).Item("RespEntryNode") = IIf(RespEntryNode = 0, System.DBNull.Value, RespEntryNode)
        mvarRec.Rows(0).Item("RespAuthorised") = IIf(RespAuthorised = 0, System.DBNull.Value, RespAuthorised)
        mvarRec.Rows(0).Item("RespSupervisor") = IIf(RespSupervisor = 0, System.DBNull.Value, RespSupervisor)
        mvarRec.Rows(0).Item("RespAuthorisedTime") = GetDateForDB(RespAuthorisedTime)
        mvarRec.Rows(0).Item("RespAuthoNode") = IIf(RespAuthoNode = 0, System.DBNull.Value, RespAuthoNode)
        mvarRec.Rows(0).Item("RespStatus") = IIf(RespStatus = 0, System.DBNull.Value, RespStatus)
        ' A CardCategory read as NULL comes back as 0 and is stored as NULL again.
        mvarRec.Rows(0).Item("CardCategory") = IIf(CardCategory = 0, System.DBNull.Value, CardCategory)
        mvarRec = Nothing
    End Sub
	
    ''' <summary>
    ''' Loads the card row for pCardNo and pAcNo and returns True only when a row came back; a
    ''' missing or empty table leaves the result at its default False and the properties holding
    ''' whatever they held before.
    ''' </summary>
    Public Function GetRecord(ByVal pCardNo As Decimal, ByVal pAcNo As Long) As Boolean
        Dim ReqCardDB As bCustomerCardRequest
        Dim db As dCustomerCards

        Try
            
            ' Reset first so a pending flag from a previously loaded card does not carry over,
            ' even when no row is found.
            blnCardProdStatus = False

            db = New dCustomerCards
            ' Replaces rsMain outright; InsertUpdateRecord relies on this when it calls
            ' GetRecord(0, 0) to obtain a table to work with.
            rsMain = db.GetRecord(pCardNo, pAcNo)

            If rsMain IsNot Nothing Then
                ' Checked after the Nothing test, so a missing table and an empty one both return
                ' False without touching the properties.
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()

                    ReqCardDB = New bCustomerCardRequest
                    ' Needs CardNumber, so it must follow FillProperties; the returned flag
                    ' decides whether the CardProdStatus getter returns vReqCardProdStatus.
                    blnCardProdStatus = ReqCardDB.IsStatusChangeRequestPending(CardNumber, vReqCardProdStatus)

                    GetRecord = True
                End If
            End If

        Catch ex As Exception
            ' Conversion failures inside FillProperties and errors from either data call all end
            ' up here, so callers receive every one of them through LANVOVEXError.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            ' Only clears the local references; no Dispose or close is called on either object
            ' here.
            db = Nothing
            ReqCardDB = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the current property values. For an update, GetRecord must have run first so that row
    ''' 0 of rsMain is the loaded card; FillRs then overwrites that row. UpdateMode is ByRef but is
    ''' not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim db As dCustomerCards
       
        Try
            db = New dCustomerCards

            ' An Insert always starts over, and so does an update with nothing loaded.
            ' GetRecord(0, 0) then replaces the new DataTable with whatever dCustomerCards returns
            ' for card 0 and account 0. It also resets blnCardProdStatus, and if that lookup finds
            ' a row, FillProperties overwrites the properties the caller set.
            If rsMain Is Nothing OrElse UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0, 0)
            End If

            ' Because FillRs always writes Rows(0), the appended row receives the values only when
            ' the lookup table came back empty.
            If UpdateMode = DataUpdateEnum.Insert Then
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            ' Order matters: the table and its row must exist before FillRs, which indexes Rows(0)
            ' without checking.
            FillRs()
            ' The Boolean result comes straight from the data layer.
            Return db.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            db = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes pCardNo, pSpr, pAuthoNode and pStatus straight to dCustomerCards; it neither reads
    ''' nor changes rsMain or the properties, so a loaded instance keeps its old CardProdStatus
    ''' until GetRecord runs again.
    ''' </summary>
    Public Function UpdateStatusByCardNumber(ByVal pCardNo As Decimal, ByVal pSpr As Integer, ByVal pAuthoNode As Integer, ByVal pStatus As CardProductionStatus) As Boolean
        Dim db As dCustomerCards

        Try
            db = New dCustomerCards

            Return db.UpdateStatusByCardNumber(pCardNo, pSpr, pAuthoNode, pStatus)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateStatusByCardNumber", gModuleName)
        Finally
            db = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Pass-through to dCustomerCards for one account; the returned table is not copied into rsMain
    ''' or the properties.
    ''' </summary>
    Public Function GetCustomerCardDetailForEmailStatment(ByVal pAcNo As Long) As DataTable
        Dim db As dCustomerCards

        Try
            db = New dCustomerCards

            Return db.GetCustomerCardDetailForEmailStatment(pAcNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerCardDetailForEmailStatment", gModuleName)
        Finally
            db = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pass-through like the one above; pCardNumber is a Long here while CardNumber is Decimal, so
    ''' under Option Strict Off a Decimal passed in is converted implicitly, and a value beyond
    ''' Long's range throws.
    ''' </summary>
    Public Function GetCustomerCardDetailForATM(ByVal pAcNo As Long, ByVal pCardNumber As Long) As DataTable
        Dim db As dCustomerCards

        Try
            db = New dCustomerCards

            Return db.GetCustomerCardDetailForATM(pAcNo, pCardNumber)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerCardDetailForATM", gModuleName)
        Finally
            db = Nothing
        End Try
    End Function


End Class
