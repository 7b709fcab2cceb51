' Wraps one loan pre-closure record: the data class dLoanPreCloser returns a DataTable, and its
' first row is copied into the properties by FillProperties and copied back by FillRs before
' saving. The validation methods check the loan account and amount, and
' GenerateTrfForLoanPrecloser posts two transfer legs against a linked clearing transaction. Every
' loader replaces the shared rsMain table, and InsertUpdateRecord writes into whatever table is
' there, so the last lookup decides which row a save touches. ErrorStr gathers messages from all
' validators and is never cleared here.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bLoanPrecloser
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every Catch block, so a rethrown error
    ''' identifies this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLoanPrecloser"
    Private mvarAuto As Integer
    Private mvarAcNo As Double
    Private mvarAdjustmentType As Int16
    Private mvarAmount As Decimal
    Private mvarCharges As Decimal
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarEntryDate As Date
    Private mvarAuthoriseDate As Date
    Private mvarAuthorised As Int16
    Private mvarStatus As Int16
    ''' <summary>
    ''' Each failing check appends to this string with no separator and no reset, so it holds
    ''' messages from every earlier failed call on the same instance.
    ''' </summary>
    Public ErrorStr As String

    ''EXTRAS FIELDS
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
    Private mvarPrecloserCharges As Decimal
    Private mvarRefClgAuto As Integer
    Private mvarRefClgTrnDate As Date
    Private mvarPostingStatus As Int16

    ''' <summary>
    ''' Holds the record currently loaded. Only Rows(0) is read or written, and each GetRecord
    ''' variant overwrites the reference, even with an empty table.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Record key. FillRs never writes it back to the row; InsertUpdateRecord refreshes it from the
    ''' row after saving.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property

    Public Property AdjustmentType() As Int16
        Get
            AdjustmentType = mvarAdjustmentType
        End Get
        Set(ByVal Value As Int16)
            mvarAdjustmentType = Value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    Public Property Charges() As Decimal
        Get
            Charges = mvarCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarCharges = Value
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

    Public Property EntryDate() As Date
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Date)
            mvarEntryDate = Value
        End Set
    End Property

    Public Property AuthoriseDate() As Date
        Get
            AuthoriseDate = mvarAuthoriseDate
        End Get
        Set(ByVal Value As Date)
            mvarAuthoriseDate = Value
        End Set
    End Property

    Public Property Authorised() As Int16
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Int16)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Int16)
            mvarStatus = Value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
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

    Public Property RefDailyAutoNo() As Integer
        Get
            RefDailyAutoNo = mvarRefDailyAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarRefDailyAutoNo = Value
        End Set
    End Property

    Public Property ScrollID() As Integer
        Get
            ScrollID = mvarScrollID
        End Get
        Set(ByVal Value As Integer)
            mvarScrollID = Value
        End Set
    End Property

    Public Property TDBatchNumber() As Integer
        Get
            TDBatchNumber = mvarTDBatchNumber
        End Get
        Set(ByVal Value As Integer)
            mvarTDBatchNumber = Value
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

    Public Property AuthorisedNode() As Integer
        Get
            AuthorisedNode = mvarAuthorisedNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorisedNode = Value
        End Set
    End Property

    Public Property NewNoOfInstalment() As Integer
        Get
            NewNoOfInstalment = mvarNewNoOfInstalment
        End Get
        Set(ByVal Value As Integer)
            mvarNewNoOfInstalment = Value
        End Set
    End Property

    Public Property NewInstAmt() As Decimal
        Get
            NewInstAmt = mvarNewInstAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarNewInstAmt = Value
        End Set
    End Property

    Public Property RefCashierAutoNo() As Integer
        Get
            RefCashierAutoNo = mvarRefCashierAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarRefCashierAutoNo = Value
        End Set
    End Property

    Public Property ChargesCommPattern() As Integer
        Get
            ChargesCommPattern = mvarChargesCommPattern
        End Get
        Set(ByVal Value As Integer)
            mvarChargesCommPattern = Value
        End Set
    End Property

    Public Property ChargesCommSubPattern() As Integer
        Get
            ChargesCommSubPattern = mvarChargesCommSubPattern
        End Get
        Set(ByVal Value As Integer)
            mvarChargesCommSubPattern = Value
        End Set
    End Property

    Public Property STChargesVoucherInfo() As String
        Get
            STChargesVoucherInfo = mvarSTChargesVoucherInfo
        End Get
        Set(ByVal Value As String)
            mvarSTChargesVoucherInfo = Value
        End Set
    End Property

    Public Property SysCalcCharges() As Decimal
        Get
            SysCalcCharges = mvarSysCalcCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarSysCalcCharges = Value
        End Set
    End Property

    Public Property PrecloserCharges() As Decimal
        Get
            PrecloserCharges = mvarPrecloserCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarPrecloserCharges = Value
        End Set
    End Property

    Public Property RefClgAuto() As Integer
        Get
            RefClgAuto = mvarRefClgAuto
        End Get
        Set(ByVal Value As Integer)
            mvarRefClgAuto = Value
        End Set
    End Property

    Public Property RefClgTrnDate() As Date
        Get
            RefClgTrnDate = mvarRefClgTrnDate
        End Get
        Set(ByVal Value As Date)
            mvarRefClgTrnDate = Value
        End Set
    End Property

    Public Property PostingStatus() As Int16
        Get
            PostingStatus = mvarPostingStatus
        End Get
        Set(ByVal Value As Int16)
            mvarPostingStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies Rows(0) into the properties and turns DB nulls into 0, an empty string or Nothing. If
    ''' the table is missing or empty it returns without changing anything, so the properties keep
    ''' whatever values they had before. Each value is converted implicitly to the property's type,
    ''' so a column whose type does not match throws and is caught by the calling loader.
    ''' </summary>
    Private Sub FillProperties()
        If IsNothing(rsMain) = True Then Exit Sub
        If rsMain.Rows.Count = 0 Then Exit Sub
        With rsMain.Rows(0)
            Auto_Renamed = IIf(IsDBNull(.Item("Auto")) = True, 0, .Item("Auto"))
            AcNo = IIf(IsDBNull(.Item("AcNo")) = True, 0, .Item("AcNo"))
            AdjustmentType = IIf(IsDBNull(.Item("AdjustmentType")) = True, 0, .Item("AdjustmentType"))
            Amount = IIf(IsDBNull(.Item("Amount")) = True, 0, .Item("Amount"))
            Charges = IIf(IsDBNull(.Item("Charges")) = True, 0, .Item("Charges"))
            Operator_Renamed = IIf(IsDBNull(.Item("Operator")) = True, 0, .Item("Operator"))
            Supervisor = IIf(IsDBNull(.Item("Supervisor")) = True, 0, .Item("Supervisor"))
            ' Nullable dates go through GetDateFromDB rather than IIf, so that FillRs can reverse
            ' them with GetDateForDB.
            EntryDate = GetDateFromDB(.Item("EntryDate"))
            AuthoriseDate = GetDateFromDB(.Item("AuthoriseDate"))
            Authorised = IIf(IsDBNull(.Item("Authorised")) = True, 0, .Item("Authorised"))
            Status = IIf(IsDBNull(.Item("Status")) = True, 0, .Item("Status"))
            TrnDate = IIf(IsDBNull(.Item("TrnDate")) = True, Nothing, .Item("TrnDate"))
            BranchCode = IIf(IsDBNull(.Item("BranchCode")) = True, 0, .Item("BranchCode"))
            RefDailyAutoNo = IIf(IsDBNull(.Item("RefDailyAutoNo")) = True, 0, .Item("RefDailyAutoNo"))
            ScrollID = IIf(IsDBNull(.Item("ScrollID")) = True, 0, .Item("ScrollID"))
            TDBatchNumber = IIf(IsDBNull(.Item("TDBatchNumber")) = True, 0, .Item("TDBatchNumber"))
            EntryNode = IIf(IsDBNull(.Item("EntryNode")) = True, 0, .Item("EntryNode"))
            AuthorisedNode = IIf(IsDBNull(.Item("AuthorisedNode")) = True, 0, .Item("AuthorisedNode"))
            NewNoOfInstalment = IIf(IsDBNull(.Item("NewNoOfInstalment")) = True, 0, .Item("NewNoOfInstalment"))
            NewInstAmt = IIf(IsDBNull(.Item("NewInstAmt")) = True, 0, .Item("NewInstAmt"))
            RefCashierAutoNo = IIf(IsDBNull(.Item("RefCashierAutoNo")) = True, 0, .Item("RefCashierAutoNo"))
            ChargesCommPattern = IIf(IsDBNull(.Item("ChargesCommPattern")) = True, 0, .Item("ChargesCommPattern"))
            ChargesCommSubPattern = IIf(IsDBNull(.Item("ChargesCommSubPattern")) = True, 0, .Item("ChargesCommSubPattern"))
            STChargesVoucherInfo = IIf(IsDBNull(.Item("STChargesVoucherInfo")) = True, "", .Item("STChargesVoucherInfo"))
            SysCalcCharges = IIf(IsDBNull(.Item("SysCalcCharges")) = True, 0, .Item("SysCalcCharges"))
            PrecloserCharges = IIf(IsDBNull(.Item("PrecloserCharges")) = True, 0, .Item("PrecloserCharges"))
            RefClgAuto = IIf(IsDBNull(.Item("RefClgAuto")) = True, 0, .Item("RefClgAuto"))
            RefClgTrnDate = GetDateFromDB(.Item("RefClgTrnDate"))
            PostingStatus = IIf(IsDBNull(.Item("PostingStatus")) = True, 0, .Item("PostingStatus"))
        End With
    End Sub

    ''' <summary>
    ''' Mirror of FillProperties. It writes every property except Auto into Rows(0) and stores zero
    ''' or empty values as DBNull. The round trip is symmetric: an Amount of 0 is saved as NULL and
    ''' reads back as 0, so a real zero and a missing value cannot be told apart. It does nothing
    ''' when the table is missing or has no rows.
    ''' </summary>
    Private Sub FillRs()
        If IsNothing(rsMain) = True Then Exit Sub
        If rsMain.Rows.Count = 0 Then Exit Sub
        With rsMain.Rows(0)
            .Item("AcNo") = IIf(AcNo = 0, DBNull.Value, AcNo)
            .Item("AdjustmentType") = IIf(AdjustmentType = 0, DBNull.Value, AdjustmentType)
            .Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
            .Item("Charges") = IIf(Charges = 0, DBNull.Value, Charges)
            .Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            .Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            .Item("EntryDate") = GetDateForDB(EntryDate)
            .Item("AuthoriseDate") = GetDateForDB(AuthoriseDate)
            .Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            .Item("Status") = IIf(Status = 0, DBNull.Value, Status)
            .Item("TrnDate") = IIf(IsDateNull(TrnDate) = True, DBNull.Value, TrnDate)
            .Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            .Item("RefDailyAutoNo") = IIf(RefDailyAutoNo = 0, DBNull.Value, RefDailyAutoNo)
            .Item("ScrollID") = IIf(ScrollID = 0, DBNull.Value, ScrollID)
            .Item("TDBatchNumber") = IIf(TDBatchNumber = 0, DBNull.Value, TDBatchNumber)
            .Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            .Item("AuthorisedNode") = IIf(AuthorisedNode = 0, DBNull.Value, AuthorisedNode)
            .Item("NewNoOfInstalment") = IIf(NewNoOfInstalment = 0, DBNull.Value, NewNoOfInstalment)
            .Item("NewInstAmt") = IIf(NewInstAmt = 0, DBNull.Value, NewInstAmt)
            .Item("RefCashierAutoNo") = IIf(RefCashierAutoNo = 0, DBNull.Value, RefCashierAutoNo)
            .Item("ChargesCommPattern") = IIf(ChargesCommPattern = 0, DBNull.Value, ChargesCommPattern)
            .Item("ChargesCommSubPattern") = IIf(ChargesCommSubPattern = 0, DBNull.Value, ChargesCommSubPattern)
            .Item("STChargesVoucherInfo") = IIf(String.IsNullOrEmpty(STChargesVoucherInfo) = True, DBNull.Value, STChargesVoucherInfo)
            .Item("SysCalcCharges") = IIf(SysCalcCharges = 0, DBNull.Value, SysCalcCharges)
            .Item("PrecloserCharges") = IIf(PrecloserCharges = 0, DBNull.Value, PrecloserCharges)
            .Item("RefClgAuto") = IIf(RefClgAuto = 0, DBNull.Value, RefClgAuto)
            .Item("RefClgTrnDate") = GetDateForDB(RefClgTrnDate)
            .Item("PostingStatus") = IIf(PostingStatus = 0, DBNull.Value, PostingStatus)
        End With
    End Sub

    ''' <summary>
    ''' Loads the record keyed by pAuto and fills the properties. It returns False, the default,
    ''' when no row matches. In that case rsMain is still replaced by the empty table and the
    ''' properties keep their previous values. Data-layer errors are wrapped and rethrown.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Long) As Boolean
        Dim dBABooking As dLoanPreCloser
        Try
            dBABooking = New dLoanPreCloser()
            rsMain = dBABooking.GetRecord(pAuto)
            ' Without this guard FillProperties would run on an empty table, but rsMain would
            ' still point at the empty result.
            If rsMain.Rows.Count = 0 Then
                Exit Function
            End If
            FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dBABooking = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties through dLoanPreCloser. Call GetRecord first to update an
    ''' existing row. For Insert, the table must have no rows before the new row is appended,
    ''' because FillRs only fills Rows(0). UpdateMode is ByRef but is only read here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dAccBooking As dLoanPreCloser
        Try
            dAccBooking = New dLoanPreCloser()
            ' When nothing has been loaded yet, GetRecord(0) replaces the placeholder table with
            ' the data layer's result for key 0. If no row comes back, the properties set by the
            ' caller are left untouched, because FillProperties is skipped.
            If rsMain Is Nothing Then
                rsMain = New DataTable()
                Call GetRecord(0)
            End If
            ' In Update mode no row is added, so an empty table (for example, after a lookup that
            ' found nothing) leaves FillRs with no row to write.
            If UpdateMode = DataUpdateEnum.Insert Then rsMain.Rows.Add(rsMain.NewRow())
            Call FillRs()
            InsertUpdateRecord = dAccBooking.InsertUpdateRecord(rsMain)
            ' Reads the key back from Rows(0) after the data layer's save, so that a later
            ' GetRecord or GenerateTrfForLoanPrecloser on this instance can use Auto_Renamed.
            mvarAuto = rsMain.Rows(0).Item("Auto")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dAccBooking = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the account checks in IsValidAccount and then limits the pre-closure Amount to the
    ''' absolute clear balance of the loan account. It returns True only if both pass, and appends a
    ''' message to ErrorStr for each failure. Data errors are rethrown under the name
    ''' IsValidAccount.
    ''' </summary>
    Public Function IsValid(ByVal InsertUpdateEnum As DataUpdateEnum) As Boolean
        'Basic Checks
        Dim objAc As bAccounts = Nothing
        Dim DueAMt As Decimal
        Dim MaxAmt As Decimal
        Try
            IsValid = True
            'Validate the account
            If IsValidAccount(CLng(AcNo), objAc, InsertUpdateEnum) = False Then
                IsValid = False
                Exit Function
            End If

            With objAc.LoanDetails
                DueAMt = (.DuePrinciple + .DueInterest + .DuePenal + .DueCharges) - (.RecPrinciple + .RecInterest + .RecPenal + .RecCharges)
                ' The balance is taken as an absolute value, so its sign does not matter. For
                ' example, a clear balance of -25000 gives MaxAmt 25000: an Amount of 25000 passes
                ' and 25000.01 fails.
                MaxAmt = Math.Abs(objAc.AccountMaster.ClearBalance)
                If Amount > MaxAmt Then
                    ErrorStr = ErrorStr & " Precloser amount amount must be less than or equal to balance " & MaxAmt.ToString("0.00")
                    IsValid = False
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Chains the account checks and stops at the first failure, each failure adding a reason to
    ''' ErrorStr: the account must load, have BaseType 5, pass the account's own IsValidAccount, and
    ''' not be matured. On Insert it must also have no existing pre-closure rows. objOutAccounts is
    ''' cleared at the start and set only when every check passes, so callers may use it only after
    ''' a True result.
    ''' </summary>
    Public Function IsValidAccount(ByVal pAcNo As Long, ByRef objOutAccounts As bAccounts, ByVal InsertUpdateEnum As DataUpdateEnum) As Boolean
        Dim objAc As bAccounts
        Try
            objOutAccounts = Nothing
            objAc = New bAccounts()
            ' The arguments after pAcNo are passed exactly as the bAccounts loader expects them,
            ' and the loaded LoanDetails and AccountMaster are used by later checks and by
            ' IsValid.
            If objAc.GetRecord(pAcNo, Nothing, 0, 0.0F, True, True) = False Then
                ErrorStr = ErrorStr & objAc.ErrorStr
                IsValidAccount = False
                Exit Function
            End If
            ' 5 is the only BaseType accepted; any other value is rejected with the message that
            ' the account is not a loan.
            If objAc.BaseType <> 5 Then
                ErrorStr = ErrorStr & "Given account is not of loan type"
                IsValidAccount = False
                Exit Function
            End If
            If objAc.IsValidAccount() = False Then
                ErrorStr = ErrorStr & objAc.ErrorStr
                IsValidAccount = False
                Exit Function
            End If
            ' A loan whose due instalments have reached the total is rejected. For example, 12 due
            ' of 12 is refused, while 11 of 12 goes on to the next check.
            If objAc.LoanDetails.DueInstalment >= objAc.LoanDetails.NumberOfInst Then
                ErrorStr = ErrorStr & "Pre-closer is not allowed in matured Loan."
                IsValidAccount = False
                Exit Function
            End If

            ' Only new entries are checked for an existing pre-closure row, so the row being
            ' updated does not block its own update.
            If InsertUpdateEnum = DataUpdateEnum.Insert Then
                If CheckAcNoExitsInPrecloser(pAcNo) = True Then
                    IsValidAccount = False
                    Exit Function
                End If
            End If

            objOutAccounts = objAc
            IsValidAccount = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", g_modName)
        Finally
            ' Only the local reference is cleared here; objOutAccounts was already given the same
            ' object, so the caller still has it.
            objAc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True, and appends a message to ErrorStr, when GetRSByAcNo returns any row for the
    ''' account. Which rows count is decided by the data layer. The AcNo parameter hides the class
    ''' property of the same name inside this method.
    ''' </summary>
    Public Function CheckAcNoExitsInPrecloser(ByVal AcNo As Long) As Boolean
        Dim rsIn As DataTable
        Dim dldLoanPreCloser As dLoanPreCloser
        Try
            CheckAcNoExitsInPrecloser = False
            dldLoanPreCloser = New dLoanPreCloser()

            rsIn = dldLoanPreCloser.GetRSByAcNo(AcNo)
            If rsIn.Rows.Count > 0 Then
                ErrorStr = ErrorStr & "There is an unauthorised entry for loan precloser for this account"
                CheckAcNoExitsInPrecloser = True
                Exit Function
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAcNoExitsInPrecloser", g_modName)
        Finally
            dldLoanPreCloser = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same load pattern as GetRecord, but the lookup key is branch, transaction date and cashier
    ''' number. A miss still replaces rsMain with the empty result and returns False.
    ''' </summary>
    Public Function GetRecordByCashierAuto(ByVal BranchCode As Integer, ByVal TrnDate As Date, ByVal CashierAuto As Long) As Boolean
        Dim dBABooking As dLoanPreCloser
        Try
            dBABooking = New dLoanPreCloser()
            rsMain = dBABooking.GetRecordByCashierAuto(BranchCode, TrnDate, CashierAuto)
            If rsMain.Rows.Count = 0 Then
                Exit Function
            End If
            FillProperties()
            GetRecordByCashierAuto = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCashierAuto", g_modName)
        Finally
            dBABooking = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same load pattern, keyed by branch, transaction date and daily transaction number. It
    ''' returns False and leaves the properties unchanged when no row matches.
    ''' </summary>
    Public Function GetRecordByDailyAuto(ByVal BranchCode As Integer, ByVal TrnDate As Date, ByVal DailyAuto As Long) As Boolean
        Dim dBABooking As dLoanPreCloser
        Try
            dBABooking = New dLoanPreCloser()
            rsMain = dBABooking.GetRecordByDailyAuto(BranchCode, TrnDate, DailyAuto)
            If rsMain.Rows.Count = 0 Then
                Exit Function
            End If
            FillProperties()
            GetRecordByDailyAuto = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", g_modName)
        Finally
            dBABooking = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same load pattern, keyed by branch, transaction date and clearing transaction number. A miss
    ''' leaves rsMain empty, so a later InsertUpdateRecord in Update mode has no row to write.
    ''' </summary>
    Public Function GetRecordByClgAuto(ByVal BranchCode As Integer, ByVal TrnDate As Date, ByVal ClgAuto As Long) As Boolean
        Dim dBABooking As dLoanPreCloser
        Try
            dBABooking = New dLoanPreCloser()
            rsMain = dBABooking.GetRecordByClgAuto(BranchCode, TrnDate, ClgAuto)
            If rsMain.Rows.Count = 0 Then
                Exit Function
            End If
            FillProperties()
            GetRecordByClgAuto = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByClgAuto", g_modName)
        Finally
            dBABooking = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the pre-closure record, fetches its clearing transaction, and posts two daily
    ''' transactions with one bDailyTransactions object. The first leg goes to the loan account; the
    ''' second is a debit on the clearing transaction's account. It then records the first leg's
    ''' TrnAuto against this pre-closure. It returns False if either record is missing, if
    ''' validation fails, or if the first insert fails; otherwise it returns True.
    ''' </summary>
    Public Function GenerateTrfForLoanPrecloser(ByVal pValueAuto As Integer, ByVal pCloseAutoNo As Integer, ByVal pWorkingDate As Date) As Boolean
        Dim RefBookingAuto As Integer
        Dim objClgTrn As bClearingTransactions
        Dim objDailyTrn As bDailyTransactions
        Try
            ' Loading here overwrites every property of this instance with the stored record, so
            ' any values the caller set earlier are discarded.
            If GetRecord(pCloseAutoNo) = False Then
                GenerateTrfForLoanPrecloser = False
                Exit Function
            End If
            objClgTrn = New bClearingTransactions

            ' RefClgAuto, RefClgTrnDate and BranchCode come from the record just loaded, so this
            ' lookup depends on the earlier GetRecord succeeding.
            If objClgTrn.GetRecord(RefClgAuto, RefClgTrnDate, BranchCode) = False Then
                GenerateTrfForLoanPrecloser = False
                Exit Function
            End If
            objDailyTrn = New bDailyTransactions
            With objDailyTrn
                .AcNo = AcNo
                .AcType = gAccountType(.AcNo)
                ' The posted amount is taken from the clearing transaction, not from this record's
                ' Amount property.
                .Amount = objClgTrn.Amount
                .BranchCode = objClgTrn.BranchCode
                .TrnType = TransactionTypeEnum.Transfer
                ' Inside this With block, only names that start with a dot refer to objDailyTrn;
                ' unqualified AcNo, here and in the later Particulars text, means this
                ' pre-closure's loan account.
                .Particulars = "Loan Precloser Against Clg Chq No:" & objClgTrn.ChequeNumber
                .TrnDate = pWorkingDate
                .EntryNode = objClgTrn.EntryNode
                .VoucherTakenFrom = ModuleTypesEnum.enmMTLoanPreCloser
                .VoucherType = VoucherTypesEnum.enmVTTransferClearingVoucher
                .OperatorID = objClgTrn.OperatorID
                .TrnProcessType = TransProcessEnum.enmNonBatchTransaction
                ' The first leg uses the enmNCrDr nature, while the second leg below is set to a
                ' plain debit.
                .CrDr = TransactionNatureEnum.enmNCrDr
                .CurrencyCode = gAcCurrency(.AcNo)
                .TrfDrCurrencyCode = .CurrencyCode
                .ScrollID = 0
                .TDBatchNumber = 0

                If .IsValid = True Then
                    ' If the loan-side insert fails, the method exits with its default False
                    ' before any clearing-side entry is made or the booking status is updated.
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) = False Then
                        Exit Function
                    End If
                    ' TrnAuto of the first leg is kept, because the object is reused for the
                    ' second leg and its TrnAuto would be overwritten.
                    RefBookingAuto = .TrnAuto

                    ' For the second leg only the fields that differ for the clearing-account
                    ' debit are reassigned; Amount, BranchCode, TrnDate, EntryNode, OperatorID and
                    ' the currency fields are left as they were set for the first leg.
                    .AcNo = objClgTrn.Acno
                    .DepositNumber = 0
                    .Particulars = "Loan Precloser Against A/c No " & AcNo & " Clg Chq No:" & objClgTrn.ChequeNumber
                    .AcType = gAccountType(objClgTrn.Acno)
                    .CrDr = TransactionNatureEnum.enmNDr
                    .ChequeNumber = 0
                    ' The cheque date is copied from the working date already placed in TrnDate.
                    .ChequeDate = .TrnDate
                    .VoucherType = VoucherTypesEnum.CashDeposit
                    .VoucherTakenFrom = ModuleTypesEnum.enmMTLoanPreCloser
                    .SystemGenerated = 0 'No
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                    'BackEntry
                    Dim objLP As New dLoanPreCloser
                    ' Links this pre-closure's Auto to the loan-side booking number and the
                    ' working date through the data layer.
                    objLP.UpdateBookingReleaseStatus(Auto_Renamed, RefBookingAuto, .TrnDate)
                    objLP = Nothing
                    GenerateTrfForLoanPrecloser = True
                Else
                    GenerateTrfForLoanPrecloser = False
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateTrfForLoanPrecloser", g_modName)
        End Try
    End Function

End Class
