Option Strict Off
Option Explicit On

Imports System.Configuration
Imports iCBSBusiness.Utility
Imports Solroza.Banking.CBS.DataObjects
Imports Solroza.Banking.CBS.Enums

Partial Public Class bobc

    Inherits BusinessCommon

    ''' <summary>
    ''' The string repeats the namespace and class name by hand. Renaming either one does not
    ''' update it.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bobc"

    ' type of local variable to hold property value
    Private mvarBranchCode As Integer
    Private mvarType As Integer
    Private mvarYear As Short
    Private mvarNumber As Integer
    Private mvarOBCdate As Object
    Private mvarStatus As Short
    Private mvarIndicator As Short
    Private mvarbywhom As String
    Private mvarAcType As Integer
    Private mvarAcno As Double
    Private mvarbillnumber As String
    Private mvarBillDate As Object
    Private mvarlrnumber As String
    Private mvarlrdate As Object
    Private mvargoodsdetail As String
    Private mvargoodsvalue As Decimal
    Private mvarhundi As String
    Private mvarhundidate As Object
    Private mvaractname As String
    Private mvaractaddress1 As String
    Private mvaractaddress2 As String
    Private mvaractaddress3 As String
    Private mvaractcity As String
    Private mvarsendtoselfbranch As Short
    Private mvarsendbankcode As Integer
    Private mvarsendbranchcode As Integer
    Private mvarsendbank As String
    Private mvarsendbranch As String
    Private mvarsendname As String
    Private mvarsendaddress1 As String
    Private mvarsendaddress2 As String
    Private mvarsendaddress3 As String
    Private mvarsendcity As String
    Private mvarsendpincode As Integer
    Private mvarsbassbank As Short
    Private mvarwhopay As String
    Private mvartransportcode As Integer
    Private mvartransportname As String
    Private mvarbillremark As String
    Private mvarduedays As Short
    Private mvarduedaysfrom As Short
    Private mvarDueDate As Object
    Private mvarRate As Decimal
    Private mvarpenelrate As Decimal
    Private mvarbillamount As Decimal
    Private mvarnegotiablecharges As Decimal
    Private mvarCommission As Decimal
    Private mvarPostage As Decimal
    Private mvarCommissionPattern As Integer
    Private mvarPostagePattern As Integer
    Private mvarinterestdue As Decimal
    Private mvaroverdueintrate As Decimal
    Private mvaroverdueinterest As Decimal
    Private mvaradjustment As Decimal
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarnodenumber As Short
    Private mvarisdiscounted As Short
    Private mvarsanctionedamount As Decimal
    Private mvarMarginPercentage As Decimal
    Private mvarmarginamount As Decimal
    'local variable to hold property value
    Private mvardiscountamount As Decimal
    'local variable to hold property value
    Private mvardiscountdate As Object
    'local variable to hold property value
    Private mvardiscountremark As String
    'local variable to hold property value
    Private mvardiscountoperator As Integer
    'local variable to hold property value
    Private mvardiscountsupervisor As Integer
    'local variable to hold property value
    Private mvardiscountnode As Short
    'local variable to hold property value
    Private mvarisdespatched As Short
    'local variable to hold property value
    Private mvardespatchdate As Object
    'local variable to hold property value
    Private mvardespatchremark As String
    'local variable to hold property value
    Private mvardespatchoperator As Integer
    'local variable to hold property value
    Private mvardespatchsupervisor As Integer
    'local variable to hold property value
    Private mvardespatchnode As Short
    'local variable to hold property value
    Private mvarrecbank As Short
    'local variable to hold property value
    Private mvarrecbranch As String
    'local variable to hold property value
    Private mvarchqddindicator As Short
    'local variable to hold property value
    Private mvarchqddno As String
    'local variable to hold property value
    Private mvarchqdddate As Object
    'local variable to hold property value
    Private mvarisreceived As Short
    'local variable to hold property value
    Private mvarrecamount As Decimal
    'local variable to hold property value
    Private mvarreccommission As Decimal
    'local variable to hold property value
    Private mvarrecpostage As Decimal
    'local variable to hold property value
    Private mvarrebateamount As Decimal
    'local variable to hold property value
    Private mvarrecadjustment As Decimal
    'local variable to hold property value
    Private mvarRecDate As Object
    'local variable to hold property value
    Private mvarrecremark As String
    'local variable to hold property value
    Private mvarrecoperator As Integer
    'local variable to hold property value
    Private mvarrecsupervisor As Integer
    'local variable to hold property value
    Private mvarrecnode As Short
    'local variable to hold property value
    Private mvarisrealised As Short
    'local variable to hold property value
    Private mvarrealiseamount As Decimal
    'local variable to hold property value
    Private mvarrealisedate As Object
    'local variable to hold property value
    Private mvarRealiseOperator As Integer
    'local variable to hold property value
    Private mvarrealisesupervisor As Integer
    'local variable to hold property value
    Private mvarRealiseNode As Short
    'local variable to hold property value
    Private mvarispurchased As Short
    'local variable to hold property value
    Private mvarchargesfrompayee As Short
    Private mvarpurchaseamount As Decimal
    Private mvarpurchasedate As Object
    Private mvarpurchasedays As Short
    Private mvarpurchaseremark As String
    Private mvarInterestRate As Short
    Private mvarInterestAmount As Decimal
    Private mvarpurchaseoperator As Integer
    Private mvarpurchasesupervisor As Integer
    Private mvarpurchasenode As Short
    Private mvarisreturned As Short
    Private mvarReturnReason As String
    Private mvarCancelOperator As Integer
    Private mvarCancelSupervisor As Integer
    Private mvarcancelnode As Short
    Private mvarCancelDate As Object
    Private mvaryourreference As String
    Private mvarVoucherNo As Integer
    Private mvardind As Short
    Private mvarschedulealpha As String
    Private mvarschedulenumber As Integer
    Private mvarodid As Short
    Private mvarreminderdate As Object
    Private mvarreminderindicator As Short
    Private mvarremindercharges As Decimal
    Private mvarreminderoperator As Integer
    Private mvarremindersupervisor As Integer
    Private mvarremindernode As Short
    Private mvarinterestentry As Short
    Private mvarisoverdue As Short
    Private mvaroverduedate As Object
    Private mvarEntryAuthorised As Short
    Private mvarpurchaseauthorised As Short
    Private mvardiscountauthorised As Short
    Private mvarreceiveauthorised As Short
    Private mvarrealiseauthorise As Short
    Private mvarcancelauthorise As Short

    Private mvarBaseType As Integer
    Private mvarreturndate As Object
    Private mvarOrgDueDate As Object
    Private mvarExtendedDays As Short
    Private mvarDueDtOperator As Short
    Private mvarDueDtSupervisor As Short
    Private mvarDueDtChangeDt As Object
    Private mvarDueDtChangeNode As Short
    Private mvarDueDtAuthoNode As Short
    Private mvarIsDueDtAuthorised As Short
    Private mvarLastIntDate As Object
    Private mvarNextIntDate As Object
    Private mvarAppliedInterest As Object
    Private mvarInterestPrd As Byte

    Private mvarAllowEdit As Boolean
    Private mvarAllowDelete As Boolean
    Private mvarAllowPurchase As Boolean
    Private mvarAllowPurchaseAuthorise As Boolean
    Private mvarAllowDiscount As Boolean
    Private mvarAllowDiscountAuthorise As Boolean
    Private mvarAllowDispatch As Boolean
    Private mvarAllowReceipt As Boolean

    'Internal Variables For a Recordset and A Row
    Private rsMain As DataTable
    ''' <summary>
    ''' The table and the current row are held on the instance, not in locals. Whatever row was
    ''' last assigned stays reachable between calls and is shared by every method of the class,
    ''' so one method's row is visible to the next.
    ''' </summary>
    Private dr As DataRow

    'Define General Constant we will be using in this class
    Private Const vcRECORDDELIMITER As String = "|" 'To Seperate Records fetched from database
    ''' <summary>
    ''' "|" separates records and "^" separates fields. A text value that itself contains either
    ''' character, such as a remark, an address or a goods detail, cannot be told apart from a
    ''' separator when the string is split. Splitting on a single character also yields an empty
    ''' entry wherever two separators are adjacent, as happens when a field is empty. Field
    ''' positions must therefore be counted, not found by skipping blanks.
    ''' </summary>
    Private Const vcFIELDDELIMITER As String = "^"  'To Seperate the Fields in Database

    Private vOperationType As EnumClass.EnOBCOperationType

    'Constants that are used while checking Eligibility Conditions like Delete Criteria, Edit Criteria, etc.
    Private Const vcMAXALLOWEDBACKDAYS As Short = 180

    ''' <summary>
    ''' This is declared Short so it compares with the Short flag and authorisation fields
    ''' without any conversion.
    ''' </summary>
    Private Const vcYesFlag As Short = 1

    '""Used In Entry Screen Only
    Private Const vcStatusEntry As Short = 0
    ''' <summary>
    ''' Status codes do not rise in the same order as the stages. Received is 6, realised is 8,
    ''' reject is 9, dispatch is 10, return is 11, cancel is 12 and realise-authorise is 13.
    ''' Test a stage by equality against these constants. A range test such as Status &gt;=
    ''' vcStatusRealized would also match rejected, dispatched, returned and cancelled bills. A
    ''' test such as Status &lt; vcSTATUSDISPATCH would also match received and realised ones.
    ''' </summary>
    Private Const vcSTATUSENTRYAUTHORISE As Short = 1
    Private Const vcSTATUSPURCHASE As Short = 2
    Private Const vcSTATUSPURCHASEAUTHORISE As Short = 3
    Private Const vcSTATUSDISCOUNT As Short = 4
    Private Const vcSTATUSDISCOUNTAUTHORISE As Short = 5
    Private Const vcSTATUSRECIEVED As Short = 6
    Private Const vcSTATUSRECEIVEAUTHORISE As Short = 7
    Private Const vcStatusRealized As Short = 8
    ''' <summary>
    ''' This is 13, not the 9 that would follow realised at 8, because 9 is taken by reject
    ''' below. Any code that expects each authorise code to be its stage code plus one breaks
    ''' here.
    ''' </summary>
    Private Const vcSTATUSREALISEAUTHORISE As Short = 13
    Private Const vcSTATUSDISPATCH As Short = 10
    Private Const vcSTATUSRETURN As Short = 11
    Private Const vcStatusCancel As Short = 12
    Private Const vcSTATUSREJECT As Short = 9

    'Constants for Bills Collection in Inwards(Outw - 999998, Inw - 999999)
    Private Const vcOwnBank As Long = 999998
    Private Const vcOtherBank As Long = 999999
    Private mvarErrorStr As String

    'Internal variables that will be used to call some other Classes for Information Retrival\Updation Process

    Public mBranchMaster As bBranchMaster
    ''' <summary>
    ''' These collaborators, together with mBranchMaster above, are public fields with no
    ''' initialiser. They are Nothing until a caller or a method assigns them, and any member
    ''' call through one before that raises NullReferenceException. Being public, they can be
    ''' replaced from outside at any time.
    ''' </summary>
    Public mAccounts As bAccounts
    Public mCommission As bCommission
    Public mBillsControlBranch As bBillsControlBranch
    Public mBillsControl As bBillsControl
    Public mClearingBanks As bClearingBanks
    Public mClearingBranch As bClearingBranches
    Public mBuyerMaster As bBuyerMaster
    Public mTransportMaster As bTransportMaster
    Public mBankParameters As bBankParameters
    Public mbillsLimit As bBillsLimit
    Private mvarCommSubPattern As String
    Private mvarPostageSubPattern As String
    ''' <summary>
    ''' Public String fields start as Nothing, not "". Concatenating them is harmless, but
    ''' calling a String method on them before assignment throws.
    ''' </summary>
    Public CalcServiceTaxVoucherInfoEx As String
    Public CalcServiceTaxVoucherInfoPost As String

    Private mvarPurchaseCharge As Decimal
    Private mvarPurchaseChargePattern As Integer
    Private mvarPurchaseChargeSubPattern As Integer
    Private mvarSTCommissionVoucherInfo As String
    Private mvarSTPostageVoucherInfo As String
    Private mvarSTPurchaseVoucherInfo As String
    Private mvarSysCalcCommission As Decimal
    Private mvarSysCalcPostage As Decimal
    Private mvarSysCalcPurchaseCharge As Decimal
    Private mvarBuyerLimitno As Short


#Region " Public Properties used for getting values of or Setting the Column Values of Table rsMain(4) or  in The General Form or Outward Bills Collection "

    'define the error string in error handling

    Public Property ErrorStr() As String
        Get
            ' Reading this does not clear it. It keeps the last assigned text until something
            ' assigns again, so a caller that wants the message of a single call should clear
            ' it before that call.
            ErrorStr = mvarErrorStr
        End Get
        Set(ByVal Value As String)
            mvarErrorStr = Value
        End Set
    End Property


    ''' <summary>
    ''' Any value of the enum's underlying type can be stored, including one that matches no
    ''' named member. The setter checks nothing.
    ''' </summary>
    Public Property OperationType() As Enums.EnumClass.EnOBCOperationType
        Get

            OperationType = vOperationType

        End Get
        Set(ByVal Value As Enums.EnumClass.EnOBCOperationType)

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
    Public Property BillCtrlType() As Integer
        Get

            BillCtrlType = mvarType

        End Get
        Set(ByVal Value As Integer)

            mvarType = Value

        End Set
    End Property
    Public Property OBCYear() As Short
        Get

            OBCYear = mvarYear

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
    ''' Dates in this class are held as Object, not Date. That lets them carry Nothing or DBNull
    ''' for a date that is not set. No conversion happens on assignment, so a string stays a
    ''' string and a DBNull stays DBNull. Code reading any of these values has to test for
    ''' Nothing and DBNull before treating it as a Date. The same holds for BillDate, lrdate,
    ''' hundidate, DueDate and the other date properties below.
    ''' </summary>
    Public Property OBCdate() As Object
        Get

            OBCdate = mvarOBCdate

        End Get
        Set(ByVal Value As Object)

            mvarOBCdate = Value

        End Set
    End Property
    ''' <summary>
    ''' A new instance starts at 0, which equals vcStatusEntry. An object that was never loaded
    ''' therefore reads as a bill at entry stage. The setter stores any Short as given. Nothing
    ''' here checks that the value is one of the status constants, or that the stage flags and
    ''' authorisation markers agree with it.
    ''' </summary>
    Public Property Status() As Short
        Get

            Status = mvarStatus

        End Get
        Set(ByVal Value As Short)

            mvarStatus = Value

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
    Public Property bywhom() As String
        Get

            bywhom = mvarbywhom

        End Get
        Set(ByVal Value As String)

            mvarbywhom = Value

        End Set
    End Property
    Public Property AcType() As Integer
        Get

            AcType = mvarAcType

        End Get
        Set(ByVal Value As Integer)

            mvarAcType = Value

        End Set
    End Property
    ''' <summary>
    ''' The account number is held as a Double. Whole numbers are exact only up to
    ''' 9,007,199,254,740,992 (2 to the 53rd). Above that, neighbouring numbers collapse to the
    ''' same stored value. Leading zeros are never kept, so 0012345 is held and read back as
    ''' 12345.
    ''' </summary>
    Public Property Acno() As Double
        Get

            Acno = mvarAcno

        End Get
        Set(ByVal Value As Double)

            mvarAcno = Value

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
    Public Property hundi() As String
        Get

            hundi = mvarhundi

        End Get
        Set(ByVal Value As String)

            mvarhundi = Value

        End Set
    End Property
    Public Property hundidate() As Object
        Get

            hundidate = mvarhundidate

        End Get
        Set(ByVal Value As Object)

            mvarhundidate = Value

        End Set
    End Property
    Public Property actname() As String
        Get

            actname = mvaractname

        End Get
        Set(ByVal Value As String)

            mvaractname = Value

        End Set
    End Property
    Public Property actaddress1() As String
        Get

            actaddress1 = mvaractaddress1

        End Get
        Set(ByVal Value As String)

            mvaractaddress1 = Value

        End Set
    End Property
    Public Property actaddress2() As String
        Get

            actaddress2 = mvaractaddress2

        End Get
        Set(ByVal Value As String)

            mvaractaddress2 = Value

        End Set
    End Property
    Public Property actaddress3() As String
        Get

            actaddress3 = mvaractaddress3

        End Get
        Set(ByVal Value As String)

            mvaractaddress3 = Value

        End Set
    End Property
    Public Property actcity() As String
        Get

            actcity = mvaractcity

        End Get
        Set(ByVal Value As String)

            mvaractcity = Value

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
    Public Property sendbankcode() As Integer
        Get

            sendbankcode = mvarsendbankcode

        End Get
        Set(ByVal Value As Integer)

            mvarsendbankcode = Value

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
    Public Property sendbank() As String
        Get

            sendbank = mvarsendbank

        End Get
        Set(ByVal Value As String)

            mvarsendbank = Value

        End Set
    End Property
    Public Property sendbranch() As String
        Get

            sendbranch = mvarsendbranch

        End Get
        Set(ByVal Value As String)

            mvarsendbranch = Value

        End Set
    End Property
    Public Property sendname() As String
        Get

            sendname = mvarsendname

        End Get
        Set(ByVal Value As String)

            mvarsendname = Value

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
    ''' An Integer keeps no leading zeros, so a code entered as 012345 reads back as 12345. Any
    ''' output that needs a fixed width has to pad it again. The largest value that fits is
    ''' 2,147,483,647.
    ''' </summary>
    Public Property sendpincode() As Integer
        Get

            sendpincode = mvarsendpincode

        End Get
        Set(ByVal Value As Integer)

            mvarsendpincode = Value

        End Set
    End Property
    Public Property sbassbank() As Short
        Get

            sbassbank = mvarsbassbank

        End Get
        Set(ByVal Value As Short)

            mvarsbassbank = Value

        End Set
    End Property
    Public Property whopay() As String
        Get

            whopay = mvarwhopay

        End Get
        Set(ByVal Value As String)

            mvarwhopay = Value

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
    Public Property transportcode() As Integer
        Get

            transportcode = mvartransportcode

        End Get
        Set(ByVal Value As Integer)

            mvartransportcode = Value

        End Set
    End Property
    Public Property billremark() As String
        Get

            billremark = mvarbillremark

        End Get
        Set(ByVal Value As String)

            mvarbillremark = Value

        End Set
    End Property
    ''' <summary>
    ''' Held as Short, so at most 32,767 days. Under Option Strict Off, a larger count assigned
    ''' from an Integer throws OverflowException. Nothing here recomputes DueDate when this
    ''' changes.
    ''' </summary>
    Public Property duedays() As Short
        Get

            duedays = mvarduedays

        End Get
        Set(ByVal Value As Short)

            mvarduedays = Value

        End Set
    End Property
    Public Property duedaysfrom() As Short
        Get

            duedaysfrom = mvarduedaysfrom

        End Get
        Set(ByVal Value As Short)

            mvarduedaysfrom = Value

        End Set
    End Property
    Public Property DueDate() As Object
        Get

            DueDate = mvarDueDate

        End Get
        Set(ByVal Value As Object)

            mvarDueDate = Value

        End Set
    End Property
    Public Property Rate_Renamed() As Decimal
        Get

            Rate_Renamed = mvarRate

        End Get
        Set(ByVal Value As Decimal)

            mvarRate = Value

        End Set
    End Property
    Public Property penelrate() As Decimal
        Get

            penelrate = mvarpenelrate

        End Get
        Set(ByVal Value As Decimal)

            mvarpenelrate = Value

        End Set
    End Property
    ''' <summary>
    ''' Amounts are Decimal and default to 0, so a new instance cannot tell "not entered" from
    ''' zero. Unlike the Object dates, they never hold Nothing or DBNull. Under Option Strict
    ''' Off, assigning DBNull to one of them throws InvalidCastException, and assigning Nothing
    ''' stores 0.
    ''' </summary>
    Public Property billamount() As Decimal
        Get

            billamount = mvarbillamount

        End Get
        Set(ByVal Value As Decimal)

            mvarbillamount = Value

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
    Public Property interestdue() As Decimal
        Get

            interestdue = mvarinterestdue

        End Get
        Set(ByVal Value As Decimal)

            mvarinterestdue = Value

        End Set
    End Property
    Public Property overdueintrate() As Decimal
        Get

            overdueintrate = mvaroverdueintrate

        End Get
        Set(ByVal Value As Decimal)

            mvaroverdueintrate = Value

        End Set
    End Property
    Public Property overdueinterest() As Decimal
        Get

            overdueinterest = mvaroverdueinterest

        End Get
        Set(ByVal Value As Decimal)

            mvaroverdueinterest = Value

        End Set
    End Property
    Public Property adjustment() As Decimal
        Get

            adjustment = mvaradjustment

        End Get
        Set(ByVal Value As Decimal)

            mvaradjustment = Value

        End Set
    End Property
    Public Property Operator_Renamed() As Integer
        Get

            Operator_Renamed = mvarOperator

        End Get
        Set(ByVal Value As Integer)

            mvarOperator = Value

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
    Public Property nodenumber() As Short
        Get

            nodenumber = mvarnodenumber

        End Get
        Set(ByVal Value As Short)

            mvarnodenumber = Value

        End Set
    End Property
    Public Property isdiscounted() As Short
        Get

            isdiscounted = mvarisdiscounted

        End Get
        Set(ByVal Value As Short)

            mvarisdiscounted = Value

        End Set
    End Property
    Public Property sanctionedamount() As Decimal
        Get

            sanctionedamount = mvarsanctionedamount

        End Get
        Set(ByVal Value As Decimal)

            mvarsanctionedamount = Value

        End Set
    End Property
    Public Property MarginPercentage() As Decimal
        Get

            MarginPercentage = mvarMarginPercentage

        End Get
        Set(ByVal Value As Decimal)

            mvarMarginPercentage = Value

        End Set
    End Property
    ''' <summary>
    ''' Stored, not derived. Changing MarginPercentage or sanctionedamount leaves this figure as
    ''' it was. Anything that depends on the three agreeing has to set all of them.
    ''' </summary>
    Public Property marginamount() As Decimal
        Get

            marginamount = mvarmarginamount

        End Get
        Set(ByVal Value As Decimal)

            mvarmarginamount = Value

        End Set
    End Property
    ''' <summary>
    ''' Like the other amounts, this stays 0 until set. Setting it does not change isdiscounted,
    ''' discountauthorised or Status.
    ''' </summary>
    Public Property discountamount() As Decimal
        Get

            'used when getting value of a property, on the right side of an assignment.
            discountamount = mvardiscountamount

        End Get
        Set(ByVal Value As Decimal)

            'used when assigning a value to the property, on the left side of an assignment.
            mvardiscountamount = Value

        End Set
    End Property
    Public Property discountdate() As Object
        Get

            'used when getting value of a property, on the right side of an assignment.
            discountdate = mvardiscountdate

        End Get
        Set(ByVal Value As Object)

            'used when assigning a value to the property, on the left side of an assignment.
            mvardiscountdate = Value

        End Set
    End Property
    Public Property discountremark() As String
        Get

            'used when getting value of a property, on the right side of an assignment.
            discountremark = mvardiscountremark

        End Get
        Set(ByVal Value As String)

            'used when assigning a value to the property, on the left side of an assignment.
            mvardiscountremark = Value

        End Set
    End Property
    Public Property discountoperator() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            discountoperator = mvardiscountoperator

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvardiscountoperator = Value

        End Set
    End Property
    Public Property discountsupervisor() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            discountsupervisor = mvardiscountsupervisor

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvardiscountsupervisor = Value

        End Set
    End Property
    Public Property discountnode() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            discountnode = mvardiscountnode

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvardiscountnode = Value

        End Set
    End Property
    Public Property isdespatched() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            isdespatched = mvarisdespatched

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarisdespatched = Value

        End Set
    End Property
    Public Property despatchdate() As Object
        Get

            'used when getting value of a property, on the right side of an assignment.
            despatchdate = mvardespatchdate

        End Get
        Set(ByVal Value As Object)

            'used when assigning a value to the property, on the left side of an assignment.
            mvardespatchdate = Value

        End Set
    End Property
    Public Property despatchremark() As String
        Get

            'used when getting value of a property, on the right side of an assignment.
            despatchremark = mvardespatchremark

        End Get
        Set(ByVal Value As String)

            'used when assigning a value to the property, on the left side of an assignment.
            mvardespatchremark = Value

        End Set
    End Property
    Public Property despatchoperator() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            despatchoperator = mvardespatchoperator

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvardespatchoperator = Value

        End Set
    End Property
    Public Property despatchsupervisor() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            despatchsupervisor = mvardespatchsupervisor

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvardespatchsupervisor = Value

        End Set
    End Property
    Public Property despatchnode() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            despatchnode = mvardespatchnode

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvardespatchnode = Value

        End Set
    End Property
    ''' <summary>
    ''' The property is declared Long, but the value goes into a Short field. Option Strict Off
    ''' lets this compile, and the narrowing happens at run time. Any value below -32768 or
    ''' above 32767 raises OverflowException in the setter, and the field keeps its previous
    ''' value. The getter widens the Short back to Long, so a value read out is always inside
    ''' the Short range, whatever type the property advertises.
    ''' </summary>
    Public Property recbank() As Long
        Get

            'used when getting value of a property, on the right side of an assignment.
            recbank = mvarrecbank

        End Get
        Set(ByVal Value As Long)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarrecbank = Value

        End Set
    End Property
    Public Property recbranch() As String
        Get

            'used when getting value of a property, on the right side of an assignment.
            recbranch = mvarrecbranch

        End Get
        Set(ByVal Value As String)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarrecbranch = Value

        End Set
    End Property
    Public Property chqddindicator() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            chqddindicator = mvarchqddindicator

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarchqddindicator = Value

        End Set
    End Property
    Public Property chqddno() As String
        Get

            'used when getting value of a property, on the right side of an assignment.
            chqddno = mvarchqddno

        End Get
        Set(ByVal Value As String)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarchqddno = Value

        End Set
    End Property
    Public Property chqdddate() As Object
        Get

            'used when getting value of a property, on the right side of an assignment.
            chqdddate = mvarchqdddate

        End Get
        Set(ByVal Value As Object)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarchqdddate = Value

        End Set
    End Property
    Public Property isreceived() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            isreceived = mvarisreceived

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarisreceived = Value

        End Set
    End Property
    Public Property recamount() As Decimal
        Get

            'used when getting value of a property, on the right side of an assignment.
            recamount = mvarrecamount

        End Get
        Set(ByVal Value As Decimal)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarrecamount = Value

        End Set
    End Property
    Public Property reccommission() As Decimal
        Get

            'used when getting value of a property, on the right side of an assignment.
            reccommission = mvarreccommission

        End Get
        Set(ByVal Value As Decimal)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarreccommission = Value

        End Set
    End Property
    Public Property recpostage() As Decimal
        Get

            'used when getting value of a property, on the right side of an assignment.
            recpostage = mvarrecpostage

        End Get
        Set(ByVal Value As Decimal)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarrecpostage = Value

        End Set
    End Property
    Public Property rebateamount() As Decimal
        Get

            'used when getting value of a property, on the right side of an assignment.
            rebateamount = mvarrebateamount

        End Get
        Set(ByVal Value As Decimal)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarrebateamount = Value

        End Set
    End Property
    Public Property recadjustment() As Decimal
        Get

            'used when getting value of a property, on the right side of an assignment.
            recadjustment = mvarrecadjustment

        End Get
        Set(ByVal Value As Decimal)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarrecadjustment = Value

        End Set
    End Property
    Public Property RecDate() As Object
        Get

            'used when getting value of a property, on the right side of an assignment.
            RecDate = mvarRecDate

        End Get
        Set(ByVal Value As Object)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarRecDate = Value

        End Set
    End Property
    Public Property recremark() As String
        Get

            'used when getting value of a property, on the right side of an assignment.
            recremark = mvarrecremark

        End Get
        Set(ByVal Value As String)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarrecremark = Value

        End Set
    End Property
    Public Property recoperator() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            recoperator = mvarrecoperator

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarrecoperator = Value

        End Set
    End Property
    Public Property recsupervisor() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            recsupervisor = mvarrecsupervisor

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarrecsupervisor = Value

        End Set
    End Property
    Public Property recnode() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            recnode = mvarrecnode

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarrecnode = Value

        End Set
    End Property
    Public Property isrealised() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            isrealised = mvarisrealised

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarisrealised = Value

        End Set
    End Property
    ''' <summary>
    ''' Independent of recamount and billamount. Nothing here checks that the realised figure
    ''' matches either one.
    ''' </summary>
    Public Property realiseamount() As Decimal
        Get

            'used when getting value of a property, on the right side of an assignment.
            realiseamount = mvarrealiseamount

        End Get
        Set(ByVal Value As Decimal)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarrealiseamount = Value

        End Set
    End Property
    Public Property realisedate() As Object
        Get

            'used when getting value of a property, on the right side of an assignment.
            realisedate = mvarrealisedate

        End Get
        Set(ByVal Value As Object)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarrealisedate = Value

        End Set
    End Property
    Public Property RealiseOperator() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            RealiseOperator = mvarRealiseOperator

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarRealiseOperator = Value

        End Set
    End Property
    Public Property realisesupervisor() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            realisesupervisor = mvarrealisesupervisor

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarrealisesupervisor = Value

        End Set
    End Property
    Public Property RealiseNode() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            RealiseNode = mvarRealiseNode

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarRealiseNode = Value

        End Set
    End Property
    Public Property ispurchased() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            ispurchased = mvarispurchased

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarispurchased = Value

        End Set
    End Property
    Public Property chargesfrompayee() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            chargesfrompayee = mvarchargesfrompayee

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarchargesfrompayee = Value

        End Set
    End Property
    ''' <summary>
    ''' Setting the amount does not change ispurchased, purchaseauthorised or Status. Each of
    ''' these is stored independently.
    ''' </summary>
    Public Property purchaseamount() As Decimal
        Get

            'used when getting value of a property, on the right side of an assignment.
            purchaseamount = mvarpurchaseamount

        End Get
        Set(ByVal Value As Decimal)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarpurchaseamount = Value

        End Set
    End Property
    Public Property purchasedate() As Object
        Get

            'used when getting value of a property, on the right side of an assignment.
            purchasedate = mvarpurchasedate

        End Get
        Set(ByVal Value As Object)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarpurchasedate = Value

        End Set
    End Property
    Public Property purchasedays() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            purchasedays = mvarpurchasedays

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarpurchasedays = Value

        End Set
    End Property
    Public Property purchaseremark() As String
        Get

            'used when getting value of a property, on the right side of an assignment.
            purchaseremark = mvarpurchaseremark

        End Get
        Set(ByVal Value As String)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarpurchaseremark = Value

        End Set
    End Property
    ''' <summary>
    ''' This is held as Short, so only whole-number rates survive. Under Option Strict Off, a
    ''' Decimal passed in is rounded half to even: 9.5 becomes 10, 10.5 becomes 10 and 9.25
    ''' becomes 9. A value above 32767 throws OverflowException. Rate_Renamed, penelrate and
    ''' overdueintrate are Decimal and keep their fractions.
    ''' </summary>
    Public Property InterestRate() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            InterestRate = mvarInterestRate

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarInterestRate = Value

        End Set
    End Property
    Public Property InterestAmount() As Decimal
        Get

            'used when getting value of a property, on the right side of an assignment.
            InterestAmount = mvarInterestAmount

        End Get
        Set(ByVal Value As Decimal)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarInterestAmount = Value

        End Set
    End Property
    Public Property purchaseoperator() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            purchaseoperator = mvarpurchaseoperator

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarpurchaseoperator = Value

        End Set
    End Property
    Public Property purchasesupervisor() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            purchasesupervisor = mvarpurchasesupervisor

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarpurchasesupervisor = Value

        End Set
    End Property
    Public Property purchasenode() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            purchasenode = mvarpurchasenode

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarpurchasenode = Value

        End Set
    End Property
    Public Property isreturned() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            isreturned = mvarisreturned

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarisreturned = Value

        End Set
    End Property
    Public Property ReturnReason() As String
        Get

            'used when getting value of a property, on the right side of an assignment.
            ReturnReason = mvarReturnReason

        End Get
        Set(ByVal Value As String)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarReturnReason = Value

        End Set
    End Property
    Public Property CancelOperator() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            CancelOperator = mvarCancelOperator

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarCancelOperator = Value

        End Set
    End Property
    Public Property CancelSupervisor() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            CancelSupervisor = mvarCancelSupervisor

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarCancelSupervisor = Value

        End Set
    End Property
    Public Property cancelnode() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            cancelnode = mvarcancelnode

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarcancelnode = Value

        End Set
    End Property
    Public Property CancelDate() As Object
        Get

            'used when getting value of a property, on the right side of an assignment.
            CancelDate = mvarCancelDate

        End Get
        Set(ByVal Value As Object)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarCancelDate = Value

        End Set
    End Property
    Public Property yourreference() As String
        Get

            'used when getting value of a property, on the right side of an assignment.
            yourreference = mvaryourreference

        End Get
        Set(ByVal Value As String)

            'used when assigning a value to the property, on the left side of an assignment.
            mvaryourreference = Value

        End Set
    End Property
    Public Property VoucherNo() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            VoucherNo = mvarVoucherNo

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarVoucherNo = Value

        End Set
    End Property
    Public Property dind() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            dind = mvardind

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvardind = Value

        End Set
    End Property
    Public Property schedulealpha() As String
        Get

            'used when getting value of a property, on the right side of an assignment.
            schedulealpha = mvarschedulealpha

        End Get
        Set(ByVal Value As String)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarschedulealpha = Value

        End Set
    End Property
    Public Property schedulenumber() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            schedulenumber = mvarschedulenumber

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarschedulenumber = Value

        End Set
    End Property
    Public Property odid() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            odid = mvarodid

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarodid = Value

        End Set
    End Property
    Public Property reminderdate() As Object
        Get

            'used when getting value of a property, on the right side of an assignment.
            reminderdate = mvarreminderdate

        End Get
        Set(ByVal Value As Object)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarreminderdate = Value

        End Set
    End Property
    Public Property reminderindicator() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            reminderindicator = mvarreminderindicator

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarreminderindicator = Value

        End Set
    End Property
    Public Property remindercharges() As Decimal
        Get

            'used when getting value of a property, on the right side of an assignment.
            remindercharges = mvarremindercharges

        End Get
        Set(ByVal Value As Decimal)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarremindercharges = Value

        End Set
    End Property
    Public Property reminderoperator() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            reminderoperator = mvarreminderoperator

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarreminderoperator = Value

        End Set
    End Property
    Public Property remindersupervisor() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            remindersupervisor = mvarremindersupervisor

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarremindersupervisor = Value

        End Set
    End Property
    Public Property remindernode() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            remindernode = mvarremindernode

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarremindernode = Value

        End Set
    End Property
    Public Property interestentry() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            interestentry = mvarinterestentry

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarinterestentry = Value

        End Set
    End Property
    Public Property IsOverdue() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            IsOverdue = mvarisoverdue

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarisoverdue = Value

        End Set
    End Property
    Public Property overduedate() As Object
        Get

            'used when getting value of a property, on the right side of an assignment.
            overduedate = mvaroverduedate

        End Get
        Set(ByVal Value As Object)

            'used when assigning a value to the property, on the left side of an assignment.
            mvaroverduedate = Value

        End Set
    End Property

#End Region

#Region " Public Properties used for getting values of or Setting the Column Values of Table rsMain(4) or  in Datagrid/Inquiry Datagrid "

    ''' <summary>
    ''' The authorisation markers are Short, not Boolean, like the other stage flags. vcYesFlag
    ''' declares 1 as the yes value. The setters store any Short as given. A test against
    ''' vcYesFlag and a test for non-zero therefore disagree on values such as 2 or -1, and code
    ''' that mixes the two styles can read the same bill two ways.
    ''' </summary>
    Public Property EntryAuthorised() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            EntryAuthorised = mvarEntryAuthorised

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarEntryAuthorised = Value

        End Set
    End Property
    Public Property purchaseauthorised() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            purchaseauthorised = mvarpurchaseauthorised

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarpurchaseauthorised = Value

        End Set
    End Property
    Public Property discountauthorised() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            discountauthorised = mvardiscountauthorised

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvardiscountauthorised = Value

        End Set
    End Property
    Public Property receiveauthorised() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            receiveauthorised = mvarreceiveauthorised

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarreceiveauthorised = Value

        End Set
    End Property
    Public Property realiseauthorised() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            realiseauthorised = mvarrealiseauthorise

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarrealiseauthorise = Value

        End Set
    End Property
    Public Property CancelAuthorised() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            CancelAuthorised = mvarcancelauthorise

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarcancelauthorise = Value

        End Set
    End Property
    Public Property BaseType() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            BaseType = mvarBaseType

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarBaseType = Value
        End Set
    End Property

    Public Property ReturnDate() As Object
        Get

            'used when getting value of a property, on the right side of an assignment.
            ReturnDate = mvarreturndate

        End Get
        Set(ByVal Value As Object)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarreturndate = Value

        End Set
    End Property


    ''' <summary>
    ''' This is held apart from DueDate, and neither setter touches the other. After DueDate is
    ''' changed, this still holds the earlier value only if the caller leaves it alone.
    ''' </summary>
    Public Property OrgDueDate() As Object
        Get

            'used when getting value of a property, on the right side of an assignment.
            OrgDueDate = mvarOrgDueDate

        End Get
        Set(ByVal Value As Object)

            'used when assigning a value to the property, on the left side of an assignment.

            mvarOrgDueDate = Value

        End Set
    End Property


    ''' <summary>
    ''' Short range applies here too, at most 32,767 days. Setting it does not move DueDate or
    ''' OrgDueDate. Those are stored separately and keep whatever was last assigned to them.
    ''' </summary>
    Public Property ExtendedDays() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            ExtendedDays = mvarExtendedDays

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarExtendedDays = Value

        End Set
    End Property

    ''' <summary>
    ''' The due-date operator and supervisor codes are Short, while Operator_Renamed, Supervisor
    ''' and the other stage operator and supervisor codes are Integer. Under Option Strict Off,
    ''' a code above 32,767 passed in from an Integer fits those properties but makes this
    ''' setter throw OverflowException.
    ''' </summary>
    Public Property DueDtOperator() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            DueDtOperator = mvarDueDtOperator

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarDueDtOperator = Value

        End Set
    End Property

    Public Property IsDueDtAuthorised() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            IsDueDtAuthorised = mvarIsDueDtAuthorised

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarIsDueDtAuthorised = Value

        End Set
    End Property

    ''' <summary>
    ''' The same Short range applies here as for DueDtOperator. Any value above 32,767 coming
    ''' from an Integer throws.
    ''' </summary>
    Public Property DueDtSupervisor() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            DueDtSupervisor = mvarDueDtSupervisor

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarDueDtSupervisor = Value

        End Set
    End Property


    Public Property DueDtChangeDt() As Object
        Get

            'used when getting value of a property, on the right side of an assignment.
            DueDtChangeDt = mvarDueDtChangeDt

        End Get
        Set(ByVal Value As Object)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarDueDtChangeDt = Value

        End Set
    End Property


    Public Property DueDtChangeNode() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            DueDtChangeNode = mvarDueDtChangeNode

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarDueDtChangeNode = Value

        End Set
    End Property
    Public Property DueDtAuthoNode() As Short
        Get

            'used when getting value of a property, on the right side of an assignment.
            DueDtAuthoNode = mvarDueDtAuthoNode

        End Get
        Set(ByVal Value As Short)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarDueDtAuthoNode = Value

        End Set
    End Property

    ''' <summary>
    ''' This is exposed as Object but backed by a Byte, so every assignment is converted at run
    ''' time. Nothing becomes 0, and both 3 and "3" become 3. 2.5 becomes 2 because VB rounds
    ''' halves to the even number. A value outside 0 to 255, a non-numeric string or DBNull
    ''' throws, and the field is left as it was. The getter always returns a boxed Byte, never
    ''' Nothing or DBNull, so a caller that wrote Nothing reads back 0.
    ''' </summary>
    Public Property InterestPrd() As Object
        Get

            'used when getting value of a property, on the right side of an assignment.
            InterestPrd = mvarInterestPrd

        End Get
        Set(ByVal Value As Object)

            'used when assigning a value to the property, on the left side of an assignment.

            mvarInterestPrd = Value

        End Set
    End Property

    ''' <summary>
    ''' Same Object rule as the other dates. Nothing, DBNull or a string pass through unchanged,
    ''' and nothing here keeps it in order with NextIntDate.
    ''' </summary>
    Public Property LastIntDate() As Object
        Get

            'used when getting value of a property, on the right side of an assignment.
            LastIntDate = mvarLastIntDate

        End Get
        Set(ByVal Value As Object)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarLastIntDate = Value

        End Set
    End Property

    Public Property NextIntDate() As Object
        Get

            'used when getting value of a property, on the right side of an assignment.
            NextIntDate = mvarNextIntDate

        End Get
        Set(ByVal Value As Object)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarNextIntDate = Value

        End Set
    End Property
    ''' <summary>
    ''' Held as Object with no conversion. It can come back as Nothing, DBNull or whatever type
    ''' was stored, so callers must check before doing arithmetic with it.
    ''' </summary>
    Public Property AppliedInterest() As Object
        Get

            'used when getting value of a property, on the right side of an assignment.
            AppliedInterest = mvarAppliedInterest

        End Get
        Set(ByVal Value As Object)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarAppliedInterest = Value

        End Set
    End Property

