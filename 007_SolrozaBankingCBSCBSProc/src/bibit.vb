' Keeps one IBIT entry as a set of properties and moves it between those properties and rsMain, a
' DataTable with one row that the dIBIT data class fills and saves. The load methods (GetRecord,
' GetRecordByAutoNo, GetRecordForResponse) fetch rows into rsMain and call FillProperties to copy
' row 0 into the properties. InsertUpdateRecord goes the other way: FillRs writes the properties
' into row 0, dIBIT saves the table, and a successful save reloads the properties from the row.
' PassRejectEntry and SplitEntry load with GetRecord, change a few properties and save through
' InsertUpdateRecord. An update therefore needs a load into rsMain first. Problems come back
' through ErrorStr as messages joined by "|", and exceptions are rethrown through LANVOVEXError
' with g_modName.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports System.Data.SqlClient
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
''' <summary>
''' Business object for a single IBIT entry. Its state lives in the mvar fields and in rsMain, so
''' one instance handles one record at a time, and each load replaces whatever the previous call
''' left there.
''' </summary>
Public Class bibit
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Module name passed to LANVOVEXError so wrapped errors show this class as their source.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bibit"
    ''' <summary>
    ''' Guards Dispose(Boolean), so a second Dispose call does nothing.
    ''' </summary>
    Private disposed As Boolean = False
#Region "Properties Members"
    ''' <summary>
    ''' Backing fields for the properties below. FillProperties and FillRs map them to columns of
    ''' the same name, except that mvarYear maps to "Year", mvarNumber to "IBITNo" and mvarAcNo to
    ''' "Acno".
    ''' </summary>
    Dim mvarBranchCode As Integer
    Dim mvarIBITCode As Integer
    Dim mvarYear As Short
    Dim mvarNumber As Integer
    Dim mvarInd As Short
    Dim mvarDailyAuto As Integer
    Dim mvarRespondAuto As Integer
    ''' <summary>
    ''' Typed Object so it can hold DBNull.Value when the column is NULL, and not only a date. The
    ''' same applies to the other date fields.
    ''' </summary>
    Dim mvarTrnDate As Object
    Dim mvarTrnType As Short
    Dim mvarCrDr As Short
    Dim mvarRespondDate As Object
    Dim mvarAcNo As Double
    Dim mvarIBITdate As Object
    Dim mvarAmount As Decimal
    Dim mvarAuthorised As Short
    ''' <summary>
    ''' Stored as Integer, but the IssueSupervisor property is typed String. Every get and set
    ''' converts between the two, so assigning text that is not numeric raises a cast error.
    ''' </summary>
    Dim mvarIssueOperator As Integer
    Dim mvarIssueSupervisor As Integer
    ''' <summary>
    ''' Same Integer-behind-String arrangement as mvarIssueSupervisor.
    ''' </summary>
    Dim mvarRespondOperator As Integer
    Dim mvarRespondSupervisor As Integer
    Dim mvarStatus As Short
    Dim mvarScrollNumber As Integer
    Dim mvarFavouring As String
    Dim mvarRefBank As Short
    Dim mvarRefBranch As Integer
    Dim mvarSchType As String
    Dim mvarSchNumber As Integer
    Dim mvarSubTransferCode As String
    Dim mvarDuplicateIBITnumber As Integer
    Dim mvarDuplicateIBITdate As Object
    Dim mvarStatusDate As Object
    Dim mvarIssueRemark1 As String
    Dim mvarIssueRemark2 As String
    Dim mvarIssueRemark3 As String
    Dim mvarIssueRemark4 As String
    Dim mvarIssueRemark5 As String
    Dim mvarRespondRemark1 As String
    Dim mvarRespondRemark2 As String
    Dim mvarRespondRemark3 As String
    Dim mvarRespondRemark4 As String
    Dim mvarRespondRemark5 As String
    Dim mvarSplitIBITnumber As Integer
    Dim mvarIsEntrySplit As Short
    ''' <summary>
    ''' Set from bibitdetails after a record is found. It is empty when no description exists, and
    ''' it keeps its previous value when a load finds no row.
    ''' </summary>
    Public IBITCodeDescr As String

    ''' <summary>
    ''' Held as Integer but exposed through a Byte property, so values are narrowed to the 0–255
    ''' range on every read.
    ''' </summary>
    Dim mvarIsAuthoInRefBranch As Integer


    ''' <summary>
    ''' FillProperties and FillRs read and write the currency fields directly rather than through
    ''' their properties. Because the properties are plain pass-throughs, the result is the same.
    ''' </summary>
    Dim mvarCurrencyCode As String
    Dim mvarCurrencyRate As Decimal
    Dim mvarCurrencyAmount As Decimal


#End Region 'Properties Members

