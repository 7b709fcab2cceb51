' Holds one OCC record on a bocc instance: drawee and sending details, cheque or draft data,
' amounts, interest, reminders and the operator, supervisor and node for each stage. It also holds
' fixed status codes, delimiter characters and bank-code constants. Callers set the properties and
' the values stay on the instance until overwritten, so one object can carry a record's fields
' from entry through purchase, dispatch, receipt, realisation, cancellation and return. Four
' properties change their input: sendbankcode narrows a Long to Integer, InterestPrd converts an
' Object to Byte, and PostageSubPattern and CommSubPattern turn Nothing into an empty string and
' trim it. Every other property stores exactly what it is given, with no range, null or status
' check.
#Region "Imports.."


Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports iCBSBusiness.Utility
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports iCBSBusiness.CommonProcedures

#End Region

Partial Public Class bocc
    Inherits BusinessCommon
    ''' <summary>
    ''' A fixed dotted name string ending in the class name. Editing its text changes only what
    ''' reads this constant, not how any property stores values.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bocc"
    '---------------------------------------------------------------------------
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' mvarType backs the BillCtrlType property, so search for BillCtrlType when tracing where this
    ''' value is set or read.
    ''' </summary>
    Private mvarType As Short
    ''' <summary>
    ''' Short, so OCCYear holds -32768 to 32767. A four-digit year fits, but a value such as 40000
    ''' overflows when converted into it.
    ''' </summary>
    Private mvarYear As Short
    Private mvarNumber As Integer
    ''' <summary>
    ''' This and the other date fields (chqdddate, despatchdate, RecDate, realisedate, CancelDate
    ''' and the rest) are Object. They keep whatever the caller assigns, whether a Date, a string,
    ''' Nothing or a database null, with no conversion, so code reading them must check the type
    ''' first.
    ''' </summary>
    Private mvaroccdate As Object
    Private mvarIndicator As Short
    ''' <summary>
    ''' Holds a Short status code. The vcStatus constants below are also Short, so they compare with
    ''' Status without conversion.
    ''' </summary>
    Private mvarStatus As Short
    ''' <summary>
    ''' The account number is a Double, unlike the Integer codes around it. A Double keeps only
    ''' about 15 significant digits exactly, so longer account numbers lose their low digits.
    ''' </summary>
    Private mvarAcno As Double
    Private mvardraweebank As String
    ''' <summary>
    ''' The drawee bank code and the drawee bank name are separate fields. Nothing links them, so
    ''' setting one leaves the other unchanged.
    ''' </summary>
    Private mvardraweebankcode As Integer
    Private mvardraweebranch As String
    Private mvardraweebranchcode As Integer
    Private mvarbywhom As String
    Private mvarsendtoselfbranch As Short
    ''' <summary>
    ''' Stored as Integer although sendbankcode exposes it as Long. The narrowing happens in that
    ''' property's setter.
    ''' </summary>
    Private mvarsendbankcode As Integer
    Private mvarsendbranchcode As Integer
    ''' <summary>
    ''' Short, so abankcode is limited to -32768 to 32767, a smaller range than the Integer bank
    ''' codes beside it.
    ''' </summary>
    Private mvarabankcode As Short
    Private mvarsendbankname As String
    Private mvarsendbranchname As String
    Private mvarsendaddress1 As String
    Private mvarsendaddress2 As String
    Private mvarsendaddress3 As String
    Private mvarsendcity As String
    ''' <summary>
    ''' An Integer, so any leading zeros are lost. For example, "012345" is stored as 12345.
    ''' </summary>
    Private mvarsendpin As Integer
    Private mvarchqddind As Short
    Private mvarchqddno As String
    Private mvarchqdddate As Object
    ''' <summary>
    ''' Money amounts in this class are Decimal, which keeps decimal fractions exactly. For example,
    ''' 0.10 plus 0.20 is exactly 0.30, so sums of commission, postage and adjustment do not drift.
    ''' </summary>
    Private mvarCommission As Decimal
    Private mvarPostage As Decimal
    Private mvaradjustmentamt As Decimal
    Private mvaroccamount As Decimal
    Private mvardrawername As String
    ''' <summary>
    ''' The supervisor and operator IDs are Integer, while the due-date operator and supervisor
    ''' fields below are Short.
    ''' </summary>
    Private mvarSupervisor As Integer
    Private mvarOperator As Integer
    Private mvarRemark As String
    Private mvarpartyremark As String
    Private mvaryourref As String
    Private mvarnodenumber As Integer
    ''' <summary>
    ''' A Short flag. Together with despatchdate and the despatch operator, supervisor and node, it
    ''' forms one group of fields for the despatch stage.
    ''' </summary>
    Private mvardespatched As Short
    Private mvardespatchdate As Object
    Private mvardespatchoperator As Integer
    Private mvardespatchsupervisor As Integer
    Private mvardespatchnode As Short
    ''' <summary>
    ''' The bank is stored as a Short code but the branch as a String, unlike the drawee fields,
    ''' which keep both a code and a name.
    ''' </summary>
    Private mvarrecfrombank As Short
    Private mvarrecfrombranch As String
    Private mvarrecchqddind As Short
    Private mvarrecchqddno As String
    Private mvarrecchqdddate As Object
    ''' <summary>
    ''' The send amounts are held apart from Commission, Postage, adjustmentamt and occamount, so
    ''' writing one group never changes the other.
    ''' </summary>
    Private mvarsendcommission As Decimal
    Private mvarsendpostage As Decimal
    Private mvarsendadjustment As Decimal
    Private mvarsendamount As Decimal
    ''' <summary>
    ''' A Short flag. RecDate and the rec operator, supervisor, remark and node fields record the
    ''' same receipt stage.
    ''' </summary>
    Private mvarReceived As Short
    Private mvarRecDate As Object
    Private mvarrecsupervisor As Integer
    Private mvarrecoperator As Integer
    Private mvarrecremark As String
    Private mvarrecnode As Short
    ''' <summary>
    ''' The realise fields keep their own amount, date, operator, supervisor and node, separate from
    ''' the receive and purchase stages.
    ''' </summary>
    Private mvarrealised As Short
    Private mvarrealiseamount As Decimal
    Private mvarrealisedate As Object
    Private mvarRealiseOperator As Integer
    Private mvarrealisesupervisor As Integer
    Private mvarRealiseNode As Short
    '-----------------------------------
    Private mvarCancelSupervisor As Integer
    Private mvarCancelOperator As Integer
    Private mvarcancelnode As Short
    Private mvarCancelDate As Object
    ''' <summary>
    ''' A Short flag. The reason text for a return lives in mvarReturnReason, and its date is in
    ''' mvarreturndate further down.
    ''' </summary>
    Private mvarreturned As Short
    Private mvarReturnReason As String
    Private mvarVoucherNo As Integer
    ''' <summary>
    ''' mvarpurchased backs the ispurchased property; the property's name differs from the field's.
    ''' </summary>
    Private mvarpurchased As Short
    Private mvarpurchasedate As Object
    Private mvarpurchaseamount As Decimal
    Private mvarpurchaseoperator As Integer
    Private mvarpurchasesupervisor As Integer
    Private mvarpurchasenode As Short
    ''' <summary>
    ''' Days and maxdays are both Short. Nothing in this class compares them, so any relation
    ''' between them is left to the caller.
    ''' </summary>
    Private mvarDays As Short
    Private mvarmaxdays As Short
    ''' <summary>
    ''' mvarRate backs the Rate_Renamed property; use that name when setting or reading the rate.
    ''' </summary>
    Private mvarRate As Decimal
    Private mvaroverduerate As Decimal
    Private mvarTokenNo As String
    Private mvarinterest As Decimal
    ''' <summary>
    ''' Backs overedueinterest, spelled as it stands. The name must match exactly when binding or
    ''' assigning.
    ''' </summary>
    Private mvaroveredueinterest As Decimal
    ''' <summary>
    ''' The schedule alpha and schedule number are both strings, so a schedule number keeps any
    ''' leading zeros or letters.
    ''' </summary>
    Private mvarschedulealpha As String
    Private mvarschedulenumber As String
    Private mvarreminderdate As Object
    Private mvarreminderindicator As Short
    Private mvarremindercharges As Decimal
    Private mvarreminderoperator As Integer
    Private mvarremindersupervisor As Integer
    Private mvarremindernode As Short
    Private mvarcrintparty As Decimal
    Private mvarClearingtype As Short
    ''' <summary>
    ''' Five Short authorisation flags, one each for entry, purchase, receive, realise and cancel.
    ''' Each is set on its own, so one stage being authorised says nothing about another.
    ''' </summary>
    Private mvarEntryAuthorised As Short
    Private mvarpurchaseauthorised As Short
    Private mvarreceiveauthorised As Short
    Private mvarrealiseauthorise As Short
    Private mvarcancelauthorise As Short
    Private mvarBaseType As Short
    '-------------------*******26-8-2006************
    Private mvarreturndate As Object
    '******30-8-2006************
    Private mvarOrgDueDate As Object
    ''' <summary>
    ''' Short, so an extension is limited to 32767 days.
    ''' </summary>
    Private mvarExtendedDays As Short
    ''' <summary>
    ''' Short, unlike the Integer Operator_Renamed and Supervisor. An ID above 32767 cannot be
    ''' stored here, and assigning one throws OverflowException at the conversion.
    ''' </summary>
    Private mvarDueDtOperator As Short
    Private mvarDueDtSupervisor As Short
    Private mvarDueDtChangeDt As Object
    Private mvarDueDtChangeNode As Short
    Private mvarDueDtAuthoNode As Short
    Private mvarIsDueDtAuthorised As Short
    '******18-4-2011************
    Private mvarLastIntDate As Object
    Private mvarNextIntDate As Object
    Private mvarAppliedInterest As Object
    '******118-4-2011************
    Private mvarInterestPrd As Byte
    ''' <summary>
    ''' A Byte flag, exposed through IccReceived with Return-style accessors.
    ''' </summary>
    Private mvarIccReceived As Byte
    ''' <summary>
    ''' The Allow flags are Boolean and start False on a new instance, so every action reads as
    ''' disallowed until a caller sets it.
    ''' </summary>
    Private mvarAllowEdit As Boolean

    Private mvarAllowDelete As Boolean
    Private mvarAllowPurchase As Boolean
    Private mvarAllowPurchaseAuthorise As Boolean
    Private mvarAllowDispatch As Boolean
    Private mvarAllowReceipt As Boolean
    Private mvarAllowReceiptAutho As Boolean
    ''' <summary>
    ''' The commission and postage patterns are Integer codes. Their sub-patterns are strings,
    ''' declared near the end of the class.
    ''' </summary>
    Private mvarCommissionPattern As Integer
    Private mvarPostagePattern As Integer
    ''' <summary>
    ''' A Byte flag paired with a Double amount below. The amount is Double rather than Decimal, so
    ''' it does not keep decimal fractions exactly.
    ''' </summary>
    Private mvarIsReserveForNxtYear As Byte
    Private mvarIntReserveForNxtYear As Double
    Private mvarNoOfDays As Integer

    ''' <summary>
    ''' A DataTable and a DataRow held on the instance. Both start as Nothing, and whatever assigns
    ''' them leaves them in place for later calls on the same object.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    ''' <summary>
    ''' Records are split on a pipe and fields within a record on a caret. For example, "A^B|C^D" is
    ''' two records of two fields each. Text containing either character would split in the wrong
    ''' place.
    ''' </summary>
    Private Const vcRECORDDELIMITER As String = "|"
    Private Const vcFIELDDELIMITER As String = "^"

    ''' <summary>
    ''' An enum field starts at its zero value until OperationType is assigned.
    ''' </summary>
    Private vOperationType As Solroza.Banking.CBS.Enums.EnumClass.EnOCCOperationType

    ''' <summary>
    ''' In a non-leap year, 180 days before 30 June is 1 January, which shows how close the count
    ''' comes to six months.
    ''' </summary>
    Private Const vcMAXALLOWEDBACKDAYS As Short = 180 ''Allowed approx 6 months

    ''' <summary>
    ''' Equal to 1, the same number as vcSTATUSENTRYAUTHORISE. The number alone cannot tell a flag
    ''' from a status, so compare each value with the constant meant for it.
    ''' </summary>
    Private Const vcYesFlag As Short = 1
    ''' <summary>
    ''' Twelve status codes run from 0 to 11, one value per name with no gaps. A range test such as
    ''' Status &gt;= vcSTATUSRECIEVED (4) also matches cancel, reject, return and dispatch, which
    ''' are 8 to 11.
    ''' </summary>
    Private Const vcStatusEntry As Short = 0
    Private Const vcSTATUSENTRYAUTHORISE As Short = 1
    Private Const vcSTATUSPURCHASE As Short = 2
    Private Const vcSTATUSPURCHASEAUTHORISE As Short = 3
    Private Const vcSTATUSRECIEVED As Short = 4
    Private Const vcSTATUSRECEIVEAUTHORISE As Short = 5
    Private Const vcStatusRealized As Short = 6
    Private Const vcSTATUSREALISEAUTHORISE As Short = 7
    Private Const vcStatusCancel As Short = 8
    Private Const vcSTATUSREJECT As Short = 9
    Private Const vcSTATUSRETURN As Short = 10
    ''' <summary>
    ''' Dispatch takes the highest code, 11, so numeric order here does not follow the order in
    ''' which the fields are declared above.
    ''' </summary>
    Private Const vcSTATUSDISPATCH As Short = 11

    ''' <summary>
    ''' Long constants, but both are below Integer.MaxValue (2147483647). Passing either through
    ''' sendbankcode's CInt keeps the value exact, e.g. 999999 stays 999999.
    ''' </summary>
    Private Const vcOwnBank As Long = 999998
    Private Const vcOtherBank As Long = 999999


