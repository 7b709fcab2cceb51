' Loads and saves a single settings row of per-area flags, frequencies and export dates through
' the data-layer class dMisFrequency. GetRecord fetches the table into rsMain and, when it holds a
' row, FillProperties copies the first row into the properties. InsertUpdateRecord runs the
' reverse path: FillRs copies the properties into the first row of rsMain, and then the data layer
' persists the table. rsMain and dr are shared by the four methods, so a table must be loaded
' before FillRs runs. Each of these methods rethrows any exception through LANVOVEXError with its
' own name and g_modName.
Imports System
Imports System.Data
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bMisFrequency

    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError on every rethrow to name this class as the source.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bMisFrequency"
    ''' <summary>
    ''' Table returned by the data layer; only its first row is read or written, and it stays
    ''' Nothing until GetRecord runs.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Working row shared by FillProperties, FillRs and the insert path; each of them reassigns it
    ''' before use, so no value is carried between calls.
    ''' </summary>
    Dim dr As DataRow
    ''' <summary>
    ''' Cleared at the start of each InsertUpdateRecord call.
    ''' </summary>
    Dim ErrorStr As String
    Dim mvarMisEnable As Short
    Public Property MisEnable() As Short
        Get
            MisEnable = mvarMisEnable
        End Get
        Set(ByVal Value As Short)
            mvarMisEnable = Value
        End Set
    End Property
    Dim mvarWeekOfDay As Short
    Public Property WeekOfDay() As Short
        Get
            WeekOfDay = mvarWeekOfDay
        End Get
        Set(ByVal Value As Short)
            mvarWeekOfDay = Value
        End Set
    End Property
    Dim mvarGLPL As Short
    Public Property GLPL() As Short
        Get
            GLPL = mvarGLPL
        End Get
        Set(ByVal Value As Short)
            mvarGLPL = Value
        End Set
    End Property
    Dim mvarGLPLFreq As Short
    Public Property GLPLFreq() As Short
        Get
            GLPLFreq = mvarGLPLFreq
        End Get
        Set(ByVal Value As Short)
            mvarGLPLFreq = Value
        End Set
    End Property
    ''' <summary>
    ''' Date fields are typed Object so they can carry DBNull.Value: FillProperties stores it for a
    ''' NULL column, and FillRs writes it back unchanged.
    ''' </summary>
    Dim mvarGLPLExportDate As Object
    Public Property GLPLExportDate() As Object
        Get
            GLPLExportDate = mvarGLPLExportDate
        End Get
        Set(ByVal Value As Object)
            mvarGLPLExportDate = Value
        End Set
    End Property
    Dim mvarSaving As Short
    Public Property Saving() As Short
        Get
            Saving = mvarSaving
        End Get
        Set(ByVal Value As Short)
            mvarSaving = Value
        End Set
    End Property
    Dim mvarSavingFreq As Short
    Public Property SavingFreq() As Short
        Get
            SavingFreq = mvarSavingFreq
        End Get
        Set(ByVal Value As Short)
            mvarSavingFreq = Value
        End Set
    End Property
    Dim mvarSavingExportDate As Object
    Public Property SavingExportDate() As Object
        Get
            SavingExportDate = mvarSavingExportDate
        End Get
        Set(ByVal Value As Object)
            mvarSavingExportDate = Value
        End Set
    End Property
    Dim mvarCurrents As Short
    Public Property Currents() As Short
        Get
            Currents = mvarCurrents
        End Get
        Set(ByVal Value As Short)
            mvarCurrents = Value
        End Set
    End Property
    Dim mvarCurrentFreq As Short
    Public Property CurrentFreq() As Short
        Get
            CurrentFreq = mvarCurrentFreq
        End Get
        Set(ByVal Value As Short)
            mvarCurrentFreq = Value
        End Set
    End Property
    Dim mvarCurrentExportDate As Object
    Public Property CurrentExportDate() As Object
        Get
            CurrentExportDate = mvarCurrentExportDate
        End Get
        Set(ByVal Value As Object)
            mvarCurrentExportDate = Value
        End Set
    End Property
    Dim mvarAdvances As Short
    Public Property Advances() As Short
        Get
            Advances = mvarAdvances
        End Get
        Set(ByVal Value As Short)
            mvarAdvances = Value
        End Set
    End Property
    Dim mvarAdvancesFreq As Short
    Public Property AdvancesFreq() As Short
        Get
            AdvancesFreq = mvarAdvancesFreq
        End Get
        Set(ByVal Value As Short)
            mvarAdvancesFreq = Value
        End Set
    End Property
    Dim mvarAdvancesExportDate As Object
    Public Property AdvancesExportDate() As Object
        Get
            AdvancesExportDate = mvarAdvancesExportDate
        End Get
        Set(ByVal Value As Object)
            mvarAdvancesExportDate = Value
        End Set
    End Property
    Dim mvarLoan As Short
    Public Property Loan() As Short
        Get
            Loan = mvarLoan
        End Get
        Set(ByVal Value As Short)
            mvarLoan = Value
        End Set
    End Property
    Dim mvarLoanFreq As Short
    Public Property LoanFreq() As Short
        Get
            LoanFreq = mvarLoanFreq
        End Get
        Set(ByVal Value As Short)
            mvarLoanFreq = Value
        End Set
    End Property
    Dim mvarLoanExportDate As Object
    Public Property LoanExportDate() As Object
        Get
            LoanExportDate = mvarLoanExportDate
        End Get
        Set(ByVal Value As Object)
            mvarLoanExportDate = Value
        End Set
    End Property
    Dim mvarDeposit As Short
    Public Property Deposit() As Short
        Get
            Deposit = mvarDeposit
        End Get
        Set(ByVal Value As Short)
            mvarDeposit = Value
        End Set
    End Property
    Dim mvarDepositFreq As Short
    Public Property DepositFreq() As Short
        Get
            DepositFreq = mvarDepositFreq
        End Get
        Set(ByVal Value As Short)
            mvarDepositFreq = Value
        End Set
    End Property
    Dim mvarDepositExportDate As Object
    Public Property DepositExportDate() As Object
        Get
            DepositExportDate = mvarDepositExportDate
        End Get
        Set(ByVal Value As Object)
            mvarDepositExportDate = Value
        End Set
    End Property
    ''' <summary>
    ''' The backing field is Integer while the property is Short; the setter is the class's only
    ''' assignment to it and takes a Short, so the CShort in the getter stays in range.
    ''' </summary>
    Dim mvarTransactions As Integer
    Public Property Transactions() As Short
        Get
            Transactions = CShort(mvarTransactions)
        End Get
        Set(ByVal Value As Short)
            mvarTransactions = Value
        End Set
    End Property
    ''' <summary>
    ''' Same Integer-behind-Short arrangement as mvarTransactions, with the setter as the only
    ''' writer.
    ''' </summary>
    Dim mvarTransactionsFreq As Integer
    Public Property TransactionsFreq() As Short
        Get
            TransactionsFreq = CShort(mvarTransactionsFreq)
        End Get
        Set(ByVal Value As Short)
            mvarTransactionsFreq = Value
        End Set
    End Property
    Dim mvarTransactionsExportDate As Object
    Public Property TransactionsExportDate() As Object
        Get
            TransactionsExportDate = mvarTransactionsExportDate
        End Get
        Set(ByVal Value As Object)
            mvarTransactionsExportDate = Value
        End Set
    End Property
    Dim mvarOpr As Integer
    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOpr = Value
        End Set
    End Property
    Dim mvarEntryTime As Object
    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property
    Dim mvarEntryNode As Integer
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies the first row of rsMain into the properties; it expects at least one row, since
    ''' Rows(0) on an empty table throws and the error is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()

        Try
            dr = rsMain.Rows(0)
            ' A NULL numeric column loads as 0, so a later save stores 0 rather than NULL.
            ' CShort throws OverflowException for a stored value outside -32768..32767, and
            ' LANVOVEXError rethrows it.
            MisEnable = CShort(IIf(IsDBNull(dr("MisEnable")), 0, dr("MisEnable")))
            WeekOfDay = CShort(IIf(IsDBNull(dr("WeekOfDay")), 0, dr("WeekOfDay")))
            GLPL = CShort(IIf(IsDBNull(dr("GLPL")), 0, dr("GLPL")))
            GLPLFreq = CShort(IIf(IsDBNull(dr("GLPLFreq")), 0, dr("GLPLFreq")))
            ' IIf yields the column value in both branches, so a NULL date is held as DBNull.Value
            ' rather than Nothing.
            GLPLExportDate = IIf(IsDBNull(dr("GLPLExportDate")), DBNull.Value, dr("GLPLExportDate"))
            Saving = CShort(IIf(IsDBNull(dr("Saving")), 0, dr("Saving")))
            SavingFreq = CShort(IIf(IsDBNull(dr("SavingFreq")), 0, dr("SavingFreq")))
            SavingExportDate = IIf(IsDBNull(dr("SavingExportDate")), DBNull.Value, dr("SavingExportDate"))
            Currents = CShort(IIf(IsDBNull(dr("Currents")), 0, dr("Currents")))
            CurrentFreq = CShort(IIf(IsDBNull(dr("CurrentFreq")), 0, dr("CurrentFreq")))
            CurrentExportDate = IIf(IsDBNull(dr("CurrentExportDate")), DBNull.Value, dr("CurrentExportDate"))
            Advances = CShort(IIf(IsDBNull(dr("Advances")), 0, dr("Advances")))
            AdvancesFreq = CShort(IIf(IsDBNull(dr("AdvancesFreq")), 0, dr("AdvancesFreq")))
            AdvancesExportDate = IIf(IsDBNull(dr("AdvancesExportDate")), DBNull.Value, dr("AdvancesExportDate"))
            Loan = CShort(IIf(IsDBNull(dr("Loan")), 0, dr("Loan")))
            LoanFreq = CShort(IIf(IsDBNull(dr("LoanFreq")), 0, dr("LoanFreq")))
            LoanExportDate = IIf(IsDBNull(dr("LoanExportDate")), DBNull.Value, dr("LoanExportDate"))
            Deposit = CShort(IIf(IsDBNull(dr("Deposit")), 0, dr("Deposit")))
            DepositFreq = CShort(IIf(IsDBNull(dr("DepositFreq")), 0, dr("DepositFreq")))
            DepositExportDate = IIf(IsDBNull(dr("DepositExportDate")), DBNull.Value, dr("DepositExportDate"))
            ' Transactions and TransactionsFreq go through CShort like the other flags, so a
            ' stored value above 32767 overflows here even though their backing fields are
            ' Integer.
            Transactions = CShort(IIf(IsDBNull(dr("Transactions")), 0, dr("Transactions")))
            TransactionsFreq = CShort(IIf(IsDBNull(dr("TransactionsFreq")), 0, dr("TransactionsFreq")))
            TransactionsExportDate = IIf(IsDBNull(dr("TransactionsExportDate")), DBNull.Value, dr("TransactionsExportDate"))
            ' Opr and EntryNode use CInt because their properties are Integer, so stored values up
            ' to 2147483647 load without overflow.
            Opr = CInt(IIf(IsDBNull(dr("Opr")), 0, dr("Opr")))
            EntryNode = CInt(IIf(IsDBNull(dr("EntryNode")), 0, dr("EntryNode")))
            EntryTime = IIf(IsDBNull(dr("EntryTime")), DBNull.Value, dr("EntryTime"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try

    End Sub
    ''' <summary>
    ''' Writes the properties into the first row of rsMain, the reverse of FillProperties, without
    ''' saving anything; the caller must have loaded a table with at least one row.
    ''' </summary>
    Private Sub FillRs()

        Try
            dr = rsMain.Rows(0)
            ' Comparing a Short with Nothing compares it with 0, so each numeric IIf stores the
            ' value as it is: MisEnable 0 stores 0 and 3 stores 3, and NULL is never written to
            ' these columns.
            dr("MisEnable") = IIf(MisEnable = Nothing, 0, MisEnable)
            dr("WeekOfDay") = IIf(WeekOfDay = Nothing, 0, WeekOfDay)
            dr("GLPL") = IIf(GLPL = Nothing, 0, GLPL)
            dr("GLPLFreq") = IIf(GLPLFreq = Nothing, 0, GLPLFreq)
            ' IsNothing is true only for a date never set or set to Nothing, which is written as
            ' DBNull.Value; a DBNull.Value loaded by FillProperties is not Nothing and is written
            ' through as is.
            dr("GLPLExportDate") = IIf(IsNothing(GLPLExportDate), DBNull.Value, GLPLExportDate)
            dr("Saving") = IIf(Saving = Nothing, 0, Saving)
            dr("SavingFreq") = IIf(SavingFreq = Nothing, 0, SavingFreq)
            dr("SavingExportDate") = IIf(IsNothing(SavingExportDate), DBNull.Value, SavingExportDate)
            dr("Currents") = IIf(Currents = Nothing, 0, Currents)
            dr("CurrentFreq") = IIf(CurrentFreq = Nothing, 0, CurrentFreq)
            dr("CurrentExportDate") = IIf(IsNothing(CurrentExportDate), DBNull.Value, CurrentExportDate)
            dr("Advances") = IIf(Advances = Nothing, 0, Advances)
            dr("AdvancesFreq") = IIf(AdvancesFreq = Nothing, 0, AdvancesFreq)
            dr("AdvancesExportDate") = IIf(IsNothing(AdvancesExportDate), DBNull.Value, AdvancesExportDate)
            dr("Loan") = IIf(Loan = Nothing, 0, Loan)
            dr("LoanFreq") = IIf(LoanFreq = Nothing, 0, LoanFreq)
            dr("LoanExportDate") = IIf(IsNothing(LoanExportDate), DBNull.Value, LoanExportDate)
            dr("Deposit") = IIf(Deposit = Nothing, 0, Deposit)
            dr("DepositFreq") = IIf(DepositFreq = Nothing, 0, DepositFreq)
            dr("DepositExportDate") = IIf(IsNothing(DepositExportDate), DBNull.Value, DepositExportDate)
            dr("Transactions") = IIf(Transactions = Nothing, 0, Transactions)
            dr("TransactionsFreq") = IIf(TransactionsFreq = Nothing, 0, TransactionsFreq)
            dr("TransactionsExportDate") = IIf(IsNothing(TransactionsExportDate), DBNull.Value, TransactionsExportDate)
            dr("Opr") = IIf(Opr = Nothing, 0, Opr)
            dr("EntryNode") = IIf(EntryNode = Nothing, 0, EntryNode)
            dr("EntryTime") = IIf(IsNothing(EntryTime), DBNull.Value, EntryTime)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub
    ''' <summary>
    ''' Loads the table from dMisFrequency and fills the properties from its first row. Returns True
    ''' when a row was found; otherwise it returns False, leaves the properties as they were and
    ''' keeps the empty table in rsMain.
    ''' </summary>
    Public Function GetRecord() As Boolean

        Dim MyData As dMisFrequency

        Try
            MyData = New dMisFrequency
            rsMain = MyData.GetRecord("")
            If rsMain.Rows.Count() <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            MyData = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Copies the properties into rsMain and passes the table to dMisFrequency.InsertUpdateRecord,
    ''' returning its result; on success the properties are refreshed from the first row.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Dim MyData As dMisFrequency
        Dim bRes As Boolean

        Try
            ErrorStr = ""
            MyData = New dMisFrequency
            ' FillRs needs a loaded table, so the first call on a fresh instance fetches one; in
            ' update mode that table must already contain a row.
            If rsMain Is Nothing Then GetRecord()
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Insert mode reloads the table before appending a blank row; when the reloaded
                ' table is empty, that row becomes Rows(0), the row FillRs writes.
                GetRecord()
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If
            ' Runs after any row is appended, so that Rows(0) exists when it is written.
            FillRs()
            bRes = MyData.InsertUpdateRecord(rsMain)
            If bRes Then
                ' Re-reading after a successful save brings the properties in line with the row;
                ' for example, a date set to Nothing was written as DBNull.Value and so reads back
                ' as DBNull.Value.
                FillProperties()
            End If
            Return bRes
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            MyData = Nothing
        End Try

    End Function
End Class
