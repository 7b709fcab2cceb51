' Keeps one customer type record in a one-row DataTable, rsMain, which the load and save methods
' all share. GetRecord fetches the row from dCustomerTypeControl, and FillProperties copies it
' into the properties. InsertUpdateRecord either builds a fresh row for an insert, or logs field
' differences through RecordChanges for an update. It then has FillRs write the properties back
' and hands the table to the data object. An insert adds one ADDChangeHistory entry, and an update
' adds one AddChanges entry per changed field under a shared batch number. IsValid, the duplicate
' checks and the two list methods call the data object directly.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bCustomerTypeControl
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError so that rethrown errors identify this class.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bCustomerTypeControl"

    'local variable(s) to hold property value(s)
    Private mvarBranchCode As Integer 'local copy
    Private mvarCustomerType As Short 'local copy
    Private mvarBaseType As Short 'local copy
    Private mvarDescription As String 'local copy
    Private mvarSeriesFrom As Integer 'local copy
    ''' <summary>
    ''' On insert this is forced to 0, and FillRs always writes it as a number, never as DBNull.
    ''' </summary>
    Private mvarCurrentSeriesNo As Integer
    Private mvarSeriesTo As Integer 'local copy
    Private mvarCreateDate As Date 'local copy
    ''' <summary>
    ''' Typed Object so it can hold DBNull.Value as loaded by FillProperties; FillRs uses IsDateNull
    ''' to decide whether to store DBNull.
    ''' </summary>
    Private mvarLastModifiedDate As Object 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    ''' <summary>
    ''' Chooses which description uniqueness check IsValid runs; any value other than Add or Modify
    ''' skips both checks.
    ''' </summary>
    Public AddEdit As AcAddEditEnum
    ''' <summary>
    ''' Set by IsValid to the message of the first failed check; a passing IsValid leaves it
    ''' unchanged, so it can still hold an earlier message.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Description as of the last GetRecord that found a row; IsValid compares against it in Modify
    ''' mode so an unchanged description is not flagged as a duplicate of itself.
    ''' </summary>
    Private strOldDescr As String
    Private mvarIsActive As Integer
    Private mvarInoperativePeriod As Short
    Private mvarIsForMobile As Short
    Private mvarcheckdigitreq As Byte
    Private mvarIsHUF As Short

    'Copy of the RecordSet Object which will be retrieved from the database
    '   Most of the values for the class properties will come from this object
    Private rsMain As DataTable

    ''' <summary>
    ''' Passed unchanged into every change-history entry this class writes, both on insert and for
    ''' each field change.
    ''' </summary>
    Public CorrectedNode As Integer

    Public Property CustomerType() As Short
        Get
            CustomerType = mvarCustomerType
        End Get
        Set(ByVal Value As Short)
            mvarCustomerType = Value
        End Set
    End Property
    Public Property BaseType() As Short
        Get
            BaseType = mvarBaseType
        End Get

        Set(ByVal Value As Short)
            mvarBaseType = Value
        End Set
    End Property

    Public Property SeriesFrom() As Integer
        Get
            SeriesFrom = mvarSeriesFrom
        End Get
        Set(ByVal Value As Integer)
            mvarSeriesFrom = Value
        End Set
    End Property
    Public Property SeriesTo() As Integer
        Get
            SeriesTo = mvarSeriesTo
        End Get
        Set(ByVal Value As Integer)
            mvarSeriesTo = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposed as Object over a Date field, so the value read back is always the Date held in
    ''' mvarCreateDate.
    ''' </summary>
    Public Property CreateDate() As Object

        Get
            CreateDate = mvarCreateDate
        End Get
        Set(ByVal Value As Object)
            mvarCreateDate = Value
        End Set
    End Property

    Public Property LastModifiedDate() As Object

        Get
            LastModifiedDate = mvarLastModifiedDate
        End Get
        Set(ByVal Value As Object)
            mvarLastModifiedDate = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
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
    ''' Maps to the "Operator" column; IsValid rejects 0, and it is passed as both operator
    ''' arguments of each history entry.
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

    Public Property CurrentSeriesNo() As Integer
        Get
            CurrentSeriesNo = mvarCurrentSeriesNo
        End Get
        Set(ByVal Value As Integer)
            mvarCurrentSeriesNo = Value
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

    Public Property IsActive() As Integer
        Get
            IsActive = mvarIsActive
        End Get
        Set(ByVal Value As Integer)
            mvarIsActive = Value
        End Set
    End Property
    Public Property InoperativePeriod() As Short
        Get
            InoperativePeriod = mvarInoperativePeriod
        End Get
        Set(ByVal Value As Short)
            mvarInoperativePeriod = Value
        End Set
    End Property
    ''' <summary>
    ''' IsValid enforces the single-mobile-type check only when this equals exactly 1; other
    ''' non-zero values skip it.
    ''' </summary>
    Public Property IsForMobile() As Short
        Get
            IsForMobile = mvarIsForMobile
        End Get
        Set(ByVal Value As Short)
            mvarIsForMobile = Value
        End Set
    End Property
    Public Property checkdigitreq() As Byte
        Get
            checkdigitreq = mvarcheckdigitreq
        End Get
        Set(ByVal Value As Byte)
            mvarcheckdigitreq = Value
        End Set
    End Property
    Public Property IsHUF() As Short
        Get
            IsHUF = mvarIsHUF
        End Get
        Set(ByVal Value As Short)
            mvarIsHUF = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads row 0 only, so rsMain must hold at least one row. An empty table or a value too large
    ''' for the Short or Byte conversions raises an error, which is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try

            'Copy the values from the Recordset to the property variables.


            With rsMain


                ' Each numeric column that is DBNull becomes 0 and a DBNull Description becomes
                ' "", matching the zero-to-DBNull mapping in FillRs so values survive a save and
                ' reload.
                BranchCode = CInt(IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode")))
                CustomerType = CShort(IIf(IsDBNull(.Rows(0).Item("CustomerType")), 0, .Rows(0).Item("CustomerType")))
                BaseType = CShort(IIf(IsDBNull(.Rows(0).Item("BaseType")), 0, .Rows(0).Item("BaseType")))
                Description = CStr(IIf(IsDBNull(.Rows(0).Item("Description")), "", .Rows(0).Item("Description")))
                SeriesFrom = CInt(IIf(IsDBNull(.Rows(0).Item("SeriesFrom")), 0, .Rows(0).Item("SeriesFrom")))
                CurrentSeriesNo = CInt(IIf(IsDBNull(.Rows(0).Item("CurrentSeriesNo")), 0, .Rows(0).Item("CurrentSeriesNo")))
                SeriesTo = CInt(IIf(IsDBNull(.Rows(0).Item("SeriesTo")), 0, .Rows(0).Item("SeriesTo")))
                ' Unlike the numeric columns, the two dates keep DBNull.Value rather than a zero
                ' default.
                CreateDate = IIf(IsDBNull(.Rows(0).Item("CreateDate")), DBNull.Value, .Rows(0).Item("CreateDate"))
                LastModifiedDate = IIf(IsDBNull(.Rows(0).Item("LastModifiedDate")), DBNull.Value, .Rows(0).Item("LastModifiedDate"))
                Authorised = CShort(IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised")))
                Operator_Renamed = CInt(IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator")))
                Supervisor = CInt(IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor")))
                IsActive = CInt(IIf(IsDBNull(.Rows(0).Item("IsActive")), 0, .Rows(0).Item("IsActive")))
                InoperativePeriod = CShort(IIf(IsDBNull(.Rows(0).Item("InoperativePeriod")), 0, .Rows(0).Item("InoperativePeriod")))
                IsForMobile = CShort(IIf(IsDBNull(.Rows(0).Item("IsForMobile")), 0, .Rows(0).Item("IsForMobile")))
                checkdigitreq = CByte(IIf(IsDBNull(.Rows(0).Item("checkdigitreq")), 0, .Rows(0).Item("checkdigitreq")))
                IsHUF = CShort(IIf(IsDBNull(.Rows(0).Item("IsHUF")), 0, .Rows(0).Item("IsHUF")))

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub


    Private Sub FillRs()
        Try

            'Copy the values from the property variables to the Recordset.
            With rsMain

                ' BranchCode, CurrentSeriesNo and Authorised are stored as-is, so 0 stays 0.
                ' CustomerType is not written at all, so the row keeps whatever CustomerType it
                ' already holds.
                .Rows(0).Item("BranchCode") = BranchCode
                ' Zero or empty becomes DBNull. For example, IsActive = 0 is stored as DBNull, and
                ' FillProperties turns it back into 0 on the next load.
                .Rows(0).Item("BaseType") = IIf(BaseType = 0, DBNull.Value, BaseType)
                .Rows(0).Item("Description") = IIf(Description = "", DBNull.Value, Description)
                .Rows(0).Item("SeriesFrom") = IIf(SeriesFrom = 0, DBNull.Value, SeriesFrom)
                .Rows(0).Item("CurrentSeriesNo") = CurrentSeriesNo
                .Rows(0).Item("SeriesTo") = IIf(SeriesTo = 0, DBNull.Value, SeriesTo)
                ' IsDateNull decides whether each date is stored or replaced by DBNull.
                .Rows(0).Item("CreateDate") = IIf(IsDateNull(CreateDate), DBNull.Value, CreateDate)
                .Rows(0).Item("LastModifiedDate") = IIf(IsDateNull(LastModifiedDate), DBNull.Value, LastModifiedDate)
                .Rows(0).Item("Authorised") = Authorised
                .Rows(0).Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0).Item("IsActive") = IIf(IsActive = 0, DBNull.Value, IsActive)
                .Rows(0).Item("InoperativePeriod") = IIf(InoperativePeriod = 0, DBNull.Value, InoperativePeriod)
                .Rows(0).Item("IsForMobile") = IIf(IsForMobile = 0, DBNull.Value, IsForMobile)
                .Rows(0).Item("checkdigitreq") = IIf(checkdigitreq = 0, DBNull.Value, checkdigitreq)
                .Rows(0).Item("IsHUF") = IIf(IsHUF = 0, DBNull.Value, IsHUF)

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data object returns at least one row. With no row, the result is
    ''' False and the properties and strOldDescr stay as they were, but rsMain is still replaced by
    ''' the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal intCustType As Short, Optional ByVal dt As DataTable = Nothing) As Boolean
        '------------------------------------------------------------------------
        'Purpose: To populates this objects properties based on the
        '     specified record from database
        'Inputs:  ID of the Customer Type to select
        'Returns: True if successful, false otherwise
        '------------------------------------------------------------------------
        Dim objData As New dCustomerTypeControl

        Try

            objData = New dCustomerTypeControl


            ' The empty string and optional dt are passed straight to the data object; only row 0
            ' of its result is used.
            rsMain = objData.GetRecord(intCustType, "", dt)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()

                ' Snapshot taken right after loading, so IsValid can tell whether a Modify changed
                ' the description.
                strOldDescr = Description
                GetRecord = True
                Exit Function
            End If

            ' Reached only when no row was found; the function then returns its default False.
            objData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        '------------------------------------------------------------------------
        'Purpose: Calls the InsertUpdate method in the data object
        'Inputs:  UpdateMode - Tells whether the record is to be inserted or updated
        'Returns: True if successful, false otherwise
        '------------------------------------------------------------------------
        Dim objData As dCustomerTypeControl
        Dim dtCreateDate As Date

        Try
            objData = New dCustomerTypeControl

            ' Fetched on every call but used only as CreateDate on the insert path.
            dtCreateDate = gWorkingDateOfHO()

            ' When rsMain is Nothing, no GetRecord has run, so even an update request takes the
            ' insert path. ADDChangeHistory below still runs only when UpdateMode is Insert.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then


                rsMain = New DataTable()
                ' Replaces rsMain with the table the data object returns for type 0, giving it the
                ' column schema. When that table is empty, FillProperties is skipped and the
                ' caller's property values are kept.
                Call GetRecord(0)
                ' These three values override whatever the caller set: today's head-office working
                ' date, series number 0 and Authorised 1.
                CreateDate = dtCreateDate
                CurrentSeriesNo = 0
                Authorised = 1
                ' FillRs writes into Rows(0), so the new row must exist before it runs.
                rsMain.Rows.Add(rsMain.NewRow())
            Else
                ' Must run before FillRs, because it compares the row as loaded (old values) with
                ' the properties (new values). After FillRs the row would already match and no
                ' change would be logged.
                Call RecordChanges()
            End If
            Call FillRs()
            ' The method's result is whatever Boolean the data object's save returns.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

            ' Reloads the properties from row 0 after the save, so they reflect what the row now
            ' holds, including zeros restored from DBNull.
            Call FillProperties()

            If UpdateMode = DataUpdateEnum.Insert Then
                ' An insert gets one summary history entry under application code 9999, keyed by
                ' CustomerType, instead of per-field entries.
                Call ADDChangeHistory(9999, "CustomerTypeControl", "CustomerType", CStr(CustomerType), "New CustomerType " & CStr(CustomerType),
                 CustomerType, 0, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, mvarBaseType, mvarCustomerType, Nothing, Nothing, 0)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes one change-history entry per differing field, using rsMain row 0 as the old value and
    ''' the current property as the new value. Only Description, the three series numbers, IsActive,
    ''' InoperativePeriod, IsForMobile, IsHUF and checkdigitreq are compared. Changes to BaseType,
    ''' BranchCode, Authorised, Operator, Supervisor or the dates are saved without being logged.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim blnChanged As Boolean
            Dim changeDate As Object
            Dim changeNumber As Integer
            Dim objHistory As bChangeHistory
            Dim mintcheckdigitreq As Short
            Dim mlngCurrentSeriesNo As Integer
            Dim mstrDescription As String
            Dim mintInoperativePeriod As Short
            Dim mintIsActive As Integer
            Dim mintIsForMobile As Short
            Dim mintIsHUF As Short
            Dim mlngSeriesFrom As Integer
            Dim mlngSeriesTo As Integer
            ' All entries from one call share this application code, one working date and one
            ' batch number.
            Dim intAppCode As Short = 9999
            changeDate = FetchWorkingDate(intAppCode)
            Dim objRunNos As New bRunningNumbers
            ' A batch number is taken from the running numbers on every call, even when no field
            ' turns out to differ.
            changeNumber = objRunNos.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            'Get current value of all the fields from the database and compare their
            'values against the values in the object variables. Records changes to each
            'field so changed by calling the function AddChanges of the clsChangeHistory
            'class


            With rsMain

                ' The old values use the same DBNull defaults as FillProperties. A DBNull SeriesTo
                ' and a property SeriesTo of 0 therefore compare equal, and no entry is written.
                mstrDescription = CStr(IIf(IsDBNull(.Rows(0).Item("Description")), "", .Rows(0).Item("Description")))
                mlngSeriesFrom = CInt(IIf(IsDBNull(.Rows(0).Item("SeriesFrom")), 0, .Rows(0).Item("SeriesFrom")))
                mlngCurrentSeriesNo = CInt(IIf(IsDBNull(.Rows(0).Item("CurrentSeriesNo")), 0, .Rows(0).Item("CurrentSeriesNo")))
                mlngSeriesTo = CInt(IIf(IsDBNull(.Rows(0).Item("SeriesTo")), 0, .Rows(0).Item("SeriesTo")))
                mintIsActive = CInt(IIf(IsDBNull(.Rows(0).Item("IsActive")), 0, .Rows(0).Item("IsActive")))
                mintInoperativePeriod = CShort(IIf(IsDBNull(.Rows(0).Item("InoperativePeriod")), 0, .Rows(0).Item("InoperativePeriod")))
                mintIsForMobile = CShort(IIf(IsDBNull(.Rows(0).Item("IsForMobile")), 0, .Rows(0).Item("IsForMobile")))
                mintIsHUF = CShort(IIf(IsDBNull(.Rows(0).Item("IsHUF")), 0, .Rows(0).Item("IsHUF")))
                ' checkdigitreq is held as a Short here against the Byte property; the comparison
                ' is numeric, so 1 and 1 are equal.
                mintcheckdigitreq = CShort(IIf(IsDBNull(.Rows(0).Item("checkdigitreq")), 0, .Rows(0).Item("checkdigitreq")))

                ' One history object serves every field compared below.
                objHistory = New bChangeHistory

                ' For example, a row holding "Staff" and a property holding "Staff Members"
                ' produce one entry recording both the old and the new text.
                If mstrDescription <> Description Then
                    blnChanged = True
                    Call objHistory.AddChanges(intAppCode, changeNumber, "CustomerTypeControl", "Description", _
                    mstrDescription, "Old Description: " & mstrDescription, Description, "New Description: " & Description, mvarCustomerType, 0, changeDate, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarBaseType, mvarCustomerType, Nothing, Nothing)

                End If

                If mlngSeriesFrom <> SeriesFrom Then
                    blnChanged = True
                    Call objHistory.AddChanges(intAppCode, changeNumber, "CustomerTypeControl", "SeriesFrom", _
                    mlngSeriesFrom, "Old SeriesFrom: " & mlngSeriesFrom, SeriesFrom, "New SeriesFrom: " & SeriesFrom, mvarCustomerType, 0, changeDate, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarBaseType, mvarCustomerType, Nothing, Nothing)
                End If

                If mlngCurrentSeriesNo <> CurrentSeriesNo Then
                    blnChanged = True
                    Call objHistory.AddChanges(intAppCode, changeNumber, "CustomerTypeControl", "CurrentSeriesNo", _
                    mlngCurrentSeriesNo, "Old CurrentSeriesNo: " & mlngCurrentSeriesNo, CurrentSeriesNo, "New CurrentSeriesNo: " & CurrentSeriesNo, mvarCustomerType, 0, changeDate, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarBaseType, mvarCustomerType, Nothing, Nothing)
                End If

                If mlngSeriesTo <> SeriesTo Then
                    blnChanged = True
                    Call objHistory.AddChanges(intAppCode, changeNumber, "CustomerTypeControl", "SeriesTo", _
                    mlngSeriesTo, "Old SeriesTo: " & mlngSeriesTo, SeriesTo, "New SeriesTo: " & SeriesTo, mvarCustomerType, 0, changeDate, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarBaseType, mvarCustomerType, Nothing, Nothing)
                End If

                If mintIsActive <> IsActive Then
                    blnChanged = True
                    Call objHistory.AddChanges(intAppCode, changeNumber, "CustomerTypeControl", "IsActive", _
                    mintIsActive, "Old IsActive: " & mintIsActive, IsActive, "New IsActive: " & IsActive, mvarCustomerType, 0, changeDate, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarBaseType, mvarCustomerType, Nothing, Nothing)
                End If
                If mintInoperativePeriod <> InoperativePeriod Then
                    blnChanged = True
                    Call objHistory.AddChanges(intAppCode, changeNumber, "CustomerTypeControl", "InoperativePeriod", _
                    mintInoperativePeriod, "Old InoperativePeriod: " & mintInoperativePeriod, InoperativePeriod, "New InoperativePeriod: " & InoperativePeriod, mvarCustomerType, 0, changeDate, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarBaseType, mvarCustomerType, Nothing, Nothing)
                End If
                If mintIsForMobile <> IsForMobile Then
                    blnChanged = True
                    Call objHistory.AddChanges(intAppCode, changeNumber, "CustomerTypeControl", "IsForMobile", _
                    mintIsForMobile, "Old IsForMobile: " & mintIsForMobile, IsForMobile, "New IsForMobile: " & IsForMobile, mvarCustomerType, 0, changeDate, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarBaseType, mvarCustomerType, Nothing, Nothing)
                End If
                If mintIsHUF <> IsHUF Then
                    blnChanged = True
                    Call objHistory.AddChanges(intAppCode, changeNumber, "CustomerTypeControl", "IsHUF", _
                    mintIsHUF, "Old IsHUF: " & mintIsHUF, IsHUF, "New IsHUF: " & IsHUF, mvarCustomerType, 0, changeDate, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarBaseType, mvarCustomerType, Nothing, Nothing)
                End If
                If mintcheckdigitreq <> checkdigitreq Then
                    blnChanged = True
                    Call objHistory.AddChanges(intAppCode, changeNumber, "CustomerTypeControl", "checkdigitreq", _
                    mintcheckdigitreq, "Old checkdigitreq: " & mintcheckdigitreq, checkdigitreq, "New checkdigitreq: " & checkdigitreq, mvarCustomerType, 0, changeDate, Operator_Renamed, Operator_Renamed, 1, CorrectedNode, DBNull.Value, mvarBaseType, mvarCustomerType, Nothing, Nothing)
                End If

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Pass-through to the data object, filtered by base type and branch; errors are rethrown
    ''' through LANVOVEXError.
    ''' </summary>
    Public Function GetList(ByVal intBaseType As CustomerTypesEnum, ByVal pBranchCode As Integer) As DataTable
        '------------------------------------------------------------------------
        'Purpose: To retrieve all records based on the Base Type field from the DB
        'Returns: A disconnected Recordset object containing all the records
        '------------------------------------------------------------------------
        Dim rsList As New DataTable
        Dim objData As New dCustomerTypeControl
        Try

            objData = New dCustomerTypeControl
            '------------------------------------------------------------------------------
            'Use Select method to populate the recordset with data.
            'The recordset will be disconnected, so this line of code disconnects the
            'recordset
            '------------------------------------------------------------------------------
            rsList = objData.GetList(intBaseType, pBranchCode)

            GetList = rsList

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            ' Clearing the local reference does not affect the table already assigned as the
            ' return value.
            rsList = Nothing
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the checks in order and stops at the first failure, setting ErrorStr and returning
    ''' False. Only when every check passes is True returned.
    ''' </summary>
    Public Function IsValid() As Boolean
        '------------------------------------------------------------------------
        'Purpose: Checks if the object is in a valid state to save, i.e. checks
        '          if all fields with 'Not Null' constraint have been set to some
        '          value
        '------------------------------------------------------------------------
        Dim blnExists As Boolean
        Dim objData As New dCustomerTypeControl
        Try

            ' This message, unlike the later ones, has no trailing "|".
            If Description = "" Then
                ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0121")
                IsValid = False
                Exit Function
            End If

            ' An operator of 0 is treated as not set.
            If Operator_Renamed = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0122") & "|"
                IsValid = False
                Exit Function
            End If


            ' A new record's description must not exist anywhere, as reported by
            ' DuplicateDescription.
            If AddEdit = AcAddEditEnum.Add AndAlso Description <> "" Then
                'The Customer Type Description must be unique
                blnExists = DuplicateDescription(Description)
                If blnExists = True Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0123") & "|"
                    IsValid = False
                    Exit Function
                End If
            End If
            If AddEdit = AcAddEditEnum.Modify AndAlso Description <> "" Then

                ' The lookup runs only if the description differs from the one loaded. For
                ' example, loaded "Staff" and still "Staff" skips the check, while "Staff" changed
                ' to "Retail" runs it.
                If strOldDescr <> Description Then
                    blnExists = DuplicateDescription(Description)
                    If blnExists = True Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0124") & "|"
                        IsValid = False
                        Exit Function
                    End If
                End If
            End If

            ' Only one customer type may carry the mobile flag. The current CustomerType is passed
            ' to the data object, so the check can relate to this record.
            If IsForMobile = 1 Then
                blnExists = objData.CheckDuplicateIsForMobile(Me.CustomerType)
                If blnExists Then
                    ' This message replaces ErrorStr, as the earlier checks do.
                    ErrorStr = " Another customer type already exists for Mobile |"
                    IsValid = False
                    Exit Function
                End If
            End If

            IsValid = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the data object reports the given series start number as already used.
    ''' intCustomerType starts at 0 and strDescr starts empty; whatever the data call does with
    ''' them, only its Boolean reaches the caller.
    ''' </summary>
    Public Function IsDuplicateSeriesStartNo(ByVal lngSeriesFrom As Integer) As Boolean
        Dim intCustomerType As Short

        Dim blnDuplicate As Boolean
        Dim strDescr As String = ""
        Dim objData As New dCustomerTypeControl
        Try

            objData = New dCustomerTypeControl
            blnDuplicate = False

            If objData.SeriesDuplicateCheck(lngSeriesFrom, intCustomerType, strDescr) = True Then
                blnDuplicate = True
            End If

            IsDuplicateSeriesStartNo = blnDuplicate

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsDuplicateSeriesStartNo", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pass-through; an Add and a changed Modify in IsValid both rely on this result.
    ''' </summary>
    Public Function DuplicateDescription(ByVal strDescr As String) As Boolean
        '------------------------------------------------------------------------
        'Purpose: To check if the new customer type description already exists.
        'Inputs:  strDescr: The Customer Type description
        'Returns: True if the customer type Description already exists.
        '------------------------------------------------------------------------
        Dim objData As New dCustomerTypeControl
        Try

            objData = New dCustomerTypeControl
            DuplicateDescription = objData.DuplicateDescription(strDescr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DuplicateDescription", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through to the data object's modify list for the given branch; as in GetList, clearing
    ''' rsList does not affect the returned table.
    ''' </summary>
    Public Function GetListForModify(ByVal pBranchCode As Integer) As DataTable
        Dim objData As New dCustomerTypeControl
        Dim rsList As New DataTable
        Try

            objData = New dCustomerTypeControl
            '------------------------------------------------------------------------------
            'Use Select method to populate the recordset with data.
            'The recordset will be disconnected, so this line of code disconnects the
            'recordset
            '------------------------------------------------------------------------------
            rsList = objData.GetListForModify(pBranchCode)

            GetListForModify = rsList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForModify", g_modName)
        Finally
            objData = Nothing
            rsList = Nothing
        End Try
    End Function

End Class