#Region "Property Let Members"

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property IBITCode() As Integer
        Get
            IBITCode = mvarIBITCode
        End Get
        Set(ByVal Value As Integer)
            mvarIBITCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the "Year" column. Callers such as InsertUpdateRecord pass it as the year argument
    ''' to GetRecord.
    ''' </summary>
    Public Property Year_Renamed() As Short
        Get
            Year_Renamed = mvarYear
        End Get
        Set(ByVal Value As Short)
            mvarYear = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the "IBITNo" column, the entry number within branch, code and year.
    ''' </summary>
    Public Property Number() As Integer
        Get
            Number = mvarNumber
        End Get
        Set(ByVal Value As Integer)
            mvarNumber = Value
        End Set
    End Property

    Public Property Ind() As Short
        Get
            Ind = mvarInd
        End Get
        Set(ByVal Value As Short)
            mvarInd = Value
        End Set
    End Property

    Public Property RespondAuto() As Integer
        Get
            RespondAuto = mvarRespondAuto
        End Get
        Set(ByVal Value As Integer)
            mvarRespondAuto = Value
        End Set
    End Property

    Public Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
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

    Public Property RespondDate() As Object
        Get
            RespondDate = mvarRespondDate
        End Get
        Set(ByVal Value As Object)
            mvarRespondDate = Value
        End Set
    End Property

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property

    Public Property IBITdate() As Object
        Get
            IBITdate = mvarIBITdate
        End Get
        Set(ByVal Value As Object)
            mvarIBITdate = Value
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

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property IssueOperator() As Integer
        Get
            IssueOperator = mvarIssueOperator
        End Get
        Set(ByVal Value As Integer)
            mvarIssueOperator = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed String over an Integer field. FillProperties assigns a number or 0 here, and
    ''' PassRejectEntry assigns an Integer supervisor number. Each passes through the conversion.
    ''' </summary>
    Public Property IssueSupervisor() As String
        Get
            IssueSupervisor = mvarIssueSupervisor
        End Get
        Set(ByVal Value As String)
            mvarIssueSupervisor = Value
        End Set
    End Property

    Public Property RespondOperator() As Integer
        Get
            RespondOperator = mvarRespondOperator
        End Get
        Set(ByVal Value As Integer)
            mvarRespondOperator = Value
        End Set
    End Property

    ''' <summary>
    ''' Same String-over-Integer conversion as IssueSupervisor.
    ''' </summary>
    Public Property RespondSupervisor() As String
        Get
            RespondSupervisor = mvarRespondSupervisor
        End Get
        Set(ByVal Value As String)
            mvarRespondSupervisor = Value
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

    Public Property ScrollNumber() As Integer
        Get
            ScrollNumber = mvarScrollNumber
        End Get
        Set(ByVal Value As Integer)
            mvarScrollNumber = Value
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

    Public Property RefBank() As Short
        Get
            RefBank = mvarRefBank
        End Get
        Set(ByVal Value As Short)
            mvarRefBank = Value
        End Set
    End Property

    Public Property RefBranch() As Integer
        Get
            RefBranch = mvarRefBranch
        End Get
        Set(ByVal Value As Integer)
            mvarRefBranch = Value
        End Set
    End Property

    Public Property SchType() As String
        Get
            SchType = mvarSchType
        End Get
        Set(ByVal Value As String)
            mvarSchType = Value
        End Set
    End Property

    Public Property SchNumber() As Integer
        Get
            SchNumber = mvarSchNumber
        End Get
        Set(ByVal Value As Integer)
            mvarSchNumber = Value
        End Set
    End Property

    Public Property SubTransferCode() As String
        Get
            SubTransferCode = mvarSubTransferCode
        End Get
        Set(ByVal Value As String)
            mvarSubTransferCode = Value
        End Set
    End Property

    Public Property DuplicateIBITnumber() As Integer
        Get
            DuplicateIBITnumber = mvarDuplicateIBITnumber
        End Get
        Set(ByVal Value As Integer)
            mvarDuplicateIBITnumber = Value
        End Set
    End Property

    Public Property DuplicateIBITdate() As Object
        Get
            DuplicateIBITdate = mvarDuplicateIBITdate
        End Get
        Set(ByVal Value As Object)
            mvarDuplicateIBITdate = Value
        End Set
    End Property

    Public Property StatusDate() As Object
        Get
            StatusDate = mvarStatusDate
        End Get
        Set(ByVal Value As Object)
            mvarStatusDate = Value
        End Set
    End Property

    Public Property IssueRemark1() As String
        Get
            IssueRemark1 = mvarIssueRemark1
        End Get
        Set(ByVal Value As String)
            mvarIssueRemark1 = Value
        End Set
    End Property

    Public Property IssueRemark2() As String
        Get
            IssueRemark2 = mvarIssueRemark2
        End Get
        Set(ByVal Value As String)
            mvarIssueRemark2 = Value
        End Set
    End Property

    Public Property IssueRemark3() As String
        Get
            IssueRemark3 = mvarIssueRemark3
        End Get
        Set(ByVal Value As String)
            mvarIssueRemark3 = Value
        End Set
    End Property

    Public Property IssueRemark4() As String
        Get
            IssueRemark4 = mvarIssueRemark4
        End Get
        Set(ByVal Value As String)
            mvarIssueRemark4 = Value
        End Set
    End Property

    Public Property IssueRemark5() As String
        Get
            IssueRemark5 = mvarIssueRemark5
        End Get
        Set(ByVal Value As String)
            mvarIssueRemark5 = Value
        End Set
    End Property

    Public Property RespondRemark1() As String
        Get
            RespondRemark1 = mvarRespondRemark1
        End Get
        Set(ByVal Value As String)
            mvarRespondRemark1 = Value
        End Set
    End Property

    Public Property RespondRemark2() As String
        Get
            RespondRemark2 = mvarRespondRemark2
        End Get
        Set(ByVal Value As String)
            mvarRespondRemark2 = Value
        End Set
    End Property

    Public Property RespondRemark3() As String
        Get
            RespondRemark3 = mvarRespondRemark3
        End Get
        Set(ByVal Value As String)
            mvarRespondRemark3 = Value
        End Set
    End Property

    Public Property RespondRemark4() As String
        Get
            RespondRemark4 = mvarRespondRemark4
        End Get
        Set(ByVal Value As String)
            mvarRespondRemark4 = Value
        End Set
    End Property

    Public Property RespondRemark5() As String
        Get
            RespondRemark5 = mvarRespondRemark5
        End Get
        Set(ByVal Value As String)
            mvarRespondRemark5 = Value
        End Set
    End Property

    Public Property SplitIBITnumber() As Integer
        Get
            SplitIBITnumber = mvarSplitIBITnumber
        End Get
        Set(ByVal Value As Integer)
            mvarSplitIBITnumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Byte while the field is Integer, so only 0–255 round-trips.
    ''' </summary>
    Public Property IsAuthoInRefBranch() As Byte
        Get
            IsAuthoInRefBranch = mvarIsAuthoInRefBranch
        End Get
        Set(ByVal Value As Byte)
            mvarIsAuthoInRefBranch = Value
        End Set
    End Property

    Public Property CrDr() As Short
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal Value As Short)
            mvarCrDr = Value
        End Set
    End Property

    Public Property TrnType() As Short
        Get
            TrnType = mvarTrnType
        End Get
        Set(ByVal Value As Short)
            mvarTrnType = Value
        End Set
    End Property

    Public Property IsEntrySplit() As Short
        Get
            IsEntrySplit = mvarIsEntrySplit
        End Get
        Set(ByVal Value As Short)
            mvarIsEntrySplit = Value
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property

    Public Property CurrencyRate() As Decimal
        Get
            CurrencyRate = mvarCurrencyRate
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyRate = Value
        End Set
    End Property

    Public Property CurrencyAmount() As Decimal
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyAmount = Value
        End Set
    End Property

#End Region 'Property Let Members

    ''' <summary>
    ''' Holds messages from GetBusinessMessage, usually each followed by "|". Only IsValid sets it
    ''' back to empty. The load methods assign or append to it, so text from an earlier call can
    ''' remain.
    ''' </summary>
    Public ErrorStr As String


    ''' <summary>
    ''' The one working table shared by every load and save method. Row 0 is the record being
    ''' handled, and whichever method ran last decides its contents. Dispose empties it and sets it
    ''' to Nothing.
    ''' </summary>
    Dim rsMain As New DataTable
    'For Insert, Update & Delete

    Private Sub FillProperties()

        ' Copies row 0 of rsMain into the properties. NULL numbers become 0, NULL strings become
        ' "", and NULL date columns keep DBNull.Value. Rows(0) must exist, otherwise the index
        ' error is wrapped and rethrown. Example: a NULL IBITdate leaves the property holding
        ' DBNull.Value. FillRs then writes that value back unchanged, because
        ' IsNothing(DBNull.Value) is False.
        Try
            With rsMain

                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                IBITCode = IIf(IsDBNull(.Rows(0).Item("IBITCode")), 0, .Rows(0).Item("IBITCode"))
                Year_Renamed = IIf(IsDBNull(.Rows(0).Item("Year")), 0, .Rows(0).Item("Year"))
                Number = IIf(IsDBNull(.Rows(0).Item("IBITNo")), 0, .Rows(0).Item("IBITNo"))
                Ind = IIf(IsDBNull(.Rows(0).Item("Ind")), 0, .Rows(0).Item("Ind"))
                DailyAuto = IIf(IsDBNull(.Rows(0).Item("DailyAuto")), 0, .Rows(0).Item("DailyAuto"))
                RespondAuto = IIf(IsDBNull(.Rows(0).Item("RespondAuto")), 0, .Rows(0).Item("RespondAuto"))
                TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), DBNull.Value, .Rows(0).Item("TrnDate"))
                RespondDate = IIf(IsDBNull(.Rows(0).Item("RespondDate")), DBNull.Value, .Rows(0).Item("RespondDate"))
                AcNo = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                IBITdate = IIf(IsDBNull(.Rows(0).Item("IBITdate")), DBNull.Value, .Rows(0).Item("IBITdate"))
                Amount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                IssueOperator = IIf(IsDBNull(.Rows(0).Item("IssueOperator")), 0, .Rows(0).Item("IssueOperator"))
                ' A NULL supervisor becomes 0, which the String property turns into "0" and stores
                ' back as Integer 0.
                IssueSupervisor = IIf(IsDBNull(.Rows(0).Item("IssueSupervisor")), 0, .Rows(0).Item("IssueSupervisor"))
                RespondOperator = IIf(IsDBNull(.Rows(0).Item("RespondOperator")), 0, .Rows(0).Item("RespondOperator"))
                RespondSupervisor = IIf(IsDBNull(.Rows(0).Item("RespondSupervisor")), 0, .Rows(0).Item("RespondSupervisor"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                ScrollNumber = IIf(IsDBNull(.Rows(0).Item("ScrollNumber")), 0, .Rows(0).Item("ScrollNumber"))
                Favouring = IIf(IsDBNull(.Rows(0).Item("Favouring")), "", .Rows(0).Item("Favouring"))
                RefBank = IIf(IsDBNull(.Rows(0).Item("RefBank")), 0, .Rows(0).Item("RefBank"))
                RefBranch = IIf(IsDBNull(.Rows(0).Item("RefBranch")), 0, .Rows(0).Item("RefBranch"))
                SchType = IIf(IsDBNull(.Rows(0).Item("SchType")), "", .Rows(0).Item("SchType"))
                SchNumber = IIf(IsDBNull(.Rows(0).Item("SchNumber")), 0, .Rows(0).Item("SchNumber"))
                SubTransferCode = IIf(IsDBNull(.Rows(0).Item("SubTransferCode")), "", .Rows(0).Item("SubTransferCode"))
                DuplicateIBITnumber = IIf(IsDBNull(.Rows(0).Item("DuplicateIBITnumber")), 0, .Rows(0).Item("DuplicateIBITnumber"))
                DuplicateIBITdate = IIf(IsDBNull(.Rows(0).Item("DuplicateIBITdate")), DBNull.Value, .Rows(0).Item("DuplicateIBITdate"))
                StatusDate = IIf(IsDBNull(.Rows(0).Item("StatusDate")), DBNull.Value, .Rows(0).Item("StatusDate"))
                IssueRemark1 = IIf(IsDBNull(.Rows(0).Item("IssueRemark1")), "", .Rows(0).Item("IssueRemark1"))
                IssueRemark2 = IIf(IsDBNull(.Rows(0).Item("IssueRemark2")), "", .Rows(0).Item("IssueRemark2"))
                IssueRemark3 = IIf(IsDBNull(.Rows(0).Item("IssueRemark3")), "", .Rows(0).Item("IssueRemark3"))
                IssueRemark4 = IIf(IsDBNull(.Rows(0).Item("IssueRemark4")), "", .Rows(0).Item("IssueRemark4"))
                IssueRemark5 = IIf(IsDBNull(.Rows(0).Item("IssueRemark5")), "", .Rows(0).Item("IssueRemark5"))
                RespondRemark1 = IIf(IsDBNull(.Rows(0).Item("RespondRemark1")), "", .Rows(0).Item("RespondRemark1"))
                RespondRemark2 = IIf(IsDBNull(.Rows(0).Item("RespondRemark2")), "", .Rows(0).Item("RespondRemark2"))
                RespondRemark3 = IIf(IsDBNull(.Rows(0).Item("RespondRemark3")), "", .Rows(0).Item("RespondRemark3"))
                RespondRemark4 = IIf(IsDBNull(.Rows(0).Item("RespondRemark4")), "", .Rows(0).Item("RespondRemark4"))
                RespondRemark5 = IIf(IsDBNull(.Rows(0).Item("RespondRemark5")), "", .Rows(0).Item("RespondRemark5"))
                SplitIBITnumber = IIf(IsDBNull(.Rows(0).Item("SplitIBITnumber")), 0, .Rows(0).Item("SplitIBITnumber"))
                ' Goes through the Byte property, so a stored value above 255 fails the conversion
                ' here and surfaces as a FillProperties error.
                IsAuthoInRefBranch = IIf(IsDBNull(.Rows(0).Item("IsAuthoInRefBranch")), 0, .Rows(0).Item("IsAuthoInRefBranch"))
                CrDr = IIf(IsDBNull(.Rows(0).Item("CrDr")), 0, .Rows(0).Item("CrDr"))
                TrnType = IIf(IsDBNull(.Rows(0).Item("TrnType")), 0, .Rows(0).Item("TrnType"))
                IsEntrySplit = IIf(IsDBNull(.Rows(0).Item("IsEntrySplit")), 0, .Rows(0).Item("IsEntrySplit"))

                mvarCurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
                mvarCurrencyRate = IIf(IsDBNull(.Rows(0).Item("CurrencyRate")), 0, .Rows(0).Item("CurrencyRate"))
                mvarCurrencyAmount = IIf(IsDBNull(.Rows(0).Item("CurrencyAmount")), 0, .Rows(0).Item("CurrencyAmount"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes every property into row 0 of rsMain, which must already
    ''' exist. Most optional numbers equal to 0 and strings equal to "" are written as NULL, so a
    ''' true zero cannot be stored in those columns. Because FillProperties maps NULL back to 0 or
    ''' "", a save followed by a reload returns the same property values.
    ''' </summary>
    Private Sub FillRs()

        Try
            With rsMain
                .Rows(0).Item("BranchCode") = BranchCode
                .Rows(0).Item("IBITCode") = IBITCode
                .Rows(0).Item("Year") = Year_Renamed
                .Rows(0).Item("IBITNo") = Number
                .Rows(0).Item("Ind") = Ind
                .Rows(0).Item("DailyAuto") = DailyAuto
                ' Written as is, without the Nothing-to-NULL mapping used for RespondDate and
                ' IBITdate.
                .Rows(0).Item("TrnDate") = TrnDate
                .Rows(0).Item("RespondAuto") = RespondAuto
                ' Only Nothing, meaning never assigned, becomes NULL. A DBNull.Value left by
                ' FillProperties passes straight through.
                .Rows(0).Item("RespondDate") = IIf(IsNothing(RespondDate), DBNull.Value, RespondDate)
                .Rows(0).Item("Acno") = AcNo
                .Rows(0).Item("IBITdate") = IIf(IsNothing(IBITdate), DBNull.Value, IBITdate)
                ' An Amount of 0 is stored as NULL. SplitEntry with a split amount of 0 therefore
                ' clears the column.
                .Rows(0).Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
                .Rows(0).Item("Authorised") = Authorised
                .Rows(0).Item("IssueOperator") = IIf(IssueOperator = 0, DBNull.Value, IssueOperator)
                ' The String property is compared numerically with 0, so "0" counts as zero and is
                ' written as NULL.
                .Rows(0).Item("IssueSupervisor") = IIf(IssueSupervisor = 0, DBNull.Value, IssueSupervisor)
                .Rows(0).Item("RespondOperator") = IIf(RespondOperator = 0, DBNull.Value, RespondOperator)
                .Rows(0).Item("RespondSupervisor") = IIf(RespondSupervisor = 0, DBNull.Value, RespondSupervisor)
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("ScrollNumber") = IIf(ScrollNumber = 0, DBNull.Value, ScrollNumber)
                .Rows(0).Item("Favouring") = IIf(Favouring = "", DBNull.Value, Favouring)
                .Rows(0).Item("RefBank") = IIf(RefBank = 0, DBNull.Value, RefBank)
                .Rows(0).Item("RefBranch") = IIf(RefBranch = 0, DBNull.Value, RefBranch)
                .Rows(0).Item("SchType") = IIf(SchType = "", DBNull.Value, SchType)
                .Rows(0).Item("SchNumber") = IIf(SchNumber = 0, DBNull.Value, SchNumber)
                .Rows(0).Item("SubTransferCode") = IIf(SubTransferCode = "", DBNull.Value, SubTransferCode)
                .Rows(0).Item("DuplicateIBITnumber") = IIf(DuplicateIBITnumber = 0, DBNull.Value, DuplicateIBITnumber)

                ' This changes the property itself, so after FillRs DuplicateIBITdate holds
                ' DBNull.Value instead of Nothing.
                If IsNothing(DuplicateIBITdate) Then
                    DuplicateIBITdate = DBNull.Value
                End If
                ' Only values IsDate accepts are written. A DBNull or a text that does not parse
                ' as a date is stored as NULL.
                .Rows(0).Item("DuplicateIBITdate") = IIf(IsDate(DuplicateIBITdate), DuplicateIBITdate, DBNull.Value)
                .Rows(0).Item("StatusDate") = IIf(IsNothing(StatusDate), DBNull.Value, StatusDate)
                .Rows(0).Item("IssueRemark1") = IIf(IssueRemark1 = "", DBNull.Value, IssueRemark1)
                .Rows(0).Item("IssueRemark2") = IIf(IssueRemark2 = "", DBNull.Value, IssueRemark2)
                .Rows(0).Item("IssueRemark3") = IIf(IssueRemark3 = "", DBNull.Value, IssueRemark3)
                .Rows(0).Item("IssueRemark4") = IIf(IssueRemark4 = "", DBNull.Value, IssueRemark4)
                .Rows(0).Item("IssueRemark5") = IIf(IssueRemark5 = "", DBNull.Value, IssueRemark5)
                .Rows(0).Item("RespondRemark1") = IIf(RespondRemark1 = "", DBNull.Value, RespondRemark1)
                .Rows(0).Item("RespondRemark2") = IIf(RespondRemark2 = "", DBNull.Value, RespondRemark2)
                .Rows(0).Item("RespondRemark3") = IIf(RespondRemark3 = "", DBNull.Value, RespondRemark3)
                .Rows(0).Item("RespondRemark4") = IIf(RespondRemark4 = "", DBNull.Value, RespondRemark4)
                .Rows(0).Item("RespondRemark5") = IIf(RespondRemark5 = "", DBNull.Value, RespondRemark5)
                .Rows(0).Item("SplitIBITnumber") = IIf(SplitIBITnumber = 0, DBNull.Value, SplitIBITnumber)
                ' Unlike the columns above, these flags keep a zero as 0 rather than NULL, because
                ' both branches of IIf yield the same value.
                .Rows(0).Item("IsAuthoInRefBranch") = IIf(IsAuthoInRefBranch = 0, 0, IsAuthoInRefBranch)
                .Rows(0).Item("TrnType") = IIf(TrnType = 0, 0, TrnType)
                .Rows(0).Item("CrDr") = IIf(CrDr = 0, 0, CrDr)
                .Rows(0).Item("IsEntrySplit") = IIf(IsEntrySplit = 0, 0, IsEntrySplit)

                ' Only an empty code becomes NULL. Rate and amount are written even when 0.
                .Rows(0).Item("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
                .Rows(0).Item("CurrencyRate") = mvarCurrencyRate
                .Rows(0).Item("CurrencyAmount") = mvarCurrencyAmount

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        Finally
        End Try
    End Sub

    Public Function SaveAll()


    End Function

    ''' <summary>
    ''' Loads one entry by branch, code, year and number, then checks it against the entry type
    ''' vIBITType. It returns True only when a row was found and no type check failed. When a check
    ''' fails, the properties are still filled from the row and the reasons are left in ErrorStr.
    ''' The dt parameter is not read here.
    ''' </summary>
    Public Function GetRecord(ByVal iBranchCode As Integer, ByVal iCode As Integer, ByVal iYear As Integer, _
                             ByVal iNumber As Integer, ByVal vIBITType As Enums.EnumClass.IBITOrgRespEnum, _
                             Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim mds As New dIBIT
        Dim blnGetRecord As Boolean
        Try
            mds = New dIBIT
            ' The three response types are fetched through dIBIT.GetRecordForResponse, which takes
            ' year before code. Every other type goes through dIBIT.GetRecord, which takes code
            ' before year.
            If (vIBITType <> Enums.EnumClass.IBITOrgRespEnum.IBITRespCreditor) And _
                (vIBITType <> Enums.EnumClass.IBITOrgRespEnum.IBITRespDebtor) And _
                (vIBITType <> Enums.EnumClass.IBITOrgRespEnum.Respond_HO_Cr_Adjustment_Own_Book) Then
                rsMain = mds.GetRecord(iBranchCode, iCode, iYear, iNumber, Nothing)
                'be careful here for Year in GetRecord  pls check Procedure
            Else
                rsMain = mds.GetRecordForResponse(iBranchCode, iYear, iCode, iNumber, vIBITType, Nothing)
            End If
            ' With no row, FillProperties is skipped, so the properties keep their earlier values.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                blnGetRecord = True
            Else
                blnGetRecord = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0028") & "|"
                ' Jumps past the type checks and the description lookup, leaving blnGetRecord
                ' False and Msg0028 in ErrorStr.
                GoTo lblMod
            End If

            ' Local debit issue: status 7 is refused, and the entry must have Ind 2 and CrDr no
            ' more than 4. Example: CrDr 3 and Ind 2 pass, while CrDr 5 or Ind 1 adds Msg0832.
            If vIBITType = Enums.EnumClass.IBITOrgRespEnum.Issue_Dr_Local Then
                If Status = 7 Then
                    blnGetRecord = False
                    ' Assigning here rather than appending drops any text already in ErrorStr
                    ' before this check's message.
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0831") & "|"
                End If
                If (CrDr > 4) Or (Ind <> 2) Then
                    blnGetRecord = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0832") & "|"
                End If
            End If

            ' Local credit issue: the mirror rule, needing Ind 1 and CrDr of at least 4. CrDr 4 is
            ' accepted by both the debit and the credit checks when Ind matches.
            If vIBITType = Enums.EnumClass.IBITOrgRespEnum.Issue_Cr_Local Then
                If Status = 7 Then
                    blnGetRecord = False
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0831") & "|"
                End If
                If (CrDr < 4) Or (Ind <> 1) Then
                    blnGetRecord = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0833") & "|"
                End If
            End If

            ' Credit response at the reference branch: status 7 is refused, and Ind must be 2.
            If vIBITType = Enums.EnumClass.IBITOrgRespEnum.Response_Cr_Ref_Branch Then
                If Status = 7 Then
                    blnGetRecord = False
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0834") & "|"
                End If
                ' This message also replaces ErrorStr, so when both checks fail only Msg0832
                ' remains.
                If Not (Ind = 2) Then
                    blnGetRecord = False
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0832") & "|"
                End If
            End If


            ' Debit response at the reference branch: status 7 is refused, and Ind must be 1. As
            ' above, the Ind message replaces any status message.
            If vIBITType = Enums.EnumClass.IBITOrgRespEnum.Response_Dr_Ref_Branch Then
                If Status = 7 Then
                    blnGetRecord = False
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0834") & "|"
                End If
                If Not (Ind = 1) Then
                    blnGetRecord = False
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0833") & "|"
                End If
            End If

            ' For the HO adjustment response, only the status is checked. Ind and CrDr are not.
            If vIBITType = Enums.EnumClass.IBITOrgRespEnum.Respond_HO_Cr_Adjustment_Own_Book Then
                If Status = 7 Then
                    blnGetRecord = False
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0835") & "|"
                End If
            End If
            ' Runs for every found row, whether or not the checks passed.
            IBITCodeDescr = getIBITCodeDescr(IBITCode)
lblMod:

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            mds = Nothing
        End Try
        Return blnGetRecord
    End Function
    ''' <summary>
    ''' Saves the current properties through dIBIT. In Insert mode, or when rsMain is Nothing (as
    ''' after Dispose), it first refetches a table and adds a blank row. In Update mode it writes
    ''' into the row a previous load left in rsMain, so the record must be loaded first. Returns
    ''' dIBIT's result, and on success refreshes the properties from the saved row.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim mds As New dIBIT
        Dim blnUpdated As Boolean
        Try
            mds = New dIBIT

            ' Number 0 is used for the fetch, and Ind is passed as the IBITOrgRespEnum argument,
            ' so Ind's numeric value picks GetRecord's lookup route and checks. If no row is
            ' found, GetRecord leaves the properties alone and puts Msg0028 in ErrorStr. The
            ' returned table, even when empty, is the one the new row is added to.
            If rsMain Is Nothing Or _
                   UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(BranchCode, IBITCode, Year_Renamed, 0, Ind)
            End If

            'For Code later
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' The new row becomes Rows(0) only because the fetch above returned no rows.
                ' FillRs always writes to index 0.
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()
            'Call the Class Method
            blnUpdated = mds.InsertUpdateRecord(rsMain)

            ' Reloads the properties from the row FillRs wrote. Zeros and blanks that were written
            ' as NULL come back as 0 and "", so the object matches the stored shape.
            If blnUpdated = True Then
                FillProperties()
            End If

            mds = Nothing
            Return blnUpdated


        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Clears ErrorStr and returns True on every call. ResponseValid relies on this reset before
    ''' appending its own message.
    ''' </summary>
    Public Function IsValid() As Boolean


        Try

            ErrorStr = ""

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        Finally
        End Try
    End Function

    Public Function ResponseValid() As Boolean
        Dim rsTemp As DataTable
        Dim mds As dIBIT
        Try

            rsTemp = New DataTable
            mds = New dIBIT
            mds = New dIBIT
            ' The result starts as what IsValid returns. An amount mismatch sets it to False and
            ' adds Msg0844 to ErrorStr, without a "|" separator.
            ResponseValid = IsValid()


            ' The originating entry is looked up in RefBranch, using the four-digit year taken
            ' from IBITdate. If no row is found, Rows(0) throws, and the error is rethrown through
            ' LANVOVEXError.
            rsTemp = mds.GetRecord(RefBranch, IBITCode, _
                        VB6.Format(IBITdate, "YYYY"), Number, Nothing)
            ' Compares this entry's amount with the originating entry's stored amount. Example:
            ' 1500.00 against 1500.00 keeps the result True, while 1400.00 against 1500.00 makes
            ' it False and appends Msg0844.
            If Amount <> rsTemp.Rows(0).Item("Amount") Then
                ResponseValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0844")
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ResponseValid", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Loads an entry by type, branch, transaction date and auto number through dIBIT, without any
    ''' of GetRecord's type checks. With no row, it returns False and leaves the properties and
    ''' ErrorStr unchanged.
    ''' </summary>
    Public Function GetRecordByAutoNo(ByVal pIBITType As Enums.EnumClass.IBITOrgRespEnum, ByVal iBranchCode As Integer, ByVal vTrnDate As Object, ByVal lgAutoNo As Integer) As Boolean
        Dim mds As New dIBIT

        Dim blnGetRecord As Boolean
        Try
            mds = New dIBIT
            rsMain = mds.GetRecordByAutoNo(pIBITType, iBranchCode, vTrnDate, lgAutoNo, Nothing)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                blnGetRecord = True
                ' The description is refreshed only when a row was found.
                IBITCodeDescr = getIBITCodeDescr(IBITCode)
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAutoNo", g_modName)
        Finally
            mds = Nothing
        End Try
        Return blnGetRecord

    End Function

    ''' <summary>
    ''' Returns True when bBranchMaster.GetRecord finds the branch id. Exit Try leaves the block
    ''' straight to Skiplbl with blnValid already True. A branch that is not found returns False,
    ''' and lookup errors are rethrown.
    ''' </summary>
    Private Function isValidBranch(ByVal lgBranchId As Integer) As Boolean
        Dim blnValid As Boolean
        Dim mobj As New bBranchMaster()
        Try

            blnValid = False
            mobj = New bBranchMaster()
            With mobj
                If .GetRecord(lgBranchId) Then
                    blnValid = True
                    Exit Try
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidBranch", g_modName)
        End Try


