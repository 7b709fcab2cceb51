' Loads, holds and saves one budget proposal row for a branch, budget and year, with current-year
' figures, next-year estimates and approval fields. GetRecord or GetRecordForBudget fetch a
' DataTable from dBudgetPraposal into rsMain, and FillProperties copies its first row into the
' properties. InsertUpdateRecord goes the other way: FillRs writes the properties into row 0 of
' that same table, which is then handed back to the data layer. The remaining functions pass their
' arguments to dBudgetPraposal and return its result without touching rsMain. Every method
' rethrows failures through LANVOVEXError with its own name and gModuleName.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSFunctions
Imports Solroza.Banking.CBS.CBSData
Public Class bBudgetPraposal
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError along with the method name, so wrapped exceptions show where they came
    ''' from.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBudgetPraposal"
    Dim mvarBudgetDetailId As Integer
    Dim mvarBranchCode As Integer
    Dim mvarBudgetID As Integer
    Dim mvarBudgetYear As Integer
    Dim mvarPrevYearBudget As Double
    Dim mvarCurrYearApprovedBudget As Double
    Dim mvarCurrYearUtilizedBudgetMonth As Short
    Dim mvarCurrYearUtilizedBudget As Double
    Dim mvarCurrYearRemainingMonths As Short
    Dim mvarCurrYearRemainingMonthsBudget As Double
    Dim mvarCurrYearActualBudget As Double
    Dim mvarIncreaseDecrease As Double
    Dim mvarIncreaseDecreaseReason As String
    Dim mvarNextYearEstimatedBudget As Double
    Dim mvarNextYearApprovedBudget As Double
    Dim mvarApprovalRemarks As String
    Dim mvarOpr As Short
    Dim mvarSpr As Short
    Dim mvarStatus As Short
    Dim mvarAuthorised As Short
    ''' <summary>
    ''' Typed as Object rather than Date so it can hold DBNull.Value, which FillProperties stores
    ''' when the column is null and FillRs writes back unchanged.
    ''' </summary>
    Dim mvarEntryDate As Object
    Dim mvarBudgetName As String
    Dim mvarPlusMinus As Integer
    ''' <summary>
    ''' Table shared between loading and saving; every mapping reads or writes only Rows(0), so
    ''' whichever row sits at index 0 is the one the properties describe.
    ''' </summary>
    Dim rsMain As DataTable
    Public Property ApprovalRemarks() As String
        Get
            ApprovalRemarks = mvarApprovalRemarks
        End Get
        Set(ByVal Value As String)
            mvarApprovalRemarks = Value
        End Set
    End Property
    Public Property NextYearApprovedBudget() As Double
        Get
            NextYearApprovedBudget = mvarNextYearApprovedBudget
        End Get
        Set(ByVal Value As Double)
            mvarNextYearApprovedBudget = Value
        End Set
    End Property
    Public Property NextYearEstimatedBudget() As Double
        Get
            NextYearEstimatedBudget = mvarNextYearEstimatedBudget
        End Get
        Set(ByVal Value As Double)
            mvarNextYearEstimatedBudget = Value
        End Set
    End Property
    Public Property IncreaseDecreaseReason() As String
        Get
            IncreaseDecreaseReason = mvarIncreaseDecreaseReason
        End Get
        Set(ByVal Value As String)
            mvarIncreaseDecreaseReason = Value
        End Set
    End Property

    Public Property IncreaseDecrease() As Double
        Get
            IncreaseDecrease = mvarIncreaseDecrease
        End Get
        Set(ByVal Value As Double)
            mvarIncreaseDecrease = Value
        End Set
    End Property

    Public Property CurrYearActualBudget() As Double
        Get
            CurrYearActualBudget = mvarCurrYearActualBudget
        End Get
        Set(ByVal Value As Double)
            mvarCurrYearActualBudget = Value
        End Set
    End Property

    Public Property CurrYearRemainingMonthsBudget() As Double
        Get
            CurrYearRemainingMonthsBudget = mvarCurrYearRemainingMonthsBudget
        End Get
        Set(ByVal Value As Double)
            mvarCurrYearRemainingMonthsBudget = Value
        End Set
    End Property
    Public Property CurrYearUtilizedBudget() As Double
        Get
            CurrYearUtilizedBudget = mvarCurrYearUtilizedBudget
        End Get
        Set(ByVal Value As Double)
            mvarCurrYearUtilizedBudget = Value
        End Set
    End Property
    Public Property CurrYearRemainingMonths() As Short
        Get
            CurrYearRemainingMonths = mvarCurrYearRemainingMonths
        End Get
        Set(ByVal Value As Short)
            mvarCurrYearRemainingMonths = Value
        End Set
    End Property
    Public Property CurrYearUtilizedBudgetMonth() As Short
        Get
            CurrYearUtilizedBudgetMonth = mvarCurrYearUtilizedBudgetMonth
        End Get
        Set(ByVal Value As Short)
            mvarCurrYearUtilizedBudgetMonth = Value
        End Set
    End Property

    Public Property CurrYearApprovedBudget() As Double
        Get
            CurrYearApprovedBudget = mvarCurrYearApprovedBudget
        End Get
        Set(ByVal Value As Double)
            mvarCurrYearApprovedBudget = Value
        End Set
    End Property

    Public Property PrevYearBudget() As Double
        Get
            PrevYearBudget = mvarPrevYearBudget
        End Get
        Set(ByVal Value As Double)
            mvarPrevYearBudget = Value
        End Set
    End Property


    Public Property BudgetDetailId() As Integer
        Get
            BudgetDetailId = mvarBudgetDetailId
        End Get
        Set(ByVal Value As Integer)
            mvarBudgetDetailId = Value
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

    Public Property BudgetId() As Integer
        Get
            BudgetId = mvarBudgetID
        End Get
        Set(ByVal Value As Integer)
            mvarBudgetID = Value
        End Set
    End Property

    Public Property BudgetYear() As Integer
        Get
            BudgetYear = mvarBudgetYear
        End Get
        Set(ByVal Value As Integer)
            mvarBudgetYear = Value
        End Set
    End Property
    Public Property PlusMinus() As Integer
        Get
            PlusMinus = mvarPlusMinus
        End Get
        Set(ByVal Value As Integer)
            mvarPlusMinus = Value
        End Set
    End Property
    Public Property BudgetName() As String
        Get
            BudgetName = mvarBudgetName
        End Get
        Set(ByVal Value As String)
            mvarBudgetName = Value
        End Set
    End Property
    Public Property Opr() As Short
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Short)
            mvarOpr = Value
        End Set
    End Property
    Public Property Spr() As Short
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal Value As Short)
            mvarSpr = Value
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
    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Needs rsMain to hold at least one row, which both loaders check before calling. Null columns
    ''' become 0 for numbers and "" for text, while EntryDate keeps DBNull.Value. Each Iif result is
    ''' an Object converted implicitly to the property type, so a stored value outside the range of
    ''' Short or Integer throws and is wrapped below.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' Iif evaluates both branches, so the column is read even when it is null; only
                ' the chosen result is assigned.
                BudgetDetailId = Iif(IsDbNull(.Rows(0)("BudgetDetailId")), 0, .Rows(0)("BudgetDetailId"))
                BranchCode = Iif(IsDbNull(.Rows(0)("Branchcode")), 0, .Rows(0)("Branchcode"))
                BudgetYear = Iif(IsDbNull(.Rows(0)("BudgetYear")), 0, .Rows(0)("BudgetYear"))
                BudgetId = Iif(IsDbNull(.Rows(0)("BudgetId")), 0, .Rows(0)("BudgetId"))
                PrevYearBudget = Iif(IsDbNull(.Rows(0)("PrevYearBudget")), 0, .Rows(0)("PrevYearBudget"))
                CurrYearApprovedBudget = Iif(IsDbNull(.Rows(0)("CurrYearApprovedBudget")), 0, .Rows(0)("CurrYearApprovedBudget"))
                CurrYearUtilizedBudgetMonth = Iif(IsDbNull(.Rows(0)("CurrYearUtilizedBudgetMonth")), 0, .Rows(0)("CurrYearUtilizedBudgetMonth"))

                CurrYearUtilizedBudget = Iif(IsDbNull(.Rows(0)("CurrYearUtilizedBudget")), 0, .Rows(0)("CurrYearUtilizedBudget"))
                CurrYearRemainingMonths = Iif(IsDbNull(.Rows(0)("CurrYearRemainingMonths")), 0, .Rows(0)("CurrYearRemainingMonths"))
                CurrYearRemainingMonthsBudget = Iif(IsDbNull(.Rows(0)("CurrYearRemainingMonthsBudget")), 0, .Rows(0)("CurrYearRemainingMonthsBudget"))
                CurrYearActualBudget = Iif(IsDbNull(.Rows(0)("CurrYearActualBudget")), 0, .Rows(0)("CurrYearActualBudget"))
                IncreaseDecrease = Iif(IsDbNull(.Rows(0)("IncreaseDecrease")), 0, .Rows(0)("IncreaseDecrease"))
                IncreaseDecreaseReason = Iif(IsDbNull(.Rows(0)("IncreaseDecreaseReason")), "", .Rows(0)("IncreaseDecreaseReason"))
                NextYearEstimatedBudget = Iif(IsDbNull(.Rows(0)("NextYearEstimatedBudget")), 0, .Rows(0)("NextYearEstimatedBudget"))
                NextYearApprovedBudget = Iif(IsDbNull(.Rows(0)("NextYearApprovedBudget")), 0, .Rows(0)("NextYearApprovedBudget"))
                ApprovalRemarks = Iif(IsDbNull(.Rows(0)("ApprovalRemarks")), "", .Rows(0)("ApprovalRemarks"))
                Opr = Iif(IsDbNull(.Rows(0)("Opr")), 0, .Rows(0)("Opr"))
                Spr = Iif(IsDbNull(.Rows(0)("Spr")), 0, .Rows(0)("Spr"))
                Status = Iif(IsDbNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                PlusMinus = Iif(IsDbNull(.Rows(0)("PlusMinus")), 0, .Rows(0)("PlusMinus"))
                Authorised = Iif(IsDbNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                ' Keeping DBNull here rather than Nothing means a loaded-then-saved record passes
                ' the null straight back through FillRs.
                EntryDate = Iif(IsDbNull(.Rows(0)("EntryDate")), DBNull.Value, .Rows(0)("EntryDate"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Mirror of FillProperties, and it likewise needs Rows(0) to exist with these column names.
    ''' Key and code columns treat 0 as unset and write DBNull, while amounts, PlusMinus and the two
    ''' text columns keep their value. For example, BranchCode 0 stores DBNull, but PrevYearBudget 0
    ''' stores 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' The Id columns read back through FillProperties as 0, so a DBNull written here
                ' round-trips to the same property value.
                .Rows(0)("BudgetDetailId") = Iif(BudgetDetailId = 0, DBNull.Value, BudgetDetailId)
                .Rows(0)("BranchCode") = Iif(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0)("BudgetYear") = Iif(BudgetYear = 0, DBNull.Value, BudgetYear)
                .Rows(0)("BudgetId") = Iif(BudgetId = 0, DBNull.Value, BudgetId)
                .Rows(0)("PrevYearBudget") = Iif(PrevYearBudget = 0, 0, PrevYearBudget)
                .Rows(0)("CurrYearApprovedBudget") = Iif(CurrYearApprovedBudget = 0, 0, CurrYearApprovedBudget)
                .Rows(0)("CurrYearUtilizedBudgetMonth") = Iif(CurrYearUtilizedBudgetMonth = 0, 0, CurrYearUtilizedBudgetMonth)

                .Rows(0)("CurrYearUtilizedBudget") = Iif(CurrYearUtilizedBudget = 0, 0, CurrYearUtilizedBudget)
                .Rows(0)("CurrYearRemainingMonths") = Iif(CurrYearRemainingMonths = 0, 0, CurrYearRemainingMonths)
                .Rows(0)("CurrYearRemainingMonthsBudget") = Iif(CurrYearRemainingMonthsBudget = 0, 0, CurrYearRemainingMonthsBudget)
                .Rows(0)("CurrYearActualBudget") = Iif(CurrYearActualBudget = 0, 0, CurrYearActualBudget)
                .Rows(0)("IncreaseDecrease") = Iif(IncreaseDecrease = 0, 0, IncreaseDecrease)
                .Rows(0)("NextYearEstimatedBudget") = Iif(NextYearEstimatedBudget = 0, 0, NextYearEstimatedBudget)

                .Rows(0)("NextYearApprovedBudget") = Iif(NextYearApprovedBudget = 0, 0, NextYearApprovedBudget)
                ' In VB a string left as Nothing compares equal to "", so an unset reason is
                ' stored as "" rather than as DBNull.
                .Rows(0)("IncreaseDecreaseReason") = Iif(IncreaseDecreaseReason = "", "", IncreaseDecreaseReason)
                .Rows(0)("ApprovalRemarks") = Iif(ApprovalRemarks = "", "", ApprovalRemarks)

                ' Opr, Spr, Status and Authorised follow the key columns: 0 is written as DBNull,
                ' not as the number.
                .Rows(0)("Opr") = Iif(Opr = 0, DBNull.Value, Opr)
                .Rows(0)("Spr") = Iif(Spr = 0, DBNull.Value, Spr)
                .Rows(0)("Status") = Iif(Status = 0, DBNull.Value, Status)
                .Rows(0)("PlusMinus") = Iif(PlusMinus = 0, 0, PlusMinus)
                .Rows(0)("Authorised") = Iif(Authorised = 0, DBNull.Value, Authorised)
                ' IsNothing is False for DBNull.Value, so a DBNull loaded by FillProperties is
                ' written here as itself; only a never-set EntryDate takes the first branch.
                .Rows(0)("EntryDate") = Iif(IsNothing(EntryDate) = True, DBNull.Value, EntryDate)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' The parameters shadow the properties of the same names, so the lookup uses the arguments and
    ''' the properties change only through FillProperties. Returns False when no row matches, and in
    ''' that case rsMain is still replaced by the empty table while the properties keep their
    ''' earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal BudgetYear As Integer, ByVal BranchCode As Integer, ByVal BudgetId As Integer) As Boolean
        Dim dbBudgetPraposal As dBudgetPraposal
        Try
            dbBudgetPraposal = New dBudgetPraposal
            ' The fourth argument is passed as "" in both loaders; its meaning lies in the data
            ' layer.
            rsMain = dbBudgetPraposal.GetRecord(BudgetYear, BranchCode, BudgetId, "")
            ' A nonzero row count converts to True, so any number of matching rows counts as
            ' found, and only the first is mapped.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            dbBudgetPraposal = Nothing

        End Try
    End Function
    ''' <summary>
    ''' Same flow as GetRecord, but the lookup has no branch, so the row mapped is whichever one the
    ''' data layer returns first for that year and budget.
    ''' </summary>
    Public Function GetRecordForBudget(ByVal BudgetYear As Integer, ByVal BudgetId As Integer) As Boolean
        Dim dbBudgetPraposal As dBudgetPraposal
        Try

            dbBudgetPraposal = New dBudgetPraposal

            rsMain = dbBudgetPraposal.GetRecordForBudget(BudgetYear, BudgetId, "")
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecordForBudget = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForBudget", gModuleName)
        Finally
            dbBudgetPraposal = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Update mode overwrites row 0 of the currently loaded table, so a loader should have returned
    ''' a row first. Insert mode instead places a fresh row in front of whatever the table holds.
    ''' UpdateMode is not changed here despite being ByRef. The result is whatever the data layer's
    ''' InsertUpdateRecord returns for the whole table.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dbBudgetPraposal As dBudgetPraposal
        Try
            dbBudgetPraposal = New dBudgetPraposal
            ' The empty DataTable created here has no columns, which FillRs needs. It is
            ' replaced with the table returned by the data layer, looked up by the current
            ' BudgetYear, BranchCode and BudgetId.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                rsMain = dbBudgetPraposal.GetRecord(BudgetYear, BranchCode, BudgetId, "")
            End If
            ' Any mode other than Insert skips this block and writes straight into the existing
            ' Rows(0).
            If UpdateMode = DataUpdateEnum.Insert Then
                Dim mrow As DataRow
                mrow = rsMain.NewRow
                ' Inserting at index 0 rather than appending matters because FillRs writes only
                ' Rows(0); with Add, the new row would stay blank and the previously loaded row
                ' would be overwritten instead.
                rsMain.Rows.InsertAt(mrow, 0)
            End If
            ' FillRs must run after the insert above so the property values land in the new row.
            FillRs()
            InsertUpdateRecord = dbBudgetPraposal.InsertUpdateRecord(rsMain)

            If InsertUpdateRecord Then
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dbBudgetPraposal = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Pass-through to the data layer; rsMain and the properties are left untouched.
    ''' </summary>
    Public Function GetListForBranch(ByVal BranchId As Integer) As DataTable
        Dim dbBudgetPraposal As dBudgetPraposal
        Try
            dbBudgetPraposal = New dBudgetPraposal
            GetListForBranch = dbBudgetPraposal.GetListForBranch(BranchId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dbBudgetPraposal = Nothing
        End Try
    End Function
    ''' <summary>
    ''' A new data-layer object is created for each call and no state is kept here, so any numbering
    ''' comes entirely from dBudgetPraposal.
    ''' </summary>
    Public Function GetNextAutoNo() As Integer
        Dim dbBudgetPraposal As dBudgetPraposal
        Try
            dbBudgetPraposal = New dBudgetPraposal
            GetNextAutoNo = dbBudgetPraposal.GetNextAutoNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dbBudgetPraposal = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pass-through keyed only by BudgetId; the table comes straight from the data layer and is not
    ''' stored in rsMain.
    ''' </summary>
    Public Function GetBranchListForBudget(ByVal BudgetId As Integer) As DataTable
        Dim dbBudgetPraposal As dBudgetPraposal
        Try
            dbBudgetPraposal = New dBudgetPraposal
            GetBranchListForBudget = dbBudgetPraposal.GetBranchListForBudget(BudgetId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dbBudgetPraposal = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Forwards every argument unchanged to GetBudgetViewData, including the defaults: 0 for branch
    ''' and budget group and "A" for AppropriationType. Those defaults are interpreted in the data
    ''' layer.
    ''' </summary>
    Public Function GetBudgetViewDate(ByVal mBudgetYear As Long, ByVal YearStartDate As Date, Optional ByVal mBranchCode As Long = 0, Optional ByVal mBudgetGroup As Long = 0, Optional ByVal AppropriationType As String = "A") As DataTable
        Dim dbBudgetPraposal As dBudgetPraposal

        Try
            dbBudgetPraposal = New dBudgetPraposal
            GetBudgetViewDate = dbBudgetPraposal.GetBudgetViewData(mBudgetYear, YearStartDate, mBranchCode, mBudgetGroup, AppropriationType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBudgetViewDate", gModuleName)
        Finally
            dbBudgetPraposal = Nothing
        End Try

    End Function
    ''' <summary>
    ''' The value is returned from inside Try, and the Finally block still clears the local
    ''' reference afterwards. A failure here is wrapped with "GetBudgetViewDate" as its method name.
    ''' </summary>
    Public Function GetBudgetYearlyData(ByVal mBudgetYear As Long, ByVal StartDate As Date, ByVal EndDate As Date, Optional ByVal mBranchcode As Long = 0, Optional ByVal mBudgetGroupId As Long = 0) As DataTable
        Dim dbBudgetPraposal As dBudgetPraposal
        Try
            dbBudgetPraposal = New dBudgetPraposal
            Return dbBudgetPraposal.GetBudgetYearlyDate(mBudgetYear, StartDate, EndDate, mBranchcode, mBudgetGroupId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBudgetViewDate", gModuleName)
        Finally
            dbBudgetPraposal = Nothing
        End Try
    End Function

End Class
