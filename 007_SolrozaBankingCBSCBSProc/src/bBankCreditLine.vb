' Holds one bank credit line row as typed fields and moves it between those fields and a one-row
' DataTable supplied by dBankCreditLine. It adds a sanction-limit rule, a change-history rule and
' a maker-checker rule on top. GetRecord loads rsMain and copies it into the fields through
' FillProperties. InsertUpdateRecord checks the limit, logs differences through RecordChanges when
' modifying, copies the fields back with FillRs and saves. PassRejectCreditLine reloads a line and
' either confirms it or rolls a correction back from change history. The remaining public
' functions forward list and report queries to the data layer.
Option Strict Off
Option Explicit On

#Region "Imports"

Imports System
Imports System.Data
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

#End Region

''' <summary>
''' Business object for one credit line. rsMain is the shared state. It must be loaded by GetRecord,
''' or created by InsertUpdateRecord in insert mode, before FillRs, RecordChanges or the rejection
''' rollback touch Rows(0). Each of those indexes the first row directly and fails on an empty or
''' missing table. Callers set BranchID, iCorrectionBatchID and CorrectionOpr before using the
''' correction paths.
''' </summary>
Public Class bBankCreditLine
    Inherits BusinessCommon

#Region "Private Constants"

    ''' <summary>
    ''' Module name handed to LANVOVEXError in every catch block together with the method name, so a
    ''' rethrown error carries where in this class it began.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBankCreditLine"

#End Region


#Region "Class Member Declarations"

    ''' <summary>
    ''' Record key. GetRecord and PassRejectCreditLine load by it, and RecordChanges passes it to
    ''' AddChanges as the record the history entry belongs to. FillRs does not write it back, so the
    ''' key in rsMain stays as the data layer set it.
    ''' </summary>
    Private mvarAuto As Integer

    ''' <summary>
    ''' Title text. A null column loads as an empty string, FillRs saves an empty string as null,
    ''' and RecordChanges compares through ToString, so null and empty are treated as the same value
    ''' throughout.
    ''' </summary>
    Private mvarTitle As String

    'local variable(s) to hold property value(s) 
    Private mvarPurpose1From As Short

    'local variable(s) to hold property value(s) 
    Private mvarPurpose1To As Short

    'local variable(s) to hold property value(s) 
    Private mvarPurpose2From As Short

    'local variable(s) to hold property value(s) 
    Private mvarPurpose2To As Short

    'local variable(s) to hold property value(s) 
    Private mvarPurpose3From As Short

    'local variable(s) to hold property value(s) 
    Private mvarPurpose3To As Short

    'local variable(s) to hold property value(s) 
    Private mvarIndustry1From As Short

    'local variable(s) to hold property value(s) 
    Private mvarIndustry1To As Short

    'local variable(s) to hold property value(s) 
    Private mvarIndustry2From As Short

    'local variable(s) to hold property value(s) 
    Private mvarIndustry2To As Short

    'local variable(s) to hold property value(s) 
    Private mvarIndustry3From As Short

    'local variable(s) to hold property value(s) 
    Private mvarIndustry3To As Short

    'local variable(s) to hold property value(s) 
    Private mvarScheme1From As Short

    'local variable(s) to hold property value(s) 
    Private mvarScheme1To As Short

    'local variable(s) to hold property value(s) 
    Private mvarScheme2From As Short

    'local variable(s) to hold property value(s) 
    Private mvarScheme2To As Short

    'local variable(s) to hold property value(s) 
    Private mvarScheme3From As Short

    'local variable(s) to hold property value(s) 
    Private mvarScheme3To As Short

    'local variable(s) to hold property value(s) 
    Private mvarAmount As Decimal

    'local variable(s) to hold property value(s) 
    Private mvarStartDate As Object

    'local variable(s) to hold property value(s) 
    Private mvarEndDate As Object

    'local variable(s) to hold property value(s) 
    Private mvarUsedAmount As Decimal

    'local variable(s) to hold property value(s) 
    Private mvarStatus As Short

    'local variable(s) to hold property value(s) 
    Private mvarSanctionDate As Object

    'local variable(s) to hold property value(s) 
    Private mvarRemarks As String

    'local variable(s) to hold property value(s) 
    Private mvarAuthorised As Short

    'local variable(s) to hold property value(s) 
    Private mvarCreateDate As Object

    'local variable(s) to hold property value(s) 
    Private mvarLastModifiedDate As Object

    'local variable(s) to hold property value(s) 
    Private mvarOperator1 As Integer

    'local variable(s) to hold property value(s) 
    Private mvarSupervisor As Integer

    'local variable(s) to hold property value(s) 
    Private mvarNonFundAmount As Decimal

    ''' <summary>
    ''' Used portion of the non-fund amount. FillProperties loads null as 0 and FillRs writes the
    ''' value back unchanged, with no zero-to-null mapping, unlike the code and ID fields.
    ''' </summary>
    Private mvarUsedNonFundAmt As Decimal

    'local variable(s) to hold property value(s) 
    Private mvarMargin As Decimal

    ''' <summary>
    ''' Edit intent set by the caller, separate from the UpdateMode argument of InsertUpdateRecord.
    ''' Only AcAddEditEnum.Modify makes that method log field changes and reset authorisation,
    ''' whatever UpdateMode says.
    ''' </summary>
    Public AddEdit As AcAddEditEnum

    ''' <summary>
    ''' Change-history batch number. RecordChanges draws a new one from bRunningNumbers when this is
    ''' 0 and sets it back to 0 when done. PassRejectCreditLine reads it as the batch to roll back
    ''' or confirm, so the caller must set it before a correction is passed or rejected.
    ''' </summary>
    Public iCorrectionBatchID As Integer
    ''' <summary>
    ''' Branch key sent with every change-history call in RecordChanges, in the rejection rollback
    ''' and in UpdateCorrectionBatch. It is never loaded from the row, so the caller sets it.
    ''' </summary>
    Public BranchID As Integer

    ''' <summary>
    ''' Operator who entered a correction. RecordChanges stamps each history entry with it, and
    ''' passing a correction is refused when it equals the supervisor ID.
    ''' </summary>
    Private mvarCorrectionOpr As Integer

    'local variable(s) to hold property value(s) 
    Private mvarCorrectionSpr As Integer

    ''' <summary>
    ''' Shadow used amount. It is loaded with null as 0, saved unchanged and not compared by
    ''' RecordChanges.
    ''' </summary>
    Private mvarShadowUsedAmt As Decimal

    ''' <summary>
    ''' Amount as loaded by the last GetRecord that found a row. In update mode, the limit check in
    ''' InsertUpdateRecord subtracts it from the day's total so the line's previous amount is not
    ''' counted twice. It stays 0 when no record was loaded.
    ''' </summary>
    Private OldAmount As Decimal
    ''' <summary>
    ''' Currency code. A null column loads as an empty string, but FillRs writes the string back as
    ''' it is, so an empty code is saved as an empty string rather than null.
    ''' </summary>
    Private mvarCurrencyCode As String

    ''' <summary>
    ''' One-row table that carries the record between the data layer and the fields. FillProperties
    ''' and RecordChanges read its Rows(0), FillRs and the rejection rollback write it, and then the
    ''' whole table is handed to dBankCreditLine.InsertUpdateRecord.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Message text for the caller. InsertUpdateRecord overwrites it when the limit is exceeded,
    ''' while PassRejectCreditLine appends to it with a pipe after each message, so refusals
    ''' accumulate until the caller clears it.
    ''' </summary>
    Public ErrorStr As String