#End Region


#Region " Public Properties used for Allowing or Disallowing DML Operations from the User Interface. "


    ''' <summary>
    ''' Every Allow flag starts False, so a fresh instance forbids edit, delete, purchase,
    ''' purchase authorisation, discount, discount authorisation, dispatch and receipt until
    ''' something sets them. The flags are plain storage. Setting one neither checks nor changes
    ''' Status, the stage flags or the authorisation markers, so they can drift apart from them.
    ''' </summary>
    Public Property AllowEdit() As Boolean
        Get

            'used when getting value of a property, on the right side of an assignment.
            AllowEdit = mvarAllowEdit

        End Get
        Set(ByVal Value As Boolean)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarAllowEdit = Value

        End Set
    End Property

    Public Property AllowReceipt() As Boolean
        Get

            'used when getting value of a property, on the right side of an assignment.
            AllowReceipt = mvarAllowReceipt

        End Get
        Set(ByVal Value As Boolean)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarAllowReceipt = Value

        End Set
    End Property


    Public Property AllowDelete() As Boolean
        Get

            'used when getting value of a property, on the right side of an assignment.
            AllowDelete = mvarAllowDelete

        End Get
        Set(ByVal Value As Boolean)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarAllowDelete = Value

        End Set
    End Property


    Public Property AllowDispatch() As Boolean
        Get

            'used when getting value of a property, on the right side of an assignment.
            AllowDispatch = mvarAllowDispatch

        End Get
        Set(ByVal Value As Boolean)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarAllowDispatch = Value

        End Set
    End Property


    Public Property AllowPurchase() As Boolean
        Get

            'used when getting value of a property, on the right side of an assignment.
            AllowPurchase = mvarAllowPurchase

        End Get
        Set(ByVal Value As Boolean)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarAllowPurchase = Value

        End Set
    End Property

    Public Property AllowPurchaseAuthorise() As Boolean
        Get

            'used when getting value of a property, on the right side of an assignment.
            AllowPurchaseAuthorise = mvarAllowPurchaseAuthorise

        End Get
        Set(ByVal Value As Boolean)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarAllowPurchaseAuthorise = Value

        End Set
    End Property

    Public Property AllowDiscount() As Boolean
        Get

            'used when getting value of a property, on the right side of an assignment.
            AllowDiscount = mvarAllowDiscount

        End Get
        Set(ByVal Value As Boolean)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarAllowDiscount = Value

        End Set
    End Property
    Public Property AllowDiscountAuthorise() As Boolean
        Get

            'used when getting value of a property, on the right side of an assignment.
            AllowDiscountAuthorise = mvarAllowDiscountAuthorise

        End Get
        Set(ByVal Value As Boolean)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarAllowDiscountAuthorise = Value

        End Set
    End Property

