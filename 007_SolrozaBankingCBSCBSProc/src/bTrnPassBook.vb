' Keeps one record with the columns Auto, TrnDate, BranchCode, Acno, DepositNumber and Printed as
' properties, and moves it to and from the data layer class dTrnPassBook. GetRecord loads a
' DataTable by branch, date and auto number into rsMain and copies its first row into the
' properties. InsertUpdateRecord copies the properties back into that first row and hands the
' whole table to dTrnPassBook for saving. The table held in rsMain links the two calls, so an
' update needs an earlier GetRecord that found a row.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums

Public Class bTrnPassBook : Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTrnPassBook"
    Private mvarAuto As Integer
    ''' <summary>
    ''' Typed Object rather than Date so that it can hold DBNull.Value when the column is null, and
    ''' FillRs can write that back unchanged.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarDepositNumber As Short
    Private mvarPrinted As Short
    ''' <summary>
    ''' Holds the last loaded or prepared table; both FillProperties and FillRs work only on its row
    ''' 0.
    ''' </summary>
    Private rsMain As DataTable
    Public Property AutoID() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            Return mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property


    Public Property Acno() As Double
        Get
            Return mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property DepositNumber() As Short
        Get
            Return mvarDepositNumber
        End Get
        Set(ByVal Value As Short)
            mvarDepositNumber = Value
        End Set
    End Property

    Public Property Printed() As Short
        Get
            Return mvarPrinted
        End Get
        Set(ByVal Value As Short)
            mvarPrinted = Value
        End Set
    End Property

    ''' <summary>
    ''' Null numeric columns become 0 and FillRs turns 0 back into DBNull, so a stored 0 and a null
    ''' are treated the same. The exception is Printed, which FillRs writes as it is: a null Printed
    ''' is saved back as 0.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                AutoID = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")), DBNull.Value, .Rows(0)("TrnDate"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Acno = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))
                DepositNumber = IIf(IsDBNull(.Rows(0)("DepositNumber")), 0, .Rows(0)("DepositNumber"))
                Printed = IIf(IsDBNull(.Rows(0)("Printed")), 0, .Rows(0)("Printed"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    Private Sub FillRs()
        Try
            'Passing values in the Recordset
            With rsMain
            ' IIf evaluates both branches before choosing one. The zero test stands in for "not
            ' set": for example, an AutoID of 0 is stored as a null Auto.
            .Rows(0)("Auto") = IIf(AutoID = 0, DBNull.Value, AutoID)
            .Rows(0)("TrnDate") = TrnDate
            .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            .Rows(0)("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            .Rows(0)("DepositNumber") = IIf(DepositNumber = 0, DBNull.Value, DepositNumber)
            .Rows(0)("Printed") = Printed
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns False with the properties unchanged when nothing matches. rsMain is still replaced
    ''' by the empty table, so a later update has no row 0 to write into.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchId As Integer, ByVal pTrnDate As Date, ByVal pAuto As Integer) As Boolean
        Try
            Using _dClass As New dTrnPassBook
                rsMain = _dClass.GetRecord(pBranchId, pTrnDate, pAuto, Nothing)
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End Using
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' If no table has been loaded yet, it first runs GetRecord with zero keys and the OLE date 0
    ''' to fill rsMain. In Insert mode it appends a blank row. FillRs then fills row 0, and the
    ''' whole table is passed to the data layer, whose result is returned.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Try
            Dim rsNew As DataRow
            Using _dclass As New dTrnPassBook
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                    GetRecord(0, Date.FromOADate(0), 0)
                End If
                If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                    rsNew = rsMain.NewRow()
                    rsMain.Rows.Add(rsNew)
                End If
                FillRs()
                InsertUpdateRecord = _dclass.InsertUpdateRecord(rsMain)
            End Using
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
End Class
