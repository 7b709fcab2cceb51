' Holds one card-lost record as typed properties and moves it to and from the database through
' dCustomerCardLostDetails, using rsMain as the working table. GetRecord or GetRecordByCardNo
' loads a table, and FillProperties copies its first row into the fields. InsertUpdateRecord
' copies the fields back into that row with FillRs and passes the table to the data layer. On
' load, database nulls become 0 or an empty string. On save, 0 and empty strings become DBNull, so
' a stored zero and a stored null read back the same. Every public method wraps failures with
' LANVOVEXError, adding its own name and gModuleName.
#Region "Imports"
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
#End Region

Public Class bCustomerCardLostDetails
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError so a wrapped error names this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerCardLostDetails"

#Region "Property Variables"
    ''' <summary>
    ''' Key of the loaded row, read from the Auto column. FillRs never writes it back, so it cannot
    ''' change which row is saved.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarTrnDate As Date
    Private mvarBranchCode As Integer
    Private mvarCustNo As Integer
    Private mvarAcno As Long
    Private mvarCardNo As Decimal
    Private mvarPrimaryAddOn As Short
    Private mvarBasicCardNo As Decimal
    Private mvarVIPFlag As Short
    Private mvarOwnerCode As Short
    Private mvarStartDate As Date
    Private mvarExpiryDate As Date
    Private mvarEmbossedName As String
    Private mvarCardType As Short
    Private mvarProductCode As Short
    Private mvarDeliveryDate As Date
    Private mvarLostDate As Date
    Private mvarLostReasion As Short
    Private mvarParticulars As String
    Private mvarOperator As Integer
    Private mvarEntryTime As Date
    Private mvarEntryNode As Integer
    Private mvarAuthorised As Short
    Private mvarSupervisor As Integer
    Private mvarAuthorisedTime As Date
    Private mvarAuthoNode As Integer
    Private mvarStatus As Short
    ''' <summary>
    ''' Table from the last load, shared by the load methods and InsertUpdateRecord. It stays
    ''' Nothing until one of them runs, and FillProperties and FillRs touch only its first row.
    ''' </summary>
    Private rsMain As DataTable
#End Region

#Region "Object Properties"
    ''' <summary>
    ''' Set by FillProperties from the Auto column. Assigning it has no effect on what
    ''' InsertUpdateRecord stores, because FillRs skips that column.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property TrnDate() As Date
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Date)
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

    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property

    Public Property Acno() As Long
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Long)
            mvarAcno = Value
        End Set
    End Property

    Public Property CardNo() As Decimal
        Get
            CardNo = mvarCardNo
        End Get
        Set(ByVal Value As Decimal)
            mvarCardNo = Value
        End Set
    End Property

    Public Property PrimaryAddOn() As Short
        Get
            PrimaryAddOn = mvarPrimaryAddOn
        End Get
        Set(ByVal Value As Short)
            mvarPrimaryAddOn = Value
        End Set
    End Property

    Public Property BasicCardNo() As Decimal
        Get
            BasicCardNo = mvarBasicCardNo
        End Get
        Set(ByVal Value As Decimal)
            mvarBasicCardNo = Value
        End Set
    End Property

    Public Property VIPFlag() As Short
        Get
            VIPFlag = mvarVIPFlag
        End Get
        Set(ByVal Value As Short)
            mvarVIPFlag = Value
        End Set
    End Property

    Public Property OwnerCode() As Short
        Get
            OwnerCode = mvarOwnerCode
        End Get
        Set(ByVal Value As Short)
            mvarOwnerCode = Value
        End Set
    End Property

    Public Property StartDate() As Date
        Get
            StartDate = mvarStartDate
        End Get
        Set(ByVal Value As Date)
            mvarStartDate = Value
        End Set
    End Property

    Public Property ExpiryDate() As Date
        Get
            ExpiryDate = mvarExpiryDate
        End Get
        Set(ByVal Value As Date)
            mvarExpiryDate = Value
        End Set
    End Property

    Public Property EmbossedName() As String
        Get
            EmbossedName = mvarEmbossedName
        End Get
        Set(ByVal Value As String)
            mvarEmbossedName = Value
        End Set
    End Property

    Public Property CardType() As Short
        Get
            CardType = mvarCardType
        End Get
        Set(ByVal Value As Short)
            mvarCardType = Value
        End Set
    End Property

    Public Property ProductCode() As Short
        Get
            ProductCode = mvarProductCode
        End Get
        Set(ByVal Value As Short)
            mvarProductCode = Value
        End Set
    End Property

    Public Property DeliveryDate() As Date
        Get
            DeliveryDate = mvarDeliveryDate
        End Get
        Set(ByVal Value As Date)
            mvarDeliveryDate = Value
        End Set
    End Property

    Public Property LostDate() As Date
        Get
            LostDate = mvarLostDate
        End Get
        Set(ByVal Value As Date)
            mvarLostDate = Value
        End Set
    End Property

    Public Property LostReasion() As Short
        Get
            LostReasion = mvarLostReasion
        End Get
        Set(ByVal Value As Short)
            mvarLostReasion = Value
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

    Public Property OperatorId() As Integer
        Get
            OperatorId = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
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

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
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

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property AuthorisedTime() As Date
        Get
            AuthorisedTime = mvarAuthorisedTime
        End Get
        Set(ByVal Value As Date)
            mvarAuthorisedTime = Value
        End Set
    End Property

    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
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

