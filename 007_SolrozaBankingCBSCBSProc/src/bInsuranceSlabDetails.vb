' Keeps one row of insurance slab data in properties and copies it between those properties and a
' DataTable that the dInsuranceSlabDetails data class loads and saves. GetRecord fills rsMain and
' copies its first row into the properties. InsertUpdateRecord copies the properties back into
' rsMain and hands the whole table to the data class. rsMain and dr are shared between these
' calls, so an update reuses whatever table the last GetRecord left. GetList and GetListForDisplay
' just pass through to the data class and never touch that state.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Public Class bInsuranceSlabDetails
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError with the method name, so every rethrown error is tagged with this
    ''' class's full name.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInsuranceSlabDetails"

    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarLimitNumber As Short
    Private mvarSecurityCode As Short
    Private mvarSecuritySrNo As Short
    Private mvarSerialNo As Short
    Private mvarRiskFactor As Short
    Private mvarSlabAmount As Decimal
    Private mvarAdd1 As String
    Private mvarAdd2 As String
    Private mvarCity As String
    Private mvarRemarks As String
    ''' <summary>
    ''' Typed Object so it can hold either a date value or DBNull.Value. FillProperties stores
    ''' DBNull.Value for a null column, and FillRs writes that value back unchanged.
    ''' </summary>
    Private mvarCreatedOn As Object
    Private mvarModifiedOn As Object
    Private mvarFlag As Short
    Private mvarStatus As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer

    ''' <summary>
    ''' Set by GetRecord and reused by InsertUpdateRecord. dr is only a handle to the row that
    ''' FillRs writes.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property

    Public Property LimitNumber() As Short
        Get
            LimitNumber = mvarLimitNumber
        End Get
        Set(ByVal value As Short)
            mvarLimitNumber = value
        End Set
    End Property

    Public Property SecurityCode() As Short
        Get
            SecurityCode = mvarSecurityCode
        End Get
        Set(ByVal value As Short)
            mvarSecurityCode = value
        End Set
    End Property

    Public Property SecuritySrNo() As Short
        Get
            SecuritySrNo = mvarSecuritySrNo
        End Get
        Set(ByVal value As Short)
            mvarSecuritySrNo = value
        End Set
    End Property

    Public Property SerialNo() As Short
        Get
            SerialNo = mvarSerialNo
        End Get
        Set(ByVal value As Short)
            mvarSerialNo = value
        End Set
    End Property

    Public Property RiskFactor() As Short
        Get
            RiskFactor = mvarRiskFactor
        End Get
        Set(ByVal value As Short)
            mvarRiskFactor = value
        End Set
    End Property

    Public Property SlabAmount() As Decimal
        Get
            SlabAmount = mvarSlabAmount
        End Get
        Set(ByVal value As Decimal)
            mvarSlabAmount = value
        End Set
    End Property

    Public Property Add1() As String
        Get
            Add1 = mvarAdd1
        End Get
        Set(ByVal value As String)
            mvarAdd1 = value
        End Set
    End Property

    Public Property Add2() As String
        Get
            Add2 = mvarAdd2
        End Get
        Set(ByVal value As String)
            mvarAdd2 = value
        End Set
    End Property

    Public Property City() As String
        Get
            City = mvarCity
        End Get
        Set(ByVal value As String)
            mvarCity = value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal value As String)
            mvarRemarks = value
        End Set
    End Property

    Public Property CreatedOn() As Object
        Get
            CreatedOn = mvarCreatedOn
        End Get
        Set(ByVal value As Object)
            mvarCreatedOn = value
        End Set
    End Property

    Public Property ModifiedOn() As Object
        Get
            ModifiedOn = mvarModifiedOn
        End Get
        Set(ByVal value As Object)
            mvarModifiedOn = value
        End Set
    End Property

    Public Property Flag() As Short
        Get
            Flag = mvarFlag
        End Get
        Set(ByVal value As Short)
            mvarFlag = value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the "Operator" column in both FillProperties and FillRs.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal value As Integer)
            mvarOperator = value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor = value
        End Set
    End Property

    ''' <summary>
    ''' Reads only Rows(0), so the caller must ensure the table has a row, as GetRecord does by
    ''' checking Rows.Count first. Null numeric columns become 0, null text becomes "", and null
    ''' dates stay DBNull.Value.
    ''' </summary>
    Private Sub FillProperties()
        Try
            ' IIf returns Object, and assigning it to Integer or Short properties relies on Option
            ' Strict Off for the implicit conversion. A column value outside the Short range, for
            ' example 40000 into LimitNumber, throws an OverflowException, which is then wrapped
            ' by the Catch.
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            LimitNumber = IIf(IsDBNull(rsMain.Rows(0).Item("LimitNumber")), 0, rsMain.Rows(0).Item("LimitNumber"))
            SecurityCode = IIf(IsDBNull(rsMain.Rows(0).Item("SecurityCode")), 0, rsMain.Rows(0).Item("SecurityCode"))
            SecuritySrNo = IIf(IsDBNull(rsMain.Rows(0).Item("SecuritySrNo")), 0, rsMain.Rows(0).Item("SecuritySrNo"))
            SerialNo = IIf(IsDBNull(rsMain.Rows(0).Item("SerialNo")), 0, rsMain.Rows(0).Item("SerialNo"))
            RiskFactor = IIf(IsDBNull(rsMain.Rows(0).Item("RiskFactor")), 0, rsMain.Rows(0).Item("RiskFactor"))
            SlabAmount = IIf(IsDBNull(rsMain.Rows(0).Item("SlabAmount")), 0, rsMain.Rows(0).Item("SlabAmount"))
            Add1 = IIf(IsDBNull(rsMain.Rows(0).Item("Add1")), "", rsMain.Rows(0).Item("Add1"))
            Add2 = IIf(IsDBNull(rsMain.Rows(0).Item("Add2")), "", rsMain.Rows(0).Item("Add2"))
            City = IIf(IsDBNull(rsMain.Rows(0).Item("City")), "", rsMain.Rows(0).Item("City"))
            Remarks = IIf(IsDBNull(rsMain.Rows(0).Item("Remarks")), "", rsMain.Rows(0).Item("Remarks"))
            CreatedOn = IIf(IsDBNull(rsMain.Rows(0).Item("CreatedOn")), DBNull.Value, rsMain.Rows(0).Item("CreatedOn"))
            ModifiedOn = IIf(IsDBNull(rsMain.Rows(0).Item("ModifiedOn")), DBNull.Value, rsMain.Rows(0).Item("ModifiedOn"))
            Flag = IIf(IsDBNull(rsMain.Rows(0).Item("Flag")), 0, rsMain.Rows(0).Item("Flag"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses FillProperties. For most numeric fields IIf(x = 0, 0, x) stores the value
    ''' unchanged, so zero is saved as 0. Only BranchCode maps 0 to DBNull, for example BranchCode 0
    ''' gives DBNull while Acno 0 gives 0. Text fields map "" to DBNull, and because Nothing = "" is
    ''' True in VB, Nothing does too.
    ''' </summary>
    Private Sub FillRs()
        Try
            ' Always targets the first row. On the insert path, that is the row just added only
            ' when the zero-key GetRecord returned no rows.
            dr = rsMain.Rows(0)
            dr.Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr.Item("Acno") = IIf(Acno = 0, 0, Acno)
            dr.Item("LimitNumber") = IIf(LimitNumber = 0, 0, LimitNumber)
            dr.Item("SecurityCode") = IIf(SecurityCode = 0, 0, SecurityCode)
            dr.Item("SecuritySrNo") = IIf(SecuritySrNo = 0, 0, SecuritySrNo)
            dr.Item("RiskFactor") = IIf(RiskFactor = 0, 0, RiskFactor)
            dr.Item("SlabAmount") = IIf(SlabAmount = 0, 0, SlabAmount)

            dr.Item("Add1") = IIf(Add1 = "", DBNull.Value, Add1)
            dr.Item("Add2") = IIf(Add2 = "", DBNull.Value, Add2)
            dr.Item("City") = IIf(City = "", DBNull.Value, City)
            dr.Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
            ' IsNothing is False for DBNull.Value, but a stored DBNull still ends up as DBNull in
            ' the row.
            dr.Item("CreatedOn") = IIf(IsNothing(CreatedOn), DBNull.Value, CreatedOn)
            dr.Item("ModifiedOn") = IIf(IsNothing(ModifiedOn), DBNull.Value, ModifiedOn)
            dr.Item("Flag") = IIf(Flag = 0, 0, Flag)
            dr.Item("Status") = Status
            dr.Item("Operator") = IIf(Operator_Renamed = 0, 0, Operator_Renamed)
            dr.Item("Supervisor") = IIf(Supervisor = 0, 0, Supervisor)

            ' Follows the same zero rule as the other numeric keys, so a SerialNo of 0 is saved as
            ' 0.
            dr.Item("SerialNo") = IIf(SerialNo = 0, 0, SerialNo)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the table returned by the data class. It returns True after filling the
    ''' properties when there is at least one row. On False, the properties keep their earlier
    ''' values while rsMain now holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pAcNo As Double, ByVal pLimitNumber As Short, ByVal pSecurityCode As Short, ByVal pSecuritySrNo As Short, ByVal pSerialNo As Short) As Boolean
        Dim lObj As dInsuranceSlabDetails
        lObj = New dInsuranceSlabDetails
        Try
            rsMain = lObj.GetRecord(pAcNo, pLimitNumber, pSecurityCode, pSecuritySrNo, pSerialNo, Nothing)
            ' When several rows match, only the first is copied into the properties.
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            lObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The result is whatever the data class's InsertUpdateRecord returns for the table. UpdateMode
    ''' is passed ByRef but is not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim lObj As dInsuranceSlabDetails
        lObj = New dInsuranceSlabDetails
        Try
            ' On Insert, or when nothing has been loaded yet, this reloads rsMain through
            ' GetRecord with zero keys so that NewRow has the table's columns. If that call does
            ' find a row, FillProperties overwrites the caller's property values before FillRs
            ' copies them.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                GetRecord(0, 0, 0, 0, 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' On the update path, FillRs overwrites Rows(0) of the table from the last
            ' GetRecord. If that GetRecord found no row, the table is empty, and Rows(0)
            ' throws, reported through LANVOVEXError as a FillRs error.
            FillRs()
            ' The whole table is passed, so its row states decide what the data class saves.
            Return lObj.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            lObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the slabs for one account, limit and security as a table. Errors are rethrown
    ''' through LANVOVEXError under this method's name.
    ''' </summary>
    Public Function GetList(ByVal pAcNo As Double, ByVal pLimitNumber As Short, ByVal pSecurityCode As Short, ByVal pSecuritySrNo As Short) As DataTable
        Dim lObj As dInsuranceSlabDetails
        Dim lRs As DataTable
        lObj = New dInsuranceSlabDetails
        Try
            ' The arguments are passed unchanged; no row-count check or property fill happens
            ' here.
            lRs = lObj.GetList(pAcNo, pLimitNumber, pSecurityCode, pSecuritySrNo)
            Return lRs
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", g_modName)
        Finally
            lObj = Nothing
            ' Clearing lRs in Finally does not affect the caller, since Return has already taken
            ' the table reference.
            lRs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same shape and error handling as GetList, but it calls the data class's display query with
    ''' the same four keys.
    ''' </summary>
    Public Function GetListForDisplay(ByVal pAcNo As Double, ByVal pLimitNumber As Short, ByVal pSecurityCode As Short, ByVal pSecuritySrNo As Short) As DataTable
        Dim lObj As dInsuranceSlabDetails
        Dim lRs As DataTable
        lObj = New dInsuranceSlabDetails
        Try
            lRs = lObj.GetListForDisplay(pAcNo, pLimitNumber, pSecurityCode, pSecuritySrNo)
            Return lRs
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForDisplay", g_modName)
        Finally
            lObj = Nothing
            lRs = Nothing
        End Try
    End Function
End Class
