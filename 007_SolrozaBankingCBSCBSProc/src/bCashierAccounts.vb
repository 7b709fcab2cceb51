' Loads, edits and saves one cashier-account record through the dCashierAccounts data layer,
' keeping that record as row 0 of the shared DataTable rsMain. GetRecord and GetRecordByAutoNo
' fill rsMain and copy its columns into the member fields, and InsertUpdateRecord copies the
' fields back before the data layer saves the table. On an ordinary update, InsertUpdateRecord
' first compares the stored row with the edited fields and logs each difference to change history
' under one new correction batch number. Pass and Reject do maker-checker authorisation on a
' reloaded record, and Reject can first restore old values from a correction batch.
' ChangeBrCodeForUser moves a cashier to another branch with direct SQL after logging the old
' teller GL account number.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSCommon
Imports Solroza.Banking.CBS.CBSData.DBCommon
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSData.DataCommon

#Region " CashierAccounts Class"

Public Class bCashierAccounts
    Inherits BusinessCommon

    ' Member variables corresponding to the fields in the CashierAccounts table
    Dim mvarAuto As Integer
    Dim mvarBranchCode As Integer
    Dim mvarCashierId As Integer
    Dim mvarCurrencyCode As String
    Dim mvarTellerGLAcNo As Long
    Dim mvarEntryOpr As Integer
    Dim mvarEntryNode As Integer
    Dim mvarEntryTime As Date
    ''' <summary>
    ''' Shared record buffer. FillProperties and FillRs only ever touch row 0, so it must hold at
    ''' least one row before either is called; on an empty table Rows(0) throws, and the error is
    ''' wrapped like any other.
    ''' </summary>
    Dim rsMain As New DataTable
    Dim mvarStatus As Integer
    Dim mvarEntrySup As Integer
    Dim mvarAuthorised As Integer
    ''' <summary>
    ''' blnPass and blnReject are set by Pass and Reject so that their save skips change logging.
    ''' They are not cleared afterwards, so a later update on the same instance also skips logging
    ''' until both are reset.
    ''' </summary>
    Public blnPass As Boolean
    Public blnReject As Boolean
    ''' <summary>
    ''' Correction batch used by Pass and Reject when AuthOption is Correction_Pass, so the caller
    ''' sets it first; ChangeBrCodeForUser overwrites it with a newly drawn number.
    ''' </summary>
    Public lBatchID As Integer

    ''' <summary>
    ''' Module name passed to LANVOVEXError so wrapped exceptions show where they came from.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCashierAccounts"

    'Members
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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

    Public Property CashierId() As Integer
        Get
            CashierId = mvarCashierId
        End Get
        Set(ByVal Value As Integer)
            mvarCashierId = Value
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property

    Public Property TellerGLAcNo() As Long
        Get
            TellerGLAcNo = mvarTellerGLAcNo
        End Get
        Set(ByVal Value As Long)
            mvarTellerGLAcNo = Value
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

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Date)
            mvarEntryTime = Value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property

    Public Property EntrySupervisor() As Integer
        Get
            EntrySupervisor = mvarEntrySup
        End Get
        Set(ByVal Value As Integer)
            mvarEntrySup = Value
        End Set
    End Property

    Public Property Authorised() As Integer
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the member fields. DBNull becomes 0, or "" for CurrencyCode, and
    ''' EntryTime goes through GetDateFromDB. Callers check that the table has a row before calling
    ''' this.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' IIf evaluates both branches, which does no harm here because each is a plain
                ' read; the Object result is narrowed to the field type only because Option Strict
                ' is Off.
                mvarAuto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                mvarBranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                mvarCashierId = IIf(IsDBNull(.Rows(0).Item("CashierId")), 0, .Rows(0).Item("CashierId"))
                mvarCurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
                mvarTellerGLAcNo = IIf(IsDBNull(.Rows(0).Item("TellerGLAcNo")), 0, .Rows(0).Item("TellerGLAcNo"))
                mvarEntryOpr = IIf(IsDBNull(.Rows(0).Item("EntryOpr")), 0, .Rows(0).Item("EntryOpr"))
                mvarEntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                mvarEntryTime = GetDateFromDB(.Rows(0).Item("EntryTime"))
                mvarStatus = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                mvarEntrySup = IIf(IsDBNull(.Rows(0).Item("EntrySup")), 0, .Rows(0).Item("EntrySup"))
                mvarAuthorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes every field, Auto included, into row 0 so that the data
    ''' layer saves the current values. EntryTime is converted through GetDateForDB.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Auto") = mvarAuto
                .Rows(0).Item("BranchCode") = mvarBranchCode
                .Rows(0).Item("CashierId") = mvarCashierId
                .Rows(0).Item("CurrencyCode") = mvarCurrencyCode
                .Rows(0).Item("TellerGLAcNo") = mvarTellerGLAcNo
                .Rows(0).Item("EntryOpr") = mvarEntryOpr
                .Rows(0).Item("EntryNode") = mvarEntryNode
                .Rows(0).Item("EntryTime") = GetDateForDB(mvarEntryTime)
                .Rows(0).Item("Status") = mvarStatus
                .Rows(0).Item("EntrySup") = mvarEntrySup
                .Rows(0).Item("Authorised") = mvarAuthorised
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the lookup finds a row, after loading it into the fields. Otherwise
    ''' it returns the default False, leaves rsMain as the empty result and leaves the fields as
    ''' they were.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pCashierId As Integer, ByVal pCurrencyCode As String) As Boolean
        Try
            Dim objDCashierAccounts As New dCashierAccounts
            rsMain = objDCashierAccounts.GetRecord(pBranchCode, pCashierId, pCurrencyCode)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            objDCashierAccounts = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same as GetRecord but keyed on the Auto number. InsertUpdateRecord also calls it with -1 to
    ''' get the table's columns for a new row.
    ''' </summary>
    Public Function GetRecordByAutoNo(ByVal pAutoNo As Integer) As Boolean
        Try
            Dim objDCashierAccounts As New dCashierAccounts
            rsMain = objDCashierAccounts.GetRecordByAutoNo(pAutoNo)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByAutoNo = True
                Exit Function
            End If
            objDCashierAccounts = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAutoNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' For an insert, or when rsMain is Nothing, it builds a fresh one-row table. For an update it
    ''' reuses the row loaded earlier, so GetRecord or GetRecordByAutoNo must have run first on this
    ''' instance.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim objDCashierAccounts As New dCashierAccounts
            Dim rNewRow As DataRow

            ' The lookup for -1 gives rsMain its column layout, and the blank row added next
            ' becomes row 0 for FillRs to fill.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecordByAutoNo(-1)
                rNewRow = rsMain.NewRow
                rsMain.Rows.Add(rNewRow)

            End If
            ' Change logging has to run before FillRs, because it compares the still-unchanged row
            ' 0 against the edited fields. After FillRs the two would match and nothing would be
            ' logged. Saves coming from Pass or Reject skip this step.
            If UpdateMode = DataUpdateEnum.Update AndAlso Not blnPass AndAlso Not blnReject Then
                Call CashierAccountRecordChanges()
            End If
            FillRs()


            ' The data layer saves the whole table, and its result is returned as this method's
            ' result.
            Dim blnTempInsertUpdateRecord As Boolean = objDCashierAccounts.InsertUpdateRecord(rsMain)
            objDCashierAccounts = Nothing
            Return blnTempInsertUpdateRecord

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Compares seven stored columns with the current fields: BranchCode, CashierId, CurrencyCode,
    ''' TellerGlAcNo, Status, EntrySup and EntryOpr. It adds one change-history entry per
    ''' difference, and all entries from one save share a batch id and working date. Auto,
    ''' EntryNode, EntryTime and Authorised are not compared. Example: stored Status 1 and field
    ''' Status 2 give one entry with old value "1" and new value "2".
    ''' </summary>
    Private Sub CashierAccountRecordChanges()
        Dim oDate
        Dim objDChangeHistory As New bChangeHistory
        Dim iOldBrCodeID As Integer
        Dim iOldCashierId As Integer
        Dim iCorrectionBatchId As Integer
        Dim sOldCurrencyCode As String
        Dim iOldStatus As Integer
        Dim iOldSupervisor As Integer
        Dim iOldOperator As Integer
        Dim lOldTellerGlNo As Long

        Try
            ' The working date comes from the new branch code, so a branch move is dated by the
            ' destination branch.
            oDate = FetchWorkingDate(mvarBranchCode)
            ' One batch number is drawn per call, before any comparison, so it is drawn even when
            ' no field differs.
            iCorrectionBatchId = GetCorrectionBatchID()
            With rsMain
                iOldBrCodeID = .Rows(0).Item("BranchCode")
                iOldCashierId = IIf(IsDBNull(.Rows(0).Item("CashierId")), 0, .Rows(0).Item("CashierId"))
                sOldCurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
                lOldTellerGlNo = IIf(IsDBNull(.Rows(0).Item("TellerGlAcNo")), 0, .Rows(0).Item("TellerGlAcNo"))
                iOldStatus = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                iOldSupervisor = IIf(IsDBNull(.Rows(0).Item("EntrySup")), 0, .Rows(0).Item("EntrySup"))
                iOldOperator = IIf(IsDBNull(.Rows(0).Item("EntryOpr")), 0, .Rows(0).Item("EntryOpr"))

                If (iOldBrCodeID <> mvarBranchCode) Then
                    ' Every entry records the current EntryOpr as operator and passes the cashier
                    ' id in two argument positions; only the table name, field name and old/new
                    ' texts change from one entry to the next.
                    objDChangeHistory.AddChanges(mvarBranchCode, iCorrectionBatchId, "cashieraccounts", "BranchCode", CStr(iOldBrCodeID), "Old Branch Code: " & iOldBrCodeID, CStr(mvarBranchCode), "New Branch Code: " & mvarBranchCode, mvarCashierId, 0, oDate, mvarEntryOpr, 0, 0, 0, DBNull.Value, mvarCashierId, (0.0), 0, Nothing)
                End If
                If Not (iOldCashierId = mvarCashierId) Then
                    objDChangeHistory.AddChanges(mvarBranchCode, iCorrectionBatchId, "cashieraccounts", "CashierId", CStr(iOldCashierId), "Old CashierId: " & iOldCashierId, CStr(mvarCashierId), "New CashierId: " & mvarCashierId, mvarCashierId, 0, oDate, mvarEntryOpr, 0, 0, 0, DBNull.Value, mvarCashierId, (0.0), 0, Nothing)
                End If
                If Not (sOldCurrencyCode = mvarCurrencyCode) Then
                    objDChangeHistory.AddChanges(mvarBranchCode, iCorrectionBatchId, "cashieraccounts", "CurrencyCode", sOldCurrencyCode, "Old CurrencyCode: " & sOldCurrencyCode, mvarCurrencyCode, "New oCurrencyCode: " & mvarCurrencyCode, mvarCashierId, 0, oDate, mvarEntryOpr, 0, 0, 0, DBNull.Value, mvarCashierId, (0.0), 0, Nothing)
                End If
                If Not (lOldTellerGlNo = mvarTellerGLAcNo) Then
                    objDChangeHistory.AddChanges(mvarBranchCode, iCorrectionBatchId, "cashieraccounts", "TellerGlAcNo", CStr(lOldTellerGlNo), "Old TellerAcNo: " & lOldTellerGlNo, CStr(mvarTellerGLAcNo), "New TellerAcNo: " & mvarTellerGLAcNo, mvarCashierId, 0, oDate, mvarEntryOpr, 0, 0, 0, DBNull.Value, mvarCashierId, (0.0), 0, Nothing)
                End If
                If Not (iOldStatus = mvarStatus) Then
                    objDChangeHistory.AddChanges(mvarBranchCode, iCorrectionBatchId, "cashieraccounts", "Status", CStr(iOldStatus), "Old Status: " & iOldStatus, CStr(mvarStatus), "New Status: " & mvarStatus, mvarCashierId, 0, oDate, mvarEntryOpr, 0, 0, 0, DBNull.Value, mvarCashierId, (0.0), 0, Nothing)
                End If
                If Not (iOldSupervisor = mvarEntrySup) Then
                    objDChangeHistory.AddChanges(mvarBranchCode, iCorrectionBatchId, "cashieraccounts", "EntrySup", CStr(iOldSupervisor), "Old Entry Supervisor: " & iOldSupervisor, CStr(mvarEntrySup), "New Entry Supervisor: " & mvarEntrySup, mvarCashierId, 0, oDate, mvarEntryOpr, 0, 0, 0, DBNull.Value, mvarCashierId, (0.0), 0, Nothing)
                End If
                If Not (iOldOperator = mvarEntryOpr) Then
                    objDChangeHistory.AddChanges(mvarBranchCode, iCorrectionBatchId, "cashieraccounts", "EntryOpr", CStr(iOldOperator), "Old Entry Operator: " & iOldOperator, CStr(mvarEntryOpr), "New Entry Operator: " & mvarEntryOpr, mvarCashierId, 0, oDate, mvarEntryOpr, 0, 0, 0, DBNull.Value, mvarCashierId, (0.0), 0, Nothing)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CashierAccountRecordChanges", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Draws the next value from the ChangeHistoryBatchID running-number series and converts it
    ''' with CInt, which throws if the value is outside the Integer range.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        Dim objDRunningNumbers As New bRunningNumbers
        Try
            GetCorrectionBatchID = CInt(objDRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes straight through to the data layer; it does not read or change rsMain or the fields.
    ''' </summary>
    Public Function CheckRecordForDisplayInUser(ByVal pUserId As Integer) As DataTable
        Try
            Dim objDCashierAccounts As New dCashierAccounts
            CheckRecordForDisplayInUser = objDCashierAccounts.CheckRecordForDisplayInUser(pUserId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckRecordForDisplayInUser", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes straight through to the data layer like the method above, here with a string user id.
    ''' </summary>
    Public Function CheckRecordFromUserCode(ByVal pUserId As String) As DataTable
        Try
            Dim objDCashierAccounts As New dCashierAccounts
            CheckRecordFromUserCode = objDCashierAccounts.CheckRecordFromUserCode(pUserId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckRecordFromUserCode", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Authorises the record with the given keys. The caller sets EntrySupervisor beforehand,
    ''' because that value is captured before GetRecord overwrites the fields with the stored row.
    ''' </summary>
    Public Function Pass(ByVal BranchID As Integer, ByVal CashierID As Integer, ByVal CurrencyCode As String, Optional ByVal AuthOption As AuthoIDEnum = AuthoIDEnum.None) As Boolean
        Dim LSupervisor As Integer
        Dim objDctrlbth As New dChangeHistory
        Try
            Pass = False

            LSupervisor = mvarEntrySup
            blnPass = True
            blnReject = False

            ' If the record does not exist, nothing is saved and the function returns False.
            If GetRecord(BranchID, CashierID, CurrencyCode) Then
                blnPass = True
                EntrySupervisor = LSupervisor
                Authorised = 1
                ' Marks the record as approved by setting Authorised to 1 and Status to Checker.
                ' Because blnPass is set, the save below logs none of these changes.
                Status = MakerCheckerEnum.Checker
                ' Only correction approvals touch the correction batch, using lBatchID as the
                ' caller set it.
                If AuthOption = AuthoIDEnum.Correction_Pass Then
                    objDctrlbth.UpdateCorrectionBatch(lBatchID, BranchID, LSupervisor, "", False)
                End If
                If InsertUpdateRecord(DataUpdateEnum.Update) Then
                    Pass = True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Rejects the record. As in Pass, the supervisor is taken from EntrySupervisor before
    ''' GetRecord reloads the fields.
    ''' </summary>
    Public Function Reject(ByVal BranchID As Integer, ByVal CashierID As Integer, ByVal CurrencyCode As String, Optional ByVal AuthOption As AuthoIDEnum = AuthoIDEnum.None) As Boolean
        Dim LSupervisor As Integer
        Dim objDctrlbth As New dChangeHistory
        Try
            Reject = False
            LSupervisor = mvarEntrySup
            blnPass = False
            blnReject = True

            If GetRecord(BranchID, CashierID, CurrencyCode) Then
                EntrySupervisor = LSupervisor
                Status = MakerCheckerEnum.Rejected
                If AuthOption = AuthoIDEnum.Correction_Pass Then
                    ' ReverseOldUserValues returns True whenever it does not throw, so this branch
                    ' runs on every correction reject. It writes the batch's old values into row
                    ' 0, and FillProperties then pulls them into the fields so that the save
                    ' writes them back. The supervisor and Rejected status are set again
                    ' afterwards because FillProperties has just overwritten them.
                    If ReverseOldUserValues(lBatchID, BranchCode, Auto, LSupervisor) Then
                        objDctrlbth.UpdateCorrectionBatch(lBatchID, BranchCode, LSupervisor, "", False)
                        FillProperties()
                        EntrySupervisor = LSupervisor
                        Status = MakerCheckerEnum.Rejected
                    End If
                Else
                    Status = MakerCheckerEnum.Rejected
                End If
                ' Reject returns True only when this save succeeds; a missing record or a failed
                ' save returns the default False.
                If InsertUpdateRecord(DataUpdateEnum.Update) Then
                    Return True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Reads the change-history entries for the batch, branch and the given code (Reject passes the
    ''' Auto number) under the table code for "Users". For each entry it copies OldValue into the
    ''' rsMain column whose ordinal equals FieldCode. Example: an entry with FieldCode 3 overwrites
    ''' column index 3 of row 0. A FieldCode outside the column range is ignored.
    ''' </summary>
    Private Function ReverseOldUserValues(ByVal pBatchNo As Integer, ByVal pBranchId As Integer, ByVal pUsercode As Integer, ByVal pSpr As Integer) As Boolean
        Dim FL As Short, RS As Short
        Dim objDctrlbth As New dChangeHistory
        Dim oRs As New DataTable
        Dim nRS As Short
        Try
            ReverseOldUserValues = True

            RS = objDctrlbth.GetTableCode("Users")
            oRs = objDctrlbth.GetListByBatchId(pBatchNo, pBranchId, pUsercode, Nothing, RS, "")
            If oRs.Rows.Count > 0 Then
                For nRS = 0 To oRs.Rows.Count - 1
                    For FL = 0 To rsMain.Columns.Count - 1
                        ' FL is a Short and FieldCode is an Object, so this comparison is
                        ' late-bound and works only because Option Strict is Off.
                        If FL = oRs.Rows(nRS).Item("FieldCode") Then
                            rsMain.Rows(0).Item(FL) = oRs.Rows(nRS).Item("OldValue")
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseOldUserValues", gModuleName)
        End Try
    End Function
    Public Function ChangeBrCodeForUser(ByVal pCode As Integer, ByVal pBranchId As Integer, ByVal pTBranchId As Integer) As Boolean
        Dim oRs As DataTable
        Dim bTempStatus As Boolean
        Dim objDProcessBankAccounts As dBankParameters
        Dim objDCashierAccounts As dCashierAccounts
        Try
            Try
                objDCashierAccounts = New dCashierAccounts
                oRs = New DataTable
                ' The next batch number is drawn from the correction batch running number, the
                ' same source used by the change log.
                lBatchID = GetCorrectionBatchID()

                ' The Oracle and other branches differ only in the string concatenation operator,
                ' || against +. Both copy each cashieraccounts row for the cashier into
                ' ChangeHistory with fixed table and field codes, the old TellerGLAcNo, Auto as
                ' FirstCode and CashierId as SecondCode. The insert selects rows for the cashier
                ' in every branch, while the update below only changes rows in pBranchId.
                If objDCashierAccounts.DBType = DataBaseTypeEnum.ORACLE Then
                    ' The correction date is today's machine date in SQLDATEFORMAT, not the branch
                    ' working date used by CashierAccountRecordChanges.
                    objDCashierAccounts.ExecuteQueryData("insert into ChangeHistory (BranchCode, BatchId, TableCode, FieldCode, Oldvalue, OldDesc, newvalue, NewDesc, Acno, DepositNumber, Corrdate, Operator, Supervisor, Authorised, FirstCode, SecondCode, Node) Select BranchCode, " & lBatchID & ", 1234 , 4 , tellerglacno, 'User Old A/c No : ' || cast(tellerglacno as varchar(20)), NULL , 'New Value : ' , 0, 0, '" & Now.Date.ToString(SQLDATEFORMAT) & "', EntryOpr as Operator, EntryOpr as Supervisor, " & 1 & " as Authorised, Auto as FirstCode, cashierid as SecondCode, Entrynode from cashieraccounts where Cashierid=" & pCode & "")
                Else
                    objDCashierAccounts.ExecuteQueryData("insert into ChangeHistory (BranchCode, BatchId, TableCode, FieldCode, Oldvalue, OldDesc, newvalue, NewDesc, Acno, DepositNumber, Corrdate, Operator, Supervisor, Authorised, FirstCode, SecondCode, Node) Select BranchCode, " & lBatchID & ", 1234 , 4 , tellerglacno, 'User Old A/c No : ' + cast(tellerglacno as varchar(20)), NULL , 'New Value : ' , 0, 0, '" & Now.Date.ToString(SQLDATEFORMAT) & "', EntryOpr as Operator, EntryOpr as Supervisor, " & 1 & " as Authorised, Auto as FirstCode, cashierid as SecondCode, Entrynode from cashieraccounts where Cashierid=" & pCode & "")
                End If

                objDProcessBankAccounts = New dBankParameters
                bTempStatus = objDProcessBankAccounts.IsTellerGlEntryReq()
                ' Both updates move the cashier's rows to pTBranchId and set Status to 2. When a
                ' teller GL entry is required, the teller GL account is also reset to 0 so that a
                ' new one must be assigned in the target branch.
                If bTempStatus Then
                    objDCashierAccounts.ExecuteQueryData("Update CashierAccounts set Status = 2, TellerGLAcno = 0 , BranchCode = " & pTBranchId & " where CashierId = " & pCode & " And BranchCode = " & pBranchId)
                Else
                    objDCashierAccounts.ExecuteQueryData("Update CashierAccounts set Status = 2, BranchCode = " & pTBranchId & " where CashierId = " & pCode & " And BranchCode = " & pBranchId)
                End If
                ' True is returned whenever both statements run without an exception; the number
                ' of rows affected is not checked.
                Return True
            Catch ex As Exception
                Throw LANVOVEXError(ex, "ChangeBrCodeForUser", "bCashier.vb")
            End Try
        Finally
            ' Runs whether or not an exception was rethrown.
            objDCashierAccounts = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes straight through to the data layer; the account number is handed on unchanged as a
    ''' Double.
    ''' </summary>
    Public Function CheckAcNoForSameBr(ByVal pBranchCode As Integer, ByVal pCashierID As Integer, ByVal pAcno As Double, ByVal pCurrencyCode As String) As Boolean
        Try
            Dim objDCashierAccounts As New dCashierAccounts
            CheckAcNoForSameBr = objDCashierAccounts.CheckAcNoForSameBr(pBranchCode, pCashierID, pAcno, pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAcNoForSameBr", "bCashier.vb")
        End Try
    End Function
End Class
#End Region
