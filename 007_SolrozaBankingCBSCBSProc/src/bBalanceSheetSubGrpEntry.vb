' Loads, edits and saves a single balance-sheet sub-group record, keeping typed properties in step
' with row 0 of the DataTable in rsMain. GetRecord and GetRecordByAuto load rsMain and copy row 0
' into the properties. GetRecordByAuto also reads the parent group's head entry to learn the
' balance-sheet type. InsertUpdateRecord copies the properties back into row 0 and passes the
' table to the data layer. The list, range, next-code and index methods forward their arguments to
' the data layer without keeping any state.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass


''' <summary>
''' Business object for one balance-sheet sub-group. Values move between the properties and row 0 of
''' rsMain, and the data layer saves them. Every failure is wrapped by LANVOVEXError with the method and
''' module name and then rethrown.
''' </summary>
Public Class bBalanceSheetSubGrpEntry
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name handed to LANVOVEXError with each method name, so a rethrown error shows which
    ''' class failed.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBalanceSheetSubGrpEntry"

#Region "Private variable"

    Private mvarAuto As Long
    Private mvarGroupID As Long
    Private mvarSubGroupCode As Long
    Private mvarDescr As String
    Private mvarIndexID As Long
    Private mVarScheduleNo As String
    Private mvarBalanceSheetType As Long
    Private mvarCashFlow As Short
    Private mvarNoteGroup As Short

    ''' <summary>
    ''' Table from the last load or save. Only Rows(0) is ever read or written, and it persists
    ''' between calls until the next load replaces it.
    ''' </summary>
    Private rsMain As DataTable
#End Region

#Region "Public Property"
    Public Property Auto() As Long
        Get
            Return CType(mvarAuto, Long)
        End Get
        Set(ByVal Value As Long)
            mvarAuto = Value
        End Set
    End Property


    Public Property GroupID() As Long
        Get
            Return CType(mvarGroupID, Long)
        End Get
        Set(ByVal Value As Long)
            mvarGroupID = Value
        End Set
    End Property


    Public Property SubGroupCode() As Long
        Get
            Return CType(mvarSubGroupCode, Long)
        End Get
        Set(ByVal Value As Long)
            mvarSubGroupCode = Value
        End Set
    End Property


    Public Property Descr() As String
        Get
            Return CType(mvarDescr, String)
        End Get
        Set(ByVal Value As String)
            mvarDescr = Value
        End Set
    End Property


    Public Property IndexID() As Long
        Get
            Return CType(mvarIndexID, Long)
        End Get
        Set(ByVal Value As Long)
            mvarIndexID = Value
        End Set
    End Property


    ''' <summary>
    ''' Read-only, and set only by GetRecordByAuto from the parent head entry. GetRecord leaves it
    ''' at 0 or at an earlier value, and FillRs never writes it to the row.
    ''' </summary>
    Public ReadOnly Property BalanceSheetType() As Long
        Get
            Return CType(mvarBalanceSheetType, Long)
        End Get
    End Property

    Public Property ScheduleNo() As String
        Get
            Return CType(mVarScheduleNo, String)
        End Get
        Set(ByVal Value As String)
            mVarScheduleNo = Value
        End Set
    End Property

    Public Property CashFlow() As Short
        Get
            Return CType(mvarCashFlow, Short)
        End Get
        Set(ByVal Value As Short)
            mvarCashFlow = Value
        End Set
    End Property

    Public Property NoteGroup() As Short
        Get
            Return CType(mvarNoteGroup, Short)
        End Get
        Set(ByVal Value As Short)
            mvarNoteGroup = Value
        End Set
    End Property

#End Region

