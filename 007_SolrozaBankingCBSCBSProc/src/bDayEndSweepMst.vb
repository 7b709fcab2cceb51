' Maintains sweep ranges for a branch: from and to account numbers, operator, entry time and
' status, keyed by an Auto number. GetRecord loads a table through dDayEndSweepMst into rsMain and
' copies row 0 into the properties. InsertUpdateRecord writes the properties back with FillRs,
' saves the table and then reloads the properties from the saved row. On update, RecordChanges
' compares the stored row with the properties and writes a change-history entry for each differing
' field, so an update needs a prior GetRecord of the same record. On insert, one history entry
' records the new Auto number.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bDayEndSweepMst
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bDayEndSweepMst"

    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Account numbers are held as Doubles, while RecordChanges reads the stored values through
    ''' GetLongValue before comparing them with these.
    ''' </summary>
    Private mvarFromAcNo As Double
    Private mvarToAcNo As Double
    Private mvarOPR As Integer
    ''' <summary>
    ''' Typed as Object and passed through GetDateForDB on both read and write, rather than being
    ''' held as a Date.
    ''' </summary>
    Private mvarEntryTime As Object
    Private mvarStatus As Integer

    ' Record set
    Private rsMain As DataTable

    ' To maintain history
    Private iBatchID As Integer
    ''' <summary>
    ''' Set True by RecordChanges when any compared field differs; iBatchID holds the batch number
    ''' that groups all history rows from one RecordChanges call.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Passed unchanged into every change-history call made by this class.
    ''' </summary>
    Public CorrectedNode As Integer

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property FromAcNo() As Double
        Get
            FromAcNo = mvarFromAcNo
        End Get
        Set(ByVal value As Double)
            mvarFromAcNo = value
        End Set
    End Property

    Public Property ToAcNo() As Double
        Get
            ToAcNo = mvarToAcNo
        End Get
        Set(ByVal value As Double)
            mvarToAcNo = value
        End Set
    End Property

    Public Property OPR() As Integer
        Get
            OPR = mvarOPR
        End Get
        Set(ByVal value As Integer)
            mvarOPR = value
        End Set
    End Property

    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal value As Object)
            mvarEntryTime = value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property

    Private Sub FillProperties()
        '
        '----------------------------------------------
        'This function will fill up properties from the
        'database.
        '----------------------------------------------
        Try
            With rsMain
                ' Each DBNull column falls back to 0, and the IIf result is converted implicitly
                ' to the property type.
                Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                FromAcNo = IIf(IsDBNull(.Rows(0).Item("FromAcNo")), 0, .Rows(0).Item("FromAcNo"))
                ToAcNo = IIf(IsDBNull(.Rows(0).Item("ToAcNo")), 0, .Rows(0).Item("ToAcNo"))
                OPR = IIf(IsDBNull(.Rows(0).Item("OPR")), 0, .Rows(0).Item("OPR"))
                EntryTime = GetDateForDB(.Rows(0).Item("EntryTime"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            End With

        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try
    End Sub

    Private Sub FillRs()
        '
        '**----------------------------------------------
        'This function will fill the recordset from the
        'properties values.
        '**----------------------------------------------
        Try
            With rsMain
                ' Both IIf branches give the same value, so zeros are written as 0 rather than
                ' DBNull.
                .Rows(0).Item("Auto") = IIf(Auto = 0, 0, Auto)
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, 0, BranchCode)
                .Rows(0).Item("FromAcNo") = IIf(FromAcNo = 0, 0, FromAcNo)
                .Rows(0).Item("ToAcNo") = IIf(ToAcNo = 0, 0, ToAcNo)
                .Rows(0).Item("OPR") = IIf(OPR = 0, 0, OPR)
                ' The column is written from the EntryTime property.
                .Rows(0).Item("EntryTime") = GetDateForDB(EntryTime)
                .Rows(0).Item("Status") = IIf(Status = 0, 0, Status)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try

    End Sub

    Public Function GetList(ByVal pBranchCode As Integer) As DataTable

        Dim RtnDt As New DataTable
        Dim DayEndObj As dDayEndSweepMst
        Try
            DayEndObj = New dDayEndSweepMst
            RtnDt = DayEndObj.GetList(pBranchCode)
            Return RtnDt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            ' Clearing RtnDt here does not affect the caller, because the Return value is already
            ' fixed before the Finally block runs.
            RtnDt = Nothing
            DayEndObj = Nothing
        End Try
    End Function

    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        '
        '----------------------------------------------
        '**Retrieves record in properties for the Code
        'specified
        '----------------------------------------------
        Dim DayEndObj As dDayEndSweepMst
        Try
            DayEndObj = New dDayEndSweepMst

            DayEndObj = New dDayEndSweepMst
            rsMain = DayEndObj.GetRecord(pAuto)
            GetRecord = False
            ' A Nothing table and an empty one both give False, and in either case the properties
            ' keep their previous values.
            If Not (rsMain Is Nothing) Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        Finally

            DayEndObj = Nothing
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        '
        '**-----------------------------------------------
        'Insert new record / Update current record
        'depending on the mode set
        '-----------------------------------------------
        Dim DayEndObj As New dDayEndSweepMst
        Try
            DayEndObj = New dDayEndSweepMst

            If UpdateMode = DataUpdateEnum.Insert AndAlso rsMain Is Nothing Then
                rsMain = New DataTable
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' On insert, the lookup for Auto 0 replaces rsMain with the data layer's table;
                ' the appended row becomes row 0 only when that lookup found nothing, and a found
                ' row would first overwrite the caller's properties.
                Me.GetRecord(0)
                Dim dr As DataRow
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            If UpdateMode = DataUpdateEnum.Update Then
                ' RecordChanges must run before FillRs because it compares row 0's stored values
                ' with the properties; after FillRs they would match and nothing would be logged.
                RecordChanges()
            End If

            FillRs()

            InsertUpdateRecord = DayEndObj.InsertUpdateRecord(rsMain)

            ' Fill properties incase of insert mode
            FillProperties()

            ' Auto, BranchCode and OPR here come from the properties as reloaded from row 0 after
            ' the save, so the history entry uses the row's values.
            If UpdateMode = DataUpdateEnum.Insert Then
                ADDChangeHistory(BranchCode, "Auto", "Auto", CStr(Auto), "New Auto " & Auto, Auto, 0, OPR, OPR, DataUpdateEnum.Insert, CorrectedNode, Auto)
            End If

            DayEndObj = Nothing
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try
    End Function

    Public Function AutoNo() As Integer
        Dim DayEndObj As New dDayEndSweepMst
        Try

            ' Returns the data layer's next Auto number; the value is only passed back here and
            ' not stored in any property.
            Return DayEndObj.GetAutoNo

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)

        Finally
            DayEndObj = Nothing
        End Try
    End Function
    Private Sub RecordChanges()
        Dim objchgHist As bChangeHistory
        Dim dtWorkingDate As Object


        Try
            ' Read once per call, so every history entry in this batch carries the same working
            ' date.
            dtWorkingDate = FetchWorkingDate(9999)
            ' A new batch number is drawn on every call, even when no field turns out to differ.
            iBatchID = CInt((New bRunningNumbers).NextNumber(RunningNumbersEnum.BatchID))

            With rsMain
                objchgHist = New bChangeHistory
                ' Only FromAcNo, ToAcNo and Status are compared. For example, a stored FromAcNo of
                ' 1001 against a property value of 1005 adds one entry with old value 1001 and new
                ' value 1005, and sets bDataChanged.
                If GetLongValue(.Rows(0).Item("FromAcNo")) <> FromAcNo Then
                    bDataChanged = True
                    objchgHist.AddChanges(BranchCode, iBatchID, "Auto", "FromAcNo", GetLongValue(rsMain.Rows(0).Item("FromAcNo")), "Old FromAcNo : " & GetLongValue(rsMain.Rows(0).Item("FromAcNo")), FromAcNo, "New FromAcNo: " & FromAcNo, Auto, 0, dtWorkingDate, OPR, OPR, 1, CorrectedNode, System.DBNull.Value, Auto, 0)
                End If


                If GetLongValue(.Rows(0).Item("ToAcNo")) <> ToAcNo Then
                    bDataChanged = True
                    objchgHist.AddChanges(BranchCode, iBatchID, "Auto", "ToAcNo", GetLongValue(rsMain.Rows(0).Item("ToAcNo")), "Old ToAcNo : " & GetLongValue(rsMain.Rows(0).Item("ToAcNo")), ToAcNo, "New ToAcNo: " & ToAcNo, Auto, 0, dtWorkingDate, OPR, OPR, 1, CorrectedNode, System.DBNull.Value, Auto, 0)
                End If

                ' Status is compared as an Integer read through GetIntegerValue, while the account
                ' numbers go through GetLongValue.
                If GetIntegerValue(.Rows(0).Item("Status")) <> Status Then
                    bDataChanged = True
                    objchgHist.AddChanges(BranchCode, iBatchID, "Auto", "Status", GetIntegerValue(rsMain.Rows(0).Item("Status")), "Old Status : " & GetIntegerValue(rsMain.Rows(0).Item("Status")), Status, "New Status: " & Status, Auto, 0, dtWorkingDate, OPR, OPR, 1, CorrectedNode, System.DBNull.Value, Auto, 0)
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)

        End Try
    End Sub


End Class
