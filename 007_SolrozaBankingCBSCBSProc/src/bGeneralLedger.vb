' Holds one general ledger account record as four properties: account number, name, balance date
' and balance. GetRecord loads the row from the dGeneralLedger data layer into rsMain and copies
' it into the properties. InsertUpdateRecord copies the properties back into the first row of that
' same table and passes the table to the data layer to save. rsMain is the state the two paths
' share, so a load by GetRecord decides which stored row an update overwrites. Option Strict Off
' lets the Object results of IIf be assigned to the typed properties.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bGeneralLedger
    Inherits BusinessCommon

    ''' <summary>
    ''' LANVOVEXError receives this module name with the method name, so wrapped errors show where they
    ''' were raised.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bGeneralLedger"

    Private mvarAcno As Double

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Private mvarName As String

    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    Private mvarBalDate As Object

    Public Property BalDate() As Object
        Get
            BalDate = mvarBalDate
        End Get
        Set(ByVal Value As Object)
            mvarBalDate = Value
        End Set
    End Property

    Private mvarBalance As Decimal

    Public Property Balance() As Decimal
        Get
            Balance = mvarBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarBalance = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads only the first row, so rsMain must hold at least one row. GetRecord calls this only
    ''' after checking that. Database nulls become 0, an empty string or DBNull for the date; for
    ''' example, a null Balance reads as 0.
    ''' </summary>
    Private Sub FillProperties()

        Try

            With rsMain
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")) = True, 0, .Rows(0).Item("Acno"))
                Name = IIf(IsDBNull(.Rows(0).Item("Name")) = True, "", .Rows(0).Item("Name"))
                BalDate = IIf(IsDBNull(.Rows(0).Item("Date")) = True, DBNull.Value, .Rows(0).Item("Date"))
                Balance = IIf(IsDBNull(.Rows(0).Item("Balance")) = True, 0, .Rows(0).Item("Balance"))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Does the reverse of FillProperties. A zero Acno or Balance and an empty Name are written as
    ''' DBNull, so a balance of 0 is saved as null and reads back as 0. BalDate is copied unchanged,
    ''' so a DBNull date stays null.
    ''' </summary>
    Private Sub FillRs()

        Try

            With rsMain
                .Rows(0).Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0).Item("Name") = IIf(Name = "", DBNull.Value, Name)
                .Rows(0).Item("Date") = BalDate
                .Rows(0).Item("Balance") = IIf(Balance = 0, DBNull.Value, Balance)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    Dim rsMain As DataTable

    ''' <summary>
    ''' Returns True only when the data layer finds a row. With no rows it reaches Exit Function and
    ''' returns False, leaving the properties as they were while rsMain still holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByRef AccountID As Double, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objDB As New dGeneralLedger
        Try
            objDB = New dGeneralLedger
            rsMain = objDB.GetRecord(AccountID, "", Nothing)

            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                Return True
            End If
            objDB = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim blnSuccess As Boolean
        Dim objDB As New dGeneralLedger
        Try
            objDB = New dGeneralLedger
            If rsMain Is Nothing Then
                ' Fetches by the current Acno only when no table has been loaded yet.
                rsMain = objDB.GetRecord(Acno)
            End If

            ' Outside add mode FillRs overwrites the first row, the stored record loaded by
            ' GetRecord or, where nothing was loaded, read above without touching the
            ' properties the caller set. In add mode the rows held before are
            ' cleared, so the added row is the row 0 that FillRs fills.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.Clear()
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            Call FillRs()

            ' The result comes straight from the data layer.
            blnSuccess = objDB.InsertUpdateRecord(rsMain)
            objDB = Nothing

            If blnSuccess = True Then
            End If
            Return blnSuccess
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

End Class
