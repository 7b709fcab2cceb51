' Holds one buyer limit record (account, buyer, limit amounts, LC details and the operator,
' supervisor, status and authorisation fields) as properties, and moves it between those
' properties and a DataTable that comes from dBuyerLimit. GetRecord loads the table into rsMain
' and copies row 0 into the properties; InsertUpdateRecord copies the properties back into row 0,
' passes the whole table to dBuyerLimit to save, and then reloads the properties. rsMain is the
' shared state, so an update only works after an earlier GetRecord has left the row to change in
' it. Pass and Reject chain GetRecord and InsertUpdateRecord to record a supervisor's decision,
' while the list, next limit number and LC checks pass straight through to dBuyerLimit. Exceptions
' are rethrown through LANVOVEXError with the method and module name, and business-rule failures
' come back as "|"-terminated messages in strError or ErrorStr.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bBuyerLimit
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to every LANVOVEXError call, so a rethrown error names this class as well
    ''' as the method.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBuyerLimit"


    'local variable(s) to hold property value(s)
    Private mvarBranchCode As Integer 'local copy
    Private mvarAcno As Double 'local copy
    Private mvarBuyerCode As Integer 'local copy
    Private mvarBuyerLimit As Decimal 'local copy
    Private mvarTotalLimit As Decimal 'local copy
    Private mvarUnUsedLimit As Decimal 'local copy
    Private mvarTotalUnUsedLimit As Decimal 'local copy
    Private mvarErrorStr As String 'local copy
    Private mvarOperator As Short 'local copy
    Private mvarSupervisor As Short 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarIsAuthorised As Short 'local copy
    Private mvarLimitno As Integer 'local copy
    Private mvarBankName As String 'local copy
    Private mvarBranchName As String 'local copy
    Private mvarLCNo As String 'local copy
    ''' <summary>
    ''' Typed Object rather than Date so it can hold Nothing when the column is DBNull;
    ''' LCRenewalDate works the same way.
    ''' </summary>
    Private mvarLCDate As Object 'local copy
    Private mvarLCAmount As Decimal 'local copy
    Private mvarLCRenewalDate As Object 'local copy
    Private mvarLCreferenceNo As String 'local copy
    Private mvarRemarks As String 'local copy
    Private mvarLCType As Short 'local copy
    ''' <summary>
    ''' Filled by Pass and Reject with "|"-terminated messages. IsValid writes to ErrorStr instead,
    ''' so callers must read the right one for the method they called.
    ''' </summary>
    Public strError As String

    ''' <summary>
    ''' Table from the last GetRecord call, or the one built by InsertUpdateRecord; FillRs and
    ''' FillProperties always work on its row 0, so it links a load to a later save.
    ''' </summary>
    Private rsMain As DataTable

    Public Property Operator1() As Short
        Get
            Operator1 = mvarOperator
        End Get
        Set(ByVal Value As Short)
            mvarOperator = Value
        End Set
    End Property


    Public Property Supervisor() As Short
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Short)
            mvarSupervisor = Value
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


    Public Property IsAuthorised() As Short
        Get
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarIsAuthorised = Value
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


    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property


    Public Property BuyerCode() As Integer
        Get
            BuyerCode = mvarBuyerCode
        End Get
        Set(ByVal Value As Integer)
            mvarBuyerCode = Value
        End Set
    End Property


    Public Property BuyerLimit() As Decimal
        Get
            BuyerLimit = mvarBuyerLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarBuyerLimit = Value
        End Set
    End Property


    Public Property TotalLimit() As Decimal
        Get
            TotalLimit = mvarTotalLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarTotalLimit = Value
        End Set
    End Property


    Public Property UnUsedLimit() As Decimal
        Get
            UnUsedLimit = mvarUnUsedLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarUnUsedLimit = Value
        End Set
    End Property


    Public Property TotalUnUsedLimit() As Decimal
        Get
            TotalUnUsedLimit = mvarTotalUnUsedLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarTotalUnUsedLimit = Value
        End Set
    End Property


    Public Property ErrorStr() As String
        Get
            ErrorStr = mvarErrorStr
        End Get
        Set(ByVal Value As String)
            mvarErrorStr = Value
        End Set
    End Property


    Public Property Limitno() As Integer
        Get
            Limitno = mvarLimitno
        End Get
        Set(ByVal Value As Integer)
            mvarLimitno = Value
        End Set
    End Property


    Public Property BankName() As String
        Get
            BankName = mvarBankName
        End Get
        Set(ByVal Value As String)
            mvarBankName = Value
        End Set
    End Property


    Public Property BranchName() As String
        Get
            BranchName = mvarBranchName
        End Get
        Set(ByVal Value As String)
            mvarBranchName = Value
        End Set
    End Property


    Public Property LCNo() As String
        Get
            LCNo = mvarLCNo
        End Get
        Set(ByVal Value As String)
            mvarLCNo = Value
        End Set
    End Property


    Public Property LCDate() As Object
        Get
            LCDate = mvarLCDate
        End Get
        Set(ByVal Value As Object)
            mvarLCDate = Value
        End Set
    End Property


    Public Property LCAmount() As Decimal
        Get
            LCAmount = mvarLCAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarLCAmount = Value
        End Set
    End Property


    Public Property LCRenewalDate() As Object
        Get
            LCRenewalDate = mvarLCRenewalDate
        End Get
        Set(ByVal Value As Object)
            mvarLCRenewalDate = Value
        End Set
    End Property


    Public Property LCreferenceNo() As String
        Get
            LCreferenceNo = mvarLCreferenceNo
        End Get
        Set(ByVal Value As String)
            mvarLCreferenceNo = Value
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


    Public Property LCType() As Short
        Get
            LCType = mvarLCType
        End Get
        Set(ByVal Value As Short)
            mvarLCType = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps row 0 of rsMain onto the properties, turning DBNull into 0, "" or Nothing. rsMain
    ''' must hold at least one row, otherwise the failure is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            ' With Option Strict Off, each IIf returns Object and is converted implicitly to the
            ' property's type. IIf evaluates both branches, which is harmless here because reading
            ' the item has no side effects.
            With rsMain
                ' .Fields(0).Value belongs to BranchCode, which is a key field.
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                BuyerCode = IIf(IsDBNull(.Rows(0).Item("BuyerCode")), 0, .Rows(0).Item("BuyerCode"))
                BuyerLimit = IIf(IsDBNull(.Rows(0).Item("BuyerLimit")), 0, .Rows(0).Item("BuyerLimit"))
                TotalLimit = IIf(IsDBNull(.Rows(0).Item("TotalLimit")), 0, .Rows(0).Item("TotalLimit"))
                UnUsedLimit = IIf(IsDBNull(.Rows(0).Item("UnUsedLimit")), 0, .Rows(0).Item("UnUsedLimit"))
                TotalUnUsedLimit = IIf(IsDBNull(.Rows(0).Item("TotalUnUsedLimit")), 0, .Rows(0).Item("TotalUnUsedLimit"))
                ' These column names are lower case while FillRs writes "Supervisor", "Operator"
                ' and so on; DataTable column lookup ignores case, so both refer to the same
                ' columns.
                Supervisor = IIf(IsDBNull(.Rows(0).Item("supervisor")), 0, .Rows(0).Item("supervisor"))
                Operator1 = IIf(IsDBNull(.Rows(0).Item("operator")), 0, .Rows(0).Item("operator"))
                IsAuthorised = IIf(IsDBNull(.Rows(0).Item("isauthorised")), 0, .Rows(0).Item("isauthorised"))
                Status = IIf(IsDBNull(.Rows(0).Item("status")), 0, .Rows(0).Item("status"))
                Limitno = IIf(IsDBNull(.Rows(0).Item("Limitno")), 0, .Rows(0).Item("Limitno"))
                BankName = IIf(IsDBNull(.Rows(0).Item("BankName")), "", .Rows(0).Item("BankName"))
                BranchName = IIf(IsDBNull(.Rows(0).Item("BranchName")), "", .Rows(0).Item("BranchName"))
                LCNo = IIf(IsDBNull(.Rows(0).Item("LCNo")), "", .Rows(0).Item("LCNo"))
                ' DBNull becomes Nothing here, and GetDateForDB turns it back into a database
                ' value when FillRs runs.
                LCDate = IIf(IsDBNull(.Rows(0).Item("LCDate")), Nothing, .Rows(0).Item("LCDate"))
                LCAmount = IIf(IsDBNull(.Rows(0).Item("LCAmount")), 0, .Rows(0).Item("LCAmount"))
                LCRenewalDate = IIf(IsDBNull(.Rows(0).Item("LCRenewalDate")), Nothing, .Rows(0).Item("LCRenewalDate"))
                LCreferenceNo = IIf(IsDBNull(.Rows(0).Item("LCreferenceNo")), "", .Rows(0).Item("LCreferenceNo"))
                Remarks = IIf(IsDBNull(.Rows(0).Item("Remarks")), "", .Rows(0).Item("Remarks"))
                LCType = IIf(IsDBNull(.Rows(0).Item("LCType")), 0, .Rows(0).Item("LCType"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Reverse of FillProperties: writes each property into row 0 of rsMain, storing 0 or "" as
    ''' DBNull, so a load-then-save keeps empty values as nulls. For example, a BuyerLimit of 0 is
    ''' written as DBNull and reads back as 0. Needs rsMain to hold at least one row, otherwise the
    ''' failure is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain

                '(ii) For each property in the Properties collection, if it has a corresponding field in the Recordset, assign the property value to the field value

                '     .Fields(0).Value belongs to BranchCode, which is a key field.
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                .Rows(0).Item("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
                .Rows(0).Item("BuyerCode") = IIf(BuyerCode = 0, System.DBNull.Value, BuyerCode)
                .Rows(0).Item("BuyerLimit") = IIf(BuyerLimit = 0, System.DBNull.Value, BuyerLimit)
                .Rows(0).Item("TotalLimit") = IIf(TotalLimit = 0, System.DBNull.Value, TotalLimit)
                .Rows(0).Item("UnUsedLimit") = IIf(UnUsedLimit = 0, System.DBNull.Value, UnUsedLimit)
                .Rows(0).Item("TotalUnUsedLimit") = IIf(TotalUnUsedLimit = 0, System.DBNull.Value, TotalUnUsedLimit)
                .Rows(0).Item("Operator") = IIf(Operator1 = 0, System.DBNull.Value, Operator1)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
                .Rows(0).Item("Status") = IIf(Status = 0, System.DBNull.Value, Status)
                ' Unlike the other numeric fields, IsAuthorised is written as it is, so 0 is
                ' stored as 0 and not as DBNull.
                .Rows(0).Item("IsAuthorised") = IsAuthorised
                .Rows(0).Item("Limitno") = IIf(Limitno = 0, System.DBNull.Value, Limitno)
                .Rows(0).Item("BankName") = IIf(BankName = "", System.DBNull.Value, BankName)
                .Rows(0).Item("BranchName") = IIf(BranchName = "", System.DBNull.Value, BranchName)
                .Rows(0).Item("LCNo") = IIf(LCNo = "", System.DBNull.Value, LCNo)
                ' The Object date goes through GetDateForDB instead of an IIf, so a Nothing date
                ' is handled by that helper.
                .Rows(0).Item("LCDate") = GetDateForDB(LCDate)
                .Rows(0).Item("LCAmount") = IIf(LCAmount = 0, System.DBNull.Value, LCAmount)
                .Rows(0).Item("LCRenewalDate") = GetDateForDB(LCRenewalDate)
                .Rows(0).Item("LCreferenceNo") = IIf(LCreferenceNo = "", System.DBNull.Value, LCreferenceNo)
                .Rows(0).Item("Remarks") = IIf(Remarks = "", System.DBNull.Value, Remarks)
                .Rows(0).Item("LCType") = IIf(LCType = 0, System.DBNull.Value, LCType)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Loads a record by branch, account, buyer and limit number through dBuyerLimit and keeps the
    ''' table in rsMain for a later InsertUpdateRecord. It returns True only when at least one row
    ''' came back and row 0 was copied into the properties. The empty string passed last is an
    ''' argument of dBuyerLimit.GetRecord whose meaning is decided there.
    ''' </summary>
    Public Function GetRecord(ByRef pBranchCode As Integer, ByRef pAcNo As Double, ByRef pBuyerCode As Short, Optional ByVal pLimitNo As Short = 0) As Boolean

        'Fill the Properties collection with records found that fulfil the criteria.

        Dim obj As New dBuyerLimit
        Try
            'preserve the recordset for future updates
            rsMain = obj.GetRecord(pBranchCode, pAcNo, pBuyerCode, pLimitNo, "")

            ' On no match, the function returns its default False, and rsMain is left as the empty
            ' table that was returned.
            If rsMain.Rows.Count = 0 Then
                'no record found
                Exit Function
            Else
                FillProperties()
            End If


            GetRecord = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            ' Runs on success, on the early Exit Function, and on the error path.
            obj = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Passes the branch and optional supervisor straight to dBuyerLimit and returns its table as
    ''' is.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal lngBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dbOBj As New dBuyerLimit
        Try
            GetUnAuthorisedList = dbOBj.GetUnAuthorisedList(lngBranchId, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)
        Finally
            dbOBj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Authorises a pending record: loads it, stamps pSpr as supervisor, marks it authorised with
    ''' status 1, and saves the loaded row through InsertUpdateRecord. It returns False and leaves a
    ''' message in strError if the record is missing, if the supervisor equals the operator, or if
    ''' the save fails.
    ''' </summary>
    Public Function Pass(ByRef pBranchCode As Integer, ByRef pAcNo As Double, ByRef pBuyerCode As Short, ByVal limitNo As Short, ByRef pSpr As Short) As Boolean
        Try
            If GetRecord(pBranchCode, pAcNo, pBuyerCode, limitNo) Then
                Me.Supervisor = pSpr
                ' Operator1 was just read from the stored row, so this compares the person now
                ' authorising with the person who entered the record.
                If Me.Supervisor = Me.Operator1 Then
                    Me.strError = "Entry Operator and Authoriser can not be same|"
                    Me.strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0026") & "|"
                    Exit Function
                End If
                Me.IsAuthorised = 1
                Me.Status = 1
                ' Mode 2 is not Insert, so no row is added; FillRs writes into the row that
                ' GetRecord left in rsMain.
                If Me.InsertUpdateRecord(2) Then
                    Pass = True
                Else
                    Me.strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0038") & "|"
                End If
            Else
                ' Reached when GetRecord found no row, so nothing was changed.
                Me.strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as Pass but sets status 9 and does not check the operator against the supervisor,
    ''' so the person who entered a record can also reject it.
    ''' </summary>
    Public Function Reject(ByRef pBranchCode As Integer, ByRef pAcNo As Double, ByRef pBuyerCode As Short, ByVal pLimitNo As Short, ByRef pSpr As Short) As Boolean
        Try
            If GetRecord(pBranchCode, pAcNo, pBuyerCode, pLimitNo) Then
                Me.Supervisor = pSpr
                Me.IsAuthorised = 1
                Me.Status = 9
                If Me.InsertUpdateRecord(2) Then
                    Reject = True
                Else
                    Me.strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0027") & "|"
                End If
            Else
                Me.strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the properties through dBuyerLimit. In Insert mode it first runs IsValid and, if that
    ''' passes, appends a new row. In any other mode it writes into row 0 of the table from an
    ''' earlier GetRecord. It returns the result of dBuyerLimit.InsertUpdateRecord, or False when
    ''' validation fails, in which case ErrorStr holds the reasons.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim obj As New dBuyerLimit
        Try

            ' Without this, a call before any GetRecord would fail on a null table; in non-insert
            ' modes the empty table then makes FillRs fail on row 0.
            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                If Me.IsValid Then
                    ' set .Fields(0).Value to blank so that GetRecord doesn't try to filter.
                    GetRecord(0, 0, 0, 0)

                    ' The row is created from rsMain as GetRecord(0, 0, 0, 0) left it, so the new
                    ' row has that table's columns before FillRs fills it.
                    Dim dr As DataRow
                    dr = rsMain.NewRow()
                    rsMain.Rows.Add(dr)
                Else
                    Return False
                End If
            End If

            '4.Get the Properties collection from the collection of editable info values.
            FillRs()


            'insert / update the record
            InsertUpdateRecord = obj.InsertUpdateRecord(rsMain)
            ' Copies row 0 back into the properties after the save, so they match the table as it
            ' stands after dBuyerLimit's call.
            FillProperties()


            obj = Nothing
            If InsertUpdateRecord = True Then
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            obj = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Passes through to dBuyerLimit. The account number is a Long here while the Acno property is
    ''' a Double, so callers convert it.
    ''' </summary>
    Public Function GetNextLimitNo(ByVal branchcode As Integer, ByVal acno As Long, ByVal buyerCode As Integer) As Integer
        Dim obj As New dBuyerLimit
        Try
            GetNextLimitNo = obj.GetNextLimitNo(branchcode, acno, buyerCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextLimitNo", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the list options through to dBuyerLimit and returns its table unchanged.
    ''' </summary>
    Public Function GetList(ByRef intListOpt As myListOptions) As DataTable
        Dim obj As dBuyerLimit
        Try

            obj = New dBuyerLimit
            GetList = obj.GetList(intListOpt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks the Acno account and the BranchCode/BuyerCode buyer, and runs every check even after
    ''' one fails. Each failure appends its own "|"-terminated message to ErrorStr, which is never
    ''' cleared here, so messages from earlier calls remain.
    ''' </summary>
    Public Function IsValid() As Boolean

        Dim obj As bAccounts
        Dim objBuyer As bBuyerMaster
        Try
            obj = New bAccounts
            objBuyer = New bBuyerMaster

            ' Starts as True, and each failing check sets it to False.
            IsValid = True
            If obj.GetRecord(Acno, Nothing, 0, 0.0F, True, True) Then

                ' Only accounts whose BaseType is 4, 2 or 3 go on to the IsValidAccount check; any
                ' other type adds Msg0118.
                If obj.BaseType = 4 Or obj.BaseType = 2 Or obj.BaseType = 3 Then
                    If obj.IsValidAccount() Then

                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0117") & "|" 'Account is already attached to specified buyer account no., Please change the data
                        IsValid = False
                    End If
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0118") & "|" 'Account is of invalid type,Please specify Saving/ Current / Loan
                    IsValid = False
                End If
            Else
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0119") & "|" 'Invalid account specified
                IsValid = False
            End If
            ' A separate bBuyerMaster lookup by branch and buyer code; it runs whether or not the
            ' account checks passed.
            If objBuyer.GetRecord(BranchCode, BuyerCode) Then

            Else
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0120") & "|" 'Buyer does not exist
                IsValid = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            obj = Nothing
            objBuyer = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the LC number and date to dBuyerLimit and returns its answer; it does not read or
    ''' change this object's LC properties.
    ''' </summary>
    Public Function ValidateLcDetails(ByVal lcNo As String, ByVal lcDate As DateTime) As Boolean
        Dim objBuyerLimit As New dBuyerLimit
        Try
            Return objBuyerLimit.ValidateLcDetails(lcNo, lcDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidateLcDetails", gModuleName)
        Finally
            objBuyerLimit = Nothing
        End Try
    End Function
End Class
