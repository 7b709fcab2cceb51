' Keeps one pension order record in memory, loads it through dPensionMaster, saves it back, and
' runs its maker-checker workflow of entry, correction and closing. GetRecord fills rsMain and
' copies its first row into the properties through FillProperties. InsertUpdateRecord writes the
' properties back into that row through FillRs and passes the table to the data layer. For
' corrections, RecordChanges runs before the row is overwritten, so each changed field is logged
' in a change-history batch while rsMain still holds the stored values. Pass and Reject fetch a
' fresh copy of the row by PPONo, set its Authorised state, and for corrections update or roll
' back from that history batch.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums


''' <summary>
''' Business object for a single pension master row. The properties mirror the table's columns, and
''' the date properties are typed Object so they can hold Nothing when the column is NULL.
''' </summary>
Public Class bPensionMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed, together with the method name, to LANVOVEXError whenever an exception is
    ''' rethrown.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bPensionMaster"
    ''' <summary>
    ''' Holds the table from the last GetRecord, or the one prepared for an insert. Every fill and
    ''' save step works only on its first row, so if a lookup returns several rows, the first one is
    ''' used.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Message for the caller after a False result. IsValid builds it as a list of messages, most
    ''' of them ending with a pipe character.
    ''' </summary>
    Public ErrorStr As String

    '-Declare variables to hold property values
    Private mvarPPONo As String
    Private mvarName As String
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' IsValid requires an account of the same branch as BranchCode with the savings base type.
    ''' </summary>
    Private mvarCreditAcNo As Long
    Private mvarPPOControlCode As Short
    ''' <summary>
    ''' Date fields are Object so that Nothing can mark a NULL column. FillRs turns any value that
    ''' IsDateNull accepts into DBNull.
    ''' </summary>
    Private mvarCommencementDate As Object
    Private mvarBasic As Decimal
    Private mvarCommutedAmount As Decimal
    ''' <summary>
    ''' RecordChanges describes code 1 as Individual and every other code as Family.
    ''' </summary>
    Private mvarPensionType As Short
    ''' <summary>
    ''' Five nominee slots, each made of a name, a relation code and a date of birth. FillProperties
    ''' loads a NULL name as an empty string, and RecordChanges relies on this when it trims and
    ''' compares the names.
    ''' </summary>
    Private mvarNomName1 As String
    Private mvarNomRel1 As Short
    Private mvarNomDOB1 As Object
    Private mvarNomName2 As String
    Private mvarNomRel2 As Short
    Private mvarNomDOB2 As Object
    Private mvarNomName3 As String
    Private mvarNomRel3 As Short
    Private mvarNomDOB3 As Object
    Private mvarNomName4 As String
    Private mvarNomRel4 As Short
    Private mvarNomDOB4 As Object
    Private mvarNomName5 As String
    Private mvarNomRel5 As Short
    Private mvarNomDOB5 As Object
    ''' <summary>
    ''' Audit fields for the three stages (entry, correction and closing): operator, supervisor,
    ''' node, date and the authorising node and date. Pass compares each stage's stored operator
    ''' with the supervisor set on this object.
    ''' </summary>
    Private mvarEntryOpr As Short
    Private mvarEntrySpr As Short
    Private mvarEntryNode As Short
    Private mvarEntryDate As Object
    Private mvarEntryAuthoNode As Short
    Private mvarEntryAuthoDate As Object
    Private mvarCorrOpr As Short
    Private mvarCorrSpr As Short
    Private mvarCorrNode As Short
    Private mvarCorrDate As Object
    Private mvarCorrAuthoNode As Short
    Private mvarCorrAuthoDate As Object
    Private mvarClosingOpr As Short
    Private mvarClosingSpr As Short
    Private mvarClosingNode As Short
    Private mvarClosingDate As Object
    Private mvarClosingAuthoNode As Short
    Private mvarClosingAuthoDate As Object
    ''' <summary>
    ''' Workflow state taken from EnumClass.AuthorisedEnum. InsertUpdateRecord, ClosePension, Pass
    ''' and Reject move it between the unauthorised, modified, closing and authorised values.
    ''' </summary>
    Private mvarAuthorised As Short
    Private mvarStatus As Short
    ''' <summary>
    ''' When True, an Update first logs field changes through RecordChanges. ClosePension sets it to
    ''' False, and nothing in this class sets it back, so later Update calls on the same object also
    ''' skip the history.
    ''' </summary>
    Private blnRecordChanges As Boolean = True
    ''' <summary>
    ''' Change-history batch number. RecordChanges draws a new one; Pass and Reject read it from the
    ''' history rows of the PPO number, and when none come back they use the value left by an
    ''' earlier call on this object.
    ''' </summary>
    Public iBatchID As Integer
    ''' <summary>
    ''' Set only from the Auto column in FillProperties, which is why its property has no setter.
    ''' </summary>
    Private mvarAutoNo As Long
    ''' <summary>
    ''' Set to True by RecordChanges when at least one compared field differs.
    ''' </summary>
    Private bFieldsUpdated As Boolean
    ''' <summary>
    ''' Written to the row only while Authorised is closingAuthorisation; Reject clears it after a
    ''' rejected close.
    ''' </summary>
    Private mvarCloseReason As String
    ''' <summary>
    ''' Stored as NULL when 0 or less, unlike Basic and CommutedAmount.
    ''' </summary>
    Private mvarTotalCommutedAmount As Decimal

    Public ReadOnly Property AutoNo() As Long
        Get
            AutoNo = mvarAutoNo
        End Get
    End Property
    ''' <summary>
    ''' Key used by GetRecord, CheckDuplicate, Pass and Reject. FillRs stores it trimmed and
    ''' upper-cased, and FillProperties upper-cases it again on read.
    ''' </summary>
    Public Property PPONo() As String
        Get
            PPONo = mvarPPONo
        End Get
        Set(ByVal value As String)
            mvarPPONo = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal value As String)
            mvarName = value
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
    Public Property CreditAcNo() As Long
        Get
            CreditAcNo = mvarCreditAcNo
        End Get
        Set(ByVal value As Long)
            mvarCreditAcNo = value
        End Set
    End Property
    Public Property PPOControlCode() As Short
        Get
            PPOControlCode = mvarPPOControlCode
        End Get
        Set(ByVal value As Short)
            mvarPPOControlCode = value
        End Set
    End Property
    Public Property CommencementDate() As Object
        Get
            CommencementDate = mvarCommencementDate
        End Get
        Set(ByVal value As Object)
            mvarCommencementDate = value
        End Set
    End Property
    Public Property Basic() As Decimal
        Get
            Basic = mvarBasic
        End Get
        Set(ByVal value As Decimal)
            mvarBasic = value
        End Set
    End Property
    Public Property CommutedAmount() As Decimal
        Get
            CommutedAmount = mvarCommutedAmount
        End Get
        Set(ByVal value As Decimal)
            mvarCommutedAmount = value
        End Set
    End Property

    Public Property PensionType() As Short
        Get
            PensionType = mvarPensionType
        End Get
        Set(ByVal value As Short)
            mvarPensionType = value
        End Set
    End Property
    Public Property NomName1() As String
        Get
            NomName1 = mvarNomName1
        End Get
        Set(ByVal value As String)
            mvarNomName1 = value
        End Set
    End Property
    Public Property NomRel1() As Short
        Get
            NomRel1 = mvarNomRel1
        End Get
        Set(ByVal value As Short)
            mvarNomRel1 = value
        End Set
    End Property

    Public Property NomDOB1() As Object
        Get
            NomDOB1 = mvarNomDOB1
        End Get
        Set(ByVal value As Object)
            mvarNomDOB1 = value
        End Set
    End Property
    Public Property NomName2() As String
        Get
            NomName2 = mvarNomName2
        End Get
        Set(ByVal value As String)
            mvarNomName2 = value
        End Set
    End Property
    Public Property NomRel2() As Short
        Get
            NomRel2 = mvarNomRel2
        End Get
        Set(ByVal value As Short)
            mvarNomRel2 = value
        End Set
    End Property

    Public Property NomDOB2() As Object
        Get
            NomDOB2 = mvarNomDOB2
        End Get
        Set(ByVal value As Object)
            mvarNomDOB2 = value
        End Set
    End Property
    Public Property NomName3() As String
        Get
            NomName3 = mvarNomName3
        End Get
        Set(ByVal value As String)
            mvarNomName3 = value
        End Set
    End Property
    Public Property NomRel3() As Short
        Get
            NomRel3 = mvarNomRel3
        End Get
        Set(ByVal value As Short)
            mvarNomRel3 = value
        End Set
    End Property
    Public Property NomDOB3() As Object
        Get
            NomDOB3 = mvarNomDOB3
        End Get
        Set(ByVal value As Object)
            mvarNomDOB3 = value
        End Set
    End Property
    Public Property NomName4() As String
        Get
            NomName4 = mvarNomName4
        End Get
        Set(ByVal value As String)
            mvarNomName4 = value
        End Set
    End Property
    Public Property NomRel4() As Short
        Get
            NomRel4 = mvarNomRel4
        End Get
        Set(ByVal value As Short)
            mvarNomRel4 = value
        End Set
    End Property

    Public Property NomDOB4() As Object
        Get
            NomDOB4 = mvarNomDOB4
        End Get
        Set(ByVal value As Object)
            mvarNomDOB4 = value
        End Set
    End Property
    Public Property NomName5() As String
        Get
            NomName5 = mvarNomName5
        End Get
        Set(ByVal value As String)
            mvarNomName5 = value
        End Set
    End Property
    Public Property NomRel5() As Short
        Get
            NomRel5 = mvarNomRel5
        End Get
        Set(ByVal value As Short)
            mvarNomRel5 = value
        End Set
    End Property

    Public Property NomDOB5() As Object
        Get
            NomDOB5 = mvarNomDOB5
        End Get
        Set(ByVal value As Object)
            mvarNomDOB5 = value
        End Set
    End Property
    Public Property EntryOpr() As Short
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal value As Short)
            mvarEntryOpr = value
        End Set
    End Property
    Public Property EntrySpr() As Short
        Get
            EntrySpr = mvarEntrySpr
        End Get
        Set(ByVal value As Short)
            mvarEntrySpr = value
        End Set
    End Property
    Public Property EntryNode() As Short
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Short)
            mvarEntryNode = value
        End Set
    End Property
    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal value As Object)
            mvarEntryDate = value
        End Set
    End Property
    Public Property EntryAuthoNode() As Short
        Get
            EntryAuthoNode = mvarEntryAuthoNode
        End Get
        Set(ByVal value As Short)
            mvarEntryAuthoNode = value
        End Set
    End Property
    Public Property EntryAuthoDate() As Object
        Get
            EntryAuthoDate = mvarEntryAuthoDate
        End Get
        Set(ByVal value As Object)
            mvarEntryAuthoDate = value
        End Set
    End Property
    Public Property CorrOpr() As Short
        Get
            CorrOpr = mvarCorrOpr
        End Get
        Set(ByVal value As Short)
            mvarCorrOpr = value
        End Set
    End Property
    Public Property CorrSpr() As Short
        Get
            CorrSpr = mvarCorrSpr
        End Get
        Set(ByVal value As Short)
            mvarCorrSpr = value
        End Set
    End Property
    Public Property CorrNode() As Short
        Get
            CorrNode = mvarCorrNode
        End Get
        Set(ByVal value As Short)
            mvarCorrNode = value
        End Set
    End Property
    Public Property CorrDate() As Object
        Get
            CorrDate = mvarCorrDate
        End Get
        Set(ByVal value As Object)
            mvarCorrDate = value
        End Set
    End Property
    Public Property CorrAuthoNode() As Short
        Get
            CorrAuthoNode = mvarCorrAuthoNode
        End Get
        Set(ByVal value As Short)
            mvarCorrAuthoNode = value
        End Set
    End Property
    Public Property CorrAuthoDate() As Object
        Get
            CorrAuthoDate = mvarCorrAuthoDate
        End Get
        Set(ByVal value As Object)
            mvarCorrAuthoDate = value
        End Set
    End Property
    Public Property ClosingOpr() As Short
        Get
            ClosingOpr = mvarClosingOpr
        End Get
        Set(ByVal value As Short)
            mvarClosingOpr = value
        End Set
    End Property
    Public Property ClosingSpr() As Short
        Get
            ClosingSpr = mvarClosingSpr
        End Get
        Set(ByVal value As Short)
            mvarClosingSpr = value
        End Set
    End Property
    Public Property ClosingNode() As Short
        Get
            ClosingNode = mvarClosingNode
        End Get
        Set(ByVal value As Short)
            mvarClosingNode = value
        End Set
    End Property
    Public Property ClosingDate() As Object
        Get
            ClosingDate = mvarClosingDate
        End Get
        Set(ByVal value As Object)
            mvarClosingDate = value
        End Set
    End Property
    Public Property ClosingAuthoNode() As Short
        Get
            ClosingAuthoNode = mvarClosingAuthoNode
        End Get
        Set(ByVal value As Short)
            mvarClosingAuthoNode = value
        End Set
    End Property
    Public Property ClosingAuthoDate() As Object
        Get
            ClosingAuthoDate = mvarClosingAuthoDate
        End Get
        Set(ByVal value As Object)
            mvarClosingAuthoDate = value
        End Set
    End Property
    ''' <summary>
    ''' InsertUpdateRecord and ClosePension overwrite whatever the caller sets here, so the caller
    ''' only needs to set it for IsValid or a direct FillRs.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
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

    Public Property CloseReason() As String
        Get
            CloseReason = mvarCloseReason
        End Get
        Set(ByVal value As String)
            mvarCloseReason = value
        End Set
    End Property
    Public Property TotalCommutedAmount() As Decimal
        Get
            TotalCommutedAmount = mvarTotalCommutedAmount
        End Get
        Set(ByVal value As Decimal)
            mvarTotalCommutedAmount = value
        End Set
    End Property

    ''' <summary>
    ''' Copies the first row of rsMain into the properties. A missing or empty table leaves every
    ''' property unchanged.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Maps one row onto the properties, turning NULL into 0 for numbers, an empty string for names
    ''' and Nothing for dates. Example: a NULL PPOControlCode loads as 0, which FillRs writes back
    ''' as NULL, so a load-and-save round trip keeps the column empty.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub
            ' Auto, BranchCode and CreditAcNo are read without a NULL check, so a NULL in any of
            ' them raises an exception, which is rethrown through LANVOVEXError.
            mvarAutoNo = dr("Auto")
            PPONo = dr("PPONo").ToString.ToUpper
            Name = dr("Name").ToString
            BranchCode = dr("BranchCode")
            CreditAcNo = dr("CreditAcNo")
            PPOControlCode = IIf(IsDBNull(dr("PPOControlCode")), 0, dr("PPOControlCode"))
            CommencementDate = IIf(IsDBNull(dr("CommencementDate")), Nothing, dr("CommencementDate"))
            ' Basic and CommutedAmount round-trip 0 as 0, because FillRs turns only negative
            ' amounts into NULL.
            Basic = IIf(IsDBNull(dr("Basic")), 0, dr("Basic"))
            CommutedAmount = IIf(IsDBNull(dr("CommutedAmount")), 0, dr("CommutedAmount"))
            PensionType = IIf(IsDBNull(dr("PensionType")), 0, dr("PensionType"))

            NomName1 = IIf(IsDBNull(dr("NomName1")), "", dr("NomName1"))
            NomRel1 = IIf(IsDBNull(dr("NomRel1")), 0, dr("NomRel1"))
            NomDOB1 = IIf(IsDBNull(dr("NomDOB1")), Nothing, dr("NomDOB1"))

            NomName2 = IIf(IsDBNull(dr("NomName2")), "", dr("NomName2"))
            NomRel2 = IIf(IsDBNull(dr("NomRel2")), 0, dr("NomRel2"))
            NomDOB2 = IIf(IsDBNull(dr("NomDOB2")), Nothing, dr("NomDOB2"))

            NomName3 = IIf(IsDBNull(dr("NomName3")), "", dr("NomName3"))
            NomRel3 = IIf(IsDBNull(dr("NomRel3")), 0, dr("NomRel3"))
            NomDOB3 = IIf(IsDBNull(dr("NomDOB3")), Nothing, dr("NomDOB3"))

            NomName4 = IIf(IsDBNull(dr("NomName4")), "", dr("NomName4"))
            NomRel4 = IIf(IsDBNull(dr("NomRel4")), 0, dr("NomRel4"))
            NomDOB4 = IIf(IsDBNull(dr("NomDOB4")), Nothing, dr("NomDOB4"))

            NomName5 = IIf(IsDBNull(dr("NomName5")), "", dr("NomName5"))
            NomRel5 = IIf(IsDBNull(dr("NomRel5")), 0, dr("NomRel5"))
            NomDOB5 = IIf(IsDBNull(dr("NomDOB5")), Nothing, dr("NomDOB5"))

            EntryOpr = IIf(IsDBNull(dr("EntryOpr")), 0, dr("EntryOpr"))
            EntrySpr = IIf(IsDBNull(dr("EntrySpr")), 0, dr("EntrySpr"))
            EntryNode = IIf(IsDBNull(dr("EntryNode")), 0, dr("EntryNode"))
            EntryDate = IIf(IsDBNull(dr("EntryDate")), Nothing, dr("EntryDate"))
            EntryAuthoNode = IIf(IsDBNull(dr("EntryAuthoNode")), 0, dr("EntryAuthoNode"))
            EntryAuthoDate = IIf(IsDBNull(dr("EntryAuthoDate")), Nothing, dr("EntryAuthoDate"))

            CorrOpr = IIf(IsDBNull(dr("CorrOpr")), 0, dr("CorrOpr"))
            CorrSpr = IIf(IsDBNull(dr("CorrSpr")), 0, dr("CorrSpr"))
            CorrNode = IIf(IsDBNull(dr("CorrNode")), 0, dr("CorrNode"))
            CorrDate = IIf(IsDBNull(dr("CorrDate")), Nothing, dr("CorrDate"))
            CorrAuthoNode = IIf(IsDBNull(dr("CorrAuthoNode")), 0, dr("CorrAuthoNode"))
            CorrAuthoDate = IIf(IsDBNull(dr("CorrAuthoDate")), Nothing, dr("CorrAuthoDate"))

            ClosingOpr = IIf(IsDBNull(dr("ClosingOpr")), 0, dr("ClosingOpr"))
            ClosingSpr = IIf(IsDBNull(dr("ClosingSpr")), 0, dr("ClosingSpr"))
            ClosingNode = IIf(IsDBNull(dr("ClosingNode")), 0, dr("ClosingNode"))
            ClosingDate = IIf(IsDBNull(dr("ClosingDate")), Nothing, dr("ClosingDate"))
            ClosingAuthoNode = IIf(IsDBNull(dr("ClosingAuthoNode")), 0, dr("ClosingAuthoNode"))
            ClosingAuthoDate = IIf(IsDBNull(dr("ClosingAuthoDate")), Nothing, dr("ClosingAuthoDate"))

            Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))
            Authorised = IIf(IsDBNull(dr("Authorised")), 0, dr("Authorised"))

            CloseReason = IIf(IsDBNull(dr("CloseReason")), "", dr("CloseReason"))
            ' FillRs stores a total of 0 as NULL, and this line reads it back as 0, so 0 and NULL
            ' look the same through the property.
            TotalCommutedAmount = IIf(IsDBNull(dr("TotalCommutedAmount")), 0, dr("TotalCommutedAmount"))
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into the first row of rsMain. With no table or no rows nothing is
    ''' written, and InsertUpdateRecord then saves the table as it was.
    ''' </summary>
    Private Sub FillRs()
        Try
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Maps the properties onto one row, trimming text and writing DBNull for values treated as
    ''' empty: codes of 0 or less, blank names, dates that IsDateNull accepts and negative amounts.
    ''' Example: PPOControlCode -3 and 0 both store NULL, Basic 0 stores 0 and Basic -1 stores NULL.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub

            ' PPONo and Name are trimmed without a Nothing check, so both must be set before any
            ' save.
            dr("PPONo") = PPONo.Trim.ToUpper
            dr("Name") = Name.Trim
            dr("BranchCode") = BranchCode
            dr("CreditAcNo") = CreditAcNo
            dr("PPOControlCode") = IIf(PPOControlCode <= 0, DBNull.Value, PPOControlCode)
            dr("CommencementDate") = IIf(IsDateNull(CommencementDate), DBNull.Value, CommencementDate)
            dr("Basic") = IIf(Basic < 0, DBNull.Value, Basic)
            dr("CommutedAmount") = IIf(CommutedAmount < 0, DBNull.Value, CommutedAmount)
            dr("PensionType") = IIf(PensionType <= 0, DBNull.Value, PensionType)

            ' If short-circuits, so a Nothing nominee name never reaches Trim here. A name made
            ' only of spaces is stored as NULL.
            dr("NomName1") = If(String.IsNullOrEmpty(NomName1) OrElse NomName1.Trim = "", DBNull.Value, NomName1.Trim)
            dr("NomRel1") = IIf(NomRel1 <= 0, DBNull.Value, NomRel1)
            dr("NomDOB1") = IIf(IsDateNull(NomDOB1), DBNull.Value, NomDOB1)

            dr("NomName2") = If(String.IsNullOrEmpty(NomName2) OrElse NomName2.Trim = "", DBNull.Value, NomName2.Trim)
            dr("NomRel2") = IIf(NomRel2 <= 0, DBNull.Value, NomRel2)
            dr("NomDOB2") = IIf(IsDateNull(NomDOB2), DBNull.Value, NomDOB2)

            dr("NomName3") = If(String.IsNullOrEmpty(NomName3) OrElse NomName3.Trim = "", DBNull.Value, NomName3.Trim)
            dr("NomRel3") = IIf(NomRel3 <= 0, DBNull.Value, NomRel3)
            dr("NomDOB3") = IIf(IsDateNull(NomDOB3), DBNull.Value, NomDOB3)

            dr("NomName4") = If(String.IsNullOrEmpty(NomName4) OrElse NomName4.Trim = "", DBNull.Value, NomName4.Trim)
            dr("NomRel4") = IIf(NomRel4 <= 0, DBNull.Value, NomRel4)
            dr("NomDOB4") = IIf(IsDateNull(NomDOB4), DBNull.Value, NomDOB4)

            dr("NomName5") = If(String.IsNullOrEmpty(NomName5) OrElse NomName5.Trim = "", DBNull.Value, NomName5.Trim)
            dr("NomRel5") = IIf(NomRel5 <= 0, DBNull.Value, NomRel5)
            dr("NomDOB5") = IIf(IsDateNull(NomDOB5), DBNull.Value, NomDOB5)

            dr("EntryOpr") = IIf(EntryOpr <= 0, DBNull.Value, EntryOpr)
            dr("EntrySpr") = IIf(EntrySpr <= 0, DBNull.Value, EntrySpr)
            dr("EntryNode") = IIf(EntryNode <= 0, DBNull.Value, EntryNode)
            dr("EntryDate") = IIf(IsDateNull(EntryDate), DBNull.Value, EntryDate)
            dr("EntryAuthoNode") = IIf(EntryAuthoNode <= 0, DBNull.Value, EntryAuthoNode)
            dr("EntryAuthoDate") = IIf(IsDateNull(EntryAuthoDate), DBNull.Value, EntryAuthoDate)

            dr("CorrOpr") = IIf(CorrOpr <= 0, DBNull.Value, CorrOpr)
            dr("CorrSpr") = IIf(CorrSpr <= 0, DBNull.Value, CorrSpr)
            dr("CorrNode") = IIf(CorrNode <= 0, DBNull.Value, CorrNode)
            dr("CorrDate") = IIf(IsDateNull(CorrDate), DBNull.Value, CorrDate)
            dr("CorrAuthoNode") = IIf(CorrAuthoNode <= 0, DBNull.Value, CorrAuthoNode)
            dr("CorrAuthoDate") = IIf(IsDateNull(CorrAuthoDate), DBNull.Value, CorrAuthoDate)

            dr("ClosingOpr") = IIf(ClosingOpr <= 0, DBNull.Value, ClosingOpr)
            dr("ClosingSpr") = IIf(ClosingSpr <= 0, DBNull.Value, ClosingSpr)
            dr("ClosingNode") = IIf(ClosingNode <= 0, DBNull.Value, ClosingNode)
            dr("ClosingDate") = IIf(IsDateNull(ClosingDate), DBNull.Value, ClosingDate)
            dr("ClosingAuthoNode") = IIf(ClosingAuthoNode <= 0, DBNull.Value, ClosingAuthoNode)
            dr("ClosingAuthoDate") = IIf(IsDateNull(ClosingAuthoDate), DBNull.Value, ClosingAuthoDate)

            dr("Authorised") = IIf(Authorised <= 0, DBNull.Value, Authorised)
            dr("Status") = IIf(Status <= 0, DBNull.Value, Status)
            ' CloseReason is written only during a close. On entry and correction saves, the
            ' column keeps whatever value the row already held.
            If Authorised = EnumClass.AuthorisedEnum.closingAuthorisation Then
                dr("CloseReason") = IIf(String.IsNullOrEmpty(CloseReason) OrElse CloseReason.Trim = "", DBNull.Value, CloseReason.Trim)
            End If
            ' Unlike Basic and CommutedAmount, a total of exactly 0 is stored as NULL.
            dr("TotalCommutedAmount") = IIf(TotalCommutedAmount <= 0, DBNull.Value, TotalCommutedAmount)

            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record by PPO number into rsMain and the properties. When nothing comes back it
    ''' returns False with "Record not found" in ErrorStr and leaves the properties from any earlier
    ''' load in place, although rsMain has already been replaced.
    ''' </summary>
    Public Function GetRecord(ByVal PPONo As String) As Boolean
        Try
            Dim PensionMaster As dPensionMaster = New dPensionMaster()
            rsMain = PensionMaster.GetRecord(PPONo)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = "Record not found"
                Return False
            End If

            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Works like the PPO overload but is keyed by the Auto number. The two overloads share rsMain,
    ''' so whichever ran last decides which row a later save writes to.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Long) As Boolean
        Try
            Dim PensionMaster As dPensionMaster = New dPensionMaster()
            rsMain = PensionMaster.GetRecord(AutoNo)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = "Record not found"
                Return False
            End If

            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the properties through dPensionMaster, and the order of steps matters. History is
    ''' recorded before FillRs so that RecordChanges still sees the stored values in rsMain. The
    ''' Authorised state is set before FillRs so the saved row carries it. FillProperties runs after
    ''' the save so the properties match the row that was written.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            ErrorStr = ""
            Dim PensionMaster As dPensionMaster = New dPensionMaster()
            Dim blnResult As Boolean

            ' Keeps the later row access from failing when no GetRecord has run on this object.
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If

            ' For an insert, the lookup with an empty PPO number replaces rsMain, and its result
            ' is not checked. When it returns False it also leaves "Record not found" in ErrorStr
            ' while the save continues. A new row is then appended, and it becomes Rows(0) for
            ' FillRs when the lookup returned no rows.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                GetRecord("")
                rsMain.Rows.Add(rsMain.NewRow())
            End If

            ' An update with history enabled logs the changes first and marks the record as
            ' modified and awaiting authorisation. With history disabled, as after ClosePension,
            ' Authorised keeps the value set before the call.
            If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                If blnRecordChanges = True Then
                    ' A False result stops the save before rsMain is written.
                    If RecordChanges() = False Then
                        ErrorStr = "Error occured while saving record into history"
                        Return False
                    End If
                    Authorised = EnumClass.AuthorisedEnum.UNAUTHORISED_MODIFIED
                End If
            ElseIf UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' New records always start unauthorised, whatever Authorised held before the call.
                Authorised = EnumClass.AuthorisedEnum.UnAuthorised
            End If

            FillRs()
            ' The same data-layer call serves both modes. The mode only changes how rsMain and
            ' Authorised were prepared above.
            blnResult = PensionMaster.InsertUpdateRecord(rsMain)
            ' Reloads the properties from rsMain, so the values normalised by FillRs (trimmed
            ' names, upper-cased PPONo) and anything the data layer put back into the row show
            ' through the properties.
            FillProperties()
            PensionMaster = Nothing
            Return blnResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Requests closure by marking the record for closing authorisation and saving it as an update
    ''' without a change-history batch. The closing operator, node, date and CloseReason must be set
    ''' before the call, since FillRs writes them in this save. Pass later sets the Closed status
    ''' when the close is approved.
    ''' </summary>
    Public Function ClosePension() As Boolean
        Try
            Authorised = EnumClass.AuthorisedEnum.closingAuthorisation
            ' Must come before the save so that InsertUpdateRecord keeps closingAuthorisation
            ' instead of switching to the modified state.
            blnRecordChanges = False
            Dim blnResult As Boolean = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

            Return blnResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ClosePension", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table for the branch unchanged; exceptions are rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Public Function GetList(ByVal BranchCode As Integer) As DataTable
        Dim rs As DataTable = Nothing

        Try
            Dim PensionMaster As dPensionMaster = New dPensionMaster()
            rs = PensionMaster.GetList(BranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

        Return rs
    End Function
    ''' <summary>
    ''' Passes the branch and pSpr, which defaults to 0, unchanged to the data layer's entry list
    ''' and returns its table.
    ''' </summary>
    Public Function GetUnAuthorisedEntryList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rs As DataTable = Nothing

        Try
            Dim PensionMaster As dPensionMaster = New dPensionMaster()
            rs = PensionMaster.GetUnAuthorisedEntryList(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedEntryList", gModuleName)
        End Try

        Return rs
    End Function
    ''' <summary>
    ''' Same pattern, using the data layer's closing list.
    ''' </summary>
    Public Function GetUnAuthorisedCloseList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rs As DataTable = Nothing

        Try
            Dim PensionMaster As dPensionMaster = New dPensionMaster()
            rs = PensionMaster.GetUnAuthorisedCloseList(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedCloseList", gModuleName)
        End Try

        Return rs
    End Function

    ''' <summary>
    ''' Same pattern, using the data layer's correction list.
    ''' </summary>
    Public Function GetUnAuthorisedCorrectionList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rs As DataTable = Nothing

        Try
            Dim PensionMaster As dPensionMaster = New dPensionMaster()
            rs = PensionMaster.GetUnAuthorisedCorrectionList(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedCorrectionList", gModuleName)
        End Try

        Return rs
    End Function

    ''' <summary>
    ''' True means the data layer reports the PPO number as already present. IsValid consults it
    ''' only in WithKey mode.
    ''' </summary>
    Public Function CheckDuplicate(ByVal PPONo As String) As Boolean
        Try
            Dim PensionMaster As dPensionMaster = New dPensionMaster()
            Return PensionMaster.CheckDuplicate(PPONo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Checks the properties before a save and collects every failure into ErrorStr instead of
    ''' stopping at the first one. It returns True only when ErrorStr ends up blank. The mode
    ''' decides the key check: WithKey requires a new, unused PPONo, every other mode requires an
    ''' authorised record, and ForDelete skips the field checks.
    ''' </summary>
    Public Function IsValid(ByVal Indicator As Short) As Boolean
        Dim oAccount As bAccounts = New bAccounts()
        Dim oBranch As bBranchMaster = New bBranchMaster()
        Dim oPPOControl As bPPOControl = New bPPOControl()

        Try
            ErrorStr = ""
            ' Any Indicator above 3 is treated as 1; values of 3 or less are used as given.
            If Indicator > 3 Then Indicator = 1

            If Indicator = EnumClass.eValidationMode.WithKey Then
                ' A blank PPONo skips the duplicate lookup, so at most one key message can appear.
                If String.IsNullOrEmpty(PPONo) OrElse PPONo.Trim = "" Then
                    ErrorStr = "PPONo is required."
                ElseIf CheckDuplicate(PPONo) = True Then
                    ErrorStr = ErrorStr & "PPONo already exists|"
                End If
            Else
                ' Outside WithKey mode, including ForDelete, the record must already be
                ' authorised.
                If Authorised <> EnumClass.AuthorisedEnum.Authorised Then
                    ErrorStr = ErrorStr & "Record is not authorised.|"
                End If
            End If

            ' Every check from here to the end of the block runs in every mode except ForDelete.
            If Not Indicator = EnumClass.eValidationMode.ForDelete Then 'only ppono to delete
                If String.IsNullOrEmpty(Name) OrElse Name.Trim = "" Then
                    ErrorStr = ErrorStr & "Name is required.|"
                End If

                If BranchCode <= 0 Then
                    ErrorStr = ErrorStr & "BranchCode is required.|"
                End If

                If CreditAcNo <= 0 Then
                    ErrorStr = ErrorStr & "Credit A/c No is required.|"
                End If

                If PPOControlCode <= 0 Then
                    ErrorStr = ErrorStr & "PPOControlCode is required.|"
                End If
                ' The lookups run even when the same value already failed its required check, so
                ' one bad field can add more than one message.
                If (oBranch.GetRecord(BranchCode) = False) Then
                    ErrorStr = ErrorStr & "Branch not found|"
                End If

                ' When the account lookup fails, the account object's own ErrorStr is appended,
                ' and the branch and type checks run only on an account that was found. Example:
                ' an account of branch 12 checked with BranchCode 7 adds "Account must be of 7
                ' branch".
                If (oAccount.GetRecord(CreditAcNo, Nothing, 0, 0, True, True) = False) Then
                    ErrorStr = ErrorStr & oAccount.ErrorStr & "|"
                Else
                    If Not oAccount.BranchCode = BranchCode Then
                        ErrorStr = ErrorStr & "Account must be of " & CStr(BranchCode) & " branch|"
                    End If
                    If Not oAccount.BaseType = EnumClass.BaseTypeEnum.SavingAccounts Then
                        ErrorStr = ErrorStr & "Account must be of saving type |"
                    End If
                End If

                If oPPOControl.GetRecord(PPOControlCode, Nothing) = False Then
                    ErrorStr = ErrorStr & "PPO ControlCode not found.|"
                End If

            End If

            ' The result depends only on the collected text, so a check counts as a failure only
            ' if it appends a message.
            If ErrorStr.Trim.Length > 0 Then
                Return False
            End If

            ' Reached only when ErrorStr is blank.
            IsValid = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            oAccount = Nothing
            oBranch = Nothing
            oPPOControl = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Approves the pending stage of the record named by PPONo. It reads a fresh row from the data
    ''' layer rather than rsMain and takes the stage from that row's Authorised value. It refuses
    ''' when the stage's stored operator equals the supervisor set on this object; otherwise it
    ''' writes the supervisor's fields and the Authorised state and saves. After a correction it
    ''' also updates the history batch.
    ''' </summary>
    Public Function Pass() As Boolean
        Dim PensionMaster As dPensionMaster
        Dim oHistory As dChangeHistory
        Try
            PensionMaster = New dPensionMaster()
            ' Only PPONo and the supervisor, node and date properties of the stage being approved
            ' come from this object, so other property edits do not reach this save.
            Dim rs As DataTable = PensionMaster.GetRecord(PPONo)
            Dim dr As DataRow
            Dim iAuthorised As Integer
            Dim iSupervisor As Integer

            If IsNothing(rs) OrElse rs.Rows.Count = 0 Then
                ErrorStr = "Record not found for authorisation"
                Return False
            End If

            dr = rs.Rows(0)
            ' A NULL Authorised column reads as UnAuthorised, so such a row is handled as a new
            ' entry.
            iAuthorised = IIf(IsDBNull(dr("Authorised")), EnumClass.AuthorisedEnum.UnAuthorised, dr("Authorised"))

            If iAuthorised = EnumClass.AuthorisedEnum.Authorised Then
                ErrorStr = "Record is already authorised."
                Return False
            End If

            ' Maker-checker rule. Example: a row entered by operator 12 cannot be passed with
            ' EntrySpr 12 but can be with EntrySpr 15. A NULL EntryOpr is replaced by the
            ' UnAuthorised enum value before the comparison.
            If iAuthorised = EnumClass.AuthorisedEnum.UnAuthorised Then 'ENTRY 
                iSupervisor = IIf(IsDBNull(dr("EntryOpr")), EnumClass.AuthorisedEnum.UnAuthorised, dr("EntryOpr"))
                If EntrySpr = iSupervisor Then
                    ErrorStr = "Entry Operator and supervisor can not be same."
                    Return False
                Else
                    dr("EntrySpr") = EntrySpr
                    dr("EntryAuthoNode") = EntryAuthoNode
                    dr("EntryAuthoDate") = EntryAuthoDate
                    dr("Authorised") = EnumClass.AuthorisedEnum.Authorised
                End If

            ElseIf iAuthorised = EnumClass.AuthorisedEnum.UNAUTHORISED_MODIFIED Then ' CORRECTION

                ' Same check for the correction stage, against the stored CorrOpr.
                iSupervisor = IIf(IsDBNull(dr("CorrOpr")), EnumClass.AuthorisedEnum.UnAuthorised, dr("CorrOpr"))
                If CorrSpr = iSupervisor Then
                    ErrorStr = "Correction operator and supervisor can not be same."
                    Return False
                Else
                    dr("CorrSpr") = CorrSpr
                    dr("CorrAuthoNode") = CorrAuthoNode
                    dr("CorrAuthoDate") = CorrAuthoDate
                    dr("Authorised") = EnumClass.AuthorisedEnum.Authorised
                End If

            ElseIf iAuthorised = EnumClass.AuthorisedEnum.closingAuthorisation Then
                ' Closing approval is the only path here that sets Status to Closed; entry and
                ' correction approval leave Status unchanged.
                iSupervisor = IIf(IsDBNull(dr("ClosingOpr")), EnumClass.AuthorisedEnum.UnAuthorised, dr("ClosingOpr"))
                If ClosingSpr = iSupervisor Then
                    ErrorStr = "Closing operator and supervisor can not be same."
                    Return False
                Else
                    dr("ClosingSpr") = ClosingSpr
                    dr("ClosingAuthoNode") = ClosingAuthoNode
                    dr("ClosingAuthoDate") = ClosingAuthoDate
                    dr("Authorised") = EnumClass.AuthorisedEnum.Authorised
                    dr("Status") = EnumClass.StatusEnum.Closed
                End If
            End If

            ' A failed save returns before any history batch is touched.
            If PensionMaster.InsertUpdateRecord(rs) = False Then
                ErrorStr = "Error occured while passing record"
                Return False
            End If

            ' The history batch is looked up and updated only after a correction has been saved.
            ' The batch number comes from the first history row returned for this PPO number.
            If iAuthorised = EnumClass.AuthorisedEnum.UNAUTHORISED_MODIFIED Then

                oHistory = New dChangeHistory()
                Dim rsHistory As DataTable

                rsHistory = oHistory.GetListForPensionAcCorrection(PPONo)
                If Not rsHistory Is Nothing AndAlso rsHistory.Rows.Count > 0 Then
                    iBatchID = CInt(rsHistory.Rows(0)("BatchId"))
                End If

                oHistory.UpdateCorrectionBatch(iBatchID, EnumClass.AuthorisedEnum.UnAuthorised, CorrSpr, "", False)

            End If

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        Finally
            PensionMaster = Nothing
            oHistory = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rejects the pending stage of the record named by PPONo, again working on a fresh row from
    ''' the data layer. In every case the row ends up authorised. A rejected entry is also closed. A
    ''' rejected correction gets its old field values back from the change history. A rejected close
    ''' keeps its Status and has CloseReason cleared.
    ''' </summary>
    Public Function Reject() As Boolean
        Dim PensionMaster As dPensionMaster
        Dim oHistory As dChangeHistory = Nothing
        Try
            PensionMaster = New dPensionMaster()

            Dim rs As DataTable = PensionMaster.GetRecord(PPONo)
            Dim dr As DataRow
            Dim iAuthorised As Integer

            If IsNothing(rs) OrElse rs.Rows.Count = 0 Then
                ErrorStr = "Record not found for authorisation"
                Return False
            End If

            dr = rs.Rows(0)
            iAuthorised = IIf(IsDBNull(dr("Authorised")), EnumClass.AuthorisedEnum.UnAuthorised, dr("Authorised"))

            ' An authorised row has no pending stage, so both Pass and Reject refuse it.
            If iAuthorised = EnumClass.AuthorisedEnum.Authorised Then
                ErrorStr = "Record is already authorised."
                Return False
            End If

            ' Unlike Pass, rejection does not compare the operator with the supervisor.
            If iAuthorised = EnumClass.AuthorisedEnum.UnAuthorised Then 'ENTRY
                dr("EntrySpr") = EntrySpr
                dr("EntryAuthoNode") = EntryAuthoNode
                dr("EntryAuthoDate") = EntryAuthoDate
                dr("Authorised") = EnumClass.AuthorisedEnum.Authorised
                ' A rejected entry is not deleted; it remains as an authorised, closed row.
                dr("Status") = EnumClass.StatusEnum.Closed

            ElseIf iAuthorised = EnumClass.AuthorisedEnum.UNAUTHORISED_MODIFIED Then 'CORRECTION

                dr("CorrSpr") = CorrSpr
                dr("CorrAuthoNode") = CorrAuthoNode
                dr("CorrAuthoDate") = CorrAuthoDate
                dr("Authorised") = EnumClass.AuthorisedEnum.Authorised

            ElseIf iAuthorised = EnumClass.AuthorisedEnum.closingAuthorisation Then 'CLOSING
                dr("ClosingSpr") = ClosingSpr
                dr("ClosingAuthoNode") = ClosingAuthoNode
                dr("ClosingAuthoDate") = ClosingAuthoDate
                dr("Authorised") = EnumClass.AuthorisedEnum.Authorised
                ' Status is left as it was, so the record stays open after a rejected close.
                dr("CloseReason") = ""
            End If

            ' The history values are applied to the fresh row before the single save below, so the
            ' rollback and the Authorised change are written together.
            If iAuthorised = EnumClass.AuthorisedEnum.UNAUTHORISED_MODIFIED Then 'update old data if it is correction
                oHistory = New dChangeHistory()
                Dim rsHistory As DataTable

                rsHistory = oHistory.GetListForPensionAcCorrection(PPONo)
                If Not rsHistory Is Nothing AndAlso rsHistory.Rows.Count > 0 Then
                    iBatchID = CInt(rsHistory.Rows(0)("BatchId"))

                    ' Each history row names the changed column by FieldCode, which is matched
                    ' against the column's position in the fetched table. A code that matches no
                    ' position changes nothing.
                    For Each drHistory As DataRow In rsHistory.Rows
                        For iFldCnt As Integer = 0 To rs.Columns.Count - 1
                            If iFldCnt = drHistory("FieldCode") Then
                                Dim dtTarget As System.DateTime
                                ' Dates are kept as text in the history, so date columns are
                                ' parsed with a fixed day/month/year pattern. Text that does not
                                ' match leaves dtTarget at MinValue and is written as NULL, as is
                                ' a NULL old value.
                                If rs.Columns(iFldCnt).DataType.ToString = "System.DateTime" Then
                                    If Not IsDBNull(drHistory("OldValue")) Then
                                        ' Reset before every parse so that a date from the
                                        ' previous history row cannot carry over into this one.
                                        dtTarget = DateTime.MinValue
                                        System.DateTime.TryParseExact(drHistory("OldValue").ToString, "dd/MM/yyyy", New CultureInfo("en-US"), DateTimeStyles.None, dtTarget)
                                        If dtTarget = System.DateTime.MinValue Then dr(iFldCnt) = DBNull.Value Else dr(iFldCnt) = dtTarget
                                    Else
                                        dr(iFldCnt) = DBNull.Value
                                    End If
                                Else
                                    ' Other columns take the stored text directly, and the DataRow
                                    ' converts it to the column's type. A value that cannot
                                    ' convert throws and is rethrown through LANVOVEXError.
                                    dr(iFldCnt) = drHistory("OldValue")
                                End If

                            End If
                        Next
                    Next
                End If

            End If

            ' Saving the whole fetched table writes the rollback and the new Authorised state in
            ' one call.
            If PensionMaster.InsertUpdateRecord(rs) = False Then
                ErrorStr = "Error occured while rejecting record"
                Return False
            End If
            ' oHistory exists here only because this condition is the same one that created it
            ' above.
            If iAuthorised = EnumClass.AuthorisedEnum.UNAUTHORISED_MODIFIED Then
                oHistory.UpdateCorrectionBatch(iBatchID, EnumClass.AuthorisedEnum.UnAuthorised, CorrSpr, "", False)
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        Finally
            PensionMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Logs each field that an update changes into one change-history batch. It rebuilds the stored
    ''' record in a second bPensionMaster from rsMain's first row, which must still hold the values
    ''' from the last load, and compares that copy field by field with this object. Each difference
    ''' becomes one AddChanges entry with the old and new values, readable descriptions, the branch
    ''' working date, the correction operator and node, and the Auto number. PPONo,
    ''' TotalCommutedAmount, Status, Authorised and the audit fields are not compared.
    ''' </summary>
    Private Function RecordChanges() As Boolean

        Dim dtWrkDate As Object
        Dim oHistory As bChangeHistory
        Dim oPensionMaster As bPensionMaster
        Dim oPPOControl As bPPOControl
        Dim oStatistics As bStatistics
        Const pTableName As String = "PensionMaster"
        Dim iFldCnt As Integer
        Dim sFieldName As String
        Dim sNewDescr As String
        Dim sOldDescr As String
        Dim sOldValue As String
        Dim sNewValue As String

        ' Filled by AreOldDateNewDateDiffer for each date pair. They are reused, so each date
        ' block reads them only right after its own call.
        Dim sOldDate, sNewDate As String


        Try
            bFieldsUpdated = False
            ' With nothing loaded there is nothing to compare against, so the update goes ahead
            ' without history.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Return True

            ' A new batch number is drawn on every call, even when no field turns out to differ.
            iBatchID = New bRunningNumbers().NextNumber(9)

            ' The working date is fetched for the BranchCode on this object, which is already the
            ' new branch when the branch is being changed.
            dtWrkDate = FetchWorkingDate(BranchCode)
            oHistory = New bChangeHistory()
            oPensionMaster = New bPensionMaster()
            ' FillProperties is private, but code in the same class can call it on another
            ' instance; this copy holds the values stored in rsMain.
            oPensionMaster.FillProperties(rsMain.Rows(0))
            iFldCnt = 0
            oPPOControl = New bPPOControl()
            oStatistics = New bStatistics()
            ' Names are compared trimmed and case-insensitively: a stored "abc" and an entered
            ' "ABC " log nothing, while a real change is logged with both values trimmed.
            If Not Name.Trim.ToUpper = oPensionMaster.Name.Trim.ToUpper Then
                sFieldName = "Name"
                sOldValue = oPensionMaster.Name.Trim
                sOldDescr = "Old Name : " & oPensionMaster.Name.Trim
                sNewValue = Name.Trim
                sNewDescr = "New Name : " & Name.Trim
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldValue, sOldDescr, sNewValue, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Not BranchCode = oPensionMaster.BranchCode Then
                sFieldName = "BranchCode"
                sOldValue = CStr(oPensionMaster.BranchCode)
                sOldDescr = "Old Branch Code : " & CStr(oPensionMaster.BranchCode)
                sNewValue = CStr(BranchCode)
                sNewDescr = "New BranchCode : " & CStr(BranchCode)
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldValue, sOldDescr, sNewValue, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Not CreditAcNo = oPensionMaster.CreditAcNo Then
                sFieldName = "CreditAcNo"
                sOldValue = CStr(oPensionMaster.CreditAcNo)
                sOldDescr = "Old Credit A/c No : " & CStr(oPensionMaster.CreditAcNo)
                sNewValue = CStr(CreditAcNo)
                sNewDescr = "New Credit A/c No : " & CStr(CreditAcNo)
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldValue, sOldDescr, sNewValue, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If


            If Not PPOControlCode = oPensionMaster.PPOControlCode Then
                ' The same oPPOControl is loaded twice, first for the old code and then for the
                ' new one, so each Description is read directly after its own lookup.
                oPPOControl.GetRecord(oPensionMaster.PPOControlCode, Nothing)
                sFieldName = "PPOControlCode"
                sOldValue = CStr(oPensionMaster.PPOControlCode)
                sOldDescr = "Old PPO ControlCode : " & CStr(oPensionMaster.PPOControlCode) & "(" & oPPOControl.Description & ")"
                oPPOControl.GetRecord(PPOControlCode, Nothing)
                sNewValue = CStr(PPOControlCode)
                sNewDescr = "New PPO ControlCode : " & CStr(PPOControlCode) & "(" & oPPOControl.Description & ")"
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldValue, sOldDescr, sNewValue, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            ' AreOldDateNewDateDiffer decides whether the dates differ and supplies both as text
            ' through sOldDate and sNewDate, which are logged as the old and new values.
            If AreOldDateNewDateDiffer(oPensionMaster.CommencementDate, CommencementDate,
                                       sOldDate, sNewDate) Then
                sFieldName = "CommencementDate"
                sOldDescr = "Old Commencement Date : " & sOldDate
                sNewDescr = "New Commencement Date : " & sNewDate
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldDate, sOldDescr, sNewDate, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            ' Amounts are compared exactly as decimals. The history stores their CStr text, which
            ' Reject later writes back into the column.
            If Not Basic = oPensionMaster.Basic Then
                sFieldName = "Basic"
                sOldValue = CStr(oPensionMaster.Basic)
                sOldDescr = "Old Basic : " & CStr(oPensionMaster.Basic)
                sNewValue = CStr(Basic)
                sNewDescr = "New Basic : " & CStr(Basic)
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldValue, sOldDescr, sNewValue, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Not CommutedAmount = oPensionMaster.CommutedAmount Then
                sFieldName = "CommutedAmount"
                sOldValue = CStr(oPensionMaster.CommutedAmount)
                sOldDescr = "Old Commuted Amount : " & CStr(oPensionMaster.CommutedAmount)
                sNewValue = CStr(CommutedAmount)
                sNewDescr = "New Commuted Amount : " & CStr(CommutedAmount)
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldValue, sOldDescr, sNewValue, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Not PensionType = oPensionMaster.PensionType Then
                sFieldName = "PensionType"
                sOldValue = CStr(oPensionMaster.PensionType)
                ' Code 1 is described as Individual and every other code, 0 included, as Family.
                sOldDescr = "Old Pension Type : " & CStr(oPensionMaster.PensionType) & "(" & IIf(oPensionMaster.PensionType = 1, "Individual", "Family") & ")"
                sNewValue = CStr(PensionType)
                sNewDescr = "New Pension Type : " & CStr(PensionType) & "(" & IIf(PensionType = 1, "Individual", "Family") & ")"
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldValue, sOldDescr, sNewValue, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            ' Trim is called without a Nothing check, so every nominee name on both objects must
            ' be at least an empty string; loading through FillProperties guarantees this.
            If Not NomName1.Trim.ToUpper = oPensionMaster.NomName1.Trim.ToUpper Then
                sFieldName = "NomName1"
                sOldValue = oPensionMaster.NomName1.Trim
                sOldDescr = "Old Nominee1 Name : " & oPensionMaster.NomName1.Trim
                sNewValue = NomName1.Trim
                sNewDescr = "New Nominee1 Name : " & NomName1.Trim
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldValue, sOldDescr, sNewValue, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Not NomRel1 = oPensionMaster.NomRel1 Then
                sFieldName = "NomRel1"
                sOldValue = CStr(oPensionMaster.NomRel1)
                Dim sRelOld, sRelNew As String
                sRelOld = ""
                ' The relation description is looked up only for codes above 0; otherwise the
                ' description shows empty parentheses, such as "0 ()". A lookup that returns False
                ' also leaves the parentheses empty.
                If oPensionMaster.NomRel1 > 0 Then If oStatistics.GetRecord(40, oPensionMaster.NomRel1, Nothing, "") Then sRelOld = oStatistics.Descr
                sOldDescr = "Old Nominee1 Relation : " & CStr(oPensionMaster.NomRel1) & " (" & sRelOld & ")"
                sNewValue = CStr(NomRel1)
                sRelNew = ""
                If NomRel1 > 0 Then If oStatistics.GetRecord(40, NomRel1, Nothing, "") Then sRelNew = oStatistics.Descr
                sNewDescr = "New Nominee1 Relation : " & CStr(NomRel1) & " (" & sRelNew & ")"
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldValue, sOldDescr, sNewValue, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If AreOldDateNewDateDiffer(oPensionMaster.NomDOB1, NomDOB1,
                                       sOldDate, sNewDate) Then
                sFieldName = "NomDOB1"
                sOldDescr = "Old Nominee1 DateOfBirth : " & sOldDate
                sNewDescr = "New Nominee1 DateOfBirth : " & sNewDate
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldDate, sOldDescr, sNewDate, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            ' Nominee slots 2 to 5 repeat the slot 1 checks of name, relation and date of birth
            ' under their own field names.
            If Not NomName2.Trim.ToUpper = oPensionMaster.NomName2.Trim.ToUpper Then
                sFieldName = "NomName2"
                sOldValue = oPensionMaster.NomName2.Trim
                sOldDescr = "Old Nominee2 Name : " & oPensionMaster.NomName2.Trim
                sNewValue = NomName2.Trim
                sNewDescr = "New Nominee2 Name : " & NomName2.Trim
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldValue, sOldDescr, sNewValue, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Not NomRel2 = oPensionMaster.NomRel2 Then
                sFieldName = "NomRel2"
                sOldValue = CStr(oPensionMaster.NomRel2)
                Dim sRelOld, sRelNew As String
                sRelOld = ""
                If oPensionMaster.NomRel2 > 0 Then If oStatistics.GetRecord(40, oPensionMaster.NomRel2, Nothing, "") Then sRelOld = oStatistics.Descr
                sOldDescr = "Old Nominee2 Relation : " & CStr(oPensionMaster.NomRel2) & " (" & sRelOld & ")"
                sNewValue = CStr(NomRel2)
                sRelNew = ""
                If NomRel2 > 0 Then If oStatistics.GetRecord(40, NomRel2, Nothing, "") Then sRelNew = oStatistics.Descr
                sNewDescr = "New Nominee2 Relation : " & CStr(NomRel2) & " (" & sRelNew & ")"
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldValue, sOldDescr, sNewValue, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If AreOldDateNewDateDiffer(oPensionMaster.NomDOB2, NomDOB2,
                                       sOldDate, sNewDate) Then
                sFieldName = "NomDOB2"
                sOldDescr = "Old Nominee2 DateOfBirth : " & sOldDate
                sNewDescr = "New Nominee2 DateOfBirth : " & sNewDate
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldDate, sOldDescr, sNewDate, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Not NomName3.Trim.ToUpper = oPensionMaster.NomName3.Trim.ToUpper Then
                sFieldName = "NomName3"
                sOldValue = oPensionMaster.NomName3.Trim
                sOldDescr = "Old Nominee3 Name : " & oPensionMaster.NomName3.Trim
                sNewValue = NomName3.Trim
                sNewDescr = "New Nominee3 Name : " & NomName3.Trim
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldValue, sOldDescr, sNewValue, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If


            If Not NomRel3 = oPensionMaster.NomRel3 Then
                sFieldName = "NomRel3"
                sOldValue = CStr(oPensionMaster.NomRel3)
                Dim sRelOld, sRelNew As String
                sRelOld = ""
                If oPensionMaster.NomRel3 > 0 Then If oStatistics.GetRecord(40, oPensionMaster.NomRel3, Nothing, "") Then sRelOld = oStatistics.Descr
                sOldDescr = "Old Nominee3 Relation : " & CStr(oPensionMaster.NomRel3) & " (" & sRelOld & ")"
                sNewValue = CStr(NomRel3)
                sRelNew = ""
                If NomRel3 > 0 Then If oStatistics.GetRecord(40, NomRel3, Nothing, "") Then sRelNew = oStatistics.Descr
                sNewDescr = "New Nominee3 Relation : " & CStr(NomRel3) & " (" & sRelNew & ")"
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldValue, sOldDescr, sNewValue, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If AreOldDateNewDateDiffer(oPensionMaster.NomDOB3, NomDOB3,
                                       sOldDate, sNewDate) Then
                sFieldName = "NomDOB3"
                sOldDescr = "Old Nominee3 DateOfBirth : " & sOldDate
                sNewDescr = "New Nominee3 DateOfBirth : " & sNewDate
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldDate, sOldDescr, sNewDate, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Not NomName4.Trim.ToUpper = oPensionMaster.NomName4.Trim.ToUpper Then
                sFieldName = "NomName4"
                sOldValue = oPensionMaster.NomName4.Trim
                sOldDescr = "Old Nominee4 Name : " & oPensionMaster.NomName4.Trim
                sNewValue = NomName4.Trim
                sNewDescr = "New Nominee4 Name : " & NomName4.Trim
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldValue, sOldDescr, sNewValue, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If


            If Not NomRel4 = oPensionMaster.NomRel4 Then
                sFieldName = "NomRel4"
                sOldValue = CStr(oPensionMaster.NomRel4)
                Dim sRelOld, sRelNew As String
                sRelOld = ""
                If oPensionMaster.NomRel4 > 0 Then If oStatistics.GetRecord(40, oPensionMaster.NomRel4, Nothing, "") Then sRelOld = oStatistics.Descr
                sOldDescr = "Old Nominee4 Relation : " & CStr(oPensionMaster.NomRel4) & " (" & sRelOld & ")"
                sNewValue = CStr(NomRel4)
                sRelNew = ""
                If NomRel4 > 0 Then If oStatistics.GetRecord(40, NomRel4, Nothing, "") Then sRelNew = oStatistics.Descr
                sNewDescr = "New Nominee4 Relation : " & CStr(NomRel4) & " (" & sRelNew & ")"
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldValue, sOldDescr, sNewValue, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If AreOldDateNewDateDiffer(oPensionMaster.NomDOB4, NomDOB4,
                                       sOldDate, sNewDate) Then
                sFieldName = "NomDOB4"
                sOldDescr = "Old Nominee4 DateOfBirth : " & sOldDate
                sNewDescr = "New Nominee4 DateOfBirth : " & sNewDate
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldDate, sOldDescr, sNewDate, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Not NomName5.Trim.ToUpper = oPensionMaster.NomName5.Trim.ToUpper Then
                sFieldName = "NomName5"
                sOldValue = oPensionMaster.NomName5.Trim
                sOldDescr = "Old Nominee5 Name : " & oPensionMaster.NomName5.Trim
                sNewValue = NomName5.Trim
                sNewDescr = "New Nominee5 Name : " & NomName5.Trim
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldValue, sOldDescr, sNewValue, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If


            If Not NomRel5 = oPensionMaster.NomRel5 Then
                sFieldName = "NomRel5"
                sOldValue = CStr(oPensionMaster.NomRel5)
                Dim sRelOld, sRelNew As String
                sRelOld = ""
                If oPensionMaster.NomRel5 > 0 Then If oStatistics.GetRecord(40, oPensionMaster.NomRel5, Nothing, "") Then sRelOld = oStatistics.Descr
                sOldDescr = "Old Nominee5 Relation : " & CStr(oPensionMaster.NomRel5) & " (" & sRelOld & ")"
                sNewValue = CStr(NomRel5)
                sRelNew = ""
                If NomRel5 > 0 Then If oStatistics.GetRecord(40, NomRel5, Nothing, "") Then sRelNew = oStatistics.Descr
                sNewDescr = "New Nominee5 Relation : " & CStr(NomRel5) & " (" & sRelNew & ")"
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldValue, sOldDescr, sNewValue, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If AreOldDateNewDateDiffer(oPensionMaster.NomDOB5, NomDOB5,
                                       sOldDate, sNewDate) Then
                sFieldName = "NomDOB5"
                sOldDescr = "Old Nominee5 DateOfBirth : " & sOldDate
                sNewDescr = "New Nominee5 DateOfBirth : " & sNewDate
                oHistory.AddChanges(iFldCnt, iBatchID, pTableName, sFieldName, sOldDate, sOldDescr, sNewDate, sNewDescr, 0, 0, dtWrkDate, CorrOpr, 0, 0, CorrNode, Nothing, AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            ' Returning True only means no exception was raised; bFieldsUpdated records whether
            ' anything was logged.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            oHistory = Nothing
            oPensionMaster = Nothing
            oPPOControl = Nothing
            oStatistics = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts a PPO number into the Auto number through the data layer; the result is the key
    ''' used by the Auto-number overload of GetRecord.
    ''' </summary>
    Public Function GetAutoNo(ByVal PPONo As String) As Long
        Try
            Dim oPensionMaster As dPensionMaster = New dPensionMaster()
            Return oPensionMaster.GetAutoNo(PPONo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Reverse of GetAutoNo: converts an Auto number back into its PPO number through the data
    ''' layer.
    ''' </summary>
    Public Function GetPPONo(ByVal AutoNo As Long) As String
        Try
            Dim oPensionMaster As dPensionMaster = New dPensionMaster()
            Return oPensionMaster.GetPPONo(AutoNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPPONo", gModuleName)
        End Try
    End Function

End Class
