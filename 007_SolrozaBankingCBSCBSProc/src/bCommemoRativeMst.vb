' Holds one commemorative item master record and moves it between public properties and a
' single-row DataTable, rsMain, which the data class dCommemoRativeMst reads and saves. GetRecord
' (by Auto number) and GetRecordCode (by code) replace rsMain with the fetched table. When it has
' a row, FillProperties copies row 0 into the properties, mapping DBNull to 0, an empty string or
' Nothing. InsertUpdateRecord runs the reverse path: FillRs writes the properties into row 0, the
' data class saves the table, and FillProperties reads row 0 back. GetList, AutoNo and
' GetCommemorativeView pass straight through to the data class without touching rsMain.
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Data
''' <summary>
''' Business object for one commemorative item. Its properties mirror the columns of row 0 of
''' rsMain. Loads and saves go through dCommemoRativeMst, and every failure is rethrown, wrapped by
''' basGen.LANVOVEXError with this module name.
''' </summary>
Public Class bCommemoRativeMst
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCommemoRativeMst"
    Private mvarAuto As Int32 'local copy
    Private mvarCode As String 'local copy
    Private mvarCurrency As String 'local copy
    Private mvarDescription As String 'local copy
    Private mvarFaceValue As Decimal 'local copy
    Private mvarSellValue As Decimal 'local copy
    Private mvarBalanceGlAcno As Double 'local copy
    Private mvarIncomeGlAcno As Double 'local copy
    Private mvarStatus As Int32 'local copy
    Private mvarOperator As Int32 'local copy
    Private mvarEntryNode As Int32 'local copy
    ''' <summary>
    ''' Kept as Object so it can hold Nothing when the column is DBNull; FillRs writes it back only
    ''' when IsDate accepts it.
    ''' </summary>
    Private mvarEntryTime As Object 'local copy
    ''' <summary>
    ''' Working table shared by the loaders, FillRs, FillProperties and InsertUpdateRecord. Both
    ''' fill routines touch only Rows(0), so it must already hold a row, or they fail with an index
    ''' error that is rethrown wrapped.
    ''' </summary>
    Private rsMain As DataTable
    Private mvarCreditGLAcno As Double 'local copy
    Private mvarLostPLAcno As Double 'local copy
    Public Property Auto() As Int32
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Int32)
            mvarAuto = Value
        End Set
    End Property
    Public Property code() As String
        Get
            code = mvarCode
        End Get
        Set(ByVal Value As String)
            mvarCode = Value
        End Set
    End Property
    Public Property Currency() As String
        Get
            Currency = mvarCurrency
        End Get
        Set(ByVal Value As String)
            mvarCurrency = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property
    Public Property FaceValue() As Decimal
        Get
            FaceValue = mvarFaceValue
        End Get
        Set(ByVal Value As Decimal)
            mvarFaceValue = Value
        End Set
    End Property
    Public Property SellValue() As Decimal
        Get
            SellValue = mvarSellValue
        End Get
        Set(ByVal Value As Decimal)
            mvarSellValue = Value
        End Set
    End Property
    Public Property BalanceGlAcno() As Double
        Get
            BalanceGlAcno = mvarBalanceGlAcno
        End Get
        Set(ByVal Value As Double)
            mvarBalanceGlAcno = Value
        End Set
    End Property
    Public Property IncomeGlAcno() As Double
        Get
            IncomeGlAcno = mvarIncomeGlAcno
        End Get
        Set(ByVal Value As Double)
            mvarIncomeGlAcno = Value
        End Set
    End Property
    Public Property Status() As Int32
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Int32)
            mvarStatus = Value
        End Set
    End Property
    Public Property OperatorId() As Int32
        Get
            OperatorId = mvarOperator
        End Get
        Set(ByVal Value As Int32)
            mvarOperator = Value
        End Set
    End Property
    Public Property EntryNode() As Int32
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Int32)
            mvarEntryNode = Value
        End Set
    End Property
    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property
    Public Property CreditGLAcno() As Double
        Get
            CreditGLAcno = mvarCreditGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarCreditGLAcno = Value
        End Set
    End Property
    Public Property LostPLAcno() As Double
        Get
            LostPLAcno = mvarLostPLAcno
        End Get
        Set(ByVal Value As Double)
            mvarLostPLAcno = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. The Object that IIf returns is converted
    ''' implicitly to each property's type, so a non-numeric value in a numeric column throws and is
    ''' rethrown wrapped. IIf evaluates both branches, which does no harm here because each branch
    ''' only reads the same cell.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Auto = VB.IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                code = VB.IIf(IsDBNull(.Rows(0)("code")), "", .Rows(0)("code"))
                Currency = VB.IIf(IsDBNull(.Rows(0)("Currency")), "", .Rows(0)("Currency"))
                Description = VB.IIf(IsDBNull(.Rows(0)("Description")), "", .Rows(0)("Description"))
                FaceValue = VB.IIf(IsDBNull(.Rows(0)("FaceValue")), 0, .Rows(0)("FaceValue"))
                SellValue = VB.IIf(IsDBNull(.Rows(0)("SellValue")), 0, .Rows(0)("SellValue"))
                BalanceGlAcno = VB.IIf(IsDBNull(.Rows(0)("BalanceGlAcno")), 0, .Rows(0)("BalanceGlAcno"))
                IncomeGlAcno = VB.IIf(IsDBNull(.Rows(0)("IncomeGlAcno")), 0, .Rows(0)("IncomeGlAcno"))
                Status = VB.IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                ' The column is named Operator while the property is OperatorId.
                OperatorId = VB.IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                EntryNode = VB.IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode"))
                EntryTime = VB.IIf(IsDBNull(.Rows(0)("EntryTime")), Nothing, .Rows(0)("EntryTime"))
                CreditGLAcno = VB.IIf(IsDBNull(.Rows(0)("CreditGLAcno")), 0, .Rows(0)("CreditGLAcno"))
                LostPLAcno = VB.IIf(IsDBNull(.Rows(0)("LostPLAcno")), 0, .Rows(0)("LostPLAcno"))
            End With
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: it writes every property into row 0 of rsMain. Each IIf on zero
    ''' or empty yields the same value either way, so numbers and strings are written unchanged;
    ''' only EntryTime can be replaced by DBNull.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("Auto") = VB.IIf(Auto = 0, 0, Auto)
                .Rows(0)("code") = VB.IIf(code = "", "", code)
                .Rows(0)("Currency") = VB.IIf(Currency = "", "", Currency)
                .Rows(0)("Description") = VB.IIf(Description = "", "", Description)
                .Rows(0)("FaceValue") = VB.IIf(FaceValue = 0, 0, FaceValue)
                .Rows(0)("SellValue") = VB.IIf(SellValue = 0, 0, SellValue)
                .Rows(0)("BalanceGlAcno") = VB.IIf(BalanceGlAcno = 0, 0, BalanceGlAcno)
                .Rows(0)("IncomeGlAcno") = VB.IIf(IncomeGlAcno = 0, 0, IncomeGlAcno)
                .Rows(0)("Status") = VB.IIf(Status = 0, 0, Status)
                .Rows(0)("Operator") = VB.IIf(OperatorId = 0, 0, OperatorId)
                .Rows(0)("EntryNode") = VB.IIf(EntryNode = 0, 0, EntryNode)
                ' For example, a DateTime is stored as it is, while Nothing, DBNull or a string
                ' such as "n/a" that IsDate rejects becomes DBNull.Value.
                .Rows(0)("EntryTime") = VB.IIf(IsNothing(EntryTime) OrElse IsDBNull(EntryTime) OrElse Not IsDate(EntryTime), DBNull.Value, EntryTime)
                .Rows(0)("CreditGLAcno") = VB.IIf(CreditGLAcno = 0, 0, CreditGLAcno)
                .Rows(0)("LostPLAcno") = VB.IIf(LostPLAcno = 0, 0, LostPLAcno)
            End With
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the data class's list table as it is. Clearing vList in Finally runs after the
    ''' return value has been taken, so the caller still receives the table.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim tmpList As dCommemoRativeMst, vList As New DataTable
        Try
            tmpList = New dCommemoRativeMst
            vList = tmpList.GetList
            Return vList
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            vList = Nothing
            tmpList = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Replaces rsMain with whatever dCommemoRativeMst.GetRecord returns for pAuto. It returns True
    ''' and refreshes the properties only when that table exists and has at least one row. On
    ''' Nothing or zero rows it returns False, and the properties keep their old values even though
    ''' rsMain has changed.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Int32 _
                       , Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim tmp As dCommemoRativeMst
        Try
            tmp = New dCommemoRativeMst
            Dim dcMode As Object = Nothing
            tmp = New dCommemoRativeMst
            rsMain = tmp.GetRecord(pAuto, dcMode)
            GetRecord = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
            tmp = Nothing
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Saves the properties through the data class. For inserts, rsMain is reloaded by GetRecord(0)
    ''' and a blank row is appended; because FillRs always writes row 0, the appended row is the one
    ''' filled only when that load returned no rows. Other modes write into the row already held in
    ''' rsMain, so a successful GetRecord or GetRecordCode must come first.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dTemp As New dCommemoRativeMst
        Try
            dTemp = New dCommemoRativeMst
            If UpdateMode = DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
                Dim nRow As DataRow
                nRow = rsMain.NewRow()
                rsMain.Rows.Add(nRow)
            End If
            FillRs()
            InsertUpdateRecord = dTemp.InsertUpdateRecord(rsMain)
            ' Reads row 0 back after the save so the properties match the table as the data class
            ' left it.
            FillProperties()
            dTemp = Nothing
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Passes through the data class's GetAutoNo; nothing here stores the number in Auto.
    ''' </summary>
    Public Function AutoNo() As Int32
        Dim tmp As New dCommemoRativeMst
        Try
            AutoNo = tmp.GetAutoNo
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            tmp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same flow as GetRecord but keyed by code. A successful load replaces rsMain, so a later
    ''' update writes to the record found here.
    ''' </summary>
    Public Function GetRecordCode(ByVal pCode As String _
                       , Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim tmp As dCommemoRativeMst
        Try
            tmp = New dCommemoRativeMst
            Dim dcMode As Object = Nothing
            tmp = New dCommemoRativeMst
            rsMain = tmp.GetRecordCode(pCode, dcMode)
            GetRecordCode = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecordCode = True
                End If
            End If
            tmp = Nothing
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordCode", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Queries by branch and currency without touching rsMain or the properties.
    ''' </summary>
    Public Function GetCommemorativeView(ByVal pBranchCode As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim dt As DataTable = Nothing
        Try
            dt = New dCommemoRativeMst().GetCommemorativeView(pBranchCode, pCurrencyCode)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetCommemorativeView", gModuleName)
        End Try
        Return dt
    End Function
End Class
