' Holds one bullion-parameter record, keyed by bullion type, and moves it between properties and a
' DataTable from a dBullionParameters instance created once in the constructor. GetRecord loads
' the table and copies row 0 into the fields, and InsertUpdateRecord copies the fields back
' through FillRs and saves the table. An update first writes a change-history entry for each
' edited field by comparing the loaded row with the current properties, so RecordChanges must read
' rsMain before FillRs overwrites it. ErrorStr carries the not-found message set by GetRecord.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Public Class bBullionParameters
    Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBullionParameters"

    Dim rsMain As DataTable
    ''' <summary>
    ''' Set only by GetRecord when no row is found; nothing here clears it, so a later successful
    ''' call leaves the earlier message in place.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Created in New and reused by every load and save made through this instance.
    ''' </summary>
    Private __objData As dBullionParameters
    Private ReadOnly Property objData() As dBullionParameters
        Get
            Return __objData
        End Get
    End Property

    Dim mvarBullionType As Short
    Dim mvarDescr As String
    Dim mvarStockGLAcNo As Long
    Dim mvarBuRateDiffPLAcNo As Long
    Dim mvarCuRateDiffPLAcNo As Long
    Dim mvarEntryTime As Object
    Dim mvarOpr As Integer
    Dim mvarNode As Integer
    Dim mvarBranchCode As Integer

    Public Property BullionType() As Short
        Get
            BullionType = mvarBullionType
        End Get
        Set(ByVal Value As Short)
            mvarBullionType = Value
        End Set
    End Property

    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal Value As String)
            mvarDescr = Value
        End Set
    End Property

    Public Property StockGLAcNo() As Long
        Get
            StockGLAcNo = mvarStockGLAcNo
        End Get
        Set(ByVal Value As Long)
            mvarStockGLAcNo = Value
        End Set
    End Property

    Public Property BuRateDiffPLAcNo() As Long
        Get
            BuRateDiffPLAcNo = mvarBuRateDiffPLAcNo
        End Get
        Set(ByVal Value As Long)
            mvarBuRateDiffPLAcNo = Value
        End Set
    End Property

    Public Property CuRateDiffPLAcNo() As Long
        Get
            CuRateDiffPLAcNo = mvarCuRateDiffPLAcNo
        End Get
        Set(ByVal Value As Long)
            mvarCuRateDiffPLAcNo = Value
        End Set
    End Property

    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property

    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOpr = Value
        End Set
    End Property

    Public Property Node() As Integer
        Get
            Node = mvarNode
        End Get
        Set(ByVal Value As Integer)
            mvarNode = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        __objData = New dBullionParameters
    End Sub

    ''' <summary>
    ''' A Nothing or empty table leaves the properties as they were instead of throwing.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Null account, operator, node and branch columns become 0, and Descr goes through ToString,
    ''' which turns DBNull into an empty string. BullionType has no null substitution, so a null
    ''' there fails the conversion to Short and is rethrown.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub

            mvarBullionType = dr("BullionType")
            mvarDescr = dr("Descr").ToString
            If dr.IsNull("StockGLAcNo") Then mvarStockGLAcNo = 0 Else mvarStockGLAcNo = dr("StockGLAcNo")
            If dr.IsNull("BuRateDiffPLAcNo") Then mvarBuRateDiffPLAcNo = 0 Else mvarBuRateDiffPLAcNo = dr("BuRateDiffPLAcNo")
            If dr.IsNull("CuRateDiffPLAcNo") Then mvarCuRateDiffPLAcNo = 0 Else mvarCuRateDiffPLAcNo = dr("CuRateDiffPLAcNo")
            mvarEntryTime = Me.GetDateFromDB(dr("EntryTime"))
            If dr.IsNull("Opr") Then mvarOpr = 0 Else mvarOpr = dr("Opr")
            If dr.IsNull("Node") Then mvarNode = 0 Else mvarNode = dr("Node")
            If dr.IsNull("BranchCode") Then mvarBranchCode = 0 Else mvarBranchCode = dr("BranchCode")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every property as held, so zeros substituted for nulls on load are saved as 0, not
    ''' null; EntryTime goes through GetDateForDB, the counterpart of GetDateFromDB.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub
            dr("BullionType") = mvarBullionType
            dr("Descr") = mvarDescr
            dr("StockGLAcNo") = mvarStockGLAcNo
            dr("BuRateDiffPLAcNo") = mvarBuRateDiffPLAcNo
            dr("CuRateDiffPLAcNo") = mvarCuRateDiffPLAcNo
            dr("EntryTime") = Me.GetDateForDB(mvarEntryTime)
            dr("Opr") = mvarOpr
            dr("Node") = mvarNode
            dr("BranchCode") = mvarBranchCode
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' When the data layer returns Nothing or no rows, ErrorStr gets a message from the transaction
    ''' resources and False is returned; rsMain still takes that result, so the previous table is
    ''' replaced either way.
    ''' </summary>
    Public Function GetRecord(ByVal pBullionType As Short) As Boolean
        GetRecord = False
        Try
            rsMain = Me.objData.GetRecord(pBullionType)

            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                Me.ErrorStr = Me.GetBusinessMessage(BusinessResource.TransResource, "Trn0551")

                Exit Function
            End If

            Call Me.FillProperties()

            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns what the data layer's save reports and, unlike the bulletin-board class, does not
    ''' reload the properties afterwards.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If

            ' GetRecord(0) replaces rsMain with the data layer's table for type 0, giving the
            ' appended row that table's columns; if type 0 has no row, ErrorStr is set as a side
            ' effect while the insert carries on.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                Call Me.GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow())
            Else
                ' Relies on rsMain from an earlier GetRecord, because RecordChanges reads row 0 as
                ' the stored values.
                Call Me.RecordChanges()
            End If

            Call Me.FillRs()

            InsertUpdateRecord = Me.objData.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Adds one bChangeHistory entry for each compared field whose value in row 0 differs from its
    ''' property. All entries from one call share a batch number from bRunningNumbers and the
    ''' working date from FetchWorkingDate, and each carries the bullion type, operator and node. A
    ''' batch number is taken even when nothing differs.
    ''' </summary>
    Private Sub RecordChanges()
        Dim ChangesMade As Boolean

        Try
            Dim dCurrentDate As Object = Me.FetchWorkingDate(9999)
            Dim loopA As Integer

            With New bRunningNumbers
                loopA = .NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            End With

            With rsMain
                Dim DescrOld As String = .Rows(0).Item("Descr").ToString
                ' Nulls are read as 0, as FillProperties does, so a null column against a property
                ' of 0 is no change; a null StockGLAcNo against a property of 4500 gives an entry
                ' with old 0 and new 4500.
                Dim StockGLAcNoOld As Long
                If .Rows(0).IsNull("StockGLAcNo") Then StockGLAcNoOld = 0 Else StockGLAcNoOld = .Rows(0).Item("StockGLAcNo")
                Dim BuRateDiffPLAcNoOld As Long
                If .Rows(0).IsNull("BuRateDiffPLAcNo") Then BuRateDiffPLAcNoOld = 0 Else BuRateDiffPLAcNoOld = .Rows(0).Item("BuRateDiffPLAcNo")
                Dim CuRateDiffPLAcNoOld As Long
                If .Rows(0).IsNull("CuRateDiffPLAcNo") Then CuRateDiffPLAcNoOld = 0 Else CuRateDiffPLAcNoOld = .Rows(0).Item("CuRateDiffPLAcNo")
                Dim EntryTimeOld As Object = .Rows(0).Item("EntryTime")
                Dim OprOld As Integer
                If .Rows(0).IsNull("Opr") Then OprOld = 0 Else OprOld = .Rows(0).Item("Opr")
                Dim BranchCodeOld As Integer
                If .Rows(0).IsNull("BranchCode") Then BranchCodeOld = 0 Else BranchCodeOld = .Rows(0).Item("BranchCode")

                ' Each block compares one field and passes its old and new values with labelled
                ' text; a field gets history only if it has a block here.
                With New bChangeHistory
                    If DescrOld <> Me.Descr Then
                        ChangesMade = True

                        ' CShort(Me.Node) is evaluated before AddChanges, so a Node outside the
                        ' Short range throws OverflowException at the first changed field and no
                        ' entry from this call is added.
                        .AddChanges(9999, loopA, "BullionParameters", "Descr", DescrOld, "Old Description: " & DescrOld, Me.Descr, "New Description: " & Me.Descr, 0.0#, 0, dCurrentDate, Me.Opr, 0, 0, CShort(Me.Node), System.DBNull.Value, Me.mvarBullionType, 0.0#, 0, Nothing)
                    End If

                    If StockGLAcNoOld <> Me.StockGLAcNo Then
                        ChangesMade = True

                        .AddChanges(9999, loopA, "BullionParameters", "StockGLAcNo", StockGLAcNoOld, "Old StockGLAcNo: " & StockGLAcNoOld, Me.StockGLAcNo, "New StockGLAcNo: " & Me.StockGLAcNo, 0.0#, 0, dCurrentDate, Me.Opr, 0, 0, CShort(Me.Node), System.DBNull.Value, Me.mvarBullionType, 0.0#, 0, Nothing)
                    End If

                    If BuRateDiffPLAcNoOld <> Me.BuRateDiffPLAcNo Then
                        ChangesMade = True

                        .AddChanges(9999, loopA, "BullionParameters", "BuRateDiffPLAcNo", BuRateDiffPLAcNoOld, "Old BuRateDiffPLAcNo: " & BuRateDiffPLAcNoOld, Me.BuRateDiffPLAcNo, "New BuRateDiffPLAcNo: " & Me.BuRateDiffPLAcNo, 0.0#, 0, dCurrentDate, Me.Opr, 0, 0, CShort(Me.Node), System.DBNull.Value, Me.mvarBullionType, 0.0#, 0, Nothing)
                    End If

                    If CuRateDiffPLAcNoOld <> Me.CuRateDiffPLAcNo Then
                        ChangesMade = True

                        .AddChanges(9999, loopA, "BullionParameters", "CuRateDiffPLAcNo", CuRateDiffPLAcNoOld, "Old CuRateDiffPLAcNo: " & CuRateDiffPLAcNoOld, Me.CuRateDiffPLAcNo, "New CuRateDiffPLAcNo: " & Me.CuRateDiffPLAcNo, 0.0#, 0, dCurrentDate, Me.Opr, 0, 0, CShort(Me.Node), System.DBNull.Value, Me.mvarBullionType, 0.0#, 0, Nothing)
                    End If

                    ' EntryTime is compared as text after concatenation with an empty string, so
                    ' the stored value and the property count as unchanged when their text forms
                    ' agree.
                    If (EntryTimeOld & "").ToString <> (EntryTime & "").ToString Then
                        ChangesMade = True

                        .AddChanges(9999, loopA, "BullionParameters", "EntryTime", (EntryTimeOld & "").ToString, "Old EntryTime: " & (EntryTimeOld & "").ToString, (Me.EntryTime & "").ToString, "New EntryTime: " & (Me.EntryTime & "").ToString, 0.0#, 0, dCurrentDate, Me.Opr, 0, 0, CShort(Me.Node), System.DBNull.Value, Me.mvarBullionType, 0.0#, 0, Nothing)
                    End If

                    If OprOld <> Me.Opr Then
                        ChangesMade = True

                        .AddChanges(9999, loopA, "BullionParameters", "Opr", OprOld, "Old Opr: " & OprOld, Me.Opr, "New Opr: " & Me.Opr, 0.0#, 0, dCurrentDate, Me.Opr, 0, 0, CShort(Me.Node), System.DBNull.Value, Me.mvarBullionType, 0.0#, 0, Nothing)
                    End If

                    If BranchCodeOld <> Me.BranchCode Then
                        ChangesMade = True

                        .AddChanges(9999, loopA, "BullionParameters", "BranchCode", BranchCodeOld, "Old BranchCode: " & BranchCodeOld, Me.BranchCode, "New BranchCode: " & Me.BranchCode, 0.0#, 0, dCurrentDate, Me.Opr, 0, 0, CShort(Me.Node), System.DBNull.Value, Me.mvarBullionType, 0.0#, 0, Nothing)
                    End If
                End With
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

End Class
