' Keeps one listenermaster record as properties and saves it through a single CBSData
' dListenerMaster instance held for the object's lifetime. GetRecord loads row 0 of rsMain and
' copies it into the properties. InsertUpdateRecord starts a fresh row for an insert. For an
' update it first compares the loaded row with the properties through RecordChanges, then writes
' the properties into the row and saves it. Change history is written for a new record after a
' successful insert, and for each differing field during an update, with all fields of one update
' sharing one batch id.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData.dListenerMaster
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bListenerMaster
    Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bListenerMaster"

    Private rsMain As DataTable
    Public ErrorStr As String

    ''' <summary>
    ''' Created with the object and returned by the read-only objData property, so every call on
    ''' this instance uses the same data-layer object.
    ''' </summary>
    Private __objData As New Solroza.Banking.CBS.CBSData.dListenerMaster
    Private ReadOnly Property objData As Solroza.Banking.CBS.CBSData.dListenerMaster
        Get
            objData = __objData
        End Get
    End Property

    Private mvarAuto As Integer 'local copy
    Private mvarDescription As String 'local copy
    Private mvarIPAddress As String 'local copy
    Private mvarPort As String 'local copy
    Private mvarStatus As Short 'local copy
    ''' <summary>
    ''' Typed as Object so it can hold whatever GetDateForDB returns when a record is loaded.
    ''' </summary>
    Private mvarEntryDate As Object 'local copy
    Private mvarEntryOpr As Integer 'local copy
    Private mvarEntryNode As Integer 'local copy

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal value As String)
            mvarDescription = value
        End Set
    End Property

    Public Property IPAddress() As String
        Get
            IPAddress = mvarIPAddress
        End Get
        Set(ByVal value As String)
            mvarIPAddress = value
        End Set
    End Property

    Public Property Port() As String
        Get
            Port = mvarPort
        End Get
        Set(ByVal value As String)
            mvarPort = value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal value As Object)
            mvarEntryDate = value
        End Set
    End Property

    Public Property EntryOpr() As Integer
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal value As Integer)
            mvarEntryOpr = value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Integer)
            mvarEntryNode = value
        End Set
    End Property

    Private Sub FillProperties()

        ' Rows(0) is evaluated before the Try, so the table must contain a row; GetRecord calls
        ' this only after checking the row count.
        If rsMain Is Nothing Then Exit Sub

        With rsMain.Rows(0)

            Try
                ' Values go through the property setters: DBNull becomes 0 for numbers and an
                ' empty string for text, and FillRs maps those back to DBNull for Auto, Descr, IP,
                ' Port, EntryOpr and EntryNode.
                Auto = IIf(IsDBNull(.Item("auto")), 0, .Item("auto"))
                Description = IIf(IsDBNull(.Item("Descr")), "", .Item("Descr"))
                IPAddress = IIf(IsDBNull(.Item("IP")), "", .Item("IP"))
                Port = IIf(IsDBNull(.Item("Port")), "", .Item("Port"))
                Status = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))
                ' EntryDate gets no null check here and instead passes through GetDateForDB, the
                ' same helper FillRs uses when writing it.
                EntryDate = GetDateForDB(.Item("EntryDate"))
                EntryOpr = IIf(IsDBNull(.Item("EntryOpr")), 0, .Item("EntryOpr"))
                EntryNode = IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode"))

            Catch ex As Exception
                Throw LANVOVEXError(ex, "FillProperties", gModuleName)
            End Try
        End With

    End Sub

    Private Sub FillRs()

        Try
            With rsMain.Rows(0)

                .Item("Auto") = IIf(Auto = 0, DBNull.Value, Auto)
                .Item("Descr") = IIf(Description = "", DBNull.Value, Description)
                .Item("IP") = IIf(IPAddress = "", DBNull.Value, IPAddress)
                .Item("Port") = IIf(Port = "", DBNull.Value, Port)
                ' Status is written even when it is 0, so unlike the other numeric columns it is
                ' not turned into a null.
                .Item("Status") = Status
                .Item("EntryDate") = GetDateForDB(EntryDate)
                .Item("EntryOpr") = IIf(EntryOpr = 0, DBNull.Value, EntryOpr)
                .Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : GetRecord
    ' DateTime  : 11/18/2006 18:54
    '---------------------------------------------------------------------------------------

    Public Function GetRecord(ByVal pCode As Integer) As Boolean

        Try
            ' rsMain is replaced by the fetch result before the check, so a lookup that finds
            ' nothing also discards the previously loaded row while the properties keep their
            ' values.
            rsMain = objData.GetRecord(pCode)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ' When no row is found the caller gets False and ErrorStr gets a message from the
                ' transaction resource set; ErrorStr is not cleared on success.
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            Call FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    '---------------------------------------------------------------------------------------
    ' Procedure : InsertUpdateRecord
    ' DateTime  : 11/18/2006 19:02
    '---------------------------------------------------------------------------------------

    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean

        Dim bFlag As Boolean

        Try
            ' In Update mode with nothing loaded this table is empty, so RecordChanges fails on
            ' Rows(0) and the error is rethrown; an update therefore needs a successful GetRecord
            ' first.
            If IsNothing(rsMain) Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' GetRecord(0) brings back the data layer's table for code 0, and the added row is
                ' the one FillRs writes when that lookup returns no rows; in that case GetRecord
                ' also sets ErrorStr to its not-found message, which remains after the insert.
                Call GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            ' RecordChanges must run before FillRs because it compares the values still in row 0
            ' with the new property values; after FillRs has copied the properties into the row
            ' there would be no differences left to record.
            If UpdateMode = DataUpdateEnum.Update Then Call RecordChanges()
            FillRs()
            bFlag = objData.InsertUpdateRecord(rsMain)
            ' After a successful save the properties are read back from row 0, so they reflect
            ' whatever the row holds once the data layer returns.
            If bFlag Then Call FillProperties()
            If bFlag AndAlso UpdateMode = DataUpdateEnum.Insert Then
                ADDChangeHistory(9999, "listenermaster", "Auto", mvarAuto, "New Auto " & Auto, Auto, 0, EntryOpr, EntryOpr, 1, EntryNode, Auto, 0, Nothing, Nothing, 0)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

        ' Assigned after the Try, so a save that fails returns False, while an exception is
        ' rethrown before this line is reached.
        InsertUpdateRecord = bFlag

    End Function

    '---------------------------------------------------------------------------------------
    ' Procedure : GetList
    ' DateTime  : 11/18/2006 19:08
    '---------------------------------------------------------------------------------------

    Public Function GetList() As DataTable
        Dim rsData As DataTable = Nothing
        Try
            ' Passes the data-layer list straight through without touching rsMain or the
            ' properties.
            rsData = objData.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return rsData
    End Function

    ''' <summary>
    ''' Drawn fresh from the ChangeHistoryBatchID running number on each RecordChanges call and
    ''' passed to every AddChanges in that call, so all field changes of one update share it.
    ''' </summary>
    Private iBatchID As Integer

    '---------------------------------------------------------------------------------------
    ' Procedure : RecordChanges
    ' DateTime  : 11/18/2006 18:54
    '---------------------------------------------------------------------------------------

    Private bDataChanged As Boolean

    Private Sub RecordChanges()

        Try

            ' The working date fetched here is stamped on every change row written below.
            Dim dtBusiness As Object = FetchWorkingDate(9999)

            iBatchID = CInt((New bRunningNumbers).NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))

            With rsMain
                With New bChangeHistory

                    ' Both sides are trimmed, and Description & "" turns Nothing into an empty
                    ' string, just as ToString does for a DBNull column; a stored "Main " against
                    ' a Description of "Main" therefore compares equal and records nothing, and a
                    ' null against Nothing also counts as unchanged.
                    If rsMain.Rows(0)("Descr").ToString.Trim <> (Description & "").Trim Then
                        bDataChanged = True
                        .AddChanges(9999, iBatchID, "listenermaster", "Descr", rsMain.Rows(0).Item("Descr").ToString.Trim, "Old Description : " & rsMain.Rows(0).Item("Descr").ToString.Trim, (Description & "").Trim, "New Description: " & (Description & "").Trim, Auto, 0, dtBusiness, EntryOpr, EntryOpr, 1, EntryNode, DBNull.Value, Auto, 0, Nothing, Nothing)
                    End If
                    If rsMain.Rows(0)("IP").ToString.Trim <> (IPAddress & "").Trim Then
                        bDataChanged = True
                        .AddChanges(9999, iBatchID, "listenermaster", "IP", rsMain.Rows(0).Item("IP").ToString.Trim, "Old IPAddress : " & rsMain.Rows(0).Item("IP").ToString.Trim, (IPAddress & "").Trim, "New IPAddress: " & (IPAddress & "").Trim, Auto, 0, dtBusiness, EntryOpr, EntryOpr, 1, EntryNode, DBNull.Value, Auto, 0, Nothing, Nothing)
                    End If
                    If rsMain.Rows(0)("Port").ToString.Trim <> (Port & "").Trim Then
                        bDataChanged = True
                        .AddChanges(9999, iBatchID, "listenermaster", "Port", rsMain.Rows(0).Item("Port").ToString.Trim, "Old Port : " & rsMain.Rows(0).Item("Port").ToString.Trim, (Port & "").Trim, "New Port: " & (Port & "").Trim, Auto, 0, dtBusiness, EntryOpr, EntryOpr, 1, EntryNode, DBNull.Value, Auto, 0, Nothing, Nothing)
                    End If

                    ' Status is compared as integers through GetIntegerValue; Descr, IP, Port and
                    ' Status are the four fields compared, so changes to EntryDate, EntryOpr or
                    ' EntryNode leave no history here.
                    If GetIntegerValue(rsMain.Rows(0).Item("Status")) <> Status Then
                        bDataChanged = True
                        .AddChanges(9999, iBatchID, "listenermaster", "Status", "" & GetIntegerValue(rsMain.Rows(0)("Status")), "Old Status : " & GetIntegerValue(rsMain.Rows(0)("Status")), "" & CInt(Status), "New Status: " & CInt(Status), Auto, 0, dtBusiness, EntryOpr, EntryOpr, 1, EntryNode, DBNull.Value, Auto, 0, Nothing, Nothing)
                    End If

                End With
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Parameterless constructor; the data-layer object is already created by its field
    ''' initializer.
    ''' </summary>
    Public Sub New()
    End Sub
End Class
