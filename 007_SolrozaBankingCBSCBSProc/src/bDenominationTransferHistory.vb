''' <summary>
''' Holds one denomination transfer history row as properties and moves it between those properties
''' and a single-row DataTable exchanged with CBSData.dDenominationTransferHistory. GetRecord asks
''' the data layer for a row by key and, when one comes back, copies row 0 into the properties
''' through FillProperties. InsertUpdateRecord goes the other way: it makes sure a table exists,
''' adds a blank row for inserts, copies the properties into row 0 through FillRs, hands the table
''' to the data layer and then reloads the properties from it. The rsMain field is the state all
''' four methods share, so an update writes into whichever row the last GetRecord loaded. Null
''' columns read as 0 or the default Date, and zero or default values are written back as DBNull,
''' except for TrnDate.
''' </summary>
Public Class bDenominationTransferHistory
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError so that wrapped errors name this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDenominationTransferHistory"

    ''' <summary>
    ''' Backs the "Auto" column. FillRs writes 0 as DBNull and FillProperties turns DBNull back into
    ''' 0, so 0 here means the column has no value.
    ''' </summary>
    Private mvarAuto As Integer
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    ''' <summary>
    ''' FillProperties turns a DBNull TrnDate into Nothing, which VB stores in a Date as its default
    ''' value (midnight on 1 January of year 1).
    ''' </summary>
    Private mvarTrnDate As Date
    Public Property TrnDate() As Date
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal value As Date)
            mvarTrnDate = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal, so fractional amounts survive the round trip. A 0 and a DBNull are treated as the
    ''' same value in both directions.
    ''' </summary>
    Private mvarAmount As Decimal
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal value As Decimal)
            mvarAmount = value
        End Set
    End Property

    Private mvarFromCashier As Integer
    Public Property FromCashier() As Integer
        Get
            FromCashier = mvarFromCashier
        End Get
        Set(ByVal value As Integer)
            mvarFromCashier = value
        End Set
    End Property

    ''' <summary>
    ''' Typed Integer, so the column's Object value is converted on assignment in FillProperties. A
    ''' column value of 12.5 would become 12 and 13.5 would become 14, because VB rounds halves to
    ''' the nearest even number.
    ''' </summary>
    Private mvarFPClosingBalance As Integer
    Public Property FPClosingBalance() As Integer
        Get
            FPClosingBalance = mvarFPClosingBalance
        End Get
        Set(ByVal value As Integer)
            mvarFPClosingBalance = value
        End Set
    End Property

    Private mvarFClosingBalance As Integer
    Public Property FClosingBalance() As Integer
        Get
            FClosingBalance = mvarFClosingBalance
        End Get
        Set(ByVal value As Integer)
            mvarFClosingBalance = value
        End Set
    End Property

    Private mvarToCashier As Integer
    Public Property ToCashier() As Integer
        Get
            ToCashier = mvarToCashier
        End Get
        Set(ByVal value As Integer)
            mvarToCashier = value
        End Set
    End Property

    ''' <summary>
    ''' C10000 through C1, C250 and Coin1 through Coin10 are Integer properties, each tied to the
    ''' column of the same name. A value of 0 is written as DBNull and read back as 0, so a stored
    ''' zero and an empty column look the same.
    ''' </summary>
    Private mvarC10000 As Integer
    Public Property C10000() As Integer
        Get
            C10000 = mvarC10000
        End Get
        Set(ByVal value As Integer)
            mvarC10000 = value
        End Set
    End Property

    Private mvarC5000 As Integer
    Public Property C5000() As Integer
        Get
            C5000 = mvarC5000
        End Get
        Set(ByVal value As Integer)
            mvarC5000 = value
        End Set
    End Property

    Private mvarC2000 As Integer
    Public Property C2000() As Integer
        Get
            C2000 = mvarC2000
        End Get
        Set(ByVal value As Integer)
            mvarC2000 = value
        End Set
    End Property

    Private mvarC1000 As Integer
    Public Property C1000() As Integer
        Get
            C1000 = mvarC1000
        End Get
        Set(ByVal value As Integer)
            mvarC1000 = value
        End Set
    End Property

    Private mvarC500 As Integer
    Public Property C500() As Integer
        Get
            C500 = mvarC500
        End Get
        Set(ByVal value As Integer)
            mvarC500 = value
        End Set
    End Property

    Private mvarC200 As Integer
    Public Property C200() As Integer
        Get
            C200 = mvarC200
        End Get
        Set(ByVal value As Integer)
            mvarC200 = value
        End Set
    End Property

    Private mvarC100 As Integer
    Public Property C100() As Integer
        Get
            C100 = mvarC100
        End Get
        Set(ByVal value As Integer)
            mvarC100 = value
        End Set
    End Property

    Private mvarC50 As Integer
    Public Property C50() As Integer
        Get
            C50 = mvarC50
        End Get
        Set(ByVal value As Integer)
            mvarC50 = value
        End Set
    End Property

    Private mvarC25 As Integer
    Public Property C25() As Integer
        Get
            C25 = mvarC25
        End Get
        Set(ByVal value As Integer)
            mvarC25 = value
        End Set
    End Property

    Private mvarC20 As Integer
    Public Property C20() As Integer
        Get
            C20 = mvarC20
        End Get
        Set(ByVal value As Integer)
            mvarC20 = value
        End Set
    End Property

    Private mvarC10 As Integer
    Public Property C10() As Integer
        Get
            C10 = mvarC10
        End Get
        Set(ByVal value As Integer)
            mvarC10 = value
        End Set
    End Property

    Private mvarC5 As Integer
    Public Property C5() As Integer
        Get
            C5 = mvarC5
        End Get
        Set(ByVal value As Integer)
            mvarC5 = value
        End Set
    End Property

    Private mvarC2 As Integer
    Public Property C2() As Integer
        Get
            C2 = mvarC2
        End Get
        Set(ByVal value As Integer)
            mvarC2 = value
        End Set
    End Property

    Private mvarC1 As Integer
    Public Property C1() As Integer
        Get
            C1 = mvarC1
        End Get
        Set(ByVal value As Integer)
            mvarC1 = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal, unlike the C and Coin properties, which are Integer, so fractional values are kept.
    ''' A 0 is still written as DBNull.
    ''' </summary>
    Private mvarCoins As Decimal
    Public Property Coins() As Decimal
        Get
            Coins = mvarCoins
        End Get
        Set(ByVal value As Decimal)
            mvarCoins = value
        End Set
    End Property

    Private mvarC250 As Integer
    Public Property C250() As Integer
        Get
            Return mvarC250
        End Get
        Set(ByVal value As Integer)
            mvarC250 = value
        End Set
    End Property

    Private mvarCoin1 As Integer
    Public Property Coin1() As Integer
        Get
            Return mvarCoin1
        End Get
        Set(ByVal value As Integer)
            mvarCoin1 = value
        End Set
    End Property

    Private mvarCoin2 As Integer
    Public Property Coin2() As Integer
        Get
            Return mvarCoin2
        End Get
        Set(ByVal value As Integer)
            mvarCoin2 = value
        End Set
    End Property

    Private mvarCoin5 As Integer
    Public Property Coin5() As Integer
        Get
            Return mvarCoin5
        End Get
        Set(ByVal value As Integer)
            mvarCoin5 = value
        End Set
    End Property

    Private mvarCoin10 As Integer
    Public Property Coin10() As Integer
        Get
            Return mvarCoin10
        End Get
        Set(ByVal value As Integer)
            mvarCoin10 = value
        End Set
    End Property

    ''' <summary>
    ''' FillRs compares this with Nothing, which is the default Date, so an unset EntryTime is
    ''' stored as DBNull, and a DBNull column loads as the default Date again.
    ''' </summary>
    Private mvarEntryTime As Date
    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal value As Date)
            mvarEntryTime = value
        End Set
    End Property

    ''' <summary>
    ''' Short, so FillProperties converts the column value to Short. A value outside -32768 to 32767
    ''' raises an OverflowException, which the calling method then wraps through LANVOVEXError.
    ''' </summary>
    Private mvarEntryNode As Short
    Public Property EntryNode() As Short
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Short)
            mvarEntryNode = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same default-Date-to-DBNull rule as EntryTime. AuthorisationNode, like
    ''' EntryNode, is a Short and carries the same conversion range.
    ''' </summary>
    Private mvarAuthorisationTime As Date
    Public Property AuthorisationTime() As Date
        Get
            AuthorisationTime = mvarAuthorisationTime
        End Get
        Set(ByVal value As Date)
            mvarAuthorisationTime = value
        End Set
    End Property

    Private mvarAuthorisationNode As Short
    Public Property AuthorisationNode() As Short
        Get
            AuthorisationNode = mvarAuthorisationNode
        End Get
        Set(ByVal value As Short)
            mvarAuthorisationNode = value
        End Set
    End Property

    ''' <summary>
    ''' Backs the "Operator" column. The mapping rests only on the literal column strings in
    ''' FillProperties and FillRs, so a column rename must change both.
    ''' </summary>
    Private mvarOperator As Integer
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal value As Integer)
            mvarOperator = value
        End Set
    End Property

    Private mvarSupervisor As Integer
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor = value
        End Set
    End Property

    ''' <summary>
    ''' Status and Authorised are Short, and a zero is written as DBNull. After a save and reload, a
    ''' stored zero and a missing value cannot be told apart.
    ''' </summary>
    Private mvarStatus As Short
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    Private mvarAuthorised As Short
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
        End Set
    End Property

    ''' <summary>
    ''' FOpeningBalance, FCredit, FPDebit and FDebit are Decimal. FReceipt, FPPayment and FPayment
    ''' are Integer and go through the same conversion on load as FPClosingBalance.
    ''' </summary>
    Private mvarFOpeningBalance As Decimal
    Public Property FOpeningBalance() As Decimal
        Get
            FOpeningBalance = mvarFOpeningBalance
        End Get
        Set(ByVal value As Decimal)
            mvarFOpeningBalance = value
        End Set
    End Property

    Private mvarFReceipt As Integer
    Public Property FReceipt() As Integer
        Get
            FReceipt = mvarFReceipt
        End Get
        Set(ByVal value As Integer)
            mvarFReceipt = value
        End Set
    End Property

    Private mvarFCredit As Decimal
    Public Property FCredit() As Decimal
        Get
            FCredit = mvarFCredit
        End Get
        Set(ByVal value As Decimal)
            mvarFCredit = value
        End Set
    End Property

    Private mvarFPPayment As Integer
    Public Property FPPayment() As Integer
        Get
            FPPayment = mvarFPPayment
        End Get
        Set(ByVal value As Integer)
            mvarFPPayment = value
        End Set
    End Property

    Private mvarFPayment As Integer
    Public Property FPayment() As Integer
        Get
            FPayment = mvarFPayment
        End Get
        Set(ByVal value As Integer)
            mvarFPayment = value
        End Set
    End Property

    Private mvarFPDebit As Decimal
    Public Property FPDebit() As Decimal
        Get
            FPDebit = mvarFPDebit
        End Get
        Set(ByVal value As Decimal)
            mvarFPDebit = value
        End Set
    End Property

    Private mvarFDebit As Decimal
    Public Property FDebit() As Decimal
        Get
            FDebit = mvarFDebit
        End Get
        Set(ByVal value As Decimal)
            mvarFDebit = value
        End Set
    End Property

    ''' <summary>
    ''' Table shared by every method here. FillProperties and FillRs only touch Rows(0), GetRecord
    ''' replaces it with the data layer's result, and InsertUpdateRecord sends it back. It must
    ''' therefore hold at least one row with every named column before either Fill method runs.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Copies row 0 into the properties. Each IIf turns DBNull into 0, or into Nothing for the Date
    ''' properties, and otherwise passes the column's Object value, which VB converts to the
    ''' property's type on assignment. For example, C500 holding DBNull gives C500 = 0, and holding
    ''' 12 gives 12. An empty table or a missing column name makes the indexer throw.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            Auto_Renamed = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
            TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), Nothing, .Rows(0).Item("TrnDate"))
            Amount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))
            FromCashier = IIf(IsDBNull(.Rows(0).Item("FromCashier")), 0, .Rows(0).Item("FromCashier"))
            FPClosingBalance = IIf(IsDBNull(.Rows(0).Item("FPClosingBalance")), 0, .Rows(0).Item("FPClosingBalance"))
            FClosingBalance = IIf(IsDBNull(.Rows(0).Item("FClosingBalance")), 0, .Rows(0).Item("FClosingBalance"))
            ToCashier = IIf(IsDBNull(.Rows(0).Item("ToCashier")), 0, .Rows(0).Item("ToCashier"))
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
            EntryTime = IIf(IsDBNull(.Rows(0).Item("EntryTime")), Nothing, .Rows(0).Item("EntryTime"))
            EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
            AuthorisationTime = IIf(IsDBNull(.Rows(0).Item("AuthorisationTime")), Nothing, .Rows(0).Item("AuthorisationTime"))
            AuthorisationNode = IIf(IsDBNull(.Rows(0).Item("AuthorisationNode")), 0, .Rows(0).Item("AuthorisationNode"))
            Operator_Renamed = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
            Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
            FOpeningBalance = IIf(IsDBNull(.Rows(0).Item("FOpeningBalance")), 0, .Rows(0).Item("FOpeningBalance"))
            FReceipt = IIf(IsDBNull(.Rows(0).Item("FReceipt")), 0, .Rows(0).Item("FReceipt"))
            FCredit = IIf(IsDBNull(.Rows(0).Item("FCredit")), 0, .Rows(0).Item("FCredit"))
            FPPayment = IIf(IsDBNull(.Rows(0).Item("FPPayment")), 0, .Rows(0).Item("FPPayment"))
            FPayment = IIf(IsDBNull(.Rows(0).Item("FPayment")), 0, .Rows(0).Item("FPayment"))
            FPDebit = IIf(IsDBNull(.Rows(0).Item("FPDebit")), 0, .Rows(0).Item("FPDebit"))
            FDebit = IIf(IsDBNull(.Rows(0).Item("FDebit")), 0, .Rows(0).Item("FDebit"))

        End With
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0, the reverse of FillProperties. Each value equal to 0, or
    ''' to Nothing for EntryTime and AuthorisationTime, becomes DBNull: C100 = 0 stores DBNull,
    ''' while C100 = 3 stores 3.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("Auto") = IIf(Auto_Renamed = 0, DBNull.Value, Auto_Renamed)
            ' TrnDate has no zero-to-null mapping. It is written as it stands, so a date that was
            ' never set is stored as the default Date value rather than DBNull. EntryTime and
            ' AuthorisationTime are written as DBNull when they hold the default Date value.
            .Rows(0).Item("TrnDate") = TrnDate
            .Rows(0).Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
            .Rows(0).Item("FromCashier") = IIf(FromCashier = 0, DBNull.Value, FromCashier)
            .Rows(0).Item("FPClosingBalance") = IIf(FPClosingBalance = 0, DBNull.Value, FPClosingBalance)
            .Rows(0).Item("FClosingBalance") = IIf(FClosingBalance = 0, DBNull.Value, FClosingBalance)
            .Rows(0).Item("ToCashier") = IIf(ToCashier = 0, DBNull.Value, ToCashier)
            .Rows(0).Item("C10000") = IIf(C10000 = 0, DBNull.Value, C10000)
            .Rows(0).Item("C5000") = IIf(C5000 = 0, DBNull.Value, C5000)
            .Rows(0).Item("C2000") = IIf(C2000 = 0, DBNull.Value, C2000)
            .Rows(0).Item("C1000") = IIf(C1000 = 0, DBNull.Value, C1000)
            .Rows(0).Item("C500") = IIf(C500 = 0, DBNull.Value, C500)
            .Rows(0).Item("C200") = IIf(C200 = 0, DBNull.Value, C200)
            .Rows(0).Item("C100") = IIf(C100 = 0, DBNull.Value, C100)
            .Rows(0).Item("C50") = IIf(C50 = 0, DBNull.Value, C50)
            .Rows(0).Item("C25") = IIf(C25 = 0, DBNull.Value, C25)
            .Rows(0).Item("C20") = IIf(C20 = 0, DBNull.Value, C20)
            .Rows(0).Item("C10") = IIf(C10 = 0, DBNull.Value, C10)
            .Rows(0).Item("C5") = IIf(C5 = 0, DBNull.Value, C5)
            .Rows(0).Item("C2") = IIf(C2 = 0, DBNull.Value, C2)
            .Rows(0).Item("C1") = IIf(C1 = 0, DBNull.Value, C1)
            .Rows(0).Item("Coins") = IIf(Coins = 0, DBNull.Value, Coins)
            .Rows(0).Item("C250") = IIf(C250 = 0, DBNull.Value, C250)
            .Rows(0).Item("Coin1") = IIf(Coin1 = 0, DBNull.Value, Coin1)
            .Rows(0).Item("Coin2") = IIf(Coin2 = 0, DBNull.Value, Coin2)
            .Rows(0).Item("Coin5") = IIf(Coin5 = 0, DBNull.Value, Coin5)
            .Rows(0).Item("Coin10") = IIf(Coin10 = 0, DBNull.Value, Coin10)
            .Rows(0).Item("EntryTime") = IIf(EntryTime = Nothing, DBNull.Value, EntryTime)
            .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            .Rows(0).Item("AuthorisationTime") = IIf(AuthorisationTime = Nothing, DBNull.Value, AuthorisationTime)
            .Rows(0).Item("AuthorisationNode") = IIf(AuthorisationNode = 0, DBNull.Value, AuthorisationNode)
            .Rows(0).Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
            .Rows(0).Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            .Rows(0).Item("FOpeningBalance") = IIf(FOpeningBalance = 0, DBNull.Value, FOpeningBalance)
            .Rows(0).Item("FReceipt") = IIf(FReceipt = 0, DBNull.Value, FReceipt)
            .Rows(0).Item("FCredit") = IIf(FCredit = 0, DBNull.Value, FCredit)
            .Rows(0).Item("FPPayment") = IIf(FPPayment = 0, DBNull.Value, FPPayment)
            .Rows(0).Item("FPayment") = IIf(FPayment = 0, DBNull.Value, FPayment)
            .Rows(0).Item("FPDebit") = IIf(FPDebit = 0, DBNull.Value, FPDebit)
            .Rows(0).Item("FDebit") = IIf(FDebit = 0, DBNull.Value, FDebit)

        End With
    End Sub

    ''' <summary>
    ''' Fetches the row for pAuto through a new data object, passing an empty string as the second
    ''' argument, and loads it into the properties. Returns True only when the table has rows. With
    ''' none, it returns False, the properties keep whatever values they held, and rsMain still
    ''' becomes the empty table. pAuto is a Short, so only keys within the Short range can be
    ''' requested here, while Auto_Renamed holds an Integer.
    ''' </summary>
    Public Function GetRecord(ByRef pAuto As Short) As Boolean
        Dim objData As CBSData.dDenominationTransferHistory

        Try
            objData = New CBSData.dDenominationTransferHistory

            ' rsMain is replaced before the row count is checked, so a later update-mode
            ' InsertUpdateRecord writes into this table. If the table came back empty, FillRs has
            ' no row 0 to write.
            rsMain = objData.GetRecord(pAuto, "")

            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            ' Any failure, including the data layer's, is rethrown wrapped by LANVOVEXError with the
            ' method name and g_modName. No partial result is returned.
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties through the data layer and returns the data layer's Boolean
    ''' result. In insert mode, or when nothing has been loaded yet, it first builds a fresh table.
    ''' In update mode with a table already loaded, it writes into the row from the last GetRecord,
    ''' so that GetRecord needs to have found a row.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim InsertUpdateDone As Boolean
        Dim objData As CBSData.dDenominationTransferHistory
        Dim rsTemp As DataRow

        Try
            objData = New CBSData.dDenominationTransferHistory

            ' GetRecord(0) replaces the new DataTable with the data layer's table for key 0, which
            ' supplies the column layout FillRs needs. Its Boolean result is ignored.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Call GetRecord(0)
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                'Do not Delete this Code.
                rsTemp = rsMain.NewRow
                rsMain.Rows.Add(rsTemp)
            End If

            ' Properties are copied in only after the row exists, since FillRs indexes Rows(0)
            ' directly.
            Call FillRs()

            ' The whole table, including the DBNull values FillRs produced, goes to the data
            ' layer, and its return value becomes this method's result.
            InsertUpdateDone = objData.InsertUpdateRecord(rsMain)

            ' Reloads the properties from row 0 after the save, so they show the row as the data
            ' layer left it. Any field FillRs wrote as DBNull comes back as 0 or the default Date.
            Call FillProperties()

            InsertUpdateRecord = InsertUpdateDone

        Catch ex As Exception
            ' Errors raised inside the GetRecord(0) call arrive here already wrapped once, and are
            ' wrapped again under this method's name.
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

End Class
