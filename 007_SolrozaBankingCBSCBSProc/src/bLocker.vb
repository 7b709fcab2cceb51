' Manages bank locker records: it loads one locker row into typed properties, validates and saves
' it together with its locker-key record, and moves it through maker/checker steps for creation,
' correction, surrender, freezing and deletion. Data comes from dLocker.GetRecord into rsMain,
' FillProperties copies row 0 into the properties, callers change the properties, and
' InsertUpdateRecord runs IsValid, logs changed fields, writes the properties back with FillRs and
' saves through dLocker. rsMain, dr, ErrorStr and the private correction batch id are state shared
' by every call on one instance. Update-mode saves therefore expect rsMain to hold the row loaded
' by GetRecord, because validation and change logging compare the properties against it. Approving
' a surrender also posts rent appropriation vouchers and closes the linked locker account.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass


Public Class bLocker
    Inherits BusinessCommon

    ''' <summary>
    ''' Each method catches exceptions, wraps them with LANVOVEXError tagged with the method name
    ''' and this module name, and rethrows them. Business-rule failures do not throw: they return
    ''' False and leave message text in ErrorStr.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLocker"
    ''' <summary>
    ''' Stored as the numeric Status column. Because eVacant is 0, FillRs writes Status as it stands
    ''' instead of turning 0 into DBNull. eSurrunderd is 2 by implicit numbering, and the values
    ''' jump to 7 and 9.
    ''' </summary>
    Public Enum eLockerStatus
        eVacant = 0
        eOccupied
        eSurrunderd
        eFreezed = 7
        eRemoved = 9
    End Enum
    ''' <summary>
    ''' Chooses the direction in FreezUnFreez. Only eFreez is tested there, so any other value,
    ''' including 0, takes the unfreeze branch.
    ''' </summary>
    Public Enum eLocFrzUnFrz
        eFreez = 1
        eUnFreez
    End Enum
    ''' <summary>
    ''' Passed unchanged to dLocker.GetUnAuthorisedList to pick which pending list is returned.
    ''' Members start at 1, so an enum left at its default value of 0 matches none of them.
    ''' </summary>
    Public Enum eLocAuthoListFor
        eNewLockers = 1
        eAllotedLockers
        eSurrunderedLockers
        eCorrectLockers
        eDeletedLockers
    End Enum
    ''' <summary>
    ''' Holds one or more message texts, each followed by "|". Some methods assign it and others
    ''' append to it, so text from an earlier call stays in place unless a caller clears it or a
    ''' later method assigns over it.
    ''' </summary>
    Public ErrorStr As String

    Private mvarBranchCode As Int32 'local copy
    Private mvarLockerType As String 'local copy
    Private mvarLockerNumber As Int32 'local copy
    Private mvarDescription As String 'local copy
    ''' <summary>
    ''' The date fields are typed Object so they can carry DBNull straight from the row. FillRs uses
    ''' IsDateNull to decide whether to write the date or DBNull.
    ''' </summary>
    Private mvarAllotedDate As Object 'local copy
    Private mvarPartyKey As Int32 'local copy
    Private mvarBankKey As Int32 'local copy
    ''' <summary>
    ''' Holds an eLockerStatus value. Many methods overwrite it just before saving, because
    ''' InsertUpdateRecord writes whatever is here.
    ''' </summary>
    Private mvarStatus As eLockerStatus 'local copy
    Private mvarAcno As Double 'local copy
    Private mvarLockerDate As Object 'local copy
    Private mvarRent As Decimal 'local copy
    Private mvarRentPaid As Decimal 'local copy
    Private mvarRentPaidDate As Object 'local copy
    Private mvarRentDueDate As Object 'local copy
    Private mvarLastOperationDate As Object 'local copy
    Private mvarPeriod As Int16 'local copy
    Private mvarParticulars As String 'local copy
    Private mvarAppropriationAmount As Decimal 'local copy
    Private mvarAppropriationDate As Object 'local copy
    Private mvarSupervisor As Int32 'local copy
    Private mvarOperator As Int32 'local copy
    ''' <summary>
    ''' The code treats 0 as a new record awaiting approval, 1 as approved, and 2 as a correction
    ''' awaiting approval. Pass and Reject branch on these values.
    ''' </summary>
    Private mvarAuthorised As Int16
    Private mvarPhysicalDimension As String 'local copy
    Private mvarAllotOperator As Int32 'local copy
    Private mvarAllotSupervisor As Int32 'local copy
    ''' <summary>
    ''' Like Authorised, the allot and surrender approval flags are written to the row as they
    ''' stand, zero included.
    ''' </summary>
    Private mvarAllotAuthorised As Int16 'local copy
    Private mvarSurrOperator As Int32 'local copy
    Private mvarSurrSupervisor As Int32 'local copy
    Private mvarSurrAuthorised As Int16 'local copy
    Private blnPass As Boolean
    Private blnReject As Boolean
    ''' <summary>
    ''' Change-history batch number. RecordChanges allocates it lazily from the running-number
    ''' series and resets it to 0 after each logging pass, so every save that logs changes starts a
    ''' new batch.
    ''' </summary>
    Private iCorrectionBatchID As Int32
    ''' <summary>
    ''' Set by the caller to the pending correction batch. Pass closes this batch, and Reject
    ''' restores the old field values recorded under it.
    ''' </summary>
    Public BatchID As Integer
    ''' <summary>
    ''' Once set to True, nothing in this class sets it back. Later saves on the same instance
    ''' therefore also take the allot/surrender branch of InsertUpdateRecord.
    ''' </summary>
    Public CallFromAllotSurrender As Boolean    'To Differ Call from Allot/Surrunder Side
    Public mvarLastAlertDate As Date

    ''' <summary>
    ''' Table returned by dLocker.GetRecord. Only Rows(0) is read or written by this class.
    ''' </summary>
    Private mrsMain As DataTable
    ''' <summary>
    ''' Scratch row shared by FillRs and InsertUpdateRecord. InsertUpdateRecord points it at a
    ''' locker row and later at a key row.
    ''' </summary>
    Private dr As DataRow

    Public Property rsMain() As DataTable
        Get
            Return mrsMain
        End Get
        Set(ByVal value As DataTable)
            mrsMain = value
        End Set
    End Property

    Public Property BranchCode() As Int32
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal value As Int32)
            mvarBranchCode = value
        End Set
    End Property

    Public Property LockerType() As String
        Get
            Return mvarLockerType
        End Get
        Set(ByVal value As String)
            mvarLockerType = value
        End Set
    End Property

    Public Property LockerNumber() As Int32
        Get
            Return mvarLockerNumber
        End Get
        Set(ByVal value As Int32)
            mvarLockerNumber = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mvarDescription
        End Get
        Set(ByVal value As String)
            mvarDescription = value
        End Set
    End Property

    Public Property AllotedDate() As Object
        Get
            Return mvarAllotedDate
        End Get
        Set(ByVal value As Object)
            mvarAllotedDate = value
        End Set
    End Property

    Public Property PartyKey() As Int32
        Get
            Return mvarPartyKey
        End Get
        Set(ByVal value As Int32)
            mvarPartyKey = value
        End Set
    End Property

    Public Property BankKey() As Int32
        Get
            Return mvarBankKey
        End Get
        Set(ByVal value As Int32)
            mvarBankKey = value
        End Set
    End Property

    Public Property Status() As eLockerStatus
        Get
            Return mvarStatus
        End Get
        Set(ByVal value As eLockerStatus)
            mvarStatus = value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Return mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property

    Public Property LockerDate() As Object
        Get
            Return mvarLockerDate
        End Get
        Set(ByVal value As Object)
            mvarLockerDate = value
        End Set
    End Property

    Public Property Rent() As Decimal
        Get
            Return mvarRent
        End Get
        Set(ByVal value As Decimal)
            mvarRent = value
        End Set
    End Property

    Public Property RentPaid() As Decimal
        Get
            Return mvarRentPaid
        End Get
        Set(ByVal value As Decimal)
            mvarRentPaid = value
        End Set
    End Property

    Public Property RentPaidDate() As Object
        Get
            Return mvarRentPaidDate
        End Get
        Set(ByVal value As Object)
            mvarRentPaidDate = value
        End Set
    End Property

    Public Property RentDueDate() As Object
        Get
            Return mvarRentDueDate
        End Get
        Set(ByVal value As Object)
            mvarRentDueDate = value
        End Set
    End Property

    Public Property LastOperationDate() As Object
        Get
            Return mvarLastOperationDate
        End Get
        Set(ByVal value As Object)
            mvarLastOperationDate = value
        End Set
    End Property

    Public Property Period() As Int16
        Get
            Return mvarPeriod
        End Get
        Set(ByVal value As Int16)
            mvarPeriod = value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Return mvarParticulars
        End Get
        Set(ByVal value As String)
            mvarParticulars = value
        End Set
    End Property

    Public Property AppropriationAmount() As Decimal
        Get
            Return mvarAppropriationAmount
        End Get
        Set(ByVal value As Decimal)
            mvarAppropriationAmount = value
        End Set
    End Property

    Public Property AppropriationDate() As Object
        Get
            Return mvarAppropriationDate
        End Get
        Set(ByVal value As Object)
            mvarAppropriationDate = value
        End Set
    End Property

    Public Property Supervisor() As Int32
        Get
            Return mvarSupervisor
        End Get
        Set(ByVal value As Int32)
            mvarSupervisor = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by the "Operator" column in FillProperties and FillRs.
    ''' </summary>
    Public Property Operator_Renamed() As Int32
        Get
            Return mvarOperator
        End Get
        Set(ByVal value As Int32)
            mvarOperator = value
        End Set
    End Property

    Public Property Authorised() As Int16
        Get
            Return mvarAuthorised
        End Get
        Set(ByVal value As Int16)
            mvarAuthorised = value
        End Set
    End Property

    Public Property PhysicalDimension() As String
        Get
            Return mvarPhysicalDimension
        End Get
        Set(ByVal value As String)
            mvarPhysicalDimension = value
        End Set
    End Property

    Public Property AllotOperator() As Int32
        Get
            Return mvarAllotOperator
        End Get
        Set(ByVal value As Int32)
            mvarAllotOperator = value
        End Set
    End Property

    Public Property AllotSupervisor() As Int32
        Get
            Return mvarAllotSupervisor
        End Get
        Set(ByVal value As Int32)
            mvarAllotSupervisor = value
        End Set
    End Property

    Public Property AllotAuthorised() As Int16
        Get
            Return mvarAllotAuthorised
        End Get
        Set(ByVal value As Int16)
            mvarAllotAuthorised = value
        End Set
    End Property

    Public Property SurrOperator() As Int32
        Get
            Return mvarSurrOperator
        End Get
        Set(ByVal value As Int32)
            mvarSurrOperator = value
        End Set
    End Property

    Public Property SurrSupervisor() As Int32
        Get
            Return mvarSurrSupervisor
        End Get
        Set(ByVal value As Int32)
            mvarSurrSupervisor = value
        End Set
    End Property

    Public Property SurrAuthorised() As Int16
        Get
            Return mvarSurrAuthorised
        End Get
        Set(ByVal value As Int16)
            mvarSurrAuthorised = value
        End Set
    End Property

    Public Property LastAlertDate() As Date
        Get
            Return mvarLastAlertDate
        End Get
        Set(ByVal value As Date)
            mvarLastAlertDate = value
        End Set
    End Property

    ''' <summary>
    ''' Precondition: rsMain holds at least one row, otherwise Rows(0) throws. IIf evaluates both
    ''' branches, which is harmless here because reading a DBNull item does not throw. DBNull
    ''' numbers become 0 and DBNull strings become "". The conversions from Object rely on Option
    ''' Strict Off.
    ''' </summary>
    Private Sub FillProperties()
        Try
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            LockerType = IIf(IsDBNull(rsMain.Rows(0).Item("LockerType")), "", rsMain.Rows(0).Item("LockerType"))
            LockerNumber = IIf(IsDBNull(rsMain.Rows(0).Item("LockerNumber")), 0, rsMain.Rows(0).Item("LockerNumber"))
            Description = IIf(IsDBNull(rsMain.Rows(0).Item("Description")), "", rsMain.Rows(0).Item("Description"))
            ' Dates are copied as they stand, so a DBNull stays DBNull in the Object-typed
            ' property.
            AllotedDate = rsMain.Rows(0).Item("AllotedDate")
            PartyKey = IIf(IsDBNull(rsMain.Rows(0).Item("PartyKey")), 0, rsMain.Rows(0).Item("PartyKey"))
            BankKey = IIf(IsDBNull(rsMain.Rows(0).Item("BankKey")), 0, rsMain.Rows(0).Item("BankKey"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            LockerDate = rsMain.Rows(0).Item("LockerDate")
            Rent = IIf(IsDBNull(rsMain.Rows(0).Item("Rent")), 0, rsMain.Rows(0).Item("Rent"))
            RentPaid = IIf(IsDBNull(rsMain.Rows(0).Item("RentPaid")), 0, rsMain.Rows(0).Item("RentPaid"))
            RentPaidDate = rsMain.Rows(0).Item("RentPaidDate")
            RentDueDate = rsMain.Rows(0).Item("RentDueDate")
            LastOperationDate = rsMain.Rows(0).Item("LastOperationDate")
            Period = IIf(IsDBNull(rsMain.Rows(0).Item("Period")), 0, rsMain.Rows(0).Item("Period"))
            Particulars = IIf(IsDBNull(rsMain.Rows(0).Item("Particulars")), "", rsMain.Rows(0).Item("Particulars"))
            AppropriationAmount = IIf(IsDBNull(rsMain.Rows(0).Item("AppropriationAmount")), 0, rsMain.Rows(0).Item("AppropriationAmount"))
            AppropriationDate = rsMain.Rows(0).Item("AppropriationDate")
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised"))
            PhysicalDimension = IIf(IsDBNull(rsMain.Rows(0).Item("PhysicalDimension")), "", rsMain.Rows(0).Item("PhysicalDimension"))
            AllotOperator = IIf(IsDBNull(rsMain.Rows(0).Item("AllotOperator")), 0, rsMain.Rows(0).Item("AllotOperator"))
            AllotSupervisor = IIf(IsDBNull(rsMain.Rows(0).Item("AllotSupervisor")), 0, rsMain.Rows(0).Item("AllotSupervisor"))
            AllotAuthorised = IIf(IsDBNull(rsMain.Rows(0).Item("AllotAuthorised")), 0, rsMain.Rows(0).Item("AllotAuthorised"))
            SurrOperator = IIf(IsDBNull(rsMain.Rows(0).Item("SurrOperator")), 0, rsMain.Rows(0).Item("SurrOperator"))
            SurrSupervisor = IIf(IsDBNull(rsMain.Rows(0).Item("SurrSupervisor")), 0, rsMain.Rows(0).Item("SurrSupervisor"))
            SurrAuthorised = IIf(IsDBNull(rsMain.Rows(0).Item("SurrAuthorised")), 0, rsMain.Rows(0).Item("SurrAuthorised"))
            ' LastAlertDate is a Date, which cannot hold DBNull, so GetDateFromDB converts the
            ' stored value first.
            LastAlertDate = GetDateFromDB(rsMain.Rows(0).Item("LastAlertDate"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub


    ''' <summary>
    ''' Inverse of FillProperties, writing the properties into Rows(0). For example, PartyKey read
    ''' as DBNull becomes 0 and is written back as DBNull, so an untouched row round-trips
    ''' unchanged. A real 0 or an empty string can never be stored in the mapped columns.
    ''' </summary>
    Private Sub FillRs()

        Try

            dr = rsMain.Rows(0)


            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("LockerType") = IIf(LockerType = "", DBNull.Value, LockerType)
            dr("LockerNumber") = IIf(LockerNumber = 0, DBNull.Value, LockerNumber)
            dr("Description") = IIf(Description = "", DBNull.Value, Description)
            dr("AllotedDate") = IIf(Not IsDateNull(AllotedDate), AllotedDate, DBNull.Value)
            dr("PartyKey") = IIf(PartyKey = 0, DBNull.Value, PartyKey)
            dr("BankKey") = IIf(BankKey = 0, DBNull.Value, BankKey)
            ' Status, Period and the three authorised flags are written without mapping, because 0
            ' is a meaningful value for them (for example eVacant).
            dr("Status") = Status
            dr("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr("LockerDate") = IIf(Not IsDateNull(LockerDate), LockerDate, DBNull.Value)
            dr("Rent") = IIf(Rent = 0, DBNull.Value, Rent)
            dr("RentPaid") = IIf(RentPaid = 0, DBNull.Value, RentPaid)
            dr("RentPaidDate") = IIf(Not IsDateNull(RentPaidDate), RentPaidDate, DBNull.Value)
            dr("RentDueDate") = IIf(Not IsDateNull(RentDueDate), RentDueDate, DBNull.Value)
            dr("LastOperationDate") = IIf(Not IsDateNull(LastOperationDate), LastOperationDate, DBNull.Value)
            dr("Period") = Period
            dr("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
            dr("AppropriationAmount") = IIf(AppropriationAmount = 0, DBNull.Value, AppropriationAmount)
            dr("AppropriationDate") = IIf(Not IsDateNull(AppropriationDate), AppropriationDate, DBNull.Value)
            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr("Authorised") = Authorised
            dr("PhysicalDimension") = IIf(PhysicalDimension = "", DBNull.Value, PhysicalDimension)
            dr("AllotOperator") = IIf(AllotOperator = 0, DBNull.Value, AllotOperator)
            dr("AllotSupervisor") = IIf(AllotSupervisor = 0, DBNull.Value, AllotSupervisor)
            dr("AllotAuthorised") = AllotAuthorised
            dr("SurrOperator") = IIf(SurrOperator = 0, DBNull.Value, SurrOperator)
            dr("SurrSupervisor") = IIf(SurrSupervisor = 0, DBNull.Value, SurrSupervisor)
            dr("SurrAuthorised") = SurrAuthorised
            ' Reads the backing field directly and uses GetDateForDB, the counterpart of the
            ' conversion in FillProperties.
            dr("LastAlertDate") = GetDateForDB(mvarLastAlertDate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the lookup result even when the lookup is empty. It returns True and
    ''' refreshes every property only when at least one row comes back. On an empty result the
    ''' properties keep their previous values while rsMain holds no rows.
    ''' </summary>
    Public Function GetRecord(ByVal iBranchId As Int32, ByVal sLockerType As String, ByVal iLockerNo As Int32, ByVal pStatus As eLockerStatus) As Boolean
        Dim dLocker As New dLocker
        Try
            rsMain = dLocker.GetRecord(iBranchId, sLockerType, iLockerNo, pStatus, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            Else
                dLocker = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dLocker = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Order matters: validate, prepare the row, sync the locker-key record, log changes, and only
    ''' then copy the properties into the row with FillRs and save. On a validation failure it
    ''' returns False with ErrorStr filled and writes nothing. The final result is the outcome of
    ''' the locker save.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dLocker As dLocker
        Dim dLockerKey As New dLockerKey
        Dim rsLockerKey As New DataTable
        Dim mWorkingDate As Object
        Try
            If IsValid(UpdateMode) = False Then Exit Function
            dLocker = New dLocker
            ' Or evaluates both sides, and the branch runs when nothing has been loaded or an
            ' insert is requested.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' The zero-key lookup is used to get a table with the locker columns. A new row is
                ' appended to it, but FillRs always fills Rows(0), so the appended row is the one
                ' saved only when this lookup returns no rows.
                GetRecord(0, 0, 0, eLockerStatus.eVacant)
                mWorkingDate = FetchWorkingDate(BranchCode)
                ' On insert the locker date is taken from the branch working date, and the status
                ' is forced to vacant whatever the caller set.
                LockerDate = mWorkingDate
                Status = eLockerStatus.eVacant
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            If Not CallFromAllotSurrender Then
                dLockerKey = New dLockerKey
                If rsMain.Rows.Count > 0 Then
                    ' The key row is looked up by the party key and type stored in the loaded row,
                    ' not by the properties. This finds the key record linked before this edit,
                    ' which is then repointed to the new values.
                    rsLockerKey = dLockerKey.GetRecord(BranchCode, IIf(IsDBNull(rsMain.Rows(0).Item("PartyKey")), 0, rsMain.Rows(0).Item("PartyKey")), rsMain.Rows(0).Item("LockerType").ToString)
                Else
                    rsLockerKey = dLockerKey.GetRecord(BranchCode, 0, "")
                End If
                ' If no key row exists, a new one is created as vacant and already authorised
                ' (Authorised 1) for this branch, type and number.
                If rsLockerKey.Rows.Count = 0 Then
                    dr = rsLockerKey.NewRow
                    rsLockerKey.Rows.Add(dr)
                    rsLockerKey.Rows(0)("BranchCode") = BranchCode
                    rsLockerKey.Rows(0)("LockerType") = LockerType
                    rsLockerKey.Rows(0)("LockerNumber") = LockerNumber
                    rsLockerKey.Rows(0)("Status") = eLockerStatus.eVacant
                    rsLockerKey.Rows(0)("Authorised") = 1
                End If
                ' These three fields are copied from the properties whether the key row is new or
                ' existing.
                rsLockerKey.Rows(0)("PartyKey") = PartyKey
                rsLockerKey.Rows(0)("BankKey") = BankKey
                rsLockerKey.Rows(0)("Description") = Description
                If dLockerKey.InsertUpdateRecord(rsLockerKey) Then
                    ' RecordChanges diffs rsMain row 0 against the properties, so it must run
                    ' here, before FillRs overwrites the row. Moving FillRs earlier would make
                    ' every field compare equal and log nothing.
                    InsertUpdateRecord = RecordChanges()
                Else
                    ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1034")
                End If
                dLockerKey = Nothing
                rsLockerKey = Nothing
            Else
                ' Allot/surrender path: it only updates an existing key row, and it also copies
                ' the locker Status to it. When no key row exists, nothing is created and no
                ' changes are logged.
                dLockerKey = New dLockerKey
                If rsMain.Rows.Count > 0 Then
                    rsLockerKey = dLockerKey.GetRecord(BranchCode, IIf(IsDBNull(rsMain.Rows(0).Item("PartyKey")), 0, rsMain.Rows(0).Item("PartyKey")), rsMain.Rows(0).Item("LockerType").ToString)
                    If rsLockerKey.Rows.Count > 0 Then
                        rsLockerKey.Rows(0)("Status") = Status
                        rsLockerKey.Rows(0)("PartyKey") = PartyKey
                        rsLockerKey.Rows(0)("BankKey") = BankKey
                        rsLockerKey.Rows(0)("Description") = Description
                        If dLockerKey.InsertUpdateRecord(rsLockerKey) Then
                            InsertUpdateRecord = RecordChanges()
                        Else
                            ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1034")
                        End If
                    End If
                    dLockerKey = Nothing
                    rsLockerKey = Nothing
                End If
            End If
            ' The result of the locker save replaces any value set by RecordChanges above.
            FillRs()
            InsertUpdateRecord = dLocker.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord = True Then
                Exit Function
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dLocker = Nothing
            dLockerKey = Nothing
            rsLockerKey = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets ErrorStr by assignment only for branch errors. IsValidLocker afterwards appends to
    ''' whatever ErrorStr already holds. A missing branch code still lets the locker checks run and
    ''' add their messages.
    ''' </summary>
    Function IsValid(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim mWorkingDate As Object
        Try
            IsValid = True
            If BranchCode = 0 Then
                ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1035") & "|"
                IsValid = False
            End If
            If BranchCode > 0 Then
                ' A branch with no working date fails immediately, because inserts take the locker
                ' date from it.
                mWorkingDate = FetchWorkingDate(BranchCode)
                If IsDateNull(mWorkingDate) Then
                    ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1036") & "|"
                    IsValid = False
                    Exit Function
                End If
            End If
            ' Runs for every UpdateMode, and its result decides the overall outcome together with
            ' the branch checks above.
            If IsValidLocker(BranchCode, UpdateMode) = False Then
                IsValid = False
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Thin wrapper; the duplicate rule itself lives in dLocker.
    ''' </summary>
    Public Function CheckDuplicateLocker(ByVal iBranchId As Int32, ByVal sLockerType As String, ByVal iLockerNo As Int32) As Boolean
        Dim dLocker As dLocker
        Try
            dLocker = New dLocker
            CheckDuplicateLocker = False
            CheckDuplicateLocker = dLocker.CheckDuplicateLocker(iBranchId, sLockerType, iLockerNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicateLocker", g_modName)
        Finally
            dLocker = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Approves a pending new locker or correction. The caller must set the locker keys, Status and
    ''' Supervisor (the approving user) and, for corrections, BatchID before calling.
    ''' </summary>
    Public Function Pass(ByVal iBranchId As Integer) As Boolean
        Dim bLockerKey As bLockerKey
        Dim dLimitHist As dChangeHistory


        Try
            Dim intAuth As Int16
            Dim intPrevAuth As Integer
            ' Supervisor is saved before GetRecord because FillProperties overwrites it with the
            ' stored supervisor.
            intPrevAuth = Supervisor
            blnPass = False
            blnReject = False
            Pass = False
            If GetRecord(BranchCode, LockerType, LockerNumber, Status) Then
                blnPass = True
                ' Authorised 2 marks a pending correction, and anything else is treated as a new
                ' locker awaiting approval.
                If Authorised = 2 Then
                    intAuth = 1
                Else
                    intAuth = 0
                End If
                ' Maker/checker rule: the approver may not be the operator stored on the record.
                ' In that case it sets Msg1037 and returns False without saving.
                If intPrevAuth = Operator_Renamed Then
                    ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1037")
                    Pass = False
                    Exit Function
                Else
                    Authorised = 1
                    Supervisor = intPrevAuth
                    ' The update goes through the full InsertUpdateRecord path: validation,
                    ' key-row sync, change logging and save.
                    If InsertUpdateRecord(DataUpdateEnum.Update) Then
                        ' On approving a new locker, a key record is inserted as free and
                        ' authorised, with the approver recorded as both operator and supervisor.
                        ' Pass returns that insert's result.
                        If intAuth = 0 Then
                            bLockerKey = New bLockerKey()
                            With bLockerKey
                                .BranchCode = BranchCode
                                .Description = Description
                                .BankKey = BankKey
                                .PartyKey = PartyKey
                                .Authorised = 1
                                .LockerType = LockerType
                                .LockerNumber = LockerNumber
                                .Operator_Renamed = intPrevAuth
                                .Supervisor = intPrevAuth
                                .Status = bLockerKey.eLockerKeyStatus.eFree
                                Pass = .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End With
                        Else
                            ' On approving a correction, the batch named by BatchID is closed
                            ' through UpdateCorrectionBatch, and its result becomes the return
                            ' value.
                            dLimitHist = New dChangeHistory
                            Pass = dLimitHist.UpdateCorrectionBatch(BatchID, BranchCode, Supervisor, "", False)
                            dLimitHist = Nothing
                        End If
                    End If
                End If
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", g_modName)
        Finally
            bLockerKey = Nothing
            dLimitHist = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Rejects a pending new locker or correction, branching on the stored Authorised flag read
    ''' from the freshly loaded row.
    ''' </summary>
    Public Function Reject(ByVal iBranchId As Integer) As Boolean
        Dim intAuth As Integer
        Dim dLocker As dLocker
        Dim dLimitHist As dChangeHistory

        Try
            Reject = False
            dLocker = New dLocker
            rsMain = dLocker.GetRecord(iBranchId, LockerType, LockerNumber, Status, Nothing)
            intAuth = rsMain.Rows(0).Item("Authorised")
            dLimitHist = New dChangeHistory
            ' A rejected new locker (flag 0) is removed. Delete only marks the row, and the
            ' removal reaches the store through dLocker.InsertUpdateRecord.
            If intAuth = 0 Then
                If rsMain.Rows.Count > 0 Then
                    rsMain.Rows(0).Delete()
                    If dLocker.InsertUpdateRecord(rsMain) Then
                        Reject = True
                    End If
                End If
            ElseIf intAuth = 2 Then
                If UpdateLockerMstOldValuesByRejection(BatchID, BranchCode) Then
                    Reject = dLimitHist.UpdateCorrectionBatch(iCorrectionBatchID, BranchCode, Supervisor, "", False)
                End If
            End If
            dLocker = Nothing
            dLimitHist = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", g_modName)
        Finally
            dLimitHist = Nothing
            dLocker = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds every failed rule to ErrorStr instead of stopping at the first, except the
    ''' branch-parameter check, which exits at once. Duplicate checks run only when the values they
    ''' need are present.
    ''' </summary>
    Public Function IsValidLocker(ByVal iBranchId As Int32, ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim bLockerParam As bLockerBranchParameter
        Try
            IsValidLocker = True
            If LockerType = "" Then
                IsValidLocker = False
                ErrorStr = ErrorStr & getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1038") & "|"
            End If
            If LockerNumber = 0 Then
                ErrorStr = ErrorStr & getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1039") & "|"
                IsValidLocker = False
            End If
            ' The locker type must have branch parameters. Without them the insert and update
            ' duplicate checks are skipped.
            bLockerParam = New bLockerBranchParameter
            If Not bLockerParam.GetRecord(iBranchId, LockerType) Then
                IsValidLocker = False
                ErrorStr = ErrorStr & getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1040") & "|"
                Exit Function
            End If
            ' On insert, both the locker number and the party key must be unused in this branch
            ' for this type.
            If UpdateMode = DataUpdateEnum.Insert Then
                If iBranchId > 0 And LockerType <> "" And LockerNumber > 0 Then
                    If CheckDuplicateLocker(iBranchId, LockerType, LockerNumber) = True Then
                        IsValidLocker = False
                        ErrorStr = ErrorStr + getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1041") & "|"
                    End If
                End If
                If iBranchId > 0 And BankKey > 0 Then
                End If
                If iBranchId > 0 And PartyKey > 0 Then
                    If CheckDuplicatePartyKey(iBranchId, PartyKey, LockerType) = True Then
                        IsValidLocker = False
                        ErrorStr = ErrorStr + getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1042") & "|"
                    End If
                End If
            End If
            ' On update, the party-key duplicate check runs only when the key differs from the
            ' loaded row. For example, a stored DBNull (read as 0) changed to 25 triggers the
            ' check, while keeping 25 skips it so the locker is not flagged as its own duplicate.
            If UpdateMode = DataUpdateEnum.Update Then
                If iBranchId > 0 And PartyKey > 0 Then
                    If rsMain.Rows.Count <> 0 Then
                        If PartyKey <> IIf(IsDBNull(rsMain.Rows(0).Item("PartyKey")), 0, rsMain.Rows(0).Item("PartyKey")) Then
                            If CheckDuplicatePartyKey(iBranchId, PartyKey, LockerType) = True Then
                                IsValidLocker = False
                                ErrorStr = ErrorStr + getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1042") & "|"
                            End If
                        End If
                    End If
                End If
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidLocker", g_modName)
        Finally
            bLockerParam = Nothing
        End Try
    End Function

    ''' <summary>
    ''' With a locker type given, the locker is first loaded with the occupied status. Without one,
    ''' the properties already loaded are checked. Checks stop at the first failure, and the
    ''' function returns True only after passing them all with Status eVacant.
    ''' </summary>
    Function IsAvailable(Optional ByVal pBranchId As Int32 = 0, Optional ByVal pLockerType As Object = Nothing, Optional ByVal pLockerNo As Object = Nothing) As Boolean
        Try
            If IsNothing(pLockerType) = False Then
                If GetRecord(pBranchId, pLockerType, pLockerNo, eLockerStatus.eOccupied) = False Then
                    ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1043")
                    Exit Function
                End If
            End If
            ' Checks run in a fixed order: authorised, party key set, bank key set, not occupied,
            ' not frozen.
            If Authorised = 0 Then
                ErrorStr = ErrorStr & getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1044") & "|"
                Exit Function
            End If
            If PartyKey = 0 Then
                ErrorStr = ErrorStr & getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1045") & "|"
                Exit Function
            End If
            If BankKey = 0 Then
                ErrorStr = ErrorStr & getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1046") & "|"
                Exit Function
            End If
            If Status = eLockerStatus.eOccupied Then
                ErrorStr = ErrorStr & getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1047") & "|"
                Exit Function
            End If
            If Status = eLockerStatus.eFreezed Then
                ErrorStr = ErrorStr & getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1048") & "|"
                Exit Function
            End If
            If Status = eLockerStatus.eVacant Then
                IsAvailable = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsAvailable", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Thin wrapper over the data layer for one branch.
    ''' </summary>
    Public Function GetAvailableLockers(ByRef pBranchCode As Int32) As DataTable
        Try
            Dim dLocker As New dLocker
            GetAvailableLockers = dLocker.GetAvailableLockers(pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvailableLockers", g_modName)
        End Try
    End Function

    Public Function GetAllotedLockers(ByRef pBranchCode As Int32) As DataTable
        Dim dLocker As dLocker
        Try
            dLocker = New dLocker
            GetAllotedLockers = dLocker.GetAllotedLockers(pBranchCode)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllotedLockers", g_modName)
        Finally
            dLocker = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Marks the locker as surrendered and saves it. It requires SurrOperator to be set first,
    ''' otherwise it returns False with Msg1049. PassSurrunder or RejectSurrunder completes the
    ''' surrender.
    ''' </summary>
    Function Surrunder() As Boolean
        Try
            If SurrOperator = 0 Then
                ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1049") & "|"
                Exit Function
            End If
            Status = eLockerStatus.eSurrunderd
            If InsertUpdateRecord(DataUpdateEnum.Update) = False Then
                ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1050") & "|"
                Exit Function
            End If
            Surrunder = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Surrunder", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Freezing finds the locker only under the occupied status, and unfreezing only under the
    ''' frozen status. Each moves it to the other status through an update save. A locker not found
    ''' leaves Msg1043 in ErrorStr.
    ''' </summary>
    Public Function FreezUnFreez(ByVal pBranchId As Int32, ByVal pLockerType As String, ByVal pLockerNo As Int32, ByVal pStatus As eLocFrzUnFrz) As Boolean
        Try
            If pStatus = eLocFrzUnFrz.eFreez Then
                If GetRecord(pBranchId, pLockerType, pLockerNo, eLockerStatus.eOccupied) Then
                    Status = eLockerStatus.eFreezed
                    InsertUpdateRecord(DataUpdateEnum.Update)
                Else
                    ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1043") & "|"
                End If
            Else
                If GetRecord(pBranchId, pLockerType, pLockerNo, eLockerStatus.eFreezed) Then
                    Status = eLockerStatus.eOccupied
                    InsertUpdateRecord(DataUpdateEnum.Update)
                Else
                    ' The literal text is replaced at once by the resource message on the next
                    ' line.
                    ErrorStr = "Locker not found" & "|"
                    ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1043") & "|"
                End If
            End If
            FreezUnFreez = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FreezUnFreez", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' An omitted pAuthoType arrives as 0, which is not a member of eLocAuthoListFor.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pBranchCode As Int32, Optional ByRef pAuthoType As eLocAuthoListFor = Nothing, Optional ByVal pSpr As Int32 = 0) As DataTable
        Dim dLocker As dLocker
        Try
            dLocker = New dLocker
            GetUnAuthorisedList = dLocker.GetUnAuthorisedList(pBranchCode, pAuthoType, pSpr)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnauthorisedList", g_modName)
        Finally
            dLocker = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Approves a surrender in stages, each gated on the previous one: check the global locker
    ''' parameters, post appropriation vouchers and close the locker account, release the key
    ''' record, save the locker as surrendered, then save it as vacant. Each failed stage sets its
    ''' own message (Msg1051 to Msg1057) and returns False.
    ''' </summary>
    Function PassSurrunder(ByVal pSupervisor As Integer, ByVal mWorkingDate As Date) As Boolean
        Dim bLockerAccount As bLockerAccount
        Dim bLockerKey As bLockerKey
        Dim bLockerParameter As bLockerParameter
        Dim blnSwapCodeExists As Boolean
        Dim blnFound As Boolean
        Try
            bLockerParameter = New bLockerParameter
            bLockerAccount = New bLockerAccount
            bLockerKey = New bLockerKey
            If bLockerParameter.GetRecord Then
                ' A nonzero Swapkey parameter means keys are discontinued and the party is
                ' detached when the locker is vacated.
                blnSwapCodeExists = IIf(bLockerParameter.Swapkey = 0, False, True)
                ' The locker account is found by the locker's account number loaded on this
                ' instance.
                blnFound = bLockerAccount.GetRecord(Me.Acno)
                If blnFound Then
                    ' Posts the account's appropriation amount before the account is marked
                    ' surrendered and closed on the working date.
                    GenerateLockerPLApprVch(bLockerAccount.AppropriationAmount, bLockerParameter.PLAccountNumber, bLockerParameter.GLAccountNumber, pSupervisor, mWorkingDate, bLockerAccount.RefAcNo)
                    bLockerAccount.Status = bLockerAccount.eLockerAcStatus.eSurrundered
                    bLockerAccount.ClosingDate = mWorkingDate
                    blnFound = bLockerAccount.InsertUpdateRecord(DataUpdateEnum.Update)
                Else
                    ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1051") & "|"
                    Exit Function
                End If
            Else
                ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1057") & "|"
                Exit Function
            End If
            If blnFound Then
                blnFound = bLockerKey.GetRecord(BranchCode, PartyKey, LockerType)
                If blnFound = True Then
                    ' The key record is unlinked from the account, and it is discontinued only
                    ' when a swap key is configured.
                    bLockerKey.LockerAccount = 0
                    If blnSwapCodeExists Then
                        bLockerKey.Status = bLockerKey.eLockerKeyStatus.eDisContinued
                    End If
                    blnFound = bLockerKey.InsertUpdateRecord(DataUpdateEnum.Update)
                Else
                    ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1052") & "|"
                    Exit Function
                End If
            Else
                ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1053") & "|"
                Exit Function
            End If
            If blnFound = True Then
                Me.Status = eLockerStatus.eSurrunderd
                Me.SurrAuthorised = 1
                ' Setting this flag makes InsertUpdateRecord update the existing key row,
                ' including Status, instead of creating one.
                CallFromAllotSurrender = True
                blnFound = Me.InsertUpdateRecord(DataUpdateEnum.Update)
                If blnFound = True Then
                    ' After the surrendered state is saved, the properties are reset to a vacant
                    ' locker with no allotment date or account. This state is saved through
                    ' InsertUpdateRecord in Insert mode.
                    Me.AllotedDate = DBNull.Value
                    Me.Acno = 0
                    Me.Status = eLockerStatus.eVacant
                    If blnSwapCodeExists = True Then
                        Me.PartyKey = 0
                    End If
                    blnFound = Me.InsertUpdateRecord(DataUpdateEnum.Insert)
                Else
                    ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1054") & "|"
                    Exit Function
                End If
            Else
                ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1055") & "|"
                Exit Function
            End If
            If Not blnFound Then
                ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1056") & "|"
                Exit Function
            End If
            PassSurrunder = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassSurrunder", g_modName)
        Finally
            bLockerAccount = Nothing
            bLockerKey = Nothing
            bLockerParameter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the locker to occupied and clears SurrOperator, so a later Surrunder call needs a
    ''' surrender operator set again.
    ''' </summary>
    Function RejectSurrunder() As Boolean
        Try
            Me.Status = eLockerStatus.eOccupied
            Me.SurrOperator = 0
            CallFromAllotSurrender = True
            If (Me.InsertUpdateRecord(DataUpdateEnum.Update) = False) Then
                ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1050") & "|"
                Exit Function
            End If
            RejectSurrunder = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectSurrunder", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Lists lockers by account number through the data layer.
    ''' </summary>
    Public Function GetList(ByVal pAcNo As Double) As DataTable
        Dim dLocker As dLocker
        Try
            dLocker = New dLocker
            GetList = dLocker.GetList(pAcNo)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            dLocker = Nothing
        End Try
    End Function

    Public Function CheckDuplicatePartyKey(ByVal pBranchId As Int32, ByVal pPartyKey As Int32, ByVal pLockerType As String) As Boolean
        Dim dLocker As New dLocker
        Try
            dLocker = New dLocker
            CheckDuplicatePartyKey = dLocker.CheckDuplicatePartyKey(pBranchId, pPartyKey, pLockerType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicatePartyKey", g_modName)
        End Try
    End Function

    Public Function CheckDuplicateBankKey(ByVal pBranchId As Int32, ByVal pBankKey As Int16) As Boolean
        Dim dLocker As dLocker
        Try
            dLocker = New dLocker
            CheckDuplicateBankKey = dLocker.CheckDuplicateBankKey(pBranchId, pBankKey)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicateBankKey", g_modName)
        Finally
            dLocker = Nothing
        End Try
    End Function

   
    ''' <summary>
    ''' Logs one change-history entry for each of BankKey, PartyKey and Description that differs
    ''' between rsMain row 0 and the properties. It returns the result of the last entry written, or
    ''' False when nothing differs.
    ''' </summary>
    Public Function RecordChanges() As Boolean
        Dim dRunningNumbers As bRunningNumbers
        Dim bChangeHistory As bChangeHistory
        Dim mWorkingDate As Object
        Try
            bChangeHistory = New bChangeHistory
            dRunningNumbers = New bRunningNumbers
            ' A batch number is drawn only when none is held, so all entries from one call share a
            ' batch.
            If iCorrectionBatchID = 0 Then
                iCorrectionBatchID = dRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            End If

            ' Branch 0 is passed when fetching the working date stamped on each entry.
            mWorkingDate = FetchWorkingDate(0)
            With rsMain
                ' DBNull is compared as 0. For example, a stored DBNull bank key and a property of
                ' 12 log old value 0 and new value 12, stamped with the stored status and the
                ' operator.
                If IIf(IsDBNull(.Rows(0).Item("BankKey")), 0, .Rows(0).Item("BankKey")) <> BankKey Then
                    RecordChanges = bChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Locker", "BankKey", IIf(IsDBNull(.Rows(0).Item("BankKey")), 0, .Rows(0).Item("BankKey")), "Old Bank Key:" & IIf(IsDBNull(.Rows(0).Item("BankKey")), 0, .Rows(0).Item("BankKey")), BankKey, "New BankKey :" & BankKey, 0, IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status")), mWorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, ConvertAPP(LockerType), LockerNumber, Nothing, Nothing)
                End If
                If IIf(IsDBNull(.Rows(0).Item("PartyKey")), 0, .Rows(0).Item("PartyKey")) <> PartyKey Then
                    RecordChanges = bChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Locker", "PartyKey", IIf(IsDBNull(.Rows(0).Item("PartyKey")), 0, .Rows(0).Item("PartyKey")), "Old PartyKey:" & IIf(IsDBNull(.Rows(0).Item("PartyKey")), 0, .Rows(0).Item("PartyKey")), PartyKey, "New PartyKey :" & PartyKey, 0, IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status")), mWorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, ConvertAPP(LockerType), LockerNumber, Nothing, Nothing)
                End If
                If IIf(IsDBNull(.Rows(0).Item("Description")), "", .Rows(0).Item("Description")) <> Description Then
                    RecordChanges = bChangeHistory.AddChanges(BranchCode, iCorrectionBatchID, "Locker", "Description", IIf(IsDBNull(.Rows(0).Item("Description")), "", .Rows(0).Item("Description")), "Old Description:" & IIf(IsDBNull(.Rows(0).Item("Description")), "", .Rows(0).Item("Description")), Description, "New Description :" & Description, 0, IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status")), mWorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, ConvertAPP(LockerType), LockerNumber, Nothing, Nothing)
                End If
            End With
            ' Reset so the next save draws a fresh batch.
            iCorrectionBatchID = 0
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        Finally
            bChangeHistory = Nothing
            dRunningNumbers = Nothing
        End Try
    End Function
   
    Function ConvertAPP(ByVal pConValue As Object) As String
        Dim iLoop As Int16
        Dim blnIsNumeric As Boolean

        Try
            'taking the first alphabet of the string in var
            blnIsNumeric = IsNumeric(Mid(Trim(pConValue), 1, 1))
            pConValue = Trim(pConValue)
            ConvertAPP = ""
            If blnIsNumeric = False Then
                For iLoop = 1 To Len(Trim(pConValue))
                    ConvertAPP = ConvertAPP & Asc(Mid(pConValue, iLoop, 1))
                Next iLoop
            Else
                For iLoop = 1 To Len(Trim(pConValue)) Step 2
                    ConvertAPP = ConvertAPP & Chr(Mid(pConValue, iLoop, 2))
                Next iLoop
            End If
            ConvertAPP = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ConvertAPP", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Undoes a rejected correction. For each history row in the batch, it finds the locker column
    ''' whose field code matches and writes back the old value. It then copies the restored values
    ''' to the key row and saves both. Requires rsMain to be loaded.
    ''' </summary>
    Private Function UpdateLockerMstOldValuesByRejection(ByVal lgBatchId As Int32, ByVal lgBranchId As Int32) As Boolean
        Dim dChangeHistory As dChangeHistory
        Dim dLocker As dLocker
        Dim dLockerKey As dLockerKey
        Dim rsChangeHistory As DataTable
        Dim rsLockerKey As DataTable
        Dim fldChanges As DataRow
        Dim iField As Int16
        Try
            Dim iLoop As Int16
            dChangeHistory = New dChangeHistory
            dLocker = New dLocker
            dLockerKey = New dLockerKey
            rsChangeHistory = dChangeHistory.GetListByBatchId(lgBatchId, lgBranchId, Nothing, Nothing, Nothing, "")
            ' The key row is looked up by the party key still stored before the restore, which is
            ' the key row the correction had linked.
            rsLockerKey = dLockerKey.GetRecord(BranchCode, IIf(IsDBNull(rsMain.Rows(0).Item("PartyKey")), 0, rsMain.Rows(0).Item("PartyKey")), rsMain.Rows(0).Item("LockerType").ToString)
            If rsMain.Rows.Count > 0 Then
                ' Exit For stops at the first column whose field code matches, so each history row
                ' restores at most one column.
                For Each fldChanges In rsChangeHistory.Rows
                    For iLoop = 0 To rsMain.Columns.Count - 1
                        iField = dChangeHistory.GetFieldCode("Locker", rsMain.Rows(0).Item(iLoop).Name)
                        If iField = fldChanges.Item("FieldCode") Then
                            rsMain.Rows(0).Item(iLoop) = fldChanges.Item("OldValue")
                            Exit For
                        End If
                    Next
                Next
                rsLockerKey.Rows(0).Item("PartyKey") = IIf(IsDBNull(rsMain.Rows(0).Item("PartyKey")), 0, rsMain.Rows(0).Item("PartyKey"))
                rsLockerKey.Rows(0).Item("BankKey") = IIf(IsDBNull(rsMain.Rows(0).Item("BankKey")), 0, rsMain.Rows(0).Item("BankKey"))
                ' A DBNull description goes to the key row as a single space, whereas the two key
                ' fields become 0.
                rsLockerKey.Rows(0).Item("Description") = IIf(IsDBNull(rsMain.Rows(0).Item("Description")), " ", rsMain.Rows(0).Item("Description"))

                dLockerKey.InsertUpdateRecord(rsLockerKey)
                ' The result reflects only the locker save.
                If dLocker.InsertUpdateRecord(rsMain) Then
                    UpdateLockerMstOldValuesByRejection = True
                End If
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBankCreditLineOldValuesByRejection", g_modName)
        Finally
            dChangeHistory = Nothing
            dLocker = Nothing
            dLockerKey = Nothing
            rsLockerKey = Nothing
            rsChangeHistory = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Puts a locker into pending deletion: status removed with Authorised 0 on both the locker row
    ''' and its key row. PassDeletion or RejectDeletion then settles it.
    ''' </summary>
    Public Function MarkAsDeleted(ByVal pBranchId As Int32, ByVal pLockerType As String, ByVal pLockerNo As Int32) As Boolean

        Dim dLocker As dLocker
        Dim dLockerKey As dLockerKey
        Dim dtMain As DataTable
        Dim dtCopy As DataTable
        Dim bStatus As Boolean

        Try
            If IsValidForDeletion(pBranchId, pLockerType, pLockerNo) = False Then
                Exit Function
            End If

            dLocker = New dLocker
            dLockerKey = New dLockerKey
            ' The lookup passes status 0 (eVacant).
            dtMain = dLocker.GetRecord(pBranchId, pLockerType, pLockerNo, 0, Nothing)

            If dtMain.Rows.Count > 0 Then
                dtMain.Rows(0)("Status") = eLockerStatus.eRemoved
                dtMain.Rows(0)("Authorised") = 0
                If dLocker.InsertUpdateRecord(dtMain) = False Then
                    ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1058")
                Else
                    ' The key row is found by the stored party key and type of the locker row just
                    ' saved.
                    dtCopy = dLockerKey.GetRecord(pBranchId, dtMain.Rows(0)("PartyKey"), dtMain.Rows(0)("LockerType").ToString)
                    If dtCopy.Rows.Count > 0 Then
                        dtCopy.Rows(0)("Status") = eLockerStatus.eRemoved
                        dtCopy.Rows(0)("Authorised") = 0
                        bStatus = dLockerKey.InsertUpdateRecord(dtCopy)
                        If bStatus = False Then
                            ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1058")
                        End If
                    End If
                End If
            Else
                ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1058")
            End If

            ' The result is the key-row save. It is False when the locker row was saved but no key
            ' row exists.
            MarkAsDeleted = bStatus

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAsDeleted", g_modName)
        Finally
            dtMain = Nothing
            dtCopy = Nothing
            dLocker = Nothing
            dLockerKey = Nothing
        End Try

    End Function

    Public Function IsValidForDeletion(ByRef pBranchId As Object, ByRef pLockerType As Object, ByRef pLockerNo As Object) As Boolean

        Try
            IsValidForDeletion = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForDeletion", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Approves a pending deletion. It keeps the removed status and sets Authorised to 1 on the
    ''' locker row and then on its key row. Like MarkAsDeleted, it returns the key-row save result.
    ''' </summary>
    Public Function PassDeletion(ByVal pBranchId As Int32, ByVal pLockerType As String, ByVal pLockerNo As Int32) As Boolean

        Dim dLocker As dLocker
        Dim dLockerKey As dLockerKey
        Dim dtMain As DataTable
        Dim dtCopy As DataTable
        Dim bStatus As Boolean

        Try
            dLocker = New dLocker
            dLockerKey = New dLockerKey
            dtMain = dLocker.GetRecord(pBranchId, pLockerType, pLockerNo, eLockerStatus.eRemoved, Nothing)

            If dtMain.Rows.Count > 0 Then
                dtMain.Rows(0)("Status") = eLockerStatus.eRemoved
                dtMain.Rows(0)("Authorised") = 1
                If dLocker.InsertUpdateRecord(dtMain) = False Then
                    ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1058")
                Else
                    dtCopy = dLockerKey.GetRecord(pBranchId, dtMain.Rows(0)("PartyKey"), dtMain.Rows(0)("LockerType").ToString)
                    If dtCopy.Rows.Count > 0 Then
                        dtCopy.Rows(0)("Status") = eLockerStatus.eRemoved
                        dtCopy.Rows(0)("Authorised") = 1
                        bStatus = dLockerKey.InsertUpdateRecord(dtCopy)
                        If bStatus = False Then
                            ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1058")
                        End If
                    End If
                End If
            Else
                ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1058")
            End If

            PassDeletion = bStatus

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassDeletion", g_modName)
        Finally
            dtMain = Nothing
            dtCopy = Nothing
            dLocker = Nothing
            dLockerKey = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Cancels a pending deletion by returning both the locker row and its key row to vacant and
    ''' authorised. A locker not found under the removed status gives Msg1060, and failed saves give
    ''' Msg1059.
    ''' </summary>
    Public Function RejectDeletion(ByVal pBranchId As Int32, ByVal pLockerType As String, ByVal pLockerNo As Int32) As Boolean

        Dim dLocker As dLocker
        Dim dLockerKey As dLockerKey
        Dim dtMain As DataTable
        Dim dtCopy As DataTable
        Dim bStatus As Boolean

        Try

            dLocker = New dLocker
            dLockerKey = New dLockerKey
            dtMain = dLocker.GetRecord(pBranchId, pLockerType, pLockerNo, eLockerStatus.eRemoved, Nothing)

            If dtMain.Rows.Count > 0 Then
                dtMain.Rows(0)("Status") = eLockerStatus.eVacant
                dtMain.Rows(0)("Authorised") = 1
                If dLocker.InsertUpdateRecord(dtMain) = False Then
                    ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1059")
                Else
                    dtCopy = dLockerKey.GetRecord(pBranchId, dtMain.Rows(0)("PartyKey"), dtMain.Rows(0)("LockerType").ToString)
                    If dtCopy.Rows.Count > 0 Then
                        dtCopy.Rows(0)("Status") = eLockerStatus.eVacant
                        dtCopy.Rows(0)("Authorised") = 1
                        bStatus = dLockerKey.InsertUpdateRecord(dtCopy)
                        If bStatus = False Then
                            ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1059")
                        End If
                    End If
                End If
            Else
                ErrorStr = getBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1060")
            End If

            RejectDeletion = bStatus

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectDeletion", g_modName)
        Finally
            dtMain = Nothing
            dtCopy = Nothing
            dLocker = Nothing
            dLockerKey = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Asks the data layer whether the type is defined for the branch.
    ''' </summary>
    Public Function checkLockerTypeExists(ByVal pBranchId As Int32, ByVal pLockerType As String) As Boolean
        Dim dLocker As dLocker
        Try
            dLocker = New dLocker
            checkLockerTypeExists = dLocker.checkLockerTypeExists(pBranchId, pLockerType)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "checkLockerTypeExists", g_modName)
        Finally
            dLocker = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the data layer with the locker and account numbers.
    ''' </summary>
    Public Function CheckLockerAllotMentAuthorised(ByVal LockerNo As Long, ByVal AcNo As Long) As Boolean
        Dim dLocker As dLocker
        Try
            dLocker = New dLocker
            CheckLockerAllotMentAuthorised = dLocker.CheckLockerAllotMentAuthorised(LockerNo, AcNo)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckLockerAllotMentAuthorised", g_modName)
        Finally
            dLocker = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posts the rent appropriation as linked transfer vouchers: debit the GL account, credit the
    ''' PL account, and when service tax applies, debit the reference account with the tax. The
    ''' single POBO object is reused, so fields set for the first voucher carry over unless
    ''' reassigned. The return value is the result of the last insert.
    ''' </summary>
    Private Function GenerateLockerPLApprVch(ByVal mRentApprAmt As Decimal, ByVal dblPLAc As Long, ByVal dblGLAc As Long, ByVal pSpr As Integer, ByVal pWorkingDate As Date, ByVal mRefAcno As Long) As Boolean
        Dim D_Service As Decimal = 0
        Dim POBO As bDailyTransactions
        Dim bAcc As bAccounts
        Dim mvarErrorString As String = ""
        Dim lblnServiceTaxVoucher As Boolean
        Dim LockerBranchPar As bLockerBranchParameter
        Dim bChargeCalc As bChargeCalc
        Dim STaxPatterns As STaxPatterns

        Try

            ' Math.Round uses round-half-to-even by default, so 2.345 becomes 2.34 while 2.355
            ' becomes 2.36.
            mRentApprAmt = Math.Round(mRentApprAmt, 2)

            ' With nothing to post, or no PL or GL account, it returns True without creating
            ' vouchers.
            If mRentApprAmt = 0 Or dblPLAc = 0 Or dblGLAc = 0 Then
                GenerateLockerPLApprVch = True
                Exit Function
            End If

            ' First leg: debit the GL account with the rounded amount, authorised and system
            ' generated, with the approver as both operator and supervisor.
            POBO = New bDailyTransactions
            POBO.BranchCode = BranchCode
            POBO.AcNo = dblGLAc
            POBO.Amount = mRentApprAmt
            POBO.TrnDate = pWorkingDate
            POBO.ChequeDate = pWorkingDate
            POBO.CrDr = TransactionNatureEnum.Debit
            POBO.TrnType = 3
            POBO.Particulars = "Locker Rent Appropriation GL Voucher For A/c " & Acno & "  (" & LockerType & "-" & LockerNumber & ")"
            POBO.VoucherTakenFrom = ModuleTypesEnum.Locker
            POBO.VoucherType = VoucherTypesEnum.TransferVoucher
            POBO.TrnProcessType = TransProcessEnum.SystemGeneratedTransaction
            POBO.Authorised = 1
            POBO.DenominationFlag = 0
            POBO.SystemGenerated = 1
            POBO.OperatorID = pSpr
            POBO.Supervisor = pSpr
            GenerateLockerPLApprVch = POBO.InsertUpdateRecord(DataUpdateEnum.Insert)

            ' Service tax is computed only when the branch's locker-type parameters load and their
            ' service pattern exists, otherwise D_Service stays 0.
            LockerBranchPar = New bLockerBranchParameter
            If LockerBranchPar.GetRecord(BranchCode, LockerType) Then
                bChargeCalc = New bChargeCalc
                STaxPatterns = New STaxPatterns

                If STaxPatterns.GetRecord(LockerBranchPar.ServicePatternNo) Then
                    D_Service = bChargeCalc.GetServicetaxNew(Val(LockerBranchPar.ServiceCode), Val(LockerBranchPar.ServicePatternNo), dblPLAc, POBO.TrnDate, POBO.Amount, mvarErrorString, False, 0, False, 0, False)
                End If
            End If

            D_Service = Math.Round(D_Service, 2)

            ' A tax voucher is made only for nonzero tax and a valid reference account.
            If D_Service <> 0 Then
                bAcc = New bAccounts
                If bAcc.GetRecord(mRefAcno, Nothing, 0, 0, True, True) Then
                    If bAcc.IsValidAccount Then
                        lblnServiceTaxVoucher = True
                    End If
                End If
            End If

            ' The PL credit includes the tax when a tax voucher follows. For example, 1000.00 rent
            ' with 180.00 tax credits PL with 1180.00, balanced by the 1000.00 GL debit and the
            ' 180.00 reference-account debit.
            If lblnServiceTaxVoucher = True Then
                POBO.ServiceTaxVoucherInfo = ""
                POBO.Amount = mRentApprAmt + D_Service
            Else
                POBO.Amount = mRentApprAmt
            End If

            ' Second leg: the same object is switched to a credit on the PL account.
            POBO.AcNo = dblPLAc
            POBO.CrDr = TransactionNatureEnum.Credit
            POBO.TrnType = 3
            POBO.Particulars = "Locker Rent Appropriation PL Voucher For A/c " & Acno & "  (" & LockerType & "-" & LockerNumber & ")"

            GenerateLockerPLApprVch = POBO.InsertUpdateRecord(DataUpdateEnum.Insert)
            If lblnServiceTaxVoucher = True Then
                POBO.ServiceTaxVoucherInfo = ""
                POBO.Amount = D_Service

                POBO.AcNo = mRefAcno
                POBO.CrDr = TransactionNatureEnum.Debit
                POBO.TrnType = 3
                ' TrnAuto is read as left by the preceding insert, tying the tax voucher text to
                ' that transaction.
                POBO.Particulars = "Locker Rent Appropriation S.tax Voucher Against Trans# " & POBO.TrnAuto & "  (" & LockerType & "-" & LockerNumber & ")"
                GenerateLockerPLApprVch = POBO.InsertUpdateRecord(DataUpdateEnum.Insert)
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateLockerPLApprVch", g_modName)
        Finally
            ' Only the objects created along the path taken are disposed, hence the Nothing
            ' checks.
            If POBO IsNot Nothing Then
                POBO.Dispose()
                POBO = Nothing
            End If
            If bAcc IsNot Nothing Then
                bAcc.Dispose()
                bAcc = Nothing
            End If
            LockerBranchPar = Nothing
            bChargeCalc = Nothing
            STaxPatterns = Nothing
        End Try
    End Function

End Class
