' Holds one tax pattern record as properties and moves it between those properties and a DataTable
' that the CBSData.dOthPayTaxPattern data object returns or saves. A loader (GetRecord,
' GetValidRecForPatNoDate or GetValidRecForSPatNoDate) sets rsMain and copies Rows(0) into the
' properties through FillProperties. InsertUpdateRecord writes the properties back through FillRs
' and passes rsMain to the data object. On an update, RecordChanges first compares the stored row
' with the properties and logs each differing column through bChangeHistory, while an insert logs
' a single entry through ADDChangeHistory. UpdateDateAndRateChange closes an existing period and
' inserts the next one, and the list and existence methods work on their own tables without
' touching rsMain.
Option Strict Off
Option Explicit On


Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Every method that catches an exception rethrows what LANVOVEXError returns for that exception,
''' the method name and g_modName, so callers always get errors in one form.
''' </summary>
Public Class bOthPayTaxPattern
	Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError by every catch block, so a wrapped error carries the
    ''' class it came from.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bOthPayTaxPattern"
    Const CONSTCRENDDATE As String = "31-Dec-2025"

    'local variable(s) to hold property value(s)
    Private mvarAuto As Integer
    'local copy
    Private mvarPatternNo As String
    'local copy
    Private mvarEffectiveFrom As Object
    'local copy
    Private mvarEffectiveTo As Object
    'local copy
    Private mvarPatternDesc As String
    'local copy
    Private mvarLimit As Decimal
    'local copy
    Private mvarRate As Single
    'local copy
    Private mvarOperator As Integer
    'local copy
    Private mvarSupervisor As Integer
    'local copy
    Private mvarStatus As Short
    'local copy
    Private mvarIsAuthorised As Short
    'local copy
    Private mvarEntryNode As Integer
    'local copy
    Private mvarAuthoriseNode As Integer

    Private iBatchID As Integer 'used to store unique sessionid for changes made during one logged session
    ''' <summary>
    ''' Set to True by RecordChanges whenever any compared column differs; nothing in this class
    ''' sets it back to False.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Operator written into every change-history entry, both as the changing and the correcting
    ''' operator.
    ''' </summary>
    Public CorrectedOpr As Integer
    ''' <summary>
    ''' Node written into every change-history entry.
    ''' </summary>
    Public CorrectedNode As Integer
    ''' <summary>
    ''' Branch for change history and the working-date lookup; both RecordChanges and the insert
    ''' path of InsertUpdateRecord replace a value of 0 with 9999 before using it.
    ''' </summary>
    Public CorrectedBranchCode As Integer
    ''' <summary>
    ''' Created on demand by RecordChanges and set back to Nothing in its Finally block, so each
    ''' RecordChanges call works with a new bChangeHistory.
    ''' </summary>
    Public objHist As bChangeHistory
    Public ErrorStr As String
    ''' <summary>
    ''' Table the current record is loaded into and saved from; each loader replaces it, and every
    ''' reader here uses only Rows(0).
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Row that FillRs writes into; InsertUpdateRecord also points it at the new or the loaded row.
    ''' </summary>
    Private dr As DataRow

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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

    ''' <summary>
    ''' Holds a date or DBNull.Value, as FillProperties copies it; RecordChanges compares it as
    ''' text.
    ''' </summary>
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

    Public Property Rate_Renamed() As Single
        Get
            Rate_Renamed = mvarRate
        End Get
        Set(ByVal Value As Single)
            mvarRate = Value
        End Set
    End Property

    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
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

    Private Sub FillProperties()
        Try
            ' Needs rsMain to hold at least one row and reads only Rows(0). NULL numbers become 0,
            ' NULL text becomes an empty string and NULL dates stay DBNull, so 0 and "" mean "no
            ' value" in the properties. IIf evaluates both branches, so each column is read even
            ' when NULL, and Option Strict Off converts the result to the property type at run
            ' time.
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
            PatternNo = IIf(IsDBNull(rsMain.Rows(0).Item("PatternNo")), "", rsMain.Rows(0).Item("PatternNo"))
            EffectiveFrom = IIf(IsDBNull(rsMain.Rows(0).Item("EffectiveFrom")), DBNull.Value, rsMain.Rows(0).Item("EffectiveFrom"))
            EffectiveTo = IIf(IsDBNull(rsMain.Rows(0).Item("EffectiveTo")), DBNull.Value, rsMain.Rows(0).Item("EffectiveTo"))
            PatternDesc = IIf(IsDBNull(rsMain.Rows(0).Item("PatternDesc")), "", rsMain.Rows(0).Item("PatternDesc"))
            Limit = IIf(IsDBNull(rsMain.Rows(0).Item("Limit")), 0, rsMain.Rows(0).Item("Limit"))
            Rate_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Rate")), 0, rsMain.Rows(0).Item("Rate"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
            IsAuthorised = IIf(IsDBNull(rsMain.Rows(0).Item("IsAuthorised")), 0, rsMain.Rows(0).Item("IsAuthorised"))
            EntryNode = IIf(IsDBNull(rsMain.Rows(0).Item("EntryNode")), 0, rsMain.Rows(0).Item("EntryNode"))
            AuthoriseNode = IIf(IsDBNull(rsMain.Rows(0).Item("AuthoriseNode")), 0, rsMain.Rows(0).Item("AuthoriseNode"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)

        End Try
    End Sub
    Private Sub FillRs()
        Try
            ' Reverses FillProperties: 0 and empty strings are written as DBNull, so a Limit or
            ' Rate of 0 is stored as NULL and reads back as 0. Dates go through GetDateForDB
            ' instead of that rule. It always writes to Rows(0), whatever dr held on entry.
            dr = rsMain.Rows(0)
            dr("PatternNo") = IIf(PatternNo = "", DBNull.Value, PatternNo)
            dr("EffectiveFrom") = GetDateForDB(EffectiveFrom)
            dr("EffectiveTo") = GetDateForDB(EffectiveTo)
            dr("PatternDesc") = IIf(PatternDesc = "", DBNull.Value, PatternDesc)
            dr("Limit") = IIf(Limit = 0, DBNull.Value, Limit)
            dr("Rate") = IIf(Rate_Renamed = 0, DBNull.Value, Rate_Renamed)
            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr("Status") = IIf(Status = 0, DBNull.Value, Status)
            dr("IsAuthorised") = IIf(IsAuthorised = 0, DBNull.Value, IsAuthorised)
            dr("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            dr("AuthoriseNode") = IIf(AuthoriseNode = 0, DBNull.Value, AuthoriseNode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    Private Sub SaveAll()

    End Sub
    ''' <summary>
    ''' Replaces rsMain with the data object's table for pintAuto. It returns True and fills the
    ''' properties only when a row comes back; otherwise it returns the default False and the
    ''' properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal pintAuto As Short) As Boolean
        Dim objData As CBSData.dOthPayTaxPattern
        Try
            objData = New CBSData.dOthPayTaxPattern

            rsMain = objData.GetRecord(pintAuto, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' UpdateMode chooses between adding a row and changing the loaded one. For an update, a loader
    ''' must have run first so that rsMain still holds the stored row.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dataOthPayTaxPattern As CBSData.dOthPayTaxPattern
        Try
            dataOthPayTaxPattern = New CBSData.dOthPayTaxPattern
            If UpdateMode = DataUpdateEnum.Insert Then
                ' GetRecord(0) gives rsMain the table's columns so NewRow can build a matching
                ' row. FillRs writes into Rows(0), which is this added row when GetRecord(0)
                ' returns no rows.
                GetRecord(0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
                ' RecordChanges must run before FillRs: it reads the old values from the row, and
                ' FillRs would overwrite them with the properties.
                RecordChanges()
            End If
            FillRs()
            InsertUpdateRecord = dataOthPayTaxPattern.InsertUpdateRecord(rsMain)
            ' Re-reads the properties from rsMain after the data object's save, so any values the
            ' data object left in the row reach the properties used below.
            FillProperties()
            If UpdateMode = DataUpdateEnum.Insert Then
                ' An insert gets one history entry keyed on Auto_Renamed; column-by-column entries
                ' are made only on updates, through RecordChanges.
                If CorrectedBranchCode = 0 Then
                    CorrectedBranchCode = 9999
                End If
                ADDChangeHistory(CorrectedBranchCode, "OthPayTaxPattern", "Auto", Auto_Renamed, "New Auto " & Auto_Renamed, Auto_Renamed, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, Auto_Renamed, 0, Nothing, Nothing, 0)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dataOthPayTaxPattern = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Splits a pattern's period. The row found by strPatternNo and vEffectiveFrom is cut to end
    ''' the day before vNewEffectiveDt, then a new record running from vNewEffectiveDt to
    ''' vNewEffectiveTo is inserted from the properties. Only the two dates are set here; the found
    ''' row is not copied into the properties, so the caller must already have set PatternNo, Rate,
    ''' Limit and the other fields the new record should carry.
    ''' </summary>
    Public Function UpdateDateAndRateChange(ByVal strPatternNo As String, ByVal vEffectiveFrom As Object, ByVal vNewEffectiveDt As Object, ByVal vNewEffectiveTo As Object) As Boolean

        Dim dataOthPayTaxPattern As CBSData.dOthPayTaxPattern
        Dim vEffectiveTo As Object
        Dim vTempRecord As DataTable
        Try

            dataOthPayTaxPattern = New CBSData.dOthPayTaxPattern
            rsMain = dataOthPayTaxPattern.GetRecordByConditional(strPatternNo, vEffectiveFrom)
            If rsMain.Rows.Count > 0 Then
                EffectiveFrom = vNewEffectiveDt
                EffectiveTo = vNewEffectiveTo
                vTempRecord = rsMain
                ' RecordChanges compares the found row with the properties, whose dates now hold
                ' the new period, and logs each difference under this object's batch ID.
                RecordChanges()
                rsMain = vTempRecord

                'Set the Effective To date as the startdate of the new record minus 1
                vEffectiveTo = rsMain.Rows(0).Item("EffectiveTo")

                If Not vNewEffectiveDt Is Nothing Then
                    ' Example: a new start of 01-Apr-2024 gives the old row an end of 31-Mar-2024,
                    ' so the two periods meet without overlapping. With no new start, the old
                    ' row's end date is cleared to DBNull.
                    rsMain.Rows(0).Item("EffectiveTo") = DateAdd(DateInterval.Day, -1, CDate(vNewEffectiveDt))
                Else
                    rsMain.Rows(0).Item("EffectiveTo") = DBNull.Value
                End If

                ' The old row is saved first, and the new record is inserted only if that save
                ' reports success.
                UpdateDateAndRateChange = dataOthPayTaxPattern.InsertUpdateRecord(rsMain)
                If UpdateDateAndRateChange Then
                    EffectiveFrom = vNewEffectiveDt
                    EffectiveTo = vNewEffectiveTo

                    ' The insert path reloads rsMain through GetRecord(0), so the found row is no
                    ' longer held after this call; the new row takes every column from the
                    ' properties.
                    UpdateDateAndRateChange = InsertUpdateRecord(DataUpdateEnum.Insert)
                End If
            End If
            UpdateDateAndRateChange = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDateAndRateChange", g_modName)
        Finally
            dataOthPayTaxPattern = Nothing
            vTempRecord = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Passes the working date straight to the data object and returns its table; rsMain and the
    ''' properties are not touched.
    ''' </summary>
    Public Function GetValidPatternList(ByVal vrWorkingDate As Object) As DataTable
        Dim objData As CBSData.dOthPayTaxPattern
        Dim rsTemp As DataTable

        Try
            objData = New CBSData.dOthPayTaxPattern
            rsTemp = objData.GetValidPatternList(vrWorkingDate)
            Return rsTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidPatternList", g_modName)
        Finally
            objData = Nothing
            ' Clearing the local in Finally does not affect the table already handed back by
            ' Return.
            rsTemp = Nothing
        End Try

    End Function

    ''This returns all OthPayTaxPattern record in a recordset
    Public Function GetList() As DataTable
        Dim objData As CBSData.dOthPayTaxPattern
        Dim rsTemp As DataTable

        Try
            objData = New CBSData.dOthPayTaxPattern
            ' No filtering here; the data object decides which rows the returned table holds.
            rsTemp = objData.GetList()
            Return rsTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            objData = Nothing
            rsTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data object's table for one pattern number without loading any of its rows into
    ''' the properties or rsMain.
    ''' </summary>
    Public Function GetListForPatternNo(ByVal pPatternNo As String) As DataTable
        Dim objData As CBSData.dOthPayTaxPattern
        Dim rsTemp As DataTable

        Try
            objData = New CBSData.dOthPayTaxPattern
            rsTemp = objData.GetListForPatternNo(pPatternNo)
            Return rsTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPatternNo", g_modName)
        Finally
            objData = Nothing
            rsTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the record for a pattern number and date into rsMain and the properties, using the
    ''' same lookup that UpdateDateAndRateChange uses to find the period to close. It returns False
    ''' for a Nothing or empty table; in that case rsMain is still replaced, but the properties keep
    ''' their earlier values.
    ''' </summary>
    Public Function GetValidRecForPatNoDate(ByVal pPatternNo As String, ByVal pEffDate As Object) As Boolean
        Dim objData As CBSData.dOthPayTaxPattern
        Try
            objData = New CBSData.dOthPayTaxPattern
            rsMain = objData.GetRecordByConditional(pPatternNo, pEffDate)
            If rsMain Is Nothing Then Return False

            If rsMain.Rows.Count = 0 Then Return False

            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidRecForPatNoDate", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    Public Function IsValid() As Boolean
        Try

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' True when the data object finds any row for pPatternNo.
    ''' </summary>
    Public Function IsDuplicate(ByVal pPatternNo As String) As Boolean
        Try
            If IsRecordExisting(pPatternNo, EnumExistOrDuplicate.enmDuplicate) Then
                IsDuplicate = True
            Else
                IsDuplicate = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsDuplicate", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' True when the data object finds any row for pPatternNo.
    ''' </summary>
    Public Function IsExisting(ByVal pPatternNo As String) As Boolean
        Try
            If IsRecordExisting(pPatternNo, EnumExistOrDuplicate.enmDuplicate) Then
                IsExisting = True
            Else
                IsExisting = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsExisting", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Decides from the row count alone: a Nothing or empty table from GetRsByPatternNo gives
    ''' False, and one or more rows gives True.
    ''' </summary>
    Public Function IsRecordExisting(ByVal pPatternNo As String, ByVal pChkForExistOrDup As EnumExistOrDuplicate) As Boolean
        Dim objData As CBSData.dOthPayTaxPattern
        Dim rsTemp As DataTable

        Try
            objData = New CBSData.dOthPayTaxPattern
            rsTemp = objData.GetRsByPatternNo(pPatternNo)
            If rsTemp Is Nothing OrElse rsTemp.Rows.Count = 0 Then
                IsRecordExisting = False: Exit Function
            Else
                IsRecordExisting = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsRecordExisting", g_modName)
        Finally
            objData = Nothing
            rsTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same flow as GetValidRecForPatNoDate, but the row comes from the data object's
    ''' GetRecordForSTax lookup. On success, the properties reflect that row.
    ''' </summary>
    Public Function GetValidRecForSPatNoDate(ByVal pPatternNo As String, ByVal pEffDate As Object) As Boolean
        Dim objData As CBSData.dOthPayTaxPattern
        Try
            objData = New CBSData.dOthPayTaxPattern
            rsMain = objData.GetRecordForSTax(pPatternNo, pEffDate)
            If rsMain Is Nothing Then Return False

            If rsMain.Rows.Count = 0 Then Return False

            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidRecForSPatNoDate", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Compares the stored values in rsMain.Rows(0) with the current properties and adds one
    ''' bChangeHistory entry for each differing column. All entries share the batch ID, branch,
    ''' operator, node and the branch's working date. rsMain must be loaded and not yet overwritten
    ''' by FillRs.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim OldAuto As Integer
            Dim OldPatternNo As String
            Dim OldEffectiveFrom As Object
            Dim OldEffectiveTo As Object
            Dim OldPatternDesc As String
            Dim OldLimit As Decimal
            Dim OldRate As Single
            Dim OldOperator As Integer
            Dim OldSupervisor As Integer
            Dim OldStatus As Short
            Dim OldIsAuthorised As Short
            Dim OldEntryNode As Integer
            Dim OldAuthoriseNode As Integer
            Dim rsTemp As DataTable
            Dim LngWDate As Object

            ' The batch ID is drawn from the running-number sequence only while it is still 0, so
            ' every change this object logs over its life shares one batch.
            If iBatchID = 0 Then
                Dim objR As New bRunningNumbers
                iBatchID = objR.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
                objR = Nothing
            End If

            If objHist Is Nothing Then
                objHist = New bChangeHistory
            End If

            If CorrectedBranchCode = 0 Then
                CorrectedBranchCode = 9999
            End If

            ' Working date of the branch, after the 9999 default, stamped on every entry of this
            ' call.
            LngWDate = FetchWorkingDate(CorrectedBranchCode)
            rsTemp = rsMain
            ' Stored values are normalised exactly as in FillProperties, so a NULL column and a
            ' matching empty property compare equal and no change is logged. For example, a NULL
            ' Limit and a Limit property of 0 both give 0.
            OldAuto = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
            OldPatternNo = IIf(IsDBNull(rsMain.Rows(0).Item("PatternNo")), "", rsMain.Rows(0).Item("PatternNo"))
            OldEffectiveFrom = IIf(IsDBNull(rsMain.Rows(0).Item("EffectiveFrom")), DBNull.Value, rsMain.Rows(0).Item("EffectiveFrom"))
            OldEffectiveTo = IIf(IsDBNull(rsMain.Rows(0).Item("EffectiveTo")), DBNull.Value, rsMain.Rows(0).Item("EffectiveTo"))
            OldPatternDesc = IIf(IsDBNull(rsMain.Rows(0).Item("PatternDesc")), "", rsMain.Rows(0).Item("PatternDesc"))
            OldLimit = IIf(IsDBNull(rsMain.Rows(0).Item("Limit")), 0, rsMain.Rows(0).Item("Limit"))
            OldRate = IIf(IsDBNull(rsMain.Rows(0).Item("Rate")), 0, rsMain.Rows(0).Item("Rate"))
            OldOperator = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            OldSupervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
            OldStatus = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
            OldIsAuthorised = IIf(IsDBNull(rsMain.Rows(0).Item("IsAuthorised")), 0, rsMain.Rows(0).Item("IsAuthorised"))
            OldEntryNode = IIf(IsDBNull(rsMain.Rows(0).Item("EntryNode")), 0, rsMain.Rows(0).Item("EntryNode"))
            OldAuthoriseNode = IIf(IsDBNull(rsMain.Rows(0).Item("AuthoriseNode")), 0, rsMain.Rows(0).Item("AuthoriseNode"))
            If (OldAuto <> Auto_Renamed) Then
                bDataChanged = True
                objHist.AddChanges(CorrectedBranchCode, iBatchID, "OthPayTaxPattern", "Auto", OldAuto & "", "Old Auto : " & OldAuto & "", Auto_Renamed & "", "New Auto : " & Auto_Renamed & "", Auto_Renamed, 0, LngWDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
            End If
            If (OldPatternNo <> PatternNo) Then
                bDataChanged = True
                objHist.AddChanges(CorrectedBranchCode, iBatchID, "OthPayTaxPattern", "PatternNo", OldPatternNo & "", "Old PatternNo : " & OldPatternNo & "", PatternNo & "", "New PatternNo : " & PatternNo & "", Auto_Renamed, 0, LngWDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
            End If
            ' Dates are compared as text: & "" turns DBNull and Nothing into an empty string, so a
            ' date absent on both sides counts as unchanged, while a date against DBNull counts as
            ' a change.
            If (OldEffectiveFrom & "" <> EffectiveFrom & "") Then
                bDataChanged = True
                objHist.AddChanges(CorrectedBranchCode, iBatchID, "OthPayTaxPattern", "EffectiveFrom", (OldEffectiveFrom & ""), "Old EffectiveFrom : " & OldEffectiveFrom & "", (EffectiveFrom & ""), "New EffectiveFrom : " & EffectiveFrom & "", Auto_Renamed, 0, LngWDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
            End If
            If (OldEffectiveTo & "" <> EffectiveTo & "") Then
                bDataChanged = True
                objHist.AddChanges(CorrectedBranchCode, iBatchID, "OthPayTaxPattern", "EffectiveTo", OldEffectiveTo & "", "Old EffectiveTo : " & OldEffectiveTo & "", EffectiveTo & "", "New EffectiveTo : " & EffectiveTo & "", Auto_Renamed, 0, LngWDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
            End If
            If (OldPatternDesc <> PatternDesc) Then
                bDataChanged = True
                objHist.AddChanges(CorrectedBranchCode, iBatchID, "OthPayTaxPattern", "PatternDesc", OldPatternDesc & "", "Old PatternDesc : " & OldPatternDesc & "", PatternDesc & "", "New PatternDesc : " & PatternDesc & "", Auto_Renamed, 0, LngWDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
            End If
            If (OldLimit <> Limit) Then
                bDataChanged = True
                objHist.AddChanges(CorrectedBranchCode, iBatchID, "OthPayTaxPattern", "Limit", OldLimit & "", "Old Limit : " & OldLimit & "", Limit & "", "New Limit : " & Limit & "", Auto_Renamed, 0, LngWDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
            End If
            ' Compared as Single to match the property, and the old and new values are passed to
            ' AddChanges without the & "" text conversion the other columns use.
            If (OldRate <> Rate_Renamed) Then
                bDataChanged = True
                objHist.AddChanges(CorrectedBranchCode, iBatchID, "OthPayTaxPattern", "Rate", OldRate, "Old Rate : " & OldRate, Rate_Renamed, "New Rate : " & Rate_Renamed, Auto_Renamed, 0, LngWDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
            End If
            If (OldOperator <> Operator_Renamed) Then
                bDataChanged = True
                objHist.AddChanges(CorrectedBranchCode, iBatchID, "OthPayTaxPattern", "Operator", OldOperator & "", "Old Operator : " & OldOperator & "", Operator_Renamed & "", "New Operator : " & Operator_Renamed & "", Auto_Renamed, 0, LngWDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
            End If
            If (OldSupervisor <> Supervisor) Then
                bDataChanged = True
                objHist.AddChanges(CorrectedBranchCode, iBatchID, "OthPayTaxPattern", "Supervisor", OldSupervisor, "Old Supervisor : " & OldSupervisor, Supervisor, "New Supervisor : " & Supervisor, Auto_Renamed, 0, LngWDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
            End If
            If (OldStatus <> Status) Then
                bDataChanged = True
                objHist.AddChanges(CorrectedBranchCode, iBatchID, "OthPayTaxPattern", "Status", OldStatus & "", "Old Status : " & OldStatus & "", Status & "", "New Status : " & Status & "", Auto_Renamed, 0, LngWDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
            End If
            If (OldIsAuthorised <> IsAuthorised) Then
                bDataChanged = True
                objHist.AddChanges(CorrectedBranchCode, iBatchID, "OthPayTaxPattern", "IsAuthorised", OldIsAuthorised & "", "Old IsAuthorised : " & OldIsAuthorised & "", IsAuthorised & "", "New IsAuthorised : " & IsAuthorised & "", Auto_Renamed, 0, LngWDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
            End If
            If (OldEntryNode <> EntryNode) Then
                bDataChanged = True
                objHist.AddChanges(CorrectedBranchCode, iBatchID, "OthPayTaxPattern", "EntryNode", OldEntryNode & "", "Old EntryNode : " & OldEntryNode & "", EntryNode & "", "New EntryNode : " & EntryNode & "", Auto_Renamed, 0, LngWDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
            End If
            If (OldAuthoriseNode <> AuthoriseNode) Then
                bDataChanged = True
                objHist.AddChanges(CorrectedBranchCode, iBatchID, "OthPayTaxPattern", "AuthoriseNode", OldAuthoriseNode & "", "Old AuthoriseNode : " & OldAuthoriseNode & "", AuthoriseNode & "", "New AuthoriseNode : " & AuthoriseNode & "", Auto_Renamed, 0, LngWDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Auto_Renamed, 0, Nothing, Nothing)
            End If
            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        Finally
            objHist = Nothing
        End Try
    End Sub
End Class
