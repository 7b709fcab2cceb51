' Holds one inspection transaction as typed fields and moves it to and from a DataTable from
' CBSData.dInspectionTrn, kept in rsMain. GetRecord loads the table and FillProperties copies the
' first row's columns into the fields. A caller sets properties and calls InsertUpdateRecord,
' which writes them into that row with FillRs, passes the table to the data object and reloads the
' fields on success. The order matters, because an update with no earlier successful GetRecord has
' no row for FillRs to write. GetList returns a separate table and does not touch rsMain.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bInspectionTrn
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError so that wrapped exceptions name this class as their source.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bInspectionTrn"

    '---- Local variable to hold collection
    Private rsMain As DataTable
    ''' <summary>
    ''' Holds the Trn0551 business message after GetRecord finds no record, and nothing here resets
    ''' it. An insert also calls GetRecord(0), which can set it even when the save later succeeds.
    ''' </summary>
    Public strError As String

    '---- Local copies of data for this class
    Private mvarAuto As Integer
    Private mvarInspAuto As Integer
    ''' <summary>
    ''' The backing fields for Quescode and Authoriesd are Short, while their properties are
    ''' Integer. With Option Strict Off the setters narrow implicitly, so assigning 40000 throws
    ''' OverflowException instead of storing the value.
    ''' </summary>
    Private mvarQuescode As Short
    Private mvarQuestype As Short
    Private mvarRemarks1 As String
    Private mvarNumber1 As Integer
    ''' <summary>
    ''' Amount1 is Decimal, but FillRs treats 0 as absent just as it does for the integer fields, so
    ''' a zero amount is stored as NULL.
    ''' </summary>
    Private mvarAmount1 As Decimal
    Private mvarInspType As Short
    Private mvaropr As Integer
    Private mvarspr As Integer
    Private mvarAuthoriesd As Short
    Private mvarofficerRemarks As String
    Private mvarManagerRemarks As String
    Private mvarMgmtRemarks As String
    Private mvarNature As Short
    Private mvarstatus As Short
    ''' <summary>
    ''' Created with the instance and reached only through the private ObjData property. It performs
    ''' every read and write this class issues.
    ''' </summary>
    Private _ObjData As New CBSData.dInspectionTrn

#Region " Property Declarations "

#Region " Properties "

    '---- Properties

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property


    Public Property InspAuto() As Integer
        Get
            InspAuto = mvarInspAuto
        End Get
        Set(ByVal Value As Integer)
            mvarInspAuto = Value
        End Set
    End Property


    Public Property Quescode() As Integer
        Get
            Quescode = mvarQuescode
        End Get
        Set(ByVal Value As Integer)
            mvarQuescode = Value
        End Set
    End Property


    Public Property Questype() As Short
        Get
            Questype = mvarQuestype
        End Get
        Set(ByVal Value As Short)
            mvarQuestype = Value
        End Set
    End Property

    Public Property Remarks1() As String
        Get
            Remarks1 = mvarRemarks1
        End Get
        Set(ByVal Value As String)
            mvarRemarks1 = Value
        End Set
    End Property

    Public Property Number1() As Integer
        Get
            Number1 = mvarNumber1
        End Get
        Set(ByVal Value As Integer)
            mvarNumber1 = Value
        End Set
    End Property


    Public Property Amount1() As Decimal
        Get
            Amount1 = mvarAmount1
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount1 = Value
        End Set
    End Property

    Public Property InspType() As Short
        Get
            InspType = mvarInspType
        End Get
        Set(ByVal Value As Short)
            mvarInspType = Value
        End Set
    End Property

    Public Property Opr() As Integer
        Get
            Opr = mvaropr
        End Get
        Set(ByVal Value As Integer)
            mvaropr = Value
        End Set
    End Property

    Public Property Spr() As Integer
        Get
            Spr = mvarspr
        End Get
        Set(ByVal Value As Integer)
            mvarspr = Value
        End Set
    End Property

    Public Property Authoriesd() As Integer
        Get
            Authoriesd = mvarAuthoriesd
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoriesd = Value
        End Set
    End Property

    Public Property officerRemarks() As String
        Get
            officerRemarks = mvarofficerRemarks
        End Get
        Set(ByVal Value As String)
            mvarofficerRemarks = Value
        End Set
    End Property

    Public Property ManagerRemarks() As String
        Get
            ManagerRemarks = mvarManagerRemarks
        End Get
        Set(ByVal Value As String)
            mvarManagerRemarks = Value
        End Set
    End Property

    Public Property MgmtRemarks() As String
        Get
            MgmtRemarks = mvarMgmtRemarks
        End Get
        Set(ByVal Value As String)
            mvarMgmtRemarks = Value
        End Set
    End Property

    Public Property status() As Short
        Get
            status = mvarstatus
        End Get
        Set(ByVal Value As Short)
            mvarstatus = Value
        End Set
    End Property

    Public Property Nature() As Short
        Get
            Nature = mvarNature
        End Get
        Set(ByVal Value As Short)
            mvarNature = Value
        End Set
    End Property

#End Region

#End Region

#Region " Other Object Handling - Properties "

    Private ReadOnly Property ObjData() As CBSData.dInspectionTrn
        Get
            ObjData = _ObjData
        End Get
    End Property

#End Region

#Region " Other Functions "

    ''' <summary>
    ''' Maps each column of Rows(0) to its property and substitutes 0 or an empty string for DBNull;
    ''' a NULL Amount1, for example, gives Amount1 = 0. Assignments go through the setters, so a
    ''' value too large for a Short field is rethrown via LANVOVEXError, and the fields assigned
    ''' before it stay updated.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsRow As DataRow
        If Not rsMain Is Nothing Then
            ' This lookup sits outside the Try, so a table with no rows fails here without being
            ' wrapped by LANVOVEXError.
            rsRow = rsMain.Rows(0)
            With rsRow
                Try
                    Auto = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                    InspAuto = IIf(IsDBNull(.Item("InspAuto")), 0, .Item("InspAuto"))
                    Quescode = IIf(IsDBNull(.Item("Quescode")), 0, .Item("Quescode"))
                    Questype = IIf(IsDBNull(.Item("Questype")), 0, .Item("Questype"))
                    Remarks1 = IIf(IsDBNull(.Item("Remarks1")), "", .Item("Remarks1"))
                    Number1 = IIf(IsDBNull(.Item("Number1")), 0, .Item("Number1"))
                    Amount1 = IIf(IsDBNull(.Item("Amount1")), 0, .Item("Amount1"))
                    InspType = IIf(IsDBNull(.Item("InspType")), 0, .Item("InspType"))
                    Opr = IIf(IsDBNull(.Item("Opr")), 0, .Item("Opr"))
                    Spr = IIf(IsDBNull(.Item("Spr")), 0, .Item("Spr"))
                    Authoriesd = IIf(IsDBNull(.Item("Authoriesd")), 0, .Item("Authoriesd"))
                    officerRemarks = IIf(IsDBNull(.Item("officerRemarks")), "", .Item("officerRemarks"))
                    ManagerRemarks = IIf(IsDBNull(.Item("ManagerRemarks")), "", .Item("ManagerRemarks"))
                    MgmtRemarks = IIf(IsDBNull(.Item("MgmtRemarks")), "", .Item("MgmtRemarks"))
                    status = IIf(IsDBNull(.Item("status")), 0, .Item("status"))
                    Nature = IIf(IsDBNull(.Item("Nature")), 0, .Item("Nature"))

                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub

    ''' <summary>
    ''' Writes every property except Auto into Rows(0) and sends 0 and empty strings as DBNull. For
    ''' example, Number1 = 0 and Remarks1 = "" both become NULL, and FillProperties turns them back
    ''' into 0 and "". rsMain must hold a row with all these columns; a Nothing table or a missing
    ''' column is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillRs()
        Dim rsRow As DataRow

        Try
            rsRow = rsMain.Rows(0)
            With rsRow
                .Item("InspAuto") = IIf(InspAuto = 0, DBNull.Value, InspAuto)
                .Item("Quescode") = IIf(Quescode = 0, DBNull.Value, Quescode)
                .Item("Questype") = IIf(Questype = 0, DBNull.Value, Questype)
                .Item("Remarks1") = IIf(Remarks1 = "", DBNull.Value, Remarks1)
                .Item("Number1") = IIf(Number1 = 0, DBNull.Value, Number1)
                .Item("Amount1") = IIf(Amount1 = 0, DBNull.Value, Amount1)
                .Item("InspType") = IIf(InspType = 0, DBNull.Value, InspType)
                .Item("Opr") = IIf(Opr = 0, DBNull.Value, Opr)
                .Item("Spr") = IIf(Spr = 0, DBNull.Value, Spr)
                .Item("Authoriesd") = IIf(Authoriesd = 0, DBNull.Value, Authoriesd)
                .Item("officerRemarks") = IIf(officerRemarks = "", DBNull.Value, officerRemarks)
                .Item("ManagerRemarks") = IIf(ManagerRemarks = "", DBNull.Value, ManagerRemarks)
                .Item("MgmtRemarks") = IIf(MgmtRemarks = "", DBNull.Value, MgmtRemarks)
                .Item("status") = IIf(status = 0, DBNull.Value, status)
                .Item("Nature") = IIf(Nature = 0, DBNull.Value, Nature)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record keyed by pAuto. On a Nothing or empty result it sets strError and returns
    ''' False without touching the fields; otherwise it fills them from the first row and returns
    ''' True.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Try
            rsMain = ObjData.GetRecord(pAuto)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                strError = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current property values and returns the data object's result. If rsMain was never
    ''' loaded, it starts as an empty DataTable.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpDateMode As DataUpdateEnum) As Boolean
        Try
            If IsNothing(rsMain) = True Then
                rsMain = New DataTable
            End If

            ' An insert reloads rsMain through GetRecord(0), ignores its result and appends a new
            ' row. An update writes into the row left by the last GetRecord, so with no prior load
            ' Rows(0) does not exist and FillRs throws.
            If UpDateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            FillRs()
            InsertUpdateRecord = ObjData.InsertUpdateRecord(rsMain)
            ' The fields are refreshed from Rows(0) only after a successful save, so Auto reflects
            ' the value that row holds afterwards. When the save returns False, the fields keep
            ' what the caller set.
            If InsertUpdateRecord = True Then
                FillProperties()
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data object's table for mInspAuto unchanged, without storing it in rsMain or
    ''' changing any field. Exceptions are rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetList(ByVal mInspAuto As Integer) As DataTable
        Dim rsList As DataTable = Nothing
        Try
            rsList = ObjData.GetList(mInspAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return rsList
    End Function

#End Region

End Class
