' Maps one third-party product master record between a data-layer DataTable and typed properties,
' and saves it back. GetRecord asks the data object for a record by code, copies row 0 into the
' properties and then looks up the two account names. InsertUpdateRecord reuses the table held
' from that load, or for an insert fetches a fresh table and adds a row, then copies the
' properties into row 0 and passes the whole table to the data object. The table kept in rsMain is
' the state shared between loading and saving, so an update expects GetRecord to have been called
' first. Every failure is rethrown through LANVOVEXError with the method name and g_modName.
Imports Solroza.Banking.CBS.Enums

Public Class bThirdPartyProductMaster
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name handed to LANVOVEXError in every Catch block so errors can be traced to this
    ''' class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bThirdPartyProductMaster"

    Private mvarCode As Integer
    Private mvarDescriptioin As String
    Private mvarShortName As String
    Private mvarAcno As Double
    Private mvarMinPrinAmt As Decimal
    Private mvarMaxPrinAmt As Decimal
    Private mvarPrinInMultiple As Decimal
    Private mvarMinRecAmt As Decimal
    Private mvarMaxRecAmt As Decimal
    Private mvarRecInMultiple As Decimal
    Private mvarMinRate As Decimal
    Private mvarMaxRate As Decimal
    Private mvarRateInMultiple As Decimal
    Private mvarMinUnit As Integer
    Private mvarMaxUnit As Integer
    Private mvarUnitInMultiple As Integer
    Private mvarPeriodID As Short
    Private mvarMinPeriod As Integer
    Private mvarMaxPeriod As Integer
    Private mvarPeriodInMultiple As Integer
    Private mvarUserId As Integer
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    ''' <summary>
    ''' Filled only by FillOtherProperties and exposed read-only, so callers cannot set it.
    ''' </summary>
    Private mvarAcName As String
    Private mvarTppType As Short
    Private mvarBrokerRequired As Short
    Private mvarBrokerCommRate As Decimal
    Private mvarBrokerCommPLAcNo As Double
    ''' <summary>
    ''' Holds the result of GetAcNameForAcNo for BrokerCommPLAcNo, filled the same way as
    ''' mvarAcName.
    ''' </summary>
    Private mvarBorkerCommPLAcName As String

    ''' <summary>
    ''' Table returned by the last GetRecord call. Both FillProperties and FillRs work on its row 0,
    ''' and InsertUpdateRecord sends this same table back to the data layer.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs last wrote to. InsertUpdateRecord also uses it briefly for the new row it
    ''' adds.
    ''' </summary>
    Private dr As DataRow

    Public ReadOnly Property AcName() As String
        Get
            AcName = mvarAcName
        End Get
    End Property

    Public ReadOnly Property BorkerCommPLAcName() As String
        Get
            BorkerCommPLAcName = mvarBorkerCommPLAcName
        End Get
    End Property

    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property

    Public Property Descriptioin() As String
        Get
            Descriptioin = mvarDescriptioin
        End Get
        Set(ByVal Value As String)
            mvarDescriptioin = Value
        End Set
    End Property

    Public Property ShortName() As String
        Get
            ShortName = mvarShortName
        End Get
        Set(ByVal Value As String)
            mvarShortName = Value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property MinPrinAmt() As Decimal
        Get
            MinPrinAmt = mvarMinPrinAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMinPrinAmt = Value
        End Set
    End Property

    Public Property MaxPrinAmt() As Decimal
        Get
            MaxPrinAmt = mvarMaxPrinAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxPrinAmt = Value
        End Set
    End Property

    Public Property PrinInMultiple() As Decimal
        Get
            PrinInMultiple = mvarPrinInMultiple
        End Get
        Set(ByVal Value As Decimal)
            mvarPrinInMultiple = Value
        End Set
    End Property

    Public Property MinRecAmt() As Decimal
        Get
            MinRecAmt = mvarMinRecAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMinRecAmt = Value
        End Set
    End Property

    Public Property MaxRecAmt() As Decimal
        Get
            MaxRecAmt = mvarMaxRecAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxRecAmt = Value
        End Set
    End Property

    Public Property RecInMultiple() As Decimal
        Get
            RecInMultiple = mvarRecInMultiple
        End Get
        Set(ByVal Value As Decimal)
            mvarRecInMultiple = Value
        End Set
    End Property

    Public Property MinRate() As Decimal
        Get
            MinRate = mvarMinRate
        End Get
        Set(ByVal Value As Decimal)
            mvarMinRate = Value
        End Set
    End Property

    Public Property MaxRate() As Decimal
        Get
            MaxRate = mvarMaxRate
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxRate = Value
        End Set
    End Property

    Public Property RateInMultiple() As Decimal
        Get
            RateInMultiple = mvarRateInMultiple
        End Get
        Set(ByVal Value As Decimal)
            mvarRateInMultiple = Value
        End Set
    End Property

    Public Property MinUnit() As Integer
        Get
            MinUnit = mvarMinUnit
        End Get
        Set(ByVal Value As Integer)
            mvarMinUnit = Value
        End Set
    End Property

    Public Property MaxUnit() As Integer
        Get
            MaxUnit = mvarMaxUnit
        End Get
        Set(ByVal Value As Integer)
            mvarMaxUnit = Value
        End Set
    End Property

    Public Property UnitInMultiple() As Integer
        Get
            UnitInMultiple = mvarUnitInMultiple
        End Get
        Set(ByVal Value As Integer)
            mvarUnitInMultiple = Value
        End Set
    End Property

    Public Property PeriodID() As Short
        Get
            PeriodID = mvarPeriodID
        End Get
        Set(ByVal Value As Short)
            mvarPeriodID = Value
        End Set
    End Property

    Public Property MinPeriod() As Integer
        Get
            MinPeriod = mvarMinPeriod
        End Get
        Set(ByVal Value As Integer)
            mvarMinPeriod = Value
        End Set
    End Property

    Public Property MaxPeriod() As Integer
        Get
            MaxPeriod = mvarMaxPeriod
        End Get
        Set(ByVal Value As Integer)
            mvarMaxPeriod = Value
        End Set
    End Property

    Public Property PeriodInMultiple() As Integer
        Get
            PeriodInMultiple = mvarPeriodInMultiple
        End Get
        Set(ByVal Value As Integer)
            mvarPeriodInMultiple = Value
        End Set
    End Property

    Public Property UserId() As Integer
        Get
            UserId = mvarUserId
        End Get
        Set(ByVal Value As Integer)
            mvarUserId = Value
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

    Public Property TppType() As Short
        Get
            TppType = mvarTppType
        End Get
        Set(ByVal Value As Short)
            mvarTppType = Value
        End Set
    End Property

    Public Property BrokerRequired() As Short
        Get
            BrokerRequired = mvarBrokerRequired
        End Get
        Set(ByVal Value As Short)
            mvarBrokerRequired = Value
        End Set
    End Property

    Public Property BrokerCommRate() As Decimal
        Get
            BrokerCommRate = mvarBrokerCommRate
        End Get
        Set(ByVal Value As Decimal)
            mvarBrokerCommRate = Value
        End Set
    End Property

    Public Property BrokerCommPLAcNo() As Double
        Get
            BrokerCommPLAcNo = mvarBrokerCommPLAcNo
        End Get
        Set(ByVal Value As Double)
            mvarBrokerCommPLAcNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning DBNull into 0, or into "" for the two
    ''' text columns. IIf evaluates both branches and returns Object, so each value is converted
    ''' implicitly to the property's type. A column whose value cannot convert raises an error that
    ''' is rethrown. The caller must make sure rsMain has at least one row.
    ''' </summary>
    Private Sub FillProperties()
        Try
            Code = IIf(IsDBNull(rsMain.Rows(0).Item("Code")), 0, rsMain.Rows(0).Item("Code"))
            Descriptioin = IIf(IsDBNull(rsMain.Rows(0).Item("Descriptioin")), "", rsMain.Rows(0).Item("Descriptioin"))
            ShortName = IIf(IsDBNull(rsMain.Rows(0).Item("ShortName")), "", rsMain.Rows(0).Item("ShortName"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            MinPrinAmt = IIf(IsDBNull(rsMain.Rows(0).Item("MinPrinAmt")), 0, rsMain.Rows(0).Item("MinPrinAmt"))
            MaxPrinAmt = IIf(IsDBNull(rsMain.Rows(0).Item("MaxPrinAmt")), 0, rsMain.Rows(0).Item("MaxPrinAmt"))
            PrinInMultiple = IIf(IsDBNull(rsMain.Rows(0).Item("PrinInMultiple")), 0, rsMain.Rows(0).Item("PrinInMultiple"))
            MinRecAmt = IIf(IsDBNull(rsMain.Rows(0).Item("MinRecAmt")), 0, rsMain.Rows(0).Item("MinRecAmt"))
            MaxRecAmt = IIf(IsDBNull(rsMain.Rows(0).Item("MaxRecAmt")), 0, rsMain.Rows(0).Item("MaxRecAmt"))
            RecInMultiple = IIf(IsDBNull(rsMain.Rows(0).Item("RecInMultiple")), 0, rsMain.Rows(0).Item("RecInMultiple"))
            MinRate = IIf(IsDBNull(rsMain.Rows(0).Item("MinRate")), 0, rsMain.Rows(0).Item("MinRate"))
            MaxRate = IIf(IsDBNull(rsMain.Rows(0).Item("MaxRate")), 0, rsMain.Rows(0).Item("MaxRate"))
            RateInMultiple = IIf(IsDBNull(rsMain.Rows(0).Item("RateInMultiple")), 0, rsMain.Rows(0).Item("RateInMultiple"))
            MinUnit = IIf(IsDBNull(rsMain.Rows(0).Item("MinUnit")), 0, rsMain.Rows(0).Item("MinUnit"))
            MaxUnit = IIf(IsDBNull(rsMain.Rows(0).Item("MaxUnit")), 0, rsMain.Rows(0).Item("MaxUnit"))
            UnitInMultiple = IIf(IsDBNull(rsMain.Rows(0).Item("UnitInMultiple")), 0, rsMain.Rows(0).Item("UnitInMultiple"))
            PeriodID = IIf(IsDBNull(rsMain.Rows(0).Item("PeriodID")), 0, rsMain.Rows(0).Item("PeriodID"))
            MinPeriod = IIf(IsDBNull(rsMain.Rows(0).Item("MinPeriod")), 0, rsMain.Rows(0).Item("MinPeriod"))
            MaxPeriod = IIf(IsDBNull(rsMain.Rows(0).Item("MaxPeriod")), 0, rsMain.Rows(0).Item("MaxPeriod"))
            PeriodInMultiple = IIf(IsDBNull(rsMain.Rows(0).Item("PeriodInMultiple")), 0, rsMain.Rows(0).Item("PeriodInMultiple"))
            UserId = IIf(IsDBNull(rsMain.Rows(0).Item("UserId")), 0, rsMain.Rows(0).Item("UserId"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised"))
            TppType = IIf(IsDBNull(rsMain.Rows(0).Item("TppType")), 0, rsMain.Rows(0).Item("TppType"))
            BrokerRequired = IIf(IsDBNull(rsMain.Rows(0).Item("BrokerRequired")), 0, rsMain.Rows(0).Item("BrokerRequired"))
            BrokerCommRate = IIf(IsDBNull(rsMain.Rows(0).Item("BrokerCommRate")), 0, rsMain.Rows(0).Item("BrokerCommRate"))
            BrokerCommPLAcNo = IIf(IsDBNull(rsMain.Rows(0).Item("BrokerCommPLAcNo")), 0, rsMain.Rows(0).Item("BrokerCommPLAcNo"))


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties back into row 0, the reverse of FillProperties. A zero number or an
    ''' empty string is stored as DBNull, so a MinRate of 0 is saved as NULL and reads back as 0
    ''' again. Status and Authorised are the only columns whose zero is stored as is. Code is never
    ''' written here, so the key column keeps whatever the row already holds.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr.Item("Descriptioin") = IIf(Descriptioin = "", DBNull.Value, Descriptioin)
            dr.Item("ShortName") = IIf(ShortName = "", DBNull.Value, ShortName)
            dr.Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr.Item("MinPrinAmt") = IIf(MinPrinAmt = 0, DBNull.Value, MinPrinAmt)
            dr.Item("MaxPrinAmt") = IIf(MaxPrinAmt = 0, DBNull.Value, MaxPrinAmt)
            dr.Item("PrinInMultiple") = IIf(PrinInMultiple = 0, DBNull.Value, PrinInMultiple)
            dr.Item("MinRecAmt") = IIf(MinRecAmt = 0, DBNull.Value, MinRecAmt)
            dr.Item("MaxRecAmt") = IIf(MaxRecAmt = 0, DBNull.Value, MaxRecAmt)
            dr.Item("RecInMultiple") = IIf(RecInMultiple = 0, DBNull.Value, RecInMultiple)
            dr.Item("MinRate") = IIf(MinRate = 0, DBNull.Value, MinRate)
            dr.Item("MaxRate") = IIf(MaxRate = 0, DBNull.Value, MaxRate)
            dr.Item("RateInMultiple") = IIf(RateInMultiple = 0, DBNull.Value, RateInMultiple)
            dr.Item("MinUnit") = IIf(MinUnit = 0, DBNull.Value, MinUnit)
            dr.Item("MaxUnit") = IIf(MaxUnit = 0, DBNull.Value, MaxUnit)
            dr.Item("UnitInMultiple") = IIf(UnitInMultiple = 0, DBNull.Value, UnitInMultiple)
            dr.Item("PeriodID") = IIf(PeriodID = 0, DBNull.Value, PeriodID)
            dr.Item("MinPeriod") = IIf(MinPeriod = 0, DBNull.Value, MinPeriod)
            dr.Item("MaxPeriod") = IIf(MaxPeriod = 0, DBNull.Value, MaxPeriod)
            dr.Item("PeriodInMultiple") = IIf(PeriodInMultiple = 0, DBNull.Value, PeriodInMultiple)
            dr.Item("UserId") = IIf(UserId = 0, DBNull.Value, UserId)
            dr.Item("Status") = Status
            dr.Item("Authorised") = Authorised
            dr.Item("TppType") = IIf(TppType = 0, DBNull.Value, TppType)
            dr.Item("BrokerRequired") = IIf(BrokerRequired = 0, DBNull.Value, BrokerRequired)
            dr.Item("BrokerCommRate") = IIf(BrokerCommRate = 0, DBNull.Value, BrokerCommRate)
            dr.Item("BrokerCommPLAcNo") = IIf(BrokerCommPLAcNo = 0, DBNull.Value, BrokerCommPLAcNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer returns a row. With no rows the function exits early
    ''' with its default False. In that case rsMain still becomes the empty table, but the
    ''' properties keep their previous values.
    ''' </summary>
    Public Function GetRecord(pCode As Integer) As Boolean
        Dim objData As CBSData.dThirdPartyProductMaster
        Try
            objData = New CBSData.dThirdPartyProductMaster
            ' The second argument is always passed as an empty string.
            rsMain = objData.GetRecord(pCode, "")
            If rsMain.Rows.Count = 0 Then
                Exit Function
            End If
            FillProperties()
            ' This must run after FillProperties, because the name lookups read mvarAcno and
            ' mvarBrokerCommPLAcNo, which FillProperties has just set.
            FillOtherProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fetches display names only for non-zero account numbers and leaves zero as an empty name.
    ''' Because IIf evaluates both branches, GetAcNameForAcNo is still called with 0 in that case,
    ''' and its result is thrown away.
    ''' </summary>
    Private Sub FillOtherProperties()
        Try
            mvarAcName = IIf(mvarAcno = 0, "", GetAcNameForAcNo(mvarAcno))
            mvarBorkerCommPLAcName = IIf(mvarBrokerCommPLAcNo = 0, "", GetAcNameForAcNo(mvarBrokerCommPLAcNo))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillOtherProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the current property values and returns the data layer's success flag. UpdateMode is
    ''' taken ByRef but is only read.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objData As CBSData.dThirdPartyProductMaster
        Try
            objData = New CBSData.dThirdPartyProductMaster
            ' An update reuses the table from the earlier GetRecord so the existing row is
            ' changed. `Or` evaluates both sides, which has no side effect here.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' GetRecord(0) is used to get a table with the right columns. If code 0 returns no
                ' rows, GetRecord exits before FillProperties, so the values the caller set are
                ' not overwritten, and the row added next becomes row 0, which is the row FillRs
                ' fills.
                GetRecord(0)
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If
            ' Copies the properties into row 0 just before the table goes to the data layer, so
            ' any property changes made after loading are included.
            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            objData = Nothing
            If InsertUpdateRecord = True Then
                ' On success the properties are reloaded from row 0 as the data layer left it,
                ' including Code, which FillRs never sets. FillOtherProperties is not called
                ' again, so AcName and BorkerCommPLAcName keep the values from the last load.
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes straight through to the data object's parameterless GetList and returns its table
    ''' unchanged.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim objData As CBSData.dThirdPartyProductMaster
        Try
            objData = New CBSData.dThirdPartyProductMaster
            GetList = objData.GetList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            objData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Overload that passes pSubtype to the data object's filtered GetList and returns the
    ''' resulting table unchanged.
    ''' </summary>
    Public Function GetList(pSubtype As Integer) As DataTable
        Dim objData As CBSData.dThirdPartyProductMaster
        Try
            objData = New CBSData.dThirdPartyProductMaster
            GetList = objData.GetList(pSubtype)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            objData = Nothing
        End Try

    End Function

End Class
