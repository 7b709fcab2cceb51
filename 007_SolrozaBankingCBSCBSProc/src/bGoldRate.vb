' Loads and saves a single rate row for one effective date through the dGoldRate data object,
' holding it in the module-level rsMain table. GetRecord fills the EffectiveDate and Rate_Renamed
' properties from the first returned row. InsertUpdateRecord writes the properties back into that
' row and hands the table to the data layer. An update relies on rsMain still holding the row
' loaded by an earlier GetRecord.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bGoldRate
    Inherits BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bGoldRate"
    ''' <summary>
    ''' Kept as Object so it can hold DBNull.Value as well as a date.
    ''' </summary>
    Private mvarEffectiveDate As Object

    Public Property EffectiveDate() As Object
        Get
            EffectiveDate = mvarEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarEffectiveDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero means no rate: FillRs stores 0 as DBNull and FillProperties reads DBNull back as 0.
    ''' </summary>
    Private mvarRate As Decimal
    Public Property Rate_Renamed() As Decimal
        Get
            Rate_Renamed = mvarRate
        End Get
        Set(ByVal Value As Decimal)
            mvarRate = Value
        End Set
    End Property

    ''' <summary>
    ''' Shared by all methods; row 0 is the record being read or written.
    ''' </summary>
    Private rsMain As DataTable = New DataTable

    ''' <summary>
    ''' Requires rsMain to have at least one row, otherwise Rows(0) throws and the error is
    ''' rewrapped.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                EffectiveDate = IIf(IsDBNull(.Rows(0).Item("EffectiveDate")), System.DBNull.Value, .Rows(0).Item("EffectiveDate"))
                Rate_Renamed = IIf(IsDBNull(.Rows(0).Item("Rate")), 0, .Rows(0).Item("Rate"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("EffectiveDate") = EffectiveDate
                ' Stores a zero rate as DBNull, so a rate of 0 and a missing rate both round-trip
                ' to 0.
                .Rows(0).Item("Rate") = IIf(Rate_Renamed = 0, System.DBNull.Value, Rate_Renamed)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the lookup yields rows. With no rows it returns the default False and
    ''' leaves the properties unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal vrEffDate As Object, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objGoldRate As New dGoldRate
        Try
            objGoldRate = New dGoldRate
            rsMain = objGoldRate.GetRecord(CDate(vrEffDate), "", Nothing)
            ' Rows.Count is converted to Boolean here, so any count above zero is True.
            If rsMain.Rows.Count() Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If

            objGoldRate = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' EffectiveDate must convert with CDate whenever a fresh lookup runs. For an update on an
    ''' existing table, row 0 must already be loaded.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objGoldRate As New dGoldRate
        Dim mblnReturn As Boolean
        Try
            objGoldRate = New dGoldRate
            ' On insert the lookup result is used only as a table with the right columns; its rows
            ' are cleared below.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                rsMain = objGoldRate.GetRecord(CDate(EffectiveDate), "", Nothing)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Leaves exactly one blank row, so FillRs fills the new record at index 0.
                rsMain.Rows.Clear()
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            FillRs()
            mblnReturn = objGoldRate.InsertUpdateRecord(rsMain)
            objGoldRate = Nothing


            InsertUpdateRecord = mblnReturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function
End Class