#Region "Error Handling Code, To be included in Every Function..."
    ''' <summary>
    ''' Starts as Nothing and stays so until something assigns ErrorStr.
    ''' </summary>
    Private mvarErrorStr As String
    Public Property ErrorStr() As String
        Get
            'The ErrorStr Property Retrieves the Mistake Occurred At the Component
            ErrorStr = mvarErrorStr
        End Get
        Set(ByVal Value As String)
            ' Stored as given, with no trimming or appending, so each assignment replaces the
            ' previous text.
            mvarErrorStr = Value
        End Set
    End Property

#End Region
#Region "Generic Properties Exposed to the UI Or to the Other Classes.."
    ''' <summary>
    ''' Without an access modifier, a Visual Basic property in a class is Public.
    ''' </summary>
    Property OperationType() As EnOCCOperationType
        Get
            OperationType = vOperationType
        End Get
        Set(ByVal Value As EnOCCOperationType)
            vOperationType = Value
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

    ''' <summary>
    ''' Reads and writes mvarType; no field named after BillCtrlType exists.
    ''' </summary>
    Public Property BillCtrlType() As Short
        Get
            BillCtrlType = mvarType
        End Get
        Set(ByVal Value As Short)
            mvarType = Value
        End Set
    End Property

    Public Property OCCYear() As Short
        Get
            OCCYear = mvarYear
        End Get
        Set(ByVal Value As Short)
            mvarYear = Value
        End Set
    End Property


    Public Property Number() As Integer
        Get
            Number = mvarNumber
        End Get
        Set(ByVal Value As Integer)
            mvarNumber = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns the stored Object as is, so the caller receives whatever type was assigned.
    ''' </summary>
    Public Property occdate() As Object
        Get
            occdate = mvaroccdate
        End Get
        Set(ByVal Value As Object)
            mvaroccdate = Value
        End Set
    End Property


    Public Property Indicator() As Short
        Get
            Indicator = mvarIndicator
        End Get
        Set(ByVal Value As Short)
            mvarIndicator = Value
        End Set
    End Property


    ''' <summary>
    ''' No check against the status constants, so an unknown value such as 42 is stored and returned
    ''' unchanged.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property


    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property


    Public Property draweebank() As String
        Get
            draweebank = mvardraweebank
        End Get
        Set(ByVal Value As String)
            mvardraweebank = Value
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


    Public Property draweebranch() As String
        Get
            draweebranch = mvardraweebranch
        End Get
        Set(ByVal Value As String)
            mvardraweebranch = Value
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


    Public Property bywhom() As String
        Get
            bywhom = mvarbywhom
        End Get
        Set(ByVal Value As String)
            mvarbywhom = Value
        End Set
    End Property


    Public Property sendtoselfbranch() As Short
        Get
            sendtoselfbranch = mvarsendtoselfbranch
        End Get
        Set(ByVal Value As Short)
            mvarsendtoselfbranch = Value
        End Set
    End Property


    ''' <summary>
    ''' Get widens the Integer field to Long with no loss. Set narrows through CInt, which throws
    ''' OverflowException above Integer.MaxValue, e.g. for 3000000000.
    ''' </summary>
    Public Property sendbankcode() As Long
        Get
            sendbankcode = mvarsendbankcode
        End Get
        Set(ByVal Value As Long)
            ' CInt on a Long does no rounding; it either keeps the exact value or throws.
            mvarsendbankcode = CInt(Value)
        End Set
    End Property


    Public Property sendbranchcode() As Integer
        Get
            sendbranchcode = mvarsendbranchcode
        End Get
        Set(ByVal Value As Integer)
            mvarsendbranchcode = Value
        End Set
    End Property


    Public Property abankcode() As Short
        Get
            abankcode = mvarabankcode
        End Get
        Set(ByVal Value As Short)
            mvarabankcode = Value
        End Set
    End Property


    Public Property sendbankname() As String
        Get
            sendbankname = mvarsendbankname
        End Get
        Set(ByVal Value As String)
            mvarsendbankname = Value
        End Set
    End Property


    Public Property sendbranchname() As String
        Get
            sendbranchname = mvarsendbranchname
        End Get
        Set(ByVal Value As String)
            mvarsendbranchname = Value
        End Set
    End Property

    Public Property sendaddress1() As String
        Get
            sendaddress1 = mvarsendaddress1
        End Get
        Set(ByVal Value As String)
            mvarsendaddress1 = Value
        End Set
    End Property


    Public Property sendaddress2() As String
        Get
            sendaddress2 = mvarsendaddress2
        End Get
        Set(ByVal Value As String)
            mvarsendaddress2 = Value
        End Set
    End Property


    Public Property sendaddress3() As String
        Get
            sendaddress3 = mvarsendaddress3
        End Get
        Set(ByVal Value As String)
            mvarsendaddress3 = Value
        End Set
    End Property


    Public Property sendcity() As String
        Get
            sendcity = mvarsendcity
        End Get
        Set(ByVal Value As String)
            mvarsendcity = Value
        End Set
    End Property


    ''' <summary>
    ''' Being Integer, the value reads back without leading zeros: setting 12345 and setting the
    ''' number parsed from "012345" give the same result.
    ''' </summary>
    Public Property sendpin() As Integer
        Get
            sendpin = mvarsendpin
        End Get
        Set(ByVal Value As Integer)
            mvarsendpin = Value
        End Set
    End Property


    Public Property chqddind() As Short
        Get
            chqddind = mvarchqddind
        End Get
        Set(ByVal Value As Short)
            mvarchqddind = Value
        End Set
    End Property


    Public Property chqddno() As String
        Get
            chqddno = mvarchqddno
        End Get
        Set(ByVal Value As String)
            mvarchqddno = Value
        End Set
    End Property


    Public Property chqdddate() As Object
        Get
            chqdddate = mvarchqdddate
        End Get
        Set(ByVal Value As Object)
            mvarchqdddate = Value
        End Set
    End Property


    Public Property Commission() As Decimal
        Get
            Commission = mvarCommission
        End Get
        Set(ByVal Value As Decimal)
            mvarCommission = Value
        End Set
    End Property


    Public Property Postage() As Decimal
        Get
            Postage = mvarPostage
        End Get
        Set(ByVal Value As Decimal)
            mvarPostage = Value
        End Set
    End Property

    Public Property adjustmentamt() As Decimal
        Get
            adjustmentamt = mvaradjustmentamt
        End Get
        Set(ByVal Value As Decimal)
            mvaradjustmentamt = Value
        End Set
    End Property


    ''' <summary>
    ''' The amount is stored exactly as set. No sum of commission, postage and adjustment is
    ''' computed here.
    ''' </summary>
    Public Property occamount() As Decimal
        Get
            occamount = mvaroccamount
        End Get
        Set(ByVal Value As Decimal)
            mvaroccamount = Value
        End Set
    End Property


    Public Property drawername() As String
        Get
            drawername = mvardrawername
        End Get
        Set(ByVal Value As String)
            mvardrawername = Value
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
    ''' Reads and writes mvarOperator. Use Operator_Renamed when setting or reading the operator ID.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property


    Public Property Remark() As String
        Get
            Remark = mvarRemark
        End Get
        Set(ByVal Value As String)
            mvarRemark = Value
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


    Public Property yourref() As String
        Get
            yourref = mvaryourref
        End Get
        Set(ByVal Value As String)
            mvaryourref = Value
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


    Public Property despatched() As Short
        Get
            despatched = mvardespatched
        End Get
        Set(ByVal Value As Short)
            mvardespatched = Value
        End Set
    End Property


    Public Property despatchdate() As Object
        Get
            despatchdate = mvardespatchdate
        End Get
        Set(ByVal Value As Object)
            mvardespatchdate = Value
        End Set
    End Property


    Public Property despatchoperator() As Integer
        Get
            despatchoperator = mvardespatchoperator
        End Get
        Set(ByVal Value As Integer)
            mvardespatchoperator = Value
        End Set
    End Property


    Public Property despatchsupervisor() As Integer
        Get
            despatchsupervisor = mvardespatchsupervisor
        End Get
        Set(ByVal Value As Integer)
            mvardespatchsupervisor = Value
        End Set
    End Property


    Public Property despatchnode() As Short
        Get
            despatchnode = mvardespatchnode
        End Get
        Set(ByVal Value As Short)
            mvardespatchnode = Value
        End Set
    End Property


    Public Property recfrombank() As Short
        Get
            recfrombank = mvarrecfrombank
        End Get
        Set(ByVal Value As Short)
            mvarrecfrombank = Value
        End Set
    End Property


    Public Property recfrombranch() As String
        Get
            recfrombranch = mvarrecfrombranch
        End Get
        Set(ByVal Value As String)
            mvarrecfrombranch = Value
        End Set
    End Property


    Public Property recchqddind() As Short
        Get
            recchqddind = mvarrecchqddind
        End Get
        Set(ByVal Value As Short)
            mvarrecchqddind = Value
        End Set
    End Property


    Public Property recchqddno() As String
        Get
            recchqddno = mvarrecchqddno
        End Get
        Set(ByVal Value As String)
            mvarrecchqddno = Value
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


    Public Property sendcommission() As Decimal
        Get
            sendcommission = mvarsendcommission
        End Get
        Set(ByVal Value As Decimal)
            mvarsendcommission = Value
        End Set
    End Property


    Public Property sendpostage() As Decimal
        Get
            sendpostage = mvarsendpostage
        End Get
        Set(ByVal Value As Decimal)
            mvarsendpostage = Value
        End Set
    End Property

    Public Property sendadjustment() As Decimal
        Get
            sendadjustment = mvarsendadjustment
        End Get
        Set(ByVal Value As Decimal)
            mvarsendadjustment = Value
        End Set
    End Property


    Public Property sendamount() As Decimal
        Get
            sendamount = mvarsendamount
        End Get
        Set(ByVal Value As Decimal)
            mvarsendamount = Value
        End Set
    End Property


    ''' <summary>
    ''' A Short flag set as given. It is not tied to Status, so a caller can set one without the
    ''' other.
    ''' </summary>
    Public Property Received() As Short
        Get
            Received = mvarReceived
        End Get
        Set(ByVal Value As Short)
            mvarReceived = Value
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


    Public Property recsupervisor() As Integer
        Get
            recsupervisor = mvarrecsupervisor
        End Get
        Set(ByVal Value As Integer)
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


    Public Property recnode() As Short
        Get
            recnode = mvarrecnode
        End Get
        Set(ByVal Value As Short)
            mvarrecnode = Value
        End Set
    End Property


    Public Property realised() As Short
        Get
            realised = mvarrealised
        End Get
        Set(ByVal Value As Short)
            mvarrealised = Value
        End Set
    End Property


    Public Property realiseamount() As Decimal
        Get
            realiseamount = mvarrealiseamount
        End Get
        Set(ByVal Value As Decimal)
            mvarrealiseamount = Value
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

    Public Property RealiseOperator() As Integer
        Get
            RealiseOperator = mvarRealiseOperator
        End Get
        Set(ByVal Value As Integer)
            mvarRealiseOperator = Value
        End Set
    End Property


    Public Property realisesupervisor() As Integer
        Get
            realisesupervisor = mvarrealisesupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarrealisesupervisor = Value
        End Set
    End Property

    Public Property RealiseNode() As Short
        Get
            RealiseNode = mvarRealiseNode
        End Get
        Set(ByVal Value As Short)
            mvarRealiseNode = Value
        End Set
    End Property

    '-------------------------------------
    Public Property CancelSupervisor() As Integer
        Get
            CancelSupervisor = mvarCancelSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarCancelSupervisor = Value
        End Set
    End Property
    Public Property CancelOperator() As Integer
        Get
            CancelOperator = mvarCancelOperator
        End Get
        Set(ByVal Value As Integer)
            mvarCancelOperator = Value
        End Set
    End Property


    Public Property cancelnode() As Short
        Get
            cancelnode = mvarcancelnode
        End Get
        Set(ByVal Value As Short)
            mvarcancelnode = Value
        End Set
    End Property


    Public Property CancelDate() As Object
        Get
            CancelDate = mvarCancelDate
        End Get
        Set(ByVal Value As Object)
            mvarCancelDate = Value
        End Set
    End Property

    Public Property returned() As Short
        Get
            returned = mvarreturned
        End Get
        Set(ByVal Value As Short)
            mvarreturned = Value
        End Set
    End Property


    Public Property ReturnReason() As String
        Get
            ReturnReason = mvarReturnReason
        End Get
        Set(ByVal Value As String)
            mvarReturnReason = Value
        End Set
    End Property


    Public Property VoucherNo() As Integer
        Get
            VoucherNo = mvarVoucherNo
        End Get
        Set(ByVal Value As Integer)
            mvarVoucherNo = Value
        End Set
    End Property


    ''' <summary>
    ''' Reads and writes mvarpurchased.
    ''' </summary>
    Public Property ispurchased() As Short
        Get
            ispurchased = mvarpurchased
        End Get
        Set(ByVal Value As Short)
            mvarpurchased = Value
        End Set
    End Property


    Public Property purchasedate() As Object
        Get
            purchasedate = mvarpurchasedate
        End Get
        Set(ByVal Value As Object)
            mvarpurchasedate = Value
        End Set
    End Property

    Public Property purchaseamount() As Decimal
        Get
            purchaseamount = mvarpurchaseamount
        End Get
        Set(ByVal Value As Decimal)
            mvarpurchaseamount = Value
        End Set
    End Property


    Public Property purchaseoperator() As Integer
        Get
            purchaseoperator = mvarpurchaseoperator
        End Get
        Set(ByVal Value As Integer)
            mvarpurchaseoperator = Value
        End Set
    End Property


    Public Property purchasesupervisor() As Integer
        Get
            purchasesupervisor = mvarpurchasesupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarpurchasesupervisor = Value
        End Set
    End Property


    Public Property purchasenode() As Short
        Get
            purchasenode = mvarpurchasenode
        End Get
        Set(ByVal Value As Short)
            mvarpurchasenode = Value
        End Set
    End Property


    Public Property Days() As Short
        Get
            Days = mvarDays
        End Get
        Set(ByVal Value As Short)
            mvarDays = Value
        End Set
    End Property


    Public Property maxdays() As Short
        Get
            maxdays = mvarmaxdays
        End Get
        Set(ByVal Value As Short)
            mvarmaxdays = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes mvarRate as a Decimal.
    ''' </summary>
    Public Property Rate_Renamed() As Decimal
        Get
            Rate_Renamed = mvarRate
        End Get
        Set(ByVal Value As Decimal)
            mvarRate = Value
        End Set
    End Property


    Public Property overduerate() As Decimal
        Get
            overduerate = mvaroverduerate
        End Get
        Set(ByVal Value As Decimal)
            mvaroverduerate = Value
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


    Public Property interest() As Decimal
        Get
            interest = mvarinterest
        End Get
        Set(ByVal Value As Decimal)
            mvarinterest = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns mvaroveredueinterest. The property's name must be used exactly as spelled.
    ''' </summary>
    Public Property overedueinterest() As Decimal
        Get
            overedueinterest = mvaroveredueinterest
        End Get
        Set(ByVal Value As Decimal)
            mvaroveredueinterest = Value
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


    Public Property reminderdate() As Object
        Get
            reminderdate = mvarreminderdate
        End Get
        Set(ByVal Value As Object)
            mvarreminderdate = Value
        End Set
    End Property


    Public Property reminderindicator() As Short
        Get
            reminderindicator = mvarreminderindicator
        End Get
        Set(ByVal Value As Short)
            mvarreminderindicator = Value
        End Set
    End Property


    Public Property remindercharges() As Decimal
        Get
            remindercharges = mvarremindercharges
        End Get
        Set(ByVal Value As Decimal)
            mvarremindercharges = Value
        End Set
    End Property


    Public Property reminderoperator() As Integer
        Get
            reminderoperator = mvarreminderoperator
        End Get
        Set(ByVal Value As Integer)
            mvarreminderoperator = Value
        End Set
    End Property


    Public Property remindersupervisor() As Integer
        Get
            remindersupervisor = mvarremindersupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarremindersupervisor = Value
        End Set
    End Property


    Public Property remindernode() As Short
        Get
            remindernode = mvarremindernode
        End Get
        Set(ByVal Value As Short)
            mvarremindernode = Value
        End Set
    End Property

    Public Property crintparty() As Decimal
        Get
            crintparty = mvarcrintparty
        End Get
        Set(ByVal Value As Decimal)
            mvarcrintparty = Value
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


    Public Property EntryAuthorised() As Short
        Get
            EntryAuthorised = mvarEntryAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarEntryAuthorised = Value
        End Set
    End Property


    Public Property purchaseauthorised() As Short
        Get
            purchaseauthorised = mvarpurchaseauthorised
        End Get
        Set(ByVal Value As Short)
            mvarpurchaseauthorised = Value
        End Set
    End Property


    Public Property receiveauthorised() As Short
        Get
            receiveauthorised = mvarreceiveauthorised
        End Get
        Set(ByVal Value As Short)
            mvarreceiveauthorised = Value
        End Set
    End Property

    Public Property realiseauthorise() As Short
        Get
            realiseauthorise = mvarrealiseauthorise
        End Get
        Set(ByVal Value As Short)
            mvarrealiseauthorise = Value
        End Set
    End Property


    Public Property cancelauthorise() As Short
        Get
            cancelauthorise = mvarcancelauthorise
        End Get
        Set(ByVal Value As Short)
            mvarcancelauthorise = Value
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

    ''' <summary>
    ''' Like the other dates, stored as Object with no conversion.
    ''' </summary>
    Public Property ReturnDate() As Object
        Get
            ReturnDate = mvarreturndate
        End Get
        Set(ByVal Value As Object)
            mvarreturndate = Value
        End Set
    End Property

    Public Property CommissionPattern() As Integer
        Get
            CommissionPattern = mvarCommissionPattern
        End Get
        Set(ByVal Value As Integer)
            mvarCommissionPattern = Value
        End Set
    End Property

    Public Property PostagePattern() As Integer
        Get
            PostagePattern = mvarPostagePattern
        End Get
        Set(ByVal Value As Integer)
            mvarPostagePattern = Value
        End Set
    End Property

    ''' <summary>
    ''' Without a modifier this property is Public, as are the other DueDt properties below.
    ''' </summary>
    Property OrgDueDate() As Object
        Get
            OrgDueDate = mvarOrgDueDate
        End Get
        Set(ByVal Value As Object)
            mvarOrgDueDate = Value
        End Set
    End Property


    Property ExtendedDays() As Short
        Get
            ExtendedDays = mvarExtendedDays
        End Get
        Set(ByVal Value As Short)
            mvarExtendedDays = Value
        End Set
    End Property


    ''' <summary>
    ''' Takes a Short, so an Integer operator ID above 32767 overflows when assigned here.
    ''' </summary>
    Property DueDtOperator() As Short
        Get
            DueDtOperator = mvarDueDtOperator
        End Get
        Set(ByVal Value As Short)
            mvarDueDtOperator = Value
        End Set
    End Property

    Property IsDueDtAuthorised() As Short
        Get
            IsDueDtAuthorised = mvarIsDueDtAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarIsDueDtAuthorised = Value
        End Set
    End Property

    Property DueDtSupervisor() As Short
        Get
            DueDtSupervisor = mvarDueDtSupervisor
        End Get
        Set(ByVal Value As Short)
            mvarDueDtSupervisor = Value
        End Set
    End Property


    Property DueDtChangeDt() As Object
        Get
            DueDtChangeDt = mvarDueDtChangeDt
        End Get
        Set(ByVal Value As Object)
            mvarDueDtChangeDt = Value
        End Set
    End Property


    Property DueDtChangeNode() As Short
        Get
            DueDtChangeNode = mvarDueDtChangeNode
        End Get
        Set(ByVal Value As Short)
            mvarDueDtChangeNode = Value
        End Set
    End Property


    Property DueDtAuthoNode() As Short
        Get
            DueDtAuthoNode = mvarDueDtAuthoNode
        End Get
        Set(ByVal Value As Short)
            mvarDueDtAuthoNode = Value
        End Set
    End Property


    Public Property LastIntDate() As Object
        Get
            LastIntDate = mvarLastIntDate
        End Get
        Set(ByVal Value As Object)
            mvarLastIntDate = Value
        End Set
    End Property

    Public Property NextIntDate() As Object
        Get
            NextIntDate = mvarNextIntDate
        End Get
        Set(ByVal Value As Object)
            mvarNextIntDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Declared Object, so an interest amount set here may come back as any type the caller used.
    ''' </summary>
    Public Property AppliedInterest() As Object
        Get
            AppliedInterest = mvarAppliedInterest
        End Get
        Set(ByVal Value As Object)
            mvarAppliedInterest = Value
        End Set
    End Property

    ''' <summary>
    ''' Declared Object but stored as Byte. Set uses CByte, which accepts numbers or numeric strings
    ''' and rounds fractions to the nearest integer, ties to even (2.5 gives 2, 3.5 gives 4). It
    ''' turns Nothing into 0 and throws for values outside 0 to 255 or for non-numeric text. Get
    ''' returns the Byte boxed as an Object.
    ''' </summary>
    Public Property InterestPrd() As Object
        Get
            InterestPrd = mvarInterestPrd
        End Get
        Set(ByVal Value As Object)
            mvarInterestPrd = CByte(Value)
        End Set
    End Property

    ''' <summary>
    ''' Uses Return in the getter, which has the same effect as assigning to the property name.
    ''' </summary>
    Public Property IccReceived() As Byte
        Get
            Return mvarIccReceived
        End Get
        Set(ByVal value As Byte)
            mvarIccReceived = value
        End Set
    End Property

    ''' <summary>
    ''' Starts False; see the Allow fields above.
    ''' </summary>
    Public Property AllowEdit() As Boolean
        Get
            AllowEdit = mvarAllowEdit
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowEdit = Value
        End Set
    End Property

    Public Property AllowReceipt() As Boolean
        Get
            AllowReceipt = mvarAllowReceipt
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowReceipt = Value
        End Set
    End Property

    Public Property AllowReceiptAutho() As Boolean
        Get
            AllowReceiptAutho = mvarAllowReceiptAutho
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowReceiptAutho = Value
        End Set
    End Property

    Public Property AllowDelete() As Boolean
        Get
            AllowDelete = mvarAllowDelete
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowDelete = Value
        End Set
    End Property

    Public Property AllowDispatch() As Boolean
        Get
            AllowDispatch = mvarAllowDispatch
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowDispatch = Value
        End Set
    End Property

    Public Property AllowPurchase() As Boolean
        Get
            AllowPurchase = mvarAllowPurchase
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowPurchase = Value
        End Set
    End Property

    Public Property AllowPurchaseAuthorise() As Boolean
        Get
            AllowPurchaseAuthorise = mvarAllowPurchaseAuthorise
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowPurchaseAuthorise = Value
        End Set
    End Property

    'Reserve Interest
    Public Property IsReserveForNxtYear() As Byte
        Get
            IsReserveForNxtYear = mvarIsReserveForNxtYear
        End Get
        Set(ByVal Value As Byte)
            mvarIsReserveForNxtYear = Value
        End Set
    End Property

    ''' <summary>
    ''' A Double, unlike the Decimal interest fields, so values such as 0.1 are held approximately.
    ''' </summary>
    Public Property IntReserveForNxtYear() As Double
        Get
            IntReserveForNxtYear = mvarIntReserveForNxtYear
        End Get
        Set(ByVal Value As Double)
            mvarIntReserveForNxtYear = Value
        End Set
    End Property


    ''' <summary>
    ''' Set appends "" so that Nothing becomes an empty string before Trim, and "  P2 " is stored as
    ''' "P2". Get returns Nothing until the first assignment.
    ''' </summary>
    Public Property PostageSubPattern() As String
        Get
            PostageSubPattern = mvarPostageSubPattern
        End Get
        Set(ByVal Value As String)
            ' Concatenating with "" before calling Trim avoids calling a method on Nothing.
            mvarPostageSubPattern = (Value & "").Trim()
        End Set
    End Property

    ''' <summary>
    ''' Works like PostageSubPattern: Nothing becomes "", and surrounding spaces are removed on
    ''' assignment.
    ''' </summary>
    Public Property CommSubPattern() As String
        Get
            CommSubPattern = mvarCommSubPattern
        End Get
        Set(ByVal Value As String)
            mvarCommSubPattern = (Value & "").Trim()
        End Set
    End Property

    Public Property NoOfDays() As Integer
        Get
            NoOfDays = mvarNoOfDays
        End Get
        Set(ByVal Value As Integer)
            mvarNoOfDays = Value
        End Set
    End Property

    ''' <summary>
    ''' These backing fields are declared here, between properties, and they start at zero or
    ''' Nothing.
    ''' </summary>
    Private mvarPurchaseCharge As Decimal
    Private mvarPurchaseChargePattern As Integer
    ''' <summary>
    ''' An Integer, unlike the trimmed String sub-patterns for postage and commission.
    ''' </summary>
    Private mvarPurchaseChargeSubPattern As Integer
    ''' <summary>
    ''' The voucher info strings are stored exactly as given, including Nothing or surrounding
    ''' spaces.
    ''' </summary>
    Private mvarSTCommissionVoucherInfo As String
    Private mvarSTPostageVoucherInfo As String

    Public Property PurchaseCharge() As Decimal
        Get
            PurchaseCharge = mvarPurchaseCharge
        End Get
        Set(ByVal Value As Decimal)
            mvarPurchaseCharge = Value
        End Set
    End Property

    Public Property PurchaseChargePattern() As Integer
        Get
            PurchaseChargePattern = mvarPurchaseChargePattern
        End Get
        Set(ByVal Value As Integer)
            mvarPurchaseChargePattern = Value
        End Set
    End Property
    Public Property PurchaseChargeSubPattern() As Integer
        Get
            PurchaseChargeSubPattern = mvarPurchaseChargeSubPattern
        End Get
        Set(ByVal Value As Integer)
            mvarPurchaseChargeSubPattern = Value
        End Set
    End Property

    Public Property STCommissionVoucherInfo() As String
        Get
            STCommissionVoucherInfo = mvarSTCommissionVoucherInfo
        End Get
        Set(ByVal Value As String)
            mvarSTCommissionVoucherInfo = Value
        End Set
    End Property
    Public Property STPostageVoucherInfo() As String
        Get
            STPostageVoucherInfo = mvarSTPostageVoucherInfo
        End Get
        Set(ByVal Value As String)
            mvarSTPostageVoucherInfo = Value
        End Set

    End Property

    Private mvarSTPurchaseVoucherInfo As String
    Public Property STPurchaseVoucherInfo() As String
        Get
            STPurchaseVoucherInfo = mvarSTPurchaseVoucherInfo
        End Get
        Set(ByVal Value As String)
            mvarSTPurchaseVoucherInfo = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept separate from mvarCommission, so a calculated commission and an entered one can be held
    ''' side by side without one overwriting the other.
    ''' </summary>
    Private mvarSysCalcCommission As Decimal

    Public Property SysCalcCommission() As Decimal
        Get
            Return mvarSysCalcCommission
        End Get
        Set(ByVal value As Decimal)
            mvarSysCalcCommission = value
        End Set
    End Property

    ''' <summary>
    ''' Separate from mvarPostage in the same way.
    ''' </summary>
    Private mvarSysCalcPostage As Decimal
    Public Property SysCalcPostage() As Decimal
        Get
            Return mvarSysCalcPostage
        End Get
        Set(ByVal value As Decimal)
            mvarSysCalcPostage = value
        End Set
    End Property
    ''' <summary>
    ''' Separate from mvarPurchaseCharge in the same way.
    ''' </summary>
    Private mvarSysCalcPurchaseCharge As Decimal
    Public Property SysCalcPurchaseCharge() As Decimal
        Get
            Return mvarSysCalcPurchaseCharge
        End Get
        Set(ByVal value As Decimal)
            mvarSysCalcPurchaseCharge = value
        End Set
    End Property
    ''' <summary>
    ''' Separate from ReturnReason, so cancel text and return text never overwrite each other.
    ''' </summary>
    Private mvarCancelReason As String
    Public Property CancelReason() As String
        Get
            Return mvarCancelReason
        End Get
        Set(ByVal value As String)
            mvarCancelReason = value
        End Set
    End Property
#End Region

#Region " Class Objects"
    'Banking classes
    ''' <summary>
    ''' These fields back PostageSubPattern and CommSubPattern above. Visual Basic allows a field to
    ''' be declared after the property that uses it.
    ''' </summary>
    Private mvarPostageSubPattern As String
    Private mvarCommSubPattern As String
    ''' <summary>
    ''' Public fields rather than properties, read and written directly with no trimming or
    ''' conversion. They start as Nothing.
    ''' </summary>
    Public CalcServiceTaxVoucherInfoEx As String
    Public CalcServiceTaxVoucherInfoPost As String
#End Region ' These are to be used for creation of the branches objects.. 

End Class
