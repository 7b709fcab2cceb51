' Represents one interest record for an account and moves its amounts, dates, nature and status
' between properties and a DataTable supplied by dInterestMaster. GetRecord and getRecordTop fill
' rsMain and copy its first row into the properties through FillProperties. InsertUpdateRecord
' copies the properties back into that row through FillRs and passes the whole table to the data
' layer, so loading before saving updates the loaded row instead of adding one. getNextAuto
' computes the next sequence number from the table's maximum. The remaining public methods create
' a fresh data object, return its result unchanged and wrap any error with LANVOVEXError.
Option Strict Off
Imports System.Object
Imports System.Data
Imports Solroza.Banking.CBS.CBSData

Public Class bInterestMaster
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInterestMaster"

    Private mvarAuto As Integer
    Private mvarAcno As Double 
    ''' <summary>
    ''' Date fields are typed Object so they can hold DBNull.Value as well as a date; FillProperties
    ''' and FillRs pass that null through in both directions.
    ''' </summary>
    Private mvarIntApplyDate As Object 
    Private mvarIntNature As Short 
    Private mvarAmount As Decimal 
    Private mvarEffDate As Object 
    Private mvarAmountRec As Decimal 
    Private mvarLastDtRec As Object 
    Private mvarReverseAmount As Decimal 
    Private mvarReverseDate As Object

    Private mvarWaiveAmount As Decimal 
    Private mvarWaiveDate As Object 
    Private mvarNetAmount As Decimal 
    Private mvarParticular As String 
    Private mvarStatus As Short 
    Private mvarNpaDate As Object 
    Private mvarNpastatus As Integer 
    ''' <summary>
    ''' Shared between the loaders and InsertUpdateRecord; it stays Nothing until a load, and
    ''' InsertUpdateRecord tests for that to decide whether to build a new row.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    Public Property Acno As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property IntApplyDate As Object
        Get
            IntApplyDate = mvarIntApplyDate
        End Get
        Set(ByVal Value As Object)
            mvarIntApplyDate = Value
        End Set
    End Property

    Public Property Auto_Renamed As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property IntNature As Short
        Get
            IntNature = mvarIntNature
        End Get
        Set(ByVal Value As Short)
            mvarIntNature = Value
        End Set
    End Property

    Public Property Amount As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    Public Property EffDate As Object
        Get
            EffDate = mvarEffDate
        End Get
        Set(ByVal Value As Object)
            mvarEffDate = Value
        End Set
    End Property

    Public Property AmountRec As Decimal
        Get
            AmountRec = mvarAmountRec
        End Get
        Set(ByVal Value As Decimal)
            mvarAmountRec = Value
        End Set
    End Property

    Public Property LastDtRec As Object
        Get
            LastDtRec = mvarLastDtRec
        End Get
        Set(ByVal Value As Object)
            mvarLastDtRec = Value
        End Set
    End Property

    Public Property ReverseAmount As Decimal
        Get
            ReverseAmount = mvarReverseAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarReverseAmount = Value
        End Set
    End Property

    Public Property ReverseDate As Object
        Get
            ReverseDate = mvarReverseDate
        End Get
        Set(ByVal Value As Object)
            mvarReverseDate = Value
        End Set
    End Property

    Public Property WaiveAmount As Decimal
        Get
            WaiveAmount = mvarWaiveAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarWaiveAmount = Value
        End Set
    End Property

    Public Property WaiveDate As Object
        Get
            WaiveDate = mvarWaiveDate
        End Get
        Set(ByVal Value As Object)
            mvarWaiveDate = Value
        End Set
    End Property

    Public Property NetAmount As Decimal
        Get
            NetAmount = mvarNetAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarNetAmount = Value
        End Set
    End Property

    Public Property Particular As String
        Get
            Particular = mvarParticular
        End Get
        Set(ByVal Value As String)
            mvarParticular = Value
        End Set
    End Property

    Public Property Status As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property NpaDate As Object
        Get
            NpaDate = mvarNpaDate
        End Get
        Set(ByVal Value As Object)
            mvarNpaDate = Value
        End Set
    End Property

    Public Property Npastatus As Integer
        Get
            Npastatus = mvarNpastatus
        End Get
        Set(ByVal Value As Integer)
            mvarNpastatus = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            ' Null numbers become 0, null dates become DBNull.Value and a null Particular becomes
            ' an empty string; only row 0 is read, so callers check the row count first.
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            IntApplyDate = IIf(IsDBNull(rsMain.Rows(0).Item("IntApplyDate")), System.DBNull.Value, rsMain.Rows(0).Item("IntApplyDate"))
            IntNature = IIf(IsDBNull(rsMain.Rows(0).Item("IntNature")), 0, rsMain.Rows(0).Item("IntNature"))
            Amount = IIf(IsDBNull(rsMain.Rows(0).Item("Amount")), 0, rsMain.Rows(0).Item("Amount"))
            EffDate = IIf(IsDBNull(rsMain.Rows(0).Item("EffDate")), System.DBNull.Value, rsMain.Rows(0).Item("EffDate"))
            AmountRec = IIf(IsDBNull(rsMain.Rows(0).Item("AmountRec")), 0, rsMain.Rows(0).Item("AmountRec"))
            LastDtRec = IIf(IsDBNull(rsMain.Rows(0).Item("LastDtRec")), System.DBNull.Value, rsMain.Rows(0).Item("LastDtRec"))
            ReverseAmount = IIf(IsDBNull(rsMain.Rows(0).Item("ReverseAmount")), 0, rsMain.Rows(0).Item("ReverseAmount"))
            ReverseDate = IIf(IsDBNull(rsMain.Rows(0).Item("ReverseDate")), System.DBNull.Value, rsMain.Rows(0).Item("ReverseDate"))
            WaiveAmount = IIf(IsDBNull(rsMain.Rows(0).Item("WaiveAmount")), 0, rsMain.Rows(0).Item("WaiveAmount"))
            WaiveDate = IIf(IsDBNull(rsMain.Rows(0).Item("WaiveDate")), System.DBNull.Value, rsMain.Rows(0).Item("WaiveDate"))
            NetAmount = IIf(IsDBNull(rsMain.Rows(0).Item("NetAmount")), 0, rsMain.Rows(0).Item("NetAmount"))
            Particular = IIf(IsDBNull(rsMain.Rows(0).Item("Particular")), "", rsMain.Rows(0).Item("Particular"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
            NpaDate = IIf(IsDBNull(rsMain.Rows(0).Item("NpaDate")), System.DBNull.Value, rsMain.Rows(0).Item("NpaDate"))
            Npastatus = IIf(IsDBNull(rsMain.Rows(0).Item("Npastatus")), 0, rsMain.Rows(0).Item("Npastatus"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            ' The Auto column is not written here, so it keeps whatever the row already holds.
            dr = rsMain.Rows(0)
            ' Zero amounts, account number and nature are written as null instead of 0, so a
            ' record with Amount 0 stores null and reads back as 0 again; Status and Npastatus are
            ' written as given even when 0.
            dr("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
            dr("IntApplyDate") = IntApplyDate
            dr("IntNature") = IIf(IntNature = 0, System.DBNull.Value, IntNature)
            dr("Amount") = IIf(Amount = 0, System.DBNull.Value, Amount)
            dr("EffDate") = EffDate
            dr("AmountRec") = IIf(AmountRec = 0, System.DBNull.Value, AmountRec)
            dr("LastDtRec") = LastDtRec
            dr("ReverseAmount") = IIf(ReverseAmount = 0, System.DBNull.Value, ReverseAmount)
            dr("ReverseDate") = ReverseDate
            dr("WaiveAmount") = IIf(WaiveAmount = 0, System.DBNull.Value, WaiveAmount)
            dr("WaiveDate") = WaiveDate
            dr("NetAmount") = IIf(NetAmount = 0, System.DBNull.Value, NetAmount)
            dr("Particular") = IIf(Particular = "", System.DBNull.Value, Particular)
            dr("Status") = Status
            dr("NpaDate") = NpaDate
            dr("Npastatus") = Npastatus
        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillRs", g_modName)


        End Try
    End Sub


    Public Function getNextAuto() As Integer
        Dim sqlstr As String
        Dim rsTemp As New DataTable
        Dim rsInt As Solroza.Banking.CBS.CBSData.dInterestMaster
        Try
            rsInt = New Solroza.Banking.CBS.CBSData.dInterestMaster
            ' The maximum comes back in a single Maxno column; reading it as maxno below relies on
            ' DataRow column lookup ignoring case.
            sqlstr = "select max(auto) as Maxno from InterestMaster "
            rsTemp = rsInt.GetRecord(1, sqlstr)

            If rsTemp.Rows.Count > 0 Then
                ' A null maximum, as from a table with no rows, counts as 0 and yields 1; a
                ' maximum of 41 yields 42. If the query returns no row at all, the result is 0.
                getNextAuto = IIf(IsDBNull(rsTemp.Rows(0).Item("maxno")), 0, rsTemp.Rows(0).Item("maxno")) + 1
            Else
                getNextAuto = 0
            End If
            rsTemp = Nothing
            rsInt = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAuto", g_modName)
        Finally
            rsInt = Nothing
            rsTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' PrimKey is ByRef but is only read here.
    ''' </summary>
    Public Function GetRecord(ByRef PrimKey As Double) As Boolean

        Dim rsInt As Solroza.Banking.CBS.CBSData.dInterestMaster
        Try
            rsInt = New Solroza.Banking.CBS.CBSData.dInterestMaster
            ' The key is passed with Nothing in place of the SQL string that getNextAuto and
            ' getRecordTop supply.
            rsMain = rsInt.GetRecord(PrimKey, Nothing)
            ' On no match the properties keep their old values, but rsMain now holds the empty
            ' result, which a later InsertUpdateRecord will use.
            If rsMain.Rows.Count > 0 Then
                Call FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            rsInt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Acno here is the parameter and shadows the Acno property; the property changes only through
    ''' FillProperties.
    ''' </summary>
    Public Function getRecordTop(ByRef Acno As Double) As Boolean

        Dim SqlStr As String
        Dim rsInt As Solroza.Banking.CBS.CBSData.dInterestMaster
        Try
            rsInt = New Solroza.Banking.CBS.CBSData.dInterestMaster
            ' The two dialects need different row limits: Oracle wraps the ordered query and keeps
            ' rownum < 2, and other databases use TOP 1.
            If rsInt.DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                SqlStr = "(select * from (select " & Solroza.Banking.CBS.CBSData.dbHelper.GetFieldNames("interestmaster") & " from interestmaster where acno =" & Acno & " and status < 5 " & " order by intapplydate) where rownum < 2 "
            Else
                ' Selects the earliest record by IntApplyDate among those with status below 5; for
                ' Acno 1001 the filter reads acno =1001 and status < 5.
                SqlStr = "select top 1 " & Solroza.Banking.CBS.CBSData.dbHelper.GetFieldNames("interestmaster") & " from interestmaster where acno =" & Acno & " and status < 5 " & " order by intapplydate "
            End If

            rsMain = rsInt.GetRecord(1, SqlStr)
            If rsMain.Rows.Count > 0 Then
                Call FillProperties()
                getRecordTop = True
            Else
                getRecordTop = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getRecordTop", g_modName)
        Finally
            rsInt = Nothing
        End Try
    End Function


    Public Function getInterestPendingSince(ByRef Acno As Double) As Object

        Dim rsInt As dInterestMaster
        Try
            rsInt = New Solroza.Banking.CBS.CBSData.dInterestMaster
            ' Returned as Object exactly as the data layer gives it; no conversion happens here.
            getInterestPendingSince = rsInt.getInterestPendingSince(Acno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getInterestPendingSince", g_modName)
        Finally
            rsInt = Nothing
        End Try
    End Function

    Public Function getIntPending(ByRef Acno As Double, ByRef iType As Solroza.Banking.CBS.CBSData.dInterestMaster.IntPendingType) As Decimal

        Dim rsInt As dInterestMaster
        Try
            rsInt = New Solroza.Banking.CBS.CBSData.dInterestMaster
            ' iType is forwarded unchanged; this class adds no filtering of its own.
            getIntPending = rsInt.getIntPending(Acno, iType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getIntPending", g_modName)
        Finally
            rsInt = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean

        Dim rsInt As New Solroza.Banking.CBS.CBSData.dInterestMaster
        Try
            ' With no earlier load, GetRecord(0) supplies a table with the record's columns and a
            ' new row is appended for FillRs; when a load did happen, the loaded row 0 is
            ' overwritten instead.
            If rsMain Is Nothing Then
                GetRecord(0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' A table left empty by an unsuccessful load is not Nothing, so no row is added and
            ' FillRs raises on Rows(0), which is rethrown below.
            Call FillRs()
            ' The result is whatever the data layer reports; properties are not refreshed
            ' afterwards, so Auto keeps its previous value.
            InsertUpdateRecord = rsInt.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            rsInt = Nothing
        End Try
    End Function

    Public Function IntReceiveOnMaster(ByRef Acno As Double) As DataTable

        Dim rsInt As dInterestMaster
        Try
            rsInt = New Solroza.Banking.CBS.CBSData.dInterestMaster
            ' The table is returned directly and is not stored in rsMain, so it does not affect
            ' FillProperties or InsertUpdateRecord.
            IntReceiveOnMaster = rsInt.GetIntReceiveOnMaster(Acno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IntReceiveOnMaster", g_modName)
        Finally
            rsInt = Nothing
        End Try
    End Function

    Public Function MarkInterestRecordAsNormal(ByRef Acno As Double) As Short

        Dim rsInt As dInterestMaster
        Try
            rsInt = New Solroza.Banking.CBS.CBSData.dInterestMaster
            ' Works through the data layer by account number alone and does not touch this
            ' object's properties or rsMain; the Short result comes from the data layer.
            MarkInterestRecordAsNormal = rsInt.MarkInterestRecordAsNormal(Acno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkInterestRecordAsNormal", g_modName)
        Finally
            rsInt = Nothing
        End Try
    End Function

End Class
