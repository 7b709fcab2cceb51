' Loads one salary-bag record into typed properties, writes the properties back, and passes list
' queries straight through to the dSalaryBagDetails data class. Reading is done by GetRecordByAuto
' or GetRecord, which keep the returned DataTable in rsMain and copy its first row into the
' properties through FillProperties. Saving goes through InsertUpdateRecord, which reuses rsMain
' for updates or fetches a fresh table for inserts, copies the properties back with FillRs and
' hands the whole table to the data layer. An update therefore needs a successful load on the same
' instance first, because FillRs writes into the first row of rsMain. The list methods keep no
' state and return the data layer's table unchanged.
Imports Solroza.Banking.CBS.CBSData.dSalaryBagDetails
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Business object for one salary-bag batch. The properties mirror the columns of the table that
''' was loaded, and every data call is wrapped by LANVOVEXError with the method name and gModuleName.
''' </summary>
Public Class bSalaryBagDetails
    Inherits BusinessCommon

    ''' <summary>
    ''' Backing field for AutoId, which is read from and written to the Auto column rather than a
    ''' column of its own name.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarOrgCode As Short
    Private mvarDeptCode As Integer
    Private mvarReferenceNo As String
    Private mvarReceiveDate As Date
    Private mvarCurrencyCode As String
    ''' <summary>
    ''' Account number held as a Double, so FillRs compares it with 0 to decide whether to store
    ''' NULL.
    ''' </summary>
    Private mvarDebitAcNo As Double
    Private mvarAmount As Decimal
    Private mvarExecutionDate As Date
    Private mvarRemarks As String
    ''' <summary>
    ''' Backing field for OperatorId, mapped to the Operator column.
    ''' </summary>
    Private mvarOperator As Integer
    Private mvarEntryNode As Integer
    Private mvarEntryDate As Date
    Private mvarAuthorised As Short
    Private mvarStatus As Short
    Private mvarSupervisor As Integer
    Private mvarAuthoNode As Integer
    Private mvarAuthoDateTime As Date
    Private mvarTotalEmp As Short
    Private mvarPOAccount As Double


    ''' <summary>
    ''' Table from the last load or insert lookup, shared by FillProperties, FillRs and
    ''' InsertUpdateRecord; it is Nothing until one of them runs.
    ''' </summary>
    Private rsMain As DataTable
    Public ErrorStr As String

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSalaryBagDetails"

