' Keeps one VAT pattern record in memory, moving it between a DataTable row and typed properties
' and saving it through the dVATPattern data class. A load (GetRecord or GetValidRecForPatNoDate)
' puts the row in rsMain and copies it into the properties with FillProperties. InsertUpdateRecord
' copies the properties back with FillRs, saves the row, then reloads the properties from the
' saved row. On update, RecordChanges first compares the still-unchanged row with the properties
' and hands each difference to a change-history object, under one batch number per instance.
' UpdateDateAndRateChange ends the current period of a pattern on the day before a new effective
' date and inserts a new row from the properties.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bVATPattern
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bVATPattern"
#Region "EndDate of the Business Date Validation Constant"
    Const CONSTCRENDDATE As String = "31-Dec-2025"
#End Region

    Private mvarAuto As Integer
    Private mvarPatternNo As String
    ''' <summary>
    ''' Held as Object so it can carry either a date or DBNull.Value, which FillProperties stores
    ''' for a NULL column and FillRs passes to GetDateForDB; EffectiveTo below works the same way.
    ''' </summary>
    Private mvarEffectiveFrom As Object
    Private mvarEffectiveTo As Object
    Private mvarPatternDesc As String
    Private mvarLimit As Decimal
    Private mvarRate As Single
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarStatus As Short
    Private mvarIsAuthorised As Short
    Private mvarEntryNode As Integer
    Private mvarAuthoriseNode As Integer

    Private mtmplimit As Decimal


    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Public Property TempLimit() As Decimal
        Get
            TempLimit = mtmplimit
        End Get
        Set(ByVal Value As Decimal)
            mtmplimit = Value
        End Set
    End Property
    Public Property PatternNo() As String
        Get
            PatternNo = mvarPatternNo
        End Get
        Set(ByVal Value As String)
            mvarPatternNo = Value
        End Set
    End Property
    Public Property EffectiveFrom() As Object
        Get
            EffectiveFrom = mvarEffectiveFrom
        End Get
        Set(ByVal Value As Object)
            mvarEffectiveFrom = Value
        End Set
    End Property
    Public Property EffectiveTo() As Object
        Get
            EffectiveTo = mvarEffectiveTo
        End Get
        Set(ByVal Value As Object)
            mvarEffectiveTo = Value
        End Set
    End Property
    Public Property PatternDesc() As String
        Get
            PatternDesc = mvarPatternDesc
        End Get
        Set(ByVal Value As String)
            mvarPatternDesc = Value
        End Set
    End Property
    Public Property Limit() As Decimal
        Get
            Limit = mvarLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarLimit = Value
        End Set
    End Property
    Public Property RateID() As Single
        Get
            RateID = mvarRate
        End Get
        Set(ByVal Value As Single)
            mvarRate = Value
        End Set
    End Property
    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Public Property IsAuthorised() As Short
        Get
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarIsAuthorised = Value
        End Set
    End Property
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property AuthoriseNode() As Integer
        Get
            AuthoriseNode = mvarAuthoriseNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoriseNode = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds the single row this instance works on. FillProperties, FillRs, RecordChanges and
    ''' UpdateDateAndRateChange all read or write Rows(0), so a row must be loaded before any of
    ''' them runs.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Change-history batch number, fetched from the running-number sequence the first time a
    ''' change is recorded and then reused, so all changes logged by one instance share a batch.
    ''' </summary>
    Private iBatchID As Integer
    ''' <summary>
    ''' Set to True whenever a difference is passed to the history object.
    ''' </summary>
    Private bDataChanged As Boolean

    ''' <summary>
    ''' Called after each load and again after each save, so the properties show the row as the data
    ''' layer left it, including a new Auto value.
    ''' </summary>
    Private Sub FillProperties()
        Try
            ' Reads only the first row and needs at least one; with none, the error is wrapped by
            ' LANVOVEXError. NULL columns become 0 or "", and the dates stay DBNull.Value.
            With rsMain
                AutoID = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                PatternNo = IIf(IsDBNull(.Rows(0).Item("PatternNo")), "", .Rows(0).Item("PatternNo"))
                EffectiveFrom = IIf(IsDBNull(.Rows(0).Item("EffectiveFrom")), DBNull.Value, .Rows(0).Item("EffectiveFrom"))
                EffectiveTo = IIf(IsDBNull(.Rows(0).Item("EffectiveTo")), DBNull.Value, .Rows(0).Item("EffectiveTo"))
                PatternDesc = IIf(IsDBNull(.Rows(0).Item("PatternDesc")), "", .Rows(0).Item("PatternDesc"))
                Limit = IIf(IsDBNull(.Rows(0).Item("Limit")), 0, .Rows(0).Item("Limit"))
                RateID = IIf(IsDBNull(.Rows(0).Item("Rate")), 0, .Rows(0).Item("Rate"))
                OperatorID = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                IsAuthorised = IIf(IsDBNull(.Rows(0).Item("IsAuthorised")), 0, .Rows(0).Item("IsAuthorised"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                AuthoriseNode = IIf(IsDBNull(.Rows(0).Item("AuthoriseNode")), 0, .Rows(0).Item("AuthoriseNode"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Inverse of FillProperties for every column except Auto, which is left to the data layer: an
    ''' empty string or a zero becomes NULL, so the round trip maps NULL to 0 or "" and back again.
    ''' </summary>
    Private Sub FillRs()
        Try


            With rsMain
                .Rows(0).Item("PatternNo") = IIf(PatternNo = "", DBNull.Value, PatternNo)
                .Rows(0).Item("EffectiveFrom") = GetDateForDB(EffectiveFrom)
                .Rows(0).Item("EffectiveTo") = GetDateForDB(EffectiveTo)
                .Rows(0).Item("PatternDesc") = IIf(PatternDesc = "", DBNull.Value, PatternDesc)
                ' For example, Limit = 0 is stored as NULL and FillProperties turns it back into
                ' 0, while a value such as 500 is stored as is.
                .Rows(0).Item("Limit") = IIf(Limit = 0, DBNull.Value, Limit)
                .Rows(0).Item("Rate") = IIf(RateID = 0, DBNull.Value, RateID)
                .Rows(0).Item("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
                .Rows(0).Item("IsAuthorised") = IIf(IsAuthorised = 0, DBNull.Value, IsAuthorised)
                .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Rows(0).Item("AuthoriseNode") = IIf(AuthoriseNode = 0, DBNull.Value, AuthoriseNode)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    Private Sub SaveAll()
        Try
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveAll", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the row with this Auto key into rsMain and the properties. When no row comes back it
    ''' returns False and leaves the properties unchanged, though rsMain is still replaced by the
    ''' empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pintAuto As Short) As Boolean
        Try
            ' Each public method works through its own new dVATPattern object, and only rsMain
            ' carries data from one call to the next.
            With New dVATPattern
                rsMain = .GetRecord(pintAuto, Nothing)
                ' A non-zero row count converts to True; only the first row is used.
                If rsMain.Rows.Count Then
                    FillProperties()
                    GetRecord = True
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Insert builds a fresh row from the properties. Any other mode needs a row already loaded
    ''' into rsMain on this instance, because RecordChanges and FillRs both work on Rows(0) of that
    ''' table.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            With New dVATPattern
                If UpdateMode = DataUpdateEnum.Insert Then
                    rsMain = New DataTable
                    ' Replaces rsMain with the data layer's result for key 0 so the new row gets
                    ' that table's columns. This needs that result to have no rows, otherwise
                    ' FillProperties would overwrite the caller's properties before FillRs copies
                    ' them.
                    GetRecord(0)
                    Dim Row As DataRow = rsMain.NewRow
                    rsMain.Rows.Add(Row)
                Else
                    ' Must run before FillRs: it compares the row's current, old values with the
                    ' properties, and after FillRs the two would already match.
                    Call RecordChanges()
                End If
                FillRs()

                ' The data-layer save result becomes this method's return value; FillProperties
                ' then reads back the saved row so AutoID holds whatever key the data layer left
                ' in the Auto column.
                InsertUpdateRecord = .InsertUpdateRecord(rsMain)
                FillProperties()
                If UpdateMode = DataUpdateEnum.Insert Then

                    ' A branch of 0 is replaced by 9999 and kept in the public field, so later
                    ' history entries on this instance use it too.
                    If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
                    ' An insert logs a single history entry naming the new Auto value instead of
                    ' one entry per column.
                    ADDChangeHistory(CorrectedBranchCode, "VATPattern", "Auto", "" & AutoID & "", "New Auto " & AutoID & "", AutoID, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, AutoID, 0, Nothing, Nothing, 0)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the row for strPatternNo and vEffectiveFrom, records any change to its dates, ends
    ''' that row the day before vNewEffectiveDt and then inserts a new row from the current
    ''' properties. Values for the new row, such as the rate or limit, have to be set on the
    ''' properties before the call.
    ''' </summary>
    Public Function UpdateDateAndRateChange(ByVal strPatternNo As String, ByVal vEffectiveFrom As Object, ByVal vNewEffectiveDt As Object, ByVal vNewEffectiveTo As Object) As Boolean
        Try
            With New dVATPattern
                rsMain = .GetRecordByConditional(strPatternNo, vEffectiveFrom)
                ' With no matching row nothing is saved or logged, yet the function still returns
                ' True.
                If rsMain.Rows.Count > 0 Then
                    ' Same batch and history setup as RecordChanges; the batch number is then
                    ' shared with any later RecordChanges call on this instance.
                    If iBatchID = 0 Then
                        Dim objRun As New bRunningNumbers
                        iBatchID = objRun.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
                    End If
                    If objHist Is Nothing Then
                        objHist = New bChangeHistory  'In Class Modue to save all changes happen in the current period
                    End If
                    If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999

                    Dim dtBusinessdate As Object
                    ' Working date of the branch, passed with every history entry as its business
                    ' date.
                    dtBusinessdate = FetchWorkingDate(CorrectedBranchCode)
                    ' The row's dates before any change, with NULL kept as DBNull.Value for the
                    ' comparisons below.
                    Dim vOldEffectiveFrom As Object = IIf(IsDBNull(rsMain.Rows(0).Item("EffectiveFrom")), DBNull.Value, rsMain.Rows(0).Item("EffectiveFrom"))
                    Dim vOldEffectiveTo As Object = IIf(IsDBNull(rsMain.Rows(0).Item("EffectiveTo")), DBNull.Value, rsMain.Rows(0).Item("EffectiveTo"))
                    EffectiveFrom = vNewEffectiveDt
                    EffectiveTo = vNewEffectiveTo
                    ' Dates are compared as strings. Appending "" turns DBNull.Value into an empty
                    ' string, so a NULL old date against a set new date counts as a change.
                    If (vOldEffectiveFrom & "") <> (EffectiveFrom & "") Then
                        bDataChanged = True
                        objHist.AddChanges(CorrectedBranchCode, iBatchID, "VATPattern", "EffectiveFrom", vOldEffectiveFrom & "", "Old EffectiveFrom : " & vOldEffectiveFrom & "", EffectiveFrom & "", "New EffectiveFrom : " & EffectiveFrom & "", rsMain.Rows(0).Item("Auto"), 0, dtBusinessdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, rsMain.Rows(0).Item("Auto"), 0, Nothing, Nothing)
                    End If
                    If (vOldEffectiveTo & "") <> (EffectiveTo & "") Then
                        bDataChanged = True
                        objHist.AddChanges(CorrectedBranchCode, iBatchID, "VATPattern", "EffectiveTo", vOldEffectiveTo & "", "Old EffectiveTo : " & vOldEffectiveTo & "", EffectiveTo & "", "New EffectiveTo : " & EffectiveTo & "", rsMain.Rows(0).Item("Auto"), 0, dtBusinessdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, rsMain.Rows(0).Item("Auto"), 0, Nothing, Nothing)
                    End If
                    '** Here we update the old effective toDate;
                    Dim vCheckDate = rsMain.Rows(0).Item("EffectiveTo")
                    ' Ends the old period so the two periods do not overlap: a new start date of
                    ' day N gives the old row an end date of day N-1. When the new date is
                    ' Nothing, the old row's end date is cleared instead.
                    If Not vNewEffectiveDt Is Nothing Then
                        rsMain.Rows(0).Item("EffectiveTo") = DateAdd(DateInterval.Day, -1, vNewEffectiveDt)
                    Else
                        rsMain.Rows(0).Item("EffectiveTo") = DBNull.Value
                    End If

                    Dim bValue As Boolean
                    ' The old row is saved first; the new row is inserted only when that save
                    ' reports success.
                    bValue = .InsertUpdateRecord(rsMain)
                    If bValue Then
                        ' The insert path builds its row from the properties, so PatternNo is set
                        ' here along with the EffectiveFrom and EffectiveTo set above; the
                        ' insert's result does not affect the return value.
                        PatternNo = strPatternNo
                        bValue = InsertUpdateRecord(DataUpdateEnum.Insert)
                    End If
                End If
                UpdateDateAndRateChange = True
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDateAndRateChange", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Hands the working date to the data layer, which decides which patterns count as valid on it.
    ''' </summary>
    Public Function GetValidPatternList(ByVal vrWorkingDate As Object) As DataTable
        Try
            With New dVATPattern
                GetValidPatternList = .GetValidPatternList(vrWorkingDate)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidPatternList", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            With New dVATPattern
                GetList = .GetList()
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    Public Function GetListForPatternNo(ByVal pPatternNo As String) As DataTable
        Try
            With New dVATPattern
                GetListForPatternNo = .GetListForPatternNo(pPatternNo)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPatternNo", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Loads the row for a pattern number and date the same way UpdateDateAndRateChange does, but
    ''' only fills the properties. It returns False for a Nothing or empty table, and leaves rsMain
    ''' set so a following update can compare against the loaded row.
    ''' </summary>
    Public Function GetValidRecForPatNoDate(ByVal pPatternNo As String, ByVal pEffDate As Object) As Boolean
        Try
            With New dVATPattern
                rsMain = .GetRecordByConditional(pPatternNo, pEffDate)
                GetValidRecForPatNoDate = True
                If rsMain Is Nothing Then
                    GetValidRecForPatNoDate = False
                Else
                    If rsMain.Rows.Count = 0 Then GetValidRecForPatNoDate = False
                End If
                If GetValidRecForPatNoDate Then
                    FillProperties()
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidRecForPatNoDate", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Performs no checks and returns True whatever the properties hold.
    ''' </summary>
    Public Function IsValid() As Boolean
        IsValid = True
    End Function
    ''' <summary>
    ''' IsDuplicate and IsExisting both run the same duplicate-mode check, so they give the same
    ''' answer for a pattern number.
    ''' </summary>
    Public Function IsDuplicate(ByVal pPatternNo As String) As Boolean
        Try
            If IsRecordExisting(pPatternNo, EnumExistOrDuplicate.DUPLICATECHECK) Then Return True
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsDuplicate", gModuleName)
        End Try
    End Function
    Public Function IsExisting(ByVal pPatternNo As String) As Boolean
        Try
            If IsRecordExisting(pPatternNo, EnumExistOrDuplicate.DUPLICATECHECK) Then Return True
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsExisting", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' True when GetRsByPatternNo returns at least one row for the pattern number, whatever that
    ''' row's dates; the check-mode argument does not change the query.
    ''' </summary>
    Public Function IsRecordExisting(ByVal pPatternNo As String, ByVal pChkForExistOrDup As EnumExistOrDuplicate) As Boolean
        Try
            With New dVATPattern
                Dim dt As DataTable = .GetRsByPatternNo(pPatternNo)
                If dt.Rows.Count = 0 Then Return False
                Return True
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsRecordExisting", gModuleName)
        End Try
    End Function

    REM History
    Public CorrectedOpr As Integer
    ''' <summary>
    ''' The operator, node and branch fields are supplied by the caller and written into every
    ''' history entry; CorrectedBranchCode falls back to 9999 when it is 0.
    ''' </summary>
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer
    ''' <summary>
    ''' Collects the history entries. It is created on demand and released at the end of
    ''' RecordChanges, so each update starts with a fresh object while the batch number carries
    ''' over.
    ''' </summary>
    Public objHist As bChangeHistory
    Public ErrorStr As String
    ''' <summary>
    ''' Compares Rows(0) of rsMain, which still holds the loaded values, with each property, and
    ''' passes every difference to objHist.AddChanges with the old and new values and the branch's
    ''' working date.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            If iBatchID = 0 Then
                Dim objRun As New bRunningNumbers
                iBatchID = objRun.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            End If
            If objHist Is Nothing Then
                objHist = New bChangeHistory  'In Class Modue to save all changes happen in the current period
            End If
            If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
            Dim dtBusinessdate As Object
            dtBusinessdate = FetchWorkingDate(CorrectedBranchCode)
            With rsMain
                ' Old values use the same NULL to 0 or "" mapping as FillProperties, so a NULL
                ' column against a property of 0 or "" is not reported as a change.
                Dim iOldAuto As Integer = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                Dim sOldPatternNo As String = IIf(IsDBNull(.Rows(0).Item("PatternNo")), "", .Rows(0).Item("PatternNo"))
                Dim vOldEffectiveFrom As Object = IIf(IsDBNull(.Rows(0).Item("EffectiveFrom")), DBNull.Value, .Rows(0).Item("EffectiveFrom"))
                Dim vOldEffectiveTo As Object = IIf(IsDBNull(.Rows(0).Item("EffectiveTo")), DBNull.Value, .Rows(0).Item("EffectiveTo"))
                Dim sOldPatternDesc As String = IIf(IsDBNull(.Rows(0).Item("PatternDesc")), "", .Rows(0).Item("PatternDesc"))
                Dim nOldLimit As Decimal = IIf(IsDBNull(.Rows(0).Item("Limit")), 0, .Rows(0).Item("Limit"))
                Dim sOldRate As Single = IIf(IsDBNull(.Rows(0).Item("Rate")), 0, .Rows(0).Item("Rate"))
                Dim iOldOperator As Integer = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                Dim iSOldupervisor As Integer = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                Dim iOldStatus As Short = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Dim iOldIsAuthorised As Short = IIf(IsDBNull(.Rows(0).Item("IsAuthorised")), 0, .Rows(0).Item("IsAuthorised"))
                Dim iOldEntryNode As Integer = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                Dim iOldAuthoriseNode As Integer = IIf(IsDBNull(.Rows(0).Item("AuthoriseNode")), 0, .Rows(0).Item("AuthoriseNode"))
                ' Auto is the row key, so this entry appears only if AutoID was changed after
                ' loading.
                If iOldAuto <> AutoID Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "VATPattern", "Auto", iOldAuto & "", "Old Auto : " & iOldAuto & "", AutoID & "", "New Auto : " & AutoID & "", AutoID, 0, dtBusinessdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AutoID, 0, Nothing, Nothing)
                End If
                If sOldPatternNo <> PatternNo Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "VATPattern", "PatternNo", sOldPatternNo & "", "Old PatternNo : " & sOldPatternNo & "", PatternNo & "", "New PatternNo : " & PatternNo & "", AutoID, 0, dtBusinessdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AutoID, 0, Nothing, Nothing)
                End If
                If (vOldEffectiveFrom & "") <> (EffectiveFrom & "") Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "VATPattern", "EffectiveFrom", vOldEffectiveFrom & "", "Old EffectiveFrom : " & vOldEffectiveFrom & "", EffectiveFrom & "", "New EffectiveFrom : " & EffectiveFrom & "", AutoID, 0, dtBusinessdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AutoID, 0, Nothing, Nothing)
                End If
                If (vOldEffectiveTo & "") <> (EffectiveTo & "") Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "VATPattern", "EffectiveTo", vOldEffectiveTo & "", "Old EffectiveTo : " & vOldEffectiveTo & "", EffectiveTo & "", "New EffectiveTo : " & EffectiveTo & "", AutoID, 0, dtBusinessdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AutoID, 0, Nothing, Nothing)
                End If
                If sOldPatternDesc <> PatternDesc Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "VATPattern", "PatternDesc", sOldPatternDesc & "", "Old PatternDesc : " & sOldPatternDesc & "", PatternDesc & "", "New PatternDesc : " & PatternDesc & "", AutoID, 0, dtBusinessdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AutoID, 0, Nothing, Nothing)
                End If
                If nOldLimit <> Limit Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "VATPattern", "Limit", nOldLimit & "", "Old Limit : " & nOldLimit & "", Limit & "", "New Limit : " & Limit & "", AutoID, 0, dtBusinessdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AutoID, 0, Nothing, Nothing)
                End If
                ' Rate and Supervisor are passed to AddChanges as numbers, not as strings like the
                ' other columns.
                If sOldRate <> RateID Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "VATPattern", "Rate", sOldRate, "Old Rate : " & sOldRate, RateID, "New Rate : " & RateID, AutoID, 0, dtBusinessdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AutoID, 0, Nothing, Nothing)
                End If
                If iOldOperator <> OperatorID Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "VATPattern", "Operator", iOldOperator & "", "Old Operator : " & iOldOperator & "", OperatorID & "", "New Operator : " & OperatorID & "", AutoID, 0, dtBusinessdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AutoID, 0, Nothing, Nothing)
                End If
                If iSOldupervisor <> Supervisor Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "VATPattern", "Supervisor", iSOldupervisor, "Old Supervisor : " & iSOldupervisor, Supervisor, "New Supervisor : " & Supervisor, AutoID, 0, dtBusinessdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AutoID, 0, Nothing, Nothing)
                End If
                If iOldStatus <> Status Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "VATPattern", "Status", iOldStatus & "", "Old Status : " & iOldStatus & "", Status & "", "New Status : " & Status & "", AutoID, 0, dtBusinessdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AutoID, 0, Nothing, Nothing)
                End If
                If iOldIsAuthorised <> IsAuthorised Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "VATPattern", "IsAuthorised", iOldIsAuthorised & "", "Old IsAuthorised : " & iOldIsAuthorised & "", IsAuthorised & "", "New IsAuthorised : " & IsAuthorised & "", AutoID, 0, dtBusinessdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AutoID, 0, Nothing, Nothing)
                End If
                If iOldEntryNode <> EntryNode Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "VATPattern", "EntryNode", iOldEntryNode & "", "Old EntryNode : " & iOldEntryNode & "", EntryNode & "", "New EntryNode : " & EntryNode & "", AutoID, 0, dtBusinessdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AutoID, 0, Nothing, Nothing)
                End If
                If iOldAuthoriseNode <> AuthoriseNode Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "VATPattern", "AuthoriseNode", iOldAuthoriseNode & "", "Old AuthoriseNode : " & iOldAuthoriseNode & "", AuthoriseNode & "", "New AuthoriseNode : " & AuthoriseNode & "", AutoID, 0, dtBusinessdate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, AutoID, 0, Nothing, Nothing)
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            ' Runs even when an entry fails, so the next RecordChanges or UpdateDateAndRateChange
            ' call creates a new history object.
            objHist = Nothing
        End Try
    End Sub
End Class
