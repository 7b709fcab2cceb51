''' <summary>
''' Holds one outward-return record as properties and moves it between those properties and the
''' first row of a DataTable from CBSData.dOutwardReturn. GetRecord has the data layer fetch the
''' table into rsMain and, when it has rows, copies row 0 into the properties through
''' FillProperties. InsertUpdateRecord reuses that table, or gets a fresh one and appends an empty
''' row for an insert. It then copies the properties back into row 0 through FillRs and hands the
''' whole table to the data layer. rsMain and dr carry state between these calls, so an update
''' relies on an earlier GetRecord on the same instance.
''' </summary>
Public Class bOutwardReturn
    Inherits BusinessCommon
#Const ImplementOutwardReturn = True

#If ImplementOutwardReturn Then
    ''' <summary>
    ''' Module name passed with the procedure name to LANVOVEXError in every catch block, so wrapped
    ''' exceptions say where they came from.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bOutwardReturn"

    Private mvarAuto As Integer         'local copy
    Private mvarBranchCode As Integer         'local copy
    ''' <summary>
    ''' Object rather than Date so it can hold DBNull.Value read from the table and write it back
    ''' unchanged; ChequeDate and ClgDate follow the same rule.
    ''' </summary>
    Private mvarTrnDate As Object 'local copy
    Private mvarAcno As Double         'local copy
    Private mvarChequeDate As Object 'local copy
    Private mvarChequeNo As Integer         'local copy
    Private mvarBankCode As Integer         'local copy
    Private mvarClgBranchCode As Integer 'local copy
    Private mvarAmount As Decimal 'local copy
    Private mvarReason1 As Integer 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarClgDate As Object 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarReturnPattern As String 'local copy
    Private mvarReturnSubPattern As String 'local copy
    Private mvarReturnCharges As Decimal 'local copy
    Private mvarVoucherNumber As Integer
    Private mvarParticulars As String
    Private mvarCurrencyCode As String
    Private mvarCurrencyRate As Decimal
    Private mvarCurrencyAmount As Decimal
    Private mvarPostagePattern As String
    Private mvarPostageSubPattern As String
    Private mvarReturnPostage As Decimal
    ''' <summary>
    ''' Table last returned by the data layer; every read and write uses only Rows(0), and it stays
    ''' set between calls so InsertUpdateRecord can save the loaded row.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row being written by FillRs; InsertUpdateRecord also points it at the newly added row before
    ''' FillRs resets it to Rows(0).
    ''' </summary>
    Private dr As DataRow
#End If


#If ImplementOutwardReturn Then
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(value As Integer)
            mvarAuto = value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(value As Integer)
            mvarBranchCode = value
        End Set
    End Property
    ''' <summary>
    ''' Returns whatever was stored, including DBNull.Value when the column was NULL, so callers
    ''' must check before treating it as a date.
    ''' </summary>
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(value As Object)
            mvarTrnDate = value
        End Set
    End Property
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(value As Double)
            mvarAcno = value
        End Set
    End Property
    Public Property ChequeDate() As Object
        Get
            ChequeDate = mvarChequeDate
        End Get
        Set(value As Object)
            mvarChequeDate = value
        End Set
    End Property
    Public Property ChequeNo() As Integer
        Get
            ChequeNo = mvarChequeNo
        End Get
        Set(value As Integer)
            mvarChequeNo = value
        End Set
    End Property
    Public Property BankCode() As Integer
        Get
            BankCode = mvarBankCode
        End Get
        Set(value As Integer)
            mvarBankCode = value
        End Set
    End Property
    Public Property ClgBranchCode() As Integer
        Get
            ClgBranchCode = mvarClgBranchCode
        End Get
        Set(value As Integer)
            mvarClgBranchCode = value
        End Set
    End Property
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(value As Decimal)
            mvarAmount = value
        End Set
    End Property
    Public Property Reason1() As Integer
        Get
            Reason1 = mvarReason1
        End Get
        Set(value As Integer)
            mvarReason1 = value
        End Set
    End Property
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(value As Integer)
            mvarOperator = value
        End Set
    End Property
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(value As Integer)
            mvarSupervisor = value
        End Set
    End Property
    Public Property ClgDate() As Object
        Get
            ClgDate = mvarClgDate
        End Get
        Set(value As Object)
            mvarClgDate = value
        End Set
    End Property
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(value As Short)
            mvarStatus = value
        End Set
    End Property
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(value As Short)
            mvarAuthorised = value
        End Set
    End Property
    Public Property ReturnPattern() As String
        Get
            ReturnPattern = mvarReturnPattern
        End Get
        Set(value As String)
            mvarReturnPattern = value
        End Set
    End Property
    Public Property ReturnSubPattern() As String
        Get
            ReturnSubPattern = mvarReturnSubPattern
        End Get
        Set(value As String)
            mvarReturnSubPattern = value
        End Set
    End Property
    Public Property ReturnCharges() As Decimal
        Get
            ReturnCharges = mvarReturnCharges
        End Get
        Set(value As Decimal)
            mvarReturnCharges = value
        End Set
    End Property
    Public Property VoucherNumber() As Integer
        Get
            VoucherNumber = mvarVoucherNumber
        End Get
        Set(value As Integer)
            mvarVoucherNumber = value
        End Set
    End Property
    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(value As String)
            mvarParticulars = value
        End Set
    End Property
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(value As String)
            mvarCurrencyCode = value
        End Set
    End Property
    Public Property CurrencyRate() As Decimal
        Get
            CurrencyRate = mvarCurrencyRate
        End Get
        Set(value As Decimal)
            mvarCurrencyRate = value
        End Set
    End Property
    Public Property CurrencyAmount() As Decimal
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(value As Decimal)
            mvarCurrencyAmount = value
        End Set
    End Property
    Public Property PostagePattern() As String
        Get
            PostagePattern = mvarPostagePattern
        End Get
        Set(value As String)
            mvarPostagePattern = value
        End Set
    End Property
    Public Property PostageSubPattern() As String
        Get
            PostageSubPattern = mvarPostageSubPattern
        End Get
        Set(value As String)
            mvarPostageSubPattern = value
        End Set
    End Property
    Public Property ReturnPostage() As Decimal
        Get
            ReturnPostage = mvarReturnPostage
        End Get
        Set(value As Decimal)
            mvarReturnPostage = value
        End Set
    End Property


    Private Sub FillProperties()
        Const NAME_OF_PROCUDURE As String = "FillProperties"
        Try
            ' Each column is mapped the same way: DBNull becomes 0 for numbers, "" for strings or
            ' DBNull.Value for dates, and any other value is converted to the property type.
            ' Throws if rsMain has no rows, so it is only called after a row count check.
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            ' A NULL date stays DBNull.Value instead of becoming Nothing, so FillRs, which only
            ' tests IsNothing, writes DBNull.Value straight back.
            TrnDate = IIf(IsDBNull(rsMain.Rows(0).Item("TrnDate")), DBNull.Value, rsMain.Rows(0).Item("TrnDate"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            ChequeDate = IIf(IsDBNull(rsMain.Rows(0).Item("ChequeDate")), DBNull.Value, rsMain.Rows(0).Item("ChequeDate"))
            ChequeNo = IIf(IsDBNull(rsMain.Rows(0).Item("ChequeNo")), 0, rsMain.Rows(0).Item("ChequeNo"))
            BankCode = IIf(IsDBNull(rsMain.Rows(0).Item("BankCode")), 0, rsMain.Rows(0).Item("BankCode"))
            ' Copied without a DBNull check, so a NULL ClearingDate arrives as DBNull.Value and
            ' round-trips through FillRs like TrnDate.
            ClgDate = rsMain.Rows(0).Item("ClearingDate")
            ClgBranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("ClgBranchCode")), 0, rsMain.Rows(0).Item("ClgBranchCode"))
            Amount = IIf(IsDBNull(rsMain.Rows(0).Item("Amount")), 0, rsMain.Rows(0).Item("Amount"))
            Reason1 = IIf(IsDBNull(rsMain.Rows(0).Item("Reason1")), 0, rsMain.Rows(0).Item("Reason1"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
            ReturnPattern = IIf(IsDBNull(rsMain.Rows(0).Item("ReturnPattern")), "", rsMain.Rows(0).Item("ReturnPattern"))
            ReturnSubPattern = IIf(IsDBNull(rsMain.Rows(0).Item("ReturnSubPattern")), "", rsMain.Rows(0).Item("ReturnSubPattern"))
            ReturnCharges = IIf(IsDBNull(rsMain.Rows(0).Item("ReturnCharges")), 0, rsMain.Rows(0).Item("ReturnCharges"))
            ' These four assign the backing fields directly; the setters do nothing else, so the
            ' result is the same as going through the properties.
            mvarVoucherNumber = IIf(IsDBNull(rsMain.Rows(0).Item("VoucherNumber")), 0, rsMain.Rows(0).Item("VoucherNumber"))
            mvarParticulars = IIf(IsDBNull(rsMain.Rows(0).Item("Particulars")), "", rsMain.Rows(0).Item("Particulars"))
            mvarCurrencyCode = IIf(IsDBNull(rsMain.Rows(0).Item("CurrencyCode")), "", rsMain.Rows(0).Item("CurrencyCode"))
            mvarCurrencyRate = IIf(IsDBNull(rsMain.Rows(0).Item("CurrencyRate")), 0, rsMain.Rows(0).Item("CurrencyRate"))
            mvarCurrencyAmount = IIf(IsDBNull(rsMain.Rows(0).Item("CurrencyAmount")), 0, rsMain.Rows(0).Item("CurrencyAmount"))
            PostagePattern = IIf(IsDBNull(rsMain.Rows(0).Item("PostagePattern")), "", rsMain.Rows(0).Item("PostagePattern"))
            PostageSubPattern = IIf(IsDBNull(rsMain.Rows(0).Item("PostageSubPattern")), "", rsMain.Rows(0).Item("PostageSubPattern"))
            ReturnPostage = IIf(IsDBNull(rsMain.Rows(0).Item("ReturnPostage")), 0, rsMain.Rows(0).Item("ReturnPostage"))


        Catch ex As Exception
            ' Any failure, including a missing column or a value that will not convert, is
            ' rethrown wrapped with this procedure and module name.
            Throw LANVOVEXError(ex, NAME_OF_PROCUDURE, g_modName)
        Finally
        End Try
    End Sub
    Private Sub FillRs()
        Const NAME_OF_PROCEDURE As String = "FillRs"
        Try

            ' Always writes into row 0. For an insert that row is the one just added only when the
            ' lookup in InsertUpdateRecord returned an empty table.
            dr = rsMain.Rows(0)
            ' 0 and "" map back to NULL for most columns, mirroring FillProperties: a NULL Acno
            ' reads as 0 and is saved as NULL again, while Acno 1025 is saved as 1025. A genuine 0
            ' therefore cannot be stored in these columns.
            dr.Item("Auto") = IIf(Auto_Renamed = 0, DBNull.Value, Auto_Renamed)
            dr.Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            ' Date fields are only nulled when Nothing; a value of DBNull.Value passes through as
            ' is, so both an unset field and a loaded NULL end up NULL.
            dr.Item("TrnDate") = IIf(IsNothing(TrnDate), DBNull.Value, TrnDate)
            dr.Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr.Item("ChequeDate") = IIf(IsNothing(ChequeDate), DBNull.Value, ChequeDate)
            dr.Item("ChequeNo") = IIf(ChequeNo = 0, DBNull.Value, ChequeNo)
            dr.Item("BankCode") = IIf(BankCode = 0, DBNull.Value, BankCode)
            dr.Item("ClearingDate") = IIf(IsNothing(ClgDate), DBNull.Value, ClgDate)
            ' Unlike most numeric columns, this one and Authorised, Status, ReturnCharges,
            ' VoucherNumber, CurrencyRate, CurrencyAmount and ReturnPostage are written raw, so 0
            ' is stored as 0. A NULL read in as 0 comes back as 0, not NULL.
            dr.Item("ClgBranchCode") = ClgBranchCode
            dr.Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
            dr.Item("Reason1") = IIf(Reason1 = 0, DBNull.Value, Reason1)
            dr.Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr.Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr.Item("Authorised") = Authorised
            dr.Item("Status") = Status
            dr.Item("ReturnPattern") = IIf(ReturnPattern = "", DBNull.Value, ReturnPattern)
            dr.Item("ReturnSubPattern") = IIf(ReturnSubPattern = "", DBNull.Value, ReturnSubPattern)
            dr.Item("ReturnCharges") = ReturnCharges
            dr.Item("VoucherNumber") = mvarVoucherNumber
            dr.Item("Particulars") = IIf(mvarParticulars = "", DBNull.Value, mvarParticulars)
            dr.Item("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
            dr.Item("CurrencyRate") = mvarCurrencyRate
            dr.Item("CurrencyAmount") = mvarCurrencyAmount
            dr.Item("PostagePattern") = IIf(PostagePattern = "", DBNull.Value, PostagePattern)
            dr.Item("PostageSubPattern") = IIf(PostageSubPattern = "", DBNull.Value, PostageSubPattern)
            dr.Item("ReturnPostage") = ReturnPostage

        Catch ex As Exception
            Throw LANVOVEXError(ex, NAME_OF_PROCEDURE, g_modName)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Returns True and fills the properties when the data layer finds a row for the Auto, date and
    ''' branch keys. Returns False otherwise and leaves the properties as they were. rsMain is
    ''' replaced either way.
    ''' </summary>
    Public Function GetRecord(lgAuto As Integer, vrTrnDate As Object, lgBranchCode As Integer) As Boolean
        Const NAME_OF_PROCEDURE As String = "GetRecord"
        Dim dreOutwardReturn As CBSData.dOutwardReturn
        Try

            dreOutwardReturn = New CBSData.dOutwardReturn
            ' The last argument is passed as Nothing; the returned table becomes the shared rsMain
            ' that InsertUpdateRecord later saves.
            rsMain = dreOutwardReturn.GetRecord(lgAuto, vrTrnDate, lgBranchCode, Nothing)
            GetRecord = False
            ' An empty table is not an error: the function falls through to return False.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, NAME_OF_PROCEDURE, g_modName)
        Finally
            ' Only the local data-layer object is released; rsMain is kept for later saves.
            dreOutwardReturn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current property values through the data layer and returns whatever its
    ''' InsertUpdateRecord returns. UpdateMode is passed ByRef but never changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Const NAME_OF_PROCUDURE As String = "InsertUpdateRecord"
        Dim dreOutwardReturn As CBSData.dOutwardReturn
        Try
            dreOutwardReturn = New CBSData.dOutwardReturn
            ' Takes the insert path when nothing was loaded yet, even if an update was asked for.
            ' Both operands of Or are evaluated, which is harmless here since neither can fail.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Looks up Auto 0 for the current date and branch to obtain a table with the right
                ' columns. If that lookup returns a row, FillProperties overwrites the properties
                ' with it before FillRs runs.
                Call GetRecord(0, TrnDate, BranchCode)
                ' NewRow takes the columns from rsMain, so the table from the lookup must exist
                ' even when it has no rows.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' Copies properties into row 0 after any new row is added, so the added row holds the
            ' values when it is the only row.
            Call FillRs()
            ' The whole table goes to the data layer, which decides between insert and update.
            InsertUpdateRecord = dreOutwardReturn.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            ' Failures from the lookup, the row mapping or the save are all wrapped with this
            ' procedure's name before being rethrown.
            Throw LANVOVEXError(ex, NAME_OF_PROCUDURE, g_modName)
        Finally
            dreOutwardReturn = Nothing
        End Try
    End Function
#End If
End Class