#Region "Property Procedures"

    Public Property AutoId() As Integer
        Get
            AutoId = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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
    Public Property OrgCode() As Short
        Get
            OrgCode = mvarOrgCode
        End Get
        Set(ByVal Value As Short)
            mvarOrgCode = Value
        End Set
    End Property
    Public Property DeptCode() As Integer
        Get
            DeptCode = mvarDeptCode
        End Get
        Set(ByVal Value As Integer)
            mvarDeptCode = Value
        End Set
    End Property
    Public Property ReferenceNo() As String
        Get
            ReferenceNo = mvarReferenceNo
        End Get
        Set(ByVal Value As String)
            mvarReferenceNo = Value
        End Set
    End Property
    Public Property ReceiveDate() As Date
        Get
            ReceiveDate = mvarReceiveDate
        End Get
        Set(ByVal Value As Date)
            mvarReceiveDate = Value
        End Set
    End Property
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property
    Public Property DebitAcNo() As Double
        Get
            DebitAcNo = mvarDebitAcNo
        End Get
        Set(ByVal Value As Double)
            mvarDebitAcNo = Value
        End Set
    End Property
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property
    Public Property ExecutionDate() As Date
        Get
            ExecutionDate = mvarExecutionDate
        End Get
        Set(ByVal Value As Date)
            mvarExecutionDate = Value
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
    Public Property OperatorId() As Integer
        Get
            OperatorId = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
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
    Public Property EntryDate() As Date
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Date)
            mvarEntryDate = Value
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
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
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
    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property
    Public Property AuthoDateTime() As Date
        Get
            AuthoDateTime = mvarAuthoDateTime
        End Get
        Set(ByVal Value As Date)
            mvarAuthoDateTime = Value
        End Set
    End Property
    Public Property TotalEmp() As Short
        Get
            TotalEmp = mvarTotalEmp
        End Get
        Set(ByVal Value As Short)
            mvarTotalEmp = Value
        End Set
    End Property
    Public Property POAccount() As Double
        Get
            POAccount = mvarPOAccount
        End Get
        Set(ByVal Value As Double)
            mvarPOAccount = Value
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Copies only the first row of rsMain, so callers run it only after checking that the table
    ''' has rows; Rows(0) on an empty table throws. NULL numeric columns become 0 and NULL strings
    ''' become "". IIf evaluates both arms and returns Object, which is converted implicitly to the
    ''' property type, so a NULL Amount gives 0 and Amount becomes 0D.
    ''' </summary>
    Private Sub FillProperties()

        With rsMain

            AutoId = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
            BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
            OrgCode = IIf(IsDBNull(.Rows(0)("OrgCode")), 0, .Rows(0)("OrgCode"))
            DeptCode = IIf(IsDBNull(.Rows(0)("DeptCode")), 0, .Rows(0)("DeptCode"))
            ReferenceNo = IIf(IsDBNull(.Rows(0)("ReferenceNo")), "", .Rows(0)("ReferenceNo"))
            ' Dates go through GetDateFromDB instead of IIf, so their NULL handling is decided in
            ' that helper.
            ReceiveDate = GetDateFromDB(.Rows(0)("ReceiveDate"))
            CurrencyCode = IIf(IsDBNull(.Rows(0)("CurrencyCode")), "", .Rows(0)("CurrencyCode"))
            DebitAcNo = IIf(IsDBNull(.Rows(0)("DebitAcNo")), 0, .Rows(0)("DebitAcNo"))
            Amount = IIf(IsDBNull(.Rows(0)("Amount")), 0, .Rows(0)("Amount"))
            ExecutionDate = GetDateFromDB(.Rows(0)("ExecutionDate"))
            Remarks = IIf(IsDBNull(.Rows(0)("Remarks")), "", .Rows(0)("Remarks"))
            OperatorId = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
            EntryNode = IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode"))
            EntryDate = GetDateFromDB(.Rows(0)("EntryDate"))
            Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
            Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
            Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
            AuthoNode = IIf(IsDBNull(.Rows(0)("AuthoNode")), 0, .Rows(0)("AuthoNode"))
            AuthoDateTime = GetDateFromDB(.Rows(0)("AuthoDateTime"))
            TotalEmp = IIf(IsDBNull(.Rows(0)("TotalEmp")), 0, .Rows(0)("TotalEmp"))
            POAccount = IIf(IsDBNull(.Rows(0)("POAccount")), 0, .Rows(0)("POAccount"))
        End With

    End Sub

    ''' <summary>
    ''' Inverse of FillProperties: a zero number or an empty string becomes DBNull. A value
    ''' deliberately set to 0 is therefore saved as NULL and reads back as 0; for example, Status =
    ''' 0 is written as NULL, and FillProperties turns that NULL back into 0. Every column of
    ''' Rows(0) is overwritten, including ones the caller never set.
    ''' </summary>
    Private Sub FillRs()

        With rsMain

            ' An AutoId of 0, the default for a new object, writes NULL into Auto.
            .Rows(0)("Auto") = IIf(AutoId = 0, DBNull.Value, AutoId)
            .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            .Rows(0)("OrgCode") = IIf(OrgCode = 0, DBNull.Value, OrgCode)
            .Rows(0)("DeptCode") = IIf(DeptCode = 0, DBNull.Value, DeptCode)
            .Rows(0)("ReferenceNo") = IIf(ReferenceNo = "", DBNull.Value, ReferenceNo)
            ' Dates go through GetDateForDB, so which date counts as empty is decided there, not
            ' by a zero test.
            .Rows(0)("ReceiveDate") = GetDateForDB(ReceiveDate)
            .Rows(0)("CurrencyCode") = IIf(CurrencyCode = "", DBNull.Value, CurrencyCode)
            .Rows(0)("DebitAcNo") = IIf(DebitAcNo = 0, DBNull.Value, DebitAcNo)
            .Rows(0)("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
            .Rows(0)("ExecutionDate") = GetDateForDB(ExecutionDate)
            .Rows(0)("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
            .Rows(0)("Operator") = IIf(OperatorId = 0, DBNull.Value, OperatorId)
            .Rows(0)("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            .Rows(0)("EntryDate") = GetDateForDB(EntryDate)
            .Rows(0)("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            .Rows(0)("Status") = IIf(Status = 0, DBNull.Value, Status)
            .Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            .Rows(0)("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
            .Rows(0)("AuthoDateTime") = GetDateForDB(AuthoDateTime)
            .Rows(0)("TotalEmp") = IIf(TotalEmp = 0, DBNull.Value, TotalEmp)
            .Rows(0)("POAccount") = IIf(POAccount = 0, DBNull.Value, POAccount)
        End With

    End Sub

    ''' <summary>
    ''' Returns True only when at least one row comes back. Otherwise the function keeps its default
    ''' False and the properties keep their previous values. Any exception is rethrown wrapped.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAuto As Integer) As Boolean
        Dim lDataAccess As Solroza.Banking.CBS.CBSData.dSalaryBagDetails
        Try
            lDataAccess = New Solroza.Banking.CBS.CBSData.dSalaryBagDetails
            ' rsMain is replaced even when the result is empty, so a later update-mode save on
            ' this instance has no first row to write into.
            rsMain = lDataAccess.GetRecordByAuto(pAuto)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByAuto = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        Finally
            lDataAccess = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same flow as GetRecordByAuto, but the lookup is by organisation, department and reference
    ''' number; if several rows match, only the first is copied into the properties.
    ''' </summary>
    Public Function GetRecord(ByVal pOrgCode As Short, ByVal pDeptCode As Integer, ByVal pRefNo As String) As Boolean
        Dim lDataAccess As Solroza.Banking.CBS.CBSData.dSalaryBagDetails
        Try
            lDataAccess = New Solroza.Banking.CBS.CBSData.dSalaryBagDetails
            rsMain = lDataAccess.GetRecord(pOrgCode, pDeptCode, pRefNo)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            lDataAccess = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever the data layer's InsertUpdateRecord reports. UpdateMode is passed ByRef but
    ''' is only read here. Call order: for an update, load with GetRecord or GetRecordByAuto, change
    ''' the properties, then call this.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim lDataAccess As Solroza.Banking.CBS.CBSData.dSalaryBagDetails
        Try
            lDataAccess = New Solroza.Banking.CBS.CBSData.dSalaryBagDetails
            ' Keeps rsMain from being Nothing; in update mode without a prior load, this new table
            ' has no rows, so FillRs fails on Rows(0) and the error is wrapped and rethrown.
            If (rsMain Is Nothing) Then
                rsMain = New DataTable
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Looking up Auto 0 replaces rsMain with the table the data layer returns for that
                ' key, which supplies the columns for the new row; the Boolean result is ignored.
                ' If that lookup returned rows, FillProperties would overwrite the caller's
                ' property values, and FillRs would target that existing first row rather than the
                ' appended one.
                GetRecordByAuto(0)
                ' When the lookup came back empty, this new row becomes Rows(0), the row FillRs
                ' fills.
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            ' Must follow the row setup above, since FillRs writes into Rows(0).
            FillRs()
            ' The whole table is handed over, so any other rows in rsMain go with it.
            InsertUpdateRecord = lDataAccess.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            lDataAccess = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists batches by branch, organisation and the authorisation indicator, with no department
    ''' filter; the data layer's table is returned as is.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, ByVal pOrgCode As Short, ByVal pAuthoInd As Short) As DataTable
        Dim lDataAccess As Solroza.Banking.CBS.CBSData.dSalaryBagDetails
        Try
            lDataAccess = New Solroza.Banking.CBS.CBSData.dSalaryBagDetails
            GetList = lDataAccess.GetList(pBranchCode, pOrgCode, pAuthoInd)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            lDataAccess = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Overload that adds a department code to the filter; it has the same argument count as a
    ''' three-argument call with an extra Integer, so the argument order matters.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, ByVal pDeptCode As Integer, ByVal pOrgCode As Short, ByVal pAuthoInd As Short) As DataTable
        Dim lDataAccess As Solroza.Banking.CBS.CBSData.dSalaryBagDetails
        Try
            lDataAccess = New Solroza.Banking.CBS.CBSData.dSalaryBagDetails
            GetList = lDataAccess.GetList(pBranchCode, pDeptCode, pOrgCode, pAuthoInd)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            lDataAccess = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch and pSpr unchanged to the data layer and returns its table.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pBranchCode As Integer, ByVal pSpr As Integer) As DataTable
        Dim lDataAccess As Solroza.Banking.CBS.CBSData.dSalaryBagDetails
        Try
            lDataAccess = New Solroza.Banking.CBS.CBSData.dSalaryBagDetails
            GetListForAuthorisation = lDataAccess.GetListForAuthorisation(pBranchCode, pSpr)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        Finally
            lDataAccess = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Here lDataAccess is declared inside Try with its type inferred from New, and there is no
    ''' Finally clause to clear it.
    ''' </summary>
    Public Function GetListForUploadEmpDetails(ByVal pBranchCode As Integer, ByVal pDeptCode As Integer, ByVal pOrgCode As Short, ByVal pWorkingDate As Date) As DataTable
        Try
            Dim lDataAccess = New Solroza.Banking.CBS.CBSData.dSalaryBagDetails
            GetListForUploadEmpDetails = lDataAccess.GetListForUploadEmpDetails(pBranchCode, pDeptCode, pOrgCode, pWorkingDate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForUploadEmpDetails", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as GetListForUploadEmpDetails, passing the working date through to the data
    ''' layer's payment list query.
    ''' </summary>
    Public Function GetListForPayment(ByVal pBranchCode As Integer, ByVal pDeptCode As Integer, ByVal pOrgCode As Short, ByVal pWorkingDate As Date) As DataTable
        Try
            Dim lDataAccess = New Solroza.Banking.CBS.CBSData.dSalaryBagDetails
            GetListForPayment = lDataAccess.GetListForPayment(pBranchCode, pDeptCode, pOrgCode, pWorkingDate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPayment", gModuleName)
        End Try
    End Function

End Class
