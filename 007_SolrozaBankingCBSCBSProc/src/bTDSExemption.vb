' Business object for a customer's TDS exemption record, whose properties mirror one row of a
' DataTable that dTDSExemption loads and saves. GetRecord or GetRecordByAuto fills rsMain and
' copies its first row into the properties. InsertUpdateRecord copies the properties back into
' that row through FillRs and hands the whole table to dTDSExemption. PassReject uses these to
' load a record by Auto, stamp the supervisor and a sanction status, and save it, while
' IsValidForSave and IsValidForExemption gate inserts and collect messages in ErrorStr. rsMain is
' shared between the calls, so an update must follow a load on the same instance.
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData

Public Class bTDSExemption
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed with each method name to LANVOVEXError when an exception is rethrown.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTDSExemption"
    Private mvarAuto As Integer
    Private mvarAcno As Double
    Private mvarDepositNo As Short
    Private mvarCustomerNumber As Integer
    Private mvarIsFifteenHRec As Short
    ''' <summary>
    ''' Declared without a type, so it is an Object that holds either a date value or DBNull.Value
    ''' as set by FillProperties.
    ''' </summary>
    Private mvarFifteenHRecDate
    Private mvarIsExmpted As Short
    Private mvarExemptionReason As String
    Private mvarRemarks As String
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarStatus As Short
    Private mvarIsAuthorised As Byte
    ''' <summary>
    ''' Collects validation messages. IsValidForExemption resets it to empty on every call, so
    ''' messages from earlier checks do not carry over.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Table last loaded by GetRecord or GetRecordByAuto. FillProperties and FillRs both work on
    ''' its first row, and InsertUpdateRecord saves the whole table.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow


    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto

        End Get
        Set(value As Integer)
            mvarAuto = value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(value As Double)
            mvarAcno = value
        End Set
    End Property

    Public Property DepositNo() As Short
        Get
            DepositNo = mvarDepositNo
        End Get
        Set(value As Short)
            mvarDepositNo = value
        End Set
    End Property

    Public Property CustomerNumber() As Integer
        Get
            CustomerNumber = mvarCustomerNumber
        End Get
        Set(value As Integer)
            mvarCustomerNumber = value
        End Set
    End Property

    Public Property IsFifteenHRec() As Short
        Get
            IsFifteenHRec = mvarIsFifteenHRec
        End Get
        Set(value As Short)
            mvarIsFifteenHRec = value
        End Set
    End Property

    Public Property FifteenHRecDate() As Object
        Get
            FifteenHRecDate = mvarFifteenHRecDate
        End Get
        Set(value As Object)
            mvarFifteenHRecDate = value
        End Set
    End Property

    Public Property IsExmpted() As Short
        Get
            IsExmpted = mvarIsExmpted
        End Get
        Set(value As Short)
            mvarIsExmpted = value
        End Set
    End Property

    Public Property ExemptionReason() As String
        Get
            ExemptionReason = mvarExemptionReason
        End Get
        Set(value As String)
            mvarExemptionReason = value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(value As String)
            mvarRemarks = value
        End Set
    End Property

    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(value As Integer)
            mvarOperator = value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(value As Integer)
            mvarSupervisor = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Integer over a Short field, so setting a value outside the Short range throws an
    ''' overflow on the narrowing.
    ''' </summary>
    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(value As Integer)
            mvarStatus = value
        End Set
    End Property
    Public Property IsAuthorised() As Byte
        Get
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(value As Byte)
            mvarIsAuthorised = value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, mapping DBNull to 0 for numeric columns and to
    ''' an empty string for text columns, and leaving FifteenHRecDate as DBNull. Callers check that
    ''' rsMain has a row first, because an empty table makes Rows(0) throw.
    ''' </summary>
    Private Sub FillProperties()
        Try
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Auto")), 0, rsMain.Rows(0)("Auto"))

            CustomerNumber = IIf(IsDBNull(rsMain.Rows(0)("CustomerNumber")), 0, rsMain.Rows(0)("CustomerNumber"))

            Acno = IIf(IsDBNull(rsMain.Rows(0)("AcNo")), 0, rsMain.Rows(0)("AcNo"))

            DepositNo = IIf(IsDBNull(rsMain.Rows(0)("DepositNo")), 0, rsMain.Rows(0)("DepositNo"))

            IsFifteenHRec = IIf(IsDBNull(rsMain.Rows(0)("IsFifteenHRec")), 0, rsMain.Rows(0)("IsFifteenHRec"))

            FifteenHRecDate = IIf(IsDBNull(rsMain.Rows(0)("FifteenHRecDate")), DBNull.Value, rsMain.Rows(0)("FifteenHRecDate"))

            IsExmpted = IIf(IsDBNull(rsMain.Rows(0)("IsExmpted")), 0, rsMain.Rows(0)("IsExmpted"))

            ExemptionReason = IIf(IsDBNull(rsMain.Rows(0)("ExemptionReason")), "", rsMain.Rows(0)("ExemptionReason"))

            Remarks = IIf(IsDBNull(rsMain.Rows(0)("Remarks")), "", rsMain.Rows(0)("Remarks"))

            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Operator")), 0, rsMain.Rows(0)("Operator"))

            Supervisor = IIf(IsDBNull(rsMain.Rows(0)("Supervisor")), 0, rsMain.Rows(0)("Supervisor"))

            Status = IIf(IsDBNull(rsMain.Rows(0)("Status")), 0, rsMain.Rows(0)("Status"))

            IsAuthorised = IIf(IsDBNull(rsMain.Rows(0)("IsAuthorised")), 0, rsMain.Rows(0)("IsAuthorised"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Does the reverse of FillProperties by writing each property into row 0 of rsMain, storing
    ''' DBNull for 0 and for empty strings. A column read as 0 is therefore saved back as null; for
    ''' example, IsExmpted = 0 becomes DBNull in the row.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)

            dr("Auto") = IIf(Auto_Renamed = 0, DBNull.Value, CObj(Auto_Renamed))

            dr("CustomerNumber") = IIf(CustomerNumber = 0, DBNull.Value, CObj(CustomerNumber))

            dr("AcNo") = IIf(Acno = 0, DBNull.Value, CObj(Acno))

            dr("DepositNo") = IIf(DepositNo = 0, DBNull.Value, CObj(DepositNo))

            dr("IsFifteenHRec") = IIf(IsFifteenHRec = 0, DBNull.Value, CObj(IsFifteenHRec))

            ' Only a real date is kept, since Nothing, DBNull or a string such as "abc" all fail
            ' these tests and are stored as DBNull.
            dr("FifteenHRecDate") = IIf(IsDBNull(FifteenHRecDate) OrElse Not IsDate(FifteenHRecDate), DBNull.Value, FifteenHRecDate)

            dr("IsExmpted") = IIf(IsExmpted = 0, DBNull.Value, CObj(IsExmpted))

            dr("ExemptionReason") = IIf(ExemptionReason = "", DBNull.Value, CObj(ExemptionReason))

            dr("Remarks") = IIf(Remarks = "", DBNull.Value, CObj(Remarks))

            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, CObj(Operator_Renamed))

            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, CObj(Supervisor))

            dr("Status") = IIf(Status = 0, DBNull.Value, CObj(Status))

            dr("IsAuthorised") = IIf(IsAuthorised = 0, DBNull.Value, CObj(IsAuthorised))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub
    Private Sub SaveAll()
        Dim objData As dTDSExemption
        Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveAll", g_modName)
        Finally
            objData = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Loads the record for a customer number and returns True only when a row is found. With no
    ''' row, rsMain still becomes the empty table and the properties keep whatever values they had.
    ''' </summary>
    Public Function GetRecord(ByVal pCustomerNumber As Integer) As Boolean
        Dim objdata As dTDSExemption
        Try
            objdata = New dTDSExemption
            rsMain = objdata.GetRecord(pCustomerNumber)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objdata = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Works like GetRecord but is keyed by the Auto value, and PassReject uses it to pick the
    ''' record to authorise.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAuto As Integer) As Boolean
        Dim objdata As dTDSExemption
        Try
            objdata = New dTDSExemption
            rsMain = objdata.GetRecordByAuto(pAuto)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByAuto = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", g_modName)
        Finally
            objdata = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the current properties through FillRs and dTDSExemption.InsertUpdateRecord and returns
    ''' that call's result. In Update mode rsMain must already hold the loaded record, since FillRs
    ''' writes over its first row.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objdata As dTDSExemption
        Try
            objdata = New dTDSExemption
            Dim Nrml As Boolean

            If rsMain Is Nothing Then

            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' Inserts are validated first, and a failed check returns False with the messages
                ' left in ErrorStr.
                If Not IsValidForSave() Then Return False
                ' GetRecord(0) refreshes rsMain from the data layer so a row with the right
                ' columns can be added. FillRs writes to Rows(0), so the new row is the one filled
                ' only when this lookup returns no rows.
                GetRecord(0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
                ' FillRs writes Status 0 as DBNull, so a new record starts with a null status.
                Status = 0
            End If

            FillRs()
            Nrml = objdata.InsertUpdateRecord(rsMain)
            If Nrml Then
            End If

            Return Nrml
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objdata = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Authorises the record with the given Auto by loading it, marking it authorised by pnSpr,
    ''' setting Status to sanctioned on Pass or inactive on Reject, and saving it. Returns False
    ''' when no record is found, when the save fails, or when pntPassReject is neither value.
    ''' </summary>
    Public Function PassReject(ByVal pnSpr As Integer, ByVal pAuto As Integer, ByVal pntPassReject As TransactionPassRejectEnum) As Boolean
        Dim objDTDSExemption As dTDSExemption
        Try
            Dim prelimDate = gWorkingDateOfHO()
            PassReject = False
            If GetRecordByAuto(pAuto) Then
                IsAuthorised = 1
                Supervisor = pnSpr

                If pntPassReject = TransactionPassRejectEnum.Pass Then
                    Status = LoanAppSanctionStatus.ApplSanctioned
                    If InsertUpdateRecord(DataUpdateEnum.Update) Then
                        ' After a successful pass, the customer's IT code is updated with
                        ' IsFifteenHRec, but only when both it and the customer number are
                        ' positive.
                        If IsFifteenHRec > 0 AndAlso CustomerNumber > 0 Then
                            objDTDSExemption = New dTDSExemption
                            objDTDSExemption.UpdateCustomerITCode(CustomerNumber, IsFifteenHRec)
                        End If
                        PassReject = True
                    End If

                ElseIf pntPassReject = TransactionPassRejectEnum.Reject Then
                    Status = LoanAppSanctionStatus.ApplInactive
                    If InsertUpdateRecord(DataUpdateEnum.Update) Then
                        PassReject = True
                    End If
                End If
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        Finally
            objDTDSExemption = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the branch and the optional supervisor filter straight to the data layer, with pSpr
    ''' defaulting to 0.
    ''' </summary>
    Public Function GetUnAuthorisedList(pBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim objdata As dTDSExemption
        Try
            objdata = New dTDSExemption
            GetUnAuthorisedList = objdata.GetUnAuthorisedList(pBranchId, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", g_modName)
        Finally
            objdata = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads from dIncomeTax rather than dTDSExemption, passing 0 as its argument.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim objData As dIncomeTax
        Try
            objData = New dIncomeTax
            GetList = objData.GetList(0)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs the exemption checks, then also requires FifteenHRecDate to be a date when they pass
    ''' and IsExmpted is 0. Because IsValidForExemption clears ErrorStr, only messages from this
    ''' call are left.
    ''' </summary>
    Public Function IsValidForSave() As Boolean
        Try
            IsValidForSave = IsValidForExemption()
            If IsValidForSave = True And IsExmpted = 0 Then
                If IsDate(FifteenHRecDate) = False Then
                    ' Unlike the messages in IsValidForExemption, this one is appended without a
                    ' trailing "|" separator.
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0195")
                    IsValidForSave = False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForSave", g_modName)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Checks that CustomerNumber belongs to an operative customer, that GetListofATnBTForCustomer
    ''' returns at least one row for the filter value 6, and that no existing exemption record
    ''' blocks a new one. Messages are joined with "|", and a failed customer check appends
    ''' bCustomer's own ErrorStr instead.
    ''' </summary>
    Public Function IsValidForExemption() As Boolean
        Dim objBCustomer As bCustomer
        Dim objDTDSExemption As dTDSExemption
        Dim objDAccounts As dAccounts
        Dim rsATnBT As DataTable
        Dim rsTDSExemption As DataTable
        Try
            IsValidForExemption = True
            ErrorStr = ""

            objBCustomer = New bCustomer
            objDAccounts = New dAccounts
            objDTDSExemption = New dTDSExemption

            ' Fetched before the customer check, but the result is only read when the customer is
            ' valid and has matching accounts.
            rsTDSExemption = objDTDSExemption.GetRecord(CustomerNumber)

            If objBCustomer.IsValidCustomer(CustomerNumber, CustomerOpStatus.CUSTSTATUSOPERATIVE, Nothing, False, False) Then
                If objDAccounts.GetListofATnBTForCustomer(CustomerNumber, New Object() {6}).Rows.Count = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0196") & "|"
                    IsValidForExemption = False
                ElseIf rsTDSExemption Is Nothing Then
                ElseIf rsTDSExemption.Rows.Count > 0 Then
                    ' Only the first returned row is tested, and it blocks a new record unless its
                    ' Status equals ApplInactive, with a null Status also blocking. For example, a
                    ' rejected record is inactive and allows a new entry, while a newly inserted
                    ' one, whose status was saved as null, does not.
                    If IsDBNull(rsTDSExemption.Rows(0)("Status")) OrElse rsTDSExemption.Rows(0)("Status") <> LoanAppSanctionStatus.ApplInactive Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0197") & "|"
                        IsValidForExemption = False
                    End If
                End If
            Else
                ErrorStr = ErrorStr + objBCustomer.ErrorStr
                IsValidForExemption = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForExemption", g_modName)
        Finally
            rsTDSExemption = Nothing
            objBCustomer = Nothing
            objDTDSExemption = Nothing
        End Try
    End Function

End Class
