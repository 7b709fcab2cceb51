' Holds one account's TD-link settings (linked account, balance threshold, minimum period, renewal
' and FD parameters, flexi approval flags, link and deactivation dates) and moves them between
' typed properties and a single DataTable row. GetRecord loads the row through the CBSData dTDLink
' layer into rsMain and copies it into the properties. Callers then change properties and call
' InsertUpdateRecord, which may log differences through RecordChanges, copies the properties back
' with FillRs and saves the same table. rsMain and the field dr are shared by these calls, and
' RecordChanges must run before FillRs because it reads the old values still held in row 0.
' ReverseTDLinkDetails puts back earlier values from a history table, and Dispose releases rsMain.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bTDLink
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Set by the first Dispose call so the table is cleared and disposed only once.
    ''' </summary>
    Private disposed As Boolean = False

    ''' <summary>
    ''' Passed to LANVOVEXError in every catch block so wrapped errors name this class together with
    ''' the failing method.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTDLink"

#Region " Define Property Variables "
    ''' <summary>
    ''' Backing fields mirror the columns of the TD-link row; FillProperties reads row 0 of rsMain
    ''' into them and FillRs writes them back.
    ''' </summary>
    Private mvarBranchCode As Integer                 'LOCAL COPY
    Private mvarAcno As Double                     'LOCAL COPY
    Private mvarTDLinkAccount As Double                     'LOCAL COPY
    Private mvarBalanceOver As Decimal                   'LOCAL COPY
    Private mvarMinimunPeriod As Decimal                   'LOCAL COPY
    Private mvarAutoRenewal As Short                 'LOCAL COPY
    Private mvarFDOn As Short                 'LOCAL COPY
    Private mvarPeriodDaysForFD As Short                 'LOCAL COPY
    Private mvarPeriodMonthsForFD As Short                 'LOCAL COPY
    Private mvarAmountForFD As Decimal                 'LOCAL COPY
    Private mvarFlexiOperator As Short                 'LOCAL COPY
    Private mvarFlexiSupervisor As Short                 'LOCAL COPY
    Private mvarFlexiStatus As Short                     'LOCAL COPY
    Private mvarFDRatePattern As Short                 'LOCAL COPY
    Private mvarIsFlexiAuthorised As Short                 'LOCAL COPY
    Private mvarMinBalForWithdrawal As Decimal                   'LOCAL COPY
    Private mvarIsNewFDAcOnActive As Byte                   'LOCAL COPY
    ''' <summary>
    ''' Declared without a type, so these hold Object; a DBNull read from the table stays DBNull
    ''' here rather than becoming Nothing or a date.
    ''' </summary>
    Private mvarTdLinkDate                                              'LOCAL COPY
    Private mvarTdDeactivateDate                              'LOCAL COPY
    Public CorrectionBatchNumber As Integer                 'LOCAL COPY
    ''' <summary>
    ''' When True, InsertUpdateRecord calls RecordChanges before saving, so differences from the
    ''' stored row go to change history.
    ''' </summary>
    Public HistoryNotingReqd As Boolean                 'LOCAL COPY
    ''' <summary>
    ''' Passed as the operator argument on every change-history entry that RecordChanges adds.
    ''' </summary>
    Public CorrectionOpr As Integer             'local copy
#End Region

    Public Property IsNewFDAcOnActive() As Byte
        Get
            IsNewFDAcOnActive = mvarIsNewFDAcOnActive
        End Get
        Set(ByVal value As Byte)
            mvarIsNewFDAcOnActive = value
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

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property TDLinkAccount() As Double
        Get
            TDLinkAccount = mvarTDLinkAccount
        End Get
        Set(ByVal Value As Double)
            mvarTDLinkAccount = Value
        End Set
    End Property

    Public Property BalanceOver() As Decimal
        Get
            BalanceOver = mvarBalanceOver
        End Get
        Set(ByVal Value As Decimal)
            mvarBalanceOver = Value
        End Set
    End Property

    Public Property MinimunPeriod() As Decimal
        Get
            MinimunPeriod = mvarMinimunPeriod
        End Get
        Set(ByVal Value As Decimal)
            mvarMinimunPeriod = Value
        End Set
    End Property

    Public Property AutoRenewal() As Short
        Get
            AutoRenewal = mvarAutoRenewal
        End Get
        Set(ByVal Value As Short)
            mvarAutoRenewal = Value
        End Set
    End Property

    Public Property FDOn() As Short
        Get
            FDOn = mvarFDOn
        End Get
        Set(ByVal Value As Short)
            mvarFDOn = Value
        End Set
    End Property

    Public Property PeriodDaysForFD() As Short
        Get
            PeriodDaysForFD = mvarPeriodDaysForFD
        End Get
        Set(ByVal Value As Short)
            mvarPeriodDaysForFD = Value
        End Set
    End Property

    Public Property PeriodMonthsForFD() As Short
        Get
            PeriodMonthsForFD = mvarPeriodMonthsForFD
        End Get
        Set(ByVal Value As Short)
            mvarPeriodMonthsForFD = Value
        End Set
    End Property

    Public Property AmountForFD() As Decimal
        Get
            AmountForFD = mvarAmountForFD
        End Get
        Set(ByVal Value As Decimal)
            mvarAmountForFD = Value
        End Set
    End Property

    Public Property FlexiOperator() As Short
        Get
            FlexiOperator = mvarFlexiOperator
        End Get
        Set(ByVal Value As Short)
            mvarFlexiOperator = Value
        End Set
    End Property

    Public Property FlexiSupervisor() As Short
        Get
            FlexiSupervisor = mvarFlexiSupervisor
        End Get
        Set(ByVal Value As Short)
            mvarFlexiSupervisor = Value
        End Set
    End Property

    Public Property IsFlexiAuthorised() As Short
        Get
            IsFlexiAuthorised = mvarIsFlexiAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarIsFlexiAuthorised = Value
        End Set
    End Property

    Public Property FlexiStatus() As Short
        Get
            FlexiStatus = mvarFlexiStatus
        End Get
        Set(ByVal value As Short)
            mvarFlexiStatus = value
        End Set
    End Property


    Public Property FDRatePattern() As Short
        Get
            FDRatePattern = mvarFDRatePattern
        End Get
        Set(ByVal Value As Short)
            mvarFDRatePattern = Value
        End Set
    End Property

    Public Property MinBalForWithdrawal() As Decimal
        Get
            MinBalForWithdrawal = mvarMinBalForWithdrawal
        End Get
        Set(ByVal Value As Decimal)
            mvarMinBalForWithdrawal = Value
        End Set
    End Property
    ''' <summary>
    ''' Untyped, so any value is accepted; FillRs stores it only when IsDate accepts it and stores
    ''' DBNull otherwise.
    ''' </summary>
    Public Property TdLinkDate()
        Get
            TdLinkDate = mvarTdLinkDate
        End Get
        Set(ByVal Value)
            mvarTdLinkDate = Value
        End Set
    End Property
    Public Property TdDeactivateDate()
        Get
            TdDeactivateDate = mvarTdDeactivateDate
        End Get
        Set(ByVal Value)
            mvarTdDeactivateDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Shared by GetRecord, InsertUpdateRecord, FillRs, FillProperties and RecordChanges; rsMain is
    ''' replaced on every GetRecord call and is saved as a whole by the data layer.
    ''' </summary>
    Private dr As DataRow
    Private rsMain As DataTable

    ''' <summary>
    ''' Needs rsMain to hold at least one row and reads row 0 only. Null numeric columns become 0;
    ''' each value is converted to its property's type on assignment, so a value that cannot be
    ''' converted raises an error that is wrapped and rethrown.
    ''' </summary>
    Private Sub FillProperties()
        Try
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            TDLinkAccount = IIf(IsDBNull(rsMain.Rows(0).Item("TDLinkAccount")), 0, rsMain.Rows(0).Item("TDLinkAccount"))
            BalanceOver = IIf(IsDBNull(rsMain.Rows(0).Item("BalanceOver")), 0, rsMain.Rows(0).Item("BalanceOver"))
            MinimunPeriod = IIf(IsDBNull(rsMain.Rows(0).Item("MinimunPeriod")), 0, rsMain.Rows(0).Item("MinimunPeriod"))
            AutoRenewal = IIf(IsDBNull(rsMain.Rows(0).Item("Autorenewal")), 0, rsMain.Rows(0).Item("Autorenewal"))
            FDOn = IIf(IsDBNull(rsMain.Rows(0).Item("FDOn")), 0, rsMain.Rows(0).Item("FDOn"))
            PeriodDaysForFD = IIf(IsDBNull(rsMain.Rows(0).Item("PeriodDaysForFD")), 0, rsMain.Rows(0).Item("PeriodDaysForFD"))
            PeriodMonthsForFD = IIf(IsDBNull(rsMain.Rows(0).Item("PeriodMonthsForFD")), 0, rsMain.Rows(0).Item("PeriodMonthsForFD"))
            AmountForFD = IIf(IsDBNull(rsMain.Rows(0).Item("AmountForFD")), 0, rsMain.Rows(0).Item("AmountForFD"))
            FlexiOperator = IIf(IsDBNull(rsMain.Rows(0).Item("FlexiOperator")), 0, rsMain.Rows(0).Item("FlexiOperator"))
            FlexiSupervisor = IIf(IsDBNull(rsMain.Rows(0).Item("flexisupervisor")), 0, rsMain.Rows(0).Item("flexisupervisor"))
            FlexiStatus = IIf(IsDBNull(rsMain.Rows(0).Item("FlexiStatus")), 0, rsMain.Rows(0).Item("FlexiStatus"))
            IsFlexiAuthorised = IIf(IsDBNull(rsMain.Rows(0).Item("IsFlexiAuthorised")), 0, rsMain.Rows(0).Item("IsFlexiAuthorised"))
            FDRatePattern = IIf(IsDBNull(rsMain.Rows(0).Item("FDRatePattern")), 0, rsMain.Rows(0).Item("FDRatePattern"))
            IsNewFDAcOnActive = IIf(IsDBNull(rsMain.Rows(0).Item("IsNewFDAcOnActive")), 0, rsMain.Rows(0).Item("IsNewFDAcOnActive"))
            MinBalForWithdrawal = IIf(IsDBNull(rsMain.Rows(0).Item("MinBalForWithdrawal")), 0, rsMain.Rows(0).Item("MinBalForWithdrawal"))
            ' IsNothing is False for DBNull, so a null date column passes through unchanged as
            ' DBNull; FillRs later writes it back as DBNull because IsDate rejects it.
            TdLinkDate = IIf(IsNothing(rsMain.Rows(0).Item("TdLinkDate")), Nothing, rsMain.Rows(0).Item("TdLinkDate"))
            TdDeactivateDate = IIf(IsNothing(rsMain.Rows(0).Item("TdDeactivateDate")), Nothing, rsMain.Rows(0).Item("TdDeactivateDate"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName) 'Programming error or internal error. May be due to low system resources 
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites row 0 of rsMain with the properties. Zero in BranchCode, Acno, TDLinkAccount,
    ''' BalanceOver, MinimunPeriod and FDOn is saved as DBNull, so for example BalanceOver 0 is
    ''' stored as null and FillProperties reads it back as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr.Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr.Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr.Item("TDLinkAccount") = IIf(TDLinkAccount = 0, DBNull.Value, TDLinkAccount)
            dr.Item("BalanceOver") = IIf(BalanceOver = 0, DBNull.Value, BalanceOver)
            dr.Item("MinimunPeriod") = IIf(MinimunPeriod = 0, DBNull.Value, MinimunPeriod)
            ' AutoRenewal is written as it stands, so 0 is stored as 0 and not as null.
            dr.Item("Autorenewal") = AutoRenewal
            dr.Item("FDOn") = IIf(FDOn = 0, DBNull.Value, FDOn)
            ' These properties are value types, so IsDBNull is never true here and the property
            ' value, including 0, is stored.
            dr.Item("PeriodDaysForFD") = IIf(IsDBNull(PeriodDaysForFD), 0, PeriodDaysForFD)
            dr.Item("PeriodMonthsForFD") = IIf(IsDBNull(PeriodMonthsForFD), 0, PeriodMonthsForFD)
            dr.Item("AmountForFD") = IIf(IsDBNull(AmountForFD), 0, AmountForFD)
            dr.Item("FlexiOperator") = IIf(IsDBNull(FlexiOperator), 0, FlexiOperator)
            dr.Item("FlexiSupervisor") = IIf(IsDBNull(FlexiSupervisor), 0, FlexiSupervisor)
            dr.Item("FlexiStatus") = IIf(IsDBNull(FlexiStatus), 0, FlexiStatus)
            dr.Item("IsFlexiAuthorised") = IIf(IsDBNull(IsFlexiAuthorised), 0, IsFlexiAuthorised)
            dr.Item("FDRatePattern") = IIf(IsDBNull(FDRatePattern), 0, FDRatePattern)
            dr.Item("IsNewFDAcOnActive") = IIf(IsDBNull(IsNewFDAcOnActive), 0, IsNewFDAcOnActive)
            dr.Item("MinBalForWithdrawal") = IIf(IsDBNull(MinBalForWithdrawal), 0, MinBalForWithdrawal)
            ' A date goes through GetDateForDB only when IsDate accepts it; Nothing, DBNull or
            ' text that is not a date is stored as DBNull.
            If IsDate(TdLinkDate) Then
                dr.Item("TdLinkDate") = GetDateForDB(TdLinkDate)
            Else : dr.Item("TdLinkDate") = DBNull.Value
            End If
            If IsDate(TdDeactivateDate) Then
                dr.Item("TdDeactivateDate") = GetDateForDB(TdDeactivateDate)
            Else
                dr.Item("TdDeactivateDate") = DBNull.Value
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    Private Sub SavelAll()
    End Sub

    ''' <summary>
    ''' Loads the row for AccountID into rsMain and fills the properties. Returns True only when at
    ''' least one row came back; with no rows it returns False and leaves the properties as they
    ''' were, but rsMain still becomes the returned empty table, from which InsertUpdateRecord then
    ''' creates a new row.
    ''' </summary>
    Public Function GetRecord(ByVal AccountID As Double) As Boolean
        Dim lData As Solroza.Banking.CBS.CBSData.dTDLink
        Try
            lData = New Solroza.Banking.CBS.CBSData.dTDLink
            rsMain = lData.GetRecord(AccountID, Nothing)
            ' A nonzero row count converts to True.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName) 'Programming error or internal error. May be due to low system resources 
        Finally
            lData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the current properties. The steps run in this order: make sure rsMain has a row, log
    ''' history if requested while row 0 still holds the stored values, copy the properties into the
    ''' row, save through the data layer, then re-read row 0 so the properties match what was
    ''' written (a zero that became DBNull reads back as 0). Returns the data layer's result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim lData As Solroza.Banking.CBS.CBSData.dTDLink
        Try
            lData = New Solroza.Banking.CBS.CBSData.dTDLink
            ' On insert, or when no table has been loaded yet, loads by Acno to obtain the table
            ' and appends a blank row.
            If UpdateMode = DataUpdateEnum.Insert Or rsMain Is Nothing Then
                GetRecord(Acno)
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If
            ' An update for an account with no stored row adds one, so FillRs has a row 0 to write
            ' into.
            If rsMain.Rows.Count = 0 And UpdateMode = DataUpdateEnum.Update Then
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If

            ' Must come before FillRs, since RecordChanges compares row 0 with the properties and
            ' FillRs overwrites row 0.
            If HistoryNotingReqd Then
                RecordChanges(UpdateMode)
            End If
            FillRs()
            InsertUpdateRecord = lData.InsertUpdateRecord(rsMain)
            FillProperties()

            If InsertUpdateRecord = True Then
                'History Noting has to be done in calling root
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName) 'Programming error or internal error. May be due to low system resources 
        Finally
            lData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Takes the next ChangeHistory batch ID and the branch's working date, and every entry made in
    ''' this call shares them. For updates it compares only TDLinkAccount, MinimunPeriod,
    ''' BalanceOver and AutoRenewal; for inserts it adds a single entry; any other mode adds
    ''' nothing.
    ''' </summary>
    Private Function RecordChanges(ByVal UpdateMd As DataUpdateEnum) As Boolean
        Dim lChangeHistory As bChangeHistory
        Dim lRunningNumbers As bRunningNumbers
        Dim lTran As Integer
        Dim wrkDate
        Try
            lRunningNumbers = New bRunningNumbers
            lChangeHistory = New bChangeHistory
            ' A batch number is drawn on every call, even when no field turns out to differ.
            lTran = CInt(lRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))
            wrkDate = FetchWorkingDate(BranchCode)

            With lChangeHistory
                If UpdateMd = DataUpdateEnum.Update Then
                    ' Val on the value joined with "" turns DBNull into 0, so a null stored value
                    ' and a property of 0 count as equal. Example: stored 1200 and property 1350
                    ' give one entry with Old TD-Link A/c:1200 and New TD-Link A/c:1350.
                    If Val(rsMain.Rows(0).Item("TDLinkAccount") & "") <> TDLinkAccount Then
                        .AddChanges(BranchCode, lTran, "TDLink", "TDLinkAccount", _
                        rsMain.Rows(0).Item("TDLinkAccount"), "Old TD-Link A/c:" & rsMain.Rows(0).Item("TDLinkAccount"), _
                        TDLinkAccount, "New TD-Link A/c:" & TDLinkAccount, Acno, 0, wrkDate, CorrectionOpr, _
                        0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.TDLinking, Nothing)
                    End If
                    If Val(rsMain.Rows(0).Item("MinimunPeriod") & "") <> MinimunPeriod Then
                        .AddChanges(BranchCode, lTran, "TDLink", "MinimunPeriod", _
                        rsMain.Rows(0).Item("MinimunPeriod"), "Old MinimumPeriod:" & rsMain.Rows(0).Item("MinimunPeriod"), _
                        MinimunPeriod, "New MinimumPeriod:" & MinimunPeriod, Acno, 0, wrkDate, CorrectionOpr, _
                        0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.TDLinking, Nothing)
                    End If
                    If Val(rsMain.Rows(0).Item("BalanceOver") & "") <> BalanceOver Then
                        .AddChanges(BranchCode, lTran, "TDLink", "BalanceOver", _
                        rsMain.Rows(0).Item("BalanceOver"), "Old Balance Over Amt:" & rsMain.Rows(0).Item("BalanceOver"), _
                        BalanceOver, "New Balance Over Amt:" & BalanceOver, Acno, 0, wrkDate, CorrectionOpr, _
                        0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.TDLinking, Nothing)
                    End If

                    If Val(rsMain.Rows(0).Item("AutoRenewal") & "") <> AutoRenewal Then
                        .AddChanges(BranchCode, lTran, "TDLink", "AutoRenewal", _
                        rsMain.Rows(0).Item("AutoRenewal"), "Old AutoRenewal Value:" & rsMain.Rows(0).Item("AutoRenewal"), _
                        AutoRenewal, "New AutoRenewal Value:" & AutoRenewal, Acno, 0, wrkDate, CorrectionOpr, _
                        0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.TDLinking, Nothing)
                    End If
                ElseIf (UpdateMd = DataUpdateEnum.Insert) Then
                    ' The old value "New Record" is the text ReverseTDLinkDetails compares against
                    ' when deciding to delete the row instead of restoring a field.
                    .AddChanges(BranchCode, lTran, "TDLink", "TDLinkAccount", _
                            "New Record", "New Record, TD Link A/c:" & TDLinkAccount, "New Record", _
                            "New Record,TD-Link A/c:" & TDLinkAccount, Acno, 0, wrkDate, CorrectionOpr, _
                            0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.TDLinking, Nothing)
                End If
            End With
            lTran = 0

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        Finally
            lRunningNumbers = Nothing
            lChangeHistory = Nothing
        End Try
    End Function


    ' Call this function for reverse Authorization of Deposit or loan account
    Public Function ReverseTDLinkDetails(ByRef rsHist As DataTable) As Boolean
        ' For each history row it reloads that account's record, finds the column whose ordinal
        ' equals FieldCode, and either deletes the row (OldValue "NEW RECORD", trimmed and
        ' case-insensitive) or puts back OldValue, then saves. FieldCode must therefore be a
        ' column index of the TD-link table; rows whose account has no record or whose code
        ' matches no column are skipped. Returns True unless an error is rethrown.
        Dim CNT As Short
        Dim lData As Solroza.Banking.CBS.CBSData.dTDLink
        ' This local dr hides the class field dr for the whole method.
        Dim dr As DataRow
        Try
            lData = New Solroza.Banking.CBS.CBSData.dTDLink
            ReverseTDLinkDetails = True

            If rsHist.Rows.Count > 0 Then
                For Each dr In rsHist.Rows
                    If GetRecord(dr.Item("Acno")) Then
                        For CNT = 0 To rsMain.Columns.Count - 1
                            If dr.Item("FieldCode") = CNT Then
                                If UCase(Trim(dr.Item("OldValue") & "")) = "NEW RECORD" Then
                                    'delete here
                                    rsMain.Rows(0).Delete()
                                Else
                                    rsMain.Rows(0).Item(CNT) = dr.Item("OldValue")
                                End If
                                ' Saved inside the loop, so each history row is applied and stored
                                ' on its own; several rows for one account each reload the record
                                ' first.
                                lData.InsertUpdateRecord(rsMain)
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseTDLinkDetails", g_modName) 'Programming error or internal error. May be due to low system resources 

        Finally
            lData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Runs the cleanup and suppresses finalization for this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The body runs once: it clears the rows, disposes the table and drops the reference; later
    ''' calls find disposed set and do nothing.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            disposed = True
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing
        End If
    End Sub
End Class
