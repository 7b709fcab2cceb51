' Keeps one PLR rate row in memory for a pattern and moves it between a DataTable and the public
' properties, reading and writing through the dPLRRate data class. GetRecord and
' GetRecordForRateChange load rsMain and copy its first row into the properties with
' FillProperties; InsertUpdateRecord copies the properties back with FillRs, saves them, and
' reloads. UpdateRateChange ends the current row one day before a new effective date and then
' saves the properties as the next row, while PassReject approves, deletes or reopens a row for a
' supervisor. RecordChanges writes change history field by field by comparing rsMain's first row
' with the properties, so it must run before FillRs overwrites that row. ChangeRateforFixedPLR and
' ChangeRateforOnlyPLR set each listed loan account's debit rate to the pattern rate plus the
' account margin and rebuild its repayment schedule.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Public Class bPLRRate
    Inherits BusinessCommon

    ' The name of this module for error-handling purposes
    ' (usually the same as the Public class-name).
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bPLRRate"
    ''' <summary>
    ''' The open ending date given to the current row of a pattern: on insert, on a rate change and
    ''' when a rejected row is reopened.
    ''' </summary>
    Private Const CSTPLRENDDATE As String = "31-Dec-9999"
    ''' <summary>
    ''' Backing fields for the public properties. FillProperties fills them from the first row of
    ''' rsMain, and FillRs writes them back into dr.
    ''' </summary>
    Private mvarPLRNo As Short
    Private mvarPLRRate As Decimal
    Private mvarMinPLRRate As Decimal
    Private mvarMaxPLRRate As Decimal
    ''' <summary>
    ''' The date fields are Object so that they can hold DBNull.Value from FillProperties, a Date,
    ''' or the text in CSTPLRENDDATE.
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
    Private mvarAuthorised As Short
    ''' <summary>
    ''' Set to True by UpdateRateChange just before it calls InsertUpdateRecord. InsertUpdateRecord
    ''' copies it into a local only on its insert path.
    ''' </summary>
    Private blnRateUpdate As Boolean
    ''' <summary>
    ''' blnPass and blnReject are set by PassReject. When either is True, the update path of
    ''' InsertUpdateRecord skips RecordChanges. Nothing in this class clears them, so they stay set
    ''' for the life of the instance.
    ''' </summary>
    Private blnPass As Boolean
    Private blnReject As Boolean
    ''' <summary>
    ''' Change-history batch number. RecordChanges takes it from bRunningNumbers only while it is
    ''' still 0 and then keeps it, so all entries written by one instance share one batch.
    ''' </summary>
    Private iBatchID As Integer
    ''' <summary>
    ''' Set to True by RecordChanges when any compared field differs.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Values the caller supplies for history entries. CorrectedOpr and CorrectedNode go into each
    ''' AddChanges entry, AuthoNode goes to UpdateChangeHistory in PassReject, and
    ''' CorrectedBranchCode is overwritten with 9999 by InsertUpdateRecord and RecordChanges.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer
    Public AuthoNode As Integer
    Public mvarmarginRate As Decimal
    ''' <summary>
    ''' Created on demand by RecordChanges and set back to Nothing in its Finally block, so each
    ''' RecordChanges call works with a fresh bChangeHistory.
    ''' </summary>
    Public objHist As bChangeHistory
    ''' <summary>
    ''' Result of the most recent load. Both FillProperties and RecordChanges read its first row.
    ''' InsertUpdateRecord treats Nothing as the signal to insert. The list methods
    ''' GetAllRecordForPatternNo, getListforRateChange and getListforOnlyPLRRateChange also replace
    ''' it.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs writes into: either a new row added to rsMain or rsMain's existing first
    ''' row, as chosen by InsertUpdateRecord.
    ''' </summary>
    Private dr As DataRow

    Public Property marginRate() As Decimal
        Get
            marginRate = mvarmarginRate
        End Get
        Set(ByVal Value As Decimal)
            mvarmarginRate = Value
        End Set
    End Property

    Public Property PLRRate() As Decimal
        Get
            PLRRate = mvarPLRRate
        End Get
        Set(ByVal Value As Decimal)
            mvarPLRRate = Value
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
    ''' Maps to the Operator column. FillRs writes 0 as DBNull, and FillProperties reads DBNull back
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

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property PLRNo() As Short
        Get
            PLRNo = mvarPLRNo
        End Get
        Set(ByVal Value As Short)
            mvarPLRNo = Value
        End Set
    End Property

    Public Property MinPLRRate() As Decimal
        Get
            MinPLRRate = mvarMinPLRRate
        End Get
        Set(ByVal Value As Decimal)
            mvarMinPLRRate = Value
        End Set
    End Property

    Public Property MaxPLRRate() As Decimal
        Get
            MaxPLRRate = mvarMaxPLRRate
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxPLRRate = Value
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

    ''' <summary>
    ''' Reads only row 0, so callers must first make sure rsMain has a row, as GetRecord and
    ''' GetRecordForRateChange do. Null numbers become 0, null text becomes "" and null dates stay
    ''' DBNull.Value. With Option Strict Off, each Object from IIf is converted implicitly to the
    ''' property's type; for example, a PLRRate column of 9.5 becomes the Decimal 9.5, and NULL
    ''' becomes 0.
    ''' </summary>
    Private Sub FillProperties()
        ' Purpose:  Code to load properties from the RS
        ' =======   Note: all fields must be NULL-checked

        Try

            PLRNo = IIf(IsDBNull(rsMain.Rows(0).Item("PLRNo")), 0, rsMain.Rows(0).Item("PLRNo"))
            PLRRate = IIf(IsDBNull(rsMain.Rows(0).Item("PLRRate")), 0, rsMain.Rows(0).Item("PLRRate"))
            ' Dates keep DBNull.Value rather than Nothing, so FillRs's IsNothing checks pass them
            ' through unchanged as DBNull.
            StartingDate = IIf(IsDBNull(rsMain.Rows(0).Item("StartingDate")), DBNull.Value, rsMain.Rows(0).Item("StartingDate"))
            EndingDate = IIf(IsDBNull(rsMain.Rows(0).Item("EndingDate")), DBNull.Value, rsMain.Rows(0).Item("EndingDate"))
            MinPLRRate = IIf(IsDBNull(rsMain.Rows(0).Item("MinRate")), 0, rsMain.Rows(0).Item("MinRate"))
            MaxPLRRate = IIf(IsDBNull(rsMain.Rows(0).Item("MaxRate")), 0, rsMain.Rows(0).Item("MaxRate"))
            EffectiveDate = IIf(IsDBNull(rsMain.Rows(0).Item("EffectiveDate")), DBNull.Value, rsMain.Rows(0).Item("EffectiveDate"))
            ClearDate = IIf(IsDBNull(rsMain.Rows(0).Item("ClearDate")), DBNull.Value, rsMain.Rows(0).Item("ClearDate"))
            CreateDate = IIf(IsDBNull(rsMain.Rows(0).Item("CreateDate")), DBNull.Value, rsMain.Rows(0).Item("CreateDate"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
            Remarks = IIf(IsDBNull(rsMain.Rows(0).Item("Remarks")), "", rsMain.Rows(0).Item("Remarks"))
            CorrectionOperator = IIf(IsDBNull(rsMain.Rows(0).Item("CorrectionOperator")), 0, rsMain.Rows(0).Item("CorrectionOperator"))
            CorrectionSupervisor = IIf(IsDBNull(rsMain.Rows(0).Item("CorrectionSupervisor")), 0, rsMain.Rows(0).Item("CorrectionSupervisor"))
            CorrectionDate = IIf(IsDBNull(rsMain.Rows(0).Item("CorrectionDate")), DBNull.Value, rsMain.Rows(0).Item("CorrectionDate"))
            CorrectionRemark = IIf(IsDBNull(rsMain.Rows(0).Item("CorrectionRemark")), "", rsMain.Rows(0).Item("CorrectionRemark"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised"))
            marginRate = IIf(IsDBNull(rsMain.Rows(0).Item("marginRate")), 0, rsMain.Rows(0).Item("marginRate"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes into dr, which InsertUpdateRecord must set first. Zero operator or supervisor ids and
    ''' empty remarks are stored as DBNull, so a value that was NULL, read as 0 or "", goes back as
    ''' NULL instead of 0 or "". Authorised and marginRate are written even when they are 0.
    ''' </summary>
    Private Sub FillRs()
        ' Purpose:  Fill the recordset with values to be written back.

        Try
            With rsMain
                dr.Item("PLRNo") = PLRNo
                dr.Item("PLRRate") = PLRRate
                dr.Item("StartingDate") = StartingDate
                dr.Item("EndingDate") = EndingDate
                ' Nothing becomes DBNull. A DBNull.Value that FillProperties put in the property
                ' is written through as it is.
                dr.Item("EffectiveDate") = IIf(IsNothing(EffectiveDate), DBNull.Value, EffectiveDate)
                dr.Item("MinRate") = MinPLRRate
                dr.Item("MaxRate") = MaxPLRRate
                dr.Item("ClearDate") = IIf(IsNothing(ClearDate), DBNull.Value, ClearDate)
                dr.Item("CreateDate") = IIf(IsNothing(CreateDate), DBNull.Value, CreateDate)
                ' Example: Operator_Renamed = 0 stores NULL, and Operator_Renamed = 105 stores
                ' 105.
                dr.Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                dr.Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                dr.Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
                dr.Item("CorrectionOperator") = IIf(CorrectionOperator = 0, DBNull.Value, CorrectionOperator)
                dr.Item("CorrectionSupervisor") = IIf(CorrectionSupervisor = 0, DBNull.Value, CorrectionSupervisor)
                dr.Item("CorrectionDate") = IIf(IsNothing(CorrectionDate), DBNull.Value, CorrectionDate)
                dr.Item("CorrectionRemark") = IIf(CorrectionRemark = "", DBNull.Value, CorrectionRemark)
                dr.Item("Authorised") = Authorised
                dr.Item("marginRate") = marginRate
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the query returns at least one row. Otherwise the result stays False
    ''' and the properties keep whatever an earlier load put there, although rsMain is still
    ''' replaced by the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal intPlrNo As Short, ByVal sDate As Object) As Boolean
        ' Purpose:  Reads a single record from the DB.
    
        Dim objData As Solroza.Banking.CBS.CBSData.dPLRRate
        objData = New Solroza.Banking.CBS.CBSData.dPLRRate
        Try
            rsMain = objData.GetRecord(intPlrNo, sDate, Nothing)
            If rsMain.Rows.Count <> 0 Then
                ' Only row 0 is copied, even if the query returns several rows.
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
    ''' Saves the properties as one row. The insert path builds a new row in rsMain, and the update
    ''' path edits rsMain's first row in place. FillRs then copies the properties into that row, the
    ''' data class saves the table, and FillProperties reloads the properties from row 0. The result
    ''' is whatever the data class's InsertUpdateRecord returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) _
                                  As Boolean

        Dim objData As Solroza.Banking.CBS.CBSData.dPLRRate
        objData = New Solroza.Banking.CBS.CBSData.dPLRRate

        Dim WorkingDate As New Object
        Dim rateupd As Boolean

        Try
            WorkingDate = gWorkingDateOfHO()
            ' The insert path is taken when nothing is loaded yet, even if an update was asked
            ' for. Because Or is used instead of OrElse, both sides are evaluated.
            If rsMain Is Nothing Or UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Loads rsMain through GetRecord so that NewRow below has the columns FillRs
                ' writes. The True/False result is ignored.
                GetRecord(0, DBNull.Value)
                CreateDate = WorkingDate
                rateupd = blnRateUpdate
                ' A new row always gets the open ending date, and its effective date is copied
                ' from StartingDate, so the caller must set StartingDate before inserting.
                EndingDate = CSTPLRENDDATE
                EffectiveDate = StartingDate
                ' The row is added to rsMain before FillRs fills it, so the table handed to the
                ' data class contains the new row.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                ' On update, row 0 is edited in place. RecordChanges must run before FillRs,
                ' because it reads the old values from this same row.
                dr = rsMain.Rows(0)
                ' Saves coming from PassReject skip field-level history; PassReject records its
                ' own entry through UpdateChangeHistory instead.
                If Not blnPass And Not blnReject Then
                    '__code for maintaining change-history
                    RecordChanges()
                End If
            End If
            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            '
            ' Finally, bring back the changes into the Class...
            FillProperties()
            ' A single summary history entry is written for inserts only, marked APPROVED, with
            ' the fixed code 9999 and StartingDate.
            If UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                CorrectedBranchCode = 9999
                ADDChangeHistory((CorrectedBranchCode), "PLRRate", "PLRNo", CStr((PLRNo)), "New PLRNo " & CStr((PLRNo)), PLRNo, 0, CorrectedOpr, CorrectedOpr, Solroza.Banking.CBS.Enums.EnumClass.ApprovedYesNoEnum.APPROVED, CorrectedNode, PLRNo, 0, StartingDate, Nothing, 0)
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Moves a pattern to a new rate. The caller sets the new row's properties (PLRRate,
    ''' StartingDate and the rest) before calling. The row that matches the pattern and date is
    ''' ended one day before vEffectiveFrom and saved. After that, this instance's properties are
    ''' saved through InsertUpdateRecord. Returns False when no row matches or when the first save
    ''' fails.
    ''' </summary>
    Public Function UpdateRateChange(ByVal intPatternCd As Short, ByVal vEffectiveFrom As Object) As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dPLRRate
        Dim dt As DataTable
        Dim objDuration As Object
        objData = New Solroza.Banking.CBS.CBSData.dPLRRate

        Try


            dt = objData.GetRecordByDateCondition(intPatternCd, vEffectiveFrom)
            If dt.Rows.Count > 0 Then
                objDuration = dt.Rows(0)("EndingDate")
                ' These values belong to the new row: an open ending date, and an effective date
                ' equal to StartingDate.
                EndingDate = CSTPLRENDDATE
                EffectiveDate = StartingDate
                ' Points rsMain at the old row so that RecordChanges compares the old row's values
                ' with the new properties. This is also the table that InsertUpdateRecord sees
                ' afterwards.
                rsMain = dt
                ' Runs before the EndingDate edit below, so the history records the row's stored
                ' ending date as the old value.
                RecordChanges()
                ' Example: vEffectiveFrom of 15-Mar gives the old row an ending date of 14-Mar.
                ' Under Option Strict Off, vEffectiveFrom must be convertible to a date, or
                ' DateAdd raises an error.
                dt.Rows(0)("EndingDate") = DateAdd(DateInterval.Day, -1, vEffectiveFrom)
                UpdateRateChange = objData.InsertUpdateRecord(dt)
                If UpdateRateChange Then
                    blnRateUpdate = True
                    ' The literal 1 is passed as the update mode, and rsMain is not Nothing here.
                    ' Whether InsertUpdateRecord then takes its insert path or its update path
                    ' depends on which DataUpdateEnum member has the value 1.
                    UpdateRateChange = Me.InsertUpdateRecord(1)
                End If
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateRateChange ", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same as GetRecord, but it uses the data class's date-condition query. The rate-change loops
    ''' call it on this instance to load PLRRate for an account's pattern. When nothing matches, the
    ''' result is False and the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecordForRateChange(ByVal intPatternCode As Short, ByVal vEffectiveFrom As Object) As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dPLRRate
        objData = New Solroza.Banking.CBS.CBSData.dPLRRate

        Try
            rsMain = objData.GetRecordByDateCondition(intPatternCode, vEffectiveFrom)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordForRateChange = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForRateChange", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Passes the data class's list straight through. Setting rs to Nothing in Finally does not
    ''' affect the caller, because the function result already holds the reference.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim objData As Solroza.Banking.CBS.CBSData.dPLRRate
        Dim rs As DataTable
        objData = New Solroza.Banking.CBS.CBSData.dPLRRate

        Try
            rs = objData.GetList()
            GetList = rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            objData = Nothing
            rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the data class's edit list through. On error, it reports the method name "GetList".
    ''' </summary>
    Public Function GetListForEdit() As DataTable
        Dim objData As Solroza.Banking.CBS.CBSData.dPLRRate
        Dim rs As DataTable
        objData = New Solroza.Banking.CBS.CBSData.dPLRRate

        Try
            rs = objData.GetListForEdit()
            GetListForEdit = rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            objData = Nothing
            rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Both filters default to 0 and are passed on unchanged. What 0 selects is decided by the data
    ''' class.
    ''' </summary>
    Public Function GetListForAuthorisation(Optional ByVal pBranchCode As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim objData As Solroza.Banking.CBS.CBSData.dPLRRate
        objData = New Solroza.Banking.CBS.CBSData.dPLRRate

        Try
            GetListForAuthorisation = objData.GetListForAuthorisation(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Supervisor action on one row, found by number and start date. PASS marks the row APPROVED.
    ''' On reject, an UNAPPROVED row (or one with 0) is deleted, a REJECTED row is deleted and the
    ''' loaded row is reopened as APPROVED with an open ending date, and any other state gets the
    ''' default authorisation value. In every found case the loaded row is then saved and a history
    ''' entry is updated. The result starts as True, so it stays True when the row is not found and
    ''' nothing is done.
    ''' </summary>
    Public Function PassReject(ByVal iSpr As Integer, ByVal intPlrNo As Short, _
                              ByVal vStartDate As Object, ByVal intPassReject As Solroza.Banking.CBS.Enums.EnumClass.TransactionPassRejectEnum) As Boolean
        Try
            PassReject = True
            ' GetRecord replaces rsMain, so the save below updates this exact row.
            If GetRecord(intPlrNo, vStartDate) = True Then
                If intPassReject = Solroza.Banking.CBS.Enums.EnumClass.TransactionPassRejectEnum.PASS Then
                    blnPass = True
                    Supervisor = iSpr
                    Authorised = Solroza.Banking.CBS.Enums.EnumClass.ApprovedYesNoEnum.APPROVED
                Else
                    blnReject = True
                    Supervisor = iSpr
                    ' With Option Strict Off, the comparison with "0" converts the text to a
                    ' number, so a stored 0 takes this branch as well.
                    If Authorised = Solroza.Banking.CBS.Enums.EnumClass.ApprovedYesNoEnum.UNAPPROVED Or Authorised = "0" Then
                        If DeleteRecord(intPlrNo, vStartDate, Solroza.Banking.CBS.Enums.EnumClass.ApprovedYesNoEnum.UNAPPROVED) Then
                            PassReject = True
                        Else
                            ' A later successful save sets the result back to True. A failed
                            ' delete therefore shows in the result only when the save also returns
                            ' False.
                            PassReject = False
                        End If
                    ElseIf Authorised = Solroza.Banking.CBS.Enums.EnumClass.ApprovedYesNoEnum.REJECTED Then
                        ' The delete's result is ignored on this branch.
                        DeleteRecord(intPlrNo, vStartDate, Solroza.Banking.CBS.Enums.EnumClass.ApprovedYesNoEnum.REJECTED)
                        Authorised = Solroza.Banking.CBS.Enums.EnumClass.ApprovedYesNoEnum.APPROVED
                        EndingDate = CSTPLRENDDATE
                    Else
                        Authorised = Solroza.Banking.CBS.Enums.EnumClass.ApprovedYesNoEnum.AUTHORISATIONTRANSACTIONDEFAULTVALUE
                    End If
                End If
                ' Because blnPass or blnReject is now True, this save skips RecordChanges. It
                ' always runs after the branch above, including after a delete.
                If Me.InsertUpdateRecord(Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Update) Then
                    PassReject = True
                End If
                'Update Change History
                UpdateChangeHistory(9999, "PLRRate", intPlrNo, iSpr, IIf(blnPass, 1, 0), AuthoNode, intPlrNo, Nothing, vStartDate)
            End If
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the data class's list of currently valid PLR rows for the given working date straight
    ''' through.
    ''' </summary>
    Public Function GetCurrentValidPLRList(ByVal vrWorkingDate As Object) As DataTable
        Dim objData As Solroza.Banking.CBS.CBSData.dPLRRate
        objData = New Solroza.Banking.CBS.CBSData.dPLRRate

        Try
            GetCurrentValidPLRList = objData.GetCurrentValidPLRList(vrWorkingDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrentValidPLRList", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns "" when the data class returns Nothing or no rows; otherwise it returns the
    ''' Description of the first row. The id is converted with CShort, so "12" becomes 12, while
    ''' non-numeric text raises an error that is wrapped like the others.
    ''' </summary>
    Public Function GetDescForPatternNo(ByVal pPatternId As String) As String
        Dim objData As Solroza.Banking.CBS.CBSData.dPLRRate
        Dim rs As DataTable
        objData = New Solroza.Banking.CBS.CBSData.dPLRRate

        Try
            rs = objData.GetDescForPatternNo(CShort(pPatternId), Nothing)
            GetDescForPatternNo = ""
            If IsNothing(rs) Then Exit Function
            If rs.Rows.Count > 0 Then
                GetDescForPatternNo = rs.Rows(0).Item("Description")
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDescForPatternNo", g_modName)
        Finally
            objData = Nothing
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Also replaces rsMain with the full list for the pattern, so a later update through
    ''' InsertUpdateRecord would edit that table's first row.
    ''' </summary>
    Public Function GetAllRecordForPatternNo(ByVal intPatternCd As Short) As DataTable
        Dim objData As Solroza.Banking.CBS.CBSData.dPLRRate

        objData = New Solroza.Banking.CBS.CBSData.dPLRRate

        Try
            rsMain = objData.GetAllRecordForPatternNo(intPatternCd, Nothing)
            GetAllRecordForPatternNo = rsMain
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllRecordForPatternNo", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Replaces rsMain as well as returning the list. ChangeRateforFixedPLR calls it on a separate
    ''' instance for this reason.
    ''' </summary>
    Public Function getListforRateChange(ByVal dtWorkingDate As Date) As DataTable
        Dim objData As Solroza.Banking.CBS.CBSData.dPLRRate
        objData = New Solroza.Banking.CBS.CBSData.dPLRRate

        Try
            rsMain = objData.getListforRateChange(dtWorkingDate)
            Return rsMain
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getListforRateChange", g_modName)
        Finally
            objData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same as getListforRateChange, but it uses the data class's only-PLR list query and also
    ''' replaces rsMain.
    ''' </summary>
    Public Function getListforOnlyPLRRateChange(ByVal dtWorkingDate As Date) As DataTable
        Dim objData As Solroza.Banking.CBS.CBSData.dPLRRate
        objData = New Solroza.Banking.CBS.CBSData.dPLRRate

        Try
            rsMain = objData.getListforOnlyPLRRateChange(dtWorkingDate)
            Return rsMain
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getListforOnlyPLRRateChange", g_modName)
        Finally
            objData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' The parameter shadows the PLRNo property, so the value checked is the argument, not the
    ''' loaded row's number.
    ''' </summary>
    Public Function CheckDuplicatePattern(ByVal PLRNo As Short) As Boolean
        ' Purpose:  Checks whether a record exists matching
        ' =======   the given unique index

        Dim objData As New Solroza.Banking.CBS.CBSData.dPLRRate
        Try
            Return objData.CheckDuplicatePattern(PLRNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' sDate is typed Date, so under Option Strict Off the Object start date from PassReject is
    ''' converted on the call, and a value that cannot convert raises an error. On error, it reports
    ''' the name "CheckDuplicate".
    ''' </summary>
    Protected Function DeleteRecord(ByVal intPlrNo As Short, ByVal sDate As Date, ByVal status As Short) As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dPLRRate
        objData = New Solroza.Banking.CBS.CBSData.dPLRRate
        Try
            Return objData.DeleteRecord(intPlrNo, sDate, status)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each field that differs between row 0 of rsMain and the matching property produces one
    ''' AddChanges entry. Every entry carries the batch iBatchID, the working date for code 9999,
    ''' CorrectedOpr and CorrectedNode, and is keyed by PLRNo and StartingDate. The old values use
    ''' the same null defaults as FillProperties, so a NULL column and a property of 0 or "" compare
    ''' as equal and produce no entry.
    ''' </summary>
    Private Sub RecordChanges()
        ' Compares old values in the recordset (i.e. privately-held) vs.
        ' new values held in the properties and, for those that
        ' differ, add entries to the change-history table.

        ' NOTE: As the change-history class re-connects to the database
        '       this flushes the initial recordset.
        '       So *populate the change-hist class only at the end*!

        Dim DateVar As Object
        Dim oldCorrectionDate As Object
        Dim oldCorrectionOperator As Integer
        Dim oldEffectiveDate As Object
        Dim oldClearDate As Object
        Dim oldCreateDate As Object

        Dim objBatch As bRunningNumbers
        Dim oldOperator As Integer, oldSupervisor As Integer
        Dim oldRemarks As String
        Dim oldCorrectionSupervisor As Integer
        Dim oldCorrectionRemark As String
        Dim oldStartingDate As Object
        Dim oldEndingDate As Object
        Dim oldMinRate As Decimal
        Dim oldMaxRate As Decimal
        Dim oldPLRNo As Short
        Dim oldPLRRate As Decimal
        Dim oldAuthorised As Short
        Dim oldmarginRate As Decimal
        Try
            ' A batch number is drawn only once per instance. Later calls add to the same batch.
            If iBatchID = 0 Then
                objBatch = New bRunningNumbers
                iBatchID = objBatch.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            End If

            If objHist Is Nothing Then
                objHist = New bChangeHistory
            End If
            CorrectedBranchCode = 9999
            ' DateVar is stored as the change date of every entry in this call.
            DateVar = FetchWorkingDate(CorrectedBranchCode)

            ' Reads row 0 of rsMain, so it must run before FillRs writes the new values into that
            ' row.
            With rsMain
                oldPLRNo = IIf(IsDBNull(.Rows(0).Item("PLRNo")), 0, .Rows(0).Item("PLRNo"))
                oldPLRRate = IIf(IsDBNull(.Rows(0).Item("PLRRate")), 0, .Rows(0).Item("PLRRate"))
                oldStartingDate = IIf(IsDBNull(.Rows(0).Item("StartingDate")), DBNull.Value, .Rows(0).Item("StartingDate"))
                oldEndingDate = IIf(IsDBNull(.Rows(0).Item("EndingDate")), DBNull.Value, .Rows(0).Item("EndingDate"))
                oldMinRate = IIf(IsDBNull(.Rows(0).Item("MinRate")), 0, .Rows(0).Item("MinRate"))
                oldMaxRate = IIf(IsDBNull(.Rows(0).Item("MaxRate")), 0, .Rows(0).Item("MaxRate"))
                oldEffectiveDate = IIf(IsDBNull(.Rows(0).Item("EffectiveDate")), DBNull.Value, .Rows(0).Item("EffectiveDate"))
                oldClearDate = IIf(IsDBNull(.Rows(0).Item("ClearDate")), DBNull.Value, .Rows(0).Item("ClearDate"))
                oldCreateDate = IIf(IsDBNull(.Rows(0).Item("CreateDate")), DBNull.Value, .Rows(0).Item("CreateDate"))
                oldOperator = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                oldSupervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                oldRemarks = IIf(IsDBNull(.Rows(0).Item("Remarks")), "", .Rows(0).Item("Remarks"))
                oldCorrectionOperator = IIf(IsDBNull(.Rows(0).Item("CorrectionOperator")), 0, .Rows(0).Item("CorrectionOperator"))
                oldCorrectionSupervisor = IIf(IsDBNull(.Rows(0).Item("CorrectionSupervisor")), 0, .Rows(0).Item("CorrectionSupervisor"))
                oldCorrectionDate = IIf(IsDBNull(.Rows(0).Item("CorrectionDate")), DBNull.Value, .Rows(0).Item("CorrectionDate"))
                oldCorrectionRemark = IIf(IsDBNull(.Rows(0).Item("CorrectionRemark")), "", .Rows(0).Item("CorrectionRemark"))
                oldAuthorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                oldmarginRate = IIf(IsDBNull(.Rows(0).Item("marginRate")), 0, .Rows(0).Item("marginRate"))
            End With

            ' Example: old PLRRate 8.5 and property 9.0 produce an entry with old text "8.5", new
            ' text "9.0" and the labels "Old PLR RATE : 8.5" and "New PLR RATE : 9.0".
            If oldPLRNo <> PLRNo Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "PLRNo", CStr(oldPLRNo), "Old PLR No : " & CStr(oldPLRNo), CStr(PLRNo), "New PLRno : " & CStr(PLRNo), PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

            If oldPLRRate <> PLRRate Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "PLRRate", oldPLRRate & "", "Old PLR RATE : " & oldPLRRate & "", PLRRate & "", "New PLR RATE : " & PLRRate & "", PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

            ' Dates are compared as their string forms after & "", not as date values, so a Date
            ' and date text differ whenever their text differs.
            If (oldStartingDate & "") <> (StartingDate & "") Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "StartingDate", oldStartingDate & "", "Old Starting Date : " & oldStartingDate & "", StartingDate & "", "New Starting Date : " & StartingDate & "", PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

            If (oldEndingDate & "") <> (EndingDate & "") Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "EndingDate", oldEndingDate & "", "Old Ending Date : " & oldEndingDate & "", EndingDate & "", "New Ending Date : " & EndingDate & "", PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

            If oldMinRate <> MinPLRRate Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "MinRate", oldMinRate & "", "Old Min PLRRate : " & oldMinRate & "", MinPLRRate & "", "New Min PLRRate : " & MinPLRRate & "", PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

            If oldMaxRate <> MaxPLRRate Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "MaxRate", oldMaxRate & "", "Old Max PLRRate : " & oldMaxRate & "", MaxPLRRate & "", "New Max PLRRate : " & MaxPLRRate & "", PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

            If (oldEffectiveDate & "") <> (EffectiveDate & "") Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "EffectiveDate", oldEffectiveDate & "", "Old Effective Date : " & oldEffectiveDate & "", EffectiveDate & "", "New Effective Date : " & EffectiveDate & "", PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

            If (oldClearDate & "") <> (ClearDate & "") Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "ClearDate", oldClearDate & "", "Old Clear Date : " & oldClearDate & "", ClearDate & "", "New Clear Date : " & ClearDate & "", PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

            If (oldCreateDate & "") <> (CreateDate & "") Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "CreateDate", oldCreateDate & "", "Old Create Date : " & oldCreateDate & "", CreateDate & "", "New Create Date : " & CreateDate & "", PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

            If oldOperator <> Operator_Renamed Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "Operator", oldOperator & "", "Old Operator : " & oldOperator & "", Operator_Renamed & "", "New Operator : " & Operator_Renamed & "", PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

            If oldSupervisor <> Me.Supervisor Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "Supervisor", oldSupervisor & "", "Old Supervisor : " & oldSupervisor & "", Me.Supervisor & "", "New Supervisor : " & Me.Supervisor & "", PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

            If oldRemarks <> Me.Remarks Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "Remarks", oldRemarks & "", "Old Remarks : " & oldRemarks & "", Me.Remarks & "", "New Remarks : " & Me.Remarks & "", PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

            If oldCorrectionOperator <> Me.CorrectionOperator Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "CorrectionOperator", oldCorrectionOperator & "", "Old Correction Operator : " & oldCorrectionOperator & "", Me.CorrectionOperator & "", "New Correction Operator : " & Me.CorrectionOperator & "", PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

            If oldCorrectionSupervisor <> Me.CorrectionSupervisor Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "CorrectionSupervisor", oldCorrectionSupervisor & "", "Old Correction Supervisor : " & oldCorrectionSupervisor & "", Me.CorrectionSupervisor & "", "New Correction Supervisor : " & Me.CorrectionSupervisor & "", PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

            If (oldCorrectionDate & "") <> (Me.CorrectionDate & "") Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "CorrectionDate", oldCorrectionDate & "", "Old Correction Date : " & oldCorrectionDate & "", Me.CorrectionDate & "", "New Correction Date : " & Me.CorrectionDate & "", PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

            If oldCorrectionRemark <> Me.CorrectionRemark Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "CorrectionRemark", oldCorrectionRemark & "", "Old Correction Remark : " & oldCorrectionRemark & "", Me.CorrectionRemark & "", "New Correction Remark : " & Me.CorrectionRemark & "", PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

            ' Catches approval-state changes on ordinary updates. Saves from PassReject never
            ' reach here, because InsertUpdateRecord skips RecordChanges for them.
            If oldAuthorised <> Me.Authorised Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "Authorised", oldAuthorised & "", "Old Authorised : " & oldAuthorised & "", Me.Authorised & "", "New Authorised : " & Me.Authorised & "", PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

            If oldmarginRate <> Me.marginRate Then
                bDataChanged = True
                objHist.AddChanges(Me.CorrectedBranchCode, Me.iBatchID, "PLRRate", "marginRate", oldmarginRate & "", "Old marginRate : " & oldmarginRate & "", Me.marginRate & "", "New marginRate : " & Me.marginRate & "", PLRNo, 0, DateVar, CorrectedOpr, 0, 0, CorrectedNode, StartingDate, PLRNo, 0, Nothing, Nothing)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        Finally
            ' Releasing objHist here means the next call creates a new bChangeHistory, while
            ' iBatchID is kept.
            objHist = Nothing
            objBatch = Nothing
        End Try
    End Sub

    ' algo for changing interest rate according to the PLR rate change
    Public Function ChangeRateforFixedPLR(ByVal dtWorkingDate As Date, ByVal intOperatorId As Integer) As Boolean
        ' Handles each account listed by getListforRateChange for the working date, in this order.
        ' It loads the account and this instance's PLR row for the account's pattern, then sets
        ' the debit rate to PLRRate plus the account's margin and saves it. Next it marks the
        ' account unauthorised, updates loan details, checks the schedule, records changes to the
        ' instalment count and EMI, regenerates the schedule and posts an alert. If
        ' isValidLoanRepSchd fails, the function leaves the loop, so the remaining accounts are
        ' not processed.
        Dim objhistory As New bChangeHistory
        Dim objData As Solroza.Banking.CBS.CBSData.dDailytransactions = New Solroza.Banking.CBS.CBSData.dDailytransactions
        Dim objData2 As Solroza.Banking.CBS.CBSData.dLoanDetails = New Solroza.Banking.CBS.CBSData.dLoanDetails
        Try
            ' The list comes from a separate instance so that it does not replace this instance's
            ' rsMain. The per-account GetRecordForRateChange calls below do replace it.
            Dim objDetails As New bPLRRate
            Dim dt As DataTable = objDetails.getListforRateChange(dtWorkingDate)
            Dim i As Integer
            Dim lngAcno As Long
            Dim objAccount As bAccounts
            Dim bRateChanged As Boolean
            Dim iInstNo As Integer
            Dim iRateType As Integer
            Dim lngTrnBatchId As Long
            Dim decFirstInstalmentAmount As Decimal, decLastInstalmentAmount As Decimal
            Dim decDivisor As Decimal, decOverdueAmount As Decimal
            Dim decActualEMI As Decimal, iActualNoOfInst As Integer
            Dim decNewAdvance As Decimal, iNewNoInst As Integer
            Dim objRunningNos As bRunningNumbers
            For i = 0 To dt.Rows.Count - 1
                ' Acno is read through GetDoubleValue and then converted to Long.
                lngAcno = CLng(GetDoubleValue(dt.Rows(i).Item("Acno")))
                ' Exception of unset object reference wrt change of rate at HO level resolved
                objAccount = New bAccounts
                objAccount.NewAccountInitialise()
                If objAccount.GetRecord(lngAcno, Nothing, 0, 0, True, True) Then
                    ' Loads into this instance and ignores the result. If no PLR row matches,
                    ' PLRRate keeps the value from the previous account.
                    GetRecordForRateChange(objAccount.AccountMaster.PLRPattern, dtWorkingDate)
                    If objAccount.GetInterestDetailsRecord(Enums.EnumClass.AccountGetOptionsEnum.FOREDIT, _
                                                                iRateType, lngAcno, Nothing) Then
                        If Not objAccount.IsValidAccount Then
                            ' Skips everything else for this account and continues at NextAc.
                            GoTo NextAc
                        End If
                        ' True when a debit rate row already exists for the working date.
                        ' SaveInterestDetails then modifies it; otherwise it adds one.
                        bRateChanged = objAccount.InterestRates.GetRecord(lngAcno, Enums.EnumClass.InterestRateTypeEnum.DebitInterestRate, dtWorkingDate)

                        objAccount.LastCorrectionOpr = intOperatorId
                        With objAccount.InterestRates
                            .Amount1 = GetDecimalValue(999999999.0)
                            ' Example: PLRRate 9.50 plus PLRMarginRate 1.25 gives Rate1 = 10.75.
                            .Rate1 = PLRRate + objAccount.AccountMaster.PLRMarginRate
                        End With
                        Call objAccount.SaveInterestDetails(IIf(bRateChanged = False, Enums.EnumClass.AcAddEditEnum.ADD, Enums.EnumClass.AcAddEditEnum.Modify), Enums.EnumClass.InterestRateTypeEnum.DebitInterestRate, Nothing, dtWorkingDate, dtWorkingDate, False)
                        ' Runs for each account that reaches this point, with Acno joined into the
                        ' SQL text and a 180-second value passed with it.
                        objData2.executeQueryNew("Update accounts set authorised =0 where acno =" & objAccount.Acno, True, 180)
                        ' The due principal from the schedule is stored in RecPrinciple and passed
                        ' to isValidLoanRepSchd and GenerateNewSchd below.
                        decOverdueAmount = objAccount.LoanDetails.GetDuePrincipleFromSch(objAccount.Acno, dtWorkingDate)
                        objAccount.LoanDetails.RecPrinciple = decOverdueAmount
                        ' calculation of advance amount for loan roll over n rate change
                        iActualNoOfInst = objAccount.LoanDetails.NumberOfInst
                        decActualEMI = objAccount.LoanDetails.InstalmentAmount
                        ' Instalments still to run. Example: 60 in total with 12 paid gives 48.
                        iNewNoInst = objAccount.LoanDetails.NumberOfInst - objAccount.LoanDetails.PaidInstalment
                        objAccount.LoanDetails.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                        ' calculation of new EMI

                        If Not objAccount.isValidLoanRepSchd(objAccount.Acno, iNewNoInst, decNewAdvance, _
                                           1, decFirstInstalmentAmount, iInstNo, _
                                           decLastInstalmentAmount, _
                                            True, objAccount.LoanDetails.InstallmentType, True, decOverdueAmount, GetDecimalValue(decDivisor)) Then
                            ' Leaves the function without processing the accounts that remain in
                            ' the list.
                            Exit Function
                        End If
                        ' Failures while writing this history are ignored, so schedule
                        ' regeneration still goes ahead.
                        Try
                            ' A new batch number is taken only when the count or the EMI changed,
                            ' and both entries below share it. When neither changed, nothing is
                            ' written.
                            If iActualNoOfInst <> iInstNo OrElse decActualEMI <> decFirstInstalmentAmount Then
                                objRunningNos = New bRunningNumbers
                                lngTrnBatchId = objRunningNos.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
                            End If
                            If iActualNoOfInst <> iInstNo Then
                                objhistory.AddChanges(objAccount.BranchCode, lngTrnBatchId, "loandetails", "numberofinst", iActualNoOfInst, "Old number of installment:" & iActualNoOfInst, iInstNo, "New Number of Installment :" & iInstNo, objAccount.Acno, 0, dtWorkingDate, intOperatorId, 0, 0, 0, DBNull.Value, objAccount.Acno, 0, Nothing, Nothing)
                            End If
                            If decActualEMI <> decFirstInstalmentAmount Then
                                objhistory.AddChanges(objAccount.BranchCode, lngTrnBatchId, "loandetails", "instalmentamount", decActualEMI, "Old installment Amount:" & decActualEMI, decFirstInstalmentAmount, "New Installment Amount:" & decFirstInstalmentAmount, objAccount.Acno, 0, dtWorkingDate, intOperatorId, 0, 0, 0, DBNull.Value, objAccount.Acno, 0, Nothing, Nothing)
                            End If
                        Catch ex As Exception

                        End Try
                        ' The account's rows are deleted from LoanRepaySchHistory, and
                        ' SaveLoanRepaySchHistory is called, before GenerateNewSchd runs, so the
                        ' save happens before the new schedule is generated.
                        objData2.executeQueryNew("Delete from LoanRepaySchHistory where acno =" & objAccount.Acno, True, 180)
                        Dim objtrn As New Solroza.Banking.CBS.CBSData.dTrnWrittenOff
                        objtrn.SaveLoanRepaySchHistory(objAccount.Acno)
                        With objAccount.LoanDetails
                            ' The new schedule starts at the instalment after the due one.
                            ' Example: DueInstalment 0 starts at 1, and DueInstalment 7 starts at
                            ' 8.
                            .GenerateNewSchd(.Acno, IIf(.DueInstalment = 0, 1, .DueInstalment + 1), intOperatorId, True, Nothing, 0, True, decOverdueAmount)
                        End With

                        Dim strRemarks As String
                        Try
                            ' Rate1 is shown with two decimals; for example, 10.75 appears as
                            ' "10.75".
                            strRemarks = "Debit Interest Rate of a/c " & objAccount.Acno & " will be changed to " & Val(objAccount.InterestRates.Rate1).ToString("0.00") & " w.e.f " & dtWorkingDate & " and new number of installments are : " & iInstNo & " and new installment amount is  :" & decFirstInstalmentAmount

                            ' The alert is posted as UNAPPROVED with the new EMI as its amount.
                            ' Any failure here is ignored, so the loop continues.
                            objData.MarkEntryInAlertPoolForWithoutTrnAmount(objAccount.Acno, decFirstInstalmentAmount, Enums.EnumClass.ApprovedYesNoEnum.UNAPPROVED, dtWorkingDate, 0, intOperatorId, Now, "", "", 0, False, Nothing, True, strRemarks)
                        Catch ex As Exception

                        End Try
                    End If
                End If
' Target of the GoTo for accounts that fail the validity check.
NextAc:
            Next

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChangeRateforFixedFloat", "")
        End Try

    End Function

    ''' <summary>
    ''' Follows ChangeRateforFixedPLR step for step; only the account list differs, coming from
    ''' getListforOnlyPLRRateChange. A change to the per-account steps in one method does not reach
    ''' the other.
    ''' </summary>
    Public Function ChangeRateforOnlyPLR(ByVal dtWorkingDate As Date, ByVal intOperatorId As Integer) As Boolean
        Dim objhistory As New bChangeHistory
        Dim objData As Solroza.Banking.CBS.CBSData.dDailytransactions = New Solroza.Banking.CBS.CBSData.dDailytransactions
        Dim objData2 As Solroza.Banking.CBS.CBSData.dLoanDetails = New Solroza.Banking.CBS.CBSData.dLoanDetails
        Try
            Dim objDetails As New bPLRRate
            ' A separate instance is used for the list, so this instance's rsMain is left for
            ' GetRecordForRateChange below.
            Dim dt As DataTable = objDetails.getListforOnlyPLRRateChange(dtWorkingDate)
            Dim i As Integer
            Dim lngAcno As Long
            Dim objAccount As bAccounts
            Dim bRateChanged As Boolean
            Dim iInstNo As Integer
            Dim iRateType As Integer
            Dim lngTrnBatchId As Long
            Dim decFirstInstalmentAmount As Decimal, decLastInstalmentAmount As Decimal
            Dim decDivisor As Decimal, decOverdueAmount As Decimal
            Dim decActualEMI As Decimal, iActualNoOfInst As Integer
            Dim decNewAdvance As Decimal, iNewNoInst As Integer
            Dim objRunningNos As bRunningNumbers
            For i = 0 To dt.Rows.Count - 1
                lngAcno = CLng(GetDoubleValue(dt.Rows(i).Item("Acno")))
                ' Exception of unset object reference wrt change of rate at HO level resolved
                objAccount = New bAccounts
                objAccount.NewAccountInitialise()
                If objAccount.GetRecord(lngAcno, Nothing, 0, 0, True, True) Then
                    ' Loads PLRRate into this instance. The result is ignored, so an unmatched
                    ' pattern keeps the previous account's rate.
                    GetRecordForRateChange(objAccount.AccountMaster.PLRPattern, dtWorkingDate)
                    If objAccount.GetInterestDetailsRecord(Enums.EnumClass.AccountGetOptionsEnum.FOREDIT, _
                                                                iRateType, lngAcno, Nothing) Then
                        If Not objAccount.IsValidAccount Then
                            GoTo NextAc
                        End If
                        bRateChanged = objAccount.InterestRates.GetRecord(lngAcno, Enums.EnumClass.InterestRateTypeEnum.DebitInterestRate, dtWorkingDate)

                        objAccount.LastCorrectionOpr = intOperatorId
                        With objAccount.InterestRates
                            .Amount1 = GetDecimalValue(999999999.0)
                            ' The new debit rate is the pattern rate plus the account margin, for
                            ' example 9.50 + 1.25 = 10.75.
                            .Rate1 = PLRRate + objAccount.AccountMaster.PLRMarginRate
                        End With
                        Call objAccount.SaveInterestDetails(IIf(bRateChanged = False, Enums.EnumClass.AcAddEditEnum.ADD, Enums.EnumClass.AcAddEditEnum.Modify), Enums.EnumClass.InterestRateTypeEnum.DebitInterestRate, Nothing, dtWorkingDate, dtWorkingDate, False)
                        objData2.executeQueryNew("Update accounts set authorised =0 where acno =" & objAccount.Acno, True, 180)
                        decOverdueAmount = objAccount.LoanDetails.GetDuePrincipleFromSch(objAccount.Acno, dtWorkingDate)
                        objAccount.LoanDetails.RecPrinciple = decOverdueAmount
                        ' calculation of advance amount for loan roll over n rate change
                        iActualNoOfInst = objAccount.LoanDetails.NumberOfInst
                        decActualEMI = objAccount.LoanDetails.InstalmentAmount
                        iNewNoInst = objAccount.LoanDetails.NumberOfInst - objAccount.LoanDetails.PaidInstalment
                        objAccount.LoanDetails.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                        ' calculation of new EMI

                        If Not objAccount.isValidLoanRepSchd(objAccount.Acno, iNewNoInst, decNewAdvance, _
                                           1, decFirstInstalmentAmount, iInstNo, _
                                           decLastInstalmentAmount, _
                                            True, objAccount.LoanDetails.InstallmentType, True, decOverdueAmount, GetDecimalValue(decDivisor)) Then
                            ' Leaves the function on the first account whose schedule check fails,
                            ' without processing the accounts after it.
                            Exit Function
                        End If
                        Try
                            ' A batch number is drawn only when the instalment count or the EMI
                            ' changed, and both history entries use it.
                            If iActualNoOfInst <> iInstNo OrElse decActualEMI <> decFirstInstalmentAmount Then
                                objRunningNos = New bRunningNumbers
                                lngTrnBatchId = objRunningNos.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
                            End If
                            If iActualNoOfInst <> iInstNo Then
                                objhistory.AddChanges(objAccount.BranchCode, lngTrnBatchId, "loandetails", "numberofinst", iActualNoOfInst, "Old number of installment:" & iActualNoOfInst, iInstNo, "New Number of Installment :" & iInstNo, objAccount.Acno, 0, dtWorkingDate, intOperatorId, 0, 0, 0, DBNull.Value, objAccount.Acno, 0, Nothing, Nothing)
                            End If
                            If decActualEMI <> decFirstInstalmentAmount Then
                                objhistory.AddChanges(objAccount.BranchCode, lngTrnBatchId, "loandetails", "instalmentamount", decActualEMI, "Old installment Amount:" & decActualEMI, decFirstInstalmentAmount, "New Installment Amount:" & decFirstInstalmentAmount, objAccount.Acno, 0, dtWorkingDate, intOperatorId, 0, 0, 0, DBNull.Value, objAccount.Acno, 0, Nothing, Nothing)
                            End If
                        Catch ex As Exception

                        End Try
                        objData2.executeQueryNew("Delete from LoanRepaySchHistory where acno =" & objAccount.Acno, True, 180)
                        Dim objtrn As New Solroza.Banking.CBS.CBSData.dTrnWrittenOff
                        objtrn.SaveLoanRepaySchHistory(objAccount.Acno)
                        With objAccount.LoanDetails
                            ' Regeneration starts at 1 when DueInstalment is 0, otherwise at
                            ' DueInstalment + 1.
                            .GenerateNewSchd(.Acno, IIf(.DueInstalment = 0, 1, .DueInstalment + 1), intOperatorId, True, Nothing, 0, True, decOverdueAmount)
                        End With

                        Dim strRemarks As String
                        Try
                            strRemarks = "Debit Interest Rate of a/c " & objAccount.Acno & " will be changed to " & Val(objAccount.InterestRates.Rate1).ToString("0.00") & " w.e.f " & dtWorkingDate & " and new number of installments are : " & iInstNo & " and new installment amount is  :" & decFirstInstalmentAmount

                            ' Alert failures are ignored so that the remaining accounts are still
                            ' processed.
                            objData.MarkEntryInAlertPoolForWithoutTrnAmount(objAccount.Acno, decFirstInstalmentAmount, Enums.EnumClass.ApprovedYesNoEnum.UNAPPROVED, dtWorkingDate, 0, intOperatorId, Now, "", "", 0, False, Nothing, True, strRemarks)
                        Catch ex As Exception

                        End Try
                    End If
                End If
NextAc:
            Next

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChangeRateforFixedFloat", "")
        End Try

    End Function

End Class
