' Holds one pointer transaction row as typed fields and moves it between those fields and a
' DataTable from dPointerTransactions. GetRecord loads rsMain and copies row 0 into the fields
' through FillProperties. The caller then changes the properties, and InsertUpdateRecord copies
' them back with FillRs, saves the table and reloads the fields from it. rsMain is the state
' shared by these methods and released in Dispose. GenerateSplitEntries reuses the same fields to
' insert several new rows built from one original row. Most other public methods pass their
' arguments straight to dPointerTransactions and rethrow any exception through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bPointerTransactions
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Set by the first Dispose call so that later calls skip releasing rsMain again.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Passed with each method's name to LANVOVEXError when an exception is rethrown.
    ''' </summary>
    Const g_modName As String = "bPointerTransactions"

    ''' <summary>
    ''' Backing fields for the properties below. FillProperties loads them from rsMain row 0 and
    ''' FillRs writes them back, so a new field needs a matching line in both.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarTrnDate As DateTime
    Private mvarBranchCode As Integer
    Private mvarRemBrCode As Integer
    Private mvarAcNo As Double
    Private mvarCrDr As Short
    Private mvarAmount As Decimal
    Private mvarParticulars As String
    Private mvarScrollID As Integer
    Private mvarTDBatchNumber As Integer
    Private mvarVoucherType As Short
    Private mvarVoucherTakenFrom As Short
    Private mvarCreditAmount As Decimal
    Private mvarBeneficiaryName As String
    Private mvarReferenceNumber As Double
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarRefDailyAutoNo As Integer
    ''' <summary>
    ''' RefDailyDate, CancelRefAuto and CancelRefDate have no property. Only FillProperties loads
    ''' them and FillRs writes them, so an update keeps what the loaded row held, and a MinValue or
    ''' 0 goes back as DBNull.
    ''' </summary>
    Private mvarRefDailyDate As DateTime
    Private mvarCancelRefAuto As Integer
    Private mvarCancelRefDate As DateTime
    Private mvarSendToGateway As Short
    Private mvarStatus As Short
    Private mvarCurrencyCode As String
    Private mvarCurrencyAmount As Decimal
    Private mvarCurrencyRate As Decimal
    Public OrgAutoNo As Integer
    Public OrgTrnDate As DateTime
    Public OrgCancelAutoNo As Integer
    Public OrgCancelRefDate As DateTime

    ''' <summary>
    ''' Set in GetRecord by passing them with the account number to bAccounts. FillProperties and
    ''' FillRs never touch them, so they describe the account from the last GetRecord that found a
    ''' row.
    ''' </summary>
    Public PointerAcName As String
    Public PointerAcAlpha As String
    Public PointerAcCurrency As String
    Private mvarRemitterName As String
    Private mvarCommission As Decimal
    Private mvarOldPtrAuto As Integer
    Private mvarOldPtrTrnDate As DateTime
    Private mvarOldPtrRemBrCode As Integer
    ''' <summary>
    ''' Only GenerateSplitEntries sets these. ErrorStr gets a message when the original entry is
    ''' missing, and DisplayMsg gets the list of reference numbers saved.
    ''' </summary>
    Public ErrorStr As String
    Public DisplayMsg As String
    Private mvarRemAdd1 As String
    Private mvarRemAdd2 As String
    Private mvarRemAdd3 As String
    Private mvarRemCellPhoneNo As String
    Private mvarRemOccupation As String
    Private mvarRemIdentityNo As String
    Private mvarBenfAdd1 As String
    Private mvarBenfAdd2 As String
    Private mvarBenfAdd3 As String
    Private mvarBenfCellPhoneNo As String
    Private mvarBenfOccupation As String
    Private mvarBenfIdentityNo As String

    ''' <summary>
    ''' Working table shared by GetRecord, InsertUpdateRecord and Dispose. FillProperties and FillRs
    ''' read and write only Rows(0), so the table must have at least one row when they run.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Each property only reads or writes its backing field and checks nothing. Range rules are
    ''' applied only by the empty-to-DBNull mapping in FillRs.
    ''' </summary>
    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    Public Property TrnDate() As DateTime
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal value As DateTime)
            mvarTrnDate = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property RemBrCode() As Integer
        Get
            RemBrCode = mvarRemBrCode
        End Get
        Set(ByVal value As Integer)
            mvarRemBrCode = value
        End Set
    End Property

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal value As Double)
            mvarAcNo = value
        End Set
    End Property

    Public Property CrDr() As Short
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal value As Short)
            mvarCrDr = value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal value As Decimal)
            mvarAmount = value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal value As String)
            mvarParticulars = value
        End Set
    End Property

    Public Property ScrollID() As Integer
        Get
            ScrollID = mvarScrollID
        End Get
        Set(ByVal value As Integer)
            mvarScrollID = value
        End Set
    End Property

    Public Property TDBatchNumber() As Integer
        Get
            TDBatchNumber = mvarTDBatchNumber
        End Get
        Set(ByVal value As Integer)
            mvarTDBatchNumber = value
        End Set
    End Property

    Public Property VoucherType() As Short
        Get
            VoucherType = mvarVoucherType
        End Get
        Set(ByVal value As Short)
            mvarVoucherType = value
        End Set
    End Property

    Public Property VoucherTakenFrom() As Short
        Get
            VoucherTakenFrom = mvarVoucherTakenFrom
        End Get
        Set(ByVal value As Short)
            mvarVoucherTakenFrom = value
        End Set
    End Property

    Public Property CreditAmount() As Decimal
        Get
            CreditAmount = mvarCreditAmount
        End Get
        Set(ByVal value As Decimal)
            mvarCreditAmount = value
        End Set
    End Property

    Public Property BeneficiaryName() As String
        Get
            BeneficiaryName = mvarBeneficiaryName
        End Get
        Set(ByVal value As String)
            mvarBeneficiaryName = value
        End Set
    End Property

    Public Property ReferenceNumber() As Double
        Get
            ReferenceNumber = mvarReferenceNumber
        End Get
        Set(ByVal value As Double)
            mvarReferenceNumber = value
        End Set
    End Property

    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal value As Integer)
            mvarOperator = value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor = value
        End Set
    End Property

    Public Property RefDailyAutoNo() As Integer
        Get
            RefDailyAutoNo = mvarRefDailyAutoNo
        End Get
        Set(ByVal value As Integer)
            mvarRefDailyAutoNo = value
        End Set
    End Property

    Public Property SendToGateway() As Short
        Get
            SendToGateway = mvarSendToGateway
        End Get
        Set(ByVal value As Short)
            mvarSendToGateway = value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal value As String)
            mvarCurrencyCode = value
        End Set
    End Property

    Public Property CurrencyAmount() As Decimal
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(ByVal value As Decimal)
            mvarCurrencyAmount = value
        End Set
    End Property

    Public Property CurrencyRate() As Decimal
        Get
            CurrencyRate = mvarCurrencyRate
        End Get
        Set(ByVal value As Decimal)
            mvarCurrencyRate = value
        End Set
    End Property

    Public Property RemitterName() As String
        Get
            RemitterName = mvarRemitterName
        End Get
        Set(ByVal value As String)
            mvarRemitterName = value
        End Set
    End Property

    Public Property Commission() As Decimal
        Get
            Commission = mvarCommission
        End Get
        Set(ByVal value As Decimal)
            mvarCommission = value
        End Set
    End Property

    Public Property OldPtrAuto() As Integer
        Get
            OldPtrAuto = mvarOldPtrAuto
        End Get
        Set(ByVal value As Integer)
            mvarOldPtrAuto = value
        End Set
    End Property

    Public Property OldPtrTrnDate() As DateTime
        Get
            OldPtrTrnDate = mvarOldPtrTrnDate
        End Get
        Set(ByVal value As DateTime)
            mvarOldPtrTrnDate = value
        End Set
    End Property

    Public Property OldPtrRemBrCode() As Integer
        Get
            OldPtrRemBrCode = mvarOldPtrRemBrCode
        End Get
        Set(ByVal value As Integer)
            mvarOldPtrRemBrCode = value
        End Set
    End Property

    Public Property RemAdd1() As String
        Get
            RemAdd1 = mvarRemAdd1
        End Get
        Set(ByVal value As String)
            mvarRemAdd1 = value
        End Set
    End Property

    Public Property RemAdd2() As String
        Get
            RemAdd2 = mvarRemAdd2
        End Get
        Set(ByVal value As String)
            mvarRemAdd2 = value
        End Set
    End Property

    Public Property RemAdd3() As String
        Get
            RemAdd3 = mvarRemAdd3
        End Get
        Set(ByVal value As String)
            mvarRemAdd3 = value
        End Set
    End Property

    Public Property RemCellPhoneNo() As String
        Get
            RemCellPhoneNo = mvarRemCellPhoneNo
        End Get
        Set(ByVal value As String)
            mvarRemCellPhoneNo = value
        End Set
    End Property

    Public Property RemOccupation() As String
        Get
            RemOccupation = mvarRemOccupation
        End Get
        Set(ByVal value As String)
            mvarRemOccupation = value
        End Set
    End Property

    Public Property RemIdentityNo() As String
        Get
            RemIdentityNo = mvarRemIdentityNo
        End Get
        Set(ByVal value As String)
            mvarRemIdentityNo = value
        End Set
    End Property

    Public Property BenfAdd1() As String
        Get
            BenfAdd1 = mvarBenfAdd1
        End Get
        Set(ByVal value As String)
            mvarBenfAdd1 = value
        End Set
    End Property

    Public Property BenfAdd2() As String
        Get
            BenfAdd2 = mvarBenfAdd2
        End Get
        Set(ByVal value As String)
            mvarBenfAdd2 = value
        End Set
    End Property

    Public Property BenfAdd3() As String
        Get
            BenfAdd3 = mvarBenfAdd3
        End Get
        Set(ByVal value As String)
            mvarBenfAdd3 = value
        End Set
    End Property

    Public Property BenfCellPhoneNo() As String
        Get
            BenfCellPhoneNo = mvarBenfCellPhoneNo
        End Get
        Set(ByVal value As String)
            mvarBenfCellPhoneNo = value
        End Set
    End Property

    Public Property BenfOccupation() As String
        Get
            BenfOccupation = mvarBenfOccupation
        End Get
        Set(ByVal value As String)
            mvarBenfOccupation = value
        End Set
    End Property

    Public Property BenfIdentityNo() As String
        Get
            BenfIdentityNo = mvarBenfIdentityNo
        End Get
        Set(ByVal value As String)
            mvarBenfIdentityNo = value
        End Set
    End Property

    ''' <summary>
    ''' Copies rsMain row 0 into the fields. It maps DBNull to 0, "" or DateTime.MinValue, which
    ''' undoes FillRs's mapping, so a value stored as null comes back as the zero value. With Option
    ''' Strict Off, each Object result is converted to the field's type when it is assigned.
    ''' </summary>
    Private Sub FillProperties()

        With rsMain
            ' IIf evaluates both branches, so the column is read twice. When it holds DBNull, the
            ' fallback is returned and no conversion from DBNull is tried.
            AutoNo = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
            TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), DateTime.MinValue, .Rows(0).Item("TrnDate"))
            BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
            RemBrCode = IIf(IsDBNull(.Rows(0).Item("RemBrCode")), 0, .Rows(0).Item("RemBrCode"))
            AcNo = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
            CrDr = IIf(IsDBNull(.Rows(0).Item("CrDr")), 0, .Rows(0).Item("CrDr"))
            Amount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))
            Particulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars"))
            ScrollID = IIf(IsDBNull(.Rows(0).Item("ScrollID")), 0, .Rows(0).Item("ScrollID"))
            TDBatchNumber = IIf(IsDBNull(.Rows(0).Item("TDBatchNumber")), 0, .Rows(0).Item("TDBatchNumber"))
            VoucherType = IIf(IsDBNull(.Rows(0).Item("VoucherType")), 0, .Rows(0).Item("VoucherType"))
            VoucherTakenFrom = IIf(IsDBNull(.Rows(0).Item("VoucherTakenFrom")), 0, .Rows(0).Item("VoucherTakenFrom"))
            CreditAmount = IIf(IsDBNull(.Rows(0).Item("CreditAmount")), 0, .Rows(0).Item("CreditAmount"))
            BeneficiaryName = IIf(IsDBNull(.Rows(0).Item("BeneficiaryName")), "", .Rows(0).Item("BeneficiaryName"))
            ReferenceNumber = IIf(IsDBNull(.Rows(0).Item("ReferenceNumber")), 0, .Rows(0).Item("ReferenceNumber"))
            OperatorID = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
            RefDailyAutoNo = IIf(IsDBNull(.Rows(0).Item("RefDailyAutoNo")), 0, .Rows(0).Item("RefDailyAutoNo"))
            SendToGateway = IIf(IsDBNull(.Rows(0).Item("SendToGateway")), 0, .Rows(0).Item("SendToGateway"))
            Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))

            ' From here the code assigns the fields directly. This has the same effect as the
            ' properties above, which have no logic of their own.
            mvarCurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
            mvarCurrencyAmount = IIf(IsDBNull(.Rows(0).Item("CurrencyAmount")), 0, .Rows(0).Item("CurrencyAmount"))
            mvarCurrencyRate = IIf(IsDBNull(.Rows(0).Item("CurrencyRate")), 0, .Rows(0).Item("CurrencyRate"))
            mvarRefDailyDate = IIf(IsDBNull(.Rows(0).Item("RefDailyDate")), DateTime.MinValue, .Rows(0).Item("RefDailyDate"))
            mvarCancelRefAuto = IIf(IsDBNull(.Rows(0).Item("CancelRefAuto")), 0, .Rows(0).Item("CancelRefAuto"))
            mvarCancelRefDate = IIf(IsDBNull(.Rows(0).Item("CancelRefDate")), DateTime.MinValue, .Rows(0).Item("CancelRefDate"))
            mvarRemitterName = IIf(IsDBNull(.Rows(0).Item("RemitterName")), "", .Rows(0).Item("RemitterName"))
            mvarCommission = IIf(IsDBNull(.Rows(0).Item("Commission")), 0, .Rows(0).Item("Commission"))
            mvarOldPtrAuto = IIf(IsDBNull(.Rows(0).Item("OldPtrAuto")), 0, .Rows(0).Item("OldPtrAuto"))
            mvarOldPtrTrnDate = IIf(IsDBNull(.Rows(0).Item("OldPtrTrnDate")), DateTime.MinValue, .Rows(0).Item("OldPtrTrnDate"))
            mvarOldPtrRemBrCode = IIf(IsDBNull(.Rows(0).Item("OldPtrRemBrCode")), 0, .Rows(0).Item("OldPtrRemBrCode"))
            mvarRemAdd1 = IIf(IsDBNull(.Rows(0).Item("RemAdd1")), "", .Rows(0).Item("RemAdd1"))
            mvarRemAdd2 = IIf(IsDBNull(.Rows(0).Item("RemAdd2")), "", .Rows(0).Item("RemAdd2"))
            mvarRemAdd3 = IIf(IsDBNull(.Rows(0).Item("RemAdd3")), "", .Rows(0).Item("RemAdd3"))
            mvarRemCellPhoneNo = IIf(IsDBNull(.Rows(0).Item("RemCellPhoneNo")), "", .Rows(0).Item("RemCellPhoneNo"))
            mvarRemOccupation = IIf(IsDBNull(.Rows(0).Item("RemOccupation")), "", .Rows(0).Item("RemOccupation"))
            mvarRemIdentityNo = IIf(IsDBNull(.Rows(0).Item("RemIdentityNo")), "", .Rows(0).Item("RemIdentityNo"))
            mvarBenfAdd1 = IIf(IsDBNull(.Rows(0).Item("BenfAdd1")), "", .Rows(0).Item("BenfAdd1"))
            mvarBenfAdd2 = IIf(IsDBNull(.Rows(0).Item("BenfAdd2")), "", .Rows(0).Item("BenfAdd2"))
            mvarBenfAdd3 = IIf(IsDBNull(.Rows(0).Item("BenfAdd3")), "", .Rows(0).Item("BenfAdd3"))
            mvarBenfCellPhoneNo = IIf(IsDBNull(.Rows(0).Item("BenfCellPhoneNo")), "", .Rows(0).Item("BenfCellPhoneNo"))
            mvarBenfOccupation = IIf(IsDBNull(.Rows(0).Item("BenfOccupation")), "", .Rows(0).Item("BenfOccupation"))
            mvarBenfIdentityNo = IIf(IsDBNull(.Rows(0).Item("BenfIdentityNo")), "", .Rows(0).Item("BenfIdentityNo"))

        End With
    End Sub

    ''' <summary>
    ''' Writes the fields into rsMain row 0. Many zero or empty values become DBNull, while others
    ''' such as Amount, ScrollID and Status are stored as they are, so 0 stays 0 for those columns.
    ''' </summary>
    Private Sub FillRs()

        With rsMain

            ' For example, AutoNo 0 is stored as DBNull, and FillProperties turns it back into 0.
            ' A real auto number of 0 therefore can't be kept apart from null.
            .Rows(0).Item("Auto") = IIf(AutoNo = 0, System.DBNull.Value, AutoNo)
            ' TrnDate has no MinValue check, unlike RefDailyDate and the other dates below, so
            ' DateTime.MinValue is written as a date, not as null.
            .Rows(0).Item("TrnDate") = TrnDate
            .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
            .Rows(0).Item("RemBrCode") = IIf(RemBrCode = 0, System.DBNull.Value, RemBrCode)
            .Rows(0).Item("Acno") = IIf(AcNo = 0, System.DBNull.Value, AcNo)
            .Rows(0).Item("CrDr") = IIf(CrDr = 0, System.DBNull.Value, CrDr)
            ' Amount is written even when it is 0, whereas Commission at 0 becomes DBNull.
            .Rows(0).Item("Amount") = mvarAmount
            .Rows(0).Item("Particulars") = IIf(Particulars = "", System.DBNull.Value, Particulars)
            .Rows(0).Item("ScrollID") = mvarScrollID
            .Rows(0).Item("TDBatchNumber") = mvarTDBatchNumber
            .Rows(0).Item("VoucherType") = mvarVoucherType
            .Rows(0).Item("VoucherTakenFrom") = mvarVoucherTakenFrom
            .Rows(0).Item("CreditAmount") = mvarCreditAmount
            .Rows(0).Item("BeneficiaryName") = IIf(BeneficiaryName = "", System.DBNull.Value, BeneficiaryName)
            .Rows(0).Item("ReferenceNumber") = mvarReferenceNumber
            .Rows(0).Item("Operator") = IIf(OperatorID = 0, System.DBNull.Value, OperatorID)
            .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
            .Rows(0).Item("RefDailyAutoNo") = mvarRefDailyAutoNo
            .Rows(0).Item("SendToGateway") = mvarSendToGateway
            .Rows(0).Item("Status") = mvarStatus
            .Rows(0).Item("CurrencyAmount") = mvarCurrencyAmount
            .Rows(0).Item("CurrencyCode") = IIf(mvarCurrencyCode = "", System.DBNull.Value, mvarCurrencyCode)
            .Rows(0).Item("CurrencyRate") = mvarCurrencyRate
            ' DateTime.MinValue is the marker FillProperties uses for a null date, so it is mapped
            ' back to DBNull here.
            If mvarRefDailyDate <> DateTime.MinValue Then
                .Rows(0).Item("RefDailyDate") = mvarRefDailyDate
            Else
                .Rows(0).Item("RefDailyDate") = System.DBNull.Value
            End If
            .Rows(0).Item("CancelRefAuto") = IIf(mvarCancelRefAuto = 0, System.DBNull.Value, mvarCancelRefAuto)
            If mvarCancelRefDate <> DateTime.MinValue Then
                .Rows(0).Item("CancelRefDate") = mvarCancelRefDate
            Else
                .Rows(0).Item("CancelRefDate") = System.DBNull.Value
            End If
            .Rows(0).Item("RemitterName") = IIf(mvarRemitterName = "", System.DBNull.Value, mvarRemitterName)
            ' A zero commission is stored as null, so a reload still shows 0, but the column holds
            ' DBNull.
            .Rows(0).Item("Commission") = IIf(mvarCommission = 0, System.DBNull.Value, mvarCommission)
            .Rows(0).Item("OldPtrAuto") = IIf(mvarOldPtrAuto = 0, System.DBNull.Value, mvarOldPtrAuto)
            If mvarOldPtrTrnDate <> DateTime.MinValue Then
                .Rows(0).Item("OldPtrTrnDate") = mvarOldPtrTrnDate
            Else
                .Rows(0).Item("OldPtrTrnDate") = System.DBNull.Value
            End If
            .Rows(0).Item("OldPtrRemBrCode") = IIf(mvarOldPtrRemBrCode = 0, System.DBNull.Value, mvarOldPtrRemBrCode)
            .Rows(0).Item("RemAdd1") = IIf(mvarRemAdd1 = "", System.DBNull.Value, mvarRemAdd1)
            .Rows(0).Item("RemAdd2") = IIf(mvarRemAdd2 = "", System.DBNull.Value, mvarRemAdd2)
            .Rows(0).Item("RemAdd3") = IIf(mvarRemAdd3 = "", System.DBNull.Value, mvarRemAdd3)
            .Rows(0).Item("RemCellPhoneNo") = IIf(mvarRemCellPhoneNo = "", System.DBNull.Value, mvarRemCellPhoneNo)
            .Rows(0).Item("RemOccupation") = IIf(mvarRemOccupation = "", System.DBNull.Value, mvarRemOccupation)
            .Rows(0).Item("RemIdentityNo") = IIf(mvarRemIdentityNo = "", System.DBNull.Value, mvarRemIdentityNo)
            .Rows(0).Item("BenfAdd1") = IIf(mvarBenfAdd1 = "", System.DBNull.Value, mvarBenfAdd1)
            .Rows(0).Item("BenfAdd2") = IIf(mvarBenfAdd2 = "", System.DBNull.Value, mvarBenfAdd2)
            .Rows(0).Item("BenfAdd3") = IIf(mvarBenfAdd3 = "", System.DBNull.Value, mvarBenfAdd3)
            .Rows(0).Item("BenfCellPhoneNo") = IIf(mvarBenfCellPhoneNo = "", System.DBNull.Value, mvarBenfCellPhoneNo)
            .Rows(0).Item("BenfOccupation") = IIf(mvarBenfOccupation = "", System.DBNull.Value, mvarBenfOccupation)
            .Rows(0).Item("BenfIdentityNo") = IIf(mvarBenfIdentityNo = "", System.DBNull.Value, mvarBenfIdentityNo)
        End With
    End Sub

    ''' <summary>
    ''' Loads the row for the auto number, date and branch into rsMain and the fields. It returns
    ''' True only when a row was found, and it also fills the three Pointer account fields.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer) As Boolean
        Try
            Dim objData As New dPointerTransactions
            Dim objAcct As bAccounts
            ' rsMain is replaced even when no row comes back, so a later InsertUpdateRecord in
            ' update mode works on this table.
            rsMain = objData.GetRecord(pAuto, pTrnDate, pBranchCode)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                objAcct = New bAccounts
                objAcct.GetAcAlpha_Name_Currency(mvarAcNo, PointerAcAlpha, PointerAcName, PointerAcCurrency)
                ' When no row is found, this line is never reached, the function keeps its default
                ' of False, and the fields keep their earlier values.
                GetRecord = True
            End If
            objData = Nothing
            objAcct = Nothing
        Catch ex As Exception
            ' Any failure, including one from bAccounts, is rethrown through LANVOVEXError with
            ' this method's name.
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current field values through dPointerTransactions and returns the data layer's
    ''' result. On success it reloads the fields from rsMain, so values stored as null come back as
    ''' 0 or "".
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim objData As New dPointerTransactions
            Dim blnSuccess As Boolean
            Dim rsRow As DataRow

            ' Before an insert, or when nothing has been loaded yet, rsMain is rebuilt so it has
            ' the table's columns.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' GetRecord with auto 0 refills rsMain. If it does find a row, FillProperties also
                ' reloads every field from that row before FillRs runs, and GetRecord's Boolean
                ' result is ignored here.
                GetRecord(0, mvarTrnDate, mvarBranchCode)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' An insert adds one blank row. FillRs writes to Rows(0), which is this new row
                ' only when the table was empty.
                rsRow = rsMain.NewRow()
                rsMain.Rows.Add(rsRow)
            End If

            ' In update mode, no row is added, so Rows(0) of the table from the last GetRecord is
            ' the row that gets changed.
            FillRs()

            blnSuccess = objData.InsertUpdateRecord(rsMain)

            objData = Nothing
            ' The fields are not reloaded on failure, so they keep the caller's values for a
            ' retry.
            If blnSuccess Then FillProperties()
            InsertUpdateRecord = blnSuccess
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' A plain pass-through with no Try block, so exceptions reach the caller without
    ''' LANVOVEXError.
    ''' </summary>
    Public Function GetListToSquareOFF(ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pAmount As Decimal, ByVal pTrnDate As DateTime, ByVal pCrDr As Short, ByVal pSendToGateway As Boolean) As DataTable
        Dim objData As New dPointerTransactions
        Return objData.GetListToSquareOFF(pBranchCode, pAcno, pAmount, pTrnDate, pCrDr, pSendToGateway)
    End Function

    ''' <summary>
    ''' Passes the new credit amount for the entry given by auto number, date and branch to the data
    ''' layer. It does not touch rsMain or the fields.
    ''' </summary>
    Public Function UpdateCreditAmount(ByVal pAutoNo As Integer, ByVal pTrnDate As DateTime, ByVal pBranchCode As Integer, ByVal pCrAmount As Decimal) As Boolean
        Dim objData As New dPointerTransactions
        Try
            Return objData.UpdateCreditAmount(pAutoNo, pTrnDate, pBranchCode, pCrAmount)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCreditAmount", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the indicator and filters to the data layer and returns its table, rethrowing
    ''' failures through LANVOVEXError.
    ''' </summary>
    Public Function GetListToCancellEntries(ByVal pInd As Short, ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pAmount As Decimal, ByVal pTrnDate As DateTime, ByVal pCrDr As Short, ByVal pSendToGateway As Boolean) As DataTable
        Try
            Dim objData As New dPointerTransactions
            Return objData.GetListToCancellEntries(pInd, pBranchCode, pAcno, pAmount, pTrnDate, pCrDr, pSendToGateway)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToCancellEntries", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Forwards the indicator, the entry key, the cancel reference and the update flag to the data
    ''' layer and returns its result.
    ''' </summary>
    Public Function UpdateGatewayStatus(ByVal pInd As Short, ByVal pAutoNo As Integer, ByVal pTrnDate As DateTime, ByVal pBranchCode As Integer, ByVal pCancelAuto As Integer, ByVal pCancelDate As DateTime, ByVal pUpdateStatus As Boolean) As Boolean
        Dim objData As New dPointerTransactions
        Try
            Return objData.UpdateGatewayStatus(pInd, pAutoNo, pTrnDate, pBranchCode, pCancelAuto, pCancelDate, pUpdateStatus)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateGatewayStatus", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's next running number for the branch. GenerateSplitEntries uses it
    ''' with the flag True for each split's reference number.
    ''' </summary>
    Public Function GetNextBrRunningNo(ByVal pBranchCode As Integer, ByVal pblnUpdateBrRunNo As Boolean) As Double
        Dim objData As New dPointerTransactions
        Try
            Return objData.GetNextBrRunningNo(pBranchCode, pblnUpdateBrRunNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBrRunningNo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Splits one pointer entry into new entries, each with its own branch running number as its
    ''' reference number. The original is then marked with status 2, but only when every split
    ''' entry was saved; otherwise False is returned.
    ''' </summary>
    Public Function GenerateSplitEntries(ByVal pOrgAuto As Integer, ByVal pOrgTrnDate As DateTime, ByVal pOrgBrCode As Integer, ByVal pWorkingDate As DateTime, ByVal pOpr As Integer, ByVal pstrSplitData As String) As Boolean
        ' Each pass overwrites the instance fields, so after this method they hold the last split
        ' attempted, not the original.
        Dim objData As New dPointerTransactions
        Dim rsOrgData As DataTable
        Dim dblRefNumber As Double
        Dim arrData, arrSplitData As Object
        Dim shtCnt As Short
        ' Starts True and becomes False when any split save fails. That stops the original from
        ' being marked.
        Dim blnAllSaved As Boolean = True
        Try
            DisplayMsg = ""
            ' The original is read straight from the data layer into its own table, so rsMain is
            ' free to be rebuilt by each insert below.
            rsOrgData = objData.GetRecord(pOrgAuto, pOrgTrnDate, pOrgBrCode)
            If rsOrgData.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1248") 'Original Pointer Entry Not found.
                GenerateSplitEntries = False
                Exit Function
            End If

            ' Records are separated by "|" and fields by "^": particulars, beneficiary name,
            ' amount. For example, "Rent^Ann^100|Fee^Bob^50|" gives two records.
            arrSplitData = Split(pstrSplitData, "|")

            ' The loop stops one short of the last piece, so the text after the final "|" is never
            ' read and each record must end with "|". In the example, Split gives three pieces and
            ' only the first two are used.
            For shtCnt = 0 To UBound(arrSplitData) - 1
                arrData = Split(arrSplitData(shtCnt), "^")

                ' The running number is taken before the save. If the save fails, that number has
                ' still been requested, but it is left out of DisplayMsg.
                dblRefNumber = GetNextBrRunningNo(pOrgBrCode, True)

                ' Each split gets a fresh auto ID from the data layer, so each save adds a new row
                ' and does not overwrite the previous split.
                mvarAuto = objData.GetNextAutoID
                ' New entries are dated on the working date under the original's branch, not on
                ' the original's transaction date.
                mvarTrnDate = pWorkingDate
                mvarBranchCode = pOrgBrCode
                ' These columns are assigned without a DBNull check, so the original must have
                ' values in them. RemitterName is the only one checked below.
                mvarRemBrCode = rsOrgData.Rows(0).Item("RemBrCode")

                mvarAcNo = rsOrgData.Rows(0).Item("AcNo")
                mvarCrDr = rsOrgData.Rows(0).Item("CrDr")
                ' Val reads the leading number of the text, so "1500.50" gives 1500.5, and text
                ' with no leading digits gives 0.
                mvarAmount = Val(arrData(2))
                mvarParticulars = Trim(arrData(0))
                mvarScrollID = rsOrgData.Rows(0).Item("ScrollID")
                mvarTDBatchNumber = rsOrgData.Rows(0).Item("TDBatchNumber")
                mvarVoucherType = rsOrgData.Rows(0).Item("VoucherType")
                mvarVoucherTakenFrom = rsOrgData.Rows(0).Item("VoucherTakenFrom")

                ' A split starts with no credit, status 0 and gateway flag 0, whatever the
                ' original holds.
                mvarCreditAmount = 0
                mvarBeneficiaryName = Trim(arrData(1))
                mvarReferenceNumber = dblRefNumber

                ' The same operator is recorded as both operator and supervisor.
                mvarOperator = pOpr
                mvarSupervisor = pOpr
                mvarSendToGateway = 0
                mvarStatus = 0

                mvarCurrencyCode = rsOrgData.Rows(0).Item("CurrencyCode")
                mvarCurrencyRate = rsOrgData.Rows(0).Item("CurrencyRate")
                ' The currency amount equals the split amount. The original's rate is copied and
                ' not applied to it.
                mvarCurrencyAmount = mvarAmount

                mvarRemitterName = IIf(IsDBNull(rsOrgData.Rows(0).Item("RemitterName")), "", rsOrgData.Rows(0).Item("RemitterName"))
                ' These three fields link each split back to the original entry, and FillRs writes
                ' them into the OldPtr columns.
                mvarOldPtrAuto = rsOrgData.Rows(0).Item("Auto")
                mvarOldPtrTrnDate = rsOrgData.Rows(0).Item("TrnDate")
                mvarOldPtrRemBrCode = rsOrgData.Rows(0).Item("RemBrCode")

                ' A failed save does not stop the loop, and later splits are still tried.
                If Me.InsertUpdateRecord(1) Then
                    ' DisplayMsg is cleared at the start of this method, so it holds only the
                    ' numbers saved by this call.
                    DisplayMsg = DisplayMsg & dblRefNumber & ","
                Else
                    blnAllSaved = False
                End If
            Next

            ' Drops the trailing comma and adds the Msg1249 text in front. For example,
            ' "1001,1002," becomes the message text followed by "1001,1002".
            If DisplayMsg <> "" Then
                DisplayMsg = Left(DisplayMsg, Len(DisplayMsg) - 1)
                DisplayMsg = GetBusinessMessage(BusinessResource.CommonResource, "Msg1249") & DisplayMsg
            End If

            ' DisplayMsg is already set at this point, so a caller that gets False can still see
            ' which splits were saved.
            If Not blnAllSaved Then
                GenerateSplitEntries = False
                Exit Function
            End If

            ' The original is marked 2 only when every split was saved, including when there
            ' were none. The method's result then reflects this save of the original.
            rsOrgData.Rows(0).Item("Status") = 2

            ' The original is saved from its own table, not through rsMain and FillRs, so only the
            ' Status change made above is written back with it.
            GenerateSplitEntries = objData.InsertUpdateRecord(rsOrgData)
        Catch ex As Exception
            ' Any exception, including a failed conversion of an original column, is rethrown
            ' through LANVOVEXError.
            Throw LANVOVEXError(ex, "GenerateSplitEntries", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch, account, amount and date filters to the data layer and returns its table.
    ''' </summary>
    Public Function GetListToSplitEntries(ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pAmount As Decimal, ByVal pTrnDate As DateTime) As DataTable
        Dim objData As New dPointerTransactions
        Try
            Return objData.GetListToSplitEntries(pBranchCode, pAcno, pAmount, pTrnDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToSplitEntries", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Sets the status for the entry given by its key through the data layer. The indicator is
    ''' passed along unchanged.
    ''' </summary>
    Public Function MarkStatus(ByVal pAutoNo As Integer, ByVal pTrnDate As DateTime, ByVal pBranchCode As Integer, ByVal pStatus As Short, ByVal Indicator As Short) As Boolean
        Dim objData As New dPointerTransactions
        Try
            Return objData.MarkStatus(pAutoNo, pTrnDate, pBranchCode, pStatus, Indicator)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkStatus", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Releases rsMain, then tells the garbage collector not to run a finalizer for this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposing argument is not checked, so rsMain is released the same way on every first
    ''' call.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        ' Check to see if Dispose has already been called.
        If Not Me.disposed Then
            Me.disposed = True
            ' Dispose managed resources.
            If Not rsMain Is Nothing Then
                ' Clears the rows before disposing the table. After this, the fields still hold
                ' the values last loaded or set.
                If rsMain.Rows.Count <> 0 Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            ' rsMain is set to Nothing, so a later InsertUpdateRecord builds a new table instead
            ' of using the disposed one.
            rsMain = Nothing
        End If
    End Sub

End Class
