' Loads one budget row, keyed by account number, branch and financial year, through
' CBSData.dBudget, and writes edited properties back for saving; GetList returns a branch's
' budgets for one year. GetRecord fills rsMain. InsertUpdateRecord either reuses that row for an
' update or adds a new row for an insert, and FillRs then copies the properties into row 0 before
' the table goes to the data layer. No change history is written here.
Option Strict Off
Option Explicit On

Public Class bBudget
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBudget"
    Private mvarAcNo As Double
    Private mvarBranchCode As Integer
    Private mvarFinancialYear As Integer
    Private mvarFreq As Short
    Private mvarBalance As Decimal
    Private mvarParticulars As String
    Private mvarStatus As Integer
    Private mvarEntryOpr As Integer
    Private mvarEntryTime As Date
    Private rsMain As DataTable
    ''' <summary>
    ''' Shared by FillProperties, FillRs and InsertUpdateRecord; each of them reassigns it before
    ''' use.
    ''' </summary>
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

    Public Property Freq() As Short
        Get
            Freq = mvarFreq
        End Get
        Set(ByVal Value As Short)
            mvarFreq = Value
        End Set
    End Property

    Public Property Balance() As Decimal
        Get
            Balance = mvarBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarBalance = Value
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

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property

    Public Property EntryOpr() As Integer
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal Value As Integer)
            mvarEntryOpr = Value
        End Set
    End Property

    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Date)
            mvarEntryTime = Value
        End Set
    End Property

    ''' <summary>
    ''' A DBNull column becomes 0 or an empty string, and EntryTime is converted by GetDateFromDB.
    ''' Any error is rethrown through LANVOVEXError, tagged with this method's name.
    ''' </summary>
    Private Sub FillProperties()
        Try
            dr = rsMain.Rows(0)
            Me.AcNo = IIf(IsDBNull(dr("AcNo")), 0, dr("AcNo"))
            Me.BranchCode = IIf(IsDBNull(dr("BranchCode")), 0, dr("BranchCode"))
            Me.FinancialYear = IIf(IsDBNull(dr("FinancialYear")), 0, dr("FinancialYear"))
            Me.Freq = IIf(IsDBNull(dr("Freq")), 0, dr("Freq"))
            Me.Balance = IIf(IsDBNull(dr("Balance")), 0, dr("Balance"))
            Me.Particulars = IIf(IsDBNull(dr("Particulars")), "", dr("Particulars"))
            Me.Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))
            Me.EntryOpr = IIf(IsDBNull(dr("EntryOpr")), 0, dr("EntryOpr"))
            Me.EntryTime = GetDateFromDB(dr("EntryTime"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            ' The three key columns are written as they are, even when 0. Freq, Balance, Status
            ' and EntryOpr of 0, and an empty Particulars, are stored as DBNull, so a Balance of 0
            ' that is saved and reloaded reads back as 0.
            dr("AcNo") = Me.AcNo
            dr("BranchCode") = Me.BranchCode
            dr("FinancialYear") = Me.FinancialYear
            dr("Freq") = IIf(Me.Freq = 0, DBNull.Value, Me.Freq)
            dr("Balance") = IIf(Me.Balance = 0, DBNull.Value, Me.Balance)
            dr("Particulars") = IIf(String.IsNullOrEmpty(Me.Particulars), DBNull.Value, Me.Particulars)
            dr("Status") = IIf(Me.Status = 0, DBNull.Value, Me.Status)
            dr("EntryOpr") = IIf(Me.EntryOpr = 0, DBNull.Value, Me.EntryOpr)
            ' EntryTime goes through GetDateForDB, the counterpart of GetDateFromDB used when
            ' loading.
            dr("EntryTime") = GetDateForDB(Me.EntryTime)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when a row comes back; an empty table leaves the properties unchanged and
    ''' returns False.
    ''' </summary>
    Public Function GetRecord(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pFinancialYear As Integer) As Boolean
        Dim dDeposit As CBSData.dBudget
        Try
            dDeposit = New CBSData.dBudget
            rsMain = dDeposit.GetRecord(pAcNo, pBranchCode, pFinancialYear)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            dDeposit = Nothing
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim dDelivery As CBSData.dBudget

        Try
            dDelivery = New CBSData.dBudget
            ' OrElse skips the mode check when nothing was loaded. In that case, or for an insert,
            ' a new row is added to the table returned for keys 0, 0, 0, which gives it the
            ' columns FillRs writes. For an update, the loaded row is overwritten in place.
            If rsMain Is Nothing OrElse UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                GetRecord(0, 0, 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            FillRs()


            Return dDelivery.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dDelivery = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Passes the branch and year to the data layer and returns its table; errors are rethrown
    ''' through LANVOVEXError.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, ByVal pFinancialYear As Integer) As DataTable
        Try
            Dim dDelivery As New CBSData.dBudget
            Return dDelivery.GetList(pBranchCode, pFinancialYear)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
End Class
