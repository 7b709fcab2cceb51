Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
''' <summary>
''' Business object for one insurance master row, plus its slab details in MyInsSlabDtlColl. Pending
''' edits are kept as rows with IsDummy True, and Pass or Reject settle them in the data layer.
''' </summary>
Public Class bInsuranceMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError with each wrapped error.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInsuranceMaster"

    Private mvarBranchCode As Integer 'local copy
    Private mvarAcno As Double 'local copy
    Private mvarLimitNumber As Short 'local copy
    Private mvarSecurityCode As Short 'local copy
    Private mvarSecuritySrNo As Short 'local copy
    Private mvarPolicyNo As String 'local copy
    Private mvarInsCompCode As Short 'local copy
    Private mvarAgentCode As String 'local copy
    Private mvarInsuranceDate As Object 'local copy
    Private mvarRenewalDate As Object 'local copy
    Private mvarInsuranceAmount As Decimal 'local copy
    Private mvarCreatedOn As Object 'local copy
    Private mvarModifiedOn As Object 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As String 'local copy
    Private mvarFlag As Integer 'local copy
    Private mvarCustNo As Integer 'local copy
    Private mvarDummyNodeId As Short
    Private mvarCustSecLineNo As Integer


    ''' <summary>
    ''' Created with the object and filled by GetRecordAll. Its DummyNodeId is set from this object
    ''' before it loads.
    ''' </summary>
    Public MyInsSlabDtlColl As New bInsuranceSlablDtlColl()

    ''' <summary>
    ''' Holds the table from the last lookup. FillProperties and FillRs only ever use its first row.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property


    '--------------------------------------------------------------
    '   NAME:       Acno
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarAcno
    '   SET:        Sets the value of mvarAcno to the passed
    '               parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property


    '--------------------------------------------------------------
    '   NAME:       LimitNumber
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarLimitNumber
    '   SET:        Sets the value of mvarLimitNumber to the
    '               passed parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
    Public Property LimitNumber() As Short
        Get
            LimitNumber = mvarLimitNumber
        End Get
        Set(ByVal Value As Short)
            mvarLimitNumber = Value
        End Set
    End Property


 
    '--------------------------------------------------------------
    '   NAME:       SecuritySrNo
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarSecuritySrNo
    '   SET:        Sets the value of mvarSecuritySrNo to the
    '               passed parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
    Public Property SecuritySrNo() As Short
        Get
            SecuritySrNo = mvarSecuritySrNo
        End Get
        Set(ByVal Value As Short)
            mvarSecuritySrNo = Value
        End Set
    End Property


    '--------------------------------------------------------------
    '   NAME:       PolicyNo
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarPolicyNo
    '   SET:        Sets the value of mvarPolicyNo to the passed
    '               parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
    Public Property PolicyNo() As String
        Get
            PolicyNo = mvarPolicyNo
        End Get
        Set(ByVal Value As String)
            mvarPolicyNo = Value
        End Set
    End Property


    '--------------------------------------------------------------
    '   NAME:       InsCompCode
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarInsCompCode
    '   SET:        Sets the value of mvarInsCompCode to the
    '               passed parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
    Public Property InsCompCode() As Short
        Get
            InsCompCode = mvarInsCompCode
        End Get
        Set(ByVal Value As Short)
            mvarInsCompCode = Value
        End Set
    End Property


    '--------------------------------------------------------------
    '   NAME:       AgentCode
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarAgentCode
    '   SET:        Sets the value of mvarAgentCode to the passed
    '               parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
    Public Property AgentCode() As String
        Get
            AgentCode = mvarAgentCode
        End Get
        Set(ByVal Value As String)
            mvarAgentCode = Value
        End Set
    End Property


    '--------------------------------------------------------------
    '   NAME:       InsuranceDate
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarInsuranceDate
    '   SET:        Sets the value of mvarInsuranceDate to the
    '               passed parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
    Public Property InsuranceDate() As Object
        Get
            InsuranceDate = mvarInsuranceDate
        End Get
        Set(ByVal Value As Object)
            mvarInsuranceDate = Value
        End Set
    End Property


    '--------------------------------------------------------------
    '   NAME:       RenewalDate
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarRenewalDate
    '   SET:        Sets the value of mvarRenewalDate to the
    '               passed parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
    Public Property RenewalDate() As Object
        Get
            RenewalDate = mvarRenewalDate
        End Get
        Set(ByVal Value As Object)
            mvarRenewalDate = Value
        End Set
    End Property


    '--------------------------------------------------------------
    '   NAME:       InsuranceAmount
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarInsuranceAmount
    '   SET:        Sets the value of mvarInsuranceAmount to the
    '               passed parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
    Public Property InsuranceAmount() As Decimal
        Get
            InsuranceAmount = mvarInsuranceAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarInsuranceAmount = Value
        End Set
    End Property


    '--------------------------------------------------------------
    '   NAME:       CreatedOn
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarCreatedOn
    '   SET:        Sets the value of mvarCreatedOn to the passed
    '               parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
    Public Property CreatedOn() As Object
        Get
            CreatedOn = mvarCreatedOn
        End Get
        Set(ByVal Value As Object)
            mvarCreatedOn = Value
        End Set
    End Property


    '--------------------------------------------------------------
    '   NAME:       ModifiedOn
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarModifiedOn
    '   SET:        Sets the value of mvarModifiedOn to the passed
    '               parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
    Public Property ModifiedOn() As Object
        Get
            ModifiedOn = mvarModifiedOn
        End Get
        Set(ByVal Value As Object)
            mvarModifiedOn = Value
        End Set
    End Property


    '--------------------------------------------------------------
    '   NAME:       Status
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarStatus
    '   SET:        Sets the value of mvarStatus to the passed
    '               parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property


    '--------------------------------------------------------------
    '   NAME:       Operator_Renamed
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarOperator
    '   SET:        Sets the value of mvarOperator to the passed
    '               parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property


    '--------------------------------------------------------------
    '   NAME:       Supervisor
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarSupervisor
    '   SET:        Sets the value of mvarSupervisor to the passed
    '               parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
    Public Property Supervisor() As String
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As String)
            mvarSupervisor = Value
        End Set
    End Property


    '--------------------------------------------------------------
    '   NAME:       Flag
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarFlag
    '   SET:        Sets the value of mvarFlag to the passed
    '               parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
    Public Property Flag() As Integer
        Get
            Flag = mvarFlag
        End Get
        Set(ByVal Value As Integer)
            mvarFlag = Value
        End Set
    End Property


    '--------------------------------------------------------------
    '   NAME:       DummyNodeId
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarDummyNodeId
    '   SET:        Sets the value of mvarDummyNodeId to the
    '               passed parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
    Public Property DummyNodeId() As Short
        Get
            DummyNodeId = mvarDummyNodeId
        End Get
        Set(ByVal Value As Short)
            mvarDummyNodeId = Value
        End Set
    End Property


    '--------------------------------------------------------------
    '   NAME:       CustNo
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarCustNo
    '   SET:        Sets the value of mvarCustNo to the passed
    '               parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property


    '--------------------------------------------------------------
    '   NAME:       SecurityCode
    '--------------------------------------------------------------
    '   TYPE:       Property
    '   GET:        Returns the value contained in mvarSecurityCode
    '   SET:        Sets the value of mvarSecurityCode to the
    '               passed parameter
    '   PARAMETERS: newval : Value to be set
    '--------------------------------------------------------------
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

    '--------------------------------------------------------------
    '   NAME:       FillProperties
    '--------------------------------------------------------------
    '   TYPE:       Private Sub
    '   PURPOSE:    Takes the first record of the RecordSet
    '               rsMain and uses it to fill the object's
    '               property values
    '--------------------------------------------------------------
    Private Sub FillProperties()
        Try

            ' Only Rows(0) is read, so the table must hold at least one row. GetRecord checks this
            ' before calling. IIf evaluates both branches, so each column is read even when NULL.
            ' With Option Strict Off, the value is converted to the property type at run time, and
            ' a value out of Short or Integer range raises an error that LANVOVEXError wraps.
            BranchCode = IIf(IsDBNull(rsMain.Rows(0)("BranchCode")) = True, 0, rsMain.Rows(0)("BranchCode"))
            Acno = IIf(IsDBNull(rsMain.Rows(0)("Acno")) = True, 0, rsMain.Rows(0)("Acno"))
            ' Column LimitNo fills LimitNumber.
            LimitNumber = IIf(IsDBNull(rsMain.Rows(0)("LimitNo")) = True, 0, rsMain.Rows(0)("LimitNo"))
            SecurityCode = IIf(IsDBNull(rsMain.Rows(0)("SecurityCode")) = True, 0, rsMain.Rows(0)("SecurityCode"))
            SecuritySrNo = IIf(IsDBNull(rsMain.Rows(0)("SecuritySrNo")) = True, 0, rsMain.Rows(0)("SecuritySrNo"))
            PolicyNo = IIf(IsDBNull(rsMain.Rows(0)("PolicyNo")) = True, "", rsMain.Rows(0)("PolicyNo"))
            InsCompCode = IIf(IsDBNull(rsMain.Rows(0)("InsCompCode")) = True, 0, rsMain.Rows(0)("InsCompCode"))
            AgentCode = IIf(IsDBNull(rsMain.Rows(0)("AgentCode")) = True, "", rsMain.Rows(0)("AgentCode"))
            InsuranceDate = IIf(IsDBNull(rsMain.Rows(0)("InsuranceDate")) = True, DBNull.Value, rsMain.Rows(0)("InsuranceDate"))
            RenewalDate = IIf(IsDBNull(rsMain.Rows(0)("RenewalDate")) = True, DBNull.Value, rsMain.Rows(0)("RenewalDate"))
            InsuranceAmount = IIf(IsDBNull(rsMain.Rows(0)("InsuranceAmount")) = True, 0, rsMain.Rows(0)("InsuranceAmount"))
            CreatedOn = IIf(IsDBNull(rsMain.Rows(0)("CreatedOn")) = True, DBNull.Value, rsMain.Rows(0)("CreatedOn"))
            ModifiedOn = IIf(IsDBNull(rsMain.Rows(0)("ModifiedOn")) = True, DBNull.Value, rsMain.Rows(0)("ModifiedOn"))
            Status = IIf(IsDBNull(rsMain.Rows(0)("Status")) = True, 0, rsMain.Rows(0)("Status"))
            ' Column Operator fills Operator_Renamed.
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Operator")) = True, 0, rsMain.Rows(0)("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0)("Supervisor")) = True, "", rsMain.Rows(0)("Supervisor"))
            Flag = IIf(IsDBNull(rsMain.Rows(0)("Flag")) = True, 0, rsMain.Rows(0)("Flag"))
            ' Column DummyNode fills DummyNodeId, which GetRecordAll saves and restores around
            ' this load.
            DummyNodeId = IIf(IsDBNull(rsMain.Rows(0)("DummyNode")) = True, 0, rsMain.Rows(0)("DummyNode"))
            CustNo = IIf(IsDBNull(rsMain.Rows(0)("CustNo")) = True, 0, rsMain.Rows(0)("CustNo"))
            CustSecLineNo = IIf(IsDBNull(rsMain.Rows(0)("CustSecLineNo")) = True, 0, rsMain.Rows(0)("CustSecLineNo"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)

        End Try
    End Sub

    '--------------------------------------------------------------
    '   NAME:       FillRs
    '--------------------------------------------------------------
    '   TYPE:       Private Sub
    '   PURPOSE:    Takes the current property values and uses
    '               them to fill the recordset.  Should only be
    '               called from Update
    '--------------------------------------------------------------
    Private Sub FillRs()

        Try

            dr = rsMain.Rows(0)
            ' Key and customer columns are written as they are, so 0 is stored as 0 here, not as
            ' NULL.
            dr("BranchCode") = mvarBranchCode
            dr("Acno") = mvarAcno
            dr("LimitNo") = mvarLimitNumber
            dr("SecurityCode") = mvarSecurityCode
            dr("SecuritySrNo") = mvarSecuritySrNo
            ' PolicyNo, InsCompCode, AgentCode, Operator, Supervisor and Flag map 0 or "" to NULL,
            ' the reverse of FillProperties. A column that held 0 or "" therefore comes back as
            ' NULL after a save.
            dr("PolicyNo") = IIf(PolicyNo = "", DBNull.Value, PolicyNo)
            dr("InsCompCode") = IIf(InsCompCode = 0, DBNull.Value, InsCompCode)
            dr("AgentCode") = IIf(AgentCode = "", DBNull.Value, AgentCode)
            ' InsuranceDate and RenewalDate get no Nothing-to-NULL mapping. FillProperties leaves
            ' them as DBNull.Value when the column was empty.
            dr("InsuranceDate") = InsuranceDate
            dr("RenewalDate") = RenewalDate
            dr("InsuranceAmount") = InsuranceAmount
            dr("CreatedOn") = IIf(IsNothing(CreatedOn) = True, DBNull.Value, CreatedOn)
            dr("ModifiedOn") = IIf(IsNothing(ModifiedOn) = True, DBNull.Value, ModifiedOn)
            dr("Status") = Status
            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr("Supervisor") = IIf(Supervisor = "", DBNull.Value, Supervisor)
            dr("Flag") = IIf(Flag = 0, DBNull.Value, Flag)
            dr("DummyNode") = DummyNodeId
            dr("CustNo") = mvarCustNo
            dr("CustSecLineNo") = CustSecLineNo

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the insurance record and its slab details. Returns the Boolean result of GetRecord
    ''' typed as Object. Without blnForUpdate both are read from the live record. With blnForUpdate
    ''' and IsDummy False, a pending copy is also written.
    ''' </summary>
    Public Function GetRecordAll(ByVal Acno_CustNo As Double, ByVal LimitNo_SecId As Short, ByVal SecuritySrNo As Short, ByVal blnForUpdate As Boolean, ByVal IsDummy As Boolean, Optional ByRef blnByCustNo As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing) As Object
        Dim isSucess As Boolean = False
        Dim dummynode As Short

        Dim blnNewCustSecLine As Boolean
        ' Nothing means False. Any other value is converted to Boolean at run time.
        If Not IsNothing(IsNewCustSecLine) Then
            blnNewCustSecLine = IsNewCustSecLine
        End If
        If blnForUpdate Then
            ' FillProperties inside GetRecord overwrites DummyNodeId with the DummyNode column of
            ' the loaded row. The caller's value is kept here and put back afterwards on both this
            ' object and the slab collection.
            dummynode = DummyNodeId

            If IsNothing(blnByCustNo) Then
                isSucess = GetRecord(Acno_CustNo, LimitNo_SecId, SecuritySrNo, IsDummy)
            Else

                isSucess = GetRecord(Acno_CustNo, LimitNo_SecId, SecuritySrNo, IsDummy, blnByCustNo, blnNewCustSecLine)
            End If


            ' When the record is not found, nothing is written, the slab collection is not loaded,
            ' and False is returned.
            If isSucess = True Then
                'If Not Dummy record exists.
                If Not IsDummy Then
                    ' When the live record was loaded (IsDummy False), it is written back as a new
                    ' row with IsDummy True and Status 2. Later edits then work on that copy,
                    ' while the live row stays as it was until Pass or Reject.
                    Status = 2
                    DummyNodeId = dummynode
                    ' The collection gets the same node id before its GetRecords runs.
                    MyInsSlabDtlColl.DummyNodeId = DummyNodeId
                    If IsNothing(blnByCustNo) Then
                        ' The copy of the record is written before the slabs are loaded.
                        InsertUpdateRecord(1, True)
                        MyInsSlabDtlColl.GetRecords(Acno_CustNo, LimitNo_SecId, SecuritySrNo, blnForUpdate, IsDummy)
                    Else
                        InsertUpdateRecord(1, True, blnByCustNo)
                        MyInsSlabDtlColl.GetRecords(Acno_CustNo, LimitNo_SecId, SecuritySrNo, blnForUpdate, IsDummy, blnByCustNo, blnNewCustSecLine)
                    End If
                End If

                If IsDummy Then
                    DummyNodeId = dummynode
                    MyInsSlabDtlColl.DummyNodeId = DummyNodeId
                    If IsNothing(blnByCustNo) Then
                        MyInsSlabDtlColl.GetRecords(Acno_CustNo, LimitNo_SecId, SecuritySrNo, blnForUpdate, IsDummy)

                    Else

                        MyInsSlabDtlColl.GetRecords(Acno_CustNo, LimitNo_SecId, SecuritySrNo, blnForUpdate, IsDummy, blnByCustNo, blnNewCustSecLine)
                    End If
                End If


            End If
        Else
            ' The read-only path always reads the live record (IsDummy False). It loads the slabs
            ' whether or not the record was found.
            If IsNothing(blnByCustNo) Then
                isSucess = GetRecord(Acno_CustNo, LimitNo_SecId, SecuritySrNo, False)
                MyInsSlabDtlColl.GetRecords(Acno_CustNo, LimitNo_SecId, SecuritySrNo, False, False)
            Else

                isSucess = GetRecord(Acno_CustNo, LimitNo_SecId, SecuritySrNo, False, blnByCustNo, blnNewCustSecLine)
                MyInsSlabDtlColl.GetRecords(Acno_CustNo, LimitNo_SecId, SecuritySrNo, False, False, blnByCustNo, blnNewCustSecLine)

            End If

        End If

        Return isSucess

    End Function

    ''' <summary>
    ''' Fills rsMain and the properties from the first matching row. Returns True only when a row
    ''' was found.
    ''' </summary>
    Public Function GetRecord(ByVal Acno_CustNo As Double, ByVal LimitNo_SecId As Short, ByVal SecuritySrNo As Short, ByRef IsDummy As Boolean, Optional ByRef blnByCustNo As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing, Optional ByVal IsforDeposit As Boolean = False) As Boolean
        Dim blnNewCustSecLine As Boolean
        Dim MyData As New dInsuranceMaster

        Try
            If Not IsNothing(IsNewCustSecLine) Then
                blnNewCustSecLine = IsNewCustSecLine
            End If
            ' Any blnByCustNo other than Nothing switches the data layer to the customer lookup,
            ' and its value is passed on. InsertUpdateRecord passes CustNo in the first position
            ' on that path.
            If IsNothing(blnByCustNo) Then
                ' The seventh data-layer argument is left empty, and IsforDeposit goes in the
                ' eighth.
                rsMain = MyData.GetRecord(Acno_CustNo, LimitNo_SecId, SecuritySrNo, IsDummy, , , , IsforDeposit)
            Else

                rsMain = MyData.GetRecord(Acno_CustNo, LimitNo_SecId, SecuritySrNo, IsDummy, blnByCustNo, blnNewCustSecLine, , IsforDeposit)
            End If
            ' On an empty result this returns False and leaves the properties at their earlier
            ' values. rsMain is still replaced by the empty table, so a FillRs on it would fail at
            ' Rows(0).
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)

        Finally
            MyData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Writes the current properties through FillRs. IsDummy picks which record set the lookup and
    ''' the write go to. blnCstSecurityLine switches to the customer lookup.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum, ByRef IsDummy As Boolean, Optional ByRef blnCstSecurityLine As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing, Optional ByVal IsforDeposit As Boolean = False) As Boolean
        Dim result As Boolean
        Dim blnNewCustSecLine As Boolean
        Dim MyData As New dInsuranceMaster

        Try


            If rsMain Is Nothing Then rsMain = New DataTable
            If Not IsNothing(IsNewCustSecLine) Then
                blnNewCustSecLine = IsNewCustSecLine
            End If
            ' UpdateMode 1 adds a new row. Any other value reloads the stored row and overwrites
            ' its first row.
            If IsNothing(blnCstSecurityLine) Then
                ' On an update, if this lookup returns no rows, FillRs fails at Rows(0) and the
                ' error is raised through LANVOVEXError.
                rsMain = MyData.GetRecord(Acno, LimitNumber, SecuritySrNo, IsDummy, , , , IsforDeposit)
            ElseIf UpdateMode = 1 Then
                rsMain = MyData.GetRecord(CustNo, 0, 0, IsDummy, blnCstSecurityLine, False, , IsforDeposit)
            Else
                ' The customer-line update looks up by CustNo, SecurityCode and SecuritySrNo.
                ' The insert path above uses CustNo with 0 and 0.
                rsMain = MyData.GetRecord(CustNo, SecurityCode, SecuritySrNo, IsDummy, blnCstSecurityLine, blnNewCustSecLine, , IsforDeposit)
            End If

            If UpdateMode = 1 Then
                ' The lookup above gives rsMain the table's columns, so NewRow has the right
                ' schema. The new row is put first, because FillRs always writes Rows(0), and the
                ' properties are left as the caller set them.
                dr = rsMain.NewRow
                rsMain.Rows.InsertAt(dr, 0)
            End If
            Call FillRs()

            ' The whole table goes to the data layer, including any rows loaded beside the one
            ' filled.
            result = MyData.InsertUpdateRecord(rsMain)
            Return result

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)

        Finally
            MyData = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Passes the pending change for the given branch, account, limit and customer security line.
    ''' Returns the data layer's result.
    ''' </summary>
    Public Function Pass(ByRef AuthoId As Solroza.Banking.CBS.Enums.EnumClass.AuthoIDEnum, ByVal iBranchId As Integer, ByVal Acno As Double, ByVal iLmtNo As Short, ByVal lgCstSecLineNo As Integer, ByVal iSpr As Integer) As Boolean
        Dim MyData As New dInsuranceMaster

        Try

            ' The data layer takes the customer security line number before the limit number. This
            ' is the reverse of this method's own parameter order.
            Pass = MyData.Pass(AuthoId, iBranchId, Acno, lgCstSecLineNo, iLmtNo, iSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", g_modName)

        Finally
            MyData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rejects the pending change. Unlike Pass, no customer security line number is passed.
    ''' </summary>
    Public Function Reject(ByRef AuthoId As Solroza.Banking.CBS.Enums.EnumClass.AuthoIDEnum, ByVal iBranchId As Integer, ByVal Acno As Double, ByVal iLmtNo As Short, ByVal iSpr As Integer) As Boolean
        Dim MyData As New dInsuranceMaster

        Try

            Reject = MyData.Reject(AuthoId, iBranchId, Acno, iLmtNo, iSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", g_modName)

        Finally
            MyData = Nothing
        End Try
    End Function

End Class
