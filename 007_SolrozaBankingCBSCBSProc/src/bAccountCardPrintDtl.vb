' Business object for one account card print detail record, holding its columns as properties and
' moving them to and from the table rsMain through a data-access object. GetRecord loads a table
' and FillProperties copies its first row into the properties; InsertUpdateRecord reverses that
' with FillRs, hands the table to the data layer and, on request, posts duplicate card issue
' charges. The charge either becomes a pending charge when IsBalanceShort finds too little
' balance, or a credit to the charges PL account plus a matching debit to the customer account.
' VoucherMessage reports the charge outcome, and with Option Strict Off the Object results of IIf
' convert implicitly on assignment.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums.EnumCharges
Imports Solroza.Banking.CBS
Imports System.Transactions

Public Class bAccountCardPrintDtl
    Inherits BusinessCommon

    'Declaration of Module Name for Error Handling
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAccountCardPrintDtl"

    'Properties of BO
    Private mvarAuto As Integer
    Private mvarAcNo As Long
    Private mvarPrintDateTime As Date
    Private mvarOperator As Integer
    Private mvarCustNo As Integer
    Private mvarCardStatus As String
    Private mvarIssueDate As Date
    Private mvarExpiryDate As Date
    Private mvarCorrOpr As Integer
    Private mvarCorrTime As Date
    Private mvarRemarks As String
    Private mvarNewAuto As Integer
    Private mvarChargeAmount As Decimal
    Private mvarPatternNo As String
    Private mvarSubPatternNo As String
    Private mvarVoucherMessage As String

    'Collection
    Private rsMain As DataTable

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property AcNo() As Long
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAcNo = Value
        End Set
    End Property

    Public Property PrintDateTime() As Date
        Get
            PrintDateTime = mvarPrintDateTime
        End Get
        Set(ByVal Value As Date)
            mvarPrintDateTime = Value
        End Set
    End Property

    Public Property OperatorId() As Integer
        Get
            OperatorId = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property

    Public Property CardStatus() As String
        Get
            CardStatus = mvarCardStatus
        End Get
        Set(ByVal Value As String)
            mvarCardStatus = Value
        End Set
    End Property

    Public Property IssueDate() As Date
        Get
            IssueDate = mvarIssueDate
        End Get
        Set(ByVal Value As Date)
            mvarIssueDate = Value
        End Set
    End Property

    Public Property ExpiryDate() As Date
        Get
            ExpiryDate = mvarExpiryDate
        End Get
        Set(ByVal Value As Date)
            mvarExpiryDate = Value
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

    Public Property CorrTime() As Date
        Get
            CorrTime = mvarCorrTime
        End Get
        Set(ByVal Value As Date)
            mvarCorrTime = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property

    Public Property NewAuto() As Integer
        Get
            NewAuto = mvarNewAuto
        End Get
        Set(ByVal Value As Integer)
            mvarNewAuto = Value
        End Set
    End Property
    Public Property ChargeAmt() As Decimal
        Get
            ChargeAmt = mvarChargeAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarChargeAmount = Value
        End Set
    End Property
    Public Property PatternNo() As String
        Get
            PatternNo = mvarPatternNo
        End Get
        Set(ByVal Value As String)
            mvarPatternNo = Value
        End Set
    End Property
    Public Property SubPatternNo() As String
        Get
            SubPatternNo = mvarSubPatternNo
        End Get
        Set(ByVal Value As String)
            mvarSubPatternNo = Value
        End Set
    End Property
    Public Property VoucherMessage() As String
        Get
            VoucherMessage = mvarVoucherMessage
        End Get
        Set(ByVal Value As String)
            mvarVoucherMessage = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so rsMain must already hold at least one row. A
    ''' DBNull number becomes 0 and a DBNull string becomes "", while dates pass through
    ''' GetDateFromDB. GetRecord calls this only when its table has rows, and InsertUpdateRecord
    ''' calls it again after a successful save so the properties match the table as the data layer
    ''' left it.
    ''' </summary>
    Private Sub FillProperties()

        Dim rsTemp As DataTable

        Try

            'AutoIncrement Column
            rsTemp = rsMain
            ' The IIf arguments are all evaluated, but that is harmless here because Item only
            ' reads the column value.
            Auto = IIf(IsDBNull(rsTemp.Rows(0).Item("Auto")), 0, rsTemp.Rows(0).Item("Auto"))
            AcNo = IIf(IsDBNull(rsTemp.Rows(0).Item("AcNo")), 0, rsTemp.Rows(0).Item("AcNo"))
            PrintDateTime = GetDateFromDB(rsTemp.Rows(0).Item("PrintDateTime"))
            OperatorId = IIf(IsDBNull(rsTemp.Rows(0).Item("Operator")), 0, rsTemp.Rows(0).Item("Operator"))
            CustNo = IIf(IsDBNull(rsTemp.Rows(0).Item("CustNo")), 0, rsTemp.Rows(0).Item("CustNo"))
            CardStatus = IIf(IsDBNull(rsTemp.Rows(0).Item("CardStatus")), "", rsTemp.Rows(0).Item("CardStatus"))
            IssueDate = GetDateFromDB(rsTemp.Rows(0).Item("IssueDate"))
            ExpiryDate = GetDateFromDB(rsTemp.Rows(0).Item("ExpiryDate"))
            CorrOpr = IIf(IsDBNull(rsTemp.Rows(0).Item("CorrOpr")), 0, rsTemp.Rows(0).Item("CorrOpr"))
            CorrTime = GetDateFromDB(rsTemp.Rows(0).Item("CorrTime"))
            Remarks = IIf(IsDBNull(rsTemp.Rows(0).Item("Remarks")), "", rsTemp.Rows(0).Item("Remarks"))
            NewAuto = IIf(IsDBNull(rsTemp.Rows(0).Item("NewAuto")), 0, rsTemp.Rows(0).Item("NewAuto"))
            rsTemp = Nothing

        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try

    End Sub

    ''' <summary>
    ''' The inverse of FillProperties: writes the properties into row 0 of rsMain, which must
    ''' already exist. An empty CardStatus or Remarks and a zero CorrOpr or NewAuto are stored as
    ''' DBNull, so a NULL read as 0 goes back out as NULL. For example, NewAuto = 0 is saved as
    ''' DBNull and reads back as 0. Auto, AcNo, Operator and CustNo are written as they are, even
    ''' when 0.
    ''' </summary>
    Private Sub FillRs()

        Try

            With rsMain
                .Rows(0).Item("Auto") = Auto
                .Rows(0).Item("AcNo") = AcNo
                .Rows(0).Item("PrintDateTime") = GetDateForDB(PrintDateTime)
                .Rows(0).Item("Operator") = OperatorId
                .Rows(0).Item("CustNo") = CustNo
                .Rows(0).Item("CardStatus") = IIf(CardStatus = "", DBNull.Value, CardStatus)
                .Rows(0).Item("IssueDate") = GetDateForDB(IssueDate)
                .Rows(0).Item("ExpiryDate") = GetDateForDB(ExpiryDate)
                .Rows(0).Item("CorrOpr") = IIf(CorrOpr = 0, DBNull.Value, CorrOpr)
                .Rows(0).Item("CorrTime") = GetDateForDB(CorrTime)
                .Rows(0).Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
                .Rows(0).Item("NewAuto") = IIf(NewAuto = 0, DBNull.Value, NewAuto)
            End With

        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try

    End Sub

    ''' <summary>
    ''' Replaces rsMain with whatever table the data layer returns, even an empty one, and returns
    ''' True only when that table has a row to copy into the properties. On False the properties
    ''' keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean

        Dim dAccountCardPrintDtl As dAccountCardPrintDtl

        Try
            GetRecord = False

            dAccountCardPrintDtl = New dAccountCardPrintDtl

            rsMain = dAccountCardPrintDtl.GetRecord(pAutoNo)

            If rsMain.Rows.Count > 0 Then

                FillProperties()

                GetRecord = True

            End If

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        Finally

            dAccountCardPrintDtl = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Saves the current property values: it prepares rsMain, copies the properties into row 0,
    ''' then passes the whole table to the data layer. The data layer's Boolean result becomes the
    ''' return value, and the optional charge arguments are used only when
    ''' genDuplicateCardIssueCharges is True.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum, Optional ByVal genDuplicateCardIssueCharges As Boolean = False, Optional ByVal branchCode As Integer = 0, Optional ByVal terminalId As Integer = 0) As Boolean
        'This method is add/edit mode
        Dim dAccountCardPrintDtl As dAccountCardPrintDtl
        Dim rsNew As DataRow

        Try
            InsertUpdateRecord = False

            dAccountCardPrintDtl = New dAccountCardPrintDtl

            ' Insert always starts from a fresh table. Update reuses the table from an earlier
            ' GetRecord, so the record to edit should be loaded first, and its row 0 is then
            ' overwritten by FillRs.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Loads a table whose columns match the record; an inserted row must be created
                ' from that table so FillRs can address its columns by name.
                GetRecord(-1)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                rsNew = rsMain.NewRow
                rsMain.Rows.Add(rsNew)
            End If

            FillRs()

            InsertUpdateRecord = dAccountCardPrintDtl.InsertUpdateRecord(rsMain)

            ' This runs only after the card row is saved and the save returned True. Its
            ' Boolean result is ignored, so the outcome is only visible through VoucherMessage.
            If genDuplicateCardIssueCharges AndAlso InsertUpdateRecord Then
                GenDuplicateCardIsuueChargesVouchers(branchCode, AcNo, ChargeAmt, OperatorId, terminalId)
            End If

            dAccountCardPrintDtl = Nothing

            ' Reloading only after a successful save leaves the properties untouched when the data
            ' layer returns False.
            If InsertUpdateRecord Then
                FillProperties()
            End If

        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        Finally
            dAccountCardPrintDtl = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Pure pass-through to the data layer using the given account, customer and NewAuto values. It
    ''' neither reads nor changes rsMain or the properties.
    ''' </summary>
    Public Function DeActivatePreviousCards(ByVal pAcNo As Long, ByVal pCustNo As Integer, ByVal pNewAuto As Integer) As Boolean
        Dim dAccountCardPrintDtl As dAccountCardPrintDtl
        Try
            dAccountCardPrintDtl = New dAccountCardPrintDtl
            DeActivatePreviousCards = dAccountCardPrintDtl.DeActivatePreviousCards(pAcNo, pCustNo, pNewAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeActivatePreviousCards", gModuleName)
        Finally
            dAccountCardPrintDtl = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Raises the card issue charge for dblAcNo and returns True both when a pending charge is
    ''' recorded and when the two-leg voucher is posted. It returns False, with a message, when the
    ''' amount is not positive or no PL account is found. lgOpr is stored as Supervisor and pSuper
    ''' as OperatorID, so the call from InsertUpdateRecord, which omits pSuper, records OperatorID
    ''' 0.
    ''' </summary>
    Public Function GenDuplicateCardIsuueChargesVouchers(ByVal lgBranchId As Integer, ByVal dblAcNo As Double, ByVal crChgAmt As Decimal, ByVal lgOpr As Integer, ByVal lgTerminalNo As Integer, Optional ByVal pSuper As Integer = 0) As Boolean
        Dim dt As DataTable
        GenDuplicateCardIsuueChargesVouchers = False

        Dim isShortBalance As Boolean
        Dim objPendingCharges As bPendingCharges
        Dim sOutAcMsg As String = ""
        Dim objChargeCalc As bChargeCalc
        Dim lngPlAcNo As Double
        Dim dtmNow As Object
        Dim objDailyTransactions As bDailyTransactions

        Try
            ' The branch working date, not the system clock, becomes the ChequeDate of both
            ' voucher legs.
            dtmNow = FetchWorkingDate(lgBranchId)

            objChargeCalc = New bChargeCalc()
            ' A result of 0 or less means no PL account is set for card issue charges, and the
            ' check below then skips all posting.
            lngPlAcNo = objChargeCalc.GetPlAcNoForChg(ChargesEnum.CardIssueCharges, dblAcNo, 0)

            If crChgAmt > 0 And lngPlAcNo > 0 Then

                ' IsBalanceShort also fills sOutAcMsg, which becomes VoucherMessage only in the
                ' short-balance branch.
                isShortBalance = IsBalanceShort(dblAcNo, sOutAcMsg, crChgAmt)
                ' With too little balance, nothing is posted to the accounts; the full charge is
                ' recorded as pending, with PendingAmount equal to Amount, and the method still
                ' returns True.
                If isShortBalance Then   'Insert pending list transaction
                    objPendingCharges = New bPendingCharges
                    With objPendingCharges
                        .Acno = dblAcNo
                        .BranchCode = lgBranchId
                        .PLAcNo = lngPlAcNo
                        .Amount = crChgAmt
                        .ChargesNo = ChargesEnum.CardIssueCharges
                        .ChargesDate = FetchWorkingDate(lgBranchId)
                        .EntryNode = lgTerminalNo
                        .PendingAmount = crChgAmt
                        .OperatorID = pSuper
                        .Supervisor = lgOpr
                        .TrnType = TransactionNatureEnum.PendingCharges
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                    End With
                    VoucherMessage = sOutAcMsg
                    Return True
                Else

                    ' One object is reused for both legs, so every setting made for the credit leg
                    ' carries over to the debit leg except TrnAuto, AcNo, CrDr and Particulars,
                    ' which are changed between the two inserts. Both legs therefore share the
                    ' amount, voucher type, nodes and dates, which keeps the voucher balanced.
                    objDailyTransactions = New bDailyTransactions
                    With objDailyTransactions
                        'First transaction credit i.e. PL a/c
                        .BranchCode = lgBranchId
                        .AcNo = lngPlAcNo
                        .CrDr = TransactionNatureEnum.Crdr
                        .Amount = crChgAmt
                        .TrnType = TransactionTypeEnum.CardIssueCharges
                        .BranchCode = lgBranchId
                        .OperatorID = pSuper
                        .Supervisor = lgOpr
                        .TrnProcessType = TransProcessEnum.DuplicateCardIssueCharges
                        .SystemGenerated = 1
                        .ChequeDate = dtmNow
                        .EntryNode = lgTerminalNo
                        .AuthorisationNode = lgTerminalNo
                        .AuthorisationTime = Now
                        .ActualCharge = crChgAmt
                        .Particulars = "Duplicate Card Isssue Charges:Acno #" & dblAcNo
                        .VoucherType = VoucherTypesEnum.CardCharges
                        .VoucherTakenFrom = ModuleTypesEnum.Head_Office

                        .InsertUpdateRecord(DataUpdateEnum.Insert)

                        ' TrnAuto is cleared so the second InsertUpdateRecord inserts the debit
                        ' leg as a record of its own rather than reusing the credit leg's value.
                        .TrnAuto = 0
                        .AcNo = dblAcNo
                        'In order to balance first credit transaction

                        .CrDr = TransactionNatureEnum.Dbcr
                        .TrnProcessType = TransProcessEnum.DuplicateCardIssueCharges
                        .Particulars = "Duplicate Card Issue Charges"
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                    End With

                    GenDuplicateCardIsuueChargesVouchers = True
                    VoucherMessage = "Duplicate Card Isuue Charges Voucher Generated."
                    Exit Function

                End If
            Else
                ' Reached when either the amount is zero or negative or the PL account is missing;
                ' the return value stays False.
                VoucherMessage = "Duplicate Card Issue Charge PL A/c No Found"
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenDuplicateCardIsuueChargesVouchers", gModuleName)
        Finally
            objDailyTransactions = Nothing
            objPendingCharges = Nothing
            objChargeCalc = Nothing
            If Not IsNothing(dt) Then
                dt.Rows.Clear()
                dt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the account's usable balance would go negative after the charge, and puts
    ''' the balance message in sOutAcMsg. If the account cannot be loaded, it returns False and
    ''' posting goes ahead.
    ''' </summary>
    Private Function IsBalanceShort(ByVal pAcNo As Object, ByRef sOutAcMsg As Object, ByVal pChgAmt As Object) As Boolean
        Dim cActualBalance As Decimal
        Dim objAccount As bAccounts

        Try
            objAccount = New bAccounts
            With objAccount
                If .GetRecord(CDbl(pAcNo), Nothing, 0, 0.0F, True, True) Then
                    With .AccountMaster
                        If objAccount.Status = AccountStatusEnum.InOperativeAccount Then
                            ' An inoperative account gets this message, but it is replaced below
                            ' when the balance is short. When the balance is enough, the message
                            ' is left in sOutAcMsg while the result stays False.
                            sOutAcMsg = String.Concat(GetBusinessMessage(BusinessResource.CommonResource, "Msg0261"), "|")       'Account is In-Operative
                        End If
                        '  if ActualBalance is in -ve
                        cActualBalance = .ClearBalance + .FlexiBalance + .DrawingPower - pChgAmt - .FreezingAmount
                        ' For example, ClearBalance 500, FlexiBalance 0, DrawingPower 0, a charge
                        ' of 100 and FreezingAmount 450 give 500 + 0 + 0 - 100 - 450 = -50. That
                        ' is below 0, so the result is True and the message shows -50. A result of
                        ' exactly 0 counts as enough balance.
                        If cActualBalance < 0 Then
                            IsBalanceShort = True
                            sOutAcMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0262"), cActualBalance)
                            'Balance Is Very Low, Actual Balance Amt:{0}
                        Else
                            Exit Function
                        End If
                    End With
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsBalanceShort", gModuleName)
        Finally
            objAccount = Nothing
        End Try
    End Function


End Class