#End Region

#Region "Class Property Declarations"

    ''' <summary>
    ''' Key of the record. Setting it loads nothing; GetRecord does the loading.
    ''' </summary>
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' Lower bound of the first purpose code range. All three Purpose, Industry and Scheme pairs
    ''' share the same rules: 0 stands for no value and is saved as null by FillRs, and
    ''' RecordChanges describes each change through gStatisticsDescr with the matching statistic
    ''' category.
    ''' </summary>
    Public Property Purpose1From() As Short
        Get
            Purpose1From = mvarPurpose1From
        End Get
        Set(ByVal Value As Short)
            mvarPurpose1From = Value
        End Set
    End Property

    ''' <summary>
    ''' Paired with Purpose1From. A 0 here is saved as null like the other bounds.
    ''' </summary>
    Public Property Purpose1To() As Short
        Get
            Purpose1To = mvarPurpose1To
        End Get
        Set(ByVal Value As Short)
            mvarPurpose1To = Value
        End Set
    End Property

    Public Property Purpose2From() As Short
        Get
            Purpose2From = mvarPurpose2From
        End Get
        Set(ByVal Value As Short)
            mvarPurpose2From = Value
        End Set
    End Property

    Public Property Purpose2To() As Short
        Get
            Purpose2To = mvarPurpose2To
        End Get
        Set(ByVal Value As Short)
            mvarPurpose2To = Value
        End Set
    End Property

    Public Property Purpose3From() As Short
        Get
            Purpose3From = mvarPurpose3From
        End Get
        Set(ByVal Value As Short)
            mvarPurpose3From = Value
        End Set
    End Property

    Public Property Purpose3To() As Short
        Get
            Purpose3To = mvarPurpose3To
        End Get
        Set(ByVal Value As Short)
            mvarPurpose3To = Value
        End Set
    End Property

    ''' <summary>
    ''' Industry bounds are described in change history under the Industry statistic category.
    ''' </summary>
    Public Property Industry1From() As Short
        Get
            Industry1From = mvarIndustry1From
        End Get
        Set(ByVal Value As Short)
            mvarIndustry1From = Value
        End Set
    End Property

    Public Property Industry1To() As Short
        Get
            Industry1To = mvarIndustry1To
        End Get
        Set(ByVal Value As Short)
            mvarIndustry1To = Value
        End Set
    End Property

    Public Property Industry2From() As Short
        Get
            Industry2From = mvarIndustry2From
        End Get
        Set(ByVal Value As Short)
            mvarIndustry2From = Value
        End Set
    End Property

    Public Property Industry2To() As Short
        Get
            Industry2To = mvarIndustry2To
        End Get
        Set(ByVal Value As Short)
            mvarIndustry2To = Value
        End Set
    End Property

    Public Property Industry3From() As Short
        Get
            Industry3From = mvarIndustry3From
        End Get
        Set(ByVal Value As Short)
            mvarIndustry3From = Value
        End Set
    End Property

    Public Property Industry3To() As Short
        Get
            Industry3To = mvarIndustry3To
        End Get
        Set(ByVal Value As Short)
            mvarIndustry3To = Value
        End Set
    End Property

    ''' <summary>
    ''' Scheme bounds use the Scheme statistic category for their change-history descriptions.
    ''' </summary>
    Public Property Scheme1From() As Short
        Get
            Scheme1From = mvarScheme1From
        End Get
        Set(ByVal Value As Short)
            mvarScheme1From = Value
        End Set
    End Property

    Public Property Scheme1To() As Short
        Get
            Scheme1To = mvarScheme1To
        End Get
        Set(ByVal Value As Short)
            mvarScheme1To = Value
        End Set
    End Property

    Public Property Scheme2From() As Short
        Get
            Scheme2From = mvarScheme2From
        End Get
        Set(ByVal Value As Short)
            mvarScheme2From = Value
        End Set
    End Property

    Public Property Scheme2To() As Short
        Get
            Scheme2To = mvarScheme2To
        End Get
        Set(ByVal Value As Short)
            mvarScheme2To = Value
        End Set
    End Property

    Public Property Scheme3From() As Short
        Get
            Scheme3From = mvarScheme3From
        End Get
        Set(ByVal Value As Short)
            mvarScheme3From = Value
        End Set
    End Property

    Public Property Scheme3To() As Short
        Get
            Scheme3To = mvarScheme3To
        End Get
        Set(ByVal Value As Short)
            mvarScheme3To = Value
        End Set
    End Property

    ''' <summary>
    ''' Sanctioned amount. A positive value triggers the total sanction limit check in
    ''' InsertUpdateRecord, and zero or negative skips it. GetRecord copies the loaded value into
    ''' OldAmount.
    ''' </summary>
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object so it can hold DBNull.Value for a missing date. FillRs writes it to the row as
    ''' is, and RecordChanges handles null on either side through IsDateNull.
    ''' </summary>
    Public Property Startdate() As Object
        Get
            Startdate = mvarStartDate
        End Get
        Set(ByVal Value As Object)
            mvarStartDate = Value
        End Set
    End Property

    Public Property EndDate() As Object
        Get
            EndDate = mvarEndDate
        End Get
        Set(ByVal Value As Object)
            mvarEndDate = Value
        End Set
    End Property

    Public Property UsedAmount() As Decimal
        Get
            UsedAmount = mvarUsedAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarUsedAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Status value. Rejecting a record whose Authorised is 1 sets it to
    ''' BankCrLineStatusEnum.TransactionDeleted.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property SanctionDate() As Object
        Get
            SanctionDate = mvarSanctionDate
        End Get
        Set(ByVal Value As Object)
            mvarSanctionDate = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Authorisation value. PassRejectCreditLine acts only on 1 and 2: it resolves 1 with
    ''' Supervisor checked against Operator1, and 2 with CorrectionSpr checked against CorrectionOpr
    ''' through the correction batch. InsertUpdateRecord sets it to 0 on insert and on modify.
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
    ''' Set to the working date when InsertUpdateRecord inserts. FillRs saves Nothing here as null.
    ''' </summary>
    Public Property CreateDate() As Object
        Get
            CreateDate = mvarCreateDate
        End Get
        Set(ByVal Value As Object)
            mvarCreateDate = Value
        End Set
    End Property

    Public Property LastModifiedDate() As Object
        Get
            LastModifiedDate = mvarLastModifiedDate
        End Get
        Set(ByVal Value As Object)
            mvarLastModifiedDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the Operator column. Passing a record whose Authorised is 1 is refused when the
    ''' supervisor ID equals this value.
    ''' </summary>
    Public Property Operator1() As Integer
        Get
            Operator1 = mvarOperator1
        End Get
        Set(ByVal Value As Integer)
            mvarOperator1 = Value
        End Set
    End Property


    Public Property TITLE() As String
        Get
            TITLE = mvarTitle
        End Get
        Set(ByVal Value As String)
            mvarTitle = Value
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
    ''' Non-fund amount, loaded with null as 0 and written back unchanged. The limit check in
    ''' InsertUpdateRecord does not include it.
    ''' </summary>
    Public Property NonFundAmount() As Decimal
        Get
            NonFundAmount = mvarNonFundAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarNonFundAmount = Value
        End Set
    End Property

    Public Property UsedNonFundAmt() As Decimal
        Get
            UsedNonFundAmt = mvarUsedNonFundAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarUsedNonFundAmt = Value
        End Set
    End Property

    ''' <summary>
    ''' Margin, loaded with null as 0 and written back unchanged. RecordChanges does not compare it.
    ''' </summary>
    Public Property Margin() As Decimal
        Get
            Margin = mvarMargin
        End Get
        Set(ByVal Value As Decimal)
            mvarMargin = Value
        End Set
    End Property

    Public Property CorrectionOpr() As Integer
        Get
            CorrectionOpr = mvarCorrectionOpr
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionOpr = Value
        End Set
    End Property

    ''' <summary>
    ''' Set to the approving or rejecting supervisor on the correction paths of
    ''' PassRejectCreditLine.
    ''' </summary>
    Public Property CorrectionSpr() As Integer
        Get
            CorrectionSpr = mvarCorrectionSpr
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionSpr = Value
        End Set
    End Property

    Public Property ShadowUsedAmt() As Decimal
        Get
            ShadowUsedAmt = mvarShadowUsedAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarShadowUsedAmt = Value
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

