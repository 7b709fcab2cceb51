' Loads and saves one locker type's parameters for a branch, moving values between row 0 of a
' DataTable and typed properties. GetRecord fills rsMain from the data-layer class
' CBSData.dLockerBranchParameter and copies the row into the properties through FillProperties.
' InsertUpdateRecord has two paths. In Insert mode it parses the delimited LockerBrPara string and
' saves one row per segment, calling UpdateLockerAccountAndHistory first when the stored rent
' differs. In the other path it relies on the row that GetRecord left in rsMain: when AddEdit is
' Modify, RecordChanges logs each changed field before FillRs overwrites the row and the data
' layer saves it.
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums

Public Class bLockerBranchParameter
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError in every Catch block, so any wrapped exception names
    ''' this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLockerBranchParameter"

    Private mvarBranchCode As Integer
    Private mvarLockerType As String
    Private mvarLockerRent As Decimal
    Private mvarPeriod As Short
    ''' <summary>
    ''' Caret- and pipe-delimited batch of locker parameters, read only by the Insert branch of
    ''' InsertUpdateRecord; the other properties play no part in that branch.
    ''' </summary>
    Private mvarLockerBrPara As String
    Private mvarLastAccountNumber As Integer
    Private mvarLockerWithAlpha As Short
    Private mvarOprAllowWithoutRent As Short
    Private mvarDepsoitAmount As Decimal
    Private mvarServiceCode As Integer
    Private mvarServicePatternNo As Integer
    Private mvarLockerRentForStaff As Decimal
    Private mvarLockerSize As String
    Private mvarNoOfLockers As Decimal
    Private mvarNoofLockersRented As Decimal
    Private mvarLockerRentFor3Years As Decimal
    Private mvarGracePeriod As Integer
    Private mvarPenalRate As Decimal
    Private mvarPenalPLAcNo As Long
    Private mvarAllowedOperations As Short
    Private mvarPenaltyAmount As Decimal
    Private mvarLastAppropriationDate As Date
    Private mvarPenaltyRateAppliedUpto As Date

    ''' <summary>
    ''' Set by RecordChanges from the ChangeHistoryBatchID running number, so every change row
    ''' written in one Modify save shares the same batch id.
    ''' </summary>
    Public iBatchID As Integer
    ''' <summary>
    ''' Passed unchanged to each AddChanges call in RecordChanges; nothing in this class assigns it,
    ''' so the caller must set it before a Modify save.
    ''' </summary>
    Public LastCorrectionOpr As Integer

    ''' <summary>
    ''' Set to True by RecordChanges whenever a compared field differs; no other code here reads or
    ''' clears it.
    ''' </summary>
    Private bDataChanged As Boolean

    ''' <summary>
    ''' Working table shared by GetRecord, FillProperties, FillRs, RecordChanges and the Insert
    ''' loop; all of them use only Rows(0), so each needs at least one row present.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow
    ''' <summary>
    ''' Chooses, on the non-Insert save path, whether RecordChanges runs before the row is
    ''' overwritten; any other value skips change history entirely.
    ''' </summary>
    Public AddEdit As EnumClass.AcAddEditEnum

    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property LockerType() As String
        Get
            Return mvarLockerType
        End Get
        Set(ByVal value As String)
            mvarLockerType = value
        End Set
    End Property

    Public Property LockerBrPara() As String
        Get
            Return mvarLockerBrPara
        End Get
        Set(ByVal value As String)
            mvarLockerBrPara = value
        End Set
    End Property

    Public Property LockerRent() As Decimal
        Get
            Return mvarLockerRent
        End Get
        Set(ByVal value As Decimal)
            mvarLockerRent = value
        End Set
    End Property

    Public Property Period() As Short
        Get
            Return mvarPeriod
        End Get
        Set(ByVal value As Short)
            mvarPeriod = value
        End Set
    End Property

    Public Property LastAccountNumber() As Integer
        Get
            Return mvarLastAccountNumber
        End Get
        Set(ByVal value As Integer)
            mvarLastAccountNumber = value
        End Set
    End Property

    Public Property LockerWithAlpha() As Short
        Get
            Return mvarLockerWithAlpha
        End Get
        Set(ByVal value As Short)
            mvarLockerWithAlpha = value
        End Set
    End Property

    ''' <summary>
    ''' The misspelling matches the column name "DepsoitAmount" used in FillProperties, FillRs and
    ''' the Insert loop, so a rename must change the column references too.
    ''' </summary>
    Public Property DepsoitAmount() As Decimal
        Get
            Return mvarDepsoitAmount
        End Get
        Set(ByVal value As Decimal)
            mvarDepsoitAmount = value
        End Set
    End Property

    Public Property ServiceCode() As Integer
        Get
            Return mvarServiceCode
        End Get
        Set(ByVal value As Integer)
            mvarServiceCode = value
        End Set
    End Property

    Public Property ServicePatternNo() As Integer
        Get
            Return mvarServicePatternNo
        End Get
        Set(ByVal value As Integer)
            mvarServicePatternNo = value
        End Set
    End Property

    Public Property LockerRentForStaff() As Decimal
        Get
            Return mvarLockerRentForStaff
        End Get
        Set(ByVal value As Decimal)
            mvarLockerRentForStaff = value
        End Set
    End Property

    Public Property LockerSize() As String
        Get
            Return mvarLockerSize
        End Get
        Set(ByVal value As String)
            mvarLockerSize = value
        End Set
    End Property

    ''' <summary>
    ''' Stored in the column "NoOfLocker" (singular), not "NoOfLockers"; FillProperties, FillRs and
    ''' RecordChanges all use that column name.
    ''' </summary>
    Public Property NoOfLockers() As Decimal
        Get
            Return mvarNoOfLockers
        End Get
        Set(ByVal value As Decimal)
            mvarNoOfLockers = value
        End Set
    End Property

    Public Property NoOfLockersRented() As Decimal
        Get
            Return mvarNoofLockersRented
        End Get
        Set(ByVal value As Decimal)
            mvarNoofLockersRented = value
        End Set
    End Property

    Public Property OprAllowWithoutRent() As Short
        Get
            Return mvarOprAllowWithoutRent
        End Get
        Set(ByVal value As Short)
            mvarOprAllowWithoutRent = value
        End Set
    End Property

    ''' <summary>
    ''' Read and written by FillProperties and FillRs, but the Insert branch of InsertUpdateRecord
    ''' never sets this column, so new rows created there leave it as it was.
    ''' </summary>
    Public Property LockerRentFor3Years() As Decimal
        Get
            Return mvarLockerRentFor3Years
        End Get
        Set(ByVal value As Decimal)
            mvarLockerRentFor3Years = value
        End Set
    End Property

    Public Property GracePeriod() As Integer
        Get
            Return mvarGracePeriod
        End Get
        Set(ByVal value As Integer)
            mvarGracePeriod = value
        End Set
    End Property

    Public Property PenalRate() As Decimal
        Get
            Return mvarPenalRate
        End Get
        Set(ByVal value As Decimal)
            mvarPenalRate = value
        End Set
    End Property

    Public Property PenalPLAcNo() As Long
        Get
            Return mvarPenalPLAcNo
        End Get
        Set(ByVal value As Long)
            mvarPenalPLAcNo = value
        End Set
    End Property

    Public Property AllowedOperations() As Short
        Get
            Return mvarAllowedOperations
        End Get
        Set(ByVal value As Short)
            mvarAllowedOperations = value
        End Set
    End Property

    Public Property PenaltyAmount() As Decimal
        Get
            Return mvarPenaltyAmount
        End Get
        Set(ByVal value As Decimal)
            mvarPenaltyAmount = value
        End Set
    End Property

    ''' <summary>
    ''' Converted through GetDateFromDB when loaded and GetDateForDB when saved, unlike the numeric
    ''' fields, which use IIf with IsDBNull.
    ''' </summary>
    Public Property LastAppropriationDate() As Date
        Get
            Return mvarLastAppropriationDate
        End Get
        Set(ByVal value As Date)
            mvarLastAppropriationDate = value
        End Set
    End Property

    Public Property PenaltyRateAppliedUpto() As Date
        Get
            Return mvarPenaltyRateAppliedUpto
        End Get
        Set(ByVal value As Date)
            mvarPenaltyRateAppliedUpto = value
        End Set
    End Property


    ''' <summary>
    ''' Precondition: rsMain holds at least one row, or Rows(0) throws and the error is wrapped.
    ''' Each DBNull column becomes 0 or an empty string, so a NULL PenalRate reads back as 0. Values
    ''' are assigned through late-bound conversion to the property type.
    ''' </summary>
    Private Sub FillProperties()  'TO SET PROPERTY VALUES
        Try
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            LockerType = IIf(IsDBNull(rsMain.Rows(0).Item("LockerType")), "", rsMain.Rows(0).Item("LockerType"))
            LockerRent = IIf(IsDBNull(rsMain.Rows(0).Item("LockerRent")), 0, rsMain.Rows(0).Item("LockerRent"))
            Period = IIf(IsDBNull(rsMain.Rows(0).Item("Period")), 0, rsMain.Rows(0).Item("Period"))
            LastAccountNumber = IIf(IsDBNull(rsMain.Rows(0).Item("LastAccountNumber")), 0, rsMain.Rows(0).Item("LastAccountNumber"))
            LockerWithAlpha = IIf(IsDBNull(rsMain.Rows(0).Item("LockerWithAlpha")), 0, rsMain.Rows(0).Item("LockerWithAlpha"))
            DepsoitAmount = IIf(IsDBNull(rsMain.Rows(0).Item("DepsoitAmount")), 0, rsMain.Rows(0).Item("DepsoitAmount"))
            ServiceCode = IIf(IsDBNull(rsMain.Rows(0).Item("ServiceCode")), 0, rsMain.Rows(0).Item("ServiceCode"))
            ServicePatternNo = IIf(IsDBNull(rsMain.Rows(0).Item("ServicePatternNo")), 0, rsMain.Rows(0).Item("ServicePatternNo"))
            LockerRentForStaff = IIf(IsDBNull(rsMain.Rows(0).Item("LockerRentForStaff")), 0, rsMain.Rows(0).Item("LockerRentForStaff"))
            LockerSize = IIf(IsDBNull(rsMain.Rows(0).Item("LockerSize")), "", rsMain.Rows(0).Item("LockerSize"))
            ' The column is "NoOfLocker", while the property is NoOfLockers.
            NoOfLockers = IIf(IsDBNull(rsMain.Rows(0).Item("NoOfLocker")), 0, rsMain.Rows(0).Item("NoOfLocker"))
            NoOfLockersRented = IIf(IsDBNull(rsMain.Rows(0).Item("NoOfLockersRented")), 0, rsMain.Rows(0).Item("NoOfLockersRented"))
            OprAllowWithoutRent = IIf(IsDBNull(rsMain.Rows(0).Item("OprAllowWithoutRent")), 0, rsMain.Rows(0).Item("OprAllowWithoutRent"))
            LockerRentFor3Years = IIf(IsDBNull(rsMain.Rows(0).Item("LockerRentFor3Years")), 0, rsMain.Rows(0).Item("LockerRentFor3Years"))
            GracePeriod = IIf(IsDBNull(rsMain.Rows(0).Item("GracePeriod")), 0, rsMain.Rows(0).Item("GracePeriod"))
            PenalRate = IIf(IsDBNull(rsMain.Rows(0).Item("PenalRate")), 0, rsMain.Rows(0).Item("PenalRate"))
            PenalPLAcNo = IIf(IsDBNull(rsMain.Rows(0).Item("PenalPLAcNo")), 0, rsMain.Rows(0).Item("PenalPLAcNo"))
            AllowedOperations = IIf(IsDBNull(rsMain.Rows(0).Item("AllowedOperations")), 0, rsMain.Rows(0).Item("AllowedOperations"))
            PenaltyAmount = IIf(IsDBNull(rsMain.Rows(0).Item("PenaltyAmount")), 0, rsMain.Rows(0).Item("PenaltyAmount"))
            ' Dates go through GetDateFromDB instead of the IIf/IsDBNull pattern used for the
            ' numbers above, so the row's date type and NULL handling are decided there.
            LastAppropriationDate = GetDateFromDB(rsMain.Rows(0).Item("LastAppropriationDate"))
            PenaltyRateAppliedUpto = GetDateFromDB(rsMain.Rows(0).Item("PenaltyRateAppliedUpto"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses FillProperties: a zero number or an empty string is written as DBNull. For example,
    ''' GracePeriod 0 is saved as NULL and read back as 0 by the next GetRecord, so the two methods
    ''' round-trip zeros consistently.
    ''' </summary>
    Private Sub FillRs()   'TO UPDATE DATA TABLE FROM PROPERTY VALUES
        Try
            ' Edits are made in place on rsMain's first row, so the later
            ' dL.InsertUpdateRecord(rsMain) call sees them without any further copy.
            dr = rsMain.Rows(0)
            dr.Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr.Item("LockerType") = IIf(LockerType = "", DBNull.Value, LockerType)
            dr.Item("LockerRent") = IIf(LockerRent = 0, DBNull.Value, LockerRent)
            dr.Item("Period") = IIf(Period = 0, DBNull.Value, Period)
            dr.Item("LastAccountNumber") = IIf(LastAccountNumber = 0, DBNull.Value, LastAccountNumber)
            dr.Item("LockerWithAlpha") = IIf(LockerWithAlpha = 0, DBNull.Value, LockerWithAlpha)
            dr.Item("DepsoitAmount") = IIf(DepsoitAmount = 0, DBNull.Value, DepsoitAmount)
            dr.Item("ServiceCode") = IIf(ServiceCode = 0, DBNull.Value, ServiceCode)
            dr.Item("ServicePatternNo") = IIf(ServicePatternNo = 0, DBNull.Value, ServicePatternNo)
            ' This column is the one exception to the zero-to-DBNull rule: a staff rent of 0 is
            ' stored as 0, not as NULL.
            dr.Item("LockerRentForStaff") = LockerRentForStaff
            dr.Item("LockerSize") = IIf(LockerSize = "", DBNull.Value, LockerSize)
            dr.Item("NoOfLocker") = IIf(NoOfLockers = 0, DBNull.Value, NoOfLockers)
            dr.Item("NoOfLockersRented") = IIf(NoOfLockersRented = 0, DBNull.Value, NoOfLockersRented)
            dr.Item("OprAllowWithoutRent") = IIf(OprAllowWithoutRent = 0, DBNull.Value, OprAllowWithoutRent)
            dr.Item("LockerRentFor3Years") = IIf(LockerRentFor3Years = 0, DBNull.Value, LockerRentFor3Years)
            dr.Item("GracePeriod") = IIf(GracePeriod = 0, DBNull.Value, GracePeriod)
            dr.Item("PenalRate") = IIf(PenalRate = 0, DBNull.Value, PenalRate)
            dr.Item("PenalPLAcNo") = IIf(PenalPLAcNo = 0, DBNull.Value, PenalPLAcNo)
            dr.Item("AllowedOperations") = IIf(AllowedOperations = 0, DBNull.Value, AllowedOperations)
            dr.Item("PenaltyAmount") = IIf(PenaltyAmount = 0, DBNull.Value, PenaltyAmount)
            dr.Item("LastAppropriationDate") = GetDateForDB(LastAppropriationDate)
            dr.Item("PenaltyRateAppliedUpto") = GetDateForDB(PenaltyRateAppliedUpto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' The parameters shadow the BranchCode and LockerType properties; the properties are set from
    ''' the returned row, not from these arguments. When no row comes back the result stays False
    ''' and the properties keep their earlier values. rsMain is still replaced by the empty table,
    ''' so a later non-Insert save needs a GetRecord that returned True.
    ''' </summary>
    Public Function GetRecord(ByVal BranchCode As Integer, ByVal LockerType As String) As Boolean
        Dim dL As CBSData.dLockerBranchParameter
        Try
            dL = New CBSData.dLockerBranchParameter
            rsMain = dL.GetRecord(BranchCode, LockerType, Nothing)
            ' FillProperties reads Rows(0), so it may run only when at least one row came back; an
            ' empty result skips it.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            ' A read failure is passed on to the caller, so a False result means only that no
            ' row was found.
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' UpdateMode decides the path: Insert parses LockerBrPara, and any other value saves the
    ''' current properties into the row loaded by GetRecord. The return value comes from the last
    ''' dL.InsertUpdateRecord call made; if no segment qualifies in Insert mode, the result is
    ''' False. UpdateMode is ByRef but is not assigned here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim i As Short
        Dim dL As CBSData.dLockerBranchParameter
        Dim SplitStr, str As Object
        Try
            dL = New CBSData.dLockerBranchParameter
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' LockerBrPara is split into segments on "|" and each segment into fields on "^".
                ' Field order is: 0 rent, 1 locker type, 2 period, 3 branch code, 4 deposit, 5
                ' service code, 6 service pattern, 7 size, 8 number of lockers, 9 rented count, 10
                ' operation-without-rent flag.
                SplitStr = Split(LockerBrPara, "|")
                ' The loop stops at UBound - 1, so the last element after the final "|" is never
                ' read. A string such as "1200^A^12^5^...|" splits into two elements, and only the
                ' first is processed. Each processed segment needs all eleven fields, or indexing
                ' str throws.
                For i = 0 To UBound(SplitStr) - 1
                    str = Split(SplitStr(i), "^")
                    ' Segments whose branch code is 0 or non-numeric (Val returns 0) or whose
                    ' locker type is empty are skipped and not saved. And evaluates both sides, so
                    ' str(1) must exist even when str(3) is 0.
                    If Val(str(3)) <> 0 And str(1) <> "" Then
                        ' Each segment reloads rsMain for its own branch and type; after the loop,
                        ' rsMain holds only the last segment's table.
                        rsMain = dL.GetRecord(Val(str(3)), str(1), Nothing)
                        ' When the branch and type have no row yet, a blank row is added so
                        ' Rows(0) exists for the comparisons and assignments that follow; a new
                        ' row is therefore inserted rather than updated.
                        If rsMain.Rows.Count = 0 Then
                            dr = rsMain.NewRow
                            rsMain.Rows.Add(dr)
                        End If
                        ' Compares the stored rent, with NULL taken as 0, to the incoming rent. A
                        ' new blank row reads as 0, so any nonzero rent triggers the call. For
                        ' example, stored 1000 and incoming 1200 calls
                        ' UpdateLockerAccountAndHistory with old 1000, new 1200, the stored period
                        ' and the incoming period. A change of period alone does not trigger it.
                        If IIf(IsDBNull(rsMain.Rows(0).Item("LockerRent")), 0, rsMain.Rows(0).Item("LockerRent")) <> Val(str(0)) Then
                            ' This runs before the row's columns are overwritten, because the old
                            ' rent and period are read from the same row that the assignments
                            ' below replace.
                            UpdateLockerAccountAndHistory(Val(str(3)), str(1), IIf(IsDBNull(rsMain.Rows(0).Item("LockerRent")), 0, rsMain.Rows(0).Item("LockerRent")), Val(str(0)), IIf(IsDBNull(rsMain.Rows(0).Item("Period")), 0, rsMain.Rows(0).Item("Period")), Val(str(2)))
                        End If
                        ' Only the columns listed here are set; on an existing row, columns such
                        ' as LastAccountNumber, GracePeriod and PenalRate keep their stored
                        ' values.
                        rsMain.Rows(0).Item("BranchCode") = Val(str(3))
                        rsMain.Rows(0).Item("LockerType") = str(1)
                        rsMain.Rows(0).Item("LockerRent") = Val(str(0))
                        rsMain.Rows(0).Item("Period") = Val(str(2))
                        rsMain.Rows(0).Item("DepsoitAmount") = Val(str(4))
                        rsMain.Rows(0).Item("ServiceCode") = Val(str(5))
                        rsMain.Rows(0).Item("ServicePatternNo") = Val(str(6))
                        rsMain.Rows(0).Item("LockerSize") = Val(str(7))
                        rsMain.Rows(0).Item("NoOfLocker") = Val(str(8))
                        rsMain.Rows(0).Item("NoOfLockersRented") = Val(str(9))
                        rsMain.Rows(0).Item("OprAllowWithoutRent") = Val(str(10))
                        ' One data-layer save per qualifying segment; each call overwrites the
                        ' function result, so only the last segment's outcome is returned.
                        InsertUpdateRecord = dL.InsertUpdateRecord(rsMain)
                    End If
                Next
            Else
                ' RecordChanges must come before FillRs, because it reads the old values from
                ' rsMain's row, which FillRs then overwrites with the property values.
                If AddEdit = EnumClass.AcAddEditEnum.Modify Then RecordChanges()
                FillRs()
                InsertUpdateRecord = dL.InsertUpdateRecord(rsMain)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes both branch codes straight to the data layer; pBranchCode is ByRef but is not changed
    ''' here, and pTBranchCode defaults to 0 when omitted.
    ''' </summary>
    Public Function GetList(ByRef pBranchCode As Integer, Optional ByVal pTBranchCode As Short = 0) As DataTable
        Dim dL As CBSData.dLockerBranchParameter
        Try
            dL = New CBSData.dLockerBranchParameter
            GetList = dL.GetList(pBranchCode, pTBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            dL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes rent and period values through to the data layer. The Insert loop calls it with rents
    ''' taken from the row, which are converted to Double here. The Boolean result is returned, but
    ''' the Insert loop does not use it.
    ''' </summary>
    Public Function UpdateLockerAccountAndHistory(ByVal branchCode As Integer, ByVal lockertype As String, ByVal oldRent As Double, ByVal newRent As Double, ByVal oldPeriod As Long, ByVal newPeriod As Short) As Boolean
        Dim dL As CBSData.dLockerBranchParameter
        Try
            dL = New CBSData.dLockerBranchParameter
            Return dL.UpdateLockerAccountAndHistory(branchCode, lockertype, oldRent, newRent, oldPeriod, newPeriod)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLockerAccountAndHistory", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Takes no branch or type filter here; whatever selection applies is made by the data layer.
    ''' </summary>
    Public Function GetLockerHistory() As DataTable
        Dim dL As CBSData.dLockerBranchParameter
        Try
            dL = New CBSData.dLockerBranchParameter
            GetLockerHistory = dL.GetLockerHistory()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLockerHistory", g_modName)
        Finally
            dL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each call consumes the next ChangeHistoryBatchID running number, so every Modify save uses
    ''' up one number, even when no field turns out to have changed.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        Dim brns As New bRunningNumbers
        Try
            GetCorrectionBatchID = brns.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Compares each stored column in rsMain's first row, which still holds the values loaded by
    ''' GetRecord, with the matching property. For each difference it writes one change entry, and
    ''' all entries share the batch id, branch, working date and operation number. NULLs are read
    ''' with the same rules as FillProperties, so a NULL column against a zero property is not
    ''' logged.
    ''' </summary>
    Private Sub RecordChanges() 'TO RECORD CHANGES
        Try
            Dim WorkingDate As Object
            Dim OldLockerWithAlpha, OldPeriod, OldAllowedOperations, OprNumber, OldNoOfLocker, OldOprAllowWithoutRent As Short
            Dim OldLockerType, OldLockerSize As String
            Dim OldLockerRent, OldLockerRent3Years, OldDepsoitAmount, OldLockerRentForStaff, OldPenalRate, OldNoofLockers, OldNoofLockersRented, OldPenaltyAmount As Decimal
            Dim OldBranchCode, OldServiceCode, OldServicePatternNo, OldLastAccountNumber, OldGracePeriod As Integer
            Dim OldPenalPLAcNo As Long
            Dim OldLastAppropriationDate, OldPenaltyRateAppliedUpto As Date
            Dim bch As bChangeHistory
            ' Every entry in this batch is recorded with operation number 1.
            OprNumber = 1
            ' The working date is looked up for the current BranchCode property, which is the new
            ' value if the branch code itself was edited.
            WorkingDate = FetchWorkingDate(BranchCode)
            ' The batch id is drawn before any comparison, so one is used up even when nothing is
            ' logged.
            iBatchID = GetCorrectionBatchID()

            With rsMain
                OldBranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
                OldLockerType = IIf(IsDBNull(rsMain.Rows(0).Item("LockerType")), "", rsMain.Rows(0).Item("LockerType"))
                ' For example, a stored LockerRent of 1000 against a property value of 1200
                ' produces one entry with old "1000" and new "1200".
                OldLockerRent = IIf(IsDBNull(rsMain.Rows(0).Item("LockerRent")), 0, rsMain.Rows(0).Item("LockerRent"))
                OldPeriod = IIf(IsDBNull(rsMain.Rows(0).Item("Period")), 0, rsMain.Rows(0).Item("Period"))
                OldLastAccountNumber = IIf(IsDBNull(rsMain.Rows(0).Item("LastAccountNumber")), 0, rsMain.Rows(0).Item("LastAccountNumber"))
                OldLockerWithAlpha = IIf(IsDBNull(rsMain.Rows(0).Item("LockerWithAlpha")), 0, rsMain.Rows(0).Item("LockerWithAlpha"))
                OldDepsoitAmount = IIf(IsDBNull(rsMain.Rows(0).Item("DepsoitAmount")), 0, rsMain.Rows(0).Item("DepsoitAmount"))
                OldServiceCode = IIf(IsDBNull(rsMain.Rows(0).Item("ServiceCode")), 0, rsMain.Rows(0).Item("ServiceCode"))
                OldServicePatternNo = IIf(IsDBNull(rsMain.Rows(0).Item("ServicePatternNo")), 0, rsMain.Rows(0).Item("ServicePatternNo"))
                OldLockerRentForStaff = IIf(IsDBNull(rsMain.Rows(0).Item("LockerRentForStaff")), 0, rsMain.Rows(0).Item("LockerRentForStaff"))
                OldLockerSize = IIf(IsDBNull(rsMain.Rows(0).Item("LockerSize")), "", rsMain.Rows(0).Item("LockerSize"))
                OldNoofLockers = IIf(IsDBNull(rsMain.Rows(0).Item("NoOfLocker")), 0, rsMain.Rows(0).Item("NoOfLocker"))
                OldNoofLockersRented = IIf(IsDBNull(rsMain.Rows(0).Item("NoOfLockersRented")), 0, rsMain.Rows(0).Item("NoOfLockersRented"))
                OldOprAllowWithoutRent = IIf(IsDBNull(rsMain.Rows(0).Item("OprAllowWithoutRent")), 0, rsMain.Rows(0).Item("OprAllowWithoutRent"))
                OldLockerRent3Years = IIf(IsDBNull(rsMain.Rows(0).Item("LockerRentFor3Years")), 0, rsMain.Rows(0).Item("LockerRentFor3Years"))
                OldGracePeriod = IIf(IsDBNull(rsMain.Rows(0).Item("GracePeriod")), 0, rsMain.Rows(0).Item("GracePeriod"))
                OldPenalRate = IIf(IsDBNull(rsMain.Rows(0).Item("PenalRate")), 0, rsMain.Rows(0).Item("PenalRate"))
                OldPenalPLAcNo = IIf(IsDBNull(rsMain.Rows(0).Item("PenalPLAcNo")), 0, rsMain.Rows(0).Item("PenalPLAcNo"))
                OldAllowedOperations = IIf(IsDBNull(rsMain.Rows(0).Item("AllowedOperations")), 0, rsMain.Rows(0).Item("AllowedOperations"))
                OldPenaltyAmount = IIf(IsDBNull(rsMain.Rows(0).Item("PenaltyAmount")), 0, rsMain.Rows(0).Item("PenaltyAmount"))
                OldLastAppropriationDate = GetDateFromDB(rsMain.Rows(0).Item("LastAppropriationDate"))
                OldPenaltyRateAppliedUpto = GetDateFromDB(rsMain.Rows(0).Item("PenaltyRateAppliedUpto"))

                ' Each AddChanges call below passes the table name, the field label, the old and
                ' new values as strings, and matching descriptions, followed by the shared batch
                ' details.
                bch = New bChangeHistory
                If OldBranchCode <> BranchCode Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "BranchCode", CStr(OldBranchCode), "Old BranchCode: " & OldBranchCode, CStr(BranchCode), "New BranchCode: " & BranchCode, BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldLockerType <> LockerType Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "LockerType", OldLockerType, "Old LockerType : " & OldLockerType, LockerType, "New LockerType : " & LockerType, BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldLockerRent <> LockerRent Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "LockerRent", CStr(OldLockerRent), "Old LockerRent : " & CStr(OldLockerRent), CStr(LockerRent), "New LockerRent : " & CStr(LockerRent), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldPeriod <> Period Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "Period", CStr(OldPeriod), "Old Period : " & CStr(OldPeriod), CStr(Period), "New Period : " & CStr(Period), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldLastAccountNumber <> LastAccountNumber Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "LastAccountNumber", CStr(OldLastAccountNumber), "Old LastAccountNumber : " & CStr(OldLastAccountNumber), CStr(LastAccountNumber), "New LastAccountNumber : " & CStr(LastAccountNumber), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldLockerWithAlpha <> LockerWithAlpha Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "LockerWithAlpha", CStr(OldLockerWithAlpha), "Old LockerWithAlpha : " & CStr(OldLockerWithAlpha), CStr(LockerWithAlpha), "New LockerWithAlpha : " & CStr(LockerWithAlpha), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldDepsoitAmount <> DepsoitAmount Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "DepsoitAmount", CStr(OldDepsoitAmount), "Old DepsoitAmount : " & CStr(OldDepsoitAmount), CStr(DepsoitAmount), "New DepsoitAmount : " & CStr(DepsoitAmount), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldServiceCode <> ServiceCode Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "ServiceCode", CStr(OldServiceCode), "Old ServiceCode : " & CStr(OldServiceCode), CStr(ServiceCode), "New ServiceCode : " & CStr(ServiceCode), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldServicePatternNo <> ServicePatternNo Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "ServicePatternNo", CStr(OldServicePatternNo), "Old ServicePatternNo : " & CStr(OldServicePatternNo), CStr(ServicePatternNo), "New ServicePatternNo : " & CStr(ServicePatternNo), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldLockerRentForStaff <> LockerRentForStaff Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "LockerRentForStaff", CStr(OldLockerRentForStaff), "Old LockerRentForStaff : " & CStr(OldLockerRentForStaff), CStr(LockerRentForStaff), "New LockerRentForStaff : " & CStr(LockerRentForStaff), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldLockerSize <> LockerSize Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "LockerSize", OldLockerSize, "Old LockerSize : " & OldLockerSize, LockerSize, "New LockerSize : " & LockerSize, BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldNoofLockers <> NoOfLockers Then
                    bDataChanged = True
                    ' The field label logged is "NoOfLockers", while the column read above is
                    ' "NoOfLocker"; history labels are literal strings and do not always match the
                    ' column names.
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "NoOfLockers", CStr(OldNoofLockers), "Old NoOfLockers : " & CStr(OldNoofLockers), CStr(NoOfLockers), "New NoOfLockers : " & CStr(NoOfLockers), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldNoofLockersRented <> NoOfLockersRented Then
                    bDataChanged = True
                    ' The logged label here is "NoofLockersRented", which differs in case from the
                    ' column "NoOfLockersRented".
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "NoofLockersRented", CStr(OldNoofLockersRented), "Old NoofLockersRented : " & CStr(OldNoofLockersRented), CStr(NoOfLockersRented), "New NoofLockersRented : " & CStr(NoOfLockersRented), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldOprAllowWithoutRent <> OprAllowWithoutRent Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "OprAllowWithoutRent", CStr(OldOprAllowWithoutRent), "Old OprAllowWithoutRent : " & CStr(OldOprAllowWithoutRent), CStr(OprAllowWithoutRent), "New OprAllowWithoutRent : " & CStr(OprAllowWithoutRent), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldLockerRent3Years <> LockerRentFor3Years Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "LockerRentFor3Years", CStr(OldLockerRent3Years), "Old LockerRentFor3Years : " & CStr(OldLockerRent3Years), CStr(LockerRentFor3Years), "New LockerRentFor3Years : " & CStr(LockerRentFor3Years), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldGracePeriod <> GracePeriod Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "GracePeriod", CStr(OldGracePeriod), "Old GracePeriod : " & CStr(OldGracePeriod), CStr(GracePeriod), "New GracePeriod : " & CStr(GracePeriod), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldPenalRate <> PenalRate Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "PenalRate", CStr(OldPenalRate), "Old PenalRate : " & CStr(OldPenalRate), CStr(PenalRate), "New PenalRate : " & CStr(PenalRate), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldPenalPLAcNo <> PenalPLAcNo Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "PenalPLAcNo", CStr(OldPenalPLAcNo), "Old PenalPLAcNo : " & CStr(OldPenalPLAcNo), CStr(PenalPLAcNo), "New PenalPLAcNo : " & CStr(PenalPLAcNo), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldAllowedOperations <> AllowedOperations Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "AllowedOperations", CStr(OldAllowedOperations), "Old AllowedOperations : " & CStr(OldAllowedOperations), CStr(AllowedOperations), "New AllowedOperations : " & CStr(AllowedOperations), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldPenaltyAmount <> PenaltyAmount Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "PenaltyAmount", CStr(OldPenaltyAmount), "Old PenaltyAmount : " & CStr(OldPenaltyAmount), CStr(PenaltyAmount), "New PenaltyAmount : " & CStr(PenaltyAmount), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                ' Both dates pass through GetDateFromDB before the comparison, so NULL handling is
                ' the same on the stored side and on the property side.
                If OldLastAppropriationDate <> LastAppropriationDate Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "LastAppropriationDate", CStr(OldLastAppropriationDate), "Old LastAppropriationDate : " & CStr(OldLastAppropriationDate), CStr(LastAppropriationDate), "New LastAppropriationDate : " & CStr(LastAppropriationDate), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
                If OldPenaltyRateAppliedUpto <> PenaltyRateAppliedUpto Then
                    bDataChanged = True
                    bch.AddChanges(BranchCode, iBatchID, "LockerBranchParameter", "PenaltyRateAppliedUpto", CStr(OldPenaltyRateAppliedUpto), "Old PenaltyRateAppliedUpto : " & CStr(OldPenaltyRateAppliedUpto), CStr(PenaltyRateAppliedUpto), "New PenaltyRateAppliedUpto : " & CStr(PenaltyRateAppliedUpto), BranchCode, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, OldNoOfLocker, 0, Val(OprNumber), Nothing)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub

End Class
