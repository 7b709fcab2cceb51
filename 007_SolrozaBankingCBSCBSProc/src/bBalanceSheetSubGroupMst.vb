' Holds one balance-sheet subgroup row as properties and moves it between those properties and the
' data layer dBalanceSheetSubGroupMst. GetRecord or GetRecordByAuto loads the row into the shared
' table rsMain and copies its columns into the properties, and InsertUpdateRecord copies the
' properties back into rsMain and saves it. Loading first matters for updates: rsMain then still
' holds the stored values, so RecordChanges can write one change-history entry per differing
' column before the row is overwritten. Inserts log the new Auto instead. The public Corrected
' fields supply the branch, operator and node stamped on those history entries.
Option Strict Off
Option Explicit On

Public Class bBalanceSheetSubGroupMst
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBalanceSheetSubGroupMst"

#Region " Class Properties"

    Private mvarAuto As Long 'local copy
    Private mvarGroupID As Long 'local copy
    Private mvarSubGroupCode As Long 'local copy
    Private mvarDescr As String 'local copy
    Private mvarIndexID As Long 'local copy
    Private mvarCompressed As Short 'local copy
    ''' <summary>
    ''' Read-only to callers; in this code only GetRecordByAuto fills it, from the parent group
    ''' master.
    ''' </summary>
    Private mvarBalanceSheetType As Long 'local copy

    Public Property Auto() As Long
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Long)
            mvarAuto = Value
        End Set
    End Property
    Public Property GroupID() As Long
        Get
            GroupID = mvarGroupID
        End Get
        Set(ByVal Value As Long)
            mvarGroupID = Value
        End Set
    End Property
    Public Property SubGroupCode() As Long
        Get
            SubGroupCode = mvarSubGroupCode
        End Get
        Set(ByVal Value As Long)
            mvarSubGroupCode = Value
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
    Public Property IndexID() As Long
        Get
            IndexID = mvarIndexID
        End Get
        Set(ByVal Value As Long)
            mvarIndexID = Value
        End Set
    End Property
    Public ReadOnly Property BalanceSheetType() As Long
        Get
            BalanceSheetType = mvarBalanceSheetType
        End Get
    End Property
    Public Property Compressed() As Short
        Get
            Compressed = mvarCompressed
        End Get
        Set(ByVal Value As Short)
            mvarCompressed = Value
        End Set
    End Property

