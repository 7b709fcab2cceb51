' Business layer for one security charge registration history record, found by its Auto number.
' GetRecord loads the row through dSecurityChgRegHistory into rsMain and FillProperties copies it
' into the properties; InsertUpdateRecord copies the properties back with FillRs and saves the
' table. After an ordinary save it also sets IsChargesReg to YES on the matching customer security
' master or limit account rows, picked by EntryByCustNo. PassReject is the supervisor step: on
' pass it copies the registration details onto those rows, on reject it sets their flag back to
' NO, and either way it marks the history row authorised. rsMain, dr, blnPass and blnReject are
' instance state shared by these calls, so earlier calls on one object shape later ones.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions
Imports Solroza.Banking.CBS.Functions

Public Class bSecurityChgRegHistory
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError in every catch block, together with the method name, so a rethrown
    ''' error names this class and method.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSecurityChgRegHistory"
    ''' <summary>
    ''' Filled from the Auto column only by FillProperties; FillRs never writes it back to the row.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarCustNo As Integer
    Private mvarSecurityCode As Short
    ''' <summary>
    ''' The date fields are Object so they can hold DBNull.Value as well as a date.
    ''' </summary>
    Private mvarRegistrationDate As Object
    Private mvarReceiptRef As String
    Private mvarAuthorityNature As String
    Private mvarOperator As Integer
    Private mvarEntryDate As Object
    Private mvarSupervisor As Integer
    Private mvarAuthoDate As Object
    Private mvarAuthorised As Short
    Private mvarStatus As Short

    ''' <summary>
    ''' Read by InsertUpdateRecord to choose whether the IsChargesReg update is keyed by CustNo on
    ''' the customer security master or by Acno on the limit account.
    ''' </summary>
    Public EntryByCustNo As Boolean

    ''' <summary>
    ''' PassReject sets these flags before its own save so that InsertUpdateRecord skips the YES
    ''' flag step. No shown code clears them, so later saves on the same instance skip it as well.
    ''' </summary>
    Private blnPass As Boolean
    Private blnReject As Boolean

    ''' <summary>
    ''' rsMain holds the table from the last GetRecord; dr is the field row that FillProperties and
    ''' FillRs read or fill.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    Public Property SecAuto() As Integer
        Get
            SecAuto = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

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

    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal value As Integer)
            mvarCustNo = value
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

    Public Property RegistrationDate() As Object
        Get
            RegistrationDate = mvarRegistrationDate
        End Get
        Set(ByVal value As Object)
            mvarRegistrationDate = value
        End Set
    End Property

    Public Property ReceiptRef() As String
        Get
            ReceiptRef = mvarReceiptRef
        End Get
        Set(ByVal value As String)
            mvarReceiptRef = value
        End Set
    End Property

    Public Property AuthorityNature() As String
        Get
            AuthorityNature = mvarAuthorityNature
        End Get
        Set(ByVal value As String)
            mvarAuthorityNature = value
        End Set
    End Property

    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal value As Integer)
            mvarOperator = value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal value As Object)
            mvarEntryDate = value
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

    Public Property AuthoDate() As Object
        Get
            AuthoDate = mvarAuthoDate
        End Get
        Set(ByVal value As Object)
            mvarAuthoDate = value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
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
    ''' Precondition: rsMain has at least one row, which GetRecord checks before calling. Null
    ''' columns become 0, "" or DBNull.Value. With Option Strict Off, the Object that IIf returns is
    ''' converted implicitly to each property's type.
    ''' </summary>
    Private Sub FillProperties()
        Try
            dr = rsMain.Rows(0)

            ' IIf evaluates both arguments, so the column is always read; the type conversion
            ' happens only on the value that is chosen.
            mvarAuto = IIf(IsDBNull(dr("Auto")), 0, dr("Auto"))
            BranchCode = IIf(IsDBNull(dr("BranchCode")), 0, dr("BranchCode"))
            Acno = IIf(IsDBNull(dr("Acno")), 0, dr("Acno"))
            CustNo = IIf(IsDBNull(dr("CustNo")), 0, dr("CustNo"))
            SecurityCode = IIf(IsDBNull(dr("SecurityCode")), 0, dr("SecurityCode"))
            RegistrationDate = IIf(IsDBNull(dr("RegistrationDate")), DBNull.Value, dr("RegistrationDate"))
            ReceiptRef = IIf(IsDBNull(dr("ReceiptRef")), "", dr("ReceiptRef"))
            AuthorityNature = IIf(IsDBNull(dr("AuthorityNature")), "", dr("AuthorityNature"))
            Operator_Renamed = IIf(IsDBNull(dr("Operator")), 0, dr("Operator"))
            EntryDate = IIf(IsDBNull(dr("EntryDate")), DBNull.Value, dr("EntryDate"))
            Supervisor = IIf(IsDBNull(dr("Supervisor")), 0, dr("Supervisor"))
            AuthoDate = IIf(IsDBNull(dr("AuthoDate")), DBNull.Value, dr("AuthoDate"))
            Authorised = IIf(IsDBNull(dr("Authorised")), 0, dr("Authorised"))
            Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Inverse of FillProperties: 0 and "" are stored as DBNull, and a Nothing date is also stored
    ''' as DBNull. For example, CustNo 0 writes DBNull, while CustNo 1520 writes 1520. It always
    ''' writes into rsMain.Rows(0).
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)

            dr.Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr.Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr.Item("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
            dr.Item("SecurityCode") = IIf(SecurityCode = 0, DBNull.Value, SecurityCode)
            dr.Item("RegistrationDate") = IIf(IsNothing(RegistrationDate), DBNull.Value, RegistrationDate)
            dr.Item("ReceiptRef") = IIf(ReceiptRef = "", DBNull.Value, ReceiptRef)
            dr.Item("AuthorityNature") = IIf(AuthorityNature = "", DBNull.Value, AuthorityNature)
            dr.Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            ' EntryDate, Authorised and Status are written without the zero-to-null mapping, so a
            ' Status of 0 is stored as 0.
            dr.Item("EntryDate") = EntryDate
            dr.Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr.Item("AuthoDate") = IIf(IsNothing(AuthoDate), DBNull.Value, AuthoDate)
            dr.Item("Authorised") = Authorised
            dr.Item("Status") = Status

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns False when no row matches, leaving the properties unchanged. rsMain is still
    ''' replaced by the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer) As Boolean
        Try
            Dim dMain As New dSecurityChgRegHistory

            rsMain = dMain.GetRecord(lgAuto, Nothing)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Saves the properties as a new or updated history row, then, outside PassReject, flags the
    ''' linked security rows.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim dMain As New dSecurityChgRegHistory
            Dim sysDate = FetchWorkingDate(BranchCode)

            ' Nothing as an Integer is 0, so this reloads rsMain by key 0 to get a table whose
            ' columns the new row uses. It also runs when no record was loaded yet; Or evaluates
            ' both sides.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                GetRecord(Nothing)
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' The row is added before FillRs because FillRs writes into Rows(0); the new row
                ' is row 0 when the loaded table is empty.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If

            FillRs()

            InsertUpdateRecord = dMain.InsertUpdateRecord(rsMain)
            dMain = Nothing
            ' The flag step runs only after a successful save, and its result replaces the save
            ' result as the return value.
            If InsertUpdateRecord = True And blnPass = False And blnReject = False Then
                If EntryByCustNo = True Then
                    InsertUpdateRecord = UpdateCust_Limit_ChgRecd(CustNo, SecurityCode, True)
                Else
                    InsertUpdateRecord = UpdateCust_Limit_ChgRecd(Acno, SecurityCode, False)
                End If

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the record is not found or no linked rows exist. Otherwise it returns the
    ''' result of the master or limit account save. The result of the history save is not part of
    ''' the return value.
    ''' </summary>
    Public Function PassReject(ByVal lgAuto As Integer, ByVal iSpr As Integer, ByVal intPassReject As Enums.EnumClass.TransactionPassRejectEnum, ByVal blnByCustNo As Boolean) As Boolean
        Dim blnSuccess As Boolean
        Try
            blnSuccess = True
            Dim dSecMaster As New dCustomerSecurityMaster
            Dim dLimit As New dLimitAccount
            Dim dtSecChech As DataTable

            If GetRecord(lgAuto) = True Then
                ' The branch working date becomes AuthoDate for both pass and reject.
                Dim sysDate = FetchWorkingDate(BranchCode)
                If intPassReject = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                    If blnByCustNo = True Then
                        ' Requests the list with YES, the value the ordinary save sets, so these
                        ' are the rows flagged when this history entry was saved.
                        dtSecChech = dSecMaster.GetListToUpdateSecChgReg(CustNo, SecurityCode, Enums.EnumClass.YesNoEnum.YES)
                    Else
                        dtSecChech = dLimit.GetListToUpdateSecChgReg(Acno, SecurityCode, Enums.EnumClass.YesNoEnum.YES)
                    End If

                    If dtSecChech.Rows.Count > 0 Then
                        ' This loop variable dr is a local that shadows the field dr, so rsMain's
                        ' current row is untouched.
                        For Each dr As DataRow In dtSecChech.Rows
                            dr.Item("RegistrationDate") = RegistrationDate
                            dr.Item("ReceiptRef") = ReceiptRef
                            dr.Item("AuthorityNature") = AuthorityNature
                        Next

                        If blnByCustNo = True Then
                            blnSuccess = dSecMaster.InsertUpdateRecord(dtSecChech)
                        Else
                            blnSuccess = dLimit.InsertUpdateRecord(dtSecChech)
                        End If
                    End If

                    ' Set before the save below so that InsertUpdateRecord does not run the flag
                    ' step again.
                    blnPass = True

                    AuthoDate = sysDate
                    Authorised = Enums.EnumClass.AuthorisedEnum.Authorised
                    Supervisor = iSpr
                    InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)

                ElseIf intPassReject = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                    If blnByCustNo = True Then
                        dtSecChech = dSecMaster.GetListToUpdateSecChgReg(CustNo, SecurityCode, Enums.EnumClass.YesNoEnum.YES)
                    Else
                        dtSecChech = dLimit.GetListToUpdateSecChgReg(Acno, SecurityCode, Enums.EnumClass.YesNoEnum.YES)
                    End If

                    If dtSecChech.Rows.Count > 0 Then
                        For Each dr As DataRow In dtSecChech.Rows
                            dr.Item("IsChargesReg") = Enums.EnumClass.YesNoEnum.NO
                        Next
                        If blnByCustNo = True Then
                            blnSuccess = dSecMaster.InsertUpdateRecord(dtSecChech)
                        Else
                            blnSuccess = dLimit.InsertUpdateRecord(dtSecChech)
                        End If
                    End If

                    AuthoDate = sysDate
                    Authorised = Enums.EnumClass.AuthorisedEnum.Authorised
                    Status = Enums.EnumClass.LoanAccountStatusEnum.Rejected
                    Supervisor = iSpr
                    ' Set before the save below so that InsertUpdateRecord does not flag the rows
                    ' again after they were just set to NO.
                    blnReject = True
                    InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", gModuleName)
        End Try
        Return blnSuccess
    End Function

    ''' <summary>
    ''' Delegates straight to the data layer; blnByCustNo picks customer-based or account-based
    ''' entries there.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal lgBranchId As Integer, ByVal blnByCustNo As Boolean) As DataTable
        Try
            Dim dAuthoLoanRelease As New dSecurityChgRegHistory
            Dim dsReturn As DataTable
            dsReturn = dAuthoLoanRelease.GetListForAuthorisation(lgBranchId, blnByCustNo)
            Return dsReturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' pAcno_CustNo carries either a customer number or an account number. On the customer path it
    ''' is narrowed with CInt, so 1520.0 becomes 1520. Returns True when no rows with NO are found.
    ''' </summary>
    Private Function UpdateCust_Limit_ChgRecd(ByVal pAcno_CustNo As Double, ByVal intSecCode As Short, ByVal blnByCustNo As Boolean) As Boolean
        Try
            UpdateCust_Limit_ChgRecd = True
            If blnByCustNo = True Then
                Dim bCust As New dCustomerSecurityMaster

                Dim dtbleCust As DataTable

                dtbleCust = bCust.GetListToUpdateSecChgReg(CInt(pAcno_CustNo), intSecCode, Enums.EnumClass.YesNoEnum.NO)
                If dtbleCust.Rows.Count > 0 Then
                    For Each dr As DataRow In dtbleCust.Rows
                        dr.Item("IsChargesReg") = Enums.EnumClass.YesNoEnum.YES
                    Next
                    UpdateCust_Limit_ChgRecd = bCust.InsertUpdateRecord(dtbleCust)
                End If
            Else
                Dim bLimit As New dLimitAccount
                Dim dtbleLimit As DataTable
                ' On the account path the Double is passed unchanged.
                dtbleLimit = bLimit.GetListToUpdateSecChgReg(pAcno_CustNo, intSecCode, Enums.EnumClass.YesNoEnum.NO)
                If dtbleLimit.Rows.Count > 0 Then
                    For Each dr As DataRow In dtbleLimit.Rows
                        dr.Item("IsChargesReg") = Enums.EnumClass.YesNoEnum.YES
                    Next
                    UpdateCust_Limit_ChgRecd = bLimit.InsertUpdateRecord(dtbleLimit)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCust_Limit_ChgRecd", gModuleName)
        End Try
    End Function
End Class
