' Holds one customer record's values as a partial class deriving from BusinessCommon. The values
' cover contact details, channel access flags and passwords, credit card and tax codes, membership
' and capital, death, insolvency and NPA status, names in two scripts, employment, business
' registration and nominee data. Every property except the read-only CustomerBaseType is a Get
' that returns a backing field of the class and a Set that stores Value as passed. Option Strict
' Off lets a few Short properties narrow Integer fields on read. No setter validates or
' cross-checks, so a flag and its related dates or text stay consistent only if callers set each
' of them, in any order they like.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bCustomerDefaults
    Inherits BusinessCommon


    ''' <summary>
    ''' Each Get assigns to the property's own name, which sets the return value in Visual Basic. It
    ''' is not a recursive call.
    ''' </summary>
    Public Property ContactCity() As String
        Get
            ContactCity = mvarContactCity
        End Get
        Set(ByVal Value As String)
            ' The setter stores Value without trimming or case change, so "abc " with a trailing
            ' space reads back unchanged.
            mvarContactCity = Value
        End Set
    End Property
    ''' <summary>
    ''' ContactPin and ContactPhoneNo are Strings, so leading zeros, plus signs and spaces survive.
    ''' CellNo1 and CellNo2 further down are Double and cannot keep them.
    ''' </summary>
    Public Property ContactPin() As String
        Get
            ContactPin = mvarContactPin
        End Get
        Set(ByVal Value As String)
            mvarContactPin = Value
        End Set
    End Property
    Public Property ContactPhoneNo() As String
        Get
            ContactPhoneNo = mvarContactPhoneNo
        End Get
        Set(ByVal Value As String)
            mvarContactPhoneNo = Value
        End Set
    End Property
    ''' <summary>
    ''' VIP, like the other Short flags in this class, takes any value from -32768 to 32767. Nothing
    ''' restricts it to 0 and 1, so a caller storing 2 reads back 2.
    ''' </summary>
    Public Property VIP() As Short
        Get
            VIP = mvarVIP
        End Get
        Set(ByVal Value As Short)
            mvarVIP = Value
        End Set
    End Property
''' <summary>
''' Status is a raw Short and no enum from the imported EnumClass is applied to it. Whatever number
''' a caller stores is what the Get returns.
''' </summary>
Public Property Status() As Short 
       Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
End Property
''' <summary>
''' Each delivery channel below (enquiry terminal, tele-banking, e-banking, ATM, WAP, RAT) has a
''' Short allowed flag followed by a String password. The flag does not gate its password, so a
''' password stays stored after its flag is set to 0.
''' </summary>
Public Property EnqTerminalAllowed() As Short

        Get
            EnqTerminalAllowed = mvarEnqTerminalAllowed
        End Get
        Set(ByVal Value As Short)
            mvarEnqTerminalAllowed = Value
        End Set
End Property
''' <summary>
''' The password text is stored and returned exactly as passed. This class applies no hashing,
''' trimming or length check, and an empty string or Nothing is kept as given.
''' </summary>
Public Property EnqTerminalPassword() As String

        Get
            EnqTerminalPassword = mvarEnqTerminalPassword
        End Get
        Set(ByVal Value As String)
            mvarEnqTerminalPassword = Value
        End Set
    End Property
        Public Property TeleBankingAllowed() As Short

        Get
            TeleBankingAllowed = mvarTeleBankingAllowed
        End Get
        Set(ByVal Value As Short)
            mvarTeleBankingAllowed = Value
        End Set
End Property
Public Property TeleBankingPassword() As String

        Get
            TeleBankingPassword = mvarTeleBankingPassword
        End Get
        Set(ByVal Value As String)
            mvarTeleBankingPassword = Value
        End Set
    End Property
    Public Property EBankAllowed() As Short

        Get
            EBankAllowed = mvarEBankAllowed
        End Get
        Set(ByVal Value As Short)
            mvarEBankAllowed = Value
        End Set
End Property
Public Property EBankPassword() As String

        Get
            EBankPassword = mvarEBankPassword
        End Get
        Set(ByVal Value As String)
            mvarEBankPassword = Value
        End Set
    End Property
    ''' <summary>
    ''' ATMAllowed and ATMPassword follow the same flag-and-text pattern. Nothing compares one
    ''' channel's password with another's, so two channels may hold different values or the same
    ''' one.
    ''' </summary>
    Public Property ATMAllowed() As Short

        Get
            ATMAllowed = mvarATMAllowed
        End Get
        Set(ByVal Value As Short)
            mvarATMAllowed = Value
        End Set
End Property
Public Property ATMPassword() As String

        Get
            ATMPassword = mvarATMPassword
        End Get
        Set(ByVal Value As String)
            mvarATMPassword = Value
        End Set
    End Property
    Public Property WAPAllowed() As Short
        Get
            WAPAllowed = mvarWAPAllowed
        End Get
        Set(ByVal Value As Short)
            mvarWAPAllowed = Value
        End Set
    End Property
    Public Property WAPPassword() As String
        Get
            WAPPassword = mvarWAPPassword
        End Get
        Set(ByVal Value As String)
            mvarWAPPassword = Value
        End Set
    End Property
    Public Property RATAllowed() As Short

        Get
            RATAllowed = mvarRATAllowed
        End Get
        Set(ByVal Value As Short)
            mvarRATAllowed = Value
        End Set