Skiplbl:
        Return blnValid

    End Function

    ''' <summary>
    ''' Authorises one local debit entry, marking it passed or rejected by supervisor pnSpr. The
    ''' entry is loaded with the Issue_Dr_Local checks, so an entry with status 7, Ind other than 2
    ''' or CrDr above 4 is not touched and the call returns False. Any pntPassReject value other
    ''' than Pass or Reject also returns False without saving, although Authorised and
    ''' IssueSupervisor are changed in memory.
    ''' </summary>
    Public Function PassRejectEntry(ByVal pnSpr As Integer, _
                                 ByVal pnBranchCode As Integer, _
                                 ByVal pnIBITCode As Integer, _
                                 ByVal pnIBITNo As Integer, _
                                 ByVal pnIBITYear As Short, _
                                 ByVal pntPassReject As Enums.EnumClass.TransactionPassRejectEnum) As Boolean
        Dim bFlag As Boolean
        Dim vWorkingDate As Object

        Try


            vWorkingDate = gWorkingDateOfHO()
            bFlag = False

            If GetRecord(pnBranchCode, pnIBITCode, pnIBITYear, pnIBITNo, Enums.EnumClass.IBITOrgRespEnum.Issue_Dr_Local) Then
                ' Authorised is set to 1 for both pass and reject, and the supervisor number is
                ' recorded in IssueSupervisor. Status 1 or 9 is what tells the two outcomes apart.
                Authorised = 1
                IssueSupervisor = pnSpr

                ' Example: Pass sets Status 1 and saves it, while Reject sets Status 9. Either one
                ' returns True only when InsertUpdateRecord reports success.
                If pntPassReject = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                    Status = 1
                    If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) Then
                        bFlag = True
                    Else
                        GoTo CommitTrans
                    End If

                ElseIf pntPassReject = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                    Status = 9
                    If Not InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) Then
                        GoTo CommitTrans
                    End If
                    bFlag = True
                End If


            End If

' The label only marks the end of the Try block. A failed save jumps here with bFlag still False.
CommitTrans:


        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectEntry", g_modName)
        Finally

        End Try

        PassRejectEntry = bFlag

    End Function

    ''' <summary>
    ''' Passes the request straight to dIBIT and returns its table of entries awaiting authorisation
    ''' for the branch and type.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pListFor As Enums.EnumClass.IBITOrgRespEnum, ByVal pBranchCode As Integer) As DataTable
        Dim mObj As dIBIT
        Try
            mObj = New dIBIT
            mObj = New dIBIT
            GetUnAuthorisedList = mObj.GetUnAuthorisedList(pListFor, pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", g_modName)
        End Try


    End Function

    ''' <summary>
    ''' Lists entries that can be split, but only for the two originating types, Issue_Cr_Local and
    ''' Issue_Dr_Local. Any other type sets ErrorStr to Msg0845 and returns Nothing without calling
    ''' dIBIT.
    ''' </summary>
    Public Function GetListToSplit(ByVal pListFor As Enums.EnumClass.IBITOrgRespEnum, ByVal pBranchCode As Integer) As DataTable

        Dim mObj As dIBIT
        Try
            mObj = New dIBIT
            If pListFor <> Enums.EnumClass.IBITOrgRespEnum.Issue_Cr_Local And pListFor <> Enums.EnumClass.IBITOrgRespEnum.Issue_Dr_Local Then
                ErrorStr = "Spliting can be done only for Originating entries.... "
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0845")
                GetListToSplit = Nothing
                GoTo Skiplbl
            End If
            mObj = New dIBIT
            GetListToSplit = mObj.GetListToSplit(pListFor, pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToSplit", g_modName)
        End Try
Skiplbl:
    End Function

    ''' <summary>
    ''' Returns dIBIT's split-number string for an originating number. The Long argument is passed
    ''' through as given.
    ''' </summary>
    Public Function GetSplitIBITNoFromOriginateIBITNo(ByVal IBITNo As Long) As String
        Dim mObj As dIBIT
        Try

            mObj = New dIBIT
            GetSplitIBITNoFromOriginateIBITNo = mObj.GetSplitIBITNoFromOriginateIBITNo(IBITNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToSplit", g_modName)
        Finally
            mObj = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Loads a response entry into the properties without GetRecord's type checks. It returns False
    ''' and sets ErrorStr to Msg0846 when dIBIT returns Nothing or an empty table. sQuery and dt are
    ''' not read here.
    ''' </summary>
    Public Function GetRecordForResponse(ByVal pBranchCode As Integer, _
                                ByVal pIBITYear As Object, _
                                ByVal pIBITCode As Integer, _
                                ByVal pNumber As Integer, _
                                ByVal pRespCrOrDr As Enums.EnumClass.IBITOrgRespEnum, _
                                Optional ByRef sQuery As Object = Nothing, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim mDs As dIBIT
        Try
            mDs = New dIBIT
            mDs = New dIBIT
            rsMain = mDs.GetRecordForResponse(pBranchCode, pIBITYear, pIBITCode, pNumber, pRespCrOrDr, Nothing)

            If IsNothing(rsMain) OrElse rsMain.Rows.Count() = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0846") & "|"
            Else
                FillProperties()
                GetRecordForResponse = True
                IBITCodeDescr = getIBITCodeDescr(IBITCode)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForResponse", g_modName)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Changes the amount of a local debit entry to pNewSplitAmt and saves it. The entry must pass
    ''' the Issue_Dr_Local checks in GetRecord, otherwise the call returns False with GetRecord's
    ''' messages in ErrorStr. Every other column is rewritten from the loaded values. Example: a
    ''' 10000 entry split with 6000 is saved as 6000, and a split amount of 0 is stored as NULL.
    ''' </summary>
    Public Function SplitEntry(ByVal pBranchCode As Integer, ByVal pCode As Integer, _
                                ByVal pyear As Integer, ByVal pNumber As Integer, ByVal pNewSplitAmt As Decimal) As Boolean
        Dim mDs As dIBIT
        Try

            mDs = New dIBIT
            mDs = New dIBIT
            If GetRecord(pBranchCode, pCode, pyear, pNumber, Enums.EnumClass.IBITOrgRespEnum.Issue_Dr_Local) Then
                Amount = pNewSplitAmt
                If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) Then
                    SplitEntry = True
                Else
                    SplitEntry = False
                    GoTo lblSkip
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SplitEntry", g_modName)

        Finally

        End Try
lblSkip:
    End Function
    ''' <summary>
    ''' Looks up the code's description in bibitdetails and returns "" when no record exists. Lookup
    ''' errors are rethrown rather than swallowed.
    ''' </summary>
    Private Function getIBITCodeDescr(ByVal lgIBITCd As Integer) As String
        Dim mObj As New bibitdetails
        Dim sIBITCode As String = String.Empty
        Try

            mObj = New bibitdetails
            If mObj.GetRecord(lgIBITCd, Nothing) Then
                sIBITCode = mObj.Description
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getIBITCodeDescr", g_modName)
        Finally
            mObj = Nothing

        End Try
        Return sIBITCode
    End Function


    ''' <summary>
    ''' Releases rsMain through Dispose(True) and tells the garbage collector no finalization is
    ''' needed.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' The disposing argument is not consulted, so rsMain is released on every first call. Later
    ''' calls find disposed set and do nothing. The load methods and InsertUpdateRecord assign a
    ''' fresh table, so the object can still be used afterwards.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        'Standard Code for Dispose
        If Not (Me.disposed) Then
            Me.disposed = True
            If rsMain IsNot Nothing Then
                If rsMain.Rows.Count <> 0 Then rsMain.Rows.Clear()
                rsMain.Dispose()
            End If

            rsMain = Nothing
        End If


    End Sub

    ''' <summary>
    ''' Same originating-type guard as GetListToSplit. Only the branch code is passed on, so dIBIT
    ''' returns one list for both Issue_Cr_Local and Issue_Dr_Local.
    ''' </summary>
    Public Function GetListForIBITSplitAutho(ByVal pListFor As Enums.EnumClass.IBITOrgRespEnum, ByVal pBranchCode As Integer) As DataTable

        Dim mObj As dIBIT
        Try
            mObj = New dIBIT
            If pListFor <> Enums.EnumClass.IBITOrgRespEnum.Issue_Cr_Local And pListFor <> Enums.EnumClass.IBITOrgRespEnum.Issue_Dr_Local Then
                ErrorStr = "Spliting can be done only for Originating entries.... "
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0845")
                GetListForIBITSplitAutho = Nothing
                GoTo Skiplbl
            End If
            mObj = New dIBIT
            GetListForIBITSplitAutho = mObj.GetListForIBITSplitAutho(pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForIBITSplitAutho", g_modName)
        End Try
Skiplbl:
    End Function


End Class
