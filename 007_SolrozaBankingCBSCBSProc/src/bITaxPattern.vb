' Keeps one ITAX pattern record in memory as properties, loads it through the dITAXPattern data
' class, saves it back and writes field-level change history. A lookup method fills the shared
' rsMain table and, when a row is found, FillProperties copies row 0 into the properties. Callers
' then change the properties and call InsertUpdateRecord. On insert it adds a new row and logs one
' history entry after the save; on update RecordChanges first logs every field that differs from
' the stored row. Then FillRs writes the properties into row 0 and the data class saves the table.
' UpdateRateChange and PassReject build on this same load-then-save sequence, so a record must be
' loaded before any non-insert save.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility

Imports Solroza.Banking.CBS.Enums
Imports System.Data.SqlClient
Public Class bITaxPattern
    Inherits BusinessCommon
    
    ''' <summary>
    ''' Module name passed, together with the method name, to LANVOVEXError by every exception
    ''' handler in this class.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bITaxPattern"
    ''' <summary>
    ''' Ending date given to every inserted pattern: it stays open until a rate change ends it the
    ''' day before the next one. It is converted with CDate when assigned.
    ''' </summary>
    Const CSTITAXENDDATE As String = "31-Dec-9999"
    ''' <summary>
    ''' Pattern number; the data-layer lookups take it together with a date, and each history entry
    ''' written by this class carries it.
    ''' </summary>
    Private mvarITAXNo As Short 'local copy

    Private mvarITAXRate As Decimal 'local copy
    Private mvarMinITAXRate As Decimal 'local copy
    Private mvarMaxITAXRate As Decimal 'local copy
    ''' <summary>
    ''' Dates are held as Object so they can carry a Date, DBNull.Value or, after UpdateRateChange,
    ''' the text of the end-date constant.
    ''' </summary>
    Private mvarStartingDate As Object 'local copy
    Private mvarEndingDate As Object 'local copy
    Private mvarEffectiveDate As Object 'local copy
    Private mvarClearDate As Object 'local copy
    ''' <summary>
    ''' Operator, Supervisor and the two correction ids use 0 for "none": FillRs writes 0 as DBNull
    ''' and FillProperties reads DBNull back as 0, so the value survives a round trip.
    ''' </summary>
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarRemarks As String 'local copy
    Private mvarCreateDate As Object 'local copy
    Private mvarCorrectionOperator As Integer 'local copy
    Private mvarCorrectionSupervisor As Integer 'local copy
    Private mvarCorrectionDate As Object 'local copy
    Private mvarCorrectionRemark As String 'local copy
    ''' <summary>
    ''' This class sets 0 on insert, 1 when a record is passed and 9 when it is rejected.
    ''' </summary>
    Private mvarAuthorised As Short 'local copy
    Private mvarDescription As String 'local copy

    Private mvarLimit As Decimal 'local copy
    ''' <summary>
    ''' Set True by UpdateRateChange and never cleared in this class.
    ''' </summary>
    Private blnRateUpdate As Boolean
    Private blnPass As Boolean
    Private blnReject As Boolean
    ''' <summary>
    ''' Stays 0 until RecordChanges first runs. After that it keeps the fetched number, so every
    ''' change entry from one instance shares a single batch id.
    ''' </summary>
    Private iBatchID As Integer
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Operator id written into every change-history entry this class records, both as operator and
    ''' as supervisor.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    ''' <summary>
    ''' When this is 0, RecordChanges and the insert path of InsertUpdateRecord overwrite it with
    ''' 9999 before using it.
    ''' </summary>
    Public CorrectedBranchCode As Integer
    ''' <summary>
    ''' Created on demand by RecordChanges and set back to Nothing in its Finally block, so each
    ''' call starts with a fresh bChangeHistory.
    ''' </summary>
    Public objHist As bChangeHistory

    ''' <summary>
    ''' Table from the latest lookup or save. Every read and write in this class touches only
    ''' Rows(0).
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs last wrote into. It is always rsMain.Rows(0) once FillRs has run.
    ''' </summary>
    Private dr As DataRow
    Public Property ITAXRate() As Decimal
        Get
            ITAXRate = mvarITAXRate
        End Get
        Set(ByVal value As Decimal)
            mvarITAXRate = value
        End Set
    End Property
    Public Property StartingDate() As Object
        Get
            StartingDate = mvarStartingDate
        End Get
        Set(ByVal value As Object)
            mvarStartingDate = value
        End Set
    End Property
    Public Property EndingDate() As Object
        Get
            EndingDate = mvarEndingDate
        End Get
        Set(ByVal value As Object)
            mvarEndingDate = value
        End Set
    End Property
    Public Property EffectiveDate() As Object
        Get
            EffectiveDate = mvarEffectiveDate
        End Get
        Set(ByVal value As Object)
            mvarEffectiveDate = value
        End Set
    End Property
    Public Property ClearDate() As Object
        Get
            ClearDate = mvarClearDate
        End Get
        Set(ByVal value As Object)
            mvarClearDate = value
        End Set
    End Property
    ''' <summary>
    ''' Backs the "Operator" column.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal value As Integer)
            mvarOperator = value
        End Set
    End Property
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor = value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal value As String)
            mvarRemarks = value
        End Set
    End Property

    Public Property CorrectionOperator() As Integer
        Get
            CorrectionOperator = mvarCorrectionOperator
        End Get
        Set(ByVal value As Integer)
            mvarCorrectionOperator = value
        End Set
    End Property
    Public Property CorrectionSupervisor() As Integer
        Get
            CorrectionSupervisor = mvarCorrectionSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarCorrectionSupervisor = value
        End Set
    End Property
    Public Property CorrectionDate() As Object
        Get
            CorrectionDate = mvarCorrectionDate
        End Get
        Set(ByVal value As Object)
            mvarCorrectionDate = value
        End Set
    End Property
    Public Property CorrectionRemark() As String
        Get
            CorrectionRemark = mvarCorrectionRemark
        End Get
        Set(ByVal value As String)
            mvarCorrectionRemark = value
        End Set
    End Property
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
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
    Public Property Limit() As Decimal
        Get
            Limit = mvarLimit
        End Get
        Set(ByVal value As Decimal)
            mvarLimit = value
        End Set
    End Property
    Public Property ITAXNo() As Short
        Get
            ITAXNo = mvarITAXNo
        End Get
        Set(ByVal value As Short)
            mvarITAXNo = value
        End Set
    End Property

    Public Property MinITAXRate() As Decimal
        Get
            MinITAXRate = mvarMinITAXRate
        End Get
        Set(ByVal value As Decimal)
            mvarMinITAXRate = value
        End Set
    End Property
    Public Property MaxITAXRate() As Decimal
        Get
            MaxITAXRate = mvarMaxITAXRate
        End Get
        Set(ByVal value As Decimal)
            mvarMaxITAXRate = value
        End Set
    End Property
    Public Property CreateDate() As Object
        Get
            CreateDate = mvarCreateDate
        End Get
        Set(ByVal value As Object)
            mvarCreateDate = value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning DBNull into 0, "" or DBNull.Value by
    ''' field type. Callers must make sure the table has a row, because an empty table makes Rows(0)
    ''' throw, and that error is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            ' CShort throws for stored values outside -32768 to 32767, and that error is rethrown
            ' through LANVOVEXError.
            ITAXNo = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("ITAXNo")), 0, rsMain.Rows(0).Item("ITAXNo")))
            ITAXRate = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("ITAXRate")), 0, rsMain.Rows(0).Item("ITAXRate")))
            ' Date fields keep DBNull.Value rather than Nothing. FillRs writes either one as
            ' DBNull.
            StartingDate = IIf(IsDBNull(rsMain.Rows(0).Item("StartingDate")), System.DBNull.Value, rsMain.Rows(0).Item("StartingDate"))
            EndingDate = IIf(IsDBNull(rsMain.Rows(0).Item("EndingDate")), System.DBNull.Value, rsMain.Rows(0).Item("EndingDate"))
            MinITAXRate = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("MinRate")), 0, rsMain.Rows(0).Item("MinRate")))
            MaxITAXRate = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("MaxRate")), 0, rsMain.Rows(0).Item("MaxRate")))
            EffectiveDate = IIf(IsDBNull(rsMain.Rows(0).Item("EffectiveDate")), System.DBNull.Value, rsMain.Rows(0).Item("EffectiveDate"))
            ClearDate = IIf(IsDBNull(rsMain.Rows(0).Item("ClearDate")), System.DBNull.Value, rsMain.Rows(0).Item("ClearDate"))
            CreateDate = IIf(IsDBNull(rsMain.Rows(0).Item("CreateDate")), System.DBNull.Value, rsMain.Rows(0).Item("CreateDate"))
            ' No explicit conversion is used here. Option Strict Off lets the Object from IIf
            ' convert implicitly to Integer or String.
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
            Remarks = IIf(IsDBNull(rsMain.Rows(0).Item("Remarks")), "", rsMain.Rows(0).Item("Remarks"))
            CorrectionOperator = IIf(IsDBNull(rsMain.Rows(0).Item("CorrectionOperator")), 0, rsMain.Rows(0).Item("CorrectionOperator"))
            CorrectionSupervisor = IIf(IsDBNull(rsMain.Rows(0).Item("CorrectionSupervisor")), 0, rsMain.Rows(0).Item("CorrectionSupervisor"))
            CorrectionDate = IIf(IsDBNull(rsMain.Rows(0).Item("CorrectionDate")), System.DBNull.Value, rsMain.Rows(0).Item("CorrectionDate"))
            CorrectionRemark = IIf(IsDBNull(rsMain.Rows(0).Item("CorrectionRemark")), "", rsMain.Rows(0).Item("CorrectionRemark"))
            Authorised = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised")))
            Description = IIf(IsDBNull(rsMain.Rows(0).Item("Description")), "", rsMain.Rows(0).Item("Description"))
            Limit = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("Limit")), 0, rsMain.Rows(0).Item("Limit")))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain and leaves dr pointing at that row. The data
    ''' class then saves the table.
    ''' </summary>
    Private Sub FillRs()
        Try

            dr = rsMain.Rows(0)
            dr.Item("ITAXNo") = ITAXNo
            dr.Item("ITAXRate") = ITAXRate
            ' StartingDate and EndingDate are written as they are, without the Nothing-to-DBNull
            ' mapping used for the other dates.
            dr.Item("StartingDate") = StartingDate
            dr.Item("EndingDate") = EndingDate
            dr.Item("EffectiveDate") = IIf((IsNothing(EffectiveDate)), System.DBNull.Value, EffectiveDate)
            dr.Item("MinRate") = MinITAXRate
            dr.Item("MaxRate") = MaxITAXRate
            dr.Item("ClearDate") = IIf((IsNothing(ClearDate)), System.DBNull.Value, ClearDate)
            dr.Item("CreateDate") = IIf((IsNothing(CreateDate)), System.DBNull.Value, CreateDate)
            ' A value of 0 is stored as NULL, matching the 0 that FillProperties returns for NULL.
            dr.Item("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
            dr.Item("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
            ' Remarks, Description and Limit are typed String and Decimal, so IsDBNull is never
            ' true for them. Their values go into the row unchanged, and an empty Remarks is
            ' stored as "".
            dr.Item("Remarks") = IIf(IsDBNull(Remarks), System.DBNull.Value, Remarks)
            dr.Item("CorrectionOperator") = IIf(CorrectionOperator = 0, System.DBNull.Value, CorrectionOperator)
            dr.Item("CorrectionSupervisor") = IIf(CorrectionSupervisor = 0, System.DBNull.Value, CorrectionSupervisor)
            dr.Item("CorrectionDate") = IIf((IsNothing(CorrectionDate)), System.DBNull.Value, CorrectionDate)
            ' Unlike Remarks, an empty CorrectionRemark is stored as NULL.
            dr.Item("CorrectionRemark") = IIf(CorrectionRemark = "", System.DBNull.Value, CorrectionRemark)
            dr.Item("Authorised") = Authorised
            dr.Item("Description") = IIf(IsDBNull(Description), System.DBNull.Value, Description)
            dr.Item("Limit") = IIf(IsDBNull(Limit), System.DBNull.Value, Limit)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the pattern row for a number and date. It returns True only when at least one row came
    ''' back, and then fills the properties from the first row.
    ''' </summary>
    Public Function GetRecord(ByVal intITAXNo As Short, ByVal sDate As Date) As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dITAXPattern
        Try
            objData = New Solroza.Banking.CBS.CBSData.dITAXPattern()
            ' rsMain is replaced even when the result is empty. In that case the properties keep
            ' their earlier values, and a later non-insert save would find no row 0.
            rsMain = objData.GetRecord(intITAXNo, sDate, Nothing)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            Else
                objData = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same as GetRecord, but uses the data layer's date-condition lookup and accepts the date as
    ''' Object. It returns False and leaves an empty rsMain when nothing matches.
    ''' </summary>
    Public Function GetRecordByDateCondition(ByVal intITAXNo As Short, ByVal sDate As Object) As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dITAXPattern
        Try
            objData = New Solroza.Banking.CBS.CBSData.dITAXPattern()
            rsMain = objData.GetRecordByDateCondition(intITAXNo, sDate)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByDateCondition = True
            Else
                objData = Nothing
                objData = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDateCondition", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Saves the current properties. Insert mode, or no table loaded yet, adds a new row; any other
    ''' mode updates row 0 of the loaded table. It returns the data layer's result. UpdateMode is
    ''' not changed despite being ByRef.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim iRes As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dITAXPattern
        Try

            objData = New Solroza.Banking.CBS.CBSData.dITAXPattern
            ' The creation date for a new row comes from this working date, not from the system
            ' clock.
            Dim CurrentDate As Object = gWorkingDateOfHO()
            ' Or evaluates both sides here, which is harmless because neither side can throw.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Used to obtain a table with the pattern schema. Nothing passed as a Date becomes
                ' the minimum date value.
                GetRecord(0, Nothing)
                CreateDate = CurrentDate
                ' Both branches assign the same open-ended end date.
                If blnRateUpdate = True Then
                    EndingDate = CDate(CSTITAXENDDATE)
                Else
                    EndingDate = CDate(CSTITAXENDDATE)
                End If

                ' A new pattern takes effect on its own starting date.
                EffectiveDate = StartingDate
                ' FillRs writes into Rows(0), so this added row receives the property values only
                ' when the lookup above returned an empty table.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                Authorised = 0
            Else
                ' RecordChanges must run before FillRs. It compares the stored row with the
                ' properties, and once FillRs has overwritten the row there is no old value left
                ' to compare.
                dr = rsMain.Rows(0)
                RecordChanges()
            End If
            FillRs()

            iRes = objData.InsertUpdateRecord(rsMain)
            ' Reads the row back after the save, so the properties reflect whatever row 0 holds
            ' once the data layer returns.
            FillProperties()
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' For inserts, a single "New ITAXNo" history entry is written after the save
                ' instead of per-field entries.
                If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
                ADDChangeHistory(CType(CorrectedBranchCode, Integer), CType("ITAXRatePattern", String), "ITAXNo", CStr(ITAXNo), CType("New ITAXNo " & CStr(ITAXNo), String), ITAXNo, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, ITAXNo, 0, StartingDate, Nothing, 0)
            End If
            objData = Nothing
            ' Both paths return the value of iRes.
            If iRes = True Then
                Return True
            End If
            Return iRes
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Starts a new rate period. The row found for intPatternCd and StDate is ended the day before
    ''' vEffectiveFrom and saved. The current properties are then inserted as a new row that stays
    ''' open to the end-date constant. StartingDate is not set from vEffectiveFrom here; it keeps
    ''' whatever the caller assigned.
    ''' </summary>
    Public Function UpdateRateChange(ByVal intPatternCd As Short, ByVal StDate As Date, ByVal vEffectiveFrom As Object) As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dITAXPattern
        Dim rsData As DataTable
        Dim iRes As Boolean
        Try
            objData = New Solroza.Banking.CBS.CBSData.dITAXPattern
            rsData = objData.GetRecordByDateCondition(intPatternCd, StDate)
            If rsData.Rows.Count > 0 Then
                ' Example: a vEffectiveFrom of 15-Apr gives the old row an EndingDate of 14-Apr,
                ' so the old period and the new one do not overlap.
                rsData.Rows(0).Item("EndingDate") = DateAdd(Microsoft.VisualBasic.DateInterval.Day, -1, CDate(vEffectiveFrom))
                iRes = objData.InsertUpdateRecord(rsData)
                If iRes Then
                    blnRateUpdate = True
                    ' This stores the constant's text. InsertUpdateRecord replaces it with the
                    ' converted date before the new row is written.
                    EndingDate = CSTITAXENDDATE
                    EffectiveDate = StartingDate
                    ' The just-saved old row becomes rsMain so that RecordChanges logs how the
                    ' properties differ from it.
                    rsMain = rsData
                    RecordChanges()
                    ' The insert reloads rsMain through GetRecord(0, Nothing), so the old row is
                    ' not touched again.
                    iRes = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                End If

            End If
            ' Returns False when no row exists for StDate or when either save returns False.
            UpdateRateChange = iRes
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateRateChange", g_modName)
        Finally
            objData = Nothing
            rsData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the row that applies to a pattern on vEffectiveFrom and fills the properties. It
    ''' returns True only when a row is found, and otherwise leaves an empty rsMain.
    ''' </summary>
    Public Function GetRecordForRateChange(ByVal intPatternCode As Short, ByVal vEffectiveFrom As Object) As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dITAXPattern
        Try
            objData = New Solroza.Banking.CBS.CBSData.dITAXPattern()
            rsMain = objData.GetRecordByDateCondition(intPatternCode, vEffectiveFrom)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordForRateChange = True
            Else
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForRateChange", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the data layer's pattern list, or Nothing when it has no rows. Callers must test for
    ''' Nothing rather than for zero rows.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim objDIProfile As Solroza.Banking.CBS.CBSData.dITAXPattern
        ' This local table hides the rsMain field, so listing never disturbs the loaded record.
        Dim rsMain As DataTable
        Try
            objDIProfile = New Solroza.Banking.CBS.CBSData.dITAXPattern
            rsMain = objDIProfile.GetList()

            If rsMain.Rows.Count > 0 Then
                GetList = rsMain
            Else
                GetList = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            objDIProfile = Nothing
            ' Clearing the local variable does not affect the table already assigned as the return
            ' value.
            rsMain = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same as GetList, using the data layer's edit list; an empty result also comes back as
    ''' Nothing.
    ''' </summary>
    Public Function GetListForEdit() As DataTable
        Dim objDIProfile As Solroza.Banking.CBS.CBSData.dITAXPattern
        Dim rsMain As DataTable
        Try
            objDIProfile = New Solroza.Banking.CBS.CBSData.dITAXPattern
            rsMain = objDIProfile.GetListForEdit()

            If rsMain.Rows.Count > 0 Then
                GetListForEdit = rsMain
            Else
                GetListForEdit = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            objDIProfile = Nothing
            rsMain = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch and supervisor filters, 0 by default, straight to the data layer. Unlike
    ''' the other list methods, an empty table is returned as it is.
    ''' </summary>
    Public Function GetListForAuthorisation(Optional ByVal pBranchCode As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim objDIProfile As Solroza.Banking.CBS.CBSData.dITAXPattern
        Try
            objDIProfile = New Solroza.Banking.CBS.CBSData.dITAXPattern
            GetListForAuthorisation = objDIProfile.GetListForAuthorisation(pBranchCode, pSpr)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", g_modName)
        Finally
            objDIProfile = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Loads the record for intITAXNo and vStartDate, stamps iSpr as supervisor and sets Authorised
    ''' to 1 for Pass or 9 for any other value. It then saves through the update path, so
    ''' RecordChanges logs the changes.
    ''' </summary>
    Public Function PassReject(ByVal iSpr As Integer, ByVal intITAXNo As Short, ByVal vStartDate As Object, ByVal intPassReject As EnumClass.TransactionPassRejectEnum) As Boolean
        Try
            If GetRecord(intITAXNo, vStartDate) Then
                ' Example: a stored row with Authorised 0 and a NULL supervisor, passed by
                ' supervisor 42, logs two entries: Supervisor 0 to 42 and Authorised 0 to 1.
                If intPassReject = EnumClass.TransactionPassRejectEnum.Pass Then
                    Supervisor = iSpr
                    Authorised = 1
                Else
                    Supervisor = iSpr
                    Authorised = 9
                End If
                If InsertUpdateRecord(EnumClass.DataUpdateEnum.AuthoriseRecord) Then
                    PassReject = True
                End If
            End If
            ' PassReject returns False when no record matches intITAXNo and vStartDate or the
            ' save returns False.
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads the row for a pattern and date through the data layer's pattern-and-date lookup. It
    ''' returns False both when the data layer returns no table and when the table is empty, and
    ''' fills the properties only on a match.
    ''' </summary>
    Public Function GetRecordForPatternAndDate(ByVal pPattern As Integer, ByVal PDate As Object) As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dITAXPattern
        Try
            objData = New Solroza.Banking.CBS.CBSData.dITAXPattern

            rsMain = objData.GetRecordForPatternAndDate(pPattern, PDate)
            If rsMain Is Nothing Then
                Return False
            End If
            If rsMain.Rows.Count <= 0 Then
                Return False
            End If
            FillProperties()
            GetRecordForPatternAndDate = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForPatternAndDate", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's duplicate check for the number and date unchanged.
    ''' </summary>
    Public Function CheckDuplicate(ByVal ITaxNo As Short, ByVal StDate As Date) As Boolean
        ' objData is created in its declaration, outside the Try, so a failure while constructing
        ' it is not wrapped by LANVOVEXError.
        Dim objData As New Solroza.Banking.CBS.CBSData.dITAXPattern
        Try
            Return objData.CheckDuplicate(ITaxNo, StDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's CheckDuplicatePattern result for ITaxNo unchanged. Errors are
    ''' rethrown through LANVOVEXError as in CheckDuplicate.
    ''' </summary>
    Public Function CheckDuplicatePattern(ByVal ITaxNo As Short, ByVal StDate As Date) As Boolean
        Dim objData As New Solroza.Banking.CBS.CBSData.dITAXPattern
        Try
            Return objData.CheckDuplicatePattern(ITaxNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Compares every column of the stored row 0 with the matching property and adds one objHist
    ''' entry for each difference. Each entry carries the branch, batch id, operator, node, the
    ''' branch working date, and the new StartingDate and ITAXNo. It must run before FillRs
    ''' overwrites the row.
    ''' </summary>
    Private Sub RecordChanges()
        Dim objRegs As bRunningNumbers
        Try
            Dim vTheEndingDate As Object, vCreatedDate As Object, iRateTaxCode As Short, vTheClearDate As Object
            Dim iTheOperator As Integer, iTheSupervisor As Integer, sTheRemarks As String, iTheCorrectionOperator As Integer
            Dim iTheCorrectionSupervisor As Integer, vTheCorrectionDate As Object, sTheCorrectionRemarks As String, shTheAuthorised As Short
            Dim sTheDescription As String, vEdate As Object, vTheStartingDate As Object, vCreditCharge As Decimal
            Dim ccharge As Decimal, mincharge As Decimal, maxcharge As Decimal
            Dim vWorkingDate As Object

            ' The batch number is fetched only on the first call for this instance and reused
            ' afterwards.
            If iBatchID = 0 Then
                objRegs = New bRunningNumbers
                iBatchID = objRegs.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            End If
            If objHist Is Nothing Then
                objHist = New bChangeHistory
            End If

            ' The 9999 default is written back into the public field, so later calls see it too.
            If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
            vWorkingDate = FetchWorkingDate(CInt(CorrectedBranchCode))
            With rsMain
                ' Stored values are read with the same DBNull defaults as FillProperties. A NULL
                ' column and a property of 0 or "" therefore compare equal and produce no entry.
                iRateTaxCode = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("ITAXNo")), 0, rsMain.Rows(0).Item("ITAXNo")))
                ccharge = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("ITAXRate")), 0, rsMain.Rows(0).Item("ITAXRate")))
                vTheStartingDate = IIf(IsDBNull(rsMain.Rows(0).Item("StartingDate")), System.DBNull.Value, rsMain.Rows(0).Item("StartingDate"))
                vTheEndingDate = IIf(IsDBNull(rsMain.Rows(0).Item("EndingDate")), System.DBNull.Value, rsMain.Rows(0).Item("EndingDate"))
                mincharge = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("MinRate")), 0, rsMain.Rows(0).Item("MinRate")))
                maxcharge = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("MaxRate")), 0, rsMain.Rows(0).Item("MaxRate")))
                vEdate = IIf(IsDBNull(rsMain.Rows(0).Item("EffectiveDate")), System.DBNull.Value, rsMain.Rows(0).Item("EffectiveDate"))
                vTheClearDate = IIf(IsDBNull(rsMain.Rows(0).Item("ClearDate")), System.DBNull.Value, rsMain.Rows(0).Item("ClearDate"))
                vCreatedDate = IIf(IsDBNull(rsMain.Rows(0).Item("CreateDate")), System.DBNull.Value, rsMain.Rows(0).Item("CreateDate"))
                iTheOperator = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator")))
                iTheSupervisor = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor")))
                sTheRemarks = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("Remarks")), "", rsMain.Rows(0).Item("Remarks")))
                iTheCorrectionOperator = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("CorrectionOperator")), 0, rsMain.Rows(0).Item("CorrectionOperator")))
                iTheCorrectionSupervisor = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("CorrectionSupervisor")), 0, rsMain.Rows(0).Item("CorrectionSupervisor")))
                vTheCorrectionDate = IIf(IsDBNull(rsMain.Rows(0).Item("CorrectionDate")), System.DBNull.Value, rsMain.Rows(0).Item("CorrectionDate"))
                sTheCorrectionRemarks = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("CorrectionRemark")), "", rsMain.Rows(0).Item("CorrectionRemark")))
                shTheAuthorised = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised")))
                sTheDescription = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("Description")), "", rsMain.Rows(0).Item("Description")))
                vCreditCharge = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("Limit")), 0, rsMain.Rows(0).Item("Limit")))

                If iRateTaxCode <> ITAXNo Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                    "ITAXNo", CStr(iRateTaxCode), _
                    CStr("Old ITAXNo : " & CStr(iRateTaxCode)), _
                    CStr(ITAXNo), CStr("New ITAXNo : " & CStr(ITAXNo)), _
                    ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                    CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)

                End If

                ' Decimal comparison ignores scale: a stored 5.00 and a property of 5 are equal
                ' and log nothing.
                If ccharge <> ITAXRate Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                    "ITAXRate", CStr(ccharge & ""), _
                    CStr("Old ITAXRate : " & CStr(ccharge & "")), _
                    CStr(ITAXRate & ""), CStr("New ITAXRate : " & CStr(ITAXRate & "")), _
                    ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                    CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)

                End If

                ' Dates are compared as text, so DBNull and Nothing both become "" and match. A
                ' Date and a String holding the same day can still differ when their text forms
                ' differ under the current culture.
                If (vTheStartingDate & "") <> (StartingDate & "") Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                    "StartingDate", CStr(vTheStartingDate & ""), _
                    CStr("Old Starting Date : " & vTheStartingDate & ""), _
                    CStr(StartingDate & ""), CStr("New Starting Date : " & StartingDate & ""), _
                    ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                    CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)
                End If

                ' After UpdateRateChange, the stored EndingDate is the day before the new
                ' effective date, and the property holds the end-date constant's text, so this
                ' entry records the change between them.
                If (vTheEndingDate & "") <> (EndingDate & "") Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                        "EndingDate", CStr(vTheEndingDate & ""), _
                        CStr("Old Ending Date : " & vTheEndingDate & ""), _
                        CStr(EndingDate & ""), CStr("New Ending Date : " & EndingDate & ""), _
                        ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                        CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)
                End If

                If mincharge <> MinITAXRate Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                    "MinRate", CStr(mincharge & ""), _
                    CStr("Old Min ITAXRate : " & CStr(mincharge & "")), _
                    CStr(MinITAXRate & ""), CStr("New Min ITAXRate : " & CStr(MinITAXRate & "")), _
                    ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                    CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)
                End If

                If maxcharge <> MaxITAXRate Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                    "MaxRate", CStr(maxcharge & ""), _
                    CStr("Old Max ITAXRate : " & CStr(maxcharge & "")), _
                    CStr(MaxITAXRate & ""), CStr("New Max ITAXRate : " & CStr(MaxITAXRate & "")), _
                    ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                    CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)
                End If

                If (vEdate & "") <> (EffectiveDate & "") Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                    "EffectiveDate", CStr(vEdate & ""), _
                    CStr("Old Effective Date : " & vEdate & ""), _
                    CStr(EffectiveDate & ""), CStr("New Effective Date : " & EffectiveDate & ""), _
                    ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                    CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)
                End If

                If (vTheClearDate & "") <> (ClearDate & "") Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                        "ClearDate", CStr(vTheClearDate & ""), _
                        CStr("Old Clear Date : " & vTheClearDate & ""), _
                        CStr(ClearDate & ""), CStr("New Clear Date : " & ClearDate & ""), _
                        ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                        CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)
                End If

                If (vCreatedDate & "") <> (CreateDate & "") Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                        "CreateDate", CStr(vCreatedDate & ""), _
                        CStr("Old Create Date : " & vCreatedDate & ""), _
                        CStr(CreateDate & ""), CStr("New Create Date : " & CreateDate & ""), _
                        ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                        CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)
                End If

                If iTheOperator <> Operator_Renamed Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                    "Operator", CStr(iTheOperator & ""), _
                    CStr("Old Operator : " & CStr(iTheOperator & "")), _
                    CStr(Operator_Renamed & ""), CStr("New Operator : " & CStr(Operator_Renamed & "")), _
                    ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                    CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)
                End If

                If iTheSupervisor <> Supervisor Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                    "Supervisor", CStr(iTheSupervisor & ""), _
                    CStr("Old Supervisor : " & CStr(iTheSupervisor & "")), _
                    CStr(Supervisor & ""), CStr("New Supervisor : " & CStr(Supervisor & "")), _
                    ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                    CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)
                End If

                ' VB string comparison treats Nothing as "", so a Remarks of Nothing against a
                ' stored NULL logs nothing.
                If sTheRemarks <> Remarks Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                    "Remarks", CStr(sTheRemarks & ""), _
                    CStr("Old Remarks : " & sTheRemarks & ""), _
                    CStr(Remarks & ""), CStr("New Remarks : " & Remarks & ""), _
                    ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                    CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)
                End If

                If iTheCorrectionOperator <> CorrectionOperator Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                    "CorrectionOperator", CStr(iTheCorrectionOperator & ""), _
                    CStr("Old Correction Operator : " & CStr(iTheCorrectionOperator & "")), _
                    CStr(CorrectionOperator & ""), CStr("New Correction Operator : " & CStr(CorrectionOperator & "")), _
                    ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                    CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)
                End If

                If iTheCorrectionSupervisor <> CorrectionSupervisor Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                    "CorrectionSupervisor", CStr(iTheCorrectionSupervisor & ""), _
                    CStr("Old Correction Supervisor : " & CStr(iTheCorrectionSupervisor & "")), _
                    CStr(CorrectionSupervisor & ""), CStr("New Correction Supervisor : " & CStr(CorrectionSupervisor & "")), _
                    ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                    CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)
                End If

                If (vTheCorrectionDate & "") <> (CorrectionDate & "") Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                    "CorrectionDate", CStr(vTheCorrectionDate & ""), _
                    CStr("Old Correction Date : " & vTheCorrectionDate & ""), _
                    CStr(CorrectionDate & ""), CStr("New Correction Date : " & CorrectionDate & ""), _
                    ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                    CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)
                End If

                If sTheCorrectionRemarks <> CorrectionRemark Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                    "CorrectionRemark", CStr(sTheCorrectionRemarks & ""), _
                    CStr("Old Correction Remark : " & sTheCorrectionRemarks & ""), _
                    CStr(CorrectionRemark & ""), CStr("New Correction Remark : " & CorrectionRemark & ""), _
                    ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                    CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)
                End If

                ' PassReject relies on this entry and the Supervisor entry to record who
                ' authorised or rejected the record.
                If shTheAuthorised <> Authorised Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                    "Authorised", CStr(shTheAuthorised & ""), _
                    CStr("Old Authorised : " & CStr(shTheAuthorised & "")), _
                    CStr(Authorised & ""), CStr("New Authorised : " & CStr(Authorised & "")), _
                    ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                    CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)
                End If

                If vCreditCharge <> Limit Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                    "Limit", CStr(vCreditCharge & ""), _
                    CStr("Old Limit : " & CStr(vCreditCharge & "")), _
                    CStr(Limit & ""), CStr("New Limit : " & CStr(Limit & "")), _
                    ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                    CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)
                End If

                If sTheDescription <> Description Then
                    bDataChanged = True
                    objHist.AddChanges(CorrectedBranchCode, iBatchID, "ITAXRatePattern", _
                    "Description", CStr(sTheDescription & ""), _
                    CStr("Old Description : " & sTheDescription & ""), _
                    CStr(Description & ""), CStr("New Description : " & Description & ""), _
                    ITAXNo, 0, vWorkingDate, CorrectedOpr, CorrectedOpr, 1, _
                    CorrectedNode, StartingDate, ITAXNo, 0, Nothing, Nothing)
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        Finally
            ' objHist is dropped even after an exception, so the next call always creates a new
            ' bChangeHistory.
            objHist = Nothing

            objRegs = Nothing
        End Try
    End Sub
End Class
