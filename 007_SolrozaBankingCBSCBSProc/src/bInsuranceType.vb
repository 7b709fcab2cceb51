' Loads, saves and lists insurance type records (code, name and company code) through
' dInsuranceType, keeping the fetched DataTable in rsMain between calls. GetRecord fills rsMain
' and copies its first row into the properties through FillProperties. InsertUpdateRecord copies
' the properties back into that row through FillRs, saves the table, then rereads the properties
' from it. Saves other than inserts therefore rely on an earlier GetRecord having left a row in
' rsMain.
Option Strict Off
Option Explicit On

Imports System.Data
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bInsuranceType
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bInsuranceType"

    '=========================================================================
    '   Private Variables
    '===========================================================================

    '   Member Variables

    Private mvarCode As Short
    Private mvarName As String
    Private mvarCompCode As Integer

    ' Record Set
    Private rsMain As DataTable


    '=========================================================================
    '   Properties
    '=========================================================================
    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    Public Property CompCode() As Integer
        Get
            CompCode = mvarCompCode
        End Get
        Set(ByVal Value As Integer)
            mvarCompCode = Value
        End Set
    End Property


    '=========================================================================
    '   Private Functions & Procedures
    '=========================================================================

    Private Sub FillProperties()
        Try
            With rsMain
                ' Always reads row 0, so rsMain must hold at least one row. Database nulls become
                ' 0 or an empty string.
                mvarCode = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                mvarName = IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))
                mvarCompCode = IIf(IsDBNull(.Rows(0).Item("CompCode")), 0, .Rows(0).Item("CompCode"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain
                ' Works in reverse of FillProperties: an empty Name or a CompCode of 0 is stored
                ' as null, and Code is not written. A Name of "" that is saved and reread
                ' therefore comes back as "".
                .Rows(0).Item("Name") = IIf(Name = "", DBNull.Value, Name)
                .Rows(0).Item("CompCode") = IIf(CompCode = 0, DBNull.Value, CompCode)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub


    '=========================================================================
    '   Public Methods
    '=========================================================================

    Public Function GetRecord(ByRef ZoneID As Short) As Boolean
        ' Looks up the record by the current Code and CompCode properties. It returns True only
        ' when a row comes back; otherwise it returns False, leaves the properties unchanged and
        ' leaves rsMain holding the empty result.
        Dim obj As dInsuranceType
        Try
            obj = New dInsuranceType
            'Fill Record Set from Database
            rsMain = obj.GetRecord(Me.Code, Me.CompCode, Nothing)
            'Update Properties if Record Exists
            If Not rsMain.Rows.Count = 0 Then
                Call Me.FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    'The Function Inserts If Record Does Not Exist. If Record Exists It Updates The Record With Current Properties 
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim res As Boolean
        Try
            Dim obj As New dInsuranceType
            Dim rowobj As DataRow
            ' For modes other than Insert, rsMain must already hold the row to update; a new empty
            ' table created here has no row 0 for FillRs to write.
            If rsMain Is Nothing Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' GetRecord gives rsMain the table's columns. When no row matches the current Code
                ' and CompCode, the row added next becomes row 0, which is the row FillRs fills.
                Call GetRecord(0)
                rowobj = rsMain.NewRow
                rsMain.Rows.Add(rowobj)
            End If
            Call FillRs()
            res = obj.InsertUpdateRecord(rsMain)
            ' Rereading after the save brings the properties in line with the stored row, turning
            ' nulls back into 0 or an empty string.
            Call FillProperties()
            InsertUpdateRecord = res
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Passes the company code and list option straight to dInsuranceType and returns the table it
    ''' gives back.
    ''' </summary>
    Public Function GetList(ByVal intCompCode As Integer, ByVal intListOpt As myListOptions) As DataTable
        Dim obj As dInsuranceType
        Try
            obj = New dInsuranceType
            GetList = obj.GetList(intCompCode, intListOpt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

End Class
