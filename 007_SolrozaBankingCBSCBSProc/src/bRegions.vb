' Keeps one region's code, name and zone in properties backed by rsMain, a table from dRegions
' that every method shares. GetRecord loads rsMain and copies row 0 into the properties; the
' caller edits them. InsertUpdateRecord then logs the differences as change history, writes the
' properties back into row 0 and saves through dRegions. Operator_Renamed and NodeId go into each
' history entry, so set them before an update.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bRegions
    Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bRegions"

    Private mvarCode As Int16
    Private mvarName As String
    Private mvarZone As Int16

    Public Operator_Renamed As Int32
    Public NodeId As Int32

    Dim rsMain As DataTable
    Dim dr As DataRow

    Public Property Code() As Int16
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Int16)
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

    Public Property Zone() As Int16
        Get
            Zone = mvarZone
        End Get
        Set(ByVal Value As Int16)
            mvarZone = Value
        End Set
    End Property

    Private Sub FillProperties()

        With rsMain
            Code = IIf(IsDBNull(.Rows(0).Item("Code").ToString), 0, .Rows(0).Item("Code").ToString)
            Name = IIf(IsDBNull(.Rows(0).Item("Name").ToString), "", .Rows(0).Item("Name").ToString)
            Zone = IIf(IsDBNull(.Rows(0).Item("Zone")), 0, .Rows(0).Item("Zone").ToString)
        End With
    End Sub
    ''' <summary>
    ''' Code is not written back, so the row keeps the key it was loaded with; an empty Name or a
    ''' Zone of 0 is stored as DBNull, for example Zone 0 writes DBNull rather than 0.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("Name") = IIf(Name = "", System.DBNull.Value, Name)
            .Rows(0).Item("Zone") = IIf(Zone = 0, System.DBNull.Value, Zone)
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when dRegions gives back at least one row; with no row the properties keep
    ''' their previous values and the function ends with the default False.
    ''' </summary>
    Public Function GetRecord(ByRef RegionID As Int16) As Boolean

        Dim odRegions As New dRegions
        Dim rsTmp As New DataTable

        Try
            rsMain = odRegions.GetRecord(RegionID)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim odRegions As New dRegions
            ' GetRecord(0) fills rsMain with the table shape dRegions returns; in Update mode with
            ' a table already loaded, the row from the earlier GetRecord is kept.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                ' RecordChanges must run before FillRs, because it reads the old Name and Zone
                ' from row 0, which FillRs then overwrites with the property values.
                dr = rsMain.Rows(0)
                Call RecordChanges()
            End If
            Call FillRs()

            Dim RetVal As Boolean = odRegions.InsertUpdateRecord(rsMain)
            Call FillProperties()

            odRegions = Nothing

            InsertUpdateRecord = RetVal
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Adds one change-history entry for each field that differs, Name or Zone, all under one
    ''' reference number from the ChangeHistoryBatchID running number. Renaming North to North East
    ''' with Zone 3 unchanged logs only the Name entry, and a number is drawn even when nothing
    ''' differs.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim BoolChange As Boolean
            Dim WorkingDate As Object = FetchWorkingDate(9999)
            Dim objRunning As New bRunningNumbers
            Dim lngReferenceNumber As Integer = objRunning.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            Dim OldName As String, OldRegCode As Int16
            With rsMain
                OldName = IIf(IsDBNull(.Rows(0).Item("Name").ToString), "", .Rows(0).Item("Name").ToString)
                OldRegCode = IIf(IsDBNull(.Rows(0).Item("Zone")), 0, .Rows(0).Item("Zone").ToString)
            End With
            Dim objchange As New bChangeHistory

            If OldName <> Name Then
                BoolChange = True
                objchange.AddChanges(9999, lngReferenceNumber, _
                "Regions", "Name", OldName, "Old Name: " & OldName, Name, _
                "New Name: " & Name, 0, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, _
                NodeId, System.DBNull.Value, mvarCode, 0, 0, Nothing)
            End If
            If OldRegCode <> Zone Then
                BoolChange = True
                objchange.AddChanges(9999, lngReferenceNumber, _
                "Regions", "Zone", OldRegCode, "Old Zone: " & OldRegCode, Zone, _
                "New Zone: " & Zone, 0, 0, WorkingDate, Operator_Renamed, Operator_Renamed, 1, _
                NodeId, System.DBNull.Value, mvarCode, 0, 0, Nothing)
            End If
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "RecordChanges", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Replaces rsMain with the list, so a later update-mode InsertUpdateRecord acts on the list's
    ''' first row; every path returns that same table.
    ''' </summary>
    Public Function GetList(ByRef intListOpt As myListOptions) As DataTable

        Try
            Dim odRegions As New dRegions
            rsMain = odRegions.GetList(intListOpt)
            If rsMain.Rows.Count <> 0 Then
                If intListOpt = myListOptions.ListCodeAndDescription Then
                    GetList = rsMain
                    Exit Function
                End If
            End If
            GetList = rsMain
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetList", gModuleName)
        End Try
    End Function

End Class
