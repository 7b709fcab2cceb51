' Loads, saves and audits one insurance record attached to a security under an account limit. The
' record is keyed by account number, limit number, security code and security serial number.
' GetRecord pulls the row through dInsuranceDetails into rsMain, copies it into the properties
' with FillProperties and loads the matching slab list. InsertUpdateRecord works the other way: it
' prepares rsMain, logs field changes with RecordChanges on update, writes the properties back
' with FillRs and hands the table to the data layer. rsMain is the state shared by all these
' steps, so an update compares the properties against whatever row GetRecord last loaded on the
' same instance.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bInsuranceDetails : Inherits BusinessCommon
    ''' <summary>
    ''' Error tag passed to LANVOVEXError, so that exceptions from every method are rethrown with this
    ''' class and the failing procedure named.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInsuranceDetails"

    ''' <summary>
    ''' Backing fields for the public properties; Acno, LimitNumber, SecurityCode and SecuritySrNo
    ''' together form the same four-part key that GetRecord takes.
    ''' </summary>
    Private mvarBranchCode As Int32 '4 byte integer
    Private mvarAcno As Double '8 byte float
    Private mvarLimitNumber As Int16 '2 byte integer
    Private mvarSecurityCode As Short
    Private mvarSecuritySrNo As Short
    Private mvarPolicyNo As String
    Private mvarInsCompCode As Short
    Private mvarAgentCode As String
    ''' <summary>
    ''' Held as Object so a date can carry DBNull.Value; FillProperties stores DBNull.Value here
    ''' when the column is null, and RenewalDate, CreatedOn and ModifiedOn follow the same rule.
    ''' </summary>
    Private mvarInsuranceDate As Object
    Private mvarRenewalDate As Object
    Private mvarInsuranceAmount As Decimal
    Private mvarInsPremiumAmount As Decimal
    Private mvarCreatedOn As Object
    Private mvarModifiedOn As Object
    Private mvarFlag As Short
    Private mvarStatus As Short
    Private mvarOperator As Int32
    Private mvarSupervisor As Int32
    ''' <summary>
    ''' Slab rows for the current record, replaced on every GetRecord call; when no record is found
    ''' it is loaded with an all-zero key instead.
    ''' </summary>
    Public InsSlabDetailsList As New DataTable

    ''' <summary>
    ''' Table returned by the data layer; Rows(0) is the row read by FillProperties, written by
    ''' FillRs and compared by RecordChanges, and the whole table is passed to
    ''' dInsuranceDetails.InsertUpdateRecord.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' InsertUpdateRecord points this at a freshly added row, but FillRs always repoints it at
    ''' Rows(0) before writing.
    ''' </summary>
    Private dr As DataRow

    Private mvarInsuranceBy As Short
    Private mvarOldSrNo As Short
    Private mvarOldPolicyNo As String


    ''' <summary>
    ''' Passed unchanged to every change-history entry written by RecordChanges; nothing else in
    ''' this class reads or sets it.
    ''' </summary>
    Public CorrNode As Int32


    Public Property BranchCode() As Int32



        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Int32)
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

    Public Property LimitNumber() As Int16



        Get
            LimitNumber = mvarLimitNumber
        End Get
        Set(ByVal Value As Int16)
            mvarLimitNumber = Value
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

    Public Property InsPremiumAmount() As Decimal



        Get
            InsPremiumAmount = mvarInsPremiumAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarInsPremiumAmount = Value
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

    Public Property Flag() As Short



        Get
            Flag = mvarFlag
        End Get
        Set(ByVal Value As Short)
            mvarFlag = Value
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
    ''' Maps to the Operator column; RecordChanges also passes it as the user on every
    ''' change-history entry.
    ''' </summary>
    Public Property Operator_Renamed() As Int32



        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Int32)
            mvarOperator = Value
        End Set

    End Property

    Public Property Supervisor() As Int32



        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Int32)
            mvarSupervisor = Value
        End Set

    End Property

    Public Property InsuranceBy() As Short
        Get
            InsuranceBy = mvarInsuranceBy
        End Get
        Set(ByVal Value As Short)
            mvarInsuranceBy = Value
        End Set
    End Property

    Public Property OldSrNo() As Short
        Get
            OldSrNo = mvarOldSrNo
        End Get
        Set(ByVal Value As Short)
            mvarOldSrNo = Value
        End Set
    End Property

    Public Property OldPolicyNo() As String
        Get
            OldPolicyNo = mvarOldPolicyNo
        End Get
        Set(ByVal Value As String)
            mvarOldPolicyNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies Rows(0) of rsMain into the properties, turning each DBNull into 0 for numbers, an
    ''' empty string for text and DBNull.Value for the Object dates. It needs rsMain to hold at
    ''' least one row, which GetRecord checks before calling it. IIf evaluates both branches, which
    ''' does no harm here because both only read the row, and the Object result is converted to each
    ''' property's type on assignment.
    ''' </summary>
    Private Sub FillProperties()
        Const C_Proc As String = "FillProperties"
        Try
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            LimitNumber = IIf(IsDBNull(rsMain.Rows(0).Item("LimitNumber")), 0, rsMain.Rows(0).Item("LimitNumber"))
            SecurityCode = IIf(IsDBNull(rsMain.Rows(0).Item("SecurityCode")), 0, rsMain.Rows(0).Item("SecurityCode"))
            SecuritySrNo = IIf(IsDBNull(rsMain.Rows(0).Item("SecuritySrNo")), 0, rsMain.Rows(0).Item("SecuritySrNo"))
            PolicyNo = IIf(IsDBNull(rsMain.Rows(0).Item("PolicyNo")), "", rsMain.Rows(0).Item("PolicyNo"))
            InsCompCode = IIf(IsDBNull(rsMain.Rows(0).Item("InsCompCode")), 0, rsMain.Rows(0).Item("InsCompCode"))
            AgentCode = IIf(IsDBNull(rsMain.Rows(0).Item("AgentCode")), "", rsMain.Rows(0).Item("AgentCode"))
            InsuranceDate = IIf(IsDBNull(rsMain.Rows(0).Item("InsuranceDate")), DBNull.Value, rsMain.Rows(0).Item("InsuranceDate"))
            RenewalDate = IIf(IsDBNull(rsMain.Rows(0).Item("RenewalDate")), DBNull.Value, rsMain.Rows(0).Item("RenewalDate"))
            InsuranceAmount = IIf(IsDBNull(rsMain.Rows(0).Item("InsuranceAmount")), 0, rsMain.Rows(0).Item("InsuranceAmount"))
            InsPremiumAmount = IIf(IsDBNull(rsMain.Rows(0).Item("InsPremiumAmount")), 0, rsMain.Rows(0).Item("InsPremiumAmount"))
            CreatedOn = IIf(IsDBNull(rsMain.Rows(0).Item("CreatedOn")), DBNull.Value, rsMain.Rows(0).Item("CreatedOn"))
            ModifiedOn = IIf(IsDBNull(rsMain.Rows(0).Item("ModifiedOn")), DBNull.Value, rsMain.Rows(0).Item("ModifiedOn"))
            Flag = IIf(IsDBNull(rsMain.Rows(0).Item("Flag")), 0, rsMain.Rows(0).Item("Flag"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
            ' Same null rule as the IIf lines, written with DataRow.IsNull.
            If rsMain.Rows(0).IsNull("InsuranceBy") Then
                InsuranceBy = 0
            Else
                InsuranceBy = rsMain.Rows(0).Item("InsuranceBy")
            End If
            OldSrNo = IIf(IsDBNull(rsMain.Rows(0).Item("OldSrNo")), 0, rsMain.Rows(0).Item("OldSrNo"))
            OldPolicyNo = IIf(IsDBNull(rsMain.Rows(0).Item("OldPolicyNo")), "", rsMain.Rows(0).Item("OldPolicyNo"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, C_Proc, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties back into Rows(0), reversing FillProperties: a zero number or an empty
    ''' string becomes DBNull. For example Acno 0 is stored as null, so a null column read in as 0
    ''' goes back out as null. Status, InsuranceBy, OldSrNo and OldPolicyNo are written as they are,
    ''' so a zero or empty value in those is stored as zero or empty rather than null.
    ''' </summary>
    Private Sub FillRs()
        Const C_Proc As String = "FillRs"
        Try
            'Make dr refer to the current row in the dataset
            dr = rsMain.Rows(0)
            'Insert all properties in the dataset row
            dr.Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr.Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr.Item("LimitNumber") = IIf(LimitNumber = 0, DBNull.Value, LimitNumber)
            dr.Item("SecurityCode") = IIf(SecurityCode = 0, DBNull.Value, SecurityCode)
            dr.Item("SecuritySrNo") = IIf(SecuritySrNo = 0, DBNull.Value, SecuritySrNo)
            dr.Item("PolicyNo") = IIf(PolicyNo = "", DBNull.Value, PolicyNo)
            dr.Item("InsCompCode") = IIf(InsCompCode = 0, DBNull.Value, InsCompCode)
            dr.Item("AgentCode") = IIf(AgentCode = "", DBNull.Value, AgentCode)
            ' Converting the Object date to a column value is left to GetDateForDB.
            dr.Item("InsuranceDate") = GetDateForDB(InsuranceDate)
            dr.Item("RenewalDate") = GetDateForDB(RenewalDate)
            dr.Item("InsuranceAmount") = IIf(InsuranceAmount = 0, DBNull.Value, InsuranceAmount)
            dr.Item("InsPremiumAmount") = IIf(InsPremiumAmount = 0, DBNull.Value, InsPremiumAmount)
            ' IsNothing is false for DBNull.Value, so a date loaded as null by FillProperties
            ' passes through unchanged; only a property that was never set becomes DBNull here.
            dr.Item("CreatedOn") = IIf(IsNothing(CreatedOn), DBNull.Value, CreatedOn)
            dr.Item("ModifiedOn") = IIf(IsNothing(ModifiedOn), DBNull.Value, ModifiedOn)
            dr.Item("Flag") = IIf(Flag = 0, DBNull.Value, Flag)
            dr.Item("Status") = Status
            dr.Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr.Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr.Item("InsuranceBy") = InsuranceBy
            dr.Item("OldSrNo") = OldSrNo
            dr.Item("OldPolicyNo") = OldPolicyNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, C_Proc, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record for the four-part key and returns True when a row exists. When no row
    ''' matches, the function reaches its end without a Return and yields False, the properties keep
    ''' whatever values they had before, and InsSlabDetailsList is loaded for an all-zero key.
    ''' </summary>
    Public Function GetRecord(ByVal pAcNo As Double, ByVal pLimitNumber As Short,
                              pSecurityCode As Short, pSecuritySrNo As Short) As Boolean
        Const C_Proc As String = "GetRecord"
        Dim obj As dInsuranceDetails
        Try
            obj = New dInsuranceDetails
            rsMain = obj.GetRecord(pAcNo, pLimitNumber, pSecurityCode, pSecuritySrNo)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                ' Uses the key values read back by FillProperties rather than the parameters.
                InsSlabDetailsList = GetInsSlabDetailsList(Acno, LimitNumber, SecurityCode, SecuritySrNo)
                Return True
            Else
                InsSlabDetailsList = GetInsSlabDetailsList(0, 0, 0, 0)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, C_Proc, g_modName)
        Finally
            obj = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Saves the properties and returns the data layer's result. UpdateMode is passed ByRef but is
    ''' not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Const C_Proc As String = "InsertUpdateRecord"
        Dim obj As dInsuranceDetails
        Try
            obj = New dInsuranceDetails
            ' For an insert, or when nothing has been loaded yet, GetRecord is called with zeros
            ' for every key part except SecurityCode to obtain a table with the right columns, and
            ' a new row is appended. FillRs writes to Rows(0), so the appended row only receives
            ' the values when that lookup returned no rows. Or evaluates both tests, which is
            ' harmless because neither has side effects.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0, 0, SecurityCode, 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                ' The creation date is the head-office working date, not the system clock.
                CreatedOn = gWorkingDateOfHO()
            End If
            'now an update operation
            If UpdateMode = DataUpdateEnum.Update Then
                RecordChanges()
            End If
            FillRs()
            ' The whole table, including any added row, goes to the data layer in a single call.
            Return obj.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, C_Proc, g_modName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fetches the slab rows for the given key through bInsuranceSlabDetails.GetListForDisplay;
    ''' only GetRecord calls it.
    ''' </summary>
    Private Function GetInsSlabDetailsList(ByVal pAcNo As Double, ByVal pLimitNumber As Short,
                             pSecurityCode As Short, pSecuritySrNo As Short) As DataTable
        Const C_Proc As String = "GetInsSlabDetailsList"
        Dim obj As bInsuranceSlabDetails
        Try
            obj = New bInsuranceSlabDetails
            Return obj.GetListForDisplay(pAcNo, pLimitNumber, pSecurityCode, pSecuritySrNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, C_Proc, g_modName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the insurance rows for an account, limit and security code straight from the data
    ''' layer, without touching rsMain or the properties.
    ''' </summary>
    Public Function GetInsuranceList(ByVal pAcno As Double, ByVal pLimitNumber As Int16, ByVal pSecurityCode As Int16) As DataTable
        Const C_Proc As String = "GetInsuranceList"
        Try
            Dim obj As New dInsuranceDetails
            Return obj.GetInsuranceList(pAcno, pLimitNumber, pSecurityCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, C_Proc, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Logs each audited field whose stored value in Rows(0) differs from the current property,
    ''' with one AddChanges call per changed field. All calls share a single batch number taken from
    ''' the ChangeHistoryBatchID running number. Every entry gets the branch working date as its
    ''' record date, Operator_Renamed as the user, and CorrNode. The key fields, CreatedOn and
    ''' ModifiedOn are not compared.
    ''' </summary>
    Private Sub RecordChanges()
        Const C_Proc As String = "RecordChanges"
        Dim obj As bChangeHistory
        Dim RunningNumber As Integer
        Dim mobj As bRunningNumbers
        Dim RecOn As Date
        Try
            obj = New bChangeHistory
            mobj = New bRunningNumbers
            ' One number is drawn per call, so all changes saved together share one batch; the
            ' number is drawn even when no field turns out to differ.
            RunningNumber = CInt(mobj.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))
            mobj = Nothing
            ' The result of FetchWorkingDate goes through CDate, so it must be a value that CDate
            ' accepts.
            RecOn = CDate(FetchWorkingDate(BranchCode))
            With rsMain.Rows(0)
                ' A null stored value is treated as empty text, matching FillProperties, so a
                ' column that was null and a property that is still empty count as unchanged.
                If IIf(IsDBNull(.Item("PolicyNo")), "", .Item("PolicyNo")) <> PolicyNo Then
                    obj.AddChanges(BranchCode, RunningNumber, "InsuranceDetails", "PolicyNo", _
                                 .Item("PolicyNo") & "", "Old PolicyNo :" & .Item("PolicyNo") & "", PolicyNo, "New Policy No:" & PolicyNo, Acno,
                                 0, RecOn, Operator_Renamed, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
                End If
                If IIf(IsDBNull(.Item("InsCompCode")), 0, .Item("InsCompCode")) <> InsCompCode Then
                    obj.AddChanges(BranchCode, RunningNumber, "InsuranceDetails", "InsCompCode", _
                                 .Item("InsCompCode") & "", "Old Ins Comp Code:" & .Item("InsCompCode") & "", InsCompCode, "New Ins. Comp Code:" & InsCompCode, Acno,
                                 0, RecOn, Operator_Renamed, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
                End If
                If IIf(IsDBNull(.Item("AgentCode")), "", .Item("AgentCode")) <> AgentCode Then
                    obj.AddChanges(BranchCode, RunningNumber, "InsuranceDetails", "AgentCode", _
                                 .Item("AgentCode") & "", "Old Agent Code:" & .Item("AgentCode") & "", AgentCode, "New Agent Code:" & AgentCode, Acno,
                                 0, RecOn, Operator_Renamed, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
                End If
                ' Whether two dates match, including how nulls are treated, is decided by
                ' CompareDate.
                If Not CompareDate(.Item("InsuranceDate"), InsuranceDate) Then
                    obj.AddChanges(BranchCode, RunningNumber, "InsuranceDetails", "InsuranceDate", _
                                 .Item("InsuranceDate") & "", "Old Insurance Date :" & .Item("InsuranceDate"), InsuranceDate, "New InsuranceDate:" & InsuranceDate, Acno,
                                 0, RecOn, Operator_Renamed, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
                End If
                If Not CompareDate(.Item("RenewalDate"), RenewalDate) Then
                    obj.AddChanges(BranchCode, RunningNumber, "InsuranceDetails", "RenewalDate", _
                                 .Item("RenewalDate") & "", "Old Renewal Date :" & .Item("RenewalDate"), RenewalDate, "New Renewal Date:" & RenewalDate, Acno,
                                 0, RecOn, Operator_Renamed, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
                End If
                ' Example: a stored InsuranceAmount of null with a property of 0 logs nothing,
                ' while a property of 5000 logs an entry whose old value is empty and whose new
                ' value is 5000.
                If IIf(IsDBNull(.Item("InsuranceAmount")), 0, .Item("InsuranceAmount")) <> InsuranceAmount Then
                    obj.AddChanges(BranchCode, RunningNumber, "InsuranceDetails", "InsuranceAmount", _
                                 .Item("InsuranceAmount") & "", "Old Insurance Amount:" & .Item("InsuranceAmount") & "", InsuranceAmount, "New Insurance Amount:" & InsuranceAmount, Acno,
                                 0, RecOn, Operator_Renamed, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
                End If
                If IIf(IsDBNull(.Item("InsPremiumAmount")), 0, .Item("InsPremiumAmount")) <> InsPremiumAmount Then
                    obj.AddChanges(BranchCode, RunningNumber, "InsuranceDetails", "InsPremiumAmount", _
                                 .Item("InsPremiumAmount") & "", "Old Ins. Premium Amount:" & .Item("InsPremiumAmount") & "", InsPremiumAmount, "New Ins. Premium Amount:" & InsPremiumAmount, Acno,
                                 0, RecOn, Operator_Renamed, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
                End If
                If IIf(IsDBNull(.Item("Flag")), 0, .Item("Flag")) <> Flag Then
                    obj.AddChanges(BranchCode, RunningNumber, "InsuranceDetails", "Flag", _
                                 .Item("Flag") & "", "Old Flag:" & .Item("Flag") & "", Flag, "New Flag:" & Flag, Acno,
                                 0, RecOn, Operator_Renamed, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
                End If
                ' The comparison maps a null Status to 0, even though FillRs writes Status as it
                ' is rather than turning 0 into null.
                If IIf(IsDBNull(.Item("Status")), 0, .Item("Status")) <> Status Then
                    obj.AddChanges(BranchCode, RunningNumber, "InsuranceDetails", "Status", _
                                 .Item("Status") & "", "Old Status:" & .Item("Status") & "", Status, "New Status:" & Status, Acno,
                                 0, RecOn, Operator_Renamed, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
                End If
                If IIf(IsDBNull(.Item("Operator")), 0, .Item("Operator")) <> Operator_Renamed Then
                    obj.AddChanges(BranchCode, RunningNumber, "InsuranceDetails", "Operator", _
                                 .Item("Operator") & "", "Old Operator:" & .Item("Operator") & "", Operator_Renamed, "New Operator:" & Operator_Renamed, Acno,
                                 0, RecOn, Operator_Renamed, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
                End If
                If IIf(IsDBNull(.Item("Supervisor")), 0, .Item("Supervisor")) <> Supervisor Then
                    obj.AddChanges(BranchCode, RunningNumber, "InsuranceDetails", "Supervisor", _
                                 .Item("Supervisor") & "", "Old Supervisor:" & .Item("Supervisor") & "", Supervisor, "New Supervisor:" & Supervisor, Acno,
                                 0, RecOn, Operator_Renamed, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
                End If
                If IIf(IsDBNull(.Item("InsuranceBy")), 0, .Item("InsuranceBy")) <> InsuranceBy Then
                    obj.AddChanges(BranchCode, RunningNumber, "InsuranceDetails", "InsuranceBy", _
                                 .Item("InsuranceBy") & "", "Old InsuranceBy:" & .Item("InsuranceBy") & "", InsuranceBy, "New InsuranceBy:" & InsuranceBy, Acno,
                                 0, RecOn, Operator_Renamed, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
                End If
                If IIf(IsDBNull(.Item("OldSrNo")), 0, .Item("OldSrNo")) <> OldSrNo Then
                    obj.AddChanges(BranchCode, RunningNumber, "InsuranceDetails", "OldSrNo", _
                               .Item("OldSrNo") & "", "Old OldSrNo:" & .Item("OldSrNo") & "", OldSrNo, "New OldSrNo:" & OldSrNo, Acno,
                               0, RecOn, Operator_Renamed, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
                End If
                If IIf(IsDBNull(.Item("OldPolicyNo")), "", .Item("OldPolicyNo")) <> OldPolicyNo Then
                    obj.AddChanges(BranchCode, RunningNumber, "InsuranceDetails", "OldPolicyNo", _
                               .Item("OldPolicyNo") & "", "Old OldPolicyNo:" & .Item("OldPolicyNo") & "", OldPolicyNo, "New OldPolicyNo:" & OldPolicyNo, Acno,
                               0, RecOn, Operator_Renamed, 0, 0, CorrNode, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, C_Proc, g_modName)
        Finally
            obj = Nothing
            ' mobj was already cleared after the number was taken; clearing it again here covers
            ' an exception thrown before that point.
            mobj = Nothing
        End Try
    End Sub
End Class
