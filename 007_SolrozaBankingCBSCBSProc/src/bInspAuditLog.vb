' Keeps one audit-log record in memory as typed fields and moves it to and from the DataTable that
' CBSData.dInspAuditLog supplies, held in rsMain. GetRecord loads that table and FillProperties
' copies its first row into the fields. Callers then set properties and call InsertUpdateRecord,
' which writes the fields back through FillRs and passes the table to the data object. An update
' therefore needs a successful GetRecord first, because FillRs writes into rsMain.Rows(0). GetList
' returns a separate table and does not touch rsMain.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bInspAuditLog
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bInspAuditLog"

    '---- Local variable to hold collection
    Private rsMain As DataTable
    ''' <summary>
    ''' Set to the Trn0551 business message when GetRecord finds no row. Nothing in the class clears
    ''' it, so it can still hold that text after a later call succeeds.
    ''' </summary>
    Public strError As String

    '---- Local copies of data for this class
    Private mvarAuto As Integer
    Private mvarInspAuto As Integer
    ''' <summary>
    ''' The backing fields for Quescode and EntryNode are Short, but their properties are Integer.
    ''' With Option Strict Off the setters narrow implicitly, so assigning a value such as 40000
    ''' raises OverflowException.
    ''' </summary>
    Private mvarQuescode As Short
    Private mvarRemarks As String
    Private mvaropr As Integer
    Private mvarEntrydate As Object
    Private mvarEntryNode As Short

    Private _ObjData As New CBSData.dInspAuditLog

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

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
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

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property Entrydate() As Object
        Get
            Entrydate = mvarEntrydate
        End Get
        Set(ByVal Value As Object)
            mvarEntrydate = Value
        End Set
    End Property


#End Region

#End Region

#Region " Other Object Handling - Properties "

    Private ReadOnly Property ObjData() As CBSData.dInspAuditLog
        Get
            ObjData = _ObjData
        End Get
    End Property

#End Region

#Region " Other Functions "

    ''' <summary>
    ''' Copies Rows(0) into the properties and turns DBNull into 0 or an empty string; a NULL Opr
    ''' column, for example, leaves Opr = 0. When rsMain is Nothing the fields keep their previous
    ''' values.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsRow As DataRow
        If Not rsMain Is Nothing Then
            ' This is read before the Try, so an empty table raises an IndexOutOfRangeException
            ' that is not wrapped.
            rsRow = rsMain.Rows(0)
            With rsRow
                Try
                    Auto = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                    InspAuto = IIf(IsDBNull(.Item("InspAuto")), 0, .Item("InspAuto"))
                    Quescode = IIf(IsDBNull(.Item("Quescode")), 0, .Item("Quescode"))
                    Remarks = IIf(IsDBNull(.Item("Remarks")), "", .Item("Remarks"))
                    Opr = IIf(IsDBNull(.Item("Opr")), 0, .Item("Opr"))
                    EntryNode = IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode"))
                    Entrydate = GetDateForDB(.Item("Entrydate"))

                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub

    ''' <summary>
    ''' Works in reverse of FillProperties: 0 and empty strings become DBNull, so a real 0 or "" is
    ''' saved as NULL and reads back the same. Auto is never written to the row.
    ''' </summary>
    Private Sub FillRs()
        Dim rsRow As DataRow

        Try
            rsRow = rsMain.Rows(0)
            With rsRow
                .Item("InspAuto") = IIf(InspAuto = 0, DBNull.Value, InspAuto)
                .Item("Quescode") = IIf(Quescode = 0, DBNull.Value, Quescode)
                .Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
                .Item("Opr") = IIf(Opr = 0, DBNull.Value, Opr)
                .Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Item("Entrydate") = GetDateForDB(Entrydate)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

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

    Public Function InsertUpdateRecord(ByVal UpDateMode As DataUpdateEnum) As Boolean
        Try
            If IsNothing(rsMain) = True Then
                rsMain = New DataTable
            End If

            ' An insert reloads rsMain through GetRecord(0), ignores its Boolean result and
            ' appends a blank row. An update writes into the row left by the last GetRecord; with
            ' only a fresh empty table, FillRs fails on Rows(0).
            If UpDateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            FillRs()
            InsertUpdateRecord = ObjData.InsertUpdateRecord(rsMain)
            ' The fields are read back from Rows(0) only after a successful save, so Auto takes
            ' whatever value that row then holds.
            If InsertUpdateRecord = True Then
                FillProperties()
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the filter and sort flag straight to the data object and returns its table unchanged.
    ''' Failures are rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetList(ByVal mInspAuto As Integer, ByVal mOrderAsc As Boolean) As DataTable
        Dim rsList As DataTable = Nothing
        Try
            rsList = ObjData.GetList(mInspAuto, mOrderAsc)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return rsList
    End Function

#End Region

End Class