End Property
Public Property RATPassword() As String

        Get
            RATPassword = mvarRATPassword
        End Get
        Set(ByVal Value As String)
            mvarRATPassword = Value
        End Set
    End Property
    ''' <summary>
    ''' CreditCardAllowed, CreditCardType, CreditCardIssueBy and CreditCardExpiryDate are
    ''' independent. A type or expiry date can be stored while CreditCardAllowed is 0.
    ''' </summary>
    Public Property CreditCardAllowed() As Short
        Get
            CreditCardAllowed = mvarCreditCardAllowed
        End Get
        Set(ByVal Value As Short)
            mvarCreditCardAllowed = Value
        End Set
    End Property
    Public Property CreditCardType() As Short
        Get
            CreditCardType = mvarCreditCardType
        End Get
        Set(ByVal Value As Short)
            mvarCreditCardType = Value
        End Set
    End Property
    Public Property CreditCardIssueBy() As String

        Get
            CreditCardIssueBy = mvarCreditCardIssueBy
        End Get
        Set(ByVal Value As String)
            mvarCreditCardIssueBy = Value
        End Set
    End Property
    ''' <summary>
    ''' The expiry date is typed As Object, so it accepts a Date, a string, DBNull.Value or Nothing
    ''' without conversion. The Get hands back that same value, and a caller expecting a Date must
    ''' test it, for example with IsDBNull, and convert it, for example with CDate.
    ''' </summary>
    Public Property CreditCardExpiryDate() As Object
        Get
            CreditCardExpiryDate = mvarCreditCardExpiryDate
        End Get
        Set(ByVal Value As Object)
            mvarCreditCardExpiryDate = Value
        End Set
    End Property

    ''' <summary>
    ''' TDSGroup is Integer, while the related TDS flag further down is Short. The two are not
    ''' linked, so changing one leaves the other as it was.
    ''' </summary>
    Public Property TDSGroup() As Integer
        Get
            TDSGroup = mvarTDSGroup
        End Get
        Set(ByVal Value As Integer)
            mvarTDSGroup = Value
        End Set
    End Property

    ''' <summary>
    ''' ModifyDate is not stamped automatically. No setter in this class touches it, so it changes
    ''' only when a caller assigns it.
    ''' </summary>
    Public Property ModifyDate() As Object
        Get
            ModifyDate = mvarModifyDate
        End Get
        Set(ByVal Value As Object)
            mvarModifyDate = Value
        End Set
    End Property


    ''' <summary>
    ''' The property name OperatorID differs from its backing field, mvarOperator.
    ''' </summary>
    Public Property OperatorID() As Integer

        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property
    ''' <summary>
    ''' Supervisor, like OperatorID, is an Integer identifier. Nothing requires the two to differ,
    ''' so the same number can be stored in both.
    ''' </summary>
    Public Property Supervisor() As Integer

        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property
    ''' <summary>
    ''' Authorised is a plain Short. Setting any other property does not reset it, so a record can
    ''' be edited after authorisation without this flag changing.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property


    ''' <summary>
    ''' IntGracePrd is a Short count with no unit attached here. Zero is stored like any other
    ''' value, and negative values are not rejected.
    ''' </summary>
    Public Property IntGracePrd() As Short
        Get
            IntGracePrd = mvarIntGracePrd
        End Get
        Set(ByVal Value As Short)
            mvarIntGracePrd = Value
        End Set
    End Property

    Public Property EmpID() As String
        Get
            EmpID = mvarEmpID
        End Get
        Set(ByVal Value As String)
            mvarEmpID = Value
        End Set
    End Property

    ''' <summary>
    ''' RegistrationNo and RegistrationDate are kept apart from DateOfRegistration,
    ''' PlaceRegistration and the other registration fields later in the class. None of them is
    ''' copied into another.
    ''' </summary>
    Public Property RegistrationNo() As String
        Get
            RegistrationNo = mvarRegistrationNo
        End Get
        Set(ByVal Value As String)
            mvarRegistrationNo = Value
        End Set
    End Property

    Public Property RegistrationDate() As Object
        Get
            RegistrationDate = mvarRegistrationDate
        End Get
        Set(ByVal Value As Object)
            mvarRegistrationDate = Value
        End Set
    End Property

    ''' <summary>
    ''' CreditGrade and CapAdqCode are Short codes stored as given. Nothing looks them up or checks
    ''' them against a list.
    ''' </summary>
    Public Property CreditGrade() As Short
        Get
            CreditGrade = mvarCreditGrade
        End Get
        Set(ByVal Value As Short)
            mvarCreditGrade = Value
        End Set
    End Property

    Public Property CapAdqCode() As Short
        Get
            CapAdqCode = mvarCapAdqCode
        End Get
        Set(ByVal Value As Short)
            mvarCapAdqCode = Value
        End Set
    End Property


    ''' <summary>
    ''' GuardianCustNo and GuardianName are separate. Setting a guardian customer number does not
    ''' fill in the name, and 0 is stored as an ordinary value.
    ''' </summary>
    Public Property GuardianCustNo() As Integer
        Get
            GuardianCustNo = mvarGuardianCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarGuardianCustNo = Value
        End Set
    End Property

    Public Property GuardianName() As String
        Get
            GuardianName = mvarGuardianName
        End Get
        Set(ByVal Value As String)
            mvarGuardianName = Value
        End Set
    End Property

    ''' <summary>
    ''' IsMember does not control MemberNo or NoofShares. A member number stays stored if IsMember
    ''' is later set to 0.
    ''' </summary>
    Public Property IsMember() As Short
        Get
            IsMember = mvarIsMember
        End Get
        Set(ByVal Value As Short)
            mvarIsMember = Value
        End Set
    End Property

    Public Property MemberNo() As String
        Get
            MemberNo = mvarMemberNo
        End Get
        Set(ByVal Value As String)
            mvarMemberNo = Value
        End Set
    End Property

    ''' <summary>
    ''' NoofShares is an Integer count, while TotalValueOfShares is Decimal and set on its own. For
    ''' 10 shares, the total value is whatever the caller assigns, not 10 times some face value.
    ''' </summary>
    Public Property NoofShares() As Integer
        Get
            NoofShares = mvarNoofShares
        End Get
        Set(ByVal Value As Integer)
            mvarNoofShares = Value
        End Set
    End Property

    ''' <summary>
    ''' Death does not fill DeathDate, DeathCertRcd, DeathRemarks or DeathInstrOpr. A caller marking
    ''' a death must set each of them, and clearing the flag leaves them as they were.
    ''' </summary>
    Public Property Death() As Short
        Get
            Death = mvarDeath
        End Get
        Set(ByVal Value As Short)
            mvarDeath = Value
        End Set
    End Property

    ''' <summary>
    ''' Like the other date properties, DeathDate is typed Object. It may hold Nothing, DBNull.Value
    ''' or a Date, depending on what the caller passed.
    ''' </summary>
    Public Property DeathDate() As Object
        Get
            DeathDate = mvarDeathDate
        End Get
        Set(ByVal Value As Object)
            mvarDeathDate = Value
        End Set
    End Property

    Public Property DeathCertRcd() As Short
        Get
            DeathCertRcd = mvarDeathCertRcd
        End Get
        Set(ByVal Value As Short)
            mvarDeathCertRcd = Value
        End Set
    End Property

    Public Property DeathRemarks() As String
        Get
            DeathRemarks = mvarDeathRemarks
        End Get
        Set(ByVal Value As String)
            mvarDeathRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' DeathInstrOpr is an Integer like OperatorID. It is set independently and is not copied from
    ''' OperatorID.
    ''' </summary>
    Public Property DeathInstrOpr() As Integer
        Get
            DeathInstrOpr = mvarDeathInstrOpr
        End Get
        Set(ByVal Value As Integer)
            mvarDeathInstrOpr = Value
        End Set
    End Property

    ''' <summary>
    ''' The property is spelled InSolvent. Visual Basic names are case-insensitive, so callers
    ''' writing Insolvent reach the same member.
    ''' </summary>
    Public Property InSolvent() As Short
        Get
            InSolvent = mvarInsolvent
        End Get
        Set(ByVal Value As Short)
            mvarInsolvent = Value
        End Set
    End Property

    ''' <summary>
    ''' InsolventDate and InsolventInstrOpr are not set by the InSolvent flag. Each one is stored
    ''' only when assigned.
    ''' </summary>
    Public Property InsolventDate() As Object
        Get
            InsolventDate = mvarInsolventDate
        End Get
        Set(ByVal Value As Object)
            mvarInsolventDate = Value
        End Set
    End Property

    Public Property InsolventInstrOpr() As Integer
        Get
            InsolventInstrOpr = mvarInsolventInstrOpr
        End Get
        Set(ByVal Value As Integer)
            mvarInsolventInstrOpr = Value
        End Set
    End Property

    ''' <summary>
    ''' IsNPA, NpaDate, NPARevDate and NPACode are four separate values. Setting IsNPA to 1 neither
    ''' stamps NpaDate nor picks an NPACode, and a revision date can be stored without a first NPA
    ''' date.
    ''' </summary>
    Public Property IsNPA() As Short
        Get
            IsNPA = mvarIsNPA
        End Get
        Set(ByVal Value As Short)
            mvarIsNPA = Value
        End Set
    End Property

    Public Property NpaDate() As Object
        Get
            NpaDate = mvarNpaDate
        End Get
        Set(ByVal Value As Object)
            mvarNpaDate = Value
        End Set
    End Property

    Public Property NPARevDate() As Object
        Get
            NPARevDate = mvarNPARevDate
        End Get
        Set(ByVal Value As Object)
            mvarNPARevDate = Value
        End Set
    End Property

    ''' <summary>
    ''' LicenceNo and IdentityNo are free text with no format check. Blank values, and the same
    ''' number on two customers, are not detected here.
    ''' </summary>
    Public Property LicenceNo() As String
        Get
            LicenceNo = mvarLicenceNo
        End Get
        Set(ByVal Value As String)
            mvarLicenceNo = Value
        End Set
    End Property

    Public Property IdentityNo() As String
        Get
            IdentityNo = mvarIdentityNo
        End Get
        Set(ByVal Value As String)
            mvarIdentityNo = Value
        End Set
    End Property

    ''' <summary>
    ''' TDS holds the flag and TDSReason holds the text. The reason is kept whatever the flag holds.
    ''' </summary>
    Public Property TDS() As Short
        Get
            TDS = mvarTDS
        End Get
        Set(ByVal Value As Short)
            mvarTDS = Value
        End Set
    End Property

    Public Property TDSReason() As String
        Get
            TDSReason = mvarTDSReason
        End Get
        Set(ByVal Value As String)
            mvarTDSReason = Value
        End Set
    End Property

    ''' <summary>
    ''' StatementInd and StatementFrq are raw Shorts with no range enforced on either. A frequency
    ''' can be stored while StatementInd is 0.
    ''' </summary>
    Public Property StatementInd() As Short
        Get
            StatementInd = mvarStatementInd
        End Get
        Set(ByVal Value As Short)
            mvarStatementInd = Value
        End Set
    End Property

    Public Property StatementFrq() As Short
        Get
            StatementFrq = mvarStatementFrq
        End Get
        Set(ByVal Value As Short)
            mvarStatementFrq = Value
        End Set
    End Property

    ''' <summary>
    ''' CorrEmail and TransEmailID hold two addresses stored separately. Neither is checked for an
    ''' at-sign or any other format.
    ''' </summary>
    Public Property CorrEmail() As String
        Get
            CorrEmail = mvarCorrEmail
        End Get
        Set(ByVal Value As String)
            mvarCorrEmail = Value
        End Set
    End Property

    ''' <summary>
    ''' ReadOnly, so callers cannot change the customer base type through this class.
    ''' </summary>
    Public ReadOnly Property CustomerBaseType() As CustomerTypesEnum
        Get
            ' CType from Short to the enum does not check that a matching member exists. A stored
            ' value with no member comes back as that bare number. While the field is unset, the
            ' result is the enum value 0.
            CustomerBaseType = CType(mvarCustomerBaseType, CustomerTypesEnum)
        End Get
    End Property
    ''' <summary>
    ''' AuthorityToOperate is a Short code stored without validation.
    ''' </summary>
    Public Property AuthorityToOperate() As Short
        Get
            AuthorityToOperate = mvarAuthorityToOperate
        End Get
        Set(ByVal Value As Short)
            mvarAuthorityToOperate = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter parameters are written as lowercase "decimal". Visual Basic is case-insensitive,
    ''' so this is the same Decimal type as the property.
    ''' </summary>
    Public Property ReqdCapital() As Decimal
        Get
            ' Decimal keeps an amount such as 2500000.75 exact, and no rounding is applied on set.
            ReqdCapital = mvarReqdCapital
        End Get
        Set(ByVal Value As decimal)
            mvarReqdCapital = Value
        End Set
    End Property
    ''' <summary>
    ''' None of the capital figures is derived from another. TotalValueOfShares is not computed from
    ''' NoofShares, and FundedCapital plus NonFundedCapital is never compared with ReqdCapital.
    ''' </summary>
    Public Property TotalValueOfShares() As Decimal
        Get
            TotalValueOfShares = mvarTotalValueOfShares
        End Get
        Set(ByVal Value As decimal)
            mvarTotalValueOfShares = Value
        End Set
    End Property
    ''' <summary>
    ''' ShareCapitalPattern is a Short code. It does not decide how FundedCapital and
    ''' NonFundedCapital are split, since both are stored as assigned.
    ''' </summary>
    Public Property ShareCapitalPattern() As Short
        Get
            ShareCapitalPattern = mvarShareCapitalPattern
        End Get
        Set(ByVal Value As Short)
            mvarShareCapitalPattern = Value
        End Set
    End Property
    Public Property FundedCapital() As Decimal
        Get
            FundedCapital = mvarFundedCapital
        End Get
        Set(ByVal Value As decimal)
            mvarFundedCapital = Value
        End Set
    End Property
    Public Property NonFundedCapital() As Decimal
        Get
            NonFundedCapital = mvarNonFundedCapital
        End Get
        Set(ByVal Value As decimal)
            mvarNonFundedCapital = Value
        End Set
    End Property

    ''' <summary>
    ''' OpenDate is typed Object, so it can still be Nothing if no caller has set it. Readers must
    ''' allow for that before converting it to a Date.
    ''' </summary>
    Public Property OpenDate() As Object
        Get
            OpenDate = mvarOpenDate
        End Get
        Set(ByVal Value As Object)
            mvarOpenDate = Value
        End Set
    End Property

    ''' <summary>
    ''' CustomerRemarks and Remarks further down are distinct fields, and writing one does not touch
    ''' the other.
    ''' </summary>
    Public Property CustomerRemarks() As String
        Get
            CustomerRemarks = mvarCustomerRemarks
        End Get
        Set(ByVal Value As String)
            mvarCustomerRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' CorrectionOpr and CorrectionSpr are Integer identifiers recorded separately from OperatorID
    ''' and Supervisor. Nothing copies one pair into the other.
    ''' </summary>
    Public Property CorrectionOpr() As Integer
        Get
            CorrectionOpr = mvarCorrectionOpr
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionOpr = Value
        End Set
    End Property

    Public Property CorrectionSpr() As Integer
        Get
            CorrectionSpr = mvarCorrectionSpr
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionSpr = Value
        End Set
    End Property

    ''' <summary>
    ''' Religion and Caste are Short codes stored as given, with no lookup.
    ''' </summary>
    Public Property Religion() As Short
        Get
            Religion = mvarReligion
        End Get
        Set(ByVal Value As Short)
            mvarReligion = Value
        End Set
    End Property

    Public Property Caste() As Short
        Get
            Caste = mvarCaste
        End Get
        Set(ByVal Value As Short)
            mvarCaste = Value
        End Set
    End Property


    ''' <summary>
    ''' ResCityCode and CorrCityCode are Short codes, while EmpOfficeCity later in the class is
    ''' Integer. A code above 32767 fits EmpOfficeCity, but converting it for these Short setters
    ''' would overflow.
    ''' </summary>
    Public Property ResCityCode() As Short
        Get
            ResCityCode = mvarResCityCode
        End Get
        Set(ByVal Value As Short)
            mvarResCityCode = Value
        End Set
    End Property

    Public Property CorrCityCode() As Short
        Get
            CorrCityCode = mvarCorrCityCode
        End Get
        Set(ByVal Value As Short)
            mvarCorrCityCode = Value
        End Set
    End Property

    ''' <summary>
    ''' SeniorCitizen is a stored flag. It is not derived from any date in this class.
    ''' </summary>
    Public Property SeniorCitizen() As Short
        Get
            SeniorCitizen = mvarSeniorCitizen
        End Get
        Set(ByVal Value As Short)
            mvarSeniorCitizen = Value
        End Set
    End Property

    ''' <summary>
    ''' ExRBICode, ImRBICode and ExpImpCode are free-text codes kept independently, and none is
    ''' checked against another.
    ''' </summary>
    Public Property ExRBICode() As String
        Get
            ExRBICode = mvarExRBICode
        End Get
        Set(ByVal Value As String)
            mvarExRBICode = Value
        End Set
    End Property
    Public Property ImRBICode() As String
        Get
            ImRBICode = mvarImRBICode
        End Get
        Set(ByVal Value As String)
            mvarImRBICode = Value
        End Set
    End Property
    ''' <summary>
    ''' PrefIBUserID is stored as given. Whether another customer already uses the same value is not
    ''' checked here.
    ''' </summary>
    Public Property PrefIBUserID() As String
        Get
            PrefIBUserID = mvarPrefIBUserID
        End Get
        Set(ByVal Value As String)
            mvarPrefIBUserID = Value
        End Set
    End Property
    Public Property ExpImpCode() As String
        Get
            ExpImpCode = mvarExpImpCode
        End Get
        Set(ByVal Value As String)
            mvarExpImpCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the field mvarHighNetWrt, whose name is spelled differently from the
    ''' property.
    ''' </summary>
    Public Property HighNetWorth() As Byte
        Get
            HighNetWorth = mvarHighNetWrt
        End Get
        Set(ByVal Value As Byte)
            mvarHighNetWrt = Value
        End Set
    End Property
    ''' <summary>
    ''' As a Double, a phone number such as 9812345678 is held exactly, because Double stores whole
    ''' numbers up to 2^53 without loss. Leading zeros, plus signs and spaces cannot be kept, so
    ''' 0981 reads back as 981.
    ''' </summary>
    Public Property CellNo1() As Double
        Get
            CellNo1 = mvarCellNo1
        End Get
        Set(ByVal Value As Double)
            mvarCellNo1 = Value
        End Set
    End Property
    Public Property CellNo2() As Double
        Get
            CellNo2 = mvarCellNo2
        End Get
        Set(ByVal Value As Double)
            mvarCellNo2 = Value
        End Set
    End Property
    ''' <summary>
    ''' The property is Short, but the field is Integer. Option Strict Off lets the Get narrow it
    ''' implicitly. Through this setter the field only ever receives Short values, so the read
    ''' cannot overflow. If other class code stored a value outside -32768 to 32767 in
    ''' mvarProvider1, the Get would throw OverflowException, unless integer overflow checks are
    ''' turned off for the project.
    ''' </summary>
    Public Property CellProvider1() As Short
        Get
            CellProvider1 = mvarProvider1
        End Get
        Set(ByVal Value As Short)
            mvarProvider1 = Value
        End Set
    End Property
    ''' <summary>
    ''' Same Short-over-Integer narrowing as CellProvider1, here applied to mvarProvider2.
    ''' </summary>
    Public Property CellProvider2() As Short
        Get
            CellProvider2 = mvarProvider2
        End Get
        Set(ByVal Value As Short)
            mvarProvider2 = Value
        End Set
    End Property
    Public Property TransEmailID() As String
        Get
            TransEmailID = mvarTransEmailID
        End Get
        Set(ByVal Value As String)
            mvarTransEmailID = Value
        End Set
    End Property
    ''' <summary>
    ''' NPACode is Integer while IsNPA is Short. The code can be nonzero while IsNPA is 0.
    ''' </summary>
    Public Property NPACode() As Integer
        Get
            NPACode = mvarNPACode
        End Get
        Set(ByVal Value As Integer)
            mvarNPACode = Value
        End Set
    End Property

    ''' <summary>
    ''' CustomerNameType is a Short code. It does not control which of the name fields are filled.
    ''' </summary>
    Public Property CustomerNameType() As Short
        Get
            CustomerNameType = mvarCustomerNameType
        End Get
        Set(ByVal Value As Short)
            mvarCustomerNameType = Value
        End Set
    End Property
    ''' <summary>
    ''' Marital and RelationMinor are Integer codes, whereas most flags in this class are Short.
    ''' </summary>
    Public Property Marital() As Integer
        Get
            Marital = mvarMarital
        End Get
        Set(ByVal Value As Integer)
            mvarMarital = Value
        End Set
    End Property
    Public Property RelationMinor() As Integer
        Get
            RelationMinor = mvarRelationMinor
        End Get
        Set(ByVal Value As Integer)
            mvarRelationMinor = Value
        End Set
    End Property
    ''' <summary>
    ''' AnnualIncome is Decimal, so an amount like 125000.50 keeps its fraction exactly. It is not
    ''' compared with Turnover or Assets.
    ''' </summary>
    Public Property AnnualIncome() As Decimal
        Get
            AnnualIncome = mvarAnnualIncome
        End Get
        Set(ByVal Value As decimal)
            mvarAnnualIncome = Value
        End Set
    End Property
    ''' <summary>
    ''' ElectroCard and CitizenId are free-text identifiers with no format check.
    ''' </summary>
    Public Property ElectroCard() As String
        Get
            ElectroCard = mvarElectroCard
        End Get
        Set(ByVal Value As String)
            mvarElectroCard = Value
        End Set
    End Property
    Public Property CitizenId() As String
        Get
            CitizenId = mvarCitizenId
        End Get
        Set(ByVal Value As String)
            mvarCitizenId = Value
        End Set
    End Property
    ''' <summary>
    ''' FirmBranch, PlaceIncorporated and PlaceRegistration are free text. Nothing checks
    ''' CustomerBaseType before they are set, so they can be filled for any customer.
    ''' </summary>
    Public Property FirmBranch() As String
        Get
            FirmBranch = mvarFirmBranch
        End Get
        Set(ByVal Value As String)
            mvarFirmBranch = Value
        End Set
    End Property
    Public Property PlaceIncorporated() As String
        Get
            PlaceIncorporated = mvarPlaceIncorporated
        End Get
        Set(ByVal Value As String)
            mvarPlaceIncorporated = Value
        End Set
    End Property
    Public Property PlaceRegistration() As String
        Get
            PlaceRegistration = mvarPlaceRegistration
        End Get
        Set(ByVal Value As String)
            mvarPlaceRegistration = Value
        End Set
    End Property
    ''' <summary>
    ''' MemorandumArticles is a Short flag separate from DocReceOfArticleifIncor later in the class.
    ''' Setting one does not set the other.
    ''' </summary>
    Public Property MemorandumArticles() As Short
        Get
            MemorandumArticles = mvarMemorandumArticles
        End Get
        Set(ByVal Value As Short)
            mvarMemorandumArticles = Value
        End Set
    End Property
    ''' <summary>
    ''' STaxRegistration and ExciseTaxRegistration are stored as given, with no format check.
    ''' </summary>
    Public Property STaxRegistration() As String
        Get
            STaxRegistration = mvarSTaxRegistration
        End Get
        Set(ByVal Value As String)
            mvarSTaxRegistration = Value
        End Set
    End Property
    Public Property ExciseTaxRegistration() As String
        Get
            ExciseTaxRegistration = mvarExciseTaxRegistration
        End Get
        Set(ByVal Value As String)
            mvarExciseTaxRegistration = Value
        End Set
    End Property
    ''' <summary>
    ''' DateOfRegistration is separate from RegistrationDate above. Both are typed Object and can
    ''' hold different values.
    ''' </summary>
    Public Property DateOfRegistration() As Object
        Get
            DateOfRegistration = mvarDateOfRegistration
        End Get
        Set(ByVal Value As Object)
            mvarDateOfRegistration = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a plain Short. No other property here checks it, so setters behave the same for a
    ''' customer with a nonzero value.
    ''' </summary>
    Public Property IsBlackList() As Short
        Get
            IsBlackList = mvarIsBlackList
        End Get
        Set(ByVal Value As Short)
            mvarIsBlackList = Value
        End Set
    End Property


    ''' <summary>
    ''' ManageBy is an Integer identifier stored as given.
    ''' </summary>
    Public Property ManageBy() As Integer
        Get
            ManageBy = mvarManageBy
        End Get
        Set(ByVal Value As Integer)
            mvarManageBy = Value
        End Set
    End Property

    ''' <summary>
    ''' Separate from SeniorCitizen; see the note at mvarSeniorCitizen. SeniorCitizenMarkDate is not
    ''' set or cleared when this flag changes.
    ''' </summary>
    Public Property IsSeniorCitizen() As Short
        Get
            IsSeniorCitizen = mvarIsSeniorCitizen
        End Get
        Set(ByVal Value As Short)
            mvarIsSeniorCitizen = Value
        End Set
    End Property

    ''' <summary>
    ''' SeniorCitizenMarkDate is typed Object, so it stays Nothing until a caller assigns a value.
    ''' </summary>
    Public Property SeniorCitizenMarkDate() As Object
        Get
            SeniorCitizenMarkDate = mvarSeniorCitizenMarkDate
        End Get
        Set(ByVal Value As Object)
            mvarSeniorCitizenMarkDate = Value
        End Set
    End Property


    ''' <summary>
    ''' GrandFather, like FatherName later in the class, is plain text.
    ''' </summary>
    Public Property GrandFather() As String
        Get
            GrandFather = mvarGrandFather
        End Get
        Set(ByVal Value As String)
            mvarGrandFather = Value
        End Set
    End Property

    ''' <summary>
    ''' CAMSCustNo and MajharaCode are Integer numbers stored as given, and 0 is an ordinary value
    ''' here.
    ''' </summary>
    Public Property CAMSCustNo() As Integer
        Get
            CAMSCustNo = mvarCAMSCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCAMSCustNo = Value
        End Set
    End Property

    Public Property MajharaCode() As Integer
        Get
            MajharaCode = mvarMajharaCode
        End Get
        Set(ByVal Value As Integer)
            mvarMajharaCode = Value
        End Set
    End Property
    ''' <summary>
    ''' FirstName, MiddleName and LastName are stored separately and no full name is composed. A
    ''' display name must be joined by the caller, for example FirstName &amp; " " &amp; LastName.
    ''' </summary>
    Public Property FirstName() As String
        Get
            FirstName = mvarFirstName
        End Get
        Set(ByVal Value As String)
            mvarFirstName = Value
        End Set
    End Property
    Public Property MiddleName() As String
        Get
            MiddleName = mvarMiddleName
        End Get
        Set(ByVal Value As String)
            mvarMiddleName = Value
        End Set
    End Property

    Public Property LastName() As String
        Get
            LastName = mvarLastName
        End Get
        Set(ByVal Value As String)
            mvarLastName = Value
        End Set
    End Property
    ''' <summary>
    ''' The Local name fields sit alongside the main ones and are not kept in step with them.
    ''' Changing FirstName leaves FirstNameLocal as it was.
    ''' </summary>
    Public Property FirstNameLocal() As String
        Get
            FirstNameLocal = mvarFirstNameLocal
        End Get
        Set(ByVal Value As String)
            mvarFirstNameLocal = Value
        End Set
    End Property
    Public Property MiddleNameLocal() As String
        Get
            MiddleNameLocal = mvarMiddleNameLocal
        End Get
        Set(ByVal Value As String)
            mvarMiddleNameLocal = Value
        End Set
    End Property

    Public Property LastNameLocal() As String
        Get
            LastNameLocal = mvarLastNameLocal
        End Get
        Set(ByVal Value As String)
            mvarLastNameLocal = Value
        End Set
    End Property
    ''' <summary>
    ''' ResAdd1Local to ResCityLocal hold a local-script residential address as text. The city here
    ''' is free text, unlike the ResCityCode code.
    ''' </summary>
    Public Property ResAdd1Local() As String
        Get
            ResAdd1Local = mvarResAdd1Local
        End Get
        Set(ByVal Value As String)
            mvarResAdd1Local = Value
        End Set
    End Property
    Public Property ResAdd2Local() As String
        Get
            ResAdd2Local = mvarResAdd2Local
        End Get
        Set(ByVal Value As String)
            mvarResAdd2Local = Value
        End Set
    End Property
    Public Property ResAdd3Local() As String
        Get
            ResAdd3Local = mvarResAdd3Local
        End Get
        Set(ByVal Value As String)
            mvarResAdd3Local = Value
        End Set
    End Property
    Public Property ResCityLocal() As String
        Get
            ResCityLocal = mvarResCityLocal
        End Get
        Set(ByVal Value As String)
            mvarResCityLocal = Value
        End Set
    End Property

    ''' <summary>
    ''' EducationQualification is an Integer code stored as given.
    ''' </summary>
    Public Property EducationQualification() As Integer
        Get
            EducationQualification = mvarEducationQualification
        End Get
        Set(ByVal Value As Integer)
            mvarEducationQualification = Value
        End Set
    End Property

    ''' <summary>
    ''' House, Vehicle and Salaried are Integer, while MedicalInsurance, Car, TwoWheeler, Cellown
    ''' and Computer are Short. All of them are stored as given.
    ''' </summary>
    Public Property House() As Integer
        Get
            House = mvarHouse
        End Get
        Set(ByVal Value As Integer)
            mvarHouse = Value
        End Set
    End Property

    Public Property Vehicle() As Integer
        Get
            Vehicle = mvarVehicle
        End Get
        Set(ByVal Value As Integer)
            mvarVehicle = Value
        End Set
    End Property

    Public Property Salaried() As Integer
        Get
            Salaried = mvarSalaried
        End Get
        Set(ByVal Value As Integer)
            mvarSalaried = Value
        End Set
    End Property

    Public Property MedicalInsurance() As Short
        Get
            MedicalInsurance = mvarMedicalInsurance
        End Get
        Set(ByVal Value As Short)
            mvarMedicalInsurance = Value
        End Set
    End Property

    Public Property Car() As Short
        Get
            Car = mvarCar
        End Get
        Set(ByVal Value As Short)
            mvarCar = Value
        End Set
    End Property

    Public Property TwoWheeler() As Short
        Get
            TwoWheeler = mvarTwoWheeler
        End Get
        Set(ByVal Value As Short)
            mvarTwoWheeler = Value
        End Set
    End Property

    ''' <summary>
    ''' The property Cellown reads and writes the field mvarCellOn, whose name differs.
    ''' </summary>
    Public Property Cellown() As Short
        Get
            Cellown = mvarCellOn
        End Get
        Set(ByVal Value As Short)
            mvarCellOn = Value
        End Set
    End Property


    Public Property Computer() As Short
        Get
            Computer = mvarComputer
        End Get
        Set(ByVal Value As Short)
            mvarComputer = Value
        End Set
    End Property
    ''' <summary>
    ''' ForeignDetails does not gate FroeignDet1 to FroeignDet3. Their text is kept whatever this
    ''' flag holds.
    ''' </summary>
    Public Property ForeignDetails() As Short
        Get
            ForeignDetails = mvarForeignDetails
        End Get
        Set(ByVal Value As Short)
            mvarForeignDetails = Value
        End Set
    End Property

    ''' <summary>
    ''' FroeignDet1 to FroeignDet3 use this exact spelling, matching their backing fields, so
    ''' callers must spell the names the same way.
    ''' </summary>
    Public Property FroeignDet1() As String
        Get
            FroeignDet1 = mvarFroeignDet1
        End Get
        Set(ByVal Value As String)
            mvarFroeignDet1 = Value
        End Set
    End Property

    Public Property FroeignDet2() As String
        Get
            FroeignDet2 = mvarFroeignDet2
        End Get
        Set(ByVal Value As String)
            mvarFroeignDet2 = Value
        End Set
    End Property
    Public Property FroeignDet3() As String
        Get
            FroeignDet3 = mvarFroeignDet3
        End Get
        Set(ByVal Value As String)
            mvarFroeignDet3 = Value
        End Set
    End Property

    ''' <summary>
    ''' FinancialDetails does not gate Assets, Liabilities or Turnover. Those amounts are kept, and
    ''' can be nonzero, while this flag is 0.
    ''' </summary>
    Public Property FinancialDetails() As Short
        Get
            FinancialDetails = mvarFinancialDetails
        End Get
        Set(ByVal Value As Short)
            mvarFinancialDetails = Value
        End Set
    End Property
    ''' <summary>
    ''' Assets and Liabilities are stored independently. No net figure is computed from them, so a
    ''' net worth of 500 for assets of 800 and liabilities of 300 must be worked out by the caller.
    ''' </summary>
    Public Property Assets() As Decimal
        Get
            Assets = mvarAssets
        End Get
        Set(ByVal Value As decimal)
            mvarAssets = Value
        End Set
    End Property
    ''' <summary>
    ''' Liabilities is not capped by Assets, so a value above Assets is accepted.
    ''' </summary>
    Public Property Liabilities() As Decimal
        Get
            Liabilities = mvarLiabilities
        End Get
        Set(ByVal Value As Decimal)
            mvarLiabilities = Value
        End Set
    End Property
    ''' <summary>
    ''' Turnover is Decimal and is set independently of Assets and AnnualIncome.
    ''' </summary>
    Public Property Turnover() As Decimal
        Get
            Turnover = mvarTurnover
        End Get
        Set(ByVal Value As decimal)
            mvarTurnover = Value
        End Set
    End Property

    ''' <summary>
    ''' EmpOfficeAdd1 to EmpOfficeAdd3 and EmployerAdd1 to EmployerAdd3 are two separate address
    ''' sets. Writing one set leaves the other unchanged.
    ''' </summary>
    Public Property EmpOfficeAdd1() As String
        Get
            EmpOfficeAdd1 = mvarEmpOfficeAdd1
        End Get
        Set(ByVal Value As String)
            mvarEmpOfficeAdd1 = Value
        End Set
    End Property
    Public Property EmpOfficeAdd2() As String
        Get
            EmpOfficeAdd2 = mvarEmpOfficeAdd2
        End Get
        Set(ByVal Value As String)
            mvarEmpOfficeAdd2 = Value
        End Set
    End Property
    Public Property EmpOfficeAdd3() As String
        Get
            EmpOfficeAdd3 = mvarEmpOfficeAdd3
        End Get
        Set(ByVal Value As String)
            mvarEmpOfficeAdd3 = Value
        End Set
    End Property

    ''' <summary>
    ''' EmpOfficeCity is an Integer code, while EmpOfficePincode is a String, so a pin code keeps
    ''' any leading zeros.
    ''' </summary>
    Public Property EmpOfficeCity() As Integer

        Get
            EmpOfficeCity = mvarEmpOfficeCity
        End Get
        Set(ByVal Value As Integer)
            mvarEmpOfficeCity = Value
        End Set
    End Property

    Public Property EmpOfficePincode() As String
        Get
            EmpOfficePincode = mvarEmpOfficePincode
        End Get
        Set(ByVal Value As String)
            mvarEmpOfficePincode = Value
        End Set
    End Property

    Public Property FatherName() As String
        Get
            FatherName = mvarFatherName
        End Get
        Set(ByVal Value As String)
            mvarFatherName = Value
        End Set
    End Property

    ''' <summary>
    ''' PlaceOfBrith uses this exact spelling, matching its backing field.
    ''' </summary>
    Public Property PlaceOfBrith() As String
        Get
            PlaceOfBrith = mvarPlaceOfBrith
        End Get
        Set(ByVal Value As String)
            mvarPlaceOfBrith = Value
        End Set
    End Property

    ''' <summary>
    ''' EmployerName and EmployerPosition are free text.
    ''' </summary>
    Public Property EmployerName() As String
        Get
            EmployerName = mvarEmployerName
        End Get
        Set(ByVal Value As String)
            mvarEmployerName = Value
        End Set
    End Property

    Public Property EmployerPosition() As String
        Get
            EmployerPosition = mvarEmployerPosition
        End Get
        Set(ByVal Value As String)
            mvarEmployerPosition = Value
        End Set
    End Property

    Public Property EmployerAdd1() As String
        Get
            EmployerAdd1 = mvarEmployerAdd1
        End Get
        Set(ByVal Value As String)
            mvarEmployerAdd1 = Value
        End Set
    End Property

    Public Property EmployerAdd2() As String
        Get
            EmployerAdd2 = mvarEmployerAdd2
        End Get
        Set(ByVal Value As String)
            mvarEmployerAdd2 = Value
        End Set
    End Property

    Public Property EmployerAdd3() As String
        Get
            EmployerAdd3 = mvarEmployerAdd3
        End Get
        Set(ByVal Value As String)
            mvarEmployerAdd3 = Value
        End Set
    End Property

    Public Property EmployerContactNo() As String
        Get
            EmployerContactNo = mvarEmployerContactNo
        End Get
        Set(ByVal Value As String)
            mvarEmployerContactNo = Value
        End Set
    End Property

    ''' <summary>
    ''' StaffName is kept whatever RelatedtoBankStaff holds. Setting the flag back to 0 does not
    ''' clear the name.
    ''' </summary>
    Public Property RelatedtoBankStaff() As Short
        Get
            RelatedtoBankStaff = mvarRelatedtoBankStaff
        End Get
        Set(ByVal Value As Short)
            mvarRelatedtoBankStaff = Value
        End Set
    End Property

    Public Property StaffName() As String
        Get
            StaffName = mvarStaffName
        End Get
        Set(ByVal Value As String)
            mvarStaffName = Value
        End Set
    End Property
    ''' <summary>
    ''' PanNoChangeTinNo is a single String field. Nothing here splits it or validates it.
    ''' </summary>
    Public Property PanNoChangeTinNo() As String
        Get
            PanNoChangeTinNo = mvarPanNoChangeTinNo
        End Get
        Set(ByVal Value As String)
            mvarPanNoChangeTinNo = Value
        End Set
    End Property

    Public Property PrniciplePlaceOfOper() As String
        Get
            PrniciplePlaceOfOper = mvarPrniciplePlaceOfOper
        End Get
        Set(ByVal Value As String)
            mvarPrniciplePlaceOfOper = Value
        End Set
    End Property

    ''' <summary>
    ''' DocReceOfArticleifIncor and BoardResoluAuthoOpenOfAc are Short flags. Neither is checked
    ''' against CustomerBaseType.
    ''' </summary>
    Public Property DocReceOfArticleifIncor() As Short
        Get
            DocReceOfArticleifIncor = mvarDocReceOfArticleifIncor
        End Get
        Set(ByVal Value As Short)
            mvarDocReceOfArticleifIncor = Value
        End Set
    End Property

    Public Property NatureOfBusiness() As String
        Get
            NatureOfBusiness = mvarNatureOfBusiness
        End Get
        Set(ByVal Value As String)
            mvarNatureOfBusiness = Value
        End Set
    End Property


    ''' <summary>
    ''' OwnerOfBusiness and OwnerShipType are free text, not codes.
    ''' </summary>
    Public Property OwnerOfBusiness() As String
        Get
            OwnerOfBusiness = mvarOwnerOfBusiness
        End Get
        Set(ByVal Value As String)
            mvarOwnerOfBusiness = Value
        End Set
    End Property

    Public Property OwnerShipType() As String
        Get
            OwnerShipType = mvarOwnerShipType
        End Get
        Set(ByVal Value As String)
            mvarOwnerShipType = Value
        End Set
    End Property

    Public Property BoardResoluAuthoOpenOfAc() As Short
        Get
            BoardResoluAuthoOpenOfAc = mvarBoardResoluAuthoOpenOfAc
        End Get
        Set(ByVal Value As Short)
            mvarBoardResoluAuthoOpenOfAc = Value
        End Set
    End Property

    Public Property LetterofRefeNoofMini() As String
        Get
            LetterofRefeNoofMini = mvarLetterofRefeNoofMini
        End Get
        Set(ByVal Value As String)
            mvarLetterofRefeNoofMini = Value
        End Set
    End Property

    ''' <summary>
    ''' AuthoAgencyType, AuthoAgencyDate and AuthoAgencyNo are stored independently. The date is
    ''' typed Object like the other dates.
    ''' </summary>
    Public Property AuthoAgencyType() As String
        Get
            AuthoAgencyType = mvarAuthoAgencyType
        End Get
        Set(ByVal Value As String)
            mvarAuthoAgencyType = Value
        End Set
    End Property

    Public Property AuthoAgencyDate() As Object
        Get
            AuthoAgencyDate = mvarAuthoAgencyDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoAgencyDate = Value
        End Set
    End Property

    Public Property AuthoAgencyNo() As String
        Get
            AuthoAgencyNo = mvarAuthoAgencyNo
        End Get
        Set(ByVal Value As String)
            mvarAuthoAgencyNo = Value
        End Set
    End Property

    ''' <summary>
    ''' RemType is a Short code that does not control Remarks. The text is kept whatever RemType
    ''' holds.
    ''' </summary>
    Public Property RemType() As Short
        Get
            RemType = mvarRemType
        End Get
        Set(ByVal Value As Short)
            mvarRemType = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Relation, BirthDateNomi and Percentage are set independently, and Relation is free text
    ''' rather than a code.
    ''' </summary>
    Public Property Relation() As String
        Get
            Relation = mvarRelation
        End Get
        Set(ByVal Value As String)
            mvarRelation = Value
        End Set
    End Property

    ''' <summary>
    ''' BirthDateNomi is typed Object. No age is computed from it, and nothing stops a future date
    ''' from being stored.
    ''' </summary>
    Public Property BirthDateNomi() As Object
        Get
            BirthDateNomi = mvarBirthDateNomi
        End Get
        Set(ByVal Value As Object)
            mvarBirthDateNomi = Value
        End Set
    End Property

    ''' <summary>
    ''' No range is enforced on this value, so 150 or -5 is stored as given.
    ''' </summary>
    Public Property Percentage() As Decimal
        Get
            Percentage = mvarPercentage
        End Get
        Set(ByVal Value As Decimal)
            mvarPercentage = Value
        End Set
    End Property

    ''' <summary>
    ''' The property is Short, but mvarLandDevelopBank is Integer. The same implicit narrowing on
    ''' read applies as for CellProvider1, so a value outside the Short range stored by other class
    ''' code would make the Get throw.
    ''' </summary>
    Public Property LandDevelopBank() As Short
        Get
            LandDevelopBank = mvarLandDevelopBank
        End Get
        Set(ByVal Value As Short)
            mvarLandDevelopBank = Value
        End Set
    End Property

End Class
