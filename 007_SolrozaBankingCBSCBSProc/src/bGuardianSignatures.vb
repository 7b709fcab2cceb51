' Loads one guardian signature record through CBSData.dGuardianSignatures into rsMain and copies
' its first row into private fields that the properties expose. To save, callers set the
' properties and call InsertUpdateRecord, which writes the fields back into the row and hands the
' table to the data layer. On update it first compares the stored row with the new values to log
' field-level change history. PassRejectRecord authorises or rejects a pending record using its
' own separately loaded table, and it adjusts the status of the earlier record that the pending
' one points to through PrevAuto. ReverseGuardianSignatures replays change-history rows to put old
' column values back. rsMain is shared by GetRecord, GetRecordByCustmerId, InsertUpdateRecord and
' ReverseGuardianSignatures, so each of them replaces or rewrites whatever the previous call left
' there.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports CBSEnums = Solroza.Banking.CBS.Enums

Public Class bGuardianSignatures
    Inherits BusinessCommon

#Region "Constants"

    ''' <summary>
    ''' Passed to LANVOVEXError so wrapped exceptions name this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bGuardianSignatures"
    ' Error count of the last PassRejectRecord call, reset with ErrorStr.
    Public TotalErr As Integer

#End Region

#Region "Variable Declarations"

    ''' <summary>
    ''' Set only by PassRejectRecord, which clears it to "" at the start of each call; every message
    ''' it stores ends with "|", and it stays "" when the call succeeds.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Record key; InsertUpdateRecord reads it back from the row after saving, so it reflects what
    ''' the saved row holds rather than what the caller set.
    ''' </summary>
    Private mvarAuto As Integer
    ''' <summary>
    ''' Key of the earlier record this one points to; 0 is written as null, and PassRejectRecord
    ''' reads this column to decide which earlier record's Status to change.
    ''' </summary>
    Private mvarPrevAuto As Integer
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Read from and written to the CustNo column; RecordChanges uses it to load the customer whose
    ''' branch and working date stamp the history entries.
    ''' </summary>
    Private mvarCustNoMinor As Integer
    Private mvarName As String
    Private mvarBirthDate As Date
    Private mvarAddress1 As String
    Private mvarAddress2 As String
    Private mvarAddress3 As String
    ''' <summary>
    ''' Photo and signature bytes; a null column loads as Nothing, and Nothing is saved back as
    ''' DBNull, so an empty array is not the same as "no photo".
    ''' </summary>
    Private mvarPhoto() As Byte
    Private mvarSign() As Byte
    Private mvarOperator As Integer
    Private mvarEntryTime As Date
    Private mvarEntryNode As Integer
    Private mvarAuthorised As Short
    Private mvarSupervisor As Integer
    Private mvarAuthoNode As Integer
    Private mvarAuthorisedDateTime As Date
    ''' <summary>
    ''' Written as null when 0, and read back as 0 when null.
    ''' </summary>
    Private mvarStatus As Short   'Local Copy
    Private mvarPassportNumber As String
    Private mvarPassportIssueDate As Date
    ''' <summary>
    ''' Backs PassportExpireDate and maps to the PassportExpiryDate column, so the field, property
    ''' and column names differ.
    ''' </summary>
    Private mvarExpiryDate As Date
    Private mvarPassportIssuePlace As String
    Private mvarRelationMinor As Integer
    Private mvarCitizenId As String
    Private mvarCellPhone As String
    Private mvarCitizenIdIssueDate As Date
    Private mvarCitizenIdExpiryDate As Date
    Private mvarCitizenIdIssuePlace As String

    ''' <summary>
    ''' Table from the last GetRecord or GetRecordByCustmerId call; only Rows(0) is read by
    ''' FillProperties, written by FillRs and compared by RecordChanges, and InsertUpdateRecord
    ''' saves the whole table.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Values written to the Status column: PassRejectRecord sets 9 on a rejected record and on the
    ''' earlier record replaced by a pass, and sets 1 to restore the earlier record on reject;
    ''' reversing a "NEW RECORD" history entry sets 10.
    ''' </summary>
    Enum eRecordStatus As Integer
        eNew = 0
        eCurrent = 1
        eDelete_Update = 9
        eDelete = 10
    End Enum

#End Region

#Region "Properties"

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get

        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property PrevAuto() As Integer
        Get
            PrevAuto = mvarPrevAuto
        End Get

        Set(ByVal Value As Integer)
            mvarPrevAuto = Value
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

    ''' <summary>
    ''' Maps to the CustNo column of the row, not to a column named after the property.
    ''' </summary>
    Public Property CustNoMinor() As Integer
        Get
            CustNoMinor = mvarCustNoMinor
        End Get

        Set(ByVal Value As Integer)
            mvarCustNoMinor = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = mvarName
        End Get

        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    Public Property BirthDate() As Date
        Get
            BirthDate = mvarBirthDate
        End Get

        Set(ByVal Value As Date)
            mvarBirthDate = Value
        End Set
    End Property

    Public Property Address1() As String
        Get
            Address1 = mvarAddress1
        End Get

        Set(ByVal Value As String)
            mvarAddress1 = Value
        End Set
    End Property

    Public Property Address2() As String
        Get
            Address2 = mvarAddress2
        End Get

        Set(ByVal Value As String)
            mvarAddress2 = Value
        End Set
    End Property

    Public Property Address3() As String
        Get
            Address3 = mvarAddress3
        End Get

        Set(ByVal Value As String)
            mvarAddress3 = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing here means the photo column is saved as null.
    ''' </summary>
    Public Property Photo() As Byte()
        Get
            Photo = mvarPhoto
        End Get

        Set(ByVal Value As Byte())
            mvarPhoto = Value
        End Set
    End Property

    Public Property Sign() As Byte()
        Get
            Sign = mvarSign
        End Get

        Set(ByVal Value As Byte())
            mvarSign = Value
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

    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get

        Set(ByVal Value As Date)
            mvarEntryTime = Value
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

    ''' <summary>
    ''' FillRs writes 0 as null; PassRejectRecord sets the column to 1 directly on both pass and
    ''' reject.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get

        Set(ByVal Value As Short)
            mvarAuthorised = Value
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

    Public Property AuthorisedDateTime() As Date
        Get
            AuthorisedDateTime = mvarAuthorisedDateTime
        End Get

        Set(ByVal Value As Date)
            mvarAuthorisedDateTime = Value
        End Set
    End Property

    ''' <summary>
    ''' A value of 0 is stored as null by FillRs, so 0 and null load back identically.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get

        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property


    Public Property PassportNumber() As String
        Get
            PassportNumber = mvarPassportNumber
        End Get
        Set(ByVal Value As String)
            mvarPassportNumber = Value
        End Set
    End Property

    Public Property PassportIssueDate() As Date
        Get
            PassportIssueDate = mvarPassportIssueDate
        End Get
        Set(ByVal Value As Date)
            mvarPassportIssueDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes mvarExpiryDate, which FillProperties loads from the PassportExpiryDate
    ''' column.
    ''' </summary>
    Public Property PassportExpireDate() As Date
        Get
            PassportExpireDate = mvarExpiryDate
        End Get
        Set(ByVal Value As Date)
            mvarExpiryDate = Value
        End Set
    End Property

    Public Property PassportIssuePlace() As String
        Get
            PassportIssuePlace = mvarPassportIssuePlace
        End Get
        Set(ByVal Value As String)
            mvarPassportIssuePlace = Value
        End Set
    End Property

    Public Property RelationMinor() As Integer
        Get
            RelationMinor = mvarRelationMinor
        End Get
        Set(ByVal Value As Integer)
            mvarRelationMinor = Value
        End Set
    End Property
    Public Property CitizenId() As String
        Get
            CitizenId = mvarCitizenId
        End Get
        Set(ByVal Value As String)
            mvarCitizenId = Value
        End Set
    End Property
    Public Property CellPhone() As String
        Get
            CellPhone = mvarCellPhone
        End Get
        Set(ByVal Value As String)
            mvarCellPhone = Value
        End Set
    End Property

    Public Property CitizenIdIssueDate() As Date
        Get
            CitizenIdIssueDate = mvarCitizenIdIssueDate
        End Get
        Set(ByVal Value As Date)
            mvarCitizenIdIssueDate = Value
        End Set
    End Property


    Public Property CitizenIdExpiryDate() As Date
        Get
            CitizenIdExpiryDate = mvarCitizenIdExpiryDate
        End Get
        Set(ByVal Value As Date)
            mvarCitizenIdExpiryDate = Value
        End Set
    End Property

    Public Property CitizenIdIssuePlace() As String
        Get
            CitizenIdIssuePlace = mvarCitizenIdIssuePlace
        End Get
        Set(ByVal Value As String)
            mvarCitizenIdIssuePlace = Value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Copies Rows(0) of rsMain into the private fields, turning nulls into 0, "" or whatever
    ''' GetDateFromDB returns, so callers never see DBNull. It needs rsMain to hold at least one
    ''' row; both callers check the row count before calling it.
    ''' </summary>
    Private Sub FillProperties()
        Try

            With rsMain.Rows(0)
                ' A null Auto becomes 0; the same null-to-zero rule applies to every integer and
                ' short field below.
                mvarAuto = CInt(IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto")))
                mvarPrevAuto = CInt(IIf(IsDBNull(.Item("PrevAuto")), 0, .Item("PrevAuto")))
                mvarBranchCode = CInt(IIf(IsDBNull(.Item("BranchCode")), 0, .Item("BranchCode")))
                ' The CustNo column feeds mvarCustNoMinor.
                mvarCustNoMinor = CInt(IIf(IsDBNull(.Item("CustNo")), 0, .Item("CustNo")))
                mvarName = CStr(IIf(IsDBNull(.Item("Name")), "", .Item("Name")))
                ' Dates go through GetDateFromDB; RecordChanges uses the same helper on the stored
                ' row, so both sides of its date comparison are converted the same way.
                mvarBirthDate = GetDateFromDB(.Item("BirthDate"))
                mvarAddress1 = CStr(IIf(IsDBNull(.Item("Address1")), "", .Item("Address1")))
                mvarAddress2 = CStr(IIf(IsDBNull(.Item("Address2")), "", .Item("Address2")))
                mvarAddress3 = CStr(IIf(IsDBNull(.Item("Address3")), "", .Item("Address3")))
                ' When photo or sign is null, the field is cleared to Nothing.
                If Not IsDBNull(rsMain.Rows(0).Item("photo")) Then mvarPhoto = .Item("photo") Else mvarPhoto = Nothing
                If Not IsDBNull(rsMain.Rows(0).Item("sign")) Then mvarSign = .Item("sign") Else mvarSign = Nothing
                mvarOperator = CInt(IIf(IsDBNull(.Item("Operator")), 0, .Item("Operator")))
                mvarEntryTime = GetDateFromDB(.Item("EntryTime"))
                mvarEntryNode = CInt(IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode")))
                mvarAuthorised = CShort(IIf(IsDBNull(.Item("Authorised")), 0, .Item("Authorised")))
                mvarSupervisor = CInt(IIf(IsDBNull(.Item("Supervisor")), 0, .Item("Supervisor")))
                mvarAuthoNode = CInt(IIf(IsDBNull(.Item("AuthoNode")), 0, .Item("AuthoNode")))
                mvarAuthorisedDateTime = GetDateFromDB(.Item("AuthorisedDateTime"))
                mvarStatus = CShort(IIf(IsDBNull(.Item("Status")), 0, .Item("Status")))
                mvarPassportNumber = CStr(IIf(IsDBNull(.Item("PassportNumber")), "", .Item("PassportNumber")))
                mvarPassportIssueDate = GetDateFromDB(.Item("PassportIssueDate"))
                mvarExpiryDate = GetDateFromDB(.Item("PassportExpiryDate"))
                mvarPassportIssuePlace = CStr(IIf(IsDBNull(.Item("PassportIssuePlace")), "", .Item("PassportIssuePlace")))
                mvarRelationMinor = CInt(IIf(IsDBNull(.Item("RelationMinor")), 0, .Item("RelationMinor")))
                mvarCitizenId = CStr(IIf(IsDBNull(.Item("CitizenId")), "", .Item("CitizenId")))
                mvarCellPhone = CStr(IIf(IsDBNull(.Item("CellPhone")), "", .Item("CellPhone")))
                mvarCitizenIdIssueDate = GetDateFromDB(.Item("CitizenIdIssueDate"))
                mvarCitizenIdExpiryDate = GetDateFromDB(.Item("CitizenIdExpiryDate"))
                mvarCitizenIdIssuePlace = CStr(IIf(IsDBNull(.Item("CitizenIdIssuePlace")), "", .Item("CitizenIdIssuePlace")))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes every field into Rows(0) of rsMain, storing 0, "" and
    ''' Nothing as DBNull. Round trip example: a null Operator loads as 0 and is saved back as null.
    ''' A real value of 0 or "" therefore cannot be stored in those columns. It overwrites the row,
    ''' so anything that compares old and new row values must run before it.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain.Rows(0)
                ' Auto and BranchCode are written as-is, so 0 is stored as 0 rather than null.
                .Item("Auto") = mvarAuto
                ' Example: PrevAuto 0 is stored as null, and PrevAuto 15 is stored as 15.
                .Item("PrevAuto") = IIf(mvarPrevAuto = 0, System.DBNull.Value, mvarPrevAuto)
                .Item("BranchCode") = mvarBranchCode
                .Item("CustNo") = IIf(mvarCustNoMinor = 0, System.DBNull.Value, mvarCustNoMinor)
                .Item("Name") = IIf(mvarName = "", System.DBNull.Value, mvarName)
                ' GetDateForDB decides how an unset date is stored, matching GetDateFromDB on the
                ' way back.
                .Item("BirthDate") = GetDateForDB(mvarBirthDate)
                .Item("Address1") = IIf(mvarAddress1 = "", System.DBNull.Value, mvarAddress1)
                .Item("Address2") = IIf(mvarAddress2 = "", System.DBNull.Value, mvarAddress2)
                .Item("Address3") = IIf(mvarAddress3 = "", System.DBNull.Value, mvarAddress3)
                .Item("PassportNumber") = IIf(mvarPassportNumber = "", System.DBNull.Value, mvarPassportNumber)
                .Item("PassportIssuePlace") = IIf(mvarPassportIssuePlace = "", System.DBNull.Value, mvarPassportIssuePlace)
                .Item("PassportIssueDate") = GetDateForDB(mvarPassportIssueDate)
                .Item("PassportExpiryDate") = GetDateForDB(mvarExpiryDate)
                ' IsNothing, not a length check, decides null; a zero-length array is stored as an
                ' empty value.
                If IsNothing(mvarPhoto) Then
                    .Item("photo") = System.DBNull.Value
                Else
                    .Item("photo") = mvarPhoto
                End If
                If IsNothing(mvarSign) Then
                    .Item("Sign") = System.DBNull.Value
                Else
                    .Item("Sign") = mvarSign
                End If
                .Item("Operator") = IIf(mvarOperator = 0, System.DBNull.Value, mvarOperator)
                .Item("EntryTime") = GetDateForDB(mvarEntryTime)
                .Item("EntryNode") = IIf(mvarEntryNode = 0, System.DBNull.Value, mvarEntryNode)
                ' Authorised 0 becomes null here; PassRejectRecord later sets the column to 1.
                .Item("Authorised") = IIf(mvarAuthorised = 0, System.DBNull.Value, mvarAuthorised)
                .Item("Supervisor") = IIf(mvarSupervisor = 0, System.DBNull.Value, mvarSupervisor)
                .Item("AuthoNode") = IIf(mvarAuthoNode = 0, System.DBNull.Value, mvarAuthoNode)
                .Item("AuthorisedDateTime") = GetDateForDB(mvarAuthorisedDateTime)
                .Item("AuthoNode") = IIf(mvarAuthoNode = 0, System.DBNull.Value, mvarAuthoNode)
                ' Status 0 is stored as null, so a record never saved with a status reads back as
                ' 0.
                .Item("Status") = IIf(mvarStatus = 0, System.DBNull.Value, mvarStatus)
                .Item("RelationMinor") = IIf(mvarRelationMinor = 0, System.DBNull.Value, mvarRelationMinor)
                .Item("CitizenId") = IIf(mvarCitizenId = "", System.DBNull.Value, mvarCitizenId)
                .Item("CellPhone") = IIf(mvarCellPhone = "", System.DBNull.Value, mvarCellPhone)
                .Item("CitizenIdIssueDate") = GetDateForDB(mvarCitizenIdIssueDate)
                .Item("CitizenIdExpiryDate") = GetDateForDB(mvarCitizenIdExpiryDate)
                .Item("CitizenIdIssuePlace") = IIf(mvarCitizenIdIssuePlace = "", System.DBNull.Value, mvarCitizenIdIssuePlace)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces rsMain with the record for pAuto and, when a row comes back, loads the properties
    ''' and returns True. When no row comes back it returns False, but rsMain still holds the empty
    ''' table and the properties keep their earlier values. InsertUpdateRecord also calls it with -1
    ''' to reload the table before adding a new row.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Dim dGuardianSignatures As CBSData.dGuardianSignatures
        Try
            dGuardianSignatures = New CBSData.dGuardianSignatures
            rsMain = dGuardianSignatures.GetRecord(pAuto)
            ' The colon puts FillProperties and Return on the same If line, so both run only when
            ' the table has rows.
            If rsMain.Rows.Count <> 0 Then FillProperties() : Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            dGuardianSignatures = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current property values. Insert mode, or an rsMain that is missing or empty,
    ''' reloads the table with GetRecord(-1) and appends a new row. Update mode with a loaded row
    ''' first logs the differences through RecordChanges. FillRs then writes the properties into
    ''' Rows(0), and the data layer saves the table. Insert mode then adds one change-history entry
    ''' keyed by the saved Auto. UpdateMode is ByRef but is never assigned here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As CBSEnums.EnumClass.DataUpdateEnum) As Boolean
        Dim dGuardianSignatures As CBSData.dGuardianSignatures
        Try
            dGuardianSignatures = New CBSData.dGuardianSignatures
            Dim rsNew As DataRow

            ' Or evaluates both sides, which is harmless here because the second test never
            ' touches rsMain.
            If rsMain Is Nothing Or UpdateMode = CBSEnums.EnumClass.DataUpdateEnum.Insert Then
                ' If GetRecord(-1) returns a row, FillProperties overwrites the caller's property
                ' values, and FillRs then writes to that row instead of the new one, because
                ' FillRs only fills Rows(0).
                GetRecord(-1)
                rsNew = rsMain.NewRow()
                rsMain.Rows.Add(rsNew)

            ElseIf rsMain.Rows.Count = 0 Then
                ' Same path as Insert, for a table left empty by a GetRecord call that found
                ' nothing.
                GetRecord(-1)
                rsNew = rsMain.NewRow()
                rsMain.Rows.Add(rsNew)

            ElseIf UpdateMode = CBSEnums.EnumClass.DataUpdateEnum.Update AndAlso Not rsMain Is Nothing Then
                ' Runs before FillRs, while Rows(0) still holds the stored values and the
                ' properties hold the new ones; after FillRs the two would match and nothing would
                ' be logged.
                RecordChanges(UpdateMode)
            End If

            ' After this Rows(0) matches the properties; in any mode other than Insert or Update
            ' it simply writes over the loaded row.
            FillRs()

            ' The function returns whatever the data layer's save returns.
            InsertUpdateRecord = dGuardianSignatures.InsertUpdateRecord(rsMain)
            ' Auto is read from the row after the save, so the history entry below uses the key
            ' the saved row holds.
            mvarAuto = rsMain.Rows(0).Item("Auto")

            ' Only Insert logs here; Update logs field by field in RecordChanges.
            If UpdateMode = CBSEnums.EnumClass.DataUpdateEnum.Insert Then
                ADDChangeHistory(BranchCode, "GuardianSignatures", "Auto", "Sign-Photo Add/Update for Guardian", "Sign-Photo Add/Update For Guardian :" & Auto, Auto, 0, OperatorId, 0, 0, CType(EntryNode, Short), Auto, 0, Nothing, Nothing, 0)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dGuardianSignatures = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Compares Rows(0) of rsMain, which holds the stored values, with the current properties, and
    ''' writes one history entry per differing field under a single batch number. It returns True
    ''' when at least one entry was written, and also returns True at once for Insert mode. Photo,
    ''' Sign, CustNo, the operator and authorisation fields and Status are not compared. Nulls count
    ''' as 0 or "" on the stored side, so a null column against a 0 or "" property logs nothing.
    ''' </summary>
    Private Function RecordChanges(ByVal UpdateMode As CBSEnums.EnumClass.DataUpdateEnum) As Boolean
        Dim bHist As New bChangeHistory
        Dim lHistory As Integer
        Dim pBusDate As Object
        Dim bCust As New bCustomer
        Dim runningNum As bRunningNumbers
        Try

            RecordChanges = False

            ' Insert has no stored row to compare with, so it reports True without writing
            ' history.
            If UpdateMode = CBSEnums.EnumClass.DataUpdateEnum.Insert Then
                RecordChanges = True
                Exit Function
            End If

            ' Loads the customer from mvarCustNoMinor; its BranchCode and CorrectionOpr are
            ' stamped on every entry, and its branch picks the working date.
            bCust.GetRecord(mvarCustNoMinor)
            pBusDate = FetchWorkingDate(bCust.BranchCode)

            If bHist Is Nothing Then bHist = New bChangeHistory

            runningNum = New bRunningNumbers
            ' One running number is drawn per call, so every entry from this call shares the same
            ' batch ID.
            lHistory = runningNum.NextNumber(CBSEnums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            Dim sModule As String
            With rsMain
                ' With no stored row nothing is compared and the function returns False.
                If .Rows.Count <> 0 Then

                    sModule = "GuardianSignatures"

                    ' Example: stored Auto null is treated as 0, so a property Auto of 0 logs
                    ' nothing, while a property of 42 logs old "" and new "42".
                    If (IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))) <> Auto Then
                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "Auto", CStr(IIf(IsDBNull(.Rows(0).Item("Auto")), "", .Rows(0).Item("Auto"))), CStr("Old  Auto:" & IIf(IsDBNull(.Rows(0).Item("Auto")), "", .Rows(0).Item("Auto"))), CStr(Auto), "New  Auto:" & Auto, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If

                    If (IIf(IsDBNull(.Rows(0).Item("PrevAuto")), 0, .Rows(0).Item("PrevAuto"))) <> PrevAuto Then
                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "PrevAuto", CStr(IIf(IsDBNull(.Rows(0).Item("PrevAuto")), "", .Rows(0).Item("PrevAuto"))), CStr("Old  Previous Auto:" & IIf(IsDBNull(.Rows(0).Item("PrevAuto")), "", .Rows(0).Item("PrevAuto"))), CStr(PrevAuto), "New  Previous Auto:" & PrevAuto, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If

                    If (IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))) <> BranchCode Then
                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "BranchCode", CStr(IIf(IsDBNull(.Rows(0).Item("BranchCode")), "", .Rows(0).Item("BranchCode"))), CStr("Old  BranchCode:" & IIf(IsDBNull(.Rows(0).Item("BranchCode")), "", .Rows(0).Item("BranchCode"))), CStr(BranchCode), "New  BranchCode:" & BranchCode, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If

                    ' Example: stored Name "Ann" and property Name "Anne" logs old "Ann" and new
                    ' "Anne" and sets the result to True; stored null and property "" match and
                    ' log nothing.
                    If (IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))) <> Name Then
                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "Name", CStr(IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))), CStr("Old  Name:" & IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))), Name, "New  Name:" & Name, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If

                    ' Dates are compared after GetDateFromDB, but the old value in the history
                    ' entry is the raw column value, which is "" when null.
                    If GetDateFromDB(.Rows(0).Item("BirthDate")) <> BirthDate Then
                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "BirthDate", CStr(IIf(IsDBNull(.Rows(0).Item("BirthDate")), "", .Rows(0).Item("BirthDate"))), CStr("Old  BirthDate:" & IIf(IsDBNull(.Rows(0).Item("BirthDate")), "", .Rows(0).Item("BirthDate"))), CStr(BirthDate), "New  EmployerAdd1:" & BirthDate, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If

                    If (IIf(IsDBNull(.Rows(0).Item("Address1")), "", .Rows(0).Item("Address1"))) <> Address1 Then

                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "Address1", CStr(IIf(IsDBNull(.Rows(0).Item("Address1")), "", .Rows(0).Item("Address1"))), CStr("Old  Address1:" & IIf(IsDBNull(.Rows(0).Item("Address1")), "", .Rows(0).Item("Address1"))), Address1, "New  EmployerAdd2:" & Address1, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If

                    If (IIf(IsDBNull(.Rows(0).Item("Address2")), "", .Rows(0).Item("Address2"))) <> Address2 Then
                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "Address2", CStr(IIf(IsDBNull(.Rows(0).Item("Address2")), "", .Rows(0).Item("Address2"))), CStr("Old  Address2:" & IIf(IsDBNull(.Rows(0).Item("Address2")), "", .Rows(0).Item("Address2"))), Address2, "New  EmployerAdd3:" & Address2, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If

                    If (IIf(IsDBNull(.Rows(0).Item("Address3")), "", .Rows(0).Item("Address3"))) <> Address3 Then

                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "Address3", CStr(IIf(IsDBNull(.Rows(0).Item("Address3")), "", .Rows(0).Item("Address3"))), CStr("Old  Address3:" & IIf(IsDBNull(.Rows(0).Item("Address3")), "", .Rows(0).Item("Address3"))), Address3, "New  Address3:" & Address3, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If

                    If (IIf(IsDBNull(.Rows(0).Item("PassportNumber")), "", .Rows(0).Item("PassportNumber"))) <> PassportNumber Then

                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "PassportNumber", CStr(IIf(IsDBNull(.Rows(0).Item("PassportNumber")), "", .Rows(0).Item("PassportNumber"))), CStr("Old  PassportNumber:" & IIf(IsDBNull(.Rows(0).Item("PassportNumber")), "", .Rows(0).Item("PassportNumber"))), PassportNumber, "New  PassportNumber:" & PassportNumber, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If

                    If GetDateFromDB(.Rows(0).Item("PassportIssueDate")) <> PassportIssueDate Then
                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "PassportIssueDate", CStr(IIf(IsDBNull(.Rows(0).Item("PassportIssueDate")), "", .Rows(0).Item("PassportIssueDate"))), CStr("Old  PassportIssueDate:" & IIf(IsDBNull(.Rows(0).Item("PassportIssueDate")), "", .Rows(0).Item("PassportIssueDate"))), CStr(PassportIssueDate), "New  PassportIssueDate:" & PassportIssueDate, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If

                    If GetDateFromDB(.Rows(0).Item("PassportExpiryDate")) <> PassportExpireDate Then
                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "PassportExpiryDate", CStr(IIf(IsDBNull(.Rows(0).Item("PassportExpiryDate")), "", .Rows(0).Item("PassportExpiryDate"))), CStr("Old  PassportExpiryDate:" & IIf(IsDBNull(.Rows(0).Item("PassportExpiryDate")), "", .Rows(0).Item("PassportExpiryDate"))), CStr(PassportExpireDate), "New  PassportExpiryDate:" & PassportExpireDate, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If

                    If (IIf(IsDBNull(.Rows(0).Item("PassportIssuePlace")), "", .Rows(0).Item("PassportIssuePlace"))) <> PassportIssuePlace Then

                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "PassportIssuePlace", CStr(IIf(IsDBNull(.Rows(0).Item("PassportIssuePlace")), "", .Rows(0).Item("PassportIssuePlace"))), CStr("Old  PassportIssuePlace:" & IIf(IsDBNull(.Rows(0).Item("PassportIssuePlace")), "", .Rows(0).Item("PassportIssuePlace"))), PassportIssuePlace, "New  NationalTinNo:" & PassportIssuePlace, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If

                    If (IIf(IsDBNull(.Rows(0).Item("CitizenID")), "", .Rows(0).Item("CitizenID"))) <> CitizenId Then

                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "CitizenId", CStr(IIf(IsDBNull(.Rows(0).Item("CitizenId")), "", .Rows(0).Item("CitizenId"))), CStr("Old  CitizenId:" & IIf(IsDBNull(.Rows(0).Item("CitizenId")), "", .Rows(0).Item("CitizenId"))), CitizenId, "New  CitizenId:" & CitizenId, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If

                    If (IIf(IsDBNull(.Rows(0).Item("CellPhone")), "", .Rows(0).Item("CellPhone"))) <> CellPhone Then

                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "CellPhone", CStr(IIf(IsDBNull(.Rows(0).Item("CellPhone")), "", .Rows(0).Item("CellPhone"))), CStr("Old  CellPhone:" & IIf(IsDBNull(.Rows(0).Item("CellPhone")), "", .Rows(0).Item("CellPhone"))), CellPhone, "New  CellPhone:" & CellPhone, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If

                    If GetDateFromDB(.Rows(0).Item("CitizenIdIssueDate")) <> CitizenIdIssueDate Then
                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "CitizenIdIssueDate", CStr(IIf(IsDBNull(.Rows(0).Item("CitizenIdIssueDate")), "", .Rows(0).Item("CitizenIdIssueDate"))), CStr("Old  CitizenIdIssueDate:" & IIf(IsDBNull(.Rows(0).Item("CitizenIdIssueDate")), "", .Rows(0).Item("CitizenIdIssueDate"))), CStr(CitizenIdIssueDate), "New  CitizenIdIssueDate:" & CitizenIdIssueDate, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If

                    If GetDateFromDB(.Rows(0).Item("CitizenIdExpiryDate")) <> CitizenIdExpiryDate Then
                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "CitizenIdExpiryDate", CStr(IIf(IsDBNull(.Rows(0).Item("CitizenIdExpiryDate")), "", .Rows(0).Item("CitizenIdExpiryDate"))), CStr("Old  CitizenIdExpiryDate:" & IIf(IsDBNull(.Rows(0).Item("CitizenIdExpiryDate")), "", .Rows(0).Item("CitizenIdExpiryDate"))), CStr(CitizenIdExpiryDate), "New  OwnerShipType:" & CitizenIdExpiryDate, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If

                    If (IIf(IsDBNull(.Rows(0).Item("CitizenIdIssuePlace")), "", .Rows(0).Item("CitizenIdIssuePlace"))) <> CitizenIdIssuePlace Then

                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "CitizenIdIssuePlace", CStr(IIf(IsDBNull(.Rows(0).Item("CitizenIdIssuePlace")), "", .Rows(0).Item("CitizenIdIssuePlace"))), CStr("Old  CitizenIdIssuePlace:" & IIf(IsDBNull(.Rows(0).Item("CitizenIdIssuePlace")), "", .Rows(0).Item("CitizenIdIssuePlace"))), CitizenIdIssuePlace, "New  CitizenIdIssuePlace:" & CitizenIdIssuePlace, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If

                    ' RelationMinor is the last field compared; the history batch remains open
                    ' under lHistory for the other calls that share it.
                    If (IIf(IsDBNull(.Rows(0).Item("RelationMinor")), 0, .Rows(0).Item("RelationMinor"))) <> RelationMinor Then
                        bHist.AddChanges(bCust.BranchCode, lHistory, sModule, "RelationMinor", CStr(IIf(IsDBNull(.Rows(0).Item("RelationMinor")), "", .Rows(0).Item("RelationMinor"))), CStr("Old  RelationMinor:" & IIf(IsDBNull(.Rows(0).Item("RelationMinor")), "", .Rows(0).Item("RelationMinor"))), CStr(RelationMinor), "New  RelationMinor:" & RelationMinor, mvarCustNoMinor, 0, pBusDate, bCust.CorrectionOpr, 0, 0, 0, System.DBNull.Value, mvarCustNoMinor, 0, Nothing, Nothing)

                        RecordChanges = True
                    End If
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            runningNum = Nothing
            bHist = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the data layer for pCustNoMinor; pUnAuthoAutoNo is passed by reference straight
    ''' into that call, so any value the call assigns reaches the caller.
    ''' </summary>
    Public Function IsEntryUnAuthorised(ByVal pCustNoMinor As Integer, ByRef pUnAuthoAutoNo As Integer) As Boolean
        Try
            Dim dGuardianSignatures As New CBSData.dGuardianSignatures

            IsEntryUnAuthorised = dGuardianSignatures.IsEntryUnAuthorised(pCustNoMinor, pUnAuthoAutoNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsEntryUnAuthorised", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Authorises (Pass) or rejects (Reject) the record pAutoNo on behalf of supervisor pSpr, using
    ''' its own table so rsMain and the properties are left untouched. Failures are reported by
    ''' returning False with a "|"-terminated ErrorStr. Pass can copy personal fields from the
    ''' earlier record linked by PrevAuto, and then marks that earlier record with Status 9. Reject
    ''' marks the pending record with Status 9 and restores the earlier one to Status 1. Any other
    ''' intPassReject value returns False without setting ErrorStr.
    ''' </summary>
    Public Function PassRejectRecord(ByVal intPassReject As CBSEnums.EnumClass.TransactionPassRejectEnum, ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer, Optional ByVal pSignPhoto As Boolean = False) As Boolean

        Dim rsAccount As DataTable
        Dim rsSign As DataTable

        Try
            rsSign = Nothing
            ' Both counters are reset on every call, so they only describe this call.
            TotalErr = 0
            ErrorStr = ""
            Dim rsCur As DataRow
            Dim dGuardianSignatures As CBSData.dGuardianSignatures
            Dim lEntryOprCode As Integer
            Dim pBranchCode As Integer
            Dim lPreAuto As Integer
            Dim i As Short
            Dim j As Short

            dGuardianSignatures = New CBSData.dGuardianSignatures
            ' Loaded by key, so at most the rows for one record are expected, yet the loops below
            ' stamp every row returned.
            rsAccount = dGuardianSignatures.GetRecord(pAutoNo)

            If Not (rsAccount Is Nothing) AndAlso rsAccount.Rows.Count > 0 Then
                ' A null Operator leaves lEntryOprCode at 0, and that value is then passed to
                ' gPassingLevel.
                If Not rsAccount.Rows(0).IsNull("Operator") Then lEntryOprCode = CInt(rsAccount.Rows(0).Item("Operator"))
                ' Concatenating "" turns a null into an empty string, which Val turns into 0
                ' instead of throwing.
                pBranchCode = Val(rsAccount.Rows(0).Item("BranchCode") & "")

                ' Checked before the pass and reject branches split, so it applies to both: when
                ' the entry operator's gPassingLevel is lower than the supervisor's, nothing is
                ' saved and Msg1408 is returned.
                If gPassingLevel(lEntryOprCode) < gPassingLevel(pSpr) Then
                    PassRejectRecord = False
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1408") & "|"
                    Exit Function
                End If

                ' A null PrevAuto leaves lPreAuto at 0, which skips every step below that touches
                ' an earlier record.
                If Not rsAccount.Rows(0).IsNull("PrevAuto") Then lPreAuto = CInt(rsAccount.Rows(0).Item("PrevAuto"))

                If intPassReject = CBSEnums.EnumClass.TransactionPassRejectEnum.Pass Then

                    ' Returns with the function value still False, its default, and with nothing
                    ' saved.
                    If lEntryOprCode = pSpr Then
                        ErrorStr = "Entry Operator and Authoriser can not be same|"
                        Exit Function
                    End If

                    ' The earlier record is read only when it exists and pSignPhoto is True; And
                    ' evaluates both operands, which is harmless here.
                    If lPreAuto > 0 And pSignPhoto = True Then
                        rsSign = dGuardianSignatures.GetRecord(lPreAuto)
                    End If

                    ' Authorisation columns are stamped on every loaded row; AuthorisedDateTime
                    ' takes the local clock, not the business date.
                    For i = 0 To rsAccount.Rows.Count - 1

                        rsCur = rsAccount.Rows(i)

                        rsCur.Item("Supervisor") = pSpr
                        rsCur.Item("Authorised") = 1
                        rsCur.Item("AuthoNode") = pAuthoNode
                        rsCur.Item("AuthorisedDateTime") = Now

                        ' Example: with PrevAuto 15 and pSignPhoto True, the name, address,
                        ' passport, citizen ID, phone and relation values of record 15 replace
                        ' those of the pending row; Photo and Sign are not copied.
                        If Not (rsSign Is Nothing) AndAlso rsSign.Rows.Count > 0 Then

                            rsCur.Item("Name") = rsSign.Rows(0).Item("Name")
                            rsCur.Item("BirthDate") = rsSign.Rows(0).Item("BirthDate")
                            rsCur.Item("Address1") = rsSign.Rows(0).Item("Address1")
                            rsCur.Item("Address2") = rsSign.Rows(0).Item("Address2")
                            rsCur.Item("Address3") = rsSign.Rows(0).Item("Address3")
                            rsCur.Item("PassportNumber") = rsSign.Rows(0).Item("PassportNumber")
                            rsCur.Item("PassportIssueDate") = rsSign.Rows(0).Item("PassportIssueDate")
                            rsCur.Item("PassportExpiryDate") = rsSign.Rows(0).Item("PassportExpiryDate")
                            rsCur.Item("PassportIssuePlace") = rsSign.Rows(0).Item("PassportIssuePlace")
                            rsCur.Item("CitizenID") = rsSign.Rows(0).Item("CitizenID")
                            rsCur.Item("CellPhone") = rsSign.Rows(0).Item("CellPhone")
                            rsCur.Item("CitizenIdIssueDate") = rsSign.Rows(0).Item("CitizenIdIssueDate")
                            rsCur.Item("CitizenIdExpiryDate") = rsSign.Rows(0).Item("CitizenIdExpiryDate")
                            rsCur.Item("CitizenIdIssuePlace") = rsSign.Rows(0).Item("CitizenIdIssuePlace")
                            rsCur.Item("RelationMinor") = rsSign.Rows(0).Item("RelationMinor")
                        End If
                    Next

                    ' Only a successful save reports True; if the save returns False, the earlier
                    ' record is left as it was.
                    If dGuardianSignatures.InsertUpdateRecord(rsAccount) Then

                        PassRejectRecord = True

                        ' The earlier record is changed only when the pass also had pSignPhoto
                        ' set, which mirrors the condition used to read it.
                        If lPreAuto > 0 And pSignPhoto = True Then

                            dGuardianSignatures = New CBSData.dGuardianSignatures

                            ' The earlier record is set to Status 9 after the pending record has
                            ' been saved as authorised.
                            dGuardianSignatures.UpdateStatus(lPreAuto, CType(eRecordStatus.eDelete_Update, Short))

                            ' The short 1 is passed for a pass and 0 for a reject.
                            Call UpdateChangeHistory(pBranchCode, "GUARDIANSIGNATURES", pAutoNo, pSpr, CType(1, Short), pAuthoNode, pAutoNo, 0, Nothing)

                            dGuardianSignatures = Nothing
                        End If

                    Else
                        ErrorStr = "Error While Passing The Record|"
                    End If

                ElseIf intPassReject = CBSEnums.EnumClass.TransactionPassRejectEnum.Reject Then

                    ' Rejection does not copy fields; it sets Status 9 on the pending rows and
                    ' stamps who rejected them and when.
                    For j = 0 To rsAccount.Rows.Count - 1

                        rsCur = rsAccount.Rows(j)

                        rsCur.Item("Status") = eRecordStatus.eDelete_Update
                        rsCur.Item("Supervisor") = pSpr
                        rsCur.Item("Authorised") = 1
                        rsCur.Item("AuthoNode") = pAuthoNode
                        rsCur.Item("AuthorisedDateTime") = Now
                    Next

                    ' The earlier record is restored only after the rejected row has been saved.
                    If dGuardianSignatures.InsertUpdateRecord(rsAccount) Then
                        PassRejectRecord = True

                        ' Unlike the pass path, this does not depend on pSignPhoto, so any linked
                        ' earlier record goes back to Status 1.
                        If lPreAuto > 0 Then

                            dGuardianSignatures = New CBSData.dGuardianSignatures
                            dGuardianSignatures.UpdateStatus(lPreAuto, CType(eRecordStatus.eCurrent, Short))
                            Call UpdateChangeHistory(pBranchCode, "GUARDIANSIGNATURES", pAutoNo, pSpr, CType(0, Short), pAuthoNode, pAutoNo, 0, Nothing)
                            dGuardianSignatures = Nothing
                        End If
                    Else
                        ErrorStr = "Error While Reject The Record|"
                    End If
                End If
            Else
                ' Covers both a Nothing table and an empty one; the function returns False.
                ErrorStr = "Record Not Found|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectRecord", gModuleName)
        Finally
            ' Runs on every exit, including the early Exit Function returns, and clears the local
            ' table only; rsMain is untouched.
            If Not rsAccount Is Nothing Then
                rsAccount.Rows.Clear()
                rsAccount.Dispose()
                rsAccount = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same as GetRecord but looks up by customer code; only the first returned row is loaded into
    ''' the properties, and it returns False, leaving the properties unchanged, when nothing
    ''' matches.
    ''' </summary>
    Public Function GetRecordByCustmerId(ByVal pCustCode As Integer) As Boolean
        Dim mobjCBSData As CBSData.dGuardianSignatures

        Try
            mobjCBSData = New CBSData.dGuardianSignatures
            rsMain = mobjCBSData.GetRecordByCustCode(pCustCode)
            If rsMain.Rows.Count <> 0 Then FillProperties() : Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCustmerId", gModuleName)
        Finally
            mobjCBSData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Undoes logged changes. For each history row it loads the record named by FirstCode into
    ''' rsMain, which also reloads the properties. It finds the column whose ordinal equals
    ''' FieldCode, restores OldValue into it or, for a "NEW RECORD" entry, sets Status to 10, and
    ''' saves. It returns True unless something throws, even when no row matched; history rows whose
    ''' record is missing, or whose FieldCode matches no column ordinal, are skipped without a save.
    ''' </summary>
    Public Function ReverseGuardianSignatures(ByRef rsHist As DataTable) As Boolean
        Dim ColCount As Short
        Dim dGuardianSignatures As CBSData.dGuardianSignatures

        Try
            dGuardianSignatures = New CBSData.dGuardianSignatures()
            Dim row As DataRow
            ReverseGuardianSignatures = True

            ' An empty history table skips the loop and returns True.
            If rsHist.Rows.Count > 0 Then
                For Each row In rsHist.Rows
                    ' Each history row reloads rsMain, so a change is saved before the next row
                    ' replaces the table.
                    If GetRecord(CInt(row("FirstCode"))) Then
                        For ColCount = 0 To rsMain.Columns.Count - 1

                            ' FieldCode is a column ordinal, not a name; example: FieldCode 3
                            ' selects whichever column sits at index 3 of rsMain.
                            If row("FieldCode") = ColCount Then


                                ' Trim and UCase make the match ignore surrounding spaces and
                                ' case, and concatenating "" turns a null OldValue into "".
                                If UCase(Trim(row("OldValue") & "")) = "NEW RECORD" Then

                                    rsMain.Rows(0).Item("Status") = eRecordStatus.eDelete

                                Else

                                    ' The stored old value goes back as-is into the matched
                                    ' column, whatever its type.
                                    rsMain.Rows(0).Item(ColCount) = row("OldValue")

                                End If
                                ' The save's result is not checked, so a failed save still leaves
                                ' the function returning True.
                                dGuardianSignatures.InsertUpdateRecord(rsMain)
                                ' Stops the column scan once the matching ordinal has been
                                ' handled, giving one save per history row.
                                Exit For

                            End If
                        Next ColCount

                    End If

                Next


            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseGuardianSignatures", gModuleName)
        Finally
            dGuardianSignatures = Nothing

        End Try
    End Function

#End Region

End Class
