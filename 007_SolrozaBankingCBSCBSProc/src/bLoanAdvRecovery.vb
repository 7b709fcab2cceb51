' Holds one loan advance-recovery record in memory, moves it between typed properties and the
' first row of a DataTable, and checks it against its loan account before it is saved. The
' GetRecord family asks the CBSData.dLoanAdvRecovery data class for a table, keeps it in rsMain
' and copies its first row into the mvar fields through FillProperties. InsertUpdateRecord runs
' the reverse copy through FillRs and hands the whole table back to the same data class. IsValid
' and its helpers report rule failures by appending to the public ErrorStr and returning False.
' Unexpected exceptions are wrapped by LANVOVEXError with the method and module name and rethrown.
' Loading, filling and saving all share rsMain, so whichever method ran last decides which table a
' later save writes.
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bLoanAdvRecovery : Inherits BusinessCommon
    ''' <summary>
    ''' Passed to every LANVOVEXError call in this class, so a wrapped exception names this module
    ''' along with the failing method.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLoanAdvRecovery"
    ''' <summary>
    ''' Each mvar field backs the public property of the same name and holds no logic of its own;
    ''' converting between zero or empty values and database nulls happens only in FillProperties
    ''' and FillRs.
    ''' </summary>
    Private mvarAuto As Integer 'local copy
    Private mvarAcNo As Double 'local copy
    Private mvarAdjustmentType As Short 'local copy
    Private mvarAmount As Decimal 'local copy
    Private mvarCharges As Decimal 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarEntryDate As Date 'local copy
    Private mvarAuthoriseDate As Date 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarStatus As Short 'local copy
    ''' <summary>
    ''' Validation messages are appended with &amp;= and nothing in this class clears the field, so
    ''' an instance that is reused keeps earlier messages in front of new ones; messages are also
    ''' joined without any separator.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Typed as Object rather than Date so it can hold Nothing when the TrnDate column is null,
    ''' whereas the two other date fields are converted through GetDateFromDB.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarRefDailyAutoNo As Integer
    Private mvarScrollID As Integer
    Private mvarTDBatchNumber As Integer
    Private mvarEntryNode As Integer
    Private mvarAuthorisedNode As Integer
    Private mvarNewNoOfInstalment As Integer
    Private mvarNewInstAmt As Decimal
    Private mvarRefCashierAutoNo As Integer
    Private mvarChargesCommPattern As Integer
    Private mvarChargesCommSubPattern As Integer
    Private mvarSTChargesVoucherInfo As String
    Private mvarSysCalcCharges As Decimal

    ''' <summary>
    ''' Table from the most recent load or save; only its first row is ever read or written, any
    ''' further rows are ignored.
    ''' </summary>
    Private rsMain As DataTable

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    Public Property AcNo() As Double
        Get
            acno = mvarAcNo
        End Get
        Set(ByVal value As Double)
            mvarAcNo = value
        End Set
    End Property

    Public Property AdjustmentType() As Short
        Get
            adjustmenttype = mvarAdjustmentType
        End Get
        Set(ByVal value As Short)
            mvarAdjustmentType = value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            amount = mvarAmount
        End Get
        Set(ByVal value As Decimal)
            mvarAmount = value
        End Set
    End Property

    Public Property Charges() As Decimal
        Get
            charges = mvarCharges
        End Get
        Set(ByVal value As Decimal)
            mvarCharges = value
        End Set
    End Property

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
            supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor = value
        End Set
    End Property

    Public Property EntryDate() As Date
        Get
            entrydate = mvarEntryDate
        End Get
        Set(ByVal value As Date)
            mvarEntryDate = value
        End Set
    End Property

    Public Property AuthoriseDate() As Date
        Get
            authorisedate = mvarAuthoriseDate
        End Get
        Set(ByVal value As Date)
            mvarAuthoriseDate = value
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

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal value As Object)
            mvarTrnDate = value
        End Set
    End Property

    Public Property BranchCode As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property RefDailyAutoNo As Integer
        Get
            RefDailyAutoNo = mvarRefDailyAutoNo
        End Get
        Set(ByVal value As Integer)
            mvarRefDailyAutoNo = value
        End Set
    End Property

    Public Property ScrollID As Integer
        Get
            ScrollID = mvarScrollID
        End Get
        Set(ByVal value As Integer)
            mvarScrollID = value
        End Set
    End Property

    Public Property TDBatchNumber As Integer
        Get
            TDBatchNumber = mvarTDBatchNumber
        End Get
        Set(ByVal value As Integer)
            mvarTDBatchNumber = value
        End Set
    End Property

    Public Property EntryNode As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Integer)
            mvarEntryNode = value
        End Set
    End Property

    Public Property AuthorisedNode As Integer
        Get
            AuthorisedNode = mvarAuthorisedNode
        End Get
        Set(ByVal value As Integer)
            mvarAuthorisedNode = value
        End Set
    End Property

    Public Property NewNoOfInstalment As Integer
        Get
            NewNoOfInstalment = mvarNewNoOfInstalment
        End Get
        Set(ByVal value As Integer)
            mvarNewNoOfInstalment = value
        End Set
    End Property

    Public Property NewInstAmt() As Decimal
        Get
            NewInstAmt = mvarNewInstAmt
        End Get
        Set(ByVal value As Decimal)
            mvarNewInstAmt = value
        End Set
    End Property

    Public Property RefCashierAutoNo As Integer
        Get
            RefCashierAutoNo = mvarRefCashierAutoNo
        End Get
        Set(ByVal value As Integer)
            mvarRefCashierAutoNo = value
        End Set
    End Property

    Public Property ChargesCommPattern As Integer
        Get
            ChargesCommPattern = mvarChargesCommPattern
        End Get
        Set(ByVal value As Integer)
            mvarChargesCommPattern = value
        End Set
    End Property

    Public Property ChargesCommSubPattern As Integer
        Get
            ChargesCommSubPattern = mvarChargesCommSubPattern
        End Get
        Set(ByVal value As Integer)
            mvarChargesCommSubPattern = value
        End Set
    End Property

    Public Property STChargesVoucherInfo As String
        Get
            STChargesVoucherInfo = mvarSTChargesVoucherInfo
        End Get
        Set(ByVal value As String)
            mvarSTChargesVoucherInfo = value
        End Set
    End Property

    Public Property SysCalcCharges As Decimal
        Get
            SysCalcCharges = mvarSysCalcCharges
        End Get
        Set(ByVal value As Decimal)
            mvarSysCalcCharges = value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 into the properties, turning each DBNull into 0, into Nothing for TrnDate, or
    ''' into an empty string for STChargesVoucherInfo. When rsMain is Nothing or empty, every
    ''' property keeps its previous value. IIf returns Object, so each value is converted late to
    ''' the property's type on assignment.
    ''' </summary>
    Private Sub FillProperties()
        Dim r As DataRow
        If Not IsNothing(rsMain) Then
            If rsMain.Rows.Count = 0 Then Exit Sub
            r = rsMain.Rows.Item(0)

            ' Auto is read here, but FillRs never writes it back, so a save through this class
            ' does not change the record's Auto column.
            Auto_Renamed = IIf(IsDBNull(r.Item("Auto")), 0, r.Item("Auto"))
            AcNo = IIf(IsDBNull(r.Item("AcNo")), 0, r.Item("AcNo"))
            AdjustmentType = IIf(IsDBNull(r.Item("AdjustmentType")), 0, r.Item("AdjustmentType"))
            Amount = IIf(IsDBNull(r.Item("Amount")), 0, r.Item("Amount"))
            Charges = IIf(IsDBNull(r.Item("Charges")), 0, r.Item("Charges"))
            Operator_Renamed = IIf(IsDBNull(r.Item("Operator")), 0, r.Item("Operator"))
            Supervisor = IIf(IsDBNull(r.Item("Supervisor")), 0, r.Item("Supervisor"))
            EntryDate = GetDateFromDB(r.Item("EntryDate"))
            AuthoriseDate = GetDateFromDB(r.Item("AuthoriseDate"))
            Authorised = IIf(IsDBNull(r.Item("Authorised")), 0, r.Item("Authorised"))
            Status = IIf(IsDBNull(r.Item("Status")), 0, r.Item("Status"))
            TrnDate = IIf(IsDBNull(r.Item("TrnDate")), Nothing, r.Item("TrnDate"))
            BranchCode = IIf(IsDBNull(r.Item("BranchCode")), 0, r.Item("BranchCode"))
            RefDailyAutoNo = IIf(IsDBNull(r.Item("RefDailyAutoNo")), 0, r.Item("RefDailyAutoNo"))
            ScrollID = IIf(IsDBNull(r.Item("ScrollID")), 0, r.Item("ScrollID"))
            TDBatchNumber = IIf(IsDBNull(r.Item("TDBatchNumber")), 0, r.Item("TDBatchNumber"))
            EntryNode = IIf(IsDBNull(r.Item("EntryNode")), 0, r.Item("EntryNode"))
            AuthorisedNode = IIf(IsDBNull(r.Item("AuthorisedNode")), 0, r.Item("AuthorisedNode"))
            NewNoOfInstalment = IIf(IsDBNull(r.Item("NewNoOfInstalment")), 0, r.Item("NewNoOfInstalment"))
            NewInstAmt = IIf(IsDBNull(r.Item("NewInstAmt")), 0, r.Item("NewInstAmt"))
            RefCashierAutoNo = IIf(IsDBNull(r.Item("RefCashierAutoNo")), 0, r.Item("RefCashierAutoNo"))
            ChargesCommPattern = IIf(IsDBNull(r.Item("ChargesCommPattern")), 0, r.Item("ChargesCommPattern"))
            ChargesCommSubPattern = IIf(IsDBNull(r.Item("ChargesCommSubPattern")), 0, r.Item("ChargesCommSubPattern"))
            STChargesVoucherInfo = IIf(IsDBNull(r.Item("STChargesVoucherInfo")), "", r.Item("STChargesVoucherInfo"))
            SysCalcCharges = IIf(IsDBNull(r.Item("SysCalcCharges")), 0, r.Item("SysCalcCharges"))
        End If
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: any zero number, null date or empty string is written as DBNull.
    ''' A real zero therefore does not survive a round trip as a value; for example Charges = 0 is
    ''' stored as null and reads back as 0. Does nothing when rsMain is Nothing or has no rows.
    ''' </summary>
    Private Sub FillRs()
        Dim r As DataRow
        If Not IsNothing(rsMain) Then
            If rsMain.Rows.Count = 0 Then Exit Sub
            r = rsMain.Rows.Item(0)

            r.Item("AcNo") = IIf(AcNo = 0, DBNull.Value, AcNo)
            r.Item("AdjustmentType") = IIf(AdjustmentType = 0, DBNull.Value, AdjustmentType)
            r.Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
            r.Item("Charges") = IIf(Charges = 0, DBNull.Value, Charges)
            r.Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            r.Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            r.Item("EntryDate") = GetDateForDB(EntryDate)
            r.Item("AuthoriseDate") = GetDateForDB(AuthoriseDate)
            r.Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            r.Item("Status") = IIf(Status = 0, DBNull.Value, Status)
            ' TrnDate is an Object, so IsDateNull decides whether it counts as empty; this covers
            ' the Nothing that FillProperties stores for a null column.
            r.Item("TrnDate") = IIf(IsDateNull(TrnDate), DBNull.Value, TrnDate)
            r.Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            r.Item("RefDailyAutoNo") = IIf(RefDailyAutoNo = 0, DBNull.Value, RefDailyAutoNo)
            r.Item("ScrollID") = IIf(ScrollID = 0, DBNull.Value, ScrollID)
            r.Item("TDBatchNumber") = IIf(TDBatchNumber = 0, DBNull.Value, TDBatchNumber)
            r.Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            r.Item("AuthorisedNode") = IIf(AuthorisedNode = 0, DBNull.Value, AuthorisedNode)
            r.Item("NewNoOfInstalment") = IIf(NewNoOfInstalment = 0, DBNull.Value, NewNoOfInstalment)
            r.Item("NewInstAmt") = IIf(NewInstAmt = 0, DBNull.Value, NewInstAmt)
            r.Item("RefCashierAutoNo") = IIf(RefCashierAutoNo = 0, DBNull.Value, RefCashierAutoNo)
            r.Item("ChargesCommPattern") = IIf(ChargesCommPattern = 0, DBNull.Value, ChargesCommPattern)
            r.Item("ChargesCommSubPattern") = IIf(ChargesCommSubPattern = 0, DBNull.Value, ChargesCommSubPattern)
            r.Item("STChargesVoucherInfo") = IIf(String.IsNullOrEmpty(STChargesVoucherInfo), DBNull.Value, STChargesVoucherInfo)
            r.Item("SysCalcCharges") = IIf(SysCalcCharges = 0, DBNull.Value, SysCalcCharges)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the data class returns at least one row; otherwise the function's
    ''' default False is returned. In that case rsMain has already been replaced by the empty table
    ''' while the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Long) As Boolean
        Dim dll As CBSData.dLoanAdvRecovery
        Try
            dll = New CBSData.dLoanAdvRecovery
            rsMain = dll.GetRecord(pAuto, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dll = Nothing
        End Try
    End Function

    ''' <summary>
    ''' For Update, the record must have been loaded first, since FillRs overwrites row 0. For
    ''' Insert, a new row is placed at position 0, so FillRs fills the new row and any loaded
    ''' row is left as it was.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dl As CBSData.dLoanAdvRecovery
        Try
            dl = New CBSData.dLoanAdvRecovery
            ' When nothing has been loaded yet, GetRecord(0) replaces this new empty DataTable
            ' with whatever the data class returns for key 0. This gives FillRs a table carrying
            ' the record's columns, so the New DataTable assigned here does not itself survive.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(0)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' NewRow builds a row with the table's columns without adding it; InsertAt puts it
                ' in position 0, which is where FillRs writes.
                rsMain.Rows.InsertAt(rsMain.NewRow, 0)
            End If
            ' If the table still has no rows at this point, as with an Update on an instance that
            ' never loaded a record, FillRs exits and the table goes to the data class unchanged.
            FillRs()
            InsertUpdateRecord = dl.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dl = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Starts out True and can only be lowered. The account check comes first and leaves at once on
    ''' failure, because objAcMaster is still Nothing then and the With block would fail. Both
    ''' amount checks always run, so ErrorStr can gain both messages in one call.
    ''' </summary>
    Public Function IsValid(ByVal InsertUpdateEnum As DataUpdateEnum) As Boolean
        Dim objAcMaster As bAccounts = Nothing
        Try
            IsValid = True
            If IsValidAccount(AcNo, objAcMaster, InsertUpdateEnum) = False Then
                IsValid = False
                Exit Function
            End If
            With objAcMaster.LoanDetails
                ' The outstanding due is everything due minus everything recovered. For example,
                ' dues of 1000 + 200 + 0 + 50 = 1250 and recoveries of 300 give totalDue 950, so
                ' an Amount of 900 fails and 950 passes.
                Dim dueTotal As Decimal = .DuePrinciple + .DueInterest + .DuePenal + .DueCharges
                Dim recTotal As Decimal = .RecPrinciple + .RecInterest + .RecPenal + .RecCharges
                Dim totalDue As Decimal = dueTotal - recTotal
                If Amount < totalDue Then
                    ErrorStr &= " Advance recovery amount must be greater than or equal to total due amount " & totalDue.ToString("0.00")
                    IsValid = False
                End If
                ' Abs makes the limit positive whatever the sign of ClearBalance; a balance of
                ' -5000 gives balAmount 5000, so an Amount of 6000 fails while 5000 passes.
                Dim balAmount As Decimal = Math.Abs(objAcMaster.AccountMaster.ClearBalance)
                If Amount > balAmount Then
                    ErrorStr &= " Advance recovery amount must be less than or equal to balance " & balAmount.ToString("0.00")
                    IsValid = False
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Runs ordered checks and returns on the first failure: the account must load, must have the
    ''' Loans base type, and must pass its own IsValidAccount. On Insert only, it must also have no
    ''' pending advance-recovery entry. objOutAccounts is cleared first and set only on success, so
    ''' callers receive Nothing whenever the result is False.
    ''' </summary>
    Public Function IsValidAccount(ByVal pAcNo As Long, ByRef objOutAccounts As bAccounts, ByVal InsertUpdateEnum As DataUpdateEnum) As Boolean
        Dim objAcMaster As bAccounts = Nothing
        Try
            objOutAccounts = Nothing
            objAcMaster = New bAccounts
            If objAcMaster.GetRecord(pAcNo, Nothing, 0, 0, True, True) = False Then
                ' The loaded account's own ErrorStr is copied into this object's ErrorStr, so a
                ' caller reads every message from one place.
                ErrorStr &= objAcMaster.ErrorStr
                Return False
            End If
            If objAcMaster.BaseType <> BaseTypes.Loans Then
                ErrorStr &= "Given account is not of loan type"
                Return False
            End If
            If objAcMaster.IsValidAccount = False Then
                ErrorStr &= objAcMaster.ErrorStr
                Return False
            End If
            ' Only inserts run the existing-entry check, so on Update an entry already on file for
            ' the account does not by itself fail validation.
            If InsertUpdateEnum = DataUpdateEnum.Insert Then
                If CheckAcNoExitsInAdvRecovery(pAcNo) = True Then
                    ' No message is added here; CheckAcNoExitsInAdvRecovery has already appended
                    ' its own.
                    Return False
                End If
            End If
            objOutAccounts = objAcMaster
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", g_modName)
        Finally
            ' Clears only the local reference; on success objOutAccounts still points to the same
            ' account object, which IsValid then reads.
            objAcMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Any row at all returned by GetRSByAcNo counts as a blocking entry and appends the message.
    ''' The result is inverted compared with the validators: True means a row was found, so the
    ''' account fails validation.
    ''' </summary>
    Public Function CheckAcNoExitsInAdvRecovery(ByVal AcNo As Long) As Boolean
        Dim db As CBSData.dLoanAdvRecovery
        Dim rsTd As DataTable
        Try
            CheckAcNoExitsInAdvRecovery = False
            db = New CBSData.dLoanAdvRecovery
            rsTd = db.GetRSByAcNo(AcNo)
            If rsTd.Rows.Count > 0 Then
                ErrorStr &= "There is an unauthorised entry for advance loan recovery for this account"
                CheckAcNoExitsInAdvRecovery = True
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAcNoExitsInAdvRecovery", g_modName)
        Finally
            db = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same load pattern as GetRecord, keyed by branch, transaction date and cashier number. rsMain
    ''' is replaced even when no row matches, and then the function returns its default False.
    ''' </summary>
    Public Function GetRecordByCashierAuto(ByVal BranchCode As Integer, ByVal TrnDate As Date, ByVal CashierAuto As Long) As Boolean
        Dim dll As CBSData.dLoanAdvRecovery
        Try
            dll = New CBSData.dLoanAdvRecovery
            rsMain = dll.GetRecordByCashierAuto(BranchCode, TrnDate, CashierAuto)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByCashierAuto = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCashierAuto", g_modName)
        Finally
            dll = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same load pattern keyed by branch, transaction date and daily number. As with the cashier
    ''' lookup, an unmatched lookup leaves an empty rsMain, so a later Update through FillRs writes
    ''' nothing into it.
    ''' </summary>
    Public Function GetRecordByDailyAuto(ByVal BranchCode As Integer, ByVal TrnDate As Date, ByVal DailyAuto As Long) As Boolean
        Dim dll As CBSData.dLoanAdvRecovery
        Try
            dll = New CBSData.dLoanAdvRecovery
            rsMain = dll.GetRecordByDailyAuto(BranchCode, TrnDate, DailyAuto)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByDailyAuto = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", g_modName)
        Finally
            dll = Nothing
        End Try
    End Function

End Class
