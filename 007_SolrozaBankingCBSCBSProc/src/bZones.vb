' Business object for a zone with a short code and a name, which loads, lists and saves zones
' through dZones. GetRecord fills rsMain and copies row 0 into Code and Name. InsertUpdateRecord
' writes Name back and saves the table; on an update it first logs any name change through
' bChangeHistory, using a batch number from bRunningNumbers. Operator_Renamed and NodeId must be
' set before an update because they go into that log entry.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bZones
    Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bZones"
    'local variable(s) to hold property value(s)
    Private mvarCode As Short 'local copy
    Private mvarName As String 'local copy
    ''' <summary>
    ''' Set by the caller; RecordChanges writes this operator code and NodeId into the
    ''' change-history entry.
    ''' </summary>
    Public Operator_Renamed As Integer
    Public NodeId As Integer
    Private rsMain As System.Data.DataTable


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

    Private Sub FillProperties()
        Try
            With rsMain
                ' A null code becomes 0 and a null name becomes an empty string.
                Me.Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                Me.Name = IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try
    End Sub

    ''' <summary>
    ''' Only Name is written back and Code is never copied into the row. An empty name is stored as
    ''' null, which FillProperties reads back as "".
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Name") = IIf(Me.Name = "", DBNull.Value, Me.Name)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try
    End Sub

    ''' <summary>
    ''' A nonzero row count converts to True under Option Strict Off. With no rows, the function
    ''' returns the default False and leaves the properties unchanged.
    ''' </summary>
    Public Function GetRecord(ByRef ZoneID As Short) As Boolean
        Dim dDB As dZones
        Try
            dDB = New dZones
            Me.rsMain = dDB.GetRecord(ZoneID, Nothing)
            If Me.rsMain.Rows.Count Then
                Me.FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        Finally
            dDB = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim DBAccess As dZones
        Try
            DBAccess = New dZones
            If Me.rsMain Is Nothing Then
                Me.rsMain = New System.Data.DataTable
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                Me.GetRecord(0)
                Dim newRow As DataRow = Me.rsMain.NewRow
                Me.rsMain.Rows.Add(newRow)
            Else
                ' This must run before FillRs: RecordChanges compares the stored name in row 0
                ' with the current Name, and after FillRs both would match, so no change would be
                ' logged.
                RecordChanges()
            End If
            Me.FillRs()
            InsertUpdateRecord = DBAccess.InsertUpdateRecord(Me.rsMain)
            Me.FillProperties()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        Finally
            DBAccess = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Logs a change-history entry only when the stored name differs from Name. A null stored name
    ''' counts as "". For example, stored "North" with Name "North Zone" records old text "Old Name:
    ''' North" and new text "New Name: North Zone", keyed by the zone code.
    ''' </summary>
    Private Sub RecordChanges()
        Dim pTrackChanges As Boolean
        Dim OpDate As Object
        Dim ChangeDetailId As Integer
        Dim objChangeHistory As bChangeHistory
        Dim PrevName As String

        Try
            OpDate = FetchWorkingDate(9999)
            ' A batch number is drawn on every call, even when the name is unchanged and nothing
            ' is logged.
            ChangeDetailId = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            With Me.rsMain
                PrevName = IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))

                objChangeHistory = New bChangeHistory
                If PrevName <> Name Then
                    pTrackChanges = True
                    objChangeHistory.AddChanges(9999, ChangeDetailId, "Zones", "Name", PrevName, "Old Name: " & PrevName, Name, "New Name: " & Name, 0, 0, OpDate, Me.Operator_Renamed, Me.Operator_Renamed, 1, NodeId, DBNull.Value, mvarCode, 0, 0, Nothing)
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)

        End Try

    End Sub
    ''' <summary>
    ''' Returns the zone list for the given list option straight from the data layer.
    ''' </summary>
    Public Function GetList(ByRef intListOpt As myListOptions) As DataTable

        Dim dDB As dZones

        Try
            dDB = New dZones
            Return dDB.GetList(intListOpt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)

        Finally
            dDB = Nothing
        End Try
    End Function

End Class
