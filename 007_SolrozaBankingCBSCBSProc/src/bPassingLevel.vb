' Holds one passing-level record, keyed by level code, branch grade and currency code, as local
' and inter-branch credit and debit limits for cash, clearing and transfer, and moves it between
' the data layer's DataTable and these properties. GetRecord loads the first matching row into
' rsMain and copies it into the properties through FillProperties, turning database NULLs into 0
' or an empty string. InsertUpdateRecord goes the other way. For an existing row it first logs
' every changed field to change history, by comparing the properties with the still-unmodified row
' in rsMain. Then FillRs writes the properties back, storing 0 or blank as NULL, and the data
' layer saves the table, while a new row gets a single history entry after the save. Item and
' PassingLimit pick one limit for a transaction nature, and the GetList and GetAllLevels functions
' pass data-layer tables straight through.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bPassingLevel
    Inherits BusinessCommon
    Implements IDisposable
    'variables used to hold the values of the properties.
    Private mvarCode As Short
    ''' <summary>
    ''' Together with mvarCode and mvarCurrencyCode this forms the key GetRecord looks up by;
    ''' RecordChanges logs a change to any of the three like any limit.
    ''' </summary>
    Private mvarBranchGrade As Short
    Private mvarCurrencyCode As String
    ''' <summary>
    ''' Set only by GetRecord from a separate description lookup, never from rsMain, and never
    ''' written back by FillRs, so Name stays empty until a record is found.
    ''' </summary>
    Private mvarName As String

    ''' <summary>
    ''' Same-branch limits; Item and PassingLimit return the cash, clearing and transfer ones when
    ''' their inter-branch argument is False, while AgainstClearing and OverDrawn are not read by
    ''' either and are only loaded, saved and logged.
    ''' </summary>
    Private mvarCreditCash As Decimal
    Private mvarCreditClearing As Decimal
    Private mvarCreditTransfer As Decimal
    Private mvarDebitCash As Decimal
    Private mvarDebitClearing As Decimal
    Private mvarDebitTransfer As Decimal
    Private mvarAgainstClearing As Decimal
    Private mvarOverDrawn As Decimal

    ''' <summary>
    ''' Inter-branch counterparts of the limits above, chosen by Item and PassingLimit when their
    ''' inter-branch argument is True.
    ''' </summary>
    Private mvarIBCreditCash As Decimal
    Private mvarIBCreditClearing As Decimal
    Private mvarIBCreditTransfer As Decimal
    Private mvarIBDebitCash As Decimal
    Private mvarIBDebitClearing As Decimal
    Private mvarIBDebitTransfer As Decimal
    Private mvarIBAgainstClearing As Decimal
    Private mvarIBOverDrawn As Decimal
    ''' <summary>
    ''' Byte flag; like SignViewReq, a 0 is saved as NULL by FillRs, and RecordChanges compares it
    ''' through GetShortValue rather than Val.
    ''' </summary>
    Private mvarIBEntryAllowed As Byte


    ''' <summary>
    ''' Loaded, saved and logged like the other limits; no method in this class reads it for a
    ''' decision.
    ''' </summary>
    Private mvarTODSanctionLimit As Decimal
    Private mvarSignViewReq As Byte

    ''' <summary>
    ''' ApprovalLimit and the two cash thresholds take the same round trip as every limit: 0 is
    ''' saved as NULL, and NULL is loaded back as 0.
    ''' </summary>
    Private mvarApprovalLimit As Decimal

    Private mvarCreditCashThreshold As Decimal
    Private mvarDebitCashThreshold As Decimal



    ''' <summary>
    ''' Caller-set audit values, read only when InsertUpdateRecord and RecordChanges write change
    ''' history; they are never loaded from or saved to the passing-level row, and this operator
    ''' value is passed in three argument positions.
    ''' </summary>
    Public LastCorrectionOpr As Integer
    ''' <summary>
    ''' A 0 here is replaced by 9999 before history is written, and because this is a field the
    ''' replacement stays on the object for later saves.
    ''' </summary>
    Public CorrectedBranchCode As Integer
    ''' <summary>
    ''' Passed to AddChanges on the update path only; the insert path's ADDChangeHistory call does
    ''' not take it.
    ''' </summary>
    Public CorrectedNode As Integer

    ''' <summary>
    ''' Set by the first Dispose call so that later calls do nothing.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Holds the row as last loaded and is the table InsertUpdateRecord saves. This initial table
    ''' has no columns, so GetRecord must run first, even with a False result, or FillRs finds no
    ''' columns to write. It is Nothing after Dispose.
    ''' </summary>
    Private rsMain As New DataTable
    ''' <summary>
    ''' Every method passes this name and its own name to LANVOVEXError when rethrowing.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS." & "CBSProc" & ".bPassingLevel"

    ''' <summary>
    ''' The passing limit of this level for a transaction nature: the cash, clearing or transfer
    ''' limit on the credit or debit side, or its inter-branch (IB) counterpart when
    ''' IsInterBranch is set. A nature outside these gives 0.
    ''' </summary>
    ' Read by IsPassing, RejectTrn and the cashier Reject.
    Public ReadOnly Property Item(ByVal CrDr As TransactionNatureEnum, Optional ByVal IsInterBranch As Boolean = False) As Decimal
        Get
            ' IIf returns Object, which Option Strict Off converts to Decimal on return; for
            ' example Item(TransferDebit, True) gives mvarIBDebitTransfer and Item(TransferDebit)
            ' gives mvarDebitTransfer. Each Case lists the natures that share one limit, and the
            ' first matching Case wins.
            Select Case CrDr
                Case TransactionNatureEnum.Withdrawal, TransactionNatureEnum.Debit, TransactionNatureEnum.CashDebit, TransactionNatureEnum.CashDebit
                    Return IIf(IsInterBranch, mvarIBDebitCash, mvarDebitCash)
                Case TransactionNatureEnum.ChequeWithdrawal, TransactionNatureEnum.ClearingDebit, TransactionNatureEnum.ClearingDebit, TransactionNatureEnum.ClearingDebit
                    Return IIf(IsInterBranch, mvarIBDebitClearing, mvarDebitClearing)
                Case TransactionNatureEnum.TransferDebit, TransactionNatureEnum.TransferDebit
                    Return IIf(IsInterBranch, mvarIBDebitTransfer, mvarDebitTransfer)
                Case TransactionNatureEnum.Deposit, TransactionNatureEnum.Credit, TransactionNatureEnum.CashCredit, TransactionNatureEnum.CashCredit
                    Return IIf(IsInterBranch, mvarIBCreditCash, mvarCreditCash)
                Case TransactionNatureEnum.ChequeDeposit, TransactionNatureEnum.ClearingCredit, TransactionNatureEnum.ClearingCredit, TransactionNatureEnum.ClearingCredit
                    Return IIf(IsInterBranch, mvarIBCreditClearing, mvarCreditClearing)
                Case TransactionNatureEnum.TransferCredit, TransactionNatureEnum.TransferCredit, TransactionNatureEnum.TrnNatureTransferCredit
                    Return IIf(IsInterBranch, mvarIBCreditTransfer, mvarCreditTransfer)
                ' An unlisted nature gives 0, which a caller cannot tell apart from a limit stored
                ' as 0 or NULL, since both load as 0.
                Case Else
                    Return 0
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Set from the loaded row by FillProperties, not from GetRecord's LevelCode argument, and
    ''' reread from the row by InsertUpdateRecord after each save.
    ''' </summary>
    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property
    Public Property IBEntryAllowed() As Byte
        Get
            IBEntryAllowed = mvarIBEntryAllowed
        End Get
        Set(ByVal Value As Byte)
            mvarIBEntryAllowed = Value
        End Set
    End Property
    Public Property BranchGrade() As Short
        Get
            BranchGrade = mvarBranchGrade
        End Get
        Set(ByVal Value As Short)
            mvarBranchGrade = Value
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
    ''' <summary>
    ''' Read-only; only GetRecord assigns its backing field.
    ''' </summary>
    ReadOnly Property Name() As String
        Get
            Name = mvarName
        End Get
    End Property
    Public Property CreditCash() As Decimal
        Get
            CreditCash = mvarCreditCash
        End Get
        Set(ByVal Value As Decimal)
            mvarCreditCash = Value
        End Set
    End Property
    Public Property CreditClearing() As Decimal
        Get
            CreditClearing = mvarCreditClearing
        End Get
        Set(ByVal Value As Decimal)
            mvarCreditClearing = Value
        End Set
    End Property
    Public Property CreditTransfer() As Decimal
        Get
            CreditTransfer = mvarCreditTransfer
        End Get
        Set(ByVal Value As Decimal)
            mvarCreditTransfer = Value
        End Set
    End Property
    Public Property DebitCash() As Decimal
        Get
            DebitCash = mvarDebitCash
        End Get
        Set(ByVal Value As Decimal)
            mvarDebitCash = Value
        End Set
    End Property
    Public Property DebitClearing() As Decimal
        Get
            DebitClearing = mvarDebitClearing
        End Get
        Set(ByVal Value As Decimal)
            mvarDebitClearing = Value
        End Set
    End Property
    Public Property DebitTransfer() As Decimal
        Get
            DebitTransfer = mvarDebitTransfer
        End Get
        Set(ByVal Value As Decimal)
            mvarDebitTransfer = Value
        End Set
    End Property
    Public Property AgainstClearing() As Decimal
        Get
            AgainstClearing = mvarAgainstClearing
        End Get
        Set(ByVal Value As Decimal)
            mvarAgainstClearing = Value
        End Set
    End Property
    Public Property OverDrawn() As Decimal
        Get
            OverDrawn = mvarOverDrawn
        End Get
        Set(ByVal Value As Decimal)
            mvarOverDrawn = Value
        End Set
    End Property
    Public Property IBCreditCash() As Decimal
        Get
            IBCreditCash = mvarIBCreditCash
        End Get
        Set(ByVal Value As Decimal)
            mvarIBCreditCash = Value
        End Set
    End Property
    Public Property IBCreditClearing() As Decimal
        Get
            IBCreditClearing = mvarIBCreditClearing
        End Get
        Set(ByVal Value As Decimal)
            mvarIBCreditClearing = Value
        End Set
    End Property
    Public Property IBCreditTransfer() As Decimal
        Get
            IBCreditTransfer = mvarIBCreditTransfer
        End Get
        Set(ByVal Value As Decimal)
            mvarIBCreditTransfer = Value
        End Set
    End Property
    Public Property IBDebitCash() As Decimal
        Get
            IBDebitCash = mvarIBDebitCash
        End Get
        Set(ByVal Value As Decimal)
            mvarIBDebitCash = Value
        End Set
    End Property
    Public Property IBDebitClearing() As Decimal
        Get
            IBDebitClearing = mvarIBDebitClearing
        End Get
        Set(ByVal Value As Decimal)
            mvarIBDebitClearing = Value
        End Set
    End Property
    Public Property IBDebitTransfer() As Decimal
        Get
            IBDebitTransfer = mvarIBDebitTransfer
        End Get
        Set(ByVal Value As Decimal)
            mvarIBDebitTransfer = Value
        End Set
    End Property
    Public Property IBAgainstClearing() As Decimal
        Get
            IBAgainstClearing = mvarIBAgainstClearing
        End Get
        Set(ByVal Value As Decimal)
            mvarIBAgainstClearing = Value
        End Set
    End Property
    Public Property IBOverDrawn() As Decimal
        Get
            IBOverDrawn = mvarIBOverDrawn
        End Get
        Set(ByVal Value As Decimal)
            mvarIBOverDrawn = Value
        End Set
    End Property
    'DO NOT CHANGE THE SIGN VIEW IN THE PASSING LEVEL TABLE!!! IMPORTANT
    Public Property TODSanctionLimit() As Decimal
        Get
            TODSanctionLimit = mvarTODSanctionLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarTODSanctionLimit = Value
        End Set
    End Property
    Public Property SignViewReq() As Byte
        Get
            SignViewReq = mvarSignViewReq
        End Get
        Set(ByVal Value As Byte)
            mvarSignViewReq = Value
        End Set
    End Property
    Public Property CreditCashThreshold() As Decimal
        Get
            CreditCashThreshold = mvarCreditCashThreshold
        End Get
        Set(ByVal Value As Decimal)
            mvarCreditCashThreshold = Value
        End Set
    End Property
    Public Property DebitCashThreshold() As Decimal
        Get
            DebitCashThreshold = mvarDebitCashThreshold
        End Get
        Set(ByVal Value As Decimal)
            mvarDebitCashThreshold = Value
        End Set
    End Property
    Public Property ApprovalLimit() As Decimal
        Get
            ApprovalLimit = mvarApprovalLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarApprovalLimit = Value
        End Set
    End Property


    ''' <summary>
    ''' Default property, so obj(nature, isInterBranch) reads it. Unlike Item it returns Object and
    ''' matches its own natures: CashWithdrawal reads the credit cash fields, CashDeposit the debit
    ''' cash fields, tNatureClearingOW the credit clearing fields and tNatureClearingIW the debit
    ''' clearing fields.
    ''' </summary>
    Default Public ReadOnly Property PassingLimit(ByVal tOption As TransactionNatureEnum, Optional ByVal blnIsInterBr As Boolean = False) As Object
        Get
            Select Case tOption
                Case TransactionNatureEnum.CashWithdrawal
                    If blnIsInterBr Then : PassingLimit = mvarIBCreditCash
                    Else : PassingLimit = mvarCreditCash
                    End If

                Case TransactionNatureEnum.tNatureClearingOW
                    If blnIsInterBr Then : PassingLimit = mvarIBCreditClearing
                    Else : PassingLimit = mvarCreditClearing
                    End If


                Case TransactionNatureEnum.TransferCredit
                    If blnIsInterBr Then : PassingLimit = mvarIBCreditTransfer
                    Else : PassingLimit = mvarCreditTransfer
                    End If


                Case TransactionNatureEnum.CashDeposit
                    If blnIsInterBr Then : PassingLimit = mvarIBDebitCash
                    Else : PassingLimit = mvarDebitCash
                    End If

                Case TransactionNatureEnum.tNatureClearingIW
                    If blnIsInterBr Then : PassingLimit = mvarIBDebitClearing
                    Else : PassingLimit = mvarDebitClearing
                    End If


                Case TransactionNatureEnum.TransferDebit
                    If blnIsInterBr Then : PassingLimit = mvarIBDebitTransfer
                    Else : PassingLimit = mvarDebitTransfer
                    End If


                ' The return type is Object, so any other nature yields a boxed Integer 0 rather
                ' than a Decimal.
                Case Else : PassingLimit = 0
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Copies only row 0 of rsMain, so the caller must ensure a row exists. IIf evaluates both
    ''' branches, which is harmless here because reading a NULL cell does not throw, and Option
    ''' Strict Off converts each Object result to the property's type. Name is left untouched.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            Code = IIf(IsDBNull(.Rows(0)("Code")), 0, .Rows(0)("Code"))
            BranchGrade = IIf(IsDBNull(.Rows(0)("BranchGrade")), 0, .Rows(0)("BranchGrade"))
            CurrencyCode = IIf(IsDBNull(.Rows(0)("CurrencyCode")), "", .Rows(0)("CurrencyCode"))
            CreditCash = IIf(IsDBNull(.Rows(0)("CreditCash")), 0, .Rows(0)("CreditCash"))
            CreditClearing = IIf(IsDBNull(.Rows(0)("CreditClearing")), 0, .Rows(0)("CreditClearing"))
            CreditTransfer = IIf(IsDBNull(.Rows(0)("CreditTransfer")), 0, .Rows(0)("CreditTransfer"))
            DebitCash = IIf(IsDBNull(.Rows(0)("DebitCash")), 0, .Rows(0)("DebitCash"))
            DebitClearing = IIf(IsDBNull(.Rows(0)("DebitClearing")), 0, .Rows(0)("DebitClearing"))
            DebitTransfer = IIf(IsDBNull(.Rows(0)("DebitTransfer")), 0, .Rows(0)("DebitTransfer"))
            AgainstClearing = IIf(IsDBNull(.Rows(0)("AgainstClearing")), 0, .Rows(0)("AgainstClearing"))
            OverDrawn = IIf(IsDBNull(.Rows(0)("OverDrawn")), 0, .Rows(0)("OverDrawn"))
            IBCreditCash = IIf(IsDBNull(.Rows(0)("IBCreditCash")), 0, .Rows(0)("IBCreditCash"))
            IBCreditClearing = IIf(IsDBNull(.Rows(0)("IBCreditClearing")), 0, .Rows(0)("IBCreditClearing"))
            IBCreditTransfer = IIf(IsDBNull(.Rows(0)("IBCreditTransfer")), 0, .Rows(0)("IBCreditTransfer"))
            IBDebitCash = IIf(IsDBNull(.Rows(0)("IBDebitCash")), 0, .Rows(0)("IBDebitCash"))
            IBDebitClearing = IIf(IsDBNull(.Rows(0)("IBDebitClearing")), 0, .Rows(0)("IBDebitClearing"))
            IBDebitTransfer = IIf(IsDBNull(.Rows(0)("IBDebitTransfer")), 0, .Rows(0)("IBDebitTransfer"))
            IBAgainstClearing = IIf(IsDBNull(.Rows(0)("IBAgainstClearing")), 0, .Rows(0)("IBAgainstClearing"))
            IBOverDrawn = IIf(IsDBNull(.Rows(0)("IBOverDrawn")), 0, .Rows(0)("IBOverDrawn"))
            IBEntryAllowed = IIf(IsDBNull(.Rows(0)("IBEntryAllowed")), 0, .Rows(0)("IBEntryAllowed"))
            TODSanctionLimit = IIf(IsDBNull(.Rows(0)("TODSanctionLimit")), 0, .Rows(0)("TODSanctionLimit"))
            SignViewReq = IIf(IsDBNull(.Rows(0)("SignViewReq")), 0, .Rows(0)("SignViewReq"))
            CreditCashThreshold = IIf(IsDBNull(.Rows(0)("CreditCashThreshold")), 0, .Rows(0)("CreditCashThreshold"))
            DebitCashThreshold = IIf(IsDBNull(.Rows(0)("DebitCashThreshold")), 0, .Rows(0)("DebitCashThreshold"))
            ApprovalLimit = IIf(IsDBNull(.Rows(0)("ApprovalLimit")), 0, .Rows(0)("ApprovalLimit"))
        End With
    End Sub
    ''' <summary>
    ''' Inverse of FillProperties on row 0: a 0 value or blank currency code is stored as NULL. It
    ''' overwrites the old values that RecordChanges compares against, so it must run after
    ''' RecordChanges.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0)("Code") = IIf(Code = 0, System.DBNull.Value, Code)
            .Rows(0)("BranchGrade") = IIf(BranchGrade = 0, System.DBNull.Value, BranchGrade)
            ' Concatenating with an empty string turns a Nothing currency code into an empty
            ' string so Trim does not fail; whitespace-only codes are stored as NULL too.
            .Rows(0)("CurrencyCode") = IIf(String.Concat(CurrencyCode, "").Trim = "", System.DBNull.Value, CurrencyCode)
            .Rows(0)("CreditCash") = IIf(CreditCash = 0, System.DBNull.Value, CreditCash)
            .Rows(0)("CreditClearing") = IIf(CreditClearing = 0, System.DBNull.Value, CreditClearing)
            .Rows(0)("CreditTransfer") = IIf(CreditTransfer = 0, System.DBNull.Value, CreditTransfer)
            .Rows(0)("DebitCash") = IIf(DebitCash = 0, System.DBNull.Value, DebitCash)
            .Rows(0)("DebitClearing") = IIf(DebitClearing = 0, System.DBNull.Value, DebitClearing)
            .Rows(0)("DebitTransfer") = IIf(DebitTransfer = 0, System.DBNull.Value, DebitTransfer)
            .Rows(0)("AgainstClearing") = IIf(AgainstClearing = 0, System.DBNull.Value, AgainstClearing)
            .Rows(0)("OverDrawn") = IIf(OverDrawn = 0, System.DBNull.Value, OverDrawn)
            .Rows(0)("IBCreditCash") = IIf(IBCreditCash = 0, System.DBNull.Value, IBCreditCash)
            .Rows(0)("IBCreditClearing") = IIf(IBCreditClearing = 0, System.DBNull.Value, IBCreditClearing)
            .Rows(0)("IBCreditTransfer") = IIf(IBCreditTransfer = 0, System.DBNull.Value, IBCreditTransfer)
            .Rows(0)("IBDebitCash") = IIf(IBDebitCash = 0, System.DBNull.Value, IBDebitCash)
            .Rows(0)("IBDebitClearing") = IIf(IBDebitClearing = 0, System.DBNull.Value, IBDebitClearing)
            .Rows(0)("IBDebitTransfer") = IIf(IBDebitTransfer = 0, System.DBNull.Value, IBDebitTransfer)
            .Rows(0)("IBAgainstClearing") = IIf(IBAgainstClearing = 0, System.DBNull.Value, IBAgainstClearing)
            .Rows(0)("IBOverDrawn") = IIf(IBOverDrawn = 0, System.DBNull.Value, IBOverDrawn)
            .Rows(0)("IBEntryAllowed") = IIf(IBEntryAllowed = 0, System.DBNull.Value, IBEntryAllowed)
            .Rows(0)("TODSanctionLimit") = IIf(TODSanctionLimit = 0, System.DBNull.Value, TODSanctionLimit)
            .Rows(0)("SignViewReq") = IIf(SignViewReq = 0, System.DBNull.Value, SignViewReq)
            .Rows(0)("CreditCashThreshold") = IIf(CreditCashThreshold = 0, System.DBNull.Value, CreditCashThreshold)
            .Rows(0)("DebitCashThreshold") = IIf(DebitCashThreshold = 0, System.DBNull.Value, DebitCashThreshold)
            .Rows(0)("ApprovalLimit") = IIf(ApprovalLimit = 0, System.DBNull.Value, ApprovalLimit)
        End With
    End Sub
    '
    Public Function GetRecord(ByVal LevelCode As Short, ByVal BranchGrade As Short, ByVal CurrencyCode As String) As Boolean

        Dim oPassingLevel As New dPassingLevel

        Try
            ' rsMain is replaced with whatever table the data layer returns, even an empty one,
            ' and InsertUpdateRecord then adds a new row to that table.
            rsMain = oPassingLevel.GetRecord(LevelCode, BranchGrade, CurrencyCode)

            ' If several rows match, only the first is used.
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                ' The description lookup uses only the level code, not branch grade or currency.
                mvarName = oPassingLevel.GetDescription(LevelCode)
                GetRecord = True
            Else
                ' On no match the properties keep their previous values; nothing is reset.
                GetRecord = False
            End If
        Catch ex As Exception
            ' The exception is always rethrown through LANVOVEXError, so no error is swallowed here.
            ' The same holds for every method below.
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Saves the current properties, updating the loaded row or inserting a new one when rsMain has
    ''' no rows. An update logs its changes before the row is overwritten; an insert writes one
    ''' history entry after the save.
    ''' </summary>
    Public Function InsertUpdateRecord() As Boolean

        Dim bAddRecord As Boolean
        Dim bInsertResult As Boolean
        Dim oPassingLevel As New dPassingLevel
        Dim RowA As DataRow

        Try
            ' rsMain is Nothing only after Dispose, and GetRecord(0, 0, "") then reloads a table
            ' from the data layer; if that lookup returns a row, FillProperties overwrites the
            ' values the caller set before this call.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(0, 0, "")
            End If

            ' No row means the last GetRecord found nothing, so a blank row is added and
            ' bAddRecord selects the insert path.
            If rsMain.Rows.Count = 0 Then
                RowA = rsMain.NewRow
                rsMain.Rows.Add(RowA)
                bAddRecord = True
            Else
                ' Must come before FillRs, because it compares the properties with the old values
                ' still held in row 0.
                RecordChanges()
            End If


            FillRs()

            ' The whole table, with its single row, goes to the data layer for the insert or
            ' update.
            bInsertResult = oPassingLevel.InsertUpdateRecord(rsMain)
            ' Code is read back from the row after the save. Since FillRs stores a Code of 0 as
            ' NULL, a new record with Code 0 passes this line only if the save leaves a number in
            ' that column; a NULL cannot convert to Short.
            Code = rsMain.Rows(0)("Code")

            'Save Change History
            If bAddRecord Then
                ' The currency's numeric code stays 0 when the bCurrency lookup finds nothing.
                Dim curCurrencyNumCode As Short
                Dim oCurrency As New bCurrency
                If oCurrency.GetRecord(CurrencyCode) Then : curCurrencyNumCode = oCurrency.NumCode
                End If
                oCurrency = Nothing
                ' Same zero-to-9999 replacement as in RecordChanges, so both paths log under the
                ' same branch code.
                If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999

                ' One entry records the new key. For example, Code 3, BranchGrade 2 and currency
                ' code ABC give the text "New Code 3-2-ABC"; the individual limits of a new record
                ' are not logged.
                ADDChangeHistory(CorrectedBranchCode, "PassingLevel_Net", "Code", CInt(Code), "New Code " & CInt(Code) & "-" & CInt(BranchGrade) & "-" & CurrencyCode, Code, BranchGrade, LastCorrectionOpr, LastCorrectionOpr, 1, LastCorrectionOpr, Code, curCurrencyNumCode, Nothing, Nothing, 0)
            End If
            ' Returns the data layer's result, but a False result still passes through the Code
            ' read-back and, for inserts, the history entry.
            InsertUpdateRecord = bInsertResult

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Returns the data layer's full list unchanged; this overload and the ones below add only
    ''' error wrapping.
    ''' </summary>
    Public Function GetList() As DataTable
        Try
            Dim oPassingLevel As New dPassingLevel
            Dim rsMyPassingLevel As New DataTable

            rsMyPassingLevel = oPassingLevel.GetList()
            Return rsMyPassingLevel
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function
    '
    Public Function GetList(ByVal intListOpt As myListOptions) As DataTable
        Try
            Dim oPassingLevel As New dPassingLevel
            Dim rsMyPassingLevel As New DataTable

            rsMyPassingLevel = oPassingLevel.GetList(intListOpt)
            Return rsMyPassingLevel
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    '
    Public Function GetList(ByVal BranchGrade As Short, ByVal CurrencyCode As String) As DataTable
        Try
            Dim oPassingLevel As New dPassingLevel
            Dim rsMyPassingLevel As New DataTable

            rsMyPassingLevel = oPassingLevel.GetList(BranchGrade, CurrencyCode)
            Return rsMyPassingLevel
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Clearing the locals in Finally does not affect the table already handed back to the caller.
    ''' </summary>
    Public Function GetAllLevels(ByVal BranchGrade As Short, ByVal CurrencyCode As String) As DataTable
        Dim oPassingLevel As New dPassingLevel
        Dim rsMyPassingLevel As New DataTable

        Try
            rsMyPassingLevel = oPassingLevel.GetAllLevels(BranchGrade, CurrencyCode)
            Return rsMyPassingLevel
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllLevels", g_modName)
        Finally
            oPassingLevel = Nothing
            rsMyPassingLevel = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Releases rsMain once. Afterwards rsMain is Nothing, which InsertUpdateRecord detects and
    ''' answers by reloading.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Private Sub Dispose(ByVal disposing As Boolean)

        ' The flag makes repeated Dispose calls do nothing.
        If Not Me.disposed Then
            Me.disposed = True
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then rsMain.Rows.Clear()
                rsMain.Dispose()
            End If
            rsMain = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Writes one change-history entry for each field whose current property differs from the old
    ''' value in row 0 of rsMain. Every entry carries the old and new values and a text pair such as
    ''' "Old CreditCash: 0" and "New CreditCash: 500".
    ''' </summary>
    Private Sub RecordChanges()
        Dim RecStatus As Boolean
        Dim EntryDate As Object
        Dim iBatCode As Integer
        Dim curCurrencyNumCode As Short
        Dim oCurrency As bCurrency

        Try
            ' Every entry in this batch shares the head-office working date.
            EntryDate = gWorkingDateOfHO()

            Dim oRunNos As New bRunningNumbers
            ' All entries of one save share this batch number, which is drawn on each update even
            ' when no field turns out to differ.
            iBatCode = oRunNos.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            ' The numeric currency code is attached to each entry and stays 0 if the lookup fails.
            oCurrency = New bCurrency
            If oCurrency.GetRecord(CurrencyCode) Then
                curCurrencyNumCode = oCurrency.NumCode
            End If
            oCurrency = Nothing

            If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
            ' Code, BranchGrade and CurrencyCode are compared too, so re-keying a loaded record is
            ' logged just like a limit change.
            Dim rschng As New bChangeHistory

            'Record Changes to history...
            If Code <> Val(rsMain.Rows(0)("Code").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "Code", Val(rsMain.Rows(0)("Code").ToString()), "Old Code: " & Val(rsMain.Rows(0)("Code").ToString()), CInt(Me.Code), "New Code: " & CStr(CInt(Me.Code)), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If BranchGrade <> Val(rsMain.Rows(0)("BranchGrade").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "BranchGrade", Val(rsMain.Rows(0)("BranchGrade").ToString()), "Old BranchGrade: " & Val(rsMain.Rows(0)("BranchGrade").ToString()), CInt(Me.BranchGrade), "New BranchGrade: " & CStr(CInt(Me.BranchGrade)), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            ' Compared as text: & "" turns Nothing into an empty string, and a NULL cell's
            ' ToString is empty as well, so Nothing against NULL counts as no change.
            If CurrencyCode & "" <> rsMain.Rows(0)("CurrencyCode").ToString() Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "CurrencyCode", rsMain.Rows(0)("CurrencyCode").ToString(), "Old CurrencyCode: " & rsMain.Rows(0)("CurrencyCode").ToString(), Me.CurrencyCode, "New CurrencyCode: " & Me.CurrencyCode, Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            ' Val of the cell's text turns a NULL, whose text is empty, into 0, so a field going
            ' from NULL to 0 logs nothing. Example: old CreditCash NULL, new 500; Val("") is 0,
            ' 500 differs from 0, and one entry is written with old 0 and new 500.
            If Me.CreditCash <> Val(rsMain.Rows(0)("CreditCash").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "CreditCash", Val(rsMain.Rows(0)("CreditCash").ToString()), "Old CreditCash: " & Val(rsMain.Rows(0)("CreditCash").ToString()), Me.CreditCash, "New CreditCash: " & CStr(Me.CreditCash), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If Me.CreditClearing <> Val(rsMain.Rows(0)("CreditClearing").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "CreditClearing", Val(rsMain.Rows(0)("CreditClearing").ToString()), "Old CreditClearing: " & Val(rsMain.Rows(0)("CreditClearing").ToString()), Me.CreditClearing, "New CreditClearing: " & CStr(Me.CreditClearing), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If Me.CreditTransfer <> Val(rsMain.Rows(0)("CreditTransfer").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "CreditTransfer", Val(rsMain.Rows(0)("CreditTransfer").ToString()), "Old CreditTransfer: " & Val(rsMain.Rows(0)("CreditTransfer").ToString()), Me.CreditTransfer, "New CreditTransfer: " & CStr(Me.CreditTransfer), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If Me.DebitCash <> Val(rsMain.Rows(0)("DebitCash").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "DebitCash", Val(rsMain.Rows(0)("DebitCash").ToString()), "Old DebitCash: " & Val(rsMain.Rows(0)("DebitCash").ToString()), Me.DebitCash, "New DebitCash: " & CStr(Me.DebitCash), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If Me.DebitClearing <> Val(rsMain.Rows(0)("DebitClearing").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "DebitClearing", Val(rsMain.Rows(0)("DebitClearing").ToString()), "Old DebitClearing: " & Val(rsMain.Rows(0)("DebitClearing").ToString()), Me.DebitClearing, "New DebitClearing: " & CStr(Me.DebitClearing), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If Me.DebitTransfer <> Val(rsMain.Rows(0)("DebitTransfer").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "DebitTransfer", Val(rsMain.Rows(0)("DebitTransfer").ToString()), "Old DebitTransfer: " & Val(rsMain.Rows(0)("DebitTransfer").ToString()), Me.DebitTransfer, "New DebitTransfer: " & CStr(Me.DebitTransfer), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If Me.AgainstClearing <> Val(rsMain.Rows(0)("AgainstClearing").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "AgainstClearing", Val(rsMain.Rows(0)("AgainstClearing").ToString()), "Old AgainstClearing: " & Val(rsMain.Rows(0)("AgainstClearing").ToString()), Me.AgainstClearing, "New AgainstClearing: " & CStr(Me.AgainstClearing), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If Me.OverDrawn <> Val(rsMain.Rows(0)("OverDrawn").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "OverDrawn", Val(rsMain.Rows(0)("OverDrawn").ToString()), "Old OverDrawn: " & Val(rsMain.Rows(0)("OverDrawn").ToString()), Me.OverDrawn, "New OverDrawn: " & CStr(Me.OverDrawn), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            ' The inter-branch limits use the same Val comparison, and each field is logged on its
            ' own, so changing both CreditCash and IBCreditCash writes two entries.
            If Me.IBCreditCash <> Val(rsMain.Rows(0)("IBCreditCash").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "IBCreditCash", Val(rsMain.Rows(0)("IBCreditCash").ToString()), "Old IBCreditCash: " & Val(rsMain.Rows(0)("IBCreditCash").ToString()), Me.IBCreditCash, "New IBCreditCash: " & CStr(Me.IBCreditCash), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If Me.IBCreditClearing <> Val(rsMain.Rows(0)("IBCreditClearing").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "IBCreditClearing", Val(rsMain.Rows(0)("IBCreditClearing").ToString()), "Old IBCreditClearing: " & Val(rsMain.Rows(0)("IBCreditClearing").ToString()), Me.IBCreditClearing, "New IBCreditClearing: " & CStr(Me.IBCreditClearing), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If Me.IBCreditTransfer <> Val(rsMain.Rows(0)("IBCreditTransfer").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "IBCreditTransfer", Val(rsMain.Rows(0)("IBCreditTransfer").ToString()), "Old IBCreditTransfer: " & Val(rsMain.Rows(0)("IBCreditTransfer").ToString()), Me.IBCreditTransfer, "New IBCreditTransfer: " & CStr(Me.IBCreditTransfer), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If Me.IBDebitCash <> Val(rsMain.Rows(0)("IBDebitCash").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "IBDebitCash", Val(rsMain.Rows(0)("IBDebitCash").ToString()), "Old IBDebitCash: " & Val(rsMain.Rows(0)("IBDebitCash").ToString()), Me.IBDebitCash, "New IBDebitCash: " & CStr(Me.IBDebitCash), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If Me.IBDebitClearing <> Val(rsMain.Rows(0)("IBDebitClearing").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "IBDebitClearing", Val(rsMain.Rows(0)("IBDebitClearing").ToString()), "Old IBDebitClearing: " & Val(rsMain.Rows(0)("IBDebitClearing").ToString()), Me.IBDebitClearing, "New IBDebitClearing: " & CStr(Me.IBDebitClearing), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If Me.IBDebitTransfer <> Val(rsMain.Rows(0)("IBDebitTransfer").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "IBDebitTransfer", Val(rsMain.Rows(0)("IBDebitTransfer").ToString()), "Old IBDebitTransfer: " & Val(rsMain.Rows(0)("IBDebitTransfer").ToString()), Me.IBDebitTransfer, "New IBDebitTransfer: " & CStr(Me.IBDebitTransfer), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If Me.IBAgainstClearing <> Val(rsMain.Rows(0)("IBAgainstClearing").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "IBAgainstClearing", Val(rsMain.Rows(0)("IBAgainstClearing").ToString()), "Old IBAgainstClearing: " & Val(rsMain.Rows(0)("IBAgainstClearing").ToString()), Me.IBAgainstClearing, "New IBAgainstClearing: " & CStr(Me.IBAgainstClearing), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If Me.IBOverDrawn <> Val(rsMain.Rows(0)("IBOverDrawn").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "IBOverDrawn", Val(rsMain.Rows(0)("IBOverDrawn").ToString()), "Old IBOverDrawn: " & Val(rsMain.Rows(0)("IBOverDrawn").ToString()), Me.IBOverDrawn, "New IBOverDrawn: " & CStr(Me.IBOverDrawn), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If Me.TODSanctionLimit <> Val(rsMain.Rows(0)("TODSanctionLimit").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "TODSanctionLimit", Val(rsMain.Rows(0)("TODSanctionLimit").ToString()), "Old TODSanctionLimit: " & Val(rsMain.Rows(0)("TODSanctionLimit").ToString()), Me.TODSanctionLimit, "New TODSanctionLimit: " & CStr(Me.TODSanctionLimit), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            ' The byte flags are compared through GetShortValue instead of Val, and the old value
            ' it returns is the one logged.
            If Me.SignViewReq <> GetShortValue(rsMain.Rows(0)("SignViewReq")) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "SignViewReq", CInt(GetShortValue(rsMain.Rows(0)("SignViewReq"))), "Old SignViewReq: " & CInt(GetShortValue(rsMain.Rows(0)("SignViewReq"))), Me.SignViewReq, "New SignViewReq: " & CStr(Me.SignViewReq), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            ' The thresholds and the approval limit follow the same NULL-as-0 comparison as the
            ' limits above.
            If Me.CreditCashThreshold <> Val(rsMain.Rows(0)("CreditCashThreshold").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "CreditCashThreshold", Val(rsMain.Rows(0)("CreditCashThreshold").ToString()), "Old CreditCashThreshold: " & Val(rsMain.Rows(0)("CreditCashThreshold").ToString()), Me.CreditCashThreshold, "New CreditCashThreshold: " & CStr(Me.CreditCashThreshold), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If Me.DebitCashThreshold <> Val(rsMain.Rows(0)("DebitCashThreshold").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "DebitCashThreshold", Val(rsMain.Rows(0)("DebitCashThreshold").ToString()), "Old DebitCashThreshold: " & Val(rsMain.Rows(0)("DebitCashThreshold").ToString()), Me.DebitCashThreshold, "New DebitCashThreshold: " & CStr(Me.DebitCashThreshold), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If

            If Me.ApprovalLimit <> Val(rsMain.Rows(0)("ApprovalLimit").ToString()) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "ApprovalLimit", Val(rsMain.Rows(0)("ApprovalLimit").ToString()), "Old ApprovalLimit: " & Val(rsMain.Rows(0)("ApprovalLimit").ToString()), Me.ApprovalLimit, "New ApprovalLimit: " & CStr(Me.ApprovalLimit), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If
            ' IBEntryAllowed is checked last, in the same way as SignViewReq.
            If Me.IBEntryAllowed <> GetShortValue(rsMain.Rows(0)("IBEntryAllowed")) Then
                RecStatus = True
                rschng.AddChanges(CorrectedBranchCode, iBatCode, "passinglevel_net", "IBEntryAllowed", CInt(GetShortValue(rsMain.Rows(0)("IBEntryAllowed"))), "Old IBEntryAllowed: " & CInt(GetShortValue(rsMain.Rows(0)("IBEntryAllowed"))), Me.IBEntryAllowed, "New IBEntryAllowed: " & CStr(Me.IBEntryAllowed), Me.Code, Me.BranchGrade, EntryDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, System.DBNull.Value, Me.Code, curCurrencyNumCode, Nothing, Nothing)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try

    End Sub

End Class
