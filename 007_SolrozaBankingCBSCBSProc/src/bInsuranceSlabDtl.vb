' Business-layer object for one insurance slab detail row. It keeps the row's columns as
' properties and moves them to and from a DataTable obtained from dInsuranceSlabDtl. GetRecord
' loads a table into rsMain and copies its first row into the properties through FillProperties.
' InsertUpdateRecord reloads or prepares rsMain, writes the properties back with FillRs, hands the
' table to the data layer and then refreshes the properties from it. GetList returns a table
' without touching this object's state, and GetRecordAll fills InsuranceSlabDtlColl instead.
' Passing blnByCustNo or blnCstSecurityLine switches the data-layer call to its longer overload.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums.ModuleMain
Imports Solroza.Banking.CBS.CBSData

Public Class bInsuranceSlabDtl
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name handed to LANVOVEXError, together with the method name, whenever a method wraps
    ''' and rethrows an exception.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInsuranceSlabDtl"


    ''' <summary>
    ''' Created afresh and filled only by GetRecordAll; the other methods work on rsMain and the
    ''' properties instead.
    ''' </summary>
    Public InsuranceSlabDtlColl As bInsuranceSlablDtlColl
    ''' <summary>
    ''' Table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord. Both fill methods
    ''' read or write its first row only, so it must hold at least one row before either runs.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs writes into. InsertUpdateRecord also points it at the row it appends in
    ''' Update mode, but FillRs then resets it to row 0.
    ''' </summary>
    Private dr As DataRow
    Private mvarBranchCode As Integer 'local copy
    Private mvarAcno As Double 'local copy
    Private mvarLimitNumber As Short 'local copy
    Private mvarSecurityCode As Short 'local copy
    Private mvarSecuritySrNo As Short 'local copy
    Private mvarSerialNo As Short 'local copy
    Private mvarRiskFactor As Short 'local copy
    Private mvarSlabAmount As Decimal 'local copy
    Private mvarAdd1 As String
    Private mvarAdd2 As String 'local copy
    Private mvarCity As String 'local copy
    Private mvarRemarks As String 'local copy
    Private mvarFlag As Integer 'local copy
    Private mvarDummyNodeId As Short 'local copy
    Private mvarCustNo As Integer 'local copy
    Private mvarCustSecLineNo As Integer


