' Manages one bills-limit record for an account at a branch: it loads the record through
' dBillsLimit, exposes its columns as properties, validates them and writes them back according to
' the current operation type. The caller sets OpeartionType first, then calls GetRecord, which
' fills the shared rsMain table and the properties; after changing properties, the caller calls
' IsValid and then InsertUpdateRecord, which copies the properties into row 0 of rsMain through
' FillRs and passes the table to the data layer. Update mode relies on rsMain having been loaded
' by an earlier GetRecord, while insert mode builds a new row itself.
#Region "Imports"
Imports System.Data.SqlClient
Imports System.Data
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Utils
Imports Solroza.Banking.CBS.Enums
#End Region
Public Class bBillsLimit
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBillsLimit"

    Dim mvarBranchCode As Integer
    Dim mvarAcno As Double
    Dim mvarlimittype As Integer
    Dim mvarsanctionlimit As Decimal
    Dim mvarusedlimit As Decimal
    ''' <summary>
    ''' Declared as Object so it can hold either a date or DBNull.Value, which FillRs writes as a
    ''' null column.
    ''' </summary>
    Dim mvarSanctionDate As Object
    Dim mvarRenewalDate As Object
    Dim mvarSupervisor As Integer
    Dim mvarOperator As Integer
    Dim mvarIsAuthorised As Short
    Dim mvarIsCombinedLimit As Boolean
    Dim mvarUnUsedLimit As Double

    ''' <summary>
    ''' Decides which columns FillRs writes, which query GetRecord uses and which checks IsValid
    ''' runs.
    ''' </summary>
    Dim mvarOperationType As EnumClass.BillLimitOperationType

    Public ReadOnly Property OperationType() As EnumClass.BillLimitOperationType
        Get
            OperationType = mvarOperationType
        End Get
    End Property

    ''' <summary>
    ''' Values are written through this write-only property and read back through OperationType;
    ''' both use mvarOperationType.
    ''' </summary>
    Public WriteOnly Property OpeartionType() As EnumClass.BillLimitOperationType
        Set(ByVal value As EnumClass.BillLimitOperationType)
            mvarOperationType = value
        End Set
    End Property
    ''' <summary>
    ''' Written into the isauthorised column when a record is authorised or unauthorised.
    ''' </summary>
    Private Const vcYesFlag As Byte = 1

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

    Public Property limittype() As Integer
        Get
            limittype = mvarlimittype
        End Get
        Set(ByVal value As Integer)
            mvarlimittype = value
        End Set
    End Property

    Public Property sanctionlimit() As Decimal
        Get
            sanctionlimit = mvarsanctionlimit
        End Get
        Set(ByVal value As Decimal)
            mvarsanctionlimit = value
        End Set
    End Property

    Public Property usedlimit() As Decimal
        Get
            usedlimit = mvarusedlimit
        End Get
        Set(ByVal value As Decimal)
            mvarusedlimit = value
        End Set
    End Property

    ''' <summary>
    ''' The setter keeps the previous value when it is given DBNull, a non-date or a date on or
    ''' before 1 Jan 1900. So when FillProperties passes DBNull for a null column, whatever date was
    ''' held before stays in place.
    ''' </summary>
    Public Property SanctionDate() As Object
        Get
            SanctionDate = mvarSanctionDate
        End Get
        Set(ByVal value As Object)
            ''check if value is present or not, bkz it lead to exception when updating. 
            If IsDBNull(value) = False AndAlso IsDate(value) AndAlso CDate(value) > CDate("01-jan-1900") Then mvarSanctionDate = value
        End Set
    End Property

    Public Property RenewalDate() As Object
        Get
            RenewalDate = mvarRenewalDate
        End Get
        Set(ByVal value As Object)
            mvarRenewalDate = value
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

    Public Property Operator1() As Integer
        Get
            Operator1 = mvarOperator
        End Get
        Set(ByVal value As Integer)
            mvarOperator = value
        End Set
    End Property

    Public Property IsAuthorised() As Short
        Get
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(ByVal value As Short)
            mvarIsAuthorised = value
        End Set
    End Property

    Dim mvarAllowEdit As Boolean
    Dim mvarAllowDelete As Boolean

    Public Property AllowEdit() As Boolean
        Get
            AllowEdit = mvarAllowEdit
        End Get
        Set(ByVal value As Boolean)
            mvarAllowEdit = value
        End Set
    End Property

    Public Property AllowDelete() As Boolean
        Get
            AllowDelete = mvarAllowDelete
        End Get
        Set(ByVal value As Boolean)
            mvarAllowDelete = value
        End Set
    End Property

    ''' <summary>
    ''' Set only in FillProperties as sanctionlimit minus usedlimit, for example 50000 - 12000 =
    ''' 38000. It is not recalculated when either of those properties changes later.
    ''' </summary>
    Public Property UnUsedLimit() As Double
        Get
            UnUsedLimit = mvarUnUsedLimit
        End Get
        Set(ByVal value As Double)
            mvarUnUsedLimit = value
        End Set
    End Property

    Public Property IsCombinedLimit() As Boolean
        Get
            IsCombinedLimit = mvarIsCombinedLimit
        End Get
        Set(ByVal value As Boolean)
            mvarIsCombinedLimit = value
        End Set
    End Property

    ''' <summary>
    ''' FillRs writes 0 for a new record, 2 for an edited record awaiting authorisation, 1 once
    ''' authorised and 9 when unauthorised from any status other than 2.
    ''' </summary>
    Dim mvarStatus As Short

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    Public ErrorStr As String
    ''' <summary>
    ''' Shared working table whose row 0 is the record that GetRecord, FillRs and InsertUpdateRecord
    ''' all operate on.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Filled by IsValid and InsertUpdateRecord from FetchWorkingDate. It is the lower bound for
    ''' the renewal date and the sanction date stamped on authorisation.
    ''' </summary>
    Dim vWorkingDate As Object

    ''' <summary>
    ''' Requires rsMain to hold at least one row; row 0 is read. Null numeric columns become 0 and
    ''' null date columns pass DBNull.
    ''' </summary>
    Private Sub FillProperties()

        Try
            With rsMain
                BranchCode = IIf(IsDBNull(.Rows(0)("branchcode")), 0, .Rows(0)("branchcode"))
                Acno = IIf(IsDBNull(.Rows(0)("acno")), 0, .Rows(0)("acno"))
                limittype = IIf(IsDBNull(.Rows(0)("limittype")), 0, .Rows(0)("limittype"))
                sanctionlimit = IIf(IsDBNull(.Rows(0)("sanctionlimit")), 0, .Rows(0)("sanctionlimit"))
                usedlimit = IIf(IsDBNull(.Rows(0)("usedlimit")), 0, .Rows(0)("usedlimit"))
                SanctionDate = IIf(IsDBNull(.Rows(0)("sanctiondate")), DBNull.Value, .Rows(0)("sanctiondate"))
                RenewalDate = IIf(IsDBNull(.Rows(0)("renewaldate")), DBNull.Value, .Rows(0)("renewaldate"))
                Supervisor = IIf(IsDBNull(.Rows(0)("supervisor")), 0, .Rows(0)("supervisor"))
                Operator1 = IIf(IsDBNull(.Rows(0)("operator")), 0, .Rows(0)("operator"))
                IsAuthorised = IIf(IsDBNull(.Rows(0)("isauthorised")), 0, .Rows(0)("isauthorised"))
                Status = IIf(IsDBNull(.Rows(0)("status")), 0, .Rows(0)("status"))
                ' Computed after both limits are loaded, so it uses the values just read from the
                ' row.
                UnUsedLimit = sanctionlimit - usedlimit
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Copies properties into row 0 of rsMain. The columns written depend on the operation; any
    ''' operation type not covered below leaves the row unchanged.
    ''' </summary>
    Private Sub FillRs()

        Try
            With rsMain
                If OperationType = EnumClass.BillLimitOperationType.AddEdit1 Or OperationType = EnumClass.BillLimitOperationType.AddEdit2 Then
                    ' A zero property is stored as a null column, so 0 stands for "not set" in
                    ' these fields.
                    .Rows(0)("branchcode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                    .Rows(0)("acno") = IIf(Acno = 0, DBNull.Value, Acno)
                    .Rows(0)("limittype") = IIf(limittype = 0, DBNull.Value, limittype)
                    .Rows(0)("sanctionlimit") = IIf(sanctionlimit = 0, DBNull.Value, sanctionlimit)
                    .Rows(0)("usedlimit") = IIf(usedlimit = 0, DBNull.Value, usedlimit)
                    .Rows(0)("sanctiondate") = IIf(IsDateNull(SanctionDate), DBNull.Value, SanctionDate)
                    .Rows(0)("renewaldate") = IIf(IsDateNull(RenewalDate), DBNull.Value, RenewalDate)
                    .Rows(0)("supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                    .Rows(0)("operator") = IIf(Operator1 = 0, DBNull.Value, Operator1)
                    ' isauthorised is stored as 0 rather than null when unset.
                    .Rows(0)("isauthorised") = IIf(IsAuthorised = 0, 0, IsAuthorised)
                    ' A first entry starts at status 0. An edit moves the record to status 2 and
                    ' clears isauthorised, so it has to be authorised again.
                    If OperationType = EnumClass.BillLimitOperationType.AddEdit1 Then
                        .Rows(0)("status") = 0
                    Else
                        .Rows(0)("status") = 2
                        .Rows(0)("isauthorised") = 0
                    End If
                ElseIf OperationType = EnumClass.BillLimitOperationType.AUTHORIZE Then
                    ' Authorising stamps the current working date as the sanction date and sets
                    ' status 1, replacing whatever sanction date was held.
                    .Rows(0)("isauthorised") = vcYesFlag
                    .Rows(0)("sanctiondate") = vWorkingDate
                    .Rows(0)("supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                    .Rows(0)("status") = 1
                ElseIf OperationType = EnumClass.BillLimitOperationType.UnAuthorise Then
                    ' An edit pending authorisation (status 2) returns to status 1, and any other
                    ' status becomes 9. Status 0 never reaches here because InsertUpdateRecord
                    ' deletes that row instead of calling FillRs.
                    If Status = 2 Then
                        .Rows(0)("status") = 1
                    Else
                        .Rows(0)("status") = 9
                    End If
                    .Rows(0)("isauthorised") = vcYesFlag
                    .Rows(0)("supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)

                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Public Function SaveAll() As Boolean

    End Function

    ''' <summary>
    ''' Looks for a combined limit for the account first and, only when none exists, for the
    ''' requested pLimitType. The function returns False by default when neither lookup finds a row.
    ''' Authorise and unauthorise use GetRecordToAutho, while other operations use GetRecord.
    ''' </summary>
    Public Function GetRecord(ByVal pAcNo As Double, ByVal pLimitType As EnumClass.BillLimitType, ByVal pBranchCode As Integer) As Boolean
        Try
            Dim dataObj As New dBillsLimit
            ''get record for any limit

            If OperationType = EnumClass.BillLimitOperationType.AUTHORIZE Or OperationType = EnumClass.BillLimitOperationType.UnAuthorise Then
                rsMain = dataObj.GetRecordToAutho(pAcNo, EnumClass.BillLimitType.CombinedLimit, pBranchCode, "")
            Else
                rsMain = dataObj.GetRecord(pAcNo, EnumClass.BillLimitType.CombinedLimit, pBranchCode, "")
            End If

            ''Check Whether a record exist or not
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                ' Marks that the loaded row is the combined limit rather than the requested limit
                ' type.
                IsCombinedLimit = True
                GetRecord = True
            Else
                IsCombinedLimit = False
                ' In this fallback lookup, only AUTHORIZE uses GetRecordToAutho; UnAuthorise goes
                ' through GetRecord.
                If OperationType = EnumClass.BillLimitOperationType.AUTHORIZE Then
                    rsMain = dataObj.GetRecordToAutho(pAcNo, pLimitType, pBranchCode, "")
                Else
                    rsMain = dataObj.GetRecord(pAcNo, pLimitType, pBranchCode, "")
                End If
                ''Check Whether a record exist or not
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
            ' For edits, the caller may change or delete the record only while it is not
            ' authorised (IsAuthorised other than 1).
            If OperationType = EnumClass.BillLimitOperationType.AddEdit2 Then
                If IsAuthorised = 1 Then
                    AllowEdit = False
                    AllowDelete = False
                Else
                    AllowEdit = True
                    AllowDelete = True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Insert mode builds a fresh row, while other modes write into the rsMain that GetRecord
    ''' already loaded. The result is whatever dBillsLimit.InsertUpdateRecord returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim dataObj As New dBillsLimit
            Dim drCurRow As DataRow

            ' Fetched before FillRs because the AUTHORIZE branch writes vWorkingDate into the
            ' sanction date.
            vWorkingDate = FetchWorkingDate(BranchCode)

            ''Insert Record in History For Editing
            If OperationType = EnumClass.BillLimitOperationType.AddEdit2 Then
                ' The current record is saved to history before it is overwritten. Unauthorising
                ' an edit (status 2) later restores it from there.
                dataObj.InsRecInHist(Acno, limittype, BranchCode)
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' The query supplies a table with the right columns. FillRs writes row 0, so the
                ' added row is only the one written when the query returns no rows; IsValid checks
                ' this through its duplicate check for AddEdit1.
                rsMain = dataObj.GetRecord(Acno, limittype, BranchCode, "")
                drCurRow = rsMain.NewRow
                rsMain.Rows.Add(drCurRow)
            End If
            ' Unauthorising a record that was never authorised (status 0) deletes it instead of
            ' updating it.
            If OperationType = EnumClass.BillLimitOperationType.UnAuthorise AndAlso Status = 0 Then
                rsMain.Rows(0).Delete()
            Else
                FillRs()
            End If
            InsertUpdateRecord = dataObj.InsertUpdateRecord(rsMain)

            ' Status here is the value loaded by GetRecord, not the status 1 that FillRs just
            ' wrote to the row. The restore happens after the update is saved.
            If OperationType = EnumClass.BillLimitOperationType.UnAuthorise AndAlso Status = 2 Then
                dataObj.RestoreFromHist(Acno, limittype, BranchCode, RenewalDate)
            End If
            dataObj = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Collects every failed check into ErrorStr as messages ending in "|" rather than stopping at
    ''' the first. The return value depends only on whether ErrorStr is blank at the end.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim objDBillsLimitcate As New dBillsLimit
        Dim Rs As DataTable
        ErrorStr = ""
        Try
            objDBillsLimitcate = New dBillsLimit
            ' For a new entry, a record found only through GetRecordToAutho adds Msg0092. A record
            ' already returned by GetRecord adds both Msg0093 and Msg0094, each formatted with
            ' that record's renewal date.
            If OperationType = EnumClass.BillLimitOperationType.AddEdit1 Then
                Rs = objDBillsLimitcate.GetRecord(Acno, limittype, BranchCode, "")
                If Rs.Rows.Count = 0 Then
                    Rs = objDBillsLimitcate.GetRecordToAutho(Acno, limittype, BranchCode, "")
                    If Rs.Rows.Count <> 0 Then
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0092"), Rs.Rows(0)("RenewalDate")) & "|"
                    End If
                Else
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0093"), Rs.Rows(0)("RenewalDate")) & "|"
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0094") & "|"
                End If
            End If
            If OperationType = EnumClass.BillLimitOperationType.AddEdit1 Then
                ' Repeats the GetRecord lookup through fChkIfDuplicate, so an existing record also
                ' adds Msg0095.
                If fChkIfDuplicate(Acno, limittype, BranchCode) Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0095") & "|"
                End If
            End If

            ' The working date is only fetched when the branch exists, and the renewal-date
            ' comparison below uses it.
            If fValidateBranhCode() Then
                vWorkingDate = FetchWorkingDate(BranchCode)
            Else
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0096") & "|"
                IsValid = False
            End If
            If fValidateAcNo(Acno) = False Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0097") & "|"
            End If
            ' Zero or negative limits are rejected.
            If sanctionlimit <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0098") & "|"
            End If
            ' A renewal date is required and may not fall before the working date. For example, a
            ' working date of 10 Mar with a renewal date of 9 Mar adds Msg0100.
            If IsDateNull(RenewalDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0099") & "|"
            ElseIf CDate(RenewalDate) < vWorkingDate Then
                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0100"), vWorkingDate) & "|"
            End If
            ' An operator code of 0 means none was set, which FillRs would store as null.
            If Operator1 = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0101") & "|"
            End If
            If Trim(ErrorStr) = "" Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' A branch is valid when bBranchMaster can load its record.
    ''' </summary>
    Private Function fValidateBranhCode() As Boolean
        Try
            Dim objBranchMaster As New bBranchMaster
            Return objBranchMaster.GetRecord(BranchCode)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fValidateBranhCode", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' An account is valid when bAccounts.GetRecord finds it with these fixed arguments.
    ''' </summary>
    Private Function fValidateAcNo(ByVal pAcNo As Double) As Boolean
        Dim objAccount As bAccounts

        Try
            objAccount = New bAccounts
            Return objAccount.GetRecord(pAcNo, Nothing, 0, 0, True, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fValidateAcNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Any row returned by the data layer for this account, limit type and branch counts as a
    ''' duplicate.
    ''' </summary>
    Private Function fChkIfDuplicate(ByVal pAcNo As Double, ByVal pLimitType As EnumClass.BillLimitType, ByVal pBranchCode As Integer) As Boolean
        Dim objDBillsLimit As dBillsLimit
        Dim Rs As DataTable
        Try
            objDBillsLimit = New dBillsLimit
            With objDBillsLimit
                Rs = .GetRecord(pAcNo, pLimitType, pBranchCode, "")
            End With
            If Rs.Rows.Count > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fChkIfDuplicate", gModuleName)
        End Try
    End Function


End Class
