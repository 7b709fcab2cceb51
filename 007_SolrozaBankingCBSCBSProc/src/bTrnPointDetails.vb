Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Business object for one point-details row, found by calc date, account number and branch. Unlike
''' bTrnPensionPayment it does not implement IDisposable, and it saves zeros as 0 rather than
''' DBNull.
''' </summary>
Public Class bTrnPointDetails : Inherits BusinessCommon
    Const gModuleName = "Solroza.Banking.CBS.CBSProc.bTrnPointDetails"

    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarAcNo As Double 'Local copy
    Private mvarDepositNumber As Short 'Local copy
    ''' <summary>
    ''' Held as Object, not Date. It is passed untyped to GetRecord and to GetDateForDB.
    ''' </summary>
    Private mvarCalcDate As Object 'Local copy
    Private mvarCrLineNo As Integer 'Local copy
    Private mvarNoOfUnits As Integer 'Local copy
    Private mvarBalance As Decimal 'Local copy
    Private mvarPointfactor As Integer 'Local copy
    Private mvarStatus As Short 'Local copy
    Private mvarActype As Short 'Local copy
    ''' <summary>
    ''' Maps the Auto column.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Public Property [BranchCode]() As Integer
        Get
            [BranchCode] = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    Public Property AcNo() As Double
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.AcNo
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AcNo = 5
            mvarAcNo = Value
        End Set
    End Property
    Public Property DepositNumber() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.DepositNumber
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.DepositNumber = 5
            mvarDepositNumber = Value
        End Set
    End Property
    Public Property CalcDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CalcDate
            CalcDate = mvarCalcDate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CalcDate = 5
            mvarCalcDate = Value
        End Set
    End Property
    Public Property CrLineNo() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CrLineNo
            CrLineNo = mvarCrLineNo
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CrLineNo = 5
            mvarCrLineNo = Value
        End Set
    End Property
    Public Property NoOfUnits() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.NoOfUnits
            NoOfUnits = mvarNoOfUnits
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.NoOfUnits = 5
            mvarNoOfUnits = Value
        End Set
    End Property
    Public Property Balance() As Decimal
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Balance
            Balance = mvarBalance
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Balance = 5
            mvarBalance = Value
        End Set
    End Property
    Public Property Pointfactor() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Pointfactor
            Pointfactor = mvarPointfactor
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Pointfactor = 5
            mvarPointfactor = Value
        End Set
    End Property
    Public Property [Status]() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Status
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Status = 5
            mvarStatus = Value
        End Set
    End Property
    Public Property AcType() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.AcType
            AcType = mvarActype
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Actype = 5
            mvarActype = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 into the properties, so rsMain needs at least one row. DBNull numbers become 0.
    ''' CalcDate is taken through GetDateForDB with no DBNull check here.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Me.Auto_Renamed = CInt(IIf((IsDBNull(.Rows(0)("Auto"))) = True, 0, .Rows(0)("Auto")))
                Me.BranchCode = CInt(IIf((IsDBNull(.Rows(0)("BranchCode"))) = True, 0, .Rows(0)("BranchCode")))
                Me.AcNo = CDbl(IIf((IsDBNull(.Rows(0)("Acno"))) = True, 0, .Rows(0)("Acno")))
                Me.DepositNumber = CShort(IIf((IsDBNull(.Rows(0)("DepositNumber"))) = True, 0, .Rows(0)("DepositNumber")))
                Me.CalcDate = GetDateForDB(.Rows(0)("CalcDate"))
                Me.CrLineNo = CInt(IIf((IsDBNull(.Rows(0)("CrLineNo"))) = True, 0, .Rows(0)("CrLineNo")))
                Me.NoOfUnits = CInt(IIf((IsDBNull(.Rows(0)("NoOfUnits"))) = True, 0, .Rows(0)("NoOfUnits")))
                Me.Balance = CDec(IIf((IsDBNull(.Rows(0)("Balance"))) = True, 0, .Rows(0)("Balance")))
                Me.Pointfactor = CInt(IIf((IsDBNull(.Rows(0)("Pointfactor"))) = True, 0, .Rows(0)("Pointfactor")))
                Me.Status = CShort(IIf((IsDBNull(.Rows(0)("Status"))) = True, 0, .Rows(0)("Status")))
                Me.AcType = CShort(IIf((IsDBNull(.Rows(0)("AcType"))) = True, 0, .Rows(0)("AcType")))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0. Each IIf returns the value itself either way, so zeros are
    ''' stored as 0. For example, a null Balance read in as 0 is saved back as 0, not null.
    ''' DepositNumber and AcType are written without IIf, with the same result.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("Auto") = IIf(Auto_Renamed = 0, 0, Auto_Renamed)
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, 0, BranchCode)
                .Rows(0)("Acno") = IIf(AcNo = 0, 0, AcNo)
                .Rows(0)("DepositNumber") = DepositNumber
                .Rows(0)("CalcDate") = GetDateForDB(CalcDate)
                .Rows(0)("CrLineNo") = IIf(CrLineNo = 0, 0, CrLineNo)
                .Rows(0)("NoOfUnits") = IIf(NoOfUnits = 0, 0, NoOfUnits)
                .Rows(0)("Balance") = IIf(Balance = 0, 0, Balance)
                .Rows(0)("Pointfactor") = IIf(Pointfactor = 0, 0, Pointfactor)
                .Rows(0)("Status") = IIf(Status = 0, 0, Status)
                .Rows(0)("AcType") = AcType
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Private rsMain As DataTable
    ''' <summary>
    ''' Returns True only when a row comes back, since a nonzero Rows.Count converts to True. On a
    ''' miss rsMain keeps the empty table. The data layer reference is dropped in Finally on every
    ''' path.
    ''' </summary>
    Public Function GetRecord(ByVal mCalcDate As Object, ByVal mAcNo As Double, ByVal lgBranchId As Integer) As Boolean
        Dim lData As dTrnPointDetails
        Try
            lData = New dTrnPointDetails
            rsMain = lData.GetRecord(mCalcDate, mAcNo, lgBranchId, "")
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            lData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the properties and returns the data layer's result. When rsMain is Nothing the call is
    ''' handled as new, whatever UpdateMode says. In update mode rsMain must still hold the row
    ''' GetRecord loaded.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim lData As dTrnPointDetails
        Try
            lData = New dTrnPointDetails
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' The lookup with account 0 and branch 0 fetches the table for the new row's
                ' columns and relies on no row matching. A match would reload the properties from
                ' that row and leave it as row 0, so FillRs would write over it rather than the
                ' added row.
                Call GetRecord(CalcDate, 0, 0)
                Dim nRow As DataRow = rsMain.NewRow
                rsMain.Rows.Add(nRow)
            End If
            FillRs()
            InsertUpdateRecord = lData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            lData = Nothing
        End Try
    End Function
End Class
