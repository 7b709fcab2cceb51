' Keeps one backup record's fields as properties and moves them to and from row 0 of the DataTable
' rsMain. GetRecord loads that table through dBackUpDetails and copies row 0 into the properties
' with FillProperties. InsertUpdateRecord copies the properties back into row 0 with FillRs,
' passes the table to dBackUpDetails to save, then reloads the properties from the same row. An
' update therefore needs an earlier successful GetRecord, while an insert builds its own row.
' IsBackuptaken bypasses rsMain and asks the data layer directly.
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bBackUpDetails
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.dBackUpDetails"
    Private mvarAuto As Integer
    Public Property mAuto() As Integer
        Get
            mAuto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Private mvarBackupDate As Object
    Public Property BackupDate() As Object
        Get
            BackupDate = mvarBackupDate
        End Get
        Set(ByVal Value As Object)
            mvarBackupDate = Value
        End Set
    End Property
    Private mvarBackupType As Short
    Public Property BackupType() As Short
        Get
            BackupType = mvarBackupType
        End Get
        Set(ByVal Value As Short)
            mvarBackupType = Value
        End Set
    End Property
    Private mvarBackupLabel As String
    Public Property BackupLabel() As String
        Get
            BackupLabel = mvarBackupLabel
        End Get
        Set(ByVal Value As String)
            mvarBackupLabel = Value
        End Set
    End Property
    Private mvarFullPath As String
    Public Property FullPath() As String
        Get
            FullPath = mvarFullPath
        End Get
        Set(ByVal Value As String)
            mvarFullPath = Value
        End Set
    End Property
    Private mvarBackupTakenBy As Integer
    Public Property BackupTakenBy() As Integer
        Get
            BackupTakenBy = mvarBackupTakenBy
        End Get
        Set(ByVal Value As Integer)
            mvarBackupTakenBy = Value
        End Set
    End Property
    Private mvarEnterBy As Integer
    Public Property EnterBy() As Integer
        Get
            EnterBy = mvarEnterBy
        End Get
        Set(ByVal Value As Integer)
            mvarEnterBy = Value
        End Set
    End Property
    Private mvarEntryNode As Integer
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property
    Private mvarStatus As Short
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' This table is shared by GetRecord, InsertUpdateRecord, FillProperties and FillRs. Only its
    ''' first row is ever read or written.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Turns database nulls into 0 or "", but a null BackupDate stays DBNull. With an empty table,
    ''' Rows(0) raises an error, which is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                mAuto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                BackupDate = IIf(IsDBNull(.Rows(0).Item("BackupDate")), System.DBNull.Value, .Rows(0).Item("BackupDate"))
                BackupType = IIf(IsDBNull(.Rows(0).Item("BackupType")), 0, .Rows(0).Item("BackupType"))
                BackupLabel = IIf(IsDBNull(.Rows(0).Item("BackupLabel")), "", .Rows(0).Item("BackupLabel"))
                FullPath = IIf(IsDBNull(.Rows(0).Item("FullPath")), "", .Rows(0).Item("FullPath"))
                BackupTakenBy = IIf(IsDBNull(.Rows(0).Item("BackupTakenBy")), 0, .Rows(0).Item("BackupTakenBy"))
                EnterBy = IIf(IsDBNull(.Rows(0).Item("EnterBy")), 0, .Rows(0).Item("EnterBy"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' This is the reverse of FillProperties. An empty BackupLabel and a zero EnterBy, EntryNode or
    ''' Status are stored as DBNull. BackupType and BackupTakenBy are written as they are, so a
    ''' Status of 0 is saved as null and reads back as 0, while a BackupType of 0 is saved as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("BackupDate") = BackupDate
                .Rows(0).Item("BackupType") = BackupType
                .Rows(0).Item("BackupLabel") = IIf(BackupLabel = "", System.DBNull.Value, BackupLabel)
                .Rows(0).Item("FullPath") = FullPath
                .Rows(0).Item("BackupTakenBy") = BackupTakenBy
                .Rows(0).Item("EnterBy") = IIf(EnterBy = 0, System.DBNull.Value, EnterBy)
                .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, System.DBNull.Value, EntryNode)
                .Rows(0).Item("Status") = IIf(Status = 0, System.DBNull.Value, Status)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' pSerializedDataString is passed empty to the data layer and is not read afterwards. When no
    ''' row comes back, rsMain still becomes the empty table but the properties keep their earlier
    ''' values, and the method returns False.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Dim pSerializedDataString As String = ""
        Try
            Dim oBackUpDetails As New dBackUpDetails
            rsMain = oBackUpDetails.GetRecord(pAuto, pSerializedDataString)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim oBackUpDetails As New dBackUpDetails
            Dim rsRecord As DataRow
            Dim blnChk As Boolean
            ' In update mode with no prior GetRecord, this empty table has no row 0, so FillRs
            ' fails and the error is rethrown.
            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Fetching key 0 sets rsMain to a table with the data layer's columns, whose
                ' True/False result is ignored. The new row is then added to that table.
                GetRecord(0)
                rsRecord = rsMain.NewRow
                rsMain.Rows.Add(rsRecord)
            End If
            Call FillRs()
            blnChk = oBackUpDetails.InsertUpdateRecord(rsMain)
            ' The properties are re-read from row 0 after the save, so they reflect whatever the
            ' data layer left in that row.
            Call FillProperties()
            oBackUpDetails = Nothing
            InsertUpdateRecord = blnChk
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' This call never touches rsMain or the properties; the answer comes straight from
    ''' dBackUpDetails for the given date and type.
    ''' </summary>
    Public Function IsBackuptaken(ByVal pBackUpdate As Object, ByVal pBackUpType As Short) As Boolean
        Try
            Dim oBackUpDetails As New dBackUpDetails
            IsBackuptaken = oBackUpDetails.IsBackuptaken(pBackUpdate, pBackUpType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsBackuptaken", gModuleName)
        End Try
    End Function
End Class
