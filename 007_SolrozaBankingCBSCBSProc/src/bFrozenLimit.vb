' Manages a frozen-limit entry: an amount frozen on one limit of an account between two dates,
' with the fields that record who entered it and who authorised it. One record is held in the
' single-row table rsMain. GetRecord loads it and copies it into the properties, and
' InsertUpdateRecord refills it from the properties before handing it to dFrozenLimit to store.
' PassReject and PassRejectForCancel each reload a record by its Auto key, set the supervisor
' fields and save through InsertUpdateRecord, using the blnPass and blnReject flags to keep the
' cancel marking out of that save. IsValidMain and IsValidDetail check the account, the limit and
' the amount before a save, and report failures through ErrorStr.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Windows.Forms
Public Class bFrozenLimit
    Inherits BusinessCommon
    ''' <summary>
    ''' Tag passed with every wrapped exception in this class, alongside the method name.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFrozenLimit"

    Dim mvarAuto As Integer
    Dim mvarBranchCode As Integer
    Dim mvarAcno As Double
    Dim mvarLimitNo As Short
    ''' <summary>
    ''' The date fields are Object so they can hold System.DBNull.Value as well as a date;
    ''' FillProperties stores DBNull here when the column is null.
    ''' </summary>
    Dim mvarFrozenFrom As Object
    Dim mvarFrozenUpto As Object
    Dim mvarFrozenAmount As Decimal
    Dim mvarEntryDate As Object
    Dim mvarOperator As Integer
    Dim mvarSupervisor As Integer
    Dim mvarAuthoDate As Object
    Dim mvarAuthorised As Short
    Dim mvarStatus As Short

    ''' <summary>
    ''' Set by PassReject or PassRejectForCancel just before they call InsertUpdateRecord, which
    ''' reads them to skip the MarkForCancel step and then clears both.
    ''' </summary>
    Dim blnPass As Boolean
    Dim blnReject As Boolean

    ''' <summary>
    ''' When True, a plain save sets Status to 9 and Authorised to 0; no method here resets it, so
    ''' it stays in force for later saves on the same instance.
    ''' </summary>
    Public MarkForCancel As Boolean
    Public AccountName As String
    ''' <summary>
    ''' Holds the limit's Amount after GetRecord but its DrawingPower after IsValidMain;
    ''' IsValidDetail compares FrozenAmount with whichever was set last.
    ''' </summary>
    Public LimitAmount As Decimal
    Public SecurityNature As Short
    Public SecurityNatureDesc As String

    ''' <summary>
    ''' Each message placed here ends with "|"; IsValidMain clears it at the start.
    ''' </summary>
    Public ErrorStr As String
    Public DispAcAlpha As String
    Public DispAcCurrency As String

    Dim vWorkingDate As Object
    ''' <summary>
    ''' Single-row buffer shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; an
    ''' update writes back over whatever row the last GetRecord on this instance loaded.
    ''' </summary>
    Dim rsMain As New DataTable

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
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
    Public Property LimitNo() As Short
        Get
            LimitNo = mvarLimitNo
        End Get
        Set(ByVal value As Short)
            mvarLimitNo = value
        End Set
    End Property
    Public Property FrozenFrom() As Object
        Get
            FrozenFrom = mvarFrozenFrom
        End Get
        Set(ByVal value As Object)
            mvarFrozenFrom = value
        End Set
    End Property
    Public Property FrozenUpto() As Object
        Get
            FrozenUpto = mvarFrozenUpto
        End Get
        Set(ByVal value As Object)
            mvarFrozenUpto = value
        End Set
    End Property
    Public Property FrozenAmount() As Decimal
        Get
            FrozenAmount = mvarFrozenAmount
        End Get
        Set(ByVal value As Decimal)
            mvarFrozenAmount = value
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
    ''' Copies row 0 of rsMain into the properties, turning null numeric columns into 0 and null
    ''' date columns into DBNull. It needs at least one row, and GetRecord calls it only after
    ''' checking the count.
    ''' </summary>
    Private Sub FillProperties()
        Try

            With rsMain
                Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Acno = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))
                LimitNo = IIf(IsDBNull(.Rows(0)("LimitNo")), 0, .Rows(0)("LimitNo"))
                FrozenFrom = IIf(IsDBNull(.Rows(0)("FrozenFrom")), System.DBNull.Value, .Rows(0)("FrozenFrom"))
                FrozenUpto = IIf(IsDBNull(.Rows(0)("FrozenUpto")), System.DBNull.Value, .Rows(0)("FrozenUpto"))
                FrozenAmount = IIf(IsDBNull(.Rows(0)("FrozenAmount")), 0, .Rows(0)("FrozenAmount"))
                EntryDate = IIf(IsDBNull(.Rows(0)("EntryDate")), System.DBNull.Value, .Rows(0)("EntryDate"))
                Operator_Renamed = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                AuthoDate = IIf(IsDBNull(.Rows(0)("AuthoDate")), System.DBNull.Value, .Rows(0)("AuthoDate"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillPropertiesr", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: a zero branch, account, limit number, operator or supervisor is
    ''' stored as DBNull, while FrozenAmount, Authorised and Status are written even when zero. The
    ''' Auto column of the row is left as it is.
    ''' </summary>
    Private Sub FillRs()
        Try

            With rsMain
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                .Rows(0)("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
                .Rows(0)("LimitNo") = IIf(LimitNo = 0, System.DBNull.Value, LimitNo)
                .Rows(0)("FrozenFrom") = IIf(IsDateNull(FrozenFrom), System.DBNull.Value, FrozenFrom)
                .Rows(0)("FrozenUpto") = IIf(IsDateNull(FrozenUpto), System.DBNull.Value, FrozenUpto)
                .Rows(0)("FrozenAmount") = FrozenAmount
                .Rows(0)("EntryDate") = IIf(IsDateNull(EntryDate), System.DBNull.Value, EntryDate)
                .Rows(0)("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
                .Rows(0)("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
                .Rows(0)("AuthoDate") = IIf(IsDateNull(AuthoDate), System.DBNull.Value, AuthoDate)
                .Rows(0)("Authorised") = Authorised
                .Rows(0)("Status") = Status
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' A nonzero row count counts as True. With no match for lgAuto it returns False, leaves the
    ''' properties unchanged, and rsMain still becomes the empty result. On a match it also fills
    ''' DispAcAlpha, AccountName and DispAcCurrency from the account, and LimitAmount and
    ''' SecurityNatureDesc from the limit.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        'Forms queries the corresponding arecord in the table
        'and returns a boolean value for the success. Also populates properties
        Dim dFrozenLimit As New dFrozenLimit
        Dim bAccounts As New bAccounts
        Try
            dFrozenLimit = New dFrozenLimit
            rsMain = dFrozenLimit.GetRecord(lgAuto)
            If rsMain.Rows.Count Then
                FillProperties()
                bAccounts = New bAccounts
                bAccounts.GetAcAlpha_Name_Currency(mvarAcno, DispAcAlpha, AccountName, DispAcCurrency)
                LimitDetails()
                GetRecord = True
            End If
            dFrozenLimit = Nothing
            bAccounts = Nothing
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns what dFrozenLimit.InsertUpdateRecord reports. For an update, rsMain must already
    ''' hold the record from GetRecord, because FillRs overwrites row 0 of that table.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        'Forms updates properties to the table and returns a boolean for the suceess
        Dim dFrozenLimit As New dFrozenLimit
        Dim blnSuccess As Boolean
        Try
            dFrozenLimit = New dFrozenLimit
            ' Insert mode, or a missing table, starts from GetRecord(0), which replaces rsMain
            ' with the result for key 0. It then stamps EntryDate with the working date of
            ' BranchCode and appends a row for FillRs to fill, so BranchCode must be set first.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
                EntryDate = FetchWorkingDate(BranchCode)
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            ' Cancel marking applies only to a plain save. A pass or reject sets blnPass or
            ' blnReject for its own save, and they are cleared below once this check is done.
            If blnPass = False And blnReject = False Then
                If MarkForCancel = True Then
                    Status = 9
                    Authorised = 0
                End If
            End If
            ' Cleared before the write so that a flag from one pass or reject cannot suppress the
            ' cancel marking on a later plain save.
            blnPass = False
            blnReject = False
            FillRs()
            blnSuccess = dFrozenLimit.InsertUpdateRecord(rsMain)

            dFrozenLimit = Nothing
            InsertUpdateRecord = blnSuccess
        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns False without saving when the record is not found. Any intPassRej other than Pass or
    ''' Reject sets no flag, so the reloaded record is saved as a plain save.
    ''' </summary>
    Public Function PassReject(ByVal lgAuto As Integer, ByVal iSpr As Integer, ByVal intPassRej As TransactionPassRejectEnum) As Boolean
        'Forms is used to populate these set of values
        'Calls the update method to write the values.
        Dim rsTemp As New DataTable
        Dim blnSuccess As Boolean
        Try

            ' Example: PassReject(15, 7, Reject) on a found record saves Supervisor 7, Authorised
            ' 1, Status 9 and AuthoDate set to the working date; because blnReject is True,
            ' MarkForCancel has no effect on this save.
            blnSuccess = GetRecord(lgAuto)
            If blnSuccess = True Then
                Dim dtDate As Object
                dtDate = FetchWorkingDate(BranchCode)
                If intPassRej = Enums.EnumClass.TransactionPassRejectEnum.Pass Then

                    blnPass = True
                    Supervisor = iSpr
                    Authorised = 1
                    AuthoDate = dtDate
                ElseIf intPassRej = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                    blnReject = True
                    Supervisor = iSpr
                    Authorised = 1
                    Status = 9
                    AuthoDate = dtDate
                End If
                blnSuccess = InsertUpdateRecord(DataUpdateEnum.Update)
            End If
            PassReject = blnSuccess
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Adds a display label to each row: Authorised 0 becomes "Autho" and any other value
    ''' "Un-Autho". The table from dFrozenLimit must already contain the authostat column, because
    ''' the loop assigns into it without adding it.
    ''' </summary>
    Public Function GetAvailableListByAcno_LmtNo(ByVal dblAcNo As Double, ByVal intLmtNo As Short) As DataTable
        Dim dFrozenLimit As New dFrozenLimit
        Dim rsTemp As New DataTable
        Dim rsRow As DataRow
        Try
            dFrozenLimit = New dFrozenLimit
            rsTemp = dFrozenLimit.GetAvailableListByAcno_LmtNo(dblAcNo, intLmtNo)
            If rsTemp.Rows.Count Then
                For Each rsRow In rsTemp.Rows
                    If rsRow("Authorised") = 0 Then
                        rsRow("authostat") = "Autho"
                    Else
                        rsRow("authostat") = "Un-Autho"
                    End If
                Next
            End If
            dFrozenLimit = Nothing
            GetAvailableListByAcno_LmtNo = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvailableListByAcno_LmtNo", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the list from dFrozenLimit for lgBranchId with no changes made here.
    ''' </summary>
    Public Function GetListForCancelEntry(ByVal lgBranchId As Integer) As DataTable
        Dim dFrozenLimit As New dFrozenLimit
        Dim rsTemp As New DataTable
        Try
            dFrozenLimit = New dFrozenLimit
            rsTemp = dFrozenLimit.GetListForCancelEntry(lgBranchId)
            dFrozenLimit = Nothing
            GetListForCancelEntry = rsTemp


        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetListForCancelEntry", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Works with the MarkForCancel save, which leaves Status 9 and Authorised 0. Pass keeps the
    ''' loaded Status and records the supervisor and date. Reject sets Status back to 0 without
    ''' touching Supervisor or AuthoDate. Both set Authorised to 1. When no record is found the
    ''' function returns False without saving.
    ''' </summary>
    Public Function PassRejectForCancel(ByVal lgAuto As Integer, ByVal iSpr As Integer, ByVal intPassReject As TransactionPassRejectEnum) As Boolean
        'Forms is used to populate these set of values
        'Calls the update method to write the values.
        Dim blnSuccess As Boolean
        Try

            blnSuccess = GetRecord(lgAuto)
            If blnSuccess = True Then
                Dim dtDate As Object
                dtDate = FetchWorkingDate(BranchCode)
                If intPassReject = TransactionPassRejectEnum.Pass Then

                    blnPass = True
                    Authorised = 1
                    Supervisor = iSpr
                    AuthoDate = dtDate
                ElseIf intPassReject = TransactionPassRejectEnum.Reject Then
                    ' blnReject stops InsertUpdateRecord from applying MarkForCancel again, which
                    ' would turn Status 0 back into 9 if that field is still True on this
                    ' instance.
                    blnReject = True
                    Authorised = 1
                    Status = 0

                End If
                blnSuccess = InsertUpdateRecord(DataUpdateEnum.Update)
                PassRejectForCancel = blnSuccess
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectForCancel", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Checks run in order and stop at the first failure: account number, limit number, account
    ''' exists, account is valid, limit exists, limit Status is not 9, limit Authorised is 0, and
    ''' the frozen-entry lookup returns no rows. Along the way it fills the display fields and sets
    ''' LimitAmount from the limit's DrawingPower.
    ''' </summary>
    Public Function IsValidMain() As Boolean
        Dim bAccounts As New bAccounts
        Dim bLimitAccount As New bLimitAccount
        Dim dFrozenLimit As New dFrozenLimit
        Dim rsTemp As New DataTable
        Try
            IsValidMain = True
            ErrorStr = ""
            bAccounts = New bAccounts
            bLimitAccount = New bLimitAccount
            dFrozenLimit = New dFrozenLimit
            ' Fetched before the field checks but used only by the frozen-entry lookup; it needs
            ' BranchCode to be set already.
            vWorkingDate = FetchWorkingDate(BranchCode)
            If Acno = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0685") & "|"

                IsValidMain = False
                Exit Function
            End If
            If LimitNo = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0595") & "|"

                IsValidMain = False
                Exit Function
            End If
            If bAccounts.GetRecord(Acno) Then
                DispAcAlpha = bAccounts.AccountType.AlphaCode
                DispAcCurrency = bAccounts.CurrencyCode
                AccountName = bAccounts.Name
                If bAccounts.IsValidAccount = False Then
                    ErrorStr = bAccounts.ErrorStr
                    IsValidMain = False
                    Exit Function
                End If

                If bLimitAccount.GetRecord(Acno, LimitNo) = True Then
                    SecurityNature = bLimitAccount.SecurityCode
                    SecurityNatureDesc = bLimitAccount.SecurityNatureDesc
                    LimitAmount = bLimitAccount.DrawingPower
                    If bLimitAccount.Status = 9 Then
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg0686") & "|"
                        IsValidMain = False
                        Exit Function
                    ElseIf bLimitAccount.Authorised <> 0 Then
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg0599") & "|"

                        IsValidMain = False
                        Exit Function
                    Else
                        ' Any row returned for this account, limit and working date fails the
                        ' check with Msg0687.
                        rsTemp = dFrozenLimit.GetValidListToCheckForEntry(Acno, LimitNo, CDate(vWorkingDate))
                        If rsTemp.Rows.Count Then
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg0687") & "|"
                            IsValidMain = False
                            Exit Function
                        Else
                            'OK

                        End If
                    End If
                Else
                    'Limit does not exists
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0688") & "|"

                    IsValidMain = False
                    Exit Function
                End If

            Else
                'Account does not exist.
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0171") & "|"

                IsValidMain = False
                Exit Function
            End If
        Catch ex As Exception

            Throw LANVOVEXError(ex, "IsValidMain", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Runs IsValidMain first, which also loads LimitAmount from DrawingPower, then rejects a
    ''' FrozenAmount strictly greater than it. Example: a DrawingPower of 50000 allows 50000 but
    ''' rejects 50000.01 with Msg0689, which replaces ErrorStr rather than being appended to it.
    ''' </summary>
    Public Function IsValidDetail() As Boolean
        Try
            IsValidDetail = True
            If IsValidMain = False Then
                IsValidDetail = False
                Exit Function
            End If
            If FrozenAmount > LimitAmount Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0689") & "|"
                IsValidDetail = False
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDetail", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Called by GetRecord to set LimitAmount from the limit's Amount, not its DrawingPower, and to
    ''' set SecurityNatureDesc. If the limit is not found, both keep their previous values. Acno and
    ''' LimitNo must already be filled from the loaded row.
    ''' </summary>
    Private Function LimitDetails()
        Dim bLimitAccount As New bLimitAccount
        Try
            bLimitAccount = New bLimitAccount
            If bLimitAccount.GetRecord(Acno, LimitNo) = True Then
                LimitAmount = bLimitAccount.Amount
                SecurityNatureDesc = bLimitAccount.SecurityNatureDesc
            End If
            bLimitAccount = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SecurityNatureDesc", g_modName)
        End Try
    End Function

End Class
