' Keeps one document-receive row in rsMain and moves it between that table and the typed
' properties: GetRecord or GetRecordByAcno_Limit fetch the table through
' CBSData.dDocumentReceiveMaster and then FillProperties copies row 0 into the properties, while
' InsertUpdateRecord runs FillRs to push the properties back into row 0 and hands the same table
' to the data layer. An update therefore depends on a load having filled rsMain first. IsValidMain
' checks the account and its limit through bAccounts and bLimitAccount before a save, filling the
' display fields and building ErrorStr. GetListByAcno and GetPendingDocumentDetails return tables
' straight from the data layer without touching rsMain. Option Strict Off lets the IIf results,
' typed Object, convert implicitly on assignment.
Option Strict Off
Option Explicit On


''' <summary>
''' Business object for one document-receive record against an account limit. It keeps the record in
''' rsMain between a load and a save, and wraps data layer errors through LANVOVEXError.
''' </summary>
Public Class bDocumentReceiveMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError to identify this class in rethrown errors.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDocumentReceiveMaster"

    '****
    '***** Properties
    '****

    Private mvarAuto As Integer
    ''' <summary>
    ''' Account number held as Double, matching the Double that GetRecordByAcno_Limit, GetListByAcno
    ''' and the account lookups take.
    ''' </summary>
    Private mvarAcno As Double
    Private mvarBranchCode As Integer
    Private mvarLimitNo As Short
    Private mvarSecurityNature As Short
    Private mvarDocumentCode As Integer
    ''' <summary>
    ''' The three dates are Object so that FillProperties can store DBNull in them for an empty
    ''' column instead of a date.
    ''' </summary>
    Private mvarDate1 As Object
    Private mvarDate2 As Object
    Private mvarNumber1 As String
    Private mvarNumber2 As String
    Private mvarQuantity1 As Integer
    Private mvarQuantity2 As Integer
    Private mvarUnitsofMeasure1 As String
    Private mvarUnitsofMeasure2 As String
    Private mvarAmount1 As Decimal
    Private mvarAmount2 As Decimal
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    Private mvarStatus As Short
    Private mvarEntryDate As Object
    Private mvarSecurityId As Integer
    Private mVarReason As String
    '****
    '***** Public Variables
    '****

    Public ErrorStr As String         'To Get Error Message Outside Class

    '***** Other Variables
    Public SecurityNatureDesc As String
    ''' <summary>
    ''' The display fields below are not read from rsMain; IsValidMain sets them from the account
    ''' and limit lookups, so they are only filled after a validation that gets that far.
    ''' </summary>
    Public AcName As String
    Public CurrencyCode As String
    Public AlphaCode As String
    Public LimitAmount As Decimal


    '****
    '***** Recordset Variables
    '****
    Private rsMain As DataTable = New DataTable

    ''' <summary>
    ''' Maps to the "Auto" column; FillRs never writes it back, so on save the row keeps whatever
    ''' Auto value it already holds.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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

    Public Property LimitNo() As Short
        Get
            LimitNo = mvarLimitNo
        End Get
        Set(ByVal Value As Short)
            mvarLimitNo = Value
        End Set
    End Property

    Public Property SecurityNature() As Short
        Get
            SecurityNature = mvarSecurityNature
        End Get
        Set(ByVal Value As Short)
            mvarSecurityNature = Value
        End Set
    End Property

    Public Property DocumentCode() As Integer
        Get
            DocumentCode = mvarDocumentCode
        End Get
        Set(ByVal Value As Integer)
            mvarDocumentCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds either a date or DBNull; FillRs runs it through IsDateNull to decide whether the
    ''' column gets DBNull.
    ''' </summary>
    Public Property Date1() As Object
        Get
            Date1 = mvarDate1
        End Get
        Set(ByVal Value As Object)
            mvarDate1 = (Value)
        End Set
    End Property

    Public Property Date2() As Object
        Get
            Date2 = mvarDate2
        End Get
        Set(ByVal Value As Object)
            mvarDate2 = (Value)
        End Set
    End Property

    Public Property Number1() As String
        Get
            Number1 = mvarNumber1
        End Get
        Set(ByVal Value As String)
            mvarNumber1 = Value
        End Set
    End Property

    Public Property Number2() As String
        Get
            Number2 = mvarNumber2
        End Get
        Set(ByVal Value As String)
            mvarNumber2 = Value
        End Set
    End Property

    Public Property Quantity1() As Integer
        Get
            Quantity1 = mvarQuantity1
        End Get
        Set(ByVal Value As Integer)
            mvarQuantity1 = Value
        End Set
    End Property

    Public Property Quantity2() As Integer
        Get
            Quantity2 = mvarQuantity2
        End Get
        Set(ByVal Value As Integer)
            mvarQuantity2 = Value
        End Set
    End Property

    Public Property UnitsofMeasure1() As String
        Get
            UnitsofMeasure1 = mvarUnitsofMeasure1
        End Get
        Set(ByVal Value As String)
            mvarUnitsofMeasure1 = Value
        End Set
    End Property

    Public Property UnitsofMeasure2() As String
        Get
            UnitsofMeasure2 = mvarUnitsofMeasure2
        End Get
        Set(ByVal Value As String)
            mvarUnitsofMeasure2 = Value
        End Set
    End Property

    Public Property Amount1() As Decimal
        Get
            Amount1 = mvarAmount1
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount1 = Value
        End Set
    End Property

    Public Property Amount2() As Decimal
        Get
            Amount2 = mvarAmount2
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the "Operator" column of rsMain.
    ''' </summary>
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

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' Written to the row as-is by FillRs, so 0 is saved as 0, not as DBNull.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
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

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = (Value)
        End Set
    End Property

    Public Property SecurityId() As Integer
        Get
            SecurityId = mvarSecurityId
        End Get
        Set(ByVal Value As Integer)
            mvarSecurityId = Value
        End Set
    End Property

    Public Property Reason() As String
        Get
            Reason = mVarReason
        End Get
        Set(ByVal Value As String)
            mVarReason = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies only the first row into the properties. Nulls become 0 for numbers and "" for
    ''' strings, and stay DBNull for the three dates. With Option Strict Off the IIf result is
    ''' converted on assignment, so a LimitNo or SecurityNature above 32767 raises an overflow,
    ''' which is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTemp As DataTable
        Try
            rsTemp = rsMain

            ' Rows(0) assumes at least one row; both loaders call this only after checking that
            ' the row count is not zero. When more rows come back, all but the first are ignored.
            Auto_Renamed = IIf(IsDBNull(rsTemp.Rows(0).Item("Auto")), 0, rsTemp.Rows(0).Item("Auto"))
            Acno = IIf(IsDBNull(rsTemp.Rows(0).Item("Acno")), 0, rsTemp.Rows(0).Item("Acno"))
            BranchCode = IIf(IsDBNull(rsTemp.Rows(0).Item("BranchCode")), 0, rsTemp.Rows(0).Item("BranchCode"))
            LimitNo = IIf(IsDBNull(rsTemp.Rows(0).Item("LimitNo")), 0, rsTemp.Rows(0).Item("LimitNo"))
            SecurityNature = IIf(IsDBNull(rsTemp.Rows(0).Item("SecurityNature")), 0, rsTemp.Rows(0).Item("SecurityNature"))
            DocumentCode = IIf(IsDBNull(rsTemp.Rows(0).Item("DocumentCode")), 0, rsTemp.Rows(0).Item("DocumentCode"))
            ' DBNull is kept as DBNull here, so readers of Date1, Date2 and EntryDate must test
            ' for DBNull before treating them as dates.
            Date1 = IIf(IsDBNull(rsTemp.Rows(0).Item("Date1")), System.DBNull.Value, rsTemp.Rows(0).Item("Date1"))
            Date2 = IIf(IsDBNull(rsTemp.Rows(0).Item("Date2")), System.DBNull.Value, rsTemp.Rows(0).Item("Date2"))
            Number1 = IIf(IsDBNull(rsTemp.Rows(0).Item("Number1")), "", rsTemp.Rows(0).Item("Number1"))
            Number2 = IIf(IsDBNull(rsTemp.Rows(0).Item("Number2")), "", rsTemp.Rows(0).Item("Number2"))
            Quantity1 = IIf(IsDBNull(rsTemp.Rows(0).Item("Quantity1")), 0, rsTemp.Rows(0).Item("Quantity1"))
            Quantity2 = IIf(IsDBNull(rsTemp.Rows(0).Item("Quantity2")), 0, rsTemp.Rows(0).Item("Quantity2"))
            UnitsofMeasure1 = IIf(IsDBNull(rsTemp.Rows(0).Item("UnitsofMeasure1")), "", rsTemp.Rows(0).Item("UnitsofMeasure1"))
            UnitsofMeasure2 = IIf(IsDBNull(rsTemp.Rows(0).Item("UnitsofMeasure2")), "", rsTemp.Rows(0).Item("UnitsofMeasure2"))
            Amount1 = IIf(IsDBNull(rsTemp.Rows(0).Item("Amount1")), 0, rsTemp.Rows(0).Item("Amount1"))
            Amount2 = IIf(IsDBNull(rsTemp.Rows(0).Item("Amount2")), 0, rsTemp.Rows(0).Item("Amount2"))
            Operator_Renamed = IIf(IsDBNull(rsTemp.Rows(0).Item("Operator")), 0, rsTemp.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsTemp.Rows(0).Item("Supervisor")), 0, rsTemp.Rows(0).Item("Supervisor"))
            Authorised = IIf(IsDBNull(rsTemp.Rows(0).Item("Authorised")), 0, rsTemp.Rows(0).Item("Authorised"))
            Status = IIf(IsDBNull(rsTemp.Rows(0).Item("Status")), 0, rsTemp.Rows(0).Item("Status"))
            EntryDate = IIf(IsDBNull(rsTemp.Rows(0).Item("EntryDate")), System.DBNull.Value, rsTemp.Rows(0).Item("EntryDate"))
            SecurityId = IIf(IsDBNull(rsTemp.Rows(0).Item("SecurityId")), 0, rsTemp.Rows(0).Item("SecurityId"))
            Reason = IIf(IsDBNull(rsTemp.Rows(0).Item("Reason")), "", rsTemp.Rows(0).Item("Reason"))
            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain and expects that row to exist, so it is only safe
    ''' after a load or after InsertUpdateRecord has added a row.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' Zero ids and empty strings are stored as DBNull; for example LimitNo 0 becomes
                ' DBNull, while Quantity1 0 below is stored as 0. Quantities, amounts, Authorised,
                ' Status and SecurityId are always written as their value.
                .Rows(0).Item("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                .Rows(0).Item("LimitNo") = IIf(LimitNo = 0, System.DBNull.Value, LimitNo)
                .Rows(0).Item("SecurityNature") = IIf(SecurityNature = 0, System.DBNull.Value, SecurityNature)
                .Rows(0).Item("DocumentCode") = IIf(DocumentCode = 0, System.DBNull.Value, DocumentCode)
                ' The dates are decided by IsDateNull, so a DBNull read by FillProperties goes
                ' back out as DBNull.
                .Rows(0).Item("Date1") = IIf(IsDateNull(Date1), System.DBNull.Value, Date1)
                .Rows(0).Item("Date2") = IIf(IsDateNull(Date2), System.DBNull.Value, Date2)
                .Rows(0).Item("Number1") = IIf(Number1 = "", System.DBNull.Value, Number1)
                .Rows(0).Item("Number2") = IIf(Number2 = "", System.DBNull.Value, Number2)
                .Rows(0).Item("Quantity1") = Quantity1
                .Rows(0).Item("Quantity2") = Quantity2
                .Rows(0).Item("UnitsofMeasure1") = IIf(UnitsofMeasure1 = "", System.DBNull.Value, UnitsofMeasure1)
                .Rows(0).Item("UnitsofMeasure2") = IIf(UnitsofMeasure2 = "", System.DBNull.Value, UnitsofMeasure2)
                .Rows(0).Item("Amount1") = Amount1
                .Rows(0).Item("Amount2") = Amount2
                .Rows(0).Item("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
                .Rows(0).Item("Authorised") = Authorised
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("EntryDate") = IIf(IsDateNull(EntryDate), System.DBNull.Value, EntryDate)
                .Rows(0).Item("SecurityId") = SecurityId
                .Rows(0).Item("Reason") = IIf(Reason = "", System.DBNull.Value, Reason)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a row was found and copied into the properties; with no row the
    ''' result is False and rsMain is left as the empty table, so the properties keep their earlier
    ''' values.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objMain As New CBSData.dDocumentReceiveMaster

        Try
            objMain = New CBSData.dDocumentReceiveMaster()
            ' rsMain is replaced on every call, so any row loaded earlier is dropped even when
            ' this lookup finds nothing.
            rsMain = objMain.GetRecord(AutoNo, "", Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            objMain = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as GetRecord but keyed by branch, account and limit number; a match loads the
    ''' first returned row into the properties and into rsMain for a later update.
    ''' </summary>
    Public Function GetRecordByAcno_Limit(ByVal lgBranchId As Object, ByVal dblAcNo As Double, ByVal intLimitNo As Short, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objMain As New CBSData.dDocumentReceiveMaster

        Try
            objMain = New CBSData.dDocumentReceiveMaster()
            rsMain = objMain.GetRecordByAcno_Limit(lgBranchId, dblAcNo, intLimitNo, "", Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByAcno_Limit = True
                Exit Function
            End If
            objMain = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcno_Limit", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties through the data layer and returns the data layer's Boolean
    ''' result.
    ''' </summary>
    Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim blnReturn As Boolean
        Dim objMain As New CBSData.dDocumentReceiveMaster

        Try

            objMain = New CBSData.dDocumentReceiveMaster()

            ' For an insert rsMain is reloaded with the table returned for AutoNo 0, which
            ' supplies the columns FillRs addresses. When that table has no rows, the properties
            ' set by the caller stay as they are.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
            End If

            ' The new row becomes Rows(0) only when the AutoNo 0 lookup returned no rows, and
            ' FillRs always writes to Rows(0).
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.Add(rsMain.NewRow())
            End If

            ' For an update no row is added, so rsMain must still hold the row from an earlier
            ' GetRecord or GetRecordByAcno_Limit; with an empty table Rows(0) fails inside FillRs
            ' and the error is rethrown.
            FillRs()
            blnReturn = objMain.InsertUpdateRecord(rsMain)
            objMain = Nothing

            If blnReturn Then
            End If
            InsertUpdateRecord = blnReturn

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing rather than an empty table when the account has no records, so callers must
    ''' test for Nothing before reading rows.
    ''' </summary>
    Public Function GetListByAcno(ByVal lgBranchId As Integer, ByVal dblAcNo As Double) As DataTable
        Dim objListing As New CBSData.dDocumentReceiveMaster
        Dim tempTable As New DataTable

        Try

            objListing = New CBSData.dDocumentReceiveMaster()
            tempTable = objListing.GetListByAcno(lgBranchId, dblAcNo)
            If tempTable.Rows.Count <> 0 Then
                Return tempTable
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByAcno", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Runs the checks in a fixed order (account number, limit number, account found, account
    ''' valid, limit found, limit not deleted, limit authorisation) and stops at the first failure
    ''' with False. Each failure message ends in "|" so that several can be joined in ErrorStr.
    ''' </summary>
    Public Function IsValidMain() As Boolean
        Dim objLimitAccount As New bLimitAccount
        Dim objAccount As New bAccounts
        Try
            objLimitAccount = New bLimitAccount
            objAccount = New bAccounts

            ' The result stays True only if every check passes or is skipped; a negative Acno
            ' skips all lookups and returns True.
            IsValidMain = True

            If Acno = 0 Then
                ' This branch replaces ErrorStr, while every later branch appends to it. For
                ' example Acno 0 leaves ErrorStr as the Msg0594 text plus "|", whereas Acno set
                ' and LimitNo 0 appends the Msg0595 text to whatever ErrorStr already held.
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0594") & "|"
                Return False
            ElseIf LimitNo = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0595") & "|"
                Return False
            End If

            If Acno > 0 Then
                If objAccount.GetRecord(Acno, Nothing, 0, 0, True, True) = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0596") & "|"
                    Return False
                Else
                    ' The display fields are filled as soon as the account is found, even if
                    ' IsValidAccount then rejects it.
                    AcName = objAccount.Name
                    CurrencyCode = objAccount.CurrencyCode
                    AlphaCode = objAccount.AccountType.AlphaCode
                    If objAccount.IsValidAccount = False Then
                        ' The account's own ErrorStr is appended without adding a "|".
                        ErrorStr = ErrorStr + objAccount.ErrorStr
                        Return False
                    End If
                End If

                If objLimitAccount.GetRecord(Acno, LimitNo) = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0597") & "|"
                    Return False
                Else
                    LimitAmount = objLimitAccount.Amount
                    ' Overwrites the SecurityNature property with the limit's security code, so a
                    ' later save stores the limit's value rather than one set by the caller.
                    SecurityNature = objLimitAccount.SecurityCode
                    SecurityNatureDesc = objLimitAccount.SecurityNatureDesc
                End If

                ' A limit whose Status equals the Only_Deleted_Records value is rejected with
                ' Msg0598.
                If objLimitAccount.Status = EnumClass.GetRecordConditionEnum.Only_Deleted_Records Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0598") & "|"
                    Return False
                End If

                ' Only a limit whose Authorised equals UnAuthorised passes; any other
                ' authorisation value fails with Msg0599.
                If objLimitAccount.Authorised <> EnumClass.AuthorisedEnum.UnAuthorised Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0599") & "|"
                    Return False
                End If

            End If
            objAccount = Nothing
            objLimitAccount = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidMain", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the account number straight to the data layer and returns its table unchanged; unlike
    ''' GetListByAcno, no branch is given and an empty result is not turned into Nothing.
    ''' </summary>
    Public Function GetPendingDocumentDetails(ByVal pAcNo As Double) As DataTable
        Try
            Dim objDocumentReceiveMaster As New CBSData.dDocumentReceiveMaster

            Return objDocumentReceiveMaster.GetPendingDocumentDetails(pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingDocumentDetails", g_modName)
        End Try

    End Function

End Class
