' Holds the bank's backup and snapshot settings from a single-row parameter table and moves them
' between that row and typed fields. GetRecord loads the table through dBackupParameters into
' rsMain and copies row 0 into the fields, then callers change properties and call
' InsertUpdateRecord. On update, each field that differs from row 0's stored value is first logged
' to change history, then FillRs overwrites row 0 and the table goes back to dBackupParameters to
' be saved. rsMain is the state shared by these steps, and the row it holds at save time is the
' baseline for the history. Errors in every method with a handler are rethrown through
' LANVOVEXError with the method name and g_modName.
Option Explicit

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc.bChangeHistory
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bBackupParameters

    ''' <summary>
    ''' Backing fields for the properties below. FillProperties reads DBNull as 0 for numbers and as
    ''' an empty string for text, so after loading, a missing value cannot be told apart from zero
    ''' or "".
    ''' </summary>
    Private mvarAutoBackUp As Short                       'local copy
    Private mvarPasswordReq As Short                      'local copy
    Private mvarBackupPath As String                      'local copy
    Private mvarRestorePath As String                     'local copy
    Private mvarEntryOpr As Integer                       'local copy
    Private mvarCorrOpr As Integer                        'local copy
    Private mvarCompressBackup As Short                   'local copy
    Private mvarDailySShotAtDE As Short                   'local copy
    Private mvarSSPath As String                          'local copy
    Private mvarSSDBName As String                        'local copy
    Private mvarReportingFromSS As Short
    Private mvarDEBackUpFreq As Short
    Private mvarIBDiffReq As Short
    Private mvarBackUpDay As Short
    Private mvarFullBackupDone As Short

    ''' <summary>
    ''' Starts as an empty DataTable with no columns. InsertUpdateRecord treats zero columns as
    ''' "never loaded". After GetRecord it holds the row used both as the history baseline and as
    ''' the row written back.
    ''' </summary>
    Private rsMain As New DataTable

    ''' <summary>
    ''' Module name passed to LANVOVEXError so rethrown errors carry their source class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bBackupParameters"

    ''' <summary>
    ''' Each property is a plain get/set over its field with no validation, so any value in the
    ''' type's range, including negatives, is stored as given.
    ''' </summary>
    Public Property AutoBackUp() As Short
        Get
            AutoBackUp = mvarAutoBackUp
        End Get
        Set(ByVal Value As Short)
            mvarAutoBackUp = Value
        End Set
    End Property
    Public Property PasswordReq() As Short
        Get
            PasswordReq = mvarPasswordReq
        End Get
        Set(ByVal Value As Short)
            mvarPasswordReq = Value
        End Set
    End Property
    Public Property BackupPath() As String
        Get
            BackupPath = mvarBackupPath
        End Get
        Set(ByVal Value As String)
            mvarBackupPath = Value
        End Set
    End Property
    Public Property RestorePath() As String
        Get
            RestorePath = mvarRestorePath
        End Get
        Set(ByVal Value As String)
            mvarRestorePath = Value
        End Set
    End Property
    Public Property EntryOpr() As Integer
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal Value As Integer)
            mvarEntryOpr = Value
        End Set
    End Property
    Public Property CorrOpr() As Integer
        Get
            CorrOpr = mvarCorrOpr
        End Get
        Set(ByVal Value As Integer)
            mvarCorrOpr = Value
        End Set
    End Property
    Public Property CompressBackup() As Short
        Get
            CompressBackup = mvarCompressBackup
        End Get
        Set(ByVal Value As Short)
            mvarCompressBackup = Value
        End Set
    End Property
    Public Property DailySShotAtDE() As Short
        Get
            DailySShotAtDE = mvarDailySShotAtDE
        End Get
        Set(ByVal Value As Short)
            mvarDailySShotAtDE = Value
        End Set
    End Property
    Public Property SSPath() As String
        Get
            SSPath = mvarSSPath
        End Get
        Set(ByVal Value As String)
            mvarSSPath = Value
        End Set
    End Property
    Public Property SSDBName() As String
        Get
            SSDBName = mvarSSDBName
        End Get
        Set(ByVal Value As String)
            mvarSSDBName = Value
        End Set
    End Property
    Public Property ReportingFromSS() As Short
        Get
            ReportingFromSS = mvarReportingFromSS
        End Get
        Set(ByVal Value As Short)
            mvarReportingFromSS = Value
        End Set
    End Property
    Public Property IBDiffReq() As Short
        Get
            IBDiffReq = mvarIBDiffReq
        End Get
        Set(ByVal Value As Short)
            mvarIBDiffReq = Value
        End Set
    End Property
    Public Property DEBackUpFreq() As Short
        Get
            DEBackUpFreq = mvarDEBackUpFreq
        End Get
        Set(ByVal Value As Short)
            mvarDEBackUpFreq = Value
        End Set
    End Property
    Public Property BackUpDay() As Short
        Get
            BackUpDay = mvarBackUpDay
        End Get
        Set(ByVal Value As Short)
            mvarBackUpDay = Value
        End Set
    End Property
    ''' <summary>
    ''' FillRs writes this value back, but RecordChanges does not compare it, so a change to it is
    ''' saved without a history entry.
    ''' </summary>
    Public Property FullBackupDone() As Short
        Get
            FullBackupDone = mvarFullBackupDone
        End Get
        Set(ByVal Value As Short)
            mvarFullBackupDone = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the fields. Only the first row is read, and an empty table
    ''' leaves every field at its current value. Because IIf returns Object, each value is converted
    ''' implicitly to the field's type.
    ''' </summary>
    Private Sub FillProperties()

        If Not IsNothing(rsMain) Then
            ' With no row there is nothing to copy, so earlier property values stay in place.
            If rsMain.Rows.Count = 0 Then Exit Sub

            Dim dr As DataRow
            dr = rsMain.Rows(0)

            ' IIf evaluates both branches, so the column is read even when it is null. The column
            ' must exist or an exception is raised.
            BackupPath = IIf(IsDBNull(dr("BackupPath")), "", dr("BackupPath"))
            RestorePath = IIf(IsDBNull(dr("RestorePath")), "", dr("RestorePath"))
            mvarAutoBackUp = IIf(IsDBNull(dr("AutoBackUp")), 0, dr("AutoBackUp"))
            mvarPasswordReq = IIf(IsDBNull(dr("PasswordReq")), 0, dr("PasswordReq"))
            mvarEntryOpr = IIf(IsDBNull(dr("EntryOpr")), 0, dr("EntryOpr"))
            mvarCorrOpr = IIf(IsDBNull(dr("CorrOpr")), 0, dr("CorrOpr"))
            CompressBackup = IIf(IsDBNull(dr("CompressBackup")), 0, dr("CompressBackup"))
            DailySShotAtDE = IIf(IsDBNull(dr("DailySShotAtDE")), 0, dr("DailySShotAtDE"))
            SSPath = IIf(IsDBNull(dr("SSPath")), "", dr("SSPath"))
            SSDBName = IIf(IsDBNull(dr("SSDBName")), "", dr("SSDBName"))
            ReportingFromSS = IIf(IsDBNull(dr("ReportingFromSS")), 0, dr("ReportingFromSS"))
            IBDiffReq = IIf(IsDBNull(dr("IBDiffReq")), 0, dr("IBDiffReq"))
            DEBackUpFreq = IIf(IsDBNull(dr("DEBackUpFreq")), 0, dr("DEBackUpFreq"))
            BackUpDay = IIf(IsDBNull(dr("BackUpDay")), 0, dr("BackUpDay"))
            FullBackupDone = IIf(IsDBNull(dr("FullBackupDone")), 0, dr("FullBackupDone"))
        End If
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: writes the fields into row 0 of rsMain, which dBackupParameters
    ''' then saves.
    ''' </summary>
    Private Sub FillRs()
        If Not IsNothing(rsMain) Then
            If rsMain.Rows.Count = 0 Then Exit Sub

            Dim dr As DataRow
            dr = rsMain.Rows(0)

            ' Empty paths are stored as DBNull, so a null path read as "" by FillProperties goes
            ' back as null unchanged.
            dr("BackupPath") = IIf(BackupPath = "", DBNull.Value, BackupPath)
            dr("RestorePath") = IIf(RestorePath = "", DBNull.Value, RestorePath)
            dr("AutoBackUp") = mvarAutoBackUp
            dr("PasswordReq") = mvarPasswordReq
            dr("EntryOpr") = mvarEntryOpr
            dr("CorrOpr") = mvarCorrOpr
            dr("CompressBackup") = mvarCompressBackup
            dr("DailySShotAtDE") = mvarDailySShotAtDE
            ' SSPath and SSDBName are written as they stand, so an empty value is stored as an
            ' empty string rather than DBNull.
            dr("SSPath") = mvarSSPath
            dr("SSDBName") = mvarSSDBName
            dr("ReportingFromSS") = mvarReportingFromSS
            dr("IBDiffReq") = mvarIBDiffReq
            dr("DEBackUpFreq") = mvarDEBackUpFreq
            dr("BackUpDay") = mvarBackUpDay
            dr("FullBackupDone") = mvarFullBackupDone
        End If
    End Sub
    ''' <summary>
    ''' Loads the parameter row and fills the properties. Returns True and sets Count to 1 when a
    ''' row exists. With no row it returns False and leaves Count as the caller passed it.
    ''' </summary>
    Public Function GetRecord(ByRef Count As Short) As Boolean

        Dim dParameters As New dBackupParameters
        Try
            ' Replaces rsMain, so a later InsertUpdateRecord compares against these freshly loaded
            ' values.
            rsMain = dParameters.GetRecord()
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                Count = 1
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim dParameters As New dBackupParameters
        Dim Count As Short = 0
        Try
            ' Loads the record when no loaded table is held, so the edit path has a row to
            ' compare against.
            If rsMain Is Nothing OrElse rsMain.Columns.Count = 0 Then rsMain = dParameters.GetRecord()

            ' Insert adds a blank row. On an empty table that row becomes row 0, which FillRs then
            ' fills. The edit path requires at least one existing row, since RecordChanges and
            ' FillRs both read Rows(0).
            If UpdateMode = DataUpdateEnum.Insert Then
                rsMain.Rows.Add(rsMain.NewRow())
            Else
                ' Must run before FillRs: it reads the old values from row 0, and FillRs
                ' overwrites that row with the new values.
                Call RecordChanges()
            End If

            Call FillRs()
            ' The method's result is whatever dBackupParameters.InsertUpdateRecord returns for the
            ' filled table.
            Return dParameters.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Compares each stored value in row 0 with the current property and writes one change-history
    ''' entry for each difference. Row 0 itself is not changed here.
    ''' </summary>
    Private Sub RecordChanges()
        ' Passed unchanged as the flag argument of every AddChanges call below.
        Dim shtFlag As Short = 1
        Try
            ' Every entry is stamped with the bank working date, not the machine clock.
            Dim g_sysDate As Object = New DataCommon().getBankWorkingDate()
            ' One batch number is requested before any comparison and shared by all entries, so
            ' the changes from a single save are grouped together. A save with no differences
            ' still requests a number.
            Dim g_ScrollNo As Integer = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            Dim blnChanged As Boolean

            With rsMain
                ' Old values use the same DBNull rule as FillProperties. For example, a null
                ' AutoBackUp reads as 0, so a property value of 0 records no change, while 1
                ' records old "0" and new "1".
                Dim lngOldAutoBackUp As Short = IIf(IsDBNull(.Rows(0)("AutoBackUp")), 0, .Rows(0)("AutoBackUp"))
                Dim lngOldPasswordReq As Short = IIf(IsDBNull(.Rows(0)("PasswordReq")), 0, .Rows(0)("PasswordReq"))
                Dim strOldBackupPath As String = IIf(IsDBNull(.Rows(0)("BackupPath")), "", .Rows(0)("BackupPath"))
                Dim strOldRestorePath As String = IIf(IsDBNull(.Rows(0)("RestorePath")), "", .Rows(0)("RestorePath"))
                Dim lngOldEntryOpr As Integer = IIf(IsDBNull(.Rows(0)("EntryOpr")), 0, .Rows(0)("EntryOpr"))
                Dim lngOldCorrOpr As Integer = IIf(IsDBNull(.Rows(0)("CorrOpr")), 0, .Rows(0)("CorrOpr"))

                Dim lngOldCompressBackup As Short = IIf(IsDBNull(.Rows(0)("CompressBackup")), 0, .Rows(0)("CompressBackup"))
                Dim lngOldDailySShotAtDE As Short = IIf(IsDBNull(.Rows(0)("DailySShotAtDE")), 0, .Rows(0)("DailySShotAtDE"))
                Dim strOldSSPath As String = IIf(IsDBNull(.Rows(0)("SSPath")), "", .Rows(0)("SSPath"))
                Dim strOldSSDBName As String = IIf(IsDBNull(.Rows(0)("SSDBName")), "", .Rows(0)("SSDBName"))
                Dim lngOldReportingFromSS As Short = IIf(IsDBNull(.Rows(0)("ReportingFromSS")), 0, .Rows(0)("ReportingFromSS"))
                Dim lngOldIBDiffReq As Short = IIf(IsDBNull(.Rows(0)("IBDiffReq")), 0, .Rows(0)("IBDiffReq"))
                Dim lngOldDEBackUpFreq As Short = IIf(IsDBNull(.Rows(0)("DEBackUpFreq")), 0, .Rows(0)("DEBackUpFreq"))
                Dim lngOldBackUpDay As Short = IIf(IsDBNull(.Rows(0)("BackUpDay")), 0, .Rows(0)("BackUpDay"))

                ' A single bChangeHistory instance collects every entry for this save.
                With New bChangeHistory

                    If lngOldAutoBackUp <> AutoBackUp Then
                        blnChanged = True
                        ' Each entry passes the table and column name, the old and new values as
                        ' strings, readable "Old ..."/"New ..." descriptions, and the current
                        ' EntryOpr and CorrOpr fields as operators.
                        .AddChanges(9999, g_ScrollNo, "BackupParameters", "AutoBackUp", CStr(lngOldAutoBackUp), "Old AutoBackUp: " & lngOldAutoBackUp, CStr(AutoBackUp), "New AutoBackUp: " & AutoBackUp, 0, 0, _
                    g_sysDate, mvarEntryOpr, 0, 0, mvarCorrOpr, DBNull.Value, shtFlag, 0, 0, Nothing)
                    End If
                    If lngOldPasswordReq <> PasswordReq Then
                        blnChanged = True
                        .AddChanges(9999, g_ScrollNo, "BackupParameters", "PasswordReq", CStr(lngOldPasswordReq), "Old PasswordReq: " & lngOldPasswordReq, CStr(PasswordReq), "New PasswordReq: " & PasswordReq, 0, 0, _
                    g_sysDate, mvarEntryOpr, 0, 0, mvarCorrOpr, DBNull.Value, shtFlag, 0, 0, Nothing)
                    End If
                    If strOldBackupPath <> BackupPath Then
                        blnChanged = True
                        .AddChanges(9999, g_ScrollNo, "BackupParameters", "BackupPath", strOldBackupPath, "Old BackupPath: " & strOldBackupPath, BackupPath, "New BackupPath: " & BackupPath, 0, 0, _
                    g_sysDate, mvarEntryOpr, 0, 0, mvarCorrOpr, DBNull.Value, shtFlag, 0, 0, Nothing)
                    End If
                    If strOldRestorePath <> RestorePath Then
                        blnChanged = True
                        .AddChanges(9999, g_ScrollNo, "BackupParameters", "RestorePath", strOldRestorePath, "Old RestorePath: " & strOldRestorePath, RestorePath, "New RestorePath: " & RestorePath, 0, 0, _
                    g_sysDate, mvarEntryOpr, 0, 0, mvarCorrOpr, DBNull.Value, shtFlag, 0, 0, Nothing)
                    End If
                    ' EntryOpr and CorrOpr are compared like any other setting, and their new
                    ' values are also the operators recorded on every entry.
                    If lngOldEntryOpr <> EntryOpr Then
                        blnChanged = True
                        .AddChanges(9999, g_ScrollNo, "BackupParameters", "EntryOpr", CStr(lngOldEntryOpr), "Old EntryOpr: " & lngOldEntryOpr, CStr(EntryOpr), "New EntryOpr: " & EntryOpr, 0, 0, _
                    g_sysDate, mvarEntryOpr, 0, 0, mvarCorrOpr, DBNull.Value, shtFlag, 0, 0, Nothing)
                    End If
                    If lngOldCorrOpr <> CorrOpr Then
                        blnChanged = True
                        .AddChanges(9999, g_ScrollNo, "BackupParameters", "CorrOpr", CStr(lngOldCorrOpr), "Old CorrOpr: " & lngOldCorrOpr, CStr(CorrOpr), "New CorrOpr: " & CorrOpr, 0, 0, _
                    g_sysDate, mvarEntryOpr, 0, 0, mvarCorrOpr, DBNull.Value, shtFlag, 0, 0, Nothing)
                    End If
                    If lngOldCompressBackup <> CompressBackup Then
                        blnChanged = True
                        .AddChanges(9999, g_ScrollNo, "BackupParameters", "CompressBackup", CStr(lngOldCompressBackup), "Old CompressBackup: " & lngOldCompressBackup, CStr(CompressBackup), "New CompressBackup: " & CompressBackup, 0, 0, _
                    g_sysDate, mvarEntryOpr, 0, 0, mvarCorrOpr, DBNull.Value, shtFlag, 0, 0, Nothing)
                    End If
                    If lngOldDailySShotAtDE <> DailySShotAtDE Then
                        blnChanged = True
                        .AddChanges(9999, g_ScrollNo, "BackupParameters", "DailySShotAtDE", CStr(lngOldDailySShotAtDE), "Old Daily SnapShot At DE: " & lngOldDailySShotAtDE, CStr(DailySShotAtDE), "New Daily Snapshot At DE: " & DailySShotAtDE, 0, 0, _
                    g_sysDate, mvarEntryOpr, 0, 0, mvarCorrOpr, DBNull.Value, shtFlag, 0, 0, Nothing)
                    End If
                    ' String settings are compared with <>, which in VB treats Nothing and "" as
                    ' equal, so clearing a path that was stored as null records no change.
                    If strOldSSPath <> SSPath Then
                        blnChanged = True
                        .AddChanges(9999, g_ScrollNo, "BackupParameters", "SSPath", strOldSSPath, "Old SnapShot Path: " & strOldSSPath, SSPath, "New Snapshot Path: " & SSPath, 0, 0, _
                    g_sysDate, mvarEntryOpr, 0, 0, mvarCorrOpr, DBNull.Value, shtFlag, 0, 0, Nothing)
                    End If
                    If strOldSSDBName <> SSDBName Then
                        blnChanged = True
                        .AddChanges(9999, g_ScrollNo, "BackupParameters", "SSDBName", strOldSSDBName, "Old SnapShot Database Name: " & strOldSSDBName, SSDBName, "New Snapshot Database name: " & SSDBName, 0, 0, _
                    g_sysDate, mvarEntryOpr, 0, 0, mvarCorrOpr, DBNull.Value, shtFlag, 0, 0, Nothing)
                    End If
                    If lngOldReportingFromSS <> ReportingFromSS Then
                        blnChanged = True
                        .AddChanges(9999, g_ScrollNo, "BackupParameters", "ReportingFromSS", CStr(lngOldReportingFromSS), "Old Reporting from SnapShot: " & lngOldReportingFromSS, CStr(ReportingFromSS), "New Reporting From Snapshot: " & ReportingFromSS, 0, 0, _
                    g_sysDate, mvarEntryOpr, 0, 0, mvarCorrOpr, DBNull.Value, shtFlag, 0, 0, Nothing)
                    End If
                    ' DEBackUpFreq is checked before IBDiffReq, so history entries are added in
                    ' this order, not in declaration order.
                    If lngOldDEBackUpFreq <> DEBackUpFreq Then
                        blnChanged = True
                        .AddChanges(9999, g_ScrollNo, "BackupParameters", "DEBackUpFreq", CStr(lngOldDEBackUpFreq), "Old DE Backup Freq.: " & lngOldDEBackUpFreq, CStr(DEBackUpFreq), "New DE Backup freq: " & DEBackUpFreq, 0, 0, _
                    g_sysDate, mvarEntryOpr, 0, 0, mvarCorrOpr, DBNull.Value, shtFlag, 0, 0, Nothing)
                    End If
                    If lngOldIBDiffReq <> IBDiffReq Then
                        blnChanged = True
                        .AddChanges(9999, g_ScrollNo, "BackupParameters", "IBDiffReq", CStr(lngOldIBDiffReq), "Old IB Differencial Backup Freq.: " & lngOldIBDiffReq, CStr(IBDiffReq), "New IB Differencial Backup Freq:" & IBDiffReq, 0, 0, _
                    g_sysDate, mvarEntryOpr, 0, 0, mvarCorrOpr, DBNull.Value, shtFlag, 0, 0, Nothing)
                    End If
                    ' BackUpDay is the last comparison. FullBackupDone has no comparison, so only
                    ' these fourteen fields can produce entries.
                    If lngOldBackUpDay <> BackUpDay Then
                        blnChanged = True
                        .AddChanges(9999, g_ScrollNo, "BackupParameters", "BackUpDay", CStr(lngOldBackUpDay), "Old Backup Day.: " & lngOldBackUpDay, CStr(BackUpDay), "New Backup Day: " & BackUpDay, 0, 0, _
                    g_sysDate, mvarEntryOpr, 0, 0, mvarCorrOpr, DBNull.Value, shtFlag, 0, 0, Nothing)
                    End If

                End With
            End With
        Catch ex As Exception
            ' Errors from the date, batch-number or history calls are rethrown and reach
            ' InsertUpdateRecord's handler before FillRs runs, so nothing is saved.
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub
End Class
