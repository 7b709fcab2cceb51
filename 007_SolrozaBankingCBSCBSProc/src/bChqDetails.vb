' Holds one cheque detail record in memory and moves it between a single-row DataTable and typed
' properties. GetRecord asks CBSData.dChqDetails for the row matching an auto number, transaction
' date and branch, keeps the table in rsMain, copies row 0 into the properties through
' FillProperties, then looks up the account's display name. InsertUpdateRecord runs the other way:
' it makes sure rsMain exists, adds a row on insert, writes the properties into row 0 through
' FillRs and hands the table to the data layer, rereading the properties when the save succeeds.
' PassReject builds on both, loading a record, stamping the supervisor and saving it. Every
' failure is rethrown through LANVOVEXError, tagged with the method name and gModuleName.
Imports Solroza.Banking.CBS.Enums

Public Class bChqDetails
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError so that wrapped exceptions name this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChqDetails"

    Private mvarAuto As Integer
    ''' <summary>
    ''' The Date &amp; Time fields are typed Object because they hold a Date, DBNull.Value when
    ''' FillProperties reads a null column, or Nothing before anything has been set.
    ''' </summary>
    Private mvarTrnDate As Object    'Date & Time
    ''' <summary>
    ''' BranchCode is an Integer passed to GetRecord when a record is looked up, while BrCode below
    ''' is a separate Short column; nothing in this class links the two.
    ''' </summary>
    Private mvarBranchCode As Integer
    Private mvarLocalOutstation As Short
    Private mvarOwnOther As Short
    ''' <summary>
    ''' The account number is held as a Double, and GetRecord looks up the display name only when it
    ''' is above zero.
    ''' </summary>
    Private mvarAcno As Double
    Private mvarAcNoAlpha As String
    Private mvarName As String
    Private mvarChqNo As Integer
    Private mvarChqDate As Object    'Date & Time
    Private mvarAmount As Decimal
    Private mvarBCBCode As String
    Private mvarBankCode As Short
    Private mvarCityCode As Short
    Private mvarBrCode As Short
    Private mvardrawername As String
    Private mvarParticulars As String
    Private mvarClearingtype As Short
    Private mvarChargesPattern As Short
    Private mvarCharges As Decimal
    Private mvarFrontScanOver As Short
    Private mvarFrontImgSize As Integer
    Private mvarFrontImgDate As Object    'Date & Time
    Private mvarBackScanOver As Short
    Private mvarBackImgSize As Integer
    Private mvarBackImgDate As Object    'Date & Time
    Private mvarUniqueNo As String
    Private mvarAuthorised As Short
    Private mvarOpr As Integer
    Private mvarSpr As Integer
    Private mvarStatus As Short
    Private mvarExported As Short
    Private mvarExportMedia As Short
    Private mvarExportDate As Object    'Date & Time
    Private mvarExportBy As String
    Private mvarBookedInTBA As Short
    Private mvarBookingDate As Object    'Date & Time
    Private mvarBookingVchrNo As Integer
    Private mvarPostedInTBA As Short
    Private mvarPostingDate As Object    'Date & Time
    Private mvarCreditedInTBA As Short
    Private mvarCreditDate As Object    'Date & Time
    Private mvarReturned As Short
    Private mvarReturnDate As Object    'Date & Time
    Private mvarReturnReason As Short
    Private mvarRetChrgPattern As Short
    Private mvarRetCharges As Decimal
    Private mvarArchived As Short
    Private mvarArchivedOn As Object    'Date & Time
    Private mvarArchiveLabel As String
    Private mvarCopyTemporary As Short

    'MODS - Boutique Banking [3.12]
    Private mvarBankName As String
    ''' <summary>
    ''' Bank name, branch name and city text are stored alongside the numeric codes, and an empty
    ''' string is written as a null column.
    ''' </summary>
    Private mvarBranchName As String
    Private mvarCity As String

    Private mvarOCCType As Short

    ''' <summary>
    ''' Display name and currency of the account, set only by GetRecord and never written back to
    ''' the table by FillRs.
    ''' </summary>
    Public DispAcnoName As String
    Public DispAcCurrency As String
    ''' <summary>
    ''' Message text set by PassReject when the operator and supervisor match, ending in a "|"
    ''' separator; nothing in this class clears it, so it can still hold an older message after a
    ''' later success.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' The table last returned by the data layer, whose row 0 is the record every property maps to.
    ''' It stays Nothing until GetRecord or InsertUpdateRecord runs, and FillProperties and FillRs
    ''' both throw if it has no row 0.
    ''' </summary>
    Private rsMain As DataTable

    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' GetRecord is called with TrnDate and BranchCode together with the auto number, and
    ''' InsertUpdateRecord reuses both properties when it reloads the table, so they must be set
    ''' before an insert.
    ''' </summary>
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

    Public Property LocalOutstation() As Short
        Get
            LocalOutstation = mvarLocalOutstation
        End Get
        Set(ByVal Value As Short)
            mvarLocalOutstation = Value
        End Set
    End Property

    Public Property OwnOther() As Short
        Get
            OwnOther = mvarOwnOther
        End Get
        Set(ByVal Value As Short)
            mvarOwnOther = Value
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

    Public Property AcNoAlpha() As String
        Get
            AcNoAlpha = mvarAcNoAlpha
        End Get
        Set(ByVal Value As String)
            mvarAcNoAlpha = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    Public Property ChqNo() As Integer
        Get
            ChqNo = mvarChqNo
        End Get
        Set(ByVal Value As Integer)
            mvarChqNo = Value
        End Set
    End Property

    Public Property ChqDate() As Object
        Get
            ChqDate = mvarChqDate
        End Get
        Set(ByVal Value As Object)
            mvarChqDate = Value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    Public Property BCBCode() As String
        Get
            BCBCode = mvarBCBCode
        End Get
        Set(ByVal Value As String)
            mvarBCBCode = Value
        End Set
    End Property

    Public Property BankCode() As Short
        Get
            BankCode = mvarBankCode
        End Get
        Set(ByVal Value As Short)
            mvarBankCode = Value
        End Set
    End Property

    Public Property CityCode() As Short
        Get
            CityCode = mvarCityCode
        End Get
        Set(ByVal Value As Short)
            mvarCityCode = Value
        End Set
    End Property

    Public Property BrCode() As Short
        Get
            BrCode = mvarBrCode
        End Get
        Set(ByVal Value As Short)
            mvarBrCode = Value
        End Set
    End Property

    Public Property DrawerName() As String
        Get
            DrawerName = mvardrawername
        End Get
        Set(ByVal Value As String)
            mvardrawername = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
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

    Public Property ChargesPattern() As Short
        Get
            ChargesPattern = mvarChargesPattern
        End Get
        Set(ByVal Value As Short)
            mvarChargesPattern = Value
        End Set
    End Property

    Public Property Charges() As Decimal
        Get
            Charges = mvarCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarCharges = Value
        End Set
    End Property

    Public Property FrontScanOver() As Short
        Get
            FrontScanOver = mvarFrontScanOver
        End Get
        Set(ByVal Value As Short)
            mvarFrontScanOver = Value
        End Set
    End Property

    Public Property FrontImgSize() As Integer
        Get
            FrontImgSize = mvarFrontImgSize
        End Get
        Set(ByVal Value As Integer)
            mvarFrontImgSize = Value
        End Set
    End Property

    Public Property FrontImgDate() As Object
        Get
            FrontImgDate = mvarFrontImgDate
        End Get
        Set(ByVal Value As Object)
            mvarFrontImgDate = Value
        End Set
    End Property

    Public Property BackScanOver() As Short
        Get
            BackScanOver = mvarBackScanOver
        End Get
        Set(ByVal Value As Short)
            mvarBackScanOver = Value
        End Set
    End Property

    Public Property BackImgSize() As Integer
        Get
            BackImgSize = mvarBackImgSize
        End Get
        Set(ByVal Value As Integer)
            mvarBackImgSize = Value
        End Set
    End Property

    Public Property BackImgDate() As Object
        Get
            BackImgDate = mvarBackImgDate
        End Get
        Set(ByVal Value As Object)
            mvarBackImgDate = Value
        End Set
    End Property

    Public Property UniqueNo() As String
        Get
            UniqueNo = mvarUniqueNo
        End Get
        Set(ByVal Value As String)
            mvarUniqueNo = Value
        End Set
    End Property

    ''' <summary>
    ''' PassReject sets this to 1 for both a pass and a reject; a value of 0 is stored as a null
    ''' column.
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
    ''' Opr is compared with the supervisor number in PassReject, and when the two are equal the
    ''' pass or reject is refused.
    ''' </summary>
    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOpr = Value
        End Set
    End Property

    Public Property Spr() As Integer
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal Value As Integer)
            mvarSpr = Value
        End Set
    End Property

    ''' <summary>
    ''' PassReject sets Status to 9 on a reject and leaves it unchanged on a pass.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property Exported() As Short
        Get
            Exported = mvarExported
        End Get
        Set(ByVal Value As Short)
            mvarExported = Value
        End Set
    End Property

    Public Property ExportMedia() As Short
        Get
            ExportMedia = mvarExportMedia
        End Get
        Set(ByVal Value As Short)
            mvarExportMedia = Value
        End Set
    End Property

    Public Property ExportDate() As Object
        Get
            ExportDate = mvarExportDate
        End Get
        Set(ByVal Value As Object)
            mvarExportDate = Value
        End Set
    End Property

    Public Property ExportBy() As String
        Get
            ExportBy = mvarExportBy
        End Get
        Set(ByVal Value As String)
            mvarExportBy = Value
        End Set
    End Property

    Public Property BookedInTBA() As Short
        Get
            BookedInTBA = mvarBookedInTBA
        End Get
        Set(ByVal Value As Short)
            mvarBookedInTBA = Value
        End Set
    End Property

    Public Property BookingDate() As Object
        Get
            BookingDate = mvarBookingDate
        End Get
        Set(ByVal Value As Object)
            mvarBookingDate = Value
        End Set
    End Property

    Public Property BookingVchrNo() As Integer
        Get
            BookingVchrNo = mvarBookingVchrNo
        End Get
        Set(ByVal Value As Integer)
            mvarBookingVchrNo = Value
        End Set
    End Property

    Public Property PostedInTBA() As Short
        Get
            PostedInTBA = mvarPostedInTBA
        End Get
        Set(ByVal Value As Short)
            mvarPostedInTBA = Value
        End Set
    End Property

    Public Property PostingDate() As Object
        Get
            PostingDate = mvarPostingDate
        End Get
        Set(ByVal Value As Object)
            mvarPostingDate = Value
        End Set
    End Property

    Public Property CreditedInTBA() As Short
        Get
            CreditedInTBA = mvarCreditedInTBA
        End Get
        Set(ByVal Value As Short)
            mvarCreditedInTBA = Value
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

    Public Property Returned() As Short
        Get
            Returned = mvarReturned
        End Get
        Set(ByVal Value As Short)
            mvarReturned = Value
        End Set
    End Property

    Public Property ReturnDate() As Object
        Get
            ReturnDate = mvarReturnDate
        End Get
        Set(ByVal Value As Object)
            mvarReturnDate = Value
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

    Public Property RetChrgPattern() As Short
        Get
            RetChrgPattern = mvarRetChrgPattern
        End Get
        Set(ByVal Value As Short)
            mvarRetChrgPattern = Value
        End Set
    End Property

    Public Property RetCharges() As Decimal
        Get
            RetCharges = mvarRetCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarRetCharges = Value
        End Set
    End Property

    Public Property Archived() As Short
        Get
            Archived = mvarArchived
        End Get
        Set(ByVal Value As Short)
            mvarArchived = Value
        End Set
    End Property

    Public Property ArchivedOn() As Object
        Get
            ArchivedOn = mvarArchivedOn
        End Get
        Set(ByVal Value As Object)
            mvarArchivedOn = Value
        End Set
    End Property

    Public Property ArchiveLabel() As String
        Get
            ArchiveLabel = mvarArchiveLabel
        End Get
        Set(ByVal Value As String)
            mvarArchiveLabel = Value
        End Set
    End Property

    Public Property CopyTemporary() As Short
        Get
            CopyTemporary = mvarCopyTemporary
        End Get
        Set(ByVal Value As Short)
            mvarCopyTemporary = Value
        End Set
    End Property

    Public Property BankName() As String
        Get
            BankName = mvarBankName
        End Get
        Set(ByVal Value As String)
            mvarBankName = Value
        End Set
    End Property

    Public Property BranchName() As String
        Get
            BranchName = mvarBranchName
        End Get
        Set(ByVal Value As String)
            mvarBranchName = Value
        End Set
    End Property

    Public Property City() As String
        Get
            City = mvarCity
        End Get
        Set(ByVal Value As String)
            mvarCity = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the column spelled "OccType"; DataRow lookup by name falls back to a
    ''' case-insensitive match, so the different casing still finds the column.
    ''' </summary>
    Public Property OCCType() As Short
        Get
            OCCType = mvarOCCType
        End Get
        Set(ByVal Value As Short)
            mvarOCCType = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning a null column into 0 for numbers, an
    ''' empty string for text and DBNull.Value for the date fields. IIf returns Object, so each
    ''' value is converted to the property's type on assignment; a column value outside that type's
    ''' range, such as 40000 going into a Short property, throws and is rethrown wrapped. Only the
    ''' first row is read, however many rows the table holds.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                AutoID = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")), DBNull.Value, .Rows(0)("TrnDate"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                LocalOutstation = IIf(IsDBNull(.Rows(0)("LocalOutstation")), 0, .Rows(0)("LocalOutstation"))
                OwnOther = IIf(IsDBNull(.Rows(0)("OwnOther")), 0, .Rows(0)("OwnOther"))
                Acno = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))
                AcNoAlpha = IIf(IsDBNull(.Rows(0)("AcNoAlpha")), "", .Rows(0)("AcNoAlpha"))
                Name = IIf(IsDBNull(.Rows(0)("Name")), "", .Rows(0)("Name"))
                ChqNo = IIf(IsDBNull(.Rows(0)("ChqNo")), 0, .Rows(0)("ChqNo"))
                ChqDate = IIf(IsDBNull(.Rows(0)("ChqDate")), DBNull.Value, .Rows(0)("ChqDate"))
                Amount = IIf(IsDBNull(.Rows(0)("Amount")), 0, .Rows(0)("Amount"))
                BCBCode = IIf(IsDBNull(.Rows(0)("BCBCode")), "", .Rows(0)("BCBCode"))
                BankCode = IIf(IsDBNull(.Rows(0)("BankCode")), 0, .Rows(0)("BankCode"))
                CityCode = IIf(IsDBNull(.Rows(0)("CityCode")), 0, .Rows(0)("CityCode"))
                BrCode = IIf(IsDBNull(.Rows(0)("BrCode")), 0, .Rows(0)("BrCode"))
                DrawerName = IIf(IsDBNull(.Rows(0)("DrawerName")), "", .Rows(0)("DrawerName"))
                Particulars = IIf(IsDBNull(.Rows(0)("Particulars")), "", .Rows(0)("Particulars"))
                ClearingType = IIf(IsDBNull(.Rows(0)("ClearingType")), 0, .Rows(0)("ClearingType"))
                ChargesPattern = IIf(IsDBNull(.Rows(0)("ChargesPattern")), 0, .Rows(0)("ChargesPattern"))
                Charges = IIf(IsDBNull(.Rows(0)("Charges")), 0, .Rows(0)("Charges"))
                FrontScanOver = IIf(IsDBNull(.Rows(0)("FrontScanOver")), 0, .Rows(0)("FrontScanOver"))
                FrontImgSize = IIf(IsDBNull(.Rows(0)("FrontImgSize")), 0, .Rows(0)("FrontImgSize"))
                FrontImgDate = IIf(IsDBNull(.Rows(0)("FrontImgDate")), DBNull.Value, .Rows(0)("FrontImgDate"))
                BackScanOver = IIf(IsDBNull(.Rows(0)("BackScanOver")), 0, .Rows(0)("BackScanOver"))
                BackImgSize = IIf(IsDBNull(.Rows(0)("BackImgSize")), 0, .Rows(0)("BackImgSize"))
                BackImgDate = IIf(IsDBNull(.Rows(0)("BackImgDate")), DBNull.Value, .Rows(0)("BackImgDate"))
                UniqueNo = IIf(IsDBNull(.Rows(0)("UniqueNo")), "", .Rows(0)("UniqueNo"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                Opr = IIf(IsDBNull(.Rows(0)("Opr")), 0, .Rows(0)("Opr"))
                Spr = IIf(IsDBNull(.Rows(0)("Spr")), 0, .Rows(0)("Spr"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                Exported = IIf(IsDBNull(.Rows(0)("Exported")), 0, .Rows(0)("Exported"))
                ExportMedia = IIf(IsDBNull(.Rows(0)("ExportMedia")), 0, .Rows(0)("ExportMedia"))
                ExportDate = IIf(IsDBNull(.Rows(0)("ExportDate")), DBNull.Value, .Rows(0)("ExportDate"))
                ExportBy = IIf(IsDBNull(.Rows(0)("ExportBy")), "", .Rows(0)("ExportBy"))
                BookedInTBA = IIf(IsDBNull(.Rows(0)("BookedInTBA")), 0, .Rows(0)("BookedInTBA"))
                BookingDate = IIf(IsDBNull(.Rows(0)("BookingDate")), DBNull.Value, .Rows(0)("BookingDate"))
                BookingVchrNo = IIf(IsDBNull(.Rows(0)("BookingVchrNo")), 0, .Rows(0)("BookingVchrNo"))
                PostedInTBA = IIf(IsDBNull(.Rows(0)("PostedInTBA")), 0, .Rows(0)("PostedInTBA"))
                PostingDate = IIf(IsDBNull(.Rows(0)("PostingDate")), DBNull.Value, .Rows(0)("PostingDate"))
                CreditedInTBA = IIf(IsDBNull(.Rows(0)("CreditedInTBA")), 0, .Rows(0)("CreditedInTBA"))
                CreditDate = IIf(IsDBNull(.Rows(0)("CreditDate")), DBNull.Value, .Rows(0)("CreditDate"))
                Returned = IIf(IsDBNull(.Rows(0)("Returned")), 0, .Rows(0)("Returned"))
                ReturnDate = IIf(IsDBNull(.Rows(0)("ReturnDate")), DBNull.Value, .Rows(0)("ReturnDate"))
                ReturnReason = IIf(IsDBNull(.Rows(0)("ReturnReason")), 0, .Rows(0)("ReturnReason"))
                RetChrgPattern = IIf(IsDBNull(.Rows(0)("RetChrgPattern")), 0, .Rows(0)("RetChrgPattern"))
                RetCharges = IIf(IsDBNull(.Rows(0)("RetCharges")), 0, .Rows(0)("RetCharges"))
                Archived = IIf(IsDBNull(.Rows(0)("Archived")), 0, .Rows(0)("Archived"))
                ArchivedOn = IIf(IsDBNull(.Rows(0)("ArchivedOn")), DBNull.Value, .Rows(0)("ArchivedOn"))
                ArchiveLabel = IIf(IsDBNull(.Rows(0)("ArchiveLabel")), "", .Rows(0)("ArchiveLabel"))

                CopyTemporary = IIf(IsDBNull(.Rows(0)("CopyTemporary")), 0, .Rows(0)("CopyTemporary"))

                'MODS - Boutique Banking [3.12]
                BankName = IIf(IsDBNull(.Rows(0)("BankName")), "", .Rows(0)("BankName"))
                BranchName = IIf(IsDBNull(.Rows(0)("BranchName")), "", .Rows(0)("BranchName"))
                City = IIf(IsDBNull(.Rows(0)("City")), "", .Rows(0)("City"))

                OCCType = IIf(IsDBNull(.Rows(0)("OccType")), 0, .Rows(0)("OccType"))
            End With
        Catch ex As Exception
            ' An empty table also ends up here, because reading row 0 of it throws.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties back into row 0 of rsMain, the reverse of FillProperties: a zero
    ''' number or an empty string becomes a null column. For example, an Amount of 0 is stored as
    ''' DBNull.Value and reads back as 0, so a real zero and a missing value are stored alike.
    ''' DispAcnoName, DispAcCurrency and ErrorStr are not written. The row must already exist, which
    ''' InsertUpdateRecord ensures before calling this.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' Date fields are written as they are, except that Nothing is written as
                ' DBNull.Value, so each must hold a Date, Nothing or DBNull.Value that the column
                ' accepts.
                .Rows(0)("TrnDate") = IIf(TrnDate Is Nothing, DBNull.Value, TrnDate)
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0)("LocalOutstation") = IIf(LocalOutstation = 0, DBNull.Value, LocalOutstation)
                .Rows(0)("OwnOther") = IIf(OwnOther = 0, DBNull.Value, OwnOther)
                .Rows(0)("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                ' Text properties are compared with "", and in Visual Basic a Nothing string
                ' equals "", so a string that was never set is stored as null too.
                .Rows(0)("AcNoAlpha") = IIf(AcNoAlpha = "", DBNull.Value, AcNoAlpha)
                .Rows(0)("Name") = IIf(Name = "", DBNull.Value, Name)
                .Rows(0)("ChqNo") = IIf(ChqNo = 0, DBNull.Value, ChqNo)
                .Rows(0)("ChqDate") = IIf(ChqDate Is Nothing, DBNull.Value, ChqDate)
                .Rows(0)("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
                .Rows(0)("BCBCode") = IIf(BCBCode = "", DBNull.Value, BCBCode)
                .Rows(0)("BankCode") = IIf(BankCode = 0, DBNull.Value, BankCode)
                .Rows(0)("CityCode") = IIf(CityCode = 0, DBNull.Value, CityCode)
                .Rows(0)("BrCode") = IIf(BrCode = 0, DBNull.Value, BrCode)
                .Rows(0)("DrawerName") = IIf(DrawerName = "", DBNull.Value, DrawerName)
                .Rows(0)("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
                .Rows(0)("ClearingType") = IIf(ClearingType = 0, DBNull.Value, ClearingType)
                .Rows(0)("ChargesPattern") = IIf(ChargesPattern = 0, DBNull.Value, ChargesPattern)
                .Rows(0)("Charges") = IIf(Charges = 0, DBNull.Value, Charges)
                .Rows(0)("FrontScanOver") = IIf(FrontScanOver = 0, DBNull.Value, FrontScanOver)
                .Rows(0)("FrontImgSize") = IIf(FrontImgSize = 0, DBNull.Value, FrontImgSize)
                .Rows(0)("FrontImgDate") = IIf(FrontImgDate Is Nothing, DBNull.Value, FrontImgDate)
                .Rows(0)("BackScanOver") = IIf(BackScanOver = 0, DBNull.Value, BackScanOver)
                .Rows(0)("BackImgSize") = IIf(BackImgSize = 0, DBNull.Value, BackImgSize)
                .Rows(0)("BackImgDate") = IIf(BackImgDate Is Nothing, DBNull.Value, BackImgDate)
                .Rows(0)("UniqueNo") = IIf(UniqueNo = "", DBNull.Value, UniqueNo)
                .Rows(0)("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
                .Rows(0)("Opr") = IIf(Opr = 0, DBNull.Value, Opr)
                .Rows(0)("Spr") = IIf(Spr = 0, DBNull.Value, Spr)
                .Rows(0)("Status") = IIf(Status = 0, DBNull.Value, Status)
                .Rows(0)("Exported") = IIf(Exported = 0, DBNull.Value, Exported)
                .Rows(0)("ExportMedia") = IIf(ExportMedia = 0, DBNull.Value, ExportMedia)
                .Rows(0)("ExportDate") = IIf(ExportDate Is Nothing, DBNull.Value, ExportDate)
                .Rows(0)("ExportBy") = IIf(ExportBy = "", DBNull.Value, ExportBy)
                .Rows(0)("BookedInTBA") = IIf(BookedInTBA = 0, DBNull.Value, BookedInTBA)
                .Rows(0)("BookingDate") = IIf(BookingDate Is Nothing, DBNull.Value, BookingDate)
                .Rows(0)("BookingVchrNo") = IIf(BookingVchrNo = 0, DBNull.Value, BookingVchrNo)
                .Rows(0)("PostedInTBA") = IIf(PostedInTBA = 0, DBNull.Value, PostedInTBA)
                .Rows(0)("PostingDate") = IIf(PostingDate Is Nothing, DBNull.Value, PostingDate)
                .Rows(0)("CreditedInTBA") = IIf(CreditedInTBA = 0, DBNull.Value, CreditedInTBA)
                .Rows(0)("CreditDate") = IIf(CreditDate Is Nothing, DBNull.Value, CreditDate)
                .Rows(0)("Returned") = IIf(Returned = 0, DBNull.Value, Returned)
                .Rows(0)("ReturnDate") = IIf(ReturnDate Is Nothing, DBNull.Value, ReturnDate)
                .Rows(0)("ReturnReason") = IIf(ReturnReason = 0, DBNull.Value, ReturnReason)
                .Rows(0)("RetChrgPattern") = IIf(RetChrgPattern = 0, DBNull.Value, RetChrgPattern)
                .Rows(0)("RetCharges") = IIf(RetCharges = 0, DBNull.Value, RetCharges)
                .Rows(0)("Archived") = IIf(Archived = 0, DBNull.Value, Archived)
                .Rows(0)("ArchivedOn") = IIf(ArchivedOn Is Nothing, DBNull.Value, ArchivedOn)
                .Rows(0)("ArchiveLabel") = IIf(ArchiveLabel = "", DBNull.Value, ArchiveLabel)

                .Rows(0)("CopyTemporary") = IIf(CopyTemporary = 0, DBNull.Value, CopyTemporary)

                'MODS - Boutique Banking [3.12]
                .Rows(0)("BankName") = IIf(BankName = "", DBNull.Value, BankName)
                .Rows(0)("BranchName") = IIf(BranchName = "", DBNull.Value, BranchName)
                .Rows(0)("City") = IIf(City = "", DBNull.Value, City)

                .Rows(0)("OccType") = IIf(OCCType = 0, DBNull.Value, OCCType)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record for the given auto number, date and branch and returns True only when the
    ''' data layer returns at least one row. Otherwise the result stays False and the properties
    ''' keep whatever they held before, though rsMain is still replaced by the empty table. pTrnDate
    ''' goes through CDate, so it must be a Date or a value CDate accepts; DBNull.Value throws and
    ''' is rethrown wrapped.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, ByVal pTrnDate As Object, ByVal pBranchCode As Integer) As Boolean
        Dim objChqDetails As CBSData.dChqDetails
        Dim lobjAccounts As bAccounts

        objChqDetails = New CBSData.dChqDetails
        lobjAccounts = New bAccounts
        Try
            objChqDetails = New CBSData.dChqDetails

            rsMain = objChqDetails.GetRecord(pAuto, CDate(pTrnDate), pBranchCode, "", Nothing)
            If rsMain.Rows.Count() <> 0 Then
                Call FillProperties()
                GetRecord = True

                ' The display name is cleared on every successful load, but DispAcCurrency is only
                ' handed to the lookup, so when the account number is zero it keeps the value from
                ' an earlier load.
                DispAcnoName = ""
                If mvarAcno > 0 Then
                    lobjAccounts = New bAccounts
                    Call lobjAccounts.GetAcAlpha_Name_Currency(mvarAcno, "", DispAcnoName, DispAcCurrency)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            lobjAccounts = Nothing
            objChqDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the properties through the data layer and returns its result. For an insert, or when
    ''' no table has been loaded yet, it first reloads rsMain by calling GetRecord with auto number
    ''' 0 and the current TrnDate and BranchCode, so the table carries the columns FillRs writes to;
    ''' an insert then adds a fresh row. When the save returns True the properties are reread from
    ''' row 0, so values written as null come back as 0, empty text or DBNull.Value.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objChqDetails As CBSData.dChqDetails
        Try
            objChqDetails = New CBSData.dChqDetails
            ' Or evaluates both sides, which only costs a comparison here. An update on a table
            ' that is already loaded skips the reload and overwrites the existing row 0.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' The return value is not used; the reload serves to give rsMain its columns. If a
                ' row did come back for auto number 0, FillProperties would copy it over the
                ' properties the caller set before FillRs writes them. A TrnDate that CDate
                ' rejects fails here, before any row is added.
                Call GetRecord(0, mvarTrnDate, mvarBranchCode)
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                Dim lDataRow As DataRow
                ' NewRow takes the table's columns, and adding the row gives FillRs a row 0 to
                ' write to when the reloaded table was empty.
                lDataRow = rsMain.NewRow
                rsMain.Rows.Add(lDataRow)
            End If
            Call FillRs()
            InsertUpdateRecord = objChqDetails.InsertUpdateRecord(rsMain)
            objChqDetails = Nothing
            ' A failed save leaves the properties as the caller set them, while the table keeps
            ' the values FillRs wrote.
            If InsertUpdateRecord Then
                Call FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objChqDetails = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Records a supervisor's pass or reject of a cheque entry. It loads the record and refuses
    ''' when the stored Opr equals pSpr; otherwise it stamps the supervisor, marks the record
    ''' authorised, sets Status to 9 on a reject and saves through InsertUpdateRecord in update
    ''' mode. It returns False without a message when the record is not found. Example: Opr 15 with
    ''' pSpr 15 gives False and a message in ErrorStr, while pSpr 22 with Reject saves Spr 22,
    ''' Authorised 1 and Status 9.
    ''' </summary>
    Public Function PassReject(ByVal pPassTrn As Enums.EnumClass.TransactionPassRejectEnum, ByVal pAuto As Integer, ByVal pTrnDate As Object, ByVal pBranchCode As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Try
            If GetRecord(pAuto, pTrnDate, pBranchCode) Then
                If mvarOpr = pSpr Then
                    PassReject = False
                    ' The message is looked up by key in the common resource set and "|" is
                    ' appended; nothing is saved, and the loaded values stay in the properties.
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0293") & "|"
                    Exit Function
                End If
                ' These writes go straight to the backing fields the properties read, so FillRs
                ' picks them up in the save below.
                mvarSpr = pSpr
                mvarAuthorised = 1
                If pPassTrn = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                    mvarStatus = 9
                End If
                ' GetRecord has just loaded rsMain, so the update writes into the existing row 0
                ' without a reload.
                PassReject = InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Creates an empty record; rsMain stays Nothing until GetRecord or InsertUpdateRecord loads a
    ''' table.
    ''' </summary>
    Public Sub New()

    End Sub
End Class