#End Region
#Region " Local Variables"

    ''' <summary>
    ''' Batch number shared by every change-history entry written in one RecordChanges call.
    ''' </summary>
    Dim iBatchID As Integer
    ''' <summary>
    ''' RecordChanges only ever sets this to True, when any column differs.
    ''' </summary>
    Dim bDataChanged As Boolean
    ''' <summary>
    ''' Caller-supplied operator, node and branch that are stamped on change history. A branch of 0
    ''' is replaced by 9999 before use.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer
    ''' <summary>
    ''' Current row table: the Get methods fill it, InsertUpdateRecord reuses it, and RecordChanges
    ''' compares against it.
    ''' </summary>
    Dim rsMain As DataTable

#End Region
    ''' <summary>
    ''' Copies row 0 into the properties, mapping DBNull to 0 or an empty string, and needs at least
    ''' one row in rsMain. BalanceSheetType is not part of the row, so it is left as is.
    ''' </summary>
    Private Sub FillProperties()
        Try

            With rsMain
                Auto = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                GroupID = IIf(IsDBNull(.Rows(0)("GroupID")), 0, .Rows(0)("GroupID"))
                SubGroupCode = IIf(IsDBNull(.Rows(0)("SubGroupCode")), 0, .Rows(0)("SubGroupCode"))
                Descr = IIf(IsDBNull(.Rows(0)("Descr")), "", .Rows(0)("Descr"))
                IndexID = IIf(IsDBNull(.Rows(0)("IndexID")), 0, .Rows(0)("IndexID"))
                Compressed = IIf(IsDBNull(.Rows(0)("Compressed")), 0, .Rows(0)("Compressed"))
            End With

        Catch excep As Exception
            Throw LANVOVEXError(excep, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses FillProperties: 0 and the empty string are written as DBNull, so a property of 0 is
    ''' saved as NULL. Auto is not written, and after saving FillProperties reads it back from the
    ''' row.
    ''' </summary>
    Private Sub FillRs()
        Try

            With rsMain
                .Rows(0)("GroupID") = IIf(GroupID = 0, System.DBNull.Value, GroupID)
                .Rows(0)("SubGroupCode") = IIf(SubGroupCode = 0, System.DBNull.Value, SubGroupCode)
                .Rows(0)("Descr") = IIf(Descr = "", System.DBNull.Value, Descr)
                .Rows(0)("IndexID") = IIf(IndexID = 0, System.DBNull.Value, IndexID)
                .Rows(0)("Compressed") = IIf(Compressed = 0, System.DBNull.Value, Compressed)
            End With
        Catch excep As Exception
            Throw LANVOVEXError(excep, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when no row matches. rsMain is still replaced by the empty result, and the
    ''' properties keep their previous values.
    ''' </summary>
    Public Function GetRecord(ByVal pGroupID As Long, ByVal pSubGroupCode As Long, Optional ByVal sQuery As Object = Nothing) As Boolean
        Dim obj As Solroza.Banking.CBS.CBSData.dBalanceSheetSubGroupMst
        Try

            obj = New Solroza.Banking.CBS.CBSData.dBalanceSheetSubGroupMst
            rsMain = obj.GetRecord(pGroupID, pSubGroupCode, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetRecord", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Also looks up the parent group to fill BalanceSheetType. If the group is not found, that
    ''' value keeps what it held before and the method still returns True.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAuto As Long, Optional ByVal sQuery As Object = Nothing) As Boolean
        Dim obj As Solroza.Banking.CBS.CBSData.dBalanceSheetSubGroupMst
        Dim objGrpMst As bBalanceSheetGroupMst
        Try

            obj = New Solroza.Banking.CBS.CBSData.dBalanceSheetSubGroupMst
            rsMain = obj.GetRecordByAuto(pAuto, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                objGrpMst = New bBalanceSheetGroupMst
                If objGrpMst.GetRecord(GroupID, Nothing) Then
                    mvarBalanceSheetType = objGrpMst.BalanceSheetType
                End If
                Return True
            End If
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetRecordByAuto", gModuleName)
        Finally
            obj = Nothing
            objGrpMst = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim obj As Solroza.Banking.CBS.CBSData.dBalanceSheetSubGroupMst
        Try
            Dim DR As DataRow
            obj = New Solroza.Banking.CBS.CBSData.dBalanceSheetSubGroupMst
            ' With no table loaded, the stored row is fetched first. The properties keep the
            ' values the caller set.
            If rsMain Is Nothing Then
                rsMain = obj.GetRecord(GroupID, SubGroupCode, "")
            End If
            If UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Insert discards any loaded rows and saves a single blank row filled from the
                ' properties.
                rsMain.Rows.Clear()
                DR = rsMain.NewRow
                rsMain.Rows.Add(DR)
            End If

            ' RecordChanges must run before FillRs. It compares the stored values in rsMain with
            ' the properties, and after FillRs they would match, so no change would be logged.
            If UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Update Then RecordChanges()

            FillRs()

            InsertUpdateRecord = obj.InsertUpdateRecord(rsMain)
            ' Refreshes the properties from the row as saved, including Auto, which the insert
            ' history entry below then uses.
            FillProperties()
            If UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                ' The insert history entry uses the new Auto as both the value and the record key.
                If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
                ADDChangeHistory(CorrectedBranchCode, "BalancesheetSubGroupMst", "Auto", Auto, "New Auto " & Auto, Auto, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, Auto, 0, Nothing, Nothing, 0)
            End If
            obj = Nothing
            If InsertUpdateRecord Then
            End If
        Catch excep As Exception
            Throw LANVOVEXError(excep, "InsertUpdateRecord", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves a caller-built table directly; no properties are read and no change history is
    ''' written.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim obj As Solroza.Banking.CBS.CBSData.dBalanceSheetSubGroupMst
        Try

            obj = New Solroza.Banking.CBS.CBSData.dBalanceSheetSubGroupMst
            InsertUpdateRecord = obj.InsertUpdateRecord(dt)
            obj = Nothing
            If InsertUpdateRecord Then
            End If
        Catch excep As Exception
            Throw LANVOVEXError(excep, "InsertUpdateRecord", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    Public Function GetList(ByVal pGroupId As Long) As DataTable
        Dim obj As Solroza.Banking.CBS.CBSData.dBalanceSheetSubGroupMst
        Try
            obj = New Solroza.Banking.CBS.CBSData.dBalanceSheetSubGroupMst
            GetList = obj.GetList(pGroupId)
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetList", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    Public Function GetNextCode(ByVal pGroupId As Long) As Long
        Dim obj As Solroza.Banking.CBS.CBSData.dBalanceSheetSubGroupMst
        Try
            obj = New Solroza.Banking.CBS.CBSData.dBalanceSheetSubGroupMst
            GetNextCode = obj.GetNextCode(pGroupId)
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetNextCode", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    Public Function RemoveAllIndex(ByVal pSubgroupCode As Long) As Boolean
        Dim obj As Solroza.Banking.CBS.CBSData.dBalanceSheetSubGroupMst
        Try
            obj = New Solroza.Banking.CBS.CBSData.dBalanceSheetSubGroupMst
            RemoveAllIndex = obj.RemoveAllIndex(pSubgroupCode)
            obj = Nothing
        Catch excep As Exception
            Throw LANVOVEXError(excep, "RemoveAllIndex", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    Public Sub RecordChanges(Optional ByVal rsTmp As DataTable = Nothing)
        Dim objChangeHist As bChangeHistory
        Dim dr As DataRow
        Try
            Dim WorkingDate
            ' Branch 0 defaults to 9999, and the working date for that branch dates every entry in
            ' this batch.
            If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
            WorkingDate = FetchWorkingDate(CorrectedBranchCode)
            ' One batch number is taken per call, so all column changes from this comparison are
            ' grouped together.
            iBatchID = New bRunningNumbers().NextNumber(Solroza.Banking.CBS.Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            ' A passed table replaces rsMain, and the replacement also holds for later calls.
            If Not rsTmp Is Nothing Then rsMain = rsTmp

            ' Each row is compared with the current properties, and each differing column gives
            ' one history entry carrying the old value, then the new one.
            For Each dr In rsMain.Rows
                objChangeHist = New bChangeHistory
                If GetIntegerValue(dr("Auto")) <> Auto Then
                    bDataChanged = True
                    objChangeHist.AddChanges(CorrectedBranchCode, iBatchID, "BalancesheetSubGroupMst", "Auto", GetIntegerValue(dr("Auto")), "Old Auto : " & GetIntegerValue(dr("Auto")), Auto, "New Auto: " & Auto, Auto, 0, WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If
                If GetIntegerValue(dr("GroupID")) <> GroupID Then
                    bDataChanged = True
                    objChangeHist.AddChanges(CorrectedBranchCode, iBatchID, "BalancesheetSubGroupMst", "GroupID", GetIntegerValue(dr("GroupID")), "Old GroupID : " & GetIntegerValue(dr("GroupID")), GroupID, "New GroupID: " & GroupID, Auto, 0, WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If
                If GetIntegerValue(dr("SubGroupCode")) <> SubGroupCode Then
                    bDataChanged = True
                    objChangeHist.AddChanges(CorrectedBranchCode, iBatchID, "BalancesheetSubGroupMst", "SubGroupCode", GetIntegerValue(dr("SubGroupCode")), "Old SubGroupCode : " & GetIntegerValue(dr("SubGroupCode")), SubGroupCode, "New SubGroupCode: " & SubGroupCode, Auto, 0, WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If
                ' Text is trimmed on both sides, and Descr & "" treats Nothing as empty, so a
                ' stored " Cash " against a property of "Cash" logs nothing.
                If dr("Descr").ToString.Trim <> (Descr & "").Trim Then
                    bDataChanged = True
                    objChangeHist.AddChanges(CorrectedBranchCode, iBatchID, "BalancesheetSubGroupMst", "Descr", dr("Descr").ToString.Trim, "Old Descr : " & dr("Descr").ToString.Trim, (Descr & "").Trim, "New Descr: " & (Descr & "").Trim, Auto, 0, WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If
                If GetIntegerValue(dr("IndexID")) <> IndexID Then
                    bDataChanged = True
                    objChangeHist.AddChanges(CorrectedBranchCode, iBatchID, "BalancesheetSubGroupMst", "IndexID", GetIntegerValue(dr("IndexID")), "Old IndexID : " & GetIntegerValue(dr("IndexID")), IndexID, "New IndexID: " & IndexID, Auto, 0, WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If
                ' Compressed is compared as a Short to match its property type.
                If GetShortValue(dr("Compressed")) <> Compressed Then
                    bDataChanged = True
                    objChangeHist.AddChanges(CorrectedBranchCode, iBatchID, "BalancesheetSubGroupMst", "Compressed", GetShortValue(dr("Compressed")), "Old Compressed : " & GetShortValue(dr("Compressed")), Compressed, "New Compressed: " & Compressed, Auto, 0, WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, System.DBNull.Value, Auto, 0, Nothing, Nothing)
                End If
            Next
        Catch excep As Exception
            Throw LANVOVEXError(excep, "RecordChanges", gModuleName)
        End Try
    End Sub
End Class