#End Region
    ''' <summary>
    ''' The getter appends an empty string before trimming, which turns Nothing into "", so
    ''' callers never get Nothing back. Blanks are trimmed only on read. After setting "  C2 ",
    ''' the field still holds the blanks and the property returns "C2". Code that compares
    ''' sub-patterns should go through the property, not the field.
    ''' </summary>
    Public Property CommSubPattern() As String
        Get
            'used when getting value of a property, on the right side of an assignment.
            CommSubPattern = (mvarCommSubPattern & "").Trim()
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarCommSubPattern = Value
        End Set
    End Property
    ''' <summary>
    ''' This follows the same reading rule as CommSubPattern. Nothing reads as "", surrounding
    ''' whitespace is dropped on the way out, and the stored field keeps exactly what was
    ''' assigned.
    ''' </summary>
    Public Property PostageSubPattern() As String
        Get
            'used when getting value of a property, on the right side of an assignment.
            PostageSubPattern = (mvarPostageSubPattern & "").Trim()
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            mvarPostageSubPattern = Value
        End Set
    End Property

    Public Property PurchaseCharge() As Decimal
        Get

            'used when getting value of a property, on the right side of an assignment.
            PurchaseCharge = mvarPurchaseCharge

        End Get
        Set(ByVal Value As Decimal)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarPurchaseCharge = Value

        End Set
    End Property
    Public Property PurchaseChargePattern() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            PurchaseChargePattern = mvarPurchaseChargePattern

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarPurchaseChargePattern = Value

        End Set
    End Property
    ''' <summary>
    ''' Unlike the commission and postage sub-patterns, this one is an Integer. It has no empty
    ''' or absent state, and an unset value reads as 0. Under Option Strict Off, a string passed
    ''' in is parsed when assigned and throws if it is not numeric. It is never trimmed the way
    ''' the String sub-patterns are.
    ''' </summary>
    Public Property PurchaseChargeSubPattern() As Integer
        Get

            'used when getting value of a property, on the right side of an assignment.
            PurchaseChargeSubPattern = mvarPurchaseChargeSubPattern

        End Get
        Set(ByVal Value As Integer)

            'used when assigning a value to the property, on the left side of an assignment.
            mvarPurchaseChargeSubPattern = Value

        End Set
    End Property

    ''' <summary>
    ''' Plain text storage. Nothing is parsed or checked on assignment, and it reads Nothing
    ''' until set, unlike the sub-pattern properties, which turn Nothing into "".
    ''' </summary>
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

    Public Property STPurchaseVoucherInfo() As String
        Get

            STPurchaseVoucherInfo = mvarSTPurchaseVoucherInfo


        End Get
        Set(ByVal Value As String)

            mvarSTPurchaseVoucherInfo = Value
        End Set
    End Property
    ''' <summary>
    ''' Kept apart from Commission. Setting either one leaves the other unchanged, so both
    ''' figures can be held at once and compared.
    ''' </summary>
    Public Property SysCalcCommission() As Decimal
        Get

            SysCalcCommission = mvarSysCalcCommission

        End Get
        Set(ByVal Value As Decimal)

            mvarSysCalcCommission = Value
        End Set
    End Property
    ''' <summary>
    ''' Kept apart from Postage in the same way. Neither setter updates the other.
    ''' </summary>
    Public Property SysCalcPostage() As Decimal
        Get

            SysCalcPostage = mvarSysCalcPostage

        End Get
        Set(ByVal Value As Decimal)

            mvarSysCalcPostage = Value
        End Set
    End Property
    ''' <summary>
    ''' Kept apart from PurchaseCharge in the same way. Neither setter updates the other.
    ''' </summary>
    Public Property SysCalcPurchaseCharge() As Decimal
        Get

            SysCalcPurchaseCharge = mvarSysCalcPurchaseCharge

        End Get
        Set(ByVal Value As Decimal)

            mvarSysCalcPurchaseCharge = Value
        End Set
    End Property
    Public Property BuyerLimitno() As Short
        Get

            BuyerLimitno = mvarBuyerLimitno

        End Get
        Set(ByVal Value As Short)

            mvarBuyerLimitno = Value
        End Set
    End Property

End Class
