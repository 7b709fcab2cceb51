' Keeps one ICC record in memory and moves it through its stages: booking, booking authorisation,
' receipt, realisation, remittance, return and cancellation. GetRecord loads the row through dICC
' into rsMain, and FillProperties copies it into the properties. IsValid checks the properties.
' InsertUpdateRecord then calls FillRs, which writes back only the columns of the stage named by
' OperationType, and saves the row. That save can be followed by ledger postings, clearing rows,
' OCC receive and marking calls, and customer alerts. OperationType must be set before any of
' these calls. ErrorStr collects messages across calls and decides several results.
Imports System.Transactions
Imports GeneralFunctions
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bicc
    Inherits BusinessCommon
    ''' <summary>
    ''' g_modName is passed with a method name to LANVOVEXError in the Catch blocks, so a rethrown
    ''' error carries the module and method where it was caught.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bicc"

    ''' <summary>
    ''' The mvar fields back the public properties one to one. FillProperties fills them from row 0
    ''' of rsMain and FillRs writes them back. A new property therefore needs matching lines in both
    ''' methods before it reaches the database.
    ''' </summary>
    Private mvarBranchCode As Integer
    Private mvariccType As Short
    Private mvarICCYear As Integer
    Private mvarICCNumber As Integer
    ''' <summary>
    ''' Date fields are typed Object so they can hold DBNull.Value for an empty column. FillRs and
    ''' IsValid test them with IsDate, IsDateNull or CDate, and CDate on DBNull raises an
    ''' InvalidCastException.
    ''' </summary>
    Private mvarICCDate As Object
    ''' <summary>
    ''' mvarICCIndicator mirrors the iccindicator status column, whose values are the vcStatus
    ''' constants declared below.
    ''' </summary>
    Private mvarICCIndicator As Short
    Private mvarDraweeonOwnBranch As Short
    Private mvarbywhom As String
    ''' <summary>
    ''' AccountNumber is a Double. It is the account key passed to bAccounts, bChequeBook,
    ''' gBaseType, the posting calls and the clearing transaction.
    ''' </summary>
    Private mvarAccountNumber As Double
    Private mvarYourReferance As String
    Private mvardraweebankcode As Integer
    Private mvardraweebankname As String
    Private mvardraweebranchname As String
    Private mvardraweebranchcode As Integer
    ''' <summary>
    ''' recbank equal to vcOwnBank turns on the OCC checks in IsValid. It also turns on the OCC
    ''' receive and marking steps in InsertUpdateRecord and ICCRealizationForNotLocalClearing.
    ''' </summary>
    Private mvarrecbank As Long
    Private mvarrecbranch As Short
    Private mvarsendbank As String
    Private mvarsendbranch As String
    Private mvarsendaddress1 As String
    Private mvarsendaddress2 As String
    Private mvarsendaddress3 As String
    Private mvarsendcity As String
    Private mvarsendpincode As Integer
    ''' <summary>
    ''' A chqddindicator of 2 is treated as a cheque. Only then do GetRecord, CheckChqDDNumber and
    ''' IsValid look up the cheque book, and IsValid rejects 0 for booking-type operations.
    ''' </summary>
    Private mvarchqddindicator As Short
    ''' <summary>
    ''' chqddnumber is held as text but converted with CInt wherever a cheque book or clearing row
    ''' needs it, so a value that is not numeric raises an error at that point.
    ''' </summary>
    Private mvarchqddnumber As String
    Private mvarchqdddate As Object
    Private mvarCreditAmount As Decimal
    Private mvarpay As String
    Private mvarNodeNumner As Short
    Private mvarcancelledoperator As Integer
    Private mvarcancelledsupervisor As Integer
    Private mvarCancelledDate As Object
    Private mvarCancellNode As Short
    Private mvarReceiveDate As Object
    Private mvarrealisedate As Object
    Private mvarremtglno As Double
    Private mvarremmittancebank As String
    Private mvarremmittancebranch As String
    Private mvarFavouring As String
    Private mvarremtchqddindicator As Short
    Private mvarRemtChqddNumber As Integer
    Private mvarremtchqdddate As Object
    Private mvarRemtCommission As Decimal
    Private mvarRemtPostage As Decimal
    Private mvarRemtAdjustment As Decimal
    Private mvarremtamount As Decimal
    Private mvarremtsupervisor As Integer
    Private mvarremtoperator As Integer
    Private mvarremtremark As String
    Private mvarremtnode As Short
    Private mvarReturnReason As String
    Private mvarreturndate As Object
    Private mvarreturnoperator As Integer
    Private mvarreturnsupervisor As Integer
    Private mvarreturnnode As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarVoucherNumber As Integer
    Private mvarClearingtype As Short
    Private mvarschedulealpha As String
    Private mvarschedulenumber As String
    Private mvarNumberofChq As Integer
    Private mvarrealisationauthorised As Short
    Private mvarRemittanceAuthorised As Short
    Private mvarBaseType As Short
    Private mvarAllowEdit As Boolean
    Private mvarAllowDelete As Boolean
    Private mvarAllowReceive As Boolean
    Private mvarAllowReceiveAuthorise As Boolean
    Private mvarAllowRealise As Boolean
    Private mvarAllowRealiseAuthorise As Boolean
    Private mvarAllowRemittance As Boolean
    Private mvarAllowRemittanceAuthorise As Boolean

    ''' <summary>
    ''' The isChq flags are Shorts compared with 1. FillRs sets the matching columns to 1, or back
    ''' to 0, as a stage completes. GetRecord reads them to decide which Allow flags to raise and
    ''' whether to reject the operation.
    ''' </summary>
    Private mvarisChqReceived As Short
    Private mvarisChqReceivedAuthorised As Short
    Private mvarisChqRealised As Short
    Private mvarisChqRealisedAuthorised As Short
    Private mvarisBookingAuthorised As Short
    Private mvarisChqRemitted As Short
    Private mvarisChqReturned As Short
    Private mvarisChqReturnedAuthorised As Short
    Private mvarisChqCanceled As Short
    Private mvarisChqCanceledAuthorised As Short
    Private mvarOCCType As Short
    Private mvarOCCNumber As Integer
    Private mvarOCCYear As Integer
    ''' <summary>
    ''' NotAvailLocalClg is set by the caller and read by IsValid and IsValidReturn.
    ''' InsertUpdateRecord works out its own value in mvarNotAvailLocalClearing instead and does not
    ''' change this one.
    ''' </summary>
    Private mvarNotAvailLocalClg As Short
    Private mvariccrealisationremarks As String

    ''' <summary>
    ''' rsMain is the single working row shared by GetRecord, FillProperties, FillRs,
    ''' InsertUpdateRecord and ICCRealizationForNotLocalClearing. Only Rows(0) is read or written,
    ''' and each GetRecord call replaces the whole table.
    ''' </summary>
    Dim rsMain As New DataTable

    ''' <summary>
    ''' Most messages added to ErrorStr end with vcRECORDDELIMITER, so a caller can split ErrorStr
    ''' on "|" to show them one by one.
    ''' </summary>
    Private Const vcRECORDDELIMITER As String = "|"
    Private Const vcFIELDDELIMITER As String = "^"

    Private Const vcYesFlag As Short = 1

    ''' <summary>
    ''' These codes are written to the iccindicator column. They are not in stage order at the end:
    ''' return entry is 11 and return authorise is 10. Compare statuses for equality, not by size.
    ''' </summary>
    Private Const vcStatusEntry As Short = 0
    Private Const vcSTATUSENTRYAUTHORISE As Short = 1
    Private Const vcSTATUSRECEIVED As Short = 2
    Private Const vcSTATUSRECEIVEDAUTHORISE As Short = 3
    Private Const vcStatusRealized As Short = 4
    Private Const vcSTATUSREALISEAUTHORISE As Short = 5
    Private Const vcSTATUSREMITTANCE As Short = 6
    Private Const vcSTATUSREMITTANCEAUTHORISE As Short = 7
    Private Const vcSTATUSDISPATCH As Short = 8
    Private Const vcSTATUSRETURN As Short = 11
    Private Const vcSTATUSRETURNAUTHORISE As Short = 10
    Private Const vcStatusCancel As Short = 9

    ''' <summary>
    ''' Elsewhere chqddindicator is compared with the literal 2, the value of vcCHQINDICATOR, so
    ''' changing this constant alone does not change those checks.
    ''' </summary>
    Private Const vcDDINDICATOR As Byte = 1
    Private Const vcCHQINDICATOR As Byte = 2

    ''' <summary>
    ''' ErrorStr collects messages across calls. IsValid and GetRecord reset it, but
    ''' InsertUpdateRecord only appends to it and refuses to save while it is not empty. Text left
    ''' by an earlier failed check therefore blocks the next save unless the caller clears it.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' vOperationType selects the branch taken by FillRs, GetRecord, IsValid and
    ''' InsertUpdateRecord, so it must be set before any of them is called.
    ''' </summary>
    Private vOperationType As EnumClass.EnICCOperationType
    ''' <summary>
    ''' DraweeonOwnBranch is compared with vcDraweeOwnBranch (1). Any other value takes the
    ''' other-branch path, which goes through local clearing.
    ''' </summary>
    Private Const vcDraweeOtherBranch As Byte = 0
    Private Const vcDraweeOwnBranch As Byte = 1

    Private Const vcOwnBank As Long = 999998
    Private Const vcOtherBank As Long = 999999

    ''' <summary>
    ''' fAddInOCCRecTable sets curSendPostage and curSendExchange. They are copied back into
    ''' RemtPostage and RemtAdjustment after a reload through GetRecord, because the reload
    ''' overwrites those properties with the stored column values.
    ''' </summary>
    Private curSendPostage As Decimal
    Private curSendComm As Decimal
    Private curSendExchange As Decimal
    ''' <summary>
    ''' BatchID is written to the row only when FillRs runs with operation type 1.
    ''' </summary>
    Private mvarBatchID As Integer


    Private mvarchqddalpha As String
    ''' <summary>
    ''' InsertUpdateRecord fills mvarNotAvailLocalClearing from the branch master and may force it
    ''' to 1 for bank nature 17 when the drawee's clearing branch is not applicable.
    ''' </summary>
    Private mvarNotAvailLocalClearing As Short

    ''' <summary>
    ''' Callers set OperationType before GetRecord as well, because it changes the Allow flags and
    ''' the result GetRecord returns.
    ''' </summary>
    Public Property OperationType() As EnumClass.EnICCOperationType
        Get
            OperationType = vOperationType
        End Get
        Set(ByVal Value As EnumClass.EnICCOperationType)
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

    Public Property iccType() As Short
        Get
            iccType = mvariccType
        End Get
        Set(ByVal Value As Short)
            mvariccType = Value
        End Set
    End Property

    Public Property ICCYear() As Integer
        Get
            ICCYear = mvarICCYear
        End Get
        Set(ByVal Value As Integer)
            mvarICCYear = Value
        End Set
    End Property

    Public Property ICCNumber() As Integer
        Get
            ICCNumber = mvarICCNumber
        End Get
        Set(ByVal Value As Integer)
            mvarICCNumber = Value
        End Set
    End Property

    Public Property ICCDate() As Object
        Get
            ICCDate = mvarICCDate
        End Get
        Set(ByVal Value As Object)
            mvarICCDate = Value
        End Set
    End Property

    Public Property ICCIndicator() As Short
        Get
            ICCIndicator = mvarICCIndicator
        End Get
        Set(ByVal Value As Short)
            mvarICCIndicator = Value
        End Set
    End Property

    Public Property DraweeonOwnBranch() As Short
        Get
            DraweeonOwnBranch = mvarDraweeonOwnBranch
        End Get
        Set(ByVal Value As Short)
            mvarDraweeonOwnBranch = Value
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

    Public Property AccountNumber() As Double
        Get
            AccountNumber = mvarAccountNumber
        End Get
        Set(ByVal Value As Double)
            mvarAccountNumber = Value
        End Set
    End Property

    Public Property YourReferance() As String
        Get
            YourReferance = mvarYourReferance
        End Get
        Set(ByVal Value As String)
            mvarYourReferance = Value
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

    Public Property DraweebankName() As String
        Get
            DraweebankName = mvardraweebankname
        End Get
        Set(ByVal Value As String)
            mvardraweebankname = Value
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

    Public Property recbank() As Long
        Get
            recbank = mvarrecbank
        End Get
        Set(ByVal Value As Long)
            mvarrecbank = Value
        End Set
    End Property

    Public Property recbranch() As Short
        Get
            recbranch = mvarrecbranch
        End Get
        Set(ByVal Value As Short)
            mvarrecbranch = Value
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

    Public Property sendpincode() As Integer
        Get
            sendpincode = mvarsendpincode
        End Get
        Set(ByVal Value As Integer)
            mvarsendpincode = Value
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

    Public Property chqddnumber() As String
        Get
            chqddnumber = mvarchqddnumber
        End Get
        Set(ByVal Value As String)
            mvarchqddnumber = Value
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

    Public Property CreditAmount() As Decimal
        Get
            CreditAmount = mvarCreditAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCreditAmount = Value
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

    Public Property nodenumber() As Short
        Get
            nodenumber = mvarNodeNumner
        End Get
        Set(ByVal Value As Short)
            mvarNodeNumner = Value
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

    Public Property CancelledDate() As Object
        Get
            CancelledDate = mvarCancelledDate
        End Get
        Set(ByVal Value As Object)
            mvarCancelledDate = Value
        End Set
    End Property

    Public Property CancellNode() As Short
        Get
            CancellNode = mvarCancellNode
        End Get
        Set(ByVal Value As Short)
            mvarCancellNode = Value
        End Set
    End Property

    Public Property ReceiveDate() As Object
        Get
            ReceiveDate = mvarReceiveDate
        End Get
        Set(ByVal Value As Object)
            mvarReceiveDate = Value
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

    Public Property Favouring() As String
        Get
            Favouring = mvarFavouring
        End Get
        Set(ByVal Value As String)
            mvarFavouring = Value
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

    Public Property RemtChqddNumber() As Integer
        Get
            RemtChqddNumber = mvarRemtChqddNumber
        End Get
        Set(ByVal Value As Integer)
            mvarRemtChqddNumber = Value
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

    Public Property RemtCommission() As Decimal
        Get
            RemtCommission = mvarRemtCommission
        End Get
        Set(ByVal Value As Decimal)
            mvarRemtCommission = Value
        End Set
    End Property

    Public Property RemtPostage() As Decimal
        Get
            RemtPostage = mvarRemtPostage
        End Get
        Set(ByVal Value As Decimal)
            mvarRemtPostage = Value
        End Set
    End Property

    Public Property RemtAdjustment() As Decimal
        Get
            RemtAdjustment = mvarRemtAdjustment
        End Get
        Set(ByVal Value As Decimal)
            mvarRemtAdjustment = Value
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

    Public Property ReturnReason() As String
        Get
            ReturnReason = mvarReturnReason
        End Get
        Set(ByVal Value As String)
            mvarReturnReason = Value
        End Set
    End Property

    Public Property ReturnDate() As Object
        Get
            ReturnDate = mvarreturndate
        End Get
        Set(ByVal Value As Object)
            mvarreturndate = Value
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

    Public Property NumberofChq() As Integer
        Get
            NumberofChq = mvarNumberofChq
        End Get
        Set(ByVal Value As Integer)
            mvarNumberofChq = Value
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

    Public Property RemittanceAuthorised() As Short
        Get
            RemittanceAuthorised = mvarRemittanceAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarRemittanceAuthorised = Value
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

    Public Property isChqRealisedAuthorised() As Short
        Get
            isChqRealisedAuthorised = mvarisChqRealisedAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarisChqRealisedAuthorised = Value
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

    Public Property isChqReturned() As Short
        Get
            isChqReturned = mvarisChqReturned
        End Get
        Set(ByVal Value As Short)
            mvarisChqReturned = Value
        End Set
    End Property

    Public Property isChqReturnedAuthorised() As Short
        Get
            isChqReturnedAuthorised = mvarisChqReturnedAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarisChqReturnedAuthorised = Value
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

    Public Property isChqRemitted() As Short
        Get
            isChqRemitted = mvarisChqRemitted
        End Get
        Set(ByVal Value As Short)
            mvarisChqRemitted = Value
        End Set
    End Property

    Public Property OCCNumber() As Integer
        Get
            OCCNumber = mvarOCCNumber
        End Get
        Set(ByVal Value As Integer)
            mvarOCCNumber = Value
        End Set
    End Property

    Public Property OCCYear() As Integer
        Get
            OCCYear = mvarOCCYear
        End Get
        Set(ByVal Value As Integer)
            mvarOCCYear = Value
        End Set
    End Property

    Public Property OCCType() As Short
        Get
            OCCType = mvarOCCType
        End Get
        Set(ByVal Value As Short)
            mvarOCCType = Value
        End Set
    End Property

    Public Property AllowEdit() As Boolean
        Get
            AllowEdit = mvarAllowEdit
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowEdit = Value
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

    Public Property AllowRealise() As Boolean
        Get
            AllowRealise = mvarAllowRealise
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowRealise = Value
        End Set
    End Property

    Public Property AllowRealiseAuthorise() As Boolean
        Get
            AllowRealiseAuthorise = mvarAllowRealiseAuthorise
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowRealiseAuthorise = Value
        End Set
    End Property

    Public Property AllowReceive() As Boolean
        Get
            AllowReceive = mvarAllowReceive
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowReceive = Value
        End Set
    End Property

    Public Property AllowReceiveAuthorise() As Boolean
        Get
            AllowReceiveAuthorise = mvarAllowReceiveAuthorise
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowReceiveAuthorise = Value
        End Set
    End Property

    Public Property AllowRemittance() As Boolean
        Get
            AllowRemittance = mvarAllowRemittance
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowRemittance = Value
        End Set
    End Property

    Public Property AllowRemittanceAuthorise() As Boolean
        Get
            AllowRemittanceAuthorise = mvarAllowRemittanceAuthorise
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowRemittanceAuthorise = Value
        End Set
    End Property

    Public Property BatchID() As Integer
        Get
            BatchID = mvarBatchID
        End Get
        Set(ByVal Value As Integer)
            mvarBatchID = Value
        End Set
    End Property

    Public Property chqddalpha() As String
        Get
            ' Appending "" turns a Nothing field into an empty string, so chqddalpha never hands
            ' Nothing to the cheque book or posting calls.
            chqddalpha = mvarchqddalpha & ""
        End Get
        Set(ByVal Value As String)
            mvarchqddalpha = Value
        End Set
    End Property

    Public Property NotAvailLocalClg() As Short
        Get
            NotAvailLocalClg = mvarNotAvailLocalClg
        End Get
        Set(ByVal Value As Short)
            mvarNotAvailLocalClg = Value
        End Set
    End Property

    Public Property IccRealisationRemarks() As String
        Get
            IccRealisationRemarks = mvariccrealisationremarks
        End Get
        Set(ByVal Value As String)
            mvariccrealisationremarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. DBNull becomes 0 for numbers and "" for text,
    ''' while dates keep DBNull. When rsMain is Nothing or has no rows it returns at once and leaves
    ''' the earlier values in place.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) = True Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub
            With rsMain.Rows(0)
                ' IIf evaluates both branches and returns Object, so each value is converted
                ' implicitly to the property's type. A column value that does not fit that type
                ' raises an error, which the Catch rethrows.
                Me.BranchCode = IIf(IsDBNull(.Item("branchcode")), 0, .Item("branchcode"))
                Me.iccType = IIf(IsDBNull(.Item("icctype")), 0, .Item("icctype"))
                Me.ICCYear = IIf(IsDBNull(.Item("iccyear")), 0, .Item("iccyear"))
                Me.ICCNumber = IIf(IsDBNull(.Item("iccnumber")), 0, .Item("iccnumber"))
                ' Dates stay DBNull rather than becoming 0, so IsDate and IsDateNull in FillRs and
                ' IsValid can tell an empty date apart from a real one.
                Me.ICCDate = IIf(IsDBNull(.Item("iccdate")), System.DBNull.Value, .Item("iccdate"))
                Me.ICCIndicator = IIf(IsDBNull(.Item("iccindicator")), 0, .Item("iccindicator"))
                Me.DraweeonOwnBranch = IIf(IsDBNull(.Item("draweeonownbranch")), 0, .Item("draweeonownbranch"))
                Me.bywhom = IIf(IsDBNull(.Item("bywhom")), "", .Item("bywhom"))
                Me.AccountNumber = IIf(IsDBNull(.Item("accountnumber")), 0, .Item("accountnumber"))
                Me.YourReferance = IIf(IsDBNull(.Item("yourreferance")), "", .Item("yourreferance"))
                Me.draweebankcode = IIf(IsDBNull(.Item("draweebankcode")), 0, .Item("draweebankcode"))
                Me.DraweebankName = IIf(IsDBNull(.Item("draweebankname")), "", .Item("draweebankname"))
                ' draweebranchname defaults to a single space instead of "". FillRs trims it
                ' before testing, so that space is still written back as DBNull.
                Me.draweebranchname = IIf(IsDBNull(.Item("draweebranchname")), " ", .Item("draweebranchname"))
                Me.draweebranchcode = IIf(IsDBNull(.Item("draweebranchcode")), 0, .Item("draweebranchcode"))
                Me.recbank = IIf(IsDBNull(.Item("recbank")), 0, .Item("recbank"))
                Me.recbranch = IIf(IsDBNull(.Item("recbranch")), 0, .Item("recbranch"))
                Me.sendbank = IIf(IsDBNull(.Item("sendbank")), "", .Item("sendbank"))
                Me.sendbranch = IIf(IsDBNull(.Item("sendbranch")), "", .Item("sendbranch"))
                Me.sendaddress1 = IIf(IsDBNull(.Item("sendaddress1")), "", .Item("sendaddress1"))
                Me.sendaddress2 = IIf(IsDBNull(.Item("sendaddress2")), "", .Item("sendaddress2"))
                Me.sendaddress3 = IIf(IsDBNull(.Item("sendaddress3")), "", .Item("sendaddress3"))
                Me.sendcity = IIf(IsDBNull(.Item("sendcity")), "", .Item("sendcity"))
                Me.sendpincode = IIf(IsDBNull(.Item("sendpincode")), 0, .Item("sendpincode"))
                Me.chqddindicator = IIf(IsDBNull(.Item("chqddindicator")), "", .Item("chqddindicator"))
                Me.chqddnumber = IIf(IsDBNull(.Item("chqddnumber")), "", .Item("chqddnumber"))
                Me.chqdddate = IIf(IsDBNull(.Item("chqdddate")), System.DBNull.Value, .Item("chqdddate"))
                Me.CreditAmount = IIf(IsDBNull(.Item("creditamount")), 0, .Item("creditamount"))
                Me.pay = IIf(IsDBNull(.Item("pay")), "", .Item("pay"))
                Me.nodenumber = IIf(IsDBNull(.Item("nodenumber")), 0, .Item("nodenumber"))
                Me.cancelledoperator = IIf(IsDBNull(.Item("cancelledoperator")), 0, .Item("cancelledoperator"))
                Me.cancelledsupervisor = IIf(IsDBNull(.Item("cancelledsupervisor")), 0, .Item("cancelledsupervisor"))
                Me.CancelledDate = IIf(IsDBNull(.Item("cancelleddate")), System.DBNull.Value, .Item("cancelleddate"))
                Me.CancellNode = IIf(IsDBNull(.Item("cancellnode")), 0, .Item("cancellnode"))
                Me.ReceiveDate = IIf(IsDBNull(.Item("receivedate")), System.DBNull.Value, .Item("receivedate"))
                Me.realisedate = IIf(IsDBNull(.Item("realisedate")), System.DBNull.Value, .Item("realisedate"))
                Me.remtglno = IIf(IsDBNull(.Item("remtglno")), 0, .Item("remtglno"))
                Me.remmittancebank = IIf(IsDBNull(.Item("remmittancebank")), "", .Item("remmittancebank"))
                Me.remmittancebranch = IIf(IsDBNull(.Item("remmittancebranch")), "", .Item("remmittancebranch"))
                Me.Favouring = IIf(IsDBNull(.Item("favouring")), "", .Item("favouring"))
                Me.remtchqddindicator = IIf(IsDBNull(.Item("remtchqddindicator")), 0, .Item("remtchqddindicator"))
                Me.RemtChqddNumber = IIf(IsDBNull(.Item("remtchqddnumber")), 0, .Item("remtchqddnumber"))
                Me.remtchqdddate = IIf(IsDBNull(.Item("remtchqdddate")), System.DBNull.Value, .Item("remtchqdddate"))
                Me.RemtCommission = IIf(IsDBNull(.Item("remtcommission")), 0, .Item("remtcommission"))
                Me.RemtPostage = IIf(IsDBNull(.Item("remtpostage")), 0, .Item("remtpostage"))
                Me.RemtAdjustment = IIf(IsDBNull(.Item("remtadjustment")), 0, .Item("remtadjustment"))
                Me.remtamount = IIf(IsDBNull(.Item("remtamount")), 0, .Item("remtamount"))
                Me.remtsupervisor = IIf(IsDBNull(.Item("remtsupervisor")), 0, .Item("remtsupervisor"))
                Me.remtoperator = IIf(IsDBNull(.Item("remtoperator")), 0, .Item("remtoperator"))
                Me.remtremark = IIf(IsDBNull(.Item("remtremark")), "", .Item("remtremark"))
                Me.remtnode = IIf(IsDBNull(.Item("remtnode")), 0, .Item("remtnode"))
                Me.ReturnReason = IIf(IsDBNull(.Item("returnreason")), "", .Item("returnreason"))
                Me.ReturnDate = IIf(IsDBNull(.Item("returndate")), System.DBNull.Value, .Item("returndate"))
                Me.returnoperator = IIf(IsDBNull(.Item("returnoperator")), 0, .Item("returnoperator"))
                Me.returnsupervisor = IIf(IsDBNull(.Item("returnsupervisor")), 0, .Item("returnsupervisor"))
                Me.returnnode = IIf(IsDBNull(.Item("returnnode")), 0, .Item("returnnode"))
                Me.Operator_Renamed = IIf(IsDBNull(.Item("operator")), 0, .Item("operator"))
                Me.Supervisor = IIf(IsDBNull(.Item("supervisor")), 0, .Item("supervisor"))
                Me.VoucherNumber = IIf(IsDBNull(.Item("vouchernumber")), 0, .Item("vouchernumber"))
                Me.ClearingType = IIf(IsDBNull(.Item("clearingtype")), 0, .Item("clearingtype"))
                Me.schedulealpha = IIf(IsDBNull(.Item("schedulealpha")), "", .Item("schedulealpha"))
                Me.schedulenumber = IIf(IsDBNull(.Item("schedulenumber")), "", .Item("schedulenumber"))
                Me.NumberofChq = IIf(IsDBNull(.Item("numberofchq")), 0, .Item("numberofchq"))
                Me.realisationauthorised = IIf(IsDBNull(.Item("realisationauthorised")), 0, .Item("realisationauthorised"))
                Me.RemittanceAuthorised = IIf(IsDBNull(.Item("remittanceauthorised")), 0, .Item("remittanceauthorised"))
                Me.BaseType = IIf(IsDBNull(.Item("basetype")), 0, .Item("basetype"))

                ' The status flags are read with mixed-case names. DataRow lookup by column name
                ' falls back to a case-insensitive match, so these names find the lower-case
                ' columns that FillRs writes.
                Me.isChqReceived = IIf(IsDBNull(.Item("isChqReceived")), 0, .Item("isChqReceived"))
                Me.IsChqReceivedAuthorised = IIf(IsDBNull(.Item("isChqReceivedAuthorised")), 0, .Item("isChqReceivedAuthorised"))
                Me.isChqRealised = IIf(IsDBNull(.Item("isChqRealised")), 0, .Item("isChqRealised"))
                Me.isChqRealisedAuthorised = IIf(IsDBNull(.Item("isChqRealisedAuthorised")), 0, .Item("isChqRealisedAuthorised"))
                Me.isBookingAuthorised = IIf(IsDBNull(.Item("isBookingAuthorised")), 0, .Item("isBookingAuthorised"))
                Me.isChqRemitted = IIf(IsDBNull(.Item("isChqRemitted")), 0, .Item("isChqRemitted"))
                Me.isChqReturned = IIf(IsDBNull(.Item("isChqReturned")), 0, .Item("isChqReturned"))
                Me.isChqReturnedAuthorised = IIf(IsDBNull(.Item("isChqReturnedAuthorised")), 0, .Item("isChqReturnedAuthorised"))
                Me.isChqCanceled = IIf(IsDBNull(.Item("ischqcanceled")), 0, .Item("ischqcanceled"))
                Me.isChqCanceledAuthorised = IIf(IsDBNull(.Item("ischqcanceledAuthorised")), 0, .Item("ischqcanceledAuthorised"))

                ' The OCC type, number and year together identify the outward record at the
                ' receiving branch. fIsOCCInICC, fIsOCCInOCC, fAddInOCCRecTable and
                ' fMarkAsICCRecInOCC all key on these three values.
                Me.OCCType = IIf(IsDBNull(.Item("OCCtype")), 0, .Item("OCCtype"))
                Me.OCCNumber = IIf(IsDBNull(.Item("occnumber")), 0, .Item("occnumber"))
                Me.OCCYear = IIf(IsDBNull(.Item("occyear")), 0, .Item("occyear"))
                Me.BatchID = IIf(IsDBNull(.Item("BatchID")), 0, .Item("BatchID"))
                Me.chqddalpha = IIf(IsDBNull(.Item("chqddalpha")), "", .Item("chqddalpha"))
                Me.IccRealisationRemarks = IIf(IsDBNull(.Item("IccRealisationRemarks")), "", .Item("IccRealisationRemarks"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties back into row 0 for the stage named by OperationType. Each case
    ''' touches only its own columns, so columns of other stages keep whatever the row already held.
    ''' Zero numbers and empty strings are mostly stored as DBNull.
    ''' </summary>
    Private Sub FillRs()
        Try
            If IsNothing(rsMain) = True Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub
            With rsMain.Rows(0)
                Select Case OperationType
                    ' The booking case writes every entry column. A zero or empty property becomes
                    ' DBNull, except draweeonownbranch, draweebankcode, draweebranchcode and
                    ' chqddindicator, which keep 0, and bywhom, which keeps "".
                    Case 1, EnumClass.EnICCOperationType.ICCBooking
                        .Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                        .Item("iccType") = IIf(iccType = 0, System.DBNull.Value, iccType)
                        ' iccyear comes from the year part of the bank's YearEndDate, not from the
                        ' ICCYear property. mBankParameters must therefore exist, which the
                        ' constructor ensures, and GetRecord on it is called each time.
                        mBankParameters.GetRecord()
                        .Item("iccyear") = CDate(mBankParameters.YearEndDate).Year
                        .Item("Iccnumber") = IIf(ICCNumber = 0, System.DBNull.Value, ICCNumber)
                        ' ICCDate is stored as held, so a DBNull ICCDate clears the column.
                        .Item("Iccdate") = ICCDate
                        .Item("draweeonownbranch") = IIf(DraweeonOwnBranch = 0, 0, DraweeonOwnBranch)
                        .Item("bywhom") = IIf(bywhom = "", "", bywhom)
                        .Item("accountnumber") = IIf(AccountNumber = 0, System.DBNull.Value, AccountNumber)
                        .Item("yourreferance") = IIf(YourReferance = "", System.DBNull.Value, YourReferance)
                        .Item("draweebankcode") = IIf(draweebankcode = 0, 0, draweebankcode)
                        ' Names are cut to their first 50 characters and then trimmed. A
                        ' 60-character bank name is stored as its first 50 characters, and a blank
                        ' name as DBNull.
                        .Item("draweebankname") = IIf(Trim(DraweebankName) = "", System.DBNull.Value, Trim(Mid(DraweebankName, 1, 50)))
                        .Item("draweebranchname") = IIf(Trim(draweebranchname) = "", System.DBNull.Value, Trim(Mid(draweebranchname, 1, 50)))
                        .Item("draweebranchcode") = IIf(draweebranchcode = 0, 0, draweebranchcode)
                        .Item("recbank") = IIf(recbank = 0, System.DBNull.Value, recbank)
                        .Item("recbranch") = IIf(recbranch = 0, System.DBNull.Value, recbranch)
                        .Item("sendbank") = IIf(sendbank = "", System.DBNull.Value, sendbank)
                        .Item("sendbranch") = IIf(sendbranch = "", System.DBNull.Value, sendbranch)
                        .Item("sendaddress1") = IIf(sendaddress1 = "", System.DBNull.Value, sendaddress1)
                        .Item("sendaddress2") = IIf(sendaddress2 = "", System.DBNull.Value, sendaddress2)
                        .Item("sendaddress3") = IIf(sendaddress3 = "", System.DBNull.Value, sendaddress3)
                        .Item("sendcity") = IIf(sendcity = "", System.DBNull.Value, sendcity)
                        .Item("sendpincode") = IIf(sendpincode = 0, System.DBNull.Value, sendpincode)
                        .Item("chqddindicator") = IIf(chqddindicator = 0, 0, chqddindicator)
                        .Item("chqddnumber") = IIf(chqddnumber = "", System.DBNull.Value, chqddnumber)
                        ' When chqdddate is not a valid date the column is left as it was, so an
                        ' update keeps the earlier cheque date instead of clearing it.
                        If IsDate(chqdddate) Then
                            .Item("chqdddate") = chqdddate
                        End If
                        .Item("creditamount") = IIf(CreditAmount = 0, System.DBNull.Value, CreditAmount)
                        .Item("pay") = IIf(pay = "", System.DBNull.Value, pay)
                        .Item("clearingtype") = IIf(ClearingType = 0, System.DBNull.Value, ClearingType)
                        .Item("nodenumber") = IIf(nodenumber = 0, System.DBNull.Value, nodenumber)
                        ' CDate accepts a date or date text. Anything IsDate rejects, including
                        ' DBNull, is stored as DBNull.
                        .Item("receivedate") = IIf(IsDate(ReceiveDate) = False, System.DBNull.Value, CDate(ReceiveDate))
                        .Item("operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
                        .Item("basetype") = IIf(BaseType = 0, System.DBNull.Value, BaseType)
                        .Item("OCCType") = IIf(OCCType = 0, System.DBNull.Value, OCCType)
                        .Item("OCCNumber") = IIf(OCCNumber = 0, System.DBNull.Value, OCCNumber)
                        .Item("OCCYear") = IIf(OCCYear = 0, System.DBNull.Value, OCCYear)
                        .Item("remtremark") = IIf(remtremark = "", System.DBNull.Value, remtremark)
                        ' The booking (operation type 1, ICCBooking) also stamps the entry status,
                        ' the batch and the cheque alpha.
                        If OperationType = 1 Then
                            .Item("iccindicator") = vcStatusEntry
                            .Item("BatchID") = mvarBatchID
                            .Item("chqddalpha") = mvarchqddalpha
                        End If
                    ' Booking authorisation always writes status 1, the supervisor and the
                    ' authorised flag. A cheque on this branch (DraweeonOwnBranch 1) is taken as
                    ' received and realised at once and leaves through Exit Select. Any other
                    ' drawee only gets the two received flags after the If.
                    Case EnumClass.EnICCOperationType.ICCBookingAuthorise
                        .Item("Iccindicator") = vcSTATUSENTRYAUTHORISE
                        .Item("supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
                        .Item("isbookingauthorised") = 1
                        Me.isBookingAuthorised = 1
                        If DraweeonOwnBranch = 1 Then


                            .Item("ischqreceived") = 1
                            .Item("ischqrealised") = 1
                            .Item("ischqreceivedauthorised") = 1
                            .Item("ischqrealisedauthorised") = 1
                            ' The remittance charges come from the properties, which the caller
                            ' sets or fAddInOCCRecTable fills. The supervisor is also recorded as
                            ' remittance operator.
                            .Item("remtcommission") = IIf(RemtCommission = 0, System.DBNull.Value, RemtCommission)
                            .Item("remtpostage") = IIf(RemtPostage = 0, System.DBNull.Value, RemtPostage)
                            .Item("remtadjustment") = IIf(RemtAdjustment = 0, System.DBNull.Value, RemtAdjustment)
                            .Item("remtamount") = IIf(remtamount = 0, System.DBNull.Value, remtamount)
                            .Item("remtoperator") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
                            ' With bank nature 11 the status moves to 7 only when recbank is
                            ' vcOwnBank; otherwise it stays at 1. Any other nature moves it to 5.
                            ' For example, nature 11 with recbank 999998 gives 7, and nature 11
                            ' with another receiving bank keeps 1.
                            If GetBankNature() = 11 Then
                                If recbank = vcOwnBank And DraweeonOwnBranch = 1 Then
                                    .Item("iccindicator") = vcSTATUSREMITTANCEAUTHORISE
                                End If
                            Else
                                .Item("iccindicator") = vcSTATUSREALISEAUTHORISE
                            End If


                            ' Only bank nature 17 marks realisation as authorised at this step.
                            If DraweeonOwnBranch = 1 And GetBankNature() = 17 Then
                                .Item("realisationauthorised") = 1
                            End If
                            ' The receive date doubles as the realise date, because receipt and
                            ' realisation happen together for an own-branch cheque.
                            .Item("realisedate") = ReceiveDate


                            ' Exit Select stops the own-branch path from running the received-only
                            ' lines below.
                            Exit Select

                        End If

                        ' Other-branch drawee: only the received flags are set here.
                        ' InsertUpdateRecord can clear them again after FillRs when local clearing
                        ' is not available.
                        .Item("ischqreceived") = 1
                        .Item("ischqreceivedauthorised") = 1
                    ' Status 9 is written, and the OCC link is zeroed with 0 rather than DBNull,
                    ' so a zeroed link reads back as 0.
                    Case EnumClass.EnICCOperationType.ICCCancelled
                        .Item("iccindicator") = 9
                        .Item("supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
                        .Item("isbookingauthorised") = 1
                        .Item("OCCType") = 0
                        .Item("OCCNumber") = 0
                        .Item("OCCYear") = 0
                    ' Receive entry and receive authorise each move only the status (2, then 3)
                    ' and set one flag. No other columns change.
                    Case EnumClass.EnICCOperationType.ReceiveEntry
                        .Item("iccindicator") = 2
                        .Item("isChqReceived") = 1
                    Case EnumClass.EnICCOperationType.ReceiveAuthorise
                        .Item("iccindicator") = 3
                        .Item("isChqReceivedAuthorised") = 1
                    ' The realisation details are always written. A cheque on this branch stops at
                    ' status 4 and waits for authorisation. Any other drawee is marked
                    ' realised-authorised, with status 7 and realisationauthorised 1, in the same
                    ' write.
                    Case EnumClass.EnICCOperationType.ReaziliseEntry
                        .Item("iccindicator") = 4
                        .Item("isChqRealised") = 1
                        If DraweeonOwnBranch <> 1 Then
                            .Item("isChqRealisedAuthorised") = 1

                        End If

                        .Item("realisedate") = realisedate
                        .Item("vouchernumber") = IIf(VoucherNumber = 0, System.DBNull.Value, VoucherNumber)
                        .Item("schedulealpha") = IIf(schedulealpha = "", System.DBNull.Value, schedulealpha)
                        .Item("schedulenumber") = IIf(schedulenumber = "", System.DBNull.Value, schedulenumber)
                        .Item("numberofchq") = IIf(NumberofChq = 0, System.DBNull.Value, NumberofChq)
                        .Item("ischqreceived") = 1
                        .Item("ischqreceivedauthorised") = 1
                        If DraweeonOwnBranch <> 1 Then


                            .Item("iccindicator") = 7
                            .Item("realisationauthorised") = 1

                        End If

                    ' Realise authorise marks received and realised-authorised. Only bank nature
                    ' 11 replaces realisedate with the branch working date from FetchWorkingDate;
                    ' other natures keep the stored date.
                    Case EnumClass.EnICCOperationType.ReaziliseAuthorise
                        .Item("iccindicator") = 7
                        .Item("realisationauthorised") = 1
                        .Item("ischqreceived") = 1
                        .Item("ischqreceivedauthorised") = 1

                        .Item("iccindicator") = 5
                        .Item("isChqRealisedAuthorised") = 1
                        If GetBankNature() = 11 Then
                            .Item("realisedate") = FetchWorkingDate(Me.BranchCode)
                        End If

                    ' Copies the remittance details, storing zero or empty values as DBNull.
                    ' remtchqdddate is written as held, so DBNull stays DBNull. InsertUpdateRecord
                    ' also reuses this case to add the remittance columns during realise authorise
                    ' for an own-bank receiver.
                    Case EnumClass.EnICCOperationType.ICCRemittanceEntry
                        .Item("remtglno") = IIf(remtglno = 0, System.DBNull.Value, remtglno)
                        .Item("remmittancebank") = IIf(remmittancebank = "", System.DBNull.Value, remmittancebank)
                        .Item("remmittancebranch") = IIf(remmittancebranch = "", System.DBNull.Value, remmittancebranch)
                        .Item("favouring") = IIf(Favouring = "", System.DBNull.Value, Favouring)
                        .Item("remtchqddindicator") = IIf(remtchqddindicator = 0, System.DBNull.Value, remtchqddindicator)
                        .Item("remtchqddnumber") = IIf(RemtChqddNumber = 0, System.DBNull.Value, RemtChqddNumber)
                        .Item("remtchqdddate") = remtchqdddate
                        .Item("remtcommission") = IIf(RemtCommission = 0, System.DBNull.Value, RemtCommission)
                        .Item("remtpostage") = IIf(RemtPostage = 0, System.DBNull.Value, RemtPostage)
                        .Item("remtadjustment") = IIf(RemtAdjustment = 0, System.DBNull.Value, RemtAdjustment)
                        .Item("remtamount") = IIf(remtamount = 0, System.DBNull.Value, remtamount)
                        .Item("remtoperator") = IIf(remtoperator = 0, System.DBNull.Value, remtoperator)
                        .Item("remtnode") = IIf(remtnode = 0, System.DBNull.Value, remtnode)
                        .Item("ischqremitted") = 1
                        .Item("iccindicator") = 6
                    ' Remittance authorise records status 7 and the remittance supervisor, and
                    ' copies realisedate from the property.
                    Case EnumClass.EnICCOperationType.ICCRemittanceAuthorise
                        .Item("iccindicator") = 7
                        .Item("remtsupervisor") = IIf(remtsupervisor = 0, System.DBNull.Value, remtsupervisor)
                        .Item("iccindicator") = 7

                        .Item("realisedate") = realisedate

                    ' The return date is the branch working date from FetchWorkingDate, not the
                    ' ReturnDate property. The booking is also marked authorised.
                    Case EnumClass.EnICCOperationType.ICCReturnEntry
                        .Item("iccindicator") = 11
                        .Item("returnreason") = IIf(ReturnReason = "", System.DBNull.Value, ReturnReason)
                        .Item("returndate") = FetchWorkingDate(Me.BranchCode)
                        .Item("returnoperator") = IIf(returnoperator = 0, System.DBNull.Value, returnoperator)
                        .Item("returnnode") = IIf(returnnode = 0, System.DBNull.Value, returnnode)
                        .Item("returnsupervisor") = IIf(returnoperator = 0, System.DBNull.Value, returnoperator)
                        .Item("ischqReturned") = 1
                        .Item("isbookingauthorised") = 1

                    ' Return authorise records the supervisor, sets returnauthorised and the
                    ' returned-authorised flag, and sets status 10.
                    Case EnumClass.EnICCOperationType.ICCReturnAuthorise
                        .Item("returnsupervisor") = IIf(returnsupervisor = 0, System.DBNull.Value, returnsupervisor)
                        .Item("returnauthorised") = 1
                        .Item("isChqReturnedAuthorised") = 1
                        .Item("iccindicator") = 10
                    ' Remittance cancel sets status 10 and clears the remitted flag, so GetRecord
                    ' allows a remittance entry again.
                    Case EnumClass.EnICCOperationType.ICCRemittanceCancel
                        .Item("iccindicator") = 10
                        .Item("ischqremitted") = 0
                    ' Cancel entry records who cancelled, when and from which node, and sets the
                    ' cancelled flag. The status column is not changed here.
                    Case EnumClass.EnICCOperationType.ICCCanceledEntry
                        .Item("cancelledoperator") = IIf(cancelledoperator = 0, System.DBNull.Value, cancelledoperator)
                        .Item("cancelledsupervisor") = IIf(cancelledsupervisor = 0, System.DBNull.Value, cancelledsupervisor)
                        .Item("cancelleddate") = CancelledDate
                        .Item("cancellnode") = IIf(CancellNode = 0, System.DBNull.Value, CancellNode)
                        .Item("ischqcanceled") = 1
                    Case EnumClass.EnICCOperationType.ICCCanceledAuthorise
                        .Item("ischqcanceledauthorised") = 1
                    ' Cancel delete undoes a cancel entry: it clears the flag and puts the status
                    ' back to entry (0).
                    Case EnumClass.EnICCOperationType.ICCCancelDelete
                        .Item("ischqcanceled") = 0
                        .Item("iccindicator") = 0
                    ' A dishonoured cheque is handled in a single write that combines booking
                    ' authorisation, receipt, realisation, return entry and return authorisation.
                    ' Status 10 is assigned after 11, so the row is left at 10.
                    Case EnumClass.EnICCOperationType.IccDishonored
                        .Item("supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
                        .Item("isbookingauthorised") = 1
                        .Item("ischqreceived") = 1
                        .Item("ischqrealised") = 1
                        .Item("ischqreceivedauthorised") = 1
                        .Item("ischqrealisedauthorised") = 1

                        .Item("iccindicator") = 11
                        .Item("returnreason") = IIf(ReturnReason = "", System.DBNull.Value, ReturnReason)
                        .Item("returndate") = FetchWorkingDate(Me.BranchCode)
                        .Item("returnoperator") = IIf(returnoperator = 0, System.DBNull.Value, returnoperator)
                        .Item("returnnode") = IIf(returnnode = 0, System.DBNull.Value, returnnode)


                        .Item("ischqReturned") = 1
                        .Item("isbookingauthorised") = 1
                        .Item("returnsupervisor") = IIf(returnsupervisor = 0, System.DBNull.Value, returnsupervisor)
                        .Item("isChqReturnedAuthorised") = 1
                        .Item("iccindicator") = 10
                        .Item("remtcommission") = IIf(RemtCommission = 0, System.DBNull.Value, RemtCommission)
                        .Item("remtpostage") = IIf(RemtPostage = 0, System.DBNull.Value, RemtPostage)


                End Select
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the helper business objects. The field initializers at the end of the class have
    ''' already created one set before the constructor body runs, so this call replaces them with
    ''' new instances.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Try
            mBillsControlBranch = New bBillsControlBranch
            mBillsControl = New bBillsControl
            mAccounts = New bAccounts
            mBranchMaster = New bBranchMaster
            mBankMaster = New bBankMaster
            mClearingBanks = New bClearingBanks
            mClearingBranch = New bClearingBranches
            mChequeBook = New bChequeBook
            mReturnReason = New breturnreason
            mBankParameters = New bBankParameters
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Class_Initialize_Renamed", g_modName)
        End Try
    End Sub

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Terminate_Renamed()
        Try
            mBillsControlBranch = Nothing
            mBillsControl = Nothing
            mAccounts = Nothing
            mBranchMaster = Nothing
            mBankMaster = Nothing
            mClearingBanks = Nothing
            mClearingBranch = Nothing
            mChequeBook = Nothing
            mReturnReason = Nothing
            mBankParameters = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Class_Initialize_Renamed", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' These helpers are public. After a successful GetRecord, callers can read the bills control,
    ''' bills control branch, account and cheque-book data loaded for the current record.
    ''' </summary>
    Public mClearingBanks As New bClearingBanks
    Public mClearingBranch As New bClearingBranches
    Public mBillsControlBranch As New bBillsControlBranch
    Public mBillsControl As New bBillsControl
    Public mAccounts As New bAccounts
    Public mBankMaster As New bBankMaster
    Public mBranchMaster As New bBranchMaster
    Public mChequeBook As New bChequeBook
    Public mReturnReason As New breturnreason
    Public mBankParameters As New bBankParameters


    Public Sub SaveAll()

    End Sub

    Public Sub AbortAll()

    End Sub

    ''' <summary>
    ''' Loads one ICC by branch, bills control code, number and year into rsMain and the properties,
    ''' then loads the related records. It then sets Allow flags and messages from the current
    ''' OperationType. Returns True only when the row exists and no stage rule rejected it. Some
    ''' rules only add a message and keep True, so check ErrorStr too.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Short, ByVal ICCNumber As Integer, ByVal pyear As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean


        Dim varResult As Boolean

        Dim pOCC As New dICC

        Try
            ' Clearing ErrorStr here means the messages describe this load only. The reloads
            ' inside InsertUpdateRecord and ICCRealizationForNotLocalClearing also wipe any
            ' message built before them.
            ErrorStr = ""

            pOCC = New dICC
            ' When no row is found, FillProperties is skipped. The properties keep the previous
            ' record's values while the function returns False.
            rsMain = pOCC.GetRecord(pBranchCode, pBillCtrlCode, ICCNumber, pyear, Nothing)
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                varResult = True
            End If

            If varResult Then
                mBillsControlBranch.GetRecord(pBranchCode, pBillCtrlCode)
                mBillsControl.GetRecord(pBillCtrlCode)
                ' mAccounts is loaded from the AccountNumber just filled in, so this must follow
                ' FillProperties.
                mAccounts.GetRecord(AccountNumber, Nothing, 0, 0, True, True)
                If chqddindicator = 2 Then
                    ' The cheque leaf is looked up only for indicator 2. CInt raises an error here
                    ' if chqddnumber is not numeric.
                    mChequeBook.GetRecordForTransaction(pBranchCode, AccountNumber, CInt(chqddnumber), chqddalpha)
                End If
            End If

            AllowEdit = False
            AllowDelete = False
            ' An already authorised booking gets Msg0865, but the result stays True. Callers must
            ' also check ErrorStr before letting the user edit.
            If OperationType = EnumClass.EnICCOperationType.ICCBooking Then
                If isBookingAuthorised = 1 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0865")
                    AllowEdit = False
                    AllowDelete = False
                End If
            ElseIf OperationType = EnumClass.EnICCOperationType.ICCBookingAuthorise Then
                ' Booking authorisation is refused when the authorised flag is -1 or the status is
                ' 9, the cancelled code. The result is then False.
                If isBookingAuthorised = -1 Or ICCIndicator = 9 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0866")
                    AllowEdit = False
                    varResult = False
                End If
            ElseIf OperationType = EnumClass.EnICCOperationType.ReceiveEntry Then
                ' Receipt is allowed only after the booking is authorised and before the cheque is
                ' received.
                If isBookingAuthorised = 1 Then
                    If isChqReceived <> 1 Then
                        AllowReceive = True


                    Else
                        AllowReceive = False
                    End If
                Else
                    AllowReceive = False
                End If
            ElseIf OperationType = EnumClass.EnICCOperationType.ReceiveAuthorise Then
                ' Each later stage needs the stage before it done and its own stage not yet done:
                ' receipt before receive-authorise, receive-authorised before realise, realised
                ' before realise-authorise.
                If isChqReceived = 1 And Not IsChqReceivedAuthorised = 1 Then
                    AllowReceiveAuthorise = True
                Else
                    AllowReceiveAuthorise = False
                End If
            ElseIf OperationType = EnumClass.EnICCOperationType.ReaziliseEntry Then
                If IsChqReceivedAuthorised = 1 And Not isChqRealised = 1 Then
                    AllowRealise = True
                Else
                    AllowRealise = False
                End If
            ElseIf OperationType = EnumClass.EnICCOperationType.ReaziliseAuthorise Then
                If isChqRealised = 1 And Not isChqRealisedAuthorised = 1 Then
                    AllowRealiseAuthorise = True
                Else
                    AllowRealiseAuthorise = False
                End If
            ElseIf OperationType = EnumClass.EnICCOperationType.ICCRemittanceEntry Then
                ' Remittance needs realisation authorised and the cheque neither remitted nor
                ' returned. Otherwise one message is chosen, checked in order: remitted, returned,
                ' realised but not authorised, not realised. A remitted and also returned record
                ' therefore reports only remitted.
                If isChqRealisedAuthorised = 1 And Not isChqRemitted = 1 And Not isChqReturned = 1 Then
                    AllowRemittance = True
                Else
                    If isChqRemitted = 1 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0867") & vcRECORDDELIMITER 'already remitted
                    ElseIf isChqReturned = 1 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0828") & vcRECORDDELIMITER 'already returned
                    ElseIf isChqRealised = 1 Then
                        If isChqRealisedAuthorised <> 1 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0868") & vcRECORDDELIMITER 'realise not authorised
                        End If
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0869") & vcRECORDDELIMITER 'not realised
                    End If
                    AllowRemittance = False
                End If
            ElseIf OperationType = EnumClass.EnICCOperationType.ICCRemittanceAuthorise Then
                ' Remittance authorisation needs a remitted cheque whose remittance is not yet
                ' authorised. Any other state appends Msg0870.
                If isChqRemitted = 1 And Not RemittanceAuthorised = 1 Then
                    AllowRemittanceAuthorise = True
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0870") & vcRECORDDELIMITER 'not dispached
                    AllowRemittanceAuthorise = False
                End If
            ElseIf OperationType = EnumClass.EnICCOperationType.ICCCanceledEntry Then
                ' Cancel entry is refused once the booking is authorised, or when the record is
                ' already cancelled. The already-cancelled message replaces ErrorStr instead of
                ' being appended.
                If isBookingAuthorised = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0871") & vcRECORDDELIMITER & GetBusinessMessage(BusinessResource.CommonResource, "Msg0872") & vcRECORDDELIMITER  'already booking is authorised
                    varResult = False
                ElseIf isChqCanceled = 1 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0873") & vcRECORDDELIMITER  'already canceled
                    varResult = False
                End If
            ElseIf OperationType = EnumClass.EnICCOperationType.ICCReturnEntry Then
                ' Return entry needs an authorised booking (flag not 0) and a record that is not
                ' cancelled.
                If isBookingAuthorised = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0874") & vcRECORDDELIMITER 'booking is not authorised
                    varResult = False
                ElseIf isChqCanceled = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0875") & vcRECORDDELIMITER 'already canceled
                    varResult = False
                End If
            ElseIf OperationType = EnumClass.EnICCOperationType.ICCReturnAuthorise Then


            End If
            pOCC = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try

        GetRecord = varResult
    End Function

    ''' <summary>
    ''' Saves the record for the current stage. It runs stage pre-checks into ErrorStr and stops if
    ''' any text is present. It then gets a new number on Insert, checks the balance on booking
    ''' authorisation, and decides local clearing. Next it calls FillRs and writes through dICC,
    ''' then runs follow-up work: postings, OCC receive and marking, reversals and alerts. For
    ''' updates, GetRecord must have loaded rsMain first.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim NewNumber As Integer
        Dim varResult As Boolean
        Dim varAmount As Decimal
        Dim pOCC As New dICC

        Try
            If OperationType = EnumClass.EnICCOperationType.ICCBooking Then
                ' A booking whose authorised flag is -1 adds Msg0779 and Msg0876 and is then
                ' stopped by the ErrorStr check below.
                If Me.isBookingAuthorised = -1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0779") & "|" & ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0876") & "|"  'Booking is already authorised. Modification not possible
                End If
            ElseIf OperationType = EnumClass.EnICCOperationType.ICCCanceledEntry Then
                If Me.isBookingAuthorised = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0877") & vcRECORDDELIMITER
                End If
                ' The current operator is recorded as the cancelling operator. FillRs writes it in
                ' the cancel entry case.
                Me.cancelledoperator = Me.Operator_Renamed
            ElseIf OperationType = EnumClass.EnICCOperationType.ICCCanceledAuthorise Then
                ' For cancel authorisation the current operator becomes the cancelled supervisor,
                ' and the property flag is raised.
                Me.cancelledsupervisor = Me.Operator_Renamed
                Me.isChqCanceledAuthorised = 1
            ElseIf OperationType = EnumClass.EnICCOperationType.ICCBookingAuthorise Then
                ' Authorising a booking that is already authorised returns False at once with
                ' Msg0878, before anything is written.
                If isBookingAuthorised = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0878") & vcRECORDDELIMITER
                    InsertUpdateRecord = False
                    Exit Function
                End If
                ' For a cheque on this branch, the properties are set to match the flags FillRs
                ' writes, so later steps in this call see it as received and realised.
                If DraweeonOwnBranch = 1 Then

                    isChqReceived = 1
                    isChqRealised = 1
                    IsChqReceivedAuthorised = 1
                    isChqRealisedAuthorised = 1
                End If
            End If

            ' Any text in ErrorStr stops the save here, including text left from earlier calls.
            ' Nothing has been written yet at this point.
            If ErrorStr <> "" Then
                InsertUpdateRecord = False
                Exit Function
            End If
            pOCC = New dICC
            If rsMain Is Nothing = True Then
                rsMain = New DataTable
            End If


            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' On Insert, rsMain is fetched again through dICC and a new row is added, so
                ' FillRs writes into a row that will be inserted.
                rsMain = pOCC.GetRecord(0, 0, 0, 0, Nothing)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' The next number comes from the branch bills control record matched by base type
                ' and calling code. The counter is saved back before the ICC row is written. When
                ' no record matches, NewNumber stays 0 and the call returns False with Msg0781.
                mBillsControl.GetRecord(Me.iccType)
                If mBillsControlBranch.GetRecForBasenCallCode(Me.BaseType, mBillsControl.callingCode, Me.BranchCode) = True Then
                    NewNumber = mBillsControlBranch.fGetNextOCCOBCNumber(BranchCode, Me.iccType)
                    mBillsControlBranch.lastrunningNo = NewNumber
                    With mBillsControl
                        mBillsControlBranch.BaseType = mBillsControl.BaseType
                        mBillsControlBranch.callingCode = mBillsControl.callingCode
                        mBillsControlBranch.lastrunningNo = NewNumber
                        varResult = mBillsControlBranch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    End With
                End If
                If NewNumber = 0 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0781") & vcRECORDDELIMITER  'Failed to get lot number 
                    Return False
                End If
                ' The new number becomes ICCNumber, which FillRs then writes to the Iccnumber
                ' column.
                Me.ICCNumber = NewNumber
            Else
                ' Updates keep their number. varResult is set True so FillRs and the write still
                ' run.
                varResult = True
            End If

            If OperationType = EnumClass.EnICCOperationType.ICCBookingAuthorise Then
                Dim vTempType As Integer
                ' The balance check applies only when gBaseType for the account is not 1, and only
                ' when the clear balance is below the amount being credited.
                vTempType = gBaseType(Me.AccountNumber)
                If vTempType <> 1 Then
                    Dim pacc As New bAccounts
                    pacc.GetRecord(Me.AccountNumber, Nothing, 0, 0, True, True)
                    If pacc.AccountMaster IsNot Nothing Then
                        If pacc.AccountMaster.ClearBalance < Me.CreditAmount Then


                            Dim puser As New bUsers

                            ' The supervisor must exist as a user before the shortfall is worked
                            ' out. Otherwise Msg0879 is returned.
                            If puser.GetRecord(Me.Supervisor) = False Then
                                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0879") 'user record not found 
                                puser = Nothing
                                pacc = Nothing
                                Return False
                            End If
                            ' Available funds are clear balance plus flexi balance plus drawing
                            ' power, less the amount and the frozen amount. For example, 1000 + 0
                            ' + 500 − 2000 − 100 = −600, which fails with "Balance Short(-600)".
                            varAmount = pacc.AccountMaster.ClearBalance + pacc.AccountMaster.FlexiBalance + pacc.AccountMaster.DrawingPower - Me.CreditAmount - pacc.AccountMaster.FreezingAmount
                            If varAmount < 0 Then
                                ErrorStr = ErrorStr & "Balance Short(" & varAmount & ")"
                                pacc = Nothing
                                Return False
                            End If
                        End If
                    End If
                    pacc = Nothing
                End If
            End If
            Dim NotAvailLocalClearing As Short = 0
            Dim pBranchMaster As New dBranchMaster
            ' Whether local clearing is missing starts from the branch master setting. For bank
            ' nature 17 it can only be raised to 1, never lowered.
            NotAvailLocalClearing = pBranchMaster.GetLocalClearingAvailOrNot(Me.BranchCode)
            Me.mvarNotAvailLocalClearing = NotAvailLocalClearing

            'Clearing not available for the drawee branch in this city
            If OperationType = EnumClass.EnICCOperationType.ICCBookingAuthorise Then
                If GetBankNature() = 17 Then
                    Dim clearingbranch As New bClearingBranches
                    Dim Cityode As Integer = 0
                    Cityode = pBranchMaster.GetBranchCityCode(Me.BranchCode)
                    ' For bank nature 17, the drawee bank and branch are looked up as a clearing
                    ' branch in this branch's city. ClearingApplicable 0 there means no local
                    ' clearing for this cheque.
                    If clearingbranch.GetRecord(Cityode, draweebankcode, draweebranchcode) Then
                        If clearingbranch.ClearingApplicable = 0 Then
                            mvarNotAvailLocalClearing = 1
                            NotAvailLocalClearing = 1
                        End If
                    End If
                End If
            End If
            pBranchMaster = Nothing
            If varResult Then
                Call FillRs()
                If OperationType = EnumClass.EnICCOperationType.ICCBookingAuthorise Then
                    ' Without local clearing, the received and realised flags and the realise date
                    ' that FillRs just set are cleared. The row is saved as booking-authorised
                    ' only; ICCRealizationForNotLocalClearing is the method that sets those flags
                    ' together.
                    If NotAvailLocalClearing = 1 Then
                        rsMain.Rows(0).Item("ischqreceived") = 0
                        rsMain.Rows(0).Item("ischqrealised") = 0

                        rsMain.Rows(0).Item("ischqreceivedauthorised") = 0
                        rsMain.Rows(0).Item("ischqrealisedauthorised") = 0
                        rsMain.Rows(0).Item("realisedate") = DBNull.Value
                    End If
                End If
                varResult = pOCC.InsertUpdateRecord(rsMain)
            End If

            If OperationType = EnumClass.EnICCOperationType.ICCBookingAuthorise Then
                ' Postings run when local clearing is available, or when both the receiver and the
                ' drawee are this bank's own branches. For example, no local clearing with recbank
                ' 999998 and DraweeonOwnBranch 1 still posts.
                If NotAvailLocalClearing <> 1 Or (recbank = vcOwnBank And DraweeonOwnBranch = vcDraweeOwnBranch) Then
                    If varResult Then
                        varResult = fPostAcEntriesOnAutho()
                    End If
                    If varResult Then
                        If recbank = vcOwnBank And DraweeonOwnBranch = vcDraweeOwnBranch Then

                            ' The OCC at the receiving branch is marked and an own-branch receive
                            ' row is added. fAddInOCCRecTable also leaves the computed charges in
                            ' curSendPostage and curSendExchange.
                            MarkOCCAsRemitted(Me.BranchCode, Me.chqddnumber)

                            fAddInOCCRecTable(1)


                            If varResult Then
                                ' The reload replaces rsMain and the properties with the saved row
                                ' and clears ErrorStr. FillRs runs again, the charges are copied
                                ' back from the curSend fields, and FillRs runs once more so the
                                ' second write carries them.
                                Call GetRecord(Me.BranchCode, Me.iccType, Me.ICCNumber, Me.ICCYear)
                                Call FillRs()
                                rsMain.Rows(0).Item("realisationauthorised") = 1
                                Me.realisationauthorised = 1
                                Me.RemtAdjustment = Me.curSendExchange
                                Me.RemtPostage = Me.curSendPostage
                                Call FillRs()
                                varResult = pOCC.InsertUpdateRecord(rsMain)
                            End If
                        End If
                    End If

                    ' For an own-bank receiver, the OCC is also marked as received by this ICC,
                    ' using the working date.
                    If recbank = vcOwnBank Then
                        If varResult Then
                            fMarkAsICCRecInOCC()
                        End If
                    End If
                End If
            End If

            If OperationType = EnumClass.EnICCOperationType.ICCCanceledAuthorise Then
                If Me.isBookingAuthorised = 1 Then
                    ' Cancelling an authorised booking must undo its effect. Bank nature 10
                    ' updates the clearing row whose particulars are "type@number@year", for
                    ' example iccType 3, ICCNumber 45 and ICCYear Y give "3@45@Y", which matches
                    ' what fPostAcEntriesOnAutho wrote. Other natures post reverse vouchers. CDate
                    ' fails if ICCDate is DBNull.
                    If GetBankNature() = 10 Then
                        varResult = pOCC.UpdateClearingTrnForCancellation(Me.AccountNumber, CDate(Me.ICCDate), Me.iccType & "@" & Me.ICCNumber & "@" & Me.ICCYear)
                    Else
                        varResult = Me.fPostReverseEntries()
                    End If
                End If

            End If
            If OperationType = EnumClass.EnICCOperationType.ReaziliseAuthorise Then
                If recbank = vcOwnBank Then
                    ' Realise authorisation for an own-bank receiver marks the OCC, adds the
                    ' receive row, reloads, and copies back the charges computed by
                    ' fAddInOCCRecTable.
                    MarkOCCAsRemitted(Me.BranchCode, Me.chqddnumber)

                    fAddInOCCRecTable(1)


                    If varResult Then
                        Call GetRecord(Me.BranchCode, Me.iccType, Me.ICCNumber, Me.ICCYear)
                        ' remtamount is worked out here from the postage and adjustment
                        ' copied back by the two assignments just before it.
                        Me.RemtAdjustment = Me.curSendExchange
                        Me.RemtPostage = Me.curSendPostage
                        Call UpdateRemitDetails()
                        Call FillRs()
                        ' OperationType is switched to ICCRemittanceEntry only for the second
                        ' FillRs. That case writes the remittance columns, the remitted flag and
                        ' status 6 over the realise-authorise values. It is then restored before
                        ' the write.
                        Me.isChqRemitted = 1
                        Me.OperationType = EnumClass.EnICCOperationType.ICCRemittanceEntry
                        Call FillRs()
                        Me.OperationType = EnumClass.EnICCOperationType.ReaziliseAuthorise
                        varResult = pOCC.InsertUpdateRecord(rsMain)
                    End If
                End If
            End If


            ' The returned flag is set first so MarkOCCAsRemitted passes the return reason and
            ' date, and fAddInOCCRecTable zeroes the amounts. The receive row is flagged as
            ' own-branch only for bank nature 11.
            If OperationType = EnumClass.EnICCOperationType.ICCReturnEntry Then
                isChqReturned = 1
                MarkOCCAsRemitted(Me.BranchCode, Me.chqddnumber)
                If GetBankNature() = 11 Then

                    fAddInOCCRecTable(1)
                Else

                    fAddInOCCRecTable(0)
                End If
                fMarkAsICCRecInOCC()
            End If

            ' Alerts depend on the row's flags, compared as the text "1", not on the operation.
            ' Any save that leaves the row realised-authorised and not returned calls
            ' GenerateICCRealiseAlerts.
            If rsMain.Rows(0).Item("isChqRealisedAuthorised").ToString = "1" And rsMain.Rows(0).Item("ischqReturned").ToString <> "1" Then
                Dim ics As New dCustomerAlerts
                Call ics.GenerateICCRealiseAlerts(BranchCode, iccType, ICCNumber, ICCYear, nodenumber, Operator_Renamed)
                ics = Nothing
            End If

            InsertUpdateRecord = varResult
            pOCC = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Checks a cheque (indicator 2) drawn on this branch against its cheque book and appends
    ''' messages to ErrorStr. Demand drafts, other-branch drawees and leaf statuses not listed below
    ''' return True.
    ''' </summary>
    Public Function CheckChqDDNumber(ByVal pchqddindicator As Integer, ByVal pDraweeonOwnBranch As Short, ByVal pBranchCode As Integer, ByVal pAccountNumber As Double, ByVal pchqddnumber As String, ByVal pChqDDAlpha As String) As Boolean


        Dim paccount As New bAccounts


        CheckChqDDNumber = True

        If pchqddindicator = 2 Then


            If pDraweeonOwnBranch <> 0 Then
                ' The cheque book must be found for this branch, account, number and alpha. A book
                ' marked cancelled fails before the leaf status is looked at.
                If mChequeBook.GetRecordForTransaction(pBranchCode, pAccountNumber, CInt(pchqddnumber), pChqDDAlpha) Then
                    If mChequeBook.Indicator = EnumClass.ChequeBookIndicatorEnum.Cancelled Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0116") & vcRECORDDELIMITER & GetBusinessMessage(BusinessResource.TransResource, "Trn0117") & vcRECORDDELIMITER  'Cheque number cancelled / Cheque number is already cancelled
                        Return False
                    End If
                    ' IssuedforClearing and Paid share the same message. Cancelled, Available and
                    ' Cleared each have their own.
                    Select Case mChequeBook.Status(CInt(pchqddnumber))
                        Case EnumClass.ChequeBookStatusEnum.IssuedforClearing, EnumClass.ChequeBookStatusEnum.Paid
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0885") & vcRECORDDELIMITER    'Cheque number already paid
                            Return False
                        Case EnumClass.ChequeBookStatusEnum.Cancelled
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0118") & vcRECORDDELIMITER    'Cheque number cancelled
                            Return False
                        Case EnumClass.ChequeBookStatusEnum.Available
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0119") & vcRECORDDELIMITER    'Cheque number not issued
                            Return False
                        Case EnumClass.ChequeBookStatusEnum.Cleared
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0120") & vcRECORDDELIMITER    'Cheque already paid
                            Return False
                    End Select
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0886") & vcRECORDDELIMITER 'Cheque book not locked
                    Return False
                End If

            End If

        End If
    End Function


    ''' <summary>
    ''' Validates the properties for the current operation and reports through ErrorStr. Operation
    ''' type 6 goes to IsValidReturn. Types 1 and 3 get the booking checks. Every remaining path
    ''' then checks the account, receiving bank, cheque book, sender and amount. Most checks return
    ''' at the first failure, but a few only append a message, so the result comes from whether
    ''' ErrorStr is empty.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim varResult As Boolean
        Dim pAccount As bAccounts
        Dim pChqBook As bChequeBook
        Dim mvarWorkingDate As Object
        Dim pCLG As Object
        Dim pBranchmaster As bBranchMaster
        Dim iRecExist As Boolean
        Dim bank_type As Short
        Try
            pAccount = New bAccounts
            pChqBook = New bChequeBook
            ' The bank nature is read once and reused for every nature-dependent rule below.
            bank_type = GetBankNature()
            ErrorStr = ""
            pChqBook = New bChequeBook
            ' Operation type 6 skips all the other checks here and is judged only by
            ' IsValidReturn.
            If OperationType = 6 Then
                varResult = IsValidReturn()
                IsValid = varResult
                Exit Function
            End If
            ' For bank nature 10, cancelling is refused once a lot includes the clearing row keyed
            ' by "type@number@year". CDate(ICCDate) must succeed for this lookup.
            If OperationType = EnumClass.EnICCOperationType.ICCCanceledEntry And bank_type = 10 Then
                If Me.IsLotGenerateForICC(AccountNumber, CDate(ICCDate), Me.iccType & "@" & Me.ICCNumber & "@" & Me.ICCYear) Then
                    ErrorStr = ErrorStr & " Lot Already Generate For given cheque. Cancellation is not possible "
                    varResult = False
                    IsValid = varResult
                    Exit Function
                End If
            End If
            ' Operation types 1 and 3 get the booking checks. Other types go straight to the
            ' account checks further down.
            If OperationType = 1 Or OperationType = 3 Then
                mBranchMaster = New bBranchMaster
                With mBranchMaster
                    iRecExist = .GetRecord(Me.BranchCode)
                    If iRecExist = False Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0274") & vcRECORDDELIMITER 'Branch not found
                        varResult = False
                        IsValid = varResult
                        Exit Function
                    End If
                    mvarWorkingDate = .WorkingDate
                    ' A non-zero system lock or maintenance mode on the branch blocks booking.
                    If .SystemLock <> 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0301") & vcRECORDDELIMITER 'System is under lock
                        varResult = False
                        IsValid = varResult
                        Exit Function
                    End If
                    If .MaintainanceMode <> 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0302") & vcRECORDDELIMITER 'System is under maintainance
                        varResult = False
                        IsValid = varResult
                        Exit Function
                    End If
                    ' The ICC date must equal the branch working date. CDate raises an error when
                    ' either value is not a date.
                    If CDate(.WorkingDate) <> CDate(Me.ICCDate) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0790") & vcRECORDDELIMITER 'ICC date is not equal to working date
                        varResult = False
                        IsValid = varResult
                        Exit Function
                    End If
                End With

                If Me.nodenumber = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0791") & vcRECORDDELIMITER 'Define node Number
                    varResult = False
                    IsValid = varResult
                    Exit Function
                End If
                ' A payee is required except under bank nature 10, and a name in bywhom is always
                ' required.
                If bank_type <> 10 Then
                    If String.IsNullOrEmpty(pay) OrElse pay.Trim = "" Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0881") & vcRECORDDELIMITER
                        varResult = False
                        IsValid = varResult
                        Exit Function
                    End If
                End If
                If String.IsNullOrEmpty(bywhom) OrElse bywhom.Trim = "" Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0882") & vcRECORDDELIMITER 'by whom is Blank
                    varResult = False
                    IsValid = varResult
                    Exit Function
                End If

                ' BaseType 7 is the only base code accepted for a booking.
                If Me.BaseType <> 7 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0883") & vcRECORDDELIMITER 'Invalid Base Code
                    varResult = False
                    IsValid = varResult
                    Exit Function
                End If

                ' A cheque date is required only for bank nature 11 when local clearing is
                ' available.
                If IsDateNull(Me.chqdddate) = True And Me.NotAvailLocalClg <> 1 And bank_type = 11 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0818") & vcRECORDDELIMITER 'ddchq date not entered
                    varResult = False
                    IsValid = varResult
                    Exit Function
                End If

                If chqddindicator = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0884") & vcRECORDDELIMITER 'indicator value cannot be zero
                    varResult = False
                    IsValid = varResult
                    Exit Function
                End If


                ' For a cheque on this branch with local clearing, the leaf is rejected when its
                ' status is any of the five listed, so only other statuses pass. A cheque book
                ' that cannot be found also fails.
                If chqddindicator = 2 Then
                    If Me.DraweeonOwnBranch <> 0 Then
                        If Me.NotAvailLocalClg <> 1 Then
                            If mChequeBook.GetRecordForTransaction(Me.BranchCode, AccountNumber, CInt(chqddnumber), chqddalpha) Then
                                If mChequeBook(CInt(chqddnumber)) = EnumClass.ChequeBookStatusEnum.IssuedforClearing Or mChequeBook(CInt(chqddnumber)) = EnumClass.ChequeBookStatusEnum.Available Or mChequeBook(CInt(chqddnumber)) = EnumClass.ChequeBookStatusEnum.Cleared Or mChequeBook(CInt(chqddnumber)) = EnumClass.ChequeBookStatusEnum.Cancelled Or mChequeBook(CInt(chqddnumber)) = EnumClass.ChequeBookStatusEnum.Paid Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0885") & vcRECORDDELIMITER    'Cheque number already paid
                                    varResult = False
                                    IsValid = varResult
                                    Exit Function
                                End If
                            Else
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0886") & vcRECORDDELIMITER 'Cheque book not locked
                                varResult = False
                                IsValid = varResult
                                Exit Function
                            End If
                        End If
                    End If
                End If

                ' CInt(chqddnumber) is evaluated earlier for own-branch cheques, so a blank number
                ' can raise an error there before this message is reached.
                If IsNothing(chqddnumber) = True Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0887") & vcRECORDDELIMITER 'Cheque dd number required
                    varResult = False
                    IsValid = varResult
                    Exit Function
                ElseIf chqddnumber.Trim = "" Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0887") & vcRECORDDELIMITER 'Cheque dd number required
                    varResult = False
                    IsValid = varResult
                    Exit Function
                End If
                If draweebankcode <> 0 Then

                End If
                ' For another drawee branch with local clearing, the drawee bank must be a
                ' clearing bank in this branch's city, and the drawee branch a clearing branch
                ' there. pCLG is declared as Object, so these GetRecord calls are late-bound.
                If DraweeonOwnBranch <> 1 AndAlso Me.NotAvailLocalClg <> 1 Then

                    pCLG = New bClearingBanks
                    pBranchmaster = New bBranchMaster
                    pBranchmaster.GetRecord(BranchCode)
                    If pCLG.GetRecord(pBranchmaster.CityCode, draweebankcode) = True Then
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0888") & vcRECORDDELIMITER 'Draweebank not Avail at  drawer branch Cityzone
                        pBranchmaster = Nothing
                        varResult = False
                        IsValid = varResult
                        Exit Function
                    End If
                    pCLG = Nothing
                    pCLG = New bClearingBranches
                    If pCLG.GetRecord(pBranchmaster.CityCode, draweebankcode, draweebranchcode) = True Then
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0815") & vcRECORDDELIMITER 'Draweebank branch not Avail at this drawee branch cityzone 
                        pBranchmaster = Nothing
                        varResult = False
                        IsValid = varResult
                        Exit Function
                    End If
                    pBranchmaster = Nothing
                    pCLG = Nothing
                End If
            End If

            pAccount = New bAccounts
            ' The account must exist. For another drawee, or when there is no local clearing, its
            ' base type must be 1 unless the bank nature is 10. For a cheque on this branch, the
            ' account must belong to this branch and pass IsValidAccount, whose ErrorStr is copied
            ' in.
            If pAccount.GetRecord(AccountNumber, Nothing, 0, 0, True, True) = True Then
                If Me.DraweeonOwnBranch = 0 OrElse Me.NotAvailLocalClg = 1 Then
                    If pAccount.BaseType <> 1 And Not bank_type = 10 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0889") & vcRECORDDELIMITER 'Account basetype must be CA or SB
                        varResult = False
                        IsValid = varResult
                        Exit Function
                    End If
                Else
                    If pAccount.BranchCode = Me.BranchCode Then
                        If pAccount.IsValidAccount = False Then
                            ErrorStr = ErrorStr & pAccount.ErrorStr & vcRECORDDELIMITER
                            varResult = False
                            IsValid = varResult
                            Exit Function
                        End If
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0890") & vcRECORDDELIMITER 'Ac is from different branch
                        varResult = False
                        IsValid = varResult
                        Exit Function
                    End If
                End If

            Else
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0891") & vcRECORDDELIMITER 'Ac not found
                varResult = False
                IsValid = varResult
                Exit Function
            End If

            pAccount = Nothing

            ' A missing receiving bank only appends a message and validation carries on. The final
            ' result still fails, because ErrorStr is no longer empty.
            If recbank <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0803") & vcRECORDDELIMITER 'Please enter Recieving bank
                varResult = False
            End If
            ' An own-bank receiver needs a receiving branch that exists. From this point
            ' mBranchMaster holds that receiving branch instead of the booking branch.
            If recbank = vcOwnBank Then
                If recbranch = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0804") & vcRECORDDELIMITER  'Must provide recieving branch
                    varResult = False
                    IsValid = varResult
                    Exit Function
                End If
                If mBranchMaster.GetRecord(recbranch) = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0805") & vcRECORDDELIMITER  'Invalid recieving branch
                    varResult = False
                    IsValid = varResult
                    Exit Function
                Else
                    If recbank = vcOwnBank Then
                        ' An OCC already linked to an ICC is rejected. When the receiving branch
                        ' has CoreBankingStatus 1, the OCC must also exist and match; fIsOCCInOCC
                        ' adds the mismatch message itself.
                        If fIsOCCInICC(recbranch, OCCNumber, OCCYear, OCCType) Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0892")
                            varResult = False
                            IsValid = varResult
                            Exit Function
                        ElseIf mBranchMaster.CoreBankingStatus = 1 Then
                            If fIsOCCInOCC(recbranch, OCCNumber, OCCYear, OCCType) Then
                            Else
                                varResult = False
                                IsValid = varResult
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If

            ' For a cheque on this branch the book is checked again with pChqBook, even when local
            ' clearing is unavailable. Here only the cancelled, available and cleared leaf
            ' statuses fail.
            If DraweeonOwnBranch = vcDraweeOwnBranch Then
                If pChqBook.GetRecordForTransaction(Me.BranchCode, Me.AccountNumber, CInt(chqddnumber), chqddalpha) = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0153") & vcRECORDDELIMITER
                    varResult = False
                    IsValid = varResult
                    Exit Function
                End If

                If pChqBook.Indicator = EnumClass.ChequeBookIndicatorEnum.Cancelled Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0154") & vcRECORDDELIMITER & GetBusinessMessage(BusinessResource.CommonResource, "Msg0155") & vcRECORDDELIMITER   'Cheque number cancelled     'Cheque number is already cancelled
                    varResult = False
                    IsValid = varResult
                    Exit Function
                End If

                Select Case pChqBook(CInt(chqddnumber))
                    Case EnumClass.ChequeBookStatusEnum.Cancelled   'cancelled
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0156") & vcRECORDDELIMITER    'Cheque number already cancelled
                        varResult = False
                        IsValid = varResult
                        Exit Function
                    Case EnumClass.ChequeBookStatusEnum.Available 'Available/not issued
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0157") & vcRECORDDELIMITER    'Cheque number not issued
                        varResult = False
                        IsValid = varResult
                        Exit Function
                    Case EnumClass.ChequeBookStatusEnum.Cleared 'cheque used for clearing
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0020") & vcRECORDDELIMITER 'Cheque number already used for clearing
                        varResult = False
                        IsValid = varResult
                        Exit Function
                End Select

            End If

            ' The sending bank name is required, whether it is Nothing or blank.
            If IsNothing(sendbank) = True Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0893") & vcRECORDDELIMITER 'Send bank name is must
                varResult = False
                IsValid = varResult
                Exit Function
            ElseIf sendbank.Trim = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0893") & vcRECORDDELIMITER 'Send bank name is must
                varResult = False
                IsValid = varResult
                Exit Function
            End If

            ' A zero or negative amount appends a message and does not return early, so later
            ' checks still run.
            If CreditAmount <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0605") & vcRECORDDELIMITER 'Amount must be +ve
            End If
            If Me.OperationType = EnumClass.EnICCOperationType.ReaziliseEntry Then
            End If
            If OperationType = EnumClass.EnICCOperationType.ICCRemittanceEntry Then
            End If
            ' The result follows ErrorStr alone. For example, recbank 0 and CreditAmount 0 each
            ' append a message, so IsValid returns False with two messages.
            If ErrorStr Is Nothing = True Then
                IsValid = True
            Else
                If ErrorStr.Trim.Length <= 0 Then
                    IsValid = True
                Else
                    IsValid = False
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' A return is allowed only for a cheque on this branch, or when local clearing is unavailable,
    ''' and only while the cheque is neither realised nor already returned. Messages are appended
    ''' without the delimiter.
    ''' </summary>
    Private Function IsValidReturn() As Boolean
        Dim varResult As Boolean

        Try
            varResult = True
            If Me.DraweeonOwnBranch <> 1 AndAlso Me.NotAvailLocalClg <> 1 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0894") ' not draweebank for clearing branch
                varResult = False
                IsValidReturn = varResult
                Exit Function
            End If
            If Me.isChqRealised = 1 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0829") 'realised can not be cancelled
                varResult = False
                IsValidReturn = varResult
                Exit Function
            End If
            If Me.isChqReturned = 1 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0830") ' form is already returned
                varResult = False
                IsValidReturn = varResult
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidReturn", g_modName)
        End Try
        IsValidReturn = varResult
    End Function

    ''' <summary>
    ''' Posts the money for a booking authorisation. A cheque on this branch gets two PostDailyTrans
    ''' legs: code 6 against the customer account with the cheque details, then code 3 against a GL
    ''' account. Any other drawee gets an authorised clearing transaction instead. Returns False
    ''' when a posting fails or no bill control record is found.
    ''' </summary>
    Private Function fPostAcEntriesOnAutho() As Boolean

        Dim varResult As Boolean
        Dim pControllingBranch As bControllingBranchMaster
        Dim pAcNo As Double
        Dim varResult1 As Boolean
        Dim pBillsCommon As New bBillsCommon
        Dim varParticulars As String
        Dim pBill As New bBillsControl
        Dim pClearingTr As New bClearingTransactions
        Try
            pBillsCommon = New bBillsCommon
            pBill = New bBillsControl
            pClearingTr = New bClearingTransactions
            varResult = True
            If Me.DraweeonOwnBranch = vcDraweeOwnBranch Then


                ' Under bank nature 11, a cheque on this branch going to another receiving bank
                ' posts nothing here. The method then returns True through EndP.
                If Not recbank = vcOwnBank And GetBankNature() = 11 Then GoTo EndP
                ' Bank nature 10 builds the narration from the remark, the reference and the ICC
                ' number. Other natures use type, number and year, each followed by the payee.
                If GetBankNature() = 10 Then
                    varParticulars = Me.remtremark & " " & Me.YourReferance & " " & " ICC:" & Me.ICCNumber & " PAYEE : " & Me.pay
                Else
                    varParticulars = CStr(Me.iccType) & " - " & Me.ICCNumber & " - " & Me.ICCYear & " PAYEE : " & Me.pay
                End If
                varResult1 = pBillsCommon.PostDailyTrans(Me.nodenumber, Me.CreditAmount, 6, "By ICC Chq. booking " & varParticulars, Me.AccountNumber, Me.ICCNumber, Me.ICCDate, 2, 3, 1, 111, 0, Me.BranchCode, Me.Supervisor, Me.Operator_Renamed, 1, Me.chqddalpha, Me.chqddnumber, Me.chqdddate, False, False, True, False, False, "", 0, Nothing, 0, False)
                If varResult1 = True Then
                    If pBill.GetRecord(Me.iccType) Then
                        If GetBankNature() = 10 Then
                            pControllingBranch = New bControllingBranchMaster
                            ' Bank nature 10 credits the controlling branch account of the
                            ' receiving bank when one is found, and the bill control GL otherwise.
                            ' Other natures always use the bill control GL.
                            If pControllingBranch.GetRecord(Me.recbank) Then
                                pAcNo = pControllingBranch.AcNo
                            Else
                                pAcNo = pBill.GlNo
                            End If
                            pControllingBranch = Nothing
                        Else
                            pAcNo = pBill.GlNo
                        End If
                        If GetBankNature() = 10 Then
                            varResult1 = pBillsCommon.PostDailyTrans(Me.nodenumber, Me.CreditAmount, 3, varParticulars & " Debit Acno : " & Me.AccountNumber & " Name : " & GetAcNameForAcNo(Me.AccountNumber).Trim & " Chq No :" & Me.chqddalpha & " " & Me.chqddnumber, pAcNo, Me.ICCNumber, Me.ICCDate, 2, 3, 1, 111, 0, Me.BranchCode, Me.Supervisor, Me.Operator_Renamed, 1, "ICC", 0, Me.chqdddate, False, False, False, False, False, "", 0, Nothing, 0, False)
                        Else
                            varResult1 = pBillsCommon.PostDailyTrans(Me.nodenumber, Me.CreditAmount, 3, "By ICC Chq. Purchase " & varParticulars & " Debit Acno : " & Me.AccountNumber & " Name : " & GetAcNameForAcNo(Me.AccountNumber).Trim & " Chq No :" & Me.chqddalpha & " " & Me.chqddnumber, pAcNo, Me.ICCNumber, Me.ICCDate, 2, 3, 1, 111, 0, Me.BranchCode, Me.Supervisor, Me.Operator_Renamed, 1, "ICC", 0, Me.chqdddate, False, False, False, False, False, "", 0, Nothing, 0, False)
                        End If

                        If recbank = vcOwnBank And Me.DraweeonOwnBranch = vcDraweeOwnBranch Then
                        End If
                        varResult = varResult1
                    Else
                        varResult = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0895") & vcRECORDDELIMITER  'Bill Control not found
                    End If
                Else
                    varResult = False
                End If
            Else


                ' The clearing row carries particulars "type@number@year". IsLotGenerateForICC and
                ' UpdateClearingTrnForCancellation use this key to find the row again. CInt fails
                ' here on a non-numeric cheque number.
                With pClearingTr
                    .BranchCode = Me.BranchCode
                    .TrnDate = Me.ICCDate
                    .CrDr = 2
                    .TrnType = 2
                    .Acno = Me.AccountNumber
                    .Amount = Me.CreditAmount
                    .Particulars = Me.iccType & "@" & Me.ICCNumber & "@" & Me.ICCYear
                    .ChequeNumber = CInt(Me.chqddnumber)
                    .ChequeAlpha = Me.chqddalpha
                    .ChequeDate = Me.chqdddate
                    .VoucherTakenFrom = 111
                    .VoucherType = 111
                    .ClgType = Me.ClearingType
                    .ClgBranch = Me.draweebranchcode
                    .BankCode = Me.draweebankcode
                    .LocalHome = 1
                    .Authorised = 1
                    .OperatorID = Operator_Renamed
                    .Supervisor = Me.Supervisor
                    .AuthorisationNode = nodenumber
                    .EntryNode = nodenumber
                    .EntryTime = Now
                    varResult = .InsertUpdateRecord(1)
                End With

            End If
' EndP is also reached by the GoTo above, with varResult still True.
EndP:
            pBillsCommon = Nothing
            pBill = Nothing
            pClearingTr = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fPostAcEntriesOnAutho", g_modName)
        End Try

        fPostAcEntriesOnAutho = varResult

    End Function

    ''' <summary>
    ''' Reverses booking postings for a cancelled authorised ICC. The codes are swapped from the
    ''' booking legs: code 3 against the account, then code 6 against the bill control GL.
    ''' varParticulars stays empty, so the narrations are just their fixed text. The result is the
    ''' second leg's outcome, or False when the first leg or the bill control lookup fails.
    ''' </summary>
    Private Function fPostReverseEntries() As Boolean
        Dim varResult As Boolean
        Dim pAcNo As Double
        Dim varResult1 As Boolean
        Dim pBillsCommon As bBillsCommon
        Dim pBill As bBillsControl
        Dim varParticulars As String

        Try
            pBillsCommon = New bBillsCommon
            pBill = New bBillsControl
            varParticulars = ""
            varResult = True
            pBillsCommon = New bBillsCommon
            pBill = New bBillsControl
            With pBillsCommon
                varResult1 = .PostDailyTrans(Me.nodenumber, Me.CreditAmount, 3, "By ICC Chq.Pur. Reverse Voucher " & varParticulars, Me.AccountNumber, Me.ICCNumber, Me.ICCDate, 2, 3, 1, 111, 0, Me.BranchCode, Me.Supervisor, Me.Operator_Renamed, 1, Me.chqddalpha, CInt(Me.chqddnumber), Me.chqdddate, False, False, True, False, False, "", 0, Nothing, 0, False)
                If varResult1 = True Then
                    If pBill.GetRecord(Me.iccType) Then
                        pAcNo = pBill.GlNo
                        varResult1 = .PostDailyTrans(Me.nodenumber, Me.CreditAmount, 6, "By ICC Chq. Purchase " & varParticulars, pAcNo, Me.ICCNumber, Me.ICCDate, 2, 3, 1, 111, 0, Me.BranchCode, Me.Supervisor, Me.Operator_Renamed, 1, "ICC", 0, Me.chqdddate, False, False, True, False, False, "", 0, Nothing, 0, False)
                        fPostReverseEntries = varResult1
                    Else
                        fPostReverseEntries = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0895") & vcRECORDDELIMITER   'Bill Control not found
                    End If
                Else
                    fPostReverseEntries = False
                End If
            End With
            pBillsCommon = Nothing
            pBill = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fPostReverseEntries", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' The list is filtered by the BranchCode property, so set it before calling.
    ''' </summary>
    Public Function fGetList(ByRef pList As EnumClass.EnICCOperationType) As DataTable
        Try
            Dim pOCC As New dICC
            pOCC = New dICC
            Return pOCC.fGetList(pList, BranchCode, 0)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Builds a "|"-separated status text for one ICC: booking authorisation, realisation with its
    ''' date, remittance with its bank, and any return date. A found record that is authorised,
    ''' realised and not remitted gives three segments.
    ''' </summary>
    Public Function fGetQueryStatus(ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Byte, ByVal pICCNo As String, ByVal pICCYear As Integer) As String
        Try
            Dim pocc As New docc
            Dim rsTemp As New DataTable
            Dim vStr As String = ""
            ' GetRecord applies the current OperationType rules. With some operation types, such
            ' as booking authorisation on a status 9 record, an existing ICC is reported as not
            ' found.
            If Me.GetRecord(pBranchCode, pBillCtrlCode, CInt(pICCNo), pICCYear) Then
                If Me.isBookingAuthorised = 1 Then
                    vStr = vStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0896") & vcRECORDDELIMITER  'Already authorised
                Else
                    vStr = vStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0897") & vcRECORDDELIMITER 'Not authorised
                End If
                If Me.isChqRealised = 1 Then
                    vStr = vStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0898") & realisedate & vcRECORDDELIMITER  'Realised on
                Else
                    vStr = vStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0899") & vcRECORDDELIMITER  'Not Yet Realised
                End If
                If Me.isChqRemitted = 1 Then
                    vStr = vStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0900") & Me.remmittancebank & vcRECORDDELIMITER  'Remmittence given to
                Else
                    vStr = vStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0901") & vcRECORDDELIMITER 'Not Yet Remmittence
                End If
                If Me.isChqReturned = 1 Then
                    vStr = vStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0902") & ReturnDate & vcRECORDDELIMITER  'Returned on 
                End If
                ' A cancellation replaces all text built so far, adding Msg0904 when the
                ' cancellation is authorised.
                If Me.isChqCanceled = 1 Then
                    vStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0903")  'Canceled
                    If Me.isChqCanceledAuthorised = 1 Then
                        vStr = vStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0904")
                    End If
                    vStr = vStr & vcRECORDDELIMITER
                End If
            Else
                vStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0905") & vcRECORDDELIMITER 'ICC Not found
            End If
            Return vStr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetQueryStatus", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Works out postage and commission for the credit amount from the branch bills control
    ''' patterns and sets them on a bocc object. It then calls fMarkOCCAsRecOnICCRealise for the
    ''' receiving branch and cheque number. Returns that call's result. For a returned cheque the
    ''' return reason and date are passed along.
    ''' </summary>
    Private Function MarkOCCAsRemitted(ByVal pBranchCode As Integer, ByVal pChqNo As Object) As Boolean
        Dim pOCC As New bocc
        Dim pBillsControl As New bBillsControlBranch
        Dim pCommission As New bCommission
        Dim CurCommission As Decimal
        Dim CurPostage As Decimal

        Try
            pOCC = New bocc
            pBillsControl = New bBillsControlBranch
            pCommission = New bCommission

            pBillsControl.GetRecord(Me.BranchCode, Me.iccType)
            With pCommission
                ' GetChargesAmount takes a charge pattern id, the pattern code stored on the
                ' branch bills control, and the amount to charge on.
                CurPostage = pCommission.GetChargesAmount(EnumClass.ChargesPatternIdEnum.PostageChargesOnBankInstruments, pBillsControl.defpostagepattern, Me.CreditAmount)
                CurCommission = pCommission.GetChargesAmount(EnumClass.ChargesPatternIdEnum.commisionOnBankInstruments, pBillsControl.defchargespattern, Me.CreditAmount)
            End With

            With pOCC
                .recfrombranch = Me.BranchCode
                .recchqdddate = FetchWorkingDate(Me.BranchCode)
                .sendcommission = CurCommission
                .sendpostage = CurPostage
                .sendadjustment = CurCommission
                .sendamount = Me.CreditAmount
                .RecDate = FetchWorkingDate(Me.BranchCode)
                .recsupervisor = Me.Supervisor
                .recoperator = Me.Operator_Renamed
                .recnode = Me.nodenumber
                .receiveauthorised = 1
                If Me.isChqReturned = 1 Then
                    .ReturnDate = Me.ReturnDate
                    .ReturnReason = Me.ReturnReason
                    .returned = 1
                End If
                If Me.isChqReturned = 1 Then
                    If pOCC.fMarkOCCAsRecOnICCRealise(Me.recbranch, Me.chqddnumber, True, Me.ReturnReason, Me.ReturnDate) = True Then
                        MarkOCCAsRemitted = True
                    Else
                        MarkOCCAsRemitted = False
                    End If
                Else
                    If pOCC.fMarkOCCAsRecOnICCRealise(Me.recbranch, Me.chqddnumber, False, "", Nothing) = True Then
                        MarkOCCAsRemitted = True
                    Else
                        MarkOCCAsRemitted = False
                    End If
                End If
            End With
            pOCC = Nothing
            pBillsControl = Nothing
            pCommission = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkOCCAsRemitted", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' True when dICC finds any row linking this OCC to an ICC. Nothing or an empty table counts as
    ''' no link.
    ''' </summary>
    Private Function fIsOCCInICC(ByVal pBranchCode As Integer, ByVal pOCCNo As Integer, ByVal pOCCYear As Integer, ByVal pOCCType As Integer)
        Dim pDB As New dICC
        Dim rsTemp As New DataTable
        Try
            pDB = New dICC
            rsTemp = pDB.fIsOCCInICC(pBranchCode, pOCCNo, pOCCYear, pOCCType)
            If rsTemp Is Nothing OrElse rsTemp.Rows.Count = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsOCCInICC", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Checks that the OCC exists at the receiving branch, was sent by this branch, and matches the
    ''' cheque number, amount and indicator. The first mismatch appends its message and returns
    ''' False.
    ''' </summary>
    Private Function fIsOCCInOCC(ByVal pBranchCode As Integer, ByVal pOCCNo As Integer, ByVal pOCCYear As Integer, ByVal pOCCType As Integer)
        Dim pdbOCC As New docc
        Dim rsTemp As New DataTable


        Try
            pdbOCC = New docc
            rsTemp = pdbOCC.GetRecord(pBranchCode, pOCCType, pOCCNo, pOCCYear, Nothing)
            If rsTemp Is Nothing OrElse rsTemp.Rows.Count = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0906") 'OCC record not found
                Return False
            Else
                ' Appending "" before Val turns a DBNull column into 0, so a missing branch code
                ' or amount compares as 0.
                If Val(rsTemp.Rows(0).Item("sendbranchcode") & "") = Me.BranchCode Then
                    If rsTemp.Rows(0).Item("chqddno").ToString.Trim <> Me.chqddnumber.ToString.Trim Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0907") 'Cheque number doesnot match
                        Return False
                    ElseIf Val(rsTemp.Rows(0).Item("occamount") & "") <> Me.CreditAmount Then
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0908"), CStr(rsTemp.Rows(0).Item("occamount")))   'Amount does not match(occ amount is {0})
                        Return False
                    ElseIf Val(rsTemp.Rows(0).Item("chqddind") & "") <> Me.chqddindicator Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0909") & vcRECORDDELIMITER 'chq/dd does not match
                        Return False
                    Else
                        Return True
                    End If
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0910") 'Draweebranch should be same as received branch
                    Return False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsOCCInOCC", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to bocc using the receiving branch, the OCC key and this branch's working date.
    ''' pIsForRelised is passed as True only by ICCRealizationForNotLocalClearing.
    ''' </summary>
    Private Function fMarkAsICCRecInOCC(Optional ByVal pIsForRelised As Boolean = False) As Boolean
        Dim pOCC As New bocc
        Try
            pOCC = New bocc
            Return pOCC.fMarkAsICCRecInOCC(Me.recbranch, Me.OCCType, Me.OCCNumber, Me.OCCYear, FetchWorkingDate(Me.BranchCode), pIsForRelised)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fMarkAsICCRecInOCC", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Adds the receive record for the linked OCC at the receiving branch. It first works out
    ''' postage and commission and stores them in curSendPostage, curSendExchange, RemtPostage and
    ''' RemtAdjustment, which callers copy back after a reload. Returns False without writing when
    ''' the OCC is not found.
    ''' </summary>
    Private Function fAddInOCCRecTable(Optional ByVal pIsForOwnbr As Short = 0) As Boolean
        Dim pOCC As bocc
        Dim pOCCDB As bOCCOBCReceive
        Dim pCommission As bCommission
        Dim pBillsControl As bBillsControlBranch
        Dim pBranch As bBranchMaster
        Dim pGl As bBankParameters
        Dim CurCommission As Decimal
        Dim CurPostage As Decimal
        Try
            pOCCDB = New bOCCOBCReceive
            pOCC = New bocc
            pCommission = New bCommission
            pBillsControl = New bBillsControlBranch
            pBranch = New bBranchMaster
            pGl = New bBankParameters

            pOCCDB = New bOCCOBCReceive
            pOCC = New bocc
            pBillsControl = New bBillsControlBranch
            pBranch = New bBranchMaster
            pCommission = New bCommission
            pGl = New bBankParameters
            pBillsControl.GetRecord(Me.BranchCode, Me.iccType)
            pBranch.GetRecord(Me.BranchCode)
            With pCommission
                CurPostage = pCommission.GetChargesAmount(EnumClass.ChargesPatternIdEnum.PostageChargesOnBankInstruments, pBillsControl.defpostagepattern, Me.CreditAmount)
                CurCommission = pCommission.GetChargesAmount(EnumClass.ChargesPatternIdEnum.commisionOnBankInstruments, pBillsControl.defchargespattern, Me.CreditAmount)
                Me.curSendPostage = CurPostage
                Me.curSendExchange = CurCommission
                Me.RemtPostage = CurPostage
                Me.RemtAdjustment = CurCommission
            End With
            If pOCC.GetRecord(Me.recbranch, Me.OCCType, Me.OCCNumber, Me.OCCYear) Then
                With pOCCDB
                    .ReceiveBy = 0
                    .ReceiveDate = FetchWorkingDate(Me.BranchCode)
                    .BaseType = pOCC.BaseType
                    .BranchCode = Me.recbranch
                    .BillType = Me.OCCType
                    .Number = Me.OCCNumber
                    pGl.GetRecord()
                    ' The receive year is the year part of the bank's YearEndDate, matching how
                    ' FillRs derives iccyear.
                    .ReceiveYear = CDate(pGl.YearEndDate).Year
                    .GLAccount = pGl.billsrecvglac
                    .occamount = pOCC.occamount
                    .Rebate = 0
                    .Commission = 0
                    ' The credit is the OCC amount less postage and commission. For example, 10000
                    ' − 50 − 25 gives 9925, which also becomes ReceiveAmount.
                    .CreditAmount = pOCC.occamount - CurPostage - CurCommission
                    .ReceiveAmount = .CreditAmount
                    .Operator_Renamed = Me.Operator_Renamed
                    .realised = 1
                    .EntryNode = Me.nodenumber
                    .AdviceDate = FetchWorkingDate(Me.BranchCode)
                    ' The schedule number is the receiving branch's obcadvSchNo for the OCC type.
                    ' Val converts it to a number.
                    .schedulenumber = Val(GetSchFromCtrl(Me.recbranch, Me.OCCType, Me.OCCNumber))
                    .SendingBranchCode = Me.BranchCode
                    .SendingBranchName = pBranch.Name
                    .Operator_Renamed = Operator_Renamed
                    ' A returned cheque carries no money: postage, exchange and amounts are
                    ' zeroed, and the remittance charge properties are zeroed as well.
                    If Me.isChqReturned = 1 Then
                        .Postage = 0
                        .Exchange = 0
                        .CreditAmount = 0
                        .ReceiveAmount = 0
                        .returned = 1
                        Me.RemtPostage = 0
                        Me.RemtAdjustment = 0
                        If pIsForOwnbr = 1 Then
                            .receiveauthorised = 1
                        End If
                    Else
                        .Postage = CurPostage
                        .Exchange = CurCommission
                        Me.RemtPostage = CurPostage
                        Me.RemtAdjustment = CurCommission
                        If pIsForOwnbr = 1 Then
                            .receiveauthorised = 1
                        End If
                    End If


                    ' OperationType 7 and the originating branch are set on the receive object
                    ' before the insert. SaveAll runs only after a successful insert.
                    .OperationType = 7
                    .mOrgBranchCode = Me.BranchCode
                    If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                        .SaveAll()
                        Return True
                    Else
                        Return False
                    End If
                End With
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fAddInOCCRecTable", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Completes the remittance properties before FillRs writes them. The remittance operator and
    ''' supervisor come from the current operator and supervisor, and the GL number from the bill
    ''' control's SelfBrAdvGLAc when that record exists. Returns True unless an error is raised.
    ''' </summary>
    Private Function UpdateRemitDetails() As Boolean
        Dim pBill As New bBillsControl
        Try
            pBill = New bBillsControl
            With pBill
                UpdateRemitDetails = True
                ' The remitted amount is the credit less postage and adjustment. For example,
                ' 10000 − 50 − 25 gives 9925.
                Me.remtamount = Me.CreditAmount - Me.RemtPostage - Me.RemtAdjustment
                Me.realisedate = Me.realisedate
                Me.remtoperator = Me.Operator_Renamed
                Me.remtsupervisor = Me.Supervisor
                If .GetRecord(Me.iccType) = True Then
                    Me.remtglno = .SelfBrAdvGLAc
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateRemitDetails", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the receiving branch's obcadvSchNo for the bill control code, or Nothing when either
    ''' lookup fails.
    ''' </summary>
    Private Function GetSchFromCtrl(ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Short, ByVal pOCCNumber As Integer) As Object
        Dim pBill As New bBillsControl
        Dim pBranchCTRL As New bBillsControlBranch
        Dim BillCtrl As Short


        Try
            pBill = New bBillsControl
            pBranchCTRL = New bBillsControlBranch
            With pBill
                If .GetRecord(pBillCtrlCode) Then
                    BillCtrl = .Code
                    With pBranchCTRL
                        If .GetRecord(pBranchCode, BillCtrl) Then
                            Return .obcadvSchNo
                        End If
                    End With
                End If
            End With
            pBill = Nothing
            pBranchCTRL = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSchFromCtrl", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Marks the cheque leaf paid in its book, saves the book with mode 2, then records a
    ''' cheque-paid row using remtamount and ICCDate. When MarkPaid returns False, no paid row is
    ''' written and the result stays True.
    ''' </summary>
    Private Function MarkChqPaid() As Boolean

        Dim ChBkPaidMode As Boolean
        Dim pChequePaid As bChequePaid

        Try
            pChequePaid = New bChequePaid
            MarkChqPaid = True

            With mChequeBook
                If .GetRecordForTransaction(Me.BranchCode, AccountNumber, CInt(chqddnumber), chqddalpha) Then
                    If .MarkPaid(CInt(chqddnumber)) Then
                        ChBkPaidMode = .InsertUpdateRecord(2)
                        If ChBkPaidMode = False Then
                            ' Err.Raise inside the Try is caught below and rethrown through
                            ' LANVOVEXError, so the two lines after it do not run.
                            Err.Raise(-2147221504, GetBusinessMessage(BusinessResource.CommonResource, "Msg0911"), GetBusinessMessage(BusinessResource.CommonResource, "Msg0912"))    'Cheque Mark Paid. Operation Not Successful
                            MarkChqPaid = False
                            Exit Function
                        End If
                    End If
                    If ChBkPaidMode Then
                        pChequePaid = New bChequePaid
                        pChequePaid.Acno = Me.AccountNumber
                        pChequePaid.ChequeAlpha = .ChequeAlpha
                        pChequePaid.ChequeNo = CInt(chqddnumber)
                        pChequePaid.Amount = Me.remtamount
                        pChequePaid.PaidDate = ICCDate
                        If pChequePaid.InsertUpdateRecord(1) = False Then
                            MarkChqPaid = False
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkChqPaid", g_modName)
        End Try

        pChequePaid = Nothing
    End Function
    ''' <summary>
    ''' Delegates to dICC, passing the optional query through.
    ''' </summary>
    Public Function GetRecordForMultipeEntry(ByVal pBranchCode As Integer, ByVal pBillsType As Short, ByVal pYear As Integer, Optional ByVal sQuery As Object = Nothing) As DataTable
        Dim IccData As New dICC
        Try
            IccData = New dICC
            GetRecordForMultipeEntry = IccData.GetRecordForMultipeEntry(pBranchCode, pBillsType, pYear, sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForMultipeEntry", g_modName)
        Finally
            IccData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Delegates to dICC, which looks up the clearing row by account, date and particulars.
    ''' </summary>
    Public Function IsLotGenerateForICC(ByVal pAcno As Double, ByVal pTrnDate As Date, ByVal mParticulars As String) As Boolean
        Dim IccData As New dICC
        Try
            IsLotGenerateForICC = IccData.IsLotGenerateForICC(pAcno, pTrnDate, mParticulars)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsLotGenerateForICC", g_modName)
        Finally
            IccData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Completes receipt, realisation and, for bank nature 11 with an own-bank receiver, remittance
    ''' in a single write, then posts the money. rsMain must already hold the record loaded by
    ''' GetRecord; otherwise the function returns False without doing anything.
    ''' </summary>
    Public Function ICCRealizationForNotLocalClearing(ByVal IccRealisationRemarks As String) As Boolean
        'Receive, realise and remit in one step where local clearing is not available
        Dim IccData As New dICC
        Try
            If IsNothing(rsMain) = True Then Exit Function
            If rsMain.Rows.Count = 0 Then Exit Function
            With rsMain.Rows(0)
                Me.isChqReceived = 1
                Me.isChqRealised = 1
                Me.IsChqReceivedAuthorised = 1
                Me.isChqRealisedAuthorised = 1
                ' Status 1 is only a starting value. It is replaced below by 7 under bank nature
                ' 11, or by 5 otherwise.
                .Item("Iccindicator") = 1
                .Item("supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
                .Item("isbookingauthorised") = 1
                Me.isBookingAuthorised = 1
                .Item("realisedate") = FetchWorkingDate(Me.BranchCode)
                .Item("realisationauthorised") = 1

                .Item("iccrealisationremarks") = IccRealisationRemarks
                .Item("ischqreceived") = 1
                .Item("ischqrealised") = 1
                .Item("ischqreceivedauthorised") = 1
                .Item("ischqrealisedauthorised") = 1
                .Item("remtcommission") = IIf(RemtCommission = 0, System.DBNull.Value, RemtCommission)
                .Item("remtpostage") = IIf(RemtPostage = 0, System.DBNull.Value, RemtPostage)
                .Item("remtadjustment") = IIf(RemtAdjustment = 0, System.DBNull.Value, RemtAdjustment)
                .Item("remtamount") = IIf(remtamount = 0, System.DBNull.Value, remtamount)
                .Item("remtoperator") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
                If GetBankNature() = 11 Then
                    .Item("iccindicator") = vcSTATUSREMITTANCEAUTHORISE
                Else
                    .Item("iccindicator") = vcSTATUSREALISEAUTHORISE
                End If
                If GetBankNature() = 11 Then

                    .Item("isChqReceived") = 1
                    .Item("isChqRealised") = 1
                    .Item("IsChqReceivedAuthorised") = 1
                    .Item("isChqRealisedAuthorised") = 1

                    ' Under bank nature 11 with an own-bank receiver, the cheque is also remitted
                    ' and the remittance authorised. The remarks become the remittance remark, and
                    ' the supervisor is recorded as both remittance operator and supervisor.
                    If recbank = vcOwnBank Then
                        .Item("isChqRemitted") = 1
                        .Item("remittanceauthorised") = 1
                        .Item("remtremark") = IccRealisationRemarks
                        .Item("remtsupervisor") = Supervisor
                        .Item("remtoperator") = Supervisor
                    End If
                End If
                ' After the row is written, the posting result replaces the function's result.
                ' That later result decides whether the reload and rewrite for an own-bank
                ' receiver run.
                ICCRealizationForNotLocalClearing = IccData.InsertUpdateRecord(rsMain)
                If ICCRealizationForNotLocalClearing = True Then
                    ICCRealizationForNotLocalClearing = PostAcEntriesOn_ICCRealizationForNotLocalClearing()
                    If recbank = vcOwnBank Then
                        MarkOCCAsRemitted(Me.BranchCode, Me.chqddnumber)

                        fAddInOCCRecTable(1)
                        If ICCRealizationForNotLocalClearing = True Then
                            ' The reload uses the current OperationType and clears ErrorStr. The
                            ' charges from fAddInOCCRecTable are copied back and FillRs runs again
                            ' before the row is written a second time.
                            Call GetRecord(Me.BranchCode, Me.iccType, Me.ICCNumber, Me.ICCYear)
                            Call FillRs()
                            Me.RemtAdjustment = Me.curSendExchange
                            Me.RemtPostage = Me.curSendPostage
                            Call FillRs()
                            ICCRealizationForNotLocalClearing = IccData.InsertUpdateRecord(rsMain)
                        End If
                    End If
                End If

                If recbank = vcOwnBank Then
                    If ICCRealizationForNotLocalClearing Then
                        ' The OCC is marked as received with pIsForRelised True, but only when
                        ' everything before it succeeded.
                        fMarkAsICCRecInOCC(True)
                    End If
                End If

                If rsMain.Rows(0).Item("isChqRealisedAuthorised").ToString = "1" And rsMain.Rows(0).Item("ischqReturned").ToString <> "1" Then
                    Dim ics As New dCustomerAlerts
                    Call ics.GenerateICCRealiseAlerts(BranchCode, iccType, ICCNumber, ICCYear, nodenumber, Operator_Renamed)
                    ics = Nothing
                End If
                Return ICCRealizationForNotLocalClearing
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ICCRealizationForNotLocalClearing", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Posts the two legs for a realisation without local clearing: code 6 against the customer
    ''' account, then code 3 against the bill control GL when that GL is not 0. The second leg runs
    ''' only if the first succeeded. Returns False only when no bill control record exists for
    ''' iccType.
    ''' </summary>
    Private Function PostAcEntriesOn_ICCRealizationForNotLocalClearing() As Boolean
        Dim ICCPur_GLAc As Double
        Dim pBillsCommon As New bBillsCommon
        Dim pBill As New bBillsControl
        Dim varParticulars As String
        Dim varResult1 As Boolean
        Dim varResult As Boolean
        Try
            pBillsCommon = New bBillsCommon
            pBill = New bBillsControl
            varResult1 = False
            varParticulars = CStr(Me.iccType) & " - " & Me.ICCNumber & " - " & Me.ICCYear & " PAYEE : " & Me.pay
            With pBillsCommon
                varResult = .PostDailyTrans(Me.nodenumber, Me.CreditAmount, 6, "By ICC Chq. booking " & varParticulars, Me.AccountNumber, Me.ICCNumber, Me.ICCDate, 2, 3, 1, 111, 0, Me.BranchCode, Me.Supervisor, Me.Operator_Renamed, 1, Me.chqddalpha, Me.chqddnumber, Me.chqdddate, False, False, True, False, False, "", 0, Nothing, 0, False)

                If pBill.GetRecord(Me.iccType) Then
                    ICCPur_GLAc = pBill.GlNo
                    If ICCPur_GLAc <> 0 Then
                        If varResult = True Then
                            varResult = .PostDailyTrans(Me.nodenumber, Me.CreditAmount, 3, varParticulars & " Debit Acno : " & Me.AccountNumber & " Name : " & GetAcNameForAcNo(Me.AccountNumber) & " Chq No :" & chqddalpha & " " & chqddnumber, ICCPur_GLAc, Me.ICCNumber, Me.ICCDate, 2, 3, 1, 111, 0, Me.BranchCode, Me.Supervisor, Me.Operator_Renamed, 1, "ICC", 0, Me.chqdddate, False, False, False, False, False, "", 0, Nothing, 0, False)

                        Else
                            varResult1 = False
                        End If
                    End If
                    PostAcEntriesOn_ICCRealizationForNotLocalClearing = True

                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostAcEntriesOn_ICCRealizationForNotLocalClearing", g_modName)
        Finally
            pBillsCommon = Nothing
            pBill = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Accepts an account that exists, passes IsValidAccount and has base type 1 to 5. A number of
    ''' 0 or less is accepted only when pNullAsValid is True. Failures append the account's own
    ''' message or Msg1109.
    ''' </summary>
    Private Function fIsAcNoValid(ByVal pAcNo As Double, Optional ByRef pNullAsValid As Boolean = False) As Boolean
        Dim pacdb As bAccounts
        Try
            If pAcNo <= 0 Then
                If pNullAsValid = True Then
                    Return True
                Else
                    Return False
                End If
            End If
            pacdb = New bAccounts
            With pacdb
                fIsAcNoValid = .GetRecord(pAcNo, Nothing, 0, 0, True, True)
                If fIsAcNoValid = True Then
                    If .IsValidAccount Then
                        Select Case .BaseType
                            Case 1, 2, 3, 4, 5
                                Return True
                            Case Else
                                Return False
                        End Select
                    Else
                        ErrorStr = ErrorStr & .ErrorStr
                        Return False
                    End If
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1109") & vbCrLf
                    Return False
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsAcNoValid", g_modName)
        Finally
            pacdb = Nothing
        End Try
    End Function

End Class
