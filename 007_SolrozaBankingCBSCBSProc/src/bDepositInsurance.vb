' Holds one insurance record tied to an account limit or a customer security line and moves it
' between its properties and the dInsuranceMaster data layer. GetRecord asks the data layer for a
' DataTable, keeps it in rsMain and copies its first row into the properties through
' FillProperties. InsertUpdateRecord goes the other way: it reloads rsMain, or adds a fresh first
' row for an insert, copies the properties into Rows(0) through FillRs, and hands the table back
' to the data layer to save. Pass and Reject forward authorisation calls to the data layer without
' touching the held state. rsMain is kept between calls, and both fill routines depend on it
' having at least one row.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bDepositInsurance
    Inherits BusinessCommon
    ''' <summary>
    ''' Every method below rethrows errors through LANVOVEXError with a routine name and this module
    ''' name.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDepositInsurance"

#Region "Member Properties"

    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarLimitNumber As Short
    Private mvarSecurityCode As Short
    Private mvarSecuritySrNo As Short
    Private mvarPolicyNo As String
    Private mvarInsCompCode As Short
    Private mvarAgentCode As String
    ''' <summary>
    ''' Date fields are typed Object so they can hold DBNull.Value, which FillProperties puts in
    ''' them for a null column and FillRs writes back unchanged.
    ''' </summary>
    Private mvarInsuranceDate As Object
    Private mvarRenewalDate As Object
    Private mvarInsuranceAmount As Decimal
    Private mvarCreatedOn As Object
    Private mvarModifiedOn As Object
    Private mvarStatus As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As String
    Private mvarFlag As Integer
    Private mvarCustNo As Integer
    Private mvarDummyNodeId As Short
    Private mvarCustSecLineNo As Integer
    ''' <summary>
    ''' Table from the last GetRecord or InsertUpdateRecord call; only Rows(0) is ever read or
    ''' written.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs writes into; in insert mode it is first set to the newly created row.
    ''' </summary>
    Private dr As DataRow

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

    Public Property PolicyNo() As String
        Get
            PolicyNo = mvarPolicyNo
        End Get
        Set(ByVal Value As String)
            mvarPolicyNo = Value
        End Set
    End Property

    Public Property InsCompCode() As Short
        Get
            InsCompCode = mvarInsCompCode
        End Get
        Set(ByVal Value As Short)
            mvarInsCompCode = Value
        End Set
    End Property

    Public Property AgentCode() As String
        Get
            AgentCode = mvarAgentCode
        End Get
        Set(ByVal Value As String)
            mvarAgentCode = Value
        End Set
    End Property

    Public Property InsuranceDate() As Object
        Get
            InsuranceDate = mvarInsuranceDate
        End Get
        Set(ByVal Value As Object)
            mvarInsuranceDate = Value
        End Set
    End Property

    Public Property RenewalDate() As Object
        Get
            RenewalDate = mvarRenewalDate
        End Get
        Set(ByVal Value As Object)
            mvarRenewalDate = Value
        End Set
    End Property

    Public Property InsuranceAmount() As Decimal
        Get
            InsuranceAmount = mvarInsuranceAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarInsuranceAmount = Value
        End Set
    End Property

    Public Property CreatedOn() As Object
        Get
            CreatedOn = mvarCreatedOn
        End Get
        Set(ByVal Value As Object)
            mvarCreatedOn = Value
        End Set
    End Property

    Public Property ModifiedOn() As Object
        Get
            ModifiedOn = mvarModifiedOn
        End Get
        Set(ByVal Value As Object)
            mvarModifiedOn = Value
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

    ''' <summary>
    ''' Backed by the database column "Operator"; FillRs writes a value of 0 as DBNull.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Public Property Supervisor() As String
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As String)
            mvarSupervisor = Value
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

    ''' <summary>
    ''' Backed by the database column "DummyNode", not "DummyNodeId".
    ''' </summary>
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
    ''' Copies Rows(0) of rsMain into the properties, turning each null column into 0, an empty
    ''' string, or DBNull.Value for the date fields. For example, a null LimitNo gives LimitNumber
    ''' 0, and a stored 5 gives 5. It throws when rsMain has no rows or lacks one of the named
    ''' columns, and a value too large for a Short, such as 40000 in SecurityCode, fails in CShort;
    ''' both are rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            ' IIf evaluates both branches, so each column is read even when it is null; the null
            ' test only picks which value is converted.
            BranchCode = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode")))
            Acno = CDbl(IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno")))
            LimitNumber = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("LimitNo")), 0, rsMain.Rows(0).Item("LimitNo")))
            SecurityCode = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("SecurityCode")), 0, rsMain.Rows(0).Item("SecurityCode")))
            SecuritySrNo = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("SecuritySrNo")), 0, rsMain.Rows(0).Item("SecuritySrNo")))
            PolicyNo = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("PolicyNo")), "", rsMain.Rows(0).Item("PolicyNo")))
            InsCompCode = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("InsCompCode")), 0, rsMain.Rows(0).Item("InsCompCode")))
            AgentCode = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("AgentCode")), "", rsMain.Rows(0).Item("AgentCode")))
            InsuranceDate = IIf(IsDBNull(rsMain.Rows(0).Item("InsuranceDate")), System.DBNull.Value, rsMain.Rows(0).Item("InsuranceDate"))
            RenewalDate = IIf(IsDBNull(rsMain.Rows(0).Item("RenewalDate")), System.DBNull.Value, rsMain.Rows(0).Item("RenewalDate"))
            InsuranceAmount = CDec(IIf(IsDBNull(rsMain.Rows(0).Item("InsuranceAmount")), 0, rsMain.Rows(0).Item("InsuranceAmount")))
            CreatedOn = IIf(IsDBNull(rsMain.Rows(0).Item("CreatedOn")), System.DBNull.Value, rsMain.Rows(0).Item("CreatedOn"))
            ModifiedOn = IIf(IsDBNull(rsMain.Rows(0).Item("ModifiedOn")), System.DBNull.Value, rsMain.Rows(0).Item("ModifiedOn"))
            Status = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status")))
            Operator_Renamed = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator")))
            Supervisor = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), "", rsMain.Rows(0).Item("Supervisor")))
            Flag = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("Flag")), 0, rsMain.Rows(0).Item("Flag")))
            DummyNodeId = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("DummyNode")), 0, rsMain.Rows(0).Item("DummyNode")))
            CustNo = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("CustNo")), 0, rsMain.Rows(0).Item("CustNo")))
            CustSecLineNo = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("CustSecLineNo")), 0, rsMain.Rows(0).Item("CustSecLineNo")))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties, writing the properties into Rows(0). Empty PolicyNo, AgentCode
    ''' and Supervisor and zero InsCompCode, Operator_Renamed and Flag are stored as DBNull, so a
    ''' real 0 or empty string cannot be saved in those columns. The key columns, Status,
    ''' InsuranceAmount, DummyNode and CustSecLineNo are written as they stand, zero included. For
    ''' example, with AgentCode "" and Status 0, AgentCode becomes DBNull and Status becomes 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr.Item("BranchCode") = mvarBranchCode
            dr.Item("Acno") = mvarAcno
            dr.Item("LimitNo") = mvarLimitNumber
            dr.Item("SecurityCode") = mvarSecurityCode
            dr.Item("SecuritySrNo") = mvarSecuritySrNo
            dr.Item("PolicyNo") = IIf(PolicyNo = "", System.DBNull.Value, PolicyNo)
            dr.Item("InsCompCode") = IIf(InsCompCode = 0, System.DBNull.Value, InsCompCode)
            dr.Item("AgentCode") = IIf(AgentCode = "", System.DBNull.Value, AgentCode)
            dr.Item("InsuranceDate") = InsuranceDate
            dr.Item("RenewalDate") = RenewalDate
            dr.Item("InsuranceAmount") = InsuranceAmount
            ' A property that is Nothing, never loaded or set, becomes DBNull; a DBNull.Value
            ' already loaded by FillProperties passes through as is.
            dr.Item("CreatedOn") = IIf(IsNothing(CreatedOn), System.DBNull.Value, CreatedOn)
            dr.Item("ModifiedOn") = IIf(IsNothing(ModifiedOn), System.DBNull.Value, ModifiedOn)
            dr.Item("Status") = Status
            dr.Item("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
            dr.Item("Supervisor") = IIf(Supervisor = "", System.DBNull.Value, Supervisor)
            dr.Item("Flag") = IIf(Flag = 0, System.DBNull.Value, Flag)
            dr.Item("DummyNode") = DummyNodeId
            dr.Item("CustNo") = mvarCustNo
            dr.Item("CustSecLineNo") = CustSecLineNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' The first two arguments carry either account number and limit number or customer number and
    ''' security id, depending on whether blnByCustNo is supplied. Returns True and loads the
    ''' properties from the first row when the data layer returns any rows. Returns False otherwise
    ''' and leaves the properties as they were, though rsMain is still replaced by the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal Acno_CustNo As Double, ByVal LimitNo_SecId As Short, ByVal SecuritySrNo As Short, ByRef IsDummy As Boolean, Optional ByRef blnByCustNo As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing, Optional ByVal IsforDeposit As Boolean = False) As Boolean
        Dim sKey As String
        Dim blnCstSecurityLine As Boolean
        Dim rsInsuranceMaster As dInsuranceMaster

        rsInsuranceMaster = New dInsuranceMaster
        Try
            ' blnCstSecurityLine stays False when IsNewCustSecLine is omitted, so the customer
            ' path then asks for an existing line.
            If Not IsNothing(IsNewCustSecLine) Then
                blnCstSecurityLine = CBool(IsNewCustSecLine)
            End If

            If IsNothing(blnByCustNo) Then
                ' On the account path the three customer-line arguments are all passed as Nothing.
                rsMain = rsInsuranceMaster.GetRecord(Acno_CustNo, LimitNo_SecId, SecuritySrNo, IsDummy, Nothing, Nothing, Nothing, IsforDeposit)
            Else
                rsMain = rsInsuranceMaster.GetRecord(Acno_CustNo, LimitNo_SecId, SecuritySrNo, IsDummy, blnByCustNo, blnCstSecurityLine, Nothing, IsforDeposit)

            End If

            ' Checked first because FillProperties reads Rows(0) unconditionally.
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            rsInsuranceMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current property values; the caller must set the key properties first, because
    ''' they are used both to load the table and as the values written. A DataUpdateEnum value other
    ''' than Insert takes the update path. blnCstSecurityLine picks the lookup: Nothing uses Acno,
    ''' LimitNumber and SecuritySrNo, anything else uses CustNo. The return value is whatever the
    ''' data layer's InsertUpdateRecord returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum, ByRef IsDummy As Boolean, Optional ByRef blnCstSecurityLine As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing, Optional ByVal IsforDeposit As Boolean = False) As Boolean
        Dim sKey As String
        Dim blnCstSecurityLine1 As Boolean
        Dim IsNew As Boolean
        Dim lgCstSecLineNo As Object
        Dim iLmtNo As Short
        Dim iSecCode As Short
        Dim iSrNo As Short
        Dim rsInsuranceMaster As dInsuranceMaster

        rsInsuranceMaster = New dInsuranceMaster
        Try
            If rsMain Is Nothing Then rsMain = New DataTable
            ' IsNewCustSecLine only affects the update lookup; the insert lookup always passes
            ' False for it.
            If Not IsNothing(IsNewCustSecLine) Then
                blnCstSecurityLine1 = CBool(IsNewCustSecLine)
            End If
            ' The load comes before NewRow so that rsMain has the data layer's columns, which
            ' NewRow copies. The properties are left as the caller set them.
            If UpdateMode = DataUpdateEnum.Insert Then
                If IsNothing(blnCstSecurityLine) Then
                    rsMain = rsInsuranceMaster.GetRecord(Acno, LimitNumber, SecuritySrNo, IsDummy, Nothing, Nothing, Nothing, IsforDeposit)
                Else
                    ' The insert lookup on the customer path uses zeros for security id and serial
                    ' number, so it serves only to obtain the table's columns for NewRow.
                    rsMain = rsInsuranceMaster.GetRecord(CustNo, CShort(0), CShort(0), IsDummy, blnCstSecurityLine, False, Nothing, IsforDeposit)
                End If
                ' The new row is put first, because FillRs writes to Rows(0).
                dr = rsMain.NewRow()
                ' Rows loaded by the lookup stay in the table behind the new row and are handed to
                ' the data layer along with it.
                rsMain.Rows.InsertAt(dr, 0)
            Else
                ' In update mode the row is loaded again from the data layer instead of reusing
                ' rsMain. The customer path here passes SecurityCode where the account path passes
                ' LimitNumber. If nothing is found, FillRs fails on Rows(0) and the error is
                ' rethrown through LANVOVEXError.
                If IsNothing(blnCstSecurityLine) Then
                    rsMain = rsInsuranceMaster.GetRecord(Acno, LimitNumber, SecuritySrNo, IsDummy, Nothing, Nothing, Nothing, IsforDeposit)

                Else
                    rsMain = rsInsuranceMaster.GetRecord(CustNo, SecurityCode, SecuritySrNo, IsDummy, blnCstSecurityLine, blnCstSecurityLine1, Nothing, IsforDeposit)
                End If

            End If

            ' Every mapped column of Rows(0) is overwritten, so in update mode stored values such
            ' as CreatedOn are replaced by whatever the properties now hold.
            FillRs()
            Return rsInsuranceMaster.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            rsInsuranceMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Stateless wrapper that ignores the held properties and rsMain. The data layer call receives
    ''' lgCstSecLineNo ahead of iLmtNo, unlike this method's own parameter order, so any change to
    ''' either signature has to keep that mapping.
    ''' </summary>
    Public Function Pass(ByRef AuthoId As AuthoIDEnum _
                         , ByVal iBranchId As Integer _
                         , ByVal Acno As Double _
                         , ByVal iLmtNo As Short _
                         , ByVal lgCstSecLineNo As Integer _
                         , ByVal iSpr As Integer) As Boolean
        Dim rsInsuranceMaster As New dInsuranceMaster

        Try
            Return rsInsuranceMaster.Pass(AuthoId, iBranchId, Acno, lgCstSecLineNo, iLmtNo, iSpr, Nothing)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", g_modName)
        Finally
            rsInsuranceMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same forwarding as Pass, but with no customer security line argument, so only branch,
    ''' account, limit and supervisor reach the data layer.
    ''' </summary>
    Public Function Reject(ByRef AuthoId As AuthoIDEnum _
                         , ByVal iBranchId As Integer _
                         , ByVal Acno As Double _
                         , ByVal iLmtNo As Short _
                         , ByVal iSpr As Integer) As Boolean
        Dim rsInsuranceMaster As New dInsuranceMaster

        Try
            Return rsInsuranceMaster.Reject(AuthoId, iBranchId, Acno, iLmtNo, iSpr, Nothing)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", g_modName)
        Finally
            rsInsuranceMaster = Nothing
        End Try
    End Function
End Class
