' Loads a customer-defaults template by its Short code and exposes each of its flags as a
' read/write property. GetTypRecord asks a fresh dCustomerDefaults object for the template and
' keeps the returned table in rsMain. Only when that table has rows does it call
' FillPropertiesType, which fills the values that the Vis properties read and write. rsMain and
' the mvar fields are instance state shared by all these members, so GetTypRecord has to succeed
' before the properties reflect a template, and a property set afterwards changes only its own
' field, never rsMain. Most flags are Short, the date flags are Object, HighNetWorthVis is Byte
' and the two cell-number flags are Double.
Partial Public Class bCustomerDefaults
    Inherits BusinessCommon

    ''' <summary>
    ''' Looks up the defaults template stored under pTemplateCode. Returns True only when at
    ''' least one row came back and the properties were filled from it. Errors surface as
    ''' exceptions, never as False.
    ''' </summary>
    Public Function GetTypRecord(ByVal pTemplateCode As Short, Optional ByRef sQuery As Object = Nothing) As Boolean


        ' Everything from building the data object onward is inside this Try. A failure in the
        ' dCustomerDefaults constructor is therefore wrapped and rethrown in the same way as a
        ' failed query or a failed fill, so callers need to handle only one kind of error path.
        Try

            ' A new data-access object is made on every call, so no data-layer state carries
            ' over between lookups.
            Dim oData As New Solroza.Banking.CBS.CBSData.dCustomerDefaults
            ' The instance assigned here is the one the lookup below is called on and the one
            ' released at the end of the Try.
            oData = New Solroza.Banking.CBS.CBSData.dCustomerDefaults

            ' rsMain is replaced even when the new result is Nothing or empty. The Vis
            ' properties are only refilled when rows exist, so after a False return rsMain no
            ' longer matches the values the properties still report.
            rsMain = oData.GetTypRecord(pTemplateCode)

            ' This default is set after the fetch. On a False return FillPropertiesType is
            ' never called, so every Vis property keeps whatever the previously loaded
            ' template set.
            GetTypRecord = False
            ' AndAlso keeps Rows.Count from being read when the data layer hands back Nothing.
            ' With And, that case would throw NullReferenceException and reach the Catch. Only
            ' "at least one row" is tested here, so several rows for one code still count as
            ' found.
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                ' This runs only once the check above has shown at least one row exists.
                FillPropertiesType()
                ' This is set only after FillPropertiesType returns normally. If filling
                ' throws, the caller gets the wrapped exception and never sees a True result.
                GetTypRecord = True
            End If

            ' This only drops the local reference. When an exception is thrown it is skipped,
            ' and oData simply goes out of scope.
            oData = Nothing

        Catch ex As Exception

            ' Any failure, whether from the data layer or from FillPropertiesType, is wrapped
            ' with the method and module name and thrown again. The function therefore never
            ' reports a failure by returning False. False only ever means the lookup returned
            ' nothing.
            Throw LANVOVEXError(ex, "GetTypRecord", gModuleName)
        End Try

    End Function

#Region "Check Visibility"

    ''' <summary>
    ''' Each property in this region exposes one flag of the loaded template. The setters store
    ''' the given Short as is, with no range or meaning check, so any Short value is accepted.
    ''' </summary>
    Public Property CustomerTypeVis() As Short
        Get
            ' This getter hands the field back without CShort, so it adds no explicit rounding or
            ' range conversion of its own. The same holds for every getter in this region that
            ' lacks CShort, which is why the Object and Short flags behave differently when read.
            CustomerTypeVis = mvarCustomerType
        End Get
        Set(ByVal Value As Short)
            ' The setter touches only this field. rsMain keeps the table it was filled from, so
            ' after a change the table and the property no longer agree, and nothing in this
            ' region records that a flag was changed.
            mvarCustomerType = Value
        End Set
    End Property
    ''' <summary>
    ''' This getter, and every other getter wrapped in CShort, converts the stored value on each
    ''' read. A value outside -32768..32767 raises OverflowException at read time, not when it
    ''' was stored. A fractional value rounds to even, so 2.5 reads as 2 and 3.5 as 4.
    ''' </summary>
    Public Property TITLEVis() As Short
        Get
            TITLEVis = CShort(mvarTitle)
        End Get
        Set(ByVal Value As Short)
            ' Values written through this setter are already Shorts. The CShort in the getter
            ' therefore matters only for values that reach the field some other way, for example
            ' from other members of the class.
            mvarTitle = Value
        End Set
    End Property
    ''' <summary>
    ''' NameVis and ShortNameVis have separate fields, so they can hold different values at once,
    ''' for example NameVis 1 with ShortNameVis 0. Neither setter reads or adjusts the other.
    ''' </summary>
    Public Property NameVis() As Short
        Get
            NameVis = CShort(mvarName)
        End Get
        Set(ByVal Value As Short)
            mvarName = Value
        End Set
    End Property
    Public Property ShortNameVis() As Short
        Get
            ShortNameVis = CShort(mvarShortName)
        End Get
        Set(ByVal Value As Short)
            mvarShortName = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the Short flags, this is typed Object and passes the stored value through
    ''' unconverted. Callers must convert it themselves, and the value may not be a Short at
    ''' all. The other date flags (anniversary, passport, credit-card expiry, modify,
    ''' registration, death, insolvency, NPA and open dates) work the same way.
    ''' </summary>
    Public Property BirthDateVis() As Object
        Get
            ' The stored Object is returned as is, Nothing included. For example, if a caller
            ' stores the String "1" here, CShort on the caller's side yields 1, while a String
            ' such as "Y" makes that CShort throw InvalidCastException.
            BirthDateVis = mvarBirthDate
        End Get
        Set(ByVal Value As Object)
            ' Because the setter takes Object, any value is accepted, whether a Date, a String or
            ' Nothing. No check ties it to the Short flags used elsewhere in the region.
            mvarBirthDate = Value
        End Set
    End Property
    Public Property AnniversaryDateVis() As Object
        Get
            AnniversaryDateVis = mvarAnniversaryDate
        End Get
        Set(ByVal Value As Object)
            mvarAnniversaryDate = Value
        End Set
    End Property
    ''' <summary>
    ''' SexVis follows the TITLEVis pattern: a Short goes in through the setter and comes out
    ''' through CShort.
    ''' </summary>
    Public Property SexVis() As Short
        Get
            SexVis = CShort(mvarSex)
        End Get
        Set(ByVal Value As Short)
            mvarSex = Value
        End Set
    End Property
    ''' <summary>
    ''' The residential group (three address lines, city, pin, two phones and fax) uses the same
    ''' CShort getter shape as the office group further down. Callers can therefore read both groups
    ''' the same way.
    ''' </summary>
    Public Property ResAddress1Vis() As Short
        Get
            ResAddress1Vis = CShort(mvarResAddress1)
        End Get
        Set(ByVal Value As Short)
            mvarResAddress1 = Value
        End Set
    End Property
    Public Property ResAddress2Vis() As Short
        Get
            ResAddress2Vis = CShort(mvarResAddress2)
        End Get
        Set(ByVal Value As Short)
            mvarResAddress2 = Value
        End Set
    End Property
    Public Property ResAddress3Vis() As Short
        Get
            ResAddress3Vis = CShort(mvarResAddress3)
        End Get
        Set(ByVal Value As Short)
            mvarResAddress3 = Value
        End Set
    End Property
    Public Property ResCityVis() As Short
        Get
            ResCityVis = CShort(mvarResCity)
        End Get
        Set(ByVal Value As Short)
            mvarResCity = Value
        End Set
    End Property
    Public Property ResPinVis() As Short
        Get
            ResPinVis = CShort(mvarResPin)
        End Get
        Set(ByVal Value As Short)
            mvarResPin = Value
        End Set
    End Property
    Public Property ResPhone1Vis() As Short
        Get
            ResPhone1Vis = CShort(mvarResPhone1)
        End Get
        Set(ByVal Value As Short)
            mvarResPhone1 = Value
        End Set
    End Property
    Public Property ResPhone2Vis() As Short
        Get
            ResPhone2Vis = CShort(mvarResPhone2)
        End Get
        Set(ByVal Value As Short)
            mvarResPhone2 = Value
        End Set
    End Property
    Public Property ResFaxVis() As Short
        Get
            ResFaxVis = CShort(mvarResFax)
        End Get
        Set(ByVal Value As Short)
            mvarResFax = Value
        End Set
    End Property
    ''' <summary>
    ''' OfficeVis and DesignationVis sit before the office address lines and read the same way.
    ''' Their fields are separate from the residential ones, so setting one group never changes the
    ''' other.
    ''' </summary>
    Public Property OfficeVis() As Short
        Get
            OfficeVis = CShort(mvarOffice)
        End Get
        Set(ByVal Value As Short)
            mvarOffice = Value
        End Set
    End Property
    Public Property DesignationVis() As Short
        Get
            DesignationVis = CShort(mvarDesignation)
        End Get
        Set(ByVal Value As Short)
            mvarDesignation = Value
        End Set
    End Property
    Public Property OfficeAddress1Vis() As Short
        Get
            OfficeAddress1Vis = CShort(mvarOfficeAddress1)
        End Get
        Set(ByVal Value As Short)
            mvarOfficeAddress1 = Value
        End Set
    End Property
    Public Property OfficeAddress2Vis() As Short
        Get
            OfficeAddress2Vis = CShort(mvarOfficeAddress2)
        End Get
        Set(ByVal Value As Short)
            mvarOfficeAddress2 = Value
        End Set
    End Property
    Public Property OfficeAddress3Vis() As Short
        Get
            OfficeAddress3Vis = CShort(mvarOfficeAddress3)
        End Get
        Set(ByVal Value As Short)
            mvarOfficeAddress3 = Value
        End Set
    End Property
    ''' <summary>
    ''' The office city, pin, phone and fax flags use the Off prefix instead of Office, both in the
    ''' property names and in their fields. That matters when searching the class for them.
    ''' </summary>
    Public Property OffCityVis() As Short
        Get
            OffCityVis = CShort(mvarOffCity)
        End Get
        Set(ByVal Value As Short)
            mvarOffCity = Value
        End Set
    End Property
    Public Property OffPinVis() As Short
        Get
            OffPinVis = CShort(mvarOffPin)
        End Get
        Set(ByVal Value As Short)
            mvarOffPin = Value
        End Set
    End Property
    Public Property OffPhone1Vis() As Short
        Get
            OffPhone1Vis = CShort(mvarOffPhone1)
        End Get
        Set(ByVal Value As Short)
            mvarOffPhone1 = Value
        End Set
    End Property
    Public Property OffPhone2Vis() As Short
        Get
            OffPhone2Vis = CShort(mvarOffPhone2)
        End Get
        Set(ByVal Value As Short)
            mvarOffPhone2 = Value
        End Set
    End Property
    Public Property OffFaxVis() As Short
        Get
            OffFaxVis = CShort(mvarOffFax)
        End Get
        Set(ByVal Value As Short)
            mvarOffFax = Value
        End Set
    End Property
    ''' <summary>
    ''' EmailIDVis, CorrEmailVis and TransEmailIDVis each have their own field, so the three e-mail
    ''' flags can hold different values for one template.
    ''' </summary>
    Public Property EmailIDVis() As Short
        Get
            EmailIDVis = CShort(mvarEmailID)
        End Get
        Set(ByVal Value As Short)
            mvarEmailID = Value
        End Set
    End Property
    Public Property WebVis() As Short
        Get
            WebVis = CShort(mvarWeb)
        End Get
        Set(ByVal Value As Short)
            mvarWeb = Value
        End Set
    End Property
    ''' <summary>
    ''' CellPhoneVis is a Short flag kept apart from the Double-typed CellNo1Vis and CellNo2Vis near
    ''' the end of the region. Each of the three has its own field.
    ''' </summary>
    Public Property CellPhoneVis() As Short
        Get
            CellPhoneVis = CShort(mvarCellPhone)
        End Get
        Set(ByVal Value As Short)
            mvarCellPhone = Value
        End Set
    End Property
    Public Property MembertypeVis() As Short
        Get
            MembertypeVis = CShort(mvarMembertype)
        End Get
        Set(ByVal Value As Short)
            mvarMembertype = Value
        End Set
    End Property
    ''' <summary>
    ''' From here the getters alternate between two styles. GroupNoVis, LimitVis and the run from
    ''' CategoryVis to JointVis return their fields without CShort, while PANVis and BSRCodeVis
    ''' convert with CShort.
    ''' </summary>
    Public Property GroupNoVis() As Short
        Get
            GroupNoVis = mvarGroupNo
        End Get
        Set(ByVal Value As Short)
            mvarGroupNo = Value
        End Set
    End Property
    Public Property PANVis() As Short
        Get
            PANVis = CShort(mvarPAN)
        End Get
        Set(ByVal Value As Short)
            mvarPAN = Value
        End Set
    End Property
    Public Property BSRCodeVis() As Short
        Get
            BSRCodeVis = CShort(mvarBSRCode)
        End Get
        Set(ByVal Value As Short)
            mvarBSRCode = Value
        End Set
    End Property
    Public Property LimitVis() As Short
        Get
            LimitVis = mvarLimit
        End Get
        Set(ByVal Value As Short)
            mvarLimit = Value
        End Set
    End Property
    ''' <summary>
    ''' CategoryVis through JointVis form one run of directly returned flags. Any conversion to
    ''' Short for them happens only through the getter's assignment to its Short return value.
    ''' </summary>
    Public Property CategoryVis() As Short
        Get
            CategoryVis = mvarCategory
        End Get
        Set(ByVal Value As Short)
            mvarCategory = Value
        End Set
    End Property
    Public Property CountryVis() As Short
        Get
            CountryVis = mvarCountry
        End Get
        Set(ByVal Value As Short)
            mvarCountry = Value
        End Set
    End Property
    Public Property ConstitutionVis() As Short
        Get
            ConstitutionVis = mvarConstitution
        End Get
        Set(ByVal Value As Short)
            mvarConstitution = Value
        End Set
    End Property
    Public Property NRIVis() As Short
        Get
            NRIVis = mvarNRI
        End Get
        Set(ByVal Value As Short)
            mvarNRI = Value
        End Set
    End Property
    Public Property ClassificationVis() As Short
        Get
            ClassificationVis = mvarClassification
        End Get
        Set(ByVal Value As Short)
            mvarClassification = Value
        End Set
    End Property
    Public Property OccupationVis() As Short
        Get
            OccupationVis = mvarOccupation
        End Get
        Set(ByVal Value As Short)
            mvarOccupation = Value
        End Set
    End Property
    Public Property LocationVis() As Short
        Get
            LocationVis = mvarLocation
        End Get
        Set(ByVal Value As Short)
            mvarLocation = Value
        End Set
    End Property
    ''' <summary>
    ''' MinorVis, GuardianCustNoVis, GuardianNameVis and RelationMinorVis are held in independent
    ''' fields. Setting one neither clears nor sets the others, so a template can mark a guardian
    ''' flag without the minor flag.
    ''' </summary>
    Public Property MinorVis() As Short
        Get
            MinorVis = mvarMinor
        End Get
        Set(ByVal Value As Short)
            mvarMinor = Value
        End Set
    End Property
    Public Property StaffVis() As Short
        Get
            StaffVis = mvarStaff
        End Get
        Set(ByVal Value As Short)
            mvarStaff = Value
        End Set
    End Property
    Public Property ITCodeVis() As Short
        Get
            ITCodeVis = mvarITCode
        End Get
        Set(ByVal Value As Short)
            mvarITCode = Value
        End Set
    End Property
    Public Property JointVis() As Short
        Get
            JointVis = mvarJoint
        End Get
        Set(ByVal Value As Short)
            mvarJoint = Value
        End Set
    End Property
    ''' <summary>
    ''' The passport group mixes types. The number and issue-place flags are Short and read through
    ''' CShort, while the issue and expiry dates are Object flags that are returned unconverted.
    ''' </summary>
    Public Property PassportNumberVis() As Short
        Get
            PassportNumberVis = CShort(mvarPassportNumber)
        End Get
        Set(ByVal Value As Short)
            mvarPassportNumber = Value
        End Set
    End Property
    ''' <summary>
    ''' Reading this property or PassportExpiryDateVis cannot raise a conversion error, because no
    ''' conversion is made here. Any cast failure happens later, in the caller.
    ''' </summary>
    Public Property PassportIssueDateVis() As Object
        Get
            PassportIssueDateVis = mvarPassportIssueDate
        End Get
        Set(ByVal Value As Object)
            mvarPassportIssueDate = Value
        End Set
    End Property
    Public Property PassportExpiryDateVis() As Object
        Get
            PassportExpiryDateVis = mvarPassportExpiryDate
        End Get
        Set(ByVal Value As Object)
            mvarPassportExpiryDate = Value
        End Set
    End Property
    Public Property PassportIssuePlaceVis() As Short
        Get
            PassportIssuePlaceVis = CShort(mvarPassportIssuePlace)
        End Get
        Set(ByVal Value As Short)
            mvarPassportIssuePlace = Value
        End Set
    End Property
    ''' <summary>
    ''' The contact group switches style part way. Person and the first two address lines use
    ''' CShort, and from ContactAddress3Vis through ContactPhoneNoVis the field is returned
    ''' directly.
    ''' </summary>
    Public Property ContactPersonVis() As Short
        Get
            ContactPersonVis = CShort(mvarContactPerson)
        End Get
        Set(ByVal Value As Short)
            mvarContactPerson = Value
        End Set
    End Property
    Public Property ContactAddress1Vis() As Short
        Get
            ContactAddress1Vis = CShort(mvarContactAddress1)
        End Get
        Set(ByVal Value As Short)
            mvarContactAddress1 = Value
        End Set
    End Property
    Public Property ContactAddress2Vis() As Short
        Get
            ContactAddress2Vis = CShort(mvarContactAddress2)
        End Get
        Set(ByVal Value As Short)
            mvarContactAddress2 = Value
        End Set
    End Property
    ''' <summary>
    ''' This getter returns the field without CShort, unlike ContactAddress1Vis and
    ''' ContactAddress2Vis. Any conversion happens implicitly on return.
    ''' </summary>
    Public Property ContactAddress3Vis() As Short
        Get
            ContactAddress3Vis = mvarContactAddress3
        End Get
        Set(ByVal Value As Short)
            mvarContactAddress3 = Value
        End Set
    End Property
    Public Property ContactCityVis() As Short
        Get
            ContactCityVis = mvarContactCity
        End Get
        Set(ByVal Value As Short)
            mvarContactCity = Value
        End Set
    End Property
    ''' <summary>
    ''' ContactPinVis and ContactPhoneNoVis are separate from the residential and office pin and
    ''' phone flags. Each of those groups keeps its own fields.
    ''' </summary>
    Public Property ContactPinVis() As Short
        Get
            ContactPinVis = mvarContactPin
        End Get
        Set(ByVal Value As Short)
            mvarContactPin = Value
        End Set
    End Property
    Public Property ContactPhoneNoVis() As Short
        Get
            ContactPhoneNoVis = mvarContactPhoneNo
        End Get
        Set(ByVal Value As Short)
            mvarContactPhoneNo = Value
        End Set
    End Property
    Public Property VIPVis() As Short
        Get
            VIPVis = mvarVIP
        End Get
        Set(ByVal Value As Short)
            mvarVIP = Value
        End Set
    End Property
    Public Property StatusVis() As Short
        Get
            StatusVis = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Each channel from here on comes as a pair: an Allowed flag returned directly and a Password
    ''' flag read through CShort. The pairs are enquiry terminal, tele-banking, e-bank, ATM, WAP and
    ''' RAT. Every field is independent, so a Password flag can be nonzero while its Allowed flag is
    ''' zero.
    ''' </summary>
    Public Property EnqTerminalAllowedVis() As Short
        Get
            EnqTerminalAllowedVis = mvarEnqTerminalAllowed
        End Get
        Set(ByVal Value As Short)
            mvarEnqTerminalAllowed = Value
        End Set
    End Property
    Public Property EnqTerminalPasswordVis() As Short
        Get
            EnqTerminalPasswordVis = CShort(mvarEnqTerminalPassword)
        End Get
        Set(ByVal Value As Short)
            mvarEnqTerminalPassword = Value
        End Set
    End Property
    Public Property TeleBankingAllowedVis() As Short
        Get
            TeleBankingAllowedVis = mvarTeleBankingAllowed
        End Get
        Set(ByVal Value As Short)
            mvarTeleBankingAllowed = Value
        End Set
    End Property
    Public Property TeleBankingPasswordVis() As Short
        Get
            TeleBankingPasswordVis = CShort(mvarTeleBankingPassword)
        End Get
        Set(ByVal Value As Short)
            mvarTeleBankingPassword = Value
        End Set
    End Property
    ''' <summary>
    ''' EBankAllowedVis and EBankPasswordVis follow the same Allowed and Password pairing as the
    ''' enquiry-terminal and tele-banking flags above.
    ''' </summary>
    Public Property EBankAllowedVis() As Short
        Get
            EBankAllowedVis = mvarEBankAllowed
        End Get
        Set(ByVal Value As Short)
            mvarEBankAllowed = Value
        End Set
    End Property
    Public Property EBankPasswordVis() As Short
        Get
            EBankPasswordVis = CShort(mvarEBankPassword)
        End Get
        Set(ByVal Value As Short)
            mvarEBankPassword = Value
        End Set
    End Property
    Public Property ATMAllowedVis() As Short
        Get
            ATMAllowedVis = mvarATMAllowed
        End Get
        Set(ByVal Value As Short)
            mvarATMAllowed = Value
        End Set
    End Property
    Public Property ATMPasswordVis() As Short
        Get
            ATMPasswordVis = CShort(mvarATMPassword)
        End Get
        Set(ByVal Value As Short)
            mvarATMPassword = Value
        End Set
    End Property
    Public Property WAPAllowedVis() As Short
        Get
            WAPAllowedVis = mvarWAPAllowed
        End Get
        Set(ByVal Value As Short)
            mvarWAPAllowed = Value
        End Set
    End Property
    Public Property WAPPasswordVis() As Short
        Get
            WAPPasswordVis = CShort(mvarWAPPassword)
        End Get
        Set(ByVal Value As Short)
            mvarWAPPassword = Value
        End Set
    End Property
    ''' <summary>
    ''' RATAllowedVis and RATPasswordVis close the channel pairs. As with the others, neither setter
    ''' checks its partner flag.
    ''' </summary>
    Public Property RATAllowedVis() As Short
        Get
            RATAllowedVis = mvarRATAllowed
        End Get
        Set(ByVal Value As Short)
            mvarRATAllowed = Value
        End Set
    End Property
    Public Property RATPasswordVis() As Short
        Get
            RATPasswordVis = CShort(mvarRATPassword)
        End Get
        Set(ByVal Value As Short)
            mvarRATPassword = Value
        End Set
    End Property
    ''' <summary>
    ''' The credit-card group has Allowed and Type flags that are returned directly, an IssueBy flag
    ''' read through CShort and an Object expiry date. As with the channel pairs, no field is
    ''' checked against the others.
    ''' </summary>
    Public Property CreditCardAllowedVis() As Short
        Get
            CreditCardAllowedVis = mvarCreditCardAllowed
        End Get
        Set(ByVal Value As Short)
            mvarCreditCardAllowed = Value
        End Set
    End Property
    Public Property CreditCardTypeVis() As Short
        Get
            CreditCardTypeVis = mvarCreditCardType
        End Get
        Set(ByVal Value As Short)
            mvarCreditCardType = Value
        End Set
    End Property
    Public Property CreditCardIssueByVis() As Short
        Get
            CreditCardIssueByVis = CShort(mvarCreditCardIssueBy)
        End Get
        Set(ByVal Value As Short)
            mvarCreditCardIssueBy = Value
        End Set
    End Property
    Public Property CreditCardExpiryDateVis() As Object
        Get
            CreditCardExpiryDateVis = mvarCreditCardExpiryDate
        End Get
        Set(ByVal Value As Object)
            mvarCreditCardExpiryDate = Value
        End Set
    End Property
    ''' <summary>
    ''' TDSGroupVis, TDSVis and TDSReasonVis are separate fields. Only TDSReasonVis converts with
    ''' CShort on read.
    ''' </summary>
    Public Property TDSGroupVis() As Short
        Get
            TDSGroupVis = mvarTDSGroup
        End Get
        Set(ByVal Value As Short)
            mvarTDSGroup = Value
        End Set
    End Property
    ''' <summary>
    ''' ModifyDateVis, OperatorIDVis, SupervisorVis and AuthorisedVis are plain flags like the rest.
    ''' Their setters record nothing about the caller or the time of the change.
    ''' </summary>
    Public Property ModifyDateVis() As Object
        Get
            ModifyDateVis = mvarModifyDate
        End Get
        Set(ByVal Value As Object)
            mvarModifyDate = Value
        End Set
    End Property
    ''' <summary>
    ''' The backing field is mvarOperator, without the ID suffix of the property name.
    ''' </summary>
    Public Property OperatorIDVis() As Short
        Get
            OperatorIDVis = mvarOperator
        End Get
        Set(ByVal Value As Short)
            mvarOperator = Value
        End Set
    End Property
    Public Property SupervisorVis() As Short
        Get
            SupervisorVis = mvarSupervisor
        End Get
        Set(ByVal Value As Short)
            mvarSupervisor = Value
        End Set
    End Property
    Public Property AuthorisedVis() As Short
        Get
            AuthorisedVis = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property
    Public Property IntGracePrdVis() As Short
        Get
            IntGracePrdVis = mvarIntGracePrd
        End Get
        Set(ByVal Value As Short)
            mvarIntGracePrd = Value
        End Set
    End Property
    Public Property EmpIDVis() As Short
        Get
            EmpIDVis = CShort(mvarEmpID)
        End Get
        Set(ByVal Value As Short)
            mvarEmpID = Value
        End Set
    End Property
    ''' <summary>
    ''' RegistrationNoVis converts with CShort, while RegistrationDateVis passes its Object through
    ''' unchanged. This is the same split as in the passport group.
    ''' </summary>
    Public Property RegistrationNoVis() As Short
        Get
            RegistrationNoVis = CShort(mvarRegistrationNo)
        End Get
        Set(ByVal Value As Short)
            mvarRegistrationNo = Value
        End Set
    End Property
    Public Property RegistrationDateVis() As Object
        Get
            RegistrationDateVis = mvarRegistrationDate
        End Get
        Set(ByVal Value As Object)
            mvarRegistrationDate = Value
        End Set
    End Property
    Public Property CreditGradeVis() As Short
        Get
            CreditGradeVis = mvarCreditGrade
        End Get
        Set(ByVal Value As Short)
            mvarCreditGrade = Value
        End Set
    End Property
    Public Property CapAdqCodeVis() As Short
        Get
            CapAdqCodeVis = mvarCapAdqCode
        End Get
        Set(ByVal Value As Short)
            mvarCapAdqCode = Value
        End Set
    End Property
    ''' <summary>
    ''' GuardianCustNoVis returns its field directly, while GuardianNameVis below goes through
    ''' CShort. The two guardian flags therefore differ in how a stored value is converted on read.
    ''' </summary>
    Public Property GuardianCustNoVis() As Short
        Get
            GuardianCustNoVis = mvarGuardianCustNo
        End Get
        Set(ByVal Value As Short)
            mvarGuardianCustNo = Value
        End Set
    End Property
    Public Property GuardianNameVis() As Short
        Get
            GuardianNameVis = CShort(mvarGuardianName)
        End Get
        Set(ByVal Value As Short)
            mvarGuardianName = Value
        End Set
    End Property
    ''' <summary>
    ''' IsMemberVis, MemberNoVis and NoofSharesVis can be set in any combination. For example,
    ''' IsMemberVis 0 with MemberNoVis 1 is stored exactly as given, with no cross-check.
    ''' </summary>
    Public Property IsMemberVis() As Short
        Get
            IsMemberVis = mvarIsMember
        End Get
        Set(ByVal Value As Short)
            mvarIsMember = Value
        End Set
    End Property
    Public Property MemberNoVis() As Short
        Get
            MemberNoVis = CShort(mvarMemberNo)
        End Get
        Set(ByVal Value As Short)
            mvarMemberNo = Value
        End Set
    End Property
    Public Property NoofSharesVis() As Short
        Get
            NoofSharesVis = mvarNoofShares
        End Get
        Set(ByVal Value As Short)
            mvarNoofShares = Value
        End Set
    End Property
    ''' <summary>
    ''' The death group holds a Short flag, an Object date, a certificate flag, a remarks flag read
    ''' through CShort and an instruction flag. Setting DeathVis changes none of the related flags.
    ''' </summary>
    Public Property DeathVis() As Short
        Get
            DeathVis = mvarDeath
        End Get
        Set(ByVal Value As Short)
            mvarDeath = Value
        End Set
    End Property
    Public Property DeathDateVis() As Object
        Get
            DeathDateVis = mvarDeathDate
        End Get
        Set(ByVal Value As Object)
            mvarDeathDate = Value
        End Set
    End Property
    Public Property DeathCertRcdVis() As Short
        Get
            DeathCertRcdVis = mvarDeathCertRcd
        End Get
        Set(ByVal Value As Short)
            mvarDeathCertRcd = Value
        End Set
    End Property
    Public Property DeathRemarksVis() As Short
        Get
            DeathRemarksVis = CShort(mvarDeathRemarks)
        End Get
        Set(ByVal Value As Short)
            mvarDeathRemarks = Value
        End Set
    End Property
    Public Property DeathInstrOprVis() As Short
        Get
            DeathInstrOprVis = mvarDeathInstrOpr
        End Get
        Set(ByVal Value As Short)
            mvarDeathInstrOpr = Value
        End Set
    End Property
    ''' <summary>
    ''' The property is spelled InSolvent while the field is mvarInsolvent. The insolvency group
    ''' mirrors the death group, with a flag, an Object date and an instruction flag, but it has no
    ''' certificate or remarks flag.
    ''' </summary>
    Public Property InSolventVis() As Short
        Get
            InSolventVis = mvarInsolvent
        End Get
        Set(ByVal Value As Short)
            mvarInsolvent = Value
        End Set
    End Property
    Public Property InsolventDateVis() As Object
        Get
            InsolventDateVis = mvarInsolventDate
        End Get
        Set(ByVal Value As Object)
            mvarInsolventDate = Value
        End Set
    End Property
    Public Property InsolventInstrOprVis() As Short
        Get
            InsolventInstrOprVis = mvarInsolventInstrOpr
        End Get
        Set(ByVal Value As Short)
            mvarInsolventInstrOpr = Value
        End Set
    End Property
    ''' <summary>
    ''' IsNPAVis, NpaDateVis, NPARevDateVis and the later NPACodeVis are independent fields. The two
    ''' dates are Object and come back unconverted.
    ''' </summary>
    Public Property IsNPAVis() As Short
        Get
            IsNPAVis = mvarIsNPA
        End Get
        Set(ByVal Value As Short)
            mvarIsNPA = Value
        End Set
    End Property
    Public Property NpaDateVis() As Object
        Get
            NpaDateVis = mvarNpaDate
        End Get
        Set(ByVal Value As Object)
            mvarNpaDate = Value
        End Set
    End Property
    Public Property NPARevDateVis() As Object
        Get
            NPARevDateVis = mvarNPARevDate
        End Get
        Set(ByVal Value As Object)
            mvarNPARevDate = Value
        End Set
    End Property
    Public Property LicenceNoVis() As Short
        Get
            LicenceNoVis = CShort(mvarLicenceNo)
        End Get
        Set(ByVal Value As Short)
            mvarLicenceNo = Value
        End Set
    End Property
    Public Property IdentityNoVis() As Short
        Get
            IdentityNoVis = CShort(mvarIdentityNo)
        End Get
        Set(ByVal Value As Short)
            mvarIdentityNo = Value
        End Set
    End Property
    Public Property TDSVis() As Short
        Get
            TDSVis = mvarTDS
        End Get
        Set(ByVal Value As Short)
            mvarTDS = Value
        End Set
    End Property
    Public Property TDSReasonVis() As Short
        Get
            TDSReasonVis = CShort(mvarTDSReason)
        End Get
        Set(ByVal Value As Short)
            mvarTDSReason = Value
        End Set
    End Property
    ''' <summary>
    ''' StatementIndVis and StatementFrqVis are separate flags. Neither setter looks at the other's
    ''' value.
    ''' </summary>
    Public Property StatementIndVis() As Short
        Get
            StatementIndVis = mvarStatementInd
        End Get
        Set(ByVal Value As Short)
            mvarStatementInd = Value
        End Set
    End Property
    Public Property StatementFrqVis() As Short
        Get
            StatementFrqVis = mvarStatementFrq
        End Get
        Set(ByVal Value As Short)
            mvarStatementFrq = Value
        End Set
    End Property
    Public Property CorrEmailVis() As Short
        Get
            CorrEmailVis = CShort(mvarCorrEmail)
        End Get
        Set(ByVal Value As Short)
            mvarCorrEmail = Value
        End Set
    End Property
    ''' <summary>
    ''' There is no setter, so callers can only read this value. It comes from
    ''' mvarCustomerBaseType as set elsewhere in this class, and it is returned as a
    ''' CustomerTypesEnum rather than a Short.
    ''' </summary>
    Public ReadOnly Property CustomerBaseTypeVis() As Enums.EnumClass.CustomerTypesEnum
        Get
            ' The value comes back typed as CustomerTypesEnum. .NET does not range-check enum
            ' values, so a number that matches no named member is still returned as is.
            CustomerBaseTypeVis = mvarCustomerBaseType
        End Get
    End Property
    Public Property AuthorityToOperateVis() As Short
        Get
            AuthorityToOperateVis = mvarAuthorityToOperate
        End Get
        Set(ByVal Value As Short)
            mvarAuthorityToOperate = Value
        End Set
    End Property
    ''' <summary>
    ''' The capital flags, from ReqdCapitalVis through NonFundedCapitalVis, are all Short and
    ''' returned without CShort. Nothing links the funded and non-funded flags to each other or to
    ''' the share flags.
    ''' </summary>
    Public Property ReqdCapitalVis() As Short
        Get
            ReqdCapitalVis = mvarReqdCapital
        End Get
        Set(ByVal Value As Short)
            mvarReqdCapital = Value
        End Set
    End Property
    Public Property TotalValueOfSharesVis() As Short
        Get
            TotalValueOfSharesVis = mvarTotalValueOfShares
        End Get
        Set(ByVal Value As Short)
            mvarTotalValueOfShares = Value
        End Set
    End Property
    Public Property ShareCapitalPatternVis() As Short
        Get
            ShareCapitalPatternVis = mvarShareCapitalPattern
        End Get
        Set(ByVal Value As Short)
            mvarShareCapitalPattern = Value
        End Set
    End Property
    Public Property FundedCapitalVis() As Short
        Get
            FundedCapitalVis = mvarFundedCapital
        End Get
        Set(ByVal Value As Short)
            mvarFundedCapital = Value
        End Set
    End Property
    Public Property NonFundedCapitalVis() As Short
        Get
            NonFundedCapitalVis = mvarNonFundedCapital
        End Get
        Set(ByVal Value As Short)
            mvarNonFundedCapital = Value
        End Set
    End Property
    Public Property OpenDateVis() As Object
        Get
            OpenDateVis = mvarOpenDate
        End Get
        Set(ByVal Value As Object)
            mvarOpenDate = Value
        End Set
    End Property
    Public Property CustomerRemarksVis() As Short
        Get
            CustomerRemarksVis = CShort(mvarCustomerRemarks)
        End Get
        Set(ByVal Value As Short)
            mvarCustomerRemarks = Value
        End Set
    End Property
    ''' <summary>
    ''' CorrectionOprVis and CorrectionSprVis are independent of OperatorIDVis and SupervisorVis,
    ''' since each pair has its own fields.
    ''' </summary>
    Public Property CorrectionOprVis() As Short
        Get
            CorrectionOprVis = mvarCorrectionOpr
        End Get
        Set(ByVal Value As Short)
            mvarCorrectionOpr = Value
        End Set
    End Property
    Public Property CorrectionSprVis() As Short
        Get
            CorrectionSprVis = mvarCorrectionSpr
        End Get
        Set(ByVal Value As Short)
            mvarCorrectionSpr = Value
        End Set
    End Property
    Public Property ReligionVis() As Short
        Get
            ReligionVis = mvarReligion
        End Get
        Set(ByVal Value As Short)
            mvarReligion = Value
        End Set
    End Property
    Public Property CasteVis() As Short
        Get
            CasteVis = mvarCaste
        End Get
        Set(ByVal Value As Short)
            mvarCaste = Value
        End Set
    End Property
    ''' <summary>
    ''' ResCityCodeVis has its own field, separate from ResCityVis. The two can be set to different
    ''' values.
    ''' </summary>
    Public Property ResCityCodeVis() As Short
        Get
            ResCityCodeVis = mvarResCityCode
        End Get
        Set(ByVal Value As Short)
            mvarResCityCode = Value
        End Set
    End Property
    Public Property CorrCityCodeVis() As Short
        Get
            CorrCityCodeVis = mvarCorrCityCode
        End Get
        Set(ByVal Value As Short)
            mvarCorrCityCode = Value
        End Set
    End Property
    Public Property SeniorCitizenVis() As Short
        Get
            SeniorCitizenVis = mvarSeniorCitizen
        End Get
        Set(ByVal Value As Short)
            mvarSeniorCitizen = Value
        End Set
    End Property
    ''' <summary>
    ''' ExRBICodeVis, ImRBICodeVis, PrefIBUserIDVis and ExpImpCodeVis all convert with CShort on
    ''' read, unlike the religion, caste and city-code flags just above.
    ''' </summary>
    Public Property ExRBICodeVis() As Short
        Get
            ExRBICodeVis = CShort(mvarExRBICode)
        End Get
        Set(ByVal Value As Short)
            mvarExRBICode = Value
        End Set
    End Property
    Public Property ImRBICodeVis() As Short
        Get
            ImRBICodeVis = CShort(mvarImRBICode)
        End Get
        Set(ByVal Value As Short)
            mvarImRBICode = Value
        End Set
    End Property
    Public Property PrefIBUserIDVis() As Short
        Get
            PrefIBUserIDVis = CShort(mvarPrefIBUserID)
        End Get
        Set(ByVal Value As Short)
            mvarPrefIBUserID = Value
        End Set
    End Property
    Public Property ExpImpCodeVis() As Short
        Get
            ExpImpCodeVis = CShort(mvarExpImpCode)
        End Get
        Set(ByVal Value As Short)
            mvarExpImpCode = Value
        End Set
    End Property
    ''' <summary>
    ''' This flag is typed Byte, unlike its neighbours. Only 0..255 can be stored, and a Short
    ''' outside that range cannot be passed to the setter without an OverflowException.
    ''' </summary>
    Public Property HighNetWorthVis() As Byte
        Get
            ' The backing field is named mvarHighNetWrt. A caller holding the Short 5 can assign
            ' it here, since 5 fits in a Byte, and reads back the Byte 5.
            HighNetWorthVis = mvarHighNetWrt
        End Get
        Set(ByVal Value As Byte)
            mvarHighNetWrt = Value
        End Set
    End Property
    ''' <summary>
    ''' This flag is typed Double, not Short, and so is CellNo2Vis. Callers that treat every
    ''' flag as Short must convert the result, and the setter accepts fractional values.
    ''' </summary>
    Public Property CellNo1Vis() As Double
        Get
            ' Storing 1.6 here reads back as 1.6, and CShort on the caller's side then gives 2. A
            ' Double above 32767, such as 40000, makes that caller-side conversion throw
            ' OverflowException.
            CellNo1Vis = mvarCellNo1
        End Get
        Set(ByVal Value As Double)
            mvarCellNo1 = Value
        End Set
    End Property
    Public Property CellNo2Vis() As Double
        Get
            CellNo2Vis = mvarCellNo2
        End Get
        Set(ByVal Value As Double)
            mvarCellNo2 = Value
        End Set
    End Property
    ''' <summary>
    ''' The provider flags use the fields mvarProvider1 and mvarProvider2, without the Cell prefix.
    ''' They are Short even though the matching CellNo flags are Double.
    ''' </summary>
    Public Property CellProvider1Vis() As Short
        Get
            CellProvider1Vis = mvarProvider1
        End Get
        Set(ByVal Value As Short)
            mvarProvider1 = Value
        End Set
    End Property
    Public Property CellProvider2Vis() As Short
        Get
            CellProvider2Vis = mvarProvider2
        End Get
        Set(ByVal Value As Short)
            mvarProvider2 = Value
        End Set
    End Property
    Public Property TransEmailIDVis() As Short
        Get
            TransEmailIDVis = CShort(mvarTransEmailID)
        End Get
        Set(ByVal Value As Short)
            mvarTransEmailID = Value
        End Set
    End Property
    ''' <summary>
    ''' NPACodeVis returns its field directly, while the NPA dates earlier in the region are Object.
    ''' </summary>
    Public Property NPACodeVis() As Short
        Get
            NPACodeVis = mvarNPACode
        End Get
        Set(ByVal Value As Short)
            mvarNPACode = Value
        End Set
    End Property
    Public Property CustomerNameTypeVis() As Short
        Get
            CustomerNameTypeVis = mvarCustomerNameType
        End Get
        Set(ByVal Value As Short)
            mvarCustomerNameType = Value
        End Set
    End Property
    Public Property MaritalVis() As Short
        Get
            MaritalVis = mvarMarital
        End Get
        Set(ByVal Value As Short)
            mvarMarital = Value
        End Set
    End Property
    ''' <summary>
    ''' RelationMinorVis is stored apart from MinorVis. A template can set either flag alone.
    ''' </summary>
    Public Property RelationMinorVis() As Short
        Get
            RelationMinorVis = mvarRelationMinor
        End Get
        Set(ByVal Value As Short)
            mvarRelationMinor = Value
        End Set
    End Property
    Public Property AnnualIncomeVis() As Short
        Get
            AnnualIncomeVis = mvarAnnualIncome
        End Get
        Set(ByVal Value As Short)
            mvarAnnualIncome = Value
        End Set
    End Property
    ''' <summary>
    ''' The remaining identity and firm flags, ElectroCardVis through PlaceRegistrationVis, read
    ''' through CShort, while MemorandumArticlesVis at the end returns its field directly.
    ''' </summary>
    Public Property ElectroCardVis() As Short
        Get
            ElectroCardVis = CShort(mvarElectroCard)
        End Get
        Set(ByVal Value As Short)
            mvarElectroCard = Value
        End Set
    End Property
    Public Property CitizenIdVis() As Short
        Get
            CitizenIdVis = CShort(mvarCitizenId)
        End Get
        Set(ByVal Value As Short)
            mvarCitizenId = Value
        End Set
    End Property
    Public Property FirmBranchVis() As Short
        Get
            FirmBranchVis = CShort(mvarFirmBranch)
        End Get
        Set(ByVal Value As Short)
            mvarFirmBranch = Value
        End Set
    End Property
    Public Property PlaceIncorporatedVis() As Short
        Get
            PlaceIncorporatedVis = CShort(mvarPlaceIncorporated)
        End Get
        Set(ByVal Value As Short)
            mvarPlaceIncorporated = Value
        End Set
    End Property
    Public Property PlaceRegistrationVis() As Short
        Get
            PlaceRegistrationVis = CShort(mvarPlaceRegistration)
        End Get
        Set(ByVal Value As Short)
            mvarPlaceRegistration = Value
        End Set
    End Property
    Public Property MemorandumArticlesVis() As Short
        Get
            ' MemorandumArticlesVis is the last flag in the region. A flag added after it gets its
            ' value only from its setter unless another member of the class assigns its field.
            MemorandumArticlesVis = mvarMemorandumArticles
        End Get
        Set(ByVal Value As Short)
            mvarMemorandumArticles = Value
        End Set
    End Property
#End Region

End Class
