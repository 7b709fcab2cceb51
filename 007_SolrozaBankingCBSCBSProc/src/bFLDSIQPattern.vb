' Holds one row of the FLDSIQRatePattern data as typed properties and moves it between those
' properties and a DataTable fetched through dFLDSIQRatePattern. A read such as GetRecord,
' GetRecordForRateChange or GetAllRecordForPatternNo loads rsMain, FillProperties copies row 0
' into the properties, and callers then change the properties. InsertUpdateRecord either adds a
' new row, or for an existing one logs field differences through RecordChanges, before FillRs
' copies the properties back and the data layer saves the table. UpdateRateChange splits a pattern
' at an effective date by closing the found row the day before and then saving the properties
' again with the old ending date. PassReject reloads a row, stamps supervisor and authorisation
' state, and saves it with change-history updates, while the flags blnRateUpdate, blnPass and
' blnReject are per-instance state that steer how later saves behave.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSProc.basGen
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bFlDSIQPattern
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError in every Catch block here, so wrapped errors name this
    ''' class.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFlDSIQPattern"

    ''' <summary>
    ''' Open-ended ending date that InsertUpdateRecord assigns to new rows unless blnRateUpdate is
    ''' set.
    ''' </summary>
    Private Const CSTFLDSIQENDDATE As String = "31-Dec-9999"

    Private mvarFLDSIQBaseType As Short
    Private mvarFLDSIQType As Short
    Private mvarFLDSIQRate As Decimal
    Private mvarMinFLDSIQRate As Decimal
    Private mvarMaxFLDSIQRate As Decimal
    ''' <summary>
    ''' Date fields are Object so they can hold either a date or DBNull.Value, which FillProperties
    ''' stores when the column is null.
    ''' </summary>
    Private mvarStartingDate As Object
    Private mvarEndingDate As Object
    Private mvarEffectiveDate As Object
    Private mvarClearDate As Object
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarRemarks As String
    Private mvarCreateDate As Object
    Private mvarCorrectionOperator As Integer
    Private mvarCorrectionSupervisor As Integer
    Private mvarCorrectionDate As Object
    Private mvarCorrectionRemark As String
    Private mvarDescription As String
    Private mvarAuthorised As Short
    Private mvarStatus As Short

    ''' <summary>
    ''' Set by UpdateRateChange; when True, InsertUpdateRecord keeps the EndingDate already assigned
    ''' instead of the open-ended default, and the data layer's InsertUpdateRecord receives it as
    ''' its second argument.
    ''' </summary>
    Private blnRateUpdate As Boolean
    ''' <summary>
    ''' blnPass and blnReject are set by PassReject; while either is True, InsertUpdateRecord skips
    ''' RecordChanges on its update path. Nothing in this class clears them afterwards.
    ''' </summary>
    Private blnPass As Boolean
    Private blnReject As Boolean
    Public ErrorStr As String

    ''' <summary>
    ''' When True, InsertUpdateRecord skips the IsValidFLDSIQType call on its insert path;
    ''' PassReject sets it.
    ''' </summary>
    Public blnIsFromPassReject As Boolean
    ''' <summary>
    ''' Batch number shared by all change entries of this instance; RecordChanges draws one from
    ''' bRunningNumbers only while it is 0, so later calls reuse it.
    ''' </summary>
    Public iBatchID As Integer
    ''' <summary>
    ''' RecordChanges sets this to True when any compared field differs; this class only ever sets
    ''' it to True.
    ''' </summary>
    Public bDataChanged As Boolean
    ''' <summary>
    ''' Change-history collector used by RecordChanges; it is created there when Nothing and cleared
    ''' in that method's Finally block, so it lives for one call.
    ''' </summary>
    Public objHist As bChangeHistory
    ''' <summary>
    ''' Working table shared by the read methods, InsertUpdateRecord and RecordChanges; each read
    ''' replaces it, and FillProperties, RecordChanges and the update path all use row 0.
    ''' </summary>
    Private rsMain As New DataTable
    'Batch Authorisation
    Public CorrectedNode As Integer
    ''' <summary>
    ''' CorrectedNode is passed to the history calls for new entries and field changes, and
    ''' AuthoNode to UpdateChangeHistory in PassReject.
    ''' </summary>
    Public AuthoNode As Integer

    ''' <summary>
    ''' Row that FillRs writes into; InsertUpdateRecord points it at a new row or at row 0 before
    ''' calling FillRs, so FillRs must not run before that.
    ''' </summary>
    Dim Dr As DataRow

    Public Property FLDSIQRate() As Decimal
        Get
            FLDSIQRate = mvarFLDSIQRate
        End Get
        Set(ByVal Value As Decimal)
            mvarFLDSIQRate = Value
        End Set
    End Property

    Public Property StartingDate() As Object
        Get
            StartingDate = mvarStartingDate
        End Get
        Set(ByVal Value As Object)
            mvarStartingDate = Value
        End Set
    End Property

    Public Property EndingDate() As Object
        Get
            EndingDate = mvarEndingDate
        End Get
        Set(ByVal Value As Object)
            mvarEndingDate = Value
        End Set
    End Property

    Public Property EffectiveDate() As Object
        Get
            EffectiveDate = mvarEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarEffectiveDate = Value
        End Set
    End Property

    Public Property ClearDate() As Object
        Get
            ClearDate = mvarClearDate
        End Get
        Set(ByVal Value As Object)
            mvarClearDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the Operator column; FillRs writes 0 as DBNull and FillProperties reads DBNull back
    ''' as 0.
    ''' </summary>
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

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property

    Public Property CorrectionOperator() As Integer
        Get
            CorrectionOperator = mvarCorrectionOperator
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionOperator = Value
        End Set
    End Property

    Public Property CorrectionSupervisor() As Integer
        Get
            CorrectionSupervisor = mvarCorrectionSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionSupervisor = Value
        End Set
    End Property

    Public Property CorrectionDate() As Object
        Get
            CorrectionDate = mvarCorrectionDate
        End Get
        Set(ByVal Value As Object)
            mvarCorrectionDate = Value
        End Set
    End Property

    Public Property CorrectionRemark() As String
        Get
            CorrectionRemark = mvarCorrectionRemark
        End Get
        Set(ByVal Value As String)
            mvarCorrectionRemark = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' PassReject sets this and Status to 1 on a pass and to 9 on a reject.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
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

    Public Property FLDSIQType() As Short
        Get
            FLDSIQType = mvarFLDSIQType
        End Get
        Set(ByVal Value As Short)
            mvarFLDSIQType = Value
        End Set
    End Property

    Public Property FLDSIQBaseType() As Short
        Get
            FLDSIQBaseType = mvarFLDSIQBaseType
        End Get
        Set(ByVal Value As Short)
            mvarFLDSIQBaseType = Value
        End Set
    End Property

    Public Property MinFLDSIQRate() As Decimal
        Get
            MinFLDSIQRate = mvarMinFLDSIQRate
        End Get
        Set(ByVal Value As Decimal)
            mvarMinFLDSIQRate = Value
        End Set
    End Property

    Public Property MaxFLDSIQRate() As Decimal
        Get
            MaxFLDSIQRate = mvarMaxFLDSIQRate
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxFLDSIQRate = Value
        End Set
    End Property

    Public Property CreateDate() As Object
        Get
            CreateDate = mvarCreateDate
        End Get
        Set(ByVal Value As Object)
            mvarCreateDate = Value
        End Set
    End Property

    '---------------------------------------------------
    Private Sub FillProperties()
        ' Copies row 0 of rsMain into the properties, so rsMain must hold at least one row or the
        ' Rows(0) access throws and is rethrown through LANVOVEXError. Numeric nulls become 0,
        ' text nulls become empty text, and date nulls stay DBNull.Value.
        Dim rstmp As DataTable

        Try

            rstmp = rsMain

            With rstmp
                ' With Option Strict Off, the Object returned by IIf converts implicitly to each
                ' property's type; IIf evaluates both branches, which causes no harm here because
                ' both branches only read the same column.
                Me.FLDSIQBaseType = IIf(IsDBNull(.Rows(0)("FLDSIQBaseType")), 0, .Rows(0)("FLDSIQBaseType"))
                Me.FLDSIQType = IIf(IsDBNull(.Rows(0)("FLDSIQType")), 0, .Rows(0)("FLDSIQType"))
                Me.FLDSIQRate = IIf(IsDBNull(.Rows(0)("FLDSIQRate")), 0, .Rows(0)("FLDSIQRate"))
                ' Dates keep DBNull rather than a default value, so FillRs can pass the null back
                ' to the row unchanged.
                Me.StartingDate = IIf(IsDBNull(.Rows(0)("StartingDate")), DBNull.Value, .Rows(0)("StartingDate"))
                Me.EndingDate = IIf(IsDBNull(.Rows(0)("EndingDate")), DBNull.Value, .Rows(0)("EndingDate"))
                Me.MinFLDSIQRate = IIf(IsDBNull(.Rows(0)("MinRate")), 0, .Rows(0)("MinRate"))
                Me.MaxFLDSIQRate = IIf(IsDBNull(.Rows(0)("MaxRate")), 0, .Rows(0)("MaxRate"))
                Me.EffectiveDate = IIf(IsDBNull(.Rows(0)("EffectiveDate")), DBNull.Value, .Rows(0)("EffectiveDate"))
                Me.ClearDate = IIf(IsDBNull(.Rows(0)("ClearDate")), DBNull.Value, .Rows(0)("ClearDate"))
                Me.CreateDate = IIf(IsDBNull(.Rows(0)("CreateDate")), DBNull.Value, .Rows(0)("CreateDate"))
                Me.Operator_Renamed = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                Me.Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                Me.Remarks = IIf(IsDBNull(.Rows(0)("Remarks")), "", .Rows(0)("Remarks"))
                Me.CorrectionOperator = IIf(IsDBNull(.Rows(0)("CorrectionOperator")), 0, .Rows(0)("CorrectionOperator"))
                Me.CorrectionSupervisor = IIf(IsDBNull(.Rows(0)("CorrectionSupervisor")), 0, .Rows(0)("CorrectionSupervisor"))
                Me.CorrectionDate = IIf(IsDBNull(.Rows(0)("CorrectionDate")), DBNull.Value, .Rows(0)("CorrectionDate"))
                Me.CorrectionRemark = IIf(IsDBNull(.Rows(0)("CorrectionRemark")), "", .Rows(0)("CorrectionRemark"))
                Me.Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                Me.Status = IIf(IsDBNull(.Rows(0)("status")), 0, .Rows(0)("status"))
                Me.Description = IIf(IsDBNull(.Rows(0)("Description")), 0, .Rows(0)("Description"))
            End With
            rstmp = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the properties into Dr, the reverse of FillProperties: zero ids and empty remarks are
    ''' written as DBNull, so a round trip through FillProperties returns them as 0 and empty text.
    ''' </summary>
    Private Sub FillRs()
        Dim rstmp As DataTable

        Try

            rstmp = rsMain

            With rstmp
                Dr("FLDSIQBaseType") = Me.FLDSIQBaseType
                Dr("FLDSIQType") = Me.FLDSIQType
                Dr("FLDSIQRate") = Me.FLDSIQRate
                ' Date columns are written as DBNull whenever IsDateNull returns True for the
                ' property, and otherwise get the property value as it stands.
                Dr("StartingDate") = IIf(IsDateNull(StartingDate), DBNull.Value, StartingDate)
                Dr("EndingDate") = IIf(IsDateNull(EndingDate), DBNull.Value, EndingDate)
                Dr("EffectiveDate") = IIf(IsDateNull(EffectiveDate), DBNull.Value, EffectiveDate)
                Dr("MinRate") = Me.MinFLDSIQRate
                Dr("MaxRate") = Me.MaxFLDSIQRate
                Dr("ClearDate") = IIf(IsDateNull(ClearDate), DBNull.Value, ClearDate)
                Dr("CreateDate") = IIf(IsDateNull(CreateDate), DBNull.Value, CreateDate)
                Dr("Operator") = IIf(Me.Operator_Renamed = 0, DBNull.Value, Me.Operator_Renamed)
                Dr("Supervisor") = IIf(Me.Supervisor = 0, DBNull.Value, Me.Supervisor)
                Dr("Remarks") = IIf(Me.Remarks = "", DBNull.Value, Me.Remarks)
                Dr("CorrectionOperator") = IIf(Me.CorrectionOperator = 0, DBNull.Value, Me.CorrectionOperator)
                Dr("CorrectionSupervisor") = IIf(Me.CorrectionSupervisor = 0, DBNull.Value, Me.CorrectionSupervisor)
                ' CorrectionDate uses IsNothing instead: an unassigned property is Nothing and
                ' becomes DBNull, and a DBNull.Value loaded by FillProperties is also stored as
                ' DBNull.
                Dr("CorrectionDate") = IIf(IsNothing(CorrectionDate), DBNull.Value, CorrectionDate)
                Dr("CorrectionRemark") = IIf(Me.CorrectionRemark = "", DBNull.Value, Me.CorrectionRemark)
                ' Authorised, status and the rates are written as they stand, so a 0 is stored as
                ' 0 here rather than as null.
                Dr("Authorised") = Me.Authorised
                Dr("status") = Me.Status
                Dr("Description") = Me.Description
            End With
            rstmp = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the row for a pattern type and date from dFLDSIQRatePattern into rsMain and fills the
    ''' properties. Returns True only when a row came back; with no rows the function ends with its
    ''' default False, the properties keep their earlier values, and rsMain now holds the empty
    ''' table.
    ''' </summary>
    Public Function GetRecord(ByVal intFLDSIQType As Short, ByVal sDate As Date, Optional ByVal dt As DataTable = Nothing) As Boolean

        Dim objSave As New dFLDSIQRatePattern

        Try

            objSave = New dFLDSIQRatePattern
            rsMain = objSave.GetRecord(intFLDSIQType, sDate, "", Nothing)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If

            objSave = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Saves the properties as one row. With rsMain Nothing or UpdateMode equal to InsertUpdate it
    ''' builds a new row; otherwise it edits row 0 of the table left by the last read. The table
    ''' goes to the data layer together with blnRateUpdate, and that call's result becomes the
    ''' return value.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objSave As New dFLDSIQRatePattern
        Dim vOpMode As Object

        Try

            objSave = New dFLDSIQRatePattern
            ' The head-office working date from gWorkingDateOfHO becomes the CreateDate of new
            ' rows.
            vOpMode = gWorkingDateOfHO()

            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.InsertUpdate Then

                If Not blnIsFromPassReject Then
                    If IsValidFLDSIQType(Me.FLDSIQType) = True Then
                    End If
                End If

                ' rsMain is then replaced by the table GetRecord receives for type 0 and the
                ' minimum Date value; this fresh DataTable has no columns, so NewRow relies on the
                ' columns of that returned table.
                rsMain = New DataTable
                GetRecord(Nothing, Nothing)

                Me.CreateDate = vOpMode

                ' A rate change keeps the ending date UpdateRateChange assigned; otherwise the new
                ' row is open-ended.
                If Not blnRateUpdate Then
                    Me.EndingDate = CSTFLDSIQENDDATE
                End If

                ' The row is added to rsMain before FillRs fills it, so the table handed to the
                ' data layer carries it.
                Dr = rsMain.NewRow
                rsMain.Rows.Add(Dr)
            Else
                ' On the update path Dr must point at the loaded row before RecordChanges runs,
                ' because RecordChanges compares that row's stored values with the properties, and
                ' after FillRs the old values are gone.
                Dr = rsMain.Rows(0)
                'Record changes for a New FLDSIQType is recorded when the entry is authorized
                If blnPass = False And blnReject = False Then
                    Call RecordChanges()
                End If
            End If
            'Fill Rs
            FillRs()
            'Insert/Update data
            InsertUpdateRecord = objSave.InsertUpdateRecord(rsMain, blnRateUpdate)
            'Fill Prop
            FillProperties()

            ' Only a plain insert logs a creation entry under change id 9999; saves from
            ' PassReject use InsertUpdateWithHistory and are logged there through
            ' UpdateChangeHistory instead.
            If UpdateMode = EnumClass.DataUpdateEnum.InsertUpdate Then
                AddChangeHistory(9999, "FLDSIQRatePattern", "FLDSIQType", CStr(Me.FLDSIQType), "New FLDSIQType and date " & CStr(Me.FLDSIQType) & "-" & Me.StartingDate, Me.FLDSIQType, , Me.Operator_Renamed, , , CorrectedNode, Me.FLDSIQType, , Me.StartingDate)
            End If

            objSave = Nothing

            If InsertUpdateRecord Then

            End If

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Splits a pattern at vEffectiveFrom in two saves. The row found by GetRecordByDateCondition
    ''' is saved with its ending date moved to the day before vEffectiveFrom; if that save succeeds,
    ''' the current properties are saved through InsertUpdateRecord with blnRateUpdate set and the
    ''' row's former ending date. Example: for an effective day D and a found row ending on day E,
    ''' that row is stored ending on D minus one day and the properties are saved ending on E.
    ''' </summary>
    Public Function UpdateRateChange(ByVal intPatternCd As Short, ByVal vEffectiveFrom As Object) As Boolean
        Dim objSave As New dFLDSIQRatePattern
        Dim rsTemp As New DataTable
        Dim bNewId As Boolean
        Dim vocurrEndingDate As Object

        Try

            objSave = New dFLDSIQRatePattern
            ' CDate throws for a vEffectiveFrom that is not a date, and the exception is rethrown
            ' through LANVOVEXError.
            rsTemp = objSave.GetRecordByDateCondition(intPatternCd, CDate(vEffectiveFrom), Nothing)

            If rsTemp.Rows.Count <> 0 Then

                'Maintain the current ending date of the selected record
                'Used for passing into the newly inserted record
                'We ll not change the original pattern record edited
                vocurrEndingDate = CDate(rsTemp.Rows(0)("EndingDate"))
                'Insert a new record
                rsTemp.Rows(0)("EndingDate") = DateAdd(DateInterval.Day, -1, CDate(vEffectiveFrom))
                ' The data layer receives False as its second argument here, while the later save
                ' passes blnRateUpdate as True.
                bNewId = objSave.InsertUpdateRecord(rsTemp, False)

                rsTemp = Nothing
                'now update the existing record
                If bNewId Then
                    ' Set before the save so InsertUpdateRecord does not replace the EndingDate
                    ' assigned next with the open-ended default; nothing in this class resets it.
                    blnRateUpdate = True
                    'Retrieve the record for the id selected again and update it
                    EndingDate = CDate(vocurrEndingDate)
                    bNewId = InsertUpdateRecord(1)
                End If
            End If
            ' True is returned whenever no exception occurs, including when no row matched or a
            ' save returned False.
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateRateChange", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Works like GetRecord, but selects through GetRecordByDateCondition, the same query
    ''' UpdateRateChange uses, and leaves the result in rsMain. Returns True only when a row came
    ''' back, and otherwise the default False.
    ''' </summary>
    Public Function GetRecordForRateChange(ByVal intPatternCode As Short, ByVal vEffectiveFrom As Object, Optional ByVal dt As DataTable = Nothing) As Boolean

        Dim objSave As New dFLDSIQRatePattern

        Try

            objSave = New dFLDSIQRatePattern
            rsMain = objSave.GetRecordByDateCondition(intPatternCode, CDate(vEffectiveFrom), Nothing)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If

            objSave = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForRateChange", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Returns the data layer's list, or Nothing instead of an empty table when it has no rows, so
    ''' callers must test for Nothing before reading Rows.
    ''' </summary>
    Public Function GetList(Optional ByVal pDistinctPattern As Boolean = False) As DataTable

        Dim rsTemp As New DataTable
        Dim objSave As New dFLDSIQRatePattern

        Try
            objSave = New dFLDSIQRatePattern
            rsTemp = objSave.GetList(pDistinctPattern)
            If rsTemp.Rows.Count <> 0 Then
                Return rsTemp
            End If
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try

    End Function

    'Gets the list of records effective as of the current date
    Public Function GetListForEdit(Optional ByVal pDistinctPattern As Boolean = False) As DataTable

        ' As in GetList, an empty result is returned as Nothing rather than as an empty table.
        Dim rsTemp As New DataTable
        Dim objSave As New dFLDSIQRatePattern

        Try
            objSave = New dFLDSIQRatePattern
            rsTemp = objSave.GetListForEdit(pDistinctPattern)
            If rsTemp.Rows.Count <> 0 Then
                Return rsTemp
            End If
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Passes the branch code and pSpr straight to the data layer; both default to 0, and the table
    ''' is returned as it comes, empty or not.
    ''' </summary>
    Public Function GetListForAuthorisation(Optional ByVal pBranchCode As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable
        Try
            Dim objBank As New dFLDSIQRatePattern
            Return objBank.GetListForAuthorisation(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Authorises or rejects the row for intFLDSIQType and vStartDate. It reloads the row with
    ''' GetRecord, stamps iSpr as supervisor with Authorised and Status set to 1 for a pass or 9 for
    ''' a reject, saves it with InsertUpdateWithHistory, and then records the decision through
    ''' UpdateChangeHistory with 1 or 0. Returns False when no row is found; when the save fails, or
    ''' intPassReject is neither Pass nor Reject, it ends with the default False.
    ''' </summary>
    Public Function PassReject(ByVal iSpr As Integer, ByVal intFLDSIQType As Short, ByVal vStartDate As Object, ByVal intPassReject As EnumClass.TransactionPassRejectEnum) As Boolean

        Try
            ' Set first so the save skips the IsValidFLDSIQType call; it stays True for the rest
            ' of the instance's life.
            blnIsFromPassReject = True
            If Me.GetRecord(intFLDSIQType, CDate(vStartDate), Nothing) Then

                If intPassReject = EnumClass.TransactionPassRejectEnum.Pass Then
                    ' Setting blnPass keeps InsertUpdateRecord from calling RecordChanges, so the
                    ' supervisor and status changes made next are not logged field by field.
                    blnPass = True

                    Me.Supervisor = iSpr
                    Me.Authorised = 1
                    Me.Status = 1

                    ' rsMain now holds the reloaded row and the mode is not InsertUpdate, so
                    ' InsertUpdateRecord takes its update path and writes into row 0.
                    If Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.InsertUpdateWithHistory) Then
                        UpdateChangeHistory(9999, "FLDSIQRatePattern", FLDSIQType, iSpr, 1, AuthoNode, FLDSIQType, Nothing, StartingDate)
                        Return True
                    End If
                ElseIf intPassReject = EnumClass.TransactionPassRejectEnum.Reject Then
                    blnReject = True

                    Me.Supervisor = iSpr
                    Me.Authorised = 9
                    Me.Status = 9

                    If Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.InsertUpdateWithHistory) Then
                        ' The reject call passes 0 where the pass call passes 1, with the same
                        ' table name and keys.
                        UpdateChangeHistory(9999, "FLDSIQRatePattern", FLDSIQType, iSpr, 0, AuthoNode, Me.FLDSIQType, Nothing, StartingDate)
                        Return True
                    End If
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' CDate on the working date throws for a non-date value; the result table is returned as the
    ''' data layer gives it.
    ''' </summary>
    Public Function GetValidPatternList(ByVal vrWorkingDate As Object, ByVal pFLDSIQBaseType As EnumClass.PenalRateTypeEnum) As DataTable
        Dim objBank As New dFLDSIQRatePattern

        Try

            objBank = New dFLDSIQRatePattern

            Return objBank.GetValidPatternList(CDate(vrWorkingDate), pFLDSIQBaseType)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidPatternList", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Only delegates to the data layer; within this class it is called only from the insert path
    ''' of InsertUpdateRecord, which skips the call when blnIsFromPassReject is True.
    ''' </summary>
    Public Function IsValidFLDSIQType(ByVal pFLDSIQType As Short) As Boolean

        Dim objBank As New dFLDSIQRatePattern

        Try

            objBank = New dFLDSIQRatePattern

            IsValidFLDSIQType = objBank.IsValidFLDSIQType(pFLDSIQType)

            objBank = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidFLDSIQType", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Delegates to the data layer and returns its description for the given pattern.
    ''' </summary>
    Public Function GetDescForPatternNo(ByRef intPatternCd As EnumClass.PenalRateTypeEnum) As String

        Dim objSave As dFLDSIQRatePattern

        Try

            objSave = New dFLDSIQRatePattern
            GetDescForPatternNo = objSave.GetDescForPatternNo(intPatternCd, Nothing)

            objSave = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDescForPatternNo", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Loads every row for a pattern into rsMain as well as returning it, so a later
    ''' InsertUpdateRecord update path works on row 0 of this table. With no rows the function
    ''' returns Nothing.
    ''' </summary>
    Public Function GetAllRecordForPatternNo(ByVal intPatternCd As Short, Optional ByVal dt As DataTable = Nothing) As DataTable

        Dim objSave As New dFLDSIQRatePattern

        Try

            objSave = New dFLDSIQRatePattern
            rsMain = objSave.GetAllRecordForPatternNo(intPatternCd, "", Nothing)

            If rsMain.Rows.Count <> 0 Then
                GetAllRecordForPatternNo = rsMain
                Exit Function
            End If

            objSave = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllRecordForPatternNo", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Delegates the duplicate test for a pattern, starting date and rate; the Finally block drops
    ''' the data object after both a normal return and a failure.
    ''' </summary>
    Public Function CheckDuplicatePattern(ByVal PLRNo As Short, ByVal SDate As Date, ByVal Rate As Integer) As Boolean
        Dim objData As New dFLDSIQRatePattern
        Try
            CheckDuplicatePattern = objData.CheckDuplicatePattern(PLRNo, SDate, Rate)
            Exit Function

        Catch ex As Exception

            Throw LANVOVEXError(ex, "CheckDuplicate", g_modName)
        Finally

            objData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Compares each column of row 0 in rsMain, which holds the stored values, with the matching
    ''' property. For every difference it sets bDataChanged and adds an old/new entry to objHist
    ''' under change id 9999 and iBatchID. It must run before FillRs overwrites the row;
    ''' InsertUpdateRecord calls it only on its update path and only while neither blnPass nor
    ''' blnReject is set.
    ''' </summary>
    Private Sub RecordChanges()

        Dim c_ChangeId As Short = 9999
        Dim vOpMode As Object
        Dim k2_maintainRunningobj As bRunningNumbers
        Dim rstmp As DataTable
        Dim vFLDSIQBaseType As Short
        Dim vFLDSIQType As Short
        Dim vFLDSIQRate As Decimal
        Dim vStartingDate As Object
        Dim vEndingDate As Object
        Dim vEffectiveDate As Object
        Dim vClearDate As Object
        Dim vCreateDate As Object
        Dim vOperator As Integer
        Dim vSupervisor As Integer
        Dim vRemarks As String
        Dim vCorrectionOperator As Integer
        Dim vCorrectionSupervisor As Integer
        Dim vCorrectionDate As Object
        Dim vCorrectionRemark As String
        Dim vDescription As String
        Dim vAuthorised As Short
        Dim vStatus As Short
        Dim vMinRate, vMaxRate As Decimal

        Try
            ' The batch id is drawn once and then reused, so all changes from this instance share
            ' one batch.
            If Me.iBatchID = 0 Then
                k2_maintainRunningobj = New bRunningNumbers

                Me.iBatchID = k2_maintainRunningobj.NextNumber(EnumClass.RunningNumbersEnum.BatchID)
            End If

            If Me.objHist Is Nothing Then
                Me.objHist = New bChangeHistory
            End If
            ' The working date for change id 9999 becomes the change date of every entry added
            ' below.
            vOpMode = FetchWorkingDate(c_ChangeId)

            rstmp = rsMain

            'Fetch the current values
            With rstmp
                ' Null handling matches FillProperties, so a null column and a property holding
                ' the matching default compare equal and produce no entry.
                vFLDSIQBaseType = IIf(IsDBNull(.Rows(0)("FLDSIQBaseType")), 0, .Rows(0)("FLDSIQBaseType"))
                vFLDSIQType = IIf(IsDBNull(.Rows(0)("FLDSIQType")), 0, .Rows(0)("FLDSIQType"))
                vFLDSIQRate = IIf(IsDBNull(.Rows(0)("FLDSIQRate")), 0, .Rows(0)("FLDSIQRate"))
                vStartingDate = IIf(IsDBNull(.Rows(0)("StartingDate")), DBNull.Value, .Rows(0)("StartingDate"))
                vEndingDate = IIf(IsDBNull(.Rows(0)("EndingDate")), DBNull.Value, .Rows(0)("EndingDate"))
                vMinRate = IIf(IsDBNull(.Rows(0)("MinRate")), 0, .Rows(0)("MinRate"))
                vMaxRate = IIf(IsDBNull(.Rows(0)("MaxRate")), 0, .Rows(0)("MaxRate"))
                vEffectiveDate = IIf(IsDBNull(.Rows(0)("EffectiveDate")), DBNull.Value, .Rows(0)("EffectiveDate"))
                vClearDate = IIf(IsDBNull(.Rows(0)("ClearDate")), DBNull.Value, .Rows(0)("ClearDate"))
                vCreateDate = IIf(IsDBNull(.Rows(0)("CreateDate")), DBNull.Value, .Rows(0)("CreateDate"))
                vOperator = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                vSupervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                vRemarks = IIf(IsDBNull(.Rows(0)("Remarks")), "", .Rows(0)("Remarks"))
                vCorrectionOperator = IIf(IsDBNull(.Rows(0)("CorrectionOperator")), 0, .Rows(0)("CorrectionOperator"))
                vCorrectionSupervisor = IIf(IsDBNull(.Rows(0)("CorrectionSupervisor")), 0, .Rows(0)("CorrectionSupervisor"))
                vCorrectionDate = IIf(IsDBNull(.Rows(0)("CorrectionDate")), DBNull.Value, .Rows(0)("CorrectionDate"))
                vCorrectionRemark = IIf(IsDBNull(.Rows(0)("CorrectionRemark")), "", .Rows(0)("CorrectionRemark"))
                vAuthorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                vStatus = IIf(IsDBNull(.Rows(0)("status")), 0, .Rows(0)("status"))
                vDescription = IIf(IsDBNull(.Rows(0)("Description")), 0, .Rows(0)("Description"))

                'Commpare and record the changes
                If vFLDSIQBaseType <> Me.FLDSIQBaseType Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "FLDSIQBaseType", CStr(vFLDSIQBaseType), "Old FLDSIQBaseType : " & CStr(vFLDSIQBaseType), CStr(Me.FLDSIQBaseType), "New FLDSIQBaseType : " & CStr(Me.FLDSIQBaseType), Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                If vFLDSIQType <> Me.FLDSIQType Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "FLDSIQType", CStr(vFLDSIQType) & "", "Old FLDSIQType : " & CStr(vFLDSIQType) & "", CStr(Me.FLDSIQType) & "", "New FLDSIQType : " & CStr(Me.FLDSIQType) & "", Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                If vFLDSIQRate <> Me.FLDSIQRate Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "FLDSIQRate", CStr(vFLDSIQRate) & "", "Old FLDSIQRate : " & CStr(vFLDSIQRate) & "", CStr(Me.FLDSIQRate) & "", "New FLDSIQRate : " & CStr(Me.FLDSIQRate) & "", Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                ' Dates are compared as text, and DBNull.Value concatenated with text yields empty
                ' text, so two null dates compare equal while a null and a real date differ.
                If vStartingDate & "" <> Me.StartingDate & "" Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "StartingDate", CStr(vStartingDate & ""), CStr("Old Starting Date : " & vStartingDate & ""), CStr(Me.StartingDate & ""), CStr("New Starting Date : " & Me.StartingDate & ""), Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                If vEndingDate & "" <> Me.EndingDate & "" Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "EndingDate", CStr(vEndingDate & ""), CStr("Old Ending Date : " & vEndingDate & ""), CStr(Me.EndingDate & ""), CStr("New Ending Date : " & Me.EndingDate & ""), Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                If vMinRate <> Me.MinFLDSIQRate Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "MinRate", CStr(vMinRate) & "", "Old Min FLDSIQRate : " & CStr(vMinRate) & "", CStr(Me.MinFLDSIQRate) & "", "New Min FLDSIQRate : " & CStr(Me.MinFLDSIQRate) & "", Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                If vMaxRate <> Me.MaxFLDSIQRate Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "MaxRate", CStr(vMaxRate) & "", "Old Max FLDSIQRate : " & CStr(vMaxRate) & "", CStr(Me.MaxFLDSIQRate) & "", "New Max FLDSIQRate : " & CStr(Me.MaxFLDSIQRate) & "", Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                If vEffectiveDate & "" <> Me.EffectiveDate & "" Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "EffectiveDate", CStr(vEffectiveDate & ""), CStr("Old Effective Date : " & vEffectiveDate & ""), CStr(Me.EffectiveDate & ""), CStr("New Effective Date : " & Me.EffectiveDate & ""), Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                If vClearDate & "" <> Me.ClearDate & "" Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "ClearDate", CStr(vClearDate & ""), CStr("Old Clear Date : " & vClearDate & ""), CStr(Me.ClearDate & ""), CStr("New Clear Date : " & Me.ClearDate & ""), Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                If vCreateDate & "" <> Me.CreateDate & "" Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "CreateDate", CStr(vCreateDate & ""), CStr("Old Create Date : " & vCreateDate & ""), CStr(Me.CreateDate & ""), CStr("New Create Date : " & Me.CreateDate & ""), Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                If vOperator <> Me.Operator_Renamed Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "Operator", CStr(vOperator) & "", "Old Operator : " & CStr(vOperator) & "", CStr(Me.Operator_Renamed) & "", "New Operator : " & CStr(Me.Operator_Renamed) & "", Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                If vSupervisor <> Me.Supervisor Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "Supervisor", CStr(vSupervisor) & "", "Old Supervisor : " & CStr(vSupervisor) & "", CStr(Me.Supervisor) & "", "New Supervisor : " & CStr(Me.Supervisor) & "", Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                ' Remarks are compared as text; both FillProperties and the read above turn a null
                ' into empty text, so a null column against an empty Remarks property records
                ' nothing.
                If vRemarks <> Me.Remarks Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "Remarks", CStr(vRemarks) & "", "Old Remarks : " & CStr(vRemarks) & "", CStr(Me.Remarks) & "", "New Remarks : " & CStr(Me.Remarks) & "", Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                If vCorrectionOperator <> Me.CorrectionOperator Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "CorrectionOperator", CStr(vCorrectionOperator) & "", "Old Correction Operator : " & CStr(vCorrectionOperator) & "", CStr(Me.CorrectionOperator) & "", "New Correction Operator : " & CStr(Me.CorrectionOperator) & "", Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                If vCorrectionSupervisor <> Me.CorrectionSupervisor Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "CorrectionSupervisor", CStr(vCorrectionSupervisor) & "", "Old Correction Supervisor : " & CStr(vCorrectionSupervisor) & "", CStr(Me.CorrectionSupervisor) & "", "New Correction Supervisor : " & CStr(Me.CorrectionSupervisor) & "", Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                If vCorrectionDate & "" <> Me.CorrectionDate & "" Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "CorrectionDate", CStr(vCorrectionDate & ""), CStr("Old Correction Date : " & vCorrectionDate & ""), CStr(Me.CorrectionDate & ""), CStr("New Correction Date : " & Me.CorrectionDate & ""), Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                If vCorrectionRemark <> Me.CorrectionRemark Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "CorrectionRemark", CStr(vCorrectionRemark) & "", "Old Correction Remark : " & CStr(vCorrectionRemark) & "", CStr(Me.CorrectionRemark) & "", "New Correction Remark : " & CStr(Me.CorrectionRemark) & "", Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                ' On the PassReject path Authorised and Status do change, but the blnPass and
                ' blnReject flags keep this method from running there, so those changes are not
                ' logged here.
                If vAuthorised <> Me.Authorised Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "Authorised", CStr(vAuthorised) & "", "Old Authorised : " & CStr(vAuthorised) & "", CStr(Me.Authorised) & "", "New Authorised : " & CStr(Me.Authorised) & "", Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                If vStatus <> Me.Status Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "Status", CStr(vStatus) & "", "Old Status : " & CStr(vStatus) & "", CStr(Me.Status) & "", "New Status : " & CStr(Me.Status) & "", Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

                If vDescription <> Me.Description Then
                    Me.bDataChanged = True
                    Call objHist.AddChanges(c_ChangeId, Me.iBatchID, "FLDSIQRatePattern", "Description", CStr(vDescription) & "", "Old Description : " & CStr(vDescription) & "", CStr(Me.Description) & "", "New Description : " & CStr(Me.Description) & "", Me.FLDSIQType, 0, vOpMode, Me.Operator_Renamed, 0, 0, CorrectedNode, Me.StartingDate, Me.FLDSIQType, 0)
                End If

            End With
            rstmp = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        Finally
            ' objHist is cleared after every call, on success or failure, so a caller-supplied
            ' history object serves one call only and the next call creates a new one.
            Me.objHist = Nothing
            k2_maintainRunningobj = Nothing
        End Try

    End Sub

End Class
