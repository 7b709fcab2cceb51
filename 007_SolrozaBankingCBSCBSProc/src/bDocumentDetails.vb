' Keeps one document row for an account and limit number in memory. GetRecord asks
' dDocumentDetails for the row, keeps the returned table in rsMain and copies its first row into
' the typed properties. InsertUpdateRecord copies the properties back into that same first row and
' hands the table to dDocumentDetails.InsertUpdateRecord. Reads turn database nulls into 0, empty
' strings or DBNull.Value, and writes turn 0 and empty strings back into DBNull.Value, so a stored
' null reads as 0 and is written back as null. Option Strict Off lets the Object results of IIf
' convert implicitly into the typed properties.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc.Ccoll
Imports Solroza.Banking.CBS.CBSProc.bGeneral

Public Class bDocumentDetails
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed, with the method name, to LANVOVEXError whenever a method here catches an
    ''' exception.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDocumentDetails"

    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarLimitNumber As Short
    Private mvarDocumentType As Short
    ''' <summary>
    ''' Dates are held as Object so that DBNull.Value can pass straight between the row and the
    ''' properties; FillRs writes them unchanged.
    ''' </summary>
    Private mvarDocumentDate As Object
    Private mvarExpiryDate As Object
    Private mvarValue As Decimal
    Private mvarStampAmount As Decimal
    Private mvarDetails1 As String
    Private mvarDetails2 As String
    Private mvarDetails3 As String
    Private mvarDetails4 As String
    Private mvarDetails5 As String
    Private mvarFlag As Integer
    ''' <summary>
    ''' Like the document dates, the timestamps stay Object so that DBNull.Value passes through
    ''' without conversion.
    ''' </summary>
    Private mvarCreatedOn As Object
    Private mvarModifiedOn As Object
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer


    ''' <summary>
    ''' Working table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; only its
    ''' first row is ever read or written.
    ''' </summary>
    Private rsMain As New DataTable

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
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
    Public Property LimitNumber() As Short
        Get
            LimitNumber = mvarLimitNumber
        End Get
        Set(ByVal Value As Short)
            mvarLimitNumber = Value
        End Set
    End Property
    Public Property DocumentType() As Short
        Get
            DocumentType = mvarDocumentType
        End Get
        Set(ByVal Value As Short)
            mvarDocumentType = Value
        End Set
    End Property
    Public Property DocumentDate() As Object
        Get
            DocumentDate = mvarDocumentDate
        End Get
        Set(ByVal Value As Object)
            mvarDocumentDate = Value
        End Set
    End Property
    Public Property ExpiryDate() As Object
        Get
            ExpiryDate = mvarExpiryDate
        End Get
        Set(ByVal Value As Object)
            mvarExpiryDate = Value
        End Set
    End Property
    Public Property Value() As Decimal
        Get
            Value = mvarValue
        End Get
        Set(ByVal Value As Decimal)
            mvarValue = Value
        End Set
    End Property
    Public Property StampAmount() As Decimal
        Get
            StampAmount = mvarStampAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarStampAmount = Value
        End Set
    End Property
    Public Property Details1() As String
        Get
            Details1 = mvarDetails1
        End Get
        Set(ByVal Value As String)
            mvarDetails1 = Value
        End Set
    End Property
    Public Property Details2() As String
        Get
            Details2 = mvarDetails2
        End Get
        Set(ByVal Value As String)
            mvarDetails2 = Value
        End Set
    End Property
    Public Property Details3() As String
        Get
            Details3 = mvarDetails3
        End Get
        Set(ByVal Value As String)
            mvarDetails3 = Value
        End Set
    End Property
    Public Property Details4() As String
        Get
            Details4 = mvarDetails4
        End Get
        Set(ByVal Value As String)
            mvarDetails4 = Value
        End Set
    End Property
    Public Property Details5() As String
        Get
            Details5 = mvarDetails5
        End Get
        Set(ByVal Value As String)
            mvarDetails5 = Value
        End Set
    End Property
    Public Property Flag() As Integer
        Get
            Flag = mvarFlag
        End Get
        Set(ByVal Value As Integer)
            mvarFlag = Value
        End Set
    End Property
    Public Property CreatedOn() As Object
        Get
            CreatedOn = mvarCreatedOn
        End Get
        Set(ByVal Value As Object)
            mvarCreatedOn = Value
        End Set
    End Property
    Public Property ModifiedOn() As Object
        Get
            ModifiedOn = mvarModifiedOn
        End Get
        Set(ByVal Value As Object)
            mvarModifiedOn = Value
        End Set
    End Property
    ''' <summary>
    ''' Backs the Operator column; FillProperties and FillRs map it by that column name.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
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
    ''' Copies the first row of rsMain into the properties. It needs at least one row: on an empty
    ''' table Rows(0) throws, and the error is rethrown through LANVOVEXError. Null numbers become
    ''' 0, null text becomes an empty string, and null dates and timestamps stay DBNull.Value.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' IIf evaluates both branches, so each column is read even when it is null; that
                ' does no harm here because both branches are plain reads.
                BranchCode = VB.IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Acno = VB.IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))
                LimitNumber = VB.IIf(IsDBNull(.Rows(0)("LimitNumber")), 0, .Rows(0)("LimitNumber"))
                DocumentType = VB.IIf(IsDBNull(.Rows(0)("DocumentType")), 0, .Rows(0)("DocumentType"))
                DocumentDate = VB.IIf(IsDBNull(.Rows(0)("DocumentDate")), DBNull.Value, .Rows(0)("DocumentDate"))
                ExpiryDate = VB.IIf(IsDBNull(.Rows(0)("ExpiryDate")), DBNull.Value, .Rows(0)("ExpiryDate"))
                Value = VB.IIf(IsDBNull(.Rows(0)("Value")), 0, .Rows(0)("Value"))
                StampAmount = VB.IIf(IsDBNull(.Rows(0)("StampAmount")), 0, .Rows(0)("StampAmount"))
                Details1 = VB.IIf(IsDBNull(.Rows(0)("Details1")), "", .Rows(0)("Details1"))
                Details2 = VB.IIf(IsDBNull(.Rows(0)("Details2")), "", .Rows(0)("Details2"))
                Details3 = VB.IIf(IsDBNull(.Rows(0)("Details3")), "", .Rows(0)("Details3"))
                Details4 = VB.IIf(IsDBNull(.Rows(0)("Details4")), "", .Rows(0)("Details4"))
                Details5 = VB.IIf(IsDBNull(.Rows(0)("Details5")), "", .Rows(0)("Details5"))
                Flag = VB.IIf(IsDBNull(.Rows(0)("Flag")), 0, .Rows(0)("Flag"))
                CreatedOn = VB.IIf(IsDBNull(.Rows(0)("CreatedOn")), DBNull.Value, .Rows(0)("CreatedOn"))
                ModifiedOn = VB.IIf(IsDBNull(.Rows(0)("ModifiedOn")), DBNull.Value, .Rows(0)("ModifiedOn"))
                Operator_Renamed = VB.IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                Supervisor = VB.IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into the first row of rsMain, the reverse of FillProperties. A 0
    ''' number or an empty string is stored as DBNull.Value, so a Flag of 0 or a blank Details3
    ''' becomes null in the row. Dates and timestamps are copied as they are.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("BranchCode") = VB.IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0)("Acno") = VB.IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0)("LimitNumber") = VB.IIf(LimitNumber = 0, DBNull.Value, LimitNumber)
                .Rows(0)("DocumentType") = VB.IIf(DocumentType = 0, DBNull.Value, DocumentType)
                .Rows(0)("DocumentDate") = DocumentDate
                .Rows(0)("ExpiryDate") = ExpiryDate
                ' Comparing a Decimal with Nothing compares it with 0, so a Value or StampAmount
                ' of 0 is written as DBNull.Value, just like the integer fields.
                .Rows(0)("Value") = VB.IIf(Value = Nothing, DBNull.Value, Value)
                .Rows(0)("StampAmount") = VB.IIf(StampAmount = Nothing, DBNull.Value, StampAmount)
                .Rows(0)("Details1") = VB.IIf(Details1 = "", DBNull.Value, Details1)
                .Rows(0)("Details2") = VB.IIf(Details2 = "", DBNull.Value, Details2)
                .Rows(0)("Details3") = VB.IIf(Details3 = "", DBNull.Value, Details3)
                .Rows(0)("Details4") = VB.IIf(Details4 = "", DBNull.Value, Details4)
                .Rows(0)("Details5") = VB.IIf(Details5 = "", DBNull.Value, Details5)
                .Rows(0)("Flag") = VB.IIf(Flag = 0, DBNull.Value, Flag)
                .Rows(0)("CreatedOn") = CreatedOn
                .Rows(0)("ModifiedOn") = ModifiedOn
                .Rows(0)("Operator") = VB.IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                .Rows(0)("Supervisor") = VB.IIf(Supervisor = 0, DBNull.Value, Supervisor)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the rows for AccountNo and LimitNo into rsMain. When at least one row comes back, it
    ''' fills the properties from the first one and returns True. With no rows it returns False and
    ''' leaves the properties as they were, although rsMain now holds the empty result.
    ''' </summary>
    Public Function GetRecord(ByRef AccountNo As Double, ByRef LimitNo As Short, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim ds As New dDocumentDetails
        Try
            ds = New dDocumentDetails
            rsMain = ds.GetRecord(AccountNo, LimitNo, "", Nothing)
            ' Rows.Count converts to Boolean, so any count other than 0 counts as found.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            ds = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the properties through dDocumentDetails and returns its result. An insert appends a
    ''' new row before FillRs writes row 0, so when the loaded table was empty the new row is the
    ''' one filled. An update needs rsMain to hold a row already, or FillRs fails on Rows(0).
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        'Insert or update the properties in the table.

        Dim ds As dDocumentDetails

        Dim ret As Boolean

        Try
            ds = New dDocumentDetails
            If rsMain Is Nothing OrElse rsMain.Columns.Count = 0 Then ' if called from transaction processing then the record will not be present in rsMain
                rsMain = New DataTable
                ' Loads the row using the current Acno and LimitNumber. The True or False result
                ' is not checked, so a missing record leaves rsMain with no rows, which only an
                ' insert can follow. When a row is found, FillProperties replaces the properties
                ' already set with the stored values before FillRs runs.
                GetRecord(Acno, LimitNumber, Nothing)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                rsMain.Rows.Add(rsMain.NewRow())
            End If

            FillRs()
            ' ds.InsertUpdateRecord receives the whole table, including any appended row, and its
            ' True or False result becomes this method's return value.
            ret = ds.InsertUpdateRecord(rsMain)
            ds = Nothing
            If ret Then
            End If
            InsertUpdateRecord = ret
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function
End Class
