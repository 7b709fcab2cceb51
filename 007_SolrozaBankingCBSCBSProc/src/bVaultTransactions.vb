' Records cash moving into or out of a bank vault, and keeps three things in step: the vault
' transaction row, the vault's running balance record and, when the bank requires it, a matching
' daily teller entry. Callers set the public properties and call InsertUpdateRecord. FillRs copies
' the properties into the row held in rsMain, the data object saves it, and FillProperties reads
' the saved row back. FillDenominationValues then snapshots the note and coin counts so that
' UpdateVaultBalances can add them to or subtract them from the vault's balance record.
' UpdateDailyTransactions next posts the entry through MyDailyTrn and stamps its scroll, batch and
' daily numbers onto the vault row. A positive ToVaultCode makes the insert run once more for the
' receiving vault with the opposite option, and UpdateVaultbalanceAuthorised reloads a stored row
' by scroll id to apply its balances separately.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bVaultTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Every catch block passes this name with its own method name to LANVOVEXError, so a rethrown
    ''' error carries where it came from.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bVaultTransactions"

    ''' <summary>
    ''' Holds the current vault transaction table. The Get methods replace it, FillRs and
    ''' FillProperties work only on its first row, and InsertUpdateRecord saves the whole table.
    ''' </summary>
    Private rsMain As DataTable

    Public ErrorStr As String

    Private ReadOnly Property objData As dVaultTransactions
        Get
            Return __objData
        End Get
    End Property
    ''' <summary>
    ''' Data-layer object for vault transactions. All loads and saves of rsMain, and the reread in
    ''' UpdateDailyTransactions, go through it.
    ''' </summary>
    Private __objData As dVaultTransactions = New dVaultTransactions()
    ''' <summary>
    ''' Balance record of the vault in mvarVaultCode. UpdateVaultBalances reloads it on each call
    ''' and swaps in a fresh instance when that vault has no balance row yet.
    ''' </summary>
    Private objVaultBalances As bVaultBalances = New bVaultBalances
    Private mvarAutoNo As Integer 'local copy
    ''' <summary>
    ''' Kept as Object and converted with GetDateFromDB and GetDateForDB. On every insert it is
    ''' overwritten with the branch working date before the row is filled.
    ''' </summary>
    Private mvarTrnDate As Object 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarAcNo As Long 'local copy
    Private mvarUserID As Integer 'local copy
    Private mvarVaultCode As Integer 'local copy
    Private mvarScrollId As Integer 'local copy
    Private mvarTDBatchNumber As Integer 'local copy
    Private mvarAmount As Decimal 'local copy
    ''' <summary>
    ''' The note and coin counts start here and map to columns of the same names. FillRs stores a
    ''' count of exactly 0 as null, and FillProperties reads null back as 0.
    ''' </summary>
    Private mvarC10000 As Integer 'local copy
    Private mvarC5000 As Integer 'local copy
    Private mvarC2000 As Integer 'local copy
    Private mvarC1000 As Integer 'local copy
    Private mvarC500 As Integer 'local copy
    Private mvarC200 As Integer 'local copy
    Private mvarC100 As Integer 'local copy
    Private mvarC50 As Integer 'local copy
    Private mvarC25 As Integer 'local copy
    Private mvarC20 As Integer 'local copy
    Private mvarC10 As Integer 'local copy
    Private mvarC5 As Integer 'local copy
    Private mvarC2 As Integer 'local copy
    Private mvarC1 As Integer 'local copy
    Private mvarCoins As Decimal 'local copy
    ''' <summary>
    ''' Sets the direction for balances and for the daily entry: Debit subtracts the counts from the
    ''' vault and Credit adds them. Any other value leaves balances unchanged and makes
    ''' UpdateDailyTransactions return False when posting is on.
    ''' </summary>
    Private mvarOptionId As VaultTrnOptionID 'local copy
    Private mvarDailyAuto As Integer 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarEntryNode As Integer 'local copy
    ''' <summary>
    ''' A value above 0 on insert makes InsertUpdateRecord write a second, mirrored record for this
    ''' vault. It is reset to 0 before that second record so the chain stops after one level.
    ''' </summary>
    Private mvarToVaultCode As Integer 'local copy
    Private mvarRecdByVault As Short 'local copy
    Private mvarCurrencyCode As String 'local copy
    Private mvarCurrencyRate As Decimal 'local copy
    Private mvarCurrencyAmount As Decimal 'local copy
    Private mvarC99 As Integer 'local copy
    Private mvarIsReversed As Short 'local copy
    ''' <summary>
    ''' Copies of the counts that FillDenominationValues takes. UpdateVaultBalances reads these, not
    ''' the mvar fields, so FillDenominationValues must run first or the previous snapshot, or
    ''' zeros, are applied.
    ''' </summary>
    Private dnUpdateC10000 As Integer
    Private dnUpdateC5000 As Integer
    Private dnUpdateC2000 As Integer
    Private dnUpdateC1000 As Integer
    Private dnUpdateC500 As Integer
    Private dnUpdateC200 As Integer
    Private dnUpdateC100 As Integer
    Private dnUpdateC50 As Integer
    Private dnUpdateC25 As Integer
    Private dnUpdateC20 As Integer
    Private dnUpdateC10 As Integer
    Private dnUpdateC5 As Integer
    Private dnUpdateC2 As Integer
    Private dnUpdateC1 As Integer
    Private dnUpdateCoins As Decimal
    Private mvarC250 As Integer 'local copy
    Private mvarCoin1 As Integer 'local copy
    Private mvarCoin2 As Integer 'local copy
    Private mvarCoin5 As Integer 'local copy
    Private mvarCoin10 As Integer 'local copy
    Private dnUpdateC250 As Integer
    Private dnUpdateCoin1 As Integer
    Private dnUpdateCoin2 As Integer
    Private dnUpdateCoin3 As Integer
    Private dnUpdateCoin5 As Integer
    Private dnUpdateCoin10 As Integer
    Private PostDailyTrn As bDailyTransactions
    ''' <summary>
    ''' Public so callers can fill the daily entry's other fields before saving.
    ''' UpdateDailyTransactions only sets the side, flags and authorisation fields, inserts it, and
    ''' reads back its scroll id, auto number and batch.
    ''' </summary>
    Public MyDailyTrn As bDailyTransactions = New bDailyTransactions
    Public NotifyEventMsg As String
    Public WarningMessage As String
    Public blnPass As Boolean
    ''' <summary>
    ''' Read by UpdateVaultBalances and set only from outside. When True, the credit and payment
    ''' totals are reversed instead of added.
    ''' </summary>
    Public blnReject As Boolean
    ''' <summary>
    ''' Together with TrnDate and BranchCode this identifies the row in GetRecord and in the reread
    ''' inside UpdateDailyTransactions. It is also passed as CashierAuto on the daily entry.
    ''' </summary>
    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarAutoNo = Value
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
    Public Property AcNo() As Long
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAcNo = Value
        End Set
    End Property
    Public Property UserID() As Integer
        Get
            UserID = mvarUserID
        End Get
        Set(ByVal Value As Integer)
            mvarUserID = Value
        End Set
    End Property
    Public Property VaultCode() As Integer
        Get
            VaultCode = mvarVaultCode
        End Get
        Set(ByVal Value As Integer)
            mvarVaultCode = Value
        End Set
    End Property
    Public Property ScrollId() As Integer
        Get
            ScrollId = mvarScrollId
        End Get
        Set(ByVal Value As Integer)
            mvarScrollId = Value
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
    ''' Feeds the vault's Credit or Debit total in UpdateVaultBalances. On insert it is also copied
    ''' into CurrencyAmount, with the rate forced to 1.
    ''' </summary>
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property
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
    Public Property Coins() As Decimal
        Get
            Coins = mvarCoins
        End Get
        Set(ByVal Value As Decimal)
            mvarCoins = Value
        End Set
    End Property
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
    Public Property OptionId() As VaultTrnOptionID
        Get
            OptionId = mvarOptionId
        End Get
        Set(ByVal Value As VaultTrnOptionID)
            mvarOptionId = Value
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
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property
    Public Property ToVaultCode() As Integer
        Get
            ToVaultCode = mvarToVaultCode
        End Get
        Set(ByVal Value As Integer)
            mvarToVaultCode = Value
        End Set
    End Property
    Public Property RecdByVault() As Short
        Get
            RecdByVault = mvarRecdByVault
        End Get
        Set(ByVal Value As Short)
            mvarRecdByVault = Value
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
    Public Property CurrencyRate() As Decimal
        Get
            CurrencyRate = mvarCurrencyRate
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyRate = Value
        End Set
    End Property
    Public Property CurrencyAmount() As Decimal
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyAmount = Value
        End Set
    End Property
    Public Property C99() As Integer
        Get
            C99 = mvarC99
        End Get
        Set(ByVal Value As Integer)
            mvarC99 = Value
        End Set
    End Property
    Public Property IsReversed() As Short
        Get
            IsReversed = mvarIsReversed
        End Get
        Set(ByVal Value As Short)
            mvarIsReversed = Value
        End Set
    End Property

    ''' <summary>
    ''' Lives only on the object. FillRs and FillProperties do not map it to a column.
    ''' </summary>
    Public Property CrDr() As Short
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal Value As Short)
            mvarCrDr = Value
        End Set
    End Property

    Private mvarCrDr As Short

    ''' <summary>
    ''' Does nothing when rsMain is missing or empty, so the properties keep whatever they held
    ''' before.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then _
                Exit Sub

            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Under Option Strict Off each cell is converted implicitly to the field's type. A value that
    ''' does not convert throws and is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then _
                Exit Sub

            ' Auto, TrnDate and BranchCode are read without a null check, so a null in any of them
            ' makes the load fail instead of defaulting to 0.
            mvarAutoNo = dr("Auto")
            mvarTrnDate = GetDateFromDB(dr("TrnDate"))
            mvarBranchCode = dr("BranchCode")
            ' Every remaining nullable column is read as 0 when null. This reverses FillRs, which
            ' writes ids of 0 or less and counts of 0 as null.
            If dr.IsNull("AcNo") Then mvarAcNo = 0 Else mvarAcNo = dr("AcNo")
            If dr.IsNull("UserID") Then mvarUserID = 0 Else mvarUserID = dr("UserID")
            If dr.IsNull("VaultCode") Then mvarVaultCode = 0 Else mvarVaultCode = dr("VaultCode")
            If dr.IsNull("ScrollId") Then mvarScrollId = 0 Else mvarScrollId = dr("ScrollId")
            If dr.IsNull("TDBatchNumber") Then mvarTDBatchNumber = 0 Else mvarTDBatchNumber = dr("TDBatchNumber")
            If dr.IsNull("Amount") Then mvarAmount = 0 Else mvarAmount = dr("Amount")
            If dr.IsNull("C10000") Then mvarC10000 = 0 Else mvarC10000 = dr("C10000")
            If dr.IsNull("C5000") Then mvarC5000 = 0 Else mvarC5000 = dr("C5000")
            If dr.IsNull("C2000") Then mvarC2000 = 0 Else mvarC2000 = dr("C2000")
            If dr.IsNull("C1000") Then mvarC1000 = 0 Else mvarC1000 = dr("C1000")
            If dr.IsNull("C500") Then mvarC500 = 0 Else mvarC500 = dr("C500")
            If dr.IsNull("C200") Then mvarC200 = 0 Else mvarC200 = dr("C200")
            If dr.IsNull("C100") Then mvarC100 = 0 Else mvarC100 = dr("C100")
            If dr.IsNull("C50") Then mvarC50 = 0 Else mvarC50 = dr("C50")
            If dr.IsNull("C25") Then mvarC25 = 0 Else mvarC25 = dr("C25")
            If dr.IsNull("C20") Then mvarC20 = 0 Else mvarC20 = dr("C20")
            If dr.IsNull("C10") Then mvarC10 = 0 Else mvarC10 = dr("C10")
            If dr.IsNull("C5") Then mvarC5 = 0 Else mvarC5 = dr("C5")
            If dr.IsNull("C2") Then mvarC2 = 0 Else mvarC2 = dr("C2")
            If dr.IsNull("C1") Then mvarC1 = 0 Else mvarC1 = dr("C1")
            If dr.IsNull("Coins") Then mvarCoins = 0 Else mvarCoins = dr("Coins")
            ' These columns go through CDec and then CInt. CInt rounds half to even, so a stored
            ' 2.5 loads as 2 and 3.5 loads as 4.
            If dr.IsNull("C250") Then mvarC250 = 0 Else mvarC250 = CInt(CDec(dr("C250")))
            If dr.IsNull("Coin1") Then mvarCoin1 = 0 Else mvarCoin1 = CInt(CDec(dr("Coin1")))
            If dr.IsNull("Coin2") Then mvarCoin2 = 0 Else mvarCoin2 = CInt(CDec(dr("Coin2")))
            If dr.IsNull("Coin5") Then mvarCoin5 = 0 Else mvarCoin5 = CInt(CDec(dr("Coin5")))
            If dr.IsNull("Coin10") Then mvarCoin10 = 0 Else mvarCoin10 = CInt(CDec(dr("Coin10")))
            ' The stored number is converted straight into the enum. A number with no named member
            ' still loads and counts as neither Debit nor Credit.
            If dr.IsNull("OptionId") Then mvarOptionId = 0 Else mvarOptionId = dr("OptionId")
            If dr.IsNull("DailyAuto") Then mvarDailyAuto = 0 Else mvarDailyAuto = dr("DailyAuto")
            ' CInt is applied first, and the result is then narrowed implicitly to the Short
            ' field.
            If dr.IsNull("Status") Then mvarStatus = 0 Else mvarStatus = CInt(dr("Status"))
            If dr.IsNull("Authorised") Then mvarAuthorised = 0 Else mvarAuthorised = CInt(dr("Authorised"))
            If dr.IsNull("EntryNode") Then mvarEntryNode = 0 Else mvarEntryNode = dr("EntryNode")
            If dr.IsNull("ToVaultCode") Then mvarToVaultCode = 0 Else mvarToVaultCode = dr("ToVaultCode")
            If dr.IsNull("RecdByVault") Then mvarRecdByVault = 0 Else mvarRecdByVault = CInt(dr("RecdByVault"))
            ' ToString turns a null cell into an empty string, so CurrencyCode is never Nothing
            ' after a load.
            mvarCurrencyCode = dr("CurrencyCode").ToString
            If dr.IsNull("CurrencyRate") Then mvarCurrencyRate = 0 Else mvarCurrencyRate = dr("CurrencyRate")
            If dr.IsNull("CurrencyAmount") Then mvarCurrencyAmount = 0 Else mvarCurrencyAmount = dr("CurrencyAmount")
            If dr.IsNull("C99") Then mvarC99 = 0 Else mvarC99 = dr("C99")
            If dr.IsNull("IsReversed") Then mvarIsReversed = 0 Else mvarIsReversed = CInt(dr("IsReversed"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' With no rows nothing is written. InsertUpdateRecord therefore adds a row before calling this
    ''' on insert.
    ''' </summary>
    Private Sub FillRs()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then _
                Exit Sub

            FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Auto is never written here, so the row keeps whatever key value the data layer or the loaded
    ''' row already has.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then _
                Exit Sub

            dr("TrnDate") = GetDateForDB(mvarTrnDate)
            dr("BranchCode") = mvarBranchCode
            ' Ids of 0 or less are stored as null. For example, an AcNo of 0 or -1 is saved as
            ' null and comes back as 0.
            If mvarAcNo <= 0 Then dr("AcNo") = DBNull.Value Else dr("AcNo") = mvarAcNo
            If mvarUserID <= 0 Then dr("UserID") = DBNull.Value Else dr("UserID") = mvarUserID
            If mvarVaultCode <= 0 Then dr("VaultCode") = DBNull.Value Else dr("VaultCode") = mvarVaultCode
            If mvarScrollId <= 0 Then dr("ScrollId") = DBNull.Value Else dr("ScrollId") = mvarScrollId
            If mvarTDBatchNumber <= 0 Then dr("TDBatchNumber") = DBNull.Value Else dr("TDBatchNumber") = mvarTDBatchNumber
            dr("Amount") = mvarAmount
            ' Only a count of exactly 0 becomes null, so a negative count is stored as it stands.
            If mvarC10000 = 0 Then dr("C10000") = DBNull.Value Else dr("C10000") = mvarC10000
            If mvarC5000 = 0 Then dr("C5000") = DBNull.Value Else dr("C5000") = mvarC5000
            If mvarC2000 = 0 Then dr("C2000") = DBNull.Value Else dr("C2000") = mvarC2000
            If mvarC1000 = 0 Then dr("C1000") = DBNull.Value Else dr("C1000") = mvarC1000
            If mvarC500 = 0 Then dr("C500") = DBNull.Value Else dr("C500") = mvarC500
            If mvarC200 = 0 Then dr("C200") = DBNull.Value Else dr("C200") = mvarC200
            If mvarC100 = 0 Then dr("C100") = DBNull.Value Else dr("C100") = mvarC100
            If mvarC50 = 0 Then dr("C50") = DBNull.Value Else dr("C50") = mvarC50
            If mvarC25 = 0 Then dr("C25") = DBNull.Value Else dr("C25") = mvarC25
            If mvarC20 = 0 Then dr("C20") = DBNull.Value Else dr("C20") = mvarC20
            If mvarC10 = 0 Then dr("C10") = DBNull.Value Else dr("C10") = mvarC10
            If mvarC5 = 0 Then dr("C5") = DBNull.Value Else dr("C5") = mvarC5
            If mvarC2 = 0 Then dr("C2") = DBNull.Value Else dr("C2") = mvarC2
            If mvarC1 = 0 Then dr("C1") = DBNull.Value Else dr("C1") = mvarC1
            If mvarCoins = 0 Then dr("Coins") = DBNull.Value Else dr("Coins") = mvarCoins
            If mvarC250 = 0 Then dr("C250") = DBNull.Value Else dr("C250") = mvarC250
            If mvarCoin1 = 0 Then dr("Coin1") = DBNull.Value Else dr("Coin1") = mvarCoin1
            If mvarCoin2 = 0 Then dr("Coin2") = DBNull.Value Else dr("Coin2") = mvarCoin2
            If mvarCoin5 = 0 Then dr("Coin5") = DBNull.Value Else dr("Coin5") = mvarCoin5
            If mvarCoin10 = 0 Then dr("Coin10") = DBNull.Value Else dr("Coin10") = mvarCoin10
            ' OptionId, Status and Authorised are written even when 0, unlike the nullable columns
            ' around them.
            dr("OptionId") = mvarOptionId
            If mvarDailyAuto <= 0 Then dr("DailyAuto") = DBNull.Value Else dr("DailyAuto") = mvarDailyAuto
            dr("Status") = mvarStatus
            dr("Authorised") = mvarAuthorised
            If mvarEntryNode <= 0 Then dr("EntryNode") = DBNull.Value Else dr("EntryNode") = mvarEntryNode
            If mvarToVaultCode <= 0 Then dr("ToVaultCode") = DBNull.Value Else dr("ToVaultCode") = mvarToVaultCode
            If mvarRecdByVault <= 0 Then dr("RecdByVault") = DBNull.Value Else dr("RecdByVault") = mvarRecdByVault
            ' CurrencyCode is stored upper-cased. A Nothing value throws here and is rethrown
            ' through LANVOVEXError.
            dr("CurrencyCode") = mvarCurrencyCode.ToUpper
            dr("CurrencyRate") = mvarCurrencyRate
            dr("CurrencyAmount") = mvarCurrencyAmount
            If mvarC99 = 0 Then dr("C99") = DBNull.Value Else dr("C99") = mvarC99
            ' IsReversed of 0 is stored as null and reloads as 0.
            If mvarIsReversed = 0 Then dr("IsReversed") = DBNull.Value Else dr("IsReversed") = mvarIsReversed
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True and loads the properties only when at least one row comes back, taking the
    ''' first row. On no match it returns False, leaves the properties untouched, and leaves rsMain
    ''' holding whatever the data object returned.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer, ByVal pTrnDate As Date, ByVal pBranchId As Integer) As Boolean
        Dim FunctionReturnValue As Boolean

        FunctionReturnValue = False

        Try
            rsMain = objData.GetRecord(pAutoNo, pTrnDate, pBranchId)
            If rsMain IsNot Nothing AndAlso rsMain.Rows.Count > 0 Then
                FunctionReturnValue = True
                FillProperties()
            End If

            GetRecord = FunctionReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Matches on scroll id and date only, with no branch filter. When several rows match, only the
    ''' first one is loaded.
    ''' </summary>
    Public Function GetRecordByScrollID(ByVal pScrollId As Integer, ByVal pTrnDate As Date) As Boolean
        Dim FunctionReturnValue As Boolean

        FunctionReturnValue = False

        Try
            rsMain = objData.GetRecordByScrollId(pScrollId, pTrnDate)
            If rsMain IsNot Nothing AndAlso rsMain.Rows.Count > 0 Then
                FunctionReturnValue = True
                FillProperties()
            End If

            GetRecordByScrollID = FunctionReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByScrollID", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same load pattern keyed on the daily entry's auto number, date and branch. These
    ''' are the values UpdateDailyTransactions stamps onto the vault row.
    ''' </summary>
    Public Function GetRecordByDailyAuto(ByVal pDailyAutoNo As Integer, ByVal pTrnDate As Date, ByVal pBranchId As Integer) As Boolean
        Dim FunctionReturnValue As Boolean

        FunctionReturnValue = False

        Try
            rsMain = objData.GetRecordByDailyAuto(pDailyAutoNo, pTrnDate, pBranchId)
            If rsMain IsNot Nothing AndAlso rsMain.Rows.Count > 0 Then
                FunctionReturnValue = True
                FillProperties()
            End If

            GetRecordByDailyAuto = FunctionReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Applies the snapshot counts and Amount to the balance record of mvarVaultCode and saves it.
    ''' It returns the save result, or False when no balance record could be loaded or created.
    ''' </summary>
    Public Function UpdateVaultBalances() As Boolean

        Dim FunctionReturnValue As Boolean = False
        Dim lblnRecordExists As Boolean
        Dim intMultiple As Short

        Try
            If IsNothing(objVaultBalances) Then
                objVaultBalances = New bVaultBalances
            End If

            lblnRecordExists = objVaultBalances.GetRecord(mvarVaultCode)

            ' No balance row exists yet, so a fresh object is inserted carrying only VaultCode and
            ' BalanceDate. The counts below are then added to whatever that fresh object starts
            ' with.
            If Not lblnRecordExists Then
                'required to create DataBalance for the Vault
                InitVaultBalancesObject() 'to reinit the DataBalance class
                objVaultBalances.VaultCode = mvarVaultCode
                objVaultBalances.BalanceDate = mvarTrnDate
                lblnRecordExists = objVaultBalances.InsertUpdateRecord(DataUpdateEnum.Insert) 'updates just meta data of the balance
            End If

            With objVaultBalances
                ' When the insert above also fails, nothing is applied and the method returns
                ' False.
                If lblnRecordExists Then 'record pulled out successfully or was
                    ' intMultiple stays 0 for any option other than Debit or Credit. In that case
                    ' every count adds 0, neither total changes, and the record is still saved.
                    If mvarOptionId = VaultTrnOptionID.Debit Then
                        intMultiple = -1
                    ElseIf mvarOptionId = VaultTrnOptionID.Credit Then
                        intMultiple = 1
                    End If
                    ' Example: a Debit with dnUpdateC1000 = 5 on a vault holding 40 such notes
                    ' leaves 40 + 5 × -1 = 35, while a Credit leaves 45.
                    .C1 = .C1 + (dnUpdateC1 * intMultiple)
                    .C10 = .C10 + (dnUpdateC10 * intMultiple)
                    .C100 = .C100 + (dnUpdateC100 * intMultiple)
                    .C1000 = .C1000 + (dnUpdateC1000 * intMultiple)
                    .C10000 = .C10000 + (dnUpdateC10000 * intMultiple)
                    .C2 = .C2 + (dnUpdateC2 * intMultiple)
                    .C20 = .C20 + (dnUpdateC20 * intMultiple)
                    .C25 = .C25 + (dnUpdateC25 * intMultiple)
                    .C200 = .C200 + (dnUpdateC200 * intMultiple)
                    .C2000 = .C2000 + (dnUpdateC2000 * intMultiple)
                    .C5 = .C5 + (dnUpdateC5 * intMultiple)
                    .C50 = .C50 + (dnUpdateC50 * intMultiple)
                    .C500 = .C500 + (dnUpdateC500 * intMultiple)
                    .C5000 = .C5000 + (dnUpdateC5000 * intMultiple)
                    .Coins = .Coins + (dnUpdateCoins * intMultiple)
                    .C250 = .C250 + (dnUpdateC250 * intMultiple)
                    .Coin1 = .Coin1 + (dnUpdateCoin1 * intMultiple)
                    .Coin2 = .Coin2 + (dnUpdateCoin2 * intMultiple)
                    .Coin5 = .Coin5 + (dnUpdateCoin5 * intMultiple)
                    .Coin10 = .Coin10 + (dnUpdateCoin10 * intMultiple)

                    ' A rejected Debit takes Amount off Credit and one off Receipt, and a rejected
                    ' Credit takes Amount off Debit and one off Payment. The counts above are
                    ' still applied with the normal sign.
                    If blnReject Then
                        If intMultiple = -1 Then
                            .Credit -= Amount : .Receipt -= 1
                        ElseIf intMultiple = 1 Then
                            .Debit -= Amount : .Payment -= 1
                        End If
                        ' Closing balance is recomputed from the totals, not adjusted. For
                        ' example, opening 1000, credit 500 and debit 200 give 1300.
                        .ClosingBalance = .OpeningBalance + .Credit - .Debit
                    Else
                        ' Normal posting: a Credit adds Amount to Credit and counts one receipt,
                        ' and a Debit adds Amount to Debit and counts one payment.
                        If intMultiple = 1 Then
                            .Credit += Amount : .Receipt += 1
                        ElseIf intMultiple = -1 Then
                            .Debit += Amount : .Payment += 1
                        End If
                        .ClosingBalance = .OpeningBalance + .Credit - .Debit
                    End If
                    FunctionReturnValue = .InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End With


            UpdateVaultBalances = FunctionReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateVaultBalances", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Replaces the balance object with a new instance, so the insert does not start from the
    ''' object GetRecord just tried to fill.
    ''' </summary>
    Private Sub InitVaultBalancesObject()
        objVaultBalances = New bVaultBalances
    End Sub
    ''' <summary>
    ''' Copies the current counts into the dnUpdate fields. InsertUpdateRecord and
    ''' UpdateVaultbalanceAuthorised both call it right before UpdateVaultBalances, once the counts
    ''' reflect the saved row.
    ''' </summary>
    Public Sub FillDenominationValues()
        Try
            dnUpdateC10000 = mvarC10000
            dnUpdateC5000 = mvarC5000
            dnUpdateC2000 = mvarC2000
            dnUpdateC1000 = mvarC1000
            dnUpdateC500 = mvarC500
            dnUpdateC200 = mvarC200
            dnUpdateC100 = mvarC100
            dnUpdateC50 = mvarC50
            dnUpdateC25 = mvarC25
            dnUpdateC20 = mvarC20
            dnUpdateC10 = mvarC10
            dnUpdateC5 = mvarC5
            dnUpdateC2 = mvarC2
            dnUpdateC1 = mvarC1
            dnUpdateCoins = mvarCoins
            dnUpdateC250 = mvarC250
            dnUpdateCoin1 = mvarCoin1
            dnUpdateCoin2 = mvarCoin2
            dnUpdateCoin5 = mvarCoin5
            dnUpdateCoin10 = mvarCoin10
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillDenominationValues", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Posts the vault movement as a daily teller entry through MyDailyTrn and records the entry's
    ''' numbers on the vault row. The result is the vault row save, True when posting is switched
    ''' off, or False for options other than Debit and Credit.
    ''' </summary>
    Private Function UpdateDailyTransactions(ByVal UpdateMode As DataUpdateEnum, Optional ByVal pScrollid As Integer = 0) As Boolean
        Dim rsDailyTrn As DataTable
        Dim lblnRecordExists As Boolean
        Dim lintScrollId As Integer
        Dim lintBatchNumber As Integer
        Dim lintDailyAuto As Integer

        Try
            Dim objParams As bBankParameters
            'From System Parameters get option for updating operative and GL Accounts
            objParams = New bBankParameters
            ' Bank parameters are loaded fresh on every call.
            objParams.GetRecord()
            ' When TellerGLAcEntryReqd is anything but 1, no daily entry is posted and the method
            ' reports success.
            If objParams.TellerGLAcEntryReqd = 1 Then

                Select Case OptionId
                    Case VaultTrnOptionID.Debit, VaultTrnOptionID.Credit
                        'Updating Teller
                        If mvarOptionId = VaultTrnOptionID.Debit Then
                            MyDailyTrn.CrDr = TransactionNatureEnum.Credit
                        Else
                            MyDailyTrn.CrDr = TransactionNatureEnum.Debit
                        End If
                        MyDailyTrn.DenominationFlag = 1
                        MyDailyTrn.CashierAuto = AutoNo
                        ' logic added to constant check
                        If GetBankNature() <> 12 AndAlso GetBankNature() <> 19 AndAlso GetBankNature() <> 15 AndAlso GetBankNature() <> 14 Then
                            MyDailyTrn.Authorised = 1
                            MyDailyTrn.AuthorisationNode = EntryNode
                            MyDailyTrn.AuthorisationTime = DateTime.Now
                            MyDailyTrn.TrnProcessType = TransProcessEnum.BackOffice
                        Else
                            MyDailyTrn.TrnProcessType = TransProcessEnum.Teller
                        End If


                        MyDailyTrn.Supervisor = 0
                        ' The daily entry is inserted first, so its ScrollID, TrnAuto and
                        ' TDBatchNumber exist before they are copied onto the vault row below.
                        lblnRecordExists = MyDailyTrn.InsertUpdateRecord(DataUpdateEnum.Insert)
                        With rsDailyTrn
                            ' The vault row is reread by Auto, date and branch. Rows(0) throws if
                            ' that row is missing, and the error is rethrown through LANVOVEXError
                            ' below. The value returned is the result of this save, not of the
                            ' daily insert.
                            rsDailyTrn = objData.GetRecord(mvarAutoNo, mvarTrnDate, mvarBranchCode)
                            ' Stamping these onto the vault row is what lets GetRecordByScrollID
                            ' and GetRecordByDailyAuto find this vault transaction from the daily
                            ' entry later.
                            rsDailyTrn.Rows(0)("ScrollID") = MyDailyTrn.ScrollID
                            rsDailyTrn.Rows(0)("DailyAuto") = MyDailyTrn.TrnAuto
                            rsDailyTrn.Rows(0)("TDBatchNumber") = MyDailyTrn.TDBatchNumber
                            lintScrollId = rsDailyTrn.Rows(0)("ScrollID")
                            lintBatchNumber = MyDailyTrn.TDBatchNumber
                            lintDailyAuto = rsDailyTrn.Rows(0)("DailyAuto")
                            lblnRecordExists = objData.InsertUpdateRecord(rsDailyTrn)
                            ' The properties are set too, so the caller can read the new numbers
                            ' without reloading.
                            TDBatchNumber = lintBatchNumber
                            DailyAuto = lintDailyAuto
                            ScrollId = lintScrollId
                        End With

                End Select
            Else
                lblnRecordExists = True
            End If


            UpdateDailyTransactions = lblnRecordExists

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDailyTransactions", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the vault transaction, applies it to vault balances, and posts the daily entry. Each
    ''' step runs only when the previous one returned True. On insert with a positive ToVaultCode it
    ''' then calls itself once for the receiving vault.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum, Optional ByVal pScrollid As Integer = 0) As Boolean
        Dim FunctionReturnValue As Boolean
        Dim lngScrollID As Long
        ' This local hides the TDBatchNumber property inside this method. It only carries the
        ' daily batch number over to the mirrored record.
        Dim TDBatchNumber As Long
        Dim VltBal As bVaultBalances

        Try
            ' On every insert, or when no table is loaded yet, the table is rebuilt from a lookup
            ' for Auto 0.
            If rsMain Is Nothing OrElse UpdateMode = DataUpdateEnum.Insert Then
                'or if Init datatable
                rsMain = New DataTable
                'only if insert
                GetRecord(0, TrnDate, BranchCode)
                ' The lookup above ran with the caller's TrnDate, and its result replaces the new
                ' DataTable and supplies the columns for NewRow. If it did return a row,
                ' FillProperties has already overwritten the properties with it. The date is then
                ' replaced by the branch working date, so an inserted row carries the working
                ' date, not the caller's.
                Dim dtTrnDate As Object
                dtTrnDate = FetchWorkingDate(BranchCode)
                TrnDate = dtTrnDate
            End If
            ' Inserts are always saved in base-currency terms: CurrencyAmount equals Amount and
            ' the rate is 1.
            If UpdateMode = DataUpdateEnum.Insert Then
                'Other fields
                mvarCurrencyAmount = mvarAmount
                'Base Currency Rate
                mvarCurrencyRate = 1
                ' FillRs writes into Rows(0), which is this new row only when the lookup table
                ' came back empty.
                Dim dr As DataRow
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)

                ' Every insert is saved as authorised, whatever the caller set.
                Authorised = 1
            End If
            ' Copies the properties into the row and saves the whole table. A failed save skips
            ' balances, posting and the mirrored record.
            FillRs()
            FunctionReturnValue = objData.InsertUpdateRecord(rsMain)
            If FunctionReturnValue Then
                ' The counts are snapshotted before the reload, then FillProperties reads the
                ' saved row back into the properties.
                FillDenominationValues()
                FillProperties()
                ' Fix All the Details from the record
                If UpdateMode = DataUpdateEnum.Insert Then
                    'we are looking at updating just the vault balances with the amounts here 
                    'Balance must be updated when trn reaches the respective folder
                    If OptionId = VaultTrnOptionID.Debit OrElse OptionId = VaultTrnOptionID.Credit Then
                        ' UpdateBalance is 1 only for the four listed bank nature values.
                        Dim UpdateBalance As Integer
                        If GetBankNature() <> 12 AndAlso GetBankNature() <> 19 AndAlso GetBankNature() <> 15 AndAlso GetBankNature() <> 14 Then
                            UpdateBalance = 0
                        Else
                            UpdateBalance = 1
                        End If
                        ' Example: with bank nature 12, a Credit skips the balance update here and
                        ' a Debit applies it. With any other nature, both Debit and Credit apply
                        ' it at once.
                        If UpdateBalance = 1 And Not OptionId = VaultTrnOptionID.Debit Then
                            FunctionReturnValue = True
                        Else 'this is required for NCR and Cabinet
                            FunctionReturnValue = UpdateVaultBalances() 'to update the vault balances
                        End If
                    End If
                ElseIf UpdateMode = DataUpdateEnum.Update Then
                    ' Each Update applies the full current counts and Amount again, not the
                    ' difference from the earlier save.
                    FunctionReturnValue = UpdateVaultBalances() 'to update the vault balances
                End If

                If FunctionReturnValue Then
                    ' The daily entry is posted only after the balances succeed, and the
                    ' properties are then reloaded from rsMain.
                    FunctionReturnValue = UpdateDailyTransactions(UpdateMode, pScrollid)
                    FillProperties()
                    If Not MyDailyTrn Is Nothing Then
                        ' The daily entry's scroll id and batch are kept so the mirrored record's
                        ' daily entry can reuse them.
                        lngScrollID = MyDailyTrn.ScrollID
                        TDBatchNumber = MyDailyTrn.TDBatchNumber
                    End If
                End If


                'IF TO VAULT CODE IS NOT EMPTY I HAVE TO CREATE ANOTHER TRANSACTION

            End If

            ' Runs only after a successful insert that names a receiving vault, and writes the
            ' second leg of the transfer.
            If FunctionReturnValue AndAlso UpdateMode = DataUpdateEnum.Insert And mvarToVaultCode > 0 Then
                VltBal = New bVaultBalances
                VltBal.GetRecord((mvarToVaultCode))

                'if insertion is successfull,then create another trx
                'required fields are toVaultCode ,Acno,Betchno ,Scrollid,optionid, currencyCOde
                mvarVaultCode = mvarToVaultCode
                ' The second leg posts to the receiving vault's GL account and currency, taken
                ' from its balance record.
                mvarAcNo = VltBal.GLAcNo
                mvarCurrencyCode = VltBal.CurrencyCode
                ' Clearing ToVaultCode means the nested call cannot start a third record.
                mvarToVaultCode = 0
                ' Example: a Debit from vault 3 with ToVaultCode 7 becomes a Credit on vault 7.
                ' Amount and every count are carried over unchanged.
                If mvarOptionId = VaultTrnOptionID.Debit Then
                    mvarOptionId = VaultTrnOptionID.Credit
                Else
                    mvarOptionId = VaultTrnOptionID.Debit
                End If
                If MyDailyTrn Is Nothing Then MyDailyTrn = New bDailyTransactions

                'Initing the DailyTransaction Object and Filling the set of fields to enter
                'AcNo couldnt be validated because of base class as validation takes place by helping users.
                'So Accountnumber as GLAcNo is put here
                MyDailyTrn.ScrollID = CInt(lngScrollID)
                MyDailyTrn.TDBatchNumber = CInt(TDBatchNumber)
                MyDailyTrn.AcNo = VltBal.GLAcNo
                ' The nested call repeats the whole insert path for the receiving vault: a new
                ' table, the working date, a new row, balances and the daily entry. Its result
                ' becomes this method's result.
                FunctionReturnValue = InsertUpdateRecord(DataUpdateEnum.Insert, 0)

            End If

            'commit happens in service level base
            InsertUpdateRecord = FunctionReturnValue

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Loads the stored row by scroll id and date, snapshots its counts, and applies them to that
    ''' row's vault using the current blnReject. When no row matches, it returns False and balances
    ''' are untouched.
    ''' </summary>
    Public Function UpdateVaultbalanceAuthorised(ByVal pScrollid As Integer, ByVal TrnDate As Date) As Boolean
        Dim FunctionReturnValue As Boolean
        Try
            'pScrollid is added here because this method updates only the vault balance one by one.because here 
            'only right option id like received or vault can be identified.
            If GetRecordByScrollID(pScrollid, TrnDate) Then
                FillDenominationValues()
                FunctionReturnValue = UpdateVaultBalances()
            End If
            UpdateVaultbalanceAuthorised = FunctionReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
