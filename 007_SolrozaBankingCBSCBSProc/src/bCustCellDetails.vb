' Manages one mobile number record for a customer, with its provider and status, and logs each
' change to the change history before saving. GetRecord loads the row for a customer and number
' into rsMain and the properties. InsertUpdateRecord prepares a row and calls RecordChanges to
' compare the row's stored values with the properties. FillRs then copies the properties in, and
' dCustCellDetails saves the table. RecordChanges must run before FillRs, because afterwards the
' row already holds the new values and no difference would be found. BatchID, BranchCode, UserId,
' TerminalID and EntryDate are carried only into the history entries.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bCustCellDetails
    Inherits BusinessCommon
    Private mvarCustID As Integer
    Private mvarCellNo As String
    Private mvarProviderId As Int16
    Private mvarStatus As Int16
    ''' <summary>
    ''' Passed as is to each history entry and never read from or written to the row.
    ''' </summary>
    Private mvarEntryDate As Object
    Private mvarTerminalID As Integer
    Private mvarUserId As Integer
    Private rsMain As DataTable
    ''' <summary>
    ''' Branch for history entries. RecordChanges replaces 0 with 9999 and keeps that value on the
    ''' object.
    ''' </summary>
    Private mBranchCode As Integer
    ''' <summary>
    ''' History batch number shared by all entries of one save when the caller sets it.
    ''' </summary>
    Private mBatchID As Long
    Private Const gModuleName As String = "CBSPROC.bCustCellDetails"

    Public Sub New()
        MyBase.New()

    End Sub

    Public Property CustID() As Integer
        Get
            CustID = mvarCustID
        End Get
        Set(ByVal Value As Integer)
            mvarCustID = Value
        End Set
    End Property
    Public Property CellNo() As String
        Get
            CellNo = mvarCellNo
        End Get
        Set(ByVal Value As String)
            mvarCellNo = Value
        End Set
    End Property

    Public Property ProviderId() As Int16
        Get
            ProviderId = mvarProviderId
        End Get
        Set(ByVal Value As Int16)
            mvarProviderId = Value
        End Set
    End Property
    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Int16)
            mvarStatus = Value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property
    Public Property UserId() As Integer
        Get
            UserId = mvarUserId
        End Get
        Set(ByVal Value As Integer)
            mvarUserId = Value
        End Set
    End Property

    Public Property TerminalID() As Integer
        Get
            TerminalID = mvarTerminalID
        End Get

        Set(ByVal Value As Integer)
            mvarTerminalID = Value
        End Set

    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mBranchCode
        End Get

        Set(ByVal Value As Integer)
            mBranchCode = Value
        End Set

    End Property
    Public Property BatchID() As Long
        Get
            BatchID = mBatchID
        End Get

        Set(ByVal Value As Long)
            mBatchID = Value
        End Set

    End Property
    ''' <summary>
    ''' Loads only CustId, CellNo, ProviderId and Status from row 0, turning DBNull into 0 or an
    ''' empty string. The other properties keep whatever the caller set.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain

                CustID = IIf(IsDBNull(.Rows(0).Item("CustId")), 0, .Rows(0).Item("CustId"))
                CellNo = IIf(IsDBNull(.Rows(0).Item("CellNo")), "", .Rows(0).Item("CellNo"))
                ProviderId = IIf(IsDBNull(.Rows(0).Item("ProviderId")), 0, .Rows(0).Item("ProviderId"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            End With
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain
                ' RecordChanges deletes the row when the number is cleared to 0, and writing
                ' fields of a deleted row would throw. So the values are left alone and the
                ' deletion goes through to the save.
                If .Rows(0).RowState <> DataRowState.Deleted Then
                    ' CustId and CellNo are written as they are, while a ProviderId or Status of 0
                    ' is stored as DBNull.
                    .Rows(0).Item("CustId") = CustID
                    .Rows(0).Item("CellNo") = CellNo
                    .Rows(0).Item("ProviderId") = IIf(ProviderId = 0, DBNull.Value, ProviderId)
                    .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
                End If
            End With
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' The arguments are passed ByRef but not changed. The third argument to the data layer is an
    ''' empty string.
    ''' </summary>
    Public Function GetRecord(ByRef CustID As Integer, ByRef CellNo As String) As Boolean
        GetRecord = False
        Try
            Dim sqlData As New dCustCellDetails
            rsMain = sqlData.GetRecord(CustID, CellNo, "")
            ' Returns False when the data layer gives no table or an empty one. rsMain is still
            ' replaced, so a later save works on that result.
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    Call FillProperties()
                    GetRecord = True
                End If
            End If
            sqlData = Nothing
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName)
        End Try

    End Function


    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        InsertUpdateRecord = False
        Try
            Dim sqlData As dCustCellDetails
            Dim bankDet As bBankParameters
            Try
                sqlData = New dCustCellDetails
                ' A missing or empty table is reloaded with GetRecord(0, 0), where the second 0
                ' becomes the string "0", to obtain a table with the columns FillRs and
                ' RecordChanges need.
                If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 Then
                    rsMain = New DataTable
                    Me.GetRecord(0, 0)
                End If
                ' Insert clears any loaded row and adds a fresh one, so row 0 is in Added state
                ' and RecordChanges logs it as a new record.
                If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                    rsMain.Rows.Clear()
                    rsMain.Rows.Add(rsMain.NewRow())
                End If
                ' An Update with no rows also gets a new Added row, which RecordChanges treats the
                ' same as an insert.
                If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update AndAlso rsMain.Rows.Count = 0 Then
                    rsMain.Rows.Add(rsMain.NewRow())
                End If
                ' Must come before FillRs, because it compares row 0's old values with the
                ' properties and may delete the row.
                Me.RecordChanges()
                Call FillRs()
                InsertUpdateRecord = sqlData.InsertUpdateRecord(rsMain)
                sqlData = Nothing
                bankDet = New bBankParameters
                bankDet.GetRecord()
                If InsertUpdateRecord = True And UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then

                End If
                sqlData = Nothing
            Catch Ex As Exception
                Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName)
            End Try
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table for the customer number unchanged.
    ''' </summary>
    Public Function GetList(ByRef CustNo As Integer) As DataTable
        GetList = Nothing
        Try
            Dim sqlData As New dCustCellDetails
            GetList = sqlData.GetList(CustNo)
            sqlData = Nothing
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' CellNo must convert with CDbl. A value that is not numeric throws, and the error is rethrown
    ''' through LANVOVEXError. The function returns False only when there is no stored number and the
    ''' new one is zero.
    ''' </summary>
    Protected Function RecordChanges() As Boolean
        Dim Rslt As Boolean = False
        Try
            Dim rsData As DataRow
            Dim batchId As Long
            Dim bChange As New bChangeHistory
            Dim descr As String
            Dim oldVal As String
            Dim newVal As String
            Dim tblName As String

            tblName = "CustCellDetails"
            rsData = rsMain.Rows(0)


            oldVal = String.Empty
            descr = String.Empty
            batchId = Me.BatchID
            If IsDBNull(rsData.Item("CellNo")) AndAlso CDbl(Me.CellNo) = 0 Then
                RecordChanges = False
                Exit Function
            End If
            ' The drawn number stays in a local and is not stored back in BatchID, so each call
            ' made without a batch opens a new one.
            If batchId = 0 Then
                Dim mRunNoObj As New bRunningNumbers
                batchId = mRunNoObj.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            End If
            If Me.BranchCode = 0 Then
                Me.BranchCode = 9999
            End If
            ' An Added row has no old values, so both the number and the provider are logged
            ' against "New Record" with "0" as the old value. A zero number logs nothing here.
            If rsData.RowState = DataRowState.Added Then
                If CDbl(Me.CellNo) <> 0 Then
                    Rslt = True
                    oldVal = "New Record"
                    descr = "New Cell No =" & Me.CellNo
                    bChange.AddChanges(Me.BranchCode, batchId, tblName, "CellNo", "0", oldVal, Me.CellNo, descr, Me.CustID, 0, Me.mvarEntryDate, Me.UserId, Me.UserId, 1, Me.TerminalID, DBNull.Value, CDbl(Me.CellNo), Me.CustID, Nothing, Nothing)
                    Rslt = True
                    oldVal = "New Record"
                    descr = "New Provider =" & Me.ProviderId
                    bChange.AddChanges(Me.BranchCode, batchId, tblName, "Provider Id", "0", oldVal, Me.ProviderId, descr, Me.CustID, 0, Me.mvarEntryDate, Me.UserId, Me.UserId, 1, Me.TerminalID, DBNull.Value, CDbl(Me.CellNo), Me.CustID, Nothing, Nothing)
                End If
            Else
                ' Each field that differs from its stored value gets its own history entry in the
                ' shared batch. Only a number change sets Rslt.
                If rsData.Item("CellNo") <> Me.CellNo Then
                    oldVal = "Old Cell No =" & rsData.Item("CellNo").ToString()
                    descr = "New Cell No =" & Me.CellNo
                    bChange.AddChanges(Me.BranchCode, batchId, tblName, "CellNo", rsData.Item("CellNo").ToString(), oldVal, Me.CellNo, descr, Me.CustID, 0, Me.mvarEntryDate, Me.UserId, Me.UserId, 1, Me.TerminalID, DBNull.Value, CDbl(Me.CellNo), Me.CustID, Nothing, Nothing)
                    Rslt = True
                End If
                ' A DBNull provider counts as 0, so a stored DBNull and a new ProviderId of 0 log
                ' nothing. A change from DBNull to 3 logs "Old Provider =" with empty stored text.
                If IIf(IsDBNull(rsData.Item("ProviderId")), 0, rsData.Item("ProviderId")) <> Me.ProviderId Then
                    oldVal = "Old Provider =" & rsData.Item("ProviderId").ToString()
                    descr = "New Provider =" & Me.ProviderId
                    bChange.AddChanges(Me.BranchCode, batchId, tblName, "Provider Id", rsData.Item("ProviderId").ToString(), oldVal, Me.ProviderId, descr, Me.CustID, 0, Me.mvarEntryDate, Me.UserId, Me.UserId, 1, Me.TerminalID, DBNull.Value, CDbl(Me.CellNo), Me.CustID, Nothing, Nothing)
                End If
                ' Changing the number to 0 marks the row deleted, so the save removes the record
                ' instead of storing a zero number. A provider change alone never deletes it.
                If Rslt AndAlso CDbl(Me.CellNo) = 0 Then
                    rsData.Delete()
                End If
            End If
            ' Reached on every path past the early exit, so the result does not show whether any
            ' entry was logged.
            RecordChanges = True
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function ReverseDetails(ByRef rsHist As DataTable) As Boolean
        Try
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseRemarksDetails", gModuleName)
        End Try
    End Function
End Class
