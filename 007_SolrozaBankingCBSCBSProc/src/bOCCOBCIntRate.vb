' Loads, validates and saves one row of the interest-rate table through the dOCCOBCIntRate data
' layer, keeping each column in a private field exposed as a property. GetRecord and
' GetRecordOnAuto fill the shared rsMain table and copy its first row into the properties with
' FillProperties. InsertUpdateRecord does the reverse with FillRs and then hands rsMain to the
' data layer. For an update, rsMain must already hold a loaded row, so a successful load has to
' come first. fAuthoReject chains these steps: it loads by Auto, stamps the authorisation fields
' and writes the row back.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bOCCOBCIntRate
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    ''' <summary>
    ''' Passed with each method name to LANVOVEXError, so a wrapped exception shows which class and
    ''' method raised it.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bOCCOBCIntRate"

    Private mvarBranchCode As Integer 'local copy
    Private mvarBillType As Short 'local copy
    ''' <summary>
    ''' Held as Object so it can carry a date or DBNull.Value; FillRs writes it to the row only when
    ''' IsDate accepts it.
    ''' </summary>
    Private mvarAdditionDate As Object 'local copy
    Private mvarEffectiveDate As Object 'local copy
    Private mvarIntRate As Decimal 'local copy
    Private mvarIsBackDated As Short 'local copy
    Private mvarIsEffectApplied As Short 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarAuto As Integer 'local copy
    Private mvarStatus As Integer 'local copy
    Private mvarAuthoNode As Integer 'local copy
    Private mvarEntryNode As Integer 'local copy
    Private mvarAuthoDate As Object 'local copy
    ''' <summary>
    ''' Written to Authorised by fAuthoReject whether the record is being authorised or rejected;
    ''' Status is what tells the two apart.
    ''' </summary>
    Const vcYesFlag As Byte = 1


    ''' <summary>
    ''' Shared by the load, fill and save methods; FillProperties and FillRs touch only Rows(0), so
    ''' the table must have at least one row before either runs.
    ''' </summary>
    Dim rsMain As System.Data.DataTable
    ''' <summary>
    ''' Set by FillRs to row 0 of rsMain; in the Insert path that is the blank row just added.
    ''' </summary>
    Dim dr As System.Data.DataRow


    ''' <summary>
    ''' Rebuilt by IsValid, which clears it and then appends one message per failed check.
    ''' </summary>
    Public ErrorStr As String
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property BillType() As Short
        Get
            BillType = mvarBillType
        End Get
        Set(ByVal Value As Short)
            mvarBillType = Value
        End Set
    End Property

    Public Property AdditionDate() As Object
        Get
            AdditionDate = mvarAdditionDate
        End Get
        Set(ByVal Value As Object)
            mvarAdditionDate = Value
        End Set
    End Property

    Public Property EffectiveDate() As Object
        Get
            EffectiveDate = mvarEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarEffectiveDate = Value
        End Set
    End Property

    Public Property IntRate() As Decimal
        Get
            IntRate = mvarIntRate
        End Get
        Set(ByVal Value As Decimal)
            mvarIntRate = Value
        End Set
    End Property

    Public Property IsBackDated() As Short
        Get
            IsBackDated = mvarIsBackDated
        End Get
        Set(ByVal Value As Short)
            mvarIsBackDated = Value
        End Set
    End Property

    Public Property IsEffectApplied() As Short
        Get
            IsEffectApplied = mvarIsEffectApplied
        End Get
        Set(ByVal Value As Short)
            mvarIsEffectApplied = Value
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

    ''' <summary>
    ''' Backed by the "Operator" column in FillProperties and FillRs.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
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

    ''' <summary>
    ''' Backed by the "Auto" column, which GetRecordOnAuto and fAuthoReject use as the row key.
    ''' </summary>
    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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

    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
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

    Public Property AuthoDate() As Object
        Get
            AuthoDate = mvarAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning DBNull into 0 for numbers and leaving
    ''' dates as DBNull; "status" still finds a "Status" column because DataTable column lookup
    ''' ignores case by default.
    ''' </summary>
    Private Sub FillProperties()

        Try
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            BillType = IIf(IsDBNull(rsMain.Rows(0).Item("BillType")), 0, rsMain.Rows(0).Item("BillType"))
            AdditionDate = IIf(IsDBNull(rsMain.Rows(0).Item("AdditionDate")), DBNull.Value, rsMain.Rows(0).Item("AdditionDate"))
            EffectiveDate = IIf(IsDBNull(rsMain.Rows(0).Item("EffectiveDate")), DBNull.Value, rsMain.Rows(0).Item("EffectiveDate"))
            IntRate = IIf(IsDBNull(rsMain.Rows(0).Item("IntRate")), 0, rsMain.Rows(0).Item("IntRate"))
            IsBackDated = IIf(IsDBNull(rsMain.Rows(0).Item("IsBackDated")), 0, rsMain.Rows(0).Item("IsBackDated"))
            IsEffectApplied = IIf(IsDBNull(rsMain.Rows(0).Item("IsEffectApplied")), 0, rsMain.Rows(0).Item("IsEffectApplied"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised"))
            AutoID = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("status")), 0, rsMain.Rows(0).Item("status"))
            AuthoNode = IIf(IsDBNull(rsMain.Rows(0).Item("AuthoNode")), 0, rsMain.Rows(0).Item("AuthoNode"))
            EntryNode = IIf(IsDBNull(rsMain.Rows(0).Item("EntryNode")), 0, rsMain.Rows(0).Item("EntryNode"))
            ' A null AuthoDate becomes an empty string here; FillRs turns it back into DBNull
            ' because IsDate rejects "".
            AuthoDate = IIf(IsDBNull(rsMain.Rows(0).Item("AuthoDate")), "", rsMain.Rows(0).Item("AuthoDate"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Inverse of FillProperties: every numeric property equal to 0 is written as DBNull, so 0 and
    ''' null do not survive a round trip apart; for example IntRate 0 is saved as null and reloaded
    ''' as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("BillType") = IIf(BillType = 0, DBNull.Value, BillType)
            If Not IsDate(AdditionDate) Then
                dr("AdditionDate") = DBNull.Value
            Else
                dr("AdditionDate") = AdditionDate
            End If

            If Not IsDate(EffectiveDate) Then
                dr("EffectiveDate") = DBNull.Value
            Else
                dr("EffectiveDate") = EffectiveDate
            End If
            dr("IntRate") = IIf(IntRate = 0, DBNull.Value, IntRate)
            dr("IsBackDated") = IIf(IsBackDated = 0, DBNull.Value, IsBackDated)
            dr("IsEffectApplied") = IIf(IsEffectApplied = 0, DBNull.Value, IsEffectApplied)
            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            dr("Auto") = IIf(AutoID = 0, DBNull.Value, AutoID)
            dr("Status") = IIf(Status = 0, DBNull.Value, Status)
            If Not IsDate(AuthoDate) Then
                dr("AuthoDate") = DBNull.Value
            Else
                dr("AuthoDate") = AuthoDate
            End If
            dr("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
            dr("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    Public Sub SaveAll()

    End Sub
    ''' <summary>
    ''' Returns True only when the data layer returns a table with at least one row; otherwise the
    ''' properties keep their previous values and the result is False.
    ''' </summary>
    Public Function GetRecord(ByVal pBillType As EnumClass.EnOCCOBCBaseType, Optional ByVal pwrkDate As Object = Nothing) As Boolean
        Dim DAL As dOCCOBCIntRate = Nothing
        GetRecord = False
        Try
            DAL = New dOCCOBCIntRate
            rsMain = DAL.GetRecord(pBillType, pwrkDate)
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count = 0 Then
                Else
                    FillProperties()
                    GetRecord = True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            DAL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Looks the row up by its Auto value and fills the properties from the first row found; the
    ''' result is True only when a row came back.
    ''' </summary>
    Public Function GetRecordOnAuto(ByRef pAuto As Integer) As Boolean
        Dim DAL As dOCCOBCIntRate = Nothing
        Try
            DAL = New dOCCOBCIntRate
            rsMain = DAL.GetRecordOnAuto(pAuto)
            If rsMain.Rows.Count = 0 Then
            Else
                FillProperties()
                GetRecordOnAuto = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordOnAuto", g_modName)
        Finally
            DAL = Nothing
        End Try
    End Function


    ''' <summary>
    ''' For Insert, rsMain is replaced by an empty table with the row layout and one blank row; for
    ''' Update, the row loaded earlier is refilled. Either way the data layer's result is returned.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim DAL As dOCCOBCIntRate = Nothing
        Try
            DAL = New dOCCOBCIntRate
            If (UpdateMode = EnumClass.DataUpdateEnum.Insert) Then
                ' The "where 1 = 2" predicate matches no rows, so the query yields only the column
                ' schema for the new row.
                rsMain = DAL.GetRecord(EnumClass.EnOCCOBCBaseType.None, , String.Concat(dbHelper.GetSelectQuery("occobcintrate"), " where 1 = 2"))
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                ' With AutoID at 0, FillRs writes DBNull into the Auto column of the new row.
                AutoID = 0
            End If
            FillRs()
            InsertUpdateRecord = DAL.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            DAL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs every check rather than stopping at the first failure. For example, a null
    ''' EffectiveDate, IntRate 0 and BillType 0 give Msg1201, Msg1202 and Msg1203 together with no
    ''' database lookup.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim DAL As dOCCOBCIntRate
        Dim rsTemp As DataTable

        Try
            DAL = New dOCCOBCIntRate
            ErrorStr = ""
            IsValid = True
            If IsDateNull(EffectiveDate) Then
                ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1201")
                IsValid = False
            End If

            If IntRate <= 0 Then
                ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1202")
                IsValid = False
            End If

            If BillType <= 0 Then
                ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1203")
                IsValid = False
            End If

            ' The duplicate check runs only when there is a date and BillType is not zero; any
            ' existing row with the same EffectiveDate and BillType adds Msg1204.
            If Not (IsDateNull(EffectiveDate)) _
                AndAlso BillType <> 0 Then
                rsTemp = DAL.GetRecordOnDate(EffectiveDate, BillType)
                If rsTemp.Rows.Count > 0 Then
                    ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1204")
                    IsValid = False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        Finally
            rsTemp = Nothing
            DAL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns False when no row matches pAuto. Otherwise it stamps the supervisor, date and node,
    ''' sets Status to Authorised or, when pIsRejected is set, to Rejected, and saves through the
    ''' Update path, which keeps the loaded row.
    ''' </summary>
    Public Function fAuthoReject(ByVal pAuto As Integer, ByVal pSupervisor As Integer, ByVal pNodeId As Integer, ByVal PDate As Object, Optional ByVal pIsRejected As Boolean = False) As Boolean
        Try
            If GetRecordOnAuto(pAuto) Then

                Supervisor = pSupervisor
                AuthoDate = PDate
                AuthoNode = pNodeId
                Authorised = vcYesFlag
                Status = EnumClass.FlagStatus.Authorised
                If pIsRejected = True Then
                    Status = EnumClass.FlagStatus.Rejected
                End If
                ' InsertUpdateRecord calls FillRs again, so this copy into the row is repeated
                ' before the save.
                FillRs()
                fAuthoReject = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fAuthoReject ", g_modName)
        End Try

    End Function


End Class
