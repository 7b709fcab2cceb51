' Holds one loan subsidy transaction row as properties, loading it through the data-layer class
' dLoanSubsidyTrn into the shared table rsMain, with FillProperties copying row 0 into the fields
' and FillRs copying the fields back before a save. Zero and null are treated as the same value in
' both directions. IsValid and IsValidAccount check a loan account before a subsidy is entered,
' adding messages to ErrorStr. GenerateTrfForLoanSubsidyTrn loads a saved subsidy and its linked
' clearing transaction, posts a credit to the loan account and a journal debit to the clearing
' account, then records the credit's number against the subsidy.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass


''' <summary>
''' Each read method replaces rsMain, and a later InsertUpdateRecord on the same instance writes
''' back into that table, so the load and the save must use the same object.
''' </summary>
Public Class bLoanSubsidyTrn
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every catch block, and the result is thrown
    ''' in place of the original exception.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLoanSubsidyTrn" 'let the value of this varible as the class name

#Region "Properties declaration"
    ''' <summary>
    ''' Filled from the Auto column and read back from row 0 after InsertUpdateRecord, so it shows
    ''' whatever Auto value the data layer left in the table after saving.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarAcNo As Double
    Private mvarAmount As Decimal
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarEntryDate As Date
    Private mvarAuthoriseDate As Date
    Private mvarAuthorised As Short
    Private mvarStatus As Short
    ''' <summary>
    ''' Messages from IsValid, IsValidAccount and CheckAcNoExitsInSubsidy are added to the end of
    ''' this string and never cleared here, so texts from earlier checks carry over unless the
    ''' caller resets it.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Typed Object so it can hold Nothing when the column is DBNull; FillRs uses IsDateNull on it
    ''' instead of a zero test.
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
    Private mvarRefClgAuto As Integer
    Private mvarRefClgTrnDate As Date
    Private mvarPostingStatus As Short
    Private mvarSubsidyAcNo As Double
    Private mvarExpectedSubsidyAmount As Decimal

#End Region
#Region "Property procedures"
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
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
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
    Public Property PostingStatus() As Short
        Get
            PostingStatus = mvarPostingStatus
        End Get
        Set(ByVal Value As Short)
            mvarPostingStatus = Value
        End Set
    End Property

    Public Property SubsidyAcNo() As Double
        Get
            SubsidyAcNo = mvarSubsidyAcNo
        End Get
        Set(ByVal Value As Double)
            mvarSubsidyAcNo = Value
        End Set
    End Property
    Public Property ExpectedSubsidyAmount() As Decimal
        Get
            ExpectedSubsidyAmount = mvarExpectedSubsidyAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarExpectedSubsidyAmount = Value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Shared state between the Get methods, FillProperties, FillRs and InsertUpdateRecord; only
    ''' row 0 is ever read or written.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Does nothing when no table is loaded or the table has no rows, so the properties keep their
    ''' earlier values in that case.
    ''' </summary>
    Private Sub FillProperties()
        If Not IsNothing(rsMain) Then
            If rsMain.Rows.Count = 0 Then Exit Sub
            With rsMain.Rows(0)
                ' Each nullable column maps DBNull to 0 (TrnDate to Nothing), which matches FillRs
                ' writing 0 back as DBNull.
                Auto_Renamed = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                AcNo = IIf(IsDBNull(.Item("AcNo")), 0, .Item("AcNo"))
                Amount = IIf(IsDBNull(.Item("Amount")), 0, .Item("Amount"))
                Operator_Renamed = IIf(IsDBNull(.Item("Operator")), 0, .Item("Operator"))
                Supervisor = IIf(IsDBNull(.Item("Supervisor")), 0, .Item("Supervisor"))
                ' Date columns go through GetDateFromDB rather than the IIf pattern; FillRs uses
                ' GetDateForDB for the same three columns.
                EntryDate = GetDateFromDB(.Item("EntryDate"))
                AuthoriseDate = GetDateFromDB(.Item("AuthoriseDate"))
                Authorised = IIf(IsDBNull(.Item("Authorised")), 0, .Item("Authorised"))
                Status = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))
                TrnDate = IIf(IsDBNull(.Item("TrnDate")), Nothing, .Item("TrnDate"))
                BranchCode = IIf(IsDBNull(.Item("BranchCode")), 0, .Item("BranchCode"))
                RefDailyAutoNo = IIf(IsDBNull(.Item("RefDailyAutoNo")), 0, .Item("RefDailyAutoNo"))
                ScrollID = IIf(IsDBNull(.Item("ScrollID")), 0, .Item("ScrollID"))
                TDBatchNumber = IIf(IsDBNull(.Item("TDBatchNumber")), 0, .Item("TDBatchNumber"))
                EntryNode = IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode"))
                AuthorisedNode = IIf(IsDBNull(.Item("AuthorisedNode")), 0, .Item("AuthorisedNode"))
                NewNoOfInstalment = IIf(IsDBNull(.Item("NewNoOfInstalment")), 0, .Item("NewNoOfInstalment"))
                NewInstAmt = IIf(IsDBNull(.Item("NewInstAmt")), 0, .Item("NewInstAmt"))
                RefCashierAutoNo = IIf(IsDBNull(.Item("RefCashierAutoNo")), 0, .Item("RefCashierAutoNo"))
                RefClgAuto = IIf(IsDBNull(.Item("RefClgAuto")), 0, .Item("RefClgAuto"))
                RefClgTrnDate = GetDateFromDB(.Item("RefClgTrnDate"))
                PostingStatus = IIf(IsDBNull(.Item("PostingStatus")), 0, .Item("PostingStatus"))
                SubsidyAcNo = IIf(IsDBNull(.Item("SubsidyAcNo")), 0, .Item("SubsidyAcNo"))
                ExpectedSubsidyAmount = IIf(IsDBNull(.Item("ExpectedSubsidyAmount")), 0, .Item("ExpectedSubsidyAmount"))
            End With
        End If
    End Sub
    ''' <summary>
    ''' Auto is not written, so the key in row 0 stays as the data layer set it.
    ''' </summary>
    Private Sub FillRs()
        If Not IsNothing(rsMain) Then
            If rsMain.Rows.Count = 0 Then Exit Sub
            With rsMain.Rows(0)
                ' Any field equal to 0 becomes DBNull; e.g. Amount 0 is stored as DBNull and
                ' FillProperties reads it back as 0, so a real zero and a missing value look the
                ' same.
                .Item("AcNo") = IIf(AcNo = 0, DBNull.Value, AcNo)
                .Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
                .Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                .Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Item("EntryDate") = GetDateForDB(EntryDate)
                .Item("AuthoriseDate") = GetDateForDB(AuthoriseDate)
                .Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
                .Item("Status") = IIf(Status = 0, DBNull.Value, Status)
                ' IsDateNull decides here, so a TrnDate of Nothing becomes DBNull.
                .Item("TrnDate") = IIf(IsDateNull(TrnDate), DBNull.Value, TrnDate)
                .Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Item("RefDailyAutoNo") = IIf(RefDailyAutoNo = 0, DBNull.Value, RefDailyAutoNo)
                .Item("ScrollID") = IIf(ScrollID = 0, DBNull.Value, ScrollID)
                .Item("TDBatchNumber") = IIf(TDBatchNumber = 0, DBNull.Value, TDBatchNumber)
                .Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Item("AuthorisedNode") = IIf(AuthorisedNode = 0, DBNull.Value, AuthorisedNode)
                .Item("NewNoOfInstalment") = IIf(NewNoOfInstalment = 0, DBNull.Value, NewNoOfInstalment)
                .Item("NewInstAmt") = IIf(NewInstAmt = 0, DBNull.Value, NewInstAmt)
                .Item("RefCashierAutoNo") = IIf(RefCashierAutoNo = 0, DBNull.Value, RefCashierAutoNo)
                .Item("RefClgAuto") = IIf(RefClgAuto = 0, DBNull.Value, RefClgAuto)
                .Item("RefClgTrnDate") = GetDateForDB(RefClgTrnDate)
                .Item("PostingStatus") = IIf(PostingStatus = 0, DBNull.Value, PostingStatus)
                .Item("SubsidyAcNo") = IIf(SubsidyAcNo = 0, DBNull.Value, SubsidyAcNo)
                .Item("ExpectedSubsidyAmount") = IIf(ExpectedSubsidyAmount = 0, DBNull.Value, ExpectedSubsidyAmount)
            End With
        End If
    End Sub
    ''' <summary>
    ''' Returns False and leaves the properties unchanged when no row matches, but rsMain is still
    ''' replaced by the empty result.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Long) As Boolean
        Dim aRs As dLoanSubsidyTrn
        Try
            aRs = New dLoanSubsidyTrn
            rsMain = aRs.GetRecord(pAuto)
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            aRs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' On update this writes the current properties into the row already in rsMain; on insert it
    ''' adds a new row first.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim aRs As dLoanSubsidyTrn
        Try
            aRs = New dLoanSubsidyTrn
            ' With no table yet, the data layer is asked for key 0, and rsMain becomes whatever
            ' table it returns for that key.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                Call GetRecord(0)
            End If
            ' FillRs writes only row 0, so an inserted row gets the property values only when it
            ' is the first row in the table.
            If UpdateMode = DataUpdateEnum.Insert Then
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            Call FillRs()
            InsertUpdateRecord = aRs.InsertUpdateRecord(rsMain)
            ' Reads the key back from row 0 after the data-layer save, so Auto_Renamed reflects
            ' the stored row.
            mvarAuto = rsMain.Rows(0).Item("Auto")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            aRs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the account passes IsValidAccount and Amount does not exceed the
    ''' absolute clear balance; the catch block reports under the name IsValidAccount.
    ''' </summary>
    Public Function IsValid(ByVal InsertUpdateEnum As DataUpdateEnum) As Boolean
        Dim mAcMaster As bAccounts = Nothing, Balance As Decimal
        Try
            IsValid = True
            ' On failure mAcMaster stays Nothing, so the exit here keeps LoanDetails from being
            ' read.
            If Not IsValidAccount(AcNo, mAcMaster, InsertUpdateEnum) Then
                IsValid = False : Exit Function
            End If

            With mAcMaster.LoanDetails
                Dim mDue As Decimal = (.DuePrinciple + .DueInterest + .DuePenal + .DueCharges) - (.RecPrinciple + .RecInterest + .RecPenal + .RecCharges)
                ' The sign is dropped before comparing; e.g. a ClearBalance of -5000 gives Balance
                ' 5000, so an Amount of 6000 fails with a message showing 5000.00.
                Balance = Math.Abs(mAcMaster.AccountMaster.ClearBalance)
                If Amount > Balance Then
                    ErrorStr = ErrorStr & " Subsidy amount must be less than or equal to balance " & Balance.ToString("0.00")
                    IsValid = False
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Checks run in order and the first failure adds its message and returns False with
    ''' objOutAccounts left Nothing; only a full pass hands back the loaded bAccounts object.
    ''' </summary>
    Public Function IsValidAccount(ByVal pAcNo As Long, ByRef objOutAccounts As bAccounts, ByVal InsertUpdateEnum As DataUpdateEnum) As Boolean
        Dim mOutAccounts As bAccounts 'Must not close the Account Object
        Try
            objOutAccounts = Nothing
            mOutAccounts = New bAccounts
            ' Errors from the account load itself are copied into this object's ErrorStr.
            If Not mOutAccounts.GetRecord(pAcNo, Nothing, 0, 0, True, True) Then
                ErrorStr = ErrorStr & mOutAccounts.ErrorStr : IsValidAccount = False : Exit Function
            End If
            ' Only loan-type accounts can receive a subsidy.
            If mOutAccounts.BaseType <> BaseTypeEnum.LoanAccounts Then
                ErrorStr = ErrorStr & "Given account is not of loan type" : IsValidAccount = False : Exit Function
            End If
            ' Both the subsidy GL account and the subsidy account type on the account type must be
            ' non-zero.
            If mOutAccounts.AccountType.SubsidyGLAccount = 0 Then
                ErrorStr = ErrorStr & "Susbsidy GL Account is not set." : IsValidAccount = False : Exit Function
            End If
            If mOutAccounts.AccountType.SubsidyAcType = 0 Then
                ErrorStr = ErrorStr & "Susbsidy Account Type is not set." : IsValidAccount = False : Exit Function
            End If

            ' Runs the account's own validity check after the loan-specific setup checks.
            If Not mOutAccounts.IsValidAccount() Then
                ErrorStr = ErrorStr & mOutAccounts.ErrorStr : IsValidAccount = False : Exit Function
            End If
            ' Treated as matured once due instalments reach the instalment count; e.g. 24 due of
            ' 24 is rejected, while 23 of 24 passes.
            If mOutAccounts.LoanDetails.DueInstalment >= mOutAccounts.LoanDetails.NumberOfInst Then
                ErrorStr = ErrorStr & "Subsidy is not allowed in matured Loan." : IsValidAccount = False : Exit Function
            End If
            ' On update the account's own pending subsidy row would be found, so the duplicate
            ' check runs only for inserts.
            If InsertUpdateEnum = DataUpdateEnum.Insert Then                    'Need to check this in case of Insert only not the update 
                If Me.CheckAcNoExitsInSubsidy(pAcNo) Then IsValidAccount = False : Exit Function
            End If
            ' The bAccounts object is returned through the ByRef argument; clearing the local
            ' variable in Finally does not affect it.
            objOutAccounts = mOutAccounts
            IsValidAccount = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", g_modName)
        Finally
            mOutAccounts = Nothing
        End Try
    End Function

    'this function is used to check the A/c no into the loan subsidy table for unauthorised case
    Public Function CheckAcNoExitsInSubsidy(ByVal AcNo As Long) As Boolean
        ' Any row returned by GetRSByAcNo counts as a pending entry, and the message is added to
        ' ErrorStr as well as returning True.
        Dim rsData As DataTable, dData As dLoanSubsidyTrn
        Try
            CheckAcNoExitsInSubsidy = False
            dData = New dLoanSubsidyTrn
            rsData = dData.GetRSByAcNo(AcNo)
            If rsData.Rows.Count > 0 Then
                ErrorStr = ErrorStr & "There is an unauthorised entry for loan Subsidy for this account"
                CheckAcNoExitsInSubsidy = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAcNoExitsInSubsidy", g_modName)
        Finally
            dData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads by branch, transaction date and cashier number, following the same pattern as
    ''' GetRecord: False with properties unchanged when nothing matches.
    ''' </summary>
    Public Function GetRecordByCashierAuto(ByVal BranchCode As Integer, ByVal TrnDate As Date, ByVal CashierAuto As Long) As Boolean
        Dim aRs As dLoanSubsidyTrn
        Try
            aRs = New dLoanSubsidyTrn
            rsMain = aRs.GetRecordByCashierAuto(BranchCode, TrnDate, CashierAuto)
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecordByCashierAuto = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCashierAuto", g_modName)
        Finally
            aRs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as GetRecordByCashierAuto, but keyed on the daily transaction number.
    ''' </summary>
    Public Function GetRecordByDailyAuto(ByVal BranchCode As Integer, ByVal TrnDate As Date, ByVal DailyAuto As Long) As Boolean
        Dim aRs As dLoanSubsidyTrn
        Try
            aRs = New dLoanSubsidyTrn
            rsMain = aRs.GetRecordByDailyAuto(BranchCode, TrnDate, DailyAuto)
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecordByDailyAuto = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", g_modName)
        Finally
            aRs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, keyed on the clearing transaction number.
    ''' </summary>
    Public Function GetRecordByClgAuto(ByVal BranchCode As Integer, ByVal TrnDate As Date, ByVal ClgAuto As Long) As Boolean
        Dim aRs As dLoanSubsidyTrn
        Try
            aRs = New dLoanSubsidyTrn
            rsMain = aRs.GetRecordByClgAuto(BranchCode, TrnDate, ClgAuto)
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecordByClgAuto = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByClgAuto", g_modName)
        Finally
            aRs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Needs the subsidy row with auto number pSubsidyAutoNo and its clearing transaction
    ''' (RefClgAuto, RefClgTrnDate, BranchCode) to both exist, and returns False at the first one
    ''' missing.
    ''' </summary>
    Public Function GenerateTrfForLoanSubsidyTrn(ByVal pValueAuto As Integer, ByVal pSubsidyAutoNo As Integer, ByVal pWorkingDate As Date) As Boolean
        Try
            GenerateTrfForLoanSubsidyTrn = False
            ' Loading the subsidy fills RefClgAuto, RefClgTrnDate, BranchCode and AcNo, which the
            ' rest of the method relies on.
            If Me.GetRecord(pSubsidyAutoNo) = False Then GenerateTrfForLoanSubsidyTrn = False : Exit Function
            Dim mClgTrn As New bClearingTransactions()
            If mClgTrn.GetRecord(RefClgAuto, RefClgTrnDate, BranchCode) = False Then GenerateTrfForLoanSubsidyTrn = False : Exit Function


            Dim myDailyTrN As New bDailyTransactions
            Dim ValueAuto As Integer
            With myDailyTrN
                .AcNo = AcNo
                .AcType = gAccountType(AcNo)
                ' The credit amount, branch, entry node and operator come from the clearing
                ' transaction, not from this subsidy's Amount or BranchCode.
                .Amount = mClgTrn.Amount
                .BranchCode = mClgTrn.BranchCode
                .TrnType = 3
                .Particulars = "Loan Subsidy Against Clg Chq No:" & mClgTrn.ChequeNumber
                .TrnDate = pWorkingDate
                .EntryNode = mClgTrn.EntryNode
                .VoucherTakenFrom = ModuleTypesEnum.LoanSubsidy
                .VoucherType = VoucherTypesEnum.LoanSubsidy
                .OperatorID = mClgTrn.OperatorID
                .TrnProcessType = TransProcessEnum.Regular
                ' First leg: credit to the loan account AcNo, with the currency taken from that
                ' account.
                .CrDr = TransactionNatureEnum.Credit
                .CurrencyCode = gAcCurrency(.AcNo)
                .TrfDrCurrencyCode = .CurrencyCode
                .ScrollID = 0
                .TDBatchNumber = 0
                ' Both legs depend on this single validity check, which is run only on the credit
                ' leg before anything is posted.
                If .IsValid = True Then
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) = False Then GenerateTrfForLoanSubsidyTrn = False : Exit Function
                    ' The credit's TrnAuto is captured before the same object is reused for the
                    ' debit leg.
                    ValueAuto = myDailyTrN.TrnAuto

                    ' Second leg reuses myDailyTrN, so Amount, BranchCode, TrnDate, EntryNode,
                    ' OperatorID and both currency codes carry over from the credit, and only the
                    ' fields set below change.
                    .AcNo = mClgTrn.Acno
                    .DepositNumber = 0
                    .Particulars = "Loan Subsidy Against A/c No " & AcNo & " Clg Chq No:" & mClgTrn.ChequeNumber
                    .AcType = gAccountType(mClgTrn.Acno)
                    ' Journal debit to the clearing transaction's account, with cheque number 0
                    ' and the cheque date equal to the transaction date.
                    .CrDr = TransactionNatureEnum.JournalDebit
                    .ChequeNumber = 0
                    .ChequeDate = .TrnDate
                    .VoucherType = VoucherTypesEnum.JournalVoucher
                    .VoucherTakenFrom = ModuleTypesEnum.LoanSubsidy
                    .SystemGenerated = 0
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                    Dim mTrfAuto As CBSData.dLoanSubsidyTrn = New CBSData.dLoanSubsidyTrn
                    ' Records the credit leg's number ValueAuto and the posting date against this
                    ' subsidy row through the data layer.
                    mTrfAuto.UpdateBookingReleaseStatus(Me.Auto_Renamed, ValueAuto, CDate(.TrnDate))
                    GenerateTrfForLoanSubsidyTrn = True
                Else
                    GenerateTrfForLoanSubsidyTrn = False
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateTrfForLoanSubsidyTrn", g_modName)
        End Try
    End Function
End Class
