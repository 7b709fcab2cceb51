' Loads and saves one vault balance record. GetRecord fetches a table from the dVaultBalances data
' object, copies its first row into private fields exposed as properties, then adds branch,
' currency, GL account and vault type values from bVaultMaster. Callers edit the properties and
' call InsertUpdateRecord, which copies the fields back into the first row of the same table
' through FillRs and hands the table to the data layer. The table in rsMain is the state all of
' these share, so an update relies on an earlier GetRecord on the same instance. Zero counts are
' written as database nulls and nulls are read back as zero, so a zero survives a save and reload.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Inherits BusinessCommon, from which this class uses LANVOVEXError, GetBusinessMessage,
''' GetDateFromDB and GetDateForDB. Each Sub and Function here wraps its body so that any exception
''' is rethrown through LANVOVEXError with the method name.
''' </summary>
Public Class bVaultBalances
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError so rethrown errors carry this class name.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bVaultBalances"

    ''' <summary>
    ''' Holds the table the data layer returned last. FillProperties reads only its first row,
    ''' FillRs writes only its first row, and InsertUpdateRecord sends the whole table back, so
    ''' replacing it between GetRecord and an update discards the loaded row.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Set to a looked-up message only when GetRecord finds no row. Nothing in this class clears
    ''' it, so a message from an earlier failed lookup remains after a later successful one.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Data-access object for the balances table, created with this instance and reused by
    ''' GetRecord and InsertUpdateRecord.
    ''' </summary>
    Dim mvarObjData As New dVaultBalances
    ''' <summary>
    ''' Vault master object used only by GetRecord, to fill the read-only BranchCode, CurrencyCode,
    ''' GLAcNo, VaultType and VaultBaseType values.
    ''' </summary>
    Dim mvarVaultMaster As New bVaultMaster

    Private ReadOnly Property objData() As dVaultBalances
        Get
            ' Both private wrappers return the field created with this object, so every call goes
            ' through the same instance.
            Return mvarObjData
        End Get
    End Property

    Private ReadOnly Property VaultMaster() As bVaultMaster
        Get
            Return mvarVaultMaster
        End Get
    End Property

    ' Properties

    Public Property VaultCode() As Integer
        Get
            ' The read/write properties below have no validation: each getter returns its mvar
            ' field and each setter stores into it. Values are only checked when FillRs assigns
            ' them into the DataRow.
            VaultCode = mvarVaultCode
        End Get
        Set(ByVal Value As Integer)
            mvarVaultCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed as Object so it can hold whatever GetDateFromDB returns for the column. FillRs passes
    ''' it through GetDateForDB before storing it.
    ''' </summary>
    Public Property BalanceDate() As Object
        Get
            BalanceDate = mvarBalanceDate
        End Get
        Set(ByVal Value As Object)
            mvarBalanceDate = Value
        End Set
    End Property

    Public Property OpeningBalance() As Decimal
        Get
            OpeningBalance = mvarOpeningBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarOpeningBalance = Value
        End Set
    End Property

    ''' <summary>
    ''' Receipt and Payment are Integer values read with CInt, while Credit and Debit are Decimal.
    ''' FillRs stores a zero Receipt or Payment as DBNull but writes a zero Credit or Debit as 0.
    ''' </summary>
    Public Property Receipt() As Integer
        Get
            Receipt = mvarReceipt
        End Get
        Set(ByVal Value As Integer)
            mvarReceipt = Value
        End Set
    End Property

    Public Property Credit() As Decimal
        Get
            Credit = mvarCredit
        End Get
        Set(ByVal Value As Decimal)
            mvarCredit = Value
        End Set
    End Property

    Public Property Payment() As Integer
        Get
            Payment = mvarPayment
        End Get
        Set(ByVal Value As Integer)
            mvarPayment = Value
        End Set
    End Property

    Public Property Debit() As Decimal
        Get
            Debit = mvarDebit
        End Get
        Set(ByVal Value As Decimal)
            mvarDebit = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given. Nothing in this class derives it from the opening balance, credit and
    ''' debit; the caller supplies it.
    ''' </summary>
    Public Property ClosingBalance() As Decimal
        Get
            ClosingBalance = mvarClosingBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarClosingBalance = Value
        End Set
    End Property

    ''' <summary>
    ''' Each C-prefixed Integer property maps to the column of the same name. In FillProperties a
    ''' null column becomes 0, and in FillRs a 0 becomes DBNull.
    ''' </summary>
    Public Property C10000() As Integer
        Get
            C10000 = mvarC10000
        End Get
        Set(ByVal Value As Integer)
            mvarC10000 = Value
        End Set
    End Property

    Public Property C5000() As Integer
        Get
            C5000 = mvarC5000
        End Get
        Set(ByVal Value As Integer)
            mvarC5000 = Value
        End Set
    End Property

    Public Property C2000() As Integer
        Get
            C2000 = mvarC2000
        End Get
        Set(ByVal Value As Integer)
            mvarC2000 = Value
        End Set
    End Property

    Public Property C1000() As Integer
        Get
            C1000 = mvarC1000
        End Get
        Set(ByVal Value As Integer)
            mvarC1000 = Value
        End Set
    End Property

    Public Property C500() As Integer
        Get
            C500 = mvarC500
        End Get
        Set(ByVal Value As Integer)
            mvarC500 = Value
        End Set
    End Property

    Public Property C200() As Integer
        Get
            C200 = mvarC200
        End Get
        Set(ByVal Value As Integer)
            mvarC200 = Value
        End Set
    End Property

    Public Property C100() As Integer
        Get
            C100 = mvarC100
        End Get
        Set(ByVal Value As Integer)
            mvarC100 = Value
        End Set
    End Property

    Public Property C50() As Integer
        Get
            C50 = mvarC50
        End Get
        Set(ByVal Value As Integer)
            mvarC50 = Value
        End Set
    End Property

    Public Property C25() As Integer
        Get
            C25 = mvarC25
        End Get
        Set(ByVal Value As Integer)
            mvarC25 = Value
        End Set
    End Property

    Public Property C20() As Integer
        Get
            C20 = mvarC20
        End Get
        Set(ByVal Value As Integer)
            mvarC20 = Value
        End Set
    End Property

    Public Property C10() As Integer
        Get
            C10 = mvarC10
        End Get
        Set(ByVal Value As Integer)
            mvarC10 = Value
        End Set
    End Property

    Public Property C5() As Integer
        Get
            C5 = mvarC5
        End Get
        Set(ByVal Value As Integer)
            mvarC5 = Value
        End Set
    End Property

    Public Property C2() As Integer
        Get
            C2 = mvarC2
        End Get
        Set(ByVal Value As Integer)
            mvarC2 = Value
        End Set
    End Property

    Public Property C1() As Integer
        Get
            C1 = mvarC1
        End Get
        Set(ByVal Value As Integer)
            mvarC1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Decimal, unlike the Integer C columns, but it follows the same rule: null reads as 0 and 0
    ''' saves as DBNull.
    ''' </summary>
    Public Property Coins() As Decimal
        Get
            Coins = mvarCoins
        End Get
        Set(ByVal Value As Decimal)
            mvarCoins = Value
        End Set
    End Property

    ''' <summary>
    ''' The P-prefixed group parallels the C-prefixed group column for column, with PDate,
    ''' POpeningBalance and PClosingBalance alongside. FillRs always writes the two P balances, even
    ''' when they are zero.
    ''' </summary>
    Public Property POpeningBalance() As Decimal
        Get
            POpeningBalance = mvarPOpeningBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarPOpeningBalance = Value
        End Set
    End Property

    Public Property PClosingBalance() As Decimal
        Get
            PClosingBalance = mvarPClosingBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarPClosingBalance = Value
        End Set
    End Property

    ''' <summary>
    ''' Handled like BalanceDate, through GetDateFromDB when reading and GetDateForDB when writing.
    ''' </summary>
    Public Property PDate() As Object
        Get
            PDate = mvarPDate
        End Get
        Set(ByVal Value As Object)
            mvarPDate = Value
        End Set
    End Property

    Public Property P10000() As Integer
        Get
            P10000 = mvarP10000
        End Get
        Set(ByVal Value As Integer)
            mvarP10000 = Value
        End Set
    End Property

    Public Property P5000() As Integer
        Get
            P5000 = mvarP5000
        End Get
        Set(ByVal Value As Integer)
            mvarP5000 = Value
        End Set
    End Property

    Public Property P2000() As Integer
        Get
            P2000 = mvarP2000
        End Get
        Set(ByVal Value As Integer)
            mvarP2000 = Value
        End Set
    End Property

    Public Property P1000() As Integer
        Get
            P1000 = mvarP1000
        End Get
        Set(ByVal Value As Integer)
            mvarP1000 = Value
        End Set
    End Property

    Public Property P500() As Integer
        Get
            P500 = mvarP500
        End Get
        Set(ByVal Value As Integer)
            mvarP500 = Value
        End Set
    End Property

    Public Property P200() As Integer
        Get
            P200 = mvarP200
        End Get
        Set(ByVal Value As Integer)
            mvarP200 = Value
        End Set
    End Property

    Public Property P100() As Integer
        Get
            P100 = mvarP100
        End Get
        Set(ByVal Value As Integer)
            mvarP100 = Value
        End Set
    End Property

    Public Property P50() As Integer
        Get
            P50 = mvarP50
        End Get
        Set(ByVal Value As Integer)
            mvarP50 = Value
        End Set
    End Property

    Public Property P25() As Integer
        Get
            P25 = mvarP25
        End Get
        Set(ByVal Value As Integer)
            mvarP25 = Value
        End Set
    End Property

    Public Property P20() As Integer
        Get
            P20 = mvarP20
        End Get
        Set(ByVal Value As Integer)
            mvarP20 = Value
        End Set
    End Property

    Public Property P10() As Integer
        Get
            P10 = mvarP10
        End Get
        Set(ByVal Value As Integer)
            mvarP10 = Value
        End Set
    End Property

    Public Property P5() As Integer
        Get
            P5 = mvarP5
        End Get
        Set(ByVal Value As Integer)
            mvarP5 = Value
        End Set
    End Property

    Public Property P2() As Integer
        Get
            P2 = mvarP2
        End Get
        Set(ByVal Value As Integer)
            mvarP2 = Value
        End Set
    End Property

    Public Property P1() As Integer
        Get
            P1 = mvarP1
        End Get
        Set(ByVal Value As Integer)
            mvarP1 = Value
        End Set
    End Property

    Public Property PCoins() As Decimal
        Get
            PCoins = mvarPcoins
        End Get
        Set(ByVal Value As Decimal)
            mvarPcoins = Value
        End Set
    End Property
    ''' <summary>
    ''' C250, the Coin properties, P250 and the PCoin properties are read differently from the older
    ''' counts. FillProperties converts each through CDec and then Convert.ToInt32, which rounds a
    ''' fractional value to the nearest even integer: 7.5 becomes 8 and 6.5 becomes 6.
    ''' </summary>
    Public Property C250() As Integer
        Get
            C250 = mvarC250
        End Get
        Set(ByVal Value As Integer)
            mvarC250 = Value
        End Set
    End Property

    Public Property Coin1() As Integer
        Get
            Coin1 = mvarCoin1
        End Get
        Set(ByVal Value As Integer)
            mvarCoin1 = Value
        End Set
    End Property

    Public Property Coin2() As Integer
        Get
            Coin2 = mvarCoin2
        End Get
        Set(ByVal Value As Integer)
            mvarCoin2 = Value
        End Set
    End Property

    Public Property Coin5() As Integer
        Get
            Coin5 = mvarCoin5
        End Get
        Set(ByVal Value As Integer)
            mvarCoin5 = Value
        End Set
    End Property

    Public Property Coin10() As Integer
        Get
            Coin10 = mvarCoin10
        End Get
        Set(ByVal Value As Integer)
            mvarCoin10 = Value
        End Set
    End Property

    Public Property P250() As Integer
        Get
            P250 = mvarP250
        End Get
        Set(ByVal Value As Integer)
            mvarP250 = Value
        End Set
    End Property

    Public Property PCoin1() As Integer
        Get
            PCoin1 = mvarPCoin1
        End Get
        Set(ByVal Value As Integer)
            mvarPCoin1 = Value
        End Set
    End Property

    Public Property PCoin2() As Integer
        Get
            PCoin2 = mvarPCoin2
        End Get
        Set(ByVal Value As Integer)
            mvarPCoin2 = Value
        End Set
    End Property

    Public Property PCoin5() As Integer
        Get
            PCoin5 = mvarPCoin5
        End Get
        Set(ByVal Value As Integer)
            mvarPCoin5 = Value
        End Set
    End Property

    Public Property PCoin10() As Integer
        Get
            PCoin10 = mvarPCoin10
        End Get
        Set(ByVal Value As Integer)
            mvarPCoin10 = Value
        End Set
    End Property

    'Read Only Property

    Public ReadOnly Property BranchCode() As Integer
        Get
            ' The read-only values are set only by GetRecord, from bVaultMaster, not from the
            ' balances row, and FillRs never writes them. Until GetRecord runs they hold their
            ' type defaults.
            BranchCode = mvarBranchCode
        End Get
    End Property

    Public ReadOnly Property CurrencyCode() As String
        Get
            ' Returns an empty string instead of Nothing before GetRecord has run, or when the
            ' vault master's currency code was Nothing.
            CurrencyCode = If(mvarCurrencyCode Is Nothing, "", mvarCurrencyCode)
        End Get
    End Property

    Public ReadOnly Property GLAcNo() As Long
        Get
            GLAcNo = mvarGLAcNo
        End Get
    End Property

    Public ReadOnly Property VaultType() As Integer
        Get
            VaultType = mvarVaultType
        End Get
    End Property

    Public ReadOnly Property VaultBaseType() As Integer
        Get
            VaultBaseType = mvarVaultBaseType
        End Get
    End Property

#Region " mvar Declarations "

    ''' <summary>
    ''' Backing fields for the properties above. Apart from the accessors, FillProperties and FillRs
    ''' are the only code that reads or writes the column-backed fields.
    ''' </summary>
    Dim mvarVaultCode As Integer
    Dim mvarBalanceDate As Object
    Dim mvarOpeningBalance As Decimal
    Dim mvarReceipt As Integer
    Dim mvarCredit As Decimal
    Dim mvarPayment As Integer
    Dim mvarDebit As Decimal
    Dim mvarClosingBalance As Decimal

    Dim mvarC10000 As Integer
    Dim mvarC5000 As Integer
    Dim mvarC2000 As Integer
    Dim mvarC1000 As Integer
    Dim mvarC500 As Integer
    Dim mvarC200 As Integer
    Dim mvarC100 As Integer
    Dim mvarC50 As Integer
    Dim mvarC25 As Integer
    Dim mvarC20 As Integer
    Dim mvarC10 As Integer
    Dim mvarC5 As Integer
    Dim mvarC2 As Integer
    Dim mvarC1 As Integer
    Dim mvarCoins As Decimal

    Dim mvarPOpeningBalance As Decimal
    Dim mvarPClosingBalance As Decimal
    Dim mvarPDate As Object
    Dim mvarP10000 As Integer
    Dim mvarP5000 As Integer
    Dim mvarP2000 As Integer
    Dim mvarP1000 As Integer
    Dim mvarP500 As Integer
    Dim mvarP200 As Integer
    Dim mvarP100 As Integer
    Dim mvarP50 As Integer
    Dim mvarP25 As Integer
    Dim mvarP20 As Integer
    Dim mvarP10 As Integer
    Dim mvarP5 As Integer
    Dim mvarP2 As Integer
    Dim mvarP1 As Integer
    Dim mvarPcoins As Decimal
    Dim mvarC250 As Integer
    Dim mvarCoin1 As Integer
    Dim mvarCoin2 As Integer
    Dim mvarCoin5 As Integer
    Dim mvarCoin10 As Integer
    Dim mvarP250 As Integer
    Dim mvarPCoin1 As Integer
    Dim mvarPCoin2 As Integer
    Dim mvarPCoin3 As Integer
    Dim mvarPCoin5 As Integer
    Dim mvarPCoin10 As Integer

    ''' <summary>
    ''' Filled from bVaultMaster in GetRecord and exposed only through read-only properties.
    ''' </summary>
    Dim mvarBranchCode As Integer
    Dim mvarCurrencyCode As String
    Dim mvarGLAcNo As Long

    Dim mvarVaultType As Integer
    Dim mvarVaultBaseType As Integer
