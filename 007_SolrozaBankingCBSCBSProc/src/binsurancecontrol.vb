' Loads, saves and lists insurance-control settings through the CBSData.dinsurancecontrol data
' layer. A single DataTable, rsMain, links the database to the public properties. GetRecord fills
' rsMain and copies its first row into the properties. InsertUpdateRecord later writes the
' properties back into that row and hands the table to the data layer. On an update, the stored
' row is first compared field by field with the properties, and each difference goes to change
' history under one batch number; an insert writes one history entry after the save instead.
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Extension.Utilities

''' <summary>
''' Holds an insurance type, five Amount values each grouped with three ReserveGL and
''' ReservePercentage pairs, and four standalone account numbers. The first digit after ReserveGL or
''' ReservePercentage matches the Amount it is grouped with. Callers set the properties and then
''' call InsertUpdateRecord. For an update, GetRecord must have loaded the row first so that rsMain
''' holds the stored values used for comparison. CorrectedOpr and CorrectedNode should be set before
''' saving, because both are passed into the change-history calls.
''' </summary>
Public Class binsurancecontrol
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed with each procedure name to LANVOVEXError, so wrapped errors show which class
    ''' raised them.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.binsurancecontrol"

    ''' <summary>
    ''' Backing fields for the properties below. Account numbers are Double, while amounts and
    ''' percentages are Decimal. That split is why RecordChanges reads GL columns with
    ''' GetDoubleValue and the other columns with GetDecimalValue, so each comparison is made
    ''' between values of the same type.
    ''' </summary>
    Private mvarInsuranceType As Integer
    Private mvarAmount1 As Decimal
    Private mvarReserveGL11 As Double
    Private mvarReservePercentage11 As Decimal
    Private mvarReserveGL12 As Double
    Private mvarReservePercentage12 As Decimal
    Private mvarReserveGL13 As Double
    Private mvarReservePercentage13 As Decimal
    Private mvarAmount2 As Decimal
    Private mvarReserveGL21 As Double
    Private mvarReservePercentage21 As Decimal
    Private mvarReserveGL22 As Double
    Private mvarReservePercentage22 As Decimal
    Private mvarReserveGL23 As Double
    Private mvarReservePercentage23 As Decimal
    Private mvarAmount3 As Decimal
    Private mvarReserveGL31 As Double
    Private mvarReservePercentage31 As Decimal
    Private mvarReserveGL32 As Double
    Private mvarReservePercentage32 As Decimal
    Private mvarReserveGL33 As Double
    Private mvarReservePercentage33 As Decimal
    Private mvarAmount4 As Decimal
    Private mvarReserveGL41 As Double
    Private mvarReservePercentage41 As Decimal
    Private mvarReserveGL42 As Double
    Private mvarReservePercentage42 As Decimal
    Private mvarReserveGL43 As Double
    Private mvarReservePercentage43 As Decimal
    Private mvarAmount5 As Decimal
    Private mvarReserveGL51 As Double
    Private mvarReservePercentage51 As Decimal
    Private mvarReserveGL52 As Double
    Private mvarReservePercentage52 As Decimal
    Private mvarReserveGL53 As Double
    Private mvarReservePercentage53 As Decimal
    ''' <summary>
    ''' The four standalone account numbers sit outside the five Amount groups. They are loaded,
    ''' written and compared in the same way as the grouped fields, and FillProperties reads a null
    ''' column for any of them as 0.
    ''' </summary>
    Private mvarAmortizationGLAcno As Double
    Private mvarInsurancePLAcno As Double
    Private mvarInsuranceClaimPLAcno As Double
    Private mvarInsuranceClaimBCGLAcno As Double

    ''' <summary>
    ''' Change-history batch number drawn at the start of RecordChanges. Every AddChanges call made
    ''' during that run passes this same value, so all field differences from one save share a
    ''' single batch number.
    ''' </summary>
    Private iBatchID As Integer
    ''' <summary>
    ''' Set to True by RecordChanges whenever a stored column differs from its property. No shown
    ''' method in this class sets it back to False.
    ''' </summary>
    Private bDataChanged As Boolean

    ''' <summary>
    ''' Passed as both operator arguments of AddChanges and of ADDChangeHistory. Its value at the
    ''' moment InsertUpdateRecord runs is what the history entries carry.
    ''' </summary>
    Public CorrectedOpr As Integer
    ''' <summary>
    ''' Passed as the node argument of both AddChanges and ADDChangeHistory.
    ''' </summary>
    Public CorrectedNode As Integer      'Maker Node Number
    ''' <summary>
    ''' Shared working table. GetRecord replaces it with the data layer's result, and FillProperties
    ''' and FillRs read and write only its first row. RecordChanges compares that row before it is
    ''' overwritten, and InsertUpdateRecord hands the whole table back to the data layer.
    ''' </summary>
    Private rsMain As New DataTable
    ''' <summary>
    ''' Row chosen by InsertUpdateRecord: a newly added row on insert, otherwise the first row of
    ''' rsMain. FillRs and FillProperties work through Rows(0), not through this field.
    ''' </summary>
    Private dr As DataRow

    ''' <summary>
    ''' Lookup value for the record. InsertUpdateRecord passes it to GetRecord when reloading, and
    ''' every change-history call receives it in several argument positions. RecordChanges does not
    ''' compare it, so a changed InsuranceType produces no field-change entry.
    ''' </summary>
    Public Property InsuranceType() As Integer
        Get
            InsuranceType = mvarInsuranceType
        End Get
        Set(ByVal Value As Integer)
            mvarInsuranceType = Value
        End Set
    End Property
    ''' <summary>
    ''' First amount group, whose reserve settings are ReserveGL11 to ReserveGL13 and
    ''' ReservePercentage11 to ReservePercentage13. Groups 2 to 5 repeat the same shape, with the
    ''' group number as the first digit.
    ''' </summary>
    Public Property Amount1() As Decimal
        Get
            Amount1 = mvarAmount1
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount1 = Value
        End Set
    End Property
    ''' <summary>
    ''' Account number held as Double, like every ReserveGL property. FillRs stores it in the column
    ''' of the same name, and RecordChanges compares it through GetDoubleValue.
    ''' </summary>
    Public Property ReserveGL11() As Double
        Get
            ReserveGL11 = mvarReserveGL11
        End Get
        Set(ByVal Value As Double)
            mvarReserveGL11 = Value
        End Set
    End Property
    ''' <summary>
    ''' Held as Decimal. Nothing in this class checks its range, so any Decimal value set here is
    ''' written to the row as given.
    ''' </summary>
    Public Property ReservePercentage11() As Decimal
        Get
            ReservePercentage11 = mvarReservePercentage11
        End Get
        Set(ByVal Value As Decimal)
            mvarReservePercentage11 = Value
        End Set
    End Property
    Public Property ReserveGL12() As Double
        Get
            ReserveGL12 = mvarReserveGL12
        End Get
        Set(ByVal Value As Double)
            mvarReserveGL12 = Value
        End Set
    End Property
    Public Property ReservePercentage12() As Decimal
        Get
            ReservePercentage12 = mvarReservePercentage12
        End Get
        Set(ByVal Value As Decimal)
            mvarReservePercentage12 = Value
        End Set
    End Property
    Public Property ReserveGL13() As Double
        Get
            ReserveGL13 = mvarReserveGL13
        End Get
        Set(ByVal Value As Double)
            mvarReserveGL13 = Value
        End Set
    End Property
    Public Property ReservePercentage13() As Decimal
        Get
            ReservePercentage13 = mvarReservePercentage13
        End Get
        Set(ByVal Value As Decimal)
            mvarReservePercentage13 = Value
        End Set
    End Property


    ''' <summary>
    ''' Second amount group, paired with ReserveGL21 to ReserveGL23 and ReservePercentage21 to
    ''' ReservePercentage23. It is loaded, written and compared exactly like the first group.
    ''' </summary>
    Public Property Amount2() As Decimal
        Get
            Amount2 = mvarAmount2
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount2 = Value
        End Set
    End Property
    Public Property ReserveGL21() As Double
        Get
            ReserveGL21 = mvarReserveGL21
        End Get
        Set(ByVal Value As Double)
            mvarReserveGL21 = Value
        End Set
    End Property
    Public Property ReservePercentage21() As Decimal
        Get
            ReservePercentage21 = mvarReservePercentage21
        End Get
        Set(ByVal Value As Decimal)
            mvarReservePercentage21 = Value
        End Set
    End Property
    Public Property ReserveGL22() As Double
        Get
            ReserveGL22 = mvarReserveGL22
        End Get
        Set(ByVal Value As Double)
            mvarReserveGL22 = Value
        End Set
    End Property
    Public Property ReservePercentage22() As Decimal
        Get
            ReservePercentage22 = mvarReservePercentage22
        End Get
        Set(ByVal Value As Decimal)
            mvarReservePercentage22 = Value
        End Set
    End Property
    Public Property ReserveGL23() As Double
        Get
            ReserveGL23 = mvarReserveGL23
        End Get
        Set(ByVal Value As Double)
            mvarReserveGL23 = Value
        End Set
    End Property
    Public Property ReservePercentage23() As Decimal
        Get
            ReservePercentage23 = mvarReservePercentage23
        End Get
        Set(ByVal Value As Decimal)
            mvarReservePercentage23 = Value
        End Set
    End Property

    ''' <summary>
    ''' Third amount group, paired with ReserveGL31 to ReserveGL33 and ReservePercentage31 to
    ''' ReservePercentage33.
    ''' </summary>
    Public Property Amount3() As Decimal
        Get
            Amount3 = mvarAmount3
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount3 = Value
        End Set
    End Property
    Public Property ReserveGL31() As Double
        Get
            ReserveGL31 = mvarReserveGL31
        End Get
        Set(ByVal Value As Double)
            mvarReserveGL31 = Value
        End Set
    End Property
    Public Property ReservePercentage31() As Decimal
        Get
            ReservePercentage31 = mvarReservePercentage31
        End Get
        Set(ByVal Value As Decimal)
            mvarReservePercentage31 = Value
        End Set
    End Property
    Public Property ReserveGL32() As Double
        Get
            ReserveGL32 = mvarReserveGL32
        End Get
        Set(ByVal Value As Double)
            mvarReserveGL32 = Value
        End Set
    End Property
    Public Property ReservePercentage32() As Decimal
        Get
            ReservePercentage32 = mvarReservePercentage32
        End Get
        Set(ByVal Value As Decimal)
            mvarReservePercentage32 = Value
        End Set
    End Property
    Public Property ReserveGL33() As Double
        Get
            ReserveGL33 = mvarReserveGL33
        End Get
        Set(ByVal Value As Double)
            mvarReserveGL33 = Value
        End Set
    End Property
    Public Property ReservePercentage33() As Decimal
        Get
            ReservePercentage33 = mvarReservePercentage33
        End Get
        Set(ByVal Value As Decimal)
            mvarReservePercentage33 = Value
        End Set
    End Property

    ''' <summary>
    ''' Fourth amount group, paired with ReserveGL41 to ReserveGL43 and ReservePercentage41 to
    ''' ReservePercentage43. RecordChanges reads two of this group's GL columns under the spelling
    ''' ReservegL.
    ''' </summary>
    Public Property Amount4() As Decimal
        Get
            Amount4 = mvarAmount4
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount4 = Value
        End Set
    End Property
    Public Property ReserveGL41() As Double
        Get
            ReserveGL41 = mvarReserveGL41
        End Get
        Set(ByVal Value As Double)
            mvarReserveGL41 = Value
        End Set
    End Property
    Public Property ReservePercentage41() As Decimal
        Get
            ReservePercentage41 = mvarReservePercentage41
        End Get
        Set(ByVal Value As Decimal)
            mvarReservePercentage41 = Value
        End Set
    End Property
    Public Property ReserveGL42() As Double
        Get
            ReserveGL42 = mvarReserveGL42
        End Get
        Set(ByVal Value As Double)
            mvarReserveGL42 = Value
        End Set
    End Property
    Public Property ReservePercentage42() As Decimal
        Get
            ReservePercentage42 = mvarReservePercentage42
        End Get
        Set(ByVal Value As Decimal)
            mvarReservePercentage42 = Value
        End Set
    End Property
    Public Property ReserveGL43() As Double
        Get
            ReserveGL43 = mvarReserveGL43
        End Get
        Set(ByVal Value As Double)
            mvarReserveGL43 = Value
        End Set
    End Property
    Public Property ReservePercentage43() As Decimal
        Get
            ReservePercentage43 = mvarReservePercentage43
        End Get
        Set(ByVal Value As Decimal)
            mvarReservePercentage43 = Value
        End Set
    End Property

    ''' <summary>
    ''' Fifth and last amount group, paired with ReserveGL51 to ReserveGL53 and ReservePercentage51
    ''' to ReservePercentage53.
    ''' </summary>
    Public Property Amount5() As Decimal
        Get
            Amount5 = mvarAmount5
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount5 = Value
        End Set
    End Property
    Public Property ReserveGL51() As Double
        Get
            ReserveGL51 = mvarReserveGL51
        End Get
        Set(ByVal Value As Double)
            mvarReserveGL51 = Value
        End Set
    End Property
    Public Property ReservePercentage51() As Decimal
        Get
            ReservePercentage51 = mvarReservePercentage51
        End Get
        Set(ByVal Value As Decimal)
            mvarReservePercentage51 = Value
        End Set
    End Property
    Public Property ReserveGL52() As Double
        Get
            ReserveGL52 = mvarReserveGL52
        End Get
        Set(ByVal Value As Double)
            mvarReserveGL52 = Value
        End Set
    End Property
    Public Property ReservePercentage52() As Decimal
        Get
            ReservePercentage52 = mvarReservePercentage52
        End Get
        Set(ByVal Value As Decimal)
            mvarReservePercentage52 = Value
        End Set
    End Property
    Public Property ReserveGL53() As Double
        Get
            ReserveGL53 = mvarReserveGL53
        End Get
        Set(ByVal Value As Double)
            mvarReserveGL53 = Value
        End Set
    End Property
    Public Property ReservePercentage53() As Decimal
        Get
            ReservePercentage53 = mvarReservePercentage53
        End Get
        Set(ByVal Value As Decimal)
            mvarReservePercentage53 = Value
        End Set
    End Property


    ''' <summary>
    ''' First of the four standalone account numbers. Like the other three, it is Double, defaults
    ''' to 0 when the stored column is null, and is compared last in RecordChanges.
    ''' </summary>
    Public Property AmortizationGLAcno() As Double
        Get
            AmortizationGLAcno = mvarAmortizationGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarAmortizationGLAcno = Value
        End Set
    End Property
    Public Property InsurancePLAcno() As Double
        Get
            InsurancePLAcno = mvarInsurancePLAcno
        End Get
        Set(ByVal Value As Double)
            mvarInsurancePLAcno = Value
        End Set
    End Property
    Public Property InsuranceClaimPLAcno() As Double
        Get
            InsuranceClaimPLAcno = mvarInsuranceClaimPLAcno
        End Get
        Set(ByVal Value As Double)
            mvarInsuranceClaimPLAcno = Value
        End Set
    End Property
    Public Property InsuranceClaimBCGLAcno() As Double
        Get
            InsuranceClaimBCGLAcno = mvarInsuranceClaimBCGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarInsuranceClaimBCGLAcno = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies the first row of rsMain into the properties, column by column. It needs at least one
    ''' row: on an empty table Rows(0) throws, and that error reaches the caller wrapped by
    ''' LANVOVEXError. GetRecord calls it only after checking the row count. InsertUpdateRecord
    ''' calls it after the save, so the properties then show what the row holds once the data layer
    ''' returns.
    ''' </summary>
    Private Sub FillProperties()
        Const strProcName As String = "FillProperties"
        Try
            With rsMain
                ' IIf always evaluates both arguments, so every line reads its column twice. Null
                ' InsuranceType, amounts, percentages and account numbers are
                ' taken as 0.
                InsuranceType = IIf(IsDBNull(rsMain.Rows(0).Item("InsuranceType")), 0, rsMain.Rows(0)("InsuranceType"))
                ' IIf returns Object, which is converted implicitly to each property's type. A
                ' stored value that cannot convert to Decimal or Double therefore throws here and
                ' is rethrown, leaving earlier properties already overwritten.
                Amount1 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount1")), 0, rsMain.Rows(0)("Amount1"))
                ReserveGL11 = IIf(IsDBNull(rsMain.Rows(0).Item("ReserveGL11")), 0, rsMain.Rows(0)("ReserveGL11"))
                ReservePercentage11 = IIf(IsDBNull(rsMain.Rows(0).Item("ReservePercentage11")), 0, rsMain.Rows(0)("ReservePercentage11"))
                ReserveGL12 = IIf(IsDBNull(rsMain.Rows(0).Item("ReserveGL12")), 0, rsMain.Rows(0)("ReserveGL12"))
                ReservePercentage12 = IIf(IsDBNull(rsMain.Rows(0).Item("ReservePercentage12")), 0, rsMain.Rows(0)("ReservePercentage12"))
                ReserveGL13 = IIf(IsDBNull(rsMain.Rows(0).Item("ReserveGL13")), 0, rsMain.Rows(0)("ReserveGL13"))
                ReservePercentage13 = IIf(IsDBNull(rsMain.Rows(0).Item("ReservePercentage13")), 0, rsMain.Rows(0)("ReservePercentage13"))
                Amount2 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount2")), 0, rsMain.Rows(0)("Amount2"))
                ReserveGL21 = IIf(IsDBNull(rsMain.Rows(0).Item("ReserveGL21")), 0, rsMain.Rows(0)("ReserveGL21"))
                ReservePercentage21 = IIf(IsDBNull(rsMain.Rows(0).Item("ReservePercentage21")), 0, rsMain.Rows(0)("ReservePercentage21"))
                ReserveGL22 = IIf(IsDBNull(rsMain.Rows(0).Item("ReserveGL22")), 0, rsMain.Rows(0)("ReserveGL22"))
                ReservePercentage22 = IIf(IsDBNull(rsMain.Rows(0).Item("ReservePercentage22")), 0, rsMain.Rows(0)("ReservePercentage22"))
                ReserveGL23 = IIf(IsDBNull(rsMain.Rows(0).Item("ReserveGL23")), 0, rsMain.Rows(0)("ReserveGL23"))
                ReservePercentage23 = IIf(IsDBNull(rsMain.Rows(0).Item("ReservePercentage23")), 0, rsMain.Rows(0)("ReservePercentage23"))

                Amount3 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount3")), 0, rsMain.Rows(0)("Amount3"))
                ReserveGL31 = IIf(IsDBNull(rsMain.Rows(0).Item("ReserveGL31")), 0, rsMain.Rows(0)("ReserveGL31"))
                ReservePercentage31 = IIf(IsDBNull(rsMain.Rows(0).Item("ReservePercentage31")), 0, rsMain.Rows(0)("ReservePercentage31"))
                ReserveGL32 = IIf(IsDBNull(rsMain.Rows(0).Item("ReserveGL32")), 0, rsMain.Rows(0)("ReserveGL32"))
                ReservePercentage32 = IIf(IsDBNull(rsMain.Rows(0).Item("ReservePercentage32")), 0, rsMain.Rows(0)("ReservePercentage32"))
                ReserveGL33 = IIf(IsDBNull(rsMain.Rows(0).Item("ReserveGL33")), 0, rsMain.Rows(0)("ReserveGL33"))
                ReservePercentage33 = IIf(IsDBNull(rsMain.Rows(0).Item("ReservePercentage33")), 0, rsMain.Rows(0)("ReservePercentage33"))

                Amount4 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount4")), 0, rsMain.Rows(0)("Amount4"))
                ReserveGL41 = IIf(IsDBNull(rsMain.Rows(0).Item("ReserveGL41")), 0, rsMain.Rows(0)("ReserveGL41"))
                ReservePercentage41 = IIf(IsDBNull(rsMain.Rows(0).Item("ReservePercentage41")), 0, rsMain.Rows(0)("ReservePercentage41"))
                ReserveGL42 = IIf(IsDBNull(rsMain.Rows(0).Item("ReserveGL42")), 0, rsMain.Rows(0)("ReserveGL42"))
                ReservePercentage42 = IIf(IsDBNull(rsMain.Rows(0).Item("ReservePercentage42")), 0, rsMain.Rows(0)("ReservePercentage42"))
                ReserveGL43 = IIf(IsDBNull(rsMain.Rows(0).Item("ReserveGL43")), 0, rsMain.Rows(0)("ReserveGL43"))
                ReservePercentage43 = IIf(IsDBNull(rsMain.Rows(0).Item("ReservePercentage43")), 0, rsMain.Rows(0)("ReservePercentage43"))

                Amount5 = IIf(IsDBNull(rsMain.Rows(0).Item("Amount5")), 0, rsMain.Rows(0)("Amount5"))
                ReserveGL51 = IIf(IsDBNull(rsMain.Rows(0).Item("ReserveGL51")), 0, rsMain.Rows(0)("ReserveGL51"))
                ReservePercentage51 = IIf(IsDBNull(rsMain.Rows(0).Item("ReservePercentage51")), 0, rsMain.Rows(0)("ReservePercentage51"))
                ReserveGL52 = IIf(IsDBNull(rsMain.Rows(0).Item("ReserveGL52")), 0, rsMain.Rows(0)("ReserveGL52"))
                ReservePercentage52 = IIf(IsDBNull(rsMain.Rows(0).Item("ReservePercentage52")), 0, rsMain.Rows(0)("ReservePercentage52"))
                ReserveGL53 = IIf(IsDBNull(rsMain.Rows(0).Item("ReserveGL53")), 0, rsMain.Rows(0)("ReserveGL53"))
                ReservePercentage53 = IIf(IsDBNull(rsMain.Rows(0).Item("ReservePercentage53")), 0, rsMain.Rows(0)("ReservePercentage53"))

                AmortizationGLAcno = IIf(IsDBNull(rsMain.Rows(0).Item("AmortizationGLAcno")), 0, rsMain.Rows(0)("AmortizationGLAcno"))
                InsurancePLAcno = IIf(IsDBNull(rsMain.Rows(0).Item("InsurancePLAcno")), 0, rsMain.Rows(0)("InsurancePLAcno"))
                InsuranceClaimPLAcno = IIf(IsDBNull(rsMain.Rows(0).Item("InsuranceClaimPLAcno")), 0, rsMain.Rows(0)("InsuranceClaimPLAcno"))
                InsuranceClaimBCGLAcno = IIf(IsDBNull(rsMain.Rows(0).Item("InsuranceClaimBCGLAcno")), 0, rsMain.Rows(0)("InsuranceClaimBCGLAcno"))

            End With
        Catch exp As Exception
            ' Every method here wraps any exception with its procedure name and g_modName through
            ' LANVOVEXError and rethrows it. Callers receive the exception, never a partial result.
            Throw LANVOVEXError(exp, strProcName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes every property, InsuranceType included, into the first row
    ''' of rsMain. Because each property is a value type, a property left unset writes 0 rather than
    ''' null. InsertUpdateRecord calls it only after a row has been chosen, so Rows(0) exists by
    ''' then.
    ''' </summary>
    Private Sub FillRs()
        Const strProcName As String = "FillRs"
        Try
            ' Column names here must match those read in FillProperties and RecordChanges. A name
            ' missing from the table makes the assignment throw, and the error is rethrown through
            ' LANVOVEXError.
            With rsMain
                ' InsuranceType is written as well, so a newly inserted row carries the same type
                ' number that ADDChangeHistory receives after the save.
                .Rows(0).Item("InsuranceType") = InsuranceType
                ' Each value is assigned as its property type: Decimal for amounts and
                ' percentages, Double for account numbers. The row then converts it to the
                ' column's own type.
                .Rows(0).Item("Amount1") = Amount1
                .Rows(0).Item("ReserveGL11") = ReserveGL11
                .Rows(0).Item("ReservePercentage11") = ReservePercentage11
                .Rows(0).Item("ReserveGL12") = ReserveGL12
                .Rows(0).Item("ReservePercentage12") = ReservePercentage12
                .Rows(0).Item("ReserveGL13") = ReserveGL13
                .Rows(0).Item("ReservePercentage13") = ReservePercentage13
                .Rows(0).Item("Amount2") = Amount2
                .Rows(0).Item("ReserveGL21") = ReserveGL21
                .Rows(0).Item("ReservePercentage21") = ReservePercentage21
                .Rows(0).Item("ReserveGL22") = ReserveGL22
                .Rows(0).Item("ReservePercentage22") = ReservePercentage22
                .Rows(0).Item("ReserveGL23") = ReserveGL23
                .Rows(0).Item("ReservePercentage23") = ReservePercentage23
                .Rows(0).Item("Amount3") = Amount3
                .Rows(0).Item("ReserveGL31") = ReserveGL31
                .Rows(0).Item("ReservePercentage31") = ReservePercentage31
                .Rows(0).Item("ReserveGL32") = ReserveGL32
                .Rows(0).Item("ReservePercentage32") = ReservePercentage32
                .Rows(0).Item("ReserveGL33") = ReserveGL33
                .Rows(0).Item("ReservePercentage33") = ReservePercentage33
                .Rows(0).Item("Amount4") = Amount4
                .Rows(0).Item("ReserveGL41") = ReserveGL41
                .Rows(0).Item("ReservePercentage41") = ReservePercentage41
                .Rows(0).Item("ReserveGL42") = ReserveGL42
                .Rows(0).Item("ReservePercentage42") = ReservePercentage42
                .Rows(0).Item("ReserveGL43") = ReserveGL43
                .Rows(0).Item("ReservePercentage43") = ReservePercentage43
                .Rows(0).Item("Amount5") = Amount5
                .Rows(0).Item("ReserveGL51") = ReserveGL51
                .Rows(0).Item("ReservePercentage51") = ReservePercentage51
                .Rows(0).Item("ReserveGL52") = ReserveGL52
                .Rows(0).Item("ReservePercentage52") = ReservePercentage52
                .Rows(0).Item("ReserveGL53") = ReserveGL53
                .Rows(0).Item("ReservePercentage53") = ReservePercentage53

                ' The standalone account numbers are written last, mirroring their order in
                ' FillProperties and RecordChanges.
                .Rows(0).Item("AmortizationGLAcno") = AmortizationGLAcno
                .Rows(0).Item("InsurancePLAcno") = InsurancePLAcno
                .Rows(0).Item("InsuranceClaimPLAcno") = InsuranceClaimPLAcno
                .Rows(0).Item("InsuranceClaimBCGLAcno") = InsuranceClaimBCGLAcno

            End With
        Catch exp As Exception
            Throw LANVOVEXError(exp, strProcName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer returns at least one row. Otherwise the result stays
    ''' at its default of False and the properties keep whatever values they held before. Failures
    ''' are rethrown through LANVOVEXError rather than reported as False.
    ''' </summary>
    Public Function GetRecord(ByVal intInsuranceType As Integer, Optional ByRef sQuery As Object = Nothing) As Boolean
        ' The object created at declaration is replaced by a fresh instance at the start of the
        ' Try block, and only that second instance is called.
        Dim impInsuranceControlDAL As CBSData.dinsurancecontrol = New CBSData.dinsurancecontrol
        Const strProcName As String = "GetRecord"
        Try

            impInsuranceControlDAL = New CBSData.dinsurancecontrol
            ' sQuery is converted to Date before reaching the data layer. When it is omitted,
            ' CType turns Nothing into the default Date value, and a value that cannot convert to
            ' Date throws. rsMain is replaced outright, so any earlier table and its rows are
            ' dropped even when the new result is empty.
            rsMain = impInsuranceControlDAL.GetRecord(intInsuranceType, CType(sQuery, Date), Nothing)
            ' With zero rows the properties stay untouched and the function returns its default
            ' False. With one or more rows, only the first row is copied into the properties.
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
                ' Leaves with the True just assigned, skipping the release of the data-layer
                ' object below.
                Exit Function
            End If
            ' Reached only on the empty-result path.
            impInsuranceControlDAL = Nothing
        Catch exp As Exception
            Throw LANVOVEXError(exp, strProcName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the properties in a fixed sequence. It first chooses or creates the row, then logs
    ''' field changes on update, copies the properties into the row and passes rsMain to the data
    ''' layer. The method returns that layer's Boolean result. Afterward it reloads the properties
    ''' from the row and, on insert, writes one history entry. UpdateMode is ByRef but is only read.
    ''' An update needs GetRecord to have loaded a row first, because an empty rsMain makes Rows(0)
    ''' throw before anything is written.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim impInsuranceControlDAL As CBSData.dinsurancecontrol = New CBSData.dinsurancecontrol
        Const strProcName As String = "InsertUpdateRecord"
        Try

            impInsuranceControlDAL = New CBSData.dinsurancecontrol
            ' On insert, or when rsMain is Nothing, the table is reloaded by InsuranceType so that
            ' it carries the columns FillRs writes. A bare new DataTable has no columns, and
            ' FillRs would throw on the first named column. Or evaluates both sides here, which
            ' reads nothing from rsMain's contents.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' Placeholder only; GetRecord on the next line replaces rsMain with the data
                ' layer's table.
                rsMain = New DataTable
                Me.GetRecord(Me.InsuranceType)
            End If

            ' Insert appends a blank row, and any other mode works on the first loaded row. When
            ' the lookup above returned no row, the appended row is Rows(0), which is the row
            ' FillRs and FillProperties use.
            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            Else
                ' On update this needs a loaded row. An empty rsMain throws here, before any
                ' history or save takes place.
                dr = rsMain.Rows(0)
            End If

            ' RecordChanges must run before FillRs. Until then Rows(0) still holds the stored
            ' values; after FillRs the row equals the properties and no difference would be found.
            ' Only Update mode logs field changes, and Insert logs a single entry after saving.
            If UpdateMode = DataUpdateEnum.Update Then
                Call RecordChanges()
            End If

            ' Overwrites the stored values in Rows(0), including those RecordChanges has just
            ' compared, with the current properties.
            Call FillRs()

            ' The data layer's Boolean becomes the method's result. If this call throws, the steps
            ' below do not run, so no history entry is written for an insert.
            InsertUpdateRecord = impInsuranceControlDAL.InsertUpdateRecord(rsMain)
            ' Reloads the properties from Rows(0) after the save, so they reflect the row as the
            ' data layer left it.
            Call FillProperties()
            'ADD CHANGE HISTORY
            If UpdateMode = DataUpdateEnum.Insert Then
                ' InsuranceType fills several arguments, including the description text built as
                ' "New InsuranceType " plus the number, so type 3 gives "New InsuranceType 3".
                ' CorrectedOpr fills both operator positions and CorrectedNode the node position.
                ADDChangeHistory(9999, "insurancecontrol", "InsuranceType", InsuranceType, "New InsuranceType " & InsuranceType, InsuranceType, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, InsuranceType, 0, Nothing, Nothing, 0)
            End If
            impInsuranceControlDAL = Nothing
        Catch exp As Exception
            ' An error after the data-layer save, for instance in FillProperties or
            ' ADDChangeHistory, is still rethrown. In that case the caller gets the exception, not
            ' the save's True result.
            Throw LANVOVEXError(exp, strProcName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's list table as it comes back. It reads neither rsMain nor the
    ''' properties and changes neither, so calling it does not affect a pending save.
    ''' </summary>
    Public Function GetList() As DataTable
        Const strProcName As String = "GetList"
        Try
            Dim objInsuranceDAL As CBSData.dinsurancecontrol = New CBSData.dinsurancecontrol
            Dim rsRecord As New DataTable

            rsRecord = objInsuranceDAL.GetList
            Return rsRecord
        Catch exp As Exception
            Throw LANVOVEXError(exp, strProcName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Compares each stored column in Rows(0) with its property, except InsuranceType. For each
    ''' difference it sets bDataChanged and calls AddChanges with the old value, an "Old
    ''' &lt;field&gt; : &lt;value&gt;" text, the new value and a "New &lt;field&gt;: &lt;value&gt;"
    ''' text, plus InsuranceType, the working date, CorrectedOpr and CorrectedNode. Equal fields add
    ''' nothing. It must run while Rows(0) still holds the stored values, which is why
    ''' InsertUpdateRecord calls it before FillRs.
    ''' </summary>
    Private Sub RecordChanges()
        Const strProcName As String = "RecordChanges"
        Try
            Dim dtWorkingDate As Object
            Dim objChangeHistory As bChangeHistory
            ' The working date is fetched once and shared by every AddChanges call in this run.
            dtWorkingDate = FetchWorkingDate(9999)

            ' One new batch number is drawn per call, before any comparison, so a number is
            ' consumed even when no field differs.
            iBatchID = (New bRunningNumbers).NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            With rsMain
                ' A single bChangeHistory object receives every entry of this run.
                objChangeHistory = New bChangeHistory
                ' Worked example: a stored Amount1 of 1000 against a property of 1500 differs. The
                ' entry then gets old value 1000 with text "Old Amount1 : 1000" and new value 1500
                ' with text "New Amount1: 1500". A stored 1500 would add nothing.
                If GetDecimalValue(rsMain.Rows(0)("Amount1")) <> Amount1 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "Amount1", GetDecimalValue(rsMain.Rows(0)("Amount1")), "Old Amount1 : " & GetDecimalValue(rsMain.Rows(0)("Amount1")), Amount1, "New Amount1: " & Amount1, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                ' GL columns are read with GetDoubleValue to match the Double properties, while
                ' amounts and percentages use GetDecimalValue to match the Decimal ones.
                If GetDoubleValue(rsMain.Rows(0)("ReserveGL11")) <> ReserveGL11 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReserveGL11", GetDoubleValue(rsMain.Rows(0)("ReserveGL11")), "Old ReserveGL11 : " & GetDoubleValue(rsMain.Rows(0)("ReserveGL11")), ReserveGL11, "New ReserveGL11: " & ReserveGL11, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDecimalValue(rsMain.Rows(0)("ReservePercentage11")) <> ReservePercentage11 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReservePercentage11", GetDecimalValue(rsMain.Rows(0)("ReservePercentage11")), "Old ReservePercentage11 : " & GetDecimalValue(rsMain.Rows(0)("ReservePercentage11")), ReservePercentage11, "New ReservePercentage11: " & ReservePercentage11, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDoubleValue(rsMain.Rows(0)("ReserveGL12")) <> ReserveGL12 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReserveGL12", GetDoubleValue(rsMain.Rows(0)("ReserveGL12")), "Old ReserveGL12 : " & GetDoubleValue(rsMain.Rows(0)("ReserveGL12")), ReserveGL12, "New ReserveGL12: " & ReserveGL12, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDecimalValue(rsMain.Rows(0)("ReservePercentage12")) <> ReservePercentage12 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReservePercentage12", GetDecimalValue(rsMain.Rows(0)("ReservePercentage12")), "Old ReservePercentage12 : " & GetDecimalValue(rsMain.Rows(0)("ReservePercentage12")), ReservePercentage12, "New ReservePercentage12: " & ReservePercentage12, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDoubleValue(rsMain.Rows(0)("ReserveGL13")) <> ReserveGL13 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReserveGL13", GetDoubleValue(rsMain.Rows(0)("ReserveGL13")), "Old ReserveGL13 : " & GetDoubleValue(rsMain.Rows(0)("ReserveGL13")), ReserveGL13, "New ReserveGL13: " & ReserveGL13, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDecimalValue(rsMain.Rows(0)("ReservePercentage13")) <> ReservePercentage13 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReservePercentage13", GetDecimalValue(rsMain.Rows(0)("ReservePercentage13")), "Old ReservePercentage13 : " & GetDecimalValue(rsMain.Rows(0)("ReservePercentage13")), ReservePercentage13, "New ReservePercentage13: " & ReservePercentage13, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If

                ' The second amount group repeats the first group's checks for Amount2,
                ' ReserveGL21 to ReserveGL23 and ReservePercentage21 to ReservePercentage23.
                If GetDecimalValue(rsMain.Rows(0)("Amount2")) <> Amount2 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "Amount2", GetDecimalValue(rsMain.Rows(0)("Amount2")), "Old Amount2 : " & GetDecimalValue(rsMain.Rows(0)("Amount2")), Amount2, "New Amount2: " & Amount2, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDoubleValue(rsMain.Rows(0)("ReserveGL21")) <> ReserveGL21 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReserveGL21", GetDoubleValue(rsMain.Rows(0)("ReserveGL21")), "Old ReserveGL21 : " & GetDoubleValue(rsMain.Rows(0)("ReserveGL21")), ReserveGL21, "New ReserveGL21: " & ReserveGL21, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDecimalValue(rsMain.Rows(0)("ReservePercentage21")) <> ReservePercentage21 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReservePercentage21", GetDecimalValue(rsMain.Rows(0)("ReservePercentage21")), "Old ReservePercentage21 : " & GetDecimalValue(rsMain.Rows(0)("ReservePercentage21")), ReservePercentage21, "New ReservePercentage21: " & ReservePercentage21, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDoubleValue(rsMain.Rows(0)("ReserveGL22")) <> ReserveGL22 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReserveGL22", GetDoubleValue(rsMain.Rows(0)("ReserveGL22")), "Old ReserveGL22 : " & GetDoubleValue(rsMain.Rows(0)("ReserveGL22")), ReserveGL22, "New ReserveGL22: " & ReserveGL22, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDecimalValue(rsMain.Rows(0)("ReservePercentage22")) <> ReservePercentage22 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReservePercentage22", GetDecimalValue(rsMain.Rows(0)("ReservePercentage22")), "Old ReservePercentage22 : " & GetDecimalValue(rsMain.Rows(0)("ReservePercentage22")), ReservePercentage22, "New ReservePercentage22: " & ReservePercentage22, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDoubleValue(rsMain.Rows(0)("ReserveGL23")) <> ReserveGL23 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReserveGL23", GetDoubleValue(rsMain.Rows(0)("ReserveGL23")), "Old ReserveGL23 : " & GetDoubleValue(rsMain.Rows(0)("ReserveGL23")), ReserveGL23, "New ReserveGL23: " & ReserveGL23, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDecimalValue(rsMain.Rows(0)("ReservePercentage23")) <> ReservePercentage23 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReservePercentage23", GetDecimalValue(rsMain.Rows(0)("ReservePercentage23")), "Old ReservePercentage23 : " & GetDecimalValue(rsMain.Rows(0)("ReservePercentage23")), ReservePercentage23, "New ReservePercentage23: " & ReservePercentage23, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If


                ' Checks for the third amount group follow the same pattern.
                If GetDecimalValue(rsMain.Rows(0)("Amount3")) <> Amount3 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "Amount3", GetDecimalValue(rsMain.Rows(0)("Amount3")), "Old Amount3 : " & GetDecimalValue(rsMain.Rows(0)("Amount3")), Amount3, "New Amount3: " & Amount3, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDoubleValue(rsMain.Rows(0)("ReserveGL31")) <> ReserveGL31 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReserveGL31", GetDoubleValue(rsMain.Rows(0)("ReserveGL31")), "Old ReserveGL31 : " & GetDoubleValue(rsMain.Rows(0)("ReserveGL31")), ReserveGL31, "New ReserveGL31: " & ReserveGL31, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDecimalValue(rsMain.Rows(0)("ReservePercentage31")) <> ReservePercentage31 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReservePercentage31", GetDecimalValue(rsMain.Rows(0)("ReservePercentage31")), "Old ReservePercentage31 : " & GetDecimalValue(rsMain.Rows(0)("ReservePercentage31")), ReservePercentage31, "New ReservePercentage31: " & ReservePercentage31, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDoubleValue(rsMain.Rows(0)("ReserveGL32")) <> ReserveGL32 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReserveGL32", GetDoubleValue(rsMain.Rows(0)("ReserveGL32")), "Old ReserveGL32 : " & GetDoubleValue(rsMain.Rows(0)("ReserveGL32")), ReserveGL32, "New ReserveGL32: " & ReserveGL32, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDecimalValue(rsMain.Rows(0)("ReservePercentage32")) <> ReservePercentage32 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReservePercentage32", GetDecimalValue(rsMain.Rows(0)("ReservePercentage32")), "Old ReservePercentage32 : " & GetDecimalValue(rsMain.Rows(0)("ReservePercentage32")), ReservePercentage32, "New ReservePercentage32: " & ReservePercentage32, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDoubleValue(rsMain.Rows(0)("ReserveGL33")) <> ReserveGL33 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReserveGL33", GetDoubleValue(rsMain.Rows(0)("ReserveGL33")), "Old ReserveGL33 : " & GetDoubleValue(rsMain.Rows(0)("ReserveGL33")), ReserveGL33, "New ReserveGL33: " & ReserveGL33, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDecimalValue(rsMain.Rows(0)("ReservePercentage33")) <> ReservePercentage33 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReservePercentage33", GetDecimalValue(rsMain.Rows(0)("ReservePercentage33")), "Old ReservePercentage33 : " & GetDecimalValue(rsMain.Rows(0)("ReservePercentage33")), ReservePercentage33, "New ReservePercentage33: " & ReservePercentage33, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If

                ' Checks for the fourth amount group follow the same pattern.
                If GetDecimalValue(rsMain.Rows(0)("Amount4")) <> Amount4 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "Amount4", GetDecimalValue(rsMain.Rows(0)("Amount4")), "Old Amount4 : " & GetDecimalValue(rsMain.Rows(0)("Amount4")), Amount4, "New Amount4: " & Amount4, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDoubleValue(rsMain.Rows(0)("ReserveGL41")) <> ReserveGL41 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReserveGL41", GetDoubleValue(rsMain.Rows(0)("ReserveGL41")), "Old ReserveGL41 : " & GetDoubleValue(rsMain.Rows(0)("ReserveGL41")), ReserveGL41, "New ReserveGL41: " & ReserveGL41, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDecimalValue(rsMain.Rows(0)("ReservePercentage41")) <> ReservePercentage41 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReservePercentage41", GetDecimalValue(rsMain.Rows(0)("ReservePercentage41")), "Old ReservePercentage41 : " & GetDecimalValue(rsMain.Rows(0)("ReservePercentage41")), ReservePercentage41, "New ReservePercentage41: " & ReservePercentage41, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                ' The column is looked up as "ReservegL42". DataTable column names match
                ' case-insensitively when no exact-case name exists, so this reads the column
                ' FillRs writes as ReserveGL42. The field name passed to AddChanges keeps the
                ' "ReservegL42" spelling.
                If GetDoubleValue(rsMain.Rows(0)("ReservegL42")) <> ReserveGL42 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReservegL42", GetDoubleValue(rsMain.Rows(0)("ReservegL42")), "Old ReservegL42 : " & GetDoubleValue(rsMain.Rows(0)("ReservegL42")), ReserveGL42, "New ReservegL42: " & ReserveGL42, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDecimalValue(rsMain.Rows(0)("ReservePercentage42")) <> ReservePercentage42 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReservePercentage42", GetDecimalValue(rsMain.Rows(0)("ReservePercentage42")), "Old ReservePercentage42 : " & GetDecimalValue(rsMain.Rows(0)("ReservePercentage42")), ReservePercentage42, "New ReservePercentage42: " & ReservePercentage42, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                ' The same case-insensitive lookup applies to "ReservegL43", and its history field
                ' name keeps that spelling too.
                If GetDoubleValue(rsMain.Rows(0)("ReservegL43")) <> ReserveGL43 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReservegL43", GetDoubleValue(rsMain.Rows(0)("ReservegL43")), "Old ReservegL43 : " & GetDoubleValue(rsMain.Rows(0)("ReservegL43")), ReserveGL43, "New ReservegL43: " & ReserveGL43, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDecimalValue(rsMain.Rows(0)("ReservePercentage43")) <> ReservePercentage43 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReservePercentage43", GetDecimalValue(rsMain.Rows(0)("ReservePercentage43")), "Old ReservePercentage43 : " & GetDecimalValue(rsMain.Rows(0)("ReservePercentage43")), ReservePercentage43, "New ReservePercentage43: " & ReservePercentage43, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If

                ' Checks for the fifth amount group follow the same pattern.
                If GetDecimalValue(rsMain.Rows(0)("Amount5")) <> Amount5 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "Amount5", GetDecimalValue(rsMain.Rows(0)("Amount5")), "Old Amount5 : " & GetDecimalValue(rsMain.Rows(0)("Amount5")), Amount5, "New Amount5: " & Amount5, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDoubleValue(rsMain.Rows(0)("ReserveGL51")) <> ReserveGL51 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReserveGL51", GetDoubleValue(rsMain.Rows(0)("ReserveGL51")), "Old ReserveGL51 : " & GetDoubleValue(rsMain.Rows(0)("ReserveGL51")), ReserveGL51, "New ReserveGL51: " & ReserveGL51, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDecimalValue(rsMain.Rows(0)("ReservePercentage51")) <> ReservePercentage51 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReservePercentage51", GetDecimalValue(rsMain.Rows(0)("ReservePercentage51")), "Old ReservePercentage51 : " & GetDecimalValue(rsMain.Rows(0)("ReservePercentage51")), ReservePercentage51, "New ReservePercentage51: " & ReservePercentage51, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDoubleValue(rsMain.Rows(0)("ReserveGL52")) <> ReserveGL52 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReserveGL52", GetDoubleValue(rsMain.Rows(0)("ReserveGL52")), "Old ReserveGL52 : " & GetDoubleValue(rsMain.Rows(0)("ReserveGL52")), ReserveGL52, "New ReserveGL52: " & ReserveGL52, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDecimalValue(rsMain.Rows(0)("ReservePercentage52")) <> ReservePercentage52 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReservePercentage52", GetDecimalValue(rsMain.Rows(0)("ReservePercentage52")), "Old ReservePercentage52 : " & GetDecimalValue(rsMain.Rows(0)("ReservePercentage52")), ReservePercentage52, "New ReservePercentage52: " & ReservePercentage52, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDoubleValue(rsMain.Rows(0)("ReserveGL53")) <> ReserveGL53 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReserveGL53", GetDoubleValue(rsMain.Rows(0)("ReserveGL53")), "Old ReserveGL53 : " & GetDoubleValue(rsMain.Rows(0)("ReserveGL53")), ReserveGL53, "New ReserveGL53: " & ReserveGL53, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDecimalValue(rsMain.Rows(0)("ReservePercentage53")) <> ReservePercentage53 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "ReservePercentage53", GetDecimalValue(rsMain.Rows(0)("ReservePercentage53")), "Old ReservePercentage53 : " & GetDecimalValue(rsMain.Rows(0)("ReservePercentage53")), ReservePercentage53, "New ReservePercentage53: " & ReservePercentage53, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If

                ' The four standalone account numbers are compared last, each as a Double.
                If GetDoubleValue(rsMain.Rows(0)("AmortizationGLAcno")) <> AmortizationGLAcno Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "AmortizationGLAcno", GetDoubleValue(rsMain.Rows(0)("AmortizationGLAcno")), "Old AmortizationGLAcno : " & GetDoubleValue(rsMain.Rows(0)("AmortizationGLAcno")), AmortizationGLAcno, "New AmortizationGLAcno: " & AmortizationGLAcno, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDoubleValue(rsMain.Rows(0)("InsurancePLAcno")) <> InsurancePLAcno Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "InsurancePLAcno", GetDoubleValue(rsMain.Rows(0)("InsurancePLAcno")), "Old InsurancePLAcno : " & GetDoubleValue(rsMain.Rows(0)("InsurancePLAcno")), InsurancePLAcno, "New InsurancePLAcno: " & InsurancePLAcno, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDoubleValue(rsMain.Rows(0)("InsuranceClaimPLAcno")) <> InsuranceClaimPLAcno Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "InsuranceClaimPLAcno", GetDoubleValue(rsMain.Rows(0)("InsuranceClaimPLAcno")), "Old InsuranceClaimPLAcno : " & GetDoubleValue(rsMain.Rows(0)("InsuranceClaimPLAcno")), InsuranceClaimPLAcno, "New InsuranceClaimPLAcno: " & InsuranceClaimPLAcno, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If
                If GetDoubleValue(rsMain.Rows(0)("InsuranceClaimBCGLAcno")) <> InsuranceClaimBCGLAcno Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(9999, Me.iBatchID, "insurancecontrol", "InsuranceClaimBCGLAcno", GetDoubleValue(rsMain.Rows(0)("InsuranceClaimBCGLAcno")), "Old InsuranceClaimBCGLAcno : " & GetDoubleValue(rsMain.Rows(0)("InsuranceClaimBCGLAcno")), InsuranceClaimBCGLAcno, "New InsuranceClaimBCGLAcno: " & InsuranceClaimBCGLAcno, Me.InsuranceType, 0, dtWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Me.InsuranceType, 0, Nothing, Nothing)
                End If

            End With
        Catch exp As Exception
            ' An error partway through leaves the batch number already drawn, and
            ' InsertUpdateRecord stops before FillRs and the data-layer save.
            Throw LANVOVEXError(exp, strProcName, g_modName)
        End Try
    End Sub
End Class
