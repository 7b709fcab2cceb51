' Loads one stored instrument record from the dConstituentDDChq data class into typed properties,
' lets callers change them, saves them back and validates them. GetRecord or
' GetRecordByInstrumentNumber fills rsMain and copies its first row into the properties through
' FillProperties. InsertUpdateRecord runs the reverse copy through FillRs and hands the whole
' table to the data layer. IsValid checks the current property values against stored records and
' bank and branch lookups, and collects its messages in ErrorStr. rsMain is the only state the
' load, save and copy helpers share.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bConstituentDDChq

    Inherits BusinessCommon
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError, so wrapped exceptions name both this class and
    ''' the method that failed.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bConstituentDDChq"

    'local variable(s) to hold property value(s)
    Private mvarAuto As Integer 'local copy
    Private mvarConstBkCode As Integer 'local copy
    Private mvarConstBrCode As Integer 'local copy
    Private mvarInstrumentAlpha As String 'local copy
    Private mvarInstrumentNumber As Integer 'local copy
    ''' <summary>
    ''' Object rather than Date so it can hold DBNull.Value; FillProperties stores DBNull.Value when
    ''' the column is not a date, and FillRs writes the value back unchanged.
    ''' </summary>
    Private mvarInstrumentDate As Object 'local copy
    Private mvarInstrumentAmount As Decimal 'local copy
    Private mvarFavouring As String 'local copy
    Private mvarRemtBkCode As Integer 'local copy
    Private mvarRemtBrCode As Integer 'local copy
    Private mvarCrossingType As Short 'local copy
    Private mvarCashTransfer As String 'local copy
    Private mvarRemmiterName As String 'local copy
    ''' <summary>
    ''' Account number held as Double and written to the AcNo column.
    ''' </summary>
    Private mvarAcno As Double 'local copy
    Private mvarBranchCode As Integer 'local copy
    ''' <summary>
    ''' Object so it can hold either a date or a non-date marker; FillRs writes DBNull for anything
    ''' IsDate rejects.
    ''' </summary>
    Private mvarImportDate As Object 'local copy
    Private mvarIsPaid As Byte 'local copy
    ''' <summary>
    ''' Same handling as the import date: FillProperties puts "" here when the column is not a date,
    ''' and FillRs turns any non-date into DBNull.
    ''' </summary>
    Private mvarPaidDate As Object 'local copy
    Private mvarPaidDailyAuto As Integer 'local copy
    Private mvarPaidFromBranch As Integer 'local copy
    ''' <summary>
    ''' Table from the most recent lookup; its row 0 is the record the properties mirror. Each
    ''' GetRecord or GetRecordByInstrumentNumber call replaces it, even when the lookup finds no
    ''' row.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' IsValid clears this and appends one message per failed check, each ending in "|".
    ''' InsertUpdateRecord sets it only when the save returns False.
    ''' </summary>
    Public ErrorStr As String
    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property ConstBkCode() As Integer
        Get
            ConstBkCode = mvarConstBkCode
        End Get
        Set(ByVal Value As Integer)
            mvarConstBkCode = Value
        End Set
    End Property

    Public Property ConstBrCode() As Integer
        Get
            ConstBrCode = mvarConstBrCode
        End Get
        Set(ByVal Value As Integer)
            mvarConstBrCode = Value
        End Set
    End Property

    Public Property InstrumentAlpha() As String
        Get
            InstrumentAlpha = mvarInstrumentAlpha
        End Get
        Set(ByVal Value As String)
            mvarInstrumentAlpha = Value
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

    Public Property InstrumentDate() As Object
        Get
            InstrumentDate = mvarInstrumentDate
        End Get
        Set(ByVal Value As Object)
            mvarInstrumentDate = Value
        End Set
    End Property

    Public Property InstrumentAmount() As Decimal
        Get
            InstrumentAmount = mvarInstrumentAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarInstrumentAmount = Value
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

    Public Property RemtBkCode() As Integer
        Get
            RemtBkCode = mvarRemtBkCode
        End Get
        Set(ByVal Value As Integer)
            mvarRemtBkCode = Value
        End Set
    End Property

    Public Property RemtBrCode() As Integer
        Get
            RemtBrCode = mvarRemtBrCode
        End Get
        Set(ByVal Value As Integer)
            mvarRemtBrCode = Value
        End Set
    End Property

    Public Property CrossingType() As Short
        Get
            CrossingType = mvarCrossingType
        End Get
        Set(ByVal Value As Short)
            mvarCrossingType = Value
        End Set
    End Property

    Public Property CashTransfer() As String
        Get
            CashTransfer = mvarCashTransfer
        End Get
        Set(ByVal Value As String)
            mvarCashTransfer = Value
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

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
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

    Public Property ImportDate() As Object
        Get
            ImportDate = mvarImportDate
        End Get
        Set(ByVal Value As Object)
            mvarImportDate = Value
        End Set
    End Property

    Public Property IsPaid() As Byte
        Get
            IsPaid = mvarIsPaid
        End Get
        Set(ByVal Value As Byte)
            mvarIsPaid = Value
        End Set
    End Property

    Public Property PaidDate() As Object
        Get
            PaidDate = mvarPaidDate
        End Get
        Set(ByVal Value As Object)
            mvarPaidDate = Value
        End Set
    End Property

    Public Property PaidDailyAuto() As Integer
        Get
            PaidDailyAuto = mvarPaidDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarPaidDailyAuto = Value
        End Set
    End Property

    Public Property PaidFromBranch() As Integer
        Get
            PaidFromBranch = mvarPaidFromBranch
        End Get
        Set(ByVal Value As Integer)
            mvarPaidFromBranch = Value
        End Set
    End Property

    ''' <summary>
    ''' Precondition: rsMain holds at least one row, which both lookup methods check before calling.
    ''' Only row 0 is read. Null numeric columns become 0 and null text columns become "". With
    ''' Option Strict Off, the Object from IIf is converted implicitly to each property's type.
    ''' </summary>
    Private Sub FillProperties()
        Dim dset As DataTable
        Try
            dset = rsMain
            ' The key column is named "auto"; its value is kept so a later save and the duplicate
            ' check in IsValid can tell this record apart from others.
            AutoID = IIf(IsDBNull(dset.Rows(0).Item("auto")), 0, dset.Rows(0).Item("auto"))
            ConstBkCode = IIf(IsDBNull(dset.Rows(0).Item("ConstBkCode")), 0, dset.Rows(0).Item("ConstBkCode"))
            ConstBrCode = IIf(IsDBNull(dset.Rows(0).Item("ConstBrCode")), 0, dset.Rows(0).Item("ConstBrCode"))
            InstrumentAlpha = IIf(IsDBNull(dset.Rows(0).Item("InstrumentAlpha")), "", dset.Rows(0).Item("InstrumentAlpha"))
            InstrumentNumber = IIf(IsDBNull(dset.Rows(0).Item("InstrumentNumber")), 0, dset.Rows(0).Item("InstrumentNumber"))
            ' IsDate is tested rather than IsDBNull, so a null or any value that is not a date
            ' both end up as DBNull.Value.
            InstrumentDate = IIf(Not IsDate(dset.Rows(0).Item("InstrumentDate")), DBNull.Value, dset.Rows(0).Item("InstrumentDate"))
            InstrumentAmount = IIf(IsDBNull(dset.Rows(0).Item("InstrumentAmount")), 0, dset.Rows(0).Item("InstrumentAmount"))
            Favouring = IIf(IsDBNull(dset.Rows(0).Item("Favouring")), "", dset.Rows(0).Item("Favouring"))
            RemtBkCode = IIf(IsDBNull(dset.Rows(0).Item("RemtBkCode")), 0, dset.Rows(0).Item("RemtBkCode"))
            RemtBrCode = IIf(IsDBNull(dset.Rows(0).Item("RemtBrCode")), 0, dset.Rows(0).Item("RemtBrCode"))
            CrossingType = IIf(IsDBNull(dset.Rows(0).Item("CrossingType")), 0, dset.Rows(0).Item("CrossingType"))
            CashTransfer = IIf(IsDBNull(dset.Rows(0).Item("CashTransfer")), "", dset.Rows(0).Item("CashTransfer"))
            RemmiterName = IIf(IsDBNull(dset.Rows(0).Item("RemmiterName")), "", dset.Rows(0).Item("RemmiterName"))
            BranchCode = IIf(IsDBNull(dset.Rows(0).Item("BranchCode")), 0, dset.Rows(0).Item("BranchCode"))
            Acno = IIf(IsDBNull(dset.Rows(0).Item("AcNo")), 0, dset.Rows(0).Item("AcNo"))
            ' A non-date import date becomes "" here. Because FillRs writes DBNull for any value
            ' IsDate rejects, that "" never reaches the column.
            ImportDate = IIf(Not IsDate(dset.Rows(0).Item("ImportDate")), "", dset.Rows(0).Item("ImportDate"))

            IsPaid = IIf(IsDBNull(dset.Rows(0).Item("IsPaid")), 0, dset.Rows(0).Item("IsPaid"))
            PaidDate = IIf(Not IsDate(dset.Rows(0).Item("PaidDate")), "", dset.Rows(0).Item("PaidDate"))
            PaidDailyAuto = IIf(IsDBNull(dset.Rows(0).Item("PaidDailyAuto")), 0, dset.Rows(0).Item("PaidDailyAuto"))
            PaidFromBranch = IIf(IsDBNull(dset.Rows(0).Item("PaidFromBranch")), 0, dset.Rows(0).Item("PaidFromBranch"))
            dset = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses FillProperties for every column except "auto", which is never written here. Zero
    ''' numbers and empty strings in the guarded columns are stored as DBNull. For example,
    ''' CrossingType 0 is saved as null and reads back as 0. Precondition: rsMain has a row 0.
    ''' </summary>
    Private Sub FillRs()
        Dim rs As DataTable
        Try
            rs = rsMain
            rs.Rows(0).Item("ConstBkCode") = IIf(ConstBkCode = 0, DBNull.Value, ConstBkCode)
            rs.Rows(0).Item("ConstBrCode") = IIf(ConstBrCode = 0, DBNull.Value, ConstBrCode)
            rs.Rows(0).Item("InstrumentAlpha") = IIf(InstrumentAlpha = "", DBNull.Value, InstrumentAlpha)
            rs.Rows(0).Item("InstrumentNumber") = IIf(InstrumentNumber = 0, DBNull.Value, InstrumentNumber)
            ' Written unconverted, so whatever object the caller assigned (date, DBNull or other)
            ' goes straight to the column.
            rs.Rows(0).Item("InstrumentDate") = InstrumentDate
            rs.Rows(0).Item("InstrumentAmount") = IIf(InstrumentAmount = 0, DBNull.Value, InstrumentAmount)
            rs.Rows(0).Item("Favouring") = IIf(Favouring = "", DBNull.Value, Favouring)
            rs.Rows(0).Item("RemtBkCode") = IIf(RemtBkCode = 0, DBNull.Value, RemtBkCode)
            rs.Rows(0).Item("RemtBrCode") = IIf(RemtBrCode = 0, DBNull.Value, RemtBrCode)
            rs.Rows(0).Item("CrossingType") = IIf(CrossingType = 0, DBNull.Value, CrossingType)
            rs.Rows(0).Item("CashTransfer") = IIf(CashTransfer = "", DBNull.Value, CashTransfer)
            rs.Rows(0).Item("RemmiterName") = IIf(RemmiterName = "", DBNull.Value, RemmiterName)
            rs.Rows(0).Item("BranchCode") = IIf(IsDBNull(BranchCode), 0, BranchCode)
            rs.Rows(0).Item("AcNo") = IIf(IsDBNull(Acno), 0, Acno)
            ' Dates pass through and any other value becomes DBNull, so the "" that FillProperties
            ' may have stored becomes null again.
            rs.Rows(0).Item("ImportDate") = IIf(IsDate(ImportDate), ImportDate, DBNull.Value)

            rs.Rows(0).Item("IsPaid") = IIf(IsDBNull(IsPaid), 0, IsPaid)
            rs.Rows(0).Item("PaidDate") = IIf(IsDate(PaidDate), PaidDate, DBNull.Value)
            rs.Rows(0).Item("PaidDailyAuto") = IIf(IsDBNull(PaidDailyAuto), DBNull.Value, PaidDailyAuto)
            rs.Rows(0).Item("PaidFromBranch") = IIf(IsDBNull(PaidFromBranch), DBNull.Value, PaidFromBranch)
            rs = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the data layer gives back at least one row. Otherwise the function falls
    ''' through and returns False; rsMain then holds the empty table, and the properties keep their
    ''' previous values.
    ''' </summary>
    Public Function GetRecord(ByRef AutoID As Integer) As Boolean
        Dim rsData As Solroza.Banking.CBS.CBSData.dConstituentDDChq
        Try
            rsData = New Solroza.Banking.CBS.CBSData.dConstituentDDChq
            ' The second argument is passed as an empty string.
            rsMain = rsData.GetRecord(AutoID, "")

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            rsData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current property values and returns the data layer's result. Exceptions are
    ''' wrapped by LANVOVEXError rather than reported through ErrorStr.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim rsData As Solroza.Banking.CBS.CBSData.dConstituentDDChq
        Dim rsRow As DataRow
        Dim Result As Boolean
        Try
            rsData = New Solroza.Banking.CBS.CBSData.dConstituentDDChq

            If UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' The table returned for AutoID 0 becomes rsMain and supplies the columns that
                ' FillRs writes by name.
                GetRecord(0)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' FillRs writes to Rows(0), which is this new row only when the AutoID 0 lookup
                ' returned no rows.
                rsRow = rsMain.NewRow
                rsMain.Rows.Add(rsRow)

            End If

            ' In update mode rsMain must already hold the record from GetRecord.
            FillRs()
            ' The data layer receives the whole table, including the new or edited row.
            Result = rsData.InsertUpdateRecord(rsMain)
            If Result = True Then
            Else
                ' On a False result, the text for Msg0390 replaces anything already in ErrorStr.
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0390") 'Error Occured while Inserting/updating Record
            End If
            Return Result
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            rsData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works like GetRecord but searches by instrument number. If several rows match, only the
    ''' first fills the properties, although rsMain keeps all of them.
    ''' </summary>
    Public Function GetRecordByInstrumentNumber(ByVal pInstrumentNumber As Integer) As Boolean
        Dim rsData As Solroza.Banking.CBS.CBSData.dConstituentDDChq
        Try
            rsData = New Solroza.Banking.CBS.CBSData.dConstituentDDChq
            rsMain = rsData.GetRecordByInstrumentNumber(pInstrumentNumber)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByInstrumentNumber", gModuleName)
        Finally
            rsData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs every check rather than stopping at the first failure, so one call can report several
    ''' problems. For example, InstrumentAmount 0 and InstrumentNumber 0 add both Msg0392 and
    ''' Msg0393, then the bank and branch checks still run.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim bConstituentBank As bConstituentBank
        Dim bConstituentBranch As bConstituentBranch
        Dim Result As Boolean = True
        ErrorStr = ""
        Try
            bConstituentBranch = New bConstituentBranch
            bConstituentBank = New bConstituentBank

            ' The number is looked up without touching rsMain or the properties, so the later
            ' checks test the values the caller set. Any other stored row with this number fails;
            ' the record being edited (same AutoID) is ignored.
            Dim rsDup As DataTable = (New Solroza.Banking.CBS.CBSData.dConstituentDDChq).GetRecordByInstrumentNumber(InstrumentNumber)
            ' The filter is built from the current AutoID. For example, with AutoID 15, matching
            ' rows with auto 15 and 22 leave one row (22), which is reported as a duplicate. A
            ' match on row 15 alone passes.
            If rsDup.Select("auto <> " & AutoID).Length > 0 Then
                ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0391") & "|" 'Instrument Number Already Issue
                Result = False
            End If

            If InstrumentAmount = 0 Then
                ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0392") & "|" 'Instrument Amount Cannot be zero
                Result = False
            End If

            ' A zero number still goes through the duplicate lookup above first, so it can add
            ' that message too.
            If InstrumentNumber = 0 Then
                ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0393") & "|" 'Instrumentnumber Cannot Be Zero
                Result = False
            End If

            ' CShort throws OverflowException above 32767. For example, ConstBkCode 40000 never
            ' reaches the lookup and surfaces through LANVOVEXError instead of as a message.
            If bConstituentBank.GetRecord(CShort(ConstBkCode)) = False Then
                ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0394") & "|" 'Invalid ConstBkCode
                Result = False
            End If

            ' The branch is looked up under the bank code, uncast, so a branch code counts as
            ' valid only within that bank. It is checked even after the bank check fails, which
            ' can add both messages.
            If bConstituentBranch.GetRecord(ConstBkCode, ConstBrCode) = False Then
                ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0395") & "|"  'Invalid ConstBrCode
                Result = False
            End If

            ' True only when no check appended a message.
            Return Result

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            ' The lookup objects are released whether validation returned normally or threw.
            bConstituentBank = Nothing
            bConstituentBranch = Nothing
        End Try
    End Function

End Class
