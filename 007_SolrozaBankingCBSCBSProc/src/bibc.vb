' Holds the state of one bill record as it moves through entry, cheque receipt, acceptance,
' return, cancellation, realisation and remittance. The state is kept in private fields behind
' public read/write properties, alongside constants for the status codes, two separators and two
' bank markers. Each property passes its value straight through: the getter returns the backing
' field and the setter stores the value, and only recbank converts its argument. No property
' validates anything, so callers own every range and consistency check, including keeping Status,
' the is-flags and the authorisation fields in agreement. Fields start at their type defaults: 0
' for numbers, False for Booleans and Nothing for strings and the Object-typed dates.
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class bibc : Inherits BusinessCommon

    ''' <summary>
    ''' These are private backing fields, so outside the class each one is reachable only through
    ''' its property below. mvarCommSerTaxInfo and mvarPostSerTaxInfo are declared Public further
    ''' down.
    ''' </summary>
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' The bill type code is a Short, so it holds -32768 to 32767. ibctypeName keeps the matching
    ''' display text in its own field, so setting one never updates the other.
    ''' </summary>
    Private mvaribctype As Short
    Private mvaribctypeName As String
    ''' <summary>
    ''' The year and number sit beside the type as independent Integers. Nothing here derives them
    ''' from each other or from ibcdate, so the caller keeps the combination meaningful.
    ''' </summary>
    Private mvaribcyear As Integer
    Private mvaribcnumber As Integer
    ''' <summary>
    ''' Dates in this class are declared Object, so a Date, Nothing or any other value can be
    ''' stored. No code here converts or checks them, and callers must cast before any date
    ''' arithmetic.
    ''' </summary>
    Private mvaribcdate As Object
    ''' <summary>
    ''' Account numbers are Doubles, which hold whole numbers exactly only up to
    ''' 9,007,199,254,740,992 (2^53). Above that, neighbouring values collapse:
    ''' 9,007,199,254,740,993 is stored as 9,007,199,254,740,992.
    ''' </summary>
    Private mvarAcno As Double
    Private mvarPartyName As String
    ''' <summary>
    ''' Bill and lr numbers are Strings, so leading zeros and letters survive, unlike the Integer
    ''' cheque and pincode fields.
    ''' </summary>
    Private mvarbillnumber As String
    Private mvarBillDate As Object
    Private mvarlrnumber As String
    Private mvarlrdate As Object
    Private mvargoodsdetail As String
    ''' <summary>
    ''' Money amounts in this class use Decimal, which stores base-10 fractions exactly, so 0.10 +
    ''' 0.20 gives 0.30 with no binary rounding error.
    ''' </summary>
    Private mvargoodsvalue As Decimal
    Private mvarhundy As String
    Private mvarhundydate As Object
    Private mvarPartyReturnDate As Object
    ''' <summary>
    ''' The acceptor code is text, unlike the Integer drawee bank and branch codes, so a value such
    ''' as 007 keeps its zeros here.
    ''' </summary>
    Private mvaracceptorcode As String
    Private mvaracceptorname As String
    Private mvaracceptoraddress1 As String
    Private mvaracceptoraddress2 As String
    Private mvaracceptoraddress3 As String
    Private mvartransportname As String
    Private mvarDueDate As Object
    Private mvarCreditDate As Object
    ''' <summary>
    ''' The drawee bank and branch each have a numeric code and a separate name field. Nothing links
    ''' a code to its name, so a caller that changes one must change the other.
    ''' </summary>
    Private mvardraweebankcode As Integer
    Private mvardraweebranchname As String
    Private mvardraweebranchcode As Integer
    Private mvardraweebankname As String
    ''' <summary>
    ''' frombank is an Integer. It is compared with or assigned from the Long constants vcOwnBank
    ''' and vcOtherBank only through an explicit or implicit narrowing.
    ''' </summary>
    Private mvarfrombank As Integer
    Private mvarsbassbank As String
    Private mvarsbassbranch As String
    Private mvarfromname As String
    Private mvarfromaddress1 As String
    Private mvarfromaddress2 As String
    Private mvarfromaddress3 As String
    Private mvarfromcity As String
    ''' <summary>
    ''' The pincode is stored as an Integer, so leading zeros are lost: 012345 is kept as 12345, and
    ''' turning it back into text needs padding to the wanted width.
    ''' </summary>
    Private mvarfrompincode As Integer
    ''' <summary>
    ''' The cheque or draft number is an Integer, so leading zeros are dropped and no number above
    ''' 2,147,483,647 can be held.
    ''' </summary>
    Private mvarchqddnumber As Integer
    Private mvarchqddindicator As Short
    Private mvarchqddamount As Decimal
    Private mvarcformcharges As Decimal
    Private mvarCustodyCharges As Decimal
    Private mvarOtherCharges As Decimal
    ''' <summary>
    ''' pay, like the other text fields, starts as Nothing rather than an empty string until a
    ''' caller assigns it.
    ''' </summary>
    Private mvarpay As String
    ''' <summary>
    ''' Supervisor and operator numbers here are Integers. recsupervisor and the realise fields
    ''' further down use other types.
    ''' </summary>
    Private mvarSupervisor As Integer
    Private mvarOperator As Integer
    Private mvarpartyremark As String
    Private mvarRecDate As Object
    Private mvarrealisedate As Object
    ''' <summary>
    ''' The storage is Integer although the recbank property is typed Long; the setter narrows every
    ''' assignment with CInt.
    ''' </summary>
    Private mvarrecbank As Integer
    Private mvarrecbranch As Integer
    Private mvarFavouring As String
    Private mvarrecchqdate As Object
    Private mvarrecchqddnumber As Integer
    Private mvarrecchqdddate As Object
    ''' <summary>
    ''' Commission and postage each carry a pattern, a sub-pattern and an amount as independent
    ''' fields. Changing a pattern does not recompute the amount.
    ''' </summary>
    Private mvarreccommissionpattern As Integer
    Private mvarCommSubPattern As Integer
    Private mvarreccommission As Decimal
    Private mvarrecpostagepattern As Integer
    Private mvarPostageSubPattern As Integer
    Private mvarrecpostage As Decimal
    Private mvarExchange As Decimal
    Private mvarrecadjustment As Decimal
    Private mvarrecamount As Decimal
    Private mvarnodenumber As Integer
    ''' <summary>
    ''' The overdue rate is a Short, so only whole values are kept. A fractional rate must be
    ''' converted before assignment, and CShort(12.5) gives 12 under Visual Basic's
    ''' round-half-to-even rule.
    ''' </summary>
    Private mvaroverduerate As Short
    Private mvaroverdueintererst As Decimal
    Private mvarrebateamount As Decimal
    ''' <summary>
    ''' Unlike Supervisor, returnsupervisor, remtsupervisor and cancelledsupervisor, which are
    ''' Integers, this supervisor is a String, so moving a value between them needs a conversion.
    ''' </summary>
    Private mvarrecsupervisor As String
    Private mvarrecoperator As Integer
    Private mvarrecremark As String
    Private mvarremmittancedate As Object
    ''' <summary>
    ''' The return reason and the Short codes below are stored as given. No code here checks them
    ''' against a list of allowed values.
    ''' </summary>
    Private mvarReturnReason As Short
    Private mvardespetchdate As Object
    Private mvarVoucherNumber As Integer
    Private mvarClearingtype As Short
    Private mvaryourreference As String
    Private mvarbillamount As Decimal
    Private mvarcondition1 As String
    Private mvarcondition2 As String
    Private mvarcondition3 As String
    Private mvarcondition4 As String
    Private mvarcondition5 As String
    Private mvartransportpartyname As String
    Private mvarnegotiablecharges As Decimal
    Private mvardraweename As String
    Private mvardraweeaddress1 As String
    Private mvardraweeaddress2 As String
    Private mvardraweeaddress3 As String
    Private mvarduedatecalfrom As Short
    Private mvarrecchequeby As Short
    Private mvartrntypechqddrec As Short
    ''' <summary>
    ''' The overdue and acceptance dates are Objects like the other dates. The class never derives
    ''' them from DueDate, PeriodDays or ibcdate.
    ''' </summary>
    Private mvaroverduedate As Object
    Private mvaracceptancedate As Object
    Private mvarreturnoperator As Integer
    Private mvarreturnsupervisor As Integer
    Private mvarreturnnode As Short
    Private mvardrcharge As Short

    ''' <summary>
    ''' The period in days is a Short, so the longest period it can hold is 32767 days.
    ''' </summary>
    Private mvarPeriodDays As Short
    ''' <summary>
    ''' The remittance GL number is a Double, so the same 2^53 exact-integer limit as Acno applies.
    ''' </summary>
    Private mvarremtglno As Double
    Private mvarremmittancebank As String
    Private mvarremmittancebranch As String
    Private mvarremtchqddindicator As Short
    Private mvarremtchqdddate As Object
    Private mvarremtsupervisor As Integer
    Private mvarremtoperator As Integer
    Private mvarremtremark As String
    Private mvarremtnode As Short
    Private mvarschedulealpha As String
    Private mvarschedulenumber As String
    Private mvarremtamount As Decimal
    ''' <summary>
    ''' Holds one of the status codes declared below, 0 to 13. The Status setter accepts any Short,
    ''' so a value such as 14 or -1 is stored unchanged.
    ''' </summary>
    Private mvarStatus As Short

    'Denotes the Operator Number Who Realizes the BC
    Private mvarRealiseOperator As Short

    'Denotes the Node From Where User Logs/Realizes BC
    Private mvarRealiseNode As Short

    Private mvarcancelledoperator As Integer
    Private mvarcancelledsupervisor As Integer
    ''' <summary>
    ''' These two Short flags sit beside IsChqReceivedAuthorised and isChqRealisedAuthorised below.
    ''' Each has its own field, so writing one leaves the other as it was.
    ''' </summary>
    Private mvarchequereceivedauthorised As Short
    Private mvarrealisationauthorised As Short
    Private mvarBaseType As Short
    ''' <summary>
    ''' Step flags are Shorts, not Booleans. A Short assigned from True through CShort becomes -1,
    ''' not the 1 held by vcYesFlag, so the two forms do not compare equal.
    ''' </summary>
    Private mvarisChqReceived As Short
    Private mvarisChqReceivedAuthorised As Short
    Private mvarisChqRealised As Short
    Private mvarisChqRealisedAuthorised As Short
    Private mvarisChqReturned As Short
    Private mvarisChqReturnedAuthorised As Short
    Private mvarisChqRemitted As Short
    Private mvarisBookingAuthorised As Short
    Private mvarisChqCanceled As Short
    Private mvarisChqCanceledAuthorised As Short

    'for permissions and other settings
    Private mvarAllowEdit As Boolean
    ''' <summary>
    ''' Booleans default to False, so each permission reads as not granted until a caller sets it to
    ''' True.
    ''' </summary>
    Private mvarAllowDelete As Boolean
    Private mvarAllowReceive As Boolean
    Private mvarAllowReceiveAuthorise As Boolean
    Private mvarAllowRealise As Boolean
    Private mvarAllowRealiseAuthorise As Boolean
    Private mvarAllowRemittance As Boolean
    Private mvarAllowRemittanceAuthorise As Boolean

    'OBC -Outward Bills for Collection
    Private mvarOBCType As Short
    ''' <summary>
    ''' The outward bill's type, number and year are three separate fields. Nothing ties them to
    ''' ibctype, ibcnumber and ibcyear.
    ''' </summary>
    Private mvarOBCNumber As Integer
    Private mvarOBCYear As Integer

    'For LC transactions
    Private mvarLcNo As Double

    ''' <summary>
    ''' These continue the condition1 to condition5 text slots. All ten are independent strings that
    ''' start as Nothing.
    ''' </summary>
    Private mvarcondition6 As String
    Private mvarcondition7 As String
    Private mvarcondition8 As String
    Private mvarcondition9 As String
    Private mvarcondition10 As String

    '*** change for Form C ****
    Private mvarFormCRequired As Short
    ''' <summary>
    ''' ReturnChgReq is a Short flag and is stored as given, with no link to ChgFromAcNo or
    ''' ChargesAmt.
    ''' </summary>
    Private mvarReturnChgReq As Short
    ''' <summary>
    ''' PatternNo and subpatternno are Strings, unlike the Integer reccommissionpattern and
    ''' recpostagepattern. A value moved between them needs an explicit conversion, and non-numeric
    ''' text would make CInt throw.
    ''' </summary>
    Private mvarPatternNo As String
    Private mvarsubpatternno As String

    'account to charge returns/force return charges from
    Private mvarChgFromAcNo As Double

    ''' <summary>
    ''' The charges and discount amounts are Decimals held apart from recamount. The class never
    ''' adds or subtracts them from any other total.
    ''' </summary>
    Private mvarChargesAmt As Decimal
    'to store discounting charges
    Private mvarDiscountAmt As Decimal

    ''' <summary>
    ''' This pair of separators nests fields inside records: with "|" between records and "^"
    ''' between fields, two records of two fields each read as a^b|c^d. Either character inside a
    ''' field value would split it wrongly.
    ''' </summary>
    Const vcRECORDDELIMITER As String = "|"
    Const vcFIELDDELIMITER As String = "^"

    ''' <summary>
    ''' ErrorStr is a public field with no property, so any caller can overwrite it. It starts as
    ''' Nothing.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' A class-level Dim is private in Visual Basic. Until OperationType is set, this holds the
    ''' enumeration's zero value.
    ''' </summary>
    Dim vOperationType As EnIBcOperationType

    ''' <summary>
    ''' A plain pass-through. Setting it triggers no other change in this class.
    ''' </summary>
    Public Property OperationType() As EnIBcOperationType
        Get
            Return vOperationType
        End Get
        Set(ByVal Value As EnIBcOperationType)
            vOperationType = Value
        End Set
    End Property

    ''' <summary>
    ''' A 180-day limit held as a private Short constant. Comparing it with an Integer day count
    ''' widens it without loss.
    ''' </summary>
    Private Const vcMAXALLOWEDBACKDAYS As Short = 180

    ''' <summary>
    ''' The value 1 is kept as a Short constant so it matches the Short flag fields without
    ''' conversion.
    ''' </summary>
    Const vcYesFlag As Short = 1

    'Status Declarations codes
    Const vcStatusEntry As Short = 0
    ''' <summary>
    ''' Each step and its authorisation form a pair, with the authorise code one higher: entry 0 and
    ''' 1, party cheque received 2 and 3, acceptance 4 and 5, return 6 and 7, cancel 8 and
    ''' 9.
    ''' </summary>
    Const vcSTATUSENTRYAUTHORISE As Short = 1
    ''' <summary>
    ''' The step codes are even and their authorisations are the next odd number. Testing Status Mod
    ''' 2 = 1 therefore separates authorised codes from unauthorised ones.
    ''' </summary>
    Const vcSTATUSPARTYCHQREC As Short = 2
    Const vcSTATUSCHQRECAUTHORISE As Short = 3
    Const vcSTATUSACCEPTANCE As Short = 4
    Const vcSTATUSACCEPTCHQAUTHORISE As Short = 5
    Const vcSTATUSRETURN As Short = 6
    Const vcSTATUSRETURNAUTHORISE As Short = 7
    Const vcStatusCancel As Short = 8
    Const vcSTATUSCANCELAUTHORISE As Short = 9

    ''' <summary>
    ''' Realisation (10 and 11) and remittance (12 and 13) follow the same pairing, so for a step
    ''' code s the authorised code is s + 1; for example, 12 + 1 = 13 marks an authorised
    ''' remittance.
    ''' </summary>
    Const vcSTATUSREALIZE As Short = 10
    Const vcSTATUSREALIZEAUTHORISE As Short = 11
    Const vcSTATUSREMITTANCE As Short = 12
    Const vcSTATUSREMITTANCEAUTHORISE As Short = 13

    'Fields on which Depositer/ Party can be identified as Own Bank or Others

    Const vcOwnBank As Long = 999998
    ''' <summary>
    ''' The two markers differ by one and are declared Long, wider than the Integer frombank and
    ''' draweebankcode fields. CInt narrows either one without overflow because both lie below
    ''' 2,147,483,647.
    ''' </summary>
    Const vcOtherBank As Long = 999999

    ''' <summary>
    ''' The LC number is a Double, so the 2^53 exact-integer limit noted for Acno applies here too.
    ''' </summary>
    Public Property LcNo() As Double
        Get
            Return mvarLcNo
        End Get
        Set(ByVal Value As Double)
            mvarLcNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Getters in this class either use Return or assign to the property's own name, which in
    ''' Visual Basic sets the value returned when the Get ends. Both forms behave the same here.
    ''' </summary>
    Public Property BranchCode As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    ''' <summary>
    ''' A pass-through for the type code. Changing it does not refresh ibctypeName.
    ''' </summary>
    Public Property ibctype() As Short
        Get

            ibctype = mvaribctype

        End Get
        Set(ByVal Value As Short)

            mvaribctype = Value

        End Set
    End Property
    Public Property ibctypeName() As String
        Get

            ibctypeName = mvaribctypeName

        End Get
        Set(ByVal Value As String)

            mvaribctypeName = Value

        End Set
    End Property

    Public Property ibcyear() As Integer
        Get

            ibcyear = mvaribcyear

        End Get
        Set(ByVal Value As Integer)

            mvaribcyear = Value

        End Set
    End Property
    Public Property ibcnumber() As Integer
        Get

            ibcnumber = mvaribcnumber

        End Get
        Set(ByVal Value As Integer)

            mvaribcnumber = Value

        End Set
    End Property
    ''' <summary>
    ''' Returns whatever Object was stored, Nothing by default, so callers must check for Nothing
    ''' before converting with CDate.
    ''' </summary>
    Public Property ibcdate() As Object
        Get

            ibcdate = mvaribcdate

        End Get
        Set(ByVal Value As Object)

            mvaribcdate = Value

        End Set
    End Property
    ''' <summary>
    ''' A Double pass-through. Assigning an Integer or Long widens it implicitly, which is exact up
    ''' to 2^53.
    ''' </summary>
    Public Property Acno() As Double
        Get

            Acno = mvarAcno

        End Get
        Set(ByVal Value As Double)

            mvarAcno = Value

        End Set
    End Property

    Public Property PartyName() As String
        Get

            PartyName = mvarPartyName

        End Get
        Set(ByVal Value As String)

            mvarPartyName = Value

        End Set
    End Property

    Public Property billnumber() As String
        Get

            billnumber = mvarbillnumber

        End Get
        Set(ByVal Value As String)

            mvarbillnumber = Value

        End Set
    End Property
    Public Property BillDate() As Object
        Get

            BillDate = mvarBillDate

        End Get
        Set(ByVal Value As Object)

            mvarBillDate = Value

        End Set
    End Property
    Public Property lrnumber() As String
        Get

            lrnumber = mvarlrnumber

        End Get
        Set(ByVal Value As String)

            mvarlrnumber = Value

        End Set
    End Property
    Public Property lrdate() As Object
        Get

            lrdate = mvarlrdate

        End Get
        Set(ByVal Value As Object)

            mvarlrdate = Value

        End Set
    End Property
    Public Property goodsdetail() As String
        Get

            goodsdetail = mvargoodsdetail

        End Get
        Set(ByVal Value As String)

            mvargoodsdetail = Value

        End Set
    End Property
    Public Property goodsvalue() As Decimal
        Get

            goodsvalue = mvargoodsvalue

        End Get
        Set(ByVal Value As Decimal)

            mvargoodsvalue = Value

        End Set
    End Property
    Public Property hundy() As String
        Get

            hundy = mvarhundy

        End Get
        Set(ByVal Value As String)

            mvarhundy = Value

        End Set
    End Property
    Public Property hundydate() As Object
        Get

            hundydate = mvarhundydate

        End Get
        Set(ByVal Value As Object)

            mvarhundydate = Value

        End Set
    End Property

    Public Property acceptorcode() As String
        Get

            acceptorcode = mvaracceptorcode

        End Get
        Set(ByVal Value As String)

            mvaracceptorcode = Value

        End Set
    End Property
    ''' <summary>
    ''' Backed by the public field mvarCommSerTaxInfo, so code can read or write the same text
    ''' either through this property or directly on the field.
    ''' </summary>
    Public Property CommSerTaxInfo() As String
        Get
            Return mvarCommSerTaxInfo

        End Get
        Set(ByVal Value As String)

            mvarCommSerTaxInfo = Value

        End Set
    End Property
    ''' <summary>
    ''' Backed by the public field mvarPostSerTaxInfo. The property and direct field access reach
    ''' the same storage.
    ''' </summary>
    Public Property PostSerTaxInfo() As String
        Get
            Return mvarPostSerTaxInfo

        End Get
        Set(ByVal Value As String)

            mvarPostSerTaxInfo = Value

        End Set
    End Property
    Public Property acceptorname() As String
        Get

            acceptorname = mvaracceptorname

        End Get
        Set(ByVal Value As String)

            mvaracceptorname = Value

        End Set
    End Property
    Public Property acceptoraddress1() As String
        Get

            acceptoraddress1 = mvaracceptoraddress1

        End Get
        Set(ByVal Value As String)

            mvaracceptoraddress1 = Value

        End Set
    End Property
    Public Property acceptoraddress2() As String
        Get

            acceptoraddress2 = mvaracceptoraddress2

        End Get
        Set(ByVal Value As String)

            mvaracceptoraddress2 = Value

        End Set
    End Property
    Public Property acceptoraddress3() As String
        Get

            acceptoraddress3 = mvaracceptoraddress3

        End Get
        Set(ByVal Value As String)

            mvaracceptoraddress3 = Value

        End Set
    End Property
    Public Property transportname() As String
        Get

            transportname = mvartransportname

        End Get
        Set(ByVal Value As String)

            mvartransportname = Value

        End Set
    End Property
    ''' <summary>
    ''' Stored exactly as given. The class does not compute it from duedatecalfrom, PeriodDays or
    ''' any other date.
    ''' </summary>
    Public Property DueDate() As Object
        Get

            DueDate = mvarDueDate

        End Get
        Set(ByVal Value As Object)

            mvarDueDate = Value

        End Set
    End Property
    Public Property CreditDate() As Object
        Get

            CreditDate = mvarCreditDate

        End Get
        Set(ByVal Value As Object)

            mvarCreditDate = Value

        End Set
    End Property

    Public Property draweebankcode() As Integer
        Get

            draweebankcode = mvardraweebankcode

        End Get
        Set(ByVal Value As Integer)

            mvardraweebankcode = Value

        End Set
    End Property
    Public Property draweebranchname() As String
        Get

            draweebranchname = mvardraweebranchname

        End Get
        Set(ByVal Value As String)

            mvardraweebranchname = Value

        End Set
    End Property
    Public Property draweebranchcode() As Integer
        Get

            draweebranchcode = mvardraweebranchcode

        End Get
        Set(ByVal Value As Integer)

            mvardraweebranchcode = Value

        End Set
    End Property
    Public Property DraweebankName() As String
        Get

            DraweebankName = mvardraweebankname

        End Get
        Set(ByVal Value As String)

            mvardraweebankname = Value

        End Set
    End Property
    Public Property frombank() As Integer
        Get

            frombank = mvarfrombank

        End Get
        Set(ByVal Value As Integer)

            mvarfrombank = Value

        End Set
    End Property
    Public Property sbassbank() As String
        Get

            sbassbank = mvarsbassbank

        End Get
        Set(ByVal Value As String)

            mvarsbassbank = Value

        End Set
    End Property
    Public Property sbassbranch() As String
        Get

            sbassbranch = mvarsbassbranch

        End Get
        Set(ByVal Value As String)

            mvarsbassbranch = Value

        End Set
    End Property
    Public Property fromname() As String
        Get

            fromname = mvarfromname

        End Get
        Set(ByVal Value As String)

            mvarfromname = Value

        End Set
    End Property
    Public Property fromaddress1() As String
        Get

            fromaddress1 = mvarfromaddress1

        End Get
        Set(ByVal Value As String)

            mvarfromaddress1 = Value

        End Set
    End Property
    Public Property fromaddress2() As String
        Get

            fromaddress2 = mvarfromaddress2

        End Get
        Set(ByVal Value As String)

            mvarfromaddress2 = Value

        End Set
    End Property
    Public Property fromaddress3() As String
        Get

            fromaddress3 = mvarfromaddress3

        End Get
        Set(ByVal Value As String)

            mvarfromaddress3 = Value

        End Set
    End Property
    Public Property fromcity() As String
        Get

            fromcity = mvarfromcity

        End Get
        Set(ByVal Value As String)

            mvarfromcity = Value

        End Set
    End Property
    Public Property frompincode() As Integer
        Get

            frompincode = mvarfrompincode

        End Get
        Set(ByVal Value As Integer)

            mvarfrompincode = Value

        End Set
    End Property
    Public Property chqddnumber() As Integer
        Get

            chqddnumber = mvarchqddnumber

        End Get
        Set(ByVal Value As Integer)

            mvarchqddnumber = Value

        End Set
    End Property
    Public Property chqddindicator() As Short
        Get

            chqddindicator = mvarchqddindicator

        End Get
        Set(ByVal Value As Short)

            mvarchqddindicator = Value

        End Set
    End Property
    ''' <summary>
    ''' The cheque or draft amount is independent of billamount and recamount. No check here
    ''' requires them to match.
    ''' </summary>
    Public Property chqddamount() As Decimal
        Get

            chqddamount = mvarchqddamount

        End Get
        Set(ByVal Value As Decimal)


            mvarchqddamount = Value

        End Set
    End Property
    Public Property cformcharges() As Decimal
        Get

            cformcharges = mvarcformcharges

        End Get
        Set(ByVal Value As Decimal)


            mvarcformcharges = Value

        End Set
    End Property

    Public Property CustodyCharges() As Decimal
        Get

            CustodyCharges = mvarCustodyCharges

        End Get
        Set(ByVal Value As Decimal)


            mvarCustodyCharges = Value

        End Set
    End Property
    Public Property OtherCharges() As Decimal
        Get

            OtherCharges = mvarOtherCharges

        End Get
        Set(ByVal Value As Decimal)

            mvarOtherCharges = Value

        End Set
    End Property
    Public Property pay() As String
        Get

            pay = mvarpay

        End Get
        Set(ByVal Value As String)

            mvarpay = Value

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
    ''' <summary>
    ''' Operator is a reserved word in Visual Basic, so this property carries this name. It reads
    ''' and writes mvarOperator.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get

            Operator_Renamed = mvarOperator

        End Get
        Set(ByVal Value As Integer)

            mvarOperator = Value

        End Set
    End Property
    Public Property partyremark() As String
        Get

            partyremark = mvarpartyremark

        End Get
        Set(ByVal Value As String)

            mvarpartyremark = Value

        End Set
    End Property

    Public Property RecDate() As Object
        Get

            RecDate = mvarRecDate

        End Get
        Set(ByVal Value As Object)

            mvarRecDate = Value

        End Set
    End Property
    Public Property realisedate() As Object
        Get

            realisedate = mvarrealisedate

        End Get
        Set(ByVal Value As Object)

            mvarrealisedate = Value

        End Set
    End Property
    ''' <summary>
    ''' Exposed as Long but stored as Integer. CInt throws OverflowException for any value outside
    ''' -2,147,483,648 to 2,147,483,647, so assigning 3000000000 fails, while the getter widens the
    ''' stored Integer back without loss.
    ''' </summary>
    Public Property recbank() As Long
        Get

            recbank = mvarrecbank

        End Get
        Set(ByVal Value As Long)

            mvarrecbank = CInt(Value)

        End Set
    End Property
    Public Property recbranch() As Integer
        Get

            recbranch = mvarrecbranch

        End Get
        Set(ByVal Value As Integer)

            mvarrecbranch = Value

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
    Public Property recchqdate() As Object
        Get

            recchqdate = mvarrecchqdate

        End Get
        Set(ByVal Value As Object)

            mvarrecchqdate = Value

        End Set
    End Property
    Public Property recchqddnumber() As Integer
        Get

            recchqddnumber = mvarrecchqddnumber

        End Get
        Set(ByVal Value As Integer)

            mvarrecchqddnumber = Value

        End Set
    End Property
    Public Property recchqdddate() As Object
        Get

            recchqdddate = mvarrecchqdddate

        End Get
        Set(ByVal Value As Object)

            mvarrecchqdddate = Value

        End Set
    End Property
    Public Property reccommissionpattern() As Integer
        Get

            reccommissionpattern = mvarreccommissionpattern

        End Get
        Set(ByVal Value As Integer)

            mvarreccommissionpattern = Value

        End Set
    End Property

    Public Property CommSubPattern() As Integer
        Get

            CommSubPattern = mvarCommSubPattern

        End Get
        Set(ByVal Value As Integer)

            mvarCommSubPattern = Value

        End Set
    End Property

    Public Property reccommission() As Decimal
        Get

            reccommission = mvarreccommission

        End Get
        Set(ByVal Value As Decimal)

            mvarreccommission = Value

        End Set
    End Property
    Public Property recpostagepattern() As Integer
        Get

            recpostagepattern = mvarrecpostagepattern

        End Get
        Set(ByVal Value As Integer)

            mvarrecpostagepattern = Value

        End Set
    End Property
    Public Property PostageSubPattern() As Integer
        Get

            PostageSubPattern = mvarPostageSubPattern

        End Get
        Set(ByVal Value As Integer)

            mvarPostageSubPattern = Value

        End Set
    End Property

    Public Property recpostage() As Decimal
        Get

            recpostage = mvarrecpostage

        End Get
        Set(ByVal Value As Decimal)

            mvarrecpostage = Value

        End Set
    End Property

    Public Property Exchange() As Decimal
        Get

            Exchange = mvarExchange

        End Get
        Set(ByVal Value As Decimal)

            mvarExchange = Value

        End Set
    End Property

    Public Property recadjustment() As Decimal
        Get

            recadjustment = mvarrecadjustment

        End Get
        Set(ByVal Value As Decimal)

            mvarrecadjustment = Value

        End Set
    End Property

    ''' <summary>
    ''' Stored as given. Nothing here sums commission, postage, exchange, adjustment, overdue
    ''' interest or rebate into it, so the caller keeps it consistent with those fields.
    ''' </summary>
    Public Property recamount() As Decimal
        Get

            recamount = mvarrecamount

        End Get
        Set(ByVal Value As Decimal)

            mvarrecamount = Value

        End Set
    End Property
    Public Property nodenumber() As Integer
        Get

            nodenumber = mvarnodenumber

        End Get
        Set(ByVal Value As Integer)

            mvarnodenumber = Value

        End Set
    End Property
    ''' <summary>
    ''' The setter takes a Short, so any conversion from a Double or Decimal rate happens at the
    ''' caller and rounds half to even.
    ''' </summary>
    Public Property overduerate() As Short
        Get

            overduerate = mvaroverduerate

        End Get
        Set(ByVal Value As Short)

            mvaroverduerate = Value

        End Set
    End Property
    Public Property overdueintererst() As Decimal
        Get

            overdueintererst = mvaroverdueintererst

        End Get
        Set(ByVal Value As Decimal)

            mvaroverdueintererst = Value

        End Set
    End Property
    Public Property rebateamount() As Decimal
        Get

            rebateamount = mvarrebateamount

        End Get
        Set(ByVal Value As Decimal)

            mvarrebateamount = Value

        End Set
    End Property

    ''' <summary>
    ''' Typed String, unlike the Integer supervisor properties, so numeric comparisons with them
    ''' need a conversion first.
    ''' </summary>
    Public Property recsupervisor() As String
        Get

            recsupervisor = mvarrecsupervisor

        End Get
        Set(ByVal Value As String)

            mvarrecsupervisor = Value

        End Set
    End Property
    Public Property recoperator() As Integer
        Get

            recoperator = mvarrecoperator

        End Get
        Set(ByVal Value As Integer)

            mvarrecoperator = Value

        End Set
    End Property
    Public Property recremark() As String
        Get

            recremark = mvarrecremark

        End Get
        Set(ByVal Value As String)

            mvarrecremark = Value

        End Set
    End Property
    Public Property remmittancedate() As Object
        Get

            remmittancedate = mvarremmittancedate

        End Get
        Set(ByVal Value As Object)

            mvarremmittancedate = Value

        End Set
    End Property
    Public Property ReturnReason() As Short
        Get

            ReturnReason = mvarReturnReason

        End Get
        Set(ByVal Value As Short)

            mvarReturnReason = Value

        End Set
    End Property
    Public Property despetchdate() As Object
        Get

            despetchdate = mvardespetchdate

        End Get
        Set(ByVal Value As Object)

            mvardespetchdate = Value

        End Set
    End Property
    Public Property VoucherNumber() As Integer
        Get

            VoucherNumber = mvarVoucherNumber

        End Get
        Set(ByVal Value As Integer)

            mvarVoucherNumber = Value

        End Set
    End Property
    Public Property ClearingType() As Short
        Get

            ClearingType = mvarClearingtype

        End Get
        Set(ByVal Value As Short)

            mvarClearingtype = Value

        End Set
    End Property
    Public Property yourreference() As String
        Get

            yourreference = mvaryourreference

        End Get
        Set(ByVal Value As String)

            mvaryourreference = Value

        End Set
    End Property
    Public Property billamount() As Decimal
        Get

            billamount = mvarbillamount

        End Get
        Set(ByVal Value As Decimal)

            mvarbillamount = Value

        End Set
    End Property
    Public Property condition1() As String
        Get

            condition1 = mvarcondition1

        End Get
        Set(ByVal Value As String)

            mvarcondition1 = Value

        End Set
    End Property
    Public Property condition2() As String
        Get

            condition2 = mvarcondition2

        End Get
        Set(ByVal Value As String)

            mvarcondition2 = Value

        End Set
    End Property
    Public Property condition3() As String
        Get

            condition3 = mvarcondition3

        End Get
        Set(ByVal Value As String)

            mvarcondition3 = Value

        End Set
    End Property
    Public Property condition4() As String
        Get

            condition4 = mvarcondition4

        End Get
        Set(ByVal Value As String)

            mvarcondition4 = Value

        End Set
    End Property
    Public Property condition5() As String
        Get

            condition5 = mvarcondition5

        End Get
        Set(ByVal Value As String)

            mvarcondition5 = Value

        End Set
    End Property
    Public Property transportpartyname() As String
        Get

            transportpartyname = mvartransportpartyname

        End Get
        Set(ByVal Value As String)

            mvartransportpartyname = Value

        End Set
    End Property
    Public Property negotiablecharges() As Decimal
        Get

            negotiablecharges = mvarnegotiablecharges

        End Get
        Set(ByVal Value As Decimal)

            mvarnegotiablecharges = Value

        End Set
    End Property
    Public Property draweename() As String
        Get

            draweename = mvardraweename

        End Get
        Set(ByVal Value As String)

            mvardraweename = Value

        End Set
    End Property
    Public Property draweeaddress1() As String
        Get

            draweeaddress1 = mvardraweeaddress1

        End Get
        Set(ByVal Value As String)

            mvardraweeaddress1 = Value

        End Set
    End Property
    Public Property draweeaddress2() As String
        Get

            draweeaddress2 = mvardraweeaddress2

        End Get
        Set(ByVal Value As String)

            mvardraweeaddress2 = Value

        End Set
    End Property
    Public Property draweeaddress3() As String
        Get

            draweeaddress3 = mvardraweeaddress3

        End Get
        Set(ByVal Value As String)

            mvardraweeaddress3 = Value

        End Set
    End Property
    ''' <summary>
    ''' The value is kept only as a Short code. DueDate is not recalculated when it changes.
    ''' </summary>
    Public Property duedatecalfrom() As Short
        Get

            duedatecalfrom = mvarduedatecalfrom

        End Get
        Set(ByVal Value As Short)

            mvarduedatecalfrom = Value

        End Set
    End Property
    Public Property recchequeby() As Short
        Get

            recchequeby = mvarrecchequeby

        End Get
        Set(ByVal Value As Short)

            mvarrecchequeby = Value

        End Set
    End Property
    Public Property trntypechqddrec() As Short
        Get

            trntypechqddrec = mvartrntypechqddrec

        End Get
        Set(ByVal Value As Short)

            mvartrntypechqddrec = Value

        End Set
    End Property
    Public Property overduedate() As Object
        Get

            overduedate = mvaroverduedate

        End Get
        Set(ByVal Value As Object)

            mvaroverduedate = Value

        End Set
    End Property
    Public Property acceptancedate() As Object
        Get

            acceptancedate = mvaracceptancedate

        End Get
        Set(ByVal Value As Object)

            mvaracceptancedate = Value

        End Set
    End Property
    Public Property returnoperator() As Integer
        Get

            returnoperator = mvarreturnoperator

        End Get
        Set(ByVal Value As Integer)

            mvarreturnoperator = Value

        End Set
    End Property
    Public Property returnsupervisor() As Integer
        Get

            returnsupervisor = mvarreturnsupervisor

        End Get
        Set(ByVal Value As Integer)

            mvarreturnsupervisor = Value

        End Set
    End Property
    Public Property returnnode() As Short
        Get

            returnnode = mvarreturnnode

        End Get
        Set(ByVal Value As Short)

            mvarreturnnode = Value

        End Set
    End Property

    Public Property drcharge() As Short
        Get

            drcharge = mvardrcharge

        End Get
        Set(ByVal Value As Short)

            mvardrcharge = Value

        End Set
    End Property

    ''' <summary>
    ''' The period is a whole number of days between 0 and 32767 in practice. Negative values are
    ''' accepted because no check is made.
    ''' </summary>
    Public Property PeriodDays() As Short
        Get

            PeriodDays = mvarPeriodDays

        End Get
        Set(ByVal Value As Short)

            mvarPeriodDays = Value

        End Set
    End Property

    Public Property remtglno() As Double
        Get

            remtglno = mvarremtglno

        End Get
        Set(ByVal Value As Double)

            mvarremtglno = Value

        End Set
    End Property
    Public Property remmittancebank() As String
        Get

            remmittancebank = mvarremmittancebank

        End Get
        Set(ByVal Value As String)

            mvarremmittancebank = Value

        End Set
    End Property
    Public Property remmittancebranch() As String
        Get

            remmittancebranch = mvarremmittancebranch

        End Get
        Set(ByVal Value As String)

            mvarremmittancebranch = Value

        End Set
    End Property
    Public Property remtchqddindicator() As Short
        Get

            remtchqddindicator = mvarremtchqddindicator

        End Get
        Set(ByVal Value As Short)

            mvarremtchqddindicator = Value

        End Set
    End Property
    Public Property remtchqdddate() As Object
        Get

            remtchqdddate = mvarremtchqdddate

        End Get
        Set(ByVal Value As Object)

            mvarremtchqdddate = Value

        End Set
    End Property
    Public Property remtsupervisor() As Integer
        Get

            remtsupervisor = mvarremtsupervisor

        End Get
        Set(ByVal Value As Integer)

            mvarremtsupervisor = Value

        End Set
    End Property
    Public Property remtoperator() As Integer
        Get

            remtoperator = mvarremtoperator

        End Get
        Set(ByVal Value As Integer)

            mvarremtoperator = Value

        End Set
    End Property
    Public Property remtremark() As String
        Get

            remtremark = mvarremtremark

        End Get
        Set(ByVal Value As String)

            mvarremtremark = Value

        End Set
    End Property
    Public Property remtnode() As Short
        Get

            remtnode = mvarremtnode

        End Get
        Set(ByVal Value As Short)

            mvarremtnode = Value

        End Set
    End Property
    Public Property schedulealpha() As String
        Get

            schedulealpha = mvarschedulealpha

        End Get
        Set(ByVal Value As String)

            mvarschedulealpha = Value

        End Set
    End Property
    Public Property schedulenumber() As String
        Get

            schedulenumber = mvarschedulenumber

        End Get
        Set(ByVal Value As String)

            mvarschedulenumber = Value

        End Set
    End Property
    Public Property remtamount() As Decimal
        Get

            remtamount = mvarremtamount

        End Get
        Set(ByVal Value As Decimal)

            mvarremtamount = Value

        End Set
    End Property
    ''' <summary>
    ''' Any Short is accepted. Setting Status does not update the isChq flags or the authorisation
    ''' fields, and they do not update Status.
    ''' </summary>
    Public Property Status() As Short
        Get

            Status = mvarStatus

        End Get
        Set(ByVal Value As Short)

            mvarStatus = Value

        End Set
    End Property
    Public Property cancelledoperator() As Integer
        Get

            cancelledoperator = mvarcancelledoperator

        End Get
        Set(ByVal Value As Integer)

            mvarcancelledoperator = Value

        End Set
    End Property
    Public Property cancelledsupervisor() As Integer
        Get

            cancelledsupervisor = mvarcancelledsupervisor

        End Get
        Set(ByVal Value As Integer)

            mvarcancelledsupervisor = Value

        End Set
    End Property
    ''' <summary>
    ''' This property and IsChqReceivedAuthorised have separate backing fields, so they can hold
    ''' different values at the same time.
    ''' </summary>
    Public Property chequereceivedauthorised() As Short
        Get

            chequereceivedauthorised = mvarchequereceivedauthorised

        End Get
        Set(ByVal Value As Short)

            mvarchequereceivedauthorised = Value

        End Set
    End Property
    Public Property realisationauthorised() As Short
        Get

            realisationauthorised = mvarrealisationauthorised

        End Get
        Set(ByVal Value As Short)

            mvarrealisationauthorised = Value

        End Set
    End Property
    Public Property BaseType() As Short
        Get

            BaseType = mvarBaseType

        End Get
        Set(ByVal Value As Short)

            mvarBaseType = Value

        End Set
    End Property
    Public Property isChqReceived() As Short
        Get

            isChqReceived = mvarisChqReceived

        End Get
        Set(ByVal Value As Short)

            mvarisChqReceived = Value

        End Set
    End Property
    Public Property IsChqReceivedAuthorised() As Short
        Get

            IsChqReceivedAuthorised = mvarisChqReceivedAuthorised

        End Get
        Set(ByVal Value As Short)

            mvarisChqReceivedAuthorised = Value

        End Set
    End Property
    Public Property isChqRealised() As Short
        Get

            isChqRealised = mvarisChqRealised

        End Get
        Set(ByVal Value As Short)

            mvarisChqRealised = Value

        End Set
    End Property
    'for realisation authorisation flagging
    Public Property isChqRealisedAuthorised() As Short
        Get

            isChqRealisedAuthorised = mvarisChqRealisedAuthorised

        End Get
        Set(ByVal Value As Short)

            mvarisChqRealisedAuthorised = Value

        End Set
    End Property
    Public Property isChqReturned() As Short
        Get

            isChqReturned = mvarisChqReturned

        End Get
        Set(ByVal Value As Short)

            mvarisChqReturned = Value

        End Set
    End Property
    ''' <summary>
    ''' Named isChqReturnAuthorised but backed by mvarisChqReturnedAuthorised. The one-word
    ''' difference between the property and field names matters when searching for uses.
    ''' </summary>
    Public Property isChqReturnAuthorised() As Short
        Get

            isChqReturnAuthorised = mvarisChqReturnedAuthorised

        End Get
        Set(ByVal Value As Short)

            mvarisChqReturnedAuthorised = Value

        End Set
    End Property
    Public Property isChqCanceled() As Short
        Get

            isChqCanceled = mvarisChqCanceled

        End Get
        Set(ByVal Value As Short)

            mvarisChqCanceled = Value

        End Set
    End Property
    Public Property isChqCanceledAuthorised() As Short
        Get

            isChqCanceledAuthorised = mvarisChqCanceledAuthorised

        End Get
        Set(ByVal Value As Short)

            mvarisChqCanceledAuthorised = Value

        End Set
    End Property
    Public Property isChqRemitted() As Short
        Get

            isChqRemitted = mvarisChqRemitted

        End Get
        Set(ByVal Value As Short)

            mvarisChqRemitted = Value

        End Set
    End Property
    Public Property isBookingAuthorised() As Short
        Get

            isBookingAuthorised = mvarisBookingAuthorised

        End Get
        Set(ByVal Value As Short)

            mvarisBookingAuthorised = Value

        End Set
    End Property
    Public Property OBCNumber() As Integer
        Get

            OBCNumber = mvarOBCNumber

        End Get
        Set(ByVal Value As Integer)

            mvarOBCNumber = Value

        End Set
    End Property
    Public Property OBCYear() As Integer
        Get

            OBCYear = mvarOBCYear

        End Get
        Set(ByVal Value As Integer)

            mvarOBCYear = Value

        End Set
    End Property
    Public Property OBCType() As Short
        Get

            OBCType = mvarOBCType

        End Get
        Set(ByVal Value As Short)

            mvarOBCType = Value

        End Set
    End Property


    ''' <summary>
    ''' Each Allow property is a plain Boolean store. Setting one grants nothing by itself and is
    ''' not checked by any other member here.
    ''' </summary>
    Public Property AllowEdit() As Boolean
        Get
            Return mvarAllowEdit
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowEdit = Value
        End Set
    End Property

    Public Property AllowDelete() As Boolean
        Get
            Return mvarAllowDelete
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowDelete = Value
        End Set
    End Property


    Public Property AllowReceive() As Boolean
        Get
            Return mvarAllowReceive
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowReceive = Value
        End Set
    End Property

    Public Property AllowReceiveAuthorise() As Boolean
        Get
            Return mvarAllowReceiveAuthorise
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowReceiveAuthorise = Value
        End Set
    End Property

    Public Property AllowRealise() As Boolean
        Get
            Return mvarAllowRealise
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowRealise = Value
        End Set
    End Property

    Public Property AllowRealiseAuthorise() As Boolean
        Get
            Return mvarAllowRealiseAuthorise
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowRealiseAuthorise = Value
        End Set
    End Property

    Public Property AllowRemittance() As Boolean
        Get
            Return mvarAllowRemittance
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowRemittance = Value
        End Set
    End Property

    Public Property AllowRemittanceAuthorise() As Boolean
        Get
            Return mvarAllowRemittanceAuthorise
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowRemittanceAuthorise = Value
        End Set
    End Property


    ''' <summary>
    ''' The realise node is a Short, while nodenumber is an Integer, so copying nodenumber here
    ''' overflows for values above 32767.
    ''' </summary>
    Public Property RealiseNode() As Short
        Get
            Return mvarRealiseNode
        End Get
        Set(ByVal Value As Short)
            mvarRealiseNode = Value
        End Set
    End Property


    ''' <summary>
    ''' The realise operator is a Short, while recoperator and Operator_Renamed are Integers. An
    ''' operator number above 32767 fits those but overflows when converted to this one.
    ''' </summary>
    Public Property RealiseOperator() As Short
        Get
            Return mvarRealiseOperator
        End Get
        Set(ByVal Value As Short)
            mvarRealiseOperator = Value
        End Set
    End Property

    Public Property PartyReturnDate() As Object
        Get

            PartyReturnDate = mvarPartyReturnDate

        End Get
        Set(ByVal Value As Object)

            mvarPartyReturnDate = Value

        End Set
    End Property
    Public Property condition6() As String
        Get

            condition6 = mvarcondition6

        End Get
        Set(ByVal Value As String)

            mvarcondition6 = Value

        End Set
    End Property
    Public Property condition7() As String
        Get

            condition7 = mvarcondition7

        End Get
        Set(ByVal Value As String)

            mvarcondition7 = Value

        End Set
    End Property
    Public Property condition8() As String
        Get

            condition8 = mvarcondition8

        End Get
        Set(ByVal Value As String)

            mvarcondition8 = Value

        End Set
    End Property
    Public Property condition9() As String
        Get

            condition9 = mvarcondition9

        End Get
        Set(ByVal Value As String)

            mvarcondition9 = Value

        End Set
    End Property
    Public Property condition10() As String
        Get

            condition10 = mvarcondition10

        End Get
        Set(ByVal Value As String)

            mvarcondition10 = Value

        End Set
    End Property


    Public Property FormCRequired() As Short
        Get

            FormCRequired = mvarFormCRequired

        End Get
        Set(ByVal Value As Short)

            mvarFormCRequired = Value

        End Set
    End Property


    Public Property ReturnChgReq() As Short
        Get

            ReturnChgReq = mvarReturnChgReq

        End Get
        Set(ByVal Value As Short)

            mvarReturnChgReq = Value

        End Set
    End Property


    Public Property PatternNo() As String
        Get

            PatternNo = mvarPatternNo

        End Get
        Set(ByVal Value As String)

            mvarPatternNo = Value

        End Set
    End Property


    Public Property subpatternno() As String
        Get

            subpatternno = mvarsubpatternno

        End Get
        Set(ByVal Value As String)

            mvarsubpatternno = Value

        End Set
    End Property


    ''' <summary>
    ''' The account for return charges is a Double, so the 2^53 exact-integer limit applies, as for
    ''' Acno.
    ''' </summary>
    Public Property ChgFromAcNo() As Double
        Get

            ChgFromAcNo = mvarChgFromAcNo

        End Get
        Set(ByVal Value As Double)

            mvarChgFromAcNo = Value

        End Set
    End Property

    Public Property ChargesAmt() As Decimal
        Get

            ChargesAmt = mvarChargesAmt

        End Get
        Set(ByVal Value As Decimal)
            mvarChargesAmt = Value
        End Set
    End Property
    'to store discounting charges
    Public Property DiscountAmt() As Decimal
        Get

            DiscountAmt = mvarDiscountAmt

        End Get
        Set(ByVal Value As Decimal)
            mvarDiscountAmt = Value
        End Set
    End Property

    ''' <summary>
    ''' These are declared with Dim at class level, so they are private to the class and start at 0
    ''' until assigned.
    ''' </summary>
    Dim curSendPostage As Decimal
    Dim curSendComm As Decimal
    Dim curSendExchange As Decimal
    ''' <summary>
    ''' A public Boolean field with no property. It starts False and nothing here sets it.
    ''' </summary>
    Public IsDirectPartyChqReceAutho As Boolean


    ''' <summary>
    ''' These are public, so besides the CommSerTaxInfo and PostSerTaxInfo properties, any code
    ''' holding the object can change them directly.
    ''' </summary>
    Public mvarCommSerTaxInfo As String
    Public mvarPostSerTaxInfo As String

    ''' <summary>
    ''' Returns Nothing and changes no state, so a caller gets Nothing whatever the record holds.
    ''' </summary>
    Public Function MarkSetComplete() As Object
        Return Nothing
    End Function
    ''' <summary>
    ''' Like MarkSetComplete, this returns Nothing and leaves every field as it was.
    ''' </summary>
    Public Function MarkSetAbort() As Object
        Return Nothing
    End Function

End Class