#End Region

    ''' <summary>
    ''' Returns early on a missing or empty table, otherwise passes the first row to the row
    ''' overload. Any further rows in rsMain are ignored, and with no row the current field values
    ''' stay as they were.
    ''' </summary>
    Private Sub FillProperties()
        Try

            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub
            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Copies each column of the row into its backing field. Numeric columns go through IsNull
    ''' first because CInt and CDec throw InvalidCastException on DBNull. A column name absent from
    ''' the row makes the DataRow throw ArgumentException, which is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)

        Try
            ' A Nothing row leaves every field unchanged rather than resetting it.
            If IsNothing(dr) Then Exit Sub

            ' There is no null check on the key: a null VaultCode fails the Integer conversion
            ' and the error is rethrown through LANVOVEXError.
            mvarVaultCode = dr("VaultCode")
            ' Date columns are not null-checked here; the raw value, DBNull included, is handed to
            ' GetDateFromDB.
            mvarBalanceDate = GetDateFromDB(dr("BalanceDate"))
            If dr.IsNull("OpeningBalance") Then : mvarOpeningBalance = 0 : Else : mvarOpeningBalance = CDec(dr("OpeningBalance")) : End If
            ' CInt rounds a fractional value to the nearest even integer, so 2.5 becomes 2. It
            ' throws OverflowException for values outside the Integer range.
            If dr.IsNull("Receipt") Then : mvarReceipt = 0 : Else : mvarReceipt = CInt(dr("Receipt")) : End If
            If dr.IsNull("Credit") Then : mvarCredit = 0 : Else : mvarCredit = CDec(dr("Credit")) : End If
            If dr.IsNull("Payment") Then : mvarPayment = 0 : Else : mvarPayment = CInt(dr("Payment")) : End If
            If dr.IsNull("Debit") Then : mvarDebit = 0 : Else : mvarDebit = CDec(dr("Debit")) : End If
            If dr.IsNull("ClosingBalance") Then : mvarClosingBalance = 0 : Else : mvarClosingBalance = CDec(dr("ClosingBalance")) : End If
            If dr.IsNull("C10000") Then : mvarC10000 = 0 : Else : mvarC10000 = CInt(dr("C10000")) : End If
            If dr.IsNull("C5000") Then : mvarC5000 = 0 : Else : mvarC5000 = CInt(dr("C5000")) : End If
            If dr.IsNull("C2000") Then : mvarC2000 = 0 : Else : mvarC2000 = CInt(dr("C2000")) : End If
            If dr.IsNull("C1000") Then : mvarC1000 = 0 : Else : mvarC1000 = CInt(dr("C1000")) : End If
            If dr.IsNull("C500") Then : mvarC500 = 0 : Else : mvarC500 = CInt(dr("C500")) : End If
            If dr.IsNull("C200") Then : mvarC200 = 0 : Else : mvarC200 = CInt(dr("C200")) : End If
            If dr.IsNull("C100") Then : mvarC100 = 0 : Else : mvarC100 = CInt(dr("C100")) : End If
            If dr.IsNull("C50") Then : mvarC50 = 0 : Else : mvarC50 = CInt(dr("C50")) : End If
            If dr.IsNull("C25") Then : mvarC25 = 0 : Else : mvarC25 = CInt(dr("C25")) : End If
            If dr.IsNull("C20") Then : mvarC20 = 0 : Else : mvarC20 = CInt(dr("C20")) : End If
            If dr.IsNull("C10") Then : mvarC10 = 0 : Else : mvarC10 = CInt(dr("C10")) : End If
            If dr.IsNull("C5") Then : mvarC5 = 0 : Else : mvarC5 = CInt(dr("C5")) : End If
            If dr.IsNull("C2") Then : mvarC2 = 0 : Else : mvarC2 = CInt(dr("C2")) : End If
            If dr.IsNull("C1") Then : mvarC1 = 0 : Else : mvarC1 = CInt(dr("C1")) : End If
            If dr.IsNull("Coins") Then : mvarCoins = 0 : Else : mvarCoins = CDec(dr("Coins")) : End If


            ' The P-prefixed columns follow the same null-to-zero rule as the C-prefixed columns
            ' above.
            If dr.IsNull("POpeningBalance") Then : mvarPOpeningBalance = 0 : Else : mvarPOpeningBalance = CDec(dr("POpeningBalance")) : End If
            If dr.IsNull("PClosingBalance") Then : mvarPClosingBalance = 0 : Else : mvarPClosingBalance = CDec(dr("PClosingBalance")) : End If
            mvarPDate = GetDateFromDB(dr("PDate"))
            If dr.IsNull("P10000") Then : mvarP10000 = 0 : Else : mvarP10000 = CInt(dr("P10000")) : End If
            If dr.IsNull("P5000") Then : mvarP5000 = 0 : Else : mvarP5000 = CInt(dr("P5000")) : End If
            If dr.IsNull("P2000") Then : mvarP2000 = 0 : Else : mvarP2000 = CInt(dr("P2000")) : End If
            If dr.IsNull("P1000") Then : mvarP1000 = 0 : Else : mvarP1000 = CInt(dr("P1000")) : End If
            If dr.IsNull("P500") Then : mvarP500 = 0 : Else : mvarP500 = CInt(dr("P500")) : End If
            If dr.IsNull("P200") Then : mvarP200 = 0 : Else : mvarP200 = CInt(dr("P200")) : End If
            If dr.IsNull("P100") Then : mvarP100 = 0 : Else : mvarP100 = CInt(dr("P100")) : End If
            If dr.IsNull("P50") Then : mvarP50 = 0 : Else : mvarP50 = CInt(dr("P50")) : End If
            If dr.IsNull("P25") Then : mvarP25 = 0 : Else : mvarP25 = CInt(dr("P25")) : End If
            If dr.IsNull("P20") Then : mvarP20 = 0 : Else : mvarP20 = CInt(dr("P20")) : End If
            If dr.IsNull("P10") Then : mvarP10 = 0 : Else : mvarP10 = CInt(dr("P10")) : End If
            If dr.IsNull("P5") Then : mvarP5 = 0 : Else : mvarP5 = CInt(dr("P5")) : End If
            If dr.IsNull("P2") Then : mvarP2 = 0 : Else : mvarP2 = CInt(dr("P2")) : End If
            If dr.IsNull("P1") Then : mvarP1 = 0 : Else : mvarP1 = CInt(dr("P1")) : End If
            If dr.IsNull("PCoins") Then : mvarPcoins = 0 : Else : mvarPcoins = CDec(dr("PCoins")) : End If
            ' Going through CDec first means a numeric value of any type, or a numeric string, is
            ' accepted. A non-numeric value throws InvalidCastException, and Convert.ToInt32
            ' throws OverflowException beyond the Int32 range.
            If dr.IsNull("C250") Then : mvarC250 = 0 : Else : mvarC250 = Convert.ToInt32(CDec(dr("C250"))) : End If
            If dr.IsNull("Coin1") Then : mvarCoin1 = 0 : Else : mvarCoin1 = Convert.ToInt32(CDec(dr("Coin1"))) : End If
            If dr.IsNull("Coin2") Then : mvarCoin2 = 0 : Else : mvarCoin2 = Convert.ToInt32(CDec(dr("Coin2"))) : End If
            If dr.IsNull("Coin5") Then : mvarCoin5 = 0 : Else : mvarCoin5 = Convert.ToInt32(CDec(dr("Coin5"))) : End If
            If dr.IsNull("Coin10") Then : mvarCoin10 = 0 : Else : mvarCoin10 = Convert.ToInt32(CDec(dr("Coin10"))) : End If
            If dr.IsNull("P250") Then : mvarP250 = 0 : Else : mvarP250 = Convert.ToInt32(CDec(dr("P250"))) : End If

            If dr.IsNull("PCoin1") Then : mvarPCoin1 = 0 : Else : mvarPCoin1 = Convert.ToInt32(CDec(dr("PCoin1"))) : End If
            If dr.IsNull("PCoin2") Then : mvarPCoin2 = 0 : Else : mvarPCoin2 = Convert.ToInt32(CDec(dr("PCoin2"))) : End If
            If dr.IsNull("PCoin5") Then : mvarPCoin5 = 0 : Else : mvarPCoin5 = Convert.ToInt32(CDec(dr("PCoin5"))) : End If
            If dr.IsNull("PCoin10") Then : mvarPCoin10 = 0 : Else : mvarPCoin10 = Convert.ToInt32(CDec(dr("PCoin10"))) : End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Mirror of the parameterless FillProperties: it writes into the first row only and does
    ''' nothing when rsMain has no rows. In that case InsertUpdateRecord then sends the table
    ''' unchanged.
    ''' </summary>
    Private Sub FillRs()

        Try

            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub
            FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each backing field into the row. Zero counts, Coins and PCoins become DBNull, while
    ''' the balance amounts are written even when zero. For example, C500 = 0 stores DBNull and
    ''' reads back through FillProperties as 0, whereas OpeningBalance = 0 stores 0.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)

        Try

            ' A Nothing row is skipped without error, so nothing is written.
            If IsNothing(dr) Then Exit Sub

            ' Written without any zero check, so a VaultCode of 0 is stored as 0 rather than
            ' DBNull.
            dr("VaultCode") = mvarVaultCode
            ' GetDateForDB is the counterpart of the GetDateFromDB call that FillProperties uses
            ' for the same column.
            dr("BalanceDate") = GetDateForDB(mvarBalanceDate)
            dr("OpeningBalance") = mvarOpeningBalance
            ' The zero check applies to Receipt and Payment but not to Credit and Debit. After a
            ' save, a stored null in Receipt or Payment is how a zero value appears.
            If mvarReceipt = 0 Then : dr("Receipt") = DBNull.Value : Else : dr("Receipt") = mvarReceipt : End If
            dr("Credit") = mvarCredit
            If mvarPayment = 0 Then : dr("Payment") = DBNull.Value : Else : dr("Payment") = mvarPayment : End If
            dr("Debit") = mvarDebit
            dr("ClosingBalance") = mvarClosingBalance
            If mvarC10000 = 0 Then : dr("C10000") = DBNull.Value : Else : dr("C10000") = mvarC10000 : End If
            If mvarC5000 = 0 Then : dr("C5000") = DBNull.Value : Else : dr("C5000") = mvarC5000 : End If
            If mvarC2000 = 0 Then : dr("C2000") = DBNull.Value : Else : dr("C2000") = mvarC2000 : End If
            If mvarC1000 = 0 Then : dr("C1000") = DBNull.Value : Else : dr("C1000") = mvarC1000 : End If
            If mvarC500 = 0 Then : dr("C500") = DBNull.Value : Else : dr("C500") = mvarC500 : End If
            If mvarC200 = 0 Then : dr("C200") = DBNull.Value : Else : dr("C200") = mvarC200 : End If
            If mvarC100 = 0 Then : dr("C100") = DBNull.Value : Else : dr("C100") = mvarC100 : End If
            If mvarC50 = 0 Then : dr("C50") = DBNull.Value : Else : dr("C50") = mvarC50 : End If
            If mvarC25 = 0 Then : dr("C25") = DBNull.Value : Else : dr("C25") = mvarC25 : End If
            If mvarC20 = 0 Then : dr("C20") = DBNull.Value : Else : dr("C20") = mvarC20 : End If
            If mvarC10 = 0 Then : dr("C10") = DBNull.Value : Else : dr("C10") = mvarC10 : End If
            If mvarC5 = 0 Then : dr("C5") = DBNull.Value : Else : dr("C5") = mvarC5 : End If
            If mvarC2 = 0 Then : dr("C2") = DBNull.Value : Else : dr("C2") = mvarC2 : End If
            If mvarC1 = 0 Then : dr("C1") = DBNull.Value : Else : dr("C1") = mvarC1 : End If
            If mvarCoins = 0 Then : dr("Coins") = DBNull.Value : Else : dr("Coins") = mvarCoins : End If


            ' Both P balances are written as they are, like OpeningBalance and ClosingBalance,
            ' while the P counts below use the zero-to-DBNull rule.
            dr("POpeningBalance") = mvarPOpeningBalance
            dr("PClosingBalance") = mvarPClosingBalance
            dr("PDate") = GetDateForDB(mvarPDate)
            If mvarP10000 = 0 Then : dr("P10000") = DBNull.Value : Else : dr("P10000") = mvarP10000 : End If
            If mvarP5000 = 0 Then : dr("P5000") = DBNull.Value : Else : dr("P5000") = mvarP5000 : End If
            If mvarP2000 = 0 Then : dr("P2000") = DBNull.Value : Else : dr("P2000") = mvarP2000 : End If
            If mvarP1000 = 0 Then : dr("P1000") = DBNull.Value : Else : dr("P1000") = mvarP1000 : End If
            If mvarP500 = 0 Then : dr("P500") = DBNull.Value : Else : dr("P500") = mvarP500 : End If
            If mvarP200 = 0 Then : dr("P200") = DBNull.Value : Else : dr("P200") = mvarP200 : End If
            If mvarP100 = 0 Then : dr("P100") = DBNull.Value : Else : dr("P100") = mvarP100 : End If
            If mvarP50 = 0 Then : dr("P50") = DBNull.Value : Else : dr("P50") = mvarP50 : End If
            If mvarP25 = 0 Then : dr("P25") = DBNull.Value : Else : dr("P25") = mvarP25 : End If
            If mvarP20 = 0 Then : dr("P20") = DBNull.Value : Else : dr("P20") = mvarP20 : End If
            If mvarP10 = 0 Then : dr("P10") = DBNull.Value : Else : dr("P10") = mvarP10 : End If
            If mvarP5 = 0 Then : dr("P5") = DBNull.Value : Else : dr("P5") = mvarP5 : End If
            If mvarP2 = 0 Then : dr("P2") = DBNull.Value : Else : dr("P2") = mvarP2 : End If
            If mvarP1 = 0 Then : dr("P1") = DBNull.Value : Else : dr("P1") = mvarP1 : End If
            If mvarPcoins = 0 Then : dr("PCoins") = DBNull.Value : Else : dr("PCoins") = mvarPcoins : End If


            ' These Integer fields are written with the same zero-to-DBNull rule, even though
            ' FillProperties reads them through CDec.
            If mvarC250 = 0 Then : dr("C250") = DBNull.Value : Else : dr("C250") = mvarC250 : End If
            If mvarCoin1 = 0 Then : dr("Coin1") = DBNull.Value : Else : dr("Coin1") = mvarCoin1 : End If
            If mvarCoin2 = 0 Then : dr("Coin2") = DBNull.Value : Else : dr("Coin2") = mvarCoin2 : End If
            If mvarCoin5 = 0 Then : dr("Coin5") = DBNull.Value : Else : dr("Coin5") = mvarCoin5 : End If
            If mvarCoin10 = 0 Then : dr("Coin10") = DBNull.Value : Else : dr("Coin10") = mvarCoin10 : End If
            If mvarP250 = 0 Then : dr("P250") = DBNull.Value : Else : dr("P250") = mvarP250 : End If
            If mvarPCoin1 = 0 Then : dr("PCoin1") = DBNull.Value : Else : dr("PCoin1") = mvarPCoin1 : End If
            If mvarPCoin2 = 0 Then : dr("PCoin2") = DBNull.Value : Else : dr("PCoin2") = mvarPCoin2 : End If
            If mvarPCoin5 = 0 Then : dr("PCoin5") = DBNull.Value : Else : dr("PCoin5") = mvarPCoin5 : End If
            If mvarPCoin10 = 0 Then : dr("PCoin10") = DBNull.Value : Else : dr("PCoin10") = mvarPCoin10 : End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the balances row for pVaultCode and then the vault master for the same code. The
    ''' return value reports only whether a balances row was found. On False, ErrorStr is set and
    ''' the column-backed fields keep their previous values, yet the vault master lookup still runs
    ''' and overwrites the read-only values.
    ''' </summary>
    Public Function GetRecord(ByVal pVaultCode As Integer) As Boolean

        Try
            GetRecord = False

            ' rsMain is replaced even when the lookup returns no rows, so a row loaded earlier is
            ' no longer available to FillRs.
            rsMain = objData.GetRecord(pVaultCode)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ' The message text is looked up by this resource key; no other detail about the
                ' missing row is recorded.
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                GetRecord = False
            Else
                FillProperties()
                GetRecord = True
            End If

            ''We will get the following infocrmation from the Vault Master;

            VaultMaster.GetRecord(pVaultCode)

            ' Whatever VaultMaster.GetRecord returns is not checked, so these copies take whatever
            ' the vault master object holds after that call.
            mvarBranchCode = VaultMaster.BranchCode
            mvarCurrencyCode = VaultMaster.CurrencyCode
            ' CLng converts the master's GLAcNo to Long, throwing InvalidCastException or
            ' OverflowException if it cannot.
            mvarGLAcNo = CLng(VaultMaster.GLAcNo)

            mvarVaultBaseType = VaultMaster.VaultBaseType
            mvarVaultType = VaultMaster.VaultType
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Saves the current property values through the data layer. For Insert it first calls
    ''' GetRecord(0) to get a table, appends a new row, and lets FillRs fill Rows(0). For any other
    ''' mode it writes into the row already held in rsMain from an earlier GetRecord.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean

        Try

            ' Ensures a table exists so FillRs can be reached. A fresh table has no rows, so on
            ' the Update path FillRs returns without writing and the data layer receives an empty
            ' table.
            If IsNothing(rsMain) Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' GetRecord(0) replaces rsMain. When it finds no row it leaves the caller's
                ' property values alone, but it still reloads BranchCode, CurrencyCode, GLAcNo and
                ' both vault types for code 0, and it sets ErrorStr.
                GetRecord(0)
                ' NewRow gives the row the columns of the table GetRecord(0) returned. Since
                ' FillRs writes Rows(0), the appended row is the one filled only when that lookup
                ' returned an empty table.
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            ' Runs after the insert branch so the new row exists before the fields are copied into
            ' it.
            FillRs()
            ' The Boolean result comes straight from the data layer; exceptions are rethrown
            ' through LANVOVEXError rather than returned as False.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try

    End Function


End Class
