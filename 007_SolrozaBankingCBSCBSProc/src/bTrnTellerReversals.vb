' Reverses a teller cash transaction in two writes: it stores a self-authorised row in the
' reversals table, then posts a credit cashier transaction that carries the same denominations.
' GenerateReversalEntries drives the flow. It first calls IsValidForReversal, which loads the
' original cashier transaction into the denomination fields, intFromCashierNo and strCurrencyCode.
' It then calls InsertUpdateRecord, which moves the properties into dsMain through FillRs, saves,
' and reads the saved row back through FillProperties. Callers must set BranchCode, TrnDate,
' CashierAuto, Amount, Opr and EntryNode before calling, because validation and both writes read
' those fields.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bTrnTellerReversals
    Inherits BusinessCommon
    Const g_modName As String = "bTrnTellerReversals"

    Private mvarAuto As Integer
    Private mvarBranchCode As Short
    Private mvarTrnDate As Date
    Private mvarCashierAuto As Integer
    Private mvarDailyAuto As Integer
    Private mvarAmount As Decimal
    Private mvarParticulars As String = ""
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarEntryNode As Integer
    Private mvarAuthoNode As Integer

    ''' <summary>
    ''' Note and coin counts copied from the original cashier transaction by IsValidForReversal.
    ''' They are compared there against the cashier's holdings and later copied unchanged onto the
    ''' reversal cashier transaction, so they are only meaningful after validation has run.
    ''' </summary>
    Private C10000 As Integer
    Private C5000 As Integer
    Private C2000 As Integer
    Private C1000 As Integer
    Private C500 As Integer
    Private C200 As Integer
    Private C100 As Integer
    Private C50 As Integer
    Private C25 As Integer
    Private C20 As Integer
    Private C10 As Integer
    Private C5 As Integer
    Private C2 As Integer
    Private C1 As Integer
    ''' <summary>
    ''' Unlike the counted fields, Coins is a Decimal, so it holds an amount rather than a piece
    ''' count.
    ''' </summary>
    Private Coins As Decimal
    Private C250 As Integer
    Private Coin1 As Integer
    Private Coin2 As Integer
    Private Coin5 As Integer
    Private Coin10 As Integer
    ''' <summary>
    ''' Holds the original transaction's ToCashierNo column. GenerateReversalEntries writes it back
    ''' as ToCashierNo on the reversal transaction.
    ''' </summary>
    Private intFromCashierNo As Integer
    Private strCurrencyCode As String

    ''' <summary>
    ''' Messages are joined with "|" as a line separator. IsValidForReversal clears this at the
    ''' start, and callers read it after a False return.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Data table whose row 0 mirrors the property fields. It is created only by an Insert call to
    ''' InsertUpdateRecord.
    ''' </summary>
    Private dsMain As DataTable

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    ''' <summary>
    ''' The property is Integer but the backing field is Short. With Option Strict Off, assigning a
    ''' value outside the Short range throws an overflow exception on Set.
    ''' </summary>
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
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
    Public Property CashierAuto() As Integer
        Get
            CashierAuto = mvarCashierAuto
        End Get
        Set(ByVal Value As Integer)
            mvarCashierAuto = Value
        End Set
    End Property
    Public Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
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
    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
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
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property
    Public Property Opr() As Integer
        Get
            Opr = mvarOperator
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
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property
    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies the fields into row iRow. Zero dailyauto, operator and supervisor values are stored
    ''' as DBNull, and so is empty particulars, which is otherwise trimmed. FillProperties maps
    ''' those nulls back to 0 or "", so values round-trip.
    ''' </summary>
    Private Sub FillRs(Optional ByVal iRow As Integer = 0)
        Try

            With dsMain
                .Rows(iRow).Item("branchcode") = mvarBranchCode
                .Rows(iRow).Item("trndate") = mvarTrnDate
                .Rows(iRow).Item("cashierauto") = mvarCashierAuto
                .Rows(iRow).Item("dailyauto") = IIf(mvarDailyAuto = 0, DBNull.Value, mvarDailyAuto)
                .Rows(iRow).Item("amount") = mvarAmount
                .Rows(iRow).Item("particulars") = IIf(mvarParticulars = "", DBNull.Value, mvarParticulars.Trim)
                .Rows(iRow).Item("status") = IIf(mvarStatus = 0, 0, mvarStatus)
                .Rows(iRow).Item("authorised") = mvarAuthorised
                .Rows(iRow).Item("operator") = IIf(mvarOperator = 0, DBNull.Value, mvarOperator)
                .Rows(iRow).Item("supervisor") = IIf(mvarSupervisor = 0, DBNull.Value, mvarSupervisor)
                .Rows(iRow).Item("entrynode") = mvarEntryNode
                .Rows(iRow).Item("authonode") = mvarAuthoNode
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillRs. A DBNull becomes 0, "" or Date.MinValue. The auto column is read without
    ''' a DBNull check, so the row must already carry a key, which the saved row does after a
    ''' successful insert.
    ''' </summary>
    Private Sub FillProperties(Optional ByVal iRow As Integer = 0)
        Try
            With dsMain

                mvarAuto = .Rows(iRow).Item("auto")
                mvarBranchCode = IIf(IsDBNull(.Rows(iRow).Item("branchcode")), 0, .Rows(iRow).Item("branchcode"))
                mvarTrnDate = IIf(IsDBNull(.Rows(iRow).Item("trndate")), Date.MinValue, .Rows(iRow).Item("trndate"))
                mvarCashierAuto = IIf(IsDBNull(.Rows(iRow).Item("cashierauto")), 0, .Rows(iRow).Item("cashierauto"))
                mvarDailyAuto = IIf(IsDBNull(.Rows(iRow).Item("dailyauto")), 0, .Rows(iRow).Item("dailyauto"))
                mvarAmount = IIf(IsDBNull(.Rows(iRow).Item("amount")), 0, .Rows(iRow).Item("amount"))
                mvarParticulars = IIf(IsDBNull(.Rows(iRow).Item("particulars")), "", .Rows(iRow).Item("particulars"))
                mvarStatus = IIf(IsDBNull(.Rows(iRow).Item("status")), 0, .Rows(iRow).Item("status"))
                mvarAuthorised = IIf(IsDBNull(.Rows(iRow).Item("authorised")), 0, .Rows(iRow).Item("authorised"))
                mvarOperator = IIf(IsDBNull(.Rows(iRow).Item("operator")), 0, .Rows(iRow).Item("operator"))
                mvarSupervisor = IIf(IsDBNull(.Rows(iRow).Item("supervisor")), 0, .Rows(iRow).Item("supervisor"))
                mvarEntryNode = IIf(IsDBNull(.Rows(iRow).Item("entrynode")), 0, .Rows(iRow).Item("entrynode"))
                mvarAuthoNode = IIf(IsDBNull(.Rows(iRow).Item("authonode")), 0, .Rows(iRow).Item("authonode"))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the data layer's success flag. Only the Insert value builds a fresh dsMain with one
    ''' new row. Any other value expects dsMain to already hold row 0 from an earlier call, since
    ''' FillRs always writes row 0.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal pInd As DataUpdateEnum)
        Dim dRow As DataRow
        Dim flgSucc As Boolean
        Dim dTrnTellerReversals As New dTrnTellerReversals
        Try
            If pInd = DataUpdateEnum.Insert Then
                ' GetRecord(0) is used to obtain the table's column layout so that a new row can
                ' be appended.
                dsMain = dTrnTellerReversals.GetRecord(0)
                dRow = dsMain.NewRow
                dsMain.Rows.Add(dRow)
            End If
            FillRs()

            flgSucc = dTrnTellerReversals.InsertUpdateRecord(dsMain)
            If flgSucc Then
                ' Reloading after a successful save picks up the stored auto key and the
                ' null-to-zero mappings.
                FillProperties()
            End If
            InsertUpdateRecord = flgSucc
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "InsertUpdateRecord", g_modName))
        Finally
            dTrnTellerReversals = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the branch, date and teller straight to the data layer and returns its table
    ''' unchanged.
    ''' </summary>
    Public Function GetListForReversals(ByVal pBranchCode As Int16, ByVal pTrnDate As Date, ByVal pTellerID As Integer) As DataTable
        Dim dTrnTellerReversals As New dTrnTellerReversals
        Try
            GetListForReversals = dTrnTellerReversals.GetListForReversals(pBranchCode, pTrnDate, pTellerID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForReversals", g_modName)
        Finally
            dTrnTellerReversals = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns False with ErrorStr set in three cases: the original cashier transaction is missing,
    ''' any denomination held by its cashier is short, or the teller GL clear-balance test fails. If
    ''' GetRecordByCurrCode returns False, none of these holding checks run and the method returns
    ''' True.
    ''' </summary>
    Private Function IsValidForReversal() As Boolean
        Dim dtTemp As DataTable
        Dim dTrnCashierTransactions As New dCashierTransactions
        Dim strErr As String = ""
        Dim dAccountMaster As dAccountMaster
        Dim dOnlyClearBalance As Decimal
        ' Receives the value from GetTellerGlAcno, which is then passed to GetOnlyClearBalance as
        ' the account to read.
        Dim dAcctBalance As Double
        Dim bCashier As bCashier
        Dim dCashierAccounts As dCashierAccounts

        Try
            ErrorStr = ""
            ' Looks up the original transaction by cashier auto, date and branch. Only row 0 is
            ' used.
            dtTemp = dTrnCashierTransactions.GetRecord(mvarCashierAuto, mvarTrnDate, mvarBranchCode, "")
            If dtTemp.Rows.Count = 0 Then
                ErrorStr = "Specified Record Not Found For Teller Reversals"
                Return False
            Else
                With dtTemp
                    C10000 = IIf(IsDBNull(.Rows(0).Item("C10000")), 0, .Rows(0).Item("C10000"))
                    C5000 = IIf(IsDBNull(.Rows(0).Item("C5000")), 0, .Rows(0).Item("C5000"))
                    C2000 = IIf(IsDBNull(.Rows(0).Item("C2000")), 0, .Rows(0).Item("C2000"))
                    C1000 = IIf(IsDBNull(.Rows(0).Item("C1000")), 0, .Rows(0).Item("C1000"))
                    C500 = IIf(IsDBNull(.Rows(0).Item("C500")), 0, .Rows(0).Item("C500"))
                    C200 = IIf(IsDBNull(.Rows(0).Item("C200")), 0, .Rows(0).Item("C200"))
                    C100 = IIf(IsDBNull(.Rows(0).Item("C100")), 0, .Rows(0).Item("C100"))
                    C50 = IIf(IsDBNull(.Rows(0).Item("C50")), 0, .Rows(0).Item("C50"))
                    C25 = IIf(IsDBNull(.Rows(0).Item("C25")), 0, .Rows(0).Item("C25"))
                    C20 = IIf(IsDBNull(.Rows(0).Item("C20")), 0, .Rows(0).Item("C20"))
                    C10 = IIf(IsDBNull(.Rows(0).Item("C10")), 0, .Rows(0).Item("C10"))
                    C5 = IIf(IsDBNull(.Rows(0).Item("C5")), 0, .Rows(0).Item("C5"))
                    C2 = IIf(IsDBNull(.Rows(0).Item("C2")), 0, .Rows(0).Item("C2"))
                    C1 = IIf(IsDBNull(.Rows(0).Item("C1")), 0, .Rows(0).Item("C1"))
                    Coins = IIf(IsDBNull(.Rows(0).Item("Coins")), 0, .Rows(0).Item("Coins"))
                    C250 = IIf(IsDBNull(.Rows(0).Item("C250")), 0, .Rows(0).Item("C250"))
                    Coin1 = IIf(IsDBNull(.Rows(0).Item("Coin1")), 0, .Rows(0).Item("Coin1"))
                    Coin2 = IIf(IsDBNull(.Rows(0).Item("Coin2")), 0, .Rows(0).Item("Coin2"))
                    Coin5 = IIf(IsDBNull(.Rows(0).Item("Coin5")), 0, .Rows(0).Item("Coin5"))
                    Coin10 = IIf(IsDBNull(.Rows(0).Item("Coin10")), 0, .Rows(0).Item("Coin10"))

                    C250 = IIf(IsDBNull(.Rows(0).Item("C250")), 0, .Rows(0).Item("C250"))
                    Coin1 = IIf(IsDBNull(.Rows(0).Item("Coin1")), 0, .Rows(0).Item("Coin1"))
                    Coin2 = IIf(IsDBNull(.Rows(0).Item("Coin2")), 0, .Rows(0).Item("Coin2"))
                    Coin5 = IIf(IsDBNull(.Rows(0).Item("Coin5")), 0, .Rows(0).Item("Coin5"))
                    Coin10 = IIf(IsDBNull(.Rows(0).Item("Coin10")), 0, .Rows(0).Item("Coin10"))

                End With
                intFromCashierNo = dtTemp.Rows(0).Item("ToCashierNo")
                ' The user name is used only in the "Teller#" header prefixed to shortage
                ' messages.
                Dim strUName As String = gUserName(CInt(dtTemp.Rows(0).Item("cashiernumber")), True)
                strCurrencyCode = dtTemp.Rows(0).Item("currencycode")

                bCashier = New bCashier
                If bCashier.GetRecordByCurrCode(mvarBranchCode, dtTemp.Rows(0).Item("currencycode"), dtTemp.Rows(0).Item("cashiernumber")) Then
                    With bCashier
                        ' Each test subtracts the transaction's count from the cashier's current
                        ' count. For example, if the cashier holds 3 notes of 500 and the
                        ' transaction had 5, the result is 3-5=-2, which appends "500 Denomination
                        ' is short by -2|". All shortages are collected before deciding.
                        If (.C10000 - C10000) < 0 Then
                            ErrorStr = ErrorStr & "10000 Denomination is short by " & CStr(.C10000 - C10000) & "|"
                        End If

                        If (.C5000 - C5000) < 0 Then
                            ErrorStr = ErrorStr & "5000 Denomination is short by " & CStr(.C5000 - C5000) & "|"
                        End If

                        If (.C2000 - C2000) < 0 Then
                            ErrorStr = ErrorStr & "2000 Denomination is short by " & CStr(.C2000 - C2000) & "|"
                        End If

                        If (.C1000 - C1000) < 0 Then
                            ErrorStr = ErrorStr & "1000 Denomination is short by " & CStr(.C1000 - C1000) & "|"
                        End If

                        If (.C500 - C500) < 0 Then
                            ErrorStr = ErrorStr & "500 Denomination is short by " & CStr(.C500 - C500) & "|"
                        End If

                        If (.C200 - C200) < 0 Then
                            ErrorStr = ErrorStr & "200 Denomination is short by " & CStr(.C200 - C200) & "|"
                        End If

                        If (.C100 - C100) < 0 Then
                            ErrorStr = ErrorStr & "100 Denomination is short by " & CStr(.C100 - C100) & "|"
                        End If

                        If (.C50 - C50) < 0 Then
                            ErrorStr = ErrorStr & "50 Denomination is short by " & CStr(.C50 - C50) & "|"
                        End If

                        If (.C25 - C25) < 0 Then
                            ErrorStr = ErrorStr & "25 Denomination is short by " & CStr(.C25 - C25) & "|"
                        End If

                        If (.C20 - C20) < 0 Then
                            ErrorStr = ErrorStr & "20 Denomination is short by " & CStr(.C20 - C20) & "|"
                        End If

                        If (.C10 - C10) < 0 Then
                            ErrorStr = ErrorStr & "10 Denomination is short by " & CStr(.C10 - C10) & "|"
                        End If

                        If (.C5 - C5) < 0 Then
                            ErrorStr = ErrorStr & "5 Denomination is short by " & CStr(.C5 - C5) & "|"
                        End If

                        If (.C2 - C2) < 0 Then
                            ErrorStr = ErrorStr & "2 Denomination is short by " & CStr(.C2 - C2) & "|"
                        End If

                        If (.C1 - C1) < 0 Then
                            ErrorStr = ErrorStr & "1 Denomination is short by " & CStr(.C1 - C1) & "|"
                        End If

                        If (.Coins - Coins) < 0 Then
                            ErrorStr = ErrorStr & "Coins Denomination is short by " & CStr(.Coins - Coins) & "|"
                        End If

                        If (.C250 - C250) < 0 Then
                            ErrorStr = ErrorStr & "250 Denomination is short by " & CStr(.C250 - C250) & "|"
                        End If

                        If (.Coin1 - Coin1) < 0 Then
                            ErrorStr = ErrorStr & "Coin 1 Denomination is short by " & CStr(.Coin1 - Coin1) & "|"
                        End If

                        If (.Coin2 - Coin2) < 0 Then
                            ErrorStr = ErrorStr & "Coin 2 Denomination is short by " & CStr(.Coin2 - Coin2) & "|"
                        End If

                        If (.Coin5 - Coin5) < 0 Then
                            ErrorStr = ErrorStr & "Coin 5 Denomination is short by " & CStr(.Coin5 - Coin5) & "|"
                        End If

                        If (.Coin10 - Coin10) < 0 Then
                            ErrorStr = ErrorStr & "Coin 10 Denomination is short by " & CStr(.Coin10 - Coin10) & "|"
                        End If


                    End With

                    ' This check runs only when the bank parameter asks for teller GL entries. If
                    ' the account number is not positive, dOnlyClearBalance stays 0, so any
                    ' positive transaction Amount fails the test below.
                    If New dBankParameters().IsTellerGlEntryReq Then
                        dCashierAccounts = New dCashierAccounts
                        dAccountMaster = New dAccountMaster
                        dAcctBalance = dCashierAccounts.GetTellerGlAcno(dtTemp.Rows(0).Item("cashiernumber"), dtTemp.Rows(0).Item("currencycode"))
                        If dAcctBalance > 0 Then
                            dOnlyClearBalance = dAccountMaster.GetOnlyClearBalance(dAcctBalance)
                        End If

                        ' The reversal passes only when clear balance plus the original Amount is
                        ' zero or less. For example, -1000 + 400 = -600 passes, while -1000 + 1500
                        ' = 500 fails. This failure returns at once, so any shortage lines already
                        ' collected appear without the "Teller#" header.
                        If (dOnlyClearBalance + dtTemp.Rows(0).Item("Amount")) > 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0457") & "|"
                            Return False
                        End If
                    End If

                    ' The header is added only here, so ErrorStr reads as the header followed by
                    ' one pipe-separated line per short denomination.
                    If ErrorStr.Trim <> "" Then
                        ErrorStr = "Teller# " & strUName & " Is Having Following Denominations Short: |" & ErrorStr
                        Return False
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "IsValidForReversal", g_modName))
        Finally
            dTrnCashierTransactions = Nothing
            bCashier = Nothing
            dtTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns False with ErrorStr set when validation fails, the teller account is missing, or the
    ''' reversal row cannot be stored. Otherwise it returns the result of the cashier transaction
    ''' insert.
    ''' </summary>
    Public Function GenerateReversalEntries() As Boolean
        Dim bCashierTransactions As bCashierTransactions
        Dim dUsers As dUsers
        Dim dblTellerAcNo As Double
        Try
            With Me
                ' Validation must come first because it fills the denomination fields,
                ' intFromCashierNo and strCurrencyCode, which everything below relies on.
                If Not IsValidForReversal() Then
                    Return False
                End If
                dUsers = New dUsers
                ' The teller account is looked up for the operator in the currency of the original
                ' transaction. A return of 0 is treated as not configured.
                dblTellerAcNo = dUsers.GetTellerAccountNumber(.mvarOperator, strCurrencyCode)
                If dblTellerAcNo = 0 Then
                    ErrorStr = "Teller Account Number Not Set"
                    Return False
                End If

                ' The entry is self-authorised: the operator becomes supervisor, the authorising
                ' node becomes the entry node, and Authorised is set to 1. FillRs then saves these
                ' values into the reversal row.
                .mvarSupervisor = .mvarOperator
                .mvarAuthorised = 1
                .mvarAuthoNode = .mvarEntryNode

                ' The reversal row is stored before the cashier transaction is posted. A failure
                ' in the posting below therefore leaves this row in place, and the return value
                ' reflects only the posting.
                If Not Me.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                    ErrorStr = "Error While Storing Reversal Entry Details"
                    Return False
                End If

                ' Builds a credit transaction on the teller account for the reversal amount. The
                ' operator is used as both CashierID and CashierNumber.
                bCashierTransactions = New bCashierTransactions
                With bCashierTransactions
                    .AcNo = dblTellerAcNo
                    .BranchCode = mvarBranchCode
                    .TrnDate = mvarTrnDate
                    .Amount = mvarAmount
                    .CashierID = mvarOperator
                    .CashierNumber = mvarOperator

                    .OptionId = eReceiptPayment.IntraTellerReversalTeller1
                    .CrDr = TransactionNatureEnum.Credit

                    ' These counts are copied as read from the original transaction, so the posted
                    ' denominations match the ones IsValidForReversal checked against the
                    ' cashier's holdings.
                    .C10000 = C10000
                    .C5000 = C5000
                    .C2000 = C2000
                    .C1000 = C1000
                    .C500 = C500
                    .C200 = C200
                    .C100 = C100
                    .C50 = C50
                    .C25 = C25
                    .C20 = C20
                    .C10 = C10
                    .C5 = C5
                    .C2 = C2
                    .C1 = C1
                    .Coins = Coins


                    .C250 = C250
                    .Coin1 = Coin1
                    .Coin2 = Coin2
                    .Coin5 = Coin5
                    .Coin10 = Coin10

                    .ToCashierNo = intFromCashierNo
                    .CurrencyCode = strCurrencyCode
                    ' CurrencyAmount equals Amount, consistent with the fixed rate of 1.
                    .CurrencyAmount = mvarAmount
                    .CurrencyRate = 1
                    ' The transaction is posted already authorised and flagged as reversed, and
                    ' DivertForAutho is False.
                    .Authorised = 1
                    .IsReversed = 1
                    .DivertForAutho = False

                    GenerateReversalEntries = .InsertUpdateRecord(DataUpdateEnum.Insert, False, 0)
                End With
            End With


            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateReversalEntries", g_modName)
        Finally
            dUsers = Nothing
            bCashierTransactions = Nothing
        End Try

    End Function
End Class
