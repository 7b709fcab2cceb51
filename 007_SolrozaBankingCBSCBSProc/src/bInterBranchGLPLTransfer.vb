' Wraps one inter-branch GL/PL transfer row. GetRecord loads the row by AutoNo through the
' dInterBranchGLPLTransfer data class into rsMain, and FillProperties copies row 0 into the public
' properties. InsertUpdateRecord runs the reverse path: FillRs copies the properties back into row
' 0, then the data class saves the table. rsMain is the state these methods share, so an update
' must follow a successful GetRecord on the same instance, while an insert builds its own fresh
' row. GenerateInterBranchEntries does not use that state; it reads the pending list, posts a
' debit and credit pair for each row, and records failures in ErrorStr.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bInterBranchGLPLTransfer
    Inherits BusinessCommon


    ''' <summary>
    ''' Passed with each method name to LANVOVEXError, so every rethrown error names this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bInterBranchGLPLTransfer"

    ''' <summary>
    ''' AutoNo is the record key: GetRecord looks rows up by it, and GenerateInterBranchEntries
    ''' passes each listed row's value to the posting call.
    ''' </summary>
    Dim mvarAutoNo As Integer
    Dim mvarTransactionCode As Integer
    Dim mvarAmount As Decimal
    Dim mvarDrBranchCode As Integer
    Dim mvarDebitAcNo As Long
    Dim mvarDebitParti As String
    Dim mvarCrBranchCode As Integer
    Dim mvarCreditAcNo As Long
    Dim mvarCreditParti As String
    Dim mvarEntryOpr As Integer
    Dim mvarEntryNode As Integer
    Dim mvarEntryDate As Date
    Dim mvarEntryTime As Date
    ''' <summary>
    ''' Authorised, Status and the acknowledgement and day-end flags are Short columns copied as
    ''' they are; a DBNull column is read as 0.
    ''' </summary>
    Dim mvarAuthorised As Short
    Dim mvarStatus As Short
    Dim mvarAuthOpr As Integer
    Dim mvarAuthNode As Integer
    Dim mvarAuthDate As Date
    Dim mvarAuthTime As Date
    Dim mvarIsCrAcknowledged As Short
    Dim mvarCrAckOpr As Integer
    Dim mvarCrAckNode As Integer
    Dim mvarCrAckDate As Date
    Dim mvarCrAckTime As Date
    Dim mvarIsDrAcknowledged As Short
    Dim mvarDrAckOpr As Integer
    Dim mvarDrAckNode As Integer
    Dim mvarDrAckDate As Date
    Dim mvarDrAckTime As Date
    Dim mvarIsDayEndEntryDone As Short
    Dim mvarTrnDate As Date
    Dim mvarTDBatchNumber As Integer

    ''' <summary>
    ''' Holds the record being worked on, and FillProperties and FillRs touch only Rows(0). Calling
    ''' either with an empty table throws, and the error is rethrown wrapped.
    ''' </summary>
    Dim rsMain As DataTable = New DataTable       'Main Recordset.
    ''' <summary>
    ''' GetRecord and InsertUpdateRecord leave this unchanged. GenerateInterBranchEntries overwrites
    ''' it on each failed posting and never clears it, so after a run it shows the last failure, or
    ''' whatever an earlier run left.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Each property below only reads or writes its mvar field. Values reach the database only
    ''' through FillRs in InsertUpdateRecord and come back only through FillProperties.
    ''' </summary>
    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarAutoNo = Value
        End Set
    End Property

    Public Property TransactionCode() As Integer
        Get
            TransactionCode = mvarTransactionCode
        End Get
        Set(ByVal Value As Integer)
            mvarTransactionCode = Value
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


    Public Property DrBranchCode() As Integer
        Get
            DrBranchCode = mvarDrBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarDrBranchCode = Value
        End Set
    End Property


    Public Property DebitAcNo() As Long
        Get
            DebitAcNo = mvarDebitAcNo
        End Get
        Set(ByVal Value As Long)
            mvarDebitAcNo = Value
        End Set
    End Property


    ''' <summary>
    ''' FillRs saves an empty string here as DBNull, and a DBNull column comes back as an empty
    ''' string, so the two are treated as the same value.
    ''' </summary>
    Public Property DebitParti() As String
        Get
            DebitParti = mvarDebitParti
        End Get
        Set(ByVal Value As String)
            mvarDebitParti = Value
        End Set
    End Property


    Public Property CrBranchCode() As Integer
        Get
            CrBranchCode = mvarCrBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarCrBranchCode = Value
        End Set
    End Property


    Public Property CreditAcNo() As Long
        Get
            CreditAcNo = mvarCreditAcNo
        End Get
        Set(ByVal Value As Long)
            mvarCreditAcNo = Value
        End Set
    End Property


    Public Property CreditParti() As String
        Get
            CreditParti = mvarCreditParti
        End Get
        Set(ByVal Value As String)
            mvarCreditParti = Value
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


    ''' <summary>
    ''' Date properties pass through GetDateForDB when saved and GetDateFromDB when loaded, rather
    ''' than being written directly.
    ''' </summary>
    Public Property EntryDate() As Date
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Date)
            mvarEntryDate = Value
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


    Public Property AuthOpr() As Integer
        Get
            AuthOpr = mvarAuthOpr
        End Get
        Set(ByVal Value As Integer)
            mvarAuthOpr = Value
        End Set
    End Property


    Public Property AuthNode() As Integer
        Get
            AuthNode = mvarAuthNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthNode = Value
        End Set
    End Property


    Public Property AuthDate() As Date
        Get
            AuthDate = mvarAuthDate
        End Get
        Set(ByVal Value As Date)
            mvarAuthDate = Value
        End Set
    End Property


    Public Property AuthTime() As Date
        Get
            AuthTime = mvarAuthTime
        End Get
        Set(ByVal Value As Date)
            mvarAuthTime = Value
        End Set
    End Property


    Public Property IsCrAcknowledged() As Short
        Get
            IsCrAcknowledged = mvarIsCrAcknowledged
        End Get
        Set(ByVal Value As Short)
            mvarIsCrAcknowledged = Value
        End Set
    End Property


    Public Property CrAckOpr() As Integer
        Get
            CrAckOpr = mvarCrAckOpr
        End Get
        Set(ByVal Value As Integer)
            mvarCrAckOpr = Value
        End Set
    End Property


    Public Property CrAckNode() As Integer
        Get
            CrAckNode = mvarCrAckNode
        End Get
        Set(ByVal Value As Integer)
            mvarCrAckNode = Value
        End Set
    End Property


    Public Property CrAckDate() As Date
        Get
            CrAckDate = mvarCrAckDate
        End Get
        Set(ByVal Value As Date)
            mvarCrAckDate = Value
        End Set
    End Property


    Public Property CrAckTime() As Date
        Get
            CrAckTime = mvarCrAckTime
        End Get
        Set(ByVal Value As Date)
            mvarCrAckTime = Value
        End Set
    End Property


    Public Property IsDrAcknowledged() As Short
        Get
            IsDrAcknowledged = mvarIsDrAcknowledged
        End Get
        Set(ByVal Value As Short)
            mvarIsDrAcknowledged = Value
        End Set
    End Property


    Public Property DrAckOpr() As Integer
        Get
            DrAckOpr = mvarDrAckOpr
        End Get
        Set(ByVal Value As Integer)
            mvarDrAckOpr = Value
        End Set
    End Property


    Public Property DrAckNode() As Integer
        Get
            DrAckNode = mvarDrAckNode
        End Get
        Set(ByVal Value As Integer)
            mvarDrAckNode = Value
        End Set
    End Property


    Public Property DrAckDate() As Date
        Get
            DrAckDate = mvarDrAckDate
        End Get
        Set(ByVal Value As Date)
            mvarDrAckDate = Value
        End Set
    End Property


    Public Property DrAckTime() As Date
        Get
            DrAckTime = mvarDrAckTime
        End Get
        Set(ByVal Value As Date)
            mvarDrAckTime = Value
        End Set
    End Property


    Public Property IsDayEndEntryDone() As Short
        Get
            IsDayEndEntryDone = mvarIsDayEndEntryDone
        End Get
        Set(ByVal Value As Short)
            mvarIsDayEndEntryDone = Value
        End Set
    End Property


    Public Property TrnDate() As Date
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Date)
            mvarTrnDate = Value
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


    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, mapping DBNull to 0 for numbers and to an empty
    ''' string for text. With Option Strict Off, the Object that IIf returns is converted implicitly
    ''' to each property's type. FillRs writes numbers back without a DBNull check, so a DBNull
    ''' numeric column, say Amount, is read as 0 and then saved as 0.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                AutoNo = IIf(IsDBNull(.Rows(0)("AutoNo")), 0, .Rows(0)("AutoNo"))
                TransactionCode = IIf(IsDBNull(.Rows(0)("TransactionCode")), 0, .Rows(0)("TransactionCode"))
                Amount = IIf(IsDBNull(.Rows(0)("Amount")), 0, .Rows(0)("Amount"))
                DrBranchCode = IIf(IsDBNull(.Rows(0)("DrBranchCode")), 0, .Rows(0)("DrBranchCode"))
                DebitAcNo = IIf(IsDBNull(.Rows(0)("DebitAcNo")), 0, .Rows(0)("DebitAcNo"))
                DebitParti = IIf(IsDBNull(.Rows(0)("DebitParti")), "", .Rows(0)("DebitParti"))
                CrBranchCode = IIf(IsDBNull(.Rows(0)("CrBranchCode")), 0, .Rows(0)("CrBranchCode"))
                CreditAcNo = IIf(IsDBNull(.Rows(0)("CreditAcNo")), 0, .Rows(0)("CreditAcNo"))
                CreditParti = IIf(IsDBNull(.Rows(0)("CreditParti")), "", .Rows(0)("CreditParti"))
                EntryOpr = IIf(IsDBNull(.Rows(0)("EntryOpr")), 0, .Rows(0)("EntryOpr"))
                EntryNode = IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode"))
                ' Date columns go through GetDateFromDB instead of the IIf pattern, which leaves
                ' null handling for dates to that helper.
                EntryDate = GetDateFromDB(.Rows(0)("EntryDate"))
                EntryTime = GetDateFromDB(.Rows(0)("EntryTime"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                AuthOpr = IIf(IsDBNull(.Rows(0)("AuthOpr")), 0, .Rows(0)("AuthOpr"))
                AuthNode = IIf(IsDBNull(.Rows(0)("AuthNode")), 0, .Rows(0)("AuthNode"))
                AuthDate = GetDateFromDB(.Rows(0)("AuthDate"))
                AuthTime = GetDateFromDB(.Rows(0)("AuthTime"))
                IsCrAcknowledged = IIf(IsDBNull(.Rows(0)("IsCrAcknowledged")), 0, .Rows(0)("IsCrAcknowledged"))
                CrAckOpr = IIf(IsDBNull(.Rows(0)("CrAckOpr")), 0, .Rows(0)("CrAckOpr"))
                CrAckNode = IIf(IsDBNull(.Rows(0)("CrAckNode")), 0, .Rows(0)("CrAckNode"))
                CrAckDate = GetDateFromDB(.Rows(0)("CrAckDate"))
                CrAckTime = GetDateFromDB(.Rows(0)("CrAckTime"))
                IsDrAcknowledged = IIf(IsDBNull(.Rows(0)("IsDrAcknowledged")), 0, .Rows(0)("IsDrAcknowledged"))
                DrAckOpr = IIf(IsDBNull(.Rows(0)("DrAckOpr")), 0, .Rows(0)("DrAckOpr"))
                DrAckNode = IIf(IsDBNull(.Rows(0)("DrAckNode")), 0, .Rows(0)("DrAckNode"))
                DrAckDate = GetDateFromDB(.Rows(0)("DrAckDate"))
                DrAckTime = GetDateFromDB(.Rows(0)("DrAckTime"))
                IsDayEndEntryDone = IIf(IsDBNull(.Rows(0)("IsDayEndEntryDone")), 0, .Rows(0)("IsDayEndEntryDone"))
                TrnDate = GetDateFromDB(.Rows(0)("TrnDate"))
                TDBatchNumber = IIf(IsDBNull(.Rows(0)("TDBatchNumber")), 0, .Rows(0)("TDBatchNumber"))
            End With
        Catch ex As Exception
            ' A missing column, an empty table or a failed conversion all end here, wrapped with
            ' the method name and rethrown.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes every property into row 0 of rsMain, which must already
    ''' exist with matching columns. InsertUpdateRecord ensures this for inserts, while updates rely
    ''' on an earlier GetRecord having filled the table.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("AutoNo") = AutoNo
                .Rows(0)("TransactionCode") = TransactionCode
                .Rows(0)("Amount") = Amount
                .Rows(0)("DrBranchCode") = DrBranchCode
                .Rows(0)("DebitAcNo") = DebitAcNo
                ' Empty particulars are stored as DBNull. For example, DebitParti "" writes
                ' DBNull, and DebitParti "Rent" writes the text.
                .Rows(0)("DebitParti") = IIf(DebitParti = "", DBNull.Value, DebitParti)
                .Rows(0)("CrBranchCode") = CrBranchCode
                .Rows(0)("CreditAcNo") = CreditAcNo
                .Rows(0)("CreditParti") = IIf(CreditParti = "", DBNull.Value, CreditParti)
                .Rows(0)("EntryOpr") = EntryOpr
                .Rows(0)("EntryNode") = EntryNode
                .Rows(0)("EntryDate") = GetDateForDB(EntryDate)
                .Rows(0)("EntryTime") = GetDateForDB(EntryTime)
                .Rows(0)("Authorised") = Authorised
                .Rows(0)("Status") = Status
                .Rows(0)("AuthOpr") = AuthOpr
                .Rows(0)("AuthNode") = AuthNode
                .Rows(0)("AuthDate") = GetDateForDB(AuthDate)
                .Rows(0)("AuthTime") = GetDateForDB(AuthTime)
                .Rows(0)("IsCrAcknowledged") = IsCrAcknowledged
                .Rows(0)("CrAckOpr") = CrAckOpr
                .Rows(0)("CrAckNode") = CrAckNode
                .Rows(0)("CrAckDate") = GetDateForDB(CrAckDate)
                .Rows(0)("CrAckTime") = GetDateForDB(CrAckTime)
                .Rows(0)("IsDrAcknowledged") = IsDrAcknowledged
                .Rows(0)("DrAckOpr") = DrAckOpr
                .Rows(0)("DrAckNode") = DrAckNode
                .Rows(0)("DrAckDate") = GetDateForDB(DrAckDate)
                .Rows(0)("DrAckTime") = GetDateForDB(DrAckTime)
                .Rows(0)("IsDayEndEntryDone") = IsDayEndEntryDone
                .Rows(0)("TrnDate") = GetDateForDB(TrnDate)
                .Rows(0)("TDBatchNumber") = TDBatchNumber
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    'Gets the record from the database. Used to get an existing record.
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean
        ' Returns True only when the data class returns at least one row, after row 0 has been
        ' copied into the properties. With no rows the function falls through and returns the
        ' default False, and the properties keep their earlier values.
        Try
            Dim dbData As New Solroza.Banking.CBS.CBSData.dInterBranchGLPLTransfer
            ' rsMain is replaced by the returned table, so any row loaded earlier on this instance
            ' is dropped.
            rsMain = dbData.GetRecord(pAutoNo)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If

            dbData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        ' Saves the properties through the data class and returns its Boolean result. On the
        ' insert path the table is rebuilt: GetRecord(-1) gives rsMain its columns, and a new row
        ' is appended for FillRs. In update mode, the row 0 that GetRecord loaded is overwritten
        ' in place. UpdateMode is only read here, even though it is passed ByRef.
        Try
            Dim dbData As New Solroza.Banking.CBS.CBSData.dInterBranchGLPLTransfer
            Dim NewRecord As DataRow
            Dim Result As Boolean

            ' rsMain being Nothing also forces the insert path. Or evaluates both sides, which has
            ' no effect here because neither side changes anything.
            If (rsMain Is Nothing) Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' The -1 lookup is expected to return no row. The appended NewRow becomes Rows(0),
                ' which FillRs writes to, only while the table is empty.
                GetRecord(-1)
                NewRecord = rsMain.NewRow
                rsMain.Rows.Add(NewRecord)
            End If

            FillRs()
            ' The result comes straight from the data class; a False is returned to the caller
            ' without setting ErrorStr.
            Result = dbData.InsertUpdateRecord(rsMain)
            dbData = Nothing
            Return Result

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Day-end posting. For each row from GetListForDayEndEntries, builds a debit on DebitAcNo and
    ''' a credit on CreditAcNo for the same Amount, then posts the pair in one call with both branch
    ''' codes and the row's AutoNo. It does not touch rsMain or the properties.
    ''' </summary>
    Public Sub GenerateInterBranchEntries()
        Try
            Dim lngWorkingDate As Date

            ' Fetched once before the loop; the transaction, cheque and value dates on both legs
            ' are all set to this one working date.
            lngWorkingDate = FetchWorkingDate(9999)

            Dim objGLPLTrf As New Solroza.Banking.CBS.CBSData.dInterBranchGLPLTransfer()
            Dim dsTrans As DataTable

            dsTrans = objGLPLTrf.GetListForDayEndEntries()

            ' Both objects are created once and reused for every row; each pass reassigns the
            ' properties below before posting.
            Dim objDebitTran As New Solroza.Banking.CBS.CBSData.dTransactions()
            Dim objCreditTran As New Solroza.Banking.CBS.CBSData.dTransactions()
            Dim drRow As DataRow

            For Each drRow In dsTrans.Rows
                With objDebitTran
                    ' The Long account number is converted with CDbl for Acno. BranchCode takes
                    ' the row's TransactionCode, while each side's branch code goes to the posting
                    ' call separately.
                    .Acno = CDbl(drRow!DebitAcNo)
                    .TrnDate = lngWorkingDate
                    .BranchCode = CInt(drRow!TransactionCode)
                    .Amount = CDec(drRow!Amount)
                    .EntryNode = CShort(drRow!EntryNode)

                    .dlyTrnAmount = CDec(drRow!Amount)
                    .dlyTrnType = Enums.EnumClass.TransactionTypeEnum.Transfer
                    .dlyCrDr = TransactionNatureEnum.Debit
                    ' Particulars come from the row, trimmed; a DBNull column gives an empty
                    ' string through ToString.
                    .dlyParticulars = drRow!DebitParti.ToString.Trim
                    .dlyChequeNo = 0
                    .dlyChequeDate = lngWorkingDate
                    .dlyVoucherType = Enums.EnumClass.VoucherTypesEnum.CashVoucher
                    .dlyVoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.INB
                    ' The operator, supervisor and node values are narrowed with CShort. A value
                    ' outside the Short range, or a DBNull, throws here, which stops the loop and
                    ' leaves the remaining rows unposted.
                    .dlyEntryNode = CShort(drRow!EntryNode)
                    .dlyOperator = CShort(drRow!EntryOpr)
                    .dlySupervisor = CShort(drRow!AuthOpr)
                    .dlyAuthoNode = CShort(drRow!AuthNode)
                    .dlyTrnProcessType = Enums.EnumClass.TransProcessEnum.InterBranch
                    .dlyValueDate = lngWorkingDate
                    ' Each leg is marked authorised, with cheque number, scroll ID and TD batch
                    ' number set to 0.
                    .dlyAuthorised = 1
                    ' No conversion is applied: the rate is 1 and the currency amount equals
                    ' Amount, so Amount 2500 gives CurrencyAmount 2500. The currency code is
                    ' looked up per account with gAcCurrency, so each leg can carry its own code.
                    .CurrencyRate = 1
                    .CurrencyAmount = CDec(drRow!Amount)
                    .CurrencyCode = gAcCurrency(CDbl(drRow!DebitAcNo))
                    .dlyCurrencyAmt = CDec(drRow!Amount)
                    .dlyCurrencyCode = .CurrencyCode
                    .dlyCurrencyRate = .CurrencyRate
                    .dlyScrollID = 0
                    .dlyTDBatchNo = 0
                End With

                With objCreditTran
                    .Acno = CDbl(drRow!CreditAcNo)
                    .TrnDate = lngWorkingDate
                    .BranchCode = CInt(drRow!TransactionCode)
                    .Amount = CDec(drRow!Amount)
                    .EntryNode = CShort(drRow!EntryNode)

                    .dlyTrnAmount = CDec(drRow!Amount)
                    .dlyTrnType = Enums.EnumClass.TransactionTypeEnum.Transfer
                    ' Same as the debit leg except for the account, the Credit nature, CreditParti
                    ' and the currency looked up for CreditAcNo.
                    .dlyCrDr = TransactionNatureEnum.Credit
                    .dlyParticulars = drRow!CreditParti.ToString.Trim
                    .dlyChequeNo = 0
                    .dlyChequeDate = lngWorkingDate
                    .dlyVoucherType = Enums.EnumClass.VoucherTypesEnum.CashVoucher
                    .dlyVoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.INB
                    .dlyEntryNode = CShort(drRow!EntryNode)
                    .dlyOperator = CShort(drRow!EntryOpr)
                    .dlySupervisor = CShort(drRow!AuthOpr)
                    .dlyAuthoNode = CShort(drRow!AuthNode)
                    .dlyTrnProcessType = Enums.EnumClass.TransProcessEnum.InterBranch
                    .dlyValueDate = lngWorkingDate
                    .dlyAuthorised = 1
                    .CurrencyRate = 1
                    .CurrencyAmount = CDec(drRow!Amount)
                    .CurrencyCode = gAcCurrency(CDbl(drRow!CreditAcNo))
                    .dlyCurrencyAmt = CDec(drRow!Amount)
                    .dlyCurrencyCode = .CurrencyCode
                    .dlyCurrencyRate = .CurrencyRate
                    .dlyScrollID = 0
                    .dlyTDBatchNo = 0
                End With

                ' A False result does not stop the loop: the message is built and the next row is
                ' processed. Only a thrown exception ends the run early.
                If objGLPLTrf.Proc_InsertTrans_SP_InterBranchGLPLTrf(objDebitTran, objCreditTran, _
                    CInt(drRow!DrBranchCode), CInt(drRow!CrBranchCode), CInt(drRow!AutoNo)) = True Then
                Else
                    ' For example, if the row with AutoNo 15 fails, ErrorStr becomes "Error:15-
                    ' Debit:" followed by the debit object's ErrorStr, then "| Credit:" and the
                    ' credit object's ErrorStr. A later failure replaces it.
                    Me.ErrorStr = "Error:" & drRow!AutoNo & "- Debit:" & objDebitTran.ErrorStr & "|" & _
                            " Credit:" & objCreditTran.ErrorStr
                End If
            Next
        Catch ex As Exception
            ' Exceptions from any row are wrapped and rethrown; pairs already posted for earlier
            ' rows are not undone here.
            Throw LANVOVEXError(ex, "GenerateInterBranchEntries", gModuleName)
        End Try
    End Sub

End Class
