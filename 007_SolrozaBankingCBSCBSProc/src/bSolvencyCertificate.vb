' Holds one solvency certificate record in private backing fields, loading them from and writing
' them back to the first row of a DataTable that dSolvencyCertificate supplies. GetRecord fetches
' the row, fills the properties, then looks up the signer's name and the account's name, alpha
' code and currency. InsertUpdateRecord copies the properties back into the table and passes it to
' the data class. PassReject chains both steps for authorisation, and IsValid checks the account
' before a save. Each method rethrows failures through LANVOVEXError with its own name and
' gModuleName.
Imports Solroza.Banking.CBS.Enums.EnumClass

Imports Solroza.Banking.CBS.CBSData

Public Class bSolvencyCertificate
    Inherits BusinessCommon

    Const gModuleName = "iCBSProc.bSolvencyCertificate"

    Private mvarAuto As Integer 'local copy
    Private mvarAcno As Double 'local copy
    Private mvarCertificateDate As Object 'local copy
    Private mvarRemarks As String 'local copy
    Private mvarSignedBy As Integer 'local copy
    Private mvarDesignation As String 'local copy
    Private mvarCharges As Decimal 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarStatus As Integer 'local copy
    Private mvarIsAuthorised As Integer 'local copy
    Private mvarChargesPattern As String 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarAcName As String
    Private mvarEntryNode As Short
    Private mvarAuthoriseNode As Short
    Private mvarSignedByName As String

    ''' <summary>
    ''' These public fields are filled by GetRecord and IsValid from the account lookup or
    ''' validation; FillRs never writes them, so they are not saved with the record.
    ''' </summary>
    Public AcAlpha As String
    Public AcCurrency As String
    Public ErrorStr As String

    Public Property SignedByName() As String
        Get
            SignedByName = CStr(mvarSignedByName)
        End Get
        Set(ByVal Value As String)
            mvarSignedByName = CStr(Value)
        End Set
    End Property

    Public Property AuthoriseNode() As Short
        Get
            AuthoriseNode = CShort(mvarAuthoriseNode)
        End Get
        Set(ByVal Value As Short)
            mvarAuthoriseNode = Value
        End Set
    End Property

    Public Property EntryNode() As Short
        Get
            EntryNode = CShort(mvarEntryNode)
        End Get
        Set(ByVal Value As Short)
            mvarEntryNode = Value
        End Set
    End Property

    ''' <summary>
    ''' The value is stored as an Integer but exposed as a String: the setter runs CInt, so "12" is
    ''' kept as 12 and read back as "12", while a non-numeric string throws.
    ''' </summary>
    Public Property BranchCode() As String
        Get
            BranchCode = CStr(mvarBranchCode)
        End Get
        Set(ByVal Value As String)
            mvarBranchCode = CInt(Value)
        End Set
    End Property

    Public Property AcName() As String
        Get
            AcName = CStr(mvarAcName)
        End Get
        Set(ByVal Value As String)
            mvarAcName = CStr(Value)
        End Set
    End Property

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property ChargesPattern() As String
        Get
            ChargesPattern = mvarChargesPattern
        End Get
        Set(ByVal Value As String)
            mvarChargesPattern = Value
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

    Public Property CertificateDate() As Object
        Get
            CertificateDate = mvarCertificateDate
        End Get
        Set(ByVal Value As Object)
            mvarCertificateDate = Value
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

    Public Property SignedBy() As Integer
        Get
            SignedBy = mvarSignedBy
        End Get
        Set(ByVal Value As Integer)
            mvarSignedBy = Value
        End Set
    End Property

    Public Property Designation() As String
        Get
            Designation = mvarDesignation
        End Get
        Set(ByVal Value As String)
            mvarDesignation = Value
        End Set
    End Property

    Public Property Charges() As Decimal
        Get
            Charges = mvarCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarCharges = Value
        End Set
    End Property

    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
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

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property

    Public Property IsAuthorised() As Integer
        Get
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(ByVal Value As Integer)
            mvarIsAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' rsMain and dr are shared by FillProperties, FillRs, GetRecord and InsertUpdateRecord; rsMain
    ''' is replaced on each GetRecord call, and dr is repointed by each method that touches a row.
    ''' </summary>
    Dim rsMain As DataTable
    Dim dr As DataRow
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so rsMain must hold at least one row, which
    ''' GetRecord checks before calling here. Null columns become 0 or an empty string, except
    ''' CertificateDate, which keeps DBNull.
    ''' </summary>
    Private Sub FillProperties()
        Try
            dr = rsMain.Rows(0)

            Auto = IIf(IsDBNull(dr("Auto")) = True, 0, dr("Auto"))
            Acno = IIf(IsDBNull(dr("AcNo")) = True, 0, dr("AcNo"))
            CertificateDate = IIf(IsDBNull(dr("CertificateDate")) = True, DBNull.Value, dr("CertificateDate"))
            Remarks = IIf(IsDBNull(dr("Remarks")) = True, "", dr("Remarks"))
            SignedBy = IIf(IsDBNull(dr("SignedBy")) = True, 0, dr("SignedBy"))
            Designation = IIf(IsDBNull(dr("Designation")) = True, "", dr("Designation"))
            Charges = IIf(IsDBNull(dr("Charges")) = True, 0, dr("Charges"))
            Operator_Renamed = IIf(IsDBNull(dr("Operator")) = True, 0, dr("Operator"))
            Supervisor = IIf(IsDBNull(dr("Supervisor")) = True, 0, dr("Supervisor"))
            Status = IIf(IsDBNull(dr("Status")) = True, 0, dr("Status"))
            ChargesPattern = IIf(IsDBNull(dr("ChargesPattern")) = True, "", dr("ChargesPattern"))
            ' The value goes through the BranchCode setter, so it is converted with CInt before it
            ' is stored.
            BranchCode = IIf(IsDBNull(dr("branchcode")) = True, 0, dr("branchcode"))
            EntryNode = IIf(IsDBNull(dr("EntryNode")) = True, 0, dr("EntryNode"))
            AuthoriseNode = IIf(IsDBNull(dr("AuthoriseNode")) = True, 0, dr("AuthoriseNode"))
            IsAuthorised = IIf(IsDBNull(dr("IsAuthorised")) = True, 0, dr("IsAuthorised"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Works as the inverse of FillProperties: optional columns get DBNull when the property is 0
    ''' or empty. For example, Charges 0 is saved as NULL and read back as 0. BranchCode, EntryNode,
    ''' Status and IsAuthorised are written even when zero, and Auto is not written at all.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)

            dr("AcNo") = Acno
            dr("CertificateDate") = CertificateDate
            dr("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
            dr("SignedBy") = IIf(SignedBy = 0, DBNull.Value, SignedBy)
            dr("Designation") = IIf(Designation = "", DBNull.Value, Designation)
            dr("Charges") = IIf(Charges = 0, DBNull.Value, Charges)
            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr("ChargesPattern") = IIf(ChargesPattern = "", DBNull.Value, ChargesPattern)
            dr("BranchCode") = BranchCode
            dr("EntryNode") = EntryNode
            dr("AuthoriseNode") = IIf(AuthoriseNode = 0, DBNull.Value, AuthoriseNode)
            dr("Status") = Status
            dr("IsAuthorised") = IsAuthorised
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Public Sub SaveAll()
        Try
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveAll", gModuleName)
        End Try
    End Sub

    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Dim objActMas As bAccounts
        Dim objUser As bUsers
        Try
            objUser = New bUsers
            objActMas = New bAccounts
            ' If no table or no rows come back, the properties keep their earlier values and the
            ' function returns its default of False.
            rsMain = New dSolvencyCertificate().GetRecord(pAuto)
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count <> 0 Then
                FillProperties()
                ' The user and account lookups run after FillProperties because they key on the
                ' SignedBy and Acno values just read from the row. A failed lookup leaves the
                ' earlier name values unchanged.
                If objUser.GetRecord(SignedBy) = True Then
                    SignedByName = objUser.Name
                End If
                ' True is set as soon as the row is found, even when the account lookup that
                ' follows fails.
                GetRecord = True
                If objActMas.GetRecord(Acno) Then
                    AcName = objActMas.Name
                    AcAlpha = objActMas.AccountType.AlphaCode
                    AcCurrency = objActMas.CurrencyCode
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objUser = Nothing
            objActMas = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim ds As dSolvencyCertificate
        Try
            ds = New dSolvencyCertificate()

            ' Reloading through GetRecord(0) makes sure rsMain exists with its columns before a
            ' new row is added. An update reuses the table loaded by an earlier GetRecord. Because
            ' Or evaluates both sides, the check also runs when rsMain is already set.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' NewRow builds a row with the table's columns and appends it to rsMain before the
                ' property values are copied in.
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If

            FillRs()
            ' The success flag is whatever the data class returns for saving the whole table.
            InsertUpdateRecord = ds.InsertUpdateRecord(rsMain)
            ds = Nothing
            If InsertUpdateRecord Then
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim rsTmp As DataTable
        Try
            rsTmp = New dSolvencyCertificate().GetList()
            ' An empty or missing table is returned as Nothing, so callers must test for Nothing
            ' rather than for zero rows.
            If Not rsTmp Is Nothing AndAlso rsTmp.Rows.Count <> 0 Then
                GetList = rsTmp
            Else
                GetList = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            rsTmp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' pBranchCode and pSpr, which defaults to 0, are forwarded unchanged to the data class's
    ''' GetUnAuthorisedList.
    ''' </summary>
    Public Function GetUnAutoriseList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim ds As dSolvencyCertificate
        Try
            ds = New dSolvencyCertificate()
            GetUnAutoriseList = ds.GetUnAuthorisedList(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAutoriseList", gModuleName)
        End Try
    End Function
    Public Function PassReject(ByVal pnSpr As Integer, ByVal pnAuto As Integer, ByVal pAuthoNode As Short, ByVal pntPassReject As TransactionPassRejectEnum) As Boolean
        Dim d As Object
        Try
            d = gWorkingDateOfHO()
            PassReject = False
            ' Loading through GetRecord first fills rsMain and the properties, so the update below
            ' rewrites the loaded record. If the record is missing, the function returns False and
            ' nothing is saved.
            If GetRecord(pnAuto) = True Then
                ' Both outcomes mark the record as authorised and record the supervisor; only the
                ' Status value tells pass from reject.
                IsAuthorised = 1
                Supervisor = pnSpr
                If pntPassReject = TransactionPassRejectEnum.Pass Then
                    ' Pass sets Status 1 and stores the authorising node; Reject below sets Status
                    ' 9 and keeps the existing AuthoriseNode. Any other enum value saves nothing
                    ' and returns False.
                    Status = 1
                    AuthoriseNode = pAuthoNode
                    If InsertUpdateRecord(DataUpdateEnum.Update) Then
                        PassReject = True
                    End If
                ElseIf pntPassReject = TransactionPassRejectEnum.Reject Then
                    Status = 9
                    If InsertUpdateRecord(DataUpdateEnum.Update) Then
                        PassReject = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", gModuleName)
        End Try
    End Function
    Public Function IsValid() As Boolean
        'This function will check all the data in the properties
        ' and will fill the error string with the corresponding errors
        Dim objAcc As bAccounts
        Try
            objAcc = New bAccounts
            ' A successful account lookup also refreshes AcName, AcAlpha and AcCurrency, as
            ' GetRecord does.
            If objAcc.GetRecord(Acno) Then
                AcName = objAcc.Name
                AcAlpha = objAcc.AccountType.AlphaCode
                AcCurrency = objAcc.CurrencyCode
                If objAcc.IsValidAccount() = False Then
                    ' Messages are appended with a trailing "|" and ErrorStr is never cleared
                    ' here, so errors pile up across calls; two failures give "first|second|".
                    ErrorStr = ErrorStr + objAcc.ErrorStr + "|"
                    IsValid = False
                    Exit Function
                End If
            Else
                ' A missing account adds the common resource message Msg1343 and fails validation
                ' at once.
                ErrorStr = ErrorStr + GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1343") + "|"
                IsValid = False
                Exit Function
            End If
            ' Only the account is checked, so the record is valid once the account exists and
            ' passes IsValidAccount.
            IsValid = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            objAcc = Nothing
        End Try
    End Function
End Class