#End Region

#Region " Private Functions And Procedures "
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so callers must first check that the table has a
    ''' row, as both load methods do. Auto, CustNo, BranchCode, Acno and CardNo are converted
    ''' without a DBNull check, so those columns must hold values. Date columns go through
    ''' GetDateFromDB, and the other nullable columns fall back to 0 or "".
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            Auto_Renamed = .Rows(0).Item("Auto")
            TrnDate = GetDateFromDB(.Rows(0).Item("TrnDate"))
            CustNo = .Rows(0).Item("CustNo")
            BranchCode = .Rows(0).Item("BranchCode")
            Acno = .Rows(0).Item("Acno")
            CardNo = .Rows(0).Item("CardNo")
            ' IIf evaluates both arguments and then picks one. A DBNull PrimaryAddOn therefore
            ' yields 0, and a stored 2 yields 2 after the implicit conversion to Short.
            PrimaryAddOn = IIf(IsDBNull(.Rows(0).Item("PrimaryAddOn")), 0, .Rows(0).Item("PrimaryAddOn"))
            BasicCardNo = IIf(IsDBNull(.Rows(0).Item("BasicCardNo")), 0, .Rows(0).Item("BasicCardNo"))
            VIPFlag = IIf(IsDBNull(.Rows(0).Item("VIPFlag")), 0, .Rows(0).Item("VIPFlag"))
            OwnerCode = IIf(IsDBNull(.Rows(0).Item("OwnerCode")), 0, .Rows(0).Item("OwnerCode"))
            StartDate = GetDateFromDB(.Rows(0).Item("StartDate"))
            ExpiryDate = GetDateFromDB(.Rows(0).Item("ExpiryDate"))
            EmbossedName = IIf(IsDBNull(.Rows(0).Item("EmbossedName")), "", .Rows(0).Item("EmbossedName"))
            CardType = IIf(IsDBNull(.Rows(0).Item("CardType")), 0, .Rows(0).Item("CardType"))
            ProductCode = IIf(IsDBNull(.Rows(0).Item("ProductCode")), 0, .Rows(0).Item("ProductCode"))
            DeliveryDate = GetDateFromDB(.Rows(0).Item("DeliveryDate"))
            LostDate = GetDateFromDB(.Rows(0).Item("LostDate"))
            LostReasion = IIf(IsDBNull(.Rows(0).Item("LostReasion")), 0, .Rows(0).Item("LostReasion"))
            Particulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars"))
            OperatorId = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
            EntryTime = GetDateFromDB(.Rows(0).Item("EntryTime"))
            EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
            Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
            Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
            AuthorisedTime = GetDateFromDB(.Rows(0).Item("AuthorisedTime"))
            AuthoNode = IIf(IsDBNull(.Rows(0).Item("AuthoNode")), 0, .Rows(0).Item("AuthoNode"))
            Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))

        End With
    End Sub

    ''' <summary>
    ''' Reverses FillProperties: it writes every property except Auto into row 0 of rsMain, turning
    ''' 0 or "" into DBNull and dates into GetDateForDB values. The row must already exist, either
    ''' loaded earlier or added by InsertUpdateRecord.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0).Item("TrnDate") = GetDateForDB(TrnDate)
            .Rows(0).Item("CustNo") = CustNo
            .Rows(0).Item("BranchCode") = BranchCode
            .Rows(0).Item("Acno") = Acno
            .Rows(0).Item("CardNo") = CardNo
            ' Example: PrimaryAddOn = 0 stores DBNull, and reloading it gives 0 again, so the
            ' round trip is stable. A genuine code of 0 can never be stored as 0.
            .Rows(0).Item("PrimaryAddOn") = IIf(PrimaryAddOn = 0, DBNull.Value, PrimaryAddOn)
            .Rows(0).Item("BasicCardNo") = IIf(BasicCardNo = 0, DBNull.Value, BasicCardNo)
            .Rows(0).Item("VIPFlag") = IIf(VIPFlag = 0, DBNull.Value, VIPFlag)
            .Rows(0).Item("OwnerCode") = IIf(OwnerCode = 0, DBNull.Value, OwnerCode)
            .Rows(0).Item("StartDate") = GetDateForDB(StartDate)
            .Rows(0).Item("ExpiryDate") = GetDateForDB(ExpiryDate)
            ' Empty text is stored as null, matching FillProperties, which turns a null
            ' EmbossedName back into "".
            .Rows(0).Item("EmbossedName") = IIf(EmbossedName = "", DBNull.Value, EmbossedName)
            .Rows(0).Item("CardType") = IIf(CardType = 0, DBNull.Value, CardType)
            .Rows(0).Item("ProductCode") = IIf(ProductCode = 0, DBNull.Value, ProductCode)
            .Rows(0).Item("DeliveryDate") = GetDateForDB(DeliveryDate)
            .Rows(0).Item("LostDate") = GetDateForDB(LostDate)
            .Rows(0).Item("LostReasion") = IIf(LostReasion = 0, DBNull.Value, LostReasion)
            .Rows(0).Item("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
            .Rows(0).Item("Operator") = IIf(OperatorId = 0, DBNull.Value, OperatorId)
            .Rows(0).Item("EntryTime") = GetDateForDB(EntryTime)
            .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            .Rows(0).Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            .Rows(0).Item("AuthorisedTime") = GetDateForDB(AuthorisedTime)
            .Rows(0).Item("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
            .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)

        End With
    End Sub

#End Region

    ''' <summary>
    ''' Replaces rsMain with whatever the data layer returns for pAuto. It returns False when the
    ''' result is Nothing or has no rows, leaving the properties as they were. Only the first row is
    ''' copied when several come back.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean

        Try
            Dim cn As New dCustomerCardLostDetails

            rsMain = cn.GetRecord(pAuto)
            ' rsMain has already been overwritten at this point. A False result still leaves the
            ' new, possibly empty, table in place for a later InsertUpdateRecord.
            If rsMain Is Nothing Then Return False
            If rsMain.Rows.Count = 0 Then Return False
            FillProperties()
            Return True

        Catch ex As Exception
            ' Any failure, including a cast error in FillProperties, is rethrown wrapped with this
            ' method's name instead of returning False.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function


    ''' <summary>
    ''' Same flow as GetRecord, but it looks the record up by card number. If more than one row
    ''' matches, only the first one fills the properties.
    ''' </summary>
    Public Function GetRecordByCardNo(ByVal pCardNo As Decimal) As Boolean

        Try
            Dim cn As New dCustomerCardLostDetails

            rsMain = cn.GetRecordByCardNo(pCardNo)
            If rsMain Is Nothing Then Return False
            If rsMain.Rows.Count = 0 Then Return False
            FillProperties()
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCardNo", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' For Insert, it builds a fresh table and appends a new row. Otherwise it reuses rsMain, which
    ''' must hold the row from an earlier successful load because FillRs writes Rows(0). UpdateMode
    ''' is ByRef but is only read here. The Boolean comes straight from the data layer's save.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim cn As dCustomerCardLostDetails
        Try
            cn = New dCustomerCardLostDetails
            ' This branch also runs when nothing was loaded. In that case the table comes from
            ' GetRecord(0) even outside Insert mode.
            If rsMain Is Nothing OrElse UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' GetRecord reassigns rsMain, so the table created on the previous line is
                ' replaced. The Boolean result is ignored. The call is there to get a table whose
                ' columns match what FillRs writes.
                GetRecord(0)
            End If
            ' The row is added before FillRs because FillRs always targets Rows(0). These two
            ' steps line up only when the table from GetRecord(0) holds no rows.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then rsMain.Rows.Add(rsMain.NewRow)
            FillRs()
            ' The whole table goes to the data layer, which decides between insert and update for
            ' the row.
            Return cn.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            ' Releases only the local data-layer reference. rsMain is kept, so a later save
            ' without Insert mode can reuse it.
            cn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the customer number straight to the data layer and returns its table. It leaves
    ''' rsMain and the properties untouched.
    ''' </summary>
    Public Function GetListByCustomerId(ByVal pCustNo As Integer) As DataTable
        Dim cn As dCustomerCardLostDetails
        Try
            cn = New dCustomerCardLostDetails
            Return cn.GetListByCustomerId(pCustNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustomerId", gModuleName)
        Finally
            cn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's list for the branch without filling properties or changing rsMain.
    ''' Errors are wrapped the same way as in the other methods.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pBranchCode As Integer) As DataTable
        Dim cn As dCustomerCardLostDetails
        Try
            cn = New dCustomerCardLostDetails
            Return cn.GetListForAuthorisation(pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        Finally
            cn = Nothing
        End Try
    End Function

End Class
