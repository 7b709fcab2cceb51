' Holds one write-off ledger entry in fields that mirror the first row of a DataTable, which is
' loaded and saved through dTrnWrittenOff, and authorises such entries against the account, the
' loan and the general ledger. GetRecord fills rsMain and then the fields through FillProperties,
' and InsertUpdateRecord writes the fields back through FillRs before handing the table to the
' data layer. Pass, PassWaive, PassSilentReversal and PassSilentUpdation each reload the entry by
' Auto, TrnDate and BranchCode and refuse it when Authorised is already 1. They then load the
' account, post any vouchers through one reused bDailyTransactions object and adjust loan details
' and the account master. When they complete, they set Authorised to 1 and save with Update;
' Reject only sets Authorised and Status. That final save depends on the GetRecord call at the
' start having left a row in rsMain.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSSqlConn
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class bTrnWrittenOff
    Inherits BusinessCommon
    'local variable(s) to hold property value(s)
    Private Const g_modName As String = "bTrnWrittenOff"


    ''' <summary>
    ''' State of one entry, mirrored onto the first row of rsMain. Entries are looked up by Auto,
    ''' TrnDate and BranchCode.
    ''' </summary>
    Private mvarAuto As Integer 'local copy
    ''' <summary>
    ''' Part of the lookup key together with Auto and BranchCode. FillRs writes it as it stands, so
    ''' unlike fromdate and todate, a Date.MinValue here is not turned into DBNull.
    ''' </summary>
    Private mvarTrnDate As Date 'local copy
    Private mvarBranchCode As Integer 'local copy
    ''' <summary>
    ''' Account number held as a Double. Calls into dTrnWrittenOff convert it with CLng. Zero is
    ''' written as DBNull and read back as 0.
    ''' </summary>
    Private mvarAcNo As Double 'local copy
    ''' <summary>
    ''' Written-off amount. Pass posts the write-off pair only when it is above 0, and subtracts it
    ''' when re-planning the loan principal. It is stored as it stands, so 0 stays 0.
    ''' </summary>
    Private mvarAmount As Decimal 'local copy
    ''' <summary>
    ''' Taken off DueCharges on the loan by Pass and PassWaive. It is stored as it stands, 0
    ''' included.
    ''' </summary>
    Private mvarCharges As Decimal
    ''' <summary>
    ''' Moved from DueInterest into DueSilentInterest on the loan by Pass and PassWaive. Zero is
    ''' stored as DBNull.
    ''' </summary>
    Private mvarInterest As Decimal
    Private mvarPrinciple As Decimal
    Private mvarParticulars As String 'local copy
    Private mvarMemoDetails As String 'local copy
    ''' <summary>
    ''' ScrollID and TDBatchNumber are saved as they stand, 0 included. No method in this class
    ''' reads them beyond the load and save.
    ''' </summary>
    Private mvarScrollID As Integer
    Private mvarTDBatchNumber As Integer
    Private mvarVoucherType As Short
    Private mvarVoucherTakenFrom As Short
    ''' <summary>
    ''' Operator of the entry. PassSilentReversal passes it on to MarkLoanIntReversal_forRecvPay,
    ''' while the voucher legs elsewhere take the Supervisor argument instead.
    ''' </summary>
    Private mvarOperator As Integer
    ''' <summary>
    ''' Inside the authorising methods, the parameter named Supervisor hides this property. Voucher
    ''' operator fields therefore come from the argument, and this value is saved back exactly as it
    ''' was loaded.
    ''' </summary>
    Private mvarSupervisor As Integer
    Private mvarRefDailyAutoNo As Integer
    ''' <summary>
    ''' Reject sets this to 9; no other method in this class changes it.
    ''' </summary>
    Private mvarStatus As Short
    Private mvarCurrencyCode As String
    Private mvarCurrencyAmount As Decimal
    Private mvarCurrencyRate As Decimal
    ''' <summary>
    ''' A value of 1 closes the entry. Every authorising method in this class returns False for such
    ''' an entry, and each sets it to 1 before its final save.
    ''' </summary>
    Private mvarAuthorised As Short


    ''' <summary>
    ''' Starts empty and is only ever set on failure paths. After a successful call it may still
    ''' hold text from an earlier failed call on the same object.
    ''' </summary>
    Private mvarErrorStr As String = String.Empty
    ''' <summary>
    ''' New instalment amount, used by Pass when re-planning a loan for any bank nature other than
    ''' 11. It is stored as it stands, 0 included.
    ''' </summary>
    Private mvarNewInstAmt As Decimal
    ''' <summary>
    ''' New instalment count, used by Pass. It also fixes the maturity date at InstFrequency times
    ''' this count, in days after the first instalment date. Zero is stored as DBNull.
    ''' </summary>
    Private mvarNewNoOfInstalment As Integer
    ''' <summary>
    ''' Ind7 interest adjustment. Pass and PassSilentReversal subtract it from InterestInd7 and
    ''' PassSilentUpdation adds it. PassWaive splits it against InterestInd7 before posting.
    ''' </summary>
    Private mvarInt7Charges As Decimal
    ''' <summary>
    ''' Subtracted from InsuranceChg on the account master. Pass subtracts without a floor, while
    ''' PassWaive floors the result at zero.
    ''' </summary>
    Private mvarInsurance As Decimal
    Private mvarEntryType As eEntryType
    ''' <summary>
    ''' Key passed to MarkWrittenOffRejected when a write-back is approved. Zero is stored as
    ''' DBNull.
    ''' </summary>
    Private mvarWriteOffAuto As Decimal
    ''' <summary>
    ''' Stored as it stands, so 0 is saved as 0 rather than as DBNull.
    ''' </summary>
    Private mvarWriteoffby As Short
    ''' <summary>
    ''' fromdate and todate are written as DBNull when they hold Date.MinValue, and are read back as
    ''' Date.MinValue.
    ''' </summary>
    Private mvarfromdate As Date
    Private mvartodate As Date
    ''' <summary>
    ''' Used only by PassWaive, which splits it against UnrecoverCharg and then takes it off that
    ''' balance.
    ''' </summary>
    Private mvarSilentCharges As Decimal
    ''' <summary>
    ''' Used only by PassWaive, which splits it against PenalInterestInd7 and then takes it off that
    ''' balance.
    ''' </summary>
    Private mvarint7Penal As Decimal
    ''' <summary>
    ''' Table whose Rows(0) is the entry; FillProperties and FillRs touch no other row. It stays
    ''' Nothing until GetRecord runs or an Insert first builds it.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Stored in the EntryType column. A value of 0 is written as DBNull and read back as 0, so an
    ''' entry with no type round-trips as 0. Pass and PassWaive only test for WrittenBackEntry.
    ''' </summary>
    Public Enum eEntryType
        WrittenOffEntry = 1
        WrittenBackEntry = 2
        SilentAddition = 3
    End Enum

    ''' <summary>
    ''' Set by FillProperties after a load and after a successful save. Assigning it does not change
    ''' the key FillRs saves, because the Auto column is written only for new rows.
    ''' </summary>
    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property TrnDate() As Date
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Date)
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

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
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

    Public Property Charges() As Decimal
        Get
            Charges = mvarCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarCharges = Value
        End Set
    End Property

    Public Property Interest() As Decimal
        Get
            Interest = mvarInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarInterest = Value
        End Set
    End Property

    Public Property Principle() As Decimal
        Get
            Principle = mvarPrinciple
        End Get
        Set(ByVal Value As Decimal)
            mvarPrinciple = Value
        End Set
    End Property


    Public Property MemoDetails() As String
        Get
            MemoDetails = mvarMemoDetails
        End Get
        Set(ByVal Value As String)
            mvarMemoDetails = Value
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

    Public Property ScrollID() As Integer
        Get
            ScrollID = mvarScrollID
        End Get
        Set(ByVal Value As Integer)
            mvarScrollID = Value
        End Set
    End Property

    Public Property TDBatchNumber() As Integer
        Get
            TDBatchNumber = mvarTDBatchNumber
        End Get
        Set(ByVal Value As Integer)
            mvarTDBatchNumber = Value
        End Set
    End Property


    ''' <summary>
    ''' VoucherType and VoucherTakenFrom describe the entry itself. The vouchers posted by the
    ''' authorising methods set their own values for these fields.
    ''' </summary>
    Public Property VoucherType() As Short
        Get
            VoucherType = mvarVoucherType
        End Get
        Set(ByVal Value As Short)
            mvarVoucherType = Value
        End Set
    End Property

    Public Property VoucherTakenFrom() As Short
        Get
            VoucherTakenFrom = mvarVoucherTakenFrom
        End Get
        Set(ByVal Value As Short)
            mvarVoucherTakenFrom = Value
        End Set
    End Property

    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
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

    ''' <summary>
    ''' Stored as it stands, 0 included. None of the authorising methods reads it.
    ''' </summary>
    Public Property RefDailyAutoNo() As Integer
        Get
            RefDailyAutoNo = mvarRefDailyAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarRefDailyAutoNo = Value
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

    ''' <summary>
    ''' Copied onto the write-off debit leg in Pass, and the credit leg keeps it. An empty value is
    ''' saved as DBNull.
    ''' </summary>
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property

    ''' <summary>
    ''' CurrencyAmount and CurrencyRate are saved as they stand, so 0 stays 0.
    ''' </summary>
    Public Property CurrencyAmount() As Decimal
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyAmount = Value
        End Set
    End Property


    Public Property NewInstAmt() As Decimal
        Get
            NewInstAmt = mvarNewInstAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarNewInstAmt = Value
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

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
        End Set
    End Property

    Public Property ErrorStr() As String
        Get
            ErrorStr = mvarErrorStr
        End Get
        Set(ByVal value As String)
            mvarErrorStr = value
        End Set
    End Property

    Public Property NewNoOfInstalment() As Integer
        Get
            NewNoOfInstalment = mvarNewNoOfInstalment
        End Get
        Set(ByVal value As Integer)
            mvarNewNoOfInstalment = value
        End Set
    End Property


    Public Property Int7Charges() As Decimal
        Get
            Int7Charges = mvarInt7Charges
        End Get
        Set(ByVal Value As Decimal)
            mvarInt7Charges = Value
        End Set
    End Property

    Public Property Insurance() As Decimal
        Get
            Insurance = mvarInsurance
        End Get
        Set(ByVal Value As Decimal)
            mvarInsurance = Value
        End Set
    End Property

    Public Property EntryType() As eEntryType
        Get
            EntryType = mvarEntryType
        End Get
        Set(ByVal value As eEntryType)
            mvarEntryType = value
        End Set
    End Property

    Public Property WriteOffAuto() As Decimal
        Get
            WriteOffAuto = mvarWriteOffAuto
        End Get
        Set(ByVal Value As Decimal)
            mvarWriteOffAuto = Value
        End Set
    End Property


    Public Property Writeoffby() As Short
        Get
            Writeoffby = mvarWriteoffby
        End Get
        Set(ByVal Value As Short)
            mvarWriteoffby = Value
        End Set
    End Property

    Public Property fromdate() As Date
        Get
            fromdate = mvarfromdate
        End Get
        Set(ByVal Value As Date)
            mvarfromdate = Value
        End Set
    End Property

    Public Property todate() As Date
        Get
            todate = mvartodate
        End Get
        Set(ByVal Value As Date)
            mvartodate = Value
        End Set
    End Property
    Public Property SilentCharges() As Decimal
        Get
            SilentCharges = mvarSilentCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarSilentCharges = Value
        End Set
    End Property
    Public Property int7Penal() As Decimal
        Get
            int7Penal = mvarint7Penal
        End Get
        Set(ByVal Value As Decimal)
            mvarint7Penal = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the first row of rsMain only, so at least one row is required. DBNull becomes 0, "" or
    ''' Date.MinValue, the same sentinels that FillRs turns back into DBNull for most columns.
    ''' </summary>
    Private Sub FillProperties()
        ' IIf is an ordinary function, so both branches are evaluated before the choice is made.
        ' The column value is therefore read even when it is DBNull, and only the chosen result
        ' reaches the conversion.
        With rsMain
            ' Callers reach this point only with a row present: GetRecord checks the row count
            ' first, and InsertUpdateRecord calls it after FillRs has written Rows(0).
            AutoNo = CInt(IIf(IsDBNull(.Rows(0).Item("Auto")) = True, 0, .Rows(0).Item("Auto")))
            ' Date.MinValue stands for a missing date here, as it does for fromdate and todate.
            ' FillRs turns it back into DBNull only for those two columns.
            TrnDate = CDate(IIf(IsDBNull(.Rows(0).Item("TrnDate")) = True, Date.MinValue, .Rows(0).Item("TrnDate")))

            BranchCode = CInt(IIf(IsDBNull(.Rows(0).Item("BranchCode")) = True, 0, .Rows(0).Item("BranchCode")))
            AcNo = CDbl(IIf(IsDBNull(.Rows(0).Item("Acno")) = True, 0, .Rows(0).Item("Acno")))

            Amount = CDec(IIf(IsDBNull(.Rows(0).Item("Amount")) = True, 0, .Rows(0).Item("Amount")))

            Charges = CDec(IIf(IsDBNull(.Rows(0).Item("Charges")) = True, 0, .Rows(0).Item("Charges")))
            Interest = CDec(IIf(IsDBNull(.Rows(0).Item("Interest")) = True, 0, .Rows(0).Item("Interest")))
            Principle = CDec(IIf(IsDBNull(.Rows(0).Item("Principle")) = True, 0, .Rows(0).Item("Principle")))

            Particulars = CStr(IIf(IsDBNull(.Rows(0).Item("Particulars")) = True, "", .Rows(0).Item("Particulars")))

            ScrollID = CInt(IIf(IsDBNull(.Rows(0).Item("ScrollID")) = True, 0, .Rows(0).Item("ScrollID")))
            TDBatchNumber = CInt(IIf(IsDBNull(.Rows(0).Item("TDBatchNumber")) = True, 0, .Rows(0).Item("TDBatchNumber")))

            MemoDetails = CStr(IIf(IsDBNull(.Rows(0).Item("MemoDetails")) = True, "", .Rows(0).Item("MemoDetails")))

            ' NewInstAmt, CurrencyCode, CurrencyAmount, CurrencyRate, EntryType and WriteOffAuto
            ' are set through their fields rather than their properties. Those properties add no
            ' logic, so the result is the same.
            mvarNewInstAmt = CDec(IIf(IsDBNull(.Rows(0).Item("NewInstAmt")) = True, 0, .Rows(0).Item("NewInstAmt")))

            VoucherType = CShort(IIf(IsDBNull(.Rows(0).Item("VoucherType")) = True, 0, .Rows(0).Item("VoucherType")))
            VoucherTakenFrom = CShort(IIf(IsDBNull(.Rows(0).Item("VoucherTakenFrom")) = True, 0, .Rows(0).Item("VoucherTakenFrom")))
            OperatorID = CInt(IIf(IsDBNull(.Rows(0).Item("Operator")) = True, 0, .Rows(0).Item("Operator")))
            Supervisor = CInt(IIf(IsDBNull(.Rows(0).Item("Supervisor")) = True, 0, .Rows(0).Item("Supervisor")))
            RefDailyAutoNo = CInt(IIf(IsDBNull(.Rows(0).Item("RefDailyAutoNo")) = True, 0, .Rows(0).Item("RefDailyAutoNo")))

            mvarCurrencyCode = CStr(IIf(IsDBNull(.Rows(0).Item("CurrencyCode")) = True, "", .Rows(0).Item("CurrencyCode")))
            mvarCurrencyAmount = CDec(IIf(IsDBNull(.Rows(0).Item("CurrencyAmount")) = True, 0, .Rows(0).Item("CurrencyAmount")))
            mvarCurrencyRate = CDec(IIf(IsDBNull(.Rows(0).Item("CurrencyRate")) = True, 0, .Rows(0).Item("CurrencyRate")))
            Status = CShort(IIf(IsDBNull(.Rows(0).Item("Status")) = True, 0, .Rows(0).Item("Status")))
            Authorised = CShort(IIf(IsDBNull(.Rows(0).Item("Authorised")) = True, 0, .Rows(0).Item("Authorised")))
            NewNoOfInstalment = CInt(IIf(IsDBNull(.Rows(0).Item("NewNoOfInstalment")) = True, 0, .Rows(0).Item("NewNoOfInstalment")))
            Int7Charges = CDec(IIf(IsDBNull(.Rows(0).Item("Int7Charges")) = True, 0, .Rows(0).Item("Int7Charges")))
            Insurance = CDec(IIf(IsDBNull(.Rows(0).Item("Insurance")) = True, 0, .Rows(0).Item("Insurance")))

            ' Option Strict Off lets the Integer from CInt convert implicitly to eEntryType.
            mvarEntryType = CInt(IIf(IsDBNull(.Rows(0).Item("EntryType")) = True, 0, .Rows(0).Item("EntryType")))
            mvarWriteOffAuto = CDec(IIf(IsDBNull(.Rows(0).Item("WriteOffAuto")) = True, 0, .Rows(0).Item("WriteOffAuto")))
            Writeoffby = CShort(IIf(IsDBNull(.Rows(0).Item("Writeoffby")) = True, 0, .Rows(0).Item("Writeoffby")))
            fromdate = CDate(IIf(IsDBNull(.Rows(0).Item("fromdate")) = True, Date.MinValue, .Rows(0).Item("fromdate")))
            todate = CDate(IIf(IsDBNull(.Rows(0).Item("todate")) = True, Date.MinValue, .Rows(0).Item("todate")))
            SilentCharges = CDec(IIf(IsDBNull(.Rows(0).Item("SilentCharges")) = True, 0, .Rows(0).Item("SilentCharges")))
            int7Penal = CDec(IIf(IsDBNull(.Rows(0).Item("int7Penal")) = True, 0, .Rows(0).Item("int7Penal")))
        End With
    End Sub

    ''' <summary>
    ''' Writes the properties into the first row. Zero, an empty string and Date.MinValue become
    ''' DBNull for the optional columns. Amount, Charges, ScrollID, TDBatchNumber, VoucherType,
    ''' VoucherTakenFrom, RefDailyAutoNo, NewInstAmt, Status, CurrencyAmount, CurrencyRate,
    ''' Authorised and Writeoffby are stored as they stand, so zero stays zero.
    ''' </summary>
    Private Sub FillRs()
        ' The data-layer object is created on every call, but it is used only to draw a new Auto
        ' for a row that is still Added.
        Dim objFreeAuto As New dTrnWrittenOff
        With rsMain
            ' Only a row still in the Added state gets a new Auto, so an update keeps the key it
            ' was loaded with. On insert the value comes from GetNextAutoID.
            If .Rows(0).RowState = DataRowState.Added Then .Rows(0).Item("Auto") = objFreeAuto.GetNextAutoID
            .Rows(0).Item("TrnDate") = TrnDate
            .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
            .Rows(0).Item("Acno") = IIf(AcNo = 0, System.DBNull.Value, AcNo)
            .Rows(0).Item("Amount") = mvarAmount

            ' Particulars, MemoDetails and CurrencyCode are compared with an empty string. In VB a
            ' Nothing string also equals "", so a Nothing value is saved as DBNull too.
            .Rows(0).Item("Particulars") = IIf(Particulars = "", System.DBNull.Value, Particulars)

            .Rows(0).Item("ScrollID") = mvarScrollID
            .Rows(0).Item("TDBatchNumber") = mvarTDBatchNumber

            .Rows(0).Item("VoucherType") = mvarVoucherType
            .Rows(0).Item("VoucherTakenFrom") = mvarVoucherTakenFrom
            .Rows(0).Item("Charges") = mvarCharges
            .Rows(0).Item("Interest") = IIf(mvarInterest = 0, System.DBNull.Value, mvarInterest)
            .Rows(0).Item("Principle") = IIf(mvarPrinciple = 0, System.DBNull.Value, mvarPrinciple)


            .Rows(0).Item("MemoDetails") = IIf(mvarMemoDetails = "", System.DBNull.Value, mvarMemoDetails)
            .Rows(0).Item("Operator") = IIf(OperatorID = 0, System.DBNull.Value, OperatorID)

            .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
            .Rows(0).Item("RefDailyAutoNo") = mvarRefDailyAutoNo
            .Rows(0).Item("NewInstAmt") = mvarNewInstAmt
            .Rows(0).Item("Status") = mvarStatus

            .Rows(0).Item("CurrencyAmount") = mvarCurrencyAmount
            .Rows(0).Item("CurrencyCode") = IIf(mvarCurrencyCode = "", System.DBNull.Value, mvarCurrencyCode)
            .Rows(0).Item("CurrencyRate") = mvarCurrencyRate
            .Rows(0).Item("Authorised") = Authorised
            .Rows(0).Item("NewNoOfInstalment") = IIf(NewNoOfInstalment = 0, System.DBNull.Value, NewNoOfInstalment)
            .Rows(0).Item("Int7Charges") = IIf(mvarInt7Charges = 0, System.DBNull.Value, mvarInt7Charges)
            .Rows(0).Item("Insurance") = IIf(mvarInsurance = 0, System.DBNull.Value, mvarInsurance)

            ' Comparing mvarEntryType with 0 tests for a value outside the three named members.
            ' Only an unset entry type is therefore saved as DBNull.
            .Rows(0).Item("EntryType") = IIf(mvarEntryType = 0, System.DBNull.Value, mvarEntryType)
            .Rows(0).Item("WriteOffAuto") = IIf(mvarWriteOffAuto = 0, System.DBNull.Value, mvarWriteOffAuto)
            .Rows(0).Item("Writeoffby") = Writeoffby
            .Rows(0).Item("fromdate") = IIf(fromdate = Date.MinValue, System.DBNull.Value, fromdate)
            .Rows(0).Item("todate") = IIf(todate = Date.MinValue, System.DBNull.Value, todate)
            .Rows(0).Item("SilentCharges") = IIf(mvarSilentCharges = 0, System.DBNull.Value, mvarSilentCharges)
            .Rows(0).Item("int7Penal") = IIf(mvarint7Penal = 0, System.DBNull.Value, mvarint7Penal)
        End With
    End Sub

    ''' <summary>
    ''' Returns False when no row matches the key, and the properties are then left unchanged.
    ''' rsMain is replaced by the data layer's result either way.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer) As Boolean
        Try
            Dim objTrn As New dTrnWrittenOff
            rsMain = objTrn.GetRecord(pAuto, pTrnDate, pBranchCode)
            ' Only a non-empty result copies the row into the fields. On the empty path the
            ' function keeps its default return value of False.
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
            objTrn = Nothing
        Catch ex As Exception
            ' Any failure, whether from the data layer or from FillProperties, is rethrown wrapped
            ' with this method's name rather than returned as False.
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current property values and returns the data layer's result. Insert adds a new row
    ''' to a freshly built table, while Update overwrites the row left by the last GetRecord. Every
    ''' authorising method in this class finishes with an Update call.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim objFreeTrn As New dTrnWrittenOff

            ' A fresh table is built for inserts, or when nothing has been loaded yet. GetRecord
            ' with Auto 0 replaces rsMain with the data layer's result, and the new row takes its
            ' columns. For UpdateData the table must already hold a row from an earlier GetRecord,
            ' because FillRs writes to Rows(0).
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Relies on Auto 0 matching no stored entry. If a row came back, FillProperties
                ' would overwrite the caller's values before FillRs copies them, and the new row
                ' would not be Rows(0).
                GetRecord(0, mvarTrnDate, mvarBranchCode)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' NewRow takes the columns of the table the data layer returned. Rows.Add marks
                ' the row as Added, which is what makes FillRs assign a fresh Auto.
                Dim mRow As DataRow = rsMain.NewRow
                rsMain.Rows.Add(mRow)
            End If

            FillRs()
            InsertUpdateRecord = objFreeTrn.InsertUpdateRecord(rsMain)
            objFreeTrn = Nothing
            ' Properties are reloaded from the saved row, so they hold exactly what FillRs wrote,
            ' including the Auto it assigned.
            If InsertUpdateRecord = True Then FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the filters straight to dTrnWrittenOff and returns its table. The defaults 0, 0 and
    ''' False are forwarded as they are, and what they select is decided in the data layer.
    ''' </summary>
    Public Function GetListForAutho(Optional ByVal pBranchCode As Integer = 0, Optional ByVal pSpr As Integer = 0, Optional ByVal pIsForSilentAdd As Boolean = False) As DataTable
        Try
            Dim objTrnWrittenOff As New dTrnWrittenOff
            GetListForAutho = objTrnWrittenOff.GetListForAutho(pBranchCode, pSpr, pIsForSilentAdd)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAutho", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Forwards the account number and date to dTrnWrittenOff and returns its table unchanged.
    ''' Exceptions are rethrown wrapped with this method's name.
    ''' </summary>
    Public Function GetListForWrittenBack(ByVal dblAcno As Double, ByVal TrnDate As Date) As DataTable
        Try
            Dim objTrnWrittenOff As New dTrnWrittenOff
            GetListForWrittenBack = objTrnWrittenOff.GetListForWrittenBack(dblAcno, TrnDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForWrittenBack", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Approves a write-off or write-back entry. It validates the entry, applies Ind7 interest when
    ''' due, re-plans loan details and the schedule for loan accounts, lowers Ind7 interest and
    ''' insurance on the account master, posts the write-off pair and marks the entry authorised.
    ''' Any failed voucher returns False, with ErrorStr copied from the voucher object.
    ''' </summary>
    Public Function Pass(ByVal pAuto As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal Supervisor As Integer, ByVal AuthoNode As Integer) As Boolean

        ' Locals for the re-planned schedule. They stay 0 when the bank nature is 11, in which
        ' case the existing loan figures are used instead.
        Dim L_NewInstAmt As Decimal
        Dim L_NoOfInst As Integer
        Dim L_Principle As Decimal
        Dim objAct As bAccounts
        Dim objAcType As bAccountType
        Dim objLoan As bLoanDetails
        Dim objLoanhistory As dTrnWrittenOff
        Dim IsPassed As Boolean = False
        Dim objDalyTran As bDailyTransactions
        Dim ErrStr As String = String.Empty


        Try
            ' The entry is reloaded from the store rather than taken from the current fields, so
            ' callers need to supply only the key. This also fills rsMain for the final Update.
            If GetRecord(pAuto, pTrnDate, pBranchCode) = False Then
                Me.ErrorStr = "Record not found for authorisation"
                Return False
            End If

            ' Authorised = 1 is the only guard against passing an entry twice. Reject sets it as
            ' well, so a rejected entry can never be passed afterwards.
            If Me.Authorised = 1 Then
                Me.ErrorStr = "Record is already authorised"
                Return False
            End If

            objAct = New bAccounts
            ' On failure the account object's ErrorStr is passed up before anything is posted.
            If objAct.GetRecord(Me.AcNo, Nothing, 0, 0, True, True) = False Then
                Me.ErrorStr = objAct.ErrorStr
                objAct = Nothing
                Return False
            End If

            objAcType = New bAccountType
            ' The account type is keyed by both type code and currency, and it supplies every GL
            ' number posted below.
            objAcType.GetRecord(objAct.AccountType.Code, objAct.CurrencyCode)

            ' The write-off GL is checked before any voucher is posted, so a missing setup fails
            ' with nothing written.
            If objAcType.WrittenOfGLAcno <= 0 Then
                Me.ErrorStr = "WrittenOf GL Account Not Set For This Account Type."
                objAct = Nothing
                objAcType = Nothing
                Return False
            End If

            ' Vouchers are dated on the branch working date, not on the entry's TrnDate.
            Dim WorkingDate As Object = FetchWorkingDate(Me.BranchCode)
            objDalyTran = New bDailyTransactions

            ' Ind7 interest is applied only when InterestIndDr is 2 and InterestInd7 is positive.
            ' This posts three legs, each for InterestInd7: a debit reversal on the account, a
            ' credit to InterestReceivedAccount, then a transfer credit back on the account.
            If objAct.AccountMaster.InterestIndDr = 2 AndAlso objAct.AccountMaster.InterestInd7 > 0 Then
                With objDalyTran
                    .AcNo = objAct.AcNo
                    .AcType = objAct.AcType
                    .Amount = objAct.AccountMaster.InterestInd7
                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Debit
                    .VoucherType = VoucherTypesEnum.ReverseEntry
                    .TrnType = 21
                    ' VoucherTakenFrom marks every voucher posted by this class as coming from the
                    ' TrnWrittenOff module.
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff

                    .AuthorisationNode = AuthoNode
                    ' Authorisation and entry times are both Date.Now, and both nodes are
                    ' AuthoNode. Each voucher is therefore recorded as entered and approved in one
                    ' step under the Supervisor argument.
                    .AuthorisationTime = Date.Now
                    .EntryNode = AuthoNode
                    .EntryTime = Date.Now
                    .OperatorID = Supervisor
                    .Supervisor = Supervisor

                    .Particulars = "Ind 7 interest application"

                    ' WorkingDate is the Object returned by FetchWorkingDate and is assigned
                    ' without conversion. ValueDate then copies the TrnDate just set.
                    .TrnDate = WorkingDate
                    .ValueDate = .TrnDate
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    ' A failed leg returns False at once. Legs already inserted stay posted, and
                    ' the entry stays unauthorised because the final save is never reached.
                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If

                    ' The second leg re-sets Amount but takes TrnDate, ValueDate and the
                    ' authorisation, entry and operator fields from the first leg, because the
                    ' same object is reused.
                    .AcNo = objAcType.InterestReceivedAccount
                    ' For a GL leg, the AcType comes from Me(...), this class's default member,
                    ' given the GL number.
                    .AcType = Me(objAcType.InterestReceivedAccount)
                    .Amount = objAct.AccountMaster.InterestInd7
                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Credit
                    .VoucherType = VoucherTypesEnum.ReverseEntry
                    .TrnType = 21
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff
                    .Particulars = "Ind 7 interest A/c No - " & Me.AcNo
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If

                    ' The third leg resets every field it relies on, including the times and
                    ' operator, rather than depending on values carried over.
                    .AcNo = objAct.AcNo
                    .AcType = objAct.AcType
                    .Amount = objAct.AccountMaster.InterestInd7
                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Credit
                    .VoucherType = VoucherTypesEnum.TransferCredit
                    .TrnType = 26
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff

                    .AuthorisationNode = AuthoNode
                    .AuthorisationTime = Date.Now
                    .EntryNode = AuthoNode
                    .EntryTime = Date.Now
                    .OperatorID = Supervisor
                    .Supervisor = Supervisor

                    .Particulars = "Ind 7 interest"

                    .TrnDate = WorkingDate
                    .ValueDate = .TrnDate
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If

                    ' Runs only after all three Ind7 legs have succeeded, with the account number
                    ' converted to Long.
                    objLoanhistory = New dTrnWrittenOff
                    objLoanhistory.UpdateInd7ForWrittenOff(CLng(Me.AcNo))
                End With
            End If

            ' The loan block runs only for loan accounts. Other accounts go straight to the
            ' account master update.
            If objAct.BaseType = CtlModuleTypeEnum.LoanS Then
                objLoan = New bLoanDetails
                ' objLoan keeps the stored loan figures. They supply the frequency, pattern and
                ' dues for the record inserted below, and for nature 11 they supply the whole
                ' schedule as well.
                objLoan.GetRecord(Me.AcNo)

                ' For any bank nature other than 11, the loan is re-planned from the write-off:
                ' new principal, new instalment count and first instalment on the working date.
                ' This is validated before the loan record is touched. With nature 11 the existing
                ' schedule fields are copied across unchanged.
                If GetBankNature() <> 11 Then
                    L_NoOfInst = NewNoOfInstalment
                    L_NewInstAmt = NewInstAmt
                    ' Principal left after the write-off is the absolute gap between clear balance
                    ' and Ind7 interest, less Amount, rounded to 2 places. It uses the account
                    ' figures loaded at the top of this method. Example: clear balance -10,500.00
                    ' and InterestInd7 500.00 give |-11,000.00| = 11,000.00; less Amount 3,000.00
                    ' leaves 8,000.00.
                    L_Principle = Math.Abs(objAct.AccountMaster.ClearBalance - objAct.AccountMaster.InterestInd7) - Amount
                    L_Principle = Math.Round(L_Principle, 2)

                    With objAct.LoanDetails
                        .Principle = L_Principle
                        .NumberOfInst = L_NoOfInst
                        .FirstInstDate = WorkingDate
                    End With

                    If objAct.IsValidLoanDetails(0, False) = False Then
                        Me.ErrorStr = objAct.ErrorStr
                        objAct = Nothing
                        Return False
                    End If
                End If

                objLoanhistory = New dTrnWrittenOff
                ' Runs for both bank natures, after any validation and before the fresh loan
                ' record is inserted, and is dated on the working date.
                objLoanhistory.TransferToLoanOverDueHistoryWrittenOff(CDate(WorkingDate), CLng(Me.AcNo), ErrStr)

                ' LoanDetails is replaced by a fresh object, so only the fields set in this block
                ' reach the Insert. The values used for validation above are therefore set again
                ' here.
                objAct.LoanDetails = New bLoanDetails
                With objAct.LoanDetails
                    .Acno = Me.AcNo
                    .BranchCode = Me.BranchCode
                    If GetBankNature() <> 11 Then
                        .Principle = L_Principle
                        .NumberOfInst = L_NoOfInst
                        .InstalmentAmount = L_NewInstAmt
                        .FirstInstDate = WorkingDate
                        ' NextInstDate is one InstFrequency, in days, after the working date.
                        ' Maturity is InstFrequency times the instalment count, in days after
                        ' FirstInstDate. Example: a working date of 1 March, InstFrequency 30 and
                        ' 12 instalments give a NextInstDate of 31 March and a maturity 360 days
                        ' after 1 March.
                        .NextInstDate = CDate(WorkingDate).AddDays(objLoan.InstFrequency)
                        .LoanMaturityDate = DateAdd(DateInterval.Day, objLoan.InstFrequency * .NumberOfInst, CDate(.FirstInstDate))
                    Else
                        .Principle = objLoan.Principle
                        .NumberOfInst = objLoan.NumberOfInst
                        .InstalmentAmount = objLoan.InstalmentAmount
                        .FirstInstDate = objLoan.FirstInstDate
                        .NextInstDate = objLoan.NextInstDate
                        .LoanMaturityDate = objLoan.LoanMaturityDate
                    End If
                    .InstallmentType = objLoan.InstallmentType
                    .InstFrequency = objLoan.InstFrequency
                    .LastDisbDate = objLoan.LastDisbDate
                    .LoanRepPattern = objLoan.LoanRepPattern
                    ' Dues are worked from the stored loan, not from the validated copy. Example:
                    ' DueCharges 500 with Charges 150 leaves 350, and DueInterest 900 with
                    ' Interest 300 leaves 600 while DueSilentInterest grows by 300.
                    .DueCharges = objLoan.DueCharges - Charges
                    .DueInterest = objLoan.DueInterest - Interest
                    .DueSilentInterest = objLoan.DueSilentInterest + Interest
                    ' The fresh loan record is saved in Insert mode, not Update.
                    .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If GetBankNature() <> 11 Then
                        ' Schedule history is saved before GenerateNewSchd runs. Swapping the two
                        ' would save history only after the schedule has been regenerated.
                        objLoanhistory.SaveLoanRepaySchHistory(CLng(Me.AcNo))
                        ' Called on the same fresh LoanDetails object after its Insert, and only
                        ' for natures other than 11, so nature 11 keeps the schedule it already
                        ' has.
                        .GenerateNewSchd(Me.AcNo, 1, Supervisor, False, Date.MinValue, 0, False, 0)
                    End If
                End With
            End If

            With objAct.AccountMaster
                ' The account master is reloaded before subtracting, so the update starts from the
                ' stored record and not from the copy read at the top of this method.
                objAct.AccountMaster.GetRecord(objAct.AcNo, True)
                ' Int7Charges and Insurance are subtracted with no floor, so a larger charge
                ' leaves a negative balance. Example: InterestInd7 400 with Int7Charges 150 leaves
                ' 250.
                .InterestInd7 = .InterestInd7 - Me.Int7Charges
                .InsuranceChg = .InsuranceChg - Me.Insurance
                .InsertUpdateRecord(DataUpdateEnum.Update)
            End With

            ' An entry with Amount 0 or less posts no write-off pair but is still marked
            ' authorised below.
            If Amount > 0 And objAcType.WrittenOfGLAcno > 0 Then

                ' The WrittenOfGLAcno test above repeats the guard at the top of the method, so
                ' only Amount decides whether the pair is posted. The debit leg goes to the
                ' write-off GL under the account type code.
                With objDalyTran
                    .AcNo = objAcType.WrittenOfGLAcno
                    .AcType = objAcType.Code
                    .Amount = Amount
                    .CurrencyCode = Me.CurrencyCode
                    .BranchCode = Me.BranchCode
                    ' Together with the credit leg below, which posts to the customer account,
                    ' this moves Amount off the account and onto the write-off GL.
                    .CrDr = TransactionNatureEnum.Debit
                    .VoucherType = VoucherTypesEnum.TransferCredit
                    .TrnType = 3
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff


                    .AuthorisationNode = AuthoNode
                    .AuthorisationTime = Date.Now
                    .EntryNode = AuthoNode
                    .EntryTime = Date.Now
                    .OperatorID = Supervisor
                    .Supervisor = Supervisor

                    .Particulars = "WrittenOff Amount Debit For A/c No - " & Me.AcNo

                    .TrnDate = WorkingDate
                    .ValueDate = .TrnDate
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)
                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If

                    ' The credit leg keeps Amount, TrnType 3, the dates, branch and operator
                    ' fields from the debit leg above. This is what makes both sides of the
                    ' write-off pair equal.
                    .CrDr = TransactionNatureEnum.Credit
                    .AcNo = objAct.AcNo
                    .AcType = objAct.AcType
                    .VoucherType = VoucherTypesEnum.TransferCredit
                    .Particulars = "WrittenOff Amount Credit"

                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)
                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If

                End With

            End If

            ' Set only in memory. It reaches the store through the final InsertUpdateRecord call.
            Me.Authorised = 1

            ' Approving a write-back passes WriteOffAuto to MarkWrittenOffRejected. A write-back
            ' whose WriteOffAuto is 0 touches no other entry.
            If (Me.mvarEntryType = eEntryType.WrittenBackEntry) And (Me.WriteOffAuto > 0) Then
                If objLoanhistory Is Nothing Then objLoanhistory = New dTrnWrittenOff
                objLoanhistory.MarkWrittenOffRejected(Me.WriteOffAuto)
            End If

            ' IsPassed comes from this save alone, because every voucher result has already been
            ' checked above.
            IsPassed = Me.InsertUpdateRecord(DataUpdateEnum.Update)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", g_modName)
        Finally
            ' Finally also runs after the early Return statements inside Try.
            If Not objAct Is Nothing Then
                objAct.Dispose()
            End If
            objAct = Nothing
            If Not objLoan Is Nothing Then
                objLoan.Dispose()
            End If
            objLoan = Nothing
            If Not objAcType Is Nothing Then
                objAcType.Dispose()
            End If
            objAcType = Nothing

            objLoanhistory = Nothing

        End Try

        ' Reached only when the Try block runs to its end, so the value is the result of the final
        ' save. Early Return statements bypass this line.
        Return IsPassed

    End Function

    ''' <summary>
    ''' Waives Ind7 interest, silent charges and Ind7 penal interest. Each is split into the part
    ''' held on the account and any excess. Interest then moves from due to silent due on the loan,
    ''' and the account master balances are lowered. Unlike Pass, it needs no write-off GL and posts
    ''' no write-off pair.
    ''' </summary>
    Public Function PassWaive(ByVal pAuto As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal Supervisor As Integer, ByVal AuthoNode As Integer) As Boolean

        ' Ends up holding the result of the entry's own save. A failed leg returns False directly
        ' instead.
        Dim IsPassed As Boolean = False
        Dim L_RealsingInterestPayable, L_RechargeInterestReceivable, L_ExtraRealsingInterestPayable, L_ExtraRechargeInterestReceivable, _
        L_SuspenseChargePayable, L_ChargeGLAcno, L_SuspenseInsurancePayable, L_InsuranceGLAcno, L_PenalSuspensePayable, L_PenalGLAcno, L_NPAGLAcno As Double
        Dim L_InterestWaivePayable, L_ExtraInterestWaivePayable, L_ChargeWaivePayable, L_ExtraChargeWaivePayable, L_PenalWaivePayable, L_ExtraPenalWaivePayable As Decimal
        Dim objDalyTran As bDailyTransactions
        Dim objAct As bAccounts
        Dim objAcType As bAccountType
        Dim objLoan As bLoanDetails
        Dim objLoanhistory As dTrnWrittenOff
        Dim ErrStr As String = String.Empty


        Try
            If GetRecord(pAuto, pTrnDate, pBranchCode) = False Then
                Me.ErrorStr = "Record not found for authorisation"
                Return False
            End If

            If Me.Authorised = 1 Then
                Me.ErrorStr = "Record is already authorised"
                Return False
            End If


            ' The guards match Pass: the entry must exist and be unauthorised, and the account
            ' must load, before any voucher is posted.
            objAct = New bAccounts
            If objAct.GetRecord(Me.AcNo, Nothing, 0, 0, True, True) = False Then
                Me.ErrorStr = objAct.ErrorStr
                objAct = Nothing
                Return False
            End If

            objAcType = New bAccountType
            objAcType.GetRecord(objAct.AccountType.Code, objAct.CurrencyCode)

            Dim WorkingDate As Object = FetchWorkingDate(Me.BranchCode)
            ' One voucher object is reused across every leg of all three waivers. The first leg of
            ' each group sets all the fields this method uses, so nothing carries from one group
            ' to the next except CurrencyCode, which this method never sets.
            objDalyTran = New bDailyTransactions

            ' GL numbers are copied into Double locals once. The leg each local feeds is decided
            ' by where it is assigned, not by its name.
            L_RealsingInterestPayable = objAcType.InterestPayableAccount
            L_RechargeInterestReceivable = objAcType.InterestReceivableGLAcno

            L_PenalSuspensePayable = objAcType.PenalIntPayableAccount
            L_PenalGLAcno = objAcType.PenalIntReceivableGLAcno

            ' InterestReceivedAccount serves as the second leg of both the interest excess and the
            ' penal excess.
            L_ExtraRechargeInterestReceivable = objAcType.InterestReceivedAccount
            L_ChargeGLAcno = objAcType.ChargesReceivableAcno
            L_SuspenseChargePayable = objAcType.ChargesPayableAcno
            L_ExtraRealsingInterestPayable = objAcType.ChargeReceivedAccount

            L_NPAGLAcno = objAcType.NPAReceivable
            L_NPAGLAcno = objAcType.NPAPayable

            L_InsuranceGLAcno = objAcType.InsuranceChgReceivableAcno
            L_SuspenseInsurancePayable = objAcType.InsuranceChgPaybleAcno

            ' Not binds looser than = in VB, so this reads (Int7Charges <> 0) And (Int7Charges >
            ' InterestInd7). The part of the waiver covered by InterestInd7 goes through the
            ' payable/receivable reversal, and only the excess goes through the extra path.
            ' Example: Int7Charges 1,200 against InterestInd7 1,000 splits into 1,000 and 200.
            ' Int7Charges 800 gives 800 and 0.
            If Not Int7Charges = 0 And Int7Charges > objAct.AccountMaster.InterestInd7 Then
                L_InterestWaivePayable = objAct.AccountMaster.InterestInd7
                L_ExtraInterestWaivePayable = Int7Charges - objAct.AccountMaster.InterestInd7
            Else
                L_InterestWaivePayable = Int7Charges
                L_ExtraInterestWaivePayable = 0
            End If

            With objDalyTran


                ' A zero amount posts nothing, so each of the three waivers can be skipped
                ' independently of the others.
                If Not L_InterestWaivePayable = 0 Then


                    ' The first leg credits the customer account with the covered part. The next
                    ' two reverse that amount out of InterestPayableAccount (debit) and
                    ' InterestReceivableGLAcno (credit).
                    .AcNo = objAct.AcNo
                    .AcType = objAct.AcType
                    .Amount = L_InterestWaivePayable
                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Credit
                    .VoucherType = VoucherTypesEnum.TransferCredit
                    .TrnType = 26
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff

                    .AuthorisationNode = AuthoNode
                    .AuthorisationTime = Date.Now
                    .EntryNode = AuthoNode
                    .EntryTime = Date.Now
                    .OperatorID = Supervisor
                    .Supervisor = Supervisor

                    .Particulars = "Rescheduling waive extra Int"

                    .TrnDate = WorkingDate
                    .ValueDate = .TrnDate
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If


                    ' This leg and the next set no Amount, TrnDate, ValueDate, nodes or operator.
                    ' They reuse what the first leg left on the same bDailyTransactions object, so
                    ' all three legs carry L_InterestWaivePayable. Setting Amount in the first leg
                    ' has to stay ahead of them.
                    .AcNo = L_RealsingInterestPayable
                    .AcType = Me(L_RealsingInterestPayable)
                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Debit
                    .VoucherType = VoucherTypesEnum.ReverseEntry
                    .TrnType = 21
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff
                    .Particulars = "Interest Waive For A/c No - " & Me.AcNo
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If


                    .AcNo = L_RechargeInterestReceivable
                    .AcType = Me(L_RechargeInterestReceivable)

                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Credit
                    .VoucherType = VoucherTypesEnum.ReverseEntry
                    .TrnType = 21
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff
                    .Particulars = "Extra Interest Waive For A/c No - " & Me.AcNo
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If

                End If

                ' The excess posts only two legs: a TransferIn credit to the account and a debit
                ' to InterestReceivedAccount. There is no payable/receivable pair, because the
                ' excess is above what InterestInd7 holds.
                If Not L_ExtraInterestWaivePayable = 0 Then


                    ' The excess leg sets all of its own fields, including Amount, so it does not
                    ' depend on whether the covered part above was posted.
                    .AcNo = objAct.AcNo
                    .AcType = objAct.AcType
                    .Amount = L_ExtraInterestWaivePayable
                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Credit
                    .VoucherType = VoucherTypesEnum.TransferIn
                    .TrnType = 21
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff

                    .AuthorisationNode = AuthoNode
                    .AuthorisationTime = Date.Now
                    .EntryNode = AuthoNode
                    .EntryTime = Date.Now
                    .OperatorID = Supervisor
                    .Supervisor = Supervisor

                    .Particulars = "Rescheduling waive extra int"

                    .TrnDate = WorkingDate
                    .ValueDate = .TrnDate
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If

                    .AcNo = L_ExtraRechargeInterestReceivable
                    .AcType = Me(L_ExtraRechargeInterestReceivable)
                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Debit
                    .VoucherType = VoucherTypesEnum.ReverseEntry
                    .TrnType = 21
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff
                    .Particulars = "Interest Waive For A/c No - " & Me.AcNo
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If

                End If

            End With

            ' Silent charges are split the same way against UnrecoverCharg. The excess posts
            ' against ChargeReceivedAccount, which is held in L_ExtraRealsingInterestPayable.
            ' Example: SilentCharges 300 against UnrecoverCharg 250 gives 250 and 50.
            If Not SilentCharges = 0 And SilentCharges > objAct.AccountMaster.UnrecoverCharg Then
                L_ChargeWaivePayable = objAct.AccountMaster.UnrecoverCharg
                L_ExtraChargeWaivePayable = SilentCharges - objAct.AccountMaster.UnrecoverCharg
            Else
                L_ChargeWaivePayable = SilentCharges
                L_ExtraChargeWaivePayable = 0
            End If

            With objDalyTran

                ' Charges follow the interest pattern: a customer credit for the covered part,
                ' then a debit to ChargesPayableAcno and a credit to ChargesReceivableAcno. The
                ' second and third legs carry the first leg's Amount and dates.
                If Not L_ChargeWaivePayable = 0 Then


                    .AcNo = objAct.AcNo
                    .AcType = objAct.AcType
                    .Amount = L_ChargeWaivePayable
                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Credit
                    .VoucherType = VoucherTypesEnum.TransferCredit
                    .TrnType = 26
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff

                    .AuthorisationNode = AuthoNode
                    .AuthorisationTime = Date.Now
                    .EntryNode = AuthoNode
                    .EntryTime = Date.Now
                    .OperatorID = Supervisor
                    .Supervisor = Supervisor

                    .Particulars = "Rescheduling waive Charges"

                    .TrnDate = WorkingDate
                    .ValueDate = .TrnDate
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If


                    .AcNo = L_SuspenseChargePayable
                    .AcType = Me(L_SuspenseChargePayable)
                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Debit
                    .VoucherType = VoucherTypesEnum.ReverseEntry
                    .TrnType = 21
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff
                    .Particulars = "Charges Waive For A/c No - " & Me.AcNo
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If


                    .AcNo = L_ChargeGLAcno
                    .AcType = Me(L_ChargeGLAcno)

                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Credit
                    .VoucherType = VoucherTypesEnum.ReverseEntry
                    .TrnType = 21
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff
                    .Particulars = "Charges Waive For A/c No - " & Me.AcNo
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If

                End If

                ' Skipped when SilentCharges is within UnrecoverCharg. In that case only the
                ' covered part above is posted.
                If Not L_ExtraChargeWaivePayable = 0 Then


                    .AcNo = objAct.AcNo
                    .AcType = objAct.AcType
                    .Amount = L_ExtraChargeWaivePayable
                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Credit
                    .VoucherType = VoucherTypesEnum.TransferIn
                    .TrnType = 21
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff

                    .AuthorisationNode = AuthoNode
                    .AuthorisationTime = Date.Now
                    .EntryNode = AuthoNode
                    .EntryTime = Date.Now
                    .OperatorID = Supervisor
                    .Supervisor = Supervisor

                    .Particulars = "Rescheduling waive Charges"

                    .TrnDate = WorkingDate
                    .ValueDate = .TrnDate
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If

                    .AcNo = L_ExtraRealsingInterestPayable
                    .AcType = Me(L_ExtraRealsingInterestPayable)
                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Debit
                    .VoucherType = VoucherTypesEnum.ReverseEntry
                    .TrnType = 21
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff
                    .Particulars = "Interest Waive For A/c No - " & Me.AcNo
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If

                End If

            End With

            ' Penal interest is split the same way against PenalInterestInd7, and the excess posts
            ' against InterestReceivedAccount. Example: int7Penal 90 against PenalInterestInd7 60
            ' gives 60 and 30.
            If Not int7Penal = 0 And int7Penal > objAct.AccountMaster.PenalInterestInd7 Then
                L_PenalWaivePayable = objAct.AccountMaster.PenalInterestInd7
                L_ExtraPenalWaivePayable = int7Penal - objAct.AccountMaster.PenalInterestInd7
            Else
                L_PenalWaivePayable = int7Penal
                L_ExtraPenalWaivePayable = 0
            End If

            With objDalyTran

                ' Penal legs mirror the interest legs, reversing through PenalIntPayableAccount
                ' (debit) and PenalIntReceivableGLAcno (credit). Their Particulars reuse the
                ' interest wording.
                If Not L_PenalWaivePayable = 0 Then


                    .AcNo = objAct.AcNo
                    .AcType = objAct.AcType
                    .Amount = L_PenalWaivePayable
                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Credit
                    .VoucherType = VoucherTypesEnum.TransferCredit
                    .TrnType = 26
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff

                    .AuthorisationNode = AuthoNode
                    .AuthorisationTime = Date.Now
                    .EntryNode = AuthoNode
                    .EntryTime = Date.Now
                    .OperatorID = Supervisor
                    .Supervisor = Supervisor

                    .Particulars = "Rescheduling waive extra Int"

                    .TrnDate = WorkingDate
                    .ValueDate = .TrnDate
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If


                    .AcNo = L_PenalSuspensePayable
                    .AcType = Me(L_PenalSuspensePayable)
                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Debit
                    .VoucherType = VoucherTypesEnum.ReverseEntry
                    .TrnType = 21
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff
                    .Particulars = "Interest Waive For A/c No - " & Me.AcNo
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If

                    .AcNo = L_PenalGLAcno
                    .AcType = Me(L_PenalGLAcno)

                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Credit
                    .VoucherType = VoucherTypesEnum.ReverseEntry
                    .TrnType = 21
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff
                    .Particulars = "Extra Interest Waive For A/c No - " & Me.AcNo
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If

                End If

                ' The penal excess debits the same InterestReceivedAccount used for the interest
                ' excess, so both excesses land on one GL.
                If Not L_ExtraPenalWaivePayable = 0 Then


                    .AcNo = objAct.AcNo
                    .AcType = objAct.AcType
                    .Amount = L_ExtraPenalWaivePayable
                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Credit
                    .VoucherType = VoucherTypesEnum.TransferIn
                    .TrnType = 21
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff

                    .AuthorisationNode = AuthoNode
                    .AuthorisationTime = Date.Now
                    .EntryNode = AuthoNode
                    .EntryTime = Date.Now
                    .OperatorID = Supervisor
                    .Supervisor = Supervisor

                    .Particulars = "Rescheduling waive extra int"

                    .TrnDate = WorkingDate
                    .ValueDate = .TrnDate
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If

                    .AcNo = L_ExtraRechargeInterestReceivable
                    .AcType = Me(L_ExtraRechargeInterestReceivable)
                    .BranchCode = Me.BranchCode
                    .CrDr = TransactionNatureEnum.Debit
                    .VoucherType = VoucherTypesEnum.ReverseEntry
                    .TrnType = 21
                    .VoucherTakenFrom = ModuleTypesEnum.TrnWrittenOff
                    .Particulars = "Interest Waive For A/c No - " & Me.AcNo
                    .TrnProcessType = TransProcessEnum.RBI


                    IsPassed = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If Not IsPassed Then
                        Me.ErrorStr = .ErrorStr
                        Return False
                    End If

                End If

            End With

            ' Unlike Pass, no schedule is re-planned here; only the due figures move.
            If objAct.BaseType = CtlModuleTypeEnum.LoanS Then
                objLoan = New bLoanDetails
                objLoan.GetRecord(Me.AcNo)
                objLoanhistory = New dTrnWrittenOff

                objAct.LoanDetails = New bLoanDetails
                With objAct.LoanDetails
                    ' Loan due figures change only if the loan details record loads. Interest
                    ' moves from due to silent due by the same amount, and Charges lowers
                    ' DueCharges. Example: Interest 200 with DueInterest 1,000 and
                    ' DueSilentInterest 50 gives 800 and 250.
                    If .GetRecord(Me.AcNo) = True Then
                        .DueCharges = .DueCharges - Charges
                        .DueInterest = .DueInterest - Interest
                        .DueSilentInterest = .DueSilentInterest + Interest
                        ' Saved with Update, because the fresh object was filled by GetRecord.
                        ' Every stored field therefore goes back as loaded, apart from the three
                        ' changed dues.
                        .InsertUpdateRecord(DataUpdateEnum.Update)

                    End If

                End With


            End If


            With objAct.AccountMaster
                ' The account master is reloaded before adjusting, while the splits above used the
                ' copy read at the top. Each balance is floored at zero instead of going negative.
                ' Example: InterestInd7 1,000 less Int7Charges 1,200 ends at 0, not -200. Where a
                ' field equals the waived amount, the > tests fall to Else, which also gives 0.
                If .GetRecord(Me.AcNo, True) = True Then
                    If .InterestInd7 >= Me.Int7Charges Then
                        .InterestInd7 = .InterestInd7 - Me.Int7Charges
                    Else
                        .InterestInd7 = 0
                    End If

                    ' Insurance has no voucher legs in this method; here it only lowers
                    ' InsuranceChg.
                    If .InsuranceChg >= Me.Insurance Then
                        .InsuranceChg = .InsuranceChg - Me.Insurance
                    Else
                        .InsuranceChg = 0
                    End If
                    If .UnrecoverCharg > Me.SilentCharges Then
                        .UnrecoverCharg = .UnrecoverCharg - Me.SilentCharges
                    Else
                        .UnrecoverCharg = 0
                    End If

                    If .PenalInterestInd7 > Me.int7Penal Then
                        .PenalInterestInd7 = .PenalInterestInd7 - Me.int7Penal
                    Else
                        .PenalInterestInd7 = 0
                    End If

                    ' If the master fails to reload, nothing is saved on it, yet the entry is
                    ' still marked authorised below.
                    .InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End With

            Me.Authorised = 1

            ' Write-back handling is the same as in Pass.
            If (Me.mvarEntryType = eEntryType.WrittenBackEntry) And (Me.WriteOffAuto > 0) Then
                If objLoanhistory Is Nothing Then objLoanhistory = New dTrnWrittenOff
                objLoanhistory.MarkWrittenOffRejected(Me.WriteOffAuto)
            End If

            IsPassed = Me.InsertUpdateRecord(DataUpdateEnum.Update)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassWaive", g_modName)
        Finally
            If Not objAct Is Nothing Then
                objAct.Dispose()
            End If
            objAct = Nothing
            If Not objLoan Is Nothing Then
                objLoan.Dispose()
            End If
            objLoan = Nothing
            If Not objAcType Is Nothing Then
                objAcType.Dispose()
            End If
            objAcType = Nothing

            objLoanhistory = Nothing

        End Try

        ' The return path matches Pass: this line is reached only when the Try block completes.
        Return IsPassed

    End Function

    ''' <summary>
    ''' Closes the entry without posting anything. Authorised 1 blocks any later pass. Status 9, set
    ''' only here in this class, is what tells a rejected entry apart from a passed one.
    ''' </summary>
    Public Function Reject(ByVal pAuto As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal Supervisor As Integer) As Boolean

        Dim IsPassed As Boolean = False

        Try
            ' Reloads the entry so the final Update has a row to write. The guards match those of
            ' the approving methods.
            If Me.GetRecord(pAuto, pTrnDate, pBranchCode) = False Then
                Me.ErrorStr = "Record not found for authorisation"
                Return False
            End If

            If Me.Authorised = 1 Then
                Me.ErrorStr = "Record is already authorised"
                Return False
            End If

            ' Both flags are set in memory and saved together by a single Update. No voucher, loan
            ' or account change is made.
            Me.Authorised = 1
            Me.Status = 9

            IsPassed = Me.InsertUpdateRecord(DataUpdateEnum.Update)
        Catch ex As Exception
            ' Exceptions are rethrown wrapped. This method creates no objects that need disposing,
            ' so it has no Finally block.
            Throw LANVOVEXError(ex, "Reject", g_modName)
        End Try

        Return IsPassed

    End Function

    ''' <summary>
    ''' Reverses Int7Charges of silent interest through MarkLoanIntReversal_forRecvPay, then lowers
    ''' DueSilentInterest on the loan and InterestInd7 on the account by the same amount. Both GL
    ''' settings must be positive before anything is posted.
    ''' </summary>
    Public Function PassSilentReversal(ByVal pAuto As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal Supervisor As Integer, ByVal AuthoNode As Integer) As Boolean

        Dim IsPassed As Boolean = False
        Dim objDalyTran As bDailyTransactions
        Dim objAct As bAccounts
        Dim objAcType As bAccountType

        Dim ErrStr As String = String.Empty


        Try
            If GetRecord(pAuto, pTrnDate, pBranchCode) = False Then
                Me.ErrorStr = "Record not found for authorisation"
                Return False
            End If

            If Me.Authorised = 1 Then
                Me.ErrorStr = "Record is already authorised"
                Return False
            End If

            objAct = New bAccounts
            If objAct.GetRecord(Me.AcNo, Nothing, 0, 0, True, True) = False Then
                Me.ErrorStr = objAct.ErrorStr
                objAct = Nothing
                Return False
            End If

            objAcType = New bAccountType
            objAcType.GetRecord(objAct.AccountType.Code, objAct.CurrencyCode)

            ' Both GL checks run before anything is posted, so a missing setting fails with
            ' nothing written.
            If objAcType.InterestReceivableGLAcno <= 0 Then
                Me.ErrorStr = "Receivable GL Account Not Set For This Account Type."
                objAct = Nothing
                objAcType = Nothing
                Return False
            End If

            If objAcType.InterestPaidAccount <= 0 Then
                Me.ErrorStr = "Interest Paid PL Account Not Set For This Account Type."
                objAct = Nothing
                objAcType = Nothing
                Return False
            End If

            Dim WorkingDate As Object = FetchWorkingDate(Me.BranchCode)

            ' Acts only when InterestIndDr is 2 and InterestInd7 is positive. Otherwise the entry
            ' stays unauthorised and False is returned, with ErrorStr left as it was.
            If objAct.AccountMaster.InterestIndDr = 2 Then

                ' Only a positive InterestInd7 is required; its size is not compared with
                ' Int7Charges. Example: InterestInd7 300 with Int7Charges 500 ends at -200 on the
                ' master.
                If objAct.AccountMaster.InterestInd7 > 0 Then


                    ' The voucher object is created only on the path where the reversal is posted.
                    objDalyTran = New bDailyTransactions

                    ' Unlike the voucher postings elsewhere in this class, this call receives the
                    ' entry date pTrnDate rather than the branch working date.
                    objDalyTran.MarkLoanIntReversal_forRecvPay(4, pBranchCode, Me.AcNo, 0, pTrnDate, Me.Int7Charges, Me.OperatorID, AuthoNode, Supervisor, AuthoNode)
                    ' Adjusts the LoanDetails loaded with the account rather than a fresh record,
                    ' and saves with Update. Example: DueSilentInterest 500 with Int7Charges 120
                    ' leaves 380.
                    If objAct.BaseType = CtlModuleTypeEnum.LoanS Then
                        With objAct.LoanDetails
                            .Acno = AcNo
                            .BranchCode = BranchCode
                            .DueSilentInterest = .DueSilentInterest - Int7Charges
                            .InsertUpdateRecord(DataUpdateEnum.Update)
                        End With

                    End If

                    With objAct.AccountMaster
                        ' Uses the account master figures read at the top of this method, without
                        ' a reload.
                        .InterestInd7 = .InterestInd7 - Me.Int7Charges
                        .InsertUpdateRecord(DataUpdateEnum.Update)
                    End With

                    ' Authorised is set only on this inner path. If either condition above is
                    ' false, the stored entry is left untouched.
                    Me.Authorised = 1
                    IsPassed = Me.InsertUpdateRecord(DataUpdateEnum.Update)

                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassSilentReversal", g_modName)
        Finally
            If Not objAct Is Nothing Then
                objAct.Dispose()
            End If
            objAct = Nothing
            If Not objAcType Is Nothing Then
                objAcType.Dispose()
            End If
            objAcType = Nothing

        End Try

        Return IsPassed

    End Function

    ''' <summary>
    ''' Mirrors PassSilentReversal: adds Int7Charges to DueSilentInterest and InterestInd7, and
    ''' posts no vouchers. It requires InterestIndDr 2; otherwise it returns False with ErrorStr
    ''' unchanged.
    ''' </summary>
    Public Function PassSilentUpdation(ByVal pAuto As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal Supervisor As Integer, ByVal AuthoNode As Integer) As Boolean

        Dim IsPassed As Boolean = False
        Dim objAct As bAccounts

        Dim ErrStr As String = String.Empty


        Try
            If GetRecord(pAuto, pTrnDate, pBranchCode) = False Then
                Me.ErrorStr = "Record not found for authorisation"
                Return False
            End If

            If Me.Authorised = 1 Then
                Me.ErrorStr = "Record is already authorised"
                Return False
            End If


            ' Only the account is needed. No account type is loaded and no GL is checked, because
            ' this method posts nothing.
            objAct = New bAccounts
            If objAct.GetRecord(Me.AcNo, Nothing, 0, 0, True, True) = False Then
                Me.ErrorStr = objAct.ErrorStr
                objAct = Nothing
                Return False
            End If


            Dim WorkingDate As Object = FetchWorkingDate(Me.BranchCode)

            ' Unlike PassSilentReversal, InterestInd7 need not be positive; only InterestIndDr 2
            ' is required.
            If objAct.AccountMaster.InterestIndDr = 2 Then

                ' For loan accounts, DueSilentInterest is raised on the LoanDetails loaded with
                ' the account. Example: DueSilentInterest 100 with Int7Charges 40 gives 140, and
                ' InterestInd7 rises by 40 in the same way.
                If objAct.BaseType = CtlModuleTypeEnum.LoanS Then
                    With objAct.LoanDetails
                        .Acno = AcNo
                        .BranchCode = BranchCode
                        .DueSilentInterest = .DueSilentInterest + Int7Charges
                        .InsertUpdateRecord(DataUpdateEnum.Update)
                    End With

                End If

                With objAct.AccountMaster
                    ' The master is not reloaded, so the sum starts from the figures read by
                    ' objAct.GetRecord.
                    .InterestInd7 = .InterestInd7 + Me.Int7Charges
                    .InsertUpdateRecord(DataUpdateEnum.Update)
                End With

                Me.Authorised = 1
                IsPassed = Me.InsertUpdateRecord(DataUpdateEnum.Update)

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassSilentUpdation", g_modName)
        Finally
            If Not objAct Is Nothing Then
                objAct.Dispose()
            End If
            objAct = Nothing

        End Try

        ' False means one of three things: a failed load or an already authorised entry, both with
        ' ErrorStr set, or InterestIndDr not equal to 2, with ErrorStr unchanged.
        Return IsPassed

    End Function
End Class