#End Region

#Region "Utility Functions"

    ''' <summary>
    ''' Runs after GetRecord finds a row and after a successful save, so the fields then match the
    ''' table as written. Rows beyond the first are ignored.
    ''' </summary>
    Private Sub FillProperties()
        Try

            With rsMain
                ' Every column of row 0 is read. A null number becomes 0, a null string
                ' becomes "" and a null date stays DBNull.Value. With Option Strict Off the
                ' Object from IIf is narrowed to the field's type at run time, so a stored
                ' value outside Short range throws here and is rethrown through LANVOVEXError. IIf
                ' evaluates both branches, which is harmless because reading a null cell does
                ' not throw. rsMain must hold at least one row.
                mvarAuto = IIf(IsDBNull(.Rows(0).Item("Auto")) = True, 0, .Rows(0).Item("Auto"))
                mvarTitle = IIf(IsDBNull(.Rows(0).Item("Title")) = True, "", .Rows(0).Item("Title"))
                mvarPurpose1From = IIf(IsDBNull(.Rows(0).Item("Purpose1From")) = True, 0, .Rows(0).Item("Purpose1From"))
                mvarPurpose1To = IIf(IsDBNull(.Rows(0).Item("Purpose1To")) = True, 0, .Rows(0).Item("Purpose1To"))
                mvarPurpose2From = IIf(IsDBNull(.Rows(0).Item("Purpose2From")) = True, 0, .Rows(0).Item("Purpose2From"))
                mvarPurpose2To = IIf(IsDBNull(.Rows(0).Item("Purpose2To")) = True, 0, .Rows(0).Item("Purpose2To"))
                mvarPurpose3From = IIf(IsDBNull(.Rows(0).Item("Purpose3From")) = True, 0, .Rows(0).Item("Purpose3From"))
                mvarPurpose3To = IIf(IsDBNull(.Rows(0).Item("Purpose3To")) = True, 0, .Rows(0).Item("Purpose3To"))
                mvarIndustry1From = IIf(IsDBNull(.Rows(0).Item("Industry1From")) = True, 0, .Rows(0).Item("Industry1From"))
                mvarIndustry1To = IIf(IsDBNull(.Rows(0).Item("Industry1To")) = True, 0, .Rows(0).Item("Industry1To"))
                mvarIndustry2From = IIf(IsDBNull(.Rows(0).Item("Industry2From")) = True, 0, .Rows(0).Item("Industry2From"))
                mvarIndustry2To = IIf(IsDBNull(.Rows(0).Item("Industry2To")) = True, 0, .Rows(0).Item("Industry2To"))
                mvarIndustry3From = IIf(IsDBNull(.Rows(0).Item("Industry3From")) = True, 0, .Rows(0).Item("Industry3From"))
                mvarIndustry3To = IIf(IsDBNull(.Rows(0).Item("Industry3To")) = True, 0, .Rows(0).Item("Industry3To"))
                mvarScheme1From = IIf(IsDBNull(.Rows(0).Item("Scheme1From")) = True, 0, .Rows(0).Item("Scheme1From"))
                mvarScheme1To = IIf(IsDBNull(.Rows(0).Item("Scheme1To")) = True, 0, .Rows(0).Item("Scheme1To"))
                mvarScheme2From = IIf(IsDBNull(.Rows(0).Item("Scheme2From")) = True, 0, .Rows(0).Item("Scheme2From"))
                mvarScheme2To = IIf(IsDBNull(.Rows(0).Item("Scheme2To")) = True, 0, .Rows(0).Item("Scheme2To"))
                mvarScheme3From = IIf(IsDBNull(.Rows(0).Item("Scheme3From")) = True, 0, .Rows(0).Item("Scheme3From"))
                mvarScheme3To = IIf(IsDBNull(.Rows(0).Item("Scheme3To")) = True, 0, .Rows(0).Item("Scheme3To"))
                mvarAmount = IIf(IsDBNull(.Rows(0).Item("Amount")) = True, 0, .Rows(0).Item("Amount"))
                mvarStartDate = IIf(IsDBNull(.Rows(0).Item("StartDate")) = True, DBNull.Value, .Rows(0).Item("StartDate"))
                mvarEndDate = IIf(IsDBNull(.Rows(0).Item("EndDate")) = True, DBNull.Value, .Rows(0).Item("EndDate"))
                mvarUsedAmount = IIf(IsDBNull(.Rows(0).Item("UsedAmount")) = True, 0, .Rows(0).Item("UsedAmount"))
                mvarStatus = IIf(IsDBNull(.Rows(0).Item("Status")) = True, 0, .Rows(0).Item("Status"))
                mvarSanctionDate = IIf(IsDBNull(.Rows(0).Item("SanctionDate")) = True, DBNull.Value, .Rows(0).Item("SanctionDate"))
                mvarRemarks = IIf(IsDBNull(.Rows(0).Item("Remarks")) = True, "", .Rows(0).Item("Remarks"))
                mvarAuthorised = IIf(IsDBNull(.Rows(0).Item("Authorised")) = True, 0, .Rows(0).Item("Authorised"))
                mvarCreateDate = IIf(IsDBNull(.Rows(0).Item("CreateDate")) = True, DBNull.Value, .Rows(0).Item("CreateDate"))
                mvarLastModifiedDate = IIf(IsDBNull(.Rows(0).Item("LastModifiedDate")) = True, DBNull.Value, .Rows(0).Item("LastModifiedDate"))
                ' The column is named Operator while the field is mvarOperator1. FillRs writes it
                ' back to the same column.
                mvarOperator1 = IIf(IsDBNull(.Rows(0).Item("Operator")) = True, 0, .Rows(0).Item("Operator"))
                mvarSupervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")) = True, 0, .Rows(0).Item("Supervisor"))
                ' Authorised is read a second time with 1 as the null default, and this later
                ' assignment wins. A null Authorised therefore loads as 1, which
                ' PassRejectCreditLine handles on its Authorised = 1 branches.
                mvarAuthorised = IIf(IsDBNull(.Rows(0).Item("Authorised")) = True, 1, .Rows(0).Item("Authorised"))
                mvarNonFundAmount = IIf(IsDBNull(.Rows(0).Item("NonFundAmount")) = True, 0, .Rows(0).Item("NonFundAmount"))
                mvarUsedNonFundAmt = IIf(IsDBNull(.Rows(0).Item("UsedNonFundAmt")) = True, 0, .Rows(0).Item("UsedNonFundAmt"))
                mvarMargin = IIf(IsDBNull(.Rows(0).Item("Margin")) = True, 0, .Rows(0).Item("Margin"))
                mvarCorrectionOpr = IIf(IsDBNull(.Rows(0).Item("CorrectionOpr")) = True, 0, .Rows(0).Item("CorrectionOpr"))
                mvarCorrectionSpr = IIf(IsDBNull(.Rows(0).Item("CorrectionSpr")) = True, 0, .Rows(0).Item("CorrectionSpr"))
                mvarShadowUsedAmt = IIf(IsDBNull(.Rows(0).Item("ShadowUsedAmt")) = True, 0, .Rows(0).Item("ShadowUsedAmt"))
                mvarCurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")) = True, "", .Rows(0).Item("CurrencyCode"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the fields into Rows(0) of rsMain, the reverse of FillProperties. It must run after
    ''' every property change and before the table is handed to dBankCreditLine.InsertUpdateRecord.
    ''' Code fields, IDs and strings holding 0 or an empty string are written as null, while
    ''' amounts, Status and CurrencyCode go in unchanged. Example: a null Purpose2From loads as 0
    ''' and FillRs turns that 0 back into null, so the column stays null. A stored 0 would also come
    ''' back as null.
    ''' </summary>
    Private Sub FillRs()
        Dim myRow As DataRow
        Try
            With rsMain
                myRow = .Rows(0)
                myRow.Item("Purpose1From") = IIf(mvarPurpose1From = 0, DBNull.Value, mvarPurpose1From)
                myRow.Item("Purpose1To") = IIf(mvarPurpose1To = 0, DBNull.Value, mvarPurpose1To)
                myRow.Item("Purpose2From") = IIf(mvarPurpose2From = 0, DBNull.Value, mvarPurpose2From)
                myRow.Item("Purpose2To") = IIf(mvarPurpose2To = 0, DBNull.Value, mvarPurpose2To)
                myRow.Item("Purpose3From") = IIf(mvarPurpose3From = 0, DBNull.Value, mvarPurpose3From)
                myRow.Item("Purpose3To") = IIf(mvarPurpose3To = 0, DBNull.Value, mvarPurpose3To)
                myRow.Item("Industry1From") = IIf(mvarIndustry1From = 0, DBNull.Value, mvarIndustry1From)
                myRow.Item("Industry1To") = IIf(mvarIndustry1To = 0, DBNull.Value, mvarIndustry1To)
                myRow.Item("Industry2From") = IIf(mvarIndustry2From = 0, DBNull.Value, mvarIndustry2From)
                myRow.Item("Industry2To") = IIf(mvarIndustry2To = 0, DBNull.Value, mvarIndustry2To)
                myRow.Item("Industry3From") = IIf(mvarIndustry3From = 0, DBNull.Value, mvarIndustry3From)
                myRow.Item("Industry3To") = IIf(mvarIndustry3To = 0, DBNull.Value, mvarIndustry3To)
                myRow.Item("Scheme1From") = IIf(mvarScheme1From = 0, DBNull.Value, mvarScheme1From)
                myRow.Item("Scheme1To") = IIf(mvarScheme1To = 0, DBNull.Value, mvarScheme1To)
                myRow.Item("Scheme2From") = IIf(mvarScheme2From = 0, DBNull.Value, mvarScheme2From)
                myRow.Item("Scheme2To") = IIf(mvarScheme2To = 0, DBNull.Value, mvarScheme2To)
                myRow.Item("Scheme3From") = IIf(mvarScheme3From = 0, DBNull.Value, mvarScheme3From)
                myRow.Item("Scheme3To") = IIf(mvarScheme3To = 0, DBNull.Value, mvarScheme3To)
                myRow.Item("Amount") = mvarAmount
                ' Dates are Object fields written without conversion, so the DBNull.Value kept by
                ' FillProperties goes back as null.
                myRow.Item("StartDate") = mvarStartDate
                myRow.Item("EndDate") = mvarEndDate
                myRow.Item("UsedAmount") = mvarUsedAmount
                myRow.Item("Status") = mvarStatus
                myRow.Item("SanctionDate") = mvarSanctionDate
                myRow.Item("Remarks") = IIf(mvarRemarks = "", DBNull.Value, mvarRemarks)
                ' The plain assignment of the same column further down overwrites this null
                ' mapping, so Authorised is always stored as its numeric value, 0 included.
                myRow.Item("Authorised") = IIf(mvarAuthorised = 0, DBNull.Value, mvarAuthorised)
                ' IsNothing covers a field never set on this instance. A DBNull already held
                ' passes through as null either way.
                myRow.Item("CreateDate") = IIf(IsNothing(mvarCreateDate), DBNull.Value, mvarCreateDate)
                myRow.Item("LastModifiedDate") = IIf(IsNothing(mvarLastModifiedDate), DBNull.Value, mvarLastModifiedDate)
                myRow.Item("Operator") = IIf(mvarOperator1 = 0, DBNull.Value, mvarOperator1)
                myRow.Item("Supervisor") = IIf(mvarSupervisor = 0, DBNull.Value, mvarSupervisor)
                myRow.Item("Authorised") = mvarAuthorised
                myRow.Item("Title") = IIf(mvarTitle = "", DBNull.Value, mvarTitle)
                myRow.Item("NonFundAmount") = mvarNonFundAmount
                myRow.Item("UsedNonFundAmt") = mvarUsedNonFundAmt
                myRow.Item("Margin") = mvarMargin
                myRow.Item("CorrectionOpr") = IIf(mvarCorrectionOpr = 0, DBNull.Value, mvarCorrectionOpr)
                myRow.Item("CorrectionSpr") = IIf(mvarCorrectionSpr = 0, DBNull.Value, mvarCorrectionSpr)
                myRow.Item("ShadowUsedAmt") = mvarShadowUsedAmt
                ' Unlike Title and Remarks, an empty currency code is not turned into null.
                myRow.Item("CurrencyCode") = mvarCurrencyCode


            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the line with key lgAuto through dBankCreditLine, replacing rsMain whatever the
    ''' outcome. When a row comes back, the fields are filled, OldAmount keeps the amount for the
    ''' later limit check, and the result is True. With no rows the result is False and the fields
    ''' keep their previous values, while rsMain holds the empty result.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer) As Boolean
        Dim objDb As dBankCreditLine
        Try

            objDb = New dBankCreditLine()
            rsMain = objDb.GetRecord(lgAuto, "")
            ' Under Option Strict Off the row count is used as a condition, so any non-zero count
            ' means found.
            If rsMain.Rows.Count Then
                FillProperties()
                OldAmount = Amount
                Return True
            End If
            objDb = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Validates and saves the line, and the order of steps matters. It makes sure a row exists,
    ''' checks the amount against the bank-wide sanction limit, logs changes while rsMain still
    ''' holds the old values, and only then copies the fields into the row and saves. It returns
    ''' False with ErrorStr set when the limit would be exceeded, otherwise the data layer's result.
    ''' UpdateMode is passed by reference, but this method does not change it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim objDb As dBankCreditLine
        Dim dtWorkingDate As Object
        Dim CurrTotalLimit As Double
        Dim TotalUsedAmountInWorkingDate As Double
        Dim boSuccess As Boolean

        Try
            ' The working date, not the system clock, stamps CreateDate and LastModifiedDate.
            dtWorkingDate = FetchWorkingDate(0)

            objDb = New dBankCreditLine()


            ' A new row is needed on insert and whenever nothing was loaded before. Or evaluates
            ' both sides, and neither side can throw here.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' GetRecord(0) swaps in the table the data layer returns for key 0, which supplies
                ' the column layout that NewRow copies.
                GetRecord(0)
                ' Set after GetRecord(0) so its FillProperties call cannot overwrite these two
                ' values.
                Authorised = 0
                CreateDate = dtWorkingDate
                Dim row As DataRow = rsMain.NewRow()
                ' FillRs writes into Rows(0), so the table needs at least one row before it runs.
                ' This appended row is that row when the table came back empty.
                rsMain.Rows.Add(row)
            End If


            ' The limit check applies only to positive amounts.
            If Amount > 0 Then
                Dim BankParameters As New bBankParameters
                ' With no bank parameter record the limit is 0, so any positive amount fails the
                ' check below.
                If BankParameters.GetRecord Then
                    CurrTotalLimit = CType(BankParameters.TotalLimitForSanction, Double)
                Else
                    CurrTotalLimit = 0
                End If

                BankParameters = Nothing

                'get credit line total used for working date
                TotalUsedAmountInWorkingDate = objDb.GetTotalUsedAmount()

                ' On update the day's total already includes this line's amount as loaded, so
                ' OldAmount is taken out before the new amount is added.
                If UpdateMode = DataUpdateEnum.Update Then
                    TotalUsedAmountInWorkingDate = TotalUsedAmountInWorkingDate - OldAmount
                End If

                ' Example: with a limit of 1,000,000, a day total of 900,000, OldAmount 200,000
                ' and a new Amount of 250,000 in update mode, the sum is 700,000 + 250,000 =
                ' 950,000, which passes. The same amount on insert gives 1,150,000 and is refused.
                ' A total exactly equal to the limit passes because the test is strictly greater
                ' than.
                If (TotalUsedAmountInWorkingDate + Amount) > CurrTotalLimit Then
                    boSuccess = False
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0029")
                    ' Exit Function leaves the Boolean result at its default False, and nothing is
                    ' saved.
                    Exit Function
                End If
            End If

            ' RecordChanges must run before FillRs. It compares Rows(0), which still holds the
            ' values last loaded, with the edited properties; once FillRs has copied the
            ' properties in, there would be no difference left to log.
            If AddEdit = AcAddEditEnum.Modify Then
                RecordChanges()
                ' A modified line is reset to Authorised 0 and stamped with the working date
                ' before saving.
                Authorised = 0
                LastModifiedDate = dtWorkingDate
            End If

            FillRs()
            ' The data layer receives the whole table, including any rows beyond the first.
            boSuccess = objDb.InsertUpdateRecord(rsMain)
            objDb = Nothing
            If boSuccess Then
                ' Refreshes the fields from rsMain after the save so they reflect the table as
                ' written.
                FillProperties()
            End If
            Return boSuccess
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Returns the data layer's list of lines awaiting the authorisation kind named by pAuthoId. No
    ''' business rule is added here.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pAuthoId As AuthoIDEnum) As DataTable
        Dim objDb As dBankCreditLine

        Try
            objDb = New dBankCreditLine()
            GetUnAuthorisedList = objDb.GetUnAuthorisedList(pAuthoId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Confirms or rejects line lgAuto on behalf of supervisor lgSpr. It reloads the record first,
    ''' so any unsaved property changes on this instance are discarded. It then branches on the
    ''' stored Authorised value: 1 is a direct pass or reject of the line, and 2 is a correction
    ''' held in change-history batch iCorrectionBatchID. Any other Authorised value, a record that
    ''' is not found, or an intPassRej that is neither Pass nor Reject returns False without
    ''' changes.
    ''' </summary>
    Public Function PassRejectCreditLine(ByVal lgAuto As Integer, ByVal lgSpr As Integer, ByVal intPassRej As TransactionPassRejectEnum) As Boolean
        Dim mybChangeHistory As dChangeHistory
        Try
            mybChangeHistory = New dChangeHistory
            PassRejectCreditLine = False

            If GetRecord(lgAuto) Then
                If intPassRej = TransactionPassRejectEnum.Reject Then
                    ' Rejecting a record with Authorised 1 sets status TransactionDeleted and the
                    ' rejecting supervisor in the fields of this instance. The function result on
                    ' this path stays False.
                    If Authorised = 1 Then
                        Authorised = BooleanEnum.BooleanFalse
                        Supervisor = lgSpr
                        Status = BankCrLineStatusEnum.TransactionDeleted
                    ElseIf Authorised = 2 Then
                        Authorised = BooleanEnum.BooleanFalse
                        CorrectionSpr = lgSpr

                        mybChangeHistory = New dChangeHistory
                        ' Rejecting a correction first writes the batch's old values back to the
                        ' record. Only when that save succeeds is the batch marked in change
                        ' history, and the result is the result of that call.
                        If UpdateBankCreditLineOldValuesByRejection(iCorrectionBatchID, lgAuto, BranchID) Then
                            PassRejectCreditLine = mybChangeHistory.UpdateCorrectionBatch(iCorrectionBatchID, BranchID, lgSpr, "", BooleanEnum.BooleanFalse)
                        End If

                    End If
                ElseIf intPassRej = TransactionPassRejectEnum.Pass Then
                    ' Authorised is cleared before the check below, but nothing is saved when the
                    ' check refuses.
                    If Authorised = 1 Then
                        Authorised = 0
                        ' The supervisor may not be the operator who entered the line. The refusal
                        ' message is appended to ErrorStr with a pipe separator.
                        If Operator1 = lgSpr Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0030") & "|"
                            PassRejectCreditLine = False
                            Exit Function
                        End If
                        Supervisor = lgSpr
                        ' FillRs copies the cleared Authorised value and the supervisor into the
                        ' freshly loaded row before it is saved.
                        FillRs()
                        PassRejectCreditLine = New dBankCreditLine().InsertUpdateRecord(rsMain)
                    ElseIf Authorised = 2 Then
                        Authorised = BooleanEnum.BooleanFalse
                        ' For corrections the supervisor is compared with CorrectionOpr instead of
                        ' Operator1.
                        If CorrectionOpr = lgSpr Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0031") & "|"
                            PassRejectCreditLine = False
                            Exit Function
                        End If
                        CorrectionSpr = lgSpr

                        ' A passed correction keeps the values already saved on the line and only
                        ' updates the correction batch in change history. rsMain is not saved on
                        ' this path.
                        PassRejectCreditLine = mybChangeHistory.UpdateCorrectionBatch(iCorrectionBatchID, BranchID, lgSpr, "", BooleanEnum.BooleanFalse)
                    End If
                End If
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectCreditLine", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Forwards to the data layer's report query and returns its table unchanged.
    ''' </summary>
    Public Function GetQueryForReport() As DataTable
        Dim objDb As dBankCreditLine
        Try
            objDb = New dBankCreditLine()
            GetQueryForReport = objDb.GetQueryForReport()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetQueryForReport", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the date range, the category index and the optional scheme, purpose and industry
    ''' ranges straight to RsBankCreditLineForReport. The optional ranges default to 0 and are
    ''' passed by reference, so any change the data layer makes to them reaches the caller's
    ''' variables.
    ''' </summary>
    Public Function RsBankCreditLine( _
    ByVal Stdate As Object _
    , ByVal Endate As Object _
    , ByVal CatIndx As Short _
    , Optional ByRef StScheme As Short = 0 _
    , Optional ByRef EnScheme As Short = 0 _
    , Optional ByRef StPurpose As Short = 0 _
    , Optional ByRef EnPurpose As Short = 0 _
    , Optional ByRef StIndustry As Short = 0 _
    , Optional ByRef EnIndustry As Short = 0 _
    ) As DataTable

        Dim objDb As dBankCreditLine
        Try
            objDb = New dBankCreditLine()
            RsBankCreditLine = objDb.RsBankCreditLineForReport(Stdate, Endate, CatIndx, StScheme, EnScheme, StPurpose, EnPurpose, StIndustry, EnIndustry)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RsBankCreditLine", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the purpose entries for credit line intBankCrLineNo exactly as the data layer gives
    ''' them.
    ''' </summary>
    Public Function GetPurposeList(ByVal intBankCrLineNo As Short) As DataTable
        Dim objDb As dBankCreditLine

        Try
            objDb = New dBankCreditLine()
            GetPurposeList = objDb.GetPurposeList(intBankCrLineNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPurposeList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the scheme entries for the given credit line from the data layer.
    ''' </summary>
    Public Function GetSchemeList(ByVal intBankCrLineNo As Short) As DataTable
        Dim objDb As dBankCreditLine

        Try
            objDb = New dBankCreditLine()
            GetSchemeList = objDb.GetSchemeList(intBankCrLineNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSchemeList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the industry entries for the given credit line from the data layer.
    ''' </summary>
    Public Function GetIndustryList(ByVal intBankCrLineNo As Short) As DataTable
        Dim objDb As dBankCreditLine

        Try
            objDb = New dBankCreditLine()
            GetIndustryList = objDb.GetIndustryList(intBankCrLineNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIndustryList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Writes one change-history entry through bChangeHistory.AddChanges for each of 24 tracked
    ''' fields whose edited property differs from the value still held in Rows(0). The tracked
    ''' fields are Title, the six Purpose, six Scheme and six Industry bounds, Amount, StartDate,
    ''' EndDate, SanctionDate and Remarks. Used amounts, status, margin and the non-fund fields are
    ''' not compared. All entries share one batch number and are stamped with BranchID, the working
    ''' date and CorrectionOpr. It returns True unless an exception is rethrown.
    ''' </summary>
    Private Function RecordChanges() As Boolean
        Dim dtWorkingDate As Object
        Dim mybChangeHistory As bChangeHistory
        Dim myRunningNumbers As bRunningNumbers

        Dim myRow As DataRow
        Dim ValString As String
        Dim OldValString As String

        Try
            mybChangeHistory = New bChangeHistory
            myRunningNumbers = New bRunningNumbers
            RecordChanges = True
            ' A batch number supplied by the caller is reused, so several calls can add to one
            ' batch. Otherwise the next ChangeHistoryBatchID number is drawn.
            If iCorrectionBatchID = 0 Then
                iCorrectionBatchID = myRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            End If
            dtWorkingDate = FetchWorkingDate(0)

            myRow = rsMain.Rows(0)
            OldValString = String.Empty
            ValString = String.Empty
            With myRow
                ' ToString turns a null column into an empty string, which matches the empty TITLE
                ' that FillProperties gives a null title, so null against empty is not logged as a
                ' change.
                If .Item("Title").ToString() <> TITLE Then
                    OldValString = "Old Title:" & .Item("TITLE").ToString()
                    ValString = "New Title:" & TITLE
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Title", .Item("TITLE").ToString(), _
                    OldValString, TITLE, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                ' Val of the text form turns a null code into 0, matching the property's 0
                ' default. Example: a stored null with Purpose1From set to 5 compares 0 with 5. It
                ' logs old value 0 and new value 5, each followed by a dash and the text
                ' gStatisticsDescr returns under the CreditFacilitiesPurpose category.
                If Val(.Item("Purpose1From").ToString()) <> Purpose1From Then
                    OldValString = "Old Purpose1From Descr:" & Val(.Item("Purpose1From").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.CreditFacilitiesPurpose, Val(.Item("Purpose1From").ToString()))
                    ValString = "New Purpose1From Descr:" & Purpose1From & "-" & gStatisticsDescr(iEnumClass.spStatictics.CreditFacilitiesPurpose, Purpose1From)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Purpose1From", Val(.Item("Purpose1From").ToString()), _
                    OldValString, Purpose1From, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If Val(.Item("Purpose1To").ToString()) <> Purpose1To Then
                    OldValString = "Old Purpose1To Descr:" & Val(.Item("Purpose1To").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.CreditFacilitiesPurpose, Val(.Item("Purpose1To").ToString()))
                    ValString = "New Purpose1To Descr:" & Purpose1To & "-" & gStatisticsDescr(iEnumClass.spStatictics.CreditFacilitiesPurpose, Purpose1To)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Purpose1To", Val(.Item("Purpose1To").ToString()), _
                    OldValString, Purpose1To, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If Val(.Item("Purpose2From").ToString()) <> Purpose2From Then
                    OldValString = "Old Purpose2From Descr:" & Val(.Item("Purpose2From").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.CreditFacilitiesPurpose, Val(.Item("Purpose2From").ToString()))
                    ValString = "New Purpose2From Descr:" & Purpose2From & "-" & gStatisticsDescr(iEnumClass.spStatictics.CreditFacilitiesPurpose, Purpose2From)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Purpose2From", Val(.Item("Purpose2From").ToString()), _
                    OldValString, Purpose2From, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If Val(.Item("Purpose2To").ToString()) <> Purpose2To Then
                    OldValString = "Old Purpose2To Descr:" & Val(.Item("Purpose2To").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.CreditFacilitiesPurpose, Val(.Item("Purpose2To").ToString()))
                    ValString = "New Purpose2To Descr:" & Purpose2To & "-" & gStatisticsDescr(iEnumClass.spStatictics.CreditFacilitiesPurpose, Purpose2To)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Purpose2To", Val(.Item("Purpose2To").ToString()), _
                    OldValString, Purpose2To, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If Val(.Item("Purpose3From").ToString()) <> Purpose3From Then
                    OldValString = "Old Purpose3From Descr:" & Val(.Item("Purpose3From").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.CreditFacilitiesPurpose, Val(.Item("Purpose3From").ToString()))
                    ValString = "New Purpose3From Descr:" & Purpose3From & "-" & gStatisticsDescr(iEnumClass.spStatictics.CreditFacilitiesPurpose, Purpose3From)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Purpose3From", Val(.Item("Purpose3From").ToString()), _
                    OldValString, Purpose3From, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If Val(.Item("Purpose3To").ToString()) <> Purpose3To Then
                    OldValString = "Old Purpose3To Descr:" & Val(.Item("Purpose3To").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.CreditFacilitiesPurpose, Val(.Item("Purpose3To").ToString()))
                    ValString = "New Purpose3To Descr:" & Purpose3To & "-" & gStatisticsDescr(iEnumClass.spStatictics.CreditFacilitiesPurpose, Purpose3To)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Purpose3To", Val(.Item("Purpose3To").ToString()), _
                    OldValString, Purpose3To, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                ' Scheme bounds follow the same pattern with the Scheme statistic category.
                If Val(.Item("Scheme1From").ToString()) <> Scheme1From Then
                    OldValString = "Old Scheme1From Descr:" & Val(.Item("Scheme1From").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.Scheme, Val(.Item("Scheme1From").ToString()))
                    ValString = "New Scheme1From Descr:" & Scheme1From & "-" & gStatisticsDescr(iEnumClass.spStatictics.Scheme, Scheme1From)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Scheme1From", Val(.Item("Scheme1From").ToString()), _
                    OldValString, Scheme1From, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If Val(.Item("Scheme1To").ToString()) <> Scheme1To Then
                    OldValString = "Old Scheme1To Descr:" & Val(.Item("Scheme1To").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.Scheme, Val(.Item("Scheme1To").ToString()))
                    ValString = "New Scheme1To Descr:" & Scheme1To & "-" & gStatisticsDescr(iEnumClass.spStatictics.Scheme, Scheme1To)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Scheme1To", Val(.Item("Scheme1To").ToString()), _
                    OldValString, Scheme1To, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If Val(.Item("Scheme2From").ToString()) <> Scheme2From Then
                    OldValString = "Old Scheme2From Descr:" & Val(.Item("Scheme2From").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.Scheme, Val(.Item("Scheme2From").ToString()))
                    ValString = "New Scheme2From Descr:" & Scheme2From & "-" & gStatisticsDescr(iEnumClass.spStatictics.Scheme, Scheme2From)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Scheme2From", Val(.Item("Scheme2From").ToString()), _
                    OldValString, Scheme2From, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If Val(.Item("Scheme2To").ToString()) <> Scheme2To Then
                    OldValString = "Old Scheme2To Descr:" & Val(.Item("Scheme2To").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.Scheme, Val(.Item("Scheme2To").ToString()))
                    ValString = "New Scheme2To Descr:" & Scheme2To & "-" & gStatisticsDescr(iEnumClass.spStatictics.Scheme, Scheme2To)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Scheme2To", Val(.Item("Scheme2To").ToString()), _
                    OldValString, Scheme2To, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If Val(.Item("Scheme3From").ToString()) <> Scheme3From Then
                    OldValString = "Old Scheme3From Descr:" & Val(.Item("Scheme3From").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.Scheme, Val(.Item("Scheme3From").ToString()))
                    ValString = "New Scheme3From Descr:" & Scheme3From & "-" & gStatisticsDescr(iEnumClass.spStatictics.Scheme, Scheme3From)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Scheme3From", Val(.Item("Scheme3From").ToString()), _
                    OldValString, Scheme3From, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If Val(.Item("Scheme3To").ToString()) <> Scheme3To Then
                    OldValString = "Old Scheme3To Descr:" & Val(.Item("Scheme3To").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.Scheme, Val(.Item("Scheme3To").ToString()))
                    ValString = "New Scheme3To Descr:" & Scheme3To & "-" & gStatisticsDescr(iEnumClass.spStatictics.Scheme, Scheme3To)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Scheme3To", Val(.Item("Scheme3To").ToString()), _
                    OldValString, Scheme3To, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                ' Industry bounds follow the same pattern with the Industry statistic category.
                If Val(.Item("Industry1From").ToString()) <> Industry1From Then
                    OldValString = "Old Industry1From Descr:" & Val(.Item("Industry1From").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.Industry, Val(.Item("Industry1From").ToString()))
                    ValString = "New Industry1From Descr:" & Industry1From & "-" & gStatisticsDescr(iEnumClass.spStatictics.Industry, Industry1From)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Industry1From", Val(.Item("Industry1From").ToString()), _
                    OldValString, Industry1From, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If Val(.Item("Industry1To").ToString()) <> Industry1To Then
                    OldValString = "Old Industry1To Descr:" & Val(.Item("Industry1To").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.Industry, Val(.Item("Industry1To").ToString()))
                    ValString = "New Industry1To Descr:" & Industry1To & "-" & gStatisticsDescr(iEnumClass.spStatictics.Industry, Industry1To)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Industry1To", Val(.Item("Industry1To").ToString()), _
                    OldValString, Industry1To, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If Val(.Item("Industry2From").ToString()) <> Industry2From Then
                    OldValString = "Old Industry2From Descr:" & Val(.Item("Industry2From").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.Industry, Val(.Item("Industry2From").ToString()))
                    ValString = "New Industry2From Descr:" & Industry2From & "-" & gStatisticsDescr(iEnumClass.spStatictics.Industry, Industry2From)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Industry2From", Val(.Item("Industry2From").ToString()), _
                    OldValString, Industry2From, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If Val(.Item("Industry2To").ToString()) <> Industry2To Then
                    OldValString = "Old Industry2To Descr:" & Val(.Item("Industry2To").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.Industry, Val(.Item("Industry2To").ToString()))
                    ValString = "New Industry2To Descr:" & Industry2To & "-" & gStatisticsDescr(iEnumClass.spStatictics.Industry, Industry2To)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Industry2To", Val(.Item("Industry2To").ToString()), _
                    OldValString, Industry2To, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If Val(.Item("Industry3From").ToString()) <> Industry3From Then
                    OldValString = "Old Industry3From Descr:" & Val(.Item("Industry3From").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.Industry, Val(.Item("Industry3From").ToString()))
                    ValString = "New Industry3From Descr:" & Industry3From & "-" & gStatisticsDescr(iEnumClass.spStatictics.Industry, Industry3From)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Industry3From", Val(.Item("Industry3From").ToString()), _
                    OldValString, Industry3From, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If Val(.Item("Industry3To").ToString()) <> Industry3To Then
                    OldValString = "Old Industry3To Descr:" & Val(.Item("Industry3To").ToString()) & "-" & gStatisticsDescr(iEnumClass.spStatictics.Industry, Val(.Item("Industry3To").ToString()))
                    ValString = "New Industry3To Descr:" & Industry3To & "-" & gStatisticsDescr(iEnumClass.spStatictics.Industry, Industry3To)
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Industry3To", Val(.Item("Industry3To").ToString()), _
                    OldValString, Industry3To, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                ' Concatenating with an empty string turns a null amount into text that Val reads
                ' as 0. Example: a stored 150000 with Amount set to 175000 logs old 150000 and new
                ' 175000. Val returns a number, so the comparison is numeric, not textual.
                If Val(.Item("Amount") & "") <> Amount Then
                    OldValString = "Old Amount:" & Val(.Item("Amount") & "")
                    ValString = "New Amount:" & Amount
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Amount", Val(.Item("Amount") & ""), _
                    OldValString, Amount, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                ' Dates are handled in three cases: both present and different, only the stored
                ' date present (it was cleared), and only the new date present (it was set). When
                ' both are null nothing is logged. EndDate and SanctionDate below use the same
                ' three cases.
                If IsDateNull(.Item("StartDate")) = False AndAlso IsDateNull(Startdate) = False Then
                    If CDate(.Item("StartDate")) <> CDate(Startdate) Then
                        OldValString = "Old StartDate:" & .Item("Startdate")
                        ValString = "New StartDate:" & Startdate
                        mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "StartDate", .Item("Startdate"), _
                        OldValString, Startdate, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    End If
                ElseIf IsDateNull(.Item("StartDate")) = False Then
                    ' Cleared date: the old value is logged and the new-value argument is an empty
                    ' string.
                    OldValString = "Old StartDate:" & .Item("Startdate")
                    ValString = "New StartDate:"
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "StartDate", .Item("Startdate"), _
                    OldValString, "", ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                ElseIf IsDateNull(Startdate) = False Then
                    ' Newly set date: the old-value argument is an empty string.
                    OldValString = "Old StartDate:"
                    ValString = "New StartDate:" & Startdate
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "StartDate", "", _
                    OldValString, "", ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                If IsDateNull(.Item("EndDate")) = False AndAlso IsDateNull(EndDate) = False Then
                    If CDate(.Item("EndDate")) <> CDate(EndDate) Then
                        OldValString = "Old EndDate:" & .Item("Enddate")
                        ValString = "New EndDate:" & EndDate
                        mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "EndDate", .Item("Enddate"), _
                        OldValString, EndDate, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    End If
                ElseIf IsDateNull(.Item("EndDate")) = False Then
                    OldValString = "Old EndDate:" & .Item("Enddate")
                    ValString = "New EndDate:"
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "EndDate", .Item("Enddate"), _
                    OldValString, "", ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                ElseIf IsDateNull(EndDate) = False Then
                    OldValString = "Old EndDate:"
                    ValString = "New EndDate:" & EndDate
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "EndDate", "", _
                    OldValString, "", ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If


                If IsDateNull(.Item("SanctionDate")) = False AndAlso IsDateNull(SanctionDate) = False Then
                    If CDate(.Item("SanctionDate")) <> CDate(SanctionDate) Then
                        OldValString = "Old SanctionDate:" & .Item("Sanctiondate")
                        ValString = "New SanctionDate:" & SanctionDate
                        mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "SanctionDate", .Item("Sanctiondate"), _
                        OldValString, SanctionDate, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                    End If
                ElseIf IsDateNull(.Item("SanctionDate")) = False Then
                    OldValString = "Old SanctionDate:" & .Item("Sanctiondate")
                    ValString = "New SanctionDate:"
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "SanctionDate", .Item("Sanctiondate"), _
                    OldValString, "", ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                ElseIf IsDateNull(SanctionDate) = False Then
                    OldValString = "Old SanctionDate:"
                    ValString = "New SanctionDate:" & SanctionDate
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "SanctionDate", "", _
                    OldValString, "", ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                ' Remarks are compared as text with the same null-as-empty rule as Title.
                If .Item("Remarks").ToString() <> Remarks Then
                    OldValString = "Old Remarks:" & .Item("Remarks").ToString()
                    ValString = "New Remarks:" & Remarks
                    mybChangeHistory.AddChanges(BranchID, iCorrectionBatchID, "BankCreditLine", "Remarks", .Item("Remarks").ToString(), _
                    OldValString, Remarks, ValString, Auto, 0, dtWorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto, 0, Nothing, Nothing)
                End If

                ' The batch number is reset to 0 once the entries are written, so the next call
                ' without a caller-set batch draws a fresh one.
                iCorrectionBatchID = 0
            End With
            Return RecordChanges

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            ' The helpers are released in Finally so they are dropped on success and on error
            ' alike.
            mybChangeHistory = Nothing
            myRunningNumbers = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rolls a rejected correction back. It reads the change rows of batch lgBatchId for the line
    ''' and branch, writes each row's OldValue into the matching column of Rows(0), then saves
    ''' rsMain. Columns are matched by looking up the field code of each column name for table
    ''' BankCreditLine, so one GetFieldCode call is made per column tried, per change row, until a
    ''' match. It returns True only when rsMain has a row and the save succeeds. With no change
    ''' rows, the unchanged row is still saved.
    ''' </summary>
    Private Function UpdateBankCreditLineOldValuesByRejection(ByVal lgBatchId As Integer, ByVal lgAutoNo As Integer, ByVal lgBranchId As Integer) As Boolean
        Dim myDb As dBankCreditLine
        Dim myDbChangeHistory As dChangeHistory
        Dim rsChangeHistory As DataTable
        Dim myChangeRow As DataRow
        Dim fieldcode As Short
        Dim i As Short

        Try
            myDbChangeHistory = New dChangeHistory
            myDb = New dBankCreditLine()

            rsChangeHistory = myDbChangeHistory.GetListByBatchId(lgBatchId, lgBranchId, lgAutoNo, Nothing, Nothing, "")

            ' Depends on rsMain having been loaded for lgAutoNo, which PassRejectCreditLine does
            ' through GetRecord just before.
            If rsMain.Rows.Count Then
                If rsChangeHistory.Rows.Count Then
                    For Each myChangeRow In rsChangeHistory.Rows
                        For i = 0 To rsMain.Columns.Count - 1
                            fieldcode = myDbChangeHistory.GetFieldCode("BankCreditLine", rsMain.Columns(i).ColumnName)
                            ' Under Option Strict Off the FieldCode cell is compared late bound
                            ' with the Short code. The first matching column takes the old value
                            ' and the inner loop stops.
                            If fieldcode = myChangeRow("FieldCode") Then
                                ' OldValue is assigned as stored in change history, and the
                                ' DataRow converts it to the column type. A value that does not
                                ' convert throws and is rethrown.
                                rsMain.Rows(0)(i) = myChangeRow("OldValue")
                                Exit For
                            End If
                        Next
                    Next
                End If

                If myDb.InsertUpdateRecord(rsMain) Then
                    ' BooleanEnum.TrueValue is converted to the Boolean result. On a failed save
                    ' the result stays False.
                    UpdateBankCreditLineOldValuesByRejection = BooleanEnum.TrueValue
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBankCreditLineOldValuesByRejection", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Returns, as an untyped value, the corrected entries in change history for one credit line.
    ''' The table code for BankCreditLine is looked up, and pCrLineNo is passed as both ends of the
    ''' range so only that line is covered.
    ''' </summary>
    Public Function GetBankCrLineCorrectedListForAutho(ByVal pBranchId As Integer, ByVal pCrLineNo As Short)
        Dim mybChangeHistory As bChangeHistory
        Dim tableCode As Short

        Try

            mybChangeHistory = New bChangeHistory
            tableCode = mybChangeHistory.GetTableCode("BankCreditLine")
            Return mybChangeHistory.GetCorrectedListByTableCode(pBranchId, tableCode, pCrLineNo, pCrLineNo, Nothing)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBankCrLineCorrectedListForAutho", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's list of credit line numbers offered for modification.
    ''' </summary>
    Public Function GetCrLineNosForModify() As DataTable
        Try
            Dim objDb As dBankCreditLine
            objDb = New dBankCreditLine()
            Return objDb.GetCrLineNosForModify()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCrLineNosForModify", gModuleName)
        End Try
    End Function

#End Region

End Class
