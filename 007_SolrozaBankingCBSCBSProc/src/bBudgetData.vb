' Holds one budget data entry keyed by account number, branch, financial year and month, with a
' percentage, an absolute amount, a formula string and a budget amount, and moves it to and from
' the dBudgetData data class. GetRecord loads the first matching row into the properties.
' InsertUpdateRecord writes the properties into row 0 of the shared rsMain table and saves it.
' GetList returns a branch's rows for a year directly from the data layer. The dr field is shared
' by these steps and holds the row last read or written.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bBudgetData
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBudgetData"

    Private mvarAcNo As Double
    Private mvarBranchCode As Integer
    Private mvarFinancialYear As Integer
    Private mvarMonthNo As Short
    Private mvarPercentage As Decimal
    Private mvarABSAmount As Decimal
    Private mvarFormula As String
    ''' <summary>
    ''' Stored as Double although the BudgetAmount property is Decimal, so each get and set converts
    ''' between the two types.
    ''' </summary>
    Private mvarBudgetAmount As Double

    Private rsMain As DataTable
    Private dr As DataRow

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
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

    Public Property FinancialYear() As Integer
        Get
            FinancialYear = mvarFinancialYear
        End Get
        Set(ByVal Value As Integer)
            mvarFinancialYear = Value
        End Set
    End Property

    Public Property MonthNo() As Short
        Get
            MonthNo = mvarMonthNo
        End Get
        Set(ByVal Value As Short)
            mvarMonthNo = Value
        End Set
    End Property

    Public Property Percentage() As Decimal
        Get
            Percentage = mvarPercentage
        End Get
        Set(ByVal Value As Decimal)
            mvarPercentage = Value
        End Set
    End Property

    Public Property ABSAmount() As Decimal
        Get
            ABSAmount = mvarABSAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarABSAmount = Value
        End Set
    End Property

    Public Property Formula() As String
        Get
            Formula = mvarFormula
        End Get
        Set(ByVal Value As String)
            mvarFormula = Value
        End Set
    End Property

    Public Property BudgetAmount() As Decimal
        Get
            BudgetAmount = CDec(mvarBudgetAmount)
        End Get
        Set(ByVal Value As Decimal)
            mvarBudgetAmount = CDbl(Value)
        End Set
    End Property

    ''' <summary>
    ''' Loads row 0 into the properties, turning DBNull into 0 for numbers and into an empty string
    ''' for Formula. It is reached only after GetRecord has seen at least one row.
    ''' </summary>
    Private Sub FillProperties()
        Try
            dr = rsMain.Rows(0)
            AcNo = CDbl(IIf(IsDBNull(dr("AcNo")), 0, dr("AcNo")))
            BranchCode = CInt(IIf(IsDBNull(dr("BranchCode")), 0, dr("BranchCode")))
            FinancialYear = CInt(IIf(IsDBNull(dr("FinancialYear")), 0, dr("FinancialYear")))
            MonthNo = CShort(IIf(IsDBNull(dr("MonthNo")), 0, dr("MonthNo")))
            Percentage = CDec(IIf(IsDBNull(dr("Percentage")), 0, dr("Percentage")))
            ABSAmount = CDec(IIf(IsDBNull(dr("ABSAmount")), 0, dr("ABSAmount")))
            Formula = CStr(IIf(IsDBNull(dr("Formula")), "", dr("Formula")))
            BudgetAmount = CDec(IIf(IsDBNull(dr("BudgetAmount")), 0, dr("BudgetAmount")))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Writes the properties into row 0. The four key columns are stored as they are, zero
    ''' included. A zero Percentage, ABSAmount or BudgetAmount and an empty or Nothing Formula are
    ''' stored as DBNull, so a NULL amount loads as 0 and is saved as NULL again.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr("AcNo") = AcNo
            dr("BranchCode") = BranchCode
            dr("FinancialYear") = FinancialYear
            dr("MonthNo") = MonthNo
            dr("Percentage") = IIf(Percentage = 0, DBNull.Value, Percentage)
            dr("ABSAmount") = IIf(ABSAmount = 0, DBNull.Value, ABSAmount)
            dr("Formula") = IIf(String.IsNullOrEmpty(Formula), DBNull.Value, Formula)
            dr("BudgetAmount") = IIf(BudgetAmount = 0, DBNull.Value, BudgetAmount)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True after loading the first row when the lookup finds one; otherwise it returns the
    ''' default False, with rsMain set to the empty result.
    ''' </summary>
    Public Function GetRecord(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pFinancialYear As Integer, ByVal pMonthNo As Short) As Boolean
        Try
            Dim mdBudgetData As New dBudgetData

            rsMain = mdBudgetData.GetRecord(pAcNo, pBranchCode, pFinancialYear, pMonthNo)
            If Not rsMain.Rows.Count = 0 Then
                FillProperties()
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' For an Insert, or when nothing has been fetched, it calls GetRecord with zero for every key
    ''' to get a table from the data layer, then appends a new row. FillRs fills row 0, which is
    ''' that new row only when the zero-key lookup came back empty. For an Update it overwrites row
    ''' 0 of the last fetch.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim mdBudgetData As New dBudgetData

            If rsMain Is Nothing OrElse UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0, 0, 0, 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()

            Return mdBudgetData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Passes branch and year to dBudgetData.GetList and returns its table unchanged, without
    ''' touching rsMain or the properties.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, ByVal pFinancialYear As Integer) As DataTable
        Try
            Dim mdBudgetData As New dBudgetData
            Return mdBudgetData.GetList(pBranchCode, pFinancialYear)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
End Class