#Region "Property Fill Functions"
    ''' <summary>
    ''' Maps each DBNull to 0, or to an empty string for Descr and ScheduleNo. Row 0 must exist;
    ''' with an empty rsMain, the Rows(0) access raises and the error is rethrown wrapped.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Me.Auto = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))

                Me.GroupID = IIf(IsDBNull(.Rows(0)("GroupID")), 0, .Rows(0)("GroupID"))

                Me.SubGroupCode = IIf(IsDBNull(.Rows(0)("SubGroupCode")), 0, .Rows(0)("SubGroupCode"))

                Me.Descr = IIf(IsDBNull(.Rows(0)("Descr")), "", .Rows(0)("Descr"))

                Me.IndexID = IIf(IsDBNull(.Rows(0)("IndexID")), 0, .Rows(0)("IndexID"))

                Me.ScheduleNo = IIf(IsDBNull(.Rows(0)("ScheduleNo")), "", .Rows(0)("ScheduleNo"))

                Me.CashFlow = IIf(IsDBNull(.Rows(0)("CashFlow")), 0, .Rows(0)("CashFlow"))

                Me.NoteGroup = IIf(IsDBNull(.Rows(0)("NoteGroup")), 0, .Rows(0)("NoteGroup"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Zero codes and empty strings become DBNull. CashFlow and NoteGroup are written as they
    ''' stand, so a 0 there is saved as 0, not null; a null loaded into them still reads back as 0.
    ''' Auto is not written.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("GroupID") = IIf(Me.GroupID = 0, DBNull.Value, Me.GroupID)

                .Rows(0)("SubGroupCode") = IIf(Me.SubGroupCode = 0, DBNull.Value, Me.SubGroupCode)

                .Rows(0)("Descr") = IIf(Me.Descr = "", DBNull.Value, Me.Descr)

                .Rows(0)("IndexID") = IIf(Me.IndexID = 0, DBNull.Value, Me.IndexID)

                .Rows(0)("ScheduleNo") = IIf(Me.ScheduleNo = "", DBNull.Value, Me.ScheduleNo)

                .Rows(0)("CashFlow") = Me.CashFlow

                .Rows(0)("NoteGroup") = Me.NoteGroup

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
#End Region
#Region "DB Fill Function"
    ''' <summary>
    ''' Looks up by group and sub-group code and returns True only when a row was found and the
    ''' properties were filled. BalanceSheetType is not refreshed here.
    ''' </summary>
    Public Function GetRecord(ByVal pGroupId As Long, ByVal pSubGroupCode As Long, Optional ByVal sQuery As Object = Nothing) As Boolean
        Dim ds As dBalanceSheetSubGrpEntry
        Try
            ds = New dBalanceSheetSubGrpEntry
            rsMain = ds.GetRecord(pGroupId, pSubGroupCode, "")
            ' A zero row count falls through to the default False. In that case the properties
            ' keep their previous values and rsMain keeps the empty table.
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads by Auto and then fetches the head entry for the loaded GroupID, which is the only
    ''' place BalanceSheetType gets its value.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAuto As Long, Optional ByVal sQuery As Object = Nothing) As Boolean
        Dim ds As dBalanceSheetSubGrpEntry
        Dim odData As bBalanceSheetHeadEntry
        Try
            ds = New dBalanceSheetSubGrpEntry
            rsMain = ds.GetRecordByAuto(pAuto, "")
            If rsMain.Rows.Count Then
                FillProperties()
                odData = New bBalanceSheetHeadEntry
                ' If the head entry is not found, BalanceSheetType keeps whatever value it had,
                ' and the method still returns True because the sub-group row itself was loaded.
                If odData.GetRecord(Me.GroupID, Nothing) Then
                    Me.mvarBalanceSheetType = odData.BalanceSheetType
                End If

                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        Finally
            ds = Nothing
            odData = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim bStatus As Boolean
        Dim ds As dBalanceSheetSubGrpEntry
        Try
            ds = New dBalanceSheetSubGrpEntry
            ' Without an earlier load, the table is fetched with the current GroupID and
            ' SubGroupCode. This supplies the columns and, for an update, the existing row that
            ' FillRs will overwrite.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                rsMain = ds.GetRecord(Me.GroupID, Me.SubGroupCode, "")
            End If
            ' In update mode no row is added, so rsMain must already hold one. On an empty table
            ' FillRs raises and the error comes back through LANVOVEXError.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                Dim NewRow As DataRow
                ' FillRs writes row 0, so this new row is placed first and any loaded row
                ' is left as it was.
                NewRow = rsMain.NewRow
                rsMain.Rows.InsertAt(NewRow, 0)
            End If
            FillRs()
            ' The data layer receives the whole table, and its status is returned unchanged.
            bStatus = ds.InsertUpdateRecord(rsMain)
            ds = Nothing
            If bStatus = True Then
            End If
            Return bStatus
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the caller's table directly to the data layer. rsMain and the properties are neither
    ''' read nor changed.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bStatus As Boolean
        Dim ds As dBalanceSheetSubGrpEntry
        Try
            ds = New dBalanceSheetSubGrpEntry
            bStatus = ds.InsertUpdateRecord(dt)
            ds = Nothing
            If bStatus = True Then
            End If
            Return bStatus
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    Public Function GetList(ByVal pGroupId As Long) As DataTable
        Dim ds As dBalanceSheetSubGrpEntry
        Try
            ds = New dBalanceSheetSubGrpEntry
            Return ds.GetList(pGroupId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The two balance-sheet type bounds default to 0 when they are left out. Failures are wrapped
    ''' under the method name GetList, not GetListFromTo.
    ''' </summary>
    Public Function GetListFromTo(ByVal sPGroupId As Long, ByVal ePGroupId As Long, Optional ByVal bytBalancesheetTypeFrom As Byte = 0, Optional ByVal bytBalancesheetTypeTo As Byte = 0) As DataTable
        Dim ds As dBalanceSheetSubGrpEntry
        Try
            ds = New dBalanceSheetSubGrpEntry
            Return ds.GetListFromTo(sPGroupId, ePGroupId, bytBalancesheetTypeFrom, bytBalancesheetTypeTo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function


    ''' <summary>
    ''' The next code is only returned to the caller. SubGroupCode is not set from it.
    ''' </summary>
    Public Function GetNextCode(ByVal pGroupId As Long) As Long
        Dim ds As dBalanceSheetSubGrpEntry
        Try
            ds = New dBalanceSheetSubGrpEntry
            Return ds.GetNextCode(pGroupId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextCode", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Result of the data-layer call is returned through the function name. The ds = Nothing after
    ''' it is repeated in Finally, so clearing it happens either way.
    ''' </summary>
    Public Function RemoveAllIndex(ByVal pSubgroupCode As Long) As Boolean
        Dim ds As dBalanceSheetSubGrpEntry
        Try
            ds = New dBalanceSheetSubGrpEntry
            RemoveAllIndex = ds.RemoveAllIndex(pSubgroupCode)
            ds = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveAllIndex", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function
#End Region

End Class
