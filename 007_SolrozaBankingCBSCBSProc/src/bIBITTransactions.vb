' Wraps one IBIT transaction row that has an originating side (O-prefixed members) and a
' responding side (R-prefixed members), and loads, saves, validates and authorises it. Data moves
' from dIBITTransactions into the shared rsMain table, FillProperties copies row 0 into the
' properties, callers edit the properties, and FillRs copies them back to row 0 before the data
' layer saves the table. PassReject reloads the record, then either marks it rejected or, for a
' pass, has GenerateVoucher post a pair of entries through bDailyTransactions and stamps the
' resulting scroll and batch numbers. IsValid checks the chosen side's accounts, currency, branch
' and balance and reports failures through ErrorStr. Across the methods, pInd 1 or 2 selects the
' originating fields and 3 or 4 the responding ones.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bIBITTransactions : Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError, so wrapped exceptions name this class.
    ''' </summary>
    Const g_modName As String = "bIBITTransactions"

    'Properties
    Private mvarAuto As Integer
    ''' <summary>
    ''' Loaded from the "Auto" column by FillProperties but never written back by FillRs, so setting
    ''' it does not change the stored row.
    ''' </summary>
    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    Private mvarTrnDate As Date
    ''' <summary>
    ''' Written to the row as-is by FillRs, unlike most fields, so a default date is saved rather
    ''' than turned into NULL.
    ''' </summary>
    Public Property TrnDate() As Date
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal value As Date)
            mvarTrnDate = value
        End Set
    End Property

    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Used as the originating branch. IsValid also checks it against the originating contra
    ''' account when pInd is 1 or 2.
    ''' </summary>
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Private mvarIBITItemCode As Short
    Public Property IBITItemCode() As Short
        Get
            IBITItemCode = mvarIBITItemCode
        End Get
        Set(ByVal value As Short)
            mvarIBITItemCode = value
        End Set
    End Property

    Private mvarRespBrCode As Integer
    ''' <summary>
    ''' Used as the branch for the responding entries posted by GenerateVoucher, and as the branch
    ''' IsValid checks against when pInd is 3 or 4.
    ''' </summary>
    Public Property RespBrCode() As Integer
        Get
            RespBrCode = mvarRespBrCode
        End Get
        Set(ByVal value As Integer)
            mvarRespBrCode = value
        End Set
    End Property

    Private mvarOAcno As Double
    ''' <summary>
    ''' Account numbers are held as Double. Zero means "not set": FillRs saves 0 as NULL,
    ''' FillProperties reads NULL back as 0, and IsValid rejects 0.
    ''' </summary>
    Public Property OAcno() As Double
        Get
            OAcno = mvarOAcno
        End Get
        Set(ByVal value As Double)
            mvarOAcno = value
        End Set
    End Property

    Private mvarOContraAcno As Double
    Public Property OContraAcno() As Double
        Get
            OContraAcno = mvarOContraAcno
        End Get
        Set(ByVal value As Double)
            mvarOContraAcno = value
        End Set
    End Property

    Private mvarRAcno As Double
    Public Property RAcno() As Double
        Get
            RAcno = mvarRAcno
        End Get
        Set(ByVal value As Double)
            mvarRAcno = value
        End Set
    End Property

    Private mvarRContraAcno As Double
    Public Property RContraAcno() As Double
        Get
            RContraAcno = mvarRContraAcno
        End Get
        Set(ByVal value As Double)
            mvarRContraAcno = value
        End Set
    End Property

    Private mvarRespDate As Date
    ''' <summary>
    ''' Used as the posting date of the responding entries. Date.MinValue, which FillProperties
    ''' gives for NULL, equals the #12:00:00 AM# literal FillRs tests, so an unset date is saved as
    ''' NULL again.
    ''' </summary>
    Public Property RespDate() As Date
        Get
            RespDate = mvarRespDate
        End Get
        Set(ByVal value As Date)
            mvarRespDate = value
        End Set
    End Property

    Private mvarCrDr As Short
    ''' <summary>
    ''' GenerateVoucher treats 3 and 6 as the two opposite directions and swaps them for contra
    ''' entries. The responding side also treats any value above 3 like 6.
    ''' </summary>
    Public Property CrDr() As Short
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal value As Short)
            mvarCrDr = value
        End Set
    End Property

    Private mvarAmount As Decimal
    ''' <summary>
    ''' Zero is saved as NULL by FillRs. IsValid subtracts this from the contra account's clear
    ''' balance when pInd is 2 or 4.
    ''' </summary>
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal value As Decimal)
            mvarAmount = value
        End Set
    End Property

    Private mvarOParticulars As String
    Public Property OParticulars() As String
        Get
            OParticulars = mvarOParticulars
        End Get
        Set(ByVal value As String)
            mvarOParticulars = value
        End Set
    End Property

    Private mvarOScrollID As Integer
    ''' <summary>
    ''' Filled by PassReject with the scroll ID of the second entry GenerateVoucher posts for the
    ''' originating side.
    ''' </summary>
    Public Property OScrollID() As Integer
        Get
            OScrollID = mvarOScrollID
        End Get
        Set(ByVal value As Integer)
            mvarOScrollID = value
        End Set
    End Property

    Private mvarOTDBatchNumber As Integer
    Public Property OTDBatchNumber() As Integer
        Get
            OTDBatchNumber = mvarOTDBatchNumber
        End Get
        Set(ByVal value As Integer)
            mvarOTDBatchNumber = value
        End Set
    End Property

    Private mvarOVoucherType As Short
    Public Property oVoucherType() As Short
        Get
            oVoucherType = mvarOVoucherType
        End Get
        Set(ByVal value As Short)
            mvarOVoucherType = value
        End Set
    End Property

    Private mvarOVoucherTakenFrom As Short
    Public Property OVoucherTakenFrom() As Short
        Get
            OVoucherTakenFrom = mvarOVoucherTakenFrom
        End Get
        Set(ByVal value As Short)
            mvarOVoucherTakenFrom = value
        End Set
    End Property

    Private mvarOReferenceNumber As Double
    Public Property OReferenceNumber() As Double
        Get
            OReferenceNumber = mvarOReferenceNumber
        End Get
        Set(ByVal value As Double)
            mvarOReferenceNumber = value
        End Set
    End Property

    Private mvarRParticulars As String
    Public Property RParticulars() As String
        Get
            RParticulars = mvarRParticulars
        End Get
        Set(ByVal value As String)
            mvarRParticulars = value
        End Set
    End Property

    Private mvarRScrollID As Integer
    Public Property RScrollID() As Integer
        Get
            RScrollID = mvarRScrollID
        End Get
        Set(ByVal value As Integer)
            mvarRScrollID = value
        End Set
    End Property

    Private mvarRTDBatchNumber As Integer
    Public Property RTDBatchNumber() As Integer
        Get
            RTDBatchNumber = mvarRTDBatchNumber
        End Get
        Set(ByVal value As Integer)
            mvarRTDBatchNumber = value
        End Set
    End Property

    Private mvarRVoucherType As Short
    Public Property RVoucherType() As Short
        Get
            RVoucherType = mvarRVoucherType
        End Get
        Set(ByVal value As Short)
            mvarRVoucherType = value
        End Set
    End Property

    Private mvarRVoucherTakenFrom As Short
    Public Property RVoucherTakenFrom() As Short
        Get
            RVoucherTakenFrom = mvarRVoucherTakenFrom
        End Get
        Set(ByVal value As Short)
            mvarRVoucherTakenFrom = value
        End Set
    End Property

    Private mvarRReferenceNumber As Double
    Public Property RReferenceNumber() As Double
        Get
            RReferenceNumber = mvarRReferenceNumber
        End Get
        Set(ByVal value As Double)
            mvarRReferenceNumber = value
        End Set
    End Property

    Private mvarOperator As Integer
    ''' <summary>
    ''' Backed by mvarOperator, which PassReject compares with the authorising supervisor for pInd 1
    ''' or 2, so the same user cannot both enter and pass the originating side.
    ''' </summary>
    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal value As Integer)
            mvarOperator = value
        End Set
    End Property

    Private mvarSupervisor As Integer
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor = value
        End Set
    End Property

    Private mvarROperator As Integer
    Public Property ROperator() As Integer
        Get
            ROperator = mvarROperator
        End Get
        Set(ByVal value As Integer)
            mvarROperator = value
        End Set
    End Property

    Private mvarRSupervisor As Integer
    Public Property RSupervisor() As Integer
        Get
            RSupervisor = mvarRSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarRSupervisor = value
        End Set
    End Property

    Private mvarStatus As Short
    ''' <summary>
    ''' Written by FillRs as-is, so 0 is stored as 0 rather than NULL. PassReject sets it to 9 when
    ''' rejecting the originating side.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    Private mvarAuthorised As Short
    ''' <summary>
    ''' Set to 1 by PassReject both when the originating side is passed and when it is rejected.
    ''' Like Status, it is saved without the zero-to-NULL conversion.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
        End Set
    End Property

    Private mvarRAuthorised As Short
    Public Property RAuthorised() As Short
        Get
            RAuthorised = mvarRAuthorised
        End Get
        Set(ByVal value As Short)
            mvarRAuthorised = value
        End Set
    End Property

    Private mvarCurrencyCode As String
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal value As String)
            mvarCurrencyCode = value
        End Set
    End Property

    Private mvarCurrencyRate As Decimal
    Public Property CurrencyRate() As Decimal
        Get
            CurrencyRate = mvarCurrencyRate
        End Get
        Set(ByVal value As Decimal)
            mvarCurrencyRate = value
        End Set
    End Property

    Private mvarCurrencyAmount As Decimal
    Public Property CurrencyAmount() As Decimal
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(ByVal value As Decimal)
            mvarCurrencyAmount = value
        End Set
    End Property

    Private mvarDayEndInd As Short
    ''' <summary>
    ''' FillProperties sets the backing field directly rather than the property. FillRs writes it
    ''' unchanged.
    ''' </summary>
    Public Property DayEndInd() As Short
        Get
            DayEndInd = mvarDayEndInd
        End Get
        Set(ByVal value As Short)
            mvarDayEndInd = value
        End Set
    End Property


    ''' <summary>
    ''' Display names for the four account numbers. Only FillOtherProperties sets them, and only for
    ''' accounts above zero, so a name from an earlier record stays when the new record's account is
    ''' 0.
    ''' </summary>
    Public OAcnoName As String
    Public OContraAcnoName As String
    Public RAcnoName As String
    Public RContraAcnoName As String
    ''' <summary>
    ''' Holds message text for the last failed check. IsValid joins its messages with a trailing
    ''' "|". Some assignments replace the old text and others append to it, so callers should clear
    ''' it before a fresh validation.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Set by GenerateVoucher to a formatted message that names the two posted entry serials and
    ''' the scroll ID.
    ''' </summary>
    Public FlashMsg As String

    ''' <summary>
    ''' Shared working table. Every load, save and status change goes through row 0 of this table,
    ''' so GetRecord or InsertUpdateRecord must have filled it before FillRs or FillProperties runs.
    ''' </summary>
    Dim rsMain As DataTable
    Dim dr As DataRow

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, mapping NULL to 0, an empty string or
    ''' Date.MinValue. It needs at least one row and fails on an empty table.
    ''' </summary>
    Private Sub FillProperties()
        Dim tdt As DataTable

        tdt = rsMain

        ' IIf evaluates both branches and returns Object, so each value relies on implicit
        ' conversion to the property's type.
        AutoID = IIf(IsDBNull(tdt.Rows(0).Item("Auto")), 0, tdt.Rows(0).Item("Auto"))
        TrnDate = IIf(IsDBNull(tdt.Rows(0).Item("TrnDate")), Date.MinValue, tdt.Rows(0).Item("TrnDate"))
        BranchCode = IIf(IsDBNull(tdt.Rows(0).Item("BranchCode")), 0, tdt.Rows(0).Item("BranchCode"))
        IBITItemCode = IIf(IsDBNull(tdt.Rows(0).Item("IBITItemCode")), 0, tdt.Rows(0).Item("IBITItemCode"))
        RespBrCode = IIf(IsDBNull(tdt.Rows(0).Item("RespBrCode")), 0, tdt.Rows(0).Item("RespBrCode"))
        OAcno = IIf(IsDBNull(tdt.Rows(0).Item("OAcno")), 0, tdt.Rows(0).Item("OAcno"))
        OContraAcno = IIf(IsDBNull(tdt.Rows(0).Item("OContraAcno")), 0, tdt.Rows(0).Item("OContraAcno"))
        RAcno = IIf(IsDBNull(tdt.Rows(0).Item("RAcno")), 0, tdt.Rows(0).Item("RAcno"))
        RContraAcno = IIf(IsDBNull(tdt.Rows(0).Item("RContraAcno")), 0, tdt.Rows(0).Item("RContraAcno"))
        RespDate = IIf(IsDBNull(tdt.Rows(0).Item("RespDate")), Date.MinValue, tdt.Rows(0).Item("RespDate"))
        CrDr = IIf(IsDBNull(tdt.Rows(0).Item("CrDr")), 0, tdt.Rows(0).Item("CrDr"))
        Amount = IIf(IsDBNull(tdt.Rows(0).Item("Amount")), 0, tdt.Rows(0).Item("Amount"))
        OParticulars = IIf(IsDBNull(tdt.Rows(0).Item("OParticulars")), "", tdt.Rows(0).Item("OParticulars"))
        OScrollID = IIf(IsDBNull(tdt.Rows(0).Item("OScrollID")), 0, tdt.Rows(0).Item("OScrollID"))
        OTDBatchNumber = IIf(IsDBNull(tdt.Rows(0).Item("OTDBatchNumber")), 0, tdt.Rows(0).Item("OTDBatchNumber"))
        oVoucherType = IIf(IsDBNull(tdt.Rows(0).Item("OVoucherType")), 0, tdt.Rows(0).Item("OVoucherType"))
        OVoucherTakenFrom = IIf(IsDBNull(tdt.Rows(0).Item("OVoucherTakenFrom")), 0, tdt.Rows(0).Item("OVoucherTakenFrom"))
        OReferenceNumber = IIf(IsDBNull(tdt.Rows(0).Item("OReferenceNumber")), 0, tdt.Rows(0).Item("OReferenceNumber"))
        RParticulars = IIf(IsDBNull(tdt.Rows(0).Item("RParticulars")), "", tdt.Rows(0).Item("RParticulars"))
        RScrollID = IIf(IsDBNull(tdt.Rows(0).Item("RScrollID")), 0, tdt.Rows(0).Item("RScrollID"))
        RTDBatchNumber = IIf(IsDBNull(tdt.Rows(0).Item("RTDBatchNumber")), 0, tdt.Rows(0).Item("RTDBatchNumber"))
        RVoucherType = IIf(IsDBNull(tdt.Rows(0).Item("RVoucherType")), 0, tdt.Rows(0).Item("RVoucherType"))
        RVoucherTakenFrom = IIf(IsDBNull(tdt.Rows(0).Item("RVoucherTakenFrom")), 0, tdt.Rows(0).Item("RVoucherTakenFrom"))
        RReferenceNumber = IIf(IsDBNull(tdt.Rows(0).Item("RReferenceNumber")), 0, tdt.Rows(0).Item("RReferenceNumber"))
        OperatorID = IIf(IsDBNull(tdt.Rows(0).Item("Operator")), 0, tdt.Rows(0).Item("Operator"))
        Supervisor = IIf(IsDBNull(tdt.Rows(0).Item("Supervisor")), 0, tdt.Rows(0).Item("Supervisor"))
        ROperator = IIf(IsDBNull(tdt.Rows(0).Item("ROperator")), 0, tdt.Rows(0).Item("ROperator"))
        RSupervisor = IIf(IsDBNull(tdt.Rows(0).Item("RSupervisor")), 0, tdt.Rows(0).Item("RSupervisor"))
        Status = IIf(IsDBNull(tdt.Rows(0).Item("Status")), 0, tdt.Rows(0).Item("Status"))
        Authorised = IIf(IsDBNull(tdt.Rows(0).Item("Authorised")), 0, tdt.Rows(0).Item("Authorised"))
        RAuthorised = IIf(IsDBNull(tdt.Rows(0).Item("RAuthorised")), 0, tdt.Rows(0).Item("RAuthorised"))
        CurrencyCode = IIf(IsDBNull(tdt.Rows(0).Item("CurrencyCode")), "", tdt.Rows(0).Item("CurrencyCode"))
        CurrencyRate = IIf(IsDBNull(tdt.Rows(0).Item("CurrencyRate")), 0, tdt.Rows(0).Item("CurrencyRate"))
        CurrencyAmount = IIf(IsDBNull(tdt.Rows(0).Item("CurrencyAmount")), 0, tdt.Rows(0).Item("CurrencyAmount"))
        mvarDayEndInd = IIf(IsDBNull(tdt.Rows(0).Item("DayEndInd")), 0, tdt.Rows(0).Item("DayEndInd"))


        tdt = Nothing
    End Sub

    ''' <summary>
    ''' Reverses FillProperties into row 0. Zero numbers, empty strings and a MinValue RespDate
    ''' become DBNull, so a value of 0 cannot be stored as a real zero in these columns. For
    ''' example, OScrollID 0 is saved as NULL and reads back as 0. Auto is not written.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("TrnDate") = TrnDate
            .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            .Rows(0).Item("IBITItemCode") = IIf(IBITItemCode = 0, DBNull.Value, IBITItemCode)
            .Rows(0).Item("RespBrCode") = IIf(RespBrCode = 0, DBNull.Value, RespBrCode)
            .Rows(0).Item("OAcno") = IIf(OAcno = 0, DBNull.Value, OAcno)
            .Rows(0).Item("OContraAcno") = IIf(OContraAcno = 0, DBNull.Value, OContraAcno)
            .Rows(0).Item("RAcno") = IIf(RAcno = 0, DBNull.Value, RAcno)
            .Rows(0).Item("RContraAcno") = IIf(RContraAcno = 0, DBNull.Value, RContraAcno)
            .Rows(0).Item("RespDate") = IIf(RespDate = #12:00:00 AM#, DBNull.Value, RespDate)
            .Rows(0).Item("CrDr") = IIf(CrDr = 0, DBNull.Value, CrDr)
            .Rows(0).Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
            .Rows(0).Item("OParticulars") = IIf(OParticulars = "", DBNull.Value, OParticulars)
            .Rows(0).Item("OScrollID") = IIf(OScrollID = 0, DBNull.Value, OScrollID)
            .Rows(0).Item("OTDBatchNumber") = IIf(OTDBatchNumber = 0, DBNull.Value, OTDBatchNumber)
            .Rows(0).Item("OVoucherType") = IIf(oVoucherType = 0, DBNull.Value, oVoucherType)
            .Rows(0).Item("OVoucherTakenFrom") = IIf(OVoucherTakenFrom = 0, DBNull.Value, OVoucherTakenFrom)
            .Rows(0).Item("OReferenceNumber") = IIf(OReferenceNumber = 0, DBNull.Value, OReferenceNumber)
            .Rows(0).Item("RParticulars") = IIf(RParticulars = "", DBNull.Value, RParticulars)
            .Rows(0).Item("RScrollID") = IIf(RScrollID = 0, DBNull.Value, RScrollID)
            .Rows(0).Item("RTDBatchNumber") = IIf(RTDBatchNumber = 0, DBNull.Value, RTDBatchNumber)
            .Rows(0).Item("RVoucherType") = IIf(RVoucherType = 0, DBNull.Value, RVoucherType)
            .Rows(0).Item("RVoucherTakenFrom") = IIf(RVoucherTakenFrom = 0, DBNull.Value, RVoucherTakenFrom)
            .Rows(0).Item("RReferenceNumber") = IIf(RReferenceNumber = 0, DBNull.Value, RReferenceNumber)
            .Rows(0).Item("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
            .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            .Rows(0).Item("ROperator") = IIf(ROperator = 0, DBNull.Value, ROperator)
            .Rows(0).Item("RSupervisor") = IIf(RSupervisor = 0, DBNull.Value, RSupervisor)
            ' Status, the two authorisation flags and DayEndInd skip the NULL mapping, so their
            ' zero values are saved literally.
            .Rows(0).Item("Status") = mvarStatus
            .Rows(0).Item("Authorised") = mvarAuthorised
            .Rows(0).Item("RAuthorised") = mvarRAuthorised
            .Rows(0).Item("CurrencyCode") = IIf(CurrencyCode = "", DBNull.Value, CurrencyCode)
            .Rows(0).Item("CurrencyRate") = IIf(CurrencyRate = 0, DBNull.Value, CurrencyRate)
            .Rows(0).Item("CurrencyAmount") = IIf(CurrencyAmount = 0, DBNull.Value, CurrencyAmount)
            .Rows(0).Item("DayEndInd") = mvarDayEndInd

        End With
    End Sub

    ''' <summary>
    ''' Asks the data layer for the row matching branch, date and Auto, then fills the properties
    ''' and the account names. The function returns False when no row comes back, and then leaves
    ''' the properties as they were. rsMain is replaced either way.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pAuto As Integer) As Boolean
        Dim lconIBIT As dIBITTransactions

        Try
            lconIBIT = New dIBITTransactions
            rsMain = lconIBIT.GetRecord(pBranchCode, pTrnDate, pAuto, Nothing)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                FillOtherProperties()
                GetRecord = True
            End If
            lconIBIT = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Saves the current properties. For an insert, or when nothing is loaded yet, it first calls
    ''' GetRecord with Auto 0 to get a table with the right columns, then appends a new row. FillRs
    ''' writes to row 0, so an insert relies on that lookup returning no rows. Otherwise the
    ''' existing row would be overwritten and the new row left empty.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean

        Try
            Dim dIBIT As New dIBITTransactions
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' If this lookup does return a row, FillProperties runs and replaces the values
                ' the caller set before saving.
                GetRecord(mvarBranchCode, mvarTrnDate, 0)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow()

                rsMain.Rows.Add(dr)
            End If

            FillRs()

            InsertUpdateRecord = dIBIT.InsertUpdateRecord(rsMain)

            dIBIT = Nothing

            ' Rereads row 0 after a successful save so the properties match the row as the data
            ' layer left it.
            If InsertUpdateRecord = True Then
                FillProperties()
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Passes straight through to the data layer. pInd carries the same side and mode selector used
    ''' elsewhere in this class.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pInd As Short, ByVal pTrnDate As Date, ByVal pBranchCode As Integer) As DataTable
        Try
            Dim lconIBIT As dIBITTransactions

            lconIBIT = New dIBITTransactions
            GetListForAuthorisation = lconIBIT.GetListForAuthorisation(pInd, pTrnDate, pBranchCode)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Passes straight through to the data layer to list records for the responding branch,
    ''' filtered by item, originating branch and date, and working date.
    ''' </summary>
    Public Function GetListForResp(ByVal pInd As Short, ByVal pIBITItemCode As Short, ByVal pOBranchCode As Integer, ByVal pOTrnDate As Date, ByVal pWorkingDate As Date, ByVal pBranchCode As Integer) As DataTable
        Try
            Dim lconIBIT As dIBITTransactions

            lconIBIT = New dIBITTransactions
            GetListForResp = lconIBIT.GetListForResp(pInd, pIBITItemCode, pOBranchCode, pOTrnDate, pWorkingDate, pBranchCode)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForResp", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Always reloads the record first, so any unsaved property edits are discarded. Reject and
    ''' Pass each end with a save. Any other iPassInd value, or a pass whose voucher posting fails,
    ''' returns False without saving and without setting ErrorStr.
    ''' </summary>
    Public Function PassReject(ByVal iPassInd As Solroza.Banking.CBS.Enums.EnumClass.TransactionPassRejectEnum, ByVal pInd As Short, ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pAuto As Integer, ByVal pEntryNode As Integer, ByVal pSpr As Integer) As Boolean
        Try
            Dim lconIBIT As New Solroza.Banking.CBS.CBSData.dIBITTransactions
            Dim poutFlashMsg As String
            Dim poutScrollID As Integer, poutTDBatchNumber As Integer


            If GetRecord(pBranchCode, pTrnDate, pAuto) = True Then
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0853")
                PassReject = False
                Exit Function
            End If

            ' Rejecting the responding side clears its account, date, voucher and operator fields,
            ' which FillRs then saves as NULL, and leaves the originating side alone. Rejecting
            ' the originating side stamps the supervisor, sets Authorised to 1 and sets Status to
            ' 9.
            If iPassInd = Solroza.Banking.CBS.Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                If pInd = 3 Or pInd = 4 Then
                    mvarRAcno = 0
                    mvarRContraAcno = 0
                    mvarRespDate = #12:00:00 AM#
                    mvarRParticulars = ""
                    mvarRVoucherType = 0
                    mvarRVoucherTakenFrom = 0
                    mvarRReferenceNumber = 0
                    mvarROperator = 0
                Else
                    mvarSupervisor = pSpr
                    mvarAuthorised = 1
                    mvarStatus = 9
                End If
                FillRs()
                PassReject = lconIBIT.InsertUpdateRecord(rsMain)
                Exit Function
            End If

            If iPassInd = Solroza.Banking.CBS.Enums.EnumClass.TransactionPassRejectEnum.Pass Then

                ' Maker-checker rule: the user passing a side must differ from the user who
                ' entered it. The originating side compares against Operator and the responding
                ' side against ROperator.
                If (pInd = 1 Or pInd = 2) AndAlso mvarOperator = pSpr Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0854")
                    PassReject = False
                    Exit Function
                End If

                If (pInd = 3 Or pInd = 4) AndAlso mvarROperator = pSpr Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0854")
                    PassReject = False
                    Exit Function
                End If

                ' The entries are posted before the IBIT row is updated. The scroll and batch
                ' numbers returned come from the second, contra entry, and are stamped on the side
                ' being passed.
                If GenerateVoucher(pInd, pSpr, pEntryNode, poutScrollID, poutTDBatchNumber, poutFlashMsg) Then
                    If pInd = 1 Or pInd = 2 Then
                        mvarSupervisor = pSpr
                        mvarAuthorised = 1
                        mvarOScrollID = poutScrollID
                        mvarOTDBatchNumber = poutTDBatchNumber
                    End If
                    If pInd = 3 Or pInd = 4 Then
                        mvarRSupervisor = pSpr
                        mvarRAuthorised = 1
                        mvarRScrollID = poutScrollID
                        mvarRTDBatchNumber = poutTDBatchNumber
                    End If
                    FillRs()
                    PassReject = lconIBIT.InsertUpdateRecord(rsMain)
                    Exit Function
                End If
            End If
            lconIBIT = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Posts two entries through one bDailyTransactions object: the side's account, then its contra
    ''' account. Because the object is reused, the contra entry keeps every setting from the first
    ''' except the account, voucher type and direction. It returns True only when both inserts
    ''' succeed. Otherwise it returns False, and the scroll and batch outputs stay unset.
    ''' </summary>
    Private Function GenerateVoucher(ByVal pInd As Short, ByVal pSpr As Integer, ByVal pEntryNode As Integer, ByRef poutScrollID As Integer, ByRef poutTDBatchNo As Integer, ByRef poutFlashMsg As String) As Boolean

        Dim oBk As bDailyTransactions
        Dim oLastTrnSrl As Integer, OContraLastTrnSrl As Integer

        Try
            oBk = New bDailyTransactions
            With oBk
                If pInd = 1 Or pInd = 2 Then
                    .BranchCode = mvarBranchCode
                    .TrnDate = mvarTrnDate
                    .AcNo = mvarOAcno
                    .TrnType = 3
                    .Particulars = mvarOParticulars
                    .CrDr = mvarCrDr
                    .Amount = mvarAmount
                    ' CurrencyAmount is posted from Amount, not from the CurrencyAmount property.
                    .CurrencyAmount = mvarAmount
                    .CurrencyCode = mvarCurrencyCode
                    .CurrencyRate = mvarCurrencyRate
                    .OperatorID = pSpr
                    .Supervisor = pSpr
                    .EntryNode = pEntryNode
                    .AuthorisationNode = pEntryNode
                    .VoucherType = mvarOVoucherType
                    .VoucherTakenFrom = mvarOVoucherTakenFrom
                    .Authorised = 1
                    .TrnProcessType = TransProcessEnum.CBSClearing

                    If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        oLastTrnSrl = .TrnAuto
                        .AcNo = mvarOContraAcno
                        .VoucherType = VoucherTypesEnum.SystemVoucher
                        ' Swaps direction for the contra entry. For example, CrDr 3 posts the
                        ' account at 3 and the contra at 6. A value that is neither 3 nor 6 is
                        ' posted unchanged on both entries.
                        If mvarCrDr = 3 Then .CrDr = 6
                        If mvarCrDr = 6 Then .CrDr = 3
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            OContraLastTrnSrl = .TrnAuto
                            poutScrollID = .ScrollID
                            poutTDBatchNo = .TDBatchNumber
                            FlashMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0863"), oLastTrnSrl, OContraLastTrnSrl, poutScrollID)
                            GenerateVoucher = True
                            Exit Function
                        End If
                    End If
                End If

                ' The responding side posts at RespBrCode on RespDate, in the direction opposite
                ' to the stored CrDr. For example, CrDr 3 gives the account 6 and the contra 3,
                ' and CrDr 6 gives the account 3 and the contra 6. The operator and supervisor
                ' come from the originating side's Supervisor.
                If pInd = 3 Or pInd = 4 Then
                    .BranchCode = mvarRespBrCode
                    .TrnDate = mvarRespDate
                    .AcNo = mvarRAcno
                    .Particulars = mvarRParticulars
                    .CrDr = 6
                    If mvarCrDr > 3 Then .CrDr = 3
                    .Amount = mvarAmount
                    .CurrencyAmount = mvarAmount
                    .CurrencyCode = mvarCurrencyCode
                    .CurrencyRate = mvarCurrencyRate
                    .OperatorID = mvarSupervisor
                    .Supervisor = mvarSupervisor
                    .EntryNode = pEntryNode
                    .TrnType = 3
                    .AuthorisationNode = pEntryNode
                    .VoucherType = mvarRVoucherType
                    .VoucherTakenFrom = mvarRVoucherTakenFrom
                    .Authorised = 1
                    .TrnProcessType = TransProcessEnum.CBSClearing
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        oLastTrnSrl = .TrnAuto
                        .AcNo = mvarRContraAcno
                        .VoucherType = VoucherTypesEnum.SystemVoucher
                        If mvarCrDr > 3 Then .CrDr = 6
                        If mvarCrDr < 4 Then .CrDr = 3
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            OContraLastTrnSrl = .TrnAuto
                            poutScrollID = .ScrollID
                            poutTDBatchNo = .TDBatchNumber
                            FlashMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0864"), oLastTrnSrl, OContraLastTrnSrl, poutScrollID)
                            GenerateVoucher = True
                            Exit Function
                        End If

                    End If
                End If
            End With
            oBk = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateVoucher", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Checks the side chosen by pInd. Both account numbers must be nonzero. The contra account
    ''' must exist, match the transaction currency ignoring case and spaces, and belong to that
    ''' side's branch: the operating branch for GL/PL accounts and BranchCode for others. The first
    ''' failure returns False with a message in ErrorStr.
    ''' </summary>
    Public Function IsValid(ByVal pInd As Short) As Boolean

        Dim oAC As bAccounts
        Dim oContraAC As Double, oContraString As String, oBalance As Decimal
        Try
            If pInd = 1 Or pInd = 2 Then
                oAC = New bAccounts
                If mvarOAcno = 0 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0855") & "|"
                    IsValid = False
                    Exit Function
                End If
                If mvarOContraAcno = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0856") & "|"
                    IsValid = False
                    Exit Function
                End If
                oContraAC = mvarOContraAcno
                oContraString = "Originating"
            End If
            If pInd = 3 Or pInd = 4 Then
                oAC = New bAccounts
                If mvarRAcno = 0 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0857") & "|"
                    IsValid = False
                    Exit Function
                End If
                If mvarRContraAcno = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0858") & "|"
                    IsValid = False
                    Exit Function
                End If
                oContraAC = mvarRContraAcno
                oContraString = "Responding"
            End If
            ' Only the contra account is loaded and checked. The main account number is only
            ' tested for being nonzero.
            oAC = New bAccounts
            If oAC.GetRecord(oContraAC, Nothing, 0, 0, True, True) Then
                If UCase(Trim(oAC.CurrencyCode)) <> UCase(Trim(mvarCurrencyCode)) Then
                    ErrorStr = ErrorStr & oContraString & GetBusinessMessage(BusinessResource.CommonResource, "Msg0859") & "|"
                    IsValid = False
                    Exit Function
                End If
                If oAC.BaseType = AccountBaseTypeEnum.GeneralLedgerOrProfitAndLoss Then
                    If oAC.GLPL.OperatedByBranchCode <> IIf(pInd = 3 Or pInd = 4, mvarRespBrCode, mvarBranchCode) Then
                        ErrorStr = ErrorStr & oContraString & GetBusinessMessage(BusinessResource.CommonResource, "Msg0860") & "|"
                        IsValid = False
                        Exit Function
                    End If
                Else
                    ' Only non-GL/PL accounts set a balance. For GL/PL accounts oBalance stays 0,
                    ' and such accounts match neither the Loan nor the Deposit/OtherLiability test
                    ' below.
                    oBalance = oAC.AccountMaster.ClearBalance
                    If oAC.BranchCode <> IIf(pInd = 3 Or pInd = 4, mvarRespBrCode, mvarBranchCode) Then
                        ErrorStr = ErrorStr & oContraString & GetBusinessMessage(BusinessResource.CommonResource, "Msg0860") & "|"
                        IsValid = False
                        Exit Function
                    End If
                End If
                ' Modes 2 and 4 add a funds check. A loan may go below zero up to its limit: a
                ' balance of 1000 with an amount of 1500 leaves a shortfall of 500, which fails at
                ' a limit of 400 and passes at 600. Deposit and other liability accounts may not
                ' go below zero at all.
                If pInd = 2 Or pInd = 4 Then
                    If oAC.BaseType = AccountBaseTypeEnum.Loan And oBalance - mvarAmount < 0 Then
                        If Math.Abs(oBalance - mvarAmount) > oAC.AccountMaster.Limit Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0861") & "|"
                            IsValid = False
                            Exit Function
                        End If
                    End If
                    If oAC.BaseType = AccountBaseTypeEnum.Deposit Or oAC.BaseType = AccountBaseTypeEnum.OtherLiability Then
                        If oBalance - mvarAmount < 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0861") & "|"
                            IsValid = False
                            Exit Function
                        End If
                    End If
                End If
            Else
                ErrorStr = ErrorStr & oContraString & GetBusinessMessage(BusinessResource.CommonResource, "Msg0862") & "|"
                IsValid = False
                Exit Function
            End If
            oAC = Nothing

            IsValid = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Looks up a name for each originating and responding account number above zero, passing the
    ''' matching public name field as the name argument. Zero accounts are skipped and their name
    ''' fields are not cleared.
    ''' </summary>
    Private Function FillOtherProperties()
        Dim myac As New dAccounts
        Try
            If mvarOAcno > 0 Then myac.GetAcAlpha_Name_Currency(mvarOAcno, "", OAcnoName, "")
            If mvarOContraAcno > 0 Then myac.GetAcAlpha_Name_Currency(mvarOContraAcno, "", OContraAcnoName, "")
            If mvarRAcno > 0 Then myac.GetAcAlpha_Name_Currency(mvarRAcno, "", RAcnoName, "")
            If mvarRContraAcno > 0 Then myac.GetAcAlpha_Name_Currency(mvarRContraAcno, "", RContraAcnoName, "")
            myac = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillOtherProperties", g_modName)
        End Try
    End Function
End Class
