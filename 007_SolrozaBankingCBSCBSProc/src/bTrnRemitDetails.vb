' Holds one remittance detail row as a set of properties and moves it to and from a one-row
' DataTable that comes from the CBSData dTrnRemitDetails data class. Each lookup method asks the
' data class for a table and stores it in rsMain. When that table has a row, FillProperties copies
' row 0 into the properties. InsertUpdateRecord goes the other way: FillRs writes the properties
' into the row and the table is handed back to the data class, so an update needs a successful
' lookup first. The list and query methods return the data class's results without touching rsMain
' or the properties; only GetListForPrinting changes its result, adding a print description to
' each row.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' The class keeps no connection of its own. Every method creates a fresh dTrnRemitDetails, uses it
''' for one call and drops it, so rsMain and the property fields are the only state carried between
''' calls.
''' </summary>
Public Class bTrnRemitDetails
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' The module name passed to LANVOVEXError, so rethrown errors carry this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTrnRemitDetails"

    ''' <summary>
    ''' Set on the first Dispose call so that repeated calls skip releasing rsMain again.
    ''' </summary>
    Private disposed As Boolean

    Public CalculatedComm As Decimal
    Public CalculatedExch As Decimal
    Public CalculatedServiceTaxComm As Decimal
    Public CalculatedServiceTaxExch As Decimal
    Public CalcServiceTaxCommInfo As String
    Public CalcServiceTaxExchInfo As String
    Public CalcServiceTaxVoucherInfo As String

    Private mvarAuto As Integer
    ''' <summary>
    ''' TrnDate, AdviceDate and PaymentDate are held as Object rather than Date so they can carry
    ''' DBNull.Value straight from the table and back when the column is null.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarAcNo As Double
    Private mvarSubTrCode As String
    Private mvarRemBankCode As Short
    Private mvarRemBranchCode As Integer
    Private mvarScheduleType As String
    Private mvarschedulenumber As Long
    Private mvarFavouring As String
    Private mvarBCRemarks As String
    Private mvarAdviceNumber As Long
    Private mvarAdviceDate As Object
    Private mvarProtectionNumber As Integer
    Private mvarCOTNumber As Integer
    Private mvarCommission As Decimal
    Private mvarExchange As Decimal
    Private mvarCommPattern As String
    Private mvarExchPattern As String
    Private mvarCommSubPattern As String
    Private mvarExchSubPattern As String
    Private mvarInstrumentFrom As Double
    Private mvarCrossMarking As Short
    Private mvarRemmiterName As String
    Private mvarAuthoriseSign1 As Integer
    Private mvarAuthoriseSign2 As Integer
    Private mvarDraftDetailCode As Long
    Private mvarPrintStatus As Short
    Private mvarPrintedBy As Integer
    Private mvarPrintedFromNode As Short
    Private mvarInstrumentNumber As Integer
    Private mvarInstrumentAlpha As String
    Private mvarInstrumentStatus As Short
    Private mvarDupInstrumentNumber As Integer
    Private mvarDupInstrumentAlpha As String
    Private mvarDupInstrumentStatus As Short
    Private mvarDDPANNo As String
    Private mvarRePrintReason As Short
    Private mvarIsForConstituentBank As Byte
    Private mvarRemConstituentBankCode As Integer
    Private mvarRemConstituentBranchCode As Integer
    Private mvarPaymentDate As Object
    Private mvarMTAcno As Double
    Private mvarInstrDetPending As Short
    Private mvarPaidByBranch As Integer
    Private mvarModuleType As Integer
    Private mvarIsMas As Byte
    Private mvarCyphercode As Integer

    ''' <summary>
    ''' The working table shared by all methods. Lookup methods replace it, FillProperties and
    ''' FillRs use only its first row, InsertUpdateRecord sends it to the data class, and Dispose
    ''' clears and releases it. It is Nothing until a lookup or InsertUpdateRecord assigns it.
    ''' </summary>
    Private rsMain As DataTable
    Public Property PaymentDate() As Object
        Get
            PaymentDate = mvarPaymentDate
        End Get
        Set(ByVal Value As Object)
            mvarPaymentDate = Value
        End Set
    End Property
    Public Property MTAcno() As Double
        Get
            MTAcno = mvarMTAcno
        End Get
        Set(ByVal Value As Double)
            mvarMTAcno = Value
        End Set
    End Property
    Public Property ModuleType() As Integer
        Get
            ModuleType = mvarModuleType
        End Get
        Set(ByVal Value As Integer)
            mvarModuleType = Value
        End Set
    End Property
    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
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

    Public Property Acno() As Double
        Get
            Acno = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property

    Public Property SUBTRCODE() As String
        Get
            SUBTRCODE = mvarSubTrCode
        End Get
        Set(ByVal Value As String)
            mvarSubTrCode = Value
        End Set
    End Property

    Public Property RemBankCode() As Short
        Get
            RemBankCode = mvarRemBankCode
        End Get
        Set(ByVal Value As Short)
            mvarRemBankCode = Value
        End Set
    End Property

    Public Property RemBranchCode() As Integer
        Get
            RemBranchCode = mvarRemBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarRemBranchCode = Value
        End Set
    End Property

    Public Property ScheduleType() As String
        Get
            ScheduleType = mvarScheduleType
        End Get
        Set(ByVal Value As String)
            mvarScheduleType = Value
        End Set
    End Property

    Public Property schedulenumber() As Long
        Get
            schedulenumber = mvarschedulenumber
        End Get
        Set(ByVal Value As Long)
            mvarschedulenumber = Value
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

    Public Property BCRemarks() As String
        Get
            BCRemarks = mvarBCRemarks
        End Get
        Set(ByVal Value As String)
            mvarBCRemarks = Value
        End Set
    End Property

    Public Property AdviceNumber() As Long
        Get
            AdviceNumber = mvarAdviceNumber
        End Get
        Set(ByVal Value As Long)
            mvarAdviceNumber = Value
        End Set
    End Property

    Public Property AdviceDate() As Object
        Get
            AdviceDate = mvarAdviceDate
        End Get
        Set(ByVal Value As Object)
            mvarAdviceDate = Value
        End Set
    End Property

    Public Property ProtectionNumber() As Integer
        Get
            ProtectionNumber = mvarProtectionNumber
        End Get
        Set(ByVal Value As Integer)
            mvarProtectionNumber = Value
        End Set
    End Property

    Public Property COTNumber() As Integer
        Get
            COTNumber = mvarCOTNumber
        End Get
        Set(ByVal Value As Integer)
            mvarCOTNumber = Value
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

    Public Property Exchange() As Decimal
        Get
            Exchange = mvarExchange
        End Get
        Set(ByVal Value As Decimal)
            mvarExchange = Value
        End Set
    End Property

    Public Property InstrumentFrom() As Double
        Get
            InstrumentFrom = mvarInstrumentFrom
        End Get
        Set(ByVal Value As Double)
            mvarInstrumentFrom = Value
        End Set
    End Property

    Public Property CrossMarking() As Short
        Get
            CrossMarking = mvarCrossMarking
        End Get
        Set(ByVal Value As Short)
            mvarCrossMarking = Value
        End Set
    End Property

    Public Property RemmiterName() As String
        Get
            RemmiterName = mvarRemmiterName
        End Get
        Set(ByVal Value As String)
            mvarRemmiterName = Value
        End Set
    End Property

    Public Property AuthoriseSign1() As Integer
        Get
            AuthoriseSign1 = mvarAuthoriseSign1
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoriseSign1 = Value
        End Set
    End Property

    Public Property AuthoriseSign2() As Integer
        Get
            AuthoriseSign2 = mvarAuthoriseSign2
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoriseSign2 = Value
        End Set
    End Property

    Public Property DraftDetailCode() As Long
        Get
            DraftDetailCode = mvarDraftDetailCode
        End Get
        Set(ByVal Value As Long)
            mvarDraftDetailCode = Value
        End Set
    End Property

    Public Property PrintStatus() As Short
        Get
            PrintStatus = mvarPrintStatus
        End Get
        Set(ByVal Value As Short)
            mvarPrintStatus = Value
        End Set
    End Property

    Public Property PrintedBy() As Integer
        Get
            PrintedBy = mvarPrintedBy
        End Get
        Set(ByVal Value As Integer)
            mvarPrintedBy = Value
        End Set
    End Property

    Public Property PrintedFromNode() As Short
        Get
            PrintedFromNode = mvarPrintedFromNode
        End Get
        Set(ByVal Value As Short)
            mvarPrintedFromNode = Value
        End Set
    End Property

    Public Property InstrumentNumber() As Integer
        Get
            InstrumentNumber = mvarInstrumentNumber
        End Get
        Set(ByVal Value As Integer)
            mvarInstrumentNumber = Value
        End Set
    End Property

    Public Property InstrumentAlpha() As String
        Get
            ' Appending "" turns an unset (Nothing) field into "", so callers and the comparisons
            ' in FillRs always get a String; a freshly created object returns "" here, not
            ' Nothing.
            InstrumentAlpha = mvarInstrumentAlpha & ""
        End Get
        Set(ByVal Value As String)
            mvarInstrumentAlpha = Value
        End Set
    End Property

    Public Property InstrumentStatus() As Short
        Get
            InstrumentStatus = mvarInstrumentStatus
        End Get
        Set(ByVal Value As Short)
            mvarInstrumentStatus = Value
        End Set
    End Property

    Public Property DupInstrumentNumber() As Integer
        Get
            DupInstrumentNumber = mvarDupInstrumentNumber
        End Get
        Set(ByVal Value As Integer)
            mvarDupInstrumentNumber = Value
        End Set
    End Property

    Public Property DupInstrumentAlpha() As String
        Get
            ' Same Nothing-to-empty conversion as InstrumentAlpha, so a never-set duplicate alpha
            ' reads as "".
            DupInstrumentAlpha = mvarDupInstrumentAlpha & ""
        End Get
        Set(ByVal Value As String)
            mvarDupInstrumentAlpha = Value
        End Set
    End Property

    Public Property DupInstrumentStatus() As Short
        Get
            DupInstrumentStatus = mvarDupInstrumentStatus
        End Get
        Set(ByVal Value As Short)
            mvarDupInstrumentStatus = Value
        End Set
    End Property

    Public Property IsForConstituentBank() As Byte
        Get
            IsForConstituentBank = mvarIsForConstituentBank
        End Get
        Set(ByVal Value As Byte)
            mvarIsForConstituentBank = Value
        End Set
    End Property

    Public Property RemConstituentBankCode() As Integer
        Get
            RemConstituentBankCode = mvarRemConstituentBankCode
        End Get
        Set(ByVal Value As Integer)
            mvarRemConstituentBankCode = Value
        End Set
    End Property

    Public Property RemConstituentBranchCode() As Integer
        Get
            RemConstituentBranchCode = mvarRemConstituentBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarRemConstituentBranchCode = Value
        End Set
    End Property

    Public Property CommPattern() As String
        Get
            CommPattern = mvarCommPattern
        End Get
        Set(ByVal Value As String)
            mvarCommPattern = Value
        End Set
    End Property

    Public Property ExchPattern() As String
        Get
            ExchPattern = mvarExchPattern
        End Get
        Set(ByVal Value As String)
            mvarExchPattern = Value
        End Set
    End Property
    Public Property DDPANNo() As String
        Get
            DDPANNo = mvarDDPANNo
        End Get
        Set(ByVal Value As String)
            mvarDDPANNo = Value
        End Set
    End Property

    Public Property CommSubPattern() As String
        Get
            CommSubPattern = mvarCommSubPattern
        End Get
        Set(ByVal Value As String)
            mvarCommSubPattern = Value
        End Set
    End Property

    Public Property ExchSubPattern() As String
        Get
            ExchSubPattern = mvarExchSubPattern
        End Get
        Set(ByVal Value As String)
            mvarExchSubPattern = Value
        End Set
    End Property

    Public Property RePrintReason() As Short
        Get
            RePrintReason = mvarRePrintReason
        End Get
        Set(ByVal Value As Short)
            mvarRePrintReason = Value
        End Set
    End Property
    Public Property InstrDetPending() As Short
        Get
            InstrDetPending = mvarInstrDetPending
        End Get
        Set(ByVal Value As Short)
            mvarInstrDetPending = Value
        End Set
    End Property

    Public Property PaidByBranch() As Integer
        Get
            PaidByBranch = mvarPaidByBranch
        End Get
        Set(ByVal Value As Integer)
            mvarPaidByBranch = Value
        End Set
    End Property
    Public Property IsMas() As Byte
        Get
            IsMas = mvarIsMas
        End Get
        Set(ByVal Value As Byte)
            mvarIsMas = Value
        End Set
    End Property
    Public Property Cyphercode() As Integer
        Get
            Cyphercode = mvarCyphercode
        End Get
        Set(ByVal Value As Integer)
            mvarCyphercode = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, mapping each DBNull to a neutral value: 0 for
    ''' numbers, "" for text, and DBNull.Value itself for the three dates. Callers must ensure
    ''' rsMain has at least one row, because Rows(0) on an empty table throws; further rows are
    ''' ignored. With Option Strict Off each IIf result, an Object, is converted to the property's
    ''' type at run time. A stored value too large for a Short property such as RemBankCode raises
    ''' an overflow that reaches the Catch below.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain

                ' IIf evaluates both branches, so the cell is read even when it is null. That is
                ' harmless because reading a DBNull cell does not throw and only the chosen branch
                ' is kept. Example: a null Auto cell gives AutoID 0, which FillRs later writes
                ' back as DBNull.
                AutoID = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                ' The date stays DBNull.Value instead of becoming a default date, so TrnDate
                ' round-trips unchanged through FillRs, which copies it without any test.
                TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")), System.DBNull.Value, .Rows(0)("TrnDate"))

                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))

                Acno = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))

                SUBTRCODE = IIf(IsDBNull(.Rows(0)("SubTrCode")), "", .Rows(0)("SubTrCode"))

                RemBankCode = IIf(IsDBNull(.Rows(0)("RemBankCode")), 0, .Rows(0)("RemBankCode"))

                RemBranchCode = IIf(IsDBNull(.Rows(0)("RemBranchCode")), 0, .Rows(0)("RemBranchCode"))

                ScheduleType = IIf(IsDBNull(.Rows(0)("ScheduleType")), "", .Rows(0)("ScheduleType"))

                schedulenumber = IIf(IsDBNull(.Rows(0)("ScheduleNumber")), 0, .Rows(0)("ScheduleNumber"))

                Favouring = IIf(IsDBNull(.Rows(0)("Favouring")), "", .Rows(0)("Favouring"))

                BCRemarks = IIf(IsDBNull(.Rows(0)("BCRemarks")), "", .Rows(0)("BCRemarks"))

                AdviceNumber = IIf(IsDBNull(.Rows(0)("AdviceNumber")), 0, .Rows(0)("AdviceNumber"))

                AdviceDate = IIf(IsDBNull(.Rows(0)("AdviceDate")), System.DBNull.Value, .Rows(0)("AdviceDate"))

                ProtectionNumber = IIf(IsDBNull(.Rows(0)("ProtectionNumber")), 0, .Rows(0)("ProtectionNumber"))

                COTNumber = IIf(IsDBNull(.Rows(0)("COTNumber")), 0, .Rows(0)("COTNumber"))

                Commission = IIf(IsDBNull(.Rows(0)("Commission")), 0, .Rows(0)("Commission"))

                Exchange = IIf(IsDBNull(.Rows(0)("Exchange")), 0, .Rows(0)("Exchange"))

                CommPattern = IIf(IsDBNull(.Rows(0)("CommPattern")), "", .Rows(0)("CommPattern"))

                ExchPattern = IIf(IsDBNull(.Rows(0)("ExchPattern")), "", .Rows(0)("ExchPattern"))

                InstrumentFrom = IIf(IsDBNull(.Rows(0)("InstrumentFrom")), 0, .Rows(0)("InstrumentFrom"))

                CrossMarking = IIf(IsDBNull(.Rows(0)("CrossMarking")), 0, .Rows(0)("CrossMarking"))

                RemmiterName = IIf(IsDBNull(.Rows(0)("RemmiterName")), "", .Rows(0)("RemmiterName"))

                AuthoriseSign1 = IIf(IsDBNull(.Rows(0)("AuthoriseSign1")), 0, .Rows(0)("AuthoriseSign1"))

                AuthoriseSign2 = IIf(IsDBNull(.Rows(0)("AuthoriseSign2")), 0, .Rows(0)("AuthoriseSign2"))

                DraftDetailCode = IIf(IsDBNull(.Rows(0)("DraftDetailCode")), 0, .Rows(0)("DraftDetailCode"))

                PrintStatus = IIf(IsDBNull(.Rows(0)("PrintStatus")), 0, .Rows(0)("PrintStatus"))

                PrintedBy = IIf(IsDBNull(.Rows(0)("PrintedBy")), 0, .Rows(0)("PrintedBy"))

                PrintedFromNode = IIf(IsDBNull(.Rows(0)("PrintedFromNode")), 0, .Rows(0)("PrintedFromNode"))

                InstrumentNumber = IIf(IsDBNull(.Rows(0)("InstrumentNumber")), 0, .Rows(0)("InstrumentNumber"))

                ' A null InstrumentAlpha becomes "", and FillRs stores "" rather than DBNull for
                ' this column, so after a save it holds an empty string instead of null.
                InstrumentAlpha = IIf(IsDBNull(.Rows(0)("InstrumentAlpha")), "", .Rows(0)("InstrumentAlpha"))

                InstrumentStatus = IIf(IsDBNull(.Rows(0)("InstrumentStatus")), 0, .Rows(0)("InstrumentStatus"))

                DupInstrumentNumber = IIf(IsDBNull(.Rows(0)("DupInstrumentNumber")), 0, .Rows(0)("DupInstrumentNumber"))

                DupInstrumentAlpha = IIf(IsDBNull(.Rows(0)("DupInstrumentAlpha")), "", .Rows(0)("DupInstrumentAlpha"))

                DupInstrumentStatus = IIf(IsDBNull(.Rows(0)("DupInstrumentStatus")), 0, .Rows(0)("DupInstrumentStatus"))

                IsForConstituentBank = IIf(IsDBNull(.Rows(0)("IsForConstituentBank")), 0, .Rows(0)("IsForConstituentBank"))

                RemConstituentBankCode = IIf(IsDBNull(.Rows(0)("RemConstituentBankCode")), 0, .Rows(0)("RemConstituentBankCode"))

                RemConstituentBranchCode = IIf(IsDBNull(.Rows(0)("RemConstituentBranchCode")), 0, .Rows(0)("RemConstituentBranchCode"))

                DDPANNo = IIf(IsDBNull(.Rows(0)("DDPANNo")), "", .Rows(0)("DDPANNo"))

                CommSubPattern = IIf(IsDBNull(.Rows(0)("CommSubPattern")), "", .Rows(0)("CommSubPattern"))

                ExchSubPattern = IIf(IsDBNull(.Rows(0)("ExchSubPattern")), "", .Rows(0)("ExchSubPattern"))

                RePrintReason = IIf(IsDBNull(.Rows(0)("RePrintReason")), 0, .Rows(0)("RePrintReason"))

                InstrDetPending = IIf(IsDBNull(.Rows(0)("InstrDetPending")), 0, .Rows(0)("InstrDetPending"))

                PaymentDate = IIf(IsDBNull(.Rows(0)("PaymentDate")), System.DBNull.Value, .Rows(0)("PaymentDate"))
                ' These columns are read like the others, but FillRs writes them back without the
                ' zero-to-null mapping. A null MTAcno, ModuleType, Cyphercode or IsMas therefore
                ' returns to the table as 0.
                MTAcno = IIf(IsDBNull(.Rows(0)("MTAcno")), 0, .Rows(0)("MTAcno"))
                ModuleType = IIf(IsDBNull(.Rows(0)("ModuleType")), 0, .Rows(0)("ModuleType"))
                Cyphercode = IIf(IsDBNull(.Rows(0)("Cyphercode")), 0, .Rows(0)("Cyphercode"))

                IsMas = IIf(IsDBNull(.Rows(0)("IsMas")), 0, .Rows(0)("IsMas"))

            End With

        Catch ex As Exception
            ' The error is rethrown through LANVOVEXError with this method's name and the module name,
            ' so nothing is swallowed.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try
    End Sub

    ''' <summary>
    ''' Copies the properties into row 0 of rsMain, the reverse of FillProperties. For most columns
    ''' a 0 or "" property is stored as DBNull, so a zero or empty property and a null column mean
    ''' the same thing: Commission 0 is saved as DBNull and reads back as 0. TrnDate, RePrintReason,
    ''' InstrDetPending, MTAcno, ModuleType, IsMas and Cyphercode are copied as they are. The two
    ''' alpha columns store "" instead of DBNull. rsMain must already hold a row containing every
    ''' column named here, or the indexer throws.
    ''' </summary>
    Private Sub FillRs()


        Try
            With rsMain

                .Rows(0)("Auto") = IIf(AutoID = 0, System.DBNull.Value, AutoID)
                .Rows(0)("TrnDate") = TrnDate
                ' Example of the mapping: a BranchCode of 0 is written as DBNull, and a BranchCode
                ' of 12 is written as 12.
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                .Rows(0)("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
                ' VB string comparison treats Nothing as equal to "", so a SUBTRCODE that was
                ' never set is also stored as DBNull.
                .Rows(0)("SubTrCode") = IIf(SUBTRCODE = "", System.DBNull.Value, SUBTRCODE)


                .Rows(0)("RemBankCode") = IIf(RemBankCode = 0, System.DBNull.Value, RemBankCode)

                .Rows(0)("RemBranchCode") = IIf(RemBranchCode = 0, System.DBNull.Value, RemBranchCode)

                .Rows(0)("ScheduleType") = IIf(ScheduleType = "", System.DBNull.Value, ScheduleType)

                .Rows(0)("ScheduleNumber") = IIf(schedulenumber = 0, System.DBNull.Value, schedulenumber)

                .Rows(0)("Favouring") = IIf(Favouring = "", System.DBNull.Value, Favouring)

                .Rows(0)("BCRemarks") = IIf(BCRemarks = "", System.DBNull.Value, BCRemarks)


                .Rows(0)("AdviceNumber") = IIf(AdviceNumber = 0, System.DBNull.Value, AdviceNumber)
                ' IsNothing is False for DBNull.Value, so a date that FillProperties set to
                ' DBNull.Value takes the second branch and is written back as DBNull.Value anyway.
                ' Either way a missing date ends up null in the row.
                .Rows(0)("AdviceDate") = IIf(IsNothing(AdviceDate), System.DBNull.Value, AdviceDate)

                .Rows(0)("ProtectionNumber") = IIf(ProtectionNumber = 0, System.DBNull.Value, ProtectionNumber)

                .Rows(0)("COTNumber") = IIf(COTNumber = 0, System.DBNull.Value, COTNumber)

                .Rows(0)("Commission") = IIf(Commission = 0, System.DBNull.Value, Commission)

                .Rows(0)("Exchange") = IIf(Exchange = 0, System.DBNull.Value, Exchange)
                .Rows(0)("CommPattern") = IIf(CommPattern = "", System.DBNull.Value, CommPattern)
                .Rows(0)("ExchPattern") = IIf(ExchPattern = "", System.DBNull.Value, ExchPattern)
                .Rows(0)("InstrumentFrom") = IIf(InstrumentFrom = 0, System.DBNull.Value, InstrumentFrom)

                .Rows(0)("CrossMarking") = IIf(CrossMarking = 0, System.DBNull.Value, CrossMarking)

                .Rows(0)("RemmiterName") = IIf(RemmiterName = "", System.DBNull.Value, RemmiterName)

                .Rows(0)("AuthoriseSign1") = IIf(AuthoriseSign1 = 0, System.DBNull.Value, AuthoriseSign1)

                .Rows(0)("AuthoriseSign2") = IIf(AuthoriseSign2 = 0, System.DBNull.Value, AuthoriseSign2)

                .Rows(0)("DraftDetailCode") = IIf(DraftDetailCode = 0, System.DBNull.Value, DraftDetailCode)

                .Rows(0)("PrintStatus") = IIf(PrintStatus = 0, System.DBNull.Value, PrintStatus)

                .Rows(0)("PrintedBy") = IIf(PrintedBy = 0, System.DBNull.Value, PrintedBy)

                .Rows(0)("PrintedFromNode") = IIf(PrintedFromNode = 0, System.DBNull.Value, PrintedFromNode)

                .Rows(0)("InstrumentNumber") = IIf(InstrumentNumber = 0, System.DBNull.Value, InstrumentNumber)

                ' Only the instrument alpha is trimmed before storing, so " AB " is saved as "AB".
                ' DupInstrumentAlpha below is saved untrimmed.
                .Rows(0)("InstrumentAlpha") = IIf(InstrumentAlpha = "", "", Trim(InstrumentAlpha))

                .Rows(0)("InstrumentStatus") = IIf(InstrumentStatus = 0, System.DBNull.Value, InstrumentStatus)

                .Rows(0)("DupInstrumentNumber") = IIf(DupInstrumentNumber = 0, System.DBNull.Value, DupInstrumentNumber)

                .Rows(0)("DupInstrumentAlpha") = IIf(DupInstrumentAlpha = "", "", DupInstrumentAlpha)

                .Rows(0)("DupInstrumentStatus") = IIf(DupInstrumentStatus = 0, System.DBNull.Value, DupInstrumentStatus)

                .Rows(0)("IsForConstituentBank") = IIf(IsForConstituentBank = 0, System.DBNull.Value, IsForConstituentBank)

                .Rows(0)("RemConstituentBankCode") = IIf(RemConstituentBankCode = 0, System.DBNull.Value, RemConstituentBankCode)

                .Rows(0)("RemConstituentBranchCode") = IIf(RemConstituentBranchCode = 0, System.DBNull.Value, RemConstituentBranchCode)

                .Rows(0)("DDPANNo") = IIf(DDPANNo = "", System.DBNull.Value, DDPANNo)

                .Rows(0)("CommSubPattern") = IIf(CommSubPattern = "", System.DBNull.Value, CommSubPattern)

                .Rows(0)("ExchSubPattern") = IIf(ExchSubPattern = "", System.DBNull.Value, ExchSubPattern)

                ' From here on values are copied without the zero-to-null mapping: RePrintReason 0
                ' is stored as 0 and MTAcno 0 as 0, not DBNull.
                .Rows(0)("RePrintReason") = RePrintReason
                .Rows(0)("InstrDetPending") = InstrDetPending
                .Rows(0)("PaymentDate") = IIf(IsNothing(PaymentDate), System.DBNull.Value, PaymentDate)
                .Rows(0)("MTAcno") = MTAcno
                .Rows(0)("ModuleType") = ModuleType
                .Rows(0)("IsMas") = IsMas
                .Rows(0)("Cyphercode") = Cyphercode
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try
    End Sub

    ''' <summary>
    ''' Loads the record identified by branch, transaction date and auto number into rsMain and, if
    ''' a row comes back, into the properties. Returns True only in that case. Otherwise it returns
    ''' the default False, rsMain holds whatever the data class returned (possibly empty or
    ''' Nothing), and the properties keep any values from an earlier load.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, ByVal TDate As Date, ByVal AutoID As Integer) As Boolean

        Dim objBMain As Solroza.Banking.CBS.CBSData.dTrnRemitDetails

        Try
            objBMain = New Solroza.Banking.CBS.CBSData.dTrnRemitDetails
            rsMain = objBMain.GetRecord(BranchID, TDate, AutoID)

            ' The Nothing test comes first, so a missing table and an empty one both leave the
            ' result False without calling FillProperties.
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        Finally
            ' Only the local data class reference is dropped; rsMain keeps the returned table for
            ' a later InsertUpdateRecord.
            objBMain = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Saves the current properties through the data class and returns its result. In update mode
    ''' it reuses the row an earlier lookup left in rsMain, so a lookup must run first. In insert
    ''' mode it always builds a fresh table and appends a blank row for FillRs to fill.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim objBMain As Solroza.Banking.CBS.CBSData.dTrnRemitDetails

        Try

            objBMain = New Solroza.Banking.CBS.CBSData.dTrnRemitDetails
            ' Or evaluates both sides; this branch runs for every insert and for any call made
            ' before rsMain was assigned. GetRecord with auto number 0 is called for the table it
            ' assigns to rsMain, which supplies the column layout FillRs needs; its Boolean result
            ' is not used.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(BranchCode, TrnDate, 0)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' The new row is added before FillRs because FillRs writes only into Rows(0). When
                ' the lookup above returned an empty table, the added row is that row 0.
                Dim dr As DataRow = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If


            FillRs()
            Return objBMain.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objBMain = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Finds a draft or order by branch, alpha, number and date through the data class's
    ''' fGetRecordOnDDNo. It then reloads the full record by its auto number through GetRecord, so
    ''' rsMain and the properties are filled. Returns True only when both the search and the reload
    ''' find a row; an empty or missing search result gives False without touching rsMain.
    ''' </summary>
    Public Function fGetRecordOnDDPONo(ByVal pBranchId As Integer, ByVal pDDAlpha As String, ByVal pDDNo As String, ByVal pDDDate As Object, ByVal pRemitCancelType As RemittanceParam) As Boolean
        Dim objTrnClearing As Solroza.Banking.CBS.CBSData.dTrnRemitDetails
        Dim rs As DataTable

        Try
            objTrnClearing = New Solroza.Banking.CBS.CBSData.dTrnRemitDetails

            rs = objTrnClearing.fGetRecordOnDDNo(pBranchId, pDDAlpha, pDDNo, pDDDate, pRemitCancelType, "")

            If rs Is Nothing OrElse rs.Rows.Count = 0 Then
                fGetRecordOnDDPONo = False
            Else
                fGetRecordOnDDPONo = True

                ' Only the first match's auto value is used. pDDDate is passed where GetRecord
                ' expects a Date, so with Option Strict Off it is converted at run time, and a
                ' value that cannot become a date raises an error that the Catch rethrows.
                If GetRecord(pBranchId, pDDDate, rs.Rows(0)("auto")) Then
                    fGetRecordOnDDPONo = True
                Else
                    fGetRecordOnDDPONo = False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetRecordOnDDPONo", gModuleName)

        Finally
            rs = Nothing
            objTrnClearing = Nothing
        End Try

    End Function

    Public Function SaveAll() As Boolean
        Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveAll", gModuleName)

        End Try

    End Function


    ''' <summary>
    ''' Fetches the instruments for printing and adds a readable print status to each row.
    ''' FromAutoNo and ToAutoNo are optional; the branches below pass only the bounds the caller
    ''' supplied and leave the others to the data class's own optional defaults. Returns Nothing
    ''' instead of an empty table when no rows match.
    ''' </summary>
    Public Function GetListForPrinting(ByVal iBranchId As Integer, ByVal vTrnDate As Object, ByVal SUBTRCODE As String,
                                ByRef PrintStatus As PrintInstrumentEnum, ByRef BankSelection As Solroza.Banking.CBS.CBSData.dTrnRemitDetails.BankSelectionEnum, ByVal lngRemBranchCode As Integer, ByVal pAcNo As Double,
                                Optional ByRef FromAutoNo As Object = Nothing, Optional ByRef ToAutoNo As Object = Nothing) As DataTable

        Dim objTrnClearing As Solroza.Banking.CBS.CBSData.dTrnRemitDetails
        Dim rs As DataTable
        Dim dr As DataRow

        Try
            objTrnClearing = New Solroza.Banking.CBS.CBSData.dTrnRemitDetails

            ' Four cases: both bounds, only the lower, only the upper (its position kept by the
            ' empty argument slot), or neither.
            If Not IsNothing(FromAutoNo) Then
                If Not IsNothing(ToAutoNo) Then
                    rs = objTrnClearing.GetListForPrinting(iBranchId, vTrnDate, SUBTRCODE, PrintStatus, BankSelection, lngRemBranchCode, pAcNo, FromAutoNo, ToAutoNo)
                Else
                    rs = objTrnClearing.GetListForPrinting(iBranchId, vTrnDate, SUBTRCODE, PrintStatus, BankSelection, lngRemBranchCode, pAcNo, FromAutoNo)
                End If
            ElseIf Not IsNothing(ToAutoNo) Then
                rs = objTrnClearing.GetListForPrinting(iBranchId, vTrnDate, SUBTRCODE, PrintStatus, BankSelection, lngRemBranchCode, pAcNo, , ToAutoNo)
            Else
                rs = objTrnClearing.GetListForPrinting(iBranchId, vTrnDate, SUBTRCODE, PrintStatus, BankSelection, lngRemBranchCode, pAcNo)
            End If


            If rs Is Nothing OrElse rs.Rows.Count = 0 Then
                GetListForPrinting = Nothing
            Else
                For Each dr In rs.Rows

                    ' OrElse keeps the zero test from running on a null cell. A null or 0 status
                    ' becomes "Not-Printed", 1 becomes "Printed", and any other value leaves
                    ' PrintDesc as the data class returned it. The returned table must already
                    ' contain a PrintDesc column.
                    If IsDBNull(dr("PrintStatus")) OrElse dr("PrintStatus") = 0 Then
                        dr("PrintDesc") = "Not-Printed"
                    ElseIf dr("PrintStatus") = 1 Then
                        dr("PrintDesc") = "Printed"
                    End If

                Next

                GetListForPrinting = rs

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPrinting", gModuleName)

        Finally
            ' Clearing the local after the return value is assigned does not affect the table
            ' handed to the caller.
            rs = Nothing
            objTrnClearing = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the data class's query result as it is. Omitted optional filters reach the data
    ''' class with the defaults declared here, and rsMain and the properties are untouched.
    ''' </summary>
    Public Function GetDDQryDetails(ByVal pDDNo As Integer, Optional ByVal pDDAlpha As String = "", Optional ByVal pIssueBr As Integer = 0, Optional ByVal pIssueDate As Object = Nothing, Optional ByVal pAmt As Decimal = 0, Optional ByVal pPayingBr As Integer = 0) As DataTable
        Dim objTrnClearing As Solroza.Banking.CBS.CBSData.dTrnRemitDetails

        Try
            objTrnClearing = New Solroza.Banking.CBS.CBSData.dTrnRemitDetails

            GetDDQryDetails = objTrnClearing.GetDDQryDetails(pDDNo, pDDAlpha, pIssueBr, pIssueDate, pAmt, pPayingBr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDDQryDetails", gModuleName)
        Finally
            objTrnClearing = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pass-through: the branch and amount range bounds go to the data class unchanged, and its
    ''' table is returned without changes.
    ''' </summary>
    Public Function GetListForDDAdvicePrinting(ByVal iBranchId As Integer, ByVal vTrnDate As Object, ByVal dblDDAcNo As Double, ByVal SUBTRCODE As String, ByVal iAdviceType As BCPOStatusEnum, ByVal stBranchId As Integer, ByVal EndBranchId As Integer, ByVal StDDAmt As Double, ByVal EndDDAmt As Double) As DataTable
        Dim objTrnClearing As Solroza.Banking.CBS.CBSData.dTrnRemitDetails

        Try
            objTrnClearing = New Solroza.Banking.CBS.CBSData.dTrnRemitDetails

            GetListForDDAdvicePrinting = objTrnClearing.GetListForDDAdvicePrinting(iBranchId, vTrnDate, dblDDAcNo, SUBTRCODE, iAdviceType, stBranchId, EndBranchId, StDDAmt, EndDDAmt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDDAdvicePrinting", gModuleName)
        Finally
            objTrnClearing = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pass-through to the data class's register query. BankSelection is passed by reference, so
    ''' any value the data class assigns reaches the caller.
    ''' </summary>
    Public Function GetListForDDIssueRegisterPrinting(ByVal mFormtype As Solroza.Banking.CBS.CBSData.dTrnRemitDetails.GenerateAsciiFile, ByVal iBranchId As Integer, ByVal dblDDAcNo As Double, ByVal SUBTRCODE As String, ByVal iAdviceType As BCPOStatusEnum, ByVal vStartDate As Object, ByVal vEndDate As Object,
                                                      ByRef BankSelection As Solroza.Banking.CBS.CBSData.dTrnRemitDetails.BankSelectionEnum, ByVal lngRemBranchCode As Integer) As DataTable
        Dim objTrnClearing As Solroza.Banking.CBS.CBSData.dTrnRemitDetails

        Try
            objTrnClearing = New Solroza.Banking.CBS.CBSData.dTrnRemitDetails

            GetListForDDIssueRegisterPrinting = objTrnClearing.GetListForDDIssueRegisterPrinting(mFormtype, iBranchId, dblDDAcNo, SUBTRCODE, iAdviceType, vStartDate, vEndDate, BankSelection, lngRemBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDDIssueRegisterPrinting", gModuleName)
        Finally
            objTrnClearing = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pass-through as GetListForDDIssueRegisterPrinting with the extra working date.
    ''' BankSelection is again forwarded by reference.
    ''' </summary>
    Public Function GetListForDDAsciiAUCB(ByVal mFormtype As Solroza.Banking.CBS.CBSData.dTrnRemitDetails.GenerateAsciiFile, ByVal iBranchId As Integer, ByVal dblDDAcNo As Double, ByVal SUBTRCODE As String, ByVal iAdviceType As BCPOStatusEnum, ByVal vStartDate As Object, ByVal vEndDate As Object,
                                                      ByRef BankSelection As Solroza.Banking.CBS.CBSData.dTrnRemitDetails.BankSelectionEnum, ByVal lngRemBranchCode As Integer, ByVal mWorkingDate As Object) As DataTable
        Dim objTrnClearing As Solroza.Banking.CBS.CBSData.dTrnRemitDetails

        Try
            objTrnClearing = New Solroza.Banking.CBS.CBSData.dTrnRemitDetails

            GetListForDDAsciiAUCB = objTrnClearing.GetListForDDAsciiAUCB(mFormtype, iBranchId, dblDDAcNo, SUBTRCODE, iAdviceType, vStartDate, vEndDate, BankSelection, lngRemBranchCode, mWorkingDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDDAsciiAUCB", gModuleName)
        Finally
            objTrnClearing = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Looks up a record by account, indicator, instrument number, alpha, branch and date, and
    ''' loads it the way GetRecord does. coutInstrAmount is forwarded by reference to the data
    ''' class, so any amount it assigns reaches the caller whatever the Boolean result.
    ''' </summary>
    Public Function GetRecordByInstrNo_Alpha_Date(ByVal pAcNo As Double, ByVal pDDPOInd As Short, ByVal pInstrNo As Integer, ByVal pAlpha As String, ByVal pBranchId As Integer, ByVal PDate As Object, ByRef coutInstrAmount As Decimal) As Boolean
        Dim objTrnRemitDetails As Solroza.Banking.CBS.CBSData.dTrnRemitDetails

        Try
            objTrnRemitDetails = New Solroza.Banking.CBS.CBSData.dTrnRemitDetails
            rsMain = objTrnRemitDetails.GetRecordByInstrNo_Alpha_Date(pAcNo, pDDPOInd, pInstrNo, pAlpha, pBranchId, PDate, coutInstrAmount)
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()
                    GetRecordByInstrNo_Alpha_Date = True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByInstrNo_Alpha_Date", gModuleName)
        Finally
            objTrnRemitDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same loading pattern, keyed on indicator, alpha, number and date, with no branch or account.
    ''' coutInstrAmount is forwarded by reference as in GetRecordByInstrNo_Alpha_Date.
    ''' </summary>
    Public Function GetRecordByAlphaNumDate(ByVal pDDPOInd As RemittanceParam, ByVal pAlpha As String, ByVal pInstrNo As Integer, ByVal PDate As Object, ByRef coutInstrAmount As Decimal) As Boolean
        Dim objTrnRemitDetails As Solroza.Banking.CBS.CBSData.dTrnRemitDetails

        Try
            objTrnRemitDetails = New Solroza.Banking.CBS.CBSData.dTrnRemitDetails
            rsMain = objTrnRemitDetails.GetRecordByAlphaNumDate(pDDPOInd, pAlpha, pInstrNo, PDate, coutInstrAmount)
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()
                    GetRecordByAlphaNumDate = True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAlphaNumDate", gModuleName)
        Finally
            objTrnRemitDetails = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the count the data class reports; nothing is loaded into rsMain or the properties.
    ''' </summary>
    Public Function GetTotalNonPrintedInstrument(ByVal iBranchId As Integer, ByVal vTrnDate As Object, ByVal pSubTrCode As String, ByVal pBankSelection As Solroza.Banking.CBS.CBSData.dTrnRemitDetails.BankSelectionEnum) As Short

        Dim objTrnClearing As Solroza.Banking.CBS.CBSData.dTrnRemitDetails = Nothing

        Try
            objTrnClearing = New Solroza.Banking.CBS.CBSData.dTrnRemitDetails
            GetTotalNonPrintedInstrument = objTrnClearing.GetTotalNonPrintedInstrument(iBranchId, vTrnDate, pSubTrCode, pBankSelection)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalNonPrintedInstrument", gModuleName)
        Finally
            objTrnClearing = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Loads by indicator, branch, account, instrument number and alpha. pBranchId is ByRef and
    ''' handed on by reference, so a branch the data class assigns flows back to the caller.
    ''' </summary>
    Public Function GetRecordByInstrNo_Alpha(ByVal pDDPOInd As Byte, ByRef pBranchId As Integer, ByVal pAcNo As Double, ByVal pInstrumentNo As Integer, ByVal pInstrAlpha As String) As Boolean
        Dim objTrnRemitDetails As Solroza.Banking.CBS.CBSData.dTrnRemitDetails

        Try
            objTrnRemitDetails = New Solroza.Banking.CBS.CBSData.dTrnRemitDetails
            rsMain = objTrnRemitDetails.GetRecordByInstrNo_Alpha(pDDPOInd, pBranchId, pAcNo, pInstrumentNo, pInstrAlpha)
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()
                    GetRecordByInstrNo_Alpha = True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalNonPrintedInstrument", gModuleName)
        Finally
            objTrnRemitDetails = Nothing
        End Try
    End Function


    ''' <summary>
    ''' The data class instance is created inline for this one call, and the table it returns goes
    ''' back unchanged.
    ''' </summary>
    Public Function GetListForPaidMarking(ByVal Indicator As Short, ByVal AcNo As Long, ByVal FromTrnDate As Date, ByVal ToTrnDate As Date, ByVal pBranchCode As Integer, ByVal pInstNum As Integer, ByVal pWorkingDate As Date) As DataTable
        Dim rs As DataTable = Nothing
        Try

            rs = (New Solroza.Banking.CBS.CBSData.dTrnRemitDetails).GetListForPaidMarking(Indicator, AcNo, FromTrnDate, ToTrnDate, pBranchCode, pInstNum, pWorkingDate)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPaidMarking", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Releases rsMain through the private overload and suppresses finalization. Afterwards rsMain
    ''' is Nothing until another lookup or InsertUpdateRecord assigns it.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' The disposed flag is set before any work, so a second call does nothing. Rows are cleared
    ''' before the table itself is disposed and the field set to Nothing.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            Me.disposed = True
            If Not Me.rsMain Is Nothing Then
                If Me.rsMain.Rows.Count <> 0 Then Me.rsMain.Rows.Clear()
                Me.rsMain.Dispose()
                Me.rsMain = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns matching rows for a grid straight from the data class. Unlike fGetRecordOnDDPONo, it
    ''' does not load rsMain or the properties.
    ''' </summary>
    Public Function fGetRecordOnDDNoAndAmountForGrid(ByVal pBranchId As Integer, ByVal pDDAlpha As String, ByVal pDDNo As Integer, ByVal pDDDate As Object, ByVal pRemitCancelType As RemittanceParam, ByVal pAmount As Decimal, ByVal iPrintedNotPrinted As Short, Optional ByVal sQuery As String = "") As DataTable
        Dim objTrnClearing As Solroza.Banking.CBS.CBSData.dTrnRemitDetails
        Dim rs As DataTable

        Try
            objTrnClearing = New Solroza.Banking.CBS.CBSData.dTrnRemitDetails

            Return objTrnClearing.fGetRecordOnDDNoAndAmountForGrid(pBranchId, pDDAlpha, pDDNo, pDDDate, pRemitCancelType, pAmount, iPrintedNotPrinted, sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetRecordOnDDPONo", gModuleName)
        Finally
            rs = Nothing
            objTrnClearing = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the draft matching branch, instrument number, amount and working date, filling rsMain
    ''' and the properties like GetRecord. pAcno is optional and by reference, so a caller can
    ''' receive whatever account number the data class assigns.
    ''' </summary>
    Public Function GetDDRecordByInstrNoForInwardClgAscii(ByVal pBranchId As Integer, ByVal pInstrNo As Integer, ByVal pAmount As Decimal, ByVal pWorkingDate As Date, Optional ByRef pAcno As Double = 0) As Boolean
        Dim objTrnClearing As Solroza.Banking.CBS.CBSData.dTrnRemitDetails

        Try
            objTrnClearing = New Solroza.Banking.CBS.CBSData.dTrnRemitDetails


            rsMain = objTrnClearing.GetDDRecordByInstrNoForInwardClgAscii(pBranchId, pInstrNo, pAmount, pWorkingDate, pAcno)
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()
                    GetDDRecordByInstrNoForInwardClgAscii = True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDDRecordByInstrNoForInwardClgAscii", gModuleName)
        Finally
            objTrnClearing = Nothing
        End Try

    End Function



    ''' <summary>
    ''' Calls the data class's AndRemBranchCode lookup instead of
    ''' GetDDRecordByInstrNoForInwardClgAscii. Arguments, loading and result handling are otherwise
    ''' the same.
    ''' </summary>
    Public Function GetDDRecordByInstrNoForInwardClgAsciiAndRemBranchCode(ByVal pBranchId As Integer, ByVal pInstrNo As Integer, ByVal pAmount As Decimal, ByVal pWorkingDate As Date, Optional ByRef pAcno As Double = 0) As Boolean
        Dim objTrnClearing As Solroza.Banking.CBS.CBSData.dTrnRemitDetails

        Try
            objTrnClearing = New Solroza.Banking.CBS.CBSData.dTrnRemitDetails


            rsMain = objTrnClearing.GetDDRecordByInstrNoForInwardClgAsciiAndRemBranchCode(pBranchId, pInstrNo, pAmount, pWorkingDate, pAcno)
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()
                    GetDDRecordByInstrNoForInwardClgAsciiAndRemBranchCode = True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDDRecordByInstrNoForInwardClgAsciiAndRemBranchCode", gModuleName)
        Finally
            objTrnClearing = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same load pattern and keys as GetRecord, but through the data class's GetRecordByAuto query.
    ''' The returned table must still carry every column FillProperties reads, or the copy throws
    ''' and the error is rethrown.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal BranchID As Integer, ByVal TDate As Date, ByVal AutoID As Integer) As Boolean

        Dim objBMain As Solroza.Banking.CBS.CBSData.dTrnRemitDetails

        Try

            objBMain = New Solroza.Banking.CBS.CBSData.dTrnRemitDetails
            rsMain = objBMain.GetRecordByAuto(BranchID, TDate, AutoID)

            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()
                    GetRecordByAuto = True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)

        Finally
            objBMain = Nothing
        End Try

    End Function
End Class