#Region "Class Properties"
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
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
    Public Property LimitNumber() As Short
        Get
            LimitNumber = mvarLimitNumber
        End Get
        Set(ByVal Value As Short)
            mvarLimitNumber = Value
        End Set
    End Property
    Public Property SecuritySrNo() As Short
        Get
            SecuritySrNo = mvarSecuritySrNo
        End Get
        Set(ByVal Value As Short)
            mvarSecuritySrNo = Value
        End Set
    End Property
    Public Property SerialNo() As Short
        Get
            SerialNo = mvarSerialNo
        End Get
        Set(ByVal Value As Short)
            mvarSerialNo = Value
        End Set
    End Property
    Public Property RiskFactor() As Short
        Get
            RiskFactor = mvarRiskFactor
        End Get
        Set(ByVal Value As Short)
            mvarRiskFactor = Value
        End Set
    End Property
    Public Property SlabAmount() As Decimal
        Get
            SlabAmount = mvarSlabAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarSlabAmount = Value
        End Set
    End Property
    Public Property Add2() As String
        Get
            Add2 = mvarAdd2
        End Get
        Set(ByVal Value As String)
            mvarAdd2 = Value
        End Set
    End Property
    Public Property Add1() As String
        Get
            Add1 = mvarAdd1
        End Get
        Set(ByVal Value As String)
            mvarAdd1 = Value
        End Set
    End Property
    Public Property City() As String
        Get
            City = mvarCity
        End Get
        Set(ByVal Value As String)
            mvarCity = Value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property
    Public Property Flag() As Integer
        Get
            Flag = mvarFlag
        End Get
        Set(ByVal Value As Integer)
            mvarFlag = Value
        End Set
    End Property
    Public Property DummyNodeId() As Short
        Get
            DummyNodeId = mvarDummyNodeId
        End Get
        Set(ByVal Value As Short)
            mvarDummyNodeId = Value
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
    Public Property SecurityCode() As Short
        Get
            SecurityCode = mvarSecurityCode
        End Get
        Set(ByVal Value As Short)
            mvarSecurityCode = Value
        End Set
    End Property
    Public Property CustSecLineNo() As Integer
        Get
            CustSecLineNo = mvarCustSecLineNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustSecLineNo = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning each DBNull into 0 for numbers or an
    ''' empty string for text, so callers never see DBNull. For example, a NULL Remarks column gives
    ''' an empty Remarks. Column LimitNo feeds LimitNumber and DummyNode feeds DummyNodeId.
    ''' </summary>
    Private Sub FillProperties()
        Try
            ' IIf evaluates both branches, so the column is read even when it is DBNull; only the
            ' chosen value is converted to the property's type.
            Me.BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            Me.Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            Me.LimitNumber = IIf(IsDBNull(rsMain.Rows(0).Item("LimitNo")), 0, rsMain.Rows(0).Item("LimitNo"))
            Me.SecurityCode = IIf(IsDBNull(rsMain.Rows(0).Item("SecurityCode")), 0, rsMain.Rows(0).Item("SecurityCode"))
            Me.SecuritySrNo = IIf(IsDBNull(rsMain.Rows(0).Item("SecuritySrNo")), 0, rsMain.Rows(0).Item("SecuritySrNo"))
            Me.SerialNo = IIf(IsDBNull(rsMain.Rows(0).Item("SerialNo")), 0, rsMain.Rows(0).Item("SerialNo"))
            Me.RiskFactor = IIf(IsDBNull(rsMain.Rows(0).Item("RiskFactor")), 0, rsMain.Rows(0).Item("RiskFactor"))
            Me.SlabAmount = IIf(IsDBNull(rsMain.Rows(0).Item("SlabAmount")), 0, rsMain.Rows(0).Item("SlabAmount"))
            Me.Add1 = IIf(IsDBNull(rsMain.Rows(0).Item("Add1")), "", rsMain.Rows(0).Item("Add1"))
            Me.Add2 = IIf(IsDBNull(rsMain.Rows(0).Item("Add2")), "", rsMain.Rows(0).Item("Add2"))
            Me.City = IIf(IsDBNull(rsMain.Rows(0).Item("City")), "", rsMain.Rows(0).Item("City"))
            Me.Remarks = IIf(IsDBNull(rsMain.Rows(0).Item("Remarks")), "", rsMain.Rows(0).Item("Remarks"))
            Me.Flag = IIf(IsDBNull(rsMain.Rows(0).Item("Flag")), 0, rsMain.Rows(0).Item("Flag"))
            Me.DummyNodeId = IIf(IsDBNull(rsMain.Rows(0).Item("DummyNode")), 0, rsMain.Rows(0).Item("DummyNode"))
            Me.CustNo = IIf(IsDBNull(rsMain.Rows(0).Item("CustNo")), 0, rsMain.Rows(0).Item("CustNo"))
            Me.CustSecLineNo = IIf(IsDBNull(rsMain.Rows(0).Item("CustSecLineNo")), 0, rsMain.Rows(0).Item("CustSecLineNo"))


        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillProperties", g_modName)
        End Try

    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: writes the properties into row 0 of rsMain, storing DBNull for 0
    ''' or empty values so unset fields are saved as NULL. SecurityCode, SlabAmount, DummyNode and
    ''' CustSecLineNo are written as they stand, so a zero there is stored as 0, not NULL.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)

            ' Example: a BranchCode of 0 becomes DBNull here and comes back as 0 through
            ' FillProperties, so the round trip keeps the value; a BranchCode of 12 is written as
            ' 12.
            dr.Item("BranchCode") = IIf(Me.BranchCode = 0, DBNull.Value, Me.BranchCode)
            dr.Item("Acno") = IIf(Me.Acno = 0, DBNull.Value, Me.Acno)
            dr.Item("LimitNo") = IIf(Me.LimitNumber = 0, DBNull.Value, Me.LimitNumber)
            dr.Item("SecurityCode") = Me.SecurityCode
            dr.Item("SecuritySrNo") = IIf(Me.SecuritySrNo = 0, DBNull.Value, Me.SecuritySrNo)
            dr.Item("SerialNo") = IIf(Me.SerialNo = 0, DBNull.Value, Me.SerialNo)
            dr.Item("RiskFactor") = IIf(Me.RiskFactor = 0, DBNull.Value, Me.RiskFactor)
            dr.Item("SlabAmount") = Me.SlabAmount
            dr.Item("Add1") = IIf(Me.Add1 = "", DBNull.Value, Me.Add1)
            dr.Item("Add2") = IIf(Me.Add2 = "", DBNull.Value, Me.Add2)
            dr.Item("City") = IIf(Me.City = "", DBNull.Value, Me.City)
            dr.Item("Remarks") = IIf(Me.Remarks = "", DBNull.Value, Me.Remarks)
            dr.Item("Flag") = IIf(Me.Flag = 0, DBNull.Value, Me.Flag)
            dr.Item("DummyNode") = Me.DummyNodeId
            dr.Item("CustNo") = IIf(Me.CustNo = 0, DBNull.Value, Me.CustNo)
            dr.Item("CustSecLineNo") = Me.CustSecLineNo

        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillRs", g_modName)
        End Try

    End Sub


    ''' <summary>
    ''' Returns the matching rows from the data layer, or Nothing when none match, so callers must
    ''' test for Nothing rather than for an empty table. The local rsMain hides the field, so this
    ''' call leaves the object's loaded row and properties untouched. IsNewCustSecLine is passed on
    ''' only when blnByCustNo is supplied; otherwise the shorter overload is used.
    ''' </summary>
    Public Function GetList(ByVal Acno_CustNo As Double, ByVal LimitNo_SecId As Short, ByVal SecuritySrNo As Short, ByVal IsDummy As Boolean, Optional ByRef blnByCustNo As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing) As DataTable
        Dim blnIsNewCustSecLine As Boolean

        Try
            Dim objbdMain As New dInsuranceSlabDtl
            Dim rsMain As DataTable

            ' An omitted IsNewCustSecLine leaves the flag False; a supplied value is converted to
            ' Boolean.
            If Not IsNothing(IsNewCustSecLine) Then blnIsNewCustSecLine = IsNewCustSecLine

            If IsNothing(blnByCustNo) Then
                rsMain = objbdMain.GetList(Acno_CustNo, LimitNo_SecId, SecuritySrNo, IsDummy)
            Else
                rsMain = objbdMain.GetList(Acno_CustNo, LimitNo_SecId, SecuritySrNo, IsDummy, blnByCustNo, blnIsNewCustSecLine)
            End If

            If rsMain.Rows.Count > 0 Then
                GetList = rsMain
            Else
                Return Nothing
            End If


        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetList", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Loads the matching record into rsMain. When at least one row comes back, it fills the
    ''' properties from the first row and returns True. With no rows the function returns False, the
    ''' properties keep their earlier values, and rsMain is left holding the empty result.
    ''' </summary>
    Public Function GetRecord(ByVal Acno_CustNo As Double, ByVal LimitNo_SecId As Short, ByVal SecuritySrNo As Short, ByVal SrNo As Short, ByVal IsDummy As Boolean, Optional ByRef blnByCustNo As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing) As Boolean
        Dim blnIsNewCustSecLine As Boolean

        Try
            Dim objbInsuranceSlabDtl As New dInsuranceSlabDtl

            If Not IsNothing(IsNewCustSecLine) Then blnIsNewCustSecLine = IsNewCustSecLine


            If IsNothing(blnByCustNo) Then
                Me.rsMain = objbInsuranceSlabDtl.GetRecord(Acno_CustNo, LimitNo_SecId, SecuritySrNo, SrNo, IsDummy)
            Else
                Me.rsMain = objbInsuranceSlabDtl.GetRecord(Acno_CustNo, LimitNo_SecId, SecuritySrNo, SrNo, IsDummy, blnByCustNo, blnIsNewCustSecLine)
            End If

            If rsMain.Rows.Count > 0 Then
                Me.FillProperties()
                GetRecord = True
            End If

        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecord", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Fills a new InsuranceSlabDtlColl through its GetRecords method, replacing any earlier
    ''' collection, and always returns Nothing, so callers read the collection field rather than the
    ''' result. It has no customer-number path.
    ''' </summary>
    Public Function GetRecordAll(ByRef Acno As Double, ByRef LimitNo As Short, ByRef SecuritySrNo As Short, ByRef blnForUpdate As Boolean, ByRef IsDummy As Boolean)
        InsuranceSlabDtlColl = New bInsuranceSlablDtlColl
        InsuranceSlabDtlColl.GetRecords(Acno, LimitNo, SecuritySrNo, blnForUpdate, IsDummy)
        GetRecordAll = Nothing
    End Function

    ''' <summary>
    ''' Saves the current properties through the data layer and returns the data layer's result. In
    ''' Update mode the record is first reloaded with GetRecord. When a row is found, that call also
    ''' overwrites the properties from the row before FillRs runs, and a new row is then appended.
    ''' In other modes rsMain is replaced by the data layer's GetRecord result. After the save,
    ''' FillProperties rereads row 0, so a Flag of 0 saved as NULL reads back as 0.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum, ByVal IsDummy As Boolean, Optional ByRef blnCstSecurityLine As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing) As Boolean
        Dim bResult As Boolean
        Dim blnIsNewCustSecLine As Boolean

        Try
            Dim objInsuranceSlabDtl As New dInsuranceSlabDtl
            If Not IsNothing(IsNewCustSecLine) Then blnIsNewCustSecLine = IsNewCustSecLine

            ' Ensures rsMain is not Nothing before either branch below runs; both branches then
            ' assign it again from the data layer.
            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If

            If UpdateMode = DataUpdateEnum.Update Then
                If IsNothing(blnCstSecurityLine) Then
                    Me.GetRecord(Me.Acno, Me.LimitNumber, Me.SecuritySrNo, Me.SerialNo, IsDummy)
                Else
                    ' On the customer-security path the record is looked up by CustNo with zero
                    ' limit, security and serial numbers, and IsNewCustSecLine is not passed on
                    ' here.
                    Me.GetRecord(Me.CustNo, 0, 0, 0, IsDummy, blnCstSecurityLine)
                End If

                ' The appended row is new, but FillRs writes into row 0, which is the reloaded
                ' record whenever GetRecord found one.
                Me.dr = rsMain.NewRow
                rsMain.Rows.Add(Me.dr)
            Else
                If IsNothing(blnCstSecurityLine) Then

                    Me.rsMain = objInsuranceSlabDtl.GetRecord(Me.Acno, Me.LimitNumber, Me.SecuritySrNo, Me.SerialNo, IsDummy)

                Else
                    ' Here the later keys come from SecurityCode, SecuritySrNo and SerialNo,
                    ' whereas the Update branch passes zeros. CustNo goes in the position that
                    ' GetList and GetRecord name Acno_CustNo.
                    Me.rsMain = objInsuranceSlabDtl.GetRecord(Me.CustNo, Me.SecurityCode, Me.SecuritySrNo, Me.SerialNo, IsDummy, blnCstSecurityLine, blnIsNewCustSecLine)
                End If
            End If

            Call FillRs()

            ' The longer data-layer overload is used only when blnCstSecurityLine is supplied,
            ' matching the lookup chosen above.
            If IsNothing(blnCstSecurityLine) Then
                bResult = objInsuranceSlabDtl.InsertUpdateRecord(Me.rsMain, IsDummy)
            Else
                bResult = objInsuranceSlabDtl.InsertUpdateRecord(Me.rsMain, IsDummy, blnCstSecurityLine)
            End If

            ' Runs whatever bResult is, so the properties are refreshed from rsMain after every
            ' save attempt that does not throw.
            Call FillProperties()
            Return bResult

        Catch exc As Exception
            Throw LANVOVEXError(exc, "InsertUpdateRecord", g_modName)
        End Try

    End Function


End Class
